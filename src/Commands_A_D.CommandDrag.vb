' Runs the edit/drag tool as a step machine driven by the module-level dragflag, doing one step
' per call as mouse events arrive. Step 0 sets up the tool and clears the drag state. Step 1 picks
' an object, by click or by a two-corner fence, fills DragData with a snapshot of it and its
' rotation point, and normally advances to 3. Step 3 follows the cursor with the drag handles, and
' step 4 commits a move (DragType 0) or a handle edit (DragType 1), redraws and returns to 1.
' Steps 5, 7, 9, 11 and 12 handle alignment and rotation-point changes. Scratch rows 0 and 1 of
' ObjectArray are shared with the rest of the drawing, and the ByRef parameters tell the caller
' which row to reset, save, draw and highlight.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Partial Module Commands_A_D

    Private an As Integer

    '**********************************************************************
    '   CommandDrag
    '   Purpose:    Drag tool processing.
    '   Calls: DragHandles
    '***********************************************************************
    Sub CommandDrag(ByRef ResetFlag As Boolean, ByRef SaveOldPosition As Integer, ByRef DrawOldPosition As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObjectRow As Integer)

        ' foundrow is the row passed to GetFigureRotationPoint at the end of step 1, and k serves
        ' first as a saved row number and later as the mouse-up shift code in step 4.
        Dim foundrow, k As Integer
        Dim zoomflag, terrainflag As Boolean
        Dim drawbox As BoxType
        Dim checklock As Boolean
        Dim figurenumber As Integer
        Dim instruction As String
        Dim terrainmargin As Single
        Dim savemouseupdown As Integer
        Dim lineupdate1 As Single
        ' ObjectsFound starts as a one-element array, and the code reads matches from index 1 up,
        ' so UBound > 0 means at least one object was found.
        Dim ObjectsFound() As Integer

        'Process dragging in tool bar
        '1. Select an Object
        '2. Drag Object to New Location

        Dim BlankObject As ObjectType
        ' An ObjectType whose kc is Nothing is used to wipe scratch rows 0 and 1 so they hold no
        ' leftover object.
        BlankObject.kc = Nothing

        ' Every branch that finishes a step assigns dragflag, and that value chooses the branch
        ' the next call will run.
        Select Case dragflag

            Case 0  'start
                ' When a reset row matches the last dragged row, setup is skipped and the step 1
                ' code runs at once, so the saved LastDragData is restored at its end.
                If DragResetRow > 0 AndAlso DragResetRow = LastDragData.DragObjectRow Then
                    GoTo StepOne
                End If
                ' The step 2 prompt depends on whether Auto-Align is on, because the Ctrl modifier
                ' either cancels or requests alignment.
                instruction = "1. Click on an Object to Edit (Ctrl+Shift to cancel Figure select)."
                If FormMain.AutoAlignToolStripButton1.Checked Then
                    DragData.dragcommand2 = "2. Drag to position or Click a tool button (Ctrl+ to cancel Auto-Align)."

                Else
                    DragData.dragcommand2 = "2. Drag to position or Click a tool button (Ctrl+ to Align, Shift+ to Get End)."
                End If
                SetMousePointer(1)
                ' If an object is still selected from an earlier pass, the user sees the step 2
                ' prompt instead of the selection prompt.
                If DragObjectRow > 0 Then
                    ToolSetup.Instruction = DragData.dragcommand2
                Else
                    ToolSetup.Instruction = instruction
                End If

                ToolSetup.ToolName = "Edit Freehand"
                ToolSetup.DimensionStyle = 0 'undefined
                ToolSetup.GetFlag = 1
                ToolSetup.DefaultCursor = 0
                ToolSetup.TracerType = 0
                ' findflag is set to 13 only to copy it into AutoFindStep and is then cleared to 0
                ' for this step.
                findflag = 13
                ToolSetup.AutoFindStep = findflag
                findflag = 0
                DragObjectType = 0
                DragObjectRow = 0
                DragFigure = 0
                DragType = 0
                k = 0
                ' Passing Nothing to SetupDragHandles goes with the selection fields being cleared
                ' here, because no object is selected yet.
                SetupDragHandles(Nothing)
                HighlightObject = 0
                ' The next call runs step 1. DragDataClear returns a value that replaces the whole
                ' DragData record.
                dragflag = 1
                DragData = DragDataClear(DragData) 'clear existing drag parameters

            Case 1
' Target of the GoTo in step 0. A reset drag enters here with dragflag still 0.
StepOne:        'Find Object to Drag
                SetMousePointer(1)
                ' DragFenceFlag is 1 only after the first fence corner has been stored (see the
                ' fence start further down), so this call takes the opposite corner.
                Select Case DragFenceFlag
                    Case 1

                        ' A FREEHAND row with FontSize > 0 that is its own figure row is the case
                        ' the later comment calls a dtm figure record. For that row, a fence click
                        ' goes to terrain editing and not to selection.
                        If DragFigure > 0 AndAlso DragObjectRow > 0 Then
                            If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = FREEHAND Then
                                If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize > 0 Then
                                    If DragFigure = DragObjectRow Then
                                        'need to save DragFigure and DragObjectRow in case of terrain edit
                                        If Talrarel.TerrainTool > 0 And MouseUpDown = 1 Then
                                            EditTerrain(DragObjectRow, ResetFlag)
                                            HighlightObject = DragObjectRow
                                            dragflag = 1
                                            DrawNewPosition = DragObjectRow
                                            Return 'exit terrain edit
                                        Else
                                            ' When there is no terrain tool, the fence is
                                            ' cancelled and the tool waits in step 1 again.
                                            MessageBox.Show("Select a Tool Button. There is no tool selected.", "Terrain Fence", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                            DragFenceFlag = 0
                                            ToolSetup.TracerType = 0
                                            dragflag = 1
                                            Return 'exit terrain tool
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
                        ' Row 1 is reset so it can be rebuilt as a temporary FREEHAND group that
                        ' holds everything inside the fence.
                        Drawings(CurrentDrawingIndex).ObjectArray(1) = BlankObject
                        ReDim ObjectsFound(0)
                        ' The view type chooses the plane of the fence: 1 uses x/z, 2 uses y/z,
                        ' and any other view uses x/y after GetFenceRect has adjusted the corners.
                        Select Case MouseDownViewType
                            Case 1
                                GetObjectsInBox(MouseDownViewType, zoomx1, zoomz1, CursorX, CursorZ, ObjectsFound)
                            Case 2
                                GetObjectsInBox(MouseDownViewType, zoomy1, zoomz1, CursorY, CursorZ, ObjectsFound)
                            Case Else
                                GetFenceRect(zoomx1, zoomy1, CursorX, CursorY)
                                GetObjectsInBox(MouseDownViewType, zoomx1, zoomy1, CursorX, CursorY, ObjectsFound)
                        End Select

                        ' The found row numbers are written as text after row 1's existing text,
                        ' each right-aligned in 10 characters. For example, rows 12 and 305 add "
                        ' 12" followed by "       305".
                        If UBound(ObjectsFound) > 0 Then
                            'build numeric string of found objects
                            Drawings(CurrentDrawingIndex).ObjectArray(1).kc = FREEHAND
                            Drawings(CurrentDrawingIndex).ObjectArray(1).x1 = 0
                            Dim temptext As System.Text.StringBuilder = New System.Text.StringBuilder()
                            temptext.Append(Drawings(CurrentDrawingIndex).ObjectArray(1).text)
                            For i As Integer = 1 To UBound(ObjectsFound)
                                temptext.Append(ObjectsFound(i).ToString.PadLeft(10))
                            Next
                            Drawings(CurrentDrawingIndex).ObjectArray(1).text = temptext.ToString
                            ' GetMaxObjectSize fills row 1's bounding box, bx1 through bz2, from
                            ' the grouped objects.
                            GetMaxObjectSize(FormMain.PictureBox1, CurrentDrawingIndex, 1, Drawings(CurrentDrawingIndex).ObjectArray(1).bx1, Drawings(CurrentDrawingIndex).ObjectArray(1).by1, Drawings(CurrentDrawingIndex).ObjectArray(1).bz1, Drawings(CurrentDrawingIndex).ObjectArray(1).bx2, Drawings(CurrentDrawingIndex).ObjectArray(1).by2, Drawings(CurrentDrawingIndex).ObjectArray(1).bz2)

                            ' The first object in the fence gives the type and the point the group
                            ' later rotates about.
                            foundrow = ObjectsFound(1)
                            FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(foundrow).kc
                            foundpointx = Drawings(CurrentDrawingIndex).ObjectArray(foundrow).x1 'for dragging - rotate about point
                            foundpointy = Drawings(CurrentDrawingIndex).ObjectArray(foundrow).y1
                            foundpointz = Drawings(CurrentDrawingIndex).ObjectArray(foundrow).z1

                            ToolSetup.TracerType = 0
                            DragObjectType = FREEHAND
                            ' The temporary row 1 becomes the dragged object, its figure and the
                            ' highlighted row. Mouse state is reset so the next press starts a new
                            ' drag.
                            DragObjectRow = 1
                            HighlightObject = 1
                            DragFigure = 1
                            MouseUpDown = 0
                            MouseMoveFlag = 0
                            DrawOldPosition = False
                            SaveOldPosition = 0
                        Else
                            ' An empty fence tells the caller to reset, and the rest of the step
                            ' is skipped.
                            ResetFlag = True
                            Exit Sub
                        End If
                    Case Else

                        ' The dragflag of 2 set here is overwritten near the end of the step,
                        ' where this branch always ends in 3.
                        dragflag = 2
                        instruction = "1. Click on an Object to Edit (Ctrl+Shift to cancel Figure select)."
                        HighlightObject = 0
                        If FormMain.AutoAlignToolStripButton1.Checked Then

                            DragData.dragcommand2 = "2. Drag to position or Click a tool button (Ctrl+ to cancel Auto-Align)."
                        Else
                            DragData.dragcommand2 = "2. Drag to position or Click a tool button (Ctrl+ to Align, Shift+ to Get End)."
                        End If

                        If DragObjectRow > 0 Then
                            ToolSetup.Instruction = DragData.dragcommand2
                        Else
                            ToolSetup.Instruction = DragData.dragcommand1
                        End If

                        ' When enterflag is 0, the object is picked with the mouse here. Otherwise
                        ' FoundObjectRow and FoundObjectType were already set before this call and
                        ' are used directly.
                        If enterflag = 0 Then
                            If DragResetRow > 0 AndAlso DragResetRow = LastDragData.DragObjectRow Then
                                foundrow = DragResetRow
                            Else
                                'Check Terrain Points
                                If FormMain.TerrainToolbar.Visible And MouseUpDown = 1 AndAlso DragObjectRow > 0 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = FREEHAND AndAlso Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize > 0 Then
                                    If DragFigure = DragObjectRow Then 'If Dragobjectrow is dtm figure record. 
                                        ' The margin is CRScale / 40. With CRScale 200 it is 5, so
                                        ' the box is widened by 5 on its upper x and y edges and
                                        ' checked with a tolerance of 2.5.
                                        terrainmargin = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 40
                                        ' The terrain edit runs only when the mouse-down point
                                        ' falls inside the widened box of the selected terrain
                                        ' figure. If it falls outside, ordinary selection goes on
                                        ' below.
                                        terrainflag = CheckPointInRect2(FindMouseDownX, FindMouseDownY, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bx1, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).by1, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bx2 + terrainmargin, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).by2 + terrainmargin, terrainmargin / 2)
                                        If terrainflag Then
                                            EditTerrain(DragObjectRow, ResetFlag)
                                            HighlightObject = DragObjectRow
                                            dragflag = 1
                                            DrawNewPosition = DragObjectRow
                                            MouseMoveFlag = 0
                                            Exit Sub 'exit terrain edit
                                        End If
                                    End If
                                End If

                                ' NoFindRow is cleared before the search. An exitflag result from
                                ' FindObject(13, 9, ...) is taken as the start of a fence and not
                                ' as a hit.
                                NoFindRow = 0
                                FindObject(13, 9, exitflag)

                                If exitflag Then 'fence
                                    If MasterCol = 1 AndAlso ToolSetup.TracerType = 0 Then ToolSetup.TracerType = 1
                                    ' The first fence corner is stored in zoomx1..zoomz1, which
                                    ' the fence branch above reads as the opposite corner on the
                                    ' next call.
                                    zoomx1 = CursorX : zoomy1 = CursorY : zoomz1 = CursorZ
                                    DragFenceFlag = 1 : dragflag = 1 : exitflag = False
                                    MouseUpDown = 1
                                    ToolSetup.Instruction = "2. Select the opposite corner of the fence (Right Mouse Button to Cancel)"
                                    ' The object grid is cleared and the third picture box
                                    ' repainted only when nothing is highlighted.
                                    If HighlightObject Then Exit Sub
                                    FormMain.DgvObject.ClearDGV()
                                    FormMain.PictureBox3.Invalidate()
                                    Exit Sub

                                End If

                                'if object was found that is part of a figure then check if another part of the figure is at the same location
                                If Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc = FREEHAND Then
                                    k = FoundObjectRow
                                    savemouseupdown = MouseUpDown
                                    FindObject(6, 99, exitflag)
                                    MouseUpDown = savemouseupdown
                                    ' If the second search fails or returns the same figure row,
                                    ' the figure's first object (ObjectsFound(1)) becomes
                                    ' foundrow. Otherwise the member hit becomes foundrow and
                                    ' FoundObjectRow goes back to the figure row.
                                    If exitflag Or k = FoundObjectRow Then

                                        ReDim ObjectsFound(0)
                                        GetFigureObjects(0, CurrentDrawingIndex, k, ObjectsFound)
                                        foundrow = ObjectsFound(1)
                                        endpointflag = 0
                                        If FoundObjectRow = 0 Then FoundObjectRow = k
                                        exitflag = False
                                    Else
                                        foundrow = FoundObjectRow
                                        FoundObjectRow = k
                                    End If

                                Else
                                    foundrow = FoundObjectRow
                                End If

                                ' Shift code 3 snaps the drag start to an end point found by
                                ' FindObject(4, 0, ...). Text objects are skipped.
                                If MouseDownShift = 3 AndAlso FoundObjectType <> TEXT Then 'check if text End point was found skip if possible
                                    FindObject(4, 0, exitflag)
                                    StartMouseDownX = foundpointx
                                    StartMouseDownY = foundpointy
                                    StartMouseDownZ = foundpointz
                                End If

                                ' With no end point already taken, an end point is searched at
                                ' foundrow, and that row is kept as the row for the rotation
                                ' point.
                                If endpointflag = 0 Then
                                    If foundrow > 0 Then FoundObjectRow = foundrow
                                    FindObject(4, 99, exitflag)
                                    DragData.rotatefoundrow = FoundObjectRow
                                End If

                                ' Shift codes 4 and up keep the object already selected, provided
                                ' its row is above 9, in place of the one just clicked. Code 5
                                ' also snaps the start point to an end point.
                                If MouseDownShift >= 4 And DragObjectRow > 9 Then
                                    DragObjectType = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc
                                    If DragObjectType = FREEHAND Then DragFigure = DragObjectRow
                                    If MouseDownShift = 5 Then
                                        If FoundObjectType <> TEXT Then
                                            FindObject(4, 0, exitflag)
                                            StartMouseDownX = foundpointx
                                            StartMouseDownY = foundpointy
                                            StartMouseDownZ = foundpointz
                                        End If
                                    End If

                                ElseIf MouseDownShift = 0 Or MouseDownShift = 1 Then
                                    'if found point is part of a figure than switch to figure move 
                                    GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, DragFigure)
                                    If DragFigure > 0 Then
                                        DragObjectType = FREEHAND
                                        DragObjectRow = DragFigure
                                    Else
                                        DragObjectRow = FoundObjectRow
                                        DragObjectType = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
                                    End If
                                Else
                                    ' Any other shift code drags the clicked object alone, even
                                    ' when it belongs to a figure.
                                    DragObjectRow = FoundObjectRow
                                    DragObjectType = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
                                End If

                                ToolSetup.TracerType = 8
                                HighlightObject = DragObjectRow
                            End If

                        Else
                            ' For a figure given on entry, FoundObjectRow briefly points to the
                            ' figure's first object so FindObject(4, 0, ...) can find an end point
                            ' on a real member, and it is then set back to the figure row.
                            If FoundObjectType = FREEHAND Then
                                DragFigure = FoundObjectRow
                                FoundObjectRow = GetFirstObjectInFigure(CurrentDrawingIndex, DragFigure)
                                FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
                                FindObject(4, 0, exitflag)
                                FoundObjectRow = DragFigure
                                DragObjectRow = FoundObjectRow
                                DragObjectType = FREEHAND
                                foundrow = FoundObjectRow
                            Else
                                DragObjectRow = FoundObjectRow
                                DragObjectType = FoundObjectType
                                findflag = 13
                            End If
                            enterflag = 0
                            dragflag = 2
                        End If 'end if enterflag=0
                End Select
                ' A reset restores the whole saved drag record and its rotation point. A normal
                ' selection computes a new rotation point and takes a fresh snapshot of the
                ' dragged row.
                If DragResetRow > 0 AndAlso DragResetRow = LastDragData.DragObjectRow Then
                    DragObjectRow = DragResetRow
                    DragData = LastDragData 'If FoundObjectrow>0 then 'editted a figure
                    DragResetRow = 0
                    foundpointx = DragData.rotatex : foundpointy = DragData.rotatey : foundpointz = DragData.rotatez
                Else
                    DragData.rotatefoundrow = foundrow
                    GetFigureRotationPoint(DragData.rotatefoundrow, foundpointx, foundpointy, DragData.rotatex, DragData.rotatey, DragData.rotatez, DragData.rotateend)
                    If DragObjectType = FREEHAND Then
                        ' dragobject and fixedobject both start as copies of the same record,
                        ' taken from the figure row when a figure is dragged.
                        DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragFigure)
                        DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragFigure)
                    Else
                        DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                        DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                    End If
                    ' The end point starts at the found point, and step 4 adds each move's offsets
                    ' to it.
                    DragData.endX = foundpointx : DragData.endY = foundpointy : DragData.endZ = foundpointz 'dragendx will be the end of the second line
                    DragData.DragObjectRow = DragObjectRow
                End If
                'make sure move tool is used
                SetupDragHandles(DragData.dragobject)
                ' A fence pick goes back to step 1 with the fence flag cleared. Otherwise
                ' enterflag is 0 by this point, because the enter branch resets it, so the next
                ' call runs drag step 3.
                If DragFenceFlag = 1 Then
                    dragflag = 1 : DragFenceFlag = 0
                ElseIf enterflag = 0 Then
                    dragflag = 3
                End If

                ' Row 1 is kept only while it is the fence group being dragged. Row 0 is always
                ' wiped.
                If DragObjectRow <> 1 Then Drawings(CurrentDrawingIndex).ObjectArray(1) = BlankObject
                Drawings(CurrentDrawingIndex).ObjectArray(0) = BlankObject
                ' The ByRef outputs tell the caller which row to save, highlight and redraw.
                SaveOldPosition = DragObjectRow
                HighlightObject = DragObjectRow
                SetHighlightObjectRow = DragObjectRow

                endpointflag = 0
                FirstTracer = 0
                DragType = 0
                findflag = 13
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = DragData.dragcommand2

            Case 2 'normal drag
                ' Step 2 only advances, so the next call runs the drag-mouse step.
                dragflag = 3


            Case 3 'drag mouse
                ' On each mouse move, the handles are cleared and rebuilt by DragHandles from the
                ' current cursor and the handle being dragged (PicDragged), and then the screen is
                ' refreshed.
                SetupDragHandles(Nothing)
                DragData.PicDragged = PicDragged
                DragData.DragObjectRow = DragObjectRow
                DragData.dragoverx = CursorX : DragData.dragovery = CursorY : DragData.dragoverz = CursorZ
                DragHandles(DragData)
                ToolSetup.TracerType = 42
                TotalRefresh()
                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default


            Case 4  '2nd location selected, move object
                ' While a text object is being edited, this step only hides the edit toolbar.
                ' zoomflag stays False, so the common tail below skips the window redraw.
                If FormMain.EditTextTb.Visible And DragObjectType = TEXT Then
                    HideEditTextToolbar()
                Else
                    ToolSetup.TracerType = 0
                    ' The first offsets run from the drag start to the last drag-over point in the
                    ' view's plane. For example, in an x/y view with dragover (10,4) and start
                    ' (7,1), dx = 3, dy = 3 and dz = 0.
                    Select Case MouseDownViewType
                        Case 1
                            dragdx = DragData.dragoverx - StartMouseDownX
                            dragdy = 0
                            dragdz = DragData.dragoverz - StartMouseDownZ

                        Case 2
                            dragdx = 0
                            dragdy = DragData.dragovery - StartMouseDownY
                            dragdz = DragData.dragoverz - StartMouseDownZ
                        Case Else
                            dragdx = DragData.dragoverx - StartMouseDownX
                            dragdy = DragData.dragovery - StartMouseDownY
                            dragdz = 0
                    End Select
                    ' A handle edit (DragType 1) checks locks first. For a figure, the check runs
                    ' only when movetooltype is 0 and the handle is 20 to 23.
                    If DragType = 1 Then
                        'select check if dragobject part of figure is locked for copy
                        If DragObjectType = FREEHAND Then
                            If DragData.movetooltype = 0 Then 'check to see if all figure objects are locked
                                Select Case DragData.PicDragged
                                    Case 20, 21, 22, 23
                                        CheckLocked(DragObjectRow, DragFigure, True, checklock)
                                End Select

                            End If
                        Else
                            CheckLocked(DragObjectRow, 0, True, checklock)
                        End If
                        DragData.dragobject.Locked = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).Locked
                        DragData.fixedobject.Locked = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).Locked
                    End If
                    ' A locked result jumps to the rotate-object code, which rebuilds the drag
                    ' data and returns to step 1 without moving anything.
                    If checklock Then
                        checklock = False
                        GoTo RotateObject
                    End If

                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    ' The object's box is taken before the move and enlarged by 1.5, so the redraw
                    ' at the end of the step also clears the old position.
                    GetObjectBox(0, CurrentDrawingIndex, drawbox, DragObjectRow)

                    drawbox = ScaleBox(drawbox, 1.5)
                    zoomflag = True
                    ' The mouse-up shift code chooses between snapping (1 or 3) and alignment (2)
                    ' below.
                    k = MouseUpShift
                    Select Case DragType
                        Case 0
                            Select Case k
                                Case 1, 3
                                    ' A failed snap search tells the caller to reset, and the move
                                    ' itself still goes ahead.
                                    FindObject(6, 0, exitflag)
                                    If exitflag Then exitflag = False : ResetFlag = True
                            End Select

                            Select Case MouseDownViewType
                                Case 1
                                    ' With snap on and no shift, the offset is measured from the
                                    ' grabbed point and not from the raw mouse-down point. For
                                    ' example, a cursor at (20,15) and a grabbed point at (12,10)
                                    ' give dx = 8 and dy = 5.
                                    If Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn AndAlso MouseUpShift = 0 Then
                                        dragdx = CursorX - foundpointx : dragdz = CursorZ - foundpointz
                                    Else
                                        dragdx = CursorX - StartMouseDownX : dragdz = CursorZ - StartMouseDownZ
                                    End If
                                    dragdy = 0
                                Case 2
                                    dragdx = 0
                                    If Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn AndAlso MouseUpShift = 0 Then
                                        dragdy = CursorY - foundpointy : dragdz = CursorZ - foundpointz
                                    Else
                                        dragdy = CursorY - StartMouseDownY : dragdz = CursorZ - StartMouseDownZ
                                    End If
                                Case Else
                                    If Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn AndAlso MouseUpShift = 0 Then
                                        dragdx = CursorX - foundpointx : dragdy = CursorY - foundpointy
                                    Else
                                        dragdx = CursorX - StartMouseDownX : dragdy = CursorY - StartMouseDownY
                                    End If

                                    dragdz = 0
                            End Select

                            ' The end point is moved by the same offsets, which keeps it matched
                            ' with the moved object.
                            DragData.endX = DragData.endX + dragdx
                            DragData.endY = DragData.endY + dragdy
                            DragData.endZ = DragData.endZ + dragdz

                            MoveObject(CurrentDrawingIndex, DragObjectRow, dragdx, dragdy, dragdz, True, False)

                            ' For rows whose kc is 4, z1 is replaced by the terrain elevation
                            ' under the cursor. A result within 0.00001 of -99.9 is ignored.
                            If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 4 Then
                                lineupdate1 = CheckTerrainElevation(CursorX, CursorY)
                                If Math.Abs(lineupdate1 + 99.9) > 0.00001 Then

                                    Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).z1 = lineupdate1
                                End If

                            End If

                            ' After the move, the rotation point and the drag snapshot are rebuilt
                            ' from the updated row, and any figure containing the row gets its
                            ' bounding box recomputed.
                            MakeFigureRotationPoint(DragData.rotatefoundrow, DragData.rotatex, DragData.rotatey, DragData.rotatez, DragData.rotateend)
                            DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                            DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                            GetFigureNumber(CurrentDrawingIndex, DragObjectRow, figurenumber)
                            If figurenumber > 0 Then UpdateFigureBoundingBox(CurrentDrawingIndex, figurenumber)

                            ' With Auto-Align on, shift 2 cancels alignment, shifts 1 and 3 do
                            ' nothing further, and any other code forces an alignment check. With
                            ' Auto-Align off, only shift 2 checks. If the check sets dragflag to
                            ' 5, the method exits at once so the next call runs the align step.
                            If FormMain.AutoAlignToolStripButton1.Checked Then
                                Select Case k
                                    Case 2
                                        k = 0 'cancel alignment
                                    Case 1, 3

                                    Case Else
                                        k = 2
                                        CheckEndpointsDrag(DragData.rotatex, DragData.rotatey, k, DragData.dragobject, DragData.fixedobject, DragData.endX, DragData.endY, ToolSetup.Instruction)
                                        If dragflag = 5 Then
                                            ToolSetup.AutoFindStep = 99
                                            Exit Sub
                                        End If
                                End Select
                            Else
                                Select Case k
                                    Case 2
                                        CheckEndpointsDrag(DragData.rotatex, DragData.rotatey, k, DragData.dragobject, DragData.fixedobject, DragData.endX, DragData.endY, ToolSetup.Instruction)
                                        If dragflag = 5 Then Exit Sub
                                End Select
                            End If

                        Case 1
                            'Snap to Object, the dragdx...etc is the drag distance of the moved object
                            Undo.SaveUndoAction("Edit Object")
                            ' Shift 1 snaps the handle target to the found point, and the flag is
                            ' cleared if nothing is found.
                            If k = 1 Then

                                FindObject(6, 0, exitflag)
                                If Not exitflag Then
                                    DragData.dragoverx = foundpointx : DragData.dragovery = foundpointy : DragData.dragoverz = foundpointz
                                Else
                                    exitflag = False
                                End If
                            End If

                            ' The handle edit is applied from the current DragData. A figure only
                            ' needs its bounding box updated, while a single object is written
                            ' back with SaveObject.
                            DragHandles(DragData)

                            Select Case DragObjectType
                                Case FREEHAND
                                    'save figure with highest record number, start for loop with that number. savefigure will have to skip lower figure numbered parts
                                    UpdateFigureBoundingBox(CurrentDrawingIndex, DragFigure)
                                Case Else
                                    SaveObject(DragData.dragobject, 1, DragObjectRow, False, "", True, CurrentDrawingIndex)
                            End Select

                            MakeFigureRotationPoint(DragData.rotatefoundrow, DragData.rotatex, DragData.rotatey, DragData.rotatez, DragData.rotateend)
                            If DragObjectType = FREEHAND Then
                                DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragFigure)
                                DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragFigure)
                            Else
                                DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                                DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)

                            End If


                    End Select
                End If

                ' The enlarged box from before the move is redrawn, covering both the old and the
                ' new position.
                If zoomflag Then DrawWindowMultiple(drawbox, True, True)

                SetupDragHandles(DragData.dragobject)
                ' The common tail sends the tool back to step 1 with handles on the edited object,
                ' so the same object can be dragged again.
                dragflag = 1 'restart to drag another object

                MouseMoveFlag = 0
                MouseUpDown = 0
                ToolSetup.Instruction = DragData.dragcommand2
                PicDragged = 0
                DragData.PicDragged = 0
                SaveOldPosition = DragObjectRow
                DrawNewPosition = 0
                ' Only the second assignment to DrawNewPosition has any effect.
                DrawNewPosition = DragObjectRow
                DrawOldPosition = True
                SetMousePointer(1)
                ' The drawing is marked as changed, and its 3D view is flagged for an update.
                Drawings(CurrentDrawingIndex).SaveFlag = True
                Talrarel.View3dChanged(CurrentDrawingIndex) = True
                SetHighlightObjectRow = DragObjectRow
                Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

            Case 5
                ' CommandAlign is given local values that start at False and 0.
                Dim Pass1 As Boolean = False 'indicates fence align
                Dim dimstep As Integer = 0

                Dim dimstep1 As Integer = 0
                CommandAlign(Pass1, dimstep, dimstep1)
                ' After alignment, the snapshot, rotation point and handles are rebuilt from the
                ' aligned row, and the row is redrawn.
                DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                HighlightObject = DragObjectRow
                MakeFigureRotationPoint(DragData.rotatefoundrow, DragData.rotatex, DragData.rotatey, DragData.rotatez, DragData.rotateend)
                DrawObjects.DrawObjectWindowMultiple(CurrentDrawingIndex, DragObjectRow)
                SetupDragHandles(DragData.dragobject)

                dragflag = 1
                MouseMoveFlag = 0
                MouseUpDown = 0
                ToolSetup.CommandStep = 0
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = DragData.dragcommand2
                SetMousePointer(1)
                ' Row, redraw and highlight outputs all come from HighlightObject, which was set
                ' to DragObjectRow above.
                DragObjectRow = HighlightObject
                DrawNewPosition = HighlightObject
                DrawOldPosition = True
                SetHighlightObjectRow = HighlightObject


            Case 7 'snap end for rotate object
' Also reached from step 4 when the edited object is locked. Both arms of the If take the snapshot
' from DragObjectRow.
RotateObject:
                If DragObjectRow = 0 Then Exit Sub
                If DragObjectType = FREEHAND Then
                    DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                    DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                Else
                    DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                    DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                End If

                HighlightObject = DragObjectRow
                ' A rotation row of 0 or beyond the array length falls back to the dragged row
                ' before the rotation point is computed.
                If DragData.rotatefoundrow = 0 Or DragData.rotatefoundrow > Drawings(CurrentDrawingIndex).ObjectArray.Length Then DragData.rotatefoundrow = DragObjectRow
                GetFigureRotationPoint(DragData.rotatefoundrow, foundpointx, foundpointy, DragData.rotatex, DragData.rotatey, DragData.rotatez, DragData.rotateend)
                SetupDragHandles(DragData.dragobject)

                dragflag = 1
                ' DragFigure is set to the dragged row, so step 11 and later steps read the figure
                ' from that row.
                DragFigure = DragObjectRow
                MouseMoveFlag = 0
                MouseUpDown = 0
                ToolSetup.CommandStep = 0
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = DragData.dragcommand2
                SetMousePointer(1)
                TotalRefresh()

            Case 8, 10 'snap end for back to rotate
                ' Steps 8 and 10 only rebuild the handles from the current snapshot.
                SetupDragHandles(DragData.dragobject)


            Case 9 'snap end for back to rotate
                ' Step 9 moves the cursor's x and y onto the stored rotation point.
                CursorX = DragData.rotatex : CursorY = DragData.rotatey

            Case 11
                'set for new rotate object selection
                TotalRefresh()
                ' Step 11 rebuilds the snapshot from the figure row for a figure, or from the
                ' object row otherwise, and returns to step 1.
                If DragObjectType = FREEHAND Then
                    DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragFigure)
                    DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragFigure)
                Else
                    DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                    DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                End If
                SetupDragHandles(DragData.dragobject)
                dragflag = 1
                MouseMoveFlag = 0
                MouseUpDown = 0
                ToolSetup.CommandStep = 0
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = DragData.dragcommand2
                SetMousePointer(1)

            Case 12 'find another rotate point

                If DragObjectRow = 0 Then Exit Sub
                If DragObjectType = FREEHAND Then
                    DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                    DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                Else
                    DragData.dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                    DragData.fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                End If

                'find new rotation point
                DragData.rotatefoundrow = DragObjectRow
                GetFigureRotationPoint(DragData.rotatefoundrow, foundpointx, foundpointy, DragData.rotatex, DragData.rotatey, DragData.rotatez, DragData.rotateend)
                SetupDragHandles(DragData.dragobject)
                SetMousePointer(1)
                TotalRefresh()

        End Select
    End Sub

End Module
