''' <summary>
''' Carries a row index; a handler sets Cancel to stop the action.
''' </summary>
Public Class RowCancelEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private xCancel As Boolean
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer)
        R = Row
    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return R
        End Get
    End Property

    Public Property Cancel() As Boolean
        Get
            Return xCancel
        End Get
        Set(ByVal Value As Boolean)
            xCancel = Value
        End Set
    End Property

End Class
