''' <summary>
''' Adds the cell's row and column to the key data of a key pressed in the cell's editor.
''' </summary>
Public Class KeyEditEventArgs
    Inherits KeyEventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal KeyData As Keys)
        MyBase.New(KeyData)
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

End Class
