''' <summary>
''' Carries a cell's row and column; a handler sets Cancel to stop the action.
''' </summary>
Public Class CellCancelEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    ''' <summary>
    ''' The constructor does not set this, so it starts False. In BeginCellEdit, a True value after
    ''' BeforeEdit or CellValidating makes the method exit before the editor opens or the toggled
    ''' value is stored.
    ''' </summary>
    Private xCancel As Boolean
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

    ''' <summary>
    ''' When several handlers are attached they share this one object, so the last value written
    ''' decides.
    ''' </summary>
    Public Property Cancel() As Boolean
        Get
            Return xCancel
        End Get
        Set(ByVal Value As Boolean)
            xCancel = Value
        End Set
    End Property

End Class
