' Wraps a borderless inner edit box and an 18-pixel button in one user control, with the edit box
' on the left and the button flush against the right edge. Key and text events of the edit box are
' re-raised as the control's own events, and a mouse press on the button raises ButtonClick. Most
' properties pass straight through to the edit box, so the control keeps no copy of text, colors
' or selection. PressedStatus is the only state the control keeps itself: the button's mouse
' handlers set it, and the paint handler uses it to pick the button face. AdjustControl redoes the
' layout after a resize, a font change or a change of WrapText.
Imports System.ComponentModel

Friend Class MaskedInputBox
    Inherits UserControl
#Region "Private Members"
    ''' <summary>
    ''' Only the button's mouse handlers set this, and only BrowseButton_Paint reads it. Normal
    ''' means the pointer is outside the button, Checked means it is hovering (drawn as Hot), and
    ''' Pushed means the button is held down.
    ''' </summary>
    Private PressedStatus As ButtonState
#End Region

#Region "InternalEvents"
    ''' <summary>
    ''' Clicks on the control's own surface, such as the padding left of the edit box, move focus
    ''' into the edit box.
    ''' </summary>
    Private Sub MaskedInputBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        Me.EditBox.Focus()
    End Sub

    ''' <summary>
    ''' The edit box is passed on as sender, so handlers of the control's events receive the inner
    ''' control, not this one.
    ''' </summary>
    Private Sub EditBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EditBox.KeyDown
        RaiseEvent KeyDown(sender, e)
    End Sub

    Private Sub EditBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EditBox.KeyPress
        RaiseEvent KeyPress(sender, e)
    End Sub

    Private Sub EditBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EditBox.KeyUp
        RaiseEvent KeyUp(sender, e)
    End Sub

    Private Sub EditBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditBox.TextChanged
        RaiseEvent TextChanged(sender, e)
    End Sub

    ''' <summary>
    ''' ButtonClick fires on mouse down rather than on a full click, so it is raised before release
    ''' and for any mouse button. Focus returns to the edit box first, so typing carries on there.
    ''' </summary>
    Private Sub BrowseButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BrowseButton.MouseDown
        PressedStatus = ButtonState.Pushed
        BrowseButton.Invalidate()
        Me.EditBox.Focus()
        RaiseEvent ButtonClick(sender, e)
    End Sub

    Private Sub BrowseButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.MouseEnter
        PressedStatus = ButtonState.Checked
        BrowseButton.Invalidate()
    End Sub

    Private Sub BrowseButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseButton.MouseLeave
        PressedStatus = ButtonState.Normal
        BrowseButton.Invalidate()
    End Sub

    ''' <summary>
    ''' After release the pointer is still over the button, so the state goes back to the hover face
    ''' rather than to Normal.
    ''' </summary>
    Private Sub BrowseButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BrowseButton.MouseUp
        PressedStatus = ButtonState.Checked
        BrowseButton.Invalidate()
    End Sub

    ''' <summary>
    ''' With visual styles, a themed push button is drawn over a white background. Without them
    ''' there are only two colors, so the hover and pressed states look the same.
    ''' </summary>
    Private Sub BrowseButton_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles BrowseButton.Paint
        If VisualStyles.VisualStyleRenderer.IsSupported Then
            e.Graphics.Clear(Color.White)
            Dim renderer As VisualStyles.VisualStyleRenderer, PB As VisualStyles.VisualStyleElement

            If Me.PressedStatus = ButtonState.Normal Then
                PB = VisualStyles.VisualStyleElement.Button.PushButton.Normal
            ElseIf (Me.PressedStatus = ButtonState.Pushed) Then
                PB = VisualStyles.VisualStyleElement.Button.PushButton.Pressed
            Else
                PB = VisualStyles.VisualStyleElement.Button.PushButton.Hot
            End If

            renderer = New VisualStyles.VisualStyleRenderer(PB)
            renderer.DrawBackground(e.Graphics, BrowseButton.ClientRectangle)

        Else
            If Me.PressedStatus = ButtonState.Normal Then
                e.Graphics.Clear(SystemColors.ButtonFace)
            Else
                e.Graphics.Clear(SystemColors.ButtonShadow)
            End If
        End If

        Dim x As Integer
        Dim y As Integer
        ' This centres a 16-pixel image. With the 18-pixel width set by AdjustControl, x = (18 -
        ' 16) / 2 = 1. CInt rounds half to even, so a height of 23 gives (23 - 16) / 2 = 3.5,
        ' which becomes 4.
        x = CInt((Me.BrowseButton.Width - 16) / 2)
        y = CInt((Me.BrowseButton.Height - 16) / 2)

        ' The centring offset assumes a 16 by 16 image, and the image is drawn at its own size
        ' rather than scaled to the button.
        e.Graphics.DrawImage(Me.BrowseButton.Image, x, y)

    End Sub
#End Region

#Region "Custom Events"
    Public Event KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Public Event KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Public Event TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event ButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Custom Methods"
    ''' <summary>
    ''' PressedStatus starts as Normal so that the first paint shows the face for a pointer that is
    ''' not hovering.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Me.EditBox.BorderStyle = BorderStyle.None
        Me.PressedStatus = ButtonState.Normal
    End Sub

    Protected Overrides Sub OnEnter(ByVal e As System.EventArgs)
        'giro il focus direttamente alla textbox:
        MyBase.OnEnter(e)
        Me.EditBox.Focus()
    End Sub

    ''' <summary>
    ''' This property is hidden from the designer's property grid and reads and writes the edit
    ''' box's selection directly, as do the next two.
    ''' </summary>
    <Browsable(False)> _
    Public Property SelectionStart() As Integer
        Get
            Return Me.EditBox.SelectionStart
        End Get
        Set(ByVal Value As Integer)
            Me.EditBox.SelectionStart = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property SelectionLength() As Integer
        Get
            Return Me.EditBox.SelectionLength
        End Get
        Set(ByVal Value As Integer)
            Me.EditBox.SelectionLength = Value
        End Set
    End Property

    <Browsable(False)> _
    Public Property SelectedText() As String
        Get
            Return Me.EditBox.SelectedText
        End Get
        Set(ByVal Value As String)
            Me.EditBox.SelectedText = Value
        End Set
    End Property

    ''' <summary>
    ''' WrapText maps to Multiline and changes the layout, so AdjustControl runs after each change:
    ''' a multiline edit box fills the full height, while a single-line one is centred vertically.
    ''' </summary>
    Public Property WrapText() As Boolean
        Get
            Return Me.EditBox.Multiline
        End Get
        Set(ByVal Value As Boolean)
            Me.EditBox.Multiline = Value
            AdjustControl()
        End Set
    End Property

    Public Property ShowContextMenu() As Boolean
        Get
            Return Me.EditBox.ShowContextMenu
        End Get
        Set(ByVal Value As Boolean)
            Me.EditBox.ShowContextMenu = Value
        End Set
    End Property

    Public Property KeyFromGrid() As Boolean
        Get
            Return Me.EditBox.KeyFromGrid
        End Get
        Set(ByVal Value As Boolean)
            Me.EditBox.KeyFromGrid = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the edit box's colors are read or written. The user control's own background is left
    ''' unchanged, so the padding and gaps around the edit box keep the base color.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return Me.EditBox.BackColor
        End Get
        Set(ByVal Value As Color)
            Me.EditBox.BackColor = Value
        End Set
    End Property

    Public Overrides Property ForeColor() As Color
        Get
            Return Me.EditBox.ForeColor
        End Get
        Set(ByVal Value As Color)
            Me.EditBox.ForeColor = Value
        End Set
    End Property

    Public Property EditMask() As EditMask
        Get
            Return Me.EditBox.EditMask
        End Get
        Set(ByVal Value As EditMask)
            Me.EditBox.EditMask = Value
        End Set
    End Property

    Public Property DecimalLength() As Int16
        Get
            Return Me.EditBox.DecimalLength
        End Get
        Set(ByVal Value As Int16)
            Me.EditBox.DecimalLength = Value
        End Set
    End Property

    Public Property DecimalSeparator() As String
        Get
            Return Me.EditBox.DecimalSeparator
        End Get
        Set(ByVal Value As String)
            Me.EditBox.DecimalSeparator = Value
        End Set
    End Property

    Public Property MaxLength() As Integer
        Get
            Return Me.EditBox.MaxLength
        End Get
        Set(ByVal Value As Integer)
            Me.EditBox.MaxLength = Value
        End Set
    End Property

    ''' <summary>
    ''' The attributes keep Text visible in the designer and serialized there, but the value is
    ''' stored only in the edit box.
    ''' </summary>
    <Browsable(True)> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return Me.EditBox.Text
        End Get
        Set(ByVal Value As String)
            Me.EditBox.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' The font size sets the left padding in AdjustControl, so the layout is redone after the base
    ''' class has applied the new font.
    ''' </summary>
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        AdjustControl()
    End Sub

    ''' <summary>
    ''' Read-only mode also switches the cursor to the arrow so the box no longer looks editable.
    ''' The button is not affected and still raises ButtonClick.
    ''' </summary>
    Public Property ButtonLocked() As Boolean
        Get
            Return Me.EditBox.ReadOnly
        End Get
        Set(ByVal Value As Boolean)
            Me.EditBox.ReadOnly = Value
            If Me.EditBox.ReadOnly = True Then
                Me.EditBox.Cursor = Cursors.Default
            Else
                Me.EditBox.Cursor = Cursors.IBeam
            End If
        End Set
    End Property

#End Region

#Region "Private Methods"

    Private Sub MaskedInputBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        AdjustControl()
    End Sub

    ''' <summary>
    ''' The button is 18 px wide, full height and at the right edge. The edit box starts after a
    ''' padding that depends on the font and takes the remaining width minus 2 px.
    ''' </summary>
    Private Sub AdjustControl()
        Me.BrowseButton.Width = 18
        Me.BrowseButton.Left = Me.Width - Me.BrowseButton.Width
        Me.BrowseButton.Top = 0
        Me.BrowseButton.Height = Me.Height

        ' CLng rounds the point size to a whole number, then it is integer-divided by 5 and added
        ' to 2. A 9 pt font gives 2 + 9 \ 5 = 3, 8.25 pt rounds to 8 and also gives 3, and 12 pt
        ' gives 4.
        Dim TextPadding As Integer = CInt(2L + CLng(Me.Font.SizeInPoints) \ 5L)
        Me.EditBox.Left = TextPadding
        ' For a control 100 px wide with padding 3, the width is 100 - 18 - 3 - 2 = 77. A control
        ' not wider than the button, padding and 2 px gives the edit box zero width instead of a
        ' negative one.
        If Me.Width > (Me.BrowseButton.Width + TextPadding + 2) Then
            Me.EditBox.Width = Me.Width - Me.BrowseButton.Width - TextPadding - 2
        Else
            Me.EditBox.Width = 0
        End If

        ' A single-line edit box keeps the height its font gives it and is centred. For example, a
        ' control 25 px high with an edit box 20 px high gives Top = CInt(2.5) = 2 under banker's
        ' rounding. A multiline box is stretched to the full height instead.
        If Me.EditBox.Multiline = False Then
            Me.EditBox.Top = CInt((Me.Height - Me.EditBox.Height) / 2)
        Else
            Me.EditBox.Top = 0
            Me.EditBox.Height = Me.Height
        End If

    End Sub

#End Region

End Class
