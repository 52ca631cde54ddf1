Partial Public Class grdView
    Inherits Control

#Region " Keyboard "

    ''' <summary>
    ''' Set by OnEnter and cleared by OnLeave, so that focus moving between the grid and its
    ''' editors does not enter the current cell again (Mono raises the grid's Enter for that).
    ''' </summary>
    Private _focusEntered As Boolean

    ''' <summary>
    ''' Navigation keys, from the grid and from an open editor (ProcessCmdKey runs for the focused
    ''' editor's keys too, before the editor sees them): each goes to its routine, which commits an
    ''' open edit first. Tab is left to the form when TabKeyBehavior is StandardTab.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Up
                Return MoveUp(keyData)
            Case Keys.Down
                Return MoveDown(keyData)
            Case Keys.PageUp
                Return PageUp(keyData)
            Case Keys.PageDown
                Return PageDown(keyData)
            Case Keys.Home
                If (keyData And Keys.Control) = Keys.Control Then Return TryChangeCellToStart(keyData)
            Case Keys.End
                If (keyData And Keys.Control) = Keys.Control Then Return TryChangeCellToEnd(keyData)
            Case Keys.Tab
                If HandleTabKey(keyData) Then Return True
            Case Keys.Enter
                MoveByDirection(keyData, CInt(_enterKeyBehavior))
                Return True
            Case Keys.Escape
                CloseEditor(keyData)
                Return True
        End Select
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' Keeps the key for the KeyDownEdit that StartEdit raises when the character that follows
    ''' opens an editor. Delete on the grid itself (editors do not come here) deletes the selection.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        _lastKeyData = e.KeyData
        MyBase.OnKeyDown(e)
        If e.KeyCode = Keys.Delete Then DeleteSelection(e.KeyData)
    End Sub

    ''' <summary>
    ''' A character typed on the grid opens the current cell's editor with that character.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        StartEdit(DrawMode2.Html, e.KeyChar, Nothing)
    End Sub

#End Region

End Class
