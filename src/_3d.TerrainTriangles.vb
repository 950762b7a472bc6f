Option Strict Off
Option Explicit On

Partial Module _3d

    ''' <summary>
    ''' Appends two triangles for every square of a terrain grid, split and wound as the auto
    ''' terrain of Form3d, and with DrawSides a wall from the outer edges down to the lower of the
    ''' base elevation and the grid's lowest point. Cleared squares (colour ARGB 1) add nothing.
    ''' AutoColor shades by height, otherwise each square takes its point's colour.
    ''' </summary>
    Public Sub MakeTrianglesFromTerrain2(ByVal ObjectRow As Integer, ByVal ThisDrawingIndex As Integer, ByVal ThisGrid As GridType, ByRef ThisTriangleList() As point3dC, ByRef ThisLineList() As point3dC)
        Dim row, col, i, n, c As Integer
        Dim MinX, MinY, MinZ, MaxX, MaxY, MaxZ, LowZ, HighZ, BottomZ As Single
        Dim tris As New List(Of point3dC)

        SetMaxLimitValues(MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        CalcFigureMaxMinExact(ObjectRow, ThisDrawingIndex, MinX, MinY, MinZ, MaxX, MaxY, MaxZ)
        ' Members left out of the 3d copy give no extents; the figure's box then places the grid.
        If MinX > MaxX Then
            MinX = Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).bx1
            MinY = Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).by1
        End If
        LowZ = 100000000 : HighZ = -100000000
        For row = 1 To ThisGrid.rows
            For col = 1 To ThisGrid.cols
                If ThisGrid.grid(row, col).Z < LowZ Then LowZ = ThisGrid.grid(row, col).Z
                If ThisGrid.grid(row, col).Z > HighZ Then HighZ = ThisGrid.grid(row, col).Z
            Next
        Next
        BottomZ = Math.Min(LowZ, BaseElevation)

        Dim AddPoint = Sub(r As Integer, k As Integer, z As Single)
                           Dim p As point3dC
                           p.x = MinX + (k - 1) * ThisGrid.GridSize
                           p.y = MinY + (r - 1) * ThisGrid.GridSize
                           p.z = z
                           p.c = If(ThisGrid.AutoColor, GetTerrainColor(HighZ - LowZ, z, LowZ, False), c)
                           tris.Add(p)
                       End Sub
        Dim AddSide = Sub(r1 As Integer, k1 As Integer, r2 As Integer, k2 As Integer)
                          AddPoint(r1, k1, ThisGrid.grid(r1, k1).Z)
                          AddPoint(r2, k2, ThisGrid.grid(r2, k2).Z)
                          AddPoint(r2, k2, BottomZ)
                          AddPoint(r1, k1, ThisGrid.grid(r1, k1).Z)
                          AddPoint(r2, k2, BottomZ)
                          AddPoint(r1, k1, BottomZ)
                      End Sub

        For row = 1 To ThisGrid.rows - 1
            For col = 1 To ThisGrid.cols - 1
                c = ThisGrid.grid(row, col).C.ToArgb
                If c <> 1 Then
                    AddPoint(row, col, ThisGrid.grid(row, col).Z)
                    AddPoint(row + 1, col, ThisGrid.grid(row + 1, col).Z)
                    AddPoint(row, col + 1, ThisGrid.grid(row, col + 1).Z)
                    AddPoint(row + 1, col, ThisGrid.grid(row + 1, col).Z)
                    AddPoint(row + 1, col + 1, ThisGrid.grid(row + 1, col + 1).Z)
                    AddPoint(row, col + 1, ThisGrid.grid(row, col + 1).Z)
                    If ThisGrid.DrawSides Then
                        If row = 1 Then AddSide(row, col, row, col + 1)
                        If row = ThisGrid.rows - 1 Then AddSide(row + 1, col + 1, row + 1, col)
                        If col = 1 Then AddSide(row + 1, col, row, col)
                        If col = ThisGrid.cols - 1 Then AddSide(row, col + 1, row + 1, col + 1)
                    End If
                End If
            Next
        Next
        If tris.Count = 0 Then Exit Sub

        ' UBound 0 is the empty list, as in the other list builders here.
        n = UBound(ThisTriangleList)
        If n > 0 Then
            ReDim Preserve ThisTriangleList(n + tris.Count)
            n += 1
        Else
            ReDim Preserve ThisTriangleList(tris.Count - 1)
        End If
        For i = 0 To tris.Count - 1
            ThisTriangleList(n + i) = tris(i)
        Next
    End Sub

End Module
