' Provides drawing-state helpers for the grid control: a border setter that writes a colour onto
' cell edges over a display range, wrappers that start and stop Win32 window timers, ordering of
' the selected ranges by first row, and two routines that flag cells for repaint. Every cell
' access goes through _rowOrder and _columnOrder, so row and column arguments are display
' positions rather than storage indices. MarkSelectedCells and RefreshScrolledArea set the
' IsVisible flag of affected cells. RefreshScrolledArea also shifts the pixels already in
' DragBuffer by the scrolled distance, then saves the current scroll and end positions for the
' next call to compare against. Both walk only shown rows and columns, jumping from the end of the
' fixed area to the first scrolled position.
Partial Public Class grdView
    Inherits Control

    ''' <summary>
    ''' Off-screen surface whose Graphics RefreshScrolledArea scrolls in place, so it must be
    ''' allocated before any scroll refresh runs.
    ''' </summary>
    Private DragBuffer As BufferedGraphics

#Region "Borders"
    ''' <summary>
    ''' Write-only indexed property: assigning it applies the colour to the border set named by
    ''' borders over the display range topRow..bottomRow by leftCol..rightCol. Edges are written
    ''' through SetCellProperty with BorderEdge values. For the line between a row and the row below
    ''' it, the code writes Retry on the upper cell and Verify on the lower one. For the line
    ''' between a column and the column to its right, it writes Commit on the left cell and Close on
    ''' the right one.
    ''' </summary>
    Private WriteOnly Property RangeBorderColor(ByVal topRow As Integer, ByVal leftCol As Integer, ByVal bottomRow As Integer, ByVal rightCol As Integer, ByVal borders As CellBorders) As Color
        Set(ByVal value As Color)
            ' Early exits. An inside set has nothing to draw when the range has no interior line
            ' in that direction, for example a single column for InsideVertical.
            Select Case borders
                Case CellBorders.Inside
                    If topRow = bottomRow AndAlso leftCol = rightCol Then
                        Return
                    End If
                    ' Inside lines are skipped when both corner cells are in the same merged
                    ' range, since no inner edge can be seen there. MergeIndex -1 marks a cell that is
                    ' not merged.
                    If Not (_rows(_rowOrder(topRow)).CellDetails(_columnOrder(leftCol)).MergeIndex = -1) And _rows(_rowOrder(topRow)).CellDetails(_columnOrder(leftCol)).MergeIndex = _rows(_rowOrder(bottomRow)).CellDetails(_columnOrder(rightCol)).MergeIndex Then
                        Return
                    End If
                Case CellBorders.InsideVertical
                    If leftCol = rightCol Then
                        Return
                    End If
                    ' Same shared-merge exit as for Inside, comparing the top-left and
                    ' bottom-right corner cells.
                    If Not (_rows(_rowOrder(topRow)).CellDetails(_columnOrder(leftCol)).MergeIndex = -1) And _rows(_rowOrder(topRow)).CellDetails(_columnOrder(leftCol)).MergeIndex = _rows(_rowOrder(bottomRow)).CellDetails(_columnOrder(rightCol)).MergeIndex Then
                        Return
                    End If
                Case CellBorders.InsideHorizontal
                    If topRow = bottomRow Then
                        Return
                    End If
                    If Not (_rows(_rowOrder(topRow)).CellDetails(_columnOrder(leftCol)).MergeIndex = -1) And _rows(_rowOrder(topRow)).CellDetails(_columnOrder(leftCol)).MergeIndex = _rows(_rowOrder(bottomRow)).CellDetails(_columnOrder(rightCol)).MergeIndex Then
                        Return
                    End If
            End Select

            Dim intRow As Integer
            Dim intCol As Integer

            ' Outer edges come first in each case. Where a neighbouring cell outside the range
            ' already has a style on the checked side, the matching edge on that neighbour also
            ' gets the colour, so both halves of the shared line agree.
            Select Case borders
                Case CellBorders.Around
                    For intRow = topRow To bottomRow
                        SetCellProperty(intRow, leftCol, BorderEdge.Close, value)
                        ' The left neighbour is only touched when leftCol > 0, so column 0 never
                        ' reaches index -1. The same guards apply to the other three sides, using
                        ' _columnCount and _rowCount.
                        If leftCol > 0 AndAlso CellStyles(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(leftCol - 1)).BorderIndex).LeftStyle <> LineStyle.None Then
                            SetCellProperty(intRow, leftCol - 1, BorderEdge.Commit, value)
                        End If
                        SetCellProperty(intRow, rightCol, BorderEdge.Commit, value)
                        If rightCol < _columnCount - 1 AndAlso CellStyles(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(rightCol + 1)).BorderIndex).TopStyle <> LineStyle.None Then
                            SetCellProperty(intRow, rightCol + 1, BorderEdge.Close, value)
                        End If
                    Next intRow
                    ' Top and bottom lines are written per column after the side lines, so corner
                    ' cells receive edges from both loops.
                    For intCol = leftCol To rightCol
                        SetCellProperty(topRow, intCol, BorderEdge.Verify, value)
                        If topRow > 0 AndAlso CellStyles(_rows(_rowOrder(topRow - 1)).CellDetails(_columnOrder(intCol)).BorderIndex).RightStyle <> LineStyle.None Then
                            SetCellProperty(topRow - 1, intCol, BorderEdge.Retry, value)
                        End If
                        SetCellProperty(bottomRow, intCol, BorderEdge.Retry, value)
                        If bottomRow < _rowCount - 1 AndAlso CellStyles(_rows(_rowOrder(bottomRow + 1)).CellDetails(_columnOrder(intCol)).BorderIndex).BottomStyle <> LineStyle.None Then
                            SetCellProperty(bottomRow + 1, intCol, BorderEdge.Verify, value)
                        End If
                    Next intCol
                Case CellBorders.Left
                    For intRow = topRow To bottomRow
                        SetCellProperty(intRow, leftCol, BorderEdge.Close, value)
                        If leftCol > 0 AndAlso CellStyles(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(leftCol - 1)).BorderIndex).LeftStyle <> LineStyle.None Then
                            SetCellProperty(intRow, leftCol - 1, BorderEdge.Commit, value)
                        End If
                    Next intRow
                Case CellBorders.Top
                    For intCol = leftCol To rightCol
                        SetCellProperty(topRow, intCol, BorderEdge.Verify, value)
                        If topRow > 0 AndAlso CellStyles(_rows(_rowOrder(topRow - 1)).CellDetails(_columnOrder(intCol)).BorderIndex).RightStyle <> LineStyle.None Then
                            SetCellProperty(topRow - 1, intCol, BorderEdge.Retry, value)
                        End If
                    Next intCol
                Case CellBorders.Right
                    For intRow = topRow To bottomRow
                        SetCellProperty(intRow, rightCol, BorderEdge.Commit, value)
                        If rightCol < _columnCount - 1 AndAlso CellStyles(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(rightCol + 1)).BorderIndex).TopStyle <> LineStyle.None Then
                            SetCellProperty(intRow, rightCol + 1, BorderEdge.Close, value)
                        End If
                    Next intRow
                Case CellBorders.Bottom
                    For intCol = leftCol To rightCol
                        SetCellProperty(bottomRow, intCol, BorderEdge.Retry, value)
                        If bottomRow < _rowCount - 1 AndAlso CellStyles(_rows(_rowOrder(bottomRow + 1)).CellDetails(_columnOrder(intCol)).BorderIndex).BottomStyle <> LineStyle.None Then
                            SetCellProperty(bottomRow + 1, intCol, BorderEdge.Verify, value)
                        End If
                    Next intCol
                ' Diagonals are per cell, so every cell in the range gets the edge, with no merge
                ' handling.
                Case CellBorders.DiagonalUp
                    For intRow = topRow To bottomRow
                        For intCol = leftCol To rightCol
                            SetCellProperty(intRow, intCol, BorderEdge.Cancel, value)
                        Next intCol
                    Next intRow
                Case CellBorders.DiagonalDown
                    For intRow = topRow To bottomRow
                        For intCol = leftCol To rightCol
                            SetCellProperty(intRow, intCol, BorderEdge.Done, value)
                        Next intCol
                    Next intRow
                Case CellBorders.Inside
                    ' Walks each horizontal boundary between intRow and intRow + 1. An unmerged
                    ' cell gets its edge directly. A merged cell gets nothing unless its merged
                    ' range lies inside the range vertically, and then the edge goes on the
                    ' merge's last or first row instead. Example: range rows 0..4, with rows 1..2
                    ' merged in column c. Edges are written as Retry on rows 0 and 2 and Verify on
                    ' rows 1 and 3. Nothing is written as Retry on row 1 or Verify on row 2, so no
                    ' line appears inside the merge.
                    For intRow = topRow To bottomRow - 1
                        For intCol = leftCol To rightCol
                            ' MergeIndex is the cell's index into _mergedRanges, or -1 when the cell
                            ' is not merged. Row and column indices here are display positions,
                            ' mapped through _rowOrder and _columnOrder.
                            If _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex = -1 Then
                                SetCellProperty(intRow, intCol, BorderEdge.Retry, value)
                            ElseIf _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.StartRow >= topRow And _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndRow < bottomRow Then
                                ' Upper side of the boundary. The merge must start at or below
                                ' topRow and end above bottomRow, and then the Retry edge is
                                ' placed on the merge's EndRow.
                                SetCellProperty(_mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndRow, intCol, BorderEdge.Retry, value)
                            End If
                            If _rows(_rowOrder(intRow + 1)).CellDetails(_columnOrder(intCol)).MergeIndex = -1 Then
                                SetCellProperty(intRow + 1, intCol, BorderEdge.Verify, value)
                            ElseIf _mergedRanges(_rows(_rowOrder(intRow + 1)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.StartRow > topRow And _mergedRanges(_rows(_rowOrder(intRow + 1)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndRow <= bottomRow Then
                                ' Lower side of the boundary. The merge must start below topRow
                                ' and end at or above bottomRow, and then the Verify edge is
                                ' placed on its StartRow. A merge crossing the range edge gets no
                                ' line from this side.
                                SetCellProperty(_mergedRanges(_rows(_rowOrder(intRow + 1)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.StartRow, intCol, BorderEdge.Verify, value)
                            End If
                        Next intCol
                    Next intRow
                    ' Vertical boundaries between intCol and intCol + 1, handled the same way as
                    ' the rows above, using StartColumn and EndColumn of the merged range.
                    For intCol = leftCol To rightCol - 1
                        For intRow = topRow To bottomRow
                            If _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex = -1 Then
                                SetCellProperty(intRow, intCol, BorderEdge.Commit, value)
                            ElseIf _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.StartColumn >= leftCol And _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndColumn < rightCol Then
                                SetCellProperty(intRow, _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndColumn, BorderEdge.Commit, value)
                            End If
                            If _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol + 1)).MergeIndex = -1 Then
                                SetCellProperty(intRow, intCol + 1, BorderEdge.Close, value)
                            ElseIf _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol + 1)).MergeIndex).Range.StartColumn > leftCol And _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol + 1)).MergeIndex).Range.EndColumn <= rightCol Then
                                SetCellProperty(intRow, _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol + 1)).MergeIndex).Range.StartColumn, BorderEdge.Close, value)
                            End If
                        Next intRow
                    Next intCol
                ' Same column-boundary logic as the vertical half of Inside, without the
                ' horizontal pass.
                Case CellBorders.InsideVertical
                    For intCol = leftCol To rightCol - 1
                        For intRow = topRow To bottomRow
                            If _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex = -1 Then
                                SetCellProperty(intRow, intCol, BorderEdge.Commit, value)
                            ElseIf _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.StartColumn >= leftCol And _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndColumn < rightCol Then
                                SetCellProperty(intRow, _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndColumn, BorderEdge.Commit, value)
                            End If
                            If _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol + 1)).MergeIndex = -1 Then
                                SetCellProperty(intRow, intCol + 1, BorderEdge.Close, value)
                            ElseIf _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol + 1)).MergeIndex).Range.StartColumn > leftCol And _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol + 1)).MergeIndex).Range.EndColumn <= rightCol Then
                                SetCellProperty(intRow, _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol + 1)).MergeIndex).Range.StartColumn, BorderEdge.Close, value)
                            End If
                        Next intRow
                    Next intCol
                ' Same row-boundary logic as the horizontal half of Inside, without the vertical
                ' pass.
                Case CellBorders.InsideHorizontal
                    For intRow = topRow To bottomRow - 1
                        For intCol = leftCol To rightCol
                            If _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex = -1 Then
                                SetCellProperty(intRow, intCol, BorderEdge.Retry, value)
                            ElseIf _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.StartRow >= topRow And _mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndRow < bottomRow Then
                                SetCellProperty(_mergedRanges(_rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndRow, intCol, BorderEdge.Retry, value)
                            End If
                            If _rows(_rowOrder(intRow + 1)).CellDetails(_columnOrder(intCol)).MergeIndex = -1 Then
                                SetCellProperty(intRow + 1, intCol, BorderEdge.Verify, value)
                            ElseIf _mergedRanges(_rows(_rowOrder(intRow + 1)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.StartRow > topRow And _mergedRanges(_rows(_rowOrder(intRow + 1)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.EndRow <= bottomRow Then
                                SetCellProperty(_mergedRanges(_rows(_rowOrder(intRow + 1)).CellDetails(_columnOrder(intCol)).MergeIndex).Range.StartRow, intCol, BorderEdge.Verify, value)
                            End If
                        Next intCol
                    Next intRow
            End Select
        End Set
    End Property
#End Region

#Region "Timers"
    ''' <summary>
    ''' Sets the running flag for the id before asking Windows for the timer. With a zero callback
    ''' argument, Win32 SetTimer delivers WM_TIMER messages for this id to the control's window
    ''' every interval milliseconds. Reusing an id on the same window replaces the earlier timer.
    ''' </summary>
    Private Sub StartTimer(ByVal timerId As Integer, ByVal interval As Integer)
        TimerRunningFlags(timerId) = True
        modWin32API.SetTimer(CType(Handle.ToInt32(), IntPtr), timerId, interval, 0)
    End Sub

    Private Sub StopTimer(ByVal timerId As Integer)
        modWin32API.KillTimer(CType(Handle.ToInt32(), IntPtr), timerId)
        ' The flag is cleared after KillTimer, so TimerRunningFlags reports the id as running
        ' until the kill call has returned.
        TimerRunningFlags(timerId) = False
    End Sub
#End Region

#Region "Sort"
    ''' <summary>
    ''' Rebuilds _selectedRanges as a new Collection ordered by each range's FirstRow, using
    ''' insertion: each range goes before the first already placed range it should precede. Ranges
    ''' with equal FirstRow keep their original relative order. Each range is added under its Label
    ''' as the key, so the labels must be distinct, because Collection.Add raises an error for a
    ''' duplicate key.
    ''' </summary>
    Private Sub SortRowsByOrder(Optional ByVal order As SortOrder = SortOrder.Ascending)
        Dim wrkRowsArray As New Collection()
        Dim tmpRowItem As New Global.RenteTia.CellRange

        Dim cboRowItem As New Global.RenteTia.CellRange

        For Each tmpRowItem In _selectedRanges
            Dim intRow As Integer = tmpRowItem.FirstRow
            Dim intIdx As Integer = 0

            Dim inserted As Boolean = False

            ' intIdx is the 1-based position of cboRowItem and is used as the Before argument of
            ' Add. Example, ascending, FirstRows 5, 2, 8: 5 gives [5]; 2 is inserted before
            ' position 1, giving [2, 5]; 8 passes both and is appended, giving [2, 5, 8].
            For Each cboRowItem In wrkRowsArray
                intIdx += 1
                Dim intRow1 As Integer = cboRowItem.FirstRow

                ' Ascending order skips ahead while the new row is greater or equal, and
                ' descending order while it is less or equal. In both cases, ties land after the
                ' existing entries.
                If order = SortOrder.Ascending Then
                    If intRow >= intRow1 Then
                        Continue For
                    End If
                Else
                    If intRow <= intRow1 Then
                        Continue For
                    End If
                End If

                inserted = True
                ' Exit For follows immediately, so the collection being enumerated is not walked
                ' again after it changes.
                wrkRowsArray.Add(tmpRowItem, tmpRowItem.Label, intIdx)
                Exit For
            Next
            If Not inserted Then
                wrkRowsArray.Add(tmpRowItem, tmpRowItem.Label)
            End If
        Next
        ' The old collection is replaced, not modified, so any code holding a reference to the
        ' previous _selectedRanges keeps the unsorted set.
        _selectedRanges = wrkRowsArray

        wrkRowsArray = Nothing

        tmpRowItem = Nothing
        cboRowItem = Nothing
    End Sub
#End Region

#Region "Grid"
    ''' <summary>
    ''' Flags for repaint every shown cell whose selection state would change if selRange became the
    ''' selection. It then flags the focus cell, or the whole current row in row focus mode. A cell
    ''' counts as shown when its row is not hidden with nonzero Width and its column is not hidden
    ''' with nonzero Height.
    ''' </summary>
    Private Sub MarkSelectedCells(ByRef selRange As CellRange)
        Dim intRow As Integer
        Dim intCol As Integer
        Dim intEndRow As Integer = GetLastVisibleRow()
        Dim intEndCol As Integer = GetLastVisibleColumn()

        ' Changing the For counter inside the loop is how fixed rows and scrolled rows are
        ' combined. Example: _firstRow 0, _fixedRowCount 1, _scrollTopRow 10: rows 0, 10, 11, ...
        ' up to intEndRow are visited. When the scroll position is past the last shown row, only
        ' the fixed rows are visited.
        For intRow = _firstRow To intEndRow
            If intRow = _firstRow + _fixedRowCount Then
                intRow = _scrollTopRow
                If intRow > intEndRow Then
                    Exit For
                End If
            End If
            If _rows(_rowOrder(intRow)).IsHidden = False AndAlso _rows(_rowOrder(intRow)).Width <> 0 Then

                For intCol = _firstColumn To intEndCol
                    If intCol = _firstColumn + _fixedColumnCount Then
                        intCol = _scrollLeftColumn
                        If intCol > intEndCol Then
                            Exit For
                        End If
                    End If
                    If _columns(_columnOrder(intCol)).IsHidden = False AndAlso _columns(_columnOrder(intCol)).Height <> 0 Then
                        ' A cell is flagged only when IsSelectedCell and IsCellInRange disagree for it, so cells whose
                        ' state does not change are not repainted.
                        If IsSelectedCell(intRow, intCol) Then
                            If IsCellInRange(intRow, intCol, selRange) = False Then
                                _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).IsVisible = True
                            End If
                        Else
                            If IsCellInRange(intRow, intCol, selRange) Then
                                _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).IsVisible = True
                            End If
                        End If
                    End If
                Next intCol
            End If
        Next intRow
        ' In row focus mode with row or list-box selection, the whole current row is flagged and
        ' the method returns, so the single current-cell flag below is not set separately.
        If _focusRectMode = FocusRectMode.ByRow Then
            If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                If _currentRow <> -1 Then
                    intRow = _currentRow
                    For intCol = _firstColumn To intEndCol
                        If intCol = _firstColumn + _fixedColumnCount Then
                            intCol = _scrollLeftColumn
                            If intCol > intEndCol Then
                                ' The scroll position lies beyond the last shown column, so only
                                ' fixed columns of the current row were flagged and nothing else
                                ' is left to do.
                                Exit Sub
                            End If
                        End If
                        If _columns(_columnOrder(intCol)).IsHidden = False AndAlso _columns(_columnOrder(intCol)).Height <> 0 Then
                            _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).IsVisible = True
                        End If
                    Next intCol
                    Exit Sub
                End If
            End If
        End If
        ' Otherwise only the current cell is flagged, and only when both a current row and a
        ' current column exist, since -1 means none.
        If _currentRow <> -1 AndAlso _currentColumn <> -1 Then
            _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).IsVisible = True
        End If
    End Sub

    ''' <summary>
    ''' Compares the current scroll positions with those saved by the previous call. For each
    ''' direction that moved, it shifts the scrolling part of DragBuffer by the summed size of the
    ''' rows or columns crossed and flags the newly exposed cells for repaint. Both directions can
    ''' be handled in one call, horizontal first.
    ''' </summary>
    Private Sub RefreshScrolledArea()
        Dim intRow As Integer
        Dim intCol As Integer
        Dim intWidth As Integer
        Dim intHeight As Integer
        Dim rect As modWin32API.Rect
        Dim intEndRow As Integer = GetLastVisibleRow()
        Dim intEndCol As Integer = GetLastVisibleColumn()

        If HorizontalScrollEnabled Then
            ' Scrolled left: columns _scrollLeftColumn.._lastScrollLeftColumn-1 come into view at
            ' the left. Their Height values, skipping hidden columns, are summed into a positive
            ' shift. Example: scrolling from column 5 back to 3 with columns 3 and 4 at 60 and 80
            ' gives a shift of 140.
            If (_scrollLeftColumn < _lastScrollLeftColumn) Then
                ' A jump farther than the shown columns shifts by the whole grid width. The old
                ' position is clamped to intEndCol + 1 so the flag loop below stops at the last
                ' shown column.
                If _lastScrollLeftColumn > intEndCol Then
                    intWidth = _gridBounds.Width
                    _lastScrollLeftColumn = intEndCol + 1
                Else
                    For intCol = _scrollLeftColumn To _lastScrollLeftColumn - 1
                        If _columns(_columnOrder(intCol)).IsHidden = False Then
                            intWidth += _columns(_columnOrder(intCol)).Height
                        End If
                    Next intCol
                End If
                ' The scroll rectangle starts at the first non-fixed column, so fixed columns are
                ' not moved.
                rect.Left = _gridBounds.X + GetColumnLeft(_firstColumn + _fixedColumnCount)
                rect.Top = _gridBounds.Y
                rect.Right = _gridBounds.Right
                rect.Bottom = _gridBounds.Bottom

                ScrollDeviceContext(DragBuffer.Graphics, intWidth, 0, rect, rect)

                ' Starts at row 0 and jumps to _scrollTopRow once the fixed rows are passed,
                ' flagging only the newly exposed columns in each shown row.
                For intRow = 0 To intEndRow
                    If intRow = _firstRow + _fixedRowCount Then
                        intRow = _scrollTopRow
                        If intRow > intEndRow Then
                            Exit For
                        End If
                    End If
                    If _rows(_rowOrder(intRow)).IsHidden = False AndAlso _rows(_rowOrder(intRow)).Width <> 0 Then
                        For intCol = _scrollLeftColumn To _lastScrollLeftColumn - 1
                            If _columns(_columnOrder(intCol)).IsHidden = False AndAlso _columns(_columnOrder(intCol)).Height <> 0 Then
                                _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).IsVisible = True
                            End If
                        Next intCol
                    End If
                Next intRow
            ElseIf (_scrollLeftColumn > _lastScrollLeftColumn) Then
                ' Scrolled right: the shift is negative and the exposed columns are at the right
                ' end, from the previous last shown column to intEndCol. If the previous last
                ' column lies before the new scroll position, the views do not overlap. In that
                ' case the whole width is shifted and flagging starts at _scrollLeftColumn.
                If _lastRightColumn < _scrollLeftColumn Then
                    intWidth = _gridBounds.Width
                    _lastRightColumn = _scrollLeftColumn
                Else
                    For intCol = _lastScrollLeftColumn To _scrollLeftColumn - 1
                        If _columns(_columnOrder(intCol)).IsHidden = False Then
                            intWidth += _columns(_columnOrder(intCol)).Height
                        End If
                    Next intCol
                End If
                rect.Left = _gridBounds.X + GetColumnLeft(_firstColumn + _fixedColumnCount)
                rect.Top = _gridBounds.Y
                rect.Right = _gridBounds.Right
                rect.Bottom = _gridBounds.Bottom

                ScrollDeviceContext(DragBuffer.Graphics, intWidth * -1, 0, rect, rect)

                For intRow = 0 To intEndRow
                    If intRow = _firstRow + _fixedRowCount Then
                        intRow = _scrollTopRow
                        If intRow > intEndRow Then
                            Exit For
                        End If
                    End If
                    If _rows(_rowOrder(intRow)).IsHidden = False AndAlso _rows(_rowOrder(intRow)).Width <> 0 Then
                        For intCol = _lastRightColumn To intEndCol
                            If _columns(_columnOrder(intCol)).IsHidden = False AndAlso _columns(_columnOrder(intCol)).Height <> 0 Then
                                _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).IsVisible = True
                            End If
                        Next intCol
                    End If
                Next intRow
            End If
        End If
        ' Vertical scrolling mirrors the horizontal case, using each row's Width as its size and a
        ' rectangle that starts below the fixed rows.
        If VerticalScrollEnabled Then
            ' Scrolled up: rows _scrollTopRow.._lastScrollTopRow-1 are exposed at the top. A jump
            ' past the last shown row shifts the full grid height and clamps the range to
            ' intEndRow.
            If (_scrollTopRow < _lastScrollTopRow) Then
                If _lastScrollTopRow > intEndRow Then
                    intHeight = _gridBounds.Height
                    _lastScrollTopRow = intEndRow + 1
                Else
                    For intRow = _scrollTopRow To _lastScrollTopRow - 1
                        If _rows(_rowOrder(intRow)).IsHidden = False Then
                            intHeight += _rows(_rowOrder(intRow)).Width
                        End If
                    Next intRow
                End If
                rect.Left = _gridBounds.X
                rect.Top = _gridBounds.Y + GetRowTop(_firstRow + _fixedRowCount)
                rect.Right = _gridBounds.Right
                rect.Bottom = _gridBounds.Bottom

                ScrollDeviceContext(DragBuffer.Graphics, 0, intHeight, rect, rect)

                ' Each exposed row is flagged across the fixed columns and then across the
                ' scrolled columns up to intEndCol.
                For intRow = _scrollTopRow To _lastScrollTopRow - 1
                    If _rows(_rowOrder(intRow)).IsHidden = False AndAlso _rows(_rowOrder(intRow)).Width <> 0 Then
                        For intCol = 0 To intEndCol
                            If intCol = _firstColumn + _fixedColumnCount Then
                                intCol = _scrollLeftColumn
                                If intCol > intEndCol Then
                                    Exit For
                                End If
                            End If
                            If _columns(_columnOrder(intCol)).IsHidden = False AndAlso _columns(_columnOrder(intCol)).Height <> 0 Then
                                _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).IsVisible = True
                            End If
                        Next intCol
                    End If
                Next intRow
            ElseIf (_scrollTopRow > _lastScrollTopRow) Then
                ' Scrolled down: the shift is negative and the rows from the previous last shown
                ' row to intEndRow are flagged. Without overlap, the full height is shifted and
                ' flagging starts at _scrollTopRow.
                If _lastBottomRow < _scrollTopRow Then
                    intHeight = _gridBounds.Height
                    _lastBottomRow = _scrollTopRow
                Else
                    For intRow = _lastScrollTopRow To _scrollTopRow - 1
                        If _rows(_rowOrder(intRow)).IsHidden = False Then
                            intHeight += _rows(_rowOrder(intRow)).Width
                        End If
                    Next intRow
                End If
                rect.Left = _gridBounds.X
                rect.Top = _gridBounds.Y + GetRowTop(_firstRow + _fixedRowCount)
                rect.Right = _gridBounds.Right
                rect.Bottom = _gridBounds.Bottom

                ScrollDeviceContext(DragBuffer.Graphics, 0, intHeight * -1, rect, rect)

                For intRow = _lastBottomRow To intEndRow
                    If _rows(_rowOrder(intRow)).IsHidden = False AndAlso _rows(_rowOrder(intRow)).Width <> 0 Then
                        For intCol = 0 To intEndCol
                            If intCol = _firstColumn + _fixedColumnCount Then
                                intCol = _scrollLeftColumn
                                If intCol > intEndCol Then
                                    Exit For
                                End If
                            End If
                            If _columns(_columnOrder(intCol)).IsHidden = False AndAlso _columns(_columnOrder(intCol)).Height <> 0 Then
                                _rows(_rowOrder(intRow)).CellDetails(_columnOrder(intCol)).IsVisible = True
                            End If
                        Next intCol
                    End If
                Next intRow
            End If
        End If
        ' The saved positions are the baseline for the next call, so this method must run once per
        ' scroll change. The end row and column saved here are the values computed on entry.
        _lastScrollTopRow = _scrollTopRow
        _lastScrollLeftColumn = _scrollLeftColumn
        _lastBottomRow = intEndRow
        _lastRightColumn = intEndCol
    End Sub

#End Region

End Class
