''' <summary>
''' Carries a row and the error text to show on its header, which a handler sets.
''' </summary>
Public Class RowErrorTextNeededEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private xText As String
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal ErrorText As String)
        R = Row
        xText = ErrorText
    End Sub

    Public ReadOnly Property Row() As Integer
        Get
            Return R
        End Get
    End Property

    Public Property ErrorText() As String
        Get
            Return xText
        End Get
        Set(ByVal Value As String)
            xText = Value
        End Set
    End Property

End Class
