<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutForm
    Inherits System.Windows.Forms.Form

    'Form 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows 窗体设计器所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是 Windows 窗体设计器所必需的
    '可以使用 Windows 窗体设计器修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AboutForm))
        Me.HeaderPicture = New System.Windows.Forms.PictureBox()
        Me.LogoPicture = New System.Windows.Forms.PictureBox()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.SeparatorLabel = New System.Windows.Forms.Label()
        Me.HomePageLabel = New System.Windows.Forms.Label()
        Me.WebsiteLink = New System.Windows.Forms.Label()
        Me.CopyrightLabel = New System.Windows.Forms.Label()
        Me.BuyNowLink = New System.Windows.Forms.Label()
        Me.UnregisteredLabel = New System.Windows.Forms.Label()
        Me.EmailLink = New System.Windows.Forms.Label()
        Me.EmailLabel = New System.Windows.Forms.Label()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.LicenseLabel = New System.Windows.Forms.Label()
        CType(Me.HeaderPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'HeaderPicture
        '
        Me.HeaderPicture.Image = CType(resources.GetObject("bmh.Image"), System.Drawing.Image)
        Me.HeaderPicture.Location = New System.Drawing.Point(-16, 0)
        Me.HeaderPicture.Name = "HeaderPicture"
        Me.HeaderPicture.Size = New System.Drawing.Size(560, 65)
        Me.HeaderPicture.TabIndex = 29
        Me.HeaderPicture.TabStop = False
        '
        'LogoPicture
        '
        Me.LogoPicture.Image = CType(resources.GetObject("bmi.Image"), System.Drawing.Image)
        Me.LogoPicture.Location = New System.Drawing.Point(37, 68)
        Me.LogoPicture.Name = "LogoPicture"
        Me.LogoPicture.Size = New System.Drawing.Size(34, 31)
        Me.LogoPicture.TabIndex = 28
        Me.LogoPicture.TabStop = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkButton.Location = New System.Drawing.Point(355, 251)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkButton.Size = New System.Drawing.Size(85, 23)
        Me.OkButton.TabIndex = 23
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'SeparatorLabel
        '
        Me.SeparatorLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.SeparatorLabel.Location = New System.Drawing.Point(33, 223)
        Me.SeparatorLabel.Name = "SeparatorLabel"
        Me.SeparatorLabel.Size = New System.Drawing.Size(456, 1)
        Me.SeparatorLabel.TabIndex = 27
        '
        'HomePageLabel
        '
        Me.HomePageLabel.AutoSize = True
        Me.HomePageLabel.BackColor = System.Drawing.Color.Transparent
        Me.HomePageLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.HomePageLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HomePageLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HomePageLabel.Location = New System.Drawing.Point(107, 116)
        Me.HomePageLabel.Name = "HomePageLabel"
        Me.HomePageLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HomePageLabel.Size = New System.Drawing.Size(74, 16)
        Me.HomePageLabel.TabIndex = 25
        Me.HomePageLabel.Text = "HomePage:"
        '
        'WebsiteLink
        '
        Me.WebsiteLink.AutoSize = True
        Me.WebsiteLink.BackColor = System.Drawing.Color.Transparent
        Me.WebsiteLink.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WebsiteLink.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WebsiteLink.ForeColor = System.Drawing.Color.Blue
        Me.WebsiteLink.Location = New System.Drawing.Point(180, 116)
        Me.WebsiteLink.Name = "WebsiteLink"
        Me.WebsiteLink.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WebsiteLink.Size = New System.Drawing.Size(166, 16)
        Me.WebsiteLink.TabIndex = 24
        Me.WebsiteLink.Text = "http://www.gridcontrol.example"
        '
        'CopyrightLabel
        '
        Me.CopyrightLabel.AutoSize = True
        Me.CopyrightLabel.BackColor = System.Drawing.Color.Transparent
        Me.CopyrightLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CopyrightLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CopyrightLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CopyrightLabel.Location = New System.Drawing.Point(31, 226)
        Me.CopyrightLabel.Name = "CopyrightLabel"
        Me.CopyrightLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CopyrightLabel.Size = New System.Drawing.Size(243, 16)
        Me.CopyrightLabel.TabIndex = 22
        Me.CopyrightLabel.Text = "Copyright 2009-2014, SolvoTro Studio."
        '
        'BuyNowLink
        '
        Me.BuyNowLink.AutoSize = True
        Me.BuyNowLink.BackColor = System.Drawing.Color.Transparent
        Me.BuyNowLink.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BuyNowLink.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BuyNowLink.ForeColor = System.Drawing.Color.Blue
        Me.BuyNowLink.Location = New System.Drawing.Point(191, 199)
        Me.BuyNowLink.Name = "BuyNowLink"
        Me.BuyNowLink.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BuyNowLink.Size = New System.Drawing.Size(61, 16)
        Me.BuyNowLink.TabIndex = 21
        Me.BuyNowLink.Text = "buy Now!"
        '
        'UnregisteredLabel
        '
        Me.UnregisteredLabel.AutoSize = True
        Me.UnregisteredLabel.BackColor = System.Drawing.Color.Transparent
        Me.UnregisteredLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.UnregisteredLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UnregisteredLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UnregisteredLabel.Location = New System.Drawing.Point(107, 199)
        Me.UnregisteredLabel.Name = "UnregisteredLabel"
        Me.UnregisteredLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.UnregisteredLabel.Size = New System.Drawing.Size(85, 16)
        Me.UnregisteredLabel.TabIndex = 20
        Me.UnregisteredLabel.Text = "Unregistered,"
        '
        'EmailLink
        '
        Me.EmailLink.AutoSize = True
        Me.EmailLink.BackColor = System.Drawing.Color.Transparent
        Me.EmailLink.Cursor = System.Windows.Forms.Cursors.Hand
        Me.EmailLink.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmailLink.ForeColor = System.Drawing.Color.Blue
        Me.EmailLink.Location = New System.Drawing.Point(151, 138)
        Me.EmailLink.Name = "EmailLink"
        Me.EmailLink.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EmailLink.Size = New System.Drawing.Size(138, 16)
        Me.EmailLink.TabIndex = 19
        Me.EmailLink.Text = "support@gridcontrol.example"
        '
        'EmailLabel
        '
        Me.EmailLabel.AutoSize = True
        Me.EmailLabel.BackColor = System.Drawing.Color.Transparent
        Me.EmailLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.EmailLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmailLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.EmailLabel.Location = New System.Drawing.Point(107, 138)
        Me.EmailLabel.Name = "EmailLabel"
        Me.EmailLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.EmailLabel.Size = New System.Drawing.Size(44, 16)
        Me.EmailLabel.TabIndex = 18
        Me.EmailLabel.Text = "Email:"
        '
        'VersionLabel
        '
        Me.VersionLabel.AutoSize = True
        Me.VersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.VersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.VersionLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VersionLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.VersionLabel.Location = New System.Drawing.Point(107, 93)
        Me.VersionLabel.Name = "VersionLabel"
        Me.VersionLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.VersionLabel.Size = New System.Drawing.Size(117, 16)
        Me.VersionLabel.TabIndex = 17
        Me.VersionLabel.Text = "Version: 2.10.0119"
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TitleLabel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TitleLabel.Location = New System.Drawing.Point(105, 68)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TitleLabel.Size = New System.Drawing.Size(195, 19)
        Me.TitleLabel.TabIndex = 16
        Me.TitleLabel.Text = "RenteTia Control for .NET"
        '
        'LicenseLabel
        '
        Me.LicenseLabel.AutoSize = True
        Me.LicenseLabel.BackColor = System.Drawing.Color.Transparent
        Me.LicenseLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LicenseLabel.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LicenseLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LicenseLabel.Location = New System.Drawing.Point(107, 181)
        Me.LicenseLabel.Name = "LicenseLabel"
        Me.LicenseLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LicenseLabel.Size = New System.Drawing.Size(162, 16)
        Me.LicenseLabel.TabIndex = 30
        Me.LicenseLabel.Text = "This product is licensed to:"
        '
        'AboutForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(451, 283)
        Me.Controls.Add(Me.LicenseLabel)
        Me.Controls.Add(Me.HeaderPicture)
        Me.Controls.Add(Me.LogoPicture)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.SeparatorLabel)
        Me.Controls.Add(Me.HomePageLabel)
        Me.Controls.Add(Me.WebsiteLink)
        Me.Controls.Add(Me.CopyrightLabel)
        Me.Controls.Add(Me.BuyNowLink)
        Me.Controls.Add(Me.UnregisteredLabel)
        Me.Controls.Add(Me.EmailLink)
        Me.Controls.Add(Me.EmailLabel)
        Me.Controls.Add(Me.VersionLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "About"
        CType(Me.HeaderPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogoPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents HeaderPicture As System.Windows.Forms.PictureBox
    Friend WithEvents LogoPicture As System.Windows.Forms.PictureBox
    Public WithEvents OkButton As System.Windows.Forms.Button
    Public WithEvents SeparatorLabel As System.Windows.Forms.Label
    Public WithEvents HomePageLabel As System.Windows.Forms.Label
    Public WithEvents WebsiteLink As System.Windows.Forms.Label
    Public WithEvents CopyrightLabel As System.Windows.Forms.Label
    Public WithEvents BuyNowLink As System.Windows.Forms.Label
    Public WithEvents UnregisteredLabel As System.Windows.Forms.Label
    Public WithEvents EmailLink As System.Windows.Forms.Label
    Public WithEvents EmailLabel As System.Windows.Forms.Label
    Public WithEvents VersionLabel As System.Windows.Forms.Label
    Public WithEvents TitleLabel As System.Windows.Forms.Label
    Public WithEvents LicenseLabel As System.Windows.Forms.Label
End Class
