' Interactive drawing commands are driven by ToolSetup.CommandStep, and each call runs one step
' before moving the step on or setting ResetFlag to end the command. DivideAtSpacing cuts the
' selected object into pieces at a typed spacing. The first piece is written back into the
' selected row, and every later piece is saved as a new object carrying the original's layer,
' style and caps. ArcFrom3Points records two picked points over two calls and builds the arc from
' the third, optionally at a fixed radius. TerrainSetSquare edits one terrain grid cell and, for
' elevation tools, moves objects with the terrain code onto the new surface height.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Drawing.Text
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Runtime.Serialization.Formatters.Binary

Partial Module Commands_A_D

#Region "DivideAtSpacing"


    Public Sub DivideAtSpacing(ByRef ResetFlag As Boolean, ByRef SetHighlightObjectRow As Integer, ByVal LocateType As Integer)

        ' Static, so the last spacing entered survives between calls and is handed to the input
        ' dialog again on the next use.
        Static Spacing As Single

        Dim ActualObjectCopy As ObjectType

        Dim Segments(,) As Single

        Dim ObjectLayer As Integer
        Dim ObjectStyle As Integer
        Dim ObjectLineStartCap As Integer
        Dim ObjectLineEndCap As Integer


        Dim SaveObjectRow As Integer
        Dim SelectedObjectRow As Integer
        Dim v As Integer
        Dim InstructionText As String
        Dim blankdouble As Single

        Dim BoxType1 As BoxType

        'Command Steps
        'Case 0      'Initialize Parameters

        'Case 1      'Input Object
        'Case 2      'Input Divider Spacing


        Select Case ToolSetup.CommandStep
            ' Steps 0 and 1 do the same setup and jump straight to step 2, so there is no separate
            ' step for choosing the object; the 15 used here matches the FindObject(15, ...)
            ' search in step 2.
            Case 0, 1

                ToolSetup.ToolName = "Divide at Spacing"
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0

                findflag = 15
                ToolSetup.AutoFindStep = 15

                ToolSetup.Instruction = "1. Select the Line or Circle to be Divided"


            Case 2

                ' When enterflag is 1 the search is skipped and the flag is cleared, so the next
                ' use searches again; otherwise FindObject may leave through exitflag.
                If enterflag = 1 Then
                    enterflag = 0
                Else
                    FindObject(15, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If

                ' A highlighted row takes priority, and 0 falls back to the row FoundObjectRow
                ' found.
                SelectedObjectRow = HighlightObject
                If SelectedObjectRow = 0 Then SelectedObjectRow = FoundObjectRow
                ' A locked object ends the command with nothing changed.
                CheckLocked(SelectedObjectRow, 0, True, exitflag)
                If exitflag = True Then
                    exitflag = False
                    ResetFlag = True
                    Exit Sub
                End If

                InstructionText = "Enter the Spacing along the object below."

                Dim p1 As Integer
                Dim p2 As Integer

                DrawObjectHighlightTemp(SelectedObjectRow)

' The code returns here when the spacing is too long, asking again with a changed instruction and
' the same object.
StartOver:

                ' The input dialog is placed at the object's bx2, by2 position.
                p1 = Drawings(CurrentDrawingIndex).ObjectArray(SelectedObjectRow).bx2
                p2 = Drawings(CurrentDrawingIndex).ObjectArray(SelectedObjectRow).by2

                InputToolBarDialog(1, p1, p2, Spacing, blankdouble, 0, InstructionText, "Spacing", "", "", LocateType)
                ' Any endflag above 0 cancels the command before anything is changed.
                If endflag > 0 Then
                    endflag = 0
                    ResetFlag = True
                    Exit Sub
                End If

                SetHighlightObjectRow = SelectedObjectRow

                DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, SelectedObjectRow, False, 1)

                ActualObjectCopy = Drawings(CurrentDrawingIndex).ObjectArray(SelectedObjectRow)

                ' These are kept so that each new piece saved in the loop is given the same layer,
                ' style and caps.
                ObjectLayer = ActualObjectCopy.layer
                ObjectStyle = ActualObjectCopy.Style
                ObjectLineStartCap = ActualObjectCopy.LineStartCap
                ObjectLineEndCap = ActualObjectCopy.LineEndCap


                ' The box is taken before the object is changed and is used for the redraw at the
                ' end.
                Call GetObjectBox(0, CurrentDrawingIndex, BoxType1, SelectedObjectRow)

                'Check spacing distance 
                ReDim Segments(2, 1)
                CalcObjectSegments(ActualObjectCopy, Spacing, Segments, False, 0)
                ' Column 1 of Segments is the start point, and each later column ends one piece. A
                ' top column below 3 (the start and the end only) means no division point fits, so
                ' nothing is changed and the spacing is asked for again.
                If UBound(Segments, 2) < 3 Then
                    Beep()
                    InstructionText = "Spacing entered is beyond the length of the Object."
                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, SelectedObjectRow, False, 1)
                    GoTo StartOver
                End If


                ' The undo point is saved only after the spacing is accepted, so rejected retries
                ' add no undo entries.
                Call SaveUndoAction("Divide at Spacing")

                Dim BegPointX As Single
                Dim BegPointY As Single
                Dim BegPointZ As Single
                Dim EndPointX As Single
                Dim EndPointY As Single
                Dim EndPointZ As Single

                Dim cutX1 As Single
                Dim cutY1 As Single
                Dim cutZ1 As Single
                Dim cutX2 As Single
                Dim cutY2 As Single
                Dim cutZ2 As Single

                BegPointX = Segments(0, 1)
                BegPointY = Segments(1, 1)
                BegPointZ = Segments(2, 1)
                ' Each pass pairs column v-1 with column v. For a top column of 4 there are pieces
                ' for v = 2, 3 and 4: the first is held for the original row and the other two
                ' become new objects.
                For v = 2 To UBound(Segments, 2)
                    EndPointX = Segments(0, v)
                    EndPointY = Segments(1, v)
                    EndPointZ = Segments(2, v)

                    Select Case ActualObjectCopy.kc
                        Case 1
                            ActualObjectCopy.x1 = BegPointX
                            ActualObjectCopy.y1 = BegPointY
                            ActualObjectCopy.z1 = BegPointZ
                            ActualObjectCopy.x2 = EndPointX
                            ActualObjectCopy.y2 = EndPointY
                            ActualObjectCopy.z2 = EndPointZ
                            ' The first piece is not saved here; its ends are kept in the cut
                            ' variables and written over the selected object after the loop.
                            If v = 2 Then
                                cutX1 = ActualObjectCopy.x1
                                cutY1 = ActualObjectCopy.y1
                                cutZ1 = ActualObjectCopy.z1
                                cutX2 = ActualObjectCopy.x2
                                cutY2 = ActualObjectCopy.y2
                                cutZ2 = ActualObjectCopy.z2
                            Else
                                Call SaveObject(ActualObjectCopy, 0, SaveObjectRow, False, "", False, CurrentDrawingIndex)
                                Drawings(CurrentDrawingIndex).ObjectArray(SaveObjectRow).layer = ObjectLayer
                                Drawings(CurrentDrawingIndex).ObjectArray(SaveObjectRow).Style = ObjectStyle
                                Drawings(CurrentDrawingIndex).ObjectArray(SaveObjectRow).LineStartCap = ObjectLineStartCap
                                Drawings(CurrentDrawingIndex).ObjectArray(SaveObjectRow).LineEndCap = ObjectLineEndCap
                            End If

                        Case 2
                            If v = 2 Then
                                cutX1 = BegPointX
                                cutY1 = BegPointY
                                cutZ1 = BegPointZ
                                cutX2 = EndPointX
                                cutY2 = EndPointY
                                cutZ2 = EndPointZ
                            Else
                                ' For kc 2, betapt comes from the piece's start and betapc from
                                ' its end, both about x3, y3, and the points are stored the other
                                ' way round: the start in x2 and the end in x1.
                                Call CalcCircleAngle(BegPointX, BegPointY, ActualObjectCopy.x3, ActualObjectCopy.y3, ActualObjectCopy.betapt)
                                Call CalcCircleAngle(EndPointX, EndPointY, ActualObjectCopy.x3, ActualObjectCopy.y3, ActualObjectCopy.betapc)
                                ActualObjectCopy.x2 = BegPointX
                                ActualObjectCopy.y2 = BegPointY
                                ActualObjectCopy.z2 = BegPointZ
                                ActualObjectCopy.x1 = EndPointX
                                ActualObjectCopy.y1 = EndPointY
                                ActualObjectCopy.z1 = EndPointZ
                                Call SaveObject(ActualObjectCopy, 0, SaveObjectRow, False, "", False, CurrentDrawingIndex)
                                Drawings(CurrentDrawingIndex).ObjectArray(SaveObjectRow).layer = ObjectLayer
                                Drawings(CurrentDrawingIndex).ObjectArray(SaveObjectRow).Style = ObjectStyle
                                Drawings(CurrentDrawingIndex).ObjectArray(SaveObjectRow).LineStartCap = ObjectLineStartCap
                                Drawings(CurrentDrawingIndex).ObjectArray(SaveObjectRow).LineEndCap = ObjectLineEndCap

                            End If

                    End Select

                    ' The end of this piece becomes the start of the next, so neighbouring pieces
                    ' share an endpoint and leave no gap.
                    BegPointX = EndPointX
                    BegPointY = EndPointY
                    BegPointZ = EndPointZ
                Next

                'Fix original object to cut it short at Spacing
                Select Case ActualObjectCopy.kc
                    ' The selected object is cut down to the first piece, using the same point
                    ' order and angle work as the loop for each kc.
                    Case 1
                        ActualObjectCopy.x1 = cutX1
                        ActualObjectCopy.y1 = cutY1
                        ActualObjectCopy.z1 = cutZ1
                        ActualObjectCopy.x2 = cutX2
                        ActualObjectCopy.y2 = cutY2
                        ActualObjectCopy.z2 = cutZ2
                    Case 2
                        Call CalcCircleAngle(cutX1, cutY1, ActualObjectCopy.x3, ActualObjectCopy.y3, ActualObjectCopy.betapt)
                        Call CalcCircleAngle(cutX2, cutY2, ActualObjectCopy.x3, ActualObjectCopy.y3, ActualObjectCopy.betapc)
                        ActualObjectCopy.x2 = cutX1
                        ActualObjectCopy.y2 = cutY1
                        ActualObjectCopy.z2 = cutZ1
                        ActualObjectCopy.x1 = cutX2
                        ActualObjectCopy.y1 = cutY2
                        ActualObjectCopy.z1 = cutZ2
                End Select

                ' Mode 1 with SelectedObjectRow puts the first piece back into the selected row,
                ' while the new pieces above used mode 0 and got their row back in SaveObjectRow.
                Call SaveObject(ActualObjectCopy, 1, SelectedObjectRow, False, "", False, CurrentDrawingIndex)


                ResetFlag = True
                ' The redraw covers the box taken before the change.
                DrawWindowMultiple((BoxType1), 1, 1)

        End Select


    End Sub

#End Region


#Region "ArcFrom3Points"

    Public Sub ArcFrom3Points(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)

        Dim Distance As Single
        Dim DeltaX As Single
        Dim DeltaY As Single


        Select Case ToolSetup.CommandStep
            'Case 0      'Initialize Parameters
            'Case 1     'Select PC for the Arc
            'Case 2     'Select PT for the Arc
            'Case 3       'Select 3rd point on the Arc

            Case 0

                ' Step 1 stores the cursor into c's first point, step 2 into its second, and step
                ' 3 uses the cursor as the third point.
                ToolSetup.ToolName = "Arc from 3 Points"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 5
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0

                ToolSetup.AutoFindStep = 66

                ToolSetup.Instruction = "1. Select the PC point for the Arc, <Shift>+ to Get End."
                findflag = 6


            Case 1
                c.x1 = CursorX
                c.y1 = CursorY
                c.z1 = CursorZ
                ToolSetup.CommandStep = 2
                enterflag = 0
                endpointflag = 0
                ToolSetup.Instruction = "2. Select the PT point for the Arc, <Shift>+ to Get End."
                ' The tracer type changes only after the first point exists.
                ToolSetup.TracerType = 41

            Case 2
                c.x2 = CursorX
                c.y2 = CursorY
                c.z2 = CursorZ
                ToolSetup.CommandStep = 3
                enterflag = 0
                endpointflag = 0
                ToolSetup.Instruction = "2. Select the 3rd point on the Arc"

            Case 3

                ' With a fixed radius on, only X and Y of the two stored points are checked. For
                ' points (0,0) and (6,8) the distance is 10: a radius of 4 gives 10 > 8 and is
                ' rejected, while a radius of 5 gives 10 > 10, which is false, so it is accepted.
                If SetDimension.CircleRadius.OnOff = True Then
                    c.radius = SetDimension.CircleRadius.Value

                    'Make sure radius is large enough to make points on arc
                    DeltaX = c.x1 - c.x2
                    DeltaY = c.y1 - c.y2
                    Distance = Sqrt(Pow(DeltaX, 2) + Pow(DeltaY, 2))
                    If Distance > c.radius * 2 Then
                        Call Beep()
                        MsgBox("Distance between Points is greater than the specified radius")
                        ResetFlag = True
                        SetHighlightObject2 = 0
                        Exit Sub
                    End If

                    ' The cursor point is passed in along with the radius and both stored points,
                    ' and the result is written into c.
                    Call Arc2PointsRadius(c.x1, c.y1, c.x2, c.y2, c.radius, CursorX, CursorY, c)

                Else
                    ' With no fixed radius, the arc comes from the two stored points and the
                    ' current cursor.
                    Call Arc3Points(c, CursorX, CursorY)

                End If

                ' SetHighlightObject2 is passed to SaveObject with the new object, and the command
                ' then ends.
                Call SaveObject(c, 0, SetHighlightObject2, True, "Arc from 3 points", True, CurrentDrawingIndex)
                ResetFlag = True

        End Select


    End Sub

#End Region

#Region "Terrain Routines"

    ''' <summary>
    ''' gridrow picks the grid in the current drawing, and row and col pick the cell inside it.
    ''' </summary>
    Public Sub TerrainSetSquare(ByVal gridrow As Integer, ByVal row As Integer, ByVal col As Integer)

        Dim ObjectRow As Integer
        Dim Elevation As Single
        Dim ObjectRow2 As Integer
        Dim StartElevation As Single

        Select Case Talrarel.TerrainTool

            Case TerrainToolType.Raise
                ' Holding Shift lowers the cell by the same step. For example, with a step of 2, a
                ' Z of 5 becomes 3, or 7 without Shift.
                If MouseDownShift = 1 Then
                    Drawings(CurrentDrawingIndex).Grids(gridrow).grid(row, col).Z -= Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_ChangeElevation
                Else
                    Drawings(CurrentDrawingIndex).Grids(gridrow).grid(row, col).Z += Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_ChangeElevation
                End If
                ' The scan starts at row 10. Only objects with the terrain code on a layer whose
                ' Visible is 1 get their z1 reset to CheckTerrainElevation at their x1, y1.
                For ObjectRow = 10 To Drawings(CurrentDrawingIndex).ObjectArray.Length - 1
                    If Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).kc = ObjectCode.ONALAYOBJ_TERRAIN AndAlso Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).layer).Visible = 1 Then
                        Elevation = CheckTerrainElevation(Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).x1, Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).y1)
                        ' A result of -99.9 leaves that object's z1 as it was.
                        If Elevation <> -99.9F Then
                            Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).z1 = Elevation

                        End If
                    End If
                Next


            Case TerrainToolType.SetElevation
                ' Unlike Raise, the cell is given the toolbar's absolute value, and then the same
                ' re-seating of terrain objects follows.
                Drawings(CurrentDrawingIndex).Grids(gridrow).grid(row, col).Z = Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_SetElevation
                For ObjectRow2 = 10 To Drawings(CurrentDrawingIndex).ObjectArray.Length - 1
                    If Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow2).kc = ObjectCode.ONALAYOBJ_TERRAIN AndAlso Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow2).layer).Visible = 1 Then
                        StartElevation = CheckTerrainElevation(Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow2).x1, Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow2).y1)
                        If StartElevation <> -99.9F Then
                            Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow2).z1 = StartElevation

                        End If
                    End If
                Next

            Case TerrainToolType.Delete
                ' Delete and RecolorTerrain change only the cell colour, and no objects are moved.
                Drawings(CurrentDrawingIndex).Grids(gridrow).grid(row, col).C = System.Drawing.Color.FromArgb(1)

            Case TerrainToolType.RecolorTerrain
                ' The colour comes from the toolbar's integer value, taken through Color.FromArgb.
                Drawings(CurrentDrawingIndex).Grids(gridrow).grid(row, col).C = System.Drawing.Color.FromArgb(Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_TerrainColor)

        End Select


    End Sub

#End Region


End Module
