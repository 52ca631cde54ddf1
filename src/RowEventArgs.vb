''' <summary>
''' Carries a row index, fixed at construction.
''' </summary>
Public Class RowEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer)
        ' The row is stored unchanged with no range check, and it has no setter, so handlers
        ' cannot alter it.
        R = Row
    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return R
        End Get
    End Property

End Class
