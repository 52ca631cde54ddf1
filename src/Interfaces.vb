Option Explicit On
Option Strict On
Option Infer On

#Region "Delegates"
''' <summary>
''' Every handler takes the sender and an event-args object, and NewRowNeeded is the only one that
''' uses plain EventArgs. ScrollEventHandler also exists in System.Windows.Forms, and inside this
''' namespace the declaration here is found first.
''' </summary>
Public Delegate Sub AfterMoveColumnEventHandler(ByVal sender As Object, ByVal e As AfterMoveColumnEventArgs)
Public Delegate Sub AfterMoveRowEventHandler(ByVal sender As Object, ByVal e As AfterMoveRowEventArgs)
Public Delegate Sub AfterRowColChangeEventHandler(ByVal sender As Object, ByVal e As AfterRowColChangeEventArgs)
Public Delegate Sub AfterSelectionChangeEventHandler(ByVal sender As Object, ByVal e As AfterSelectionChangeEventArgs)
Public Delegate Sub AfterSortEventHandler(ByVal sender As Object, ByVal e As AfterSortEventArgs)
Public Delegate Sub BeforeHyperlinkClickEventHandler(ByVal sender As Object, ByVal e As BeforeHyperlinkClickEventArgs)
Public Delegate Sub BeforeMoveColumnEventHandler(ByVal sender As Object, ByVal e As BeforeMoveColumnEventArgs)
Public Delegate Sub BeforeMoveRowEventHandler(ByVal sender As Object, ByVal e As BeforeMoveRowEventArgs)
Public Delegate Sub BeforeRowColChangeEventHandler(ByVal sender As Object, ByVal e As BeforeRowColChangeEventArgs)
Public Delegate Sub BeforeSelectionChangeEventHandler(ByVal sender As Object, ByVal e As BeforeSelectionChangeEventArgs)
Public Delegate Sub BeforeSortEventHandler(ByVal sender As Object, ByVal e As BeforeSortEventArgs)
Public Delegate Sub CellCancelEventHandler(ByVal sender As Object, ByVal e As CellCancelEventArgs)
Public Delegate Sub CellCommentTextNeededEventHandler(ByVal sender As Object, ByVal e As CellCommentTextNeededEventArgs)
Public Delegate Sub CellErrorTextNeededEventHandler(ByVal sender As Object, ByVal e As CellErrorTextNeededEventArgs)
Public Delegate Sub CellEventHandler(ByVal sender As Object, ByVal e As CellEventArgs)
Public Delegate Sub CellMouseEventHandler(ByVal sender As Object, ByVal e As CellMouseEventArgs)
Public Delegate Sub CellPaintingEventHandler(ByVal sender As Object, ByVal e As CellPaintingEventArgs)
Public Delegate Sub CellToolTipTextNeededEventHandler(ByVal sender As Object, ByVal e As CellToolTipTextNeededEventArgs)
Public Delegate Sub CellValueEventHandler(ByVal sender As Object, ByVal e As CellValueEventArgs)
Public Delegate Sub DataErrorEventHandler(ByVal sender As Object, ByVal e As DataErrorEventArgs)
Public Delegate Sub ErrorInfoEventHandler(ByVal sender As Object, ByVal e As ErrorInfoEventArgs)
Public Delegate Sub KeyEditEventHandler(ByVal sender As Object, ByVal e As KeyEditEventArgs)
Public Delegate Sub KeyPressEditEventHandler(ByVal sender As Object, ByVal e As KeyPressEditEventArgs)
Public Delegate Sub NewRowNeededEventHandler(ByVal sender As Object, ByVal e As EventArgs)
Public Delegate Sub RowCancelEventHandler(ByVal sender As Object, ByVal e As RowCancelEventArgs)
Public Delegate Sub RowErrorTextNeededEventHandler(ByVal sender As Object, ByVal e As RowErrorTextNeededEventArgs)
Public Delegate Sub RowEventHandler(ByVal sender As Object, ByVal e As RowEventArgs)
Public Delegate Sub ScrollEventHandler(ByVal sender As Object, ByVal e As ScrollEventArgs)
#End Region

''' <summary>
''' Cell horizontal and vertical alignment
''' </summary>
Public Enum TextAlignment
    ''' <summary>
    ''' Each value is horizontal * 3 + vertical, with Left, Center, Right as 0, 1, 2 and Top,
    ''' Center, Bottom as 0, 1, 2. RightCenter is 2 * 3 + 1 = 7.
    ''' </summary>
    LeftTop = 0
    LeftCenter = 1
    LeftBottom = 2
    CenterTop = 3
    CenterCenter = 4
    CenterBottom = 5
    RightTop = 6
    RightCenter = 7
    RightBottom = 8
End Enum

''' <summary>
''' Cell border lines
''' </summary>
Public Enum CellBorders
    ''' <summary>Adds borders to all sides of the cell range.</summary>
    Around = 0
    ''' <summary>Adds a border to the left side of the cell range.</summary>
    Left = 1
    ''' <summary>Adds a border to the top of the cell range.</summary>
    Top = 2
    ''' <summary>Adds a border to the right side of the cell range.</summary>
    Right = 3
    ''' <summary>Adds a border to the bottom of the cell range.</summary>
    Bottom = 4
    ''' <summary>Adds a diagonal line from the lower left corner of the cell range to the upper right corner.</summary>
    DiagonalUp = 5
    ''' <summary>Adds a diagonal line from the upper left corner of the cell range to the lower right corner.</summary>
    DiagonalDown = 6
    ''' <summary>Adds borders to all sides of the cell range, including the interior.</summary>
    Inside = 7
    ''' <summary>Adds borders to all of the interior vertical cell borders.</summary>
    InsideVertical = 8
    ''' <summary>Adds borders to all of the interior horizontal cell borders.</summary>
    InsideHorizontal = 9
End Enum

''' <summary>
''' Cell line style
''' </summary>
Public Enum LineStyle
    None = 0
    Thin = 1
    Thick = 2
    Dot = 3
End Enum

''' <summary>
''' Cell editor type
''' </summary>
Public Enum CellType
    TextBox = 0
    ComboBox = 1
    CheckBox = 2
    Calendar = 3
    Button = 4
    HyperLink = 5
End Enum

''' <summary>
''' If grid is sorteable, you can choose here the type of comparing
''' </summary>
Public Enum SortType
    ByString = 0
    ByStringNoCase = 1
    ByBoolean = 2
    ByDate = 3
    ByNumeric = 4
End Enum

''' <summary>
''' Sort order
''' </summary>
Public Enum SortOrder
    ''' <summary>
    ''' SortOrder, ScrollBars, SelectionMode and DropDownStyle share names with System.Windows.Forms
    ''' types. Inside this namespace these enums are found first, so the WinForms ones need full
    ''' qualification.
    ''' </summary>
    None = 0
    Ascending = 1
    Descending = 2
    Auto = 3
End Enum

''' <summary>
''' When user press Tab key
''' </summary>
Public Enum TabKeyBehavior
    ''' <summary>
    ''' NextCol and NextRow hold the same numbers here and in EnterKeyBehavior, and only the third
    ''' member differs.
    ''' </summary>
    NextCol = 0
    NextRow = 1
    StandardTab = 2
End Enum

''' <summary>
''' When user press Enter key
''' </summary>
Public Enum EnterKeyBehavior
    NextCol = 0
    NextRow = 1
    EnterKeyDefault = 2
End Enum

#Region "ResaizeMode, ReorderMode, SelectionMode"
''' <summary>
''' Both (3) equals Columns Or Rows, while BothUniform (4) is a separate value and not a bit
''' combination.
''' </summary>
Public Enum ResizeMode
    ''' <summary>
    ''' Prevents the resizing of columns and rows.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Enables the resizing of columns.
    ''' </summary>
    Columns = 1
    ''' <summary>
    ''' Enables the resizing of rows.
    ''' </summary>
    Rows = 2
    ''' <summary>
    ''' Enables the resizing of both columns and rows.
    ''' </summary>
    Both = 3
    ''' <summary>
    ''' Enables the uniform resizing of both columns and rows.
    ''' </summary>
    BothUniform = 4
End Enum

''' <summary>
''' Rows and Columns are numbered the other way round from ResizeMode, so casting a value between
''' the two enums swaps its meaning.
''' </summary>
Public Enum ReorderMode
    ''' <summary>
    ''' Prevents the reordering of columns and rows.
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Enables the reordering of rows
    ''' </summary>
    Rows = 1
    ''' <summary>
    ''' Enables the reordering of columns.
    ''' </summary>
    Columns = 2
    ''' <summary>
    ''' Enables the reordering of both columns and rows.
    ''' </summary>
    Both = 3
End Enum

''' <summary>
''' Selection mode
''' </summary>
Public Enum SelectionMode
    ''' <summary>
    ''' Cells selection
    ''' </summary>
    Free = 0
    ''' <summary>
    ''' Row selection
    ''' </summary>
    ByRow = 1
    ''' <summary>
    ''' Column selection
    ''' </summary>
    ByColumn = 2
    ''' <summary>
    ''' Multiple rows selection
    ''' </summary>
    ListBox = 3
End Enum
#End Region

''' <summary>
''' When to show combobox button
''' </summary>
Public Enum ShowComboButton
    Focus = 0
    Editing = 1
    MouseMove = 2
End Enum

''' <summary>
''' Highlight mode
''' </summary>
Public Enum HighLightMode
    Never = 0
    Always = 1
End Enum

''' <summary>
''' Active cell focus rect
''' </summary>
Public Enum FocusRectMode
    ''' <summary>
    ''' Disabled
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Draws a frame on active cell
    ''' </summary>
    ByCell = 1
    ''' <summary>
    ''' Draws a frame on active row
    ''' </summary>
    ByRow = 2
End Enum

''' <summary>
''' Scroll bars style
''' </summary>
Public Enum ScrollBarStyle
    Classic = 0
    Flat = 1
    Themed = 2
End Enum

''' <summary>
''' Decimal separator
''' </summary>
Public Enum DecimalSeparator
    ''' <summary>
    ''' System is 2 here but 3 in DateSeparator, so the two enums do not match by number.
    ''' MaskedEditControl.DecimalSeparator is a String and does not use this enum.
    ''' </summary>
    Dot = 0
    Comma = 1
    System = 2
End Enum

''' <summary>
''' Input mask of the edit box
''' </summary>
Public Enum EditMask
    ''' <summary>
    ''' Inside MaskedEditControl the name EditMask refers to its property, which is why the designer
    ''' code writes this enum as RenteTia.EditMask.
    ''' </summary>
    Any = 0
    Numeric = 1
    PositiveNumeric = 2
    Integers = 3
    PositiveIntegers = 4
    Letter = 5
    LetterNumeric = 6
    Upper = 7
    UpperNumeric = 8
    Lower = 9
    LowerNumeric = 10
    ChqNo = 11
End Enum

''' <summary>
''' Filling cell with pictures
''' </summary>
Public Enum PictureAlignment
    ''' <summary>
    ''' Values 0 to 8 line up one-to-one with TextAlignment. Stretch (9) has no TextAlignment
    ''' counterpart.
    ''' </summary>
    LeftTop = 0      ' Upper-left corner
    LeftCenter = 1      ' Left
    LeftBottom = 2      ' Lower-left corner
    CenterTop = 3      ' Top
    CenterCenter = 4      ' Center
    CenterBottom = 5      ' Bottom
    RightTop = 6      ' Upper-right corner
    RightCenter = 7      ' Right
    RightBottom = 8      ' Lower-right corner
    Stretch = 9      ' Stretches the picture to fill the cell.
End Enum

''' <summary>
''' Grid's main borders type
''' </summary>
Public Enum GridBorderStyle
    None = 0
    FixedSingle = 1
    Fixed3D = 2
End Enum

''' <summary>
''' Grid lines
''' </summary>
Public Enum GridLines
    ''' <summary>
    ''' There is no Flags attribute, but Both (3) equals Horizontal Or Vertical, so a bitwise And
    ''' test against 1 or 2 also matches Both.
    ''' </summary>
    None = 0
    Horizontal = 1
    Vertical = 2
    Both = 3
End Enum

''' <summary>
''' Automatic first row/col text
''' </summary>
Public Enum HeaderAutoText
    ''' <summary>
    ''' As in GridLines, Both (3) equals RowHeader Or ColHeader.
    ''' </summary>
    None = 0
    RowHeader = 1
    ColHeader = 2
    Both = 3
End Enum

''' <summary>
''' Used in scroll bars, scrolling types
''' </summary>
Public Enum ScrollBars
    ''' <summary>
    ''' As in GridLines, Both (3) equals Horizontal Or Vertical.
    ''' </summary>
    None = 0
    Horizontal = 1
    Vertical = 2
    Both = 3
End Enum

''' <summary>
''' Themes styles
''' </summary>
Public Enum ThemeStyle
    Flat = 0
    Light3D = 1
    Windows = 2
    Office = 3
End Enum
Public Enum ThemeColor
    Blue = 0
    Silver = 1
    Olive = 2
    Visual2005 = 3
    CustomColor = 4
End Enum
Public Enum DropDownStyle
    DropDown = 0
    DropDownList = 1
End Enum
Public Enum DateStyle
    flexDate = 0
    flexTime = 1
    flexDateTime = 2
End Enum
Public Enum DateFormat
    YMD = 0
    MDY = 1
    DMY = 2
End Enum
Public Enum DateSeparator
    Dash = 0
    Slash = 1
    Dot = 2
    System = 3
End Enum
