''' <summary>
''' Acts as a lightweight handle on one grid column. It keeps a grdView reference and a column
''' index, and every member forwards that index to the matching Column* member or AutoFitColumn on
''' the grid. No values are cached, so each read reflects the grid's current state and each write
''' lands at once. Attach must be called first, since grd is Nothing until then. Borders builds a
''' fresh Borders object bound to the same grid and index.
''' </summary>
Public Class Column

    ''' <summary>
    ''' Other handles attached to the same grid share this reference, so a change made through one
    ''' handle is visible through the others.
    ''' </summary>
    Private grd As grdView
    ''' <summary>
    ''' Copied at Attach and never updated here, so the handle addresses a fixed index rather than
    ''' tracking a particular column.
    ''' </summary>
    Private col As Integer

    ''' <summary>
    ''' Both parameters are only read, so ByRef changes nothing for the caller. Calling Attach again
    ''' re-targets the same handle.
    ''' </summary>
    Friend Sub Attach(ByRef _grd As grdView, ByRef _col As Integer)
        grd = _grd
        col = _col
    End Sub

    ''' <summary>
    ''' Like the other read/write properties below, get and set pass straight through with no range
    ''' or null check on col or value. Any validation happens in grdView.
    ''' </summary>
    Public Property Width() As Integer
        Get
            Return grd.ColumnWidth(col)
        End Get
        Set(value As Integer)
            grd.ColumnWidth(col) = value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return grd.ColumnHidden(col)
        End Get
        Set(value As Boolean)
            grd.ColumnHidden(col) = value
        End Set
    End Property

    Public Property Alignment() As TextAlignment
        Get
            Return grd.ColumnAlignment(col)
        End Get
        Set(value As TextAlignment)
            grd.ColumnAlignment(col) = value
        End Set
    End Property

    Public Property FixedAlignment() As TextAlignment
        Get
            Return grd.ColumnFixedAlignment(col)
        End Get
        Set(value As TextAlignment)
            grd.ColumnFixedAlignment(col) = value
        End Set
    End Property

    Public Property PictureAlignment() As PictureAlignment
        Get
            Return grd.ColumnPictureAlignment(col)
        End Get
        Set(value As PictureAlignment)
            grd.ColumnPictureAlignment(col) = value
        End Set
    End Property

    Public Property BackColor() As System.Drawing.Color
        Get
            Return grd.ColumnBackColor(col)
        End Get
        Set(value As System.Drawing.Color)
            grd.ColumnBackColor(col) = value
        End Set
    End Property

    Public Property ForeColor() As System.Drawing.Color
        Get
            Return grd.ColumnForeColor(col)
        End Get
        Set(value As System.Drawing.Color)
            grd.ColumnForeColor(col) = value
        End Set
    End Property

    ''' <summary>
    ''' Font and the FontName, FontSize and style flags below each go to a separate grid property,
    ''' and this class does not keep them in step with one another.
    ''' </summary>
    Public Property Font() As System.Drawing.Font
        Get
            Return grd.ColumnFont(col)
        End Get
        Set(value As System.Drawing.Font)
            grd.ColumnFont(col) = value
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return grd.ColumnFontName(col)
        End Get
        Set(value As String)
            grd.ColumnFontName(col) = value
        End Set
    End Property

    Public Property FontSize() As Single
        Get
            Return grd.ColumnFontSize(col)
        End Get
        Set(value As Single)
            grd.ColumnFontSize(col) = value
        End Set
    End Property

    Public Property FontBold() As Boolean
        Get
            Return grd.ColumnFontBold(col)
        End Get
        Set(value As Boolean)
            grd.ColumnFontBold(col) = value
        End Set
    End Property

    Public Property FontItalic() As Boolean
        Get
            Return grd.ColumnFontItalic(col)
        End Get
        Set(value As Boolean)
            grd.ColumnFontItalic(col) = value
        End Set
    End Property

    Public Property FontUnderline() As Boolean
        Get
            Return grd.ColumnFontUnderline(col)
        End Get
        Set(value As Boolean)
            grd.ColumnFontUnderline(col) = value
        End Set
    End Property

    Public Property FontStrikethrough() As Boolean
        Get
            Return grd.ColumnFontStrikethrough(col)
        End Get
        Set(value As Boolean)
            grd.ColumnFontStrikethrough(col) = value
        End Set
    End Property

    Public Property CellType() As CellType
        Get
            Return grd.ColumnCellType(col)
        End Get
        Set(value As CellType)
            grd.ColumnCellType(col) = value
        End Set
    End Property

    Public Property DateStyle() As DateStyle
        Get
            Return grd.ColumnDateStyle(col)
        End Get
        Set(value As DateStyle)
            grd.ColumnDateStyle(col) = value
        End Set
    End Property

    Public Property EditMask() As EditMask
        Get
            Return grd.ColumnEditMask(col)
        End Get
        Set(value As EditMask)
            grd.ColumnEditMask(col) = value
        End Set
    End Property

    Public Property FormatString() As String
        Get
            Return grd.ColumnFormatString(col)
        End Get
        Set(value As String)
            grd.ColumnFormatString(col) = value
        End Set
    End Property

    ''' <summary>
    ''' Typed Short, so values outside -32768 to 32767 cannot be passed through this property.
    ''' </summary>
    Public Property DecimalLength() As Short
        Get
            Return grd.ColumnDecimalLength(col)
        End Get
        Set(value As Short)
            grd.ColumnDecimalLength(col) = value
        End Set
    End Property

    Public Property MaxLength() As Integer
        Get
            Return grd.ColumnMaxLength(col)
        End Get
        Set(value As Integer)
            grd.ColumnMaxLength(col) = value
        End Set
    End Property

    Public Property WrapText() As Boolean
        Get
            Return grd.ColumnWrapText(col)
        End Get
        Set(value As Boolean)
            grd.ColumnWrapText(col) = value
        End Set
    End Property

    Public Property Locked() As Boolean
        Get
            Return grd.ColumnLocked(col)
        End Get
        Set(value As Boolean)
            grd.ColumnLocked(col) = value
        End Set
    End Property

    ''' <summary>
    ''' Each call allocates and binds a new Borders with nothing cached, so two calls give two
    ''' objects over the same column.
    ''' </summary>
    Public Function Borders(ByVal Border As CellBorders) As Borders
        Borders = New Borders
        ' Each handle class passes its own constant as the second argument: 1 in Row, 2 here, 3 in
        ' Range, 4 in Selection. Each fills only the slots it needs, and here the column index
        ' goes in the fourth slot while the row slots stay 0.
        Borders.Bind(grd, 2, 0, col, 0, 0, Border)
    End Function

    Public Property SortType() As SortType
        Get
            Return grd.ColumnSortType(col)
        End Get
        Set(value As SortType)
            grd.ColumnSortType(col) = value
        End Set
    End Property

    ''' <summary>
    ''' The handle offers no way to read the position back, and it keeps using the same col
    ''' afterwards.
    ''' </summary>
    Public WriteOnly Property Position() As Integer
        Set(value As Integer)
            grd.ColumnPosition(col) = value
        End Set
    End Property

    ''' <summary>
    ''' Kept separate from Hidden: the two forward to different grid members, and this class does
    ''' not derive one from the other.
    ''' </summary>
    Public ReadOnly Property IsVisible() As Boolean
        Get
            Return grd.ColumnIsVisible(col)
        End Get
    End Property

    Public Property DataPropertyName() As String
        Get
            Return grd.ColumnDataPropertyName(col)
        End Get
        Set(value As String)
            grd.ColumnDataPropertyName(col) = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return grd.ColumnName(col)
        End Get
        Set(value As String)
            grd.ColumnName(col) = value
        End Set
    End Property

    Public Property ImageIndex() As Integer
        Get
            Return grd.ColumnImageIndex(col)
        End Get
        Set(value As Integer)
            grd.ColumnImageIndex(col) = value
        End Set
    End Property

    ''' <summary>
    ''' grdView.AutoFitColumn does the sizing, and Width read afterwards returns whatever the grid
    ''' then holds.
    ''' </summary>
    Public Sub AutoFit()
        grd.AutoFitColumn(col)
    End Sub

    Public Property ButtonLocked() As Boolean
        Get
            Return grd.ColumnButtonLocked(col)
        End Get
        Set(value As Boolean)
            grd.ColumnButtonLocked(col) = value
        End Set
    End Property
End Class
