' Splits an existing line or circular arc in two ways: one command cuts it into equal parts, and
' the other cuts it or extends it where it meets a second picked line or circle. Each call runs
' the branch for ToolSetup.CommandStep. Steps 0 and 1 only set the prompt and the find mode. Later
' steps act on the object that FindObject located, read through the shared FoundObjectRow and
' FoundObjectType. Divide-at-intersection needs two picks made in separate calls, so the first
' pick's row, type and cursor position are kept in module fields between calls. Both commands
' record an undo action before writing rows and finish by setting ResetFlag.
Imports System.Math

Partial Module Commands_A_D

    ''' <summary>
    ''' Raw text typed into the segment-count prompt; an empty entry is taken as cancelling the
    ''' command.
    ''' </summary>
    Private v As String
    ''' <summary>
    ''' Row of the object picked in step 2 of DivideAtIntersection. It must survive until step 3,
    ''' which runs in a later call and treats it as the object to divide.
    ''' </summary>
    Private FirstObjectRowSave As Integer
    ''' <summary>
    ''' Type of that first pick (1 line, 2 circle, by the case labels used in this module). Step 3
    ''' pairs it with the second pick's type to choose DivideType.
    ''' </summary>
    Private FirstObjectTypeSave As Integer
    ''' <summary>
    ''' Cursor position at the step-2 call of DivideAtIntersection. When an intersection falls
    ''' outside an arc's span, the arc end nearer this point is the one moved.
    ''' </summary>
    Private CursXSave As Single
    Private CursYSave As Single

    ''' <summary>
    ''' Cuts the found line or arc into numseg equal pieces. The original row keeps the first piece
    ''' and pieces 2..numseg are saved as new rows. ResetFlag is set when the command ends or is
    ''' cancelled, and SetHighlightObjectRow receives the original row.
    ''' </summary>
    Sub DivideIntoSegments(ByRef ResetFlag As Boolean, ByRef SetHighlightObjectRow As Integer)
        Dim numseg As Integer
        Dim xline, yline, zline As Single
        Dim tot_ang, ang_start, ang_end As Single
        Dim icnt As Integer
        Dim FigureNumber As Integer
        Dim i As Integer
        Dim RowArray As Integer()
        Dim NumRows As Integer
        Dim NewRow As Integer
        Dim FoundObject As ObjectType

        Select Case ToolSetup.CommandStep
            ' The first call only arms the tool: it moves to step 2 with find mode 15, so the next
            ' click is handled by Case 2.
            Case 0, 1
                ToolSetup.ToolName = "Divide into Segments"
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Line or Circle to be Divided"
                findflag = 15
                ToolSetup.AutoFindStep = findflag
            Case 2
                ' enterflag 1 skips FindObject and works on whatever FoundObjectRow already holds.
                Select Case enterflag
                    Case 1
                        enterflag = 0
                    Case Else
                        FindObject(15, 1, exitflag)
                        If exitflag = True Then
                            ResetFlag = True
                            Exit Sub
                        End If
                End Select      'enterflag

                ' A locked object ends the command with no change; exitflag is cleared here before
                ' the reset.
                CheckLocked(FoundObjectRow, 0, True, exitflag)
                If exitflag = True Then
                    exitflag = False
                    ResetFlag = True
                    Exit Select
                End If

                DrawObjectHighlightTemp(FoundObjectRow)

                ' Prompts again until the entry is a whole number from 1 to 100. CInt rounds, so
                ' "2.6" becomes 3, while non-numeric text becomes 0 and beeps. An empty entry
                ' leaves before any undo action is saved.
                Do
                    v = InputBox("Enter the number of Segments", "Divide Into Segments")
                    If v = "" Then
                        ResetFlag = True
                        Exit Select
                    End If
                    If IsNumeric(v) Then numseg = CInt(v) Else numseg = 0
                    'Is it a valid integer?
                    If numseg < 1 Or numseg > 100 Then
                        Beep()
                    Else
                        Exit Do
                    End If
                Loop

                'Undo
                Undo.SaveUndoAction("Divide into Segments")

                DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FoundObjectRow, False, 1)
                ' Slots 1..numseg will hold the row of each piece and slot 0 stays unused; numseg
                ' 4 gives indices 0..4.
                ReDim RowArray(numseg)
                FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                With FoundObject

                    'Get figure number
                    GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, FigureNumber)
                    ' When the object belongs to a figure, one extra slot past the pieces stores
                    ' the figure number. With numseg 4 the array grows to 0..5 and slot 5 holds
                    ' it, which is why the figure loop below stops at UBound - 1.
                    If FigureNumber > 0 Then
                        'Add to array
                        NumRows = UBound(RowArray) + 1
                        ReDim Preserve RowArray(NumRows)
                        RowArray(NumRows) = FigureNumber
                    End If

                    Select Case FoundObjectType
                        Case 1      'Line
                            ' CalcLine's slope and intercept outputs land in ang_start and ang_end
                            ' and are not used here. The loop treats xline, yline and zline as the
                            ' full extent along each axis and adds one numseg-th of it per piece.
                            CalcLine(.x1, .y1, .z1, .x2, .y2, .z2, ang_start, ang_end, xline, yline, zline)
                            ' Walks from the start point. Each pass sets the end one step along,
                            ' saves passes 2 onward as new rows, then moves the start to that end.
                            ' Example: (0,0)-(10,0) with numseg 4 gives pieces ending at x = 2.5,
                            ' 5, 7.5 and 10.
                            For icnt = 1 To numseg
                                .x2 = .x1 + (1.0# / numseg * xline)
                                .y2 = .y1 + (1.0# / numseg * yline)
                                .z2 = .z1 + (1.0# / numseg * zline)
                                ' Pass 1 is not saved here because the original row is rewritten
                                ' with the first piece after the loop.
                                If icnt > 1 Then
                                    NewRow = FoundObjectRow
                                    .kc = 1
                                    ' Mode 3 saves this piece as a new object. NewRow is seeded
                                    ' with the original row before the call, and its value
                                    ' afterwards is recorded for the figure step.
                                    SaveObject(FoundObject, 3, NewRow, False, "Divide into Segments", True, CurrentDrawingIndex)
                                    'Add to array
                                    RowArray(icnt) = NewRow
                                End If
                                ' The next piece starts where this one ended, so consecutive
                                ' pieces share end points.
                                .x1 = .x2
                                .y1 = .y2
                                .z1 = .z2
                            Next icnt
                            'For the original object, only change the endpoint
                            'Save original object

                            'Add to array
                            RowArray(1) = FoundObjectRow

                            'Redefine .. don't want to change the original's start point
                            'Reference: D:\qc\gartaria\vb_binary\jan_16_2013\cadfoot 27.drg
                            'Row 21
                            FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                            ' The fields have just been reloaded from the stored row, so the first
                            ' piece runs from the row's own start point to one step along it. Mode
                            ' 1 then writes it over FoundObjectRow; in the example above the
                            ' original becomes (0,0)-(2.5,0).
                            .x2 = .x1 + (1.0# / numseg * xline)
                            .y2 = .y1 + (1.0# / numseg * yline)
                            .z2 = .z1 + (1.0# / numseg * zline)
                            SaveObject(FoundObject, 1, FoundObjectRow, False, "Divide into Segments", True, CurrentDrawingIndex)
                        Case 2      'Circle
                            ' The sweep is measured from betapc back to betapt, to match the loop
                            ' that steps betapt downward from betapc. A stored full circle (betapt
                            ' 2π, betapc 0) becomes a 2π sweep starting at 2π. A sweep that
                            ' crosses angle 0 is unwrapped: betapt 5.5 and betapc 0.5 give 0.5 +
                            ' 2π - 5.5 ≈ 1.283.
                            tot_ang = .betapc - .betapt
                            If .betapt = TWOPI And .betapc = 0 Then
                                tot_ang = TWOPI
                                .betapc = TWOPI
                            ElseIf tot_ang < 0 And .betapt > .betapc Then
                                tot_ang = (.betapc + TWOPI) - .betapt
                            End If
                            ' This is the rise in z per radian of sweep, so each piece climbs (z2
                            ' - z1) / numseg.
                            zline = (.z2 - .z1) / tot_ang
                            ' Each pass sets the end angle one numseg-th of the sweep below the
                            ' start angle and places the end point on the circle about (x3, y3).
                            ' Example: betapc π, betapt 0 and numseg 3 give end angles 2π/3, π/3
                            ' and 0.
                            For icnt = 1 To numseg
                                .betapt = .betapc - (1.0# / numseg * tot_ang)
                                ' A step past angle 0 is wrapped back into 0..2π.
                                If .betapt < 0 Then
                                    .betapt = .betapt + TWOPI
                                End If
                                .x2 = (.radius * Cos(.betapt)) + .x3
                                .y2 = (.radius * Sin(.betapt)) + .y3
                                .z2 = .z1 + (1.0# / numseg * tot_ang * zline)
                                ' As with lines, pass 1 is left for the original row, and later
                                ' pieces are saved as new rows with mode 3.
                                If icnt > 1 Then
                                    NewRow = FoundObjectRow
                                    SaveObject(FoundObject, 3, NewRow, False, "", True, CurrentDrawingIndex)

                                    'Add to array
                                    RowArray(icnt) = NewRow
                                End If
                                .x1 = .x2
                                .y1 = .y2
                                .z1 = .z2
                                ' The next piece starts at this end angle and end point.
                                .betapc = .betapt
                            Next icnt
                            'Save original object

                            'Add to array
                            RowArray(1) = FoundObjectRow

                            ' Reloads the stored arc and gives it only the first piece, using the
                            ' same step and wrap from its own betapc. A full circle split in 4
                            ' ends up with betapt = 2π - π/2 = 3π/2.
                            FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                            .betapt = .betapc - (1.0# / numseg * tot_ang)
                            If .betapt < 0 Then
                                .betapt = .betapt + TWOPI
                            End If
                            .x2 = (.radius * Cos(.betapt)) + .x3
                            .y2 = (.radius * Sin(.betapt)) + .y3
                            .z2 = .z1 + (1.0# / numseg * tot_ang * zline)
                            SaveObject(FoundObject, 1, FoundObjectRow, False, "Divide into Segments", True, CurrentDrawingIndex)
                    End Select  'FoundObjectType

                    'Add all to figure
                    If FigureNumber > 0 Then
                        ' Adds the new pieces, slots 2..numseg, to the original's figure; slot 1
                        ' is the original row and the last slot holds the figure number. The tree
                        ' view is flagged for refresh once, after the loop.
                        For i = 2 To UBound(RowArray) - 1

                            'Add to figure. Set NoTreeView flag.
                            AddToFigure(CurrentDrawingIndex, RowArray(i), FigureNumber, 0, False)

                        Next i
                        Drawings(CurrentDrawingIndex).TreeViewChanged = True

                    End If

                    ' The original row, which now holds the first piece, is handed back for
                    ' highlighting.
                    ResetFlag = True
                    SetHighlightObjectRow = FoundObjectRow

                End With
        End Select  'ToolSetup.CommandStep
    End Sub

    ''' <summary>
    ''' A two-pick command: step 2 takes the object to divide and step 3 the object it meets. The
    ''' first object is then split at the meeting point or, when that point lies beyond it,
    ''' stretched to reach it. Every save call here is passed the first object's row.
    ''' </summary>
    Sub DivideAtIntersection(ByRef ResetFlag As Boolean)
        Dim ang2 As Single
        Dim OnCircleFlag As Boolean
        Dim yr, xr1, yr1, xr2, yr2 As Single
        Dim xl, yl, zl As Single
        Dim xint, yint As Single
        Dim slope, intcpt As Single
        Dim distend2 As Integer
        Dim x3, y3, r3, slope3, intcpt3, x4, y4, r4 As Single
        Dim slope4, intcpt4, xint2, yint2 As Single
        Dim x2, y2 As Single
        Dim xcurs, ycurs As Single
        Dim DivideType As Integer
        Dim DividerFoundRow As Integer
        Dim FoundObject1Row As Integer
        Dim DividerControlType, DividingObjectControlType As Integer
        Dim FoundObject As ObjectType
        Dim xdelta1, ydelta1, distsq1 As Single
        Dim xdelta2, ydelta2, distsq2 As Single

        Select Case ToolSetup.CommandStep
            ' Arms the tool so that the next click is handled by Case 2 with find mode 15.
            Case 0, 1
                ToolSetup.ToolName = "Divide at Intersection"
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.AutoFindStep = 15
                ToolSetup.Instruction = "1. Select the Line or Circle to be Divided"
                findflag = 15

            Case 2
                'Step 2
                CursXSave = CursorX
                CursYSave = CursorY
                Select Case enterflag
                    Case 1
                        enterflag = 0
                    Case Else
                        FindObject(15, 1, exitflag)
                        If exitflag = True Then Exit Sub
                End Select
                ' Types 3, 4 and 5 are refused with a beep, and the command stays on step 2 for
                ' another pick.
                Select Case FoundObjectType
                    Case 3, 4, 5
                        Beep()
                        Exit Select
                    Case Else
                        CheckLocked(FoundObjectRow, 0, True, exitflag)
                        If exitflag = True Then
                            exitflag = False
                            ResetFlag = True
                            Exit Select
                        End If
                        ' Saved for step 3, because FoundObjectRow and FoundObjectType are
                        ' overwritten by the second pick.
                        FirstObjectTypeSave = FoundObjectType
                        FirstObjectRowSave = FoundObjectRow

                        ToolSetup.CommandStep = 3
                        enterflag = 0
                        NoFindRow = FoundObjectRow      'Because we don't do EndLoop
                        findflag = 15
                        ToolSetup.AutoFindStep = findflag
                        ToolSetup.TracerType = 28
                        ToolSetup.FoundObject1 = FoundObjectRow
                        ToolSetup.Instruction = "2. Select a Line or Circle at the approximate Intersection Point"
                End Select
            Case 3
                ' This local copy of the cursor is used only within this call, to choose between
                ' two intersection points.
                xcurs = CursorX
                ycurs = CursorY
                ' Enter switches to end-point picking and waits. The next call, with enterflag 2,
                ' searches with find mode 4; a type-4 result leads to DivideType 8 or 9.
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                    Case 2
                        enterflag = 0
                        FindObject(4, 1, exitflag)
                        If exitflag = True Then Exit Select
                    Case Else
                        FindObject(15, 1, exitflag)
                End Select
                ' A failed pick leaves the outer Select before the final ResetFlag and before
                ' CommandStep changes, so the command stays on step 3.
                If exitflag = True Then Exit Select

                ToolSetup.CommandStep = 4
                FoundObject1Row = FoundObjectRow
                ' DivideType from (first type, second type): 1/1 gives 1; 1/2 or 1/3 gives 2; 2/1
                ' gives 4; 2/2 or 2/3 gives 6; 1/4 gives 8; 2/4 gives 9. Any other pair leaves it
                ' 0 and reaches the Case Else message. A second pick of type 3 is rejected just
                ' below in any case.
                If FirstObjectTypeSave = 1 And FoundObjectType = 1 Then
                    DivideType = 1          'Line/EndLine
                ElseIf FirstObjectTypeSave = 1 And FoundObjectType = 2 Then
                    DivideType = 2          'Line/Circle; Divide Line
                ElseIf FirstObjectTypeSave = 1 And FoundObjectType = 3 Then
                    DivideType = 2          'Line/Arc; Divide Line
                ElseIf FirstObjectTypeSave = 2 And FoundObjectType = 1 Then
                    DivideType = 4          'Arc/Line; Divide Arc
                ElseIf FirstObjectTypeSave = 2 And FoundObjectType = 2 Then
                    DivideType = 6          'Arc/Circle; Divide Two Arcs
                ElseIf FirstObjectTypeSave = 2 And FoundObjectType = 3 Then
                    DivideType = 6          'Arc/Arc; Divide Two Arcs
                ElseIf FirstObjectTypeSave = 1 And FoundObjectType = 4 Then
                    DivideType = 8          'EndLine/Circle; Divide EndLine
                ElseIf FirstObjectTypeSave = 2 And FoundObjectType = 4 Then
                    DivideType = 9          'EndArc/Circle; Divide EndArc
                End If
                If FoundObjectType = 3 Then
                    Beep()
                    MsgBox("Select a Line or Circle for the Intersection Object", MsgBoxStyle.Exclamation, "Divide at Intersection")
                    ResetFlag = True
                    Exit Select
                End If

                'Undo
                Undo.SaveUndoAction("Divide at Intersection")

                Select Case DivideType
                    Case 1, 8
                        DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FirstObjectRowSave, False, 1)
                        FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FirstObjectRowSave)
                        ' Both lines pass through CalcLine to get a slope and intercept, and the
                        ' first line's end points are kept for the bounds test.
                        CalcLine(FoundObject.x1, FoundObject.y1, FoundObject.z1, FoundObject.x2, FoundObject.y2, FoundObject.z2, slope, intcpt, xl, yl, zl)
                        slope3 = slope
                        intcpt3 = intcpt
                        xr1 = FoundObject.x1
                        yr1 = FoundObject.y1
                        xr2 = FoundObject.x2
                        yr2 = FoundObject.y2

                        FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObject1Row)
                        CalcLine(FoundObject.x1, FoundObject.y1, FoundObject.z1, FoundObject.x2, FoundObject.y2, FoundObject.z2, slope, intcpt, xl, yl, zl)
                        slope4 = slope
                        intcpt4 = intcpt
                        ' Solves m3·x + b3 = m4·x + b4, so x = (b4 - b3) / (m3 - m4), with both
                        ' parts passed through CheckZero. Example: y = x and y = -x + 4 give x = 4
                        ' / 2 = 2 and y = 2.
                        xint2 = (CheckZero((intcpt4 - intcpt3)) / CheckZero((slope3 - slope4)))
                        ' In that case y comes from the second line's point-slope form through its
                        ' start point, not from the first line's equation.
                        If Abs(intcpt3) > 99999 Then    'Dividing line is a vertical
                            yint2 = (xint2 - FoundObject.x1) * slope4 + FoundObject.y1
                        Else
                            yint2 = slope3 * xint2 + intcpt3
                        End If

                        'If EndLine, move endpoint to Circle's center so that CalcLine will
                        'return EndLine's center circle's root.
                        If DivideType = 8 Then
                            ' For an EndLine pick, the cut point is the second object's start
                            ' point. slope4 is forced one below slope3 so that the parallel test
                            ' that follows cannot reject it.
                            FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObject1Row)
                            xint2 = FoundObject.x1
                            yint2 = FoundObject.y1
                            slope4 = slope3 - 1
                        End If

                        ' Slopes within 0.001 of each other are treated as parallel: the first
                        ' line is redrawn highlighted, a message is shown and the command resets.
                        If Abs(slope3 - slope4) < 0.001 Then
                            DividerFoundRow = FirstObjectRowSave
                            'Highlight the divider given that we don't have dimension marks on it
                            DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, FirstObjectRowSave, False, 1)
                            Beep()
                            MsgBox("No Intersection Found", MsgBoxStyle.Exclamation, "Divide at Intersection")
                            ResetFlag = True
                            Exit Select     'Case 1, 8
                        End If
                        FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FirstObjectRowSave)
                        y2 = yr1
                        yr = yr2
                        ' y2 and yr carry the first line's two y values for the box test, with
                        ' TOMSWAP applied when yr1 is the larger.
                        If yr1 > yr2 Then TOMSWAP(y2, yr)

                        ' A box test with 0.00001 slack: the point must lie within the first
                        ' line's x and y ranges, so a point on its extension fails. A point inside
                        ' makes DivideSave1 split the line there.
                        If (Min(xr1, xr2) <= xint2 + 0.00001 And Max(xr1, xr2) >= xint2 - 0.00001 And y2 <= yint2 + 0.00001 And yr >= yint2 - 0.00001) Then
                            'The divider and line intersect where we thought they would
                            DividerFoundRow = FirstObjectRowSave
                            DivideSave1(FirstObjectRowSave, xint2, yint2, ang2, "Divide at Intersection")
                        Else
                            'Nope, they don't intersect.
                            If xr1 <= xint2 Then
                                ' The point lies beyond the line, so the line is stretched to it.
                                ' When the start's x is at or left of the point, the start stays
                                ' and the end moves; otherwise the end stays and the start moves.
                                ' Example: (0,0)-(1,1) meeting at (2,2) becomes (0,0)-(2,2). Only
                                ' x and y change.
                                FoundObject.x1 = xr1
                                FoundObject.y1 = yr1
                                FoundObject.x2 = xint2
                                FoundObject.y2 = yint2
                            Else
                                FoundObject.x2 = xr2
                                FoundObject.y2 = yr2
                                FoundObject.x1 = xint2
                                FoundObject.y1 = yint2
                            End If

                            SaveObject(FoundObject, 1, FirstObjectRowSave, False, "Divide at Intersection", True, CurrentDrawingIndex)

                        End If
                        Exit Select     'Case 1, 8
                    Case 2, 4, 9
                        ' DividerControlType records the first object's kind and
                        ' DividingObjectControlType the second's (1 line, 2 circle). Together they
                        ' load one line into x2, y2, x4, y4 and one circle into x3, y3, r3 for
                        ' IntersectLineCircle.
                        If DivideType = 2 Then
                            DividerControlType = 1
                            DividingObjectControlType = 2
                        Else
                            DividerControlType = 2
                            DividingObjectControlType = 1
                        End If

                        'Look for intersection
                        DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FirstObjectRowSave, False, 1)
                        FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FirstObjectRowSave)
                        Select Case DividerControlType
                            Case 1      'Line
                                ' A line's end points are kept twice: xr1..yr2 for the bounds test
                                ' and x2..y4 for the intersection call.
                                xr1 = FoundObject.x1
                                yr1 = FoundObject.y1
                                xr2 = FoundObject.x2
                                yr2 = FoundObject.y2

                                x2 = FoundObject.x1
                                y2 = FoundObject.y1
                                x4 = FoundObject.x2
                                y4 = FoundObject.y2
                            Case 2      'Circle
                                x3 = FoundObject.x3
                                y3 = FoundObject.y3
                                r3 = FoundObject.radius
                        End Select

                        ' For an EndArc pick, the cut point is the second object's start point, so
                        ' no line-circle intersection is computed.
                        If DivideType = 9 Then
                            'EndArc
                            FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObject1Row)
                            xint2 = FoundObject.x1
                            yint2 = FoundObject.y1
                        Else
                            FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObject1Row)
                            Select Case DividingObjectControlType
                                Case 1      'Line
                                    x2 = FoundObject.x1
                                    y2 = FoundObject.y1
                                    x4 = FoundObject.x2
                                    y4 = FoundObject.y2
                                Case 2      'Circle
                                    x3 = FoundObject.x3
                                    y3 = FoundObject.y3
                                    r3 = FoundObject.radius
                            End Select
                            IntersectLineCircle(x2, y2, x4, y4, x3, y3, r3, xint, yint, xint2, yint2, distend2, slope3, intcpt3)

                            ' distend2 is read as the number of crossings. With two, the one
                            ' nearer the cursor at the second pick is kept. Example: crossings
                            ' (0,5) and (0,-5) with the cursor at (1,4) keep (0,5).
                            Select Case distend2
                                Case 1
                                    xint2 = xint
                                    yint2 = yint
                                Case 2
                                    'The line can intersect in 1 or 2 places.
                                    'Use the shorter segment.
                                    xdelta1 = xcurs - xint
                                    ydelta1 = ycurs - yint
                                    distsq1 = Sqrt((xdelta1 * xdelta1) + (ydelta1 * ydelta1))
                                    xdelta1 = xcurs - xint2
                                    ydelta1 = ycurs - yint2
                                    distsq2 = Sqrt((xdelta1 * xdelta1) + (ydelta1 * ydelta1))
                                    If distsq1 < distsq2 Then
                                        xint2 = xint
                                        yint2 = yint
                                    Else
                                        xint2 = xint2
                                        yint2 = yint2
                                    End If
                                ' With no crossing, the first object is redrawn highlighted, the
                                ' user is told, and the sub exits after setting ResetFlag.
                                Case Else
                                    'No Intersection Found.  Do nothing
                                    'Highlight the divider given that we don't have dimension marks on it
                                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, FirstObjectRowSave, False, 1)
                                    Beep()
                                    MsgBox("No Intersection Found", MsgBoxStyle.Exclamation, "Divide at Intersection")
                                    ResetFlag = True
                                    Exit Sub
                            End Select
                        End If

                        'Is the dividing object another line or a circle
                        Select Case DividerControlType
                            Case 1
                                '*** Divider is a Line ***
                                'Check the real line end points for bounds check on the intersection between the drawn line and the divider
                                y2 = yr1
                                yr = yr2
                                If yr1 > yr2 Then TOMSWAP(y2, yr)

                                ' This is the same box test as for two lines, against the first
                                ' line's saved end points. A point off the line stretches the line
                                ' instead of splitting it.
                                If (Min(xr1, xr2) <= xint2 + 0.00001 And Max(xr1, xr2) >= xint2 - 0.00001 And y2 <= yint2 + 0.00001 And yr >= yint2 - 0.00001) Then
                                    'The divider and line intersect where we thought they would
                                    Select Case DivideType
                                        ' A line first and a circle second; the line is split with
                                        ' DivideSave1.
                                        Case 2
                                            DivideSave1(FirstObjectRowSave, xint2, yint2, ang2, "Divide at Intersection")
                                            Exit Select    'Case 2, 4, 9
                                        Case 4
                                            'Reverse which Object is saved as 1 and 2 (First Object 1 Save vs FoundObject 1 Save)
                                            DivideSave2(FirstObjectRowSave, xint2, yint2, ang2, "Divide at Intersection")
                                            Exit Select    'Case 2, 4, 9
                                        Case 3
                                            Exit Select     'Case 2, 4, 9

                                        Case Else
                                            Exit Select     'Case 2, 4, 9
                                    End Select
                                Else
                                    'Nope, they don't intersect.
                                    'Modify first line.
                                    FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FirstObjectRowSave)
                                    ' As in the line/line case, the start is kept when its x is at
                                    ' or left of the point; otherwise the end is kept.
                                    If xr1 <= xint2 Then
                                        FoundObject.x1 = xr1
                                        FoundObject.y1 = yr1
                                        FoundObject.x2 = xint2
                                        FoundObject.y2 = yint2
                                    Else
                                        FoundObject.x2 = xr2
                                        FoundObject.y2 = yr2
                                        FoundObject.x1 = xint2
                                        FoundObject.y1 = yint2
                                    End If
                                    SaveObject(FoundObject, 1, FirstObjectRowSave, False, "Divide at Intersection", True, CurrentDrawingIndex)
                                    ResetFlag = True
                                    Exit Select     'Case 2, 4, 9
                                End If

                            Case 2
                                '*** Divider is a Circle ***
                                FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FirstObjectRowSave)
                                'Check if the intersection is within the circle's arc---
                                CheckBetweenCircleEnds(xint2, yint2, FoundObject.betapc, FoundObject.betapt, FoundObject.x3, FoundObject.y3, OnCircleFlag)
                                ' When CheckBetweenCircleEnds reports the point within the arc's
                                ' span, DivideSave2 splits the arc there.
                                If OnCircleFlag = True Then
                                    DivideSave2(FirstObjectRowSave, xint2, yint2, ang2, "Divide at Intersection")
                                    Exit Select     'Case 2, 4, 9

                                Else
                                    'No, not within the arc range
                                    'Modify whatever end is closest to the Cursor upon selection
                                    xdelta1 = CursXSave - FoundObject.x1
                                    ydelta1 = CursYSave - FoundObject.y1
                                    distsq1 = xdelta1 * xdelta1 + ydelta1 * ydelta1
                                    xdelta2 = CursXSave - FoundObject.x2
                                    ydelta2 = CursYSave - FoundObject.y2
                                    distsq2 = xdelta2 * xdelta2 + ydelta2 * ydelta2
                                    ' Squared distances from the step-2 cursor to each arc end
                                    ' decide which end moves. The nearer end is set to the point,
                                    ' and its angle is recomputed by CalcCircleAngle (betapt for
                                    ' the x2, y2 end, betapc for the x1, y1 end). Example: cursor
                                    ' (9,1), start (10,0) and end (0,10) give 2 versus 162, so the
                                    ' start moves.
                                    If distsq1 > distsq2 Then
                                        FoundObject.x2 = xint2
                                        FoundObject.y2 = yint2
                                        CalcCircleAngle(xint2, yint2, FoundObject.x3, FoundObject.y3, FoundObject.betapt)
                                    Else
                                        FoundObject.x1 = xint2
                                        FoundObject.y1 = yint2
                                        CalcCircleAngle(xint2, yint2, FoundObject.x3, FoundObject.y3, FoundObject.betapc)
                                    End If
                                    SaveObject(FoundObject, 1, FirstObjectRowSave, False, "Divide at Intersection", True, CurrentDrawingIndex)
                                    ResetFlag = True
                                    Exit Select     'Case 2, 4, 9
                                End If
                        End Select
                        Exit Select     'Case 2, 4, 9
                    Case 6
                        DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FirstObjectRowSave, False, 1)
                        ' Only centres and radii are passed on, so both objects are intersected as
                        ' full circles.
                        FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FirstObjectRowSave)
                        x3 = FoundObject.x3
                        y3 = FoundObject.y3
                        r3 = FoundObject.radius
                        FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObject1Row)
                        x4 = FoundObject.x3
                        y4 = FoundObject.y3
                        r4 = FoundObject.radius
                        Intersect2Circles(x3, y3, r3, x4, y4, r4, xint, yint, xint2, yint2, distend2)
                        FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FirstObjectRowSave)
                        Select Case distend2
                            ' A single crossing goes straight to DivideSave2 without the arc-span
                            ' test.
                            Case 1
                                xint2 = xint
                                yint2 = yint
                            ' With two crossings, the one nearer the second-pick cursor is kept
                            ' and tested against the first arc's span. On the arc, the code falls
                            ' through to DivideSave2. Off the arc, the nearer end is stretched as
                            ' in the line/circle branch, kc is set to 2, and the sub exits.
                            Case 2
                                'They can intersect in two places
                                xdelta1 = xcurs - xint
                                ydelta1 = ycurs - yint
                                distsq1 = xdelta1 * xdelta1 + ydelta1 * ydelta1
                                xdelta2 = xcurs - xint2
                                ydelta2 = ycurs - yint2
                                distsq2 = xdelta2 * xdelta2 + ydelta2 * ydelta2
                                If distsq1 < distsq2 Then
                                    xint2 = xint
                                    yint2 = yint
                                Else
                                    xint2 = xint2
                                    yint2 = yint2
                                End If
                                FoundObject = Drawings(CurrentDrawingIndex).ObjectArray(FirstObjectRowSave)
                                'Check if the intersection is within the circle's arc---
                                CheckBetweenCircleEnds(xint2, yint2, FoundObject.betapc, FoundObject.betapt, FoundObject.x3, FoundObject.y3, OnCircleFlag)
                                If OnCircleFlag = True Then
                                    Exit Select    'Case 6
                                Else
                                    'No
                                    'Modify whatever end is closest to the Cursor upon selection
                                    xdelta1 = CursXSave - FoundObject.x1
                                    ydelta1 = CursYSave - FoundObject.y1
                                    distsq1 = xdelta1 * xdelta1 + ydelta1 * ydelta1
                                    xdelta2 = CursXSave - FoundObject.x2
                                    ydelta2 = CursYSave - FoundObject.y2
                                    distsq2 = xdelta2 * xdelta2 + ydelta2 * ydelta2

                                    If distsq1 > distsq2 Then
                                        FoundObject.x2 = xint2
                                        FoundObject.y2 = yint2
                                        CalcCircleAngle(xint2, yint2, FoundObject.x3, FoundObject.y3, FoundObject.betapt)
                                    Else
                                        FoundObject.x1 = xint2
                                        FoundObject.y1 = yint2
                                        CalcCircleAngle(xint2, yint2, FoundObject.x3, FoundObject.y3, FoundObject.betapc)
                                    End If

                                    FoundObject.kc = 2

                                    SaveObject(FoundObject, 1, FirstObjectRowSave, False, "Divide at Intersection", True, CurrentDrawingIndex)
                                    ResetFlag = True
                                    Exit Sub
                                End If

                            Case Else
                                'Highlight the divider given that we don't have dimension marks on it
                                DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, FirstObjectRowSave, False, 1)
                                'No intersection
                                Beep()
                                MsgBox("No Intersection Found", MsgBoxStyle.Exclamation, "Divide at Intersection")
                                ResetFlag = True
                                Exit Sub
                        End Select
                        ' Reached for a single crossing or an on-arc crossing; it splits the first
                        ' arc at xint2, yint2.
                        DivideSave2(FirstObjectRowSave, xint2, yint2, ang2, "Divide at Intersection")
                        Exit Select     'Case 6
                    ' DivideType 0, an unhandled pair of types, lands here and no object is saved.
                    Case Else
                        MsgBox("Sorry, Talrarel cannot Intersect the Selected Objects", MsgBoxStyle.Exclamation, "Divide at Intersection")
                        ResetFlag = True
                        Exit Select     'Case Else
                End Select  'DivideType
                ' Every path that leaves the DivideType Select ends the command here; the Exit Sub
                ' paths inside it set ResetFlag themselves.
                ResetFlag = True
        End Select  'ToolSetup.CommandStep
    End Sub
End Module
