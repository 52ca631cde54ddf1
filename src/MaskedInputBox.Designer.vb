<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaskedInputBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaskedInputBox))
        Me.EditBox = New RenteTia.MaskedTextInput
        Me.BrowseButton = New System.Windows.Forms.PictureBox
        CType(Me.BrowseButton, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'EditBox
        '
        Me.EditBox.DecimalLength = -1
        Me.EditBox.EditMask = RenteTia.EditMask.Any
        Me.EditBox.KeyFromGrid = False
        Me.EditBox.Location = New System.Drawing.Point(15, 13)
        Me.EditBox.Name = "EditBox"
        Me.EditBox.ShowContextMenu = True
        Me.EditBox.Size = New System.Drawing.Size(97, 21)
        Me.EditBox.TabIndex = 0
        '
        'BrowseButton
        '
        Me.BrowseButton.Image = CType(resources.GetObject("BrowseButton.Image"), System.Drawing.Image)
        Me.BrowseButton.Location = New System.Drawing.Point(125, 13)
        Me.BrowseButton.Name = "BrowseButton"
        Me.BrowseButton.Size = New System.Drawing.Size(18, 21)
        Me.BrowseButton.TabIndex = 1
        Me.BrowseButton.TabStop = False
        '
        'MaskedInputBox
        '
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.EditBox)
        Me.Name = "MaskedInputBox"
        Me.Size = New System.Drawing.Size(156, 48)
        CType(Me.BrowseButton, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EditBox As MaskedTextInput
    Friend WithEvents BrowseButton As System.Windows.Forms.PictureBox

End Class
