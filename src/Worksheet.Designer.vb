<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WorkSheet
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
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.Button3 = New System.Windows.Forms.Button
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.Picture = New System.Windows.Forms.DataGridViewImageColumn
        Me.Index = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Index2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.x1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.y1 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.x2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.y2 = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Position = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.Button5 = New System.Windows.Forms.Button
        Me.DataGridView3 = New System.Windows.Forms.DataGridView
        Me.ObjectRow = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ThePicture = New System.Windows.Forms.DataGridViewImageColumn
        Me.PicFileIndex = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.CommandName = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Action = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TotalActions = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TotalFigObj = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.ButtonCancel = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.Button4 = New System.Windows.Forms.Button
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage5.SuspendLayout()
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Location = New System.Drawing.Point(14, 21)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(464, 355)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TextBox2)
        Me.TabPage2.Controls.Add(Me.Button2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(456, 329)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Objects"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(14, 67)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox2.Size = New System.Drawing.Size(420, 250)
        Me.TextBox2.TabIndex = 4
        Me.TextBox2.WordWrap = False
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(15, 24)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(114, 25)
        Me.Button2.TabIndex = 0
        Me.Button2.Text = "Show Object Report"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.TextBox1)
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(456, 329)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Materials"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(17, 63)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(420, 250)
        Me.TextBox1.TabIndex = 3
        Me.TextBox1.WordWrap = False
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(19, 22)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(138, 26)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "Show Materials Report"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Button3)
        Me.TabPage3.Controls.Add(Me.DataGridView1)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(456, 329)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Pictures Data"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(14, 18)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(93, 23)
        Me.Button3.TabIndex = 1
        Me.Button3.Text = "Show Pictures"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Picture, Me.Index, Me.Index2, Me.x1, Me.y1, Me.x2, Me.y2, Me.Position})
        Me.DataGridView1.Location = New System.Drawing.Point(3, 47)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.Size = New System.Drawing.Size(450, 279)
        Me.DataGridView1.TabIndex = 0
        '
        'Picture
        '
        Me.Picture.HeaderText = "Picture"
        Me.Picture.Name = "Picture"
        Me.Picture.ReadOnly = True
        '
        'Index
        '
        Me.Index.HeaderText = "Data Index"
        Me.Index.Name = "Index"
        Me.Index.ReadOnly = True
        '
        'Index2
        '
        Me.Index2.HeaderText = "Bmp Index"
        Me.Index2.Name = "Index2"
        Me.Index2.ReadOnly = True
        '
        'x1
        '
        Me.x1.HeaderText = "x1"
        Me.x1.Name = "x1"
        Me.x1.ReadOnly = True
        '
        'y1
        '
        Me.y1.HeaderText = "y1"
        Me.y1.Name = "y1"
        Me.y1.ReadOnly = True
        '
        'x2
        '
        Me.x2.HeaderText = "x2"
        Me.x2.Name = "x2"
        Me.x2.ReadOnly = True
        '
        'y2
        '
        Me.y2.HeaderText = "y2"
        Me.y2.Name = "y2"
        Me.y2.ReadOnly = True
        '
        'Position
        '
        Me.Position.HeaderText = "Position"
        Me.Position.Name = "Position"
        Me.Position.ReadOnly = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Button5)
        Me.TabPage5.Controls.Add(Me.DataGridView3)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(456, 329)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "History"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(14, 26)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(94, 23)
        Me.Button5.TabIndex = 1
        Me.Button5.Text = "Show History"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'DataGridView3
        '
        Me.DataGridView3.AllowUserToAddRows = False
        Me.DataGridView3.AllowUserToDeleteRows = False
        Me.DataGridView3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView3.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ObjectRow, Me.ObjectType, Me.ThePicture, Me.PicFileIndex, Me.CommandName, Me.Action, Me.TotalActions, Me.TotalFigObj})
        Me.DataGridView3.Location = New System.Drawing.Point(14, 64)
        Me.DataGridView3.Name = "DataGridView3"
        Me.DataGridView3.ReadOnly = True
        Me.DataGridView3.Size = New System.Drawing.Size(418, 150)
        Me.DataGridView3.TabIndex = 0
        '
        'ObjectRow
        '
        Me.ObjectRow.HeaderText = "ObjectRow"
        Me.ObjectRow.Name = "ObjectRow"
        Me.ObjectRow.ReadOnly = True
        '
        'ObjectType
        '
        Me.ObjectType.HeaderText = "ObjectType"
        Me.ObjectType.Name = "ObjectType"
        Me.ObjectType.ReadOnly = True
        '
        'ThePicture
        '
        Me.ThePicture.HeaderText = "ThePicture"
        Me.ThePicture.ImageLayout = System.Windows.Forms.DataGridViewImageCellLayout.Zoom
        Me.ThePicture.Name = "ThePicture"
        Me.ThePicture.ReadOnly = True
        Me.ThePicture.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.ThePicture.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        '
        'PicFileIndex
        '
        Me.PicFileIndex.HeaderText = "PicFileIndex"
        Me.PicFileIndex.Name = "PicFileIndex"
        Me.PicFileIndex.ReadOnly = True
        '
        'CommandName
        '
        Me.CommandName.HeaderText = "CommandName"
        Me.CommandName.Name = "CommandName"
        Me.CommandName.ReadOnly = True
        '
        'Action
        '
        Me.Action.HeaderText = "Action"
        Me.Action.Name = "Action"
        Me.Action.ReadOnly = True
        '
        'TotalActions
        '
        Me.TotalActions.HeaderText = "TotalActions"
        Me.TotalActions.Name = "TotalActions"
        Me.TotalActions.ReadOnly = True
        '
        'TotalFigObj
        '
        Me.TotalFigObj.HeaderText = "TotalFigObj"
        Me.TotalFigObj.Name = "TotalFigObj"
        Me.TotalFigObj.ReadOnly = True
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.SystemColors.Info
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.ButtonCancel)
        Me.Panel4.Controls.Add(Me.Label5)
        Me.Panel4.Controls.Add(Me.ProgressBar1)
        Me.Panel4.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.Panel4.Location = New System.Drawing.Point(55, 396)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(352, 72)
        Me.Panel4.TabIndex = 9
        Me.Panel4.Visible = False
        '
        'ButtonCancel
        '
        Me.ButtonCancel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.ButtonCancel.Location = New System.Drawing.Point(268, 28)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(71, 24)
        Me.ButtonCancel.TabIndex = 9
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = False
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(21, 11)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(215, 15)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "100%"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(8, 32)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(240, 16)
        Me.ProgressBar1.TabIndex = 6
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.ListBox1)
        Me.TabPage4.Controls.Add(Me.Button4)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(456, 329)
        Me.TabPage4.TabIndex = 5
        Me.TabPage4.Text = "Fonts"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(22, 29)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 0
        Me.Button4.Text = "Show Fonts"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.ItemHeight = 16
        Me.ListBox1.Location = New System.Drawing.Point(3, 69)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(450, 228)
        Me.ListBox1.TabIndex = 1
        '
        'WorkSheet
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(513, 498)
        Me.Controls.Add(Me.Panel4)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "WorkSheet"
        Me.Text = "Talrarel Work Sheet"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage5.ResumeLayout(False)
        CType(Me.DataGridView3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Picture As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents Index As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Index2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents x1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents y1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents x2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents y2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Position As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents DataGridView3 As System.Windows.Forms.DataGridView
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents ObjectRow As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ThePicture As System.Windows.Forms.DataGridViewImageColumn
    Friend WithEvents PicFileIndex As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents CommandName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Action As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TotalActions As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TotalFigObj As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
End Class
