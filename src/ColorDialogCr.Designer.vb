<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorDialogCr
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
        Me.components = New System.ComponentModel.Container
        Me.Label10 = New System.Windows.Forms.Label
        Me.LayerColorsCb = New System.Windows.Forms.ComboBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.ARGBtb = New System.Windows.Forms.TextBox
        Me.CustomText = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.KnownColorsCb = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Btb = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Gtb = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Rtb = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.AlphaTb = New System.Windows.Forms.TextBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.CustomList = New System.Windows.Forms.ListBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ColorMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ColorGrid1 = New Gartaria.ColorGrid
        Me.ColorPanel1 = New Gartaria.ColorPanel
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ColorMenuStrip.SuspendLayout()
        CType(Me.ColorGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(491, 265)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 13)
        Me.Label10.TabIndex = 49
        Me.Label10.Text = "Layer Colors"
        '
        'LayerColorsCb
        '
        Me.LayerColorsCb.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.LayerColorsCb.FormattingEnabled = True
        Me.LayerColorsCb.Location = New System.Drawing.Point(467, 236)
        Me.LayerColorsCb.Name = "LayerColorsCb"
        Me.LayerColorsCb.Size = New System.Drawing.Size(108, 21)
        Me.LayerColorsCb.TabIndex = 48
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(221, 388)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(73, 13)
        Me.Label9.TabIndex = 47
        Me.Label9.Text = "Custom Name"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(336, 127)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 46
        Me.Label8.Text = "ARGB"
        '
        'ARGBtb
        '
        Me.ARGBtb.Location = New System.Drawing.Point(377, 124)
        Me.ARGBtb.Name = "ARGBtb"
        Me.ARGBtb.Size = New System.Drawing.Size(79, 20)
        Me.ARGBtb.TabIndex = 45
        '
        'CustomText
        '
        Me.CustomText.Location = New System.Drawing.Point(205, 365)
        Me.CustomText.Name = "CustomText"
        Me.CustomText.Size = New System.Drawing.Size(100, 20)
        Me.CustomText.TabIndex = 44
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(59, 388)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(74, 13)
        Me.Label7.TabIndex = 43
        Me.Label7.Text = "Custom Colors"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(486, 200)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(72, 13)
        Me.Label6.TabIndex = 42
        Me.Label6.Text = "Known Colors"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.Location = New System.Drawing.Point(196, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(131, 109)
        Me.PictureBox1.TabIndex = 41
        Me.PictureBox1.TabStop = False
        '
        'KnownColorsCb
        '
        Me.KnownColorsCb.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.KnownColorsCb.FormattingEnabled = True
        Me.KnownColorsCb.Location = New System.Drawing.Point(467, 171)
        Me.KnownColorsCb.Name = "KnownColorsCb"
        Me.KnownColorsCb.Size = New System.Drawing.Size(108, 21)
        Me.KnownColorsCb.TabIndex = 40
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(359, 94)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(14, 13)
        Me.Label5.TabIndex = 39
        Me.Label5.Text = "B"
        '
        'Btb
        '
        Me.Btb.Location = New System.Drawing.Point(377, 91)
        Me.Btb.Name = "Btb"
        Me.Btb.Size = New System.Drawing.Size(79, 20)
        Me.Btb.TabIndex = 38
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(358, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(15, 13)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "G"
        '
        'Gtb
        '
        Me.Gtb.Location = New System.Drawing.Point(377, 65)
        Me.Gtb.Name = "Gtb"
        Me.Gtb.Size = New System.Drawing.Size(79, 20)
        Me.Gtb.TabIndex = 36
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(358, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(15, 13)
        Me.Label3.TabIndex = 35
        Me.Label3.Text = "R"
        '
        'Rtb
        '
        Me.Rtb.Location = New System.Drawing.Point(377, 39)
        Me.Rtb.Name = "Rtb"
        Me.Rtb.Size = New System.Drawing.Size(79, 20)
        Me.Rtb.TabIndex = 34
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(358, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(14, 13)
        Me.Label2.TabIndex = 33
        Me.Label2.Text = "A"
        '
        'AlphaTb
        '
        Me.AlphaTb.Location = New System.Drawing.Point(377, 13)
        Me.AlphaTb.Name = "AlphaTb"
        Me.AlphaTb.Size = New System.Drawing.Size(79, 20)
        Me.AlphaTb.TabIndex = 32
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(339, 370)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(100, 23)
        Me.Button4.TabIndex = 31
        Me.Button4.Text = "Add to Custom"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(221, 127)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 30
        Me.Label1.Text = "Selected Color"
        '
        'CustomList
        '
        Me.CustomList.AllowDrop = True
        Me.CustomList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CustomList.FormattingEnabled = True
        Me.CustomList.HorizontalScrollbar = True
        Me.CustomList.ItemHeight = 18
        Me.CustomList.Location = New System.Drawing.Point(6, 160)
        Me.CustomList.Name = "CustomList"
        Me.CustomList.Size = New System.Drawing.Size(176, 220)
        Me.CustomList.TabIndex = 29
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(495, 94)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(80, 32)
        Me.Button3.TabIndex = 52
        Me.Button3.Text = "Help"
        Me.Button3.Visible = False
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(495, 54)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(80, 32)
        Me.Button2.TabIndex = 51
        Me.Button2.Text = "Cancel"
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(495, 14)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 32)
        Me.Button1.TabIndex = 50
        Me.Button1.Text = "OK"
        '
        'ColorMenuStrip
        '
        Me.ColorMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteToolStripMenuItem, Me.RenameToolStripMenuItem})
        Me.ColorMenuStrip.Name = "ContextMenuStrip1"
        Me.ColorMenuStrip.Size = New System.Drawing.Size(127, 48)
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.RenameToolStripMenuItem.Text = "Rename..."
        '
        'ColorGrid1
        '
        Me.ColorGrid1.BackColor = System.Drawing.Color.White
        Me.ColorGrid1.Location = New System.Drawing.Point(6, 12)
        Me.ColorGrid1.Name = "ColorGrid1"
        Me.ColorGrid1.Size = New System.Drawing.Size(178, 134)
        Me.ColorGrid1.TabIndex = 1
        Me.ColorGrid1.TabStop = False
        '
        'ColorPanel1
        '
        Me.ColorPanel1.BackColor = System.Drawing.Color.White
        Me.ColorPanel1.Location = New System.Drawing.Point(196, 160)
        Me.ColorPanel1.Name = "ColorPanel1"
        Me.ColorPanel1.Size = New System.Drawing.Size(260, 199)
        Me.ColorPanel1.TabIndex = 0
        Me.ColorPanel1.TabStop = False
        '
        'ColorDialogCr
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(587, 409)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.LayerColorsCb)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ARGBtb)
        Me.Controls.Add(Me.CustomText)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.KnownColorsCb)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Btb)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Gtb)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Rtb)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.AlphaTb)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CustomList)
        Me.Controls.Add(Me.ColorGrid1)
        Me.Controls.Add(Me.ColorPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ColorDialogCr"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ColorDialogEx"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ColorMenuStrip.ResumeLayout(False)
        CType(Me.ColorGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ColorPanel1 As Gartaria.ColorPanel
    Friend WithEvents ColorGrid1 As Gartaria.ColorGrid
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents LayerColorsCb As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ARGBtb As System.Windows.Forms.TextBox
    Friend WithEvents CustomText As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents KnownColorsCb As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Btb As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Gtb As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Rtb As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AlphaTb As System.Windows.Forms.TextBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CustomList As System.Windows.Forms.ListBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ColorMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
