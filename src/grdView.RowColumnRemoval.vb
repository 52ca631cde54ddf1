' Removes one display column or a block of display rows from the grid, and keeps the shared style
' counts, column editors, merged ranges, saved cursor points, frozen blocks, selection ranges,
' current cell and scroll bars in step with the new positions; it repaints when _autoRedraw is on.
' Display positions map to storage through _columnOrder and _rowOrder. Removal frees storage by
' moving the last physical column or row into the vacated slot and repointing the one order entry
' that referred to it, so no other stored data moves. Merged ranges are adjusted before the order
' maps are compacted, because dissolving a range clears its cells through the old mapping. Sorting
' runs from SortColumnGroups to SortSegmentByType and on to a routine for each caption type, and
' the Boolean and date routines reorder rows only by exchanging _rowOrder entries through
' SwapColumns.
Option Explicit On

Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Bitmap
Imports System.Drawing.Drawing2D
Imports System.Management
Imports System.Timers
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Partial Public Class grdView
    Inherits System.Windows.Forms.Control


#Region "Class variables"
    '//////Grid////////////
    Private _editorControls As Collection

    '////Code/////////////////////////////////////////////
    '////Event/////////////////////////////////////////////
    Public Event RowEnter As CellEventHandler
    ''' <summary>
    ''' In this file, CellEnter and CellLeave are raised by both removal routines when the cursor
    ''' moves. Each is raised only when the row and column are non-empty and lie inside the current
    ''' counts.
    ''' </summary>
    Public Event CellEnter As CellEventHandler
    Public Event CellLeave As CellEventHandler
    ''' <summary>
    ''' SwapColumns uses this as the scratch slot while it exchanges its two ByRef arguments.
    ''' </summary>
    Private _swapValue As Integer
#End Region


    ''' <summary>
    ''' index is a display position. suppressSelection set to True skips the saved cursor points,
    ''' the current column and the selection ranges. redraw set to False leaves the repaint to the
    ''' caller, even when _autoRedraw is on.
    ''' </summary>
    Private Sub RemoveColumn(ByVal index As Integer, Optional ByVal suppressSelection As Boolean = False, Optional ByVal redraw As Boolean = True)
        Dim row As Integer
        Dim col As Integer
        Dim merge As Integer

        Dim physicalCol As Integer

        ' physicalCol indexes _columns and every row's CellDetails, while index stays the display
        ' position used for merged ranges, cursor points, selection and frozen blocks.
        physicalCol = _columnOrder(index)

        ' Cells point into shared style tables through FormatIndex and BorderIndex, and each entry's count
        ' is lowered before the cells go. FormatIndex is always counted; BorderIndex only when nonzero.
        For row = 0 To _rowCount - 1
            _cellFormats(_rows(row).CellDetails(physicalCol).FormatIndex).BorderWeight -= 1
            If _rows(row).CellDetails(physicalCol).BorderIndex <> 0 Then CellStyles(_rows(row).CellDetails(physicalCol).BorderIndex).Weight -= 1
        Next

        Dim resetScroll As Boolean

        ' Only a column whose Index is not -1 has a combo editor, stored in _editorControls under
        ' Index as text. Its handlers are detached before Dispose, so the editor holds no
        ' delegates into this grid.
        If _columns(physicalCol).Index <> -1 Then
            Dim key As String = _columns(physicalCol).Index.ToString
            Dim editor As DropDownComboBox = CType(_editorControls.Item(key), DropDownComboBox)
            RemoveHandler editor.KeyDown, AddressOf OnMaskEditorKeyDown
            RemoveHandler editor.KeyPress, AddressOf OnMaskEditorKeyPress
            RemoveHandler editor.TextChanged, AddressOf OnMaskEditorValueChanging
            RemoveHandler editor.KeyUp, AddressOf OnMaskEditorKeyUp

            RemoveHandler editor.DropDown, AddressOf OnComboDropDown
            RemoveHandler editor.DropDownClosed, AddressOf OnComboDropDownClosed
            RemoveHandler editor.SelectedValueChanged, AddressOf OnComboSelectedValueChanged
            RemoveHandler editor.SelectedIndexChanged, AddressOf OnComboSelectedIndexChanged

            _editorControls.Remove(key)
            editor.Dispose()
            editor = Nothing
        End If

        ' Merged bounds are display positions. This loop must run before _columnOrder is
        ' compacted, because dissolving a range clears MergeIndex through the old mapping. A range to
        ' the right shifts left. A range starting at the removed column is dissolved and all its
        ' cells get MergeIndex -1. A range spanning the column loses one column.
        For merge = 0 To UBound(_mergedRanges, 1)
            If _mergedRanges(merge).IsAnchored = True Then
                If index < _mergedRanges(merge).Range.StartColumn Then
                    _mergedRanges(merge).Range.StartColumn -= 1
                    _mergedRanges(merge).Range.EndColumn -= 1
                ElseIf index = _mergedRanges(merge).Range.StartColumn Then
                    _mergedRanges(merge).IsAnchored = False
                    For row = _mergedRanges(merge).Range.StartRow To _mergedRanges(merge).Range.EndRow
                        For col = _mergedRanges(merge).Range.StartColumn To _mergedRanges(merge).Range.EndColumn
                            ' Range bounds are display positions, so each cell is reached through
                            ' _rowOrder and _columnOrder.
                            _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1
                        Next
                    Next
                ElseIf index > _mergedRanges(merge).Range.StartColumn AndAlso index <= _mergedRanges(merge).Range.EndColumn Then
                    _mergedRanges(merge).Range.EndColumn -= 1
                End If
            End If
        Next merge

        ' MinWidth and MinHeight are compared with index as display columns, and MinSize and
        ' MaxSize hold a row in Width and a column in Height, as the searches below assign them. A
        ' removed column left of MinWidth lowers MinWidth by one and then shifts or clears
        ' MinSize.Height. When index equals MinWidth, MinWidth and MinSize are both cleared to
        ' _emptyIndex.
        If suppressSelection = False Then
            If index < _cursorState.MinWidth Then
                _cursorState.MinWidth -= 1

                If index < _cursorState.MinSize.Height Then
                    _cursorState.MinSize.Height -= 1
                ElseIf index = _cursorState.MinSize.Height Then
                    _cursorState.MinSize.Width = _emptyIndex
                    _cursorState.MinSize.Height = _emptyIndex

                    If _firstRow > 0 Then
                        Dim candidate As Integer
                        candidate = _emptyIndex
                        ' Walks up from the row above _firstRow, skipping hidden rows, to the
                        ' nearest row whose cell in this column is not merged (MergeIndex -1). The
                        ' first visible merged row met on the way is kept in candidate, and its
                        ' merge start is used if no unmerged row exists. _columnOrder is compacted
                        ' only below, so the column still sits at MinWidth + 1 in it.
                        For row = _firstRow - 1 To 0 Step -1
                            If _rows(_rowOrder(row)).IsHidden = False Then
                                If _rows(_rowOrder(row)).CellDetails(_columnOrder(_cursorState.MinWidth + 1)).MergeIndex = -1 Then
                                    Exit For
                                Else
                                    If candidate = _emptyIndex Then candidate = row
                                End If
                            End If
                        Next

                        ' The downward For leaves row at -1 when it runs out, so row >= 0 means
                        ' Exit For stopped on a visible unmerged row. That row and the shifted
                        ' MinWidth become the new MinSize.
                        If row >= 0 Then
                            _cursorState.MinSize.Width = row
                            _cursorState.MinSize.Height = _cursorState.MinWidth
                        Else
                            If candidate <> _emptyIndex Then
                                _cursorState.MinSize.Width = _mergedRanges(_rows(_rowOrder(candidate)).CellDetails(_columnOrder(_cursorState.MinWidth + 1)).MergeIndex).Range.StartRow
                                _cursorState.MinSize.Height = _mergedRanges(_rows(_rowOrder(candidate)).CellDetails(_columnOrder(_cursorState.MinWidth + 1)).MergeIndex).Range.StartColumn
                            End If
                        End If
                    End If
                End If
            ElseIf index = _cursorState.MinWidth Then
                _cursorState.MinWidth = _emptyIndex
                _cursorState.MinSize.Width = _emptyIndex
                _cursorState.MinSize.Height = _emptyIndex
            End If

            ' The same pattern applies to MinHeight and MaxSize, searching the column at MinHeight
            ' + 1 in the not yet compacted _columnOrder.
            If index < _cursorState.MinHeight Then
                _cursorState.MinHeight -= 1

                If index < _cursorState.MaxSize.Height Then
                    _cursorState.MaxSize.Height -= 1
                ElseIf index = _cursorState.MaxSize.Height Then
                    _cursorState.MaxSize.Width = _emptyIndex
                    _cursorState.MaxSize.Height = _emptyIndex

                    If _firstRow > 0 Then
                        Dim candidate As Integer
                        candidate = _emptyIndex
                        For row = _firstRow - 1 To 0 Step -1
                            If _rows(_rowOrder(row)).IsHidden = False Then
                                If _rows(_rowOrder(row)).CellDetails(_columnOrder(_cursorState.MinHeight + 1)).MergeIndex = -1 Then
                                    Exit For
                                Else
                                    If candidate = _emptyIndex Then candidate = row
                                End If
                            End If
                        Next

                        If row >= 0 Then
                            _cursorState.MaxSize.Width = row
                            _cursorState.MaxSize.Height = _cursorState.MinHeight
                        Else
                            If candidate <> _emptyIndex Then
                                _cursorState.MaxSize.Width = _mergedRanges(_rows(_rowOrder(candidate)).CellDetails(_columnOrder(_cursorState.MinHeight + 1)).MergeIndex).Range.StartRow
                                _cursorState.MaxSize.Height = _mergedRanges(_rows(_rowOrder(candidate)).CellDetails(_columnOrder(_cursorState.MinHeight + 1)).MergeIndex).Range.StartColumn

                                ' If the merged-range fallback lands on the same cell already held
                                ' in MinSize, MaxSize is cleared, so the two points are never left
                                ' equal.
                                If _cursorState.MinSize.Width = _cursorState.MaxSize.Width AndAlso _cursorState.MinSize.Height = _cursorState.MaxSize.Height Then
                                    _cursorState.MaxSize.Width = _emptyIndex
                                    _cursorState.MaxSize.Height = _emptyIndex
                                End If
                            End If
                        End If
                    End If
                End If
            ElseIf index = _cursorState.MinHeight Then
                _cursorState.MinHeight = _emptyIndex
                _cursorState.MaxSize.Width = _emptyIndex
                _cursorState.MaxSize.Height = _emptyIndex
            End If
        End If

        ' Storage is compacted by moving the last physical column into the freed slot instead of
        ' shifting. Example: _columnOrder {2,0,3,1} with index 1 removes physical 0. Physical 3
        ' moves into slot 0, the shift gives {2,3,1}, and the redirect below turns the 3 into 0,
        ' giving {2,0,1}.
        If physicalCol < _columnCount - 1 Then

            _columns(physicalCol) = _columns(_columnCount - 1)

            For row = 0 To _rowCount - 1

                _rows(row).CellDetails(physicalCol) = _rows(row).CellDetails(_columnCount - 1)

            Next

        End If

        For col = index To _columnCount - 2

            _columnOrder(col) = _columnOrder(col + 1)

        Next

        ' After the decrement, _columnCount equals the old last physical index, which is the value
        ' the search redirects. When the removed column was itself the last physical one, no entry
        ' matches and nothing changes.
        _columnCount -= 1

        For col = 0 To _columnCount - 1

            If _columnOrder(col) = _columnCount Then

                _columnOrder(col) = physicalCol

                Exit For

            End If

        Next

        ' ReDim takes an upper bound, so these arrays keep _columnCount + 1 slots, one more than
        ' the columns in use.
        ReDim Preserve _columns(_columnCount)

        ReDim Preserve _columnOrder(_columnCount)

        For row = 0 To _rowCount - 1

            ReDim Preserve _rows(row).CellDetails(_columnCount)

        Next

        ' _firstColumn and _fixedColumnCount count header and frozen columns, so the first scrollable
        ' column is _firstColumn + _fixedColumnCount. Removing a column in either block moves that
        ' start and forces the scroll bar back to its minimum.
        If index < _firstColumn Then

            _firstColumn -= 1

            _scrollLeftColumn = _firstColumn + _fixedColumnCount

            resetScroll = True

        ElseIf index < _firstColumn + _fixedColumnCount Then

            _fixedColumnCount -= 1

            _scrollLeftColumn = _firstColumn + _fixedColumnCount

            resetScroll = True

        End If

        If suppressSelection = False Then
            Dim selRange As New Global.RenteTia.CellRange
            Dim newRange As New Global.RenteTia.CellRange
            Dim newColumn As Integer

            newColumn = _currentColumn

            ' If the current column itself was removed, the cursor goes to the first visible
            ' column now at or after its position. If there is none, it goes to the nearest
            ' visible one to the left, not before _firstColumn, and then to -1. Otherwise the current
            ' column's position has dropped by one.
            If index <= _currentColumn Then
                ' The cursor stays on its position only when the column now there is visible. When
                ' index is left of the cursor, or the removed column was the last one, the ElseIf
                ' path steps one column left and walks further over hidden columns. A cursor at
                ' _firstColumn becomes -1.
                If index = _currentColumn AndAlso _currentColumn < _columnCount Then
                    If _columns(_columnOrder(_currentColumn)).IsHidden = True Then
                        For col = _currentColumn To _columnCount - 1
                            If _columns(_columnOrder(col)).IsHidden = False Then
                                Exit For
                            End If
                        Next
                        If col > _columnCount - 1 Then
                            If _currentColumn > _firstColumn Then
                                If _columns(_columnOrder(_currentColumn - 1)).IsHidden = True Then
                                    For col = _currentColumn - 1 To _firstColumn Step -1
                                        If _columns(_columnOrder(col)).IsHidden = False Then
                                            Exit For
                                        End If
                                    Next
                                    If col < _firstColumn Then
                                        newColumn = -1
                                    Else
                                        newColumn = col
                                    End If
                                Else
                                    newColumn = _currentColumn - 1
                                End If
                            Else
                                newColumn = -1
                            End If
                        Else
                            newColumn = col
                        End If
                    End If
                ElseIf _currentColumn > _firstColumn Then
                    If _columns(_columnOrder(_currentColumn - 1)).IsHidden = True Then
                        For col = _currentColumn - 1 To _firstColumn Step -1
                            If _columns(_columnOrder(col)).IsHidden = False Then
                                Exit For
                            End If
                        Next
                        If col < _firstColumn Then
                            newColumn = -1
                        Else
                            newColumn = col
                        End If
                    Else
                        newColumn = _currentColumn - 1
                    End If
                Else
                    newColumn = -1
                End If
            End If

            ' Ranges to the right of index shift left by one. A multi-column range containing
            ' index loses its last column, and a cursor on that old last column moves in with it.
            ' A single-column range made only of the removed column hands the cursor to
            ' SetCurrentCell, and the loop stops there.
            For Each selRange In _selectedRanges
                If index < selRange.FirstCol Then
                    selRange.FirstCol -= 1
                    selRange.LastCol -= 1
                ElseIf index >= selRange.FirstCol AndAlso index <= selRange.LastCol AndAlso selRange.LastCol > selRange.FirstCol Then
                    If newColumn = selRange.LastCol Then
                        newColumn -= 1
                    End If
                    selRange.LastCol -= 1
                ElseIf index = selRange.FirstCol AndAlso index = selRange.LastCol Then
                    SetCurrentCell(_currentRow, newColumn)
                    Exit For
                End If
            Next selRange

            ' Leave is raised for the old position and Enter for the new one, each under the same
            ' bounds guard, so an empty or out-of-range position raises nothing.
            If _currentColumn <> newColumn Then
                If Not _currentRow = _emptyIndex AndAlso Not _currentColumn = _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
                _currentColumn = newColumn
                If Not _currentRow = _emptyIndex AndAlso Not _currentColumn = _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
            End If
        End If

        ' The bars are refreshed for the new column count first. A removal inside the header or
        ' frozen block then resets the horizontal bar to its minimum, and the left scroll column
        ' is looked up in _columnMaximums by the bar's value.
        UpdateScrollBars()

        If HorizontalScrollEnabled = True Then
            If resetScroll = True Then
                _horizontalScrollBar.Value = _horizontalScrollBar.Mininum
            End If
            _scrollLeftColumn = _columnMaximums(_horizontalScrollBar.Value)
        End If

        If redraw = True AndAlso _autoRedraw = True Then

            RedrawGrid(True)

        End If

    End Sub

    ''' <summary>
    ''' start and count describe a block of display rows, start through start + count - 1.
    ''' keepSelection set to True leaves the current row and the selection ranges as they are.
    ''' </summary>
    Private Sub RemoveRows(ByVal start As Integer, ByVal count As Integer, ByVal keepSelection As Boolean)
        Dim row As Integer
        Dim col As Integer
        Dim idx As Integer

        Dim resetScroll As Boolean
        Dim physicalRow As Integer

        ' With HasNewRow, the last display row is a placeholder that is never removed. Asking to
        ' remove it only clears its captions from _firstColumn on.
        If HasNewRow = True Then
            If start = _rowCount - 1 Then
                If keepSelection = True Then
                    For col = _firstColumn To _columnCount - 1
                        _rows(_rowOrder(start)).CellDetails(_columnOrder(col)).Caption = Nothing
                    Next
                    If _autoRedraw = True Then
                        RedrawGrid(True)
                    End If
                Else
                    For col = _firstColumn To _columnCount - 1
                        _rows(_rowOrder(start)).CellDetails(_columnOrder(col)).Caption = Nothing
                    Next
                    ' At least two rows from _firstRow on means a data row exists above the
                    ' placeholder to take the cursor; otherwise the cursor is cleared to -1.
                    If _rowCount - _firstRow >= 2 Then
                        _currentRow = _rowCount - 2
                    Else
                        _currentRow = -1
                    End If
                    SetCurrentCell(_currentRow, _currentColumn)
                    If _autoRedraw = True Then
                        RedrawGrid(True)
                    End If

                    ' Editing is ended, and RowEnter and CellEnter are raised for the cell the
                    ' cursor moved to, under the usual bounds guard.
                    _editActive = False

                    If Not _currentRow = _emptyIndex AndAlso Not _currentColumn = _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                        RaiseEvent RowEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                        RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                    End If
                End If
                Exit Sub
            ElseIf start + count >= _rowCount Then
                ' A block that reaches the placeholder is trimmed to stop just above it. Example:
                ' _rowCount 10, start 7, count 5 gives count 2, so rows 7 and 8 go and placeholder
                ' 9 stays.
                count = _rowCount - start - 1
            End If
        End If

        ' A range entirely below the block shifts up by count. A block covering StartRow dissolves
        ' the range. A block strictly inside shrinks EndRow by count. A block covering EndRow but
        ' not StartRow truncates EndRow to start - 1. A range entirely above is untouched.
        ' Example: range 4-9 with start 6 and count 2 becomes 4-7.
        For idx = 0 To UBound(_mergedRanges, 1)
            If _mergedRanges(idx).IsAnchored = True Then
                If start < _mergedRanges(idx).Range.StartRow AndAlso start + count <= _mergedRanges(idx).Range.StartRow Then
                    _mergedRanges(idx).Range.StartRow -= count
                    _mergedRanges(idx).Range.EndRow -= count
                ElseIf start <= _mergedRanges(idx).Range.StartRow AndAlso start + count > _mergedRanges(idx).Range.StartRow Then
                    _mergedRanges(idx).IsAnchored = False

                    For row = _mergedRanges(idx).Range.StartRow To _mergedRanges(idx).Range.EndRow
                        For col = _mergedRanges(idx).Range.StartColumn To _mergedRanges(idx).Range.EndColumn
                            _rows(_rowOrder(row)).CellDetails(_columnOrder(col)).MergeIndex = -1
                        Next
                    Next
                ElseIf start > _mergedRanges(idx).Range.StartRow AndAlso start + count <= _mergedRanges(idx).Range.EndRow Then
                    _mergedRanges(idx).Range.EndRow -= count
                ElseIf start <= _mergedRanges(idx).Range.EndRow AndAlso start + count > _mergedRanges(idx).Range.EndRow Then
                    _mergedRanges(idx).Range.EndRow = start - 1
                End If
            End If
        Next idx

        ' Without a placeholder, count is clamped here, so the loop never reads past the last
        ' display row.
        If count > _rowCount - start Then count = _rowCount - start
        ' Each removed row first releases its style references. The physical row at the tail
        ' (_rowCount - 1 - row, still within the old count) is then moved into its slot, the order
        ' entry that pointed at that tail is redirected to the freed slot, and the removed
        ' position takes the tail index. After the loop, each removed position points at a tail
        ' slot that the count decrement discards.
        For row = 0 To count - 1
            physicalRow = _rowOrder(start + row)
            For col = 0 To _columnCount - 1
                _cellFormats(_rows(physicalRow).CellDetails(col).FormatIndex).BorderWeight -= 1
                If _rows(physicalRow).CellDetails(col).BorderIndex <> 0 Then CellStyles(_rows(physicalRow).CellDetails(col).BorderIndex).Weight -= 1
            Next

            If physicalRow < _rowCount - 1 - row Then
                _rows(physicalRow) = _rows(_rowCount - 1 - row)
            End If
            For idx = 0 To _rowCount - 1
                If _rowOrder(idx) = _rowCount - 1 - row Then
                    _rowOrder(idx) = physicalRow
                    _rowOrder(start + row) = _rowCount - 1 - row
                    Exit For
                End If
            Next idx
        Next row

        ' The shift closes the gap in display order. The entries left past the new count are not
        ' read as rows.
        For row = start To _rowCount - 1 - count
            _rowOrder(row) = _rowOrder(row + count)
        Next

        _rowCount -= count

        ' Spare capacity is trimmed only when it reaches twice _growthStep. Example: _growthStep
        ' 10, 50 allocated and 25 rows left give 35 allocated.
        If _allocatedRows - _rowCount >= 2 * _growthStep Then
            _allocatedRows = _rowCount + _growthStep

            ReDim Preserve _rows(_allocatedRows), _rowOrder(_allocatedRows)
        End If

        ' Rows before _firstRow and the _fixedRowCount rows after them are shrunk by however
        ' many removed rows fall in each. The first scrollable row is _firstRow +
        ' _fixedRowCount. Example: _firstRow 2, _fixedRowCount 3, start 1, count 3 gives
        ' _firstRow 1 and _fixedRowCount 1.
        If start < _firstRow Then
            If start + count <= _firstRow Then
                _firstRow -= count
            ElseIf start + count <= _firstRow + _fixedRowCount Then
                _fixedRowCount = _firstRow + _fixedRowCount - (start + count)
                _firstRow = start
            Else
                _firstRow = start
                _fixedRowCount = 0
            End If

            _scrollTopRow = _firstRow + _fixedRowCount
            resetScroll = True
        ElseIf start < _firstRow + _fixedRowCount Then
            If start + count <= _firstRow + _fixedRowCount Then
                _fixedRowCount -= count
            Else
                _fixedRowCount = start - _firstRow
            End If

            _scrollTopRow = _firstRow + _fixedRowCount
            resetScroll = True

        End If

        If keepSelection = False Then
            Dim selRange As New Global.RenteTia.CellRange
            Dim newRange As New Global.RenteTia.CellRange
            Dim merged As Boolean = False
            Dim mergedKey As String = ""
            Dim adjoining As Boolean = False
            Dim adjoiningKey As String = ""
            Dim newRow As Integer
            newRow = _currentRow
            ' If the current row was removed, the cursor goes to the first visible row at start or
            ' after it. If there is none, it goes to the nearest visible row above, not before
            ' _firstRow, and then to -1.
            If start <= _currentRow Then
                ' _rowCount is already reduced here. start < _rowCount means a row now sits at
                ' start to take the cursor, while start = _rowCount means the block was at the end
                ' and only rows above can take it.
                If _currentRow < start + count AndAlso start < _rowCount Then
                    If _rows(_rowOrder(start)).IsHidden = True Then
                        For row = start To _rowCount - 1
                            If _rows(_rowOrder(row)).IsHidden = False Then
                                Exit For
                            End If
                        Next

                        If row > _rowCount - 1 Then
                            If start > _firstRow Then
                                If _rows(_rowOrder(start - 1)).IsHidden = True Then
                                    For row = start - 1 To _firstRow Step -1
                                        If _rows(_rowOrder(row)).IsHidden = False Then
                                            Exit For
                                        End If
                                    Next

                                    If row < _firstRow Then
                                        newRow = -1
                                    Else
                                        newRow = row
                                    End If
                                Else
                                    newRow = start - 1
                                End If
                            Else
                                newRow = -1
                            End If
                        Else
                            newRow = row
                        End If
                    Else
                        newRow = start
                    End If
                ElseIf _currentRow < start + count AndAlso start = _rowCount Then
                    If start > _firstRow Then
                        If _rows(_rowOrder(start - 1)).IsHidden = True Then

                            For row = start - 1 To _firstRow Step -1
                                If _rows(_rowOrder(row)).IsHidden = False Then
                                    Exit For
                                End If
                            Next

                            If row < _firstRow Then
                                newRow = -1
                            Else
                                newRow = row
                            End If
                        Else
                            newRow = start - 1
                        End If
                    Else
                        newRow = -1
                    End If
                Else
                    ' A cursor below the removed block keeps its row, which has moved up by count.
                    newRow = _currentRow - count
                End If
            End If

            ' A cursor that would land on the placeholder moves to the row above it, or to -1. The
            ' range adjustments are then skipped.
            If HasNewRow = True AndAlso newRow = _rowCount - 1 Then
                If _rowCount - _firstRow >= 2 Then
                    newRow = _rowCount - 2
                Else
                    newRow = -1
                End If
                SetCurrentCell(newRow, _currentColumn)
            Else
                SortRowsByOrder(SortOrder.Ascending)

                For Each selRange In _selectedRanges

                    ' adjoining records a range that ends at start - 1, and merged records one
                    ' that now begins at start. When both are found, they are joined after the
                    ' loop.
                    If start > selRange.LastRow Then
                        If start - selRange.LastRow = 1 Then
                            adjoining = True
                            adjoiningKey = selRange.Label
                        End If

                    ElseIf start > selRange.FirstRow AndAlso start + count > selRange.LastRow Then
                        ' The block cuts off the tail of this range. A cursor inside the cut part
                        ' moves to start - 1, the range's new last row.
                        If newRow >= start AndAlso newRow <= selRange.LastRow Then
                            newRow = start - 1
                        End If
                        selRange.LastRow = start - 1
                        adjoining = True
                        adjoiningKey = selRange.Label

                    ElseIf start >= selRange.FirstRow AndAlso start + count <= selRange.LastRow Then
                        ' A cursor within count rows of the old LastRow is set to LastRow - count,
                        ' the range's new last row.
                        If newRow <= selRange.LastRow AndAlso selRange.LastRow - newRow < count Then
                            newRow = selRange.LastRow - count
                        End If
                        selRange.LastRow -= count

                    ElseIf start < selRange.FirstRow AndAlso start + count <= selRange.FirstRow Then
                        ' Ranges are keyed by Label, which is FirstRow as text, so a range whose
                        ' first row changes is re-added under its new key. The before argument
                        ' keeps its place in the collection, and the old key is then removed. A
                        ' range already holding the new key is dropped first, since a Collection
                        ' rejects duplicate keys.
                        newRange = New Global.RenteTia.CellRange
                        newRange.FirstRow = selRange.FirstRow - count
                        newRange.LastRow = selRange.LastRow - count
                        newRange.FirstCol = selRange.FirstCol
                        newRange.LastCol = selRange.LastCol
                        newRange.Label = CStr(newRange.FirstRow)
                        If start = newRange.FirstRow Then
                            merged = True
                            mergedKey = newRange.Label
                        End If
                        If _selectedRanges.Contains(newRange.Label) = True Then
                            _selectedRanges.Remove(newRange.Label)
                        End If
                        _selectedRanges.Add(newRange, newRange.Label, selRange.Label, Nothing)
                        _selectedRanges.Remove(selRange.Label)

                    ElseIf start < selRange.FirstRow AndAlso start + count <= selRange.LastRow Then
                        ' A block that cuts the head of a range leaves the range starting at
                        ' start, so this case always sets merged.
                        newRange = New Global.RenteTia.CellRange
                        newRange.FirstRow = start
                        newRange.LastRow = selRange.LastRow - count
                        newRange.FirstCol = selRange.FirstCol
                        newRange.LastCol = selRange.LastCol
                        newRange.Label = CStr(newRange.FirstRow)
                        If start = newRange.FirstRow Then
                            merged = True
                            mergedKey = newRange.Label
                        End If
                        If _selectedRanges.Contains(newRange.Label) = True Then
                            _selectedRanges.Remove(newRange.Label)
                        End If
                        _selectedRanges.Add(newRange, newRange.Label, selRange.Label, Nothing)
                        _selectedRanges.Remove(selRange.Label)

                    ElseIf start <= selRange.FirstRow AndAlso start + count > selRange.LastRow Then
                        ' The last remaining range is not removed but replaced through
                        ' SetCurrentCell.
                        If _selectedRanges.Count > 1 Then
                            _selectedRanges.Remove(selRange.Label)
                        Else
                            SetCurrentCell(newRow, _currentColumn)
                        End If
                    End If
                Next selRange
                ' Example: ranges 2-4 and 8-9 with start 5 and count 3. The first ends at start -
                ' 1, so it is adjoining under "2". The second becomes 5-6 under "5" and is merged.
                ' Joining makes range "2" cover 2-6 and removes "5".
                If adjoining = True Then

                    If merged = True Then
                        _selectedRanges.Item(adjoiningKey).LastRow = _selectedRanges.Item(mergedKey).LastRow
                        _selectedRanges.Remove(mergedKey)
                    End If
                End If
            End If

            ' CellLeave and LeaveCell see the old row, and EnterCell and CellEnter see the new
            ' one, so the order of these four calls matters.
            If Not _currentRow = newRow Then
                If Not _currentRow = _emptyIndex AndAlso Not _currentColumn = _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
                LeaveCell(_currentRow, _currentColumn, False)
                _currentRow = newRow
                EnterCell(_currentRow, _currentColumn)
                If Not _currentRow = _emptyIndex AndAlso Not _currentColumn = _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
            End If
        End If

        If HasNewRow = True Then
            For col = _firstColumn To _columnCount - 1
                _rows(_rowOrder(_rowCount - 1)).CellDetails(_columnOrder(col)).Caption = Nothing
            Next
        End If

        ' This mirrors the horizontal case: a change in the header or frozen rows resets the bar
        ' to its minimum, and _scrollTopRow is looked up in _scrollRowMap by the bar's value.
        UpdateScrollBars()

        If VerticalScrollEnabled = True Then
            If resetScroll = True Then
                _verticalScrollBar.Value = _verticalScrollBar.Mininum
            End If
            _scrollTopRow = _scrollRowMap(_verticalScrollBar.Value)
        End If

        If _autoRedraw = True Then
            RedrawGrid(True)
        End If
    End Sub


    ''' <summary>
    ''' Splits rows from _firstRow up to the last data row into runs of equal caption in
    ''' groupColumn and sorts each run of two or more rows by sortColumn in that column's own
    ''' SortOrder. On the last row, an unchanged caption extends the run to include it.
    ''' </summary>
    Private Sub SortColumnGroups(ByVal groupColumn As Integer, ByVal sortColumn As Integer)
        Dim row As Integer
        Dim groupStart As Integer = _firstRow
        ' lastRow leaves out the placeholder when HasNewRow is set.
        Dim lastRow As Integer = CType(IIf(HasNewRow = False, _rowCount - 1, _rowCount - 2), Integer)
        Dim changed As Boolean
        Dim previous As String = ""

        ' Example with _firstRow 0 and captions A, A, B, B: row 2 changes, so rows 0-1 are sorted
        ' and a new run starts at 2. Row 3 is last and unchanged, so rows 2-3 are sorted. A
        ' changed last row forms a run of one and is left alone.
        For row = _firstRow To lastRow
            changed = Not _rows(_rowOrder(row)).CellDetails(_columnOrder(groupColumn)).Caption = previous
            If changed = True OrElse row = lastRow Then
                If row > _firstRow Then
                    If row - groupStart > 1 OrElse (row = lastRow AndAlso changed = False) Then

                        If row = lastRow AndAlso changed = False Then

                            SortSegmentByType(groupStart, row, sortColumn, _columns(_columnOrder(sortColumn)).SortOrder)
                        Else

                            SortSegmentByType(groupStart, row - 1, sortColumn, _columns(_columnOrder(sortColumn)).SortOrder)
                        End If
                    End If
                    groupStart = row
                End If
                previous = _rows(_rowOrder(row)).CellDetails(_columnOrder(groupColumn)).Caption
            End If
        Next row
    End Sub


    ''' <summary>
    ''' Date and numeric columns first split the segment into captions that don't parse and captions
    ''' that do, then sort only the parsing block. Ascending order puts the non-parsing rows first,
    ''' and descending order puts them last. Text types skip sorting when every caption in the
    ''' segment is empty.
    ''' </summary>
    Private Sub SortSegmentByType(ByVal first As Integer, ByVal last As Integer, ByRef sortColumn As Integer, ByVal order As SortOrder)
        Dim i As Integer
        Dim j As Integer
        Dim boundary As Integer
        Dim isEmpty As Boolean

        Select Case _columns(_columnOrder(sortColumn)).SortType
            Case SortType.ByBoolean
                SortBooleanSegment(first, last, sortColumn, order)
            Case SortType.ByDate
                boundary = last
                If order = SortOrder.Ascending Then
                    ' For each parsing row at i, the inner scan looks down from boundary for a
                    ' non-parsing row to swap with it, and boundary then marks where placed rows
                    ' begin.
                    For i = first To last
                        If IsDate(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption) = True Then
                            For j = boundary To i + 1 Step -1
                                If IsDate(_rows(_rowOrder(j)).CellDetails(_columnOrder(sortColumn)).Caption) = False Then
                                    SwapColumns(_rowOrder(i), _rowOrder(j))
                                    boundary = j - 1
                                    Exit For
                                End If
                            Next
                            ' When the inner For runs out, j ends at i. Every row from i to last
                            ' then parses and i is the first of that block. If no row parses, i
                            ' ends at last + 1 and nothing is sorted.
                            If j < i + 1 Then Exit For
                        End If
                    Next
                    If i < last Then
                        SortDateSegment(i, last, sortColumn, order)
                    End If
                Else
                    For i = first To last
                        If IsDate(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption) = False Then
                            For j = boundary To i + 1 Step -1
                                If IsDate(_rows(_rowOrder(j)).CellDetails(_columnOrder(sortColumn)).Caption) = True Then
                                    SwapColumns(_rowOrder(i), _rowOrder(j))
                                    boundary = j - 1
                                    Exit For
                                End If
                            Next
                            If j < i + 1 Then Exit For
                        End If
                    Next
                    ' In descending order, i stops at the first non-parsing row with only
                    ' non-parsing rows after it. If every row parses, i ends at last + 1 and the
                    ' whole segment is sorted.
                    If first < i - 1 Then
                        SortDateSegment(first, i - 1, sortColumn, order)
                    End If
                End If
            Case SortType.ByNumeric
                ' Example, ascending, with captions "7", "a", "3", "b": "7" swaps with "b", giving
                ' "b", "a", "3", "7". At i = 2 no non-numeric row remains, so only rows 2-3 go to
                ' QuickSortNumeric.
                boundary = last
                If order = SortOrder.Ascending Then
                    For i = first To last
                        If IsNumeric(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption) = True Then
                            For j = boundary To i + 1 Step -1
                                If IsNumeric(_rows(_rowOrder(j)).CellDetails(_columnOrder(sortColumn)).Caption) = False Then
                                    SwapColumns(_rowOrder(i), _rowOrder(j))
                                    boundary = j - 1
                                    Exit For
                                End If
                            Next
                            If j < i + 1 Then Exit For
                        End If
                    Next
                    If i < last Then
                        QuickSortNumeric(i, last, sortColumn, order)
                    End If
                Else
                    For i = first To last
                        If IsNumeric(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption) = False Then
                            For j = boundary To i + 1 Step -1
                                If IsNumeric(_rows(_rowOrder(j)).CellDetails(_columnOrder(sortColumn)).Caption) = True Then
                                    SwapColumns(_rowOrder(i), _rowOrder(j))
                                    boundary = j - 1
                                    Exit For
                                End If
                            Next
                            If j < i + 1 Then Exit For
                        End If
                    Next
                    If first < i - 1 Then
                        QuickSortNumeric(first, i - 1, sortColumn, order)
                    End If
                End If
            Case SortType.ByStringNoCase
                ' Len of a Nothing caption is 0, so all-empty segments are left as they are.
                isEmpty = True
                For i = first To last
                    If Len(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption) <> 0 Then
                        isEmpty = False
                        Exit For
                    End If
                Next
                If isEmpty = False Then
                    QuickSortTextIgnoreCase(first, last, sortColumn, order)
                End If
            Case Else
                isEmpty = True
                For i = first To last
                    If Len(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption) <> 0 Then
                        isEmpty = False
                        Exit For
                    End If
                Next
                If isEmpty = False Then
                    QuickSortText(first, last, sortColumn, order)
                End If
        End Select
    End Sub


    ''' <summary>
    ''' Callers pass _rowOrder elements ByRef, so sorting changes only the display order while the
    ''' row data stays in its physical slots.
    ''' </summary>
    Private Sub SwapColumns(ByRef first As Integer, ByRef second As Integer)
        _swapValue = first
        first = second
        second = _swapValue
    End Sub


    ''' <summary>
    ''' Only a caption equal to "True", ignoring case, counts as true, and any other caption, empty
    ''' included, counts as false. Ascending order swaps each true row found from the front with the
    ''' lowest-placed non-true row below upper. Example: "True", "no", "True", "x" becomes "x",
    ''' "no", "True", "True". Descending order mirrors this from the back.
    ''' </summary>
    Private Sub SortBooleanSegment(ByVal first As Integer, ByVal last As Integer, ByRef sortColumn As Integer, ByVal order As SortOrder)
        Dim i As Integer
        Dim j As Integer
        Dim upper As Integer
        Dim lower As Integer
        If first >= last Then Exit Sub
        If order = SortOrder.Ascending Then
            upper = last
            For i = first To last
                If String.Equals(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption, "True", StringComparison.OrdinalIgnoreCase) Then
                    For j = upper To i + 1 Step -1
                        If String.Equals(_rows(_rowOrder(j)).CellDetails(_columnOrder(sortColumn)).Caption, "True", StringComparison.OrdinalIgnoreCase) = False Then
                            SwapColumns(_rowOrder(i), _rowOrder(j))
                            upper = j - 1
                            Exit For
                        End If
                    Next
                    ' j <= i + 1 means either no non-true row is left past i or the partner was i
                    ' + 1. In both cases every row after i is true.
                    If j <= i + 1 Then Exit For
                End If
            Next
        Else
            lower = first
            For i = last To first Step -1
                If String.Equals(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption, "True", StringComparison.OrdinalIgnoreCase) Then
                    For j = lower To i - 1
                        If String.Equals(_rows(_rowOrder(j)).CellDetails(_columnOrder(sortColumn)).Caption, "True", StringComparison.OrdinalIgnoreCase) = False Then
                            SwapColumns(_rowOrder(i), _rowOrder(j))
                            lower = j + 1
                            Exit For
                        End If
                    Next
                    ' The mirror test: every row before i is already true, so the scan can stop.
                    If j >= i - 1 Then Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Partitions around the date of the middle row, with scans from both ends that swap misplaced
    ''' rows until they cross, then sorts both sides recursively. The j &lt;= middle test only
    ''' chooses which side is sorted first. Every caption from first to last must convert with
    ''' CDate, which the IsDate split in SortSegmentByType arranges.
    ''' </summary>
    Private Sub SortDateSegment(ByVal first As Integer, ByVal last As Integer, ByRef sortColumn As Integer, ByVal order As SortOrder)
        Dim i As Integer
        Dim j As Integer
        Dim middle As Integer
        Dim pivot As Date

        If first >= last Then Exit Sub

        i = first
        j = last

        middle = (first + last) \ 2
        pivot = CDate(_rows(_rowOrder(middle)).CellDetails(_columnOrder(sortColumn)).Caption)
        If order = SortOrder.Ascending Then
            Do
                ' Rows equal to the pivot stop both scans and are swapped too, which keeps the
                ' scans inside the segment and spreads runs of equal dates over both sides.
                Do While CDate(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption) < pivot
                    i = i + 1
                Loop

                Do While CDate(_rows(_rowOrder(j)).CellDetails(_columnOrder(sortColumn)).Caption) > pivot
                    j = j - 1
                Loop

                If i <= j Then
                    SwapColumns(_rowOrder(i), _rowOrder(j))
                    i = i + 1
                    j = j - 1
                End If
            Loop While i <= j
        Else
            Do
                Do While CDate(_rows(_rowOrder(i)).CellDetails(_columnOrder(sortColumn)).Caption) > pivot
                    i = i + 1
                Loop

                Do While CDate(_rows(_rowOrder(j)).CellDetails(_columnOrder(sortColumn)).Caption) < pivot
                    j = j - 1
                Loop

                If i <= j Then
                    SwapColumns(_rowOrder(i), _rowOrder(j))
                    i = i + 1
                    j = j - 1
                End If
            Loop While i <= j
        End If

        ' After the crossing, j < i. Rows first..j and i..last are the two sides, and any rows
        ' between them already equal the pivot.
        If j <= middle Then

            SortDateSegment(first, j, sortColumn, order)

            SortDateSegment(i, last, sortColumn, order)
        Else

            SortDateSegment(i, last, sortColumn, order)

            SortDateSegment(first, j, sortColumn, order)
        End If

    End Sub


End Class
