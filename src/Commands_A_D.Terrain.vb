Option Strict Off
Option Explicit On

Partial Module Commands_A_D

#Region "Terrain Routines"

    ''' <summary>
    ''' A terrain grid belongs to a figure (kc 6) whose FontSize is the Grids index. Point (row, col)
    ''' lies at MinX + (col - 1) * GridSize, MinY + (row - 1) * GridSize from the figure's exact
    ''' extents, and colours the cell above and right of it, as DrawTerrain draws it.
    ''' </summary>
    Private Sub GetTerrainRowCol(ByVal gridindex As Integer, ByVal MinX As Single, ByVal MinY As Single, ByVal x As Single, ByVal y As Single, ByRef row As Integer, ByRef col As Integer)
        With Drawings(CurrentDrawingIndex).Grids(gridindex)
            col = Int((x - MinX) / .GridSize) + 1
            row = Int((y - MinY) / .GridSize) + 1
            If col < 1 Then col = 1
            If col > .cols Then col = .cols
            If row < 1 Then row = 1
            If row > .rows Then row = .rows
        End With
    End Sub

    ''' <summary>
    ''' Applies the terrain toolbar's tool to the grid of the terrain figure: to the square under
    ''' the click, or to every square inside the fence when a fence was drawn (DragFenceFlag 1).
    ''' </summary>
    Public Sub EditTerrain(ByVal ThisObjectRow As Integer, ByRef ResetFlag As Boolean)
        Dim gridindex, row, col, r1, r2, c1, c2 As Integer
        Dim MinX, MinY, MinZ, MaxX, MaxY, MaxZ As Single
        If onerrflag Then On Error Resume Next

        gridindex = CInt(Drawings(CurrentDrawingIndex).ObjectArray(ThisObjectRow).FontSize)
        SetMaxLimitValues(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        CalcFigureMaxMinExact(ThisObjectRow, CurrentDrawingIndex, MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        If DragFenceFlag = 1 Then
            GetTerrainRowCol(gridindex, MinX, MinY, Math.Min(zoomx1, CursorX), Math.Min(zoomy1, CursorY), r1, c1)
            GetTerrainRowCol(gridindex, MinX, MinY, Math.Max(zoomx1, CursorX), Math.Max(zoomy1, CursorY), r2, c2)
            DragFenceFlag = 0
            ToolSetup.TracerType = 0
        Else
            GetTerrainRowCol(gridindex, MinX, MinY, FindMouseDownX, FindMouseDownY, r1, c1)
            r2 = r1 : c2 = c1
        End If

        Undo.SaveUndoAction("Edit Terrain")
        For row = r1 To r2
            For col = c1 To c2
                TerrainSetSquare(gridindex, row, col)
            Next
        Next
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(CurrentDrawingIndex) = True
    End Sub

    ''' <summary>
    ''' Returns the terrain elevation at (x, y) in the current drawing, or -99.9 where no terrain
    ''' grid covers the point or its square was cleared (colour ARGB 1). Inside a square the
    ''' height lies on the two triangles the 3d view makes of it.
    ''' </summary>
    Public Function CheckTerrainElevation(ByVal x As Single, ByVal y As Single) As Single
        Dim ObjectRow, gridindex, row, col As Integer
        Dim MinX, MinY, MinZ, MaxX, MaxY, MaxZ, fx, fy As Single
        If onerrflag Then On Error Resume Next

        CheckTerrainElevation = -99.9F
        For ObjectRow = 10 To Drawings(CurrentDrawingIndex).ObjectArray.Length - 1
            If Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).kc = 6 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).FontSize > 0 Then
                gridindex = CInt(Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).FontSize)
                SetMaxLimitValues(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
                CalcFigureMaxMinExact(ObjectRow, CurrentDrawingIndex, MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
                If x >= MinX And x <= MaxX And y >= MinY And y <= MaxY Then
                    With Drawings(CurrentDrawingIndex).Grids(gridindex)
                        ' The last row and column of points only close the squares before them.
                        GetTerrainRowCol(gridindex, MinX, MinY, x, y, row, col)
                        If col = .cols Then col -= 1
                        If row = .rows Then row -= 1
                        If .grid(row, col).C.ToArgb <> 1 Then
                            fx = (x - MinX) / .GridSize - (col - 1)
                            fy = (y - MinY) / .GridSize - (row - 1)
                            If fx + fy <= 1 Then
                                Return .grid(row, col).Z + fx * (.grid(row, col + 1).Z - .grid(row, col).Z) + fy * (.grid(row + 1, col).Z - .grid(row, col).Z)
                            Else
                                Return .grid(row + 1, col + 1).Z + (1 - fx) * (.grid(row + 1, col).Z - .grid(row + 1, col + 1).Z) + (1 - fy) * (.grid(row, col + 1).Z - .grid(row + 1, col + 1).Z)
                            End If
                        End If
                    End With
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Gives the terrain figure at ToObjectRow its own copy of the grid of FromObjectRow, in a free
    ''' slot of the target drawing's Grids (never slot 0, as FontSize 0 means no terrain).
    ''' </summary>
    Public Sub CopyTerrainObject(ByVal ToDrawingIndex As Integer, ByVal ToObjectRow As Integer, ByVal FromDrawingIndex As Integer, ByVal FromObjectRow As Integer)
        Dim FromGrid, ToGrid, idx As Integer
        If onerrflag Then On Error Resume Next

        FromGrid = CInt(Drawings(FromDrawingIndex).ObjectArray(FromObjectRow).FontSize)
        If Drawings(ToDrawingIndex).Grids Is Nothing Then ReDim Drawings(ToDrawingIndex).Grids(0)
        For idx = 1 To Drawings(ToDrawingIndex).Grids.Length - 1
            If Drawings(ToDrawingIndex).Grids(idx).grid Is Nothing OrElse Drawings(ToDrawingIndex).Grids(idx).rows = 0 Then
                ToGrid = idx
                Exit For
            End If
        Next
        If ToGrid = 0 Then
            ReDim Preserve Drawings(ToDrawingIndex).Grids(Drawings(ToDrawingIndex).Grids.Length)
            ToGrid = Drawings(ToDrawingIndex).Grids.Length - 1
        End If
        Drawings(ToDrawingIndex).Grids(ToGrid) = Drawings(FromDrawingIndex).Grids(FromGrid)
        Drawings(ToDrawingIndex).Grids(ToGrid).grid = CType(Drawings(FromDrawingIndex).Grids(FromGrid).grid.Clone, GridPointType(,))
        Drawings(ToDrawingIndex).ObjectArray(ToObjectRow).FontSize = ToGrid
    End Sub

    ''' <summary>
    ''' Shows the terrain toolbar for the terrain figure at DragObjectRow, its labels in drawing
    ''' units as tText_ValueChanged writes them and its buttons as the grid and tool are set.
    ''' </summary>
    Public Sub DrawTerrainToolbar()
        Dim gridindex As Integer
        Dim v As Single
        If onerrflag Then On Error Resume Next

        gridindex = CInt(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize)
        With FormMain
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_ChangeElevation, v)
            .ToolStripLabel1.Text = StrgNum(v)
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_SetElevation, v)
            .ToolStripLabel2.Text = StrgNum(v)
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(CurrentDrawingIndex).Grids(gridindex).GridSize, v)
            .ToolStripLabel4.Text = StrgNum(v)
            DrawTerrainColorLabel()
            .ToolStripButton1.Checked = (Talrarel.TerrainTool = TerrainToolType.Raise)
            .ToolStripButton2.Checked = (Talrarel.TerrainTool = TerrainToolType.SetElevation)
            .ToolStripButton3.Checked = (Talrarel.TerrainTool = TerrainToolType.Delete)
            .ToolStripButton6.Checked = (Talrarel.TerrainTool = TerrainToolType.RecolorTerrain)
            .ToolStripButton4.Checked = Drawings(CurrentDrawingIndex).Grids(gridindex).AutoColor
            .ToolStripButton6.Enabled = Not Drawings(CurrentDrawingIndex).Grids(gridindex).AutoColor
            .ToolStripButton5.Checked = Drawings(CurrentDrawingIndex).Grids(gridindex).DrawSides
            .ToolStripButton8.Checked = (Drawings(CurrentDrawingIndex).Grids(gridindex).reseverved3 = 1)
            .TerrainToolbar.Visible = True
            .TerrainToolbar.BringToFront()
        End With
    End Sub

    ''' <summary>
    ''' Hides the terrain toolbar and drops its tool, so clicks no longer edit terrain.
    ''' </summary>
    Public Sub HideTerrainToolbar()
        If onerrflag Then On Error Resume Next
        Talrarel.TerrainTool = 0
        With FormMain
            .ToolStripButton1.Checked = False
            .ToolStripButton2.Checked = False
            .ToolStripButton3.Checked = False
            .ToolStripButton6.Checked = False
            .TerrainToolbar.Visible = False
        End With
    End Sub

#End Region

End Module
