''' <summary>
''' Adds the cell's row and column to the mouse data that the grid received.
''' </summary>
Public Class CellMouseEventArgs
    Inherits MouseEventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal e As MouseEventArgs)
        MyBase.New(e.Button, e.Clicks, e.X, e.Y, e.Delta)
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
