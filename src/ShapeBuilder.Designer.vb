<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ShapeBuilder
    Inherits System.Windows.Forms.Form

    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    'Form overrides dispose to clean up the component list.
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
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Cylinder As System.Windows.Forms.TabPage
    Friend WithEvents WidthS As System.Windows.Forms.Label
    Friend WithEvents LengthS As System.Windows.Forms.Label
    Friend WithEvents HeightS As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Turnout As System.Windows.Forms.TabPage
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents toLength4 As System.Windows.Forms.Label
    Friend WithEvents toLength3 As System.Windows.Forms.Label
    Friend WithEvents toLength2 As System.Windows.Forms.Label
    Friend WithEvents toLength1 As System.Windows.Forms.Label
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Yard As System.Windows.Forms.TabPage
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents YardSpacing As System.Windows.Forms.Label
    Friend WithEvents YardLength As System.Windows.Forms.Label
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShapeBuilder))
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.Cylinder = New System.Windows.Forms.TabPage
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.Button5 = New System.Windows.Forms.Button
        Me.WidthS = New System.Windows.Forms.Label
        Me.LengthS = New System.Windows.Forms.Label
        Me.HeightS = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.Turnout = New System.Windows.Forms.TabPage
        Me.Button6 = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.toLength4 = New System.Windows.Forms.Label
        Me.toLength3 = New System.Windows.Forms.Label
        Me.toLength2 = New System.Windows.Forms.Label
        Me.toLength1 = New System.Windows.Forms.Label
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.Yard = New System.Windows.Forms.TabPage
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.YardSpacing = New System.Windows.Forms.Label
        Me.YardLength = New System.Windows.Forms.Label
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.TabControl1.SuspendLayout()
        Me.Cylinder.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Turnout.SuspendLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Yard.SuspendLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(488, 87)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(80, 32)
        Me.Button3.TabIndex = 4
        Me.Button3.Text = "Help..."
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(488, 31)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 32)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "Close"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.Cylinder)
        Me.TabControl1.Controls.Add(Me.Turnout)
        Me.TabControl1.Controls.Add(Me.Yard)
        Me.TabControl1.Location = New System.Drawing.Point(18, 18)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(438, 377)
        Me.TabControl1.TabIndex = 31
        '
        'Cylinder
        '
        Me.Cylinder.Controls.Add(Me.CheckBox2)
        Me.Cylinder.Controls.Add(Me.Button5)
        Me.Cylinder.Controls.Add(Me.WidthS)
        Me.Cylinder.Controls.Add(Me.LengthS)
        Me.Cylinder.Controls.Add(Me.HeightS)
        Me.Cylinder.Controls.Add(Me.Label7)
        Me.Cylinder.Controls.Add(Me.Label3)
        Me.Cylinder.Controls.Add(Me.PictureBox1)
        Me.Cylinder.Controls.Add(Me.CheckBox1)
        Me.Cylinder.Controls.Add(Me.ComboBox1)
        Me.Cylinder.Controls.Add(Me.Button4)
        Me.Cylinder.Controls.Add(Me.Label5)
        Me.Cylinder.Controls.Add(Me.PictureBox2)
        Me.Cylinder.Controls.Add(Me.Label2)
        Me.Cylinder.Controls.Add(Me.NumericUpDown1)
        Me.Cylinder.Controls.Add(Me.Label1)
        Me.Cylinder.Controls.Add(Me.PictureBox3)
        Me.Cylinder.Location = New System.Drawing.Point(4, 22)
        Me.Cylinder.Name = "Cylinder"
        Me.Cylinder.Padding = New System.Windows.Forms.Padding(3)
        Me.Cylinder.Size = New System.Drawing.Size(430, 351)
        Me.Cylinder.TabIndex = 0
        Me.Cylinder.Text = "Cylinder"
        Me.Cylinder.ToolTipText = "Cylinder"
        Me.Cylinder.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(303, 316)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(96, 16)
        Me.CheckBox2.TabIndex = 10
        Me.CheckBox2.Text = "Add Ends"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(292, 46)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(96, 34)
        Me.Button5.TabIndex = 3
        Me.Button5.Text = "Create"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'WidthS
        '
        Me.WidthS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WidthS.Location = New System.Drawing.Point(21, 196)
        Me.WidthS.Name = "WidthS"
        Me.WidthS.Size = New System.Drawing.Size(72, 16)
        Me.WidthS.TabIndex = 2
        Me.WidthS.Text = "Width"
        '
        'LengthS
        '
        Me.LengthS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LengthS.Location = New System.Drawing.Point(126, 128)
        Me.LengthS.Name = "LengthS"
        Me.LengthS.Size = New System.Drawing.Size(72, 16)
        Me.LengthS.TabIndex = 1
        Me.LengthS.Text = "Length"
        '
        'HeightS
        '
        Me.HeightS.Cursor = System.Windows.Forms.Cursors.Hand
        Me.HeightS.Location = New System.Drawing.Point(142, 64)
        Me.HeightS.Name = "HeightS"
        Me.HeightS.Size = New System.Drawing.Size(64, 16)
        Me.HeightS.TabIndex = 0
        Me.HeightS.Text = "Height"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(118, 216)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(96, 16)
        Me.Label7.TabIndex = 41
        Me.Label7.Text = "Units"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(6, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(200, 24)
        Me.Label3.TabIndex = 40
        Me.Label3.Text = "Click on a Dimension below to change its value."
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(9, 48)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(224, 164)
        Me.PictureBox1.TabIndex = 39
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(265, 204)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(96, 16)
        Me.CheckBox1.TabIndex = 8
        Me.CheckBox1.Text = "Fill Surfaces"
        '
        'ComboBox1
        '
        Me.ComboBox1.Location = New System.Drawing.Point(303, 157)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(104, 21)
        Me.ComboBox1.TabIndex = 7
        Me.ComboBox1.Text = "ComboBox1"
        '
        'Button4
        '
        Me.Button4.Enabled = False
        Me.Button4.Location = New System.Drawing.Point(303, 264)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(88, 32)
        Me.Button4.TabIndex = 9
        Me.Button4.Text = "Change Color"
        '
        'Label5
        '
        Me.Label5.Enabled = False
        Me.Label5.Location = New System.Drawing.Point(289, 234)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 24)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "Fill Color"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBox2
        '
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Enabled = False
        Me.PictureBox2.Location = New System.Drawing.Point(351, 226)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(40, 32)
        Me.PictureBox2.TabIndex = 34
        Me.PictureBox2.TabStop = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(249, 154)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 24)
        Me.Label2.TabIndex = 33
        Me.Label2.Text = "Axis"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(364, 109)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(48, 20)
        Me.NumericUpDown1.TabIndex = 6
        Me.NumericUpDown1.Value = New Decimal(New Integer() {4, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(262, 105)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 24)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "Number of Sides:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(6, 48)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(224, 164)
        Me.PictureBox3.TabIndex = 42
        Me.PictureBox3.TabStop = False
        '
        'Turnout
        '
        Me.Turnout.Controls.Add(Me.Button6)
        Me.Turnout.Controls.Add(Me.Label8)
        Me.Turnout.Controls.Add(Me.Label9)
        Me.Turnout.Controls.Add(Me.toLength4)
        Me.Turnout.Controls.Add(Me.toLength3)
        Me.Turnout.Controls.Add(Me.toLength2)
        Me.Turnout.Controls.Add(Me.toLength1)
        Me.Turnout.Controls.Add(Me.PictureBox4)
        Me.Turnout.Location = New System.Drawing.Point(4, 22)
        Me.Turnout.Name = "Turnout"
        Me.Turnout.Padding = New System.Windows.Forms.Padding(3)
        Me.Turnout.Size = New System.Drawing.Size(430, 351)
        Me.Turnout.TabIndex = 1
        Me.Turnout.Text = "Turnout"
        Me.Turnout.ToolTipText = "Turnout"
        Me.Turnout.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(330, 53)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(77, 35)
        Me.Button6.TabIndex = 14
        Me.Button6.Text = "Create"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(47, 262)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 32)
        Me.Label8.TabIndex = 19
        Me.Label8.Text = "Label8"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(15, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(271, 24)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Click on a Dimension below to change its value."
        '
        'toLength4
        '
        Me.toLength4.Cursor = System.Windows.Forms.Cursors.Hand
        Me.toLength4.Location = New System.Drawing.Point(231, 112)
        Me.toLength4.Name = "toLength4"
        Me.toLength4.Size = New System.Drawing.Size(80, 16)
        Me.toLength4.TabIndex = 11
        Me.toLength4.Text = "Length 4"
        '
        'toLength3
        '
        Me.toLength3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.toLength3.Location = New System.Drawing.Point(91, 216)
        Me.toLength3.Name = "toLength3"
        Me.toLength3.Size = New System.Drawing.Size(80, 16)
        Me.toLength3.TabIndex = 13
        Me.toLength3.Text = "Length 3"
        '
        'toLength2
        '
        Me.toLength2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.toLength2.Location = New System.Drawing.Point(47, 160)
        Me.toLength2.Name = "toLength2"
        Me.toLength2.Size = New System.Drawing.Size(88, 16)
        Me.toLength2.TabIndex = 12
        Me.toLength2.Text = "Length 2"
        '
        'toLength1
        '
        Me.toLength1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.toLength1.Location = New System.Drawing.Point(79, 64)
        Me.toLength1.Name = "toLength1"
        Me.toLength1.Size = New System.Drawing.Size(80, 16)
        Me.toLength1.TabIndex = 10
        Me.toLength1.Text = "Length 1"
        '
        'PictureBox4
        '
        Me.PictureBox4.Cursor = System.Windows.Forms.Cursors.Default
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(15, 48)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(309, 211)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox4.TabIndex = 13
        Me.PictureBox4.TabStop = False
        '
        'Yard
        '
        Me.Yard.Controls.Add(Me.CheckBox3)
        Me.Yard.Controls.Add(Me.Button8)
        Me.Yard.Controls.Add(Me.Button7)
        Me.Yard.Controls.Add(Me.Label15)
        Me.Yard.Controls.Add(Me.Label16)
        Me.Yard.Controls.Add(Me.Label17)
        Me.Yard.Controls.Add(Me.NumericUpDown2)
        Me.Yard.Controls.Add(Me.Label18)
        Me.Yard.Controls.Add(Me.Label19)
        Me.Yard.Controls.Add(Me.ListBox1)
        Me.Yard.Controls.Add(Me.YardSpacing)
        Me.Yard.Controls.Add(Me.YardLength)
        Me.Yard.Controls.Add(Me.PictureBox5)
        Me.Yard.Location = New System.Drawing.Point(4, 22)
        Me.Yard.Name = "Yard"
        Me.Yard.Size = New System.Drawing.Size(430, 351)
        Me.Yard.TabIndex = 2
        Me.Yard.Text = "Yard"
        Me.Yard.ToolTipText = "Yard"
        Me.Yard.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(293, 239)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(109, 17)
        Me.CheckBox3.TabIndex = 31
        Me.CheckBox3.Text = "Minimum Spacing"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(303, 31)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(77, 35)
        Me.Button8.TabIndex = 30
        Me.Button8.Text = "Create"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Image = CType(resources.GetObject("Button7.Image"), System.Drawing.Image)
        Me.Button7.Location = New System.Drawing.Point(70, 120)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(32, 32)
        Me.Button7.TabIndex = 16
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(347, 206)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(80, 24)
        Me.Label15.TabIndex = 29
        Me.Label15.Text = "Units"
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(23, 206)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(288, 24)
        Me.Label16.TabIndex = 28
        Me.Label16.Text = "Click on a Dimension below to change its value."
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(108, 93)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(197, 24)
        Me.Label17.TabIndex = 27
        Me.Label17.Text = "Select a Turnout Below"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.Location = New System.Drawing.Point(138, 29)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(56, 20)
        Me.NumericUpDown2.TabIndex = 15
        Me.NumericUpDown2.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(20, 93)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(88, 24)
        Me.Label18.TabIndex = 26
        Me.Label18.Text = "Turnout Name:"
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(18, 29)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(112, 24)
        Me.Label19.TabIndex = 25
        Me.Label19.Text = "Number of Turnouts:"
        '
        'ListBox1
        '
        Me.ListBox1.Location = New System.Drawing.Point(108, 117)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(272, 56)
        Me.ListBox1.TabIndex = 18
        '
        'YardSpacing
        '
        Me.YardSpacing.Cursor = System.Windows.Forms.Cursors.Hand
        Me.YardSpacing.Location = New System.Drawing.Point(330, 259)
        Me.YardSpacing.Name = "YardSpacing"
        Me.YardSpacing.Size = New System.Drawing.Size(72, 16)
        Me.YardSpacing.TabIndex = 19
        Me.YardSpacing.Text = "Label20"
        '
        'YardLength
        '
        Me.YardLength.Cursor = System.Windows.Forms.Cursors.Hand
        Me.YardLength.Location = New System.Drawing.Point(138, 293)
        Me.YardLength.Name = "YardLength"
        Me.YardLength.Size = New System.Drawing.Size(72, 16)
        Me.YardLength.TabIndex = 20
        Me.YardLength.Text = "Label21"
        '
        'PictureBox5
        '
        Me.PictureBox5.Image = CType(resources.GetObject("PictureBox5.Image"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(26, 233)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(376, 115)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox5.TabIndex = 24
        Me.PictureBox5.TabStop = False
        '
        'ShapeBuilder
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(600, 415)
        Me.ControlBox = False
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ShapeBuilder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Shape Builder"
        Me.TabControl1.ResumeLayout(False)
        Me.Cylinder.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Turnout.ResumeLayout(False)
        Me.Turnout.PerformLayout()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Yard.ResumeLayout(False)
        Me.Yard.PerformLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
