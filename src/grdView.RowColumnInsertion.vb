' Keeps the grid's row and column storage in step when rows and columns are inserted or removed,
' and turns the separator settings into their text. Physical rows live in _rows and columns in
' _columns, while _rowOrder and _columnOrder map each display position to a physical index, so an
' insert appends storage and only shifts the order array. Each cell's FormatIndex and BorderIndex
' count as references in _cellFormats and CellStyles, and every insert and removal keeps those
' counts balanced. Merged ranges and the keyed selection collection hold display positions, so
' each operation shifts, stretches or shrinks them. The current cell is then moved with leave and
' enter events, the scrollbars are recomputed, and the grid is redrawn when both the caller and
' _autoRedraw allow it.
Partial Public Class grdView
    Inherits Control

#Region " Internal Variables "

    ' Default cell font.
    Private _cellFont As Font

    ' Row and column counts.

    ' First rows and columns.

    ' Selection settings.
    Private _extendToLastRow As Boolean
    ''' <summary>
    ''' Read by InsertRow: with a pending click and last-row extension, a multi-select Free
    ''' selection is stretched like a column selection when rows are added.
    ''' </summary>
    Private _multiSelect As Boolean
    ''' <summary>
    ''' Chooses how InsertRow rebuilds the selection. ByColumn collapses it into one group over all
    ''' data rows. ByRow and ListBox make InsertColumn stretch groups across every column.
    ''' </summary>
    Private _selectionMode As SelectionMode

    ' Default appearance and sizes.
    Private _cellBackColor As Color
    ''' <summary>
    ''' Used together with _cellBackColor for a column inserted at display position 0, which has no
    ''' left neighbour to copy from.
    ''' </summary>
    Private _cellForeColor As Color
    ''' <summary>
    ''' Drives the row buffer size. InsertRow grows the buffer to _rowCount + _growthStep + 1 when
    ''' it is full, and RemoveRow trims it back once the unused slack reaches twice this value.
    ''' </summary>
    Private _growthStep As Integer
    ''' <summary>
    ''' Height given to a row inserted at display position 0. Rows inserted elsewhere copy the value
    ''' from the row above.
    ''' </summary>
    Private _defaultRowHeight As Integer
    ''' <summary>
    ''' Value stored in Height for a column inserted at display position 0. Other inserted columns
    ''' copy Height from their left neighbour.
    ''' </summary>
    Private _defaultColumnWidth As Integer
    Private _highlightMode As HighLightMode

    ' Current row and column.
    Private _currentRow As Integer
    ''' <summary>
    ''' Display position of the current column; -1 is used for no current cell, as with _currentRow.
    ''' </summary>
    Private _currentColumn As Integer

    ' Separators.
    Private _dateSeparator As DateSeparator
    ''' <summary>
    ''' Filled only by ApplyDateSeparator from _dateSeparator.
    ''' </summary>
    Private _dateSeparatorText As String
    Private _decimalSeparator As DecimalSeparator
    ''' <summary>
    ''' Filled only by ApplyDecimalSeparator from _decimalSeparator.
    ''' </summary>
    Private _decimalSeparatorText As String

    ' Miscellaneous settings.
    Private _editState As EditState
    ''' <summary>
    ''' Holds CellRange groups keyed by Label, which these methods set to the group's first row. The
    ''' key therefore changes whenever a group's first row moves.
    ''' </summary>
    Private _selectedRanges As Collection
    ''' <summary>
    ''' Upper bound used when resizing _rows and _rowOrder. Both arrays hold _allocatedRows + 1
    ''' slots, so _rowCount may equal it only just before a grow.
    ''' </summary>
    Private _allocatedRows As Integer
    Private _clickPending As Boolean
    ''' <summary>
    ''' InsertColumn shifts its stored positions right when a column is inserted at or left of them.
    ''' </summary>
    Private _cursorState As SelectionState
    Private _editActive As Boolean

    ' Storage.
    ''' <summary>
    ''' BorderWeight counts the cells that reference each entry through FormatIndex.
    ''' </summary>
    Private _cellFormats() As CellStyle
    ''' <summary>
    ''' A cell's MergeIndex holds an index into this array, or -1 when the cell is not merged.
    ''' </summary>
    Private _mergedRanges() As MergedRange
    ''' <summary>
    ''' Weight counts the cells that reference each entry through BorderIndex; index 0 means none.
    ''' </summary>
    Private CellStyles() As BorderStyles

    ' Defaults.
    Private ReadOnly _defaultTextAlignment As TextAlignment
    Private ReadOnly _defaultPictureAlignment As PictureAlignment
    Private ReadOnly _defaultEditMask As EditMask
    Private ReadOnly _defaultFormat As String
    Private ReadOnly _defaultBorder As Short
    Private ReadOnly _defaultIndent As Integer
    Private ReadOnly _defaultWordWrap As Boolean
    ''' <summary>
    ''' Compared with the current row and column before CellLeave, CellEnter and RowEnter are
    ''' raised, so that no event carries an empty position.
    ''' </summary>
    Private ReadOnly _emptyIndex As Integer

#End Region ' Internal Variables

#Region " Quick functions definitions "

#Region " Separators "

    ''' <summary>
    ''' Maps the _dateSeparator choice to its text. For System the text comes from GetDefaultInfo.
    ''' Any other value leaves _dateSeparatorText unchanged, so this must run after each change of
    ''' _dateSeparator.
    ''' </summary>
    Private Sub ApplyDateSeparator()

        Select Case _dateSeparator
            Case RenteTia.DateSeparator.Dash
                _dateSeparatorText = "-"
            Case RenteTia.DateSeparator.Slash
                _dateSeparatorText = "/"
            Case RenteTia.DateSeparator.Dot
                _dateSeparatorText = "."
            Case RenteTia.DateSeparator.System
                _dateSeparatorText = GetDefaultInfo(29)
        End Select

    End Sub

    ''' <summary>
    ''' Same mapping for the decimal separator, with the System text taken from GetDefaultInfo.
    ''' Unmatched values leave _decimalSeparatorText as it was.
    ''' </summary>
    Private Sub ApplyDecimalSeparator()

        Select Case _decimalSeparator
            Case RenteTia.DecimalSeparator.Dot
                _decimalSeparatorText = "."
            Case RenteTia.DecimalSeparator.Comma
                _decimalSeparatorText = ","
            Case RenteTia.DecimalSeparator.System
                _decimalSeparatorText = GetDefaultInfo(14)
        End Select

    End Sub

#End Region ' Separators

#Region " Row Related "

    ''' <summary>
    ''' Adds one physical row at index _rowCount and splices it into _rowOrder at the requested
    ''' display position. It copies formats from the row above, fills captions from tab-separated
    ''' text, then fixes merged ranges, the selection, the current cell, the scrollbars and the
    ''' drawing. skipSelection leaves the selection alone except for whole-column stretching when
    ''' redraw is set. keepPosition lets a row land after the trailing new-row entry.
    ''' </summary>
    Private Sub InsertRow(ByVal rowText As String, _
                Optional ByVal position As Integer = -1, _
                Optional ByVal keepPosition As Boolean = False, _
                Optional ByVal skipSelection As Boolean = False, _
                Optional ByVal redraw As Boolean = True)

        ' Allocate room for extra rows.
        If _rowCount = _allocatedRows Then
            ' Example: count 10 equals allocation 10 and the step is 5. The allocation becomes 16,
            ' so both arrays get 17 slots. The grow happens before any index at _rowCount is
            ' written.
            _allocatedRows = _rowCount + _growthStep + 1
            ReDim Preserve _rows(_allocatedRows)
            ReDim Preserve _rowOrder(_allocatedRows)
        End If

        ' With a trailing new-row entry, an out-of-range position is redirected to that entry's
        ' position. The inserted row then lands above it. Example: with 5 rows and position -1,
        ' the row is inserted at 4 and the new-row entry moves to 5.
        If Not keepPosition AndAlso HasNewRow Then
            If position < 0 OrElse position >= _rowCount Then
                position = _rowCount - 1
            End If
        End If

        ' Insert row at the given position if it's a valid one, after the last row otherwise.
        Dim Pos, Idx, Col As Integer
        If position >= 0 AndAlso position < _rowCount Then
            ' Opens a slot at position by shifting order entries down. Example: order [0,1,2] with
            ' insert at 1 becomes [0,1,1,2] here, then [0,3,1,2] once the new physical index 3 is
            ' stored.
            For Pos = _rowCount To position + 1 Step -1
                _rowOrder(Pos) = _rowOrder(Pos - 1)
            Next Pos
            Pos = position
        Else
            Pos = _rowCount
        End If
        ' The new physical row is always the next unused slot. Existing physical rows never move
        ' on insert.
        _rowOrder(Pos) = _rowCount
        _rowCount = _rowCount + 1

        ' Copy the previous row into the inserted row if there is one, or initialize it.
        If Pos > 0 Then
            ' Copies the height of the row displayed above, not of the physical row before it.
            _rows(_rowOrder(Pos)).Width = _rows(_rowOrder(Pos - 1)).Width
            _rows(_rowOrder(Pos)).IsHidden = False
            _rows(_rowOrder(Pos)).IsMerged = False
            _rows(_rowOrder(Pos)).Caption = ""
            _rows(_rowOrder(Pos)).Description = ""
            ' ReDim without Preserve discards whatever a reused slot held from an earlier, trimmed
            ' row, so every cell starts fresh.
            ReDim _rows(_rowOrder(Pos)).CellDetails(_columnCount)
            For Col = 0 To _columnCount - 1
                _rows(_rowOrder(Pos)).CellDetails(Col).MergeIndex = -1
                _rows(_rowOrder(Pos)).CellDetails(Col).ImageIndex = -1
                ' Each cell inherits the format of the cell above it in the same physical column.
                Idx = _rows(_rowOrder(Pos - 1)).CellDetails(Col).FormatIndex
                _rows(_rowOrder(Pos)).CellDetails(Col).FormatIndex = Idx
                ' BorderWeight counts the cells that use a format through FormatIndex. Every increment
                ' here must be matched by the decrement in RemoveRow.
                _cellFormats(Idx).BorderWeight = _cellFormats(Idx).BorderWeight + 1
                Idx = _rows(_rowOrder(Pos - 1)).CellDetails(Col).BorderIndex
                ' BorderIndex 0 means no border style and is not counted; a fresh CellDetails array
                ' already holds 0.
                If Idx <> 0 Then
                    _rows(_rowOrder(Pos)).CellDetails(Col).BorderIndex = Idx
                    CellStyles(Idx).Weight = CellStyles(Idx).Weight + 1
                End If
            Next Col
        Else
            _rows(_rowOrder(Pos)).Width = _defaultRowHeight
            _rows(_rowOrder(Pos)).IsHidden = False
            _rows(_rowOrder(Pos)).IsMerged = False
            _rows(_rowOrder(Pos)).Caption = ""
            _rows(_rowOrder(Pos)).Description = ""
            ' Fetched once and shared by every cell of the row. Each cell adds one to its count.
            Idx = GetDefaultFormatIndex()
            ReDim _rows(_rowOrder(Pos)).CellDetails(_columnCount)
            For Col = 0 To _columnCount - 1
                _rows(_rowOrder(Pos)).CellDetails(Col).MergeIndex = -1
                _rows(_rowOrder(Pos)).CellDetails(Col).ImageIndex = -1
                _rows(_rowOrder(Pos)).CellDetails(Col).FormatIndex = Idx
                _cellFormats(Idx).BorderWeight = _cellFormats(Idx).BorderWeight + 1
            Next Col
        End If

        ' If data is supplied, transfer it to the row's columns.
        If Len(rowText) > 0 Then
            ' Fields are assigned by display column through _columnOrder. Extra fields beyond
            ' _columnCount are ignored, and missing trailing fields leave captions unset.
            Dim Cells() As String = Split(rowText, vbTab, -1, CompareMethod.Text)
            For Col = 0 To UBound(Cells)
                If Col >= _columnCount Then Exit For
                _rows(_rowOrder(Pos)).CellDetails(_columnOrder(Col)).Caption = Cells(Col)
            Next Col
            Erase Cells
        End If

        ' Shift the merged ranges below the inserted row, and extend the ones it falls into.
        For Idx = 0 To UBound(_mergedRanges)
            If _mergedRanges(Idx).IsAnchored Then
                ' Ranges hold display positions. An insert at or above a range's first row moves
                ' the range down. An insert inside it, below the first row, lengthens it and joins
                ' the new cells to the merge by setting MergeIndex to the range index. An insert just
                ' below the last row stays outside.
                If Pos <= _mergedRanges(Idx).Range.StartRow Then
                    _mergedRanges(Idx).Range.StartRow = _mergedRanges(Idx).Range.StartRow + 1
                    _mergedRanges(Idx).Range.EndRow = _mergedRanges(Idx).Range.EndRow + 1
                ElseIf Pos > _mergedRanges(Idx).Range.StartRow AndAlso Pos <= _mergedRanges(Idx).Range.EndRow Then
                    _mergedRanges(Idx).Range.EndRow = _mergedRanges(Idx).Range.EndRow + 1
                    For Col = _mergedRanges(Idx).Range.StartColumn To _mergedRanges(Idx).Range.EndColumn
                        _rows(_rowOrder(Pos)).CellDetails(_columnOrder(Col)).MergeIndex = Idx
                    Next Col
                End If
            End If
        Next Idx

        ' Selection handling runs only when the caller has not asked to skip it.
        If Not skipSelection Then

            ' Update selection.
            Dim Grp As New RenteTia.CellRange
            Dim NewGroup As New RenteTia.CellRange
            Dim NewRowPos As Integer = _currentRow
            ' An insert at or above the current row pushes the current row down one so that it
            ' stays on the same data.
            If Pos <= _currentRow Then NewRowPos = _currentRow + 1
            ' When the new-row entry is the only row past _firstRow, there is no data row to
            ' select, so the current cell is cleared.
            If HasNewRow AndAlso _rowCount = _firstRow + 1 Then
                NewRowPos = -1
                SetCurrentCell(NewRowPos, _currentColumn)
            ElseIf _currentRow = -1 AndAlso _rowCount > _firstRow Then
                NewRowPos = _firstRow
                SetCurrentCell(NewRowPos, _currentColumn)
            ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                ' A column selection is rebuilt as one group over all data rows, keeping the
                ' column bounds of the first group. This way the inserted row is included.
                If _selectedRanges.Count > 0 Then
                    NewGroup.Label = _firstRow
                    NewGroup.FirstRow = _firstRow
                    NewGroup.LastRow = _rowCount - 1
                    NewGroup.FirstCol = _selectedRanges.Item(1).FirstCol
                    NewGroup.LastCol = _selectedRanges.Item(1).LastCol
                    _selectedRanges.Clear()
                    _selectedRanges.Add(NewGroup, NewGroup.Label)
                End If
            Else
                ' Groups starting at or below the insert are re-keyed under their new first row.
                ' Each is added before its old key, which keeps the collection order, and then the
                ' old entry is dropped. An existing entry with the new key is removed first,
                ' because Collection.Add rejects duplicate keys.
                For Each Grp In _selectedRanges
                    If Pos <= Grp.FirstRow Then
                        ' Copy and shift.
                        NewGroup = New RenteTia.CellRange
                        NewGroup.FirstRow = Grp.FirstRow + 1
                        NewGroup.LastRow = Grp.LastRow + 1
                        NewGroup.FirstCol = Grp.FirstCol
                        NewGroup.LastCol = Grp.LastCol
                        NewGroup.Label = NewGroup.FirstRow
                        If _selectedRanges.Contains(NewGroup.Label) Then
                            _selectedRanges.Remove(NewGroup.Label)
                        End If
                        _selectedRanges.Add(NewGroup, NewGroup.Label, Grp.Label)
                        _selectedRanges.Remove(Grp.Label)
                    ElseIf Pos > Grp.FirstRow AndAlso Pos <= Grp.LastRow AndAlso Grp.FirstRow <> Grp.LastRow Then
                        ' Modify.
                        Grp.LastRow = Grp.LastRow + 1
                    End If
                Next Grp
            End If
            ' The current cell only changes when the shift moved it. Events are raised only for
            ' positions inside the grid, while LeaveCell and EnterCell are called in either case.
            If _currentRow <> NewRowPos Then
                If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
                LeaveCell(_currentRow, _currentColumn, False)
                _currentRow = NewRowPos
                EnterCell(_currentRow, _currentColumn)
                If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
            End If

        ElseIf redraw Then

            ' Update selection for whole-column selections.
            If _selectedRanges.Count > 0 AndAlso (_selectionMode = RenteTia.SelectionMode.ByColumn OrElse _
            (_selectionMode = RenteTia.SelectionMode.Free AndAlso _clickPending AndAlso _extendToLastRow AndAlso _multiSelect AndAlso _highlightMode <> HighLightMode.Never)) Then
                Dim NewGroup As New RenteTia.CellRange
                NewGroup.Label = _firstRow
                NewGroup.FirstRow = _firstRow
                NewGroup.LastRow = _rowCount - 1
                NewGroup.FirstCol = _selectedRanges.Item(1).FirstCol
                NewGroup.LastCol = _selectedRanges.Item(1).LastCol
                _selectedRanges.Clear()
                _selectedRanges.Add(NewGroup, NewGroup.Label)
            End If

        End If

        ' Update scrollbars, and redraw if requested.
        UpdateScrollBars()
        ' UpdateScrollBars runs even without a redraw, so scroll ranges follow _rowCount.
        If redraw AndAlso _autoRedraw Then RedrawGrid(True)

    End Sub

    ''' <summary>
    ''' Removes the row at a display position. A trailing new-row entry is cleared instead of
    ''' removed unless forceRemove is set. The method releases format and border counts, fixes
    ''' merged ranges, compacts storage by moving the last physical row into the freed slot, adjusts
    ''' the first and fixed rows, then updates the selection, the current cell and the scroll
    ''' position.
    ''' </summary>
    Private Sub RemoveRow(ByVal position As Integer, _
              Optional ByVal forceRemove As Boolean = False, _
              Optional ByVal updateSelection As Boolean = True, _
              Optional ByVal redraw As Boolean = True)

        Dim Col, Row, Idx, RowIdx As Integer
        Dim ScrollReset As Boolean

        ' If the row is the last one, and the sheet has a new row,
        ' clear the current row's cells and do not remove it.
        If Not forceRemove AndAlso HasNewRow AndAlso position = _rowCount - 1 Then
            ' Captions are cleared only from _firstColumn onwards. Format and border counts are
            ' untouched because the row stays.
            For Col = _firstColumn To _columnCount - 1
                _rows(_rowOrder(position)).CellDetails(_columnOrder(Col)).Caption = Nothing
            Next Col
            If _rowCount - _firstRow >= 2 Then
                _currentRow = _rowCount - 2
            Else
                _currentRow = -1
            End If
            SetCurrentCell(_currentRow, _currentColumn)
            If _autoRedraw Then RedrawGrid(True)
            _editActive = False
            _editState.IsSorted = True
            ' Raise appropriate events.
            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                RaiseEvent RowEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If
            ' Do not proceed further.
            Exit Sub
        End If

        ' Initialize variables.
        RowIdx = _rowOrder(position)

        ' Release the formats used by the row's cells.
        For Col = 0 To _columnCount - 1
            ' Releases one reference per cell, balancing the increments made by InsertRow and
            ' InsertColumn.
            _cellFormats(_rows(RowIdx).CellDetails(Col).FormatIndex).BorderWeight = _cellFormats(_rows(RowIdx).CellDetails(Col).FormatIndex).BorderWeight - 1
            If _rows(RowIdx).CellDetails(Col).BorderIndex <> 0 Then
                CellStyles(_rows(RowIdx).CellDetails(Col).BorderIndex).Weight = CellStyles(_rows(RowIdx).CellDetails(Col).BorderIndex).Weight - 1
            End If
        Next Col

        ' Shift any merge groups' limits if needed, and remove them
        ' if the one to remove is their upper limit.
        For Idx = 0 To UBound(_mergedRanges)
            ' Removing a row above a range moves it up. Removing a row below its first row but
            ' within it shortens the range by one.
            If _mergedRanges(Idx).IsAnchored Then
                If position < _mergedRanges(Idx).Range.StartRow Then
                    _mergedRanges(Idx).Range.StartRow = _mergedRanges(Idx).Range.StartRow - 1
                    _mergedRanges(Idx).Range.EndRow = _mergedRanges(Idx).Range.EndRow - 1
                ElseIf position = _mergedRanges(Idx).Range.StartRow Then
                    ' Removing a range's first row dissolves it: the range is unanchored and every
                    ' cell's MergeIndex is reset while the rows are still in place.
                    _mergedRanges(Idx).IsAnchored = False
                    For Row = _mergedRanges(Idx).Range.StartRow To _mergedRanges(Idx).Range.EndRow
                        For Col = _mergedRanges(Idx).Range.StartColumn To _mergedRanges(Idx).Range.EndColumn
                            _rows(_rowOrder(Row)).CellDetails(_columnOrder(Col)).MergeIndex = -1
                        Next Col
                    Next Row
                ElseIf position > _mergedRanges(Idx).Range.StartRow AndAlso position <= _mergedRanges(Idx).Range.EndRow Then
                    _mergedRanges(Idx).Range.EndRow = _mergedRanges(Idx).Range.EndRow - 1
                End If
            End If
        Next Idx

        ' Remove the row by shifting the rest.
        If RowIdx < _rowCount - 1 Then
            ' Compacts storage. The last physical row is copied into the freed slot, so physical
            ' indices stay 0 to _rowCount - 1. Nothing is copied if the freed row was already
            ' last.
            _rows(RowIdx) = _rows(_rowCount - 1)
        End If
        For Row = position To _rowCount - 2
            _rowOrder(Row) = _rowOrder(Row + 1)
        Next Row
        _rowCount = _rowCount - 1
        ' Finds the order entry that still points at the old last physical index and redirects it
        ' to the slot now holding that row. Example: order [0,1,2,3] with removal at 1 gives
        ' [0,2,3] after the shift and [0,2,1] after this loop.
        For Row = 0 To _rowCount - 1
            If _rowOrder(Row) = _rowCount Then
                _rowOrder(Row) = RowIdx
                Exit For
            End If
        Next Row
        ' Example: allocation 20, count 10 and step 5. The slack of 10 reaches 2 * 5, so the
        ' allocation drops to 15.
        If _allocatedRows - _rowCount >= 2 * _growthStep Then
            _allocatedRows = _rowCount + _growthStep
            ReDim Preserve _rows(_allocatedRows)
            ReDim Preserve _rowOrder(_allocatedRows)
        End If

        ' Alter the first rows' settings if needed.
        If position < _firstRow Then
            _firstRow = _firstRow - 1
            _scrollTopRow = _firstRow + _fixedRowCount
            ScrollReset = True
        ElseIf position < _firstRow + _fixedRowCount Then
            _fixedRowCount = _fixedRowCount - 1
            _scrollTopRow = _firstRow + _fixedRowCount
            ScrollReset = True
        End If

        If updateSelection Then

            ' Update selection.
            Dim Grp, NewGroup As New RenteTia.CellRange ' One for the old group, one for the new one.
            Dim NextFound As Boolean = False
            Dim AddedKey As String = "" ' The added group's key.
            Dim PrevFound As Boolean = False
            Dim LastKey As String = "" ' The last group's key.
            Dim NewRowPos As Integer
            NewRowPos = _currentRow
            ' Only a removal at or above the current row moves it. A removal below the current row
            ' keeps NewRowPos unchanged.
            If position <= _currentRow Then
                ' The removed row was current and a row slid into its place. That row stays
                ' current unless hidden. Otherwise the search looks downward for a visible row,
                ' then upward from the row above, and falls back to -1.
                If position = _currentRow AndAlso _currentRow < _rowCount Then
                    ' If the visible row below the one removed is hidden, select
                    ' the first visible one below it (if any).
                    If _rows(_rowOrder(_currentRow)).IsHidden Then
                        For Row = _currentRow To _rowCount - 1
                            If _rows(_rowOrder(Row)).IsHidden = False Then Exit For
                        Next Row
                        ' If it is the last one, select the one above it if it's visible. Otherwise,
                        ' select the first visible one above it (if any).
                        If Row > _rowCount - 1 Then
                            If _currentRow > _firstRow Then
                                If _rows(_rowOrder(_currentRow - 1)).IsHidden Then
                                    For Row = _currentRow - 1 To _firstRow Step -1
                                        If _rows(_rowOrder(Row)).IsHidden = False Then Exit For
                                    Next Row
                                    If Row < _firstRow Then
                                        NewRowPos = -1
                                    Else
                                        NewRowPos = Row
                                    End If
                                Else
                                    NewRowPos = _currentRow - 1
                                End If
                            Else : NewRowPos = -1
                            End If
                        Else : NewRowPos = Row
                        End If
                    End If
                ElseIf _currentRow > _firstRow Then
                    ' Same case like before but here the case is the above row, not the lower one.
                    If _rows(_rowOrder(_currentRow - 1)).IsHidden Then
                        For Row = _currentRow - 1 To _firstRow Step -1
                            If _rows(_rowOrder(Row)).IsHidden = False Then Exit For
                        Next Row
                        If Row < _firstRow Then
                            NewRowPos = -1
                        Else
                            NewRowPos = Row
                        End If
                    Else
                        NewRowPos = _currentRow - 1
                    End If
                Else
                    NewRowPos = -1
                End If
            End If
            ' If the chosen row is the new-row entry, the row above it is selected when a data row
            ' exists, and no row otherwise.
            If HasNewRow AndAlso NewRowPos = _rowCount - 1 Then
                If _rowCount - _firstRow >= 2 Then
                    NewRowPos = _rowCount - 2
                Else
                    NewRowPos = -1
                End If
                SetCurrentCell(NewRowPos, _currentColumn)
            Else
                ' Fixes each group: groups below shift up and are re-keyed, and multi-row groups
                ' containing the row shrink. A single-row group on the removed row is dropped
                ' unless it is the only group. Groups that start right after or end right before
                ' the removed row are noted so they can be joined.
                For Each Grp In _selectedRanges
                    If position < Grp.FirstRow Then         ' The next groups shift.
                        ' Copy and shift.
                        NewGroup = New RenteTia.CellRange
                        NewGroup.FirstRow = Grp.FirstRow - 1
                        NewGroup.LastRow = Grp.LastRow - 1
                        NewGroup.FirstCol = Grp.FirstCol
                        NewGroup.LastCol = Grp.LastCol
                        NewGroup.Label = NewGroup.FirstRow
                        ' The shifted group now starts where the removed row was, so it touches
                        ' any group ending just above.
                        If position = NewGroup.FirstRow Then
                            NextFound = True
                            AddedKey = NewGroup.Label
                        End If
                        If _selectedRanges.Contains(NewGroup.Label) Then
                            _selectedRanges.Remove(NewGroup.Label)
                        End If
                        _selectedRanges.Add(NewGroup, NewGroup.Label, Grp.Label)
                        _selectedRanges.Remove(Grp.Label)
                    ElseIf position >= Grp.FirstRow AndAlso position <= Grp.LastRow AndAlso Grp.LastRow > Grp.FirstRow Then
                        ' This is in a bound group, so shrink it.
                        If NewRowPos = Grp.LastRow Then NewRowPos = NewRowPos - 1
                        Grp.LastRow = Grp.LastRow - 1
                    ElseIf position = Grp.FirstRow AndAlso position = Grp.LastRow Then ' This is a one-cell group, so delete it.
                        ' But the last one must not be removed.
                        If _selectedRanges.Count > 1 Then
                            _selectedRanges.Remove(Grp.Label)
                        Else
                            SetCurrentCell(NewRowPos, _currentColumn)
                        End If
                    ElseIf position - Grp.LastRow = 1 Then
                        ' This group ends right above the removed row, so prepare
                        ' it for concatenation with the next one.
                        PrevFound = True
                        LastKey = Grp.Label
                    End If
                Next Grp
                ' Join if needed.
                If PrevFound Then
                    If NextFound Then
                        _selectedRanges.Item(LastKey).LastRow = _selectedRanges.Item(AddedKey).LastRow
                        _selectedRanges.Remove(AddedKey)
                    End If
                End If
            End If
            If _currentRow <> NewRowPos Then
                If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
                LeaveCell(_currentRow, _currentColumn, False)
                _currentRow = NewRowPos
                EnterCell(_currentRow, _currentColumn)
                If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
            End If
        End If

        ' Clear the new row's cells, which may have changed due to shifts.
        If HasNewRow Then
            For Col = _firstColumn To _columnCount - 1
                _rows(_rowOrder(_rowCount - 1)).CellDetails(_columnOrder(Col)).Caption = Nothing
            Next Col
            If _rowCount = _firstRow + 1 Then
                _currentRow = -1
                SetCurrentCell(_currentRow, _currentColumn)
            End If
            _editState.IsSorted = True
        End If

        UpdateScrollBars()

        ' Keep the vertical scroll position in range.
        If VerticalScrollEnabled Then
            If ScrollReset Then _verticalScrollBar.Value = _verticalScrollBar.Mininum
            _scrollTopRow = _scrollRowMap(_verticalScrollBar.Value)
        End If

        ' Redraw if requested.
        If redraw AndAlso _autoRedraw Then RedrawGrid(True)

    End Sub

#End Region ' Row related

#Region " Column Related "

    ''' <summary>
    ''' Adds one physical column at index _columnCount - 1 and splices it into _columnOrder at
    ''' position. Settings and cell formats are copied from the column displayed to its left, or
    ''' taken from defaults at position 0. The method then fixes merged ranges, stored cursor
    ''' positions, the selection and the current column.
    ''' </summary>
    Private Sub InsertColumn(ByVal position As Integer, _
                Optional ByVal skipSelection As Boolean = False, _
                Optional ByVal redraw As Boolean = True)

        Dim Row, Pos, Idx As Integer

        ' Allocate room for the extra column and update the rows' cell arrays.
        _columnCount = _columnCount + 1
        ' Grows by exactly one column each time. Only rows below _rowCount are resized, since
        ' InsertRow recreates CellDetails for any row slot it reuses.
        ReDim Preserve _columns(_columnCount)
        ReDim Preserve _columnOrder(_columnCount)
        For Row = 0 To _rowCount - 1
            ReDim Preserve _rows(Row).CellDetails(_columnCount)
        Next Row

        ' Insert column at the given position if it's anything between 0 and the last column, after the last column otherwise.
        If position >= 0 AndAlso position < _columnCount - 1 Then
            For Pos = _columnCount - 1 To position + 1 Step -1
                _columnOrder(Pos) = _columnOrder(Pos - 1)
            Next Pos
            Pos = position
        Else
            Pos = _columnCount - 1
        End If
        ' Example: old order [0,1,2,3] with an insert at 2 becomes [0,1,4,2,3].
        _columnOrder(Pos) = _columnCount - 1

        ' Copy the previous column into the inserted column if there is one, or initialize it.
        If Pos > 0 Then
            _columns(_columnOrder(Pos)).Height = _columns(_columnOrder(Pos - 1)).Height
            _columns(_columnOrder(Pos)).Alignment = TextAlignment.CenterCenter
            _columns(_columnOrder(Pos)).IsHidden = False
            _columns(_columnOrder(Pos)).IsMerged = False
            _columns(_columnOrder(Pos)).Index = -1
            _columns(_columnOrder(Pos)).IsLocked = False
            _columns(_columnOrder(Pos)).IsSelected = False
            _columns(_columnOrder(Pos)).Level = -1
            _columns(_columnOrder(Pos)).Caption = ""
            _columns(_columnOrder(Pos)).Tip = ""
            ' Font & style information.
            _columns(_columnOrder(Pos)).BackColor = _columns(_columnOrder(Pos - 1)).BackColor
            _columns(_columnOrder(Pos)).ForeColor = _columns(_columnOrder(Pos - 1)).ForeColor
            ' The font is cloned so each column owns its own Font object.
            _columns(_columnOrder(Pos)).CellFont = CType(_columns(_columnOrder(Pos - 1)).CellFont.Clone(), Font)
            ' Cell type and related information.
            _columns(_columnOrder(Pos)).TextAlign = _columns(_columnOrder(Pos - 1)).TextAlign
            _columns(_columnOrder(Pos)).PictureAlign = _columns(_columnOrder(Pos - 1)).PictureAlign
            _columns(_columnOrder(Pos)).EditMask = _columns(_columnOrder(Pos - 1)).EditMask
            _columns(_columnOrder(Pos)).Format = _columns(_columnOrder(Pos - 1)).Format
            _columns(_columnOrder(Pos)).DecimalPlaces = _columns(_columnOrder(Pos - 1)).DecimalPlaces
            _columns(_columnOrder(Pos)).Digits = _columns(_columnOrder(Pos - 1)).Digits
            _columns(_columnOrder(Pos)).WordWrap = _columns(_columnOrder(Pos - 1)).WordWrap
            _columns(_columnOrder(Pos)).Indent = -1
            ' So, modify rows.
            For Row = 0 To _rowCount - 1
                ' Rows are walked by physical index, since each physical row needs the cell
                ' regardless of display order.
                _rows(Row).CellDetails(_columnOrder(Pos)).Caption = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).ErrorText = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).ToolTipText = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).CommentText = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).Description = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).MergeIndex = -1
                _rows(Row).CellDetails(_columnOrder(Pos)).ImageIndex = -1
                ' Each row's new cell inherits the format and border of its left neighbour in that
                ' row. The shared format count and any non-zero border count go up by one.
                Idx = _rows(Row).CellDetails(_columnOrder(Pos - 1)).FormatIndex
                _rows(Row).CellDetails(_columnOrder(Pos)).FormatIndex = Idx
                _cellFormats(Idx).BorderWeight = _cellFormats(Idx).BorderWeight + 1
                Idx = _rows(Row).CellDetails(_columnOrder(Pos - 1)).BorderIndex
                If Idx <> 0 Then
                    _rows(Row).CellDetails(_columnOrder(Pos)).BorderIndex = Idx
                    CellStyles(Idx).Weight = CellStyles(Idx).Weight + 1
                End If
            Next Row
        Else
            _columns(_columnOrder(Pos)).Height = _defaultColumnWidth
            _columns(_columnOrder(Pos)).Alignment = TextAlignment.CenterCenter
            _columns(_columnOrder(Pos)).IsHidden = False
            _columns(_columnOrder(Pos)).IsMerged = False
            _columns(_columnOrder(Pos)).Index = -1
            _columns(_columnOrder(Pos)).IsLocked = False
            _columns(_columnOrder(Pos)).IsSelected = False
            _columns(_columnOrder(Pos)).Level = -1
            _columns(_columnOrder(Pos)).Caption = ""
            _columns(_columnOrder(Pos)).Tip = ""
            ' Font & style information.
            _columns(_columnOrder(Pos)).BackColor = _cellBackColor
            _columns(_columnOrder(Pos)).ForeColor = _cellForeColor

            ' Cloned so that the column does not share the grid's default Font object.
            _columns(_columnOrder(Pos)).CellFont = CType(_cellFont.Clone(), Font)
            ' Cell type and related information.
            _columns(_columnOrder(Pos)).TextAlign = _defaultTextAlignment
            _columns(_columnOrder(Pos)).PictureAlign = _defaultPictureAlignment
            _columns(_columnOrder(Pos)).EditMask = _defaultEditMask
            _columns(_columnOrder(Pos)).Format = _defaultFormat
            _columns(_columnOrder(Pos)).DecimalPlaces = _defaultIndent
            _columns(_columnOrder(Pos)).Digits = _defaultBorder
            _columns(_columnOrder(Pos)).WordWrap = _defaultWordWrap
            _columns(_columnOrder(Pos)).Indent = -1

            ' So, modify rows
            Idx = GetDefaultFormatIndex()
            For Row = 0 To _rowCount - 1
                _rows(Row).CellDetails(_columnOrder(Pos)).Caption = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).ErrorText = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).ToolTipText = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).CommentText = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).Description = ""
                _rows(Row).CellDetails(_columnOrder(Pos)).MergeIndex = -1
                _rows(Row).CellDetails(_columnOrder(Pos)).ImageIndex = -1
                _rows(Row).CellDetails(_columnOrder(Pos)).FormatIndex = Idx
                _cellFormats(Idx).BorderWeight = _cellFormats(Idx).BorderWeight + 1
            Next Row
        End If

        ' Shift the merged ranges right of the inserted column, and extend the ones it falls into.
        For Idx = 0 To UBound(_mergedRanges)
            If _mergedRanges(Idx).IsAnchored Then
                If Pos <= _mergedRanges(Idx).Range.StartColumn Then
                    _mergedRanges(Idx).Range.StartColumn = _mergedRanges(Idx).Range.StartColumn + 1
                    _mergedRanges(Idx).Range.EndColumn = _mergedRanges(Idx).Range.EndColumn + 1
                ElseIf Pos > _mergedRanges(Idx).Range.StartColumn AndAlso Pos <= _mergedRanges(Idx).Range.EndColumn Then
                    _mergedRanges(Idx).Range.EndColumn = _mergedRanges(Idx).Range.EndColumn + 1
                    For Row = _mergedRanges(Idx).Range.StartRow To _mergedRanges(Idx).Range.EndRow
                        _rows(_rowOrder(Row)).CellDetails(_columnOrder(Pos)).MergeIndex = Idx
                    Next Row
                End If
            End If
        Next Idx

        If Not skipSelection Then ' Skip the selection updates when requested.
            ' Shift the stored column positions.
            If Pos <= _cursorState.MinWidth Then
                _cursorState.MinWidth = _cursorState.MinWidth + 1
                If Pos <= _cursorState.MinSize.Height Then
                    _cursorState.MinSize.Height = _cursorState.MinSize.Height + 1
                End If
            End If
            If Pos <= _cursorState.MinHeight Then
                _cursorState.MinHeight = _cursorState.MinHeight + 1
                If Pos <= _cursorState.MaxSize.Height Then
                    _cursorState.MaxSize.Height = _cursorState.MaxSize.Height + 1
                End If
            End If

            ' Update selection.
            Dim Grp As New RenteTia.CellRange
            Dim NewColPos As Integer
            NewColPos = _currentColumn
            ' An insert at or left of the current column pushes it one right so it stays on the
            ' same data.
            If Pos <= _currentColumn Then NewColPos = _currentColumn + 1
            ' If no column was current and columns exist, the first data column becomes current.
            If _currentColumn = -1 AndAlso _columnCount > _firstColumn Then
                NewColPos = _firstColumn
                SetCurrentCell(_currentRow, NewColPos)
            Else
                For Each Grp In _selectedRanges
                    ' In ByRow and ListBox modes groups are never shifted: they are stretched to
                    ' span every column from _firstColumn. In other modes groups right of the
                    ' insert shift, and multi-column groups containing it widen.
                    If Pos <= Grp.FirstCol AndAlso _selectionMode <> RenteTia.SelectionMode.ByRow AndAlso _selectionMode <> RenteTia.SelectionMode.ListBox Then
                        ' Shift.
                        Grp.FirstCol = Grp.FirstCol + 1
                        Grp.LastCol = Grp.LastCol + 1
                    ElseIf Pos > Grp.FirstCol AndAlso Pos <= Grp.LastCol AndAlso Grp.FirstCol <> Grp.LastCol Then
                        ' Modify.
                        Grp.LastCol = Grp.LastCol + 1
                    ElseIf _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                        ' Whole rows are selected, so span all columns.
                        Grp.FirstCol = _firstColumn
                        Grp.LastCol = _columnCount - 1
                    End If
                Next Grp
            End If
            ' Only CellLeave and CellEnter are raised here. The row methods also call LeaveCell
            ' and EnterCell, which this method does not.
            If _currentColumn <> NewColPos Then
                If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
                _currentColumn = NewColPos
                If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                End If
            End If

        End If

        ' Update scrollbars, and redraw if requested.
        UpdateScrollBars()
        ' Scroll ranges are refreshed for the wider grid even when redrawing is skipped.
        If redraw AndAlso _autoRedraw Then RedrawGrid(True)

    End Sub

#End Region ' Column Related

#End Region ' Quick functions

End Class
