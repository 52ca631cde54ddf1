<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageSetupDialog
#Region "Windows Form Designer generated code "
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
		End If
		MyBase.Dispose(disposing)
	End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PageSetupDialog))
        Me.PageTabs = New System.Windows.Forms.TabControl
        Me.PageTab = New System.Windows.Forms.TabPage
        Me.PrintGridlinesCheck = New System.Windows.Forms.CheckBox
        Me.TitleColumnsBox = New System.Windows.Forms.NumericUpDown
        Me.TitleRowsBox = New System.Windows.Forms.NumericUpDown
        Me.ZoomBox = New System.Windows.Forms.NumericUpDown
        Me.FirstRowBox = New System.Windows.Forms.TextBox
        Me.LastRowBox = New System.Windows.Forms.TextBox
        Me.FirstColumnBox = New System.Windows.Forms.TextBox
        Me.LastColumnBox = New System.Windows.Forms.TextBox
        Me.BlackAndWhiteCheck = New System.Windows.Forms.CheckBox
        Me.LandscapeRadio = New System.Windows.Forms.RadioButton
        Me.PortraitRadio = New System.Windows.Forms.RadioButton
        Me.PaperSizeCombo = New System.Windows.Forms.ComboBox
        Me.PrintFixedRowCheck = New System.Windows.Forms.CheckBox
        Me.PrintFixedColumnCheck = New System.Windows.Forms.CheckBox
        Me.HeightBox = New System.Windows.Forms.TextBox
        Me.WidthBox = New System.Windows.Forms.TextBox
        Me.HeightUnitLabel = New System.Windows.Forms.Label
        Me.WidthUnitLabel = New System.Windows.Forms.Label
        Me.RowsFromLabel = New System.Windows.Forms.Label
        Me.RowsArrowLabel = New System.Windows.Forms.Label
        Me.TitleColumnsLabel = New System.Windows.Forms.Label
        Me.TitleRowsLabel = New System.Windows.Forms.Label
        Me.ColumnsFromLabel = New System.Windows.Forms.Label
        Me.ColumnsArrowLabel = New System.Windows.Forms.Label
        Me.PrintLineDark = New System.Windows.Forms.Label
        Me.PrintLineLight = New System.Windows.Forms.Label
        Me.NormalSizeLabel = New System.Windows.Forms.Label
        Me.AdjustToLabel = New System.Windows.Forms.Label
        Me.ScalingLabel = New System.Windows.Forms.Label
        Me.LandscapePicture = New System.Windows.Forms.PictureBox
        Me.PortraitPicture = New System.Windows.Forms.PictureBox
        Me.OrientationLabel = New System.Windows.Forms.Label
        Me.OrientationLineDark = New System.Windows.Forms.Label
        Me.PaperSizeLabel = New System.Windows.Forms.Label
        Me.SizeLabel = New System.Windows.Forms.Label
        Me.PrintAreaLabel = New System.Windows.Forms.Label
        Me.PaperSizeLineDark = New System.Windows.Forms.Label
        Me.ScalingLineDark = New System.Windows.Forms.Label
        Me.PrintTitlesLineDark = New System.Windows.Forms.Label
        Me.PrintTitlesLabel = New System.Windows.Forms.Label
        Me.PrintAreaLineDark = New System.Windows.Forms.Label
        Me.PrintLabel = New System.Windows.Forms.Label
        Me.HeightLabel = New System.Windows.Forms.Label
        Me.WidthLabel = New System.Windows.Forms.Label
        Me.OrientationLineLight = New System.Windows.Forms.Label
        Me.PaperSizeLineLight = New System.Windows.Forms.Label
        Me.ScalingLineLight = New System.Windows.Forms.Label
        Me.PrintTitlesLineLight = New System.Windows.Forms.Label
        Me.PrintAreaLineLight = New System.Windows.Forms.Label
        Me.MarginsTab = New System.Windows.Forms.TabPage
        Me.RightMarginBox = New System.Windows.Forms.NumericUpDown
        Me.BottomMarginBox = New System.Windows.Forms.NumericUpDown
        Me.TopMarginBox = New System.Windows.Forms.NumericUpDown
        Me.LeftMarginBox = New System.Windows.Forms.NumericUpDown
        Me.HeaderMarginBox = New System.Windows.Forms.NumericUpDown
        Me.FooterMarginBox = New System.Windows.Forms.NumericUpDown
        Me.CenterHorizontallyCheck = New System.Windows.Forms.CheckBox
        Me.CenterVerticallyCheck = New System.Windows.Forms.CheckBox
        Me.HeaderMarginLine = New System.Windows.Forms.Label
        Me.LeftMarginLine = New System.Windows.Forms.Label
        Me.TopLabel = New System.Windows.Forms.Label
        Me.BottomLabel = New System.Windows.Forms.Label
        Me.LeftLabel = New System.Windows.Forms.Label
        Me.RightLabel = New System.Windows.Forms.Label
        Me.HeaderLabel = New System.Windows.Forms.Label
        Me.FooterLabel = New System.Windows.Forms.Label
        Me.CenterOnPageLabel = New System.Windows.Forms.Label
        Me.CenterOnPageLineDark = New System.Windows.Forms.Label
        Me.TopMarginLine = New System.Windows.Forms.Label
        Me.BottomMarginLine = New System.Windows.Forms.Label
        Me.FooterMarginLine = New System.Windows.Forms.Label
        Me.RightMarginLine = New System.Windows.Forms.Label
        Me.CenterOnPageLineLight = New System.Windows.Forms.Label
        Me.PagePreviewPicture = New System.Windows.Forms.PictureBox
        Me.PagePreviewFrame = New System.Windows.Forms.Label
        Me.HeaderFooterTab = New System.Windows.Forms.TabPage
        Me.CenterFooterFontButton = New System.Windows.Forms.Button
        Me.RightHeaderFontButton = New System.Windows.Forms.Button
        Me.RightFooterLabel = New System.Windows.Forms.Label
        Me.CenterFooterLabel = New System.Windows.Forms.Label
        Me.CenterHeaderFontButton = New System.Windows.Forms.Button
        Me.LeftHeaderFontButton = New System.Windows.Forms.Button
        Me.RightHeaderLabel = New System.Windows.Forms.Label
        Me.CenterHeaderLabel = New System.Windows.Forms.Label
        Me.RightFooterBox = New System.Windows.Forms.TextBox
        Me.CenterFooterBox = New System.Windows.Forms.TextBox
        Me.LeftFooterBox = New System.Windows.Forms.TextBox
        Me.RightHeaderBox = New System.Windows.Forms.TextBox
        Me.CenterHeaderBox = New System.Windows.Forms.TextBox
        Me.LeftFooterFontButton = New System.Windows.Forms.Button
        Me.RightFooterFontButton = New System.Windows.Forms.Button
        Me.LeftHeaderBox = New System.Windows.Forms.TextBox
        Me.LeftHeaderLabel = New System.Windows.Forms.Label
        Me.LeftFooterLabel = New System.Windows.Forms.Label
        Me.CancelButton = New System.Windows.Forms.Button
        Me.OkButton = New System.Windows.Forms.Button
        Me._fontDialog = New System.Windows.Forms.FontDialog
        Me.FitPaperCheck = New System.Windows.Forms.CheckBox
        Me.PageTabs.SuspendLayout()
        Me.PageTab.SuspendLayout()
        CType(Me.TitleColumnsBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TitleRowsBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ZoomBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LandscapePicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PortraitPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MarginsTab.SuspendLayout()
        CType(Me.RightMarginBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomMarginBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TopMarginBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LeftMarginBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderMarginBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FooterMarginBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PagePreviewPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.HeaderFooterTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'PageTabs
        '
        Me.PageTabs.Controls.Add(Me.PageTab)
        Me.PageTabs.Controls.Add(Me.MarginsTab)
        Me.PageTabs.Controls.Add(Me.HeaderFooterTab)
        Me.PageTabs.Location = New System.Drawing.Point(12, 12)
        Me.PageTabs.Name = "PageTabs"
        Me.PageTabs.SelectedIndex = 0
        Me.PageTabs.Size = New System.Drawing.Size(468, 405)
        Me.PageTabs.TabIndex = 0
        '
        'PageTab
        '
        Me.PageTab.BackColor = System.Drawing.Color.Transparent
        Me.PageTab.Controls.Add(Me.FitPaperCheck)
        Me.PageTab.Controls.Add(Me.PrintGridlinesCheck)
        Me.PageTab.Controls.Add(Me.TitleColumnsBox)
        Me.PageTab.Controls.Add(Me.TitleRowsBox)
        Me.PageTab.Controls.Add(Me.ZoomBox)
        Me.PageTab.Controls.Add(Me.FirstRowBox)
        Me.PageTab.Controls.Add(Me.LastRowBox)
        Me.PageTab.Controls.Add(Me.FirstColumnBox)
        Me.PageTab.Controls.Add(Me.LastColumnBox)
        Me.PageTab.Controls.Add(Me.BlackAndWhiteCheck)
        Me.PageTab.Controls.Add(Me.LandscapeRadio)
        Me.PageTab.Controls.Add(Me.PortraitRadio)
        Me.PageTab.Controls.Add(Me.PaperSizeCombo)
        Me.PageTab.Controls.Add(Me.PrintFixedRowCheck)
        Me.PageTab.Controls.Add(Me.PrintFixedColumnCheck)
        Me.PageTab.Controls.Add(Me.HeightBox)
        Me.PageTab.Controls.Add(Me.WidthBox)
        Me.PageTab.Controls.Add(Me.HeightUnitLabel)
        Me.PageTab.Controls.Add(Me.WidthUnitLabel)
        Me.PageTab.Controls.Add(Me.RowsFromLabel)
        Me.PageTab.Controls.Add(Me.RowsArrowLabel)
        Me.PageTab.Controls.Add(Me.TitleColumnsLabel)
        Me.PageTab.Controls.Add(Me.TitleRowsLabel)
        Me.PageTab.Controls.Add(Me.ColumnsFromLabel)
        Me.PageTab.Controls.Add(Me.ColumnsArrowLabel)
        Me.PageTab.Controls.Add(Me.PrintLineDark)
        Me.PageTab.Controls.Add(Me.PrintLineLight)
        Me.PageTab.Controls.Add(Me.NormalSizeLabel)
        Me.PageTab.Controls.Add(Me.AdjustToLabel)
        Me.PageTab.Controls.Add(Me.ScalingLabel)
        Me.PageTab.Controls.Add(Me.LandscapePicture)
        Me.PageTab.Controls.Add(Me.PortraitPicture)
        Me.PageTab.Controls.Add(Me.OrientationLabel)
        Me.PageTab.Controls.Add(Me.OrientationLineDark)
        Me.PageTab.Controls.Add(Me.PaperSizeLabel)
        Me.PageTab.Controls.Add(Me.SizeLabel)
        Me.PageTab.Controls.Add(Me.PrintAreaLabel)
        Me.PageTab.Controls.Add(Me.PaperSizeLineDark)
        Me.PageTab.Controls.Add(Me.ScalingLineDark)
        Me.PageTab.Controls.Add(Me.PrintTitlesLineDark)
        Me.PageTab.Controls.Add(Me.PrintTitlesLabel)
        Me.PageTab.Controls.Add(Me.PrintAreaLineDark)
        Me.PageTab.Controls.Add(Me.PrintLabel)
        Me.PageTab.Controls.Add(Me.HeightLabel)
        Me.PageTab.Controls.Add(Me.WidthLabel)
        Me.PageTab.Controls.Add(Me.OrientationLineLight)
        Me.PageTab.Controls.Add(Me.PaperSizeLineLight)
        Me.PageTab.Controls.Add(Me.ScalingLineLight)
        Me.PageTab.Controls.Add(Me.PrintTitlesLineLight)
        Me.PageTab.Controls.Add(Me.PrintAreaLineLight)
        Me.PageTab.Location = New System.Drawing.Point(4, 21)
        Me.PageTab.Name = "PageTab"
        Me.PageTab.Padding = New System.Windows.Forms.Padding(3)
        Me.PageTab.Size = New System.Drawing.Size(460, 380)
        Me.PageTab.TabIndex = 0
        Me.PageTab.Text = "Page"
        Me.PageTab.UseVisualStyleBackColor = True
        '
        'PrintGridlinesCheck
        '
        Me.PrintGridlinesCheck.BackColor = System.Drawing.Color.Transparent
        Me.PrintGridlinesCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrintGridlinesCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrintGridlinesCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintGridlinesCheck.Location = New System.Drawing.Point(193, 352)
        Me.PrintGridlinesCheck.Name = "PrintGridlinesCheck"
        Me.PrintGridlinesCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrintGridlinesCheck.Size = New System.Drawing.Size(113, 17)
        Me.PrintGridlinesCheck.TabIndex = 133
        Me.PrintGridlinesCheck.Text = "Print Gridlines"
        Me.PrintGridlinesCheck.UseVisualStyleBackColor = False
        '
        'TitleColumnsBox
        '
        Me.TitleColumnsBox.Location = New System.Drawing.Point(280, 214)
        Me.TitleColumnsBox.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.TitleColumnsBox.Name = "TitleColumnsBox"
        Me.TitleColumnsBox.Size = New System.Drawing.Size(73, 21)
        Me.TitleColumnsBox.TabIndex = 132
        '
        'TitleRowsBox
        '
        Me.TitleRowsBox.Location = New System.Drawing.Point(113, 214)
        Me.TitleRowsBox.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.TitleRowsBox.Name = "TitleRowsBox"
        Me.TitleRowsBox.Size = New System.Drawing.Size(73, 21)
        Me.TitleRowsBox.TabIndex = 131
        '
        'ZoomBox
        '
        Me.ZoomBox.Location = New System.Drawing.Point(113, 166)
        Me.ZoomBox.Maximum = New Decimal(New Integer() {400, 0, 0, 0})
        Me.ZoomBox.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.ZoomBox.Name = "ZoomBox"
        Me.ZoomBox.Size = New System.Drawing.Size(73, 21)
        Me.ZoomBox.TabIndex = 130
        Me.ZoomBox.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'FirstRowBox
        '
        Me.FirstRowBox.AcceptsReturn = True
        Me.FirstRowBox.BackColor = System.Drawing.SystemColors.Window
        Me.FirstRowBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FirstRowBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FirstRowBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FirstRowBox.Location = New System.Drawing.Point(124, 258)
        Me.FirstRowBox.Name = "FirstRowBox"
        Me.FirstRowBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FirstRowBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.FirstRowBox.Size = New System.Drawing.Size(73, 21)
        Me.FirstRowBox.TabIndex = 90
        '
        'LastRowBox
        '
        Me.LastRowBox.AcceptsReturn = True
        Me.LastRowBox.BackColor = System.Drawing.SystemColors.Window
        Me.LastRowBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.LastRowBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LastRowBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LastRowBox.Location = New System.Drawing.Point(223, 258)
        Me.LastRowBox.Name = "LastRowBox"
        Me.LastRowBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LastRowBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.LastRowBox.Size = New System.Drawing.Size(73, 21)
        Me.LastRowBox.TabIndex = 91
        '
        'FirstColumnBox
        '
        Me.FirstColumnBox.AcceptsReturn = True
        Me.FirstColumnBox.BackColor = System.Drawing.SystemColors.Window
        Me.FirstColumnBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FirstColumnBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FirstColumnBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FirstColumnBox.Location = New System.Drawing.Point(124, 288)
        Me.FirstColumnBox.MaxLength = 0
        Me.FirstColumnBox.Name = "FirstColumnBox"
        Me.FirstColumnBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FirstColumnBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.FirstColumnBox.Size = New System.Drawing.Size(73, 21)
        Me.FirstColumnBox.TabIndex = 92
        '
        'LastColumnBox
        '
        Me.LastColumnBox.AcceptsReturn = True
        Me.LastColumnBox.BackColor = System.Drawing.SystemColors.Window
        Me.LastColumnBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.LastColumnBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LastColumnBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LastColumnBox.Location = New System.Drawing.Point(223, 288)
        Me.LastColumnBox.MaxLength = 0
        Me.LastColumnBox.Name = "LastColumnBox"
        Me.LastColumnBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LastColumnBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.LastColumnBox.Size = New System.Drawing.Size(73, 21)
        Me.LastColumnBox.TabIndex = 93
        '
        'BlackAndWhiteCheck
        '
        Me.BlackAndWhiteCheck.BackColor = System.Drawing.Color.Transparent
        Me.BlackAndWhiteCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.BlackAndWhiteCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BlackAndWhiteCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BlackAndWhiteCheck.Location = New System.Drawing.Point(193, 328)
        Me.BlackAndWhiteCheck.Name = "BlackAndWhiteCheck"
        Me.BlackAndWhiteCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BlackAndWhiteCheck.Size = New System.Drawing.Size(113, 17)
        Me.BlackAndWhiteCheck.TabIndex = 96
        Me.BlackAndWhiteCheck.Text = "Black and White"
        Me.BlackAndWhiteCheck.UseVisualStyleBackColor = False
        '
        'LandscapeRadio
        '
        Me.LandscapeRadio.BackColor = System.Drawing.Color.Transparent
        Me.LandscapeRadio.Cursor = System.Windows.Forms.Cursors.Default
        Me.LandscapeRadio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LandscapeRadio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LandscapeRadio.Location = New System.Drawing.Point(232, 45)
        Me.LandscapeRadio.Name = "LandscapeRadio"
        Me.LandscapeRadio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LandscapeRadio.Size = New System.Drawing.Size(105, 17)
        Me.LandscapeRadio.TabIndex = 83
        Me.LandscapeRadio.TabStop = True
        Me.LandscapeRadio.Text = "Landscape"
        Me.LandscapeRadio.UseVisualStyleBackColor = False
        '
        'PortraitRadio
        '
        Me.PortraitRadio.BackColor = System.Drawing.Color.Transparent
        Me.PortraitRadio.Cursor = System.Windows.Forms.Cursors.Default
        Me.PortraitRadio.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PortraitRadio.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PortraitRadio.Location = New System.Drawing.Point(88, 45)
        Me.PortraitRadio.Name = "PortraitRadio"
        Me.PortraitRadio.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PortraitRadio.Size = New System.Drawing.Size(89, 17)
        Me.PortraitRadio.TabIndex = 82
        Me.PortraitRadio.TabStop = True
        Me.PortraitRadio.Text = "Portrait"
        Me.PortraitRadio.UseVisualStyleBackColor = False
        '
        'PaperSizeCombo
        '
        Me.PaperSizeCombo.BackColor = System.Drawing.SystemColors.Window
        Me.PaperSizeCombo.Cursor = System.Windows.Forms.Cursors.Default
        Me.PaperSizeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PaperSizeCombo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PaperSizeCombo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PaperSizeCombo.Location = New System.Drawing.Point(89, 94)
        Me.PaperSizeCombo.Name = "PaperSizeCombo"
        Me.PaperSizeCombo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PaperSizeCombo.Size = New System.Drawing.Size(350, 21)
        Me.PaperSizeCombo.TabIndex = 84
        '
        'PrintFixedRowCheck
        '
        Me.PrintFixedRowCheck.BackColor = System.Drawing.Color.Transparent
        Me.PrintFixedRowCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrintFixedRowCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrintFixedRowCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintFixedRowCheck.Location = New System.Drawing.Point(48, 328)
        Me.PrintFixedRowCheck.Name = "PrintFixedRowCheck"
        Me.PrintFixedRowCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrintFixedRowCheck.Size = New System.Drawing.Size(121, 17)
        Me.PrintFixedRowCheck.TabIndex = 94
        Me.PrintFixedRowCheck.Text = "Print FixedRow"
        Me.PrintFixedRowCheck.UseVisualStyleBackColor = False
        '
        'PrintFixedColumnCheck
        '
        Me.PrintFixedColumnCheck.BackColor = System.Drawing.Color.Transparent
        Me.PrintFixedColumnCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrintFixedColumnCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrintFixedColumnCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintFixedColumnCheck.Location = New System.Drawing.Point(48, 352)
        Me.PrintFixedColumnCheck.Name = "PrintFixedColumnCheck"
        Me.PrintFixedColumnCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrintFixedColumnCheck.Size = New System.Drawing.Size(121, 17)
        Me.PrintFixedColumnCheck.TabIndex = 95
        Me.PrintFixedColumnCheck.Text = "Print FixedColumn"
        Me.PrintFixedColumnCheck.UseVisualStyleBackColor = False
        '
        'HeightBox
        '
        Me.HeightBox.AcceptsReturn = True
        Me.HeightBox.BackColor = System.Drawing.SystemColors.Window
        Me.HeightBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.HeightBox.Enabled = False
        Me.HeightBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.HeightBox.Location = New System.Drawing.Point(264, 123)
        Me.HeightBox.MaxLength = 0
        Me.HeightBox.Name = "HeightBox"
        Me.HeightBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HeightBox.Size = New System.Drawing.Size(73, 21)
        Me.HeightBox.TabIndex = 86
        '
        'WidthBox
        '
        Me.WidthBox.AcceptsReturn = True
        Me.WidthBox.BackColor = System.Drawing.SystemColors.Window
        Me.WidthBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.WidthBox.Enabled = False
        Me.WidthBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WidthBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.WidthBox.Location = New System.Drawing.Point(89, 123)
        Me.WidthBox.MaxLength = 0
        Me.WidthBox.Name = "WidthBox"
        Me.WidthBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WidthBox.Size = New System.Drawing.Size(73, 21)
        Me.WidthBox.TabIndex = 85
        '
        'HeightUnitLabel
        '
        Me.HeightUnitLabel.AutoSize = True
        Me.HeightUnitLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeightUnitLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.HeightUnitLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeightUnitLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HeightUnitLabel.Location = New System.Drawing.Point(342, 127)
        Me.HeightUnitLabel.Name = "HeightUnitLabel"
        Me.HeightUnitLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HeightUnitLabel.Size = New System.Drawing.Size(20, 13)
        Me.HeightUnitLabel.TabIndex = 115
        Me.HeightUnitLabel.Text = "cm"
        '
        'WidthUnitLabel
        '
        Me.WidthUnitLabel.AutoSize = True
        Me.WidthUnitLabel.BackColor = System.Drawing.Color.Transparent
        Me.WidthUnitLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.WidthUnitLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WidthUnitLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.WidthUnitLabel.Location = New System.Drawing.Point(166, 127)
        Me.WidthUnitLabel.Name = "WidthUnitLabel"
        Me.WidthUnitLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WidthUnitLabel.Size = New System.Drawing.Size(20, 13)
        Me.WidthUnitLabel.TabIndex = 114
        Me.WidthUnitLabel.Text = "cm"
        '
        'RowsFromLabel
        '
        Me.RowsFromLabel.AutoSize = True
        Me.RowsFromLabel.BackColor = System.Drawing.Color.Transparent
        Me.RowsFromLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.RowsFromLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RowsFromLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RowsFromLabel.Location = New System.Drawing.Point(48, 261)
        Me.RowsFromLabel.Name = "RowsFromLabel"
        Me.RowsFromLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RowsFromLabel.Size = New System.Drawing.Size(65, 13)
        Me.RowsFromLabel.TabIndex = 113
        Me.RowsFromLabel.Text = "Rows  from:"
        '
        'RowsArrowLabel
        '
        Me.RowsArrowLabel.AutoSize = True
        Me.RowsArrowLabel.BackColor = System.Drawing.Color.Transparent
        Me.RowsArrowLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.RowsArrowLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RowsArrowLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RowsArrowLabel.Location = New System.Drawing.Point(200, 261)
        Me.RowsArrowLabel.Name = "RowsArrowLabel"
        Me.RowsArrowLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RowsArrowLabel.Size = New System.Drawing.Size(19, 13)
        Me.RowsArrowLabel.TabIndex = 112
        Me.RowsArrowLabel.Text = "->"
        '
        'TitleColumnsLabel
        '
        Me.TitleColumnsLabel.AutoSize = True
        Me.TitleColumnsLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleColumnsLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TitleColumnsLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleColumnsLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TitleColumnsLabel.Location = New System.Drawing.Point(201, 218)
        Me.TitleColumnsLabel.Name = "TitleColumnsLabel"
        Me.TitleColumnsLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TitleColumnsLabel.Size = New System.Drawing.Size(74, 13)
        Me.TitleColumnsLabel.TabIndex = 111
        Me.TitleColumnsLabel.Text = "Title Columns:"
        '
        'TitleRowsLabel
        '
        Me.TitleRowsLabel.AutoSize = True
        Me.TitleRowsLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleRowsLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TitleRowsLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TitleRowsLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TitleRowsLabel.Location = New System.Drawing.Point(48, 218)
        Me.TitleRowsLabel.Name = "TitleRowsLabel"
        Me.TitleRowsLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TitleRowsLabel.Size = New System.Drawing.Size(60, 13)
        Me.TitleRowsLabel.TabIndex = 110
        Me.TitleRowsLabel.Text = "Title Rows:"
        '
        'ColumnsFromLabel
        '
        Me.ColumnsFromLabel.AutoSize = True
        Me.ColumnsFromLabel.BackColor = System.Drawing.Color.Transparent
        Me.ColumnsFromLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ColumnsFromLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ColumnsFromLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ColumnsFromLabel.Location = New System.Drawing.Point(48, 291)
        Me.ColumnsFromLabel.Name = "ColumnsFromLabel"
        Me.ColumnsFromLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ColumnsFromLabel.Size = New System.Drawing.Size(76, 13)
        Me.ColumnsFromLabel.TabIndex = 109
        Me.ColumnsFromLabel.Text = "Columns from:"
        '
        'ColumnsArrowLabel
        '
        Me.ColumnsArrowLabel.AutoSize = True
        Me.ColumnsArrowLabel.BackColor = System.Drawing.Color.Transparent
        Me.ColumnsArrowLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ColumnsArrowLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ColumnsArrowLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ColumnsArrowLabel.Location = New System.Drawing.Point(200, 291)
        Me.ColumnsArrowLabel.Name = "ColumnsArrowLabel"
        Me.ColumnsArrowLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ColumnsArrowLabel.Size = New System.Drawing.Size(19, 13)
        Me.ColumnsArrowLabel.TabIndex = 108
        Me.ColumnsArrowLabel.Text = "->"
        '
        'PrintLineDark
        '
        Me.PrintLineDark.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.PrintLineDark.Location = New System.Drawing.Point(42, 319)
        Me.PrintLineDark.Name = "PrintLineDark"
        Me.PrintLineDark.Size = New System.Drawing.Size(398, 1)
        Me.PrintLineDark.TabIndex = 116
        '
        'PrintLineLight
        '
        Me.PrintLineLight.BackColor = System.Drawing.Color.White
        Me.PrintLineLight.Location = New System.Drawing.Point(42, 320)
        Me.PrintLineLight.Name = "PrintLineLight"
        Me.PrintLineLight.Size = New System.Drawing.Size(398, 1)
        Me.PrintLineLight.TabIndex = 117
        '
        'NormalSizeLabel
        '
        Me.NormalSizeLabel.AutoSize = True
        Me.NormalSizeLabel.BackColor = System.Drawing.Color.Transparent
        Me.NormalSizeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.NormalSizeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NormalSizeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.NormalSizeLabel.Location = New System.Drawing.Point(190, 170)
        Me.NormalSizeLabel.Name = "NormalSizeLabel"
        Me.NormalSizeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.NormalSizeLabel.Size = New System.Drawing.Size(74, 13)
        Me.NormalSizeLabel.TabIndex = 107
        Me.NormalSizeLabel.Text = "% normal size"
        '
        'AdjustToLabel
        '
        Me.AdjustToLabel.AutoSize = True
        Me.AdjustToLabel.BackColor = System.Drawing.Color.Transparent
        Me.AdjustToLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.AdjustToLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AdjustToLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AdjustToLabel.Location = New System.Drawing.Point(48, 170)
        Me.AdjustToLabel.Name = "AdjustToLabel"
        Me.AdjustToLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AdjustToLabel.Size = New System.Drawing.Size(55, 13)
        Me.AdjustToLabel.TabIndex = 100
        Me.AdjustToLabel.Text = "Adjust to:"
        '
        'ScalingLabel
        '
        Me.ScalingLabel.AutoSize = True
        Me.ScalingLabel.BackColor = System.Drawing.Color.Transparent
        Me.ScalingLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ScalingLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ScalingLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ScalingLabel.Location = New System.Drawing.Point(16, 146)
        Me.ScalingLabel.Name = "ScalingLabel"
        Me.ScalingLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ScalingLabel.Size = New System.Drawing.Size(40, 13)
        Me.ScalingLabel.TabIndex = 106
        Me.ScalingLabel.Text = "Scaling"
        '
        'LandscapePicture
        '
        Me.LandscapePicture.Cursor = System.Windows.Forms.Cursors.Default
        Me.LandscapePicture.Image = CType(resources.GetObject("adh.Image"), System.Drawing.Image)
        Me.LandscapePicture.Location = New System.Drawing.Point(184, 42)
        Me.LandscapePicture.Name = "LandscapePicture"
        Me.LandscapePicture.Size = New System.Drawing.Size(33, 27)
        Me.LandscapePicture.TabIndex = 118
        Me.LandscapePicture.TabStop = False
        '
        'PortraitPicture
        '
        Me.PortraitPicture.Cursor = System.Windows.Forms.Cursors.Default
        Me.PortraitPicture.Image = CType(resources.GetObject("adi.Image"), System.Drawing.Image)
        Me.PortraitPicture.Location = New System.Drawing.Point(48, 38)
        Me.PortraitPicture.Name = "PortraitPicture"
        Me.PortraitPicture.Size = New System.Drawing.Size(30, 34)
        Me.PortraitPicture.TabIndex = 119
        Me.PortraitPicture.TabStop = False
        '
        'OrientationLabel
        '
        Me.OrientationLabel.AutoSize = True
        Me.OrientationLabel.BackColor = System.Drawing.Color.Transparent
        Me.OrientationLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.OrientationLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OrientationLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OrientationLabel.Location = New System.Drawing.Point(16, 18)
        Me.OrientationLabel.Name = "OrientationLabel"
        Me.OrientationLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OrientationLabel.Size = New System.Drawing.Size(61, 13)
        Me.OrientationLabel.TabIndex = 105
        Me.OrientationLabel.Text = "Orientation"
        '
        'OrientationLineDark
        '
        Me.OrientationLineDark.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OrientationLineDark.Location = New System.Drawing.Point(80, 24)
        Me.OrientationLineDark.Name = "OrientationLineDark"
        Me.OrientationLineDark.Size = New System.Drawing.Size(360, 1)
        Me.OrientationLineDark.TabIndex = 120
        '
        'PaperSizeLabel
        '
        Me.PaperSizeLabel.AutoSize = True
        Me.PaperSizeLabel.BackColor = System.Drawing.Color.Transparent
        Me.PaperSizeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.PaperSizeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PaperSizeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PaperSizeLabel.Location = New System.Drawing.Point(16, 75)
        Me.PaperSizeLabel.Name = "PaperSizeLabel"
        Me.PaperSizeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PaperSizeLabel.Size = New System.Drawing.Size(54, 13)
        Me.PaperSizeLabel.TabIndex = 104
        Me.PaperSizeLabel.Text = "PaperSize"
        '
        'SizeLabel
        '
        Me.SizeLabel.AutoSize = True
        Me.SizeLabel.BackColor = System.Drawing.Color.Transparent
        Me.SizeLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.SizeLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SizeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SizeLabel.Location = New System.Drawing.Point(48, 98)
        Me.SizeLabel.Name = "SizeLabel"
        Me.SizeLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SizeLabel.Size = New System.Drawing.Size(30, 13)
        Me.SizeLabel.TabIndex = 97
        Me.SizeLabel.Text = "Size:"
        '
        'PrintAreaLabel
        '
        Me.PrintAreaLabel.AutoSize = True
        Me.PrintAreaLabel.BackColor = System.Drawing.Color.Transparent
        Me.PrintAreaLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrintAreaLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrintAreaLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintAreaLabel.Location = New System.Drawing.Point(16, 240)
        Me.PrintAreaLabel.Name = "PrintAreaLabel"
        Me.PrintAreaLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrintAreaLabel.Size = New System.Drawing.Size(55, 13)
        Me.PrintAreaLabel.TabIndex = 103
        Me.PrintAreaLabel.Text = "Print Area"
        '
        'PaperSizeLineDark
        '
        Me.PaperSizeLineDark.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.PaperSizeLineDark.Location = New System.Drawing.Point(72, 81)
        Me.PaperSizeLineDark.Name = "PaperSizeLineDark"
        Me.PaperSizeLineDark.Size = New System.Drawing.Size(368, 1)
        Me.PaperSizeLineDark.TabIndex = 121
        '
        'ScalingLineDark
        '
        Me.ScalingLineDark.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.ScalingLineDark.Location = New System.Drawing.Point(56, 153)
        Me.ScalingLineDark.Name = "ScalingLineDark"
        Me.ScalingLineDark.Size = New System.Drawing.Size(384, 1)
        Me.ScalingLineDark.TabIndex = 122
        '
        'PrintTitlesLineDark
        '
        Me.PrintTitlesLineDark.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.PrintTitlesLineDark.Location = New System.Drawing.Point(72, 201)
        Me.PrintTitlesLineDark.Name = "PrintTitlesLineDark"
        Me.PrintTitlesLineDark.Size = New System.Drawing.Size(369, 1)
        Me.PrintTitlesLineDark.TabIndex = 123
        '
        'PrintTitlesLabel
        '
        Me.PrintTitlesLabel.AutoSize = True
        Me.PrintTitlesLabel.BackColor = System.Drawing.Color.Transparent
        Me.PrintTitlesLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrintTitlesLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrintTitlesLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintTitlesLabel.Location = New System.Drawing.Point(16, 195)
        Me.PrintTitlesLabel.Name = "PrintTitlesLabel"
        Me.PrintTitlesLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrintTitlesLabel.Size = New System.Drawing.Size(57, 13)
        Me.PrintTitlesLabel.TabIndex = 102
        Me.PrintTitlesLabel.Text = "Print Titles"
        '
        'PrintAreaLineDark
        '
        Me.PrintAreaLineDark.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.PrintAreaLineDark.Location = New System.Drawing.Point(72, 246)
        Me.PrintAreaLineDark.Name = "PrintAreaLineDark"
        Me.PrintAreaLineDark.Size = New System.Drawing.Size(368, 1)
        Me.PrintAreaLineDark.TabIndex = 124
        '
        'PrintLabel
        '
        Me.PrintLabel.AutoSize = True
        Me.PrintLabel.BackColor = System.Drawing.Color.Transparent
        Me.PrintLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrintLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PrintLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintLabel.Location = New System.Drawing.Point(16, 312)
        Me.PrintLabel.Name = "PrintLabel"
        Me.PrintLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PrintLabel.Size = New System.Drawing.Size(29, 13)
        Me.PrintLabel.TabIndex = 101
        Me.PrintLabel.Text = "Print"
        '
        'HeightLabel
        '
        Me.HeightLabel.AutoSize = True
        Me.HeightLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeightLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.HeightLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeightLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HeightLabel.Location = New System.Drawing.Point(216, 127)
        Me.HeightLabel.Name = "HeightLabel"
        Me.HeightLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HeightLabel.Size = New System.Drawing.Size(42, 13)
        Me.HeightLabel.TabIndex = 99
        Me.HeightLabel.Text = "Height:"
        '
        'WidthLabel
        '
        Me.WidthLabel.AutoSize = True
        Me.WidthLabel.BackColor = System.Drawing.Color.Transparent
        Me.WidthLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.WidthLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WidthLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.WidthLabel.Location = New System.Drawing.Point(48, 127)
        Me.WidthLabel.Name = "WidthLabel"
        Me.WidthLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WidthLabel.Size = New System.Drawing.Size(39, 13)
        Me.WidthLabel.TabIndex = 98
        Me.WidthLabel.Text = "Width:"
        '
        'OrientationLineLight
        '
        Me.OrientationLineLight.BackColor = System.Drawing.Color.White
        Me.OrientationLineLight.Location = New System.Drawing.Point(80, 25)
        Me.OrientationLineLight.Name = "OrientationLineLight"
        Me.OrientationLineLight.Size = New System.Drawing.Size(360, 1)
        Me.OrientationLineLight.TabIndex = 125
        '
        'PaperSizeLineLight
        '
        Me.PaperSizeLineLight.BackColor = System.Drawing.Color.White
        Me.PaperSizeLineLight.Location = New System.Drawing.Point(72, 82)
        Me.PaperSizeLineLight.Name = "PaperSizeLineLight"
        Me.PaperSizeLineLight.Size = New System.Drawing.Size(368, 1)
        Me.PaperSizeLineLight.TabIndex = 126
        '
        'ScalingLineLight
        '
        Me.ScalingLineLight.BackColor = System.Drawing.Color.White
        Me.ScalingLineLight.Location = New System.Drawing.Point(56, 154)
        Me.ScalingLineLight.Name = "ScalingLineLight"
        Me.ScalingLineLight.Size = New System.Drawing.Size(384, 1)
        Me.ScalingLineLight.TabIndex = 127
        '
        'PrintTitlesLineLight
        '
        Me.PrintTitlesLineLight.BackColor = System.Drawing.Color.White
        Me.PrintTitlesLineLight.Location = New System.Drawing.Point(72, 202)
        Me.PrintTitlesLineLight.Name = "PrintTitlesLineLight"
        Me.PrintTitlesLineLight.Size = New System.Drawing.Size(369, 1)
        Me.PrintTitlesLineLight.TabIndex = 128
        '
        'PrintAreaLineLight
        '
        Me.PrintAreaLineLight.BackColor = System.Drawing.Color.White
        Me.PrintAreaLineLight.Location = New System.Drawing.Point(72, 247)
        Me.PrintAreaLineLight.Name = "PrintAreaLineLight"
        Me.PrintAreaLineLight.Size = New System.Drawing.Size(368, 1)
        Me.PrintAreaLineLight.TabIndex = 129
        '
        'MarginsTab
        '
        Me.MarginsTab.BackColor = System.Drawing.Color.Transparent
        Me.MarginsTab.Controls.Add(Me.RightMarginBox)
        Me.MarginsTab.Controls.Add(Me.BottomMarginBox)
        Me.MarginsTab.Controls.Add(Me.TopMarginBox)
        Me.MarginsTab.Controls.Add(Me.LeftMarginBox)
        Me.MarginsTab.Controls.Add(Me.HeaderMarginBox)
        Me.MarginsTab.Controls.Add(Me.FooterMarginBox)
        Me.MarginsTab.Controls.Add(Me.CenterHorizontallyCheck)
        Me.MarginsTab.Controls.Add(Me.CenterVerticallyCheck)
        Me.MarginsTab.Controls.Add(Me.HeaderMarginLine)
        Me.MarginsTab.Controls.Add(Me.LeftMarginLine)
        Me.MarginsTab.Controls.Add(Me.TopLabel)
        Me.MarginsTab.Controls.Add(Me.BottomLabel)
        Me.MarginsTab.Controls.Add(Me.LeftLabel)
        Me.MarginsTab.Controls.Add(Me.RightLabel)
        Me.MarginsTab.Controls.Add(Me.HeaderLabel)
        Me.MarginsTab.Controls.Add(Me.FooterLabel)
        Me.MarginsTab.Controls.Add(Me.CenterOnPageLabel)
        Me.MarginsTab.Controls.Add(Me.CenterOnPageLineDark)
        Me.MarginsTab.Controls.Add(Me.TopMarginLine)
        Me.MarginsTab.Controls.Add(Me.BottomMarginLine)
        Me.MarginsTab.Controls.Add(Me.FooterMarginLine)
        Me.MarginsTab.Controls.Add(Me.RightMarginLine)
        Me.MarginsTab.Controls.Add(Me.CenterOnPageLineLight)
        Me.MarginsTab.Controls.Add(Me.PagePreviewPicture)
        Me.MarginsTab.Controls.Add(Me.PagePreviewFrame)
        Me.MarginsTab.Location = New System.Drawing.Point(4, 21)
        Me.MarginsTab.Name = "MarginsTab"
        Me.MarginsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.MarginsTab.Size = New System.Drawing.Size(460, 380)
        Me.MarginsTab.TabIndex = 1
        Me.MarginsTab.Text = "Margins"
        Me.MarginsTab.UseVisualStyleBackColor = True
        '
        'RightMarginBox
        '
        Me.RightMarginBox.DecimalPlaces = 2
        Me.RightMarginBox.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.RightMarginBox.Location = New System.Drawing.Point(230, 42)
        Me.RightMarginBox.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.RightMarginBox.Name = "RightMarginBox"
        Me.RightMarginBox.Size = New System.Drawing.Size(57, 21)
        Me.RightMarginBox.TabIndex = 93
        '
        'BottomMarginBox
        '
        Me.BottomMarginBox.DecimalPlaces = 2
        Me.BottomMarginBox.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.BottomMarginBox.Location = New System.Drawing.Point(230, 141)
        Me.BottomMarginBox.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.BottomMarginBox.Name = "BottomMarginBox"
        Me.BottomMarginBox.Size = New System.Drawing.Size(57, 21)
        Me.BottomMarginBox.TabIndex = 92
        '
        'TopMarginBox
        '
        Me.TopMarginBox.DecimalPlaces = 2
        Me.TopMarginBox.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.TopMarginBox.Location = New System.Drawing.Point(230, 237)
        Me.TopMarginBox.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.TopMarginBox.Name = "TopMarginBox"
        Me.TopMarginBox.Size = New System.Drawing.Size(57, 21)
        Me.TopMarginBox.TabIndex = 91
        '
        'LeftMarginBox
        '
        Me.LeftMarginBox.DecimalPlaces = 2
        Me.LeftMarginBox.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.LeftMarginBox.Location = New System.Drawing.Point(124, 237)
        Me.LeftMarginBox.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.LeftMarginBox.Name = "LeftMarginBox"
        Me.LeftMarginBox.Size = New System.Drawing.Size(57, 21)
        Me.LeftMarginBox.TabIndex = 90
        '
        'HeaderMarginBox
        '
        Me.HeaderMarginBox.DecimalPlaces = 2
        Me.HeaderMarginBox.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.HeaderMarginBox.Location = New System.Drawing.Point(124, 42)
        Me.HeaderMarginBox.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.HeaderMarginBox.Name = "HeaderMarginBox"
        Me.HeaderMarginBox.Size = New System.Drawing.Size(57, 21)
        Me.HeaderMarginBox.TabIndex = 89
        '
        'FooterMarginBox
        '
        Me.FooterMarginBox.DecimalPlaces = 2
        Me.FooterMarginBox.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.FooterMarginBox.Location = New System.Drawing.Point(15, 141)
        Me.FooterMarginBox.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.FooterMarginBox.Name = "FooterMarginBox"
        Me.FooterMarginBox.Size = New System.Drawing.Size(57, 21)
        Me.FooterMarginBox.TabIndex = 88
        '
        'CenterHorizontallyCheck
        '
        Me.CenterHorizontallyCheck.BackColor = System.Drawing.Color.Transparent
        Me.CenterHorizontallyCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.CenterHorizontallyCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterHorizontallyCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CenterHorizontallyCheck.Location = New System.Drawing.Point(45, 315)
        Me.CenterHorizontallyCheck.Name = "CenterHorizontallyCheck"
        Me.CenterHorizontallyCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterHorizontallyCheck.Size = New System.Drawing.Size(153, 17)
        Me.CenterHorizontallyCheck.TabIndex = 69
        Me.CenterHorizontallyCheck.Text = "Centered Horizontally"
        Me.CenterHorizontallyCheck.UseVisualStyleBackColor = False
        '
        'CenterVerticallyCheck
        '
        Me.CenterVerticallyCheck.BackColor = System.Drawing.Color.Transparent
        Me.CenterVerticallyCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.CenterVerticallyCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterVerticallyCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CenterVerticallyCheck.Location = New System.Drawing.Point(45, 339)
        Me.CenterVerticallyCheck.Name = "CenterVerticallyCheck"
        Me.CenterVerticallyCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterVerticallyCheck.Size = New System.Drawing.Size(145, 17)
        Me.CenterVerticallyCheck.TabIndex = 76
        Me.CenterVerticallyCheck.Text = "Centered Vertically"
        Me.CenterVerticallyCheck.UseVisualStyleBackColor = False
        '
        'HeaderMarginLine
        '
        Me.HeaderMarginLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.HeaderMarginLine.Location = New System.Drawing.Point(104, 85)
        Me.HeaderMarginLine.Name = "HeaderMarginLine"
        Me.HeaderMarginLine.Size = New System.Drawing.Size(95, 1)
        Me.HeaderMarginLine.TabIndex = 77
        '
        'LeftMarginLine
        '
        Me.LeftMarginLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LeftMarginLine.Location = New System.Drawing.Point(113, 78)
        Me.LeftMarginLine.Name = "LeftMarginLine"
        Me.LeftMarginLine.Size = New System.Drawing.Size(1, 127)
        Me.LeftMarginLine.TabIndex = 78
        '
        'TopLabel
        '
        Me.TopLabel.AutoSize = True
        Me.TopLabel.BackColor = System.Drawing.Color.Transparent
        Me.TopLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TopLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TopLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TopLabel.Location = New System.Drawing.Point(124, 24)
        Me.TopLabel.Name = "TopLabel"
        Me.TopLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.TopLabel.Size = New System.Drawing.Size(29, 13)
        Me.TopLabel.TabIndex = 70
        Me.TopLabel.Text = "Top:"
        '
        'BottomLabel
        '
        Me.BottomLabel.AutoSize = True
        Me.BottomLabel.BackColor = System.Drawing.Color.Transparent
        Me.BottomLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.BottomLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BottomLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.BottomLabel.Location = New System.Drawing.Point(124, 220)
        Me.BottomLabel.Name = "BottomLabel"
        Me.BottomLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.BottomLabel.Size = New System.Drawing.Size(45, 13)
        Me.BottomLabel.TabIndex = 71
        Me.BottomLabel.Text = "Bottom:"
        '
        'LeftLabel
        '
        Me.LeftLabel.AutoSize = True
        Me.LeftLabel.BackColor = System.Drawing.Color.Transparent
        Me.LeftLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LeftLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LeftLabel.Location = New System.Drawing.Point(15, 124)
        Me.LeftLabel.Name = "LeftLabel"
        Me.LeftLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LeftLabel.Size = New System.Drawing.Size(30, 13)
        Me.LeftLabel.TabIndex = 72
        Me.LeftLabel.Text = "Left:"
        '
        'RightLabel
        '
        Me.RightLabel.AutoSize = True
        Me.RightLabel.BackColor = System.Drawing.Color.Transparent
        Me.RightLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RightLabel.Location = New System.Drawing.Point(230, 124)
        Me.RightLabel.Name = "RightLabel"
        Me.RightLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RightLabel.Size = New System.Drawing.Size(36, 13)
        Me.RightLabel.TabIndex = 73
        Me.RightLabel.Text = "Right:"
        '
        'HeaderLabel
        '
        Me.HeaderLabel.AutoSize = True
        Me.HeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.HeaderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HeaderLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HeaderLabel.Location = New System.Drawing.Point(230, 24)
        Me.HeaderLabel.Name = "HeaderLabel"
        Me.HeaderLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HeaderLabel.Size = New System.Drawing.Size(46, 13)
        Me.HeaderLabel.TabIndex = 74
        Me.HeaderLabel.Text = "Header:"
        '
        'FooterLabel
        '
        Me.FooterLabel.AutoSize = True
        Me.FooterLabel.BackColor = System.Drawing.Color.Transparent
        Me.FooterLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FooterLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FooterLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FooterLabel.Location = New System.Drawing.Point(230, 220)
        Me.FooterLabel.Name = "FooterLabel"
        Me.FooterLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FooterLabel.Size = New System.Drawing.Size(43, 13)
        Me.FooterLabel.TabIndex = 75
        Me.FooterLabel.Text = "Footer:"
        '
        'CenterOnPageLabel
        '
        Me.CenterOnPageLabel.AutoSize = True
        Me.CenterOnPageLabel.BackColor = System.Drawing.Color.Transparent
        Me.CenterOnPageLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CenterOnPageLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterOnPageLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CenterOnPageLabel.Location = New System.Drawing.Point(13, 293)
        Me.CenterOnPageLabel.Name = "CenterOnPageLabel"
        Me.CenterOnPageLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterOnPageLabel.Size = New System.Drawing.Size(82, 13)
        Me.CenterOnPageLabel.TabIndex = 79
        Me.CenterOnPageLabel.Text = "Center on page"
        '
        'CenterOnPageLineDark
        '
        Me.CenterOnPageLineDark.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.CenterOnPageLineDark.Location = New System.Drawing.Point(91, 299)
        Me.CenterOnPageLineDark.Name = "CenterOnPageLineDark"
        Me.CenterOnPageLineDark.Size = New System.Drawing.Size(346, 1)
        Me.CenterOnPageLineDark.TabIndex = 81
        '
        'TopMarginLine
        '
        Me.TopMarginLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TopMarginLine.Location = New System.Drawing.Point(104, 93)
        Me.TopMarginLine.Name = "TopMarginLine"
        Me.TopMarginLine.Size = New System.Drawing.Size(95, 1)
        Me.TopMarginLine.TabIndex = 82
        '
        'BottomMarginLine
        '
        Me.BottomMarginLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.BottomMarginLine.Location = New System.Drawing.Point(104, 189)
        Me.BottomMarginLine.Name = "BottomMarginLine"
        Me.BottomMarginLine.Size = New System.Drawing.Size(95, 1)
        Me.BottomMarginLine.TabIndex = 83
        '
        'FooterMarginLine
        '
        Me.FooterMarginLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.FooterMarginLine.Location = New System.Drawing.Point(104, 197)
        Me.FooterMarginLine.Name = "FooterMarginLine"
        Me.FooterMarginLine.Size = New System.Drawing.Size(95, 1)
        Me.FooterMarginLine.TabIndex = 84
        '
        'RightMarginLine
        '
        Me.RightMarginLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.RightMarginLine.Location = New System.Drawing.Point(188, 78)
        Me.RightMarginLine.Name = "RightMarginLine"
        Me.RightMarginLine.Size = New System.Drawing.Size(1, 127)
        Me.RightMarginLine.TabIndex = 85
        '
        'CenterOnPageLineLight
        '
        Me.CenterOnPageLineLight.BackColor = System.Drawing.Color.White
        Me.CenterOnPageLineLight.Location = New System.Drawing.Point(93, 300)
        Me.CenterOnPageLineLight.Name = "CenterOnPageLineLight"
        Me.CenterOnPageLineLight.Size = New System.Drawing.Size(344, 1)
        Me.CenterOnPageLineLight.TabIndex = 86
        '
        'PagePreviewPicture
        '
        Me.PagePreviewPicture.Cursor = System.Windows.Forms.Cursors.Default
        Me.PagePreviewPicture.Image = CType(resources.GetObject("adg.Image"), System.Drawing.Image)
        Me.PagePreviewPicture.Location = New System.Drawing.Point(113, 93)
        Me.PagePreviewPicture.Name = "PagePreviewPicture"
        Me.PagePreviewPicture.Size = New System.Drawing.Size(64, 57)
        Me.PagePreviewPicture.TabIndex = 87
        Me.PagePreviewPicture.TabStop = False
        '
        'PagePreviewFrame
        '
        Me.PagePreviewFrame.BackColor = System.Drawing.SystemColors.Window
        Me.PagePreviewFrame.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PagePreviewFrame.Cursor = System.Windows.Forms.Cursors.Default
        Me.PagePreviewFrame.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PagePreviewFrame.Location = New System.Drawing.Point(103, 77)
        Me.PagePreviewFrame.Name = "PagePreviewFrame"
        Me.PagePreviewFrame.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PagePreviewFrame.Size = New System.Drawing.Size(96, 129)
        Me.PagePreviewFrame.TabIndex = 80
        '
        'HeaderFooterTab
        '
        Me.HeaderFooterTab.BackColor = System.Drawing.Color.Transparent
        Me.HeaderFooterTab.Controls.Add(Me.CenterFooterFontButton)
        Me.HeaderFooterTab.Controls.Add(Me.RightHeaderFontButton)
        Me.HeaderFooterTab.Controls.Add(Me.RightFooterLabel)
        Me.HeaderFooterTab.Controls.Add(Me.CenterFooterLabel)
        Me.HeaderFooterTab.Controls.Add(Me.CenterHeaderFontButton)
        Me.HeaderFooterTab.Controls.Add(Me.LeftHeaderFontButton)
        Me.HeaderFooterTab.Controls.Add(Me.RightHeaderLabel)
        Me.HeaderFooterTab.Controls.Add(Me.CenterHeaderLabel)
        Me.HeaderFooterTab.Controls.Add(Me.RightFooterBox)
        Me.HeaderFooterTab.Controls.Add(Me.CenterFooterBox)
        Me.HeaderFooterTab.Controls.Add(Me.LeftFooterBox)
        Me.HeaderFooterTab.Controls.Add(Me.RightHeaderBox)
        Me.HeaderFooterTab.Controls.Add(Me.CenterHeaderBox)
        Me.HeaderFooterTab.Controls.Add(Me.LeftFooterFontButton)
        Me.HeaderFooterTab.Controls.Add(Me.RightFooterFontButton)
        Me.HeaderFooterTab.Controls.Add(Me.LeftHeaderBox)
        Me.HeaderFooterTab.Controls.Add(Me.LeftHeaderLabel)
        Me.HeaderFooterTab.Controls.Add(Me.LeftFooterLabel)
        Me.HeaderFooterTab.Location = New System.Drawing.Point(4, 21)
        Me.HeaderFooterTab.Name = "HeaderFooterTab"
        Me.HeaderFooterTab.Padding = New System.Windows.Forms.Padding(3)
        Me.HeaderFooterTab.Size = New System.Drawing.Size(460, 380)
        Me.HeaderFooterTab.TabIndex = 2
        Me.HeaderFooterTab.Text = "Header/Footer"
        Me.HeaderFooterTab.UseVisualStyleBackColor = True
        '
        'CenterFooterFontButton
        '
        Me.CenterFooterFontButton.BackColor = System.Drawing.SystemColors.Control
        Me.CenterFooterFontButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CenterFooterFontButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterFooterFontButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CenterFooterFontButton.Location = New System.Drawing.Point(300, 322)
        Me.CenterFooterFontButton.Name = "CenterFooterFontButton"
        Me.CenterFooterFontButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterFooterFontButton.Size = New System.Drawing.Size(62, 23)
        Me.CenterFooterFontButton.TabIndex = 90
        Me.CenterFooterFontButton.Text = "Font"
        Me.CenterFooterFontButton.UseVisualStyleBackColor = False
        '
        'RightHeaderFontButton
        '
        Me.RightHeaderFontButton.BackColor = System.Drawing.SystemColors.Control
        Me.RightHeaderFontButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightHeaderFontButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightHeaderFontButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RightHeaderFontButton.Location = New System.Drawing.Point(159, 322)
        Me.RightHeaderFontButton.Name = "RightHeaderFontButton"
        Me.RightHeaderFontButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RightHeaderFontButton.Size = New System.Drawing.Size(62, 23)
        Me.RightHeaderFontButton.TabIndex = 78
        Me.RightHeaderFontButton.Text = "Font"
        Me.RightHeaderFontButton.UseVisualStyleBackColor = False
        '
        'RightFooterLabel
        '
        Me.RightFooterLabel.AutoSize = True
        Me.RightFooterLabel.BackColor = System.Drawing.Color.Transparent
        Me.RightFooterLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightFooterLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightFooterLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RightFooterLabel.Location = New System.Drawing.Point(297, 209)
        Me.RightFooterLabel.Name = "RightFooterLabel"
        Me.RightFooterLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RightFooterLabel.Size = New System.Drawing.Size(71, 13)
        Me.RightFooterLabel.TabIndex = 89
        Me.RightFooterLabel.Text = "Right Footer:"
        '
        'CenterFooterLabel
        '
        Me.CenterFooterLabel.AutoSize = True
        Me.CenterFooterLabel.BackColor = System.Drawing.Color.Transparent
        Me.CenterFooterLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CenterFooterLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterFooterLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CenterFooterLabel.Location = New System.Drawing.Point(156, 209)
        Me.CenterFooterLabel.Name = "CenterFooterLabel"
        Me.CenterFooterLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterFooterLabel.Size = New System.Drawing.Size(79, 13)
        Me.CenterFooterLabel.TabIndex = 88
        Me.CenterFooterLabel.Text = "Center Footer:"
        '
        'CenterHeaderFontButton
        '
        Me.CenterHeaderFontButton.BackColor = System.Drawing.SystemColors.Control
        Me.CenterHeaderFontButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CenterHeaderFontButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterHeaderFontButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CenterHeaderFontButton.Location = New System.Drawing.Point(298, 136)
        Me.CenterHeaderFontButton.Name = "CenterHeaderFontButton"
        Me.CenterHeaderFontButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterHeaderFontButton.Size = New System.Drawing.Size(62, 23)
        Me.CenterHeaderFontButton.TabIndex = 87
        Me.CenterHeaderFontButton.Text = "Font"
        Me.CenterHeaderFontButton.UseVisualStyleBackColor = False
        '
        'LeftHeaderFontButton
        '
        Me.LeftHeaderFontButton.BackColor = System.Drawing.SystemColors.Control
        Me.LeftHeaderFontButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.LeftHeaderFontButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftHeaderFontButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LeftHeaderFontButton.Location = New System.Drawing.Point(159, 136)
        Me.LeftHeaderFontButton.Name = "LeftHeaderFontButton"
        Me.LeftHeaderFontButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LeftHeaderFontButton.Size = New System.Drawing.Size(62, 23)
        Me.LeftHeaderFontButton.TabIndex = 86
        Me.LeftHeaderFontButton.Text = "Font"
        Me.LeftHeaderFontButton.UseVisualStyleBackColor = False
        '
        'RightHeaderLabel
        '
        Me.RightHeaderLabel.AutoSize = True
        Me.RightHeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.RightHeaderLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightHeaderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightHeaderLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RightHeaderLabel.Location = New System.Drawing.Point(300, 23)
        Me.RightHeaderLabel.Name = "RightHeaderLabel"
        Me.RightHeaderLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RightHeaderLabel.Size = New System.Drawing.Size(74, 13)
        Me.RightHeaderLabel.TabIndex = 85
        Me.RightHeaderLabel.Text = "Right Header:"
        '
        'CenterHeaderLabel
        '
        Me.CenterHeaderLabel.AutoSize = True
        Me.CenterHeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.CenterHeaderLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.CenterHeaderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterHeaderLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CenterHeaderLabel.Location = New System.Drawing.Point(156, 23)
        Me.CenterHeaderLabel.Name = "CenterHeaderLabel"
        Me.CenterHeaderLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterHeaderLabel.Size = New System.Drawing.Size(82, 13)
        Me.CenterHeaderLabel.TabIndex = 84
        Me.CenterHeaderLabel.Text = "Center Header:"
        '
        'RightFooterBox
        '
        Me.RightFooterBox.AcceptsReturn = True
        Me.RightFooterBox.BackColor = System.Drawing.SystemColors.Window
        Me.RightFooterBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RightFooterBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.RightFooterBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightFooterBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RightFooterBox.Location = New System.Drawing.Point(300, 226)
        Me.RightFooterBox.MaxLength = 0
        Me.RightFooterBox.Multiline = True
        Me.RightFooterBox.Name = "RightFooterBox"
        Me.RightFooterBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RightFooterBox.Size = New System.Drawing.Size(142, 90)
        Me.RightFooterBox.TabIndex = 76
        '
        'CenterFooterBox
        '
        Me.CenterFooterBox.AcceptsReturn = True
        Me.CenterFooterBox.BackColor = System.Drawing.SystemColors.Window
        Me.CenterFooterBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CenterFooterBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CenterFooterBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterFooterBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CenterFooterBox.Location = New System.Drawing.Point(159, 226)
        Me.CenterFooterBox.MaxLength = 0
        Me.CenterFooterBox.Multiline = True
        Me.CenterFooterBox.Name = "CenterFooterBox"
        Me.CenterFooterBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterFooterBox.Size = New System.Drawing.Size(142, 90)
        Me.CenterFooterBox.TabIndex = 75
        '
        'LeftFooterBox
        '
        Me.LeftFooterBox.AcceptsReturn = True
        Me.LeftFooterBox.BackColor = System.Drawing.SystemColors.Window
        Me.LeftFooterBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LeftFooterBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.LeftFooterBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftFooterBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LeftFooterBox.Location = New System.Drawing.Point(18, 226)
        Me.LeftFooterBox.MaxLength = 0
        Me.LeftFooterBox.Multiline = True
        Me.LeftFooterBox.Name = "LeftFooterBox"
        Me.LeftFooterBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LeftFooterBox.Size = New System.Drawing.Size(142, 90)
        Me.LeftFooterBox.TabIndex = 74
        '
        'RightHeaderBox
        '
        Me.RightHeaderBox.AcceptsReturn = True
        Me.RightHeaderBox.BackColor = System.Drawing.SystemColors.Window
        Me.RightHeaderBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RightHeaderBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.RightHeaderBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightHeaderBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.RightHeaderBox.Location = New System.Drawing.Point(300, 40)
        Me.RightHeaderBox.MaxLength = 0
        Me.RightHeaderBox.Multiline = True
        Me.RightHeaderBox.Name = "RightHeaderBox"
        Me.RightHeaderBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RightHeaderBox.Size = New System.Drawing.Size(142, 90)
        Me.RightHeaderBox.TabIndex = 72
        '
        'CenterHeaderBox
        '
        Me.CenterHeaderBox.AcceptsReturn = True
        Me.CenterHeaderBox.BackColor = System.Drawing.SystemColors.Window
        Me.CenterHeaderBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CenterHeaderBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.CenterHeaderBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CenterHeaderBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CenterHeaderBox.Location = New System.Drawing.Point(159, 40)
        Me.CenterHeaderBox.MaxLength = 0
        Me.CenterHeaderBox.Multiline = True
        Me.CenterHeaderBox.Name = "CenterHeaderBox"
        Me.CenterHeaderBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CenterHeaderBox.Size = New System.Drawing.Size(142, 90)
        Me.CenterHeaderBox.TabIndex = 71
        '
        'LeftFooterFontButton
        '
        Me.LeftFooterFontButton.BackColor = System.Drawing.SystemColors.Control
        Me.LeftFooterFontButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.LeftFooterFontButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftFooterFontButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LeftFooterFontButton.Location = New System.Drawing.Point(18, 136)
        Me.LeftFooterFontButton.Name = "LeftFooterFontButton"
        Me.LeftFooterFontButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LeftFooterFontButton.Size = New System.Drawing.Size(62, 23)
        Me.LeftFooterFontButton.TabIndex = 73
        Me.LeftFooterFontButton.Text = "Font"
        Me.LeftFooterFontButton.UseVisualStyleBackColor = False
        '
        'RightFooterFontButton
        '
        Me.RightFooterFontButton.BackColor = System.Drawing.SystemColors.Control
        Me.RightFooterFontButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightFooterFontButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RightFooterFontButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RightFooterFontButton.Location = New System.Drawing.Point(18, 322)
        Me.RightFooterFontButton.Name = "RightFooterFontButton"
        Me.RightFooterFontButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.RightFooterFontButton.Size = New System.Drawing.Size(62, 23)
        Me.RightFooterFontButton.TabIndex = 77
        Me.RightFooterFontButton.Text = "Font"
        Me.RightFooterFontButton.UseVisualStyleBackColor = False
        '
        'LeftHeaderBox
        '
        Me.LeftHeaderBox.AcceptsReturn = True
        Me.LeftHeaderBox.BackColor = System.Drawing.SystemColors.Window
        Me.LeftHeaderBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LeftHeaderBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.LeftHeaderBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftHeaderBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.LeftHeaderBox.Location = New System.Drawing.Point(18, 40)
        Me.LeftHeaderBox.MaxLength = 0
        Me.LeftHeaderBox.Multiline = True
        Me.LeftHeaderBox.Name = "LeftHeaderBox"
        Me.LeftHeaderBox.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LeftHeaderBox.Size = New System.Drawing.Size(142, 90)
        Me.LeftHeaderBox.TabIndex = 70
        '
        'LeftHeaderLabel
        '
        Me.LeftHeaderLabel.AutoSize = True
        Me.LeftHeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.LeftHeaderLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LeftHeaderLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftHeaderLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LeftHeaderLabel.Location = New System.Drawing.Point(15, 23)
        Me.LeftHeaderLabel.Name = "LeftHeaderLabel"
        Me.LeftHeaderLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LeftHeaderLabel.Size = New System.Drawing.Size(68, 13)
        Me.LeftHeaderLabel.TabIndex = 78
        Me.LeftHeaderLabel.Text = "Left Header:"
        '
        'LeftFooterLabel
        '
        Me.LeftFooterLabel.AutoSize = True
        Me.LeftFooterLabel.BackColor = System.Drawing.Color.Transparent
        Me.LeftFooterLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.LeftFooterLabel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LeftFooterLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LeftFooterLabel.Location = New System.Drawing.Point(18, 209)
        Me.LeftFooterLabel.Name = "LeftFooterLabel"
        Me.LeftFooterLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LeftFooterLabel.Size = New System.Drawing.Size(65, 13)
        Me.LeftFooterLabel.TabIndex = 79
        Me.LeftFooterLabel.Text = "Left Footer:"
        '
        'CancelButton
        '
        Me.CancelButton.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CancelButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CancelButton.Location = New System.Drawing.Point(391, 423)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CancelButton.Size = New System.Drawing.Size(89, 23)
        Me.CancelButton.TabIndex = 32
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkButton.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkButton.Location = New System.Drawing.Point(292, 423)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.OkButton.Size = New System.Drawing.Size(89, 23)
        Me.OkButton.TabIndex = 31
        Me.OkButton.Text = "&Ok"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'FitPaperCheck
        '
        Me.FitPaperCheck.BackColor = System.Drawing.Color.Transparent
        Me.FitPaperCheck.Cursor = System.Windows.Forms.Cursors.Default
        Me.FitPaperCheck.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FitPaperCheck.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FitPaperCheck.Location = New System.Drawing.Point(280, 168)
        Me.FitPaperCheck.Name = "FitPaperCheck"
        Me.FitPaperCheck.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.FitPaperCheck.Size = New System.Drawing.Size(121, 17)
        Me.FitPaperCheck.TabIndex = 134
        Me.FitPaperCheck.Text = "Fit Paper"
        Me.FitPaperCheck.UseVisualStyleBackColor = False
        '
        'PageSetupDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(490, 455)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.PageTabs)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PageSetupDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Page Setup"
        Me.PageTabs.ResumeLayout(False)
        Me.PageTab.ResumeLayout(False)
        Me.PageTab.PerformLayout()
        CType(Me.TitleColumnsBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TitleRowsBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ZoomBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LandscapePicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PortraitPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MarginsTab.ResumeLayout(False)
        Me.MarginsTab.PerformLayout()
        CType(Me.RightMarginBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomMarginBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TopMarginBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LeftMarginBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderMarginBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FooterMarginBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PagePreviewPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.HeaderFooterTab.ResumeLayout(False)
        Me.HeaderFooterTab.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PageTabs As System.Windows.Forms.TabControl
    Friend WithEvents PageTab As System.Windows.Forms.TabPage
    Friend WithEvents MarginsTab As System.Windows.Forms.TabPage
    Public Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Public WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents HeaderFooterTab As System.Windows.Forms.TabPage
    Public WithEvents FirstRowBox As System.Windows.Forms.TextBox
    Public WithEvents LastRowBox As System.Windows.Forms.TextBox
    Public WithEvents FirstColumnBox As System.Windows.Forms.TextBox
    Public WithEvents LastColumnBox As System.Windows.Forms.TextBox
    Public WithEvents BlackAndWhiteCheck As System.Windows.Forms.CheckBox
    Public WithEvents LandscapeRadio As System.Windows.Forms.RadioButton
    Public WithEvents PortraitRadio As System.Windows.Forms.RadioButton
    Public WithEvents PaperSizeCombo As System.Windows.Forms.ComboBox
    Public WithEvents PrintFixedRowCheck As System.Windows.Forms.CheckBox
    Public WithEvents PrintFixedColumnCheck As System.Windows.Forms.CheckBox
    Public WithEvents HeightBox As System.Windows.Forms.TextBox
    Public WithEvents WidthBox As System.Windows.Forms.TextBox
    Public WithEvents HeightUnitLabel As System.Windows.Forms.Label
    Public WithEvents WidthUnitLabel As System.Windows.Forms.Label
    Public WithEvents RowsFromLabel As System.Windows.Forms.Label
    Public WithEvents RowsArrowLabel As System.Windows.Forms.Label
    Public WithEvents TitleColumnsLabel As System.Windows.Forms.Label
    Public WithEvents TitleRowsLabel As System.Windows.Forms.Label
    Public WithEvents ColumnsFromLabel As System.Windows.Forms.Label
    Public WithEvents ColumnsArrowLabel As System.Windows.Forms.Label
    Public WithEvents PrintLineDark As System.Windows.Forms.Label
    Public WithEvents PrintLineLight As System.Windows.Forms.Label
    Public WithEvents NormalSizeLabel As System.Windows.Forms.Label
    Public WithEvents AdjustToLabel As System.Windows.Forms.Label
    Public WithEvents ScalingLabel As System.Windows.Forms.Label
    Public WithEvents LandscapePicture As System.Windows.Forms.PictureBox
    Public WithEvents PortraitPicture As System.Windows.Forms.PictureBox
    Public WithEvents OrientationLabel As System.Windows.Forms.Label
    Public WithEvents OrientationLineDark As System.Windows.Forms.Label
    Public WithEvents PaperSizeLabel As System.Windows.Forms.Label
    Public WithEvents SizeLabel As System.Windows.Forms.Label
    Public WithEvents PrintAreaLabel As System.Windows.Forms.Label
    Public WithEvents PaperSizeLineDark As System.Windows.Forms.Label
    Public WithEvents ScalingLineDark As System.Windows.Forms.Label
    Public WithEvents PrintTitlesLineDark As System.Windows.Forms.Label
    Public WithEvents PrintTitlesLabel As System.Windows.Forms.Label
    Public WithEvents PrintAreaLineDark As System.Windows.Forms.Label
    Public WithEvents PrintLabel As System.Windows.Forms.Label
    Public WithEvents HeightLabel As System.Windows.Forms.Label
    Public WithEvents WidthLabel As System.Windows.Forms.Label
    Public WithEvents OrientationLineLight As System.Windows.Forms.Label
    Public WithEvents PaperSizeLineLight As System.Windows.Forms.Label
    Public WithEvents ScalingLineLight As System.Windows.Forms.Label
    Public WithEvents PrintTitlesLineLight As System.Windows.Forms.Label
    Public WithEvents PrintAreaLineLight As System.Windows.Forms.Label
    Public WithEvents CenterHorizontallyCheck As System.Windows.Forms.CheckBox
    Public WithEvents CenterVerticallyCheck As System.Windows.Forms.CheckBox
    Public WithEvents HeaderMarginLine As System.Windows.Forms.Label
    Public WithEvents LeftMarginLine As System.Windows.Forms.Label
    Public WithEvents TopLabel As System.Windows.Forms.Label
    Public WithEvents BottomLabel As System.Windows.Forms.Label
    Public WithEvents LeftLabel As System.Windows.Forms.Label
    Public WithEvents RightLabel As System.Windows.Forms.Label
    Public WithEvents HeaderLabel As System.Windows.Forms.Label
    Public WithEvents FooterLabel As System.Windows.Forms.Label
    Public WithEvents CenterOnPageLabel As System.Windows.Forms.Label
    Public WithEvents CenterOnPageLineDark As System.Windows.Forms.Label
    Public WithEvents TopMarginLine As System.Windows.Forms.Label
    Public WithEvents BottomMarginLine As System.Windows.Forms.Label
    Public WithEvents FooterMarginLine As System.Windows.Forms.Label
    Public WithEvents RightMarginLine As System.Windows.Forms.Label
    Public WithEvents CenterOnPageLineLight As System.Windows.Forms.Label
    Public WithEvents PagePreviewPicture As System.Windows.Forms.PictureBox
    Public WithEvents PagePreviewFrame As System.Windows.Forms.Label
    Public WithEvents RightFooterBox As System.Windows.Forms.TextBox
    Public WithEvents CenterFooterBox As System.Windows.Forms.TextBox
    Public WithEvents LeftFooterBox As System.Windows.Forms.TextBox
    Public WithEvents RightHeaderBox As System.Windows.Forms.TextBox
    Public WithEvents CenterHeaderBox As System.Windows.Forms.TextBox
    Public WithEvents LeftFooterFontButton As System.Windows.Forms.Button
    Public WithEvents RightFooterFontButton As System.Windows.Forms.Button
    Public WithEvents LeftHeaderBox As System.Windows.Forms.TextBox
    Public WithEvents LeftHeaderLabel As System.Windows.Forms.Label
    Public WithEvents LeftFooterLabel As System.Windows.Forms.Label
    Friend WithEvents _fontDialog As System.Windows.Forms.FontDialog
    Friend WithEvents TitleColumnsBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents TitleRowsBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents ZoomBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents RightMarginBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents BottomMarginBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents TopMarginBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents LeftMarginBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents HeaderMarginBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents FooterMarginBox As System.Windows.Forms.NumericUpDown
    Public WithEvents RightHeaderLabel As System.Windows.Forms.Label
    Public WithEvents CenterHeaderLabel As System.Windows.Forms.Label
    Public WithEvents CenterHeaderFontButton As System.Windows.Forms.Button
    Public WithEvents LeftHeaderFontButton As System.Windows.Forms.Button
    Public WithEvents RightFooterLabel As System.Windows.Forms.Label
    Public WithEvents CenterFooterLabel As System.Windows.Forms.Label
    Public WithEvents CenterFooterFontButton As System.Windows.Forms.Button
    Public WithEvents RightHeaderFontButton As System.Windows.Forms.Button
    Public WithEvents PrintGridlinesCheck As System.Windows.Forms.CheckBox
    Public WithEvents FitPaperCheck As System.Windows.Forms.CheckBox
#End Region 
End Class
