Imports System.Drawing.Printing
Imports System.IO
Imports System.Xml

Partial Public Class grdView
    Inherits Control

#Region "File IO"

    ''' <summary>
    ''' Writes the grid's full state to FileName as XML. Under one root it always writes Document,
    ''' Grid, PageSetup, ComboBoxes and Formats. It writes Columns, Rows, MergeCells, Borders, Cells
    ''' and Images only when they hold something beyond defaults. In bound or virtual mode the save
    ''' raises the row and cell text events and stores their answers back into the grid.
    ''' </summary>
    Public Sub SaveFile(ByVal FileName As String)
        Dim I, I2 As Integer
        If _isEditing Then
            ' A pending edit is committed first so that the text being typed is part of the saved
            ' cells. If the commit is refused, the method returns without touching the file.
            If Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub
        End If
        ' A blank or whitespace-only name returns silently. This check comes after the commit, so
        ' a pending edit is committed even when nothing is then saved.
        If Trim$(FileName) = "" Then Exit Sub
        ' The whole file is built as an in-memory DOM and written in one call at the end. Sections
        ' go under the root in this order: Document, Grid, PageSetup, Columns, ComboBoxes, Rows,
        ' Formats, MergeCells, Borders, Cells, Images. Columns, Rows, MergeCells, Borders and
        ' Images can be absent. Cells is absent only for an unbound grid with no qualifying cell.
        ' In bound or virtual mode it is always present.
        Dim xmlDoc As New XmlDocument
        Dim xmlRootNode As XmlElement
        Dim xmlNode, xmlChildNode As XmlNode
        ' The root element has no namespace, and every section is a direct child of it. A reader
        ' can therefore find each section by name directly under the root, without searching
        ' deeper.
        xmlRootNode = xmlDoc.CreateElement("RenteTia.NET")
        xmlDoc.AppendChild(xmlRootNode)
        ' Document
        xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Document", "")
        xmlRootNode.AppendChild(xmlNode)
        xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "GUID", "")
        ' This constant text is the same in every file. It does not vary per save or per grid.
        xmlChildNode.InnerText = "ddcd5ea2-9d4c-4e1e-947f-10def8295c6d"
        xmlNode.AppendChild(xmlChildNode)
        ' Now returns the local clock time, and the format adds no offset or zone marker. A reader
        ' elsewhere cannot turn the stamp into an absolute instant. The value records when this
        ' save ran, not when the grid's content last changed.
        xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Modified", "")
        ' Backslash-escaped dashes are literal. The result is local time as year-month-day, then
        ' hours:minutes:seconds on a 24-hour clock.
        xmlChildNode.InnerText = Format$(Now, "yyyy\-MM\-dd HH:mm:ss")
        xmlNode.AppendChild(xmlChildNode)
        xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Version", "")
        ' The format version is written as a constant, whatever the grid's state.
        xmlChildNode.InnerText = "1.0"
        xmlNode.AppendChild(xmlChildNode)
        ' Grid
        xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Grid", "")
        xmlRootNode.AppendChild(xmlNode)
        ' Font
        Dim xmlChildElement As XmlElement
        ' The grid font is one Font element that uses attributes only. Each style flag is added
        ' only when it is on, so a missing Bold, Italic, Underline or Strikethrough attribute
        ' means off. The font's Strikeout flag is written under the name Strikethrough. The header
        ' and footer fonts and each saved format's font use the same attribute scheme.
        xmlChildElement = xmlDoc.CreateElement("Font")
        xmlChildElement.SetAttribute("Name", _cellFont.Name)
        ' SizeInPoints is a Single and is converted to text with the current culture. A fractional
        ' size therefore uses that culture's decimal separator, and a reader has to parse it under
        ' the same culture.
        xmlChildElement.SetAttribute("Size", _cellFont.SizeInPoints)
        If _cellFont.Bold Then xmlChildElement.SetAttribute("Bold", "True")
        If _cellFont.Italic Then xmlChildElement.SetAttribute("Italic", "True")
        If _cellFont.Underline Then xmlChildElement.SetAttribute("Underline", "True")
        If _cellFont.Strikeout Then xmlChildElement.SetAttribute("Strikethrough", "True")
        xmlNode.AppendChild(xmlChildElement)

        ' InnerText is a String, so the Integer count is converted implicitly on assignment. The
        ' same implicit conversion turns most numeric values in this method into element text or
        ' attribute values. Integers come out as plain digits.
        xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "RowCount", "")
        ' Row and column counts are always written, even at their defaults, because the sections
        ' that follow index into them.
        xmlChildNode.InnerText = _rowCount
        xmlNode.AppendChild(xmlChildNode)

        ' Together with RowCount this sets the range for the Row and Col values in the Column, Row
        ' and Cell elements that follow. Each of those values lies between 0 and the matching
        ' count minus 1, because those loops run over exactly that range.
        xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ColCount", "")
        xmlChildNode.InnerText = _columnCount
        xmlNode.AppendChild(xmlChildNode)

        ' From here on, each Grid setting is written only when it differs from the value it is
        ' compared with. A reader must treat a missing element as that default, and adding a
        ' setting means adding both the comparison here and a default in the reader.
        If _firstRow <> _defaultFixedRows Then
            ' FixedRows takes its value from _firstRow, and FrozenRows below takes its value from
            ' _fixedRowCount. A reader sees only the element names, so the pairing of field to
            ' element is part of the file format.
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FixedRows", "")
            ' _firstRow is the boundary used later for header rows. Rows below it are treated as
            ' headers in the Rows and Cells sections, and _firstColumn plays the same role for
            ' columns.
            xmlChildNode.InnerText = _firstRow
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _firstColumn <> _defaultFixedCols Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FixedCols", "")
            xmlChildNode.InnerText = _firstColumn
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' FrozenRows and FrozenCols hold _fixedRowCount and _fixedColumnCount. These are separate
        ' from the FixedRows and FixedCols boundaries above, and each is compared with its own
        ' default.
        If _fixedRowCount <> _defaultFrozenRows Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FrozenRows", "")
            xmlChildNode.InnerText = _fixedRowCount
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _fixedColumnCount <> _defaultFrozenCols Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FrozenCols", "")
            xmlChildNode.InnerText = _fixedColumnCount
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' Flags written with a fixed "True" or "False" appear only in their non-default state, so
        ' the text always names that state. A reader can take the presence of the element alone as
        ' the non-default value.
        If _hasLockedCells <> _defaultEditable Then
            ' The Editable element depends on _hasLockedCells. It appears whenever that flag
            ' differs from _defaultEditable, and its text is then the constant False.
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Editable", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' ResizeBehavior is read through the property, not a field, both in this comparison and in
        ' the Select below. Any logic in its getter runs during the save.
        If ResizeBehavior <> _defaultResizeMode Then
            ' This enum setting, like the others in this section, is saved by member name, not by
            ' number. Renumbering the enum leaves files already saved readable, but renaming a
            ' member changes the text that a reader has to recognise.
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AllowUserResizing", "")
            ' There is no Case Else. A value not listed leaves the element with empty text, but it
            ' is still appended.
            Select Case ResizeBehavior
                Case ResizeMode.None
                    xmlChildNode.InnerText = "None"
                Case ResizeMode.Columns
                    xmlChildNode.InnerText = "Columns"
                Case ResizeMode.Rows
                    xmlChildNode.InnerText = "Rows"
                Case ResizeMode.Both
                    xmlChildNode.InnerText = "Both"
                Case ResizeMode.BothUniform
                    xmlChildNode.InnerText = "BothUniform"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' AllowBigSelection depends on _extendToLastRow, and AllowSelection below depends on
        ' _multiSelect. Both write the constant False when they differ from their defaults, so the
        ' presence of either element means the feature is off.
        If _extendToLastRow <> _defaultAllowBigSelection Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AllowBigSelection", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _multiSelect <> _defaultAllowSelection Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AllowSelection", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' SelectionMode maps four members to text. Free, ByRow, ByColumn and ListBox are the only
        ' names a reader will find here.
        If _selectionMode <> _defaultSelectionMode Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "SelectionMode", "")
            Select Case _selectionMode
                Case SelectionMode.Free
                    xmlChildNode.InnerText = "Free"
                Case SelectionMode.ByRow
                    xmlChildNode.InnerText = "ByRow"
                Case SelectionMode.ByColumn
                    xmlChildNode.InnerText = "ByColumn"
                Case SelectionMode.ListBox
                    xmlChildNode.InnerText = "ListBox"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' UseBackColorAlternate records only the on or off state. The alternate colour itself is a
        ' separate element below, written on its own condition whether alternation is on or not.
        If _alternateRows <> _defaultUseAlternate Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "UseBackColorAlternate", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' The Color <> operator compares more than the ARGB value. A known or named colour and a
        ' colour built from the same components are not equal. Such a colour is therefore written
        ' even when it looks the same as the default.
        If _cellBackColor <> _defaultBackColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BackColor", "")
            ' Colours are written as "#" plus the OLE value in hex, which is ordered
            ' blue-green-red, not HTML red-green-blue. Hex also drops leading zeros. So Color.Red
            ' gives OLE 255 and is written as "#FF", while pure blue gives "#FF0000". Known system
            ' colours map to OLE system values with the top bit set and come out as eight hex
            ' digits. A reader must parse the text as an OLE integer.
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_cellBackColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' The alternate back colour is compared with _defaultFillColor. It is written whenever it
        ' differs, whatever the state of UseBackColorAlternate.
        If _cellBackColorAlt <> _defaultFillColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BackColorAlternate", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_cellBackColorAlt))
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' BackColorBkg holds _workspaceColor, compared with _defaultWorkspaceColor.
        If _workspaceColor <> _defaultWorkspaceColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BackColorBkg", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_workspaceColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' The frozen, selection, fixed and grid-line colours that follow each have their own
        ' element and default. Each is written only when it differs, in the same hex OLE form.
        If _frozenBackColor <> _defaultFrozenBackColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BackColorFrozen", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_frozenBackColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _selectionBackColor <> _defaultSelectionBackColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BackColorSel", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_selectionBackColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _cellForeColor <> _defaultForeColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ForeColor", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_cellForeColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _fixedForeColor <> _defaultFixedForeColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ForeColorFixed", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_fixedForeColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _frozenForeColor <> _defaultFrozenForeColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ForeColorFrozen", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_frozenForeColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _selectionForeColor <> _defaultSelectionForeColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ForeColorSel", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_selectionForeColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' GridColor holds the grid-line colour. It is separate from the GridLines setting below,
        ' which chooses which lines are drawn.
        If _gridLineColor <> _defaultGridLineColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "GridColor", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_gridLineColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _gridLines <> _defaultGridLines Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "GridLines", "")
            Select Case _gridLines
                Case GridLines.None
                    xmlChildNode.InnerText = "None"
                Case GridLines.Horizontal
                    xmlChildNode.InnerText = "Horizontal"
                Case GridLines.Vertical
                    xmlChildNode.InnerText = "Vertical"
                Case GridLines.Both
                    xmlChildNode.InnerText = "Both"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _scrollBars <> _defaultScrollBars Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ScrollBars", "")
            Select Case _scrollBars
                Case ScrollBars.None
                    xmlChildNode.InnerText = "None"
                Case ScrollBars.Horizontal
                    xmlChildNode.InnerText = "Horizontal"
                Case ScrollBars.Vertical
                    xmlChildNode.InnerText = "Vertical"
                Case ScrollBars.Both
                    xmlChildNode.InnerText = "Both"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' CacheIncrement holds _growthStep and is written as a plain integer.
        If _growthStep <> _defaultGrowthStep Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CacheIncrement", "")
            xmlChildNode.InnerText = _growthStep
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' _defaultRowHeight is the grid's current default row height, compared here with
        ' _initialRowHeight. The Rows section tests each row's height against this current
        ' default. A row at the current default gets no Height attribute, so a reader must take a
        ' missing Height as the saved DefaultRowHeight, not the initial one.
        If _defaultRowHeight <> _initialRowHeight Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "DefaultRowHeight", "")
            xmlChildNode.InnerText = _defaultRowHeight
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' Columns follow the same rule. The Columns scan compares each column's width with
        ' _defaultColumnWidth, so a column with no Column element has the saved DefaultColWidth.
        If _defaultColumnWidth <> _initialColumnWidth Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "DefaultColWidth", "")
            xmlChildNode.InnerText = _defaultColumnWidth
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' BorderStyle covers the grid's outer frame with three names. The per-cell borders are
        ' saved separately in the Borders section.
        If _borderStyle <> _defaultBorderStyle Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BorderStyle", "")
            Select Case _borderStyle
                Case GridBorderStyle.None
                    xmlChildNode.InnerText = "None"
                Case GridBorderStyle.FixedSingle
                    xmlChildNode.InnerText = "FixedSingle"
                Case GridBorderStyle.Fixed3D
                    xmlChildNode.InnerText = "Fixed3D"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _focusRectMode <> _defaultFocusRectMode Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FocusRect", "")
            Select Case _focusRectMode
                Case FocusRectMode.None
                    xmlChildNode.InnerText = "None"
                Case FocusRectMode.ByCell
                    xmlChildNode.InnerText = "ByCell"
                Case FocusRectMode.ByRow
                    xmlChildNode.InnerText = "ByRow"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' The Select has text only for Never and Always.
        If _highlightMode <> _defaultHighlightMode Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "HighLight", "")
            Select Case _highlightMode
                Case HighLightMode.Never
                    xmlChildNode.InnerText = "Never"
                Case HighLightMode.Always
                    xmlChildNode.InnerText = "Always"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' ScrollBarStyle is saved by name: Classic, Flat or Themed.
        If _scrollBarStyle <> _defaultScrollBarStyle Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ScrollBarStyle", "")
            Select Case _scrollBarStyle
                Case ScrollBarStyle.Classic
                    xmlChildNode.InnerText = "Classic"
                Case ScrollBarStyle.Flat
                    xmlChildNode.InnerText = "Flat"
                Case ScrollBarStyle.Themed
                    xmlChildNode.InnerText = "Themed"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _sheetBorder <> _defaultSheetBorder Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "SheetBorder", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' SheetBorderColor is written even when SheetBorder itself is at its default. The two
        ' elements are independent.
        If _sheetBorderColor <> _defaultSheetBorderColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "SheetBorderColor", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_sheetBorderColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _picturesOver <> _defaultPicturesOver Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PicturesOver", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' ShowComboButton records when a combo cell shows its button, by one of three names.
        If _comboButtonMode <> _defaultComboButtonMode Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowComboButton", "")
            Select Case _comboButtonMode
                Case ShowComboButton.Focus
                    xmlChildNode.InnerText = "Focus"
                Case ShowComboButton.Editing
                    xmlChildNode.InnerText = "Editing"
                Case ShowComboButton.MouseMove
                    xmlChildNode.InnerText = "MouseMove"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' EnterKeyBehavior has three named values. TabKeyBehavior below has two, NextCol and
        ' NextRow.
        If _enterKeyBehavior <> _defaultEnterKeyBehavior Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "EnterKeyBehavior", "")
            Select Case _enterKeyBehavior
                Case EnterKeyBehavior.NextCol
                    xmlChildNode.InnerText = "NextCol"
                Case EnterKeyBehavior.NextRow
                    xmlChildNode.InnerText = "NextRow"
                Case EnterKeyBehavior.EnterKeyDefault
                    xmlChildNode.InnerText = "EnterKeyDefault"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _tabKeyBehavior <> _defaultTabKeyBehavior Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "TabKeyBehavior", "")
            Select Case _tabKeyBehavior
                Case TabKeyBehavior.NextCol
                    xmlChildNode.InnerText = "NextCol"
                Case TabKeyBehavior.NextRow
                    xmlChildNode.InnerText = "NextRow"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _extendLastCol <> _defaultExtendLastCol Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ExtendLastCol", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _ellipsis <> _defaultEllipsis Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Ellipsis", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _wrapText <> _defaultWrapText Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "WrapText", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' DateFormat is written from _defaultDateFormat, compared with _initialDateFormat. This is
        ' the same pattern of current default against initial value used for row height and column
        ' width.
        If _defaultDateFormat <> _initialDateFormat Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "DateFormat", "")
            Select Case _defaultDateFormat
                Case DateFormat.MDY
                    xmlChildNode.InnerText = "MDY"
                Case DateFormat.YMD
                    xmlChildNode.InnerText = "YMD"
                Case DateFormat.DMY
                    xmlChildNode.InnerText = "DMY"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' ShowHeaderAutoText is saved by one of four names: None, RowHeader, ColHeader or Both.
        If _headerAutoText <> _defaultHeaderAutoText Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowHeaderAutoText", "")
            Select Case _headerAutoText
                Case HeaderAutoText.None
                    xmlChildNode.InnerText = "None"
                Case HeaderAutoText.RowHeader
                    xmlChildNode.InnerText = "RowHeader"
                Case HeaderAutoText.ColHeader
                    xmlChildNode.InnerText = "ColHeader"
                Case HeaderAutoText.Both
                    xmlChildNode.InnerText = "Both"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _highlightHeaders <> _defaultHighlightHeaders Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "HighlightHeaders", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' The ShowRowErrors element depends on the ShowRowHeaders property. The next elements read
        ' ShowErrorIndicators, ShowToolTips, ShowCommentIndicators and IsNotifyingResize. Each
        ' writes False when it differs from its default, and the element names are what a reader
        ' matches.
        If ShowRowHeaders <> _defaultShowRowHeaders Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowRowErrors", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If ShowErrorIndicators <> _defaultShowErrors Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowCellErrors", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If ShowToolTips <> _defaultShowToolTips Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowCellToolTips", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If ShowCommentIndicators <> _defaultShowComments Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowCommentIndicator", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If IsNotifyingResize <> _defaultShowResizeTips Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowResizeTips", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' AllowUserSort is one of the flags that are off by default, so its element carries True.
        If _autoSortEnabled <> _defaultAutoSort Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AllowUserSort", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' AllowUserReorder is saved by one of four names: None, Rows, Columns or Both.
        If _reorderMode <> _defaultReorderMode Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AllowUserReorder", "")
            Select Case _reorderMode
                Case ReorderMode.None
                    xmlChildNode.InnerText = "None"
                Case ReorderMode.Rows
                    xmlChildNode.InnerText = "Rows"
                Case ReorderMode.Columns
                    xmlChildNode.InnerText = "Columns"
                Case ReorderMode.Both
                    xmlChildNode.InnerText = "Both"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _buttonLocked <> _defaultButtonLocked Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ButtonLocked", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' AutoGenerateColumns and AutoClipboard below write False, while the add-row and
        ' delete-row flags write True. The text always names the non-default state of that
        ' particular flag.
        If _autoGenerateColumns <> _defaultAutoGenerateColumns Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AutoGenerateColumns", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _allowAddRowsDefault <> _defaultAllowAddRows Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AllowUserToAddRows", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _allowDeleteRowsDefault <> _defaultAllowDeleteRows Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AllowUserToDeleteRows", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _autoClipboardEnabled <> _defaultAutoClipboard Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "AutoClipboard", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _showSortIndicatorValue <> _defaultShowSortIndicator Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowSortIndicator", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' Because this compares with the named colour Color.Red, the Color equality rule applies.
        ' A red built from components, rather than the named colour, is still written.
        If _commentIndicatorColorValue <> Color.Red Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CommentIndicatorColor", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_commentIndicatorColorValue))
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' Unlike the settings above, these two defaults are literals in the code: red for the
        ' indicator colour and 5 for the indicator size.
        If CommentIndicatorSize3 <> 5 Then
            ' The size comes from the CommentIndicatorSize3 property and is written as a plain
            ' integer.
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CommentIndicatorSize", "")
            xmlChildNode.InnerText = CommentIndicatorSize3
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' The default separator is fixed in this method, so a reader must take a missing
        ' DateSeparator as Dash.
        If _dateSeparator <> DateSeparator.Dash Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "DateSeparator", "")
            Select Case _dateSeparator
                Case DateSeparator.Dash
                    xmlChildNode.InnerText = "Dash"
                Case DateSeparator.Slash
                    xmlChildNode.InnerText = "Slash"
                Case DateSeparator.Dot
                    xmlChildNode.InnerText = "Dot"
                Case DateSeparator.System
                    xmlChildNode.InnerText = "System"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' The same applies here. A missing DecimalSeparator means Dot, and only Comma or System
        ' can appear in a saved file.
        If _decimalSeparator <> DecimalSeparator.Dot Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "DecimalSeparator", "")
            Select Case _decimalSeparator
                Case DecimalSeparator.Dot
                    xmlChildNode.InnerText = "Dot"
                Case DecimalSeparator.Comma
                    xmlChildNode.InnerText = "Comma"
                Case DecimalSeparator.System
                    xmlChildNode.InnerText = "System"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' The path is saved as text only and is not resolved or checked here.
        If _languageConfigPath <> "" Then
            ' In VB, Nothing compares equal to an empty string, so a Nothing path is omitted too.
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "LanguageConfig", "")
            xmlChildNode.InnerText = _languageConfigPath
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' ShowRowHeaderImage depends on UseLargeIndicators and writes False when it differs from
        ' _defaultLargeIndicators.
        If UseLargeIndicators <> _defaultLargeIndicators Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowRowHeaderImage", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _themeStyleValue <> _defaultThemeStyle Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ThemeStyle", "")
            Select Case _themeStyleValue
                Case ThemeStyle.Flat
                    xmlChildNode.InnerText = "Flat"
                Case ThemeStyle.Light3D
                    xmlChildNode.InnerText = "Light3D"
                Case ThemeStyle.Windows
                    xmlChildNode.InnerText = "Windows"
                Case ThemeStyle.Office
                    xmlChildNode.InnerText = "Office"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' ThemeColor is saved by name. The two custom colours below are written on their own
        ' conditions, whether or not ThemeColor is CustomColor.
        If _themeColor <> _defaultThemeColor Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ThemeColor", "")
            Select Case _themeColor
                Case ThemeColor.Blue
                    xmlChildNode.InnerText = "Blue"
                Case ThemeColor.Silver
                    xmlChildNode.InnerText = "Silver"
                Case ThemeColor.Olive
                    xmlChildNode.InnerText = "Olive"
                Case ThemeColor.Visual2005
                    xmlChildNode.InnerText = "Visual2005"
                Case ThemeColor.CustomColor
                    xmlChildNode.InnerText = "CustomColor"
            End Select
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' ThemeCustomColorFrom holds _fillColor, and ThemeCustomColorTo below holds _borderColor.
        ' Each is compared with its own default.
        If _fillColor <> _defaultThemeColorFrom Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ThemeCustomColorFrom", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_fillColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _borderColor <> _defaultThemeColorTo Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ThemeCustomColorTo", "")
            xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_borderColor))
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' OwnerDraw and ApplySelectionToImage write True, and ShowContextMenu writes False. Each
        ' names that flag's non-default state.
        If _ownerDrawEnabled <> _defaultOwnerDraw Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "OwnerDraw", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _showContextMenuValue <> _defaultShowContextMenu Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ShowContextMenu", "")
            xmlChildNode.InnerText = "False"
            xmlNode.AppendChild(xmlChildNode)
        End If

        If _applySelectionToImageValue <> _defaultApplySelectionToImage Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ApplySelectionToImage", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' These elements carry attributes, and SetAttribute exists on XmlElement, not on XmlNode.
        ' That is why this variable is typed XmlElement.
        Dim xmlChildAttrib As XmlElement
        ' Sort Indicators
        If _cursorState.MinWidth <> _emptyIndex Then
            ' _cursorState.MinWidth holds the display index of the first sort column, and any
            ' value other than _emptyIndex counts as set. The index goes through _columnOrder to
            ' reach the column object, so it must be a valid display position or the array lookup
            ' throws before anything is written.
            xmlChildAttrib = xmlDoc.CreateElement("SortIndicator1")
            ' Any value other than Ascending, whatever it is, is written as Descending.
            If _columns(_columnOrder(_cursorState.MinWidth)).SortOrder = SortOrder.Ascending Then
                xmlChildAttrib.SetAttribute("Order", "Ascending")
            Else
                xmlChildAttrib.SetAttribute("Order", "Descending")
            End If
            ' Row comes from MinSize.Width and Col from MinSize.Height. The second indicator reads
            ' MaxSize in the same way.
            xmlChildAttrib.SetAttribute("Row", _cursorState.MinSize.Width)
            xmlChildAttrib.SetAttribute("Col", _cursorState.MinSize.Height)
            ' The element text is the sort column's display index, and Order and the cell position
            ' sit in attributes.
            xmlChildAttrib.InnerText = _cursorState.MinWidth
            xmlNode.AppendChild(xmlChildAttrib)
        End If

        If _cursorState.MinHeight <> _emptyIndex Then
            ' The second indicator takes its column from MinHeight and its cell position from
            ' MaxSize, the same way the first uses MinWidth and MinSize.
            xmlChildAttrib = xmlDoc.CreateElement("SortIndicator2")
            If _columns(_columnOrder(_cursorState.MinHeight)).SortOrder = SortOrder.Ascending Then
                xmlChildAttrib.SetAttribute("Order", "Ascending")
            Else
                xmlChildAttrib.SetAttribute("Order", "Descending")
            End If
            xmlChildAttrib.SetAttribute("Row", _cursorState.MaxSize.Width)
            xmlChildAttrib.SetAttribute("Col", _cursorState.MaxSize.Height)
            xmlChildAttrib.InnerText = _cursorState.MinHeight
            xmlNode.AppendChild(xmlChildAttrib)
        End If

        ' Window Top Left
        xmlChildAttrib = xmlDoc.CreateElement("Window")
        ' The scroll position and active cell are written on every save, defaults included, so a
        ' reader can always restore them.
        xmlChildAttrib.SetAttribute("TopRow", _scrollTopRow)
        ' TopRow and LeftCol are written as they stand, without being checked against the counts.
        xmlChildAttrib.SetAttribute("LeftCol", _scrollLeftColumn)
        xmlNode.AppendChild(xmlChildAttrib)

        ' Active Cell
        xmlChildAttrib = xmlDoc.CreateElement("ActiveCell")
        ' The active cell is taken from _currentRow and _currentColumn without a range check. A
        ' reader that restores it must clamp or validate it against RowCount and ColCount.
        xmlChildAttrib.SetAttribute("Row", _currentRow)
        xmlChildAttrib.SetAttribute("Col", _currentColumn)
        xmlNode.AppendChild(xmlChildAttrib)

        ' Page Setup
        xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "PageSetup", "")
        ' PageSetup is always written, even when every page setting is at its default. It always
        ' holds at least PaperSize and the six header and footer fonts.
        xmlNode.InnerText = ""
        xmlRootNode.AppendChild(xmlNode)

        ' The Boolean page flags are tested directly, not against a default field. Each appears
        ' only when on, with the text True, so a missing flag means off.
        If _landscape Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Landscape", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If

        ' PaperSize is always written, and its element text is the raw kind number.
        xmlChildAttrib = xmlDoc.CreateElement("PaperSize")
        ' RawKind is saved instead of Kind so that printer-specific sizes outside PaperKind
        ' survive the round trip. Width and Height, in hundredths of an inch, are written only for
        ' custom paper, because a standard kind already fixes them.
        xmlChildAttrib.InnerText = _paperSize.RawKind
        ' For a standard paper kind only RawKind appears. For a custom kind the Width and Height
        ' attributes are added as well.
        If _paperSize.Kind = PaperKind.Custom Then
            xmlChildAttrib.SetAttribute("Width", _paperSize.Width)
            xmlChildAttrib.SetAttribute("Height", _paperSize.Height)
        End If
        xmlNode.AppendChild(xmlChildAttrib)

        ' Zoom is a percentage with 100 as its default. FitPaper appears only when set.
        If _printScale <> 100 Then
            ' The scale percentage is written as a plain integer only when it is not 100.
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Zoom", "")
            xmlChildNode.InnerText = _printScale
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _fitPaper Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FitPaper", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If
        ' DocumentName is omitted when it equals the literal default title, so a reader must take
        ' a missing element as that title.
        If _documentName <> "RenteTia Document" Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "DocumentName", "")
            xmlChildNode.InnerText = _documentName
            xmlNode.AppendChild(xmlChildNode)
        End If
        ' The first page number defaults to 1 and is written only when it differs.
        If _firstPageNumber <> 1 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FirstPageNumber", "")
            xmlChildNode.InnerText = _firstPageNumber
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _blackAndWhite Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BlackAndWhite", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _centerHorizontally Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CenterHorizontally", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _centerVertically Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CenterVertically", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _printFixedRow Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintFixedRow", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _printFixedColumn Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintFixedColumn", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _printGridLines Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintGridlines", "")
            xmlChildNode.InnerText = "True"
            xmlNode.AppendChild(xmlChildNode)
        End If
        ' The margin defaults are literals: 2 for left, right, header and footer, and 3 for top
        ' and bottom. Values are written as the fields hold them, with no unit conversion.
        If _leftMargin <> 2 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "LeftMargin", "")
            xmlChildNode.InnerText = _leftMargin
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _topMargin <> 3 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "TopMargin", "")
            xmlChildNode.InnerText = _topMargin
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _rightMargin <> 2 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "RightMargin", "")
            xmlChildNode.InnerText = _rightMargin
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _bottomMargin <> 3 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BottomMargin", "")
            xmlChildNode.InnerText = _bottomMargin
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _headerMargin <> 2 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "HeaderMargin", "")
            xmlChildNode.InnerText = _headerMargin
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _footerMargin <> 2 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FooterMargin", "")
            xmlChildNode.InnerText = _footerMargin
            xmlNode.AppendChild(xmlChildNode)
        End If
        ' A zero in any of the print title and range settings means "not set", so the element is
        ' omitted.
        If _printTitleRows <> 0 Then
            ' PrintTitleRows and PrintTitleColumns hold counts or positions as the fields keep
            ' them. Zero means not set.
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintTitleRows", "")
            xmlChildNode.InnerText = _printTitleRows
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _printTitleColumns <> 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintTitleColumns", "")
            xmlChildNode.InnerText = _printTitleColumns
            xmlNode.AppendChild(xmlChildNode)
        End If
        ' The From and To values are checked separately. A file can therefore carry a start
        ' without an end, or the reverse, and a reader must handle each alone.
        If _printRowsFrom <> 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintRowsFrom", "")
            xmlChildNode.InnerText = _printRowsFrom
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _printRowsTo <> 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintRowsTo", "")
            xmlChildNode.InnerText = _printRowsTo
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _printColumnsFrom <> 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintColumnsFrom", "")
            xmlChildNode.InnerText = _printColumnsFrom
            xmlNode.AppendChild(xmlChildNode)
        End If
        If _printColumnsTo <> 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PrintColumnsTo", "")
            xmlChildNode.InnerText = _printColumnsTo
            xmlNode.AppendChild(xmlChildNode)
        End If
        ' Save Text
        If Len(_leftHeaderText) > 0 Then
            ' Len of a Nothing string is 0, so a header or footer text that is empty or Nothing
            ' omits its element.
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "LeftHeader", "")
            xmlChildNode.InnerText = _leftHeaderText
            xmlNode.AppendChild(xmlChildNode)
        End If
        If Len(_centerHeaderText) > 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CenterHeader", "")
            xmlChildNode.InnerText = _centerHeaderText
            xmlNode.AppendChild(xmlChildNode)
        End If
        If Len(_rightHeaderText) > 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "RightHeader", "")
            xmlChildNode.InnerText = _rightHeaderText
            xmlNode.AppendChild(xmlChildNode)
        End If
        If Len(_leftFooterText) > 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "LeftFooter", "")
            xmlChildNode.InnerText = _leftFooterText
            xmlNode.AppendChild(xmlChildNode)
        End If
        If Len(_centerFooterText) > 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CenterFooter", "")
            xmlChildNode.InnerText = _centerFooterText
            xmlNode.AppendChild(xmlChildNode)
        End If
        If Len(_rightFooterText) > 0 Then
            xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "RightFooter", "")
            xmlChildNode.InnerText = _rightFooterText
            xmlNode.AppendChild(xmlChildNode)
        End If
        ' Save Pictures
        If Not IsNothing(_leftHeaderImage) Then
            ' Each header or footer picture is re-encoded as BMP into a MemoryStream and stored as
            ' Base64 element text, whatever format the image had in memory. The Using block
            ' disposes the stream once the text has been taken. A reader decodes the Base64 and
            ' loads the bytes as a bitmap.
            Using MS As New MemoryStream
                _leftHeaderImage.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "LeftHeaderImage", "")
                xmlChildNode.InnerText = Convert.ToBase64String(MS.GetBuffer)
                xmlNode.AppendChild(xmlChildNode)
            End Using
        End If
        If Not IsNothing(_centerHeaderImage) Then
            Using MS As New MemoryStream
                _centerHeaderImage.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CenterHeaderImage", "")
                xmlChildNode.InnerText = Convert.ToBase64String(MS.GetBuffer)
                xmlNode.AppendChild(xmlChildNode)
            End Using
        End If
        If Not IsNothing(_rightHeaderImage) Then
            Using MS As New MemoryStream
                _rightHeaderImage.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "RightHeaderImage", "")
                xmlChildNode.InnerText = Convert.ToBase64String(MS.GetBuffer)
                xmlNode.AppendChild(xmlChildNode)
            End Using
        End If
        ' Footer pictures use the same BMP and Base64 scheme as the header pictures, under their
        ' own element names.
        If Not IsNothing(_leftFooterImage) Then
            Using MS As New MemoryStream
                _leftFooterImage.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "LeftFooterImage", "")
                xmlChildNode.InnerText = Convert.ToBase64String(MS.GetBuffer)
                xmlNode.AppendChild(xmlChildNode)
            End Using
        End If
        If Not IsNothing(_centerFooterImage) Then
            Using MS As New MemoryStream
                _centerFooterImage.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CenterFooterImage", "")
                xmlChildNode.InnerText = Convert.ToBase64String(MS.GetBuffer)
                xmlNode.AppendChild(xmlChildNode)
            End Using
        End If
        If Not IsNothing(_rightFooterImage) Then
            Using MS As New MemoryStream
                _rightFooterImage.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "RightFooterImage", "")
                xmlChildNode.InnerText = Convert.ToBase64String(MS.GetBuffer)
                xmlNode.AppendChild(xmlChildNode)
            End Using
        End If
        ' Header and Footer Font
        xmlChildElement = xmlDoc.CreateElement("LeftHeaderFont")
        ' All six header and footer fonts are always written, unlike the texts and pictures. Each
        ' of these font fields must therefore hold a font when saving, because reading Name from a
        ' Nothing font throws.
        xmlChildElement.SetAttribute("Name", _leftHeaderFont.Name)
        xmlChildElement.SetAttribute("Size", _leftHeaderFont.SizeInPoints)
        If _leftHeaderFont.Bold Then xmlChildElement.SetAttribute("Bold", "True")
        If _leftHeaderFont.Italic Then xmlChildElement.SetAttribute("Italic", "True")
        If _leftHeaderFont.Underline Then xmlChildElement.SetAttribute("Underline", "True")
        If _leftHeaderFont.Strikeout Then xmlChildElement.SetAttribute("Strikethrough", "True")
        xmlNode.AppendChild(xmlChildElement)
        'CenterHeaderFont
        xmlChildElement = xmlDoc.CreateElement("CenterHeaderFont")
        xmlChildElement.SetAttribute("Name", _centerHeaderFont.Name)
        xmlChildElement.SetAttribute("Size", _centerHeaderFont.SizeInPoints)
        If _centerHeaderFont.Bold Then xmlChildElement.SetAttribute("Bold", "True")
        If _centerHeaderFont.Italic Then xmlChildElement.SetAttribute("Italic", "True")
        If _centerHeaderFont.Underline Then xmlChildElement.SetAttribute("Underline", "True")
        If _centerHeaderFont.Strikeout Then xmlChildElement.SetAttribute("Strikethrough", "True")
        xmlNode.AppendChild(xmlChildElement)
        'RightHeaderFont
        xmlChildElement = xmlDoc.CreateElement("RightHeaderFont")
        xmlChildElement.SetAttribute("Name", _rightHeaderFont.Name)
        xmlChildElement.SetAttribute("Size", _rightHeaderFont.SizeInPoints)
        If _rightHeaderFont.Bold Then xmlChildElement.SetAttribute("Bold", "True")
        If _rightHeaderFont.Italic Then xmlChildElement.SetAttribute("Italic", "True")
        If _rightHeaderFont.Underline Then xmlChildElement.SetAttribute("Underline", "True")
        If _rightHeaderFont.Strikeout Then xmlChildElement.SetAttribute("Strikethrough", "True")
        xmlNode.AppendChild(xmlChildElement)
        'LeftFooterFont
        xmlChildElement = xmlDoc.CreateElement("LeftFooterFont")
        xmlChildElement.SetAttribute("Name", _leftFooterFont.Name)
        xmlChildElement.SetAttribute("Size", _leftFooterFont.SizeInPoints)
        If _leftFooterFont.Bold Then xmlChildElement.SetAttribute("Bold", "True")
        If _leftFooterFont.Italic Then xmlChildElement.SetAttribute("Italic", "True")
        If _leftFooterFont.Underline Then xmlChildElement.SetAttribute("Underline", "True")
        If _leftFooterFont.Strikeout Then xmlChildElement.SetAttribute("Strikethrough", "True")
        xmlNode.AppendChild(xmlChildElement)
        'CenterFooterFont
        xmlChildElement = xmlDoc.CreateElement("CenterFooterFont")
        xmlChildElement.SetAttribute("Name", _centerFooterFont.Name)
        xmlChildElement.SetAttribute("Size", _centerFooterFont.SizeInPoints)
        If _centerFooterFont.Bold Then xmlChildElement.SetAttribute("Bold", "True")
        If _centerFooterFont.Italic Then xmlChildElement.SetAttribute("Italic", "True")
        If _centerFooterFont.Underline Then xmlChildElement.SetAttribute("Underline", "True")
        If _centerFooterFont.Strikeout Then xmlChildElement.SetAttribute("Strikethrough", "True")
        xmlNode.AppendChild(xmlChildElement)
        'RightFooterFont
        xmlChildElement = xmlDoc.CreateElement("RightFooterFont")
        xmlChildElement.SetAttribute("Name", _rightFooterFont.Name)
        xmlChildElement.SetAttribute("Size", _rightFooterFont.SizeInPoints)
        If _rightFooterFont.Bold Then xmlChildElement.SetAttribute("Bold", "True")
        If _rightFooterFont.Italic Then xmlChildElement.SetAttribute("Italic", "True")
        If _rightFooterFont.Underline Then xmlChildElement.SetAttribute("Underline", "True")
        If _rightFooterFont.Strikeout Then xmlChildElement.SetAttribute("Strikethrough", "True")
        xmlNode.AppendChild(xmlChildElement)
        ' Start Saving Data
        Dim HasData As Boolean
        ' This first pass only decides whether a Columns element is needed. It stops at the first
        ' column, in display order, that differs from the defaults. A hidden column counts at
        ' once, without the other tests.
        HasData = False
        For I = 0 To _columnCount - 1
            If _columns(_columnOrder(I)).IsHidden = False Then
                If _columns(_columnOrder(I)).IsMerged = True Then
                    HasData = True
                    Exit For
                ElseIf _columns(_columnOrder(I)).Height <> _defaultColumnWidth Then
                    HasData = True
                    Exit For
                ElseIf _columns(_columnOrder(I)).Alignment <> TextAlignment.CenterCenter Then
                    HasData = True
                    Exit For
                ElseIf _columns(_columnOrder(I)).Index <> -1 Then
                    HasData = True
                    Exit For
                ElseIf _columns(_columnOrder(I)).DateStyle <> DateStyle.flexDate Then
                    HasData = True
                    Exit For
                ElseIf _columns(_columnOrder(I)).SortType <> SortType.ByString Then
                    HasData = True
                    Exit For
                ElseIf _columns(_columnOrder(I)).IsLocked Then
                    HasData = True
                    Exit For
                End If
            Else
                HasData = True
                Exit For
            End If
        Next
        ' Columns is created only when the scan found a qualifying column. Otherwise the section
        ' is left out entirely, and a reader gives every column the defaults.
        If HasData Then
            xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Columns", "")
            xmlRootNode.AppendChild(xmlNode)
            ' Writing starts from the first qualifying position found by the scan. The same tests
            ' are repeated for each later column, with Hidden checked first, and a column that
            ' passes none of them is skipped.
            For I = I To _columnCount - 1
                If _columns(_columnOrder(I)).IsHidden Then
                    HasData = True
                ElseIf _columns(_columnOrder(I)).IsMerged Then
                    HasData = True
                ElseIf _columns(_columnOrder(I)).Height <> _defaultColumnWidth Then
                    HasData = True
                ElseIf _columns(_columnOrder(I)).Alignment <> TextAlignment.CenterCenter Then
                    HasData = True
                ElseIf _columns(_columnOrder(I)).Index <> -1 Then
                    HasData = True
                ElseIf _columns(_columnOrder(I)).DateStyle <> DateStyle.flexDate Then
                    HasData = True
                ElseIf _columns(_columnOrder(I)).SortType <> SortType.ByString Then
                    HasData = True
                ElseIf _columns(_columnOrder(I)).IsLocked Then
                    HasData = True
                Else
                    HasData = False
                End If
                ' Once a column qualifies, all of its core elements are written, including
                ' defaults. Only Name and ButtonLocked are optional.
                If HasData Then
                    ' Each Column element is appended to the section before its children are
                    ' added. That order does not change the output, because the DOM is serialised
                    ' only at the end.
                    xmlChildElement = xmlDoc.CreateElement("Column")
                    ' Col is the display position I, not the storage index. Every access goes
                    ' through _columnOrder, so a reader restores settings by display position.
                    xmlChildElement.SetAttribute("Col", I)
                    xmlNode.AppendChild(xmlChildElement)
                    ' The width text comes from the column's Height member, the same member the
                    ' qualification test used.
                    xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Width", "")
                    xmlChildNode.InnerText = _columns(_columnOrder(I)).Height
                    xmlChildElement.AppendChild(xmlChildNode)
                    xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Hidden", "")
                    xmlChildNode.InnerText = IIf(_columns(_columnOrder(I)).IsHidden, "True", "False")
                    xmlChildElement.AppendChild(xmlChildNode)
                    ' The Locked element takes its value from IsMerged, and the later ButtonLocked
                    ' element comes from IsLocked. The element names are what a reader maps back.
                    xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Locked", "")
                    xmlChildNode.InnerText = IIf(_columns(_columnOrder(I)).IsMerged, "True", "False")
                    xmlChildElement.AppendChild(xmlChildNode)
                    ' FixedAlignment stores one of the nine position names. The default
                    ' CenterCenter is still written once the column qualifies for another reason.
                    xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FixedAlignment", "")
                    Select Case _columns(_columnOrder(I)).Alignment
                        Case TextAlignment.LeftTop
                            xmlChildNode.InnerText = "LeftTop"
                        Case TextAlignment.LeftCenter
                            xmlChildNode.InnerText = "LeftCenter"
                        Case TextAlignment.LeftBottom
                            xmlChildNode.InnerText = "LeftBottom"
                        Case TextAlignment.CenterTop
                            xmlChildNode.InnerText = "CenterTop"
                        Case TextAlignment.CenterCenter
                            xmlChildNode.InnerText = "CenterCenter"
                        Case TextAlignment.CenterBottom
                            xmlChildNode.InnerText = "CenterBottom"
                        Case TextAlignment.RightTop
                            xmlChildNode.InnerText = "RightTop"
                        Case TextAlignment.RightCenter
                            xmlChildNode.InnerText = "RightCenter"
                        Case TextAlignment.RightBottom
                            xmlChildNode.InnerText = "RightBottom"
                    End Select
                    xmlChildElement.AppendChild(xmlChildNode)
                    xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ComboID", "")
                    ' A ComboID of -1 means the column has no drop-down. Any other value matches
                    ' the ID of an entry in ComboBoxes.
                    xmlChildNode.InnerText = _columns(_columnOrder(I)).Index.ToString
                    xmlChildElement.AppendChild(xmlChildNode)
                    ' DateStyle is saved by one of the three flex names, and SortType below by one
                    ' of five names.
                    xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "DateStyle", "")
                    Select Case _columns(_columnOrder(I)).DateStyle
                        Case DateStyle.flexDate
                            xmlChildNode.InnerText = "flexDate"
                        Case DateStyle.flexTime
                            xmlChildNode.InnerText = "flexTime"
                        Case DateStyle.flexDateTime
                            xmlChildNode.InnerText = "flexDateTime"
                    End Select
                    xmlChildElement.AppendChild(xmlChildNode)
                    xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "SortType", "")
                    Select Case _columns(_columnOrder(I)).SortType
                        Case SortType.ByString
                            xmlChildNode.InnerText = "ByString"
                        Case SortType.ByStringNoCase
                            xmlChildNode.InnerText = "ByStringNoCase"
                        Case SortType.ByBoolean
                            xmlChildNode.InnerText = "ByBoolean"
                        Case SortType.ByDate
                            xmlChildNode.InnerText = "ByDate"
                        Case SortType.ByNumeric
                            xmlChildNode.InnerText = "ByNumeric"
                    End Select
                    xmlChildElement.AppendChild(xmlChildNode)
                    ' Len returns the length, which VB treats as True when non-zero. Name is
                    ' written only when the tip text is non-empty, and a Nothing string has length
                    ' 0.
                    If Len(_columns(_columnOrder(I)).Tip) Then
                        ' The column's Tip member is written under the element name Name.
                        xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Name", "")
                        xmlChildNode.InnerText = _columns(_columnOrder(I)).Tip
                        xmlChildElement.AppendChild(xmlChildNode)
                    End If
                    If _columns(_columnOrder(I)).IsLocked Then
                        ' ButtonLocked appears only when IsLocked is set, so a missing element
                        ' means off.
                        xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ButtonLocked", "")
                        xmlChildNode.InnerText = "True"
                        xmlChildElement.AppendChild(xmlChildNode)
                    End If
                End If
            Next
        End If

        ' ComboBoxes is always written, even when empty. Each list's ID is what a column's ComboID
        ' refers to.
        xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "ComboBoxes", "")
        xmlRootNode.AppendChild(xmlNode)
        ' t is one of the drop-down lists kept in _editorControls. Each list becomes one ComboBox
        ' element.
        Dim t As DropDownComboBox
        ' The lists are written in the collection's own order. A column's ComboID matches a list
        ' by its ID attribute, not by its position under ComboBoxes.
        For Each t In _editorControls
            xmlChildElement = xmlDoc.CreateElement("ComboBox")
            ' ID comes from the list's Index, and a column's ComboID comes from the column's own
            ' Index member. The two values must agree for a reader to reconnect a column to its
            ' list.
            xmlChildElement.SetAttribute("ID", t.Index.ToString)
            xmlChildElement.SetAttribute("AutoComplete", IIf(t.AutoComplete, "True", "False"))
            ' Any style other than DropDown is written as DropDownList.
            xmlChildElement.SetAttribute("DropDownStyle", IIf(t.DropDownStyle = DropDownStyle.DropDown, "DropDown", "DropDownList"))
            ' DropDownWidth and MaxDropDownItems are numeric attributes, converted implicitly.
            ' AutoComplete and Sorted are written as True or False every time.
            xmlChildElement.SetAttribute("DropDownWidth", t.DropDownWidth)
            xmlChildElement.SetAttribute("MaxDropDownItems", t.MaxDropDownItems)
            xmlChildElement.SetAttribute("Sorted", IIf(t.Sorted, "True", "False"))
            xmlNode.AppendChild(xmlChildElement)
            ' Items are written in list order, and a reader rebuilds the list in that same order.
            For I = 0 To t.ListCount - 1
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Item", "")
                ' t(I) is the list's default indexed member. Its value is turned into element
                ' text, so non-string items are saved as their text form.
                xmlChildNode.InnerText = t(I)
                xmlChildElement.AppendChild(xmlChildNode)
            Next
        Next

        ' HasData is reset because the Columns section may have left it True, and the rows scan
        ' relies on it starting False.
        HasData = False
        ' Rows are visited by display position and reached through _rowOrder, so a Row element's
        ' text is a display index, not a storage index.
        For I = 0 To _rowCount - 1
            ' For bound or virtual grids, each data row's error text is requested from the handler
            ' and stored in the row's Caption before the default test. A handler can therefore
            ' turn a plain row into one that is saved.
            If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
                ' Rows above _firstRow are header rows and never raise RowErrorTextNeeded. Their
                ' Caption is saved exactly as stored.
                If I >= _firstRow Then
                    ' The event gets the display index and the row's current Caption. Whatever
                    ' E.ErrorText holds after the handler returns replaces the Caption, even when
                    ' no handler is attached.
                    Dim E As New RowErrorTextNeededEventArgs(I, _rows(_rowOrder(I)).Caption)
                    RaiseEvent RowErrorTextNeeded(Me, E)
                    _rows(_rowOrder(I)).Caption = E.ErrorText
                End If
            End If
            ' Row height is kept in the row's Width member and compared with the grid's current
            ' default row height.
            If _rows(_rowOrder(I)).Width <> _defaultRowHeight Then
                HasData = True
                Exit For
            ElseIf _rows(_rowOrder(I)).IsHidden Then
                HasData = True
                Exit For
            ElseIf _rows(_rowOrder(I)).IsMerged Then
                HasData = True
                Exit For
            ElseIf Len(_rows(_rowOrder(I)).Caption) > 0 Then
                HasData = True
                Exit For
            ElseIf Len(_rows(_rowOrder(I)).Description) > 0 Then
                HasData = True
                Exit For
            End If
        Next
        If HasData Then
            ' The Rows section is created only when some row qualified. A reader gives every
            ' missing row the default height, visible, unlocked, with no error text or tag.
            xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Rows", "")
            xmlRootNode.AppendChild(xmlNode)
            ' Writing resumes at the row where the scan stopped. That row has already raised
            ' RowErrorTextNeeded once in the scan and raises it again here. Handlers must return
            ' the same text for the same input, or the saved text can differ from what the scan
            ' saw.
            For I = I To _rowCount - 1
                ' This is the same bound or virtual check as in the scan. Rows after the first hit
                ' raise RowErrorTextNeeded for the first time here.
                If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
                    If I >= _firstRow Then
                        Dim E As New RowErrorTextNeededEventArgs(I, _rows(_rowOrder(I)).Caption)
                        RaiseEvent RowErrorTextNeeded(Me, E)
                        _rows(_rowOrder(I)).Caption = E.ErrorText
                    End If
                End If
                ' These are the same five tests as the scan. HasData is set for each row, so it
                ' decides whether that row gets an element.
                If _rows(_rowOrder(I)).Width <> _defaultRowHeight Then
                    HasData = True
                ElseIf _rows(_rowOrder(I)).IsHidden Then
                    HasData = True
                ElseIf _rows(_rowOrder(I)).IsMerged Then
                    HasData = True
                ElseIf Len(_rows(_rowOrder(I)).Caption) > 0 Then
                    HasData = True
                ElseIf Len(_rows(_rowOrder(I)).Description) > 0 Then
                    HasData = True
                Else
                    HasData = False
                End If
                If HasData Then
                    ' CreateNode with an element type returns an XmlElement at runtime, so the
                    ' cast succeeds. The cast is needed because SetAttribute is defined only on
                    ' XmlElement.
                    xmlChildAttrib = CType(xmlDoc.CreateNode(XmlNodeType.Element, "Row", ""), XmlElement)
                    ' The row's display index is the element text. Each attribute appears only
                    ' when its value differs from the default, and a reader takes a missing
                    ' attribute as the default.
                    xmlChildAttrib.InnerText = I
                    ' Width on the row object is written as Height, IsMerged as Locked, Caption as
                    ' ErrorText, and Description as Tag. The attribute names are what a reader
                    ' sees.
                    If _rows(_rowOrder(I)).Width <> _defaultRowHeight Then xmlChildAttrib.SetAttribute("Height", _rows(_rowOrder(I)).Width)
                    If _rows(_rowOrder(I)).IsHidden Then xmlChildAttrib.SetAttribute("Hidden", "True")
                    If _rows(_rowOrder(I)).IsMerged Then xmlChildAttrib.SetAttribute("Locked", "True")
                    If Len(_rows(_rowOrder(I)).Caption) > 0 Then xmlChildAttrib.SetAttribute("ErrorText", _rows(_rowOrder(I)).Caption)
                    If Len(_rows(_rowOrder(I)).Description) > 0 Then xmlChildAttrib.SetAttribute("Tag", _rows(_rowOrder(I)).Description)
                    xmlNode.AppendChild(xmlChildAttrib)
                End If
            Next
        End If
        ' Cells whose FormatIndex equals defaultFormatIndex omit the Format attribute,
        ' so a reader must apply DEF to any cell without one.
        Dim defaultFormatIndex As Integer = GetDefaultFormatIndex()
        ' lastIndex is the upper bound of the format array. For an empty array UBound gives -1,
        ' which is saved as TTL, and the loop then writes no Format.
        Dim lastIndex As Integer = UBound(_cellFormats)
        ' Formats is always written, even when no format qualifies, because its TTL and DEF
        ' attributes are needed to interpret the Cells section.
        xmlChildAttrib = xmlDoc.CreateElement("Formats")
        ' TTL is the upper bound of the array, not a count. An array of 4 formats gives TTL = 3,
        ' and a reader sizes its table to TTL + 1.
        xmlChildAttrib.SetAttribute("TTL", lastIndex)
        ' DEF is the index from GetDefaultFormatIndex. Cells using that index have no Format
        ' attribute and take DEF when loaded.
        xmlChildAttrib.SetAttribute("DEF", defaultFormatIndex)
        xmlRootNode.AppendChild(xmlChildAttrib)
        ' Every array slot is visited, but only slots with a use count above 0 are written. An
        ' unused slot leaves a gap in the ID sequence.
        For I = 0 To lastIndex
            ' BorderWeight is written as RefCount and acts as a use count. A format with a count
            ' of 0 or less is skipped, which leaves gaps in the IDs. ID keeps the array index so
            ' that cell Format attributes still point at the right entry.
            If _cellFormats(I).BorderWeight > 0 Then
                ' The Format element is appended first, and its child elements follow in a fixed
                ' order: Alignment, PictureAlignment, BackColor, ForeColor, Font, EditMask,
                ' CellType, FormatString, DecimalLength, MaxLength, WrapText, Locked, RefCount.
                Dim xmlFormat As XmlElement = xmlDoc.CreateElement("Format")
                xmlFormat.SetAttribute("ID", I)
                xmlChildAttrib.AppendChild(xmlFormat)

                ' Text alignment is saved by one of the nine position names.
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Alignment", "")
                Select Case _cellFormats(I).TextAlign
                    Case TextAlignment.LeftTop
                        xmlChildNode.InnerText = "LeftTop"
                    Case TextAlignment.LeftCenter
                        xmlChildNode.InnerText = "LeftCenter"
                    Case TextAlignment.LeftBottom
                        xmlChildNode.InnerText = "LeftBottom"
                    Case TextAlignment.CenterTop
                        xmlChildNode.InnerText = "CenterTop"
                    Case TextAlignment.CenterCenter
                        xmlChildNode.InnerText = "CenterCenter"
                    Case TextAlignment.CenterBottom
                        xmlChildNode.InnerText = "CenterBottom"
                    Case TextAlignment.RightTop
                        xmlChildNode.InnerText = "RightTop"
                    Case TextAlignment.RightCenter
                        xmlChildNode.InnerText = "RightCenter"
                    Case TextAlignment.RightBottom
                        xmlChildNode.InnerText = "RightBottom"
                End Select
                xmlFormat.AppendChild(xmlChildNode)

                ' Picture alignment has the nine position names plus Stretch.
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "PictureAlignment", "")
                Select Case _cellFormats(I).PictureAlign
                    Case PictureAlignment.LeftTop
                        xmlChildNode.InnerText = "LeftTop"
                    Case PictureAlignment.LeftCenter
                        xmlChildNode.InnerText = "LeftCenter"
                    Case PictureAlignment.LeftBottom
                        xmlChildNode.InnerText = "LeftBottom"
                    Case PictureAlignment.CenterTop
                        xmlChildNode.InnerText = "CenterTop"
                    Case PictureAlignment.CenterCenter
                        xmlChildNode.InnerText = "CenterCenter"
                    Case PictureAlignment.CenterBottom
                        xmlChildNode.InnerText = "CenterBottom"
                    Case PictureAlignment.RightTop
                        xmlChildNode.InnerText = "RightTop"
                    Case PictureAlignment.RightCenter
                        xmlChildNode.InnerText = "RightCenter"
                    Case PictureAlignment.RightBottom
                        xmlChildNode.InnerText = "RightBottom"
                    Case PictureAlignment.Stretch
                        xmlChildNode.InnerText = "Stretch"
                End Select
                xmlFormat.AppendChild(xmlChildNode)

                ' Each saved format always writes both colours, defaults included, in the same hex
                ' OLE form as the grid-level colours.
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "BackColor", "")
                xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_cellFormats(I).BackColor))
                xmlFormat.AppendChild(xmlChildNode)

                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "ForeColor", "")
                xmlChildNode.InnerText = "#" & Hex(System.Drawing.ColorTranslator.ToOle(_cellFormats(I).ForeColor))
                xmlFormat.AppendChild(xmlChildNode)


                ' Each format has its own full Font element. Name and Size are always present, and
                ' style attributes appear only when set.
                xmlChildElement = xmlDoc.CreateElement("Font")
                xmlChildElement.SetAttribute("Name", _cellFormats(I).CellFont.Name)
                xmlChildElement.SetAttribute("Size", _cellFormats(I).CellFont.SizeInPoints)
                If _cellFormats(I).CellFont.Bold Then xmlChildElement.SetAttribute("Bold", "True")
                If _cellFormats(I).CellFont.Italic Then xmlChildElement.SetAttribute("Italic", "True")
                If _cellFormats(I).CellFont.Underline Then xmlChildElement.SetAttribute("Underline", "True")
                If _cellFormats(I).CellFont.Strikeout Then xmlChildElement.SetAttribute("Strikethrough", "True")
                xmlFormat.AppendChild(xmlChildElement)

                ' EditMask is saved by one of twelve names, from Any to ChqNo.
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "EditMask", "")
                Select Case _cellFormats(I).EditMask
                    Case EditMask.Any
                        xmlChildNode.InnerText = "Any"
                    Case EditMask.Numeric
                        xmlChildNode.InnerText = "Numeric"
                    Case EditMask.PositiveNumeric
                        xmlChildNode.InnerText = "PositiveNumeric"
                    Case EditMask.Integers
                        xmlChildNode.InnerText = "Integers"
                    Case EditMask.PositiveIntegers
                        xmlChildNode.InnerText = "PositiveIntegers"
                    Case EditMask.Letter
                        xmlChildNode.InnerText = "Letter"
                    Case EditMask.LetterNumeric
                        xmlChildNode.InnerText = "LetterNumeric"
                    Case EditMask.Upper
                        xmlChildNode.InnerText = "Upper"
                    Case EditMask.UpperNumeric
                        xmlChildNode.InnerText = "UpperNumeric"
                    Case EditMask.Lower
                        xmlChildNode.InnerText = "Lower"
                    Case EditMask.LowerNumeric
                        xmlChildNode.InnerText = "LowerNumeric"
                    Case EditMask.ChqNo
                        xmlChildNode.InnerText = "ChqNo"
                End Select
                xmlFormat.AppendChild(xmlChildNode)

                ' The format's Kind member is written as CellType, using one of six names.
                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "CellType", "")
                Select Case _cellFormats(I).Kind
                    Case CellType.TextBox
                        xmlChildNode.InnerText = "TextBox"
                    Case CellType.Button
                        xmlChildNode.InnerText = "Button"
                    Case CellType.Calendar
                        xmlChildNode.InnerText = "Calendar"
                    Case CellType.CheckBox
                        xmlChildNode.InnerText = "CheckBox"
                    Case CellType.ComboBox
                        xmlChildNode.InnerText = "ComboBox"
                    Case CellType.HyperLink
                        xmlChildNode.InnerText = "HyperLink"
                End Select
                xmlFormat.AppendChild(xmlChildNode)

                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "FormatString", "")
                ' FormatString is always present and is left empty when the format has no text, so
                ' a reader can rely on the element existing.
                If Len(_cellFormats(I).Format) > 0 Then
                    xmlChildNode.InnerText = _cellFormats(I).Format
                End If
                xmlFormat.AppendChild(xmlChildNode)

                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "DecimalLength", "")
                ' Digits is written under DecimalLength and DecimalPlaces under MaxLength. A
                ' reader maps back by element name.
                xmlChildNode.InnerText = CInt(_cellFormats(I).Digits)
                ' CInt makes Digits an Integer before it is written, so the text is a whole
                ' number.
                xmlFormat.AppendChild(xmlChildNode)

                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "MaxLength", "")
                xmlChildNode.InnerText = _cellFormats(I).DecimalPlaces
                xmlFormat.AppendChild(xmlChildNode)

                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "WrapText", "")
                ' WrapText and Locked are always written as True or False here. Locked comes from
                ' the format's IsReadOnly member.
                xmlChildNode.InnerText = IIf(_cellFormats(I).WordWrap, "True", "False")
                xmlFormat.AppendChild(xmlChildNode)

                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Locked", "")
                xmlChildNode.InnerText = IIf(_cellFormats(I).IsReadOnly, "True", "False")
                xmlFormat.AppendChild(xmlChildNode)

                xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "RefCount", "")
                ' This is the same value that decided whether the format was saved, so every saved
                ' RefCount is above 0.
                xmlChildNode.InnerText = _cellFormats(I).BorderWeight
                xmlFormat.AppendChild(xmlChildNode)
            End If
        Next
        ' Cells
        Dim N As String
        ' V holds the cell value from GetCellValue or CellValueNeeded in the bound and virtual
        ' paths. It may be Nothing.
        Dim V As Object
        ' HasData is reset before the merge scan, because the Rows section may have left it True.
        HasData = False

        ' Merge slots work the same way. Only slots flagged IsAnchored are saved, each under its
        ' own index as ID, which a cell's Merge attribute refers to. TTL is the upper bound of the
        ' slot array.
        lastIndex = UBound(_mergedRanges)
        For I = 0 To lastIndex
            If _mergedRanges(I).IsAnchored Then
                HasData = True
                Exit For
            End If
        Next

        If HasData Then
            ' MergeCells is written only when at least one slot is anchored. Its TTL is the upper
            ' bound of the slot array, not the number of saved spans.
            xmlChildElement = xmlDoc.CreateElement("MergeCells")
            xmlChildElement.SetAttribute("TTL", lastIndex)
            xmlRootNode.AppendChild(xmlChildElement)

            ' This loop resumes from the first anchored slot found above. Slots before it are all
            ' unused.
            For I = I To lastIndex
                If _mergedRanges(I).IsAnchored Then
                    ' Each Span stores the range's start and end row and column as kept in the
                    ' slot, under the slot index as ID. A cell's Merge attribute names that ID.
                    Dim xmlMerge As XmlElement = xmlDoc.CreateElement("Span")
                    xmlMerge.SetAttribute("ID", I)
                    xmlMerge.SetAttribute("FirstRow", _mergedRanges(I).range.StartRow)
                    xmlMerge.SetAttribute("FirstCol", _mergedRanges(I).range.StartColumn)
                    xmlMerge.SetAttribute("LastRow", _mergedRanges(I).range.EndRow)
                    xmlMerge.SetAttribute("LastCol", _mergedRanges(I).range.EndColumn)
                    xmlChildElement.AppendChild(xmlMerge)
                End If
            Next
        End If

        HasData = False
        ' The upper bound of CellStyles becomes the Borders TTL. A reader sizes its border table
        ' from it, including slot 0, which is never written.
        lastIndex = UBound(CellStyles)
        ' The border table is scanned from index 1, so slot 0 is never saved. Weight is tested as
        ' a Boolean, and any non-zero value marks the slot as in use.
        For I = 1 To lastIndex
            If CellStyles(I).Weight Then
                HasData = True
                Exit For
            End If
        Next

        If HasData Then
            ' Borders is written only when some slot from index 1 upward has a non-zero Weight.
            xmlChildElement = xmlDoc.CreateElement("Borders")
            xmlChildElement.SetAttribute("TTL", lastIndex)
            xmlRootNode.AppendChild(xmlChildElement)
            ' This loop resumes from the first used slot found above. ID keeps the array index
            ' because cell Border attributes refer to it.
            For I = I To lastIndex
                If CellStyles(I).Weight Then
                    ' Each Border is identified by its slot index, and only the sides that are set
                    ' get attributes.
                    Dim xmlBorder As XmlElement = xmlDoc.CreateElement("Border")
                    xmlBorder.SetAttribute("ID", I)
                    ' Saving only the necessary attributes
                    If CellStyles(I).TopStyle <> LineStyle.None Then
                        ' The stored sides are written under these attribute names: TopStyle as
                        ' Left, BottomStyle as Top, LeftStyle as Right, RightStyle as Bottom,
                        ' InnerHorizontalStyle as DiagonalUp and InnerVerticalStyle as
                        ' DiagonalDown. Each colour uses the matching name plus Color. A reader
                        ' maps back by these names only.
                        Select Case CellStyles(I).TopStyle
                            Case LineStyle.Thin
                                xmlBorder.SetAttribute("Left", "Thin")
                            Case LineStyle.Thick
                                xmlBorder.SetAttribute("Left", "Thick")
                            Case LineStyle.Dot
                                xmlBorder.SetAttribute("Left", "Dot")
                        End Select
                    End If
                    ' A side's colour is written only when it differs from _defaultCornerColor,
                    ' and a style of None is left out. A missing attribute therefore means that
                    ' default colour or no line. Only Thin, Thick and Dot have style names.
                    If CellStyles(I).TopColor <> _defaultCornerColor Then
                        xmlBorder.SetAttribute("LeftColor", "#" & Hex(System.Drawing.ColorTranslator.ToOle(CellStyles(I).TopColor)))
                    End If
                    If CellStyles(I).BottomStyle <> LineStyle.None Then
                        Select Case CellStyles(I).BottomStyle
                            Case LineStyle.Thin
                                xmlBorder.SetAttribute("Top", "Thin")
                            Case LineStyle.Thick
                                xmlBorder.SetAttribute("Top", "Thick")
                            Case LineStyle.Dot
                                xmlBorder.SetAttribute("Top", "Dot")
                        End Select
                    End If
                    If CellStyles(I).BottomColor <> _defaultCornerColor Then
                        xmlBorder.SetAttribute("TopColor", "#" & Hex(System.Drawing.ColorTranslator.ToOle(CellStyles(I).BottomColor)))
                    End If
                    If CellStyles(I).LeftStyle <> LineStyle.None Then
                        Select Case CellStyles(I).LeftStyle
                            Case LineStyle.Thin
                                xmlBorder.SetAttribute("Right", "Thin")
                            Case LineStyle.Thick
                                xmlBorder.SetAttribute("Right", "Thick")
                            Case LineStyle.Dot
                                xmlBorder.SetAttribute("Right", "Dot")
                        End Select
                    End If
                    If CellStyles(I).LeftColor <> _defaultCornerColor Then
                        xmlBorder.SetAttribute("RightColor", "#" & Hex(System.Drawing.ColorTranslator.ToOle(CellStyles(I).LeftColor)))
                    End If
                    If CellStyles(I).RightStyle <> LineStyle.None Then
                        Select Case CellStyles(I).RightStyle
                            Case LineStyle.Thin
                                xmlBorder.SetAttribute("Bottom", "Thin")
                            Case LineStyle.Thick
                                xmlBorder.SetAttribute("Bottom", "Thick")
                            Case LineStyle.Dot
                                xmlBorder.SetAttribute("Bottom", "Dot")
                        End Select
                    End If
                    If CellStyles(I).RightColor <> _defaultCornerColor Then
                        xmlBorder.SetAttribute("BottomColor", "#" & Hex(System.Drawing.ColorTranslator.ToOle(CellStyles(I).RightColor)))
                    End If
                    If CellStyles(I).InnerHorizontalStyle <> LineStyle.None Then
                        Select Case CellStyles(I).InnerHorizontalStyle
                            Case LineStyle.Thin
                                xmlBorder.SetAttribute("DiagonalUp", "Thin")
                            Case LineStyle.Thick
                                xmlBorder.SetAttribute("DiagonalUp", "Thick")
                            Case LineStyle.Dot
                                xmlBorder.SetAttribute("DiagonalUp", "Dot")
                        End Select
                    End If
                    If CellStyles(I).HorizontalColor <> _defaultCornerColor Then
                        xmlBorder.SetAttribute("DiagonalUpColor", "#" & Hex(System.Drawing.ColorTranslator.ToOle(CellStyles(I).HorizontalColor)))
                    End If
                    If CellStyles(I).InnerVerticalStyle <> LineStyle.None Then
                        Select Case CellStyles(I).InnerVerticalStyle
                            Case LineStyle.Thin
                                xmlBorder.SetAttribute("DiagonalDown", "Thin")
                            Case LineStyle.Thick
                                xmlBorder.SetAttribute("DiagonalDown", "Thick")
                            Case LineStyle.Dot
                                xmlBorder.SetAttribute("DiagonalDown", "Dot")
                        End Select
                    End If
                    If CellStyles(I).VerticalColor <> _defaultCornerColor Then
                        xmlBorder.SetAttribute("DiagonalDownColor", "#" & Hex(System.Drawing.ColorTranslator.ToOle(CellStyles(I).VerticalColor)))
                    End If
                    ' RefCount is the same Weight that selected the slot, so every saved border
                    ' has a non-zero count.
                    xmlBorder.SetAttribute("RefCount", CellStyles(I).Weight)
                    xmlChildElement.AppendChild(xmlBorder)
                End If
            Next
        End If

        ' In bound or virtual mode, cell text is collected column by column, and each column takes
        ' one of three paths. The first path covers header columns and, when not in virtual mode,
        ' columns whose IsSelected flag is off; these save the caption held in the cell itself.
        ' The second path covers IsSelected columns, which ask GetCellValue for the value. The
        ' third path covers the remaining virtual-mode columns, which raise CellValueNeeded. Every
        ' path writes the same Cell element, so a reader does not need to know which path produced
        ' a cell.
        If _currencyManager IsNot Nothing OrElse IsVirtualMode Then
            ' In bound or virtual mode the Cells section is always created, even when no Cell
            ' element ends up inside it.
            xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Cells", "")
            xmlRootNode.AppendChild(xmlNode)
            ' Here the outer loop runs over columns and the inner loop over rows. Cells come out
            ' column by column, while the unbound branch writes them row by row. A reader must
            ' place each cell by its Row and Col attributes, not by its order in the file.
            For I = 0 To _columnCount - 1
                ' AndAlso binds tighter than OrElse. The test therefore reads "I < _firstColumn
                ' OrElse (not IsSelected AndAlso not virtual)", so a header column always takes
                ' this path, even in virtual mode.
                If I < _firstColumn OrElse _columns(_columnOrder(I)).IsSelected = False AndAlso IsVirtualMode = False Then
                    ' Every display row is visited for this column, header rows included.
                    For I2 = 0 To _rowCount - 1
                        ' Error and comment text is requested only for data cells, meaning row at
                        ' or past _firstRow and column at or past _firstColumn. Tooltip text is
                        ' requested for every cell, headers included. The returned text is stored
                        ' back into the cell before the test below, so the save also updates the
                        ' grid's in-memory texts.
                        If I2 >= _firstRow AndAlso I >= _firstColumn Then
                            ' The event gets the display row I2 and display column I, plus the
                            ' stored text. Whatever the handler leaves in the args replaces the
                            ' stored ErrorText. CommentText is handled the same way just below.
                            Dim E1 As New CellErrorTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText)
                            RaiseEvent CellErrorTextNeeded(Me, E1)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText = E1.ErrorText
                            Dim E3 As New CellCommentTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText)
                            RaiseEvent CellCommentTextNeeded(Me, E3)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText = E3.CommentText
                        End If
                        ' The tooltip event is raised for every cell on this path, header cells
                        ' included. The result replaces the stored ToolTipText before the test.
                        Dim E2 As New CellToolTipTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText)
                        RaiseEvent CellToolTipTextNeeded(Me, E2)
                        _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText = E2.ToolTipText
                        ' A cell is written only if it carries something beyond defaults: any
                        ' text, a format other than defaultFormatIndex, an image (ImageIndex other
                        ' than -1), a merge (MergeIndex other than -1), or a non-zero BorderIndex. A cell
                        ' with nothing set produces no element, so a reader must treat any missing
                        ' Row/Col pair as an empty default cell.
                        If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Caption) > 0 _
                            OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText) > 0 _
                            OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText) > 0 _
                            OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText) > 0 _
                            OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description) > 0 _
                            OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex <> defaultFormatIndex _
                            OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex <> -1 _
                            OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex <> -1 _
                            OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex Then
                            ' The element text is the stored Caption, so on this path the grid's
                            ' own text is saved, not a value from the data source.
                            xmlChildAttrib = xmlDoc.CreateElement("Cell")
                            xmlChildAttrib.InnerText = _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Caption
                            xmlChildAttrib.SetAttribute("Row", I2)
                            xmlChildAttrib.SetAttribute("Col", I)
                            ' The member-to-attribute mapping is the file's contract and must
                            ' match the loader: FormatIndex goes to Format, ImageIndex to Image, MergeIndex to
                            ' Merge, BorderIndex to Border, ErrorText to ErrorText, ToolTipText to
                            ' ToolTipText, CommentText to CommentText, and Description to Tag.
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex <> defaultFormatIndex Then xmlChildAttrib.SetAttribute("Format", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex)
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex <> -1 Then xmlChildAttrib.SetAttribute("Image", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex)
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex <> -1 Then xmlChildAttrib.SetAttribute("Merge", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex)
                            ' BorderIndex is used as a Boolean, so any non-zero index adds a
                            ' Border attribute that points at a Borders ID.
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex Then xmlChildAttrib.SetAttribute("Border", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText) > 0 Then xmlChildAttrib.SetAttribute("ErrorText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText) > 0 Then xmlChildAttrib.SetAttribute("ToolTipText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText) > 0 Then xmlChildAttrib.SetAttribute("CommentText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description) > 0 Then xmlChildAttrib.SetAttribute("Tag", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description)
                            xmlNode.AppendChild(xmlChildAttrib)
                        End If
                    Next
                ElseIf _columns(_columnOrder(I)).IsSelected Then
                    ' These columns take their value from GetCellValue for data rows, while header
                    ' rows keep their stored caption.
                    For I2 = 0 To _rowCount - 1
                        ' HasData and N are reset for each cell because both decide what is
                        ' written below. A value left from the previous cell would otherwise be
                        ' saved as this cell's text.
                        HasData = False
                        N = String.Empty
                        ' Header rows in value-sourced columns do not ask the data source for a
                        ' value. They save the stored caption and the tooltip only, and no error
                        ' or comment text is requested for them.
                        If I2 < _firstRow Then
                            ' Header rows in these columns raise only the tooltip event, and the
                            ' result is stored back before the test.
                            Dim E2 As New CellToolTipTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText)
                            RaiseEvent CellToolTipTextNeeded(Me, E2)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText = E2.ToolTipText
                            ' For header rows this test does not check ErrorText, CommentText or
                            ' Description. A header cell whose only content is one of these is not
                            ' written. When the cell is written for another reason, the attributes
                            ' below still add them.
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Caption) > 0 _
                                OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText) > 0 _
                                OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex <> defaultFormatIndex _
                                OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex <> -1 _
                                OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex <> -1 _
                                OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex Then
                                HasData = True
                                N = _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Caption
                            End If
                        Else
                            ' V can be Nothing. In that case N stays empty, and the cell is still
                            ' written if any other property qualifies it.
                            V = GetCellValue(I2, I)
                            ' For each data cell the events follow a fixed order: the value first,
                            ' then error text, comment text and tooltip text. Each result is
                            ' stored back into the cell.
                            Dim E1 As New CellErrorTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText)
                            RaiseEvent CellErrorTextNeeded(Me, E1)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText = E1.ErrorText
                            Dim E3 As New CellCommentTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText)
                            RaiseEvent CellCommentTextNeeded(Me, E3)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText = E3.CommentText
                            Dim E2 As New CellToolTipTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText)
                            RaiseEvent CellToolTipTextNeeded(Me, E2)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText = E2.ToolTipText
                            ' The first two terms group before the OrElse chain. V.ToString is
                            ' therefore evaluated only when V is not Nothing, so a missing value
                            ' cannot raise here.
                            If Not V Is Nothing AndAlso V.ToString.Length > 0 _
                                OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText) > 0 _
                                    OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText) > 0 _
                                    OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText) > 0 _
                                    OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description) > 0 _
                                    OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex <> defaultFormatIndex _
                                    OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex <> -1 _
                                    OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex <> -1 _
                                    OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex Then
                                HasData = True
                                ' N is the value's ToString. For numbers and dates this follows
                                ' the current culture, so the saved text depends on the regional
                                ' settings at save time.
                                If Not V Is Nothing Then
                                    N = V.ToString
                                End If
                            End If
                        End If
                        If HasData Then
                            xmlChildAttrib = xmlDoc.CreateElement("Cell")
                            ' The text is N, the caption for a header row or the fetched value for
                            ' a data row. It is empty when neither qualified the cell.
                            xmlChildAttrib.InnerText = N
                            xmlChildAttrib.SetAttribute("Row", I2)
                            xmlChildAttrib.SetAttribute("Col", I)
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex <> defaultFormatIndex Then xmlChildAttrib.SetAttribute("Format", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex)
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex <> -1 Then xmlChildAttrib.SetAttribute("Image", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex)
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex <> -1 Then xmlChildAttrib.SetAttribute("Merge", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex)
                            ' The explicit comparison with 0 gives the same result as the Boolean
                            ' BorderIndex tests on the other paths.
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex <> 0 Then xmlChildAttrib.SetAttribute("Border", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText) > 0 Then xmlChildAttrib.SetAttribute("ErrorText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText) > 0 Then xmlChildAttrib.SetAttribute("ToolTipText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText) > 0 Then xmlChildAttrib.SetAttribute("CommentText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description) > 0 Then xmlChildAttrib.SetAttribute("Tag", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description)
                            xmlNode.AppendChild(xmlChildAttrib)
                        End If
                    Next
                Else
                    ' This branch is reached only in virtual mode, for data columns whose
                    ' IsSelected flag is off.
                    For I2 = 0 To _rowCount - 1
                        HasData = False
                        N = String.Empty
                        ' Header rows here behave as on the previous path: stored caption, tooltip
                        ' event only.
                        If I2 < _firstRow Then
                            Dim E2 As New CellToolTipTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText)
                            RaiseEvent CellToolTipTextNeeded(Me, E2)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText = E2.ToolTipText
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Caption) > 0 _
                                OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText) > 0 _
                                OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex <> defaultFormatIndex _
                                OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex <> -1 _
                                OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex <> -1 _
                                OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex Then
                                HasData = True
                                N = _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Caption
                            End If
                        Else
                            ' In virtual mode the grid holds no value of its own. The handler's
                            ' answer for each data cell becomes the saved text, and an unhandled
                            ' event yields Nothing, which saves as empty.
                            Dim E4 As New CellValueEventArgs(I2, I)
                            RaiseEvent CellValueNeeded(Me, E4)
                            V = E4.Value
                            Dim E1 As New CellErrorTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText)
                            RaiseEvent CellErrorTextNeeded(Me, E1)
                            ' As on the other paths, the error, comment and tooltip results are
                            ' written back into the grid's cell details, so saving changes these
                            ' stored texts.
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText = E1.ErrorText
                            Dim E3 As New CellCommentTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText)
                            RaiseEvent CellCommentTextNeeded(Me, E3)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText = E3.CommentText
                            Dim E2 As New CellToolTipTextNeededEventArgs(I2, I, _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText)
                            RaiseEvent CellToolTipTextNeeded(Me, E2)
                            _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText = E2.ToolTipText
                            If Not V Is Nothing AndAlso V.ToString.Length > 0 _
                                OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText) > 0 _
                                    OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText) > 0 _
                                    OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText) > 0 _
                                    OrElse Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description) > 0 _
                                    OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex <> defaultFormatIndex _
                                    OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex <> -1 _
                                    OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex <> -1 _
                                    OrElse _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex Then
                                HasData = True
                                If Not V Is Nothing Then
                                    N = V.ToString
                                End If
                            End If
                        End If
                        If HasData Then
                            xmlChildAttrib = xmlDoc.CreateElement("Cell")
                            xmlChildAttrib.InnerText = N
                            xmlChildAttrib.SetAttribute("Row", I2)
                            xmlChildAttrib.SetAttribute("Col", I)
                            ' These are the same attribute rules as the other paths, so a reader
                            ' cannot tell which path produced a Cell.
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex <> defaultFormatIndex Then xmlChildAttrib.SetAttribute("Format", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).FormatIndex)
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex <> -1 Then xmlChildAttrib.SetAttribute("Image", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ImageIndex)
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex <> -1 Then xmlChildAttrib.SetAttribute("Merge", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).MergeIndex)
                            If _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex <> 0 Then xmlChildAttrib.SetAttribute("Border", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).BorderIndex)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText) > 0 Then xmlChildAttrib.SetAttribute("ErrorText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ErrorText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText) > 0 Then xmlChildAttrib.SetAttribute("ToolTipText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).ToolTipText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText) > 0 Then xmlChildAttrib.SetAttribute("CommentText", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).CommentText)
                            If Len(_rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description) > 0 Then xmlChildAttrib.SetAttribute("Tag", _rows(_rowOrder(I2)).CellDetails(_columnOrder(I)).Description)
                            xmlNode.AppendChild(xmlChildAttrib)
                        End If
                    Next
                End If
            Next
        Else
            ' Without a data source or virtual mode no events are raised, and only the texts
            ' already stored in the cells are tested and saved.
            HasData = False
            ' The unbound scan walks rows in the outer loop and columns in the inner loop, both in
            ' display order through _rowOrder and _columnOrder.
            For I = 0 To _rowCount - 1
                For I2 = 0 To _columnCount - 1
                    ' These are the same nine tests as the bound paths, applied to stored values
                    ' only. A cell qualifies on any text, a non-default format, an image, a merge
                    ' or a border.
                    If Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).Caption) > 0 _
                        OrElse Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ErrorText) > 0 _
                        OrElse Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ToolTipText) > 0 _
                        OrElse Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).CommentText) > 0 _
                        OrElse Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).Description) > 0 _
                        OrElse _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).FormatIndex <> defaultFormatIndex _
                        OrElse _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ImageIndex <> -1 _
                        OrElse _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).MergeIndex <> -1 _
                        OrElse _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).BorderIndex Then
                        HasData = True
                        Exit For
                    End If
                Next I2
                If HasData Then
                    Exit For
                End If
            Next I
            If HasData Then
                ' In this mode Cells appears only when some cell qualified. A reader must handle a
                ' file with no Cells section.
                xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Cells", "")
                xmlRootNode.AppendChild(xmlNode)
                ' Writing resumes at the row where the scan stopped but from column 0, so cells to
                ' the left of the first hit are tested again and skipped.
                For I = I To _rowCount - 1
                    For I2 = 0 To _columnCount - 1
                        If Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).Caption) > 0 _
                            OrElse Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ErrorText) > 0 _
                            OrElse Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ToolTipText) > 0 _
                            OrElse Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).CommentText) > 0 _
                            OrElse Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).Description) > 0 _
                            OrElse _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).FormatIndex <> defaultFormatIndex _
                            OrElse _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ImageIndex <> -1 _
                            OrElse _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).MergeIndex <> -1 _
                            OrElse _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).BorderIndex Then
                            xmlChildAttrib = xmlDoc.CreateElement("Cell")
                            xmlChildAttrib.InnerText = _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).Caption
                            xmlChildAttrib.SetAttribute("Row", I)
                            xmlChildAttrib.SetAttribute("Col", I2)
                            If _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).FormatIndex <> defaultFormatIndex Then xmlChildAttrib.SetAttribute("Format", _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).FormatIndex)
                            If _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ImageIndex <> -1 Then xmlChildAttrib.SetAttribute("Image", _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ImageIndex)
                            If _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).MergeIndex <> -1 Then xmlChildAttrib.SetAttribute("Merge", _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).MergeIndex)
                            ' A non-zero BorderIndex adds the Border attribute, the same Boolean
                            ' test used on the bound paths.
                            If _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).BorderIndex Then xmlChildAttrib.SetAttribute("Border", _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).BorderIndex)
                            If Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ErrorText) > 0 Then xmlChildAttrib.SetAttribute("ErrorText", _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ErrorText)
                            If Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ToolTipText) > 0 Then xmlChildAttrib.SetAttribute("ToolTipText", _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).ToolTipText)
                            If Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).CommentText) > 0 Then xmlChildAttrib.SetAttribute("CommentText", _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).CommentText)
                            If Len(_rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).Description) > 0 Then xmlChildAttrib.SetAttribute("Tag", _rows(_rowOrder(I)).CellDetails(_columnOrder(I2)).Description)
                            xmlNode.AppendChild(xmlChildAttrib)
                        End If
                    Next
                Next
            End If
        End If

        ' Images are named Image0, Image1 and so on, in list order. A cell's Image attribute is an
        ' index into this list, so that order must be kept when loading.
        If Not _imageList Is Nothing AndAlso _imageList.Images.Count > 0 Then
            ' Images is written only when an image list is attached and holds at least one image.
            xmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Images", "")
            xmlRootNode.AppendChild(xmlNode)
            ' Images are written in list order, so the number in each element name equals the
            ' index a cell's Image attribute uses.
            For I = 0 To _imageList.Images.Count - 1
                Using MS As New MemoryStream
                    ' Each list image is re-encoded as BMP, whatever its source format, and the
                    ' Using block disposes the stream after the Base64 text is taken.
                    _imageList.Images(I).Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                    ' The index is part of the element name, not an attribute. A reader must match
                    ' on the name prefix, not on a single element name.
                    xmlChildNode = xmlDoc.CreateNode(XmlNodeType.Element, "Image" & CStr(I), "")
                    xmlChildNode.InnerText = Convert.ToBase64String(MS.GetBuffer)
                    xmlNode.AppendChild(xmlChildNode)
                End Using
            Next
        End If

        ' Nothing reaches the disk until this line. An exception earlier, including one thrown by
        ' an event handler, leaves any existing file as it was. Save creates the file or
        ' overwrites it.
        xmlDoc.Save(FileName)
    End Sub

#End Region


End Class
