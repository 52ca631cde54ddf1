''' <summary>
''' Carries the clicked link's cell and text; a handler sets Cancel to stop the click.
''' </summary>
Public Class BeforeHyperlinkClickEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    Private xURL As String
    ''' <summary>
    ''' The constructor does not set this, so it starts False, and only a handler's write can make
    ''' it True.
    ''' </summary>
    Private xCancel As Boolean
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal URL As String)
        R = Row
        C = Col
        ' The link text is stored unchanged and has no setter, so a handler can veto the click but
        ' cannot redirect it.
        xURL = URL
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

    Public ReadOnly Property URL() As String
        Get
            Return xURL
        End Get
    End Property

    ''' <summary>
    ''' Cancel is the only writable member. When several handlers are attached they share this one
    ''' object, so the last value written is the one the raiser reads.
    ''' </summary>
    Public Property Cancel() As Boolean
        Get
            Return xCancel
        End Get
        Set(ByVal Value As Boolean)
            xCancel = Value
        End Set
    End Property

End Class
