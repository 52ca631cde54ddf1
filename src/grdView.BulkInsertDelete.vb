' Inserts and deletes whole rows and columns of an unbound grid, and does nothing while a currency
' manager is attached. Rows and columns live in storage arrays (_rows, _columns) and are reached
' through _rowOrder and _columnOrder, which map a display position to a storage slot. New rows and
' columns take fresh slots at the end, and the order array is shifted to open a gap for them.
' Deleted columns are swapped into the last live slots and then truncated away. After the storage
' changes, each method updates the shared state that depends on positions: format and border-style
' reference counts, merged ranges, cursor-state columns, selected ranges, the current cell and the
' fixed columns. It then raises CellLeave/CellEnter if the cursor moved, updates the scroll bars
' and redraws when _autoRedraw is set.
#Region " Imports "

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports Microsoft.Win32

#End Region

Partial Public Class grdView
    Inherits Control

#Region " Declares "

#End Region

    ' 1) Inserta Rows.
    Public Sub InsertRows(ByVal StartRow As Integer, ByVal Count As Integer)
        ' Adds Count rows before display row StartRow. The new rows take storage slots _rowCount
        ' through _rowCount+Count-1, so existing rows never move in storage and only _rowOrder is
        ' shifted.
        Dim aRow As Integer
        Dim aCol As Integer
        Dim lRow As Integer
        Dim vCol As Integer
        Dim lRange As New RenteTia.CellRange
        Dim lAre As New RenteTia.CellRange
        Dim lCurrentRow As Integer

        ' Salir si la grilla esta enlazada a un origen de datos.
        If _currencyManager IsNot Nothing Then Exit Sub

        ' 1) Control de Errores.
        If StartRow < 0 OrElse StartRow > _rowCount Then
            ' StartRow may equal _rowCount, which appends after the last row. Any value outside
            ' 0.._rowCount is rejected with code 601 before anything changes.
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Exit Sub
        ElseIf Count <= 0 Then
            ' A zero or negative Count is rejected with code 609 before any array is resized.
            _errorCode = 609
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Exit Sub
        End If

        ' 2) Inserta los elementos en la lista.
        If _rowCount + Count > _allocatedRows Then
            ' Capacity grows past what is needed, by _growthStep, so small repeated inserts do not
            ' reallocate each time. For example, with 10 rows, capacity 10 and a step of 5,
            ' inserting 3 sets _allocatedRows to 18.
            _allocatedRows = _rowCount + _growthStep + Count
            ReDim Preserve _rows(_allocatedRows)
            ReDim Preserve _rowOrder(_allocatedRows)
        End If

        ' 2.1) Renumera las filas
        If HasNewRow AndAlso StartRow = _rowCount Then StartRow = _rowCount - 1

        ' When HasNewRow is true, an append has already been moved to _rowCount - 1 just above, so
        ' the new rows land before the last row instead of after it.
        If StartRow < _rowCount Then
            ' Moves the order entries at display positions StartRow.._rowCount-1 down by Count.
            ' The loop walks from the end so no entry is overwritten before it is copied. Example:
            ' with 5 rows, StartRow 2 and Count 2, positions 6, 5, 4 take the entries from 4, 3,
            ' 2, which frees positions 2 and 3.
            For aRow = _rowCount + Count - 1 To StartRow + Count Step -1
                _rowOrder(aRow) = _rowOrder(aRow - Count)
            Next
            lRow = StartRow
        Else
            ' An append needs no shifting, because the new rows simply follow the current last
            ' display position.
            lRow = _rowCount
        End If
        ' The freed positions point at the fresh storage slots. In the example above, position 2
        ' gets slot 5 and position 3 gets slot 6.
        For aRow = 0 To Count - 1
            _rowOrder(lRow + aRow) = _rowCount + aRow
        Next

        ' 2.2) Inicializa las filas insertadas.
        _rowCount = _rowCount + Count

        ' Si las filas no se insertaron al principio, copia la definicion de la
        ' fila anterior sobre las filas que se insertaron.
        If lRow > 0 Then
            ' Each inserted row copies from the display row above it. The first copies from the
            ' existing neighbour and each later one from the row just initialized, so all inserted
            ' rows share that neighbour's Width, formats and borders.
            For aRow = lRow To lRow + Count - 1
                _rows(_rowOrder(aRow)).Width = _rows(_rowOrder(aRow - 1)).Width
                _rows(_rowOrder(aRow)).IsHidden = False : _rows(_rowOrder(aRow)).IsMerged = False
                _rows(_rowOrder(aRow)).Caption = String.Empty
                _rows(_rowOrder(aRow)).Description = String.Empty

                ' ReDim without Preserve gives the slot a new CellDetails array of _columnCount+1
                ' entries and discards anything the slot held before.
                ReDim _rows(_rowOrder(aRow)).CellDetails(_columnCount)
                For aCol = 0 To _columnCount - 1
                    _rows(_rowOrder(aRow)).CellDetails(aCol).MergeIndex = -1
                    _rows(_rowOrder(aRow)).CellDetails(aCol).ImageIndex = -1
                    ' Each cell takes the format of the cell above it in the same column. Every
                    ' cell adds one to its format's BorderWeight count.
                    vCol = _rows(_rowOrder(aRow - 1)).CellDetails(aCol).FormatIndex
                    _rows(_rowOrder(aRow)).CellDetails(aCol).FormatIndex = vCol
                    ' BorderWeight counts the cells that use a format, and DeleteCols decrements
                    ' it for each cell removed. A BorderIndex of 0 means no style and is not counted.
                    _cellFormats(vCol).BorderWeight += 1
                    ' A border style is copied and counted only when it is nonzero, which matches
                    ' the decrement rule in DeleteCols.
                    vCol = _rows(_rowOrder(aRow - 1)).CellDetails(aCol).BorderIndex
                    If vCol <> 0 Then
                        _rows(_rowOrder(aRow)).CellDetails(aCol).BorderIndex = vCol
                        CellStyles(vCol).Weight += 1
                    End If
                Next
            Next
        Else
            ' Rows inserted at the very top have no row above them, so they use _defaultRowHeight
            ' and the grid's default format.
            For aRow = lRow To lRow + Count - 1
                _rows(_rowOrder(aRow)).Width = _defaultRowHeight
                _rows(_rowOrder(aRow)).IsHidden = False : _rows(_rowOrder(aRow)).IsMerged = False
                _rows(_rowOrder(aRow)).Caption = String.Empty
                _rows(_rowOrder(aRow)).Description = String.Empty
                ' The default format, shared by all the row's cells and counted once per cell.
                vCol = GetDefaultFormatIndex()

                ReDim _rows(_rowOrder(aRow)).CellDetails(_columnCount)
                For aCol = 0 To _columnCount - 1
                    _rows(_rowOrder(aRow)).CellDetails(aCol).MergeIndex = -1
                    _rows(_rowOrder(aRow)).CellDetails(aCol).ImageIndex = -1
                    _rows(_rowOrder(aRow)).CellDetails(aCol).FormatIndex = vCol
                    _cellFormats(vCol).BorderWeight += 1
                Next
            Next
        End If

        ' 2.3) Ajusta las areas combinadas afectadas por las filas insertadas.
        For vCol = 0 To UBound(_mergedRanges)
            ' Inserting at or above StartRow moves the whole range down. Inserting inside it,
            ' below StartRow, stretches EndRow and sets the new cells' MergeIndex to the range index
            ' so they join the merge. Inserting below EndRow leaves the range alone.
            If _mergedRanges(vCol).IsAnchored Then
                ' Range rows and columns are display positions, as the loop below maps them
                ' through _rowOrder and _columnOrder. lRow is the position after the HasNewRow
                ' adjustment.
                If lRow <= _mergedRanges(vCol).Range.StartRow Then
                    _mergedRanges(vCol).Range.StartRow += Count
                    _mergedRanges(vCol).Range.EndRow += Count
                ElseIf lRow > _mergedRanges(vCol).Range.StartRow AndAlso lRow <= _mergedRanges(vCol).Range.EndRow Then
                    ' Example: a range over rows 3..5 that receives 2 rows at 4 becomes 3..7, and
                    ' the cells of rows 4 and 5 in its columns join it. Inserting at 3 instead
                    ' moves it to 5..7.
                    _mergedRanges(vCol).Range.EndRow += Count
                    For aRow = lRow To lRow + Count - 1
                        For aCol = _mergedRanges(vCol).Range.StartColumn To _mergedRanges(vCol).Range.EndColumn
                            _rows(_rowOrder(aRow)).CellDetails(_columnOrder(aCol)).MergeIndex = vCol
                        Next
                    Next
                End If
            End If
        Next

        ' 3) Chequea si la CurrentRow cae en la misma fila de la nueva lista y
        '    resetea los objetos.
        lCurrentRow = _currentRow
        ' The content of the current row moved down when rows were inserted at or above it, so the
        ' cursor follows it. For example, current row 4 with 2 rows inserted at 3 becomes 6. A
        ' current row of -1 never shifts because lRow is at least 0.
        If lRow <= _currentRow Then lCurrentRow = _currentRow + Count

        ' With no current row, the new rows give the cursor a place, and SelectCell puts it on
        ' _firstRow in the current column.
        If _currentRow = -1 AndAlso _rowCount > _firstRow Then
            lCurrentRow = _firstRow
            SelectCell(lCurrentRow, _currentColumn)

        ElseIf _selectionMode = SelectionMode.ByColumn Then
            ' In column selection mode, the selection is rebuilt as one range. It covers _firstRow
            ' down to the new last row and keeps the columns of item 1, with its key taken from
            ' its FirstRow text.
            If _selectedRanges.Count > 0 Then
                lAre.FirstRow = _firstRow
                lAre.LastRow = _rowCount - 1
                lAre.FirstCol = _selectedRanges(1).FirstCol
                lAre.LastCol = _selectedRanges(1).LastCol
                lAre.Label = CStr(lAre.FirstRow)
                _selectedRanges.Clear()
                _selectedRanges.Add(lAre, lAre.Label)
            End If
        Else
            ' Ordena descendentemente por Key.
            SortRowsByOrder(SortOrder.Descending)

            ' Cicla por el objeto Collection y suma el numero de filas a aquellas
            ' que son mayores o iguales al nuevo Row.
            For Each lRange In _selectedRanges
                ' Ranges at or below the insertion point are replaced by shifted copies. Each copy
                ' is keyed by its new FirstRow text and added before the old entry, which is then
                ' removed. Any entry already holding the new key is dropped first so Add does not
                ' fail on a duplicate key. Example: a range over rows 4..6 keyed "4", with 2 rows
                ' inserted at 3, becomes 6..8 keyed "6".
                If lRow <= lRange.FirstRow Then
                    lAre = New RenteTia.CellRange
                    lAre.FirstRow = lRange.FirstRow + Count
                    lAre.LastRow = lRange.LastRow + Count
                    lAre.FirstCol = lRange.FirstCol
                    lAre.LastCol = lRange.LastCol
                    lAre.Label = CStr(lAre.FirstRow)
                    If _selectedRanges.Contains(lAre.Label) Then _selectedRanges.Remove(lAre.Label)
                    _selectedRanges.Add(lAre, lAre.Label, lRange.Label)
                    _selectedRanges.Remove(lRange.Label)
                ElseIf lRow > lRange.FirstRow AndAlso lRow <= lRange.LastRow Then
                    ' A range that straddles the insertion point keeps its FirstRow, and therefore
                    ' its key, and only its LastRow grows by Count.
                    If lRange.FirstRow <> lRange.LastRow Then
                        lRange.LastRow += Count
                    End If
                End If
            Next

        End If

        ' 4) Actualiza los objetos.
        If _currentRow <> lCurrentRow Then
            ' CellLeave and CellEnter fire only for positions inside the grid, checked against the
            ' already enlarged _rowCount. LeaveCell and EnterCell run in between even when an
            ' index is empty.
            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                If _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If
            LeaveCell(_currentRow, _currentColumn, False)
            _currentRow = lCurrentRow
            EnterCell(_currentRow, _currentColumn)
            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                If _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If
        End If
        ' Scroll bars are recomputed for the new row count on every successful call. Redrawing
        ' happens only when _autoRedraw is set.
        UpdateScrollBars()

        If _autoRedraw Then RedrawGrid(True)
    End Sub


    ' 2) Elimina Rows.
    Public Sub DeleteRows(ByVal StartRow As Integer, ByVal Count As Integer)

        ' Salir si la grilla esta enlazada a un origen de datos.
        If _currencyManager IsNot Nothing Then Exit Sub

        ' 1) Control de Errores.
        If StartRow < 0 OrElse StartRow >= _rowCount Then
            ' Unlike InsertRows, StartRow must name an existing row, 0.._rowCount-1, or code 601
            ' is raised. Once both checks pass, the rows are removed by RemoveRows, called with
            ' False as its third argument.
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Exit Sub
        ElseIf Count <= 0 Then
            _errorCode = 609
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Exit Sub
        End If

        ' 2) Elimina las filas.
        RemoveRows(StartRow, Count, False)
    End Sub


    ' 3) Inserta Columnas.
    Public Sub InsertCols(ByVal StartCol As Integer, ByVal Count As Integer)
        ' Adds Count columns before display column StartCol, where StartCol = _columnCount
        ' appends. Columns have no spare capacity, so _columns, _columnOrder and each row's
        ' CellDetails are resized right away, and the new columns take the storage slots at the
        ' end.
        Dim aRow As Integer
        Dim aCol As Integer
        Dim lCol As Integer
        Dim vRow As Integer
        Dim lRange As New RenteTia.CellRange
        Dim lAre As New RenteTia.CellRange
        Dim lCurrentCol As Integer

        ' Salir si la grilla esta enlazada a un origen de datos.
        If _currencyManager IsNot Nothing Then Exit Sub

        ' 1) Control de Errores.
        If StartCol < 0 OrElse StartCol > _columnCount Then
            ' StartCol may equal _columnCount for an append. Any other value outside the grid
            ' raises code 601.
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Exit Sub
        ElseIf Count <= 0 Then
            _errorCode = 609
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Exit Sub
        End If

        ' 2) Inserta los elementos en la lista.
        _columnCount = _columnCount + Count
        ' Both arrays get an upper bound equal to the new count.
        ReDim Preserve _columns(_columnCount)
        ReDim Preserve _columnOrder(_columnCount)
        ' Rows are widened by storage slot, not display order. Slots 0.._rowCount-1 are exactly
        ' the slots in use, so every row is covered.
        For aRow = 0 To _rowCount - 1
            ReDim Preserve _rows(aRow).CellDetails(_columnCount)
        Next

        ' 2.1) Renumera las columnas
        If StartCol >= 0 AndAlso StartCol < _columnCount - Count Then
            For aCol = _columnCount - 1 To StartCol + Count Step -1
                _columnOrder(aCol) = _columnOrder(aCol - Count)
            Next
            lCol = StartCol
        Else
            ' An append places the new columns right after the old last display position, which
            ' equals the old column count.
            lCol = _columnCount - Count
        End If
        For aCol = 0 To Count - 1
            _columnOrder(lCol + aCol) = _columnCount - Count + aCol
        Next

        ' 2.2) Inicializa las columnas insertadas y sus celdas.
        If lCol > 0 Then
            For aCol = lCol To lCol + Count - 1
                _columns(_columnOrder(aCol)).Height = _columns(_columnOrder(aCol - 1)).Height
                _columns(_columnOrder(aCol)).Alignment = RenteTia.TextAlignment.CenterCenter
                _columns(_columnOrder(aCol)).IsHidden = False : _columns(_columnOrder(aCol)).IsMerged = False
                _columns(_columnOrder(aCol)).Index = -1
                _columns(_columnOrder(aCol)).IsLocked = False
                _columns(_columnOrder(aCol)).IsSelected = False
                _columns(_columnOrder(aCol)).Level = -1
                _columns(_columnOrder(aCol)).Caption = ""
                _columns(_columnOrder(aCol)).Tip = ""
                _columns(_columnOrder(aCol)).BackColor = _columns(_columnOrder(aCol - 1)).BackColor
                _columns(_columnOrder(aCol)).ForeColor = _columns(_columnOrder(aCol - 1)).ForeColor
                _columns(_columnOrder(aCol)).CellFont = _columns(_columnOrder(aCol - 1)).CellFont.Clone
                _columns(_columnOrder(aCol)).TextAlign = _columns(_columnOrder(aCol - 1)).TextAlign
                _columns(_columnOrder(aCol)).PictureAlign = _columns(_columnOrder(aCol - 1)).PictureAlign
                _columns(_columnOrder(aCol)).EditMask = _columns(_columnOrder(aCol - 1)).EditMask
                _columns(_columnOrder(aCol)).Format = _columns(_columnOrder(aCol - 1)).Format
                _columns(_columnOrder(aCol)).DecimalPlaces = _columns(_columnOrder(aCol - 1)).DecimalPlaces
                _columns(_columnOrder(aCol)).Digits = _columns(_columnOrder(aCol - 1)).Digits
                _columns(_columnOrder(aCol)).WordWrap = _columns(_columnOrder(aCol - 1)).WordWrap
                _columns(_columnOrder(aCol)).Indent = -1
                ' Each cell of a new column is cleared of text. It inherits its format and border
                ' from the cell on its left in the same row, counted the same way as in
                ' InsertRows.
                For aRow = 0 To _rowCount - 1
                    _rows(aRow).CellDetails(_columnOrder(aCol)).Caption = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).ErrorText = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).ToolTipText = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).CommentText = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).Description = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).MergeIndex = -1
                    _rows(aRow).CellDetails(_columnOrder(aCol)).ImageIndex = -1
                    vRow = _rows(aRow).CellDetails(_columnOrder(aCol - 1)).FormatIndex
                    _rows(aRow).CellDetails(_columnOrder(aCol)).FormatIndex = vRow
                    _cellFormats(vRow).BorderWeight += 1
                    vRow = _rows(aRow).CellDetails(_columnOrder(aCol - 1)).BorderIndex
                    If vRow <> 0 Then
                        _rows(aRow).CellDetails(_columnOrder(aCol)).BorderIndex = vRow
                        CellStyles(vRow).Weight += 1
                    End If
                Next
            Next
        Else
            ' Columns inserted at position 0 have no left neighbour, so they take the grid-wide
            ' defaults for size, colours, font, alignment and format.
            For aCol = lCol To lCol + Count - 1
                _columns(_columnOrder(aCol)).Height = _defaultColumnWidth
                _columns(_columnOrder(aCol)).Alignment = RenteTia.TextAlignment.CenterCenter
                _columns(_columnOrder(aCol)).IsHidden = False : _columns(_columnOrder(aCol)).IsMerged = False
                _columns(_columnOrder(aCol)).Index = -1
                _columns(_columnOrder(aCol)).IsLocked = False
                _columns(_columnOrder(aCol)).IsSelected = False
                _columns(_columnOrder(aCol)).Level = -1
                _columns(_columnOrder(aCol)).Caption = ""
                _columns(_columnOrder(aCol)).Tip = ""
                _columns(_columnOrder(aCol)).BackColor = _cellBackColor
                _columns(_columnOrder(aCol)).ForeColor = _cellForeColor
                _columns(_columnOrder(aCol)).CellFont = _cellFont.Clone
                _columns(_columnOrder(aCol)).TextAlign = _defaultTextAlignment
                _columns(_columnOrder(aCol)).PictureAlign = _defaultPictureAlignment
                _columns(_columnOrder(aCol)).EditMask = _defaultEditMask
                _columns(_columnOrder(aCol)).Format = _defaultFormat
                _columns(_columnOrder(aCol)).DecimalPlaces = _defaultIndent
                _columns(_columnOrder(aCol)).Digits = _defaultBorder
                _columns(_columnOrder(aCol)).WordWrap = _defaultWordWrap
                _columns(_columnOrder(aCol)).Indent = -1
                ' The default format, shared by the column's cells.
                vRow = GetDefaultFormatIndex()
                For aRow = 0 To _rowCount - 1
                    _rows(aRow).CellDetails(_columnOrder(aCol)).Caption = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).ErrorText = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).ToolTipText = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).CommentText = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).Description = ""
                    _rows(aRow).CellDetails(_columnOrder(aCol)).MergeIndex = -1
                    _rows(aRow).CellDetails(_columnOrder(aCol)).ImageIndex = -1
                    _rows(aRow).CellDetails(_columnOrder(aCol)).FormatIndex = vRow
                    _cellFormats(vRow).BorderWeight += 1
                Next
            Next
        End If

        ' 2.3) Ajusta las areas combinadas afectadas por las columnas insertadas.
        For vRow = 0 To UBound(_mergedRanges)
            If _mergedRanges(vRow).IsAnchored Then
                ' This follows the same rule as for rows. Example: a range over columns 2..4
                ' becomes 3..5 when a column is inserted at 2. Inserting at 3 stretches it to
                ' 2..5, and the new column's cells in the range's rows join it.
                If lCol <= _mergedRanges(vRow).Range.StartColumn Then
                    _mergedRanges(vRow).Range.StartColumn = _mergedRanges(vRow).Range.StartColumn + Count
                    _mergedRanges(vRow).Range.EndColumn = _mergedRanges(vRow).Range.EndColumn + Count
                ElseIf lCol > _mergedRanges(vRow).Range.StartColumn AndAlso lCol <= _mergedRanges(vRow).Range.EndColumn Then
                    _mergedRanges(vRow).Range.EndColumn += Count
                    For aRow = _mergedRanges(vRow).Range.StartRow To _mergedRanges(vRow).Range.EndRow
                        For aCol = lCol To lCol + Count - 1
                            _rows(_rowOrder(aRow)).CellDetails(_columnOrder(aCol)).MergeIndex = vRow
                        Next
                    Next
                End If
            End If
        Next

        ' Ajusta las columnas de referencia del estado del cursor.
        If lCol <= _cursorState.MinWidth Then
            ' MinWidth and MinHeight are display columns, and MinSize.Height and MaxSize.Height
            ' hold the column of a cell. Each one moves right by Count when it sits at or after
            ' the insertion point. The inner checks run only when their outer column moved.
            _cursorState.MinWidth += Count
            If lCol <= _cursorState.MinSize.Height Then _cursorState.MinSize.Height += Count
        End If
        If lCol <= _cursorState.MinHeight Then
            _cursorState.MinHeight += Count
            If lCol <= _cursorState.MaxSize.Height Then _cursorState.MaxSize.Height += Count
        End If

        ' 3) Chequea si la CurrentCol cae en la misma columna de la nueva lista y
        '    resetea los objetos.
        lCurrentCol = _currentColumn
        ' A current column at or right of the insertion point shifts with its content. A current
        ' column of -1 stays as it is.
        If lCol <= _currentColumn Then lCurrentCol = _currentColumn + Count

        ' With no current column, the cursor is placed on _firstColumn of the current row.
        If _currentColumn = -1 AndAlso _columnCount > _firstColumn Then
            lCurrentCol = _firstColumn
            SelectCell(_currentRow, lCurrentCol)
        Else
            ' Cicla por el objeto Collection y suma el numero de columnas a aquellas
            ' que son mayores o iguales al nuevo Col.
            For Each lRange In _selectedRanges
                ' Keys are built from FirstRow, so column changes can edit ranges in place. In
                ' modes other than ByRow and ListBox, a range at or right of the insertion point
                ' shifts by Count. A range that straddles the insertion point grows in any mode.
                ' In ByRow and ListBox modes, every other range is stretched to span _firstColumn
                ' through the new last column.
                If lCol <= lRange.FirstCol AndAlso _selectionMode <> SelectionMode.ByRow AndAlso _selectionMode <> SelectionMode.ListBox Then
                    lRange.FirstCol += Count
                    lRange.LastCol += Count
                ElseIf lCol > lRange.FirstCol AndAlso lCol <= lRange.LastCol Then
                    If lRange.FirstCol <> lRange.LastCol Then
                        lRange.LastCol += Count
                    End If
                ElseIf _selectionMode = SelectionMode.ByRow OrElse _selectionMode = SelectionMode.ListBox Then
                    lRange.FirstCol = _firstColumn
                    lRange.LastCol = _columnCount - 1
                End If
            Next
        End If

        ' 4) Actualiza los objetos.
        If _currentColumn <> lCurrentCol Then
            ' Only the CellLeave and CellEnter events are raised here, with no LeaveCell or
            ' EnterCell calls. They fire only for positions inside the enlarged grid.
            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                If _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If
            _currentColumn = lCurrentCol
            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                If _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If
        End If
        ' Scroll bars are recomputed for the new column count. Redrawing follows only when
        ' _autoRedraw is set.
        UpdateScrollBars()

        If _autoRedraw Then RedrawGrid(True)
    End Sub


    ' 4) Elimina Columnas.
    Public Sub DeleteCols(ByVal StartCol As Integer, ByVal Count As Integer)
        ' Removes Count display columns starting at StartCol. The order of steps matters. Merged
        ' ranges and cursor-state columns are adjusted first, while _columnOrder still describes
        ' the old layout. Then storage is compacted, and only after that are the fixed columns,
        ' current column and selections derived again.
        Dim aRow As Integer
        Dim aCol As Integer
        Dim lCol As Integer
        Dim lRange As New RenteTia.CellRange
        Dim lAre As New RenteTia.CellRange
        Dim lCurrentCol As Integer
        Dim nCol As Integer
        Dim bNewHScroll As Boolean
        Dim sNameCol As String
        Dim cboEditor As DropDownComboBox

        ' Salir si la grilla esta enlazada a un origen de datos.
        If _currencyManager IsNot Nothing Then Exit Sub

        ' 1) Control de Errores.
        If StartCol < 0 OrElse StartCol >= _columnCount Then
            ' StartCol must name an existing column, 0.._columnCount-1, or code 601 is raised.
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Exit Sub
        ElseIf Count <= 0 Then
            _errorCode = 609
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Exit Sub
        End If

        ' 2) Ajusta las areas combinadas afectadas por las columnas a eliminar.
        For lCol = 0 To UBound(_mergedRanges)
            ' Example for a range over columns 3..6. Deleting 2 at 0 moves it to 1..4. Deleting a
            ' block that covers column 3 unanchors it. Deleting 4..5 leaves 3..4. Deleting 5..7
            ' cuts it to 3..4. A range entirely left of StartCol matches no case and is left
            ' alone.
            If _mergedRanges(lCol).IsAnchored Then
                If StartCol < _mergedRanges(lCol).Range.StartColumn AndAlso StartCol + Count <= _mergedRanges(lCol).Range.StartColumn Then
                    _mergedRanges(lCol).Range.StartColumn = _mergedRanges(lCol).Range.StartColumn - Count
                    _mergedRanges(lCol).Range.EndColumn = _mergedRanges(lCol).Range.EndColumn - Count
                ElseIf StartCol <= _mergedRanges(lCol).Range.StartColumn AndAlso StartCol + Count > _mergedRanges(lCol).Range.StartColumn Then
                    ' Every adjustment loop here skips an unanchored range. Its cells get MergeIndex
                    ' -1, the value used for cells outside any merge.
                    _mergedRanges(lCol).IsAnchored = False
                    For aRow = _mergedRanges(lCol).Range.StartRow To _mergedRanges(lCol).Range.EndRow
                        For aCol = _mergedRanges(lCol).Range.StartColumn To _mergedRanges(lCol).Range.EndColumn
                            _rows(_rowOrder(aRow)).CellDetails(_columnOrder(aCol)).MergeIndex = -1
                        Next
                    Next
                ElseIf StartCol > _mergedRanges(lCol).Range.StartColumn AndAlso StartCol + Count <= _mergedRanges(lCol).Range.EndColumn Then
                    _mergedRanges(lCol).Range.EndColumn -= Count
                ElseIf StartCol <= _mergedRanges(lCol).Range.EndColumn AndAlso StartCol + Count > _mergedRanges(lCol).Range.EndColumn Then
                    _mergedRanges(lCol).Range.EndColumn = StartCol - 1
                End If
            End If
        Next

        ' Ajusta las columnas de referencia del estado del cursor.
        If StartCol < _cursorState.MinWidth AndAlso StartCol + Count <= _cursorState.MinWidth Then
            ' This reference column lies wholly right of the deleted block, so it moves left by
            ' Count. Its anchor column follows when it is also right of the block. If the block
            ' swallowed the anchor, a new anchor is searched for.
            _cursorState.MinWidth = _cursorState.MinWidth - Count
            If StartCol < _cursorState.MinSize.Height AndAlso StartCol + Count <= _cursorState.MinSize.Height Then
                _cursorState.MinSize.Height = _cursorState.MinSize.Height - Count
            ElseIf StartCol <= _cursorState.MinSize.Height AndAlso StartCol + Count > _cursorState.MinSize.Height Then
                _cursorState.MinSize.Width = _emptyIndex
                _cursorState.MinSize.Height = _emptyIndex

                ' Walks upward from the row above _firstRow through the visible rows of column
                ' MinWidth and stops at the first cell with MergeIndex -1, which becomes MinSize
                ' (Width holds the row, Height the column). If nothing stops the loop, aRow ends
                ' at -1 and the merged range of the nearest visible merged cell supplies its
                ' anchor instead. If no visible row exists, MinSize stays empty. _columnOrder is
                ' compacted only below, so the column still sits at MinWidth + Count in it.
                If _firstRow > 0 Then
                    lCol = _emptyIndex
                    ' Example: with _firstRow 3, rows 2, 1 and 0 are checked in that order. If row
                    ' 2 is merged in that column and row 1 is not, MinSize becomes row 1 in column
                    ' MinWidth.
                    For aRow = _firstRow - 1 To 0 Step -1
                        If Not _rows(_rowOrder(aRow)).IsHidden Then
                            If _rows(_rowOrder(aRow)).CellDetails(_columnOrder(_cursorState.MinWidth + Count)).MergeIndex = -1 Then
                                Exit For
                            Else
                                If lCol = _emptyIndex Then lCol = aRow
                            End If
                        End If
                    Next
                    If aRow >= 0 Then
                        _cursorState.MinSize.Width = aRow
                        _cursorState.MinSize.Height = _cursorState.MinWidth
                    Else
                        If lCol <> _emptyIndex Then
                            _cursorState.MinSize.Width = _mergedRanges(_rows(_rowOrder(lCol)).CellDetails(_columnOrder(_cursorState.MinWidth + Count)).MergeIndex).Range.StartRow
                            _cursorState.MinSize.Height = _mergedRanges(_rows(_rowOrder(lCol)).CellDetails(_columnOrder(_cursorState.MinWidth + Count)).MergeIndex).Range.StartColumn
                        End If
                    End If
                End If
            End If
        ElseIf StartCol <= _cursorState.MinWidth AndAlso StartCol + Count > _cursorState.MinWidth Then
            ' The reference column itself was deleted, so it and its anchor are both set to
            ' _emptyIndex.
            _cursorState.MinWidth = _emptyIndex
            _cursorState.MinSize.Width = _emptyIndex
            _cursorState.MinSize.Height = _emptyIndex
        End If

        If StartCol < _cursorState.MinHeight AndAlso StartCol + Count <= _cursorState.MinHeight Then
            ' The second reference column, MinHeight, and its anchor MaxSize follow the same rules
            ' as MinWidth and MinSize above.
            _cursorState.MinHeight = _cursorState.MinHeight - Count
            If StartCol < _cursorState.MaxSize.Height AndAlso StartCol + Count <= _cursorState.MaxSize.Height Then
                _cursorState.MaxSize.Height = _cursorState.MaxSize.Height - Count
            ElseIf StartCol <= _cursorState.MaxSize.Height AndAlso StartCol + Count > _cursorState.MaxSize.Height Then
                _cursorState.MaxSize.Width = _emptyIndex
                _cursorState.MaxSize.Height = _emptyIndex

                If _firstRow > 0 Then
                    lCol = _emptyIndex
                    ' This search works the same way as the one for MinSize, but in column
                    ' MinHeight + Count of the old order.
                    For aRow = _firstRow - 1 To 0 Step -1
                        If Not _rows(_rowOrder(aRow)).IsHidden Then
                            If _rows(_rowOrder(aRow)).CellDetails(_columnOrder(_cursorState.MinHeight + Count)).MergeIndex = -1 Then
                                Exit For
                            Else
                                If lCol = _emptyIndex Then lCol = aRow
                            End If
                        End If
                    Next
                    If aRow >= 0 Then
                        _cursorState.MaxSize.Width = aRow
                        _cursorState.MaxSize.Height = _cursorState.MinHeight
                    Else
                        If lCol <> _emptyIndex Then
                            _cursorState.MaxSize.Width = _mergedRanges(_rows(_rowOrder(lCol)).CellDetails(_columnOrder(_cursorState.MinHeight + Count)).MergeIndex).Range.StartRow
                            _cursorState.MaxSize.Height = _mergedRanges(_rows(_rowOrder(lCol)).CellDetails(_columnOrder(_cursorState.MinHeight + Count)).MergeIndex).Range.StartColumn
                            ' After the merged-range fallback, a MaxSize that lands on the same
                            ' cell as MinSize is cleared rather than kept as a duplicate.
                            If _cursorState.MinSize.Width = _cursorState.MaxSize.Width AndAlso _
                               _cursorState.MinSize.Height = _cursorState.MaxSize.Height Then
                                _cursorState.MaxSize.Width = _emptyIndex
                                _cursorState.MaxSize.Height = _emptyIndex
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf StartCol <= _cursorState.MinHeight AndAlso StartCol + Count > _cursorState.MinHeight Then
            ' The MinHeight column was deleted, so it and its MaxSize anchor are set to
            ' _emptyIndex.
            _cursorState.MinHeight = _emptyIndex
            _cursorState.MaxSize.Width = _emptyIndex
            _cursorState.MaxSize.Height = _emptyIndex
        End If

        ' The block is cut so it ends at the last column. For example, with 5 columns, StartCol 3
        ' and Count 10, Count becomes 2.
        If Count > _columnCount - StartCol Then
            Count = _columnCount - StartCol
        End If
        For lCol = 0 To Count - 1
            ' nCol is the storage slot of the column being removed. _columnOrder still holds the
            ' old layout at this point.
            nCol = _columnOrder(StartCol + lCol)
            For aRow = 0 To _rowCount - 1
                ' Releases the per-cell references taken on insertion. Every cell counts once in
                ' its FormatIndex format's BorderWeight, and once in its BorderIndex style's Weight unless
                ' BorderIndex is 0.
                _cellFormats(_rows(aRow).CellDetails(nCol).FormatIndex).BorderWeight -= 1
                If _rows(aRow).CellDetails(nCol).BorderIndex <> 0 Then _
                    CellStyles(_rows(aRow).CellDetails(nCol).BorderIndex).Weight -= 1
            Next
            ' A column whose Index is not -1 owns a DropDownComboBox in _editorControls, keyed by
            ' that Index as text. Its handlers are detached, and it is removed from the collection
            ' and disposed before the slot is overwritten.
            If _columns(nCol).Index <> -1 Then
                sNameCol = _columns(nCol).Index.ToString
                cboEditor = CType(_editorControls(sNameCol), DropDownComboBox)
                RemoveHandler cboEditor.KeyDown, AddressOf OnMaskEditorKeyDown
                RemoveHandler cboEditor.KeyPress, AddressOf OnMaskEditorKeyPress
                RemoveHandler cboEditor.TextChanged, AddressOf OnMaskEditorValueChanging
                RemoveHandler cboEditor.KeyUp, AddressOf OnMaskEditorKeyUp
                RemoveHandler cboEditor.DropDown, AddressOf OnComboDropDown
                RemoveHandler cboEditor.DropDownClosed, AddressOf OnComboDropDownClosed
                RemoveHandler cboEditor.SelectedValueChanged, AddressOf OnComboSelectedValueChanged
                RemoveHandler cboEditor.SelectedIndexChanged, AddressOf OnComboSelectedIndexChanged
                ' Eliminar de la Collection los controls de las celdas.
                _editorControls.Remove(sNameCol)

                ' Eliminar el control de la grilla
                cboEditor.Dispose()
                cboEditor = Nothing
            End If
            ' The last live slot is moved into the removed slot, which keeps live data packed at
            ' the front. The order entry that pointed at the last slot is redirected to nCol, and
            ' the removed position now points at the dead slot. Example: with order [0,1,2,3],
            ' deleting position 1 gives [0,3,2,1].
            If nCol < _columnCount - 1 - lCol Then
                _columns(nCol) = _columns(_columnCount - 1 - lCol)
                For aRow = 0 To _rowCount - 1
                    _rows(aRow).CellDetails(nCol) = _rows(aRow).CellDetails(_columnCount - 1 - lCol)
                Next
            End If
            For aCol = 0 To _columnCount - 1
                If _columnOrder(aCol) = _columnCount - 1 - lCol Then
                    _columnOrder(aCol) = nCol
                    _columnOrder(StartCol + lCol) = _columnCount - 1 - lCol
                    Exit For
                End If
            Next
        Next
        ' Closes the gap in the order array. In the example, positions 1 and 2 take the entries
        ' from 2 and 3, and after truncation the order is [0,2,1]. Position 2 now reaches old
        ' display column 3 through slot 1.
        For aCol = StartCol To _columnCount - 1 - Count
            _columnOrder(aCol) = _columnOrder(aCol + Count)
        Next
        _columnCount = _columnCount - Count
        ' The dead slots sit at the end, so truncating to the new count drops exactly them. These
        ' arrays end with an upper bound of _columnCount - 1, with no spare slot.
        ReDim Preserve _columns(_columnCount - 1)
        ReDim Preserve _columnOrder(_columnCount - 1)
        For aRow = 0 To _rowCount - 1
            ReDim Preserve _rows(aRow).CellDetails(_columnCount - 1)
        Next

        ' 3) Ajusta las columnas fijas y la columna izquierda visible.
        If StartCol < _firstColumn Then
            ' Example with _firstColumn 2 and 3 fixed columns (2..4). Deleting 2 at 0 gives first
            ' column 0 with 3 fixed. Deleting columns 1..2 gives first column 1 with 2 fixed.
            ' Deleting a block that reaches past column 4 leaves no fixed columns.
            If StartCol + Count <= _firstColumn Then
                _firstColumn = _firstColumn - Count
            ElseIf StartCol + Count <= _firstColumn + _fixedColumnCount Then
                _fixedColumnCount = _firstColumn + _fixedColumnCount - (StartCol + Count)
                _firstColumn = StartCol
            Else
                _firstColumn = StartCol
                _fixedColumnCount = 0
            End If
            _scrollLeftColumn = _firstColumn + _fixedColumnCount
            bNewHScroll = True
        ElseIf StartCol < _firstColumn + _fixedColumnCount Then
            ' The block starts inside the fixed area. With first column 2 and 3 fixed, deleting
            ' column 3 leaves 2 fixed, while deleting 3..5 leaves only column 2 fixed.
            If StartCol + Count <= _firstColumn + _fixedColumnCount Then
                _fixedColumnCount = _fixedColumnCount - Count
            Else
                _fixedColumnCount = StartCol - _firstColumn
            End If
            _scrollLeftColumn = _firstColumn + _fixedColumnCount
            bNewHScroll = True
        End If

        ' 3.1) Chequea si la CurrentCol cae en la misma columna de la nueva lista y
        '    resetea los objetos.
        lAre = New RenteTia.CellRange
        lRange = New RenteTia.CellRange
        lCurrentCol = _currentColumn
        ' _columnCount is already reduced here. If the current column was deleted, the cursor
        ' takes the first visible column from StartCol rightwards. Failing that, it takes the
        ' nearest visible column to the left, not before _firstColumn, and otherwise -1. A current
        ' column right of the block moves left by Count.
        If StartCol <= _currentColumn Then
            If _currentColumn < StartCol + Count AndAlso StartCol < _columnCount Then
                If _columns(_columnOrder(StartCol)).IsHidden Then
                    For lCol = StartCol To _columnCount - 1
                        If Not _columns(_columnOrder(lCol)).IsHidden Then Exit For
                    Next
                    If lCol > _columnCount - 1 Then
                        If StartCol > _firstColumn Then
                            If _columns(_columnOrder(StartCol - 1)).IsHidden Then
                                For lCol = StartCol - 1 To _firstColumn Step -1
                                    If Not _columns(_columnOrder(lCol)).IsHidden Then Exit For
                                Next
                                If lCol < _firstColumn Then lCurrentCol = -1 Else lCurrentCol = lCol
                            Else
                                lCurrentCol = StartCol - 1
                            End If
                        Else
                            lCurrentCol = -1
                        End If
                    Else
                        lCurrentCol = lCol
                    End If
                Else
                    lCurrentCol = StartCol
                End If
            ElseIf _currentColumn < StartCol + Count AndAlso StartCol = _columnCount Then
                If StartCol > _firstColumn Then
                    If _columns(_columnOrder(StartCol - 1)).IsHidden Then
                        For lCol = StartCol - 1 To _firstColumn Step -1
                            If Not _columns(_columnOrder(lCol)).IsHidden Then Exit For
                        Next
                        If lCol < _firstColumn Then lCurrentCol = -1 Else lCurrentCol = lCol
                    Else
                        lCurrentCol = StartCol - 1
                    End If
                Else
                    lCurrentCol = -1
                End If
            Else
                lCurrentCol = _currentColumn - Count
            End If
        End If

        For Each lRange In _selectedRanges
            ' Example for a selected range over columns 2..6. Deleting 4..5 leaves 2..4, and a
            ' cursor on 5 or 6 moves to 4. Deleting 5..7 cuts it to 2..4. A block wholly to its
            ' left shifts it. A block that covers the whole range makes SelectCell reselect the
            ' cursor cell and ends the loop.
            If StartCol <= lRange.LastCol Then
                If StartCol > lRange.FirstCol AndAlso StartCol + Count > lRange.LastCol Then
                    If lCurrentCol >= StartCol AndAlso lCurrentCol <= lRange.LastCol Then lCurrentCol = StartCol - 1
                    lRange.LastCol = StartCol - 1
                ElseIf StartCol >= lRange.FirstCol AndAlso StartCol + Count <= lRange.LastCol Then
                    If lCurrentCol <= lRange.LastCol AndAlso lRange.LastCol - lCurrentCol < Count Then lCurrentCol = lRange.LastCol - Count
                    lRange.LastCol = lRange.LastCol - Count
                ElseIf StartCol < lRange.FirstCol AndAlso StartCol + Count <= lRange.FirstCol Then
                    lRange.FirstCol = lRange.FirstCol - Count
                    lRange.LastCol = lRange.LastCol - Count
                ElseIf StartCol < lRange.FirstCol AndAlso StartCol + Count <= lRange.LastCol Then
                    lRange.FirstCol = StartCol
                    lRange.LastCol = lRange.LastCol - Count
                ElseIf StartCol <= lRange.FirstCol AndAlso StartCol + Count > lRange.LastCol Then
                    SelectCell(_currentRow, lCurrentCol)
                    Exit For
                End If
            End If
        Next

        ' 4) Actualiza los objetos.
        If _currentColumn <> lCurrentCol Then
            ' The events check the new current column against the reduced _columnCount.
            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                If _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then RaiseEvent CellLeave(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If
            _currentColumn = lCurrentCol
            If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex Then
                If _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
            End If
        End If

        ' 5) Actualiza las barras de desplazamiento y redibuja la grilla
        UpdateScrollBars()

        ' When the fixed or first columns changed, the horizontal bar returns to its minimum.
        ' Either way, _scrollLeftColumn is then read from _columnMaximums at the bar's value,
        ' which replaces the value set earlier.
        If HorizontalScrollEnabled Then
            If bNewHScroll Then _horizontalScrollBar.Value = _horizontalScrollBar.Mininum
            _scrollLeftColumn = _columnMaximums(_horizontalScrollBar.Value)
        End If

        ' The grid is redrawn only when _autoRedraw is set.
        If _autoRedraw Then RedrawGrid(True)
    End Sub

End Class
