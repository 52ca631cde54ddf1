''' <summary>
''' Carries the moved row and its drop position, which a handler may change.
''' </summary>
Public Class BeforeMoveRowEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    ''' <summary>
    ''' This starts as the drop position passed in. Whatever value a handler leaves here is the one
    ''' the raiser reads back.
    ''' </summary>
    Private xPosition As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Position As Integer)
        R = Row
        xPosition = Position
    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return R
        End Get
    End Property

    ''' <summary>
    ''' Only the target is writable, and no range check is made on the new value. Row itself stays
    ''' read-only.
    ''' </summary>
    Public Property Position() As Integer
        Get
            Return xPosition
        End Get
        Set(ByVal Value As Integer)
            xPosition = Value
        End Set
    End Property

End Class
