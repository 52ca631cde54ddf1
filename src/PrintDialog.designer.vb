<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintDialog
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrintDialog))
        Me.CancelButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me.PrinterGroup = New System.Windows.Forms.GroupBox
        Me.PrinterComboBox = New System.Windows.Forms.ComboBox
        Me.NameLabel = New System.Windows.Forms.Label
        Me.StatusLabel = New System.Windows.Forms.Label
        Me.TypeLabel = New System.Windows.Forms.Label
        Me.WhereLabel = New System.Windows.Forms.Label
        Me.CommentLabel = New System.Windows.Forms.Label
        Me.StatusValueLabel = New System.Windows.Forms.Label
        Me.TypeValueLabel = New System.Windows.Forms.Label
        Me.WhereValueLabel = New System.Windows.Forms.Label
        Me.CommentValueLabel = New System.Windows.Forms.Label
        Me.RangeGroup = New System.Windows.Forms.GroupBox
        Me.AllRadio = New System.Windows.Forms.RadioButton
        Me.CurrentPageRadio = New System.Windows.Forms.RadioButton
        Me.PagesFromRadio = New System.Windows.Forms.RadioButton
        Me.FromPageTextBox = New System.Windows.Forms.TextBox
        Me.ToPageTextBox = New System.Windows.Forms.TextBox
        Me.RangeArrowLabel = New System.Windows.Forms.Label
        Me.CopiesGroup = New System.Windows.Forms.GroupBox
        Me.CopiesNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.CollateCheckBox = New System.Windows.Forms.CheckBox
        Me.CopiesLabel = New System.Windows.Forms.Label
        Me.PreviewPictureBox = New System.Windows.Forms.PictureBox
        Me.PrinterGroup.SuspendLayout()
        Me.RangeGroup.SuspendLayout()
        Me.CopiesGroup.SuspendLayout()
        CType(Me.CopiesNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelButton.Location = New System.Drawing.Point(361, 258)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelButton.Size = New System.Drawing.Size(89, 23)
        Me.CancelButton.TabIndex = 22
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkButton.Location = New System.Drawing.Point(263, 258)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkButton.Size = New System.Drawing.Size(89, 23)
        Me.OkButton.TabIndex = 21
        Me.OkButton.Text = "&Ok"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'PrinterGroup
        '
        Me.PrinterGroup.Controls.Add(Me.PrinterComboBox)
        Me.PrinterGroup.Controls.Add(Me.NameLabel)
        Me.PrinterGroup.Controls.Add(Me.StatusLabel)
        Me.PrinterGroup.Controls.Add(Me.TypeLabel)
        Me.PrinterGroup.Controls.Add(Me.WhereLabel)
        Me.PrinterGroup.Controls.Add(Me.CommentLabel)
        Me.PrinterGroup.Controls.Add(Me.StatusValueLabel)
        Me.PrinterGroup.Controls.Add(Me.TypeValueLabel)
        Me.PrinterGroup.Controls.Add(Me.WhereValueLabel)
        Me.PrinterGroup.Controls.Add(Me.CommentValueLabel)
        Me.PrinterGroup.Location = New System.Drawing.Point(7, 2)
        Me.PrinterGroup.Name = "PrinterGroup"
        Me.PrinterGroup.Size = New System.Drawing.Size(442, 133)
        Me.PrinterGroup.TabIndex = 26
        Me.PrinterGroup.TabStop = False
        Me.PrinterGroup.Text = "Printer"
        '
        'PrinterComboBox
        '
        Me.PrinterComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.PrinterComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrinterComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PrinterComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PrinterComboBox.Location = New System.Drawing.Point(73, 20)
        Me.PrinterComboBox.Name = "PrinterComboBox"
        Me.PrinterComboBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrinterComboBox.Size = New System.Drawing.Size(357, 20)
        Me.PrinterComboBox.TabIndex = 20
        '
        'NameLabel
        '
        Me.NameLabel.AutoSize = True
        Me.NameLabel.BackColor = System.Drawing.SystemColors.Control
        Me.NameLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.NameLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NameLabel.Location = New System.Drawing.Point(13, 24)
        Me.NameLabel.Name = "NameLabel"
        Me.NameLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NameLabel.Size = New System.Drawing.Size(35, 12)
        Me.NameLabel.TabIndex = 29
        Me.NameLabel.Text = "Name:"
        '
        'StatusLabel
        '
        Me.StatusLabel.AutoSize = True
        Me.StatusLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StatusLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StatusLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StatusLabel.Location = New System.Drawing.Point(13, 45)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusLabel.Size = New System.Drawing.Size(47, 12)
        Me.StatusLabel.TabIndex = 28
        Me.StatusLabel.Text = "Status:"
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.BackColor = System.Drawing.SystemColors.Control
        Me.TypeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TypeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TypeLabel.Location = New System.Drawing.Point(13, 66)
        Me.TypeLabel.Name = "TypeLabel"
        Me.TypeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TypeLabel.Size = New System.Drawing.Size(35, 12)
        Me.TypeLabel.TabIndex = 27
        Me.TypeLabel.Text = "Type:"
        '
        'WhereLabel
        '
        Me.WhereLabel.AutoSize = True
        Me.WhereLabel.BackColor = System.Drawing.SystemColors.Control
        Me.WhereLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.WhereLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.WhereLabel.Location = New System.Drawing.Point(13, 87)
        Me.WhereLabel.Name = "WhereLabel"
        Me.WhereLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WhereLabel.Size = New System.Drawing.Size(41, 12)
        Me.WhereLabel.TabIndex = 26
        Me.WhereLabel.Text = "Where:"
        '
        'CommentLabel
        '
        Me.CommentLabel.AutoSize = True
        Me.CommentLabel.BackColor = System.Drawing.SystemColors.Control
        Me.CommentLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommentLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommentLabel.Location = New System.Drawing.Point(13, 108)
        Me.CommentLabel.Name = "CommentLabel"
        Me.CommentLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommentLabel.Size = New System.Drawing.Size(53, 12)
        Me.CommentLabel.TabIndex = 25
        Me.CommentLabel.Text = "Comment:"
        '
        'StatusValueLabel
        '
        Me.StatusValueLabel.AutoSize = True
        Me.StatusValueLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StatusValueLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StatusValueLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StatusValueLabel.Location = New System.Drawing.Point(73, 45)
        Me.StatusValueLabel.Name = "StatusValueLabel"
        Me.StatusValueLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StatusValueLabel.Size = New System.Drawing.Size(35, 12)
        Me.StatusValueLabel.TabIndex = 24
        Me.StatusValueLabel.Text = "Ready"
        '
        'TypeValueLabel
        '
        Me.TypeValueLabel.AutoSize = True
        Me.TypeValueLabel.BackColor = System.Drawing.SystemColors.Control
        Me.TypeValueLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TypeValueLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TypeValueLabel.Location = New System.Drawing.Point(73, 66)
        Me.TypeValueLabel.Name = "TypeValueLabel"
        Me.TypeValueLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TypeValueLabel.Size = New System.Drawing.Size(29, 12)
        Me.TypeValueLabel.TabIndex = 23
        Me.TypeValueLabel.Text = "Type"
        '
        'WhereValueLabel
        '
        Me.WhereValueLabel.AutoSize = True
        Me.WhereValueLabel.BackColor = System.Drawing.SystemColors.Control
        Me.WhereValueLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.WhereValueLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.WhereValueLabel.Location = New System.Drawing.Point(73, 87)
        Me.WhereValueLabel.Name = "WhereValueLabel"
        Me.WhereValueLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WhereValueLabel.Size = New System.Drawing.Size(35, 12)
        Me.WhereValueLabel.TabIndex = 22
        Me.WhereValueLabel.Text = "Where"
        '
        'CommentValueLabel
        '
        Me.CommentValueLabel.AutoSize = True
        Me.CommentValueLabel.BackColor = System.Drawing.SystemColors.Control
        Me.CommentValueLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CommentValueLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CommentValueLabel.Location = New System.Drawing.Point(73, 108)
        Me.CommentValueLabel.Name = "CommentValueLabel"
        Me.CommentValueLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CommentValueLabel.Size = New System.Drawing.Size(47, 12)
        Me.CommentValueLabel.TabIndex = 21
        Me.CommentValueLabel.Text = "Comment"
        '
        'RangeGroup
        '
        Me.RangeGroup.Controls.Add(Me.AllRadio)
        Me.RangeGroup.Controls.Add(Me.CurrentPageRadio)
        Me.RangeGroup.Controls.Add(Me.PagesFromRadio)
        Me.RangeGroup.Controls.Add(Me.FromPageTextBox)
        Me.RangeGroup.Controls.Add(Me.ToPageTextBox)
        Me.RangeGroup.Controls.Add(Me.RangeArrowLabel)
        Me.RangeGroup.Location = New System.Drawing.Point(7, 141)
        Me.RangeGroup.Name = "RangeGroup"
        Me.RangeGroup.Size = New System.Drawing.Size(238, 106)
        Me.RangeGroup.TabIndex = 27
        Me.RangeGroup.TabStop = False
        Me.RangeGroup.Text = "Print range"
        '
        'AllRadio
        '
        Me.AllRadio.AutoSize = True
        Me.AllRadio.BackColor = System.Drawing.SystemColors.Control
        Me.AllRadio.Checked = True
        Me.AllRadio.Cursor = System.Windows.Forms.Cursors.Default
        Me.AllRadio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AllRadio.Location = New System.Drawing.Point(14, 20)
        Me.AllRadio.Name = "AllRadio"
        Me.AllRadio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AllRadio.Size = New System.Drawing.Size(41, 16)
        Me.AllRadio.TabIndex = 14
        Me.AllRadio.TabStop = True
        Me.AllRadio.Text = "All"
        Me.AllRadio.UseVisualStyleBackColor = False
        '
        'CurrentPageRadio
        '
        Me.CurrentPageRadio.AutoSize = True
        Me.CurrentPageRadio.BackColor = System.Drawing.SystemColors.Control
        Me.CurrentPageRadio.Cursor = System.Windows.Forms.Cursors.Default
        Me.CurrentPageRadio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CurrentPageRadio.Location = New System.Drawing.Point(14, 46)
        Me.CurrentPageRadio.Name = "CurrentPageRadio"
        Me.CurrentPageRadio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CurrentPageRadio.Size = New System.Drawing.Size(95, 16)
        Me.CurrentPageRadio.TabIndex = 12
        Me.CurrentPageRadio.TabStop = True
        Me.CurrentPageRadio.Text = "Current page"
        Me.CurrentPageRadio.UseVisualStyleBackColor = False
        '
        'PagesFromRadio
        '
        Me.PagesFromRadio.AutoSize = True
        Me.PagesFromRadio.BackColor = System.Drawing.SystemColors.Control
        Me.PagesFromRadio.Cursor = System.Windows.Forms.Cursors.Default
        Me.PagesFromRadio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PagesFromRadio.Location = New System.Drawing.Point(14, 71)
        Me.PagesFromRadio.Name = "PagesFromRadio"
        Me.PagesFromRadio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PagesFromRadio.Size = New System.Drawing.Size(89, 16)
        Me.PagesFromRadio.TabIndex = 11
        Me.PagesFromRadio.TabStop = True
        Me.PagesFromRadio.Text = "Pages from:"
        Me.PagesFromRadio.UseVisualStyleBackColor = False
        '
        'FromPageTextBox
        '
        Me.FromPageTextBox.AcceptsReturn = True
        Me.FromPageTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.FromPageTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FromPageTextBox.Enabled = False
        Me.FromPageTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FromPageTextBox.Location = New System.Drawing.Point(105, 71)
        Me.FromPageTextBox.MaxLength = 0
        Me.FromPageTextBox.Name = "FromPageTextBox"
        Me.FromPageTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FromPageTextBox.Size = New System.Drawing.Size(49, 21)
        Me.FromPageTextBox.TabIndex = 10
        Me.FromPageTextBox.Text = "1"
        '
        'ToPageTextBox
        '
        Me.ToPageTextBox.AcceptsReturn = True
        Me.ToPageTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.ToPageTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.ToPageTextBox.Enabled = False
        Me.ToPageTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ToPageTextBox.Location = New System.Drawing.Point(177, 71)
        Me.ToPageTextBox.MaxLength = 0
        Me.ToPageTextBox.Name = "ToPageTextBox"
        Me.ToPageTextBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ToPageTextBox.Size = New System.Drawing.Size(49, 21)
        Me.ToPageTextBox.TabIndex = 9
        Me.ToPageTextBox.Text = "1"
        '
        'RangeArrowLabel
        '
        Me.RangeArrowLabel.AutoSize = True
        Me.RangeArrowLabel.BackColor = System.Drawing.SystemColors.Control
        Me.RangeArrowLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.RangeArrowLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RangeArrowLabel.Location = New System.Drawing.Point(157, 75)
        Me.RangeArrowLabel.Name = "RangeArrowLabel"
        Me.RangeArrowLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RangeArrowLabel.Size = New System.Drawing.Size(17, 12)
        Me.RangeArrowLabel.TabIndex = 13
        Me.RangeArrowLabel.Text = "->"
        '
        'CopiesGroup
        '
        Me.CopiesGroup.Controls.Add(Me.CopiesNumericUpDown)
        Me.CopiesGroup.Controls.Add(Me.CollateCheckBox)
        Me.CopiesGroup.Controls.Add(Me.CopiesLabel)
        Me.CopiesGroup.Controls.Add(Me.PreviewPictureBox)
        Me.CopiesGroup.Location = New System.Drawing.Point(257, 141)
        Me.CopiesGroup.Name = "CopiesGroup"
        Me.CopiesGroup.Size = New System.Drawing.Size(193, 106)
        Me.CopiesGroup.TabIndex = 28
        Me.CopiesGroup.TabStop = False
        Me.CopiesGroup.Text = "Copies"
        '
        'CopiesNumericUpDown
        '
        Me.CopiesNumericUpDown.Location = New System.Drawing.Point(119, 17)
        Me.CopiesNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.CopiesNumericUpDown.Name = "CopiesNumericUpDown"
        Me.CopiesNumericUpDown.Size = New System.Drawing.Size(61, 21)
        Me.CopiesNumericUpDown.TabIndex = 30
        Me.CopiesNumericUpDown.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'CollateCheckBox
        '
        Me.CollateCheckBox.AutoSize = True
        Me.CollateCheckBox.BackColor = System.Drawing.SystemColors.Control
        Me.CollateCheckBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.CollateCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CollateCheckBox.Location = New System.Drawing.Point(119, 60)
        Me.CollateCheckBox.Name = "CollateCheckBox"
        Me.CollateCheckBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CollateCheckBox.Size = New System.Drawing.Size(66, 16)
        Me.CollateCheckBox.TabIndex = 25
        Me.CollateCheckBox.Text = "Collate"
        Me.CollateCheckBox.UseVisualStyleBackColor = False
        '
        'CopiesLabel
        '
        Me.CopiesLabel.AutoSize = True
        Me.CopiesLabel.BackColor = System.Drawing.SystemColors.Control
        Me.CopiesLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CopiesLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CopiesLabel.Location = New System.Drawing.Point(10, 20)
        Me.CopiesLabel.Name = "CopiesLabel"
        Me.CopiesLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CopiesLabel.Size = New System.Drawing.Size(107, 12)
        Me.CopiesLabel.TabIndex = 27
        Me.CopiesLabel.Text = "Number of copies:"
        '
        'PreviewPictureBox
        '
        Me.PreviewPictureBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.PreviewPictureBox.ErrorImage = Nothing
        Me.PreviewPictureBox.Image = CType(resources.GetObject("ada.Image"), System.Drawing.Image)
        Me.PreviewPictureBox.InitialImage = Nothing
        Me.PreviewPictureBox.Location = New System.Drawing.Point(9, 49)
        Me.PreviewPictureBox.Name = "PreviewPictureBox"
        Me.PreviewPictureBox.Size = New System.Drawing.Size(101, 42)
        Me.PreviewPictureBox.TabIndex = 28
        Me.PreviewPictureBox.TabStop = False
        '
        'PrintDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(457, 290)
        Me.Controls.Add(Me.CopiesGroup)
        Me.Controls.Add(Me.RangeGroup)
        Me.Controls.Add(Me.PrinterGroup)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PrintDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Print"
        Me.PrinterGroup.ResumeLayout(False)
        Me.PrinterGroup.PerformLayout()
        Me.RangeGroup.ResumeLayout(False)
        Me.RangeGroup.PerformLayout()
        Me.CopiesGroup.ResumeLayout(False)
        Me.CopiesGroup.PerformLayout()
        CType(Me.CopiesNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents PrinterGroup As System.Windows.Forms.GroupBox
    Public WithEvents PrinterComboBox As System.Windows.Forms.ComboBox
    Public WithEvents NameLabel As System.Windows.Forms.Label
    Public WithEvents StatusLabel As System.Windows.Forms.Label
    Public WithEvents TypeLabel As System.Windows.Forms.Label
    Public WithEvents WhereLabel As System.Windows.Forms.Label
    Public WithEvents CommentLabel As System.Windows.Forms.Label
    Public WithEvents StatusValueLabel As System.Windows.Forms.Label
    Public WithEvents TypeValueLabel As System.Windows.Forms.Label
    Public WithEvents WhereValueLabel As System.Windows.Forms.Label
    Public WithEvents CommentValueLabel As System.Windows.Forms.Label
    Friend WithEvents RangeGroup As System.Windows.Forms.GroupBox
    Public WithEvents AllRadio As System.Windows.Forms.RadioButton
    Public WithEvents CurrentPageRadio As System.Windows.Forms.RadioButton
    Public WithEvents PagesFromRadio As System.Windows.Forms.RadioButton
    Public WithEvents FromPageTextBox As System.Windows.Forms.TextBox
    Public WithEvents ToPageTextBox As System.Windows.Forms.TextBox
    Public WithEvents RangeArrowLabel As System.Windows.Forms.Label
    Friend WithEvents CopiesGroup As System.Windows.Forms.GroupBox
    Public WithEvents CollateCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents CopiesLabel As System.Windows.Forms.Label
    Public WithEvents PreviewPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents CopiesNumericUpDown As System.Windows.Forms.NumericUpDown
#End Region
End Class
