' Starts in-place editing of the grid's current cell and positions the editor control over it.
' StartEdit checks that an edit may begin, moves to the top-left cell of any merged range, scrolls
' that cell into view with EnsureVisible, picks a starting value, and shows the editor control
' that matches the cell's kind. ConfigureEditor runs while each editor is hidden: it sizes the
' editor to the cell, leaving room for an image, and copies alignment, colours, font, mask and
' length limits from the cell's format entry (unbound) or from the column (when _currencyManager
' is set). The EditStartMode decides how the editor opens: ExistingValue opens with the cell's
' text, TypedKey with one key, and any other mode with the characters in typedText. BeforeEdit,
' KeyDownEdit and KeyPressEdit let handlers cancel the edit or rewrite its input, and the shared
' fields _isEditing, _comboDropped and _editorShown mark the grid as editing.
Option Strict Off
Option Explicit On

Partial Public Class grdView
	Inherits System.Windows.Forms.Control

#Region "Public"


#End Region

#Region "Private"

	''' <summary>
	''' Returns False without opening an editor when a guard fails or a BeforeEdit handler cancels,
	''' and True otherwise. A BeforeEdit cancel comes after the current cell has already been set,
	''' scrolled into view and redrawn, so cancelling does not undo that move.
	''' </summary>
	Private Function StartEdit(ByVal editMode As EditStartMode, ByVal keyChar As Char, ByVal typedText As String) As Boolean
		' Character code 8 is backspace. Backspace, or any key pressed while Ctrl is held, never
		' starts an edit.
		If Asc(keyChar) = 8 Or (Control.ModifierKeys And Keys.Control) = Keys.Control Then Return False
		' While the mouse button is down the edit is refused, unless _comboDropped2 is set.
		If _comboDropped2 = False Then If IsMouseDown = True Then Return False
		If DragMode = DragKind.ColumnResize Or DragMode = DragKind.RowResize Then Return False
		' An empty grid has no cell to edit. So does a grid whose row or column count equals
		' _firstRow or _firstColumn, because no row or column lies at or past that first index.
		If _rowCount = 0 Then Return False
		If _columnCount = 0 Then Return False
		If _rowCount = _firstRow Then Return False
		If _columnCount = _firstColumn Then Return False
		' A second call while an editor is already open is ignored.
		If _isEditing = True Then Return False
		' The current cell must lie at or past the first row and column, and CanEditCell must
		' accept it.
		If _currentRow < _firstRow Then Return False
		If _currentColumn < _firstColumn Then Return False
		If CanEditCell(_currentRow, _currentColumn) = False Then Return False
		' A cell inside a merged range (MergeIndex > -1) is edited at the range's top-left cell,
		' so only _currentCell moves there and _currentRow/_currentColumn keep the clicked
		' position. For example, a click on row 5, column 3 of a range that starts at row 4,
		' column 2 edits (4, 2).
		If Me._rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex > -1 Then
			_currentCell.Row = _mergedRanges(Me._rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).Range.StartRow
			_currentCell.Column = _mergedRanges(Me._rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).Range.StartColumn
		Else
			_currentCell.Row = _currentRow
			_currentCell.Column = _currentColumn
		End If
		' The comment icon is hidden only when the last hovered cell is the cell about to be
		' edited.
		If CommentIcon.Visible = True Then If LastHoverCell.Row = _currentCell.Row Then If LastHoverCell.Column = _currentCell.Column Then CommentIcon.Visible = False
		' SetCurrentCell receives the raw current position, while EnsureVisible receives the
		' merge-resolved _currentCell.
		SetCurrentCell(_currentRow, _currentColumn)
		EnsureVisible(_currentCell.Row, _currentCell.Column)
		If _autoRedraw = True Then RedrawGrid(True)
		' Pending key and click state is cleared before any editor event fires.
		_charHandled = False : _clickPending = False
		Dim cellValue As Object
		' ExistingValue keeps the cell's existing value. The other modes start from Nothing, so typing
		' replaces the content, unless the column is selected or the cell is on the new row.
		If editMode = EditStartMode.ExistingValue Then
			' On the new row, which is the last row when HasNewRow is set, the stored Caption is
			' used and CellValueNeeded is not raised, even in virtual mode.
			If HasNewRow = True Then
				If _currentCell.Row = Me._rowCount - 1 Then
					cellValue = _rows(_rowOrder(_currentCell.Row)).CellDetails(_columnOrder(_currentCell.Column)).Caption
				Else
					' When the whole column is selected, GetCellValue supplies the value in place
					' of the Caption.
					If _columns(_columnOrder(_currentCell.Column)).IsSelected = True Then
						cellValue = GetCellValue(_currentCell.Row, _currentCell.Column)
					Else
						' In virtual mode the grid holds no value of its own, so it asks the host
						' through CellValueNeeded and uses whatever the handler puts in Value.
						If IsVirtualMode = True Then
							Dim valueArgs As New CellValueEventArgs(_currentCell.Row, _currentCell.Column)
							RaiseEvent CellValueNeeded(Me, valueArgs)
							cellValue = valueArgs.Value
						Else
							cellValue = Me._rows(_rowOrder(_currentCell.Row)).CellDetails(_columnOrder(_currentCell.Column)).Caption
						End If
					End If
				End If
			Else
				If _columns(_columnOrder(_currentCell.Column)).IsSelected = True Then
					cellValue = GetCellValue(_currentCell.Row, _currentCell.Column)
				Else
					If IsVirtualMode = True Then
						Dim valueArgs As New CellValueEventArgs(_currentCell.Row, _currentCell.Column)
						RaiseEvent CellValueNeeded(Me, valueArgs)
						cellValue = valueArgs.Value
					Else
						cellValue = Me._rows(_rowOrder(_currentCell.Row)).CellDetails(_columnOrder(_currentCell.Column)).Caption
					End If
				End If
			End If
		Else
			If HasNewRow = True Then
				If _currentCell.Row = Me._rowCount - 1 Then
					cellValue = Me._rows(_rowOrder(_currentCell.Row)).CellDetails(_columnOrder(_currentCell.Column)).Caption
				Else
					If _columns(_columnOrder(_currentCell.Column)).IsSelected = True Then
						cellValue = GetCellValue(_currentCell.Row, _currentCell.Column)
					Else
						' For example, typing over a cell that holds "abc" starts from Nothing
						' here, so _editSelectionStart becomes 0, not 3.
						cellValue = Nothing
					End If
				End If
			Else
				If _columns(_columnOrder(_currentCell.Column)).IsSelected = True Then
					cellValue = GetCellValue(_currentCell.Row, _currentCell.Column)
				Else
					cellValue = Nothing
				End If
			End If
		End If
		Dim cellKind As CellType
		' The kind that chooses the editor comes from the cell's format entry in an unbound grid
		' and from the column in a bound grid.
		If _currencyManager Is Nothing Then
			cellKind = _cellFormats(Me._rows(_rowOrder(_currentCell.Row)).CellDetails(_columnOrder(_currentCell.Column)).FormatIndex).Kind
		Else
			cellKind = _columns(_columnOrder(_currentCell.Column)).Kind
		End If
		Select Case cellKind
			Case CellType.CheckBox
				' Check boxes open no text editor. A space (code 32) hands the cell to
				' BeginCellEdit, while any other key leaves it alone, but the method still falls
				' through to set _editorShown and return True.
				If Asc(keyChar) = 32 Then BeginCellEdit(_currentCell.Row, _currentCell.Column, CellType.CheckBox)
			' Text and hyperlink cells share _dropEditor, which is configured as a plain TextBox
			' for both.
			Case CellType.TextBox, CellType.HyperLink
				' The caret goes after the existing text: a value "abc" gives start 3 with length
				' 0, and Nothing gives 0.
				If cellValue Is Nothing Then _editSelectionStart = 0 Else _editSelectionStart = cellValue.ToString.Length
				_editSelectionLength = 0 : Dim cancelArgs As New CellCancelEventArgs(_currentCell.Row, _currentCell.Column)
				' BeforeEdit runs before the editor is touched, so a cancel leaves the editor
				' hidden and the edit flags unset.
				RaiseEvent BeforeEdit(Me, cancelArgs)
				If cancelArgs.Cancel = True Then Return False
				Dim textBox As MaskedEditControl = Me._dropEditor
				' The editor stays hidden while ConfigureEditor moves, sizes and styles it.
				' KeyFromGrid is reset so that only the key-driven fills below mark it True.
				textBox.Visible = False : textBox.DecimalSeparator = _decimalSeparatorText
				textBox.KeyFromGrid = False
				ConfigureEditor(_currentCell.Row, _currentCell.Column, CellType.TextBox)
				textBox.Visible = True
				If editMode = EditStartMode.ExistingValue Then
					If cellValue Is Nothing Then
						textBox.Text = String.Empty
					Else
						textBox.Text = cellValue.ToString()
					End If
					textBox.SelectionStart = _editSelectionStart : textBox.SelectionLength = _editSelectionLength
					' ExistingValue sets the edit flags after the text is filled. The key-driven branches
					' set them before raising KeyDownEdit, so handlers see the grid already
					' editing.
					_isEditing = True : _comboDropped = True
				ElseIf editMode = EditStartMode.TypedKey Then
					' Typed-key mode clears the box, then raises KeyDownEdit with the last key
					' data and KeyPressEdit with the character. A handler may set Handled to drop
					' the key, or change KeyChar, and the resulting KeyChar is what lands in the
					' box.
					textBox.Text = ""
					_isEditing = True : _comboDropped = True
					Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
					RaiseEvent KeyDownEdit(Me, keyArgs)
					Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
					RaiseEvent KeyPressEdit(Me, pressArgs)
					If pressArgs.Handled = False Then
						textBox.KeyFromGrid = True
						textBox.Text = pressArgs.KeyChar
					End If
					' The caret goes after the single typed character, or at 0 when the key was
					' handled.
					textBox.SelectionStart = Len(textBox.Text) : textBox.SelectionLength = 0
				Else
					textBox.Text = ""
					_isEditing = True : _comboDropped = True
					Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
					RaiseEvent KeyDownEdit(Me, keyArgs)
					' Mid is 1-based, so i runs from 1 to Len, and an empty typedText raises no
					' KeyPressEdit and leaves the box empty. Each unhandled character is appended,
					' so with "ab" and a handler that handles "a", the box ends as "b".
					For i As Integer = 1 To Len(typedText)
						keyChar = Mid(typedText, i, 1)
						Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
						RaiseEvent KeyPressEdit(Me, pressArgs)
						If pressArgs.Handled = False Then
							textBox.KeyFromGrid = True
							textBox.Text = textBox.Text & pressArgs.KeyChar
						End If
					Next i
					textBox.SelectionStart = Len(textBox.Text) : textBox.SelectionLength = 0
				End If
				' Focus moves to the editor only after its text and caret are final.
				textBox.Focus()
			Case CellType.ComboBox
				If cellValue Is Nothing Then _editSelectionStart = 0 Else _editSelectionStart = cellValue.ToString.Length
				_editSelectionLength = 0 : Dim cancelArgs As New CellCancelEventArgs(_currentCell.Row, _currentCell.Column)
				RaiseEvent BeforeEdit(Me, cancelArgs)
				If cancelArgs.Cancel = True Then Return False
				' Each combo column has its own DropDownComboBox in _editorControls, keyed by the
				' column's Index as a string. That entry must exist and must be a
				' DropDownComboBox.
				Dim editorKey As String = _columns(_columnOrder(_currentCell.Column)).Index.ToString
				Dim combo As DropDownComboBox = CType(_editorControls(editorKey), DropDownComboBox)
				' Both Visible and IsVisible are cleared while the combo is configured and set
				' again afterwards.
				combo.Visible = False : combo.DecimalSeparator = _decimalSeparatorText : combo.IsVisible = False
				combo.KeyFromGrid = False
				ConfigureEditor(_currentCell.Row, _currentCell.Column, CellType.ComboBox)
				combo.Visible = True : combo.IsVisible = True
				' Only the DropDown style puts typed text in the combo. The other style still
				' raises the key events, then always shows the cell's existing value with the
				' caret at its end.
				If combo.DropDownStyle = DropDownStyle.DropDown Then
					If editMode = EditStartMode.ExistingValue Then
						If cellValue Is Nothing Then
							combo.Text = String.Empty
						Else
							combo.Text = cellValue.ToString()
						End If
						combo.SelectionStart = _editSelectionStart : combo.SelectionLength = _editSelectionLength
						_isEditing = True : _comboDropped = True
					ElseIf editMode = EditStartMode.TypedKey Then
						' This matches the text box, except that the caret position is left as the
						' combo sets it after the key is placed.
						combo.Text = ""
						_isEditing = True : _comboDropped = True
						Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
						RaiseEvent KeyDownEdit(Me, keyArgs)
						Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
						RaiseEvent KeyPressEdit(Me, pressArgs)
						If pressArgs.Handled = False Then
							combo.KeyFromGrid = True
							combo.Text = pressArgs.KeyChar
						End If
					Else
						combo.Text = ""
						_isEditing = True : _comboDropped = True
						Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
						RaiseEvent KeyDownEdit(Me, keyArgs)
						For i As Integer = 1 To Len(typedText)
							keyChar = Mid(typedText, i, 1)
							Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
							RaiseEvent KeyPressEdit(Me, pressArgs)
							If pressArgs.Handled = False Then
								combo.KeyFromGrid = True
								combo.Text = combo.Text & pressArgs.KeyChar
							End If
						Next i
					End If
				Else
					If editMode = EditStartMode.ExistingValue Then
						If cellValue Is Nothing Then
							combo.Text = String.Empty
						Else
							combo.Text = cellValue.ToString()
						End If
						combo.SelectionStart = _editSelectionStart : combo.SelectionLength = _editSelectionLength
						_isEditing = True : _comboDropped = True
					ElseIf editMode = EditStartMode.TypedKey Then
						Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
						RaiseEvent KeyDownEdit(Me, keyArgs)
						Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
						RaiseEvent KeyPressEdit(Me, pressArgs)
						If cellValue Is Nothing Then
							combo.Text = String.Empty
						Else
							combo.Text = cellValue.ToString()
						End If
						combo.SelectionStart = _editSelectionStart : combo.SelectionLength = _editSelectionLength
						_isEditing = True : _comboDropped = True
					Else
						' Every character of typedText is reported to handlers, but none of them
						' is written to the combo.
						Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
						RaiseEvent KeyDownEdit(Me, keyArgs)
						For i As Integer = 1 To Len(typedText)
							keyChar = Mid(typedText, i, 1)
							Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
							RaiseEvent KeyPressEdit(Me, pressArgs)
						Next i
						If cellValue Is Nothing Then
							combo.Text = String.Empty
						Else
							combo.Text = cellValue.ToString()
						End If
						combo.SelectionStart = _editSelectionStart : combo.SelectionLength = _editSelectionLength
						_isEditing = True : _comboDropped = True
					End If
				End If
				combo.Focus()
			Case CellType.Button
				If cellValue Is Nothing Then _editSelectionStart = 0 Else _editSelectionStart = cellValue.ToString.Length
				_editSelectionLength = 0 : Dim cancelArgs As New CellCancelEventArgs(_currentCell.Row, _currentCell.Column)
				RaiseEvent BeforeEdit(Me, cancelArgs)
				If cancelArgs.Cancel = True Then Return False
				' Button cells use _textEditor. ButtonLocked is read only after ConfigureEditor
				' has set it from _buttonLocked or the column's IsLocked, so configuring must come
				' before the check below.
				Dim buttonBox As MaskedInputBox = Me._textEditor
				buttonBox.Visible = False : buttonBox.DecimalSeparator = _decimalSeparatorText
				buttonBox.KeyFromGrid = False
				ConfigureEditor(_currentCell.Row, _currentCell.Column, CellType.Button)
				buttonBox.Visible = True
				' An unlocked box takes the same three fills as the text box. A locked box still
				' raises the key events, but it always opens with the cell's value and sets the
				' edit flags last.
				If buttonBox.ButtonLocked = False Then
					If editMode = EditStartMode.ExistingValue Then
						If cellValue Is Nothing Then
							buttonBox.Text = String.Empty
						Else
							buttonBox.Text = cellValue.ToString()
						End If
						buttonBox.SelectionStart = _editSelectionStart : buttonBox.SelectionLength = _editSelectionLength
						_isEditing = True : _comboDropped = True
					ElseIf editMode = EditStartMode.TypedKey Then
						buttonBox.Text = ""
						_isEditing = True : _comboDropped = True
						Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
						RaiseEvent KeyDownEdit(Me, keyArgs)
						Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
						RaiseEvent KeyPressEdit(Me, pressArgs)
						If pressArgs.Handled = False Then
							buttonBox.KeyFromGrid = True
							buttonBox.Text = pressArgs.KeyChar
						End If
						buttonBox.SelectionStart = Len(buttonBox.Text) : buttonBox.SelectionLength = 0
					Else
						buttonBox.Text = ""
						_isEditing = True : _comboDropped = True
						Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
						RaiseEvent KeyDownEdit(Me, keyArgs)
						For i As Integer = 1 To Len(typedText)
							keyChar = Mid(typedText, i, 1)
							Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
							RaiseEvent KeyPressEdit(Me, pressArgs)
							If pressArgs.Handled = False Then
								buttonBox.KeyFromGrid = True
								buttonBox.Text = buttonBox.Text & pressArgs.KeyChar
							End If
						Next i
						buttonBox.SelectionStart = Len(buttonBox.Text) : buttonBox.SelectionLength = 0
					End If
				Else
					If editMode = EditStartMode.ExistingValue Then
						If cellValue Is Nothing Then
							buttonBox.Text = String.Empty
						Else
							buttonBox.Text = cellValue.ToString()
						End If
						buttonBox.SelectionStart = _editSelectionStart : buttonBox.SelectionLength = _editSelectionLength
						_isEditing = True : _comboDropped = True
					ElseIf editMode = EditStartMode.TypedKey Then
						Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
						RaiseEvent KeyDownEdit(Me, keyArgs)
						Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
						RaiseEvent KeyPressEdit(Me, pressArgs)
						If cellValue Is Nothing Then
							buttonBox.Text = String.Empty
						Else
							buttonBox.Text = cellValue.ToString()
						End If
						buttonBox.SelectionStart = _editSelectionStart : buttonBox.SelectionLength = _editSelectionLength
						_isEditing = True : _comboDropped = True
					Else
						Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
						RaiseEvent KeyDownEdit(Me, keyArgs)
						For i As Integer = 1 To Len(typedText)
							keyChar = Mid(typedText, i, 1)
							Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
							RaiseEvent KeyPressEdit(Me, pressArgs)
						Next i
						If cellValue Is Nothing Then
							buttonBox.Text = String.Empty
						Else
							buttonBox.Text = cellValue.ToString()
						End If
						buttonBox.SelectionStart = _editSelectionStart : buttonBox.SelectionLength = _editSelectionLength
						_isEditing = True : _comboDropped = True
					End If
				End If
				buttonBox.Focus()
			Case CellType.Calendar
				' Calendar cells keep no selection start or length, but BeforeEdit can still
				' cancel them.
				Dim cancelArgs As New CellCancelEventArgs(_currentCell.Row, _currentCell.Column)
				RaiseEvent BeforeEdit(Me, cancelArgs)
				If cancelArgs.Cancel = True Then Return False
				' The calendar editor is _dateEditor, which must be a DateEntryControl.
				Dim dateEditor As DateEntryControl = CType(Me._dateEditor, DateEntryControl)
				' The date style is read from the column even in an unbound grid. The format and
				' separator are set before ConfigureEditor styles and places the control.
				dateEditor.Visible = False : dateEditor.Style = _columns(_columnOrder(_currentCell.Column)).DateStyle : dateEditor.DateFormat = _defaultDateFormat
				dateEditor.DateSeparator = _dateSeparatorText
				ConfigureEditor(_currentCell.Row, _currentCell.Column, CellType.Calendar)
				dateEditor.Visible = True
				If editMode = EditStartMode.ExistingValue Then
					' A value that IsDate rejects opens an empty editor, the same as Nothing.
					If cellValue Is Nothing OrElse IsDate(cellValue) = False Then
						dateEditor.Clear("")
					Else
						dateEditor.Value = cellValue.ToString()
					End If
					_isEditing = True : _comboDropped = True
				ElseIf editMode = EditStartMode.TypedKey Then
					dateEditor.Clear("")
					_isEditing = True : _comboDropped = True
					Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
					RaiseEvent KeyDownEdit(Me, keyArgs)
					Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
					RaiseEvent KeyPressEdit(Me, pressArgs)
					If pressArgs.Handled = False Then
						' Only a digit seeds the cleared editor through Clear(KeyChar), and any
						' other character leaves it empty. A handled key skips both calls, leaving
						' the earlier Clear("") result.
						If pressArgs.KeyChar >= "0" AndAlso pressArgs.KeyChar <= "9" Then
							dateEditor.Clear(pressArgs.KeyChar)
						Else
							dateEditor.Clear("")
						End If
					End If
				Else
					_isEditing = True : _comboDropped = True
					Dim keyArgs As New KeyEditEventArgs(_currentCell.Row, _currentCell.Column, _lastKeyData)
					RaiseEvent KeyDownEdit(Me, keyArgs)
					For i As Integer = 1 To Len(typedText)
						keyChar = Mid(typedText, i, 1)
						Dim pressArgs As New KeyPressEditEventArgs(_currentCell.Row, _currentCell.Column, keyChar)
						RaiseEvent KeyPressEdit(Me, pressArgs)
					Next i
					' The typed characters reach handlers only, and the date editor is cleared
					' after them, so none of them appears in it.
					dateEditor.Clear("")
				End If
				dateEditor.Focus()
			' Any other kind shows no editor but still sets _editorShown and returns True.
			Case Else
		End Select
		' _editorShown is set on every path that gets past the guards and any BeforeEdit check.
		_editorShown = True
		Return True
	End Function

    ''' <summary>
    ''' Places and styles the editor for editorType over the cell at (row, column). It sets no text
    ''' and does not show the control; StartEdit does that around this call.
    ''' </summary>
    Private Sub ConfigureEditor(ByVal row As Integer, ByVal column As Integer, ByVal editorType As CellType)
        Dim decimalDigits As Integer, editorHeight As Integer, imageIndex As Integer, imageWidth, editorLeft As Integer, maxChars As Integer, editorWidth As Integer, editorTop As Integer
        Dim cellBounds As RectangleF, cellFormat As String, hasImage As Boolean, wordWrap As Boolean, editBackColor, editForeColor As Color
        Dim cellKind As CellType
        Dim mask As EditMask
        Dim pictureAlign As PictureAlignment
        Dim textAlign As TextAlignment
        ' Unbound grids read the look of the cell from its per-cell format entry. Bound grids read
        ' it from the column. MaxLength comes from DecimalPlaces, DecimalLength from Digits, and
        ' the image index from ImageIndex (the column's Indent).
        If _currencyManager Is Nothing Then
            textAlign = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).TextAlign
            pictureAlign = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).PictureAlign
            cellFormat = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).Format
            wordWrap = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).WordWrap
            imageIndex = Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).ImageIndex
            mask = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).EditMask
            maxChars = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).DecimalPlaces
            decimalDigits = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).Digits
            cellKind = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).Kind
        Else
            textAlign = _columns(_columnOrder(column)).TextAlign
            pictureAlign = _columns(_columnOrder(column)).PictureAlign
            cellFormat = _columns(_columnOrder(column)).Format
            wordWrap = _columns(_columnOrder(column)).WordWrap
            imageIndex = _columns(_columnOrder(column)).Indent
            mask = _columns(_columnOrder(column)).EditMask
            maxChars = _columns(_columnOrder(column)).DecimalPlaces
            decimalDigits = _columns(_columnOrder(column)).Digits
            cellKind = _columns(_columnOrder(column)).Kind
        End If
        ' _pendingPictureAlignment is reset to -1 on each call and set only when a centre picture
        ' alignment is rewritten below, so it holds the original alignment of the cell just
        ' configured.
        Me._pendingPictureAlignment = -1
        ' An image counts only when an image list exists and the index lies in 0 to Count - 1.
        ' Otherwise imageWidth stays 0 and the editor covers the whole cell.
        If Not _imageList Is Nothing Then
            If imageIndex >= 0 AndAlso imageIndex < _imageList.Images.Count Then
                hasImage = True
                imageWidth = _imageList.ImageSize.Width
            End If
        End If
        ' By default the editor is inset 1 pixel at left and top, and the grid line width plus 2
        ' is taken off its width and height. Bounds with Left 100, Top 40, Width 80 and Height 20
        ' and a 1-pixel grid line give (101, 41, 77, 17).
        cellBounds = Me.GetCellBounds(row, column)
        'image
        If hasImage = True Then
            ' When _picturesOver is True, the editor takes the full cell whatever the image
            ' alignment.
            If Me._picturesOver = False Then
                If pictureAlign = PictureAlignment.Stretch Then
                    editorLeft = CType(cellBounds.Left + 1, Integer)
                    editorTop = CType(cellBounds.Top + 1, Integer)
                    editorWidth = CType(cellBounds.Width - Me._gridLineWidth - 2, Integer)
                    editorHeight = CType(cellBounds.Height - Me._gridLineWidth - 2, Integer)
                ElseIf pictureAlign = PictureAlignment.LeftTop OrElse pictureAlign = PictureAlignment.LeftCenter OrElse pictureAlign = PictureAlignment.LeftBottom Then
                    ' With a left image the editor starts after margin, image, margin and 1 pixel.
                    ' Left 100, margin 2 and image width 16 give a left of 121, and with Right 180
                    ' and a grid line of 1 the width is 180 - 121 - 1 - 1 = 57.
                    editorLeft = CType(cellBounds.Left + Me._imageMargin + imageWidth + Me._imageMargin + 1, Integer)
                    editorTop = CType(cellBounds.Top + 1, Integer)
                    editorWidth = CType(cellBounds.Right - editorLeft - Me._gridLineWidth - 1, Integer)
                    editorHeight = CType(cellBounds.Height - Me._gridLineWidth - 2, Integer)
                ElseIf pictureAlign = PictureAlignment.RightTop OrElse pictureAlign = PictureAlignment.RightCenter OrElse pictureAlign = PictureAlignment.RightBottom Then
                    editorLeft = CType(cellBounds.Left + 1, Integer)
                    editorTop = CType(cellBounds.Top + 1, Integer)
                    ' With a right image the editor keeps the left inset and loses both margins,
                    ' the image width and 2. Width 80, margin 2 and image width 16 give 80 - 2 -
                    ' 16 - 2 - 2 = 58.
                    editorWidth = CType(cellBounds.Width - Me._imageMargin - imageWidth - Me._imageMargin - 2, Integer)
                    editorHeight = CType(cellBounds.Height - Me._gridLineWidth - 2, Integer)
                Else
                    ' For centre alignments in an unbound grid, the original value goes into
                    ' _pendingPictureAlignment. The format entry is then rewritten to the left
                    ' form with the same vertical position, and any other centre value maps to
                    ' LeftBottom. The change is made in the _cellFormats entry, so every cell
                    ' whose FormatIndex points to it is drawn with the left alignment.
                    If _currencyManager Is Nothing Then
                        Me._pendingPictureAlignment = CType(pictureAlign, Integer)
                        Select Case Me._pendingPictureAlignment
                            Case PictureAlignment.CenterTop
                                _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).PictureAlign = PictureAlignment.LeftTop
                            Case PictureAlignment.CenterCenter
                                _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).PictureAlign = PictureAlignment.LeftCenter
                            Case Else
                                _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).PictureAlign = PictureAlignment.LeftBottom
                        End Select
                        ' The cell is marked visible and the grid is redrawn, so the picture is
                        ' shown in its new left position before the editor is placed beside it.
                        If _autoRedraw = True Then
                            Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).IsVisible = True
                            RedrawGrid(False)
                        End If
                        editorLeft = CType(cellBounds.Left + Me._imageMargin + imageWidth + Me._imageMargin + 1, Integer)
                        editorTop = CType(cellBounds.Top + 1, Integer)
                        editorWidth = CType(cellBounds.Right - editorLeft - Me._gridLineWidth - 1, Integer)
                        editorHeight = CType(cellBounds.Height - Me._gridLineWidth - 2, Integer)
                    Else
                        editorLeft = CType(cellBounds.Left + 1, Integer)
                        editorTop = CType(cellBounds.Top + 1, Integer)
                        editorWidth = CType(cellBounds.Width - Me._gridLineWidth - 2, Integer)
                        editorHeight = CType(cellBounds.Height - Me._gridLineWidth - 2, Integer)
                    End If
                End If
            Else
                editorLeft = CType(cellBounds.Left + 1, Integer)
                editorTop = CType(cellBounds.Top + 1, Integer)
                editorWidth = CType(cellBounds.Width - Me._gridLineWidth - 2, Integer)
                editorHeight = CType(cellBounds.Height - Me._gridLineWidth - 2, Integer)
            End If
        Else
            editorLeft = CType(cellBounds.Left + 1, Integer)
            editorTop = CType(cellBounds.Top + 1, Integer)
            editorWidth = CType(cellBounds.Width - Me._gridLineWidth - 2, Integer)
            editorHeight = CType(cellBounds.Height - Me._gridLineWidth - 2, Integer)
        End If
        ' Tiny cells or wide images can make these sums negative, so the sizes are clamped to 0
        ' before SetBounds.
        If editorWidth < 0 Then editorWidth = 0
        If editorHeight < 0 Then editorHeight = 0
        ' Outside Free selection mode, every kind except CheckBox is redrawn while _isEditing is
        ' briefly True, so drawing that checks the flag treats this cell as the edited one. The
        ' flag is cleared again, and StartEdit sets it itself once the editor is filled.
        If Me._selectionMode <> SelectionMode.Free Then
            If cellKind <> CellType.CheckBox Then
                _isEditing = True : _currentCell.Row = row : _currentCell.Column = column
                If _autoRedraw = True Then
                    Me._rows(_rowOrder(_currentCell.Row)).CellDetails(_columnOrder(_currentCell.Column)).IsVisible = True
                    RedrawGrid(False)
                End If
                _isEditing = False
            End If
        End If
        If Me._alternateRows = True Then
            ' Row parity is counted from _firstRow, so the first data row gets _cellBackColor and
            ' the next gets _cellBackColorAlt.
            If (row - Me._firstRow) Mod 2 = 0 Then
                editBackColor = _cellBackColor
            Else
                editBackColor = _cellBackColorAlt
            End If
            ' With alternating rows, frozen cells take _frozenForeColor but still get the
            ' alternating back colour. Frozen means rows before _firstRow + _fixedRowCount or
            ' columns before _firstColumn + _fixedColumnCount. With _firstRow 1, row 4 gives (4 -
            ' 1) Mod 2 = 1, so it gets _cellBackColorAlt.
            If _currencyManager Is Nothing Then
                If row < _firstRow + _fixedRowCount OrElse column < _firstColumn + _fixedColumnCount Then
                    editForeColor = Me._frozenForeColor
                Else
                    editForeColor = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).ForeColor
                End If
            Else
                editForeColor = _columns(_columnOrder(column)).ForeColor
            End If
        Else
            If _currencyManager Is Nothing Then
                If row < _firstRow + _fixedRowCount OrElse column < _firstColumn + _fixedColumnCount Then
                    ' A frozen cell uses the frozen colour only when it differs from the default.
                    ' Otherwise it uses the cell's own format colour.
                    If Me._frozenBackColor = _defaultFrozenBackColor Then
                        editBackColor = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).BackColor
                    Else
                        editBackColor = Me._frozenBackColor
                    End If
                    If Me._frozenForeColor = _defaultFrozenForeColor Then
                        editForeColor = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).ForeColor
                    Else
                        editForeColor = Me._frozenForeColor
                    End If
                Else
                    editBackColor = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).BackColor
                    editForeColor = _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).ForeColor
                End If
            Else
                ' A bound grid without alternating rows always uses the column colours, and frozen
                ' colours play no part.
                editBackColor = _columns(_columnOrder(column)).BackColor
                editForeColor = _columns(_columnOrder(column)).ForeColor
            End If
        End If
        ' SuspendLayout and ResumeLayout wrap the property changes, so the editor is laid out once
        ' after all of them.
        Me.SuspendLayout()
        Select Case editorType
            Case CellType.TextBox
                ' Only the horizontal part of the nine-way TextAlignment reaches the editor; the
                ' vertical part is dropped.
                Select Case textAlign
                    Case TextAlignment.LeftTop, TextAlignment.LeftCenter, TextAlignment.LeftBottom
                        Me._dropEditor.TextAlign = HorizontalAlignment.Left
                    Case TextAlignment.CenterTop, TextAlignment.CenterCenter, TextAlignment.CenterBottom
                        Me._dropEditor.TextAlign = HorizontalAlignment.Center
                    Case TextAlignment.RightTop, TextAlignment.RightCenter, TextAlignment.RightBottom
                        Me._dropEditor.TextAlign = HorizontalAlignment.Right
                End Select
                With Me._dropEditor
                    .WrapText = wordWrap
                    .BackColor = editBackColor
                    .ForeColor = editForeColor
                    ' IIf evaluates both of its arguments, so both the format font and the column
                    ' font must be readable, and both are cloned on every call. The editor
                    ' receives its own Font copy rather than the shared one.
                    .Font = CType(IIf(_currencyManager Is Nothing, _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).CellFont.Clone(), _columns(_columnOrder(column)).CellFont.Clone()), Font)
                    .EditMask = mask
                    .DecimalLength = decimalDigits
                    .MaxLength = maxChars
                    .ShowContextMenu = Me._showContextMenuValue
                    .SetBounds(editorLeft, editorTop, editorWidth, editorHeight)
                End With
            Case CellType.ComboBox
                Dim editorKey As String = _columns(_columnOrder(column)).Index.ToString
                Dim combo As DropDownComboBox = CType(_editorControls(editorKey), DropDownComboBox)
                With combo
                    .BackColor = editBackColor
                    .ForeColor = editForeColor
                    .Font = CType(IIf(_currencyManager Is Nothing, _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).CellFont.Clone(), _columns(_columnOrder(column)).CellFont.Clone()), Font)
                    .EditMask = mask
                    .DecimalLength = decimalDigits
                    .MaxLength = maxChars
                    .ShowContextMenu = Me._showContextMenuValue
                    .SetBounds(editorLeft, editorTop, editorWidth, editorHeight)
                End With
            Case CellType.Button
                With Me._textEditor
                    .BackColor = editBackColor
                    .ForeColor = editForeColor
                    .Font = CType(IIf(_currencyManager Is Nothing, _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).CellFont.Clone(), _columns(_columnOrder(column)).CellFont.Clone()), Font)
                    .EditMask = mask
                    .DecimalLength = decimalDigits
                    .MaxLength = maxChars
                    ' StartEdit reads this value back to choose between its editable and its
                    ' read-only fills.
                    .ButtonLocked = Me._buttonLocked Or _columns(_columnOrder(column)).IsLocked
                    .ShowContextMenu = Me._showContextMenuValue
                    .SetBounds(editorLeft, editorTop, editorWidth, editorHeight)
                End With
            Case CellType.Calendar
                ' The date editor takes only colours, font and bounds here, because StartEdit has
                ' already set its style, format and separator.
                With Me._dateEditor
                    .BackColor = editBackColor
                    .ForeColor = editForeColor
                    .Font = CType(IIf(_currencyManager Is Nothing, _cellFormats(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).FormatIndex).CellFont.Clone(), _columns(_columnOrder(column)).CellFont.Clone()), Font)
                    .SetBounds(editorLeft, editorTop, editorWidth, editorHeight)
                End With
            Case CellType.CheckBox
        End Select
        Me.ResumeLayout()
    End Sub

	''' <summary>
	''' Scrolls so that the cell, or the top-left cell of its merged range, lies in the scrollable
	''' view. Each axis is handled only when scrolling on that axis is enabled.
	''' </summary>
	Private Sub EnsureVisible(ByVal row As Integer, ByVal column As Integer)
		Dim mergedRow As Integer, mergedColumn As Integer
		If Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).MergeIndex <> -1 Then
			mergedRow = Me._mergedRanges(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).MergeIndex).Range.StartRow
			mergedColumn = Me._mergedRanges(Me._rows(_rowOrder(row)).CellDetails(_columnOrder(column)).MergeIndex).Range.StartColumn
			row = mergedRow : column = mergedColumn
		End If
		If Me.HorizontalScrollEnabled = True Then
			' A column to the left of _scrollLeftColumn that is not frozen is brought in by
			' scrolling straight to it. Frozen columns never take this branch.
			If column < Me._scrollLeftColumn AndAlso column >= Me._firstColumn + Me._fixedColumnCount Then
				Me.ScrollColumnToOffset(column)
			Else
				' A column already in view needs no change. Otherwise _scrollLeftColumn is
				' advanced one column at a time until IsColumnInView reports the target, and then
				' the grid scrolls there. The loop bounds are fixed on entry, so going from 2 to
				' target column 6 takes at most 5 steps and stops early once column 6 fits.
				If Me.IsColumnInView(column) = True Then
				Else
					For i As Integer = Me._scrollLeftColumn To column
						Me._scrollLeftColumn += 1
						If Me.IsColumnInView(column) = True Then Exit For
					Next i
					Me.ScrollColumnToOffset(Me._scrollLeftColumn)
				End If
			End If
		End If
		' Rows follow the same rule, using _scrollTopRow, IsRowInView and ScrollRowToOffset.
		If Me.VerticalScrollEnabled Then
			If row < Me._scrollTopRow AndAlso row >= Me._firstRow + Me._fixedRowCount Then
				Me.ScrollRowToOffset(row)
			Else
				If Me.IsRowInView(row) = True Then
				Else
					For i As Integer = Me._scrollTopRow To row
						Me._scrollTopRow += 1
						If Me.IsRowInView(row) = True Then Exit For
					Next i
					Me.ScrollRowToOffset(Me._scrollTopRow)
				End If
			End If
		End If
	End Sub

#End Region

End Class
