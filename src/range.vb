''' <summary>
''' Acts as a handle on a rectangular block of grid cells. Attach stores the grid and two corner
''' positions. Every other member passes all four indices, always in the order rowFrom, colFrom,
''' rowTo, colTo, to the matching grdView member. The formatting properties are write-only, so range
''' formats cannot be read back here, and IsMerged is the only query. Corners are kept exactly as
''' given, with no ordering or bounds check.
''' </summary>
Public Class Range

    Private grd As grdView
    ''' <summary>
    ''' The four corners are copied at Attach and never changed, so the handle keeps addressing the
    ''' same block even if the caller's variables change later.
    ''' </summary>
    Private rowFrom As Integer, colFrom As Integer
    Private rowTo As Integer, colTo As Integer

    ''' <summary>
    ''' The ByRef parameters are only read, and calling Attach again re-targets the handle to
    ''' another block or grid.
    ''' </summary>
    Friend Sub Attach(ByRef _grd As grdView, ByRef _rowFrom As Integer, ByRef _colFrom As Integer, ByRef _rowTo As Integer, ByRef _colTo As Integer)
        grd = _grd
        rowFrom = _rowFrom
        colFrom = _colFrom
        rowTo = _rowTo
        colTo = _colTo
    End Sub

    ''' <summary>
    ''' All the formatting setters through Locked are write-only, so a value set here cannot be read
    ''' back through Range.
    ''' </summary>
    Public WriteOnly Property Alignment() As TextAlignment
        Set(value As TextAlignment)
            grd.RangeAlignment(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property PictureAlignment() As PictureAlignment
        Set(value As PictureAlignment)
            grd.RangePictureAlignment(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property BackColor() As System.Drawing.Color
        Set(value As System.Drawing.Color)
            grd.RangeBackColor(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property ForeColor() As System.Drawing.Color
        Set(value As System.Drawing.Color)
            grd.RangeForeColor(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property Font() As System.Drawing.Font
        Set(value As System.Drawing.Font)
            grd.RangeFont(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property FontName() As String
        Set(value As String)
            grd.RangeFontName(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property FontSize() As Single
        Set(value As Single)
            grd.RangeFontSize(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property FontBold() As Boolean
        Set(value As Boolean)
            grd.RangeFontBold(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property FontItalic() As Boolean
        Set(value As Boolean)
            grd.RangeFontItalic(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property FontUnderline() As Boolean
        Set(value As Boolean)
            grd.RangeFontUnderline(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property FontStrikethrough() As Boolean
        Set(value As Boolean)
            grd.RangeFontStrikethrough(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property FormatString() As String
        Set(value As String)
            grd.RangeFormatString(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property WrapText() As Boolean
        Set(value As Boolean)
            grd.RangeWrapText(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    Public WriteOnly Property Locked() As Boolean
        Set(value As Boolean)
            grd.RangeLocked(rowFrom, colFrom, rowTo, colTo) = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new Borders on each call, bound with constant 3 and all four corners, whereas Row
    ''' and Column fill only their own index.
    ''' </summary>
    Public Function Borders(ByVal Border As CellBorders) As Borders
        Borders = New Borders
        Borders.Bind(grd, 3, rowFrom, colFrom, rowTo, colTo, Border)
    End Function

    Public ReadOnly Property IsMerged() As Boolean
        Get
            Return grd.RangeIsMerged(rowFrom, colFrom, rowTo, colTo)
        End Get
    End Property

    ''' <summary>
    ''' The name is written in square brackets, which VB allows for any identifier, and callers
    ''' still write r.Selected().
    ''' </summary>
    Public Sub [Selected]()
        grd.SelectRange(rowFrom, colFrom, rowTo, colTo)
    End Sub

    ''' <summary>
    ''' Clear, ClearFormats and ClearContents go to three separate grid methods, and grdView decides
    ''' what each one removes.
    ''' </summary>
    Public Sub Clear()
        grd.ClearRange(rowFrom, colFrom, rowTo, colTo)
    End Sub

    Public Sub ClearFormats()
        grd.ClearRangeFormats(rowFrom, colFrom, rowTo, colTo)
    End Sub

    Public Sub ClearContents()
        grd.ClearRangeContents(rowFrom, colFrom, rowTo, colTo)
    End Sub

    Public Sub Merge()
        grd.MergeRange(rowFrom, colFrom, rowTo, colTo)
    End Sub

    Public Sub UnMerge()
        grd.UnMergeRange(rowFrom, colFrom, rowTo, colTo)
    End Sub

    Public Sub Copy()
        grd.CopyRange(rowFrom, colFrom, rowTo, colTo)
    End Sub

    Public Sub Cut()
        grd.CutRange(rowFrom, colFrom, rowTo, colTo)
    End Sub

    ''' <summary>
    ''' Paste sends the stored block's corners as its only arguments, so the target area is this
    ''' block.
    ''' </summary>
    Public Sub Paste()
        grd.PasteRange(rowFrom, colFrom, rowTo, colTo)
    End Sub

End Class
