''' <summary>
''' Holds one list entry as a mutable pair of display text and image index. The constructor sets
''' both, and the properties replace either without checks, storing any value as given.
''' </summary>
Friend Class ListItem
    Private m_Text As String
    Private m_ImageIndex As Integer

    Public Sub New(ByVal Name As String, ByVal imgIndex As Integer)
        Me.m_Text = Name
        Me.m_ImageIndex = imgIndex
    End Sub

    Public Property Text As String
        Get
            Return Me.m_Text
        End Get
        Set(value As String)
            Me.m_Text = value
        End Set
    End Property

    Public Property ImageIndex As Integer
        Get
            Return Me.m_ImageIndex
        End Get
        Set(value As Integer)
            Me.m_ImageIndex = value
        End Set
    End Property

End Class
