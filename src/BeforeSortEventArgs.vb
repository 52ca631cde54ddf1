''' <summary>
''' Carries the sort column and its order; a handler that leaves None or Auto in Order cancels the sort.
''' </summary>
Public Class BeforeSortEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private C As Integer
    Private xOrder As SortOrder
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Col As Integer, ByVal Order As SortOrder)
        C = Col
        xOrder = Order
    End Sub

    Public ReadOnly Property Col() As Integer
        Get
            Return C
        End Get
    End Property

    Public Property Order() As SortOrder
        Get
            Return xOrder
        End Get
        Set(ByVal Value As SortOrder)
            xOrder = Value
        End Set
    End Property

End Class
