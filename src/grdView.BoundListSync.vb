' Keeps the grid's rows in step with a list bound through a CurrencyManager. Cell enter and leave
' handlers start, commit or cancel IEditableObject edits on the current list item, and
' OnListChanged applies list notifications (added, changed, deleted, moved, reset, schema changes)
' to the grid's rows and cell flags. Reentrancy is controlled through flags on _editState: methods
' that call into the currency manager set a flag inside Try/Finally, and OnListChanged or the
' other handlers check those flags to skip notifications the grid caused itself. _editActive is
' set by CommitNewRow and cleared on each enter and leave. A column-letter converter and a check
' of a 20-character key complete the file.
#Region "Project Imports"

Imports System.ComponentModel

#End Region ' Project Imports


Partial Public Class grdView
    Inherits Control


#Region "Private Variables"

    ''' <summary>
    ''' Key text read by ValidateSerialNumber; any length other than 20 characters makes that check
    ''' return False at once.
    ''' </summary>
    Private _licenseKey As String

#End Region ' Private Variables


#Region "Read-only Fields"

#End Region ' Read-only Fields


#Region "Private Methods"

    ''' <summary>
    ''' Cancels the pending edit on the current list item and, if the same object is still current
    ''' afterwards, calls BeginEdit again so the item stays in edit mode with its values rolled
    ''' back. IsVisible stays set for the whole call, so OnListChanged ignores the ItemChanged and
    ''' ItemDeleted notifications the cancel raises and ValidateRowEdit does not call back in.
    ''' </summary>
    Private Sub ReopenCurrentEdit()
        _editState.IsVisible = True
        Try
            Dim editable As IEditableObject
            Dim previous As Object = Nothing

            ' Current is only read while Position is a valid list index, so an empty list
            ' (Position -1) leaves previous as Nothing.
            If _currencyManager.Position >= 0 AndAlso _
               _currencyManager.Position < _currencyManager.List.Count Then
                previous = _currencyManager.Current
            End If
            _currencyManager.CancelCurrentEdit()
            editable = Nothing
            If _currencyManager.Position >= 0 AndAlso _
               _currencyManager.Position < _currencyManager.List.Count Then
                editable = TryCast(_currencyManager.Current, IEditableObject)
            End If
            ' The reference comparison matters: if the cancel removed an item created by AddNew, a
            ' different item becomes current, and that item is not put into edit mode.
            If Not editable Is Nothing AndAlso previous Is editable Then
                editable.BeginEdit()
            End If
        Finally
            _editState.IsVisible = False
        End Try
    End Sub

    ''' <summary>
    ''' Used by EnterCell when the new-row placeholder is entered; the end-edit and the AddNew both
    ''' run while IsSelected is set.
    ''' </summary>
    Private Sub CommitPendingEdit()
        _editState.IsSelected = True
        Try
            CommitAndAddNew()
        Finally
            _editState.IsSelected = False
        End Try
    End Sub

    ''' <summary>
    ''' Commits the current item, then asks the list for a new one; does nothing when the grid is
    ''' unbound. Clearing IsSorted first makes the next ValidateRowEdit treat the row as freshly
    ''' added. IsHidden covers AddNew so OnListChanged skips the ItemAdded it raises, as the grid
    ''' already shows that item as its new-row placeholder.
    ''' </summary>
    Private Sub CommitAndAddNew()
        If Not _currencyManager Is Nothing Then
            _editState.IsSorted = False
            _editState.IsUnderlined = True
            Try
                _currencyManager.EndCurrentEdit()
            Finally
                _editState.IsUnderlined = False
            End Try
            _editState.IsHidden = True
            Try
                _currencyManager.AddNew()
            Finally
                _editState.IsHidden = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Moves the currency manager to the list item behind a grid row and starts an edit on it.
    ''' Nothing happens while IsDirty is set (schema rebuild in OnListChanged) or while IsEditable
    ''' is set.
    ''' </summary>
    Private Sub BeginCellEdit(ByVal rowIndex As Integer, ByVal columnIndex As Integer)
        Dim editable As IEditableObject

        If _editState.IsDirty Then
            Return
        End If
        _editState.IsSelected = True

        Try
            If Not _editState.IsEditable Then
                ' don't change the position when we reach the new grid row
                If Not HasNewRow OrElse rowIndex <> _rowCount - 1 Then
                    Try
                        ' Grid rows sit _firstRow rows below list indices: with _firstRow 1, grid
                        ' row 3 selects list position 2.
                        _currencyManager.Position = rowIndex - _firstRow
                    Catch ex As Exception
                        ' A failing Position setter is reported through DataError; if the handler
                        ' clears ThrowException, the method goes on with whatever item is current.
                        Dim e As New DataErrorEventArgs(rowIndex, columnIndex, ex)
                        RaiseEvent DataError(Me, e)
                        If e.ThrowException Then
                            Throw e.Exception
                        End If
                    End Try
                    ' Items that do not implement IEditableObject are selected but get no
                    ' BeginEdit.
                    editable = TryCast(_currencyManager.Current, IEditableObject)

                    If Not editable Is Nothing Then
                        editable.BeginEdit()
                    End If
                End If
            End If
        Finally
            _editState.IsSelected = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs when a cell becomes current. On the new-row placeholder it first commits any pending
    ''' edit and adds a list item, then fills each data column's caption from DefaultValueNeeded. It
    ''' then decides the current list item, either by starting an edit on the entered row or by
    ''' falling back to the currency manager's position when the row is out of range, and finally
    ''' raises RowEnter.
    ''' </summary>
    Private Sub EnterCell(ByVal rowIndex As Integer, ByVal columnIndex As Integer)
        Dim col As Integer
        Dim committed As Boolean

        ' When HasNewRow is set, the last grid row is the placeholder for a new item.
        If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
            If Not _currencyManager Is Nothing Then
                CommitPendingEdit()
                committed = True
            End If
            If rowIndex >= 0 AndAlso rowIndex < _rowCount Then
                For col = _firstColumn To _columnCount - 1
                    Dim args As New CellValueEventArgs(rowIndex, col)
                    RaiseEvent DefaultValueNeeded(Me, args)
                    ' Display positions go through _rowOrder and _columnOrder to reach the stored
                    ' row and cell, so the default lands on the cell the user sees.
                    _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(col)).Caption = CStr(args.Value)

                    _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(col)).IsVisible = True
                Next col
            End If
        End If
        If rowIndex >= 0 AndAlso rowIndex < _rowCount Then
            ' Only the columns before _firstColumn are flagged here; data columns of the
            ' placeholder were flagged above.
            For col = 0 To _firstColumn - 1
                _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(col)).IsVisible = True
            Next col
        End If
        ' Cleared so the next CommitNewRow on this row pushes its values again.
        _editActive = False

        '  set the current element if we receive it, otherwise set the previous

        If Not _currencyManager Is Nothing Then
            If rowIndex < _rowCount Then
                ' we have a new current cell
                If Not _editState.IsEnabled AndAlso Not committed AndAlso _currencyManager.Count > 0 Then
                    BeginCellEdit(rowIndex, columnIndex)
                End If
            Else
                If _currencyManager.Count > 0 Then
                    ' Example: Position 4 with _firstRow 1 gives grid row 5; an empty list gives
                    ' -1.
                    _currentRow = _currencyManager.Position + _firstRow
                Else
                    _currentRow = -1
                End If

                SetCurrentCell(_currentRow, _currentColumn)
                If _currentRow >= 0 AndAlso _currentRow < _rowCount Then
                    For col = 0 To _columnCount - 1
                        _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(col)).IsVisible = True
                    Next col
                End If
                ' RowEnter below then reports the row actually selected, not the out-of-range one
                ' passed in.
                rowIndex = _currentRow
            End If
        End If

        ' RowEnter is raised only when neither current coordinate equals _emptyIndex and both lie
        ' inside the grid.
        If _currentRow <> _emptyIndex AndAlso Not _currentColumn = _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
            RaiseEvent RowEnter(Me, New CellEventArgs(rowIndex, columnIndex))
        End If
    End Sub

    ''' <summary>
    ''' Settles the current list item's edit when a cell is left. With IsSorted clear and no grid
    ''' edit pending (first visit, or just after a sync) it only restarts the edit through
    ''' ReopenCurrentEdit, unless that method is already running. With grid edits pending it commits
    ''' them; on failure it reports DataError, cancels, and either flags the row's cells or removes
    ''' the row. IsSorted ends up set on every path.
    ''' </summary>
    Private Sub ValidateRowEdit(ByVal rowIndex As Integer, ByVal columnIndex As Integer)
        If Not _editState.IsSorted AndAlso Not _editActive Then
            ' this is either the first time, or we just
            ' performed a sync.
            If Not _editState.IsVisible Then
                _editState.IsSelected = True
                Try
                    ReopenCurrentEdit()
                Finally
                    _editState.IsSelected = False
                End Try
            End If
        Else
            ' we have transitions to do
            If _editActive Then
                ' IsWrapped makes OnListChanged ignore the ItemAdded and ItemChanged the commit
                ' raises and mark cells on ItemMoved instead.
                _editState.IsWrapped = True
                Try
                    _currencyManager.EndCurrentEdit()
                Catch ex As Exception
                    Dim e As New DataErrorEventArgs(rowIndex, columnIndex, ex)
                    Dim col As Integer
                    RaiseEvent DataError(Me, e)
                    If e.ThrowException Then
                        Throw e.Exception
                    End If
                    ' Rolls the item back to its last committed values before the grid row is
                    ' brought in line with it.
                    ReopenCurrentEdit()
                    If _editState.IsSorted Then
                        If rowIndex >= 0 AndAlso rowIndex < _rowCount Then
                            For col = 0 To _columnCount - 1
                                _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(col)).IsVisible = True
                            Next col
                        End If
                    Else
                        ' IsSorted still clear means the item came from CommitAndAddNew and was
                        ' never committed, so its grid row is dropped along with it.
                        RemoveRow(rowIndex, False, False, False)
                    End If
                Finally
                    _editState.IsWrapped = False
                End Try
            End If
        End If
        _editState.IsSorted = True
    End Sub

    ''' <summary>
    ''' Raises RowLeave, settles the list edit through ValidateRowEdit, and, when the new-row
    ''' placeholder is left, clears its captions. With moveToCurrent it also picks a new current row
    ''' and raises RowEnter and CellEnter for it.
    ''' </summary>
    Private Sub LeaveCell(ByVal rowIndex As Integer, ByVal columnIndex As Integer, Optional ByVal moveToCurrent As Boolean = False)
        Dim col As Integer
        Dim fixedCol As Integer

        If _currentRow <> _emptyIndex AndAlso Not _currentColumn = _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
            RaiseEvent RowLeave(Me, New CellEventArgs(rowIndex, columnIndex))
        End If

        ' Skipped while a Reset is handled (IsEnabled) and when the bound list is empty.
        If Not _currencyManager Is Nothing AndAlso Not _editState.IsEnabled AndAlso _currencyManager.Count > 0 Then
            ValidateRowEdit(rowIndex, columnIndex)
        End If

        If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
            ' we are leaving the new row
            If rowIndex >= 0 AndAlso rowIndex < _rowCount Then
                For col = _firstColumn To _columnCount - 1
                    _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(col)).Caption = Nothing
                    _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(col)).IsVisible = True
                Next col
            End If
            If moveToCurrent Then
                If Not _currencyManager Is Nothing Then
                    If _currencyManager.Count > 0 Then
                        ' Bound grids follow the currency manager: Position 2 with _firstRow 1
                        ' selects grid row 3.
                        _currentRow = _currencyManager.Position + _firstRow
                    Else
                        _currentRow = -1
                    End If
                Else
                    ' Unbound grids pick the row just above the placeholder. With _rowCount 5 and
                    ' _firstRow 1 there are 4 rows past the header, so row 3 becomes current; with
                    ' only the placeholder left the current row is -1.
                    If _rowCount - _firstRow >= 2 Then
                        _currentRow = _rowCount - 2
                    Else
                        _currentRow = -1
                    End If
                End If

                SetCurrentCell(_currentRow, _currentColumn)
                If _currentRow >= 0 AndAlso _currentRow < _rowCount Then
                    For col = 0 To _columnCount - 1
                        _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(col)).IsVisible = True
                    Next col
                End If
                If _currentRow <> _emptyIndex AndAlso Not _currentColumn = _emptyIndex AndAlso _
                   _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                    RaiseEvent RowEnter(Me, _
                                        New CellEventArgs(_currentRow, _currentColumn))
                    RaiseEvent CellEnter(Me, _
                                         New CellEventArgs(_currentRow, _currentColumn))
                End If
            End If
        End If

        If rowIndex >= 0 AndAlso rowIndex < _rowCount Then
            For fixedCol = 0 To _firstColumn - 1
                _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(fixedCol)).IsVisible = True
            Next fixedCol
        End If

        ' Every leave resets the flag, so grid edits on the next row start unpushed.
        _editActive = False
    End Sub

    ''' <summary>
    ''' On the first edit of the new-row placeholder, pushes its captions to the data source and
    ''' adds a fresh placeholder. Columns whose IsSelected is set go through SetCellValue, and a
    ''' False result suppresses CellValueChanged for that column; in virtual mode the other columns
    ''' go out through CellValuePushed. _editActive makes this run once per row visit.
    ''' </summary>
    Private Sub CommitNewRow()
        If Not _editActive Then
            _editActive = True
            If HasNewRow AndAlso _currentRow = _rowCount - 1 Then
                ' we need to push the values of the new row
                ' into the list
                Dim col As Integer
                Dim valueChanged As Boolean
                If IsVirtualMode Then
                    RaiseEvent NewRowNeeded(Me, EventArgs.Empty)
                End If
                For col = _firstColumn To _columnCount - 1
                    valueChanged = True
                    If _columns(_columnOrder(col)).IsSelected Then
                        If Not SetCellValue(_currentRow, col, _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(col)).Caption) Then
                            valueChanged = False
                        End If
                    ElseIf IsVirtualMode Then
                        Dim args As New CellValueEventArgs(_currentRow, col)
                        args.Value = _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(col)).Caption
                        RaiseEvent CellValuePushed(Me, args)
                    End If
                    If valueChanged Then
                        ' value has been changed
                        RaiseEvent CellValueChanged(Me, _
                                                    New CellEventArgs(_currentRow, col))
                    End If
                Next col
                ' The inserted row becomes the new placeholder, so the row just filled turns into
                ' an ordinary data row.
                InsertRow("", -1, True, True, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' rowIndex is passed straight to RemoveAt, so it is a list index, not a grid row. IsBold makes
    ''' OnListChanged skip the ItemDeleted this raises.
    ''' </summary>
    Private Sub RemoveRowAt(ByVal rowIndex As Integer)
        _editState.IsSelected = True
        Try
            _editState.IsBold = True
            Try
                _currencyManager.RemoveAt(rowIndex)
            Finally
                _editState.IsBold = False
            End Try
        Finally
            _editState.IsSelected = False
        End Try
    End Sub

    ''' <summary>
    ''' Applies one list notification to the grid. Most cases are skipped when the matching
    ''' _editState flag shows the grid caused the change; otherwise rows are added, flagged or
    ''' removed, the current row follows the list position, and the grid redraws when _autoRedraw is
    ''' on.
    ''' </summary>
    Private Sub OnListChanged(ByVal e As ListChangedEventArgs)
        Dim col As Integer
        Dim valueChanged As Boolean
        Dim args As CellValueEventArgs
        Dim colIndex As Integer
        Dim rowIndex As Integer
        Dim propertyName As String
        Dim lastRow As Integer
        Dim row As Integer
        Dim lastColumn As Integer

        Select Case e.ListChangedType
            Case ListChangedType.PropertyDescriptorAdded, _
                 ListChangedType.PropertyDescriptorDeleted, _
                 ListChangedType.PropertyDescriptorChanged

                ' IsDirty blocks BeginCellEdit while columns and rows are rebuilt.
                _editState.IsDirty = True
                Try
                    ReopenCurrentEdit()
                    RebuildAutoColumns()
                    '  Quite frankly, this is overkill, but I know of
                    '  no other way in the general case to handle it...
                    RefreshRowsFromList()
                Finally
                    _editState.IsDirty = False
                End Try
            Case ListChangedType.ItemAdded
                If Not _editState.IsHidden AndAlso Not _editState.IsWrapped Then
                    ' Adds grid rows until the data rows (header rows and placeholder excluded)
                    ' match the list. Example: _rowCount 6, _firstRow 1 and a placeholder give 4
                    ' data rows; a list of 5 items adds one row.
                    Do While _rowCount - _firstRow - IIf(HasNewRow, 1, 0) < _currencyManager.Count
                        ' No pending grid edit: a row is appended and the current row's captions
                        ' are pushed, as CommitNewRow does.
                        If Not _editState.IsSorted AndAlso Not _editActive Then
                            InsertRow("", -1, True, True, False)
                            If IsVirtualMode Then
                                RaiseEvent NewRowNeeded(Me, EventArgs.Empty)
                            End If
                            For col = _firstColumn To _columnCount - 1
                                valueChanged = True
                                If _columns(_columnOrder(col)).IsSelected Then
                                    If Not SetCellValue(_currentRow, col, _
                                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(col)).Caption) Then
                                        valueChanged = False
                                    End If
                                ElseIf IsVirtualMode Then
                                    args = New CellValueEventArgs(_currentRow, col)
                                    args.Value = _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(col)).Caption
                                    RaiseEvent CellValuePushed(Me, args)
                                End If

                                If valueChanged Then
                                    ' value has been changed
                                    RaiseEvent CellValueChanged(Me, _
                                                                New CellEventArgs(_currentRow, col))
                                End If
                            Next col

                        Else
                            ' an item was added while a new row is current in the grid:
                            ' skip ahead a row, leaving room for the newly edited data
                            InsertRow("", e.NewIndex + _firstRow, False, True, False)
                            ' The inserted row takes the data, so the placeholder captions are
                            ' cleared to keep it blank.
                            If HasNewRow Then
                                For col = _firstColumn To _columnCount - 1
                                    _rows(_rowOrder(_rowCount - 1)).CellDetails(_columnOrder(col)).Caption = Nothing
                                Next col
                            End If
                        End If
                    Loop

                    MoveToListPosition()

                    ' Later leaves then take the commit branch of ValidateRowEdit.
                    _editState.IsSorted = True

                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                End If

            Case ListChangedType.ItemChanged
                ' Ignored while ReopenCurrentEdit runs or a commit is in progress. With a property
                ' name, only columns whose caption matches it (case-insensitive, invariant
                ' culture) report a change; with no property descriptor, every column whose
                ' IsSelected is set reports one.
                If Not _editState.IsVisible AndAlso Not _editState.IsWrapped Then
                    propertyName = Nothing
                    If Not e.PropertyDescriptor Is Nothing Then
                        propertyName = e.PropertyDescriptor.Name
                    End If
                    ' List index 2 with _firstRow 1 is grid row 3.
                    rowIndex = e.NewIndex + _firstRow
                    For col = 0 To _columnCount - 1
                        If _columns(_columnOrder(col)).IsSelected Then
                            If Not String.IsNullOrEmpty(propertyName) Then
                                If String.Compare(_columns(_columnOrder(col)).Caption, propertyName, _
                                True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                                    RaiseEvent CellValueChanged(Me, _
                                                                New CellEventArgs(rowIndex, col))
                                    _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(col)).IsVisible = True
                                End If
                            Else
                                ' an item has been changed
                                RaiseEvent CellValueChanged(Me, _
                                                            New CellEventArgs(rowIndex, col))
                                _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(col)).IsVisible = True
                            End If
                        End If
                    Next col
                    MoveToListPosition()
                    If _autoRedraw Then
                        RedrawGrid(False)
                    End If
                End If
            Case ListChangedType.ItemDeleted
                ' Skipped during ReopenCurrentEdit and RemoveRowAt, whose deletions the grid does
                ' not mirror here.
                If Not _editState.IsVisible AndAlso Not _editState.IsBold Then
                    RemoveRow(e.NewIndex + _firstRow, False, False, False)
                    MoveToListPosition()

                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                End If
            Case ListChangedType.ItemMoved
                ' an item moved while the grid committed an edit:
                ' mark the cells of the rows in between
                If _editState.IsWrapped Then
                    ' Flags the cells between the old and new positions, clipped to the visible
                    ' area. Example: OldIndex 7, NewIndex 2, _firstRow 1 gives rows 3 to 8, capped
                    ' at the last visible row. A start above _scrollTopRow restarts at _firstRow
                    ' so the fixed rows are flagged too.
                    row = Math.Min(e.OldIndex, e.NewIndex) + _firstRow
                    lastRow = Math.Min(Math.Max(e.OldIndex, e.NewIndex) + _firstRow, GetLastVisibleRow())
                    lastColumn = GetLastVisibleColumn()
                    If row < _scrollTopRow Then
                        row = _firstRow
                    Else
                        row = Math.Max(row, _scrollTopRow)
                    End If

                    Do While row <= lastRow
                        ' After the fixed rows the loop jumps to _scrollTopRow, skipping rows
                        ' scrolled out of view.
                        If row = _firstRow + _fixedRowCount Then
                            row = _scrollTopRow
                            If row > lastRow Then
                                Exit Do
                            End If
                        End If
                        For colIndex = 0 To lastColumn
                            ' Columns follow the same pattern: fixed columns, then a jump to
                            ' _scrollLeftColumn.
                            If colIndex = _firstColumn + _fixedColumnCount Then
                                colIndex = _scrollLeftColumn
                                If colIndex > lastColumn Then
                                    Exit For
                                End If
                            End If
                            _rows(_rowOrder(row)).CellDetails(_columnOrder(colIndex)).IsVisible = True
                        Next colIndex
                        row = row + 1
                    Loop
                Else
                    If _autoRedraw Then
                        RedrawGrid(True)
                    End If
                End If
            Case ListChangedType.Reset
                ' IsItalic suppresses the reload; IsEnabled keeps EnterCell and LeaveCell from
                ' starting or validating edits while rows are rebuilt.
                If Not _editState.IsItalic Then
                    _editState.IsEnabled = True
                    Try
                        ReopenCurrentEdit()
                        RefreshRowsFromList()
                    Finally
                        _editState.IsEnabled = False
                    End Try
                End If
        End Select
    End Sub

    ''' <summary>
    ''' convert a number to a column name made of letters
    ''' </summary>
    ''' <param name="index">the number to convert</param>
    ''' <returns>The column name</returns>
    ''' <remarks></remarks>
    Private Function ColumnNameFromIndex(ByVal index As Long) As String
        ' Builds the name in base 26 with letters A to Z for 1 to 26 and no zero digit. Example:
        ' 28 gives remainder 2 ("B") and 1 left ("A"), so "AB"; 52 gives remainder 0, so "Z" with
        ' 52/26-1 = 1 left, then "A", so "AZ". An index of 0 gives "".
        Dim columnName As String
        Dim mantissa As Long

        mantissa = index
        columnName = ""
        ' mantissa / 26 is floating division, so the loop runs while mantissa is non-zero.
        While Not mantissa Mod 26 = 0 Or _
        Not mantissa / 26 = 0
            'the letters come out backwards - prepend each one
            If mantissa Mod 26 = 0 Then
                mantissa = CLng(mantissa / 26 - 1)
                columnName = "Z" + columnName
            Else
                ' Chr(64 + 1) is "A", so remainders 1 to 25 map to A to Y.
                columnName = Chr(CInt(64 + mantissa Mod 26)) + columnName
                mantissa = CLng(Int(mantissa / 26))
            End If
        End While
        ColumnNameFromIndex = columnName
    End Function

    ''' <summary>
    ''' Keeps digits, turns any other character that is not a capital letter into "0", and stops at
    ''' the first capital letter, which becomes its character code minus 80 followed by the rest of
    ''' the fragment unchanged. A fragment with no capital letter, such as "1x2", returns "", since
    ''' code is only set at a capital letter.
    ''' </summary>
    Private Function ExtractDigitCode(ByVal fragment As String) As String
        Dim digits As String
        'extracts the digits of a key fragment up to its first capital letter
        Dim position As Integer
        Dim rest As String
        Dim code As String

        digits = ""
        code = ""
        For position = 1 To Len(fragment)
            If Asc(Mid(fragment, position, 1)) >= 65 AndAlso _
            Asc(Mid(fragment, position, 1)) <= 90 Then
                ' IIf evaluates both branches, but Mid past the end returns "" rather than
                ' failing.
                rest = CStr(IIf(position < Len(fragment), _
                Mid(fragment, position + 1), ""))
                'the letter becomes a number, followed by the rest of the fragment
                code = digits + (Asc(Mid(fragment, position, 1)) - 80).ToString + rest
                Exit For
            ElseIf Asc(Mid(fragment, position, 1)) >= 48 AndAlso _
            Asc(Mid(fragment, position, 1)) <= 57 Then
                'this is a digit - keep it.
                digits = digits + Mid(fragment, position, 1)
            Else
                digits = digits + "0"
            End If
        Next position

        ExtractDigitCode = code
    End Function

    ''' <summary>
    ''' Splits the key into five 4-character fragments, converts each with ExtractDigitCode, and
    ''' requires four characters from each. Digits 1 and 3 of fragments two, four and three must
    ''' each match a formula over the digits of another fragment, and the fifth fragment must equal
    ''' four per-position sums.
    ''' </summary>
    Friend Function ValidateSerialNumber() As Boolean
        'return true if the serial number is valid, false otherwise
        Dim firstCheck As Integer
        Dim secondCheck As Integer
        Dim part1 As String
        Dim part2 As String
        Dim part3 As String
        Dim part4 As String
        Dim checksum As String
        Dim sum1 As Integer
        Dim sum2 As Integer
        Dim sum3 As Integer

        'sanity check - the key holds 5 fragments
        'each 4 characters in length
        If Not Len(_licenseKey) = 20 Then Return False

        'extract the digits of each fragment
        part1 = ExtractDigitCode(Mid(_licenseKey, 1, 4))
        part2 = ExtractDigitCode(Mid(_licenseKey, 5, 4))
        part3 = ExtractDigitCode(Mid(_licenseKey, 9, 4))
        part4 = ExtractDigitCode(Mid(_licenseKey, 13, 4))
        checksum = ExtractDigitCode(Mid(_licenseKey, 17, 4))

        'sanity check - 4 digits per fragment
        If Not (Len(part1) = 4) Or _
        Not (Len(part2) = 4) Or _
        Not (Len(part3) = 4) Or _
        Not (Len(part4) = 4) Or _
        Not (Len(checksum) = 4) Then
            Return False
        End If

        ' Mid results are strings, so + concatenates before the Integer conversion: digits 5 and 2
        ' form 52, not 7.
        firstCheck = ((CType(Mid(part1, 3, 1) + Mid(part1, 1, 1), Integer) * _
        CType(Mid(part1, 1, 1), Integer)) + CType(Mid(part1, 4, 1), Integer) + 4) Mod 10
        'the mod will guarantee that the result is only 1 digit
        If Not firstCheck.ToString = Mid(part2, 1, 1) Then Return False

        secondCheck = ((CType(Mid(part1, 2, 1) + Mid(part1, 4, 1), Integer) * _
        CType(Mid(part1, 2, 1), Integer)) + CType(Mid(part1, 3, 1), Integer) + 5) Mod 10
        If Not secondCheck.ToString = Mid(part2, 3, 1) Then Return False

        firstCheck = ((CType(Mid(part2, 2, 1) + Mid(part2, 4, 1), Integer) * _
        CType(Mid(part2, 2, 1), Integer)) + CType(Mid(part2, 3, 1), Integer) + 6) Mod 10
        If Not firstCheck.ToString = Mid(part4, 1, 1) Then Return False
        secondCheck = ((CType(Mid(part2, 3, 1) + Mid(part2, 1, 1), Integer) * _
        CType(Mid(part2, 1, 1), Integer)) + CType(Mid(part2, 4, 1), Integer) + 7) Mod 10
        If Not secondCheck.ToString = Mid(part4, 3, 1) Then Return False

        firstCheck = ((CType(Mid(part4, 2, 1) + Mid(part4, 4, 1), Integer) * _
        CType(Mid(part4, 2, 1), Integer)) + CType(Mid(part4, 3, 1), Integer) + 8) Mod 10
        If Not firstCheck.ToString = Mid(part3, 1, 1) Then Return False
        secondCheck = ((CType(Mid(part4, 3, 1) + Mid(part4, 1, 1), Integer) * _
        CType(Mid(part4, 1, 1), Integer)) + CType(Mid(part4, 4, 1), Integer) + 9) Mod 10
        If Not secondCheck.ToString = Mid(part3, 3, 1) Then Return False

        'checksum - run over the digits of the
        'first four fragments
        sum1 = (CType(Mid(part1, 1, 1) + Mid(part2, 1, 1) + _
        Mid(part3, 1, 1) + Mid(part4, 1, 1), Integer) + 7) Mod 10
        sum2 = (CType(Mid(part1, 2, 1) + Mid(part2, 2, 1) + _
        Mid(part3, 2, 1) + Mid(part4, 2, 1), Integer) + 6) Mod 10
        sum3 = (CType(Mid(part1, 3, 1) + Mid(part2, 3, 1) + _
        Mid(part3, 3, 1) + Mid(part4, 3, 1), Integer) + 8) Mod 10
        Dim sum4 As Integer
        sum4 = (CType(Mid(part1, 4, 1) + Mid(part2, 4, 1) + _
        Mid(part3, 4, 1) + Mid(part4, 4, 1), Integer) + 9) Mod 10
        If Not checksum.Equals(sum1.ToString() + sum2.ToString() + _
        sum3.ToString() + sum4.ToString()) Then
            Return False
        Else
            Return True
        End If
    End Function

    Friend Function GetDisplayMode() As String
        ' Always returns the constant "Full"; no state of the grid affects it.
        Return "Full"
    End Function


#End Region

End Class
