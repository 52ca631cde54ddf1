''' <summary>
''' Carries the corners of the new selection.
''' </summary>
Public Class AfterSelectionChangeEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private xFirstRow As Integer
    ''' <summary>
    ''' The corners are kept as given. Nothing orders them, so FirstRow can exceed LastRow if a
    ''' caller passes them that way.
    ''' </summary>
    Private xFirstCol As Integer
    Private xLastRow As Integer
    Private xLastCol As Integer
    '------------------------------------------------------------------------------

    Public Sub New(ByVal FirstRow As Integer, ByVal FirstCol As Integer, ByVal LastRow As Integer, ByVal LastCol As Integer)
        ' The arguments come in the order first row, first column, last row, last column, the same
        ' order that BeforeSelectionChangeEventArgs takes.
        xFirstRow = FirstRow
        xFirstCol = FirstCol
        xLastRow = LastRow
        xLastCol = LastCol
    End Sub

    Public ReadOnly Property FirstRow() As Integer
        Get
            Return xFirstRow
        End Get
    End Property

    Public ReadOnly Property FirstCol() As Integer
        Get
            Return xFirstCol
        End Get
    End Property

    ''' <summary>
    ''' LastRow and LastCol are the block's far corner and are read-only, like the first corner.
    ''' </summary>
    Public ReadOnly Property LastRow() As Integer
        Get
            Return xLastRow
        End Get
    End Property

    Public ReadOnly Property LastCol() As Integer
        Get
            Return xLastCol
        End Get
    End Property

End Class
