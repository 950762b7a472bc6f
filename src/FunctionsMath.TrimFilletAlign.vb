' Geometry routines for editing drawing objects: trimming a line against a line, arc or spiral,
' building a fillet arc between two lines in two ways, moving and turning an object or a whole
' figure onto another object's end, and intersecting a line with a circle. Each routine reads rows
' from Drawings(CurrentDrawingIndex).ObjectArray. TrimLine and the fillet routines return their
' result through ByRef parameters and do not write the array themselves. AlignObjects writes
' through SaveObject or only draws a preview. Shared state is read and written along the way:
' CursorX and CursorY, MasterCol, SetDimension, the shared variables l, c and s, and
' spiralPIx/spiralPIy. When onerrflag is set, runtime errors are skipped and execution carries on
' with whatever values were already computed.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.DirectX
Partial Module FunctionsMath

    ''' <summary>
    ''' Moves one end of the line at LineRow onto the trim point (pointx, pointy), which lies on the
    ''' object at TrimatObjectRow. A reference point on that object, away from the trim point, is
    ''' compared with both ends of the line to decide which end survives. The kept end always ends
    ''' up as x1/y1/z1 and the trim point as x2/y2. The trimmed copy is returned in thisline and the
    ''' stored row is left untouched.
    ''' </summary>
    Public Sub TrimLine(ByRef thisline As ObjectType, ByVal LineRow As Integer, ByVal TrimatObjectRow As Integer, ByVal pointx As Single, ByVal pointy As Single)

        Dim rownum As Integer
        Dim arraynum As Integer
        Dim operatingmode As Boolean
        Dim rowisLocked As Boolean
        Dim dx1 As Single
        Dim dy1 As Single
        Dim linelen As Single
        Dim line2len As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim dx2 As Single
        Dim dy2 As Single
        Dim len1 As Single
        Dim len2 As Single
        Dim ptlen1 As Single
        Dim dzx As Single
        Dim dzy As Single
        Dim dxyz As Single
        Dim pointx1 As Single
        Dim beta0 As Single
        Dim ptlinepirad As Single
        Dim deltap1x As Single
        Dim deltap1y As Single
        Dim SafeDiv As Single

        If onerrflag Then On Error Resume Next

        rownum = LineRow
        arraynum = 0
        operatingmode = True
        ' A locked row returns the stored line, so any changes the caller made in thisline are
        ' discarded.
        Call CheckLocked(rownum, arraynum, operatingmode, rowisLocked)
        If rowisLocked Then thisline = Drawings(CurrentDrawingIndex).ObjectArray(LineRow) : Exit Sub
        ' These deltas come from the thisline passed in, not the stored row, and are used at the
        ' end to rescale the elevation. dxyz is negated whenever the two ends are swapped, so it
        ' always runs from the kept end.
        dzx = thisline.x2 - thisline.x1
        dzy = thisline.y2 - thisline.y1
        dxyz = thisline.z2 - thisline.z1

        ' For any other kind of trimming object the routine exits, and thisline comes back exactly
        ' as it was passed.
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(TrimatObjectRow).kc

            Case ObjectEnum.Line1
                l = Drawings(CurrentDrawingIndex).ObjectArray(TrimatObjectRow)
                ' The reference point is whichever end of the trimming line is not the trim point.
                ' A match is a summed x and y difference under 1e-6.
                If Math.Abs(l.x1 - pointx) + Math.Abs(l.y1 - pointy) < 0.000001 Then
                    x1 = l.x2
                    y1 = l.y2
                Else
                    x1 = l.x1
                    y1 = l.y1
                End If

            Case ObjectEnum.CircleArc2
                c = Drawings(CurrentDrawingIndex).ObjectArray(TrimatObjectRow)
                ' pointx1 receives the trim point's angle about the arc centre. beta0 is set 0.2
                ' rad away from it, and CalcArcPI on the two angles gives the reference point. The
                ' step goes backwards when the trim point sits at angle 0 of a full circle, or at
                ' the betapc end; otherwise it goes forwards.
                Call CalcCircleAngle(pointx, pointy, c.x3, c.y3, pointx1)

                If Math.Abs(pointx1) < 0.00001 And Math.Abs(c.betapc) > 2 * Pi - 0.0001 Then
                    beta0 = pointx1 - 0.2
                ElseIf Math.Abs(pointx1 - c.betapc) < 0.0001 Then
                    beta0 = pointx1 - 0.2
                Else
                    beta0 = pointx1 + 0.2
                End If
                Call CalcArcPI(c.radius, c.x3, c.y3, pointx1, beta0, x1, y1)

            Case ObjectEnum.Spiral3
                s = Drawings(CurrentDrawingIndex).ObjectArray(TrimatObjectRow)

                ' For a spiral, the reference point is whatever CalcSpiralPI returns for these
                ' spiral fields.
                Call CalcSpiralPI(s.y3, s.z3, s.x2, s.y2, s.x1, s.y1, x1, y1)

            Case Else
                Exit Sub

        End Select

        ' The edit starts again from the stored line, not from thisline. From here on x1 and y1
        ' hold the reference point, not the line's start.
        l = Drawings(CurrentDrawingIndex).ObjectArray(LineRow)
        dx1 = l.x1 - x1
        ' Differences smaller than 1e-6 are snapped to zero so that Math.Sign reports 0 for nearly
        ' aligned coordinates and the side tests below stay stable.
        SafeDiv = 0.000001
        If Math.Abs(dx1) < SafeDiv Then dx1 = 0
        dy1 = l.y1 - y1
        If Math.Abs(dy1) < SafeDiv Then dy1 = 0
        ' linelen and line2len are squared distances from the reference point to the line's start
        ' and end. ptlen1 is the squared distance to the trim point.
        linelen = dx1 * dx1 + dy1 * dy1
        dx2 = l.x2 - x1
        If Math.Abs(dx2) < SafeDiv Then dx2 = 0
        dy2 = l.y2 - y1
        If Math.Abs(dy2) < SafeDiv Then dy2 = 0
        line2len = dx2 * dx2 + dy2 * dy2

        deltap1x = pointx - x1
        If Math.Abs(deltap1x) < SafeDiv Then deltap1x = 0
        deltap1y = pointy - y1
        If Math.Abs(deltap1y) < SafeDiv Then deltap1y = 0
        ptlen1 = deltap1x * deltap1x + deltap1y * deltap1y
        ' The outer test asks whether the line's end lies in the same sign quadrant, around the
        ' reference point, as the trim point; the inner test asks the same of its start. When both
        ' ends qualify, the one to keep depends on which ends are farther from the reference point
        ' than the trim point.
        If Math.Sign(dx2) = Math.Sign(deltap1x) And Math.Sign(dy2) = Math.Sign(deltap1y) Then
            If Math.Sign(dx1) = Math.Sign(deltap1x) And Math.Sign(dy1) = Math.Sign(deltap1y) Then
                If linelen >= ptlen1 And line2len >= ptlen1 Then
                    ' Both ends lie beyond the trim point, so the farther end is kept.
                    If linelen > line2len Then
                        l.x2 = pointx
                        l.y2 = pointy
                    Else
                        l.x1 = l.x2
                        l.y1 = l.y2
                        l.z1 = l.z2
                        dxyz = -dxyz
                        l.x2 = pointx
                        l.y2 = pointy
                    End If
                ElseIf linelen >= ptlen1 And line2len < ptlen1 Then
                    l.x2 = pointx
                    l.y2 = pointy
                ElseIf line2len >= ptlen1 And linelen < ptlen1 Then
                    l.x1 = l.x2
                    l.y1 = l.y2
                    l.z1 = l.z2
                    dxyz = -dxyz
                    l.x2 = pointx
                    l.y2 = pointy
                Else
                    ' Neither end reaches past the trim point, so the end nearer the reference
                    ' point is kept.
                    If linelen < line2len Then
                        l.x2 = pointx
                        l.y2 = pointy
                    Else
                        l.x1 = l.x2
                        l.y1 = l.y2
                        l.z1 = l.z2
                        dxyz = -dxyz
                        l.x2 = pointx
                        l.y2 = pointy
                    End If
                End If
            Else
                ' Only the end shares the trim point's side, so it becomes the kept start. Its z
                ' moves with it.
                l.x1 = l.x2
                l.y1 = l.y2
                l.z1 = l.z2
                dxyz = -dxyz
                l.x2 = pointx
                l.y2 = pointy
            End If
        Else
            ' Example: reference point (4,-3), line (0,0)-(10,0), trim point (4,0). The signs of
            ' dx2 and deltap1x are 1 and 0, so the test above fails. The start's signs differ too,
            ' so lengths decide: linelen 25 is not more than line2len 45. The result is the line
            ' (10,0)-(4,0).
            If Math.Sign(dx1) = Math.Sign(deltap1x) And Math.Sign(dy1) = Math.Sign(deltap1y) Then
                l.x2 = pointx
                l.y2 = pointy
            Else
                If linelen > line2len Then
                    l.x2 = pointx
                    l.y2 = pointy
                Else
                    l.x1 = l.x2
                    l.y1 = l.y2
                    l.z1 = l.z2
                    dxyz = -dxyz
                    l.x2 = pointx
                    l.y2 = pointy
                End If
            End If
        End If

        ' linelen and ptlinepirad are reused as the new x and y extents. The new z2 interpolates
        ' linearly along the original plan length. Example: original (0,0,0)-(10,0,5) trimmed to
        ' end at (4,0) gives z2 = 0 + 5*4/10 = 2.
        linelen = l.x1 - l.x2
        ptlinepirad = l.y1 - l.y2
        len1 = Math.Sqrt(linelen * linelen + ptlinepirad * ptlinepirad)
        len2 = Math.Sqrt(dzx * dzx + dzy * dzy)
        l.z2 = l.z1 + dxyz * len1 / len2

        ' A trimmed piece shorter than 0.01 is rejected, and the stored line is returned instead.
        If Math.Sqrt(linelen * linelen + ptlinepirad * ptlinepirad) < 0.01 Then
            thisline = Drawings(CurrentDrawingIndex).ObjectArray(LineRow)
        Else
            thisline = l
        End If


    End Sub

    ''' <summary>
    ''' Builds a fillet arc in NewArc between the lines at l1rownum and l2rownum, with the cursor
    ''' choosing the corner and, unless a preset radius is on, the size. The corner point is left in
    ''' spiralPIx/spiralPIy. Elevations come from CalcCircleElevations, and ArcReverse is applied
    ''' last.
    ''' </summary>
    Public Sub Fillet(ByRef NewArc As ObjectType, _
                                ByVal l1rownum As Integer, _
                                ByVal l2rownum As Integer, _
                                ByRef condition As Integer)

        Dim l1 As ObjectType
        Dim beta As Single
        Dim H2 As Single
        Dim A2 As Single
        Dim dxc As Single
        Dim radius As Single
        Dim dx1 As Single
        Dim dy1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim x3 As Single
        Dim y3 As Single
        Dim x4 As Single
        Dim y4 As Single
        Dim da1 As Single
        Dim daa As Single
        Dim alfa0 As Single
        Dim dbb As Single
        Dim alfa2 As Single
        Dim clv As Boolean
        Dim radv As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim x5 As Single
        Dim y5 As Single
        Dim lineToPointD0 As Single
        Dim dd1 As Single
        Dim dx As Single
        Dim pa As Single
        Dim pb As Single
        Dim pc As Single
        Dim pd As Single
        Dim pe As Single
        Dim PF As Single

        If onerrflag Then On Error Resume Next

        ' Only plan coordinates are taken. l1 is reused for the second line.
        l1 = Drawings(CurrentDrawingIndex).ObjectArray(l1rownum)
        x1 = l1.x1
        y1 = l1.y1
        x2 = l1.x2
        y2 = l1.y2
        l1 = Drawings(CurrentDrawingIndex).ObjectArray(l2rownum)
        x4 = l1.x1
        y4 = l1.y1
        x5 = l1.x2
        y5 = l1.y2

        ' A MasterCol of 54 to 59 uses the spiral radius setting, and any other value uses the
        ' circle one. clv marks that a fixed radius radv applies.
        Select Case MasterCol

            Case 54 To 59
                If SetDimension.SpiralRadius.OnOff = True Then
                    radv = SetDimension.SpiralRadius.Value
                    clv = True
                Else
                    clv = False
                End If

            Case Else
                If SetDimension.CircleRadius.OnOff = True Then
                    radv = SetDimension.CircleRadius.Value
                    clv = True
                Else
                    clv = False
                End If
        End Select

        ' The directions come from Atan of the slope, so they lie in (-π/2, π/2] and opposite
        ' directions look the same. An exactly vertical line is given π/2.
        da1 = x2 - x1
        dbb = y2 - y1
        If da1 = 0 Then
            alfa0 = Pi / 2
        Else
            alfa0 = Math.Atan(dbb / da1)
        End If
        dx1 = x5 - x4
        dy1 = y5 - y4
        If dx1 = 0 Then
            alfa2 = Pi / 2
        Else
            alfa2 = Math.Atan(dy1 / dx1)
        End If

        If Math.Abs(alfa0 - alfa2) < 0.00001 Then

            H2 = (CursorX - x1) * Math.Sin(alfa0) - (CursorY - y1) * Math.Cos(alfa0)
            A2 = (x4 - x1) * Math.Sin(alfa0) - (y4 - y1) * Math.Cos(alfa0)
            x3 = CursorX - H2 * Math.Cos(alfa0 - Pi / 2)
            y3 = CursorY - H2 * Math.Sin(alfa0 - Pi / 2)
            If alfa0 = Pi / 2 Then
                x3 = x1
                y3 = CursorY
            End If
            If clv = True Then
                radius = radv
            Else
                radius = Math.Abs(A2 / 2)
            End If

            ' The centre is always placed halfway across the gap, even when a preset radius
            ' replaced A2/2.
            NewArc.x3 = x3 + (A2 / 2) * Math.Cos(alfa0 - Pi / 2)
            NewArc.y3 = y3 + (A2 / 2) * Math.Sin(alfa0 - Pi / 2)

        Else

            ' dx and dd1 are the lines' offsets in normal form x·sinα − y·cosα = d. Solving both
            ' equations gives the corner (pa, pb). pe and PF are the cursor's distance and bearing
            ' from that corner.
            dx = x1 * Math.Sin(alfa0) - y1 * Math.Cos(alfa0)
            dd1 = x4 * Math.Sin(alfa2) - y4 * Math.Cos(alfa2)

            pa = (-dx * Math.Cos(alfa2) + dd1 * Math.Cos(alfa0)) / Math.Sin(alfa2 - alfa0)
            pb = (dd1 * Math.Sin(alfa0) - dx * Math.Sin(alfa2)) / Math.Sin(alfa2 - alfa0)
            pc = CursorX - pa
            pd = CursorY - pb
            pe = Math.Sqrt(pc * pc + pd * pd)
            PF = ARTAN(pc, pd)
            ' These reorderings, together with the ±π and 2π shifts, move alfa0 and alfa2 so that
            ' the sector from alfa0 to alfa2 holds the cursor bearing PF. That picks which of the
            ' four corners the arc fills.
            If alfa0 > alfa2 Then Call TOMSWAP(alfa0, alfa2)
            If alfa2 < 0 And PF > 2 * Pi + alfa2 Then PF = PF - 2 * Pi
            If PF >= alfa2 And PF < alfa0 + Math.PI Then Call TOMSWAP(alfa0, alfa2) : alfa2 = alfa2 + Math.PI
            If PF >= alfa0 + Math.PI And PF < alfa2 + Math.PI Then alfa0 = alfa0 + Math.PI : alfa2 = alfa2 + Math.PI
            If alfa0 > 0 And PF < alfa0 Then PF = PF + 2 * Pi
            If PF >= alfa2 + Math.PI And PF < alfa0 + 2 * Pi Then Call TOMSWAP(alfa0, alfa2) : alfa0 = alfa0 + Math.PI : alfa2 = alfa2 + 2 * Pi

            ' beta is the bisector of the chosen sector and daa is half its opening. da1 is the
            ' cursor's angle off the bisector.
            beta = 0.5 * (alfa0 + alfa2)
            daa = 0.5 * (alfa2 - alfa0)
            da1 = PF - beta
            ' A circle tangent to both lines has its centre at distance D on the bisector and
            ' radius D·sin(daa). Making it pass through the cursor gives D²cos²daa −
            ' 2·pe·D·cos(da1) + pe² = 0, and the larger root is used. dxc is clamped to 0 when the
            ' root would be imaginary.
            If Math.Cos(da1) * Math.Cos(da1) < Math.Cos(daa) * Math.Cos(daa) Then
                dxc = 0
            Else
                dxc = Math.Sqrt(Math.Cos(da1) * Math.Cos(da1) - Math.Cos(daa) * Math.Cos(daa))
            End If
            ' Example: a right-angle corner (daa=π/4) with the cursor on the bisector at pe=1
            ' gives dxc=0.7071, D=3.414 and radius 2.414.
            lineToPointD0 = pe * (Math.Cos(da1) + dxc) / (Math.Cos(daa) * Math.Cos(daa))
            ' Wide openings shrink the distance: halved for daa from 1.3 to 1.4 rad, and divided
            ' by 6 above that.
            Select Case daa
                Case Is < 1.3F
                Case Is < 1.4F
                    lineToPointD0 = lineToPointD0 / 2
                Case Else
                    lineToPointD0 = lineToPointD0 / 6
            End Select
            If clv = True Then


                radius = radv

                ' With a fixed radius, the centre distance follows from radius = D·|sin daa|.
                lineToPointD0 = radius / Math.Abs(Math.Sin(daa))

            Else

                radius = lineToPointD0 * Math.Abs(Math.Sin(daa))

            End If

            NewArc.x3 = pa + lineToPointD0 * Math.Cos(beta)
            NewArc.y3 = pb + lineToPointD0 * Math.Sin(beta)

        End If

        ' The arc runs from the normal of one line (alfa0 − π/2) to that of the other (alfa2 +
        ' π/2). Properangle is applied to both, and the endpoints are placed on the circle at
        ' those angles.
        NewArc.betapt = Properangle(alfa2 + Pi / 2)
        NewArc.betapc = Properangle(alfa0 - Pi / 2)
        NewArc.radius = radius
        NewArc.kc = ObjectEnum.CircleArc2
        NewArc.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
        NewArc.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
        Call CalcCircleCoords(NewArc.x3, NewArc.y3, NewArc.radius, NewArc.betapc, NewArc.x1, NewArc.y1)
        Call CalcCircleCoords(NewArc.x3, NewArc.y3, NewArc.radius, NewArc.betapt, NewArc.x2, NewArc.y2)
        ' In the parallel case pa and pb were never set, so 0 is stored.
        spiralPIx = pa
        spiralPIy = pb
        Call CalcCircleElevations(NewArc, l1rownum, l2rownum, NewArc.z1, NewArc.z2)
        Call ArcReverse(NewArc)

    End Sub

    ''' <summary>
    ''' Builds a fillet arc from picked points on two lines. Each line is treated as a slope and
    ''' intercept, and each pick point gives the far direction along its line. The radius comes from
    ''' foundpointx/foundpointy, a preset value, or the cursor's distance from the corner. The
    ''' centre comes from offsetting both lines by the radius.
    ''' </summary>
    Public Sub Fillet2(ByVal GetCircleRadius As Boolean, _
                       ByVal filletx1 As Single, _
                       ByVal fillety1 As Single, _
                       ByVal filletx2 As Single, _
                       ByVal fillety2 As Single, _
                       ByRef TheNewArc As ObjectType, _
                       ByVal l1rownum As Integer, _
                       ByVal l2rownum As Integer, _
                       ByRef condition As Integer)

        'INPUT : OBJECT ROW 1, OBJECT ROW 2, CURSORX, CURSORY  
        'OUTPUT: THENEWARC
        'calculates arc parameters from input vars - does not generate data structures

        Dim l1 As ObjectType
        Dim dsinox As Single
        Dim dsinoy As Single
        Dim ddinox As Single
        Dim ddinoy As Single
        Dim a1 As Single
        Dim a3 As Single
        Dim ptlen1 As Single
        Dim cx As Single
        Dim c2 As Single
        Dim zy4 As Single
        Dim dxx As Single
        Dim dyx As Single
        Dim cx1 As Single
        Dim dxzy As Single
        Dim dyxzy As Single
        Dim x2 As Single
        Dim x5 As Single
        Dim filletx As Single
        Dim filletarcy As Single
        Dim deltaxc As Single
        Dim deltay As Single
        Dim diam As Single
        Dim linealen As Single
        Dim aa As Single
        Dim bb As Single
        Dim dd As Single
        Dim ee As Single
        Dim ff As Single
        Dim gg As Single
        Dim hh As Single
        Dim theta As Single
        Dim ierr As Single
        Dim betac As Single
        Dim betad As Single
        Dim x1aligned As Single
        Dim x2aligned As Single
        Dim linedx As Single
        Dim linedy As Single
        Dim linez As Single
        Dim linedz As Single
        Dim p1x As Single
        Dim p1y As Single
        Dim p1z As Single
        Dim p2x As Single
        Dim p2y As Single
        Dim p2z As Single
        Dim radius As Single
        Dim lineToPointD0 As Single
        Dim lineToPointD1 As Single
        Dim lx As Single
        Dim ly As Single
        Dim aSign As Single
        Dim a4 As Single
        Dim a6 As Single


        If onerrflag Then On Error Resume Next

        l1 = Drawings(CurrentDrawingIndex).ObjectArray(l1rownum)
        ' The first two CalcLine outputs are used as slope and intercept, as the intersection
        ' formula below shows. The line's linedx and linedy are kept in zy4 and x5 for the
        ' parallel case.
        Call CalcLine(l1.x1, l1.y1, l1.z1, l1.x2, l1.y2, l1.z2, linez, linealen, linedx, linedy, linedz)
        dsinox = linez
        dsinoy = linealen
        x1aligned = l1.x1
        x2 = l1.x1
        zy4 = linedx
        x5 = linedy

        l1 = Drawings(CurrentDrawingIndex).ObjectArray(l2rownum)
        Call CalcLine(l1.x1, l1.y1, l1.z1, l1.x2, l1.y2, l1.z2, linez, linealen, linedx, linedy, linedz)
        ddinox = linez
        ddinoy = linealen
        ' x2 becomes the x gap between the two lines' start points, and is used as the width when
        ' the lines are vertical.
        x2 = Math.Abs(x2 - l1.x1)
        x2aligned = l1.x1
        ' This solves y = m1·x + b1 = m2·x + b2 for the corner (aa, bb), which is also published
        ' in spiralPIx/spiralPIy.
        aa = CheckZero(ddinoy - dsinoy) / CheckZero(dsinox - ddinox)
        bb = dsinox * aa + dsinoy
        spiralPIx = aa
        spiralPIy = bb
        l1 = Drawings(CurrentDrawingIndex).ObjectArray(l1rownum)

        If Math.Abs(aa - filletx1) < 0.0001 And Math.Abs(bb - fillety1) < 0.0001 Then
            If Math.Abs(aa - l1.x1) < 0.0001 And Math.Abs(bb - l1.y1) < 0.0001 Then
                dd = aa
                ee = bb
                ff = l1.x2
                gg = l1.y2
            Else
                dd = aa
                ee = bb
                ff = l1.x1
                gg = l1.y1
            End If
        Else
            dd = aa
            ee = bb
            ff = filletx1
            gg = fillety1
        End If

        l1 = Drawings(CurrentDrawingIndex).ObjectArray(l2rownum)
        If Math.Abs(aa - filletx2) < 0.0001 And Math.Abs(bb - fillety2) < 0.0001 Then
            If Math.Abs(aa - l1.x1) < 0.0001 And Math.Abs(bb - l1.y1) < 0.0001 Then
                hh = aa
                cx = bb
                a1 = l1.x2
                a3 = l1.y2
            Else
                hh = aa
                cx = bb
                a1 = l1.x1
                a3 = l1.y1
            End If
        Else
            hh = aa
            cx = bb
            a1 = filletx2
            a3 = fillety2
        End If

        dxx = aa - dd
        dyx = bb - ee
        ptlen1 = Math.Sqrt(dxx * dxx + dyx * dyx)
        cx1 = aa - ff
        dxzy = bb - gg
        dyxzy = Math.Sqrt(cx1 * cx1 + dxzy * dxzy)
        If ptlen1 > dyxzy Then Call TOMSWAP(dd, ff) : Call TOMSWAP(ee, gg)

        dxx = aa - hh
        dyx = bb - cx
        ptlen1 = Math.Sqrt(dxx * dxx + dyx * dyx)
        cx1 = aa - a1
        dxzy = bb - a3
        dyxzy = Math.Sqrt(cx1 * cx1 + dxzy * dxzy)
        If ptlen1 > dyxzy Then Call TOMSWAP(hh, a1) : Call TOMSWAP(cx, a3)

        ' diam keeps a preset radius only when that setting is on. Otherwise it stays 0, which
        ' lets the cursor set the size below.
        Select Case MasterCol
            Case 54 To 59
                If SetDimension.SpiralRadius.OnOff = True Then
                    diam = SetDimension.SpiralRadius.Value
                End If
            Case Else
                If SetDimension.CircleRadius.OnOff = True Then
                    diam = SetDimension.CircleRadius.Value
                End If
        End Select

        ' betac and betad are the bearings of the two far points. c2 = π minus the angle between
        ' them.
        Call CalcCircleAngle(ff, gg, aa, bb, betac)
        Call CalcCircleAngle(a1, a3, aa, bb, betad)
        c2 = Math.PI - Math.Abs(betad - betac)

        ' foundpointx/foundpointy is treated as a tangent point at distance t from the corner.
        ' Since tan(c2/2) = cot(θ/2), radius = t·tan(θ/2). Example: a right angle gives radius =
        ' t.
        If GetCircleRadius = True Then
            deltaxc = CheckZero(aa - foundpointx)
            deltay = CheckZero(bb - foundpointy)
            diam = Math.Sqrt(deltaxc * deltaxc + deltay * deltay)
            radius = Math.Abs(diam / CheckZero(Math.Tan(c2 / 2)))
        Else
            If diam > 0 Then
                radius = diam
            Else
                ' The cursor's distance L from the corner gives filletx = L/tan(c2/4), and radius
                ' = filletx/tan(c2/2). Example: a right angle with L=1 gives radius 2.414, the
                ' same as Fillet. Openings with |c2| below 0.5 are further scaled by sin(c2).
                deltaxc = CursorX - aa
                deltay = CursorY - bb
                linealen = CheckZero(Math.Sqrt(deltaxc * deltaxc + deltay * deltay))
                filletx = linealen / CheckZero(Math.Tan(c2 / 4))
                If Math.Abs(c2) < 1 / 2 Then
                    radius = Math.Abs(Math.Sin(c2) * filletx / CheckZero(Math.Tan(c2 / 2)))
                Else
                    radius = Math.Abs(filletx / CheckZero(Math.Tan(c2 / 2)))
                End If
            End If
        End If

        ' The coefficients satisfy p·x·x + p·y·y + p·z = 0 on each line, as the a4 and a6 formulas
        ' show. A determinant near 0 or over 999999 is treated as parallel or collinear lines.
        Call LineCoef(p1x, p1y, p1z, dd, ee, ff, gg)
        Call LineCoef(p2x, p2y, p2z, hh, cx, a1, a3)

        'test if lines are co-linear or radius is 0
        diam = Math.Abs(p1x * p2y - p2x * p1y)
        If diam < 0.00001 Or diam > 999999 Then
            ' For vertical parallel lines the arc is a half circle at the cursor's y, spanning
            ' between the two lines' x values, with the centre midway between them.
            If Math.Abs(p1y) < 0.000001 Then
                'line is vertical
                c2 = x2
                ierr = CursorY
                TheNewArc.radius = c2 / 2
                dsinox = x2
                ddinox = 0
                If x1aligned > x2aligned Then
                    Call TOMSWAP(x1aligned, x2aligned)
                End If
                TheNewArc.x1 = x2aligned
                TheNewArc.y1 = ierr
                TheNewArc.x2 = x1aligned
                TheNewArc.y2 = ierr
                TheNewArc.x3 = x1aligned + (x2aligned - x1aligned) / 2
                TheNewArc.y3 = ierr
            Else
                a4 = (-p1x * CursorX - p1z) / p1y
                a6 = (-p2x * CursorX - p2z) / p2y
                theta = ARTAN(zy4, x5)
                linedy = a4 - a6
                c2 = Math.Abs(Math.Sin(theta) * linedy)
                TheNewArc.radius = c2 / 2
                dsinox = c2 * Math.Sin(theta)
                ddinox = c2 * Math.Sin(Pi / 2 - theta)
                If a6 > a4 Then a6 = a4
                TheNewArc.x1 = CursorX
                TheNewArc.y1 = a6
                TheNewArc.x2 = TheNewArc.x1 - ddinox
                TheNewArc.y2 = TheNewArc.y1 + dsinox
                TheNewArc.x3 = TheNewArc.x1 - ddinox / 2
                TheNewArc.y3 = TheNewArc.y1 + dsinox / 2
            End If
            Call CalcCircleAngle(TheNewArc.x1, TheNewArc.y1, TheNewArc.x3, TheNewArc.y3, TheNewArc.betapc)
            Call CalcCircleAngle(TheNewArc.x2, TheNewArc.y2, TheNewArc.x3, TheNewArc.y3, TheNewArc.betapt)
        Else
            ' Each line is offset by the radius towards the midpoint of the other line's picked
            ' segment. The sign of LineToPoint decides the side, and the two offset lines meet at
            ' the centre.
            lx = (hh + a1) / 2
            ly = (cx + a3) / 2
            lineToPointD0 = LineToPoint(p1x, p1y, p1z, lx, ly)
            lx = (dd + ff) / 2
            ly = (ee + gg) / 2
            lineToPointD1 = LineToPoint(p2x, p2y, p2z, lx, ly)
            aSign = radius
            If lineToPointD0 <= 0 Then aSign = -aSign
            filletx = p1z - aSign * Math.Sqrt(p1x * p1x + p1y * p1y)
            aSign = radius
            If lineToPointD1 <= 0 Then aSign = -aSign
            filletarcy = p2z - aSign * Math.Sqrt(p2x * p2x + p2y * p2y)
            c2 = p1x * p2y - p2x * p1y
            TheNewArc.x3 = (filletarcy * p1y - filletx * p2y) / c2
            TheNewArc.y3 = (filletx * p2x - filletarcy * p1x) / c2
            TheNewArc.radius = radius
            ' The tangent points are the perpendicular feet from the centre onto each line, and
            ' their bearings become the start and end angles.
            Call PointPerp(TheNewArc.x1, TheNewArc.y1, p1x, p1y, p1z, TheNewArc.x3, TheNewArc.y3)
            Call CalcCircleAngle(TheNewArc.x1, TheNewArc.y1, TheNewArc.x3, TheNewArc.y3, TheNewArc.betapc)
            Call PointPerp(TheNewArc.x2, TheNewArc.y2, p2x, p2y, p2z, TheNewArc.x3, TheNewArc.y3)
            Call CalcCircleAngle(TheNewArc.x2, TheNewArc.y2, TheNewArc.x3, TheNewArc.y3, TheNewArc.betapt)
        End If

        ' Angles are exchanged together with their endpoints, so each end stays paired with its
        ' angle. Afterwards either betapt is below betapc by at most π, or betapt is at or above
        ' betapc by at least π. Example: betapc 0.5 and betapt 1.0 are exchanged.
        If TheNewArc.betapt < TheNewArc.betapc Then
            If TheNewArc.betapc - TheNewArc.betapt > Math.PI Then
                Call TOMSWAP(TheNewArc.betapt, TheNewArc.betapc)
                Call TOMSWAP(TheNewArc.x2, TheNewArc.x1)
                Call TOMSWAP(TheNewArc.y2, TheNewArc.y1)
            End If
        Else
            If TheNewArc.betapt - TheNewArc.betapc < Math.PI Then
                Call TOMSWAP(TheNewArc.betapt, TheNewArc.betapc)
                Call TOMSWAP(TheNewArc.x2, TheNewArc.x1)
                Call TOMSWAP(TheNewArc.y2, TheNewArc.y1)
            End If
        End If

        ' Unlike Fillet, layer, style and elevations are not set here.
        TheNewArc.kc = ObjectEnum.CircleArc2
        Call ArcReverse(TheNewArc)

    End Sub

    ''' <summary>
    ''' Moves the object at ObjectRow1, or every member of the figure ThisFigureRow, so that its end
    ''' (endx1, endy1, endz1) lands on (endx2, endy2, endz2) of ObjectRow2. The rotation matches the
    ''' tangent directions at the two ends, and SetDirection with the cursor may add a mirror and a
    ''' half turn. With saveobjectflag the results are saved; otherwise a single object is only
    ''' drawn in black as a preview.
    ''' </summary>
    Public Sub AlignObjects(ByVal g As System.Drawing.Graphics, _
                            ByVal saveobjectflag As Boolean, _
                            ByVal findx As Single, _
                            ByVal findy As Single, _
                            ByVal ObjectRow2 As Integer, _
                            ByVal endx2 As Single, _
                            ByVal endy2 As Single, _
                            ByVal endz2 As Single, _
                            ByVal ObjectRow1 As Integer, _
                            ByVal endx1 As Single, _
                            ByVal endy1 As Single, _
                            ByVal endz1 As Single, _
                            ByVal ThisFigureRow As Integer)

        'used when bring an object close to another

        Dim dx As Single
        Dim dy As Single
        Dim dz As Single
        Dim rownum As Integer
        Dim l1 As ObjectType
        Dim longv As Integer
        Dim x() As Integer
        Dim i As Integer
        Dim v As Integer
        Dim bln As Boolean
        Dim fc As System.Drawing.Pen
        Dim vx1 As Single
        Dim vx2 As Single
        Dim m1 As Single
        Dim m2 As Single
        Dim as1 As Single
        Dim as2 As Single
        Dim a3 As Single
        Dim result As Integer

        If onerrflag Then On Error Resume Next

        vx1 = CSng(endx1 * 2)
        vx2 = CSng(endy1 * 2)
        dx = endx2 - endx1
        dy = endy2 - endy1
        dz = endz2 - endz1

        ' The tangent slopes at each end are turned into angles with ARCTAN(1, m), and a3 is the
        ' turn that carries one direction onto the other.
        Call CalcTangentSlope(ObjectRow1, endx1, endy1, m1)
        Call CalcTangentSlope(ObjectRow2, endx2, endy2, m2)
        as1 = ARCTAN(1.0#, m1)
        as2 = ARCTAN(1.0#, m2)
        a3 = as1 - as2
        Call SetDirection(ObjectRow2, CursorX, CursorY, endx2, endy2, result)

        ' The SetDirection result picks the case: -2 means no mirror, -1 means mirror, 1 means
        ' mirror plus π, and any other value means π alone.
        Select Case result
            Case -2
                bln = False
            Case -1
                bln = True
            Case 1
                bln = True
                a3 = a3 + Math.PI
            Case Else
                bln = False
                a3 = a3 + Math.PI
        End Select

        ' Only values above 2π are reduced; negative angles are left as they are.
        Do While a3 > 2 * Pi
            a3 = a3 - 2 * Pi
        Loop

        If ThisFigureRow > 0 Then

            ' When saving, a figure row with FillStyle ±3 has its Rotation, in degrees, reduced by
            ' a3 converted at 57.3 per radian.
            If Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(ThisFigureRow).FillStyle) = 3 And saveobjectflag = True Then
                If Math.Abs(a3) > 0 Then
                    Drawings(CurrentDrawingIndex).ObjectArray(ThisFigureRow).Rotation = _
                     Drawings(CurrentDrawingIndex).ObjectArray(ThisFigureRow).Rotation - a3 * 57.3
                End If
            End If
            ' GetFigureObjects returns the member count in x(0) and the rows in x(1) onward.
            ReDim x(0)
            Call GetFigureObjects(0, CurrentDrawingIndex, ThisFigureRow, x)

            For i = 1 To x(0)

                rownum = x(i)
                l1 = Drawings(CurrentDrawingIndex).ObjectArray(rownum)

                ' The mirror is done in three steps: rotate by as1, apply the mode-2 CalcMatrix
                ' call, then rotate back by -as1. Every member gets the same rotation and offset,
                ' so the figure keeps its shape.
                If bln Then
                    Call CalcMatrix(l1, 3, as1, 0, 0, 0, 0, vx1, vx2, 0, 0)
                    Call CalcMatrix(l1, 2, 0, 1, 0, 0, -1, 0, vx2, 0, 0)
                    Call CalcMatrix(l1, 3, -as1, 0, 0, 0, 0, vx1, vx2, 0, 0)
                End If

                Call CalcMatrix(l1, 3, a3, 0, 0, 0, 0, vx1, vx2, 0, 0)
                Call AddDxyToObject(l1, dx, dy, dz)

                If saveobjectflag = True Then
                    Call SaveObject(l1, 1, rownum, False, "Align Object", False, CurrentDrawingIndex)
                End If

                ' Members are drawn whether or not they are saved. A new pen is created and
                ' disposed for each one.
                fc = New System.Drawing.Pen(System.Drawing.Color.Black)
                Call DrawObject(2, 0, CurrentDrawingIndex, l1, g, fc, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, True)
                fc.Dispose()

            Next

            ' A second pass over GetObjects adjusts Rotation, in the same way, for member rows
            ' whose kc is 6 and whose FillStyle is ±3.
            Call GetObjects(CurrentDrawingIndex, ThisFigureRow, x)
            For v = 1 To x(0)
                longv = x(v)
                If Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(longv).FillStyle) = 3 And saveobjectflag = True And Drawings(CurrentDrawingIndex).ObjectArray(longv).kc = 6 Then
                    If Math.Abs(a3) > 0 Then
                        Drawings(CurrentDrawingIndex).ObjectArray(longv).Rotation = _
                            Drawings(CurrentDrawingIndex).ObjectArray(longv).Rotation - a3 * 57.3
                    End If
                End If
            Next

            Call UpdateFigureBoundingBox(CurrentDrawingIndex, ThisFigureRow)
            Exit Sub

        Else
            rownum = ObjectRow1
            l1 = Drawings(CurrentDrawingIndex).ObjectArray(rownum)
        End If

        ' A single object gets the same transform as a figure member, but is either saved or
        ' previewed, never both.
        If bln Then
            Call CalcMatrix(l1, 3, as1, 0, 0, 0, 0, vx1, vx2, 0, 0)
            Call CalcMatrix(l1, 2, 0, 1, 0, 0, -1, 0, vx2, 0, 0)
            Call CalcMatrix(l1, 3, -as1, 0, 0, 0, 0, vx1, vx2, 0, 0)
        End If

        Call CalcMatrix(l1, 3, a3, 0, 0, 0, 0, vx1, vx2, 0, 0)
        Call AddDxyToObject(l1, dx, dy, dz)

        If saveobjectflag Then
            Call SaveObject(l1, 1, rownum, False, "Align Object", True, CurrentDrawingIndex)
        Else
            fc = New System.Drawing.Pen(System.Drawing.Color.Black)
            Call DrawObject(2, 0, CurrentDrawingIndex, l1, g, fc, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, True)
            fc.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Intersects a line, extended without limit, with a circle. condition reports the outcome: -2
    ''' for a negative radius, -1 for a zero-length line, 0 for no intersection, 1 for a tangent
    ''' (first point only) and 2 for two points. Example: line (0,0)-(10,0) and centre (5,3) with
    ''' radius 5 give e=-3 and condition 2.
    ''' </summary>
    Public Sub IntersectLineCircle(ByVal linex1 As Single, _
                                   ByVal liney1 As Single, _
                                   ByVal linex2 As Single, _
                                   ByVal liney2 As Single, _
                                   ByVal radx As Single, _
                                   ByVal rady As Single, _
                                   ByVal radius As Single, _
                                   ByRef InterseptX1 As Single, _
                                   ByRef InterseptY1 As Single, _
                                   ByRef InterseptX2 As Single, _
                                   ByRef InterseptY2 As Single, _
                                   ByRef condition As Integer, _
                                   ByRef angleintercept1 As Single, _
                                   ByRef angleintercept2 As Single)

        Dim dy As Single
        Dim dx As Single
        Dim a As Single
        Dim b As Single
        Dim c As Single
        Dim e As Single
        Dim te As Single
        Dim SafeDiv As Single

        SafeDiv = 0.001

        If radius < 0 Then
            condition = -2
            Exit Sub
        End If

        ' The direction is flipped so that dx is never negative, which makes te independent of
        ' which end was given first.
        If linex2 - linex1 < 0 Then
            dx = linex1 - linex2
            dy = liney1 - liney2
        Else
            dx = linex2 - linex1
            dy = liney2 - liney1
        End If

        b = Math.Sqrt(dx * dx + dy * dy)

        If b = 0 Then
            'line start and end points are the same
            condition = -1
            Exit Sub
        End If

        ' e is the signed perpendicular distance of the centre from the line: a cross product
        ' divided by the line's length b.
        e = (dy * (radx - linex1) - dx * (rady - liney1)) / b

        ' Radii within ±0.001 of |e| count as tangent.
        If radius > Math.Abs(e) + SafeDiv Then
            condition = 2
        ElseIf radius > Math.Abs(e) - SafeDiv And radius < Math.Abs(e) + SafeDiv Then
            condition = 1
        ElseIf radius < Math.Abs(e) Then
            condition = 0
            Exit Sub
        End If

        te = ARCTAN(dx, dy)

        If radius < e - SafeDiv Then
            condition = 0
            Exit Sub
        End If

        ' a equals asin(e/r), written as atan(e/√(r²−e²)). When r² and e² are almost equal it is
        ' set to ±π/2 directly, so no near-zero root is taken.
        c = Math.Abs(radius * radius - e * e)
        If c < 0.00001 Then
            a = Math.Sign(e) * Math.PI / 2
        Else
            a = Math.Atan(e / Math.Sqrt(CheckZero(c)))
        End If

        InterseptX1 = radx - radius * Math.Sin(te + a)
        InterseptY1 = rady - radius * Math.Cos(te + a)
       
        ' In the tangent case the routine stops here, leaving the second point and both angle
        ' outputs as the caller passed them.
        If condition = 1 Then Exit Sub
        
        InterseptX2 = radx + radius * Math.Sin(te - a)
        InterseptY2 = rady + radius * Math.Cos(te - a)
       
        angleintercept1 = ARCTAN((InterseptY1 - rady), (InterseptX1 - radx))
        angleintercept2 = ARCTAN((InterseptY2 - rady), (InterseptX2 - radx))

    End Sub

End Module
