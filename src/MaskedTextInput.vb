''' <summary>
''' A TextBox that limits input to the character set picked by EditMask, checking typed characters
''' in OnKeyPress and clipboard pastes in OnKeyDown. The numeric modes also allow one leading minus
''' sign and one decimal separator, cap the digits after the separator at DecimalLength, and respect
''' MaxLength. The letter modes can force upper or lower case. OnKeyDown handles the Control
''' shortcuts for paste, copy, cut and select-all itself, and on paste sets _cntrlkey so that
''' OnKeyPress swallows the next KeyPress; OnEnter clears that flag. CharIsOK is the per-character
''' test shared by the paste path and by the Text setter while KeyFromGrid is set, and WndProc shows
''' the context menu only while ShowContextMenu is True.
''' </summary>
Friend Class MaskedTextInput
    Inherits TextBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Defaults: Any accepts every character, and a DecimalLength of -1 turns off every
        ' decimal-length check, because those checks only run when _dlen >= 0. The separator is a
        ' fixed "." rather than one read from the culture.
        _emsk = EditMask.Any : _dlen = -1 : _showcm = True : _decsep = "." : _keyFrmGrid = False : _cntrlkey = False
    End Sub


#Region "Properties"
    'Propertyies and Variables......
    ' Allowed Entry
    Private _emsk As EditMask
    Public Property EditMask() As EditMask
        Get
            Return _emsk
        End Get
        Set(ByVal Value As EditMask)
            If _emsk = Value Then Exit Property
            _emsk = Value
        End Set
    End Property
    ' Decimal length for numaric character entry
    Private _dlen As Int16
    ''' <summary>
    ''' A negative value means no limit, 0 forbids the separator entirely (it is rejected when typed
    ''' or pasted), and a positive value is the most characters allowed after the separator.
    ''' </summary>
    Public Property DecimalLength() As Int16
        Get
            Return _dlen
        End Get
        Set(ByVal Value As Int16)
            If _dlen = Value Then Exit Property
            _dlen = Value
        End Set
    End Property

    'Decimal Separator
    Private _decsep As String
    ''' <summary>
    ''' Expected to be a single character: it is compared with single pasted characters and placed
    ''' inside Like bracket lists, where each of its characters would become an allowed character.
    ''' </summary>
    Public Property DecimalSeparator() As String
        Get
            Return _decsep
        End Get
        Set(ByVal Value As String)
            If _decsep = Value Then Exit Property
            _decsep = Value
        End Set
    End Property

    Dim _keyFrmGrid As Boolean
    ''' <summary>
    ''' A one-shot flag: the next Text assignment that changes the text checks and case-converts the
    ''' value, then clears the flag.
    ''' </summary>
    Public Property KeyFromGrid() As Boolean
        Get
            Return _keyFrmGrid
        End Get
        Set(ByVal Value As Boolean)
            _keyFrmGrid = Value
        End Set
    End Property

    ' ---- Show Context Menu
    Private _showcm As Boolean
    ''' <summary>
    ''' Read by WndProc each time the context-menu message arrives.
    ''' </summary>
    Public Property ShowContextMenu() As Boolean
        Get
            Return _showcm
        End Get
        Set(ByVal Value As Boolean)
            _showcm = Value
        End Set
    End Property

#End Region

#Region " Events "
    ''' <summary>
    ''' Tests only whether one character belongs to the current mode's set. Position, count and
    ''' length rules are left to the callers. Upper and Lower modes accept both cases here, so
    ''' callers convert the case afterwards. Example: in Numeric mode with "." the pattern is
    ''' "[-.0-9]", so '7', '-' and '.' pass and 'a' fails.
    ''' </summary>
    Private Function CharIsOK(ByVal ch As Char) As Boolean
        Dim exc As Boolean = False
        Dim exst As String = Chr(214) & Chr(196) & Chr(220) & Chr(246) & Chr(228) & Chr(252) & Chr(223)    ' ÖÄÜöäüß
        Select Case _emsk
            Case EditMask.Any : exc = True
            Case EditMask.Numeric
                If CStr(ch) Like "[-" & _decsep & "0-9]" Then exc = True
            Case EditMask.PositiveNumeric
                If CStr(ch) Like "[" & _decsep & "0-9]" Then exc = True
            Case EditMask.Integers
                If CStr(ch) Like "[-0-9]" Then exc = True
            Case EditMask.PositiveIntegers
                If CStr(ch) Like "[0-9]" Then exc = True
            Case EditMask.Letter
                If CStr(ch) Like "[a-zA-Z" & exst & "]" Then exc = True
            Case EditMask.LetterNumeric
                If CStr(ch) Like "[a-zA-Z" & exst & "0-9]" Then exc = True
            Case EditMask.Upper
                If CStr(ch) Like "[a-zA-Z" & exst & "]" Then exc = True
            Case EditMask.UpperNumeric
                If CStr(ch) Like "[a-zA-Z" & exst & "0-9]" Then exc = True
            Case EditMask.Lower
                If CStr(ch) Like "[a-zA-Z" & exst & "]" Then exc = True
            Case EditMask.LowerNumeric
                If CStr(ch) Like "[a-zA-Z" & exst & "0-9]" Then exc = True
            Case EditMask.ChqNo
                If CStr(ch) Like "[0-9]" Then exc = True
        End Select
        Return exc
    End Function

    ' ------- Override OnEnter Event

    Dim _cntrlkey As Boolean
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        ' Clears a paste flag whose KeyPress never arrived, so the first character typed after
        ' focus returns is not swallowed.
        _cntrlkey = False
    End Sub

    'Override OnKeyDown
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        MyBase.OnKeyDown(e)
        Dim s As String
        Dim c As String
        Dim i As Integer
        Dim p, l As Integer
        Dim sptcnt As Short = 0
        ' Paste is all-or-nothing: each check below leaves through Exit Sub with the text
        ' unchanged, and only a value that passes every check is inserted.
        If e.KeyCode = Keys.V And e.Control Then
            ' Set before the ReadOnly and validation exits, so even a rejected paste has its
            ' following KeyPress swallowed.
            _cntrlkey = True
            ' Handled keeps the box's own shortcut handling (Mono's TextBoxBase runs it after
            ' KeyDown) from pasting a second time, unfiltered. The same holds for C, X and A.
            e.Handled = True
            If Me.ReadOnly = True Then Exit Sub
            s = My.Computer.Clipboard.GetText
            If s.Length = 0 Then Exit Sub
            ' Walks the clipboard text one character at a time, since Mid is 1-based. In numeric
            ' modes a minus is allowed only as the first character and at most one separator is
            ' allowed. Example: "-1.5" passes in Numeric, while "1-5" stops at i = 2.
            For i = 1 To s.Length
                c = Mid(s, i, 1)
                If (_emsk = EditMask.Integers Or _emsk = EditMask.Numeric Or _emsk = EditMask.PositiveIntegers Or _emsk = EditMask.PositiveNumeric) Then
                    If c = "-" And i <> 1 Then Exit Sub
                    If c = _decsep Then
                        sptcnt += 1
                        If sptcnt > 1 Then Exit Sub
                    End If
                End If
                If CharIsOK(CChar(c)) = False Then Exit Sub
            Next

            If (_emsk = EditMask.Integers Or _emsk = EditMask.Numeric Or _emsk = EditMask.PositiveIntegers Or _emsk = EditMask.PositiveNumeric) Then
                ' The merged text may hold only one minus, so the paste is refused when both the
                ' box and the clipboard contain one, unless the selection being replaced holds the
                ' box's minus.
                If ((InStr(Me.Text, "-") > 0) And (InStr(s, "-")) And (InStr(Me.SelectedText, "-") = 0)) Then Exit Sub
                ' A pasted minus must land at position 0.
                If (InStr(s, "-") > 0) And (Me.SelectionStart > 0) Then Exit Sub
                ' The same single-separator rule as for the minus, applied to the decimal
                ' separator.
                If InStr(Me.Text, _decsep) > 0 And InStr(s, _decsep) And InStr(Me.SelectedText, _decsep) = 0 Then Exit Sub
            End If

            If (_emsk = EditMask.Numeric) Or (_emsk = EditMask.PositiveNumeric) Then
                If _dlen >= 0 Then
                    p = InStr(s, _decsep)
                    If p > 0 Then
                        ' Counts the pasted characters after the separator plus the box text after
                        ' the selection end. Example: _dlen = 2, box "12" with the caret at 2 and
                        ' s = "3.456" gives p = 2 and 5 - 2 + 2 - 2 - 0 = 3 > 2, so the paste is
                        ' rejected.
                        If _dlen = 0 Or (Len(s) - p + Len(Me.Text) - Me.SelectionStart - Me.SelectionLength) > _dlen Then Exit Sub
                    End If
                    p = InStr(Me.Text, _decsep)
                    If p > 0 Then
                        l = Me.SelectionStart
                        ' InStr is 1-based and SelectionStart is 0-based, so p <= l means the
                        ' existing separator lies before the caret. Example: box "1.5", caret 3, s
                        ' = "67" gives 3 - 2 + 2 = 3 > 2 when _dlen is 2.
                        If p <= l Then
                            If (Len(Me.Text) - p + Len(s)) > _dlen Then
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
            If Me.MaxLength > 0 Then
                ' The selected text is replaced, so its length is given back. Example: MaxLength
                ' 5, text "1234", no selection and s = "56" gives 6 > 5, so the paste is rejected.
                If Len(Me.Text) + Len(s) - Me.SelectionLength > Me.MaxLength Then Exit Sub
            End If
            ' CharIsOK accepted both cases, so the whole pasted string is converted here.
            If _emsk = EditMask.Lower Or _emsk = EditMask.LowerNumeric Then
                s = LCase(s)
            ElseIf _emsk = EditMask.Upper Or _emsk = EditMask.UpperNumeric Then
                s = UCase(s)
            End If
            ' Replaces the selection, or inserts at the caret when nothing is selected.
            Me.SelectedText = s
        ElseIf e.KeyCode = Keys.C And e.Control Then
            e.Handled = True
            ' Leaves the clipboard untouched when nothing is selected.
            If Not String.IsNullOrEmpty(Me.SelectedText) Then My.Computer.Clipboard.SetText(Me.SelectedText)
        ElseIf e.KeyCode = Keys.X And e.Control Then
            e.Handled = True
            ' Copies and then clears the selection. A read-only box keeps both its text and the
            ' clipboard.
            If Not String.IsNullOrEmpty(Me.SelectedText) And Me.ReadOnly = False Then My.Computer.Clipboard.SetText(Me.SelectedText) : Me.SelectedText = ""
        ElseIf e.KeyCode = Keys.A And e.Control Then
            e.Handled = True
            ' Select-all is done by hand because Handled is set above.
            Me.SelectionStart = 0
            Me.SelectionLength = Len(Me.Text)
        End If
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        MyBase.OnKeyPress(e)
        Dim p, l As Integer
        Dim exst As String
        ' Swallows the KeyPress produced by the paste keystroke, then resets the flag so later
        ' keys are judged normally.
        If _cntrlkey Then
            _cntrlkey = False
            e.Handled = True
            Exit Sub
        End If
        exst = Chr(214) & Chr(196) & Chr(220) & Chr(246) & Chr(228) & Chr(252) & Chr(223)    ' "ÖÄÜöäüß"
        Select Case _emsk
            Case EditMask.Any

            Case EditMask.Numeric
                ' Asc codes 8 and 13 (backspace and carriage return) skip every check in each
                ' mode.
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[-" & _decsep & "0-9]" Then
                        e.Handled = True
                        Exit Sub
                    End If
                    ' A typed separator is refused when one already exists (unless all text is
                    ' selected), when _dlen is 0, or when more than _dlen characters would follow
                    ' it. Example: _dlen 2, text "12345", caret 2 gives 5 - 2 - 0 = 3 > 2, so it
                    ' is refused.
                    If CStr(e.KeyChar) = _decsep Then
                        If InStr(Me.Text, _decsep) > 0 And Not Me.SelectionLength = Len(Me.Text) Then
                            e.Handled = True
                            Exit Sub
                        ElseIf _dlen = 0 Then
                            e.Handled = True
                            Exit Sub
                        ElseIf _dlen > 0 And Len(Me.Text) - Me.SelectionStart - Me.SelectionLength > _dlen Then
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                    If _dlen >= 0 Then
                        p = InStr(Me.Text, _decsep)
                        If p > 0 Then
                            l = Me.SelectionStart
                            If p <= l Then
                                ' Once the separator lies before the caret, a key is refused if
                                ' the caret is already _dlen places past it or the decimal part is
                                ' full. Example: "1.25", _dlen 2, caret 4 gives p = 2 and l - p =
                                ' 2, so the key is refused.
                                If l - p >= _dlen Or Len(Me.Text) - p >= _dlen Then
                                    e.Handled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                    ' When the whole text is selected the key replaces everything, so the length
                    ' and sign checks below are skipped.
                    If Me.SelectionLength = Len(Me.Text) And Me.SelectionStart = 0 Then Exit Sub
                    If Me.MaxLength > 0 Then
                        If Len(Me.Text) >= Me.MaxLength Then
                            e.Handled = True
                            Exit Sub
                        ElseIf CStr(e.KeyChar) = _decsep And Len(Me.Text) = Me.MaxLength - 1 And _
                                Me.SelectionStart = Me.MaxLength - 1 Then
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                    ' A minus is accepted only once and only at position 0.
                    If CStr(e.KeyChar) = "-" Then
                        If InStr(Me.Text, "-") > 0 Then
                            e.Handled = True
                            Exit Sub
                        ElseIf Me.SelectionStart > 0 Then
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                End If
            Case EditMask.PositiveNumeric
                ' Mirrors the Numeric branch without the minus rules; '-' is not in this pattern.
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[" & _decsep & "0-9]" Then
                        e.Handled = True
                        Exit Sub
                    End If
                    If CStr(e.KeyChar) = _decsep Then
                        If InStr(Me.Text, _decsep) > 0 And Not Me.SelectionLength = Len(Me.Text) Then
                            e.Handled = True
                            Exit Sub
                        ElseIf _dlen = 0 Then
                            e.Handled = True
                            Exit Sub
                        ElseIf _dlen > 0 And Len(Me.Text) - Me.SelectionStart - Me.SelectionLength > _dlen Then
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                    If _dlen >= 0 Then
                        p = InStr(Me.Text, _decsep)
                        If p > 0 Then
                            l = Me.SelectionStart
                            If p <= l Then
                                If l - p >= _dlen Or Len(Me.Text) - p >= _dlen Then
                                    e.Handled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    If Me.SelectionLength = Len(Me.Text) And Me.SelectionStart = 0 Then Exit Sub
                    If Me.MaxLength > 0 Then
                        If Len(Me.Text) >= Me.MaxLength Then
                            e.Handled = True
                            Exit Sub
                        ElseIf CStr(e.KeyChar) = _decsep And Len(Me.Text) = Me.MaxLength - 1 And _
                                Me.SelectionStart = Me.MaxLength - 1 Then
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                End If

            Case EditMask.Integers
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[-0-9]" Then
                        e.Handled = True
                        Exit Sub
                    End If
                    ' Here MaxLength is checked before the select-all exit, so a box at MaxLength
                    ' refuses a digit even when all of its text is selected.
                    If Me.MaxLength > 0 Then
                        If Len(Me.Text) >= Me.MaxLength Then
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                    If Me.SelectionLength = Len(Me.Text) And Me.SelectionStart = 0 Then Exit Sub
                    If CStr(e.KeyChar) = "-" Then
                        If InStr(Me.Text, "-") > 0 Then
                            e.Handled = True
                            Exit Sub
                        ElseIf Me.SelectionStart > 0 Then
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                End If
            Case EditMask.PositiveIntegers
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[0-9]" Then
                        e.Handled = True
                        Exit Sub
                    End If
                    If Me.MaxLength > 0 Then
                        If Len(Me.Text) >= Me.MaxLength Then
                            e.Handled = True
                            Exit Sub
                        End If
                    End If
                    If Me.SelectionLength = Len(Me.Text) And Me.SelectionStart = 0 Then Exit Sub
                End If

            Case EditMask.Letter
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[a-zA-Z" & exst & "]" Then
                        e.Handled = True
                    End If
                End If
            Case EditMask.LetterNumeric
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[a-zA-Z" & exst & "0-9]" Then
                        e.Handled = True
                    End If
                End If
            Case EditMask.Upper
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[a-zA-Z" & exst & "]" Then
                        e.Handled = True
                    Else
                        ' Rewriting KeyChar changes the character the base TextBox inserts, so the
                        ' case is forced while typing.
                        e.KeyChar = Char.ToUpper(e.KeyChar)
                    End If
                End If
            Case EditMask.UpperNumeric
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[a-zA-Z" & exst & "0-9]" Then
                        e.Handled = True
                    Else
                        e.KeyChar = Char.ToUpper(e.KeyChar)
                    End If
                End If
            Case EditMask.Lower
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[a-zA-Z" & exst & "]" Then
                        e.Handled = True
                    Else
                        e.KeyChar = Char.ToLower(e.KeyChar)
                    End If
                End If
            Case EditMask.LowerNumeric
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    If Not CStr(e.KeyChar) Like "[a-zA-Z" & exst & "0-9]" Then
                        e.Handled = True
                    Else
                        e.KeyChar = Char.ToLower(e.KeyChar)
                    End If
                End If

            Case EditMask.ChqNo
                If Not Asc(e.KeyChar) = 8 And Not Asc(e.KeyChar) = 13 Then
                    ' Digits only. The length check runs only for digits that are accepted.
                    If Not CStr(e.KeyChar) Like "[0-9]" Then
                        e.Handled = True
                    Else
                        If Me.MaxLength > 0 Then
                            If Len(Me.Text) >= Me.MaxLength Then
                                e.Handled = True
                                Exit Sub
                            End If
                        End If
                        If Me.SelectionLength = Len(Me.Text) And Me.SelectionStart = 0 Then Exit Sub
                    End If
                End If
        End Select
    End Sub


    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get

        Set(ByVal Value As String)
            ' Returns before the flag is cleared, so assigning the current text leaves KeyFromGrid
            ' set for the next assignment that differs.
            If MyBase.Text = Value Then Exit Property
            If _keyFrmGrid Then
                _keyFrmGrid = False
                ' CChar takes only the first character of Value, so only that character is
                ' checked. A failing value clears the text, while a passing one keeps all its
                ' characters and gets the mode's case.
                If Not CharIsOK(CChar(Value)) Then
                    Value = ""
                Else
                    If _emsk = EditMask.Lower Or _emsk = EditMask.LowerNumeric Then
                        Value = LCase(Value)
                    ElseIf _emsk = EditMask.Upper Or _emsk = EditMask.UpperNumeric Then
                        Value = UCase(Value)
                    End If
                End If
            End If
            MyBase.Text = Value
        End Set
    End Property

#End Region

#Region "Context Menu"
    ' Code to handle context menu
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Hack to supress the context menu
        Select Case m.Msg
            Case &H7B   ' show context menu
                ' When ShowContextMenu is False the message is not passed on, so no menu appears.
                ' Every other message goes to the base unchanged.
                If Me._showcm Then MyBase.WndProc(m)
            Case Else
                MyBase.WndProc(m)
        End Select
    End Sub

#End Region


End Class
