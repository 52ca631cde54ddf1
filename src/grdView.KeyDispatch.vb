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
    ''' open edit first. Tab is left to the form when TabKeyBehavior is StandardTab. An open editor
    ''' keeps Left and Right for its caret, and a dropped combo list keeps Up, Down and Enter to
    ''' step through its items and take one. With AutoClipboard and no editor open, Ctrl+C, Ctrl+X
    ''' and Ctrl+V copy, cut and paste the cells.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        Dim listDropped As Boolean = _isEditing AndAlso _comboDropped2
        Select Case keyData And Keys.KeyCode
            Case Keys.Up
                If Not listDropped Then Return MoveUp(keyData)
            Case Keys.Down
                If Not listDropped Then Return MoveDown(keyData)
            Case Keys.Left, Keys.Right
                If Not _isEditing Then Return MoveLeftOrRight(keyData)
            Case Keys.C, Keys.X, Keys.V
                If _autoClipboardEnabled AndAlso Not _isEditing AndAlso (keyData And Keys.Modifiers) = Keys.Control Then
                    HandleClipboardKey(keyData)
                    Return True
                End If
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
                If listDropped Then Exit Select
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
    ''' Ctrl+C and Ctrl+X put the selected cells on the clipboard as text, cells separated by tabs
    ''' and rows by line breaks (the form AddItem reads for a row); Ctrl+X then clears them as
    ''' Delete does. Ctrl+V writes such text through Items from the current cell rightwards and
    ''' downwards, as far as the grid reaches.
    ''' </summary>
    Private Sub HandleClipboardKey(ByVal keyData As Keys)
        If (keyData And Keys.KeyCode) = Keys.V Then
            Dim lines() As String = Split(My.Computer.Clipboard.GetText().Replace(vbCr, "").TrimEnd(ControlChars.Lf), vbLf)
            For row As Integer = 0 To Math.Min(UBound(lines), _rowCount - 1 - _currentRow)
                Dim cells() As String = Split(lines(row), vbTab)
                For col As Integer = 0 To Math.Min(UBound(cells), _columnCount - 1 - _currentColumn)
                    Items(_currentRow + row, _currentColumn + col) = cells(col)
                Next
            Next
            Return
        End If
        Dim rows As New List(Of String)
        For Each range As RenteTia.CellRange In _selectedRanges
            For row As Integer = range.FirstRow To range.LastRow
                Dim cells As New List(Of String)
                For col As Integer = range.FirstCol To range.LastCol
                    cells.Add(CStr(Items(row, col)))
                Next
                rows.Add(String.Join(vbTab, cells))
            Next
        Next
        Dim text As String = String.Join(Environment.NewLine, rows)
        ' The clipboard takes no empty text, so one empty cell empties it.
        If text = "" Then My.Computer.Clipboard.Clear() Else My.Computer.Clipboard.SetText(text)
        If (keyData And Keys.KeyCode) = Keys.X Then DeleteSelection(keyData)
    End Sub

    ''' <summary>
    ''' A character typed on the grid opens the current cell's editor with that character.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        StartEdit(EditStartMode.TypedKey, e.KeyChar, Nothing)
    End Sub

#End Region

End Class
