''' <summary>
''' Carries the cell whose value the data source refused and the exception; ThrowException rethrows it.
''' </summary>
Public Class DataErrorEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    Private xException As System.Exception
    ''' <summary>
    ''' The constructor does not set this, so ThrowException starts False, and only a handler's
    ''' write makes it True.
    ''' </summary>
    Private xThrow As Boolean
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal Exception As System.Exception)
        R = Row
        C = Col
        ' The exception is stored as given and exposed read-only, so a handler can inspect it but
        ' cannot replace it.
        xException = Exception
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

    Public ReadOnly Property Exception() As System.Exception
        Get
            Return xException
        End Get
    End Property

    ''' <summary>
    ''' When several handlers are attached they share this one object, so the last value written
    ''' decides whether the exception is rethrown.
    ''' </summary>
    Public Property ThrowException() As Boolean
        Get
            Return xThrow
        End Get
        Set(ByVal Value As Boolean)
            xThrow = Value
        End Set
    End Property

End Class
