''' <summary>
''' A grid cell editor made of a masked text box, an arrow button and a list box that is shown as a
''' separate top-level window while open.
''' </summary>
Friend Class DropDownComboBox

    Private dropStyle As RenteTia.DropDownStyle
    Private autoCompleteOn As Boolean
    Private dropWidth As Integer
    Private maxDropItems As Integer
    Private listItemHeight As Integer
    Private comboVisible As Boolean
    Private indexValue As Integer
    Private listIndexValue As Integer
    Private keyPressed As Boolean
    Private appendText As Boolean
    Private arrowState As System.Windows.Forms.ButtonState
    Private captureReleased As Boolean
    Private isDroppedDown As Boolean
    ' True when a press on the arrow or outside the open list has just closed it; the release
    ' then leaves the list closed.
    Private closedOnPress As Boolean

    Public Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    ' //occurs when A key is pressed while the control has focus

    Public Event KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    ' //occurs when A key is pressed And released

    Public Event TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ' //occurs when the contents of the control has changed

    Public Event KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    ' //occurs when A key is  released

    Public Event SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Event SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Event DropDown(ByVal sender As Object, ByVal e As System.EventArgs)
    ' //just before the combobox drops down

    Public Event DropDownClosed(ByVal sender As Object, ByVal e As System.EventArgs)
    ' //after the combobox closes


    Private Sub EditBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EditBox.KeyDown

        ' //press Enter key to take the highlighted item and close the dropdown; with none
        ' //highlighted it only closes. This comes before KeyDown, so its handlers see the choice.
        If isDroppedDown And e.KeyCode = System.Windows.Forms.Keys.Enter Then
            ' False keeps CloseDropDown from drawing the arrow pressed or capturing the mouse for
            ' it.
            If DropList.SelectedIndex = -1 Then CloseDropDown(False) Else PickItem()
            ' The grid commits the edit on this Enter and hides the editor before the key is
            ' released, so KeyUp would not clear keyPressed: this key leaves it as it is.
            RaiseEvent KeyDown(sender, e)
            Exit Sub
        End If
        RaiseEvent KeyDown(sender, e)
        ' Only text changes that follow a key press run autocomplete. Text changes made by code
        ' leave keyPressed False.
        keyPressed = True
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Delete, System.Windows.Forms.Keys.Back
                ' After "ap" has been completed to "apple", Backspace deletes the selected "ple".
                ' Clearing appendText keeps TextChanged from completing it straight back.
                appendText = False
            Case Else
                appendText = True
        End Select

        ' //Up and Down step through the items of the dropped list, stopping at either end
        If isDroppedDown And DropList.Items.Count > 0 And (e.KeyCode = System.Windows.Forms.Keys.Up Or e.KeyCode = System.Windows.Forms.Keys.Down) Then
            DropList.SelectedIndex = Math.Max(0, Math.Min(DropList.Items.Count - 1, DropList.SelectedIndex + If(e.KeyCode = System.Windows.Forms.Keys.Up, -1, 1)))
            e.Handled = True
        End If

    End Sub

    Private Sub EditBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EditBox.KeyPress
        RaiseEvent KeyPress(sender, e)
    End Sub

    Private Sub EditBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditBox.TextChanged
        Dim InexactMatchIndex As Integer = -1
        Dim s As String = EditBox.Text       ' //store the changed text
        Dim sSelectedText As String = ""

        If autoCompleteOn AndAlso keyPressed Then          ' //autocomplete enabled?
            ' keyPressed is cleared before EditBox.Text is assigned below. If that assignment
            ' raises this event again, the nested call then skips the autocomplete block.
            keyPressed = False

            ' //find the index of the item matching the contents of the text box
            InexactMatchIndex = FindItemIndex(s)

            ' //change the selected index of the dropdown
            DropList.SelectedIndex = InexactMatchIndex

            ' The completion is applied only while appendText is set, so Delete or Backspace do
            ' not refill text the user just removed.
            If appendText AndAlso InexactMatchIndex <> -1 Then

                If TypeOf DropList.SelectedItem Is ListItem Then
                    sSelectedText = DropList.SelectedItem.Text
                Else
                    sSelectedText = DropList.GetItemText(DropList.SelectedItem)
                End If
                EditBox.Text = sSelectedText

                ' //select the text after the original characters typed by the user
                ' //this has to be done AFTER changing the text property of the combobox
                EditBox.SelectionStart = s.Length
                ' The completed tail stays selected, so the next keystroke replaces it. Example:
                ' typing "ap" against "apple" gives SelectionStart 2 and SelectionLength 3, which
                ' selects "ple".
                EditBox.SelectionLength = sSelectedText.Length - s.Length
            End If

            ' //show the dropdown with the matching item
            ShowDropDown()

        End If

        ' //raise the text changed event unless the text was completed from the list
        If Not appendText OrElse InexactMatchIndex = -1 Then RaiseEvent TextChanged(sender, e)

        ' //reset the text changed flag
        appendText = False

    End Sub

    Private Sub EditBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EditBox.KeyUp
        RaiseEvent KeyUp(sender, e)
        ' Cleared here so that changes to the text made after the key is released do not trigger
        ' autocomplete.
        keyPressed = False
    End Sub

    Private Sub ArrowButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ArrowButton.MouseDown

        If e.Button = System.Windows.Forms.MouseButtons.Left Then


            ' //change the picture and repaint it
            arrowState = System.Windows.Forms.ButtonState.Pushed
            ArrowButton.Invalidate()

            ' //close the dropdown if it is open
            closedOnPress = isDroppedDown
            CloseDropDown(True)
        End If

    End Sub

    ''' <summary>
    ''' The list opens on release, unless the press closed it. When CloseDropDown gave this button
    ''' the capture, the release is still delivered here.
    ''' </summary>
    Private Sub ArrowButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ArrowButton.MouseUp

        If e.Button = System.Windows.Forms.MouseButtons.Left Then

            ' //change the picture and repaint button
            arrowState = System.Windows.Forms.ButtonState.Normal
            ArrowButton.Invalidate()

            ' //show the dropdown
            If closedOnPress Then
                closedOnPress = False
                modWin32API.ReleaseCapture()
            Else
                ShowDropDown()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Hover is shown only from Normal, so a Pushed button stays pushed while the pointer moves
    ''' back over it.
    ''' </summary>
    Private Sub ArrowButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ArrowButton.MouseEnter

        ' //is the button pressed down with the mouse?
        If arrowState = System.Windows.Forms.ButtonState.Normal Then
            arrowState = System.Windows.Forms.ButtonState.Checked
            ArrowButton.Invalidate()
        End If

    End Sub

    Private Sub ArrowButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ArrowButton.MouseLeave

        arrowState = System.Windows.Forms.ButtonState.Normal
        ArrowButton.Invalidate()

    End Sub

    Private Sub ArrowButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ArrowButton.Paint

        If System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsSupported Then
            ' //use the visual style renderer if the operating system supports it
            Dim vsr As System.Windows.Forms.VisualStyles.VisualStyleRenderer
            Dim element As System.Windows.Forms.VisualStyles.VisualStyleElement

            ' //dropdown button
            Select Case arrowState
                Case System.Windows.Forms.ButtonState.Normal
                    element = System.Windows.Forms.VisualStyles.VisualStyleElement.ComboBox.DropDownButton.Normal
                Case System.Windows.Forms.ButtonState.Pushed
                    element = System.Windows.Forms.VisualStyles.VisualStyleElement.ComboBox.DropDownButton.Pressed
                ' Checked is the hover state set in MouseEnter, so it maps to Hot. The manual
                ' drawing paints Checked the same as Pushed.
                Case Else
                    element = System.Windows.Forms.VisualStyles.VisualStyleElement.ComboBox.DropDownButton.Hot
            End Select
            vsr = New System.Windows.Forms.VisualStyles.VisualStyleRenderer(element)
            vsr.DrawBackground(e.Graphics, ArrowButton.ClientRectangle)
        Else
            ' //draw the dropdown manually when visual styles are not available
            DrawScrollButton(e.Graphics, System.Windows.Forms.ScrollButton.Down, arrowState, ArrowButton.ClientRectangle)
        End If
    End Sub

    Private Sub DropDownComboBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' //to give the textbox portion of the control focus when the user clicks in the control area
        If EditBox.Visible Then EditBox.Focus()
    End Sub

    Private Sub DropList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DropList.MouseDown

        ' While the list holds the mouse capture, clicks anywhere on screen arrive here with
        ' coordinates outside the list, which is how an outside click closes it.
        If e.X < 0 Or e.X > DropList.Width Or e.Y < 0 Or e.Y > DropList.Height Then
            ' //if the mouse was pressed outside the listbox then close it
            closedOnPress = True
            CloseDropDown()
        End If
    End Sub

    Private Sub DropList_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DropList.MouseMove
        Dim idx As Integer

        ' The capture taken in ShowDropDown is released on the first move inside the list, so the
        ' list gets normal mouse tracking. DropTimer takes the capture back when the pointer
        ' leaves, and captureReleased makes the release run only once per entry.
        If Not captureReleased Then
            captureReleased = True
            modWin32API.ReleaseCapture()
        End If

        idx = DropList.IndexFromPoint(e.X, e.Y)

        If idx >= 0 And idx < DropList.Items.Count And idx <> DropList.SelectedIndex Then

            DropList.SelectedIndex = idx

        End If

    End Sub

    Private Sub DropList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DropList.MouseUp
        If e.X < 0 Or e.X > DropList.Width Or e.Y < 0 Or e.Y > DropList.Height Then
            '//user released the mouse, but outside the listbox
            CloseDropDown()
            Return
        End If
        PickItem()
    End Sub

    ''' <summary>
    ''' Takes the highlighted item of the open list as the choice and closes the list, for a click
    ''' on the list or Enter.
    ''' </summary>
    Private Sub PickItem()
        Dim s As String, v As Object

        listIndexValue = DropList.SelectedIndex

        ' The text and value must be read before SelectedIndex is reset to -1 below, because that
        ' reset clears SelectedItem.
        If TypeOf DropList.SelectedItem Is ListItem Then
            v = DropList.SelectedItem.ImageIndex
            s = DropList.SelectedItem.Text
        Else
            v = DropList.SelectedValue
            s = DropList.GetItemText(DropList.SelectedItem)
        End If

        captureReleased = False

        modWin32API.ReleaseCapture()

        ' //hide the listbox
        DropList.SelectedIndex = -1
        DropList.Visible = False

        isDroppedDown = False

        DropTimer.Enabled = False
        ' Events fire in this order: DropDownClosed, then SelectedValueChanged (before the text
        ' box shows the choice), then SelectedIndexChanged.
        RaiseEvent DropDownClosed(Me, System.EventArgs.Empty)

        ' //raise the selectedvalue event only if the items collection is not empty
        If DropList.Items.Count > 0 Then
            ' For ListItem entries the stored value is the item's ImageIndex. For other items it
            ' is the list's SelectedValue, which depends on ValueMember.
            selectedValueStore = v
            RaiseEvent SelectedValueChanged(Me, System.EventArgs.Empty)

            ' //update the textBox to reflect the current listbox selection
            EditBox.Text = s
        End If

        ' //set the focus
        If EditBox.Visible Then
            EditBox.Focus()
            EditBox.SelectionStart = EditBox.Text.Length
            EditBox.SelectionLength = 0
        End If
        ' This event is raised even when the list is empty. In that case listIndexValue has just
        ' been set from a list with no selection, and the text is left unchanged.
        RaiseEvent SelectedIndexChanged(Me, System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' This timer runs only while the list is open and switches itself off otherwise. It re-takes
    ''' the capture when the pointer is outside the list, and closes the list once IsVisible has
    ''' been set to False.
    ''' </summary>
    Private Sub DropTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DropTimer.Tick
        Dim pt As System.Drawing.Point

        If isDroppedDown Then
            pt = DropList.PointToClient(System.Windows.Forms.Control.MousePosition)

            ' //the mouse is outside the listbox
            If pt.X < 0 OrElse pt.Y < 0 OrElse pt.X > DropList.Width OrElse pt.Y > DropList.Height Then

                ' //take the mouse capture back if the listbox lost it
                ' //this timer is turned on only when the listbox is visible
                If modWin32API.GetCapture() <> CType(DropList.Handle.ToInt32, System.IntPtr) Then
                    ' captureReleased is reset so that the next MouseMove inside the list releases
                    ' the capture again.
                    captureReleased = False

                    modWin32API.SetCapture(DropList.Handle.ToInt32)

                End If
            End If

            ' //close the combobox if it has been hidden
            If comboVisible = False Then CloseDropDown(False)
        Else

            ' //turn the timer off since the listbox is closed
            DropTimer.Enabled = False
        End If
    End Sub


    Private Sub DropList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles DropList.DrawItem
        Dim sf As System.Drawing.StringFormat
        Dim r As System.Drawing.Rectangle
        Dim iSmallImageWidth As Integer
        Dim iSmallImageHeight As Integer
        Dim s As String

        '//assign something to the string format
        sf = New System.Drawing.StringFormat
        sf.Alignment = System.Drawing.StringAlignment.Near
        sf.LineAlignment = System.Drawing.StringAlignment.Center
        sf.FormatFlags = System.Drawing.StringFormatFlags.NoWrap
        sf.Trimming = System.Drawing.StringTrimming.None

        If TypeOf DropList.Items(e.Index) Is ListItem Then
            s = DropList.Items(e.Index).Text
        Else
            s = DropList.GetItemText(DropList.Items(e.Index))
        End If
        '//fill the background of the item
        If (e.State And System.Windows.Forms.DrawItemState.Selected) = System.Windows.Forms.DrawItemState.Selected Then
            e.Graphics.FillRectangle(System.Drawing.SystemBrushes.Highlight, e.Bounds)
        Else
            e.Graphics.FillRectangle(System.Drawing.Brushes.White, e.Bounds)
        End If

        '//adjust the size of the rectangle for the text
        r = e.Bounds
        ' An image is drawn only for ListItem entries whose ImageIndex is inside the ImageList. An
        ' index of -1 from AddItem draws no image.
        If Not imageListValue Is Nothing AndAlso TypeOf DropList.Items(e.Index) Is ListItem Then
            Dim idx As Integer = DropList.Items(e.Index).ImageIndex
            If idx >= 0 AndAlso idx < imageListValue.Images.Count Then
                iSmallImageWidth = imageListValue.ImageSize.Width
                iSmallImageHeight = imageListValue.ImageSize.Height
                r.X = e.Bounds.X + 2
                ' The image is centred vertically. Example: a 20 px row with a 16 px image puts it
                ' 2 px below the row top.
                r.Y = e.Bounds.Y + (e.Bounds.Height - iSmallImageHeight) / 2
                r.Width = iSmallImageWidth
                r.Height = iSmallImageHeight
                e.Graphics.DrawImage(imageListValue.Images(idx), r)
                ' The text starts 2 px after the image and keeps the row's full height.
                r = Rectangle.FromLTRB(r.Right + 2, e.Bounds.Y, e.Bounds.Right, e.Bounds.Bottom)
            End If
        End If

        If (e.State And System.Windows.Forms.DrawItemState.Selected) = System.Windows.Forms.DrawItemState.Selected Then
            e.Graphics.DrawString(s, e.Font, System.Drawing.SystemBrushes.HighlightText, r, sf)
            System.Windows.Forms.ControlPaint.DrawFocusRectangle(e.Graphics, e.Bounds, System.Drawing.Color.Black, System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Highlight))
        Else
            e.Graphics.DrawString(s, e.Font, System.Drawing.Brushes.Black, r, sf)
        End If
        sf.Dispose()
    End Sub

    Private Overloads Sub DrawScrollButton( _
        ByRef g As System.Drawing.Graphics, _
        ByVal direction As System.Windows.Forms.ScrollButton, _
        ByVal state As System.Windows.Forms.ButtonState, _
        ByVal buttonRect As System.Drawing.Rectangle _
        )
        ' Arrow rows by button height: 4 or less gives 0 rows, 5–7 gives 1, 8–11 gives 2, 12–15
        ' gives 3, and above that 4.
        Dim arrowSize As Integer
        Dim x As Integer
        Dim y As Integer
        Dim lineWidth As Integer
        Dim row As Integer

        ' //pick the arrow size from the button height
        If buttonRect.Height <= 4 Then
            ' //button too narrow for an arrow
            arrowSize = 0
        ElseIf buttonRect.Height <= 7 Then
            arrowSize = 1
        ElseIf buttonRect.Height <= 11 Then
            arrowSize = 2
        ElseIf buttonRect.Height <= 15 Then
            arrowSize = 3
        Else
            arrowSize = 4
        End If

        If state = System.Windows.Forms.ButtonState.Checked Or state = System.Windows.Forms.ButtonState.Pushed Then
            ' //Button is Currently clicked
            ' //Fill in the background
            g.FillRectangle(System.Drawing.SystemBrushes.ButtonShadow, buttonRect)
            ' //Draw the arrow
            If arrowSize <> 0 Then
                If direction = System.Windows.Forms.ScrollButton.Down Then
                    ' //draw arrow down
                    x = buttonRect.Left + buttonRect.Width / 2
                    ' "/" yields a Double, and storing it in an Integer rounds half to even.
                    ' Example: an 18x21 button gives x 9 and y 12, and rows are drawn upward with
                    ' widths 1, 3, 5 and 7 starting at x 9, 8, 7 and 6.
                    y = buttonRect.Top + (buttonRect.Height + arrowSize) / 2 - 1

                    lineWidth = 1
                    For row = 1 To arrowSize
                        g.FillRectangle(Brushes.White, New Rectangle(x, y, lineWidth, 1))
                        x = x - 1
                        y = y - 1
                        lineWidth = lineWidth + 2
                    Next row

                Else
                    ' //draw arrow up

                    x = buttonRect.Left + buttonRect.Width / 2
                    ' The up arrow starts at its tip and grows downward, one row at a time.
                    y = buttonRect.Top + (buttonRect.Height - arrowSize) / 2

                    lineWidth = 1
                    For row = 1 To arrowSize
                        g.FillRectangle(Brushes.White, New Rectangle(x, y, lineWidth, 1))
                        x = x - 1
                        y = y + 1
                        lineWidth = lineWidth + 2
                    Next row
                End If
            End If
        Else
            ' //draw button normally
            ' //Fill in the background
            g.FillRectangle(System.Drawing.SystemBrushes.ButtonFace, buttonRect)
            ' //Draw a border around the button
            g.DrawRectangle(System.Drawing.SystemPens.ButtonShadow, New Rectangle(buttonRect.Left, buttonRect.Top, buttonRect.Width - 1, buttonRect.Height - 1))

            If arrowSize <> 0 Then
                If direction = System.Windows.Forms.ScrollButton.Down Then
                    ' //draw arrow down
                    x = buttonRect.Left + buttonRect.Width / 2
                    y = buttonRect.Top + (buttonRect.Height + arrowSize) / 2 - 1

                    lineWidth = 1
                    For row = 1 To arrowSize
                        g.FillRectangle(Brushes.Black, New Rectangle(x, y, lineWidth, 1))
                        x = x - 1
                        y = y - 1
                        lineWidth = lineWidth + 2
                    Next row
                Else

                    '//draw arrow up
                    x = buttonRect.Left + buttonRect.Width / 2
                    y = buttonRect.Top + (buttonRect.Height - arrowSize) / 2

                    lineWidth = 1
                    For row = 1 To arrowSize
                        g.FillRectangle(Brushes.Black, New Rectangle(x, y, lineWidth, 1))
                        x = x - 1
                        y = y + 1
                        lineWidth = lineWidth + 2
                    Next row
                End If
            End If
        End If

    End Sub

    Public Sub New()
        ' This call is required by the Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' //combobox specific settings at creation

        EditBox.BorderStyle = System.Windows.Forms.BorderStyle.None

        DropList.Visible = False ' //invisible to start with
        isDroppedDown = False      ' //flag to check whether combobox is dropped down
        ' OwnerDrawFixed is what makes DropList_DrawItem paint every row.
        DropList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed

        autoCompleteOn = True   ' //try autocomplete by default
        dropWidth = 0   ' //possible value 0 to Screen Width
        maxDropItems = 8    ' //possible value 1 to Screen Height divided by ItemHeight
        listItemHeight = 0    ' //possible value 0 to form height
        comboVisible = True    ' //show the combobox and its parts
        indexValue = -1
        dropStyle = RenteTia.DropDownStyle.DropDown
        listIndexValue = -1
        keyPressed = False       ' //obviously, text wouldn't have changed when the control is created!
        appendText = False      ' //do not append characters to the autocompletion
        arrowState = System.Windows.Forms.ButtonState.Normal
        If dropStyle = RenteTia.DropDownStyle.DropDown Then
            ' //combobox

            EditBox.ReadOnly = False

            EditBox.Cursor = System.Windows.Forms.Cursors.IBeam
            Me.Cursor = System.Windows.Forms.Cursors.IBeam
        Else
            ' //dropdown type combobox
            EditBox.ReadOnly = True

            EditBox.Cursor = System.Windows.Forms.Cursors.Default
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If

        ArrowButton.Cursor = System.Windows.Forms.Cursors.Default
        DropList.Cursor = System.Windows.Forms.Cursors.Default

        ' //lay out the combo parts before it is first dropped down
        OnResize(System.EventArgs.Empty)

    End Sub
    Private Sub ShowDropDown()

        ' //code to drop down the list box

        Dim ListInx As Integer
        Dim ListX As Integer
        Dim lngPos As Integer
        Dim ptAbs As System.Drawing.Rectangle

        ' Nothing happens while the list is already open or IsVisible is False. DropDown is raised
        ' before any sizing, so a handler can still change the items.
        If comboVisible And Not isDroppedDown Then
            ' //don't drop unless visible
            RaiseEvent DropDown(Me, System.EventArgs.Empty)

            ' //if no dropdown width is given, size the list to fit its widest item
            If dropWidth = 0 Then
                Dim maxWidth As Integer
                Dim i As Integer
                Dim s As String
                Dim g As System.Drawing.Graphics
                Dim z As System.Drawing.Size
                Dim textSize As System.Drawing.Size
                Dim iTextWidth As Integer

                ' Each item's width is its measured text plus, when it shows a valid image, the
                ' image width and 4 px. The extra 25 px leaves room for the vertical scrollbar.
                maxWidth = 0
                If DropList.Items.Count > 0 Then
                    z = New System.Drawing.Size(Integer.MaxValue, Integer.MaxValue)
                    g = DropList.CreateGraphics
                    ' //get the maximum width of all items in the list
                    For i = 0 To DropList.Items.Count - 1
                        iTextWidth = 0
                        If TypeOf DropList.Items(i) Is ListItem Then
                            s = DropList.Items(i).Text
                            If Not imageListValue Is Nothing Then
                                If DropList.Items(i).ImageIndex >= 0 AndAlso DropList.Items(i).ImageIndex < imageListValue.Images.Count Then
                                    iTextWidth = imageListValue.ImageSize.Width + 4
                                End If
                            End If
                        Else
                            s = DropList.GetItemText(DropList.Items(i))
                        End If
                        textSize = System.Windows.Forms.TextRenderer.MeasureText(g, s, DropList.Font, z, System.Windows.Forms.TextFormatFlags.NoPadding)
                        If textSize.Width + iTextWidth > maxWidth Then maxWidth = textSize.Width + iTextWidth
                    Next i
                    ' //increase this value by 25 points to compensate for the vertical scrollbar
                    maxWidth = maxWidth + 25
                    ' //free g since it is no longer required
                    g.Dispose()
                End If
                ' The list is never narrower than the control plus 3 px. Example: widest text 100
                ' and image 16 give 145; on a 150 px control the list is 153 wide.
                If maxWidth < Me.Width + 3 Then
                    DropList.Width = Me.Width + 3
                Else
                    DropList.Width = maxWidth
                End If
            Else

                ' //use the given drop down width
                DropList.Width = dropWidth
            End If

            ' //if item height is zero, determine required item height from the font size in the
            ' //combobox font
            If listItemHeight = 0 Then
                Dim g As System.Drawing.Graphics = DropList.CreateGraphics
                Dim s As String = "A1"
                Dim f As System.Drawing.Font = DropList.Font
                Dim z As System.Drawing.Size = New System.Drawing.Size(Integer.MaxValue, Integer.MaxValue)
                Dim d As System.Drawing.Size

                ' An ItemHeight of 0 means the height is measured from "A1" in the list font with
                ' no padding.
                d = System.Windows.Forms.TextRenderer.MeasureText(g, s, f, z, System.Windows.Forms.TextFormatFlags.NoPadding)
                g.Dispose()
                DropList.ItemHeight = d.Height
            Else
                DropList.ItemHeight = listItemHeight
            End If

            ' //if listcount is zero then give the listbox a height of
            ' //one item otherwise the border won't display
            If DropList.Items.Count = 0 Then
                ' An empty list still gets one row plus 2 px so its border stays visible.
                ' Otherwise each row takes ItemHeight plus 1 px. Example: ItemHeight 13 with 20
                ' items and MaxDropDownItems 8 gives 112.
                DropList.Height = DropList.ItemHeight + 2
            ElseIf DropList.Items.Count < maxDropItems Then

                '//height is the total no. of items in the list * item height
                DropList.Height = (DropList.ItemHeight + 1) * DropList.Items.Count
            Else

                '//height is the maximum no. of items the user wants displayed * item height
                DropList.Height = (DropList.ItemHeight + 1) * maxDropItems
            End If


            '//align the dropdown with the parent control
            ptAbs = ArrowButton.RectangleToScreen(ArrowButton.ClientRectangle)

            lngPos = ptAbs.Bottom
            '//If the dropdown goes below the bottom of the screen then pop it up
            If System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - lngPos < DropList.Height Then
                ' The list flips above the control: it moves up by its own height plus the control
                ' height. Example: arrow bottom at 900, list 112 high, control 21 high gives a top
                ' of 767.
                lngPos = lngPos - DropList.Height - Me.Height
            End If
            ' The list is reparented to the desktop further down with SetParent, so its Location
            ' is read in screen pixels. ptAbs.Left minus ArrowButton.Left is the control's own
            ' left edge on screen; the list starts 2 px to the left of it.
            ListX = ptAbs.Left - ArrowButton.Left - 2

            If System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - ListX < DropList.Width Then

                ' If the list would run past the right edge of the primary screen, its right edge
                ' is lined up with the arrow button's right edge instead. Only the primary
                ' screen's bounds are checked here.
                ListX = ptAbs.Left + ArrowButton.Width - DropList.Width
            End If

            ' //give the listbox a drop shadow
            modWin32API.SetClassLong(DropList.Handle.ToInt32, -26, modWin32API.GetClassLong(DropList.Handle.ToInt32, -26) Or &H20000)
            ' //make the listbox a topmost tool window
            modWin32API.SetWindowLong(DropList.Handle.ToInt32, -20, 136)

            ' //the following statement makes sure that the listbox is on top of the control
            modWin32API.SetParent(DropList.Handle.ToInt32, 0)

            ' //find the index of the item that most closely (exactly) matches the text in the combobox
            ListInx = FindItemIndex(EditBox.Text)

            ' //if there's no inexact match then set the 'closest' match to the top of the list
            If ListInx = -1 And DropList.Items.Count > 0 Then
                DropList.TopIndex = 0
            End If
            ' Setting SelectedIndex to -1 clears any old highlight when the text matches nothing.
            ' The Location set below comes after SetParent, so it lands in screen coordinates.
            DropList.SelectedIndex = ListInx

            ' //move the listbox and make it visible
            DropList.Location = New System.Drawing.Point(ListX, lngPos)
            ' Focus goes back to the text box so typing continues while the list is shown, and the
            ' capture is taken only after the list is visible.
            DropList.Visible = True

            ' //set keyboard focus back to the textbox portion of the the combobox
            If EditBox.Visible Then EditBox.Focus()


            '//set the status of the dropdown button part of the combobox
            isDroppedDown = True
            ' captureReleased is cleared so that the first MouseMove over the list releases the
            ' capture taken just below.
            captureReleased = False

            ' //start the timer that keeps a check on the mouse that may
            ' //be released outside the listbox
            DropTimer.Enabled = True

            ' //capture the mouse to detect when
            ' //the mouse button is released
            modWin32API.SetCapture(DropList.Handle.ToInt32)

        End If

    End Sub

    Private Sub CloseDropDown(Optional ByVal pressButton As Boolean = True)
        ' //private procedure to close the listbox

        If isDroppedDown Then
            ' Cleared so that a later open starts with the MouseMove release step armed.
            captureReleased = False
            modWin32API.ReleaseCapture()

            ' Clearing the selection before hiding means the next drop-down starts without a stale
            ' highlight.
            DropList.SelectedIndex = -1
            DropList.Visible = False

            ' //set the status of the dropdown button part of the combobox
            isDroppedDown = False
            DropTimer.Enabled = False

            ' //reset focus back to the textbox portion
            If EditBox.Visible Then EditBox.Focus()
            ' DropDownClosed is raised only when the list was actually open.
            RaiseEvent DropDownClosed(Me, System.EventArgs.Empty)

        End If

        ' This runs even when the list was not open. When the pointer is over the arrow, the
        ' button is drawn pressed and given the capture, so the matching MouseUp is delivered to
        ' it.
        If pressButton = True Then
            ' //if the mouse is over the button then draw it depressed since combobox is closed now
            If ArrowButton.RectangleToScreen(ArrowButton.ClientRectangle).Contains(System.Windows.Forms.Control.MousePosition) = True Then
                arrowState = System.Windows.Forms.ButtonState.Pushed
                ArrowButton.Invalidate()

                ' //capture the mouse for the button
                modWin32API.SetCapture(ArrowButton.Handle.ToInt32)
            End If
        End If

    End Sub

    ''' <summary>
    ''' SwapItems casts every item to ListItem, so this sort expects a list filled through AddItem
    ''' or AddItemWithImage.
    ''' </summary>
    Private Sub SortItems()

        ' //calls a recursive quicksort algorithm to sort the contents of the listbox
        QuickSort(0, DropList.Items.Count - 1)
    End Sub

    ''' <summary>
    ''' The pivot is always the leftmost item of the range. Ranges of zero or one item end the
    ''' recursion.
    ''' </summary>
    Private Sub QuickSort(ByVal left As Integer, ByVal right As Integer)

        ' //the actual recursive quicksort algorithm for sorting the items
        Dim pivot As Integer

        If right > left Then
            ' //set the pivot index to the current item
            pivot = left

            ' //use the pivot to sort the list
            pivot = Partition(left, right, pivot)

            ' //quicksort the left portion of the list
            QuickSort(left, pivot - 1)

            ' //quicksort the right portion of the list
            QuickSort(pivot + 1, right)

        End If
    End Sub

    ''' <summary>
    ''' Moves the pivot to the right end, gathers every item whose Text is not greater than the
    ''' pivot's to the left, then puts the pivot back at the boundary and returns that boundary.
    ''' </summary>
    Private Function Partition(ByVal left As Integer, ByVal right As Integer, ByVal pivotIndex As Integer) As Integer

        ' //partitions the items of the listbox around the pivot item
        Dim pivotitem As ListItem
        Dim i As Integer
        Dim store As Integer

        pivotitem = DropList.Items(pivotIndex)      ' //get the current item
        Call SwapItems(pivotIndex, right)        ' //move it out of the way

        ' store is the first slot after the items known to sort at or before the pivot. Text is
        ' compared with the VB string operators.
        store = left               ' //set the start of the list
        ' //sort the list
        For i = left To right - 1

            ' //is the item being compared 'less' than the pivot item?
            If pivotitem.Text >= DropList.Items(i).Text Then
                ' //exchange items
                Call SwapItems(i, store)

                ' //increase pointer
                store = store + 1

            End If

        Next i

        ' //move the pivot item back to its proper place
        Call SwapItems(store, right)

        ' //return the position of the pivot index
        Partition = store
    End Function

    Private Sub SwapItems(ByVal left As Integer, ByVal right As Integer)
        ' //exchange procedure used for swapping items in the quicksort
        Dim item As ListItem

        ' Items are swapped by reassigning the collection slots, which redraws the list.
        item = CType(DropList.Items(left), ListItem)

        ' //swap the items
        DropList.Items(left) = DropList.Items(right)
        DropList.Items(right) = item
    End Sub

    ''' <summary>
    ''' Returns the index of the exact match, else of the first item starting with searchText, else
    ''' -1.
    ''' </summary>
    Private Function FindItemIndex(ByVal searchText As String) As Integer

        ' //finds the item that matches the text exactly, or else the first item
        ' //that starts with the text
        Dim found As Boolean, foundIndex As Integer, i As Integer, item As ListItem, j As Integer, candidate As ListItem

        ' An empty list always returns -1.
        If DropList.Items.Count <= 0 Then
            Return -1
        End If

        ' Only the type of the first item decides the search path. ListItem lists are scanned by
        ' hand, and any other items go to ListBox.FindString.
        If TypeOf DropList.Items(0) Is ListItem Then

            ' //there is no exact match index so return -1
            foundIndex = -1
            ' //initialize the helper variable
            found = False

            ' //search the items one by one for an exact match
            For i = 0 To DropList.Items.Count - 1

                item = CType(DropList.Items(i), ListItem)
                If item.Text = searchText Then

                    foundIndex = i       ' //reciprocate the found item index

                    ' //set the appropriate flag for the found item(s)
                    found = True
                    Exit For

                End If
            Next i

            ' //if no item matches exactly, then get the index of
            ' //the first one which starts with the given text, if any
            If Not found Then
                For j = 0 To DropList.Items.Count - 1
                    candidate = CType(DropList.Items(j), ListItem)
                    ' An exact match takes priority over a prefix match. Example: with items
                    ' "ant", "apple" and "ap", searching "ap" returns 2, not 1. An empty search
                    ' text never matches a prefix.
                    If searchText.Length > 0 AndAlso candidate.Text.StartsWith(searchText) Then
                        ' //reciprocate the found item index and hop out
                        foundIndex = j
                        Exit For
                    End If
                Next j
            End If
            Return foundIndex
        End If

        ' //find the first item starting with the search string
        Return DropList.FindString(searchText)

    End Function

    <System.ComponentModel.Browsable(False)> _
    Public Property SelectionStart() As Integer
        Get
            Return EditBox.SelectionStart
        End Get
        Set(ByVal value As Integer)
            EditBox.SelectionStart = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property SelectionLength() As Integer
        Get
            Return EditBox.SelectionLength
        End Get
        Set(ByVal value As Integer)
            EditBox.SelectionLength = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property SelectedText() As String
        Get
            Return EditBox.SelectedText
        End Get
        Set(ByVal value As String)
            EditBox.SelectedText = value
        End Set
    End Property

    Public Property ShowContextMenu() As Boolean
        Get
            Return EditBox.ShowContextMenu
        End Get
        Set(ByVal value As Boolean)
            EditBox.ShowContextMenu = value
        End Set
    End Property

    Public Property IsVisible() As Boolean
        Get
            Return comboVisible
        End Get
        Set(ByVal value As Boolean)
            comboVisible = value
        End Set
    End Property

    Public Property Index() As Integer
        Get
            Return indexValue
        End Get
        Set(ByVal value As Integer)
            indexValue = value
        End Set
    End Property

    Public Property KeyFromGrid() As Boolean
        Get
            Return EditBox.KeyFromGrid
        End Get
        Set(ByVal value As Boolean)
            EditBox.KeyFromGrid = value
        End Set
    End Property

    Public Property EditMask() As RenteTia.EditMask
        Get
            Return EditBox.EditMask
        End Get
        Set(ByVal value As RenteTia.EditMask)
            EditBox.EditMask = value
        End Set
    End Property

    Public Property DecimalLength() As Short
        Get
            Return EditBox.DecimalLength
        End Get
        Set(ByVal value As Short)
            EditBox.DecimalLength = value
        End Set
    End Property

    Public Property DecimalSeparator() As String
        Get
            Return EditBox.DecimalSeparator
        End Get
        Set(ByVal value As String)
            EditBox.DecimalSeparator = value
        End Set
    End Property

    Public Property MaxLength() As Integer
        Get
            Return EditBox.MaxLength
        End Get
        Set(ByVal value As Integer)
            EditBox.MaxLength = value
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True)> _
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String

        Get
            ' //text property for the control behaves like a text box

            Return EditBox.Text
        End Get
        Set(ByVal s As String)
            Dim i As Integer, sBuffer As String, sSelectedText As String

            i = -1

            sBuffer = s
            sSelectedText = s

            ' Autocomplete and the drop-down apply only to text passed in from the grid. Other
            ' assignments set the text as given.
            If EditBox.KeyFromGrid Then

                If autoCompleteOn Then

                    ' //find the index of the item matching the text
                    i = FindItemIndex(sBuffer)

                    ' //change the selected index of the dropdown
                    DropList.SelectedIndex = (i)
                    If i <> -1 Then

                        If TypeOf DropList.SelectedItem Is ListItem Then
                            sSelectedText = DropList.SelectedItem.Text
                        Else
                            sSelectedText = DropList.GetItemText(DropList.SelectedItem)
                        End If
                    End If

                    ' When nothing matches, sSelectedText equals the input, so the selection is
                    ' empty with the caret at the end.
                    EditBox.Text = sSelectedText

                    ' //select the text after the original characters
                    ' //this has to be done AFTER changing the text property of the combobox
                    EditBox.SelectionStart = sBuffer.Length
                    EditBox.SelectionLength = sSelectedText.Length - sBuffer.Length

                    ' //show the dropdown
                    ShowDropDown()
                Else
                    EditBox.Text = sSelectedText
                    EditBox.SelectionStart = sBuffer.Length
                    EditBox.SelectionLength = sSelectedText.Length - sBuffer.Length
                End If

            Else
                EditBox.Text = s
            End If
        End Set
    End Property

    ' ////////////////////////////////////////////////////////////////////////////////////
    '// properties specific to the combobox
    ' ////////////////////////////////////////////////////////////////////////////////////

    Public Property DropDownStyle() As RenteTia.DropDownStyle
        Get
            Return dropStyle
        End Get
        Set(ByVal value As RenteTia.DropDownStyle)
            ' Only DropDown leaves the text editable. Every other style makes it read-only with
            ' the default cursor.
            dropStyle = value

            ' //support both combobox and dropdown styles
            If dropStyle = RenteTia.DropDownStyle.DropDown Then
                ' //combobox
                EditBox.ReadOnly = False

                EditBox.Cursor = System.Windows.Forms.Cursors.IBeam
                Me.Cursor = System.Windows.Forms.Cursors.IBeam

            Else
                ' //dropdown type combobox
                EditBox.ReadOnly = True

                EditBox.Cursor = System.Windows.Forms.Cursors.Default
                Me.Cursor = System.Windows.Forms.Cursors.Default

            End If

            ArrowButton.Cursor = System.Windows.Forms.Cursors.Default
            DropList.Cursor = System.Windows.Forms.Cursors.Default

        End Set
    End Property

    Public Property AutoComplete() As Boolean
        Get
            Return autoCompleteOn
        End Get
        Set(ByVal value As Boolean)
            autoCompleteOn = value
        End Set
    End Property

    ' //changing the dropped down property opens/closes the combo box accordingly
    <System.ComponentModel.Browsable(False)> _
    Public Property DroppedDown() As Boolean
        Get
            Return isDroppedDown
        End Get
        Set(ByVal value As Boolean)
            ' Closing through this property never draws the arrow pressed or captures the mouse
            ' for it.
            If value Then
                ' //if dropped down=true then drop combobox
                ShowDropDown()
            Else
                ' //if dropped down=false then close combobox
                Call CloseDropDown(False)
            End If
        End Set
    End Property

    Public Property Sorted() As Boolean
        Get
            Return DropList.Sorted
        End Get
        Set(ByVal value As Boolean)
            ' SortItems runs only when DataSource is Nothing, because a bound list takes its order
            ' from the source.
            DropList.Sorted = value

            ' //sort the contents of the combobox only if the content is added manually
            ' //if a datasource is assigned to the combobox then it will not sort
            If value AndAlso DropList.DataSource Is Nothing Then Call SortItems()
        End Set
    End Property

    Public Property MaxDropDownItems() As Integer
        Get
            Return maxDropItems
        End Get
        Set(ByVal value As Integer)
            maxDropItems = value
        End Set
    End Property

    Public Property ItemHeight() As Integer
        Get
            Return listItemHeight
        End Get
        Set(ByVal value As Integer)
            listItemHeight = value
        End Set
    End Property

    Public Property DropDownWidth() As Integer
        Get
            Return dropWidth
        End Get
        Set(ByVal value As Integer)
            ' //correct minimum dropdown width
            If value <> 0 AndAlso value < Me.Width + 3 Then value = Me.Width + 3
            ' A width of 0 means auto-size. Any other value is raised to at least the control
            ' width plus 3, using the width at the time it is set. Example: 100 on a 150 px
            ' control becomes 153.
            dropWidth = value
        End Set
    End Property

    Public Sub Clear()
        ' //clears the content of the listbox
        DropList.Items.Clear()
    End Sub

    Public Sub AddItem(ByRef Item As String, Optional ByVal Index As Integer = -1)

        AddItemWithImage(Item, -1, Index)


    End Sub

    Public Sub AddItemWithImage(ByRef Item As String, ByVal ImageIndex As Integer, Optional ByVal Index As Integer = -1)
        ' //add an item with its image index

        Dim newItem As ListItem = New ListItem(Item, ImageIndex)
        ' A negative Index appends. Any other value inserts at that position.
        If Index < 0 Then
            DropList.Items.Add(newItem)
        Else
            DropList.Items.Insert(Index, newItem)
        End If

    End Sub

    Public Sub RemoveItem(ByVal Index As Integer)
        ' //remove an item from that position

        DropList.Items.RemoveAt(Index)
    End Sub

    ' //
    ' //Unbound properties for the combobox
    ' //use the listIndex property below to get or set the index of the item that is selected
    ' //use the listCount to get the number of items in the combobox
    ' //use the list(i) to get/set the text of the listitem at the specified index

    <System.ComponentModel.Browsable(False)> _
    Public Property ListIndex() As Integer
        Get
            Return listIndexValue
        End Get
        Set(ByVal value As Integer)
            ' SelectedValueChanged fires before the text box is updated, in the same order as a
            ' mouse pick.
            DropList.SelectedIndex = value
            listIndexValue = value
            If TypeOf DropList.SelectedItem Is ListItem Then
                selectedValueStore = DropList.SelectedItem.ImageIndex
                RaiseEvent SelectedValueChanged(Me, System.EventArgs.Empty)
                EditBox.Text = DropList.SelectedItem.Text
            Else
                selectedValueStore = DropList.SelectedValue
                RaiseEvent SelectedValueChanged(Me, System.EventArgs.Empty)
                EditBox.Text = DropList.GetItemText(DropList.SelectedItem)
            End If
            RaiseEvent SelectedIndexChanged(Me, System.EventArgs.Empty)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ListCount() As Integer
        Get
            Return DropList.Items.Count
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Default Public Property List(ByVal Index As Integer) As Object
        Get
            If TypeOf DropList.Items(Index) Is ListItem Then
                Return DropList.Items(Index).Text
            Else
                Return DropList.GetItemText(DropList.Items(Index))
            End If
        End Get
        Set(ByVal value As Object)
            ' ListItem entries keep their object and only change Text. Other entries are replaced
            ' in the collection.
            If TypeOf DropList.Items(Index) Is ListItem Then
                DropList.Items(Index).Text = value
            Else
                DropList.Items(Index) = value
            End If
        End Set
    End Property

    ' //
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        MyBase.OnEnter(e)
        If EditBox.Visible Then EditBox.Focus()
    End Sub

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            EditBox.BackColor = value
            MyBase.BackColor = value
        End Set
    End Property

    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            EditBox.ForeColor = value
            MyBase.ForeColor = value
        End Set
    End Property

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        ' The text box margin depends on the font, so the layout is redone whenever the font
        ' changes.
        OnResize(System.EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The arrow is 18 px wide and fills the control's full height at its right edge. The text box
    ''' fills the rest after a font-dependent left margin and 2 px on the right, and is centred
    ''' vertically.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' //lay out the parts of the combobox
        Dim iMarginLeft As Integer


        ' //just reset the width and positions
        ArrowButton.Width = 18
        ArrowButton.Height = Me.Height
        ArrowButton.Left = Me.Width - (ArrowButton.Width)
        ArrowButton.Top = 0

        ' //textbox is placed a small margin from the left border
        ' //and its width is the width of the combobox minus button width
        ' //minus the margins
        iMarginLeft = 2 + (Me.Font.SizeInPoints \ 5)
        ' SizeInPoints \ 5 is integer division. Example: a 9 pt font gives a margin of 3, so on a
        ' 193 px control the text box is 170 wide.
        EditBox.Left = iMarginLeft

        If Me.Width > ArrowButton.Width + iMarginLeft + 2 Then
            EditBox.Width = Me.Width - ArrowButton.Width - iMarginLeft - 2
        Else
            EditBox.Width = 0
        End If

        EditBox.Top = (Me.Height - EditBox.Height) / 2

        ' //to force a repaint of the control
        ArrowButton.Invalidate()

    End Sub

    ' //-------------------------------------------------------------
    ' //properties to set the image list
    ' //-------------------------------------------------------------
    ' //assign imagelist to combobox
    Private imageListValue As System.Windows.Forms.ImageList

    Public Property ImageList() As System.Windows.Forms.ImageList
        Get
            Return imageListValue
        End Get
        Set(ByVal value As System.Windows.Forms.ImageList)
            Try

                imageListValue = value
            Catch ex As Exception
                MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Warning")

            End Try

        End Set
    End Property

    Public Property DataSource() As Object

        Get
            Return DropList.DataSource
        End Get
        Set(ByVal value As Object)
            DropList.DataSource = value
        End Set
    End Property

    Public Property DisplayMember() As String
        Get
            Return DropList.DisplayMember
        End Get
        Set(ByVal value As String)
            DropList.DisplayMember = value
        End Set
    End Property

    Public Property ValueMember() As String
        Get
            Return DropList.ValueMember
        End Get
        Set(ByVal value As String)
            DropList.ValueMember = value
        End Set
    End Property

    Private selectedValueStore As Object
    Public Property SelectedValue() As Object
        Get

            ' This holds whatever was stored at the last selection or assignment. For ListItem
            ' entries that is the image index.
            Return selectedValueStore
        End Get
        Set(ByVal value As Object)

            selectedValueStore = value
        End Set
    End Property

End Class
