Imports System.IO
Imports System.Xml

Partial Public Class grdView
    Inherits Control

#Region "Load and Save"

    Public Sub OpenFile(ByVal FileName As String)
        Dim i, j, k, RowRead, ColRead, n As Integer
        ' An open cell editor is committed first. If the commit is refused, the load is abandoned
        ' and the grid keeps its current contents together with the pending edit.
        If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub
        ' A blank or whitespace-only name ends the call before any state changes.
        If Trim(FileName) = "" Then Exit Sub
        ' Saves the caller's redraw setting. Painting is switched off while the fields are
        ' rewritten, and this saved value decides at the end whether RedrawGrid runs.
        Dim FreezeCalced As Boolean = _autoRedraw
        Dim Doc As XmlDocument = New XmlDocument()
        ' With no resolver, XmlDocument does not fetch external DTDs or entities the file refers
        ' to, so only the file's own content is parsed.
        Doc.XmlResolver = Nothing
        Dim sectionNode As XmlElement, itemNode As XmlElement, childNode As XmlElement, rootNode As XmlElement
        Try
            ' Only XmlException is caught, so malformed XML ends the load quietly. I/O errors such
            ' as a missing file or denied access propagate to the caller.
            Doc.Load(FileName)
        Catch ex As XmlException
            Exit Sub
        End Try
        ' The root element's own name is not checked; only its Document child and the identifier
        ' inside it are.
        rootNode = Doc.DocumentElement
        sectionNode = rootNode.SelectSingleNode("Document")
        If sectionNode Is Nothing Then Exit Sub
        itemNode = sectionNode.SelectSingleNode("GUID")
        If itemNode Is Nothing Then Exit Sub
        ' The identifier must equal this fixed string. A different value, a missing Document
        ' element or a missing GUID element all return before any grid state is touched, so a
        ' rejected file leaves the grid exactly as it was.
        If itemNode.InnerText <> "ddcd5ea2-9d4c-4e1e-947f-10def8295c6d" Then Exit Sub

        ' From here on the grid is committed to the new file and no early return remains. A
        ' missing required element or unconvertible value below raises an exception out of the
        ' method. Data binding and virtual mode are dropped, so the loaded rows and columns stand
        ' alone.
        DetachDataSourceEvents()
        _autoRedraw = False
        IsVirtualMode = False
        _dataSource = Nothing
        _dataMember = ""
        _currencyManager = Nothing
        _editActive = False
        ' Read the XML document.
        sectionNode = rootNode.SelectSingleNode("Grid")

        'Read Font
        Dim fontStyleFlags As FontStyle = FontStyle.Regular
        ' The Grid section and its Font element are assumed present. Style flags come from
        ' attribute presence alone, so Bold="False" still adds Bold. Size is converted to Single
        ' using the current culture's number format.
        itemNode = sectionNode.SelectSingleNode("Font")
        If itemNode.HasAttribute("Bold") Then fontStyleFlags = fontStyleFlags Or FontStyle.Bold
        If itemNode.HasAttribute("Italic") Then fontStyleFlags = fontStyleFlags Or FontStyle.Italic
        If itemNode.HasAttribute("Underline") Then fontStyleFlags = fontStyleFlags Or FontStyle.Underline
        If itemNode.HasAttribute("Strikethrough") Then fontStyleFlags = fontStyleFlags Or FontStyle.Strikeout
        ' The grid font is rebuilt here and later cloned into every column, so each column starts
        ' from the file's font.
        _cellFont = New Font(itemNode.GetAttribute("Name"), CType(itemNode.GetAttribute("Size"), Single), fontStyleFlags)
        itemNode = sectionNode.SelectSingleNode("RowCount")
        ' Each scalar setting follows one pattern. A missing element falls back to the matching
        ' default field; a present one is converted with CInt or CBool, and text that cannot be
        ' converted throws InvalidCastException.
        If itemNode Is Nothing Then _rowCount = _defaultRows Else _rowCount = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ColCount")
        If itemNode Is Nothing Then _columnCount = _defaultCols Else _columnCount = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("FixedRows")
        If itemNode Is Nothing Then _firstRow = _defaultFixedRows Else _firstRow = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("FixedCols")
        If itemNode Is Nothing Then _firstColumn = _defaultFixedCols Else _firstColumn = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("FrozenRows")
        If itemNode Is Nothing Then _fixedRowCount = _defaultFrozenRows Else _fixedRowCount = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("FrozenCols")
        If itemNode Is Nothing Then _fixedColumnCount = _defaultFrozenCols Else _fixedColumnCount = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("Editable")
        If itemNode Is Nothing Then _hasLockedCells = _defaultEditable Else _hasLockedCells = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("AllowUserResizing")
        ' Enumerated settings are matched by exact text. A missing element gives the default, but
        ' text matching no Case leaves the previous value in place, so a value such as "Full"
        ' keeps whatever ResizeBehavior held before the load.
        If itemNode Is Nothing Then
            ' ResizeBehavior is assigned through its property rather than a field, so its setter
            ' runs here while painting is off.
            ResizeBehavior = _defaultResizeMode
        Else
            Select Case itemNode.InnerText
                Case "None" : ResizeBehavior = RenteTia.ResizeMode.None
                Case "Columns" : ResizeBehavior = RenteTia.ResizeMode.Columns
                Case "Rows" : ResizeBehavior = RenteTia.ResizeMode.Rows
                Case "Both" : ResizeBehavior = RenteTia.ResizeMode.Both
                Case "BothUniform" : ResizeBehavior = RenteTia.ResizeMode.BothUniform
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("AllowBigSelection")
        If itemNode Is Nothing Then _extendToLastRow = _defaultAllowBigSelection Else _extendToLastRow = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("AllowSelection")
        If itemNode Is Nothing Then _multiSelect = _defaultAllowSelection Else _multiSelect = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("SelectionMode")
        If itemNode Is Nothing Then
            _selectionMode = _defaultSelectionMode
        Else
            Select Case itemNode.InnerText
                Case "Free" : _selectionMode = RenteTia.SelectionMode.Free
                Case "ByRow" : _selectionMode = RenteTia.SelectionMode.ByRow
                Case "ByColumn" : _selectionMode = RenteTia.SelectionMode.ByColumn
                Case "ListBox" : _selectionMode = RenteTia.SelectionMode.ListBox
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("UseBackColorAlternate")
        If itemNode Is Nothing Then _alternateRows = _defaultUseAlternate Else _alternateRows = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("BackColor")
        ' Colors are stored as hexadecimal text with an optional '#'. The digits are parsed base
        ' 16 and handed to ColorTranslator.FromOle, which reads the low byte as red, then green,
        ' then blue, so "#0000FF" parses to 255 and gives pure red while "#FF0000" gives blue.
        If itemNode Is Nothing Then _cellBackColor = _defaultBackColor Else _cellBackColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("BackColorAlternate")
        If itemNode Is Nothing Then _cellBackColorAlt = _defaultFillColor Else _cellBackColorAlt = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("BackColorBkg")
        If itemNode Is Nothing Then _workspaceColor = _defaultWorkspaceColor Else _workspaceColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("BackColorFrozen")
        If itemNode Is Nothing Then _frozenBackColor = _defaultFrozenBackColor Else _frozenBackColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("BackColorSel")
        If itemNode Is Nothing Then _selectionBackColor = _defaultSelectionBackColor Else _selectionBackColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("ForeColor")
        If itemNode Is Nothing Then _cellForeColor = _defaultForeColor Else _cellForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("ForeColorFixed")
        If itemNode Is Nothing Then _fixedForeColor = _defaultFixedForeColor Else _fixedForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("ForeColorFrozen")
        If itemNode Is Nothing Then _frozenForeColor = _defaultFrozenForeColor Else _frozenForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("ForeColorSel")
        If itemNode Is Nothing Then _selectionForeColor = _defaultSelectionForeColor Else _selectionForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("GridColor")
        If itemNode Is Nothing Then _gridLineColor = _defaultGridLineColor Else _gridLineColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("GridLines")
        If itemNode Is Nothing Then
            _gridLines = _defaultGridLines
        Else
            Select Case itemNode.InnerText
                Case "None" : _gridLines = RenteTia.GridLines.None
                Case "Horizontal" : _gridLines = RenteTia.GridLines.Horizontal
                Case "Vertical" : _gridLines = RenteTia.GridLines.Vertical
                Case "Both" : _gridLines = RenteTia.GridLines.Both
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("ScrollBars")
        If itemNode Is Nothing Then
            _scrollBars = _defaultScrollBars
        Else
            Select Case itemNode.InnerText
                Case "None" : _scrollBars = RenteTia.ScrollBars.None
                Case "Horizontal" : _scrollBars = RenteTia.ScrollBars.Horizontal
                Case "Vertical" : _scrollBars = RenteTia.ScrollBars.Vertical
                Case "Both" : _scrollBars = RenteTia.ScrollBars.Both
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("CacheIncrement")
        ' CacheIncrement feeds _growthStep, which later decides how many spare row slots are
        ' allocated beyond RowCount.
        If itemNode Is Nothing Then _growthStep = _defaultGrowthStep Else _growthStep = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("DefaultRowHeight")
        ' DefaultRowHeight and DefaultColWidth are applied to every row and column before the Rows
        ' and Columns sections override individual entries.
        If itemNode Is Nothing Then _defaultRowHeight = _initialRowHeight Else _defaultRowHeight = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("DefaultColWidth")
        If itemNode Is Nothing Then _defaultColumnWidth = _initialColumnWidth Else _defaultColumnWidth = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("BorderStyle")
        If itemNode Is Nothing Then
            _borderStyle = _defaultBorderStyle
        Else
            Select Case itemNode.InnerText
                Case "None" : _borderStyle = GridBorderStyle.None
                Case "FixedSingle" : _borderStyle = GridBorderStyle.FixedSingle
                Case "Fixed3D" : _borderStyle = GridBorderStyle.Fixed3D
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("FocusRect")
        If itemNode Is Nothing Then
            _focusRectMode = _defaultFocusRectMode
        Else
            Select Case itemNode.InnerText
                Case "None" : _focusRectMode = FocusRectMode.None
                Case "ByCell" : _focusRectMode = FocusRectMode.ByCell
                Case "ByRow" : _focusRectMode = FocusRectMode.ByRow
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("HighLight")
        If itemNode Is Nothing Then
            _highlightMode = _defaultHighlightMode
        Else
            Select Case itemNode.InnerText
                Case "Never" : _highlightMode = HighLightMode.Never
                Case "Always" : _highlightMode = HighLightMode.Always
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("ScrollBarStyle")
        If itemNode Is Nothing Then
            _scrollBarStyle = _defaultScrollBarStyle
        Else
            Select Case itemNode.InnerText
                Case "Classic" : _scrollBarStyle = RenteTia.ScrollBarStyle.Classic
                Case "Flat" : _scrollBarStyle = RenteTia.ScrollBarStyle.Flat
                Case "Themed" : _scrollBarStyle = RenteTia.ScrollBarStyle.Themed
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("SheetBorder")
        If itemNode Is Nothing Then _sheetBorder = _defaultSheetBorder Else _sheetBorder = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("SheetBorderColor")
        If itemNode Is Nothing Then _sheetBorderColor = _defaultSheetBorderColor Else _sheetBorderColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("PicturesOver")
        If itemNode Is Nothing Then _picturesOver = _defaultPicturesOver Else _picturesOver = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ShowComboButton")
        If itemNode Is Nothing Then
            _comboButtonMode = _defaultComboButtonMode
        Else
            Select Case itemNode.InnerText
                Case "Focus" : _comboButtonMode = RenteTia.ShowComboButton.Focus
                Case "Editing" : _comboButtonMode = RenteTia.ShowComboButton.Editing
                Case "MouseMove" : _comboButtonMode = RenteTia.ShowComboButton.MouseMove
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("EnterKeyBehavior")
        If itemNode Is Nothing Then
            _enterKeyBehavior = _defaultEnterKeyBehavior
        Else
            Select Case itemNode.InnerText
                Case "NextCol" : _enterKeyBehavior = RenteTia.EnterKeyBehavior.NextCol
                Case "NextRow" : _enterKeyBehavior = RenteTia.EnterKeyBehavior.NextRow
                Case "EnterKeyDefault" : _enterKeyBehavior = RenteTia.EnterKeyBehavior.EnterKeyDefault
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("TabKeyBehavior")
        If itemNode Is Nothing Then
            _tabKeyBehavior = _defaultTabKeyBehavior
        Else
            Select Case itemNode.InnerText
                Case "NextCol" : _tabKeyBehavior = RenteTia.TabKeyBehavior.NextCol
                Case "NextRow" : _tabKeyBehavior = RenteTia.TabKeyBehavior.NextRow
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("ExtendLastCol")
        If itemNode Is Nothing Then _extendLastCol = _defaultExtendLastCol Else _extendLastCol = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("Ellipsis")
        If itemNode Is Nothing Then _ellipsis = _defaultEllipsis Else _ellipsis = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("WrapText")
        If itemNode Is Nothing Then _wrapText = _defaultWrapText Else _wrapText = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("DateFormat")
        If itemNode Is Nothing Then
            _defaultDateFormat = _initialDateFormat
        Else
            Select Case itemNode.InnerText
                Case "MDY" : _defaultDateFormat = RenteTia.DateFormat.MDY
                Case "YMD" : _defaultDateFormat = RenteTia.DateFormat.YMD
                Case "DMY" : _defaultDateFormat = RenteTia.DateFormat.DMY
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("ShowHeaderAutoText")
        If itemNode Is Nothing Then
            _headerAutoText = _defaultHeaderAutoText
        Else
            Select Case itemNode.InnerText
                Case "None" : _headerAutoText = RenteTia.HeaderAutoText.None
                Case "RowHeader" : _headerAutoText = RenteTia.HeaderAutoText.RowHeader
                Case "ColHeader" : _headerAutoText = RenteTia.HeaderAutoText.ColHeader
                Case "Both" : _headerAutoText = RenteTia.HeaderAutoText.Both
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("HighlightHeaders")
        If itemNode Is Nothing Then _highlightHeaders = _defaultHighlightHeaders Else _highlightHeaders = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ShowRowErrors")
        ' Like ResizeBehavior, these display options are set through properties, so their setters
        ' run while painting is off.
        If itemNode Is Nothing Then ShowRowHeaders = _defaultShowRowHeaders Else ShowRowHeaders = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ShowCellErrors")
        If itemNode Is Nothing Then ShowErrorIndicators = _defaultShowErrors Else ShowErrorIndicators = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ShowCellToolTips")
        If itemNode Is Nothing Then ShowToolTips = _defaultShowToolTips Else ShowToolTips = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ShowCommentIndicator")
        If itemNode Is Nothing Then ShowCommentIndicators = _defaultShowComments Else ShowCommentIndicators = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ShowResizeTips")
        If itemNode Is Nothing Then IsNotifyingResize = _defaultShowResizeTips Else IsNotifyingResize = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("AllowUserSort")
        If itemNode Is Nothing Then _autoSortEnabled = _defaultAutoSort Else _autoSortEnabled = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("AutoGenerateColumns")
        If itemNode Is Nothing Then _autoGenerateColumns = _defaultAutoGenerateColumns Else _autoGenerateColumns = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("AllowUserToAddRows")
        If itemNode Is Nothing Then _allowAddRowsDefault = _defaultAllowAddRows Else _allowAddRowsDefault = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("AllowUserToDeleteRows")
        If itemNode Is Nothing Then _allowDeleteRowsDefault = _defaultAllowDeleteRows Else _allowDeleteRowsDefault = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("AutoClipboard")
        If itemNode Is Nothing Then _autoClipboardEnabled = _defaultAutoClipboard Else _autoClipboardEnabled = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ShowSortIndicator")
        If itemNode Is Nothing Then _showSortIndicatorValue = _defaultShowSortIndicator Else _showSortIndicatorValue = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("CommentIndicatorColor")
        ' Unlike most neighbouring settings, a missing comment indicator color or size falls back
        ' to fixed literals, red and 5, rather than to a default field.
        If itemNode Is Nothing Then _commentIndicatorColorValue = Color.Red Else _commentIndicatorColorValue = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("CommentIndicatorSize")
        If itemNode Is Nothing Then CommentIndicatorSize3 = 5 Else CommentIndicatorSize3 = CInt(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("DateSeparator")
        If itemNode Is Nothing Then
            ' A missing DateSeparator element means Dash; unmatched text keeps the previous
            ' separator.
            _dateSeparator = RenteTia.DateSeparator.Dash
        Else
            Select Case itemNode.InnerText
                Case "Dash" : _dateSeparator = RenteTia.DateSeparator.Dash
                Case "Slash" : _dateSeparator = RenteTia.DateSeparator.Slash
                Case "Dot" : _dateSeparator = RenteTia.DateSeparator.Dot
                Case "System" : _dateSeparator = RenteTia.DateSeparator.System
            End Select
        End If
        ' ApplyDateSeparator is called only after _dateSeparator holds the loaded value, so it
        ' works from the file's choice rather than the old one.
        ApplyDateSeparator()
        itemNode = sectionNode.SelectSingleNode("DecimalSeparator")
        If itemNode Is Nothing Then
            ' A missing DecimalSeparator element means Dot; unmatched text keeps the previous
            ' separator.
            _decimalSeparator = RenteTia.DecimalSeparator.Dot
        Else
            Select Case itemNode.InnerText
                Case "Dot" : _decimalSeparator = RenteTia.DecimalSeparator.Dot
                Case "Comma" : _decimalSeparator = RenteTia.DecimalSeparator.Comma
                Case "System" : _decimalSeparator = RenteTia.DecimalSeparator.System
            End Select
        End If
        ' ApplyDecimalSeparator likewise runs only once the decimal separator has been read.
        ApplyDecimalSeparator()
        itemNode = sectionNode.SelectSingleNode("LanguageConfig")
        ' The language configuration path is stored as text only; nothing is read from that path
        ' here.
        If itemNode Is Nothing Then _languageConfigPath = "" Else _languageConfigPath = itemNode.InnerText
        itemNode = sectionNode.SelectSingleNode("ShowRowHeaderImage")
        If itemNode Is Nothing Then UseLargeIndicators = _defaultLargeIndicators Else UseLargeIndicators = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("AllowUserReorder")
        If itemNode Is Nothing Then
            _reorderMode = _defaultReorderMode
        Else
            Select Case itemNode.InnerText
                Case "None" : _reorderMode = RenteTia.ReorderMode.None
                Case "Rows" : _reorderMode = RenteTia.ReorderMode.Rows
                Case "Columns" : _reorderMode = RenteTia.ReorderMode.Columns
                Case "Both" : _reorderMode = RenteTia.ReorderMode.Both
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("ButtonLocked")
        If itemNode Is Nothing Then _buttonLocked = _defaultButtonLocked Else _buttonLocked = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ThemeStyle")
        If itemNode Is Nothing Then
            _themeStyleValue = _defaultThemeStyle
        Else
            Select Case itemNode.InnerText
                Case "Flat" : _themeStyleValue = RenteTia.ThemeStyle.Flat
                Case "Light3D" : _themeStyleValue = RenteTia.ThemeStyle.Light3D
                Case "Windows" : _themeStyleValue = RenteTia.ThemeStyle.Windows
                Case "Office" : _themeStyleValue = RenteTia.ThemeStyle.Office
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("ThemeColor")
        If itemNode Is Nothing Then
            _themeColor = _defaultThemeColor
        Else
            Select Case itemNode.InnerText
                Case "Blue" : _themeColor = RenteTia.ThemeColor.Blue
                Case "Silver" : _themeColor = RenteTia.ThemeColor.Silver
                Case "Olive" : _themeColor = RenteTia.ThemeColor.Olive
                Case "Visual2005" : _themeColor = RenteTia.ThemeColor.Visual2005
                Case "CustomColor" : _themeColor = RenteTia.ThemeColor.CustomColor
            End Select
        End If
        itemNode = sectionNode.SelectSingleNode("ThemeCustomColorFrom")
        If itemNode Is Nothing Then _fillColor = _defaultThemeColorFrom Else _fillColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("ThemeCustomColorTo")
        If itemNode Is Nothing Then _borderColor = _defaultThemeColorTo Else _borderColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.InnerText, "#", ""), 16))
        itemNode = sectionNode.SelectSingleNode("OwnerDraw")
        If itemNode Is Nothing Then _ownerDrawEnabled = _defaultOwnerDraw Else _ownerDrawEnabled = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ShowContextMenu")
        If itemNode Is Nothing Then _showContextMenuValue = _defaultShowContextMenu Else _showContextMenuValue = CBool(itemNode.InnerText)
        itemNode = sectionNode.SelectSingleNode("ApplySelectionToImage")
        If itemNode Is Nothing Then _applySelectionToImageValue = _defaultApplySelectionToImage Else _applySelectionToImageValue = CBool(itemNode.InnerText)
        ' Read the window information
        itemNode = sectionNode.SelectSingleNode("Window")
        ' Window and ActiveCell are required elements. The top row and left column are applied
        ' only after UpdateScrollBars at the end, once the new row and column arrays exist.
        _scrollTopRow = CInt(itemNode.GetAttribute("TopRow"))
        _scrollLeftColumn = CInt(itemNode.GetAttribute("LeftCol"))
        ' Read the active cell information
        itemNode = sectionNode.SelectSingleNode("ActiveCell")
        ' The active cell stays in locals and is assigned to _currentRow and _currentColumn just
        ' before RestoreScrollPosition at the end.
        RowRead = CInt(itemNode.GetAttribute("Row"))
        ColRead = CInt(itemNode.GetAttribute("Col"))
        'Read Page Setup
        sectionNode = rootNode.SelectSingleNode("PageSetup")
        ' PageSetup is optional as a whole, and when it is absent every print field keeps its
        ' previous value. Inside it, PaperSize and the six header and footer font elements are
        ' required, while the rest fall back to the literals below.
        If Not (sectionNode Is Nothing) Then
            itemNode = sectionNode.SelectSingleNode("Landscape")
            ' Flag elements such as Landscape, FitPaper, BlackAndWhite, the centering options and
            ' the print options work by presence. Any such element, even one containing False,
            ' sets True; only absence gives False.
            If itemNode Is Nothing Then _landscape = False Else _landscape = True
            itemNode = sectionNode.SelectSingleNode("PaperSize")
            ' The paper kind code is the element's text. The Width and Height attributes are
            ' optional and leave the current sizes when absent.
            _paperSize.RawKind = CInt(itemNode.InnerText)
            If itemNode.HasAttribute("Width") Then _paperSize.Width = CInt(itemNode.GetAttribute("Width"))
            If itemNode.HasAttribute("Height") Then _paperSize.Height = CInt(itemNode.GetAttribute("Height"))
            itemNode = sectionNode.SelectSingleNode("Zoom")
            ' Zoom defaults to 100 when absent.
            If itemNode Is Nothing Then _printScale = 100 Else _printScale = CInt(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("FitPaper")
            If itemNode Is Nothing Then _fitPaper = False Else _fitPaper = True
            itemNode = sectionNode.SelectSingleNode("DocumentName")
            If itemNode Is Nothing Then _documentName = "RenteTia Document" Else _documentName = itemNode.InnerText
            itemNode = sectionNode.SelectSingleNode("FirstPageNumber")
            If itemNode Is Nothing Then _firstPageNumber = 1 Else _firstPageNumber = CInt(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("BlackAndWhite")
            If itemNode Is Nothing Then _blackAndWhite = False Else _blackAndWhite = True
            itemNode = sectionNode.SelectSingleNode("CenterHorizontally")
            If itemNode Is Nothing Then _centerHorizontally = False Else _centerHorizontally = True
            itemNode = sectionNode.SelectSingleNode("CenterVertically")
            If itemNode Is Nothing Then _centerVertically = False Else _centerVertically = True
            itemNode = sectionNode.SelectSingleNode("PrintFixedRow")
            If itemNode Is Nothing Then _printFixedRow = False Else _printFixedRow = True
            itemNode = sectionNode.SelectSingleNode("PrintFixedColumn")
            If itemNode Is Nothing Then _printFixedColumn = False Else _printFixedColumn = True
            itemNode = sectionNode.SelectSingleNode("PrintGridlines")
            If itemNode Is Nothing Then _printGridLines = False Else _printGridLines = True
            itemNode = sectionNode.SelectSingleNode("LeftMargin")
            ' Margins are converted with CSng under the current culture. The defaults are 2 for
            ' left, right, header and footer, and 3 for top and bottom.
            If itemNode Is Nothing Then _leftMargin = 2 Else _leftMargin = CSng(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("TopMargin")
            If itemNode Is Nothing Then _topMargin = 3 Else _topMargin = CSng(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("RightMargin")
            If itemNode Is Nothing Then _rightMargin = 2 Else _rightMargin = CSng(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("BottomMargin")
            If itemNode Is Nothing Then _bottomMargin = 3 Else _bottomMargin = CSng(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("HeaderMargin")
            If itemNode Is Nothing Then _headerMargin = 2 Else _headerMargin = CSng(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("FooterMargin")
            If itemNode Is Nothing Then _footerMargin = 2 Else _footerMargin = CSng(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("PrintTitleRows")
            ' Print title counts and print ranges default to 0 when absent.
            If itemNode Is Nothing Then _printTitleRows = 0 Else _printTitleRows = CInt(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("PrintTitleColumns")
            If itemNode Is Nothing Then _printTitleColumns = 0 Else _printTitleColumns = CInt(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("PrintRowsFrom")
            If itemNode Is Nothing Then _printRowsFrom = 0 Else _printRowsFrom = CInt(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("PrintRowsTo")
            If itemNode Is Nothing Then _printRowsTo = 0 Else _printRowsTo = CInt(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("PrintColumnsFrom")
            If itemNode Is Nothing Then _printColumnsFrom = 0 Else _printColumnsFrom = CInt(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("PrintColumnsTo")
            If itemNode Is Nothing Then _printColumnsTo = 0 Else _printColumnsTo = CInt(itemNode.InnerText)
            itemNode = sectionNode.SelectSingleNode("LeftHeader")
            ' Header and footer texts default to empty strings.
            If itemNode Is Nothing Then _leftHeaderText = "" Else _leftHeaderText = itemNode.InnerText
            itemNode = sectionNode.SelectSingleNode("CenterHeader")
            If itemNode Is Nothing Then _centerHeaderText = "" Else _centerHeaderText = itemNode.InnerText
            itemNode = sectionNode.SelectSingleNode("RightHeader")
            If itemNode Is Nothing Then _rightHeaderText = "" Else _rightHeaderText = itemNode.InnerText
            itemNode = sectionNode.SelectSingleNode("LeftFooter")
            If itemNode Is Nothing Then _leftFooterText = "" Else _leftFooterText = itemNode.InnerText
            itemNode = sectionNode.SelectSingleNode("CenterFooter")
            If itemNode Is Nothing Then _centerFooterText = "" Else _centerFooterText = itemNode.InnerText
            itemNode = sectionNode.SelectSingleNode("RightFooter")
            If itemNode Is Nothing Then _rightFooterText = "" Else _rightFooterText = itemNode.InnerText
            Dim ms As MemoryStream
            ' Each header or footer image is Base64 text decoded into bytes, wrapped in a
            ' MemoryStream and turned into a Bitmap. A missing element clears the image to
            ' Nothing. Invalid Base64 throws FormatException and bytes that are not an image make
            ' the Bitmap constructor throw, and either exception leaves the method.
            itemNode = sectionNode.SelectSingleNode("LeftHeaderImage")
            If itemNode Is Nothing Then
                _leftHeaderImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(itemNode.InnerText))
                _leftHeaderImage = New Bitmap(ms)
            End If
            itemNode = sectionNode.SelectSingleNode("CenterHeaderImage")
            If itemNode Is Nothing Then
                _centerHeaderImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(itemNode.InnerText))
                _centerHeaderImage = New Bitmap(ms)
            End If
            itemNode = sectionNode.SelectSingleNode("RightHeaderImage")
            If itemNode Is Nothing Then
                _rightHeaderImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(itemNode.InnerText))
                _rightHeaderImage = New Bitmap(ms)
            End If
            itemNode = sectionNode.SelectSingleNode("LeftFooterImage")
            If itemNode Is Nothing Then
                _leftFooterImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(itemNode.InnerText))
                _leftFooterImage = New Bitmap(ms)
            End If
            itemNode = sectionNode.SelectSingleNode("CenterFooterImage")
            If itemNode Is Nothing Then
                _centerFooterImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(itemNode.InnerText))
                _centerFooterImage = New Bitmap(ms)
            End If
            itemNode = sectionNode.SelectSingleNode("RightFooterImage")
            If itemNode Is Nothing Then
                _rightFooterImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(itemNode.InnerText))
                _rightFooterImage = New Bitmap(ms)
            End If
            ' Each header and footer font repeats the grid font recipe. fontStyleFlags is reset to
            ' Regular before every one so flags from the previous font do not carry over.
            fontStyleFlags = FontStyle.Regular
            itemNode = sectionNode.SelectSingleNode("LeftHeaderFont")
            If itemNode.HasAttribute("Bold") Then fontStyleFlags = fontStyleFlags Or FontStyle.Bold
            If itemNode.HasAttribute("Italic") Then fontStyleFlags = fontStyleFlags Or FontStyle.Italic
            If itemNode.HasAttribute("Underline") Then fontStyleFlags = fontStyleFlags Or FontStyle.Underline
            If itemNode.HasAttribute("Strikethrough") Then fontStyleFlags = fontStyleFlags Or FontStyle.Strikeout
            _leftHeaderFont = New Font(itemNode.GetAttribute("Name"), CType(itemNode.GetAttribute("Size"), Single), fontStyleFlags)
            fontStyleFlags = FontStyle.Regular
            itemNode = sectionNode.SelectSingleNode("CenterHeaderFont")
            If itemNode.HasAttribute("Bold") Then fontStyleFlags = fontStyleFlags Or FontStyle.Bold
            If itemNode.HasAttribute("Italic") Then fontStyleFlags = fontStyleFlags Or FontStyle.Italic
            If itemNode.HasAttribute("Underline") Then fontStyleFlags = fontStyleFlags Or FontStyle.Underline
            If itemNode.HasAttribute("Strikethrough") Then fontStyleFlags = fontStyleFlags Or FontStyle.Strikeout
            _centerHeaderFont = New Font(itemNode.GetAttribute("Name"), CType(itemNode.GetAttribute("Size"), Single), fontStyleFlags)
            fontStyleFlags = FontStyle.Regular
            itemNode = sectionNode.SelectSingleNode("RightHeaderFont")
            If itemNode.HasAttribute("Bold") Then fontStyleFlags = fontStyleFlags Or FontStyle.Bold
            If itemNode.HasAttribute("Italic") Then fontStyleFlags = fontStyleFlags Or FontStyle.Italic
            If itemNode.HasAttribute("Underline") Then fontStyleFlags = fontStyleFlags Or FontStyle.Underline
            If itemNode.HasAttribute("Strikethrough") Then fontStyleFlags = fontStyleFlags Or FontStyle.Strikeout
            _rightHeaderFont = New Font(itemNode.GetAttribute("Name"), CType(itemNode.GetAttribute("Size"), Single), fontStyleFlags)
            fontStyleFlags = FontStyle.Regular
            itemNode = sectionNode.SelectSingleNode("LeftFooterFont")
            If itemNode.HasAttribute("Bold") Then fontStyleFlags = fontStyleFlags Or FontStyle.Bold
            If itemNode.HasAttribute("Italic") Then fontStyleFlags = fontStyleFlags Or FontStyle.Italic
            If itemNode.HasAttribute("Underline") Then fontStyleFlags = fontStyleFlags Or FontStyle.Underline
            If itemNode.HasAttribute("Strikethrough") Then fontStyleFlags = fontStyleFlags Or FontStyle.Strikeout
            _leftFooterFont = New Font(itemNode.GetAttribute("Name"), CType(itemNode.GetAttribute("Size"), Single), fontStyleFlags)
            fontStyleFlags = FontStyle.Regular
            itemNode = sectionNode.SelectSingleNode("CenterFooterFont")
            If itemNode.HasAttribute("Bold") Then fontStyleFlags = fontStyleFlags Or FontStyle.Bold
            If itemNode.HasAttribute("Italic") Then fontStyleFlags = fontStyleFlags Or FontStyle.Italic
            If itemNode.HasAttribute("Underline") Then fontStyleFlags = fontStyleFlags Or FontStyle.Underline
            If itemNode.HasAttribute("Strikethrough") Then fontStyleFlags = fontStyleFlags Or FontStyle.Strikeout
            _centerFooterFont = New Font(itemNode.GetAttribute("Name"), CType(itemNode.GetAttribute("Size"), Single), fontStyleFlags)
            fontStyleFlags = FontStyle.Regular
            itemNode = sectionNode.SelectSingleNode("RightFooterFont")
            If itemNode.HasAttribute("Bold") Then fontStyleFlags = fontStyleFlags Or FontStyle.Bold
            If itemNode.HasAttribute("Italic") Then fontStyleFlags = fontStyleFlags Or FontStyle.Italic
            If itemNode.HasAttribute("Underline") Then fontStyleFlags = fontStyleFlags Or FontStyle.Underline
            If itemNode.HasAttribute("Strikethrough") Then fontStyleFlags = fontStyleFlags Or FontStyle.Strikeout
            _rightFooterFont = New Font(itemNode.GetAttribute("Name"), CType(itemNode.GetAttribute("Size"), Single), fontStyleFlags)

        End If

        ' Formats
        sectionNode = rootNode.SelectSingleNode("Formats")
        ' Formats is required. TTL is the highest format ID, so the array holds TTL+1 slots (TTL 4
        ' gives IDs 0 to 4). DEF is the format index given to every cell that the Cells section
        ' does not override.
        n = CInt(sectionNode.GetAttribute("TTL"))
        k = CInt(sectionNode.GetAttribute("DEF"))
        ' ReDim without Preserve discards all existing formats, and slots whose ID never appears
        ' in the file keep default values.
        ReDim _cellFormats(0 To n)
        ' Each child is taken as an XmlElement and placed by its ID attribute, not by its
        ' position. An XML comment among the children fails that cast, an ID above TTL throws
        ' IndexOutOfRangeException, and a repeated ID writes over the earlier entry's fields.
        For Each itemNode In sectionNode.ChildNodes
            With _cellFormats(CInt(itemNode.GetAttribute("ID")))
                ' Every format element needs Alignment, PictureAlignment, BackColor, ForeColor,
                ' Font, EditMask, CellType, FormatString, DecimalLength, MaxLength, WrapText,
                ' Locked and RefCount children. A missing one makes SelectSingleNode return
                ' Nothing and the InnerText access throws. Alignment text matching no Case leaves
                ' TextAlign at the fresh slot's default.
                Select Case itemNode.SelectSingleNode("Alignment").InnerText
                    Case "LeftTop" : .TextAlign = TextAlignment.LeftTop
                    Case "LeftCenter" : .TextAlign = TextAlignment.LeftCenter
                    Case "LeftBottom" : .TextAlign = TextAlignment.LeftBottom
                    Case "CenterTop" : .TextAlign = TextAlignment.CenterTop
                    Case "CenterCenter" : .TextAlign = TextAlignment.CenterCenter
                    Case "CenterBottom" : .TextAlign = TextAlignment.CenterBottom
                    Case "RightTop" : .TextAlign = TextAlignment.RightTop
                    Case "RightCenter" : .TextAlign = TextAlignment.RightCenter
                    Case "RightBottom" : .TextAlign = TextAlignment.RightBottom
                End Select
                Select Case itemNode.SelectSingleNode("PictureAlignment").InnerText
                    Case "LeftTop" : .PictureAlign = PictureAlignment.LeftTop
                    Case "LeftCenter" : .PictureAlign = PictureAlignment.LeftCenter
                    Case "LeftBottom" : .PictureAlign = PictureAlignment.LeftBottom
                    Case "CenterTop" : .PictureAlign = PictureAlignment.CenterTop
                    Case "CenterCenter" : .PictureAlign = PictureAlignment.CenterCenter
                    Case "CenterBottom" : .PictureAlign = PictureAlignment.CenterBottom
                    Case "RightTop" : .PictureAlign = PictureAlignment.RightTop
                    Case "RightCenter" : .PictureAlign = PictureAlignment.RightCenter
                    Case "RightBottom" : .PictureAlign = PictureAlignment.RightBottom
                    Case "Stretch" : .PictureAlign = PictureAlignment.Stretch
                End Select
                .BackColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.SelectSingleNode("BackColor").InnerText, "#", ""), 16))
                .ForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.SelectSingleNode("ForeColor").InnerText, "#", ""), 16))
                fontStyleFlags = FontStyle.Regular
                childNode = itemNode.SelectSingleNode("Font")
                If childNode.HasAttribute("Bold") Then fontStyleFlags = fontStyleFlags Or FontStyle.Bold
                If childNode.HasAttribute("Italic") Then fontStyleFlags = fontStyleFlags Or FontStyle.Italic
                If childNode.HasAttribute("Underline") Then fontStyleFlags = fontStyleFlags Or FontStyle.Underline
                If childNode.HasAttribute("Strikethrough") Then fontStyleFlags = fontStyleFlags Or FontStyle.Strikeout
                ' Each format gets its own Font object, built from its Font child's attributes
                ' with the same presence-only style rule.
                .CellFont = New Font(childNode.GetAttribute("Name"), CType(childNode.GetAttribute("Size"), Single), fontStyleFlags)
                Select Case itemNode.SelectSingleNode("EditMask").InnerText
                    Case "Any" : .EditMask = EditMask.Any
                    Case "Numeric" : .EditMask = EditMask.Numeric
                    Case "PositiveNumeric" : .EditMask = EditMask.PositiveNumeric
                    Case "Integers" : .EditMask = EditMask.Integers
                    Case "PositiveIntegers" : .EditMask = EditMask.PositiveIntegers
                    Case "Letter" : .EditMask = EditMask.Letter
                    Case "LetterNumeric" : .EditMask = EditMask.LetterNumeric
                    Case "Upper" : .EditMask = EditMask.Upper
                    Case "UpperNumeric" : .EditMask = EditMask.UpperNumeric
                    Case "Lower" : .EditMask = EditMask.Lower
                    Case "LowerNumeric" : .EditMask = EditMask.LowerNumeric
                    Case "ChqNo" : .EditMask = EditMask.ChqNo
                End Select
                Select Case itemNode.SelectSingleNode("CellType").InnerText
                    Case "TextBox" : .Kind = RenteTia.CellType.TextBox
                    Case "Button" : .Kind = RenteTia.CellType.Button
                    Case "Calendar" : .Kind = RenteTia.CellType.Calendar
                    Case "CheckBox" : .Kind = RenteTia.CellType.CheckBox
                    Case "ComboBox" : .Kind = RenteTia.CellType.ComboBox
                    Case "HyperLink" : .Kind = RenteTia.CellType.HyperLink
                End Select
                .Format = itemNode.SelectSingleNode("FormatString").InnerText
                ' The remaining numeric and Boolean children are converted with CShort, CInt and
                ' CBool, and out-of-range or non-numeric text throws.
                .Digits = CShort(itemNode.SelectSingleNode("DecimalLength").InnerText)
                .DecimalPlaces = CInt(itemNode.SelectSingleNode("MaxLength").InnerText)
                .WordWrap = CBool(itemNode.SelectSingleNode("WrapText").InnerText)
                .IsReadOnly = CBool(itemNode.SelectSingleNode("Locked").InnerText)
                .BorderWeight = CInt(itemNode.SelectSingleNode("RefCount").InnerText)
            End With
        Next

        ' Merge Cells 
        sectionNode = rootNode.SelectSingleNode("MergeCells")
        ' MergeCells is optional. The array is first reset to a single empty slot, so no merge
        ' ranges from the previous document survive when the section is absent.
        ReDim _mergedRanges(0 To 0)
        If Not sectionNode Is Nothing Then
            n = CInt(sectionNode.GetAttribute("TTL"))
            ' TTL is again the highest ID, giving TTL+1 slots indexed by each child's ID
            ' attribute. Every range read from the file is marked anchored.
            ReDim _mergedRanges(0 To n)
            For Each itemNode In sectionNode.ChildNodes
                With _mergedRanges(CInt(itemNode.GetAttribute("ID")))
                    .range.StartRow = CInt(itemNode.GetAttribute("FirstRow"))
                    .range.StartColumn = CInt(itemNode.GetAttribute("FirstCol"))
                    .range.EndRow = CInt(itemNode.GetAttribute("LastRow"))
                    .range.EndColumn = CInt(itemNode.GetAttribute("LastCol"))
                    .IsAnchored = True
                End With
            Next
        End If

        ' Cell Borders 
        sectionNode = rootNode.SelectSingleNode("Borders")
        ' Borders gets the same single-slot reset, and ResetBorders runs against that one-slot
        ' array before any file data is read. When the section exists, the array is reallocated
        ' again for TTL+1 entries.
        ReDim CellStyles(0 To 0)
        ResetBorders()
        If Not sectionNode Is Nothing Then
            n = CInt(sectionNode.GetAttribute("TTL"))
            ReDim CellStyles(0 To n)
            For Each itemNode In sectionNode.ChildNodes
                With CellStyles(CInt(itemNode.GetAttribute("ID")))
                    ' Each line style is optional: an absent attribute or unmatched text leaves
                    ' that style at the fresh element's default. An absent color attribute, by
                    ' contrast, sets _defaultCornerColor explicitly.
                    If itemNode.HasAttribute("Left") Then
                        Select Case itemNode.GetAttribute("Left")
                            Case "Thin" : .TopStyle = LineStyle.Thin
                            Case "Thick" : .TopStyle = LineStyle.Thick
                            Case "Dot" : .TopStyle = LineStyle.Dot
                        End Select
                    End If
                    If itemNode.HasAttribute("LeftColor") Then .TopColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.GetAttribute("LeftColor"), "#", ""), 16)) Else .TopColor = _defaultCornerColor
                    If itemNode.HasAttribute("Top") Then
                        Select Case itemNode.GetAttribute("Top")
                            Case "Thin" : .BottomStyle = LineStyle.Thin
                            Case "Thick" : .BottomStyle = LineStyle.Thick
                            Case "Dot" : .BottomStyle = LineStyle.Dot
                        End Select
                    End If
                    If itemNode.HasAttribute("TopColor") Then .BottomColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.GetAttribute("TopColor"), "#", ""), 16)) Else .BottomColor = _defaultCornerColor
                    If itemNode.HasAttribute("Right") Then
                        Select Case itemNode.GetAttribute("Right")
                            Case "Thin" : .LeftStyle = LineStyle.Thin
                            Case "Thick" : .LeftStyle = LineStyle.Thick
                            Case "Dot" : .LeftStyle = LineStyle.Dot
                        End Select
                    End If
                    If itemNode.HasAttribute("RightColor") Then .LeftColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.GetAttribute("RightColor"), "#", ""), 16)) Else .LeftColor = _defaultCornerColor
                    If itemNode.HasAttribute("Bottom") Then
                        Select Case itemNode.GetAttribute("Bottom")
                            Case "Thin" : .RightStyle = LineStyle.Thin
                            Case "Thick" : .RightStyle = LineStyle.Thick
                            Case "Dot" : .RightStyle = LineStyle.Dot
                        End Select
                    End If
                    If itemNode.HasAttribute("BottomColor") Then .RightColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.GetAttribute("BottomColor"), "#", ""), 16)) Else .RightColor = _defaultCornerColor
                    If itemNode.HasAttribute("DiagonalUp") Then
                        Select Case itemNode.GetAttribute("DiagonalUp")
                            Case "Thin" : .InnerHorizontalStyle = LineStyle.Thin
                            Case "Thick" : .InnerHorizontalStyle = LineStyle.Thick
                            Case "Dot" : .InnerHorizontalStyle = LineStyle.Dot
                        End Select
                    End If
                    If itemNode.HasAttribute("DiagonalUpColor") Then .HorizontalColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.GetAttribute("DiagonalUpColor"), "#", ""), 16)) Else .HorizontalColor = _defaultCornerColor
                    If itemNode.HasAttribute("DiagonalDown") Then
                        Select Case itemNode.GetAttribute("DiagonalDown")
                            Case "Thin" : .InnerVerticalStyle = LineStyle.Thin
                            Case "Thick" : .InnerVerticalStyle = LineStyle.Thick
                            Case "Dot" : .InnerVerticalStyle = LineStyle.Dot
                        End Select
                    End If
                    If itemNode.HasAttribute("DiagonalDownColor") Then .VerticalColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(itemNode.GetAttribute("DiagonalDownColor"), "#", ""), 16)) Else .VerticalColor = _defaultCornerColor
                    ' RefCount is effectively required, since GetAttribute returns an empty string
                    ' for a missing attribute and CInt of an empty string throws.
                    .Weight = CInt(itemNode.GetAttribute("RefCount"))
                End With
            Next
        End If

        ' Row storage is over-allocated by the growth step. RowCount 50 with CacheIncrement 20
        ' gives _allocatedRows 70 and arrays indexed 0 to 70, while only rows 0 to 49 are
        ' initialised below.
        _allocatedRows = _rowCount + _growthStep
        ' Column arrays run from 0 to _columnCount, one slot beyond the last real column, and the
        ' loop below leaves that extra slot untouched.
        ReDim _columns(0 To _columnCount)
        ReDim _columnOrder(0 To _columnCount)
        ReDim _rows(0 To _allocatedRows)
        ReDim _rowOrder(0 To _allocatedRows)
        ' The order arrays start as the identity mapping. So _columns(_columnOrder(j)) is the same
        ' element as _columns(j) here, and the mapping is still the identity when the sort
        ' indicators are read at the end.
        For j = 0 To _columnCount - 1
            _columnOrder(j) = j
            _columns(j).Height = _defaultColumnWidth
            _columns(j).Alignment = TextAlignment.CenterCenter
            _columns(j).Index = -1
            _columns(_columnOrder(j)).Level = -1
            _columns(_columnOrder(j)).BackColor = _cellBackColor
            _columns(_columnOrder(j)).ForeColor = _cellForeColor
            ' Each column receives a clone of the grid font rather than a shared reference, so
            ' each column holds its own Font object.
            _columns(_columnOrder(j)).CellFont = CType(_cellFont.Clone, Font)
            _columns(_columnOrder(j)).TextAlign = _defaultTextAlignment
            _columns(_columnOrder(j)).PictureAlign = _defaultPictureAlignment
            _columns(_columnOrder(j)).EditMask = _defaultEditMask
            _columns(_columnOrder(j)).Format = _defaultFormat
            _columns(_columnOrder(j)).DecimalPlaces = _defaultIndent
            _columns(_columnOrder(j)).Digits = _defaultBorder
            _columns(_columnOrder(j)).WordWrap = _defaultWordWrap
            _columns(_columnOrder(j)).Indent = -1
        Next
        For i = 0 To _rowCount - 1
            _rowOrder(i) = i
            ' Every row stores the DefaultRowHeight value in its Width member and gets a fresh
            ' CellDetails array of _columnCount+1 entries.
            _rows(i).Width = _defaultRowHeight
            ReDim _rows(i).CellDetails(0 To _columnCount)
            For j = 0 To _columnCount - 1
                ' All cells start on the DEF format with MergeIndex and ImageIndex set to -1.
                ' BorderIndex is not set and stays 0, pointing at border slot 0, which exists
                ' whether or not the Borders section was present.
                _rows(i).CellDetails(j).FormatIndex = k
                _rows(i).CellDetails(j).MergeIndex = -1
                _rows(i).CellDetails(j).ImageIndex = -1
            Next
        Next

        ' Rows
        sectionNode = rootNode.SelectSingleNode("Rows")
        ' Rows is optional, and each child's text is the row index. Hidden and Locked act by
        ' presence, while Height, ErrorText and Tag are taken by value. An index at or beyond
        ' RowCount but within _allocatedRows is accepted though that row has no CellDetails.
        If Not sectionNode Is Nothing Then
            For Each itemNode In sectionNode.ChildNodes
                With _rows(CInt(itemNode.InnerText))
                    If itemNode.HasAttribute("Height") Then .Width = CInt(itemNode.GetAttribute("Height"))
                    If itemNode.HasAttribute("Hidden") Then .IsHidden = True
                    If itemNode.HasAttribute("Locked") Then .IsMerged = True
                    If itemNode.HasAttribute("ErrorText") Then .Caption = itemNode.GetAttribute("ErrorText")
                    If itemNode.HasAttribute("Tag") Then .Description = itemNode.GetAttribute("Tag")
                End With
            Next
        End If

        ' Cols
        sectionNode = rootNode.SelectSingleNode("Columns")
        ' Columns is optional, and each child is placed by its Col attribute. It must contain
        ' Width, Hidden, FixedAlignment, ComboID, DateStyle, Locked and SortType elements; Name
        ' and ButtonLocked are read only when present.
        If Not sectionNode Is Nothing Then
            For Each itemNode In sectionNode.ChildNodes
                With _columns(CInt(itemNode.GetAttribute("Col")))
                    .Height = CInt(itemNode.SelectSingleNode("Width").InnerText)
                    .IsHidden = CBool(itemNode.SelectSingleNode("Hidden").InnerText)
                    Select Case itemNode.SelectSingleNode("FixedAlignment").InnerText
                        Case "LeftTop" : .Alignment = TextAlignment.LeftTop
                        Case "LeftCenter" : .Alignment = TextAlignment.LeftCenter
                        Case "LeftBottom" : .Alignment = TextAlignment.LeftBottom
                        Case "CenterTop" : .Alignment = TextAlignment.CenterTop
                        Case "CenterCenter" : .Alignment = TextAlignment.CenterCenter
                        Case "CenterBottom" : .Alignment = TextAlignment.CenterBottom
                        Case "RightTop" : .Alignment = TextAlignment.RightTop
                        Case "RightCenter" : .Alignment = TextAlignment.RightCenter
                        Case "RightBottom" : .Alignment = TextAlignment.RightBottom
                    End Select
                    ' ComboID is stored in Index, replacing the -1 given to every column during
                    ' initialisation.
                    .Index = CInt(itemNode.SelectSingleNode("ComboID").InnerText)
                    Select Case itemNode.SelectSingleNode("DateStyle").InnerText
                        Case "flexDate" : .DateStyle = DateStyle.flexDate
                        Case "flexTime" : .DateStyle = DateStyle.flexTime
                        Case "flexDateTime" : .DateStyle = DateStyle.flexDateTime
                    End Select
                    .IsMerged = CBool(itemNode.SelectSingleNode("Locked").InnerText)
                    Select Case itemNode.SelectSingleNode("SortType").InnerText
                        Case "ByString" : .SortType = SortType.ByString
                        Case "ByStringNoCase" : .SortType = SortType.ByStringNoCase
                        Case "ByBoolean" : .SortType = SortType.ByBoolean
                        Case "ByDate" : .SortType = SortType.ByDate
                        Case "ByNumeric" : .SortType = SortType.ByNumeric
                    End Select
                    If Not itemNode.SelectSingleNode("Name") Is Nothing Then .Tip = itemNode.SelectSingleNode("Name").InnerText
                    If Not itemNode.SelectSingleNode("ButtonLocked") Is Nothing Then .IsLocked = CBool(itemNode.SelectSingleNode("ButtonLocked").InnerText)
                End With
            Next
        End If

        ' The next free combo number restarts at 1 and is raised past every combo ID read below.
        _nextComboIndex = 1
        ' ComboBoxes
        sectionNode = rootNode.SelectSingleNode("ComboBoxes")
        If Not sectionNode Is Nothing Then
            For Each itemNode In sectionNode.ChildNodes
                ' Combo editors are keyed by their ID text in _editorControls. An editor already
                ' registered under that key is reused; otherwise a hidden DropDownComboBox is
                ' created, wired to the grid's editor and combo handlers, stored under the key and
                ' added to the control's child controls.
                Dim sKey As String = itemNode.GetAttribute("ID")
                If Not _editorControls.Contains(sKey) Then
                    Dim tmplist As DropDownComboBox
                    tmplist = New DropDownComboBox()
                    tmplist.Index = CInt(sKey) : tmplist.Visible = False : tmplist.IsVisible = False
                    tmplist.BackColor = Color.White : tmplist.ForeColor = Color.Black
                    AddHandler tmplist.KeyDown, AddressOf OnMaskEditorKeyDown
                    AddHandler tmplist.KeyPress, AddressOf OnMaskEditorKeyPress
                    AddHandler tmplist.TextChanged, AddressOf OnMaskEditorValueChanging
                    AddHandler tmplist.KeyUp, AddressOf OnMaskEditorKeyUp
                    AddHandler tmplist.DropDown, AddressOf OnComboDropDown
                    AddHandler tmplist.DropDownClosed, AddressOf OnComboDropDownClosed
                    AddHandler tmplist.SelectedValueChanged, AddressOf OnComboSelectedValueChanged
                    AddHandler tmplist.SelectedIndexChanged, AddressOf OnComboSelectedIndexChanged
                    _editorControls.Add(tmplist, sKey)
                    Me.Controls.Add(tmplist)
                End If
                ' Settings are applied to the editor whether it is new or reused. AutoComplete,
                ' DropDownWidth, MaxDropDownItems and Sorted are effectively required, since CBool
                ' and CInt throw on the empty string GetAttribute returns when they are absent.
                CType(_editorControls(sKey), DropDownComboBox).AutoComplete = CBool(itemNode.GetAttribute("AutoComplete"))
                ' Only the exact text DropDown selects the DropDown style; any other value,
                ' including a missing attribute, gives DropDownList.
                If itemNode.GetAttribute("DropDownStyle") = "DropDown" Then CType(_editorControls(sKey), DropDownComboBox).DropDownStyle = DropDownStyle.DropDown Else CType(_editorControls(sKey), DropDownComboBox).DropDownStyle = DropDownStyle.DropDownList
                CType(_editorControls(sKey), DropDownComboBox).DropDownWidth = CInt(itemNode.GetAttribute("DropDownWidth"))
                CType(_editorControls(sKey), DropDownComboBox).MaxDropDownItems = CInt(itemNode.GetAttribute("MaxDropDownItems"))
                CType(_editorControls(sKey), DropDownComboBox).Sorted = CBool(itemNode.GetAttribute("Sorted"))
                ' Existing items are cleared before each child element's text is appended, so a
                ' reused editor ends up holding exactly the file's items in document order.
                CType(_editorControls(sKey), DropDownComboBox).Clear()
                For Each childNode In itemNode.ChildNodes
                    CType(_editorControls(sKey), DropDownComboBox).AddItem(childNode.InnerText, -1)
                Next
                ' Keeps _nextComboIndex one above the largest ID seen, so IDs 1, 3 and 2 leave it
                ' at 4. The ID text must be numeric or the conversion throws.
                If CType(sKey, Integer) >= _nextComboIndex Then _nextComboIndex = CType(sKey, Integer) + 1
            Next
        End If

        ' Images
        Try
            ' Images load only when an image list exists; it is emptied first and then filled in
            ' document order, with black passed as the transparent color. The block swallows every
            ' exception, so a bad image stops image loading, earlier images stay in the list, and
            ' the rest of the file still loads.
            If Not _imageList Is Nothing Then
                _imageList.Images.Clear()
                sectionNode = rootNode.SelectSingleNode("Images")
                If Not sectionNode Is Nothing Then
                    For Each itemNode In sectionNode.ChildNodes
                        Dim ms As MemoryStream
                        ms = New MemoryStream(Convert.FromBase64String(itemNode.InnerText))
                        _imageList.Images.Add(New Bitmap(ms), Color.Black)
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        ' Cells
        sectionNode = rootNode.SelectSingleNode("Cells")
        ' Cells is optional and sparse: each child names its Row and Col, and only attributes that
        ' are present overwrite the values set during initialisation. Unlisted cells keep format
        ' DEF, merge and image -1, and border 0.
        If Not sectionNode Is Nothing Then
            For Each itemNode In sectionNode.ChildNodes
                With _rows(CInt(itemNode.GetAttribute("Row"))).CellDetails(CInt(itemNode.GetAttribute("Col")))
                    ' Empty text leaves Caption untouched, so an empty element and a missing one
                    ' produce the same cell.
                    If Len(itemNode.InnerText) > 0 Then .Caption = itemNode.InnerText
                    If itemNode.HasAttribute("Format") Then .FormatIndex = CInt(itemNode.GetAttribute("Format"))
                    If itemNode.HasAttribute("Image") Then .ImageIndex = CInt(itemNode.GetAttribute("Image"))
                    If itemNode.HasAttribute("Merge") Then .MergeIndex = CInt(itemNode.GetAttribute("Merge"))
                    If itemNode.HasAttribute("Border") Then .BorderIndex = CInt(itemNode.GetAttribute("Border"))
                    If itemNode.HasAttribute("ErrorText") Then .ErrorText = itemNode.GetAttribute("ErrorText")
                    If itemNode.HasAttribute("ToolTipText") Then .ToolTipText = itemNode.GetAttribute("ToolTipText")
                    If itemNode.HasAttribute("CommentText") Then .CommentText = itemNode.GetAttribute("CommentText")
                    If itemNode.HasAttribute("Tag") Then .Description = itemNode.GetAttribute("Tag")
                End With
            Next
        End If

        ' Read the sort indicators
        sectionNode = rootNode.SelectSingleNode("Grid")
        ' The Grid section is selected again because sectionNode was reused for the later
        ' sections. SortIndicator1 text is a column index mapped through _columnOrder to set that
        ' column's SortOrder. Order "Ascending" gives ascending and any other value, even a
        ' missing attribute, gives descending. Absence sets all three indicator fields to
        ' _emptyIndex.
        itemNode = sectionNode.SelectSingleNode("SortIndicator1")
        If itemNode Is Nothing Then
            _cursorState.MinWidth = _emptyIndex
            _cursorState.MinSize.Width = _emptyIndex : _cursorState.MinSize.Height = _emptyIndex
        Else
            _cursorState.MinWidth = CInt(itemNode.InnerText)
            If itemNode.GetAttribute("Order") = "Ascending" Then Me._columns(_columnOrder(_cursorState.MinWidth)).SortOrder = SortOrder.Ascending Else Me._columns(_columnOrder(_cursorState.MinWidth)).SortOrder = SortOrder.Descending
            _cursorState.MinSize.Width = CInt(itemNode.GetAttribute("Row"))
            _cursorState.MinSize.Height = CInt(itemNode.GetAttribute("Col"))
        End If
        ' SortIndicator2 follows the same rules, writing into the second set of fields.
        itemNode = sectionNode.SelectSingleNode("SortIndicator2")
        If itemNode Is Nothing Then
            _cursorState.MinHeight = _emptyIndex
            _cursorState.MaxSize.Width = _emptyIndex : _cursorState.MaxSize.Height = _emptyIndex
        Else
            _cursorState.MinHeight = CInt(itemNode.InnerText)
            If itemNode.GetAttribute("Order") = "Ascending" Then Me._columns(_columnOrder(_cursorState.MinHeight)).SortOrder = SortOrder.Ascending Else Me._columns(_columnOrder(_cursorState.MinHeight)).SortOrder = SortOrder.Descending
            _cursorState.MaxSize.Width = CInt(itemNode.GetAttribute("Row"))
            _cursorState.MaxSize.Height = CInt(itemNode.GetAttribute("Col"))
        End If

        ' Scroll bars are rebuilt from the new sizes first, so VerticalScrollEnabled and
        ' HorizontalScrollEnabled reflect the loaded grid before the saved offsets are used. Each
        ' offset is applied only along an axis that can scroll.
        UpdateScrollBars()
        If VerticalScrollEnabled Then ScrollRowToOffset(_scrollTopRow)
        If HorizontalScrollEnabled Then ScrollColumnToOffset(_scrollLeftColumn)
        ' The saved active cell is assigned only after the scroll offsets are in place, and
        ' RestoreScrollPosition then receives it.
        _currentRow = RowRead : _currentColumn = ColRead
        RestoreScrollPosition(_currentRow, _currentColumn)

        ' The caller's redraw setting is restored last. A full RedrawGrid happens only when it was
        ' on; otherwise no repaint is triggered here.
        _autoRedraw = FreezeCalced
        If _autoRedraw Then
            RedrawGrid(True)
        End If
    End Sub
#End Region

End Class
