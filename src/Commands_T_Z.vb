' Implements the click-driven drawing commands for zoom and pan, text placement, trimming, and a
' family of turnout tools: insert, slide, connect, ladder and crossover. Each command is a Select
' Case on a shared step counter (ZoomCommandStep or ToolSetup.CommandStep) and is re-entered once
' per user click. Step 0 sets the prompt, cursor and find mode. Later steps read globals that
' FindObject and the mouse handlers have filled (FoundObjectRow, foundpointx/y, FigNumber,
' CursorX/Y) and then edit Drawings(CurrentDrawingIndex).ObjectArray. Values that must survive
' between clicks are kept in Static locals. Most editing steps call SaveUndoAction before changing
' objects, trim when AutoTrim is set, redraw the affected windows, and set ResetFlag so the caller
' ends the command.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Module Commands_T_Z
    ''' <summary>
    ''' Shared dialog instance. TurnoutLadder shows it modally when Shift is held, then reads
    ''' endflag, UseTurnoutFile and SelectedTurnout after it closes.
    ''' </summary>
    Public TurnoutSelect As New TurnoutSelect
    ''' <summary>
    ''' Three-call state machine. Call 0 saves the prompt and asks for a drag, call 1 only advances,
    ''' and call 2 applies the drag. Calls 0 and 1 leave with Exit Sub, so they skip the reset at
    ''' the bottom and the tool stays active between clicks.
    ''' </summary>
    Sub CommandZoomPan(ByVal ResetFlag As Boolean)
        ' Static so that the prompt saved at step 0 is still available when step 2 restores it two
        ' calls later.
        Static ZoomLastInstruction As String
        ' With onerrflag set, any runtime error in the rest of this routine is ignored and
        ' execution continues with the next statement.
        If onerrflag = True Then On Error Resume Next
        Select Case ZoomCommandStep
            Case 0
                ZoomLastInstruction = LastInstruction
                ZoomCommandStep = 1
                ToolSetup.Instruction = "1. Drag the screen to the " & _
                                        "new location (click Drag Screen button to end)."
                MasterRow = 8
                MasterColumn = 4
                SetMousePointer(87)
                Exit Sub
            Case 1
                ZoomCommandStep = 2
                SetMousePointer(87)
                Exit Sub
            Case 2
                ' The view the mouse was pressed on picks the action. Side views are only redrawn;
                ' the corner shift below applies only to the main view.
                Select Case MouseDownViewType
                    Case ViewType.SideLeft
                        DrawSideLeftView(CurrentDrawingIndex)
                    Case ViewType.SideRight
                        DrawSideRightView(CurrentDrawingIndex)
                    Case Else
                        ' Mode 1 stores the current corner and scale for this drawing before they
                        ' change, so a later non-1 call can bring the previous view back.
                        SaveOrGetLastZoom(1, CurrentDrawingIndex, _
                                          Drawings(CurrentDrawingIndex).DrawScreen.CornerX, _
                                          Drawings(CurrentDrawingIndex).DrawScreen.CornerY, _
                                          Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                        Dim RatioX, RatioY, CurrentRatio As Single
                        CurrentRatio = _
                          (FormMain.PictureBox1.ClientSize.Width() / _
                           Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                        ' The corner moves by the difference between the two recorded zoom points.
                        ' For example, zoomx1 = 12 and zoomx2 = 10 add 2 to CornerX, and equal
                        ' points leave the view where it is.
                        RatioX = (zoomx1 - zoomx2)
                        RatioY = (zoomy1 - zoomy2)
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerX = _
                           Drawings(CurrentDrawingIndex).DrawScreen.CornerX + RatioX
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerY = _
                           Drawings(CurrentDrawingIndex).DrawScreen.CornerY + RatioY
                        DrawDrawing(CurrentDrawingIndex)
                End Select
                ' Puts back the prompt that was active before the zoom tool started, since the
                ' tool borrowed the instruction line.
                ToolSetup.Instruction = ZoomLastInstruction
                TotalRefresh()
        End Select
        ' This cleanup is reached after step 2, or when ZoomCommandStep holds any value other than
        ' 0, 1 or 2. It clears the step and zoom type and releases the toolbar button so the next
        ' zoom starts at step 0.
        ZoomCommandStep = 0
        ZoomType = ZoomName.notoolchosen
        FormMain.ZoomPanToolStripButton.Checked = False
        SetupCursor()
    End Sub
    ''' <summary>
    ''' Clears the mouse-wheel zoom marker and redraws the current drawing. DrawScreen's corner and
    ''' scale are left as they are before the redraw.
    ''' </summary>
    Public Sub PanScreen(ByVal tzoomx1 As Single, ByVal tzoomy1 As Single, _
                         ByVal tCursorX As Single, ByVal tCursorY As Single)
        Dim RatioX, RatioY, CurrentRatio As Single
        If onerrflag = True Then On Error Resume Next
        ' reinitialize the variable that determines if the mousewheel zoom is used
        mwScaleRatio = 0
        ' Pixels per drawing unit: the picture box width divided by the visible width CRScale. For
        ' example, 800 pixels over a CRScale of 200 gives 4.
        CurrentRatio = _
          (FormMain.PictureBox1.ClientSize.Width() / _
           Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
        ' The cursor offset is scaled into pixels. With the ratio above, a cursor 2.5 units right
        ' of tzoomx1 gives 10. Y is subtracted in the opposite order from X, so a cursor above
        ' tzoomy1 yields a negative value.
        RatioX = (tCursorX - tzoomx1) * CurrentRatio
        RatioY = (tzoomy1 - tCursorY) * CurrentRatio
        DrawDrawing(CurrentDrawingIndex)
    End Sub
    ''' <summary>
    ''' Three-call fence zoom. The first call prompts for one corner and the second for the opposite
    ''' corner. The third fits the fenced rectangle to the view where the mouse was pressed: the
    ''' left side view uses the X and Z zoom values, the right side view uses Y and Z, and the main
    ''' view uses X and Y.
    ''' </summary>
    Sub CommandZoomInFence(ByVal ResetFlag As Boolean)
        Static ZoomLastInstruction As String
        If onerrflag = True Then On Error Resume Next
        ' reinitialize the variable that determines if the mousewheel zoom is used
        mwScaleRatio = 0
        Select Case ZoomCommandStep
            Case 0
                ZoomLastInstruction = LastInstruction
                ZoomCommandStep = 1
                ToolSetup.Instruction = "1. Select the first Corner."
                MasterRow = 9
                MasterColumn = 4
                SetMousePointer(86)
                Exit Sub
            Case 1
                ZoomCommandStep = 2
                ToolSetup.Instruction = "2. Select the second, " & _
                                        "Opposite Corner."
                Exit Sub
            Case 2
                ' Remembers the main view's corner and scale before the fence replaces them, even
                ' when the fence is drawn in a side view.
                SaveOrGetLastZoom(1, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                ZoomCommandStep = 0
                ZoomType = ZoomName.notoolchosen
                Select Case MouseDownViewType
                    Case ViewType.SideLeft
                        ' The results are written ByRef straight into the left side view's corner
                        ' X, corner Z and scale fields, so the redraw on the next line uses them.
                        CalcZoomFenceWindow(MouseDownViewType, zoomx1, zoomx2, zoomz1, zoomz2, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale)
                        DrawSideLeftView(CurrentDrawingIndex)
                    Case ViewType.SideRight
                        CalcZoomFenceWindow(MouseDownViewType, zoomy1, zoomy2, zoomz1, zoomz2, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale)
                        DrawSideRightView(CurrentDrawingIndex)
                    Case Else
                        CalcZoomFenceWindow(MouseDownViewType, zoomx1, zoomx2, zoomy1, zoomy2, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                        DrawDrawing(CurrentDrawingIndex)
                End Select
                ToolSetup.Instruction = ZoomLastInstruction
        End Select
        ' Shared cleanup runs after step 2 or for any unexpected step value; steps 0 and 1 exit
        ' early. All three fence buttons are released, whichever view was used.
        TotalRefresh()
        ZoomCommandStep = 0
        ZoomType = ZoomName.notoolchosen
        FormMain.ZoomInFenceToolStripButton.Checked = False
        FormMain.SideLeftZoomFence.Pushed = False
        FormMain.SideRightZoomFence.Pushed = False
        SetupCursor()
    End Sub
    ''' <summary>
    ''' Turns a fence rectangle into a view corner and scale that fit the target picture box's
    ''' aspect ratio, returned through the ByRef arguments. The fence coordinates are ByVal, so the
    ''' swaps below change only local copies.
    ''' </summary>
    Private Sub CalcZoomFenceWindow(ByVal AxisType As Integer, _
         ByVal zx1 As Single, ByVal zx2 As Single, _
         ByVal zy1 As Single, ByVal zy2 As Single, _
         ByRef thisCornerX As Single, ByRef thisCornerY As Single, _
         ByRef thisCRScale As Single)
        Dim tCommandAnswer As Integer
        Dim tempscale As Single
        If onerrflag = True Then On Error Resume Next
        Dim LenGetWindowX, LenGetWindowY As Double
        Dim WindowAspectRatio, ScreenAspectRatio As Double
        ' The fence width and height are kept within 0.001 to 9999999. A click without a drag
        ' therefore still gives a finite, non-zero window and a usable aspect ratio.
        LenGetWindowX = CheckZero(System.Math.Abs(zx2 - zx1))
        LenGetWindowY = CheckZero(System.Math.Abs(zy2 - zy1))
        If LenGetWindowX < 0.001 Then LenGetWindowX = 0.001
        If LenGetWindowY < 0.001 Then LenGetWindowY = 0.001
        If LenGetWindowX > 9999999 Then LenGetWindowX = 9999999
        If LenGetWindowY > 9999999 Then LenGetWindowY = 9999999
        ' Normalizes the fence so zx1 is the smaller X and zy1 the larger Y. The corners below use
        ' only the midpoints and the clamped lengths.
        If zx2 < zx1 Then TOMSWAP(zx1, zx2)
        If zy2 > zy1 Then TOMSWAP(zy1, zy2)
        ' The screen aspect ratio is width over height of the picture box that shows the chosen
        ' view, so a side view is fitted to its own panel.
        Select Case AxisType
            Case ViewType.SideLeft
                ScreenAspectRatio = _
                    FormMain.PictureBoxSideLeft.ClientSize.Width / _
                    FormMain.PictureBoxSideLeft.ClientSize.Height
            Case ViewType.SideRight
                ScreenAspectRatio = _
                    FormMain.PictureBoxSideRight.ClientSize.Width / _
                    FormMain.PictureBoxSideRight.ClientSize.Height
            Case Else
                ScreenAspectRatio = _
                    FormMain.PictureBox1.ClientSize.Width / _
                    FormMain.PictureBox1.ClientSize.Height
        End Select
        ' CRScale is the visible width in drawing units. For a 100 by 20 fence on an 800x600 box
        ' (aspect 1.333), the window ratio 5 exceeds 1.333, so the scale is 100 and the width
        ' fills the view. For a 30 by 60 fence the ratio is 0.5, so the scale is 60 × 1.333 = 80
        ' and the height fills the view.
        WindowAspectRatio = LenGetWindowX / CheckZero(LenGetWindowY)
        If WindowAspectRatio > ScreenAspectRatio Then
            thisCRScale = LenGetWindowX
        Else
            thisCRScale = LenGetWindowY * ScreenAspectRatio
        End If
        ' The scale is clamped to 0.05 through 9999999, and the user is told when either limit is
        ' hit. The message box result is not used.
        If thisCRScale < 0.05 Then
            tCommandAnswer = _
                VB.MsgBox("View Size is at minimum.", _
                          MsgBoxStyle.OkOnly, "Talrarel: Zoom Message")
            thisCRScale = 0.05
        End If
        If thisCRScale > 9999999 Then
            tCommandAnswer = _
                VB.MsgBox("View Size will be at maximum", _
                          MsgBoxStyle.OkOnly, "Talrarel: Zoom Message")
            thisCRScale = 9999999
        End If
        ' Adds a margin of 4 × scale / (aspect × 30). For example, a scale of 100 at aspect 1.333
        ' gives tempscale 2.5, so the new scale is 110.
        tempscale = thisCRScale / (ScreenAspectRatio * 30)
        thisCRScale = thisCRScale + 4 * tempscale
        ' Centers the fence midpoint in the view; the visible height is scale / aspect. With
        ' center (50,10), scale 110 and aspect 1.333, CornerX = 50 − 55 = −5 and CornerY = 10 −
        ' 41.25 = −31.25.
        thisCornerX = (zx1 + zx2) / 2 - thisCRScale / 2
        thisCornerY = (zy1 + zy2) / 2 - thisCRScale / (2 * ScreenAspectRatio)
        ' When the main view's current CRScale exceeds 100, the corners are rounded down with Int,
        ' which floors, so −31.25 becomes −32. The main view's scale is tested even when a side
        ' view is being fitted.
        If Drawings(CurrentDrawingIndex).DrawScreen.CRScale > 100 Then
            thisCornerX = Int(thisCornerX)
            thisCornerY = Int(thisCornerY)
        End If
        ' FitToToolBar adjusts the result only when AxisType is 0.
        If AxisType = 0 Then FitToToolBar(thisCornerX, thisCornerY, thisCRScale)
    End Sub
    ''' <summary>
    ''' Keeps one remembered view per drawing. SaveOrGetType 1 stores lx, ly and ls. Any other value
    ''' copies the stored values back into the ByRef arguments, giving zeros if nothing was saved
    ''' yet. The Static arrays run from 0 to 10, so DrawingIndex must stay in that range, and each
    ''' save overwrites the previous one for that drawing.
    ''' </summary>
    Public Sub SaveOrGetLastZoom(ByVal SaveOrGetType As Integer, ByVal DrawingIndex As Integer, _
            ByRef lx As Single, ByRef ly As Single, ByRef ls As Single)
        Static LastDrawingX(10) As Single
        Static LastDrawingY(10) As Single
        Static LastDrawingScale(10) As Single
        Select Case SaveOrGetType
            Case 1
                LastDrawingX(DrawingIndex) = lx
                LastDrawingY(DrawingIndex) = ly
                LastDrawingScale(DrawingIndex) = ls
            Case Else
                lx = LastDrawingX(DrawingIndex)
                ly = LastDrawingY(DrawingIndex)
                ls = LastDrawingScale(DrawingIndex)
        End Select
    End Sub
    ''' <summary>
    ''' Two-call text placement. Step 0 sets the prompt. Step 1 builds a text object at the clicked
    ''' point, stores it in ObjectArray row 0 rather than a new row, and opens the edit-text toolbar
    ''' on that row. The step is reset to 0, so the next click starts again.
    ''' </summary>
    Sub CommandText(ByRef ResetFlag As Boolean, ByRef DrawNewPosition1 As Integer, _
                    ByRef SetHighlightObject2 As Integer)
        Dim tObject As ObjectType
        Select Case ToolSetup.CommandStep
            Case 0
                ' Closes a text toolbar left open from an earlier edit before a new text placement
                ' begins.
                If FormMain.EditTextTb.Visible = True Then HideEditTextToolbar()
                ToolSetup.ToolName = "Symbol: Text"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Upper Left " & _
                                        "corner of the Text"
            Case 1
                ToolSetup.TracerType = 0
                ' Resetting the step here means the command does not wait for a further click
                ' after the text is placed.
                ToolSetup.CommandStep = 0
                tObject.kc = ObjectName.text
                tObject.text = ""
                tObject.x1 = CursorX
                tObject.y1 = CursorY
                tObject.z1 = 0
                tObject.z2 = 0
                ' The box corner fields start at the insertion point, so the text's box initially
                ' collapses onto the clicked position.
                tObject.bx1 = CursorX
                tObject.by2 = CursorY
                tObject.FontName = Drawings(CurrentDrawingIndex).DrawScreen.FontName
                tObject.FontBold = False
                tObject.FontItalic = False
                ' When ortho mode is on, new text is rotated to the ortho angle; otherwise it is
                ' horizontal.
                If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn = 1 Then
                    tObject.Rotation = Drawings(CurrentDrawingIndex).DrawScreen.OrthoAngle
                Else
                    tObject.Rotation = 0
                End If
                tObject.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.TextHeight
                Drawings(CurrentDrawingIndex).ObjectArray(0) = tObject
                TotalRefresh()
                DragObjectType = ObjectName.text
                ' The toolbar edits row 0, the same row the text object was just written into.
                DragObjectRow = 0
                TextToolbarObjectChanged = 2
                ShowEditTextToolbarGroup(DragObjectRow, 2)
        End Select
    End Sub
    ''' <summary>
    ''' Four-call turnout insertion. Step 1 picks a turnout leg and remembers the figure, the leg
    ''' and the picked point. Step 2 picks a point on a line and records that line's span. Step 3
    ''' takes the direction click, aligns the turnout onto the line, optionally trims, and redraws.
    ''' </summary>
    Sub TurnoutInsert(ByRef ResetFlag As Boolean, ByVal InsertType As Integer, ByRef SetHighlightObjectRow As Integer)
        Dim FoundLineObjectRow As Integer
        ' Static so the AutoTrim setting read at step 2 is still known at step 3.
        Static tAutoTrim As Boolean
        Dim tObject As ObjectType
        Select Case ToolSetup.CommandStep
            Case 0
                If FoundLineObjectRow > 0 Then DeleteObject(CurrentDrawingIndex, FoundLineObjectRow, False, True, 0)
                ToolSetup.ToolName = "Figure: Insert Turnout"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select a Turnout leg."
                ' Find mode 20 is used for the leg pick here and in the other turnout tools, where
                ' a failed find shows the Turnout Property message.
                findflag = 20
                ToolSetup.AutoFindStep = findflag
                tAutoTrim = False
            Case 1
                ' A nonzero enterflag skips the search and uses the found values already in the
                ' globals.
                If enterflag = 0 Then
                    FindObject(20, 1, exitflag)
                    If exitflag = True Then
                        Beep()
                        VB.MsgBox("You must select a Figure with the Turnout Property Set to ON as described in Chapter 5 of the Manual", MsgBoxStyle.Critical, "Insert Turnout")
                        Exit Sub
                    End If
                End If
                StartMouseDownX = CursorX
                StartMouseDownY = CursorY
                StartMouseDownZ = CursorZ
                ' TOx1/TOy1, TurnoutRow and TurnoutObject carry the leg's picked point, figure row
                ' and leg row to AlignTurnout in step 3.
                TOx1 = foundpointx
                TOy1 = foundpointy
                TurnoutRow = FigNumber
                TurnoutObject = FoundObjectRow
                DragObjectRow = FigNumber
                endpointflag = 0
                FirstTracer = 0
                findflag = 1
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "2. Select the Insertion " & _
                                        "point on a Line (Shift+ to Get End)."
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 1
                ToolSetup.TracerType = TracerName.Turnout2
                ToolSetup.DefaultCursor = 2
            Case 2
                ' A nonzero endpointflag skips the search and takes the line's second endpoint
                ' instead of a projected point.
                If enterflag = 0 And endpointflag = 0 Then
                    FindObject(1, 1, exitflag)
                    ' A failed line pick stays in step 2. MouseUpDown is set to 1 and
                    ' FoundObjectRow is restored to the turnout leg so that the leg remains the
                    ' current selection.
                    If exitflag = True Then
                        MouseUpDown = 1
                        FoundObjectRow = TurnoutObject
                        Exit Sub
                    End If
                End If
                Dim tPoint As Integer
                tPoint = endpointflag
                LineRow = FoundObjectRow
                tAutoTrim = AutoTrim
                tObject = Drawings(CurrentDrawingIndex).ObjectArray(LineRow)
                TOLineX1 = tObject.x1
                TOLineY1 = tObject.y1
                If tPoint = 0 Then
                    ' CursorX/Y are passed as both input and output, so the cursor is replaced by
                    ' the point GetLinePoint returns for this line.
                    GetLinePoint(CursorX, CursorY, tObject, CursorX, CursorY, 0)
                    TOLineX2 = CursorX
                    TOLineY2 = CursorY
                Else
                    TOLineX2 = tObject.x2
                    TOLineY2 = tObject.y2
                End If
                ' Orders the span so TOLineX1 ≤ TOLineX2, swapping the Y values too so each X
                ' stays paired with its own Y.
                If TOLineX1 > TOLineX2 Then
                    TOMSWAP(TOLineX1, TOLineX2)
                    TOMSWAP(TOLineY1, TOLineY2)
                End If
                FoundObjectRow = FoundLineObjectRow
                FoundObjectType = ObjectName.line
                foundpointx = CursorX
                foundpointy = CursorY
                FirstTracer = 0
                ToolSetup.TracerType = TracerName.Arrow
                ToolSetup.Instruction = "3. Select the Direction of the Turnout" & _
                        Talrarel.AutoTrimState
                ToolSetup.CommandStep = 3
                ToolSetup.AutoFindStep = 99
                HighlightObject = 0
                ' Moves the pointer to the mirror of the mouse-down point about the found point.
                ' For example, a found X of 10 and a mouse-down X of 8 put the cursor at 12.
                CursorX = foundpointx + (foundpointx - FindMouseDownX)
                CursorY = foundpointy + (foundpointy - FindMouseDownY)
                SetMousePointerPosition(CursorX, CursorY)
            Case 3
                SaveUndoAction("Insert Turnout")
                Dim tbox As BoxType
                ' The figure's box is captured before alignment so the redraw below also covers
                ' the area the turnout leaves.
                GetObjectBox(0, CurrentDrawingIndex, tbox, TurnoutRow)
                Dim tPen As New Pen(Color.Black)
                ' Draws the turnout figure with a black pen into the back buffer at the current
                ' view before it is aligned. The pen is disposed right after.
                DrawFigure(0, CurrentDrawingIndex, 0, TurnoutRow, m_BufferGraphics, tPen, _
                    FormMain.PictureBox1.ClientSize.Width(), FormMain.PictureBox1.ClientSize.Height(), _
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                tPen.Dispose()
                ' AlignTurnout draws on a temporary on-screen Graphics, which Using disposes even
                ' if the call fails.
                Using Graphic1 As Graphics = FormMain.PictureBox1.CreateGraphics()
                    AlignTurnout(Graphic1, True, CursorX, CursorY, foundpointx, foundpointy, _
                        TurnoutObject, TOx1, TOy1, TurnoutRow, _
                        TOLineX1, TOLineY1, TOLineX2, TOLineY2)
                End Using
                ' Trims if AutoTrim was on at step 2 or is on now.
                If tAutoTrim Or AutoTrim = True Then
                    Trim("Insert Turnout", TurnoutRow, TurnoutObject)
                End If
                ' Redraws the old area first, then the turnout at its new place.
                DrawWindowMultiple(tbox, True, True)
                DrawObjectWindowMultiple(CurrentDrawingIndex, TurnoutRow)
                ResetFlag = True
                SetHighlightObjectRow = TurnoutRow
        End Select
    End Sub
    ''' <summary>
    ''' Trims the objects overlapping a turnout figure. It gets the overlapping rows, draws each
    ''' with labels into the back buffer, trims them all against the turnout in one call, then
    ''' redraws each trimmed row. ObjectArray row 0 is marked undefined afterwards.
    ''' </summary>
    Public Sub Trim(ByVal ThisCommand As String, ByVal turnoutrow As Integer, ByVal TurnoutObject As Integer)
        Dim i As Integer
        Dim ftoverlap() As Integer
        ' Starting from a single-element array means the list is filled from index 1. Index 0 is
        ' never treated as an object row, and rows ≤ 0 are skipped in both loops.
        ReDim ftoverlap(0)
        FindTOoverlap(turnoutrow, ftoverlap)
        For i = 1 To UBound(ftoverlap)
            If ftoverlap(i) > 0 Then
                DrawObjectWithLabels(0, m_BufferGraphics, _
                   FormMain.PictureBox1.ClientSize.Width(), _
                   FormMain.PictureBox1.ClientSize.Height(), _
                     CurrentDrawingIndex, 0, _
                     ftoverlap(i), _
                     False, 1)
            End If
        Next
        TrimTurnout(turnoutrow, TurnoutObject, ftoverlap)
        ' Marks row 0, the row that also holds text placement, as undefined after the trim.
        Drawings(CurrentDrawingIndex).ObjectArray(0).kc = ObjectName.notdefined
        For i = 1 To UBound(ftoverlap)
            If ftoverlap(i) > 0 Then
                DrawObjectWindowMultiple(CurrentDrawingIndex, ftoverlap(i))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Two-call turnout slide. Step 1 picks a leg and records that leg's line for the tracer. Step
    ''' 2 constrains the cursor to that line and moves every object of the figure by the offset from
    ''' the step 1 pick point. It then updates the figure box, optionally trims, and redraws.
    ''' </summary>
    Sub TurnoutSlide(ByRef ResetFlag As Boolean, ByRef SetHighlightObjectRow As Integer)
        Dim tObject As ObjectType
        Dim adx, ady, adz, af, afx As Single
        Dim associatearray(), ttnumassociates, TurnoutRow1 As Integer
        Dim tdx, tdy, tdz As Single
        ' Static because the figure and leg picked in step 1 are needed again in step 2.
        Static TurnoutRow, TurnoutObject As Integer
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Figure: Slide Turnout"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                findflag = 20
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "1. Select a Turnout Leg."
                NoFindRow = 0
                findflag = 20
            Case 1
                If enterflag = 0 Then
                    FindObject(20, 1, exitflag)
                    If exitflag = True Then
                        Beep()
                        VB.MsgBox("You must select a Figure with the Turnout Property Set to ON as described in Chapter 5 of the Manual", MsgBoxStyle.Critical, "Slide Turnout")
                        Exit Sub
                    End If
                End If
                TurnoutRow = FigNumber
                TurnoutObject = FoundObjectRow
                tObject = Drawings(CurrentDrawingIndex).ObjectArray(TurnoutObject)
                ' The first two CalcLine outputs become the tracer's slope and intercept, so the
                ' rubber-band tracer follows the selected leg.
                CalcLine(tObject.x1, tObject.y1, tObject.z1, _
                                tObject.x2, tObject.y2, tObject.z2, adx, ady, adz, af, afx)
                Tracerslope = adx
                TracerYint = ady
                ToolSetup.Instruction = "2. Slide the Turnout to the new location" & _
                        Talrarel.AutoTrimState
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 1
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = TracerName.Line
                ToolSetup.AutoFindStep = 99
                findflag = 0
            Case 2
                ' Projects the click onto the leg's line, so the turnout can only slide along its
                ' own leg direction.
                TangentLineProject(Tracerslope, TracerYint, CursorX, _
                                   CursorY, CursorX, CursorY)
                ' The slide offset is measured from the point found in step 1. For example, found
                ' (10,5) and projected (14,8) move every part by (4,3); Z moves by the CursorZ
                ' difference.
                tdx = CursorX - foundpointx
                tdy = CursorY - foundpointy
                tdz = CursorZ - foundpointz
                SaveUndoAction("Slide Turnout")
                Dim tybox As BoxType
                GetObjectBox(0, CurrentDrawingIndex, tybox, TurnoutRow)
                ' Element 0 receives the object count and elements 1 to count the object rows,
                ' which the loop moves and saves one by one.
                ReDim associatearray(0)
                GetFigureObjects(0, CurrentDrawingIndex, TurnoutRow, associatearray)
                For ttnumassociates = 1 To associatearray(0)
                    TurnoutRow1 = associatearray(ttnumassociates)
                    tObject = Drawings(CurrentDrawingIndex).ObjectArray(TurnoutRow1)
                    AddDxyToObject(tObject, tdx, tdy, tdz)
                    SaveObject(tObject, 1, TurnoutRow1, False, "", True, CurrentDrawingIndex)
                Next ttnumassociates
                ' The figure's bounding box is refreshed after all parts move and before trimming,
                ' which looks for overlaps with the figure.
                UpdateFigureBoundingBox(CurrentDrawingIndex, TurnoutRow)
                If AutoTrim = True Then
                    Trim("Slide Turnout", TurnoutRow, TurnoutObject)
                End If
                DrawWindowMultiple(tybox, True, True)
                DrawObjectWindowMultiple(CurrentDrawingIndex, TurnoutRow)
                ResetFlag = True
                SetHighlightObjectRow = TurnoutRow
        End Select
    End Sub
    ''' <summary>
    ''' Two-call arc connection from a turnout leg. Step 1 picks the leg. Step 2 picks a line or an
    ''' arc. For a line, Fillet2 builds a connecting arc after a parallel check; for an arc,
    ''' ArcEOLArc builds it. The arc is then saved, and with AutoTrim the second object is trimmed
    ''' back to the arc's far end.
    ''' </summary>
    Sub TurnoutConnect(ByRef ResetFlag As Boolean, ByRef SetHighlightObjectRow As Integer)
        Dim templine, templine2, tPoint As Integer
        Dim TurnoutRow2 As Integer
        Dim tObject, tObject2 As ObjectType
        Dim x1, x2 As Single
        Dim adx, adz, af As Single
        Dim afx, afy, bfx, bfy As Single
        Dim tax, tay As Single
        ' Static so the leg point from step 1 (ax, ay) and the figure row survive until step 2.
        Static ax, ay, cx, cy As Single
        Static TurnoutRow As Integer
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Figure: Connect to Turnout"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select a Turnout leg."
                findflag = 20
                ToolSetup.AutoFindStep = findflag
            Case 1
                If enterflag = 0 Then
                    FindObject(20, 1, exitflag)
                    If exitflag = True Then
                        Beep()
                        VB.MsgBox("You must select a Figure with the Turnout Property Set to ON as described in Chapter 5 of the Manual", MsgBoxStyle.Critical, "Connect Turnout")
                        Exit Sub
                    End If
                End If
                TurnoutRow = FigNumber
                ToolSetup.CommandStep = 2
                findflag = 16
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "2. Select a Line or Circle" & _
                        Talrarel.AutoTrimState
                ax = foundpointx
                ay = foundpointy
                ToolSetup.FoundObject1 = FoundObjectRow
                ' NoFindRow holds the leg's row during step 2 and is cleared once that step runs.
                NoFindRow = FoundObjectRow
            Case 2
                If enterflag = 0 Then
                    FindObject(16, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                NoFindRow = 0
                ' Picking the leg again as the second object is rejected: endflag is set and no
                ' geometry is built.
                If ToolSetup.FoundObject1 = FoundObjectRow Then
                    PrintError("Duplicate Objects Selected", "", 0)
                    endflag = 1
                    Exit Sub
                End If
                ToolSetup.FoundObject2 = FoundObjectRow
                templine = ToolSetup.FoundObject1
                templine2 = ToolSetup.FoundObject2
                tax = ax
                tay = ay
                cx = foundpointx
                cy = foundpointy
                ' The cursor is put back at the mouse-down position before the geometry is built.
                CursorX = FindMouseDownX
                CursorY = FindMouseDownY
                ' tPoint holds the second object's kind, which picks line or arc handling here and
                ' the trim routine below.
                tPoint = Drawings(CurrentDrawingIndex).ObjectArray(templine2).kc
                Select Case tPoint
                    Case ObjectName.line
                        tObject = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1)
                        ' The first outputs of the two CalcLine calls are compared. A difference
                        ' under 0.00001 counts as parallel, and no connection is made. The first
                        ' call passes z1 for both ends.
                        CalcLine(tObject.x1, tObject.y1, tObject.z1, _
                                        tObject.x2, tObject.y2, _
                                        tObject.z1, afx, afy, _
                                        adz, af, adx)
                        tObject = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2)
                        CalcLine(tObject.x1, tObject.y1, tObject.z1, _
                                tObject.x2, tObject.y2, _
                                tObject.z2, bfx, bfy, adz, af, adx)
                        If Abs(afx - bfx) < 0.00001 Then
                            Beep()
                            VB.MsgBox("The selected Turnout leg and the yard Line can not be connected because they are parallel.", MsgBoxStyle.Critical, "Connect Turnout")
                            ResetFlag = True
                            Exit Sub
                        Else
                            ' Swaps the leg and line roles: points, object rows and foundpoint.
                            ' Fillet2 therefore receives the selected line as its first object and
                            ' writes the arc into tObject.
                            TOMSWAP(cx, ax)
                            TOMSWAP(cy, ay)
                            TOMSWAP(ToolSetup.FoundObject1, ToolSetup.FoundObject2)
                            foundpointx = cx
                            foundpointy = cy
                            Fillet2(True, ax, ay, cx, cy, tObject, ToolSetup.FoundObject1, ToolSetup.FoundObject2, 0)
                        End If
                    Case ObjectName.arc
                        ' For an arc, ArcEOLArc fills tObject from the leg and the arc. exitflag
                        ' reports that the arc meets the line, and the command is then abandoned.
                        ArcEOLArc(tObject, templine, templine2, tax, tay, exitflag)
                        If exitflag Then
                            Beep()
                            VB.MsgBox("The Arc intersects the Line. Unable to make valid Turnout Connection (use Arc between Line and Arc tool).", MsgBoxStyle.Critical, "Connect Turnout")
                            ResetFlag = True
                            Exit Sub
                        End If
                    Case Else
                        Beep()
                        ResetFlag = True
                        Exit Sub
                End Select
                ' The undo step is recorded after every check has passed, so a rejected connection
                ' leaves no undo entry.
                SaveUndoAction("Connect Turnout")
                If AutoTrim = True Then
                    ' The result is stored as an arc. In mode 0, the row argument is then read
                    ' back as the new arc's row.
                    tObject.kc = ObjectName.arc
                    SaveObject(tObject, 0, TurnoutRow2, False, "", True, CurrentDrawingIndex)
                    Dim tendbox As BoxType
                    GetObjectBox(0, CurrentDrawingIndex, tendbox, templine2)
                    tObject2 = Drawings(CurrentDrawingIndex).ObjectArray(TurnoutRow2)
                    ' Uses the arc end away from the leg point. If the arc's start is within
                    ' 0.0001 (summed X and Y difference) of the leg point, its end is taken;
                    ' otherwise its start. x1 and x2 hold that end's X and Y.
                    If Abs(tax - tObject2.x1) + Abs(tay - tObject2.y1) < 0.0001 Then
                        x1 = tObject2.x2
                        x2 = tObject2.y2
                    Else
                        x1 = tObject2.x1
                        x2 = tObject2.y1
                    End If
                    ' The selected line or arc is trimmed back to that end and written over its
                    ' own row.
                    If tPoint = ObjectName.line Then
                        TrimLine(tObject2, templine2, TurnoutRow2, x1, x2)
                        SaveObject(tObject2, 1, templine2, False, "", True, CurrentDrawingIndex)
                    Else
                        TrimArc(tObject2, templine2, TurnoutRow2, x1, x2)
                        SaveObject(tObject2, 1, templine2, False, "", True, CurrentDrawingIndex)
                    End If
                    DrawWindowMultiple(tendbox, True, True)
                Else
                    ' Without AutoTrim, the arc is saved with templine2 as its row argument and
                    ' the "Connect Turnout" label, and no trim is done.
                    tObject.kc = ObjectName.arc
                    SaveObject(tObject, 0, templine2, False, "Connect Turnout", True, CurrentDrawingIndex)
                End If
                ResetFlag = True
                SetHighlightObjectRow = templine2
        End Select
    End Sub
    ''' <summary>
    ''' Two-call yard ladder. Step 1 picks a forward leg of a turnout. Step 2 picks a yard line,
    ''' which must meet that leg and run parallel to the figure's other forward leg. A copy of the
    ''' turnout (the same figure, or one chosen in the dialog) is fitted to the yard line. A
    ''' connecting line is drawn unless the turnouts overlap, and with AutoTrim the yard line is
    ''' trimmed.
    ''' </summary>
    Sub TurnoutLadder(ByRef ResetFlag As Boolean, ByRef SetHighlightObjectRow As Integer)
        Dim templine2, tasso As Integer
        Dim associatearray() As Integer
        Dim tret As Integer
        Dim tObject As ObjectType
        Dim templine0X, templine0Y As Single
        Dim TurnoutSlope, TurnoutYint As Single
        ' Static so the step 1 pick point, figure and leg are kept for step 2.
        Static TurnoutStartX, TurnoutStartY As Single
        Dim LineASlope, LineAYint As Single
        Dim adz, af, afx As Single
        Dim ltolerance As Single
        Dim ttCoords As TurnoutCoordsType
        Dim transx1, transy1 As Single
        Dim TurnoutRow1 As Integer
        Static FigRow As Integer
        Static FirstLine As Integer
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Figure: Turnout Ladder"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select a forward Turnout leg " & _
                        "to start the ladder."
                findflag = 20
                ToolSetup.AutoFindStep = findflag
            Case 1
                If enterflag = 0 Then
                    FindObject(20, 1, exitflag)
                    If exitflag = True Then
                        Beep()
                        VB.MsgBox("You must select a Figure with the Turnout Property Set to ON as described in Chapter 5 of the Manual", MsgBoxStyle.Critical, "Turnout Ladder")
                        Exit Sub
                    End If
                End If
                ReDim associatearray(0)
                GetFigureObjects(0, CurrentDrawingIndex, FigNumber, _
                    associatearray)
                ' The figure's first object is not a forward leg, so selecting it is rejected.
                If FoundObjectRow = associatearray(1) Then
                    Beep()
                    VB.MsgBox("You must select one of the forward Turnout legs.", MsgBoxStyle.Critical, "Yard Ladder")
                    ResetFlag = True
                    Exit Sub
                End If
                TurnoutStartX = foundpointx
                TurnoutStartY = foundpointy
                FigRow = FigNumber
                FirstLine = FoundObjectRow
                ToolSetup.CommandStep = 2
                findflag = 1
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "2. Select a Yard Line " & _
                        "(Shift+ to specify Turnout type)."
            Case 2
                If enterflag = 0 Then
                    FindObject(7, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                Dim SecondLine As Integer
                SecondLine = FoundObjectRow
                ' CalcPI returns the crossing of the chosen leg and the yard line; tret = 1 means
                ' there is no crossing to connect.
                CalcPI(FirstLine, SecondLine, templine0X, templine0Y, tret)
                If tret = 1 Then
                    Beep()
                    VB.MsgBox("The selected Turnout leg and Yard Line can not be connected.", MsgBoxStyle.Critical, "Connect Turnout")
                    ResetFlag = True
                    Exit Sub
                End If
                tObject = Drawings(CurrentDrawingIndex).ObjectArray(SecondLine)
                CalcLine(tObject.x1, tObject.y1, tObject.z1, _
                                tObject.x2, tObject.y2, tObject.z1, TurnoutSlope, TurnoutYint, _
                                adz, af, afx)
                ReDim associatearray(0)
                GetFigureObjects(0, CurrentDrawingIndex, FigRow, _
                    associatearray)
                ' Chooses the other forward leg: if the picked leg is object 2, object 3 is
                ' compared; otherwise object 2 is.
                If associatearray(2) = FirstLine Then
                    tObject = Drawings(CurrentDrawingIndex).ObjectArray(associatearray(3))
                Else
                    tObject = Drawings(CurrentDrawingIndex).ObjectArray(associatearray(2))
                End If
                CalcLine(tObject.x1, tObject.y1, tObject.z1, _
                                tObject.x2, tObject.y2, tObject.z1, LineASlope, LineAYint, _
                                adz, af, afx)
                ' Slopes are clamped so near-vertical lines stay comparable. Steep lines get a
                ' tolerance of 0.3, others 0.01, and absolute values are compared. For example,
                ' yard slope 0.5 and leg slope −0.505 differ by 0.005 and pass.
                If Abs(TurnoutSlope) > 99999 Then TurnoutSlope = 99999 * Sign(TurnoutSlope)
                If Abs(LineASlope) > 99999 Then LineASlope = 99999 * Sign(TurnoutSlope)
                If Abs(TurnoutSlope) > 100 Then ltolerance = 0.3 Else ltolerance = 0.01
                If Abs(Abs(TurnoutSlope) - Abs(LineASlope)) > ltolerance Then
                    Beep()
                    VB.MsgBox("One of the Turnout legs must be " & _
                              "parallel to the Yard Line.", MsgBoxStyle.Critical, "Create Ladder")
                    ResetFlag = True
                    Exit Sub
                End If
                SaveUndoAction("Create Yard Ladder")
                ' Shift states 1 and 3 open the turnout chooser. A cancel there sets endflag and
                ' ends the command after the undo step.
                If MouseDownShift = 1 Or MouseDownShift = 3 Then
                    TurnoutSelect.ShowDialog()
                    If endflag = 1 Then
                        ResetFlag = True
                        Exit Sub
                    End If
                    ' A turnout from a file is placed at the leg and yard line crossing, and its
                    ' row is SelectedTurnout. Otherwise the existing figure in that row is copied.
                    If UseTurnoutFile = True Then
                        CopyTurnoutFile(SelectedTurnout, templine0X, templine0Y)
                        TurnoutRow1 = SelectedTurnout
                    Else
                        CopyObject(CurrentDrawingIndex, SelectedTurnout, 0, 0, 0, False, False, _
                            TurnoutRow1, False)
                    End If
                Else
                    ' Without Shift, the ladder repeats the figure that was picked in step 1.
                    CopyObject(CurrentDrawingIndex, FigRow, 0, 0, 0, False, False, _
                        TurnoutRow1, False)
                End If
                ' Receives the source figure and leg, the new copy and the yard line; the copy's
                ' coordinates are read right after.
                TurnoutFitToLine(FigRow, FirstLine, TurnoutRow1, SecondLine, 1, 0)
                GetTurnoutCoords(TurnoutRow1, ttCoords)
                Dim ttol As Single
                ' endflag becomes 1 when the start point lies strictly inside the X and Y span
                ' between the copy's coordinates 1 and 2, allowing a small tolerance, in either
                ' direction. For example, with x from 0 to 10, y from 0 to 4 and start (5,2), the
                ' copies overlap.
                endflag = 0
                ttol = 0.00001
                If TurnoutStartX - ttol > ttCoords.x1 And _
                    TurnoutStartX < ttCoords.x2 Then
                    If ttCoords.y1 > ttCoords.y2 Then
                        If TurnoutStartY + ttol < ttCoords.y1 And _
                                 TurnoutStartY > ttCoords.y2 Then
                            endflag = 1
                        End If
                    Else
                        If TurnoutStartY - ttol > ttCoords.y1 And _
                                 TurnoutStartY < ttCoords.y2 Then
                            endflag = 1
                        End If
                    End If
                ElseIf TurnoutStartX + ttol < ttCoords.x1 And _
                        TurnoutStartX > ttCoords.x2 Then
                    If ttCoords.y1 > ttCoords.y2 Then
                        If TurnoutStartY + ttol < ttCoords.y1 And _
                                 TurnoutStartY > ttCoords.y2 Then
                            endflag = 1
                        End If
                    Else
                        If TurnoutStartY - ttol > ttCoords.y1 And _
                                 TurnoutStartY < ttCoords.y2 Then
                            endflag = 1
                        End If
                    End If
                End If
                ' The connector runs from the step 1 point to the copy's first coordinate. tObject
                ' still holds the other forward leg, so every field besides ends and kind is taken
                ' from that leg.
                If endflag = 0 Then
                    tObject.x1 = TurnoutStartX
                    tObject.y1 = TurnoutStartY
                    tObject.x2 = ttCoords.x1
                    tObject.y2 = ttCoords.y1
                    tObject.kc = ObjectName.line
                    SaveObject(tObject, 0, templine2, False, "", True, CurrentDrawingIndex)
                Else
                    VB.MsgBox("Warning: The Turnouts overlap using " & _
                              "the specified Line offset.", MsgBoxStyle.Exclamation, "Yard Ladder")
                End If
                ' Before trimming, the yard line is drawn with labels into the back buffer and its
                ' old box is saved for the redraw.
                If AutoTrim = True Then
                    Dim tbox1 As BoxType
                    GetObjectBox(0, CurrentDrawingIndex, tbox1, SecondLine)
                    DrawObjectWithLabels(0, m_BufferGraphics, _
                       FormMain.PictureBox1.ClientSize.Width(), _
                       FormMain.PictureBox1.ClientSize.Height(), _
                         CurrentDrawingIndex, 0, _
                         SecondLine, _
                         False, 1)
                    GetTurnoutCoords(TurnoutRow1, ttCoords)
                    GetFigureObjects(0, CurrentDrawingIndex, TurnoutRow1, _
                        associatearray)
                    ' The copy's third object is trimmed against. Its end that does not match
                    ' coordinate 2 becomes the trim point for the yard line.
                    tasso = associatearray(3)
                    tObject = Drawings(CurrentDrawingIndex).ObjectArray(tasso)
                    If Abs(tObject.x1 - ttCoords.x2) + Abs(tObject.y1 - ttCoords.y2) < 0.000001 Then
                        transx1 = tObject.x2
                        transy1 = tObject.y2
                    Else
                        transx1 = tObject.x1
                        transy1 = tObject.y1
                    End If
                    TrimLine(tObject, SecondLine, tasso, transx1, transy1)
                    SaveObject(tObject, 1, SecondLine, False, "", True, CurrentDrawingIndex)
                    DrawWindowMultiple(tbox1, True, True)
                End If
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Two-call crossover. Step 1 picks a leg of a turnout with at least three objects. Step 2
    ''' picks the line on the opposite side. Slopes decide which diverging object heads for that
    ''' line and which must run parallel to it. A copy is fitted to the line, the two turnouts are
    ''' joined with a new line carrying object 1's layer and style, and with AutoTrim the selected
    ''' line is trimmed.
    ''' </summary>
    Sub TurnoutCrossover(ByRef ResetFlag As Boolean, ByRef SetHighlightObjectRow As Integer)
        Dim templine2, turnoutrow2 As Integer
        Dim associatearray() As Integer
        Dim tret As Integer
        Dim tObject As ObjectType
        Static TurnoutEndX, TurnoutEndY As Single
        Static linemaster As Integer
        Dim TurnoutXint, TurnoutYint As Single
        Dim LineASlope, LineAYint As Single
        Dim LineBSlope, LineBYint As Single
        Dim adz, af, afx As Single
        Dim ttCoords As TurnoutCoordsType
        Dim transx1, transy1 As Single
        Static FigRow As Integer
        Dim Line2 As Integer
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Figure: Crossover Turnouts"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select a Turnout leg."
                findflag = 20
                ToolSetup.AutoFindStep = findflag
            Case 1
                If enterflag = 0 Then
                    FindObject(20, 1, exitflag)
                    If exitflag = True Then
                        Beep()
                        exitflag = False
                        VB.MsgBox("You must select a Figure with the " & _
                                  "Turnout Property Set to ON as described in " & _
                                  "Chapter 5 of the Manual", MsgBoxStyle.Critical, "Crossover Turnout")
                        Exit Sub
                    End If
                End If
                Dim associatearray1() As Integer
                ReDim associatearray1(0)
                GetFigureObjects(0, CurrentDrawingIndex, FigNumber, associatearray1)
                ' Element 0 is the object count, and at least three objects are needed because
                ' elements 1 to 3 are read later.
                If associatearray1(0) < 3 Then
                    VB.MsgBox("The selected Figure is not a valid Turnout.", MsgBoxStyle.Critical, "Connect Turnout")
                    ResetFlag = True
                    Exit Sub
                End If
                FigRow = FigNumber
                linemaster = FoundObjectRow
                ToolSetup.CommandStep = 2
                findflag = 1
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "2. Select a Line for " & _
                        "the opposite side of the crossover." & _
                        Talrarel.AutoTrimState
            Case 2
                If enterflag = 0 Then
                    FindObject(7, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                Dim tLine1, tLine2, tLine3 As Integer
                tLine1 = FoundObjectRow
                ReDim associatearray(0)
                GetFigureObjects(0, CurrentDrawingIndex, FigRow, associatearray)
                ' The turnout coordinates are read for the figure in FigNumber, and the objects
                ' for the figure saved in FigRow.
                GetTurnoutCoords(FigNumber, ttCoords)
                tObject = Drawings(CurrentDrawingIndex).ObjectArray(associatearray(1))
                CalcLine(tObject.x1, tObject.y1, tObject.z1, tObject.x2, tObject.y2, tObject.z1, LineASlope, LineAYint, _
                                adz, af, afx)
                tObject = Drawings(CurrentDrawingIndex).ObjectArray(associatearray(2))
                CalcLine(tObject.x1, tObject.y1, tObject.z1, tObject.x2, tObject.y2, tObject.z1, LineBSlope, LineBYint, _
                                adz, af, afx)
                ' If objects 1 and 2 differ in slope by more than 0.01 and are not both steeper
                ' than 300, object 2 is the crossing leg ending at coordinate 3. Otherwise object
                ' 3 crosses and the end is coordinate 4. For example, slopes 0 and 0.2 give the
                ' coordinate 3 case.
                If Abs(Abs(LineASlope) - Abs(LineBSlope)) > 0.01 Then
                    If Abs(LineASlope) > 300 And Abs(LineBSlope) > 300 Then
                        tLine3 = associatearray(3)
                        tLine2 = associatearray(2)
                        TurnoutEndX = ttCoords.X4
                        TurnoutEndY = ttCoords.Y4
                    Else
                        tLine3 = associatearray(2)
                        tLine2 = associatearray(3)
                        TurnoutEndX = ttCoords.x3
                        TurnoutEndY = ttCoords.y3
                    End If
                Else
                    tLine3 = associatearray(3)
                    tLine2 = associatearray(2)
                    TurnoutEndX = ttCoords.X4
                    TurnoutEndY = ttCoords.Y4
                End If
                foundpointx = TurnoutEndX
                foundpointy = TurnoutEndY
                ' The crossing leg must meet the selected line; tret = 1 means there is no
                ' intersection.
                CalcPI(tLine3, tLine1, TurnoutXint, TurnoutYint, tret)
                If tret = 1 Then
                    Beep()
                    VB.MsgBox("The selected Turnout leg and " & _
                              "Line can not be connected because they are parallel.", MsgBoxStyle.Critical, "Create Crossover")
                    ResetFlag = True
                    Exit Sub
                End If
                tObject = Drawings(CurrentDrawingIndex).ObjectArray(tLine1)
                CalcLine(tObject.x1, tObject.y1, tObject.z1, tObject.x2, tObject.y2, _
                                tObject.z1, LineASlope, LineAYint, adz, af, afx)
                GetFigureObjects(0, CurrentDrawingIndex, FigRow, _
                    associatearray)
                tObject = Drawings(CurrentDrawingIndex).ObjectArray(tLine2)
                CalcLine(tObject.x1, tObject.y1, tObject.z1, tObject.x2, tObject.y2, _
                                tObject.z1, LineBSlope, LineBYint, adz, af, afx)
                ' Slopes are clamped to ±9999999 before comparing. Two slopes both steeper than
                ' 300 count as parallel even when their values differ.
                If LineASlope > 9999999 Then LineASlope = 9999999
                If LineBSlope > 9999999 Then LineBSlope = 9999999
                If LineASlope < -9999999 Then LineASlope = -9999999
                If LineBSlope < -9999999 Then LineBSlope = -9999999
                If Abs(Abs(LineASlope) - Abs(LineBSlope)) > 0.01 Then
                    If Abs(LineASlope) > 300 And Abs(LineBSlope) > 300 Then
                    Else
                        Beep()
                        VB.MsgBox("The opposite Turnout leg must be " & _
                                  "parallel to the selected Line.", MsgBoxStyle.Critical, "Create Crossover")
                        ResetFlag = True
                        Exit Sub
                    End If
                End If
                SaveUndoAction("Create Crossover")
                CopyObject(CurrentDrawingIndex, FigRow, 0, 0, 0, False, False, _
                    turnoutrow2, False)
                TurnoutFitToLine(FigRow, tLine3, turnoutrow2, tLine1, 1, 1)
                GetTurnoutCoords(turnoutrow2, ttCoords)
                Dim ttol As Single
                endflag = 0
                ttol = 0.0001
                ' The same overlap test as the ladder, using the copy's coordinates 4 and 2 and a
                ' tolerance of 0.0001.
                If TurnoutEndX - ttol > ttCoords.X4 And _
                    TurnoutEndX < ttCoords.x2 Then
                    If ttCoords.Y4 > ttCoords.y2 Then
                        If TurnoutEndY + ttol < ttCoords.Y4 And _
                                 TurnoutEndY > ttCoords.y2 Then
                            endflag = 1
                        End If
                    Else
                        If TurnoutEndY - ttol > ttCoords.Y4 And _
                                 TurnoutEndY < ttCoords.y2 Then
                            endflag = 1
                        End If
                    End If
                ElseIf TurnoutEndX + ttol < ttCoords.X4 And _
                        TurnoutEndX > ttCoords.x2 Then
                    If ttCoords.Y4 > ttCoords.y2 Then
                        If TurnoutEndY + ttol < ttCoords.Y4 And _
                                 TurnoutEndY > ttCoords.y2 Then
                            endflag = 1
                        End If
                    Else
                        If TurnoutEndY - ttol > ttCoords.Y4 And _
                                 TurnoutEndY < ttCoords.y2 Then
                            endflag = 1
                        End If
                    End If
                End If
                If endflag = 0 Then
                    tObject.x1 = TurnoutEndX
                    tObject.y1 = TurnoutEndY
                    tObject.x2 = ttCoords.X4
                    tObject.y2 = ttCoords.Y4
                    tObject.kc = ObjectName.line
                    ' After the connector is saved, its layer and style are copied from the
                    ' original figure's first object so it matches the turnout.
                    SaveObject(tObject, 0, templine2, False, "", False, CurrentDrawingIndex)
                    Drawings(CurrentDrawingIndex).ObjectArray(templine2).layer = _
                        Drawings(CurrentDrawingIndex).ObjectArray(associatearray(1)).layer
                    Drawings(CurrentDrawingIndex).ObjectArray(templine2).Style = _
                        Drawings(CurrentDrawingIndex).ObjectArray(associatearray(1)).Style
                Else
                    VB.MsgBox("Warning: The Turnouts overlap using " & _
                              "the specified Line offset.", MsgBoxStyle.Exclamation, "Yard Ladder")
                End If
                If AutoTrim = True Then
                    Dim tbox1 As BoxType
                    GetObjectBox(0, CurrentDrawingIndex, tbox1, tLine1)
                    DrawObjectWithLabels(0, m_BufferGraphics, _
                       FormMain.PictureBox1.ClientSize.Width(), _
                       FormMain.PictureBox1.ClientSize.Height(), _
                         CurrentDrawingIndex, 0, _
                         tLine1, _
                         False, 1)
                    ' Chooses which leg of the copy to trim against. ttemp1 sums the squared
                    ' distances from coordinate 1 to both ends of the selected line; ttemp4 does
                    ' the same for coordinate 3. For example, 4 + 16 = 20 against 9 + 25 = 34
                    ' picks object 1.
                    Dim tDistX, tDistY, ttemp1, ttemp3, ttemp4 As Single
                    GetTurnoutCoords(turnoutrow2, ttCoords)
                    coords = Drawings(CurrentDrawingIndex).ObjectArray(tLine1)
                    tDistX = (ttCoords.x1 - coords.x1)
                    tDistY = (ttCoords.y1 - coords.y1)
                    ttemp1 = tDistX * tDistX + tDistY * tDistY
                    tDistX = (ttCoords.x1 - coords.x2)
                    tDistY = (ttCoords.y1 - coords.y2)
                    ttemp1 = ttemp1 + tDistX * tDistX + tDistY * tDistY
                    tDistX = (ttCoords.x3 - coords.x1)
                    tDistY = (ttCoords.y3 - coords.y1)
                    ttemp3 = tDistX * tDistX + tDistY * tDistY
                    tDistX = (ttCoords.x3 - coords.x2)
                    tDistY = (ttCoords.y3 - coords.y2)
                    ttemp4 = ttemp3 + tDistX * tDistX + tDistY * tDistY
                    ReDim associatearray(0)
                    GetFigureObjects(0, CurrentDrawingIndex, turnoutrow2, associatearray)
                    If ttemp1 < ttemp4 Then
                        Line2 = associatearray(1)
                    Else
                        Line2 = associatearray(2)
                    End If
                    tObject = Drawings(CurrentDrawingIndex).ObjectArray(Line2)
                    ' As in the ladder, the trim point is the leg end that does not coincide with
                    ' coordinate 2.
                    If Abs(tObject.x1 - ttCoords.x2) + Abs(tObject.y1 - ttCoords.y2) < 0.000001 Then
                        transx1 = tObject.x2
                        transy1 = tObject.y2
                    Else
                        transx1 = tObject.x1
                        transy1 = tObject.y1
                    End If
                    TrimLine(tObject, tLine1, Line2, transx1, transy1)
                    SaveObject(tObject, 1, tLine1, False, "", True, CurrentDrawingIndex)
                    ' The trimmed line's old area is redrawn first, then the connector's box, with
                    ' different flags for the two calls.
                    DrawWindowMultiple(tbox1, True, False)
                    GetObjectBox(0, CurrentDrawingIndex, tbox1, templine2)
                    DrawWindowMultiple(tbox1, False, True)
                Else
                    ' Without AutoTrim, only the connector's area is redrawn.
                    Dim tbox As BoxType
                    GetObjectBox(0, CurrentDrawingIndex, tbox, templine2)
                    DrawWindowMultiple(tbox, True, True)
                End If
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Two-call trim. Step 1 picks a line or arc and refuses a locked object. Step 2 picks the
    ''' boundary, which may be a line, arc or spiral, and the boundary click point becomes the trim
    ''' point. Any other kind beeps and leaves the command in step 2.
    ''' </summary>
    Sub CommandTrim(ByRef ResetFlag As Boolean)
        Dim tObject As ObjectType
        ' Static so the row to trim, picked in step 1, is still known at step 2.
        Static TrimRow1 As Integer
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Edit: Trim"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Line or Arc " & _
                        "to be Trimmed"
                findflag = 15
                ToolSetup.AutoFindStep = findflag
                NoFindRow = 0
            Case 1
                If enterflag = 0 Then
                    FindObject(15, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                ' A locked object sets exitflag; the flag is cleared and the command is reset
                ' instead of moving on.
                CheckLocked(FoundObjectRow, 0, True, exitflag)
                If exitflag = True Then
                    exitflag = False
                    ResetFlag = True
                    Exit Sub
                End If
                TrimRow1 = FoundObjectRow
                NoFindRow = FoundObjectRow
                ToolSetup.CommandStep = 2
                ToolSetup.FoundObject1 = FoundObjectRow
                findflag = 16
                ToolSetup.AutoFindStep = findflag
                ' enterflag is cleared so step 2 performs a fresh boundary search rather than
                ' reusing the step 1 pick.
                enterflag = 0
                ToolSetup.Instruction = "2. Select the " & _
                        "Line, Arc or Spiral Trim End Point"
                ToolSetup.TracerType = TracerName.Trim
                ToolSetup.FoundObject1 = FoundObjectRow
            Case 2
                If enterflag = 0 Then
                    FindObject(16, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                ' Only a line or arc can be trimmed, and only against a line, arc or spiral. Other
                ' choices beep and wait for another boundary click.
                Select Case Drawings(CurrentDrawingIndex).ObjectArray(TrimRow1).kc
                    Case ObjectName.line, ObjectName.arc
                        Select Case Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
                            Case ObjectName.line, ObjectName.arc, ObjectName.spiral
                            Case Else
                                Beep()
                                Exit Sub
                        End Select
                    Case Else
                        Beep()
                        Exit Sub
                End Select
                Dim tMasterWindow As BoxType
                ' The box is taken before the trim and enlarged by a factor of 1.5 with ScaleBox,
                ' so the redraw also covers the part being cut away.
                GetObjectBox(0, CurrentDrawingIndex, tMasterWindow, TrimRow1)
                tMasterWindow = ScaleBox(tMasterWindow, 1.5)
                tObject = Drawings(CurrentDrawingIndex).ObjectArray(TrimRow1)
                Select Case Drawings(CurrentDrawingIndex).ObjectArray(TrimRow1).kc
                    Case ObjectName.line
                        ' The boundary click point foundpointx/y is passed as the trim point.
                        TrimLine(tObject, TrimRow1, FoundObjectRow, foundpointx, foundpointy)
                    Case ObjectName.arc
                        TrimArc(tObject, TrimRow1, FoundObjectRow, foundpointx, foundpointy)
                End Select
                ' Mode 1 writes the trimmed copy back into TrimRow1 with the "Trim Object" label.
                SaveObject(tObject, 1, TrimRow1, True, "Trim Object", True, CurrentDrawingIndex)
                DrawWindowMultiple(tMasterWindow, True, True)
                ResetFlag = True
        End Select
    End Sub
End Module
