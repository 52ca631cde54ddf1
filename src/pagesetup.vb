Imports System.Drawing

''' <summary>
''' Print-layout wrapper. It stores only the grid reference and forwards every value to it
''' unchanged. No values are validated or clamped here, so negative margins or out-of-range
''' numbers reach the grid as given.
''' </summary>
Public Class PageSetup

    Private grd As grdView

    ''' <summary>
    ''' No null check. Every property throws until a grid is attached.
    ''' </summary>
    Friend Sub Attach(ByRef _grd As grdView)
        ' Only the reference held in the caller's variable at this moment is stored. ByRef would
        ' let this sub rebind the caller's variable, but it does not, so reassigning that variable
        ' later does not retarget the wrapper. Calling Attach again sends every later read and
        ' write to the new grid, and values set earlier stay with the old grid, because PageSetup
        ' holds no setting of its own.
        grd = _grd
    End Sub

    Public Property BlackAndWhite() As Boolean
        Get
            ' Every getter reads straight from the grid on each call, so a value changed on the
            ' grid by other code shows up here at once.
            Return grd.BlackAndWhite
        End Get
        Set(ByVal value As Boolean)
            ' Each setter is a single assignment to the matching grid member, so setting a
            ' property here and then reading the same property on the grid gives back the grid's
            ' view of that value.
            grd.BlackAndWhite = value
        End Set
    End Property

    Public Property Landscape() As Boolean
        Get
            Return grd.Landscape
        End Get
        Set(ByVal value As Boolean)
            ' Landscape is forwarded as a separate flag, and nothing here swaps the width and
            ' height of PaperSize or the margins when it changes.
            grd.Landscape = value
        End Set
    End Property

    ''' <summary>
    ''' Forwarded as a plain Integer with no range check.
    ''' </summary>
    Public Property Zoom() As Integer
        Get
            Return grd.ZoomPercent
        End Get
        Set(ByVal value As Integer)
            ' For example, setting Zoom to 0 or to -50 stores 0 or -50 on the grid. Any limit on
            ' zoom has to be enforced by grdView.
            grd.ZoomPercent = value
        End Set
    End Property

    Public Property DocumentName() As String
        Get
            Return grd.DocumentName
        End Get
        Set(ByVal value As String)
            ' Nothing and the empty string are both forwarded as given, and the getter returns
            ' whatever the grid then holds.
            grd.DocumentName = value
        End Set
    End Property

    Public Property FirstPageNumber() As Integer
        Get
            Return grd.FirstPageNumber
        End Get
        Set(ByVal value As Integer)
            ' Any Integer is passed on, including zero and negative starting numbers.
            grd.FirstPageNumber = value
        End Set
    End Property

    ''' <summary>
    ''' The printer name is stored as given. Whether the name exists is not checked here.
    ''' </summary>
    Public Property PrinterName() As String
        Get
            Return grd.PrinterName
        End Get
        Set(ByVal value As String)
            grd.PrinterName = value
        End Set
    End Property

    Public Property CenterHorizontally() As Boolean
        Get
            Return grd.CenterHorizontally
        End Get
        Set(ByVal value As Boolean)
            ' The two centering flags are independent properties. Setting one never touches the
            ' other, so both can be True at the same time.
            grd.CenterHorizontally = value
        End Set
    End Property

    Public Property CenterVertically() As Boolean
        Get
            Return grd.CenterVertically
        End Get
        Set(ByVal value As Boolean)
            grd.CenterVertically = value
        End Set
    End Property

    ''' <summary>
    ''' Takes a System.Drawing.Printing.PaperSize object. Nothing is passed to the grid until a
    ''' value is assigned.
    ''' </summary>
    Public Property PaperSize() As Printing.PaperSize
        Get
            Return grd.PaperSize
        End Get
        Set(ByVal value As Printing.PaperSize)
            grd.PaperSize = value
        End Set
    End Property

    Public Property PrintFixedRow() As Boolean
        Get
            Return grd.PrintFixedRow
        End Get
        Set(ByVal value As Boolean)
            ' The fixed row and fixed column flags are Booleans and are separate from the
            ' PrintTitleRows and PrintTitleColumns counts further down. Changing one kind does not
            ' change the other.
            grd.PrintFixedRow = value
        End Set
    End Property

    Public Property PrintFixedColumn() As Boolean
        Get
            Return grd.PrintFixedColumn
        End Get
        Set(ByVal value As Boolean)
            grd.PrintFixedColumn = value
        End Set
    End Property

    Public Property PrintGridlines() As Boolean
        Get
            Return grd.PrintGridlines
        End Get
        Set(ByVal value As Boolean)
            grd.PrintGridlines = value
        End Set
    End Property

    Public Property PrintTitleRows() As Integer
        Get
            Return grd.PrintTitleRows
        End Get
        Set(ByVal value As Integer)
            ' This is a count rather than a flag. For example, a value of 2 reaches the grid as 2
            ' even if the grid has fewer rows.
            grd.PrintTitleRows = value
        End Set
    End Property

    Public Property PrintTitleColumns() As Integer
        Get
            Return grd.PrintTitleColumns
        End Get
        Set(ByVal value As Integer)
            grd.PrintTitleColumns = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only and supplied by grd.PageCount, so it reflects the grid's state at the moment
    ''' it is read, not when the PageSetup was attached.
    ''' </summary>
    Public ReadOnly Property TotalPages() As Integer
        Get
            ' The property name differs from the grid member it reads, which is PageCount. Nothing
            ' is cached or computed in this wrapper, so each read asks the grid again.
            Return grd.PageCount
        End Get
    End Property

    ''' <summary>
    ''' The four page margins and the header and footer margins are Single values passed through
    ''' unchanged. Their unit is whatever grdView uses.
    ''' </summary>
    Public Property LeftMargin() As Single
        Get
            Return grd.LeftMargin
        End Get
        Set(ByVal value As Single)
            ' Margin setters and getters follow the same pattern: one assignment or one read per
            ' call, with no check that left plus right, or top plus bottom, fits the page.
            grd.LeftMargin = value
        End Set
    End Property

    Public Property TopMargin() As Single
        Get
            Return grd.TopMargin
        End Get
        Set(ByVal value As Single)
            grd.TopMargin = value
        End Set
    End Property

    Public Property RightMargin() As Single
        Get
            Return grd.RightMargin
        End Get
        Set(ByVal value As Single)
            grd.RightMargin = value
        End Set
    End Property

    Public Property BottomMargin() As Single
        Get
            Return grd.BottomMargin
        End Get
        Set(ByVal value As Single)
            grd.BottomMargin = value
        End Set
    End Property

    Public Property HeaderMargin() As Single
        Get
            Return grd.HeaderMargin
        End Get
        Set(ByVal value As Single)
            ' Header and footer margins are forwarded separately from TopMargin and BottomMargin.
            ' No relation between them is enforced here.
            grd.HeaderMargin = value
        End Set
    End Property

    Public Property FooterMargin() As Single
        Get
            Return grd.FooterMargin
        End Get
        Set(ByVal value As Single)
            grd.FooterMargin = value
        End Set
    End Property

    Public Property PrintRowsFrom() As Integer
        Get
            Return grd.PrintRowsFrom
        End Get
        Set(ByVal value As Integer)
            ' The From and To pairs for rows and columns are forwarded independently. No ordering
            ' check is made, so rows from 10 to 5 reach the grid exactly as 10 and 5.
            grd.PrintRowsFrom = value
        End Set
    End Property

    Public Property PrintRowsTo() As Integer
        Get
            Return grd.PrintRowsTo
        End Get
        Set(ByVal value As Integer)
            grd.PrintRowsTo = value
        End Set
    End Property

    Public Property PrintColumnsFrom() As Integer
        Get
            Return grd.PrintColumnsFrom
        End Get
        Set(ByVal value As Integer)
            grd.PrintColumnsFrom = value
        End Set
    End Property

    Public Property PrintColumnsTo() As Integer
        Get
            Return grd.PrintColumnsTo
        End Get
        Set(ByVal value As Integer)
            ' The order of assignments is up to the caller. Setting PrintColumnsTo before
            ' PrintColumnsFrom gives the same stored values as the reverse order.
            grd.PrintColumnsTo = value
        End Set
    End Property

    ''' <summary>
    ''' Headers and footers each come as left, center and right slots, and each slot has text, a
    ''' Font and an Image. Font and Image objects are handed over by reference from the caller.
    ''' </summary>
    Public Property LeftHeader() As String
        Get
            ' The public header names drop the Text suffix that the grid members use, so
            ' LeftHeader maps to LeftHeaderText. The same mapping holds for every header and
            ' footer text slot.
            Return grd.LeftHeaderText
        End Get
        Set(ByVal value As String)
            grd.LeftHeaderText = value
        End Set
    End Property

    Public Property LeftHeaderFont() As Font
        Get
            Return grd.LeftHeaderFont
        End Get
        Set(ByVal value As Font)
            ' The Font set here is the one the grid receives, and the getter returns whatever the
            ' grid now holds for this slot.
            grd.LeftHeaderFont = value
        End Set
    End Property

    Public Property LeftHeaderImage() As Image
        Get
            Return grd.LeftHeaderImage
        End Get
        Set(ByVal value As Image)
            grd.LeftHeaderImage = value
        End Set
    End Property

    Public Property CenterHeader() As String
        Get
            Return grd.CenterHeaderText
        End Get
        Set(ByVal value As String)
            ' Each of the three header positions maps to its own grid member. Setting the center
            ' text leaves the left and right slots untouched.
            grd.CenterHeaderText = value
        End Set
    End Property

    Public Property CenterHeaderFont() As Font
        Get
            Return grd.CenterHeaderFont
        End Get
        Set(ByVal value As Font)
            grd.CenterHeaderFont = value
        End Set
    End Property

    Public Property CenterHeaderImage() As Image
        Get
            Return grd.CenterHeaderImage
        End Get
        Set(ByVal value As Image)
            grd.CenterHeaderImage = value
        End Set
    End Property

    Public Property RightHeader() As String
        Get
            Return grd.RightHeaderText
        End Get
        Set(ByVal value As String)
            grd.RightHeaderText = value
        End Set
    End Property

    Public Property RightHeaderFont() As Font
        Get
            Return grd.RightHeaderFont
        End Get
        Set(ByVal value As Font)
            grd.RightHeaderFont = value
        End Set
    End Property

    ''' <summary>
    ''' Despite the name, this property carries an Image object, not an index.
    ''' </summary>
    Public Property RightHeaderImageIndex() As Image
        Get
            ' This getter reads grd.RightHeaderImage. The other five image slots use names that
            ' end in Image on both the wrapper side and the grid side.
            Return grd.RightHeaderImage
        End Get
        Set(ByVal value As Image)
            grd.RightHeaderImage = value
        End Set
    End Property

    Public Property LeftFooter() As String
        Get
            Return grd.LeftFooterText
        End Get
        Set(ByVal value As String)
            ' The footer slots mirror the header slots one for one: text, Font and Image for each
            ' of left, center and right, each forwarded without change.
            grd.LeftFooterText = value
        End Set
    End Property

    Public Property LeftFooterFont() As Font
        Get
            Return grd.LeftFooterFont
        End Get
        Set(ByVal value As Font)
            grd.LeftFooterFont = value
        End Set
    End Property

    Public Property LeftFooterImage() As Image
        Get
            Return grd.LeftFooterImage
        End Get
        Set(ByVal value As Image)
            grd.LeftFooterImage = value
        End Set
    End Property

    Public Property CenterFooter() As String
        Get
            Return grd.CenterFooterText
        End Get
        Set(ByVal value As String)
            grd.CenterFooterText = value
        End Set
    End Property

    Public Property CenterFooterFont() As Font
        Get
            Return grd.CenterFooterFont
        End Get
        Set(ByVal value As Font)
            ' As with the header fonts, Nothing is passed through, and whatever the grid does with
            ' a missing font is decided there.
            grd.CenterFooterFont = value
        End Set
    End Property

    Public Property CenterFooterImage() As Image
        Get
            Return grd.CenterFooterImage
        End Get
        Set(ByVal value As Image)
            grd.CenterFooterImage = value
        End Set
    End Property

    Public Property RightFooter() As String
        Get
            Return grd.RightFooterText
        End Get
        Set(ByVal value As String)
            grd.RightFooterText = value
        End Set
    End Property

    Public Property RightFooterFont() As Font
        Get
            Return grd.RightFooterFont
        End Get
        Set(ByVal value As Font)
            grd.RightFooterFont = value
        End Set
    End Property

    Public Property RightFooterImage() As Image
        Get
            ' This is the last of the eighteen header and footer slot properties, six per
            ' position, and each forwards to the grid member of the same position and kind.
            Return grd.RightFooterImage
        End Get
        Set(ByVal value As Image)
            grd.RightFooterImage = value
        End Set
    End Property

    Public Property FitPaper() As Boolean
        Get
            Return grd.FitPaper
        End Get
        Set(ByVal value As Boolean)
            ' FitPaper and Zoom are sent to the grid separately. This wrapper does not combine
            ' them or let one override the other.
            grd.FitPaper = value
        End Set
    End Property

End Class
