' Supplies the grid control's window-message handling, construction, teardown and a few low-level
' drawing helpers. Timer ticks, theme changes and IME messages from WndProc are passed on to the
' grid's timer, redraw and edit routines. The constructor runs in a fixed order: it assigns the
' _default* values, copies them into the live fields, creates the drawing buffer and child
' controls, grows the row and column arrays to one element, sizes the grid with ResizeGrid, takes
' an IME context and calls PrepareGrid. Dispose works in reverse: it detaches the data-source
' handlers, disposes the child controls, stops the timers, releases the IME context and disposes
' the fonts and buffers. The dash helpers draw pixel by pixel through GDI and remember the last
' point drawn, so each call also draws over the previous line.
Imports System.Globalization
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D

Partial Public Class grdView
    Inherits System.Windows.Forms.Control

    Public Event CellToolTipTextNeeded As CellToolTipTextNeededEventHandler
    Public Event CellCommentTextNeeded As CellCommentTextNeededEventHandler
    Public Event BeforeDeleteRow As RowCancelEventHandler
    Public Event AfterDeleteRow As RowEventHandler
    Public Event CellClick As CellEventHandler
    Public Event CellDoubleClick As CellEventHandler
    Public Event CellMouseClick As CellMouseEventHandler
    Public Event CellMouseDoubleClick As CellMouseEventHandler
    Public Event CellMouseDown As CellMouseEventHandler
    Public Event CellMouseEnter As CellEventHandler
    Public Event CellMouseLeave As CellEventHandler
    Public Event CellMouseMove As CellMouseEventHandler
    Public Event CellMouseUp As CellMouseEventHandler

#Region "Control methods"

    ''' <summary>
    ''' Only the four messages below get extra handling; every other message goes straight to the
    ''' base control.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            Case 275 ' WM_TIMER
                ' The WParam of a timer message holds the timer id, so ProcessTimerEvent sees the
                ' same ids the constructor assigns (1 to 9). The base handler still runs
                ' afterwards.
                Call ProcessTimerEvent(CInt(m.WParam))
                MyBase.WndProc(m)

            Case 794 ' WM_THEMECHANGED
                ' Theme changes only cause a repaint while auto-redraw is on. Otherwise the
                ' repaint waits until the grid is next redrawn.
                If _autoRedraw Then Call RedrawGrid(True)
                MyBase.WndProc(m)

            Case 641 ' WM_IME_SETCONTEXT
                ' A WParam of 1 means the window is being activated. The stored context is then
                ' associated with this window again and opened, so composed text is delivered to
                ' the grid.
                If m.WParam.ToInt32 = 1 Then
                    Call modWin32API.ImmAssociateContext(CType(Me.Handle.ToInt32, IntPtr), _imeContext)
                    Call modWin32API.ImmSetOpenStatus(_imeContext, True)
                End If
                MyBase.WndProc(m)

            Case 646 ' WM_IME_CHAR
                ' MyBase.WndProc is not called for this message in either branch, so the base
                ' control does no further processing of the IME character. While an editor is
                ' open, the message is dropped here.
                If _isEditing = False Then
                    Dim iLen As Integer, sBuffer As String
                    ' The first call passes no buffer and a zero length to get the size of the
                    ' result. The second call copies the text into a buffer of that size.
                    iLen = modWin32API.ImmGetCompositionStringW(_imeContext, 2048, Nothing, 0)
                    If iLen > 0 Then
                        sBuffer = Space(iLen)
                        Call modWin32API.ImmGetCompositionStringW(_imeContext, 2048, sBuffer, iLen)
                        ' The character argument is ChrW(0) because the edit is seeded from the
                        ' composed string. Trim removes the Space padding, along with any leading
                        ' or trailing spaces in the composition itself.
                        Call StartEdit(EditStartMode.ImeText, ChrW(0), Trim(sBuffer))
                    End If
                End If

            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

    ''' <summary>
    ''' The order matters: InitializeControls must run before the scroll bars' VisualStyle is set
    ''' and before ResizeGrid, and the one-element ReDims must come before ResizeGrid. Reading
    ''' Me.Handle for the IME context also creates the window handle if it does not exist yet.
    ''' </summary>
    Public Sub New()
        _paperSize = New PaperSize()
        _pendingScrollValue = -1
        ' The timer ids 1 through 9 are stored in these fields. TimerRunningFlags is sized with an
        ' upper bound of 9 (indices 0 to 9), so each id has its own flag, and Dispose stops every
        ' id from 1 up to that bound.
        EdgeScrollTimerId = 1
        _repeatScrollCode = 2
        _hoverIndex = 3
        _cancelRedraw = 4
        _dragStartCode = 5
        ResizeTimerId = 6
        _hoverDelayCode = 7
        HoverTimerId = 8
        ToolTipTimerId = 9
        TimerRunningFlags = New Boolean(9) {}
        ' An upper bound of -1 creates empty arrays. They are replaced by one-element arrays
        ' further down, before ResizeGrid runs.
        _rows = New GridRow(-1) {}
        _columns = New ColumnInfo(-1) {}
        _rowOrder = New Integer(-1) {}
        _columnOrder = New Integer(-1) {}
        _cellFormats = New CellStyle(-1) {}
        _mergedRanges = New MergedRange(-1) {}
        CellStyles = New BorderStyles(-1) {}
        _columnMaximums = New Integer(-1) {}
        _scrollRowMap = New Integer(-1) {}
        ' With one fixed row and column and no frozen ones, _defaultTopRow and _defaultLeftCol
        ' both work out to 1 + 0 = 1. The current cell also starts at (1, 1), the first index past
        ' the fixed band.
        _defaultRows = 51
        _defaultCols = 11
        _defaultFixedRows = 1
        _defaultFixedCols = 1
        _defaultFrozenRows = 0
        _defaultFrozenCols = 0
        _defaultTopRow = _defaultFixedRows + _defaultFrozenRows
        _defaultLeftCol = _defaultFixedCols + _defaultFrozenCols
        _defaultRow = _defaultFixedRows
        _defaultCol = _defaultFixedCols
        _defaultEditable = True
        _defaultResizeMode = ResizeMode.Both
        _defaultAllowBigSelection = True
        _defaultAllowSelection = True
        _defaultSelectionMode = RenteTia.SelectionMode.Free
        _defaultUseAlternate = False
        _defaultBackColor = Color.White
        _defaultFillColor = Color.White
        _defaultForeColor = Color.Black
        _defaultWorkspaceColor = SystemColors.AppWorkspace
        _defaultFixedForeColor = Color.Empty
        _defaultFrozenBackColor = Color.Empty
        _defaultFrozenForeColor = Color.Empty
        _defaultSelectionBackColor = SystemColors.Highlight
        _defaultSelectionForeColor = SystemColors.HighlightText
        _defaultGridLineColor = ColorTranslator.FromOle(12566463)
        _defaultGridLines = RenteTia.GridLines.Both
        _defaultGridLineWidth = 1
        _defaultScrollBars = RenteTia.ScrollBars.Both
        _defaultGrowthStep = 100
        _initialRowHeight = 21
        _initialColumnWidth = 80
        _defaultBorderStyle = GridBorderStyle.Fixed3D
        _defaultFocusRectMode = FocusRectMode.ByCell
        _defaultHighlightMode = HighLightMode.Always
        _defaultScrollBarStyle = RenteTia.ScrollBarStyle.Themed
        _defaultSheetBorder = False
        _defaultSheetBorderColor = Color.Black
        _defaultAutoRedraw = True
        _defaultPicturesOver = False
        _defaultComboButtonMode = RenteTia.ShowComboButton.Editing
        _defaultMaxEditLength = 16
        _defaultErrorCode = 0
        _defaultErrorMessage = ""
        _defaultEnterKeyBehavior = RenteTia.EnterKeyBehavior.NextCol
        _defaultExtendLastCol = False
        _defaultEllipsis = False
        _defaultWrapText = False
        _initialDateFormat = RenteTia.DateFormat.YMD
        _defaultAutoSort = False
        _defaultReorderMode = ReorderMode.None
        _defaultButtonLocked = False
        _defaultThemeStyle = RenteTia.ThemeStyle.Windows
        _defaultThemeColor = RenteTia.ThemeColor.Blue
        _defaultThemeColorFrom = Color.FromArgb(244, 249, 251)
        _defaultThemeColorTo = Color.FromArgb(191, 204, 221)
        _defaultOwnerDraw = False
        _defaultShowContextMenu = True
        _defaultApplySelectionToImage = False
        _defaultCornerColor = Color.Black
        _defaultAutoGenerateColumns = True
        _defaultAllowAddRows = False
        _defaultAllowDeleteRows = False
        _defaultVirtualMode = False
        _defaultDataSource = Nothing
        _defaultDataMember = String.Empty
        _defaultLargeIndicators = True
        _defaultHeaderAutoText = HeaderAutoText.None
        _defaultHighlightHeaders = True
        _defaultShowRowHeaders = True
        _defaultShowErrors = True
        _defaultShowToolTips = True
        _defaultShowResizeTips = True
        _defaultTabKeyBehavior = RenteTia.TabKeyBehavior.StandardTab
        _defaultShowComments = True
        _defaultAutoClipboard = True
        _defaultShowSortIndicator = True
        _defaultTextAlignment = TextAlignment.LeftCenter
        _defaultPictureAlignment = PictureAlignment.LeftCenter
        _defaultEditMask = EditMask.Any
        _defaultFormat = ""
        _defaultBorder = -1
        _defaultIndent = 0
        _defaultWordWrap = False
        _defaultLocked = False
        _defaultCellType = CellType.TextBox
        _defaultLeftLine = LineStyle.None
        _defaultRightLine = LineStyle.None
        _defaultTopLine = LineStyle.None
        _defaultBottomLine = LineStyle.None
        _defaultHeaderLine = LineStyle.None
        _defaultFooterLine = LineStyle.None
        _emptyIndex = -1

        ' MaximumBuffer is set from the control's current size plus one. The width and height are
        ' then raised from 0 to 1 so that Allocate never gets an empty rectangle.
        Dim w, h As Integer
        Dim d As PrintDocument
        w = Me.Width
        h = Me.Height
        _bufferContext = BufferedGraphicsManager.Current
        _bufferContext.MaximumBuffer = New Size(w + 1, h + 1)
        If w = 0 Then w = 1
        If h = 0 Then h = 1
        ' The Graphics object from CreateGraphics backs DragBuffer. Both are owned by the grid and
        ' disposed in Dispose.
        _bufferTarget = Me.CreateGraphics
        Me.DragBuffer = _bufferContext.Allocate(_bufferTarget, New Rectangle(0, 0, w, h))
        InitializeControls()
        ' Each font is cloned so the grid owns its own instance and can dispose it in Dispose
        ' without touching the shared Control.DefaultFont. The header and footer fonts further
        ' down are cloned one by one for the same reason.
        _cellFont = CType(Control.DefaultFont.Clone, Font)
        _rowCount = 0
        _columnCount = 0
        ' From here on, each live setting is seeded from the _default* value assigned above.
        _firstRow = _defaultFixedRows
        _firstColumn = _defaultFixedCols
        _fixedRowCount = _defaultFrozenRows
        _fixedColumnCount = _defaultFrozenCols
        _scrollTopRow = _defaultTopRow
        _scrollLeftColumn = _defaultLeftCol
        _currentRow = _defaultRow
        _currentColumn = _defaultCol
        _hasLockedCells = _defaultEditable
        ResizeBehavior = _defaultResizeMode
        _extendToLastRow = _defaultAllowBigSelection
        _multiSelect = _defaultAllowSelection
        _alternateRows = _defaultUseAlternate
        _selectionMode = _defaultSelectionMode
        _cellBackColor = _defaultBackColor
        _workspaceColor = _defaultWorkspaceColor
        _cellBackColorAlt = _defaultFillColor
        _selectionBackColor = _defaultSelectionBackColor
        _frozenBackColor = _defaultFrozenBackColor
        _cellForeColor = _defaultForeColor
        _frozenForeColor = _defaultFrozenForeColor
        _selectionForeColor = _defaultSelectionForeColor
        _fixedForeColor = _defaultFixedForeColor
        _gridLineColor = _defaultGridLineColor
        _gridLines = _defaultGridLines
        _gridLineWidth = _defaultGridLineWidth
        _scrollBars = _defaultScrollBars
        _growthStep = _defaultGrowthStep
        _defaultRowHeight = _initialRowHeight
        _defaultColumnWidth = _initialColumnWidth
        _borderStyle = _defaultBorderStyle
        _focusRectMode = _defaultFocusRectMode
        _highlightMode = _defaultHighlightMode
        _scrollBarStyle = _defaultScrollBarStyle
        _sheetBorder = _defaultSheetBorder
        _sheetBorderColor = _defaultSheetBorderColor
        _autoRedraw = _defaultAutoRedraw
        _picturesOver = _defaultPicturesOver
        _comboButtonMode = _defaultComboButtonMode
        _errorCode = _defaultErrorCode
        _errorMessage = _defaultErrorMessage
        _enterKeyBehavior = _defaultEnterKeyBehavior
        _tabKeyBehavior = _defaultTabKeyBehavior
        _extendLastCol = _defaultExtendLastCol
        _ellipsis = _defaultEllipsis
        _wrapText = _defaultWrapText
        _defaultDateFormat = _initialDateFormat
        _autoSortEnabled = _defaultAutoSort
        _reorderMode = _defaultReorderMode
        _buttonLocked = _defaultButtonLocked
        _themeStyleValue = _defaultThemeStyle
        _themeColor = _defaultThemeColor
        _fillColor = _defaultThemeColorFrom
        _borderColor = _defaultThemeColorTo
        _ownerDrawEnabled = _defaultOwnerDraw
        _showContextMenuValue = _defaultShowContextMenu
        _applySelectionToImageValue = _defaultApplySelectionToImage
        _autoGenerateColumns = _defaultAutoGenerateColumns
        _allowAddRowsDefault = _defaultAllowAddRows
        _allowDeleteRowsDefault = _defaultAllowDeleteRows
        IsVirtualMode = _defaultVirtualMode
        _dataSource = _defaultDataSource
        _dataMember = _defaultDataMember
        UseLargeIndicators = _defaultLargeIndicators
        _headerAutoText = _defaultHeaderAutoText
        _highlightHeaders = _defaultHighlightHeaders
        ShowRowHeaders = _defaultShowRowHeaders
        ShowErrorIndicators = _defaultShowErrors
        ShowToolTips = _defaultShowToolTips
        IsNotifyingResize = _defaultShowResizeTips
        ShowCommentIndicators = _defaultShowComments
        _autoClipboardEnabled = _defaultAutoClipboard
        _showSortIndicatorValue = _defaultShowSortIndicator
        _commentIndicatorColorValue = Color.Red
        CommentIndicatorSize3 = 5
        _dateSeparator = RenteTia.DateSeparator.Dash
        ' The separator field must be set before its Apply call, which reads it. The decimal
        ' separator below follows the same pattern.
        ApplyDateSeparator()
        _decimalSeparator = RenteTia.DecimalSeparator.Dot
        ApplyDecimalSeparator()
        _formatProvider = CultureInfo.CurrentCulture
        ResetEditState()
        _nextComboIndex = 1
        _headerColumnCount = 2
        _headerRowCount = 2
        ' These hover, cursor-size and picture-alignment fields start at -1 through _emptyIndex.
        ' LastHoverCell and CurrentMouseCell below get -1 written directly.
        _hoverCell.Width = _emptyIndex
        _hoverCell.Height = _emptyIndex
        _cursorState.MinWidth = _emptyIndex
        _cursorState.MinHeight = _emptyIndex
        _cursorState.MinSize.Width = _emptyIndex
        _cursorState.MinSize.Height = _emptyIndex
        _cursorState.MaxSize.Width = _emptyIndex
        _cursorState.MaxSize.Height = _emptyIndex
        _pendingPictureAlignment = _emptyIndex
        _gridBounds = ClientRectangle
        LastHoverCell.Width = -1
        LastHoverCell.Height = -1
        CurrentMouseCell.Width = -1
        CurrentMouseCell.Height = -1
        ' The default printer name is read only when at least one printer is installed; with none,
        ' _printerName is not assigned here. Any exception raised while querying the printers sets
        ' it to an empty string instead.
        Try
            If PrinterSettings.InstalledPrinters.Count > 0 Then
                d = New PrintDocument()
                _printerName = d.PrinterSettings.PrinterName
            End If
        Catch ex As Exception
            _printerName = ""
        End Try
        _paperSize.RawKind = 9
        _landscape = False
        _printScale = 100
        _fitPaper = False
        _firstPageNumber = 1
        _documentName = "RenteTia Document"
        _leftMargin = 2.0F
        _topMargin = 3.0F
        _rightMargin = 2.0F
        _bottomMargin = 3.0F
        _headerMargin = 2.0F
        _footerMargin = 2.0F
        _leftHeaderFont = CType(Control.DefaultFont.Clone, Font)
        _centerHeaderFont = CType(Control.DefaultFont.Clone, Font)
        _rightHeaderFont = CType(Control.DefaultFont.Clone, Font)
        _leftFooterFont = CType(Control.DefaultFont.Clone, Font)
        _centerFooterFont = CType(Control.DefaultFont.Clone, Font)
        _rightFooterFont = CType(Control.DefaultFont.Clone, Font)
        _pageBounds = New modWin32API.Rect(0) {}
        _dragScrollStep = 10
        ' This is the system's wheel-scroll line count. A value of 0 is replaced by 3 so that a
        ' repeat scroll always moves.
        _repeatScrollStep = SystemInformation.MouseWheelScrollLines
        If _repeatScrollStep = 0 Then _repeatScrollStep = 3
        _editorControls = New Collection()
        _selectedRanges = New Collection()
        ' Every grid array is grown to a single element at index 0 before ResizeGrid builds the
        ' real dimensions.
        ReDim _rows(0)
        ReDim _rowOrder(0)
        ReDim _columns(0)
        ReDim _columnOrder(0)
        ReDim _cellFormats(0)
        ReDim _mergedRanges(0)
        ReDim CellStyles(0)
        ReDim _columnMaximums(0)
        ReDim _scrollRowMap(0)
        ' With UserPaint, AllPaintingInWmPaint and OptimizedDoubleBuffer set, the control does all
        ' its own painting in the paint message, double-buffered.
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        ' The grid's scroll-bar style is converted straight to the scroll bar's enum. This only
        ' works while the two enums share their numeric values.
        _horizontalScrollBar.VisualStyle = CType(_scrollBarStyle, ScrollBarControl.sbStyleCts)
        _verticalScrollBar.VisualStyle = CType(_scrollBarStyle, ScrollBarControl.sbStyleCts)
        Call ResetBorders()
        ' The grid is sized to the default counts with the cell font and colors set above.
        Call ResizeGrid(_defaultRows, _defaultCols, _cellFont, _cellBackColor, _cellForeColor)
        ' The context taken here is re-associated on every activation in WndProc and released in
        ' Dispose with the same handle.
        _imeContext = modWin32API.ImmGetContext(CType(Me.Handle.ToInt32, IntPtr))
        Call PrepareGrid()
        _mouseLeft = True
    End Sub

    ''' <summary>
    ''' Creates three editors, two panels that each host one ScrollBarControl, a corner panel and a
    ''' comment PictureBox, and wires their events. The editors, both panels and the comment icon
    ''' start hidden. Every AddHandler here has a matching RemoveHandler in DisposeControls, so any
    ''' handler added or removed must be changed in both places.
    ''' </summary>
    Private Sub InitializeControls()
        Me._textEditor = New MaskedInputBox()
        Me._dateEditor = New DateEntryControl()
        Me._dropEditor = New MaskedEditControl()
        _topPanel = New Panel()
        _horizontalScrollPanel = New Panel()
        _verticalScrollBar = New ScrollBarControl()
        _horizontalScrollBar = New ScrollBarControl()
        _cornerPanel = New Panel()
        CommentIcon = New PictureBox()
        ' Layout is suspended on the two panels and on the grid while the children are added. The
        ' matching ResumeLayout calls at the end apply it in one pass.
        _topPanel.SuspendLayout()
        _horizontalScrollPanel.SuspendLayout()
        Me.SuspendLayout()
        Me._dropEditor.Visible = False
        Me._dropEditor.Name = "cll"
        Me._dropEditor.BackColor = Color.White
        Me._dropEditor.ForeColor = Color.Black
        ' Each editor has its own set of key, change and extra handlers, so events from different
        ' editors never share a routine.
        AddHandler Me._dropEditor.KeyDown, AddressOf OnTextEditorKeyDown
        AddHandler Me._dropEditor.KeyPress, AddressOf OnTextEditorKeyPress
        AddHandler Me._dropEditor.TextChanged, AddressOf OnTextEditorValueChanging
        AddHandler Me._dropEditor.KeyUp, AddressOf OnTextEditorKeyUp
        Me.Controls.Add(Me._dropEditor)
        Me._textEditor.Visible = False
        Me._textEditor.Name = "cki"
        Me._textEditor.BackColor = Color.White
        Me._textEditor.ForeColor = Color.Black
        AddHandler Me._textEditor.KeyDown, AddressOf OnCheckEditorKeyDown
        AddHandler Me._textEditor.KeyPress, AddressOf OnCheckEditorKeyPress
        AddHandler Me._textEditor.TextChanged, AddressOf OnCheckEditorValueChanging
        AddHandler Me._textEditor.KeyUp, AddressOf OnCheckEditorKeyUp
        AddHandler Me._textEditor.ButtonClick, AddressOf OnButtonEditorClick
        Me.Controls.Add(Me._textEditor)
        Me._dateEditor.Visible = False
        Me._dateEditor.Name = "ckp"
        Me._dateEditor.BackColor = Color.White
        Me._dateEditor.ForeColor = Color.Black
        AddHandler Me._dateEditor.KeyDown, AddressOf OnDateEditorKeyDown
        AddHandler Me._dateEditor.KeyPress, AddressOf OnDateEditorKeyPress
        AddHandler Me._dateEditor.ValueChanged, AddressOf OnDateEditorValueChanging
        AddHandler Me._dateEditor.KeyUp, AddressOf OnDateEditorKeyUp
        AddHandler Me._dateEditor.DropDown, AddressOf OnEditorFocusEnter
        AddHandler Me._dateEditor.CloseUp, AddressOf OnEditorFocusLeave
        AddHandler Me._dateEditor.ClickUpDown, AddressOf OnEditorInteraction
        Me.Controls.Add(Me._dateEditor)
        _verticalScrollBar.Name = "cmt"
        _verticalScrollBar.Orientation = ScrollBarControl.sbOrientationCts.Vertical
        ' The bar given vertical orientation is placed in _topPanel, and its mouse, scroll and
        ' value events go to the handlers named here.
        AddHandler _verticalScrollBar.PreMouseDown, AddressOf SyncHorizontalScroll
        AddHandler _verticalScrollBar.MouseMove, AddressOf ResetHoverOnHorizontalMouseMove
        AddHandler _verticalScrollBar.MouseUp, AddressOf OnHorizontalBarMouseUp
        AddHandler _verticalScrollBar.Scroll, AddressOf OnHorizontalScrollStart
        AddHandler _verticalScrollBar.ValueChanged, AddressOf ApplyHorizontalScroll
        AddHandler _verticalScrollBar.MouseEnter, AddressOf OnHorizontalScrollEnter
        AddHandler _verticalScrollBar.MouseLeave, AddressOf OnHorizontalScrollLeave
        _topPanel.Controls.Add(_verticalScrollBar)
        _topPanel.Name = "cmu"
        _topPanel.Visible = False
        AddHandler _topPanel.Paint, AddressOf PaintHorizontalBorder
        AddHandler _topPanel.MouseMove, AddressOf OnHorizontalBarMouseLeave
        AddHandler _topPanel.MouseEnter, AddressOf OnHorizontalBarEnter
        AddHandler _topPanel.MouseLeave, AddressOf OnHorizontalBarLeave
        Me.Controls.Add(_topPanel)
        ' BringToFront puts each panel above the editors added before it. The corner panel, added
        ' last, ends up on top of the stack.
        _topPanel.BringToFront()
        _horizontalScrollBar.Name = "abd"
        _horizontalScrollBar.Orientation = ScrollBarControl.sbOrientationCts.Horizontal
        AddHandler _horizontalScrollBar.PreMouseDown, AddressOf SyncVerticalScroll
        AddHandler _horizontalScrollBar.MouseMove, AddressOf ResetHoverOnMouseMove
        AddHandler _horizontalScrollBar.MouseUp, AddressOf OnVerticalBarMouseUp
        AddHandler _horizontalScrollBar.Scroll, AddressOf OnVerticalScrollStart
        AddHandler _horizontalScrollBar.ValueChanged, AddressOf ApplyVerticalScroll
        AddHandler _horizontalScrollBar.MouseEnter, AddressOf OnVerticalScrollEnter
        AddHandler _horizontalScrollBar.MouseLeave, AddressOf OnVerticalScrollLeave
        _horizontalScrollPanel.Controls.Add(_horizontalScrollBar)
        _horizontalScrollPanel.Name = "abe"
        _horizontalScrollPanel.Visible = False
        AddHandler _horizontalScrollPanel.Paint, AddressOf PaintVerticalBorder
        AddHandler _horizontalScrollPanel.MouseMove, AddressOf OnVerticalBarMouseLeave
        AddHandler _horizontalScrollPanel.MouseEnter, AddressOf OnVerticalBarEnter
        AddHandler _horizontalScrollPanel.MouseLeave, AddressOf OnVerticalBarLeave
        Me.Controls.Add(_horizontalScrollPanel)
        _horizontalScrollPanel.BringToFront()
        _cornerPanel.Name = "bte"
        AddHandler _cornerPanel.Paint, AddressOf PaintCornerBorder
        AddHandler _cornerPanel.MouseMove, AddressOf OnCornerMouseLeave
        AddHandler _cornerPanel.MouseEnter, AddressOf OnCornerEnter
        AddHandler _cornerPanel.MouseLeave, AddressOf OnCornerLeave
        Me.Controls.Add(_cornerPanel)
        _cornerPanel.BringToFront()
        CommentIcon.Name = "bmg"
        CommentIcon.Visible = False
        Me.Controls.Add(CommentIcon)
        _topPanel.ResumeLayout()
        _horizontalScrollPanel.ResumeLayout()
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Removes the exact handlers attached in InitializeControls, disposes each child and clears
    ''' its field. Each scroll bar is disposed before the panel that hosts it.
    ''' </summary>
    Private Sub DisposeControls()
        RemoveHandler _dropEditor.KeyDown, AddressOf OnTextEditorKeyDown
        RemoveHandler _dropEditor.KeyPress, AddressOf OnTextEditorKeyPress
        RemoveHandler _dropEditor.TextChanged, AddressOf OnTextEditorValueChanging
        RemoveHandler _dropEditor.KeyUp, AddressOf OnTextEditorKeyUp
        If Not _dropEditor Is Nothing Then
            _dropEditor.Dispose()
            _dropEditor = Nothing
        End If
        RemoveHandler _textEditor.KeyDown, AddressOf OnCheckEditorKeyDown
        RemoveHandler _textEditor.KeyPress, AddressOf OnCheckEditorKeyPress
        RemoveHandler _textEditor.TextChanged, AddressOf OnCheckEditorValueChanging
        RemoveHandler _textEditor.KeyUp, AddressOf OnCheckEditorKeyUp
        RemoveHandler _textEditor.ButtonClick, AddressOf OnButtonEditorClick
        If Not _textEditor Is Nothing Then
            _textEditor.Dispose()
            _textEditor = Nothing
        End If
        RemoveHandler _dateEditor.KeyDown, AddressOf OnDateEditorKeyDown
        RemoveHandler _dateEditor.KeyPress, AddressOf OnDateEditorKeyPress
        RemoveHandler _dateEditor.ValueChanged, AddressOf OnDateEditorValueChanging
        RemoveHandler _dateEditor.KeyUp, AddressOf OnDateEditorKeyUp
        RemoveHandler _dateEditor.DropDown, AddressOf OnEditorFocusEnter
        RemoveHandler _dateEditor.CloseUp, AddressOf OnEditorFocusLeave
        RemoveHandler _dateEditor.ClickUpDown, AddressOf OnEditorInteraction
        If Not _dateEditor Is Nothing Then
            _dateEditor.Dispose()
            _dateEditor = Nothing
        End If
        RemoveHandler _verticalScrollBar.PreMouseDown, AddressOf SyncHorizontalScroll
        RemoveHandler _verticalScrollBar.MouseMove, AddressOf ResetHoverOnHorizontalMouseMove
        RemoveHandler _verticalScrollBar.MouseUp, AddressOf OnHorizontalBarMouseUp
        RemoveHandler _verticalScrollBar.Scroll, AddressOf OnHorizontalScrollStart
        RemoveHandler _verticalScrollBar.ValueChanged, AddressOf ApplyHorizontalScroll
        RemoveHandler _verticalScrollBar.MouseEnter, AddressOf OnHorizontalScrollEnter
        RemoveHandler _verticalScrollBar.MouseLeave, AddressOf OnHorizontalScrollLeave
        RemoveHandler _topPanel.Paint, AddressOf PaintHorizontalBorder
        RemoveHandler _topPanel.MouseMove, AddressOf OnHorizontalBarMouseLeave
        RemoveHandler _topPanel.MouseEnter, AddressOf OnHorizontalBarEnter
        RemoveHandler _topPanel.MouseLeave, AddressOf OnHorizontalBarLeave
        If Not _verticalScrollBar Is Nothing Then
            _verticalScrollBar.Dispose()
            _verticalScrollBar = Nothing
        End If
        If Not _topPanel Is Nothing Then
            _topPanel.Dispose()
            _topPanel = Nothing
        End If
        RemoveHandler _horizontalScrollBar.PreMouseDown, AddressOf SyncVerticalScroll
        RemoveHandler _horizontalScrollBar.MouseMove, AddressOf ResetHoverOnMouseMove
        RemoveHandler _horizontalScrollBar.MouseUp, AddressOf OnVerticalBarMouseUp
        RemoveHandler _horizontalScrollBar.Scroll, AddressOf OnVerticalScrollStart
        RemoveHandler _horizontalScrollBar.ValueChanged, AddressOf ApplyVerticalScroll
        RemoveHandler _horizontalScrollBar.MouseEnter, AddressOf OnVerticalScrollEnter
        RemoveHandler _horizontalScrollBar.MouseLeave, AddressOf OnVerticalScrollLeave
        RemoveHandler _horizontalScrollPanel.Paint, AddressOf PaintVerticalBorder
        RemoveHandler _horizontalScrollPanel.MouseMove, AddressOf OnVerticalBarMouseLeave
        RemoveHandler _horizontalScrollPanel.MouseEnter, AddressOf OnVerticalBarEnter
        RemoveHandler _horizontalScrollPanel.MouseLeave, AddressOf OnVerticalBarLeave
        If Not _horizontalScrollBar Is Nothing Then
            _horizontalScrollBar.Dispose()
            _horizontalScrollBar = Nothing
        End If
        If Not _horizontalScrollPanel Is Nothing Then
            _horizontalScrollPanel.Dispose()
            _horizontalScrollPanel = Nothing
        End If
        RemoveHandler _cornerPanel.Paint, AddressOf PaintCornerBorder
        RemoveHandler _cornerPanel.MouseMove, AddressOf OnCornerMouseLeave
        RemoveHandler _cornerPanel.MouseEnter, AddressOf OnCornerEnter
        RemoveHandler _cornerPanel.MouseLeave, AddressOf OnCornerLeave
        If Not _cornerPanel Is Nothing Then
            _cornerPanel.Dispose()
            _cornerPanel = Nothing
        End If
        If Not CommentIcon Is Nothing Then
            CommentIcon.Dispose()
            CommentIcon = Nothing
        End If
    End Sub

    ''' <summary>
    ''' AddHandler registers again every time it is called. This method and DetachDataSourceEvents
    ''' therefore have to be paired around any change to _currencyManager, or position and list
    ''' notifications arrive twice.
    ''' </summary>
    Private Sub AttachDataSourceEvents()
        If Not _currencyManager Is Nothing Then
            AddHandler _currencyManager.PositionChanged, AddressOf OnPositionChanged
            AddHandler _currencyManager.ListChanged, AddressOf OnListChanged
        End If
    End Sub

    ''' <summary>
    ''' Unhooks the same two handlers that AttachDataSourceEvents added. Nothing happens when no
    ''' currency manager is set.
    ''' </summary>
    Private Sub DetachDataSourceEvents()
        If Not _currencyManager Is Nothing Then
            RemoveHandler _currencyManager.PositionChanged, AddressOf OnPositionChanged
            RemoveHandler _currencyManager.ListChanged, AddressOf OnListChanged
        End If
    End Sub

    ''' <summary>
    ''' The managed cleanup runs only when disposing is True. MyBase.Dispose is called on both
    ''' paths.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Call DetachDataSourceEvents()
            Call DisposeControls()
            ' The loop starts at 1 because the timer ids start at 1; index 0 of TimerRunningFlags
            ' is never stopped here.
            For i As Integer = 1 To UBound(TimerRunningFlags)
                Call StopTimer(i)
            Next
            _rows = Nothing
            _rowOrder = Nothing
            _columns = Nothing
            _columnOrder = Nothing
            _cellFormats = Nothing
            _mergedRanges = Nothing
            CellStyles = Nothing
            _columnMaximums = Nothing
            _scrollRowMap = Nothing
            _pageBounds = Nothing
            TimerRunningFlags = Nothing
            ' The IME context is released while the window handle still exists, that is, before
            ' MyBase.Dispose runs.
            Call modWin32API.ImmReleaseContext(CType(Me.Handle.ToInt32, IntPtr), _imeContext)
            _editorControls = Nothing
            _selectedRanges = Nothing
            _currencyManager = Nothing
            ' DragBuffer is disposed before _bufferTarget, the Graphics object it draws onto.
            DragBuffer.Dispose()
            DragBuffer = Nothing
            _bufferTarget.Dispose()
            _bufferTarget = Nothing
            _cellFont.Dispose()
            _cellFont = Nothing
            _leftHeaderFont.Dispose()
            _leftHeaderFont = Nothing
            _centerHeaderFont.Dispose()
            _centerHeaderFont = Nothing
            _rightHeaderFont.Dispose()
            _rightHeaderFont = Nothing
            _leftFooterFont.Dispose()
            _leftFooterFont = Nothing
            _centerFooterFont.Dispose()
            _centerFooterFont = Nothing
            _rightFooterFont.Dispose()
            _rightFooterFont = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Draws dotted lines with SetPixel on the raw device context, using the raster operation
    ''' chosen through SetROP2. Unless skipPrevious is set, it first draws over the line at the
    ''' point stored in _verticalDashPoint by the last call; unless skipCurrent is set, it then
    ''' draws at (x, y). The new point is stored last. Pixels go every second unit from the start up
    ''' to limit inclusive, so a start of y = 5 with limit = 10 sets rows 5, 7 and 9. The ByRef
    ''' arguments are only read.
    ''' </summary>
    Private Sub DrawVerticalDashes(ByRef g As Graphics, ByRef x As Integer, ByRef y As Integer, ByRef limit As Integer, ByRef vertical As Boolean, ByRef skipPrevious As Boolean, ByRef skipCurrent As Boolean)
        Dim i As Integer
        ' The Graphics object cannot be used for its own drawing calls while its HDC is held. The
        ' ReleaseHdc at the end is required.
        Dim hdc As IntPtr = g.GetHdc()
        Dim oldRop As Integer = modWin32API.SetROP2(CType(hdc, IntPtr), 10)
        If Not skipPrevious Then
            If vertical Then
                For i = _verticalDashPoint.Y To limit Step 2
                    ' The previous line is drawn with the current limit, not the limit that was in
                    ' effect when that line was first drawn.
                    modWin32API.SetPixel(CType(hdc, IntPtr), _verticalDashPoint.X, i, 4210752)
                Next
            Else
                For i = _verticalDashPoint.X To limit Step 2
                    modWin32API.SetPixel(CType(hdc, IntPtr), i, _verticalDashPoint.Y, 4210752)
                Next
            End If
        End If
        If Not skipCurrent Then
            If vertical Then
                For i = y To limit Step 2
                    modWin32API.SetPixel(CType(hdc, IntPtr), x, i, 4210752)
                Next
            Else
                For i = x To limit Step 2
                    modWin32API.SetPixel(CType(hdc, IntPtr), i, y, 4210752)
                Next
            End If
        End If
        _verticalDashPoint.X = x
        _verticalDashPoint.Y = y
        ' SetROP2 returns 0 when it fails, so the old mode is restored only when a real previous
        ' value came back.
        If oldRop <> 0 Then
            modWin32API.SetROP2(CType(hdc, IntPtr), oldRop)
        End If
        g.ReleaseHdc(CType(hdc, IntPtr))
    End Sub

    ''' <summary>
    ''' Uses the same pixel-by-pixel drawing as DrawVerticalDashes, but remembers its last point in
    ''' _horizontalDashPoint. This lets a second line be tracked and redrawn independently of the
    ''' first.
    ''' </summary>
    Private Sub DrawHorizontalDashes(ByRef g As Graphics, ByRef x As Integer, ByRef y As Integer, ByRef limit As Integer, ByRef vertical As Boolean, ByRef skipPrevious As Boolean, ByRef skipCurrent As Boolean)
        Dim i As Integer
        Dim hdc As IntPtr = g.GetHdc()
        Dim oldRop As Integer = modWin32API.SetROP2(CType(hdc, IntPtr), 10)
        If Not skipPrevious Then
            If vertical Then
                For i = _horizontalDashPoint.Y To limit Step 2
                    modWin32API.SetPixel(CType(hdc, IntPtr), _horizontalDashPoint.X, i, 4210752)
                Next
            Else
                For i = _horizontalDashPoint.X To limit Step 2
                    modWin32API.SetPixel(CType(hdc, IntPtr), i, _horizontalDashPoint.Y, 4210752)
                Next
            End If
        End If
        If Not skipCurrent Then
            If vertical Then
                For i = y To limit Step 2
                    modWin32API.SetPixel(CType(hdc, IntPtr), x, i, 4210752)
                Next
            Else
                For i = x To limit Step 2
                    modWin32API.SetPixel(CType(hdc, IntPtr), i, y, 4210752)
                Next
            End If
        End If
        _horizontalDashPoint.X = x
        _horizontalDashPoint.Y = y
        If oldRop <> 0 Then
            modWin32API.SetROP2(CType(hdc, IntPtr), oldRop)
        End If
        g.ReleaseHdc(CType(hdc, IntPtr))
    End Sub

    ''' <summary>
    ''' The dash pattern is measured in pen widths. With a 1-unit pen that means 0.5 on and 1.5 off,
    ''' repeating every 2 units. Anti-aliasing is switched on for this one line and then set back to
    ''' Default, whatever mode the Graphics object had before.
    ''' </summary>
    Private Sub DrawDashedLine(ByRef g As Graphics, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef lineColor As Color)
        Dim linePen As New Pen(lineColor, 1.0F)
        linePen.DashPattern = New Single() {0.5F, 1.5F}
        g.SmoothingMode = SmoothingMode.AntiAlias
        g.DrawLine(linePen, x1, y1, x2, y2)
        g.SmoothingMode = SmoothingMode.Default
        linePen.Dispose()
    End Sub

    Private Sub DrawSortArrow(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal arrowWidth As Integer, ByVal arrowHeight As Integer, ByVal order As SortOrder)
        If order = SortOrder.Ascending Or order = SortOrder.Descending Then
            Dim stepY As Integer
            If order = SortOrder.Ascending Then
                stepY = -1
                ' Moving the start to the bottom row means the upward steps end on the original y,
                ' so both directions cover the same rows.
                y = y + arrowHeight - 1
            Else
                stepY = 1
            End If
            Dim i As Integer
            Dim lineX As Integer = x
            Dim lineWidth As Integer
            Dim lineY As Integer = y
            lineWidth = arrowWidth
            Dim arrowPen As New Pen(SystemColors.ControlDark, 1.0F)
            For i = 1 To arrowHeight
                g.DrawLine(arrowPen, lineX, lineY, lineX + lineWidth, lineY)
                lineX = lineX + 1
                lineY = lineY + stepY
                lineWidth = lineWidth - 2
            Next
            arrowPen.Dispose()
        End If
    End Sub

#End Region

End Class
