' Wraps an inner edit box in a user control and passes its text, selection, mask, colour and key
' settings straight through. Each property reads from or writes to the inner box, so the box holds
' all the state. Key and text-change events are re-raised from this control. Resizing, font
' changes and WrapText changes all call one layout routine that pads the box sideways and either
' centres it vertically or stretches it to full height.
Option Explicit On
Option Strict On
Option Infer On

Friend Class MaskedEditControl
    Inherits UserControl

#Region "Events"
    ''' <summary>
    ''' These events hide the base UserControl events. The handlers below pass the inner box's
    ''' sender on unchanged, so subscribers receive the edit box as sender, not this control.
    ''' </summary>
    Shadows Event KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    Shadows Event KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
    Shadows Event KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
    Shadows Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)

    Private Sub EditBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles EditBox.KeyDown
        RaiseEvent KeyDown(sender, e)
    End Sub
    Private Sub EditBox_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles EditBox.KeyPress
        RaiseEvent KeyPress(sender, e)
    End Sub
    Private Sub EditBox_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles EditBox.KeyUp
        RaiseEvent KeyUp(sender, e)
    End Sub
    Private Sub EditBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EditBox.TextChanged
        RaiseEvent TextChanged(sender, e)
    End Sub
#End Region

    Public Sub New()
        InitializeComponent()
        ' Setting this after InitializeComponent overrides any border set by the designer, so the
        ' box has no border inside the control.
        EditBox.BorderStyle = BorderStyle.None
    End Sub

    ''' <summary>
    ''' A click on the padding around the box, or entering the control, moves focus on to the box so
    ''' that typing always reaches it.
    ''' </summary>
    Private Sub MaskedEditControl_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        EditBox.Focus()
    End Sub
    Protected Overrides Sub OnEnter(ByVal e As EventArgs)
        MyBase.OnEnter(e)
        EditBox.Focus()
    End Sub

#Region "EditBox encapsulated"
    <System.ComponentModel.Browsable(False)>
    Public Property SelectionStart() As Integer
        Get
            Return EditBox.SelectionStart
        End Get
        Set(ByVal value As Integer)
            EditBox.SelectionStart = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    Public Property SelectionLength() As Integer
        Get
            Return EditBox.SelectionLength
        End Get
        Set(ByVal value As Integer)
            EditBox.SelectionLength = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)>
    Public Property SelectedText() As String
        Get
            Return EditBox.SelectedText
        End Get
        Set(ByVal value As String)
            EditBox.SelectedText = value
        End Set
    End Property
    Public Property WrapText() As Boolean
        Get
            Return EditBox.Multiline
        End Get
        Set(ByVal value As Boolean)
            EditBox.Multiline = value
            ' Multiline changes the vertical rule in LayoutEditBox, so the box is laid out again
            ' right away.
            LayoutEditBox()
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
    Public Property KeyFromGrid() As Boolean
        Get
            Return EditBox.KeyFromGrid
        End Get
        Set(ByVal value As Boolean)
            EditBox.KeyFromGrid = value
        End Set
    End Property
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return EditBox.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            EditBox.BackColor = value
        End Set
    End Property
    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            Return EditBox.ForeColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            EditBox.ForeColor = value
        End Set
    End Property
    Public Property EditMask() As EditMask
        Get
            Return EditBox.EditMask
        End Get
        Set(ByVal value As EditMask)
            EditBox.EditMask = value
        End Set
    End Property
    Public Property DecimalLength() As Int16
        Get
            Return EditBox.DecimalLength
        End Get
        Set(ByVal Value As Int16)
            EditBox.DecimalLength = Value
        End Set
    End Property
    Public Property DecimalSeparator() As String
        Get
            Return EditBox.DecimalSeparator
        End Get
        Set(ByVal Value As String)
            EditBox.DecimalSeparator = Value
        End Set
    End Property
    Public Property MaxLength() As Integer
        Get
            Return EditBox.MaxLength
        End Get
        Set(ByVal Value As Integer)
            EditBox.MaxLength = Value
        End Set
    End Property
    Public Property TextAlign() As HorizontalAlignment
        Get
            Return EditBox.TextAlign
        End Get
        Set(ByVal Value As HorizontalAlignment)
            EditBox.TextAlign = Value
        End Set
    End Property
    ''' <summary>
    ''' These attributes make Text show in the property grid and get saved by the designer, since
    ''' UserControl normally hides Text.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)>
    <System.ComponentModel.Browsable(True)>
    Public Overrides Property Text() As String
        Get
            Return EditBox.Text
        End Get
        Set(ByVal Value As String)
            EditBox.Text = Value
        End Set
    End Property
#End Region

#Region "Resizing"
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        LayoutEditBox()
    End Sub
    Private Sub MaskedEditControl_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
        LayoutEditBox()
    End Sub
    ''' <summary>
    ''' The side padding grows with font size. For 8.25pt, CLng rounds to 8, 8 \ 5 = 1, so xOffset
    ''' is 3. A 100-pixel-wide control then gives the box Left 3 and Width 94.
    ''' </summary>
    Private Sub LayoutEditBox()
        'Adjust dimensions of contained EditBox
        Dim xOffset As Integer = CInt(2 + CLng(Me.Font.SizeInPoints) \ 5)
        EditBox.Left = xOffset
        ' When the control is 2 * xOffset wide or narrower, Width is set to 0 so that it never
        ' goes negative.
        If Me.Width > (2 * xOffset) Then
            EditBox.Width = Me.Width - (2 * xOffset)
        Else
            EditBox.Width = 0
        End If
        If Not EditBox.Multiline Then
            ' A single-line box keeps its own height and is centred. With Height 20 and box height
            ' 13, 3.5 is rounded by CInt to 4. A multiline box instead fills the whole height from
            ' the top.
            EditBox.Top = CInt((Me.Height - EditBox.Height) / 2)
        Else
            EditBox.Top = 0
            EditBox.Height = Me.Height
        End If
    End Sub
#End Region
End Class
