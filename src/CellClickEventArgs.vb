' Mouse event data extended with the row and column of the clicked cell, for
' CellClickEventHandler. Inheriting MouseEventArgs lets handlers read the buttons, click count,
' position and wheel delta from the same object.
Imports System.Windows.Forms

Public Class CellClickEventArgs
    Inherits MouseEventArgs
    '------------------------------------------------------------------------------
    Private R As Integer
    Private C As Integer
    '------------------------------------------------------------------------------
    '------------------------------------------------------------------------------

    Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal mButtons As MouseButtons, ByVal iClicks As Integer, ByVal x As Integer, ByVal y As Integer, ByVal iDelta As Integer)
        ' The base constructor runs first and receives the mouse details unchanged; only Row and
        ' Col are stored by this class.
        MyBase.New(mButtons, iClicks, x, y, iDelta)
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
