' Runs several interactive editing and circle commands, each as a step machine keyed on
' ToolSetup.CommandStep that the caller re-enters once per user pick. Step 0 sets the tool name,
' instruction, cursor and auto-find mode and advances to step 1. Later steps read the picked
' object or point from shared globals (FoundObjectRow, foundpointx, CursorX and the like), keep
' what they need in module-level variables, and advance the step. A miss or a rejected pick
' usually returns without changing the step, so the user simply picks again. The final step saves
' through SaveObject or SaveUndoAction, repaints the changed screen boxes and sets ResetFlag.
' FilletLineLine is called directly rather than stepped: it builds an arc between two lines and,
' when AutoTrim is set, trims both lines to the arc's ends.
Option Strict Off
Option Explicit On


Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Partial Module Commands_A_D

    ''' <summary>
    ''' Aligns an object or a whole figure by three picks: a source end point (step 1), a
    ''' destination end point (step 2) and a direction point (step 3, which moves it). With
    ''' AlignType 3, step 0 skips the tool setup and records the current found point as the source,
    ''' leaving CommandStep unchanged.
    ''' </summary>
    Public Sub CommandAlign(ByRef ResetFlag As Boolean, ByRef AlignType As Integer, ByRef SetHighlightObjectRow As Integer)
        Dim snapflag As Integer
        Dim sourcecolx As Integer
        Dim cmd As String
        Dim box1 As BoxType

        Select Case ToolSetup.CommandStep

            Case 0 'Initiate drag, RightMouseClick
                ' Cleared on every start so that a figure from an earlier run is not moved; a
                ' nonzero value later means the whole figure is aligned rather than the single
                ' picked object.
                FirstFigureRow = 0
                If AlignType = 3 Then
                    findflag = 0
                    firstfoundrow = FoundObjectRow
                    firstfoundobject = FoundObjectType
                    firstx1 = foundpointx
                    firsty1 = foundpointy
                    firstz1 = foundpointz
                    FirstFigureRow = FigNumber
                Else
                    ToolSetup.ToolName = "Edit: Align"
                    ToolSetup.CommandStep = 1
                    ToolSetup.GetFlag = False
                    ToolSetup.DimensionStyle = 0
                    ToolSetup.DefaultCursor = 1
                    ToolSetup.Instruction = "1. Select the Alignment End Point on a Line, Circle, or Spiral"
                    findflag = 18
                    ToolSetup.AutoFindStep = findflag
                End If

            Case 1 'Select the first object

                ' enterflag 0 is a normal pick. A value of 1 means the user asked to pick an end
                ' point: it becomes 2 and the call returns, so the next click is searched with
                ' FindObject while the step stays the same.
                If enterflag = 0 Then

                    FindObject(18, 1, exitflag)
                    If exitflag Then Exit Sub

                    ' GetFigureNumber writes the row of any figure containing the pick into
                    ' sourcecolx. The figure is used only when Shift was not held; with Shift, the
                    ' single object is aligned.
                    Call GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, sourcecolx)
                    If sourcecolx > 0 And MouseDownShift = 0 Then
                        FirstFigureRow = sourcecolx
                    End If

                    StartMouseDownX = foundpointx
                    StartMouseDownY = foundpointy
                    StartMouseDownZ = foundpointz

                Else
                    If enterflag = 1 Then    'An Endpoint line is being selected
                        enterflag = 2
                        ToolSetup.CommandStep = 1
                        ToolSetup.Instruction = "Select the End Point of the Object"
                        Exit Sub
                    End If
                    FindObject(18, 1, exitflag)
                    If exitflag Then Exit Sub
                End If

                ' Object types 4 and 5 are refused with a beep, and CommandStep stays at 1 so the
                ' user can pick again.
                Select Case FoundObjectType
                    Case 4, 5
                        Beep()
                        ToolSetup.Instruction = "You must Select a Line, Circle, Spiral, Picture, or Figure try again."
                        Exit Sub
                    Case Else
                        ' The source row, type and point stored here are the anchor that
                        ' AlignObjects brings onto the destination point in step 3.
                        findflag = 0
                        firstfoundrow = FoundObjectRow
                        firstfoundobject = FoundObjectType
                        firstx1 = foundpointx
                        firsty1 = foundpointy
                        firstz1 = foundpointz

                        ' A figure row takes precedence, so dragging moves the whole figure when
                        ' one was found.
                        If FirstFigureRow > 0 Then
                            DragObjectRow = FirstFigureRow
                        Else
                            DragObjectRow = FoundObjectRow
                        End If

                        ToolSetup.CommandStep = 2
                        enterflag = 0
                        ToolSetup.Instruction = "2. Select the Destination OBJECT End Point"
                        endpointflag = 0
                        ToolSetup.FoundObject1 = FoundObjectRow
                        ToolSetup.TracerType = 28
                        ToolSetup.FoundObject1 = FoundObjectRow
                        FirstTracer = 0
                End Select

            Case 2 'Select the second object

                If enterflag = 0 Then
                    FindObject(18, 1, exitflag)
                    If exitflag Then Exit Sub
                Else
                    If enterflag = 1 Then    'An Endpoint line is being selected
                        enterflag = 2
                        snapflag = 1
                        ToolSetup.CommandStep = 2
                        ToolSetup.Instruction = "Select the End Point of the Object"
                        Exit Sub
                    End If
                    FindObject(18, 1, exitflag)
                    If exitflag Then Exit Sub
                End If

                ' The same type check as in step 1; on refusal CommandStep stays at 2.
                Select Case FoundObjectType
                    Case 4, 5
                        Beep()
                        ToolSetup.Instruction = "You must Select a Line, Circle or Spiral, try again."
                        Exit Sub
                    Case Else
                        ToolSetup.CommandStep = 3
                        ToolSetup.TracerType = 20
                        ToolSetup.Instruction = "3. Select the Direction of the Object"
                        findflag = 0
                        ToolSetup.AutoFindStep = findflag
                        secondfoundrow = FoundObjectRow

                        ' The cursor is reflected through the found end point, away from the raw
                        ' click. For example, foundpointx 10 and FindMouseDownX 8 give CursorX 12,
                        ' so the pointer starts on the far side of the destination and already
                        ' gives a direction for step 3.
                        CursorX = foundpointx + (foundpointx - FindMouseDownX)
                        CursorY = foundpointy + (foundpointy - FindMouseDownY)
                        CursorZ = foundpointz + (foundpointz - FindMouseDownZ)

                        SetMousePointerPosition(CursorX, CursorY)

                End Select

            Case 3 'Drag the object and select the location

                ' The figure or object is drawn into the back buffer, and its box is taken before
                ' AlignObjects moves it, so box1 covers the old position that must be repainted
                ' afterward.
                Cursor.Current = Cursors.WaitCursor

                If FirstFigureRow > 0 Then
                    'Box around the second object
                    Call GetObjectBox(0, CurrentDrawingIndex, box1, FirstFigureRow)
                    cmd = "Figure Align"
                    Dim PenFigure As New Pen(Color.Black)
                    DrawFigure(0, CurrentDrawingIndex, 0, FirstFigureRow, m_BufferGraphics, PenFigure, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                    PenFigure.Dispose()
                Else
                    'Box around the second object
                    Call GetObjectBox(0, CurrentDrawingIndex, box1, firstfoundrow)
                    cmd = "Object Align"
                    Call DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, firstfoundrow, False, 1)
                End If

                ' The undo entry is recorded before AlignObjects changes any rows, and it is named
                ' after whether a figure or a single object is being moved.
                Call SaveUndoAction(cmd)
                Using g As Graphics = FormMain.PictureBox1.CreateGraphics()
                    ' CursorX and CursorY give the chosen direction. The destination comes from
                    ' secondfoundrow and the step-3 found point, the source from firstfoundrow and
                    ' firstx1..firstz1, and a FirstFigureRow of 0 means a single object. The Using
                    ' block disposes of the screen Graphics afterward.
                    AlignObjects(g, True, CursorX, CursorY, secondfoundrow, foundpointx, foundpointy, foundpointz, firstfoundrow, firstx1, firsty1, firstz1, FirstFigureRow)
                End Using

                ' Repaints the old extent first, then the new position of the figure or object,
                ' which also becomes the highlighted row.
                DrawWindowMultiple(box1, True, True)

                If FirstFigureRow > 0 Then
                    DrawObjectWindowMultiple(CurrentDrawingIndex, FirstFigureRow)
                    SetHighlightObjectRow = FirstFigureRow
                Else
                    DrawObjectWindowMultiple(CurrentDrawingIndex, firstfoundrow)
                    SetHighlightObjectRow = firstfoundrow
                End If
                ' Marks the drawing as modified and flags its 3D view as changed for this drawing
                ' index.
                Drawings(CurrentDrawingIndex).SaveFlag = True
                Talrarel.View3dChanged(CurrentDrawingIndex) = True
                ResetFlag = True
                Cursor.Current = Cursors.Default

        End Select

    End Sub

    ''' <summary>
    ''' Copies the picked object's Style and layer into the drawing's current DrawScreen settings,
    ''' then calls SetupLayersStyles for that drawing. The command needs only one pick after setup.
    ''' </summary>
    Public Sub CommandClone(ByRef ResetFlag As Boolean)
        Select Case ToolSetup.CommandStep

            Case 0 'Initiate drag the TC point
                ToolSetup.ToolName = "Edit: Clone Properties"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = False
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Object to Clone Properties (Shift+Ctrl+ to cancel Figure select)."

            Case 1 'Select the objects to drag
                Dim FigureArray() As Integer

                ' enterflag 1 is consumed and the FoundObjectRow already set is used without a new
                ' search. Otherwise FindObject searches, and a miss (row 0) returns with the step
                ' still at 1.
                If enterflag = 1 Then enterflag = 0 Else FindObject(13, 9, exitflag)
                If exitflag Or FoundObjectRow = 0 Then Exit Sub

                ' For a kc 6 row, the properties come from its first member instead.
                ' FigureArray(0) holds the member count, as the loop in CommandChange shows, so an
                ' empty figure ends the call with nothing copied.
                If Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc = 6 Then
                    ReDim FigureArray(0)
                    Call GetFigureObjects(0, CurrentDrawingIndex, FoundObjectRow, FigureArray)
                    If FigureArray(0) <= 0 Then Exit Sub
                    FoundObjectRow = FigureArray(1)
                End If

                Drawings(CurrentDrawingIndex).DrawScreen.Style = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).Style
                Drawings(CurrentDrawingIndex).DrawScreen.Layer = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).layer
                SetupLayersStyles(CurrentDrawingIndex)

                ResetFlag = True

        End Select

    End Sub

    ''' <summary>
    ''' Applies the current properties to a picked object or to every member of its figure; a click
    ''' that finds nothing starts a fence selection instead.
    ''' </summary>
    Public Sub CommandChange(ByRef ResetFlag As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObjectRow As Integer)

        Dim objectrow1 As Integer, i As Integer, FigureRow As Integer

        Dim FigureArray() As Integer
        Select Case ToolSetup.CommandStep

            Case 0 'Initiate 
                ToolSetup.ToolName = "Edit: Change Properties"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = False
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Object to Change (Shift+Ctrl+ to cancel Figure select)."
                ToolSetup.AutoFindStep = 13

            Case 1 'Select the object

                If enterflag = 1 Then enterflag = 0 Else FindObject(13, 9, exitflag)
                ' On a miss, the cursor position becomes the first fence corner in zoomx1..zoomz1.
                ' MasterCol is saved in oldMasterCol before being set to 101, fenceflag is raised,
                ' and CommandStep stays at 1.
                If exitflag Or FoundObjectRow = 0 Then
                    ToolSetup.TracerType = 1
                    zoomx1 = CursorX
                    zoomy1 = CursorY
                    zoomz1 = CursorZ
                    exitflag = False
                    MouseUpDown = 1
                    ToolSetup.Instruction = "Select the opposite corner of the fence (Right Mouse Button to Cancel)"
                    oldMasterCol = MasterCol
                    MasterCol = 101
                    fenceflag = 1

                    Exit Sub
                End If

                ' The figure row is the containing figure's row, or the picked row itself when
                ' that row is kc 6 and belongs to no other figure.
                Call GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, FigureRow)
                If FigureRow = 0 And Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc = 6 Then
                    FigureRow = FoundObjectRow
                End If

                ' For a figure, one undo entry covers the whole change, and each member is saved
                ' with no undo entry of its own (False, ""), so one undo reverts every member.
                ' Holding Shift limits the change to the single object, which carries its own
                ' "Change Properties" undo entry.
                If FigureRow > 0 And MouseDownShift = 0 Then
                    SaveUndoAction("Change Figure Properties")
                    ReDim FigureArray(0)
                    Call GetFigureObjects(0, CurrentDrawingIndex, FigureRow, FigureArray)
                    For i = 1 To FigureArray(0)
                        objectrow1 = FigureArray(i)
                        SaveObject(Drawings(CurrentDrawingIndex).ObjectArray(objectrow1), 2, objectrow1, False, "", False, CurrentDrawingIndex)
                    Next i
                    DrawNewPosition = FigureRow

                Else

                    SaveObject(Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow), 2, FoundObjectRow, True, "Change Properties", False, CurrentDrawingIndex)
                    DrawNewPosition = FoundObjectRow
                End If
                ' DrawNewPosition is the figure row or the object row, and it is returned to the
                ' caller as the highlight too.
                SetHighlightObjectRow = DrawNewPosition

                ResetFlag = True
        End Select

    End Sub

    ''' <summary>
    ''' Builds an arc from three picks: the radius (center) point, the point on curve (PC), and the
    ''' tangent point handled by SetPT.
    ''' </summary>
    Public Sub CircleRadiusToPC(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        Select Case ToolSetup.CommandStep

            Case 0
                ToolSetup.ToolName = "Circle: Radius to PC"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 4
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Radius Point, <Shift>+ to Get End."
                ToolSetup.AutoFindStep = 66

            Case 1
                ' Shared pattern for each step: enterflag 1 becomes 2 and waits for an end-point
                ' click; 2 snaps through FindObject mode 4 and, on failure, returns at the same
                ' step; 0 uses CursorX/Y/Z as it is.
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                End If

                If enterflag = 2 Then    'They are inputting a point
                    FindObject(4, 1, exitflag)
                    If exitflag Then Exit Sub
                    enterflag = 0
                End If

                ToolSetup.Instruction = "2. Select the Circular Arc Point on Curve (PC)."
                ToolSetup.CommandStep = 2
                ToolSetup.TracerType = 5
                ' All three points start at the picked center, since step 2 treats x3/y3 as the
                ' center. The 0.001 values keep the radius and angles nonzero until real picks
                ' replace them.
                With c
                    .x1 = CursorX
                    .y1 = CursorY
                    .z1 = CursorZ
                    .x2 = .x1
                    .y2 = .y1
                    .z2 = .z1
                    .x3 = .x1
                    .y3 = .y1
                    .z3 = .z1
                    .radius = 0.001
                    .betapc = 0.001
                    .betapt = 0.001

                End With

            Case 2
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                End If

                If enterflag = 2 Then    'They are inputting a point
                    FindObject(4, 1, exitflag)
                    If exitflag Then Exit Sub
                    enterflag = 0
                End If

                With c
                    .x1 = CursorX
                    .y1 = CursorY
                    .z1 = CursorZ
                    ' With a fixed radius, the PC is moved along the line from the center toward
                    ' the cursor to that distance. For example, center (0,0), cursor (3,4) and
                    ' radius 10 give d1 = 5 and a PC of (6,8). Otherwise the radius is the planar
                    ' distance to the cursor, and z plays no part.
                    If SetDimension.CircleRadius.OnOff Then
                        .radius = SetDimension.CircleRadius.Value
                        Dim dx1 As Single = CheckZero(CursorX - .x3)
                        Dim dy1 As Single = CheckZero(CursorY - .y3)
                        Dim d1 As Single = Math.Sqrt(dx1 * dx1 + dy1 * dy1)
                        .x1 = .x3 + (dx1 * .radius) / d1
                        .y1 = .y3 + (dy1 * .radius) / d1
                    Else
                        .radius = Math.Sqrt((.x3 - CursorX) ^ 2 + (.y3 - CursorY) ^ 2)
                    End If
                    ' betapc is taken from the final PC position, so in fixed-radius mode it uses
                    ' the adjusted point rather than the raw cursor.
                    CalcCircleAngle(.x1, .y1, .x3, .y3, .betapc)
                    If SetDimension.CircleAngle.OnOff Then
                        ToolSetup.Instruction = "3. Select the Direction of the Circular Arc"
                    Else
                        ToolSetup.Instruction = "3. Select the Circular Arc Point on Tangent (PT)."
                    End If

                    ' Moves the pointer onto the PC so the step-3 tracer starts from the arc's
                    ' start.
                    SetMousePointerPosition(.x1, .y1)
                End With
                ToolSetup.CommandStep = 3
                FirstTracer = 0
                ToolSetup.TracerType = 6


            Case 3
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                End If

                If enterflag = 2 Then    'They are inputting a point
                    FindObject(4, 1, exitflag)
                    If exitflag Then Exit Sub
                    enterflag = 0
                End If

                ' CommandStep is not advanced here; finishing the command and any highlight come
                ' through SetPT's ResetFlag and SetHighlightObject2 arguments.
                Call SetPT(c, ResetFlag, 0, SetHighlightObject2)

        End Select

    End Sub

    ''' <summary>
    ''' Creates a full circle. With a fixed radius, step 1 falls through past End Select and saves
    ''' immediately; otherwise step 2 measures the radius from a point on the circumference.
    ''' </summary>
    Public Sub CircleFull(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Circle: Full"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 5
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the RADIUS POINT, , <Shift>+ to Get End."
                ToolSetup.AutoFindStep = 66
                ' Needed because the code after End Select would otherwise build and save a circle
                ' at step 0.
                Exit Sub

            Case 1
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                End If

                If enterflag = 2 Then    'They are inputting a point
                    FindObject(4, 1, exitflag)
                    If exitflag Then Exit Sub
                    enterflag = 0
                End If

                With c
                    .x1 = CursorX
                    .y1 = CursorY
                    .z1 = CursorZ
                    .x2 = .x1
                    .y2 = .y1
                    .z2 = .z1
                    .x3 = .x1
                    .y3 = .y1
                    .z3 = .z1
                    .radius = 0.001
                    .betapc = 0.001
                    .betapt = 0.001
                End With
                ' In fixed-radius mode there is no Exit Sub, so control reaches the shared
                ' finishing code below with x3/y3 as the center.
                If SetDimension.CircleRadius.OnOff Then
                    c.radius = SetDimension.CircleRadius.Value
                Else
                    ToolSetup.Instruction = "2. Select a POINT on the Circle Circumference"
                    ToolSetup.CommandStep = 2
                    ToolSetup.TracerType = 5
                    ToolSetup.GetFlag = 1
                    enterflag = 0
                    Exit Sub
                End If

            Case 2
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                End If

                If enterflag = 2 Then    'They are inputting a point
                    FindObject(4, 1, exitflag)
                    If exitflag Then Exit Sub
                    enterflag = 0
                End If

                With c

                    ' Planar distance from center to pick: center (1,1) and pick (4,5) give a
                    ' radius of 5.
                    .radius = Math.Sqrt((.x3 - CursorX) ^ 2 + (.y3 - CursorY) ^ 2)
                End With

            ' Any other step returns, so the save below runs only after step 1 or step 2.
            Case Else
                Exit Sub
        End Select
        ' Angles 0 and TWOPI span one full turn. The end points are computed from them, z is
        ' forced to 0 whatever was picked, and kc 2 is the same kind that CircleReverse accepts.
        With c
            .betapc = 0
            .betapt = TWOPI
            CalcCircleCoords(.x3, .y3, .radius, .betapc, .x1, .y1)
            CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
            .z1 = 0
            .z2 = 0
            .kc = 2
        End With
        Call SaveObject(c, 0, SetHighlightObject2, True, "Create Full Circle", True, CurrentDrawingIndex)
        ResetFlag = True


    End Sub

    ''' <summary>
    ''' Reverses a picked arc in place with a single pick.
    ''' </summary>
    Public Sub CircleReverse(ByRef ResetFlag As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObject2 As Integer)
        Dim box1 As BoxType

        Dim object0 As ObjectType
        Select Case ToolSetup.CommandStep

            Case 0 'Initiate 
                ToolSetup.ToolName = "Circle: Reverse"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = False
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.AutoFindStep = 2
                ToolSetup.Instruction = "1. Select the Circular Arc to be Reversed"
                findflag = 2

            Case 1 'Select the object
                ' Unlike the other commands, a miss here ends the command through ResetFlag rather
                ' than waiting for another pick.
                If enterflag = 1 Then
                    enterflag = 0
                Else
                    FindObject(2, 1, exitflag)
                    If exitflag Then
                        ResetFlag = True
                        Exit Sub
                    End If
                End If
                ' Rows that are not kc 2 are ignored silently, and the step stays at 1.
                If Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc <> 2 Then Exit Sub
                ' The old arc is drawn and its box captured before the change so that the box can
                ' be repainted after the save.
                DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FoundObjectRow, False, 1)
                GetObjectBox(0, CurrentDrawingIndex, box1, FoundObjectRow)

                ' A copy is reversed by ArcReverse and then saved back into the same row with mode
                ' 1, along with its own "Reverse Arc" undo entry.
                object0 = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                MouseDownShift = 4
                ArcReverse(object0)

                SaveObject(object0, 1, FoundObjectRow, True, "Reverse Arc", False, CurrentDrawingIndex)

                DrawWindowMultiple(box1, True, True)
                DrawNewPosition = FoundObjectRow
                ResetFlag = True
                SetHighlightObject2 = FoundObjectRow

        End Select

    End Sub


    ''' <summary>
    ''' Builds the arc between the two line rows: when endpointflag is 1 it is consumed and Fillet2
    ''' uses the two given points, otherwise Fillet is used. The arc is forced to kc 2, and its new
    ''' row comes back in newobjectrow.
    ''' </summary>
    Public Sub FilletLineLine(ByVal obect1row As Integer, ByVal obect2row As Integer, _
   ByVal filletx1 As Single, ByVal fillety1 As Single, ByVal filletx2 As Single, ByVal fillety2 As Single, ByRef newobjectrow As Integer)

        Dim fillet1rad As Single

        Dim slope1 As Single, inter2 As Single
        Dim filletpoint As Single, slope3 As Single
        Dim deltaInt As Single
        Dim slopex As Single, slope0 As Single
        Dim box1 As BoxType, box2 As BoxType
        Dim s1 As Single
        Dim newobject As ObjectType
        Dim funcstat As Integer

        If endpointflag = 1 Then
            endpointflag = 0
            Call Fillet2(True, filletx1, fillety1, filletx2, fillety2, c, obect1row, obect2row, funcstat)
        Else
            Call Fillet(c, obect1row, obect2row, funcstat)
        End If
        With c
            .kc = 2
        End With

        ' Now, if you so desire to trim the lines

        If AutoTrim Then
            ' With AutoTrim, one undo entry covers the arc and both trims, so the arc itself is
            ' saved without a separate entry; without AutoTrim the arc's save carries its own
            ' entry.
            Call SaveUndoAction("Arc Between Tangents")
            SaveObject(c, 0, newobjectrow, False, "", True, CurrentDrawingIndex)

            ' Both lines are drawn and their boxes taken before trimming, so the old extents can
            ' be repainted afterward.
            DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, obect1row, False, 1)
            DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, obect2row, False, 1)
            ' Slopes are clamped to plus or minus s1 so that near-vertical lines compare by size.
            ' Horizontal lines (y difference under 0.00001) and tiny slopes are snapped to 0.
            s1 = 9999999
            GetObjectBox(0, CurrentDrawingIndex, box1, obect1row)
            GetObjectBox(0, CurrentDrawingIndex, box2, obect2row)

            l = Drawings(CurrentDrawingIndex).ObjectArray(obect2row)

            Call CalcLine(l.x1, l.y1, l.z1, l.x2, l.y2, l.z2, slope0, inter2, fillet1rad, filletpoint, slope3)
            slopex = slope0

            If Math.Abs(l.y1 - l.y2) < 0.00001 Then slopex = 0 Else If Math.Abs(slopex) < 0.00001 Then slopex = 0
            If Math.Abs(slopex) > s1 Then slopex = Math.Sign(slopex) * s1
            l = Drawings(CurrentDrawingIndex).ObjectArray(obect1row)

            Call CalcLine(l.x1, l.y1, l.z1, l.x2, l.y2, l.z2, slope0, inter2, fillet1rad, filletpoint, slope3)
            slope1 = slope0
            If Math.Abs(l.y1 - l.y2) < 0.00001 Then slope1 = 0 Else If Math.Abs(slope1) < 0.00001 Then slope1 = 0
            If Math.Abs(slope1) > s1 Then slope1 = Math.Sign(slope1) * s1
            If Math.Abs(slope1 - slopex) < 0.001 Then

            End If
            Call CalcLine(l.x1, l.y1, l.z1, c.x1, c.y1, c.z1, slope0, inter2, fillet1rad, filletpoint, slope3)
            If Math.Abs(slope0) > s1 Then slope0 = Math.Sign(slope0) * s1
            If Math.Abs(l.y1 - c.y1) < 0.00001 Then slope0 = 0 Else If Math.Abs(slope0) < 0.00001 Then slope0 = 0

            ' If both slopes are steep, the tolerance widens from 0.005 to 10 because large slopes
            ' swing widely for small moves; beyond 99999 both count as vertical and match
            ' outright.
            If Math.Abs(slope1) > 9999 And Math.Abs(slope0) > 9999 Then deltaInt = 10 Else deltaInt = 0.005
            If Math.Abs(slope1) > 99999 And Math.Abs(slope0) > 99999 Then

                newobject = Drawings(CurrentDrawingIndex).ObjectArray(obect1row)
                Call TrimLine(newobject, obect1row, newobjectrow, c.x1, c.y1)
                SaveObject(newobject, 1, obect1row, False, "", True, CurrentDrawingIndex)
                newobject = Drawings(CurrentDrawingIndex).ObjectArray(obect2row)
                Call TrimLine(newobject, obect2row, newobjectrow, c.x2, c.y2)
                SaveObject(newobject, 1, obect2row, False, "", True, CurrentDrawingIndex)
            Else
                If Math.Abs(slope1 - slope0) < deltaInt Then

                    newobject = Drawings(CurrentDrawingIndex).ObjectArray(obect1row)
                    Call TrimLine(newobject, obect1row, newobjectrow, c.x1, c.y1)
                    SaveObject(newobject, 1, obect1row, False, "", True, CurrentDrawingIndex)
                    newobject = Drawings(CurrentDrawingIndex).ObjectArray(obect2row)
                    Call TrimLine(newobject, obect2row, newobjectrow, c.x2, c.y2)
                    SaveObject(newobject, 1, obect2row, False, "", True, CurrentDrawingIndex)
                Else
                    newobject = Drawings(CurrentDrawingIndex).ObjectArray(obect2row)
                    Call TrimLine(newobject, obect2row, newobjectrow, c.x1, c.y1)
                    SaveObject(newobject, 1, obect2row, False, "", True, CurrentDrawingIndex)
                    newobject = Drawings(CurrentDrawingIndex).ObjectArray(obect1row)
                    Call TrimLine(newobject, obect1row, newobjectrow, c.x2, c.y2)
                    SaveObject(newobject, 1, obect1row, False, "", True, CurrentDrawingIndex)
                End If
            End If
            ' Repaints both lines' old extents, then the new arc's box, passing True as the last
            ' argument only on that final repaint.
            DrawWindowMultiple(box1, True, False)
            DrawWindowMultiple(box2, True, False)
            GetObjectBox(0, CurrentDrawingIndex, box1, newobjectrow)
            DrawWindowMultiple(box1, True, True)
        Else
            Call SaveObject(c, 0, newobjectrow, True, "Arc Between Tangents", True, CurrentDrawingIndex)

        End If

    End Sub

End Module
