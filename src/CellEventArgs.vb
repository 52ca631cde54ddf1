''' <summary>
''' Carries the row and column of a cell, fixed at construction.
''' </summary>
Public Class CellEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer)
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
