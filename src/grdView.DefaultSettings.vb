Partial Public Class grdView
    Inherits Control

#Region " Settings "

    ' Grid settings that New sets from the defaults below and that SaveFile and OpenFile write
    ' and read.
    ''' <summary>
    ''' Rows alternate between _cellBackColor and _cellBackColorAlt (UseBackColorAlternate).
    ''' </summary>
    Private _alternateRows As Boolean
    ''' <summary>
    ''' Back colour of every second row while _alternateRows is set (BackColorAlternate).
    ''' </summary>
    Private _cellBackColorAlt As Color
    ''' <summary>
    ''' Colour of the area outside the cells (BackColorBkg).
    ''' </summary>
    Private _workspaceColor As Color
    Private _selectionBackColor As Color
    Private _selectionForeColor As Color
    ''' <summary>
    ''' Colours of the frozen cells (BackColorFrozen, ForeColorFrozen). At their defaults the
    ''' cell's own format colours are used.
    ''' </summary>
    Private _frozenBackColor As Color
    Private _frozenForeColor As Color
    ''' <summary>
    ''' Fore colour of the fixed (header) cells (ForeColorFixed). At its default the cell's own
    ''' format colour is used.
    ''' </summary>
    Private _fixedForeColor As Color
    Private _scrollBarStyle As ScrollBarStyle
    Private _sheetBorder As Boolean
    Private _sheetBorderColor As Color
    Private _picturesOver As Boolean
    Private _extendLastCol As Boolean
    Private _ellipsis As Boolean
    Private _wrapText As Boolean
    Private _reorderMode As ReorderMode
    Private _buttonLocked As Boolean
    Private _headerAutoText As HeaderAutoText
    Private _highlightHeaders As Boolean
    ''' <summary>
    ''' Key of the next combo box in _editorControls. OpenFile sets it past the highest key read.
    ''' </summary>
    Private _nextComboIndex As Integer
    Private _headerColumnCount As Integer
    Private _headerRowCount As Integer

#End Region

#Region " Defaults "

    ' The values New gives the settings. SaveFile writes a setting only when it differs from its
    ' default, and OpenFile takes the default for a setting the file leaves out.
    Private ReadOnly _defaultRows As Integer
    Private ReadOnly _defaultCols As Integer
    Private ReadOnly _defaultFixedRows As Integer
    Private ReadOnly _defaultFixedCols As Integer
    Private ReadOnly _defaultFrozenRows As Integer
    Private ReadOnly _defaultFrozenCols As Integer
    Private ReadOnly _defaultTopRow As Integer
    Private ReadOnly _defaultLeftCol As Integer
    Private ReadOnly _defaultRow As Integer
    Private ReadOnly _defaultCol As Integer
    Private ReadOnly _defaultEditable As Boolean
    Private ReadOnly _defaultResizeMode As ResizeMode
    Private ReadOnly _defaultAllowBigSelection As Boolean
    Private ReadOnly _defaultAllowSelection As Boolean
    Private ReadOnly _defaultSelectionMode As SelectionMode
    Private ReadOnly _defaultUseAlternate As Boolean
    Private ReadOnly _defaultBackColor As Color
    Private ReadOnly _defaultFillColor As Color
    Private ReadOnly _defaultForeColor As Color
    Private ReadOnly _defaultWorkspaceColor As Color
    Private ReadOnly _defaultFrozenBackColor As Color
    Private ReadOnly _defaultFrozenForeColor As Color
    Private ReadOnly _defaultFixedForeColor As Color
    Private ReadOnly _defaultSelectionBackColor As Color
    Private ReadOnly _defaultSelectionForeColor As Color
    Private ReadOnly _defaultGridLineColor As Color
    Private ReadOnly _defaultGridLines As GridLines
    Private ReadOnly _defaultGridLineWidth As Integer
    Private ReadOnly _defaultScrollBars As ScrollBars
    Private ReadOnly _defaultGrowthStep As Integer
    Private ReadOnly _initialRowHeight As Integer
    Private ReadOnly _initialColumnWidth As Integer
    Private ReadOnly _defaultBorderStyle As GridBorderStyle
    Private ReadOnly _defaultFocusRectMode As FocusRectMode
    Private ReadOnly _defaultHighlightMode As HighLightMode
    Private ReadOnly _defaultScrollBarStyle As ScrollBarStyle
    Private ReadOnly _defaultSheetBorder As Boolean
    Private ReadOnly _defaultSheetBorderColor As Color
    Private ReadOnly _defaultAutoRedraw As Boolean
    Private ReadOnly _defaultPicturesOver As Boolean
    Private ReadOnly _defaultComboButtonMode As ShowComboButton
    Private ReadOnly _defaultMaxEditLength As Integer
    Private ReadOnly _defaultErrorCode As Integer
    Private ReadOnly _defaultErrorMessage As String
    Private ReadOnly _defaultEnterKeyBehavior As EnterKeyBehavior
    Private ReadOnly _defaultTabKeyBehavior As TabKeyBehavior
    Private ReadOnly _defaultExtendLastCol As Boolean
    Private ReadOnly _defaultEllipsis As Boolean
    Private ReadOnly _defaultWrapText As Boolean
    Private ReadOnly _initialDateFormat As DateFormat
    Private ReadOnly _defaultAutoSort As Boolean
    Private ReadOnly _defaultReorderMode As ReorderMode
    Private ReadOnly _defaultButtonLocked As Boolean
    Private ReadOnly _defaultThemeStyle As ThemeStyle
    Private ReadOnly _defaultThemeColor As ThemeColor
    Private ReadOnly _defaultThemeColorFrom As Color
    Private ReadOnly _defaultThemeColorTo As Color
    Private ReadOnly _defaultOwnerDraw As Boolean
    Private ReadOnly _defaultShowContextMenu As Boolean
    Private ReadOnly _defaultApplySelectionToImage As Boolean
    ''' <summary>
    ''' Colour of a border line that was given none; the Borders section of a file leaves it out.
    ''' </summary>
    Private ReadOnly _defaultCornerColor As Color
    Private ReadOnly _defaultAutoGenerateColumns As Boolean
    Private ReadOnly _defaultAllowAddRows As Boolean
    Private ReadOnly _defaultAllowDeleteRows As Boolean
    Private ReadOnly _defaultVirtualMode As Boolean
    Private ReadOnly _defaultDataSource As Object
    Private ReadOnly _defaultDataMember As String
    Private ReadOnly _defaultLargeIndicators As Boolean
    Private ReadOnly _defaultHeaderAutoText As HeaderAutoText
    Private ReadOnly _defaultHighlightHeaders As Boolean
    Private ReadOnly _defaultShowRowHeaders As Boolean
    Private ReadOnly _defaultShowErrors As Boolean
    Private ReadOnly _defaultShowToolTips As Boolean
    Private ReadOnly _defaultShowResizeTips As Boolean
    Private ReadOnly _defaultShowComments As Boolean
    Private ReadOnly _defaultAutoClipboard As Boolean
    Private ReadOnly _defaultShowSortIndicator As Boolean
    Private ReadOnly _defaultLocked As Boolean
    Private ReadOnly _defaultCellType As CellType
    Private ReadOnly _defaultLeftLine As LineStyle
    Private ReadOnly _defaultRightLine As LineStyle
    Private ReadOnly _defaultTopLine As LineStyle
    Private ReadOnly _defaultBottomLine As LineStyle
    Private ReadOnly _defaultHeaderLine As LineStyle
    Private ReadOnly _defaultFooterLine As LineStyle

#End Region

    ''' <summary>
    ''' The last step of New, once the window handle exists: starts the licence reminder timer.
    ''' ProcessTimerEvent counts its ticks, checks ValidateSerialNumber on every 400th one and
    ''' stops the timer once the key is valid. With one tick a second the check comes every 400
    ''' seconds.
    ''' </summary>
    Private Sub PrepareGrid()
        StartTimer(_hoverDelayCode, 1000)
    End Sub

End Class
