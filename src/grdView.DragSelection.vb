' Moves the current cell and selection from mouse input, and provides public methods to merge or
' unmerge cells and to add or remove rows and columns. UpdateSelection turns LastMousePosition
' into a target cell, scrolling by _dragScrollStep near the edges, and builds a CellRange for the
' active selection mode. ActivateCell makes the cell in _lastHoverCell current and may start an
' editor. Both wrap each change in Before/After events that handlers can cancel, and both rewrite
' the one-entry _selectedRanges. They index cells through _rowOrder and _columnOrder, and the
' public methods report bad arguments through ErrorInfo instead of throwing.
Partial Public Class grdView
    Inherits System.Windows.Forms.Control

#Region "Data members"
#End Region

#Region "Grid Events"
    ''' <summary>
    ''' Event is raised when an error occurs.
    ''' </summary>
    Public Event ErrorInfo As ErrorInfoEventHandler
    ''' <summary>
    ''' Event is raised when before current cell position is going to be changed.
    ''' </summary>
    Public Event BeforeRowColChange As BeforeRowColChangeEventHandler
    ''' <summary>
    ''' Event is raised when current cell position is changed.
    ''' </summary>
    Public Event AfterRowColChange As AfterRowColChangeEventHandler
    ''' <summary>
    ''' Event is raised when before selection is going to be changed.
    ''' </summary>
    Public Event BeforeSelectionChange As BeforeSelectionChangeEventHandler
    ''' <summary>
    ''' Event is raised when selection is changed.
    ''' </summary>
    Public Event AfterSelectionChange As AfterSelectionChangeEventHandler
#End Region

    ''' <summary>
    ''' Extends or moves the selection toward the cell under the pointer. CurrentCell keeps the last
    ''' target row in Width and column in Height. When a call computes the same pair again,
    ''' EdgeScrollTimerId is stopped. Otherwise the new pair is stored, so only an actual change of
    ''' target cell does selection work.
    ''' </summary>
    Private Sub UpdateSelection()
        Dim I As Integer
        Dim J As Integer
        Dim MaxRow As Integer
        Dim MaxCol As Integer
        Dim SameSel As Boolean
        Dim CurrentSelection As CellRange
        Dim RowCol As Global.RenteTia.CellRange

        ' Both args objects start out default-built, so the later Cancel tests always have an
        ' object to read even when the matching Before event was never raised.
        Dim OnRowColBeforeEventArgsObj As New BeforeRowColChangeEventArgs
        Dim OnSelBeforeEventArgsObj As New BeforeSelectionChangeEventArgs

        Dim OldActiveRow As Integer
        Dim OldActiveCol As Integer
        Dim NewActiveRow As Integer
        Dim NewActiveCol As Integer
        Dim OnRowColChange As Boolean
        Dim OnSelOnRowColChange As Boolean
        Dim RowColMove As Boolean

#Region "Get New Row Position"
        ' This first guess at the target cell can be replaced below when the pointer is at an edge
        ' of the scrollable area.
        NewActiveRow = GetRowAt(LastMousePosition.Y)
#End Region

#Region "Get New Column Position"
        NewActiveCol = GetColumnAt(LastMousePosition.X)
        ' Ctrl only matters in ListBox mode with multi-select, where it switches to the
        ' anchor-based range below.
        RowColMove = ((Control.ModifierKeys And Keys.Control) = Keys.Control)

        ' The pointer has come back into the scrollable columns while a left scroll is flagged and
        ' the current column is still in the fixed area. The scroll bar is reset to Mininum and
        ' the flag is cleared.
        If IsScrollingLeft AndAlso _currentColumn < (_firstColumn + _fixedColumnCount) AndAlso HorizontalScrollEnabled AndAlso NewActiveCol >= (_firstColumn + _fixedColumnCount) Then
            If _horizontalScrollBar.Value > _horizontalScrollBar.Mininum Then
                _horizontalScrollBar.Value = _horizontalScrollBar.Mininum
                IsScrollingLeft = False
            End If
        End If

        ' At or past ResizeLimit.X the view steps right and is clamped at Maxinum. For example,
        ' Value 95, step 10 and Maxinum 100 give 105 > 100, so Value becomes 100. The target
        ' becomes the last visible column even when horizontal scrolling is off.
        If LastMousePosition.X >= ResizeLimit.X Then
            If HorizontalScrollEnabled Then
                If (_horizontalScrollBar.Value + _dragScrollStep) <= _horizontalScrollBar.Maxinum Then
                    _horizontalScrollBar.Value = _horizontalScrollBar.Value + _dragScrollStep
                ElseIf _horizontalScrollBar.Value < _horizontalScrollBar.Maxinum Then
                    _horizontalScrollBar.Value = _horizontalScrollBar.Maxinum
                End If
            End If
            NewActiveCol = GetLastVisibleColumn()
        End If
        ' Pointer at or left of the first scrollable column's left edge. The view steps left, and
        ' a result not strictly above Mininum is clamped to it. With Mininum 0, Value 8 and step
        ' 10, -2 is not above 0, so Value becomes 0.
        If LastMousePosition.X <= (_gridBounds.X + GetColumnLeft(_firstColumn + _fixedColumnCount)) Then
            If Not IsScrollingLeft Then
                If HorizontalScrollEnabled Then
                    If _horizontalScrollBar.Value > _horizontalScrollBar.Mininum Then
                        If (_horizontalScrollBar.Value - _dragScrollStep) > _horizontalScrollBar.Mininum Then
                            _horizontalScrollBar.Value = _horizontalScrollBar.Value - _dragScrollStep
                        Else
                            _horizontalScrollBar.Value = _horizontalScrollBar.Mininum
                        End If
                        ' After the step, _scrollLeftColumn becomes the target only when it lies
                        ' past the first scrollable column.
                        If _scrollLeftColumn > (_firstColumn + _fixedColumnCount) Then
                            NewActiveCol = _scrollLeftColumn
                        End If
                    End If
                End If
                ' With no columns scrolled out of view, a pointer left of _firstColumn's own left
                ' edge targets _firstColumn.
                If _scrollLeftColumn = (_firstColumn + _fixedColumnCount) Then
                    If (LastMousePosition.X <= (_gridBounds.X + GetColumnLeft(_firstColumn))) Then NewActiveCol = _firstColumn
                End If
            End If
        End If

        ' This is the vertical counterpart of the left-scroll reset above. A flagged upward scroll
        ' is ended once the pointer is back in the scrollable rows while the current row is still
        ' in the fixed rows.
        If IsScrollingUp AndAlso _currentRow < (_firstRow + _fixedRowCount) AndAlso VerticalScrollEnabled AndAlso NewActiveRow >= (_firstRow + _fixedRowCount) Then
            If _verticalScrollBar.Value > _verticalScrollBar.Mininum Then
                _verticalScrollBar.Value = _verticalScrollBar.Mininum
                IsScrollingUp = False
            End If
        End If

        ' At or below ResizeLimit.Y the view steps down by _dragScrollStep, clamped at Maxinum.
        ' The target becomes the last visible row whether or not vertical scrolling is on.
        If LastMousePosition.Y >= ResizeLimit.Y Then
            If VerticalScrollEnabled Then
                If (_verticalScrollBar.Value + _dragScrollStep) <= _verticalScrollBar.Maxinum Then
                    _verticalScrollBar.Value = _verticalScrollBar.Value + _dragScrollStep
                ElseIf _verticalScrollBar.Value < _verticalScrollBar.Maxinum Then
                    _verticalScrollBar.Value = _verticalScrollBar.Maxinum
                End If
            End If
            NewActiveRow = GetLastVisibleRow()
        End If
        ' Pointer at or above the first scrollable row's top edge. The view steps up, and it is
        ' clamped to Mininum when the step would not land strictly above it.
        If LastMousePosition.Y <= (_gridBounds.Y + GetRowTop(_firstRow + _fixedRowCount)) Then
            If Not IsScrollingUp Then
                If VerticalScrollEnabled Then
                    If _verticalScrollBar.Value > _verticalScrollBar.Mininum Then
                        If (_verticalScrollBar.Value - _dragScrollStep) > _verticalScrollBar.Mininum Then
                            _verticalScrollBar.Value = _verticalScrollBar.Value - _dragScrollStep
                        Else
                            _verticalScrollBar.Value = _verticalScrollBar.Mininum
                        End If
                        ' _scrollTopRow becomes the target only when it lies past the first
                        ' scrollable row.
                        If _scrollTopRow > (_firstRow + _fixedRowCount) Then
                            NewActiveRow = _scrollTopRow
                        End If
                    End If
                End If
                ' With no rows scrolled out of view, a pointer above _firstRow's top edge targets
                ' _firstRow.
                If _scrollTopRow = (_firstRow + _fixedRowCount) Then
                    If (LastMousePosition.Y <= (_gridBounds.Y + GetRowTop(_firstRow))) Then NewActiveRow = _firstRow
                End If
            End If
        End If
#End Region

        ' Selection work runs only when the target differs from the pair stored by the previous
        ' call.
        If NewActiveRow <> CurrentCell.Width OrElse NewActiveCol <> CurrentCell.Height Then
            ' Targets before _firstColumn or _firstRow are ignored, and only CurrentCell is
            ' updated at the end.
            If NewActiveCol >= _firstColumn AndAlso NewActiveRow >= _firstRow Then
                OldActiveRow = _currentRow
                OldActiveCol = _currentColumn
                ' With _multiSelect on, the selection stretches from an anchor to the target.
                ' Without it, only the target cell, row or column is selected.
                If _multiSelect Then
#Region "Set Active Cell"
#Region "Obtain New Selection"
                    ' Ctrl in ListBox mode spans the rows from _anchorRow to the target across all
                    ' columns from _firstColumn. For example, anchor 5 and target 2 give rows 2 to
                    ' 5.
                    If RowColMove AndAlso _selectionMode = SelectionMode.ListBox Then
#Region "Update Selection for ListBox Mode"
                        If _anchorRow < (NewActiveRow) Then
                            CurrentSelection.StartRow = _anchorRow
                            CurrentSelection.EndRow = (NewActiveRow)
                        Else
                            CurrentSelection.StartRow = (NewActiveRow)
                            CurrentSelection.EndRow = _anchorRow
                        End If
                        CurrentSelection.StartColumn = (_firstColumn)
                        CurrentSelection.EndColumn = (_columnCount - 1)
#End Region
                        ' SameSel is True when the new row span differs from _activeRange, and
                        ' only in Fixed drag mode. In other drag modes no selection events are
                        ' raised on this path.
                        If _dragMode = DragMode2.Fixed Then
                            SameSel = (CurrentSelection.StartRow <> _activeRange.StartRow OrElse CurrentSelection.EndRow <> _activeRange.EndRow)
                        Else
                            SameSel = False
                        End If
                        If SameSel Then
                            OnSelBeforeEventArgsObj = New BeforeSelectionChangeEventArgs(CurrentSelection.StartRow, CurrentSelection.StartColumn, CurrentSelection.EndRow, CurrentSelection.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, OnSelBeforeEventArgsObj)
                        End If
                        ' When no Before event was raised, this reads the default args object from
                        ' the top of the method.
                        If Not OnSelBeforeEventArgsObj.Cancel Then
                            MaxRow = GetLastVisibleRow()
                            MaxCol = GetLastVisibleColumn()
                            For I = _firstRow To MaxRow
                                If I = (_firstRow + _fixedRowCount) Then
                                    I = _scrollTopRow
                                    If I > MaxRow Then Exit For
                                End If
                                ' Hidden rows and rows whose Width is 0 are skipped.
                                If Not _rows(_rowOrder(I)).IsHidden AndAlso _rows(_rowOrder(I)).Width <> 0 Then
                                    ' Columns are walked the same way: after the fixed columns, J
                                    ' jumps to _scrollLeftColumn.
                                    For J = _firstColumn To MaxCol
                                        If J = (_firstColumn + _fixedColumnCount) Then
                                            J = _scrollLeftColumn
                                            If J > MaxCol Then Exit For
                                        End If
                                        If Not _columns(_columnOrder(J)).IsHidden AndAlso _columns(_columnOrder(J)).Height <> 0 Then
                                            ' Only cells in exactly one of the old _activeRange
                                            ' and the new range are touched. In Fixed mode their
                                            ' IsVisible flag is set if they are unmarked;
                                            ' otherwise it is set if they are marked.
                                            If IsCellInRange(I, J, _activeRange) Then
                                                If Not IsCellInRange(I, J, CurrentSelection) Then
                                                    If _dragMode = DragMode2.Fixed Then
                                                        If Not IsCellMarked(I, J) Then
                                                            _rows(_rowOrder(I)).CellDetails(_columnOrder(J)).IsVisible = True
                                                        End If
                                                    ElseIf IsCellMarked(I, J) Then
                                                        _rows(_rowOrder(I)).CellDetails(_columnOrder(J)).IsVisible = True
                                                    End If
                                                End If
                                            Else
                                                If IsCellInRange(I, J, CurrentSelection) AndAlso Not IsCellInRange(I, J, _activeRange) Then
                                                    If _dragMode = DragMode2.Fixed Then
                                                        If Not IsCellMarked(I, J) Then
                                                            _rows(_rowOrder(I)).CellDetails(_columnOrder(J)).IsVisible = True
                                                        End If
                                                    ElseIf IsCellMarked(I, J) Then
                                                        _rows(_rowOrder(I)).CellDetails(_columnOrder(J)).IsVisible = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            Next
                            ' _activeRange becomes the new range, so the next call compares
                            ' against it.
                            _activeRange.StartRow = CurrentSelection.StartRow
                            _activeRange.EndRow = CurrentSelection.EndRow
                            _activeRange.StartColumn = CurrentSelection.StartColumn
                            _activeRange.EndColumn = CurrentSelection.EndColumn
                        End If
                        ' The redraw happens even if a handler cancelled the change.
                        If _autoRedraw Then RedrawGrid(False)
                        If SameSel AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(CurrentSelection.StartRow, CurrentSelection.StartColumn, CurrentSelection.EndRow, CurrentSelection.EndColumn))
                        End If
                    Else
#Region "Update Selection for Other Modes"
                        ' Outside the Ctrl/ListBox case, the current cell serves as the anchor.
                        ' The range runs from _currentRow or _currentColumn to the target, ordered
                        ' low to high.
                        If _selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox Then
#Region "Update Selection for ByRow or ListBox Mode"
                            If _currentRow < (NewActiveRow) Then
                                CurrentSelection.StartRow = _currentRow
                                CurrentSelection.EndRow = (NewActiveRow)
                            Else
                                CurrentSelection.StartRow = (NewActiveRow)
                                CurrentSelection.EndRow = _currentRow
                            End If
                            CurrentSelection.StartColumn = (_firstColumn)
                            CurrentSelection.EndColumn = (_columnCount - 1)
#End Region
                        ElseIf _selectionMode = SelectionMode.ByColumn Then
#Region "Update Selection for ByColumn Mode"
                            ' ByColumn spans every row from _firstRow to _rowCount - 1.
                            CurrentSelection.StartRow = (_firstRow)
                            CurrentSelection.EndRow = (_rowCount - 1)
                            If _currentColumn < NewActiveCol Then
                                CurrentSelection.StartColumn = _currentColumn
                                CurrentSelection.EndColumn = NewActiveCol
                            Else
                                CurrentSelection.StartColumn = NewActiveCol
                                CurrentSelection.EndColumn = _currentColumn
                            End If
#End Region
                        ElseIf _selectionMode = SelectionMode.Free Then

#Region "Update Selection for Free Mode"
                            ' Free mode builds the rectangle between the current cell and the
                            ' target, in both directions.
                            If _currentRow < (NewActiveRow) Then
                                CurrentSelection.StartRow = _currentRow
                                CurrentSelection.EndRow = (NewActiveRow)
                            Else
                                CurrentSelection.StartRow = (NewActiveRow)
                                CurrentSelection.EndRow = _currentRow
                            End If
                            If _currentColumn < NewActiveCol Then
                                CurrentSelection.StartColumn = _currentColumn
                                CurrentSelection.EndColumn = NewActiveCol
                            Else
                                CurrentSelection.StartColumn = NewActiveCol
                                CurrentSelection.EndColumn = _currentColumn
                            End If
                            ' Only Free mode passes the rectangle through ExpandRangeToMerged, the
                            ' same step MergeCells applies before merging.
                            ExpandRangeToMerged(CurrentSelection)
#End Region
                        End If
#Region "Obtain New Selection"

                        ' SameSel turns True if any stored range differs from the new one. With
                        ' _selectedRanges empty it stays False, so no events fire and nothing is
                        ' stored.
                        For Each RowCol In _selectedRanges
                            If CurrentSelection.StartRow <> RowCol.FirstRow OrElse CurrentSelection.StartColumn <> RowCol.FirstCol OrElse CurrentSelection.EndRow <> RowCol.LastRow OrElse CurrentSelection.EndColumn <> RowCol.LastCol Then
                                SameSel = True
                                Exit For
                            End If
                        Next

#End Region
                        If SameSel Then
                            OnSelBeforeEventArgsObj = New BeforeSelectionChangeEventArgs(CurrentSelection.StartRow, CurrentSelection.StartColumn, CurrentSelection.EndRow, CurrentSelection.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, OnSelBeforeEventArgsObj)
                        End If
                        If SameSel AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
                            ' Cells are marked before the stored range is replaced.
                            MarkSelectedCells(CurrentSelection)

#Region "Store New Selection"
                            ' The stored range is labelled with its start row as text. Clearing
                            ' the list first leaves exactly one entry in it.
                            RowCol = New Global.RenteTia.CellRange
                            RowCol.Label = CStr(CurrentSelection.StartRow)
                            RowCol.FirstRow = CurrentSelection.StartRow
                            RowCol.LastRow = CurrentSelection.EndRow
                            RowCol.FirstCol = CurrentSelection.StartColumn
                            RowCol.LastCol = CurrentSelection.EndColumn

                            _selectedRanges.Clear()
                            _selectedRanges.Add(RowCol, RowCol.Label, Nothing, Nothing)
#End Region
                        End If
                        ' The redraw happens whether or not the change was cancelled.
                        If _autoRedraw Then RedrawGrid(False)
                        If SameSel AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(CurrentSelection.StartRow, CurrentSelection.StartColumn, CurrentSelection.EndRow, CurrentSelection.EndColumn))
                        End If
#End Region
                    End If
#End Region
#End Region
                Else
#Region "Set Active Cell"
#Region "Obtain New Selection"
                    ' Without multi-select, the selection is the target's row, column or single
                    ' cell, depending on the mode.
                    If _selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox Then
                        CurrentSelection.StartRow = (NewActiveRow)
                        CurrentSelection.EndRow = (NewActiveRow)
                        CurrentSelection.StartColumn = (_firstColumn)
                        CurrentSelection.EndColumn = (_columnCount - 1)
                    ElseIf _selectionMode = SelectionMode.ByColumn Then
#Region "Set Selection for ByColumn Mode"
                        CurrentSelection.StartRow = (_firstRow)
                        CurrentSelection.EndRow = (_rowCount - 1)
                        CurrentSelection.StartColumn = (NewActiveCol)
                        CurrentSelection.EndColumn = (NewActiveCol)
#End Region
                    Else
#Region "Set Selection for ByCell and Free Mode"
                        CurrentSelection.StartRow = (NewActiveRow)
                        CurrentSelection.EndRow = (NewActiveRow)
                        CurrentSelection.StartColumn = (NewActiveCol)
                        CurrentSelection.EndColumn = (NewActiveCol)
                        ' An MergeIndex of -1 means the cell is not merged. Any other value indexes
                        ' _mergedRanges.
                        If _rows(_rowOrder(NewActiveRow)).CellDetails(_columnOrder(NewActiveCol)).MergeIndex <> -1 Then
                            ' A merged target widens the selection to the whole merged block.
                            CurrentSelection.StartRow = _mergedRanges(_rows(_rowOrder(NewActiveRow)).CellDetails(_columnOrder(NewActiveCol)).MergeIndex).Range.StartRow
                            CurrentSelection.EndRow = _mergedRanges(_rows(_rowOrder(NewActiveRow)).CellDetails(_columnOrder(NewActiveCol)).MergeIndex).Range.EndRow
                            CurrentSelection.StartColumn = _mergedRanges(_rows(_rowOrder(NewActiveRow)).CellDetails(_columnOrder(NewActiveCol)).MergeIndex).Range.StartColumn
                            CurrentSelection.EndColumn = _mergedRanges(_rows(_rowOrder(NewActiveRow)).CellDetails(_columnOrder(NewActiveCol)).MergeIndex).Range.EndColumn
                        End If
#End Region
                    End If
#End Region
#Region "Set New Current Cell"
                    ' BeforeRowColChange gets the old cell first, then the new one, and it is
                    ' raised only when the current cell actually moves.
                    If NewActiveRow <> OldActiveRow OrElse NewActiveCol <> OldActiveCol Then
                        OnRowColChange = True
                        OnRowColBeforeEventArgsObj = New BeforeRowColChangeEventArgs(OldActiveRow, OldActiveCol, NewActiveRow, NewActiveCol)
                        RaiseEvent BeforeRowColChange(Me, OnRowColBeforeEventArgsObj)
                    End If

                    ' BeforeSelectionChange is raised only if the cell move was not cancelled and
                    ' the move matters to the mode. In Free mode any move counts, in ByColumn a
                    ' column change, and in ByRow or ListBox a row change. For example, a ByRow
                    ' move from (3,2) to (3,5) raises only the row/col event.
                    If Not OnRowColBeforeEventArgsObj.Cancel Then

                        If (_selectionMode = SelectionMode.Free AndAlso OnRowColChange) _
                            OrElse (_selectionMode = SelectionMode.ByColumn AndAlso NewActiveCol <> OldActiveCol) _
                            OrElse ((_selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox) AndAlso NewActiveRow <> OldActiveRow) Then
                            OnSelOnRowColChange = True
                            OnSelBeforeEventArgsObj = New BeforeSelectionChangeEventArgs(CurrentSelection.StartRow, CurrentSelection.StartColumn, CurrentSelection.EndRow, CurrentSelection.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, OnSelBeforeEventArgsObj)
                        End If
                    End If
#End Region
#Region "Clear All Selection"
                    ' Cells are marked when either change went ahead. The new current cell's
                    ' IsVisible is also set unless either index is _emptyIndex.
                    If (OnRowColChange AndAlso Not OnRowColBeforeEventArgsObj.Cancel AndAlso Not OnSelBeforeEventArgsObj.Cancel) OrElse (OnSelOnRowColChange AndAlso Not OnSelBeforeEventArgsObj.Cancel) Then
                        MarkSelectedCells(CurrentSelection)

                        If NewActiveRow <> _emptyIndex AndAlso NewActiveCol <> _emptyIndex Then _rows(_rowOrder(NewActiveRow)).CellDetails(_columnOrder(NewActiveCol)).IsVisible = True
                    End If
#End Region
#Region "Move Current Cell"
                    ' The order is CellLeave, LeaveCell, the move, EnterCell, then CellEnter.
                    ' LeaveCell and EnterCell run only on a row change, so a move within one row
                    ' raises only the two events.
                    If OnRowColChange AndAlso Not OnRowColBeforeEventArgsObj.Cancel AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
                        RaiseEvent CellLeave(Me, New CellEventArgs(OldActiveRow, OldActiveCol))
                        If OldActiveRow <> NewActiveRow Then
                            LeaveCell(OldActiveRow, OldActiveCol, False)
                        End If
                        _currentRow = NewActiveRow
                        _currentColumn = NewActiveCol
                        If OldActiveRow <> NewActiveRow Then
                            EnterCell(NewActiveRow, NewActiveCol)
                        End If
                        RaiseEvent CellEnter(Me, New CellEventArgs(NewActiveRow, NewActiveCol))
                    End If
#End Region
#Region "Store New Selection"
                    ' The selection is stored only if its own Before event was raised and not
                    ' cancelled.
                    If OnSelOnRowColChange AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
                        RowCol = New Global.RenteTia.CellRange
                        RowCol.Label = CStr(CurrentSelection.StartRow)
                        RowCol.FirstRow = CurrentSelection.StartRow
                        RowCol.LastRow = CurrentSelection.EndRow
                        RowCol.FirstCol = CurrentSelection.StartColumn
                        RowCol.LastCol = CurrentSelection.EndColumn
                        _selectedRanges.Clear()
                        _selectedRanges.Add(RowCol, RowCol.Label, Nothing, Nothing)
                    End If
#End Region
#Region "Redraw"
                    ' A redraw happens only when something actually changed.
                    If (OnRowColChange AndAlso Not OnRowColBeforeEventArgsObj.Cancel AndAlso Not OnSelBeforeEventArgsObj.Cancel) OrElse (OnSelOnRowColChange AndAlso Not OnSelBeforeEventArgsObj.Cancel) Then
                        If _autoRedraw Then RedrawGrid(False)
                    End If

#End Region
#Region "Fire Events"
                    ' The After events fire after the redraw, so handlers see the updated grid.
                    If OnRowColChange AndAlso Not OnRowColBeforeEventArgsObj.Cancel AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
                        RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(OldActiveRow, OldActiveCol, NewActiveRow, NewActiveCol))
                    End If

                    If OnSelOnRowColChange AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
                        RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(CurrentSelection.StartRow, CurrentSelection.StartColumn, CurrentSelection.EndRow, CurrentSelection.EndColumn))
                    End If
#End Region
#End Region
                End If
            End If
        End If

        ' Equal pairs mean the target has settled, so the edge-scroll timer stops. Otherwise the
        ' pair is saved for the next comparison.
        If (NewActiveRow = CurrentCell.Width) AndAlso (NewActiveCol = CurrentCell.Height) Then
            StopTimer(EdgeScrollTimerId)
        Else
            CurrentCell.Width = NewActiveRow
            CurrentCell.Height = NewActiveCol
        End If
    End Sub
    ''' <summary>
    ''' Makes the hovered cell current. _lastHoverCell holds the row in Width and the column in
    ''' Height. Here NewActiveRow/Col hold the cell being left and OldActiveRow/Col the hovered cell
    ''' being moved to. On success the selection is replaced and, for plain clicks on editable
    ''' cells, an editor is opened.
    ''' </summary>
    Private Sub ActivateCell()

        Dim OnRowColChange As Boolean
        Dim OnSelOnRowColChange As Boolean
        Dim OldActiveRow As Integer
        Dim OldActiveCol As Integer
        Dim NewActiveRow As Integer
        Dim NewActiveCol As Integer

        Dim rowCol As New Global.RenteTia.CellRange
        Dim CurrentSelection As CellRange
        Dim OnRowColBeforeEventArgsObj As New BeforeRowColChangeEventArgs
        Dim OnSelBeforeEventArgsObj As New BeforeSelectionChangeEventArgs

        Dim CellKind As CellType
        Dim PaintRef As Object

#Region "Check Scenario"
        ' Each early exit except the failed-commit one stops _cancelRedraw. The exits are: a
        ' dropped combo, hover equal to the current cell, a failed commit, hover before _firstRow
        ' or _firstColumn, and IsHoverActive.
        If _comboDropped Then
            StopTimer(_cancelRedraw)
            Exit Sub
        ElseIf _lastHoverCell.Width = _currentRow AndAlso _lastHoverCell.Height = _currentColumn Then
            StopTimer(_cancelRedraw)
            Exit Sub
        ElseIf _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
            Exit Sub
        ElseIf _lastHoverCell.Width < _firstRow OrElse _lastHoverCell.Height < _firstColumn Then
            StopTimer(_cancelRedraw)
            Exit Sub
        ElseIf IsHoverActive Then
            StopTimer(_cancelRedraw)
            Exit Sub
        End If
#End Region
        _charHandled = False
        _clickPending = False
        NewActiveCol = _currentColumn
        NewActiveRow = _currentRow
        OldActiveCol = (_lastHoverCell.Height)
        OldActiveRow = (_lastHoverCell.Width)
        ' The selection is built around the hover cell using the same mode rules as
        ' UpdateSelection's single-cell branch, merged-block widening included.
        If _selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox Then
            CurrentSelection.StartRow = (OldActiveRow)
            CurrentSelection.StartColumn = (_firstColumn)
            CurrentSelection.EndRow = (OldActiveRow)
            CurrentSelection.EndColumn = (_columnCount - 1)
        ElseIf _selectionMode = SelectionMode.ByColumn Then
            CurrentSelection.StartRow = (_firstRow)
            CurrentSelection.StartColumn = (OldActiveCol)
            CurrentSelection.EndRow = (_rowCount - 1)
            CurrentSelection.EndColumn = (OldActiveCol)
        Else
            CurrentSelection.StartRow = (OldActiveRow)
            CurrentSelection.StartColumn = (OldActiveCol)
            CurrentSelection.EndRow = (OldActiveRow)
            CurrentSelection.EndColumn = (OldActiveCol)
            If _rows(_rowOrder(OldActiveRow)).CellDetails(_columnOrder(OldActiveCol)).MergeIndex <> -1 Then
                CurrentSelection.StartRow = _mergedRanges(_rows(_rowOrder(OldActiveRow)).CellDetails(_columnOrder(OldActiveCol)).MergeIndex).Range.StartRow
                CurrentSelection.EndRow = _mergedRanges(_rows(_rowOrder(OldActiveRow)).CellDetails(_columnOrder(OldActiveCol)).MergeIndex).Range.EndRow
                CurrentSelection.StartColumn = _mergedRanges(_rows(_rowOrder(OldActiveRow)).CellDetails(_columnOrder(OldActiveCol)).MergeIndex).Range.StartColumn
                CurrentSelection.EndColumn = _mergedRanges(_rows(_rowOrder(OldActiveRow)).CellDetails(_columnOrder(OldActiveCol)).MergeIndex).Range.EndColumn
            End If
        End If

#Region "Set Anchor Cell and Fire Events"
        If OldActiveRow <> NewActiveRow OrElse OldActiveCol <> NewActiveCol Then
            OnRowColChange = True

            ' The cell being left is passed first and the hover cell second, matching the old/new
            ' order used in UpdateSelection.
            OnRowColBeforeEventArgsObj = New BeforeRowColChangeEventArgs(NewActiveRow, NewActiveCol, OldActiveRow, OldActiveCol)
            RaiseEvent BeforeRowColChange(Me, OnRowColBeforeEventArgsObj)

            If Not OnRowColBeforeEventArgsObj.Cancel Then

                ' BeforeSelectionChange fires only when the row/col change was not cancelled. Free
                ' mode raises it on any move.
                If _selectionMode = SelectionMode.Free OrElse (_selectionMode = SelectionMode.ByColumn AndAlso OldActiveCol <> NewActiveCol) OrElse ((_selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox) AndAlso OldActiveRow <> NewActiveRow) Then
                    OnSelOnRowColChange = True

                    OnSelBeforeEventArgsObj = New BeforeSelectionChangeEventArgs(CurrentSelection.StartRow, CurrentSelection.StartColumn, CurrentSelection.EndRow, CurrentSelection.EndColumn)
                    RaiseEvent BeforeSelectionChange(Me, OnSelBeforeEventArgsObj)
                End If
            End If
        End If
#End Region

#Region "Set New AnchorCell and Fire Events"
        ' Nothing is committed if either Before event was cancelled.
        If OnRowColChange AndAlso Not OnRowColBeforeEventArgsObj.Cancel AndAlso Not OnSelBeforeEventArgsObj.Cancel Then

            MarkSelectedCells(CurrentSelection)

            ' IsVisible is set on the cell becoming current, unless either index is _emptyIndex.
            If OldActiveRow <> _emptyIndex AndAlso OldActiveCol <> _emptyIndex Then _rows(_rowOrder(OldActiveRow)).CellDetails(_columnOrder(OldActiveCol)).IsVisible = True

            ' CellLeave names the cell being left. LeaveCell and EnterCell run only when the row
            ' changes.
            RaiseEvent CellLeave(Me, New CellEventArgs(NewActiveRow, NewActiveCol))
            If NewActiveRow <> OldActiveRow Then
                LeaveCell(NewActiveRow, NewActiveCol, False)
            End If

            _currentRow = (OldActiveRow)
            _currentColumn = OldActiveCol
            If NewActiveRow <> OldActiveRow Then
                EnterCell(OldActiveRow, OldActiveCol)
            End If

            RaiseEvent CellEnter(Me, New CellEventArgs(OldActiveRow, OldActiveCol))

            ' _selectedRanges is replaced by the single new range, keyed by its start row.
            rowCol = New Global.RenteTia.CellRange
            rowCol.Label = CStr(CurrentSelection.StartRow)
            rowCol.FirstRow = CurrentSelection.StartRow
            rowCol.LastRow = CurrentSelection.EndRow
            rowCol.FirstCol = CurrentSelection.StartColumn
            rowCol.LastCol = CurrentSelection.EndColumn
            _selectedRanges.Clear()
            _selectedRanges.Add(rowCol, rowCol.Label, Nothing, Nothing)
        End If
#End Region

        ' This redraw runs whenever _autoRedraw is on, including when nothing changed or a handler
        ' cancelled.
        If _autoRedraw Then RedrawGrid(False)

#Region "Fire Events"
        If OnRowColChange AndAlso Not OnRowColBeforeEventArgsObj.Cancel AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(NewActiveRow, NewActiveCol, OldActiveRow, OldActiveCol))
        End If

        If OnSelOnRowColChange AndAlso Not OnSelBeforeEventArgsObj.Cancel Then
            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(CurrentSelection.StartRow, CurrentSelection.StartColumn, CurrentSelection.EndRow, CurrentSelection.EndColumn))
        End If
#End Region

        ' An unbound grid takes the cell kind from the cell's format. A bound grid takes it from
        ' the column.
        If _currencyManager Is Nothing Then
            CellKind = _cellFormats(_rows(_rowOrder(_lastHoverCell.Width)).CellDetails(_columnOrder(_lastHoverCell.Height)).FormatIndex).Kind
        Else
            CellKind = _columns(_columnOrder(_lastHoverCell.Height)).Kind
        End If

        ' If the Cell is HyperLink then change the Mouse Symbol.
        If CellKind = CellType.HyperLink Then
            ' The link text comes from GetCellValue for IsSelected columns, from the
            ' CellValueNeeded event in virtual mode, and from the stored Caption otherwise.
            If _columns(_columnOrder(_lastHoverCell.Height)).IsSelected Then
                PaintRef = GetCellValue(_lastHoverCell.Width, _lastHoverCell.Height)
            Else
                If IsVirtualMode Then
                    Dim CellValueObj As New CellValueEventArgs(_lastHoverCell.Width, _lastHoverCell.Height)
                    RaiseEvent CellValueNeeded(Me, CellValueObj)
                    PaintRef = CellValueObj.Value
                Else
                    PaintRef = _rows(_rowOrder(_lastHoverCell.Width)).CellDetails(_columnOrder(_lastHoverCell.Height)).Caption
                End If
            End If
            ' A non-empty link shows the hand cursor, unless the wait cursor is on, and returns
            ' without opening an editor or touching the timer.
            If Not PaintRef Is Nothing Then
                If PaintRef.ToString.Length > 0 Then
                    If Not UseWaitCursor Then
                        Cursor = Cursors.Hand
                    End If
                    Exit Sub
                End If
            End If
        End If

        ' The timer stops and no editor opens when a change was cancelled or the cell is not
        ' editable. The same happens for text or hyperlink cells unless the mode is Free and
        ' _focusRectMode is None.
        If OnRowColBeforeEventArgsObj.Cancel OrElse OnSelBeforeEventArgsObj.Cancel Then
            StopTimer(_cancelRedraw)
        ElseIf Not CanEditCell(_lastHoverCell.Width, _lastHoverCell.Height) Then
            StopTimer(_cancelRedraw)
        ElseIf (CellKind = CellType.TextBox OrElse CellKind = CellType.HyperLink) AndAlso (Not _selectionMode = SelectionMode.Free Or Not _focusRectMode = FocusRectMode.None) Then
            StopTimer(_cancelRedraw)
        Else
            ' With Shift or Ctrl held, neither an editor nor a timer change happens.
            If (Control.ModifierKeys And Keys.Shift) = Keys.Shift Then
            ElseIf (Control.ModifierKeys And Keys.Control) = Keys.Control Then
            Else
                ' HyperLink cells open the TextBox editor. Other kinds open nothing, but
                ' ResizeTimerId is still restarted below.
                If _currencyManager Is Nothing Then
                    Select Case _cellFormats(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).FormatIndex).Kind
                        Case CellType.TextBox, CellType.HyperLink
                            BeginCellEdit(_currentRow, _currentColumn, CellType.TextBox)
                        Case CellType.ComboBox
                            BeginCellEdit(_currentRow, _currentColumn, CellType.ComboBox)
                        Case CellType.Calendar
                            BeginCellEdit(_currentRow, _currentColumn, CellType.Calendar)
                        Case CellType.Button
                            BeginCellEdit(_currentRow, _currentColumn, CellType.Button)
                    End Select
                Else
                    Select Case _columns(_columnOrder(_currentColumn)).Kind
                        Case CellType.TextBox, CellType.HyperLink
                            BeginCellEdit(_currentRow, _currentColumn, CellType.TextBox)
                        Case CellType.ComboBox
                            BeginCellEdit(_currentRow, _currentColumn, CellType.ComboBox)
                        Case CellType.Calendar
                            BeginCellEdit(_currentRow, _currentColumn, CellType.Calendar)
                        Case CellType.Button
                            BeginCellEdit(_currentRow, _currentColumn, CellType.Button)
                    End Select
                End If
                ' Stopping before starting restarts ResizeTimerId instead of leaving a running
                ' timer in place.
                StopTimer(ResizeTimerId)

                StartTimer(ResizeTimerId, 25)

            End If
        End If

    End Sub

#Region "Grid Methods"
    ''' <summary>
    '''    Merges the specified cells.
    ''' </summary>
    Public Sub MergeCells(ByVal FirstRow As Integer, ByVal FirstCol As Integer, ByVal LastRow As Integer, ByVal LastCol As Integer)
        ' Return if DataMember is set for the grid.
        #Region "Disable if DataMember is set"
        ' A bound grid ignores the call without raising ErrorInfo.
        If Not (_currencyManager Is Nothing) Then Exit Sub
        #End Region

        ' Nothing to do if we have only one cell.
        If FirstRow = LastRow AndAlso FirstCol = LastCol Then Exit Sub
        ' The single-cell exit comes before these checks, so a single out-of-range cell raises no
        ' error.
        If FirstRow < 0 OrElse FirstCol < 0 OrElse LastRow < 0 OrElse LastCol < 0 Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        ElseIf FirstRow >= _rowCount OrElse FirstCol >= _columnCount OrElse LastRow >= _rowCount OrElse LastCol >= _columnCount Then
            ' Invalid Row\Col specified.
            ' -601 Invalid Row or Column specified.
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        ElseIf FirstRow > LastRow OrElse FirstCol > LastCol Then
            ' A reversed range, where the first row or column is past the last, raises 608.
            _errorCode = 608
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        ElseIf (FirstCol < _firstColumn AndAlso LastCol >= _firstColumn) OrElse (FirstRow < _firstRow AndAlso LastRow >= _firstRow) Then
            ' 606 is raised when the range crosses the _firstColumn or _firstRow boundary. For
            ' example, FirstCol = _firstColumn - 1 with LastCol = _firstColumn.
            _errorCode = 606
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        ElseIf (FirstCol < (_firstColumn + _fixedColumnCount) AndAlso LastCol >= (_firstColumn + _fixedColumnCount)) OrElse (FirstRow < (_firstRow + _fixedRowCount) AndAlso LastRow >= (_firstRow + _fixedRowCount)) Then
            ' 607 is raised when the range crosses the fixed boundary. For example, with
            ' _firstColumn 1 and two fixed columns the boundary is 3, so FirstCol 2 with LastCol 4
            ' fails.
            _errorCode = 607
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        Else
#Region "Merge the specified cells"
            ' The range is widened to cover any existing merges it overlaps, so MergeInRange gets
            ' the widened bounds.
            Dim MergeArea As CellRange
            MergeArea.StartRow = FirstRow
            MergeArea.StartColumn = FirstCol
            MergeArea.EndRow = LastRow
            MergeArea.EndColumn = LastCol
            ExpandRangeToMerged(MergeArea)
            MergeInRange(MergeArea.StartRow, MergeArea.StartColumn, MergeArea.EndRow, MergeArea.EndColumn)
            ' A current cell inside the new block gets the whole block selected, as SelectCell
            ' gives it when the block is picked.
            If IsCellInRange(_currentRow, _currentColumn, MergeArea) Then SetCurrentCell(_currentRow, _currentColumn)
#End Region
        End If
    End Sub
    ''' <summary>
    '''    Unmerges all the cells, that were merged using MergeCells method.
    '''    Specified row and column identifies the range to be unmerged.
    ''' </summary>
    Public Sub UnMergeCells(ByVal Row As Integer, ByVal Col As Integer)
        #Region "Disable if DataMember is set"
        ' A bound grid ignores the call silently.
        If Not (_currencyManager Is Nothing) Then Exit Sub
        #End Region
        ' Only the bounds are checked here. Which merge the cell belongs to is left to
        ' UnMergeRange.
        If Row < 0 OrElse Col < 0 Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        ElseIf Row >= _rowCount OrElse Col >= _columnCount Then
            ' Invalid Row\Col specified.
            ' -601 Invalid Row or Column specified.
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        Else
            UnMergeRange(Row, Col)
        End If
    End Sub
    ''' <summary>
    '''    Refreshes the grid.
    ''' </summary>
    Public Overrides Sub Refresh()
        ' Passes True, whereas the internal redraws in this file pass False.
        RedrawGrid(True)
    End Sub
    ''' <summary>
    '''    Adds an item at the specified index in the grid at run time.
    ''' </summary>
    Public Sub AddItem(ByVal Item As String, Optional ByVal Index As Integer = -1)
        #Region "Disable if DataMember is set"
        If Not (_currencyManager Is Nothing) Then Exit Sub
        #End Region
        ' Parameter Index must be non negative and not greater than Rows.
        If Index <> -1 AndAlso Index < 0 Then
            ' -1 is let through to InsertRow, and any other negative index is rejected.
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        ElseIf _rowCount <> 0 AndAlso Index > _rowCount Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        Else
            ' The item text is handed on unchanged to InsertRow.
            InsertRow(Item, Index, False, False, True)
        End If
    End Sub
    ''' <summary>
    '''    Removes an item at the specified index.
    ''' </summary>
    Public Sub RemoveItem(ByVal Index As Integer)
        #Region "Disable if DataMember is set"
        If Not (_currencyManager Is Nothing) Then Exit Sub
        #End Region
        ' Valid indexes run from 0 to _rowCount - 1. A bound grid has already returned silently
        ' above.
        If Index < 0 OrElse Index >= _rowCount Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        Else
            RemoveRow(Index, False, True, True)
        End If
    End Sub
#End Region

#Region "Col Methods"
    ''' <summary>
    '''    Adds a column at run time.
    ''' </summary>
    Public Sub AddCol(Optional ByVal Index As Integer = -1)
        ' Parameter Index must be non negative and not greater than Cols.
        If Index <> -1 AndAlso Index < 0 Then
            ' Unlike AddItem, there is no bound-grid guard, so columns can be added while
            ' _currencyManager is set.
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        ElseIf _columnCount <> 0 AndAlso Index > _columnCount Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        Else
            InsertColumn(Index, False, True)
        End If
    End Sub
    ''' <summary>
    '''    Removes the specified column.
    ''' </summary>
    Public Sub RemoveCol(ByVal Index As Integer)
        ' Valid indexes run from 0 to _columnCount - 1, checked before any binding test.
        If Index < 0 OrElse Index >= _columnCount Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
        Else
            If Not _currencyManager Is Nothing AndAlso _autoGenerateColumns AndAlso _columns(_columnOrder(Index)).IsSelected Then Exit Sub
            RemoveColumn(Index, False, True)
        End If
    End Sub
#End Region

End Class
