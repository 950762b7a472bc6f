' A dialog for entering an elevation value and choosing what to elevate for the object at
' ThisObjectrow in the current drawing. The constructor fills the value box and check boxes from
' its arguments. The check-box handler turns the box states into ElevateType. Button1 closes the
' form after storing the entered value in thisDz, and Button2 closes it after setting ElevateType
' to 9. Both results stay in the public fields after the form closes.
Option Strict On
Public Class Elevate
    Public thisDz As Single
    Public ElevateType As Integer
    Public ThisObjectrow As Integer
    Public LocateType As Integer
    Private MousedownLocation As Point
    Private FormMousedownLocation As Point
    Private MousedownState As Integer = 0



    ''' <summary>
    ''' Inside this constructor, thisDz and ElevateType are the parameters, which hide the
    ''' same-named fields; the fields themselves are written only by the handlers below.
    ''' </summary>
    Public Sub New(ByRef thisDz As Single, ByRef ElevateType As Integer, ByVal theunitsstr As String, ByVal theunits As Integer, ByVal _thisobjectrow As Integer, ByVal _locatetype As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ThisObjectrow = _thisobjectrow
        LocateType = _locatetype
        ' Add any initialization after the InitializeComponent() call.
        CheckBox1.Enabled = True 'always can elevate symbols i think
        ' This ticks CheckBox1 for type 1 whatever kc is, and ticking a box raises CheckedChanged,
        ' which is what sets the ElevateType field.
        If ElevateType = 1 Then CheckBox1.Checked = True
        With Drawings(CurrentDrawingIndex).ObjectArray(ThisObjectrow)
            If .kc = 6 Then
                ' The saved ElevateType 2 or 3 is only restored to the boxes when kc is 6 and FontSize is
                ' positive. Case 3 fires CheckedChanged twice and ends at 3.
                If .FontSize > 0 Then
                    CheckBox2.Enabled = True
                    Select Case ElevateType
                        Case 1
                            CheckBox1.Checked = True
                        Case 2
                            CheckBox2.Checked = True
                        Case 3
                            CheckBox1.Checked = True
                            CheckBox2.Checked = True
                    End Select
                Else
                    CheckBox2.Enabled = False 'cant elevate terrain of a symbol
                End If
            Else
                CheckBox2.Enabled = False 'cant elevate terrain of an object
            End If
        End With

        TextFtIn1.Style = 3
        TextFtIn1.CloseNotVisible = False
        TextFtIn1.LeaveEvent = False
        TextFtIn1.EnterButton = False
        TextFtIn1.Visible = True


        TextFtIn1.UnitsCR = theunits
        TextFtIn1.Text = thisDz.ToString
        Label1.Text = theunitsstr


    End Sub

    Private Sub Elevate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Errors during positioning are skipped silently only while the global onerrflag is True.
        If onerrflag = True Then
            On Error Resume Next
        End If

        ' The form's placement is handed to ToolBar_LoadLocate using the object's bx2 and by2 and
        ' the LocateType passed to the constructor.
        ToolBar_LoadLocate(Me, _
                           Drawings(CurrentDrawingIndex).ObjectArray(ThisObjectrow).bx2, _
                           Drawings(CurrentDrawingIndex).ObjectArray(ThisObjectrow).by2, _
                           LocateType)
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' ElevateType is left as the boxes last set it, so OK returns both the value and the
        ' chosen type.
        thisDz = CSng(TextFtIn1.Value)
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' The value 9 lies outside the 0 to 3 that CheckedChanged produces, and thisDz is not
        ' touched on this path.
        ElevateType = 9
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ShowTalrarelHelp(1105)
    End Sub
    Private Sub thisTool_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ToolBar_Paint(Me, e.Graphics, "Elevate Object")
    End Sub

    ''' <summary>
    ''' Both boxes share this handler. For example, CheckBox2 alone gives 2, both boxes give 3
    ''' because the last test overrides, and neither gives 0.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged, CheckBox2.CheckedChanged
        ElevateType = 0
        If CheckBox1.Checked = True Then ElevateType = 1
        If CheckBox2.Checked = True Then ElevateType = 2
        If CheckBox1.Checked = True And CheckBox2.Checked = True Then ElevateType = 3
    End Sub

    Private Sub thisTool_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ToolBar_MouseDown(Me, e, MousedownState, MousedownLocation, FormMousedownLocation)
    End Sub

    Private Sub thisTool_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ToolBar_MouseMove(Me, e, MousedownState, MousedownLocation, FormMousedownLocation)
    End Sub

    Private Sub thisTool_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Resetting here means a later MouseMove reaches ToolBar_MouseMove with state 0 until
        ' ToolBar_MouseDown runs again.
        MousedownState = 0
    End Sub
End Class
