' Computes connecting curves for a drawing: spirals (with an optional circular arc between them)
' joining two tangent lines, an arc joining a line to a circle, and an arc joining two circles.
' Each routine reads its source objects from Drawings(CurrentDrawingIndex).ObjectArray by row
' number and returns the new geometry through ByRef ObjectType arguments. CalcSpiral2tan,
' ArcLineArc and Arc2Arcs finish with an elevation pass (CalcSpiralElevations or
' CalcCircleElevations) that takes z values from the source objects at the new end points. The
' routines also read shared state: the mouse shift codes, spiralPIx/spiralPIy and the SetDimension
' radius settings. CalcSpiral2tan temporarily rewrites the global CursorX/CursorY. When onerrflag
' is set, a runtime error skips only the failing statement, so outputs can come back partly filled
' instead of raising.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.DirectX.Direct3D
Partial Module FunctionsMath

    ''' <summary>
    ''' Builds two spirals s1 and s2, plus the circular arc between them when arcflag is set,
    ''' joining the lines at rows thisspiraltanrow1 and thisspiraltanrow2. The spirals' first points
    ''' are placed on the fillet circle: at its trimmed ends with an arc, or both at its midpoint
    ''' without one. CalcSpiralFitSC and CalcSpiralPoint then complete each spiral, and the arc is
    ''' fitted between the spirals' first points. If Fillet reports a positive twotanrow, the global
    ''' endflag is set to 1 and nothing else is computed.
    ''' </summary>
    Public Sub CalcSpiral2tan(ByVal thisspiraltanrow1 As Integer, ByVal thisspiraltanrow2 As Integer, ByVal arcflag As Boolean, ByRef s1 As ObjectType, ByRef s2 As ObjectType, ByRef arc As ObjectType)
        If onerrflag Then On Error Resume Next
        Dim slength1 As Single, x As Single, y As Single, twotanrow As Integer, z As Single, twoangle As Single
        Dim linevalue As Single, tanrow1 As Integer, tanrow2 As Integer
        Dim point2betaarc23 As Single, bp As Single, slope2 As Single, k As Single, f As Single, d1 As Single, r As Single
        Dim slope1 As Single, point1x As Single, point1y As Single, n As Integer, slope1betaarc23 As Single
        Dim point2y As Single, point2x As Single, point1betaarc23 As Single, arcy As Single, arcx As Single
        Dim tanpoint1x As Single, tanpoint1y As Single, tanpoint2x As Single, tanpoint2y As Single
        Dim tanpointy As Single, tanpointx As Single, cursorx2 As Single, cursory2 As Single
        Dim twopoint As ObjectType, line2 As ObjectType, tanline As ObjectType

        ' The code below uses line2's center (x3, y3), radius and betapc/betapt angles as the
        ' fillet circle; a positive twotanrow ends the routine before any output is touched.
        Fillet(line2, thisspiraltanrow1, thisspiraltanrow2, twotanrow)
        If twotanrow > 0 Then
            endflag = 1
            Exit Sub
        End If
        ' Working copies, because the rows may be swapped below while the original row numbers are
        ' still passed to CalcSpiralElevations.
        tanrow1 = thisspiraltanrow1
        tanrow2 = thisspiraltanrow2
        If arcflag Then 'If this one is a curve
            ' With the spiral radius setting on, its fixed value replaces the fillet radius before
            ' any point is placed on the circle.
            If SetDimension.SpiralRadius.OnOff Then
                line2.radius = SetDimension.SpiralRadius.Value
            End If
            ' An end angle within 1e-5 of 2π is treated as 0 so the sweep below isn't thrown off
            ' by a full turn.
            If Math.Abs(line2.betapt - PI2) < 0.00001 Then
                z = 0
            Else
                z = line2.betapt
            End If
            ' twoangle is the counterclockwise sweep from betapt to betapc; when betapc is the
            ' smaller angle the sweep crosses 0 and is rebuilt as betapc + 2π − betapt, e.g.
            ' betapt 6.0 and betapc 0.5 give 0.783.
            twoangle = line2.betapc - z
            If twoangle < 0 And line2.betapt > line2.betapc Then
                twoangle = line2.betapc + PI2 - line2.betapt
            End If
            ' Sweeps over 0.7 rad move each arc end inward by a fixed 0.33 rad, leaving sweep −
            ' 0.66 for the arc; smaller sweeps move each end by a quarter, so a 0.4 rad sweep
            ' leaves 0.2 rad.
            If twoangle > 0.7 Then
                d1 = 0.33
                line2.betapc = line2.betapc - d1
                If line2.betapc < 0 Then line2.betapc = line2.betapc + PI2
                line2.betapt = line2.betapt + d1
                If line2.betapt < 0 Then line2.betapt = line2.betapt + PI2
            Else
                line2.betapc = line2.betapc - twoangle / 4.0#
                If line2.betapc < 0 Then line2.betapc = line2.betapc + PI2
                line2.betapt = line2.betapt + twoangle / 4.0#
                If line2.betapt < 0 Then line2.betapt = line2.betapt + PI2
            End If
            ' The spirals' first points (x1, y1) are the moved ends on the circle: s1 at betapc,
            ' s2 at betapt.
            s1.x1 = line2.radius * Math.Cos(line2.betapc) + line2.x3
            s1.y1 = line2.radius * Math.Sin(line2.betapc) + line2.y3
            s2.x1 = line2.radius * Math.Cos(line2.betapt) + line2.x3
            s2.y1 = line2.radius * Math.Sin(line2.betapt) + line2.y3
        Else 'Or if the curve is tangency to tangent
            ' Shift codes 4 and 6 in any of the three mouse handlers reverse the fillet circle
            ' before the midpoint is taken; the same test later flips which way the offset from
            ' spiralPIx/spiralPIy is applied.
            If MouseDownShift = 4 Or MouseDownShift = 6 Or MouseMoveShift = 4 Or MouseMoveShift = 6 Or MouseUpShift = 4 Or MouseUpShift = 6 Then
                ArcReverse(line2)
            End If
            twoangle = line2.betapc - line2.betapt
            If twoangle < 0 And line2.betapt > line2.betapc Then twoangle = line2.betapc + PI2 - line2.betapt
            ' With no arc, both spirals start at the single point halfway through the sweep, d1 =
            ' betapc − twoangle/2 wrapped into 0..2π.
            d1 = line2.betapc - twoangle / 2.0#
            If d1 < 0 Then d1 = d1 + PI2
            If SetDimension.SpiralRadius.OnOff Then
                line2.radius = SetDimension.SpiralRadius.Value
            End If
            s1.x1 = line2.radius * Math.Cos(d1) + line2.x3
            s1.y1 = line2.radius * Math.Sin(d1) + line2.y3
            s2.x1 = s1.x1
            s2.y1 = s1.y1
        End If
        ' Only point1x/point1y and point2x/point2y are kept from the two CalcLine calls; slope1,
        ' linevalue and n from the first call are overwritten by the second.
        twopoint = Drawings(CurrentDrawingIndex).ObjectArray(tanrow1)
        CalcLine(twopoint.x1, twopoint.y1, twopoint.z1, twopoint.x2, twopoint.y2, twopoint.z2, point1x, point1y, slope1, linevalue, n)
        twopoint = Drawings(CurrentDrawingIndex).ObjectArray(tanrow2)
        CalcLine(twopoint.x1, twopoint.y1, twopoint.z1, twopoint.x2, twopoint.y2, twopoint.z2, point2x, point2y, slope1, linevalue, n)
        ' If row 1's point1y is below 1e-6 or above 1e5 in size, the two rows and their values are
        ' swapped so the intersection below starts from the other line.
        If Math.Abs(point1y) < 0.000001 Or Math.Abs(point1y) > 100000.0# Then
            TOMSWAP(tanrow1, tanrow2)
            TOMSWAP(point1y, point2y)
            TOMSWAP(point1x, point2x)
        End If
        ' The global cursor is saved here and restored after both CalcSpiralFitSC calls, since
        ' each call is preceded by moving CursorX/CursorY to an end of line2.
        cursorx2 = CursorX
        cursory2 = CursorY
        twopoint = Drawings(CurrentDrawingIndex).ObjectArray(tanrow1)
        ' When point1x and point2x match, the intersection formula in the other branch would
        ' divide by nearly zero, so the midpoint of row 1's segment is used as tanpointx,
        ' tanpointy instead.
        If Math.Abs(point1x - point2x) < 0.000001 Then
            If twopoint.x1 < twopoint.x2 Then
                tanpointx = twopoint.x1 + (twopoint.x2 - twopoint.x1) / 2.0#
                tanpointy = twopoint.y1 + (twopoint.y2 - twopoint.y1) / 2.0#
            Else
                tanpointx = twopoint.x2 + (twopoint.x1 - twopoint.x2) / 2.0#
                tanpointy = twopoint.y2 + (twopoint.y1 - twopoint.y2) / 2.0#
            End If
            ' Each CalcSpiralFitSC call sees the cursor at the matching end of line2 (x1, y1 for
            ' s1; x2, y2 for s2) and the row object itself as the tangent.
            CursorX = line2.x1
            CursorY = line2.y1
            twopoint = Drawings(CurrentDrawingIndex).ObjectArray(tanrow1)
            CalcSpiralFitSC(line2, tanpointx, tanpointy, twopoint, 0, s1) '//the solid curve at Point 1
            CursorX = line2.x2
            CursorY = line2.y2
            twopoint = Drawings(CurrentDrawingIndex).ObjectArray(tanrow2)
            CalcSpiralFitSC(line2, tanpointx, tanpointy, twopoint, 0, s2) '//the solid curve at Point 2
            ' tanpoint1x, tanpoint1y hold the vector from s1's second point to s2's; it is added
            ' back after CalcSpiralPoint, so the two second points keep this separation.
            tanpoint1x = s2.x2 - s1.x2
            tanpoint1y = s2.y2 - s1.y2
        Else 'Else if the first tangent isn't a straight up & down line then...
            ' Solves point1y + point1x·x = point2y + point2x·x for x, with both differences passed
            ' through CheckZero. For example, 2 + 1·x = 8 − 1·x gives x = 3 and y = 5.
            tanpointx = CheckZero(point2y - point1y) / CheckZero(point1x - point2x)
            tanpointy = point1y + point1x * tanpointx
            CursorX = line2.x1
            CursorY = line2.y1
            ' A temporary line (kc 1) from the intersection to the current end of line2 acts as
            ' the tangent that CalcSpiralFitSC fits to, starting from the spiral's first point
            ' already on the circle.
            tanline.kc = 1
            tanline.x1 = tanpointx
            tanline.y1 = tanpointy
            tanline.x2 = CursorX
            tanline.y2 = CursorY
            CalcSpiralFitSC(line2, s1.x1, s1.y1, tanline, 1, s1) '//the solid curve at Point 1
            CursorX = line2.x2
            CursorY = line2.y2
            tanline.kc = 1
            tanline.x1 = tanpointx
            tanline.y1 = tanpointy
            tanline.x2 = CursorX
            tanline.y2 = CursorY
            CalcSpiralFitSC(line2, s2.x1, s2.y1, tanline, 1, s2) '//the solid curve at Point 2
            tanpoint1x = s2.x2 - s1.x2
            tanpoint1y = s2.y2 - s1.y2
            '//now we have the two tangent points.

            slength1 = Math.Sqrt(tanpoint1x * tanpoint1x + tanpoint1y * tanpoint1y)
            ' The spirals' second points are slength1 apart. The offset y from spiralPIx,
            ' spiralPIy is half that spread divided by the sine of half of π − twoangle. A spread
            ' of 10 with π − twoangle = π/3 gives 10 / 2 / 0.5 = 10.
            twoangle = PI - twoangle
            If twoangle < 0 Then twoangle = twoangle + PI2
            y = Math.Abs(slength1 / 2.0# / Math.Sin(twoangle / 2.0#)) '//the spiral offset dimension
            ' The offset is laid along s1.z3, using sine for x and cosine for y, and the mouse
            ' shift state chooses its sign.
            tanpoint2x = y * Math.Sin(s1.z3) '//offset vector x
            tanpoint2y = y * Math.Cos(s1.z3) '//offset vector y
            If MouseDownShift = 4 Or MouseDownShift = 6 Or MouseMoveShift = 4 Or MouseMoveShift = 6 Or MouseUpShift = 4 Or MouseUpShift = 6 Then
                s1.x2 = spiralPIx + tanpoint2x
                s1.y2 = spiralPIy + tanpoint2y
            Else
                s1.x2 = spiralPIx - tanpoint2x
                s1.y2 = spiralPIy - tanpoint2y
            End If
        End If
        CursorX = cursorx2
        CursorY = cursory2
        ' CalcSpiralPoint is given each spiral's second point, its x3/y3/z3 values and its first
        ' point; s2's second point is placed from the saved separation between the two calls.
        CalcSpiralPoint(s1.x2, s1.y2, s1.x3, s1.y3, s1.z3, s1.y3, s1.x1, s1.y1)
        s2.x2 = s1.x2 + tanpoint1x
        s2.y2 = s1.y2 + tanpoint1y
        CalcSpiralPoint(s2.x2, s2.y2, s2.x3, s2.y3, s2.z3, s2.y3, s2.x1, s2.y1)
        ' Both spirals get kc 3 (the arc below gets kc 2), and all new objects take the current
        ' drawing screen's layer and style.
        s1.kc = 3
        s2.kc = 3
        s1.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
        s1.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
        s2.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
        s2.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
        If arcflag Then 'we know we are drawing a circular curve no matter how you look at it
            ' The arc radius is s1.x3 / (2·s1.y3) taken absolute, e.g. 40 / (2·0.5) = 40; a zero
            ' result becomes 0.01.
            arc.radius = Math.Abs(s1.x3 / (2.0# * s1.y3))
            If arc.radius = 0.0# Then arc.radius = 0.01
            ' The center sits one radius from s1's first point in direction twoangle − π/2, with
            ' twoangle = π/2 − (s1.z3 − s1.y3). The arc runs between the spirals' first points,
            ' and its angles come from those points about that center.
            twoangle = (HALFPI - (s1.z3 - s1.y3))
            arc.x3 = s1.x1 + arc.radius * Math.Sin(twoangle)
            arc.y3 = s1.y1 - arc.radius * Math.Cos(twoangle)
            arc.x1 = s1.x1
            arc.y1 = s1.y1
            arc.x2 = s2.x1
            arc.y2 = s2.y1
            arc.kc = 2
            arc.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
            arc.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
            CalcCircleAngle(arc.x1, arc.y1, arc.x3, arc.y3, arc.betapc)
            CalcCircleAngle(arc.x2, arc.y2, arc.x3, arc.y3, arc.betapt)
        End If
        ' Elevations use the original row numbers, not the possibly swapped tanrow1/tanrow2; the
        ' arc's z1 and z2 are set inside this call.
        CalcSpiralElevations(s1, s2, thisspiraltanrow1, thisspiraltanrow2, arcflag, arc, s1.z1, s1.z2, s2.z1, s2.z2)
    End Sub


    ''' <summary>
    ''' Builds NewArc tangent to the line at LineRow at the point end1x, end1y, sized against the
    ''' circle centered at ArcRow's center. The incoming NewArc.radius is the input radius. exitflag
    ''' comes back True, with only NewArc.radius changed, when the line passes closer to that center
    ''' than ArcRow's own radius.
    ''' </summary>
    Public Sub ArcEOLArc(ByRef NewArc As ObjectType, ByVal LineRow As Integer, ByVal ArcRow As Integer, ByVal end1x As Single, ByVal end1y As Single, ByRef exitflag As Boolean)
        If onerrflag Then On Error Resume Next
        exitflag = False
        Dim gamma As Single, x4 As Single, y4 As Single, w As Single, xl As Single, yl As Single, beta As Single, aamag As Single, bamag As Single, tangentdistance As Single
        Dim xa As Single, ya As Single
        ' w, xa form the line's direction vector and bamag its length; xl, yl run from end1 to the
        ' existing arc's center, at distance aamag.
        w = Drawings(CurrentDrawingIndex).ObjectArray(LineRow).x2 - Drawings(CurrentDrawingIndex).ObjectArray(LineRow).x1
        xa = Drawings(CurrentDrawingIndex).ObjectArray(LineRow).y2 - Drawings(CurrentDrawingIndex).ObjectArray(LineRow).y1 '//line end point to line start point 
        bamag = Math.Sqrt(w * w + xa * xa) '//bamag is the magnitude of the line carrot of the line end point and start point
        xl = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow).x3 - end1x
        yl = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow).y3 - end1y
        aamag = Math.Sqrt(xl * xl + yl * yl)
        Dim px As Single, py As Single
        Dim arcr As ObjectType
        Dim thl1direction As Integer
        Dim newcy As Single, newcx As Single, offset As Single
        Dim laendx As Single, laendy As Single
        laendx = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow).x3
        laendy = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow).y3
        tangentdistance = Drawings(CurrentDrawingIndex).ObjectArray(ArcRow).radius
        ' beta is the angle between the line direction and the vector to the arc center, from the
        ' normalized dot product; with gamma = π/2 − beta, aamag·cos(gamma) is the part of that
        ' vector lying across the line.
        beta = Math.Acos((w * xl + xa * yl) / CheckZero(bamag * aamag))
        gamma = HALFPI - beta
        ' Solves (R − r)² = r² − 2·r·aamag·cos(gamma) + aamag² for r, with R the incoming radius,
        ' so the new center (r off the line at end1) is R − r from the arc center. For R = 10,
        ' aamag = 4 and gamma = 0: r = (100 − 16) / (20 − 8) = 7.
        NewArc.radius = (NewArc.radius * NewArc.radius - aamag * aamag) / (2.0# * NewArc.radius - 2.0# * aamag * Math.Cos(gamma))
        NewArc.radius = Math.Abs(NewArc.radius)
        y4 = xa / bamag
        x4 = w / bamag
        thl1direction = CSng(xl * y4 - yl * x4)
        ' xl·y4 − yl·x4 is the perpendicular distance from the arc center to the line through
        ' end1; when it is below the arc's radius the routine stops with exitflag set.
        If Math.Abs(xl * y4 - yl * x4) < tangentdistance Then
            exitflag = True
            Exit Sub
        End If
        ' thl1direction is the sign of the arc center's side of the line, and the new center is
        ' pushed r along the line's normal (xa, −w)/bamag to that same side.
        thl1direction = Math.Sign((xa * (laendx - end1x) - w * (laendy - end1y)) / bamag)
        y4 = w / bamag
        x4 = xa / bamag
        xl = NewArc.radius * x4
        yl = NewArc.radius * y4
        NewArc.x3 = end1x + xl * thl1direction
        NewArc.y3 = end1y - yl * thl1direction
        ' betapc points from the new center to end1, and betapt toward the existing arc's center.
        CalcCircleAngle(end1x, end1y, NewArc.x3, NewArc.y3, NewArc.betapc)
        CalcCircleAngle(laendx, laendy, NewArc.x3, NewArc.y3, NewArc.betapt)

        ' beta is reused as the angle, about the new center, of whichever line end is not end1.
        arcr = Drawings(CurrentDrawingIndex).ObjectArray(LineRow)
        If Math.Abs(arcr.x1 - end1x) + Math.Abs(arcr.y1 - end1y) < 0.000001 Then
            CalcCircleAngle(arcr.x2, arcr.y2, NewArc.x3, NewArc.y3, beta)
        Else
            CalcCircleAngle(arcr.x1, arcr.y1, NewArc.x3, NewArc.y3, beta)
        End If
        newcx = NewArc.betapc
        ' Angles more than π apart are unwrapped by adding 2π to the smaller. For example, beta
        ' 6.2 and betapc 0.1 become 6.2 and 6.383, so beta − newcx = −0.183 shows the far end lies
        ' just clockwise.
        If Math.Abs(beta - newcx) > PI Then
            If beta > newcx Then
                newcx = newcx + PI2
            Else
                beta = beta + PI2
            End If
        End If
        ' betapc and betapt are swapped when betapt is larger and the signs of beta − newcx and
        ' betapt − betapc differ, or when betapt is not larger and those signs match; newcx keeps
        ' the pre-swap betapc.
        If NewArc.betapt > NewArc.betapc Then
            If Math.Sign(beta - newcx) <> Math.Sign(NewArc.betapt - NewArc.betapc) Then Call TOMSWAP(NewArc.betapt, NewArc.betapc)
        Else
            If Math.Sign(beta - newcx) = Math.Sign(NewArc.betapt - NewArc.betapc) Then Call TOMSWAP(NewArc.betapt, NewArc.betapc)
        End If
        ' End points are recomputed from the center, radius and final angles, so x1, y1 always
        ' sits at betapc, even after a swap.
        CalcCircleCoords(NewArc.x3, NewArc.y3, NewArc.radius, NewArc.betapc, NewArc.x1, NewArc.y1)
        CalcCircleCoords(NewArc.x3, NewArc.y3, NewArc.radius, NewArc.betapt, NewArc.x2, NewArc.y2)
        NewArc.kc = 2
        ArcReverse(NewArc)
    End Sub

    ''' <summary>
    ''' Builds TheNewArc tangent to the line at TheLineRow and the circle at TheArcRow, on the side
    ''' chosen by the pick point pointx, pointy. The tangent points are also returned in apcx/apcy
    ''' (at angle gamma) and aptx/apty (at angle delta). These are captured before the end-order
    ''' swaps, so they need not match TheNewArc's x1/y1 and x2/y2. The global exitflag is cleared
    ''' and never set here.
    ''' </summary>
    Public Sub ArcLineArc(ByRef TheNewArc As ObjectType, ByVal pointx As Single, ByVal pointy As Single, ByVal TheLineRow As Integer, ByVal TheArcRow As Integer, ByRef apcx As Single, ByRef apcy As Single, ByRef aptx As Single, ByRef apty As Single)
        If onerrflag Then On Error Resume Next
        Dim offset As Single, newL2 As Single, f1 As Single, newarcradius As Single
        Dim tempyL1 As Single, tempxL1 As Single, tempxarc As Single, tempyarc As Single
        Dim linedx As Single, linedy As Single, bamag As Single, beta As Single
        Dim arccenterx As Single, arccentery As Single, arcr As Single
        Dim ttan As Single, footx As Single, footy As Single, pointdx As Single, pointdy As Single, pointoffset As Single
        Dim arcdirection As Integer, newdirection As Integer, radiussign As Integer, pointside As Integer, footside As Integer
        Dim arcradius As Single, tangentx As Single, centerx As Single, centery As Single, gamma As Single, delta As Single
        Dim startx As Single, starty As Single, endx As Single, endy As Single
        Dim cL1 As ObjectType, cL2 As ObjectType

        exitflag = False
        cL1 = Drawings(CurrentDrawingIndex).ObjectArray(TheLineRow)
        tempxL1 = cL1.x1
        tempyL1 = cL1.y1
        tempxarc = cL1.x2
        tempyarc = cL1.y2
        cL2 = Drawings(CurrentDrawingIndex).ObjectArray(TheArcRow)
        arccenterx = cL2.x3
        arccentery = cL2.y3
        arcr = cL2.radius
        linedx = tempxarc - tempxL1
        linedy = tempyarc - tempyL1
        bamag = Math.Sqrt(linedx * linedx + linedy * linedy)
        ' A vertical line gets beta = −π/2, and its y values are swapped when it points up so its
        ' direction matches that angle; otherwise Atan gives beta in (−π/2, π/2).
        If linedx = 0.0# Then
            beta = -HALFPI
            If linedy > 0 Then TOMSWAP(tempyL1, tempyarc) : linedy = -linedy
        Else
            beta = Math.Atan(linedy / linedx)
        End If
        ' ttan is the arc center's signed distance from the line (cross product over length) and
        ' arcdirection its sign. pointoffset and newdirection are the same for the pick point, and
        ' offset is the pick point's distance from the arc center.
        ttan = (linedy * (arccenterx - tempxL1) - linedx * (arccentery - tempyL1)) / bamag
        ' The arc center is moved ttan along (sin beta, −cos beta); when linedx is positive, this
        ' lands on the foot of the perpendicular on the line.
        footx = arccenterx - ttan * Math.Sin(beta)
        footy = arccentery + ttan * Math.Cos(beta)
        pointdx = arccenterx - pointx
        pointdy = arccentery - pointy
        offset = Math.Sqrt(pointdx * pointdx + pointdy * pointdy)
        arcdirection = Math.Sign(ttan)
        pointoffset = (linedy * (pointx - tempxL1) - linedx * (pointy - tempyL1)) / bamag
        newdirection = Math.Sign((linedy * (pointx - tempxL1) - linedx * (pointy - tempyL1)) / bamag) 'bottom line direction
        ' radiussign is +1 when the circle reaches past the line (radius above |ttan|) and −1 when
        ' it stays clear of it.
        radiussign = Math.Sign(arcr - Math.Abs(ttan))
        ' footside is the sign of −(pick − foot)·(cos beta, sin beta), i.e. which way along the
        ' line the pick point lies from the foot.
        footside = Math.Sign((pointx - footx) * Math.Sin(beta - HALFPI) - (pointy - footy) * Math.Cos(beta - HALFPI))
        ' Circle clear of the line: the radius defaults to twice the pick's distance from the
        ' line, raised so its diameter spans the needed gap. For example, ttan 10, arcr 4 and a
        ' pick 1 from the line with footside·newdirection = 1 gives 2, raised to (10 − 4)/2 = 3.
        If radiussign = -1 Then
            If SetDimension.CircleRadius.OnOff Then 'will change if settings are changed
                arcradius = SetDimension.CircleRadius.Value
            Else
                arcradius = Math.Abs(pointoffset) * 2.0#
                If footside * newdirection = 1 And 2.0# * arcradius < Math.Abs(ttan) - arcr Then arcradius = (Math.Abs(ttan) - arcr) / 2.0#
                If footside * newdirection = -1 And 2.0# * arcradius < Math.Abs(ttan) + arcr Then arcradius = (Math.Abs(ttan) + arcr) / 2.0#
            End If
            ' tangentx is the new center's distance from the arc center across the line, and newL2
            ' is the center-to-center distance for tangency. newarcradius is the remaining
            ' distance along the line by Pythagoras, or 0 when the square is not positive. In the
            ' example above, 7² − 7² = 0, so the center sits on the perpendicular.
            tangentx = Math.Abs(ttan) - arcradius
            newL2 = arcradius + newdirection * footside * arcr
            f1 = newL2 * newL2 - tangentx * tangentx
            If f1 <= 0 Then
                newarcradius = 0.0#
            Else
                newarcradius = CSng(Math.Sqrt(f1))
            End If
        Else
            ' Circle crossing the line: the radius defaults to the pick's distance from the line.
            ' A pick outside the circle gives external tangency, with newL2 = r + arcr.
            If SetDimension.CircleRadius.OnOff Then 'will change if settings are changed
                arcradius = SetDimension.CircleRadius.Value
            Else
                arcradius = Math.Abs(pointoffset)
            End If
            If offset > arcr Then
                tangentx = Math.Abs(ttan) - newdirection * arcdirection * arcradius
                newL2 = arcradius + arcr
                newarcradius = CSng(Math.Sqrt(0.000000000001 + newL2 * newL2 - tangentx * tangentx))
            Else
                ' A pick inside the circle gives internal tangency (newL2 = arcr − r). The radius
                ' is first capped so its diameter fits between the line and the circle's far side,
                ' at most (arcr + |ttan|)/2.
                If newdirection = 1 And arcdirection = 1 And 2.0# * arcradius > arcr + ttan Then arcradius = (arcr + ttan) / 2.0#
                If newdirection = 1 And arcdirection - 1 And 2.0# * arcradius > arcr + ttan Then arcradius = (arcr + ttan) / 2.0#
                If newdirection = -1 And arcdirection = 1 And 2.0# * arcradius > arcr - ttan Then arcradius = (arcr - ttan) / 2.0#
                If newdirection = -1 And arcdirection = -1 And 2.0# * arcradius > arcr - ttan Then arcradius = (arcr - ttan) / 2.0#
                If 2.0# * arcradius > arcr + Math.Abs(ttan) Then arcradius = (arcr + Math.Abs(ttan)) / 2.0#
                ' Here the fixed radius setting is applied after the caps, so a set value is used
                ' even when it exceeds them.
                If SetDimension.CircleRadius.OnOff Then 'will change if settings are changed
                    arcradius = SetDimension.CircleRadius.Value
                End If
                tangentx = Math.Abs(ttan) - newdirection * arcdirection * arcradius
                newL2 = arcr - arcradius
                f1 = newL2 * newL2 - tangentx * tangentx
                If f1 <= 0 Then
                    newarcradius = 0.0#
                Else
                    newarcradius = CSng(Math.Sqrt(f1))
                End If
            End If
        End If
        ' The new center steps from the arc center back toward the line by tangentx and along it
        ' by newarcradius, signed by arcdirection and footside.
        centerx = arccenterx + arcdirection * (-tangentx * Math.Sin(beta) - arcdirection * footside * newarcradius * Math.Cos(beta))
        centery = arccentery + arcdirection * (tangentx * Math.Cos(beta) - arcdirection * footside * newarcradius * Math.Sin(beta)) 'centerx and centery are coordinate of the arc center
        ' gamma points from the new center toward the arc center, and delta along the line's
        ' normal beta + π/2·arcdirection. In the crossing case, delta turns by π when pick and arc
        ' center are on opposite sides of the line, and gamma turns by π when the pick is inside
        ' the circle.
        gamma = ARTAN(arccenterx - centerx, arccentery - centery)
        delta = beta + HALFPI * arcdirection
        pointside = Math.Sign(arcr - offset)
        If radiussign = 1 Then
            If radiussign * arcdirection * newdirection = -1 Then delta = CSng(delta + PI)
            If pointside = 1 Then gamma = CSng(gamma + PI)
        End If
        ' Both angles are wrapped into 0..2π before the ends are placed at arcradius around the
        ' new center.
        If gamma < 0 Then gamma = CSng(gamma + PI2)
        If delta < 0 Then delta = CSng(delta + PI2)
        If gamma > PI2 Then gamma = CSng(gamma - PI2)
        If delta > PI2 Then delta = CSng(delta - PI2)
        startx = CSng(centerx + arcradius * Math.Cos(gamma))
        starty = CSng(centery + arcradius * Math.Sin(gamma))
        endx = CSng(centerx + arcradius * Math.Cos(delta))
        endy = CSng(centery + arcradius * Math.Sin(delta))
        apcx = startx
        apcy = starty 'the outputs
        aptx = endx
        apty = endy
        ' Up to four swaps follow, the last unconditional, so the ends trade places whenever an
        ' even number of the three conditions hold, including none.
        If radiussign = 1 And pointside = 1 Then
            Call TOMSWAP(gamma, delta)
            Call TOMSWAP(startx, endx)
            Call TOMSWAP(starty, endy)
        End If
        If radiussign = 1 And newdirection * arcdirection = -1 Then
            Call TOMSWAP(gamma, delta)
            Call TOMSWAP(startx, endx)
            Call TOMSWAP(starty, endy)
        End If
        If footside * arcdirection = -1 Then
            Call TOMSWAP(gamma, delta)
            Call TOMSWAP(startx, endx)
            Call TOMSWAP(starty, endy)
        End If
        Call TOMSWAP(gamma, delta)
        Call TOMSWAP(startx, endx)
        Call TOMSWAP(starty, endy)
        TheNewArc.x3 = centerx
        TheNewArc.y3 = centery
        TheNewArc.betapc = gamma
        TheNewArc.betapt = delta
        TheNewArc.x1 = startx
        TheNewArc.y1 = starty
        TheNewArc.x2 = endx
        TheNewArc.y2 = endy
        TheNewArc.radius = arcradius
        TheNewArc.kc = 2
        ' End elevations are taken from the line and circle rows before ArcReverse is applied.
        CalcCircleElevations(TheNewArc, TheLineRow, TheArcRow, TheNewArc.z1, TheNewArc.z2)
        ArcReverse(TheNewArc)
    End Sub


    ''' <summary>
    ''' Builds TheConnectingArc tangent to the circles at TheArc1Row and TheArc2Row. Its radius and
    ''' sides are chosen from where the pick point falls relative to the line through the two
    ''' centers. arc3angle carries the new radius, and arc1x/arc1y and arc2x/arc2y are reused for
    ''' the new center and the end angles once the inputs are read.
    ''' </summary>
    Public Sub Arc2Arcs(ByVal pointx As Single, ByVal pointy As Single, ByVal TheArc1Row As Integer, ByVal TheArc2Row As Integer, ByRef TheConnectingArc As ObjectType)
        If onerrflag Then On Error Resume Next
        Dim gamma As Single, delta As Single, Psi As Single, arc3angle As Single, arcdirection As Integer
        Dim beta As Single, radius1 As Single, radius2 As Single, aamag As Single, bamag As Single, radius3 As Single
        Dim direction1 As Integer, direction2 As Integer, cyp As Single, temp12 As Single
        Dim xD As Single, yD As Single, zD As Single, arc1radius As Single, arc1x As Single, arc1y As Single, arc2radius As Single, arc2y As Single, arc2x As Single
        Dim realarc1 As ObjectType, realarc2 As ObjectType

        realarc1 = Drawings(CurrentDrawingIndex).ObjectArray(TheArc1Row)
        arc1x = realarc1.x3
        arc1y = realarc1.y3
        arc1radius = realarc1.radius
        realarc2 = Drawings(CurrentDrawingIndex).ObjectArray(TheArc2Row)
        arc2x = realarc2.x3
        arc2y = realarc2.y3
        arc2radius = realarc2.radius
        ' Circles are ordered so circle 1 has the smaller center x; with equal x, circle 2 is made
        ' the higher one and Psi = π/2. Otherwise zD is positive, so Atan(cyp/zD) is the true
        ' direction from center 1 to center 2.
        If arc2x < arc1x Then
            TOMSWAP(arc1x, arc2x)
            TOMSWAP(arc1y, arc2y)
            TOMSWAP(arc1radius, arc2radius)
        End If
        zD = arc2x - arc1x
        cyp = arc2y - arc1y
        aamag = Math.Sqrt(zD * zD + cyp * cyp)
        If zD = 0.0# Then
            Psi = HALFPI
            If cyp < 0 Then
                TOMSWAP(arc1y, arc2y)
                TOMSWAP(arc1radius, arc2radius)
            End If
        Else
            Psi = Math.Atan(cyp / zD)
        End If
        ' yD is the pick's signed distance across the center line, and xD its distance along it
        ' from center 1; arcdirection takes the side opposite yD's sign.
        yD = CSng((pointx - arc1x) * Math.Sin(Psi) - (pointy - arc1y) * Math.Cos(Psi))
        xD = CSng((pointx - arc1x) * Math.Sin(Psi + HALFPI) - (pointy - arc1y) * Math.Cos(Psi + HALFPI))
        arcdirection = 0 - Math.Sign(yD)
        ' The default radius grows faster than the pick's distance from the center line: |yD| = 16
        ' gives 16^1.25 = 32.
        If SetDimension.CircleRadius.OnOff Then 'will change if settings are changed
            arc3angle = SetDimension.CircleRadius.Value
        Else
            arc3angle = CSng(Math.Abs(yD) ^ 1.25)
        End If
        ' Breakpoints along the center line: ±arc1radius bound circle 1, and aamag ± arc2radius
        ' bound circle 2. radius1 and radius2 are the new center's distances from centers 1 and 2:
        ' R + r for a circle touched from outside, R − r for one held inside the new circle.
        temp12 = -arc1radius
        radius3 = arc1radius
        cyp = aamag - arc2radius
        zD = aamag + arc2radius
        ' Overlapping circles: a radius whose diameter exceeds aamag plus both radii encloses both
        ' and flips the side; otherwise the new circle touches both from outside.
        Select Case aamag
            Case Is < arc1radius + arc2radius
                If 2.0# * arc3angle > aamag + arc1radius + arc2radius Then
                    arcdirection = 0 - arcdirection
                    radius1 = CSng(arc3angle - arc1radius)
                    radius2 = CSng(arc3angle - arc2radius)
                Else
                    radius1 = CSng(arc3angle + arc1radius)
                    radius2 = CSng(arc3angle + arc2radius)
                End If
            ' Circles just touching (within 1e-7): a pick between the outer ends forces R = r1 +
            ' r2, and one beyond them raises R to half the overall span; both circles end up
            ' inside.
            Case Is < arc1radius + arc2radius + 0.0000001
                If xD >= temp12 And xD <= zD Then arc3angle = CSng(arc1radius + arc2radius) 'if two circles are tangent to each other
                If (xD <= temp12 Or xD >= zD) And 2.0# * arc3angle < aamag + arc1radius + arc2radius Then arc3angle = CSng((aamag + arc1radius + arc2radius) / 2.0#)
                radius1 = CSng(arc3angle - arc1radius)
                radius2 = CSng(arc3angle - arc2radius)
            ' Separate circles, by xD region. Beyond either circle, both lie inside the new
            ' circle. Inside circle 1, circle 1 is touched from outside and circle 2 held inside;
            ' between them, both are outside; inside circle 2, the reverse of circle 1's case.
            ' Each region raises R to the half-span it needs. With aamag 10, r1 2, r2 3 between
            ' them, R = 2.5 and radius1 4.5 plus radius2 5.5 equal 10, so the center lands on the
            ' center line.
            Case Else
                If (xD <= temp12 Or xD >= zD) And 2.0# * arc3angle < aamag + arc1radius + arc2radius Then 'when the line is not in the between position
                    arc3angle = CSng((aamag + arc1radius + arc2radius) / 2.0#)
                    radius1 = CSng(arc3angle - arc1radius)
                    radius2 = CSng(arc3angle - arc2radius)
                End If
                If xD <= temp12 Or xD >= zD Then
                    radius1 = CSng(arc3angle - arc1radius)
                    radius2 = CSng(arc3angle - arc2radius)
                End If
                If xD >= temp12 And xD <= radius3 And 2.0# * arc3angle < aamag - arc1radius + arc2radius Then
                    arc3angle = CSng((aamag - arc1radius + arc2radius) / 2.0#)
                    radius1 = CSng(arc3angle + arc1radius)
                    radius2 = CSng(arc3angle - arc2radius)
                End If
                If xD >= temp12 And xD < radius3 Then
                    radius1 = CSng(arc3angle + arc1radius)
                    radius2 = CSng(arc3angle - arc2radius)
                End If
                If xD >= radius3 And xD < cyp And 2.0# * arc3angle < aamag - arc1radius - arc2radius Then
                    arc3angle = CSng((aamag - arc1radius - arc2radius) / 2.0#)
                    radius1 = CSng(arc3angle + arc1radius)
                    radius2 = CSng(arc3angle + arc2radius)
                End If
                If xD >= radius3 And xD < cyp Then
                    radius1 = CSng(arc3angle + arc1radius)
                    radius2 = CSng(arc3angle + arc2radius)
                End If
                If xD >= cyp And xD < zD And 2.0# * arc3angle < aamag + arc1radius - arc2radius Then
                    arc3angle = CSng((aamag + arc1radius - arc2radius) / 2.0#)
                    radius1 = CSng(arc3angle - arc1radius)
                    radius2 = CSng(arc3angle + arc2radius)
                End If
                If xD >= cyp And xD < zD Then
                    radius1 = CSng(arc3angle - arc1radius)
                    radius2 = CSng(arc3angle + arc2radius)
                End If
        End Select
        ' direction1 is +1 only when the pick lies past circle 2's far side; with arcdirection, it
        ' picks which of the two mirror-image centers is used.
        If xD > zD Then
            direction1 = 1
        Else
            direction1 = -1
        End If
        ' The fixed radius setting is re-applied after the Select, so the drawn radius is the
        ' setting even where a region raised arc3angle, while radius1 and radius2 keep the raised
        ' value.
        If SetDimension.CircleRadius.OnOff Then
            arc3angle = SetDimension.CircleRadius.Value
        End If
        ' The three centers form a triangle with sides aamag, radius1 and radius2; beta is applied
        ' at center 1 to place the new center radius1 away, and delta on center 2's side for the
        ' other end angle.
        Call Lawofcosines(radius2, radius1, aamag, gamma)
        Call Lawofcosines(aamag, radius1, radius2, beta)
        Call Lawofcosines(aamag, radius2, radius1, delta)
        arc1x = CSng(arc1x + radius1 * Math.Cos(Psi - direction1 * arcdirection * beta))
        arc1y = CSng(arc1y + radius1 * Math.Sin(Psi - direction1 * arcdirection * beta))
        ' arc2x is the direction from the new center back to center 1 (π plus the placement
        ' angle), and arc2y is built from Psi and delta. They are swapped when arcdirection is −1
        ' and passed through Properangle into betapc/betapt, while the end points use the raw
        ' angles.
        arc2y = Psi + direction1 * arcdirection * delta
        arc2x = CSng(PI + Psi - direction1 * arcdirection * beta)
        If arcdirection = -1 Then Call TOMSWAP(arc2y, arc2x)
        TheConnectingArc.betapc = Properangle(arc2y)
        TheConnectingArc.betapt = Properangle(arc2x)
        TheConnectingArc.x1 = arc1x + arc3angle * Math.Cos(arc2y)
        TheConnectingArc.y1 = arc1y + arc3angle * Math.Sin(arc2y)
        TheConnectingArc.x2 = arc1x + arc3angle * Math.Cos(arc2x)
        TheConnectingArc.y2 = arc1y + arc3angle * Math.Sin(arc2x)
        TheConnectingArc.x3 = arc1x
        TheConnectingArc.y3 = arc1y
        TheConnectingArc.radius = arc3angle
        ' As in ArcLineArc, elevations are fetched before ArcReverse.
        CalcCircleElevations(TheConnectingArc, TheArc1Row, TheArc2Row, TheConnectingArc.z1, TheConnectingArc.z2)
        ArcReverse(TheConnectingArc)
    End Sub

    ''' <summary>
    ''' Returns z values for NewArc's two ends from the objects at rows l1rownum and l2rownum. It
    ''' tests whether the arc's start lies on the first object, within 0.001 summed x and y distance
    ''' of the point GetLinePoint or GetCirclePoint returns. If so, the end is measured on the
    ''' second object; otherwise the start is measured on the second and the end on the first. kc 1
    ''' is read as a line and 2 as a circle; for any other kc on the first object, both z values
    ''' come back 0.
    ''' </summary>
    Public Sub CalcCircleElevations(ByVal NewArc As ObjectType, ByVal l1rownum As Integer, ByVal l2rownum As Integer, ByRef NewZ1 As Single, ByRef NewZ2 As Single)
        If onerrflag Then On Error Resume Next
        Dim NewL1 As ObjectType, NewL2 As ObjectType
        Dim line1x As Single, line1y As Single, line1z As Single, line2x As Single, line2y As Single, line2z As Single

        Select Case Drawings(CurrentDrawingIndex).ObjectArray(l1rownum).kc
            Case 1
                GetLinePoint(NewArc.x1, NewArc.y1, Drawings(CurrentDrawingIndex).ObjectArray(l1rownum), line1x, line1y, line1z)
                If Math.Abs(NewArc.x1 - line1x) + Math.Abs(NewArc.y1 - line1y) < 0.001 Then
                    If Drawings(CurrentDrawingIndex).ObjectArray(l2rownum).kc = 1 Then
                        GetLinePoint(NewArc.x2, NewArc.y2, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line2x, line2y, line2z)
                    Else
                        GetCirclePoint(NewArc.x2, NewArc.y2, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line2x, line2y, line2z)
                    End If
                Else
                    If Drawings(CurrentDrawingIndex).ObjectArray(l2rownum).kc = 1 Then
                        GetLinePoint(NewArc.x1, NewArc.y1, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line1x, line1y, line1z)
                    Else
                        GetCirclePoint(NewArc.x1, NewArc.y1, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line1x, line1y, line1z)
                    End If
                    If Drawings(CurrentDrawingIndex).ObjectArray(l1rownum).kc = 1 Then
                        GetLinePoint(NewArc.x2, NewArc.y2, Drawings(CurrentDrawingIndex).ObjectArray(l1rownum), line2x, line2y, line2z)
                    Else
                        GetCirclePoint(NewArc.x2, NewArc.y2, Drawings(CurrentDrawingIndex).ObjectArray(l1rownum), line2x, line2y, line2z)
                    End If
                End If
            Case 2
                GetCirclePoint(NewArc.x1, NewArc.y1, Drawings(CurrentDrawingIndex).ObjectArray(l1rownum), line1x, line1y, line1z)
                If Math.Abs(NewArc.x1 - line1x) + Math.Abs(NewArc.y1 - line1y) < 0.001 Then
                    If Drawings(CurrentDrawingIndex).ObjectArray(l2rownum).kc = 1 Then
                        GetLinePoint(NewArc.x2, NewArc.y2, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line2x, line2y, line2z)
                    Else
                        GetCirclePoint(NewArc.x2, NewArc.y2, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line2x, line2y, line2z)
                    End If
                Else
                    GetCirclePoint(NewArc.x1, NewArc.y1, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line1x, line1y, line1z)
                    If Drawings(CurrentDrawingIndex).ObjectArray(l1rownum).kc = 1 Then
                        GetLinePoint(NewArc.x2, NewArc.y2, Drawings(CurrentDrawingIndex).ObjectArray(l1rownum), line2x, line2y, line2z)
                    Else
                        GetCirclePoint(NewArc.x2, NewArc.y2, Drawings(CurrentDrawingIndex).ObjectArray(l1rownum), line2x, line2y, line2z)
                    End If
                End If
        End Select
        NewZ1 = line1z
        NewZ2 = line2z
    End Sub


    ''' <summary>
    ''' Sets elevations for two spirals, and for the arc between them when arcflag is set. Each
    ''' spiral's second point is measured on one of the two tangent lines, using the same 0.001
    ''' ownership test as CalcCircleElevations. The spirals' first points then get elevations by a
    ''' straight grade along the path; with no arc, both take the midpoint of the two end
    ''' elevations.
    ''' </summary>
    Public Sub CalcSpiralElevations(ByVal NewSpiral1 As ObjectType, ByVal NewSpiral2 As ObjectType, ByVal l1rownum As Integer, ByVal l2rownum As Integer, ByVal arcflag As Boolean, ByRef arc As ObjectType, ByRef NewSpiral1Z1 As Single, ByRef NewSpiral1Z2 As Single, ByRef NewSpiral2Z1 As Single, ByRef NewSpiral2Z2 As Single)
        If onerrflag Then On Error Resume Next
        Dim NewL1 As ObjectType, NewL2 As ObjectType
        Dim line1x As Single, line1y As Single, line1z As Single, line2x As Single, line2y As Single, line2z As Single, arcz As Single

        GetLinePoint(NewSpiral1.x2, NewSpiral1.y2, Drawings(CurrentDrawingIndex).ObjectArray(l1rownum), line1x, line1y, NewSpiral1Z2)
        If Math.Abs(NewSpiral1.x2 - line1x) + Math.Abs(NewSpiral1.y2 - line1y) < 0.001 Then
            GetLinePoint(NewSpiral2.x2, NewSpiral2.y2, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line1x, line1y, NewSpiral2Z2)
        Else
            GetLinePoint(NewSpiral2.x2, NewSpiral2.y2, Drawings(CurrentDrawingIndex).ObjectArray(l1rownum), line1x, line1y, NewSpiral2Z2)
            GetLinePoint(NewSpiral1.x2, NewSpiral1.y2, Drawings(CurrentDrawingIndex).ObjectArray(l2rownum), line1x, line1y, NewSpiral1Z2)
        End If
        If arcflag Then
            Dim thickness As Single, differentiate As Single, arcdirection As Single
            ' The grade runs over spiral, arc and spiral, with NewSpiral1.x3 taken as each
            ' spiral's length and radius × sweep as the arc's. E.g. ends 100 and 110, x3 20,
            ' radius 50 and sweep 0.4: the total is 60, so the first points get 103.33 and 106.67,
            ' which also become the arc's z1 and z2.
            differentiate = NewSpiral2Z2 - NewSpiral1Z2
            ' Sweep from betapt to betapc, adding 2π when it crosses 0.
            If arc.betapc > arc.betapt Then
                arcdirection = arc.betapc - arc.betapt
            Else
                arcdirection = arc.betapc + PI2 - arc.betapt
            End If
            thickness = arc.radius * arcdirection
            thickness = 2.0# * NewSpiral1.x3 + thickness
            NewSpiral1Z1 = NewSpiral1Z2 + NewSpiral1.x3 * (differentiate / thickness)
            NewSpiral2Z1 = NewSpiral1Z2 + (NewSpiral1.x3 + arc.radius * arcdirection) * (differentiate / thickness)
            arc.z1 = NewSpiral1Z1
            arc.z2 = NewSpiral2Z1
        Else
            ' Without an arc, both spirals meet at one point, so both first-point elevations are
            ' the average of the two end elevations.
            NewSpiral1Z1 = NewSpiral1Z2 + (NewSpiral2Z2 - NewSpiral1Z2) / 2.0#
            NewSpiral2Z1 = NewSpiral1Z1
        End If
    End Sub

End Module
