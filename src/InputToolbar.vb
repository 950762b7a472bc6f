''' <summary>
''' A floating input panel with three TextFtIn boxes that the user fills in and closes with OK or
''' Cancel, which set DialogResult and endflag. On load it moves itself to stay inside FormMain.
''' Painting and dragging by the panel surface go through the shared ToolBars routines, with the
''' drag state kept in this instance's Mousedown fields between mouse events. Label4 shows the
''' HelpString of whichever box the user clicks, types in or enters, but typing and entering only
''' update it once Shown has set Started.
''' </summary>
Public Class InputToolbar
    Public ToolbarTitle As String
    Public Started As Boolean = False

    ''' <summary>
    ''' Drag state handed to ToolBars on every MouseDown and MouseMove; MouseUp puts MousedownState
    ''' back to 0, ending the drag.
    ''' </summary>
    Private MousedownLocation As Point
    Private FormMousedownLocation As Point
    Private MousedownState As Integer = 0
    Public Sub New(ByVal _ToolbarTitle As String)
        MyBase.New()
        InitializeComponent()
        ToolbarTitle = _ToolbarTitle
    End Sub

    Private Sub InputToolbar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        TextFtIn1.CloseNotVisible = False
        TextFtIn2.CloseNotVisible = False
        TextFtIn3.CloseNotVisible = False
        ' Right is checked before Left and Top before Bottom, so an oversized panel keeps its left
        ' edge and bottom edge. With FormMain Left 100, Right 500 and a 600-wide panel at Left 50,
        ' the first test gives Left -100, then the second gives Left 100.
        If Me.Right > FormMain.Right Then
            Me.Left = FormMain.Right - Me.Width
        End If
        If Me.Left < FormMain.Left Then
            Me.Left = FormMain.Left
        End If
        If Me.Top < FormMain.Top Then
            Me.Top = FormMain.Top
        End If
        ' With FormMain Top 0, Bottom 400 and a 500-high panel at Top 0, this sets Top to -100, so
        ' the bottom edge wins.
        If Me.Bottom > FormMain.Bottom Then
            Me.Top = FormMain.Bottom - Me.Height
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Ends the dialog without disposing it, so its entered values stay available (under Mono a
        ' Hide leaves the other windows disabled); endflag 0 means OK and 1 means Cancel.
        Me.DialogResult = DialogResult.OK
        endflag = 0
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = DialogResult.Cancel
        endflag = 1
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Once Started is True, each cleared box raises TextChanged, so Label4 ends up showing
        ' TextFtIn3's HelpString.
        TextFtIn1.Text = ""
        TextFtIn2.Text = ""
        TextFtIn3.Text = ""
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        ShowTalrarelHelp(1211)
    End Sub

    Private Sub thisTool_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Drawing is left to ToolBars, which is given this panel's title.
        ToolBars.ToolBar_Paint(Me, e.Graphics, ToolbarTitle)
    End Sub

    Private Sub thisTool_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' MouseDown and MouseMove pass ToolBars the same three fields, so the move handler works
        ' from what the press recorded.
        ToolBars.ToolBar_MouseDown(Me, e, MousedownState, MousedownLocation, FormMousedownLocation)
    End Sub

    Private Sub thisTool_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ToolBars.ToolBar_MouseMove(Me, e, MousedownState, MousedownLocation, FormMousedownLocation)
    End Sub

    Private Sub thisTool_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        MousedownState = 0
    End Sub

    Private Sub TextFtIn1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextFtIn1.TextChanged
        ' The TextChanged handlers and Enter handlers check Started, so initial text and focus
        ' changes before Shown leave Label4 unchanged.
        If Started Then Label4.Text = TextFtIn1.HelpString
    End Sub

    Private Sub TextFtIn2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextFtIn2.TextChanged
        If Started Then Label4.Text = TextFtIn2.HelpString
    End Sub

    Private Sub TextFtIn3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextFtIn3.TextChanged
        If Started Then Label4.Text = TextFtIn3.HelpString
    End Sub

    Private Sub TextFtIn1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextFtIn1.MouseDown
        ' The MouseDown handlers don't check Started, so a click updates Label4 even before Shown
        ' has run.
        Label4.Text = TextFtIn1.HelpString
    End Sub

    Private Sub TextFtIn2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextFtIn2.MouseDown
        Label4.Text = TextFtIn2.HelpString
    End Sub

    Private Sub TextFtIn3_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextFtIn3.MouseDown
        Label4.Text = TextFtIn3.HelpString
    End Sub

    Private Sub TextFtIn1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextFtIn1.Enter
        If Started Then Label4.Text = TextFtIn1.HelpString
    End Sub

    Private Sub TextFtIn2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextFtIn2.Enter
        If Started Then Label4.Text = TextFtIn2.HelpString
    End Sub

    Private Sub TextFtIn3_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextFtIn3.Enter
        If Started Then Label4.Text = TextFtIn3.HelpString
    End Sub

    Private Sub InputToolbar_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Marks the panel as shown, so the guarded TextChanged and Enter handlers may now update
        ' Label4; events raised while loading or setting initial text leave it alone. Under Mono
        ' the first box takes the focus after Shown, so Started is set once that has been done.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then BeginInvoke(Sub() Started = True) Else Started = True
    End Sub
End Class
