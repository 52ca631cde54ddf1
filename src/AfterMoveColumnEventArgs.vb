''' <summary>
''' Carries the moved column and the position it was moved to.
''' </summary>
Public Class AfterMoveColumnEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private C As Integer
    ''' <summary>
    ''' Both fields are set only in the constructor, and no member writes them afterwards, so the
    ''' values a handler reads are fixed.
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
    ''' Returned exactly as the constructor received it, with no range check.
    ''' </summary>
    Public ReadOnly Property Position() As Integer
        Get
            Return xPosition
        End Get
    End Property

End Class
