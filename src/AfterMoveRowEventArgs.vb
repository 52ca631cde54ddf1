''' <summary>
''' Carries the moved row and the position it was moved to.
''' </summary>
Public Class AfterMoveRowEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    ''' <summary>
    ''' Both fields are set only in the constructor, and no member writes them afterwards, so the
    ''' values a handler reads are fixed.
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
    ''' Returned exactly as the constructor received it, with no range check.
    ''' </summary>
    Public ReadOnly Property Position() As Integer
        Get
            Return xPosition
        End Get
    End Property

End Class
