Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' Keyboard navigation and in-cell editing on a shown grid with one column of each cell type,
''' driven by key messages as the message loop hands them over (PreProcessMessage, then the
''' focused control's WndProc), and the editor rules they rest on.
''' </summary>
Public Class KeyboardEditTests

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_KEYUP As Integer = &H101
    Private Const WM_CHAR As Integer = &H102

    ''' <summary>
    ''' The grid file that OpenFile reads: 30 rows under one header row; columns 1 to 7 are
    ''' TextBox, HyperLink, Button, Calendar, ComboBox (list 1), CheckBox and a Numeric text box
    ''' with two decimals. Row 1 holds values. hiddenColumn, where given, is hidden.
    ''' </summary>
    Private Shared Function GridFile(ByVal gridSettings As String, ByVal hiddenColumn As Integer) As String
        Dim kinds() As String = {"TextBox", "TextBox", "HyperLink", "Button", "Calendar", "ComboBox", "CheckBox", "TextBox"}
        Dim values() As String = {"", "alpha", "http://x.org", "btn", "2026-03-05", "Apple", "True", "1.5"}
        Dim sb As New StringBuilder()
        sb.Append("<RenteTia.NET><Document><GUID>ddcd5ea2-9d4c-4e1e-947f-10def8295c6d</GUID></Document><Grid>")
        sb.Append("<Font Name=""DejaVu Sans"" Size=""8.25"" /><RowCount>31</RowCount><ColCount>8</ColCount>" & gridSettings)
        sb.Append("<Window TopRow=""1"" LeftCol=""1"" /><ActiveCell Row=""1"" Col=""1"" /></Grid>")
        sb.Append("<ComboBoxes><ComboBox ID=""1"" AutoComplete=""True"" DropDownStyle=""DropDown"" DropDownWidth=""0"" MaxDropDownItems=""8"" Sorted=""False"">")
        sb.Append("<Item>Apple</Item><Item>Banana</Item><Item>Cherry</Item></ComboBox></ComboBoxes><Formats TTL=""7"" DEF=""0"">")
        For f As Integer = 0 To 7
            sb.Append("<Format ID=""" & f & """><Alignment>LeftCenter</Alignment><PictureAlignment>LeftCenter</PictureAlignment>")
            sb.Append("<BackColor>#FFFFFF</BackColor><ForeColor>#0</ForeColor><Font Name=""DejaVu Sans"" Size=""8.25"" />")
            sb.Append("<EditMask>" & If(f = 7, "Numeric", "Any") & "</EditMask><CellType>" & kinds(f) & "</CellType><FormatString />")
            sb.Append("<DecimalLength>" & If(f = 7, 2, -1) & "</DecimalLength><MaxLength>0</MaxLength><WrapText>False</WrapText>")
            sb.Append("<Locked>False</Locked><RefCount>" & If(f = 0, 218, 4) & "</RefCount></Format>")
        Next
        sb.Append("</Formats><Columns>")
        For c As Integer = 1 To 7
            sb.Append("<Column Col=""" & c & """><Width>90</Width><Hidden>" & (c = hiddenColumn) & "</Hidden><FixedAlignment>CenterCenter</FixedAlignment>")
            sb.Append("<ComboID>" & If(c = 5, 1, -1) & "</ComboID><DateStyle>flexDate</DateStyle><Locked>False</Locked><SortType>ByString</SortType></Column>")
        Next
        sb.Append("</Columns><Cells>")
        For r As Integer = 1 To 4
            For c As Integer = 1 To 7
                sb.Append("<Cell Row=""" & r & """ Col=""" & c & """ Format=""" & c & """>" & If(r = 1, values(c), "") & "</Cell>")
            Next
        Next
        sb.Append("</Cells></RenteTia.NET>")
        Dim path As String = System.IO.Path.GetTempFileName()
        File.WriteAllText(path, sb.ToString())
        Return path
    End Function

    Private Shared Function ShowGrid(ByVal form As Form, Optional ByVal gridSettings As String = "", Optional ByVal hiddenColumn As Integer = 0) As grdView
        Dim grid As New grdView()
        grid.Dock = DockStyle.Fill
        form.ClientSize = New Size(760, 200)
        form.Controls.Add(grid)
        Dim path As String = GridFile(gridSettings, hiddenColumn)
        grid.OpenFile(path)
        File.Delete(path)
        form.Show()
        FocusOn(grid)
        Return grid
    End Function

    ''' <summary>Focus, once the shown window can take it.</summary>
    Private Shared Sub FocusOn(ByVal target As Control)
        For i As Integer = 1 To 20
            Pump()
            target.Focus()
            If target.Focused Then Exit For
            Threading.Thread.Sleep(20)
        Next
        Pump()
    End Sub

    Private Shared Sub Pump()
        For i As Integer = 1 To 5
            Application.DoEvents()
        Next
    End Sub

    Private Shared Function FocusedIn(ByVal c As Control) As Control
        For Each child As Control In c.Controls
            Dim f As Control = FocusedIn(child)
            If f IsNot Nothing Then Return f
        Next
        If c.Focused Then Return c
        Return Nothing
    End Function

    ''' <summary>One message as the loop hands it to the focused control.</summary>
    Private Shared Sub Send(ByVal root As Control, ByVal msg As Integer, ByVal code As Integer)
        Dim target As Control = FocusedIn(root)
        If target Is Nothing Then target = root
        Dim m As Message = Message.Create(target.Handle, msg, New IntPtr(code), IntPtr.Zero)
        If Not target.PreProcessMessage(m) Then
            GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {m})
        End If
        Pump()
    End Sub

    Private Shared Sub Press(ByVal root As Control, ByVal key As Keys)
        Send(root, WM_KEYDOWN, CInt(key))
    End Sub

    Private Shared Sub Type(ByVal root As Control, ByVal text As String)
        For Each ch As Char In text
            Send(root, WM_CHAR, AscW(ch))
        Next
    End Sub

    ''' <summary>Keys with Shift held, which the move routines read from the keyboard state.</summary>
    Private Shared Sub ShiftPress(ByVal root As Control, ByVal ParamArray pressed() As Keys)
        Hold(Keys.ShiftKey, True)
        Try
            For Each key As Keys In pressed
                Press(root, key)
            Next
        Finally
            Hold(Keys.ShiftKey, False)
        End Try
    End Sub

    ''' <summary>A key with Ctrl, which PreProcessMessage would read from the keyboard state.</summary>
    Private Shared Sub Command(ByVal grid As grdView, ByVal keyData As Keys)
        Dim m As Message = Message.Create(grid.Handle, WM_KEYDOWN, New IntPtr(CInt(keyData And Keys.KeyCode)), IntPtr.Zero)
        GetType(grdView).GetMethod("ProcessCmdKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(grid, New Object() {m, keyData})
        Pump()
    End Sub

    ''' <summary>A private field of the grid (its editors).</summary>
    ''' <summary>A mouse message straight to a control's WndProc, as under the pointer.</summary>
    Private Shared Sub Mouse(ByVal target As Control, ByVal msg As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim m As Message = Message.Create(target.Handle, msg, New IntPtr(If(msg = &H201, 1, 0)), New IntPtr((y << 16) Or x))
        GetType(Control).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(target, New Object() {m})
        Pump()
    End Sub

    Private Shared Sub Click(ByVal target As Control, ByVal x As Integer, ByVal y As Integer)
        Mouse(target, &H200, x, y)
        Mouse(target, &H201, x, y)
        Mouse(target, &H202, x, y)
    End Sub

    ''' <summary>The grid's current cell, as the key routines keep it.</summary>
    Private Shared Function Current(ByVal grid As grdView) As String
        Dim f As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Return CStr(GetType(grdView).GetField("_currentRow", f).GetValue(grid)) & "," & CStr(GetType(grdView).GetField("_currentColumn", f).GetValue(grid))
    End Function

    <Fact>
    Public Sub KeysMoveTheCurrentCellAndRaiseTheMoveEvents()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, "<TabKeyBehavior>NextCol</TabKeyBehavior>")
            Dim seen As New StringBuilder()
            AddHandler grid.BeforeRowColChange, Sub(s, e) seen.Append("B" & e.NewRow & e.NewCol & " ")
            AddHandler grid.CellLeave, Sub(s, e) seen.Append("L" & e.Row & e.Col & " ")
            AddHandler grid.CellEnter, Sub(s, e) seen.Append("E" & e.Row & e.Col & " ")
            AddHandler grid.AfterRowColChange, Sub(s, e) seen.Append("A" & e.OldRow & e.OldCol & ">" & e.NewRow & e.NewCol & " ")

            Press(grid, Keys.Down)
            Assert.Equal("2,1", Current(grid))
            Assert.Equal("B21 L11 E21 A11>21 ", seen.ToString())
            ' A row already in view does not scroll the grid; stepping past the last one does.
            Assert.Equal(1, CInt(Field(grid, "_scrollTopRow")))
            For i As Integer = 1 To 12
                Press(grid, Keys.Down)
            Next
            Assert.Equal("14,1", Current(grid))
            Dim top As Integer = CInt(Field(grid, "_scrollTopRow"))
            Assert.True(top > 1 AndAlso top < 14, "top row " & top)
            Command(grid, Keys.Control Or Keys.Home)
            Press(grid, Keys.Down)
            Press(grid, Keys.Tab)
            Assert.Equal("2,2", Current(grid))
            Press(grid, Keys.Enter)
            Assert.Equal("2,3", Current(grid))
            ' A page down goes a page of rows down, a page up a page up again.
            Press(grid, Keys.PageDown)
            Dim paged As Integer = CInt(Current(grid).Split(","c)(0))
            Assert.True(paged > 5 AndAlso paged < 30, "page down went to row " & paged)
            Press(grid, Keys.Up)
            Assert.Equal(paged - 1 & ",3", Current(grid))
            Press(grid, Keys.PageUp)
            Dim pagedUp As Integer = CInt(Current(grid).Split(","c)(0))
            Assert.True(pagedUp < paged - 3, "page up went from row " & paged - 1 & " to row " & pagedUp)
            ' Ctrl+End and Ctrl+Home go to the last and first row and keep the column.
            Command(grid, Keys.Control Or Keys.End)
            Assert.Equal("30,3", Current(grid))
            Command(grid, Keys.Control Or Keys.Home)
            Assert.Equal("1,3", Current(grid))

            ' Delete on the grid clears the selected cell; with AllowUserToDeleteRows it removes
            ' the rows selected through their header.
            Press(grid, Keys.Delete)
            Assert.Equal("", CStr(grid.Cell(1, 3).Value))
            grid.AllowUserToDeleteRows = True
            grid.Cell(3, 1).Value = "third"
            AddHandler grid.BeforeDeleteRow, Sub(s, e) seen.Append("before" & e.Row & " ")
            AddHandler grid.AfterDeleteRow, Sub(s, e) seen.Append("after" & e.Row & " ")
            Click(grid, 20, 21 * 2 + 10)
            seen.Clear()
            Press(grid, Keys.Delete)
            Assert.Equal("before2 after2 ", seen.ToString())
            Assert.Equal("third", CStr(grid.Cell(2, 1).Value))
        End Using
    End Sub

    <Fact>
    Public Sub LeftAndRightMoveOneVisibleColumnOrExtendWithShift()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, "", 3)
            grid.MergeCells(1, 5, 1, 6)
            Dim seen As New StringBuilder()
            Dim cancel As Boolean
            AddHandler grid.BeforeRowColChange, Sub(s, e)
                                                    seen.Append("B" & e.NewRow & e.NewCol & " ")
                                                    e.Cancel = cancel
                                                End Sub
            AddHandler grid.CellLeave, Sub(s, e) seen.Append("L" & e.Row & e.Col & " ")
            AddHandler grid.CellEnter, Sub(s, e) seen.Append("E" & e.Row & e.Col & " ")
            AddHandler grid.AfterRowColChange, Sub(s, e) seen.Append("A" & e.OldRow & e.OldCol & ">" & e.NewRow & e.NewCol & " ")
            Press(grid, Keys.Left)
            Press(grid, Keys.Right)
            Assert.Equal("B12 L11 E12 A11>12 ", seen.ToString())
            ' Hidden column 3 is skipped, the merged block 5 to 6 stepped over; the first and the
            ' last column stay.
            Dim path As New List(Of String)
            For Each key As Keys In {Keys.Right, Keys.Right, Keys.Right, Keys.Right, Keys.Left, Keys.Left, Keys.Left, Keys.Left, Keys.Left}
                Press(grid, key)
                path.Add(Current(grid).Split(","c)(1))
            Next
            Assert.Equal("4 5 7 7 6 4 2 1 1", String.Join(" ", path))
            cancel = True
            Press(grid, Keys.Right)
            Assert.Equal("1,1", Current(grid))
            cancel = False

            ' Shift moves the selection's edge: on past the hidden column, then back.
            Press(grid, Keys.Right)
            ShiftPress(grid, Keys.Right)
            Assert.Equal("1,2-1,4", Selection(grid))
            ShiftPress(grid, Keys.Left, Keys.Left)
            Assert.Equal("1,1-1,2", Selection(grid))
            Assert.Equal("1,2", Current(grid))

            ' An open editor keeps them for its caret.
            Type(grid, "ab")
            Press(grid, Keys.Left)
            Assert.Equal(1, grid.EditSelectionStart)
            Press(grid, Keys.Enter)
            ' A column out of view is scrolled to.
            form.ClientSize = New Size(300, 200)
            For i As Integer = 1 To 3
                Press(grid, Keys.Right)
            Next
            Assert.Equal("1,7", Current(grid))
            Assert.True(CInt(Field(grid, "_scrollLeftColumn")) > 1)
        End Using
    End Sub

    <Fact>
    Public Sub TypingOpensEachEditorAndTheNextKeyCommitsIt()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, "<TabKeyBehavior>NextCol</TabKeyBehavior>")
            Dim seen As New StringBuilder()
            AddHandler grid.BeforeEdit, Sub(s, e) seen.Append("[" & e.Row & e.Col)
            AddHandler grid.KeyPressEdit, Sub(s, e) seen.Append(e.KeyChar)
            AddHandler grid.AfterEdit, Sub(s, e) seen.Append("]")
            AddHandler grid.CellButtonClick, Sub(s, e) seen.Append("button" & e.Row & e.Col)
            AddHandler grid.ComboDropDown, Sub(s, e) seen.Append("+")
            AddHandler grid.CellEnter, Sub(s, e) seen.Append(" " & e.Row & e.Col & " ")
            Press(grid, Keys.Down)

            ' Escape drops an edit: no AfterEdit.
            Type(grid, "n")
            Press(grid, Keys.Escape)
            Type(grid, "new")
            Assert.Equal("new", grid.EditText)
            Press(grid, Keys.Tab)
            Type(grid, "www")
            Press(grid, Keys.Tab)
            Type(grid, "b1")
            Dim buttonBox As MaskedInputBox = CType(Field(grid, "_textEditor"), MaskedInputBox)
            Mouse(buttonBox.BrowseButton, &H201, 5, 5)
            Press(grid, Keys.Tab)
            ' The date segments move on by themselves once the year and the month are full.
            Type(grid, "20260412")
            Press(grid, Keys.Tab)
            ' The combo completes from its list (case counts) and drops it down.
            Type(grid, "B")
            Assert.Equal("Banana", grid.EditText)
            Press(grid, Keys.Tab)
            Assert.Equal("Banana", CStr(grid.Cell(2, 5).Value))
            ' A space toggles the check box at once.
            Type(grid, " ")

            Assert.Equal("new|www|b1|2026-04-12|Banana|True", String.Join("|", {grid.Cell(2, 1).Value, grid.Cell(2, 2).Value, grid.Cell(2, 3).Value, grid.Cell(2, 4).Value, grid.Cell(2, 5).Value, grid.Cell(2, 6).Value}))
            Assert.Equal(" 21 [21n[21new] 22 [22www] 23 [23b1button23] 24 [2420260412] 25 [25B+] 26 ", seen.ToString())
            Assert.Equal("2,6", Current(grid))
        End Using
    End Sub

    <Fact>
    Public Sub CalendarAndComboPopupsOpenBelowTheCellAndPickAValue()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, "<TabKeyBehavior>NextCol</TabKeyBehavior>")
            Dim seen As New StringBuilder()
            AddHandler grid.ComboDropDown, Sub(s, e) seen.Append("open" & e.Row & e.Col & " ")
            AddHandler grid.ComboDropDownClosed, Sub(s, e) seen.Append("closed ")
            AddHandler grid.ComboSelectedIndexChanged, Sub(s, e) seen.Append("index ")
            Press(grid, Keys.Down)
            For i As Integer = 1 To 3
                Press(grid, Keys.Tab)
            Next
            Type(grid, "2")
            Dim dateBox As DateEntryControl = CType(Field(grid, "_dateEditor"), DateEntryControl)
            Click(dateBox.DropButton, 5, 5)
            Dim popup As PictureBox = dateBox.CalendarPopup
            Assert.True(popup.Visible)
            Dim cell As Rectangle = dateBox.RectangleToScreen(dateBox.ClientRectangle)
            Assert.Equal(New Point(cell.Left - 2, cell.Bottom + 1), popup.Location)
            ' A click on the drop button of the open calendar closes it; the next one opens it.
            Click(dateBox.DropButton, 5, 5)
            Assert.False(popup.Visible)
            Click(dateBox.DropButton, 5, 5)
            Assert.True(popup.Visible)
            ' Row 3 of the day cells always holds the 15th to the 21st of the month on show.
            Click(popup, 36 * 3 + 18, 60 + 17 * 2 + 8)
            Assert.False(popup.Visible)
            Dim picked As String = grid.EditText
            Assert.Matches("^\d{4}-\d{2}-(1[5-9]|2[01])$", picked)
            Press(grid, Keys.Tab)
            Assert.Equal(picked, CStr(grid.Cell(2, 4).Value))

            ' Typing drops the list down; Escape closes it with the editor, on the list's next timer
            ' tick, which comes long before a user's next click.
            Type(grid, "C")
            Press(grid, Keys.Escape)
            Dim combo As DropDownComboBox = CType(CType(Field(grid, "_editorControls"), Collection)("1"), DropDownComboBox)
            For i As Integer = 1 To 50
                If Not combo.DroppedDown Then Exit For
                Threading.Thread.Sleep(10)
                Pump()
            Next
            BeginEditAt(grid)
            Click(combo.ArrowButton, 5, 5)
            Assert.True(combo.DroppedDown)
            Click(combo.ArrowButton, 5, 5)
            Assert.False(combo.DroppedDown)
            Click(combo.ArrowButton, 5, 5)
            Dim list As ListBox = combo.DropList
            Assert.True(list.Visible)
            Click(list, 5, list.ItemHeight + 3)
            Assert.False(list.Visible)
            Assert.Equal("Banana", grid.EditText)
            Press(grid, Keys.Enter)
            Assert.Equal("Banana", CStr(grid.Cell(2, 5).Value))
            Assert.Equal("open25 closed open25 closed open25 closed index ", seen.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub ADroppedComboListTakesUpDownAndEnter()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim seen As New StringBuilder()
            AddHandler grid.ComboDropDown, Sub(s, e) seen.Append("open ")
            AddHandler grid.ComboDropDownClosed, Sub(s, e) seen.Append("closed ")
            AddHandler grid.ComboSelectedIndexChanged, Sub(s, e) seen.Append("index ")
            Press(grid, Keys.Down)
            For i As Integer = 1 To 4
                Press(grid, Keys.Right)
            Next
            ' The editor opens under the resting pointer, just above the list that typing drops
            ' with the capture: the list sees that pointer relative to itself, outside its items.
            Cursor.Position = grid.PointToScreen(New Point(CInt(Invoke(grid, "GetColumnLeft", 5)) + 20, CInt(Invoke(grid, "GetRowTop", 2)) + 8))
            Pump()
            Type(grid, "B")
            Press(grid, Keys.Enter)
            Assert.Equal("Banana", CStr(grid.Cell(2, 5).Value))
            ' That Enter ends the edit before its key is released; the next pick is no typing.
            Press(grid, Keys.Down)
            Press(grid, Keys.Down)
            BeginEditAt(grid)
            Dim combo As DropDownComboBox = CType(CType(Field(grid, "_editorControls"), Collection)("1"), DropDownComboBox)
            Click(combo.ArrowButton, 5, 5)
            Click(combo.DropList, 5, 2 * combo.DropList.ItemHeight + 3)
            Assert.False(combo.DroppedDown)
            Press(grid, Keys.Enter)
            Assert.Equal("Cherry", CStr(grid.Cell(4, 5).Value))
            Assert.Equal("open closed index open closed index ", seen.ToString())

            ' Typing drops the list on Cherry, the last item: Down stays there, Up goes to Banana.
            ' That Enter took the next column, as the grid's Enter does.
            Assert.Equal("4,6", Current(grid))
            Press(grid, Keys.Left)
            For i As Integer = 1 To 3
                Press(grid, Keys.Up)
            Next
            Cursor.Position = form.PointToScreen(New Point(-20, -20))
            Pump()
            seen.Clear()
            Type(grid, "C")
            Press(grid, Keys.Down)
            Press(grid, Keys.Up)
            Send(grid, WM_KEYUP, CInt(Keys.Up))
            Press(grid, Keys.Enter)
            Assert.Equal("Banana", CStr(grid.Cell(1, 5).Value))
            Assert.Equal("open closed index ", seen.ToString())
            ' With no item highlighted, Enter closes the list and commits the typed text.
            Type(grid, "Z")
            Press(grid, Keys.Enter)
            Assert.Equal("Z", CStr(grid.Cell(1, 5).Value))
            Assert.Equal("1,5", Current(grid))
        End Using
    End Sub

    <Fact>
    Public Sub ClipboardKeysCopyCutAndPasteCells()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim errors As Integer
            AddHandler grid.ErrorInfo, Sub(s, e) errors += 1
            grid.Cell(2, 1).Value = "b1"
            ShiftPress(grid, Keys.Right, Keys.Down)
            Command(grid, Keys.Control Or Keys.C)
            Assert.Equal("alpha" & vbTab & "http://x.org" & Environment.NewLine & "b1" & vbTab, My.Computer.Clipboard.GetText())
            ' The paste starts at the current cell and stops at the last row and column.
            Command(grid, Keys.Control Or Keys.End)
            For i As Integer = 1 To 5
                Press(grid, Keys.Right)
            Next
            Command(grid, Keys.Control Or Keys.V)
            Assert.Equal("alpha|http://x.org", grid.Cell(30, 6).Value & "|" & grid.Cell(30, 7).Value)
            Assert.Equal(0, errors)
            ' Cut clears as Delete does: a check box turns False.
            Command(grid, Keys.Control Or Keys.Home)
            Command(grid, Keys.Control Or Keys.X)
            Assert.Equal("True", My.Computer.Clipboard.GetText())
            Assert.Equal("False", CStr(grid.Cell(1, 6).Value))

            ' Neither without AutoClipboard nor in an open editor do the keys touch the cells.
            grid.AutoClipboard = False
            Command(grid, Keys.Control Or Keys.V)
            Assert.Equal("False", CStr(grid.Cell(1, 6).Value))
            grid.AutoClipboard = True
            Press(grid, Keys.Right)
            Type(grid, "x")
            Command(grid, Keys.Control Or Keys.C)
            Assert.Equal("True", My.Computer.Clipboard.GetText())
        End Using
    End Sub

    Private Shared Sub BeginEditAt(ByVal grid As grdView)
        Assert.True(grid.BeginEdit())
        Pump()
    End Sub

    <Fact>
    Public Sub EscapeAndCancelEditDropTheEdit()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim keep As Boolean = True
            Dim escapes As Integer
            AddHandler grid.EscapeEditing, Sub(s, e)
                                               escapes += 1
                                               e.Cancel = keep
                                           End Sub
            Type(grid, "zzz")
            Press(grid, Keys.Escape)
            ' A cancelled EscapeEditing keeps the editor open.
            Assert.Equal("zzz", grid.EditText)
            keep = False
            Press(grid, Keys.Escape)
            Assert.Equal(2, escapes)
            Assert.Equal("alpha", CStr(grid.Cell(1, 1).Value))

            ' BeginEdit opens on the cell's value with the caret after it; CancelEdit drops it.
            Assert.True(grid.BeginEdit())
            Assert.Equal("alpha", grid.EditText)
            Assert.Equal(5, grid.EditSelectionStart)
            grid.EditText = "beta"
            Assert.True(grid.CancelEdit())
            Assert.Equal("alpha", CStr(grid.Cell(1, 1).Value))
            grid.BeginEdit()
            grid.EditText = "beta"
            Assert.True(grid.EndEdit())
            Assert.Equal("beta", CStr(grid.Cell(1, 1).Value))
        End Using
    End Sub

    <Fact>
    Public Sub RejectedCellValidatingKeepsTheEditorOpen()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            AddHandler grid.CellValidating, Sub(s, e) e.Cancel = (grid.EditText = "bad")
            Type(grid, "bad")
            Press(grid, Keys.Enter)
            Assert.Equal("1,1", Current(grid))
            Assert.Equal("bad", grid.EditText)
            Assert.Equal("alpha", CStr(grid.Cell(1, 1).Value))
            Assert.False(grid.EndEdit())

            grid.EditText = "good"
            Press(grid, Keys.Enter)
            Assert.Equal("good", CStr(grid.Cell(1, 1).Value))
            Assert.Equal("1,2", Current(grid))
        End Using
    End Sub

    <Fact>
    Public Sub EnterAndTabFollowTheirBehaviour()
        Using form As New Form()
            Dim other As New TextBox()
            form.Controls.Add(other)
            Dim grid As grdView = ShowGrid(form, "<EnterKeyBehavior>NextRow</EnterKeyBehavior>")
            Type(grid, "down")
            Press(grid, Keys.Enter)
            Assert.Equal("2,1", Current(grid))
            Assert.Equal("down", CStr(grid.Cell(1, 1).Value))
            ' StandardTab hands Tab to the form: focus moves on and the edit is committed.
            Type(grid, "tab")
            Press(grid, Keys.Tab)
            Assert.True(other.Focused)
            Assert.Equal("tab", CStr(grid.Cell(2, 1).Value))
        End Using
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form, "<EnterKeyBehavior>EnterKeyDefault</EnterKeyBehavior><TabKeyBehavior>NextCol</TabKeyBehavior>")
            ' EnterKeyDefault commits and stays; Tab still moves.
            Type(grid, "stay")
            Press(grid, Keys.Enter)
            Assert.Equal("1,1", Current(grid))
            Assert.Equal("stay", CStr(grid.Cell(1, 1).Value))
            Press(grid, Keys.Tab)
            Assert.Equal("1,2", Current(grid))
        End Using
    End Sub

    ''' <summary>A key with Ctrl straight to a box's OnKeyDown, then its character, as the box gets them.</summary>
    Private Shared Function CtrlKey(ByVal box As MaskedTextInput, ByVal key As Keys) As Boolean
        Dim e As New KeyEventArgs(Keys.Control Or key)
        GetType(MaskedTextInput).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {e})
        Dim c As New KeyPressEventArgs(ChrW(CInt(key) - 64))
        GetType(MaskedTextInput).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {c})
        Return e.Handled
    End Function

    <Fact>
    Public Sub ClipboardKeysInAnEditorGoThroughTheMask()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            For i As Integer = 1 To 6
                Command(grid, Keys.Enter)
            Next
            Type(grid, "5")
            Dim box As MaskedTextInput = CType(Field(grid, "_dropEditor"), MaskedEditControl).EditBox
            Assert.Equal(EditMask.Numeric, box.EditMask)

            ' Ctrl+A selects all; a paste that breaks the mask is refused as a whole, and the box's
            ' own paste is kept out (Handled).
            My.Computer.Clipboard.SetText("12a")
            Assert.True(CtrlKey(box, Keys.A))
            Assert.Equal(1, box.SelectionLength)
            Assert.True(CtrlKey(box, Keys.V))
            Assert.Equal("5", box.Text)
            ' The Ctrl+V character is dropped; the next one replaces the selection.
            Type(grid, "7")
            Assert.Equal("7", grid.EditText)

            ' A fitting paste replaces the selection; past the decimal length it is refused.
            My.Computer.Clipboard.SetText("-4.2")
            CtrlKey(box, Keys.A)
            CtrlKey(box, Keys.V)
            Assert.Equal("-4.2", box.Text)
            My.Computer.Clipboard.SetText("55")
            CtrlKey(box, Keys.V)
            Assert.Equal("-4.2", box.Text)

            ' Copy and cut put the selection on the clipboard; cut empties the box.
            CtrlKey(box, Keys.A)
            CtrlKey(box, Keys.C)
            Assert.Equal("-4.2", My.Computer.Clipboard.GetText())
            box.SelectionStart = 1
            box.SelectionLength = 1
            CtrlKey(box, Keys.X)
            Assert.Equal("4", My.Computer.Clipboard.GetText())
            Assert.Equal("-.2", box.Text)
            ' A separator typed with more digits behind it than DecimalLength allows is refused.
            box.Text = "12345"
            box.SelectionStart = 1
            Type(grid, ".")
            Assert.Equal("12345", box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ShowContextMenuOffKeepsTheEditorsMenuShut()
        Using form As New Form()
            Dim grid As grdView = ShowGrid(form)
            Dim opened As Integer
            Dim menu As New ContextMenuStrip()
            AddHandler menu.Opening, Sub(s, e)
                                         opened += 1
                                         e.Cancel = True
                                     End Sub
            Dim box As MaskedTextInput = CType(Field(grid, "_dropEditor"), MaskedEditControl).EditBox
            ' The strip stands in for the box's own menu; Opening cancels it.
            box.ContextMenu = Nothing
            box.ContextMenuStrip = menu
            Dim at As Point = form.PointToScreen(New Point(100, 30))
            For Each show As Boolean In {True, False}
                grid.ShowContextMenu = show
                Type(grid, "x")
                Dim m As Message = Message.Create(box.Handle, &H7B, box.Handle, New IntPtr((at.Y << 16) Or at.X))
                GetType(MaskedTextInput).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, New Object() {m})
                Pump()
                Press(grid, Keys.Escape)
            Next
            Assert.Equal(1, opened)
        End Using
    End Sub

    <Fact>
    Public Sub DateSegmentsMoveOnAndRejectWhatIsNoDate()
        Using form As New Form()
            Dim dt As New DateEntryControl()
            dt.Bounds = New Rectangle(10, 10, 150, 21)
            form.Controls.Add(dt)
            form.Show()
            dt.DateSeparator = "-"
            dt.Clear("")
            FocusOn(dt.FirstSegmentBox)

            ' Letters are dropped; four year digits move on to the month, two month digits to the
            ' day.
            Type(form, "2x026")
            Assert.True(dt.SecondSegmentBox.Focused)
            Type(form, "13")
            Assert.True(dt.ThirdSegmentBox.Focused)
            Type(form, "05")
            Assert.Equal("2026-13-05", dt.Value)
            Assert.False(dt.Validate)
            ' Backspace at the start of the day box goes back to the month.
            dt.ThirdSegmentBox.SelectionStart = 0
            Type(form, ChrW(8))
            Assert.True(dt.SecondSegmentBox.Focused)
            dt.SecondSegmentBox.SelectAll()
            Type(form, "02")
            dt.ThirdSegmentBox.SelectAll()
            Type(form, "30")
            Assert.False(dt.Validate)
            dt.ThirdSegmentBox.SelectAll()
            Type(form, "28")
            Assert.Equal("2026-02-28", dt.Value)
            Assert.True(dt.Validate)

            ' Day first: the separator key moves on without being typed, the value stays year first.
            dt.DateFormat = DateFormat.DMY
            dt.Clear("")
            FocusOn(dt.FirstSegmentBox)
            Type(form, "7-3-2026")
            Assert.Equal("2026-03-07", dt.Value)
            Assert.True(dt.Validate)
            ' Digits alone move on from the two-digit day; switched to date and time while empty, the
            ' year takes four digits before the hours, and the value follows the typing.
            dt.Clear("")
            dt.Style = DateStyle.flexDateTime
            FocusOn(dt.FirstSegmentBox)
            Type(form, "07032026")
            Assert.True(dt.HourBox.Focused)
            Assert.StartsWith("2026-03-07", dt.Value)
        End Using
    End Sub

    <Fact>
    Public Sub ComboCompletesFromItsListAndSortsIt()
        Using form As New Form()
            Dim combo As New DropDownComboBox()
            combo.Bounds = New Rectangle(10, 10, 150, 21)
            form.Controls.Add(combo)
            form.Show()
            For Each item As String In {"pear", "apricot", "ap", "apple"}
                combo.AddItem(item)
            Next
            combo.Sorted = True
            Assert.Equal("ap apple apricot pear", String.Join(" ", Enumerable.Range(0, combo.ListCount).Select(Function(i) CStr(combo.List(i)))))
            FocusOn(combo.EditBox)

            ' The first item starting with the typed text completes it; the completed tail stays
            ' selected, so the next character replaces it.
            Press(combo.EditBox, Keys.P)
            Type(combo.EditBox, "p")
            Assert.Equal("pear", combo.Text)
            Assert.Equal(1, combo.SelectionStart)
            Assert.Equal(3, combo.SelectionLength)
            Assert.True(combo.DroppedDown)
            ' Backspace removes the completed tail and does not complete again.
            Press(combo.EditBox, Keys.Back)
            Type(combo.EditBox, ChrW(8))
            Assert.Equal("p", combo.Text)
            ' An exact match wins over a longer item with the same start.
            combo.Text = ""
            Press(combo.EditBox, Keys.A)
            Type(combo.EditBox, "a")
            Press(combo.EditBox, Keys.P)
            Type(combo.EditBox, "p")
            Assert.Equal("ap", combo.Text)
            Press(combo.EditBox, Keys.Back)
            Type(combo.EditBox, ChrW(8))
            Assert.Equal("a", combo.Text)

            combo.AutoComplete = False
            Press(combo.EditBox, Keys.P)
            Type(combo.EditBox, "p")
            Assert.Equal("ap", combo.Text)
            Assert.Equal(0, combo.SelectionLength)

            ' An item's image index is its value, a number.
            combo.AddItemWithImage("plum", 2)
            combo.ListIndex = combo.ListCount - 1
            Assert.Equal(CObj(2), combo.SelectedValue)
        End Using
    End Sub

End Class
