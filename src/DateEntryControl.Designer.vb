<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DateEntryControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DateEntryControl))
        Me.DropButton = New System.Windows.Forms.PictureBox()
        Me.RepeatTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FirstSeparatorLabel = New System.Windows.Forms.Label()
        Me.SecondSeparatorLabel = New System.Windows.Forms.Label()
        Me.TimeSeparatorLabel = New System.Windows.Forms.Label()
        Me.SecondsSeparatorLabel = New System.Windows.Forms.Label()
        Me.SecondsBox = New RenteTia.MaskedTextInput()
        Me.MinuteBox = New RenteTia.MaskedTextInput()
        Me.HourBox = New RenteTia.MaskedTextInput()
        Me.ThirdSegmentBox = New RenteTia.MaskedTextInput()
        Me.SecondSegmentBox = New RenteTia.MaskedTextInput()
        Me.FirstSegmentBox = New RenteTia.MaskedTextInput()
        Me.DownSpinButton = New System.Windows.Forms.PictureBox()
        Me.UpSpinButton = New System.Windows.Forms.PictureBox()
        Me.CalendarPopup = New System.Windows.Forms.PictureBox()
        Me.HighlightBox = New System.Windows.Forms.PictureBox()
        CType(Me.DropButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DownSpinButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UpSpinButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CalendarPopup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HighlightBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DropButton
        '
        Me.DropButton.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.DropButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.DropButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DropButton.Location = New System.Drawing.Point(257, 7)
        Me.DropButton.Name = "DropButton"
        Me.DropButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DropButton.Size = New System.Drawing.Size(17, 26)
        Me.DropButton.TabIndex = 22
        Me.DropButton.TabStop = False
        '
        'RepeatTimer
        '
        Me.RepeatTimer.Interval = 150
        '
        'FirstSeparatorLabel
        '
        Me.FirstSeparatorLabel.Location = New System.Drawing.Point(48, 15)
        Me.FirstSeparatorLabel.Name = "FirstSeparatorLabel"
        Me.FirstSeparatorLabel.Size = New System.Drawing.Size(10, 11)
        Me.FirstSeparatorLabel.TabIndex = 28
        Me.FirstSeparatorLabel.Text = "-"
        '
        'SecondSeparatorLabel
        '
        Me.SecondSeparatorLabel.Location = New System.Drawing.Point(97, 14)
        Me.SecondSeparatorLabel.Name = "SecondSeparatorLabel"
        Me.SecondSeparatorLabel.Size = New System.Drawing.Size(10, 13)
        Me.SecondSeparatorLabel.TabIndex = 29
        Me.SecondSeparatorLabel.Text = "-"
        '
        'TimeSeparatorLabel
        '
        Me.TimeSeparatorLabel.Location = New System.Drawing.Point(172, 13)
        Me.TimeSeparatorLabel.Name = "TimeSeparatorLabel"
        Me.TimeSeparatorLabel.Size = New System.Drawing.Size(10, 14)
        Me.TimeSeparatorLabel.TabIndex = 30
        Me.TimeSeparatorLabel.Text = ":"
        '
        'SecondsSeparatorLabel
        '
        Me.SecondsSeparatorLabel.Location = New System.Drawing.Point(210, 14)
        Me.SecondsSeparatorLabel.Name = "SecondsSeparatorLabel"
        Me.SecondsSeparatorLabel.Size = New System.Drawing.Size(10, 13)
        Me.SecondsSeparatorLabel.TabIndex = 31
        Me.SecondsSeparatorLabel.Text = ":"
        '
        'SecondsBox
        '
        Me.SecondsBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SecondsBox.DecimalLength = -1
        Me.SecondsBox.EditMask = RenteTia.EditMask.Any
        Me.SecondsBox.KeyFromGrid = False
        Me.SecondsBox.Location = New System.Drawing.Point(225, 13)
        Me.SecondsBox.Name = "SecondsBox"
        Me.SecondsBox.ShowContextMenu = True
        Me.SecondsBox.Size = New System.Drawing.Size(27, 14)
        Me.SecondsBox.TabIndex = 6
        '
        'MinuteBox
        '
        Me.MinuteBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.MinuteBox.DecimalLength = -1
        Me.MinuteBox.EditMask = RenteTia.EditMask.Any
        Me.MinuteBox.KeyFromGrid = False
        Me.MinuteBox.Location = New System.Drawing.Point(182, 13)
        Me.MinuteBox.Name = "MinuteBox"
        Me.MinuteBox.ShowContextMenu = True
        Me.MinuteBox.Size = New System.Drawing.Size(27, 14)
        Me.MinuteBox.TabIndex = 5
        '
        'HourBox
        '
        Me.HourBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.HourBox.DecimalLength = -1
        Me.HourBox.EditMask = RenteTia.EditMask.Any
        Me.HourBox.KeyFromGrid = False
        Me.HourBox.Location = New System.Drawing.Point(139, 13)
        Me.HourBox.Name = "HourBox"
        Me.HourBox.ShowContextMenu = True
        Me.HourBox.Size = New System.Drawing.Size(27, 14)
        Me.HourBox.TabIndex = 4
        '
        'ThirdSegmentBox
        '
        Me.ThirdSegmentBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ThirdSegmentBox.DecimalLength = -1
        Me.ThirdSegmentBox.EditMask = RenteTia.EditMask.Any
        Me.ThirdSegmentBox.KeyFromGrid = False
        Me.ThirdSegmentBox.Location = New System.Drawing.Point(107, 13)
        Me.ThirdSegmentBox.Name = "ThirdSegmentBox"
        Me.ThirdSegmentBox.ShowContextMenu = True
        Me.ThirdSegmentBox.Size = New System.Drawing.Size(27, 14)
        Me.ThirdSegmentBox.TabIndex = 3
        '
        'SecondSegmentBox
        '
        Me.SecondSegmentBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.SecondSegmentBox.DecimalLength = -1
        Me.SecondSegmentBox.EditMask = RenteTia.EditMask.Any
        Me.SecondSegmentBox.KeyFromGrid = False
        Me.SecondSegmentBox.Location = New System.Drawing.Point(64, 13)
        Me.SecondSegmentBox.Name = "SecondSegmentBox"
        Me.SecondSegmentBox.ShowContextMenu = True
        Me.SecondSegmentBox.Size = New System.Drawing.Size(27, 14)
        Me.SecondSegmentBox.TabIndex = 2
        '
        'FirstSegmentBox
        '
        Me.FirstSegmentBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FirstSegmentBox.DecimalLength = -1
        Me.FirstSegmentBox.EditMask = RenteTia.EditMask.Any
        Me.FirstSegmentBox.KeyFromGrid = False
        Me.FirstSegmentBox.Location = New System.Drawing.Point(6, 13)
        Me.FirstSegmentBox.Name = "FirstSegmentBox"
        Me.FirstSegmentBox.ShowContextMenu = True
        Me.FirstSegmentBox.Size = New System.Drawing.Size(42, 14)
        Me.FirstSegmentBox.TabIndex = 1
        '
        'DownSpinButton
        '
        Me.DownSpinButton.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.DownSpinButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.DownSpinButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DownSpinButton.Location = New System.Drawing.Point(280, 23)
        Me.DownSpinButton.Name = "DownSpinButton"
        Me.DownSpinButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.DownSpinButton.Size = New System.Drawing.Size(17, 10)
        Me.DownSpinButton.TabIndex = 33
        Me.DownSpinButton.TabStop = False
        '
        'UpSpinButton
        '
        Me.UpSpinButton.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.UpSpinButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.UpSpinButton.ForeColor = System.Drawing.SystemColors.WindowText
        Me.UpSpinButton.Location = New System.Drawing.Point(280, 7)
        Me.UpSpinButton.Name = "UpSpinButton"
        Me.UpSpinButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.UpSpinButton.Size = New System.Drawing.Size(17, 10)
        Me.UpSpinButton.TabIndex = 32
        Me.UpSpinButton.TabStop = False
        '
        'CalendarPopup
        '
        Me.CalendarPopup.BackColor = System.Drawing.Color.White
        Me.CalendarPopup.Location = New System.Drawing.Point(12, 57)
        Me.CalendarPopup.Name = "CalendarPopup"
        Me.CalendarPopup.Size = New System.Drawing.Size(170, 169)
        Me.CalendarPopup.TabIndex = 34
        Me.CalendarPopup.TabStop = False
        Me.CalendarPopup.Visible = False
        '
        'HighlightBox
        '
        Me.HighlightBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.HighlightBox.Image = CType(resources.GetObject("HighlightBox.Image"), System.Drawing.Image)
        Me.HighlightBox.Location = New System.Drawing.Point(25, 200)
        Me.HighlightBox.Name = "HighlightBox"
        Me.HighlightBox.Size = New System.Drawing.Size(23, 15)
        Me.HighlightBox.TabIndex = 35
        Me.HighlightBox.TabStop = False
        Me.HighlightBox.Visible = False
        '
        'DateEntryControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.HighlightBox)
        Me.Controls.Add(Me.CalendarPopup)
        Me.Controls.Add(Me.DownSpinButton)
        Me.Controls.Add(Me.UpSpinButton)
        Me.Controls.Add(Me.DropButton)
        Me.Controls.Add(Me.SecondsSeparatorLabel)
        Me.Controls.Add(Me.TimeSeparatorLabel)
        Me.Controls.Add(Me.SecondSeparatorLabel)
        Me.Controls.Add(Me.FirstSeparatorLabel)
        Me.Controls.Add(Me.SecondsBox)
        Me.Controls.Add(Me.MinuteBox)
        Me.Controls.Add(Me.HourBox)
        Me.Controls.Add(Me.ThirdSegmentBox)
        Me.Controls.Add(Me.SecondSegmentBox)
        Me.Controls.Add(Me.FirstSegmentBox)
        Me.DoubleBuffered = True
        Me.Name = "DateEntryControl"
        Me.Size = New System.Drawing.Size(308, 279)
        CType(Me.DropButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DownSpinButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UpSpinButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CalendarPopup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HighlightBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DropButton As System.Windows.Forms.PictureBox
    Friend WithEvents RepeatTimer As System.Windows.Forms.Timer
    Friend WithEvents FirstSegmentBox As RenteTia.MaskedTextInput
    Friend WithEvents SecondSegmentBox As RenteTia.MaskedTextInput
    Friend WithEvents ThirdSegmentBox As RenteTia.MaskedTextInput
    Friend WithEvents HourBox As RenteTia.MaskedTextInput
    Friend WithEvents MinuteBox As RenteTia.MaskedTextInput
    Friend WithEvents SecondsBox As RenteTia.MaskedTextInput
    Friend WithEvents FirstSeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents SecondSeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents TimeSeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents SecondsSeparatorLabel As System.Windows.Forms.Label
    Friend WithEvents DownSpinButton As System.Windows.Forms.PictureBox
    Friend WithEvents UpSpinButton As System.Windows.Forms.PictureBox
    Friend WithEvents CalendarPopup As System.Windows.Forms.PictureBox
    Friend WithEvents HighlightBox As System.Windows.Forms.PictureBox

End Class
