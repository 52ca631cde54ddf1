''' <summary>
''' Event data for AfterUserResizeEventHandler, holding a row index and a column index. The
''' constructor sets both once, and the Row and Col properties only read them back, so the values
''' stay fixed for every handler.
''' </summary>
Public Class AfterUserResizeEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    '------------------------------------------------------------------------------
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
