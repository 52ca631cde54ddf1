' Exposes the grid control's designer-visible and runtime settings, plus helpers for appearance,
' ListBox-style row selection, mouse hit-testing, editor text access, data binding and moving the
' current cell. Several setters check a numeric enum range first. A rejected value sets _errorCode
' and _errorMessage and raises ErrorInfo instead of throwing, and the stored value stays
' unchanged. Accepted values are stored, and when _autoRedraw is on RedrawGrid(True) repaints the
' whole grid. Row selection lives in _selectedRanges, a collection of ranges keyed by each range's
' first row; IsSelected edits it one row at a time, while SelectCell replaces it with a single
' range. The Edit* properties read and write whichever editor control is visible and fall back to
' cached fields when none is.
Imports System.ComponentModel

Partial Public Class grdView
    Inherits System.Windows.Forms.Control

#Region "Fields"

    Private _imageList As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Cached text that EditSelectedText returns when no editor or column combo box is visible;
    ''' every set updates it.
    ''' </summary>
    Private _editSelectedTextValue As String
    ''' <summary>
    ''' Holds the ThemeStyle value; its setter only accepts underlying values 0 to 3.
    ''' </summary>
    Private _themeStyleValue As ThemeStyle
    Private _ownerDrawEnabled As Boolean
    Private _showContextMenuValue As Boolean
    Private _applySelectionToImageValue As Boolean
    Private _autoClipboardEnabled As Boolean
    Private _languageConfigPath As String
    Private _showSortIndicatorValue As Boolean
    Private _commentIndicatorColorValue As System.Drawing.Color
    ''' <summary>
    ''' Not read or written by any code in this file.
    ''' </summary>
    Private _savedPoint As System.Drawing.Point

#End Region

#Region "Public Members"

#Region "Properties"

    <Category("Appearance")> _
<Description("Returns or sets a value that determines Header type.")> _
<Browsable(True)> _
<DefaultValue(GetType(ThemeStyle), "Windows")> _
    Public Property ThemeStyle() As ThemeStyle
        Get
            Return _themeStyleValue
        End Get
        Set(ByVal Value As ThemeStyle)
            ' The enum's underlying value must be 0 to 3. Anything else, such as a cast integer 4,
            ' is reported as error 600 through ErrorInfo and leaves the old style in place.
            If value < 0 OrElse value > 3 Then
                _errorCode = 600
                _errorMessage = GetErrorMessage(_errorCode)

                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Else
                _themeStyleValue = Value

                ' Only repaints when automatic redraw is on; otherwise the new style appears on
                ' the next redraw.
                If _autoRedraw Then RedrawGrid(True)
            End If
        End Set
    End Property

    <Category("Appearance")> _
    <Description("Returns or sets a value that determines the theme color.")> _
    <Browsable(True)> _
    <DefaultValue(GetType(ThemeColor), "Blue")> _
    Public Property ThemeColor() As ThemeColor
        Get
            Return _themeColor
        End Get
        Set(ByVal Value As ThemeColor)
            ' Accepts underlying values 0 to 4; out-of-range values raise error 600 and are not
            ' stored.
            If Value < 0 OrElse Value > 4 Then
                _errorCode = 600
                _errorMessage = GetErrorMessage(_errorCode)

                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Else
                _themeColor = Value
                ' ApplyThemeColors is skipped for CustomColor, so choosing that value leaves the
                ' current colour fields as they are.
                If (_themeColor <> RenteTia.ThemeColor.CustomColor) Then Me.ApplyThemeColors()

                If _autoRedraw Then RedrawGrid(True)
            End If
        End Set
    End Property
    <Category("Appearance")> _
  <DefaultValue(GetType(System.Drawing.Color), "&HFCE1CB")> _
  <Browsable(True)> _
  <Description("Used when Custom Theme Color and Office XP to draw Headers, or used when ThemeSyle is flat to draw " & _
  "the background color of the fixed rows and columns.")> _
  Public Property ThemeCustomColorFrom() As System.Drawing.Color
        Get
            ' The "From" colour is kept in _fillColor; no range check applies to colours.
            Return _fillColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _fillColor = Value

            If _autoRedraw Then RedrawGrid(True)
        End Set
    End Property
    <Category("Appearance")> _
<DefaultValue(GetType(System.Drawing.Color), "&HE0A57D")> _
<Browsable(True)> _
<Description("Used when Custom Theme Color and Office XP to draw Headers, or used when ThemeSyle is flat to draw " & _
"the grid lines between the fixed cells.")> _
    Public Property ThemeCustomColorTo() As System.Drawing.Color
        Get
            ' The "To" colour is kept in _borderColor, with no validation.
            Return _borderColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _borderColor = Value

            If _autoRedraw Then RedrawGrid(True)
        End Set
    End Property

    <Category("Behavior")> _
    <Browsable(True)> _
  <DefaultValue(False)> _
  <Description("Specifies whether you want to provide custom drawing for cells on the grid.")> _
    Public Property OwnerDraw() As Boolean
        Get
            Return _ownerDrawEnabled
        End Get
        Set(ByVal Value As Boolean)
            ' Only stores the flag; no redraw is triggered here.
            _ownerDrawEnabled = Value
        End Set
    End Property

    <Category("Behavior")> _
    <Description("Returns or sets a value identifying whether to show context menu in the TextBox, ComboBox and Button " & _
 "control.")> _
    <Browsable(True)> _
    <DefaultValue(True)> _
    Public Property ShowContextMenu() As Boolean
        Get
            Return _showContextMenuValue
        End Get
        Set(ByVal Value As Boolean)
            _showContextMenuValue = Value
        End Set
    End Property

    <Browsable(True)> _
    <Category("Appearance")> _
   <Description( _
       "Returns or sets a value that determines whether the Focus bar color fills image background.")> _
   <DefaultValue(False)> _
    Public Property ApplySelectionToImage() As Boolean
        Get
            Return _applySelectionToImageValue
        End Get
        Set(ByVal Value As Boolean)
            _applySelectionToImageValue = Value

            If _autoRedraw Then RedrawGrid(True)
        End Set
    End Property
    <Description("Associates an image list with the grid control.")> _
<DefaultValue(GetType(System.Windows.Forms.ImageList), "Nothing")> _
<Browsable(True)> _
    Public Property ImageList() As System.Windows.Forms.ImageList
        Get
            Return _imageList
        End Get
        Set(ByVal Value As System.Windows.Forms.ImageList)
            Try
                ' Stores the reference as given, and Nothing is accepted.
                _imageList = Value
            Catch ex As Exception
                MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Warning")
            End Try
        End Set
    End Property


    <Browsable(False)> _
    Public Property LicenseKey() As String
        Get
            Return _licenseKey
        End Get
        Set(ByVal Value As String)
            _licenseKey = Value
        End Set
    End Property

#End Region

#Region "Selections"
    <Browsable(False)> _
    Public Property IsSelected(ByVal Index As Integer) As Boolean
        Get
            ' The getter rejects indices below 0 or at or past _rowCount with error 601 and
            ' returns False.
            If Index < 0 OrElse Index >= _rowCount Then
                _errorCode = 601
                _errorMessage = GetErrorMessage(_errorCode)
                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
                Return False
            End If

            ' Rows count as selected only in ListBox mode. In any other mode the getter returns
            ' False even when cells are highlighted.
            If (_selectionMode = RenteTia.SelectionMode.ListBox) Then
                Dim aSelect As RenteTia.CellRange
                For Each aSelect In _selectedRanges
                    ' A row is selected when it lies inside any stored range, inclusive at both
                    ' ends; for range 2-4, rows 2, 3 and 4 return True.
                    If (Index >= aSelect.FirstRow AndAlso Index <= aSelect.LastRow) Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Get
        Set(ByVal Value As Boolean)
            Dim tSelectEx, aSelectEx As RenteTia.CellRange
            Dim iTemp As Integer


            ' The setter's lower bound is _firstRow rather than 0, so rows before _firstRow are
            ' rejected with error 601.
            If Index < _firstRow OrElse Index >= _rowCount Then
                _errorCode = 601
                _errorMessage = GetErrorMessage(_errorCode)
                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
                Exit Property
            End If


            If (_selectionMode = RenteTia.SelectionMode.ListBox) Then
                If Value = True Then
                    ' Selecting a row that is already selected does nothing, which keeps duplicate
                    ' ranges out of _selectedRanges.
                    If Not IsSelected(Index) Then
                        ' Starts a one-row range covering the columns from _firstColumn to the
                        ' last column, then widens it by absorbing any neighbouring ranges.
                        _activeRange.StartRow = Index
                        _activeRange.EndRow = Index
                        _activeRange.StartColumn = _firstColumn
                        _activeRange.EndColumn = _columnCount - 1

                        'extend the begin select
                        For Each aSelectEx In _selectedRanges
                            ' A range ending just above Index or starting just below it is merged
                            ' in and removed. Example: with ranges 2-4 and 6-8, selecting 5 turns
                            ' the active range into 2-8 and removes both old ranges.
                            If Index - aSelectEx.LastRow = 1 Then
                                _activeRange.StartRow = aSelectEx.FirstRow
                                _selectedRanges.Remove(aSelectEx.Label)
                            ElseIf aSelectEx.FirstRow - Index = 1 Then
                                _activeRange.EndRow = aSelectEx.LastRow
                                _selectedRanges.Remove(aSelectEx.Label)
                            End If
                        Next

                        ' Builds the stored range from the merged active range, labelled and keyed
                        ' by its first row.
                        aSelectEx = New RenteTia.CellRange()
                        aSelectEx.Label = _activeRange.StartRow
                        aSelectEx.FirstRow = _activeRange.StartRow
                        aSelectEx.FirstCol = _activeRange.StartColumn
                        aSelectEx.LastRow = _activeRange.EndRow
                        aSelectEx.LastCol = _activeRange.EndColumn

                        ' Any entry already under this first-row key is dropped first, because
                        ' Collection.Add fails on a duplicate key.
                        If _selectedRanges.Contains(aSelectEx.Label) Then
                            _selectedRanges.Remove(aSelectEx.Label)
                        End If

                        _selectedRanges.Add(aSelectEx, aSelectEx.Label)
                        ' Display indices go through _rowOrder and _columnOrder to reach the
                        ' stored row and cell, so the flags land on the cells actually shown in
                        ' that row.
                        If _autoRedraw Then
                            Dim i As Integer
                            For i = 0 To _columnCount - 1
                                ' Each cell of the changed row is flagged the same way
                                ' MarkCellDirty flags a single cell before RedrawGrid(False).
                                _rows(_rowOrder(Index)).CellDetails(_columnOrder(i)).IsVisible = True
                            Next
                            RedrawGrid(False)
                        End If
                    End If
                Else
                    ' Deselecting a row that is not selected does nothing.
                    If IsSelected(Index) Then
                        For Each tSelectEx In _selectedRanges
                            ' Index strictly inside a range splits it. The range is cut to end at
                            ' Index-1 and a new range from Index+1 to the old end is added; for
                            ' 2-8 with Index 5 the result is 2-4 and 6-8 (key 6). The loop then
                            ' ends through the jump.
                            If tSelectEx.FirstRow < Index AndAlso tSelectEx.LastRow > Index Then
                                iTemp = tSelectEx.LastRow
                                tSelectEx.LastRow = Index - 1
                                aSelectEx = New RenteTia.CellRange()
                                aSelectEx.FirstRow = Index + 1
                                aSelectEx.LastRow = iTemp
                                aSelectEx.FirstCol = _firstColumn
                                aSelectEx.LastCol = _columnCount - 1
                                aSelectEx.Label = aSelectEx.FirstRow
                                If _selectedRanges.Contains(aSelectEx.Label) Then _selectedRanges.Remove(aSelectEx.Label)
                                _selectedRanges.Add(aSelectEx, aSelectEx.Label)

                                GoTo finded
                            ElseIf tSelectEx.FirstRow < Index AndAlso tSelectEx.LastRow >= Index Then
                                tSelectEx.LastRow = Index - 1
                            ElseIf tSelectEx.FirstRow >= Index AndAlso tSelectEx.LastRow <= Index Then
                                _selectedRanges.Remove(tSelectEx.Label)
                            ElseIf tSelectEx.LastRow > Index AndAlso tSelectEx.FirstRow <= Index Then
                                aSelectEx = New RenteTia.CellRange()
                                aSelectEx.FirstRow = Index + 1
                                aSelectEx.LastRow = tSelectEx.LastRow
                                aSelectEx.FirstCol = tSelectEx.FirstCol
                                aSelectEx.LastCol = tSelectEx.LastCol
                                aSelectEx.Label = aSelectEx.FirstRow
                                If _selectedRanges.Contains(aSelectEx.Label) Then _selectedRanges.Remove(aSelectEx.Label)
                                _selectedRanges.Add(aSelectEx, aSelectEx.Label, tSelectEx.Label)
                                _selectedRanges.Remove(tSelectEx.Label)
                            End If
                        Next
' Jump target after a split, so no more ranges are examined once the row has been handled.
finded:
                        ' Flags every cell of the changed row and does a partial redraw, the same
                        ' way the select branch does.
                        If _autoRedraw Then
                            Dim i As Integer
                            For i = 0 To _columnCount - 1
                                _rows(_rowOrder(Index)).CellDetails(_columnOrder(i)).IsVisible = True
                            Next
                            RedrawGrid(False)
                        End If
                    End If
                End If
            End If
        End Set
    End Property


    <Browsable(False)> _
    Public ReadOnly Property SelectedRows() As Integer
        Get
            Dim cnt As Integer = 0
            If (_selectionMode = RenteTia.SelectionMode.ListBox) Then
                Dim aSelect As RenteTia.CellRange
                For Each aSelect In _selectedRanges

                    ' Adds up the inclusive size of each range; ranges 2-4 and 7-7 give 3 + 1 = 4
                    ' selected rows.
                    cnt += aSelect.LastRow - aSelect.FirstRow + 1
                Next
            End If
            Return cnt
        End Get
    End Property

    Public Function SelectedRow(ByVal Index As Integer) As Integer
        Dim cnt As Integer = 0
        Dim iRow As Integer
        Dim j As Integer

        ' Outside ListBox mode no error is raised; -1 is returned directly.
        If Not (_selectionMode = RenteTia.SelectionMode.ListBox) Then
            Return -1
        End If


        ' Index is a position among the selected rows, from 0 to SelectedRows-1, not a grid row
        ' number.
        If Index < 0 OrElse Index >= SelectedRows Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Return -1
        End If

        cnt = 0
        ' Counts rows across the ranges in collection order. With ranges 2-4 then 7-7, position 3
        ' walks 2, 3, 4 and returns 7. The order follows the collection, not row numbers.
        For Each aSelect As RenteTia.CellRange In _selectedRanges
            For j = aSelect.FirstRow To aSelect.LastRow
                If Index = cnt Then
                    iRow = j
                    Return iRow
                End If
                cnt += 1
            Next
        Next

        ' Only reached if the collection no longer holds Index+1 rows after the count check.
        Return -1

    End Function

#End Region

#Region "Cross hair"
    <Browsable(False)> _
    Public ReadOnly Property MouseRow() As Integer
        Get
            ' Control.MousePosition is in screen coordinates and is turned into client
            ' coordinates. A point above the control or below ResizeLimit.Y gives -1 without a
            ' hit-test.
            Dim mousePoint As System.Drawing.Point = PointToClient(Control.MousePosition)
            If mousePoint.Y < 0 OrElse mousePoint.Y > ResizeLimit.Y Then Return -1
            Return GetRowAt(mousePoint.Y)
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property MouseCol() As Integer
        Get
            Dim mousePoint As System.Drawing.Point = PointToClient(Control.MousePosition)
            ' Same as MouseRow on the horizontal axis; points left of the control or past
            ' ResizeLimit.X give -1.
            If mousePoint.X < 0 OrElse mousePoint.X > ResizeLimit.X Then Return -1
            Return GetColumnAt(mousePoint.X)
        End Get
    End Property
#End Region

#Region "Editing"

    <Browsable(False)> _
    Public Property EditSelectionStart() As Integer
        Get
            ' Editors are checked in a fixed order: the drop editor, then the text editor, then
            ' the current column's own combo box. The first visible one answers, and the cached
            ' field is used only when none is visible.
            If _dropEditor.Visible Then
                Return _dropEditor.SelectionStart
            End If

            If _textEditor.Visible Then
                Return _textEditor.SelectionStart
            End If

            Dim key As String
            ' _currentCell.Height holds the current column, mapped through _columnOrder to the
            ' stored column. That column's Index as a string keys _editorControls, so a valid
            ' current column is needed even when no editor is shown.
            key = _columns(_columnOrder(_currentCell.Height)).Index.ToString()
            If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                Return CType(_editorControls(key), DropDownComboBox).SelectionStart
            End If

            Return _editSelectionStart
        End Get
        Set(ByVal Value As Integer)
            ' Unlike the getter, the setter writes to every visible editor and always updates the
            ' cached value, so later reads with no editor shown return this value.
            If _dropEditor.Visible Then
                _dropEditor.SelectionStart = Value
            End If

            If _textEditor.Visible Then
                _textEditor.SelectionStart = Value
            End If

            Dim key As String
            key = _columns(_columnOrder(_currentCell.Height)).Index.ToString()

            If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                CType(_editorControls(key), DropDownComboBox).SelectionStart = Value
            End If

            _editSelectionStart = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property EditSelectionLength() As Integer
        Get
            ' Uses the same lookup order as EditSelectionStart: drop editor, text editor, column
            ' combo box, then the cached length.
            If _dropEditor.Visible Then
                Return _dropEditor.SelectionLength
            End If

            If _textEditor.Visible Then
                Return _textEditor.SelectionLength
            End If

            Dim key As String
            key = _columns(_columnOrder(_currentCell.Height)).Index.ToString()
            If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                Return CType(_editorControls(key), DropDownComboBox).SelectionLength
            End If

            Return _editSelectionLength
        End Get
        Set(ByVal Value As Integer)
            ' Writes the length to each visible editor and always keeps it in
            ' _editSelectionLength.
            If _dropEditor.Visible Then
                _dropEditor.SelectionLength = Value
            End If

            If _textEditor.Visible Then
                _textEditor.SelectionLength = Value
            End If

            Dim key As String
            key = _columns(_columnOrder(_currentCell.Height)).Index.ToString()
            If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                CType(_editorControls(key), DropDownComboBox).SelectionLength = Value
            End If
            _editSelectionLength = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property EditSelectedText() As String
        Get
            If _dropEditor.Visible Then
                Return _dropEditor.SelectedText
            End If
            ' While the date editor is visible the selected text is reported as empty. The setter
            ' below does not write to the date editor.
            If _dateEditor.Visible Then
                Return ""
            End If

            If _textEditor.Visible Then
                Return _textEditor.SelectedText
            End If

            Dim key As String
            key = _columns(_columnOrder(_currentCell.Height)).Index.ToString()

            If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                Return CType(_editorControls(key), DropDownComboBox).SelectedText
            End If

            Return _editSelectedTextValue

        End Get
        Set(ByVal Value As String)
            ' Writes the text to each visible editor and always caches it for reads when no editor
            ' is shown.
            If _dropEditor.Visible Then
                _dropEditor.SelectedText = Value
            End If

            If _textEditor.Visible Then
                _textEditor.SelectedText = Value
            End If

            Dim key As String
            key = _columns(_columnOrder(_currentCell.Height)).Index.ToString()
            If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                CType(_editorControls(key), DropDownComboBox).SelectedText = value
            End If

            _editSelectedTextValue = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property EditText() As String
        Get
            If _dropEditor.Visible Then
                Return _dropEditor.Text
            End If

            If _textEditor.Visible Then
                Return _textEditor.Text
            End If

            ' The date editor's value is returned only when its Validate check passes; otherwise
            ' an empty string is returned.
            If _dateEditor.Visible Then
                If _dateEditor.Validate Then Return _dateEditor.Value
                Return ""
            End If

            Dim key As String
            key = _columns(_columnOrder(_currentCell.Height)).Index.ToString()
            If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                Return CType(_editorControls(key), DropDownComboBox).Text
            End If

            Return _editTextValue
        End Get
        Set(ByVal Value As String)
            If _dropEditor.Visible Then
                _dropEditor.Text = Value
            End If

            If _textEditor.Visible Then
                _textEditor.Text = Value
            End If

            ' The setter assigns the text to the date editor's Value when that editor is visible,
            ' in addition to the other editors.
            If _dateEditor.Visible Then
                _dateEditor.Value = Value
            End If

            Dim key As String
            key = _columns(_columnOrder(_currentCell.Height)).Index.ToString()
            If _editorControls.Contains(key) AndAlso CType(_editorControls(key), DropDownComboBox).Visible Then
                CType(_editorControls(key), DropDownComboBox).Text = Value
            End If

            _editTextValue = value
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property EditValue() As Object
        Get
            ' Returns the _editValue field as it stands; this class offers no setter.
            Return _editValue
        End Get
    End Property
#End Region

#End Region ' Properties

#Region "Public Methods"
    Public Sub AboutBox()
        ' Shows the about form modally for this grid. Any exception from setting it up or showing
        ' it is caught and ignored.
        Try
            My.Forms.AboutForm.SetGrid(Me)
            My.Forms.AboutForm.ShowDialog()
        Catch ex As Exception

        End Try

    End Sub
#Region "Edit Control"
    Public Overridable Function BeginEdit() As Boolean
        ' Opens the editor on the current cell with its existing value and no starting key. The
        ' result tells the caller whether editing actually began.
        StartEdit(EditStartMode.ExistingValue, ChrW(0), Nothing)

        Return _isEditing
    End Function

    Public Function CancelEdit() As Boolean
        ' Closes the editor with no key. True means the grid is no longer in edit mode afterwards.
        CloseEditor(Keys.None)
        Return Not _isEditing
    End Function

    Public Function EndEdit() As Boolean
        ' With nothing being edited the call succeeds at once. Otherwise the result is whatever
        ' CommitEdit returns for the current cell, with _currentCell.Width as the row and Height
        ' as the column.
        If Not _isEditing Then Return True
        Return CommitEdit(_currentCell.Width, _currentCell.Height, True)
    End Function

#End Region

#Region "Data Binding"

    <AttributeProvider(GetType(IListSource)), _
    DefaultValue(GetType(System.Object), "Nothing")> _
    <Browsable(True), _
    Category("Data"), _
    Description("Sets or retrieves the data source that populates the items in the grid control.")> _
    Public Property DataSource() As Object

        Get
            Return _dataSource
        End Get
        Set(ByVal Value As Object)
            ' Assigning the same object again is a no-op, so the grid is not rebound.
            If Value Is _dataSource Then Exit Property
            ' A member name from the previous source is carried over only where the new source
            ' has it; otherwise the new source starts with an empty DataMember.
            If CanBindDataSource(Value) Then _dataMember = ""
            ' DataMember is cleared only when CanBindDataSource accepts the new value; otherwise
            ' the previous member name is passed to SetDataSource with the new source.
            SetDataSource(Value, _dataMember)
        End Set

    End Property

    <Category("Data"), _
    Description("Sets or retrieves the specific table in the DataSource to bind the grid control."), _
    DefaultValue(""), _
    Browsable(True)> _
       Public Property DataMember() As String
        Get
            Return _dataMember
        End Get
        Set(ByVal Value As String)
            ' An unchanged member name does not rebind; a new one rebinds the current source with
            ' that member.
            If Value = _dataMember Then Exit Property
            SetDataSource(_dataSource, Value)
        End Set
    End Property


#End Region

#Region "Add and remove user row"
    <Description("Gets or sets a value indicating whether the option to add rows is displayed to the user."), _
    Category("Behavior"), _
    Browsable(True), DefaultValue(True)> _
    Public Property AllowUserToAddRows() As Boolean
        Get
            Return _allowAddRowsDefault
        End Get
        Set(ByVal Value As Boolean)
            Dim LoadData As Boolean

            ' Only a real change touches the rows, so setting the same value twice does not add or
            ' remove a row twice.
            If _allowAddRowsDefault <> Value Then
                _allowAddRowsDefault = Value
                ' When bound through a currency manager, the pending row edit is validated first
                ' and the inserted row is created with LoadData set to True.
                If Not _currencyManager Is Nothing Then
                    LoadData = True
                    ValidateRowEdit(_currentRow, _currentColumn)
                End If


                ' Turning the option on inserts a row; turning it off removes the last row, at
                ' index _rowCount - 1.
                If Value Then
                    InsertRow("", -1, True, LoadData, True)
                Else
                    RemoveRow(_rowCount - 1, True, True, True)
                End If

            End If
        End Set
    End Property


    <DefaultValue(True), _
    Description("Gets or sets a value indicating whether the user is allowed to delete rows from the grid."), _
    Category("Behavior"), _
    Browsable(True)> _
        Public Property AllowUserToDeleteRows() As Boolean
        Get
            Return _allowDeleteRowsDefault
        End Get
        Set(ByVal value As Boolean)
            ' Only stores the flag; no redraw or row change follows.
            If _allowDeleteRowsDefault <> value Then _allowDeleteRowsDefault = value
        End Set
    End Property

#End Region

#Region "Auto Clipboard"

    <Description("Gets or sets whether the grid should handle the clipboard keys and automatically perform cut, copy, " & _
   "paste operations."), _
    Category("Behavior"), _
    DefaultValue(True), _
    Browsable(True)> _
        Public Property AutoClipboard() As Boolean
        Get
            Return _autoClipboardEnabled
        End Get
        Set(ByVal value As Boolean)
            If (_autoClipboardEnabled <> value) Then
                _autoClipboardEnabled = value
            End If
        End Set
    End Property

#End Region

#Region "Sort icon"

    <Description("Gets or sets whether the column shows a sort indicator."), _
    Category("Behavior"), _
    Browsable(True), _
       DefaultValue(True)> _
    Public Property ShowSortIndicator() As Boolean
        Get
            Return _showSortIndicatorValue
        End Get
        Set(ByVal value As Boolean)
            ' Repaints only when the value actually changes.
            If _showSortIndicatorValue <> value Then
                _showSortIndicatorValue = value
                If _autoRedraw = True Then RedrawGrid(True)
            End If
        End Set
    End Property
#End Region

#Region "Comment Icon"

    <DefaultValue(GetType(System.Drawing.Color), "Red"), _
    Category("Appearance"), _
    Browsable(True)> _
   Public Property CommentIndicatorColor() As System.Drawing.Color
        Get
            Return _commentIndicatorColorValue
        End Get
        Set(ByVal value As System.Drawing.Color)
            _commentIndicatorColorValue = value
            If _autoRedraw = True Then RedrawGrid(True)
        End Set
    End Property


    <DefaultValue(5), _
    Category("Appearance"), _
    Browsable(True)> _
     Public Property CommentIndicatorSize() As Integer
        Get
            ' The value is kept in CommentIndicatorSize3.
            Return CommentIndicatorSize3
        End Get
        Set(ByVal Value As Integer)

            ' Negative sizes are rejected with error 600; zero is accepted.
            If Value < 0 Then
                _errorCode = 600
                _errorMessage = GetErrorMessage(_errorCode)
                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Else
                CommentIndicatorSize3 = Value
                If _autoRedraw = True Then RedrawGrid(True)
            End If
        End Set
    End Property

#End Region

#Region "Date and Decimal separator"

    <DefaultValue(GetType(DateSeparator), "Dash"), _
   Browsable(True), Category("Appearance")> _
     Public Property DateSeparator() As DateSeparator
        Get
            Return _dateSeparator
        End Get

        Set(ByVal value As DateSeparator)
            ' Valid underlying values are 0 to 3. On success ApplyDateSeparator runs before any
            ' redraw so that repainted dates use the new separator.
            If value < 0 OrElse value > 3 Then
                _errorCode = 600
                _errorMessage = GetErrorMessage(_errorCode)
                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Else
                _dateSeparator = value
                ApplyDateSeparator()

                If _autoRedraw = True Then RedrawGrid(True)
            End If
        End Set
    End Property

    <Browsable(True), _
        Category("Appearance"), _
        DefaultValue(GetType(DecimalSeparator), "Dot")> _
    Public Property DecimalSeparator() As DecimalSeparator
        Get
            Return _decimalSeparator
        End Get
        Set(ByVal value As DecimalSeparator)
            ' Valid underlying values are 0 to 2. ApplyDecimalSeparator runs before the redraw,
            ' for the same reason as DateSeparator.
            If value < 0 OrElse value > 2 Then
                _errorCode = 600
                _errorMessage = GetErrorMessage(_errorCode)
                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Else
                _decimalSeparator = value
                ApplyDecimalSeparator()

                If _autoRedraw = True Then RedrawGrid(True)
            End If

        End Set
    End Property


#End Region

#Region "Data grid view property"

    <DefaultValue(True), _
   Browsable(False), Category("Behavior"), _
   EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced), _
   Description("Gets or sets a value indicating whether bound fields are automatically created for each field " & _
       "in the data source.")> _
    Public Property AutoGenerateColumns() As Boolean
        Get
            Return _autoGenerateColumns
        End Get
        Set(ByVal value As Boolean)
            ' RefreshLayout is called only when switching on; switching off leaves the current
            ' columns unchanged.
            If _autoGenerateColumns <> value Then
                _autoGenerateColumns = value
                If _autoGenerateColumns Then
                    RefreshLayout()
                End If
            End If
        End Set
    End Property

    <Category("Behavior"), _
    Browsable(True), DefaultValue(False), _
    Description("Gets or sets a value indicating whether you have provided your own data-management operations for " & _
      "the control."), _
    EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
Public Property VirtualMode() As Boolean
        Get
            ' Backed by IsVirtualMode; a change triggers a full redraw when automatic redraw is
            ' on.
            Return IsVirtualMode
        End Get
        Set(ByVal Value As Boolean)
            If (IsVirtualMode <> Value) Then
                IsVirtualMode = Value
                If _autoRedraw Then
                    RedrawGrid(True)
                End If
            End If
        End Set
    End Property

#End Region


#Region "Show row header image"
    <Description("Gets or sets a value indicating whether show the row header image."), _
   Browsable(True), _
   Category("Behavior"), DefaultValue(True)> _
    Public Property ShowRowHeaderImage() As Boolean
        Get
            ' This property reads and writes UseLargeIndicators.
            Return UseLargeIndicators
        End Get
        Set(ByVal Value As Boolean)
            If UseLargeIndicators <> Value Then
                UseLargeIndicators = Value
                If _autoRedraw = True Then RedrawGrid(True)
            End If
        End Set
    End Property
#End Region

#Region "Language config"

    <Description("Returns or sets the file name of the INI file."), _
    Browsable(False), _
    Category("Appearance"), _
    DefaultValue("")> _
    Public Property LanguageConfig() As String
        Get
            Return _languageConfigPath
        End Get
        Set(ByVal Value As String)
            _languageConfigPath = Value
            ' The path is also handed to the date editor, so both use the same file.
            _dateEditor.LanguageConfig = Value
        End Set

    End Property
#End Region


#Region "Format Provider"

    <Browsable(False)> _
      <Description("Gets or sets the object used to provider culture-specific formatting of cell values."), _
      Category("Data")> _
    Public Property FormatProvider() As IFormatProvider
        Get
            Return _formatProvider
        End Get
        Set(ByVal Value As IFormatProvider)
            _formatProvider = Value
        End Set
    End Property

#End Region


#Region "Cell"
    Public Function Cell(ByVal Row As Integer, ByVal Col As Integer) As Cell
        Dim result As Cell
            ' A new Cell is bound to the grid at the given coordinates on each call, and the
            ' coordinates are not checked here.
            result = New Cell()
            result.Bind(Me, Row, Col)

            Return result
    End Function

    <Browsable(False)> _
   Public ReadOnly Property ActiveCell() As Cell
        Get
            Dim result As Cell
            ' With no current cell, at -1, the returned Cell is still bound, using the -1
            ' coordinates.
            If _currentRow > -1 AndAlso _currentColumn > -1 Then

                ' MergeIndex indexes _mergedRanges and is -1 for a cell that is not merged. A merged
                ' current cell yields the block's top-left cell.
                If _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex > -1 Then

                    result = New Cell()
                    ' Binds to the StartRow and StartColumn of the merged range that holds the
                    ' current cell, so all cells of a merged block report the same ActiveCell.
                    result.Bind(Me, _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).Range.StartRow, _mergedRanges(_rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex).Range.StartColumn)
                Else
                    result = New Cell()
                    result.Bind(Me, _currentRow, _currentColumn)
                End If
            Else
                result = New Cell()
                result.Bind(Me, _currentRow, _currentColumn)

            End If

            Return result
        End Get

    End Property

#End Region

#End Region ' Public Methods

#Region "Protected Sub"

    Private Function IsValidCell(ByRef lRow As Integer, ByRef lCol As Integer) As Boolean
        ' Both indices must lie in 0 to count-1. A failure raises error 601 through ErrorInfo and
        ' returns False; nothing is thrown.
        If lRow < 0 OrElse lCol < 0 OrElse lRow >= _rowCount OrElse lCol >= _columnCount Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
            Return False
        End If
        Return True
    End Function

    Private Sub ThrowIfInvalidCell(ByRef lRow As Integer, ByRef lCol As Integer)
        ' Uses the same bounds check as IsValidCell but throws an Exception carrying the error-601
        ' message instead of raising ErrorInfo.
        If lRow < 0 OrElse lCol < 0 OrElse lRow >= _rowCount OrElse lCol >= _columnCount Then
            _errorCode = 601
            _errorMessage = GetErrorMessage(_errorCode)
            Throw (New Exception(_errorMessage))
        End If
    End Sub

    Friend Sub EnsureCellVisible(ByRef lRow As Integer, ByRef lCol As Integer)

        If Not IsValidCell(lRow, lCol) Then Exit Sub

        ' Scrolls only for cells past the fixed area. With _firstRow 0 and one fixed row, row 0 is
        ' left alone, and so is any column inside the fixed columns.
        If lRow >= _firstRow + _fixedRowCount Then
            If lCol < _firstColumn + _fixedColumnCount Then Exit Sub
            EnsureVisible(lRow, lCol)
        End If
    End Sub

    Friend Sub SelectCell(ByRef lRow As Integer, ByRef lCol As Integer)

        If Not IsValidCell(lRow, lCol) Then Exit Sub
        Dim iRowBegin As Integer

        Dim pSelect As RenteTia.CellRange
        Dim RowCache As Integer, ColCache As Integer
        Dim mergedRow As Integer, mergedCol As Integer
        Dim newRange As CellRange

        Dim bChgSel As Boolean

        ' Cells before _firstRow or _firstColumn pass the bounds check but are ignored.
        If _firstRow <= lRow AndAlso _firstColumn <= lCol Then
            If _rows(_rowOrder(lRow)).CellDetails(_columnOrder(lCol)).MergeIndex <> -1 Then
                ' Clicking another cell of the merged block that already holds the current cell
                ' does nothing.
                If _currentRow <> -1 AndAlso _currentColumn <> -1 AndAlso _
                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex <> -1 AndAlso _
                    _rows(_rowOrder(lRow)).CellDetails(_columnOrder(lCol)).MergeIndex = _
                    _rows(_rowOrder(_currentRow)).CellDetails(_columnOrder(_currentColumn)).MergeIndex Then Exit Sub

                mergedRow = _mergedRanges(_rows(_rowOrder(lRow)).CellDetails(_columnOrder(lCol)).MergeIndex).Range.StartRow
                mergedCol = _mergedRanges(_rows(_rowOrder(lRow)).CellDetails(_columnOrder(lCol)).MergeIndex).Range.StartColumn
                ' lRow and lCol are ByRef, so the caller's variables are also moved to the merged
                ' block's top-left cell.
                lRow = mergedRow
                lCol = mergedCol
            Else
                If lRow = _currentRow AndAlso lCol = _currentColumn Then Exit Sub
            End If

            If _isEditing Then
                ' _currentCell.Width is the editing row and Height the editing column. Targeting
                ' the cell being edited is a no-op, and if the commit fails the move is abandoned
                ' and the editor stays open.
                If _currentCell.Width = lRow AndAlso _currentCell.Height = lCol Then
                    Exit Sub
                End If

                If Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub
            End If


            RowCache = _currentRow
            ColCache = _currentColumn
            iRowBegin = lRow

            ' The new selection depends on the mode: ByRow and ListBox take the whole row from
            ' _firstColumn, ByColumn takes the whole column from _firstRow, and any other mode
            ' takes the single cell, widened to its merged block.
            If _selectionMode = RenteTia.SelectionMode.ByRow _
                OrElse _selectionMode = RenteTia.SelectionMode.ListBox Then

                newRange.StartRow = iRowBegin
                newRange.EndRow = iRowBegin

                newRange.StartColumn = _firstColumn
                newRange.EndColumn = _columnCount - 1

            ElseIf _selectionMode = RenteTia.SelectionMode.ByColumn Then

                newRange.StartRow = _firstRow
                newRange.EndRow = _rowCount - 1

                newRange.StartColumn = lCol
                newRange.EndColumn = lCol
            Else
                ' Check on MultiSelect if allowed
                newRange.StartRow = iRowBegin
                newRange.EndRow = iRowBegin
                newRange.StartColumn = lCol
                newRange.EndColumn = lCol

                ' lRow and lCol already point at a merged block's top-left cell here, so this
                ' lookup finds the full extent of that block.
                If _rows(_rowOrder(iRowBegin)).CellDetails(_columnOrder(lCol)).MergeIndex <> -1 Then
                    newRange.StartRow = _mergedRanges(_rows(_rowOrder(iRowBegin)).CellDetails(_columnOrder(lCol)).MergeIndex).Range.StartRow
                    newRange.EndRow = _mergedRanges(_rows(_rowOrder(iRowBegin)).CellDetails(_columnOrder(lCol)).MergeIndex).Range.EndRow
                    newRange.StartColumn = _mergedRanges(_rows(_rowOrder(iRowBegin)).CellDetails(_columnOrder(lCol)).MergeIndex).Range.StartColumn
                    newRange.EndColumn = _mergedRanges(_rows(_rowOrder(iRowBegin)).CellDetails(_columnOrder(lCol)).MergeIndex).Range.EndColumn
                End If
            End If


            Dim bcf As New BeforeRowColChangeEventArgs()
            Dim bs As New BeforeSelectionChangeEventArgs()

            bcf = New BeforeRowColChangeEventArgs(RowCache, ColCache, iRowBegin, lCol)
            RaiseEvent BeforeRowColChange(Me, bcf)
            ' A handler that cancels stops the move before any state changes.
            If bcf.Cancel Then Exit Sub

            ' AndAlso binds tighter than OrElse. Free mode always raises the selection events;
            ' ByColumn raises them only when the column changes, and ByRow or ListBox only when
            ' the row changes.
            If _selectionMode = RenteTia.SelectionMode.Free OrElse (_selectionMode = RenteTia.SelectionMode.ByColumn AndAlso lCol <> ColCache OrElse (_selectionMode = RenteTia.SelectionMode.ByRow OrElse _selectionMode = RenteTia.SelectionMode.ListBox) AndAlso iRowBegin <> RowCache) Then
                bChgSel = True
                bs = New BeforeSelectionChangeEventArgs(newRange.StartRow, newRange.StartColumn, newRange.EndRow, newRange.EndColumn)
                RaiseEvent BeforeSelectionChange(Me, bs)
                If bs.Cancel Then Exit Sub
            End If

            MarkSelectedCells(newRange)
            ' Flags the target cell for the partial redraw that follows.
            If iRowBegin <> _emptyIndex AndAlso lCol <> _emptyIndex Then _rows(_rowOrder(iRowBegin)).CellDetails(_columnOrder(lCol)).IsVisible = True
            RaiseEvent CellLeave(Me, New CellEventArgs(RowCache, ColCache))
            ' CellLeave is raised on every move, even from -1, but LeaveCell and EnterCell run
            ' only when the row changes.
            If RowCache <> iRowBegin Then
                LeaveCell(RowCache, ColCache, False) ' remove focus from old row
            End If

            ' The current position is updated after LeaveCell and before EnterCell, so each sees
            ' the row it expects.
            _currentRow = iRowBegin
            _currentColumn = lCol

            If RowCache <> iRowBegin Then
                EnterCell(iRowBegin, lCol)
            End If

            RaiseEvent CellEnter(Me, New CellEventArgs(iRowBegin, lCol))

            pSelect = New RenteTia.CellRange()
            pSelect.Label = newRange.StartRow
            pSelect.FirstRow = newRange.StartRow
            pSelect.LastRow = newRange.EndRow
            pSelect.FirstCol = newRange.StartColumn
            pSelect.LastCol = newRange.EndColumn

            ' The selection is replaced by a single range keyed by its first row, which discards
            ' any ListBox multi-row selection built through IsSelected.
            _selectedRanges.Clear()
            _selectedRanges.Add(pSelect, pSelect.Label)
            EnsureVisible(_currentRow, _currentColumn)

            If _autoRedraw = True Then RedrawGrid(False)

            ' The after-events fire once scrolling and redrawing are done; AfterSelectionChange is
            ' raised only if BeforeSelectionChange was.
            RaiseEvent AfterRowColChange(Me, New AfterRowColChangeEventArgs(RowCache, ColCache, iRowBegin, lCol))
            If bChgSel Then
                RaiseEvent AfterSelectionChange(Me, New AfterSelectionChangeEventArgs(newRange.StartRow, newRange.StartColumn, newRange.EndRow, newRange.EndColumn))
            End If
        End If
    End Sub


    Friend Sub MarkCellDirty(ByRef lRow As Integer, ByRef lCol As Integer)

        If Not IsValidCell(lRow, lCol) Then Exit Sub

        ' Flags a single cell and asks for a partial redraw instead of repainting the whole grid.
        _rows(_rowOrder(lRow)).CellDetails(_columnOrder(lCol)).IsVisible = True
        RedrawGrid(False)

    End Sub

#End Region
End Class
