' Draws selection overlays on the plan and side picture boxes, and draws terrain grids as coloured
' cells with optional crosses, elevation labels and grid lines. DrawHighlightObject is the main
' entry point. It outlines the highlighted object, or the row in FigureCreateObjectRow. In plan
' view, while an object is being dragged, it also redraws that object's terrain through
' DrawTerrain and adds a dotted bounding box, an orange marker and the handles from HandleArray.
' DrawObjectHighlight and DrawEndpointHighlight draw straight onto fresh Graphics taken from the
' picture boxes, so their marks last only until the next repaint. All routines read the current
' drawing through Drawings(CurrentDrawingIndex) and flip Y by subtracting it from the visible
' height in drawing units.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Partial Module DrawObjects

    ''' <summary>
    ''' Re-entry guard for DrawHighlightObject. It is set on entry and cleared on the way out, so a
    ''' call that arrives while one is running returns at once without drawing.
    ''' </summary>
    Private hq As Boolean

    ''' <summary>
    ''' AxisType picks the view whose picture box width sets the pen scale. Handles, the drag
    ''' rectangle and the terrain redraw happen only for AxisType 0 with DragObjectRow above zero.
    ''' Every size here is in drawing units, so g must already carry the view's scale.
    ''' </summary>
    Public Sub DrawHighlightObject(ByVal AxisType As Integer, ByVal g As System.Drawing.Graphics)

        'AxisType is 0,1,2 for plan, profile, offsetprofile
        Dim i As Integer
        Dim HandleSize As Single
        Dim ArcSize As Single
        Dim handleX As Single
        Dim handleY As Single
        Dim CircleSize As Single

        ' With onerrflag set, a failing statement is skipped and drawing carries on with the next
        ' one.
        If onerrflag Then
            On Error Resume Next
        End If

        If hq = True Then Exit Sub
        hq = True
        ' Either a highlighted object or a row in FigureCreateObjectRow triggers drawing. The
        ' latter takes over HighlightObject for the length of this call.
        If HighlightObject > 0 Or FigureCreateObjectRow > 0 Then
            'Do handles if select structure is open
            If FigureCreateObjectRow > 0 Then HighlightObject = FigureCreateObjectRow
            ' Rows whose kc is zero or below draw nothing.
            If Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).kc > 0 Then

                Using HandlePen As New Pen(Color.Black), HandleBrush As New SolidBrush(Color.Red), HighlightPen As New Pen(Color.FromArgb(Talrarel.FigureHighlightColor))
                    Select Case AxisType
                        Case 1
                            ' 2 * CRScale / width is two screen pixels expressed in drawing units.
                            ' With CRScale 500 over a 1000-pixel box, one pixel is 0.5 units,
                            ' giving a width of 1.
                            HighlightPen.Width = (2 * Drawings(CurrentDrawingIndex).DrawScreen.CRScale) / FormMain.PictureBoxSideLeft.ClientSize.Width
                        Case 2
                            HighlightPen.Width = (2 * Drawings(CurrentDrawingIndex).DrawScreen.CRScale) / FormMain.PictureBoxSideRight.ClientSize.Width
                        Case Else
                            HighlightPen.Width = (2 * Drawings(CurrentDrawingIndex).DrawScreen.CRScale) / FormMain.PictureBox1.ClientSize.Width
                    End Select
                    ' The handle pen copies the highlighted object's start and end caps.
                    HandlePen.SetLineCap(Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).LineStartCap, Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).LineEndCap, DashCap.Flat)
                    ' The object itself is outlined first, so the handles and rectangles below are
                    ' painted on top of it.
                    DrawHighlightFast(2, AxisType, g, HighlightObject, 0)
                    If AxisType = 0 AndAlso DragObjectRow > 0 Then
                        HandleSize = GetHandleSize(CurrentDrawingIndex)
                        HandlePen.Width = HandleSize / 6
                        ' Antialiasing is switched off for the handles, and it stays off on g
                        ' after this method returns.
                        g.SmoothingMode = SmoothingMode.None
                        ' CircleSize is the visible height in drawing units (height times units
                        ' per pixel). Every Y below is drawn as CircleSize minus y, turning the
                        ' drawing's upward Y into the screen's downward Y. With a 600 by 800 box
                        ' and CRScale 400 it is 600 * 0.5 = 300.
                        CircleSize = FormMain.PictureBox1.ClientSize.Height * (Drawings(CurrentDrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width)
                        ' A dragged object with kc 6 and a positive FontSize has a grid to show,
                        ' so its terrain is redrawn with crosses, grid lines and elevation labels.
                        ' Any other dragged object hides the terrain toolbar if it is open.
                        If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 6 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize > 0 Then
                            DrawTerrain(g, CircleSize, DragObjectRow, True, True)
                        ElseIf FormMain.TerrainToolbar.Visible = True Then
                            HideTerrainToolbar()
                        End If

                        ' A dotted bounding box is drawn only for kc 4 when FillStyle exceeds 1,
                        ' for kc 5 while the text edit box is hidden, and for kc 6 always. Other
                        ' kc values get no box.
                        Select Case Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc
                            Case 4
                                If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FillStyle > 1 Then
                                    HighlightPen.DashStyle = DashStyle.Dot
                                    DrawScaledRectangle(g, HighlightPen, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bx1, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).by2, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bx2, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).by1, CircleSize)
                                End If

                            Case 5
                                If Not FormMain.EditTextTb.Visible Then
                                    HighlightPen.DashStyle = DashStyle.Dot
                                    DrawScaledRectangle(g, HighlightPen, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bx1, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).by2, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bx2, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).by1, CircleSize)
                                End If

                            Case 6
                                HighlightPen.DashStyle = DashStyle.Dot
                                DrawScaledRectangle(g, HighlightPen, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bx1, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).by2, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bx2, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).by1, CircleSize)
                        End Select

                        ' The orange ring reuses the highlight pen, so its colour and dash are
                        ' reset here after the dotted boxes.
                        HighlightPen.Color = Color.Orange
                        HighlightPen.DashStyle = DashStyle.Solid
                        ' ArcSize is 15 screen pixels in drawing units. Subtracting half from x
                        ' and adding half to y before the flip centres the ring on
                        ' HandleArray(10).
                        ArcSize = 15 * Drawings(CurrentDrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width
                        handleX = HandleArray(10).x - (ArcSize / 2)
                        handleY = HandleArray(10).y + (ArcSize / 2)

                        g.DrawArc(HighlightPen, handleX, CircleSize - handleY, ArcSize, ArcSize, 0, 360)

                        HandlePen.Color = Color.Black
                        HandlePen.DashStyle = DashStyle.Solid
                        ' Entries 0 to 9 of HandleArray are the square handles. Each visible one
                        ' is filled in its own colour and outlined in black, extending HandleSize
                        ' right and HandleSize down from its x,y point.
                        For i = 0 To 9
                            If HandleArray(i).Visible Then
                                HandleBrush.Color = Color.FromArgb(HandleArray(i).Color)
                                DrawScaledFillRectangle(g, HandleBrush, HandleArray(i).x, HandleArray(i).y, HandleArray(i).x + HandleSize, HandleArray(i).y - HandleSize, CircleSize)
                                DrawScaledRectangle(g, HandlePen, HandleArray(i).x, HandleArray(i).y, HandleArray(i).x + HandleSize, HandleArray(i).y - HandleSize, CircleSize)
                            End If
                        Next
                    End If
                End Using
            End If
            ' HighlightObject is set to 0 here, not back to its earlier value, after a
            ' FigureCreateObjectRow pass.
            If FigureCreateObjectRow > 0 Then HighlightObject = 0
        End If

        hq = False
    End Sub

    ''' <summary>
    ''' Draws the grid stored in Grids at the index held by the object's FontSize, cell by cell from
    ''' the figure's minimum corner, with optional crosses, elevation labels and grid lines. yoffset
    ''' is the visible height in drawing units used to flip Y, so gr must already be scaled to
    ''' drawing units.
    ''' </summary>
    Public Sub DrawTerrain(ByVal gr As Graphics, ByVal yoffset As Single, ByVal thisobjectrow As Integer, ByVal DrawGridLines As Boolean, ByVal DrawElevations As Boolean)
        Dim ThisGridRows As Integer
        Dim ThisGridCols As Integer
        Dim row As Integer
        Dim col As Integer
        Dim thisfactor As Single
        Dim CX As Single
        Dim CY As Single
        Dim cr, cg, cb As Integer
        Dim gridindex As Integer
        Dim CountObject As Integer
        Dim MaxGridZ, MinGridZ As Single
        Dim MaxX As Single
        Dim MaxY As Single
        Dim MinX As Single
        Dim MinY, MaxZ, MinZ As Single
        Dim GridSize As Single
        Dim CircleSize As Single
        Dim zText As String
        Dim MaxObjectRow As Integer
        Dim DrawColor As System.Drawing.Color
        Dim MinObjectRow As Integer
        Dim MaxGridRows As Integer
        Dim MaxGridCols As Integer
        Dim TerrainColorInt As Integer
        Dim ConvZ As Single
        If onerrflag Then
            On Error Resume Next
        End If
        ' The object's FontSize holds the index of its grid in Grids and is converted with CInt.
        gridindex = CInt(Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).FontSize)
        thisfactor = 1.02
        GridSize = Drawings(CurrentDrawingIndex).Grids(gridindex).GridSize

        ThisGridRows = Drawings(CurrentDrawingIndex).Grids(gridindex).rows
        ThisGridCols = Drawings(CurrentDrawingIndex).Grids(gridindex).cols
        ' The elevation range starts at opposite extremes so that the first cell seen replaces
        ' both.
        MaxGridZ = -100000000
        MinGridZ = 100000000
        MinObjectRow = 10
        ' The colour range spans every grid of an object with kc 6 and a positive FontSize from
        ' row 10 on, not only this one. Under AutoColor, one elevation therefore maps to the same
        ' colour in every terrain of the drawing.
        For CountObject = MinObjectRow To Drawings(CurrentDrawingIndex).ObjectArray.Length - 1
            If Drawings(CurrentDrawingIndex).ObjectArray(CountObject).kc = 6 Then
                If Drawings(CurrentDrawingIndex).ObjectArray(CountObject).FontSize > 0 Then
                    MaxObjectRow = CInt(Drawings(CurrentDrawingIndex).ObjectArray(CountObject).FontSize)
                    MaxGridRows = Drawings(CurrentDrawingIndex).Grids(MaxObjectRow).rows
                    MaxGridCols = Drawings(CurrentDrawingIndex).Grids(MaxObjectRow).cols
                    For row = 1 To MaxGridRows
                        For col = 1 To MaxGridCols
                            If Drawings(CurrentDrawingIndex).Grids(MaxObjectRow).grid(row, col).Z > MaxGridZ Then MaxGridZ = Drawings(CurrentDrawingIndex).Grids(MaxObjectRow).grid(row, col).Z
                            If Drawings(CurrentDrawingIndex).Grids(MaxObjectRow).grid(row, col).Z < MinGridZ Then MinGridZ = Drawings(CurrentDrawingIndex).Grids(MaxObjectRow).grid(row, col).Z
                        Next
                    Next
                End If
            End If
        Next

        ' The bounds used below are the values left by these two calls for this figure. MinX and
        ' MinY act as the lower-left corner of cell (1,1).
        SetMaxLimitValues(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        CalcFigureMaxMinExact(thisobjectrow, CurrentDrawingIndex, MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        ' The label size starts at a quarter cell, is held between CRScale/200 and CRScale/20
        ' drawing units, and is then turned into pixels. Example: GridSize 40 with CRScale 100
        ' gives 10, capped at 5; in a 500-pixel box that becomes 5 * 500 / 100 = 25.
        CircleSize = GridSize / 4
        If CircleSize > (Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 20) Then CircleSize = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 20
        If CircleSize < (Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 200) Then CircleSize = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 200


        CircleSize = CircleSize * (FormMain.PictureBox1.Width / Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
        ' libgdiplus (Mono) scales text by the world transform that SetScale gives the drawing scale
        ' too, so there the label size goes back to drawing units, laid out TextLayoutScale times larger.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then CircleSize = CircleSize / gr.PageScale * TextLayoutScale

        Using DrawFont As New System.Drawing.Font("Arial", CircleSize)
            CX = MinX
            ' Columns advance X and rows advance Y, both 1-based, so grid(row, col) covers CX to
            ' CX+GridSize and CY to CY+GridSize.
            For col = 1 To ThisGridCols
                CY = MinY
                For row = 1 To ThisGridRows
                    ' A cell whose colour has ARGB value 1 gets a red cross instead of a fill, and
                    ' its label contrast is then judged against white.
                    If Drawings(CurrentDrawingIndex).Grids(gridindex).grid(row, col).C.ToArgb = 1 Then
                        If DrawGridLines Then
                            cr = Color.White.R
                            cg = Color.White.G
                            cb = Color.White.B
                            ' A cell is drawn only when its centre lies below MaxX and MaxY, so a
                            ' final partial row or column past the figure's bounds is left out.
                            ' Labels are not filtered this way.
                            If ((CY + GridSize / 2) < MaxY And (CX + GridSize / 2) < MaxX) Then
                                Using CrossPen As New Pen(Color.Red, GridSize / 100)
                                    ' Each Y is flipped as YOffset minus y, so the cell's top edge
                                    ' is YOffset - (CY + GridSize).
                                    gr.DrawLine(CrossPen, CX, YOffset - (CY + GridSize), CX + GridSize, YOffset - CY)
                                    gr.DrawLine(CrossPen, CX + GridSize, YOffset - (CY + GridSize), CX, YOffset - CY)
                                End Using
                            End If
                        End If
                    Else
                        ' AutoColor picks the colour from the cell's Z within the drawing-wide
                        ' range found above. Otherwise the colour stored in the cell is used.
                        If Drawings(CurrentDrawingIndex).Grids(gridindex).AutoColor Then
                            TerrainColorInt = FunctionsDraw.GetTerrainColor(MaxGridZ - MinGridZ, Drawings(CurrentDrawingIndex).Grids(gridindex).grid(row, col).Z, MinGridZ, True)

                            DrawColor = System.Drawing.Color.FromArgb(TerrainColorInt)
                        Else
                            DrawColor = Drawings(CurrentDrawingIndex).Grids(gridindex).grid(row, col).C
                        End If

                        cr = DrawColor.R
                        cg = DrawColor.G
                        cb = DrawColor.B

                        If ((CY + GridSize / 2) < MaxY And (CX + GridSize / 2) < MaxX) Then
                            Dim TempColor As System.Drawing.Color
                            ' While the terrain toolbar is open, the fill drops to alpha 100 of
                            ' 255, so whatever lies under the terrain shows through.
                            If FormMain.TerrainToolbar.Visible = True Then
                                TempColor = System.Drawing.Color.FromArgb(100, DrawColor.R, DrawColor.G, DrawColor.B)
                            Else
                                TempColor = DrawColor
                            End If

                            Using TempBrush As New SolidBrush(TempColor)
                                ' thisfactor widens each fill by 2% of GridSize, so it reaches
                                ' into the next cell and adjacent fills leave no gap between them.
                                gr.FillRectangle(TempBrush, CX, YOffset - (CY + GridSize), thisfactor * GridSize, thisfactor * GridSize)
                            End Using

                        End If
                    End If
                    ' Labels appear when requested or when the grid's reseverved3 equals 1.
                    If (DrawElevations Or Drawings(CurrentDrawingIndex).Grids(gridindex).reseverved3 = 1) Then
                        Using DrawBrush As New SolidBrush(Color.Black)
                            ' Cells in the last row or column are judged against the background
                            ' colour instead. Text is black when R+G+B exceeds 510 and white
                            ' otherwise: white (765) gets black text, while grey 100,100,100 (300)
                            ' gets white.
                            If row = ThisGridRows Or col = ThisGridCols Then
                                DrawColor = System.Drawing.Color.FromArgb(Talrarel.BackgroundColor)
                                cr = DrawColor.R
                                cg = DrawColor.G
                                cb = DrawColor.B
                            End If
                            If cr + cg + cb > 255 * 2 Then
                                DrawBrush.Color = System.Drawing.Color.Black
                            Else
                                DrawBrush.Color = System.Drawing.Color.White
                            End If
                            ConvZ = Drawings(CurrentDrawingIndex).Grids(gridindex).grid(row, col).Z
                            ' The stored Z is converted into the drawing's units in place before
                            ' formatting.
                            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ConvZ, ConvZ)
                            ' The format drops the leading zero, so 0.25 becomes .25 and gets its
                            ' 0 back here. Values between 0 and -1 are formatted from their
                            ' absolute value and prefixed with -0, so -0.25 shows as -0.25. Values
                            ' within 0.000001 of zero show as 0.
                            zText = Format(ConvZ, "#######.##")
                            If ConvZ > 0 And ConvZ < 0.9999 Then
                                zText = "0" & zText
                            ElseIf ConvZ < -0.0001 And ConvZ > -0.999999 Then
                                zText = Format(Abs(ConvZ), "#######.##")
                                zText = "-" & "0" & zText
                            ElseIf ConvZ > -0.000001 And ConvZ < 0.000001 Then
                                zText = "0"
                            End If
                            ' The label is drawn under a shrunk transform at coordinates
                            ' multiplied by TextLayoutScale. This lands it at the same place while
                            ' the text is laid out TextLayoutScale times larger, and restoring the
                            ' saved state returns gr to its scale for the next cell.
                            Dim LabelState As Drawing2D.GraphicsState = gr.Save()
                            gr.ScaleTransform(1 / TextLayoutScale, 1 / TextLayoutScale)
                            ' The label's top sits 0.4 GridSize above the cell's lower edge.
                            gr.DrawString(zText, DrawFont, DrawBrush, CX * TextLayoutScale, (YOffset - (CY + (0.4 * GridSize))) * TextLayoutScale)
                            gr.Restore(LabelState)
                        End Using

                    End If
                    CY = CY + GridSize
                Next
                CX = CX + GridSize
            Next
        End Using
        ' Gray lines one thousandth of CRScale wide are drawn every GridSize across the figure's
        ' bounds, starting from MinX and MinY.
        If (DrawGridLines Or Drawings(CurrentDrawingIndex).Grids(gridindex).reseverved3 = 1) Then
            'Draw axes lines
            Using gridpen As New Pen(Color.Gray, (Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 1000))
                For CX = MinX To MaxX Step GridSize
                    gr.DrawLine(gridpen, CX, YOffset - MinY, CX, YOffset - MaxY)
                Next
                For CY = MinY To MaxY Step GridSize
                    gr.DrawLine(gridpen, MinX, YOffset - CY, MaxX, YOffset - CY)
                Next
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Draws one row's highlight straight onto new Graphics for the plan view and, in Multiview,
    ''' both side views, each scaled first with its own corner and scale. Nothing is stored, so the
    ''' highlight lasts only until that box repaints.
    ''' </summary>
    Public Sub DrawObjectHighlight(ByVal TheObjectRow As Integer)
        'Call this sub when an object is highlighted from lists

        Dim g1 As Graphics
        Dim g2 As Graphics
        Dim g3 As Graphics
        Dim p As Pen
        If onerrflag Then
            On Error Resume Next
        End If
        p = New Pen(Color.Black)
        g1 = FormMain.PictureBox1.CreateGraphics
        g2 = FormMain.PictureBoxSideLeft.CreateGraphics
        g3 = FormMain.PictureBoxSideRight.CreateGraphics
        SetScale(g1, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
        If Talrarel.Multiview Then
            SetScale(g2, FormMain.PictureBoxSideLeft.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale)
            SetScale(g3, FormMain.PictureBoxSideRight.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale)

        End If

        ' Rows with kc 6 go through DrawFigure. All other rows first get the pen for their layer
        ' and style, and then the pen's colour is replaced by ObjectHighlightColor.
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).kc
            Case 6 'terrain

                DrawFigure(0, CurrentDrawingIndex, 2, TheObjectRow, g1, p, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)

                If Talrarel.Multiview Then
                    DrawFigure(1, CurrentDrawingIndex, 2, TheObjectRow, g2, p, FormMain.PictureBoxSideLeft.ClientSize.Width, FormMain.PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale)
                    DrawFigure(2, CurrentDrawingIndex, 2, TheObjectRow, g3, p, FormMain.PictureBoxSideRight.ClientSize.Width, FormMain.PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale)
                End If

            Case Else
                SetPenColorStyle(0, g1, p, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).layer, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).Style)
                ' Line caps are set once on the shared pen, before the plan view is drawn.
                p.SetLineCap(Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).LineStartCap, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).LineEndCap, DashCap.Flat)
                p.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                DrawObject(2, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow), g1, p, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)

                If Talrarel.Multiview Then
                    SetPenColorStyle(1, g2, p, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).layer, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).Style)

                    p.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                    DrawObject(2, 1, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow), g2, p, FormMain.PictureBoxSideLeft.ClientSize.Width, FormMain.PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, False)
                    SetPenColorStyle(2, g3, p, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).layer, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow).Style)

                    p.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                    DrawObject(2, 2, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(TheObjectRow), g3, p, FormMain.PictureBoxSideRight.ClientSize.Width, FormMain.PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, False)
                End If
        End Select
        ' The side-view Graphics are created and disposed even when Multiview is off.
        g1.Dispose()
        g2.Dispose()
        g3.Dispose()
        p.Dispose()
        ' PictureBox3 is repainted after the direct drawing on the other boxes.
        FormMain.PictureBox3.Refresh()
    End Sub

    Public Sub DrawObjectHighlightTemp(ByVal thisObjectIndex As Integer)
        ' The list highlight is drawn only while AutoFind is 0; otherwise nothing is drawn.
        If Talrarel.AutoFind = 0 Then DrawObjectHighlight(thisObjectIndex)
    End Sub

    ''' <summary>
    ''' Selects the row in the object grid and the tree view, then repaints PictureBox3.
    ''' </summary>
    Public Sub DrawObjectsTab(ByVal ObjectListObjectRow As Integer)

        If onerrflag Then
            On Error Resume Next
        End If

        SetUpObjectDGV(ObjectListObjectRow)
        SetTreeViewSelectedNode(ObjectListObjectRow)
        FormMain.PictureBox3.Refresh()

    End Sub

    ''' <summary>
    ''' Marks an endpoint in the plan view with a filled AliceBlue circle ringed in the figure
    ''' highlight colour, centred on x9,y9 in drawing units. g is set to the plan view's scale here
    ''' first.
    ''' </summary>
    Public Sub DrawEndpointHighlight2(ByVal g As Graphics, ByVal x9 As Single, ByVal y9 As Single, ByVal z9 As Single)
        Dim handleX As Single
        Dim handleY As Single
        Dim HandleSize As Single
        Dim CircleSize As Single

        SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)

        ' HandleSize comes from GetConstantScaleBlock, and the ring width is a fifth of it.
        HandleSize = GetConstantScaleBlock(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
        ' This is the visible height in drawing units, used to flip y. Half a handle is taken from
        ' x9 and added to y9 before the flip, so the circle's bounding box centres it on the
        ' point.
        CircleSize = FormMain.PictureBox1.ClientSize.Height * (Drawings(CurrentDrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width)
        handleX = x9 - (HandleSize / 2)
        handleY = y9 + (HandleSize / 2)
        Using LineBrush As New SolidBrush(Color.FromArgb(255, Color.AliceBlue)), LinePen As New Pen(Color.FromArgb(Talrarel.FigureHighlightColor))
            LinePen.Width = HandleSize / 5
            g.FillEllipse(LineBrush, handleX, CircleSize - handleY, HandleSize, HandleSize)
            g.DrawArc(LinePen, handleX, CircleSize - handleY, HandleSize, HandleSize, 0, 360)
        End Using

    End Sub

    ''' <summary>
    ''' Wraps DrawEndpointHighlight2 with a fresh Graphics for PictureBox1, so the mark is not kept
    ''' and disappears on the next repaint.
    ''' </summary>
    Public Sub DrawEndpointHighlight(ByVal x9 As Single, ByVal y9 As Single, ByVal z9 As Single)
        Dim gp1 As Graphics

        If onerrflag Then
            On Error Resume Next
        End If
        gp1 = FormMain.PictureBox1.CreateGraphics
        DrawEndpointHighlight2(gp1, x9, y9, z9)
        gp1.Dispose()

    End Sub

End Module
