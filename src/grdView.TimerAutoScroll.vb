' Timer-driven behaviour, focus loss, resizing and painting for the grid control.
' ProcessTimerEvent receives a timer id and dispatches on it: repeat scrolling, refreshing after
' scroll changes, starting header drags, hover tooltips, leave-detection polling and edge
' auto-scroll during drags. On an edge-scroll tick, UpdateHorizontalSelection or
' UpdateVerticalSelection nudges a scroll bar, works out the column or row under the mouse, and
' moves the current cell or selection, raising the Before/After events. Each update method stops
' the edge-scroll timer once a tick produces no move. OnResize reallocates the off-screen
' DragBuffer that OnPaint copies to the screen, so a resize with a positive size must come before
' any paint.
Option Explicit On


Imports System.Math

Partial Public Class grdView
    Inherits Control

#Region "Fields"

    ''' <summary>
    ''' Buffer context for DragBuffer; OnResize sets its MaximumBuffer just above the client size so
    ''' each allocation fits.
    ''' </summary>
    Private _bufferContext As BufferedGraphicsContext
    ''' <summary>
    ''' First row of the anchor span used by a Ctrl-held ListBox drag in UpdateVerticalSelection;
    ''' the new selection always covers this row.
    ''' </summary>
    Private _anchorRow As Integer
    ''' <summary>
    ''' Last row of that anchor span. Dragging inside the span keeps the selection ending here, and
    ''' dragging beyond it extends the end.
    ''' </summary>
    Private _anchorRowEnd As Integer
    ''' <summary>
    ''' Amount added to or subtracted from a scroll bar Value on each edge-scroll tick, clamped to
    ''' the bar's Mininum/Maxinum.
    ''' </summary>
    Private _dragScrollStep As Integer
    ''' <summary>
    ''' Mouse position saved before the drag-start timer runs. The tick compares it with
    ''' Control.MousePosition in screen coordinates and then overwrites it with the
    ''' client-coordinate point.
    ''' </summary>
    Private _dragMousePosition As Point
    ''' <summary>
    ''' Counts ticks of the _hoverDelayCode timer; reset to 0 each time it reaches 400.
    ''' </summary>
    Private _idleTicks As Integer
    ''' <summary>
    ''' Timer id that ProcessTimerEvent matches to run the tick counter branch.
    ''' </summary>
    Private _hoverDelayCode As Integer
    ''' <summary>
    ''' Scroll column last handled by the _hoverIndex tick; compared with _scrollLeftColumn to
    ''' detect further scrolling.
    ''' </summary>
    Private _appliedScrollColumn As Integer
    ''' <summary>
    ''' Scroll row last handled by the _hoverIndex tick; compared with _scrollTopRow the same way.
    ''' </summary>
    Private _appliedScrollRow As Integer
    ''' <summary>
    ''' Graphics from CreateGraphics that DragBuffer is allocated against; replaced and disposed
    ''' together with DragBuffer on each resize.
    ''' </summary>
    Private _bufferTarget As Graphics

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Runs its whole body only when CausesValidation is False. It closes any open editor and then
    ''' raises the base lost-focus, CellLeave and base leave notifications in that order.
    ''' _focusEntered is cleared first, even when the rest is skipped.
    ''' </summary>
    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        _focusEntered = False

        If Not CausesValidation Then

            ' The editor teardown below runs only while editing and only when CommitEdit returns
            ' False. A successful commit leaves the editors as CommitEdit left them. Within
            ' CurrentCell/_currentCell, Width holds the row and Height the column.
            If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, False) Then

                _isEditing = False
                _comboDropped = False

                If _editPending Then
                    _editPending = False
                    ' The flag is set on the cell in column order slot 0 of the current row.
                    _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(0)).IsVisible = True
                End If

                If _dropEditor.Visible Then
                    _dropEditor.Visible = False
                    _dropEditor.Text = ""
                End If

                If _textEditor.Visible Then
                    _textEditor.Visible = False
                    _textEditor.Text = ""
                End If

                ' Per-column editors in _editorControls are keyed by the column's Index as a
                ' string; the DropDownComboBox is hidden only if one exists for this column and is
                ' showing.
                Dim key As String = _columns(_columnOrder(_currentCell.Height)).Index.ToString()

                If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                    CType(_editorControls(key), DropDownComboBox).Visible = False
                    CType(_editorControls(key), DropDownComboBox).IsVisible = False
                    CType(_editorControls(key), DropDownComboBox).Text = ""
                End If

                If _dateEditor.Visible Then
                    _dateEditor.Visible = False
                    _dateEditor.Clear("")
                End If

                ' A value of -1 means no picture alignment is pending. Otherwise the stored
                ' alignment is written into the current cell's format entry and the sentinel is
                ' restored.
                If _pendingPictureAlignment <> -1 Then
                    _cellFormats(_rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).FormatIndex).PictureAlign = CType(_pendingPictureAlignment, PictureAlignment)
                    _pendingPictureAlignment = -1
                End If

                If _autoRedraw Then
                    _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).IsVisible = True
                    RedrawGrid(False)
                End If

            End If

            MyBase.OnLostFocus(EventArgs.Empty)

            ' CellLeave and LeaveCell run only when the current row and column both lie in
            ' 0..count-1, so a grid with no current cell (for example -1) raises nothing.
            If _currentRow >= 0 AndAlso _currentRow < _rowCount AndAlso _currentColumn >= 0 AndAlso _currentColumn < _columnCount Then

                RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))

                LeaveCell(_currentRow, _currentColumn, True)

                If _autoRedraw Then
                    RedrawGrid(False)
                End If

            End If

            MyBase.OnLeave(EventArgs.Empty)

        End If

    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)

        MyBase.OnResize(e)

        ' Skips zero-size layouts, such as a minimized form, because a buffer and a layout cannot
        ' be built for an empty area.
        If Width > 0 AndAlso Height > 0 Then

            ' Allocate uses the context's own buffer only when the requested size fits
            ' MaximumBuffer, so it is set one pixel wider and taller than the Width×Height
            ' rectangle allocated below.
            _bufferContext.MaximumBuffer = New Size(Width + 1, Height + 1)

            ' The old buffer is disposed before the Graphics it was allocated against, and both
            ' are replaced rather than resized.
            If DragBuffer IsNot Nothing Then
                DragBuffer.Dispose()
                DragBuffer = Nothing
            End If

            If _bufferTarget IsNot Nothing Then
                _bufferTarget.Dispose()
                _bufferTarget = Nothing
            End If

            _bufferTarget = CreateGraphics()
            DragBuffer = _bufferContext.Allocate(_bufferTarget, New Rectangle(0, 0, Width, Height))

            ' Layout is recomputed only after the new buffer exists, so drawing triggered from it
            ' targets the right-sized surface.
            UpdateLayout()

        End If

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        ' Painting only copies the off-screen DragBuffer; all drawing happens elsewhere into that
        ' buffer. DragBuffer must already have been allocated by OnResize.
        DragBuffer.Render(e.Graphics)

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Handles one tick of any of the control's timers by comparing timerId with each timer id
    ''' field in turn. The ElseIf chain means only the first matching branch runs. Most branches
    ''' return immediately; the edge-scroll branch delegates to the selection updaters.
    ''' </summary>
    Private Sub ProcessTimerEvent(ByVal timerId As Integer)
        Dim firstRange As New RenteTia.CellRange
        Dim secondRange As New RenteTia.CellRange
        Dim rowColArgs As New BeforeRowColChangeEventArgs
        Dim selectionArgs As New BeforeSelectionChangeEventArgs


        ' Repeat scroll moves the vertical bar by _repeatScrollStep toward _scrollOrigin each tick
        ' and stops once it reaches or passes the origin.
        If timerId = _repeatScrollCode Then

            If _scrollReverse Then

                If _verticalScrollBar.Value > _scrollOrigin Then

                    ' Clamped at Mininum: with Value 3, step 5 and Mininum 0, 3-5 = -2 is below 0,
                    ' so Value becomes 0.
                    If _verticalScrollBar.Value - _repeatScrollStep >= _verticalScrollBar.Mininum Then
                        _verticalScrollBar.Value = _verticalScrollBar.Value - _repeatScrollStep
                    Else : _verticalScrollBar.Value = _verticalScrollBar.Mininum
                    End If

                Else

                    StopTimer(_repeatScrollCode)

                End If
            Else

                If _verticalScrollBar.Value < _scrollOrigin Then

                    ' Clamped at Maxinum: with Value 95, step 10 and Maxinum 100, 105 exceeds 100,
                    ' so Value becomes 100.
                    If _verticalScrollBar.Value + _repeatScrollStep <= _verticalScrollBar.Maxinum Then
                        _verticalScrollBar.Value = _verticalScrollBar.Value + _repeatScrollStep
                    Else : _verticalScrollBar.Value = _verticalScrollBar.Maxinum
                    End If

                Else

                    StopTimer(_repeatScrollCode)

                End If

            End If


            Return

        ElseIf timerId = _hoverIndex Then

            ' This timer keeps refreshing while the scroll position keeps changing between ticks
            ' and stops itself on the first tick where both column and row equal the last applied
            ' values.
            If _appliedScrollColumn = _scrollLeftColumn AndAlso _appliedScrollRow = _scrollTopRow Then

                StopTimer(_hoverIndex)

            Else

                RefreshScrolledArea()

                If _autoRedraw Then RedrawGrid(False)

                ' The applied position is recorded after the refresh so the next tick compares
                ' against what was actually drawn.
                If _appliedScrollColumn <> _scrollLeftColumn Then _appliedScrollColumn = _scrollLeftColumn
                If _appliedScrollRow <> _scrollTopRow Then _appliedScrollRow = _scrollTopRow

            End If

            Return

        ElseIf timerId = _dragStartCode Then

            ' A header drag starts only if the mouse has not moved since _dragMousePosition was
            ' saved. This timer is stopped after one tick either way.
            Dim mousePoint As Point = Control.MousePosition

            If _dragMousePosition.X = mousePoint.X AndAlso _dragMousePosition.Y = mousePoint.Y Then

                If DragMode = DragKind.ColumnHeaderDrag OrElse DragMode = DragKind.RowHeaderDrag Then

                    _dragMousePosition = PointToClient(mousePoint)
                    ' The row and column under the mouse are stored in CurrentCell (Width = row,
                    ' Height = column) and copied to SplitTargetCell as the drag's starting cell.
                    CurrentCell.Width = GetRowAt(_dragMousePosition.Y)
                    CurrentCell.Height = GetColumnAt(_dragMousePosition.X)

                    SplitTargetCell.Width = CurrentCell.Width
                    SplitTargetCell.Height = CurrentCell.Height

                    IsMouseDown = True

                    If DragMode = DragKind.ColumnHeaderDrag Then
                        ' Draws the first drop marker into DragBuffer for the header kind being
                        ' dragged; RenderDragBuffer then pushes it to the screen.
                        DrawColumnDropMarker(DragBuffer.Graphics, -50, 0, -50, 0, True, False)

                    ElseIf DragMode = DragKind.RowHeaderDrag Then
                        DrawRowDropMarker(DragBuffer.Graphics, 0, -50, 0, -50, True, False)

                    End If

                    RenderDragBuffer()

                    ' The drag cursor is loaded from the resource named DragMove.cur next to this
                    ' type, and only when the wait cursor is not in use.
                    If UseWaitCursor = False Then : Cursor = New Cursor(Me.GetType(), "DragMove.cur") : End If


                End If

            End If


            StopTimer(_dragStartCode)


            Return

        ElseIf timerId = _hoverDelayCode Then

            ' On every 400th tick ValidateSerialNumber is checked: success stops this timer for
            ' good, failure calls AboutBox and the count starts again from 0.
            _idleTicks += 1

            If _idleTicks = 400 Then

                If ValidateSerialNumber() Then

                    StopTimer(_hoverDelayCode)

                Else

                    AboutBox()

                End If

                _idleTicks = 0

            End If


            Return

        ElseIf timerId = ResizeTimerId Then

            ' Polling branch: nothing happens while the mouse is inside the client area. Once it
            ' is outside, this timer stops itself and the hover state is torn down.
            If Not ClientRectangle.Contains(PointToClient(Control.MousePosition)) Then

                StopTimer(ResizeTimerId)

                ' A hover cell is cleared only if it is set; the grid is redrawn for that only
                ' when no mouse button is held.
                If _hoverCell.Width <> _emptyIndex AndAlso _hoverCell.Height <> _emptyIndex Then

                    _hoverCell.Width = _emptyIndex
                    _hoverCell.Height = _emptyIndex

                    If Control.MouseButtons = MouseButtons.None Then

                        If _autoRedraw Then

                            RedrawGrid(False)

                        End If


                    End If

                End If

                ' In MouseMove combo-button mode, leaving the control with no drop-down open stops
                ' the _cancelRedraw timer and commits any active edit.
                If _comboButtonMode = ShowComboButton.MouseMove Then

                    If _comboDropped2 = False AndAlso _comboDropped = False Then

                        StopTimer(_cancelRedraw)

                        If _isEditing Then

                            CommitEdit(_currentCell.Width, _currentCell.Height, True)

                        End If

                    End If

                End If

                ' With no button held, the hover and tooltip timers are stopped, the comment icon
                ' is hidden, and hover tracking and CurrentCell are reset to -1.
                If Control.MouseButtons = MouseButtons.None Then

                    StopTimer(HoverTimerId)
                    StopTimer(ToolTipTimerId)

                    CommentIcon.Visible = False
                    LastHoverKind = HeaderKind.None
                    LastHoverCell.Width = -1
                    LastHoverCell.Height = -1
                    CurrentCell.Width = -1
                    CurrentCell.Height = -1

                End If

            End If

            Return

        ElseIf timerId = _cancelRedraw Then

            ' Calls ActivateCell on each tick; this branch does not stop its timer.
            ActivateCell()

            Return

        ElseIf timerId = HoverTimerId Then

            ' Helper Timer

            StopTimer(HoverTimerId)
            ' The hover delay has elapsed. Both hover timers are stopped, and the helper tooltip
            ' is shown only if no mouse button is down.
            StopTimer(ToolTipTimerId)

            If Control.MouseButtons = MouseButtons.None Then

                ShowHelperTooltip("Helper", Nothing)
                ' Restarts the leave-polling timer with interval 25 so the tooltip is torn down
                ' when the mouse exits. The tooltip timer is started with 5000 to hide it later.
                StopTimer(ResizeTimerId)
                StartTimer(ResizeTimerId, 25)
                StartTimer(ToolTipTimerId, 5000)

            End If

            Return

        ElseIf timerId = ToolTipTimerId Then

            ' Tooltip lifetime ended: stops both hover timers and hides the comment icon.
            StopTimer(HoverTimerId)
            StopTimer(ToolTipTimerId)

            CommentIcon.Visible = False

            Return

        ElseIf timerId = EdgeScrollTimerId Then

            ' Auto Scroll
            Select Case DragMode
                ' The updater is chosen by the kind of drag in progress; any other DragMode leaves
                ' the tick doing nothing.
                Case DragKind.ColumnHeaderDrag : UpdateHorizontalSelection()
                Case DragKind.RowHeaderDrag : UpdateVerticalSelection()
                Case DragKind.CellDrag : UpdateSelection()
            End Select

        End If


    End Sub
    ''' <summary>
    ''' One edge-scroll tick during a column-header drag. It scrolls horizontally when the mouse is
    ''' past the right limit or left of the scrollable columns and picks the column now under or at
    ''' the edge. If that differs from CurrentCell.Height, the selection or current cell moves. When
    ''' a tick leaves the column unchanged, the edge-scroll timer is stopped.
    ''' </summary>
    Private Sub UpdateHorizontalSelection()

        ' Auto Column Scroll
        Dim current As Integer
        Dim existingRange As New RenteTia.CellRange
        Dim newRange As New RenteTia.CellRange
        Dim rowColArgs As New BeforeRowColChangeEventArgs
        Dim selectionArgs As New BeforeSelectionChangeEventArgs
        Dim selection As CellRange
        Dim cellStartChange As Boolean
        Dim cellSelectionChange As Boolean


        current = GetColumnAt(LastMousePosition.X)

        ' When a leftward scroll is flagged but the current column sits in the fixed area while
        ' the mouse is over a scrollable column, the bar jumps straight to Mininum and the flag
        ' clears.
        If IsScrollingLeft AndAlso _currentColumn < _firstColumn + _fixedColumnCount AndAlso HorizontalScrollEnabled AndAlso current >= _firstColumn + _fixedColumnCount AndAlso _horizontalScrollBar.Value > _horizontalScrollBar.Mininum Then

            _horizontalScrollBar.Value = _horizontalScrollBar.Mininum
            IsScrollingLeft = False

        End If

        ' Past the right limit: scroll right by _dragScrollStep, clamped to Maxinum, and target
        ' the last visible column, even when scrolling is disabled or the bar is already at its
        ' maximum.
        If LastMousePosition.X >= ResizeLimit.X Then

            If HorizontalScrollEnabled Then

                If _horizontalScrollBar.Value + _dragScrollStep <= _horizontalScrollBar.Maxinum Then
                    _horizontalScrollBar.Value = _horizontalScrollBar.Value + _dragScrollStep
                ElseIf _horizontalScrollBar.Value < _horizontalScrollBar.Maxinum Then
                    _horizontalScrollBar.Value = _horizontalScrollBar.Maxinum
                End If

            End If

            current = GetLastVisibleColumn()

        End If

        ' Mouse is at or left of the first scrollable column's left edge. The bar steps left,
        ' stopping at Mininum, and the target becomes _scrollLeftColumn only while that is still
        ' past the fixed columns.
        If LastMousePosition.X <= _gridBounds.X + GetColumnLeft(_firstColumn + _fixedColumnCount) AndAlso IsScrollingLeft = False Then


            If HorizontalScrollEnabled AndAlso _horizontalScrollBar.Value > _horizontalScrollBar.Mininum Then
                ' The test is strictly greater than Mininum: with Value 4, step 4 and Mininum 0, 0
                ' is not greater than 0, so the else branch sets Mininum directly.
                If _horizontalScrollBar.Value - _dragScrollStep > _horizontalScrollBar.Mininum Then
                    _horizontalScrollBar.Value = _horizontalScrollBar.Value - _dragScrollStep
                Else : _horizontalScrollBar.Value = _horizontalScrollBar.Mininum
                End If


                If _scrollLeftColumn > _firstColumn + _fixedColumnCount Then
                    current = _scrollLeftColumn
                End If
            End If

            ' Once fully scrolled left and the mouse is over or left of the first column, the
            ' target snaps to _firstColumn.
            If _scrollLeftColumn = _firstColumn + _fixedColumnCount AndAlso LastMousePosition.X <= _gridBounds.X + GetColumnLeft(_firstColumn) Then

                current = _firstColumn

            End If

        End If

        ' Acts only when the target differs from the last handled column. Targets below
        ' _firstColumn, such as a negative result, are ignored.
        If current <> CurrentCell.Height AndAlso current >= _firstColumn Then

            Dim oldRow As Integer = _currentRow
            Dim oldColumn As Integer = _currentColumn
            Dim newRow As Integer = _currentRow
            Dim newColumn As Integer = current

            ' In multi-select mode the selection spans from the current column to the target,
            ' shaped by the selection mode; the current cell itself does not move.
            If _multiSelect Then

                If _selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox Then
                    selection.StartRow = _firstRow
                    selection.EndRow = _currentRow
                    selection.StartColumn = _firstColumn
                    selection.EndColumn = _columnCount - 1
                ElseIf _selectionMode = SelectionMode.ByColumn Then
                    If _currentColumn < newColumn Then
                        selection.StartColumn = _currentColumn
                        selection.EndColumn = newColumn
                    Else
                        selection.StartColumn = newColumn
                        selection.EndColumn = _currentColumn
                    End If
                    selection.StartRow = _firstRow
                    selection.EndRow = _rowCount - 1

                ElseIf _selectionMode = SelectionMode.Free Then
                    If _currentColumn < newColumn Then
                        selection.StartColumn = _currentColumn
                        selection.EndColumn = newColumn
                    Else
                        selection.StartColumn = newColumn
                        selection.EndColumn = _currentColumn
                    End If

                    If _extendToLastRow Then
                        selection.StartRow = _currentRow
                        selection.EndRow = _rowCount - 1
                    Else
                        selection.StartRow = _firstRow
                        selection.EndRow = _currentRow
                    End If
                End If


                ' Any stored range differing from the new bounds counts as a change. An empty
                ' _selectedRanges therefore never reports one, and no selection events fire.
                For Each existingRange In _selectedRanges

                    If selection.StartRow <> existingRange.FirstRow OrElse _
                        selection.StartColumn <> existingRange.FirstCol OrElse _
                        selection.EndRow <> existingRange.LastRow OrElse _
                        selection.EndColumn <> existingRange.LastCol Then

                        cellSelectionChange = True
                        Exit For

                    End If

                Next

                ' BeforeSelectionChange handlers may cancel. Only uncancelled changes mark cells
                ' and replace _selectedRanges with the single new range keyed by its start row.
                If cellSelectionChange Then

                    selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow,
                                                                       selection.EndColumn)


                    RaiseEvent BeforeSelectionChange(Me, selectionArgs)

                    If selectionArgs.Cancel = False Then

                        MarkSelectedCells(selection)

                        newRange = New RenteTia.CellRange

                        newRange.Label = CStr(selection.StartRow)
                        newRange.FirstRow = selection.StartRow
                        newRange.LastRow = selection.EndRow
                        newRange.FirstCol = selection.StartColumn
                        newRange.LastCol = selection.EndColumn

                        _selectedRanges.Clear()
                        _selectedRanges.Add(newRange, newRange.Label)

                    End If

                End If

                If _autoRedraw Then RedrawGrid(False)


                ' AfterSelectionChange fires after the redraw and only for an uncancelled change.
                If cellSelectionChange AndAlso Not selectionArgs.Cancel Then
                    RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow,
                                                                                          selection.EndColumn))
                End If
            Else

                ' Single-select: the current cell moves to the target column in the same row. The
                ' selection is shaped by mode: a full row, a full column, or the single cell.
                newRow = oldRow

                If _selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox Then
                    selection.StartRow = newRow
                    selection.EndRow = newRow
                    selection.StartColumn = _firstColumn
                    selection.EndColumn = _columnCount - 1
                ElseIf _selectionMode = SelectionMode.ByColumn Then
                    selection.StartRow = _firstRow
                    selection.EndRow = _rowCount - 1
                    selection.StartColumn = newColumn
                    selection.EndColumn = newColumn
                Else
                    selection.StartRow = newRow
                    selection.EndRow = newRow
                    selection.StartColumn = newColumn
                    selection.EndColumn = newColumn
                    ' In Free mode an MergeIndex other than -1 indexes _mergedRanges. The selection
                    ' then widens to the whole merged block.
                    If Me._rows(_rowOrder(newRow)).CellDetails(_columnOrder(newColumn)).MergeIndex <> -1 Then

                        selection.StartRow = _mergedRanges(Me._rows(_rowOrder(newRow)).CellDetails(_columnOrder(newColumn)).MergeIndex).Range.StartRow
                        selection.EndRow = _mergedRanges(Me._rows(_rowOrder(newRow)).CellDetails(_columnOrder(newColumn)).MergeIndex).Range.EndRow
                        selection.StartColumn = _mergedRanges(Me._rows(_rowOrder(newRow)).CellDetails(_columnOrder(newColumn)).MergeIndex).Range.StartColumn
                        selection.EndColumn = _mergedRanges(Me._rows(_rowOrder(newRow)).CellDetails(_columnOrder(newColumn)).MergeIndex).Range.EndColumn

                    End If

                End If


                ' BeforeRowColChange is raised only when the cell actually changes. Otherwise
                ' rowColArgs stays the default-constructed args from the start of the method.
                If newRow <> oldRow OrElse newColumn <> oldColumn Then

                    cellStartChange = True

                    rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldColumn, newRow, newColumn)

                    RaiseEvent BeforeRowColChange(Me, rowColArgs)

                End If


                If Not rowColArgs.Cancel Then

                    ' Whether the selection counts as changed depends on mode: any cell move in
                    ' Free, a column move in ByColumn, or a row move in ByRow/ListBox.
                    If (_selectionMode = SelectionMode.Free AndAlso cellStartChange) OrElse (_selectionMode = SelectionMode.ByColumn AndAlso
                        newColumn <> oldColumn) OrElse
                        ((_selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox) AndAlso
                        newRow <> oldRow) Then

                        cellSelectionChange = True


                        selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow,
                                                                           selection.EndColumn)

                        RaiseEvent BeforeSelectionChange(Me, selectionArgs)

                    End If

                End If

                ' Cells are marked when either the cell move or the selection change went through
                ' uncancelled. The flag is also set on the new cell so it is redrawn.
                If (cellStartChange AndAlso Not rowColArgs.Cancel AndAlso Not selectionArgs.Cancel) OrElse
                    (cellSelectionChange AndAlso Not selectionArgs.Cancel) Then

                    MarkSelectedCells(selection)

                    If newRow <> _emptyIndex AndAlso newColumn <> _emptyIndex Then _rows(_rowOrder(newRow)).CellDetails(_columnOrder(newColumn)).IsVisible = True

                End If


                ' Current-cell move, in order: CellLeave, LeaveCell only on a row change, store
                ' the new indices, EnterCell only on a row change, then CellEnter. Handlers see
                ' _currentRow/_currentColumn updated before CellEnter.
                If cellStartChange AndAlso Not rowColArgs.Cancel AndAlso Not selectionArgs.Cancel Then


                    RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldColumn))


                    ' Set current cell

                    If oldRow <> newRow Then

                        LeaveCell(oldRow, oldColumn, False)

                    End If

                    _currentRow = newRow
                    _currentColumn = newColumn

                    If oldRow <> newRow Then EnterCell(newRow, newColumn)


                    RaiseEvent CellEnter(Me, New CellEventArgs(newRow, newColumn))


                End If

                ' The uncancelled selection replaces all stored ranges with one range whose Label
                ' is its start row.
                If cellSelectionChange AndAlso Not selectionArgs.Cancel Then

                    newRange = New RenteTia.CellRange

                    newRange.Label = CStr(selection.StartRow)
                    newRange.FirstRow = selection.StartRow
                    newRange.LastRow = selection.EndRow
                    newRange.FirstCol = selection.StartColumn
                    newRange.LastCol = selection.EndColumn

                    _selectedRanges.Clear()
                    _selectedRanges.Add(newRange, newRange.Label)

                End If

                If (cellStartChange AndAlso Not rowColArgs.Cancel AndAlso Not selectionArgs.Cancel) OrElse
                    (cellSelectionChange AndAlso Not selectionArgs.Cancel) Then

                    If _autoRedraw Then RedrawGrid(False)

                End If

                ' After-events come after the redraw: AfterRowColChange first, then
                ' AfterSelectionChange.
                If cellStartChange AndAlso Not rowColArgs.Cancel AndAlso Not selectionArgs.Cancel Then

                    RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldColumn, newRow, newColumn))


                End If
                If cellSelectionChange AndAlso Not selectionArgs.Cancel Then

                    RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow,
                                                                                          selection.EndColumn))
                End If

            End If

        End If

        ' A tick that produced the same column as last time ends auto-scroll. Otherwise the new
        ' column is remembered in CurrentCell.Height for the next comparison.
        If current = CurrentCell.Height Then
            StopTimer(EdgeScrollTimerId)
        Else
            CurrentCell.Height = current
        End If

    End Sub
    ''' <summary>
    ''' One edge-scroll tick during a row-header drag, mirroring the horizontal version on the
    ''' vertical bar with CurrentCell.Width as the last handled row. A Ctrl-held ListBox drag
    ''' additionally grows the selection from the anchor span and updates _activeRange cell by cell.
    ''' The edge-scroll timer stops on the first tick whose row is unchanged.
    ''' </summary>
    Private Sub UpdateVerticalSelection()

        ' Auto Row Scroll
        Dim current As Integer
        Dim existingRange As New RenteTia.CellRange
        Dim newRange As New RenteTia.CellRange
        Dim rowColArgs As New BeforeRowColChangeEventArgs
        Dim selectionArgs As New BeforeSelectionChangeEventArgs
        Dim oldRow As Integer
        Dim oldScrollRowPosition As Integer
        Dim selection As CellRange
        Dim cellStartChange As Boolean
        Dim cellSelectionChange As Boolean

        current = GetRowAt(LastMousePosition.Y)
        Dim isControlPress As Boolean = (ModifierKeys And Keys.Control) = Keys.Control

        ' When an upward scroll is flagged but the current row is in the fixed area while the
        ' mouse is over a scrollable row, the vertical bar jumps to Mininum and the flag clears.
        If IsScrollingUp AndAlso _currentRow < _firstRow + _fixedRowCount AndAlso VerticalScrollEnabled AndAlso current >= _firstRow + _fixedRowCount AndAlso _verticalScrollBar.Value > _verticalScrollBar.Mininum Then

            _verticalScrollBar.Value = _verticalScrollBar.Mininum
            IsScrollingUp = False

        End If

        ' Below the bottom limit: scroll down by _dragScrollStep, clamped to Maxinum, and target
        ' the last visible row.
        If LastMousePosition.Y >= ResizeLimit.Y Then

            If VerticalScrollEnabled Then

                If _verticalScrollBar.Value + _dragScrollStep <= _verticalScrollBar.Maxinum Then
                    _verticalScrollBar.Value = _verticalScrollBar.Value + _dragScrollStep
                ElseIf _verticalScrollBar.Value < _verticalScrollBar.Maxinum Then
                    _verticalScrollBar.Value = _verticalScrollBar.Maxinum
                End If

            End If

            current = GetLastVisibleRow()

        End If

        ' At or above the first scrollable row: step the bar up, stopping at Mininum, and target
        ' _scrollTopRow while it is still past the fixed rows. Fully scrolled up with the mouse
        ' over the first row snaps the target to _firstRow.
        If LastMousePosition.Y <= _gridBounds.Y + GetRowTop(_firstRow + _fixedRowCount) AndAlso IsScrollingUp = False Then

            If VerticalScrollEnabled AndAlso _verticalScrollBar.Value > _verticalScrollBar.Mininum Then
                If _verticalScrollBar.Value - _dragScrollStep > _verticalScrollBar.Mininum Then
                    _verticalScrollBar.Value = _verticalScrollBar.Value - _dragScrollStep
                Else : _verticalScrollBar.Value = _verticalScrollBar.Mininum
                End If
                If _scrollTopRow > _firstRow + _fixedRowCount Then
                    current = _scrollTopRow
                End If

            End If

            If _scrollTopRow = _firstRow + _fixedRowCount AndAlso LastMousePosition.Y <= _gridBounds.Y + GetRowTop(_firstRow) Then

                current = _firstRow
            End If
        End If

        ' Acts only when the target row differs from the last handled one and is not below
        ' _firstRow. oldScrollRowPosition here is just the current column before the move.
        If current <> CurrentCell.Width AndAlso current >= _firstRow Then

            oldRow = _currentRow
            oldScrollRowPosition = _currentColumn

            Dim newRow As Integer = current

            Dim newColumn As Integer = _currentColumn


            If _multiSelect Then

                ' Ctrl-held ListBox drag: the selection always spans full rows and contains the
                ' anchor span. With _anchorRow 5 and _anchorRowEnd 7: current 9 gives 5..9,
                ' current 6 gives 5..7, and current 3 gives 3..7.
                If isControlPress AndAlso _selectionMode = SelectionMode.ListBox Then

                    If current > _anchorRow Then
                        selection.StartRow = _anchorRow
                        If current > _anchorRowEnd Then
                            selection.EndRow = current
                        Else
                            selection.EndRow = _anchorRowEnd
                        End If
                    Else
                        If current < _anchorRow Then
                            selection.StartRow = current
                        Else
                            selection.StartRow = _anchorRow
                        End If
                        selection.EndRow = _anchorRowEnd
                    End If
                    selection.StartColumn = _firstColumn
                    selection.EndColumn = _columnCount - 1

                    ' A change is detected only in DragMode2.Fixed, by comparing row bounds with
                    ' _activeRange. In other modes no events are raised, yet the cells are still
                    ' updated below.
                    If _dragMode = DragMode2.Fixed Then
                        If selection.StartRow <> _activeRange.StartRow OrElse selection.EndRow <> _activeRange.EndRow Then
                            cellSelectionChange = True
                        End If
                    Else

                        cellSelectionChange = False
                    End If
                    If cellSelectionChange Then

                        selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn,
                                                                           selection.EndRow, selection.EndColumn)


                        RaiseEvent BeforeSelectionChange(Me, selectionArgs)

                    End If

                    ' In the non-raising path selectionArgs is still the default-constructed
                    ' instance from the method start, so its Cancel decides whether the loop runs.
                    If selectionArgs.Cancel = False Then

                        Dim lastRow As Integer = GetLastVisibleRow()
                        Dim lastCol As Integer = GetLastVisibleColumn()

                        ' Walks only on-screen cells. When the loop reaches the first scrollable
                        ' row it jumps to _scrollTopRow, which changing the For variable does in
                        ' VB. With _firstRow 1, _fixedRowCount 1 and _scrollTopRow 10, it visits
                        ' row 1 and then 10 onward, exiting if the jump passes lastRow. Columns
                        ' are walked the same way.
                        For row As Integer = _firstRow To lastRow

                            If row = (_firstRow + _fixedRowCount) Then

                                row = _scrollTopRow
                                If row > lastRow Then : Exit For : End If

                            End If
                            ' Hidden or zero-size rows and columns are skipped. Here a row's size
                            ' is read from Width and a column's from Height.
                            If Me._rows(_rowOrder(row)).IsHidden = False AndAlso Me._rows(_rowOrder(row)).Width <> 0 Then
                                For col As Integer = _firstColumn To lastCol
                                    If col = (_firstColumn + _fixedColumnCount) Then
                                        col = _scrollLeftColumn
                                        If col > lastCol Then : Exit For : End If
                                    End If
                                    If _columns(_columnOrder(col)).IsHidden = False AndAlso _columns(_columnOrder(col)).Height <> 0 Then


                                        ' Only cells in exactly one of the old _activeRange and
                                        ' the new selection are touched. In Fixed mode an unmarked
                                        ' one gets its IsVisible flag set; in other modes a marked
                                        ' one does.
                                        If IsCellInRange(row, col, _activeRange) Then

                                            If IsCellInRange(row, col, selection) = False Then

                                                If _dragMode = DragMode2.Fixed Then

                                                    If IsCellMarked(row, col) = False Then

                                                        _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True

                                                    End If
                                                Else

                                                    If IsCellMarked(row, col) Then

                                                        _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True

                                                    End If


                                                End If

                                            End If

                                        ElseIf IsCellInRange(row, col, selection) AndAlso IsCellInRange(row, col, _activeRange) = False Then
                                            If _dragMode = DragMode2.Fixed Then
                                                If IsCellMarked(row, col) = False Then
                                                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                                                End If
                                            Else
                                                If IsCellMarked(row, col) Then
                                                    _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next

                        ' The new selection becomes _activeRange for the next tick's comparison.
                        _activeRange.StartRow = selection.StartRow
                        _activeRange.EndRow = selection.EndRow
                        _activeRange.StartColumn = selection.StartColumn
                        _activeRange.EndColumn = selection.EndColumn
                    End If

                    If _autoRedraw Then RedrawGrid(False)

                    If cellSelectionChange AndAlso Not selectionArgs.Cancel Then
                        RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn,
                                                                                              selection.EndRow, selection.EndColumn))
                    End If


                Else

                    ' Multi-select without the Ctrl/ListBox case works like the horizontal
                    ' version. Rows span from the current row to the target; columns follow the
                    ' mode. _extendToLastRow switches Free mode between current..last column and
                    ' first..current column.
                    If _selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox Then

                        If _currentRow < newRow Then
                            selection.StartRow = _currentRow
                            selection.EndRow = newRow
                        Else
                            selection.StartRow = newRow
                            selection.EndRow = _currentRow
                        End If
                        selection.StartColumn = _firstColumn
                        selection.EndColumn = _columnCount - 1
                    ElseIf _selectionMode = SelectionMode.ByColumn Then
                        selection.StartRow = _firstRow
                        selection.EndRow = _rowCount - 1
                        selection.StartColumn = _firstColumn
                        selection.EndColumn = _currentColumn
                    ElseIf _selectionMode = SelectionMode.Free Then
                        If _currentRow < newRow Then
                            selection.StartRow = _currentRow
                            selection.EndRow = newRow
                        Else
                            selection.StartRow = newRow
                            selection.EndRow = _currentRow
                        End If

                        If _extendToLastRow Then
                            selection.StartColumn = _currentColumn
                            selection.EndColumn = _columnCount - 1
                        Else
                            selection.StartColumn = _firstColumn
                            selection.EndColumn = _currentColumn
                        End If

                    End If

                    ' As in the horizontal version, a change is detected only if some stored range
                    ' differs, so an empty _selectedRanges suppresses the selection events.
                    For Each existingRange In _selectedRanges
                        If selection.StartRow <> existingRange.FirstRow OrElse _
                                selection.StartColumn <> existingRange.FirstCol OrElse _
                                selection.EndRow <> existingRange.LastRow OrElse _
                                selection.EndColumn <> existingRange.LastCol Then

                            cellSelectionChange = True
                            Exit For

                        End If

                    Next

                    If cellSelectionChange Then

                        selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow,
                                                                           selection.EndColumn)


                        RaiseEvent BeforeSelectionChange(Me, selectionArgs)

                        If Not selectionArgs.Cancel Then

                            MarkSelectedCells(selection)

                            newRange = New RenteTia.CellRange

                            newRange.Label = CStr(selection.StartRow)
                            newRange.FirstRow = selection.StartRow
                            newRange.LastRow = selection.EndRow
                            newRange.FirstCol = selection.StartColumn
                            newRange.LastCol = selection.EndColumn

                            _selectedRanges.Clear()
                            _selectedRanges.Add(newRange, newRange.Label)

                        End If

                    End If

                    If _autoRedraw Then RedrawGrid(False)

                    If cellSelectionChange AndAlso Not selectionArgs.Cancel Then
                        RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn,
                                                                                              selection.EndRow, selection.EndColumn))
                    End If

                End If


            Else
                ' Single-select: the current cell moves to the target row in the same column. The
                ' selection is shaped by mode as a full row, a full column, or the single cell,
                ' with no merged-range widening here.
                newColumn = oldScrollRowPosition


                If _selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox Then
                    selection.StartRow = newRow
                    selection.EndRow = newRow
                    selection.StartColumn = _firstColumn
                    selection.EndColumn = _columnCount - 1
                ElseIf _selectionMode = SelectionMode.ByColumn Then
                    selection.StartRow = _firstRow
                    selection.EndRow = _rowCount - 1
                    selection.StartColumn = _currentColumn
                    selection.EndColumn = _currentColumn
                Else
                    selection.StartRow = newRow
                    selection.EndRow = newRow
                    selection.StartColumn = _currentColumn
                    selection.EndColumn = _currentColumn


                End If

                ' The event sequence matches the horizontal version, with oldScrollRowPosition
                ' standing for the old and unchanged column.
                If newRow <> oldRow OrElse newColumn <> oldScrollRowPosition Then

                    cellStartChange = True

                    rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldScrollRowPosition, newRow, newColumn)

                    RaiseEvent BeforeRowColChange(Me, rowColArgs)

                End If

                If Not rowColArgs.Cancel Then

                    If (_selectionMode = SelectionMode.Free AndAlso cellStartChange) OrElse (_selectionMode = SelectionMode.ByColumn AndAlso
                        newColumn <> oldScrollRowPosition) OrElse
                        ((_selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox) AndAlso
                        newRow <> oldRow) Then

                        cellSelectionChange = True

                        selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow,
                                                                           selection.EndColumn)

                        RaiseEvent BeforeSelectionChange(Me, selectionArgs)

                    End If

                End If

                If (cellStartChange AndAlso Not rowColArgs.Cancel AndAlso Not selectionArgs.Cancel) OrElse
                    (cellSelectionChange AndAlso Not selectionArgs.Cancel) Then

                    MarkSelectedCells(selection)

                    If newRow <> _emptyIndex AndAlso newColumn <> _emptyIndex Then _rows(_rowOrder(newRow)).CellDetails(_columnOrder(newColumn)).IsVisible = True

                End If

                ' Same order: CellLeave, LeaveCell on a row change, store the indices, EnterCell
                ' on a row change, then CellEnter.
                If cellStartChange AndAlso Not rowColArgs.Cancel AndAlso Not selectionArgs.Cancel Then

                    RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldScrollRowPosition))

                    ' Set current cell

                    If oldRow <> newRow Then

                        LeaveCell(oldRow, oldScrollRowPosition, False)

                    End If

                    _currentRow = newRow
                    _currentColumn = newColumn


                    If oldRow <> newRow Then EnterCell(newRow, newColumn)

                    RaiseEvent CellEnter(Me, New CellEventArgs(newRow, newColumn))


                End If

                ' An uncancelled selection replaces every stored range with the single new one,
                ' labelled by its start row.
                If cellSelectionChange AndAlso Not selectionArgs.Cancel Then


                    newRange = New RenteTia.CellRange

                    newRange.Label = CStr(selection.StartRow)
                    newRange.FirstRow = selection.StartRow
                    newRange.LastRow = selection.EndRow
                    newRange.FirstCol = selection.StartColumn
                    newRange.LastCol = selection.EndColumn

                    _selectedRanges.Clear()
                    _selectedRanges.Add(newRange, newRange.Label)

                End If

                If (cellStartChange AndAlso Not rowColArgs.Cancel AndAlso Not selectionArgs.Cancel) OrElse
                    (cellSelectionChange AndAlso Not selectionArgs.Cancel) Then

                    If _autoRedraw Then RedrawGrid(False)

                End If


                If cellStartChange AndAlso Not rowColArgs.Cancel AndAlso Not selectionArgs.Cancel Then

                    RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldScrollRowPosition, newRow, newColumn))

                End If

                If cellSelectionChange AndAlso Not selectionArgs.Cancel Then

                    RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow,
                                                                                          selection.EndColumn))
                End If


            End If

        End If

        ' An unchanged row ends auto-scroll; otherwise the new row is stored in CurrentCell.Width
        ' for the next tick.
        If current = CurrentCell.Width Then
            StopTimer(EdgeScrollTimerId)
        Else
            CurrentCell.Width = current
        End If

    End Sub

#End Region

End Class
