' Implements a scroll bar as a Windows Forms control that draws its own arrow buttons, tracks and
' thumb in classic, flat, themed or caller-drawn style. Raw mouse, timer, color and theme messages
' enter through WndProc. The handlers update pressed and hover flags and the value, then
' invalidate so OnPaint redraws from those flags. Geometry is built in a fixed order:
' InitialPosition sets the button rectangles, GetGripperHeight and GetThumbPos then give the thumb
' length and start, and InitialGripper cuts the track around the thumb. Holding a button or track
' starts a one-shot delay timer that hands over to a repeating timer, and hovering starts a
' polling timer that clears the hot look.
Option Explicit On

#Disable Warning BC42016

'定义滚动条的样式: 0 非主题、1 扁平、2 三维、3 必须在 Paint 事件中绘制

Partial Friend Class ScrollBarControl
    Inherits System.Windows.Forms.Control

#Region " Win32 Api consts"

    '滚动条的部件
    Private Const SBP_ARROWBTN As Short = 1
    Private Const SBP_THUMBBTNHORZ As Short = 2
    Private Const SBP_THUMBBTNVERT As Short = 3
    Private Const SBP_LOWERTRACKHORZ As Short = 4
    Private Const SBP_UPPERTRACKHORZ As Short = 5
    Private Const SBP_LOWERTRACKVERT As Short = 6
    Private Const SBP_UPPERTRACKVERT As Short = 7
    Private Const SBP_GRIPPERHORZ As Short = 8
    Private Const SBP_GRIPPERVERT As Short = 9
    Private Const SBP_SIZEBOX As Short = 10

    '箭头按钮的状态
    Private Const ABS_UPNORMAL As Short = 1
    Private Const ABS_UPHOT As Short = 2
    Private Const ABS_UPPRESSED As Short = 3
    Private Const ABS_UPDISABLED As Short = 4
    Private Const ABS_DOWNNORMAL As Short = 5
    Private Const ABS_DOWNHOT As Short = 6
    Private Const ABS_DOWNPRESSED As Short = 7
    Private Const ABS_DOWNDISABLED As Short = 8
    Private Const ABS_LEFTNORMAL As Short = 9
    Private Const ABS_LEFTHOT As Short = 10
    Private Const ABS_LEFTPRESSED As Short = 11
    Private Const ABS_LEFTDISABLED As Short = 12
    Private Const ABS_RIGHTNORMAL As Short = 13
    Private Const ABS_RIGHTHOT As Short = 14
    Private Const ABS_RIGHTPRESSED As Short = 15
    Private Const ABS_RIGHTDISABLED As Short = 16

    '轨道与滑块的状态
    Private Const SCRBS_NORMAL As Short = 1
    Private Const SCRBS_HOT As Short = 2
    Private Const SCRBS_PRESSED As Short = 3
    Private Const SCRBS_DISABLED As Short = 4

    Private Const SZB_RIGHTALIGN As Short = 1
    Private Const SZB_LEFTALIGN As Short = 2
    Private Const SZB_TOPRIGHTALIGN As Short = 3
    Private Const SZB_TOPLEFTALIGN As Short = 4

#End Region

#Region " Private ByVal const ..."
    Private Const SB_LINEUP As Integer = 0
    Private Const SB_LINEDOWN As Integer = 1
    Private Const SB_PAGEUP As Integer = 2
    Private Const SB_PAGEDOWN As Integer = 3
    Private Const SB_THUMBPOSITION As Integer = 4
    Private Const SB_THUMBTRACK As Integer = 5
#End Region

#Region " Public Const timer..."
    ''' <summary>
    ''' Timer IDs passed to SetTimer; WM_TIMER hands the same number back in wParam, and
    ''' ProcessMsgWMTimer switches on it. DELAY is the one-shot wait before auto-repeat, FREQ is the
    ''' repeat itself and HOTTRACK is the hover poll.
    ''' </summary>
    Private Const TIMER_CHECK_DELAY As Integer = 1
    Private Const TIMER_CHECK_FREQ As Integer = 2
    Private Const TIMER_CHECK_HOTTRACK As Integer = 3

    ''' <summary>
    ''' Lower limits in milliseconds for the ChangeDelay and ChangeFrequency setters, so a repeat
    ''' interval below 25 is raised to 25.
    ''' </summary>
    Private Const MIN_CHANGE_DELAY As Integer = 0
    Private Const MIN_CHANGE_FREQUENCY As Integer = 25
    ''' <summary>
    ''' Interval in milliseconds at which the hover poll rereads the cursor position.
    ''' </summary>
    Private Const HOTTRACK_CHECK_FREQ As Integer = 25
    ''' <summary>
    ''' Both the smallest thumb length GetGripperHeight returns and the space that must remain
    ''' between the buttons before the track and thumb are laid out at all.
    ''' </summary>
    Private Const MIN_THUMB_SIZE As Integer = 8
    ''' <summary>
    ''' The themed style draws the gripper over the thumb only when the thumb is at least this long.
    ''' </summary>
    Private Const MIN_GRIPPER_THUMB_SIZE As Integer = 16
#End Region

#Region " 组件设计器生成的代码 "

    ''' <summary>
    ''' Sets defaults and then builds the geometry in the same order OnResize1 uses; InitialPosition
    ''' must run first because the thumb length and position are measured from the button rectangles
    ''' it fills in.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        '----------------------------

        Me.SetStyle(ControlStyles.Selectable, False)

        DoubleBuffered = True

        ' Auto-repeat timing in milliseconds: a held button or track waits 500 before repeating,
        ' then steps every 50.
        m_mlCDFRate = 500
        m_mlCDNFRate = 50

        m_lMinimum = 0
        m_lMaximum = 100

        m_lValue = m_lMinimum
        m_lSmallChange = 1
        m_lLargeChange = 10
        m_Orientation = sbOrientationCts.Vertical
        m_Style = sbStyleCts.scrThemed
        m_ShowButtons = True

        ' Number of distinct values. With the defaults 0 to 100 this is 101, and it sets both the
        ' page count behind the thumb length and the divisor that maps values to pixels.
        m_lTrackCounts = (m_lMaximum - m_lMinimum) + 1

        '-------------------------------------------
        'initial the position

        Me.InitialPosition()

        ' The thumb length is needed before its position, because GetThumbPos spreads the values
        ' over the track length minus the thumb; InitialGripper then reads both.
        m_lThumbHeight = GetGripperHeight()
        m_lThumbLeft = GetThumbPos()

        Me.InitialGripper()
    End Sub

#End Region

    ''' <summary>
    ''' Raised on a left press before the hit test, so a handler runs before any step or drag
    ''' starts.
    ''' </summary>
    Public Event PreMouseDown()
    ''' <summary>
    ''' Raised after each arrow or track step that changes the value, after a Value set that changes
    ''' it, and on release of a drag that ended on a different value. Scroll instead fires during a
    ''' drag, each time the value moves.
    ''' </summary>
    Public Event ValueChanged()
    ''' <summary>
    ''' Raised on WM_THEMECHANGED, just before the control repaints.
    ''' </summary>
    Public Event ThemeChanged()
    Public Event Scroll()

    ''' <summary>
    ''' Shadows the base Paint event and is raised only in scrCustomDraw style, once per part on
    ''' each paint: both buttons always, the two tracks and the thumb when they are laid out, and
    ''' the filler rectangle as ppNullTrack when only it fits.
    ''' </summary>
    Public Shadows Event Paint(ByVal e As PaintEventArgs, ByVal rc As Rectangle, ByVal ePart As sbOnPaintPartCts, ByVal eState As sbOnPaintPartStateCts)

    ''' <summary>
    ''' m_mlCDFRate is the ChangeDelay wait and m_mlCDNFRate the ChangeFrequency repeat interval;
    ''' both are read only when their timer is started.
    ''' </summary>
    Private m_mlCDFRate As Integer
    Private m_mlCDNFRate As Integer

    ''' <summary>
    ''' Pressed flags mean a held button. Entered flags on the buttons and thumb mean hover, while
    ''' the two track Entered flags mean that track is being held. bSliderDragging marks a thumb
    ''' drag in progress. Painting reads only these flags, so a change shows only after an
    ''' Invalidate.
    ''' </summary>
    Private bCmdBtnLTEntered As Boolean
    Private bCmdBtnLTPressed As Boolean
    Private bCmdBtnBREntered As Boolean
    Private bCmdBtnBRPressed As Boolean
    Private bSliderEntered As Boolean
    Private bSliderDragging As Boolean
    Private bSliderLTTrackEntered As Boolean
    Private bSliderBRTrackEntered As Boolean
    ''' <summary>
    ''' bCmdBrdShown is set when the space between the buttons is too short for a thumb but not
    ''' empty, so rcBorder is painted instead. m_bShowCmdButtons is set when at least MIN_THUMB_SIZE
    ''' pixels remain, and it gates the track and thumb rectangles and their painting.
    ''' </summary>
    Private bCmdBrdShown As Boolean
    Private m_bShowCmdButtons As Boolean

    '-----------------------------------------------------------------
    Private rcCmdBtnLT As Rectangle
    ''' <summary>
    ''' Layout rectangles in client coordinates. The buttons and rcBorder come from InitialPosition;
    ''' the two tracks and the thumb come from InitialGripper and change whenever the thumb moves.
    ''' GetMouseDownType hit-tests them in a fixed order.
    ''' </summary>
    Private rcCmdBtnBR As Rectangle
    Private rcSlider As Rectangle
    Private rcSliderLTTrack As Rectangle
    Private rcSliderBRTrack As Rectangle
    Private rcBorder As Rectangle
    Private rcDragArea As Rectangle '拖动滑块时鼠标的有效区域

    ''' <summary>
    ''' Set on a thumb press to the thumb start minus the pointer coordinate, so it is zero or
    ''' negative. Adding it to later pointer positions keeps the grabbed point under the pointer.
    ''' Example: thumb top 47 and a press at Y 55 give -8, and a move to Y 80 puts the thumb top at
    ''' 72.
    ''' </summary>
    Private m_lSliderLeftOrTopInSliderTrackHolded As Integer '距离 Slider 最上面的距离
    Private m_lThumbHeight As Integer '滑块的高度，水平滚动条是 Thumb 的宽度
    ''' <summary>
    ''' Measured along the bar: Y when vertical, X when horizontal. During a drag it follows the
    ''' pointer pixel by pixel and is snapped to the value's exact position only on release.
    ''' </summary>
    Private m_lThumbLeft As Integer 'Slider 的Left 位置

    ''' <summary>
    ''' Hit codes from GetMouseDownType: 1 top or left button, 2 bottom or right button, 3 track
    ''' before the thumb, 4 track after it, 5 thumb, 0 nothing. The press code lasts until release,
    ''' so moves and timer ticks know what is held. Every KillTimer call clears the move code to 0.
    ''' </summary>
    Private m_lCurMouseDownType As Integer
    Private m_lCurMouseMoveType As Integer

    ''' <summary>
    ''' Last pointer position decoded from a mouse message. The repeat timer tests it to decide
    ''' whether the held button or track should keep stepping, so it is only as fresh as the latest
    ''' move.
    ''' </summary>
    Private m_Pt As Point

    ''' <summary>
    ''' Value at the start of a thumb drag. It is restored when the pointer leaves rcDragArea and
    ''' compared at release to decide whether ValueChanged fires.
    ''' </summary>
    Private m_lValue_PriorMouseDown As Integer '鼠标按下前的值

    ''' <summary>
    ''' Kept equal to maximum minus minimum plus one by the constructor and both range setters.
    ''' </summary>
    Private m_lTrackCounts As Integer

    ''' <summary>
    ''' scrThemed is painted exactly like scrClassic when VisualStyleRenderer.IsSupported is False.
    ''' </summary>
    Public Enum sbStyleCts
        scrClassic = 0
        scrFlat = &H1
        scrThemed = &H2
        scrCustomDraw = &H3
    End Enum

    ''' <summary>
    ''' Identifies the part in a custom-draw Paint event; ppNullTrack stands for the filler drawn
    ''' between the buttons when no thumb fits.
    ''' </summary>
    Public Enum sbOnPaintPartCts
        ppTLButton = 0
        ppBRButton = 1
        ppTLTrack = 2
        ppBRTrack = 3
        ppNullTrack = 4
        ppThumb = 5
    End Enum

    ''' <summary>
    ''' State passed with each custom-draw part: a hovered part is Hot, and a held button, held
    ''' track or dragged thumb is Pressed. OnCordinateMe never passes ppsDisabled and raises the
    ''' same states whether or not the control is enabled.
    ''' </summary>
    Public Enum sbOnPaintPartStateCts
        ppsNormal = 0
        ppsPressed = 1
        ppsHot = 2
        ppsDisabled = 3
    End Enum

    Public Enum sbOrientationCts
        Vertical = 0
        Horizontal = 1
    End Enum

    '/////////////////////////////////////////////////////////////////////////

    Private m_lMaximum As Integer
    ''' <summary>
    ''' The property setters keep minimum &lt;= maximum, 1 &lt;= SmallChange &lt;= LargeChange &lt;=
    ''' number of values, and the value inside the range.
    ''' </summary>
    Private m_lMinimum As Integer

    Private m_lValue As Integer

    Private m_lSmallChange As Integer
    Private m_lLargeChange As Integer
    Private m_Orientation As sbOrientationCts
    Private m_Style As sbStyleCts
    Private m_ShowButtons As Boolean

    Private Sub ScrollBarControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
        ' Any timers still running for this window are stopped when its window is destroyed.
        KillTimer(TIMER_CHECK_HOTTRACK)
        KillTimer(TIMER_CHECK_DELAY)
        KillTimer(TIMER_CHECK_FREQ)
    End Sub

    ''' <summary>
    ''' Mouse, timer, color and theme messages are handled here first. They are then always passed
    ''' on to the base, so the usual Control mouse events still fire after this control has reacted.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        '窗体处理消息

        Select Case m.Msg

            '鼠标按下
            Case &H201
                ProcessMsgWMLButtonDown(CInt(m.WParam), CInt(m.LParam))

                '鼠标移动
            Case &H200
                ProcessMsgWMMouseMove(CInt(m.WParam), CInt(m.LParam))

                '鼠标弹起、WM_CANCELMODE
            Case &H202, &H1F
                ' WM_CANCELMODE is treated as a release, so a held button or drag ends and all
                ' timers stop when the system cancels mouse mode.
                ProcessMsgWMLButtonUp()

                '双击鼠标
            Case &H203
                ' A double click arrives in place of a second press. It is replayed as a press
                ' with wParam forced nonzero, followed at once by a release, so over a button or
                ' track it makes exactly one step and never starts auto-repeat.
                ProcessMsgWMLButtonDown(&H1, CInt(m.LParam))
                ProcessMsgWMLButtonUp()

                'WM_TIMER
            Case &H113
                Call ProcessMsgWMTimer(CInt(m.WParam))

                'WM_SYSCOLORCHANGE
            Case &H15
                Call ProcessMsgWMSysColorChange()

                'WM_ThemeChanged
            Case &H31A
                Call ProcessMsgWMThemeChanged()

        End Select

        MyBase.WndProc(m)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' Everything is drawn from the current rectangles and flags; no layout is computed during
        ' painting.
        OnCordinateMe(e)
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        OnResize1()
    End Sub

    ''' <summary>
    ''' Rebuilds the whole layout from ClientSize and the current value in the order the
    ''' dependencies require, then repaints. Orientation and ShowButtons call it too, since both
    ''' change the button rectangles.
    ''' </summary>
    Private Sub OnResize1()
        Me.InitialPosition()

        m_lThumbHeight = GetGripperHeight()
        m_lThumbLeft = GetThumbPos()

        Me.InitialGripper()

        Invalidate()
    End Sub

    ''' <summary>
    ''' Chooses one drawing path by style. Select Case True takes the first true case, and And binds
    ''' tighter than Or, so the first case reads "classic, or themed where visual styles are
    ''' unsupported". The later scrThemed case is therefore reached only when they are supported.
    ''' </summary>
    Private Sub OnCordinateMe(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim dirCelling As ScrollButton
        Dim dirBottom As ScrollButton

        ' The same two button rectangles are drawn as up and down or as left and right arrows,
        ' depending on orientation.
        If m_Orientation = sbOrientationCts.Horizontal Then
            dirCelling = ScrollButton.Left
            dirBottom = ScrollButton.Right
        Else
            dirCelling = ScrollButton.Up
            dirBottom = ScrollButton.Down
        End If

        Select Case True
            'Windows 样式滚动条
            Case m_Style = sbStyleCts.scrClassic Or m_Style = sbStyleCts.scrThemed And Not VisualStyles.VisualStyleRenderer.IsSupported

                If MyBase.Enabled Then

                    ' Classic buttons show only the pressed look; this style draws no hover.
                    If bCmdBtnLTPressed Then
                        ControlPaint.DrawScrollButton(e.Graphics, rcCmdBtnLT, dirCelling, ButtonState.Flat Or ButtonState.Pushed)
                    Else
                        ControlPaint.DrawScrollButton(e.Graphics, rcCmdBtnLT, dirCelling, ButtonState.Normal)
                    End If

                    If bCmdBtnBRPressed Then
                        ControlPaint.DrawScrollButton(e.Graphics, rcCmdBtnBR, dirBottom, ButtonState.Flat Or ButtonState.Pushed)
                    Else
                        ControlPaint.DrawScrollButton(e.Graphics, rcCmdBtnBR, dirBottom, ButtonState.Normal)
                    End If

                    If m_bShowCmdButtons Then

                        ' A held track is filled solid black. An idle track, and rcBorder, get the
                        ' checker texture from bsh_InactiveCaption.
                        If bSliderLTTrackEntered Then ' 按下
                            e.Graphics.FillRectangle(Brushes.Black, rcSliderLTTrack)
                        Else
                            e.Graphics.FillRectangle(bsh_InactiveCaption, rcSliderLTTrack)
                        End If

                        If bSliderBRTrackEntered Then
                            e.Graphics.FillRectangle(Brushes.Black, rcSliderBRTrack)
                        Else
                            e.Graphics.FillRectangle(bsh_InactiveCaption, rcSliderBRTrack)
                        End If

                        ControlPaint.DrawButton(e.Graphics, rcSlider, ButtonState.Normal)
                    End If

                    If bCmdBrdShown Then
                        e.Graphics.FillRectangle(bsh_InactiveCaption, rcBorder)
                    End If

                Else
                    ' Disabled: both arrows are drawn inactive, the tracks in texture and the
                    ' thumb as an inactive button.
                    ControlPaint.DrawScrollButton(e.Graphics, rcCmdBtnLT, dirCelling, ButtonState.Inactive)
                    ControlPaint.DrawScrollButton(e.Graphics, rcCmdBtnBR, dirBottom, ButtonState.Inactive)

                    If m_bShowCmdButtons Then
                        e.Graphics.FillRectangle(bsh_InactiveCaption, rcSliderLTTrack)
                        e.Graphics.FillRectangle(bsh_InactiveCaption, rcSliderBRTrack)
                        ControlPaint.DrawButton(e.Graphics, rcSlider, ButtonState.Inactive)
                    End If

                    If bCmdBrdShown Then
                        e.Graphics.FillRectangle(bsh_InactiveCaption, rcBorder)
                    End If
                End If

                '扁平风格滚动条
            Case m_Style = sbStyleCts.scrFlat

                If MyBase.Enabled Then
                    ' Hover is tested before press, but a press clears the matching hover flag, so
                    ' a held button shows the pushed look. ButtonState.Checked is passed here to
                    ' mean hot, and DrawFlatScrollBarButton paints it as a shadow-filled button
                    ' with a white arrow.
                    If bCmdBtnLTEntered Then
                        DrawFlatScrollBarButton(e.Graphics, dirCelling, ButtonState.Checked, rcCmdBtnLT)
                    ElseIf bCmdBtnLTPressed Then
                        DrawFlatScrollBarButton(e.Graphics, dirCelling, ButtonState.Pushed, rcCmdBtnLT)
                    Else
                        DrawFlatScrollBarButton(e.Graphics, dirCelling, ButtonState.Normal, rcCmdBtnLT)
                    End If

                    If bCmdBtnBREntered Then
                        DrawFlatScrollBarButton(e.Graphics, dirBottom, ButtonState.Checked, rcCmdBtnBR)
                    ElseIf bCmdBtnBRPressed Then
                        DrawFlatScrollBarButton(e.Graphics, dirBottom, ButtonState.Pushed, rcCmdBtnBR)
                    Else
                        DrawFlatScrollBarButton(e.Graphics, dirBottom, ButtonState.Normal, rcCmdBtnBR)
                    End If

                    If m_bShowCmdButtons Then

                        If bSliderLTTrackEntered Then
                            e.Graphics.FillRectangle(Brushes.Black, rcSliderLTTrack)
                        Else
                            e.Graphics.FillRectangle(bsh_InactiveCaption, rcSliderLTTrack)
                        End If

                        If bSliderBRTrackEntered Then
                            e.Graphics.FillRectangle(Brushes.Black, rcSliderBRTrack)
                        Else
                            e.Graphics.FillRectangle(bsh_InactiveCaption, rcSliderBRTrack)
                        End If

                        ' A hovered or dragged thumb is filled with the button shadow color;
                        ' otherwise it is drawn as a flat button.
                        If bSliderEntered Then
                            e.Graphics.FillRectangle(New SolidBrush(Color.FromKnownColor(KnownColor.ButtonShadow)), rcSlider)

                        ElseIf bSliderDragging Then
                            e.Graphics.FillRectangle(New SolidBrush(Color.FromKnownColor(KnownColor.ButtonShadow)), rcSlider)

                        Else
                            ControlPaint.DrawButton(e.Graphics, rcSlider, ButtonState.Flat)
                        End If

                    End If

                    If bCmdBrdShown Then
                        e.Graphics.FillRectangle(bsh_InactiveCaption, rcBorder)
                    End If

                Else

                    ControlPaint.DrawScrollButton(e.Graphics, rcCmdBtnLT, dirCelling, ButtonState.Inactive Or ButtonState.Flat)
                    ControlPaint.DrawScrollButton(e.Graphics, rcCmdBtnBR, dirBottom, ButtonState.Inactive Or ButtonState.Flat)

                    If m_bShowCmdButtons Then
                        e.Graphics.FillRectangle(bsh_InactiveCaption, rcSliderLTTrack)
                        e.Graphics.FillRectangle(bsh_InactiveCaption, rcSliderBRTrack)
                        ControlPaint.DrawButton(e.Graphics, rcSlider, ButtonState.Flat)
                    End If

                    If bCmdBrdShown Then
                        e.Graphics.FillRectangle(bsh_InactiveCaption, rcBorder)
                    End If

                End If

                '三维风格滚动条
            Case m_Style = sbStyleCts.scrThemed
                ' CInt(True) is -1 in Visual Basic, so negating it gives 1 for horizontal and 0
                ' for vertical, and Horiz then shifts the part and state codes. Example: a pressed
                ' left button is state 3 + 8 = 11, LeftPressed; a hovered bottom or right button
                ' is 6 or 14.
                Dim Horiz As Integer

                '1 - horizontal
                '0 - vertical
                Horiz = -CInt(m_Orientation = sbOrientationCts.Horizontal)

                If MyBase.Enabled Then

                    If bCmdBtnLTEntered Then
                        DrawVisualThemedScrollBarButtonCh(e, 1, 2 + (8 * Horiz), rcCmdBtnLT)
                    ElseIf bCmdBtnLTPressed Then
                        DrawVisualThemedScrollBarButtonCh(e, 1, 3 + (8 * Horiz), rcCmdBtnLT)
                    Else
                        DrawVisualThemedScrollBarButtonCh(e, 1, 1 + (8 * Horiz), rcCmdBtnLT)
                    End If

                    If bCmdBtnBREntered Then
                        DrawVisualThemedScrollBarButtonCh(e, 1, 6 + (8 * Horiz), rcCmdBtnBR)
                    ElseIf bCmdBtnBRPressed Then
                        DrawVisualThemedScrollBarButtonCh(e, 1, 7 + (8 * Horiz), rcCmdBtnBR)
                    Else
                        DrawVisualThemedScrollBarButtonCh(e, 1, 5 + (8 * Horiz), rcCmdBtnBR)
                    End If

                    If m_bShowCmdButtons Then

                        If bSliderLTTrackEntered Then
                            ' Track part 7 - 2*Horiz is 7 (upper vertical) or 5 (left horizontal);
                            ' the after-thumb track uses 6 or 4. Tracks use only state 3 while
                            ' held and state 1 otherwise.
                            DrawVisualThemedScrollBarButtonCh(e, 7 - (2 * Horiz), 3, rcSliderLTTrack)
                        Else
                            DrawVisualThemedScrollBarButtonCh(e, 7 - (2 * Horiz), 1, rcSliderLTTrack)
                        End If

                        If bSliderBRTrackEntered Then
                            DrawVisualThemedScrollBarButtonCh(e, 6 - (2 * Horiz), 3, rcSliderBRTrack)
                        Else
                            DrawVisualThemedScrollBarButtonCh(e, 6 - (2 * Horiz), 1, rcSliderBRTrack)
                        End If

                        If bSliderEntered Then
                            ' Thumb part 3 - Horiz is 3 when vertical and 2 when horizontal. The
                            ' gripper part 9 - Horiz is drawn over the thumb only when the thumb
                            ' is at least MIN_GRIPPER_THUMB_SIZE long. The state given with the
                            ' gripper is ignored, because grippers are always drawn in their
                            ' Normal state.
                            DrawVisualThemedScrollBarButtonCh(e, 3 - Horiz, 2, rcSlider)
                            If m_lThumbHeight >= MIN_GRIPPER_THUMB_SIZE Then
                                DrawVisualThemedScrollBarButtonCh(e, 9 - Horiz, 2, rcSlider)
                            End If

                        ElseIf bSliderDragging Then
                            DrawVisualThemedScrollBarButtonCh(e, 3 - Horiz, 3, rcSlider)
                            If m_lThumbHeight >= MIN_GRIPPER_THUMB_SIZE Then
                                DrawVisualThemedScrollBarButtonCh(e, 9 - Horiz, 3, rcSlider)
                            End If

                        Else
                            DrawVisualThemedScrollBarButtonCh(e, 3 - Horiz, 1, rcSlider)
                            If m_lThumbHeight >= MIN_GRIPPER_THUMB_SIZE Then
                                DrawVisualThemedScrollBarButtonCh(e, 9 - Horiz, 1, rcSlider)
                            End If
                        End If

                    End If

                    If bCmdBrdShown Then
                        ' The filler is drawn with the same theme element as the before-thumb
                        ' track.
                        DrawVisualThemedScrollBarButtonCh(e, 7 - (2 * Horiz), 1, rcBorder)
                    End If

                Else

                    ' Disabled: states 4 and 8 are the disabled up and down arrows, and adding 8
                    ' turns them into left and right.
                    DrawVisualThemedScrollBarButtonCh(e, 1, 4 + (8 * Horiz), rcCmdBtnLT)
                    DrawVisualThemedScrollBarButtonCh(e, 1, 8 + (8 * Horiz), rcCmdBtnBR)
                    DrawVisualThemedScrollBarButtonCh(e, 7 - (2 * Horiz), 4, rcSliderLTTrack)

                    If m_bShowCmdButtons Then
                        DrawVisualThemedScrollBarButtonCh(e, 6 - (2 * Horiz), 4, rcSliderBRTrack)
                        DrawVisualThemedScrollBarButtonCh(e, 3 - Horiz, 4, rcSlider)
                    End If

                    If bCmdBrdShown Then
                        DrawVisualThemedScrollBarButtonCh(e, 7 - (2 * Horiz), 4, rcBorder)
                    End If

                End If

            ' The control draws nothing itself in this style. The handler gets each part's
            ' rectangle and a state in which hot wins over pressed. IIf returns Object, so the
            ' state relies on implicit conversion to the enum.
            Case m_Style = sbStyleCts.scrCustomDraw
                'CustomDraw 风格滚动条
                RaiseEvent Paint(e, rcCmdBtnLT, sbOnPaintPartCts.ppTLButton, IIf(bCmdBtnLTEntered, sbOnPaintPartStateCts.ppsHot, IIf(bCmdBtnLTPressed, sbOnPaintPartStateCts.ppsPressed, sbOnPaintPartStateCts.ppsNormal)))
                RaiseEvent Paint(e, rcCmdBtnBR, sbOnPaintPartCts.ppBRButton, IIf(bCmdBtnBREntered, sbOnPaintPartStateCts.ppsHot, IIf(bCmdBtnBRPressed, sbOnPaintPartStateCts.ppsPressed, sbOnPaintPartStateCts.ppsNormal)))

                If m_bShowCmdButtons Then
                    RaiseEvent Paint(e, rcSliderLTTrack, sbOnPaintPartCts.ppTLTrack, IIf(bSliderLTTrackEntered, sbOnPaintPartStateCts.ppsPressed, sbOnPaintPartStateCts.ppsNormal))
                    RaiseEvent Paint(e, rcSliderBRTrack, sbOnPaintPartCts.ppBRTrack, IIf(bSliderBRTrackEntered, sbOnPaintPartStateCts.ppsPressed, sbOnPaintPartStateCts.ppsNormal))
                    RaiseEvent Paint(e, rcSlider, sbOnPaintPartCts.ppThumb, IIf(bSliderEntered, sbOnPaintPartStateCts.ppsHot, IIf(bSliderDragging, sbOnPaintPartStateCts.ppsPressed, sbOnPaintPartStateCts.ppsNormal)))
                End If

                If bCmdBrdShown Then
                    RaiseEvent Paint(e, rcBorder, sbOnPaintPartCts.ppNullTrack, sbOnPaintPartStateCts.ppsNormal)
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Starts whatever a left press on the hit part does: a drag for the thumb, or one immediate
    ''' step for a button or track followed by the ChangeDelay timer, which ProcessMsgWMTimer turns
    ''' into auto-repeat. &amp;HFFFFFFFF is Integer -1 and keeps every bit, so the test only checks
    ''' that some key flag is set.
    ''' </summary>
    Private Sub ProcessMsgWMLButtonDown(ByVal wParam As Integer, ByVal lParam As Integer)

        '有鼠标键按下
        If (wParam And &HFFFFFFFF) <> 0 Then
            RaiseEvent PreMouseDown()

            GetMouseXY(lParam, m_Pt)

            '获取鼠标按下时的类型
            m_lCurMouseDownType = GetMouseDownType(m_Pt)

            Select Case m_lCurMouseDownType

                Case 5 '滑块

                    Select Case m_Orientation
                        Case sbOrientationCts.Vertical
                            ' Offset from the pointer to the thumb start along the bar, kept for
                            ' the whole drag.
                            m_lSliderLeftOrTopInSliderTrackHolded = (rcSlider.Top - m_Pt.Y)

                        Case sbOrientationCts.Horizontal
                            m_lSliderLeftOrTopInSliderTrackHolded = (rcSlider.Left - m_Pt.X)
                    End Select

                    bSliderDragging = True
                    bSliderEntered = False
                    m_lValue_PriorMouseDown = m_lValue
                    Invalidate()

                Case 1 '上/左按钮
                    ' The button step passes True to force a repaint, so the pushed look shows
                    ' even when the value is already at its limit and does not change.
                    bCmdBtnLTPressed = True
                    bCmdBtnLTEntered = False
                    OnCheckChangeValue(m_lSmallChange, True)
                    ' Killing before setting restarts the delay from this press if a timer with
                    ' the same ID was still pending.
                    KillTimer(TIMER_CHECK_DELAY)
                    SetTimer(TIMER_CHECK_DELAY, m_mlCDFRate)

                Case 2 '下/右按钮
                    bCmdBtnBRPressed = True
                    bCmdBtnBREntered = False
                    OnCheckChangeValue2(m_lSmallChange, True)
                    KillTimer(TIMER_CHECK_DELAY)
                    SetTimer(TIMER_CHECK_DELAY, m_mlCDFRate)

                Case 3 '上/左轨道
                    ' Pages once by LargeChange toward the start; the held flag makes this track
                    ' paint as pressed and tells the repeat timer to keep paging.
                    bSliderLTTrackEntered = True
                    OnCheckChangeValue(m_lLargeChange, False)
                    KillTimer(TIMER_CHECK_DELAY)
                    SetTimer(TIMER_CHECK_DELAY, m_mlCDFRate)

                Case 4 '下/右轨道
                    bSliderBRTrackEntered = True
                    OnCheckChangeValue2(m_lLargeChange, False)
                    KillTimer(TIMER_CHECK_DELAY)
                    SetTimer(TIMER_CHECK_DELAY, m_mlCDFRate)

            End Select

        End If

    End Sub

    ''' <summary>
    ''' When a key flag is set, a drag moves the thumb and a held button tracks whether the pointer
    ''' is still over it. When none is set, it tracks hover on the buttons and thumb. Any nonzero
    ''' wParam counts as held, not only the left button.
    ''' </summary>
    Private Sub ProcessMsgWMMouseMove(ByVal wParam As Integer, ByVal lParam As Integer)
        '获取鼠标的位置
        Dim bMouseEntering As Boolean
        Dim iMouseOver As Boolean
        Dim lCurValue As Integer
        Dim lCurThumbPos As Integer

        GetMouseXY(lParam, m_Pt)

        '正在处于鼠标按下时
        If (wParam And &HFFFFFFFF) <> 0 Then

            Select Case m_lCurMouseDownType

                Case 5

                    ' The value and thumb start before this move, used afterwards to decide
                    ' whether to repaint and which event to raise.
                    lCurValue = m_lValue
                    lCurThumbPos = m_lThumbLeft

                    '鼠标离开拖动区域时滑块回到原来的位置
                    If rcDragArea.Contains(m_Pt) Then

                        ' Inside rcDragArea the thumb goes to the pointer plus the grab offset, is
                        ' clamped between the two buttons, and the value is derived from that
                        ' pixel position.
                        Select Case m_Orientation

                            Case sbOrientationCts.Vertical

                                m_lThumbLeft = m_Pt.Y + m_lSliderLeftOrTopInSliderTrackHolded

                                ' Clamp so the thumb never overlaps either button. Example: track
                                ' from 17 to 183 with a 15-pixel thumb and a grab offset of -8; a
                                ' pointer at Y 220 gives 212, which is clamped to 183 - 15 = 168.
                                If m_lThumbLeft < rcCmdBtnLT.Bottom Then
                                    m_lThumbLeft = rcCmdBtnLT.Bottom
                                End If

                                If m_lThumbLeft + m_lThumbHeight > rcCmdBtnBR.Top Then
                                    m_lThumbLeft = rcCmdBtnBR.Top - m_lThumbHeight
                                End If

                            Case sbOrientationCts.Horizontal

                                m_lThumbLeft = m_Pt.X + m_lSliderLeftOrTopInSliderTrackHolded

                                If m_lThumbLeft < rcCmdBtnLT.Right Then
                                    m_lThumbLeft = rcCmdBtnLT.Right
                                End If

                                If m_lThumbLeft + m_lThumbHeight > rcCmdBtnBR.Left Then
                                    m_lThumbLeft = rcCmdBtnBR.Left - m_lThumbHeight
                                End If
                        End Select

                        ' GetValue rounds the pixel position to the nearest value; the thumb
                        ' itself stays where the pointer put it.
                        m_lValue = GetValue()

                    Else
                        ' Outside rcDragArea the thumb snaps back to where the drag began. The
                        ' drag is still active, so moving back into the area resumes it.
                        m_lValue = m_lValue_PriorMouseDown
                        m_lThumbLeft = GetThumbPos()
                    End If

                    ' Repaint and report only on a real move. Scroll also needs the value to
                    ' change, and ValueChanged waits for the release.
                    If m_lThumbLeft <> lCurThumbPos Then
                        Me.InitialGripper()
                        Invalidate()

                        If (m_lValue <> lCurValue) Then
                            RaiseEvent Scroll()
                        End If
                    End If

                Case 1

                    ' While a button is held, moving off it clears the pressed look and moving
                    ' back restores it. The Xor detects the flip, so the control repaints only
                    ' when the look changes.
                    iMouseOver = rcCmdBtnLT.Contains(m_Pt)

                    If iMouseOver Xor bCmdBtnLTPressed Then
                        bCmdBtnLTPressed = iMouseOver
                        Invalidate()
                    End If

                Case 2

                    iMouseOver = rcCmdBtnBR.Contains(m_Pt)

                    If iMouseOver Xor bCmdBtnBRPressed Then
                        bCmdBtnBRPressed = iMouseOver
                        Invalidate()
                    End If
            End Select

        Else
            ' Hover applies only to the buttons and the thumb. The hit code already says the
            ' pointer is in that part, so bMouseEntering is True and the Xor fires only on first
            ' entry. The HOTTRACK timer then polls the cursor to clear the hot look when the
            ' pointer leaves.
            m_lCurMouseMoveType = GetMouseDownType(m_Pt)

            Select Case m_lCurMouseMoveType

                Case 1

                    bMouseEntering = rcCmdBtnLT.Contains(m_Pt)

                    If bCmdBtnLTEntered Xor bMouseEntering Then
                        bCmdBtnLTEntered = True
                        bCmdBtnBREntered = False
                        bSliderEntered = False
                        Invalidate()
                        KillTimer(TIMER_CHECK_HOTTRACK)
                        SetTimer(TIMER_CHECK_HOTTRACK, HOTTRACK_CHECK_FREQ)
                    End If

                Case 2

                    bMouseEntering = rcCmdBtnBR.Contains(m_Pt)

                    If bCmdBtnBREntered Xor bMouseEntering Then
                        bCmdBtnLTEntered = False
                        bCmdBtnBREntered = True
                        bSliderEntered = False
                        Invalidate()
                        KillTimer(TIMER_CHECK_HOTTRACK)
                        SetTimer(TIMER_CHECK_HOTTRACK, HOTTRACK_CHECK_FREQ)
                    End If

                Case 5

                    bMouseEntering = rcSlider.Contains(m_Pt)

                    If bSliderEntered Xor bMouseEntering Then
                        bCmdBtnLTEntered = False
                        bCmdBtnBREntered = False
                        bSliderEntered = True
                        Invalidate()
                        KillTimer(TIMER_CHECK_HOTTRACK)
                        SetTimer(TIMER_CHECK_HOTTRACK, HOTTRACK_CHECK_FREQ)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Ends any press. It stops all timers, reports a finished drag that changed the value, clears
    ''' the press and drag flags, and snaps the thumb to the exact position of the current value.
    ''' </summary>
    Private Sub ProcessMsgWMLButtonUp()
        '鼠标保护定时器
        KillTimer(TIMER_CHECK_HOTTRACK)
        KillTimer(TIMER_CHECK_DELAY)
        KillTimer(TIMER_CHECK_FREQ)

        If m_lCurMouseDownType = 5 AndAlso m_lValue <> m_lValue_PriorMouseDown Then
            RaiseEvent ValueChanged()
        End If

        m_lCurMouseDownType = 0
        bCmdBtnLTPressed = False
        bCmdBtnBRPressed = False
        bSliderDragging = False
        bSliderLTTrackEntered = False
        bSliderBRTrackEntered = False
        ' Snapping matters after a drag, where m_lThumbLeft was left at a raw pixel position.
        m_lThumbLeft = GetThumbPos()
        InitialGripper()

        Invalidate()
    End Sub

    ''' <summary>
    ''' Drives auto-repeat and hover polling. The delay timer fires once and is replaced by the
    ''' frequency timer. A held part therefore steps once on press, waits ChangeDelay, then steps
    ''' every ChangeFrequency milliseconds.
    ''' </summary>
    Private Sub ProcessMsgWMTimer(ByVal wParam As Integer)
        Select Case wParam
            Case TIMER_CHECK_DELAY
                KillTimer(TIMER_CHECK_DELAY)
                SetTimer(TIMER_CHECK_FREQ, m_mlCDNFRate)

            Case TIMER_CHECK_FREQ
                Select Case m_lCurMouseDownType

                    Case 1
                        ' A held button repeats only while the last known pointer is over it.
                        ' Reaching the range limit stops the repeat timer, while moving off merely
                        ' pauses stepping until the pointer returns.
                        If rcCmdBtnLT.Contains(m_Pt) Then
                            If Not OnCheckChangeValue(m_lSmallChange) Then
                                KillTimer(TIMER_CHECK_FREQ)
                            End If
                        End If

                    Case 2
                        If rcCmdBtnBR.Contains(m_Pt) Then
                            If Not OnCheckChangeValue2(m_lSmallChange) Then
                                KillTimer(TIMER_CHECK_FREQ)
                            End If
                        End If

                    Case 3

                        Select Case m_Orientation

                            Case sbOrientationCts.Vertical

                                ' Paging continues while the thumb has not yet reached the
                                ' pointer. Once it has, the held look is cleared but the timer
                                ' keeps running, so moving the pointer further along resumes
                                ' paging.
                                If m_lThumbLeft > m_Pt.Y Then
                                    bSliderLTTrackEntered = True
                                    OnCheckChangeValue(m_lLargeChange, False)
                                Else
                                    bSliderLTTrackEntered = False
                                    Invalidate()
                                End If

                            Case sbOrientationCts.Horizontal

                                If m_lThumbLeft > m_Pt.X Then
                                    bSliderLTTrackEntered = True
                                    OnCheckChangeValue(m_lLargeChange, False)
                                Else
                                    bSliderLTTrackEntered = False
                                    Invalidate()
                                End If
                        End Select

                    Case 4

                        Select Case m_Orientation

                            Case sbOrientationCts.Vertical

                                ' The after-thumb track mirrors this and pages while the thumb's
                                ' end is still before the pointer.
                                If (m_lThumbLeft + m_lThumbHeight) < m_Pt.Y Then
                                    bSliderBRTrackEntered = True
                                    OnCheckChangeValue2(m_lLargeChange, False)
                                Else
                                    bSliderBRTrackEntered = False
                                    Invalidate()
                                End If

                            Case sbOrientationCts.Horizontal

                                If (m_lThumbLeft + m_lThumbHeight) < m_Pt.X Then
                                    bSliderBRTrackEntered = True
                                    OnCheckChangeValue2(m_lLargeChange, False)
                                Else
                                    bSliderBRTrackEntered = False
                                    Invalidate()
                                End If
                        End Select
                End Select

            Case TIMER_CHECK_HOTTRACK

                Dim pt As Point
                ' The cursor is read directly instead of from m_Pt, so the check sees the current
                ' position even when no move message has updated m_Pt.
                pt = PointToClient(Control.MousePosition)

                ' Only one hover flag is set at a time, so the first true case is the hovered
                ' part. Polling stops as soon as the pointer is outside that part.
                Select Case True
                    Case bCmdBtnLTEntered

                        If Not rcCmdBtnLT.Contains(pt) Then
                            bCmdBtnLTEntered = False
                            KillTimer(TIMER_CHECK_HOTTRACK)
                            Invalidate()
                        End If

                    Case bCmdBtnBREntered

                        If Not rcCmdBtnBR.Contains(pt) Then
                            bCmdBtnBREntered = False
                            KillTimer(TIMER_CHECK_HOTTRACK)
                            Invalidate()
                        End If

                    Case bSliderEntered

                        If Not rcSlider.Contains(pt) Then
                            bSliderEntered = False
                            KillTimer(TIMER_CHECK_HOTTRACK)
                            Invalidate()
                        End If
                End Select

        End Select

    End Sub

    ''' <summary>
    ''' The classic and flat drawing use system colors, so a color change only needs a repaint.
    ''' </summary>
    Private Sub ProcessMsgWMSysColorChange()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Lets the owner react to the theme switch before the repaint picks up the new theme.
    ''' </summary>
    Private Sub ProcessMsgWMThemeChanged()
        RaiseEvent ThemeChanged()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Lays out the two arrow buttons at the ends and, between them, the track when the thumb fits
    ''' there, else a plain border. A button is as long as the bar is thick, shorter when the bar
    ''' cannot hold both, and has no length when ShowButtons is off. A thumb drag follows the
    ''' pointer within rcDragArea: the bar widened by eight thicknesses on each side and lengthened
    ''' by two at each end.
    ''' </summary>
    Private Sub InitialPosition()
        Dim lThick As Integer
        Dim lLength As Integer
        Dim lBtn As Integer

        If m_Orientation = sbOrientationCts.Vertical Then
            lThick = ClientSize.Width
            lLength = ClientSize.Height
        Else
            lThick = ClientSize.Height
            lLength = ClientSize.Width
        End If
        ' Example: a vertical bar 17 wide and 200 high gets 17-pixel buttons; one 17 wide and 20
        ' high gets 10-pixel buttons, half the length each.
        lBtn = IIf(m_ShowButtons, Math.Min(lThick, lLength \ 2), 0)

        If m_Orientation = sbOrientationCts.Vertical Then
            rcCmdBtnLT = New Rectangle(0, 0, lThick, lBtn)
            rcCmdBtnBR = New Rectangle(0, lLength - lBtn, lThick, lBtn)
            rcBorder = Rectangle.FromLTRB(0, rcCmdBtnLT.Bottom, lThick, rcCmdBtnBR.Top)
            rcDragArea = Rectangle.Inflate(ClientRectangle, 8 * lThick, 2 * lThick)
        Else
            rcCmdBtnLT = New Rectangle(0, 0, lBtn, lThick)
            rcCmdBtnBR = New Rectangle(lLength - lBtn, 0, lBtn, lThick)
            rcBorder = Rectangle.FromLTRB(rcCmdBtnLT.Right, 0, rcCmdBtnBR.Left, lThick)
            rcDragArea = Rectangle.Inflate(ClientRectangle, 2 * lThick, 8 * lThick)
        End If

        ' With 17-pixel buttons, a 200-high bar leaves 166 pixels and lays out the track. A
        ' 40-high bar leaves 6, too few for a thumb, so only rcBorder is shown. A 20-high bar with
        ' 10-pixel buttons leaves nothing, and neither is shown.
        m_bShowCmdButtons = (lLength - 2 * lBtn) >= MIN_THUMB_SIZE
        bCmdBrdShown = Not m_bShowCmdButtons AndAlso lLength > 2 * lBtn
    End Sub

    ''' <summary>
    ''' Cuts the space between the buttons into before-thumb track, thumb and after-thumb track from
    ''' m_lThumbLeft and m_lThumbHeight, so callers must set both first. When the thumb does not
    ''' fit, the three rectangles are left as they were.
    ''' </summary>
    Private Sub InitialGripper()
        If m_bShowCmdButtons Then
            Select Case m_Orientation

                Case sbOrientationCts.Vertical
                    rcSliderLTTrack = Rectangle.FromLTRB(0, rcCmdBtnLT.Bottom, rcCmdBtnLT.Right, m_lThumbLeft)
                    rcSliderBRTrack = Rectangle.FromLTRB(0, m_lThumbLeft + m_lThumbHeight, rcCmdBtnBR.Right, rcCmdBtnBR.Top)
                    rcSlider = Rectangle.FromLTRB(0, m_lThumbLeft, rcCmdBtnBR.Right, m_lThumbLeft + m_lThumbHeight)

                Case sbOrientationCts.Horizontal
                    rcSliderLTTrack = Rectangle.FromLTRB(rcCmdBtnLT.Right, 0, m_lThumbLeft, rcCmdBtnLT.Bottom)
                    rcSliderBRTrack = Rectangle.FromLTRB(m_lThumbLeft + m_lThumbHeight, 0, rcCmdBtnBR.Left, rcCmdBtnBR.Bottom)

                    rcSlider = Rectangle.FromLTRB(m_lThumbLeft, 0, m_lThumbLeft + m_lThumbHeight, rcCmdBtnBR.Bottom)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The thumb length is the space between the buttons divided by the page count, the ceiling of
    ''' m_lTrackCounts over LargeChange, with MIN_THUMB_SIZE as the floor. Example: 166 pixels, 101
    ''' values and LargeChange 10 give 11 pages and a 15-pixel thumb. An exception is swallowed, and
    ''' the function then returns 0, its default.
    ''' </summary>
    Private Function GetGripperHeight() As Integer
        'Slider 的 Height

        Try
            Select Case m_Orientation

                Case sbOrientationCts.Vertical
                    '判断空间是否特别小
                    '8是滑块的最小尺寸
                    GetGripperHeight = ((rcCmdBtnBR.Top - rcCmdBtnLT.Bottom) \ ((m_lTrackCounts \ m_lLargeChange) + IIf(m_lTrackCounts Mod m_lLargeChange <> 0, 1, 0)))
                    If GetGripperHeight < MIN_THUMB_SIZE Then
                        GetGripperHeight = MIN_THUMB_SIZE
                    End If

                Case sbOrientationCts.Horizontal
                    '判断空间是否特别小
                    '8是滑块的最小尺寸
                    GetGripperHeight = ((rcCmdBtnBR.Left - rcCmdBtnLT.Right) \ ((m_lTrackCounts \ m_lLargeChange) + IIf(m_lTrackCounts Mod m_lLargeChange <> 0, 1, 0)))
                    If GetGripperHeight < MIN_THUMB_SIZE Then
                        GetGripperHeight = MIN_THUMB_SIZE
                    End If
            End Select

        Catch ex As Exception

            '出现错误则不处理
        End Try

    End Function

    ''' <summary>
    ''' Moves the value down by alStep, clamped at the minimum, and returns True only if it changed.
    ''' On a change it repositions the thumb, repaints and raises ValueChanged; bForceRedraw
    ''' repaints even without a change. Example: value 3, step 10, minimum 0 gives 0 and True; a
    ''' second call at 0 returns False, which stops auto-repeat.
    ''' </summary>
    Private Function OnCheckChangeValue(ByVal alStep As Integer, Optional ByVal bForceRedraw As Boolean = False) As Boolean
        Dim lCurValue As Integer

        lCurValue = m_lValue

        m_lValue = m_lValue - alStep

        If m_lValue < m_lMinimum Then
            m_lValue = m_lMinimum
        End If

        If m_lValue <> lCurValue Then

            m_lThumbLeft = GetThumbPos()
            InitialGripper()

            OnCheckChangeValue = True
        End If

        If OnCheckChangeValue Or bForceRedraw Then
            Invalidate()

            If OnCheckChangeValue Then
                RaiseEvent ValueChanged()
            End If

        End If

    End Function

    ''' <summary>
    ''' Mirror of OnCheckChangeValue in the upward direction, clamped at the maximum, with the same
    ''' return value, repaint and event rules.
    ''' </summary>
    Private Function OnCheckChangeValue2(ByVal alStep As Integer, Optional ByVal bForceRedraw As Boolean = False) As Boolean
        Dim lCurValue As Integer
        lCurValue = m_lValue

        m_lValue = m_lValue + alStep

        If m_lValue > m_lMaximum Then
            m_lValue = m_lMaximum
        End If

        If m_lValue <> lCurValue Then

            m_lThumbLeft = GetThumbPos()
            InitialGripper()

            OnCheckChangeValue2 = True
        End If

        If OnCheckChangeValue2 Or bForceRedraw Then
            Invalidate()
            If OnCheckChangeValue2 Then
                RaiseEvent ValueChanged()
            End If

        End If

    End Function

    ''' <summary>
    ''' Maps the value linearly onto the travel, the space between the buttons minus the thumb
    ''' length, using Double division; the sum is rounded when assigned to the Integer result. The
    ''' minimum, or a single-value range, puts the thumb at the start and also avoids dividing by
    ''' zero. Example: travel 166 - 15 = 151 over 100 steps; value 20 gives 17 + 30.2, rounded to
    ''' 47.
    ''' </summary>
    Private Function GetThumbPos() As Integer
        Try
            Select Case m_Orientation

                Case sbOrientationCts.Vertical
                    GetThumbPos = rcCmdBtnLT.Bottom

                    If (m_lTrackCounts <> 1 And m_lValue <> m_lMinimum) Then
                        GetThumbPos = GetThumbPos + (((rcCmdBtnBR.Top - rcCmdBtnLT.Bottom - m_lThumbHeight)) / (m_lTrackCounts - 1) * (m_lValue - m_lMinimum))
                    End If

                Case sbOrientationCts.Horizontal
                    GetThumbPos = rcCmdBtnLT.Right

                    If (m_lTrackCounts <> 1 And m_lValue <> m_lMinimum) Then
                        GetThumbPos = GetThumbPos + (((rcCmdBtnBR.Left - rcCmdBtnLT.Right - m_lThumbHeight)) / (m_lTrackCounts - 1) * (m_lValue - m_lMinimum))
                    End If

            End Select

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Inverse of GetThumbPos: the thumb's offset as a fraction of the travel, scaled to the step
    ''' count and rounded to the nearest integer on assignment. Example: a thumb at 47 gives 30 /
    ''' 151 * 100 = 19.87, rounded to 20. When the travel is zero the quotient is not finite, its
    ''' conversion to Integer throws, and the catch leaves the minimum already assigned.
    ''' </summary>
    Private Function GetValue() As Integer
        Try
            Select Case m_Orientation

                Case sbOrientationCts.Vertical
                    GetValue = m_lMinimum

                    If (m_lTrackCounts <> 1) Then
                        GetValue = GetValue + ((m_lThumbLeft - rcCmdBtnLT.Bottom) / ((rcCmdBtnBR.Top - rcCmdBtnLT.Bottom - m_lThumbHeight)) * (m_lTrackCounts - 1))
                    End If

                Case sbOrientationCts.Horizontal
                    GetValue = m_lMinimum

                    If (m_lTrackCounts <> 1) Then
                        GetValue = GetValue + ((m_lThumbLeft - rcCmdBtnLT.Right) / ((rcCmdBtnBR.Left - rcCmdBtnLT.Right - m_lThumbHeight)) * (m_lTrackCounts - 1))
                    End If

            End Select

        Catch ex As Exception

        End Try
    End Function

    '获取Slider轨道上的鼠标按动类型
    Private Function GetMouseDownType(ByVal pt As Point) As Integer

        ' Returns the first part whose rectangle contains the point, checked in the order buttons,
        ' tracks, thumb, or 0 when none does. Zero-length buttons contain no point, so with
        ' ShowButtons off codes 1 and 2 never occur.
        Select Case True
            Case rcCmdBtnLT.Contains(pt)
                GetMouseDownType = 1

            Case rcCmdBtnBR.Contains(pt)
                GetMouseDownType = 2

            Case rcSliderLTTrack.Contains(pt)
                GetMouseDownType = 3

            Case rcSliderBRTrack.Contains(pt)
                GetMouseDownType = 4

            Case rcSlider.Contains(pt)
                GetMouseDownType = 5
        End Select

    End Function

    ''' <summary>
    ''' Unpacks client coordinates from a mouse message lParam: X in the low 16 bits, Y in the high
    ''' 16, each signed because positions left of or above the control are negative. X is
    ''' sign-extended by OR-ing with &amp;HFFFF8000, which is -32768 as an Integer literal, so a low
    ''' word of &amp;HFFFE becomes -2.
    ''' </summary>
    Private Sub GetMouseXY(ByVal lParam As Integer, ByRef pt As Point)
        If (lParam And &H8000) Then
            pt.X = &HFFFF8000 Or (lParam And &H7FFF)
        Else
            pt.X = lParam And &HFFFF
        End If

        ' For a negative lParam, Y is the truncating division minus one. Example: X 5 and Y -2
        ' pack to -131067; -131067 \ 65536 is -1, and minus one gives -2.
        If (lParam And &H80000000) Then
            pt.Y = (lParam \ &H10000) - 1
        Else
            pt.Y = lParam \ 65536
        End If

    End Sub

    ''' <summary>
    ''' Starts a timer on this control's window handle. Each expiry returns through WndProc as
    ''' WM_TIMER with lTimerID in wParam, where ProcessMsgWMTimer handles it.
    ''' </summary>
    Private Sub SetTimer(ByVal lTimerID As Integer, ByVal lElapse As Integer)
        modWin32API.SetTimer(Me.Handle.ToInt32, lTimerID, lElapse, 0)
    End Sub

    ''' <summary>
    ''' Stopping any timer also resets the hover hit code m_lCurMouseMoveType to 0.
    ''' </summary>
    Private Sub KillTimer(ByVal lTimerID As Integer)
        modWin32API.KillTimer(Me.Handle.ToInt32, lTimerID)
        m_lCurMouseMoveType = 0
    End Sub

    ''' <summary>
    ''' Paints one flat arrow button, with the background chosen by state. Normal is a button-face
    ''' fill with a shadow outline, Checked (used for hover) a shadow fill, and Pushed a black fill
    ''' with a colored outline; any other state draws nothing. The arrow is a triangle of
    ''' lSmallerCount one-pixel rows or columns, each two pixels longer than the last, dark on
    ''' Normal and white otherwise.
    ''' </summary>
    Private Sub DrawFlatScrollBarButton(ByRef g As Graphics, ByVal direction As System.Windows.Forms.ScrollButton, _
                                        ByVal state As System.Windows.Forms.ButtonState, ByVal rc As Rectangle)
        Dim lSmallerCount As Integer
        Dim dTriangleEdge As Integer
        Dim dTriangleLeftTopX As Integer
        Dim dTriangleLeftTopY As Integer
        Dim dTriangleCx As Integer
        Dim dTriangleCy As Integer
        Dim i As Integer

        'flat scroll bar check
        If direction = ScrollButton.Up Or direction = ScrollButton.Down Then
            ' Arrow size grows with the button length along the bar: up to 4 pixels gives no
            ' arrow, up to 7 one row, up to 11 two, up to 15 three, and anything longer four.
            If rc.Height <= 4 Then
                lSmallerCount = 0
            ElseIf rc.Height <= 7 Then
                lSmallerCount = 1
            ElseIf rc.Height <= 11 Then
                lSmallerCount = 2
            ElseIf rc.Height <= 15 Then
                lSmallerCount = 3
            Else
                lSmallerCount = 4
            End If

        Else
            'Horizontal
            If rc.Width <= 4 Then
                lSmallerCount = 0
            ElseIf rc.Width <= 7 Then
                lSmallerCount = 1
            ElseIf rc.Width <= 11 Then
                lSmallerCount = 2
            ElseIf rc.Width <= 15 Then
                lSmallerCount = 3
            Else
                lSmallerCount = 4
            End If
        End If

        Select Case state

            Case System.Windows.Forms.ButtonState.Normal
                g.FillRectangle(New SolidBrush(Color.FromKnownColor(KnownColor.ButtonFace)), rc)
                g.DrawRectangle(New Pen(Color.FromKnownColor(KnownColor.ButtonShadow)), New Rectangle(rc.Left, rc.Top, rc.Width - 1, rc.Height - 1))

                If lSmallerCount Then

                    Select Case direction

                        Case System.Windows.Forms.ScrollButton.Up
                            ' Starts at the centered tip, with the triangle centered vertically,
                            ' and each row steps one pixel out on both sides. Example: a 17-pixel
                            ' square with four rows starts at 8.5 and 6.5, rounded on assignment
                            ' to 8 and 6. That gives rows of width 1, 3, 5 and 7 at Y 6 to 9,
                            ' starting at X 8, 7, 6 and 5.
                            dTriangleLeftTopX = rc.Left + (rc.Width / 2)
                            dTriangleLeftTopY = rc.Top + (rc.Height - lSmallerCount) / 2
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.Black, New Rectangle(dTriangleLeftTopX, dTriangleLeftTopY, dTriangleEdge, 1))
                                dTriangleLeftTopX = dTriangleLeftTopX - 1
                                dTriangleLeftTopY = dTriangleLeftTopY + 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Down
                            ' Down starts at the bottom tip and grows upward, so the widest row
                            ' ends up on top.
                            dTriangleCx = rc.Left + (rc.Width / 2)
                            dTriangleCy = rc.Top + (rc.Height + lSmallerCount) / 2 - 1
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.Black, New Rectangle(dTriangleCx, dTriangleCy, dTriangleEdge, 1))
                                dTriangleCx = dTriangleCx - 1
                                dTriangleCy = dTriangleCy - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Left
                            ' Left and right draw columns instead of rows. The left arrow's tip
                            ' sits at the left and its columns widen to the right; the right
                            ' arrow's tip sits at the right and its columns widen leftward.
                            dTriangleLeftTopX = rc.Left + (rc.Width - lSmallerCount) / 2
                            dTriangleLeftTopY = rc.Top + (rc.Height / 2)
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.Black, New Rectangle(dTriangleLeftTopX, dTriangleLeftTopY, 1, dTriangleEdge))
                                dTriangleLeftTopX = dTriangleLeftTopX + 1
                                dTriangleLeftTopY = dTriangleLeftTopY - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Right
                            dTriangleCx = rc.Left + (rc.Width + lSmallerCount) / 2
                            dTriangleCy = rc.Top + (rc.Height / 2)
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.Black, New Rectangle(dTriangleCx, dTriangleCy, 1, dTriangleEdge))
                                dTriangleCx = dTriangleCx - 1
                                dTriangleCy = dTriangleCy - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next
                    End Select
                End If

            Case System.Windows.Forms.ButtonState.Checked
                g.FillRectangle(New SolidBrush(Color.FromKnownColor(KnownColor.ButtonShadow)), rc)
                If lSmallerCount Then

                    Select Case direction

                        Case System.Windows.Forms.ScrollButton.Up
                            dTriangleLeftTopX = rc.Left + (rc.Width / 2)
                            dTriangleLeftTopY = rc.Top + (rc.Height - lSmallerCount) / 2
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.White, New Rectangle(dTriangleLeftTopX, dTriangleLeftTopY, dTriangleEdge, 1))
                                dTriangleLeftTopX = dTriangleLeftTopX - 1
                                dTriangleLeftTopY = dTriangleLeftTopY + 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Down
                            dTriangleCx = rc.Left + (rc.Width / 2)
                            dTriangleCy = rc.Top + (rc.Height + lSmallerCount) / 2 - 1
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.White, New Rectangle(dTriangleCx, dTriangleCy, dTriangleEdge, 1))
                                dTriangleCx = dTriangleCx - 1
                                dTriangleCy = dTriangleCy - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Left
                            dTriangleLeftTopX = rc.Left + (rc.Width - lSmallerCount) / 2
                            dTriangleLeftTopY = rc.Top + (rc.Height / 2)
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.White, New Rectangle(dTriangleLeftTopX, dTriangleLeftTopY, 1, dTriangleEdge))
                                dTriangleLeftTopX = dTriangleLeftTopX + 1
                                dTriangleLeftTopY = dTriangleLeftTopY - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Right
                            dTriangleCx = rc.Left + (rc.Width + lSmallerCount) / 2
                            dTriangleCy = rc.Top + (rc.Height / 2)
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.White, New Rectangle(dTriangleCx, dTriangleCy, 1, dTriangleEdge))
                                dTriangleCx = dTriangleCx - 1
                                dTriangleCy = dTriangleCy - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next
                    End Select
                End If

            Case System.Windows.Forms.ButtonState.Pushed
                g.FillRectangle(Brushes.Black, rc)
                g.DrawRectangle(New Pen(Color.FromArgb(33, 87, 102)), New Rectangle(rc.Left, rc.Top, rc.Width - 1, rc.Height - 1))

                If lSmallerCount Then

                    Select Case direction

                        Case System.Windows.Forms.ScrollButton.Up
                            dTriangleLeftTopX = (rc.Left + ((rc.Width) / 2))
                            dTriangleLeftTopY = rc.Top + ((rc.Height - lSmallerCount) / 2)
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.White, New Rectangle(dTriangleLeftTopX, dTriangleLeftTopY, dTriangleEdge, 1))
                                dTriangleLeftTopX = dTriangleLeftTopX - 1
                                dTriangleLeftTopY = dTriangleLeftTopY + 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Down
                            dTriangleCx = rc.Left + ((rc.Width) / 2)
                            dTriangleCy = (rc.Top + ((rc.Height + lSmallerCount) / 2)) - 1
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.White, New Rectangle(dTriangleCx, dTriangleCy, dTriangleEdge, 1))
                                dTriangleCx = dTriangleCx - 1
                                dTriangleCy = dTriangleCy - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Left
                            dTriangleLeftTopX = rc.Left + ((rc.Width - lSmallerCount) / 2)
                            dTriangleLeftTopY = rc.Top + ((rc.Height) / 2)
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.White, New Rectangle(dTriangleLeftTopX, dTriangleLeftTopY, 1, dTriangleEdge))
                                dTriangleLeftTopX = dTriangleLeftTopX + 1
                                dTriangleLeftTopY = dTriangleLeftTopY - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next

                        Case System.Windows.Forms.ScrollButton.Right
                            dTriangleCx = rc.Left + ((rc.Width + lSmallerCount) / 2)
                            dTriangleCy = rc.Top + ((rc.Height) / 2)
                            dTriangleEdge = 1

                            For i = 1 To lSmallerCount
                                g.FillRectangle(Brushes.White, New Rectangle(dTriangleCx, dTriangleCy, 1, dTriangleEdge))
                                dTriangleCx = dTriangleCx - 1
                                dTriangleCy = dTriangleCy - 1
                                dTriangleEdge = dTriangleEdge + 2
                            Next
                    End Select
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Maps a part code and a state code to a scroll bar VisualStyleElement and draws its
    ''' background into rc with a new VisualStyleRenderer. Part 1 is an arrow with states 1 to 16 in
    ''' groups of four: up, down, left, right, each normal, hot, pressed and disabled. Parts 2 and 3
    ''' are the horizontal and vertical thumb, 4 to 7 the tracks, and 8 and 9 the grippers, which
    ''' ignore the state. Unknown codes draw nothing, and the result is always False.
    ''' </summary>
    Private Function DrawVisualThemedScrollBarButtonCh(ByVal e As System.Windows.Forms.PaintEventArgs, ByVal lPart As Integer, ByVal lState As Integer, ByVal rc As Rectangle) As Boolean
        Dim vsrVSh As System.Windows.Forms.VisualStyles.VisualStyleRenderer
        Dim vsrVse As System.Windows.Forms.VisualStyles.VisualStyleElement

        Select Case lPart

            '箭头按钮
            Case 1

                Select Case lState

                    Case 1 'Up button normal
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.UpNormal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 2 'Up button over
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.UpHot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 3 'Up button pressing
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.UpPressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 4 'up button, Disabled
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.UpDisabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 5 'Down button
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.DownNormal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 6
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.DownHot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 7
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.DownPressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 8
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.DownDisabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 9
                        'left button normal
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.LeftNormal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 10
                        'left button over
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.LeftHot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 11
                        'left button pressing
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.LeftPressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 12
                        'left button disabled
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.LeftDisabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 13
                        'right button normal
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.RightNormal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 14
                        'right button over
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.RightHot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 15
                        'right button pressing
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.RightPressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 16
                        'right button disabled
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ArrowButton.RightDisabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                End Select

            Case 7 ' upper vertical track

                Select Case lState
                    Case 1
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.UpperTrackVertical.Normal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 2
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.UpperTrackVertical.Hot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 3
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.UpperTrackVertical.Pressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 4
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.UpperTrackVertical.Disabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                End Select

            Case 6 ' lower vertical track
                Select Case lState
                    Case 1
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.LowerTrackVertical.Normal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 2
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.LowerTrackVertical.Hot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 3
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.LowerTrackVertical.Pressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 4
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.LowerTrackVertical.Disabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                End Select

            Case 5 ' left horizontal track
                Select Case lState
                    Case 1
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.LeftTrackHorizontal.Normal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 2
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.LeftTrackHorizontal.Hot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 3
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.LeftTrackHorizontal.Pressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 4
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.LeftTrackHorizontal.Disabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                End Select

            Case 4 ' right horizontal track
                Select Case lState
                    Case 1
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.RightTrackHorizontal.Normal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                    Case 2
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.RightTrackHorizontal.Hot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                    Case 3
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.RightTrackHorizontal.Pressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                    Case 4
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.RightTrackHorizontal.Disabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                End Select

            Case 2
                'Horizontal scroll bar slider
                Select Case lState
                    Case 1
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ThumbButtonHorizontal.Normal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                    Case 2
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ThumbButtonHorizontal.Hot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                    Case 3
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ThumbButtonHorizontal.Pressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                    Case 4
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ThumbButtonHorizontal.Disabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                End Select

            Case 3
                ' vertical scroll bar slider
                Select Case lState
                    Case 1
                        'the normal state.
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ThumbButtonVertical.Normal
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)
                    Case 2
                        'the hot state. The hot state is displayed when the mouse moves across the control.
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ThumbButtonVertical.Hot
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 3
                        'the pressed state. The pressed state is displayed when the mouse presses, or drags, the thumb.
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ThumbButtonVertical.Pressed
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                    Case 4
                        'the disabled state.
                        vsrVse = VisualStyles.VisualStyleElement.ScrollBar.ThumbButtonVertical.Disabled
                        vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                        vsrVSh.DrawBackground(e.Graphics, rc)

                End Select

            Case 8
                'the horizontal gripper icon
                vsrVse = VisualStyles.VisualStyleElement.ScrollBar.GripperHorizontal.Normal
                vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                vsrVSh.DrawBackground(e.Graphics, rc)

            Case 9
                ' the vertical gripper icon
                vsrVse = VisualStyles.VisualStyleElement.ScrollBar.GripperVertical.Normal
                vsrVSh = New VisualStyles.VisualStyleRenderer(vsrVse)

                vsrVSh.DrawBackground(e.Graphics, rc)

        End Select

        Return False

    End Function

    ''' <summary>
    ''' Builds a new 2 by 2 bitmap with the fixed RGB color on one diagonal and white on the other.
    ''' It returns it as a texture brush, which tiles it into a one-pixel checkerboard. A fresh
    ''' bitmap and brush are made on every call.
    ''' </summary>
    Private Function bsh_InactiveCaption() As TextureBrush
        Dim Image As Bitmap = New Bitmap(2, 2, CreateGraphics)
        Image.SetPixel(0, 0, Color.FromArgb(236, 233, 216))
        Image.SetPixel(1, 0, Color.White)
        Image.SetPixel(0, 1, Color.White)
        Image.SetPixel(1, 1, Color.FromArgb(236, 233, 216))
        Return New TextureBrush(Image)
    End Function

    ''' <summary>
    ''' Only invalidates, so the repaint happens on the next paint cycle rather than immediately, as
    ''' the base Refresh would do.
    ''' </summary>
    Public Overrides Sub Refresh()
        Invalidate()
    End Sub

    ''' <summary>
    ''' Shadows the base property to add a repaint, because the classic, flat and themed styles each
    ''' pick a disabled look from MyBase.Enabled.
    ''' </summary>
    Public Shadows Property Enabled() As Boolean
        Get
            Enabled = MyBase.Enabled
        End Get

        Set(ByVal Value As Boolean)
            MyBase.Enabled = Value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Setting the maximum below the minimum moves the minimum down with it. The value, LargeChange
    ''' and SmallChange are then pulled into the new range and the thumb is rebuilt. Example:
    ''' minimum 0, value 50, LargeChange 10 and a new maximum of 5 give 6 values, value 5 and
    ''' LargeChange 6. Clamping the value here raises no ValueChanged.
    ''' </summary>
    Public Property Maxinum() As Integer
        Get
            Maxinum = m_lMaximum
        End Get
        Set(ByVal Value As Integer)
            If Value < m_lMinimum Then
                m_lMinimum = Value
            End If

            m_lMaximum = Value

            m_lTrackCounts = (m_lMaximum - m_lMinimum) + 1

            If m_lValue > m_lMaximum Then
                m_lValue = m_lMaximum
            End If

            If m_lLargeChange > ((m_lMaximum - m_lMinimum) + 1) Then
                m_lLargeChange = ((m_lMaximum - m_lMinimum) + 1)
            End If
            If m_lSmallChange > m_lLargeChange Then
                m_lSmallChange = m_lLargeChange
            End If

            m_lThumbHeight = GetGripperHeight()
            m_lThumbLeft = GetThumbPos()
            InitialGripper()
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Mirror of Maxinum: a minimum above the maximum raises the maximum with it, the value is
    ''' pulled up to the minimum without ValueChanged, and the step sizes and thumb are recomputed.
    ''' </summary>
    Public Property Mininum() As Integer
        Get
            Mininum = m_lMinimum
        End Get
        Set(ByVal Value As Integer)
            If Value > m_lMaximum Then
                m_lMaximum = Value
            End If

            m_lMinimum = Value

            m_lTrackCounts = (m_lMaximum - m_lMinimum) + 1

            If m_lValue < m_lMinimum Then
                m_lValue = m_lMinimum
            End If

            If m_lLargeChange > ((m_lMaximum - m_lMinimum) + 1) Then
                m_lLargeChange = ((m_lMaximum - m_lMinimum) + 1)
            End If
            If m_lSmallChange > m_lLargeChange Then
                m_lSmallChange = m_lLargeChange
            End If

            m_lThumbHeight = GetGripperHeight()
            m_lThumbLeft = GetThumbPos()
            InitialGripper()
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' The getter clamps again, so callers always get a value inside the range.
    ''' </summary>
    Public Property Value() As Integer
        Get
            If m_lValue < m_lMinimum Then
                Value = m_lMinimum
            ElseIf m_lValue > m_lMaximum Then
                Value = m_lMaximum
            Else
                Value = m_lValue
            End If
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range input is clamped rather than rejected. The thumb is repositioned and
            ' repainted on every set, but ValueChanged fires only when the stored value actually
            ' changes, and Scroll is never raised here.
            If Value < m_lMinimum Then
                Value = m_lMinimum
            ElseIf Value > m_lMaximum Then
                Value = m_lMaximum
            End If

            Dim lCurValue As Integer

            lCurValue = m_lValue

            m_lValue = Value
            m_lThumbLeft = GetThumbPos()
            InitialGripper()
            Invalidate()

            If m_lValue <> lCurValue Then
                RaiseEvent ValueChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clamped to 1 through LargeChange; it is the step for arrow presses and their auto-repeat.
    ''' </summary>
    Public Property SmallChange() As Integer
        Get
            SmallChange = m_lSmallChange
        End Get
        Set(ByVal Value As Integer)

            If Value < 1 Then
                Value = 1
            End If

            If Value > m_lLargeChange Then
                Value = m_lLargeChange
            End If

            m_lSmallChange = Value

            m_lThumbHeight = GetGripperHeight()
            m_lThumbLeft = GetThumbPos()
            InitialGripper()
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Clamped to 1 through the number of values, and SmallChange is pulled down to it. It sets
    ''' both the page step and the thumb length: with 166 pixels and 101 values, LargeChange 25
    ''' gives 5 pages and a 33-pixel thumb.
    ''' </summary>
    Public Property LargeChange() As Integer
        Get
            LargeChange = m_lLargeChange
        End Get
        Set(ByVal dataIn As Integer)
            If dataIn < 1 Then
                dataIn = 1
            End If

            If dataIn > (m_lMaximum - m_lMinimum) + 1 Then
                dataIn = (m_lMaximum - m_lMinimum) + 1
            End If
            If m_lSmallChange > dataIn Then m_lSmallChange = dataIn

            m_lLargeChange = dataIn

            m_lThumbHeight = GetGripperHeight()
            m_lThumbLeft = GetThumbPos()
            InitialGripper()
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Milliseconds between a press and the start of auto-repeat, floored at 0. It is read when the
    ''' delay timer starts, so a change applies from the next press.
    ''' </summary>
    Public Property ChangeDelay() As Integer
        Get
            ChangeDelay = m_mlCDFRate
        End Get
        Set(ByVal dataIn As Integer)
            If dataIn < MIN_CHANGE_DELAY Then
                dataIn = MIN_CHANGE_DELAY
            End If

            m_mlCDFRate = dataIn
        End Set
    End Property

    ''' <summary>
    ''' Auto-repeat interval in milliseconds, raised to at least 25. It is read when the delay timer
    ''' hands over to the repeat timer.
    ''' </summary>
    Public Property ChangeFrequency() As Integer
        Get
            ChangeFrequency = m_mlCDNFRate
        End Get

        Set(ByVal Value As Integer)
            If Value < MIN_CHANGE_FREQUENCY Then
                Value = MIN_CHANGE_FREQUENCY
            End If
            m_mlCDNFRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Values outside the enum are clamped to its ends. The whole layout is rebuilt, because
    ''' thickness and length swap.
    ''' </summary>
    Public Property Orientation() As sbOrientationCts
        Get
            Orientation = m_Orientation
        End Get
        Set(ByVal Value As sbOrientationCts)
            If Value < 0 Then
                Value = sbOrientationCts.Vertical
            ElseIf Value > sbOrientationCts.Horizontal Then
                Value = sbOrientationCts.Horizontal
            End If
            m_Orientation = Value
            OnResize1()
        End Set
    End Property

    ''' <summary>
    ''' Clamped into the enum range. Only a repaint follows, since the layout does not depend on the
    ''' style.
    ''' </summary>
    Public Property VisualStyle() As sbStyleCts
        Get
            VisualStyle = m_Style
        End Get
        Set(ByVal Value As sbStyleCts)

            If Value < 0 Then
                Value = sbStyleCts.scrClassic
            ElseIf Value > sbStyleCts.scrCustomDraw Then
                Value = sbStyleCts.scrCustomDraw
            End If

            m_Style = Value

            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the layout, since the button length, and with it the track and thumb, depends on
    ''' this flag.
    ''' </summary>
    Public Property ShowButtons() As Boolean
        Get
            ShowButtons = m_ShowButtons
        End Get

        Set(ByVal Value As Boolean)
            m_ShowButtons = Value
            OnResize1()
        End Set
    End Property

End Class
