' Builds a circular arc from three picks, with ToolSetup.CommandStep selecting which step runs.
' CirclePCtoRadius is called repeatedly, handles one step per call, and keeps the picks in the
' shared object c. Step 1 takes the point on curve (PC). Step 2 takes the radius point, which
' setPC turns into the centre, radius and start angle. Step 3 hands off to SetPT, which fixes the
' end angle, saves the arc and sets ResetFlag to end the command. DragDataClear returns an empty
' drag record.
Option Strict Off
Option Explicit On

Partial Module Commands_A_D

    '*********************************************
    'CIRCLE PC TO RADIUS COMMAND
    '*********************************************

    Public Sub CirclePCtoRadius(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        ' Each call advances at most one step. In steps 1 to 3 the enterflag block works the same
        ' way: a first Enter changes the prompt and exits, and a second Enter runs FindObject. The
        ' step continues only when exitflag comes back False, and enterflag is then reset to 0.
        Select Case ToolSetup.CommandStep

            'initialise command
            Case 0
                ToolSetup.ToolName = "Circle: PC to Radius"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 4
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Circular Arc Point on Curve (PC)."
                ToolSetup.AutoFindStep = 66

            Case 1
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                    Case 2
                        Call FindObject(4, 1, exitflag)
                        If exitflag = True Then
                            Exit Sub
                        Else
                            enterflag = 0
                        End If
                End Select
                ToolSetup.Instruction = "2. Select the Radius Point"
                ToolSetup.CommandStep = 2
                ToolSetup.TracerType = 4
                ' The PC is copied into the end point and centre slots, and c is given a tiny
                ' nonzero radius and angles, so c holds a complete arc before the radius point is
                ' known.
                c.x1 = CursorX
                c.y1 = CursorY
                c.z1 = CursorZ
                c.x2 = c.x1
                c.y2 = c.y1
                c.z2 = c.z1
                c.x3 = c.x1
                c.y3 = c.y1
                c.z3 = c.z1
                c.radius = 0.001
                c.betapc = 0.001
                c.betapt = 0.001

            'get circle along center
            Case 2
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                    Case 2
                        Call FindObject(4, 1, exitflag)
                        If exitflag = True Then
                            Exit Sub
                        Else
                            enterflag = 0
                        End If
                End Select
                Call setPC(c, ToolSetup.Instruction)
                ' The pointer is moved back to the PC before step 3 picks the far end of the arc.
                Call SetMousePointerPosition(c.x1, c.y1)
                ToolSetup.CommandStep = 3
                ToolSetup.TracerType = 6
                FoundObjectRow = 0
                MouseMoveFlag = 1

            'get circular point
            Case 3
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                    Case 2
                        Call FindObject(4, 1, exitflag)
                        If exitflag = True Then
                            Exit Sub
                        Else
                            enterflag = 0
                        End If
                End Select
                Call SetPT(c, ResetFlag, 0, SetHighlightObject2)
        End Select
    End Sub

    Private Sub setPC(ByRef c As ObjectType, ByRef Instruction As String)
        'set pc
        c.x3 = CursorX
        c.y3 = CursorY
        ' Unless overridden below, the radius is the plain distance from the PC to the picked
        ' centre. betapc is the PC's angle about that centre, found with the same CalcCircleAngle
        ' argument order that SetPT uses for the end point.
        c.radius = System.Math.Sqrt((c.x1 - CursorX) ^ 2 + (c.y1 - CursorY) ^ 2)
        Call CalcCircleAngle(c.x1, c.y1, c.x3, c.y3, c.betapc)

        'set dimension
        Select Case MasterCol
            ' When MasterCol is 9, the fixed radius setting is ignored and the picked centre
            ' stands.
            Case 9
            Case Else
                If SetDimension.CircleRadius.OnOff = True Then
                    Dim dx As Double
                    Dim dy As Double
                    Dim d As Double

                    c.radius = SetDimension.CircleRadius.Value
                    dx = CheckZero(CursorX - c.x1)
                    dy = CheckZero(CursorY - c.y1)

                    d = System.Math.Sqrt(dx * dx + dy * dy)
                    ' The centre is moved along the PC-to-cursor direction until it sits at the
                    ' fixed radius. For example, PC (0,0), cursor (3,4) and radius 10 give d = 5
                    ' and a centre of (6,8).
                    c.x3 = c.x1 + dx * c.radius / d
                    c.y3 = c.y1 + dy * c.radius / d
                End If
        End Select

        If SetDimension.CircleAngle.OnOff = True Then
            ToolSetup.Instruction = "3. Select the Direction of the Circular Arc"
        Else
            ToolSetup.Instruction = "3. Select the Circular Arc Point on Tangent (PT)"
        End If
    End Sub

    Private Sub SetPT(ByRef c As ObjectType, ByRef ResetFlag As Boolean, ByVal foundrownum1 As Integer, ByRef SetHighlightObject2 As Integer)
        Dim objectnum As Integer
        Dim DrawResult As Integer

        If SetDimension.CircleAngle.OnOff = True Then
            Dim dSA1 As Single
            Dim dSA2 As Single
            Dim sa1 As Single
            Dim sa2 As Single
            Dim dx1 As Single
            Dim dy1 As Single
            Dim dx2 As Single
            Dim dy2 As Single

            If System.Math.Abs(SetDimension.CircleAngle.Value) < 0.0001 Then
                DrawResult = MsgBox("Zero Delta Angle set in Dimension Angle Option, canceling Circle Command.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Circle Command - Set Angle Option")
                ResetFlag = True
                Exit Sub
            End If

            ' With a fixed sweep, the two candidate end angles lie the set number of degrees
            ' either side of betapc, converted to radians by pi/180 and wrapped once into 0 to
            ' TWOPI. The candidate whose point is nearer the cursor wins. For example, betapc 0.5
            ' and 90 degrees give sa1 = -1.0708, wrapped to 5.2124, and sa2 = 2.0708.
            sa1 = c.betapc - SetDimension.CircleAngle.Value * 0.017453293
            If sa1 > TWOPI Then sa1 = sa1 - TWOPI
            If sa1 < 0 Then sa1 = sa1 + TWOPI
            Call CalcCircleCoords(c.x3, c.y3, c.radius, sa1, dx1, dy1)
            dSA1 = (dx1 - CursorX) ^ 2 + (dy1 - CursorY) ^ 2

            sa2 = c.betapc + SetDimension.CircleAngle.Value * 0.017453293
            If sa2 > TWOPI Then sa2 = sa2 - TWOPI
            If sa2 < 0 Then sa2 = sa2 + TWOPI
            Call CalcCircleCoords(c.x3, c.y3, c.radius, sa2, dx2, dy2)
            dSA2 = (dx2 - CursorX) ^ 2 + (dy2 - CursorY) ^ 2

            If dSA1 < dSA2 Then
                c.betapt = sa1
            Else
                c.betapt = sa2
            End If

        Else
            Call CalcCircleAngle(CursorX, CursorY, c.x3, c.y3, c.betapt)
        End If
        ' The end point is placed on the circle at betapt, so it sits at the radius even when the
        ' cursor does not.
        Call CalcCircleCoords(c.x3, c.y3, c.radius, c.betapt, c.x2, c.y2)

        ' A near-zero radius or a zero sweep beeps and ends the command without saving anything.
        If c.radius < 0.000001 Or System.Math.Abs(c.betapt - c.betapc) < 0.000001 Then
            Beep()
            ResetFlag = True
            Exit Sub
        End If

        'Set Ending Point
        c.z2 = CursorZ

        'change start/end if necessary
        If AccumAngle > 0 Then
            ' When AccumAngle is positive, the start and end angles and points are exchanged
            ' together, so each angle still matches its point.
            Call TOMSWAP(c.betapc, c.betapt)
            Call TOMSWAP(c.x1, c.x2)
            Call TOMSWAP(c.y1, c.y2)
            Call TOMSWAP(c.z1, c.z2)
        End If

        c.kc = 2
        ' For MasterCol 9, the end elevations come from CalcProjectElevation, and the new arc
        ' takes its layer and style from the row passed in foundrownum1, which the shown caller
        ' passes as 0. Other modes save with the sixth SaveObject argument set to True.
        If MasterCol = 9 Then
            'calculate elevation for arc

            Call CalcProjectElevation(ToolSetup.FoundObject1, CurrentDrawingIndex, _
                AccumAngle, c.betapt, c.betapc, c.z1, c.z2)
            Call SaveObject(c, 0, objectnum, True, "Create Arc", False, CurrentDrawingIndex)
            Drawings(CurrentDrawingIndex).ObjectArray(objectnum).layer = _
              Drawings(CurrentDrawingIndex).ObjectArray(foundrownum1).layer
            Drawings(CurrentDrawingIndex).ObjectArray(objectnum).Style = _
              Drawings(CurrentDrawingIndex).ObjectArray(foundrownum1).Style
            FoundObjectRow = objectnum
        Else
            Call SaveObject(c, 0, objectnum, True, "Create Arc", True, CurrentDrawingIndex)
        End If

        ' The new object's index goes back to the caller for highlighting, and ResetFlag then ends
        ' the command.
        SetHighlightObject2 = objectnum

        ResetFlag = True
    End Sub

    '*********************************************
    'DRAGSET CLEAR COMMAND
    '*********************************************

    Public Function DragDataClear(ByVal thisdragdata As DragDataType) As DragDataType
        ' The argument is never read. The result is a new default DragDataType, which callers
        ' assign over their own copy.
        DragDataClear = New DragDataType
    End Function

End Module
