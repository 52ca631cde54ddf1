' Prints a chosen range of the grid's pages and scrolls the grid to pixel offsets. PrintPages
' configures a new PrintDocument from the stored printer name, paper size, orientation and
' document name. It then records screen and printer DPI in fields, stores the page range in
' _firstPage, _lastPage and _currentPage, and starts printing. HandlePrintPage reads those fields
' on each PrintPage event, draws the current page through DrawPrintPage and advances until
' _lastPage is passed. ApplyThemeColors maps _themeColor to the fill and border colors.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class grdView
    Inherits System.Windows.Forms.Control

#Region "Variables"

    Private _themeColor As ThemeColor
    Private _paperSize As PaperSize
    Private _landscape As Boolean
    Private _documentName As String
    Private _printerName As String
    Private _pageWidthPixels As Integer
    Private _pageHeightPixels As Integer
    Private _screenDpiX As Single
    Private _screenDpiY As Single
    Private _printerDpiX As Single
    Private _printerDpiY As Single
    Private _physicalWidth As Integer
    Private _physicalHeight As Integer
    Private _firstPage As Integer
    Private _lastPage As Integer
    Private _currentPage As Integer
#End Region

#Region "Functions"
    ''' <summary>
    ''' Only the four listed themes change anything; any other value leaves _fillColor and
    ''' _borderColor as they were. The fill is identical in every case, so the theme only affects
    ''' the border.
    ''' </summary>
    Private Sub ApplyThemeColors()
        Select Case _themeColor
            Case RenteTia.ThemeColor.Blue
                _fillColor = System.Drawing.Color.FromArgb(244, 249, 251)
                _borderColor = System.Drawing.Color.FromArgb(191, 204, 221)
            Case RenteTia.ThemeColor.Silver
                _fillColor = System.Drawing.Color.FromArgb(244, 249, 251)
                _borderColor = System.Drawing.Color.FromArgb(194, 194, 201)
            Case RenteTia.ThemeColor.Olive
                _fillColor = System.Drawing.Color.FromArgb(244, 249, 251)
                _borderColor = System.Drawing.Color.FromArgb(198, 210, 181)
            Case RenteTia.ThemeColor.Visual2005
                _fillColor = System.Drawing.Color.FromArgb(244, 249, 251)
                _borderColor = System.Drawing.Color.FromArgb(180, 186, 160)
        End Select

    End Sub

    ''' <summary>
    ''' Picks the first column index whose _columnMaximums entry reaches offset; with maximums 80,
    ''' 160, 240 and offset 100, index 1 is chosen. If no entry reaches offset, or horizontal
    ''' scrolling is off, the bar keeps its value.
    ''' </summary>
    Private Sub ScrollColumnToOffset(ByVal offset As Integer)
        Dim GridX As Integer

        If HorizontalScrollEnabled Then
            For GridX = 0 To _horizontalScrollBar.Maxinum
                If _columnMaximums(GridX) >= offset Then
                    _horizontalScrollBar.Value = GridX
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same search as ScrollColumnToOffset, run over _scrollRowMap for the vertical bar.
    ''' </summary>
    Private Sub ScrollRowToOffset(ByVal offset As Integer)
        Dim GridX As Integer

        If VerticalScrollEnabled Then
            For GridX = 0 To _verticalScrollBar.Maxinum
                If _scrollRowMap(GridX) >= offset Then
                    _verticalScrollBar.Value = GridX
                    Exit For
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Ends without printing if the serial check fails (after a message box) or the printer is
    ''' invalid. A paper kind the printer lacks ends it through the ErrorInfo event instead.
    ''' </summary>
    Friend Sub PrintPages(ByVal firstPage As Integer, ByVal lastPage As Integer, ByVal copies As Short, Optional ByVal collate As Boolean = False)
        Dim printDoc As New System.Drawing.Printing.PrintDocument

        Dim pageWidthInches As Single
        Dim pageHeightInches As Single
        Dim hdc As Integer
        Dim pdPrinter As New System.Drawing.Printing.PaperSize
        Dim printerGraphics As System.Drawing.Graphics

        If ValidateSerialNumber() = False Then
            MsgBox("Printing functionality is unavailable in the trial version.", MsgBoxStyle.Exclamation, "Warning")
            Exit Sub
        End If


        printDoc.PrinterSettings.PrinterName = _printerName

        If printDoc.PrinterSettings.IsValid = False Then
            Exit Sub
        End If

        printDoc.PrinterSettings.Copies = copies
        printDoc.PrinterSettings.Collate = collate
        printDoc.DocumentName = _documentName
        printDoc.DefaultPageSettings.Landscape = _landscape

        ' PaperSize dimensions are in hundredths of an inch, so dividing by 100 gives inches, and
        ' landscape swaps them. For example, 850 by 1100 gives 8.5 by 11 inches in portrait and 11
        ' by 8.5 in landscape.
        If _paperSize.Kind = PaperKind.Custom Then
            printDoc.DefaultPageSettings.PaperSize = New System.Drawing.Printing.PaperSize(_paperSize.PaperName, _paperSize.Width, _paperSize.Height)
            If _landscape = False Then
                pageWidthInches = _paperSize.Width / 100
                pageHeightInches = _paperSize.Height / 100
            Else
                pageWidthInches = _paperSize.Height / 100
                pageHeightInches = _paperSize.Width / 100
            End If
        Else
            ' After the loop, pdPrinter is the last size examined when nothing matched, which is
            ' why the kind is tested again below.
            For Each pdPrinter In printDoc.PrinterSettings.PaperSizes
                If pdPrinter.Kind = _paperSize.Kind Then Exit For
            Next

            If pdPrinter.Kind <> _paperSize.Kind Then
                _errorCode = 613
                _errorMessage = GetErrorMessage(_errorCode)
                RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))
                Exit Sub
            Else
                printDoc.DefaultPageSettings.PaperSize = pdPrinter
                If _landscape = False Then
                    pageWidthInches = pdPrinter.Width / 100
                    pageHeightInches = pdPrinter.Height / 100
                Else
                    pageWidthInches = pdPrinter.Height / 100
                    pageHeightInches = pdPrinter.Width / 100
                End If
            End If
        End If
        Using screenGraphics As System.Drawing.Graphics = CreateGraphics()
            _screenDpiX = screenGraphics.DpiX
            _screenDpiY = screenGraphics.DpiY
        End Using
        printerGraphics = printDoc.PrinterSettings.CreateMeasurementGraphics()
        _printerDpiX = printerGraphics.DpiX
        _printerDpiY = printerGraphics.DpiY
        ' On the measurement device context, the window extent is the page size in pixels and the
        ' viewport extent is the page in printer dots. For example, 8.5 inches at 600 DPI gives
        ' 5100. The handle must be released before the graphics object is disposed.
        hdc = printerGraphics.GetHdc()
        _physicalWidth = GetDeviceCaps(hdc, 112)
        _physicalHeight = GetDeviceCaps(hdc, 113)
        SetMapMode(hdc, 8)
        SetWindowExtEx(hdc, _pageWidthPixels, _pageHeightPixels, 0)
        SetViewportExtEx(hdc, CInt(pageWidthInches * _printerDpiX), CInt(pageHeightInches * _printerDpiY), 0)
        printerGraphics.ReleaseHdc(hdc)
        printerGraphics.Dispose()
        ' The page fields must be set before Print, because the PrintPage handler reads them while
        ' printing runs.
        AddHandler printDoc.PrintPage, AddressOf HandlePrintPage
        _firstPage = firstPage
        _lastPage = lastPage
        _currentPage = firstPage
        printDoc.Print()
    End Sub
    ''' <summary>
    ''' Draws one page per event. With pages 2 to 3, the first call draws page 2 and sets current to
    ''' 3 with more pages. The second call draws page 3, reaches 4, which exceeds 3, and stops. Even
    ''' when firstPage exceeds lastPage, one page is printed.
    ''' </summary>
    Private Sub HandlePrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        DrawPrintPage(e.Graphics, _currentPage, 100, 2)
        _currentPage = _currentPage + 1
        If _currentPage > _lastPage Then
            e.HasMorePages = False
        Else
            e.HasMorePages = True
        End If
    End Sub
#End Region

End Class
