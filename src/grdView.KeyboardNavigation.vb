' Keyboard navigation for the grid: the arrow keys and Page Up/Page Down move the current cell,
' and with Shift and multi-select the arrow keys grow or shrink the one selected range instead.
' MoveUp, MoveDown and MoveLeftOrRight call LoadActiveRange to fill _activeRange, find a target
' that steps past merged blocks and hidden rows or columns, and pass it to ApplyMove. ApplyMove
' commits any edit and raises the cancellable Before events. It then updates _currentRow,
' _currentColumn and _selectedRanges, scrolls or redraws, and raises the After events. PageUp and
' PageDown run the same sequence inline, taking their target from the vertical scroll bar through
' _scrollRowMap. Each key handler first clears _clickPending and _charHandled and returns True,
' including when nothing moves.
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Partial Public Class grdView
	Inherits System.Windows.Forms.Control

	''' <summary>
	''' Moves the current cell one visible row up, or with Shift moves one edge of the selection.
	''' moveEnd stays False unless an extension shrinks the selection from below, so a plain move
	''' always takes the merge-aware branch.
	''' </summary>
	Private Function MoveUp(ByVal keyCode As Keys) As Boolean
		Dim moveEnd As Boolean
		_clickPending = False
		_charHandled = False
		' The row or column count equals the first index, so the grid has no rows or columns to
		' move through.
		If _rowCount = _firstRow OrElse _columnCount = _firstColumn Then
			Return True
		End If
		Dim rowIndex, targetRow, fromRow As Integer
		Dim newCol, newRow, oldCol As Integer
		Dim selection As CellRange
		Dim edgeRange As CellRange
		' Shift is read from the live keyboard state, not from keyCode.
		Dim shiftPressed As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
		' A ByColumn selection already spans every row, so Up never extends it.
		Dim extend As Boolean = _multiSelect AndAlso shiftPressed AndAlso _selectionMode <> RenteTia.SelectionMode.ByColumn
		' With no vertical scroll bar, a plain Up on or above the first row stops here. A Shift
		' press goes on, because the selection edge may still move.
		If _scrollBars = RenteTia.ScrollBars.None OrElse _scrollBars = RenteTia.ScrollBars.Horizontal Then
			If Not shiftPressed AndAlso _currentRow <= _firstRow Then
				Return True
			End If
		End If
		oldCol = _currentColumn
		newRow = _currentRow
		newCol = _currentColumn
		LoadActiveRange()
		' edgeRange is the current row across the selected columns. If the selection reaches below
		' it, Up shrinks the bottom edge (moveEnd); otherwise it grows the top edge. Example: rows
		' 3 to 7 selected with current row 3 gives fromRow 7, and the result is rows 3 to 6.
		If extend Then
			edgeRange.StartRow = _currentRow
			edgeRange.EndRow = _currentRow
			edgeRange.StartColumn = _activeRange.StartColumn
			edgeRange.EndColumn = _activeRange.EndColumn
			If _selectionMode = RenteTia.SelectionMode.Free Then
				ExpandRangeToMerged(edgeRange)
			End If
			If _activeRange.EndRow > edgeRange.EndRow Then
				fromRow = _activeRange.EndRow
				moveEnd = True
			Else
				fromRow = _activeRange.StartRow
				moveEnd = False
			End If
		Else
			fromRow = _currentRow
		End If
		' The edge is already at the first row, so the view is sent to the scroll minimum and
		' nothing moves.
		If fromRow <= _firstRow Then
			If VerticalScrollEnabled Then
				_verticalScrollBar.Value = _verticalScrollBar.Mininum
			End If
			Return True
		End If
		' The bottom edge row is widened to its merged block so that the step leaves the whole
		' block, landing one row above the block's start.
		If moveEnd Then
			edgeRange.StartRow = _activeRange.EndRow
			edgeRange.EndRow = _activeRange.EndRow
			edgeRange.StartColumn = _activeRange.StartColumn
			edgeRange.EndColumn = _activeRange.EndColumn
			If _selectionMode = RenteTia.SelectionMode.Free Then
				ExpandRangeToMerged(edgeRange)
			End If
			targetRow = edgeRange.StartRow - 1
		Else
			targetRow = fromRow - 1
			' MergeIndex above -1 means the cell belongs to a merged range and indexes
			' _mergedRanges. The step then jumps to the row above the whole merge. A merge
			' starting at the first row has nothing above it, so the view goes to the top and
			' the move ends.
			If _rows(_rowOrder(fromRow)).CellDetails(_columnOrder(oldCol)).MergeIndex > -1 Then
				If _mergedRanges(_rows(_rowOrder(fromRow)).CellDetails(_columnOrder(oldCol)).MergeIndex).range.StartRow > _firstRow Then
					targetRow = _mergedRanges(_rows(_rowOrder(fromRow)).CellDetails(_columnOrder(oldCol)).MergeIndex).range.StartRow - 1
				Else
					If VerticalScrollEnabled Then
						_verticalScrollBar.Value = _verticalScrollBar.Mininum
					End If
					Return True
				End If
			End If
		End If
		' Without vertical scrolling, a target above the top scrolled row but below the fixed
		' rows is pulled back by one row. When that lands on the current row, the
		' unchanged-position check in ApplyMove ends the move.
		If Not VerticalScrollEnabled AndAlso targetRow < _scrollTopRow AndAlso targetRow >= _firstRow + _fixedRowCount Then
			targetRow = targetRow + 1
		End If
		' For a hidden target, the loop walks up to the nearest shown row. If every row up to
		' _firstRow is hidden, the loop exits with rowIndex at _firstRow - 1.
		If _rows(_rowOrder(targetRow)).IsHidden Then
			For rowIndex = targetRow To _firstRow Step -1
				If Not _rows(_rowOrder(rowIndex)).IsHidden Then
					Exit For
				End If
			Next
			If rowIndex < _firstRow Then
				If VerticalScrollEnabled Then
					_verticalScrollBar.Value = _verticalScrollBar.Mininum
				End If
				Return True
			End If
			newRow = rowIndex
		Else
			newRow = targetRow
		End If
		' Shrinking moves EndRow to newRow and growing moves StartRow, while the columns stay
		' those of the active range.
		If extend Then
			If moveEnd Then
				selection.StartRow = _activeRange.StartRow
				selection.EndRow = newRow
			Else
				selection.StartRow = newRow
				selection.EndRow = _activeRange.EndRow
			End If
			selection.StartColumn = _activeRange.StartColumn
			selection.EndColumn = _activeRange.EndColumn
			' A Shift extension never moves the current cell. newRow and newCol only steer the
			' final EnsureVisible, and the column comes from the left scrolled column.
			newCol = _scrollLeftColumn
		End If
		Return ApplyMove(keyCode, extend, selection, newRow, newCol)
	End Function

	''' <summary>
	''' Mirror of MoveUp going downward. The bound is _rowCount - 1, or GetLastVisibleRow when there
	''' is no vertical scrolling, and the scroll bar goes to Maxinum at the bottom.
	''' </summary>
	Private Function MoveDown(ByVal keyCode As Keys) As Boolean
		Dim moveEnd As Boolean
		_clickPending = False
		_charHandled = False
		If _rowCount = _firstRow OrElse _columnCount = _firstColumn Then
			Return True
		End If
		Dim rowIndex, targetRow, fromRow As Integer
		Dim newCol, newRow, oldCol As Integer
		Dim selection As CellRange
		Dim edgeRange As CellRange
		Dim shiftPressed As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
		Dim extend As Boolean = _multiSelect AndAlso shiftPressed AndAlso _selectionMode <> RenteTia.SelectionMode.ByColumn
		If _scrollBars = RenteTia.ScrollBars.None OrElse _scrollBars = RenteTia.ScrollBars.Horizontal Then
			' Without a vertical scroll bar, a plain Down stops on the last row in view.
			If Not shiftPressed AndAlso _currentRow >= GetLastVisibleRow() Then
				Return True
			End If
		End If
		oldCol = _currentColumn
		newRow = _currentRow
		newCol = _currentColumn
		LoadActiveRange()
		If extend Then
			edgeRange.StartRow = _currentRow
			edgeRange.EndRow = _currentRow
			edgeRange.StartColumn = _activeRange.StartColumn
			edgeRange.EndColumn = _activeRange.EndColumn
			If _selectionMode = RenteTia.SelectionMode.Free Then
				ExpandRangeToMerged(edgeRange)
			End If
			' If the selection begins above the current row block, Down shrinks the top edge;
			' otherwise it grows the bottom edge. Example: rows 3 to 7 with current row 7 gives
			' fromRow 3, and the result is rows 4 to 7.
			If _activeRange.StartRow < edgeRange.StartRow Then
				fromRow = _activeRange.StartRow
				moveEnd = True
			Else
				fromRow = _activeRange.EndRow
				moveEnd = False
			End If
		Else
			fromRow = _currentRow
		End If
		If fromRow >= _rowCount - 1 Then
			If VerticalScrollEnabled Then
				_verticalScrollBar.Value = _verticalScrollBar.Maxinum
			End If
			Return True
		End If
		If moveEnd Then
			edgeRange.StartRow = _activeRange.StartRow
			edgeRange.EndRow = _activeRange.StartRow
			edgeRange.StartColumn = _activeRange.StartColumn
			edgeRange.EndColumn = _activeRange.EndColumn
			If _selectionMode = RenteTia.SelectionMode.Free Then
				ExpandRangeToMerged(edgeRange)
			End If
			targetRow = edgeRange.EndRow + 1
		Else
			targetRow = fromRow + 1
			' In a merged block the step jumps to the row below the block's EndRow. A block that
			' ends on the last row has nothing below it, so the view goes to the bottom.
			If _rows(_rowOrder(fromRow)).CellDetails(_columnOrder(oldCol)).MergeIndex > -1 Then
				If _mergedRanges(_rows(_rowOrder(fromRow)).CellDetails(_columnOrder(oldCol)).MergeIndex).range.EndRow < _rowCount - 1 Then
					targetRow = _mergedRanges(_rows(_rowOrder(fromRow)).CellDetails(_columnOrder(oldCol)).MergeIndex).range.EndRow + 1
				Else
					If VerticalScrollEnabled Then
						_verticalScrollBar.Value = _verticalScrollBar.Maxinum
					End If
					Return True
				End If
			End If
		End If
		' Without vertical scrolling, a target past the last row in view is pulled back by one. If
		' that is the current row, ApplyMove sees no change and ends the move.
		If Not VerticalScrollEnabled AndAlso targetRow > GetLastVisibleRow() Then
			targetRow = targetRow - 1
		End If
		If _rows(_rowOrder(targetRow)).IsHidden Then
			' The search runs down to the last row. If every row is hidden, the loop exits with
			' rowIndex equal to _rowCount.
			For rowIndex = targetRow To _rowCount - 1
				If Not _rows(_rowOrder(rowIndex)).IsHidden Then
					Exit For
				End If
			Next
			If rowIndex >= _rowCount Then
				If VerticalScrollEnabled Then
					_verticalScrollBar.Value = _verticalScrollBar.Maxinum
				End If
				Return True
			End If
			newRow = rowIndex
		Else
			newRow = targetRow
		End If
		' In a Shift extension the current cell stays put, and the left scrolled column only
		' steers the final EnsureVisible.
		If extend Then
			If moveEnd Then
				selection.StartRow = newRow
				selection.EndRow = _activeRange.EndRow
			Else
				selection.StartRow = _activeRange.StartRow
				selection.EndRow = newRow
			End If
			selection.StartColumn = _activeRange.StartColumn
			selection.EndColumn = _activeRange.EndColumn
			newCol = _scrollLeftColumn
		End If
		Return ApplyMove(keyCode, extend, selection, newRow, newCol)
	End Function

	''' <summary>
	''' Moves the current cell one visible column left or right (keyCode Left or Right), past
	''' merged blocks and hidden columns, as MoveUp and MoveDown do for rows; at the first or
	''' last column it stays. With Shift and multi-select, it moves one edge of the selection
	''' instead. Always returns True.
	''' </summary>
	Private Function MoveLeftOrRight(ByVal keyCode As Keys) As Boolean
		_clickPending = False
		_charHandled = False
		If _rowCount = _firstRow OrElse _columnCount = _firstColumn Then
			Return True
		End If
		' Masking with Keys.KeyCode drops the modifier bits, so Shift+Left still counts as Left.
		Dim stepSize As Integer = If((keyCode And Keys.KeyCode) = Keys.Left, -1, 1)
		' ByRow and ListBox selections already span every column, so Left and Right never extend
		' them.
		Dim extend As Boolean = _multiSelect AndAlso (Control.ModifierKeys And Keys.Shift) = Keys.Shift AndAlso _selectionMode <> RenteTia.SelectionMode.ByRow AndAlso _selectionMode <> RenteTia.SelectionMode.ListBox
		Dim moveEnd As Boolean
		Dim newCol As Integer
		Dim edgeRange As CellRange
		Dim selection As CellRange
		LoadActiveRange()
		' The step starts from the current cell's merged block. With Shift, the selection's edge
		' beyond that block on the side the step leaves moves back (moveEnd), or else the edge on
		' the side it goes to moves on. Example: with columns 2 to 5 selected, Left moves the
		' right edge to 4 when the current column is 2, and the left edge to 1 when it is 5.
		edgeRange.StartRow = _currentRow
		edgeRange.EndRow = _currentRow
		edgeRange.StartColumn = _currentColumn
		edgeRange.EndColumn = _currentColumn
		If extend Then
			edgeRange.StartRow = _activeRange.StartRow
			edgeRange.EndRow = _activeRange.EndRow
		End If
		' Unlike the vertical moves, this merge expansion runs in every selection mode, not only
		' Free.
		ExpandRangeToMerged(edgeRange)
		If extend Then
			moveEnd = If(stepSize < 0, _activeRange.EndColumn > edgeRange.EndColumn, _activeRange.StartColumn < edgeRange.StartColumn)
			edgeRange.StartColumn = If(moveEnd = (stepSize < 0), _activeRange.EndColumn, _activeRange.StartColumn)
			edgeRange.EndColumn = edgeRange.StartColumn
			ExpandRangeToMerged(edgeRange)
		End If
		' The first candidate is the column just past the edge block on the side of the step.
		newCol = If(stepSize < 0, edgeRange.StartColumn, edgeRange.EndColumn) + stepSize
		' Hidden columns are skipped. The loop stops once newCol leaves the column range, and the
		' check below catches that case.
		Do While newCol >= _firstColumn AndAlso newCol < _columnCount AndAlso _columns(_columnOrder(newCol)).IsHidden
			newCol += stepSize
		Loop
		' Past the first or last visible column, or without horizontal scrolling past the last
		' column in view, nothing moves.
		If newCol < _firstColumn OrElse newCol >= _columnCount OrElse Not HorizontalScrollEnabled AndAlso newCol > GetLastVisibleColumn() Then
			Return True
		End If
		If extend Then
			selection = _activeRange
			' The edge that moved back or on gets newCol, and the rows of the selection are kept.
			If moveEnd = (stepSize < 0) Then selection.EndColumn = newCol Else selection.StartColumn = newCol
		End If
		' Only the column changes, so the current row is passed through unchanged.
		Return ApplyMove(keyCode, extend, selection, _currentRow, newCol)
	End Function

	''' <summary>
	''' Sets _activeRange to the one selected range. With zero or several ranges, it is rebuilt
	''' from the current cell and the selection mode.
	''' </summary>
	Private Sub LoadActiveRange()
		' The Microsoft.VisualBasic Collection is 1-based, so item 1 is the only range.
		If _selectedRanges.Count = 1 Then
			' A single stored range is copied as it is, whatever the selection mode.
			_activeRange.StartRow = CInt(_selectedRanges(1).FirstRow)
			_activeRange.EndRow = CInt(_selectedRanges(1).LastRow)
			_activeRange.StartColumn = CInt(_selectedRanges(1).FirstCol)
			_activeRange.EndColumn = CInt(_selectedRanges(1).LastCol)
		ElseIf _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
			_activeRange.StartRow = _currentRow
			_activeRange.EndRow = _currentRow
			_activeRange.StartColumn = _firstColumn
			_activeRange.EndColumn = _columnCount - 1
		ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
			_activeRange.StartRow = _firstRow
			_activeRange.EndRow = _rowCount - 1
			_activeRange.StartColumn = _currentColumn
			_activeRange.EndColumn = _currentColumn
		Else
			_activeRange.StartRow = _currentRow
			_activeRange.EndRow = _currentRow
			_activeRange.StartColumn = _currentColumn
			_activeRange.EndColumn = _currentColumn
		End If
	End Sub

	''' <summary>
	''' Ends the one-step moves of MoveUp, MoveDown and MoveLeftOrRight once they have found the
	''' target. With extend (Shift), selection becomes the one selected range and the current
	''' cell stays; otherwise the current cell moves to newRow, newCol. Always returns True.
	''' </summary>
	Private Function ApplyMove(ByVal keyCode As Keys, ByVal extend As Boolean, ByVal selection As CellRange, ByVal newRow As Integer, ByVal newCol As Integer) As Boolean
		Dim selectionChanged, needRedraw As Boolean
		Dim selectionItem, existingItem As RenteTia.CellRange
		Dim rowColArgs As BeforeRowColChangeEventArgs
		Dim selectionArgs As BeforeSelectionChangeEventArgs
		Dim oldRow As Integer = _currentRow
		Dim oldCol As Integer = _currentColumn
		' A pending edit is committed first. If the commit fails, the move is abandoned and the
		' current cell and selection stay as they were.
		If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
			Return True
		End If
		If extend Then
			If _selectionMode = RenteTia.SelectionMode.Free Then
				ExpandRangeToMerged(selection)
			End If
			' The new range is compared with each stored range, and any difference counts as a
			' change. With no stored ranges, selectionChanged stays False and the extension does
			' nothing.
			For Each existingItem In _selectedRanges
				If selection.StartRow <> existingItem.FirstRow OrElse selection.StartColumn <> existingItem.FirstCol OrElse selection.EndRow <> existingItem.LastRow OrElse selection.EndColumn <> existingItem.LastCol Then
					selectionChanged = True
					Exit For
				End If
			Next
			If Not selectionChanged Then
				Return True
			End If
			selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn)
			RaiseEvent BeforeSelectionChange(Me, selectionArgs)
			If selectionArgs.Cancel Then
				Return True
			End If
			MarkSelectedCells(selection)
		Else
			' The target is the current cell, for example after a pull-back at the view edge. The
			' cell is only scrolled into view.
			If newRow = oldRow AndAlso newCol = oldCol Then
				EnsureVisible(oldRow, oldCol)
				Return True
			End If
			' The selection for a plain move is whatever CellSelection gives for the new cell.
			selection = CellSelection(newRow, newCol)
			rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, newRow, newCol)
			RaiseEvent BeforeRowColChange(Me, rowColArgs)
			If rowColArgs.Cancel Then
				EnsureVisible(oldRow, oldCol)
				Return True
			End If
			' AndAlso binds tighter than OrElse. The selection counts as changed on every move in
			' Free mode, only on a column change in ByColumn, and only on a row change in ByRow or
			' ListBox. Otherwise only the current cell moves inside the same selection.
			If _selectionMode = RenteTia.SelectionMode.Free OrElse (_selectionMode = RenteTia.SelectionMode.ByColumn AndAlso newCol <> oldCol OrElse (_selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox) AndAlso newRow <> oldRow) Then
				selectionChanged = True
				selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn)
				RaiseEvent BeforeSelectionChange(Me, selectionArgs)
				If selectionArgs.Cancel Then
					EnsureVisible(oldRow, oldCol)
					Return True
				End If
			End If
			MarkSelectedCells(selection)
			' The cell is marked visible only when both indexes are real.
			If newRow <> _emptyIndex AndAlso newCol <> _emptyIndex Then
				_rows(_rowOrder(newRow)).CellDetails(_columnOrder(newCol)).IsVisible = True
			End If
			' CellLeave and CellEnter fire on every move, but LeaveCell and EnterCell run only
			' when the row changes. The current position is updated between the two, so EnterCell
			' and CellEnter see the new cell.
			RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
			If oldRow <> newRow Then
				LeaveCell(oldRow, oldCol, False)
			End If
			_currentRow = newRow
			_currentColumn = newCol
			If oldRow <> newRow Then
				EnterCell(newRow, newCol)
			End If
			RaiseEvent CellEnter(Me, New CellEventArgs(newRow, newCol))
		End If
		' _selectedRanges ends with exactly one item, keyed by its start row as text.
		selectionItem = New RenteTia.CellRange()
		selectionItem.Label = CStr(selection.StartRow)
		selectionItem.FirstRow = selection.StartRow
		selectionItem.LastRow = selection.EndRow
		selectionItem.FirstCol = selection.StartColumn
		selectionItem.LastCol = selection.EndColumn
		_selectedRanges.Clear()
		_selectedRanges.Add(selectionItem, selectionItem.Label)
		needRedraw = True
		' Up scrolls only when newRow lies above the row shown at the current scroll value and
		' not above the row at the minimum. Down scrolls by one step when the new row is not in
		' view and the bar is below its maximum. Either scroll takes the place of RedrawGrid;
		' Left and Right leave the column to the final EnsureVisible.
		If (keyCode And Keys.KeyCode) = Keys.Up Then
			If VerticalScrollEnabled AndAlso newRow < _scrollRowMap(_verticalScrollBar.Value) AndAlso newRow >= _scrollRowMap(_verticalScrollBar.Mininum) Then
				ScrollRowToOffset(newRow)
				needRedraw = False
			End If
		ElseIf (keyCode And Keys.KeyCode) = Keys.Down Then
			If VerticalScrollEnabled AndAlso Not IsRowInView(newRow) AndAlso _verticalScrollBar.Value < _verticalScrollBar.Maxinum Then
				_verticalScrollBar.Value = _verticalScrollBar.Value + 1
				needRedraw = False
			End If
		End If
		' A scroll has already replaced the redraw. Otherwise the grid is redrawn only while
		' _autoRedraw is on.
		If needRedraw AndAlso _autoRedraw Then
			RedrawGrid(False)
		End If
		' The After events come after the grid is redrawn. AfterRowColChange is raised only when
		' the current cell moved.
		If Not extend Then
			RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, newRow, newCol))
		End If
		If selectionChanged Then
			RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn))
		End If
		' In Free mode with no focus rectangle, each plain move opens the new cell for editing
		' with its existing value.
		If Not extend AndAlso _selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None Then
			StartEdit(EditStartMode.ExistingValue, ChrW(0), Nothing)
		End If
		' EnsureVisible runs last, so the target is in view whichever scroll path was taken.
		EnsureVisible(newRow, newCol)
		Return True
	End Function

	''' <summary>
	''' Moves the current cell up one scroll page in the same column, regardless of Shift. It works
	''' only when vertical scrolling is enabled.
	''' </summary>
	Private Function PageUp(ByVal keyCode As Keys) As Boolean
		_clickPending = False
		_charHandled = False
		If _rowCount = _firstRow OrElse _columnCount = _firstColumn Then
			Return True
		End If
		If Not VerticalScrollEnabled Then
			Return True
		End If
		If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
			Return True
		End If
		Dim selectionItem As RenteTia.CellRange
		Dim newCol, newRow, oldCol As Integer
		Dim oldRow As Integer = _currentRow
		oldCol = _currentColumn
		newRow = _currentRow
		newCol = _currentColumn
		Dim selectionChanged As Boolean
		Dim selection As CellRange
		Dim rowColArgs As BeforeRowColChangeEventArgs = New BeforeRowColChangeEventArgs()
		Dim selectionArgs As BeforeSelectionChangeEventArgs = New BeforeSelectionChangeEventArgs()
		' The target is the row mapped to Value minus LargeChange, clamped at the minimum.
		' Example: Value 30 and LargeChange 10 give _scrollRowMap(20), while Value 8 gives
		' _scrollRowMap(Mininum).
		If _verticalScrollBar.Value - _verticalScrollBar.LargeChange > _verticalScrollBar.Mininum Then
			newRow = _scrollRowMap(_verticalScrollBar.Value - _verticalScrollBar.LargeChange)
		Else
			newRow = _scrollRowMap(_verticalScrollBar.Mininum)
		End If
		' Even when the cell does not move, the view still scrolls to the target row.
		If newRow = oldRow AndAlso newCol = oldCol Then
			ScrollRowToOffset(newRow)
			Return True
		End If
		selection = CellSelection(newRow, newCol)
		rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, newRow, newCol)
		RaiseEvent BeforeRowColChange(Me, rowColArgs)
		' A cancelled change still scrolls the page. Only the current cell and selection stay.
		If rowColArgs.Cancel Then
			ScrollRowToOffset(newRow)
			Return True
		End If
		' The same selection-change rule as in ApplyMove.
		If _selectionMode = RenteTia.SelectionMode.Free OrElse (_selectionMode = RenteTia.SelectionMode.ByColumn AndAlso newCol <> oldCol OrElse (_selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox) AndAlso newRow <> oldRow) Then
			selectionChanged = True
			selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn)
			RaiseEvent BeforeSelectionChange(Me, selectionArgs)
			If selectionArgs.Cancel Then
				ScrollRowToOffset(newRow)
				Return True
			End If
		End If
		MarkSelectedCells(selection)
		If newRow <> _emptyIndex AndAlso newCol <> _emptyIndex Then
			_rows(_rowOrder(newRow)).CellDetails(_columnOrder(newCol)).IsVisible = True
		End If
		RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
		If oldRow <> newRow Then
			LeaveCell(oldRow, oldCol, False)
		End If
		_currentRow = newRow
		_currentColumn = newCol
		If oldRow <> newRow Then
			EnterCell(newRow, newCol)
		End If
		RaiseEvent CellEnter(Me, New CellEventArgs(newRow, newCol))
		selectionItem = New RenteTia.CellRange()
		selectionItem.Label = CStr(selection.StartRow)
		selectionItem.FirstRow = selection.StartRow
		selectionItem.LastRow = selection.EndRow
		selectionItem.FirstCol = selection.StartColumn
		selectionItem.LastCol = selection.EndColumn
		_selectedRanges.Clear()
		_selectedRanges.Add(selectionItem, selectionItem.Label)
		' The scroll and the redraw both run unconditionally here, so _autoRedraw is not
		' consulted.
		ScrollRowToOffset(newRow)
		RedrawGrid(False)
		RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, newRow, newCol))
		If selectionChanged Then
			RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn))
		End If
		' As in ApplyMove, Free mode without a focus rectangle starts an edit on the new cell.
		If _selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None Then
			StartEdit(EditStartMode.ExistingValue, ChrW(0), Nothing)
		End If
		Return True
	End Function

	''' <summary>
	''' Mirror of PageUp going downward. The page is turned by setting _scrollTopRow, and the new
	''' current row is the last visible row after that.
	''' </summary>
	Private Function PageDown(ByVal keyCode As Keys) As Boolean
		_clickPending = False
		_charHandled = False
		If _rowCount = _firstRow OrElse _columnCount = _firstColumn Then
			Return True
		End If
		If Not VerticalScrollEnabled Then
			Return True
		End If
		If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
			Return True
		End If
		Dim selectionItem As RenteTia.CellRange
		Dim newCol, newRow, oldCol As Integer
		Dim oldRow As Integer = _currentRow
		oldCol = _currentColumn
		newRow = _currentRow
		newCol = _currentColumn
		Dim selectionChanged As Boolean
		Dim selection As CellRange
		Dim rowColArgs As BeforeRowColChangeEventArgs = New BeforeRowColChangeEventArgs()
		Dim selectionArgs As BeforeSelectionChangeEventArgs = New BeforeSelectionChangeEventArgs()
		' _scrollTopRow becomes the row mapped to Value plus LargeChange, clamped at Maxinum.
		' Example: Value 5 and LargeChange 10 with Maxinum 40 give _scrollRowMap(15).
		If _verticalScrollBar.Value + _verticalScrollBar.LargeChange < _verticalScrollBar.Maxinum Then
			_scrollTopRow = _scrollRowMap(_verticalScrollBar.Value + _verticalScrollBar.LargeChange)
		Else
			_scrollTopRow = _scrollRowMap(_verticalScrollBar.Maxinum)
		End If
		' GetLastVisibleRow is read only after _scrollTopRow has been moved, so this step must
		' stay after the one above.
		newRow = GetLastVisibleRow()
		' Every early exit still scrolls to the new _scrollTopRow, so the page turns even when the
		' cell stays or a handler cancels.
		If newRow = oldRow AndAlso newCol = oldCol Then
			ScrollRowToOffset(_scrollTopRow)
			Return True
		End If
		selection = CellSelection(newRow, newCol)
		rowColArgs = New BeforeRowColChangeEventArgs(oldRow, oldCol, newRow, newCol)
		RaiseEvent BeforeRowColChange(Me, rowColArgs)
		If rowColArgs.Cancel Then
			ScrollRowToOffset(_scrollTopRow)
			Return True
		End If
		' The same selection-change rule as in ApplyMove.
		If _selectionMode = RenteTia.SelectionMode.Free OrElse (_selectionMode = RenteTia.SelectionMode.ByColumn AndAlso newCol <> oldCol OrElse (_selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox) AndAlso newRow <> oldRow) Then
			selectionChanged = True
			selectionArgs = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn)
			RaiseEvent BeforeSelectionChange(Me, selectionArgs)
			If selectionArgs.Cancel Then
				ScrollRowToOffset(_scrollTopRow)
				Return True
			End If
		End If
		MarkSelectedCells(selection)
		If newRow <> _emptyIndex AndAlso newCol <> _emptyIndex Then
			_rows(_rowOrder(newRow)).CellDetails(_columnOrder(newCol)).IsVisible = True
		End If
		RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
		If oldRow <> newRow Then
			LeaveCell(oldRow, oldCol, False)
		End If
		_currentRow = newRow
		_currentColumn = newCol
		If oldRow <> newRow Then
			EnterCell(newRow, newCol)
		End If
		RaiseEvent CellEnter(Me, New CellEventArgs(newRow, newCol))
		' As elsewhere, _selectedRanges is replaced by a single item for the new selection.
		selectionItem = New RenteTia.CellRange()
		selectionItem.Label = CStr(selection.StartRow)
		selectionItem.FirstRow = selection.StartRow
		selectionItem.LastRow = selection.EndRow
		selectionItem.FirstCol = selection.StartColumn
		selectionItem.LastCol = selection.EndColumn
		_selectedRanges.Clear()
		_selectedRanges.Add(selectionItem, selectionItem.Label)
		' The view is scrolled to the new top row, not to the current row, which sits at the
		' bottom of the page.
		ScrollRowToOffset(_scrollTopRow)
		RedrawGrid(False)
		RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, newRow, newCol))
		If selectionChanged Then
			RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn))
		End If
		' Free mode without a focus rectangle opens the new cell for editing, as after the other
		' moves.
		If _selectionMode = RenteTia.SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None Then
			StartEdit(EditStartMode.ExistingValue, ChrW(0), Nothing)
		End If
		Return True
	End Function
End Class
