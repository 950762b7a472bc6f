' Turns drawing objects into sampled 3-D point lists, screen fill polygons and tangent points, and
' trims an arc at an intersection point. The object's kc field selects the geometry: 1 is a
' straight line (CalcLine, slope stepping), 2 is a circular arc (radius, centre x3/y3, angles
' betapc/betapt) and 3 is a spiral (CalcSpiralPoint). CalcObjectFillPolygon calls
' CalcObjectSegments and CalcPerpOffset to cap a spiral band. TangentLineProject and CalcCircTan
' snap a cursor to a line or a circle. TrimArc reads and compares rows of
' Drawings(CurrentDrawingIndex).ObjectArray. Most routines switch to On Error Resume Next when
' onerrflag or onerrflag2 is set, so a failing statement is skipped and its outputs keep their
' earlier values.
Imports System.Math
Imports System.Drawing.Drawing2D
Imports Microsoft.DirectX.Direct3D

Partial Friend Module FunctionsMath
    'FUNCTIONS MATH *****************************************************************************************

    Sub CalcObjectSegments(ByVal thisobject As ObjectType, ByVal spacing As Single, ByRef CoordData(,) As Single, ByRef startlength As Single, ByRef leftover As Single)

        ' Samples are written to CoordData(0..2, i) as x, y, z starting at index 1, and index 0 is
        ' never written. Samples run from the object's second end (x2, y2, z2) toward its first,
        ' and the extra slot appended at the end always holds (x1, y1, z1), so the caller gets
        ' both exact ends.
        If onerrflag Then On Error Resume Next

        Dim z, qx, qy, mx, interval, distance As Single
        Dim r, a, zslope, L, Tx, Ty, vx, vy, vz As Single
        Dim endpt, startpt, px, py As Single
        Dim bsign As Integer
        Dim Increment As Integer
        ' Each loop stops once Increment passes 5000, so a spacing that is tiny compared with the
        ' object cannot grow the array without bound: at most 5001 samples plus the closing end
        ' point.
        Const Limit As Integer = 5000

        Select Case thisobject.kc
            Case 1
                ' As used below, L works as the slope and startpt as the intercept of y = L·x +
                ' startpt. Tx and Ty work as the run components and vz as the rise, so zslope is
                ' elevation change per unit of plan length.
                CalcLine(thisobject.x2, thisobject.y2, thisobject.z2, thisobject.x1, thisobject.y1, thisobject.z1, L, startpt, Tx, Ty, vz)
                z = CheckZero(Sqrt(Tx * Tx + Ty * Ty))
                zslope = vz / z
                ' Steep lines (|slope| > 1) are stepped along y and flatter ones along x, so the
                ' step is always taken on the faster-changing axis. The step is scaled so points
                ' stay about spacing apart along the line: with Tx = 3, Ty = 4 (z = 5) and spacing
                ' 2, y advances 2·0.8 = 1.6 per step, which is 2 along the line.
                If (L > 1) Or (L < -1) Then
                    ' The sign makes the For loop count from y2 toward y1 in whichever direction
                    ' that is.
                    If thisobject.y2 < thisobject.y1 Then bsign = 1 Else bsign = -1
                    mx = spacing * Math.Abs(Ty / z) * bsign
                    ' A step magnitude under 0.001 is replaced by 0.001, so the For loop cannot
                    ' stall on a zero step.
                    If Math.Abs(mx) < 0.001 Then mx = 0.001
                    endpt = thisobject.y2
                    For py = thisobject.y2 To thisobject.y1 Step mx
                        Increment += 1
                        ReDim Preserve CoordData(2, Increment)
                        ' x is recovered by inverting y = L·x + startpt at the current y.
                        CoordData(0, Increment) = CheckZero((py - startpt) / L)
                        CoordData(1, Increment) = CheckZero(py)
                        ' The loop variable starts exactly at y2, so the first sample takes z2.
                        ' Each later sample adds zslope times its plan distance from the previous
                        ' sample, so elevation accumulates linearly along the line.
                        If py = endpt Then
                            CoordData(2, Increment) = thisobject.z2
                        Else
                            Tx = CoordData(0, Increment) - CoordData(0, Increment - 1)
                            Ty = CoordData(1, Increment) - CoordData(1, Increment - 1)
                            qy = CheckZero(Sqrt(Tx * Tx + Ty * Ty))
                            CoordData(2, Increment) = zslope * qy + CoordData(2, Increment - 1)
                        End If
                        If Increment > Limit Then Exit For
                    Next
                Else
                    If thisobject.x2 > thisobject.x1 Then bsign = -1 Else bsign = 1
                    mx = spacing * Math.Abs(Tx / z) * bsign
                    If Math.Abs(mx) < 0.001 Then mx = 0.001
                    endpt = thisobject.x2
                    ' Flat case: x walks from x2 toward x1, and y comes from the slope and
                    ' intercept.
                    For px = thisobject.x2 To thisobject.x1 Step mx
                        Increment += 1
                        ReDim Preserve CoordData(2, Increment)
                        CoordData(1, Increment) = CheckZero(L * px + startpt)
                        CoordData(0, Increment) = CheckZero(px)
                        ' The first pass equals x2 exactly and takes z2; later passes accumulate z
                        ' from the previous sample as in the steep case.
                        If px = endpt Then
                            CoordData(2, Increment) = thisobject.z2
                        Else
                            Tx = CoordData(0, Increment) - CoordData(0, Increment - 1)
                            Ty = CoordData(1, Increment) - CoordData(1, Increment - 1)
                            qx = CheckZero(Sqrt(Tx * Tx + Ty * Ty))
                            CoordData(2, Increment) = zslope * qx + CoordData(2, Increment - 1)
                        End If
                        If Increment > Limit Then Exit For
                    Next
                End If
            Case 2
                ' An arc stored as betapc 0 and betapt 6.2831855 is treated as a full circle and
                ' is walked downward from 6.2831855 to 0.
                If thisobject.betapc = 0 And thisobject.betapt = 6.2831855 Then
                    startpt = thisobject.betapt
                    endpt = thisobject.betapc
                    bsign = -1
                Else
                    vx = thisobject.x2 - thisobject.x2
                    vy = thisobject.y2 - thisobject.y2
                    mx = vx * vx + vy * vy
                    vx = thisobject.x2 - thisobject.x1
                    vy = thisobject.y2 - thisobject.y1
                    z = vx * vx + vy * vy
                    ' When z < mx, the walk runs downward from betapc to betapt, and a full turn
                    ' is added to the start if needed so the start lies above the end. Otherwise
                    ' the walk runs upward from betapt to betapc, and the end is lifted by a turn
                    ' when needed.
                    If z < mx Then
                        startpt = thisobject.betapc
                        endpt = thisobject.betapt
                        bsign = -1
                        If startpt < endpt Then startpt += 6.2831855
                    Else
                        startpt = thisobject.betapt
                        endpt = thisobject.betapc
                        bsign = 1
                        If startpt > endpt Then endpt += 6.2831855
                    End If
                End If
                ' Arc length is 2·π·r·|Δangle| divided by a full turn, which is r·|Δangle|: radius
                ' 10 over 0.5 rad gives 5. zslope is taken from this total length before L is
                ' reused for partial lengths in the loop.
                L = CheckZero(2 * thisobject.radius * PI * Abs(startpt - endpt) / 6.2831854820251465)
                zslope = (thisobject.z1 - thisobject.z2) / L
                ' If spacing/radius is more angle than the whole arc, one step spans the arc.
                ' Otherwise the angular step is spacing/radius: spacing 1 on radius 10 gives 0.1
                ' rad, signed by bsign to match the walk direction.
                If spacing / thisobject.radius > Abs(endpt - startpt) Then
                    a = bsign * Abs(endpt - startpt)
                Else
                    a = bsign * spacing / thisobject.radius
                End If
                For r = startpt To endpt Step a
                    Increment += 1
                    ReDim Preserve CoordData(2, Increment)
                    ' Each sample lies on the circle of the given radius around the centre (x3,
                    ' y3).
                    CoordData(0, Increment) = CheckZero(thisobject.radius * Math.Cos(r) + thisobject.x3)
                    CoordData(1, Increment) = CheckZero(thisobject.radius * Math.Sin(r) + thisobject.y3)
                    ' L here is the arc length already travelled from startpt. Elevation therefore
                    ' starts at z2 and changes by zslope per unit of that length toward z1.
                    L = CheckZero(2 * thisobject.radius * PI * (Math.Abs(startpt - r)) / 6.2831854820251465)
                    CoordData(2, Increment) = thisobject.z2 + zslope * (L)
                    If Increment > Limit Then Exit For
                Next
            Case 3
                ' For a spiral, x3 serves as the total length walked. The first sampled distance
                ' is leftover rather than zero, and elevation changes linearly over x3 from z2
                ' toward z1.
                startpt = leftover
                endpt = thisobject.x3
                bsign = 1
                zslope = (thisobject.z1 - thisobject.z2) / thisobject.x3
                For distance = startpt To endpt Step spacing * bsign
                    ' The parameter passed to CalcSpiralPoint grows with the square of distance,
                    ' y3·(d/x3)². For example, x3 = 100, y3 = 0.5 and d = 50 give 0.5·2500/10000 =
                    ' 0.125.
                    interval = thisobject.y3 * ((distance * distance) / (thisobject.x3 * thisobject.x3))
                    CalcSpiralPoint(thisobject.x2, thisobject.y2, thisobject.x3, thisobject.y3, thisobject.z3, interval, px, py)
                    Increment += 1
                    ReDim Preserve CoordData(2, Increment)
                    CoordData(0, Increment) = CheckZero(px)
                    CoordData(1, Increment) = CheckZero(py)
                    CoordData(2, Increment) = thisobject.z2 + zslope * distance
                    If Increment > Limit Then Exit For
                Next
        End Select
        ' The closing slot is forced to index 2 or higher. When no sample was written, index 1
        ' keeps whatever the caller's array held and index 2 holds (x1, y1, z1).
        Increment += 1
        If Increment < 2 Then Increment = 2
        ReDim Preserve CoordData(2, Increment)
        CoordData(0, Increment) = thisobject.x1
        CoordData(1, Increment) = thisobject.y1
        CoordData(2, Increment) = thisobject.z1

    End Sub

    Sub CalcPerpOffset(ByVal tx1 As Single, ByVal ty1 As Single, ByVal tx2 As Single, ByVal ty2 _
        As Single, ByVal Offset As Single, ByRef ox1 As Single, ByRef oy1 As Single, ByRef ox2 As Single, ByRef oy2 As Single)

        ' TWO RESULTING POINTS OX,OY
        If onerrflag Then On Error Resume Next
        ' The point (tx2, ty2) is moved Offset units each way, perpendicular to the direction from
        ' (tx1, ty1). For example, (0,0)→(3,4) with Offset 5 gives r = 5 and rd = 1, so point 1 is
        ' (−1, 7) on the left of the direction and point 2 is (7, 1) on the right.
        Dim rx, ry, r, rd As Single
        rx = tx2 - tx1
        ry = ty2 - ty1
        r = Math.Sqrt(rx * rx + ry * ry)
        ' For a near-zero direction length, all four outputs keep their incoming values instead of
        ' dividing by almost zero.
        If r < 0.00001 Then Exit Sub
        rd = Offset / r
        ox1 = tx2 - rd * ry
        oy1 = ty2 + rd * rx
        ox2 = tx2 + rd * ry
        oy2 = ty2 - rd * rx

    End Sub

    Sub CalcObjectFillPolygon(ByRef polygondata() As System.Drawing.PointF, ByVal thisobject _
    As ObjectType, ByVal InsideObject As ObjectType, ByVal OutsideObject As ObjectType, ByVal _
    Offset As Single, ByVal ThisCornerX As Single, ByVal ThisCornerY As Single, ByVal _
    picheight As Single, ByVal scalefactorx As Single, ByVal scalefactory As Single)


        ' The polygon is filled from index 1 upward, and index 0 stays a default PointF. Every
        ' world point is mapped to the picture as X = (x − ThisCornerX)·scalefactorx and Y =
        ' picheight − (y − ThisCornerY)·scalefactory, so y is flipped. For example, corner (100,
        ' 200), scale 2 and picheight 500 map (110, 230) to (20, 440).
        If onerrflag2 Then On Error Resume Next
        Dim incr As Integer
        Dim startpt, arcstep, endpt, betat, betac, mpx, mpy, mppx, mppy As Single


        ' InsideObject.kc chooses the shape, and OutsideObject is read through the same kind's
        ' fields.
        Select Case InsideObject.kc
            Case 1
                ' The four corners run along the outside line from start to end, then back along
                ' the inside line from end to start, so the quad's edges do not cross.
                ReDim polygondata(4)
                polygondata(1).X = (OutsideObject.x1 - ThisCornerX) * scalefactorx
                polygondata(1).Y = picheight - (OutsideObject.y1 - ThisCornerY) * scalefactory
                polygondata(2).X = (OutsideObject.x2 - ThisCornerX) * scalefactorx
                polygondata(2).Y = picheight - (OutsideObject.y2 - ThisCornerY) * scalefactory
                polygondata(3).X = (InsideObject.x2 - ThisCornerX) * scalefactorx
                polygondata(3).Y = picheight - (InsideObject.y2 - ThisCornerY) * scalefactory
                polygondata(4).X = (InsideObject.x1 - ThisCornerX) * scalefactorx
                polygondata(4).Y = picheight - (InsideObject.y1 - ThisCornerY) * scalefactory
            Case 2
                ' A radius above a quarter of the picture height gets the finer 0.02 rad step;
                ' smaller arcs use 0.07 rad.
                If InsideObject.radius > picheight / 4 Then
                    arcstep = 0.02
                Else
                    arcstep = 0.07
                End If
                ' A full circle is walked from 0 up to 6.2831855. Otherwise the walk goes from
                ' betapt to betapc, with the end lifted by a turn so the ascending loop runs.
                If InsideObject.betapc = 0 And InsideObject.betapt = 6.2831855 Then
                    startpt = InsideObject.betapc
                    endpt = InsideObject.betapt
                Else
                    startpt = InsideObject.betapt
                    endpt = InsideObject.betapc
                    If startpt > endpt Then endpt += 6.2831855
                End If

                ' The band is traced along the outer arc forward, then along the inner arc
                ' backward. Each arc's last angle is appended explicitly after its loop, because a
                ' Single-stepped For loop can stop short of its end value.
                For betat = startpt To endpt Step arcstep
                    incr += 1
                    ReDim Preserve polygondata(incr)
                    mpx = CheckZero(OutsideObject.radius * Math.Cos(betat) + OutsideObject.x3)
                    mpy = CheckZero(OutsideObject.radius * Math.Sin(betat) + OutsideObject.y3)
                    polygondata(incr).X = (mpx - ThisCornerX) * scalefactorx
                    polygondata(incr).Y = picheight - (mpy - ThisCornerY) * scalefactory
                Next
                incr += 1
                ReDim Preserve polygondata(incr)
                mpx = CheckZero(OutsideObject.radius * Math.Cos(endpt) + OutsideObject.x3)
                mpy = CheckZero(OutsideObject.radius * Math.Sin(endpt) + OutsideObject.y3)
                polygondata(incr).X = (mpx - ThisCornerX) * scalefactorx
                polygondata(incr).Y = picheight - (mpy - ThisCornerY) * scalefactory
                For betac = endpt To startpt Step -arcstep
                    incr += 1
                    ReDim Preserve polygondata(incr)
                    mppx = CheckZero(InsideObject.radius * Math.Cos(betac) + InsideObject.x3)
                    mppy = CheckZero(InsideObject.radius * Math.Sin(betac) + InsideObject.y3)
                    polygondata(incr).X = (mppx - ThisCornerX) * scalefactorx
                    polygondata(incr).Y = picheight - (mppy - ThisCornerY) * scalefactory
                Next
                incr += 1
                ReDim Preserve polygondata(incr)
                mppx = CheckZero(InsideObject.radius * Math.Cos(startpt) + InsideObject.x3)
                mppy = CheckZero(InsideObject.radius * Math.Sin(startpt) + InsideObject.y3)
                polygondata(incr).X = (mppx - ThisCornerX) * scalefactorx
                polygondata(incr).Y = picheight - (mppy - ThisCornerY) * scalefactory
            Case 3

                'N0 ELEVATION FOR  EITHER SPIRAL NEEDED
                'ONLY ptx pty coords ARE GENERATED OF SPIRAL

                ReDim polygondata(1)
                ' The spiral parameter step is y3/30, clamped to 0.01..0.1 and then given y3's
                ' sign. So y3 = 1.5 gives 0.05, while any negative y3 falls under 0.01 first and
                ' ends as −0.01.
                arcstep = InsideObject.y3 / 30
                If arcstep < 0.01 Then arcstep = 0.01
                If arcstep > 0.1 Then arcstep = 0.1
                arcstep = arcstep * Sign(InsideObject.y3)
                ' The parameter runs from a twentieth of y3 up to y3. A span under 0.01 returns
                ' with only the empty slots 0 and 1.
                startpt = InsideObject.y3 / 20
                endpt = InsideObject.y3
                If Abs(startpt - endpt) < 0.01 Then Exit Sub

                incr += 1
                ReDim Preserve polygondata(incr)

                Dim ca(2, 2) As Single
                ' thisobject is sampled at spacing Offset. Its second sample (column 2) and its
                ' (x2, y2) end give the direction used to place two points Offset either side of
                ' (x2, y2).
                CalcObjectSegments(thisobject, Offset, ca, 0, 0)

                Dim mxo As Single
                Dim myo As Single
                Dim mxi As Single
                Dim myi As Single

                CalcPerpOffset(ca(0, 2), ca(1, 2), thisobject.x2, thisobject.y2, Offset, mxo, myo, mxi, myi)

                ' When thisobject.y3 is negative, the two offset points trade places, so which
                ' side leads the polygon follows the sign of y3.
                If thisobject.y3 < 0 Then
                    TOMSWAP(mxo, mxi)
                    TOMSWAP(myo, myi)
                End If

                ' Polygon order: (x2, y2), the first offset point, the outer spiral forward and
                ' its end, the inner spiral backward, the second offset point, and finally a copy
                ' of slot 1 to close the ring.
                polygondata(incr).X = (thisobject.x2 - ThisCornerX) * scalefactorx
                polygondata(incr).Y = picheight - (thisobject.y2 - ThisCornerY) * scalefactory
                incr += 1
                ReDim Preserve polygondata(incr)

                polygondata(incr).X = (mxo - ThisCornerX) * scalefactorx
                polygondata(incr).Y = picheight - (myo - ThisCornerY) * scalefactory

                Dim posx, posy As Single
                For betat = startpt To endpt Step arcstep
                    incr += 1
                    ReDim Preserve polygondata(incr)
                    CalcSpiralPoint(OutsideObject.x2, OutsideObject.y2, OutsideObject.x3, OutsideObject.y3, OutsideObject.z3, betat, posx, posy)
                    polygondata(incr).X = (posx - ThisCornerX) * scalefactorx
                    polygondata(incr).Y = picheight - (posy - ThisCornerY) * scalefactory
                Next
                incr += 1
                ReDim Preserve polygondata(incr)
                CalcSpiralPoint(OutsideObject.x2, OutsideObject.y2, OutsideObject.x3, OutsideObject.y3, OutsideObject.z3, endpt, posx, posy)
                polygondata(incr).X = (posx - ThisCornerX) * scalefactorx
                polygondata(incr).Y = picheight - (posy - ThisCornerY) * scalefactory
                For betac = endpt To startpt Step -arcstep
                    incr += 1
                    ReDim Preserve polygondata(incr)
                    CalcSpiralPoint(InsideObject.x2, InsideObject.y2, InsideObject.x3, InsideObject.y3, InsideObject.z3, betac, posx, posy)
                    polygondata(incr).X = (posx - ThisCornerX) * scalefactorx
                    polygondata(incr).Y = picheight - (posy - ThisCornerY) * scalefactory
                Next
                incr += 1
                ReDim Preserve polygondata(incr)
                polygondata(incr).X = (mxi - ThisCornerX) * scalefactorx
                polygondata(incr).Y = picheight - (myi - ThisCornerY) * scalefactory
                incr += 1
                ReDim Preserve polygondata(incr)
                polygondata(incr).X = polygondata(1).X
                polygondata(incr).Y = polygondata(1).Y
        End Select

    End Sub

    Sub TangentLineProject(ByVal ThisTracerslope As Single, ByVal ThisTracerYint As Single, _
    ByVal fCursorX As Single, ByVal fCursorY As Single, ByRef pCursorX As Single, ByRef pCursorY As Single)

        ' The cursor is carried onto the line y = slope·x + yint along one axis, not perpendicular
        ' to it. For |slope| ≤ 1 the cursor's x is kept and y is computed; for steeper lines y is
        ' kept and x is solved. For example, slope 2, intercept 1 and cursor (5, 9) give (4, 9).
        If onerrflag Then On Error Resume Next
        'COMMAND_13 CALL CHAIN
        Dim fx, fy As Single 'RESULTING pCursorX PROJECTION OF fCursorX
        '--------------------------------------
        If ThisTracerslope <= 1 And ThisTracerslope >= -1 Then
            fx = fCursorX
            fy = ThisTracerslope * fx + ThisTracerYint
        End If
        If Abs(ThisTracerslope) > 1 Then
            fy = fCursorY
            fx = (fy - ThisTracerYint) / ThisTracerslope
        End If
        pCursorX = fx
        pCursorY = fy
        '---------------------------------------
    End Sub

    Sub CalcCircTan(ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal thisarc _
        As ObjectType, ByVal pointx As Single, ByVal pointy As Single, ByRef arcX As Single, ByRef arcY As Single, ByRef arcZ As _
    Single, ByRef tanZ As Single)

        ' Of the two tangent points from the cursor to the arc's circle, this picks the one nearer
        ' (pointx, pointy) and returns it with its elevation arcZ. It also returns tanZ, the
        ' elevation carried from there along the tangent at the arc's average grade. Unlike its
        ' neighbours, it never turns on error resumption.
        Dim thistan, dsign, dbetapc As Single 'WARNING SUBSETS OF GLOBALS
        Dim CirDistX, CirDistY, tx1, arclength, thisplus, thisminus As Single
        Dim vx, vy, plus_widthsquared, minus_widthsquared As Single
        Dim plusx, plusy, minusx, minusy As Single
        Dim alpha, z As Single
        Dim deltaslope, CirDist As Single

        ' CALC TANGENT LINE FROM PT ON CIRCUMFERENCE FROM pointx,pointy
        '-----------------------------------------------------------
        CirDistX = CheckZero(thisCursorX - thisarc.x3)

        ' A cursor inside the circle returns the centre as the arc point, and arcZ and tanZ keep
        ' their incoming values.
        CirDistY = CheckZero(thisCursorY - thisarc.y3)
        CirDist = CheckZero(Sqrt(CirDistX * CirDistX + CirDistY * CirDistY))
        If CirDist < thisarc.radius Then
            arcX = thisarc.x3
            arcY = thisarc.y3
            Exit Sub
        End If

        ' Outside the circle, radius/distance is at most 1. Values at or above 1 (a cursor on the
        ' circumference) are pulled below 1 by the loops below so Asin gets a valid argument.
        alpha = thisarc.radius / CirDist
        If Math.Abs(alpha) > 20 Then Exit Sub

        ' SUBTRACT FROM alpha
        Do While alpha >= 1 'NORMALIZE SIGNUM BETWEEN 1 AND -1 WARNING MAY NEED TO BE EPSILON
            alpha -= 0.9999999
        Loop
        Do While alpha <= -1
            alpha += 0.9999999
        Loop


        ' Half of pi minus Asin equals Acos(r/d): the angle at the centre between the
        ' centre-to-cursor line and the radius to either tangent point. For example, r = 5 and d =
        ' 10 give 60 degrees.
        alpha = 1.5707964F - Math.Asin(alpha)

        ' GET PT ON CIRCUMFERENCE nearest
        'NO NEED FOR N/A MULTIVALUE TEST BECAUSE RESULTING TWO TANGENT LINES CONNECT TO SAME PT
        'BOTH SHOULD BE SHOWN SO NEW RULES ARE
        'NOW PROBLEM ?? IF BOTH TANGENT LINES ARE SHOWN WHICH TO SHOW GRADE TO ??
        '------------------------------------------------
        If CirDistX < 0 Then
            ' Atan only covers the right half-plane. Adding π to alpha turns both candidates half
            ' a turn, because thistan − alpha − π equals thistan − alpha + π modulo a full turn,
            ' which covers a cursor left of the centre.
            alpha += PI
        End If

        If alpha > TWOPI Then alpha -= TWOPI
        ' X,Y COORDS OF PT ON CIRCUMFERENCE

        thistan = System.Math.Atan(CirDistY / CirDistX)
        ' The two tangent points lie alpha either side of the centre-to-cursor direction.
        thisplus = thistan + alpha
        plusx = thisarc.x3 + thisarc.radius * Math.Cos(thisplus)
        plusy = thisarc.y3 + thisarc.radius * Math.Sin(thisplus)

        thisminus = thistan - alpha

        minusx = thisarc.x3 + thisarc.radius * Math.Cos(thisminus)
        minusy = thisarc.y3 + thisarc.radius * Math.Sin(thisminus)

        vx = pointx - plusx
        vy = pointy - plusy
        plus_widthsquared = vx * vx + vy * vy
        vx = pointx - minusx
        vy = pointy - minusy
        minus_widthsquared = vx * vx + vy * vy
        ' The candidate with the smaller squared distance to (pointx, pointy) wins, and deltaslope
        ' records which side was chosen so the grade is applied with that sign.
        If plus_widthsquared < minus_widthsquared Then
            arcX = plusx
            arcY = plusy
            deltaslope = 1
        Else
            arcX = minusx
            arcY = minusy
            deltaslope = -1
        End If

        ' GetCirclePoint supplies the elevation arcZ at the chosen point. dsign and dbetapc are
        ' filled there but not read afterward.
        GetCirclePoint(arcX, arcY, thisarc, dsign, dbetapc, arcZ)

        'dbetapc is dummy value

        'RESULTING global ARC PT KS
        CirDistX = globals.CursorX - arcX
        ' This distance is measured from globals.CursorX/CursorY, not from
        ' thisCursorX/thisCursorY.
        CirDistY = globals.CursorY - arcY
        'GRADE IS THE SAME  RISE / RUN - ALSO dsign IS CORRECT
        arclength = Math.Abs(thisarc.radius * (thisarc.betapc - thisarc.betapt))
        ' The average grade is the rise over the whole arc length r·|betapc − betapt|. For
        ' example, a rise of 2 over length 40 is 0.05, so a tangent distance of 10 on the plus
        ' side gives tanZ = arcZ + 0.5.
        tx1 = (thisarc.z2 - thisarc.z1) / arclength 'AVERAGED
        z = Math.Sqrt(CirDistX * CirDistX + CirDistY * CirDistY)
        tanZ = arcZ + tx1 * deltaslope * z

    End Sub

    Sub TrimArc(ByRef ThisArc As ObjectType, ByVal ArcRow As Integer, _
    ByVal SecondObjectRow As Integer, ByVal pointx As Single, ByVal pointy As Single)

        ' The arc is cut at (pointx, pointy), whose angle about the centre is ptbeta. Depending on
        ' a direction test against the object in SecondObjectRow, either the arc's end (betapt,
        ' x2, y2, z2) or its start (betapc, x1, y1, z1) moves to ptbeta. The moved end's elevation
        ' is copied from the second object's z1 or z2, by comparing x values only. ThisArc
        ' receives the edited copy, or the stored row when the remaining sweep is under 0.01 rad.
        If onerrflag Then On Error Resume Next
        '-------------------------------------------------------
        'SECOND ROW CAN BE EITHER ARC SIDE
        'VERTICAL LINE NEEDS LOGIC SAME AS OTHER ARC OR LINE
        'ONLY MORE OBJ 3 = SPIRAL AND 2 = ARC
        'BUT INEQUALITY STILL EXISTS
        Dim ptbeta, arcendpta1, arcendptb1, arcendpta2, arcendptb2, arcendpta, arcendptb As Single
        Dim Cbeta, ax, ay, az, cx, cy, cz, spx, spy As Single
        Dim islocked As Boolean
        Dim tx2, ty2, tz2 As Single

        'LOCKED TEST
        '-------------------------------------
        CheckLocked(ArcRow, 0, True, islocked)

        ' A locked arc row is handed back exactly as stored.
        If islocked Then
            ThisArc = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow)
            Exit Sub
        End If
        '-------------------------------------
        ''''''ARC 1 ''''''''''''''``
        tx2 = ThisArc.x2 - ThisArc.x1
        ty2 = ThisArc.y2 - ThisArc.y1
        tz2 = ThisArc.z2 - ThisArc.z1


        ' c is filled from the stored arc row, and the edits below are made to c. The arc case
        ' overwrites c with the second object's row for its tests, then reloads the arc row before
        ' editing.
        c = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow)

        'NEW ROUTINE
        '-------------------
        CalcCircleAngle(pointx, pointy, c.x3, c.y3, ptbeta)
        'ALWAYS CALC FROM GREATER TO LESSER
        Cbeta = c.betapc
        ' Cbeta starts at betapc and is lifted by a turn if below ptbeta. If it is then more than
        ' π from ptbeta, it is lowered by π; otherwise it goes back to betapc. For example, betapc
        ' 1 and ptbeta 5 give about 7.28, a gap of 2.28, so Cbeta returns to 1.
        If Cbeta < ptbeta Then Cbeta += TWOPI

        'FIX 1
        'BUG REPORT GONE IF ACTUAL ANGLE IS LARGER BECAUSE OF PHANTOM LINEOBJECTCHECK NOT FOUND
        'fixed by adding abs
        If System.Math.Abs(Cbeta - ptbeta) > PI Then
            Cbeta -= PI
        Else
            Cbeta = c.betapc
        End If
        'END FIX 1

        'MUST ASSIGN ARC COORD FOR E AND ANGLES IN CASE OF f AND b BUT NOT a
        CalcArcPI(c.radius, c.x3, c.y3, Cbeta, ptbeta, arcendpta, arcendptb)


        ' The second object's kc picks the direction test: line, arc or spiral.
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).kc
            Case 1
                l = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow)
                'END OF NEW ROUTINE
                'NEW METHOD OUTLINED ABOVE
                'ORIGINAL COMMAND HAS DIRTY EBETA CALC
                'NEW TEST ONLY TESTS BETADS ONE ANGLE
                If System.Math.Abs(l.x1 - pointx) + System.Math.Abs(l.y1 - pointy) < 0.0001 Then
                    'LINE STARTS ON ARC
                    CalcCircleAngle(l.x2, l.y2, c.x3, c.y3, Cbeta)
                    ' Cbeta gets the angle, about the arc's centre, of the line end away from the
                    ' trim point, and arcendpta1 the angle of the end at it. In the other branch,
                    ' the line's second end is taken as the end at the trim point.
                    CalcCircleAngle(l.x1, l.y1, c.x3, c.y3, arcendpta1)
                    ' When the line's two ends sit on opposite sides of the centre's y, Cbeta is
                    ' pushed to the bottom or top of the angle range, keeping its order relative
                    ' to arcendpta1.
                    If Sign(l.y1 - c.y3) <> Sign(l.y2 - c.y3) Then
                        If Cbeta > arcendpta1 Then
                            Cbeta = 0.001
                        Else
                            Cbeta = 6.2831855
                        End If
                    End If
                Else
                    'LINE ENDS ON ARC
                    CalcCircleAngle(l.x1, l.y1, c.x3, c.y3, Cbeta)
                    CalcCircleAngle(l.x2, l.y2, c.x3, c.y3, arcendpta1)
                End If
                ''''''ARC 1 ''''''''''''''
                c = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow)
                CalcCircleAngle(pointx, pointy, c.x3, c.y3, arcendptb1)
                'KEEP ANGLE UNDENIED BECAUSE IT IS REARANGED ONLY FOR COMPARISON
                ''''''''''''''''''''''

                '----------------------------------------
                'NEW ROUTINE
                '--------------------------------------
                If c.betapc < c.betapt Then
                    ' arcendptb becomes the smaller of the arc's two end angles. The trim point's
                    ' angle is lifted by a turn when it is below that value, so it is measured
                    ' forward from that end.
                    arcendptb = c.betapc
                Else
                    arcendptb = c.betapt
                End If
                If arcendptb1 < arcendptb Then
                    arcendptb1 += TWOPI

                End If
                'IN COMMAND IS CODED atx thicky ctny
                'ACTUAL TRACER INDICATES  CODING SHOULD BE btx cbetax wrong sign
                '---------------------------------
                c = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow)
                ' If the line's angular direction (arcendpta1 − Cbeta) has the same sign as the
                ' trim point's offset from the arc's lower end angle, the arc's end moves;
                ' otherwise its start does.
                If Sign(arcendpta1 - Cbeta) = Sign(arcendptb1 - arcendptb) Then

                    'DONT COMBINE TOO CONFUSING USING 2 ANGLES BETAC AND BETAT SOLVING FOR R7 AND RS
                    'NEW ALWAYS SET FROM PTB1 TO ENDPT IE Data(BetaPc)
                    'NI  ENDPTA1      PTA1    NI        NI    ENDPTA   ENDPTB2 SAME UNCONDITIONAL
                    c.betapt = ptbeta
                    CalcCircleCoords(c.x3, c.y3, c.radius, ptbeta, c.x2, c.y2)
                    'NEW SIMPLIFIED ROUTINE
                    'TEST FOR COINCIDENCE UNLIKE LINE/LINE IS  ALWAYS AT CX2,CY2
                    If System.Math.Abs(c.x2 - Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).x1) < 0.0001 Then
                        'MATCH IN TO IN SET END TO OUT
                        c.z2 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z1
                    Else
                        c.z2 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z2
                    End If
                Else
                    ' NEW SIMPLIFIED ROUTINE
                    c.betapc = ptbeta
                    CalcCircleCoords(c.x3, c.y3, c.radius, ptbeta, c.x1, c.y1)
                    ' The same elevation rule applies to a moved start point.
                    If System.Math.Abs(c.x1 - Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).x1) < 0.0001 Then
                        'MATCH IN TO IN SET BEGIN TO OUT
                        c.z1 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z1
                    Else
                        c.z1 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z2
                    End If
                End If
            Case 2
                'NEW

                ax = pointx - c.x3
                ' ax, ay run from this arc's centre to the trim point, and cx, cy (below) from the
                ' second arc's centre. arcendpta1 is ptbeta, lifted by a turn when betapt ≥
                ' betapc.
                ay = pointy - c.y3
                'CHECK FOR BETAC > BETAT
                If c.betapt < c.betapc Then
                    arcendptb1 = c.betapt
                    arcendpta1 = ptbeta
                Else
                    arcendptb1 = c.betapt
                    arcendpta1 = ptbeta + TWOPI
                End If
                c = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow)
                cx = pointx - c.x3
                cy = pointy - c.y3
                ' If the trim point sits at the second arc's betapt, that arc's betapc (lifted
                ' when needed) is paired with ptbeta.
                If System.Math.Abs(c.betapt - ptbeta) < 0.0001 Then
                    'ONE TRIM IS ENOUGH
                    If c.betapt < c.betapc Then
                        arcendptb2 = c.betapc
                    Else
                        arcendptb2 = c.betapc + TWOPI
                    End If
                    arcendpta2 = ptbeta
                ElseIf Sign(ax) <> Sign(cx) And Sign(ay) <> Sign(cy) Then
                    'BOTH TRIMS NEEDED
                    'TEST IF cendptb IS TRIMMED OUT CLOSER TO BETAPC
                    'CASE FOR NOT TRIM TOO FAR
                    If c.betapt > c.betapc Then
                        c.betapc += TWOPI
                    End If
                    'TEST IF IT IS IN BETAT OR BETAPC & RESET ANGLES

                    'VERY COMPLICATED AND MESSY
                    '--------------------------------------------
                    Dim midpta As Single
                    midpta = ptbeta + PI
                    If midpta > TWOPI Then midpta -= TWOPI
                    If System.Math.Abs(c.betapt - midpta) < 0.0001 Then
                        arcendptb2 = c.betapt
                        arcendpta2 = c.betapc

                    Else
                        arcendptb2 = c.betapc
                        arcendpta2 = c.betapt
                    End If
                Else
                    'ONE TRIM IS ENOUGH
                    arcendptb2 = c.betapt
                    If c.betapt < c.betapc Then
                        arcendpta2 = ptbeta
                    Else
                        arcendpta2 = ptbeta + TWOPI
                    End If
                    'END NEW ROUTINE
                    '----------------------------------------------
                End If
                ''''''ARC 1 ''''''''''''''
                c = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow)

                ' NEW SIMPLIFIED ROUTINE
                If Sign(arcendpta2 - arcendptb2) = Sign(arcendpta1 - arcendptb1) Then
                    'THIS TEST VERIFIES BOTH TRIMS ARE ON SAME SIDE OF c
                    'WARNING QUESTION OF CUSPS NOT YET ACCOUNTED FOR
                    c.betapt = ptbeta
                    CalcCircleCoords(c.x3, c.y3, c.radius, ptbeta, c.x2, c.y2)
                    'NEW SIMPLIFIED ROUTINE
                    If System.Math.Abs(c.x2 - Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).x1) < 0.0001 Then
                        'MATCH OUT TO OUT SET END TO IN
                        c.z2 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z1
                    Else
                        c.z2 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z2
                    End If
                Else


                    c.betapc = (ptbeta)
                    ' NEW SIMPLIFIED ROUTINE
                    CalcCircleCoords(c.x3, c.y3, c.radius, ptbeta, c.x1, c.y1)
                    If System.Math.Abs(c.x1 - Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).x1) < 0.0001 Then
                        'MATCH OUT TO OUT SET END
                        c.z1 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z1  'ODD USES SAME 
                    Else
                        c.z1 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z2  'ODD USES SAME
                        'FROM OPPOSITE ROW TEST
                    End If
                End If
            Case 3

                ' ax, ay are the trim point's offsets from the values CalcArcPI left in
                ' arcendpta/arcendptb, with components under 0.0005 snapped to 0 so Sign returns
                ' 0. CalcSpiralPI then overwrites those two values.
                ax = pointx - arcendpta
                If System.Math.Abs(ax) < 0.0005 Then ax = 0
                ay = pointy - arcendptb
                If System.Math.Abs(ay) < 0.0005 Then ay = 0
                s = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow)
                CalcSpiralPI(s.y3, s.z3, s.x2, s.y2, s.x1, s.y1, arcendpta, arcendptb)
                'arcendpta ARE Sp_pi_x & arcendptb ARE Sp_pi_y   BOTH IN globals 
                'THEY ARE DOUBLE COORDS NO ELEVATIONS IN SPIRALS AT ALL
                '-----------------------------
                cx = arcendpta - pointx
                cy = arcendptb - pointy

                ' The spiral-side offsets use a looser 0.05 tolerance before their signs are
                ' compared.
                If System.Math.Abs(cx) < 0.05 Then cx = 0
                If System.Math.Abs(cy) < 0.05 Then cy = 0
                ''''''SPIRAL''''''''''''''
                ''''''  ARC  '''''''''''''
                c = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow)
                ' If both components agree in sign, the end moves; otherwise the start moves. The
                ' elevation comes from the second object by the same x-only match.
                If System.Math.Sign(cx) = System.Math.Sign(ax) And _
                System.Math.Sign(cy) = System.Math.Sign(ay) Then
                    ' NEW SIMPLIFIED ROUTINE
                    c.betapt = ptbeta
                    CalcCircleCoords(c.x3, c.y3, c.radius, ptbeta, c.x2, c.y2)

                    If System.Math.Abs(c.x2 - Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).x1) < 0.0001 Then
                        'MATCH TO IN
                        c.z2 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z1

                        'UNLIKE MATCH TO IN

                    Else
                        'MATCH TO OUT
                        c.z2 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z2

                    End If
                Else
                    c.betapc = (ptbeta)
                    ' NEW SIMPLIFIED ROUTINE
                    CalcCircleCoords(c.x3, c.y3, c.radius, ptbeta, c.x1, c.y1)

                    If System.Math.Abs(c.x1 - Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).x1) < 0.0001 Then

                        'MATCH FROM IN 

                        c.z1 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z1
                    Else
                        'MATCH FROM OUT NO NEED TO RESET ALREADY IN COMMAND

                        c.z1 = Drawings(CurrentDrawingIndex).ObjectArray(SecondObjectRow).z2
                    End If
                End If
        End Select
        ' A sweep under 0.01 rad after trimming discards the edits and returns the stored row.
        If System.Math.Abs(c.betapc - c.betapt) < 0.01 Then
            ThisArc = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow)
        Else
            ThisArc = c
        End If

    End Sub
End Module
