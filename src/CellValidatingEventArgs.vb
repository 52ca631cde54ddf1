''' <summary>
''' Event data for CellValidatingEventHandler: a row and column fixed at construction, and a Cancel
''' flag that starts False. The same instance reaches every attached handler in turn, so a later
''' handler sees an earlier handler's Cancel setting and can overwrite it.
''' </summary>
Public Class CellValidatingEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    Private xCancel As Boolean = False
    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer)
        R = Row
        C = Col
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

    Public Property Cancel() As Boolean
        Get
            Return xCancel
        End Get
        Set(ByVal Value As Boolean)
            xCancel = Value
        End Set
    End Property

End Class
