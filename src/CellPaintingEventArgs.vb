''' <summary>
''' Carries the cell being painted; a handler that draws it itself sets Handled.
''' </summary>
Public Class CellPaintingEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    ''' <summary>
    ''' This holds the Graphics object that was passed in. None is created here.
    ''' </summary>
    Private xGraphics As System.Drawing.Graphics
    ''' <summary>
    ''' RectangleF is a structure, so the bounds are a copy. Changing the stored value does not
    ''' affect the raiser's rectangle, and the property has no setter anyway.
    ''' </summary>
    Private xBounds As System.Drawing.RectangleF
    ''' <summary>
    ''' The cell content as the raiser passed it. It is read-only here, so a handler can draw it but
    ''' cannot change the stored cell through these args.
    ''' </summary>
    Private xValue As Object
    ''' <summary>
    ''' The constructor does not set this, so it starts False. The raiser reads it after the event
    ''' to decide whether to draw the cell itself.
    ''' </summary>
    Private xHandled As Boolean
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal Graphics As System.Drawing.Graphics, ByVal CellBounds As System.Drawing.RectangleF, ByVal Value As Object)
        ' The arguments come in the order row, column, graphics, bounds, value, and all of them
        ' except Handled are fixed from then on.
        R = Row
        C = Col
        xGraphics = Graphics
        xBounds = CellBounds
        xValue = Value
    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return R
        End Get
    End Property

    Public ReadOnly Property Col() As Integer
        Get
            Return C
        End Get
    End Property

    Public ReadOnly Property Graphics() As System.Drawing.Graphics
        Get
            Return xGraphics
        End Get
    End Property

    Public ReadOnly Property CellBounds() As System.Drawing.RectangleF
        Get
            Return xBounds
        End Get
    End Property

    Public ReadOnly Property Value() As Object
        Get
            Return xValue
        End Get
    End Property

    Public Property Handled() As Boolean
        Get
            Return xHandled
        End Get
        Set(ByVal Value As Boolean)
            xHandled = Value
        End Set
    End Property

End Class
