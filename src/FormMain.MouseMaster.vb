' Routes mouse input from the main drawing view and two side views through one dispatcher,
' MouseMaster. It converts pixel positions to drawing coordinates, clamps them, stores them in the
' shared CursorX/Y/Z, and then branches on the event type: 0 is a press, 1 a move and 2 a release.
' While a zoom mode is active it captures the first corner on press and finishes the fence or pan
' on release. Otherwise a middle or right button drag pans the main view, and a release without a
' pan opens the drawing toolbar or the popup toolbar. Other buttons go on to MouseMasterDown,
' MouseMasterMove and MouseMasterUp, which share form-level state such as MouseDownX/Y/Z,
' MouseDownShift, MouseUpDown, dragflag and PicDragged, so each press must be handled before its
' moves and release.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set once a middle or right drag has really moved the view, so the following release finishes
    ''' the pan instead of opening the popup toolbar. It is cleared on that release and whenever the
    ''' popup toolbar is shown.
    ''' </summary>
    Private CancelPopupMenu As Boolean
    ''' <summary>
    ''' Its Checked state reverses the meaning of Ctrl in MouseMasterDown: when checked, AutoTrim is
    ''' on unless shift code 2 or 6 is held; when unchecked, AutoTrim is on only with those codes.
    ''' </summary>
    Friend WithEvents AutoTrimToolStripButton1 As System.Windows.Forms.ToolStripButton

    ''' <summary>
    ''' EventType 1 is a move and 2 a release, and any other value is handled as a press. ViewType 0
    ''' is PictureBox1, 1 the left side view (x,z) and 2 the right side view (y,z). When
    ''' ConvertPixels is False, ex/ey/ez are already drawing coordinates.
    ''' </summary>
    Private Sub MouseMaster(ByVal EventType As Integer, ViewType As Integer, ByVal ex As Single, ByVal ey As Single, ez As Single, ByVal eButton As Integer, ByVal TheseModifierKeys As Integer, ByVal ConvertPixels As Boolean)
        ' With error trapping on, a runtime error beeps and resumes at the next statement, so one
        ' failing step does not abandon the rest of the event.
        If onerrflag Then On Error GoTo CheckForErrorError
        If Not started Then Exit Sub
        ToolsHide()
        mwScaleRatio = 0
        ' Side views go on only if MouseMasterToolViewCheck sets its ByRef flag; the main view
        ' skips this check.
        If ViewType > 0 Then
            Dim ToolViewOK As Boolean
            MouseMasterToolViewCheck(ToolViewOK)
            If Not ToolViewOK Then Exit Sub
        End If
        Dim cx As Single
        Dim cy As Single
        Dim cz As Single
        ' Each view maps its two pixel axes onto two drawing axes using its own scale and corner,
        ' and the third coordinate keeps its Dim value of 0. For example, in the left side view cy
        ' stays 0.
        If ConvertPixels Then
            Select Case ViewType
                Case 1
                    ConvertPixels2Drawing(CInt(ex), CInt(ez), PictureBoxSideLeft.ClientSize.Width, PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, cx, cz)
                Case 2
                    ConvertPixels2Drawing(CInt(ey), CInt(ez), PictureBoxSideRight.ClientSize.Width, PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, cy, cz)
                Case Else
                    ConvertPixels2Drawing(CInt(ex), CInt(ey), PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, cx, cy)
            End Select
        Else
            cx = ex
            cy = ey
            cz = ez
        End If
        Dim bigcoord As Single
        ' Clamps x and y to plus or minus 9999999 (a cx of 1.5E7 becomes 9999999); z is not
        ' clamped.
        bigcoord = 9999999.0#
        If Math.Abs(cx) > bigcoord Then
            If cx > bigcoord Then cx = bigcoord
            If cx < -bigcoord Then cx = -bigcoord
        End If
        If Math.Abs(cy) > bigcoord Then
            If cy > bigcoord Then cy = bigcoord
            If cy < -bigcoord Then cy = -bigcoord
        End If
        ' The Cursor values pass through StrgNum6 and back to Single, while cx/cy/cz keep the
        ' unconverted values used below for zoom corners and drag distances.
        CursorX = CSng(StrgNum6(cx))
        CursorY = CSng(StrgNum6(cy))
        CursorZ = CSng(StrgNum6(cz))
        ' A zoom mode takes every mouse event and jumps to Bye, skipping snap, ortho and the
        ' normal press, move and release handling.
        If ZoomType > 0 Then
            Select Case EventType
                Case 1
                    ' Move
                    If ZoomCommandStep = 2 And ZoomType = 1 Then
                        TotalRefresh()
                        Using e As Graphics = PictureBox1.CreateGraphics
                            DrawFenceRectangle(e, zoomx1, zoomy1, zoomz1, CursorX, CursorY, CursorZ)
                        End Using
                    End If
                    If ZoomCommandStep = 2 And ZoomType = 2 Then PanScreen(zoomx1, zoomy1, CursorX, CursorY)
                Case 2
                    ' Up
                    Dim UpTime As Double
                    ' Timer counts seconds since midnight, and a release more than 0.2 s after
                    ' MouseDownTime counts as a drag that completes the zoom.
                    UpTime = VB.DateAndTime.Timer - MouseDownTime
                    If UpTime > 0.2 Then
                        ' Was a drag
                        zoomx2 = cx
                        zoomy2 = cy
                        zoomz2 = cz
                        Select Case ZoomType
                            Case 1 ' Zoom Fence
                                Select Case MouseDownViewType
                                    Case 1
                                        ' The fence is applied only if the corners differ by more
                                        ' than 1% of the pressed view's scale, measured as the sum
                                        ' of the axis differences. For example, with CRScale 500
                                        ' the x and y differences must add up to more than 5.
                                        If Math.Abs(zoomx1 - zoomx2) + Math.Abs(zoomz1 - zoomz2) > Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / 100 Then CommandZoomInFence(False)
                                    Case 2
                                        If Math.Abs(zoomy1 - zoomy2) + Math.Abs(zoomz1 - zoomz2) > Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / 100 Then CommandZoomInFence(False)
                                    Case Else
                                        If Math.Abs(zoomx1 - zoomx2) + Math.Abs(zoomy1 - zoomy2) > Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100 Then CommandZoomInFence(False)
                                End Select

                            Case 2 ' Zoom Pan
                                CommandZoomPan(False)
                        End Select
                    End If
                Case Else
                    Select Case eButton
                        ' A left press stores the first corner and the view it came from, which
                        ' the release uses to choose the scale; other buttons call
                        ' MasterControl(True) instead.
                        Case MouseButtons.Left ' Down
                            ' Capture first point of Zoom
                            zoomx1 = cx
                            zoomy1 = cy
                            zoomz1 = cz
                            MouseDownViewType = ViewType
                            Select Case ZoomType
                                Case 1 ' Zoom Fence
                                    CommandZoomInFence(False)
                                Case 2 ' Zoom Pan
                                    CommandZoomPan(False)
                            End Select
                        Case Else
                            MasterControl(True)
                    End Select
            End Select
            GoTo Bye
        End If
        ' The press point is stored raw, before snapping, and serves as the reference for the pan
        ' and drag distances below.
        Select Case EventType
            Case 0
                FindMouseDownX = cx : FindMouseDownY = cy : FindMouseDownZ = cz
        End Select
        ' Snapping adjusts only CursorX/Y/Z, which are the values shown and stored as
        ' MouseDown/Move/Up points.
        If Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn Then MakeSnap(CursorX, CursorY, CursorZ)
        Dim xtime, xmuX As Single, xmuY As Single, xAbsX As Single, xAbsY As Single, xAbsZ As Single, xAbsSum As Single, XDistSnapOK As Single
        xtime = CSng(VB.DateAndTime.Timer - MouseDownTime)
        ' xmuX and xmuY, like the xAbs values, use raw coordinates.
        xmuX = FindMouseDownX - cx
        xmuY = FindMouseDownY - cy
        xAbsX = Math.Abs(FindMouseDownX - cx)
        xAbsY = Math.Abs(FindMouseDownY - cy)
        xAbsZ = Math.Abs(FindMouseDownZ - cz)
        ' Sum of the three axis distances from the press point; the pan test below compares it
        ' with 1% of CRScale.
        xAbsSum = Math.Abs(xAbsX + xAbsY + xAbsZ)
        Select Case EventType
            Case 1 ' Move
                If eButton = MouseButtons.Middle Or eButton = MouseButtons.Right Then
                    XDistSnapOK = CSng(Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100.0#)
                    If xAbsSum > XDistSnapOK Then
                        SetMousePointer(87)
                        ' Each corner moves by the press position minus the current position, so
                        ' dragging from x 100 to x 103 lowers CornerX by 3 and the drawing follows
                        ' the pointer.
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerX = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + (FindMouseDownX - cx)
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerY = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + (FindMouseDownY - cy)
                        ' The visible area is CRScale wide and CRScale times height over width
                        ' tall. For example, an 800x600 box with CRScale 400 covers 400 by 300,
                        ' and the z range uses the same height. It is redrawn into
                        ' m_BufferGraphics before TotalRefresh shows it.
                        Dim xDrawingOnScreenCoverage As BoxType
                        Dim x As Integer
                        Dim y As Integer
                        x = PictureBox1.ClientSize.Width
                        y = PictureBox1.ClientSize.Height
                        xDrawingOnScreenCoverage.x1 = Drawings(CurrentDrawingIndex).DrawScreen.CornerX
                        xDrawingOnScreenCoverage.y1 = Drawings(CurrentDrawingIndex).DrawScreen.CornerY
                        xDrawingOnScreenCoverage.x2 = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + Drawings(CurrentDrawingIndex).DrawScreen.CRScale
                        xDrawingOnScreenCoverage.y2 = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + Math.Abs(Drawings(CurrentDrawingIndex).DrawScreen.CRScale * y / x)
                        xDrawingOnScreenCoverage.z1 = Drawings(CurrentDrawingIndex).DrawScreen.CornerZ
                        xDrawingOnScreenCoverage.z2 = Drawings(CurrentDrawingIndex).DrawScreen.CornerZ + Math.Abs(Drawings(CurrentDrawingIndex).DrawScreen.CRScale * y / x)
                        DrawWindow(0, m_BufferGraphics, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen, x, y, xDrawingOnScreenCoverage, True, True)
                        TotalRefresh()
                        ' Marks the press as a pan, so its release does not open the popup
                        ' toolbar.
                        CancelPopupMenu = True
                    End If
                Else
                    ' For any other button, ortho constrains the cursor relative to the start
                    ' point before the move is recorded and passed to MouseMasterMove.
                    If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn Then MakeOrtho(CursorX, CursorY, CursorZ, StartMouseDownX, StartMouseDownY, StartMouseDownZ)
                    MouseMoveShift = GetMouseKey(TheseModifierKeys)
                    MouseMoveX = cx
                    MouseMoveY = cy
                    MouseMoveZ = cz
                    MouseMasterMove(ViewType, TheseModifierKeys)
                    If PopUpToolBar.Visible Then EditObjectDGV.HideControls()
                End If
            Case 2 ' Up
                If eButton = MouseButtons.Middle Or eButton = MouseButtons.Right Then
                    ' Up middle button
                    If CancelPopupMenu Then
                        ' Saves the current view through SaveOrGetLastZoom(1, ...) before the last
                        ' offset is applied, then redraws the whole drawing with DrawDrawing.
                        SaveOrGetLastZoom(1, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerX = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + xmuX
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerY = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + xmuY
                        DrawDrawing(CurrentDrawingIndex)
                        CancelPopupMenu = False
                    Else
                        ' A middle or right click without a pan. Shift code 2 opens the drawing
                        ' toolbar at the press point converted to PictureBox1 pixels, and
                        ' CheckToolbarOnScreen runs before the toolbar is made visible.
                        Select Case MouseDownShift
                            Case 2 ' Ctrl + Middle Mouse Button Click
                                Dim TDBx, TDBy As Integer
                                ConvertDrawing2Pixels(MouseDownX, MouseDownY, PictureBox1, CurrentDrawingIndex, TDBx, TDBy)
                                DrawingToolBar.Visible = False : DrawingToolBar.Left = TDBx : DrawingToolBar.Top = TDBy
                                Talrarel.DTBpaneltype = 1
                                CheckToolbarOnScreen(DrawingToolBar)
                                toolbarpopout = True
                                Button13.Visible = True
                                DrawDrawingToolbar()
                                DrawingToolBar.Visible = True
                            Case Else
                                Select Case ViewType
                                    Case 1, 2
                                        Dim SideViewLoc As Point
                                        ' Side views anchor the popup in PictureBox1 pixels at the
                                        ' right edge of the left side box, 20 pixels down.
                                        SideViewLoc = New Point(PictureBoxSideLeft.Width, 20)
                                        SideViewLoc = PictureBox1.PointToClient(PictureBoxSideLeft.PointToScreen(SideViewLoc))
                                        cx = SideViewLoc.X
                                        cy = SideViewLoc.Y
                                    ' In the main view, the popup starts at the press point
                                    ' converted to PictureBox1 pixels.
                                    Case Else
                                        ConvertDrawingScaleToPixels((m_BufferGraphics), PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, CSng(MouseDownX), CSng(MouseDownY), Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, cx, cy)
                                End Select
                                ' With a modifier held, FindObject tries to pick an object. When
                                ' exitflag comes back True, it is reset so the next FindObject
                                ' call starts clear, and the popup opens at the press point. Code
                                ' 1 replaces the found row with GetFigureNumber's result when that
                                ' is positive.
                                If MouseDownShift > 0 Then
                                    FindObject(13, 19, exitflag)
                                    If Not exitflag Then
                                        If MouseDownShift = 1 Then
                                            Dim KnownFigureObjectExists As Integer
                                            GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, KnownFigureObjectExists)
                                            If KnownFigureObjectExists > 0 Then FoundObjectRow = KnownFigureObjectExists
                                        End If
                                        dragflag = 2
                                        ' DrawingToolbarButtonClickSub can overwrite
                                        ' FoundObjectRow, so the row is saved and restored around
                                        ' the call.
                                        If MasterCol > 1 Then
                                            Dim TFOR As Integer
                                            TFOR = FoundObjectRow
                                            DrawingToolbarButtonClickSub("PopUpToolBarFreehandEdit")
                                            FoundObjectRow = TFOR
                                        End If
                                        SetHighlightObject(FoundObjectRow)
                                        ' Once an object is found, the popup moves to that
                                        ' object's bx2/by2 point converted to pixels.
                                        ConvertDrawingScaleToPixels((m_BufferGraphics), PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).bx2, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).by2, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, cx, cy)
                                        TotalRefresh()
                                        If Not PopupToolbarEditObject.Checked And HighlightObject > 0 Then SetUpEditObjectDGV(FoundObjectRow)
                                    Else
                                        exitflag = False
                                    End If
                                End If
                                ' The PictureBox1 pixel position is shifted by the box's Left and
                                ' Top before it becomes the popup toolbar's location.
                                cx = cx + PictureBox1.Left
                                cy = cy + PictureBox1.Top
                                PopUpToolBar.Location = New Point(CInt(cx), CInt(cy))
                                CancelPopupMenu = False
                                DrawPopupToolbar()
                                PopUpToolBar.Visible = True
                                PopUpToolBar.BringToFront()
                        End Select
                    End If
                    SetupCursor()
                    ' Clears the button-held state that the press set to 2.
                    MouseUpDown = 0
                Else
                    ' Normal release: ortho is applied against the start point, the release is
                    ' recorded, and copies of cx/cy/cz are passed, because the parentheses stop
                    ' MouseMasterUp from changing the locals.
                    If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn Then MakeOrtho(CursorX, CursorY, CursorZ, StartMouseDownX, StartMouseDownY, StartMouseDownZ)
                    MouseUpShift = GetMouseKey(TheseModifierKeys)
                    MouseUpX = cx
                    MouseUpY = cy
                    MouseUpZ = cz
                    MouseMasterUp(ViewType, (cx), (cy), (cz))
                End If
            Case Else
                ' Press: the modifier code and time are stored first, because both MouseMasterDown
                ' and the later release tests read them.
                MouseDownShift = GetMouseKey(TheseModifierKeys)
                MouseDownTime = CSng(VB.DateAndTime.Timer)
                ' A middle or right press only records the point and sets MouseUpDown to 2; all of
                ' its work happens on move and release.
                If eButton = MouseButtons.Middle Or eButton = MouseButtons.Right Then
                    MouseDownX = CursorX
                    MouseDownY = CursorY
                    MouseDownZ = CursorZ
                    MouseUpDown = 2
                Else
                    If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn Then
                        ' The first left press with ortho on sets orthostep to 1 without
                        ' constraining anything; later presses are constrained to the previous
                        ' start point.
                        If orthostep > 0 Then
                            MakeOrtho(CursorX, CursorY, CursorZ, StartMouseDownX, StartMouseDownY, StartMouseDownZ)
                        Else
                            orthostep = 1
                        End If
                    End If
                    MouseMasterDown(ViewType, eButton, cx, cy, cz)
                End If
        End Select
' All paths end here, and the coordinate readout is updated unless Talrarel.RunRail is set.
Bye:
        If Not Talrarel.RunRail Then DrawCursorCoordinates(CursorX, CursorY, CursorZ)
        Exit Sub
' Error handler for the trapping set at the top: it beeps, then continues after the failing
' statement.
CheckForErrorError:
        Beep()
        Resume Next
    End Sub
    ''' <summary>
    ''' Handles a press other than middle or right. It closes open editors, starts a handle drag
    ''' when a handle is hit, sets AutoTrim from Ctrl and the toolbar button, and for the left
    ''' button records the press points, optionally finds an object, and calls MasterControl(False).
    ''' </summary>
    Private Sub MouseMasterDown(ByVal ViewType As Integer, ByVal eButton As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single)
        If onerrflag Then On Error Resume Next
        ' Focuses the view that was pressed so its later keyboard and wheel input goes to it.
        MouseDownViewType = ViewType
        MouseMoveFlag = 0
        Select Case ViewType
            Case 1 : PictureBoxSideLeft.Focus()
            Case 2 : PictureBoxSideRight.Focus()
            Case Else : PictureBox1.Focus()
        End Select
        ' An open text editor is closed first. If its object changed (TextToolbarObjectChanged =
        ' 1), the row is kept across HideEditTextToolbar and highlighted again, and the press does
        ' nothing else.
        If EditTextTb.Visible Then
            Dim xRestartRow As Integer
            Dim xstartTextToolbarObjectChanged As Integer
            If TextToolbarObjectChanged = 1 Then
                xRestartRow = DragObjectRow
                xstartTextToolbarObjectChanged = TextToolbarObjectChanged
            End If
            HideEditTextToolbar()
            If xstartTextToolbarObjectChanged = 1 Then
                DragObjectRow = xRestartRow
                SetHighlightObject(DragObjectRow)
                Exit Sub
            End If
        End If
        If PopUpToolBar.Visible Then PopUpToolBar.Visible = False
        ' When an object is selected for dragging, a press on one of its handles starts a handle
        ' drag (dragflag 3, MouseUpDown 1), which MouseMasterMove then carries out; everything
        ' below is skipped.
        If dragflag > 0 And DragObjectRow > 0 Then
            Dim handlesize As Single
            handlesize = GetHandleSize(CurrentDrawingIndex)
            CheckHandleHit(CSng(x), CSng(y), PicDragged, HandleArray, handlesize)
            If PicDragged > 0 Then
                DragType = 1 : DragButton = MouseDownShift : dragflag = 3 : MouseUpDown = 1
                Exit Sub
            End If
        End If
        If AutoTrimToolStripButton1.Checked Then
            If MouseDownShift = 2 Or MouseDownShift = 6 Then
                AutoTrim = False
            Else
                AutoTrim = True
            End If
        Else
            If MouseDownShift = 2 Or MouseDownShift = 6 Then
                AutoTrim = True
            Else
                AutoTrim = False
            End If
        End If
        ' AutoTrimState holds the hint for what Ctrl would do next, so it reads the opposite of
        ' the current AutoTrim.
        If AutoTrim Then
            Talrarel.AutoTrimState = " (Ctrl+ Cancel AutoTrim)"
        Else
            Talrarel.AutoTrimState = " (Ctrl+ AutoTrim)"
        End If
        Select Case eButton
            Case System.Windows.Forms.MouseButtons.Left
                MouseDownButton = 0
                MouseDownX = CursorX
                MouseDownY = CursorY
                MouseDownZ = CursorZ
                MouseUpDown = 1
                LastTerrainRowCol = New Point(0, 0)
                StartMouseDownX = CursorX
                StartMouseDownY = CursorY
                StartMouseDownZ = CursorZ
                ' For codes 1, 3, 5 and 7, FindObject picks an object, using a mode chosen by
                ' ToolSetup.GetFlag and enterflag. A True exitflag abandons the press; on the
                ' GetFlag 0 and 1 path it also clears MouseDownShift.
                Select Case MouseDownShift
                    Case 1, 3, 5, 7
                        Dim Waiting As Double
                        Waiting = VB.DateAndTime.Timer + 0.2
                        Select Case ToolSetup.GetFlag
                            Case 0, 1
                                If enterflag > 0 Then
                                    FindObject(4, 1, exitflag)
                                Else
                                    FindObject(21, 1, exitflag)
                                End If
                                If exitflag Then
                                    MouseDownShift = 0
                                    Exit Sub
                                End If
                                ' Copies MouseDownX/Y/Z into the start point again after the find.
                                StartMouseDownX = MouseDownX : StartMouseDownY = MouseDownY : StartMouseDownZ = MouseDownZ
                            Case 2
                                If enterflag = 0 Then
                                    FindObject(5, 1, exitflag)
                                    If exitflag Then Exit Sub
                                End If
                        End Select
                        If Talrarel.AutoFind = 0 Then
                            ' Busy-waits until 0.2 s after the press. The second test ends the
                            ' loop if Timer wraps past midnight and drops below the press time
                            ' (Waiting minus 0.2).
                            Do Until VB.DateAndTime.Timer >= Waiting Or VB.DateAndTime.Timer < Waiting - 0.2 : Loop
                        End If
                    ' Code 2 switches MasterCol from 1 to 5 or 15 to 101 and remembers the old
                    ' value. If it is already 101 it exits early, so oldMasterCol is not
                    ' overwritten.
                    Case 2
                        If MasterCol = 101 Then Exit Select
                        Select Case MasterCol
                            Case 1, 2, 3, 4, 5, 15
                                oldMasterCol = MasterCol
                                MasterCol = 101
                        End Select
                End Select
                ' The press is kept as the last press before MasterControl runs, and the view is
                ' then refreshed.
                LastMouseDownX = MouseDownX
                LastMouseDownY = MouseDownY
                LastMouseDownZ = MouseDownZ
                MasterControl(False)
                TotalRefresh()
            Case 3
                LastMouseDownX = MouseDownX
                LastMouseDownY = MouseDownY
                LastMouseDownZ = MouseDownZ
                MouseDownX = CursorX
                MouseDownY = CursorY
                MouseDownZ = CursorZ
            Case System.Windows.Forms.MouseButtons.Middle
                MouseDownButton = 2
            ' Other buttons take the x/y/z passed in rather than the snapped cursor, and MasterCol
            ' is cleared when MasterRow is 0.
            Case Else
                MouseDownX = x
                MouseDownY = y
                MouseDownZ = z
                MouseDownButton = 1
                If MasterRow = 0 Then MasterCol = 0
        End Select
    End Sub
    ''' <summary>
    ''' Runs only while this form is the foreground window. It shows the AutoFind preview, sets the
    ''' cursor shape over drag handles, carries out handle drags, and sets MouseMoveFlag when a held
    ''' button has moved far enough.
    ''' </summary>
    Private Sub MouseMasterMove(ByVal ViewType As Integer, ByVal theseModifierKeys As Integer)
        If onerrflag Then On Error Resume Next
        If GetForegroundWindow() <> Me.Handle Then Exit Sub
        If Talrarel.AutoFind > 0 Then
            If Not Talrarel.RunRail Then
                If ViewType = 0 Then DrawAutoFind(theseModifierKeys)
            End If
        End If
        ' With no button held, hovering over a selected object's handle changes the cursor. Handle
        ' numbers map to different shapes for DragObjectType 6 and 8 than for other types.
        If dragflag > 0 And DragObjectRow > 0 And MouseUpDown = 0 Then
            If ViewType = 0 Then
                Dim handlesize As Single
                handlesize = GetHandleSize(CurrentDrawingIndex)
                Dim tPicDragged As Integer
                CheckHandleHit(CSng(MouseMoveX), CSng(MouseMoveY), tPicDragged, HandleArray, handlesize)
                If tPicDragged > 0 Then
                    Select Case DragObjectType
                        Case 6, 8
                            Select Case tPicDragged
                                Case 21, 22 : System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.SizeNWSE
                                Case 20, 23 : System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.SizeNESW
                                Case 24, 25, 26, 27 : System.Windows.Forms.Cursor.Current = CRCursors.RotateCursor
                                Case 28 : System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.NoMove2D
                                Case Else : System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                            End Select
                        Case Else
                            Select Case tPicDragged
                                Case 20, 21 : System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.SizeAll
                                Case 22, 23 : System.Windows.Forms.Cursor.Current = CRCursors.RotateCursor
                                Case 24, 25 : System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.SizeNS
                                Case 26 : System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.NoMove2D
                                Case 27 : System.Windows.Forms.Cursor.Current = CRCursors.RadiusCursor
                                Case 28 : System.Windows.Forms.Cursor.Current = CRCursors.AngleRadiusCursor
                                Case Else : System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Arrow
                            End Select
                    End Select
                End If
            End If
        End If
        ' Static, so the last processed cursor position persists between moves and throttles the
        ' work done below.
        Static OldCursorX As Single, OldCursorY As Single, OldCursorZ As Single
        If MouseUpDown = 1 And dragflag = 3 And PicDragged > 0 Then
            Select Case PicDragged
                Case 0
                Case 1 To 98
                    ' A handle drag advances only after the cursor has moved more than CRScale/500
                    ' since the last step, so with CRScale 1000 that is more than 2 units.
                    If Math.Abs(OldCursorX - CursorX) + Math.Abs(OldCursorY - CursorY) + Math.Abs(OldCursorZ - CursorZ) > Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 500.0# Then
                        OldCursorX = CursorX : OldCursorY = CursorY : OldCursorZ = CursorZ
                        DragData.dragoverx = CursorX : DragData.dragovery = CursorY : DragData.dragoverz = CursorZ
                        MouseMoveFlag = 1
                        CommandDrag(False, 0, False, 0, 0)
                    End If
            End Select
        Else
            ' Otherwise the threshold is the active view's scale divided by 500. The cursor must
            ' be that far from the press point and also from the last processed position.
            Dim SizeFromPoints As Double
            SizeFromPoints = 500.0#
            Select Case ViewType
                Case 1
                    SizeFromPoints = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / SizeFromPoints
                Case 2
                    SizeFromPoints = Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / SizeFromPoints
                Case Else
                    SizeFromPoints = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / SizeFromPoints
            End Select
            If Math.Abs(MouseDownX - CursorX) + Math.Abs(MouseDownY - CursorY) + Math.Abs(MouseDownZ - CursorZ) > SizeFromPoints Then
                If Math.Abs(OldCursorX - CursorX) + Math.Abs(OldCursorY - CursorY) + Math.Abs(OldCursorZ - CursorZ) > SizeFromPoints Then
                    OldCursorX = CursorX : OldCursorY = CursorY : OldCursorZ = CursorZ
                    ' Below AutoFindStep 99, the first move past the threshold during a press sets
                    ' MouseMoveFlag, and later moves refresh the view; TracerType 8 also sets up
                    ' drag handles. At step 99 and above, refreshing also requires a positive
                    ' TracerType.
                    If ToolSetup.AutoFindStep < 99 Then
                        If MouseMoveFlag = 1 Then
                            TotalRefresh()
                        ElseIf MouseUpDown = 1 Then
                            MouseMoveFlag = 1
                            If ToolSetup.TracerType = 8 Then SetupDragHandles(Nothing)
                        End If
                    Else
                        If MouseMoveFlag = 1 And ToolSetup.TracerType > 0 Then
                            TotalRefresh()
                        ElseIf MouseUpDown = 1 Then
                            MouseMoveFlag = 1
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Main-view move: ViewType 0, z 0, pixels converted. ModifierKeys is read late-bound from the
    ''' sender, which Option Strict Off permits.
    ''' </summary>
    Private Sub PictureBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseMove
        If onerrflag Then On Error Resume Next
        MouseMaster(1, 0, e.X, e.Y, 0, e.Button, (sender.ModifierKeys), True)
    End Sub
    ''' <summary>
    ''' Main-view release, fed to the dispatcher the same way as a move but with EventType 2.
    ''' </summary>
    Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        If onerrflag Then On Error Resume Next
        MouseMaster(2, 0, e.X, e.Y, 0, e.Button, (sender.ModifierKeys), True)
    End Sub
End Class
