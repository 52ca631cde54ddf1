''' <summary>
''' Carries the sorted column and the order it was sorted in.
''' </summary>
Public Class AfterSortEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private C As Integer
    ''' <summary>
    ''' Order only reports the sort here. The matching BeforeSortEventArgs makes Order writable so
    ''' that a handler can change it.
    ''' </summary>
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

    Public ReadOnly Property Order() As SortOrder
        Get
            Return xOrder
        End Get
    End Property

End Class
