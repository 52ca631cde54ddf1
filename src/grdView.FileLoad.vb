Imports System.IO
Imports System.Xml

Partial Public Class grdView
    Inherits Control

#Region "Load and Save"

    Public Sub OpenFile(ByVal FileName As String)
        Dim i, j, k, RowRead, ColRead, n As Integer
        If _isEditing AndAlso Not CommitEdit(_currentCell.Width, _currentCell.Height, True) Then Exit Sub
        If Trim(FileName) = "" Then Exit Sub
        Dim FreezeCalced As Boolean = _autoRedraw
        Dim Doc As XmlDocument = New XmlDocument()
        Doc.XmlResolver = Nothing
        Dim tmp As XmlElement, tmp0 As XmlElement, tmp1 As XmlElement, AllN As XmlElement
        Try
            Doc.Load(FileName)
        Catch ex As XmlException
            Exit Sub
        End Try
        AllN = Doc.DocumentElement
        tmp = AllN.SelectSingleNode("Document")
        If tmp Is Nothing Then Exit Sub
        tmp0 = tmp.SelectSingleNode("GUID")
        If tmp0 Is Nothing Then Exit Sub
        If tmp0.InnerText <> "ddcd5ea2-9d4c-4e1e-947f-10def8295c6d" Then Exit Sub

        DetachDataSourceEvents()
        _autoRedraw = False
        IsVirtualMode = False
        _dataSource = Nothing
        _dataMember = ""
        _currencyManager = Nothing
        _editActive = False
        ' Read the XML document.
        tmp = AllN.SelectSingleNode("Grid")

        'Read Font
        Dim xtFontStyle As FontStyle = FontStyle.Regular
        tmp0 = tmp.SelectSingleNode("Font")
        If tmp0.HasAttribute("Bold") Then xtFontStyle = xtFontStyle Or FontStyle.Bold
        If tmp0.HasAttribute("Italic") Then xtFontStyle = xtFontStyle Or FontStyle.Italic
        If tmp0.HasAttribute("Underline") Then xtFontStyle = xtFontStyle Or FontStyle.Underline
        If tmp0.HasAttribute("Strikethrough") Then xtFontStyle = xtFontStyle Or FontStyle.Strikeout
        _cellFont = New Font(tmp0.GetAttribute("Name"), CType(tmp0.GetAttribute("Size"), Single), xtFontStyle)
        tmp0 = tmp.SelectSingleNode("RowCount")
        If tmp0 Is Nothing Then _rowCount = _defaultRows Else _rowCount = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ColCount")
        If tmp0 Is Nothing Then _columnCount = _defaultCols Else _columnCount = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("FixedRows")
        If tmp0 Is Nothing Then _firstRow = _defaultFixedRows Else _firstRow = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("FixedCols")
        If tmp0 Is Nothing Then _firstColumn = _defaultFixedCols Else _firstColumn = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("FrozenRows")
        If tmp0 Is Nothing Then _fixedRowCount = _defaultFrozenRows Else _fixedRowCount = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("FrozenCols")
        If tmp0 Is Nothing Then _fixedColumnCount = _defaultFrozenCols Else _fixedColumnCount = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("Editable")
        If tmp0 Is Nothing Then _hasLockedCells = _defaultEditable Else _hasLockedCells = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("AllowUserResizing")
        If tmp0 Is Nothing Then
            ResizeBehavior = _defaultResizeMode
        Else
            Select Case tmp0.InnerText
                Case "None" : ResizeBehavior = RenteTia.ResizeMode.None
                Case "Columns" : ResizeBehavior = RenteTia.ResizeMode.Columns
                Case "Rows" : ResizeBehavior = RenteTia.ResizeMode.Rows
                Case "Both" : ResizeBehavior = RenteTia.ResizeMode.Both
                Case "BothUniform" : ResizeBehavior = RenteTia.ResizeMode.BothUniform
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("AllowBigSelection")
        If tmp0 Is Nothing Then _extendToLastRow = _defaultAllowBigSelection Else _extendToLastRow = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("AllowSelection")
        If tmp0 Is Nothing Then _multiSelect = _defaultAllowSelection Else _multiSelect = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("SelectionMode")
        If tmp0 Is Nothing Then
            _selectionMode = _defaultSelectionMode
        Else
            Select Case tmp0.InnerText
                Case "Free" : _selectionMode = RenteTia.SelectionMode.Free
                Case "ByRow" : _selectionMode = RenteTia.SelectionMode.ByRow
                Case "ByColumn" : _selectionMode = RenteTia.SelectionMode.ByColumn
                Case "ListBox" : _selectionMode = RenteTia.SelectionMode.ListBox
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("UseBackColorAlternate")
        If tmp0 Is Nothing Then _alternateRows = _defaultUseAlternate Else _alternateRows = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("BackColor")
        If tmp0 Is Nothing Then _cellBackColor = _defaultBackColor Else _cellBackColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("BackColorAlternate")
        If tmp0 Is Nothing Then _cellBackColorAlt = _defaultFillColor Else _cellBackColorAlt = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("BackColorBkg")
        If tmp0 Is Nothing Then _workspaceColor = _defaultWorkspaceColor Else _workspaceColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("BackColorFrozen")
        If tmp0 Is Nothing Then _frozenBackColor = _defaultFrozenBackColor Else _frozenBackColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("BackColorSel")
        If tmp0 Is Nothing Then _selectionBackColor = _defaultSelectionBackColor Else _selectionBackColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("ForeColor")
        If tmp0 Is Nothing Then _cellForeColor = _defaultForeColor Else _cellForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("ForeColorFixed")
        If tmp0 Is Nothing Then _fixedForeColor = _defaultFixedForeColor Else _fixedForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("ForeColorFrozen")
        If tmp0 Is Nothing Then _frozenForeColor = _defaultFrozenForeColor Else _frozenForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("ForeColorSel")
        If tmp0 Is Nothing Then _selectionForeColor = _defaultSelectionForeColor Else _selectionForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("GridColor")
        If tmp0 Is Nothing Then _gridLineColor = _defaultGridLineColor Else _gridLineColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("GridLines")
        If tmp0 Is Nothing Then
            _gridLines = _defaultGridLines
        Else
            Select Case tmp0.InnerText
                Case "None" : _gridLines = RenteTia.GridLines.None
                Case "Horizontal" : _gridLines = RenteTia.GridLines.Horizontal
                Case "Vertical" : _gridLines = RenteTia.GridLines.Vertical
                Case "Both" : _gridLines = RenteTia.GridLines.Both
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("ScrollBars")
        If tmp0 Is Nothing Then
            _scrollBars = _defaultScrollBars
        Else
            Select Case tmp0.InnerText
                Case "None" : _scrollBars = RenteTia.ScrollBars.None
                Case "Horizontal" : _scrollBars = RenteTia.ScrollBars.Horizontal
                Case "Vertical" : _scrollBars = RenteTia.ScrollBars.Vertical
                Case "Both" : _scrollBars = RenteTia.ScrollBars.Both
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("CacheIncrement")
        If tmp0 Is Nothing Then _growthStep = _defaultGrowthStep Else _growthStep = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("DefaultRowHeight")
        If tmp0 Is Nothing Then _defaultRowHeight = _initialRowHeight Else _defaultRowHeight = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("DefaultColWidth")
        If tmp0 Is Nothing Then _defaultColumnWidth = _initialColumnWidth Else _defaultColumnWidth = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("BorderStyle")
        If tmp0 Is Nothing Then
            _borderStyle = _defaultBorderStyle
        Else
            Select Case tmp0.InnerText
                Case "None" : _borderStyle = GridBorderStyle.None
                Case "FixedSingle" : _borderStyle = GridBorderStyle.FixedSingle
                Case "Fixed3D" : _borderStyle = GridBorderStyle.Fixed3D
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("FocusRect")
        If tmp0 Is Nothing Then
            _focusRectMode = _defaultFocusRectMode
        Else
            Select Case tmp0.InnerText
                Case "None" : _focusRectMode = FocusRectMode.None
                Case "ByCell" : _focusRectMode = FocusRectMode.ByCell
                Case "ByRow" : _focusRectMode = FocusRectMode.ByRow
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("HighLight")
        If tmp0 Is Nothing Then
            _highlightMode = _defaultHighlightMode
        Else
            Select Case tmp0.InnerText
                Case "Never" : _highlightMode = HighLightMode.Never
                Case "Always" : _highlightMode = HighLightMode.Always
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("ScrollBarStyle")
        If tmp0 Is Nothing Then
            _scrollBarStyle = _defaultScrollBarStyle
        Else
            Select Case tmp0.InnerText
                Case "Classic" : _scrollBarStyle = RenteTia.ScrollBarStyle.Classic
                Case "Flat" : _scrollBarStyle = RenteTia.ScrollBarStyle.Flat
                Case "Themed" : _scrollBarStyle = RenteTia.ScrollBarStyle.Themed
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("SheetBorder")
        If tmp0 Is Nothing Then _sheetBorder = _defaultSheetBorder Else _sheetBorder = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("SheetBorderColor")
        If tmp0 Is Nothing Then _sheetBorderColor = _defaultSheetBorderColor Else _sheetBorderColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("PicturesOver")
        If tmp0 Is Nothing Then _picturesOver = _defaultPicturesOver Else _picturesOver = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ShowComboButton")
        If tmp0 Is Nothing Then
            _comboButtonMode = _defaultComboButtonMode
        Else
            Select Case tmp0.InnerText
                Case "Focus" : _comboButtonMode = RenteTia.ShowComboButton.Focus
                Case "Editing" : _comboButtonMode = RenteTia.ShowComboButton.Editing
                Case "MouseMove" : _comboButtonMode = RenteTia.ShowComboButton.MouseMove
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("EnterKeyBehavior")
        If tmp0 Is Nothing Then
            _enterKeyBehavior = _defaultEnterKeyBehavior
        Else
            Select Case tmp0.InnerText
                Case "NextCol" : _enterKeyBehavior = RenteTia.EnterKeyBehavior.NextCol
                Case "NextRow" : _enterKeyBehavior = RenteTia.EnterKeyBehavior.NextRow
                Case "EnterKeyDefault" : _enterKeyBehavior = RenteTia.EnterKeyBehavior.EnterKeyDefault
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("TabKeyBehavior")
        If tmp0 Is Nothing Then
            _tabKeyBehavior = _defaultTabKeyBehavior
        Else
            Select Case tmp0.InnerText
                Case "NextCol" : _tabKeyBehavior = RenteTia.TabKeyBehavior.NextCol
                Case "NextRow" : _tabKeyBehavior = RenteTia.TabKeyBehavior.NextRow
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("ExtendLastCol")
        If tmp0 Is Nothing Then _extendLastCol = _defaultExtendLastCol Else _extendLastCol = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("Ellipsis")
        If tmp0 Is Nothing Then _ellipsis = _defaultEllipsis Else _ellipsis = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("WrapText")
        If tmp0 Is Nothing Then _wrapText = _defaultWrapText Else _wrapText = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("DateFormat")
        If tmp0 Is Nothing Then
            _defaultDateFormat = _initialDateFormat
        Else
            Select Case tmp0.InnerText
                Case "MDY" : _defaultDateFormat = RenteTia.DateFormat.MDY
                Case "YMD" : _defaultDateFormat = RenteTia.DateFormat.YMD
                Case "DMY" : _defaultDateFormat = RenteTia.DateFormat.DMY
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("ShowHeaderAutoText")
        If tmp0 Is Nothing Then
            _headerAutoText = _defaultHeaderAutoText
        Else
            Select Case tmp0.InnerText
                Case "None" : _headerAutoText = RenteTia.HeaderAutoText.None
                Case "RowHeader" : _headerAutoText = RenteTia.HeaderAutoText.RowHeader
                Case "ColHeader" : _headerAutoText = RenteTia.HeaderAutoText.ColHeader
                Case "Both" : _headerAutoText = RenteTia.HeaderAutoText.Both
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("HighlightHeaders")
        If tmp0 Is Nothing Then _highlightHeaders = _defaultHighlightHeaders Else _highlightHeaders = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ShowRowErrors")
        If tmp0 Is Nothing Then ShowRowHeaders = _defaultShowRowHeaders Else ShowRowHeaders = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ShowCellErrors")
        If tmp0 Is Nothing Then ShowErrorIndicators = _defaultShowErrors Else ShowErrorIndicators = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ShowCellToolTips")
        If tmp0 Is Nothing Then ShowToolTips = _defaultShowToolTips Else ShowToolTips = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ShowCommentIndicator")
        If tmp0 Is Nothing Then ShowCommentIndicators = _defaultShowComments Else ShowCommentIndicators = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ShowResizeTips")
        If tmp0 Is Nothing Then IsNotifyingResize = _defaultShowResizeTips Else IsNotifyingResize = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("AllowUserSort")
        If tmp0 Is Nothing Then _autoSortEnabled = _defaultAutoSort Else _autoSortEnabled = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("AutoGenerateColumns")
        If tmp0 Is Nothing Then _autoGenerateColumns = _defaultAutoGenerateColumns Else _autoGenerateColumns = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("AllowUserToAddRows")
        If tmp0 Is Nothing Then _allowAddRowsDefault = _defaultAllowAddRows Else _allowAddRowsDefault = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("AllowUserToDeleteRows")
        If tmp0 Is Nothing Then _allowDeleteRowsDefault = _defaultAllowDeleteRows Else _allowDeleteRowsDefault = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("AutoClipboard")
        If tmp0 Is Nothing Then _autoClipboardEnabled = _defaultAutoClipboard Else _autoClipboardEnabled = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ShowSortIndicator")
        If tmp0 Is Nothing Then _showSortIndicatorValue = _defaultShowSortIndicator Else _showSortIndicatorValue = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("CommentIndicatorColor")
        If tmp0 Is Nothing Then _commentIndicatorColorValue = Color.Red Else _commentIndicatorColorValue = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("CommentIndicatorSize")
        If tmp0 Is Nothing Then CommentIndicatorSize3 = 5 Else CommentIndicatorSize3 = CInt(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("DateSeparator")
        If tmp0 Is Nothing Then
            _dateSeparator = RenteTia.DateSeparator.Dash
        Else
            Select Case tmp0.InnerText
                Case "Dash" : _dateSeparator = RenteTia.DateSeparator.Dash
                Case "Slash" : _dateSeparator = RenteTia.DateSeparator.Slash
                Case "Dot" : _dateSeparator = RenteTia.DateSeparator.Dot
                Case "System" : _dateSeparator = RenteTia.DateSeparator.System
            End Select
        End If
        ApplyDateSeparator()
        tmp0 = tmp.SelectSingleNode("DecimalSeparator")
        If tmp0 Is Nothing Then
            _decimalSeparator = RenteTia.DecimalSeparator.Dot
        Else
            Select Case tmp0.InnerText
                Case "Dot" : _decimalSeparator = RenteTia.DecimalSeparator.Dot
                Case "Comma" : _decimalSeparator = RenteTia.DecimalSeparator.Comma
                Case "System" : _decimalSeparator = RenteTia.DecimalSeparator.System
            End Select
        End If
        ApplyDecimalSeparator()
        tmp0 = tmp.SelectSingleNode("LanguageConfig")
        If tmp0 Is Nothing Then _languageConfigPath = "" Else _languageConfigPath = tmp0.InnerText
        tmp0 = tmp.SelectSingleNode("ShowRowHeaderImage")
        If tmp0 Is Nothing Then UseLargeIndicators = _defaultLargeIndicators Else UseLargeIndicators = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("AllowUserReorder")
        If tmp0 Is Nothing Then
            _reorderMode = _defaultReorderMode
        Else
            Select Case tmp0.InnerText
                Case "None" : _reorderMode = RenteTia.ReorderMode.None
                Case "Rows" : _reorderMode = RenteTia.ReorderMode.Rows
                Case "Columns" : _reorderMode = RenteTia.ReorderMode.Columns
                Case "Both" : _reorderMode = RenteTia.ReorderMode.Both
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("ButtonLocked")
        If tmp0 Is Nothing Then _buttonLocked = _defaultButtonLocked Else _buttonLocked = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ThemeStyle")
        If tmp0 Is Nothing Then
            _themeStyleValue = _defaultThemeStyle
        Else
            Select Case tmp0.InnerText
                Case "Flat" : _themeStyleValue = RenteTia.ThemeStyle.Flat
                Case "Light3D" : _themeStyleValue = RenteTia.ThemeStyle.Light3D
                Case "Windows" : _themeStyleValue = RenteTia.ThemeStyle.Windows
                Case "Office" : _themeStyleValue = RenteTia.ThemeStyle.Office
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("ThemeColor")
        If tmp0 Is Nothing Then
            _themeColor = _defaultThemeColor
        Else
            Select Case tmp0.InnerText
                Case "Blue" : _themeColor = RenteTia.ThemeColor.Blue
                Case "Silver" : _themeColor = RenteTia.ThemeColor.Silver
                Case "Olive" : _themeColor = RenteTia.ThemeColor.Olive
                Case "Visual2005" : _themeColor = RenteTia.ThemeColor.Visual2005
                Case "CustomColor" : _themeColor = RenteTia.ThemeColor.CustomColor
            End Select
        End If
        tmp0 = tmp.SelectSingleNode("ThemeCustomColorFrom")
        If tmp0 Is Nothing Then _fillColor = _defaultThemeColorFrom Else _fillColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("ThemeCustomColorTo")
        If tmp0 Is Nothing Then _borderColor = _defaultThemeColorTo Else _borderColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.InnerText, "#", ""), 16))
        tmp0 = tmp.SelectSingleNode("OwnerDraw")
        If tmp0 Is Nothing Then _ownerDrawEnabled = _defaultOwnerDraw Else _ownerDrawEnabled = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ShowContextMenu")
        If tmp0 Is Nothing Then _showContextMenuValue = _defaultShowContextMenu Else _showContextMenuValue = CBool(tmp0.InnerText)
        tmp0 = tmp.SelectSingleNode("ApplySelectionToImage")
        If tmp0 Is Nothing Then _applySelectionToImageValue = _defaultApplySelectionToImage Else _applySelectionToImageValue = CBool(tmp0.InnerText)
        ' Read the window information
        tmp0 = tmp.SelectSingleNode("Window")
        _scrollTopRow = CInt(tmp0.GetAttribute("TopRow"))
        _scrollLeftColumn = CInt(tmp0.GetAttribute("LeftCol"))
        ' Read the active cell information
        tmp0 = tmp.SelectSingleNode("ActiveCell")
        RowRead = CInt(tmp0.GetAttribute("Row"))
        ColRead = CInt(tmp0.GetAttribute("Col"))
        'Read Page Setup
        tmp = AllN.SelectSingleNode("PageSetup")
        If Not (tmp Is Nothing) Then
            tmp0 = tmp.SelectSingleNode("Landscape")
            If tmp0 Is Nothing Then _landscape = False Else _landscape = True
            tmp0 = tmp.SelectSingleNode("PaperSize")
            _paperSize.RawKind = CInt(tmp0.InnerText)
            If tmp0.HasAttribute("Width") Then _paperSize.Width = CInt(tmp0.GetAttribute("Width"))
            If tmp0.HasAttribute("Height") Then _paperSize.Height = CInt(tmp0.GetAttribute("Height"))
            tmp0 = tmp.SelectSingleNode("Zoom")
            If tmp0 Is Nothing Then _printScale = 100 Else _printScale = CInt(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("FitPaper")
            If tmp0 Is Nothing Then _fitPaper = False Else _fitPaper = True
            tmp0 = tmp.SelectSingleNode("DocumentName")
            If tmp0 Is Nothing Then _documentName = "RenteTia Document" Else _documentName = tmp0.InnerText
            tmp0 = tmp.SelectSingleNode("FirstPageNumber")
            If tmp0 Is Nothing Then _firstPageNumber = 1 Else _firstPageNumber = CInt(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("BlackAndWhite")
            If tmp0 Is Nothing Then _blackAndWhite = False Else _blackAndWhite = True
            tmp0 = tmp.SelectSingleNode("CenterHorizontally")
            If tmp0 Is Nothing Then _centerHorizontally = False Else _centerHorizontally = True
            tmp0 = tmp.SelectSingleNode("CenterVertically")
            If tmp0 Is Nothing Then _centerVertically = False Else _centerVertically = True
            tmp0 = tmp.SelectSingleNode("PrintFixedRow")
            If tmp0 Is Nothing Then _printFixedRow = False Else _printFixedRow = True
            tmp0 = tmp.SelectSingleNode("PrintFixedColumn")
            If tmp0 Is Nothing Then _printFixedColumn = False Else _printFixedColumn = True
            tmp0 = tmp.SelectSingleNode("PrintGridlines")
            If tmp0 Is Nothing Then _printGridLines = False Else _printGridLines = True
            tmp0 = tmp.SelectSingleNode("LeftMargin")
            If tmp0 Is Nothing Then _leftMargin = 2 Else _leftMargin = CSng(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("TopMargin")
            If tmp0 Is Nothing Then _topMargin = 3 Else _topMargin = CSng(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("RightMargin")
            If tmp0 Is Nothing Then _rightMargin = 2 Else _rightMargin = CSng(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("BottomMargin")
            If tmp0 Is Nothing Then _bottomMargin = 3 Else _bottomMargin = CSng(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("HeaderMargin")
            If tmp0 Is Nothing Then _headerMargin = 2 Else _headerMargin = CSng(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("FooterMargin")
            If tmp0 Is Nothing Then _footerMargin = 2 Else _footerMargin = CSng(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("PrintTitleRows")
            If tmp0 Is Nothing Then _printTitleRows = 0 Else _printTitleRows = CInt(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("PrintTitleColumns")
            If tmp0 Is Nothing Then _printTitleColumns = 0 Else _printTitleColumns = CInt(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("PrintRowsFrom")
            If tmp0 Is Nothing Then _printRowsFrom = 0 Else _printRowsFrom = CInt(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("PrintRowsTo")
            If tmp0 Is Nothing Then _printRowsTo = 0 Else _printRowsTo = CInt(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("PrintColumnsFrom")
            If tmp0 Is Nothing Then _printColumnsFrom = 0 Else _printColumnsFrom = CInt(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("PrintColumnsTo")
            If tmp0 Is Nothing Then _printColumnsTo = 0 Else _printColumnsTo = CInt(tmp0.InnerText)
            tmp0 = tmp.SelectSingleNode("LeftHeader")
            If tmp0 Is Nothing Then _leftHeaderText = "" Else _leftHeaderText = tmp0.InnerText
            tmp0 = tmp.SelectSingleNode("CenterHeader")
            If tmp0 Is Nothing Then _centerHeaderText = "" Else _centerHeaderText = tmp0.InnerText
            tmp0 = tmp.SelectSingleNode("RightHeader")
            If tmp0 Is Nothing Then _rightHeaderText = "" Else _rightHeaderText = tmp0.InnerText
            tmp0 = tmp.SelectSingleNode("LeftFooter")
            If tmp0 Is Nothing Then _leftFooterText = "" Else _leftFooterText = tmp0.InnerText
            tmp0 = tmp.SelectSingleNode("CenterFooter")
            If tmp0 Is Nothing Then _centerFooterText = "" Else _centerFooterText = tmp0.InnerText
            tmp0 = tmp.SelectSingleNode("RightFooter")
            If tmp0 Is Nothing Then _rightFooterText = "" Else _rightFooterText = tmp0.InnerText
            Dim ms As MemoryStream
            tmp0 = tmp.SelectSingleNode("LeftHeaderImage")
            If tmp0 Is Nothing Then
                _leftHeaderImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(tmp0.InnerText))
                _leftHeaderImage = New Bitmap(ms)
                ms.Close()
            End If
            tmp0 = tmp.SelectSingleNode("CenterHeaderImage")
            If tmp0 Is Nothing Then
                _centerHeaderImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(tmp0.InnerText))
                _centerHeaderImage = New Bitmap(ms)
                ms.Close()
            End If
            tmp0 = tmp.SelectSingleNode("RightHeaderImage")
            If tmp0 Is Nothing Then
                _rightHeaderImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(tmp0.InnerText))
                _rightHeaderImage = New Bitmap(ms)
                ms.Close()
            End If
            tmp0 = tmp.SelectSingleNode("LeftFooterImage")
            If tmp0 Is Nothing Then
                _leftFooterImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(tmp0.InnerText))
                _leftFooterImage = New Bitmap(ms)
                ms.Close()
            End If
            tmp0 = tmp.SelectSingleNode("CenterFooterImage")
            If tmp0 Is Nothing Then
                _centerFooterImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(tmp0.InnerText))
                _centerFooterImage = New Bitmap(ms)
                ms.Close()
            End If
            tmp0 = tmp.SelectSingleNode("RightFooterImage")
            If tmp0 Is Nothing Then
                _rightFooterImage = Nothing
            Else
                ms = New MemoryStream(Convert.FromBase64String(tmp0.InnerText))
                _rightFooterImage = New Bitmap(ms)
                ms.Close()
            End If
            xtFontStyle = FontStyle.Regular
            tmp0 = tmp.SelectSingleNode("LeftHeaderFont")
            If tmp0.HasAttribute("Bold") Then xtFontStyle = xtFontStyle Or FontStyle.Bold
            If tmp0.HasAttribute("Italic") Then xtFontStyle = xtFontStyle Or FontStyle.Italic
            If tmp0.HasAttribute("Underline") Then xtFontStyle = xtFontStyle Or FontStyle.Underline
            If tmp0.HasAttribute("Strikethrough") Then xtFontStyle = xtFontStyle Or FontStyle.Strikeout
            _leftHeaderFont = New Font(tmp0.GetAttribute("Name"), CType(tmp0.GetAttribute("Size"), Single), xtFontStyle)
            xtFontStyle = FontStyle.Regular
            tmp0 = tmp.SelectSingleNode("CenterHeaderFont")
            If tmp0.HasAttribute("Bold") Then xtFontStyle = xtFontStyle Or FontStyle.Bold
            If tmp0.HasAttribute("Italic") Then xtFontStyle = xtFontStyle Or FontStyle.Italic
            If tmp0.HasAttribute("Underline") Then xtFontStyle = xtFontStyle Or FontStyle.Underline
            If tmp0.HasAttribute("Strikethrough") Then xtFontStyle = xtFontStyle Or FontStyle.Strikeout
            _centerHeaderFont = New Font(tmp0.GetAttribute("Name"), CType(tmp0.GetAttribute("Size"), Single), xtFontStyle)
            xtFontStyle = FontStyle.Regular
            tmp0 = tmp.SelectSingleNode("RightHeaderFont")
            If tmp0.HasAttribute("Bold") Then xtFontStyle = xtFontStyle Or FontStyle.Bold
            If tmp0.HasAttribute("Italic") Then xtFontStyle = xtFontStyle Or FontStyle.Italic
            If tmp0.HasAttribute("Underline") Then xtFontStyle = xtFontStyle Or FontStyle.Underline
            If tmp0.HasAttribute("Strikethrough") Then xtFontStyle = xtFontStyle Or FontStyle.Strikeout
            _rightHeaderFont = New Font(tmp0.GetAttribute("Name"), CType(tmp0.GetAttribute("Size"), Single), xtFontStyle)
            xtFontStyle = FontStyle.Regular
            tmp0 = tmp.SelectSingleNode("LeftFooterFont")
            If tmp0.HasAttribute("Bold") Then xtFontStyle = xtFontStyle Or FontStyle.Bold
            If tmp0.HasAttribute("Italic") Then xtFontStyle = xtFontStyle Or FontStyle.Italic
            If tmp0.HasAttribute("Underline") Then xtFontStyle = xtFontStyle Or FontStyle.Underline
            If tmp0.HasAttribute("Strikethrough") Then xtFontStyle = xtFontStyle Or FontStyle.Strikeout
            _leftFooterFont = New Font(tmp0.GetAttribute("Name"), CType(tmp0.GetAttribute("Size"), Single), xtFontStyle)
            xtFontStyle = FontStyle.Regular
            tmp0 = tmp.SelectSingleNode("CenterFooterFont")
            If tmp0.HasAttribute("Bold") Then xtFontStyle = xtFontStyle Or FontStyle.Bold
            If tmp0.HasAttribute("Italic") Then xtFontStyle = xtFontStyle Or FontStyle.Italic
            If tmp0.HasAttribute("Underline") Then xtFontStyle = xtFontStyle Or FontStyle.Underline
            If tmp0.HasAttribute("Strikethrough") Then xtFontStyle = xtFontStyle Or FontStyle.Strikeout
            _centerFooterFont = New Font(tmp0.GetAttribute("Name"), CType(tmp0.GetAttribute("Size"), Single), xtFontStyle)
            xtFontStyle = FontStyle.Regular
            tmp0 = tmp.SelectSingleNode("RightFooterFont")
            If tmp0.HasAttribute("Bold") Then xtFontStyle = xtFontStyle Or FontStyle.Bold
            If tmp0.HasAttribute("Italic") Then xtFontStyle = xtFontStyle Or FontStyle.Italic
            If tmp0.HasAttribute("Underline") Then xtFontStyle = xtFontStyle Or FontStyle.Underline
            If tmp0.HasAttribute("Strikethrough") Then xtFontStyle = xtFontStyle Or FontStyle.Strikeout
            _rightFooterFont = New Font(tmp0.GetAttribute("Name"), CType(tmp0.GetAttribute("Size"), Single), xtFontStyle)

        End If

        ' Formats
        tmp = AllN.SelectSingleNode("Formats")
        n = CInt(tmp.GetAttribute("TTL"))
        k = CInt(tmp.GetAttribute("DEF"))
        ReDim _cellFormats(0 To n)
        For Each tmp0 In tmp.ChildNodes
            With _cellFormats(CInt(tmp0.GetAttribute("ID")))
                Select Case tmp0.SelectSingleNode("Alignment").InnerText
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
                Select Case tmp0.SelectSingleNode("PictureAlignment").InnerText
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
                .BackColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.SelectSingleNode("BackColor").InnerText, "#", ""), 16))
                .ForeColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.SelectSingleNode("ForeColor").InnerText, "#", ""), 16))
                xtFontStyle = FontStyle.Regular
                tmp1 = tmp0.SelectSingleNode("Font")
                If tmp1.HasAttribute("Bold") Then xtFontStyle = xtFontStyle Or FontStyle.Bold
                If tmp1.HasAttribute("Italic") Then xtFontStyle = xtFontStyle Or FontStyle.Italic
                If tmp1.HasAttribute("Underline") Then xtFontStyle = xtFontStyle Or FontStyle.Underline
                If tmp1.HasAttribute("Strikethrough") Then xtFontStyle = xtFontStyle Or FontStyle.Strikeout
                .CellFont = New Font(tmp1.GetAttribute("Name"), CType(tmp1.GetAttribute("Size"), Single), xtFontStyle)
                Select Case tmp0.SelectSingleNode("EditMask").InnerText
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
                Select Case tmp0.SelectSingleNode("CellType").InnerText
                    Case "TextBox" : .Kind = RenteTia.CellType.TextBox
                    Case "Button" : .Kind = RenteTia.CellType.Button
                    Case "Calendar" : .Kind = RenteTia.CellType.Calendar
                    Case "CheckBox" : .Kind = RenteTia.CellType.CheckBox
                    Case "ComboBox" : .Kind = RenteTia.CellType.ComboBox
                    Case "HyperLink" : .Kind = RenteTia.CellType.HyperLink
                End Select
                .Format = tmp0.SelectSingleNode("FormatString").InnerText
                .Digits = CShort(tmp0.SelectSingleNode("DecimalLength").InnerText)
                .DecimalPlaces = CInt(tmp0.SelectSingleNode("MaxLength").InnerText)
                .WordWrap = CBool(tmp0.SelectSingleNode("WrapText").InnerText)
                .IsReadOnly = CBool(tmp0.SelectSingleNode("Locked").InnerText)
                .BorderWeight = CInt(tmp0.SelectSingleNode("RefCount").InnerText)
            End With
        Next

        ' Merge Cells 
        tmp = AllN.SelectSingleNode("MergeCells")
        ReDim _mergedRanges(0 To 0)
        If Not tmp Is Nothing Then
            n = CInt(tmp.GetAttribute("TTL"))
            ReDim _mergedRanges(0 To n)
            For Each tmp0 In tmp.ChildNodes
                With _mergedRanges(CInt(tmp0.GetAttribute("ID")))
                    .range.StartRow = CInt(tmp0.GetAttribute("FirstRow"))
                    .range.StartColumn = CInt(tmp0.GetAttribute("FirstCol"))
                    .range.EndRow = CInt(tmp0.GetAttribute("LastRow"))
                    .range.EndColumn = CInt(tmp0.GetAttribute("LastCol"))
                    .IsAnchored = True
                End With
            Next
        End If

        ' Cell Borders 
        tmp = AllN.SelectSingleNode("Borders")
        ReDim CellStyles(0 To 0)
        ResetBorders()
        If Not tmp Is Nothing Then
            n = CInt(tmp.GetAttribute("TTL"))
            ReDim CellStyles(0 To n)
            For Each tmp0 In tmp.ChildNodes
                With CellStyles(CInt(tmp0.GetAttribute("ID")))
                    If tmp0.HasAttribute("Left") Then
                        Select Case tmp0.GetAttribute("Left")
                            Case "Thin" : .TopStyle = LineStyle.Thin
                            Case "Thick" : .TopStyle = LineStyle.Thick
                            Case "Dot" : .TopStyle = LineStyle.Dot
                        End Select
                    End If
                    If tmp0.HasAttribute("LeftColor") Then .TopColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.GetAttribute("LeftColor"), "#", ""), 16)) Else .TopColor = _defaultCornerColor
                    If tmp0.HasAttribute("Top") Then
                        Select Case tmp0.GetAttribute("Top")
                            Case "Thin" : .BottomStyle = LineStyle.Thin
                            Case "Thick" : .BottomStyle = LineStyle.Thick
                            Case "Dot" : .BottomStyle = LineStyle.Dot
                        End Select
                    End If
                    If tmp0.HasAttribute("TopColor") Then .BottomColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.GetAttribute("TopColor"), "#", ""), 16)) Else .BottomColor = _defaultCornerColor
                    If tmp0.HasAttribute("Right") Then
                        Select Case tmp0.GetAttribute("Right")
                            Case "Thin" : .LeftStyle = LineStyle.Thin
                            Case "Thick" : .LeftStyle = LineStyle.Thick
                            Case "Dot" : .LeftStyle = LineStyle.Dot
                        End Select
                    End If
                    If tmp0.HasAttribute("RightColor") Then .LeftColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.GetAttribute("RightColor"), "#", ""), 16)) Else .LeftColor = _defaultCornerColor
                    If tmp0.HasAttribute("Bottom") Then
                        Select Case tmp0.GetAttribute("Bottom")
                            Case "Thin" : .RightStyle = LineStyle.Thin
                            Case "Thick" : .RightStyle = LineStyle.Thick
                            Case "Dot" : .RightStyle = LineStyle.Dot
                        End Select
                    End If
                    If tmp0.HasAttribute("BottomColor") Then .RightColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.GetAttribute("BottomColor"), "#", ""), 16)) Else .RightColor = _defaultCornerColor
                    If tmp0.HasAttribute("DiagonalUp") Then
                        Select Case tmp0.GetAttribute("DiagonalUp")
                            Case "Thin" : .InnerHorizontalStyle = LineStyle.Thin
                            Case "Thick" : .InnerHorizontalStyle = LineStyle.Thick
                            Case "Dot" : .InnerHorizontalStyle = LineStyle.Dot
                        End Select
                    End If
                    If tmp0.HasAttribute("DiagonalUpColor") Then .HorizontalColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.GetAttribute("DiagonalUpColor"), "#", ""), 16)) Else .HorizontalColor = _defaultCornerColor
                    If tmp0.HasAttribute("DiagonalDown") Then
                        Select Case tmp0.GetAttribute("DiagonalDown")
                            Case "Thin" : .InnerVerticalStyle = LineStyle.Thin
                            Case "Thick" : .InnerVerticalStyle = LineStyle.Thick
                            Case "Dot" : .InnerVerticalStyle = LineStyle.Dot
                        End Select
                    End If
                    If tmp0.HasAttribute("DiagonalDownColor") Then .VerticalColor = ColorTranslator.FromOle(Convert.ToInt32(Replace(tmp0.GetAttribute("DiagonalDownColor"), "#", ""), 16)) Else .VerticalColor = _defaultCornerColor
                    .Weight = CInt(tmp0.GetAttribute("RefCount"))
                End With
            Next
        End If

        _allocatedRows = _rowCount + _growthStep
        ReDim _columns(0 To _columnCount)
        ReDim _columnOrder(0 To _columnCount)
        ReDim _rows(0 To _allocatedRows)
        ReDim _rowOrder(0 To _allocatedRows)
        For j = 0 To _columnCount - 1
            _columnOrder(j) = j
            _columns(j).Height = _defaultColumnWidth
            _columns(j).Alignment = TextAlignment.CenterCenter
            _columns(j).Index = -1
            _columns(_columnOrder(j)).Level = -1
            _columns(_columnOrder(j)).BackColor = _cellBackColor
            _columns(_columnOrder(j)).ForeColor = _cellForeColor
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
            _rows(i).Width = _defaultRowHeight
            ReDim _rows(i).CellDetails(0 To _columnCount)
            For j = 0 To _columnCount - 1
                _rows(i).CellDetails(j).Padding = k
                _rows(i).CellDetails(j).Offset = -1
                _rows(i).CellDetails(j).Indent = -1
            Next
        Next

        ' Rows
        tmp = AllN.SelectSingleNode("Rows")
        If Not tmp Is Nothing Then
            For Each tmp0 In tmp.ChildNodes
                With _rows(CInt(tmp0.InnerText))
                    If tmp0.HasAttribute("Height") Then .Width = CInt(tmp0.GetAttribute("Height"))
                    If tmp0.HasAttribute("Hidden") Then .IsHidden = True
                    If tmp0.HasAttribute("Locked") Then .IsMerged = True
                    If tmp0.HasAttribute("ErrorText") Then .Caption = tmp0.GetAttribute("ErrorText")
                    If tmp0.HasAttribute("Tag") Then .Description = tmp0.GetAttribute("Tag")
                End With
            Next
        End If

        ' Cols
        tmp = AllN.SelectSingleNode("Columns")
        If Not tmp Is Nothing Then
            For Each tmp0 In tmp.ChildNodes
                With _columns(CInt(tmp0.GetAttribute("Col")))
                    .Height = CInt(tmp0.SelectSingleNode("Width").InnerText)
                    .IsHidden = CBool(tmp0.SelectSingleNode("Hidden").InnerText)
                    Select Case tmp0.SelectSingleNode("FixedAlignment").InnerText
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
                    .Index = CInt(tmp0.SelectSingleNode("ComboID").InnerText)
                    Select Case tmp0.SelectSingleNode("DateStyle").InnerText
                        Case "flexDate" : .DateStyle = DateStyle.flexDate
                        Case "flexTime" : .DateStyle = DateStyle.flexTime
                        Case "flexDateTime" : .DateStyle = DateStyle.flexDateTime
                    End Select
                    .IsMerged = CBool(tmp0.SelectSingleNode("Locked").InnerText)
                    Select Case tmp0.SelectSingleNode("SortType").InnerText
                        Case "ByString" : .SortType = SortType.ByString
                        Case "ByStringNoCase" : .SortType = SortType.ByStringNoCase
                        Case "ByBoolean" : .SortType = SortType.ByBoolean
                        Case "ByDate" : .SortType = SortType.ByDate
                        Case "ByNumeric" : .SortType = SortType.ByNumeric
                    End Select
                    If Not tmp0.SelectSingleNode("Name") Is Nothing Then .Tip = tmp0.SelectSingleNode("Name").InnerText
                    If Not tmp0.SelectSingleNode("ButtonLocked") Is Nothing Then .IsLocked = CBool(tmp0.SelectSingleNode("ButtonLocked").InnerText)
                End With
            Next
        End If

        _nextComboIndex = 1
        ' ComboBoxes
        tmp = AllN.SelectSingleNode("ComboBoxes")
        If Not tmp Is Nothing Then
            For Each tmp0 In tmp.ChildNodes
                Dim sKey As String = tmp0.GetAttribute("ID")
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
                CType(_editorControls(sKey), DropDownComboBox).AutoComplete = CBool(tmp0.GetAttribute("AutoComplete"))
                If tmp0.GetAttribute("DropDownStyle") = "DropDown" Then CType(_editorControls(sKey), DropDownComboBox).DropDownStyle = DropDownStyle.DropDown Else CType(_editorControls(sKey), DropDownComboBox).DropDownStyle = DropDownStyle.DropDownList
                CType(_editorControls(sKey), DropDownComboBox).DropDownWidth = CInt(tmp0.GetAttribute("DropDownWidth"))
                CType(_editorControls(sKey), DropDownComboBox).MaxDropDownItems = CInt(tmp0.GetAttribute("MaxDropDownItems"))
                CType(_editorControls(sKey), DropDownComboBox).Sorted = CBool(tmp0.GetAttribute("Sorted"))
                CType(_editorControls(sKey), DropDownComboBox).Clear()
                For Each tmp1 In tmp0.ChildNodes
                    CType(_editorControls(sKey), DropDownComboBox).AddItem(tmp1.InnerText, -1)
                Next
                If CType(sKey, Integer) >= _nextComboIndex Then _nextComboIndex = CType(sKey, Integer) + 1
            Next
        End If

        ' Images
        Try
            If Not _imageList Is Nothing Then
                _imageList.Images.Clear()
                tmp = AllN.SelectSingleNode("Images")
                If Not tmp Is Nothing Then
                    For Each tmp0 In tmp.ChildNodes
                        Dim ms As MemoryStream
                        ms = New MemoryStream(Convert.FromBase64String(tmp0.InnerText))
                        _imageList.Images.Add(New Bitmap(ms), Color.Black)
                        ms.Close()
                    Next
                End If
            End If
        Catch ex As Exception
        End Try

        ' Cells
        tmp = AllN.SelectSingleNode("Cells")
        If Not tmp Is Nothing Then
            For Each tmp0 In tmp.ChildNodes
                With _rows(CInt(tmp0.GetAttribute("Row"))).CellDetails(CInt(tmp0.GetAttribute("Col")))
                    If Len(tmp0.InnerText) > 0 Then .Caption = tmp0.InnerText
                    If tmp0.HasAttribute("Format") Then .Padding = CInt(tmp0.GetAttribute("Format"))
                    If tmp0.HasAttribute("Image") Then .Indent = CInt(tmp0.GetAttribute("Image"))
                    If tmp0.HasAttribute("Merge") Then .Offset = CInt(tmp0.GetAttribute("Merge"))
                    If tmp0.HasAttribute("Border") Then .Spacing = CInt(tmp0.GetAttribute("Border"))
                    If tmp0.HasAttribute("ErrorText") Then .Prefix = tmp0.GetAttribute("ErrorText")
                    If tmp0.HasAttribute("ToolTipText") Then .Suffix = tmp0.GetAttribute("ToolTipText")
                    If tmp0.HasAttribute("CommentText") Then .Format = tmp0.GetAttribute("CommentText")
                    If tmp0.HasAttribute("Tag") Then .Description = tmp0.GetAttribute("Tag")
                End With
            Next
        End If

        ' Read the sort indicators
        tmp = AllN.SelectSingleNode("Grid")
        tmp0 = tmp.SelectSingleNode("SortIndicator1")
        If tmp0 Is Nothing Then
            _cursorState.MinWidth = _emptyIndex
            _cursorState.MinSize.Width = _emptyIndex : _cursorState.MinSize.Height = _emptyIndex
        Else
            _cursorState.MinWidth = CInt(tmp0.InnerText)
            If tmp0.GetAttribute("Order") = "Ascending" Then Me._columns(_columnOrder(_cursorState.MinWidth)).SortOrder = SortOrder.Ascending Else Me._columns(_columnOrder(_cursorState.MinWidth)).SortOrder = SortOrder.Descending
            _cursorState.MinSize.Width = CInt(tmp0.GetAttribute("Row"))
            _cursorState.MinSize.Height = CInt(tmp0.GetAttribute("Col"))
        End If
        tmp0 = tmp.SelectSingleNode("SortIndicator2")
        If tmp0 Is Nothing Then
            _cursorState.MinHeight = _emptyIndex
            _cursorState.MaxSize.Width = _emptyIndex : _cursorState.MaxSize.Height = _emptyIndex
        Else
            _cursorState.MinHeight = CInt(tmp0.InnerText)
            If tmp0.GetAttribute("Order") = "Ascending" Then Me._columns(_columnOrder(_cursorState.MinHeight)).SortOrder = SortOrder.Ascending Else Me._columns(_columnOrder(_cursorState.MinHeight)).SortOrder = SortOrder.Descending
            _cursorState.MaxSize.Width = CInt(tmp0.GetAttribute("Row"))
            _cursorState.MaxSize.Height = CInt(tmp0.GetAttribute("Col"))
        End If

        UpdateScrollBars()
        If VerticalScrollEnabled Then ScrollRowToOffset(_scrollTopRow)
        If HorizontalScrollEnabled Then ScrollColumnToOffset(_scrollLeftColumn)
        _currentRow = RowRead : _currentColumn = ColRead
        RestoreScrollPosition(_currentRow, _currentColumn)

        _autoRedraw = FreezeCalced
        If _autoRedraw Then
            RedrawGrid(True)
        End If
    End Sub
#End Region

End Class
