Partial Public Class grdView
    Inherits Windows.Forms.Control

    Private _activeRange As CellRange
    Private _dragMode As DragMode2
    Private _charHandled As Boolean
    Private ColumnResizeWidth As Integer
    Private _repeatScrollStep As Integer
    Private _isSorting As Boolean
    Private _mouseLeft As Boolean
    Private _previousIndex As Integer
    Private _repeatScrollCode As Integer
    Private _dragStartCode As Integer
    Private _scrollOrigin As Integer
    Private _scrollReverse As Boolean

    Public Event BeforeMoveRow As BeforeMoveRowEventHandler
    Public Event AfterMoveRow As AfterMoveRowEventHandler
    Public Event BeforeMoveColumn As BeforeMoveColumnEventHandler
    Public Event AfterMoveColumn As AfterMoveColumnEventHandler
    Public Event AfterUserResize As CellEventHandler
    Public Event CellValueNeeded As CellValueEventHandler

    ''' <summary>
    ''' Raises CellMouseUp. On a left-button release it also finishes any resize or move drag and
    ''' merges or splits the selected row ranges.
    ''' </summary>
    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)        'when mouse is up
        Dim valid As Boolean
        On Error Resume Next

        Dim a As Integer
        Dim OrrDosya As Integer
        Dim Orsutun As Integer
        Dim cage As RenteTia.CellRange
        Dim nment As RenteTia.CellRange

        OrrDosya = GetRowAt(e.Y)
        Orsutun = GetColumnAt(e.X)

        ' While an editor is open, a release on the edited cell returns before any event or drag
        ' handling, and so does a release on any cell of the same merged range. The editor keeps
        ' the mouse. Offset is -1 for a cell outside merged ranges; otherwise it indexes
        ' _mergedRanges.
        If _isEditing Then
            If OrrDosya >= _firstRow AndAlso Orsutun >= _firstColumn Then
                If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset = -1 Then
                        If OrrDosya = _currentCell.Width AndAlso Orsutun = _currentCell.Height Then

                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset <> -1 Then
                        If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset Then
                            Return
                        End If
                    End If
                End If
            End If
        End If
        If OrrDosya <> _emptyIndex Then
            If Orsutun <> _emptyIndex Then
                RaiseEvent CellMouseUp(Me, New CellMouseEventArgs(OrrDosya, Orsutun, e))
            End If
        End If
        MyBase.OnMouseUp(e)
        ' Everything below runs only for the left button. Releasing another button leaves
        ' DragMode, _dragMode and the timers exactly as they were.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        nment = New RenteTia.CellRange
        cage = New RenteTia.CellRange

        If DragMode <> DragKind.Empty Then
            If DragMode = DragKind.ColumnResize AndAlso ColumnResizeStart <> _emptyIndex Then
                ' The resize guide is drawn into DragBuffer and rendered to the screen before any
                ' width changes.
                DrawVerticalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, True)
                DrawHorizontalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, True)
                Using gfx As Graphics = CreateGraphics()
                    DragBuffer.Render(gfx)
                End Using
                ' If the width is unchanged, no width is written and nothing is redrawn, but
                ' AfterUserResize is still raised.
                If ColumnResizeDelta <> _columns(_columnOrder(ColumnResizeStart)).Height Then
                    ' The new width spreads only over the first selected range, and only if the
                    ' dragged column lies inside it. Example: range columns 2..4, drag column 3 to
                    ' 80, and columns 2, 3 and 4 all become 80. Drag column 6 and only column 6
                    ' changes.
                    If _selectionMode = RenteTia.SelectionMode.ByColumn OrElse _clickPending Then
                        If _selectedRanges.Count > 0 Then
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
                    UpdateScrollBars()
                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                End If
                RaiseEvent AfterUserResize(Me, New CellEventArgs(-1, ColumnResizeStart))
            ElseIf DragMode = DragKind.RowResize AndAlso RowResizeStart <> _emptyIndex Then
                DrawVerticalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, True)
                DrawHorizontalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, True)
                Using gfx As Graphics = CreateGraphics()
                    DragBuffer.Render(gfx)
                End Using
                If RowResizeDelta <> _rows(_rowOrder(RowResizeStart)).Width Then
                    ' BothUniform gives every row the new height, whatever is selected.
                    If ResizeBehavior = ResizeMode.BothUniform Then
                        For a = 0 To _rowCount - 1
                            _rows(_rowOrder(a)).Width = RowResizeDelta
                        Next
                    Else
                        ' Unlike columns, every selected range is searched. If the dragged row
                        ' lies in any of them, all rows of all ranges change. Example: ranges 1..2
                        ' and 5..7, drag row 6, and rows 1, 2, 5, 6 and 7 take the new height.
                        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox OrElse _charHandled Then
                            If _selectedRanges.Count > 0 Then
                                For Each nment In _selectedRanges
                                    If RowResizeStart >= nment.FirstRow AndAlso RowResizeStart <= nment.LastRow Then
                                        valid = True
                                        Exit For
                                    End If
                                Next
                                If valid = True Then
                                    For Each nment In _selectedRanges
                                        For a = nment.FirstRow To nment.LastRow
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
                    Using gfx As Graphics = CreateGraphics()
                        DragBuffer.Render(gfx)
                    End Using

                    ' Keeps the drop position in case the handler returns one outside the grid.
                    _previousIndex = SplitTargetCell.Height

                    Dim e6 As New BeforeMoveColumnEventArgs(CurrentCell.Height, SplitTargetCell.Height)
                    RaiseEvent BeforeMoveColumn(Me, e6)
                    ' BeforeMoveColumn handlers may redirect the move by changing Position.
                    SplitTargetCell.Height = e6.Position

                    e6 = Nothing
                    ' An out-of-range position falls back to the drop position. Example: with
                    ' _columnCount 5, a handler returning 7 or -1 gives the original target back.
                    If SplitTargetCell.Height < 0 OrElse SplitTargetCell.Height >= _columnCount Then SplitTargetCell.Height = _previousIndex
                    MoveColumn(CurrentCell.Height, SplitTargetCell.Height)

                    ' The current column follows the move only when the moved column was the
                    ' current one. CellLeave and CellEnter fire only if its index actually
                    ' changed.
                    If _currentColumn = CurrentCell.Height Then

                        If _currentColumn <> SplitTargetCell.Height Then
                            RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                            _currentColumn = SplitTargetCell.Height
                            RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                        End If
                        ' Selection is rebuilt around the new current column. Ranges are keyed in
                        ' _selectedRanges by their first row as text, so Clear must come before
                        ' Add to keep the key unique.
                        If _selectionMode = RenteTia.SelectionMode.ByColumn Then
                            cage = New RenteTia.CellRange
                            cage.Label = CStr(_firstRow)
                            cage.FirstRow = _firstRow
                            cage.LastRow = _rowCount - 1

                            cage.FirstCol = _currentColumn
                            cage.LastCol = _currentColumn
                            _selectedRanges.Clear()
                            _selectedRanges.Add(cage, cage.Label)
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            If _extendToLastRow AndAlso _multiSelect Then
                                cage = New RenteTia.CellRange
                                cage.Label = CStr(_firstRow)
                                cage.FirstRow = _firstRow
                                cage.LastRow = _rowCount - 1

                                cage.FirstCol = _currentColumn
                                cage.LastCol = _currentColumn
                                _selectedRanges.Clear()
                                _selectedRanges.Add(cage, cage.Label)

                            Else
                                cage = New RenteTia.CellRange
                                cage.Label = CStr(_currentRow)
                                cage.FirstRow = _currentRow
                                cage.LastRow = _currentRow
                                cage.FirstCol = _currentColumn
                                cage.LastCol = _currentColumn
                                _selectedRanges.Clear()
                                _selectedRanges.Add(cage, cage.Label)

                            End If
                        End If
                    End If
                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                    RaiseEvent AfterMoveColumn(Me, New AfterMoveColumnEventArgs(CurrentCell.Height, SplitTargetCell.Height))
                ElseIf DragMode = DragKind.RowHeaderDrag Then
                    DrawRowDropMarker(DragBuffer.Graphics, 0, 0, 0, 0, False, True)
                    Using gfx As Graphics = CreateGraphics()
                        DragBuffer.Render(gfx)
                    End Using
                    _previousIndex = SplitTargetCell.Width
                    Dim e6 As New BeforeMoveRowEventArgs(CurrentCell.Width, SplitTargetCell.Width)
                    RaiseEvent BeforeMoveRow(Me, e6)
                    SplitTargetCell.Width = e6.Position

                    e6 = Nothing
                    ' Same range check as for columns, against _rowCount.
                    If SplitTargetCell.Width < 0 OrElse SplitTargetCell.Width >= _rowCount Then SplitTargetCell.Width = _previousIndex
                    MoveRow(CurrentCell.Width, SplitTargetCell.Width)

                    If _currentRow = CurrentCell.Width Then

                        If _currentRow <> SplitTargetCell.Width Then
                            RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                            ' LeaveCell runs after CellLeave, and EnterCell runs before CellEnter,
                            ' so handlers see the cell state already switched.
                            LeaveCell(_currentRow, _currentColumn, False)

                            _currentRow = SplitTargetCell.Width
                            EnterCell(_currentRow, _currentColumn)
                            RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                        End If
                        ' Row-style modes reselect the whole current row, from _firstColumn to the
                        ' last column.
                        If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                            cage = New RenteTia.CellRange
                            cage.Label = CStr(_currentRow)
                            cage.FirstRow = _currentRow
                            cage.LastRow = _currentRow

                            cage.FirstCol = _firstColumn
                            cage.LastCol = _columnCount - 1
                            _selectedRanges.Clear()
                            _selectedRanges.Add(cage, cage.Label)
                        ElseIf _selectionMode = RenteTia.SelectionMode.Free Then
                            If _extendToLastRow AndAlso _multiSelect Then
                                cage = New RenteTia.CellRange
                                cage.Label = CStr(_currentRow)
                                cage.FirstRow = _currentRow
                                cage.LastRow = _currentRow
                                cage.FirstCol = _firstColumn
                                cage.LastCol = _columnCount - 1
                                _selectedRanges.Clear()
                                _selectedRanges.Add(cage, cage.Label)

                            Else
                                cage = New RenteTia.CellRange
                                cage.Label = CStr(_currentRow)
                                cage.FirstRow = _currentRow
                                cage.LastRow = _currentRow
                                cage.FirstCol = _currentColumn
                                cage.LastCol = _currentColumn
                                _selectedRanges.Clear()
                                _selectedRanges.Add(cage, cage.Label)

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
                ProcessCellAction(OrrDosya, Orsutun, EditAction.[On])
            End If
        End If
        ' Fixed mode folds every selected range that touches or overlaps _activeRange into it.
        ' Only rows are compared. Example: active rows 5..7; a range 2..4 sets StartRow to 2, a
        ' range 8..10 sets EndRow to 10, a range 6..9 sets EndRow to 9, and a range 5..6 is simply
        ' dropped.
        If _dragMode = DragMode2.Fixed Then
            For Each nment In _selectedRanges
                If _activeRange.StartRow - nment.LastRow = 1 Then
                    _activeRange.StartRow = nment.FirstRow
                    _selectedRanges.Remove(nment.Label)

                ElseIf nment.FirstRow >= _activeRange.StartRow AndAlso nment.LastRow <= _activeRange.EndRow Then
                    _selectedRanges.Remove(nment.Label)

                ElseIf nment.FirstRow >= _activeRange.StartRow AndAlso nment.FirstRow <= _activeRange.EndRow AndAlso nment.LastRow > _activeRange.EndRow Then

                    _activeRange.EndRow = nment.LastRow
                    _selectedRanges.Remove(nment.Label)

                ElseIf nment.FirstRow - _activeRange.EndRow = 1 Then

                    _activeRange.EndRow = nment.LastRow
                    _selectedRanges.Remove(nment.Label)

                End If

            Next
            cage = New RenteTia.CellRange
            ' The merged range is keyed by its start row. An existing entry with that key is
            ' removed first, because Collection keys must be unique.
            cage.Label = CStr(_activeRange.StartRow)
            cage.FirstRow = _activeRange.StartRow
            cage.FirstCol = _activeRange.StartColumn
            cage.LastRow = _activeRange.EndRow
            cage.LastCol = _activeRange.EndColumn
            If _selectedRanges.Contains(cage.Label) = True Then
                _selectedRanges.Remove(cage.Label)
            End If
            _selectedRanges.Add(cage, cage.Label)
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        ElseIf _dragMode = DragMode2.Fit Then
            For Each nment In _selectedRanges
                ' A range that encloses the active rows is split in two. The lower part always
                ' spans every column from _firstColumn on, whatever columns the original had.
                If nment.FirstRow < _activeRange.StartRow AndAlso nment.LastRow > _activeRange.EndRow Then
                    a = nment.LastRow
                    nment.LastRow = _activeRange.StartRow - 1
                    cage = New RenteTia.CellRange
                    cage.FirstRow = _activeRange.EndRow + 1
                    cage.LastRow = a
                    cage.FirstCol = _firstColumn
                    cage.LastCol = _columnCount - 1
                    cage.Label = CStr(cage.FirstRow)
                    If _selectedRanges.Contains(cage.Label) = True Then
                        _selectedRanges.Remove(cage.Label)
                    End If
                    _selectedRanges.Add(cage, cage.Label)
                    ' No later range is examined after a split.
                    Exit For
                ElseIf nment.FirstRow < _activeRange.StartRow AndAlso nment.LastRow >= _activeRange.StartRow Then
                    nment.LastRow = _activeRange.StartRow - 1
                ElseIf nment.FirstRow >= _activeRange.StartRow AndAlso nment.LastRow <= _activeRange.EndRow Then
                    _selectedRanges.Remove(nment.Label)
                ElseIf nment.LastRow > _activeRange.EndRow AndAlso nment.FirstRow <= _activeRange.EndRow Then
                    cage = New RenteTia.CellRange
                    cage.FirstRow = _activeRange.EndRow + 1
                    cage.LastRow = nment.LastRow
                    cage.FirstCol = nment.FirstCol
                    cage.LastCol = nment.LastCol
                    cage.Label = CStr(cage.FirstRow)
                    If _selectedRanges.Contains(cage.Label) = True Then
                        _selectedRanges.Remove(cage.Label)
                    End If
                    ' The fourth argument inserts the trimmed range before the old one, so it
                    ' keeps the old range's position in the collection.
                    _selectedRanges.Add(cage, cage.Label, nment.Label, Nothing)
                    _selectedRanges.Remove(nment.Label)
                End If

            Next
            If _autoRedraw Then
                RedrawGrid(True)
            End If
        End If
        IsMouseDown = False
        DragMode = DragKind.Empty
        _dragMode = DragMode2.Auto
        StopTimer(EdgeScrollTimerId)
        StopTimer(_dragStartCode)
        StopTimer(ResizeTimerId)
        CommentIcon.Visible = False

    End Sub

    ''' <summary>
    ''' Wheel scrolling only sets a target in _scrollOrigin and starts the repeat-scroll timer. The
    ''' scroll bar moves later, when the timer fires.
    ''' </summary>
    Protected Overrides Sub OnMouseWheel(ByVal e As MouseEventArgs)
        MyBase.OnMouseWheel(e)
        ' The wheel is ignored while _comboDropped2 is set, while the mouse is held, during a
        ' resize, and when vertical scrolling is off.
        If Not _comboDropped2 Then


            If IsMouseDown Then Exit Sub
            If DragMode = DragKind.ColumnResize Then Exit Sub
            If DragMode = DragKind.RowResize Then Exit Sub
            If VerticalScrollEnabled = False Then Exit Sub
            StopTimer(HoverTimerId)
            StopTimer(ToolTipTimerId)
            CommentIcon.Visible = False
            LastHoverKind = HeaderKind.None
            If _isEditing Then
                ' An open edit must commit first. If the commit fails, the wheel does nothing and
                ' the editor stays open.
                If Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub
            End If
            If Not IsHoverActive Then
                IsHoverActive = True
            End If
            ' Each event moves by exactly _repeatScrollStep, whatever the size of Delta. A Delta
            ' of 0 takes the downward branch.
            If e.Delta > 0 Then
                ' At the limit nothing is started, so no timer runs without a target.
                If _verticalScrollBar.Value = _verticalScrollBar.Mininum Then Exit Sub
                _scrollReverse = True
                ' The first notch counts from the current Value. Later notches, while the timer
                ' still runs, count from the pending target, so quick notches add up. Example:
                ' Value 50, step 3, Mininum 0: one notch up targets 47, a second before the timer
                ' stops targets 44, and so on down to 0.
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
    ''' Raises CellMouseClick only. Selection is not changed here.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)   'when mouse click
        On Error Resume Next 'click

        Dim OrrDosya As Integer
        Dim Orsutun As Integer


        OrrDosya = GetRowAt(e.Y)
        Orsutun = GetColumnAt(e.X)

        If _isEditing Then
            If OrrDosya >= _firstRow AndAlso Orsutun >= _firstColumn Then
                If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset = -1 Then
                        If OrrDosya = _currentCell.Width AndAlso Orsutun = _currentCell.Height Then

                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset <> -1 Then
                        If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset Then
                            Return
                        End If
                    End If
                End If
            End If
        End If

        MyBase.OnMouseClick(e)
        If OrrDosya <> _emptyIndex Then
            If Orsutun <> _emptyIndex Then
                RaiseEvent CellMouseClick(Me, New CellMouseEventArgs(OrrDosya, Orsutun, e))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Raises CellMouseDoubleClick. A left double-click on the current body cell opens its editor.
    ''' In header rows and columns it auto-fits on a resize edge, or sorts.
    ''' </summary>
    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs) 'when mouse doubleclick
        Dim excMvCurrent As Boolean
        On Error Resume Next 'double click

        Dim OrrDosya As Integer 'mousedoubleclick
        Dim Orsutun As Integer
        Dim shiftPressed As Boolean
        Dim ctrlPressed As Boolean
        Dim targetColumn As Integer
        Dim targetRow As Integer
        Dim tpe As CellType
        Dim celvals As Object
        Dim oCellVal As CellValueEventArgs

        OrrDosya = GetRowAt(e.Y)
        Orsutun = GetColumnAt(e.X)

        If _isEditing Then

            If OrrDosya >= _firstRow AndAlso Orsutun >= _firstColumn Then
                If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset = -1 Then
                        If OrrDosya = _currentCell.Width AndAlso Orsutun = _currentCell.Height Then

                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset <> -1 Then
                        If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset Then
                            Return
                        End If
                    End If
                End If
            End If
        End If

        MyBase.OnMouseDoubleClick(e)
        If OrrDosya <> _emptyIndex Then
            If Orsutun <> _emptyIndex Then
                RaiseEvent CellMouseDoubleClick(Me, New CellMouseEventArgs(OrrDosya, Orsutun, e))
            End If
        End If
        If _isEditing Then
            ' An open edit is committed before anything else. If the commit fails, no editor, fit
            ' or sort follows.
            If Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub
        End If

        If e.Button <> Windows.Forms.MouseButtons.Left Then
            Exit Sub
        End If

        ' Ordinary cells only. Shift or Ctrl held makes the double-click do nothing beyond the
        ' event.
        If OrrDosya >= _firstRow AndAlso Orsutun >= _firstColumn Then 'hucredoubleclicks
            shiftPressed = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
            ctrlPressed = (Control.ModifierKeys And Keys.Control) = Keys.Control
            If Not shiftPressed Then
                If Not ctrlPressed Then
                    ' A cell of a merged range acts through the range's top-left cell. That cell
                    ' is scrolled into view only if editable, only if it lies above or left of the
                    ' scroll position, and only if it lies outside the fixed rows and columns.
                    If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset <> -1 Then
                        targetRow = _mergedRanges(_rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset).Range.StartRow
                        targetColumn = _mergedRanges(_rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset).Range.StartColumn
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
                        targetRow = OrrDosya
                        targetColumn = Orsutun

                    End If
                    ' An editor opens only on the cell that is already current, or on any cell of
                    ' the current cell's merged range. A double-click elsewhere opens nothing.
                    If _rows(_rowOrder(targetRow)).CellDetails(_columnOrder(targetColumn)).Offset <> -1 Then
                        If _currentRow <> -1 AndAlso _currentColumn <> -1 Then
                            If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).Offset <> -1 Then
                                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).Offset = _rows(_rowOrder(targetRow)).CellDetails(_columnOrder(targetColumn)).Offset Then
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
                            ' Padding. A grid bound through _currencyManager takes it from the
                            ' column.
                            If _currencyManager Is Nothing Then

                                tpe = _cellFormats(_rows(_rowOrder(targetRow)).CellDetails(_columnOrder(targetColumn)).Padding).Kind
                            Else
                                tpe = _columns(_columnOrder(targetColumn)).Kind
                            End If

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
                                    ' The value comes from GetCellValue when the column
                                    ' IsSelected, from CellValueNeeded in virtual mode, and
                                    ' otherwise from the stored Caption.
                                    If _columns(_columnOrder(targetColumn)).IsSelected Then
                                        celvals = GetCellValue(targetRow, targetColumn)
                                    ElseIf IsVirtualMode Then
                                        oCellVal = New CellValueEventArgs(targetRow, targetColumn)
                                        RaiseEvent CellValueNeeded(Me, oCellVal)
                                        celvals = oCellVal.Value
                                    Else
                                        celvals = _rows(_rowOrder(targetRow)).CellDetails(_columnOrder(targetColumn)).Caption
                                    End If
                                    ' A hyperlink cell opens a text editor only when its value is
                                    ' Nothing or empty. Types not listed open nothing.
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
            ' Double-clicking a column edge inside the header rows auto-fits that column, but only
            ' if ResizeBehavior allows columns.
            If ColumnResizeStart <> _emptyIndex AndAlso OrrDosya >= 0 AndAlso OrrDosya < _firstRow Then 'columnwidthatauto
                DrawVerticalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, True)
                DrawHorizontalDashes(DragBuffer.Graphics, e.X, 0, ResizeLimit.Y, True, False, True)

                Using gfx As Graphics = CreateGraphics()
                    DragBuffer.Render(gfx)
                End Using
                If ResizeBehavior = ResizeMode.Both OrElse ResizeBehavior = ResizeMode.Columns OrElse ResizeBehavior = ResizeMode.BothUniform Then
                    AutoFitColumn(ColumnResizeStart)
                    If UseWaitCursor = False Then
                        Cursor = Cursors.Default
                    End If
                End If
            ElseIf RowResizeStart <> _emptyIndex AndAlso Orsutun >= 0 AndAlso Orsutun < _firstColumn Then 'rowheightatauto
                DrawVerticalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, True)
                DrawHorizontalDashes(DragBuffer.Graphics, 0, e.Y, ResizeLimit.X, False, False, True)
                Using gfx As Graphics = CreateGraphics()
                    DragBuffer.Render(gfx)
                End Using
                If ResizeBehavior = ResizeMode.Both OrElse ResizeBehavior = ResizeMode.Rows OrElse ResizeBehavior = ResizeMode.BothUniform Then
                    AutoFitRow(RowResizeStart)
                    If UseWaitCursor = False Then
                        Cursor = Cursors.Default
                    End If
                End If
            ElseIf ColumnResizeStart = _emptyIndex AndAlso Orsutun >= _firstColumn AndAlso OrrDosya >= 0 AndAlso OrrDosya < _firstRow Then
                If _autoSortEnabled Then
                    _isSorting = True
                    Sort(Orsutun, SortOrder.Auto, -1, SortOrder.Auto)
                    _isSorting = False
                End If
            End If
        End If

        ' Windows Forms raises MouseDoubleClick before the second MouseUp. Clearing DragMode here
        ' stops that MouseUp from finishing a resize or move.
        DragMode = DragKind.Empty

    End Sub


    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        Dim OrrDosya As Integer
        Dim Orsutun As Integer

        ' EventArgs carries no position, so the pointer is read when the event is handled.
        OrrDosya = Me.GetRowAt(Me.PointToClient(Control.MousePosition).Y)
        Orsutun = Me.GetColumnAt(Me.PointToClient(Control.MousePosition).X)

        If _isEditing Then

            If OrrDosya >= _firstRow AndAlso Orsutun >= _firstColumn Then

                If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset = -1 Then
                        If OrrDosya = _currentCell.Width AndAlso Orsutun = _currentCell.Height Then
                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset <> -1 Then
                        If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset Then
                            Return
                        End If
                    End If
                End If
            End If
        End If

        MyBase.OnClick(e)
        If OrrDosya <> _emptyIndex Then
            If Orsutun <> _emptyIndex Then
                RaiseEvent CellClick(Me, New CellEventArgs(OrrDosya, Orsutun))
            End If
        End If

    End Sub

    Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs) ' grdclmcidoubl

        Dim OrrDosya As Integer
        Dim Orsutun As Integer

        OrrDosya = Me.GetRowAt(Me.PointToClient(Control.MousePosition).Y)
        Orsutun = Me.GetColumnAt(Me.PointToClient(Control.MousePosition).X)

        If _isEditing Then

            If OrrDosya >= _firstRow AndAlso Orsutun >= _firstColumn Then

                If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset = -1 Then
                        If OrrDosya = _currentCell.Width AndAlso Orsutun = _currentCell.Height Then
                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset <> -1 Then
                        If _rows(_rowOrder(OrrDosya)).CellDetails(_columnOrder(Orsutun)).Offset = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset Then
                            Return
                        End If
                    End If
                End If

            End If
        End If

        MyBase.OnDoubleClick(e)
        If OrrDosya <> _emptyIndex Then
            If Orsutun <> _emptyIndex Then
                RaiseEvent CellDoubleClick(Me, New CellEventArgs(OrrDosya, Orsutun))
            End If
        End If

    End Sub


    Protected Overrides Sub OnMouseEnter(ByVal e As EventArgs)
        ' Cell enter is raised only once after each real leave.
        RaiseMouseEnter(e)
    End Sub
    Private Sub RaiseMouseEnter(ByVal e As EventArgs)
        ' _mouseLeft is cleared before the editing check. An entry over the edited cell still
        ' consumes it, but leaves CellMouseEnter unraised and CurrentMouseCell unchanged.
        If Not _mouseLeft Then Exit Sub

        MyBase.OnMouseEnter(e)
        _mouseLeft = False
        Dim Cd As Integer
        Dim Ss As Integer
        Cd = Me.GetRowAt(Me.PointToClient(Control.MousePosition).Y)
        Ss = Me.GetColumnAt(Me.PointToClient(Control.MousePosition).X)

        If _isEditing Then


            If Cd >= _firstRow AndAlso Ss >= _firstColumn Then

                If _rows(_rowOrder(Cd)).CellDetails(_columnOrder(Ss)).Offset = -1 Then
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset = -1 Then
                        If Cd = _currentCell.Width AndAlso Ss = _currentCell.Height Then
                            Return
                        End If
                    End If
                Else
                    If _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset <> -1 Then
                        If _rows(_rowOrder(Cd)).CellDetails(_columnOrder(Ss)).Offset = _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).Offset Then
                            Return
                        End If
                    End If
                End If

            End If
        End If

        If Cd <> _emptyIndex Then
            If Ss <> _emptyIndex Then
                RaiseEvent CellMouseEnter(Me, New CellEventArgs(Cd, Ss))
            End If
        End If

        CurrentMouseCell.Width = Cd
        CurrentMouseCell.Height = Ss

    End Sub

    Protected Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        RaiseMouseLeave(e)
    End Sub
    Private Sub RaiseMouseLeave(ByVal e As EventArgs)
        ' A leave while the pointer is still inside the client area, such as over a child editor,
        ' is ignored. _mouseLeft is cleared so that the matching enter is ignored too.
        If Me.ClientRectangle.Contains(Me.PointToClient(Control.MousePosition)) Then
            _mouseLeft = False
            Exit Sub

        End If


        If _mouseLeft = False Then


            ' CellMouseLeave names the last cell recorded on entry, not the cell under the pointer
            ' now.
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
    ''' Ends the hover cell without raising the control's own MouseLeave and without touching
    ''' _mouseLeft.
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
