
Partial Public Class grdView
    Inherits Control

#Region " Print preview, page setup and print dialog "

    ''' <summary>
    ''' PageSetupDialog.LoadGridSettings sets it to 0 and its OK sets it to 1 after writing the
    ''' settings back; the preview redraws only after a 1.
    ''' </summary>
    Friend PageSetupApplied As Integer

    ''' <summary>Rows in the grid, fixed rows included (SaveFile's RowCount).</summary>
    Friend ReadOnly Property RowCount() As Integer
        Get
            Return _rowCount
        End Get
    End Property

    ''' <summary>Columns in the grid, fixed columns included (SaveFile's ColCount).</summary>
    Friend ReadOnly Property ColCount() As Integer
        Get
            Return _columnCount
        End Get
    End Property

    ''' <summary>Fixed (header) columns, the first data column's index (SaveFile's FixedCols).</summary>
    Friend ReadOnly Property FixedCols() As Integer
        Get
            Return _firstColumn
        End Get
    End Property

    ''' <summary>Page width in screen pixels, as PageCount last worked it out.</summary>
    Friend ReadOnly Property PageWidthPixels() As Integer
        Get
            Return _pageWidthPixels
        End Get
    End Property

    ''' <summary>Page height in screen pixels, as PageCount last worked it out.</summary>
    Friend ReadOnly Property PageHeightPixels() As Integer
        Get
            Return _pageHeightPixels
        End Get
    End Property

    ''' <summary>
    ''' The print preview's way in to the page renderer, which is Private with a Private enum:
    ''' output 1 draws for the preview, 2 for the printer.
    ''' </summary>
    Friend Sub DrawPrintPage(ByVal g As Graphics, ByVal page As Integer, ByVal zoomPercent As Integer, ByVal output As Integer)
        DrawPrintPage(g, page, zoomPercent, CType(output, BorderSides))
    End Sub

    ''' <summary>
    ''' Opens the print preview of this grid (modal). Its Print and Page Setup buttons show when
    ''' asked; a width or height of zero or less maximizes the window. With no page to show (no
    ''' printer, margins too large, ...: PageCount raises ErrorInfo with the reason) it opens nothing.
    ''' </summary>
    Public Sub PrintPreview(ByVal bShowPrintButton As Boolean, ByVal bShowPageSetupButton As Boolean, ByVal intLeft As Integer, ByVal intTop As Integer, ByVal intWidth As Integer, ByVal intHeight As Integer)
        If PageCount = 0 Then Exit Sub
        My.Forms.PrintPreviewForm.ShowForGrid(Me, bShowPrintButton, bShowPageSetupButton, intLeft, intTop, intWidth, intHeight)
        My.Forms.PrintPreviewForm.ShowDialog()
    End Sub

#End Region

End Class
