' Turns releases, wheel turns, clicks, double-clicks and pointer enter/leave into grid actions and
' per-cell events. A left release in OnMouseUp finishes whatever drag is under way (column or row
' resize, a header drag that moves a column or row, a cell drag, or a merge or cut of selected row
' ranges) and then resets the drag flags and timers. The wheel handler only moves a scroll target
' and starts a repeating timer. Every click handler, and RaiseMouseEnter, starts with the same
' editor guard. The enter and leave pair is kept in step through _mouseLeft and CurrentMouseCell.
Partial Public Class grdView
    Inherits Windows.Forms.Control

    ''' <summary>
    ''' Row span that the Fixed and Fit passes in OnMouseUp fold into or cut out of _selectedRanges;
    ''' its StartColumn and EndColumn become the columns of the merged range.
    ''' </summary>
    Private _activeRange As CellRange
    ''' <summary>
    ''' Picks the selection pass at the end of a left release: Fixed merges ranges into _activeRange
    ''' and Fit removes _activeRange rows from them. It is set back to Auto after every left release
    ''' that reaches the end of OnMouseUp.
    ''' </summary>
    Private _dragMode As DragMode2
    ''' <summary>
    ''' When True, a row resize in OnMouseUp spreads to every selected row whatever the selection
    ''' mode.
    ''' </summary>
    Private _charHandled As Boolean
    Private ColumnResizeWidth As Integer
    ''' <summary>
    ''' Amount _scrollOrigin moves per wheel notch.
    ''' </summary>
    Private _repeatScrollStep As Integer
    ''' <summary>
    ''' True only while Sort runs from a column-header double-click.
    ''' </summary>
    Private _isSorting As Boolean
    ''' <summary>
    ''' True once RaiseMouseLeave has raised its leave events. RaiseMouseEnter acts only while it is
    ''' True, so each enter follows a leave. A Boolean field starts False, so no enter is raised
    ''' until a leave has run once.
    ''' </summary>
    Private _mouseLeft As Boolean
    ''' <summary>
    ''' Holds the drop index from before the BeforeMove handlers run, so an out-of-range Position
    ''' can be replaced by it.
    ''' </summary>
    Private _previousIndex As Integer
    ''' <summary>
    ''' Timer id started by the wheel handler; while it runs, further notches add to _scrollOrigin
    ''' instead of starting from the scroll bar value.
    ''' </summary>
    Private _repeatScrollCode As Integer
    ''' <summary>
    ''' Timer id that each left release stops, along with the edge-scroll and resize timers.
    ''' </summary>
    Private _dragStartCode As Integer
    ''' <summary>
    ''' Scroll bar value the wheel asks for, kept between Mininum and Maxinum of _verticalScrollBar.
    ''' </summary>
    Private _scrollOrigin As Integer
    ''' <summary>
    ''' True when the last wheel notch pointed up (Delta above zero), False when it pointed down.
    ''' </summary>
    Private _scrollReverse As Boolean

    ''' <summary>
    ''' Raised before MoveRow with the source and drop rows; a handler may change Position, which
    ''' becomes the drop row.
    ''' </summary>
    Public Event BeforeMoveRow As BeforeMoveRowEventHandler
    Public Event AfterMoveRow As AfterMoveRowEventHandler
    ''' <summary>
    ''' Raised before MoveColumn; a handler may change Position, which becomes the drop column if it
    ''' is in range.
    ''' </summary>
    Public Event BeforeMoveColumn As BeforeMoveColumnEventHandler
    Public Event AfterMoveColumn As AfterMoveColumnEventHandler
    ''' <summary>
    ''' Raised after each finished resize drag: row -1 marks a column resize and column -1 marks a
    ''' row resize.
    ''' </summary>
    Public Event AfterUserResize As CellEventHandler
    ''' <summary>
    ''' Raised from a hyperlink double-click in virtual mode to fetch the cell value.
    ''' </summary>
    Public Event CellValueNeeded As CellValueEventHandler

    ''' <summary>
    ''' Release handler. The editor guard runs first, then CellMouseUp and the base event. A left
    ''' release then ends the current drag, applies the Fixed or Fit selection pass, and clears all
    ''' drag state.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)        'when mouse is up
        Dim valid As Boolean
        ' On Error Resume Next lets a run-time error in any statement below pass on to the next
        ' statement, so the reset at the end still runs after a failing lookup.
        On Error Resume Next

        Dim a As Integer
        Dim hitRow As Integer
        Dim hitCol As Integer
        Dim newRange As RenteTia.CellRange
        Dim selRange As RenteTia.CellRange

        ' Grid indices of the pointer; _emptyIndex marks a position outside any row or column.
        hitRow = GetRowAt(e.Y)
        hitCol = GetColumnAt(e.X)

        ' While an editor is open, a release on the edited cell returns before any event or drag
        ' handling, and so does a release on any cell of the same merged range. The editor keeps
        ' the mouse. MergeIndex is -1 for a cell outside merged ranges; otherwise it indexes
        ' _mergedRanges.
        If _isEditing Then
            ' Only data cells (at or past _firstRow and _firstColumn) are guarded.
            ' _currentCell.Width is the edited row and Height its column, and both go through
            ' _rowOrder and _columnOrder to reach stored rows and cells.
            If hitRow >= _firstRow AndAlso hitCol >= _firstColumn Then
                If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 Then
                        If hitRow = _currentCell.Width AndAlso hitCol = _currentCell.Height Then

                            Return
                        End If
                    End If
                Else
                    ' A merged hit returns only when the edited cell belongs to the same merged
                    ' range; a merged hit beside an unmerged editor falls through.
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 Then
                        If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then
                            Return
                        End If
                    End If
                End If
            End If
        End If
        ' CellMouseUp needs both a row and a column, and is raised before the base MouseUp.
        If hitRow <> _emptyIndex Then
            If hitCol <> _emptyIndex Then
                RaiseEvent CellMouseUp(Me, New CellMouseEventArgs(hitRow, hitCol, e))
            End If
        End If
        MyBase.OnMouseUp(e)
        ' Non-left releases leave here, before the reset at the end, so IsMouseDown, DragMode and
        ' the timers keep their values.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        selRange = New RenteTia.CellRange
        newRange = New RenteTia.CellRange

        If DragMode <> DragKind.Empty Then
            ' A column resize ends only when a column boundary was grabbed. The dash calls at the
            ' release X and RenderDragBuffer update the drag overlay before the width is stored.
            If DragMode = DragKind.ColumnResize AndAlso ColumnResizeStart <> _emptyIndex Then
                DrawVerticalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, True)
                DrawHorizontalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, True)
                RenderDragBuffer()
                ' Columns keep their width in Height. Nothing changes when the dragged width
                ' equals the old one, but AfterUserResize is still raised below.
                If ColumnResizeDelta <> _columns(_columnOrder(ColumnResizeStart)).Height Then
                    If _selectionMode = RenteTia.SelectionMode.ByColumn OrElse _clickPending Then
                        If _selectedRanges.Count > 0 Then
                            ' Only the range held at index 1 of _selectedRanges is tested.
                            ' Example: that range covers columns 2 to 4 and column 3 is dragged to
                            ' 80, so columns 2, 3 and 4 all become 80; dragging column 6 instead
                            ' sets only column 6.
                            If ColumnResizeStart >= _selectedRanges(1).FirstCol AndAlso ColumnResizeStart <= _selectedRanges(1).LastCol Then
                                For a = _selectedRanges(1).FirstCol To _selectedRanges(1).LastCol
                                    _columns(_columnOrder(a)).Height = ColumnResizeDelta
                                Next
                            Else
                                _columns(_columnOrder(ColumnResizeStart)).Height = ColumnResizeDelta
                            End If
                        Else
                            _columns(_columnOrder(ColumnResizeStart)).Height = ColumnResizeDelta
                        End If
                    Else
                        _columns(_columnOrder(ColumnResizeStart)).Height = ColumnResizeDelta
                    End If
                    ' Scroll bars are recomputed before the redraw so the new total width is
                    ' reflected.
                    UpdateScrollBars()
                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                End If
                RaiseEvent AfterUserResize(Me, New CellEventArgs(-1, ColumnResizeStart))
            ElseIf DragMode = DragKind.RowResize AndAlso RowResizeStart <> _emptyIndex Then
                ' Row resize: rows keep their height in Width, and the overlay is updated at the
                ' release Y.
                DrawVerticalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, True)
                DrawHorizontalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, True)
                RenderDragBuffer()
                If RowResizeDelta <> _rows(_rowOrder(RowResizeStart)).Width Then
                    ' BothUniform gives every row, in display order, the dragged height.
                    If ResizeBehavior = ResizeMode.BothUniform Then
                        For a = 0 To _rowCount - 1
                            _rows(_rowOrder(a)).Width = RowResizeDelta
                        Next
                    Else
                        ' In row-oriented modes the new height goes to every selected range,
                        ' provided one of them holds the dragged row. Example: ranges rows 1-2 and
                        ' 5-6, row 6 dragged to 30, so rows 1, 2, 5 and 6 become 30; dragging row
                        ' 9 changes only row 9.
                        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox OrElse _charHandled Then
                            If _selectedRanges.Count > 0 Then
                                For Each selRange In _selectedRanges
                                    If RowResizeStart >= selRange.FirstRow AndAlso RowResizeStart <= selRange.LastRow Then
                                        valid = True
                                        Exit For
                                    End If
                                Next
                                If valid = True Then
                                    For Each selRange In _selectedRanges
                                        For a = selRange.FirstRow To selRange.LastRow
                                            _rows(_rowOrder(a)).Width = RowResizeDelta
                                        Next
                                    Next
                                Else
                                    _rows(_rowOrder(RowResizeStart)).Width = RowResizeDelta
                                End If
                            Else
                                _rows(_rowOrder(RowResizeStart)).Width = RowResizeDelta
                            End If
                        Else
                            _rows(_rowOrder(RowResizeStart)).Width = RowResizeDelta
                        End If
                    End If
                    UpdateScrollBars()
                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                End If
                RaiseEvent AfterUserResize(Me, New CellEventArgs(RowResizeStart, -1))
                '-----------------------SPLITAB
            ElseIf IsMouseDown Then
                If DragMode = DragKind.ColumnHeaderDrag Then
                    DrawColumnDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                    RenderDragBuffer()

                    ' CurrentCell.Height is the dragged column and SplitTargetCell.Height the drop
                    ' column. Example: with 5 columns, if a handler sets Position to 7, then 7 >=
                    ' 5 and the saved drop index is put back.
                    _previousIndex = SplitTargetCell.Height

                    Dim e6 As New BeforeMoveColumnEventArgs(CurrentCell.Height, SplitTargetCell.Height)
                    RaiseEvent BeforeMoveColumn(Me, e6)
                    SplitTargetCell.Height = e6.Position

                    e6 = Nothing
                    If SplitTargetCell.Height < 0 OrElse SplitTargetCell.Height >= _columnCount Then SplitTargetCell.Height = _previousIndex
                    ' MoveColumn gets the final, range-checked drop index.
                    MoveColumn(CurrentCell.Height, SplitTargetCell.Height)

                    ' When the current column is the one moved, it follows to its new index, with
                    ' CellLeave and CellEnter only if the index changed.
                    If _currentColumn = CurrentCell.Height Then

                        If _currentColumn <> SplitTargetCell.Height Then
                            RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                            _currentColumn = SplitTargetCell.Height
                            RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                        End If
                        ' The selection is rebuilt as one range keyed by its first row as text:
                        ' the whole moved column in ByColumn mode.
                        If _selectionMode = RenteTia.SelectionMode.ByColumn Then
                            newRange = New RenteTia.CellRange
                            newRange.Label = CStr(_firstRow)
                            newRange.FirstRow = _firstRow
                            newRange.LastRow = _rowCount - 1

                            newRange.FirstCol = _currentColumn
                            newRange.LastCol = _currentColumn
                            _selectedRanges.Clear()
                            _selectedRanges.Add(newRange, newRange.Label)
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            ' Free mode selects the whole column only when both _extendToLastRow
                            ' and _multiSelect are set; otherwise it selects the single current
                            ' cell.
                            If _extendToLastRow AndAlso _multiSelect Then
                                newRange = New RenteTia.CellRange
                                newRange.Label = CStr(_firstRow)
                                newRange.FirstRow = _firstRow
                                newRange.LastRow = _rowCount - 1

                                newRange.FirstCol = _currentColumn
                                newRange.LastCol = _currentColumn
                                _selectedRanges.Clear()
                                _selectedRanges.Add(newRange, newRange.Label)

                            Else
                                newRange = New RenteTia.CellRange
                                newRange.Label = CStr(_currentRow)
                                newRange.FirstRow = _currentRow
                                newRange.LastRow = _currentRow
                                newRange.FirstCol = _currentColumn
                                newRange.LastCol = _currentColumn
                                _selectedRanges.Clear()
                                _selectedRanges.Add(newRange, newRange.Label)

                            End If
                        End If
                    End If
                    ' The redraw and AfterMoveColumn happen whether or not the current column
                    ' moved.
                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                    RaiseEvent AfterMoveColumn(Me, New AfterMoveColumnEventArgs(CurrentCell.Height, SplitTargetCell.Height))
                ElseIf DragMode = DragKind.RowHeaderDrag Then
                    ' Row header drag: CurrentCell.Width is the dragged row and
                    ' SplitTargetCell.Width the drop row. The drop row falls back to the saved
                    ' value when a handler's Position is below 0 or at least _rowCount.
                    DrawRowDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                    RenderDragBuffer()
                    _previousIndex = SplitTargetCell.Width
                    Dim e6 As New BeforeMoveRowEventArgs(CurrentCell.Width, SplitTargetCell.Width)
                    RaiseEvent BeforeMoveRow(Me, e6)
                    SplitTargetCell.Width = e6.Position

                    e6 = Nothing
                    If SplitTargetCell.Width < 0 OrElse SplitTargetCell.Width >= _rowCount Then SplitTargetCell.Width = _previousIndex
                    MoveRow(CurrentCell.Width, SplitTargetCell.Width)

                    ' A current row that was moved follows its row. Unlike the column path,
                    ' LeaveCell and EnterCell run around the index change.
                    If _currentRow = CurrentCell.Width Then

                        If _currentRow <> SplitTargetCell.Width Then
                            RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                            LeaveCell(_currentRow, _currentColumn, False)

                            _currentRow = SplitTargetCell.Width
                            EnterCell(_currentRow, _currentColumn)
                            RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                        End If
                        ' ByRow and ListBox select the whole moved row from _firstColumn to the
                        ' last column.
                        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                            newRange = New RenteTia.CellRange
                            newRange.Label = CStr(_currentRow)
                            newRange.FirstRow = _currentRow
                            newRange.LastRow = _currentRow

                            newRange.FirstCol = _firstColumn
                            newRange.LastCol = _columnCount - 1
                            _selectedRanges.Clear()
                            _selectedRanges.Add(newRange, newRange.Label)
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            If _extendToLastRow AndAlso _multiSelect Then
                                newRange = New RenteTia.CellRange
                                newRange.Label = CStr(_currentRow)
                                newRange.FirstRow = _currentRow
                                newRange.LastRow = _currentRow
                                newRange.FirstCol = _firstColumn
                                newRange.LastCol = _columnCount - 1
                                _selectedRanges.Clear()
                                _selectedRanges.Add(newRange, newRange.Label)

                            Else
                                newRange = New RenteTia.CellRange
                                newRange.Label = CStr(_currentRow)
                                newRange.FirstRow = _currentRow
                                newRange.LastRow = _currentRow
                                newRange.FirstCol = _currentColumn
                                newRange.LastCol = _currentColumn
                                _selectedRanges.Clear()
                                _selectedRanges.Add(newRange, newRange.Label)

                            End If
                        End If
                    End If
                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                    RaiseEvent AfterMoveRow(Me, New AfterMoveRowEventArgs(CurrentCell.Width, SplitTargetCell.Width))
                End If

                '-------------------------------SPLITABSONU
            ElseIf DragMode = DragKind.CellDrag Then
                ' A CellDrag ends by applying the cell action at the release point, which may
                ' differ from the press point.
                ProcessCellAction(hitRow, hitCol, EditAction.[On])
            End If
        End If
        ' Fixed pass: selected ranges that touch or overlap _activeRange are absorbed into it and
        ' removed. Example: active rows 5-7 with ranges 2-4 and 8-9; 5-4=1 widens StartRow to 2,
        ' and 8-7=1 widens EndRow to 9, giving one range 2-9.
        If _dragMode = DragMode2.Fixed Then
            For Each selRange In _selectedRanges
                If _activeRange.StartRow - selRange.LastRow = 1 Then
                    _activeRange.StartRow = selRange.FirstRow
                    _selectedRanges.Remove(selRange.Label)

                ElseIf selRange.FirstRow >= _activeRange.StartRow AndAlso selRange.LastRow <= _activeRange.EndRow Then
                    ' A range lying wholly inside the active rows is simply dropped.
                    _selectedRanges.Remove(selRange.Label)

                ElseIf selRange.FirstRow >= _activeRange.StartRow AndAlso selRange.FirstRow <= _activeRange.EndRow AndAlso selRange.LastRow > _activeRange.EndRow Then

                    ' A range that starts inside the active rows and runs past them stretches
                    ' EndRow to its last row.
                    _activeRange.EndRow = selRange.LastRow
                    _selectedRanges.Remove(selRange.Label)

                ElseIf selRange.FirstRow - _activeRange.EndRow = 1 Then

                    _activeRange.EndRow = selRange.LastRow
                    _selectedRanges.Remove(selRange.Label)

                End If

            Next
            ' The merged range is keyed by its start row. Any entry already under that key is
            ' removed first, because a collection Add with an existing key raises an error.
            newRange = New RenteTia.CellRange
            newRange.Label = CStr(_activeRange.StartRow)
            newRange.FirstRow = _activeRange.StartRow
            newRange.FirstCol = _activeRange.StartColumn
            newRange.LastRow = _activeRange.EndRow
            newRange.LastCol = _activeRange.EndColumn
            If _selectedRanges.Contains(newRange.Label) = True Then
                _selectedRanges.Remove(newRange.Label)
            End If
            _selectedRanges.Add(newRange, newRange.Label)
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        ElseIf _dragMode = DragMode2.Fit Then
            For Each selRange In _selectedRanges
                If selRange.FirstRow < _activeRange.StartRow AndAlso selRange.LastRow > _activeRange.EndRow Then
                    a = selRange.LastRow
                    selRange.LastRow = _activeRange.StartRow - 1
                    newRange = New RenteTia.CellRange
                    newRange.FirstRow = _activeRange.EndRow + 1
                    newRange.LastRow = a
                    newRange.FirstCol = _firstColumn
                    newRange.LastCol = _columnCount - 1
                    newRange.Label = CStr(newRange.FirstRow)
                    If _selectedRanges.Contains(newRange.Label) = True Then
                        _selectedRanges.Remove(newRange.Label)
                    End If
                    _selectedRanges.Add(newRange, newRange.Label)
                    Exit For
                ElseIf selRange.FirstRow < _activeRange.StartRow AndAlso selRange.LastRow >= _activeRange.StartRow Then
                    ' A range that reaches into the active rows from above is cut short at
                    ' StartRow - 1.
                    selRange.LastRow = _activeRange.StartRow - 1
                ElseIf selRange.FirstRow >= _activeRange.StartRow AndAlso selRange.LastRow <= _activeRange.EndRow Then
                    _selectedRanges.Remove(selRange.Label)
                ElseIf selRange.LastRow > _activeRange.EndRow AndAlso selRange.FirstRow <= _activeRange.EndRow Then
                    ' A range that reaches out below the active rows is replaced by the part after
                    ' EndRow. The new part keeps the old range's columns and is keyed by its new
                    ' first row.
                    newRange = New RenteTia.CellRange
                    newRange.FirstRow = _activeRange.EndRow + 1
                    newRange.LastRow = selRange.LastRow
                    newRange.FirstCol = selRange.FirstCol
                    newRange.LastCol = selRange.LastCol
                    newRange.Label = CStr(newRange.FirstRow)
                    If _selectedRanges.Contains(newRange.Label) = True Then
                        _selectedRanges.Remove(newRange.Label)
                    End If
                    ' The replacement is added before the old range's key, so it takes the old
                    ' range's place in collection order before the old one is removed.
                    _selectedRanges.Add(newRange, newRange.Label, selRange.Label, Nothing)
                    _selectedRanges.Remove(selRange.Label)
                End If

            Next
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End If
        ' Shared reset after every left release that got past the editor guard. It clears the
        ' press state and the drag kinds, stops three timers and hides CommentIcon.
        IsMouseDown = False
        DragMode = DragKind.Empty
        _dragMode = DragMode2.Auto
        StopTimer(EdgeScrollTimerId)
        StopTimer(_dragStartCode)
        StopTimer(ResizeTimerId)
        CommentIcon.Visible = False

    End Sub

    ''' <summary>
    ''' Wheel handler. It commits any open edit, then moves _scrollOrigin one step toward the turn
    ''' and starts the repeat timer on the first notch; the scroll bar value itself is not changed
    ''' in this method.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' Nothing happens while _comboDropped2 is set.
        If Not _comboDropped2 Then


            ' A press or an active resize drag blocks the wheel, as does a disabled vertical
            ' scroll.
            If IsMouseDown Then Exit Sub
            If DragMode = DragKind.ColumnResize Then Exit Sub
            If DragMode = DragKind.RowResize Then Exit Sub
            If VerticalScrollEnabled = False Then Exit Sub
            ' Hover and tooltip timers stop and hover state is cleared, so no tip or icon stays
            ' over content that is about to move.
            StopTimer(HoverTimerId)
            StopTimer(ToolTipTimerId)
            CommentIcon.Visible = False
            LastHoverKind = HeaderKind.None
            If _isEditing Then
                ' If the commit is refused the wheel turn is dropped and the editor stays open.
                If Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub
            End If
            If Not IsHoverActive Then
                IsHoverActive = True
            End If
            ' Example: Value 50, step 20, Mininum 0. The first upward notch gives 30; a second
            ' notch while the timer runs gives 10; a third would give -10, so it is clamped to 0.
            If e.Delta > 0 Then
                ' At the top edge an upward notch does nothing, and the timer is not started.
                If _verticalScrollBar.Value = _verticalScrollBar.Mininum Then Exit Sub
                _scrollReverse = True
                If Not TimerRunningFlags(_repeatScrollCode) Then
                    StartTimer(_repeatScrollCode, 10)
                    If _verticalScrollBar.Value - _repeatScrollStep >= _verticalScrollBar.Mininum Then
                        _scrollOrigin = _verticalScrollBar.Value - _repeatScrollStep
                    Else
                        _scrollOrigin = _verticalScrollBar.Mininum
                    End If
                Else
                    If _scrollOrigin - _repeatScrollStep >= _verticalScrollBar.Mininum Then
                        _scrollOrigin = _scrollOrigin - _repeatScrollStep
                    Else
                        _scrollOrigin = _verticalScrollBar.Mininum
                    End If
                End If
            Else
                ' Downward notches mirror the upward ones, clamped at Maxinum.
                If _verticalScrollBar.Value = _verticalScrollBar.Maxinum Then Exit Sub
                _scrollReverse = False
                If Not TimerRunningFlags(_repeatScrollCode) Then
                    StartTimer(_repeatScrollCode, 10)
                    If _verticalScrollBar.Value + _repeatScrollStep <= _verticalScrollBar.Maxinum Then
                        _scrollOrigin = _verticalScrollBar.Value + _repeatScrollStep
                    Else
                        _scrollOrigin = _verticalScrollBar.Maxinum
                    End If
                Else
                    ' While the timer runs, the step is added to _scrollOrigin rather than to
                    ' Value, so quick notches add up.
                    If _scrollOrigin + _repeatScrollStep <= _verticalScrollBar.Maxinum Then
                        _scrollOrigin = _scrollOrigin + _repeatScrollStep
                    Else
                        _scrollOrigin = _verticalScrollBar.Maxinum
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Click handler: after the editor guard it raises the base Click and then CellMouseClick for a
    ''' hit on a cell, row or column header.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)   'when mouse click
        On Error Resume Next 'click

        Dim hitRow As Integer
        Dim hitCol As Integer


        hitRow = GetRowAt(e.Y)
        hitCol = GetColumnAt(e.X)

        ' Same guard as in OnMouseUp: a click on the edited cell, or inside its merged range,
        ' returns before any event.
        If _isEditing Then
            If hitRow >= _firstRow AndAlso hitCol >= _firstColumn Then
                If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 Then
                        If hitRow = _currentCell.Width AndAlso hitCol = _currentCell.Height Then

                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 Then
                        If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then
                            Return
                        End If
                    End If
                End If
            End If
        End If

        MyBase.OnMouseClick(e)
        If hitRow <> _emptyIndex Then
            If hitCol <> _emptyIndex Then
                RaiseEvent CellMouseClick(Me, New CellMouseEventArgs(hitRow, hitCol, e))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Double-click handler. It raises CellMouseDoubleClick and commits any open edit. A plain left
    ''' double-click on the current data cell then opens the editor for the cell's type. On a header
    ''' boundary it auto-fits the column or row, and elsewhere on a column header it sorts.
    ''' </summary>
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs) 'when mouse doubleclick
        Dim excMvCurrent As Boolean
        On Error Resume Next 'double click

        Dim hitRow As Integer 'mousedoubleclick
        Dim hitCol As Integer
        Dim shiftPressed As Boolean
        Dim ctrlPressed As Boolean
        Dim targetColumn As Integer
        Dim targetRow As Integer
        Dim tpe As CellType
        Dim celvals As Object
        Dim oCellVal As CellValueEventArgs

        hitRow = GetRowAt(e.Y)
        hitCol = GetColumnAt(e.X)

        ' Same editor guard as the other mouse handlers.
        If _isEditing Then

            If hitRow >= _firstRow AndAlso hitCol >= _firstColumn Then
                If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 Then
                        If hitRow = _currentCell.Width AndAlso hitCol = _currentCell.Height Then

                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 Then
                        If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then
                            Return
                        End If
                    End If
                End If
            End If
        End If

        MyBase.OnMouseDoubleClick(e)
        If hitRow <> _emptyIndex Then
            If hitCol <> _emptyIndex Then
                RaiseEvent CellMouseDoubleClick(Me, New CellMouseEventArgs(hitRow, hitCol, e))
            End If
        End If
        ' An open edit on another cell is committed first; a refused commit ends the handler with
        ' the editor still open.
        If _isEditing Then
            If Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub
        End If

        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        ' Hits at or past _firstRow and _firstColumn are data cells; anything before them is
        ' header area.
        If hitRow >= _firstRow AndAlso hitCol >= _firstColumn Then 'hucredoubleclicks
            shiftPressed = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
            ctrlPressed = (Control.ModifierKeys And Keys.Control) = Keys.Control
            ' Shift and Ctrl double-clicks are left to selection handling and never open an
            ' editor.
            If Not shiftPressed Then
                If Not ctrlPressed Then
                    ' A merged cell is redirected to the top-left cell of its range, which is
                    ' scrolled into view if it lies above or left of the scrolled area but is not
                    ' a fixed row or column. Example: merge starting at row 3, _scrollTopRow 4,
                    ' _firstRow + _fixedRowCount = 1; since 3 < 4 and 3 >= 1, ScrollRowToOffset(3)
                    ' runs.
                    If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex <> -1 Then
                        targetRow = _mergedRanges(_rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex).Range.StartRow
                        targetColumn = _mergedRanges(_rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex).Range.StartColumn
                        If CanEditCell(targetRow, targetColumn) Then
                            If targetRow < _scrollTopRow Then
                                If targetRow >= (_firstRow + _fixedRowCount) Then
                                    If VerticalScrollEnabled Then
                                        ScrollRowToOffset(targetRow)
                                    End If
                                End If
                            End If
                            If targetColumn < _scrollLeftColumn Then
                                If targetColumn >= (_firstColumn + _fixedColumnCount) Then
                                    If HorizontalScrollEnabled Then
                                        ScrollColumnToOffset(targetColumn)
                                    End If
                                End If
                            End If
                        End If
                    Else
                        targetRow = hitRow
                        targetColumn = hitCol

                    End If
                    ' Editing starts only when the target is already the current cell, or shares
                    ' its merged range. A double-click on any other cell raises events but opens
                    ' no editor here.
                    If _rows(_rowOrder(targetRow)).CellDetails(_columnOrder(targetColumn)).MergeIndex <> -1 Then
                        If _currentRow <> -1 AndAlso _currentColumn <> -1 Then
                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 Then
                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex = _rows(_rowOrder(targetRow)).CellDetails(_columnOrder(targetColumn)).MergeIndex Then
                                    excMvCurrent = True
                                End If
                            End If
                        End If
                    Else
                        If _currentRow = targetRow AndAlso _currentColumn = targetColumn Then
                            excMvCurrent = True
                        End If
                    End If

                    If excMvCurrent Then
                        If CanEditCell(targetRow, targetColumn) Then

                            ' Unbound grids take the type from the cell's format, indexed by
                            ' FormatIndex. A grid bound through _currencyManager takes it from the
                            ' column.
                            If _currencyManager Is Nothing Then

                                tpe = _cellFormats(_rows(_rowOrder(targetRow)).CellDetails(_columnOrder(targetColumn)).FormatIndex).Kind
                            Else
                                tpe = _columns(_columnOrder(targetColumn)).Kind
                            End If

                            ' Each listed kind opens the editor of its own type, except HyperLink.
                            ' Kinds not listed open nothing.
                            Select Case tpe
                                Case CellType.CheckBox
                                    BeginCellEdit(targetRow, targetColumn, CellType.CheckBox)
                                Case CellType.ComboBox
                                    BeginCellEdit(targetRow, targetColumn, CellType.ComboBox)
                                Case CellType.Calendar
                                    BeginCellEdit(targetRow, targetColumn, CellType.Calendar)
                                Case CellType.Button
                                    BeginCellEdit(targetRow, targetColumn, CellType.Button)
                                Case CellType.HyperLink
                                    ' A hyperlink cell opens a text editor only when its value is
                                    ' Nothing or empty. The value comes from GetCellValue when the
                                    ' column's IsSelected is set, from CellValueNeeded in virtual
                                    ' mode, or otherwise from the stored Caption.
                                    If _columns(_columnOrder(targetColumn)).IsSelected Then
                                        celvals = GetCellValue(targetRow, targetColumn)
                                    ElseIf IsVirtualMode Then
                                        oCellVal = New CellValueEventArgs(targetRow, targetColumn)
                                        RaiseEvent CellValueNeeded(Me, oCellVal)
                                        celvals = oCellVal.Value
                                    Else
                                        celvals = _rows(_rowOrder(targetRow)).CellDetails(_columnOrder(targetColumn)).Caption
                                    End If
                                    If celvals Is Nothing OrElse celvals.ToString.Length = 0 Then
                                        BeginCellEdit(targetRow, targetColumn, CellType.TextBox)
                                    End If
                                Case CellType.TextBox
                                    BeginCellEdit(targetRow, targetColumn, CellType.TextBox)
                            End Select
                        End If
                    End If
                End If
            End If
        Else
            ' Double-click on a column boundary in the header rows auto-fits that column when
            ' ResizeBehavior allows column resizing. The cursor is reset unless UseWaitCursor is
            ' on.
            If ColumnResizeStart <> _emptyIndex AndAlso hitRow >= 0 AndAlso hitRow < _firstRow Then 'columnwidthatauto
                DrawVerticalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, True)
                DrawHorizontalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, True)

                RenderDragBuffer()
                If ResizeBehavior = ResizeMode.Both OrElse ResizeBehavior = ResizeMode.Columns OrElse ResizeBehavior = ResizeMode.BothUniform Then
                    AutoFitColumn(ColumnResizeStart)
                    If UseWaitCursor = False Then
                        Cursor = Cursors.Default
                    End If
                End If
            ElseIf RowResizeStart <> _emptyIndex AndAlso hitCol >= 0 AndAlso hitCol < _firstColumn Then 'rowheightatauto
                ' Double-click on a row boundary in the header columns auto-fits that row when
                ' ResizeBehavior allows row resizing.
                DrawVerticalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, True)
                DrawHorizontalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, True)
                RenderDragBuffer()
                If ResizeBehavior = ResizeMode.Both OrElse ResizeBehavior = ResizeMode.Rows OrElse ResizeBehavior = ResizeMode.BothUniform Then
                    AutoFitRow(RowResizeStart)
                    If UseWaitCursor = False Then
                        Cursor = Cursors.Default
                    End If
                End If
            ElseIf ColumnResizeStart = _emptyIndex AndAlso hitCol >= _firstColumn AndAlso hitRow >= 0 AndAlso hitRow < _firstRow Then
                ' Away from a boundary, a column-header double-click sorts by that column in
                ' automatic order, with _isSorting True only for the duration of Sort.
                If _autoSortEnabled Then
                    _isSorting = True
                    Sort(hitCol, SortOrder.Auto, -1, SortOrder.Auto)
                    _isSorting = False
                End If
            End If
        End If

        ' Clears the drag kind for every path that gets past the editor guard and the commit.
        DragMode = DragKind.Empty

    End Sub


    ''' <summary>
    ''' EventArgs carries no coordinates, so the hit is taken from Control.MousePosition when the
    ''' event is handled, converted to client coordinates.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Dim hitRow As Integer
        Dim hitCol As Integer

        hitRow = Me.GetRowAt(Me.PointToClient(Control.MousePosition).Y)
        hitCol = Me.GetColumnAt(Me.PointToClient(Control.MousePosition).X)

        ' Same editor guard: no Click or CellClick for the edited cell or its merged range.
        If _isEditing Then

            If hitRow >= _firstRow AndAlso hitCol >= _firstColumn Then

                If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 Then
                        If hitRow = _currentCell.Width AndAlso hitCol = _currentCell.Height Then
                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 Then
                        If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then
                            Return
                        End If
                    End If
                End If
            End If
        End If

        ' CellClick follows the base Click and needs both a row and a column.
        MyBase.OnClick(e)
        If hitRow <> _emptyIndex Then
            If hitCol <> _emptyIndex Then
                RaiseEvent CellClick(Me, New CellEventArgs(hitRow, hitCol))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Like OnClick, the hit comes from the pointer position at handling time, and the editor guard
    ''' runs before the base DoubleClick and CellDoubleClick.
    ''' </summary>
    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs) ' grdclmcidoubl

        Dim hitRow As Integer
        Dim hitCol As Integer

        hitRow = Me.GetRowAt(Me.PointToClient(Control.MousePosition).Y)
        hitCol = Me.GetColumnAt(Me.PointToClient(Control.MousePosition).X)

        If _isEditing Then

            If hitRow >= _firstRow AndAlso hitCol >= _firstColumn Then

                If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 Then
                        If hitRow = _currentCell.Width AndAlso hitCol = _currentCell.Height Then
                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 Then
                        If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then
                            Return
                        End If
                    End If
                End If

            End If
        End If

        MyBase.OnDoubleClick(e)
        If hitRow <> _emptyIndex Then
            If hitCol <> _emptyIndex Then
                RaiseEvent CellDoubleClick(Me, New CellEventArgs(hitRow, hitCol))
            End If
        End If

    End Sub


    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        RaiseMouseEnter(e)
    End Sub
    ''' <summary>
    ''' The enter work runs only after a recorded leave. _mouseLeft is cleared before the editor
    ''' guard, so an enter over the edited cell still counts as entered but neither raises
    ''' CellMouseEnter nor updates CurrentMouseCell.
    ''' </summary>
    Private Sub RaiseMouseEnter(ByVal e As EventArgs)
        If Not _mouseLeft Then Exit Sub

        MyBase.OnMouseEnter(e)
        _mouseLeft = False
        Dim hitRow As Integer
        Dim hitCol As Integer
        hitRow = Me.GetRowAt(Me.PointToClient(Control.MousePosition).Y)
        hitCol = Me.GetColumnAt(Me.PointToClient(Control.MousePosition).X)

        If _isEditing Then


            If hitRow >= _firstRow AndAlso hitCol >= _firstColumn Then

                If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 Then
                        If hitRow = _currentCell.Width AndAlso hitCol = _currentCell.Height Then
                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 Then
                        If _rows(_rowOrder(hitRow)).CellDetails(_columnOrder(hitCol)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then
                            Return
                        End If
                    End If
                End If

            End If
        End If

        ' CellMouseEnter needs both indices; CurrentMouseCell is then set to the hit even when one
        ' index is _emptyIndex.
        If hitRow <> _emptyIndex Then
            If hitCol <> _emptyIndex Then
                RaiseEvent CellMouseEnter(Me, New CellEventArgs(hitRow, hitCol))
            End If
        End If

        ' CurrentMouseCell keeps the hovered row in Width and column in Height, for the later
        ' CellMouseLeave.
        CurrentMouseCell.Width = hitRow
        CurrentMouseCell.Height = hitCol

    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        RaiseMouseLeave(e)
    End Sub
    ''' <summary>
    ''' A leave reported while the pointer is still inside the client rectangle is ignored, and
    ''' _mouseLeft is cleared so no enter is replayed.
    ''' </summary>
    Private Sub RaiseMouseLeave(ByVal e As EventArgs)
        If Me.ClientRectangle.Contains(Me.PointToClient(Control.MousePosition)) Then
            _mouseLeft = False
            Exit Sub

        End If


        ' Only the first real leave acts. It raises CellMouseLeave for the remembered cell,
        ' forgets it, raises the base MouseLeave and sets _mouseLeft so the next enter goes
        ' through.
        If _mouseLeft = False Then


            If CurrentMouseCell.Width <> _emptyIndex Then
                If CurrentMouseCell.Height <> _emptyIndex Then
                    RaiseEvent CellMouseLeave(Me, New CellEventArgs(CurrentMouseCell.Width, CurrentMouseCell.Height))
                End If
            End If
            CurrentMouseCell.Width = _emptyIndex
            CurrentMouseCell.Height = _emptyIndex
            MyBase.OnMouseLeave(e)
            _mouseLeft = True
        End If
    End Sub

    ''' <summary>
    ''' Raises CellMouseLeave for the remembered cell and forgets it, without the base MouseLeave
    ''' and without touching _mouseLeft, so the enter/leave pairing is unchanged.
    ''' </summary>
    Private Sub ClearHoverCell()


        If CurrentMouseCell.Width <> _emptyIndex Then
            If CurrentMouseCell.Height <> _emptyIndex Then
                RaiseEvent CellMouseLeave(Me, New CellEventArgs(CurrentMouseCell.Width, CurrentMouseCell.Height))
            End If
        End If
        CurrentMouseCell.Width = _emptyIndex
        CurrentMouseCell.Height = _emptyIndex
    End Sub

End Class
