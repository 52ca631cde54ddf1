' A composite date and time entry control: six text boxes hold year, month, day, hour, minute and
' second, and a popup draws a month calendar from an off-screen buffer. Every path that edits the
' boxes ends by rebuilding the shared string _value, and _value always puts the year first, then
' month and day, whatever order the boxes are shown in. Those paths are typing, the spin buttons,
' a calendar pick, and the Value, Style, DateFormat and DateSeparator setters. While code writes
' several boxes at once, _raiseEvents is cleared so the TextChanged handlers do not rebuild _value
' from half-written boxes. The popup runs with mouse capture: DropButton_MouseUp opens it and
' captures the mouse, CalendarPopup_MouseDown closes it on a press outside, and RepeatTimer
' repeats a navigation or spin step while a button is held.
Imports System.Windows.Forms.VisualStyles

Partial Friend Class DateEntryControl : Inherits UserControl

    ''' <summary>
    ''' Raised when a calendar cell or the today link is chosen, before the popup hides and before
    ''' the new value is written.
    ''' </summary>
    Public Event Click(ByVal Sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised after each spin step by SpinUp or SpinDown, just before their ValueChanged.
    ''' </summary>
    Public Event ClickUpDown(ByVal Sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised whenever the popup is hidden: by a second press on the drop button, by a press
    ''' outside the popup, or after a pick.
    ''' </summary>
    Public Event CloseUp(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Raised by DropButton_MouseUp once the popup is shown, before mouse capture moves to the
    ''' popup.
    ''' </summary>
    Public Event DropDown(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' KeyDown, KeyPress and KeyUp are re-raised from each box's own handler with that box as
    ''' sender. They are raised before the control's filtering and arrow-key focus moves, and those
    ''' moves still run whatever a subscriber does; a subscriber that sets Handled on KeyPress can
    ''' still block a digit from reaching the box.
    ''' </summary>
    Public Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    ''' <summary>
    ''' Raised by SetValue only when the date really changes. It is also raised by Clear, by every
    ''' box's TextChanged while _raiseEvents is set, by SpinUp and SpinDown, and on every Value set.
    ''' Sender is Me, except from TextChanged, which passes the text box.
    ''' </summary>
    Public Event ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    ''' <summary>
    ''' Part of the control or popup under the pointer. CalendarPopup_MouseUp and RepeatTimer_Tick
    ''' dispatch on it, and one timer serves both the popup's navigation buttons and the spin
    ''' buttons, so both kinds share this one enumeration.
    ''' </summary>
    Private Enum HoverArea
        None = 0
        NextMonth = 1
        PreviousMonth = 2
        NextYear = 3
        PreviousYear = 4
        DropButton = 5
        UpSpin = 6
        DownSpin = 7
        Today = 8
    End Enum

    ''' <summary>
    ''' One of the 42 calendar cells: DrawDays fills Date each time it draws, CalendarPopup_Resize
    ''' fills Bounds, and the popup mouse handlers hit-test against Bounds.
    ''' </summary>
    Private Structure CalendarDay
        Dim [Date] As Date
        Dim Bounds As Rectangle
    End Structure

    ''' <summary>
    ''' Text returned by Value. After SetValue or a box edit it is year first: year, separator,
    ''' month, separator, day; or hh:mm:ss; or both joined by a space. After Clear it holds the raw
    ''' init key.
    ''' </summary>
    Private _value As String
    ''' <summary>
    ''' Chooses which boxes LayoutFields shows and which of them SetValue, the TextChanged handlers
    ''' and the spin steps join into _value.
    ''' </summary>
    Private _style As DateStyle
    ''' <summary>
    ''' Affects only the on-screen order of the three date boxes and the today text; _value is
    ''' always built year first.
    ''' </summary>
    Private _dateFormat As DateFormat
    ''' <summary>
    ''' Written between date parts in _value, drawn by the two date separator labels, and typed in
    ''' the first two date boxes to jump to the next one.
    ''' </summary>
    Private _dateSeparator As String
    Private _isDateField As Boolean
    ''' <summary>
    ''' Set by RepeatTimer_Tick and cleared on each press. The MouseUp handlers skip their single
    ''' step when it is set, so a held press that has already repeated does not step once more on
    ''' release.
    ''' </summary>
    Private _repeatFired As Boolean
    ''' <summary>
    ''' True when a press on the drop button has just closed the calendar. Its release then leaves
    ''' the calendar closed.
    ''' </summary>
    Private _dropClosedOnPress As Boolean
    ''' <summary>
    ''' Last box entered: 1 to 3 are the date boxes in screen order, 4 to 6 are hour, minute and
    ''' second. SpinUp and SpinDown act only on 4 to 6, and RestoreFieldFocus returns focus here.
    ''' </summary>
    Private _activeField As Integer

    ''' <summary>
    ''' While False the six TextChanged handlers leave _value alone, so code that writes several
    ''' boxes in a row rebuilds _value once itself.
    ''' </summary>
    Private _raiseEvents As Boolean
    ''' <summary>
    ''' Set by Clear when it seeds a box with a typed key, so the next Enter of that box puts the
    ''' caret after the key instead of selecting it; the Enter handler resets it.
    ''' </summary>
    Private _initKeyPending As Boolean
    ''' <summary>
    ''' Year shown in the popup. It is set from _value, or from the current date, when the popup
    ''' opens, and then changed only by the navigation buttons; _value does not change until a cell
    ''' is chosen.
    ''' </summary>
    Private _calendarYear As Integer
    ''' <summary>
    ''' Month shown in the popup, 1 to 12; ShowNextMonth and ShowPreviousMonth wrap it.
    ''' </summary>
    Private _calendarMonth As Integer
    ''' <summary>
    ''' Index into _days of the cell pressed in the popup, or -1 when none. DrawDays outlines it,
    ''' and a release on the same cell selects it.
    ''' </summary>
    Private _pressedDayIndex As Integer
    ''' <summary>
    ''' Current hover target, set by the Enter and Leave handlers of the buttons and by
    ''' CalendarPopup_MouseMove.
    ''' </summary>
    Private _hoverArea As HoverArea

    ''' <summary>
    ''' Drawing state of the drop button: Normal, Checked while hovered (drawn hot), or Pushed.
    ''' </summary>
    Private _dropButtonState As ButtonState
    ''' <summary>
    ''' States of the spin buttons. In the popup the same two fields hold the hover state of the up
    ''' and down navigation arrows, read by DrawNavigationButtons.
    ''' </summary>
    Private _upButtonState As ButtonState
    Private _downButtonState As ButtonState
    ''' <summary>
    ''' The popup's hit and drawing rectangles, in popup client coordinates, all set by
    ''' CalendarPopup_Resize.
    ''' </summary>
    Private _headerRect As Rectangle
    Private _bodyRect As Rectangle
    Private _nextMonthRect As Rectangle
    Private _previousMonthRect As Rectangle
    Private _nextYearRect As Rectangle
    Private _previousYearRect As Rectangle
    Private _todayRect As Rectangle
    ''' <summary>
    ''' The 42 cells, six rows of seven, sized in New before InitializeComponent.
    ''' </summary>
    Private _days() As CalendarDay
    ''' <summary>
    ''' File path handed to every GetProfileString lookup in DrawCalendar. LanguageConfig sets it,
    ''' and it is read on each draw, so a change shows at the next redraw.
    ''' </summary>
    Public _languageFilePath As String
    ''' <summary>
    ''' Context from which _buffer is allocated; DropButton_MouseUp raises its maximum buffer size
    ''' before reallocating for the popup size.
    ''' </summary>
    Private _bufferContext As BufferedGraphicsContext
    ''' <summary>
    ''' Off-screen image of the popup. DrawCalendar draws into it and copies it out, and
    ''' CalendarPopup_Paint only copies it; it is freed when the control is disposed.
    ''' </summary>
    Private _buffer As BufferedGraphics

    ''' <summary>
    ''' Sets what the control reads before any value or drop-down: the buffer context and a first
    ''' buffer at the designer size of the popup (the first drop-down replaces it at 256 by 188),
    ''' the 42 calendar cells, the "-" separator that the designer labels and the Value setter
    ''' write, and no pressed cell. The buffer is freed with the control.
    ''' </summary>
    Public Sub New()
        ' The cells come first: InitializeComponent sizes the popup, and its Resize lays them out.
        ReDim _days(41)
        InitializeComponent()
        _bufferContext = BufferedGraphicsManager.Current
        _buffer = _bufferContext.Allocate(CalendarPopup.CreateGraphics(), CalendarPopup.ClientRectangle)
        _dateSeparator = "-"
        _value = ""
        _pressedDayIndex = -1
        ' Start on the first date box; Style resets this to 4 for the time style.
        _activeField = 1
        _isDateField = True
        ' With this set, edits in the boxes rebuild _value from then on.
        _raiseEvents = True
        ' The handler named PopupCloseTimer_Tick runs here on disposal, not on a timer tick.
        AddHandler Me.Disposed, AddressOf PopupCloseTimer_Tick
    End Sub

    ''' <summary>
    ''' Runs when the control is disposed. It stops RepeatTimer first, so no later tick can reach
    ''' DrawCalendar, which draws through _buffer, after the buffer has been released and set to
    ''' Nothing.
    ''' </summary>
    Private Sub PopupCloseTimer_Tick(sender As Object, e As EventArgs)
        RepeatTimer.Enabled = False
        _buffer.Dispose()
        _buffer = Nothing
    End Sub

    ''' <summary>
    ''' Splits a date or time string into the six boxes, then rebuilds _value from them. The boxes
    ''' hold zero-padded text and _value is year first with _dateSeparator, so any text CDate
    ''' accepts comes out in one fixed shape. Text IsDate rejects is ignored: boxes and _value stay
    ''' as they were and no event is raised.
    ''' </summary>
    Private Sub SetValue(ByVal newValue As String)

        Dim changed As Boolean

        ' Writing six boxes would otherwise fire six TextChanged rebuilds, each from a mix of old
        ' and new text.
        _raiseEvents = False

        If Not IsDate(Trim(newValue)) Then
            ' Restore the flag on the early exit too, or typing would stop updating _value.
            _raiseEvents = True
            Exit Sub
        End If

        ' When the old value is a date, the comparison is by date, so the same moment written with
        ' another separator or padding raises no ValueChanged. Otherwise, such as after Clear, any
        ' different text counts as a change.
        If IsDate(Me._value) Then
            If CDate(Me._value) <> CDate(newValue) Then changed = True
        Else
            If newValue <> Me._value Then changed = True
        End If

        Dim parsed As Date = CDate(Trim(newValue))

        ' Places year, month and day in the boxes by display order: year first for YMD; for MDY
        ' and DMY the year goes in the third box and month and day swap between the first two.
        Select Case _dateFormat
            Case DateFormat.YMD
                FirstSegmentBox.Text = Format$(Year(parsed), "0000")
                SecondSegmentBox.Text = Format$(Month(parsed), "00")
                ThirdSegmentBox.Text = Format$(DateAndTime.Day(parsed), "00")
            Case DateFormat.MDY
                FirstSegmentBox.Text = Format$(Month(parsed), "00")
                SecondSegmentBox.Text = Format$(DateAndTime.Day(parsed), "00")
                ThirdSegmentBox.Text = Format$(Year(parsed), "0000")
            Case DateFormat.DMY
                FirstSegmentBox.Text = Format$(DateAndTime.Day(parsed), "00")
                SecondSegmentBox.Text = Format$(Month(parsed), "00")
                ThirdSegmentBox.Text = Format$(Year(parsed), "0000")
        End Select

        ' The time boxes are filled in every style, even while hidden, so a later switch to a time
        ' style finds the time already in them.
        HourBox.Text = Format$(Hour(parsed), "00")
        MinuteBox.Text = Format$(Minute(parsed), "00")
        SecondsBox.Text = Format$(Second(parsed), "00")

        ' Reads the boxes back so _value has exactly the padded text shown. For MDY the third box
        ' (year), then the first (month), then the second (day); for DMY the third, second and
        ' first. Either way the result is year, month, day.
        Select Case Me._style

            Case DateStyle.flexDate

                Select Case _dateFormat
                    Case DateFormat.YMD
                        _value = FirstSegmentBox.Text & Me._dateSeparator & SecondSegmentBox.Text & Me._dateSeparator & ThirdSegmentBox.Text

                    Case DateFormat.MDY
                        _value = ThirdSegmentBox.Text & Me._dateSeparator & FirstSegmentBox.Text & Me._dateSeparator & SecondSegmentBox.Text

                    Case DateFormat.DMY
                        _value = ThirdSegmentBox.Text & Me._dateSeparator & SecondSegmentBox.Text & Me._dateSeparator & FirstSegmentBox.Text

                End Select

            ' In the time style only the time is kept; the date part of the input is dropped.
            Case DateStyle.flexTime
                _value = HourBox.Text & ":" & MinuteBox.Text & ":" & SecondsBox.Text

            Case DateStyle.flexDateTime

                Select Case _dateFormat
                    Case DateFormat.YMD
                        _value = FirstSegmentBox.Text & Me._dateSeparator & SecondSegmentBox.Text & Me._dateSeparator & ThirdSegmentBox.Text & " " & HourBox.Text & ":" & MinuteBox.Text & ":" & SecondsBox.Text

                    Case DateFormat.MDY
                        _value = ThirdSegmentBox.Text & Me._dateSeparator & FirstSegmentBox.Text & Me._dateSeparator & SecondSegmentBox.Text & " " & HourBox.Text & ":" & MinuteBox.Text & ":" & SecondsBox.Text

                    Case DateFormat.DMY
                        _value = ThirdSegmentBox.Text & Me._dateSeparator & SecondSegmentBox.Text & Me._dateSeparator & FirstSegmentBox.Text & " " & HourBox.Text & ":" & MinuteBox.Text & ":" & SecondsBox.Text

                End Select

        End Select

        ' Re-enabled before raising the event, so a ValueChanged handler that writes a box gets
        ' the usual rebuild.
        _raiseEvents = True

        If changed Then RaiseEvent ValueChanged(Me, New System.EventArgs)

    End Sub

    ''' <summary>
    ''' Lays the visible boxes out left to right from the current font. Each box is as wide as its
    ''' digit count times the width of "0", and each separator label as wide as its glyph, so the
    ''' fields sit edge to edge. It then places the drop and spin buttons on the right edge and
    ''' resets their states.
    ''' </summary>
    Private Sub LayoutFields()

        Dim g As Graphics
        Dim leftMargin As Integer
        Dim topMargin As Integer
        Dim digitWidth As Integer

        g = Me.CreateGraphics
        ' Width of one "0" without padding. With a digit 7 px wide, the year box is 28 px and each
        ' two-digit box 14 px.
        digitWidth = TextRenderer.MeasureText(g, "0", Font, New Size, TextFormatFlags.NoPadding).Width

        ' The \ operator rounds the font size to a whole number before dividing: a 10 pt font
        ' gives 2 + 2 = 4 px of left margin.
        leftMargin = 2 + (Me.Font.SizeInPoints \ 5)
        ' Centres the boxes vertically; the / result is rounded on assignment. A control 21 px
        ' high with 17 px boxes gives 2.
        topMargin = (Me.Height - FirstSegmentBox.Height) / 2

        ' Everything is hidden first, so after a style change only the boxes of the new style are
        ' shown again below.
        FirstSegmentBox.Visible = False
        SecondSegmentBox.Visible = False
        ThirdSegmentBox.Visible = False
        HourBox.Visible = False
        MinuteBox.Visible = False
        SecondsBox.Visible = False

        FirstSeparatorLabel.Visible = False
        SecondSeparatorLabel.Visible = False
        TimeSeparatorLabel.Visible = False
        SecondsSeparatorLabel.Visible = False

        ' The date separator labels are measured with "-" whatever _dateSeparator holds; their
        ' Paint handlers draw _dateSeparator at the left edge.
        Me.FirstSeparatorLabel.Size = TextRenderer.MeasureText(g, "-", Font, New Size, TextFormatFlags.NoPadding)
        Me.SecondSeparatorLabel.Size = TextRenderer.MeasureText(g, "-", Font, New Size, TextFormatFlags.NoPadding)
        Me.TimeSeparatorLabel.Size = TextRenderer.MeasureText(g, ":", Font, New Size, TextFormatFlags.NoPadding)
        Me.SecondsSeparatorLabel.Size = TextRenderer.MeasureText(g, ":", Font, New Size, TextFormatFlags.NoPadding)

        Select Case _style
            Case DateStyle.flexDate
                Select Case _dateFormat
                    ' YMD puts the four-digit year first. MaxLength also drives the automatic jump
                    ' to the next box in the TextChanged handlers.
                    Case DateFormat.YMD
                        FirstSegmentBox.MaxLength = 4
                        SecondSegmentBox.MaxLength = 2
                        ThirdSegmentBox.MaxLength = 2
                        FirstSegmentBox.Width = digitWidth * 4
                        SecondSegmentBox.Width = digitWidth * 2
                        ThirdSegmentBox.Width = digitWidth * 2
                    ' MDY and DMY both put the year last.
                    Case Else
                        FirstSegmentBox.MaxLength = 2
                        SecondSegmentBox.MaxLength = 2
                        ThirdSegmentBox.MaxLength = 4
                        FirstSegmentBox.Width = digitWidth * 2
                        SecondSegmentBox.Width = digitWidth * 2
                        ThirdSegmentBox.Width = digitWidth * 4
                End Select

                FirstSegmentBox.Left = leftMargin
                FirstSegmentBox.Top = topMargin

                FirstSeparatorLabel.Left = FirstSegmentBox.Left + FirstSegmentBox.Width
                FirstSeparatorLabel.Top = FirstSegmentBox.Top
                SecondSegmentBox.Left = FirstSeparatorLabel.Left + FirstSeparatorLabel.Width
                SecondSegmentBox.Top = FirstSegmentBox.Top
                SecondSeparatorLabel.Left = SecondSegmentBox.Left + SecondSegmentBox.Width
                SecondSeparatorLabel.Top = FirstSegmentBox.Top
                ThirdSegmentBox.Left = SecondSeparatorLabel.Left + SecondSeparatorLabel.Width
                ThirdSegmentBox.Top = FirstSegmentBox.Top

                FirstSegmentBox.Visible = True
                SecondSegmentBox.Visible = True
                ThirdSegmentBox.Visible = True
                FirstSeparatorLabel.Visible = True
                SecondSeparatorLabel.Visible = True

            Case DateStyle.flexTime
                HourBox.MaxLength = 2
                MinuteBox.MaxLength = 2
                SecondsBox.MaxLength = 2
                HourBox.Width = digitWidth * 2
                MinuteBox.Width = digitWidth * 2
                SecondsBox.Width = digitWidth * 2
                HourBox.Left = leftMargin
                HourBox.Top = topMargin
                TimeSeparatorLabel.Left = HourBox.Left + HourBox.Width
                TimeSeparatorLabel.Top = HourBox.Top
                MinuteBox.Left = TimeSeparatorLabel.Left + TimeSeparatorLabel.Width
                MinuteBox.Top = HourBox.Top
                SecondsSeparatorLabel.Left = MinuteBox.Left + MinuteBox.Width
                SecondsSeparatorLabel.Top = HourBox.Top
                SecondsBox.Left = SecondsSeparatorLabel.Left + SecondsSeparatorLabel.Width
                SecondsBox.Top = HourBox.Top

                HourBox.Visible = True
                MinuteBox.Visible = True
                SecondsBox.Visible = True
                TimeSeparatorLabel.Visible = True
                SecondsSeparatorLabel.Visible = True

            ' The date-and-time layout is the date layout followed by the time layout on the same
            ' row.
            Case DateStyle.flexDateTime
                Select Case _dateFormat
                    Case DateFormat.YMD
                        FirstSegmentBox.MaxLength = 4
                        SecondSegmentBox.MaxLength = 2
                        ThirdSegmentBox.MaxLength = 2
                        FirstSegmentBox.Width = digitWidth * 4
                        SecondSegmentBox.Width = digitWidth * 2
                        ThirdSegmentBox.Width = digitWidth * 2
                    Case Else
                        FirstSegmentBox.MaxLength = 2
                        SecondSegmentBox.MaxLength = 2
                        ThirdSegmentBox.MaxLength = 4
                        FirstSegmentBox.Width = digitWidth * 2
                        SecondSegmentBox.Width = digitWidth * 2
                        ThirdSegmentBox.Width = digitWidth * 4
                End Select
                HourBox.MaxLength = 2
                MinuteBox.MaxLength = 2
                SecondsBox.MaxLength = 2
                HourBox.Width = digitWidth * 2
                MinuteBox.Width = digitWidth * 2
                SecondsBox.Width = digitWidth * 2
                FirstSegmentBox.Left = leftMargin
                FirstSegmentBox.Top = topMargin
                FirstSeparatorLabel.Left = FirstSegmentBox.Left + FirstSegmentBox.Width
                FirstSeparatorLabel.Top = FirstSegmentBox.Top
                SecondSegmentBox.Left = FirstSeparatorLabel.Left + FirstSeparatorLabel.Width
                SecondSegmentBox.Top = FirstSegmentBox.Top
                SecondSeparatorLabel.Left = SecondSegmentBox.Left + SecondSegmentBox.Width
                SecondSeparatorLabel.Top = FirstSegmentBox.Top
                ThirdSegmentBox.Left = SecondSeparatorLabel.Left + SecondSeparatorLabel.Width
                ThirdSegmentBox.Top = FirstSegmentBox.Top
                ' The hour box starts one space width after the year, the gap matching the space
                ' between date and time in _value.
                HourBox.Left = ThirdSegmentBox.Left + ThirdSegmentBox.Width + TextRenderer.MeasureText(g, " ", Font, New Size, TextFormatFlags.NoPadding).Width
                HourBox.Top = FirstSegmentBox.Top
                TimeSeparatorLabel.Left = HourBox.Left + HourBox.Width
                TimeSeparatorLabel.Top = FirstSegmentBox.Top
                MinuteBox.Left = TimeSeparatorLabel.Left + TimeSeparatorLabel.Width
                MinuteBox.Top = FirstSegmentBox.Top
                SecondsSeparatorLabel.Left = MinuteBox.Left + MinuteBox.Width
                SecondsSeparatorLabel.Top = FirstSegmentBox.Top
                SecondsBox.Left = SecondsSeparatorLabel.Left + SecondsSeparatorLabel.Width
                SecondsBox.Top = FirstSegmentBox.Top
                FirstSegmentBox.Visible = True
                SecondSegmentBox.Visible = True
                ThirdSegmentBox.Visible = True
                HourBox.Visible = True
                MinuteBox.Visible = True
                SecondsBox.Visible = True
                FirstSeparatorLabel.Visible = True
                SecondSeparatorLabel.Visible = True
                TimeSeparatorLabel.Visible = True
                SecondsSeparatorLabel.Visible = True
        End Select

        g.Dispose()

        ' Drop button and spin buttons take the same 18 px strip at the right edge; the Enter
        ' handlers and Style show the drop button for date boxes and the spin pair for time boxes,
        ' never both.
        DropButton.Width = 18
        DropButton.Height = Me.Height
        DropButton.Left = Me.Width - DropButton.Width
        DropButton.Top = 0

        ' Each spin button gets half the client height, rounded up: a 21 px control gives 11, so
        ' the up button covers 0–10 and the down button 10–20, sharing one row.
        Dim halfHeight As Integer = Me.ClientSize.Height
        If (halfHeight Mod 2) = 0 Then
            halfHeight = halfHeight / 2
        Else
            halfHeight = (halfHeight + 1) / 2
        End If
        ' A zero-height control gives 0 already; this keeps the height from going below zero.
        If halfHeight < 0 Then halfHeight = 0

        UpSpinButton.Width = 18
        UpSpinButton.Height = halfHeight
        UpSpinButton.Left = Me.Width - UpSpinButton.Width
        UpSpinButton.Top = 0
        DownSpinButton.Width = 18
        DownSpinButton.Height = halfHeight
        DownSpinButton.Left = Me.Width - DownSpinButton.Width
        DownSpinButton.Top = Me.ClientSize.Height - DownSpinButton.Height

        ' States go back to Normal, since a relayout may move a button away from under the pointer
        ' without a MouseLeave.
        _dropButtonState = ButtonState.Normal
        _upButtonState = ButtonState.Normal
        _downButtonState = ButtonState.Normal

        DropButton.Refresh()
        UpSpinButton.Refresh()
        DownSpinButton.Refresh()
    End Sub

    ''' <summary>
    ''' Empties all boxes and optionally seeds the first editable box with a typed key: the hour box
    ''' in the time style, otherwise the first date box. _value becomes InitKey exactly as given,
    ''' not zero-padded, so Value returns, for example, "7" until the next box edit rebuilds it.
    ''' </summary>
    Public Sub Clear(Optional ByVal InitKey As String = "")

        ' Keeps the TextChanged handlers from rebuilding _value as "0000-00-00" style text while
        ' the boxes are emptied.
        _raiseEvents = False

        ' A non-empty key tells the next Enter of that box to put the caret at position 1, after
        ' the single seeded character, so the next keystroke appends to it.
        If Len(InitKey) = 0 Then
            _initKeyPending = False
        Else
            _initKeyPending = True
        End If

        FirstSegmentBox.Text = ""
        SecondSegmentBox.Text = ""
        ThirdSegmentBox.Text = ""
        HourBox.Text = ""
        MinuteBox.Text = ""
        SecondsBox.Text = ""

        Select Case _style
            Case DateStyle.flexTime
                HourBox.Text = InitKey
            Case Else
                FirstSegmentBox.Text = InitKey
        End Select

        _raiseEvents = True

        ' ValueChanged fires only when the text differs, so clearing an already empty control
        ' raises nothing here.
        If _value <> InitKey Then
            _value = InitKey
            RaiseEvent ValueChanged(Me, New System.EventArgs)
        End If

    End Sub

    ''' <summary>
    ''' Draws a scroll button with a triangular arrow, used when visual styles are off and always
    ''' for the popup's navigation arrows. Checked and Pushed both draw a shadow fill with a white
    ''' arrow; any other state draws the face colour, a shadow border and a black arrow. The arrow
    ''' is stacked one-pixel rows, each two pixels wider than the last.
    ''' </summary>
    Private Sub DrawScrollButton(ByRef g As Graphics, ByVal direction As ScrollButton, ByVal state As ButtonState, ByVal buttonRect As Rectangle)

        Dim arrowSize, pushedUpRow As Integer
        Dim pushedDownWidth As Integer
        Dim normalUpRow As Integer
        Dim normalDownRow As Integer
        Dim pushedUpWidth As Integer
        Dim pushedDownX As Integer
        Dim pushedDownY As Integer
        Dim pushedUpX As Integer
        Dim pushedUpY As Integer
        Dim normalDownWidth As Integer
        Dim normalUpX As Integer
        Dim normalUpY As Integer
        Dim normalDownX As Integer
        Dim normalDownY As Integer
        Dim normalUpWidth As Integer
        Dim pushedDownRow As Integer

        ' Arrow height by button height: up to 4 px no arrow, 5–7 one row, 8–11 two, 12–15 three,
        ' above that four.
        If buttonRect.Height <= 4 Then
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

        If state = ButtonState.Checked Or state = ButtonState.Pushed Then
            g.FillRectangle(SystemBrushes.ButtonShadow, buttonRect)
            If arrowSize <> 0 Then
                If direction = ScrollButton.Down Then
                    ' The down arrow starts at its tip on the lowest row and widens upward. For
                    ' the 9 px high previous-month rect at y 20: arrowSize 2, X = 150 + 7 = 157, Y
                    ' = 20 + 5.5 - 1 = 24.5, rounded to even as 24; rows are 1 px at (157, 24) and
                    ' 3 px at (156, 23).
                    pushedDownX = buttonRect.Left + (buttonRect.Width / 2)
                    pushedDownY = buttonRect.Top + ((buttonRect.Height + arrowSize) / 2) - 1
                    pushedDownWidth = 1
                    For pushedDownRow = 1 To arrowSize Step 1
                        g.FillRectangle(Brushes.White, New Rectangle(pushedDownX, pushedDownY, pushedDownWidth, 1))
                        pushedDownX -= 1
                        pushedDownY -= 1
                        pushedDownWidth += 2
                    Next pushedDownRow
                Else
                    ' The up arrow starts at its tip on the top row and widens downward. For the
                    ' next-month rect (150, 10, 14, 9): X = 157, Y = 10 + 3.5 = 13.5, rounded to
                    ' even as 14; rows are 1 px at (157, 14) and 3 px at (156, 15).
                    pushedUpX = buttonRect.Left + (buttonRect.Width / 2)
                    pushedUpY = buttonRect.Top + ((buttonRect.Height - arrowSize) / 2)
                    pushedUpWidth = 1
                    For pushedUpRow = 1 To arrowSize Step 1
                        g.FillRectangle(Brushes.White, New Rectangle(pushedUpX, pushedUpY, pushedUpWidth, 1))
                        pushedUpX -= 1
                        pushedUpY += 1
                        pushedUpWidth += 2
                    Next pushedUpRow
                End If
            End If

        Else
            g.FillRectangle(SystemBrushes.ButtonFace, buttonRect)
            ' The border is one pixel smaller so its right and bottom edges fall inside the
            ' rectangle.
            g.DrawRectangle(SystemPens.ButtonShadow, New Rectangle(buttonRect.Left, buttonRect.Top, buttonRect.Width - 1, buttonRect.Height - 1))
            If arrowSize <> 0 Then
                If direction = ScrollButton.Down Then
                    normalDownX = buttonRect.Left + (buttonRect.Width / 2)
                    normalDownY = buttonRect.Top + ((buttonRect.Height + arrowSize) / 2) - 1
                    normalDownWidth = 1
                    For normalDownRow = 1 To arrowSize
                        g.FillRectangle(Brushes.Black, New Rectangle(normalDownX, normalDownY, normalDownWidth, 1))
                        normalDownX -= 1
                        normalDownY -= 1
                        normalDownWidth += 2
                    Next normalDownRow

                Else
                    normalUpX = buttonRect.Left + (buttonRect.Width / 2)
                    normalUpY = buttonRect.Top + ((buttonRect.Height - arrowSize) / 2)
                    normalUpWidth = 1
                    For normalUpRow = 1 To arrowSize Step 1
                        g.FillRectangle(Brushes.Black, New Rectangle(normalUpX, normalUpY, normalUpWidth, 1))
                        normalUpX -= 1
                        normalUpY += 1
                        normalUpWidth += 2
                    Next normalUpRow
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' A press while the calendar is open closes it and raises CloseUp, and its release leaves it
    ''' closed. Opening happens on release, in DropButton_MouseUp.
    ''' </summary>
    Private Sub DropButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DropButton.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then

            _dropButtonState = ButtonState.Pushed
            DropButton.Refresh()
            ' Remembered for the release: DropButton_MouseUp reads it to decide between reopening
            ' and staying closed.
            _dropClosedOnPress = CalendarPopup.Visible

            If CalendarPopup.Visible Then
                ' The popup holds the capture since DropButton_MouseUp; it is released before
                ' hiding.
                ReleaseCapture()
                CalendarPopup.Visible = False

                RestoreFieldFocus()

                RaiseEvent CloseUp(Me, System.EventArgs.Empty)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Only Normal turns hot. A button still Pushed from a press keeps its pressed look when the
    ''' pointer comes back over it.
    ''' </summary>
    Private Sub DropButton_MouseEnter(sender As Object, e As EventArgs) Handles DropButton.MouseEnter

        _hoverArea = HoverArea.DropButton

        If _dropButtonState = System.Windows.Forms.ButtonState.Normal Then
            _dropButtonState = System.Windows.Forms.ButtonState.Checked
            DropButton.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Leaving drops any pressed or hot look at once.
    ''' </summary>
    Private Sub DropButton_MouseLeave(sender As Object, e As EventArgs) Handles DropButton.MouseLeave

        _hoverArea = HoverArea.None

        _dropButtonState = ButtonState.Normal
        DropButton.Refresh()

    End Sub

    ''' <summary>
    ''' Opens the popup on release of a left press that did not just close it. It sizes the popup
    ''' and its buffer, places the popup below the control or above it near the screen bottom, moves
    ''' the calendar to the month of the current value, draws it, shows it, and captures the mouse.
    ''' </summary>
    Private Sub DropButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DropButton.MouseUp

        Dim popupLeft As Integer
        Dim popupTop As Integer
        Dim screenRect As Rectangle

        Try

            ' This release belongs to a press that closed the popup, here or in
            ' CalendarPopup_MouseDown, which hands capture to the drop button so this handler sees
            ' the release. The flag is cleared and the popup stays closed.
            If _dropClosedOnPress Then
                _dropClosedOnPress = False
                ReleaseCapture()
                _dropButtonState = ButtonState.Normal
                DropButton.Refresh()
                Exit Sub
            End If

            If e.Button = Windows.Forms.MouseButtons.Left Then

                screenRect = Me.RectangleToScreen(Me.ClientRectangle)

                ' The popup is fixed at 256 by 188, the size all of DrawCalendar's positions
                ' assume. Resizing fires CalendarPopup_Resize, which lays out the cells and
                ' buttons again; the buffer is replaced to match, with the context's maximum one
                ' pixel larger so the full size fits.
                If CalendarPopup.Width <> 256 Or CalendarPopup.Height <> 188 Then

                    CalendarPopup.Size = New Size(256, 188)
                    _bufferContext.MaximumBuffer = New Size(CalendarPopup.Width + 1, CalendarPopup.Height + 1)

                    If Not _buffer Is Nothing Then
                        _buffer.Dispose()
                        _buffer = Nothing
                    End If

                    _buffer = _bufferContext.Allocate(CalendarPopup.CreateGraphics(),
                        New Rectangle(0, 0, CalendarPopup.Width, CalendarPopup.Height))

                End If

                ' One pixel below the control's bottom edge, in screen coordinates.
                popupTop = screenRect.Bottom + 1

                ' If the primary screen has less than 188 px below, the popup goes above. With the
                ' control's screen bottom at 900, height 21 and a 1080 px screen: 1080 - 901 = 179
                ' < 188, so top = 901 - 188 - 21 - 2 = 690, ending just above the control's top at
                ' 879.
                If Screen.PrimaryScreen.Bounds.Height - popupTop < CalendarPopup.Height Then popupTop = popupTop - CalendarPopup.Height - Me.Height - 2
                popupLeft = screenRect.Left - 2

                ' If it would run past the right edge of the primary screen, the popup's right
                ' edge is aligned with the control's right edge plus 2 px.
                If Screen.PrimaryScreen.Bounds.Width - popupLeft < CalendarPopup.Width Then popupLeft = screenRect.Right - CalendarPopup.Width + 2

                ' Opens on the month of the current value when it parses, else on the current
                ' month.
                If IsDate(_value) Then
                    _calendarYear = Year(CDate(_value))
                    _calendarMonth = Month(CDate(_value))
                Else
                    _calendarYear = Year(Now())
                    _calendarMonth = Month(Now())
                End If

                ' Clears state left from a previous opening, so no cell is outlined and no arrow
                ' drawn hot.
                _pressedDayIndex = -1
                _hoverArea = HoverArea.None
                _dropButtonState = ButtonState.Normal
                DropButton.Refresh()
                _upButtonState = ButtonState.Normal
                _downButtonState = ButtonState.Normal

                ' GCL_STYLE: add CS_DROPSHADOW
                SetClassLong(CalendarPopup.Handle.ToInt32,
                    -26, GetClassLong(CalendarPopup.Handle.ToInt32,
                    -26) Or &H20000)
                ' GWL_EXSTYLE: WS_EX_TOOLWINDOW Or WS_EX_TOPMOST
                SetWindowLong(CalendarPopup.Handle.ToInt32, -20, 136)
                ' A parent handle of 0 detaches the popup from the form, so it can extend beyond
                ' the form's bounds.
                SetParent(CalendarPopup.Handle.ToInt32, 0)

                With CalendarPopup
                    ' The buffer is filled before the popup is shown, so its first Paint copies
                    ' the current month.
                    DrawCalendar()
                    .Location = New Point(popupLeft, popupTop)
                    .Visible = True
                End With

                ' Takes focus off the text boxes while the popup is open; RestoreFieldFocus gives
                ' it back to the box in _activeField on close.
                DropButton.Focus()

                RaiseEvent DropDown(Me, System.EventArgs.Empty)

                ' With the capture, presses outside the popup reach CalendarPopup_MouseDown with
                ' coordinates outside its bounds, which that handler treats as dismissal.
                SetCapture(CalendarPopup.Handle.ToInt32)

            End If

        Catch ex As Exception

            ' Any failure while opening is shown as a warning box and not rethrown.
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "Warning")

        End Try

    End Sub

    ''' <summary>
    ''' Draws the themed combo drop-down button when visual styles are on; Checked and any other
    ''' state than Normal or Pushed map to Hot. Otherwise it falls back to DrawScrollButton.
    ''' </summary>
    Private Sub DropButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DropButton.Paint

        If VisualStyleRenderer.IsSupported Then
            Dim renderer As VisualStyleRenderer
            Dim element As VisualStyleElement

            Select Case _dropButtonState
                Case ButtonState.Normal
                    element = VisualStyleElement.ComboBox.DropDownButton.Normal
                Case ButtonState.Pushed
                    element = VisualStyleElement.ComboBox.DropDownButton.Pressed
                Case Else
                    element = VisualStyleElement.ComboBox.DropDownButton.Hot
            End Select

            renderer = New VisualStyleRenderer(element)
            renderer.DrawBackground(e.Graphics, Me.DropButton.ClientRectangle)

        Else
            DrawScrollButton(e.Graphics, ScrollButton.Down, _dropButtonState, DropButton.ClientRectangle)
        End If

    End Sub

    ''' <summary>
    ''' A left press steps nothing yet: it starts RepeatTimer, and either the first tick steps (and
    ''' sets _repeatFired) or, for a quick click, MouseUp makes the single step.
    ''' </summary>
    Private Sub DownSpinButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DownSpinButton.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then

            _hoverArea = HoverArea.DownSpin
            _downButtonState = ButtonState.Pushed

            DownSpinButton.Refresh()

            _repeatFired = False
            RepeatTimer.Enabled = True
        End If

    End Sub

    Private Sub DownSpinButton_MouseEnter(sender As Object, e As EventArgs) Handles DownSpinButton.MouseEnter

        _hoverArea = HoverArea.DownSpin

        _downButtonState = System.Windows.Forms.ButtonState.Checked

        ' The two spin buttons share one row; bringing the hovered one to the front lets it draw
        ' over that row.
        DownSpinButton.BringToFront()

        DownSpinButton.Refresh()

    End Sub

    Private Sub DownSpinButton_MouseLeave(sender As Object, e As EventArgs) Handles DownSpinButton.MouseLeave

        _hoverArea = HoverArea.None

        _downButtonState = ButtonState.Normal
        DownSpinButton.Refresh()

    End Sub

    ''' <summary>
    ''' Stops repeating first, then steps once only if no tick has already stepped.
    ''' </summary>
    Private Sub DownSpinButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DownSpinButton.MouseUp
        RepeatTimer.Enabled = False

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If _repeatFired = False Then
                SpinDown()
            End If
        End If

        ' The release is reported to the button that got the press, so the coordinates may lie
        ' outside it. Inside, the button returns to hot; outside, to Normal.
        If e.X >= 0 And e.X <= DownSpinButton.Width And _
        e.Y >= 0 And e.Y <= DownSpinButton.Height Then
            _downButtonState = ButtonState.Checked
        Else
            _downButtonState = ButtonState.Normal
        End If

        DownSpinButton.Refresh()

    End Sub

    ''' <summary>
    ''' Same mapping as DropButton_Paint, using the spin-down elements.
    ''' </summary>
    Private Sub DownSpinButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles DownSpinButton.Paint
        If VisualStyleRenderer.IsSupported Then
            Dim renderer As VisualStyleRenderer
            Dim element As VisualStyleElement
            Select Case _downButtonState
                Case ButtonState.Normal
                    element = VisualStyleElement.Spin.Down.Normal
                Case ButtonState.Pushed
                    element = VisualStyleElement.Spin.Down.Pressed
                Case Else
                    element = VisualStyleElement.Spin.Down.Hot
            End Select
            renderer = New VisualStyleRenderer(element)
            renderer.DrawBackground(e.Graphics, Me.DownSpinButton.ClientRectangle)
        Else
            DrawScrollButton(e.Graphics, ScrollButton.Down, _downButtonState, DownSpinButton.ClientRectangle)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors DownSpinButton_MouseDown: the first timer tick, or a quick release, makes the step.
    ''' </summary>
    Private Sub UpSpinButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UpSpinButton.MouseDown

        If e.Button = Windows.Forms.MouseButtons.Left Then
            _hoverArea = HoverArea.UpSpin
            _upButtonState = ButtonState.Pushed

            UpSpinButton.Refresh()

            _repeatFired = False
            RepeatTimer.Enabled = True

        End If

    End Sub

    Private Sub UpSpinButton_MouseEnter(sender As Object, e As EventArgs) Handles UpSpinButton.MouseEnter

        _hoverArea = HoverArea.UpSpin

        _upButtonState = ButtonState.Checked

        UpSpinButton.BringToFront()
        UpSpinButton.Refresh()

    End Sub

    Private Sub UpSpinButton_MouseLeave(sender As Object, e As EventArgs) Handles UpSpinButton.MouseLeave

        _hoverArea = HoverArea.None

        _upButtonState = ButtonState.Normal
        UpSpinButton.Refresh()

    End Sub

    ''' <summary>
    ''' Mirrors DownSpinButton_MouseUp for the up direction.
    ''' </summary>
    Private Sub UpSpinButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UpSpinButton.MouseUp
        RepeatTimer.Enabled = False

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If _repeatFired = False Then
                SpinUp()
            End If
        End If

        If e.X >= 0 And e.X <= UpSpinButton.Width And _
        e.Y >= 0 And e.Y <= UpSpinButton.Height Then
            _upButtonState = ButtonState.Checked
        Else
            _upButtonState = ButtonState.Normal
        End If

        UpSpinButton.Refresh()

    End Sub

    ''' <summary>
    ''' Same mapping as DownSpinButton_Paint, using the spin-up elements.
    ''' </summary>
    Private Sub UpSpinButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles UpSpinButton.Paint
        If VisualStyleRenderer.IsSupported Then
            Dim renderer As VisualStyleRenderer
            Dim element As VisualStyleElement
            Select Case _upButtonState
                Case ButtonState.Normal
                    element = VisualStyleElement.Spin.Up.Normal
                Case ButtonState.Pushed
                    element = VisualStyleElement.Spin.Up.Pressed
                Case Else
                    element = VisualStyleElement.Spin.Up.Hot
            End Select
            renderer = New VisualStyleRenderer(element)
            renderer.DrawBackground(e.Graphics, Me.UpSpinButton.ClientRectangle)
        Else
            DrawScrollButton(e.Graphics, ScrollButton.Up, _upButtonState, UpSpinButton.ClientRectangle)
        End If
    End Sub

    ''' <summary>
    ''' Entering a date box shows the drop button in place of the spin pair. Normally the whole box
    ''' is selected so typing replaces it; after Clear seeded a key, the caret goes after that key
    ''' instead, and the flag is used up.
    ''' </summary>
    Private Sub FirstSegmentBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstSegmentBox.Enter

        _activeField = 1
        _isDateField = True
        DropButton.Visible = True
        UpSpinButton.Visible = False
        DownSpinButton.Visible = False

        If _initKeyPending = False Then
            FirstSegmentBox.SelectionStart = 0
            FirstSegmentBox.SelectionLength = FirstSegmentBox.MaxLength
        Else
            FirstSegmentBox.SelectionStart = 1
            FirstSegmentBox.SelectionLength = 0
            _initKeyPending = False
        End If

    End Sub

    ''' <summary>
    ''' Whole-box selection so a typed digit replaces the month or day.
    ''' </summary>
    Private Sub SecondSegmentBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondSegmentBox.Enter

        _activeField = 2
        _isDateField = True
        DropButton.Visible = True
        UpSpinButton.Visible = False
        DownSpinButton.Visible = False
        SecondSegmentBox.SelectionStart = 0
        SecondSegmentBox.SelectionLength = SecondSegmentBox.MaxLength

    End Sub

    ''' <summary>
    ''' Whole-box selection; for MDY and DMY this box holds the four-digit year.
    ''' </summary>
    Private Sub ThirdSegmentBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ThirdSegmentBox.Enter

        _activeField = 3
        _isDateField = True

        DropButton.Visible = True
        UpSpinButton.Visible = False
        DownSpinButton.Visible = False
        ThirdSegmentBox.SelectionStart = 0
        ThirdSegmentBox.SelectionLength = ThirdSegmentBox.MaxLength

    End Sub

    ''' <summary>
    ''' Entering a time box swaps the drop button for the spin pair. The hour box is the one Clear
    ''' seeds in the time style, so it honours _initKeyPending like the first date box.
    ''' </summary>
    Private Sub HourBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles HourBox.Enter

        _activeField = 4
        _isDateField = False
        DropButton.Visible = False
        UpSpinButton.Visible = True
        DownSpinButton.Visible = True
        If _initKeyPending = False Then
            HourBox.SelectionStart = 0
            HourBox.SelectionLength = HourBox.MaxLength
        Else
            HourBox.SelectionStart = 1
            HourBox.SelectionLength = 0
            _initKeyPending = False
        End If

    End Sub

    ''' <summary>
    ''' Selects both digits; the minute box always has MaxLength 2.
    ''' </summary>
    Private Sub MinuteBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinuteBox.Enter

        _activeField = 5
        _isDateField = False
        DropButton.Visible = False
        UpSpinButton.Visible = True
        DownSpinButton.Visible = True
        MinuteBox.SelectionStart = 0
        MinuteBox.SelectionLength = 2

    End Sub

    ''' <summary>
    ''' Selects the whole box, so a typed digit replaces the seconds.
    ''' </summary>
    Private Sub SecondsBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondsBox.Enter

        _activeField = 6
        _isDateField = False
        DropButton.Visible = False
        UpSpinButton.Visible = True
        DownSpinButton.Visible = True
        SecondsBox.SelectionStart = 0
        SecondsBox.SelectionLength = SecondsBox.MaxLength

    End Sub

    ''' <summary>
    ''' Arrow keys move between boxes whatever the caret position. Left from the first box wraps to
    ''' the last visible box: seconds in the date-and-time style, else the third date box.
    ''' </summary>
    Private Sub FirstSegmentBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FirstSegmentBox.KeyDown

        RaiseEvent KeyDown(sender, e)

        If e.KeyCode = Keys.Right Then
            SecondSegmentBox.Focus()
        ElseIf e.KeyCode = Keys.Left Then
            If SecondsBox.Visible = True Then
                SecondsBox.Focus()
            Else
                ThirdSegmentBox.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only digits, Backspace and the separator get through; Handled stops anything else reaching
    ''' the box. Typing the separator moves to the second box without inserting it, so typing the
    ''' date with separators works as one stream of keys.
    ''' </summary>
    Private Sub FirstSegmentBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles FirstSegmentBox.KeyPress

        RaiseEvent KeyPress(sender, e)

        ' Keys.Back is 8, the character code Backspace produces, so it can be compared with Asc
        ' directly.
        If (Asc(e.KeyChar) < Asc("0") Or Asc(e.KeyChar) > Asc("9")) And _
            Asc(e.KeyChar) <> Keys.Back And e.KeyChar <> _dateSeparator Then
            e.Handled = True
        ElseIf e.KeyChar = _dateSeparator Then
            SecondSegmentBox.Focus()
            e.Handled = True
        End If

    End Sub

    Private Sub FirstSegmentBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles FirstSegmentBox.KeyUp

        RaiseEvent KeyUp(sender, e)

    End Sub

    ''' <summary>
    ''' Right and Left step to the next and previous date box.
    ''' </summary>
    Private Sub SecondSegmentBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SecondSegmentBox.KeyDown

        RaiseEvent KeyDown(sender, e)

        If e.KeyCode = Keys.Right Then
            ThirdSegmentBox.Focus()
        ElseIf e.KeyCode = Keys.Left Then
            FirstSegmentBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Same filter as the first box. Backspace with the caret at the start moves to the end of the
    ''' first box, so deleting runs back across boxes.
    ''' </summary>
    Private Sub SecondSegmentBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SecondSegmentBox.KeyPress

        RaiseEvent KeyPress(sender, e)

        If (Asc(e.KeyChar) < Asc("0") Or Asc(e.KeyChar) > Asc("9")) And _
            Asc(e.KeyChar) <> Keys.Back And e.KeyChar <> _dateSeparator Then
            e.Handled = True
        ElseIf Asc(e.KeyChar) = Keys.Back Then
            If SecondSegmentBox.SelectionStart = 0 Then
                FirstSegmentBox.Focus()
                FirstSegmentBox.SelectionStart = Len(FirstSegmentBox.Text)
                FirstSegmentBox.SelectionLength = 0
            End If
        ElseIf e.KeyChar = _dateSeparator Then
            ThirdSegmentBox.Focus()
            e.Handled = True
        End If

    End Sub

    Private Sub SecondSegmentBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SecondSegmentBox.KeyUp

        RaiseEvent KeyUp(sender, e)

    End Sub

    ''' <summary>
    ''' Right goes on to the hour box when the time is shown, else wraps to the first date box.
    ''' </summary>
    Private Sub ThirdSegmentBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ThirdSegmentBox.KeyDown

        RaiseEvent KeyDown(sender, e)

        If e.KeyCode = Keys.Right Then
            If HourBox.Visible = True Then
                HourBox.Focus()
            Else
                FirstSegmentBox.Focus()
            End If
        ElseIf e.KeyCode = Keys.Left Then
            SecondSegmentBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Space is accepted here in place of the separator, since a space separates date and time in
    ''' _value; it moves to the hour box when visible and is never inserted.
    ''' </summary>
    Private Sub ThirdSegmentBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ThirdSegmentBox.KeyPress

        RaiseEvent KeyPress(sender, e)

        If (Asc(e.KeyChar) < Asc("0") Or Asc(e.KeyChar) > Asc("9")) And _
            Asc(e.KeyChar) <> Keys.Back And e.KeyChar <> " " Then
            e.Handled = True
        ElseIf Asc(e.KeyChar) = Keys.Back Then
            If ThirdSegmentBox.SelectionStart = 0 Then
                SecondSegmentBox.Focus()
                SecondSegmentBox.SelectionStart = Len(SecondSegmentBox.Text)
                SecondSegmentBox.SelectionLength = 0
            End If
        ElseIf e.KeyChar = " " Then
            If HourBox.Visible = True Then HourBox.Focus()
            e.Handled = True
        End If

    End Sub

    Private Sub ThirdSegmentBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ThirdSegmentBox.KeyUp

        RaiseEvent KeyUp(sender, e)

    End Sub

    ''' <summary>
    ''' Left goes back to the third date box when dates are shown, else wraps to the seconds box in
    ''' the time style.
    ''' </summary>
    Private Sub HourBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles HourBox.KeyDown

        RaiseEvent KeyDown(sender, e)

        If e.KeyCode = Keys.Right Then
            MinuteBox.Focus()
        ElseIf e.KeyCode = Keys.Left Then
            If ThirdSegmentBox.Visible = True Then
                ThirdSegmentBox.Focus()
            Else
                SecondsBox.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' ":" moves to the minute box without being inserted. Backspace at the start returns to the
    ''' end of the year box only when dates are shown.
    ''' </summary>
    Private Sub HourBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles HourBox.KeyPress

        RaiseEvent KeyPress(sender, e)

        If (Asc(e.KeyChar) < Asc("0") Or Asc(e.KeyChar) > Asc("9")) And _
            Asc(e.KeyChar) <> Keys.Back And e.KeyChar <> ":" Then
            e.Handled = True
        ElseIf Asc(e.KeyChar) = Keys.Back Then
            If HourBox.SelectionStart = 0 Then
                If ThirdSegmentBox.Visible = True Then
                    ThirdSegmentBox.Focus()
                    ThirdSegmentBox.SelectionStart = Len(ThirdSegmentBox.Text)
                    ThirdSegmentBox.SelectionLength = 0
                End If
            End If
        ElseIf e.KeyChar = ":" Then
            MinuteBox.Focus()
            e.Handled = True
        End If

    End Sub

    Private Sub HourBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles HourBox.KeyUp

        RaiseEvent KeyUp(sender, e)

    End Sub

    ''' <summary>
    ''' Right and Left step to the seconds and hour boxes.
    ''' </summary>
    Private Sub MinuteBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MinuteBox.KeyDown

        RaiseEvent KeyDown(sender, e)

        If e.KeyCode = Keys.Right Then
            SecondsBox.Focus()
        ElseIf e.KeyCode = Keys.Left Then
            HourBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' ":" moves on to the seconds box; Backspace at the start returns to the end of the hour box.
    ''' </summary>
    Private Sub MinuteBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MinuteBox.KeyPress

        RaiseEvent KeyPress(sender, e)

        If (Asc(e.KeyChar) < Asc("0") Or Asc(e.KeyChar) > Asc("9")) And _
            Asc(e.KeyChar) <> Keys.Back And e.KeyChar <> ":" Then
            e.Handled = True
        ElseIf Asc(e.KeyChar) = Keys.Back Then
            If MinuteBox.SelectionStart = 0 Then
                HourBox.Focus()
                HourBox.SelectionStart = Len(HourBox.Text)
                HourBox.SelectionLength = 0
            End If
        ElseIf e.KeyChar = ":" Then
            SecondsBox.Focus()
            e.Handled = True
        End If

    End Sub

    Private Sub MinuteBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MinuteBox.KeyUp

        RaiseEvent KeyUp(sender, e)

    End Sub

    ''' <summary>
    ''' Right wraps to the first date box when dates are shown, else to the hour box.
    ''' </summary>
    Private Sub SecondsBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SecondsBox.KeyDown

        RaiseEvent KeyDown(sender, e)

        If e.KeyCode = Keys.Right Then
            If FirstSegmentBox.Visible = True Then
                FirstSegmentBox.Focus()
            Else
                HourBox.Focus()
            End If
        ElseIf e.KeyCode = Keys.Left Then
            MinuteBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Digits and Backspace only: the seconds box is last, so there is no separator to jump on.
    ''' </summary>
    Private Sub SecondsBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles SecondsBox.KeyPress

        RaiseEvent KeyPress(sender, e)

        If (Asc(e.KeyChar) < Asc("0") Or Asc(e.KeyChar) > Asc("9")) And _
            Asc(e.KeyChar) <> Keys.Back Then
            e.Handled = True
        ElseIf Asc(e.KeyChar) = Keys.Back Then
            If SecondsBox.SelectionStart = 0 Then
                MinuteBox.Focus()
                MinuteBox.SelectionStart = Len(MinuteBox.Text)
                MinuteBox.SelectionLength = 0
            End If
        End If

    End Sub

    Private Sub SecondsBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SecondsBox.KeyUp

        RaiseEvent KeyUp(sender, e)

    End Sub

    ''' <summary>
    ''' Rebuilds _value from all six boxes on each edit. Every box goes through Val, so empty text
    ''' counts as 0, and is zero-padded, year first. YMD boxes "20", "" and "" give "0020-00-00",
    ''' which IsDate rejects, so Validate reports False until the date is complete.
    ''' </summary>
    Private Sub FirstSegmentBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstSegmentBox.TextChanged

        Dim firstPart As Integer
        Dim secondPart As Integer
        Dim thirdPart As Integer

        Dim hours As Integer
        Dim minutes As Integer
        Dim secs As Integer

        ' Skipped while SetValue, Clear or a spin step writes the boxes; those build _value
        ' themselves.
        If _raiseEvents Then
            firstPart = Val(FirstSegmentBox.Text)
            secondPart = Val(SecondSegmentBox.Text)
            thirdPart = Val(ThirdSegmentBox.Text)
            hours = Val(HourBox.Text)
            minutes = Val(MinuteBox.Text)
            secs = Val(SecondsBox.Text)

            Select Case _style
                Case DateStyle.flexDate
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00")
                    End Select

                Case DateStyle.flexTime
                    _value = Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")

                Case DateStyle.flexDateTime
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    End Select
            End Select

            ' Raised on every keystroke that changes the text, with the box as sender.
            RaiseEvent ValueChanged(sender, e)
        End If

        ' Focus moves on only when the caret reaches the box's maximum length: 4 for the year in
        ' YMD order, 2 otherwise.
        If FirstSegmentBox.SelectionStart = FirstSegmentBox.MaxLength Then
            SecondSegmentBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Same rebuild as FirstSegmentBox_TextChanged, run when the middle date box changes.
    ''' </summary>
    Private Sub SecondSegmentBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondSegmentBox.TextChanged

        Dim firstPart As Integer
        Dim secondPart As Integer
        Dim thirdPart As Integer
        Dim hours As Integer
        Dim minutes As Integer
        Dim secs As Integer

        If _raiseEvents Then
            firstPart = Val(FirstSegmentBox.Text)
            secondPart = Val(SecondSegmentBox.Text)
            thirdPart = Val(ThirdSegmentBox.Text)
            hours = Val(HourBox.Text)
            minutes = Val(MinuteBox.Text)
            secs = Val(SecondsBox.Text)

            Select Case _style
                Case DateStyle.flexDate
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00")
                    End Select

                Case DateStyle.flexTime
                    _value = Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")

                Case DateStyle.flexDateTime
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    End Select
            End Select

            RaiseEvent ValueChanged(sender, e)
        End If

        ' Two is this box's MaxLength in every order, so the caret reaching 2 means the box is
        ' full and focus moves on to the third box.
        If SecondSegmentBox.SelectionStart = 2 Then
            ThirdSegmentBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Same rebuild, run when the third date box changes.
    ''' </summary>
    Private Sub ThirdSegmentBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ThirdSegmentBox.TextChanged

        Dim firstPart As Integer
        Dim secondPart As Integer
        Dim thirdPart As Integer
        Dim hours As Integer
        Dim minutes As Integer
        Dim secs As Integer

        If _raiseEvents Then
            firstPart = Val(FirstSegmentBox.Text)
            secondPart = Val(SecondSegmentBox.Text)
            thirdPart = Val(ThirdSegmentBox.Text)
            hours = Val(HourBox.Text)
            minutes = Val(MinuteBox.Text)
            secs = Val(SecondsBox.Text)

            Select Case _style
                Case DateStyle.flexDate
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00")
                    End Select

                Case DateStyle.flexTime
                    _value = Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")

                Case DateStyle.flexDateTime
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    End Select
            End Select

            RaiseEvent ValueChanged(sender, e)

        End If

        ' Moves on only when the box is full and the time is shown; in the date style the caret
        ' stays in the last box.
        If ThirdSegmentBox.SelectionStart = ThirdSegmentBox.MaxLength And HourBox.Visible = True Then
            HourBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Same rebuild, run when the hour box changes.
    ''' </summary>
    Private Sub HourBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HourBox.TextChanged

        Dim firstPart As Integer
        Dim secondPart As Integer
        Dim thirdPart As Integer
        Dim hours As Integer
        Dim minutes As Integer
        Dim secs As Integer

        If _raiseEvents Then
            firstPart = Val(FirstSegmentBox.Text)
            secondPart = Val(SecondSegmentBox.Text)
            thirdPart = Val(ThirdSegmentBox.Text)
            hours = Val(HourBox.Text)
            minutes = Val(MinuteBox.Text)
            secs = Val(SecondsBox.Text)

            Select Case _style
                Case DateStyle.flexDate
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00")
                    End Select

                Case DateStyle.flexTime
                    _value = Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")

                Case DateStyle.flexDateTime
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    End Select
            End Select

            RaiseEvent ValueChanged(sender, e)

        End If

        ' A full two-digit hour moves focus to the minute box.
        If HourBox.SelectionStart = 2 Then
            MinuteBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Same rebuild, run when the minute box changes.
    ''' </summary>
    Private Sub MinuteBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinuteBox.TextChanged

        Dim firstPart As Integer
        Dim secondPart As Integer
        Dim thirdPart As Integer
        Dim hours As Integer
        Dim minutes As Integer
        Dim secs As Integer

        If _raiseEvents Then
            firstPart = Val(FirstSegmentBox.Text)
            secondPart = Val(SecondSegmentBox.Text)
            thirdPart = Val(ThirdSegmentBox.Text)
            hours = Val(HourBox.Text)
            minutes = Val(MinuteBox.Text)
            secs = Val(SecondsBox.Text)

            Select Case _style
                Case DateStyle.flexDate
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00")
                    End Select

                Case DateStyle.flexTime
                    _value = Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")

                Case DateStyle.flexDateTime
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    End Select
            End Select

            RaiseEvent ValueChanged(sender, e)

        End If

        ' A full two-digit minute moves focus to the seconds box.
        If MinuteBox.SelectionStart = 2 Then
            SecondsBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Same rebuild, run when the seconds box changes. Nothing follows the last box, so there is no
    ''' automatic focus move.
    ''' </summary>
    Private Sub SecondsBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondsBox.TextChanged

        Dim firstPart As Integer
        Dim secondPart As Integer
        Dim thirdPart As Integer
        Dim hours As Integer
        Dim minutes As Integer
        Dim secs As Integer

        If _raiseEvents Then
            firstPart = Val(FirstSegmentBox.Text)
            secondPart = Val(SecondSegmentBox.Text)
            thirdPart = Val(ThirdSegmentBox.Text)
            hours = Val(HourBox.Text)
            minutes = Val(MinuteBox.Text)
            secs = Val(SecondsBox.Text)

            Select Case _style
                Case DateStyle.flexDate
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00")
                    End Select

                Case DateStyle.flexTime
                    _value = Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")

                Case DateStyle.flexDateTime
                    Select Case _dateFormat
                        Case DateFormat.YMD
                            _value = Format$(firstPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(thirdPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.MDY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(firstPart, "00") & _dateSeparator & Format$(secondPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                        Case DateFormat.DMY
                            _value = Format$(thirdPart, "0000") & _dateSeparator & Format$(secondPart, "00") & _dateSeparator & Format$(firstPart, "00") & _
                                " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    End Select
            End Select

            RaiseEvent ValueChanged(sender, e)

        End If

    End Sub

    ''' <summary>
    ''' Clicking a separator focuses the box to its left.
    ''' </summary>
    Private Sub FirstSeparatorLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstSeparatorLabel.Click

        FirstSegmentBox.Focus()

    End Sub

    Private Sub SecondSeparatorLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondSeparatorLabel.Click

        SecondSegmentBox.Focus()

    End Sub

    Private Sub TimeSeparatorLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimeSeparatorLabel.Click

        HourBox.Focus()

    End Sub

    Private Sub SecondsSeparatorLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondsSeparatorLabel.Click

        MinuteBox.Focus()

    End Sub
    ''' <summary>
    ''' The label is cleared and drawn by hand in the control's own BackColor, ForeColor and Font,
    ''' so it shows the current _dateSeparator with no Text to keep in step.
    ''' </summary>
    Private Sub FirstSeparatorLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles FirstSeparatorLabel.Paint

        e.Graphics.Clear(BackColor)
        TextRenderer.DrawText(e.Graphics, _dateSeparator, Font, New Point(0, 0), ForeColor, TextFormatFlags.NoPadding)

    End Sub

    Private Sub SecondSeparatorLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SecondSeparatorLabel.Paint

        e.Graphics.Clear(BackColor)
        TextRenderer.DrawText(e.Graphics, _dateSeparator, Font, New Point(0, 0), ForeColor, TextFormatFlags.NoPadding)

    End Sub

    ''' <summary>
    ''' The time separators always draw ":".
    ''' </summary>
    Private Sub TimeSeparatorLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TimeSeparatorLabel.Paint

        e.Graphics.Clear(BackColor)
        TextRenderer.DrawText(e.Graphics, ":", Font, New Point(0, 0), ForeColor, TextFormatFlags.NoPadding)

    End Sub

    Private Sub SecondsSeparatorLabel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SecondsSeparatorLabel.Paint

        e.Graphics.Clear(BackColor)
        TextRenderer.DrawText(e.Graphics, ":", Font, New Point(0, 0), ForeColor, TextFormatFlags.NoPadding)

    End Sub
    ''' <summary>
    ''' With the popup holding the capture, this handler sees every press. A press outside the popup
    ''' closes it. A left press inside starts one of three things: a cell press when the pointer is
    ''' over no button, nothing yet for the today link, or a repeating step for a navigation arrow.
    ''' </summary>
    Private Sub CalendarPopup_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CalendarPopup.MouseDown

        Dim index As Integer

        _pressedDayIndex = -1

        ' Bounds are inclusive, so a press on the pixel just past the right or bottom edge still
        ' counts as inside.
        If e.X < 0 Or e.X > CalendarPopup.Width Or _
            e.Y < 0 Or e.Y > CalendarPopup.Height Then

            If CalendarPopup.Visible Then

                ReleaseCapture()
                CalendarPopup.Visible = False

                RestoreFieldFocus()

                RaiseEvent CloseUp(Me, System.EventArgs.Empty)
            End If

            ' If the dismissing press landed on the drop button, that press is passed on to the
            ' button: it looks pushed, the flag is set and capture moves to it. DropButton_MouseUp
            ' then sees the release and, reading the flag, leaves the popup closed instead of
            ' opening it again.
            If Me.DropButton.RectangleToScreen(Me.DropButton.ClientRectangle).Contains(Control.MousePosition) Then

                _dropButtonState = ButtonState.Pushed
                DropButton.Refresh()
                _dropClosedOnPress = True
                SetCapture(DropButton.Handle.ToInt32)

            End If

        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            ' Hit tests are inclusive and neighbouring cells share an edge (cell 0 ends at x 36
            ' where cell 1 starts), so on a shared edge the lower index wins because the loop
            ' stops at the first match.
            If _hoverArea = HoverArea.None Then
                _pressedDayIndex = -1

                For index = 0 To 41
                    If e.X >= _days(index).Bounds.Left And e.X <= _days(index).Bounds.Right And _
                        e.Y >= _days(index).Bounds.Top And e.Y <= _days(index).Bounds.Bottom Then
                        _pressedDayIndex = index
                        ' Redraws at once so the pressed cell shows its focus outline while the
                        ' button is held.
                        DrawCalendar()
                        Exit For
                    End If
                Next index
            ElseIf _hoverArea = HoverArea.Today Then
                ' the today link is handled on mouse up
            Else
                ' Over a navigation arrow: the first tick steps, or MouseUp steps once for a quick
                ' click.
                _repeatFired = False
                RepeatTimer.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' If the popup loses the capture while still shown, it takes it back, so a later press outside
    ''' still closes it.
    ''' </summary>
    Private Sub CalendarPopup_MouseLeave(sender As Object, e As EventArgs) Handles CalendarPopup.MouseLeave

        If CalendarPopup.Visible And GetCapture() <> CalendarPopup.Handle Then
            SetCapture(CalendarPopup.Handle.ToInt32)
        End If

    End Sub

    ''' <summary>
    ''' Tracks hover only while no button is held, so dragging after a press keeps the target of
    ''' that press. It redraws only when the hover target changes, not on every move. The up or down
    ''' state is set to Checked, which draws the arrow pressed-looking in the popup.
    ''' </summary>
    Private Sub CalendarPopup_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CalendarPopup.MouseMove

        If e.Button = Windows.Forms.MouseButtons.None Then
            If e.X >= _nextMonthRect.Left And e.X <= _nextMonthRect.Right And _
                e.Y >= _nextMonthRect.Top And e.Y <= _nextMonthRect.Bottom Then
                If _hoverArea <> HoverArea.NextMonth Then
                    _hoverArea = HoverArea.NextMonth
                    _upButtonState = ButtonState.Checked
                    _downButtonState = ButtonState.Normal
                    DrawCalendar()
                End If

            ElseIf e.X >= _previousMonthRect.Left And e.X <= _previousMonthRect.Right And _
                e.Y >= _previousMonthRect.Top And e.Y <= _previousMonthRect.Bottom Then
                If _hoverArea <> HoverArea.PreviousMonth Then
                    _hoverArea = HoverArea.PreviousMonth
                    _upButtonState = ButtonState.Normal
                    _downButtonState = ButtonState.Checked
                    DrawCalendar()
                End If

            ElseIf e.X >= _nextYearRect.Left And e.X <= _nextYearRect.Right And _
                e.Y >= _nextYearRect.Top And e.Y <= _nextYearRect.Bottom Then
                If _hoverArea <> HoverArea.NextYear Then
                    _hoverArea = HoverArea.NextYear
                    _upButtonState = ButtonState.Checked
                    _downButtonState = ButtonState.Normal
                    DrawCalendar()
                End If

            ElseIf e.X >= _previousYearRect.Left And e.X <= _previousYearRect.Right And _
                e.Y >= _previousYearRect.Top And e.Y <= _previousYearRect.Bottom Then
                If _hoverArea <> HoverArea.PreviousYear Then
                    _hoverArea = HoverArea.PreviousYear
                    _upButtonState = ButtonState.Normal
                    _downButtonState = ButtonState.Checked
                    DrawCalendar()
                End If
            ElseIf e.X >= _todayRect.Left And e.X <= _todayRect.Right And _
                e.Y >= _todayRect.Top And e.Y <= _todayRect.Bottom Then
                If _hoverArea <> HoverArea.Today Then
                    _hoverArea = HoverArea.Today
                    _upButtonState = ButtonState.Normal
                    _downButtonState = ButtonState.Checked
                    DrawCalendar()
                End If

            Else
                If _hoverArea <> HoverArea.None Then
                    _hoverArea = HoverArea.None
                    _upButtonState = ButtonState.Normal
                    _downButtonState = ButtonState.Normal
                    DrawCalendar()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' On a left release it first makes the single navigation step of a quick click. It then clears
    ''' the hover look if the pointer left every button. Last, it completes a cell pick or a today
    ''' pick when the release is on the same target as the press.
    ''' </summary>
    Private Sub CalendarPopup_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CalendarPopup.MouseUp

        RepeatTimer.Enabled = False

        If e.Button = Windows.Forms.MouseButtons.Left Then

            If _repeatFired = False Then

                Select Case _hoverArea

                    Case HoverArea.NextMonth
                        ShowNextMonth()
                    Case HoverArea.PreviousMonth
                        ShowPreviousMonth()
                    Case HoverArea.NextYear
                        ShowNextYear()
                    Case HoverArea.PreviousYear
                        ShowPreviousYear()
                End Select
            End If

            ' The empty branches leave the hover state alone while the pointer is still over a
            ' button or the today link.
            If e.X >= _nextMonthRect.Left And e.X <= _nextMonthRect.Right And _
                e.Y >= _nextMonthRect.Top And e.Y <= _nextMonthRect.Bottom Then
                ' still over a navigation button: keep its hover state
            ElseIf e.X >= _previousMonthRect.Left And e.X <= _previousMonthRect.Right And _
                e.Y >= _previousMonthRect.Top And e.Y <= _previousMonthRect.Bottom Then
            ElseIf e.X >= _nextYearRect.Left And e.X <= _nextYearRect.Right And _
                e.Y >= _nextYearRect.Top And e.Y <= _nextYearRect.Bottom Then
            ElseIf e.X >= _previousYearRect.Left And e.X <= _previousYearRect.Right And _
                e.Y >= _previousYearRect.Top And e.Y <= _previousYearRect.Bottom Then
            ElseIf e.X >= _todayRect.Left And e.X <= _todayRect.Right And _
                e.Y >= _todayRect.Top And e.Y <= _todayRect.Bottom Then
            Else
                If _hoverArea <> HoverArea.None Then
                    _hoverArea = HoverArea.None
                    _upButtonState = ButtonState.Normal
                    _downButtonState = ButtonState.Normal
                    DrawCalendar()
                End If
            End If

            ' A press on a cell counts only if released on that same cell; releasing elsewhere
            ' drops the press and redraws without the outline.
            If _pressedDayIndex <> -1 Then

                Dim index As Integer

                index = _pressedDayIndex
                If e.X >= _days(index).Bounds.Left And e.X <= _days(index).Bounds.Right And _
                    e.Y >= _days(index).Bounds.Top And e.Y <= _days(index).Bounds.Bottom Then

                    ' The order is: release capture, raise Click, hide the popup, refocus the last
                    ' box, write the value (SetValue raises ValueChanged if it changed), then
                    ' raise CloseUp.
                    ReleaseCapture()

                    RaiseEvent Click(Me, System.EventArgs.Empty)

                    CalendarPopup.Visible = False
                    RestoreFieldFocus()
                    Dim dayText As String
                    ' The backslash before each separator makes Format write it literally, giving
                    ' year, separator, month, separator, day, which SetValue parses.
                    dayText = Format$(_days(index).Date, "yyyy\" & _dateSeparator & "MM\" & _dateSeparator & "dd")

                    ' In the date-and-time style a pick keeps the time already in the boxes, or
                    ' uses midnight if any time box is blank; the other styles pass the date
                    ' alone.
                    Select Case _style
                        Case DateStyle.flexDateTime
                            If HourBox.Text.Trim() <> "" AndAlso MinuteBox.Text.Trim() <> "" AndAlso SecondsBox.Text.Trim() <> "" Then
                                dayText = dayText & " " & Format$(CInt(HourBox.Text), "00") & ":" & Format$(CInt(MinuteBox.Text), "00") & ":" & Format$(CInt(SecondsBox.Text), "00")
                            Else
                                dayText = dayText & " " & "00:00:00"
                            End If
                    End Select
                    SetValue(dayText)

                    RaiseEvent CloseUp(Me, System.EventArgs.Empty)
                    Exit Sub

                Else

                    _pressedDayIndex = -1
                    DrawCalendar()

                End If

            End If

            ' The today link acts only if the release is still over it, and then follows the same
            ' steps as a cell pick with the current date.
            If _hoverArea = HoverArea.Today Then
                If e.X >= _todayRect.Left And e.X <= _todayRect.Right And _
                    e.Y >= _todayRect.Top And e.Y <= _todayRect.Bottom Then

                    ReleaseCapture()

                    RaiseEvent Click(Me, System.EventArgs.Empty)

                    CalendarPopup.Visible = False
                    RestoreFieldFocus()

                    Dim todayText As String

                    todayText = Format$(Today, "yyyy\" & _dateSeparator & "MM\" & _dateSeparator & "dd")

                    Select Case _style
                        Case DateStyle.flexDateTime
                            If HourBox.Text.Trim() <> "" AndAlso MinuteBox.Text.Trim() <> "" AndAlso SecondsBox.Text.Trim() <> "" Then
                                todayText = todayText & " " & Format$(CInt(HourBox.Text), "00") & ":" & Format$(CInt(MinuteBox.Text), "00") & ":" & Format$(CInt(SecondsBox.Text), "00")
                            Else
                                todayText = todayText & " " & "00:00:00"
                            End If
                    End Select

                    SetValue(todayText)

                    RaiseEvent CloseUp(Me, System.EventArgs.Empty)

                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only copies the buffer; all drawing happens in DrawCalendar, so repaints never rebuild the
    ''' calendar.
    ''' </summary>
    Private Sub CalendarPopup_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles CalendarPopup.Paint

        _buffer.Render(e.Graphics)

    End Sub

    ''' <summary>
    ''' Draws the whole calendar into the buffer: header band, the four arrows, month and year,
    ''' weekday names, the 42 cells and the today link. It then copies the buffer to the popup. Text
    ''' positions are fixed for the 256 by 188 popup and line up with the rectangles from
    ''' CalendarPopup_Resize.
    ''' </summary>
    Private Sub DrawCalendar()

        Dim monthText As String
        Dim todayText As String
        Dim headerFormat As New StringFormat
        Dim titleFont As New Font("Arial", 10, FontStyle.Bold)
        Dim titleFormat As New StringFormat(StringFormatFlags.NoWrap)
        Dim dayNameFont As New Font("Tahoma", 9)
        Dim todayFont As New Font("Arial", 9, FontStyle.Bold)
        Dim popupGraphics As Graphics

        _buffer.Graphics.FillRectangle(SystemBrushes.ButtonFace, _headerRect)
        _buffer.Graphics.DrawRectangle(Pens.LightBlue, _headerRect)

        _buffer.Graphics.FillRectangle(Brushes.White, _bodyRect)
        _buffer.Graphics.DrawRectangle(Pens.LightBlue, _bodyRect)

        DrawNavigationButtons(_buffer.Graphics)
        ' A day in the shown month of the year 2000, formatted "MMMM", gives the full month name
        ' in the current culture; it serves as the fallback passed to each lookup below.
        monthText = Format$(CDate("2000-" & _calendarMonth.ToString & "-20"), "MMMM")

        Select Case _calendarMonth
            ' Each month is looked up by a three-letter key in the CalendarCtrl section of the
            ' file at _languageFilePath, with the culture name passed as the third argument.
            Case 1 : monthText = GetProfileString("CalendarCtrl", "Jan", monthText, _languageFilePath)
            Case 2 : monthText = GetProfileString("CalendarCtrl", "Feb", monthText, _languageFilePath)
            Case 3 : monthText = GetProfileString("CalendarCtrl", "Mar", monthText, _languageFilePath)
            Case 4 : monthText = GetProfileString("CalendarCtrl", "Apr", monthText, _languageFilePath)
            Case 5 : monthText = GetProfileString("CalendarCtrl", "May", monthText, _languageFilePath)
            Case 6 : monthText = GetProfileString("CalendarCtrl", "Jun", monthText, _languageFilePath)
            Case 7 : monthText = GetProfileString("CalendarCtrl", "Jul", monthText, _languageFilePath)
            Case 8 : monthText = GetProfileString("CalendarCtrl", "Aug", monthText, _languageFilePath)
            Case 9 : monthText = GetProfileString("CalendarCtrl", "Sep", monthText, _languageFilePath)
            Case 10 : monthText = GetProfileString("CalendarCtrl", "Oct", monthText, _languageFilePath)
            Case 11 : monthText = GetProfileString("CalendarCtrl", "Nov", monthText, _languageFilePath)
            Case 12 : monthText = GetProfileString("CalendarCtrl", "Dec", monthText, _languageFilePath)
        End Select

        ' The month box spans x 55 to 150, where the month arrows begin; the year box spans 165 to
        ' 200, just left of the year arrows at 201.
        _buffer.Graphics.DrawString(monthText, titleFont, Brushes.Black, New RectangleF(55, 11, 95, 20), titleFormat)
        _buffer.Graphics.DrawString(CStr(_calendarYear), titleFont, Brushes.Black, New RectangleF(165, 11, 35, 20), titleFormat)

        headerFormat.FormatFlags = StringFormatFlags.NoWrap
        headerFormat.Alignment = StringAlignment.Center
        ' Seven 36 px columns from x 0, Sunday first, the same columns and week start that
        ' DrawDays uses for the cells.
        _buffer.Graphics.DrawString(GetProfileString("CalendarCtrl", "Sun", "Sun", _languageFilePath), dayNameFont, Brushes.Blue, New RectangleF(0, 39, 36, 16), headerFormat)
        _buffer.Graphics.DrawString(GetProfileString("CalendarCtrl", "Mon", "Mon", _languageFilePath), dayNameFont, Brushes.Blue, New RectangleF(36, 39, 36, 16), headerFormat)
        _buffer.Graphics.DrawString(GetProfileString("CalendarCtrl", "Tue", "Tue", _languageFilePath), dayNameFont, Brushes.Blue, New RectangleF(72, 39, 36, 16), headerFormat)
        _buffer.Graphics.DrawString(GetProfileString("CalendarCtrl", "Wed", "Wed", _languageFilePath), dayNameFont, Brushes.Blue, New RectangleF(108, 39, 36, 16), headerFormat)
        _buffer.Graphics.DrawString(GetProfileString("CalendarCtrl", "Thu", "Thu", _languageFilePath), dayNameFont, Brushes.Blue, New RectangleF(144, 39, 36, 16), headerFormat)
        _buffer.Graphics.DrawString(GetProfileString("CalendarCtrl", "Fri", "Fri", _languageFilePath), dayNameFont, Brushes.Blue, New RectangleF(180, 39, 36, 16), headerFormat)
        _buffer.Graphics.DrawString(GetProfileString("CalendarCtrl", "Sat", "Sat", _languageFilePath), dayNameFont, Brushes.Blue, New RectangleF(216, 39, 36, 16), headerFormat)
        headerFormat.Dispose()
        dayNameFont.Dispose()
        titleFont.Dispose()
        titleFormat.Dispose()

        ' Divider under the weekday names; the cells start three pixels below, at y 60.
        _buffer.Graphics.DrawLine(Pens.LightBlue, 0, 57, 256, 57)

        DrawDays(_buffer.Graphics)

        ' The today text follows the on-screen order of the date boxes, unlike the cell values,
        ' which are always written year first.
        Select Case _dateFormat
            Case DateFormat.YMD
                todayText = GetProfileString("CalendarCtrl", "Today", "Today", _languageFilePath) & ": " & Format$(Today, "yyyy\" & _dateSeparator & "MM\" & _dateSeparator & "dd")
            Case DateFormat.MDY
                todayText = GetProfileString("CalendarCtrl", "Today", "Today", _languageFilePath) & ": " & Format$(Today, "MM\" & _dateSeparator & "dd\" & _dateSeparator & "yyyy")
            Case Else
                todayText = GetProfileString("CalendarCtrl", "Today", "Today", _languageFilePath) & ": " & Format$(Today, "dd\" & _dateSeparator & "MM\" & _dateSeparator & "yyyy")
        End Select

        ' The image from HighlightBox marks the link and, in DrawDays, today's cell; the link text
        ' starts 23 px to its right.
        _buffer.Graphics.DrawImage(HighlightBox.Image, _todayRect.X, _todayRect.Y)

        _buffer.Graphics.DrawString(todayText, todayFont, Brushes.Black, _todayRect.X + 23, _todayRect.Y)
        todayFont.Dispose()

        ' Copies to the popup at once, so hover and navigation changes show without waiting for a
        ' Paint.
        popupGraphics = CalendarPopup.CreateGraphics
        _buffer.Render(popupGraphics)
        popupGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' Lays out what DrawCalendar and the mouse handlers test, around the fixed text positions
    ''' of DrawCalendar: the header band with the month (x 55) and year (x 165) and an up/down
    ''' pair right of each, the body below it, six rows of seven 36 px day cells under the weekday
    ''' line at y 57, and the today link under them.
    ''' </summary>
    Private Sub CalendarPopup_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles CalendarPopup.Resize
        Dim index As Integer
        _headerRect = New Rectangle(0, 0, CalendarPopup.Width - 1, 35)
        _bodyRect = New Rectangle(0, 35, CalendarPopup.Width - 1, CalendarPopup.Height - 36)
        _nextMonthRect = New Rectangle(150, 10, 14, 9)
        _previousMonthRect = New Rectangle(150, 20, 14, 9)
        _nextYearRect = New Rectangle(201, 10, 14, 9)
        _previousYearRect = New Rectangle(201, 20, 14, 9)
        For index = 0 To 41
            ' Cell n sits in column n Mod 7 and row n \ 7: cell 9 is at (72, 77), 36 by 17. Six
            ' rows end at y 162, above the today link at 167.
            _days(index).Bounds = New Rectangle((index Mod 7) * 36, 60 + (index \ 7) * 17, 36, 17)
        Next index
        _todayRect = New Rectangle(10, 167, 150, 15)
    End Sub

    ''' <summary>
    ''' Only the arrow under the pointer uses the shared up or down state; the other three always
    ''' draw Normal. Up arrows step forward and down arrows step back.
    ''' </summary>
    Private Sub DrawNavigationButtons(ByRef g As Graphics)

        If _hoverArea = HoverArea.NextMonth Then
            DrawScrollButton(g, ScrollButton.Up, _upButtonState, _nextMonthRect)
        Else
            DrawScrollButton(g, ScrollButton.Up, ButtonState.Normal, _nextMonthRect)
        End If

        If _hoverArea = HoverArea.PreviousMonth Then
            DrawScrollButton(g, ScrollButton.Down, _downButtonState, _previousMonthRect)
        Else
            DrawScrollButton(g, ScrollButton.Down, ButtonState.Normal, _previousMonthRect)
        End If

        If _hoverArea = HoverArea.NextYear Then
            DrawScrollButton(g, ScrollButton.Up, _upButtonState, _nextYearRect)
        Else
            DrawScrollButton(g, ScrollButton.Up, ButtonState.Normal, _nextYearRect)
        End If

        If _hoverArea = HoverArea.PreviousYear Then
            DrawScrollButton(g, ScrollButton.Down, _downButtonState, _previousYearRect)
        Else
            DrawScrollButton(g, ScrollButton.Down, ButtonState.Normal, _previousYearRect)
        End If

    End Sub

    ''' <summary>
    ''' Fills and draws the 42 cells for the shown month. The first row always starts on a Sunday
    ''' before the 1st, and a month that starts on a Sunday still gets a full first row of the
    ''' previous month. It colours cells outside the month, marks today and the selected day, and
    ''' outlines the pressed cell.
    ''' </summary>
    Private Sub DrawDays(ByRef g As Graphics)

        Dim weekdayNumber As Integer
        Dim leadingDays As Integer
        Dim firstDay As Date
        Dim index As Integer
        Dim isBold As Boolean
        Dim isToday As Boolean
        Dim isSelected As Boolean
        Dim textColor As Color
        Dim dayFont As New Font("Arial", 9)
        Dim boldDayFont As New Font("Arial", 9, FontStyle.Bold)

        firstDay = CDate(_calendarYear & "/" & Format$(Me._calendarMonth, "00") & "/01")
        weekdayNumber = Weekday(firstDay, FirstDayOfWeek.Sunday)

        ' Weekday returns 1 for Sunday through 7 for Saturday. A month starting on a Wednesday
        ' gives 4, so 3 leading days: cells 0–2 hold the previous month and cell 3 holds the 1st.
        ' Sunday gives 7 instead of 0.
        Select Case weekdayNumber
            Case 1 : leadingDays = 7
            Case 2 : leadingDays = 1
            Case 3 : leadingDays = 2
            Case 4 : leadingDays = 3
            Case 5 : leadingDays = 4
            Case 6 : leadingDays = 5
            Case 7 : leadingDays = 6
        End Select

        firstDay = DateAdd(DateInterval.Day, -leadingDays, firstDay)

        For index = 0 To 41

            _days(index).Date = DateAdd(DateInterval.Day, index, firstDay)

            textColor = Color.Black
            isBold = False
            isToday = False
            isSelected = False

            ' Cells from the previous or next month are told apart by month number alone, and get
            ' a different text colour.
            If Val(Format$(_days(index).Date, "MM")) < _calendarMonth Or _
                Val(Format$(_days(index).Date, "MM")) > _calendarMonth Then
                textColor = ColorTranslator.FromOle(&HC0C0C0)
            ElseIf _days(index).Date = Today Then
                isToday = True
            ElseIf IsDate(_value) Then
                If _days(index).Date = CDate(_value).Date Then
                    textColor = Color.White
                    isBold = True
                    isSelected = True
                End If
            End If

            If isToday Then
                g.DrawImage(HighlightBox.Image, _days(index).Bounds)
            ElseIf isSelected Then
                g.FillRectangle(Brushes.Blue, _days(index).Bounds)
                g.DrawRectangle(Pens.Red, _days(index).Bounds)
            End If

            If isBold Then
                TextRenderer.DrawText(g, Format$(_days(index).Date, "dd"), boldDayFont, _days(index).Bounds, textColor, _
                TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            Else
                TextRenderer.DrawText(g, Format$(_days(index).Date, "dd"), dayFont, _days(index).Bounds, textColor, _
                TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            End If

            ' The outline follows a press that has not yet been released.
            If index = _pressedDayIndex Then
                ControlPaint.DrawFocusRectangle(g, _days(index).Bounds)
            End If

        Next index

        dayFont.Dispose()
        boldDayFont.Dispose()

    End Sub

    ''' <summary>
    ''' Each tick repeats one step for the button held down: month, year or spin. Setting
    ''' _repeatFired first stops the matching MouseUp from adding one more step. Hover areas that
    ''' have no step, such as today or the drop button, do nothing.
    ''' </summary>
    Private Sub RepeatTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RepeatTimer.Tick

        _repeatFired = True

        Select Case _hoverArea

            Case HoverArea.NextMonth
                ShowNextMonth()

            Case HoverArea.PreviousMonth
                ShowPreviousMonth()

            Case HoverArea.NextYear
                ShowNextYear()

            Case HoverArea.PreviousYear
                ShowPreviousYear()

            Case HoverArea.UpSpin
                SpinUp()

            Case HoverArea.DownSpin
                SpinDown()

        End Select

    End Sub

    ''' <summary>
    ''' No limit on the year.
    ''' </summary>
    Private Sub ShowNextYear()

        _calendarYear += 1
        DrawCalendar()

    End Sub

    Private Sub ShowPreviousYear()

        _calendarYear -= 1
        DrawCalendar()

    End Sub

    ''' <summary>
    ''' Wraps December to January; _calendarYear is left as it is.
    ''' </summary>
    Private Sub ShowNextMonth()

        _calendarMonth += 1
        If _calendarMonth = 13 Then _calendarMonth = 1
        DrawCalendar()

    End Sub

    ''' <summary>
    ''' Wraps January to December; _calendarYear is left as it is.
    ''' </summary>
    Private Sub ShowPreviousMonth()

        _calendarMonth -= 1
        If _calendarMonth = 0 Then _calendarMonth = 12
        DrawCalendar()

    End Sub

    ''' <summary>
    ''' Steps the time box in _activeField up by one and wraps: hour 23 to 0, minute or second 59 to
    ''' 0, with no carry into the next field. Whatever box is active, _value is rebuilt once from
    ''' all boxes and ClickUpDown then ValueChanged are raised; with a date box active nothing
    ''' changes but the events still fire.
    ''' </summary>
    Private Sub SpinUp()

        Dim firstPart As Integer
        Dim secondPart As Integer
        Dim thirdPart As Integer
        Dim newValue As Integer
        Dim newMinute As Integer
        Dim hours As Integer
        Dim minutes As Integer
        Dim secs As Integer

        ' Writing three time boxes would otherwise trigger three TextChanged rebuilds.
        _raiseEvents = False

        firstPart = Val(FirstSegmentBox.Text)
        secondPart = Val(SecondSegmentBox.Text)
        thirdPart = Val(ThirdSegmentBox.Text)
        hours = Val(HourBox.Text)
        minutes = Val(MinuteBox.Text)
        secs = Val(SecondsBox.Text)

        If _activeField = 4 Then
            newValue = hours + 1
            If newValue >= 24 Then newValue = 0
            ' The other two time boxes are rewritten too, so they come out zero-padded: minutes
            ' "7" becomes "07".
            HourBox.Text = Format$(newValue, "00")
            MinuteBox.Text = Format$(minutes, "00")
            SecondsBox.Text = Format$(secs, "00")
            HourBox.SelectionStart = 0
            HourBox.SelectionLength = 2
            ' Reselects the stepped box and puts focus back on it, since the click went to the
            ' spin button.
            HourBox.Focus()
        ElseIf _activeField = 5 Then
            newMinute = minutes + 1
            If newMinute >= 60 Then newMinute = 0
            HourBox.Text = Format$(hours, "00")
            MinuteBox.Text = Format$(newMinute, "00")
            SecondsBox.Text = Format$(secs, "00")
            MinuteBox.SelectionStart = 0
            MinuteBox.SelectionLength = 2
            MinuteBox.Focus()
        ElseIf _activeField = 6 Then
            newValue = secs + 1
            If newValue >= 60 Then newValue = 0
            HourBox.Text = Format$(hours, "00")
            MinuteBox.Text = Format$(minutes, "00")
            SecondsBox.Text = Format$(newValue, "00")
            SecondsBox.SelectionStart = 0
            SecondsBox.SelectionLength = 2
            SecondsBox.Focus()
        End If

        ' Read back from the boxes after the step, so _value matches exactly what they show.
        firstPart = Val(FirstSegmentBox.Text)
        secondPart = Val(SecondSegmentBox.Text)
        thirdPart = Val(ThirdSegmentBox.Text)
        hours = Val(HourBox.Text)
        minutes = Val(MinuteBox.Text)
        secs = Val(SecondsBox.Text)

        Select Case _style
            Case DateStyle.flexDate
                Select Case _dateFormat
                    Case DateFormat.YMD
                        Me._value = Format$(firstPart, "0000") & Me._dateSeparator & Format$(secondPart, "00") & Me._dateSeparator & Format$(thirdPart, "00")
                    Case DateFormat.MDY
                        Me._value = Format$(thirdPart, "0000") & Me._dateSeparator & Format$(firstPart, "00") & Me._dateSeparator & Format$(secondPart, "00")
                    Case DateFormat.DMY
                        Me._value = Format$(thirdPart, "0000") & Me._dateSeparator & Format$(secondPart, "00") & Me._dateSeparator & Format$(firstPart, "00")
                End Select

            Case DateStyle.flexTime
                Me._value = Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")

            Case DateStyle.flexDateTime
                Select Case _dateFormat
                    Case DateFormat.YMD
                        Me._value = Format$(firstPart, "0000") & Me._dateSeparator & Format$(secondPart, "00") & Me._dateSeparator & Format$(thirdPart, "00") &
                            " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    Case DateFormat.MDY
                        Me._value = Format$(thirdPart, "0000") & Me._dateSeparator & Format$(firstPart, "00") & Me._dateSeparator & Format$(secondPart, "00") &
                            " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    Case DateFormat.DMY
                        Me._value = Format$(thirdPart, "0000") & Me._dateSeparator & Format$(secondPart, "00") & Me._dateSeparator & Format$(firstPart, "00") &
                          " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                End Select
        End Select

        RaiseEvent ClickUpDown(Me, New System.EventArgs)
        RaiseEvent ValueChanged(Me, New System.EventArgs)

        _raiseEvents = True

    End Sub

    ''' <summary>
    ''' Mirror of SpinUp: steps the active time box down by one, wrapping hour 0 to 23 and minute or
    ''' second 0 to 59, with no borrow from the next field.
    ''' </summary>
    Private Sub SpinDown()

        Dim firstPart As Integer
        Dim secondPart As Integer
        Dim thirdPart As Integer
        Dim newValue As Integer
        Dim newMinute As Integer
        Dim hours As Integer
        Dim minutes As Integer
        Dim secs As Integer

        _raiseEvents = False

        firstPart = Val(FirstSegmentBox.Text)
        secondPart = Val(SecondSegmentBox.Text)
        thirdPart = Val(ThirdSegmentBox.Text)
        hours = Val(HourBox.Text)
        minutes = Val(MinuteBox.Text)
        secs = Val(SecondsBox.Text)

        If _activeField = 4 Then
            newValue = hours - 1
            If newValue < 0 Then newValue = 23
            HourBox.Text = Format$(newValue, "00")
            MinuteBox.Text = Format$(minutes, "00")
            SecondsBox.Text = Format$(secs, "00")
            HourBox.SelectionStart = 0
            HourBox.SelectionLength = 2
            HourBox.Focus()
        ElseIf _activeField = 5 Then
            newMinute = minutes - 1
            If newMinute < 0 Then newMinute = 59
            HourBox.Text = Format$(hours, "00")
            MinuteBox.Text = Format$(newMinute, "00")
            SecondsBox.Text = Format$(secs, "00")
            MinuteBox.SelectionStart = 0
            MinuteBox.SelectionLength = 2
            MinuteBox.Focus()
        ElseIf _activeField = 6 Then
            newValue = secs - 1
            If newValue < 0 Then newValue = 59
            HourBox.Text = Format$(hours, "00")
            MinuteBox.Text = Format$(minutes, "00")
            SecondsBox.Text = Format$(newValue, "00")
            SecondsBox.SelectionStart = 0
            SecondsBox.SelectionLength = 2
            SecondsBox.Focus()
        End If

        firstPart = Val(FirstSegmentBox.Text)
        secondPart = Val(SecondSegmentBox.Text)
        thirdPart = Val(ThirdSegmentBox.Text)
        hours = Val(HourBox.Text)
        minutes = Val(MinuteBox.Text)
        secs = Val(SecondsBox.Text)

        Select Case _style
            Case DateStyle.flexDate
                Select Case _dateFormat
                    Case DateFormat.YMD
                        Me._value = Format$(firstPart, "0000") & Me._dateSeparator & Format$(secondPart, "00") & Me._dateSeparator & Format$(thirdPart, "00")
                    Case DateFormat.MDY
                        Me._value = Format$(thirdPart, "0000") & Me._dateSeparator & Format$(firstPart, "00") & Me._dateSeparator & Format$(secondPart, "00")
                    Case DateFormat.DMY
                        Me._value = Format$(thirdPart, "0000") & Me._dateSeparator & Format$(secondPart, "00") & Me._dateSeparator & Format$(firstPart, "00")
                End Select

            Case DateStyle.flexTime
                Me._value = Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")

            Case DateStyle.flexDateTime
                Select Case _dateFormat
                    Case DateFormat.YMD
                        Me._value = Format$(firstPart, "0000") & Me._dateSeparator & Format$(secondPart, "00") & Me._dateSeparator & Format$(thirdPart, "00") & _
                        " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    Case DateFormat.MDY
                        Me._value = Format$(thirdPart, "0000") & Me._dateSeparator & Format$(firstPart, "00") & Me._dateSeparator & Format$(secondPart, "00") & _
                        " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                    Case DateFormat.DMY
                        Me._value = Format$(thirdPart, "0000") & Me._dateSeparator & Format$(secondPart, "00") & Me._dateSeparator & Format$(firstPart, "00") & _
                        " " & Format$(hours, "00") & ":" & Format$(minutes, "00") & ":" & Format$(secs, "00")
                End Select
        End Select

        RaiseEvent ClickUpDown(Me, New System.EventArgs)
        RaiseEvent ValueChanged(Me, New System.EventArgs)

        _raiseEvents = True

    End Sub

    ''' <summary>
    ''' Returns focus to the box last entered, skipping it if the current style hides it. It is
    ''' called whenever the popup closes, because opening moved focus to the drop button.
    ''' </summary>
    Private Sub RestoreFieldFocus()

        Select Case Me._activeField
            Case 1
                If FirstSegmentBox.Visible Then FirstSegmentBox.Focus()
            Case 2
                If SecondSegmentBox.Visible Then SecondSegmentBox.Focus()
            Case 3
                If ThirdSegmentBox.Visible Then ThirdSegmentBox.Focus()
            Case 4
                If HourBox.Visible Then HourBox.Focus()
            Case 5
                If MinuteBox.Visible Then MinuteBox.Focus()
            Case 6
                If SecondsBox.Visible Then SecondsBox.Focus()
        End Select

    End Sub

    ''' <summary>
    ''' Get returns _value as stored. Set routes blank text to Clear and other text to SetValue, so
    ''' input that is not a date is ignored; it raises ValueChanged on every set, after any raised
    ''' by Clear or SetValue.
    ''' </summary>
    Public Property Value() As String
        Get
            Value = _value
        End Get
        Set(ByVal value As String)

            ' A trimmed length of 8 with a ":" is taken as a bare time such as hh:mm:ss. The date style
            ' replaces it with today's date and drops the time. The date-and-time style puts
            ' today's date in front of it. The date is written with "-", and SetValue reformats it
            ' with _dateSeparator.
            If Len(Trim(value)) = 8 And InStr(value, ":") > 0 And _style = DateStyle.flexDate Then
                value = Format$(Today, "yyyy\-MM\-dd")
            ElseIf Len(Trim(value)) = 8 And InStr(value, ":") > 0 And _style = DateStyle.flexDateTime Then
                value = Format$(Today, "yyyy\-MM\-dd") & " " & value
            End If

            ' Whitespace alone counts as blank and clears the control.
            If Trim(value) = "" Then
                Clear()
            Else
                SetValue(value)
            End If

            RaiseEvent ValueChanged(Me, New System.EventArgs)

        End Set
    End Property

    ''' <summary>
    ''' Switching style keeps what it can of the value. From time to date it becomes today's date;
    ''' from time to date-and-time today's date goes in front of the time. Any other switch hands
    ''' _value to SetValue, which keeps only what the new style shows: a date switched to time
    ''' becomes "00:00:00".
    ''' </summary>
    Public Property Style() As DateStyle
        Get
            Style = _style
        End Get
        Set(ByVal value As DateStyle)

            Dim newValue As String

            ' Setting the same style again does nothing, so no relayout or event.
            If _style = value Then Exit Property

            ' An empty _value stays empty: the branches below pass it through and SetValue ignores
            ' it.
            If _style = DateStyle.flexTime And value = DateStyle.flexDate And (Trim(_value) <> "") Then
                newValue = Format$(Today, "yyyy\-MM\-dd")
            ElseIf _style = DateStyle.flexTime And value = DateStyle.flexDateTime And (Trim(_value) <> "") Then
                newValue = Format$(Today, "yyyy\-MM\-dd") & " " & Me._value
            Else
                newValue = Me._value
            End If

            Me._style = value

            ' The focus target and button set are switched here as well, because no box Enter
            ' fires on a style change.
            If _style = DateStyle.flexTime Then
                _isDateField = False
                Me._activeField = 4
                Me.DropButton.Visible = False
                Me.UpSpinButton.Visible = True
                Me.DownSpinButton.Visible = True
                _upButtonState = ButtonState.Normal
                _downButtonState = ButtonState.Normal
                UpSpinButton.Refresh()
                DownSpinButton.Refresh()
            Else
                _isDateField = True
                Me._activeField = 1
                Me.DropButton.Visible = True
                Me.UpSpinButton.Visible = False
                Me.DownSpinButton.Visible = False
                _dropButtonState = ButtonState.Normal
                DropButton.Refresh()
            End If

            ' The value is written before the layout; LayoutFields then sizes and shows the boxes
            ' that now hold it.
            Call SetValue(newValue)
            Call LayoutFields()

        End Set
    End Property

    ''' <summary>
    ''' Only the on-screen order changes. _value is year first in every format, so it parses as
    ''' before and SetValue spreads it into the boxes in the new order.
    ''' </summary>
    Public Property DateFormat() As DateFormat
        Get
            DateFormat = _dateFormat
        End Get
        Set(ByVal value As DateFormat)

            If _dateFormat = value Then Exit Property
            _dateFormat = value

            ' The layout runs first so the boxes have their new MaxLength and widths before
            ' SetValue fills them. A _value that does not parse leaves the boxes as they were.
            Call LayoutFields()
            Call SetValue(_value)

        End Set
    End Property

    ''' <summary>
    ''' Both non-time styles require _value to parse as a date. The time style then checks its first
    ''' 8 characters, and the date-and-time style the 8 starting at character 12, right after the
    ''' 10-character date and the space.
    ''' </summary>
    Public ReadOnly Property Validate() As Boolean
        Get
            Dim timePart As String
            Dim isValid As Boolean = True

            If Me._style <> DateStyle.flexTime Then
                If Not IsDate(_value) Then
                    isValid = False
                End If
            End If

            If _style = DateStyle.flexTime Then
                timePart = Mid$(Me._value, 1, 8)
                If Not IsDate(timePart) Then
                    isValid = False
                End If
            ElseIf _style = DateStyle.flexDateTime Then
                ' With a one-character separator the date takes 10 characters, so the time starts
                ' at character 12.
                timePart = Mid$(Me._value, 12, 8)
                If Not IsDate(timePart) Then
                    isValid = False
                End If
            End If

            Validate = isValid

        End Get

    End Property

    ''' <summary>
    ''' Overriding with an empty body skips MyBase.OnEnter, so the control raises no Enter event of
    ''' its own when focus comes into it.
    ''' </summary>
    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Focus given to the control itself is passed to the first editable box: the hour box in the
    ''' time style, else the first date box.
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As System.EventArgs)

        MyBase.OnGotFocus(e)
        If Me._style = DateStyle.flexTime Then
            HourBox.Focus()
        Else
            FirstSegmentBox.Focus()
        End If

    End Sub

    ''' <summary>
    ''' A new size changes the vertical centring and the button heights, so everything is laid out
    ''' again.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Call LayoutFields()
    End Sub

    ''' <summary>
    ''' Box widths come from the width of a digit in the font, so a font change needs a relayout.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As System.EventArgs)
        MyBase.OnFontChanged(e)
        Call LayoutFields()
    End Sub

    ''' <summary>
    ''' Passes the colour to every box and separator label. The label Paint handlers clear with the
    ''' control's own BackColor anyway.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            BackColor = MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
            FirstSegmentBox.BackColor = value
            SecondSegmentBox.BackColor = value
            ThirdSegmentBox.BackColor = value
            HourBox.BackColor = value
            MinuteBox.BackColor = value
            SecondsBox.BackColor = value
            FirstSeparatorLabel.BackColor = value
            SecondSeparatorLabel.BackColor = value
            TimeSeparatorLabel.BackColor = value
            SecondsSeparatorLabel.BackColor = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the colour to every box and label; the separator glyphs are painted in the control's
    ''' ForeColor.
    ''' </summary>
    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            ForeColor = MyBase.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.ForeColor = value
            FirstSegmentBox.ForeColor = value
            SecondSegmentBox.ForeColor = value
            ThirdSegmentBox.ForeColor = value
            HourBox.ForeColor = value
            MinuteBox.ForeColor = value
            SecondsBox.ForeColor = value

            FirstSeparatorLabel.ForeColor = value
            SecondSeparatorLabel.ForeColor = value
            TimeSeparatorLabel.ForeColor = value
            SecondsSeparatorLabel.ForeColor = value
        End Set
    End Property

    ''' <summary>
    ''' Path read by DrawCalendar for its labels; a change shows the next time the popup is drawn.
    ''' </summary>
    Public Property LanguageConfig() As String
        Get
            LanguageConfig = _languageFilePath
        End Get
        Set(ByVal value As String)
            _languageFilePath = value
        End Set
    End Property

    ''' <summary>
    ''' Changing the separator lays the boxes out again and reformats _value and the boxes through
    ''' SetValue, so _value uses the new separator; an unchanged value is ignored.
    ''' </summary>
    Public Property DateSeparator() As String
        Get
            DateSeparator = Me._dateSeparator
        End Get
        Set(ByVal value As String)

            If Me._dateSeparator = value Then Exit Property

            Me._dateSeparator = value
            Call LayoutFields()
            Call SetValue(_value)

        End Set
    End Property

End Class
