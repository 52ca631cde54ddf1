''' <summary>
''' Carries the current cell before and after a move.
''' </summary>
Public Class AfterRowColChangeEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private xOldRow As Integer
    ''' <summary>
    ''' All four indexes are stored as passed and are read-only afterwards. Nothing checks that they
    ''' lie in range or that the old cell differs from the new one.
    ''' </summary>
    Private xOldCol As Integer
    Private xNewRow As Integer
    Private xNewCol As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal OldRow As Integer, ByVal OldCol As Integer, ByVal NewRow As Integer, ByVal NewCol As Integer)
        ' The arguments come in the order old row, old column, new row, new column. Passing the
        ' pairs swapped would report the move backwards without any error.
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

    ''' <summary>
    ''' NewRow and NewCol name the cell that the move ended on.
    ''' </summary>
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

End Class
