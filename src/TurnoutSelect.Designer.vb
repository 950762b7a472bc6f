<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TurnoutSelect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Command10 As System.Windows.Forms.Button
    Friend WithEvents Command11 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents List1 As System.Windows.Forms.ListBox
    Friend WithEvents Command12 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TurnoutSelect))
        Me.Command10 = New System.Windows.Forms.Button()
        Me.Command11 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.List1 = New System.Windows.Forms.ListBox()
        Me.Command12 = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.SuspendLayout()
        '
        'Command10
        '
        Me.Command10.Location = New System.Drawing.Point(288, 16)
        Me.Command10.Name = "Command10"
        Me.Command10.Size = New System.Drawing.Size(72, 32)
        Me.Command10.TabIndex = 0
        Me.Command10.Text = "Ok"
        '
        'Command11
        '
        Me.Command11.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Command11.Location = New System.Drawing.Point(288, 56)
        Me.Command11.Name = "Command11"
        Me.Command11.Size = New System.Drawing.Size(72, 32)
        Me.Command11.TabIndex = 1
        Me.Command11.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 24)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Name"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(80, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(200, 24)
        Me.Label11.TabIndex = 4
        Me.Label11.Text = "Label11"
        '
        'List1
        '
        Me.List1.Location = New System.Drawing.Point(8, 40)
        Me.List1.Name = "List1"
        Me.List1.Size = New System.Drawing.Size(256, 186)
        Me.List1.TabIndex = 5
        '
        'Command12
        '
        Me.Command12.Image = CType(resources.GetObject("Command12.Image"), System.Drawing.Image)
        Me.Command12.Location = New System.Drawing.Point(304, 168)
        Me.Command12.Name = "Command12"
        Me.Command12.Size = New System.Drawing.Size(32, 32)
        Me.Command12.TabIndex = 6
        '
        'TurnoutSelect
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.Command11
        Me.ClientSize = New System.Drawing.Size(370, 247)
        Me.ControlBox = False
        Me.Controls.Add(Me.Command12)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Command11)
        Me.Controls.Add(Me.Command10)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "TurnoutSelect"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Select Turnout"
        Me.ResumeLayout(False)

    End Sub

End Class
