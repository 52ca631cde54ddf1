''' <summary>
''' Carries a cell's row and column and its Value, which the handler reads or sets.
''' </summary>
Public Class CellValueEventArgs
    Inherits System.EventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    ''' <summary>
    ''' The constructor does not set this, so Value starts as Nothing. For CellValueNeeded the grid
    ''' reads it after the handlers run. For CellValuePushed the grid sets it before raising, as
    ''' BeginCellEdit and CommitEdit do.
    ''' </summary>
    Private xValue As Object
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
    ''' If no CellValueNeeded handler sets Value, BeginCellEdit gets Nothing back. For a check box,
    ''' Nothing toggles to "True", and a text editor opens empty with its caret at 0.
    ''' </summary>
    Public Property Value() As Object
        Get
            Return xValue
        End Get
        Set(ByVal Value As Object)
            xValue = Value
        End Set
    End Property

End Class
