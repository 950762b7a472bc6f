' Renders a drawing's objects into buffered graphics. DrawDrawing builds the visible box for the
' main window from the drawing's screen corner and scale, passes it to DrawWindow, and redraws the
' left and right side views the same way when Multiview is on. Per-object rendering starts in
' DrawObject, which sets up the pen and reads the object's style (offset, fill type, fill style,
' solid type). It then calls DrawObjectFill, DrawObjectLines or DrawObjectSingle, and
' DrawObjectSingle maps the object's kc code to a primitive. Every y value is flipped by
' subtracting it from yoffset, the visible height in drawing units. During a redraw, shared state
' (dragflag, ToolSetup.TracerType, FormMain.Timer1) is changed for the duration and put back
' afterwards.
Imports System.Drawing.Drawing2D

Partial Module DrawObjects

    ''' <summary>
    ''' Redraws the main window for the given drawing, then the side views. While it runs it pauses
    ''' the rail timer, turns tracers off and erases any figure being dragged, restoring these
    ''' afterwards; the tracer type is written back only when the rail is not running.
    ''' </summary>
    Public Sub DrawDrawing(ByVal DrawingIndex As Integer)

        ' Draw all objects in "Drawing" Function
        ' Flags and settings
        Dim ThisLayer As Integer
        ' Static, so the flag keeps its value between calls; a call that arrives while an earlier
        ' one is still drawing returns at once instead of drawing over it.
        Static Busy As Boolean
        Dim Done As Boolean
        Dim DrawOnPrinter As Boolean

        ' When onerrflag is off, runtime errors go back to the caller instead of reaching
        ' ErrorHandler.
        If onerrflag Then On Error GoTo ErrorHandler

        ' Do not continue if error or gets called multiple times with mouse wheel
        If Not started Or DrawingIndex = 0 Then Exit Sub

        ' If busy drawing then exit (unless this is second (cancel command) call
        ' Check for start of multiple routine calls via mouse wheel
        If Busy Or CancelDrawingScreen = True Then Exit Sub
        ' Set only after the early guards pass, so every exit from here on must clear it again, as
        ' the empty-object-array branch just below does.
        Busy = True

        If Drawings(DrawingIndex).ObjectArray Is Nothing Then
            Busy = False
            Exit Sub
        End If

        ' The wait cursor stays until SetupCursor near the end sets the cursor again.
        Cursor.Current = Cursors.WaitCursor

        Dim starttime As Single
        Dim yres As Integer
        Dim xres As Integer
        Dim i As Integer
        starttime = DateAndTime.Timer

        Dim BB As BoxType
        Dim savedragflag As Integer
        Dim SaveFigNumber As Integer

        ' The timer is stopped while either train has speed, so its ticks do not run during the
        ' redraw; it is started again further down only if a train is still moving.
        If Talrarel.RunRail And Drawings(DrawingIndex).Trains(1).Speed > 0 Then
            FormMain.Timer1.Enabled = False
        End If
        If Talrarel.RunRail And Drawings(DrawingIndex).Trains(2).Speed > 0 Then
            FormMain.Timer1.Enabled = False
        End If

        'Redraw everything but the tracers
        Dim OldTracerType As Integer
        ' Tracer type 0 keeps tracers out of this redraw; the saved value is restored only on the
        ' non-rail path.
        OldTracerType = ToolSetup.TracerType
        ToolSetup.TracerType = 0

        'erase any figure being drawn
        If dragflag > 0 Then
            ' Setting dragflag to 10 for one CommandDrag call erases the figure in progress; the
            ' real flag value is put back at once, so the temporary mode never outlives this step.
            SaveFigNumber = FigNumber
            savedragflag = dragflag
            dragflag = 10
            Call CommandDrag(False, 0, False, 0, 0)
            dragflag = savedragflag
        End If

        ' yres holds the client width and xres the client height, so every ratio below is height
        ' divided by width.
        yres = FormMain.PictureBox1.ClientSize.Width
        xres = FormMain.PictureBox1.ClientSize.Height

        'Process calibration and current center point
        BB.x1 = Drawings(DrawingIndex).DrawScreen.CornerX
        BB.y1 = Drawings(DrawingIndex).DrawScreen.CornerY
        BB.x2 = Drawings(DrawingIndex).DrawScreen.CornerX + Drawings(DrawingIndex).DrawScreen.CRScale
        BB.y2 = Drawings(DrawingIndex).DrawScreen.CornerY + System.Math.Abs(Drawings(DrawingIndex).DrawScreen.CRScale * xres / yres)
        BB.z1 = Drawings(DrawingIndex).DrawScreen.CornerZ
        BB.z2 = Drawings(DrawingIndex).DrawScreen.CornerZ + System.Math.Abs(Drawings(DrawingIndex).DrawScreen.CRScale * xres / yres)

        ' Draw Perspective Window
        DrawWindow(0, m_BufferGraphics, DrawingIndex, Drawings(DrawingIndex).DrawScreen, yres, xres, BB, True, True)

        'draw other windows
        If Talrarel.Multiview Then
            ' DrawWindowMax 2 skips the left view and 1 skips the right view; any other value
            ' redraws both.
            If DrawWindowMax <> 2 Then Call DrawSideLeftView(CurrentDrawingIndex)
            If DrawWindowMax <> 1 Then DrawSideRightView(CurrentDrawingIndex)
        End If

        'reset tracer type
        If Talrarel.RunRail = False Then
            ' Tracers come back and the picture box is invalidated only when the rail is not
            ' running; in rail mode TracerType stays 0 after this call.
            ToolSetup.TracerType = OldTracerType
            FormMain.PictureBox1.Invalidate()
        End If

        ' In rail mode the switches are drawn. If a train is moving, the timer is restarted in
        ' place of an immediate Invalidate.
        If Talrarel.RunRail Then
            DrawSwitches()
            If Drawings(DrawingIndex).Trains(1).Speed > 0 Or Drawings(DrawingIndex).Trains(2).Speed > 0 Then
                FormMain.Timer1.Enabled = True
            Else
                FormMain.PictureBox1.Invalidate()
            End If
        Else
            'restore tracers if they are turned on
            If dragflag > 0 Then
                ' Mirrors the erase step: dragflag 8 for one CommandDrag call draws the dragged
                ' figure again on top of the fresh image, then the real flag is restored.
                savedragflag = dragflag
                dragflag = 8
                Call CommandDrag(False, 0, False, 0, 0)
                dragflag = savedragflag
            End If
        End If

        ' The units button is refreshed on each redraw, so it follows the drawing currently shown.
        FormMain.UnitsToolStripButton.Text = GetUnitsName(Drawings(DrawingIndex).DrawScreen.Units)

        ' Cleared on the normal path so the next redraw request is accepted.
        Busy = False

        SetupCursor()
        Exit Sub
ErrorHandler:
        ' i is never changed in this routine, so it is always reported as 0. Resume Next continues
        ' at the statement after the failing one, so the later steps, including clearing Busy,
        ' still run.
        Call ErrorHandler(Err(), i, "Draw Drawing")
        Resume Next

    End Sub

    ''' <summary>
    ''' Sets only the x and z fields of the box for the left window, using its own corner and scale;
    ''' the y fields keep their default zero. The z span is SideLeftScale times height/width, as in
    ''' the main view.
    ''' </summary>
    Public Sub DrawSideLeftView(ByVal DrawingIndex As Integer)

        If onerrflag Then On Error Resume Next

        Dim yres As Integer
        Dim xres As Integer

        yres = FormMain.PictureBoxSideLeft.ClientSize.Width
        xres = FormMain.PictureBoxSideLeft.ClientSize.Height

        'Process calibration and current center point
        Dim BB As BoxType
        BB.x1 = Drawings(DrawingIndex).DrawScreen.SideCornerX
        BB.x2 = Drawings(DrawingIndex).DrawScreen.SideCornerX + Drawings(DrawingIndex).DrawScreen.SideLeftScale

        BB.z1 = Drawings(DrawingIndex).DrawScreen.SideLeftCornerZ
        BB.z2 = Drawings(DrawingIndex).DrawScreen.SideLeftCornerZ + System.Math.Abs(Drawings(DrawingIndex).DrawScreen.SideLeftScale * xres / yres)

        ' Window index 1 selects the left view, drawn into its own buffer graphics.
        DrawWindow(1, sideleft_BufferGraphics, CurrentDrawingIndex, Drawings(DrawingIndex).DrawScreen, yres, xres, BB, True, True)

    End Sub

    ''' <summary>
    ''' Same as the left view but with the y and z fields; x keeps its default zero. There is no On
    ''' Error line here, so an error in this routine goes back to the caller.
    ''' </summary>
    Public Sub DrawSideRightView(ByVal DrawingIndex As Integer)

        Dim yres As Integer
        Dim xres As Integer

        yres = FormMain.PictureBoxSideRight.ClientSize.Width
        xres = FormMain.PictureBoxSideRight.ClientSize.Height

        'Process calibration and current center point
        Dim BB As BoxType
        BB.y1 = Drawings(DrawingIndex).DrawScreen.SideCornerY
        BB.y2 = Drawings(DrawingIndex).DrawScreen.SideCornerY + Drawings(DrawingIndex).DrawScreen.SideRightScale

        BB.z1 = Drawings(DrawingIndex).DrawScreen.SideRightCornerZ
        BB.z2 = Drawings(DrawingIndex).DrawScreen.SideRightCornerZ + System.Math.Abs(Drawings(DrawingIndex).DrawScreen.SideRightScale * xres / yres)

        DrawWindow(2, sideright_BufferGraphics, CurrentDrawingIndex, Drawings(DrawingIndex).DrawScreen, yres, xres, BB, True, True)

    End Sub

    ''' <summary>
    ''' Screen y is yoffset minus drawing y, so larger drawing y appears higher; with yoffset 75,
    ''' drawing y 10 lands at screen y 65.
    ''' </summary>
    Public Sub DrawScaledLine(ByVal g As Graphics, ByVal p As Pen, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal yoffset As Single)

        If onerrflag Then On Error Resume Next

        g.DrawLine(p, x1, yoffset - y1, x2, yoffset - y2)

    End Sub

    ''' <summary>
    ''' The top-left corner is taken from (x1, y1), so the result is right only when x1 is the left
    ''' edge and y1 the upper edge. With x1 2, y1 10, x2 5, y2 4 and yoffset 20, the rectangle
    ''' starts at screen (2, 10) with width 3 and height 6, which covers drawing y 10 down to 4.
    ''' </summary>
    Public Sub DrawScaledRectangle(ByVal g As Graphics, ByVal p As Pen, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal yoffset As Single)

        Dim W As Single
        Dim H As Single
        W = System.Math.Abs(x2 - x1)
        H = System.Math.Abs(y2 - y1)
        g.DrawRectangle(p, x1, yoffset - y1, W, H)

    End Sub

    ''' <summary>
    ''' Same corner rule as DrawScaledRectangle, filled with the brush; errors are skipped when
    ''' onerrflag is set.
    ''' </summary>
    Public Sub DrawScaledFillRectangle(ByVal g As Graphics, ByVal br As Brush, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal yoffset As Single)

        If onerrflag Then On Error Resume Next

        Dim W As Single
        Dim H As Single
        W = System.Math.Abs(x2 - x1)
        H = System.Math.Abs(y2 - y1)
        g.FillRectangle(br, x1, yoffset - y1, W, H)

    End Sub

    ''' <summary>
    ''' Draws one object using its style. w and h are the target size and ThisCRScale the drawing
    ''' units across. AxisType 1 and 2 take the side-view path; any other value takes the plan path,
    ''' where fill types 5 and 6 add their own effects before the fill and line stages.
    ''' </summary>
    Public Sub DrawObject(ByVal DrawFillType As Integer, ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal thisobject As ObjectType, ByVal g As Graphics, ByVal p As Pen, ByVal w As Single, ByVal h As Single, ByVal ThisCRScale As Single, ByVal ThisCornerX As Single, ByVal ThisCornerY As Single, ByVal SetupScreen As Boolean)

        If onerrflag2 Then On Error Resume Next

        Dim OL(2, 2) As Single

        Dim InTrackDrawing As Boolean
        Dim SolidStyle As Integer
        Dim FillType As Integer
        Dim FillStyle As Integer
        Dim i As Integer

        Dim Offset As Single
        Dim PS As Single
        Dim tempside As Integer
        Dim temphalfwidth As Single
        Dim tempwidthratio As Single

        Dim yoffset As Single
        ' yoffset is the visible height in drawing units, used to flip every y; h 600, w 800 and
        ' ThisCRScale 100 give 75.
        yoffset = h * (ThisCRScale / w)

        ' When SetupScreen is set, the scale, pen colour, style, caps and anti-aliasing are set
        ' from the object and its layer. Passing False keeps the settings already on g and p.
        If SetupScreen Then
            Call SetScale(g, w, ThisCornerX, ThisCornerY, ThisCRScale)
            Call SetPenColorStyle(AxisType, g, p, DrawingIndex, thisobject.layer, thisobject.Style)
            p.SetLineCap(CType(thisobject.LineStartCap, Drawing2D.LineCap), CType(thisobject.LineEndCap, Drawing2D.LineCap), Drawing2D.DashCap.Flat)
            If Not g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias Then g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        End If

        Dim L1Left As ObjectType
        Dim L1Right As ObjectType
        Dim BXX As Single

        Dim L2Left As ObjectType
        Dim L2Right As ObjectType

        ' The object's Style indexes the drawing's StyleArray; these four values decide every
        ' branch below.
        Offset = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).Offset
        FillType = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillType
        FillStyle = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillStyle
        SolidStyle = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).StyleSolidType

        tempwidthratio = p.Width / (Offset * 2)

        If AxisType = 1 Or AxisType = 2 Then
            'for 2d cad and not 3d rail
            Select Case thisobject.kc
                Case 1, 2, 3, 4
                    ' FillStyle values above 1 map to hatch patterns by subtracting 2, so
                    ' FillStyle 2 gives HatchStyle.Horizontal. The hatch draws the pen colour over
                    ' the background colour, with the pen's width and dash style kept.
                    If FillStyle > 1 Then
                        Dim hb As HatchBrush

                        hb = New HatchBrush(CType(FillStyle - 2, Drawing2D.HatchStyle), p.Color, Color.FromArgb(Talrarel.BackgroundColor))
                        Dim p2 As New Pen(CType(hb, Brush), p.Width)
                        p2.DashStyle = p.DashStyle
                        Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p2, w, yoffset, ThisCRScale)
                        p2.Dispose()
                        hb.Dispose()
                    Else
                        Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                    End If
                ' Objects with kc outside 1 to 4 are not drawn in side views.
                Case Else
                    Exit Sub
            End Select
        Else
            'for other types of objects
            Select Case thisobject.kc
                ' Points, text and dimensions are drawn without style effects. Pictures (kc 8) use
                ' the drawing's own CRScale rather than ThisCRScale.
                Case 4, 5, 7
                    Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                Case 8
                    Call DrawPicture(thisobject, g, p, yoffset, False, Drawings(DrawingIndex).DrawScreen.CRScale)
                Case Else
                    Select Case FillType
                        ' Fill type 5 draws the object, then a row of short strokes along it, each
                        ' to one side of the path.
                        Case 5
                            Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                            'left side offset line
                            Dim tempx1 As Single
                            Dim tempy1 As Single
                            Dim j As Integer
                            ' Offsets no larger than ThisCRScale/3000 are too small to show and
                            ' are skipped; with 300 units visible the limit is 0.1.
                            If System.Math.Abs(Offset) > ThisCRScale / 3000 Then
                                ' CalcObjectSegments fills OL with points along the object: row 0
                                ' holds x and row 1 holds y, one column per point.
                                Call CalcObjectSegments(thisobject, Offset, OL, PS, BXX)
                                Call CalcPerpOffset(OL(0, 2), OL(1, 2), thisobject.x2, thisobject.y2, Offset * 2, L1Left.x1, L1Left.y1, L1Right.x1, L1Right.y1)
                                ' j runs from 2 to UBound-1 because each step reads OL(j-1) and
                                ' OL(j+1), so both neighbours must exist.
                                For j = 2 To UBound(OL, 2) - 1
                                    ' Each stroke runs from point j+1 to one of the two points
                                    ' CalcPerpOffset gives for twice Offset on the step from j+1
                                    ' to j.
                                    Call CalcPerpOffset(OL(0, j + 1), OL(1, j + 1), OL(0, j), OL(1, j), Offset * 2, L1Left.x1, L1Left.y1, L1Right.x1, L1Right.y1)
                                    ' The direction of the previous step, from point j-1 to j,
                                    ' decides which side the stroke goes to.
                                    tempx1 = OL(0, j) - OL(0, j - 1)
                                    tempy1 = OL(1, j) - OL(1, j - 1)
                                    ' Steps with |dx| or |dy| under 0.0001 count as vertical or
                                    ' horizontal, which also avoids dividing by a near-zero dy
                                    ' below. For them FillStyle -1 picks the right point and any
                                    ' other value the left.
                                    If tempx1 > -0.0001 And tempx1 < 0.0001 Then
                                        If FillStyle = -1 Then
                                            g.DrawLine(p, OL(0, j + 1), yoffset - OL(1, j + 1), L1Right.x1, yoffset - L1Right.y1)
                                        Else
                                            g.DrawLine(p, OL(0, j + 1), yoffset - OL(1, j + 1), L1Left.x1, yoffset - L1Left.y1)
                                        End If
                                    ElseIf tempy1 > -0.0001 And tempy1 < 0.0001 Then
                                        If FillStyle = -1 Then
                                            g.DrawLine(p, OL(0, j + 1), yoffset - OL(1, j + 1), L1Right.x1, yoffset - L1Right.y1)
                                        Else
                                            g.DrawLine(p, OL(0, j + 1), yoffset - OL(1, j + 1), L1Left.x1, yoffset - L1Left.y1)
                                        End If
                                    Else
                                        ' dx/dy > 0 means both parts have the same sign, and there
                                        ' FillStyle 0 picks the right point. Steps with opposite
                                        ' signs use the -1 rule. For FillStyle 0, dx 1 and dy 2 go
                                        ' right, while dx 1 and dy -2 go left.
                                        If tempx1 / tempy1 > 0 Then
                                            If FillStyle = 0 Then
                                                g.DrawLine(p, OL(0, j + 1), yoffset - OL(1, j + 1), L1Right.x1, yoffset - L1Right.y1)
                                            Else
                                                g.DrawLine(p, OL(0, j + 1), yoffset - OL(1, j + 1), L1Left.x1, yoffset - L1Left.y1)
                                            End If
                                        Else
                                            If FillStyle = -1 Then
                                                g.DrawLine(p, OL(0, j + 1), yoffset - OL(1, j + 1), L1Right.x1, yoffset - L1Right.y1)
                                            Else
                                                g.DrawLine(p, OL(0, j + 1), yoffset - OL(1, j + 1), L1Left.x1, yoffset - L1Left.y1)
                                            End If
                                        End If
                                    End If
                                Next j
                            End If
                            ' Leaving here means DrawFillType is ignored for fill type 5.
                            Exit Sub
                        ' Fill type 6 draws the object, then six offset copies on one side at 6/7
                        ' down to 1/7 of Offset. Their grey level is 50 + 30*i, from 230 for the
                        ' outermost to 80 for the innermost.
                        Case 6
                            Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                            Dim Nu As Integer
                            If System.Math.Abs(Offset) > ThisCRScale / 3000 Then
                                For i = 6 To 1 Step -1
                                    Nu = 50 + 30 * i
                                    ' p.Color is changed on the caller's own pen object, so the
                                    ' pen is left at the last grey (80, 80, 80) after return.
                                    p.Color = Color.FromArgb(Nu, Nu, Nu)
                                    Dim tempOffset As Single
                                    tempOffset = CSng(Offset * (i / 7))
                                    Call OffsetObject(thisobject, tempOffset, L1Left, L1Right)
                                    ' Only lines, circles and spirals get the copies. FillStyle 0
                                    ' uses the left copy and any other value the right one.
                                    Select Case thisobject.kc
                                        Case 1
                                            If FillStyle <> 0 Then
                                                g.DrawLine(p, L1Right.x1, yoffset - L1Right.y1, L1Right.x2, yoffset - L1Right.y2)
                                            Else
                                                g.DrawLine(p, L1Left.x1, yoffset - L1Left.y1, L1Left.x2, yoffset - L1Left.y2)
                                            End If
                                        Case 2
                                            If FillStyle <> 0 Then
                                                Call DrawCircle(L1Right, g, p, yoffset, AxisType)
                                            Else
                                                Call DrawCircle(L1Left, g, p, yoffset, AxisType)
                                            End If
                                        Case 3
                                            If FillStyle <> 0 Then
                                                Call DrawSpiral(L1Right, g, p, yoffset, AxisType)
                                            Else
                                                Call DrawSpiral(L1Left, g, p, yoffset, AxisType)
                                            End If
                                    End Select
                                Next i
                            End If
                            ' As with type 5, DrawFillType has no effect for fill type 6.
                            Exit Sub
                    End Select

                    ' Reached only for fill types other than 5 and 6. DrawFillType 2 draws the
                    ' fill before the lines so the lines stay on top.
                    Select Case DrawFillType
                        Case 1
                            Call DrawObjectFill(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                        Case 2
                            Call DrawObjectFill(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                            Call DrawObjectLines(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                        Case Else
                            Call DrawObjectLines(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                    End Select
            End Select
        End If

        Exit Sub

    End Sub

    ''' <summary>
    ''' Draws the outline part of a styled object. Fill type 0 is a plain stroke. Types 1 and 2 give
    ''' either one wide band or two edge copies. Types 3 and 4 give cross strokes along the path,
    ''' plus a centre line (3) or a pair of parallel strips (4).
    ''' </summary>
    Public Sub DrawObjectLines(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal thisobject As ObjectType, ByVal g As Graphics, ByVal p As Pen, ByVal w As Single, ByVal yoffset As Single, ByVal ThisCRScale As Single)

        If onerrflag Then On Error Resume Next

        Dim OL(2, 2) As Single

        Dim InTrackDrawing As Boolean
        Dim SolidStyle As Integer
        Dim FillStyle As Integer
        Dim FillType As Integer
        Dim i As Integer

        Dim Offset As Single
        Dim PS As Single
        Dim tempside As Integer
        Dim temphalfwidth As Single
        Dim tempwidthratio As Single

        Dim L1Left As ObjectType
        Dim L1Right As ObjectType
        Dim BXX As Single

        Dim L2Left As ObjectType
        Dim L2Right As ObjectType
        Dim LegLeft As ObjectType
        Dim LegRight As ObjectType

        Dim PL1 As Single
        Dim PL2 As Single
        Dim PL3 As Single
        Dim PX As Single
        Dim PR1 As Single
        Dim PR2 As Single
        Dim PR3 As Single

        'modified to use offset rather than radius
        'Function DrawObjectLines
        Offset = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).Offset
        FillType = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillType
        FillStyle = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillStyle
        SolidStyle = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).StyleSolidType

        ' This is the pen width as a share of the full band width 2*Offset; a pen of 1 with Offset
        ' 5 gives 0.1. With Offset 0 the Single division gives infinity rather than an exception.
        tempwidthratio = p.Width / (Offset * 2)

        ' A separate pen, so the width and compound changes below never reach the caller's pen.
        Dim tempp As Pen
        tempp = New Pen(p.Color, p.Width)
        tempp.DashStyle = p.DashStyle
        tempp.StartCap = p.StartCap
        tempp.EndCap = p.EndCap

        Select Case FillType
            Case 0
                Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, tempp, w, yoffset, ThisCRScale)
            Case 1, 2
                'Draw inset line if fill line
                If System.Math.Abs(Offset) > ThisCRScale / 3000 Then
                    Dim p2 As Object
                    Dim C(3) As Single
                    ' StyleSolidType 2 keeps the pen's own width; other values widen it to the
                    ' full band, 2*Offset.
                    If SolidStyle <> 2 Then tempp.Width = Offset * 2
                    ' Pens at least half as wide as the band are drawn as one wide stroke, hatched
                    ' in FillColor when FillStyle > 1. A pen of 6 with Offset 5 gives 0.6 and a
                    ' stroke 10 wide.
                    If tempwidthratio >= 0.5 Then
                        If FillStyle > 1 Then
                            Dim hb As HatchBrush
                            Dim p3 As Pen

                            hb = New HatchBrush(CType(FillStyle - 2, Drawing2D.HatchStyle), Color.FromArgb(Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillColor), Color.FromArgb(Talrarel.BackgroundColor))
                            p3 = New Pen(CType(hb, Brush), tempp.Width)
                            p3.DashStyle = tempp.DashStyle
                            Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p3, w, yoffset, ThisCRScale)
                            p3.Dispose()
                            hb.Dispose()
                        Else
                            Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, tempp, w, yoffset, ThisCRScale)
                        End If
                    Else
                        ' Thinner pens draw the left and right copies OffsetObject returns for
                        ' Offset, using the original pen, plus the centre line for fill type 2.
                        ' DrawObjectFill fills between these edges in the same case.
                        Dim tempobject1 As ObjectType
                        Dim tempobject2 As ObjectType
                        Call OffsetObject(thisobject, Offset, tempobject1, tempobject2)
                        Call DrawObjectSingle(AxisType, DrawingIndex, tempobject1, g, p, w, yoffset, ThisCRScale)
                        Call DrawObjectSingle(AxisType, DrawingIndex, tempobject2, g, p, w, yoffset, ThisCRScale)
                        If FillType = 2 Then
                            Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p, w, yoffset, ThisCRScale)
                        End If
                    End If
                Else
                    ' At or below the size limit the object is drawn once at the pen's own width.
                    Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, tempp, w, yoffset, ThisCRScale)
                End If
            Case 3, 4
                Dim tempoffset As Single
                Dim offsetx As Single
                Dim tempObject As ObjectType
                Dim AllSameSide As Boolean
                ' Below ThisCRScale/1000 the offset is too small to show, and the cross strokes
                ' are skipped.
                If System.Math.Abs(Offset) < ThisCRScale / 1000 Then AllSameSide = True

                Dim tempp2 As Pen
                tempp2 = New Pen(tempp.Color)
                ' Fill type 4 places points at Offset/1.3 and makes strokes of Offset*1.4; Offset
                ' 5 gives 3.85 and 7. The stroke pen is three times the line width for
                ' StyleSolidType 2, and Offset/3 otherwise (1.67 here).
                If FillType = 4 Then
                    tempoffset = CSng(Offset / 1.3)
                    offsetx = CSng(Offset * 1.4)
                    If SolidStyle = 2 Then
                        tempp2.Width = tempp.Width * 3
                    Else
                        tempp2.Width = Offset / 3
                    End If
                Else
                    tempp2.Width = tempp.Width
                    tempoffset = Offset
                    offsetx = CSng(Offset / 3)
                End If
                'Draw inset line if fill line
                Dim PD As Single
                ' The first cross stroke is placed at the object's end (x2, y2), then one for each
                ' pair of consecutive OL points.
                If Not AllSameSide Then
                    Call CalcObjectSegments(thisobject, tempoffset, OL, PS, BXX)
                    Call CalcPerpOffset(OL(0, 2), OL(1, 2), thisobject.x2, thisobject.y2, offsetx, L1Left.x1, L1Left.y1, L1Right.x1, L1Right.y1)
                    g.DrawLine(tempp2, L1Left.x1, yoffset - L1Left.y1, L1Right.x1, yoffset - L1Right.y1)
                    For i = 2 To UBound(OL, 2)
                        Call CalcPerpOffset(OL(0, i - 1), OL(1, i - 1), OL(0, i), OL(1, i), offsetx, L1Left.x1, L1Left.y1, L1Right.x1, L1Right.y1)
                        g.DrawLine(tempp2, L1Left.x1, yoffset - L1Left.y1, L1Right.x1, yoffset - L1Right.y1)
                    Next i
                End If
                ' The compound array splits the pen into two edge strips of share PD with a gap
                ' between them. A pen of 2 with Offset 5 gives PD 0.2, so on a pen 11 wide each
                ' strip is 2.2 wide and the gap 6.6. Wide pens are held to PD 0.3.
                If FillType = 4 Then
                    If tempwidthratio >= 0.5 Then
                        PD = 0.3F
                    Else
                        PD = tempwidthratio
                    End If
                    Dim compArray(3) As Single
                    compArray(0) = 0
                    compArray(1) = PD
                    compArray(2) = 1 - PD
                    compArray(3) = 1
                    tempp2.CompoundArray = compArray
                    tempp2.Width = CSng(Offset * 2.2)
                    Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, tempp2, w, yoffset, ThisCRScale)
                End If
                ' Fill type 3 draws the centre line over the cross strokes.
                If FillType = 3 Then
                    Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, tempp, w, yoffset, ThisCRScale)
                End If
                tempp2.Dispose()
            ' Fill types 5, 6 and 7 draw nothing here; DrawObject handles 5 and 6 itself before
            ' this routine is reached.
            Case 5, 6
            Case 7
        End Select
        tempp.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the fill part of a styled object, into the band whose edges DrawObjectLines draws.
    ''' Fill types 0 and 7 and FillStyle 0 draw nothing. Solid FillStyle 1 uses FillColor; higher
    ''' values use hatching.
    ''' </summary>
    Public Sub DrawObjectFill(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal thisobject As ObjectType, ByVal g As Graphics, ByVal p As Pen, ByVal w As Single, ByVal yoffset As Single, ByVal ThisCRScale As Single)

        If onerrflag Then On Error Resume Next

        Dim OL(2, 2) As Single

        Dim InTrackDrawing As Boolean
        Dim SolidStyle As Integer
        Dim FillType As Integer
        Dim FillStyle As Integer

        Dim Offset As Single
        Dim PS As Single
        Dim tempside As Integer
        Dim temphalfwidth As Single
        Dim tempwidthratio As Single

        Dim L1Left As ObjectType
        Dim L1Right As ObjectType
        Dim BXX As Single

        Dim L2Left As ObjectType
        Dim L2Right As ObjectType

        Dim PL1 As Single
        Dim PL2 As Single
        Dim PL3 As Single
        Dim PX As Single
        Dim PR1 As Single
        Dim PR2 As Single
        Dim PR3 As Single

        'modified to use offset rather than radius
        'FUNCTION DrawObjectFill
        Offset = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).Offset
        FillType = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillType
        FillStyle = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillStyle
        SolidStyle = Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).StyleSolidType

        tempwidthratio = p.Width / (Offset * 2)

        Dim tempp As Pen
        Dim C1 As Color
        ' A clone, so the caller's pen is left as it was; only its colour and dash style are read
        ' below.
        tempp = p.Clone

        Select Case FillType
            Case 0, 7
            Case 1, 2
                'Draw inset line if fill line
                If System.Math.Abs(Offset) > ThisCRScale / 3000 Then
                    Dim C(3) As Single
                    If SolidStyle <> 2 Then tempp.Width = Offset * 2
                    ' Only thin pens are filled, the same case in which DrawObjectLines draws two
                    ' separate edges; wider pens already paint the whole band there.
                    If tempwidthratio < 0.5 Then
                        C(0) = 0
                        C(1) = tempwidthratio
                        C(2) = 1 - tempwidthratio
                        C(3) = 1
                        Select Case FillStyle
                            Case 0
                            Case 1
                                Dim p3 As New Pen(Color.FromArgb(Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillColor))
                                p3.Width = Offset * 2
                                p3.DashStyle = tempp.DashStyle
                                ' If the outline pen is in the background colour, the fill uses
                                ' that colour too, so the band is painted out instead of showing
                                ' FillColor.
                                If tempp.Color = Color.FromArgb(Talrarel.BackgroundColor) Then
                                    p3.Color = tempp.Color
                                End If
                                Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p3, w, yoffset, ThisCRScale)
                                p3.Dispose()
                            ' Hatch styles are FillStyle minus 2, drawn on the background colour
                            ' with a pen 2*Offset wide.
                            Case Else
                                If tempp.Color = Color.FromArgb(Talrarel.BackgroundColor) Then
                                    C1 = tempp.Color
                                Else
                                    C1 = Color.FromArgb(Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillColor)
                                End If
                                Dim hb As New HatchBrush(CType(FillStyle - 2, Drawing2D.HatchStyle), C1, Color.FromArgb(Talrarel.BackgroundColor))
                                Dim p3 As New Pen(hb, Offset * 2)
                                p3.DashStyle = tempp.DashStyle
                                Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p3, w, yoffset, ThisCRScale)
                                p3.Dispose()
                                hb.Dispose()
                        End Select
                    End If
                End If
            Case 3, 4
                'Draw inset line if fill line
                If System.Math.Abs(Offset) < ThisCRScale / 1000 Then
                    Dim AllSameSide As Boolean
                    AllSameSide = True
                End If
                ' Fill types 3 and 4 fill a band 6*Offset wide (30 for Offset 5) under the cross
                ' strokes. The same background-colour rule and hatch mapping as above apply.
                If FillStyle > 0 Then
                    Dim p3 As Pen
                    Dim hb As HatchBrush
                    Dim p4 As Pen
                    Select Case FillStyle
                        Case 1
                            p3 = New Pen(Color.FromArgb(Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillColor))
                            p3.DashStyle = tempp.DashStyle
                            p3.Width = Offset * 6
                            If tempp.Color = Color.FromArgb(Talrarel.BackgroundColor) Then
                                p3.Color = tempp.Color
                            End If
                            Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p3, w, yoffset, ThisCRScale)
                            p3.Dispose()
                        Case Else
                            If tempp.Color = Color.FromArgb(Talrarel.BackgroundColor) Then
                                C1 = tempp.Color
                            Else
                                C1 = Color.FromArgb(Drawings(DrawingIndex).StyleArray(CInt(thisobject.Style)).FillColor)
                            End If
                            hb = New HatchBrush(CType(FillStyle - 2, Drawing2D.HatchStyle), C1, Color.FromArgb(Talrarel.BackgroundColor))
                            p4 = New Pen(hb, Offset * 6)
                            p4.DashStyle = tempp.DashStyle
                            Call DrawObjectSingle(AxisType, DrawingIndex, thisobject, g, p4, w, yoffset, ThisCRScale)
                            p4.Dispose()
                            hb.Dispose()
                    End Select
                End If
        End Select
        tempp.Dispose()

    End Sub

    ''' <summary>
    ''' Maps kc to a primitive: 1 line, 2 circle, 3 spiral, 4 point, 5 text, 7 dimension; other
    ''' codes draw nothing. w is an Integer here, so the Single width that callers pass is rounded.
    ''' </summary>
    Public Sub DrawObjectSingle(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal TheObject As ObjectType, ByVal gr As Graphics, ByVal p As Pen, ByVal w As Integer, ByVal yoffset As Single, ByVal ThisCRScale As Single)

        If onerrflag Then On Error Resume Next

        Dim S1 As Single
        Dim S2 As Single
        Dim S3 As Single
        Dim L1(,) As Single
        Dim L2 As Single
        Dim i As Integer
        Dim Npnt As Long 'used for circle blocks
        Dim tempSegmentLeft As Single
        Dim tempSegmentRight As Single
        Dim PX As Single
        Dim PYleft As Single
        Dim PYright As Single

        'changed calls to respect drawing scale by using TheCRScale and the aspect ratio to calculate the different height from the width

        Select Case TheObject.kc

            Case 1
                'Draw Lines
                Select Case AxisType

                    ' AxisType 1 plots x against z, and AxisType 2 below plots y against z.
                    Case 1
                        'for layout sheet
                        gr.DrawLine(p, TheObject.x1, yoffset - TheObject.z1, TheObject.x2, yoffset - TheObject.z2)

                    Case 2
                        'for layout sheet
                        gr.DrawLine(p, TheObject.y1, yoffset - TheObject.z1, TheObject.y2, yoffset - TheObject.z2)

                    Case Else
                        'for track plan - various orientations of x, y, and z

                        S1 = TheObject.x1 - TheObject.x2
                        S2 = TheObject.y1 - TheObject.y2
                        S3 = System.Math.Abs(S1) + System.Math.Abs(S2)
                        ' For AxisType 9, a line longer than the clip width is drawn as a polyline
                        ' through the points CalcObjectSegments returns. L2 is a twentieth of S3;
                        ' a line from (0,0) to (300,400) has S3 700 and L2 35. The first point is
                        ' only remembered, and each later one is joined to the one before.
                        If AxisType = 9 And S3 > gr.ClipBounds.Width Then
                            ReDim L1(2, 2)
                            L2 = S3 / 20
                            Npnt = 0
                            Call CalcObjectSegments(TheObject, L2, L1, 0, 0)
                            For i = 1 To UBound(L1, 2)
                                tempSegmentLeft = L1(0, i)
                                tempSegmentRight = L1(1, i)
                                If i > 1 Then
                                    gr.DrawLine(p, PX, yoffset - PYleft, tempSegmentLeft, yoffset - tempSegmentRight)
                                End If
                                PX = tempSegmentLeft
                                PYleft = tempSegmentRight
                            Next i
                        Else
                            gr.DrawLine(p, TheObject.x1, yoffset - TheObject.y1, TheObject.x2, yoffset - TheObject.y2)
                            ' When the visible clip is under half a unit wide, a solid line is
                            ' drawn a second time from end to start. Different caps are swapped on
                            ' a cloned pen, so each end keeps its own cap on the reverse pass.
                            If gr.VisibleClipBounds.Width < 0.5 Then
                                If p.DashStyle = Drawing2D.DashStyle.Solid Then
                                    If TheObject.LineEndCap = TheObject.LineStartCap Then
                                        gr.DrawLine(p, TheObject.x2, yoffset - TheObject.y2, TheObject.x1, yoffset - TheObject.y1)
                                    Else
                                        Dim p2 As Pen
                                        p2 = p.Clone
                                        p2.EndCap = p.StartCap
                                        p2.StartCap = p.EndCap
                                        gr.DrawLine(p2, TheObject.x2, yoffset - TheObject.y2, TheObject.x1, yoffset - TheObject.y1)
                                        p2.Dispose()
                                    End If
                                End If
                            End If
                        End If
                End Select

            Case 2
                Call DrawCircle(TheObject, gr, p, yoffset, AxisType)

            Case 3
                Call DrawSpiral(TheObject, gr, p, yoffset, AxisType)

            Case 4
                Call DrawPoint(TheObject, gr, p, w, yoffset, ThisCRScale, AxisType)

            Case 5
                Call DrawText(TheObject, gr, p, yoffset, False)

            Case 7
                Call DrawDimension(DrawingIndex, TheObject, gr, p, yoffset)

        End Select

        Exit Sub

    End Sub

End Module
