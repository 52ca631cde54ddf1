''' <summary>
''' Carries the current cell before and after a move; a handler sets Cancel to keep the old cell.
''' </summary>
Public Class BeforeRowColChangeEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private xOldRow As Integer
    ''' <summary>
    ''' No index has a setter, so a handler can only veto the move and cannot send it to another
    ''' cell.
    ''' </summary>
    Private xOldCol As Integer
    Private xNewRow As Integer
    Private xNewCol As Integer
    ''' <summary>
    ''' Neither constructor sets this, so Cancel always starts False.
    ''' </summary>
    Private xCancel As Boolean
    '------------------------------------------------------------------------------

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The parameterless constructor above leaves all four indexes at 0. This one fills them in the
    ''' order old row, old column, new row, new column.
    ''' </summary>
    Public Sub New(ByVal OldRow As Integer, ByVal OldCol As Integer, ByVal NewRow As Integer, ByVal NewCol As Integer)
        xOldRow = OldRow
        xOldCol = OldCol
        xNewRow = NewRow
        xNewCol = NewCol
    End Sub

    Public ReadOnly Property OldRow() As Integer
        Get
            Return xOldRow
        End Get
    End Property

    Public ReadOnly Property OldCol() As Integer
        Get
            Return xOldCol
        End Get
    End Property

    Public ReadOnly Property NewRow() As Integer
        Get
            Return xNewRow
        End Get
    End Property

    Public ReadOnly Property NewCol() As Integer
        Get
            Return xNewCol
        End Get
    End Property

    ''' <summary>
    ''' When several handlers are attached they share this one object, so the last value any of them
    ''' writes decides whether the move is kept.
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
