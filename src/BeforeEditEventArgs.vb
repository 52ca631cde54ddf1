''' <summary>
''' Event data for BeforeEditEventHandler: a row and column fixed by the constructor, plus a
''' writable Cancel flag. Cancel starts False and stays False unless a handler sets it. Because
''' every handler receives this same object, the flag's final value remains readable on it after the
''' handlers return.
''' </summary>
Public Class BeforeEditEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    Private xCancel As Boolean = False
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

    Public Property Cancel() As Boolean
        Get
            Return xCancel
        End Get
        Set(ByVal Value As Boolean)
            xCancel = Value
        End Set
    End Property

End Class
