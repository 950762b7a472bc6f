' Plane-geometry and picking helpers for the drawing module. It covers circle–circle intersection,
' the four edge lines of a rectangle, arcs built from three points or from two points and a
' radius, arc reversal, nearest-object dispatch by object kind and view, and imperial length and
' fraction strings. The routines share module state rather than passing it in: Drawings,
' onerrflag, MouseDownViewType, the FindMouseDown coordinates and the mouse shift values. Arcs are
' returned in one ObjectType with kind 2, endpoints in x1/y1 and x2/y2, centre in x3/y3, and end
' angles in betapc/betapt. The picking routines only ever lower MinDistance and MinObjRow through
' the Calc helpers they call.
Option Strict Off
Option Explicit On

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing.Drawing2D


Partial Module FunctionsMath

    ''' <summary>
    ''' Outputs are written only for conditions 1 and 2. When the circles are apart or one lies
    ''' strictly inside the other, condition becomes 0 and the caller's intersection values stay as
    ''' they were.
    ''' </summary>
    Public Sub Intersect2Circles(ByVal radx1 As Single, ByVal rady1 As Single, ByVal rad1 As Single, ByVal radx2 As Single, ByVal rady2 As Single, ByVal rad2 As Single, ByRef InterseptX1 As Single, ByRef InterseptY1 As Single, ByRef InterseptX2 As Single, ByRef InterseptY2 As Single, ByRef condition As Integer)
        'condition =-1 grossi pc all'interno di pc2
        'condition =1 tangenza circonferenze
        'condition =2 circonferenze secanti
        ' Find the distance between the centers.
        If onerrflag Then On Error Resume Next
        Dim CtrDist, A, MC, DC, CosC, BC As Single
        Dim AngleCBD As Single

        ' Distances within tol of r1+r2 or |r1-r2| match neither the secant nor the exit test, so
        ' condition keeps its incoming value unless the tangency branch below sets 1.
        Dim tol As Single = 0.0001


        DC = radx2 - radx1
        MC = rady2 - rady1
        CtrDist = System.Math.Sqrt(DC * DC + MC * MC)
        ' Coincident centres have no centre line to measure angles from, so the routine stops
        ' before ARCTAN and the later divisions by CtrDist.
        If CtrDist = 0 Then condition = -1 : Exit Sub
        ' A is the base angle for both points: P1 is placed at A plus AngleCBD and P2 at A minus
        ' AngleCBD, each rad1 from centre 1.
        A = ARCTAN(MC, DC)
        'esterne
        If CtrDist > rad1 + rad2 + tol Then
            ' Separate circles: d exceeds the sum of the radii.
            condition = 0
            Exit Sub
        End If
        'secanti
        If CtrDist > System.Math.Abs(rad1 - rad2) + tol And CtrDist < rad1 + rad2 - tol Then
            condition = 2
        ElseIf CtrDist < System.Math.Abs(rad1 - rad2) - tol Then
            ' Nested circles: d is below the radius difference, so there is no crossing.
            condition = 0
            Exit Sub
        End If
        '!! tangenti non testate
        ' Find the angle CBD.
        BC = (CtrDist * CtrDist + rad1 * rad1 - rad2 * rad2) / (2 * CtrDist * rad1)
        ' BC is the law-of-cosines cosine of the angle at centre 1 between the centre line and an
        ' intersection. Rounding can push it just past ±1, and clamping keeps the square root
        ' below real.
        If System.Math.Abs(BC) >= 1.0! Then BC = System.Math.Sign(BC) * 1.0!
        ' CosC is sin/cos of that angle, its tangent. BC = 0 gives an infinite Single here rather
        ' than an error.
        CosC = System.Math.Sqrt(1 - BC * BC) / BC
        AngleCBD = ARCTAN(System.Math.Abs(CosC), System.Math.Sign(BC))
        ' Example: centres (0,0) and (8,0), both radius 5, give d=8 and BC=(64+25-25)/80=0.8. CosC
        ' is 0.6/0.8=0.75, which puts the points at (4,3) and (4,-3) with condition 2.
        InterseptX1 = radx1 + rad1 * System.Math.Cos(A + AngleCBD)
        InterseptY1 = rady1 + rad1 * System.Math.Sin((A + AngleCBD))
        ' Near ±1 the two points merge into one on the center line, rad1 from center 1, on the
        ' side toward center 2 when BC is positive and away from it when BC is negative.
        If System.Math.Abs(BC) > 0.999999 Then
            ' Only P1 is written in the tangent case; P2 keeps its incoming value.
            condition = 1
            InterseptX1 = radx1 + rad1 * System.Math.Sign(BC) * System.Math.Cos(A)
            InterseptY1 = rady1 + rad1 * System.Math.Sign(BC) * System.Math.Sin((A))
            ' If the first guess lies farther than rad2 in x from centre 2, the point is moved to
            ' the other side of centre 1.
            If System.Math.Abs(InterseptX1 - radx2) > rad2 Then InterseptX1 = radx1 - (rad1 * System.Math.Cos(A)) : InterseptY1 = rady1 - (rad1 * System.Math.Sin((A)))
            If System.Math.Abs(InterseptX1 - radx1) = 0 Then If System.Math.Abs(InterseptY1 - rady1) > rad2 Then InterseptX1 = radx1 - (rad1 * System.Math.Cos(A)) : InterseptY1 = rady1 - (rad1 * System.Math.Sin((A)))
            Exit Sub
        End If
        ' When P1 lands exactly above or below centre 1 but farther than rad2 from it in y, P1 is
        ' moved to the opposite side of centre 1.
        If System.Math.Abs(InterseptX1 - radx1) = 0 Then If System.Math.Abs(InterseptY1 - rady1) > rad2 Then InterseptX1 = radx1 - (rad1 * System.Math.Cos(A)) : InterseptY1 = rady1 - (rad1 * System.Math.Sin((A)))
        ' Centre 2 is straight below centre 1. P1 is mirrored through centre 1, and P2's x side is
        ' chosen from where the mirrored P1 fell.
        If System.Math.Abs(DC) < 1.0E-07 And MC < 0 Then
            'Occorre determinare il punto intesezione che dà la direzione corretta riducendo ad una distanza da centro 1
            InterseptX1 = radx1 - (rad1 * System.Math.Cos(A + AngleCBD))
            InterseptY1 = rady1 - (rad1 * System.Math.Sin(A + AngleCBD))
            If InterseptX1 - radx1 < 0 Then InterseptX2 = radx1 + rad1 * System.Math.Cos(A - AngleCBD) : InterseptY2 = rady1 - rad1 * System.Math.Sin(A - AngleCBD) : Exit Sub
            InterseptX2 = radx1 - rad1 * System.Math.Cos(A - AngleCBD)
            InterseptY2 = rady1 - rad1 * System.Math.Sin(A - AngleCBD)

            Exit Sub
        End If
        ' General case: P2 is the reflection of P1 across the centre line.
        InterseptX2 = radx1 + rad1 * System.Math.Cos(A - AngleCBD)
        InterseptY2 = rady1 + rad1 * System.Math.Sin(A - AngleCBD)
    End Sub
    '##################################################################################
    Public Sub MakeRectangle(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal lx1 As Single, ByVal ly1 As Single, ByVal lz1 As Single, ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal thisCursorZ As Single, ByVal w As Single, ByVal h As Single, ByRef l1 As ObjectType, ByRef l2 As ObjectType, ByRef l3 As ObjectType, ByRef l4 As ObjectType) 'Recupera valore
        ' Returns four line objects for a rectangle in the plane picked by AxisType: 1 for XZ, 2
        ' for YZ, anything else for XY. The start corner is (lx1, ly1, lz1). The opposite corner
        ' is the cursor unless both w and h are positive.
        Dim hs As ObjectType, cx As Single, cy As Single, cz As Single
        If onerrflag Then On Error Resume Next
        ' Each edge gets line kind 1 and the drawing's current screen style and layer. Coordinates
        ' start at zero, so the axis outside the chosen plane stays 0 in the XZ and YZ cases.
        l1.kc = 1
        l1.Style = Drawings(DrawingIndex).DrawScreen.Style
        l1.layer = Drawings(DrawingIndex).DrawScreen.Layer
        l1.x1 = 0
        l1.y1 = 0
        l1.z1 = 0
        l1.x2 = 0
        l1.y2 = 0
        l1.z2 = 0
        l2 = l1
        l3 = l1
        l4 = l1
        cx = thisCursorX
        cy = thisCursorY
        cz = thisCursorZ
        ' A fixed size overrides the cursor only when both sides are positive; a zero or negative
        ' w or h falls back to the cursor corner.
        If w > 0 And h > 0 Then
            Select Case AxisType
                Case 1 'XZ
                    cx = lx1 + w
                    cz = lz1 + h
                Case 2 'YZ
                    cy = ly1 + w
                    cz = lz1 + h
                Case Else ' XY
                    cx = lx1 + w
                    cy = ly1 + h
            End Select
        End If
        Select Case AxisType
            Case 1 'XZ
                l1.x1 = lx1
                l1.z1 = lz1
                l1.x2 = cx
                l1.z2 = lz1
                l2.x1 = cx
                l2.z1 = lz1
                l2.x2 = cx
                l2.z2 = cz
                l3.x1 = lx1
                l3.z1 = cz
                l3.x2 = cx
                l3.z2 = cz
                l4.x1 = lx1
                l4.z1 = lz1
                l4.x2 = lx1
                l4.z2 = cz
            Case 2 'YZ
                l1.y1 = ly1
                l1.z1 = lz1
                l1.y2 = cy
                l1.z2 = lz1
                l2.y1 = cy
                l2.z1 = lz1
                l2.y2 = cy
                l2.z2 = cz
                l3.y1 = ly1
                l3.z1 = cz
                l3.y2 = cy
                l3.z2 = cz
                l4.y1 = ly1
                l4.z1 = lz1
                l4.y2 = ly1
                l4.z2 = cz
            Case Else
                ' In XY a fixed size grows downward from ly1, replacing the +h set above. Example:
                ' start (0,10) with w=4 and h=3 gives the corner (4,7).
                If w > 0 And h > 0 Then
                    cx = lx1 + w
                    cy = ly1 - h
                End If
                ' Before the swap below, l1 is the edge at the start height, l2 the side at cx, l3
                ' the edge at cy and l4 the side at lx1. All of them lie at the cursor's z.
                l1.x1 = lx1
                l1.y1 = ly1
                l1.z1 = cz
                l1.x2 = cx
                l1.y2 = ly1
                l1.z2 = cz
                l2.x1 = cx
                l2.y1 = ly1
                l2.z1 = cz
                l2.x2 = cx
                l2.y2 = cy
                l2.z2 = cz
                l3.x1 = lx1
                l3.y1 = cy
                l3.z1 = cz
                l3.x2 = cx
                l3.y2 = cy
                l3.z2 = cz
                l4.x1 = lx1
                l4.y1 = ly1
                l4.z1 = cz
                l4.x2 = lx1
                l4.y2 = cy
                l4.z2 = cz
        End Select
        ' Swapping l1 with l3 and l2 with l4 changes the output order. For the XY example, l1
        ' becomes (0,7)-(4,7) and l2 becomes (0,10)-(0,7).
        hs = l1
        l1 = l3
        l3 = hs
        hs = l2
        l2 = l4
        l4 = hs

    End Sub


    '##################################################################################
    Public Sub GetObjectDistance2(ByVal g As System.Drawing.Graphics, ByVal thisDrawingIndex As Integer, ByVal objrow As Integer, ByVal FindType As Integer, ByRef MinDistance As Double, ByRef MinObjRow As Integer)
        ' Same dispatch as GetObjectDistance, through the ...2 variants. The kind reported by the
        ' text, dimension and picture helpers goes into a local Object and is dropped, so only
        ' MinDistance and MinObjRow reach the caller.
        If onerrflag Then On Error Resume Next
        Dim ObjectTypeFound As Object
        ' See which object is close to the mouse.

        Select Case Drawings(thisDrawingIndex).ObjectArray(objrow).kc

            Case 1 ' Line
                ' Lines and circles are measured without the view type; spirals and points receive
                ' MouseDownViewType.
                CalcLineDistance2(thisDrawingIndex, objrow, MinDistance, MinObjRow)
            Case 2 ' Circle
                CalcCircleDistance2(thisDrawingIndex, objrow, MinDistance, MinObjRow)
            Case 3 ' spirali
                CalcSpiralDistance2(MouseDownViewType, thisDrawingIndex, objrow, MinDistance, MinObjRow)
            Case 4 '  point 
                CalcPointDistance2(MouseDownViewType, thisDrawingIndex, objrow, FindType, MinDistance, MinObjRow)
            Case 5 '  text 
                ' Kinds 5, 7 and 8 can be picked only in view type 0.
                If MouseDownViewType = 0 Then CalcTextDistance(thisDrawingIndex, objrow, FindMouseDownX, FindMouseDownY, MinDistance, MinObjRow, ObjectTypeFound)
            Case 6
                If MouseDownViewType = 0 Then
                    If FormMain.TerrainToolbar.Visible Then
                        ' Kind 6 is taken without any distance test, whenever the terrain toolbar
                        ' is visible in view type 0.
                        MinObjRow = objrow
                        MinDistance = 0.001
                    End If
                End If
            Case 7
                If MouseDownViewType = 0 Then CalcDimensionDistance(g, thisDrawingIndex, objrow, FindMouseDownX, FindMouseDownY, MinDistance, MinObjRow, ObjectTypeFound)
            Case 8 ' picture 
                If MouseDownViewType = 0 Then CalcPictureDistance(thisDrawingIndex, objrow, FindMouseDownX, FindMouseDownY, MinDistance, MinObjRow, ObjectTypeFound)
        End Select

    End Sub

    '###################################################################################### 
    Public Sub GetObjectDistance(ByVal g As System.Drawing.Graphics, ByVal DrawingIndex As Integer, ByVal objectnumber As Integer, ByVal thisFindType As Integer, ByRef MinObjRow As Integer, ByRef MinObjectType As Integer, ByRef MinDistance As Single)
        '24_10_14
        If onerrflag Then On Error Resume Next

        ' Each kind is measured in the plane of the current view: X and Z for view 1, Y and Z for
        ' view 2, and X and Y otherwise.
        Select Case Drawings(DrawingIndex).ObjectArray(objectnumber).kc
            Case 1 ' Line
                Select Case MouseDownViewType
                    Case 1
                        ' In side views a line or spiral is measured as the straight segment
                        ' between its projected endpoints.
                        CalcLineDistance(DrawingIndex, objectnumber, 1, FindMouseDownX, FindMouseDownZ, Drawings(DrawingIndex).ObjectArray(objectnumber).x1, Drawings(DrawingIndex).ObjectArray(objectnumber).z1, Drawings(DrawingIndex).ObjectArray(objectnumber).x2, Drawings(DrawingIndex).ObjectArray(objectnumber).z2, MinDistance, MinObjRow, MinObjectType)
                    Case 2
                        CalcLineDistance(DrawingIndex, objectnumber, 1, FindMouseDownY, FindMouseDownZ, Drawings(DrawingIndex).ObjectArray(objectnumber).y1, Drawings(DrawingIndex).ObjectArray(objectnumber).z1, Drawings(DrawingIndex).ObjectArray(objectnumber).y2, Drawings(DrawingIndex).ObjectArray(objectnumber).z2, MinDistance, MinObjRow, MinObjectType)
                    Case Else
                        CalcLineDistance(DrawingIndex, objectnumber, 1, FindMouseDownX, FindMouseDownY, Drawings(DrawingIndex).ObjectArray(objectnumber).x1, Drawings(DrawingIndex).ObjectArray(objectnumber).y1, Drawings(DrawingIndex).ObjectArray(objectnumber).x2, Drawings(DrawingIndex).ObjectArray(objectnumber).y2, MinDistance, MinObjRow, MinObjectType)
                End Select
            Case 2 ' Circle
                Select Case MouseDownViewType
                    Case 1
                        ' In side views a circle is measured as the segment between its bx/by/bz
                        ' end values, using the line routine.
                        CalcLineDistance(DrawingIndex, objectnumber, 1, FindMouseDownX, FindMouseDownZ, Drawings(DrawingIndex).ObjectArray(objectnumber).bx1, Drawings(DrawingIndex).ObjectArray(objectnumber).bz1, Drawings(DrawingIndex).ObjectArray(objectnumber).bx2, Drawings(DrawingIndex).ObjectArray(objectnumber).bz2, MinDistance, MinObjRow, MinObjectType)
                        ' The line routine was used here, so the kind is reset to 2 whenever this
                        ' circle is the current nearest object.
                        If objectnumber = MinObjRow Then MinObjectType = 2
                    Case 2
                        CalcLineDistance(DrawingIndex, objectnumber, 1, FindMouseDownY, FindMouseDownZ, Drawings(DrawingIndex).ObjectArray(objectnumber).by1, Drawings(DrawingIndex).ObjectArray(objectnumber).bz1, Drawings(DrawingIndex).ObjectArray(objectnumber).by2, Drawings(DrawingIndex).ObjectArray(objectnumber).bz2, MinDistance, MinObjRow, MinObjectType)
                        If objectnumber = MinObjRow Then MinObjectType = 2
                    Case Else
                        CalcCircleDistance(DrawingIndex, objectnumber, FindMouseDownX, FindMouseDownY, MinDistance, MinObjRow, MinObjectType)
                End Select

            Case 3 ' spirali
                Select Case MouseDownViewType
                    Case 1
                        CalcLineDistance(DrawingIndex, objectnumber, 1, FindMouseDownX, FindMouseDownZ, Drawings(DrawingIndex).ObjectArray(objectnumber).x1, Drawings(DrawingIndex).ObjectArray(objectnumber).z1, Drawings(DrawingIndex).ObjectArray(objectnumber).x2, Drawings(DrawingIndex).ObjectArray(objectnumber).z2, MinDistance, MinObjRow, MinObjectType)
                    Case 2
                        CalcLineDistance(DrawingIndex, objectnumber, 1, FindMouseDownY, FindMouseDownZ, Drawings(DrawingIndex).ObjectArray(objectnumber).y1, Drawings(DrawingIndex).ObjectArray(objectnumber).z1, Drawings(DrawingIndex).ObjectArray(objectnumber).y2, Drawings(DrawingIndex).ObjectArray(objectnumber).z2, MinDistance, MinObjRow, MinObjectType)
                    Case Else
                        CalcSpiralDistance(DrawingIndex, objectnumber, FindMouseDownX, FindMouseDownY, MinDistance, MinObjRow, MinObjectType)
                End Select
            Case 4 '  point 
                ' The IIf pair passes the view's coordinates: Y or X first (Y only in view 2),
                ' then Z in views 1 and 2 and Y otherwise.
                CalcPointDistance(MouseDownViewType, DrawingIndex, objectnumber, thisFindType, IIf(MouseDownViewType = 2, FindMouseDownY, FindMouseDownX), IIf(MouseDownViewType = 1 Or MouseDownViewType = 2, FindMouseDownZ, FindMouseDownY), MinDistance, MinObjRow, MinObjectType)
            Case 5 '  text 
                If MouseDownViewType = 0 Then CalcTextDistance(DrawingIndex, objectnumber, FindMouseDownX, FindMouseDownY, MinDistance, MinObjRow, MinObjectType)
            Case 6
                If MouseDownViewType = 0 Then
                    If FormMain.TerrainToolbar.Visible Then
                        ' Kind 6 is set as nearest with a fixed 0.001 distance and kind 6 whenever
                        ' the terrain toolbar shows, without measuring it.
                        MinObjRow = objectnumber
                        MinDistance = 0.001
                        MinObjectType = 6
                    End If
                End If
            Case 7
                If MouseDownViewType = 0 Then CalcDimensionDistance(g, DrawingIndex, objectnumber, FindMouseDownX, FindMouseDownY, MinDistance, MinObjRow, MinObjectType)
            Case 8 ' picture 
                If MouseDownViewType = 0 Then CalcPictureDistance(DrawingIndex, objectnumber, FindMouseDownX, FindMouseDownY, MinDistance, MinObjRow, MinObjectType)
        End Select

    End Sub

    ' ----------------------------------------------------------------------------
    ' Build an arc thru three points
    ' ----------------------------------------------------------------------------
    Public Sub Arc3Points(ByRef thearc As ObjectType, ByVal x3 As Single, ByVal y3 As Single)
        ' The caller must set the start in x1/y1 and the end in x2/y2. (x3, y3) is the third point
        ' on the arc. z1 and z2 are only averaged into z3.
        If onerrflag Then On Error Resume Next

        Dim ax, ay As Single
        Dim bx, by As Single
        Dim cx, cy As Single
        ax = thearc.x1 : ay = thearc.y1
        bx = x3 : by = y3
        cx = thearc.x2 : cy = thearc.y2
        ' Check whether the points are defined clockwise or counterclockwise
        ' If they are in clockwise order, swap two of them.
        '************************************************************************************
        '*Cdeterminante della matrice 
        '*A B C A B
        '*D E F D E
        '*G H I G H
        '*A*E*I+B*F*G+C*D*H-C*E*G-B*D*I-A*F*H
        If (thearc.x2 - thearc.x1) * (y3 - thearc.y1) - _
           (thearc.y2 - thearc.y1) * (x3 - thearc.x1) < 0.0! Then
            ' Points are in clockwise order. Swap point 1 and 2.
            TOMSWAP(ax, cx)
            TOMSWAP(ay, cy)
        End If
        ' Find the center and radius.
        Dim temp, t0, t1, t2 As Single
        Dim dif_points, t3, t4, t5 As Single
        ' t0, t1 and t2, divided by dif_points, give twice the centre y; t3 to t5 do the same for
        ' x. This is the circumcentre formula for the three points.
        temp = (System.Math.Pow(ax, 2) + System.Math.Pow(ay, 2)) * (cx - bx)
        t0 = (temp)
        temp = (System.Math.Pow(bx, 2) + System.Math.Pow(by, 2)) * (ax - cx)
        t1 = (temp)
        temp = (System.Math.Pow(cx, 2) + System.Math.Pow(cy, 2)) * (bx - ax)
        t2 = (temp)
        dif_points = (ay * (cx - bx) + by * (ax - cx) + cy * (bx - ax))
        Dim center_x As Single
        Dim center_y As Single
        ' Collinear points make dif_points zero, and the Single division then gives an infinite or
        ' NaN centre instead of raising an error.
        center_y = 0.5 * (t0 + t1 + t2) / dif_points
        temp = (System.Math.Pow(ax, 2) + System.Math.Pow(ay, 2)) * (cy - by)
        t3 = (temp)
        temp = (System.Math.Pow(bx, 2) + System.Math.Pow(by, 2)) * (ay - cy)
        t4 = (temp)
        temp = (System.Math.Pow(cx, 2) + System.Math.Pow(cy, 2)) * (by - ay)
        t5 = (temp)
        dif_points = (ax * (cy - by) + bx * (ay - cy) + cx * (by - ay))
        center_x = 0.5 * (t3 + t4 + t5) / dif_points
        Dim arc_radius As Single
        Dim z, z1 As Single
        z = (System.Math.Pow(ax - center_x, 2))
        z1 = (System.Math.Pow(ay - center_y, 2))
        ' Example: start (1,0), through (0,1), end (-1,0). The cross product is -2, so start and
        ' end swap. The sums give the centre (0,0), and the radius is 1.
        arc_radius = System.Math.Sqrt(z + z1)
        thearc.x1 = ax : thearc.y1 = ay
        thearc.x2 = cx : thearc.y2 = cy
        ' The endpoints are written back after any swap, so a caller may find start and end
        ' exchanged.
        thearc.x3 = center_x : thearc.y3 = center_y : thearc.z3 = (thearc.z1 + thearc.z2) / 2!

        thearc.radius = arc_radius
        thearc.kc = 2
        ' The end angles come from the stored, possibly swapped, endpoints measured around the new
        ' centre.
        CalcCircleAngle(thearc.x1, thearc.y1, thearc.x3, thearc.y3, thearc.betapc)
        CalcCircleAngle(thearc.x2, thearc.y2, thearc.x3, thearc.y3, thearc.betapt)

    End Sub
    '##################################################################################################################
    Public Sub Arc2PointsRadius(ByVal px1 As Single, ByVal py1 As Single, _
        ByVal px2 As Single, ByVal py2 As Single, ByVal r As Single, ByVal cx As Single, ByVal cy As Single, ByRef thearc As ObjectType)

        If onerrflag Then On Error Resume Next

        ' Builds an arc of radius r from (px1, py1) to (px2, py2). (cx, cy) is used twice: it
        ' orders the endpoints by the same cross-product test as Arc3Points, and it decides
        ' between the two possible centers: the one whose circle passes nearer it.
        Dim dist As Single

        If (px2 - px1) * (cy - py1) - (py2 - py1) * (cx - px1) < 0.0! Then
            ' Points are in clockwise order. Swap point 1 and 2.
            TOMSWAP(px1, px2)
            TOMSWAP(py1, py2)
        End If

        ' Find the distance between the points.
        dist = System.Math.Sqrt(System.Math.Pow(px2 - px1, 2) + System.Math.Pow(py2 - py1, 2))
        ' Find the center.
        Dim x3, y3 As Single ' Center
        Dim x1, x2, y1, y2 As Single
        Dim dx, dy, d1, d2 As Single
        Dim mx, my As Single

        ' Find the midpoint of P1 and P2 
        mx = (px1 + px2) / 2
        my = (py1 + py2) / 2
        ' The two centre candidates sit on the perpendicular bisector, sqrt(r²-(dist/2)²) from the
        ' midpoint on either side. If r is less than half the chord, Sqrt gives NaN. Coincident
        ' points divide by zero.
        x1 = mx + System.Math.Sqrt(System.Math.Pow(r, 2) - System.Math.Pow((dist / 2), 2)) * (py1 - py2) / dist
        y1 = my + System.Math.Sqrt(System.Math.Pow(r, 2) - System.Math.Pow((dist / 2), 2)) * (px2 - px1) / dist
        x2 = mx - System.Math.Sqrt(System.Math.Pow(r, 2) - System.Math.Pow((dist / 2), 2)) * (py1 - py2) / dist
        y2 = my - System.Math.Sqrt(System.Math.Pow(r, 2) - System.Math.Pow((dist / 2), 2)) * (px2 - px1) / dist
        dx = cx - x1
        dy = cy - y1
        d1 = System.Math.Abs(System.Math.Sqrt(System.Math.Pow(dx, 2) + System.Math.Pow(dy, 2)) - r)
        dx = cx - x2
        dy = cy - y2
        d2 = System.Math.Abs(System.Math.Sqrt(System.Math.Pow(dx, 2) + System.Math.Pow(dy, 2)) - r)

        ' Example: P1 (0,0), P2 (6,0), r=5 and pick (3,-6). The cross product is -36, so the
        ' points swap and the candidates are (3,-4) and (3,4). d1=|2-5|=3 and d2=|10-5|=5, so the
        ' centre is (3,-4). A tie keeps the first candidate.
        If d1 > d2 Then
            x3 = x2 : y3 = y2
        Else
            x3 = x1 : y3 = y1
        End If


        CalcCircleAngle(px1, py1, x3, y3, thearc.betapc)
        CalcCircleAngle(px2, py2, x3, y3, thearc.betapt)

        ' No z value of thearc is set here, so z3 keeps whatever the caller had.
        thearc.kc = 2 : thearc.radius = r
        thearc.x1 = px1 : thearc.y1 = py1
        thearc.x2 = px2 : thearc.y2 = py2 : thearc.x3 = x3 : thearc.y3 = y3

    End Sub

    '##################################################################################################################
    ' ###################################################################################### 
    Public Sub ArcReverse(ByRef thisobject As ObjectType)
        ' Reverses in place only while a down, move or up shift value is 4 or 6; otherwise the arc
        ' is left as it is.
        If onerrflag Then On Error Resume Next
        'N.B. if mouse down  rotate tool    
        If MouseDownShift = 4 Or MouseDownShift = 6 Or MouseMoveShift = 4 Or MouseMoveShift = 6 Or MouseUpShift = 4 Or MouseUpShift = 6 Then
            'swap direction and start and end angles
            TOMSWAP(thisobject.x2, thisobject.x1) 'change if draw reverse
            TOMSWAP(thisobject.y2, thisobject.y1) 'change if draw reverse
            ' Swapping both the endpoints and the end angles keeps each angle paired with its own
            ' endpoint.
            TOMSWAP(thisobject.betapt, thisobject.betapc)
        End If

    End Sub
    ' ###################################################################################### 

    Public Function MakeFraction32(ByVal Fraction As Single) As String 'Recupera valore
        ' CInt rounds to the nearest integer and sends halves to the even one, so 2.5 becomes 2
        ' and gives "1/16".
        If onerrflag Then On Error Resume Next

        ' Even counts of thirty-seconds from 2 to 30 are printed reduced to sixteenths or smaller,
        ' for example 12/32 as "3/8". A count of 0 gives an empty string.
        Select Case CInt(Fraction)
            Case 0
                MakeFraction32 = ""
            Case 2
                MakeFraction32 = "1/16"
            Case 4
                MakeFraction32 = "1/8"
            Case 6
                MakeFraction32 = "3/16"
            Case 8
                MakeFraction32 = "1/4"
            Case 10
                MakeFraction32 = "5/16"
            Case 12
                MakeFraction32 = "3/8"
            Case 14
                MakeFraction32 = "7/16"
            Case 16
                MakeFraction32 = "1/2"
            Case 18
                MakeFraction32 = "9/16"
            Case 20
                MakeFraction32 = "5/8"
            Case 22
                MakeFraction32 = "11/16"
            Case 24
                MakeFraction32 = "3/4"
            Case 26
                MakeFraction32 = "13/16"
            Case 28
                MakeFraction32 = "7/8"
            Case 30
                MakeFraction32 = "15/16"
            ' 32 does not reduce to a whole; it maps to the string shown.
            Case 32
                MakeFraction32 = "63/64"
            Case Else
                ' Odd, negative and over-32 counts stay unreduced. Str puts a leading space before
                ' a non-negative number, which LTrim removes, so 5 gives "5/32" and -3 gives
                ' "-3/32".
                MakeFraction32 = LTrim(Str(CInt(Fraction))) & "/32"
        End Select
    End Function
    ''' <summary>
    ''' Formats a length in feet as feet, inches and a reduced sixty-fourth, for example 2'
    ''' 6-15/32". Large values are passed through StrgNum instead.
    ''' </summary>
    Public Function MakeFraction64(ByVal length As Double) As String
        Dim ReturnString As String
        Dim lnum As Long
        Dim ndenominator As Integer
        Dim iinches As Long
        Dim ifeet As Long
        Dim frac As String
        Dim aimperialdistance As Long
        Dim sign As String
        Dim sign2 As String

        ' The minus sign counts toward the six characters, so a negative length whose rounded
        ' value is -100000 or less also takes this branch. The cap applies only to the positive
        ' side.
        If CStr(CLng(length)).Length > 6 Then

            If length > 9999999.0# Then length = 9999999.0#
            MakeFraction64 = StrgNum(length)
        Else
            ' The length is converted to whole sixty-fourths of an inch (feet × 12 × 64) and
            ' rounded; the sign is handled separately. Example: 2.5390625 ft gives 1950.
            aimperialdistance = System.Math.Abs(CLng(System.Math.Round(length * 12 * 64, 0)))
            ' \ binds tighter than Mod, so inches are (total \ 64) Mod 12. For 1950 that is 2
            ' feet, 6 inches and a remainder of 30.
            ifeet = aimperialdistance \ 64 \ 12
            iinches = aimperialdistance \ 64 Mod 12
            lnum = aimperialdistance Mod 64
            frac = ""
            ndenominator = 64
            ' The guard is needed because zero is even, so halving would never stop. 30/64 halves
            ' once to 15/32.
            If lnum > 0 Then
                Do While (lnum Mod 2 = 0)
                    lnum \= 2
                    ndenominator \= 2
                Loop
                frac = String.Format("{0}/{1}", lnum, ndenominator)
            End If
            ' The sign is taken from the unrounded input, so a tiny negative length that rounds to
            ' zero still gets a "-".
            sign = If(length < 0, "-", "")
            sign2 = If(frac = "", "", "-")
            ' The dash before the fraction appears only when one exists, so half a foot prints as
            ' 0' 6".
            ReturnString = String.Format("{0}{1}' {2}{3}{4}""", sign, ifeet, iinches, sign2, frac)
            MakeFraction64 = ReturnString
        End If
    End Function
    ''' <summary>
    ''' Normalizes the corners in place so that (x1, y1) is the left, upper corner with the larger
    ''' y, and (x2, y2) is the right, lower corner. Example: (5,2),(1,8) becomes (1,8),(5,2).
    ''' </summary>
    Public Sub GetFenceRect(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single) 'Recupera valore
        Dim w As Single
        Dim h As Single

        If x2 < x1 Then TOMSWAP(x1, x2)
        If y1 < y2 Then TOMSWAP(y1, y2)
        w = System.Math.Abs(x2 - x1)
        h = System.Math.Abs(y2 - y1)
        ' After the swaps x2 ≥ x1 and y1 ≥ y2, so these recomputations give the same corner again.
        x2 = x1 + w
        y2 = y1 - h

    End Sub

End Module
