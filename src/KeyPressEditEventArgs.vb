''' <summary>
''' Adds the cell's row and column to the character typed in the cell's editor.
''' </summary>
Public Class KeyPressEditEventArgs
    Inherits KeyPressEventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal KeyChar As Char)
        MyBase.New(KeyChar)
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
