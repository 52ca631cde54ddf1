''' <summary>
''' Event data for BeforeUserResizeEventHandler, with a row and column that only the constructor can
''' set and a Cancel flag that handlers may write. Cancel is initialised to False, so leaving it
''' untouched means no cancellation. Whatever value the last handler writes stays on this shared
''' instance afterwards.
''' </summary>
Public Class BeforeUserResizeEventArgs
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
