Partial Module _3d

    ''' <summary>
    ''' Vertex record for textured triangle lists: a position, a second xyz trio, the Tu/Tv pair and
    ''' an Integer clr, all public fields with no validation.
    ''' </summary>
    Public Class VertX
        Public x As Single
        Public y As Single
        Public z As Single
        ''' <summary>
        ''' Neither constructor assigns xN, yN or zN, so they stay 0 unless a caller sets them
        ''' directly.
        ''' </summary>
        Public xN As Single
        Public yN As Single
        Public zN As Single
        Public Tu As Single
        Public Tv As Single
        ''' <summary>
        ''' MakePictureTexturedVertXList stores its textureImageIndex argument here, so clr does not
        ''' always hold a color.
        ''' </summary>
        Public clr As Integer

        ''' <summary>
        ''' Leaves every field at 0; GetNormal builds its result from this constructor and then
        ''' fills x, y and z.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Sets position, the Tu/Tv pair and clr in one call; the xN/yN/zN trio keeps its default
        ''' of 0.
        ''' </summary>
        Public Sub New(ByVal _x As Single, ByVal _y As Single, ByVal _z As Single, ByVal _tu As Single, ByVal _tv As Single, ByVal _clr As Integer)
            x = _x
            y = _y
            z = _z
            Tu = _tu
            Tv = _tv
            clr = _clr
        End Sub

    End Class

    ''' <summary>
    ''' Builds one continuous 3D polyline for a whole figure. The rows come from GetFigureObjects.
    ''' At the first object with kc above 0, a start point is chosen by comparing that object's ends
    ''' with the next row's ends. Each kc 1, 2 or 3 object then appends points that continue from
    ''' (lastx, lasty, lastz), so the chain is followed in the right direction whichever way each
    ''' segment is stored. q is the index of the last point written. If no row has kc above 0,
    ''' thepoly is returned untouched.
    ''' </summary>
    Sub Make3dFigPolygon(ByRef thepoly() As point3d, ByVal FigureRow As Integer, ByVal ThisDrawingIndex As Integer)
        Dim distoa, dista, distb, dist, ddx, ddy, ddz, endang As Double
        Dim rowsf(0) As Integer
        ' rowsf(0) is read back as the number of figure rows, and entries 1 to rowsf(0) as indexes
        ' into ObjectArray.
        GetFigureObjects(0, ThisDrawingIndex, FigureRow, rowsf)
        Dim f As Integer = 1
        Dim i As Integer
        Dim segstarted As Boolean
        Dim zslope, minpointx, minpointy, minpointz, lastx, lasty, lastz As Double
        Dim q As Integer
        Dim startang, startangz, spacing, ang, sweep As Double
        Dim xt, yt, zt, xh, yh, zh As Double

        ' Rows whose kc is 0 or below are skipped and add no points. Every object is read through
        ' the shared variable o.
        For i = f To rowsf(0)
            o = Drawings(ThisDrawingIndex).ObjectArray(rowsf(i))
            If o.kc > 0 Then
                ' segstarted flips once, so the start-point search runs only for the first
                ' drawable row; every later row just extends the chain from lastx, lasty and
                ' lastz.
                If segstarted = False Then
                    segstarted = True
                    ' (xt,yt,zt) and (xh,yh,zh) are the first object's two ends. For kc 3 they are
                    ' read the other way round, with the x2 end as xt, which matches the swap
                    ' applied to a following kc 3 neighbor below. Any other kc leaves them at
                    ' their previous values.
                    Select Case o.kc
                        Case 1 : xt = o.x1 : yt = o.y1 : zt = o.z1 : xh = o.x2 : yh = o.y2 : zh = o.z2
                        Case 2 : xt = o.x1 : yt = o.y1 : zt = o.z1 : xh = o.x2 : yh = o.y2 : zh = o.z2
                        Case 3 : xt = o.x2 : yt = o.y2 : zt = o.z2 : xh = o.x1 : yh = o.y1 : zh = o.z1
                    End Select
                    'set point 1 to nearest endpoint as start point
                    If rowsf(0) = 1 Then
                        'use other end for end
                        o.x1 = xh : o.y1 = yh : o.z1 = zh : o.x2 = xt : o.y2 = yt : o.z2 = zt
                    Else
                        'use other segment's end point as start point
                        o = Drawings(ThisDrawingIndex).ObjectArray(rowsf(i + 1))
                    End If
                    ' A kc 3 neighbor has its ends exchanged here, so its x1 slot holds its x2 end
                    ' before the distances are measured, the same reversal used for the first
                    ' object.
                    Select Case o.kc 'set next segment to go the right way
                        Case 3 : TOMSWAP(o.x1, o.x2) : TOMSWAP(o.y1, o.y2) : TOMSWAP(o.z1, o.z2)
                    End Select
                    ' The cascade measures squared distances between each end of the first object
                    ' and each end of the neighbor. A pair closer than 0.00001 (squared, about
                    ' 0.0032 apart) is the shared joint, and the start becomes the first object's
                    ' other end. Example: first line (0,0,0)-(10,0,0) and neighbor starting at
                    ' (10,0,0). xt to o.x1 gives 100, but xh to o.x1 gives 0, so lastx..lastz = xt
                    ' = (0,0,0).
                    ddx = xt - o.x1 'get distance from figure point 1 to segment end point of segment
                    ddy = yt - o.y1
                    ddz = zt - o.z1
                    distoa = ddx * ddx + ddy * ddy + ddz * ddz
                    If distoa < 0.00001 Then
                        lastx = xh
                        lasty = yh
                        lastz = zh
                    Else
                        ' When no pair touches, the smallest of the four squared distances
                        ' decides. Each test that finds a closer pair records the first object's
                        ' end opposite the one just tested, so the start ends up at the end
                        ' farthest from the nearest pairing.
                        dist = distoa
                        minpointx = xh
                        minpointy = yh
                        minpointz = zh
                        'get distance from figure point 1 to other figure point of segment
                        ddx = xh - o.x1
                        ddy = yh - o.y1
                        ddz = zh - o.z1
                        distoa = ddx * ddx + ddy * ddy + ddz * ddz
                        If distoa < 0.00001 Then
                            lastx = xt
                            lasty = yt
                            lastz = zt
                        Else
                            If distoa < dist Then
                                dist = distoa
                                minpointx = xt
                                minpointy = yt
                                minpointz = zt
                            End If
                            'get distance from other figure point to segment end point of segment
                            ddx = xt - o.x2
                            ddy = yt - o.y2
                            ddz = zt - o.z2
                            distoa = ddx * ddx + ddy * ddy + ddz * ddz
                            If distoa < 0.00001 Then
                                lastx = xh
                                lasty = yh
                                lastz = zh
                            Else
                                If distoa < dist Then
                                    dist = distoa
                                    minpointx = xh
                                    minpointy = yh
                                    minpointz = zh
                                End If
                                ddx = xh - o.x2
                                ddy = yh - o.y2
                                ddz = zh - o.z2
                                distoa = ddx * ddx + ddy * ddy + ddz * ddz
                                If distoa < 0.00001 Then
                                    lastx = xt
                                    lasty = yt
                                    lastz = zt
                                Else
                                    If distoa < dist Then
                                        dist = distoa
                                        minpointx = xt
                                        minpointy = yt
                                        minpointz = zt
                                    End If
                                    ' No joint was found within tolerance, so the end opposite the
                                    ' closest pair becomes the start point.
                                    lastx = minpointx
                                    lasty = minpointy
                                    lastz = minpointz
                                End If
                            End If
                        End If
                    End If
                    ' o is reloaded from the current row, because the comparison above left the
                    ' neighbor (or a reversed copy) in it; the Select below must see this row's
                    ' own data.
                    o = Drawings(ThisDrawingIndex).ObjectArray(rowsf(i))
                    ' q is still 0 here, so thepoly is cut down to one element and any earlier
                    ' content past index 0 is dropped.
                    ReDim Preserve thepoly(q)
                    'set beginning point of first segment
                    thepoly(q).x = lastx
                    thepoly(q).y = lasty
                    thepoly(q).z = lastz
                End If
                ' Each case appends this object's points after the current chain end and then
                ' moves lastx, lasty and lastz to the new last point.
                Select Case o.kc
                    Case 1 'line
                        q += 1
                        ReDim Preserve thepoly(q)
                        ' Whichever end of the line is farther from the chain end is appended,
                        ' which continues the chain through the line. Example: chain at (10,0,0),
                        ' line (10,0,0)-(10,5,0): dista=0, distb=25, so (10,5,0) is added. When
                        ' both distances are equal, the x1 end is taken.
                        ddx = o.x1 - lastx
                        ddy = o.y1 - lasty
                        ddz = o.z1 - lastz
                        dista = ddx * ddx + ddy * ddy + ddz * ddz
                        ddx = o.x2 - lastx
                        ddy = o.y2 - lasty
                        ddz = o.z2 - lastz
                        distb = ddx * ddx + ddy * ddy + ddz * ddz
                        If dista < distb Then
                            thepoly(q).x = o.x2
                            thepoly(q).y = o.y2
                            thepoly(q).z = o.z2
                        Else
                            thepoly(q).x = o.x1
                            thepoly(q).y = o.y1
                            thepoly(q).z = o.z1
                        End If
                        lastx = thepoly(q).x
                        lasty = thepoly(q).y
                        lastz = thepoly(q).z
                    Case 2 'arc
                        ' Arcs are sampled every 0.1 radian along the radius around (x3,y3).
                        spacing = 0.1
                        If o.betapc = 0 And o.betapt = CSng(Math.PI * 2) Then 'circle
                            ' A full circle is recognized only by betapc exactly 0 and betapt
                            ' equal to 2π as a Single. At a row index above 1, start and end
                            ' angles are both betapc, so the sampling loop adds nothing and only
                            ' the single point at betapc is appended. At row 1 the circle is
                            ' traced from 0 to 2π.
                            If i > 1 Then
                                startang = o.betapc
                                endang = o.betapc 'adjacent to line
                            Else
                                startang = o.betapc
                                endang = o.betapt
                            End If
                            sweep = 1.0
                            zslope = (o.z1 - o.z2) / CheckZero(startang - endang)
                            startangz = o.z1
                        Else
                            ddx = lastx - o.x2
                            ddy = lasty - o.y2
                            ddz = lastz - o.z2
                            dista = ddx * ddx + ddy * ddy + ddz * ddz
                            ddx = lastx - o.x1
                            ddy = lasty - o.y1
                            ddz = lastz - o.z1
                            distb = ddx * ddx + ddy * ddy + ddz * ddz
                            If distb < dista Then 'if the start point of the selected segment is closest to last figure point, sweep positive direction in slope otherwise negative
                                ' The arc is walked from betapc toward betapt with sweep -1, and
                                ' 2π is added to the start when needed so the angle only
                                ' decreases. Example: betapc=0.5, betapt=1.0 gives startang=6.783,
                                ' stepping down by 0.1 to 1.0, with z starting from z1.
                                startang = o.betapc : endang = o.betapt
                                If startang < endang Then startang += CSng(Math.PI * 2)
                                sweep = -1.0
                                zslope = (o.z1 - o.z2) / CheckZero(startang - endang)
                                startangz = o.z1
                            Else
                                ' The opposite direction runs from betapt up to betapc, adding 2π
                                ' to endang when betapt is larger so the angle only increases,
                                ' with z starting from z2.
                                startang = o.betapt : endang = o.betapc
                                If startang > endang Then endang += CSng(Math.PI * 2)
                                sweep = 1.0
                                zslope = (o.z2 - o.z1) / CheckZero(startang - endang)
                                startangz = o.z2
                            End If
                        End If
                        ' The first sample is one step past startang, so the point at startang
                        ' itself is not added here. endang is written after the loop, so the arc
                        ' ends exactly there even when the span is not a multiple of 0.1. Example:
                        ' startang=0, endang=0.35, sweep=1: samples at 0.1, 0.2 and 0.3, then
                        ' 0.35.
                        For ang = startang + spacing * sweep To endang Step spacing * sweep
                            q += 1
                            ReDim Preserve thepoly(q)

                            thepoly(q).x = CheckZero(o.radius * Math.Cos(ang) + o.x3)
                            thepoly(q).y = CheckZero(o.radius * Math.Sin(ang) + o.y3)
                            thepoly(q).z = startangz + (ang - startang) * zslope
                        Next
                        q += 1
                        ReDim Preserve thepoly(q)

                        thepoly(q).x = CheckZero(o.radius * Math.Cos(endang) + o.x3)
                        thepoly(q).y = CheckZero(o.radius * Math.Sin(endang) + o.y3)
                        ' At endang the linear z term reaches the far end's height. With z1=0,
                        ' z2=10, startang=6.78 and endang=1.0, zslope=-10/5.78≈-1.73, and z = 0 +
                        ' (1.0-6.78)(-1.73) ≈ 10 = z2.
                        thepoly(q).z = startangz + (endang - startang) * zslope
                        ' A figure made of a single arc gets one more point back at startang,
                        ' closing the outline. Its z uses the absolute angular span times zslope.
                        If rowsf(0) = 1 Then
                            q += 1
                            ReDim Preserve thepoly(q)
                            thepoly(q).x = CheckZero(o.radius * Math.Cos(startang) + o.x3)
                            thepoly(q).y = CheckZero(o.radius * Math.Sin(startang) + o.y3)
                            thepoly(q).z = startangz + Math.Abs(endang - startang) * zslope
                        End If
                        lastx = thepoly(q).x
                        lasty = thepoly(q).y
                        lastz = thepoly(q).z
                    Case 3 'spiral
                        spacing = 0.1
                        If spacing < 0.01 Then spacing = 0.01
                        If spacing > 0.1 Then spacing = 0.1

                        ddx = lastx - o.x2
                        ddy = lasty - o.y2
                        ddz = lastz - o.z2
                        dista = ddx * ddx + ddy * ddy + ddz * ddz ' distance from last figure coordinate to spiral end
                        ddx = lastx - o.x1
                        ddy = lasty - o.y1
                        ddz = lastz - o.z1
                        distb = ddx * ddx + ddy * ddy + ddz * ddz ' distance from last figure coordinate to spiral start
                        ' If the chain end is nearer the x2 end than the x1 end, the spiral
                        ' parameter runs from 0 to y3, otherwise from y3 back to 0. Multiplying by
                        ' the sign of y3 makes the step head toward endang even when y3 is
                        ' negative. The z terms put z2 at parameter 0 and z1 at parameter y3 in
                        ' both branches.
                        If distb > dista Then
                            startang = 0.0 : endang = o.y3
                            sweep = 1 * Math.Sign(o.y3) 'positive if y3 is positive, negative if y3 is negative
                            zslope = (o.z1 - o.z2) / o.y3 ' y3 is the spiral length
                            startangz = o.z2
                        Else
                            startang = o.y3 : endang = 0.0
                            sweep = -1 * Math.Sign(o.y3)
                            zslope = (o.z1 - o.z2) / o.y3 ' y3 is the spiral length
                            startangz = o.z1
                        End If
                        For ang = startang + spacing * sweep To endang Step spacing * sweep
                            q += 1
                            ReDim Preserve thepoly(q)
                            ' CalcSpiralPoint supplies x and y for parameter ang; z comes from the
                            ' linear interpolation on the next line.
                            CalcSpiralPoint(o.x2, o.y2, o.x3, o.y3, o.z3, ang, thepoly(q).x, thepoly(q).y)
                            thepoly(q).z = startangz + (ang - startang) * zslope
                        Next
                        'figure end point
                        q += 1
                        ReDim Preserve thepoly(q)
                        CalcSpiralPoint(o.x2, o.y2, o.x3, o.y3, o.z3, endang, thepoly(q).x, thepoly(q).y)
                        thepoly(q).z = startangz + (endang - startang) * zslope
                        lastx = thepoly(q).x
                        lasty = thepoly(q).y
                        lastz = thepoly(q).z
                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Finds the plan extent and z range of objects on layers whose Screen3d entry has Wires or
    ''' Terrain set. x uses only bx1 for the minimum and bx2 for the maximum, while y checks both
    ''' by1 and by2 against both bounds. z comes from z1/z2 for kc 1, 2, 3 and 8, from z1 for kc 4,
    ''' and from every cell of the linked grid for kc 6 with FontSize above 0.
    ''' </summary>
    Sub GetMaxDrawing3d(ByVal thisdrawingindex As Integer, ByRef minx As Single, ByRef miny As Single, ByRef minz As Single, ByRef maxx As Single, ByRef maxy As Single, ByRef maxz As Single)
        Dim s As Single
        Dim tc As Integer
        Dim tr As Integer
        Dim zmin, zmax As Single
        Dim grown As Integer
        Dim nr, nc As Integer
        Dim d As Integer

        ' minx and miny start at 1e9 and maxx and maxy at -1e9, so the first qualifying object
        ' replaces them; with no qualifying object they come back as ±1e9. minz and maxz are not
        ' reset here and are compared against the values the caller passed in.
        s = 1.0E+09
        minx = s
        maxx = -s : miny = s
        maxy = -s

        ' ObjectArray row 0 is never visited; rows run from 1 to the upper bound.
        For d = 1 To UBound(Drawings(thisdrawingindex).ObjectArray)
            If Drawings(thisdrawingindex).ObjectArray(d).kc > 0 Then
                ' Screen3d is indexed by the object's layer number, so it needs an entry for every
                ' layer in use; Copy3dSettings sizes it to the layer count.
                If Drawings(thisdrawingindex).Screen3d(Drawings(thisdrawingindex).ObjectArray(d).layer).Wires = True Or Drawings(thisdrawingindex).Screen3d(Drawings(thisdrawingindex).ObjectArray(d).layer).Terrain = True Then
                    If Drawings(thisdrawingindex).ObjectArray(d).bx1 < minx Then minx = Drawings(thisdrawingindex).ObjectArray(d).bx1
                    If Drawings(thisdrawingindex).ObjectArray(d).bx2 > maxx Then maxx = Drawings(thisdrawingindex).ObjectArray(d).bx2
                    If Drawings(thisdrawingindex).ObjectArray(d).by1 < miny Then miny = Drawings(thisdrawingindex).ObjectArray(d).by1
                    If Drawings(thisdrawingindex).ObjectArray(d).by2 < miny Then miny = Drawings(thisdrawingindex).ObjectArray(d).by2
                    If Drawings(thisdrawingindex).ObjectArray(d).by1 > maxy Then maxy = Drawings(thisdrawingindex).ObjectArray(d).by1
                    If Drawings(thisdrawingindex).ObjectArray(d).by2 > maxy Then maxy = Drawings(thisdrawingindex).ObjectArray(d).by2
                    o = Drawings(thisdrawingindex).ObjectArray(d)
                    ' Only the kc values listed contribute to the z range; any other kc still
                    ' widens x and y through its box values but leaves minz and maxz alone.
                    Select Case Drawings(thisdrawingindex).ObjectArray(d).kc
                        Case 1, 8
                            If o.z1 < minz Then minz = o.z1
                            If o.z1 > maxz Then maxz = o.z1
                            If o.z2 < minz Then minz = o.z2
                            If o.z2 > maxz Then maxz = o.z2
                        Case 2
                            If o.z1 < minz Then minz = o.z1
                            If o.z1 > maxz Then maxz = o.z1
                            If o.z2 < minz Then minz = o.z2
                            If o.z2 > maxz Then maxz = o.z2
                        Case 3
                            If o.z2 < minz Then minz = o.z2
                            If o.z2 > maxz Then maxz = o.z2
                            If o.z1 < minz Then minz = o.z1
                            If o.z1 > maxz Then maxz = o.z1
                        Case 4
                            If o.z1 < minz Then minz = o.z1
                            If o.z1 > maxz Then maxz = o.z1

                        Case 6 'grids
                            If Drawings(thisdrawingindex).ObjectArray(d).FontSize > 0 Then 'grid
                                ' FontSize, converted with CInt, is the index into this drawing's
                                ' Grids.
                                grown = CInt(Drawings(thisdrawingindex).ObjectArray(d).FontSize)
                                nr = Drawings(thisdrawingindex).Grids(grown).rows
                                nc = Drawings(thisdrawingindex).Grids(grown).cols
                                zmax = -100000000
                                zmin = 100000000
                                ' Rows and columns are scanned from 1, so row 0 and column 0 of
                                ' the grid are not read. With zero rows or columns, zmin stays 1e8
                                ' and zmax stays -1e8, which change minz and maxz only if those
                                ' lie outside ±1e8.
                                For tr = 1 To nr
                                    For tc = 1 To nc
                                        If Drawings(thisdrawingindex).Grids(grown).grid(tr, tc).Z > zmax Then zmax = Drawings(thisdrawingindex).Grids(grown).grid(tr, tc).Z
                                        If Drawings(thisdrawingindex).Grids(grown).grid(tr, tc).Z < zmin Then zmin = Drawings(thisdrawingindex).Grids(grown).grid(tr, tc).Z
                                    Next
                                Next
                                If zmin < minz Then minz = zmin
                                If zmax > maxz Then maxz = zmax
                            End If
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a closed outline polygon around one object. OffsetObject returns two side copies,
    ''' back and front, and the outline runs forward along front and returns along back. The kc 4, 5
    ''' and 8 case instead uses the object's bounding box at height bz1. Output replaces thepoly
    ''' entirely and is meant for MakeTrianglesFromPolygon.
    ''' </summary>
    Sub Make3dObjectPolygon(ByRef thepoly() As point3d, ByVal thisobject As ObjectType, ByVal ThisOffsetDistance As Single, ByVal ThisDrawingIndex As Integer, ByVal elevationchange As Single)
        ' The array is reset, so kc values other than 1, 2, 3, 4, 5 and 8 return a single default
        ' point.
        ReDim thepoly(0)

        Dim back As ObjectType
        Dim front As ObjectType
        Dim onestart As Single
        Dim twostart As Single
        Dim spacing, startang, endang, zslope, startangz, ang As Single
        Dim spacer, newspacer, obx, oby As Single
        Dim dx, dy, dz, dlen As Single
        Dim q, stage, spiralpointer As Integer
        OffsetObject(thisobject, ThisOffsetDistance, back, front)
        ' elevationchange is applied after OffsetObject has produced back and front. Of the cases
        ' below, only the arc case reads thisobject.z1 and z2 as absolute heights; the spiral case
        ' uses only their difference.
        thisobject.z1 = thisobject.z1 + elevationchange
        thisobject.z2 = thisobject.z2 + elevationchange
        Select Case thisobject.kc
            Case 1 'line
                ' The four corners go along front from x1 to x2 and then back along back from x2
                ' to x1, so the quad is wound without crossing itself.
                ReDim thepoly(3)
                thepoly(0).x = front.x1
                thepoly(0).y = front.y1
                thepoly(0).z = front.z1
                thepoly(1).x = front.x2
                thepoly(1).y = front.y2
                thepoly(1).z = front.z2

                thepoly(2).x = back.x2
                thepoly(2).y = back.y2
                thepoly(2).z = back.z2

                thepoly(3).x = back.x1
                thepoly(3).y = back.y1
                thepoly(3).z = back.z1
            Case 2
                spacing = 0.2 'def vert angle

                ' Angles are stepped 0.2 radian apart. The circle test needs betapc exactly 0 and
                ' betapt equal to 2π as a Single.
                If thisobject.betapc = 0 And thisobject.betapt = CSng(Math.PI * 2) Then 'circle
                    startang = thisobject.betapc

                    endang = thisobject.betapt
                    zslope = (thisobject.z1 - thisobject.z2) / (startang - endang)
                    startangz = thisobject.z1
                Else
                    ' For an arc the front edge runs from betapt up to betapc. Example:
                    ' betapt=5.5, betapc=0.5 gives endang=0.5+6.283=6.783, so sampling passes
                    ' through 2π.
                    startang = thisobject.betapt
                    endang = thisobject.betapc
                    If startang > endang Then endang += CSng(Math.PI * 2)
                    zslope = (thisobject.z2 - thisobject.z1) / (startang - endang)
                    startangz = thisobject.z2
                End If

                ' The front edge includes startang itself. q here counts the next free slot,
                ' unlike Make3dFigPolygon where q is the last used index. A full circle gives
                ' samples at 0, 0.2 … 6.2 plus the exact 2π point.
                For ang = startang To endang Step spacing

                    ReDim Preserve thepoly(q)
                    thepoly(q).x = CheckZero(front.radius * Math.Cos(ang) + front.x3)
                    thepoly(q).y = CheckZero(front.radius * Math.Sin(ang) + front.y3)
                    thepoly(q).z = startangz + (ang - startang) * zslope
                    q += 1
                Next
                ReDim Preserve thepoly(q)
                thepoly(q).x = CheckZero(front.radius * Math.Cos(endang) + front.x3)
                thepoly(q).y = CheckZero(front.radius * Math.Sin(endang) + front.y3)
                thepoly(q).z = startangz + (endang - startang) * zslope
                q += 1
                'now do back
                For ang = endang To startang Step -spacing
                    ReDim Preserve thepoly(q)
                    thepoly(q).x = CheckZero(back.radius * Math.Cos(ang) + back.x3)
                    thepoly(q).y = CheckZero(back.radius * Math.Sin(ang) + back.y3)
                    thepoly(q).z = startangz + (ang - startang) * zslope
                    q += 1
                Next
                ReDim Preserve thepoly(q)
                thepoly(q).x = CheckZero(back.radius * Math.Cos(startang) + back.x3)
                thepoly(q).y = CheckZero(back.radius * Math.Sin(startang) + back.y3)
                thepoly(q).z = startangz
                q += 1

                ' The first point is repeated at the end, so the ring is explicitly closed; the
                ' fan triangulation reads all points, while the ear-clipping path leaves the last
                ' one out.
                ReDim Preserve thepoly(q)
                thepoly(q).x = thepoly(0).x
                thepoly(q).y = thepoly(0).y
                thepoly(q).z = thepoly(0).z
            Case 3 'spiral
                ReDim thepoly(1)
                ' The spiral is sampled by distance along it. spacing is x3/20, giving about 21
                ' samples from 0 to x3. Each distance s is turned into the CalcSpiralPoint
                ' parameter y3·s²/x3², using front's own values. Example: x3=100, y3=0.5, s=50
                ' gives 0.5·2500/10000 = 0.125.
                spacing = thisobject.x3 / 20
                spiralpointer = 5000
                onestart = 0
                twostart = thisobject.x3
                zslope = (thisobject.z1 - thisobject.z2) / thisobject.x3
                stage = -1
                For spacer = onestart To twostart Step spacing
                    newspacer = front.y3 * (spacer * spacer / (front.x3 * front.x3))  'convert to y3 plies
                    CalcSpiralPoint(front.x2, front.y2, front.x3, front.y3, front.z3, newspacer, obx, oby)
                    stage += 1
                    ReDim Preserve thepoly(stage)
                    thepoly(stage).x = CheckZero(obx)
                    thepoly(stage).y = CheckZero(oby)
                    ' zslope is (z1-z2)/x3 from the original object, so z rises from front.z2 at
                    ' s=0 by the full z1-z2 difference at s=x3.
                    thepoly(stage).z = front.z2 + zslope * spacer
                    ' Both passes stop once stage passes spiralpointer (5000), capping the polygon
                    ' size.
                    If stage > spiralpointer Then Exit For
                Next
                stage += 1
                ReDim Preserve thepoly(stage)
                thepoly(stage).x = front.x1
                thepoly(stage).y = front.y1
                thepoly(stage).z = front.z1
                stage += 1
                ReDim Preserve thepoly(stage)
                thepoly(stage).x = back.x1
                thepoly(stage).y = back.y1
                thepoly(stage).z = back.z1

                ' spacer still holds the value the front loop ended on, one step past its last
                ' sample when it ran to completion. A thirtieth of it is taken off x3 for the back
                ' pass. Example: x3=100, spacing 5 leaves spacer about 105, so the back pass
                ' starts near 96.5 and steps down by 5.
                twostart = thisobject.x3 - spacer / 30
                For spacer = twostart To onestart Step -spacing
                    newspacer = back.y3 * (spacer * spacer / (back.x3 * back.x3))  'convert to y3 plies
                    CalcSpiralPoint(back.x2, back.y2, back.x3, back.y3, back.z3, newspacer, obx, oby)
                    stage += 1
                    ReDim Preserve thepoly(stage)
                    thepoly(stage).x = CheckZero(obx)
                    thepoly(stage).y = CheckZero(oby)
                    thepoly(stage).z = back.z2 + zslope * spacer
                    If stage > spiralpointer Then Exit For
                Next
                stage += 1
                ReDim Preserve thepoly(stage)
                thepoly(stage).x = back.x2
                thepoly(stage).y = back.y2
                thepoly(stage).z = back.z2

                ' The extra corner sits behind back.x2 by half the offset distance, along the
                ' direction of the first two front samples. dlen uses only x and y. Example: first
                ' samples differ by (3,4,0) and the offset is 2, so the point is back.x2 minus
                ' (0.6, 0.8, 0).
                dx = thepoly(1).x - thepoly(0).x
                dy = thepoly(1).y - thepoly(0).y
                dz = thepoly(1).z - thepoly(0).z
                dlen = CSng(Math.Sqrt(dx * dx + dy * dy))
                stage += 1
                ReDim Preserve thepoly(stage)
                thepoly(stage).x = back.x2 - 0.5 * dx * ThisOffsetDistance / dlen
                thepoly(stage).y = back.y2 - 0.5 * dy * ThisOffsetDistance / dlen
                thepoly(stage).z = back.z2 - 0.5 * dz * ThisOffsetDistance / dlen
                stage += 1
                ReDim Preserve thepoly(stage)
                thepoly(stage).x = front.x2
                thepoly(stage).y = front.y2
                thepoly(stage).z = front.z2
            Case 4, 5, 8 '5=text, 4=tree, 8=grid
                ' These kinds use their bounding box as a flat rectangle at bz1, ordered
                ' (bx1,by1), (bx1,by2), (bx2,by2), (bx2,by1).
                ReDim thepoly(3)
                thepoly(0).x = thisobject.bx1
                thepoly(0).y = thisobject.by1
                thepoly(0).z = thisobject.bz1

                thepoly(1).x = thisobject.bx1
                thepoly(1).y = thisobject.by2
                thepoly(1).z = thisobject.bz1

                thepoly(2).x = thisobject.bx2
                thepoly(2).y = thisobject.by2
                thepoly(2).z = thisobject.bz1

                thepoly(3).x = thisobject.bx2
                thepoly(3).y = thisobject.by1
                thepoly(3).z = thisobject.bz1
        End Select
    End Sub

    ''' <summary>
    ''' A TerrainColor3d of 0, 1, 2 or 3 is replaced by a fixed ARGB value and mirrored into the 3D
    ''' drawing; any other value is kept as it is and is not copied.
    ''' </summary>
    Public Sub CheckAutoTerrainColor()
        Select Case Drawings(CurrentDrawingIndex).DrawScreen.TerrainColor3d
            Case 0, 1, 2, 3
                Drawings(CurrentDrawingIndex).DrawScreen.TerrainColor3d = -4409973
                Drawings(CurrentDrawingIndex3D).DrawScreen.TerrainColor3d = Drawings(CurrentDrawingIndex).DrawScreen.TerrainColor3d
        End Select
    End Sub

    ''' <summary>
    ''' A Reserved1 of 0 to 3 is replaced by light gray as ARGB and copied to the 3D drawing; other
    ''' values are left in place and not copied.
    ''' </summary>
    Public Sub CheckEmbankmentColor()
        Select Case Drawings(CurrentDrawingIndex).Reserved1
            Case 0, 1, 2, 3
                Drawings(CurrentDrawingIndex).Reserved1 = Color.LightGray.ToArgb
                Drawings(CurrentDrawingIndex3D).Reserved1 = Drawings(CurrentDrawingIndex).Reserved1
        End Select
    End Sub

    ''' <summary>
    ''' Appends two triangles (six VertX) covering a quad built from four stored corners:
    ''' (x1,y1,z1), (x2,y2,z2), (betapc,betapt,z4) and (x3,y3,z3). The texture pair maps these to
    ''' (0,0), (1,0), (0,1) and (1,1). Every vertex gets textureImageIndex in clr. v is added to
    ''' each z.
    ''' </summary>
    Public Sub MakePictureTexturedVertXList(ByRef tverts As List(Of VertX), ByVal textureImageIndex As Integer, ByVal ObjectRow As Integer, ByVal ThisDrawingIndex As Integer)
        Dim v As Single
        Dim thepoly(3) As point3d
        Dim p As ObjectType = globals.Drawings(ThisDrawingIndex).ObjectArray(ObjectRow)
        thepoly(0).x = p.x1 : thepoly(0).y = p.y1 : thepoly(0).z = p.z1 + v
        thepoly(1).x = p.x2 : thepoly(1).y = p.y2 : thepoly(1).z = p.z2 + v

        thepoly(2).x = p.betapc : thepoly(2).y = p.betapt : thepoly(2).z = p.z4 + v

        thepoly(3).x = p.x3 : thepoly(3).y = p.y3 : thepoly(3).z = p.z3 + v
        ' The two triangles are 0-2-1 and 3-1-2. They share the edge between thepoly(1) and
        ' thepoly(2), listed in opposite order, so both faces have the same winding.
        tverts.Add(New VertX(thepoly(0).x, thepoly(0).y, thepoly(0).z, 0, 0, textureImageIndex))
        tverts.Add(New VertX(thepoly(2).x, thepoly(2).y, thepoly(2).z, 0, 1, textureImageIndex))
        tverts.Add(New VertX(thepoly(1).x, thepoly(1).y, thepoly(1).z, 1, 0, textureImageIndex))


        tverts.Add(New VertX(thepoly(3).x, thepoly(3).y, thepoly(3).z, 1, 1, textureImageIndex))
        tverts.Add(New VertX(thepoly(1).x, thepoly(1).y, thepoly(1).z, 1, 0, textureImageIndex))
        tverts.Add(New VertX(thepoly(2).x, thepoly(2).y, thepoly(2).z, 0, 1, textureImageIndex))

    End Sub


    ''' <summary>
    ''' Per-object entry point. It reads Offset, FillType (solidtype) and FillStyle (hivalue) from
    ''' the object's style and then branches on kc. kc 4 becomes trunk tubes from GetTree's lines.
    ''' kc 6 triangulates its grid and can fill its figure polygon. kc 8 adds nothing. All other
    ''' kinds are drawn by solidtype through MakeSingleObjectTriangles, with fills from
    ''' Make3dObjectPolygon and MakeTrianglesFromPolygon. Output is appended to ThisTriangleList and
    ''' ThisLineList.
    ''' </summary>
    Public Sub CalcObjectTriangles(ByRef ThisTriangleList() As point3dC, ByRef ThisLineList() As point3dC, ByVal ObjectRow As Integer, ByVal ThisDrawingIndex As Integer)
        Dim obpc As Single
        Dim stage As Integer
        Dim stagetoa As Single
        Dim offsetdistance As Single
        Dim hivalue, solidtype As Integer
        Dim i, s As Integer
        Dim onepoint() As point3d
        Dim firstpoint As Integer
        Dim stageto As Single
        Dim levelheight, levelwidth As Single
        Dim Stageoa(,) As Single
        Dim jj As Integer
        Dim dd As Single
        offsetdistance = Drawings(ThisDrawingIndex).StyleArray(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).Style).Offset
        solidtype = Drawings(ThisDrawingIndex).StyleArray(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).Style).FillType

        hivalue = Drawings(ThisDrawingIndex).StyleArray(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).Style).FillStyle
        ReDim onepoint(0)
        i = Drawings(ThisDrawingIndex).LayerArray(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).layer).layercolor


        Select Case Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).kc
            Case 4
                'make the tree
                If Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).y3 > 0 Then
                    Dim linelist As New List(Of Line3d)
                    GetTree(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow), linelist)

                    Dim o1 As ObjectType = Drawings(ThisDrawingIndex).ObjectArray(ObjectRow)
                    'tree trunk
                    For jj = linelist.Count / 2 To linelist.Count - 1
                        o1.kc = 1
                        o1.x1 = linelist.Item(jj).x1
                        o1.y1 = linelist.Item(jj).y1
                        o1.z1 = linelist.Item(jj).z1
                        o1.x2 = linelist.Item(jj).x2
                        o1.y2 = linelist.Item(jj).y2
                        o1.z2 = linelist.Item(jj).z2
                        MakeSingleObjectTriangles(o1, ThisTriangleList, ThisLineList, ThisDrawingIndex, 1)
                    Next
                    ' After the loop o1 still holds the last trunk line, so one more square tube,
                    ' radius/20 on each side, is laid along it in dark slate gray. With an empty
                    ' line list the loop does not run and o1 is the tree object itself.
                    If Drawings(CurrentDrawingIndex3D).Screen3d(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).layer).Wires = True Then
                        i = Color.DarkSlateGray.ToArgb
                        AddLineToTrianglesList(ThisTriangleList, i, o1.x1, o1.y1, o1.z1, o1.x2, o1.y2, o1.z2, o1.radius / 20, o1.radius / 20)
                    End If
                End If
            Case 8
            Case 6 'grids
                If Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).FontSize > 0 Then 'grid
                    ' The grid index is FontSize converted with CInt; a FontSize of 0 or less
                    ' skips terrain triangles but not the figure fill below.
                    MakeTrianglesFromTerrain2(ObjectRow, ThisDrawingIndex, Drawings(ThisDrawingIndex).Grids(CInt(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).FontSize)), ThisTriangleList, ThisLineList)
                End If
                firstpoint = GetFirstObjectInFigure(ThisDrawingIndex, ObjectRow) 'allow only to be drawn for the first figure
                ' Wires visibility is taken from the layer of the figure's first object, not from
                ' ObjectRow's own layer.
                If Drawings(ThisDrawingIndex).Screen3d(Drawings(ThisDrawingIndex).ObjectArray(firstpoint).layer).Wires = True Then
                    If Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).FillStyle <> 0 Then
                        Make3dFigPolygon(onepoint, ObjectRow, ThisDrawingIndex)
                        ' An upper bound above 1 means at least three points, the minimum
                        ' MakeTrianglesFromPolygon needs.
                        If UBound(onepoint) > 1 Then
                            i = Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).color
                            MakeTrianglesFromPolygon(onepoint, ThisTriangleList, i)
                        End If
                    End If
                End If

            Case Else
                Select Case solidtype 'this is object solid type drawing
                    Case 1 ' none
                        'just draw line
                    Case 2 ' line
                        MakeSingleObjectTriangles(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow), ThisTriangleList, ThisLineList, ThisDrawingIndex, 1)
                    Case 3, 4
                        Dim obj As ObjectType
                        obj = Drawings(ThisDrawingIndex).ObjectArray(ObjectRow)

                        ' With solidtype 4 and a positive FillStyle, a bottom fill three offsets
                        ' wide is added, lowered by a tenth of the offset through elevationchange,
                        ' when the 3D drawing's layer has Wires set. Solidtype 3 instead draws the
                        ' object itself with DrawTerrain 1.
                        If solidtype = 4 Then
                            If hivalue > 0 Then 'solid fill
                                If Drawings(CurrentDrawingIndex3D).Screen3d(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).layer).Wires = True Then
                                    levelheight = -offsetdistance / 10 'make bottom solid fill

                                    Make3dObjectPolygon(onepoint, obj, offsetdistance * 3, ThisDrawingIndex, levelheight)
                                    i = Drawings(ThisDrawingIndex).StyleArray(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).Style).FillColor
                                    MakeTrianglesFromPolygon(onepoint, ThisTriangleList, i)
                                End If
                            End If
                        Else
                            MakeSingleObjectTriangles(obj, ThisTriangleList, ThisLineList, ThisDrawingIndex, 1)
                        End If
                        ' Crosswise pieces are spaced one offset apart along the object. Their
                        ' length is 1.4 offsets for solidtype 4 and a third of an offset for
                        ' solidtype 3.
                        If solidtype = 4 Then
                            stageto = offsetdistance
                            levelheight = (offsetdistance * 1.4)
                        Else
                            stageto = offsetdistance
                            levelheight = offsetdistance / 3
                        End If

                        ' s is still 0 here, so Stageoa starts as 3 by 1. The loop below takes its
                        ' bounds from the size Stageoa has after CalcObjectSegments.
                        ReDim Stageoa(2, s)
                        s = 1
                        stagetoa = 0 : obpc = 0
                        ' Rows 0, 1 and 2 of each Stageoa column are read as x, y and z, starting
                        ' at column 1.
                        CalcObjectSegments(obj, stageto, Stageoa, stagetoa, obpc)
                        CalcPerpOffset(Stageoa(0, 2), Stageoa(1, 2), obj.x2, obj.y2, levelheight, obj.x1, obj.y1, obj.x2, obj.y2)
                        levelwidth = offsetdistance / 10
                        obj.z1 = Stageoa(2, 1) + levelwidth
                        obj.z2 = obj.z1
                        obj.kc = 1
                        MakeSingleObjectTriangles(obj, ThisTriangleList, ThisLineList, ThisDrawingIndex, 0)
                        ' Columns 2 to UBound-1 each yield one piece from CalcPerpOffset between
                        ' the previous column and this one. It is drawn as a level kc 1 line a
                        ' tenth of an offset above that column's z, with DrawTerrain 0, so no
                        ' terrain is touched.
                        For stage = 2 To UBound(Stageoa, 2) - 1
                            CalcPerpOffset(Stageoa(0, stage - 1), Stageoa(1, stage - 1), Stageoa(0, stage), Stageoa(1, stage), levelheight, obj.x1, obj.y1, obj.x2, obj.y2)
                            obj.z1 = Stageoa(2, stage) + levelwidth
                            obj.z2 = obj.z1
                            MakeSingleObjectTriangles(obj, ThisTriangleList, ThisLineList, ThisDrawingIndex, 0)
                        Next
                    Case 7 'level bar
                    Case Else
                        MakeSingleObjectTriangles(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow), ThisTriangleList, ThisLineList, ThisDrawingIndex, 1)
                End Select

                ' Solidtypes 1 and 2 with a positive FillStyle first get a fill polygon one offset
                ' wide with no lift. Solidtypes 1, 2 and 4 then draw the two offset copies from
                ' OffsetObject as separate edges.
                Select Case solidtype
                    Case 1, 2, 4
                        If solidtype = 1 Or solidtype = 2 Then
                            If hivalue > 0 Then 'solid fill
                                Dim TheColor As Integer
                                TheColor = Drawings(ThisDrawingIndex).StyleArray(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow).Style).FillColor
                                Make3dObjectPolygon(onepoint, Drawings(ThisDrawingIndex).ObjectArray(ObjectRow), offsetdistance, ThisDrawingIndex, 0)
                                'fill object polygon one by one
                                MakeTrianglesFromPolygon(onepoint, ThisTriangleList, TheColor)
                            End If
                        End If


                        Dim back As ObjectType
                        Dim front As ObjectType
                        back = Drawings(ThisDrawingIndex).ObjectArray(ObjectRow)
                        front = Drawings(ThisDrawingIndex).ObjectArray(ObjectRow)
                        If solidtype = 4 Then
                            levelheight = offsetdistance * 2
                        Else
                            levelheight = offsetdistance
                        End If
                        OffsetObject(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow), offsetdistance, back, front)
                        ' For solidtype 4 the object itself goes through with DrawTerrain 2, which
                        ' skips its wire geometry but allows terrain output. The two edges are
                        ' raised by a quarter offset and drawn with DrawTerrain 0.
                        If solidtype = 4 Then
                            dd = offsetdistance / 4
                            back.z1 += dd
                            back.z2 += dd
                            front.z1 += dd
                            front.z2 += dd

                            MakeSingleObjectTriangles(Drawings(ThisDrawingIndex).ObjectArray(ObjectRow), ThisTriangleList, ThisLineList, ThisDrawingIndex, 2)
                            MakeSingleObjectTriangles(back, ThisTriangleList, ThisLineList, ThisDrawingIndex, 0)
                            MakeSingleObjectTriangles(front, ThisTriangleList, ThisLineList, ThisDrawingIndex, 0)

                        Else
                            MakeSingleObjectTriangles(back, ThisTriangleList, ThisLineList, ThisDrawingIndex, 0)
                            MakeSingleObjectTriangles(front, ThisTriangleList, ThisLineList, ThisDrawingIndex, 0)
                        End If
                End Select

        End Select

    End Sub

    ''' <summary>
    ''' Appends a square-section tube around the segment as 12 triangles (36 vertices), all of color
    ''' c. Four corner offsets are built from the plan bearing sa and the slope term ca. The same
    ''' offsets are added at both ends, giving four side faces of six vertices plus one cap at each
    ''' end.
    ''' </summary>
    Private Sub AddLineToTrianglesList(ByRef ThisTriangleList() As point3dC, ByVal c As Integer, ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single, ByVal ThisWidth As Single, ByVal ThisHeight As Single)
        Dim sa, ca, sd, sn As Double
        Dim Tx1, Tx2, Tx3, Tx4, Ty1, Ty2, Ty3, Ty4, Tz1, Tz2, Tz3, Tz4 As Double
        Dim dx, dy, dz As Single
        Dim ad, l As Double
        Dim startitem As Integer
        ' An upper bound of 0 counts as empty. Otherwise the array grows by 36 and writing starts
        ' one past the old bound. Example: bound 35 grows to 71 and writing starts at 36. An empty
        ' list is sized to 0..35 and element 0 is overwritten.
        startitem = UBound(ThisTriangleList)

        If startitem > 0 Then
            ReDim Preserve ThisTriangleList(startitem + (6 * 6))
            startitem += 1
        Else
            ReDim Preserve ThisTriangleList(((6 * 6) - 1))
        End If

        ad = ThisWidth / 2
        l = ThisHeight / 2
        dx = x2 - x1
        dy = y2 - y1
        dz = z2 - z1
        ' ca is dz over the segment length, negated when y1 is greater than y2.
        ca = dz / Math.Sqrt(dx * dx + dy * dy + dz * dz)
        If y1 > y2 Then ca = -ca

        ' sa is the plan bearing measured from the y axis: atan(dx/dy), π/2 when dy is 0, and 0
        ' when |dx/dy| is below 0.0001. Example: dx=3, dy=3 gives sa=π/4, so sd and sn are both
        ' about 0.707.
        If dy = 0 Then
            sa = Math.PI / 2
        Else
            If Math.Abs(dx / dy) < 0.0001 Then
                sa = 0
            Else
                sa = Math.Atan(dx / dy)
            End If
        End If

        sd = Math.Cos(sa)
        sn = Math.Sin(sa)

        'corner offsets of the square section around the line
        Tx1 = -(ad * sd) - l * ca * sn
        Ty1 = ad * sn - l * ca * sd
        ' Tz1 = l·sin(acos(ca)) is the vertical share of the half height. For a level line ca=0,
        ' so Tz1=l and the l·ca terms drop out of Tx1 and Ty1.
        Tz1 = l * Math.Sin(Math.Acos(ca))
        Tx2 = ad * sd - l * ca * sn
        Ty2 = -(ad * sn) - l * ca * sd
        Tz2 = Tz1
        ' T3 and T4 are the negatives of T2 and T1, mirroring the corners through the line. A
        ' level segment along y (sa=0, ca=0) gets corners (-ad,0,l), (ad,0,l), (-ad,0,-l) and
        ' (ad,0,-l): a width by height rectangle around it.
        Tx3 = -Tx2
        Ty3 = -Ty2
        Tz3 = -Tz2
        Tx4 = -Tx1
        Ty4 = -Ty1
        Tz4 = -Tz1

        ' Vertices 0 to 5 form the side face between corners T1 and T2, as two triangles spanning
        ' from the first end to the second.
        With ThisTriangleList(startitem)
            .x = (x1 + Tx1)
            .y = (y1 + Ty1)
            .z = (z1 + Tz1)
            .c = c
        End With
        With ThisTriangleList(startitem + 1)
            .x = (x2 + Tx1)
            .y = (y2 + Ty1)
            .z = (z2 + Tz1)
            .c = c
        End With
        With ThisTriangleList(startitem + 2)
            .x = (x1 + Tx2)
            .y = (y1 + Ty2)
            .z = (z1 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 3)
            .x = (x2 + Tx1)
            .y = (y2 + Ty1)
            .z = (z2 + Tz1)
            .c = c
        End With
        With ThisTriangleList(startitem + 4)
            .x = (x2 + Tx2)
            .y = (y2 + Ty2)
            .z = (z2 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 5)
            .x = (x1 + Tx2)
            .y = (y1 + Ty2)
            .z = (z1 + Tz2)
            .c = c
        End With

        ' Vertices 6 to 11 form the opposite side face, between T3 and T4.
        With ThisTriangleList(startitem + 6)
            .x = (x1 + Tx3)
            .y = (y1 + Ty3)
            .z = (z1 + Tz3)
            .c = c
        End With
        With ThisTriangleList(startitem + 7)
            .x = (x2 + Tx3)
            .y = (y2 + Ty3)
            .z = (z2 + Tz3)
            .c = c
        End With
        With ThisTriangleList(startitem + 8)
            .x = (x1 + Tx4)
            .y = (y1 + Ty4)
            .z = (z1 + Tz4)
            .c = c
        End With
        With ThisTriangleList(startitem + 9)
            .x = (x2 + Tx3)
            .y = (y2 + Ty3)
            .z = (z2 + Tz3)
            .c = c
        End With
        With ThisTriangleList(startitem + 10)
            .x = (x2 + Tx4)
            .y = (y2 + Ty4)
            .z = (z2 + Tz4)
            .c = c
        End With
        With ThisTriangleList(startitem + 11)
            .x = (x1 + Tx4)
            .y = (y1 + Ty4)
            .z = (z1 + Tz4)
            .c = c
        End With

        ' Vertices 12 to 17 form the face between T1 and T3.
        With ThisTriangleList(startitem + 12)
            .x = (x1 + Tx1)
            .y = (y1 + Ty1)
            .z = (z1 + Tz1)
            .c = c
        End With
        With ThisTriangleList(startitem + 13)
            .x = (x2 + Tx1)
            .y = (y2 + Ty1)
            .z = (z2 + Tz1)
            .c = c
        End With
        With ThisTriangleList(startitem + 14)
            .x = (x1 + Tx3)
            .y = (y1 + Ty3)
            .z = (z1 + Tz3)
            .c = c
        End With
        With ThisTriangleList(startitem + 15)
            .x = (x2 + Tx1)
            .y = (y2 + Ty1)
            .z = (z2 + Tz1)
            .c = c
        End With
        With ThisTriangleList(startitem + 16)
            .x = (x2 + Tx3)
            .y = (y2 + Ty3)
            .z = (z2 + Tz3)
            .c = c
        End With
        With ThisTriangleList(startitem + 17)
            .x = (x1 + Tx3)
            .y = (y1 + Ty3)
            .z = (z1 + Tz3)
            .c = c
        End With

        ' Vertices 18 to 23 form the face between T2 and T4.
        With ThisTriangleList(startitem + 18)
            .x = (x1 + Tx2)
            .y = (y1 + Ty2)
            .z = (z1 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 19)
            .x = (x2 + Tx2)
            .y = (y2 + Ty2)
            .z = (z2 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 20)
            .x = (x1 + Tx4)
            .y = (y1 + Ty4)
            .z = (z1 + Tz4)
            .c = c
        End With
        With ThisTriangleList(startitem + 21)
            .x = (x2 + Tx2)
            .y = (y2 + Ty2)
            .z = (z2 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 22)
            .x = (x2 + Tx4)
            .y = (y2 + Ty4)
            .z = (z2 + Tz4)
            .c = c
        End With
        With ThisTriangleList(startitem + 23)
            .x = (x1 + Tx4)
            .y = (y1 + Ty4)
            .z = (z1 + Tz4)
            .c = c
        End With

        ' Vertices 24 to 29 cap the first end with triangles T1-T2-T3 and T2-T4-T3.
        With ThisTriangleList(startitem + 24)
            .x = (x1 + Tx1)
            .y = (y1 + Ty1)
            .z = (z1 + Tz1)
            .c = c
        End With
        With ThisTriangleList(startitem + 25)
            .x = (x1 + Tx2)
            .y = (y1 + Ty2)
            .z = (z1 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 26)
            .x = (x1 + Tx3)
            .y = (y1 + Ty3)
            .z = (z1 + Tz3)
            .c = c
        End With
        With ThisTriangleList(startitem + 27)
            .x = (x1 + Tx2)
            .y = (y1 + Ty2)
            .z = (z1 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 28)
            .x = (x1 + Tx4)
            .y = (y1 + Ty4)
            .z = (z1 + Tz4)
            .c = c
        End With
        With ThisTriangleList(startitem + 29)
            .x = (x1 + Tx3)
            .y = (y1 + Ty3)
            .z = (z1 + Tz3)
            .c = c
        End With

        ' Vertices 30 to 35 cap the second end with the same corner order.
        With ThisTriangleList(startitem + 30)
            .x = (x2 + Tx1)
            .y = (y2 + Ty1)
            .z = (z2 + Tz1)
            .c = c
        End With
        With ThisTriangleList(startitem + 31)
            .x = (x2 + Tx2)
            .y = (y2 + Ty2)
            .z = (z2 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 32)
            .x = (x2 + Tx3)
            .y = (y2 + Ty3)
            .z = (z2 + Tz3)
            .c = c
        End With
        With ThisTriangleList(startitem + 33)
            .x = (x2 + Tx2)
            .y = (y2 + Ty2)
            .z = (z2 + Tz2)
            .c = c
        End With
        With ThisTriangleList(startitem + 34)
            .x = (x2 + Tx4)
            .y = (y2 + Ty4)
            .z = (z2 + Tz4)
            .c = c
        End With
        With ThisTriangleList(startitem + 35)
            .x = (x2 + Tx3)
            .y = (y2 + Ty3)
            .z = (z2 + Tz3)
            .c = c
        End With

    End Sub

    ''' <summary>
    ''' Writes 24 vertices (eight triangles) of color i into ThisTriangleList from startitem without
    ''' resizing it. The caller must provide room through startitem+23 and a polygon of at least
    ''' four points.
    ''' </summary>
    Private Sub MakeLineSolidTriangles(ByVal thepolygon() As point3d, ByRef ThisTriangleList() As point3dC, ByVal startitem As Integer, ByVal ThisOffsetDistance As Single, ByVal i As Integer, ByVal verticalflag As Boolean)

        ' The vertical mode uses points 0, 1 and 3, shifted by ±ThisOffsetDistance in both x and
        ' y, to form four faces. Point 2 is not read here.
        If verticalflag Then
            With ThisTriangleList(startitem)
                .x = (thepolygon(0).x + ThisOffsetDistance)
                .y = (thepolygon(0).y + ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 1)
                .x = (thepolygon(1).x + ThisOffsetDistance)
                .y = (thepolygon(1).y + ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With
            With ThisTriangleList(startitem + 2)
                .x = (thepolygon(1).x + ThisOffsetDistance)
                .y = (thepolygon(1).y - ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With

            With ThisTriangleList(startitem + 3)
                .x = (thepolygon(0).x + ThisOffsetDistance)
                .y = (thepolygon(0).y + ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 4)
                .x = (thepolygon(0).x + ThisOffsetDistance)
                .y = (thepolygon(0).y - ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 5)
                .x = (thepolygon(3).x + ThisOffsetDistance)
                .y = (thepolygon(3).y - ThisOffsetDistance)
                .z = thepolygon(3).z
                .c = i
            End With

            With ThisTriangleList(startitem + 6)
                .x = (thepolygon(0).x - ThisOffsetDistance)
                .y = (thepolygon(0).y + ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 7)
                .x = (thepolygon(1).x - ThisOffsetDistance)
                .y = (thepolygon(1).y + ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With
            With ThisTriangleList(startitem + 8)
                .x = (thepolygon(1).x - ThisOffsetDistance)
                .y = (thepolygon(1).y - ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With

            With ThisTriangleList(startitem + 9)
                .x = (thepolygon(0).x - ThisOffsetDistance)
                .y = (thepolygon(0).y + ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 10)
                .x = (thepolygon(0).x - ThisOffsetDistance)
                .y = (thepolygon(0).y - ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 11)
                .x = (thepolygon(3).x - ThisOffsetDistance)
                .y = (thepolygon(3).y - ThisOffsetDistance)
                .z = thepolygon(3).z
                .c = i
            End With

            With ThisTriangleList(startitem + 12)
                .x = (thepolygon(0).x + ThisOffsetDistance)
                .y = (thepolygon(0).y + ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 13)
                .x = (thepolygon(1).x + ThisOffsetDistance)
                .y = (thepolygon(1).y + ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With
            With ThisTriangleList(startitem + 14)
                .x = (thepolygon(1).x - ThisOffsetDistance)
                .y = (thepolygon(1).y + ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With

            With ThisTriangleList(startitem + 15)
                .x = (thepolygon(0).x + ThisOffsetDistance)
                .y = (thepolygon(0).y + ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 16)
                .x = (thepolygon(1).x - ThisOffsetDistance)
                .y = (thepolygon(1).y + ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With

            With ThisTriangleList(startitem + 17)
                .x = (thepolygon(0).x - ThisOffsetDistance)
                .y = (thepolygon(0).y + ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 18)
                .x = (thepolygon(0).x + ThisOffsetDistance)
                .y = (thepolygon(0).y - ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 19)
                .x = (thepolygon(1).x + ThisOffsetDistance)
                .y = (thepolygon(1).y - ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With

            With ThisTriangleList(startitem + 20)
                .x = (thepolygon(1).x - ThisOffsetDistance)
                .y = (thepolygon(1).y - ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With
            With ThisTriangleList(startitem + 21)
                .x = (thepolygon(0).x + ThisOffsetDistance)
                .y = (thepolygon(0).y - ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With
            With ThisTriangleList(startitem + 22)
                .x = (thepolygon(1).x - ThisOffsetDistance)
                .y = (thepolygon(1).y - ThisOffsetDistance)
                .z = thepolygon(1).z
                .c = i
            End With
            With ThisTriangleList(startitem + 23)
                .x = (thepolygon(0).x - ThisOffsetDistance)
                .y = (thepolygon(0).y - ThisOffsetDistance)
                .z = thepolygon(0).z
                .c = i
            End With

        Else 'flat
            ' The flat mode shifts points 0 to 3 by ±ThisOffsetDistance in z. Vertices 0-11 are
            ' the top and bottom quads (0-1-2 and 2-1-3), 12-17 close the side along points 0-1,
            ' and 18-23 close the side along points 3-2.
            With ThisTriangleList(startitem)
                .x = (thepolygon(0).x)
                .y = (thepolygon(0).y)
                .z = thepolygon(0).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 1)
                .x = (thepolygon(1).x)
                .y = (thepolygon(1).y)
                .z = thepolygon(1).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 2)
                .x = (thepolygon(2).x)
                .y = (thepolygon(2).y)
                .z = thepolygon(2).z + ThisOffsetDistance
                .c = i
            End With

            With ThisTriangleList(startitem + 3)
                .x = (thepolygon(2).x)
                .y = (thepolygon(2).y)
                .z = thepolygon(2).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 4)
                .x = (thepolygon(1).x)
                .y = (thepolygon(1).y)
                .z = thepolygon(1).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 5)
                .x = (thepolygon(3).x)
                .y = (thepolygon(3).y)
                .z = thepolygon(3).z + ThisOffsetDistance
                .c = i
            End With

            With ThisTriangleList(startitem + 6)
                .x = (thepolygon(0).x)
                .y = (thepolygon(0).y)
                .z = thepolygon(0).z - ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 7)
                .x = (thepolygon(1).x)
                .y = (thepolygon(1).y)
                .z = thepolygon(1).z - ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 8)
                .x = (thepolygon(2).x)
                .y = (thepolygon(2).y)
                .z = thepolygon(2).z - ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 9)
                .x = (thepolygon(2).x)
                .y = (thepolygon(2).y)
                .z = thepolygon(2).z - ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 10)
                .x = (thepolygon(1).x)
                .y = (thepolygon(1).y)
                .z = thepolygon(1).z - ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 11)
                .x = (thepolygon(3).x)
                .y = (thepolygon(3).y)
                .z = thepolygon(3).z - ThisOffsetDistance
                .c = i
            End With

            With ThisTriangleList(startitem + 12)
                .x = (thepolygon(0).x)
                .y = (thepolygon(0).y)
                .z = thepolygon(0).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 13)
                .x = (thepolygon(1).x)
                .y = (thepolygon(1).y)
                .z = thepolygon(1).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 14)
                .x = (thepolygon(1).x)
                .y = (thepolygon(1).y)
                .z = thepolygon(1).z - ThisOffsetDistance
                .c = i
            End With

            With ThisTriangleList(startitem + 15)
                .x = (thepolygon(0).x)
                .y = (thepolygon(0).y)
                .z = thepolygon(0).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 16)
                .x = (thepolygon(1).x)
                .y = (thepolygon(1).y)
                .z = thepolygon(1).z - ThisOffsetDistance
                .c = i
            End With

            With ThisTriangleList(startitem + 17)
                .x = (thepolygon(0).x)
                .y = (thepolygon(0).y)
                .z = thepolygon(0).z - ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 18)
                .x = (thepolygon(3).x)
                .y = (thepolygon(3).y)
                .z = thepolygon(3).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 19)
                .x = (thepolygon(2).x)
                .y = (thepolygon(2).y)
                .z = thepolygon(2).z + ThisOffsetDistance
                .c = i
            End With

            With ThisTriangleList(startitem + 20)
                .x = (thepolygon(2).x)
                .y = (thepolygon(2).y)
                .z = thepolygon(2).z - ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 21)
                .x = (thepolygon(3).x)
                .y = (thepolygon(3).y)
                .z = thepolygon(3).z + ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 22)
                .x = (thepolygon(2).x)
                .y = (thepolygon(2).y)
                .z = thepolygon(2).z - ThisOffsetDistance
                .c = i
            End With
            With ThisTriangleList(startitem + 23)
                .x = (thepolygon(3).x)
                .y = (thepolygon(3).y)
                .z = thepolygon(3).z - ThisOffsetDistance
                .c = i
            End With

        End If
    End Sub

    ''' <summary>
    ''' Raises the shared terrain3d grid under each polygon point. A cell changes only when the
    ''' point's z is above its current height. That cell and its four neighbors are then set to z
    ''' minus a margin: three margins for the lx-1 neighbor, one for the others. Neighbors are
    ''' overwritten whatever their current height.
    ''' </summary>
    Private Sub FillTerrainArray(ByVal thepolygon() As point3d)
        Dim lx, ly As Integer

        Dim onelinelevel As Single

        ' The margin is half of terrainOffset when that is positive, otherwise a fiftieth of the z
        ' range (maxz3d 120 and minz3d 20 give 2). If that still comes out 0, it is
        ' View3d.Max/TotalTerrainRows/20.
        If terrainOffset > 0 Then
            onelinelevel = terrainOffset / 2
        Else
            onelinelevel = (globals.maxz3d - minz3d) / 50
        End If
        If onelinelevel = 0 Then
            onelinelevel = View3d.Max / TotalTerrainRows / 20

        End If
        For i = 0 To UBound(thepolygon)
            GetAutoTerrainRowCol(thepolygon(i).x, thepolygon(i).y, lx, ly)
            ' GetAutoTerrainRowCol clamps lx and ly into 0..TotalTerrainRows and
            ' 0..TotalTerrainCols, the dimensions Setup3dMisc gives terrain3d.
            If thepolygon(i).z > terrain3d(lx, ly) Then
                terrain3d(lx, ly) = thepolygon(i).z - onelinelevel * 1
                ' The bound checks keep lx+1, lx-1, ly+1 and ly-1 inside those same 0-based
                ' dimensions.
                If lx < TotalTerrainRows Then terrain3d(lx + 1, ly) = thepolygon(i).z - onelinelevel * 1
                If lx > 0 Then terrain3d(lx - 1, ly) = thepolygon(i).z - onelinelevel * 3
                If ly < TotalTerrainCols Then terrain3d(lx, ly + 1) = thepolygon(i).z - onelinelevel * 1
                If ly > 0 Then terrain3d(lx, ly - 1) = thepolygon(i).z - onelinelevel * 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Maps a plan point to a TerrainGrid3d cell. y selects the row and x the column, each shifted
    ''' by half a GridSize and scaled from the drawing's extent to the grid count, then clamped to
    ''' 0..rows and 0..cols. CInt rounds half to even. Example: minx3d=0, maxx3d=100, cols=50,
    ''' GridSize=2, x=10 gives (1+10)·0.5 = 5.5, so c = 6.
    ''' </summary>
    Public Sub GetAutoTerrainRowCol2(ByVal x As Single, ByVal y As Single, ByRef r As Integer, ByRef c As Integer)
        Dim width, height, halff As Single

        width = maxx3d - minx3d
        height = maxy3d - miny3d
        halff = TerrainGrid3d.GridSize / 2
        c = CInt((((halff + x) - minx3d) * ((TerrainGrid3d.cols) / width)))
        If c > TerrainGrid3d.cols Then c = TerrainGrid3d.cols
        If c < 0 Then c = 0
        r = CInt((((halff + y) - miny3d) * ((TerrainGrid3d.rows) / height)))
        If r > TerrainGrid3d.rows Then r = TerrainGrid3d.rows
        If r < 0 Then r = 0
    End Sub

    ''' <summary>
    ''' Maps x to r and y to c, relative to minx3d and miny3d, and scales both by one shared extent,
    ''' View3d.Max. Results are clamped to 0..TotalTerrainRows and 0..TotalTerrainCols. Example:
    ''' View3d.Max=200 and 100 rows give x=51 → 25.5 → 26 and x=49 → 24.5 → 24, since CInt rounds
    ''' half to even.
    ''' </summary>
    Public Sub GetAutoTerrainRowCol(ByVal x As Single, ByVal y As Single, ByRef r As Integer, ByRef c As Integer)
        r = CInt((((x) - minx3d) * ((TotalTerrainRows) / (View3d.Max))))
        If r > TotalTerrainRows Then r = TotalTerrainRows
        If r < 0 Then r = 0
        c = CInt((((y) - miny3d) * ((TotalTerrainCols) / (View3d.Max))))
        If c > TotalTerrainCols Then c = TotalTerrainCols
        If c < 0 Then c = 0
    End Sub

    ''' <summary>
    ''' Triangulates a polygon in plan x/y and appends the triangles in TheColor. An upper bound
    ''' above 5 goes through ear clipping on the module arrays m_Points, m_CopyPoints and
    ''' m_Triangles. Bounds 3 to 5 use a fan from point 0, and 2 or less add nothing. Both paths
    ''' emit triangles in the same turning direction.
    ''' </summary>
    Private Sub MakeTrianglesFromPolygon(ByVal thepolygon() As point3d, ByRef ThisTriangleList() As point3dC, ByVal TheColor As Integer)
        Dim n, dad, dadr, pc As Integer
        Dim f As Boolean
        Dim g, f1, g1, m, oldc As Integer
        Dim a(3) As point3d
        Dim AreaSum As Single
        Dim rv As point3d
        Dim ang As Single


        m = UBound(thepolygon)
        ' This path works on 1-based copies and leaves the polygon's last element out, so a ring
        ' that repeats its first point at the end is handled as an open list.
        If m > 5 Then 'cut them ears off!!
            m_NumPoints = UBound(thepolygon)
            m_NumCopyPoints = m_NumPoints
            ReDim m_Points(m_NumPoints)
            ReDim m_CopyPoints(m_NumCopyPoints + 2)
            For i = 1 To m_NumPoints
                m_Points(i).x = thepolygon(i - 1).x
                m_Points(i).y = thepolygon(i - 1).y
                m_Points(i).z = thepolygon(i - 1).z

                m_CopyPoints(i).x = m_Points(i).x
                m_CopyPoints(i).y = m_Points(i).y
                m_CopyPoints(i).z = m_Points(i).z
            Next
            ReDim Preserve m_Points(m_NumPoints + 1)
            m_Points(m_NumPoints + 1) = m_Points(1)
            ' AreaSum is the shoelace sum of (x[i+1]-x[i])(y[i+1]+y[i])/2 around the ring, with
            ' m_Points(m_NumPoints+1) repeating point 1. A counter-clockwise unit square
            ' (0,0),(1,0),(1,1),(0,1) gives -1. A positive sum therefore means clockwise, and the
            ' working copy is reversed so the clipping loop always sees counter-clockwise order.
            AreaSum = 0
            For a1 = 1 To m_NumPoints
                AreaSum += ((m_Points(a1 + 1).x - m_Points(a1).x) * (m_Points(a1 + 1).y + m_Points(a1).y)) / 2
            Next
            If AreaSum > 0 Then
                For a1 = 1 To m_NumCopyPoints \ 2
                    rv = m_CopyPoints(a1)
                    m_CopyPoints(a1) = m_CopyPoints(m_NumCopyPoints - a1 + 1)
                    m_CopyPoints(m_NumCopyPoints - a1 + 1) = rv
                Next
                m_CopyPoints(m_NumCopyPoints + 1) = m_Points(2)
                m_CopyPoints(m_NumCopyPoints + 2) = m_Points(1)
            Else
                m_CopyPoints(m_NumCopyPoints + 1) = m_Points(1)
                m_CopyPoints(m_NumCopyPoints + 2) = m_Points(2)
            End If

            ' The two slots after the last point repeat points 1 and 2, so pc+1 and pc+2 can be
            ' read for every pc without wrapping.
            m_CopyPoints(m_NumCopyPoints + 1) = m_CopyPoints(1)
            m_CopyPoints(m_NumCopyPoints + 2) = m_CopyPoints(2)
            m_NumTriangles = 0
            ' n points always yield n-2 triangles: one per pass while more than three points
            ' remain, plus the final one. They are stored from index 1, which fits in 0..n-2.
            ReDim m_Triangles(m_NumPoints - 2)
            While m_NumCopyPoints > 3
                For pc = 1 To m_NumCopyPoints
                    f1 = pc + 1
                    g1 = pc + 2
                    f = True
                    ' A vertex can be an ear only if the signed angle at f1 is not positive. For
                    ' the counter-clockwise list that means a convex turn: (0,0),(1,0),(1,1) gives
                    ' a cross product of -1 and an angle of -π/2.
                    If Calc3dAngle(m_CopyPoints(pc).x, m_CopyPoints(pc).y, m_CopyPoints(f1).x, m_CopyPoints(f1).y, m_CopyPoints(g1).x, m_CopyPoints(g1).y) > 0 Then f = False
                    If f = True Then
                        a(1) = m_CopyPoints(pc)
                        a(2) = m_CopyPoints(f1)
                        a(3) = m_CopyPoints(g1)
                        'points inside the triangle
                        For ps = 1 To m_NumCopyPoints
                            If ps <> pc And ps <> f1 And ps <> g1 Then
                                With m_CopyPoints(ps)
                                    ' Summing the signed angles the triangle's edges subtend at
                                    ' the test point gives about ±2π for a point inside and about
                                    ' 0 outside. Any sum beyond 0.000001 in size, which includes
                                    ' points on an edge, rejects the candidate ear.
                                    ang = Calc3dAngle(a(3).x, a(3).y, .x, .y, a(1).x, a(1).y)
                                    For trian = 1 To 2
                                        ang += Calc3dAngle(a(trian).x, a(trian).y, .x, .y, a(trian + 1).x, a(trian + 1).y)
                                    Next
                                End With
                                If Math.Abs(ang) > 0.000001 Then
                                    f = False
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    ' dad is the middle vertex to cut off and dadr the one after it, each wrapped
                    ' back to 1 past the end of the list.
                    If f = True Then
                        dad = pc + 1
                        If dad > m_NumCopyPoints Then dad = 1
                        dadr = dad + 1
                        If dadr > m_NumCopyPoints Then dadr = 1
                        Exit For
                    End If
                Next
                ' The ear is stored as dadr, dad, pc, the reverse of the counter-clockwise walk,
                ' so output triangles turn clockwise in plan.
                m_NumTriangles += 1
                With m_Triangles(m_NumTriangles)
                    .Pt1 = m_CopyPoints(dadr)
                    .Pt2 = m_CopyPoints(dad)
                    .Pt3 = m_CopyPoints(pc)
                End With
                ' The list is compacted without the removed vertex, and the wrap slots are
                ' refreshed after the count drops.
                oldc = 0
                For i = 1 To m_NumCopyPoints
                    If i <> dad Then
                        oldc += 1
                        m_CopyPoints(oldc) = m_CopyPoints(i)
                    End If
                Next
                m_NumCopyPoints -= 1
                m_CopyPoints(m_NumCopyPoints + 1) = m_CopyPoints(1)
                m_CopyPoints(m_NumCopyPoints + 2) = m_CopyPoints(2)

            End While
            ' The last three points form the final triangle, again stored in reverse order.
            m_NumTriangles += 1
            With m_Triangles(m_NumTriangles)
                .Pt1 = m_CopyPoints(3)
                .Pt2 = m_CopyPoints(2)
                .Pt3 = m_CopyPoints(1)
            End With

            ' The same empty-list convention as the other appenders: growing by three vertices per
            ' triangle, or sizing exactly when the upper bound is 0.
            g = UBound(ThisTriangleList)
            If g > 0 Then
                ReDim Preserve ThisTriangleList(g + (m_NumTriangles * 3))
                g += 1
            Else
                ReDim Preserve ThisTriangleList((m_NumTriangles * 3) - 1)
            End If


            For n = 1 To m_NumTriangles
                With m_Triangles(n)
                    ThisTriangleList((g + ((n - 1) * 3))).x = .Pt1.x
                    ThisTriangleList((g + ((n - 1) * 3))).y = .Pt1.y
                    ThisTriangleList((g + ((n - 1) * 3))).z = .Pt1.z
                    ThisTriangleList((g + ((n - 1) * 3))).c = TheColor

                    ThisTriangleList((g + ((n - 1) * 3) + 1)).x = .Pt2.x
                    ThisTriangleList((g + ((n - 1) * 3) + 1)).y = .Pt2.y
                    ThisTriangleList((g + ((n - 1) * 3) + 1)).z = .Pt2.z
                    ThisTriangleList((g + ((n - 1) * 3) + 1)).c = TheColor

                    ThisTriangleList((g + ((n - 1) * 3) + 2)).x = .Pt3.x
                    ThisTriangleList((g + ((n - 1) * 3) + 2)).y = .Pt3.y
                    ThisTriangleList((g + ((n - 1) * 3) + 2)).z = .Pt3.z
                    ThisTriangleList((g + ((n - 1) * 3) + 2)).c = TheColor

                End With
            Next
        ElseIf m > 2 Then 'just make triangles from parts
            ' The fan path uses every element, including the last. The shoelace sum here omits the
            ' /2, but only its sign is used.
            Dim area = 0.0
            For i = 0 To thepolygon.Length - 1
                Dim p1 As New System.Drawing.PointF(thepolygon(i).x, thepolygon(i).y)
                Dim p2 As New System.Drawing.PointF(thepolygon((i + 1) Mod thepolygon.Length).x, thepolygon((i + 1) Mod thepolygon.Length).y)
                area += (p2.X - p1.X) * (p2.Y + p1.Y)
            Next
            ' A negative sum means counter-clockwise, so the points are reversed. The array is
            ' passed ByVal but arrays are reference types, so the caller's array is reordered too.
            ' After this the fan triangles turn clockwise, as in the ear-clipping path.
            If area < 0.0 Then
                m_NumPoints = thepolygon.Length
                ReDim m_Points(m_NumPoints)
                For i = 0 To m_NumPoints - 1
                    m_Points(i).x = thepolygon(i).x
                    m_Points(i).y = thepolygon(i).y
                    m_Points(i).z = thepolygon(i).z
                Next
                m_NumPoints -= 1
                For i = 0 To m_NumPoints
                    thepolygon(m_NumPoints - i).x = m_Points(i).x
                    thepolygon(m_NumPoints - i).y = m_Points(i).y
                    thepolygon(m_NumPoints - i).z = m_Points(i).z
                Next
            End If

            ' A polygon with upper bound m gives m-1 fan triangles; a quad (bound 3) adds 2
            ' triangles, or 6 vertices.
            g = UBound(ThisTriangleList)
            If g > 0 Then
                ReDim Preserve ThisTriangleList(g + ((UBound(thepolygon) - 1) * 3))
                g += 1
            Else
                ReDim Preserve ThisTriangleList(((UBound(thepolygon) - 1) * 3) - 1)
            End If

            ' Each triangle is (i+1, i+2, 0), fanning out from point 0.
            For i = 0 To UBound(thepolygon) - 2
                ThisTriangleList((i * 3) + g).x = thepolygon(i + 1).x
                ThisTriangleList((i * 3) + g).y = thepolygon(i + 1).y
                ThisTriangleList((i * 3) + g).z = thepolygon(i + 1).z
                ThisTriangleList((i * 3) + g).c = TheColor

                ThisTriangleList((i * 3) + g + 1).x = thepolygon(i + 2).x
                ThisTriangleList((i * 3) + g + 1).y = thepolygon(i + 2).y
                ThisTriangleList((i * 3) + g + 1).z = thepolygon(i + 2).z
                ThisTriangleList((i * 3) + g + 1).c = TheColor

                ThisTriangleList((i * 3) + g + 2).x = thepolygon(0).x
                ThisTriangleList((i * 3) + g + 2).y = thepolygon(0).y
                ThisTriangleList((i * 3) + g + 2).z = thepolygon(0).z
                ThisTriangleList((i * 3) + g + 2).c = TheColor

            Next
        End If
    End Sub

    ''' <summary>
    ''' Signed angle at B from BA to BC, in the range -π to π. The magnitude is atan(|cross/dot|),
    ''' turned obtuse when the dot product is negative, and the sign follows the cross product.
    ''' Examples: A=(1,0), B=(0,0), C=(0,1) gives +π/2; C=(-1,1) gives +3π/4; C=(-1,0) gives π.
    ''' </summary>
    Function Calc3dAngle(ByVal Ax As Double, ByVal Ay As Double, ByVal Bx As Double, ByVal By As Double, ByVal Cx As Double, ByVal Cy As Double) As Double
        Dim adotb As Double
        Dim x1, y1, x2, y2 As Double
        Dim ang, cross As Double
        x1 = Ax - Bx : y1 = Ay - By
        x2 = Cx - Bx : y2 = Cy - By
        adotb = x1 * x2 + y1 * y2 'dot product of a,b
        cross = (x1 * y2) - (y1 * x2) 'cross product of a,b
        ' A dot product below 0.0001 in size is treated as a right angle, which avoids dividing by
        ' a near-zero dot.
        If Math.Abs(adotb) < 0.0001 Then
            ang = Math.PI / 2
        Else
            ang = Math.Abs(Math.Atan(cross / adotb))
        End If
        If adotb < 0 Then ang = Math.PI - ang
        If cross < 0 Then ang = -ang
        Return ang
    End Function

    ''' <summary>
    ''' Appends one segment as two vertices of the same color. With an upper bound of 0 the list
    ''' counts as empty and becomes 0..1, overwriting element 0; otherwise it grows by 2 past the
    ''' old bound.
    ''' </summary>
    Private Sub AddToLineList(ByRef ThisLineList() As point3dC, ByVal thecolor As Integer, ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single)
        Dim n As Integer
        n = UBound(ThisLineList)
        If n > 0 Then
            ReDim Preserve ThisLineList(n + 2)
            n += 1
        Else
            ReDim Preserve ThisLineList(1)
        End If
        ThisLineList(n).x = x1
        ThisLineList(n).y = y1
        ThisLineList(n).z = z1
        ThisLineList(n).c = thecolor

        ThisLineList(n + 1).x = x2
        ThisLineList(n + 1).y = y2
        ThisLineList(n + 1).z = z2
        ThisLineList(n + 1).c = thecolor
    End Sub

    ''' <summary>
    ''' Builds the point list of an object's two offset edges, lowered by a tenth of the style
    ''' Offset. The first half of the points is one edge and the second half the other, both running
    ''' the same way. MakeSingleObjectTriangles depends on that layout when it pairs points into a
    ''' strip or slope sections.
    ''' </summary>
    Private Sub MakeEmbankmentPolygon(ByVal thisObject As ObjectType, ByVal thisDrawingIndex As Integer, ByRef thepolygon() As point3d, ByVal DrawTerrain As Integer)
        Dim spacing As Single
        Dim zslope, zst, startangz, startang, endang, ang, ddx, ddy As Double
        Dim sweep As Integer
        Dim distage As Integer
        Dim lowervalue As Single
        Dim difference As Single
        Dim onestart, twostart As Single
        Dim spiralslope As Single
        Dim back As ObjectType
        Dim front As ObjectType
        Dim spacer, oc As Double
        Dim SpiralPointer As Integer
        Dim stage As Integer
        Dim bbx, bby As Single
        Dim aa As Double

        spacing = 0.05
        ' aa is the arc step in radians, 0.05·View3d.Max/radius clamped to 0.01–0.05. Example:
        ' View3d.Max=100 with radius 1000 gives 0.005, raised to 0.01; radius 50 gives 0.1, cut to
        ' 0.05.
        aa = CSng(0.05 * View3d.Max / thisObject.radius)
        If aa < 0.01 Then aa = 0.01
        If aa > spacing Then aa = spacing

        lowervalue = -Drawings(thisDrawingIndex).StyleArray(thisObject.Style).Offset / 10

        ' Offset distance: FillType 4 uses half of StyleWidth when DrawTerrain is 0 and four times
        ' Offset otherwise. Other fill types use 0.01 for StyleSolidType 2 and half of StyleWidth
        ' otherwise.
        Select Case Drawings(thisDrawingIndex).StyleArray(thisObject.Style).FillType
            Case 4 'embankment
                If DrawTerrain = 0 Then
                    difference = Drawings(thisDrawingIndex).StyleArray(thisObject.Style).StyleWidth / 2
                Else
                    difference = Drawings(thisDrawingIndex).StyleArray(thisObject.Style).Offset * 4
                End If
            Case Else
                If Drawings(thisDrawingIndex).StyleArray(thisObject.Style).StyleSolidType = 2 Then 'line
                    difference = 0.01
                Else
                    difference = Drawings(thisDrawingIndex).StyleArray(thisObject.Style).StyleWidth / 2
                End If
        End Select

        OffsetObject(thisObject, difference, back, front)
        Select Case thisObject.kc
            Case 1
                ReDim thepolygon(3)
                thepolygon(0).x = back.x1
                thepolygon(0).y = back.y1
                thepolygon(0).z = back.z1 + lowervalue

                thepolygon(1).x = back.x2
                thepolygon(1).y = back.y2
                thepolygon(1).z = back.z2 + lowervalue

                thepolygon(2).x = front.x1
                thepolygon(2).y = front.y1
                thepolygon(2).z = front.z1 + lowervalue

                thepolygon(3).x = front.x2
                thepolygon(3).y = front.y2
                thepolygon(3).z = front.z2 + lowervalue

                ' If both back ends coincide and also match front x1 in plan, both front points
                ' are moved by difference in x and y, so the four points are not all the same.
                If thepolygon(0).x = thepolygon(1).x Then
                    If thepolygon(0).y = thepolygon(1).y Then
                        If (thepolygon(0).x = thepolygon(2).x) And (thepolygon(0).y = thepolygon(2).y) Then
                            thepolygon(2).x += difference
                            thepolygon(2).y += difference
                            thepolygon(3).x += difference
                            thepolygon(3).y += difference
                        End If

                    End If
                End If
            Case 2 'arc
                If thisObject.betapc = 0 And thisObject.betapt = CSng(Math.PI * 2) Then 'circle
                    startang = thisObject.betapc
                    endang = thisObject.betapt
                    zslope = (thisObject.z1 - thisObject.z2) / (startang - endang)
                    startangz = thisObject.z1
                Else
                    startang = thisObject.betapt
                    endang = thisObject.betapc
                    If startang > endang Then endang += CSng(Math.PI * 2)
                    zslope = (thisObject.z2 - thisObject.z1) / (startang - endang)
                    startangz = thisObject.z2
                End If

                ' The front edge is sampled from startang in aa steps, then the exact endang point
                ' is added.
                For ang = startang To endang Step aa

                    ReDim Preserve thepolygon(distage)
                    thepolygon(distage).x = CheckZero(front.radius * Math.Cos(ang) + front.x3)
                    thepolygon(distage).y = CheckZero(front.radius * Math.Sin(ang) + front.y3)
                    thepolygon(distage).z = startangz + (ang - startang) * zslope + lowervalue
                    distage += 1
                Next
                ReDim Preserve thepolygon(distage)
                thepolygon(distage).x = CheckZero(front.radius * Math.Cos(endang) + front.x3)
                thepolygon(distage).y = CheckZero(front.radius * Math.Sin(endang) + front.y3)
                thepolygon(distage).z = startangz + (endang - startang) * zslope + lowervalue
                distage += 1
                ' The back edge uses the same angles and direction as the front edge, keeping the
                ' two-halves layout. Its closing point takes z1 plus lowervalue as its height.
                For ang = startang To endang Step aa
                    ReDim Preserve thepolygon(distage)
                    thepolygon(distage).x = CheckZero(back.radius * Math.Cos(ang) + back.x3)
                    thepolygon(distage).y = CheckZero(back.radius * Math.Sin(ang) + back.y3)
                    thepolygon(distage).z = startangz + (ang - startang) * zslope + lowervalue
                    distage += 1
                Next
                ReDim Preserve thepolygon(distage)
                thepolygon(distage).x = CheckZero(back.radius * Math.Cos(endang) + back.x3)
                thepolygon(distage).y = CheckZero(back.radius * Math.Sin(endang) + back.y3)
                thepolygon(distage).z = CSng(thisObject.z1 + lowervalue)
            Case 3 'spiral
                ReDim thepolygon(1)

                ' The spiral step is 1% of View3d.Max. Distances are converted to the spiral
                ' parameter as y3·s²/x3², as in Make3dObjectPolygon, and each edge stops once
                ' stage passes 5000.
                spacing = CSng(0.01 * View3d.Max)
                SpiralPointer = 5000
                ddx = CheckZero(thisObject.x2 - thisObject.x2)
                ddy = CheckZero(thisObject.y2 - thisObject.y2)

                onestart = CSng(Math.Sqrt(ddx * ddx) + ddy * ddy)
                ddx = CheckZero(thisObject.x2 - thisObject.x1)
                ddy = CheckZero(thisObject.y2 - thisObject.y1)

                twostart = CSng(Math.Sqrt(ddx * ddx) + ddy * ddy)
                If twostart > onestart Then
                    startang = zst : endang = thisObject.x3 : sweep = 1
                Else
                    startang = thisObject.x3 : endang = zst : sweep = -1
                End If
                spiralslope = (thisObject.z1 - thisObject.z2) / thisObject.x3
                stage = -1
                For spacer = startang To endang Step spacing * sweep
                    oc = front.y3 * (spacer * spacer / (front.x3 * front.x3))  'convert to y3 plies
                    CalcSpiralPoint(front.x2, front.y2, front.x3, front.y3, front.z3, CSng(oc), bbx, bby)
                    stage += 1
                    ReDim Preserve thepolygon(stage)
                    thepolygon(stage).x = CheckZero(bbx)
                    thepolygon(stage).y = CheckZero(bby)
                    thepolygon(stage).z = CSng(front.z2 + spiralslope * spacer + lowervalue)
                    If stage > SpiralPointer Then Exit For
                Next
                stage += 1
                ReDim Preserve thepolygon(stage)
                thepolygon(stage).x = front.x1
                thepolygon(stage).y = front.y1
                thepolygon(stage).z = front.z1 + lowervalue

                For spacer = startang To endang Step spacing * sweep
                    oc = back.y3 * (spacer * spacer / (back.x3 * back.x3))  'convert to y3 plies

                    CalcSpiralPoint(back.x2, back.y2, back.x3, back.y3, back.z3, CSng(oc), bbx, bby)

                    stage += 1
                    ReDim Preserve thepolygon(stage)
                    thepolygon(stage).x = CheckZero(bbx)
                    thepolygon(stage).y = CheckZero(bby)
                    thepolygon(stage).z = CSng(back.z2 + spiralslope * spacer + lowervalue)
                    If stage > SpiralPointer Then Exit For
                Next
                stage += 1
                ReDim Preserve thepolygon(stage)
                thepolygon(stage).x = back.x1
                thepolygon(stage).y = back.y1
                thepolygon(stage).z = back.z1 + lowervalue
        End Select

    End Sub

    ''' <summary>
    ''' Emits one object's 3D geometry according to the style's StyleSolidType. Type 1 builds square
    ''' tubes with AddLineToTrianglesList, type 2 adds thin segments to ThisLineList, and other
    ''' types fill the MakeEmbankmentPolygon outline as a triangle strip at the end. DrawTerrain
    ''' gates output: below 2 allows wire geometry, above 0 allows terrain output, so 0, 1 and 2
    ''' mean wires only, both, and terrain only.
    ''' </summary>
    Private Sub MakeSingleObjectTriangles(ByVal ThisObject As ObjectType, ByRef ThisTriangleList() As point3dC, ByRef ThisLineList() As point3dC, ByVal ThisDrawingIndex As Integer, ByVal DrawTerrain As Integer)
        'single lines, arcs, and circles are drawn with triangles all the time
        Dim thepolygon(0) As point3d
        Dim bx2, bx3, by2, by3, bz2 As Single
        Dim stageto As Single
        Dim c, i, e1, e2, ti, ii As Integer
        Dim obj1, obj2 As ObjectType
        Dim pol() As point3d
        Dim s, v, w As Integer
        Dim xa, ya, za, zb, c1, c2, c3 As Single
        Dim startang, endang, zslope, startangz, ang, aa, spacing, width, height As Single
        Dim difference As Single
        Dim fdist As Integer
        Dim dadval, badj, onelinelevel As Double
        Dim oldtopt, midway, jumper, littlestep, ypoints, newr, shadein1, shadein2 As Integer
        Dim recpol() As point3d
        Dim tx1, ty1, tz1, tx2, ty2, tz2, tc1, tc2, tc3, tc4, tc5, tc6 As Double
        Dim dw1, dw2, len1, len2, mult, dx1, dy1, dx2, dy2 As Double

        ' With onerrflag set, errors anywhere below are skipped and execution continues with the
        ' next statement.
        If onerrflag Then On Error Resume Next

        c = Drawings(ThisDrawingIndex).LayerArray(ThisObject.layer).layercolor
        Dim bc As Boolean = Drawings(ThisDrawingIndex).Screen3d(ThisObject.layer).Wires

        ' aa is computed only for kc above 1, so lines never divide by radius. It is
        ' 0.004·View3d.Max/radius clamped to 0.01–0.05; View3d.Max=1000 with radius 100 gives
        ' 0.04.
        If ThisObject.kc > 1 Then
            spacing = 0.05
            aa = CSng(0.004 * View3d.Max / ThisObject.radius)
            If aa < 0.01 Then aa = 0.01
            If aa > spacing Then aa = spacing
        End If
        Dim offsetdistance As Single
        ' A two-hundredth of the style Offset lifts arc and spiral heights; the terrain branch
        ' below reuses and later replaces this value.
        offsetdistance = CSng(Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).Offset / 200)
        Dim TopFilled As Boolean

        Select Case Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).StyleSolidType
            Case 1 'none
                ' TopFilled True for types 1 and 2 skips the strip fill at the end; only the Case
                ' Else outline is filled there.
                TopFilled = True
                width = Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).StyleWidth
                height = Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).StyleHeight
                Select Case ThisObject.kc
                    Case 1
                        ' Every tube and line below also needs the layer's Wires flag, read into
                        ' bc.
                        If bc = True And DrawTerrain < 2 Then
                            AddLineToTrianglesList(ThisTriangleList, c, ThisObject.x1, ThisObject.y1, ThisObject.z1, ThisObject.x2, ThisObject.y2, ThisObject.z2, width, height)
                        End If
                    Case 2
                        If ThisObject.betapc = 0 And ThisObject.betapt = CSng(Math.PI * 2) Then 'circle
                            startang = ThisObject.betapc
                            endang = ThisObject.betapt
                            zslope = (ThisObject.z1 - ThisObject.z2) / (startang - endang)
                            startangz = ThisObject.z1 + offsetdistance
                        Else
                            startang = ThisObject.betapt
                            endang = ThisObject.betapc
                            If startang > endang Then endang += CSng(Math.PI * 2)
                            zslope = (ThisObject.z2 - ThisObject.z1) / (startang - endang)
                            startangz = ThisObject.z2 + offsetdistance
                        End If
                        ' Each arc sample is joined to the previous one by a tube. The tube's
                        ' start is pushed a seventh of the step past the new sample, so
                        ' consecutive tubes overlap at the joints. The first tube starts at the
                        ' object's x2 end, and thepolygon keeps the samples for the terrain pass.
                        xa = ThisObject.x2
                        ya = ThisObject.y2
                        za = ThisObject.z2
                        For ang = startang To endang Step aa
                            bx3 = CheckZero(ThisObject.radius * Math.Cos(ang) + ThisObject.x3)
                            by3 = CheckZero(ThisObject.radius * Math.Sin(ang) + ThisObject.y3)
                            zb = startangz + (ang - startang) * zslope
                            c1 = (bx3 - xa) / 7
                            c2 = (by3 - ya) / 7
                            c3 = (zb - za) / 7
                            If bc = True And DrawTerrain < 2 Then
                                AddLineToTrianglesList(ThisTriangleList, c, bx3 + c1, by3 + c2, zb + c3, xa, ya, za, width, height)
                            End If
                            ReDim Preserve thepolygon(ti)
                            thepolygon(ti).x = bx3
                            thepolygon(ti).y = by3
                            thepolygon(ti).z = zb

                            ti += 1

                            xa = bx3
                            ya = by3
                            za = zb
                        Next
                        ' The closing tube ends exactly at endang, with no overlap extension.
                        bx3 = CheckZero(ThisObject.radius * Math.Cos(endang) + ThisObject.x3)
                        by3 = CheckZero(ThisObject.radius * Math.Sin(endang) + ThisObject.y3)
                        zb = startangz + (endang - startang) * zslope
                        c1 = 0
                        c2 = 0
                        c3 = 0
                        If bc = True And DrawTerrain < 2 Then
                            AddLineToTrianglesList(ThisTriangleList, c, bx3 + c1, by3 + c2, zb + c3, xa, ya, za, width, height)
                        End If

                    Case 3
                        ReDim thepolygon(1)
                        xa = ThisObject.x2
                        ya = ThisObject.y2
                        za = ThisObject.z2
                        aa = CSng(Math.Sign(ThisObject.y3) * 0.01)
                        startang = 0 : endang = ThisObject.y3 'is negative if both negative
                        ' The step takes the sign of y3, so negative y3 walks downward. z rises
                        ' from z2 at 0 to z1 at |y3|. Example: z2=0, z1=5, y3=-0.5 gives
                        ' zslope=10, so ang=-0.25 gives z=2.5 plus offsetdistance. Tubes here
                        ' overlap by a ninth of the step.
                        zslope = (ThisObject.z1 - ThisObject.z2) / Math.Abs(ThisObject.y3)
                        For ang = startang To endang Step aa
                            ReDim Preserve thepolygon(ti)
                            CalcSpiralPoint(ThisObject.x2, ThisObject.y2, ThisObject.x3, ThisObject.y3, ThisObject.z3, ang, bx3, by3)
                            zb = ThisObject.z2 + Math.Abs(ang) * zslope + offsetdistance
                            ti += 1
                            c1 = (bx3 - xa) / 9
                            c2 = (by3 - ya) / 9
                            c3 = (zb - za) / 9
                            If bc = True And DrawTerrain < 2 Then
                                AddLineToTrianglesList(ThisTriangleList, c, bx3 + c1, by3 + c2, zb + c3, xa, ya, za, width, height)
                            End If
                            xa = bx3
                            ya = by3
                            za = zb
                            ReDim Preserve thepolygon(e1)
                            thepolygon(e1).x = bx3
                            thepolygon(e1).y = by3
                            thepolygon(e1).z = zb
                            e1 += 1
                        Next
                End Select
            Case 2 'line
                TopFilled = True
                Select Case ThisObject.kc
                    Case 1
                        ' Type 2 lines go to ThisLineList as plain two-vertex segments rather than
                        ' triangles.
                        If bc = True And DrawTerrain < 2 Then
                            AddToLineList(ThisLineList, c, ThisObject.x1, ThisObject.y1, ThisObject.z1, ThisObject.x2, ThisObject.y2, ThisObject.z2)
                        End If

                    Case 2
                        If ThisObject.betapc = 0 And ThisObject.betapt = CSng(Math.PI * 2) Then
                            'circle
                            startang = ThisObject.betapc
                            endang = ThisObject.betapt
                            zslope = (ThisObject.z1 - ThisObject.z2) / (startang - endang)
                            startangz = ThisObject.z1 + offsetdistance
                        Else 'arc
                            startang = ThisObject.betapt
                            endang = ThisObject.betapc
                            If startang > endang Then endang += CSng(Math.PI * 2)
                            zslope = (ThisObject.z2 - ThisObject.z1) / (startang - endang)
                            startangz = ThisObject.z2 + offsetdistance
                        End If
                        ' The chain starts at the object's x2 end; each sample is linked to the
                        ' previous one, and the last sample is linked to the x1 end.
                        bx2 = ThisObject.x2 : by2 = ThisObject.y2 : bz2 = ThisObject.z2
                        thepolygon(0).x = bx2
                        thepolygon(0).y = by2
                        thepolygon(0).z = bz2
                        For ang = startang To endang Step aa
                            bx3 = CheckZero(ThisObject.radius * Math.Cos(ang) + ThisObject.x3)
                            by3 = CheckZero(ThisObject.radius * Math.Sin(ang) + ThisObject.y3)
                            zb = startangz + (ang - startang) * zslope + offsetdistance
                            If bc = True And DrawTerrain < 2 Then
                                AddToLineList(ThisLineList, c, bx3, by3, zb, bx2, by2, bz2)
                            End If
                            i = i + 1
                            ReDim Preserve thepolygon(i)
                            thepolygon(i).x = bx3
                            thepolygon(i).y = by3
                            thepolygon(i).z = zb
                            bx2 = bx3 : by2 = by3
                            bz2 = zb
                        Next
                        If bc = True And DrawTerrain < 2 Then
                            AddToLineList(ThisLineList, c, bx2, by2, bz2, ThisObject.x1, ThisObject.y1, ThisObject.z1)
                        End If
                        ReDim Preserve thepolygon(i + 1)
                        thepolygon(i + 1).x = bx2
                        thepolygon(i + 1).y = by2
                        thepolygon(i + 1).z = bz2
                    Case 3
                        ' The spiral is stepped 0.01 in parameter toward y3, with the same z rule
                        ' as the type 1 spiral.
                        aa = CSng(Math.Sign(ThisObject.y3) * 0.01)
                        startang = 0 : endang = ThisObject.y3 'is negative if both negative
                        zslope = (ThisObject.z1 - ThisObject.z2) / Math.Abs(ThisObject.y3)
                        bx2 = ThisObject.x2 : by2 = ThisObject.y2 : bz2 = ThisObject.z2
                        thepolygon(0).x = bx2
                        thepolygon(0).y = by2
                        thepolygon(0).z = bz2
                        For ang = startang To endang Step aa
                            CalcSpiralPoint(ThisObject.x2, ThisObject.y2, ThisObject.x3, ThisObject.y3, ThisObject.z3, ang, bx3, by3)
                            zb = ThisObject.z2 + Math.Abs(ang) * zslope + offsetdistance
                            If bc = True And DrawTerrain < 2 Then
                                AddToLineList(ThisLineList, c, bx3, by3, zb, bx2, by2, bz2)
                            End If
                            i = i + 1
                            ReDim Preserve thepolygon(i)
                            thepolygon(i).x = bx3
                            thepolygon(i).y = by3
                            thepolygon(i).z = zb
                            bx2 = bx3 : by2 = by3
                            bz2 = zb
                        Next
                        If bc = True And DrawTerrain < 2 Then
                            AddToLineList(ThisLineList, c, bx3, by3, zb, ThisObject.x1, ThisObject.y1, ThisObject.z1)
                        End If
                        ReDim Preserve thepolygon(i + 1)
                        thepolygon(i + 1).x = bx2
                        thepolygon(i + 1).y = by2
                        thepolygon(i + 1).z = bz2
                End Select

            Case Else
                ' Other solid types get the two-edge outline built with DrawTerrain 0, so FillType
                ' 4 uses half of StyleWidth as its offset.
                MakeEmbankmentPolygon(ThisObject, ThisDrawingIndex, thepolygon, 0)
        End Select

        ' Terrain output needs TerrainCheck on and at least one end at or above BaseElevation.
        If Drawings(ThisDrawingIndex).DrawScreen.TerrainCheck = True Then
            If ThisObject.z1 >= BaseElevation Or ThisObject.z2 >= BaseElevation Then
                ' A positive Reserved3 builds side slopes; zero or less raises terrain3d instead.
                ' Reserved3 picks the horizontal run per unit of height: 2 gives 0.5, 3 gives 1, 4
                ' gives 2, and any other positive value gives 0.01.
                If CInt(Drawings(ThisDrawingIndex).DrawScreen.Reserved3) > 0 Then
                    If DrawTerrain > 0 Then
                        If Drawings(ThisDrawingIndex).Screen3d(ThisObject.layer).Terrain = True Then
                            ReDim pol(0)
                            MakeEmbankmentPolygon(ThisObject, ThisDrawingIndex, pol, 2)
                            Select Case CInt(Drawings(ThisDrawingIndex).DrawScreen.Reserved3)
                                Case 2
                                    dadval = 0.5
                                Case 3
                                    dadval = 1.0
                                Case 4
                                    dadval = 2.0
                                Case Else
                                    dadval = 0.01
                            End Select

                            ' badj is the slope foot height, BaseElevation lowered by Offset/200.
                            ' The color range falls back to maxz3d and then to 1 so it is never 0.
                            badj = BaseElevation - offsetdistance
                            onelinelevel = (maxz3d - badj)
                            If onelinelevel = 0 Then onelinelevel = maxz3d
                            If onelinelevel = 0 Then onelinelevel = 1

                            ' pol holds one edge in its first half and the other in its second.
                            ' Sections need at least three points. recpol puts one edge at indexes
                            ' from 0 and the other from littlestep.
                            ti = pol.Length
                            If ti > 2 Then
                                oldtopt = UBound(ThisTriangleList)
                                e1 = CInt(Math.Ceiling(ti / 2))
                                ReDim recpol(e1 * 2)
                                ' Long edges are thinned to every sixth point. Example: 40 points
                                ' give e1=20, midway=20 and littlestep=5; points 0, 6, 12, 18 plus
                                ' 19 go to recpol 0–4, and 20, 26, 32, 38 plus 39 go to recpol
                                ' 5–9, so e1 becomes 5.
                                If ti > 12 Then jumper = 6 Else jumper = 1
                                midway = CInt(ti / 2)
                                littlestep = CInt(Math.Ceiling(e1 / jumper) + 1)

                                If ThisObject.kc > 1 Then
                                    e2 = 0
                                    For ii = 0 To e1 - 1 Step jumper
                                        recpol(e2) = pol(ii)
                                        recpol(e2 + littlestep) = pol(ii + midway)
                                        e2 += 1
                                    Next
                                    If jumper = 1 Then
                                        e1 = e2
                                    Else
                                        recpol(e2) = pol(e1 - 1)
                                        recpol(e2 + littlestep) = pol(ti - 1)
                                        e1 = e2 + 1
                                    End If

                                    ReDim Preserve recpol(e1 * 2)
                                Else
                                    ' A line outline has exactly four points, two per edge, so
                                    ' recpol is pol itself with littlestep 2.
                                    ReDim Preserve recpol(3)
                                    recpol(0) = pol(0)
                                    recpol(1) = pol(1)
                                    recpol(2) = pol(2)
                                    recpol(3) = pol(3)
                                    e1 = 2
                                    littlestep = 2
                                End If
                                ypoints = 18
                                '18 points are needed per section
                                If oldtopt > 0 Then
                                    ReDim Preserve ThisTriangleList(oldtopt + (e1 * ypoints))
                                    oldtopt += 1
                                Else
                                    ReDim Preserve ThisTriangleList((e1 * ypoints) - 1)
                                End If

                                ' Each section joins recpol(ii) and recpol(ii+1) on one edge with
                                ' the matching pair from littlestep on the other, giving 18
                                ' vertices per section.
                                For ii = 0 To e1 - 2
                                    newr = (ii * ypoints) + oldtopt

                                    If ii < littlestep + ii + 1 Then
                                        tx1 = recpol(ii).x
                                        ty1 = recpol(ii).y
                                        tz1 = recpol(ii).z - offsetdistance
                                        tx2 = recpol(ii + 1).x
                                        ty2 = recpol(ii + 1).y
                                        tz2 = recpol(ii + 1).z - offsetdistance
                                        tc1 = recpol(littlestep + ii + 0).x
                                        tc2 = recpol(littlestep + ii + 0).y
                                        tc3 = recpol(littlestep + ii + 0).z - offsetdistance
                                        tc4 = recpol(littlestep + ii + 1).x
                                        tc5 = recpol(littlestep + ii + 1).y
                                        tc6 = recpol(littlestep + ii + 1).z - offsetdistance
                                        ' Each rim point gets a horizontal run pointing away from
                                        ' the opposite edge, dadval × (z - badj) long, so the
                                        ' slopes fall outward from both edges to badj. Example: a
                                        ' point 3 above badj with dadval 2 reaches the foot 6
                                        ' units out.
                                        dw1 = tx1 - tc1 : dw2 = ty1 - tc2
                                        len1 = Math.Sqrt((dw1 * dw1 + dw2 * dw2))
                                        len2 = (dadval * (tz1 - badj))
                                        mult = len2 / len1
                                        dx1 = mult * dw1 : dy1 = mult * dw2

                                        dw1 = tx2 - tc4 : dw2 = ty2 - tc5
                                        len1 = Math.Sqrt((dw1 * dw1 + dw2 * dw2))
                                        len2 = dadval * (tz2 - badj)
                                        mult = len2 / len1
                                        dx2 = mult * dw1 : dy2 = mult * dw2

                                        'C's are on rim
                                        shadein1 = CInt(GetEmbankmentColor(onelinelevel, tz1, badj))
                                        shadein2 = CInt(GetEmbankmentColor(onelinelevel, tz2, badj))
                                        ' Vertices 0–5 are the outer slope below the first edge,
                                        ' each rim point joined to its foot at badj.
                                        With ThisTriangleList(newr)
                                            .x = tx1 + dx1
                                            .y = ty1 + dy1
                                            .z = badj
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 1)
                                            .x = tx1
                                            .y = ty1
                                            .z = tz1
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 2)
                                            .x = tx2
                                            .y = ty2
                                            .z = tz2
                                            .c = shadein1
                                        End With

                                        With ThisTriangleList(newr + 3)
                                            .x = tx1 + dx1
                                            .y = ty1 + dy1
                                            .z = badj
                                            .c = shadein2
                                        End With
                                        With ThisTriangleList(newr + 4)
                                            .x = tx2
                                            .y = ty2
                                            .z = tz2
                                            .c = shadein2
                                        End With
                                        With ThisTriangleList(newr + 5)
                                            .x = tx2 + dx2
                                            .y = ty2 + dy2
                                            .z = badj
                                            .c = shadein2
                                        End With
                                        ' Vertices 6–11 are the slope below the second edge, whose
                                        ' feet are offset by the negated runs so they also face
                                        ' outward.
                                        With ThisTriangleList(newr + 6)
                                            .x = tc1
                                            .y = tc2
                                            .z = tc3
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 7)
                                            .x = tc1 - dx1
                                            .y = tc2 - dy1
                                            .z = badj
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 8)
                                            .x = tc4
                                            .y = tc5
                                            .z = tc6
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 9)
                                            .x = tc1 - dx1
                                            .y = tc2 - dy1
                                            .z = badj
                                            .c = shadein2
                                        End With
                                        With ThisTriangleList(newr + 10)
                                            .x = tc4 - dx2
                                            .y = tc5 - dy2
                                            .z = badj
                                            .c = shadein2
                                        End With
                                        With ThisTriangleList(newr + 11)
                                            .x = tc4
                                            .y = tc5
                                            .z = tc6
                                            .c = shadein2
                                        End With

                                        ' Vertices 12–17 are the top between the two rim edges.
                                        With ThisTriangleList(newr + 12)
                                            .x = (tx1)
                                            .y = (ty1)
                                            .z = (tz1)
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 13)
                                            .x = (tc1)
                                            .y = (tc2)
                                            .z = (tc3)
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 14)
                                            .x = (tc4)
                                            .y = (tc5)
                                            .z = (tc6)
                                            .c = shadein1
                                        End With

                                        With ThisTriangleList(newr + 15)
                                            .x = (tx1)
                                            .y = (ty1)
                                            .z = tz1
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 16)
                                            .x = (tc4)
                                            .y = (tc5)
                                            .z = tc6
                                            .c = shadein1
                                        End With
                                        With ThisTriangleList(newr + 17)
                                            .x = (tx2)
                                            .y = (ty2)
                                            .z = (tz2)
                                            .c = shadein1
                                        End With
                                    End If
                                Next
                            End If
                        End If
                    End If
                Else
                    ' Without side slopes, terrain3d is raised along the object's footprint. The
                    ' offset for FillType 4 is Offset/5, otherwise half of StyleWidth.
                    If DrawTerrain > 0 Then
                        If Drawings(ThisDrawingIndex).Screen3d(ThisObject.layer).Terrain = True Then
                            fdist = Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).FillType
                            Select Case fdist
                                Case 4
                                    difference = Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).Offset / 5
                                Case Else
                                    difference = Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).StyleWidth / 2
                            End Select
                            ' StyleSolidType 2 uses the object itself for both edges instead of
                            ' offset copies.
                            If Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).StyleSolidType = 2 Then 'line
                                obj1 = ThisObject : obj2 = ThisObject
                            Else
                                OffsetObject(ThisObject, difference, obj1, obj2)
                            End If
                            ' Terrain is lowered by a tenth of Offset, replacing the earlier
                            ' Offset/200 lift.
                            offsetdistance = Drawings(ThisDrawingIndex).StyleArray(ThisObject.Style).Offset / 10
                            If ThisObject.kc = 1 Then
                                Dim stageoa2(2, 1) As Single
                                ' Lines are resampled at one terrain cell's size,
                                ' View3d.Max/TotalTerrainRows; 200 and 100 give a sample every 2
                                ' units. The second edge is copied using the column count w from
                                ' the first call.
                                stageto = View3d.Max / TotalTerrainRows
                                CalcObjectSegments(obj1, stageto, stageoa2, 0, 0)
                                w = UBound(stageoa2, 2)
                                ReDim pol(w * 2 - 1)
                                For v = 0 To w - 1
                                    pol(v).x = stageoa2(0, v + 1)
                                    pol(v).y = stageoa2(1, v + 1)
                                    pol(v).z = stageoa2(2, v + 1) - offsetdistance
                                Next
                                CalcObjectSegments(obj2, stageto, stageoa2, 0, 0)
                                For v = 0 To w - 1
                                    pol(w + v).x = stageoa2(0, v + 1)
                                    pol(w + v).y = stageoa2(1, v + 1)
                                    pol(w + v).z = stageoa2(2, v + 1) - offsetdistance
                                Next

                                FillTerrainArray(pol)
                            Else
                                ' Other kinds reuse thepolygon from above, lowered in place, so
                                ' the strip fill below also sees the lowered points.
                                For v = 0 To UBound(thepolygon)
                                    thepolygon(v).z -= offsetdistance
                                Next
                                FillTerrainArray(thepolygon)
                            End If


                        End If
                    End If
                End If
            End If
        End If

        ' For outlines of three or more points that are not kc 8, the strip pairs point ii of the
        ' first edge with point ii of the second. With 8 points (bound 7, e1=3) the triangles are
        ' 1-4-0, 1-5-4, 2-5-1, 2-6-5, 3-6-2 and 3-7-6, filling the 18 slots added.
        If Drawings(ThisDrawingIndex).Screen3d(ThisObject.layer).Wires = True And DrawTerrain < 2 Then
            i = UBound(thepolygon)
            If i > 1 And TopFilled = False Then
                If ThisObject.kc <> 8 Then
                    s = UBound(ThisTriangleList)
                    If s > 0 Then
                        ReDim Preserve ThisTriangleList(s + 3 * (i - 1))
                        s += 1
                    Else
                        ReDim Preserve ThisTriangleList(((i - 1) * 3) - 1)
                    End If

                    e1 = CInt(Math.Floor(i / 2))
                    For ii = 1 To e1
                        newr = 6 * (ii - 1) + s

                        ThisTriangleList(newr).x = thepolygon(ii).x
                        ThisTriangleList(newr).y = thepolygon(ii).y
                        ThisTriangleList(newr).z = thepolygon(ii).z
                        ThisTriangleList(newr).c = c

                        ThisTriangleList(newr + 1).x = thepolygon(e1 + ii).x : ThisTriangleList(newr + 1).y = thepolygon(e1 + ii).y : ThisTriangleList(newr + 1).z = thepolygon(e1 + ii).z : ThisTriangleList(newr + 1).c = c

                        ThisTriangleList(newr + 2).x = thepolygon(ii - 1).x : ThisTriangleList(newr + 2).y = thepolygon(ii - 1).y : ThisTriangleList(newr + 2).z = thepolygon(ii - 1).z : ThisTriangleList(newr + 2).c = c
                        ThisTriangleList(newr + 3).x = thepolygon(ii).x : ThisTriangleList(newr + 3).y = thepolygon(ii).y : ThisTriangleList(newr + 3).z = thepolygon(ii).z : ThisTriangleList(newr + 3).c = c
                        ThisTriangleList(newr + 4).x = thepolygon(e1 + ii + 1).x : ThisTriangleList(newr + 4).y = thepolygon(e1 + ii + 1).y : ThisTriangleList(newr + 4).z = thepolygon(e1 + ii + 1).z : ThisTriangleList(newr + 4).c = c
                        ThisTriangleList(newr + 5).x = thepolygon(e1 + ii).x : ThisTriangleList(newr + 5).y = thepolygon(e1 + ii).y : ThisTriangleList(newr + 5).z = thepolygon(e1 + ii).z : ThisTriangleList(newr + 5).c = c
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies layer and style records and each layer's Wires and Terrain flags from one drawing to
    ''' another, resizing the target arrays to match the source.
    ''' </summary>
    Public Sub Copy3dSettings(ByVal FromIndex As Integer, ByVal ToIndex As Integer)
        ReDim Drawings(ToIndex).LayerArray(UBound(Drawings(FromIndex).LayerArray))
        ReDim Drawings(ToIndex).StyleArray(UBound(Drawings(FromIndex).StyleArray))
        ReDim Drawings(ToIndex).Screen3d(UBound(Drawings(FromIndex).LayerArray))
        ' The source's Screen3d is resized to its layer count while keeping its contents, so the
        ' loop can read an entry for every layer.
        ReDim Preserve Drawings(FromIndex).Screen3d(UBound(Drawings(FromIndex).LayerArray))
        For i = 0 To UBound(Drawings(FromIndex).LayerArray)
            With Drawings(ToIndex).LayerArray(i)
                Drawings(ToIndex).LayerArray(i) = Drawings(FromIndex).LayerArray(i)
                Drawings(ToIndex).Screen3d(i).Wires = Drawings(FromIndex).Screen3d(i).Wires
                Drawings(ToIndex).Screen3d(i).Terrain = Drawings(FromIndex).Screen3d(i).Terrain
            End With
        Next
        For i = 0 To UBound(Drawings(FromIndex).StyleArray)
            With Drawings(ToIndex).StyleArray(i)
                Drawings(ToIndex).StyleArray(i) = Drawings(FromIndex).StyleArray(i)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Lists layer names in display order in Form3d1.ListBox1, mapping each display position to a
    ''' row through GetLayerRowFromDisplayIndex. It does nothing until Started3d is set.
    ''' </summary>
    Public Sub Setup3dLayers(ByVal DrawingIndex As Integer)
        Dim i As Integer
        If onerrflag Then On Error Resume Next
        If Started3d = False Then Exit Sub

        Form3d1.ListBox1.Items.Clear()
        For isw1 = 0 To UBound(Drawings(DrawingIndex).LayerArray)
            i = GetLayerRowFromDisplayIndex(Drawings(DrawingIndex).LayerArray, isw1)
            Form3d1.ListBox1.Items.Add(Drawings(DrawingIndex).LayerArray(i).layername)
        Next
        Form3d1.ListBox1.Refresh()
    End Sub

    ''' <summary>
    ''' Normal of the triangle pb, po, pa from the cross product of (po-pb) and (po-pa), divided by
    ''' its length. Collinear or repeated points make dd zero, and Single division then yields NaN
    ''' or infinity rather than raising.
    ''' </summary>
    Function GetNormal(ByVal pb As VertX, ByVal po As VertX, ByVal pa As VertX) As VertX
        Dim vnormal As New VertX
        Dim vx, vy, vz, dd As Single
        vx = (po.y - pb.y) * (po.z - pa.z) - (po.z - pb.z) * (po.y - pa.y)
        vy = (po.z - pb.z) * (po.x - pa.x) - (po.x - pb.x) * (po.z - pa.z)
        vz = (po.x - pb.x) * (po.y - pa.y) - (po.y - pb.y) * (po.x - pa.x)
        dd = CSng(Math.Sqrt((vx * vx + vy * vy + vz * vz)))
        vnormal.y = vx / dd
        vnormal.x = vy / dd
        vnormal.z = vz / dd
        ' A normal pointing almost straight down has its z replaced by 0.99; x and y are kept.
        If vnormal.z < -0.98 Then vnormal.z = 0.99
        Return vnormal
    End Function

    ''' <summary>
    ''' Same computation as GetNormal for point3dC, leaving the result's c field at its default.
    ''' </summary>
    Function CalcNormal(ByVal pb As point3dC, ByVal po As point3dC, ByVal pa As point3dC) As point3dC

        Dim vnormal As point3dC
        Dim vx, vy, vz, dd As Single
        vx = (po.y - pb.y) * (po.z - pa.z) - (po.z - pb.z) * (po.y - pa.y)
        vy = (po.z - pb.z) * (po.x - pa.x) - (po.x - pb.x) * (po.z - pa.z)
        vz = (po.x - pb.x) * (po.y - pa.y) - (po.y - pb.y) * (po.x - pa.x)
        dd = CSng(Math.Sqrt((vx * vx + vy * vy + vz * vz)))
        vnormal.y = vx / dd
        vnormal.x = vy / dd
        vnormal.z = vz / dd
        If vnormal.z < -0.98 Then vnormal.z = 0.99
        Return vnormal
    End Function

    ''' <summary>
    ''' Loads a drawing's 3D settings into Form3d1 with cancel3dupdate True until the end, then
    ''' rebuilds terrain3d and marks all five ViewData entries invalid.
    ''' </summary>
    Public Sub Setup3dMisc(ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        Form3d1.TerrainCheckBox.Checked = Drawings(DrawingIndex).DrawScreen.TerrainCheck

        cancel3dupdate = True
        ' A Reserved4 of -1 is stored back as 2 before it reaches LightsNud.
        If Drawings(DrawingIndex).DrawScreen.Reserved4 = -1 Then Drawings(DrawingIndex).DrawScreen.Reserved4 = 2
        Form3d1.LightsNud.Value = Drawings(DrawingIndex).DrawScreen.Reserved4
        ' A Reserved6 of "0" or Nothing is stored back as "1" before it is converted for
        ' ScaleZNud.
        If Drawings(DrawingIndex).DrawScreen.Reserved6 = "0" Or Drawings(DrawingIndex).DrawScreen.Reserved6 = Nothing Then
            Drawings(DrawingIndex).DrawScreen.Reserved6 = "1"
        End If
        Form3d1.ScaleZNud.Value = CInt(Drawings(DrawingIndex).DrawScreen.Reserved6)


        Form3d1.Button12.BackColor = Color.FromArgb(Drawings(DrawingIndex).DrawScreen.TerrainColor3d)
        Form3d1.Button13.BackColor = Color.FromArgb(CInt(Drawings(DrawingIndex).DrawScreen.Reserved2))
        Form3d1.Button1.BackColor = Color.FromArgb(Drawings(DrawingIndex).Reserved1)
        Dim inptvalue As Single
        ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, Drawings(DrawingIndex).DrawScreen.BaseElevationText, inptvalue)
        Form3d1.TextFtIn1.Text = inptvalue
        If CInt(Drawings(DrawingIndex).DrawScreen.Reserved3) > 0 Then
            Form3d1.RadioButton7.Checked = True
        Else
            Form3d1.RadioButton8.Checked = True
        End If
        ' terrain3d is redimensioned without Preserve to terrainGrids+1 cells per side, which
        ' clears every earlier height.
        TotalTerrainRows = Drawings(DrawingIndex).DrawScreen.terrainGrids
        TotalTerrainCols = Drawings(DrawingIndex).DrawScreen.terrainGrids
        ReDim terrain3d(TotalTerrainRows, TotalTerrainCols)
        SetupEmbankmentType()
        View3d.ViewData(0).valid = False
        View3d.ViewData(1).valid = False
        View3d.ViewData(2).valid = False
        View3d.ViewData(3).valid = False
        View3d.ViewData(4).valid = False
        cancel3dupdate = False
    End Sub

    ''' <summary>
    ''' Switches the panel between grid-count mode, when the 3D drawing's Reserved3 is 0, and
    ''' side-slope mode. BaseElevationCheck on the 3D drawing is set True on entry and again on
    ''' exit.
    ''' </summary>
    Public Sub SetupEmbankmentType()
        Drawings(CurrentDrawingIndex3D).DrawScreen.BaseElevationCheck = True
        Select Case CInt(Drawings(CurrentDrawingIndex3D).DrawScreen.Reserved3)
            Case 0 'Terrain3d
                Form3d1.Label1.Text = "Grids"
                Form3d1.SlopeLst.Visible = False
                cancel3dupdate = True


                Form3d1.NumericUpDown1.Visible = True
                ' Grid count is limited to 50–400 in steps of 10, and a stored terrainGrids below
                ' 50 is raised to 50 first.
                Form3d1.NumericUpDown1.Maximum = 400
                Form3d1.NumericUpDown1.Minimum = 50
                Form3d1.NumericUpDown1.Increment = 10
                cancel3dupdate = False
                If Drawings(CurrentDrawingIndex).DrawScreen.terrainGrids < 50 Then Drawings(CurrentDrawingIndex).DrawScreen.terrainGrids = 50
                ' Setting Value to what the control already shows raises no ValueChanged event, so
                ' the handler is called directly; otherwise setting Value raises it.
                If Form3d1.NumericUpDown1.Value = Drawings(CurrentDrawingIndex).DrawScreen.terrainGrids Then
                    Form3d1.NumericUpDown1_ValueChanged(0, Nothing)
                Else
                    Form3d1.NumericUpDown1.Value = Drawings(CurrentDrawingIndex).DrawScreen.terrainGrids
                End If
            Case Else
                Form3d1.Label1.Text = "Side Slope"
                Form3d1.SlopeLst.Visible = True
                Form3d1.SlopeLst.SelectedIndex = 1
                cancel3dupdate = True
                Form3d1.NumericUpDown1.Visible = False
                cancel3dupdate = False
                ' The slope list index is Reserved3 minus 1, so Reserved3 2, 3 and 4 select
                ' entries 1, 2 and 3; index 1 is set first.
                Form3d1.SlopeLst.SelectedIndex = CInt(Drawings(CurrentDrawingIndex).DrawScreen.Reserved3) - 1
        End Select
        Drawings(CurrentDrawingIndex3D).DrawScreen.BaseElevationCheck = True

    End Sub


End Module
