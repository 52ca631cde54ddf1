<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MaskedEditControl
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
        Me.EditBox = New MaskedTextInput()
        Me.SuspendLayout()
        '
        'EditBox
        '
        Me.EditBox.DecimalLength = -1
        Me.EditBox.EditMask = RenteTia.EditMask.Any
        Me.EditBox.KeyFromGrid = False
        Me.EditBox.Location = New System.Drawing.Point(31, 18)
        Me.EditBox.Name = "EditBox"
        Me.EditBox.ShowContextMenu = True
        Me.EditBox.Size = New System.Drawing.Size(107, 21)
        Me.EditBox.TabIndex = 0
        '
        'MaskedEditControl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.EditBox)
        Me.Name = "MaskedEditControl"
        Me.Size = New System.Drawing.Size(168, 57)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EditBox As MaskedTextInput
End Class
