<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditPicture
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Alpha_VScrollBar = New System.Windows.Forms.VScrollBar
        Me.Green_VScrollBar = New System.Windows.Forms.VScrollBar
        Me.Blue_VScrollBar = New System.Windows.Forms.VScrollBar
        Me.Red_VScrollBar = New System.Windows.Forms.VScrollBar
        Me.Gamma_VScrollBar = New System.Windows.Forms.VScrollBar
        Me.Bright_VScrollBar = New System.Windows.Forms.VScrollBar
        Me.Button4 = New System.Windows.Forms.Button
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(273, 102)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(80, 32)
        Me.Button3.TabIndex = 6
        Me.Button3.Text = "Help"
        Me.Button3.Visible = False
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(273, 62)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(80, 32)
        Me.Button2.TabIndex = 5
        Me.Button2.Text = "Cancel"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(273, 22)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 32)
        Me.Button1.TabIndex = 4
        Me.Button1.Text = "OK"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(3, 3)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(251, 169)
        Me.PictureBox1.TabIndex = 10
        Me.PictureBox1.TabStop = False
        '
        'Alpha_VScrollBar
        '
        Me.Alpha_VScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Alpha_VScrollBar.LargeChange = 1
        Me.Alpha_VScrollBar.Location = New System.Drawing.Point(102, 198)
        Me.Alpha_VScrollBar.Name = "Alpha_VScrollBar"
        Me.Alpha_VScrollBar.Size = New System.Drawing.Size(17, 109)
        Me.Alpha_VScrollBar.TabIndex = 16
        '
        'Green_VScrollBar
        '
        Me.Green_VScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Green_VScrollBar.LargeChange = 1
        Me.Green_VScrollBar.Location = New System.Drawing.Point(191, 198)
        Me.Green_VScrollBar.Name = "Green_VScrollBar"
        Me.Green_VScrollBar.Size = New System.Drawing.Size(17, 109)
        Me.Green_VScrollBar.TabIndex = 15
        '
        'Blue_VScrollBar
        '
        Me.Blue_VScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Blue_VScrollBar.LargeChange = 1
        Me.Blue_VScrollBar.Location = New System.Drawing.Point(230, 198)
        Me.Blue_VScrollBar.Name = "Blue_VScrollBar"
        Me.Blue_VScrollBar.Size = New System.Drawing.Size(17, 109)
        Me.Blue_VScrollBar.TabIndex = 14
        '
        'Red_VScrollBar
        '
        Me.Red_VScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Red_VScrollBar.LargeChange = 1
        Me.Red_VScrollBar.Location = New System.Drawing.Point(152, 198)
        Me.Red_VScrollBar.Name = "Red_VScrollBar"
        Me.Red_VScrollBar.Size = New System.Drawing.Size(17, 109)
        Me.Red_VScrollBar.TabIndex = 13
        '
        'Gamma_VScrollBar
        '
        Me.Gamma_VScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Gamma_VScrollBar.LargeChange = 1
        Me.Gamma_VScrollBar.Location = New System.Drawing.Point(63, 198)
        Me.Gamma_VScrollBar.Name = "Gamma_VScrollBar"
        Me.Gamma_VScrollBar.Size = New System.Drawing.Size(17, 109)
        Me.Gamma_VScrollBar.TabIndex = 12
        '
        'Bright_VScrollBar
        '
        Me.Bright_VScrollBar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Bright_VScrollBar.LargeChange = 1
        Me.Bright_VScrollBar.Location = New System.Drawing.Point(24, 198)
        Me.Bright_VScrollBar.Name = "Bright_VScrollBar"
        Me.Bright_VScrollBar.Size = New System.Drawing.Size(17, 109)
        Me.Bright_VScrollBar.TabIndex = 11
        '
        'Button4
        '
        Me.Button4.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.Button4.Location = New System.Drawing.Point(273, 225)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(60, 24)
        Me.Button4.TabIndex = 17
        Me.Button4.Text = "Reset"
        '
        'CheckBox1
        '
        Me.CheckBox1.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(273, 274)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(64, 17)
        Me.CheckBox1.TabIndex = 18
        Me.CheckBox1.Text = "Preview"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'EditPicture
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(371, 323)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Alpha_VScrollBar)
        Me.Controls.Add(Me.Green_VScrollBar)
        Me.Controls.Add(Me.Blue_VScrollBar)
        Me.Controls.Add(Me.Red_VScrollBar)
        Me.Controls.Add(Me.Gamma_VScrollBar)
        Me.Controls.Add(Me.Bright_VScrollBar)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.MinimizeBox = False
        Me.Name = "EditPicture"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Picture Editor"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Alpha_VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Green_VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Blue_VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Red_VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Gamma_VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Bright_VScrollBar As System.Windows.Forms.VScrollBar
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
End Class
