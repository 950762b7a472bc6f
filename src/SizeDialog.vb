''' <summary>
''' Collects a scale factor for one object of the current drawing: either one uniform ratio in
''' Text10, or three separate ratios in Text11 to Text13. The result is exposed through Sizeaa,
''' Sizedd, Sizezz and SizeOption. The constructor clamps the incoming values. Load places the form
''' using ToolBars and fills the boxes. Button1 validates the enabled boxes before copying them into
''' the public fields. Cancelling, or rejecting the error prompt, sets the shared endflag instead.
''' The form's paint and mouse events hand MousedownState and the two stored points to ToolBars
''' routines.
''' </summary>
Public Class SizeDialog
    Public Sizeaa As Single
    Public Sizedd As Single
    Public Sizezz As Single
    Dim LocateType As Integer
    Dim ThisObjectIndex As Integer
    Public SizeOption As Boolean
    Private MousedownLocation As Point
    Private FormMousedownLocation As Point
    Private MousedownState As Integer = 0
    Sub New(ByVal _ThisObjectIndex As Integer, ByVal _LocateType As Integer, ByVal _sizeaa As Single, ByVal _sizedd As Single, ByVal _sizezz As Single, ByVal _SizeOption As Boolean)
        Me.InitializeComponent()
        LocateType = _LocateType
        ThisObjectIndex = _ThisObjectIndex
        Sizeaa = _sizeaa
        Sizedd = _sizedd
        Sizezz = _sizezz
        SizeOption = _SizeOption
        ' Clamping keeps each starting value within 0.000001 to 999999 before it is shown, so 0
        ' becomes 0.000001. Button1 checks a narrower range of 0.0001 to 9999, so a value shown as
        ' 999999 fails if OK is pressed unchanged.
        If Sizeaa < 0.000001 Then Sizeaa = 0.000001
        If Sizedd < 0.000001 Then Sizedd = 0.000001
        If Sizezz < 0.000001 Then Sizezz = 0.000001
        If Sizeaa > 999999 Then Sizeaa = 999999
        If Sizedd > 999999 Then Sizedd = 999999
        If Sizezz > 999999 Then Sizezz = 999999
    End Sub

    Private Sub SizeFactor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If onerrflag Then On Error Resume Next
        Icon = FormMain.Icon
        ' Uses the target object's bx2 and by2 from the current drawing together with LocateType.
        ' ThisObjectIndex must therefore be a valid index into ObjectArray.
        ToolBars.ToolBar_LoadLocate(Me, Drawings(CurrentDrawingIndex).ObjectArray(ThisObjectIndex).bx2, Drawings(CurrentDrawingIndex).ObjectArray(ThisObjectIndex).by2, LocateType)
        Text10.Text = Sizeaa
        ' Text11 is filled from Sizeaa like Text10, so the first per-axis box starts at the
        ' uniform value.
        Text11.Text = Sizeaa
        Text12.Text = Sizedd
        Text13.Text = Sizezz

        ' Setting Checked raises the matching CheckedChanged handler, which enables the right
        ' boxes before Focus is called.
        If SizeOption Then
            Option10.Checked = True
            Text10.Focus()
        Else
            Option11.Checked = True
            Text11.Focus()
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim testv As Single
        Dim test As Boolean
        Dim response As Long
        If onerrflag Then On Error Resume Next
        ' test starts False and any failing value sets it. A value fails when it is outside 0.0001
        ' to 9999, for example 10000, or when GetTextSingle reads the text as 0. In per-axis mode
        ' a single bad box rejects all three.
        If Option10.Checked Then
            testv = GetTextSingle(Text10.Text)
            If testv = 0 Then test = True
            If testv < 0.0001 Or testv > 9999 Then test = True
        Else
            testv = GetTextSingle(Text11.Text)
            If testv = 0 Then test = True
            If testv < 0.0001 Or testv > 9999 Then test = True
            testv = GetTextSingle(Text12.Text)
            If testv = 0 Then test = True
            If testv < 0.0001 Or testv > 9999 Then test = True
            testv = GetTextSingle(Text13.Text)
            If testv = 0 Then test = True
            If testv < 0.0001 Or testv > 9999 Then test = True
        End If
        If test = True Then

            Beep()
            response = MsgBox("Enter a Ratio between 0.0001 and 9,999", _
                MsgBoxStyle.OkCancel + _
                MsgBoxStyle.Exclamation + _
                MsgBoxStyle.DefaultButton1, _
                "Size Factor Error")
            ' OK returns without closing, so the user can correct the entry. Any other answer sets
            ' endflag and falls through to Close, which leaves the size fields as the constructor
            ' set them.
            Select Case response
                Case vbOK
                    Exit Sub
                Case Else
                    endflag = 1
            End Select
        Else
            ' In uniform mode the single ratio is copied to all three fields, so entering 2 gives
            ' 2, 2, 2.
            If Option10.Checked Then
                Sizeaa = GetTextSingle(Text10.Text)
                Sizedd = Sizeaa
                Sizezz = Sizeaa

            Else
                Sizeaa = GetTextSingle(Text11.Text)
                Sizedd = GetTextSingle(Text12.Text)
                Sizezz = GetTextSingle(Text13.Text)
            End If

        End If
        Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If onerrflag Then On Error Resume Next
        ' Sets endflag as the rejected-input path does and leaves the size fields unchanged.
        endflag = 1
        Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ShowTalrarelHelp(1100)
    End Sub

    Private Sub Option10_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option10.CheckedChanged
        If onerrflag Then On Error Resume Next
        Text10.Enabled = True
        Text11.Enabled = False
        Text12.Enabled = False
        Text13.Enabled = False
        Label10.Enabled = True
        Label11.Enabled = False
        Label12.Enabled = False
        Label13.Enabled = False
        ' Both option handlers read Option10.Checked, so SizeOption follows the uniform mode
        ' whichever button raised the event.
        SizeOption = Option10.Checked
    End Sub

    Private Sub Option11_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option11.CheckedChanged
        If onerrflag Then On Error Resume Next
        Text10.Enabled = False
        Text11.Enabled = True
        Text12.Enabled = True
        Text13.Enabled = True
        Label10.Enabled = False
        Label11.Enabled = True
        Label12.Enabled = True
        Label13.Enabled = True
        SizeOption = Option10.Checked
    End Sub

    Private Sub thisTool_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ToolBars.ToolBar_Paint(Me, e.Graphics, "Size Object")
    End Sub

    Private Sub thisTool_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' The same MousedownState and point fields go to both the down and move routines, which
        ' share that state. MouseUp resets the state to 0.
        ToolBars.ToolBar_MouseDown(Me, e, MousedownState, MousedownLocation, FormMousedownLocation)
    End Sub

    Private Sub thisTool_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ToolBars.ToolBar_MouseMove(Me, e, MousedownState, MousedownLocation, FormMousedownLocation)
    End Sub

    Private Sub thisTool_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        MousedownState = 0
    End Sub

    Private Sub Text10_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Text10.MouseDown
        ' Selecting all the text on click lets a typed value replace the old one instead of being
        ' inserted into it.
        Text10.SelectAll()
    End Sub

    Private Sub Text11_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Text11.MouseDown
        Text11.SelectAll()
    End Sub

    Private Sub Text12_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Text12.MouseDown
        Text12.SelectAll()
    End Sub

    Private Sub Text13_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Text13.MouseDown
        Text13.SelectAll()
    End Sub
End Class
