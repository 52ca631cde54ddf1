' Handles a mouse press on the grid. It hit-tests the pointer into a row and column, keeps or
' commits any open editor, then acts on the region that was hit: a resize edge, the top-left
' corner, a column header, a row header or a data cell. Each region builds a candidate range in
' sel from the selection mode, Shift, Ctrl and merged cells, and raises the cancelable
' BeforeRowColChange and BeforeSelectionChange events before changing any state. Accepted changes
' go through MarkSelectedCells, LeaveCell/EnterCell, a rebuilt _selectedRanges, one RedrawGrid and
' the After events. Header presses may also arm the _dragStartCode timer for reordering.
Option Explicit On

Partial Public Class grdView
    Inherits Control

    ' Mouse Down
    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' rowColChanged records that a different current cell was proposed and BeforeRowColChange
        ' was raised. selectionChanged records the same for a new selection and
        ' BeforeSelectionChange. Each later step tests these flags together with the Cancel flags,
        ' so a step runs only for a change that was both proposed and not vetoed.
        Dim rowColChanged, selectionChanged As Boolean
        ' The candidate selection built by whichever branch runs, in the same row and column
        ' indices as mouseRow and mouseCol. It becomes the stored range only after the Before
        ' events allow it.
        Dim sel As CellRange
        ' Each flag is set when a press clears the hover highlight. A branch resets its flag after
        ' its own RedrawGrid call, so the grid is not repainted a second time at the end of that
        ' branch.
        Dim redrawCorner, redrawColumnHeader, redrawRowHeader As Boolean

        ' While an editor is open the control does not take focus here; the editor test and the
        ' commit further down decide what happens to the editor.
        If Not _isEditing Then Me.Focus()

        ' Holds the hit-tested position before any branch rewrites mouseRow or mouseCol. The
        ' header branches use it to look up the merge of the header cell that was actually
        ' pressed.
        Dim clickedCell As CellPosition
        Dim i, lastCol, j As Integer
        Dim newRange As RenteTia.CellRange
        Dim mouseCol, mouseRow, oldCol As Integer
        ' Snapshot of the current cell before the press. Every Before, After and CellLeave event
        ' reports it as the old position, and the branches compare against it to decide whether
        ' the current cell moved.
        Dim oldRow As Integer = _currentRow
        oldCol = _currentColumn
        ' When True, the reorder drag-start timer is not started. It is set by virtual mode, by
        ' any anchored merged range, and for rows also by a bound currency manager or a new row.
        Dim skipTimer As Boolean
        Dim existing As RenteTia.CellRange
        Dim key As String
        Dim rowColArgs As BeforeRowColChangeEventArgs
        Dim selArgs As BeforeSelectionChangeEventArgs
        Dim ctrl, shift, found As Boolean
        Dim colResizeArgs, rowResizeArgs As CellCancelEventArgs

        ' A press on empty space gives _emptyIndex here. That value is checked only after the
        ' editor test and the base call, so both of those still run for such a press.
        mouseRow = GetRowAt(e.Y)
        mouseCol = GetColumnAt(e.X)
        ' Edge hit-tests for resizing, each _emptyIndex when the pointer is not on an edge. They
        ' are stored in fields rather than locals, so their values outlive this call.
        RowResizeStart = GetRowResizeIndex(e.Y)
        ColumnResizeStart = GetColumnResizeIndex(e.X)

        ' CellPosition keeps the row in Width and the column in Height. _currentCell, _hoverCell
        ' and CurrentCell below follow the same convention.
        clickedCell.Width = mouseRow
        clickedCell.Height = mouseCol

        ' Any press cancels the pending hover and tooltip timers and hides the comment icon,
        ' whether or not it goes on to change anything.
        StopTimer(HoverTimerId)
        StopTimer(ToolTipTimerId)
        CommentIcon.Visible = False

        ' A click inside the cell being edited keeps the editor
        If _isEditing AndAlso mouseRow >= _firstRow AndAlso mouseCol >= _firstColumn Then
            ' A cell whose MergeIndex is -1 is not part of any merged range; any other MergeIndex
            ' indexes _mergedRanges. When both the clicked cell and the cell being edited are
            ' unmerged and they are the same cell, the click is swallowed so the editor stays
            ' open. Base MouseDown is skipped as well.
            If _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex = -1 Then
                If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex = -1 Then
                    If mouseRow = _currentCell.Width AndAlso mouseCol = _currentCell.Height Then Exit Sub
                End If
            ElseIf _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex <> -1 AndAlso _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).MergeIndex Then
                Exit Sub
            End If
        End If

        ' Base MouseDown handlers run only for presses that were not swallowed above. They run
        ' before the empty-space exit, so subscribers also see presses outside any cell.
        MyBase.OnMouseDown(e)

        ' Below here the press must have hit a real row and column, header or data; an off-grid
        ' press ends after the base event.
        If mouseRow = _emptyIndex Then Exit Sub
        If mouseCol = _emptyIndex Then Exit Sub

        ' Raised for every mouse button and before any pending edit is committed, so subscribers
        ' see the press even when the commit below fails.
        RaiseEvent CellMouseDown(Me, New CellMouseEventArgs(mouseRow, mouseCol, e))

        ' An editor that is still open here belongs to a different cell than the one clicked. If
        ' CommitEdit refuses, the whole press is dropped and neither the current cell nor the
        ' selection changes.
        If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub

        ' Only the left button resizes, selects or arms a drag; other buttons stop after
        ' CellMouseDown and the commit.
        If e.Button <> MouseButtons.Left Then Exit Sub

        ' Left Click
        existing = New RenteTia.CellRange()
        ' Default argument objects are created up front, so every later read of rowColArgs.Cancel
        ' and selArgs.Cancel has an object to read, even on paths that never raised the event.
        newRange = New RenteTia.CellRange()
        rowColArgs = New BeforeRowColChangeEventArgs()
        selArgs = New BeforeSelectionChangeEventArgs()

        ' Modifier state comes from the shared Control.ModifierKeys at handling time, not from the
        ' event arguments.
        shift = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
        ctrl = (Control.ModifierKeys And Keys.Control) = Keys.Control

        ' A column edge counts only in the header rows (mouseRow < _firstRow), and it is tested
        ' before the row edge. In the corner, a press near both kinds of edge therefore starts a
        ' column resize.
        If ColumnResizeStart <> _emptyIndex AndAlso mouseRow < _firstRow Then
            ' Column Resize start
            If ResizeBehavior <> ResizeMode.None AndAlso ResizeBehavior <> ResizeMode.Rows Then
                ' Row index -1 marks this as a column resize for BeforeUserResize handlers; the
                ' row branch passes column -1 in the same way.
                colResizeArgs = New CellCancelEventArgs(-1, ColumnResizeStart)
                RaiseEvent BeforeUserResize(Me, colResizeArgs)
                ' A vetoed resize clears ColumnResizeStart so no resize is tracked, and it shows
                ' the No cursor unless UseWaitCursor is on.
                If colResizeArgs.Cancel Then
                    ColumnResizeStart = _emptyIndex
                    If Not UseWaitCursor Then Cursor = Cursors.No
                Else
                    ' DragMode records the kind of drag in progress. ColumnResizeDelta starts from
                    ' the value read from the column's Height, the same value used as the offset
                    ' of the second guide below.
                    DragMode = DragKind.ColumnResize
                    ColumnResizeDelta = _columns(_columnOrder(ColumnResizeStart)).Height
                    ' Two dashed guides are drawn into DragBuffer: one just before
                    ' ColumnResizeEdge and one at that edge plus the column's Height, both bounded
                    ' by ResizeLimit.Y. RenderDragBuffer then presents the buffer. Example: an
                    ' edge of 120 and a Height of 80 put the guides at 119 and 199.
                    DrawVerticalDashes(DragBuffer.Graphics, ColumnResizeEdge - 1, 0, ResizeLimit.Y, True, True, False)
                    DrawHorizontalDashes(DragBuffer.Graphics, ColumnResizeEdge + _columns(_columnOrder(ColumnResizeStart)).Height - 1, 0, ResizeLimit.Y, True, True, False)
                    RenderDragBuffer()
                    ' With resize notification on, the pointer position is saved and a helper
                    ' tooltip shows the starting value of ColumnResizeDelta.
                    If IsNotifyingResize Then
                        ResizeMousePosition = MousePosition
                        ShowHelperTooltip("ResizeColumn", ColumnResizeDelta)
                    End If
                End If
            End If
        ElseIf RowResizeStart <> _emptyIndex AndAlso mouseCol < _firstColumn Then
            ' Row Resize start
            If ResizeBehavior <> ResizeMode.None AndAlso ResizeBehavior <> ResizeMode.Columns Then
                ' Mirrors the column case for rows. It needs the press in the header columns
                ' (mouseCol < _firstColumn), a ResizeBehavior that is neither None nor Columns,
                ' and a BeforeUserResize that is not cancelled.
                rowResizeArgs = New CellCancelEventArgs(RowResizeStart, -1)
                RaiseEvent BeforeUserResize(Me, rowResizeArgs)
                If rowResizeArgs.Cancel Then
                    RowResizeStart = _emptyIndex
                    If Not UseWaitCursor Then Cursor = Cursors.No
                Else
                    ' The row counterpart reads the row's Width where columns read Height. The
                    ' guides go at RowResizeEdge - 1 and at RowResizeEdge plus that Width, bounded
                    ' by ResizeLimit.X.
                    DragMode = DragKind.RowResize
                    RowResizeDelta = _rows(_rowOrder(RowResizeStart)).Width
                    DrawVerticalDashes(DragBuffer.Graphics, 0, RowResizeEdge - 1, ResizeLimit.X, False, True, False)
                    DrawHorizontalDashes(DragBuffer.Graphics, 0, RowResizeEdge + _rows(_rowOrder(RowResizeStart)).Width - 1, ResizeLimit.X, False, True, False)
                    RenderDragBuffer()
                    If IsNotifyingResize Then
                        ResizeMousePosition = MousePosition
                        ShowHelperTooltip("ResizeRow", RowResizeDelta)
                    End If
                End If
            End If
        Else
            ' A corner press needs both indices in the header area and no resize edge hit. The
            ' grid must also have at least one data row and one data column, so _rowCount differs
            ' from _firstRow and _columnCount from _firstColumn.
            If mouseRow < _firstRow AndAlso mouseCol < _firstColumn AndAlso RowResizeStart = _emptyIndex AndAlso ColumnResizeStart = _emptyIndex AndAlso _rowCount <> _firstRow AndAlso _columnCount <> _firstColumn Then
                ' User clicked on the top left corner
                _clickPending = True
                ' Each region leaves its own pair of values for _clickPending and _charHandled:
                ' the corner True/True, a column header True/False, a row header False/True and a
                ' data cell False/False.
                _charHandled = True
                ' If a hover cell is tracked, it is cleared and the corner is marked for a
                ' repaint.
                If _hoverCell.Width <> _emptyIndex AndAlso _hoverCell.Height <> _emptyIndex Then
                    _hoverCell.Width = _emptyIndex
                    _hoverCell.Height = _emptyIndex
                    redrawCorner = True
                End If
                ' The corner selects everything only when both _extendToLastRow and _multiSelect
                ' are on; otherwise the press only clears the hover state.
                If _extendToLastRow AndAlso _multiSelect Then
                    ' Finds the first visible data row; Exit For leaves i on it. If every row is
                    ' hidden, the loop ends with i = _rowCount, which fails the next test and
                    ' falls back to _firstRow. Example: _firstRow 1 with rows 1 and 2 hidden and
                    ' row 3 visible gives i = 3.
                    For i = _firstRow To _rowCount - 1
                        If Not _rows(_rowOrder(i)).IsHidden Then Exit For
                    Next
                    If i <= _rowCount - 1 Then
                        mouseRow = i
                    Else
                        mouseRow = _firstRow
                    End If
                    ' Runs the same scan for columns; with no visible column, j ends at
                    ' _columnCount and the fallback is _firstColumn. The row and column found
                    ' become the proposed current cell.
                    For j = _firstColumn To _columnCount - 1
                        If Not _columns(_columnOrder(j)).IsHidden Then Exit For
                    Next
                    If j <= _columnCount - 1 Then
                        mouseCol = j
                    Else
                        mouseCol = _firstColumn
                    End If
                    ' BeforeRowColChange is raised only when the first visible cell differs from
                    ' the current one. Otherwise rowColArgs keeps its default instance.
                    If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                        rowColChanged = True
                        rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                        RaiseEvent BeforeRowColChange(Me, rowColArgs)
                    End If
                    ' With no move or an allowed move, the whole data area is selected. After a
                    ' veto the current cell stays, and the range runs from it to the last row and
                    ' column, shaped by the mode. Example: ByRow, vetoed, _currentRow 5,
                    ' _firstColumn 1, 10 rows, 6 columns gives rows 5..9 and columns 1..5.
                    If Not rowColArgs.Cancel Then
                        sel.StartRow = _firstRow
                        sel.StartColumn = _firstColumn
                        sel.EndRow = _rowCount - 1
                        sel.EndColumn = _columnCount - 1
                    ElseIf _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                        sel.StartRow = _currentRow
                        sel.StartColumn = _firstColumn
                        sel.EndRow = _rowCount - 1
                        sel.EndColumn = _columnCount - 1
                    ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                        sel.StartRow = _firstRow
                        sel.StartColumn = _currentColumn
                        sel.EndRow = _rowCount - 1
                        sel.EndColumn = _columnCount - 1
                    Else
                        sel.StartRow = _currentRow
                        sel.StartColumn = _currentColumn
                        sel.EndRow = _rowCount - 1
                        sel.EndColumn = _columnCount - 1
                    End If
                    ' The selection counts as changed when any stored range differs from sel in
                    ' any bound; the loop stops at the first difference. With _selectedRanges
                    ' empty the loop never runs and selectionChanged stays False, so this path
                    ' does not replace an empty selection.
                    For Each existing In _selectedRanges
                        If sel.StartRow <> existing.FirstRow OrElse sel.StartColumn <> existing.FirstCol OrElse sel.EndRow <> existing.LastRow OrElse sel.EndColumn <> existing.LastCol Then
                            selectionChanged = True
                            Exit For
                        End If
                    Next
                    ' Raised after BeforeRowColChange, and even after that event was cancelled, in
                    ' which case it carries the fallback range chosen above.
                    If selectionChanged Then
                        selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                        RaiseEvent BeforeSelectionChange(Me, selArgs)
                    End If
                    ' Cells are marked when an allowed move or an allowed selection change
                    ' remains. A vetoed selection blocks both, so cancelling BeforeSelectionChange
                    ' also keeps the current cell where it was.
                    If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                        MarkSelectedCells(sel)
                        ' The proposed current cell also gets IsVisible set in its CellDetails,
                        ' alongside whatever MarkSelectedCells handled.
                        If mouseRow <> _emptyIndex AndAlso mouseCol <> _emptyIndex Then
                            _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).IsVisible = True
                        End If
                    End If
                    ' Event order for a move is CellLeave for the old cell, LeaveCell, the update
                    ' of the current indices, EnterCell and then CellEnter. LeaveCell and
                    ' EnterCell run only when the row changes, so a move within one row raises
                    ' just the two events.
                    If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                        RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                        If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                        _currentRow = mouseRow
                        _currentColumn = mouseCol
                        If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                        RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                    End If
                    ' The stored selection is replaced by exactly one range. Clear runs first, so
                    ' the key added next cannot collide with the key of an earlier range.
                    If selectionChanged AndAlso Not selArgs.Cancel Then
                        newRange = New RenteTia.CellRange()
                        ' The start row as text serves both as Label and as the collection key;
                        ' for example, a range starting at row 3 is stored under "3".
                        newRange.Label = CStr(sel.StartRow)
                        newRange.FirstRow = sel.StartRow
                        newRange.LastRow = sel.EndRow
                        newRange.FirstCol = sel.StartColumn
                        newRange.LastCol = sel.EndColumn
                        _selectedRanges.Clear()
                        _selectedRanges.Add(newRange, newRange.Label)
                    End If
                    ' One RedrawGrid covers the selection, the move and the hover change, so
                    ' redrawCorner is cleared to avoid a second repaint at the end of the branch.
                    If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                        If _autoRedraw Then RedrawGrid(False)
                        redrawCorner = False
                    End If
                    ' After events come last, once state and painting are done, and only for
                    ' Before events that were raised and not vetoed.
                    If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                        RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                    End If
                    If selectionChanged AndAlso Not selArgs.Cancel Then
                        RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                    End If
                End If
                ' Repaints for the hover clear only when no selection path has already redrawn the
                ' grid.
                If redrawCorner AndAlso _autoRedraw Then RedrawGrid(False)

            ElseIf mouseRow < _firstRow AndAlso mouseCol >= _firstColumn AndAlso _rowCount <> _firstRow AndAlso _columnCount <> _firstColumn Then
                ' User clicked on a column header
                DragMode = DragKind.ColumnHeaderDrag
                ' A column header press starts a ColumnHeaderDrag, clears _charHandled and sets
                ' _clickPending.
                _charHandled = False
                _clickPending = True
                If _hoverCell.Width <> _emptyIndex AndAlso _hoverCell.Height <> _emptyIndex Then
                    _hoverCell.Width = _emptyIndex
                    _hoverCell.Height = _emptyIndex
                    redrawColumnHeader = True
                End If
                ' IsScrollingLeft is set when the pressed column lies among the fixed columns.
                ' Example: with _firstColumn 1 and _fixedColumnCount 2, columns 1 and 2 set it and
                ' column 3 does not.
                IsScrollingLeft = False
                If mouseCol < _firstColumn + _fixedColumnCount Then IsScrollingLeft = True
                ' With multi-select, Shift extends a column range except in the row-based modes.
                ' Without Shift (a plain or Ctrl press), the press selects the clicked column
                ' span. Without multi-select, the final Else of this branch handles the press.
                If _multiSelect Then
                    ' With Shift, the range runs inclusively between the current column and the
                    ' pressed one, in either order. The current column stays as the fixed end of
                    ' the range.
                    If shift AndAlso _selectionMode <> RenteTia.SelectionMode.ByRow AndAlso _selectionMode <> RenteTia.SelectionMode.ListBox Then
                        If _selectionMode = RenteTia.SelectionMode.ByColumn Then
                            ' With _extendToLastRow, the current row moves to the first visible
                            ' row, using the same scan and fallback as the corner. Only the row is
                            ' proposed to change, so the args carry oldCol as the new column.
                            If _extendToLastRow Then
                                For i = _firstRow To _rowCount - 1
                                    If Not _rows(_rowOrder(i)).IsHidden Then Exit For
                                Next
                                If i <= _rowCount - 1 Then
                                    mouseRow = i
                                Else
                                    mouseRow = _firstRow
                                End If
                                If mouseRow <> oldRow Then
                                    rowColChanged = True
                                    rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, oldCol)
                                    RaiseEvent BeforeRowColChange(Me, rowColArgs)
                                End If
                            End If
                            ' ByColumn covers every data row whatever the outcome of
                            ' BeforeRowColChange.
                            sel.StartRow = _firstRow
                            sel.EndRow = _rowCount - 1
                            ' The smaller index becomes the start. Example: current column 5 and
                            ' pressed column 2 give StartColumn 2 and EndColumn 5.
                            If _currentColumn < mouseCol Then
                                sel.StartColumn = _currentColumn
                                sel.EndColumn = mouseCol
                            Else
                                sel.StartColumn = mouseCol
                                sel.EndColumn = _currentColumn
                            End If
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            If _extendToLastRow Then
                                For i = _firstRow To _rowCount - 1
                                    If Not _rows(_rowOrder(i)).IsHidden Then Exit For
                                Next
                                If i <= _rowCount - 1 Then
                                    mouseRow = i
                                Else
                                    mouseRow = _firstRow
                                End If
                                If mouseRow <> oldRow Then
                                    rowColChanged = True
                                    rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, oldCol)
                                    RaiseEvent BeforeRowColChange(Me, rowColArgs)
                                End If
                                ' In Free mode, a vetoed row move keeps the rows from _currentRow
                                ' to the last row instead of all rows.
                                If Not rowColArgs.Cancel Then
                                    sel.StartRow = _firstRow
                                    sel.EndRow = _rowCount - 1
                                Else
                                    sel.StartRow = _currentRow
                                    sel.EndRow = _rowCount - 1
                                End If
                                If _currentColumn < mouseCol Then
                                    sel.StartColumn = _currentColumn
                                    sel.EndColumn = mouseCol
                                Else
                                    sel.StartColumn = mouseCol
                                    sel.EndColumn = _currentColumn
                                End If
                            Else
                                ' Free mode without _extendToLastRow limits the range to the
                                ' current row across the column span.
                                sel.StartRow = _currentRow
                                sel.EndRow = _currentRow
                                If _currentColumn < mouseCol Then
                                    sel.StartColumn = _currentColumn
                                    sel.EndColumn = mouseCol
                                Else
                                    sel.StartColumn = mouseCol
                                    sel.EndColumn = _currentColumn
                                End If
                            End If
                        End If
                        ' Uses the same change test as the corner: any stored range that differs
                        ' in a bound sets selectionChanged, and an empty collection leaves it
                        ' False.
                        For Each existing In _selectedRanges
                            If sel.StartRow <> existing.FirstRow OrElse sel.StartColumn <> existing.FirstCol OrElse sel.EndRow <> existing.LastRow OrElse sel.EndColumn <> existing.LastCol Then
                                selectionChanged = True
                                Exit For
                            End If
                        Next
                        If selectionChanged Then
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        End If
                        If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                            MarkSelectedCells(sel)
                            If mouseRow <> _emptyIndex AndAlso mouseCol <> _emptyIndex Then
                                ' The flag goes to _currentColumn rather than mouseCol, because a
                                ' Shift extension leaves the current column in place.
                                _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(_currentColumn)).IsVisible = True
                            End If
                        End If
                        ' Only _currentRow is updated here. _currentColumn keeps its value, so the
                        ' next Shift press measures from the same column.
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                            If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                            _currentRow = mouseRow
                            If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                            RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            newRange = New RenteTia.CellRange()
                            newRange.Label = CStr(sel.StartRow)
                            newRange.FirstRow = sel.StartRow
                            newRange.LastRow = sel.EndRow
                            newRange.FirstCol = sel.StartColumn
                            newRange.LastCol = sel.EndColumn
                            _selectedRanges.Clear()
                            _selectedRanges.Add(newRange, newRange.Label)
                        End If
                        If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                            If _autoRedraw Then RedrawGrid(False)
                            redrawColumnHeader = False
                        End If
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                        End If
                    Else
                        ' A plain or Ctrl press on a column header in multi-select mode comes
                        ' here.
                        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                            ' ByRow and ListBox cannot select a column, so the row is pinned and
                            ' the range is that row at full width. Only a different pressed column
                            ' raises BeforeRowColChange.
                            mouseRow = oldRow
                            sel.StartRow = mouseRow
                            sel.EndRow = mouseRow
                            sel.StartColumn = _firstColumn
                            sel.EndColumn = _columnCount - 1
                            If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                                rowColChanged = True
                                rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                                RaiseEvent BeforeRowColChange(Me, rowColArgs)
                            End If
                        ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                            ' ByColumn moves the current row to the first visible row when
                            ' _extendToLastRow is on and keeps it otherwise. The pressed column
                            ' becomes the proposed current column.
                            If _extendToLastRow Then
                                For i = _firstRow To _rowCount - 1
                                    If Not _rows(_rowOrder(i)).IsHidden Then Exit For
                                Next
                                If i <= _rowCount - 1 Then
                                    mouseRow = i
                                Else
                                    mouseRow = _firstRow
                                End If
                            Else
                                mouseRow = oldRow
                            End If
                            If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                                rowColChanged = True
                                rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                                RaiseEvent BeforeRowColChange(Me, rowColArgs)
                            End If
                            ' ByColumn always spans every data row; only the column span depends
                            ' on _extendToLastRow and the outcome of BeforeRowColChange.
                            sel.StartRow = _firstRow
                            sel.EndRow = _rowCount - 1
                            If _extendToLastRow Then
                                If Not rowColArgs.Cancel Then
                                    sel.StartColumn = mouseCol
                                    sel.EndColumn = mouseCol
                                    ' clickedCell still holds the header position that was
                                    ' pressed, so a merged header widens the range to the columns
                                    ' of its merge. Example: a header merged over columns 3..5,
                                    ' pressed at column 4, selects columns 3 to 5, while mouseCol
                                    ' stays 4.
                                    If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                                        sel.StartColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartColumn
                                        sel.EndColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndColumn
                                    End If
                                ElseIf _currentColumn < mouseCol Then
                                    sel.StartColumn = _currentColumn
                                    sel.EndColumn = mouseCol
                                Else
                                    sel.StartColumn = mouseCol
                                    sel.EndColumn = _currentColumn
                                End If
                            ElseIf Not rowColArgs.Cancel Then
                                sel.StartColumn = mouseCol
                                sel.EndColumn = mouseCol
                                If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                                    sel.StartColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartColumn
                                    sel.EndColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndColumn
                                End If
                            Else
                                ' After a veto without _extendToLastRow, only the old column stays
                                ' selected.
                                sel.StartColumn = oldCol
                                sel.EndColumn = oldCol
                            End If
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            ' Free mode moves the row the same way as ByColumn; the shape of the
                            ' range then depends on _extendToLastRow and the veto.
                            If _extendToLastRow Then
                                For i = _firstRow To _rowCount - 1
                                    If Not _rows(_rowOrder(i)).IsHidden Then Exit For
                                Next
                                If i <= _rowCount - 1 Then
                                    mouseRow = i
                                Else
                                    mouseRow = _firstRow
                                End If
                            Else
                                mouseRow = oldRow
                            End If
                            If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                                rowColChanged = True
                                rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                                RaiseEvent BeforeRowColChange(Me, rowColArgs)
                            End If
                            If _extendToLastRow Then
                                If Not rowColArgs.Cancel Then
                                    ' With _extendToLastRow and no veto, the pressed column, or
                                    ' the merged header's column span, is selected over all rows.
                                    sel.StartRow = _firstRow
                                    sel.EndRow = _rowCount - 1
                                    sel.StartColumn = mouseCol
                                    sel.EndColumn = mouseCol
                                    If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                                        sel.StartColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartColumn
                                        sel.EndColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndColumn
                                    End If
                                Else
                                    ' After a veto with _extendToLastRow, the columns between the
                                    ' current and the pressed column are selected from _currentRow
                                    ' down to the last row.
                                    If _currentColumn < mouseCol Then
                                        sel.StartColumn = _currentColumn
                                        sel.EndColumn = mouseCol
                                    Else
                                        sel.StartColumn = mouseCol
                                        sel.EndColumn = _currentColumn
                                    End If
                                    sel.StartRow = _currentRow
                                    sel.EndRow = _rowCount - 1
                                End If
                            ElseIf Not rowColArgs.Cancel Then
                                ' Without _extendToLastRow, an allowed press selects only the old
                                ' row's cell in the pressed column, or across the merged header's
                                ' column span.
                                sel.StartRow = oldRow
                                sel.EndRow = oldRow
                                sel.StartColumn = mouseCol
                                sel.EndColumn = mouseCol
                                If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                                    sel.StartColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartColumn
                                    sel.EndColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndColumn
                                End If
                            Else
                                ' After a veto without _extendToLastRow, the columns between the
                                ' current and the pressed column are selected from _firstRow down
                                ' to _currentRow.
                                If _currentColumn < mouseCol Then
                                    sel.StartColumn = _currentColumn
                                    sel.EndColumn = mouseCol
                                Else
                                    sel.StartColumn = mouseCol
                                    sel.EndColumn = _currentColumn
                                End If
                                sel.StartRow = _firstRow
                                sel.EndRow = _currentRow
                            End If
                        End If
                        ' Uses the same change test as above; an empty _selectedRanges leaves
                        ' selectionChanged False.
                        For Each existing In _selectedRanges
                            If sel.StartRow <> existing.FirstRow OrElse sel.StartColumn <> existing.FirstCol OrElse sel.EndRow <> existing.LastRow OrElse sel.EndColumn <> existing.LastCol Then
                                selectionChanged = True
                                Exit For
                            End If
                        Next
                        If selectionChanged Then
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        End If
                        ' This apply block follows the corner's order: mark the cells, flag the
                        ' new current cell, leave and enter, replace the stored range, redraw,
                        ' then raise the After events.
                        If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                            MarkSelectedCells(sel)
                            If mouseRow <> _emptyIndex AndAlso mouseCol <> _emptyIndex Then
                                _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).IsVisible = True
                            End If
                        End If
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                            If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                            _currentRow = mouseRow
                            _currentColumn = mouseCol
                            If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                            RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            newRange = New RenteTia.CellRange()
                            newRange.Label = CStr(sel.StartRow)
                            newRange.FirstRow = sel.StartRow
                            newRange.LastRow = sel.EndRow
                            newRange.FirstCol = sel.StartColumn
                            newRange.LastCol = sel.EndColumn
                            _selectedRanges.Clear()
                            _selectedRanges.Add(newRange, newRange.Label)
                        End If
                        If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                            If _autoRedraw Then RedrawGrid(False)
                            redrawColumnHeader = False
                        End If
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                        End If
                    End If
                Else
                    ' Without multi-select, a column header press never moves the row; only the
                    ' column can change.
                    mouseRow = oldRow
                    ' ByRow and ListBox keep the current row at full width. ByColumn takes the
                    ' pressed column, widened by a merged header, over all rows. Other modes take
                    ' one cell in the current row, widened to a merged header's columns.
                    If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                        sel.StartRow = mouseRow
                        sel.EndRow = mouseRow
                        sel.StartColumn = _firstColumn
                        sel.EndColumn = _columnCount - 1
                    ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                        sel.StartRow = _firstRow
                        sel.EndRow = _rowCount - 1
                        sel.StartColumn = mouseCol
                        sel.EndColumn = mouseCol
                        If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                            sel.StartColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartColumn
                            sel.EndColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndColumn
                        End If
                    Else
                        sel.StartRow = mouseRow
                        sel.EndRow = mouseRow
                        sel.StartColumn = mouseCol
                        sel.EndColumn = mouseCol
                        If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                            sel.StartColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartColumn
                            sel.EndColumn = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndColumn
                        End If
                    End If
                    ' The proposed move can only be a column change here, because mouseRow was
                    ' pinned to oldRow.
                    If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                        rowColChanged = True
                        rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                        RaiseEvent BeforeRowColChange(Me, rowColArgs)
                    End If
                    ' A selection change is proposed only when the move was not vetoed and the
                    ' axis that matters for the mode changed: any move in Free, a new column in
                    ' ByColumn, a new row in ByRow or ListBox. Because the row is pinned, ByRow
                    ' and ListBox never propose one here.
                    If Not rowColArgs.Cancel Then
                        If (_selectionMode = RenteTia.SelectionMode.Free AndAlso rowColChanged) OrElse (_selectionMode = RenteTia.SelectionMode.ByColumn AndAlso mouseCol <> oldCol) OrElse ((_selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox) AndAlso mouseRow <> oldRow) Then
                            selectionChanged = True
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        End If
                    End If
                    If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                        MarkSelectedCells(sel)
                        If mouseRow <> _emptyIndex AndAlso mouseCol <> _emptyIndex Then
                            _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).IsVisible = True
                        End If
                    End If
                    If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                        RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                        If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                        _currentRow = mouseRow
                        _currentColumn = mouseCol
                        If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                        RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                    End If
                    If selectionChanged AndAlso Not selArgs.Cancel Then
                        newRange = New RenteTia.CellRange()
                        newRange.Label = CStr(sel.StartRow)
                        newRange.FirstRow = sel.StartRow
                        newRange.LastRow = sel.EndRow
                        newRange.FirstCol = sel.StartColumn
                        newRange.LastCol = sel.EndColumn
                        _selectedRanges.Clear()
                        _selectedRanges.Add(newRange, newRange.Label)
                    End If
                    If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                        If _autoRedraw Then RedrawGrid(False)
                        redrawColumnHeader = False
                    End If
                    If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                        RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                    End If
                    If selectionChanged AndAlso Not selArgs.Cancel Then
                        RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                    End If
                End If
                ' Repaints for the cleared hover only when no selection path has already redrawn
                ' the grid.
                If redrawColumnHeader AndAlso _autoRedraw Then RedrawGrid(False)
                ' When columns may be reordered, any pending drag-start timer is stopped and
                ' IsMouseDown is cleared. The timer is then started again unless something sets
                ' skipTimer.
                If _reorderMode = ReorderMode.Columns OrElse _reorderMode = ReorderMode.Both Then
                    IsMouseDown = False
                    If TimerRunningFlags(_dragStartCode) Then StopTimer(_dragStartCode)
                    skipTimer = False
                    ' Virtual mode, or any merged range with IsAnchored set, keeps the drag-start
                    ' timer off; the scan stops at the first anchored range.
                    If IsVirtualMode Then skipTimer = True
                    ' The loop runs from 0 to UBound, so an array whose UBound is -1 skips it.
                    For i = 0 To UBound(_mergedRanges)
                        If _mergedRanges(i).IsAnchored Then
                            skipTimer = True
                            Exit For
                        End If
                    Next
                    ' The pointer position at the press is saved in _dragMousePosition, and the
                    ' _dragStartCode timer is started with 500.
                    If Not skipTimer Then
                        _dragMousePosition = MousePosition
                        StartTimer(_dragStartCode, 500)
                    End If
                End If

            ElseIf mouseRow < _firstRow AndAlso mouseCol >= _firstColumn AndAlso (_rowCount = _firstRow OrElse _columnCount = _firstColumn) Then
                ' Column header of an empty grid
                DragMode = DragKind.ColumnHeaderDrag
                ' An empty grid has nothing to select, so a column header press only prepares a
                ' possible reorder drag, under the same timer rules as a populated grid.
                If _reorderMode = ReorderMode.Columns OrElse _reorderMode = ReorderMode.Both Then
                    IsMouseDown = False
                    If TimerRunningFlags(_dragStartCode) Then StopTimer(_dragStartCode)
                    skipTimer = False
                    If IsVirtualMode Then skipTimer = True
                    For i = 0 To UBound(_mergedRanges)
                        If _mergedRanges(i).IsAnchored Then
                            skipTimer = True
                            Exit For
                        End If
                    Next
                    If Not skipTimer Then
                        _dragMousePosition = MousePosition
                        StartTimer(_dragStartCode, 500)
                    End If
                End If

            ElseIf mouseCol < _firstColumn AndAlso mouseRow >= _firstRow AndAlso _rowCount <> _firstRow AndAlso _columnCount <> _firstColumn Then
                ' User clicked on a row header
                DragMode = DragKind.RowHeaderDrag
                ' A row header press starts a RowHeaderDrag, clears _clickPending and sets
                ' _charHandled.
                _charHandled = True
                _clickPending = False
                If _hoverCell.Width <> _emptyIndex AndAlso _hoverCell.Height <> _emptyIndex Then
                    _hoverCell.Width = _emptyIndex
                    _hoverCell.Height = _emptyIndex
                    redrawRowHeader = True
                End If
                IsScrollingUp = False
                ' IsScrollingUp is the row counterpart of IsScrollingLeft and is set when the
                ' pressed row lies among the fixed rows.
                If mouseRow < _firstRow + _fixedRowCount Then IsScrollingUp = True
                If _multiSelect Then
                    ' Ctrl in ListBox mode works on whole rows. The range is the pressed row at
                    ' full width, widened to a merged header's rows, and the current column is
                    ' kept.
                    If ctrl AndAlso _selectionMode = RenteTia.SelectionMode.ListBox Then
                        mouseCol = oldCol
                        sel.StartRow = mouseRow
                        sel.EndRow = mouseRow
                        If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                            sel.StartRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartRow
                            sel.EndRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndRow
                        End If
                        sel.StartColumn = _firstColumn
                        sel.EndColumn = _columnCount - 1
                        found = False
                        ' found is set when the pressed row lies inside any stored range. It
                        ' decides between re-flagging an existing block and starting a new one.
                        For Each existing In _selectedRanges
                            If mouseRow >= existing.FirstRow AndAlso mouseRow <= existing.LastRow Then
                                found = True
                                key = existing.Label
                                Exit For
                            End If
                        Next
                        If found Then
                            ' Flags only the fixed columns and the scrolled span. The columns run
                            ' from _firstColumn through the fixed ones, then jump to
                            ' _scrollLeftColumn and continue to lastCol. Example: _firstColumn 1,
                            ' _fixedColumnCount 2, _scrollLeftColumn 7, lastCol 10 visits 1, 2, 7,
                            ' 8, 9 and 10. The jump works because the For variable is assigned
                            ' inside the loop.
                            lastCol = GetLastVisibleColumn()
                            For i = sel.StartRow To sel.EndRow
                                For j = _firstColumn To lastCol
                                    If j = _firstColumn + _fixedColumnCount Then
                                        j = _scrollLeftColumn
                                        If j > lastCol Then Exit For
                                    End If
                                    ' Hidden columns and columns whose Height is 0 are skipped.
                                    If Not _columns(_columnOrder(j)).IsHidden AndAlso _columns(_columnOrder(j)).Height <> 0 Then
                                        _rows(_rowOrder(i)).CellDetails(_columnOrder(j)).IsVisible = True
                                    End If
                                Next
                            Next
                            ' For a row that is already selected, no event is raised and the
                            ' current cell does not move. _dragMode becomes Fit, and the anchor
                            ' rows and _activeRange take the pressed block. _selectedRanges is not
                            ' changed on this path.
                            _dragMode = DragMode2.Fit
                            _anchorRow = sel.StartRow
                            _anchorRowEnd = sel.EndRow
                            _activeRange.StartRow = sel.StartRow
                            _activeRange.EndRow = sel.EndRow
                            _activeRange.StartColumn = sel.StartColumn
                            _activeRange.EndColumn = sel.EndColumn
                        Else
                            ' For a row that is not selected, a move is always proposed, and the
                            ' selection event is raised only when that move is allowed.
                            rowColChanged = True
                            rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                            RaiseEvent BeforeRowColChange(Me, rowColArgs)
                            If Not rowColArgs.Cancel Then
                                selectionChanged = True
                                selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                                RaiseEvent BeforeSelectionChange(Me, selArgs)
                            End If
                            If Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                                lastCol = GetLastVisibleColumn()
                                For i = sel.StartRow To sel.EndRow
                                    For j = _firstColumn To lastCol
                                        If j = _firstColumn + _fixedColumnCount Then
                                            j = _scrollLeftColumn
                                            If j > lastCol Then Exit For
                                        End If
                                        If Not _columns(_columnOrder(j)).IsHidden AndAlso _columns(_columnOrder(j)).Height <> 0 Then
                                            _rows(_rowOrder(i)).CellDetails(_columnOrder(j)).IsVisible = True
                                        End If
                                    Next
                                Next
                                ' With ByRow focus rectangles, the cells of the current row
                                ' (before the move) are flagged too. Otherwise only the current
                                ' cell is flagged, and only when neither index is -1.
                                If _focusRectMode = FocusRectMode.ByRow Then
                                    For j = _firstColumn To lastCol
                                        If j = _firstColumn + _fixedColumnCount Then
                                            j = _scrollLeftColumn
                                            If j > lastCol Then Exit For
                                        End If
                                        If Not _columns(_columnOrder(j)).IsHidden AndAlso _columns(_columnOrder(j)).Height <> 0 Then
                                            _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(j)).IsVisible = True
                                        End If
                                    Next
                                ElseIf _currentRow <> -1 AndAlso _currentColumn <> -1 Then
                                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).IsVisible = True
                                End If
                                RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                                If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                                _currentRow = mouseRow
                                _currentColumn = mouseCol
                                If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                                RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                                ' A new block sets _dragMode to Fixed rather than Fit, with the
                                ' same anchor rows and _activeRange; _selectedRanges is again left
                                ' unchanged.
                                _dragMode = DragMode2.Fixed
                                _anchorRow = sel.StartRow
                                _anchorRowEnd = sel.EndRow
                                _activeRange.StartRow = sel.StartRow
                                _activeRange.EndRow = sel.EndRow
                                _activeRange.StartColumn = sel.StartColumn
                                _activeRange.EndColumn = sel.EndColumn
                            End If
                        End If
                        ' This Ctrl path redraws whenever _autoRedraw is on, even when every event
                        ' was vetoed or none was raised.
                        If _autoRedraw Then RedrawGrid(False)
                        redrawRowHeader = False
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                        End If
                    ElseIf shift AndAlso _selectionMode <> RenteTia.SelectionMode.ByColumn Then
                        ' Shift on a row header extends a row range, inclusively, between the
                        ' current and the pressed row at full width. The current row stays as the
                        ' fixed end.
                        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                            ' With _extendToLastRow, the current column moves to the first visible
                            ' column. The scan and its fallback to _firstColumn work like the
                            ' corner's row scan.
                            If _extendToLastRow Then
                                For j = _firstColumn To _columnCount - 1
                                    If Not _columns(_columnOrder(j)).IsHidden Then Exit For
                                Next
                                If j <= _columnCount - 1 Then
                                    mouseCol = j
                                Else
                                    mouseCol = _firstColumn
                                End If
                                If mouseCol <> oldCol Then
                                    rowColChanged = True
                                    rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, oldRow, mouseCol)
                                    RaiseEvent BeforeRowColChange(Me, rowColArgs)
                                End If
                            End If
                            If _currentRow < mouseRow Then
                                sel.StartRow = _currentRow
                                sel.EndRow = mouseRow
                            Else
                                sel.StartRow = mouseRow
                                sel.EndRow = _currentRow
                            End If
                            sel.StartColumn = _firstColumn
                            sel.EndColumn = _columnCount - 1
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            ' In Free mode with _extendToLastRow, the range is full width, or runs
                            ' from _currentColumn to the last column after a veto. Without
                            ' _extendToLastRow, only the old column is selected across the row
                            ' span.
                            If _extendToLastRow Then
                                For j = _firstColumn To _columnCount - 1
                                    If Not _columns(_columnOrder(j)).IsHidden Then Exit For
                                Next
                                If j <= _columnCount - 1 Then
                                    mouseCol = j
                                Else
                                    mouseCol = _firstColumn
                                End If
                                If mouseCol <> oldCol Then
                                    rowColChanged = True
                                    rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, oldRow, mouseCol)
                                    RaiseEvent BeforeRowColChange(Me, rowColArgs)
                                End If
                                If Not rowColArgs.Cancel Then
                                    sel.StartColumn = _firstColumn
                                    sel.EndColumn = _columnCount - 1
                                Else
                                    sel.StartColumn = _currentColumn
                                    sel.EndColumn = _columnCount - 1
                                End If
                                If _currentRow < mouseRow Then
                                    sel.StartRow = _currentRow
                                    sel.EndRow = mouseRow
                                Else
                                    sel.StartRow = mouseRow
                                    sel.EndRow = _currentRow
                                End If
                            Else
                                If _currentRow < mouseRow Then
                                    sel.StartRow = _currentRow
                                    sel.EndRow = mouseRow
                                Else
                                    sel.StartRow = mouseRow
                                    sel.EndRow = _currentRow
                                End If
                                sel.StartColumn = oldCol
                                sel.EndColumn = oldCol
                            End If
                        End If
                        ' Uses the same change test as above.
                        For Each existing In _selectedRanges
                            If sel.StartRow <> existing.FirstRow OrElse sel.StartColumn <> existing.FirstCol OrElse sel.EndRow <> existing.LastRow OrElse sel.EndColumn <> existing.LastCol Then
                                selectionChanged = True
                                Exit For
                            End If
                        Next
                        If selectionChanged Then
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        End If
                        If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                            MarkSelectedCells(sel)
                            If mouseRow <> _emptyIndex AndAlso mouseCol <> _emptyIndex Then
                                ' The flag goes to the unchanged current row, at the possibly
                                ' moved column.
                                _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(mouseCol)).IsVisible = True
                            End If
                        End If
                        ' Only _currentColumn changes. _currentRow stays as the Shift anchor, and
                        ' LeaveCell and EnterCell are not called.
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                            _currentColumn = mouseCol
                            RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            newRange = New RenteTia.CellRange()
                            newRange.Label = CStr(sel.StartRow)
                            newRange.FirstRow = sel.StartRow
                            newRange.LastRow = sel.EndRow
                            newRange.FirstCol = sel.StartColumn
                            newRange.LastCol = sel.EndColumn
                            _selectedRanges.Clear()
                            _selectedRanges.Add(newRange, newRange.Label)
                        End If
                        If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                            If _autoRedraw Then RedrawGrid(False)
                            redrawRowHeader = False
                        End If
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                        End If
                    Else
                        ' A plain press, or a Ctrl press outside ListBox mode, on a row header in
                        ' multi-select mode comes here.
                        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                            ' In ByRow and ListBox, the current column moves to the first visible
                            ' column when _extendToLastRow is on and stays otherwise. The pressed
                            ' row becomes the proposed current row.
                            If _extendToLastRow Then
                                For j = _firstColumn To _columnCount - 1
                                    If Not _columns(_columnOrder(j)).IsHidden Then Exit For
                                Next
                                If j <= _columnCount - 1 Then
                                    mouseCol = j
                                Else
                                    mouseCol = _firstColumn
                                End If
                            Else
                                mouseCol = oldCol
                            End If
                            If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                                rowColChanged = True
                                rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                                RaiseEvent BeforeRowColChange(Me, rowColArgs)
                            End If
                            ' An allowed press selects the pressed row, widened to a merged
                            ' header's rows. After a veto, _extendToLastRow selects the rows
                            ' between the current and the pressed row; without it only the old row
                            ' is selected. All of these span the full width.
                            If _extendToLastRow Then
                                If Not rowColArgs.Cancel Then
                                    sel.StartRow = mouseRow
                                    sel.EndRow = mouseRow
                                    If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                                        sel.StartRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartRow
                                        sel.EndRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndRow
                                    End If
                                ElseIf _currentRow < mouseRow Then
                                    sel.StartRow = _currentRow
                                    sel.EndRow = mouseRow
                                Else
                                    sel.StartRow = mouseRow
                                    sel.EndRow = _currentRow
                                End If
                            ElseIf Not rowColArgs.Cancel Then
                                sel.StartRow = mouseRow
                                sel.EndRow = mouseRow
                                If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                                    sel.StartRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartRow
                                    sel.EndRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndRow
                                End If
                            Else
                                sel.StartRow = oldRow
                                sel.EndRow = oldRow
                            End If
                            sel.StartColumn = _firstColumn
                            sel.EndColumn = _columnCount - 1
                        ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                            ' ByColumn cannot select a row, so the column is pinned and the whole
                            ' current column stays selected. Only a new row raises
                            ' BeforeRowColChange.
                            mouseCol = oldCol
                            sel.StartRow = _firstRow
                            sel.EndRow = _rowCount - 1
                            sel.StartColumn = mouseCol
                            sel.EndColumn = mouseCol
                            If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                                rowColChanged = True
                                rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                                RaiseEvent BeforeRowColChange(Me, rowColArgs)
                            End If
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            ' Free mode sets the column as ByRow does; the range then depends on
                            ' _extendToLastRow and the veto.
                            If _extendToLastRow Then
                                For j = _firstColumn To _columnCount - 1
                                    If Not _columns(_columnOrder(j)).IsHidden Then Exit For
                                Next
                                If j <= _columnCount - 1 Then
                                    mouseCol = j
                                Else
                                    mouseCol = _firstColumn
                                End If
                            Else
                                mouseCol = oldCol
                            End If
                            If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                                rowColChanged = True
                                rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                                RaiseEvent BeforeRowColChange(Me, rowColArgs)
                            End If
                            If _extendToLastRow Then
                                If Not rowColArgs.Cancel Then
                                    ' With _extendToLastRow and no veto, the pressed row, or the
                                    ' merged header's row span, is selected at full width.
                                    sel.StartRow = mouseRow
                                    sel.EndRow = mouseRow
                                    sel.StartColumn = _firstColumn
                                    sel.EndColumn = _columnCount - 1
                                    If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                                        sel.StartRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartRow
                                        sel.EndRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndRow
                                    End If
                                Else
                                    ' After a veto with _extendToLastRow, the rows between the
                                    ' current and the pressed row are selected from _currentColumn
                                    ' to the last column.
                                    If _currentRow < mouseRow Then
                                        sel.StartRow = _currentRow
                                        sel.EndRow = mouseRow
                                    Else
                                        sel.StartRow = mouseRow
                                        sel.EndRow = _currentRow
                                    End If
                                    sel.StartColumn = _currentColumn
                                    sel.EndColumn = _columnCount - 1
                                End If
                            ElseIf Not rowColArgs.Cancel Then
                                ' Without _extendToLastRow, an allowed press selects the pressed
                                ' row, or the merged row span, in the old column only.
                                sel.StartRow = mouseRow
                                sel.EndRow = mouseRow
                                sel.StartColumn = oldCol
                                sel.EndColumn = oldCol
                                If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                                    sel.StartRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartRow
                                    sel.EndRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndRow
                                End If
                            Else
                                ' After a veto without _extendToLastRow, the rows between the
                                ' current and the pressed row are selected from _firstColumn to
                                ' _currentColumn.
                                If _currentRow < mouseRow Then
                                    sel.StartRow = _currentRow
                                    sel.EndRow = mouseRow
                                Else
                                    sel.StartRow = mouseRow
                                    sel.EndRow = _currentRow
                                End If
                                sel.StartColumn = _firstColumn
                                sel.EndColumn = _currentColumn
                            End If
                        End If
                        ' Uses the same change test as above.
                        For Each existing In _selectedRanges
                            If sel.StartRow <> existing.FirstRow OrElse sel.StartColumn <> existing.FirstCol OrElse sel.EndRow <> existing.LastRow OrElse sel.EndColumn <> existing.LastCol Then
                                selectionChanged = True
                                Exit For
                            End If
                        Next
                        If selectionChanged Then
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        End If
                        If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                            MarkSelectedCells(sel)
                            If mouseRow <> _emptyIndex AndAlso mouseCol <> _emptyIndex Then
                                _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).IsVisible = True
                            End If
                        End If
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                            If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                            _currentRow = mouseRow
                            _currentColumn = mouseCol
                            If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                            RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            newRange = New RenteTia.CellRange()
                            newRange.Label = CStr(sel.StartRow)
                            newRange.FirstRow = sel.StartRow
                            newRange.LastRow = sel.EndRow
                            newRange.FirstCol = sel.StartColumn
                            newRange.LastCol = sel.EndColumn
                            _selectedRanges.Clear()
                            _selectedRanges.Add(newRange, newRange.Label)
                        End If
                        If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                            If _autoRedraw Then RedrawGrid(False)
                            redrawRowHeader = False
                        End If
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                        End If
                    End If
                Else
                    ' Without multi-select, a row header press pins the column to oldCol; only the
                    ' row can move.
                    mouseCol = oldCol
                    If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                        sel.StartRow = mouseRow
                        sel.EndRow = mouseRow
                        sel.StartColumn = _firstColumn
                        sel.EndColumn = _columnCount - 1
                        ' A merged header cell widens the row range to the merge's rows.
                        If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                            sel.StartRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartRow
                            sel.EndRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndRow
                        End If
                    ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                        ' ByColumn keeps the current column over all rows, so it never proposes a
                        ' selection change here.
                        sel.StartRow = _firstRow
                        sel.EndRow = _rowCount - 1
                        sel.StartColumn = _currentColumn
                        sel.EndColumn = _currentColumn
                    Else
                        sel.StartRow = mouseRow
                        sel.EndRow = mouseRow
                        sel.StartColumn = _currentColumn
                        sel.EndColumn = _currentColumn
                        If _rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex <> -1 Then
                            sel.StartRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.StartRow
                            sel.EndRow = _mergedRanges(_rows(_rowOrder(clickedCell.Width)).CellDetails(_columnOrder(clickedCell.Height)).MergeIndex).range.EndRow
                        End If
                    End If
                    ' The proposed move can only be a row change here, because mouseCol was pinned
                    ' to oldCol.
                    If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                        rowColChanged = True
                        rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                        RaiseEvent BeforeRowColChange(Me, rowColArgs)
                    End If
                    ' Uses the same mode test as the column header: any move in Free, a new column
                    ' in ByColumn (impossible here), a new row in ByRow or ListBox.
                    If Not rowColArgs.Cancel Then
                        If (_selectionMode = RenteTia.SelectionMode.Free AndAlso rowColChanged) OrElse (_selectionMode = RenteTia.SelectionMode.ByColumn AndAlso mouseCol <> oldCol) OrElse ((_selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox) AndAlso mouseRow <> oldRow) Then
                            selectionChanged = True
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        End If
                    End If
                    If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                        MarkSelectedCells(sel)
                        If mouseRow <> _emptyIndex AndAlso mouseCol <> _emptyIndex Then
                            _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).IsVisible = True
                        End If
                    End If
                    If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                        RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                        If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                        _currentRow = mouseRow
                        _currentColumn = mouseCol
                        If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                        RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                    End If
                    If selectionChanged AndAlso Not selArgs.Cancel Then
                        newRange = New RenteTia.CellRange()
                        newRange.Label = CStr(sel.StartRow)
                        newRange.FirstRow = sel.StartRow
                        newRange.LastRow = sel.EndRow
                        newRange.FirstCol = sel.StartColumn
                        newRange.LastCol = sel.EndColumn
                        _selectedRanges.Clear()
                        _selectedRanges.Add(newRange, newRange.Label)
                    End If
                    If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                        If _autoRedraw Then RedrawGrid(False)
                        redrawRowHeader = False
                    End If
                    If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                        RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                    End If
                    If selectionChanged AndAlso Not selArgs.Cancel Then
                        RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                    End If
                End If
                If redrawRowHeader AndAlso _autoRedraw Then RedrawGrid(False)
                ' When rows may be reordered, the drag-start timer rules are the same as for
                ' columns, with two more blockers: a non-null _currencyManager or HasNewRow.
                If _reorderMode = ReorderMode.Rows OrElse _reorderMode = ReorderMode.Both Then
                    IsMouseDown = False
                    If TimerRunningFlags(_dragStartCode) Then StopTimer(_dragStartCode)
                    skipTimer = False
                    If IsVirtualMode Then skipTimer = True
                    If _currencyManager IsNot Nothing OrElse HasNewRow Then skipTimer = True
                    For i = 0 To UBound(_mergedRanges)
                        If _mergedRanges(i).IsAnchored Then
                            skipTimer = True
                            Exit For
                        End If
                    Next
                    If Not skipTimer Then
                        _dragMousePosition = MousePosition
                        StartTimer(_dragStartCode, 500)
                    End If
                End If

            ElseIf mouseCol < _firstColumn AndAlso mouseRow >= _firstRow AndAlso (_rowCount = _firstRow OrElse _columnCount = _firstColumn) Then
                ' Row header of an empty grid
                DragMode = DragKind.RowHeaderDrag
                ' An empty grid has nothing to select, so a row header press only prepares a
                ' possible reorder drag, under the same rules as a populated grid.
                If _reorderMode = ReorderMode.Rows OrElse _reorderMode = ReorderMode.Both Then
                    IsMouseDown = False
                    If TimerRunningFlags(_dragStartCode) Then StopTimer(_dragStartCode)
                    skipTimer = False
                    If IsVirtualMode Then skipTimer = True
                    If _currencyManager IsNot Nothing OrElse HasNewRow Then skipTimer = True
                    For i = 0 To UBound(_mergedRanges)
                        If _mergedRanges(i).IsAnchored Then
                            skipTimer = True
                            Exit For
                        End If
                    Next
                    If Not skipTimer Then
                        _dragMousePosition = MousePosition
                        StartTimer(_dragStartCode, 500)
                    End If
                End If

            ElseIf mouseRow >= _firstRow AndAlso mouseCol >= _firstColumn AndAlso _rowCount <> _firstRow AndAlso _columnCount <> _firstColumn Then
                ' User clicked on a regular cell
                DragMode = DragKind.CellDrag
                ' A data cell press starts a CellDrag and clears both flags. It sets IsScrollingUp
                ' and IsScrollingLeft for fixed rows and columns as the header cases do.
                _clickPending = False
                _charHandled = False
                IsScrollingUp = False
                If mouseRow < _firstRow + _fixedRowCount Then IsScrollingUp = True
                IsScrollingLeft = False
                If mouseCol < _firstColumn + _fixedColumnCount Then IsScrollingLeft = True
                ' _singleClickEdit is reset on each press and set only for a press without Shift
                ' or Ctrl on the cell that is already current.
                _singleClickEdit = False
                If Not shift AndAlso Not ctrl Then
                    ' For a merged cell, "already current" means the current cell belongs to the
                    ' same merged range. Editability is checked with CanEditCell at that range's
                    ' top-left cell.
                    If _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex <> -1 Then
                        If _currentRow <> -1 AndAlso _currentColumn <> -1 AndAlso _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 Then
                            If _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex = _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex AndAlso CanEditCell(_mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartRow, _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).range.StartColumn) Then
                                _singleClickEdit = True
                            End If
                        End If
                    ElseIf mouseCol = _currentColumn AndAlso mouseRow = _currentRow AndAlso _currentRow >= _firstRow AndAlso _currentColumn >= _firstColumn AndAlso CanEditCell(_currentRow, _currentColumn) Then
                        ' For an unmerged cell, the pressed cell must be the current cell, lie in
                        ' the data area and pass CanEditCell.
                        _singleClickEdit = True
                    End If
                End If
                ' Shift extends the range in any multi-select mode, and Shift wins when Ctrl is
                ' also held. Ctrl has its own meaning only in ListBox mode; elsewhere a Ctrl press
                ' takes the plain path below.
                If _multiSelect AndAlso (shift OrElse (ctrl AndAlso _selectionMode = RenteTia.SelectionMode.ListBox)) Then
                    If shift Then
                        ' The range runs between the current and the pressed cell along the mode's
                        ' axis: rows at full width for ByRow and ListBox, columns at full height
                        ' for ByColumn, a rectangle for Free. Example: Free with current (2,5) and
                        ' press (6,3) gives rows 2..6 and columns 3..5.
                        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                            If _currentRow < mouseRow Then
                                sel.StartRow = _currentRow
                                sel.EndRow = mouseRow
                            Else
                                sel.StartRow = mouseRow
                                sel.EndRow = _currentRow
                            End If
                            sel.StartColumn = _firstColumn
                            sel.EndColumn = _columnCount - 1
                        ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                            sel.StartRow = _firstRow
                            sel.EndRow = _rowCount - 1
                            If _currentColumn < mouseCol Then
                                sel.StartColumn = _currentColumn
                                sel.EndColumn = mouseCol
                            Else
                                sel.StartColumn = mouseCol
                                sel.EndColumn = _currentColumn
                            End If
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            If _currentRow < mouseRow Then
                                sel.StartRow = _currentRow
                                sel.EndRow = mouseRow
                            Else
                                sel.StartRow = mouseRow
                                sel.EndRow = _currentRow
                            End If
                            If _currentColumn < mouseCol Then
                                sel.StartColumn = _currentColumn
                                sel.EndColumn = mouseCol
                            Else
                                sel.StartColumn = mouseCol
                                sel.EndColumn = _currentColumn
                            End If
                            ' The Free rectangle is then passed to ExpandRangeToMerged.
                            ExpandRangeToMerged(sel)
                        End If
                        ' Uses the same change test as the header paths.
                        For Each existing In _selectedRanges
                            If sel.StartRow <> existing.FirstRow OrElse sel.StartColumn <> existing.FirstCol OrElse sel.EndRow <> existing.LastRow OrElse sel.EndColumn <> existing.LastCol Then
                                selectionChanged = True
                                Exit For
                            End If
                        Next
                        If selectionChanged Then
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        End If
                        ' A Shift press never moves the current cell and raises no row or column
                        ' events. Only BeforeSelectionChange is raised, and the stored range is
                        ' replaced when that is not vetoed.
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            MarkSelectedCells(sel)
                            newRange = New RenteTia.CellRange()
                            newRange.Label = CStr(sel.StartRow)
                            newRange.FirstRow = sel.StartRow
                            newRange.LastRow = sel.EndRow
                            newRange.FirstCol = sel.StartColumn
                            newRange.LastCol = sel.EndColumn
                            _selectedRanges.Clear()
                            _selectedRanges.Add(newRange, newRange.Label)
                        End If
                        ' Redraws whenever _autoRedraw is on, even without a change.
                        If _autoRedraw Then RedrawGrid(False)
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                        End If
                    Else
                        ' Ctrl in ListBox mode on a data cell follows the row header Ctrl path,
                        ' but keeps the pressed column as the proposed current column. On a row
                        ' that is already selected, only that row's cells are flagged.
                        sel.StartRow = mouseRow
                        sel.EndRow = mouseRow
                        sel.StartColumn = _firstColumn
                        sel.EndColumn = _columnCount - 1
                        found = False
                        For Each existing In _selectedRanges
                            If mouseRow >= existing.FirstRow AndAlso mouseRow <= existing.LastRow Then
                                found = True
                                key = existing.Label
                                Exit For
                            End If
                        Next
                        ' An already selected row raises no event and sets _dragMode to Fit;
                        ' _selectedRanges stays unchanged.
                        If found Then
                            lastCol = GetLastVisibleColumn()
                            For j = _firstColumn To lastCol
                                If j = _firstColumn + _fixedColumnCount Then
                                    j = _scrollLeftColumn
                                    If j > lastCol Then Exit For
                                End If
                                If Not _columns(_columnOrder(j)).IsHidden AndAlso _columns(_columnOrder(j)).Height <> 0 Then
                                    _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(j)).IsVisible = True
                                End If
                            Next
                            _dragMode = DragMode2.Fit
                            _anchorRow = sel.StartRow
                            _anchorRowEnd = sel.EndRow
                            _activeRange.StartRow = sel.StartRow
                            _activeRange.EndRow = sel.EndRow
                            _activeRange.StartColumn = sel.StartColumn
                            _activeRange.EndColumn = sel.EndColumn
                        Else
                            ' An unselected row always proposes a move, and proposes the selection
                            ' change only when the move is allowed.
                            rowColChanged = True
                            rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                            RaiseEvent BeforeRowColChange(Me, rowColArgs)
                            If Not rowColArgs.Cancel Then
                                selectionChanged = True
                                selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                                RaiseEvent BeforeSelectionChange(Me, selArgs)
                            End If
                            If Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                                lastCol = GetLastVisibleColumn()
                                For j = _firstColumn To lastCol
                                    If j = _firstColumn + _fixedColumnCount Then
                                        j = _scrollLeftColumn
                                        If j > lastCol Then Exit For
                                    End If
                                    If Not _columns(_columnOrder(j)).IsHidden AndAlso _columns(_columnOrder(j)).Height <> 0 Then
                                        _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(j)).IsVisible = True
                                    End If
                                Next
                                ' With ByRow focus rectangles, the old current row's cells are
                                ' flagged too; otherwise only the old current cell, when both
                                ' indices are set.
                                If _focusRectMode = FocusRectMode.ByRow Then
                                    For j = _firstColumn To lastCol
                                        If j = _firstColumn + _fixedColumnCount Then
                                            j = _scrollLeftColumn
                                            If j > lastCol Then Exit For
                                        End If
                                        If Not _columns(_columnOrder(j)).IsHidden AndAlso _columns(_columnOrder(j)).Height <> 0 Then
                                            _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(j)).IsVisible = True
                                        End If
                                    Next
                                ElseIf _currentRow <> -1 AndAlso _currentColumn <> -1 Then
                                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).IsVisible = True
                                End If
                                RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                                If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                                _currentRow = mouseRow
                                _currentColumn = mouseCol
                                If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                                RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                                ' A new block sets _dragMode to Fixed, with anchor rows and
                                ' _activeRange set to the pressed row at full width.
                                _dragMode = DragMode2.Fixed
                                _anchorRow = sel.StartRow
                                _anchorRowEnd = sel.EndRow
                                _activeRange.StartRow = sel.StartRow
                                _activeRange.EndRow = sel.EndRow
                                _activeRange.StartColumn = sel.StartColumn
                                _activeRange.EndColumn = sel.EndColumn
                            End If
                        End If
                        ' This Ctrl path redraws whenever _autoRedraw is on, whatever the events
                        ' decided.
                        If _autoRedraw Then RedrawGrid(False)
                        If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                        End If
                        If selectionChanged AndAlso Not selArgs.Cancel Then
                            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                        End If
                    End If
                Else
                    ' A plain press selects the pressed row at full width for ByRow and ListBox,
                    ' and the pressed column at full height for ByColumn. Other modes select the
                    ' pressed cell, or the whole merged rectangle when the cell is merged.
                    If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                        sel.StartRow = mouseRow
                        sel.EndRow = mouseRow
                        sel.StartColumn = _firstColumn
                        sel.EndColumn = _columnCount - 1
                    ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                        sel.StartRow = _firstRow
                        sel.EndRow = _rowCount - 1
                        sel.StartColumn = mouseCol
                        sel.EndColumn = mouseCol
                    Else
                        sel.StartRow = mouseRow
                        sel.EndRow = mouseRow
                        sel.StartColumn = mouseCol
                        sel.EndColumn = mouseCol
                        If _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex <> -1 Then
                            sel.StartRow = _mergedRanges(_rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex).range.StartRow
                            sel.EndRow = _mergedRanges(_rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex).range.EndRow
                            sel.StartColumn = _mergedRanges(_rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex).range.StartColumn
                            sel.EndColumn = _mergedRanges(_rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).MergeIndex).range.EndColumn
                        End If
                    End If
                    ' For a data cell the proposed current cell is always the pressed one.
                    If mouseRow <> oldRow OrElse mouseCol <> oldCol Then
                        rowColChanged = True
                        rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol)
                        RaiseEvent BeforeRowColChange(Me, rowColArgs)
                    End If
                    ' Pressing the current cell again proposes a selection change only to collapse
                    ' a larger selection. That means more than one stored range, or one range
                    ' wider than one row (ByRow, ListBox), one column (ByColumn) or one cell
                    ' (Free). The code reads that single range at index 1.
                    If Not rowColChanged Then
                        If _selectedRanges.Count > 1 Then
                            selectionChanged = True
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        ElseIf _selectedRanges.Count > 0 Then
                            If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                                ' Example: ByRow with a stored range of rows 4..7 and a press on
                                ' current row 4 gives 7 - 4 = 3 > 0, so the selection collapses to
                                ' row 4.
                                If _selectedRanges(1).LastRow - _selectedRanges(1).FirstRow > 0 Then
                                    selectionChanged = True
                                    selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                                    RaiseEvent BeforeSelectionChange(Me, selArgs)
                                End If
                            ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                                If _selectedRanges(1).LastCol - _selectedRanges(1).FirstCol > 0 Then
                                    selectionChanged = True
                                    selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                                    RaiseEvent BeforeSelectionChange(Me, selArgs)
                                End If
                            ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                                If _selectedRanges(1).LastRow - _selectedRanges(1).FirstRow > 0 OrElse _selectedRanges(1).LastCol - _selectedRanges(1).FirstCol > 0 Then
                                    selectionChanged = True
                                    selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                                    RaiseEvent BeforeSelectionChange(Me, selArgs)
                                End If
                            End If
                        End If
                    ElseIf Not rowColArgs.Cancel Then
                        ' When the cell moves, the selection change follows the mode's axis. In
                        ' ByRow, pressing another column of the current row moves the current cell
                        ' without any selection event.
                        If (_selectionMode = RenteTia.SelectionMode.Free AndAlso rowColChanged) OrElse (_selectionMode = RenteTia.SelectionMode.ByColumn AndAlso mouseCol <> oldCol) OrElse ((_selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox) AndAlso mouseRow <> oldRow) Then
                            selectionChanged = True
                            selArgs = New BeforeSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn)
                            RaiseEvent BeforeSelectionChange(Me, selArgs)
                        End If
                    End If
                    ' Cells are marked when an allowed move or an allowed selection change
                    ' remains; a vetoed selection blocks both.
                    If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                        MarkSelectedCells(sel)
                        If mouseRow <> _emptyIndex AndAlso mouseCol <> _emptyIndex Then
                            _rows(_rowOrder(mouseRow)).CellDetails(_columnOrder(mouseCol)).IsVisible = True
                        End If
                    End If
                    ' LeaveCell and EnterCell run only on a row change, with CellLeave before the
                    ' index update and CellEnter after it.
                    If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                        RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
                        If oldRow <> mouseRow Then LeaveCell(oldRow, oldCol, False)
                        _currentRow = mouseRow
                        _currentColumn = mouseCol
                        If oldRow <> mouseRow Then EnterCell(mouseRow, mouseCol)
                        RaiseEvent CellEnter(Me, New CellEventArgs(mouseRow, mouseCol))
                    End If
                    ' The stored selection becomes this single range, keyed by its start row as
                    ' text.
                    If selectionChanged AndAlso Not selArgs.Cancel Then
                        newRange = New RenteTia.CellRange()
                        newRange.Label = CStr(sel.StartRow)
                        newRange.FirstRow = sel.StartRow
                        newRange.LastRow = sel.EndRow
                        newRange.FirstCol = sel.StartColumn
                        newRange.LastCol = sel.EndColumn
                        _selectedRanges.Clear()
                        _selectedRanges.Add(newRange, newRange.Label)
                    End If
                    ' Redraws once, only when something was applied, before any After event is
                    ' raised.
                    If (rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel) OrElse (selectionChanged AndAlso Not selArgs.Cancel) Then
                        If _autoRedraw Then RedrawGrid(False)
                    End If
                    If rowColChanged AndAlso Not rowColArgs.Cancel AndAlso Not selArgs.Cancel Then
                        RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, mouseRow, mouseCol))
                    End If
                    If selectionChanged AndAlso Not selArgs.Cancel Then
                        RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(sel.StartRow, sel.StartColumn, sel.EndRow, sel.EndColumn))
                    End If
                End If
            End If
        End If

        ' CurrentCell mirrors _currentRow and _currentColumn, with the row in Width. The early
        ' exits above skip this, so it is refreshed only for left presses that get past the
        ' commit.
        CurrentCell.Width = _currentRow
        CurrentCell.Height = _currentColumn
    End Sub
End Class
