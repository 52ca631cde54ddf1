' Lays out a grid for printing. PageCount checks the printer and paper, converts the paper size
' and margins to screen pixels, and splits the chosen rows and columns into pages, whose row and
' column ranges it records in _pageBounds. The range and margin properties check values before
' PageCount reads them, while the header and footer properties only hold text, fonts and images.
' PageCount should be read after the range, margin, paper, scale and title settings are in place,
' because it caps or overwrites several of them as it runs. The rest declares the private
' enumerations and value structures of the partial grdView class.
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Management
Partial Public Class grdView
    Inherits System.Windows.Forms.Control

#Region " Printing Variables "
    ''' <summary>
    ''' Set by PageCount to pagesAcross times pagesDown. An early return leaves the value from the
    ''' last completed layout.
    ''' </summary>
    Private _totalPages As Integer
    ''' <summary>
    ''' The top, bottom, left and right margins are in centimeters. PageCount turns a margin into
    ''' pixels by multiplying by 10, dividing by 25.4 and multiplying by the screen DPI. It also
    ''' compares margins with paper sizes converted from hundredths of an inch to centimeters.
    ''' </summary>
    Private _topMargin As Single
    ''' <summary>
    ''' _footerMargin and _headerMargin are kept non-negative by their setters; PageCount does not
    ''' read either one.
    ''' </summary>
    Private _footerMargin As Single
    Private _headerMargin As Single
    Private _rightMargin As Single
    Private _leftMargin As Single
    Private _bottomMargin As Single
    ''' <summary>
    ''' One entry per page, filled by PageCount. Left and Right hold the first and last column index
    ''' of the page, and Top and Bottom its first and last row index, not pixel positions.
    ''' </summary>
    Private _pageBounds() As modWin32API.Rect
    ''' <summary>
    ''' _printColumnsFrom and _printColumnsTo hold the first and last column to print. A value of 0
    ''' means from _firstColumn or to the last column, and PageCount treats a value outside that
    ''' span the same way.
    ''' </summary>
    Private _printColumnsTo As Integer
    Private _printColumnsFrom As Integer
    ''' <summary>
    ''' _printRowsFrom and _printRowsTo are the first and last row to print; 0 means from _firstRow or
    ''' to the last data row.
    ''' </summary>
    Private _printRowsTo As Integer
    ''' <summary>
    ''' The setters accept only values from 0 to one below the data row count. PageCount clears both
    ''' fields when no data rows follow the fixed rows.
    ''' </summary>
    Private _printRowsFrom As Integer
    ''' <summary>
    ''' Text, font and image for each of the six header and footer slots. In this file, only their
    ''' own properties read or write them.
    ''' </summary>
    Private _centerHeaderFont As Font
    Private _centerHeaderText As String
    Private _centerHeaderImage As Image
    Private _rightHeaderFont As Font
    Private _rightHeaderText As String
    Private _rightHeaderImage As Image
    Private _leftFooterFont As Font
    Private _leftFooterText As String
    Private _leftFooterImage As Image
    Private _rightFooterFont As Font
    Private _rightFooterText As String
    Private _rightFooterImage As Image
    Private _centerFooterFont As Font
    Private _centerFooterText As String
    Private _centerFooterImage As Image
    Private _leftHeaderFont As Font
    Private _leftHeaderText As String
    Private _leftHeaderImage As Image
    ''' <summary>
    ''' Element type of GridRow.CellDetails. Because it is a structure, reading an element from that
    ''' array gives a copy, so a change must be written back to the array to last.
    ''' </summary>
    Private Structure GridCell
        Public Caption As String
        Public ImageIndex As Integer
        Public FormatIndex As Integer
        Public MergeIndex As Integer
        Public BorderIndex As Integer
        Public IsVisible As Boolean
        Public ErrorText As String
        Public ToolTipText As String
        Public CommentText As String
        Public Description As String
    End Structure
    ''' <summary>
    ''' Row and Column only rename Width and Height, so both names share the same storage. For
    ''' example, setting Row to 4 makes Width read 4, and setting Width changes Row.
    ''' </summary>
    Private Structure CellPosition
        Public Width As Integer
        Public Height As Integer
        ''' <summary>Width under the name grdView.EditorSetup.vb reads it: the row index.</summary>
        Public Property Row() As Integer
            Get
                Return Width
            End Get
            Set(ByVal value As Integer)
                Width = value
            End Set
        End Property
        ''' <summary>Height under the name grdView.EditorSetup.vb reads it: the column index.</summary>
        Public Property Column() As Integer
            Get
                Return Height
            End Get
            Set(ByVal value As Integer)
                Height = value
            End Set
        End Property
    End Structure

#End Region
#Region " Error Logging "
#End Region

#Region " Printing Methods/Functions "

    ''' <summary>
    ''' Works out how many pages the grid needs and fills _pageBounds with each page's row and
    ''' column range. It returns 0 after raising ErrorInfo (codes 613 to 617) when the layout cannot
    ''' be made, and 0 without an event when there is nothing to print. Reading it changes state: it
    ''' can replace _printerName, sets the page pixel sizes and _totalPages, overwrites _printScale
    ''' under auto scale, caps _printTitleColumns and _printTitleRows, and clears the range fields when no
    ''' data rows or columns are visible.
    ''' </summary>
    Friend ReadOnly Property PageCount() As Integer
        Get
            ' Calulate the total Pages
            Dim colStart As Integer
            Dim colEnd As Integer
            Dim rowStart As Integer
            Dim rowEnd As Integer
            Dim pagesAcross As Integer
            Dim rowIndex As Integer
            Dim colIndex As Integer
            Dim usedWidth As Single
            Dim usedHeight As Single
            Dim settings As System.Drawing.Printing.PrinterSettings
            Dim paper As New System.Drawing.Printing.PaperSize
            Dim pageIndex As Integer
            Dim fixedWidth As Single
            Dim fixedHeight As Single
            Dim printableHeight As Integer
            Dim printableWidth As Integer
            Dim colsOnPage As Integer
            Dim rowsOnPage As Integer
            Dim dpiX As Single
            Dim dpiY As Single
            ' Screen DPI, not printer DPI, turns paper and margin sizes into pixels. That keeps
            ' the page sizes comparable with the row heights and column widths summed later.
            Using screenGraphics As Graphics = Me.CreateGraphics()
                dpiX = screenGraphics.DpiX
                dpiY = screenGraphics.DpiY
            End Using
            Dim scaleFactor As Single
            Dim pagesDown As Integer
            Dim widthPercent As Integer
            Dim heightPercent As Integer
            Dim totalWidth As Integer
            Dim totalHeight As Integer

            ' Return if the Columnar or Rowwise values are Zero
            If _rowCount = 0 OrElse _columnCount = 0 Then Return 0

            ' In case of Rowwise Orientation and when there is no visible Columnar Data, return
            If _firstRow = IIf(HasNewRow, _rowCount - 1, _rowCount) AndAlso _printFixedRow = False Then Return (0)

            ' In case of Columnar Orientation and when there is no visible Rowwise Data, return
            If _firstColumn = _columnCount AndAlso _printFixedColumn = False Then Return (0)

            ' An exception while listing the installed printers is shown in a message box with its
            ' stack trace. PageCount then returns 0 without raising ErrorInfo.
            Try
                ' Check whether the Printer is installed or not
                If PrinterSettings.InstalledPrinters.Count = 0 Then
                    _errorCode = 614
                    _errorMessage = GetErrorMessage(_errorCode)
                    RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                    Return (0)
                End If

            Catch ex As Exception
                MsgBox(ex.StackTrace & vbCr & ex.Message, MsgBoxStyle.Critical, "RenteTia")
                Return (0)
            End Try

            ' Create a Printer Setting
            settings = New System.Drawing.Printing.PrinterSettings
            settings.PrinterName = _printerName
            ' If the default Printer is Deleted, Select thw Windows Default printer
            If settings.IsValid = False Then
                ' A new PrintDocument starts with the system default printer, so its name replaces
                ' _printerName for this read and for later ones.
                Dim document As PrintDocument = New PrintDocument()
                _printerName = document.PrinterSettings.PrinterName
            End If

            ' Set again so that settings.PaperSizes below lists the paper of the printer actually
            ' in use.
            settings.PrinterName = _printerName

            ' Custom paper uses _paperSize's own dimensions; other kinds are looked up in the
            ' printer's list. Sizes are in hundredths of an inch, so Width * 25.4 / 1000 gives
            ' centimeters, which can be compared with the margins. For example, a width of 850 is
            ' 21.59 cm, and margins of 10 cm each leave 1.59 cm, under 2, so error 615 is raised.
            If _paperSize.Kind = PaperKind.Custom Then
                If _landscape = False Then
                    ' Check whether the Paper Width is Greater then the Paper Value that we had set

                    If _paperSize.Width * 25.4 / 1000 - _leftMargin - _rightMargin < 2 Then
                        _errorCode = 615
                        _errorMessage = GetErrorMessage(_errorCode)
                        RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                        Return (0)
                    End If
                    If _paperSize.Height * 25.4 / 1000 - _topMargin - _bottomMargin < 2 Then
                        _errorCode = 616
                        _errorMessage = GetErrorMessage(_errorCode)
                        RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                        Return (0)
                    End If

                    ' Hundredths of an inch divided by 100 gives inches, and times DPI gives
                    ' pixels: a width of 850 at 96 DPI is 816 pixels.
                    _pageWidthPixels = ((_paperSize.Width) / 100) * dpiX
                    _pageHeightPixels = ((_paperSize.Height) / 100) * dpiY
                Else
                    ' Check whether the Paper Width is Greater then the Paper Value that we had set
                    If _paperSize.Height * 25.4 / 1000 - _leftMargin - _rightMargin < 2 Then
                        _errorCode = 615
                        _errorMessage = GetErrorMessage(_errorCode)
                        RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                        Return (0)
                    End If
                    If _paperSize.Width * 25.4 / 1000 - _topMargin - _bottomMargin < 2 Then
                        _errorCode = 616
                        _errorMessage = GetErrorMessage(_errorCode)
                        RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                        Return (0)
                    End If

                    ' Landscape swaps the two sides: the paper height becomes the page width and
                    ' the paper width the page height, matching the swapped margin checks just
                    ' above.
                    _pageWidthPixels = ((_paperSize.Height) / 100) * dpiX
                    _pageHeightPixels = ((_paperSize.Width) / 100) * dpiY
                End If
            Else
                ' Get the Paper Types
                For Each paper In settings.PaperSizes
                    ' Find the Currently Used Paper Type
                    If paper.Kind = _paperSize.Kind Then Exit For
                Next

                ' Check whether the Selected Paper is Available for the Current Printer or not 
                If paper.Kind <> _paperSize.Kind Then
                    ' If the loop ends without a matching kind, paper.Kind differs from
                    ' _paperSize.Kind, so the chosen paper is not offered by this printer and
                    ' error 613 is raised.
                    _errorCode = 613
                    _errorMessage = GetErrorMessage(_errorCode)
                    RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                    Return (0)
                End If

                ' Same margin checks and pixel conversion as the custom branch, but applied to the
                ' printer's own entry for this paper kind.
                If _landscape = False Then
                    ' Check whether the Paper Width is Greater then the Paper Value that we had set
                    If paper.Width * 25.4 / 1000 - _leftMargin - _rightMargin < 2 Then
                        _errorCode = 615
                        _errorMessage = GetErrorMessage(_errorCode)
                        RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                        Return (0)
                    End If
                    If paper.Height * 25.4 / 1000 - _topMargin - _bottomMargin < 2 Then
                        _errorCode = 616
                        _errorMessage = GetErrorMessage(_errorCode)
                        RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                        Return (0)
                    End If
                    _pageWidthPixels = ((paper.Width) / 100) * dpiX
                    _pageHeightPixels = ((paper.Height) / 100) * dpiY
                Else
                    ' Check whether the Paper Width is Greater then the Paper Value that we had set
                    If paper.Height * 25.4 / 1000 - _leftMargin - _rightMargin < 2 Then
                        _errorCode = 615
                        _errorMessage = GetErrorMessage(_errorCode)
                        RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                        Return (0)
                    End If
                    If paper.Width * 25.4 / 1000 - _topMargin - _bottomMargin < 2 Then
                        _errorCode = 616
                        _errorMessage = GetErrorMessage(_errorCode)
                        RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                        Return (0)
                    End If
                    _pageWidthPixels = ((paper.Height) / 100) * dpiX
                    _pageHeightPixels = ((paper.Width) / 100) * dpiY
                End If
            End If

            ' Validate the visible Rowwise Data
            If _firstRow = IIf(HasNewRow, _rowCount - 1, _rowCount) Then
                ' No data rows follow the fixed rows, so the row range and repeated-row settings
                ' are cleared. PageCount reaches this branch only when _printFixedRow is set,
                ' because the earlier check returns otherwise.
                _printRowsFrom = 0
                _printRowsTo = 0
                _printTitleRows = 0
            Else
                ' _printRowsFrom is the first row to print. A value of 0, or one outside _firstRow
                ' up to the last data row, means starting at _firstRow. The last data row leaves
                ' out the new row when HasNewRow is set.
                If (_printRowsFrom = 0) OrElse (_printRowsFrom < _firstRow) OrElse (_printRowsFrom >= IIf(HasNewRow, _rowCount - 1, _rowCount)) Then
                    rowStart = _firstRow
                Else
                    rowStart = _printRowsFrom
                End If

                ' _printRowsTo is the last row to print, with the same fallback to the last data
                ' row.
                If (_printRowsTo = 0) OrElse (_printRowsTo < _firstRow) OrElse (_printRowsTo >= IIf(HasNewRow, _rowCount - 1, _rowCount)) Then
                    ' The last data row index is _rowCount - 2 when HasNewRow is set and _rowCount
                    ' - 1 otherwise. For example, 10 rows with HasNewRow give rowEnd 8.
                    rowEnd = IIf(HasNewRow, _rowCount - 2, _rowCount - 1)
                Else
                    rowEnd = _printRowsTo
                End If

                If rowStart > rowEnd Then
                    ' Each bound is valid on its own, but together they are reversed, for example
                    ' from row 7 to row 3. This raises 617 instead of laying out nothing.
                    _errorCode = 617
                    _errorMessage = GetErrorMessage(_errorCode)
                    RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                    Return (0)
                End If

                ' Repeated rows (PrintTitleRows, held in _printTitleRows) cannot outnumber the rows from
                ' _firstRow to rowEnd. Example:
                ' _firstRow 1, rowEnd 5 and _printTitleRows 8 leave _printTitleRows at 5.
                If _printTitleRows > (rowEnd - _firstRow + 1) Then _printTitleRows = (rowEnd - _firstRow + 1)
            End If

            ' Data paging starts after the repeated title rows, because their height is counted in
            ' the fixed block reserved on each page below. For example, _firstRow 1 and
            ' _printTitleRows 2 move rowStart up to at least 3.
            If (rowStart < _firstRow + _printTitleRows) Then rowStart = _firstRow + _printTitleRows

            ' Validate the visible Columnar Data
            If _firstColumn = _columnCount Then
                ' No data columns follow the fixed columns, so the column range and title columns
                ' are cleared, as in the row case.
                _printColumnsFrom = 0
                _printColumnsTo = 0
                _printTitleColumns = 0
            Else
                ' Columns mirror the rows: _printColumnsFrom and _printColumnsTo are column indices, and
                ' 0 or an out-of-range value means the first or the last column.
                If (_printColumnsFrom = 0) OrElse (_printColumnsFrom < _firstColumn) OrElse (_printColumnsFrom >= _columnCount) Then
                    colStart = _firstColumn
                Else
                    colStart = _printColumnsFrom
                End If

                If (_printColumnsTo = 0) OrElse (_printColumnsTo < _firstColumn) OrElse (_printColumnsTo >= _columnCount) Then
                    ' The last column index is _columnCount - 1. Columns have no new-row exclusion
                    ' like rows do.
                    colEnd = (_columnCount - 1)
                Else
                    colEnd = _printColumnsTo
                End If

                If colStart > colEnd Then
                    ' A reversed column range raises the same 617 as a reversed row range.
                    _errorCode = 617
                    _errorMessage = GetErrorMessage(_errorCode)
                    RaiseEvent ErrorInfo(Me, New ErrorInfoEventArgs(_errorCode, _errorMessage))

                    Return (0)
                End If

                ' Capped the same way as _printTitleRows.
                If _printTitleColumns > (colEnd - _firstColumn + 1) Then _printTitleColumns = (colEnd - _firstColumn + 1)
            End If

            ' Same as for rows: column paging starts after the repeated title columns.
            If (colStart < _firstColumn + _printTitleColumns) Then colStart = _firstColumn + _printTitleColumns

            ' Calculate the total width
            printableWidth = _pageWidthPixels - (_leftMargin + _rightMargin) * 10 / 25.4 * dpiX

            ' Calculate the total Height
            printableHeight = _pageHeightPixels - (_topMargin + _bottomMargin) * 10 / 25.4 * dpiY
            ' Create the Array of the Page Width
            If (_fitPaper = True) Then
                ' In fit-to-paper mode, the unscaled sizes of everything that will print are
                ' summed: fixed columns when _printFixedColumn is set, then the title columns,
                ' then colStart to colEnd. The printableWidth above is the page width less both
                ' margins in pixels. For example, 816 pixels with 2 cm margins on each side at 96
                ' DPI is 816 - 151.2, stored as 665.
                totalWidth = 0
                ' Columns before _firstColumn count only when _printFixedColumn is set.
                If _printFixedColumn AndAlso (_firstColumn > 0) Then
                    For colIndex = 0 To (_firstColumn - 1)
                        ' A column's width is the Height field of its ColumnInfo, found through
                        ' _columnOrder, which maps a position to an entry of _columns. Hidden
                        ' columns add nothing.
                        If _columns(_columnOrder(colIndex)).IsHidden = False Then totalWidth += _columns(_columnOrder(colIndex)).Height
                    Next
                End If
                If _printTitleColumns > 0 Then
                    For colIndex = _firstColumn To _firstColumn + _printTitleColumns - 1
                        If _columns(_columnOrder(colIndex)).IsHidden = False Then totalWidth += _columns(_columnOrder(colIndex)).Height
                    Next
                End If
                For colIndex = colStart To colEnd
                    If _columns(_columnOrder(colIndex)).IsHidden = False Then totalWidth = totalWidth + _columns(_columnOrder(colIndex)).Height
                Next

                totalHeight = 0
                If _printFixedRow AndAlso (_firstRow > 0) Then
                    For rowIndex = 0 To (_firstRow - 1)
                        ' A row's height is the Width field of its GridRow, found through
                        ' _rowOrder in the same way.
                        If _rows(_rowOrder(rowIndex)).IsHidden = False Then totalHeight += _rows(_rowOrder(rowIndex)).Width
                    Next
                End If
                If _printTitleRows > 0 Then
                    For rowIndex = _firstRow To _firstRow + _printTitleRows - 1
                        If _rows(_rowOrder(rowIndex)).IsHidden = False Then totalHeight += _rows(_rowOrder(rowIndex)).Width
                    Next
                End If
                For rowIndex = rowStart To rowEnd
                    If _rows(_rowOrder(rowIndex)).IsHidden = False Then totalHeight = totalHeight + _rows(_rowOrder(rowIndex)).Width
                Next

                ' Calculate the Higher Percentage of Page Width and Page Height
                widthPercent = Int((printableWidth / totalWidth) * 100)
                ' Each percentage is how far the content must shrink to fit in that direction. For
                ' example, printable width 665 over total width 1330 gives 50, and printable
                ' height 900 over total height 1000 gives 90. The smaller value, 50, becomes
                ' _printScale, so both directions fit.
                heightPercent = Int((printableHeight / totalHeight) * 100)

                ' Retrive the Smallest COnent for the Reduction in Percent
                ' Set it as the Lower Reduction Percentage
                If widthPercent < heightPercent Then
                    _printScale = widthPercent
                Else
                    ' Just below, _printScale is raised to at least 10, so a very large grid
                    ' prints at a tenth of its size and is split over more pages instead.
                    _printScale = heightPercent
                End If

                ' Check for the min Percentage
                If _printScale < 10 Then _printScale = 10
            End If


            ' _printScale is a percentage, whether it was set here or by the caller. A value of 50
            ' gives a factor of 0.5, which is applied to every width and height below.
            scaleFactor = (_printScale / 100)

            ' Create the Sizings to the Form
            fixedWidth = 0

            ' fixedWidth is the scaled width reserved on each page across: fixed columns when they
            ' are printed, then the title columns. Each sum stops as soon as it reaches the
            ' printable width.
            If Me._printFixedColumn AndAlso (_firstColumn > 0) Then
                For colIndex = 0 To (_firstColumn - 1)
                    If _columns(_columnOrder(colIndex)).IsHidden = False Then fixedWidth += _columns(_columnOrder(colIndex)).Height * scaleFactor
                    If fixedWidth >= printableWidth Then Exit For
                Next

            End If
            ' When the fixed part alone fills the page, only one page across is counted. The
            ' column bounds below are then skipped, so they stay at 0 from the ReDim.
            If fixedWidth >= printableWidth Then
                pagesAcross = 1
            Else
                If (_printTitleColumns > 0) Then
                    For colIndex = _firstColumn To _firstColumn + _printTitleColumns - 1
                        If _columns(_columnOrder(colIndex)).IsHidden = False Then fixedWidth += _columns(_columnOrder(colIndex)).Height * scaleFactor
                        If fixedWidth >= printableWidth Then Exit For
                    Next
                End If
                If fixedWidth >= printableWidth Then
                    pagesAcross = 1
                Else

                    ' Columns are added until usedWidth reaches the printable width. A column that
                    ' overflows is stepped back so that Next revisits it as the first column of
                    ' the next page, unless it is alone on the page. A column that fits exactly,
                    ' or a single oversized column, stays on the page. Example: printable 600,
                    ' fixedWidth 100 and three columns of 200 give totals 300, 500 and 700, so the
                    ' third column moves to page two and pagesAcross is 2.
                    usedWidth = fixedWidth
                    pagesAcross = 1
                    colsOnPage = 0
                    For colIndex = colStart To colEnd
                        If _columns(_columnOrder(colIndex)).IsHidden = False Then
                            usedWidth = usedWidth + _columns(_columnOrder(colIndex)).Height * scaleFactor
                            colsOnPage = colsOnPage + 1
                        End If

                        If usedWidth >= printableWidth Then
                            If colsOnPage > 1 AndAlso usedWidth > printableWidth Then colIndex -= 1
                            ' No page is opened when the break falls on colEnd, so an exact fit on
                            ' the last column does not add an empty page.
                            If colIndex < colEnd Then
                                pagesAcross += 1
                                usedWidth = fixedWidth
                                colsOnPage = 0
                            End If
                        End If
                    Next
                End If
            End If

            fixedHeight = 0

            ' Rows are paged the same way as columns. The rows before _firstRow, when
            ' _printFixedRow is set, and the repeated rows form fixedHeight.
            If _printFixedRow AndAlso (_firstRow > 0) Then
                For rowIndex = 0 To (_firstRow - 1)
                    If _rows(_rowOrder(rowIndex)).IsHidden = False Then fixedHeight += _rows(_rowOrder(rowIndex)).Width * scaleFactor
                    If fixedHeight >= printableHeight Then Exit For
                Next

            End If
            ' Same rule as for columns: if the fixed rows alone fill the height, there is one page
            ' down and the row bounds are not written.
            If fixedHeight >= printableHeight Then
                pagesDown = 1
            Else
                If (_printTitleRows > 0) Then
                    For rowIndex = _firstRow To _firstRow + _printTitleRows - 1
                        If _rows(_rowOrder(rowIndex)).IsHidden = False Then fixedHeight += _rows(_rowOrder(rowIndex)).Width * scaleFactor
                        If fixedHeight >= printableHeight Then Exit For
                    Next
                End If
                If fixedHeight >= printableHeight Then
                    pagesDown = 1
                Else

                    ' Uses the same step-back rule as the column loop, applied to scaled row
                    ' heights.
                    usedHeight = fixedHeight
                    pagesDown = 1
                    rowsOnPage = 0
                    For rowIndex = rowStart To rowEnd
                        If _rows(_rowOrder(rowIndex)).IsHidden = False Then
                            usedHeight += _rows(_rowOrder(rowIndex)).Width * scaleFactor
                            rowsOnPage += 1
                        End If

                        If usedHeight >= printableHeight Then
                            If rowsOnPage > 1 AndAlso usedHeight > printableHeight Then rowIndex -= 1
                            If rowIndex < rowEnd Then
                                pagesDown += 1
                                usedHeight = fixedHeight
                                rowsOnPage = 0
                            End If
                        End If
                    Next
                End If
            End If

            ' Construct the Page Array
            _totalPages = (pagesAcross * pagesDown)
            ' Pages are numbered across first, so page index = band down * pagesAcross + band
            ' across. With pagesAcross 2, the first column band of the second row band is index 2.
            ' ReDim without Preserve also clears bounds from an earlier layout.
            ReDim _pageBounds(_totalPages)

            ' Column bounds are written only when columns actually page. The condition fails when
            ' the fixed part fills the page, or when the title columns reach the last column.
            If fixedWidth < printableWidth AndAlso (_firstColumn + _printTitleColumns) <> _columnCount Then
                'Column format
                usedWidth = fixedWidth
                colsOnPage = 0
                pageIndex = 0
                For rowIndex = 0 To pagesDown - 1
                    ' Every page in the same column band shares its columns, so each Left and
                    ' Right value is copied into all pagesDown entries of that band.
                    _pageBounds(pageIndex + (rowIndex * pagesAcross)).Left = colStart
                Next

                ' Repeats the counting loop used for pagesAcross, so the break points here match
                ' that count exactly, and now records them.
                For colIndex = colStart To colEnd
                    If _columns(_columnOrder(colIndex)).IsHidden = False Then
                        usedWidth += _columns(_columnOrder(colIndex)).Height * scaleFactor
                        colsOnPage = colsOnPage + 1
                    End If
                    If usedWidth >= printableWidth Then
                        If colsOnPage > 1 AndAlso usedWidth > printableWidth Then colIndex -= 1
                        If colIndex < colEnd Then
                            For rowIndex = 0 To pagesDown - 1
                                ' Right is the last column kept on the finished page, after any
                                ' step back; the next band's Left starts one column later.
                                _pageBounds(pageIndex + (rowIndex * pagesAcross)).Right = colIndex
                            Next
                            pageIndex += 1
                            For rowIndex = 0 To pagesDown - 1
                                _pageBounds((pageIndex) + rowIndex * pagesAcross).Left = (colIndex + 1)
                            Next
                            usedWidth = fixedWidth
                            colsOnPage = 0
                        End If
                    End If
                Next
                ' The last column band always ends at colEnd.
                For rowIndex = 0 To pagesDown - 1
                    _pageBounds((pageIndex) + rowIndex * pagesAcross).Right = colEnd
                Next
            End If

            ' Row bounds follow the same pattern as the column bounds. They are skipped when the
            ' fixed rows fill the page or when the title rows reach the last data row.
            If fixedHeight < printableHeight AndAlso (_firstRow + _printTitleRows) <> IIf(HasNewRow, _rowCount - 1, _rowCount) Then
                'Row Format
                usedHeight = fixedHeight
                rowsOnPage = 0

                pageIndex = 0
                For colIndex = 0 To pagesAcross - 1
                    ' Each row band is written to all pagesAcross entries starting at band down *
                    ' pagesAcross.
                    _pageBounds((pageIndex * pagesAcross) + colIndex).Top = rowStart
                Next

                For rowIndex = rowStart To rowEnd
                    If _rows(_rowOrder(rowIndex)).IsHidden = False Then
                        usedHeight += _rows(_rowOrder(rowIndex)).Width * scaleFactor
                        rowsOnPage = rowsOnPage + 1
                    End If

                    If usedHeight >= printableHeight Then
                        If rowsOnPage > 1 AndAlso usedHeight > printableHeight Then rowIndex -= 1
                        If rowIndex < rowEnd Then
                            For colIndex = 0 To pagesAcross - 1
                                ' Bottom is the last row kept on this band after any step back;
                                ' the next band's Top is the row after it.
                                _pageBounds((pageIndex * pagesAcross) + colIndex).Bottom = rowIndex
                            Next
                            pageIndex += 1

                            For colIndex = 0 To pagesAcross - 1
                                _pageBounds((pageIndex * pagesAcross) + colIndex).Top = (rowIndex + 1)
                            Next
                            usedHeight = fixedHeight
                            rowsOnPage = 0
                        End If
                    End If
                Next
                ' The last row band always ends at rowEnd.
                For colIndex = 0 To pagesAcross - 1
                    _pageBounds((pageIndex * pagesAcross) + colIndex).Bottom = rowEnd
                Next
            End If
            Return (_totalPages)
        End Get
    End Property


    'Row format,Rowwise Print
    Friend Property PrintRowsFrom() As Integer
        Get
            Return _printRowsFrom
        End Get
        Set(ByVal Value As Integer)
            ' A negative value, or one at or past the data row count (one less when HasNewRow is
            ' set), is dropped and the old value is kept; no error is raised. With 10 rows and
            ' HasNewRow, 9 is ignored but 8 is stored.
            If Value < 0 Then Exit Property
            If Value >= IIf(HasNewRow, _rowCount - 1, _rowCount) Then Exit Property
            _printRowsFrom = Value
        End Set
    End Property

    Friend Property PrintRowsTo() As Integer
        Get
            Return _printRowsTo
        End Get
        Set(ByVal Value As Integer)
            ' Ignores out-of-range values like PrintRowsFrom.
            If Value < 0 Then Exit Property
            If Value >= IIf(HasNewRow, _rowCount - 1, _rowCount) Then Exit Property
            _printRowsTo = Value
        End Set
    End Property


    'Column format, Columnwise Print
    Friend Property PrintColumnsFrom() As Integer
        Get
            Return _printColumnsFrom
        End Get
        Set(ByVal Value As Integer)
            ' Same rule, checked against _columnCount: with 6 columns, 6 is ignored but 5 is
            ' stored.
            If Value < 0 Then Exit Property
            If Value >= _columnCount Then Exit Property
            _printColumnsFrom = Value
        End Set
    End Property

    Friend Property PrintColumnsTo() As Integer
        Get
            Return _printColumnsTo
        End Get
        Set(ByVal Value As Integer)
            ' Each bound is checked alone, so To may be set before From; PageCount then raises 617
            ' for the reversed range.
            If Value < 0 Then Exit Property
            If Value >= _columnCount Then Exit Property
            _printColumnsTo = Value
        End Set
    End Property


    Friend Property LeftMargin() As Single
        Get
            Return _leftMargin
        End Get
        Set(ByVal Value As Single)
            ' A negative margin becomes 0 instead of being rejected. PageCount still raises 615 or
            ' 616 when large margins leave under 2 cm of paper.
            If Value < 0 Then Value = 0
            _leftMargin = Value
        End Set
    End Property

    Friend Property TopMargin() As Single
        Get
            Return _topMargin
        End Get
        Set(ByVal Value As Single)
            If Value < 0 Then Value = 0
            _topMargin = Value
        End Set
    End Property

    Friend Property RightMargin() As Single
        Get
            Return _rightMargin
        End Get
        Set(ByVal Value As Single)
            If Value < 0 Then Value = 0
            _rightMargin = Value
        End Set
    End Property

    Friend Property BottomMargin() As Single
        Get
            Return _bottomMargin
        End Get
        Set(ByVal Value As Single)
            If Value < 0 Then Value = 0
            _bottomMargin = Value
        End Set
    End Property


    Friend Property HeaderMargin() As Single
        Get
            Return _headerMargin
        End Get
        Set(ByVal Value As Single)
            ' Clamped at 0 like the page margins.
            If Value < 0 Then Value = 0
            _headerMargin = Value
        End Set
    End Property

    Friend Property FooterMargin() As Single
        Get
            Return _footerMargin
        End Get
        Set(ByVal Value As Single)
            If Value < 0 Then Value = 0
            _footerMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' The header and footer setters store their value as given, with no checks, including Nothing
    ''' for text, fonts and images.
    ''' </summary>
    Friend Property LeftHeaderText() As String
        Get
            Return _leftHeaderText
        End Get
        Set(ByVal Value As String)
            _leftHeaderText = Value
        End Set
    End Property

    Friend Property LeftHeaderFont() As Font
        Get
            Return _leftHeaderFont
        End Get
        Set(ByVal Value As Font)
            _leftHeaderFont = Value
        End Set
    End Property

    Friend Property LeftHeaderImage() As Image
        Get
            Return _leftHeaderImage
        End Get
        Set(ByVal Value As Image)
            _leftHeaderImage = Value
        End Set
    End Property

    Friend Property CenterHeaderText() As String
        Get
            Return _centerHeaderText
        End Get
        Set(ByVal Value As String)
            _centerHeaderText = Value
        End Set
    End Property

    Friend Property CenterHeaderFont() As Font
        Get
            Return _centerHeaderFont
        End Get
        Set(ByVal Value As Font)
            _centerHeaderFont = Value
        End Set
    End Property

    Friend Property CenterHeaderImage() As Image
        Get
            Return _centerHeaderImage
        End Get
        Set(ByVal Value As Image)
            _centerHeaderImage = Value
        End Set
    End Property

    Friend Property RightHeaderText() As String
        Get
            Return _rightHeaderText
        End Get
        Set(ByVal Value As String)
            _rightHeaderText = Value
        End Set
    End Property

    Friend Property RightHeaderFont() As Font
        Get
            Return _rightHeaderFont
        End Get
        Set(ByVal Value As Font)
            _rightHeaderFont = Value
        End Set
    End Property

    Friend Property RightHeaderImage() As Image
        Get
            Return _rightHeaderImage
        End Get
        Set(ByVal Value As Image)
            _rightHeaderImage = Value
        End Set
    End Property

    Friend Property LeftFooterText() As String
        Get
            Return _leftFooterText
        End Get
        Set(ByVal Value As String)
            _leftFooterText = Value
        End Set
    End Property

    Friend Property LeftFooterFont() As Font
        Get
            Return _leftFooterFont
        End Get
        Set(ByVal Value As Font)
            _leftFooterFont = Value
        End Set
    End Property

    Friend Property LeftFooterImage() As Image
        Get
            Return _leftFooterImage
        End Get
        Set(ByVal Value As Image)
            _leftFooterImage = Value
        End Set
    End Property

    Friend Property CenterFooterText() As String
        Get
            Return _centerFooterText
        End Get
        Set(ByVal Value As String)
            _centerFooterText = Value
        End Set
    End Property

    Friend Property CenterFooterFont() As Font
        Get
            Return _centerFooterFont
        End Get
        Set(ByVal Value As Font)
            _centerFooterFont = Value
        End Set
    End Property

    Friend Property CenterFooterImage() As Image
        Get
            Return _centerFooterImage
        End Get
        Set(ByVal Value As Image)
            _centerFooterImage = Value
        End Set
    End Property

    Friend Property RightFooterText() As String
        Get
            Return _rightFooterText
        End Get
        Set(ByVal Value As String)
            _rightFooterText = Value
        End Set
    End Property

    Friend Property RightFooterFont() As Font
        Get
            Return _rightFooterFont
        End Get
        Set(ByVal Value As Font)
            _rightFooterFont = Value
        End Set
    End Property

    Friend Property RightFooterImage() As Image
        Get
            Return _rightFooterImage
        End Get
        Set(ByVal Value As Image)
            _rightFooterImage = Value
        End Set
    End Property
#End Region

#Region " Variables "
#Region " Private Variables "

#Region " Private Enumerations "
    ''' <summary>
    ''' A field of this type that is never assigned holds 0, which reads as Automatic.
    ''' </summary>
    Private Enum HeaderState As Integer
        Automatic = 0
        Manual = 1
        FitWidth = 2
        FitHeight = 3
    End Enum

    ''' <summary>
    ''' The default value 0 reads as None.
    ''' </summary>
    Private Enum HeaderKind As Integer
        None = 0
        Column = 1
        Row = 2
        Cell2 = 3
    End Enum

    ''' <summary>
    ''' The default value 0 reads as Empty.
    ''' </summary>
    Private Enum DragKind As Integer
        Empty = 0
        ColumnHeaderDrag = 1
        ColumnResize = 2
        RowHeaderDrag = 3
        RowResize = 4
        CellDrag = 5
    End Enum

    Private Enum CellMergeMode As Integer
        None = 0
        Horizontal = 1
        Vertical = 2
        Both = 3
    End Enum

    ''' <summary>
    ''' The default value 0 reads as ExistingValue.
    ''' </summary>
    Private Enum EditStartMode As Integer
        ExistingValue = 0
        TypedKey = 1
        ImeText = 2
    End Enum

    ''' <summary>
    ''' No member has the value 0, so a field of this type left at its default holds a value that
    ''' matches none of these names.
    ''' </summary>
    Private Enum BorderEdge As Integer
        Start = 11
        Header = 12
        Body = 13
        Footer = 14
        Total = 15
        Flush = 16
        Close = 17
        Verify = 18
        Commit = 19
        Retry = 20
        Cancel = 21
        Done = 22
    End Enum

    ''' <summary>
    ''' Close here is 4, and is separate from BorderEdge.Close, which is 17, because each
    ''' enumeration scopes its own names.
    ''' </summary>
    Private Enum CellProperty As Integer
        Open = 0
        Save2 = 1
        Print = 2
        Preview = 3
        Close = 4
        Undo = 5
        Redo = 6
        Cut = 7
        Copy = 8
        Paste = 9
        Find = 10
        Help = 11
    End Enum

    Private Enum BorderSides As Integer
        Normal = 0
        PrintPreview = 1
        Print = 2
    End Enum

    ''' <summary>
    ''' On is written in brackets because it is a Visual Basic keyword.
    ''' </summary>
    Private Enum EditAction As Integer
        Off = 0
        [On] = 1
    End Enum

    ''' <summary>
    ''' ItemRecord.WrapMode holds one of these values; its default, 0, is Clip.
    ''' </summary>
    Private Enum TextWrapMode As Integer
        Clip = 0
        Wrap = 1
        Shrink = 2
    End Enum

    ''' <summary>
    ''' Single and Double are written in brackets because they are Visual Basic type keywords.
    ''' LineRecord.BorderMode uses this type.
    ''' </summary>
    Private Enum BorderMode As Integer
        None = 0
        [Single] = 1
        [Double] = 2
    End Enum

    Private Enum DragMode2 As Integer
        Auto = 0
        Fixed = 1
        Fit = 2
    End Enum
#End Region

#Region " Rows and Columns Array Private Structures "
    Private Structure EditState
        Public IsLocked As Boolean
        Public IsHidden As Boolean
        Public IsBold As Boolean
        Public IsItalic As Boolean
        Public IsUnderlined As Boolean
        Public IsWrapped As Boolean
        Public IsMerged As Boolean
        Public IsEditable As Boolean
        Public IsSelected As Boolean
        Public IsSorted As Boolean
        Public IsVisible As Boolean
        Public IsEnabled As Boolean
        Public Level As Integer
        Public IsFixed As Boolean
        Public IsDirty As Boolean
    End Structure

    ''' <summary>
    ''' StartRow and EndRow are Bytes, so they hold only 0 to 255, while the column fields are
    ''' Shorts, which go up to 32767.
    ''' </summary>
    Private Structure BorderRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public StartRow As Byte
        Public EndRow As Byte
        Public StartColumn As Short
        Public EndColumn As Short
    End Structure

    Private Structure CellRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public RowIndex As Short
        Public ColumnIndex As Short
        Public Top As Short
        Public Left As Short
        Public Width As Integer
        Public Height As Integer
    End Structure

    Private Structure BorderStyles
        Public TopStyle As LineStyle
        Public BottomStyle As LineStyle
        Public LeftStyle As LineStyle
        Public RightStyle As LineStyle
        Public InnerHorizontalStyle As LineStyle
        Public InnerVerticalStyle As LineStyle
        Public TopColor As Color
        Public BottomColor As Color
        Public LeftColor As Color
        Public RightColor As Color
        Public HorizontalColor As Color
        Public VerticalColor As Color
        Public Weight As Integer
    End Structure

    ''' <summary>
    ''' CellFont is a reference, so a copy of a CellStyle shares the same Font object with the
    ''' original.
    ''' </summary>
    Private Structure CellStyle
        Public TextAlign As TextAlignment
        Public PictureAlign As PictureAlignment
        Public BackColor As Color
        Public ForeColor As Color
        Public CellFont As Font
        Public EditMask As EditMask
        Public Format As String
        Public DecimalPlaces As Integer
        Public Digits As Short
        Public WordWrap As Boolean
        Public IsReadOnly As Boolean
        Public Kind As CellType
        Public BorderWeight As Integer
    End Structure

    Private Structure PackedFlags
        Public LeftPadding As Byte
        Public RightPadding As Byte
        Public TopPadding As Byte
        Public BottomPadding As Byte
        Public LeftInset As Byte
        Public RightInset As Byte
        Public TopInset As Byte
        Public BottomInset As Byte
    End Structure

    ''' <summary>
    ''' Like the other record structures here, it begins with RecordType and RecordSize as Shorts.
    ''' </summary>
    Private Structure ColumnRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Options As Byte
        Public Mode As Byte
    End Structure

    Private Structure ItemRecord
        Public ItemIndex As Integer
        Public ItemColumn As Short
        Public ItemRow As Short
        Public ItemOffset As Integer
        Public WrapMode As grdView.TextWrapMode
        Public ItemText As String
    End Structure

    Private Structure ViewportBounds
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        Public Width As Integer
        Public Height As Integer
        Public X As Integer
        Public Y As Integer
        Public Depth As Integer
        Public Scale As Integer
        Public Offset As Integer
    End Structure

    Private Structure ShortRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Value As Short
    End Structure

    ''' <summary>
    ''' PageCount reads Height as a column's printed width before scaling, and skips the column when
    ''' IsHidden is set. Converter, ValueType and CellFont are references, so copies of this
    ''' structure share those objects.
    ''' </summary>
    Private Structure ColumnInfo
        Public Height As Integer
        Public IsHidden As Boolean
        Public Alignment As TextAlignment
        Public Kind As CellType
        Public DateStyle As DateStyle
        Public SortType As SortType
        Public SortOrder As SortOrder
        Public IsMerged As Boolean
        Public Index As Integer
        Public IsLocked As Boolean
        Public IsSelected As Boolean
        Public Level As Integer
        Public Caption As String
        Public Tip As String
        Public Note As String
        Public Converter As System.ComponentModel.TypeConverter
        Public ValueType As System.Type
        Public IsRequired As Boolean
        Public bIsReadOnly As Boolean
        Public TextAlign As TextAlignment
        Public PictureAlign As PictureAlignment
        Public BackColor As Color
        Public ForeColor As Color
        Public CellFont As Font
        Public EditMask As EditMask
        Public Format As String
        Public DecimalPlaces As Integer
        Public Digits As Short
        Public WordWrap As Boolean
        Public Indent As Integer
    End Structure

    Private Structure GridRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Rows As Short
        Public Columns As Short
        Public Flags As Byte
        Public Options As Byte
        Public Count As Short
        Public Reserved As Short
        Public Extra As Short
    End Structure

    Private Structure SimpleRecord
        Public RecordType As Short
        Public RecordSize As Short
    End Structure

    Private Structure PageLayout
        Public IsBold As Byte
        Public IsItalic As Byte
        Public IsUnderlined As Byte
        Public IsStrikeout As Byte
        Public Alignment As Byte
        Public Flags As Byte
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        Public Width As Integer
        Public Height As Integer
        Public Weight As Integer
        Public Order As Integer
    End Structure

    Private Structure CellPadding
        Public PaddingLeft As Integer
        Public PaddingTop As Integer
        Public PaddingRight As Integer
        Public PaddingBottom As Integer
    End Structure

    Private Structure NumberFormat
        Public Sign As Byte
        Public Grouping As Byte
        Public Decimals As Integer
        Public Width As Integer
        Public Scale As Single
        Public Negative As Byte
        Public Zero As Byte
        Public Precision As Integer
        Public Code As Short
        Public Locale As Byte
        Public Weight As Integer
        Public Order As Integer
    End Structure

    Private Structure RangeBounds
        Public StartRow As Integer
        Public StartColumn As Integer
        Public EndRow As Integer
        Public EndColumn As Integer
        Public Order As Integer
    End Structure

    Private Structure ColorRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Color As Short
    End Structure

    Private Structure PatternRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Reserved As Short
        Public Pattern As Short
    End Structure

    Private Structure PageRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public PageNumber As Short
    End Structure

    Private Structure WindowRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Left As Integer
        Public Top As Integer
        Public Width As Short
        Public Height As Short
        Public Flags As Short
    End Structure

    Private Structure TitleRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public TitleIndex As Short
    End Structure

    Private Structure HeaderRecord
        Public RecordType As Short
        Public RecordSize As Short
    End Structure

    Private Structure FormatRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Format As Short
        Public Reserved As Short
        Public Index As Short
        Public Scale As Short
        Public Weight As Short
        Public Flags As Byte
        Public Style As Byte
        Public Color As Byte
        Public Extra As Byte
        Public Pattern As Byte
        Public Pattern2 As Byte
    End Structure

    Private Structure TextSpec
        Public Text4 As String
        Public Size As Single
        Public IsBold As Boolean
        Public IsItalic As Boolean
        Public IsUnderlined As Boolean
        Public IsStrikeout As Boolean
        Public Color As Color
    End Structure

    Private Structure ShapeRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Width As Short
        Public Height As Short
        Public Flags As Byte
    End Structure

    ''' <summary>
    ''' Matches BorderRecord field for field, then adds an Integer Offset.
    ''' </summary>
    Private Structure BorderRecordEx
        Public RecordType As Short
        Public RecordSize As Short
        Public StartRow As Byte
        Public EndRow As Byte
        Public StartColumn As Short
        Public EndColumn As Short
        Public Offset As Integer
    End Structure

    ''' <summary>
    ''' Range is a CellRange held by value, so copying a MergedRange also copies its bounds.
    ''' </summary>
    Private Structure MergedRange
        Public IsSelected As Boolean
        Public Range As grdView.CellRange
        Public IsAnchored As Boolean
    End Structure

    ''' <summary>
    ''' Matches BorderRecord, then adds a Double Ratio.
    ''' </summary>
    Private Structure BorderDoubleRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public StartRow As Byte
        Public EndRow As Byte
        Public StartColumn As Short
        Public EndColumn As Short
        Public Ratio As Double
    End Structure

    Private Structure ChartLayout
        Public Kind As Short
        Public Flags As Byte
        Public Options As Byte
        Public Count As Integer
        Public Start As Integer
        Public Finish As Integer
        Public Scale As Double
        Public Offset As Double
        Public Index As Integer
        Public Ratio As Double
        Public Margin As Double
        Public Width As Integer
        Public Height As Integer
        Public Extra As Integer
    End Structure

    Private Structure PrintRecord
        Public Orientation As Short
        Public Copies As Short
        Public Duplex As Short
        Public Quality As Short
        Public Source As Short
        Public Paper As Short
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        Public Width As Integer
        Public Height As Integer
        Public HorizontalDpi As Integer
        Public VerticalDpi As Integer
        Public ScaleX As Integer
        Public ScaleY As Integer
    End Structure

    ''' <summary>
    ''' Holds start and end rows and columns as Integers, so it has none of the Byte or Short limits
    ''' of the record structures.
    ''' </summary>
    Private Structure CellRange
        Public StartRow As Integer
        Public StartColumn As Integer
        Public EndRow As Integer
        Public EndColumn As Integer
    End Structure

    ''' <summary>
    ''' PageCount reads Width as a row's printed height before scaling, and skips the row when
    ''' IsHidden is set. CellDetails is an array reference, so copies of a GridRow share the same
    ''' cells.
    ''' </summary>
    Private Structure GridRow
        Public Width As Integer
        Public IsHidden As Boolean
        Public IsMerged As Boolean
        Public CellDetails() As grdView.GridCell
        Public Caption As String
        Public Description As String
    End Structure

    Private Structure ExtendedSizeRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Left As Byte
        Public Right As Byte
        Public Top As Short
        Public Bottom As Short
        Public Horizontal As Byte
        Public Vertical As Byte
        Public Flags As Integer
        Public Reserved As Short
        Public Extra As Short
    End Structure

    Private Structure BitmapRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public ImageIndex As Integer
        Public Mode As Byte
        Public Style As Byte
        Public Flags As Byte
        Public Extra As Byte
    End Structure

    ''' <summary>
    ''' MinSize and MaxSize are CellPositions, so, for example, MinSize.Row and MinSize.Width read
    ''' the same value.
    ''' </summary>
    Private Structure SelectionState
        Public MinWidth As Integer
        Public MinHeight As Integer
        Public MinSize As grdView.CellPosition
        Public MaxSize As grdView.CellPosition
    End Structure

    Private Structure PositionRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public X As Integer
        Public Y As Integer
    End Structure

    Private Structure ValueRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Value As Short
        Public Flags As Byte
        Public Extra As Byte
    End Structure

    Private Structure SmallRecord
        Public Index As Short
        Public Flags As Byte
    End Structure

    Private Structure LayoutRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Left As Short
        Public Top As Short
        Public Right As Short
        Public Bottom As Short
        Public Reserved As Short
        Public Width As Short
        Public Height As Short
        Public Order As Short
        Public Extra As Short
    End Structure

    Private Structure StyleRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Reserved As Short
        Public Font As Short
        Public Size As Short
        Public Index As Short
        Public Paper As Short
        Public Weight As Short
        Public Flags As Short
        Public Count As Integer
    End Structure

    ''' <summary>
    ''' End is written in brackets because it is a Visual Basic keyword.
    ''' </summary>
    Private Structure ScriptRecord
        Public RecordType As Short
        Public RecordSize As Short
        Public Row As Short
        Public Column As Short
        Public Count As Short
        Public Flags As Byte
        Public Mode As Byte
        Public Style As Byte
        Public Extra As Byte
        Public Start As Integer
        Public [End] As Integer
        Public Reserved As Short
    End Structure

    ''' <summary>
    ''' MergeMode and BorderMode use the enumerations above; both default to None when left unset.
    ''' </summary>
    Private Structure LineRecord
        Public Row As Short
        Public Column As Short
        Public MergeMode As grdView.CellMergeMode
        Public BorderMode As grdView.BorderMode
        Public IsHorizontal As Boolean
        Public IsVertical As Boolean
        Public TopLine As LineStyle
        Public BottomLine As LineStyle
        Public LeftLine As LineStyle
        Public RightLine As LineStyle
        Public InnerHorizontalLine As LineStyle
        Public InnerVerticalLine As LineStyle
        Public IsDouble As Boolean
        Public Extra As Byte
    End Structure

#End Region

#End Region
#End Region

End Class
