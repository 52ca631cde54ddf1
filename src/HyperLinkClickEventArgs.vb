''' <summary>
''' Carries the row and column of a clicked hyperlink and its URL to event handlers. Row and Col are
''' fixed when the object is built, while URL and Changed stay writable, so a handler can replace
''' the URL and set the flag.
''' </summary>
Public Class HyperLinkClickEventArgs
    Inherits EventArgs

    Private mvarRow As Int32
    Private mvarCol As Int32
    Private mvarURL As String
    Private mvarChanged As Boolean

    Public Sub New(ByVal Row As Int32, ByVal Col As Int32, ByVal URL As String)
        mvarRow = Row
        mvarCol = Col
        mvarURL = URL
        ' Changed starts False and becomes True only when a handler sets it through the property.
        mvarChanged = False
    End Sub

    Public ReadOnly Property Row() As Int32
        Get
            Return mvarRow
        End Get
    End Property

    Public ReadOnly Property Col() As Int32
        Get
            Return mvarCol
        End Get
    End Property

    Public Property URL() As String
        Get
            Return mvarURL
        End Get
        Set(ByVal Value As String)
            ' Assigning a new URL does not set Changed; a handler must set both itself.
            mvarURL = Value
        End Set
    End Property

    Public Property Changed() As Boolean
        Get
            Return mvarChanged
        End Get
        Set(ByVal Value As Boolean)
            mvarChanged = Value
        End Set
    End Property

End Class
