<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SizeDialog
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Text13 = New System.Windows.Forms.TextBox
        Me.Text12 = New System.Windows.Forms.TextBox
        Me.Text11 = New System.Windows.Forms.TextBox
        Me.Text10 = New System.Windows.Forms.TextBox
        Me.Option11 = New System.Windows.Forms.RadioButton
        Me.Option10 = New System.Windows.Forms.RadioButton
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(12, 36)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(232, 24)
        Me.Label1.TabIndex = 27
        Me.Label1.Text = "Enter the Size Factor(s) below:"
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Location = New System.Drawing.Point(29, 231)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(48, 24)
        Me.Label13.TabIndex = 26
        Me.Label13.Text = "Z:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Location = New System.Drawing.Point(29, 199)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(48, 24)
        Me.Label12.TabIndex = 25
        Me.Label12.Text = "Y:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(29, 167)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(48, 24)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "X:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(13, 95)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 24)
        Me.Label10.TabIndex = 23
        Me.Label10.Text = "XYZ Ratio:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Text13
        '
        Me.Text13.Location = New System.Drawing.Point(85, 231)
        Me.Text13.Name = "Text13"
        Me.Text13.Size = New System.Drawing.Size(136, 20)
        Me.Text13.TabIndex = 19
        Me.Text13.Text = "1"
        '
        'Text12
        '
        Me.Text12.Location = New System.Drawing.Point(85, 199)
        Me.Text12.Name = "Text12"
        Me.Text12.Size = New System.Drawing.Size(136, 20)
        Me.Text12.TabIndex = 17
        Me.Text12.Text = "1"
        '
        'Text11
        '
        Me.Text11.Location = New System.Drawing.Point(85, 167)
        Me.Text11.Name = "Text11"
        Me.Text11.Size = New System.Drawing.Size(136, 20)
        Me.Text11.TabIndex = 15
        Me.Text11.Text = "1"
        '
        'Text10
        '
        Me.Text10.Location = New System.Drawing.Point(85, 95)
        Me.Text10.Name = "Text10"
        Me.Text10.Size = New System.Drawing.Size(136, 20)
        Me.Text10.TabIndex = 14
        '
        'Option11
        '
        Me.Option11.BackColor = System.Drawing.Color.Transparent
        Me.Option11.Location = New System.Drawing.Point(45, 135)
        Me.Option11.Name = "Option11"
        Me.Option11.Size = New System.Drawing.Size(192, 24)
        Me.Option11.TabIndex = 18
        Me.Option11.Text = "Individual"
        Me.Option11.UseVisualStyleBackColor = False
        '
        'Option10
        '
        Me.Option10.BackColor = System.Drawing.Color.Transparent
        Me.Option10.Checked = True
        Me.Option10.Location = New System.Drawing.Point(45, 63)
        Me.Option10.Name = "Option10"
        Me.Option10.Size = New System.Drawing.Size(192, 24)
        Me.Option10.TabIndex = 16
        Me.Option10.TabStop = True
        Me.Option10.Text = "Proportional"
        Me.Option10.UseVisualStyleBackColor = False
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(262, 97)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(74, 25)
        Me.Button3.TabIndex = 22
        Me.Button3.Text = "Help"
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(262, 64)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(74, 25)
        Me.Button2.TabIndex = 21
        Me.Button2.Text = "Cancel"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(262, 31)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(74, 25)
        Me.Button1.TabIndex = 20
        Me.Button1.Text = "OK"
        '
        'SizeDialog
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(358, 262)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Text13)
        Me.Controls.Add(Me.Text12)
        Me.Controls.Add(Me.Text11)
        Me.Controls.Add(Me.Text10)
        Me.Controls.Add(Me.Option11)
        Me.Controls.Add(Me.Option10)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "SizeDialog"
        Me.Text = "SizeDialog"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Text13 As System.Windows.Forms.TextBox
    Friend WithEvents Text12 As System.Windows.Forms.TextBox
    Friend WithEvents Text11 As System.Windows.Forms.TextBox
    Friend WithEvents Text10 As System.Windows.Forms.TextBox
    Friend WithEvents Option11 As System.Windows.Forms.RadioButton
    Friend WithEvents Option10 As System.Windows.Forms.RadioButton
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
