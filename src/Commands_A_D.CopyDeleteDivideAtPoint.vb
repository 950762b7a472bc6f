' Runs four interactive drafting commands: circle projection, delete, copy or move, and divide at
' a point. Each is a step machine that is called repeatedly and advances through
' ToolSetup.CommandStep, reading shared flags such as enterflag, exitflag, findflag and
' FoundObjectRow. Step 0 of each command sets the prompt, cursor and find mode, and later steps
' read the pick, act on Drawings(CurrentDrawingIndex).ObjectArray and set ResetFlag to end the
' command. The module fields carry picks and offsets from one step to the next, so a step depends
' on the earlier step that filled them. Dividing passes from DivideAtPoint to DivideSave1 for
' lines or DivideSave2 for arcs; these save two pieces and call DivideFixFigs and DivideMatchEnds
' to keep a containing figure's row list in end-to-end order.
Option Strict Off
Option Explicit On

Imports Microsoft.DirectX.Direct3D

Partial Module Commands_A_D
    ''' <summary>
    ''' k, q and t hold the X, Y and Z of the base point taken in CommandCopy step 1, which is the
    ''' cursor or, with Shift, an object end. Step 2 subtracts them from the cursor to get the
    ''' offset.
    ''' </summary>
    Private k As Single
    Private q As Single
    Private t As Single
    Private u As Integer
    ''' <summary>
    ''' ab, ac and ad are the X, Y and Z offsets built in CommandCopy step 2; the one along the axis
    ''' normal to the view is set to zero.
    ''' </summary>
    Private ab As Single
    Private ac As Single
    Private ad As Single
    ''' <summary>
    ''' ae is the row that step 2 copies or moves: the figure row when a whole figure was chosen,
    ''' otherwise the picked object row. af keeps the picked object's type from before
    ''' FoundObjectType is overwritten with 6.
    ''' </summary>
    Private ae As Integer
    Private af As Integer
    ''' <summary>
    ''' ak keeps the object row picked in CircleProject step 1, because FoundObjectRow is cleared
    ''' before step 2 and step 2 still needs this row for SetPT.
    ''' </summary>
    Private ak As Integer
    ''' <summary>
    ''' al holds the row being divided by DivideAtPoint and is handed to DivideSave1 or DivideSave2.
    ''' </summary>
    Private al As Integer
    Private at As Single

    Sub CircleProject(ByRef ResetFlag As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObject2 As Integer)
        '--------------------------------------------------------------------
        'This command creates a Circle Object, Fig 2 + 8
        '--------------------------------------------------------------------

        Select Case ToolSetup.CommandStep
            '-----------------------------------------------------
            '    0 TOOLNAME Circle: Project
            '    1 Find the First Point of the Line
            '      if tempnewrow then Delete all temp objects
            '-----------------------------------------------------
            Case 0
                ToolSetup.ToolName = "Circle: Project"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0 'Get Nothing
                ToolSetup.DimensionStyle = 6
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.AutoFindStep = 8
                ToolSetup.Instruction = "1. Select the Circle End Point"
                findflag = 8
            Case 1
                ' Enter (enterflag 1) only switches to end-point mode and re-prompts. The next
                ' call, with enterflag 2, finds with mode 4 instead of mode 8.
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the Circle End Point"
                    GoTo errorexit
                End If
                If enterflag = 2 Then
                    ' When findflag is already 4 the finder is not called again, and the
                    ' FoundObjectRow and found point already held are used.
                    If findflag <> 4 Then
                        FindObject(4, 1, exitflag)
                        If exitflag = True Then
                            ResetFlag = True
                            Exit Sub
                        End If
                    End If
                Else
                    FindObject(8, 1, exitflag)
                    If exitflag = True Then
                        ResetFlag = True
                        Exit Sub
                    End If
                End If
                ak = FoundObjectRow
                c = Drawings(CurrentDrawingIndex).ObjectArray(ak)
                With c
                    CursorX = foundpointx
                    CursorY = foundpointy
                    CursorZ = foundpointz
                    ' If the pick is more than 0.01 (X plus Y difference) from end 1, end 2 and
                    ' its angle are copied over end 1, so c starts at whichever end was picked.
                    ' For example, with start (0,0) and pick (5,0), the difference 5 is over 0.01,
                    ' so the start becomes end 2.
                    If Math.Abs(.x1 - foundpointx) + _
                        Math.Abs(.y1 - foundpointy) > 0.01 Then
                        .x1 = .x2
                        .y1 = .y2
                        .z1 = .z2
                        .betapc = .betapt
                    End If
                    ' The mouse pointer is moved onto the chosen start, which step 2 works from.
                    SetMousePointerPosition(.x1, .y1)
                End With
                ToolSetup.CommandStep = 2
                ToolSetup.TracerType = 36
                ToolSetup.GetFlag = 2 'Get Endpoints
                ToolSetup.DefaultCursor = 2 'SelectArc
                ToolSetup.AutoFindStep = 15
                findflag = 15
                enterflag = 0
                ToolSetup.FoundObject1 = FoundObjectRow ''to save the correct figure number for stubbing from two way splits etc
                ToolSetup.FoundObject1 = FoundObjectRow ''to save the correct figure number for stubbing from two way splits etc
                FoundObjectType = 0
                ' FoundObjectRow is cleared here, so in step 2 a nonzero row can only come from a
                ' pick made after this step; that row selects extending to an object.
                FoundObjectRow = 0
                FirstTracer = 0
                ToolSetup.Instruction = "2. Select the Arc End Point (Shift+ to Extend to Object)."

            Case 2
                If FoundObjectRow > 0 Then
                    ' When a target object was found, c is extended to it first, and a ResetFlag
                    ' set by that call ends the command before SetPT runs.
                    CircleProjectToObject(c, ResetFlag)
                    If ResetFlag = True Then Exit Sub
                End If
                ' SetPT gets ak, the row saved in step 1, because FoundObjectRow now refers to the
                ' step-2 pick, if there was one.
                SetPT(c, ResetFlag, ak, SetHighlightObject2)
                DrawNewPosition = FoundObjectRow
        End Select


errorexit:
    End Sub
    ''' <summary>
    ''' Deletes the picked object, or its whole figure when the object belongs to one and
    ''' MouseDownShift is 0. A pick that finds nothing starts a fence selection instead.
    ''' </summary>
    Sub CommandDelete(ByRef ResetFlag As Boolean)
        Dim figurenumber As Integer
        Dim extents As BoxType

        Select Case ToolSetup.CommandStep
            Case 0
                'select object with cursor, then use fence.
                ToolSetup.ToolName = "Edit: Delete"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0 'Get Nothing
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the OBJECT to delete (Shift+Ctrl+ to cancel Figure select)."
                ToolSetup.AutoFindStep = 13
            Case 1
                ' Enter skips the find and uses FoundObjectRow as it already stands.
                If enterflag = 1 Then
                    enterflag = 0
                Else
                    FindObject(13, 9, exitflag)
                End If
                ' A cancelled find or an empty pick turns the command into a fence. The cursor
                ' becomes the first corner, and MasterCol is set to 101 with its old value kept in
                ' oldMasterCol.
                If exitflag = True Or FoundObjectRow = 0 Then
                    ToolSetup.TracerType = 1
                    ''these next lines are to be compatible with DoFence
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
                ' Rows 0 and 1 are not looked up, so figurenumber stays 0 and only the object
                ' itself is deleted.
                If FoundObjectRow > 1 Then
                    GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, figurenumber)
                End If
                ' Any MouseDownShift value other than 0 deletes just the single object, even when
                ' it belongs to a figure.
                If figurenumber > 0 And MouseDownShift = 0 Then
                    FoundObjectRow = figurenumber
                    Drawings(CurrentDrawingIndex).TreeViewChanged = True
                End If
                Windows.Forms.Cursor.Current = Cursors.WaitCursor
                ' The box is read before DeleteObject so that the redraw covers the area the
                ' object occupied once it is gone.
                GetObjectBox(0, CurrentDrawingIndex, extents, FoundObjectRow)
                DeleteObject(CurrentDrawingIndex, FoundObjectRow, True, True, 3)
                DrawWindowMultiple(extents, True, True)
                FormMain.DgvObject.ClearDGV()
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Copies when MasterCol is 3 and moves otherwise. Step 1 picks what to move and the base
    ''' point, and step 2 takes the new location and applies the difference.
    ''' </summary>
    Sub CommandCopy(ByRef ResetFlag As Boolean, ByRef SaveOldPosition As Integer, ByRef DrawOldPosition As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObjectRow As Integer)
        Dim figurenumber As Integer
        Dim exitpointflag As Integer


        Select Case ToolSetup.CommandStep
            Case 0
                'Copy or Move object
                If MasterCol = 3 Then
                    ToolSetup.ToolName = "Edit: Copy"
                    ToolSetup.Instruction = "1. Select the Object to be Copied (Shift+ to Get End)."
                Else
                    ToolSetup.ToolName = "Edit: Move"
                    ToolSetup.Instruction = "1. Select the Object to be Moved (Shift+ to Get End)."
                End If
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1 'Get Objects
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                findflag = 13
                ToolSetup.AutoFindStep = findflag
            Case 1
                ' The cursor at the moment of the pick is the default base point; with Shift it is
                ' replaced below by an object end.
                k = CursorX
                q = CursorY
                t = CursorZ
                exitpointflag = endpointflag
                u = MouseDownShift
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select an End Point"
                    Exit Sub
                ElseIf enterflag = 2 Then
                    ' In Enter mode the end is found with mode 12 when the current selection is a
                    ' figure (type 6), and with mode 4 otherwise.
                    If FoundObjectType = 6 Then
                        FindObject(12, 1, exitflag)
                    Else
                        FindObject(4, 1, exitflag)
                    End If
                    If exitflag = True Then
                        Exit Sub
                    End If
                Else
                    FindObject(13, 9, exitflag)
                End If
                ' As in CommandDelete, a cancelled or empty pick starts a fence from the current
                ' cursor and leaves the command in step 1.
                If exitflag = True Or FoundObjectRow = 0 Then
                    ToolSetup.TracerType = 1
                    ''these next lines are to be compatible with DoFence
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
                GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, figurenumber)
                'with Shift, the start point for what is going to be moved is the picked object's
                'end, for a figure as for a single object
                If MouseDownShift = 1 Or MouseDownShift = 3 Then
                    'Get Point on Directional Line or last point on an arc
                    FindObject(4, 1, exitflag)
                    ' If the end find is cancelled the step returns without advancing, so the next
                    ' event repeats step 1.
                    If exitflag = True Then Exit Sub
                    k = CursorX
                    q = CursorY
                    t = CursorZ
                    StartMouseDownX = CursorX
                    StartMouseDownY = CursorY
                    StartMouseDownZ = CursorZ
                End If
                ' MouseDownShift 0 or 1 acts on the whole figure when the object belongs to one,
                ' while 2 or 3 acts on the single object. So value 1 moves a figure from the
                ' picked object's end, and value 3 moves just that object from its end.
                If figurenumber > 0 And MouseDownShift < 2 Then
                    ae = figurenumber
                    af = FoundObjectType
                    ' Type 6 marks a figure selection, which step 2 checks to choose find mode 6
                    ' in Enter mode.
                    FoundObjectType = 6 'select Figure to move
                    DragObjectRow = figurenumber
                    DrawObjectHighlight(figurenumber)
                    SaveOldPosition = figurenumber
                Else
                    ae = FoundObjectRow
                    af = FoundObjectType
                    SaveOldPosition = FoundObjectRow
                    DragObjectRow = FoundObjectRow
                End If
                'k, q and t hold the point selected with the cursor in step 1
                'foundpointx holds the endpoint of the object line or arc if shift held down
                findflag = 0 'reset found
                enterflag = 0 'reset enterkey
                NoFindRow = 0
                ToolSetup.Instruction = "2. Select the New Location"
                ToolSetup.GetFlag = 1 'Get Points or Objects
                ToolSetup.CommandStep = 2 'FoundObject = incoming figurenumber or objectrow
                ToolSetup.DefaultCursor = 2
                endpointflag = 0
                ToolSetup.TracerType = 8
                FirstTracer = 0
                DrawObjectHighlightTemp(FoundObjectRow)
            Case 2
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.TracerType = 0
                    ToolSetup.Instruction = "Select an End Point"
                    Exit Sub
                ElseIf enterflag = 2 Then
                    If FoundObjectType = 6 Then
                        FindObject(6, 1, exitflag)
                    Else
                        'get and save cursor position when enter flag
                        FindObject(4, 1, exitflag)
                    End If
                    If exitflag = True Then
                        Exit Sub
                    End If
                End If
                Windows.Forms.Cursor.Current = Cursors.WaitCursor

                ' The offset drops the axis normal to the view: view 1 keeps X and Z, view 2 keeps
                ' Y and Z, and any other view keeps X and Y. For example, base (2,3,0) and cursor
                ' (7,3,1) in an X-Y view give ab=5, ac=0, ad=0.
                Select Case MouseDownViewType
                    Case 1
                        ab = CursorX - k
                        ac = 0
                        ad = CursorZ - t
                    Case 2
                        ab = 0
                        ac = CursorY - q
                        ad = CursorZ - t
                    Case Else
                        ab = CursorX - k
                        ac = CursorY - q
                        ad = 0
                End Select

                ' For a copy, DrawNewPosition is passed to CopyObject and then used as the
                ' highlight row. For a move, row ae is redrawn at both its old and its new place.
                If MasterCol = 3 Then
                    CopyObject(CurrentDrawingIndex, ae, ab, ac, ad, True, True, DrawNewPosition, True)
                Else
                    MoveObject(CurrentDrawingIndex, ae, ab, ac, ad, True, True)
                    DrawOldPosition = True
                    DrawNewPosition = ae
                End If
                SetHighlightObjectRow = DrawNewPosition
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Splits a line or arc into two objects at the point on it nearest the cursor.
    ''' </summary>
    Sub DivideAtPoint(ByRef ResetFlag As Boolean)
        Dim divisionobject As New Gartaria.ObjectType
        Dim dx As Single
        Dim dy As Single
        Dim divisionx As Single
        Dim dvx As Single
        Dim dvy As Single
        Dim a As Single
        Dim divisiony As Single
        Dim dvb As Single
        Dim divisiontype As Integer
        Dim dva As Single
        Dim dvc As Single
        Dim betac As Single
        Dim deltabeta As Single
        Dim divisionz As Single
        Dim changebeta As Single

        Select Case ToolSetup.CommandStep
            ' Steps 0 and 1 both set up the tool and jump straight to step 2, so the first pick is
            ' handled by step 2.
            Case 0, 1
                ToolSetup.ToolName = "Divide at Point"
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 0 'Get Nothing
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Approximate Point of Division on a Line or Circle"
                findflag = 15 'snaphot line or circle
                ToolSetup.AutoFindStep = findflag
            Case 2
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the DIVIDE POINT"
                    GoTo errorexit
                ElseIf enterflag = 2 Then 'canot enter the point, snap to it on an object
                    ' A point cannot be typed, so after Enter the pick is snapped to a line or
                    ' circle.
                    enterflag = 0
                    FindObject(15, 1, exitflag)
                    If exitflag = True Then Exit Sub
                Else
                    FindObject(15, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If

                'divide the line, make new line2, save both lines
                'copy line, change 1st line for x2 and y2 with pt, change 2nd line for x1, y1 with pt
                divisiontype = FoundObjectType
                ' Only types 1 (line) and 2 (arc) are divided; a higher type beeps and leaves
                ' CommandStep at 2. Type 0 passes this check, matches no case below and simply
                ' ends the command.
                If divisiontype > 2 Then
                    Beep()
                    Exit Sub
                End If
                ' A locked object ends the command without any change.
                CheckLocked(FoundObjectRow, 0, True, exitflag)
                If exitflag = True Then
                    exitflag = False
                    ResetFlag = True
                    Exit Sub
                End If
                ToolSetup.CommandStep = 3
                al = FoundObjectRow
                'this is the value of the divisionrow that was returned by find line

                DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FoundObjectRow, False, 1)

                divisionobject = Drawings(CurrentDrawingIndex).ObjectArray(al)
                Select Case FoundObjectType
                    'get end of a and delta x and y, get intersection, create new line object
                    Case 1 'line
                        CalcLine(divisionobject.x1, divisionobject.y1, divisionobject.z1, divisionobject.x2, divisionobject.y2, divisionobject.z2, a, dvb, dva, dvc, deltabeta)
                        ' The line's slope a decides which cursor coordinate is kept, and the
                        ' other is solved from y = a*x + b. A slope between -1 and 1 takes X from
                        ' the cursor; otherwise Y is taken. For example, a=0.5, b=1 and cursor X=4
                        ' give Y=3.
                        If a < 1 And a > -1 Then
                            'get x from y, y = ax + b solved for x
                            divisionx = CursorX
                            divisiony = a * divisionx + dvb
                            dvx = divisionx - divisionobject.x1
                            ' This Z is interpolated from z1 using the values CalcLine returns.
                            ' DivideSave1 recomputes Z from plan distances before saving.
                            divisionz = (divisionobject.z1 + dvx / dva * deltabeta)
                        Else
                            'get y from x
                            divisiony = CursorY 'uses cursor to choose best line between 2 points
                            divisionx = (divisiony - dvb) / a
                            dvy = divisiony - divisionobject.y1
                            divisionz = (divisionobject.z1 + dvy / dvc * deltabeta)
                        End If
                        DivideSave1(al, divisionx, divisiony, divisionz, "Divide at Point")

                    Case 2 'arc
                        'get beta for cursor point

                        dx = CheckZero(divisionobject.x3 - CursorX)
                        ' dx and dy are center minus cursor; their ratio equals that of cursor
                        ' minus center, so Atan gives the angle up to pi, and the adjustments
                        ' below bring it into 0 to 2pi. For example, a cursor at center+(-1,-1)
                        ' gives Atan(1)=pi/4, then +pi, then +2pi, then -2pi, for 5pi/4.
                        dy = CheckZero(divisionobject.y3 - CursorY)
                        betac = Math.Atan(dy / dx)
                        If divisionobject.x3 > CursorX Then
                            betac = betac + Math.PI
                        End If
                        If divisionobject.y3 > CursorY Then
                            betac = betac + TWOPI
                        End If
                        If betac > TWOPI Then betac = betac - TWOPI
                        'get divisoin P
                        divisionobject.betapt = betac
                        ' Evaluating the circle at the cursor's angle projects the cursor onto the
                        ' arc's circle.
                        divisionx = divisionobject.radius * Math.Cos(divisionobject.betapt) + divisionobject.x3
                        divisiony = divisionobject.radius * Math.Sin(divisionobject.betapt) + divisionobject.y3
                        deltabeta = divisionobject.z1 - divisionobject.z2
                        changebeta = divisionobject.betapc - divisionobject.betapt
                        'get division z
                        divisionz = divisionobject.z1 + deltabeta * betac / changebeta
                        DivideSave2(al, divisionx, divisiony, divisionz, "Divide at Point")

                End Select
                ResetFlag = True
        End Select
errorexit:
    End Sub
    ''' <summary>
    ''' Splits line row foundrownum1 at (pinterx, pintery). The piece from the old start to the
    ''' point is saved with mode 3. Then the piece from the old end back to the point is saved with
    ''' mode 1 under the original row. The incoming pinterz is replaced by a distance-based value.
    ''' </summary>
    Private Sub DivideSave1(ByVal foundrownum1 As Integer, ByVal pinterx As Single, ByVal pintery As Single, ByVal pinterz As Single, ByVal ThisCommand As String)
        Dim distance1 As Single
        Dim distance2 As Single
        Dim Division As New Gartaria.ObjectType
        Dim secondnewrow As Integer
        Dim savex As Single
        Dim savey As Single
        Dim savez As Single
        Dim rownum As Integer

        DrawEndpointHighlight(pinterx, pintery, pinterz)
        Division = Drawings(CurrentDrawingIndex).ObjectArray(foundrownum1)
        With Division
            savex = .x2
            savey = .y2
            savez = .z2
            .x2 = pinterx
            .y2 = pintery
            ' This check runs before any save, so aborting here leaves the drawing unchanged.
            If Math.Abs(.x1 - .x2) + Math.Abs(.y1 - .y2) < 0.0001 Then
                'this should not happen, ensures line is not inverted
                Beep()
                MsgBox("Zero length Line created, aborting command.", 48, "Divide")
                Exit Sub
            End If
            distance1 = Math.Sqrt(CheckZero((.x1 - pinterx) ^ 2 + (.y1 - pintery) ^ 2))
            distance2 = CheckZero(Math.Sqrt(CheckZero((.x1 - savex) ^ 2 + (.y1 - savey) ^ 2)))

            ' Z at the point is z1 plus the fraction distance1/distance2 of the full rise, using
            ' z2 before it is overwritten. For example, z1=0, z2=10, length 10 and the point 4
            ' from the start give 4.
            pinterz = .z1 + distance1 / distance2 * (.z2 - .z1)
            .z2 = pinterz
            Dim figurenumber As Integer
            rownum = foundrownum1
            ' The value of foundrownum1 after this save is used as the created row, while rownum
            ' keeps the original row for the second save.
            SaveObject(Division, 3, foundrownum1, False, "Divide", True, CurrentDrawingIndex)
            secondnewrow = foundrownum1
            ' The second piece runs from the old end to the division point, so both pieces have
            ' their end 2 at the division point.
            .x1 = savex
            .y1 = savey
            .z1 = savez
            .x2 = pinterx
            .y2 = pintery
            .z2 = pinterz
            ' By this point the first piece has already been saved with mode 3.
            If Math.Abs(.x1 - .x2) + Math.Abs(.y1 - .y2) < 0.0001 Then
                'this should not happen, ensures line is not inverted
                Beep()
                MsgBox("Zero length Line created, aborting command.", 48, "Divide")
                Exit Sub
            End If
            SaveObject(Division, 1, rownum, False, "Divide", True, CurrentDrawingIndex)
            GetFigureNumber(CurrentDrawingIndex, rownum, figurenumber)
            If figurenumber > 0 Then
                DivideFixFigs(figurenumber, rownum, secondnewrow)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Splits arc row foundrownum1, where end 1 goes with angle betapc and end 2 with betapt. The
    ''' piece saved first keeps end 2 and takes the division point as end 1. The piece saved second,
    ''' under the original row, keeps end 1 and takes the division point as end 2.
    ''' </summary>
    Private Sub DivideSave2(ByVal foundrownum1 As Integer, ByVal pinterx As Single, ByVal pintery As Single, ByVal pinterz As Single, ByVal ThisCommand As String)
        Dim division As New Gartaria.ObjectType
        Dim secondnewrow As Integer
        Dim betalen As Single
        Dim savex As Single
        Dim savey As Single
        Dim savez As Single
        Dim betapc1 As Single
        Dim dz As Single
        Dim dzb As Single
        Dim rownum As Integer
        Dim figurenumber As Integer

        'Creates Division Arc
        'Divided arc is original arc plus new one
        DrawEndpointHighlight(pinterx, pintery, pinterz)
        division = Drawings(CurrentDrawingIndex).ObjectArray(foundrownum1)
        With division
            savex = .x1
            savey = .y1
            savez = .z1
            betapc1 = .betapc
            ' betalen is the angle from betapt to betapc, adding 2pi when betapc is smaller; for
            ' example, betapt 5.5 and betapc 1.0 give 1.783. dz is the Z change per radian and is
            ' set to 0 for a zero span.
            If .betapc < .betapt Then
                betalen = .betapc + TWOPI - .betapt
            Else
                betalen = .betapc - .betapt
            End If
            If betalen = 0 Then
                dz = 0
            Else
                dz = (.z2 - .z1) / betalen
            End If
            'get dividing line end of a and delta x and y, get intersection, make newline2, save
            'get intersection then convert to x and y
            CalcCircleAngle(pinterx, pintery, .x3, .y3, .betapc)
            .x1 = .radius * Math.Cos(.betapc) + .x3
            .y1 = .radius * Math.Sin(.betapc) + .y3
            If Math.Abs(.betapc - .betapt) < 0.0001 Then
                'this should not happen, ensures arc is not inverted
                Beep()
                MsgBox("Zero length Circle created, aborting command.", 48, "Divide")
                Exit Sub
            End If

            ' dzb is the span of the first piece, from betapt to the division, and Z there is z2
            ' minus that span times dz. For example, z1=0, z2=10, betalen 2 and dzb 0.5 give 7.5.
            If .betapc < .betapt Then
                dzb = .betapc + TWOPI - .betapt
            Else
                dzb = .betapc - .betapt
            End If
            pinterz = .z2 - (dzb) * dz
            .z1 = pinterz
            rownum = foundrownum1
            SaveObject(division, 3, foundrownum1, False, "Divide", True, CurrentDrawingIndex)
            secondnewrow = foundrownum1

            ' Restoring end 1 and betapc rebuilds the other piece from the original arc.
            .x1 = savex
            .y1 = savey
            .z1 = savez
            .betapc = betapc1

            CalcCircleAngle(pinterx, pintery, .x3, .y3, .betapt)
            .x2 = .radius * Math.Cos(.betapt) + .x3
            .y2 = .radius * Math.Sin(.betapt) + .y3
            .z2 = pinterz
            If Math.Abs(.betapc - .betapt) < 0.000001 Then
                'this should not happen, ensures arc is not inverted
                Beep()
                MsgBox("Zero length Circle created, aborting command.", 48, "Divide")
                Exit Sub
            End If
            SaveObject(division, 1, rownum, False, "Divide", True, CurrentDrawingIndex)
            GetFigureNumber(CurrentDrawingIndex, rownum, figurenumber)
            If figurenumber > 0 Then
                DivideFixFigs(figurenumber, rownum, secondnewrow)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Adds the created row to the figure and reorders the figure's row list so that the original
    ''' and created pieces sit side by side in end-to-end order. It then writes the list back as the
    ''' figure's text.
    ''' </summary>
    Private Sub DivideFixFigs(ByVal OriginalFigure As Integer, ByVal OriginalObject As Integer, ByVal CreatedObject As Integer)
        Dim A() As Integer
        Dim roww As Integer
        Dim rown As Integer
        Dim tempobjectrowx As Integer
        Dim tste1 As Integer
        Dim tste2 As Integer
        Dim charstring As String
        Dim headstring As String

        Dim firstmatch As Integer

        Dim irncurrentobject As Integer

        'The original object points to the original figure
        'When this function is called and the dragobject has a figure number:
        '    If the object is in the array then rearange the array
        AddToFigure(CurrentDrawingIndex, CreatedObject, OriginalFigure, 0, False)
        ReDim A(0)
        ' GetObjects fills A with the figure's member rows, and A(0) is read as their count.
        GetObjects(CurrentDrawingIndex, OriginalFigure, A)

        For roww = 1 To A(0)

            'original object points to a figure
            irncurrentobject = A(roww)
            ' Only the first place where OriginalObject appears is handled, and every branch ends
            ' the loop after it.
            If A(roww) = OriginalObject Then
                If roww = 1 Then
                    If A(0) = 1 Then
                        A(roww) = OriginalObject
                        A(roww + 1) = CreatedObject
                        Exit For
                    End If
                    ' At the head of the list the neighbour is the next member. OriginalObject
                    ' briefly holds that neighbour for the DivideMatchEnds call and is then
                    ' restored.
                    tempobjectrowx = OriginalObject
                    OriginalObject = A(roww + 1)
                    tste1 = tempobjectrowx
                    tste2 = CreatedObject
                    DivideMatchEnds(tste1, tste2, OriginalObject, firstmatch)
                    OriginalObject = tempobjectrowx
                    If firstmatch > 0 Then
                        ' Entries roww+1 through A(0)-1 move up one place, overwriting A(A(0)),
                        ' which frees slot roww+1.
                        For rown = A(0) To roww + 2 Step -1
                            A(rown) = A(rown - 1)
                        Next
                        ' When the original touches the next member it is placed second, beside
                        ' that member, and the created piece goes first.
                        If firstmatch = tste1 Then
                            'original object points at the Line or arc that matched first
                            A(roww) = CreatedObject
                            A(roww + 1) = OriginalObject
                        Else
                            A(roww) = OriginalObject
                            A(roww + 1) = CreatedObject
                        End If
                    End If
                ElseIf roww = A(0) Then
                    ' At the tail the neighbour is the previous member, and the pair is written at
                    ' roww and roww+1, one past A(0), without a shift.
                    tempobjectrowx = OriginalObject
                    OriginalObject = A(roww - 1)
                    tste1 = tempobjectrowx
                    tste2 = CreatedObject
                    DivideMatchEnds(tste1, tste2, OriginalObject, firstmatch)
                    OriginalObject = tempobjectrowx
                    If firstmatch > 0 Then
                        ' An original that touches the previous member stays first, followed by
                        ' the created piece.
                        If firstmatch = tste1 Then
                            A(roww) = OriginalObject
                            A(roww + 1) = CreatedObject
                        Else
                            A(roww) = CreatedObject
                            A(roww + 1) = OriginalObject
                        End If
                    End If
                Else
                    tste1 = A(roww - 1)
                    tste2 = A(roww + 1)

                    ' In the middle, DivideMatchEnds returns the previous member if it touches the
                    ' original and the next member otherwise. The original is then placed on the
                    ' side it connects to.
                    DivideMatchEnds(tste1, tste2, OriginalObject, firstmatch)

                    If firstmatch > 0 Then
                        For rown = A(0) To roww + 2 Step -1
                            A(rown) = A(rown - 1)
                        Next
                        If firstmatch = tste1 Then
                            A(roww) = OriginalObject
                            A(roww + 1) = CreatedObject
                        Else
                            A(roww) = CreatedObject
                            A(roww + 1) = OriginalObject
                        End If
                    End If
                End If
                Exit For
            End If
        Next
        For rown = 1 To A(0)
            ' Each row number is right-aligned in a 10-character field and appended; for example,
            ' row 42 becomes eight spaces then 42. Only entries 1 to A(0) are written.
            charstring = (New String(" ", (10 - (Len(CStr(A(rown))))))) & A(rown)
            headstring = headstring + charstring
        Next
        Drawings(CurrentDrawingIndex).ObjectArray(OriginalFigure).text = headstring
        Drawings(CurrentDrawingIndex).TreeViewChanged = True
    End Sub
    ''' <summary>
    ''' Sets firstmatch to o1 when any end of o1 lies within a squared distance of 0.00001 (about
    ''' 0.00316) of either end of tfoundrownum1, and to o2 otherwise. The ends of o2 are never
    ''' examined.
    ''' </summary>
    Private Sub DivideMatchEnds(ByVal o1 As Integer, ByVal o2 As Integer, ByVal tfoundrownum1 As Integer, ByRef firstmatch As Integer)
        Dim tx1, tx2, ty1, ty2 As Single
        Dim tx3, tx4, ty3, ty4 As Single
        Dim dx, dy, dd As Single
        ' kc 3 reverses the order in which the ends are read, but since all four pairings are
        ' tested the result is the same. A kc outside 1 to 3 exits with firstmatch unchanged,
        ' which DivideFixFigs still holds as 0, so no reordering is done.
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(o1).kc
            Case 1
                tx1 = Drawings(CurrentDrawingIndex).ObjectArray(o1).x1
                tx2 = Drawings(CurrentDrawingIndex).ObjectArray(o1).x2
                ty1 = Drawings(CurrentDrawingIndex).ObjectArray(o1).y1
                ty2 = Drawings(CurrentDrawingIndex).ObjectArray(o1).y2
            Case 2
                tx1 = Drawings(CurrentDrawingIndex).ObjectArray(o1).x1
                tx2 = Drawings(CurrentDrawingIndex).ObjectArray(o1).x2
                ty1 = Drawings(CurrentDrawingIndex).ObjectArray(o1).y1
                ty2 = Drawings(CurrentDrawingIndex).ObjectArray(o1).y2
            Case 3
                tx1 = Drawings(CurrentDrawingIndex).ObjectArray(o1).x2
                tx2 = Drawings(CurrentDrawingIndex).ObjectArray(o1).x1
                ty1 = Drawings(CurrentDrawingIndex).ObjectArray(o1).y2
                ty2 = Drawings(CurrentDrawingIndex).ObjectArray(o1).y1
            Case Else
                Exit Sub
        End Select
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).kc
            Case 1, 2
                tx3 = Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).x1
                tx4 = Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).x2
                ty3 = Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).y1
                ty4 = Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).y2
            Case 3
                tx3 = Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).x2
                tx4 = Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).x1
                ty3 = Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).y2
                ty4 = Drawings(CurrentDrawingIndex).ObjectArray(tfoundrownum1).y1
            Case Else
                Exit Sub
        End Select
        dx = tx1 - tx3 : dy = ty1 - ty3
        dd = dx * dx + dy * dy
        If dd < 0.00001 Then
            firstmatch = o1
            Exit Sub
        End If
        dx = tx1 - tx4 : dy = ty1 - ty4
        dd = dx * dx + dy * dy
        If dd < 0.00001 Then
            firstmatch = o1
            Exit Sub
        End If
        dx = tx2 - tx3 : dy = ty2 - ty3
        dd = dx * dx + dy * dy
        If dd < 0.00001 Then
            firstmatch = o1
            Exit Sub
        End If
        dx = tx2 - tx4 : dy = ty2 - ty4
        dd = dx * dx + dy * dy
        If dd < 0.00001 Then
            firstmatch = o1
            Exit Sub
        End If

        firstmatch = o2
        Exit Sub
    End Sub
End Module
