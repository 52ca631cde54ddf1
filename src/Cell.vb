''' <summary>
''' One cell of a grid, as grdView.Cell and ActiveCell hand it out. It holds only the grid and the
''' cell's row and column, so every property goes to the grid live and nothing is cached.
''' </summary>
Public Class Cell

    ''' <summary>
    ''' grd is Nothing until Bind runs, and every property dereferences it, so a Cell must be bound
    ''' before any member is used.
    ''' </summary>
    Private grd As grdView
    ''' <summary>
    ''' The row and column go to the grid unchanged, so any range check or index mapping is left to
    ''' the grid members called below.
    ''' </summary>
    Private row As Integer
    Private col As Integer

    ''' <summary>
    ''' Bind overwrites all three fields, so calling it again points the same object at another
    ''' cell.
    ''' </summary>
    Friend Sub Bind(ByVal _grd As grdView, ByVal _row As Integer, ByVal _col As Integer)
        grd = _grd
        row = _row
        col = _col
    End Sub

    ''' <summary>
    ''' Value reads and writes grd.Items directly, so a read right after a write returns whatever
    ''' the grid now stores, not a copy kept here.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return grd.Items(row, col)
        End Get
        Set(value As Object)
            grd.Items(row, col) = value
        End Set
    End Property

    Public Property IndentLevel() As Integer
        Get
            Return grd.IndentLevel(row, col)
        End Get
        Set(value As Integer)
            grd.IndentLevel(row, col) = value
        End Set
    End Property

    ''' <summary>
    ''' Alignment maps to the grid's TextBoxAlignment, while PictureAlignment below maps to
    ''' PictureBoxAlignment, and the two are separate settings.
    ''' </summary>
    Public Property Alignment() As TextAlignment
        Get
            Return grd.TextBoxAlignment(row, col)
        End Get
        Set(value As TextAlignment)
            grd.TextBoxAlignment(row, col) = value
        End Set
    End Property

    Public Property PictureAlignment() As PictureAlignment
        Get
            Return grd.PictureBoxAlignment(row, col)
        End Get
        Set(value As PictureAlignment)
            grd.PictureBoxAlignment(row, col) = value
        End Set
    End Property

    Public Property BackColor() As System.Drawing.Color
        Get
            Return grd.TextBoxBackColor(row, col)
        End Get
        Set(value As System.Drawing.Color)
            grd.TextBoxBackColor(row, col) = value
        End Set
    End Property

    Public Property ForeColor() As System.Drawing.Color
        Get
            Return grd.TextBoxForeColor(row, col)
        End Get
        Set(value As System.Drawing.Color)
            grd.TextBoxForeColor(row, col) = value
        End Set
    End Property

    ''' <summary>
    ''' Font replaces the whole font. FontName, FontSize and the style flags below each go to their
    ''' own grid member, one attribute at a time.
    ''' </summary>
    Public Property Font() As System.Drawing.Font
        Get
            Return grd.TextBoxFont(row, col)
        End Get
        Set(value As System.Drawing.Font)
            grd.TextBoxFont(row, col) = value
        End Set
    End Property

    Public Property FontName() As String
        Get
            Return grd.TextBoxFontFamily(row, col)
        End Get
        Set(value As String)
            grd.TextBoxFontFamily(row, col) = value
        End Set
    End Property

    Public Property FontSize() As Single
        Get
            Return grd.TextBoxFontSize(row, col)
        End Get
        Set(value As Single)
            grd.TextBoxFontSize(row, col) = value
        End Set
    End Property

    Public Property FontBold() As Boolean
        Get
            Return grd.TextBoxFontBold(row, col)
        End Get
        Set(value As Boolean)
            grd.TextBoxFontBold(row, col) = value
        End Set
    End Property

    Public Property FontItalic() As Boolean
        Get
            Return grd.TextBoxFontItalic(row, col)
        End Get
        Set(value As Boolean)
            grd.TextBoxFontItalic(row, col) = value
        End Set
    End Property

    ''' <summary>
    ''' The public names differ from the grid's here: underline maps to TextBoxFontUnderSingleline,
    ''' and strikethrough below maps to TextBoxFontStrikeOut.
    ''' </summary>
    Public Property FontUnderline() As Boolean
        Get
            Return grd.TextBoxFontUnderSingleline(row, col)
        End Get
        Set(value As Boolean)
            grd.TextBoxFontUnderSingleline(row, col) = value
        End Set
    End Property

    Public Property FontStrikethrough() As Boolean
        Get
            Return grd.TextBoxFontStrikeOut(row, col)
        End Get
        Set(value As Boolean)
            grd.TextBoxFontStrikeOut(row, col) = value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so a cell's type cannot be changed through Cell. The value is read from
    ''' TextBoxType on every access.
    ''' </summary>
    Public ReadOnly Property CellType() As CellType
        Get
            Return grd.TextBoxType(row, col)
        End Get
    End Property

End Class
