''' <summary>
''' Carries the grid's error number and its message.
''' </summary>
Public Class ErrorInfoEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private xCode As Integer
    ''' <summary>
    ''' The code and message are stored as given. Nothing checks that they belong together;
    ''' ResizeGrid, for example, pairs its code with GetErrorMessage of that code.
    ''' </summary>
    Private xMessage As String
    '------------------------------------------------------------------------------

    Public Sub New(ByVal ErrorCode As Integer, ByVal ErrorMessage As String)
        ' Both values are read-only after construction.
        xCode = ErrorCode
        xMessage = ErrorMessage
    End Sub

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return xCode
        End Get
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            Return xMessage
        End Get
    End Property

End Class
