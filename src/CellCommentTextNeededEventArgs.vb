''' <summary>
''' Carries a cell and the comment text to show, which a handler sets.
''' </summary>
Public Class CellCommentTextNeededEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    ''' <summary>
    ''' This starts as the CommentText passed in, so if no handler sets it, the raiser's default
    ''' text is what comes back.
    ''' </summary>
    Private xText As String
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal CommentText As String)
        R = Row
        C = Col
        xText = CommentText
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

    ''' <summary>
    ''' Only the text is writable, and it gets no null or length check. Row and Col stay fixed.
    ''' </summary>
    Public Property CommentText() As String
        Get
            Return xText
        End Get
        Set(ByVal Value As String)
            xText = Value
        End Set
    End Property

End Class
