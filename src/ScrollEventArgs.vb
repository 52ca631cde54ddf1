''' <summary>
''' Carries the grid's new top row and left column after a scroll, -1 for the one that did not
''' move; Row and Col come from CellEventArgs.
''' </summary>
Public Class ScrollEventArgs
    Inherits CellEventArgs

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer)
        MyBase.New(Row, Col)
    End Sub

End Class
