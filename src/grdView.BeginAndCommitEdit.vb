' Starts and commits in-place cell edits for the grid and resizes its row and column storage.
' BeginCellEdit reads a cell's current value, then either toggles a checkbox value at once or
' loads the value into an editor control, shows it over the cell and records the cell. CommitEdit
' reads the text back from whichever editor is visible, raises CellValidating, writes the value
' back, hides and clears the editors, and raises AfterEdit and CellValueChanged. Both methods pick
' the read and write source the same way: the new-row placeholder's caption,
' GetCellValue/SetCellValue for columns with IsSelected set, the CellValueNeeded/CellValuePushed
' events in virtual mode, or the stored caption. ResizeGrid applies font and colour changes, grows
' or shrinks the columns and then the rows, and keeps style use counts, merged ranges, the current
' cell, selections and scrolling consistent with the new size.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Partial Public Class grdView
    Inherits Control

    ''' <summary>
    ''' Set only in ResizeGrid's catch block, where the message is looked up from the code by
    ''' GetErrorMessage and then thrown.
    ''' </summary>
    Private _errorCode As Integer
    Private _errorMessage As String
    ''' <summary>
    ''' Copied into the date editor's DateFormat each time a Calendar edit begins, together with the
    ''' grid's date separator.
    ''' </summary>
    Private _defaultDateFormat As RenteTia.DateFormat
    ''' <summary>
    ''' Caret position handed to the text, combo and button editors. It is set to the length of the
    ''' current text so the caret lands after it, e.g. "abc" gives start 3 with length 0.
    ''' </summary>
    Private _editSelectionStart As Integer
    Private _editSelectionLength As Integer
    ''' <summary>
    ''' Value passed between a cell and its editor. A checkbox edit stores the toggled "True" or
    ''' "False" here, and CommitEdit stores the text read from the visible editor before writing it
    ''' to the cell.
    ''' </summary>
    Private _editTextValue As String

    ''' <summary>
    ''' When set, CommitEdit clears it and sets IsVisible on the edited row's cell in display column
    ''' 0.
    ''' </summary>
    Private _editPending As Boolean
    ''' <summary>
    ''' TextBox cells are edited in _dropEditor, Button cells in _textEditor and Calendar cells in
    ''' _dateEditor. ComboBox cells use a per-column control held in _editorControls.
    ''' </summary>
    Private _textEditor As MaskedInputBox
    Private _dateEditor As DateEntryControl
    Private _dropEditor As MaskedEditControl

    Private _pendingPictureAlignment As Integer

    ''' <summary>
    ''' Handles five cell types. CheckBox edits finish inside this call without showing an editor.
    ''' The other four read the value, raise the cancellable BeforeEdit, configure and show an
    ''' editor, then set _isEditing and the edited cell. Any other editType does nothing.
    ''' </summary>
    Private Sub BeginCellEdit(ByRef rowIndex As Integer, ByRef colIndex As Integer, ByRef editType As CellType)

        ' Used only by the CheckBox branch, which raises CellValueChanged itself.
        Dim valueChanged As Boolean

        Select Case editType
            Case CellType.CheckBox

                CommitNewRow()

                Dim cellValue As Object

                ' Source order for reading: the last row while HasNewRow is the placeholder and is
                ' read from its caption even in virtual mode. Next come columns with IsSelected
                ' set, then virtual mode, then the stored caption. Display indexes go through
                ' _rowOrder and _columnOrder to reach storage slots. This order is repeated in
                ' every branch and in CommitEdit, so keep them alike.
                If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
                    cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                ElseIf _columns(_columnOrder(colIndex)).IsSelected Then
                    cellValue = GetCellValue(rowIndex, colIndex)
                Else
                    If IsVirtualMode = True Then
                        Dim neededArgs As New CellValueEventArgs(rowIndex, colIndex)
                        RaiseEvent CellValueNeeded(Me, neededArgs)
                        cellValue = neededArgs.Value
                    Else
                        cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                    End If
                End If

                If Not cellValue Is Nothing Then
                    ' Toggle rule: "True" in any letter case, or "1", becomes "False". Anything
                    ' else, such as "False", "0" or an empty caption, becomes "True", as does
                    ' Nothing below.
                    If String.Equals(cellValue.ToString, "True", StringComparison.OrdinalIgnoreCase) OrElse cellValue.ToString = "1" Then
                        _editTextValue = "False"
                    Else
                        _editTextValue = "True"
                    End If
                Else
                    _editTextValue = "True"
                End If

                ' The checkbox path raises CellValidating rather than BeforeEdit. A cancel here
                ' returns before anything is written, so the cell keeps its old value.
                Dim cancelArgs As New CellCancelEventArgs(rowIndex, colIndex)
                RaiseEvent CellValidating(Me, cancelArgs)
                If cancelArgs.Cancel Then Exit Sub
                ' Decided before the write so that CellValueChanged below reflects the comparison
                ' of the old value with the toggled one.
                If cellValue <> _editTextValue Then valueChanged = True
                ' The write uses SetCellValue for IsSelected columns, CellValuePushed in virtual
                ' mode, or the stored caption. A False from SetCellValue stops before the redraw
                ' and CellValueChanged.
                If _columns(_columnOrder(colIndex)).IsSelected Then
                    If Not SetCellValue(rowIndex, colIndex, _editTextValue) Then Exit Sub
                Else
                    If IsVirtualMode = True Then
                        Dim pushArgs As New CellValueEventArgs(rowIndex, colIndex)
                        pushArgs.Value = _editTextValue
                        RaiseEvent CellValuePushed(Me, pushArgs)
                    Else
                        _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption = _editTextValue
                    End If
                End If
                ' With auto-redraw, the cell's IsVisible is set before a partial redraw (False),
                ' and CellValueChanged fires after it.
                If _autoRedraw Then
                    _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).IsVisible = True
                    RedrawGrid(False)
                End If
                If valueChanged Then RaiseEvent CellValueChanged(Me, New CellEventArgs(rowIndex, colIndex))

            Case CellType.TextBox

                Dim cellValue As Object

                If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
                    cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                ElseIf _columns(_columnOrder(colIndex)).IsSelected Then
                    cellValue = GetCellValue(rowIndex, colIndex)
                Else
                    If IsVirtualMode = True Then
                        Dim neededArgs As New CellValueEventArgs(rowIndex, colIndex)
                        RaiseEvent CellValueNeeded(Me, neededArgs)
                        cellValue = neededArgs.Value
                    Else
                        cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                    End If
                End If

                ' The caret goes after any existing text. A missing value gives position 0.
                If cellValue Is Nothing Then
                    _editSelectionStart = 0
                Else
                    _editSelectionStart = cellValue.ToString.Length
                End If

                _editSelectionLength = 0

                ' A cancel returns before any editor is shown, so _isEditing and _currentCell stay
                ' as they were.
                Dim cancelArgs As New CellCancelEventArgs(rowIndex, colIndex)
                RaiseEvent BeforeEdit(Me, cancelArgs)
                If cancelArgs.Cancel Then Exit Sub

                ' The editor is hidden while its separator, layout and text are set, then shown
                ' and focused. Here ConfigureEditor runs before the text is assigned, while the
                ' combo and button branches assign the text first.
                With _dropEditor
                    .Visible = False
                    .DecimalSeparator = _decimalSeparatorText
                    .KeyFromGrid = False
                    ConfigureEditor(rowIndex, colIndex, CellType.TextBox)
                    If cellValue Is Nothing Then
                        .Text = String.Empty
                    Else
                        .Text = cellValue.ToString
                    End If
                    .SelectionStart = _editSelectionStart
                    .SelectionLength = _editSelectionLength
                    .Visible = True
                    .Focus()
                End With

                ' _currentCell stores the edited row in Width and the edited column in Height. Set
                ' last, so it changes only when an editor was actually shown.
                _isEditing = True : _currentCell.Width = rowIndex : _currentCell.Height = colIndex

            Case CellType.ComboBox

                Dim cellValue As Object

                If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
                    cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                ElseIf _columns(_columnOrder(colIndex)).IsSelected Then
                    cellValue = GetCellValue(rowIndex, colIndex)
                Else
                    If IsVirtualMode = True Then
                        Dim neededArgs As New CellValueEventArgs(rowIndex, colIndex)
                        RaiseEvent CellValueNeeded(Me, neededArgs)
                        cellValue = neededArgs.Value
                    Else
                        cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                    End If
                End If

                If cellValue Is Nothing Then
                    _editSelectionStart = 0
                Else
                    _editSelectionStart = cellValue.ToString.Length
                End If

                _editSelectionLength = 0

                Dim cancelArgs As New CellCancelEventArgs(rowIndex, colIndex)
                RaiseEvent BeforeEdit(Me, cancelArgs)
                If cancelArgs.Cancel Then Exit Sub

                ' Combo editors are found in _editorControls under the column's Index as a string,
                ' e.g. Index 3 gives key "3". This branch expects an entry under that key.
                Dim comboKey As String = _columns(_columnOrder(colIndex)).Index.ToString

                With CType(_editorControls.Item(comboKey), DropDownComboBox)
                    .Visible = False
                    .DecimalSeparator = _decimalSeparatorText
                    ' IsVisible is kept in step with Visible: both are false while the control is
                    ' configured and both true once it is shown.
                    .IsVisible = False
                    .KeyFromGrid = False
                    If cellValue Is Nothing Then
                        .Text = String.Empty
                    Else
                        .Text = cellValue.ToString
                    End If
                    ConfigureEditor(rowIndex, colIndex, CellType.ComboBox)
                    .SelectionStart = _editSelectionStart
                    .SelectionLength = _editSelectionLength
                    .Visible = True
                    .IsVisible = True
                    .Focus()
                End With

                _isEditing = True : _currentCell.Width = rowIndex : _currentCell.Height = colIndex

            Case CellType.Button

                Dim cellValue As Object

                If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
                    cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                ElseIf _columns(_columnOrder(colIndex)).IsSelected Then
                    cellValue = GetCellValue(rowIndex, colIndex)
                Else
                    If IsVirtualMode = True Then
                        Dim neededArgs As New CellValueEventArgs(rowIndex, colIndex)
                        RaiseEvent CellValueNeeded(Me, neededArgs)
                        cellValue = neededArgs.Value
                    Else
                        cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                    End If
                End If

                If cellValue Is Nothing Then
                    _editSelectionStart = 0
                Else
                    _editSelectionStart = cellValue.ToString.Length
                End If

                _editSelectionLength = 0

                Dim cancelArgs As New CellCancelEventArgs(rowIndex, colIndex)
                RaiseEvent BeforeEdit(Me, cancelArgs)
                If cancelArgs.Cancel Then Exit Sub

                ' Button cells are edited as text in _textEditor with the same caret rule as
                ' TextBox cells.
                With _textEditor
                    .Visible = False
                    .DecimalSeparator = _decimalSeparatorText
                    .KeyFromGrid = False
                    If cellValue Is Nothing Then
                        .Text = String.Empty
                    Else
                        .Text = cellValue.ToString
                    End If
                    ConfigureEditor(rowIndex, colIndex, CellType.Button)
                    .SelectionStart = _editSelectionStart
                    .SelectionLength = _editSelectionLength
                    .Visible = True
                    .Focus()
                End With

                _isEditing = True : _currentCell.Width = rowIndex : _currentCell.Height = colIndex

            ' No caret fields are set here. The date editor receives a value or is cleared instead
            ' of being given a selection.
            Case CellType.Calendar

                Dim cellValue As Object

                If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
                    cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                ElseIf _columns(_columnOrder(colIndex)).IsSelected Then
                    cellValue = GetCellValue(rowIndex, colIndex)
                Else
                    If IsVirtualMode = True Then
                        Dim neededArgs As New CellValueEventArgs(rowIndex, colIndex)
                        RaiseEvent CellValueNeeded(Me, neededArgs)
                        cellValue = neededArgs.Value
                    Else
                        cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                    End If
                End If

                Dim cancelArgs As New CellCancelEventArgs(rowIndex, colIndex)
                RaiseEvent BeforeEdit(Me, cancelArgs)
                If cancelArgs.Cancel Then Exit Sub

                With _dateEditor
                    .Visible = False
                    ' Style comes from the column, while format and separator come from grid-wide
                    ' settings, so every Calendar edit reapplies all three.
                    .Style = _columns(_columnOrder(colIndex)).DateStyle
                    .DateFormat = _defaultDateFormat
                    .DateSeparator = _dateSeparatorText
                    ' Nothing, or text that IsDate rejects such as "abc", clears the editor rather
                    ' than loading an unparseable value.
                    If cellValue Is Nothing OrElse Not IsDate(cellValue) Then
                        .Clear("")
                    Else
                        .Value = cellValue.ToString
                    End If
                    ConfigureEditor(rowIndex, colIndex, CellType.Calendar)
                    .Visible = True
                    .Focus()
                End With

                _isEditing = True : _currentCell.Width = rowIndex : _currentCell.Height = colIndex

        End Select

    End Sub

    ''' <summary>
    ''' Returns False when CellValidating is cancelled or SetCellValue fails, in which case the
    ''' editors stay shown and _isEditing is unchanged. Otherwise it returns True. When _editActive
    ''' is False no value is read or written, but the editors are still hidden and AfterEdit is
    ''' raised.
    ''' </summary>
    Private Function CommitEdit(ByVal rowIndex As Integer, ByVal colIndex As Integer,
                         Optional ByVal focusGrid As Boolean = True) As Boolean

        Dim valueChanged As Boolean = False

        If _editActive Then
            ' Only the first visible editor is read, in this order: drop, text, date, then the
            ' column's combo. If none is visible, _editTextValue keeps whatever it last held.
            If _dropEditor.Visible Then
                _editTextValue = _dropEditor.Text
            ElseIf _textEditor.Visible Then
                _editTextValue = _textEditor.Text
            ElseIf _dateEditor.Visible Then
                ' A date that fails the editor's validation commits as an empty string, which the
                ' comparison below treats as clearing the cell.
                If _dateEditor.Validate Then
                    _editTextValue = _dateEditor.Value
                Else
                    _editTextValue = ""
                End If
            ElseIf _columns(_columnOrder(colIndex)).Index <> -1 Then
                Dim comboKey As String = _columns(_columnOrder(colIndex)).Index.ToString
                If _editorControls.Contains(comboKey) AndAlso CType(_editorControls.Item(comboKey), DropDownComboBox).Visible = True Then
                    _editTextValue = CType(_editorControls.Item(comboKey), DropDownComboBox).Text
                End If
            End If

            ' Raised before the old value is read. A cancel returns False with the editor still in
            ' place, so the user can keep editing.
            Dim cancelArgs As New CellCancelEventArgs(rowIndex, colIndex)
            RaiseEvent CellValidating(Me, cancelArgs)
            If cancelArgs.Cancel Then Return False

            ' The old value is read with the same source order as BeginCellEdit, so the comparison
            ' sees what the editor was loaded from.
            Dim cellValue As Object

            If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
                cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
            ElseIf _columns(_columnOrder(colIndex)).IsSelected Then
                cellValue = GetCellValue(rowIndex, colIndex)
            Else
                If IsVirtualMode = True Then
                    Dim neededArgs As New CellValueEventArgs(rowIndex, colIndex)
                    RaiseEvent CellValueNeeded(Me, neededArgs)
                    cellValue = neededArgs.Value
                Else
                    cellValue = _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption
                End If
            End If

            ' An empty edit on an empty or missing cell counts as no change. GoTo skips the
            ' comparison, so nothing is written, e.g. "" against Nothing.
            If String.IsNullOrEmpty(_editTextValue) Then
                If cellValue Is Nothing OrElse cellValue.ToString.Length = 0 Then
                    valueChanged = False
                    GoTo ApplyValue
                End If
            End If
            ' Otherwise the texts are compared with String.Equals, which is ordinal and
            ' case-sensitive: "5" against "5.0", or "a" against "A", counts as changed. A missing
            ' old value with any text counts as changed.
            If cellValue Is Nothing Then
                valueChanged = True
            Else
                If Not _editTextValue.Equals(cellValue.ToString) Then valueChanged = True
            End If

' The write mirrors the read, including the placeholder row. Unchanged values never reach
' SetCellValue or CellValuePushed.
ApplyValue:  If valueChanged Then
                If HasNewRow AndAlso rowIndex = _rowCount - 1 Then
                    _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption = _editTextValue
                ElseIf _columns(_columnOrder(colIndex)).IsSelected Then
                    If Not SetCellValue(rowIndex, colIndex, _editTextValue) Then Return False
                Else
                    If IsVirtualMode = True Then
                        Dim pushArgs As New CellValueEventArgs(rowIndex, colIndex)
                        pushArgs.Value = _editTextValue
                        RaiseEvent CellValuePushed(Me, pushArgs)
                    Else
                        _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).Caption = _editTextValue
                    End If
                End If
            End If
        End If

        ' Focus returns to the grid unless the caller passes False, and the editing and
        ' combo-dropped flags are cleared in either case.
        If focusGrid = True Then Focus()
        _isEditing = False : _comboDropped = False

        If _editPending = True Then
            _editPending = False
            _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(0)).IsVisible = True
        End If

        ' Editors are hidden and emptied only after their text was read above, so the next
        ' BeginCellEdit starts from a blank control.
        If _dropEditor.Visible Then _dropEditor.Visible = False : _dropEditor.Text = ""
        If _textEditor.Visible Then _textEditor.Visible = False : _textEditor.Text = ""

        ' Contains guards the cast, because columns whose Index is -1 have no combo editor
        ' registered.
        Dim editorKey As String = _columns(_columnOrder(colIndex)).Index.ToString

        If _editorControls.Contains(editorKey) AndAlso CType(_editorControls.Item(editorKey), DropDownComboBox).Visible = True Then
            CType(_editorControls.Item(editorKey), DropDownComboBox).Visible = False
            CType(_editorControls.Item(editorKey), DropDownComboBox).IsVisible = False
            CType(_editorControls.Item(editorKey), DropDownComboBox).Text = ""
        End If

        If _dateEditor.Visible Then _dateEditor.Visible = False : _dateEditor.Clear("")

        ' -1 means no picture alignment is waiting. Otherwise it is applied to the edited cell's
        ' style, found through FormatIndex, and then reset.
        If _pendingPictureAlignment <> -1 Then
            _cellFormats(_rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).FormatIndex).PictureAlign = _pendingPictureAlignment
            _pendingPictureAlignment = -1
        End If

        ' Redrawn before the events, so AfterEdit and CellValueChanged handlers see the grid
        ' already updated.
        If _autoRedraw = True Then
            _rows(_rowOrder(rowIndex)).CellDetails(_columnOrder(colIndex)).IsVisible = True
            RedrawGrid(False)
        End If

        ' AfterEdit fires on every call that gets this far, changed or not. CellValueChanged
        ' follows only when the value differed.
        RaiseEvent AfterEdit(Me, New CellEventArgs(rowIndex, colIndex))

        If valueChanged Then
            RaiseEvent CellValueChanged(Me, New CellEventArgs(rowIndex, colIndex))
        End If

        Return True

    End Function

    ''' <summary>
    ''' Steps run in order: font and colours, columns, rows, clamping of header counts, scroll bars,
    ''' current cell and selections, blanking of the placeholder row, redraw. Columns are handled
    ''' before rows, so the row loops use the new column count. Any exception is replaced by a new
    ''' Exception carrying the message for code 610.
    ''' </summary>
    Private Sub ResizeGrid(ByVal newRowCount As Integer, ByVal newColumnCount As Integer, ByVal newFont As System.Drawing.Font, ByVal newBackColor As Color, ByVal newForeColor As Color)

        Try
            'Установить шрифт и цвет
            If newFont.Equals(_cellFont) = False Then
                ' UBound is the last index, so this loop includes the final format entry.
                For i = 0 To UBound(_cellFormats)
                    _cellFormats(i).CellFont = newFont
                Next
                For h = 0 To _columnCount - 1
                    _columns(h).CellFont = newFont
                Next
                _cellFont = newFont
            End If
            If newBackColor <> _cellBackColor Then
                For i = 0 To UBound(_cellFormats)
                    _cellFormats(i).BackColor = newBackColor : Next
                For h = 0 To _columnCount - 1
                    _columns(h).BackColor = newBackColor : Next
                _cellBackColor = newBackColor
            End If
            If newForeColor <> _cellForeColor Then
                For i = 0 To UBound(_cellFormats)
                    _cellFormats(i).ForeColor = newForeColor : Next
                For h = 0 To _columnCount - 1
                    _columns(h).ForeColor = newForeColor : Next
                _cellForeColor = newForeColor
            End If
            ' Looked up once. Added cells point at this format, and its use count is raised by the
            ' number of cells added.
            Dim defaultStyle As Integer = GetDefaultFormatIndex()
            'Если меняется количество столбцов
            Dim lastVisibleColumn As Integer, columnsChanged As Boolean = False

            If newColumnCount <> _columnCount Then
                columnsChanged = True
                ' Captured before shrinking, so the scroll check after UpdateScrollBars can tell
                ' whether the visible area was cut off.
                lastVisibleColumn = GetLastVisibleColumn()
                If newColumnCount < _columnCount Then
                    'Если уменьшение количества столбцов
                    Dim searchStart As Integer = 0
                    ' Each display column from newColumnCount up is removed. Its cells release
                    ' their style counts and its combo editor is disposed. If its storage slot
                    ' lies below newColumnCount, that slot is refilled from a kept display column
                    ' whose slot would be cut by ReDim. Example: order (0,3,1,2) shrunk to 2. At
                    ' h=2 the slot is 1; i=1 has slot 3, so slot 3's data moves to slot 1 and
                    ' order becomes (0,1). At h=3 the slot is 2, which ReDim drops.
                    For h = newColumnCount To _columnCount - 1
                        For i = 0 To _rowCount - 1
                            ' BorderWeight works as a count of the cells that use a style. Each
                            ' removed cell gives one back, and a BorderIndex of 0 means the cell holds
                            ' no CellStyles entry to release. Keep these counts in step with every
                            ' add or remove of cells.
                            _cellFormats(_rows(i).CellDetails(_columnOrder(h)).FormatIndex).BorderWeight -= 1
                            If _rows(i).CellDetails(_columnOrder(h)).BorderIndex <> 0 Then CellStyles(_rows(i).CellDetails(_columnOrder(h)).BorderIndex).Weight -= 1
                        Next
                        ' Handlers are detached and the entry removed before Dispose, so the
                        ' disposed control is no longer reachable through _editorControls or wired
                        ' to the grid.
                        If _columns(_columnOrder(h)).Index <> -1 Then
                            Dim comboKey As String = _columns(_columnOrder(h)).Index.ToString
                            With CType(_editorControls.Item(comboKey), DropDownComboBox)
                                RemoveHandler .KeyDown, AddressOf OnMaskEditorKeyDown
                                RemoveHandler .KeyPress, AddressOf OnMaskEditorKeyPress
                                RemoveHandler .TextChanged, AddressOf OnMaskEditorValueChanging
                                RemoveHandler .KeyUp, AddressOf OnMaskEditorKeyUp
                                RemoveHandler .DropDown, AddressOf OnComboDropDown
                                RemoveHandler .DropDownClosed, AddressOf OnComboDropDownClosed
                                RemoveHandler .SelectedValueChanged, AddressOf OnComboSelectedValueChanged
                                RemoveHandler .SelectedIndexChanged, AddressOf OnComboSelectedIndexChanged
                                _editorControls.Remove(comboKey)
                                .Dispose()
                            End With
                        End If
                        If _columnOrder(h) < newColumnCount Then
                            For i = searchStart To newColumnCount - 1
                                If _columnOrder(i) >= newColumnCount Then
                                    For j = 0 To _rowCount - 1
                                        _rows(j).CellDetails(_columnOrder(h)) = _rows(j).CellDetails(_columnOrder(i))
                                    Next
                                    _columns(_columnOrder(h)) = _columns(_columnOrder(i))
                                    ' searchStart moves past the position just rehomed, so each
                                    ' kept position is remapped at most once.
                                    _columnOrder(i) = _columnOrder(h) : searchStart = i + 1
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                    ' Preserve keeps the data. The upper bound equals the new count, so the arrays
                    ' hold one element beyond it.
                    ReDim Preserve _columns(newColumnCount), _columnOrder(newColumnCount)
                    For i = 0 To _rowCount - 1
                        ReDim Preserve _rows(i).CellDetails(newColumnCount)
                    Next
                    ' Anchored ranges starting at or beyond the cut are unanchored. Straddling
                    ' ones are handled below, e.g. with 3 kept columns a range over columns 1 to 4
                    ' ends at 2.
                    For i = 0 To UBound(_mergedRanges)
                        If _mergedRanges(i).IsAnchored Then
                            If _mergedRanges(i).Range.StartColumn >= newColumnCount Then
                                _mergedRanges(i).IsAnchored = False
                            ElseIf _mergedRanges(i).Range.StartColumn < newColumnCount AndAlso
                                 _mergedRanges(i).Range.EndColumn >= newColumnCount Then
                                ' A single-row range that would be left with only its start column
                                ' is no longer a merge. It is unanchored, and its anchor cell's
                                ' MergeIndex goes back to -1, as on a new cell. Any other straddling
                                ' range is clipped to the last kept column.
                                If _mergedRanges(i).Range.StartColumn = newColumnCount - 1 AndAlso _mergedRanges(i).Range.StartRow = _mergedRanges(i).Range.EndRow Then
                                    _mergedRanges(i).IsAnchored = False
                                    _rows(_rowOrder(_mergedRanges(i).Range.StartRow)).CellDetails(_columnOrder(_mergedRanges(i).Range.StartColumn)).MergeIndex = -1
                                Else
                                    _mergedRanges(i).Range.EndColumn = newColumnCount - 1
                                End If
                            End If
                        End If
                    Next
                    ' Cursor state that refers to a removed column is reset to _emptyIndex
                    ' together with its paired size fields.
                    If _cursorState.MinWidth >= newColumnCount Then _cursorState.MinWidth = _emptyIndex : _cursorState.MinSize.Width = _emptyIndex : _cursorState.MinSize.Height = _emptyIndex
                    If _cursorState.MinHeight >= newColumnCount Then _cursorState.MinHeight = _emptyIndex : _cursorState.MaxSize.Width = _emptyIndex : _cursorState.MaxSize.Height = _emptyIndex
                Else
                    'Если увеличение количества столбцов
                    _cellFormats(defaultStyle).BorderWeight += _rowCount * (newColumnCount - _columnCount)
                    ReDim Preserve _columns(newColumnCount), _columnOrder(newColumnCount)
                    For i = 0 To _rowCount - 1
                        ReDim Preserve _rows(i).CellDetails(newColumnCount)
                    Next
                    For h = _columnCount To newColumnCount - 1
                        ' New columns are appended at the end of the display order, with Index -1
                        ' meaning no combo editor. Each new column gets its own clone of the grid
                        ' font.
                        _columnOrder(h) = h : _columns(h).Height = _defaultColumnWidth
                        _columns(h).Alignment = TextAlignment.CenterCenter : _columns(h).Index = -1
                        _columns(_columnOrder(h)).Level = -1
                        _columns(_columnOrder(h)).BackColor = _cellBackColor : _columns(_columnOrder(h)).ForeColor = _cellForeColor
                        _columns(_columnOrder(h)).CellFont = CType(_cellFont.Clone, System.Drawing.Font)
                        _columns(_columnOrder(h)).TextAlign = _defaultTextAlignment : _columns(_columnOrder(h)).PictureAlign = _defaultPictureAlignment
                        _columns(_columnOrder(h)).EditMask = _defaultEditMask
                        _columns(_columnOrder(h)).Format = _defaultFormat
                        _columns(_columnOrder(h)).DecimalPlaces = _defaultIndent
                        _columns(_columnOrder(h)).Digits = _defaultBorder
                        _columns(_columnOrder(h)).WordWrap = _defaultWordWrap
                        _columns(_columnOrder(h)).Indent = -1
                        For i = 0 To _rowCount - 1
                            ' New cells start with empty texts rather than Nothing.
                            _rows(i).CellDetails(h).Caption = "" : _rows(i).CellDetails(h).ErrorText = "" : _rows(i).CellDetails(h).ToolTipText = ""
                            _rows(i).CellDetails(h).CommentText = "" : _rows(i).CellDetails(h).Description = ""
                            ' FormatIndex indexes _cellFormats, so new cells point at the default
                            ' style whose count was raised above. An MergeIndex of -1 marks a cell as
                            ' outside any merge.
                            _rows(i).CellDetails(h).FormatIndex = defaultStyle : _rows(i).CellDetails(h).MergeIndex = -1 : _rows(i).CellDetails(h).ImageIndex = -1
                        Next
                    Next
                End If
                ' Updated only now, because every loop above relies on the old count.
                _columnCount = newColumnCount
            End If
            'Если меняется количество строк
            Dim lastVisibleRow As Integer, rowsChanged As Boolean = False, swapIndex As Integer
            If newRowCount <> _rowCount Then
                rowsChanged = True
                lastVisibleRow = GetLastVisibleRow()
                ' The row shrink mirrors the column case using _rowOrder. Style counts are
                ' released across all column slots of each removed row.
                If newRowCount < _rowCount Then
                    'Если уменьшение количества строк
                    Dim searchStart As Integer = 0
                    For i = newRowCount To _rowCount - 1
                        For j = 0 To _columnCount - 1
                            _cellFormats(_rows(_rowOrder(i)).CellDetails(j).FormatIndex).BorderWeight -= 1
                            If _rows(_rowOrder(i)).CellDetails(j).BorderIndex <> 0 Then CellStyles(_rows(_rowOrder(i)).CellDetails(j).BorderIndex).Weight -= 1
                        Next
                        If _rowOrder(i) < newRowCount Then
                            For k = searchStart To newRowCount - 1
                                If _rowOrder(k) >= newRowCount Then
                                    ' The whole row structure, cells included, moves into the kept
                                    ' slot.
                                    _rows(_rowOrder(i)) = _rows(_rowOrder(k))
                                    _rowOrder(k) = _rowOrder(i) : searchStart = k + 1
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                    ' Capacity is the new count plus _growthStep, e.g. 50 rows with a step of 10
                    ' gives an upper bound of 60.
                    _allocatedRows = newRowCount + _growthStep
                    ReDim Preserve _rows(_allocatedRows), _rowOrder(_allocatedRows)
                    For i = 0 To UBound(_mergedRanges)
                        If _mergedRanges(i).IsAnchored Then
                            If _mergedRanges(i).Range.StartRow >= newRowCount Then
                                _mergedRanges(i).IsAnchored = False
                            ElseIf _mergedRanges(i).Range.StartRow < newRowCount AndAlso
                                _mergedRanges(i).Range.EndRow >= newRowCount Then
                                ' This mirrors the column case: a single-column range reduced to
                                ' its start row is unanchored and its anchor MergeIndex reset.
                                ' Otherwise the range is clipped to the last kept row.
                                If _mergedRanges(i).Range.StartRow = newRowCount - 1 AndAlso _mergedRanges(i).Range.StartColumn = _mergedRanges(i).Range.EndColumn Then
                                    _mergedRanges(i).IsAnchored = False
                                    _rows(_rowOrder(_mergedRanges(i).Range.StartRow)).CellDetails(_columnOrder(_mergedRanges(i).Range.StartColumn)).MergeIndex = -1
                                Else
                                    _mergedRanges(i).Range.EndRow = newRowCount - 1
                                End If
                            End If
                        End If
                    Next
                Else
                    'Если увеличение количества строк
                    _cellFormats(defaultStyle).BorderWeight += (newRowCount - _rowCount) * _columnCount
                    _allocatedRows = newRowCount + _growthStep
                    ReDim Preserve _rows(_allocatedRows), _rowOrder(_allocatedRows)
                    For i = _rowCount To newRowCount - 1
                        _rowOrder(i) = i : _rows(i).Width = _defaultRowHeight
                        _rows(i).IsHidden = False : _rows(i).IsMerged = False
                        _rows(i).Caption = String.Empty : _rows(i).Description = String.Empty
                        ' Each new row gets a fresh cell array sized to the current column count,
                        ' with every cell on the default format.
                        ReDim _rows(i).CellDetails(_columnCount)
                        For j = 0 To _columnCount - 1
                            _rows(i).CellDetails(j).FormatIndex = defaultStyle : _rows(i).CellDetails(j).MergeIndex = -1 : _rows(i).CellDetails(j).ImageIndex = -1
                        Next
                    Next
                    ' The placeholder row was the old last row, so it is swapped with the new last
                    ' row to stay at the bottom. For example, growing from 5 to 8 rows swaps
                    ' display rows 4 and 7. The _firstRow check makes sure an old last data row
                    ' existed.
                    If HasNewRow AndAlso _rowCount > _firstRow Then
                        swapIndex = _rowOrder(_rowCount - 1)
                        _rowOrder(_rowCount - 1) = _rowOrder(newRowCount - 1)
                        _rowOrder(newRowCount - 1) = swapIndex
                    End If
                End If
                _rowCount = newRowCount
            End If
            'Проверяем корректность значений верхней ячейки и левой ячейки
            If _rowCount < _firstRow Then
                _firstRow = _rowCount : _fixedRowCount = 0
            ElseIf _rowCount < _firstRow + _fixedRowCount Then
                _fixedRowCount = _rowCount - _firstRow
            End If

            If _columnCount < _firstColumn Then
                _firstColumn = _columnCount : _fixedColumnCount = 0
            ElseIf _columnCount < _firstColumn + _fixedColumnCount Then
                _fixedColumnCount = _columnCount - _firstColumn
            End If

            ' Scroll bars are refreshed first, because the checks below read their Maxinum.
            UpdateScrollBars()

            ' If the last visible row was removed, the top row moves to the one mapped to the
            ' scroll maximum, or to the first scrollable row when vertical scrolling is off.
            If rowsChanged AndAlso _rowCount <= lastVisibleRow Then
                If VerticalScrollEnabled Then _scrollTopRow = _scrollRowMap(_verticalScrollBar.Maxinum) Else _scrollTopRow = _firstRow + _fixedRowCount
            End If
            If columnsChanged AndAlso _columnCount <= lastVisibleColumn Then
                If HorizontalScrollEnabled Then _scrollLeftColumn = _columnMaximums(_horizontalScrollBar.Maxinum) Else _scrollLeftColumn = _firstColumn + _fixedColumnCount
            End If
            If rowsChanged OrElse columnsChanged Then
                'Проверяем ячейку выделения
                Dim newRow As Integer = _currentRow, newColumn As Integer = _currentColumn
                If _currentRow = -1 AndAlso _rowCount > _firstRow Then
                    newRow = _firstRow
                ElseIf _currentRow > _rowCount - 1 AndAlso _rowCount > _firstRow Then
                    newRow = _rowCount - 1
                ElseIf _rowCount = _firstRow Then
                    newRow = -1
                End If
                If _currentColumn = -1 AndAlso _columnCount > _firstColumn Then
                    newColumn = _firstColumn
                ElseIf _currentColumn > _columnCount - 1 AndAlso _columnCount > _firstColumn Then
                    newColumn = _columnCount - 1
                ElseIf _columnCount = _firstColumn Then
                    newColumn = -1
                End If

                ' The placeholder row may not be current. The row moves up one when at least one
                ' other data row exists, otherwise to -1.
                If HasNewRow AndAlso newRow = _rowCount - 1 Then
                    If _rowCount - _firstRow >= 2 Then
                        newRow = _rowCount - 2
                    Else
                        newRow = -1
                    End If
                    RestoreScrollPosition(newRow, newColumn)
                ElseIf _currentRow = -1 OrElse _currentColumn = -1 Then
                    RestoreScrollPosition(newRow, newColumn)
                Else
                    ' Selections starting outside the grid are dropped and straddling ones are
                    ' clipped. The rest are widened to full rows in ByRow and ListBox modes, while
                    ' ByColumn mode drops one range and stops.
                    For Each selection As RenteTia.CellRange In _selectedRanges
                        If selection.FirstRow > _rowCount - 1 OrElse selection.FirstCol > _columnCount - 1 Then
                            _selectedRanges.Remove(selection.Label)
                        ElseIf rowsChanged AndAlso selection.FirstRow <= _rowCount - 1 AndAlso selection.LastRow > _rowCount - 1 Then
                            selection.LastRow = _rowCount - 1
                        ElseIf columnsChanged AndAlso selection.FirstCol <= _columnCount - 1 AndAlso selection.LastCol > _columnCount - 1 Then
                            selection.LastCol = _columnCount - 1
                        Else
                            If _selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then
                                selection.FirstCol = _firstColumn : selection.LastCol = _columnCount - 1
                            ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then
                                _selectedRanges.Remove(selection.Label)
                                Exit For
                            End If
                        End If
                    Next
                    If _selectedRanges.Count = 0 Then RestoreScrollPosition(newRow, newColumn)
                End If
                ' The old position is kept so that cell-change events fire only for a real move.
                Dim oldRow As Integer = _currentRow, oldColumn As Integer = _currentColumn
                _currentRow = newRow : _currentColumn = newColumn
                'корректировка до срабатыания процедур обработки событий
                If oldRow <> newRow Then EnterCell(_currentRow, _currentColumn)
                If oldRow <> newRow OrElse oldColumn <> newColumn Then
                    If _currentRow <> _emptyIndex AndAlso _currentColumn <> _emptyIndex AndAlso _currentRow < _rowCount AndAlso _currentColumn < _columnCount Then
                        RaiseEvent CellEnter(Me, New CellEventArgs(_currentRow, _currentColumn))
                    End If
                End If
            End If

            ' Captions across the placeholder row from _firstColumn on are reset to Nothing after
            ' the resize.
            If HasNewRow Then
                For i = _firstColumn To _columnCount - 1
                    _rows(_rowOrder(_rowCount - 1)).CellDetails(_columnOrder(i)).Caption = Nothing
                Next
            End If

            ' A full redraw (True) follows the structural change, unlike the partial redraws used
            ' by the edit methods.
            If _autoRedraw Then RedrawGrid(True)

        Catch ex As Exception
            _errorCode = 610 : _errorMessage = GetErrorMessage(_errorCode) : Throw New System.Exception(_errorMessage)
        End Try
    End Sub

End Class
