<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrintPreviewForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrintPreviewForm))
        Me.PreviewPanel = New System.Windows.Forms.Panel
        Me.PagePreview = New System.Windows.Forms.PictureBox
        Me.ShadowPage = New System.Windows.Forms.PictureBox
        Me.PrintButton = New System.Windows.Forms.ToolStripButton
        Me.PageSetupButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomDropDown = New System.Windows.Forms.ToolStripDropDownButton
        Me.Zoom25Item = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom40Item = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom50Item = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom75Item = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomActualItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom150Item = New System.Windows.Forms.ToolStripMenuItem
        Me.Zoom200Item = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomFitItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.PreviousPageButton = New System.Windows.Forms.ToolStripButton
        Me.NextPageButton = New System.Windows.Forms.ToolStripButton
        Me.PageNumberBox = New System.Windows.Forms.ToolStripTextBox
        Me.PageCountBox = New System.Windows.Forms.ToolStripTextBox
        Me.PageSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.CloseButton = New System.Windows.Forms.ToolStripButton
        Me.ToolBar = New System.Windows.Forms.ToolStrip
        Me.HorizontalScrollBar = New RenteTia.ScrollBarControl
        Me.VerticalScrollBar = New RenteTia.ScrollBarControl
        Me.PreviewPanel.SuspendLayout()
        CType(Me.PagePreview, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ShadowPage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'PreviewPanel
        '
        Me.PreviewPanel.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.PreviewPanel.Controls.Add(Me.PagePreview)
        Me.PreviewPanel.Controls.Add(Me.ShadowPage)
        Me.PreviewPanel.Location = New System.Drawing.Point(6, 29)
        Me.PreviewPanel.Name = "PreviewPanel"
        Me.PreviewPanel.Size = New System.Drawing.Size(578, 452)
        Me.PreviewPanel.TabIndex = 1
        '
        'PagePreview
        '
        Me.PagePreview.BackColor = System.Drawing.Color.White
        Me.PagePreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PagePreview.Location = New System.Drawing.Point(25, 20)
        Me.PagePreview.Name = "PagePreview"
        Me.PagePreview.Size = New System.Drawing.Size(195, 257)
        Me.PagePreview.TabIndex = 1
        Me.PagePreview.TabStop = False
        '
        'ShadowPage
        '
        Me.ShadowPage.BackColor = System.Drawing.Color.Black
        Me.ShadowPage.Location = New System.Drawing.Point(30, 25)
        Me.ShadowPage.Name = "ShadowPage"
        Me.ShadowPage.Size = New System.Drawing.Size(195, 257)
        Me.ShadowPage.TabIndex = 0
        Me.ShadowPage.TabStop = False
        '
        'PrintButton
        '
        Me.PrintButton.Image = CType(resources.GetObject("ccp.Image"), System.Drawing.Image)
        Me.PrintButton.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.PrintButton.Name = "PrintButton"
        Me.PrintButton.Size = New System.Drawing.Size(54, 22)
        Me.PrintButton.Text = "Print"
        Me.PrintButton.ToolTipText = "Print"
        '
        'PageSetupButton
        '
        Me.PageSetupButton.Image = CType(resources.GetObject("ccl.Image"), System.Drawing.Image)
        Me.PageSetupButton.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.PageSetupButton.Name = "PageSetupButton"
        Me.PageSetupButton.Size = New System.Drawing.Size(94, 22)
        Me.PageSetupButton.Text = "Page Setup"
        Me.PageSetupButton.ToolTipText = "Page Setup"
        '
        'ZoomDropDown
        '
        Me.ZoomDropDown.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Zoom25Item, Me.Zoom40Item, Me.Zoom50Item, Me.Zoom75Item, Me.ZoomActualItem, Me.Zoom150Item, Me.Zoom200Item, Me.ZoomFitItem})
        Me.ZoomDropDown.Image = CType(resources.GetObject("ccr.Image"), System.Drawing.Image)
        Me.ZoomDropDown.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomDropDown.Margin = New System.Windows.Forms.Padding(0, 1, 5, 2)
        Me.ZoomDropDown.Name = "ZoomDropDown"
        Me.ZoomDropDown.Size = New System.Drawing.Size(69, 22)
        Me.ZoomDropDown.Text = "100%"
        Me.ZoomDropDown.ToolTipText = "Zoom"
        '
        'Zoom25Item
        '
        Me.Zoom25Item.Name = "Zoom25Item"
        Me.Zoom25Item.Size = New System.Drawing.Size(152, 22)
        Me.Zoom25Item.Text = "25%"
        '
        'Zoom40Item
        '
        Me.Zoom40Item.Name = "Zoom40Item"
        Me.Zoom40Item.Size = New System.Drawing.Size(152, 22)
        Me.Zoom40Item.Text = "40%"
        '
        'Zoom50Item
        '
        Me.Zoom50Item.Name = "Zoom50Item"
        Me.Zoom50Item.Size = New System.Drawing.Size(152, 22)
        Me.Zoom50Item.Text = "50%"
        '
        'Zoom75Item
        '
        Me.Zoom75Item.Name = "Zoom75Item"
        Me.Zoom75Item.Size = New System.Drawing.Size(152, 22)
        Me.Zoom75Item.Text = "75%"
        '
        'ZoomActualItem
        '
        Me.ZoomActualItem.Image = CType(resources.GetObject("ccs.Image"), System.Drawing.Image)
        Me.ZoomActualItem.Name = "ZoomActualItem"
        Me.ZoomActualItem.Size = New System.Drawing.Size(152, 22)
        Me.ZoomActualItem.Text = "Actual Size"
        '
        'Zoom150Item
        '
        Me.Zoom150Item.Name = "Zoom150Item"
        Me.Zoom150Item.Size = New System.Drawing.Size(152, 22)
        Me.Zoom150Item.Text = "150%"
        '
        'Zoom200Item
        '
        Me.Zoom200Item.Name = "Zoom200Item"
        Me.Zoom200Item.Size = New System.Drawing.Size(152, 22)
        Me.Zoom200Item.Text = "200%"
        '
        'ZoomFitItem
        '
        Me.ZoomFitItem.Image = CType(resources.GetObject("cch.Image"), System.Drawing.Image)
        Me.ZoomFitItem.Name = "ZoomFitItem"
        Me.ZoomFitItem.Size = New System.Drawing.Size(152, 22)
        Me.ZoomFitItem.Text = "Fit Window"
        '
        'ZoomSeparator
        '
        Me.ZoomSeparator.Name = "ZoomSeparator"
        Me.ZoomSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'PreviousPageButton
        '
        Me.PreviousPageButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PreviousPageButton.Image = CType(resources.GetObject("ccn.Image"), System.Drawing.Image)
        Me.PreviousPageButton.Margin = New System.Windows.Forms.Padding(5, 1, 5, 2)
        Me.PreviousPageButton.Name = "PreviousPageButton"
        Me.PreviousPageButton.Size = New System.Drawing.Size(23, 22)
        Me.PreviousPageButton.Text = "Previous Page"
        Me.PreviousPageButton.ToolTipText = "Previous Page"
        '
        'NextPageButton
        '
        Me.NextPageButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NextPageButton.Image = CType(resources.GetObject("ccj.Image"), System.Drawing.Image)
        Me.NextPageButton.Margin = New System.Windows.Forms.Padding(5, 1, 5, 2)
        Me.NextPageButton.Name = "NextPageButton"
        Me.NextPageButton.Size = New System.Drawing.Size(23, 22)
        Me.NextPageButton.Text = "Next Page"
        Me.NextPageButton.ToolTipText = "Next Page"
        '
        'PageNumberBox
        '
        Me.PageNumberBox.AutoSize = False
        Me.PageNumberBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PageNumberBox.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PageNumberBox.Margin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.PageNumberBox.Name = "PageNumberBox"
        Me.PageNumberBox.Size = New System.Drawing.Size(40, 16)
        Me.PageNumberBox.Text = "1"
        Me.PageNumberBox.TextBoxTextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.PageNumberBox.ToolTipText = "Page Number"
        '
        'PageCountBox
        '
        Me.PageCountBox.AutoSize = False
        Me.PageCountBox.BackColor = System.Drawing.Color.White
        Me.PageCountBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PageCountBox.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PageCountBox.Margin = New System.Windows.Forms.Padding(0)
        Me.PageCountBox.Name = "PageCountBox"
        Me.PageCountBox.ReadOnly = True
        Me.PageCountBox.Size = New System.Drawing.Size(45, 16)
        Me.PageCountBox.Text = "/1"
        Me.PageCountBox.ToolTipText = "Page Number"
        '
        'PageSeparator
        '
        Me.PageSeparator.Margin = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.PageSeparator.Name = "PageSeparator"
        Me.PageSeparator.Size = New System.Drawing.Size(6, 25)
        '
        'CloseButton
        '
        Me.CloseButton.Image = CType(resources.GetObject("ccf.Image"), System.Drawing.Image)
        Me.CloseButton.Margin = New System.Windows.Forms.Padding(5, 1, 5, 2)
        Me.CloseButton.Name = "CloseButton"
        Me.CloseButton.Size = New System.Drawing.Size(60, 22)
        Me.CloseButton.Text = "Close"
        Me.CloseButton.ToolTipText = "Close"
        '
        'ToolBar
        '
        Me.ToolBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrintButton, Me.PageSetupButton, Me.ZoomDropDown, Me.ZoomSeparator, Me.PreviousPageButton, Me.NextPageButton, Me.PageNumberBox, Me.PageCountBox, Me.PageSeparator, Me.CloseButton})
        Me.ToolBar.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar.Name = "ToolBar"
        Me.ToolBar.Size = New System.Drawing.Size(655, 25)
        Me.ToolBar.TabIndex = 0
        Me.ToolBar.Text = "ToolStrip"
        '
        'HorizontalScrollBar
        '
        Me.HorizontalScrollBar.ChangeDelay = 500
        Me.HorizontalScrollBar.ChangeFrequency = 50
        Me.HorizontalScrollBar.LargeChange = 10
        Me.HorizontalScrollBar.Location = New System.Drawing.Point(6, 486)
        Me.HorizontalScrollBar.Maxinum = 100
        Me.HorizontalScrollBar.Mininum = 0
        Me.HorizontalScrollBar.Name = "HorizontalScrollBar"
        Me.HorizontalScrollBar.Orientation = RenteTia.ScrollBarControl.sbOrientationCts.Horizontal
        Me.HorizontalScrollBar.ShowButtons = True
        Me.HorizontalScrollBar.Size = New System.Drawing.Size(575, 18)
        Me.HorizontalScrollBar.SmallChange = 1
        Me.HorizontalScrollBar.TabIndex = 3
        Me.HorizontalScrollBar.Value = 0
        Me.HorizontalScrollBar.VisualStyle = RenteTia.ScrollBarControl.sbStyleCts.scrThemed
        '
        'VerticalScrollBar
        '
        Me.VerticalScrollBar.ChangeDelay = 500
        Me.VerticalScrollBar.ChangeFrequency = 50
        Me.VerticalScrollBar.LargeChange = 10
        Me.VerticalScrollBar.Location = New System.Drawing.Point(590, 26)
        Me.VerticalScrollBar.Maxinum = 100
        Me.VerticalScrollBar.Mininum = 0
        Me.VerticalScrollBar.Name = "VerticalScrollBar"
        Me.VerticalScrollBar.Orientation = RenteTia.ScrollBarControl.sbOrientationCts.Vertical
        Me.VerticalScrollBar.ShowButtons = True
        Me.VerticalScrollBar.Size = New System.Drawing.Size(18, 451)
        Me.VerticalScrollBar.SmallChange = 1
        Me.VerticalScrollBar.TabIndex = 2
        Me.VerticalScrollBar.Value = 0
        Me.VerticalScrollBar.VisualStyle = RenteTia.ScrollBarControl.sbStyleCts.scrThemed
        '
        'PrintPreviewForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(655, 551)
        Me.Controls.Add(Me.HorizontalScrollBar)
        Me.Controls.Add(Me.VerticalScrollBar)
        Me.Controls.Add(Me.PreviewPanel)
        Me.Controls.Add(Me.ToolBar)
        Me.Name = "PrintPreviewForm"
        Me.Text = "Print Preview"
        Me.PreviewPanel.ResumeLayout(False)
        CType(Me.PagePreview, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ShadowPage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolBar.ResumeLayout(False)
        Me.ToolBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PreviewPanel As System.Windows.Forms.Panel
    Friend WithEvents VerticalScrollBar As RenteTia.ScrollBarControl
    Friend WithEvents HorizontalScrollBar As RenteTia.ScrollBarControl
    Friend WithEvents ShadowPage As System.Windows.Forms.PictureBox
    Friend WithEvents PagePreview As System.Windows.Forms.PictureBox
    Friend WithEvents PrintButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PageSetupButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ZoomDropDown As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents Zoom25Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom40Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom50Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom75Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomActualItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom150Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Zoom200Item As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PreviousPageButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents NextPageButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PageNumberBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents PageCountBox As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents PageSeparator As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CloseButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolBar As System.Windows.Forms.ToolStrip
    Friend WithEvents ZoomFitItem As System.Windows.Forms.ToolStripMenuItem
End Class
