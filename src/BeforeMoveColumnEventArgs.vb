''' <summary>
''' Carries the moved column and its drop position, which a handler may change.
''' </summary>
Public Class BeforeMoveColumnEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private C As Integer
    ''' <summary>
    ''' This starts as the drop position passed in. Whatever value a handler leaves here is the one
    ''' the raiser reads back.
    ''' </summary>
    Private xPosition As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Col As Integer, ByVal Position As Integer)
        C = Col
        xPosition = Position
    End Sub

    Public ReadOnly Property Col() As Integer
        Get
            Return C
        End Get
    End Property

    ''' <summary>
    ''' Only the target is writable, and no range check is made on the new value. Col itself stays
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
