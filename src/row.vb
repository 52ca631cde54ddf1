''' <summary>
''' Acts as a handle on one grid row. It keeps a grdView reference and a row index, and each member
''' forwards that index to the matching Row* member, AutoFitRow, or a new Borders bound to the row.
''' Most properties read and write, but Position is write-only and IsVisible is read-only. Nothing
''' is cached, so reads return the grid's current values. Attach must run before any other member
''' because grd starts as Nothing.
''' </summary>
Public Class Row

    Private grd As grdView
    ''' <summary>
    ''' Copied once at Attach, so the handle addresses a fixed row index rather than tracking a
    ''' particular row.
    ''' </summary>
    Private rowIndex As Integer

    ''' <summary>
    ''' _row is only read, so passing it ByRef leaves the caller's variable untouched, and a second
    ''' Attach call re-targets the handle.
    ''' </summary>
    Friend Sub Attach(ByRef _grd As grdView, ByRef _row As Integer)
        grd = _grd
        rowIndex = _row
    End Sub

    Public Property Height() As Integer
        Get
            Return grd.RowHeight(rowIndex)
        End Get
        Set(value As Integer)
            grd.RowHeight(rowIndex) = value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return grd.RowHidden(rowIndex)
        End Get
        Set(value As Boolean)
            grd.RowHidden(rowIndex) = value
        End Set
    End Property

    Public Property Locked() As Boolean
        Get
            Return grd.RowLocked(rowIndex)
        End Get
        Set(value As Boolean)
            grd.RowLocked(rowIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' ErrorText and Tag are forwarded as strings without trimming or checks, so Nothing or empty
    ''' text reaches grdView as given.
    ''' </summary>
    Public Property ErrorText() As String
        Get
            Return grd.RowErrorText(rowIndex)
        End Get
        Set(value As String)
            grd.RowErrorText(rowIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Typed String rather than Object, so only text can be attached to a row through this
    ''' property.
    ''' </summary>
    Public Property Tag() As String
        Get
            Return grd.RowTag(rowIndex)
        End Get
        Set(value As String)
            grd.RowTag(rowIndex) = value
        End Set
    End Property

    Public Property Alignment() As TextAlignment
        Get
            Return grd.RowAlignment(rowIndex)
        End Get
        Set(value As TextAlignment)
            grd.RowAlignment(rowIndex) = value
        End Set
    End Property

    Public Property PictureAlignment() As PictureAlignment
        Get
            Return grd.RowPictureAlignment(rowIndex)
        End Get
        Set(value As PictureAlignment)
            grd.RowPictureAlignment(rowIndex) = value
        End Set
    End Property

    Public Property BackColor() As System.Drawing.Color
        Get
            Return grd.RowBackColor(rowIndex)
        End Get
        Set(value As System.Drawing.Color)
            grd.RowBackColor(rowIndex) = value
        End Set
    End Property

    Public Property ForeColor() As System.Drawing.Color
        Get
            Return grd.RowForeColor(rowIndex)
        End Get
        Set(value As System.Drawing.Color)
            grd.RowForeColor(rowIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Font and the separate FontName, FontSize and style flags each go to their own grid property,
    ''' and this class does nothing to keep them consistent.
    ''' </summary>
    Public Property Font() As System.Drawing.Font
        Get
            Return grd.RowFont(rowIndex)
        End Get
        Set(value As System.Drawing.Font)
            grd.RowFont(rowIndex) = value
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return grd.RowFontName(rowIndex)
        End Get
        Set(value As String)
            grd.RowFontName(rowIndex) = value
        End Set
    End Property

    Public Property FontSize() As Single
        Get
            Return grd.RowFontSize(rowIndex)
        End Get
        Set(value As Single)
            grd.RowFontSize(rowIndex) = value
        End Set
    End Property

    Public Property FontBold() As Boolean
        Get
            Return grd.RowFontBold(rowIndex)
        End Get
        Set(value As Boolean)
            grd.RowFontBold(rowIndex) = value
        End Set
    End Property

    Public Property FontItalic() As Boolean
        Get
            Return grd.RowFontItalic(rowIndex)
        End Get
        Set(value As Boolean)
            grd.RowFontItalic(rowIndex) = value
        End Set
    End Property

    Public Property FontUnderline() As Boolean
        Get
            Return grd.RowFontUnderline(rowIndex)
        End Get
        Set(value As Boolean)
            grd.RowFontUnderline(rowIndex) = value
        End Set
    End Property

    Public Property FontStrikethrough() As Boolean
        Get
            Return grd.RowFontStrikethrough(rowIndex)
        End Get
        Set(value As Boolean)
            grd.RowFontStrikethrough(rowIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' The new position cannot be read back through the handle, and this setter leaves rowIndex
    ''' unchanged.
    ''' </summary>
    Public WriteOnly Property Position() As Integer
        Set(value As Integer)
            grd.RowPosition(rowIndex) = value
        End Set
    End Property

    Public ReadOnly Property IsVisible() As Boolean
        Get
            Return grd.RowIsVisible(rowIndex)
        End Get
    End Property

    Public Property WrapText() As Boolean
        Get
            Return grd.RowWrapText(rowIndex)
        End Get
        Set(value As Boolean)
            grd.RowWrapText(rowIndex) = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a new Borders on each call, passing constant 1, the row index in the third slot, and
    ''' zeros for the column and end slots.
    ''' </summary>
    Public Function Borders(ByVal Border As CellBorders) As Borders
        Borders = New Borders
        Borders.Bind(grd, 1, rowIndex, 0, 0, 0, Border)
    End Function

    ''' <summary>
    ''' grdView.AutoFitRow does the sizing, and Height read afterwards reports whatever the grid
    ''' then holds.
    ''' </summary>
    Public Sub AutoFit()
        grd.AutoFitRow(rowIndex)
    End Sub
End Class
