<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DropDownComboBox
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
        Me.ArrowButton = New System.Windows.Forms.PictureBox()
        Me.DropList = New System.Windows.Forms.ListBox()
        Me.DropTimer = New System.Windows.Forms.Timer(Me.components)
        Me.EditBox = New MaskedTextInput()
        CType(Me.ArrowButton, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ArrowButton
        '
        Me.ArrowButton.BackColor = System.Drawing.Color.Gainsboro
        Me.ArrowButton.Location = New System.Drawing.Point(126, 19)
        Me.ArrowButton.Name = "ArrowButton"
        Me.ArrowButton.Size = New System.Drawing.Size(18, 21)
        Me.ArrowButton.TabIndex = 12
        Me.ArrowButton.TabStop = False
        '
        'DropList
        '
        Me.DropList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DropList.FormattingEnabled = True
        Me.DropList.ItemHeight = 12
        Me.DropList.Location = New System.Drawing.Point(13, 73)
        Me.DropList.Name = "DropList"
        Me.DropList.Size = New System.Drawing.Size(143, 110)
        Me.DropList.TabIndex = 14
        '
        'DropTimer
        '
        Me.DropTimer.Interval = 1
        '
        'EditBox
        '
        Me.EditBox.DecimalLength = CType(-1, Short)
        Me.EditBox.EditMask = RenteTia.EditMask.Any
        Me.EditBox.KeyFromGrid = False
        Me.EditBox.Location = New System.Drawing.Point(13, 19)
        Me.EditBox.Name = "EditBox"
        Me.EditBox.ShowContextMenu = True
        Me.EditBox.Size = New System.Drawing.Size(107, 21)
        Me.EditBox.TabIndex = 13
        '
        'DropDownComboBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.DropList)
        Me.Controls.Add(Me.EditBox)
        Me.Controls.Add(Me.ArrowButton)
        Me.DoubleBuffered = True
        Me.Name = "DropDownComboBox"
        Me.Size = New System.Drawing.Size(193, 244)
        CType(Me.ArrowButton, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents EditBox As RenteTia.MaskedTextInput
    Friend WithEvents ArrowButton As System.Windows.Forms.PictureBox
    Friend WithEvents DropList As System.Windows.Forms.ListBox
    Friend WithEvents DropTimer As System.Windows.Forms.Timer

End Class
