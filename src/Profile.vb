' Edits the elevation profile of the object selected in the object list. The profile runs along a
' chain of segments in the working drawing, Drawings(0). Load saves the figure's depths and
' station for Cancel, sets up the table and the entry boxes, then calls updateStaElev. Each
' committed edit runs SaveTextFtIn, then CalcFigureElevations (which spreads one uniform grade
' over every segment), then updateStaElev (which refills the boxes, the table and the print text
' and repaints the DrawProfile view). Form-level flags (cancelupdates, textcancel, the text*cancel
' flags, TextHasFocus and CancelLostFocus) stop re-entrant refreshes and keep the box being edited
' from being overwritten. Printing puts the drawing on the first page and the table text on the
' pages after it.
Option Explicit On
Imports System.Drawing.Printing
Public Class Profile

    ''' <summary>
    ''' Holds the Tag of the box being committed (1 start elevation, 2 station, 3 end elevation, 5
    ''' grade), so updateStaElev skips rewriting that box. SaveTextFtIn resets it to 0 once the
    ''' refresh is done.
    ''' </summary>
    Private textcancel As Integer   'if 1 then Textbox1 is editing
    ''' <summary>
    ''' Set only at the end of Load, so PictureBox2_Paint and SaveTextFtIn do nothing while the form
    ''' is still being built.
    ''' </summary>
    Private StaElevStarted As Boolean
    ''' <summary>
    ''' Re-entry guard: updateStaElev and SaveTextFtIn exit while it is True. It is raised while box
    ''' texts are rewritten in code, which can fire change events.
    ''' </summary>
    Private cancelupdates As Boolean
    ''' <summary>
    ''' Lets FormClosing tell a close by Button1 or Button2 apart from a window close, which is
    ''' handled as a Cancel.
    ''' </summary>
    Private buttonclosing As Boolean
    ''' <summary>
    ''' Rows 1..n hold z1 (column 0) and z2 (column 1) of the figure's objects, in the order
    ''' GetFigureObjects returns them. Row 0 is unused.
    ''' </summary>
    Private backup(0, 1) As Single
    Private backupstation As Single
    Private text1cancel, text3cancel, text5cancel As Boolean   'if true don't update text1 if it is being modified
    Private ProfileObjectRow As Integer
    ''' <summary>
    ''' 0 means the next PrintPage call draws the profile picture; any other value means it
    ''' continues the table text.
    ''' </summary>
    Private pagecount As Integer
    ''' <summary>
    ''' Rebuilt by updateStaElev on every refresh; thePrintString2 is the copy that OnPrintPage
    ''' consumes page by page, so the original survives for reprinting.
    ''' </summary>
    Dim thePrintString As String
    Dim thePrintString2 As String
    ''' <summary>
    ''' Values match the Tag values set on the entry boxes in Load.
    ''' </summary>
    Private TextHasFocus As Integer = -1   'if not -1 then number is text box with focus
    ''' <summary>
    ''' True from a box's Enter until its Leave, so an ordinary Leave does not commit; MouseDown and
    ''' Enter-key handling clear it so that the Leave does commit.
    ''' </summary>
    Private CancelLostFocus As Boolean = False

    ''' <summary>
    ''' Load order matters: the kc 6 backup must be taken before any edit, and StaElevStarted is set
    ''' last so that updateStaElev runs with every control configured.
    ''' </summary>
    Private Sub StaElev_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim column As Integer
        Dim width As Integer
        Dim RowStyle As DataGridViewCellStyle
        Dim ObjectNumber As String
        Dim ToolTip1 As System.Windows.Forms.ToolTip

        If onerrflag = True Then On Error Resume Next


        Me.DoubleBuffered = True

        ProfileObjectRow = ObjectListObjectRow
        Cursor.Current = Cursors.WaitCursor

        Me.Icon = FormMain.Icon
        Me.BackColor = Talrarel.CrBackColorLight

        ' All later reads and edits go through index 0, which is made to refer to the current
        ' drawing here.
        Drawings(0) = Drawings(CurrentDrawingIndex)
        ' Only kc 6 figures carry a station and restorable depths; for any other kind the station
        ' box and its label are hidden.
        Select Case Drawings(0).ObjectArray(ProfileObjectRow).kc
            Case 6
                Dim clip(0) As Integer
                Dim j As Integer
                GetObjects(CurrentDrawingIndex, ProfileObjectRow, clip)
                Dim objects(clip(0)) As Object

                ' get objects (there will be no subfigures)
                For i = 1 To clip(0)
                    j = clip(i)
                    objects(i) = Drawings(CurrentDrawingIndex).ObjectArray(j)
                Next

                ' get depth data for optional printing after cancel button press
                GetFigureObjects(0, 0, ProfileObjectRow, clip)
                Dim ips As Integer
                ips = clip(0)

                ' Sized to the number of figure objects; Button2 later writes these values back by
                ' the same position, so both calls must list the objects in the same order.
                ReDim backup(ips, 1)
                For i = 1 To ips
                    backup(i, 0) = Drawings(CurrentDrawingIndex).ObjectArray(clip(i)).z1
                    backup(i, 1) = Drawings(CurrentDrawingIndex).ObjectArray(clip(i)).z2
                Next i
                ' The figure's station is kept in x1, and Button2 restores it from this value.
                backupstation = Drawings(0).ObjectArray(ProfileObjectRow).x1

                TextStation.Visible = True
            Case Else
                TextStation.Visible = False
                Label2.Visible = False
        End Select
        ObjectNumber = ""
        MakeObjectName(ObjectNumber, Drawings(0).ObjectArray(ProfileObjectRow).kc)
        Label6.Text = ObjectNumber & ": " & CStr(ProfileObjectRow) & " - " & Drawings(0).ObjectArray(ProfileObjectRow).FontName
        Label7.Text = GetUnitsName(Drawings(0).DrawScreen.Units)
        CheckBox2.Image = FormMain.ZoomInToolStripButton.Image
        CheckBox3.Image = FormMain.ImageList1.Images(26)
        Button3.Image = FormMain.HelpToolStripDropDownButton1.Image
        Button4.Image = FormMain.PrintToolStripButton.Image

        ToolTip1 = New System.Windows.Forms.ToolTip
        ToolTip1.AutoPopDelay = 5000
        ToolTip1.InitialDelay = 1000
        ToolTip1.ReshowDelay = 500
        ToolTip1.ShowAlways = True
        ToolTip1.SetToolTip(Me.CheckBox2, "Zoom In/Out")
        ToolTip1.SetToolTip(Me.CheckBox3, "Left/Right or Top/Bottom")
        ToolTip1.SetToolTip(Me.Button3, "Help...")
        ToolTip1.SetToolTip(Me.Button4, "Print Profile...")

        PictureBox2.Left = 0
        PictureBox2.Top = 0

        ' set column sizes
        DataGridView1.ColumnCount = 5
        DataGridView1.ColumnHeadersVisible = True
        RowStyle = New DataGridViewCellStyle()
        RowStyle.BackColor = Color.Beige
        DataGridView1.ColumnHeadersDefaultCellStyle = RowStyle

        DataGridView1.Columns(0).Name = "Station"
        DataGridView1.Columns(0).Width = 70
        DataGridView1.Columns(1).Name = "Elevation"
        DataGridView1.Columns(1).Width = 70
        DataGridView1.Columns(2).Name = "Distance"
        DataGridView1.Columns(2).Width = 70
        DataGridView1.Columns(3).Name = "Grade"
        DataGridView1.Columns(3).Width = 70
        DataGridView1.Columns(4).Name = "Object"
        DataGridView1.Columns(4).Width = 70

        ' Window bounds, splitter position and orientation come from the values FormClosing saved
        ' last time.
        Me.Left = My.Settings.ProfileRect.X
        Me.Top = My.Settings.ProfileRect.Y
        Me.Width = My.Settings.ProfileRect.Width
        Me.Height = My.Settings.ProfileRect.Height
        SplitContainer1.Left = 0
        SplitContainer1.Top = PictureBox1.Bottom + 10
        SplitContainer1.SplitterDistance = My.Settings.ProfileSplitterY

        CheckBox3.Checked = My.Settings.ProfileViewType

        '*********************************************
        TextElev1.Style = 3
        TextElev1.CloseNotVisible = False
        TextElev1.LeaveEvent = False
        TextElev1.EnterButton = False
        TextElev1.Visible = True
        TextElev1.UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
        TextElev1.Tag = 1

        TextStation.Style = 3
        TextStation.CloseNotVisible = False
        TextStation.LeaveEvent = False
        TextStation.EnterButton = False
        TextStation.UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
        TextStation.Tag = 2

        TextElev2.Style = 3
        TextElev2.CloseNotVisible = False
        TextElev2.LeaveEvent = False
        TextElev2.EnterButton = False
        TextElev2.Visible = True
        TextElev2.UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
        TextElev2.Tag = 3

        TextGrade.Style = 5
        TextGrade.CloseNotVisible = False
        TextGrade.LeaveEvent = False
        TextGrade.EnterButton = False
        TextGrade.Visible = True
        TextGrade.UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
        TextGrade.Tag = 5

        '*********************************************
        StaElevStarted = True
        updateStaElev()
    End Sub

    ''' <summary>
    ''' OK: commits any pending edit in the focused box before closing, and sets buttonclosing so
    ''' FormClosing does not also run Cancel.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        If onerrflag = True Then On Error Resume Next
        StaElevChanged = True
        buttonclosing = True
        If TextHasFocus > 0 Then SaveTextFtIn(TextHasFocus)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancel: for a kc 6 figure it writes the saved z1/z2 depths and station back to the objects,
    ''' then closes. FormClosing also calls this when the window is closed some other way.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        If onerrflag = True Then On Error Resume Next

        StaElevChanged = False
        If Drawings(CurrentDrawingIndex).ObjectArray(ProfileObjectRow).kc = 6 Then
            Dim objects(0) As Integer
            GetFigureObjects(0, CurrentDrawingIndex, ProfileObjectRow, objects)
            ' backup(j, …) lines up with objects(j) only if GetFigureObjects returns the objects
            ' in the same order as it did during Load.
            For j = 1 To objects(0)
                Drawings(CurrentDrawingIndex).ObjectArray(objects(j)).z1 = backup(j, 0)
                Drawings(CurrentDrawingIndex).ObjectArray(objects(j)).z2 = backup(j, 1)
            Next j
            Drawings(CurrentDrawingIndex).ObjectArray(ProfileObjectRow).x1 = backupstation
        End If
        endflag = 1

        buttonclosing = True
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ShowTalrarelHelp(1235)
    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        If onerrflag = True Then On Error Resume Next

        If ProfileObjectRow > 0 Then
            If Drawings(0).ObjectArray(ProfileObjectRow).kc > 0 Then
                DrawObjectPreview(0, ProfileObjectRow, PictureBox1, e.Graphics)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the profile table for an object and returns the first and last rows' elevation (column
    ''' 4) and station (column 3). With a single-row table, both ends come from that row.
    ''' </summary>
    Private Sub GetProfileData(ByVal DrawingIndex As Integer, ByVal HighlightObject3 As Integer, ByVal checkendpoints As Boolean, _
                                    ByVal rejectifnotstationed As Boolean, _
                                    ByRef profiledata(,) As Single, ByRef elev1 As Single, ByRef elev2 As Single, _
                                    ByRef sta1 As Single, ByRef sta2 As Single)
        Dim uboundprofiledata As Integer

        If onerrflag = True Then On Error Resume Next

        LoadProfile(DrawingIndex, HighlightObject3, False, False, profiledata)
        uboundprofiledata = UBound(profiledata)
        elev1 = profiledata(0, 4)
        elev2 = profiledata(uboundprofiledata, 4)
        sta1 = profiledata(0, 3)
        sta2 = profiledata(uboundprofiledata, 3)

    End Sub

    ''' <summary>
    ''' Refreshes the view from the current object data. It fills the elevation, grade and station
    ''' boxes (except the one named by textcancel), rebuilds the table and thePrintString with two
    ''' grid rows per vertex, and finally repaints PictureBox2.
    ''' </summary>
    Private Sub updateStaElev()
        Dim elev1, elev2, grade, sta1, sta2 As Single
        Dim text1 As Single
        Dim profiledata(0, 4) As Single
        Dim objectdepthindex As Integer

        Dim firstcolwidth As Single
        Dim ROW As Integer
        Dim k As Integer
        Dim i As Integer

        If onerrflag = True Then On Error Resume Next

        If cancelupdates = True Then
            Exit Sub       'cancel update
        End If

        GetProfileData(0, ProfileObjectRow, False, False, profiledata, elev1, elev2, sta1, sta2)
        ' Set only after GetProfileData, so that the box assignments below cannot start a nested
        ' refresh through their change events.
        cancelupdates = True      'cancel text update

        ' Elevations are stored in internal units and shown converted to the drawing's units.
        If textcancel <> 1 Then
            Dim elevv As Single
            ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, elev1, elevv)
            text1cancel = True
            TextElev1.Text = StrgNum6(elevv)
            text1cancel = False
        End If

        If textcancel <> 3 Then
            Dim elevv As Single
            ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, elev2, elevv)
            text3cancel = True
            TextElev2.Text = StrgNum6(elevv)
            text3cancel = False
        End If

        '*************************
        grade = 100 * (elev2 - elev1) / CheckZero(sta2 - sta1)
        ' Snaps values that are nearly whole, so that 1.9999999 shows as 2.
        If Math.Abs(grade - CInt(grade)) < 0.00001 Then grade = CInt(grade)
        If textcancel <> 5 Then
            text5cancel = True
            TextGrade.Text = StrgNum6(grade)
            text5cancel = False
        End If
        '*************************
        Dim station As Single
        station = Drawings(0).ObjectArray(ProfileObjectRow).x1
        ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, station, station)

        If textcancel <> 2 Then
            If TextStation.Visible = True Then
                TextStation.Text = StrgNum6(station)
            End If
        End If

        ' The first row of each pair holds a vertex's station and elevation. The second row holds
        ' the distance to the next vertex, the grade and the object number of the segment ending
        ' at that next vertex.
        DataGridView1.Rows.Clear()
        thePrintString = RSet("Station", 15) & RSet("Elevation", 15) & RSet("Distance", 15) & RSet("Grade", 15) & RSet("Object", 15) & vbLf & vbLf
        ' The loop stops one vertex short because each pass also reads row i+1; on exit i equals
        ' UBound(profiledata), which the last-vertex code below relies on.
        For i = 0 To UBound(profiledata) - 1
            ROW = DataGridView1.Rows.Add()
            DataGridView1.Rows.Add()
            If Drawings(0).ObjectArray(ProfileObjectRow).kc = 6 Then
                ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, profiledata(i, 3), station)
                DataGridView1.Rows(ROW).Cells(0).Value = StrgNum(station)
            Else
                DataGridView1.Rows(ROW).Cells(0).Value = "0"
            End If

            ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, profiledata(i, 4), station)
            DataGridView1.Rows(ROW).Cells(1).Value = station.ToString("f3")

            ' Segment length is the station difference between neighbouring vertices, converted to
            ' display units.
            ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, Math.Abs(profiledata(i, 3) - profiledata(i + 1, 3)), station)
            DataGridView1.Rows(ROW + 1).Cells(2).Value = station.ToString("f3")
            ' Every segment shows the same overall grade, because CalcFigureElevations keeps the
            ' grade uniform across the figure.
            DataGridView1.Rows(ROW + 1).Cells(3).Value = grade.ToString("f4")
            DataGridView1.Rows(ROW + 1).Cells(4).Value = profiledata(i + 1, 0)
            ' RSet right-aligns each value in a fixed-width field. The width of 58 pushes the
            ' distance/grade/object line to the right, so it sits between the station/elevation
            ' lines of its two vertices.
            thePrintString = thePrintString & RSet(DataGridView1.Rows(ROW).Cells(0).Value, 15) & _
                                                RSet(DataGridView1.Rows(ROW).Cells(1).Value, 15) & vbLf & _
                                     RSet(DataGridView1.Rows(ROW + 1).Cells(2).Value, 58) & _
                                                RSet(DataGridView1.Rows(ROW + 1).Cells(3).Value, 15) & _
                                                RSet(DataGridView1.Rows(ROW + 1).Cells(4).Value, 15) & vbLf
        Next i

        ' Adds the last vertex's row, which has no following segment.
        DataGridView1.Rows.Add()

        If Drawings(0).ObjectArray(ProfileObjectRow).kc = 6 Then
            ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, profiledata(i, 3), station)
            DataGridView1.Rows(DataGridView1.RowCount - 1).Cells(0).Value = StrgNum6(station)
        Else
            ' For objects other than kc 6 there is no station, so the last row's station cell
            ' takes the distance shown on the first segment row.
            DataGridView1.Rows(DataGridView1.RowCount - 1).Cells(0).Value = DataGridView1.Rows(1).Cells(2).Value
        End If
        ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, profiledata(i, 4), station)
        DataGridView1.Rows(DataGridView1.RowCount - 1).Cells(1).Value = StrgNum6(station)
        thePrintString = thePrintString & _
            RSet(DataGridView1.Rows(DataGridView1.RowCount - 1).Cells(0).Value, 15) & _
                       RSet(DataGridView1.Rows(DataGridView1.RowCount - 1).Cells(1).Value, 15) & vbLf


        cancelupdates = False

        ' The repaint comes last so DrawProfile sees the updated object data.
        PictureBox2.Refresh()      ' do this last
    End Sub

    ''' <summary>
    ''' Rewrites the z values of every segment so that the profile runs in a straight line from the
    ''' start elevation to the end elevation typed in the boxes. Each segment's end elevation
    ''' follows from its station, and the next segment starts where this one ended.
    ''' </summary>
    Private Sub CalcFigureElevations(ByVal DrawingIndex As Integer, ByVal TheFigure As Integer)

        Dim elev1, elev2, grade, sta1, sta2 As Single
        Dim text1, text2, text3, factor As Single
        Dim profiledata(0, 4) As Single
        Dim objectdepthindex As Integer

        Dim j As Integer
        Dim thisobject As ObjectType
        Dim p3x, p3y, d As Double
        Dim grid() As HatchArrayType
        Dim griduboundy As Integer


        If onerrflag = True Then On Error Resume Next

        GetProfileData(DrawingIndex, TheFigure, False, False, profiledata, elev1, elev2, sta1, sta2)

        '**************************************
        elev1 = CSng(TextElev1.Value)
        elev2 = CSng(TextElev2.Value)
        ConvertFromDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, elev1, elev1)
        ConvertFromDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, elev2, elev2)
        ' Here the grade is a plain fraction, not a percent: a 4-unit rise over 200 gives 0.02.
        grade = CSng((elev2 - elev1) / CheckZero(Math.Abs(sta2 - sta1)))      'next station difference?

        ' Row i's object is the segment that ends at vertex i, so its start point is vertex i-1
        ' (columns 1 and 2).
        For i = 1 To UBound(profiledata)
            j = CInt(profiledata(i, 0))
            o = Drawings(DrawingIndex).ObjectArray(j)

            p3x = profiledata(i - 1, 1) : p3y = profiledata(i - 1, 2)
            sta2 = profiledata(i, 3)
            ' With elev1 100, grade 0.02, sta1 0 and a vertex at station 80, this segment ends at
            ' 101.6; that value becomes the next segment's elev1.
            elev2 = CSng((sta2 - sta1) * grade + elev1)

            Select Case o.kc
                ' Kinds 1 and 2 are tested by their first point: if it lies within 0.01 (summed x
                ' and y distance) of the previous vertex, z1 gets the start elevation; otherwise
                ' the object runs backwards and the values are swapped.
                Case 1, 2
                    If Math.Abs(o.x1 - p3x) + Math.Abs(o.y1 - p3y) < 0.01 Then
                        o.z1 = elev1 : o.z2 = elev2
                    Else
                        o.z2 = elev1 : o.z1 = elev2
                    End If
                ' Kind 3 is tested by its second point instead, so the assignment is the reverse
                ' of the case above.
                Case 3
                    If Math.Abs(o.x2 - p3x) + Math.Abs(o.y2 - p3y) < 0.01 Then
                        o.z2 = elev1 : o.z1 = elev2
                    Else
                        o.z1 = elev1 : o.z2 = elev2
                    End If
                ' Kind 4 always takes the start elevation in z1.
                Case 4
                    o.z1 = elev1 : o.z2 = elev2
            End Select

            ' Each object is saved as it is changed, and its end values then carry forward as the
            ' next segment's start.
            SaveObject(o, 1, j, False, "", True, DrawingIndex)
            elev1 = elev2
            sta1 = sta2
        Next i
    End Sub

    ''' <summary>
    ''' DrawProfile draws in the box's own pixel size; nothing is drawn until Load has finished.
    ''' </summary>
    Private Sub PictureBox2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox2.Paint

        If onerrflag = True Then On Error Resume Next

        If StaElevStarted = False Then Exit Sub

        DrawProfile(0, ProfileObjectRow, e.Graphics, PictureBox2.Width, PictureBox2.Height, False, 0, 0)
    End Sub

    Private Sub SplitContainer1_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer1.SplitterMoved

        If onerrflag = True Then On Error Resume Next

        formResize()
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged

        If onerrflag = True Then On Error Resume Next
        formResize()
    End Sub

    ''' <summary>
    ''' Lays out PictureBox2 inside the split container. When CheckBox2 (zoom) is checked, the
    ''' picture is three times wider than its panel, with 17 pixels subtracted.
    ''' </summary>
    Private Sub formResize()
        Dim clientdiff As Integer
        Static lf As Boolean


        If onerrflag = True Then On Error Resume Next
        ' The static flag keeps a nested call, made while the sizes below are being changed, from
        ' running the layout a second time.
        If lf = True Then Exit Sub
        lf = True

        SplitContainer1.Height = ClientSize.Height - (PictureBox1.Bottom + 10)
        If CheckBox2.Checked = True Then clientdiff = 17 Else clientdiff = 0

        If SplitContainer1.Orientation = Orientation.Horizontal Then
            PictureBox2.Height = SplitContainer1.SplitterDistance - clientdiff
            If CheckBox2.Checked = True Then
                ' Horizontal split: the picture's height follows the splitter, and its width
                ' follows the container. For example, splitter 300 zoomed gives height 283.
                PictureBox2.Width = 3 * SplitContainer1.ClientSize.Width - clientdiff
            Else
                PictureBox2.Width = SplitContainer1.ClientSize.Width
            End If
        Else
            ' Vertical split: the picture's width follows the splitter, and its height follows the
            ' container.
            PictureBox2.Height = SplitContainer1.ClientSize.Height - clientdiff
            If CheckBox2.Checked = True Then
                PictureBox2.Width = 3 * (SplitContainer1.SplitterDistance - clientdiff)
            Else
                PictureBox2.Width = SplitContainer1.SplitterDistance - 2
            End If
        End If
        PictureBox2.Refresh()
        lf = False
    End Sub

    Private Sub StaElev_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize

        formResize()
    End Sub

    ''' <summary>
    ''' Draws the profile, scaled to fit w by h pixels. It shows the actual segments (blue), the
    ''' uniform-grade line (dashed green), a vertical bar and red circles at each vertex, and
    ''' station, elevation, object and length labels. printleft/printtop shift everything on a
    ''' printed page.
    ''' </summary>
    Private Sub DrawProfile(ByVal DrawingIndex As Integer, ByVal TheFigure As Integer, ByVal g As Graphics, ByVal w As Integer, ByVal h As Integer, _
                                ByVal printflag As Boolean, ByVal printleft As Single, ByVal printtop As Single)
        Dim elev1, elev2, elev3 As Single
        Dim sta1, sta2, sta3 As Single
        Dim grade, leftelev, rightelev, lowelev, high_elev As Single
        Dim textw, texth, elevdiff As Single
        Dim printscale, leftmargin, topmargin As Single
        Dim charheight, charwidth, charstation, chargrade, charXXXXft As Single
        Dim diff As Single
        Dim printstring As String
        Dim thisobject As ObjectType
        Dim elevationlength As Integer

        If onerrflag = True Then On Error Resume Next

        ' draw profile
        leftmargin = 20
        textw = 130
        texth = 80
        Dim uboundprofiledata As Integer
        Dim profiledata(0, 4) As Single
        LoadProfile(DrawingIndex, TheFigure, False, False, profiledata)
        uboundprofiledata = UBound(profiledata)
        elev1 = profiledata(0, 4)
        elev2 = profiledata(uboundprofiledata, 4)
        sta1 = profiledata(0, 3)
        sta2 = profiledata(uboundprofiledata, 3)
        If elev1 > elev2 Then
            lowelev = elev2
            high_elev = elev1
        Else
            lowelev = elev1
            high_elev = elev2
        End If
        diff = Math.Abs(sta2 - sta1)
        elevdiff = elev2 - elev1
        grade = elevdiff / diff

        ' scale x axis - pixels/foot
        Dim scalex As Single
        ' Horizontal pixels per unit: w 440 over a 200-unit run gives (440-40)/200 = 2.
        scalex = (w - 2 * leftmargin) / diff

        Dim textstring As String
        ' Vertical extent in pixels, set at 1.33 times the true-to-scale height. With scalex 2,
        ' run 200 and grade 0.02 this is 1.33*2*200*0.02 ≈ 10.6 px. It is capped so the 210 px of
        ' label space still fits, and the cap is noted as "(No Scale)".
        printscale = CSng(1.33 * scalex * diff * Math.Abs(grade))
        textstring = ""
        If printscale > h - (textw + texth) Then
            printscale = h - (textw + texth)
            textstring = " (No Scale)"
        End If

        If printscale < 1 Then printscale = 1

        elevdiff = Math.Abs(elevdiff)
        ' Keeps scaley finite when both ends have the same elevation.
        If elevdiff < 0.1 Then elevdiff = 0.1      'protect
        ' scale y axis - pixels/foot
        Dim scaley As Single
        scaley = printscale / elevdiff

        Dim totalwidth, totalheight As Single
        Dim transformx, transformy As Single
        ' width of profile in feet
        totalwidth = diff + 2 * leftmargin / scalex
        totalheight = elevdiff + (textw + texth) / scaley

        ' After the transforms below, the first vertex falls 20 px from the left, and an elevation
        ' e lands at scaley*(high_elev-e)+80 px from the top.
        transformx = -(sta1 - leftmargin / scalex)
        transformy = lowelev - textw / scaley

        ' set units feet/in
        Dim size As SizeF
        Dim cx As Single
        Dim FontHeight As Single

        size = New SizeF

        thisobject.kc = 5
        thisobject.FontName = Talrarel.FontName
        thisobject.FontSize = CSng(Talrarel.TalrarelFontSize * 1.4)
        Using mypen As New Pen(Brushes.Black), measureFont As New Font(thisobject.FontName, thisobject.FontSize)
            ' Pen widths are given in world units proportional to totalheight/w. The pen itself is
            ' stretched horizontally by the world width-to-height ratio.
            mypen.ScaleTransform(totalwidth / totalheight, 1)
            For j As Integer = 0 To uboundprofiledata
                With g
                    ' Scale is applied after the translate, so the translation is in drawing
                    ' units; dividing printleft/printtop by the scales turns the page offset into
                    ' those units.
                    .ResetTransform()
                    .ScaleTransform(scalex, scaley)
                    .TranslateTransform(transformx + printleft / scalex, transformy + printtop / scaley)
                    .SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                    .SmoothingMode = Drawing2D.SmoothingMode.HighQuality

                    elev1 = profiledata(j, 4)
                    sta1 = profiledata(j, 3)
                    ' The last vertex has no following segment, so its "next" values repeat itself
                    ' and only its bar and circle are drawn.
                    If j < uboundprofiledata Then
                        elev2 = profiledata(j + 1, 4)
                        sta2 = profiledata(j + 1, 3)
                        elevationlength = CInt(profiledata(j + 1, 0))
                    Else
                        elev2 = elev1
                        sta2 = sta1
                        elevationlength = 0
                    End If
                    ' draw vertical bar
                    mypen.Width = totalheight / w * 2
                    mypen.Color = Color.DarkGray
                    ' The bar runs from y pixel 0 down to the bottom of the label band, at this
                    ' vertex's station.
                    .DrawLine(mypen, sta1, totalheight - (lowelev - textw / scaley), sta1, totalheight - (high_elev + texth / scaley))
                    If j < uboundprofiledata Then
                        mypen.Width = totalheight / w * 5
                        mypen.Color = Color.Black
                        ' The dashed reference line starts at the low end for a rising grade and
                        ' at the high end for a falling one.
                        If grade >= 0 Then
                            leftelev = lowelev + grade * (sta1 - profiledata(0, 3))
                            rightelev = lowelev + grade * (sta2 - profiledata(0, 3))
                        Else
                            leftelev = high_elev + grade * (sta1 - profiledata(0, 3))
                            rightelev = high_elev + grade * (sta2 - profiledata(0, 3))
                        End If

                        mypen.Color = Color.DarkBlue
                        .DrawLine(mypen, sta1, totalheight - elev1, sta2, totalheight - elev2)
                        mypen.Color = Color.ForestGreen
                        mypen.DashStyle = Drawing2D.DashStyle.Dash
                        .DrawLine(mypen, sta1, totalheight - leftelev, sta2, totalheight - rightelev)
                        mypen.DashStyle = Drawing2D.DashStyle.Solid
                    End If
                    ' draw circle for vertex

                    mypen.Color = Color.Red
                    mypen.Width = totalheight / w * 3
                    ' charwidth*scalex comes to 5 px, and charheight scales the vertical radius to
                    ' the same pixel size, so the outer circle has a 5 px radius and the inner one
                    ' 1.25 px.
                    charwidth = (totalwidth / w) * 5                             'width of circle
                    charheight = charwidth * scalex / scaley        'height of circle
                    .DrawEllipse(mypen, CSng(sta1 - charwidth / 1), CSng(totalheight - (elev1 + charheight / 1)), CSng(2 * charwidth), CSng(2 * charheight))
                    .DrawEllipse(mypen, CSng(sta1 - charwidth / 4), CSng(totalheight - (elev1 + charheight / 4)), CSng(charwidth / 2), CSng(charheight / 2))
                    ' Labels are placed in pixels, so the world transform is dropped; for
                    ' printing, only the page offset is kept.
                    .ResetTransform()
                    If printflag = True Then
                        .TranslateTransform(printleft, printtop)
                    End If
                End With
                ' draw elevation
                thisobject.x1 = CSng(scalex * (sta1 - profiledata(0, 3)) + 1.3 * thisobject.FontSize)
                thisobject.y1 = 0
                ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, sta1, cx)
                thisobject.text = " " & cx.ToString("f3")
                thisobject.Rotation = -90
                mypen.Color = Color.Black
                DrawText(thisobject, g, mypen, (scaley * totalheight), False)

                mypen.Color = Color.Red
                size = g.MeasureString(thisobject.text, measureFont)
                thisobject.y1 = size.Width - 1 * thisobject.FontSize
                ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, elev1, FontHeight)
                thisobject.text = "(" & FontHeight.ToString("f3") & ")"
                DrawText(thisobject, g, mypen, CSng(scaley * totalheight), False)

                ' draw text inside square
                If j < uboundprofiledata Then
                    Dim length As Single
                    length = Math.Abs(sta2 - sta1)
                    cx = length / 2
                    thisobject.x1 = scalex * (sta1 - profiledata(0, 3)) + scalex * cx + thisobject.FontSize
                    thisobject.text = MakeObjectNumber(Drawings(0).ObjectArray(elevationlength).kc, elevationlength)
                    size = g.MeasureString(thisobject.text, measureFont)
                    thisobject.y1 = scaley * totalheight - (size.Width + 3)
                    FontHeight = thisobject.y1
                    mypen.Color = Color.Blue
                    DrawText(thisobject, g, mypen, scaley * totalheight, False)

                    ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, length, cx)
                    thisobject.text = cx.ToString("f2") & "  "
                    size = g.MeasureString(thisobject.text, measureFont)
                    thisobject.y1 = CSng(FontHeight - (size.Width - 0.5 * thisobject.FontSize))
                    mypen.Color = Color.Black
                    DrawText(thisobject, g, mypen, CSng(scaley * totalheight), False)
                Else
                    mypen.Color = Color.DarkGray
                    g.DrawRectangle(mypen, CSng(1), CSng(1), CSng(scalex * totalwidth - 2), CSng(scaley * totalheight - 2))
                End If
                ' draw grade text below
                thisobject.text = "Grade = " & grade.ToString("f3") & textstring
                size = g.MeasureString(thisobject.text, measureFont)
                thisobject.x1 = CSng(w / 2 - size.Width / 2)
                thisobject.y1 = scaley * totalheight
                thisobject.Rotation = 0
                mypen.Color = Color.ForestGreen
                DrawText(thisobject, g, mypen, CSng(scaley * totalheight), False)

            Next j
        End Using

    End Sub

    ''' <summary>
    ''' Checked lays out the picture and table top/bottom; unchecked lays them out left/right.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        If onerrflag = True Then On Error Resume Next
        If CheckBox3.Checked = True Then
            SplitContainer1.Orientation = Orientation.Horizontal
        Else
            SplitContainer1.Orientation = Orientation.Vertical
        End If
        formResize()
    End Sub

    ''' <summary>
    ''' Prints through the chosen printer, handing PrintPage to OnPrintPage; any exception is
    ''' reported in a message box.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        ' --------------------------------------------------------
        ' create a new PrintDocument object
        ' --------------------------------------------------------
        Dim printingDoc As PrintDocument
        Dim printDialog As System.Windows.Forms.PrintDialog
        Dim leftm As Single

        Try
            printDialog = New System.Windows.Forms.PrintDialog()
            printingDoc = New PrintDocument()
            AddHandler printingDoc.PrintPage, AddressOf OnPrintPage
            printDialog.PrinterSettings = printingDoc.PrinterSettings

            ' ----------------------------------
            ' show the printdialog and see if the user clicks ok
            ' ----------------------------------
            If printDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                printingDoc.PrinterSettings = printDialog.PrinterSettings
                leftm = printingDoc.DefaultPageSettings.PrintableArea.X
                ' OnPrintPage trims the copy as pages print; thePrintString keeps the full table.
                thePrintString2 = thePrintString
                printingDoc.Print()
            End If

        Catch ex As Exception
            MsgBox("Printer Setup Problem" & vbCr & ex.Message, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Called once per page. The first call draws the profile inside the margins; later calls print
    ''' as much of the table text as fits and then drop the printed part.
    ''' </summary>
    Private Sub OnPrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs)
        If onerrflag = True Then On Error Resume Next

        Dim movetoorigin As RectangleF = e.PageSettings.PrintableArea
        ' The first page always asks for another page, because the table still follows.
        If pagecount = 0 Then
            ' first page: the profile drawing
            Dim leftMargin As Single
            Dim topMargin As Single
            ' Page margins are measured from the paper edge, while drawing starts at the printable
            ' area, so its offset is subtracted.
            leftMargin = e.PageSettings.Margins.Left - movetoorigin.X
            topMargin = e.PageSettings.Margins.Top - movetoorigin.Y

            Dim width As Single
            Dim height As Single
            width = e.MarginBounds.Width
            height = e.MarginBounds.Height

            DrawProfile(0, ProfileObjectRow, e.Graphics, CInt(width), CInt(height), True, leftMargin, topMargin)
            pagecount = 1
            e.HasMorePages = True
            Exit Sub
        End If

        ' the PageBounds are relative to the printable area, so move the origin
        e.Graphics.TranslateTransform(-movetoorigin.X, -movetoorigin.Y)

        Dim linesFilled As Integer
        Dim charsFitted As Integer

        ' create a font to draw the string in
        Using theFont As Font = New Font("Microsoft Sans Serif", 12)

            ' Find out how much of the string will fit into the Margin Bounds
            ' measure the string here, so we can print the overflow in the next page
            e.Graphics.MeasureString(thePrintString2, theFont, e.MarginBounds.Size, StringFormat.GenericTypographic, charsFitted, linesFilled)

            ' draw the string, with the appropriate font, brush and the MarginBounds as the rectangle
            e.Graphics.DrawString(thePrintString2, theFont, Brushes.Black, e.MarginBounds, StringFormat.GenericTypographic)

        End Using

        ' if all the text did not fit, then set HasMorePages to true so we get another page.
        ' on the next page the rest of the string is drawn
        thePrintString2 = thePrintString2.Substring(charsFitted)
        e.HasMorePages = thePrintString2.Length > 0
        ' Resetting to 0 makes the next print job start with the drawing page again.
        If e.HasMorePages = False Then
            pagecount = 0
        Else
            pagecount += 1
        End If
    End Sub

    ''' <summary>
    ''' A close not caused by a button runs Cancel's restore first; the window layout is saved in
    ''' either case.
    ''' </summary>
    Private Sub StaElev_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If onerrflag = True Then On Error Resume Next
        If buttonclosing = False Then Me.Button2.PerformClick()
        My.Settings.ProfileRect = New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
        My.Settings.ProfileViewType = CheckBox3.Checked
        My.Settings.ProfileRect = New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
        My.Settings.ProfileSplitterY = SplitContainer1.SplitterDistance
    End Sub

    ''' <summary>
    ''' Commits the value of the box whose Tag is thisindex, then recomputes every segment elevation
    ''' and refreshes. With -1, no case matches, but the recalculation and refresh still run.
    ''' </summary>
    Private Sub SaveTextFtIn(ByVal thisindex As Integer)
        Dim newgrade As Single
        Dim elev1, elev2, grade, sta1, sta2 As Single
        Dim text1 As Single
        Dim profiledata(0, 4) As Single
        Dim objectdepthindex As Integer

        Dim element As Single

        If onerrflag = True Then On Error Resume Next       'need to leave this on in case there are no objects!

        ' Setting a box's text in code can fire events that reach this method; these guards stop
        ' those from being treated as user edits.
        If text1cancel = True Then Exit Sub              're casting textbox causes unexplained event firings

        If cancelupdates = True Then Exit Sub            'cancel update

        If StaElevStarted = False Then Exit Sub         'sometimes label1 is firing before call to see if StaElevStarted

        Select Case thisindex
            Case 1
                ' The elevation boxes are only reformatted here; CalcFigureElevations reads their
                ' values directly.
                TextElev1.Text = StrgNum6(CSng(TextElev1.Value))
            Case 2
                ' The station is converted to internal units and stored straight into the object's
                ' x1.
                element = GetTextSingle(TextStation.Text)
                ConvertFromDrawingUnits(Drawings(0).DrawScreen.Units, element, element)
                Drawings(0).ObjectArray(ProfileObjectRow).x1 = element
            Case 3
                TextElev2.Text = StrgNum6(CSng(TextElev2.Value))
            Case 5
                ' A new grade moves one end and keeps the other fixed. With RadioButton1 checked,
                ' the start elevation is held and the end elevation recomputed; otherwise the
                ' start elevation is recomputed from the end.
                GetProfileData(0, ProfileObjectRow, False, False, profiledata, elev1, elev2, sta1, sta2)
                newgrade = CSng(TextGrade.Value / 100)
                Dim element2 As Single
                cancelupdates = True      'cancel text update
                If RadioButton1.Checked = True Then
                    ' For example, elev1 100, a 200-unit run and 2% (0.02) gives an end elevation
                    ' of 104.
                    element2 = elev1 + Math.Abs(sta1 - sta2) * newgrade
                    ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, element2, element2)
                    TextElev2.Text = StrgNum6(element2)
                Else
                    element2 = elev2 - Math.Abs(sta1 - sta2) * newgrade
                    ConvertToDrawingUnits(Drawings(0).DrawScreen.Units, element2, element2)
                    TextElev1.Text = StrgNum6(element2)
                End If
                cancelupdates = False     'cancel update
        End Select

        ' Stops updateStaElev from overwriting the box the user just committed.
        textcancel = thisindex
        '*************************
        CalcFigureElevations(0, ProfileObjectRow)
        updateStaElev()
        '*************************
        textcancel = 0
    End Sub

    ''' <summary>
    ''' A click outside the boxes commits the focused box, then moves focus to the form; since the
    ''' flag is now False, the box's Leave handler also commits.
    ''' </summary>
    Private Sub Profile_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown, PictureBox1.MouseDown, PictureBox2.MouseDown, Label1.MouseDown, Label2.MouseDown, Label3.MouseDown, Label5.MouseDown, Label6.MouseDown, Label7.MouseDown
        SaveTextFtIn(TextHasFocus)
        CancelLostFocus = False
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Enter clears CancelLostFocus and moves focus away, so the box's Leave handler commits the
    ''' value.
    ''' </summary>
    Private Sub Profile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                CancelLostFocus = False
                Me.Focus()
        End Select

    End Sub

    ''' <summary>
    ''' Leave fires before the next box's Enter, so a move from one box to another is committed
    ''' here, under the previous box's Tag.
    ''' </summary>
    Private Sub TextFtIn_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextElev1.Enter, TextElev2.Enter, TextGrade.Enter, TextStation.Enter
        If onerrflag = True Then On Error Resume Next
        Dim t As Integer
        t = CType(CType(sender, TextFtIn).Tag, Integer)
        If (t <> TextHasFocus) And TextHasFocus > 0 Then SaveTextFtIn(TextHasFocus)

        CancelLostFocus = True
        TextHasFocus = t
    End Sub

    ''' <summary>
    ''' This commits only when the flag was cleared by a click or by Enter; an ordinary focus move
    ''' was already committed in the Enter handler.
    ''' </summary>
    Private Sub TextFtIn_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextElev1.Leave, TextElev2.Leave, TextGrade.Leave, TextStation.Leave
        If CancelLostFocus = False Then SaveTextFtIn(TextHasFocus)
        CancelLostFocus = False
    End Sub
End Class
