' Handles the grid's keyboard commands: closing an in-place editor, jumping to the first or last
' scrolled row, moving across or down on Tab and Enter, deleting rows or clearing selected cells,
' and the focus enter and leave sequence. Every cell move follows the same path: it commits any
' open edit, works out a target cell, raises the cancellable BeforeRowColChange and
' BeforeSelectionChange, marks the new selection, runs LeaveCell and EnterCell only when the row
' changes, and replaces _selectedRanges with a single range. It then scrolls, redraws and raises
' the After events. Row indexes pass through _rowOrder and column indexes through _columnOrder
' before _rows, CellDetails and _columns are read. OnValidating and OnEnter share _skipEnterFocus,
' so that a cancelled validation also swallows the next Enter.
Option Explicit On
Option Strict On
Option Infer Off

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Runtime.CompilerServices


Partial Public Class grdView
    Inherits Control

#Region " Fields "

    ' Holds the focus rectangle mode.

    ''' <summary>
    ''' Holds the default enter key behavior.
    ''' </summary>
    Private _enterKeyBehavior As EnterKeyBehavior

    ''' <summary>
    ''' Holds the default tab key behavior.
    ''' </summary>
    Private _tabKeyBehavior As TabKeyBehavior

    ''' <summary>
    ''' Set by OnValidating when validation is cancelled. The next OnEnter then skips its cell-enter
    ''' work once and clears the flag.
    ''' </summary>
    Private _skipEnterFocus As Boolean

#End Region

#Region " Key Handler "

    ''' <summary>
    ''' Ends in-place editing and commits nothing. It hides and empties the text, date and drop
    ''' editors and the column's combo box. On Escape, EscapeEditing is asked first, and its Cancel
    ''' keeps the editor open.
    ''' </summary>
    Private Sub CloseEditor(ByVal keyData As Keys)
        ' With no editor open there is nothing to hide, and the Escape event is not raised.
        If Not _isEditing Then
            Return
        End If
        Dim columnKey As String
        Dim keyArgs As New KeyEventArgs(keyData)
        If keyArgs.KeyCode = Keys.Escape Then
            ' _currentCell holds the edited cell's row in Width and its column in Height, as the
            ' indexing further down shows. The cancel arguments carry that row and column.
            Dim cancelArgs As New CellCancelEventArgs(_currentCell.Width, _currentCell.Height)
            RaiseEvent EscapeEditing(Me, cancelArgs)
            ' A handler that cancels Escape leaves the editor visible and _isEditing still True.
            If cancelArgs.Cancel Then
                Return
            End If
        End If
        ' Focus moves back to the grid before any editor is hidden, so it is already on the grid
        ' when they go invisible.
        Focus()
        _isEditing = False
        _comboDropped = False
        ' A pending edit flags a cell in the edited row for repaint through its IsVisible flag.
        ' That happens even when _autoRedraw is off.
        If _editPending Then
            _editPending = False
            _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(0)).IsVisible = True
        End If
        ' Each editor is cleared only when it is visible, so an editor that was never shown keeps
        ' its text.
        If _dropEditor.Visible Then
            _dropEditor.Visible = False
            _dropEditor.Text = ""
        End If
        If _textEditor.Visible Then
            _textEditor.Visible = False
            _textEditor.Text = ""
        End If
        If _dateEditor.Visible Then
            _dateEditor.Visible = False
            _dateEditor.Clear("")
        End If
        ' Combo editors are stored in _editorControls by the column's Index turned to text. The
        ' cast assumes every entry under that key is a DropDownComboBox.
        columnKey = _columns(_columnOrder(_currentCell.Height)).Index.ToString()
        If _editorControls.Contains(columnKey) AndAlso CType(_editorControls(columnKey), DropDownComboBox).Visible Then
            CType(_editorControls(columnKey), DropDownComboBox).Visible = False
            CType(_editorControls(columnKey), DropDownComboBox).IsVisible = False
            CType(_editorControls(columnKey), DropDownComboBox).Text = ""
        End If
        ' The edited cell is flagged and the grid repainted only while _autoRedraw is on. With it
        ' off, the flag is left for a later redraw.
        If _autoRedraw Then
            _rows(_rowOrder(_currentCell.Width)).CellDetails(_columnOrder(_currentCell.Height)).IsVisible = True
            RedrawGrid(False)
        End If
    End Sub

#End Region

#Region " Current Cell Key Board Navigation"

    ''' <summary>
    ''' Moves the current row to the row that _scrollRowMap gives for the vertical scroll bar's
    ''' minimum and keeps the column. It returns True on every path, so the key always counts as
    ''' handled, even when nothing moves.
    ''' </summary>
    Private Function TryChangeCellToStart(ByVal keyData As Keys) As Boolean
        _clickPending = False
        _charHandled = False
        ' A count equal to its first index means there are no rows or columns after the fixed
        ' ones, so there is no cell to move to.
        If _rowCount = _firstRow OrElse _columnCount = _firstColumn Then
            Return True
        End If
        ' Without vertical scrolling the key is consumed, but neither the cell nor the scroll
        ' position changes.
        If Not VerticalScrollEnabled Then
            Return True
        End If
        ' If the open edit cannot be committed, the editor stays on the old cell and the move is
        ' dropped.
        If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
            Return True
        End If
        Dim newRange As Global.RenteTia.CellRange
        Dim newCol, newRow, oldCol As Integer
        Dim oldRow As Integer = _currentRow
        oldCol = _currentColumn
        newRow = _currentRow
        newCol = _currentColumn
        Dim selectionChanged As Boolean
        Dim selection As CellRange
        Dim beforeRowCol As New BeforeRowColChangeEventArgs()
        Dim beforeSelection As New BeforeSelectionChangeEventArgs()
        ' The scroll minimum is mapped through _scrollRowMap to a grid row. For example, if the
        ' map gives row 1 for the minimum, the current cell moves to row 1 in the same column.
        newRow = _scrollRowMap(_verticalScrollBar.Mininum)
        ' Already on that row and column: the view still scrolls so the row sits at the top, but
        ' no events are raised.
        If newRow = oldRow AndAlso newCol = oldCol Then
            ScrollRowToOffset(newRow)
            Return True
        End If
        selection = CellSelection(newRow, newCol)
        beforeRowCol = New BeforeRowColChangeEventArgs(oldRow, oldCol, newRow, newCol)
        RaiseEvent BeforeRowColChange(Me, beforeRowCol)
        ' A cancelled row or column change still scrolls the view to the target row, while the
        ' current cell stays where it was.
        If beforeRowCol.Cancel Then
            ScrollRowToOffset(newRow)
            Return True
        End If
        ' A selection event fires in Free mode on any move, in ByColumn mode only when the column
        ' changes, and in ByRow or ListBox mode only when the row changes. AndAlso binds tighter
        ' than OrElse, which gives that grouping.
        If _selectionMode = SelectionMode.Free OrElse (_selectionMode = SelectionMode.ByColumn AndAlso newCol <> oldCol OrElse (_selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox) AndAlso newRow <> oldRow) Then
            selectionChanged = True
            beforeSelection = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn)
            RaiseEvent BeforeSelectionChange(Me, beforeSelection)
            If beforeSelection.Cancel Then
                ScrollRowToOffset(newRow)
                Return True
            End If
        End If
        ' The selection is marked before the current cell changes, so the redraw below paints the
        ' new highlight.
        MarkSelectedCells(selection)
        If newRow <> _emptyIndex AndAlso newCol <> _emptyIndex Then
            _rows(_rowOrder(newRow)).CellDetails(_columnOrder(newCol)).IsVisible = True
        End If
        RaiseEvent CellLeave(Me, New CellEventArgs(oldRow, oldCol))
        ' LeaveCell and EnterCell run only on a row change. CellLeave and CellEnter are raised for
        ' every move, even within one row.
        If oldRow <> newRow Then
            LeaveCell(oldRow, oldCol, False)
        End If
        _currentRow = newRow
        _currentColumn = newCol
        If oldRow <> newRow Then
            EnterCell(newRow, newCol)
        End If
        RaiseEvent CellEnter(Me, New CellEventArgs(newRow, newCol))
        ' The old selected ranges are all replaced by one range labelled with its start row as
        ' text. That label is also its key in _selectedRanges.
        newRange = New Global.RenteTia.CellRange()
        newRange.Label = CStr(selection.StartRow)
        newRange.FirstRow = selection.StartRow
        newRange.LastRow = selection.EndRow
        newRange.FirstCol = selection.StartColumn
        newRange.LastCol = selection.EndColumn
        _selectedRanges.Clear()
        _selectedRanges.Add(newRange, newRange.Label)
        ScrollRowToOffset(newRow)
        RedrawGrid(False)
        RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, newRow, newCol))
        If selectionChanged Then
            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn))
        End If
        ' In Free selection with no focus rectangle, arriving at a cell opens its editor at once
        ' with the existing value. ChrW(0) is passed as the character.
        If _selectionMode = SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None Then
            StartEdit(EditStartMode.ExistingValue, ChrW(0), Nothing)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Mirrors TryChangeCellToStart for the far end. The current row becomes GetLastVisibleRow()
    ''' after the top row has been set from the scroll bar's maximum. It returns True on every path.
    ''' </summary>
    Private Function TryChangeCellToEnd(ByVal keyData As Keys) As Boolean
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
        Dim newRange As Global.RenteTia.CellRange
        Dim newCol, newRow, oldCol, oldRow As Integer
        Dim selectionChanged As Boolean
        Dim selection As CellRange
        Dim beforeRowCol As New BeforeRowColChangeEventArgs()
        Dim beforeSelection As New BeforeSelectionChangeEventArgs()
        oldRow = _currentRow
        oldCol = _currentColumn
        newRow = _currentRow
        newCol = _currentColumn
        ' _scrollTopRow is taken from the scroll bar's maximum before GetLastVisibleRow runs. It
        ' is used for every scroll below, including the cancel paths.
        _scrollTopRow = _scrollRowMap(_verticalScrollBar.Maxinum)
        ' The column is kept and only the row changes. If the last visible row is already current,
        ' only the scroll is applied.
        newRow = GetLastVisibleRow()
        If newRow = oldRow AndAlso newCol = oldCol Then
            ScrollRowToOffset(_scrollTopRow)
            Return True
        End If
        selection = CellSelection(newRow, newCol)
        beforeRowCol = New BeforeRowColChangeEventArgs(oldRow, oldCol, newRow, newCol)
        RaiseEvent BeforeRowColChange(Me, beforeRowCol)
        ' Both cancel paths still scroll to _scrollTopRow, so the view moves to the end even when
        ' the current cell stays.
        If beforeRowCol.Cancel Then
            ScrollRowToOffset(_scrollTopRow)
            Return True
        End If
        If _selectionMode = SelectionMode.Free OrElse (_selectionMode = SelectionMode.ByColumn AndAlso newCol <> oldCol OrElse (_selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox) AndAlso newRow <> oldRow) Then
            selectionChanged = True
            beforeSelection = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn)
            RaiseEvent BeforeSelectionChange(Me, beforeSelection)
            If beforeSelection.Cancel Then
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
        newRange = New Global.RenteTia.CellRange()
        newRange.Label = CStr(selection.StartRow)
        newRange.FirstRow = selection.StartRow
        newRange.LastRow = selection.EndRow
        newRange.FirstCol = selection.StartColumn
        newRange.LastCol = selection.EndColumn
        _selectedRanges.Clear()
        _selectedRanges.Add(newRange, newRange.Label)
        ' The view scrolls to the top row taken from the scroll maximum, not to newRow itself.
        ScrollRowToOffset(_scrollTopRow)
        RedrawGrid(False)
        RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, newRow, newCol))
        If selectionChanged Then
            RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn))
        End If
        If _selectionMode = SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None Then
            StartEdit(EditStartMode.ExistingValue, ChrW(0), Nothing)
        End If
        Return True
    End Function

    ' ----------------------------------------------------------------------- Tab Selection Handler -----------------------------------------------------------------------------------

    Private Function HandleTabKey(ByVal keyData As Keys) As Boolean
        ' StandardTab returns False, so the caller treats Tab as unhandled.
        If _tabKeyBehavior = TabKeyBehavior.StandardTab Then
            Return False
        End If
        ' The TabKeyBehavior value is passed as the direction: MoveByDirection treats 0 as moving
        ' across columns and 1 as moving down rows.
        MoveByDirection(keyData, CInt(_tabKeyBehavior))
        Return True
    End Function

    ' ----------------------------------------------------------------------- Enter Selection Handler ------------------------------------------------------------------------------------

    Private Sub MoveByDirection(ByVal keyData As Keys, ByVal direction As Integer)
        _clickPending = False
        _charHandled = False
        ' The commit happens before the Enter-behavior check, so Enter under EnterKeyDefault still
        ' commits an open edit even though the cell does not move.
        If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then
            Return
        End If
        ' Masking with Keys.KeyCode drops the modifier bits, so Shift+Tab still counts as Tab and
        ' always moves. Other keys move only when the Enter behavior is not EnterKeyDefault.
        If (keyData And Keys.KeyCode) <> Keys.Tab AndAlso _enterKeyBehavior = EnterKeyBehavior.EnterKeyDefault Then
            Return
        End If
        Dim index, target As Integer
        Dim newRange As Global.RenteTia.CellRange
        Dim newCol, newRow, oldCol, oldRow As Integer
        Dim selectionChanged As Boolean
        If _rowCount <> _firstRow Then
            If _columnCount = _firstColumn Then
                Return
            End If
            Dim selection As CellRange
            Dim needRedraw As Boolean
            Dim beforeRowCol As BeforeRowColChangeEventArgs
            Dim beforeSelection As BeforeSelectionChangeEventArgs
            ' Shift is read from Control.ModifierKeys at the moment of the call, not from keyData.
            Dim shiftPressed As Boolean = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
            If _scrollBars = ScrollBars.None OrElse _scrollBars = ScrollBars.Horizontal Then
                ' Without a vertical scroll bar, a downward move from the last visible row is
                ' refused when Shift is not held, unless the row is the grid's final row. For
                ' example, with 20 rows, last visible row 9 and current row 9, direction 1 returns
                ' here.
                If Not shiftPressed AndAlso _currentRow >= GetLastVisibleRow() AndAlso _currentRow < _rowCount - 1 AndAlso direction = 1 Then
                    Return
                End If
            End If
            If _scrollBars = ScrollBars.None OrElse _scrollBars = ScrollBars.Vertical Then
                ' The same rule applies across columns when there is no horizontal scroll bar and
                ' the direction is 0.
                If Not shiftPressed AndAlso _currentColumn >= GetLastVisibleColumn() AndAlso _currentColumn < _columnCount - 1 AndAlso direction = 0 Then
                    Return
                End If
            End If
            oldRow = _currentRow
            oldCol = _currentColumn
            newRow = _currentRow
            newCol = _currentColumn
            beforeRowCol = New BeforeRowColChangeEventArgs()
            beforeSelection = New BeforeSelectionChangeEventArgs()
            Select Case direction
                Case 0
                    If _currentColumn < _columnCount - 1 Then
                        target = _currentColumn + 1
                        ' In a merged cell, the move jumps past the merge's EndColumn. For
                        ' example, a merge over columns 2 to 4 with current column 2 gives target
                        ' 5.
                        If _currentRow > -1 AndAlso _currentColumn > -1 AndAlso _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex > -1 Then
                            If _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).Range.EndColumn < _columnCount - 1 Then
                                target = _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).Range.EndColumn + 1
                                ' If the column past the merge lies outside the view and
                                ' horizontal scrolling is off, target falls back to the current
                                ' column, and the move ends at the no-change check below.
                                If Not HorizontalScrollEnabled Then
                                    If target > GetLastVisibleColumn() Then
                                        target = _currentColumn
                                    End If
                                End If
                            ElseIf _currentRow < _rowCount - 1 Then
                                If Not VerticalScrollEnabled AndAlso _currentRow >= GetLastVisibleRow() Then
                                    EnsureVisible(newRow, newCol)
                                    Return
                                End If
                                target = _currentRow + 1
                                If _rows(_rowOrder(target)).IsHidden Then
                                    ' A VB For loop that finds no visible row ends with index one
                                    ' past the end, which equals _rowCount. For example, with
                                    ' _rowCount 5 and rows 3 and 4 hidden, starting at 3 leaves
                                    ' index 5, and the call only ensures the current cell is
                                    ' visible.
                                    For index = target To _rowCount - 1
                                        If Not _rows(_rowOrder(index)).IsHidden Then
                                            Exit For
                                        End If
                                    Next
                                    If index >= _rowCount Then
                                        EnsureVisible(newRow, newCol)
                                        Return
                                    End If
                                    newRow = index
                                Else
                                    newRow = target
                                End If
                                target = _firstColumn
                                ' After the wrap, target holds _firstColumn. The shared
                                ' hidden-column check below therefore settles on the same first
                                ' visible column.
                                If _columns(_columnOrder(target)).IsHidden Then
                                    For index = target To _columnCount - 1
                                        If Not _columns(_columnOrder(index)).IsHidden Then
                                            Exit For
                                        End If
                                    Next
                                    If index >= _columnCount Then
                                        EnsureVisible(newRow, newCol)
                                        Return
                                    End If
                                    newCol = index
                                Else
                                    newCol = target
                                End If
                            End If
                        End If
                        ' This shared check runs for both the plain step and the merge step. It
                        ' skips hidden columns forward from target. If none is visible up to the
                        ' end, it wraps to the next row.
                        If _columns(_columnOrder(target)).IsHidden Then
                            For index = target To _columnCount - 1
                                If Not _columns(_columnOrder(index)).IsHidden Then
                                    Exit For
                                End If
                            Next
                            If index >= _columnCount Then
                                ' Wrapping is refused on the last visible row when vertical
                                ' scrolling is off. EnsureVisible keeps the current cell in view
                                ' instead.
                                If _currentRow < _rowCount - 1 Then
                                    If Not VerticalScrollEnabled AndAlso _currentRow >= GetLastVisibleRow() Then
                                        EnsureVisible(newRow, newCol)
                                        Return
                                    End If
                                    target = _currentRow + 1
                                    If _rows(_rowOrder(target)).IsHidden Then
                                        For index = target To _rowCount - 1
                                            If Not _rows(_rowOrder(index)).IsHidden Then
                                                Exit For
                                            End If
                                        Next
                                        If index >= _rowCount Then
                                            EnsureVisible(newRow, newCol)
                                            Return
                                        End If
                                        newRow = index
                                    Else
                                        newRow = target
                                    End If
                                    target = _firstColumn
                                    If _columns(_columnOrder(target)).IsHidden Then
                                        For index = target To _columnCount - 1
                                            If Not _columns(_columnOrder(index)).IsHidden Then
                                                Exit For
                                            End If
                                        Next
                                        If index >= _columnCount Then
                                            EnsureVisible(newRow, newCol)
                                            Return
                                        End If
                                        newCol = index
                                    Else
                                        newCol = target
                                    End If
                                End If
                            Else
                                newCol = index
                            End If
                        Else
                            newCol = target
                        End If
                    ElseIf _currentRow < _rowCount - 1 Then
                        If Not VerticalScrollEnabled AndAlso _currentRow >= GetLastVisibleRow() Then
                            EnsureVisible(newRow, newCol)
                            Return
                        End If
                        target = _currentRow + 1
                        If _rows(_rowOrder(target)).IsHidden Then
                            For index = target To _rowCount - 1
                                If Not _rows(_rowOrder(index)).IsHidden Then
                                    Exit For
                                End If
                            Next
                            If index >= _rowCount Then
                                EnsureVisible(newRow, newCol)
                                Return
                            End If
                            newRow = index
                        Else
                            newRow = target
                        End If
                        target = _firstColumn
                        If _columns(_columnOrder(target)).IsHidden Then
                            For index = target To _columnCount - 1
                                If Not _columns(_columnOrder(index)).IsHidden Then
                                    Exit For
                                End If
                            Next
                            If index >= _columnCount Then
                                EnsureVisible(newRow, newCol)
                                Return
                            End If
                            newCol = index
                        Else
                            newCol = target
                        End If
                    End If
                Case 1
                    ' Direction 1 mirrors direction 0 with rows and columns swapped. Wrapping goes
                    ' to the first visible row of the next visible column.
                    If _currentRow < _rowCount - 1 Then
                        target = _currentRow + 1
                        ' In a merged cell, the move jumps past the merge's EndRow. For example, a
                        ' merge over rows 3 to 6 with current row 3 gives target 7.
                        If _currentRow > -1 AndAlso _currentColumn > -1 AndAlso _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex > -1 Then
                            If _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).Range.EndRow < _rowCount - 1 Then
                                target = _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).Range.EndRow + 1
                                If Not VerticalScrollEnabled Then
                                    If target > GetLastVisibleRow() Then
                                        target = _currentRow
                                    End If
                                End If
                            ElseIf _currentColumn < _columnCount - 1 Then
                                If Not HorizontalScrollEnabled AndAlso _currentColumn >= GetLastVisibleColumn() Then
                                    EnsureVisible(newRow, newCol)
                                    Return
                                End If
                                target = _currentColumn + 1
                                If _columns(_columnOrder(target)).IsHidden Then
                                    For index = target To _columnCount - 1
                                        If Not _columns(_columnOrder(index)).IsHidden Then
                                            Exit For
                                        End If
                                    Next
                                    If index >= _columnCount Then
                                        EnsureVisible(newRow, newCol)
                                        Return
                                    End If
                                    newCol = index
                                Else
                                    newCol = target
                                End If
                                target = _firstRow
                                If _rows(_rowOrder(target)).IsHidden Then
                                    For index = target To _rowCount - 1
                                        If Not _rows(_rowOrder(index)).IsHidden Then
                                            Exit For
                                        End If
                                    Next
                                    If index >= _rowCount Then
                                        EnsureVisible(newRow, newCol)
                                        Return
                                    End If
                                    newRow = index
                                Else
                                    newRow = target
                                End If
                            End If
                        End If
                        ' Hidden rows below target are skipped. If all of them are hidden, the
                        ' move wraps to the next column instead.
                        If _rows(_rowOrder(target)).IsHidden Then
                            For index = target To _rowCount - 1
                                If Not _rows(_rowOrder(index)).IsHidden Then
                                    Exit For
                                End If
                            Next
                            If index >= _rowCount Then
                                If _currentColumn < _columnCount - 1 Then
                                    If Not HorizontalScrollEnabled AndAlso _currentColumn >= GetLastVisibleColumn() Then
                                        EnsureVisible(newRow, newCol)
                                        Return
                                    End If
                                    target = _currentColumn + 1
                                    If _columns(_columnOrder(target)).IsHidden Then
                                        For index = target To _columnCount - 1
                                            If Not _columns(_columnOrder(index)).IsHidden Then
                                                Exit For
                                            End If
                                        Next
                                        If index >= _columnCount Then
                                            EnsureVisible(newRow, newCol)
                                            Return
                                        End If
                                        newCol = index
                                    Else
                                        newCol = target
                                    End If
                                    target = _firstRow
                                    If _rows(_rowOrder(target)).IsHidden Then
                                        For index = target To _rowCount - 1
                                            If Not _rows(_rowOrder(index)).IsHidden Then
                                                Exit For
                                            End If
                                        Next
                                        If index >= _rowCount Then
                                            EnsureVisible(newRow, newCol)
                                            Return
                                        End If
                                        newRow = index
                                    Else
                                        newRow = target
                                    End If
                                End If
                            Else
                                newRow = index
                            End If
                        Else
                            newRow = target
                        End If
                    ElseIf _currentColumn < _columnCount - 1 Then
                        If Not HorizontalScrollEnabled AndAlso _currentColumn >= GetLastVisibleColumn() Then
                            EnsureVisible(newRow, newCol)
                            Return
                        End If
                        target = _currentColumn + 1
                        If _columns(_columnOrder(target)).IsHidden Then
                            For index = target To _columnCount - 1
                                If Not _columns(_columnOrder(index)).IsHidden Then
                                    Exit For
                                End If
                            Next
                            If index >= _columnCount Then
                                EnsureVisible(newRow, newCol)
                                Return
                            End If
                            newCol = index
                        Else
                            newCol = target
                        End If
                        target = _firstRow
                        If _rows(_rowOrder(target)).IsHidden Then
                            For index = target To _rowCount - 1
                                If Not _rows(_rowOrder(index)).IsHidden Then
                                    Exit For
                                End If
                            Next
                            If index >= _rowCount Then
                                EnsureVisible(newRow, newCol)
                                Return
                            End If
                            newRow = index
                        Else
                            newRow = target
                        End If
                    End If
            End Select
            ' When no step was possible, the call returns before any event is raised.
            If newRow = oldRow AndAlso newCol = oldCol Then
                Return
            End If
            selection = CellSelection(newRow, newCol)
            beforeRowCol = New BeforeRowColChangeEventArgs(oldRow, oldCol, newRow, newCol)
            RaiseEvent BeforeRowColChange(Me, beforeRowCol)
            ' A cancel in either Before event leaves the current cell, the selection and the
            ' scroll position unchanged.
            If beforeRowCol.Cancel Then
                Return
            End If
            If _selectionMode = SelectionMode.Free OrElse (_selectionMode = SelectionMode.ByColumn AndAlso newCol <> oldCol OrElse (_selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox) AndAlso newRow <> oldRow) Then
                selectionChanged = True
                beforeSelection = New BeforeSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn)
                RaiseEvent BeforeSelectionChange(Me, beforeSelection)
                If beforeSelection.Cancel Then
                    Return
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
            newRange = New Global.RenteTia.CellRange()
            newRange.Label = CStr(selection.StartRow)
            newRange.FirstRow = selection.StartRow
            newRange.LastRow = selection.EndRow
            newRange.FirstCol = selection.StartColumn
            newRange.LastCol = selection.EndColumn
            ' As in the other moves, the selection becomes a single range keyed by its start row
            ' as text.
            _selectedRanges.Clear()
            _selectedRanges.Add(newRange, newRange.Label)
            needRedraw = True
            ' A target out of view moves each scroll bar by one unit, and only while it is below
            ' its maximum. RedrawGrid runs directly only when neither bar was stepped.
            If VerticalScrollEnabled AndAlso Not IsRowInView(_currentRow) AndAlso _verticalScrollBar.Value < _verticalScrollBar.Maxinum Then
                _verticalScrollBar.Value += 1
                needRedraw = False
            End If
            If HorizontalScrollEnabled AndAlso Not IsColumnInView(_currentColumn) AndAlso _horizontalScrollBar.Value < _horizontalScrollBar.Maxinum Then
                _horizontalScrollBar.Value += 1
                needRedraw = False
            End If
            If needRedraw AndAlso _autoRedraw Then
                RedrawGrid(False)
            End If
            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(oldRow, oldCol, newRow, newCol))
            If selectionChanged Then
                RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(selection.StartRow, selection.StartColumn, selection.EndRow, selection.EndColumn))
            End If
            ' EnsureVisible runs after the After events, for the target cell.
            EnsureVisible(newRow, newCol)
            If _selectionMode = SelectionMode.Free AndAlso _focusRectMode = FocusRectMode.None Then
                StartEdit(EditStartMode.ExistingValue, ChrW(0), Nothing)
            End If
        End If
    End Sub

#End Region

#Region " Cell Cursor Handlers "

    ' ---------------------------------------------------------------------- Delete  ---------------------------------------------------------------------------------------

    Private Sub DeleteSelection(ByVal keyData As Keys)
        Dim row, col As Integer
        Dim selRange As Global.RenteTia.CellRange
        Dim oldPosition As Integer
        Dim savedRedraw As Boolean
        Dim beforeDelete As RowCancelEventArgs
        Dim afterDelete As RowEventArgs
        Dim dataIndex, oldRow As Integer
        Dim redrawState As Boolean
        Dim beforeDeleteUnbound As RowCancelEventArgs
        Dim afterDeleteUnbound As RowEventArgs
        Dim changed As Boolean
        ' With no rows, no columns, or no current row or column, nothing is deleted.
        If _rowCount <> 0 Then
            If _columnCount = 0 Then
                Return
            End If
            If _currentRow <> _emptyIndex Then
                If _currentColumn = _emptyIndex Then
                    Return
                End If
                selRange = New Global.RenteTia.CellRange()
                For Each selRange In _selectedRanges
                    ' A range that starts at a negative row or column stops the whole call before
                    ' anything is removed.
                    If selRange.FirstRow < 0 OrElse selRange.FirstCol < 0 Then
                        Return
                    End If
                Next
                ' Row deletion runs only when _charHandled is set and the mode is not ByColumn. It
                ' also needs CanDeleteRows. Otherwise the call goes to cell clearing below.
                If _charHandled AndAlso _selectionMode <> SelectionMode.ByColumn Then
                    If Not CanDeleteRows Then
                        Return
                    End If
                    _charHandled = False
                    _clickPending = False
                    If _currencyManager IsNot Nothing Then
                        oldPosition = _currencyManager.Position
                        ' Redraw is switched off for the whole batch and restored after the
                        ' current cell is reset, so the grid repaints once.
                        savedRedraw = _autoRedraw
                        _autoRedraw = False
                        ' The ranges are sorted in descending order and each range is walked from
                        ' LastRow down. Removing higher rows first keeps the lower row numbers
                        ' still to be deleted valid.
                        SortRowsByOrder(SortOrder.Descending)
                        For Each selRange In _selectedRanges
                            ' When the current row lies in a range, ReopenCurrentEdit runs with
                            ' IsSelected set, and the Finally clause clears that flag even if the
                            ' call throws. IsSorted is then set True, so later ranges in this loop
                            ' do not repeat it.
                            If Not _editState.IsSorted AndAlso _currentRow >= selRange.FirstRow AndAlso _currentRow <= selRange.LastRow Then
                                _editState.IsSelected = True
                                Try
                                    ReopenCurrentEdit()
                                Finally
                                    _editState.IsSelected = False
                                End Try
                                _editState.IsSorted = True
                            End If
                            For row = selRange.LastRow To selRange.FirstRow Step -1
                                beforeDelete = New RowCancelEventArgs(row)
                                RaiseEvent BeforeDeleteRow(Me, beforeDelete)
                                ' A cancelled BeforeDeleteRow skips only that row. The other rows
                                ' in the range are still deleted.
                                If Not beforeDelete.Cancel Then
                                    ' A grid row maps to a data position by subtracting _firstRow.
                                    ' For example, with _firstRow 1, grid row 4 is data item 3.
                                    ' The grid row is removed even when that position is outside
                                    ' the data.
                                    dataIndex = row - _firstRow
                                    If dataIndex >= 0 AndAlso dataIndex < _currencyManager.Count Then
                                        RemoveRowAt(dataIndex)
                                    End If
                                    RemoveRow(row, False, False, False)
                                    afterDelete = New RowEventArgs(row)
                                    RaiseEvent AfterDeleteRow(Me, afterDelete)
                                End If
                            Next
                        Next
                        ' The new current row follows the currency manager's position, shifted
                        ' back by _firstRow. An empty source leaves no current row.
                        If _currencyManager.Count = 0 Then
                            _currentRow = -1
                        Else
                            _currentRow = _currencyManager.Position + _firstRow
                        End If
                        SetCurrentCell(_currentRow, _currentColumn)
                        _autoRedraw = savedRedraw
                        If _autoRedraw Then
                            RedrawGrid(True)
                        End If
                        _editActive = False
                        ' RowEnter and CellEnter are raised only when the data position changed
                        ' and the current cell is within the grid bounds.
                        If oldPosition <> _currencyManager.Position Then
                            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                                RaiseEvent RowEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                                RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                            End If
                        End If
                    Else
                        ' Unbound rows are deleted in the same order and with the same per-row
                        ' events, but only from the grid.
                        oldRow = _currentRow
                        redrawState = _autoRedraw
                        _autoRedraw = False
                        SortRowsByOrder(SortOrder.Descending)
                        For Each selRange In _selectedRanges
                            For row = selRange.LastRow To selRange.FirstRow Step -1
                                beforeDeleteUnbound = New RowCancelEventArgs(row)
                                RaiseEvent BeforeDeleteRow(Me, beforeDeleteUnbound)
                                If Not beforeDeleteUnbound.Cancel Then
                                    RemoveRow(row, False, False, False)
                                    afterDeleteUnbound = New RowEventArgs(row)
                                    RaiseEvent AfterDeleteRow(Me, afterDeleteUnbound)
                                End If
                            Next
                        Next
                        ' When only fixed rows remain, there is no current row. Otherwise a
                        ' current row past the end is clamped to the last row. For example,
                        ' deleting rows 8 and 9 of 10 while on row 9 leaves the current row at 7.
                        If _firstRow = _rowCount Then
                            _currentRow = -1
                        ElseIf _currentRow >= _rowCount Then
                            _currentRow = _rowCount - 1
                        End If
                        SetCurrentCell(_currentRow, _currentColumn)
                        _autoRedraw = redrawState
                        If _autoRedraw Then
                            RedrawGrid(True)
                        End If
                        _editActive = False
                        ' Enter events are raised here only when the current row actually changed.
                        If oldRow <> _currentRow AndAlso _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                            RaiseEvent RowEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                            RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                        End If
                    End If
                ElseIf _currencyManager Is Nothing Then
                    If IsVirtualMode Then
                        Return
                    End If
                    If HasNewRow AndAlso _currentRow = _rowCount - 1 Then
                        Return
                    End If
                    For Each selRange In _selectedRanges
                        For row = selRange.FirstRow To selRange.LastRow
                            For col = selRange.FirstCol To selRange.LastCol
                                ' Inside each range, only cells that IsSelectedCell confirms are
                                ' touched.
                                If IsSelectedCell(row, col) Then
                                    changed = False
                                    ' The cell's FormatIndex value indexes _cellFormats. A check box
                                    ' cell is cleared by turning "True" (in any case) into
                                    ' "False", and other cells lose their caption. Cells already
                                    ' empty or unchecked raise no CellValueChanged.
                                    If _cellFormats(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).FormatIndex).Kind = CellType.CheckBox Then
                                        If String.Equals(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption, "True", StringComparison.OrdinalIgnoreCase) Then
                                            _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption = "False"
                                            changed = True
                                        End If
                                    ElseIf Len(_rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption) > 0 Then
                                        _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).Caption = ""
                                        changed = True
                                    End If
                                    If changed Then
                                        RaiseEvent CellValueChanged(Me, New CellEventArgs(row, col))
                                        _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).IsVisible = True
                                    End If
                                End If
                            Next
                        Next
                    Next
                    ' One repaint follows all the cleared cells, and only while _autoRedraw is on.
                    If _autoRedraw Then
                        RedrawGrid(False)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region " Focus Handlers "

    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        ' Mono raises Enter again whenever focus moves between the grid and its own editors; only
        ' the first Enter after a Leave enters the grid.
        If _focusEntered Then Return
        _focusEntered = True
        ' After a cancelled validation, this Enter only clears _skipEnterFocus, and no cell-enter
        ' events are raised.
        If Not _skipEnterFocus Then
            MyBase.OnEnter(e)
            ' EnterCell and CellEnter run only for a current cell inside the grid. GotFocus is
            ' then raised here, because the OnGotFocus override below is empty.
            If _currentRow >= 0 AndAlso _currentRow < _rowCount AndAlso _currentColumn >= 0 AndAlso _currentColumn < _columnCount Then
                EnterCell(_currentRow, _currentColumn)
                RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                If _autoRedraw Then
                    RedrawGrid(False)
                End If
            End If
            MyBase.OnGotFocus(EventArgs.Empty)
        Else
            _skipEnterFocus = False
        End If
    End Sub

    ''' <summary>
    ''' Left empty, so the base GotFocus event is raised only from OnEnter, after the cell enter.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
    End Sub

    Protected Overrides Sub OnValidating(ByVal e As CancelEventArgs)
        ' A failed commit cancels validation, so focus stays on the grid. _skipEnterFocus is set
        ' so that the next Enter does not re-enter the cell.
        If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, False) Then
            e.Cancel = True
            _skipEnterFocus = True
            Return
        End If
        MyBase.OnValidating(e)
        ' A handler that cancels Validating also marks the next Enter to be skipped, and no leave
        ' events are raised.
        If e.Cancel Then
            _skipEnterFocus = True
            Return
        End If
        ' After validation succeeds, the events run in this order: LostFocus, CellLeave with
        ' LeaveCell, a redraw, then Leave. LostFocus and Leave are raised here because the
        ' overrides do nothing by themselves.
        MyBase.OnLostFocus(EventArgs.Empty)
        If _currentRow >= 0 AndAlso _currentRow < _rowCount AndAlso _currentColumn >= 0 AndAlso _currentColumn < _columnCount Then
            RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
            LeaveCell(_currentRow, _currentColumn, True)
            If _autoRedraw Then
                RedrawGrid(False)
            End If
        End If
        MyBase.OnLeave(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Left empty, so LostFocus is raised only from OnValidating once validation has passed.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
    End Sub

#End Region

End Class
