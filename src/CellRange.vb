''' <summary>
''' A block of cells from FirstRow, FirstCol to LastRow, LastCol, as the grid keeps its selected
''' ranges in a Collection. Label is the range's key in that Collection (its first row as text).
''' </summary>
Public Class CellRange

    Public FirstRow As Integer
    Public FirstCol As Integer
    Public LastRow As Integer
    Public LastCol As Integer
    Public Label As String

End Class
