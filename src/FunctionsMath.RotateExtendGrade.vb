' Geometry helpers for a drawing program whose objects live in Drawings(...).ObjectArray and are
' told apart by their kc code. The helpers find tangent intersection points for arcs and spirals,
' build line equations in general and slope-intercept form, compute angles and point-in-shape
' tests, rotate points and whole objects, and extend lines and arcs while carrying elevation along
' by a grade. Several routines read shared state: CurrentDrawingIndex, foundpointx/foundpointy
' (which must be set before CalcProjectElevation or ExtendArc runs), and SetDimension for
' fixed-length extension. Most routines start with On Error Resume Next when onerrflag is set, so
' a failing step is skipped and its ByRef outputs keep whatever value they already had.
Option Strict Off
Option Explicit On

Partial Module FunctionsMath
	
    ''' <summary>
    ''' Puts the PI at angle (PC+PT)/2 from the centre, at distance radius/cos(deflection/2). For
    ''' example, radius 10 with PC = pi/2 and PT = 0 gives trad 14.14 and pitocircle 3pi/4, so the
    ''' PI lands at (radx+10, rady+10), where the two end tangents meet.
    ''' </summary>
    Public Sub CalcArcPI(ByVal thisradius As Single, ByVal radx As Single, ByVal rady As Single, ByVal ThisBetaPC As Single, ByVal ThisBetaPT As Single, ByRef pix As Single, ByRef piy As Single)
        If onerrflag Then On Error Resume Next
        Dim ra, thisdeflectangle, pitocircle, trad As Single
        thisdeflectangle = ThisBetaPC - ThisBetaPT
        ra = CSng(System.Math.PI / 2) - (thisdeflectangle / 2)
        ' sin(ra) equals cos(deflection/2), so trad is the distance from the centre to the tangent
        ' intersection.
        trad = thisradius / System.Math.Sin(ra)
        pitocircle = System.Math.PI - ((thisdeflectangle / 2) + ThisBetaPT)
        ' Subtracting cos(pi - a) is the same as adding cos(a), so x and y both step out along
        ' angle PT + deflection/2.
        pix = radx - (System.Math.Cos(pitocircle) * trad)
        piy = rady + (System.Math.Sin(pitocircle) * trad)
    End Sub
    ''' <summary>
    ''' LongTan is the chord length from the TS point to the SC point. The PI is found by stepping
    ''' delTS from TS along bearing gamma.
    ''' </summary>
    Public Sub CalcSpiralPI(ByVal theta As Single, ByVal gamma As Single, ByVal tsx As Single, ByVal tsy As Single, ByVal scx As Single, ByVal scy As Single, ByRef pix As Single, ByRef piy As Single)
        If onerrflag Then On Error Resume Next
        Dim dY, dX, delTS As Single
        Dim z, dv, T, q, LongTan As Single
        dX = tsx - scx
        dY = tsy - scy
        LongTan = System.Math.Sqrt(dX * dX + dY * dY)
        z = theta
        dv = 0.000000023 * z ^ 5
        ' q is an angle built from a polynomial series in theta; its constants are used as given.
        q = (z / 3) - (dv + (0.0031 * z * z * z))
        ' sin(pi - z) equals sin(theta), so this is the sine rule with chord 2·LongTan·sin(q).
        delTS = (2 * LongTan * System.Math.Sin(q)) / System.Math.Sin(System.Math.PI - z)
        ' gamma is measured so that its sine drives x and its cosine drives y, the opposite of the
        ' usual math-angle convention.
        pix = tsx + (delTS * System.Math.Sin(gamma))
        piy = tsy + (delTS * System.Math.Cos(gamma))

    End Sub
    ''' <summary>
    ''' Returns through slope1 the slope of the tangent at (endX, endY) on object thisobjectrow of
    ''' the current drawing. For a kc value other than 1, 2, 3 or 8, slope1 is left unchanged. This
    ''' routine does not switch on error skipping.
    ''' </summary>
    Public Sub CalcTangentSlope(ByVal thisobjectrow As Integer, ByVal endX As Single, ByVal endY As Single, ByRef slope1 As Single)
        Dim thisobject As ObjectType
        Dim b, c, rtanx, rtany, tx, ty As Single
        thisobject = Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow)
        Select Case thisobject.kc
            Case 1, 8
                CalcLine(thisobject.x1, thisobject.y1, thisobject.z1, thisobject.x2, thisobject.y2, thisobject.z2, slope1, b, tx, ty, c)
            Case 2
                ' For an arc, CalcRotateLine gives a second point on the tangent at the end point,
                ' and the slope is then taken from that point to the end point.
                Call CalcRotateLine(thisobject.x3, thisobject.y3, endX, endY, rtanx, rtany)
                Call CalcLine(rtanx, rtany, 0, endX, endY, 0, slope1, b, tx, ty, c)
            Case 3
                ' Manhattan distance under 0.01 counts as being at the object's second end. That
                ' end uses angle z3 alone; the other end also subtracts y3. The slope is tan of
                ' the negated angle less pi/2.
                If Math.Abs(endX - thisobject.x2) + Math.Abs(endY - thisobject.y2) < 0.01 Then
                    slope1 = System.Math.Tan(-1 * (thisobject.z3 - CSng(System.Math.PI / 2)))
                Else
                    slope1 = System.Math.Tan(-1 * (thisobject.z3 - thisobject.y3 - CSng(System.Math.PI / 2)))
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Returns a point on the line through (Rx2, Ry2) that is perpendicular to the radius from
    ''' centre (Rx1, Ry1), that is, on the tangent there. The offset works out to (-o²/a, o). For
    ''' example, centre (0,0) and point (3,4) give a = -3 and o = -4, so Rtan = (8.333, 0); the
    ''' offset (5.333, -4) dotted with (3, 4) is 0.
    ''' </summary>
    Public Sub CalcRotateLine(ByVal Rx1 As Single, ByVal Ry1 As Single, ByVal Rx2 As Single, ByVal Ry2 As Single, ByRef Rtanx As Single, ByRef Rtany As Single)
        If onerrflag Then On Error Resume Next
        Dim Triangle1a, Triangle1o, Triangle1h, Triangle2a, Triangle2o, Triangle2h As Single
        Dim useadjacent2, useopposite2 As Single
        Triangle1a = CheckZero(Rx1 - Rx2)
        Triangle1o = CheckZero(Ry1 - Ry2)
        Triangle1h = System.Math.Sqrt((Triangle1a ^ 2) + (Triangle1o ^ 2))
        ' Triangle2a reduces to Triangle1o²/Triangle1a, and this is what makes the offset
        ' perpendicular to the radius.
        Triangle2h = Triangle1h * (Triangle1o / Triangle1a)
        Triangle2a = Triangle2h * (Triangle1o / Triangle1h)
        ' When the radius is nearly horizontal the tangent is vertical, so the full radius length
        ' is used as the vertical step and Triangle2a is about 0.
        If System.Math.Abs(Triangle1o) <= 1 / 100000000.0# Then
            useopposite2 = Triangle1h
        Else
            useopposite2 = Triangle1o
        End If
        Rtanx = Rx2 - Triangle2a
        Rtany = Ry2 + useopposite2
    End Sub
    ''' <summary>
    ''' Returns x minus a whole number of y's, normally leaving a value from 0 up to y. For x = 7
    ''' and y = 2π, d = 1.114, i1 = 2 and ip1 = 1, giving 0.717. For x = -1, both i1 and ip1 round
    ''' to 0, ip1 drops to -1, and the result is 5.283.
    ''' </summary>
    Public Function Modulo(ByVal x As Single, ByVal y As Single) As Single
        If onerrflag Then On Error Resume Next
        Dim i1, ip1 As Single
        Dim d As Single
        d = x / y
        ' CInt and CLng round to nearest, with ties going to even. i1 rounds d + 0.5 and ip1
        ' rounds d.
        i1 = CInt(d + 0.5) \ 1
        ip1 = CLng(d) \ 1
        ' When both roundings agree, d's fractional part was 0.5 or more, so ip1 overshot floor(d)
        ' and is stepped back.
        If i1 = ip1 Then ip1 = ip1 - 1
        Modulo = x - y * ip1
    End Function
    Public Function Properangle(ByVal x As Single) As Single
        ' Wraps an angle in radians into one turn using Modulo.
        Return Modulo(x, CSng(2 * System.Math.PI))
    End Function
    ''' <summary>
    ''' Gives A·x + B·y + C = 0 through both points. For example, (0,0) and (2,2) give A = 2, B =
    ''' -2, C = 0.
    ''' </summary>
    Public Sub LineCoef(ByRef a As Single, ByRef b As Single, ByRef c As Single, ByVal linep1x As Single, ByVal linep1y As Single, ByVal linep2x As Single, ByVal linep2y As Single)
        If onerrflag Then On Error Resume Next
        'get general form of line equation 
        c = linep2x * linep1y - linep1x * linep2y 'C 
        a = linep2y - linep1y 'A 
        b = linep1x - linep2x 'B 
    End Sub
    ''' <summary>
    ''' Signed perpendicular distance from (px, py) to the line A·x + B·y + C = 0; the sign tells
    ''' which side the point is on. With A = 2, B = -2, C = 0 and the point (2,0), the result is
    ''' 4/2.828 = 1.414. When A and B are both zero, 0 is returned.
    ''' </summary>
    Public Function LineToPoint(ByVal a As Single, ByVal b As Single, ByVal c As Single, ByVal px As Single, ByVal py As Single) As Single
        If onerrflag Then On Error Resume Next
        Dim denom, thedist As Single
        denom = Math.Sqrt(a * a + b * b)
        If denom = 0 Then
            thedist = 0
        Else
            thedist = (a * px + b * py + c) / denom
        End If
        LineToPoint = CheckZero(thedist)
    End Function
    ''' <summary>
    ''' Writes into x and y the foot of the perpendicular from (px, py) to the line A·x + B·y + C =
    ''' 0. For the line y = x (2, -2, 0) and the point (2,0), crossterm is 4 and denom is 8, giving
    ''' (1, 1).
    ''' </summary>
    Public Sub PointPerp(ByRef x As Single, ByRef y As Single, ByVal a As Single, ByVal b As Single, ByVal c As Single, ByVal px As Single, ByVal py As Single)

        If onerrflag Then On Error Resume Next
        'Get the perpendicular back to the line.
        Dim denom, crossterm As Single
        ' The outputs are zeroed first so that an error skipped later leaves 0 rather than the
        ' caller's old value.
        x = 0
        y = 0
        denom = CheckZero(a * a + b * b)
        crossterm = a * py - b * px
        x = ((-a * c) - (b * crossterm)) / denom
        y = ((a * crossterm) - (b * c)) / denom
    End Sub
    ''' <summary>
    ''' Returns in angle the interior angle opposite the side opposite, in radians from 0 to pi.
    ''' </summary>
    Public Sub Lawofcosines(ByVal adjacent1 As Single, ByVal adjacent2 As Single, ByVal opposite As Single, ByRef angle As Single)
        If onerrflag Then On Error Resume Next
        'This sub uses the law of Cosine to find the specified angle of a triangle, given 3 sides.
        Dim sint, newcos As Single
        ' Cosine of the wanted angle. For sides 1, 1 and opposite 1 it is 0.5, which leads to
        ' pi/3.
        newcos = ((adjacent1 * adjacent1) + (adjacent2 * adjacent2) - (opposite * opposite)) / (2 * CheckZero(adjacent1) * CheckZero(adjacent2))
        If newcos = 0 Then
            angle = (System.Math.PI / 2)
            Exit Sub
        Else
            ' A cosine at or beyond ±1 would make the square root fail, so a tiny sine is used and
            ' the angle comes out near 0 or pi.
            If 1 <= (newcos * newcos) Then
                sint = 1 / 1000000.0#
            Else
                sint = System.Math.Sqrt(1 - (newcos * newcos))
            End If
            ' atan(sin/cos) lies in (-pi/2, pi/2); adding pi when cos < 0 moves obtuse angles into
            ' place. For example, cos -0.5 gives -pi/3 + pi = 2pi/3.
            angle = System.Math.Atan(sint / newcos) + (CSng(System.Math.PI / 2) * (1 - System.Math.Sign(newcos)))
        End If
    End Sub
    ''' <summary>
    ''' Intersects two objects treated as straight lines: sb/yint come from Objectnum1 and
    ''' Slope2/yint2 from objectnum2. condition = 1 means no intersection was computed, and
    ''' pinterx/pintery are then left untouched.
    ''' </summary>
    Public Sub CalcPI(ByVal Objectnum1 As Integer, ByVal objectnum2 As Integer, ByRef pinterx As Single, ByRef pintery As Single, ByRef condition As Integer)
        If onerrflag Then On Error Resume Next
        Dim o4 As ObjectType
        Dim sb, melev, ntanx, ntany, tx, ty, Slope, Slope2, m1elev, m2elev, yint, yint2 As Single
        o4 = Drawings(CurrentDrawingIndex).ObjectArray(Objectnum1)
        CalcLine(o4.x1, o4.y1, o4.z1, o4.x2, o4.y2, o4.z1, sb, yint, m1elev, melev, ntanx)
        o4 = Drawings(CurrentDrawingIndex).ObjectArray(objectnum2)
        CalcLine(o4.x1, o4.y1, o4.z1, o4.x2, o4.y2, o4.z2, Slope2, yint2, m1elev, melev, ntanx)
        ' VB's And binds tighter than Or, so this reads as nearly equal slopes, or both slopes
        ' above 999999 (both treated as vertical).
        If System.Math.Abs(sb - Slope2) < 1 / 100000.0# Or sb > 999999.0# And Slope2 > 999999.0# Then
            condition = 1
        Else
            condition = 0
            ' Solves sb·x + yint = Slope2·x + yint2. For y = x and y = -x + 4, x = 4/2 = 2 and y =
            ' 2.
            pinterx = CheckZero(yint2 - yint) / CheckZero(sb - Slope2)
            pintery = (sb * pinterx) + yint
        End If
    End Sub
    ''' <summary>
    ''' Sets yesbetweenendsflag to whether the direction from the centre to (xin, yin) lies on the
    ''' arc. On the arc's range, the angle test below runs from betapt up to betapc. Every path
    ''' assigns the flag.
    ''' </summary>
    Public Sub CheckBetweenCircleEnds(ByVal xin As Single, ByVal yin As Single, ByVal cbetapc As Single, ByVal cbetapt As Single, ByVal radcircx As Single, ByVal radcircy As Single, ByRef yesbetweenendsflag As Boolean)
        If onerrflag Then On Error Resume Next
        Dim X12, x22, ang2 As Single
        ' An arc that runs from 0 to exactly 2π is a full circle, so every point passes.
        If cbetapc = 0 And cbetapt = CSng(System.Math.PI * 2) Then
            yesbetweenendsflag = True
            Exit Sub
        End If
        x22 = CheckZero(yin - radcircy)
        X12 = CheckZero(xin - radcircx)
        ' atan alone only covers (-pi/2, pi/2). The branches below shift the angle into (0, 2π];
        ' for example, the relative point (-1, 1) gives -π/4 + π = 3π/4.
        ang2 = CheckZero(Math.Atan(x22 / X12))
        If X12 > 0 And x22 > 0 Then
            'do nothing
        ElseIf X12 <= 0 And x22 > 0 Then
            ang2 = ang2 + System.Math.PI
        ElseIf X12 <= 0 And x22 <= 0 Then
            ang2 = ang2 + System.Math.PI
        ElseIf X12 > 0 And x22 <= 0 Then
            ang2 = ang2 + CSng(2 * System.Math.PI)
        End If
        'now check to see if between the end control angles
        If Math.Abs(ang2 - cbetapc) < 0.001 Or Math.Abs(ang2 - cbetapt) < 0.001 Then
            yesbetweenendsflag = True
            Exit Sub
            'Check which control angle is the largest.
        ElseIf cbetapc > cbetapt Then
            'Just check if the test Angle (ang2) resides in between the control angles
            If ang2 > cbetapc And ang2 > cbetapt Then
                '<----Open Up to the Right
                'its between the end controls
            ElseIf ang2 < cbetapc And ang2 < cbetapt Then
                'its still between the end controls
            Else
                ' Reached when pc > pt and ang2 lies between pt and pc, which is the arc's span.
                ' For example, pc = π/2, pt = 0 and ang2 = π/4 lands here; ang2 = 3π/4 falls
                ' through to False.
                yesbetweenendsflag = True
                Exit Sub
            End If
        ElseIf (cbetapc < cbetapt) Then
            'Just check if the test Angle resides outside
            If ang2 > cbetapc And ang2 < cbetapt Then
                '<---open to the left
            Else
                ' Reached when pc < pt and ang2 is at or past pt or at or before pc, which is the
                ' span of an arc wrapping through angle 0.
                yesbetweenendsflag = True
                Exit Sub
            End If
        Else
            ' pc equal to pt is treated as covering every angle.
            yesbetweenendsflag = True
            Exit Sub
        End If
        yesbetweenendsflag = False
    End Sub
    ''' <summary>
    ''' Winding-angle test: sums the signed angle at the test point between each pair of consecutive
    ''' vertices, including the pair from the last vertex to the first. The total is near ±2π inside
    ''' and near 0 outside, and π splits the two. For the unit square with the point (0.5, 0.5),
    ''' each of the four angles is ±π/2, so the point is inside. The array must hold at least one
    ''' vertex.
    ''' </summary>
    Public Function PointInPolygon(ByVal X As Single, ByVal Y As Single, ByVal polygon_points() As point3d) As Boolean
        If onerrflag Then On Error Resume Next
        Dim i As Integer
        Dim total_angle As Single

        ' Get the angle between the last point and the first.
        i = UBound(polygon_points)
        ' The closing edge is added first, so the vertex list does not need its first point
        ' repeated at the end; a repeated point would only add an angle of 0.
        total_angle = GetAngle(polygon_points(i).x, polygon_points(i).y, _
            X, Y, polygon_points(0).x, polygon_points(0).y)

        ' Add the angles from the point to each other pair of points.
        For i = 0 To UBound(polygon_points) - 1
            total_angle = total_angle + _
                GetAngle(polygon_points(i).x, polygon_points(i).y, _
                         X, Y, _
                         polygon_points(i + 1).x, _
                         polygon_points(i + 1).y)
        Next i

        ' The total angle should be 2 * PI or -2 * PI if
        ' the point is in the polygon and close to zero
        ' if the point is outside the polygon.
        Return (Math.Abs(total_angle) > System.Math.PI)
    End Function
    ''' <summary>
    ''' Signed angle at B from BA to BC in (-π, π]. The cross product's sign gives the turning
    ''' direction and the dot product gives the cosine side.
    ''' </summary>
    Public Function GetAngle(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single
        ' Find the dot and cross products.
        If onerrflag Then On Error Resume Next
        Dim dot_product As Single
        Dim cross_product As Single

        dot_product = DotProduct(Ax, Ay, Bx, By, Cx, Cy)
        cross_product = CrossProductLength(Ax, Ay, Bx, By, Cx, Cy)

        ' Calculate the angle.

        GetAngle = ATan2(cross_product, dot_product)
    End Function
    ''' <summary>
    ''' Dot product of the vectors B→A and B→C.
    ''' </summary>
    Private Function DotProduct(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single
        ' Get the vectors' coordinates.
        If onerrflag Then On Error Resume Next
        Dim BAx As Single
        Dim BAy As Single
        Dim BCx As Single
        Dim BCy As Single

        BAx = Ax - Bx
        BAy = Ay - By
        BCx = Cx - Bx
        BCy = Cy - By

        ' Calculate the dot product.

        DotProduct = BAx * BCx + BAy * BCy
    End Function


    ''' <summary>
    ''' z component of the cross product of B→A and B→C. It is positive when C lies
    ''' counter-clockwise from A as seen from B.
    ''' </summary>
    Public Function CrossProductLength(ByVal Ax As Single, ByVal Ay As Single, ByVal Bx As Single, ByVal By As Single, ByVal Cx As Single, ByVal Cy As Single) As Single
        ' Get the vectors' coordinates.
        Dim BAx As Single = Ax - Bx
        Dim BAy As Single = Ay - By
        Dim BCx As Single = Cx - Bx
        Dim BCy As Single = Cy - By

        ' Calculate the Z coordinate of the cross product.

        Dim cross_prod As Single = BAx * BCy - BAy * BCx
        Return cross_prod

    End Function

    ' Calculate the appropriate value for Atan2.
    Public Function ATan2(ByVal opp As Single, ByVal adj As Single) As Single
        ' Get an angle between 0 and Pi / 2.
        If onerrflag Then On Error Resume Next
        Dim result As Single

        ' Dot products within 0.0001 of zero are treated as exactly perpendicular, giving
        ' magnitude π/2.
        If Math.Abs(adj) < 0.0001 Then
            ' This is vertical.
            ' We're either pointing straight up or straight down.
            result = System.Math.PI / 2
        Else
            ' Find the basic angle.
            result = Math.Atan(Math.Abs(opp / adj))
        End If

        ' See if we need to move into another quadrant.
        If adj < 0 Then result = System.Math.PI - result
        ' Quadrant handling: a negative adj reflects the angle to π minus itself, and a negative
        ' opp flips the sign. For example, opp = 1 and adj = -1 give π - π/4 = 3π/4.
        If opp < 0 Then result = -result

        ATan2 = result
    End Function
    ''' <summary>
    ''' Turns an "hours:minutes" string into total minutes; "13:45" gives 13·60 + 45 = 825. It
    ''' expects a colon, and reads at most two characters after it as minutes.
    ''' </summary>
    Function MakeTimeVal(ByVal timestring As String) As Single
        If onerrflag Then On Error Resume Next
        Dim pos1, pos2 As Integer
        Dim hrs, mins As Integer
        pos1 = InStr(timestring, ":")
        hrs = CInt(Left(timestring, pos1 - 1))
        pos2 = InStr(pos1 + 1, timestring, ":")
        mins = CInt(Mid(timestring, pos1 + 1, 2))
        MakeTimeVal = hrs * 60 + mins
    End Function
    ''' <summary>
    ''' Rotates (x, y, z) by Angle about a line parallel to an axis through the origin point: 1 is
    ''' the x axis, 2 the y axis, and any other value the z axis. For example, axis 3, angle π/2 and
    ''' the point (1,0,0) about (0,0,0) give (0,1,0).
    ''' </summary>
    Public Sub RotatePoint(ByVal axis As Integer, ByVal Angle As Single, ByVal x As Single, ByVal y As Single, ByVal z As Single, ByVal xorigin As Single, ByVal yorigin As Single, ByVal zorigin As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single)
        If onerrflag Then On Error Resume Next
        ' The inputs are ByVal copies, so callers may pass the same variables as outputs, as
        ' RotateObject does. Writing x1 does not change the x that the following lines read.
        x = x - xorigin
        y = y - yorigin
        z = z - zorigin
        Select Case axis
            Case 1
                x1 = x
                y1 = y * System.Math.Cos(Angle) - z * System.Math.Sin(Angle)
                z1 = z * System.Math.Cos(Angle) + y * System.Math.Sin(Angle)
            Case 2
                x1 = x * System.Math.Cos(Angle) - z * System.Math.Sin(Angle)
                y1 = y
                z1 = z * System.Math.Cos(Angle) + x * System.Math.Sin(Angle)
            Case Else
                x1 = x * System.Math.Cos(Angle) - y * System.Math.Sin(Angle)
                y1 = y * System.Math.Cos(Angle) + x * System.Math.Sin(Angle)
                z1 = z
        End Select
        ' The rotation is done relative to the origin point, then the result is moved back.
        x1 = x1 + xorigin
        y1 = y1 + yorigin
        z1 = z1 + zorigin
    End Sub
    ''' <summary>
    ''' Rotates one object in place and refreshes its stored bounding box. kc 6 objects are handled
    ''' by rotating each member in turn, recursing, then updating the figure's box; they skip the
    ''' GetMaxObjectSize call at the end.
    ''' </summary>
    Public Sub RotateObject(ByVal DrawingIndex As Integer, ByVal TheObjectRow As Integer, ByVal AxisType As Integer, ByVal Xorigin As Single, ByVal Yorigin As Single, ByVal Zorigin As Single, ByVal RotationAngle As Single)
        If onerrflag Then On Error Resume Next
        Dim CMRowArray() As Integer
        Dim k1, i1 As Integer
        Dim CrossMemberRow As Integer
        Dim FigureRowArray() As Integer
        Dim j1, FigureRow As Integer
        With Drawings(DrawingIndex).ObjectArray(TheObjectRow)
            ' Only kc 6 objects with |FillStyle| = 3 carry a Rotation value, which is reduced by
            ' the angle.
            If .kc = 6 Then
                If System.Math.Abs(.FillStyle) = 3 Then
                    Drawings(DrawingIndex).ObjectArray(TheObjectRow).Rotation =
                    Drawings(DrawingIndex).ObjectArray(TheObjectRow).Rotation - RotationAngle
                End If
                ReDim FigureRowArray(0)
                ' The loop treats element 0 of the filled array as the count of rows that follow.
                GetFigureObjects(0, DrawingIndex, TheObjectRow, FigureRowArray)
                For j1 = 1 To FigureRowArray(0)
                    FigureRow = FigureRowArray(j1)
                    RotateObject(DrawingIndex, FigureRow, AxisType, Xorigin, Yorigin, Zorigin, RotationAngle)
                Next j1
                ReDim CMRowArray(0)
                ' Only objects returned here with kc 6 and |FillStyle| = 3 get their Rotation
                ' adjusted; their points are not rotated in this loop.
                GetObjects(DrawingIndex, TheObjectRow, CMRowArray)
                For k1 = 1 To CMRowArray(0)
                    CrossMemberRow = CMRowArray(k1)
                    If System.Math.Abs(Drawings(DrawingIndex).ObjectArray(CrossMemberRow).FillStyle) = 3 And Drawings(DrawingIndex).ObjectArray(CrossMemberRow).kc = 6 Then
                        Drawings(DrawingIndex).ObjectArray(CrossMemberRow).Rotation =
                        Drawings(DrawingIndex).ObjectArray(CrossMemberRow).Rotation - RotationAngle
                    End If
                Next k1
                UpdateFigureBoundingBox(DrawingIndex, TheObjectRow)
                Exit Sub
            ElseIf 8 = .kc Then
                RotatePoint(AxisType, RotationAngle, .x1, .y1, .z1, Xorigin, Yorigin, Zorigin, .x1, .y1, .z1)
                RotatePoint(AxisType, RotationAngle, .x2, .y2, .z2, Xorigin, Yorigin, Zorigin, .x2, .y2, .z2)
                RotatePoint(AxisType, RotationAngle, .x3, .y3, .z3, Xorigin, Yorigin, Zorigin, .x3, .y3, .z3)
                ' For kc 8, betapc, betapt and radius are passed through RotatePoint as a fourth
                ' point triple.
                RotatePoint(AxisType, RotationAngle, .betapc, .betapt, .radius, Xorigin, Yorigin, Zorigin, .betapc, .betapt, .radius)
            Else
                ' Every other kind has only its two end points rotated.
                RotatePoint(AxisType, RotationAngle, .x1, .y1, .z1, Xorigin, Yorigin, Zorigin, .x1, .y1, .z1)
                RotatePoint(AxisType, RotationAngle, .x2, .y2, .z2, Xorigin, Yorigin, Zorigin, .x2, .y2, .z2)

            End If
            ' Recomputes the object's bounding box (bx1..bz2) after its points have moved.
            GetMaxObjectSize(FormMain.PictureBox1, DrawingIndex, TheObjectRow, .bx1, .by1, .bz1, .bx2, .by2, .bz2)
        End With
    End Sub
    ''' <summary>
    ''' Clamps a value to ±9999900; for example, 1e8 becomes 9999900.
    ''' </summary>
    Public Function CheckMax(ByVal thevalue As Single) As Single
        If onerrflag Then On Error Resume Next
        Dim ex As Single = 9999900.0#
        If thevalue < -ex Then
            thevalue = -ex
        ElseIf thevalue > ex Then
            thevalue = ex
        End If
        CheckMax = thevalue
    End Function
    ''' <summary>
    ''' Gives the elevations z1/z2 at the ends of a span of Startangle..FinalAngle on an arc object.
    ''' It uses that arc's rise per radian, anchors at the arc end matching the shared
    ''' foundpointx/foundpointy, and takes its direction from the sign of thisAccumAngle.
    ''' </summary>
    Public Sub CalcProjectElevation(ByVal ThisObjectRow As Integer, ByVal DrawingIndex As Integer, ByVal thisAccumAngle As Single, ByVal Startangle As Single, ByVal FinalAngle As Single, ByRef z1 As Single, ByRef z2 As Single)
        If onerrflag Then On Error Resume Next
        Dim Length, ElevationDiff, thisSubtense, TotalSubtense As Single
        'Using the known start and end heights, find the Height of the project point
        Dim dz, ThisArcLength As Single
        Dim dummy As Single
        'This function is called to find the elevation at which a projected point is on the Arc section
        'Used for SINGLE arcs only!!!
        'Determine the arc Length
        dz = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z2 - Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z1
        'Get it going from 3.0* to -3.0* in the right direction.
        If Drawings(DrawingIndex).ObjectArray(ThisObjectRow).betapc > Drawings(DrawingIndex).ObjectArray(ThisObjectRow).betapt Then
            ' This is the angle swept from betapt up to betapc in radians, adding 2π when the
            ' range wraps through 0. The later division by it makes Length a rise per radian, not
            ' a length.
            ThisArcLength = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).betapc - Drawings(DrawingIndex).ObjectArray(ThisObjectRow).betapt
        Else
            ThisArcLength = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).betapc + CSng(2 * System.Math.PI) - Drawings(DrawingIndex).ObjectArray(ThisObjectRow).betapt
        End If

        'Find the grade..
        Length = CheckZero(dz) / CheckZero(ThisArcLength)

        'Find the subtense..
        If FinalAngle > Startangle Then
            ' Span of the projected part, also wrapped into one positive turn.
            thisSubtense = FinalAngle - Startangle
        Else
            thisSubtense = FinalAngle + CSng(2 * System.Math.PI) - Startangle
        End If
        ' Anchors at z1 when the object's start point is within 0.001 (Manhattan) of the found
        ' point, and at z2 otherwise. For example, with z1 = 100, z2 = 110, pc = π and pt = 0, the
        ' rate is 3.183 per radian; a span of π/2 with a positive angle gives z1 = 95 and z2 =
        ' 100.
        If Math.Abs(Drawings(DrawingIndex).ObjectArray(ThisObjectRow).x1 - foundpointx) +
            Math.Abs(Drawings(DrawingIndex).ObjectArray(ThisObjectRow).y1 - foundpointy) < 0.001 Then
            ' A positive accumulated angle puts the anchor at the span's far end, so the elevation
            ' is stepped back from it; otherwise the span rises forward from the anchor.
            If thisAccumAngle > 0 Then
                z1 = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z1 - (Length * thisSubtense)
                z2 = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z1
            Else
                z1 = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z1
                z2 = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z1 + (Length * thisSubtense)
            End If
        Else
            If thisAccumAngle > 0 Then
                z1 = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z2 - (Length * thisSubtense)
                z2 = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z2
            Else
                z1 = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z2
                z2 = Drawings(DrawingIndex).ObjectArray(ThisObjectRow).z2 + (Length * thisSubtense)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills o4 as a new arc (kc 2) that takes the source object's style and layer, takes its
    ''' centre and radius from c, and runs from angle thispc to thispt. Its end elevations follow
    ''' the source arc's rise per radian over the new arc's subtense.
    ''' </summary>
    Public Sub ExtendArc(ByRef o4 As ObjectType, ByVal drawingindex As Integer, ByVal thisobjectrow As Integer, ByVal thispc As Single, ByVal thispt As Single)
        If onerrflag Then On Error Resume Next
        Dim Slope, Length, ThisArcLength, TotalSubtense As Single
        Dim preciseangle As Double
        Dim actualarclength As Single
        Dim t, p1, p2, c1, c2, c3, x3, y3, z3, grade, gradeinrad, g1, R, b1, b2, betapc, betapt, sb, m2elev As Single

        o4.kc = 2
        o4.Style = Drawings(drawingindex).ObjectArray(thisobjectrow).Style
        o4.layer = Drawings(drawingindex).ObjectArray(thisobjectrow).layer

        ' The centre's z is set to 0; only x3 and y3 are copied.
        o4.x3 = c.x3
        o4.y3 = c.y3
        o4.z3 = 0
        o4.radius = c.radius
        o4.betapc = thispc
        o4.betapt = thispt
        'find arc from angle
        CalcCircleCoords(c.x3, c.y3, c.radius, thispc, o4.x1, o4.y1)
        CalcCircleCoords(c.x3, c.y3, c.radius, thispt, o4.x2, o4.y2)
        Dim dz As Single
        Dim dummy As Single
        'This function is called to find the elevation at which a projected point is on the Arc section
        'Used for SINGLE arcs only!!!
        'Determine the arc Length
        dz = Drawings(drawingindex).ObjectArray(thisobjectrow).z2 - Drawings(drawingindex).ObjectArray(thisobjectrow).z1
        'Get it going from 3.0* to -3.0* in the right direction.
        If Drawings(drawingindex).ObjectArray(thisobjectrow).betapc > Drawings(drawingindex).ObjectArray(thisobjectrow).betapt Then
            ' Same angle sweep and rise-per-radian as in CalcProjectElevation, taken from the
            ' source object.
            ThisArcLength = Drawings(drawingindex).ObjectArray(thisobjectrow).betapc - Drawings(drawingindex).ObjectArray(thisobjectrow).betapt
        Else
            ThisArcLength = Drawings(drawingindex).ObjectArray(thisobjectrow).betapc + CSng(2 * System.Math.PI) - Drawings(drawingindex).ObjectArray(thisobjectrow).betapt
        End If

        'Find the grade..
        Length = CheckZero(dz) / CheckZero(ThisArcLength)

        'Find the subtense..
        If thispc > thispt Then
            TotalSubtense = thispc - thispt
        Else
            TotalSubtense = thispc + CSng(2 * System.Math.PI) - thispt
        End If
        ' If the source's start point matches the shared found point, the new arc ends at the
        ' source's z2 and starts lower by rate × subtense. Otherwise it starts at the source's z1
        ' and rises by that amount.
        If Math.Abs(Drawings(drawingindex).ObjectArray(thisobjectrow).x1 - foundpointx) + Math.Abs(Drawings(drawingindex).ObjectArray(thisobjectrow).y1 - foundpointy) < 0.001 Then

            o4.z1 = Drawings(drawingindex).ObjectArray(thisobjectrow).z2 - (Length * TotalSubtense)
            o4.z2 = Drawings(drawingindex).ObjectArray(thisobjectrow).z2
        Else
            o4.z1 = Drawings(drawingindex).ObjectArray(thisobjectrow).z1
            o4.z2 = Drawings(drawingindex).ObjectArray(thisobjectrow).z1 + (Length * TotalSubtense)
        End If

    End Sub
    ''' <summary>
    ''' Builds o4 from a copy of the arc stored in the equation, with new angles and end points. Its
    ''' elevations come from the equation's grade applied to the arc length of the new span.
    ''' </summary>
    Public Sub ExtendArc2(ByVal thisarcequation As ArcEquationType, ByVal thispc As Single, ByVal thispt As Single, ByVal thiscursorx As Single, ByVal thiscursory As Single, ByRef o4 As ObjectType)
        If onerrflag Then On Error Resume Next
        Dim Slope, Length, ThisArcLength, TotalSubtense As Single
        Dim preciseangle As Double
        Dim actualarclength As Single
        Dim t, p1, p2, c1, c2, c3, x3, y3, z3, grade, gradeinrad, g1, R, b1, b2, betapc, betapt, sb, m2elev As Single

        o4 = thisarcequation.arc
        o4.betapc = thispc
        o4.betapt = thispt
        CalcCircleCoords(thisarcequation.arc.x3, thisarcequation.arc.y3, thisarcequation.arc.radius, thispc, o4.x1, o4.y1)
        CalcCircleCoords(thisarcequation.arc.x3, thisarcequation.arc.y3, thisarcequation.arc.radius, thispt, o4.x2, o4.y2)
        Dim dummy As Single

        If thispc > thispt Then
            TotalSubtense = thispc - thispt
        Else
            TotalSubtense = thispc + CSng(2 * System.Math.PI) - thispt
        End If
        ' The anchor end is chosen by whether the equation arc's start point is within 0.001 of
        ' the cursor.
        If Math.Abs(thisarcequation.arc.x1 - thiscursorx) + Math.Abs(thisarcequation.arc.y1 - thiscursory) < 0.001 Then

            ' grade × subtense × radius is the rise over the arc length; for example, 0.02 × 0.5 ×
            ' 50 = 0.5.
            o4.z1 = thisarcequation.arc.z2 - (thisarcequation.grade * TotalSubtense * thisarcequation.arc.radius)
            o4.z2 = thisarcequation.arc.z2
        Else
            o4.z1 = thisarcequation.arc.z1
            o4.z2 = thisarcequation.arc.z1 + (thisarcequation.grade * TotalSubtense * thisarcequation.arc.radius)
        End If
    End Sub
    ''' <summary>
    ''' Like ExtendArc2, but it always anchors on the equation arc's z1 and picks the direction from
    ''' the sign of thisaccumangle.
    ''' </summary>
    Public Sub ExtendArc3(ByVal thisarcequation As ArcEquationType, ByVal thispc As Single, ByVal thispt As Single, ByVal thisaccumangle As Single, ByRef o4 As ObjectType)
        If onerrflag Then On Error Resume Next
        Dim Slope, Length, ThisArcLength, TotalSubtense As Single
        Dim preciseangle As Double
        Dim actualarclength As Single
        Dim t, p1, p2, c1, c2, c3, x3, y3, z3, grade, gradeinrad, g1, R, b1, b2, betapc, betapt, sb, m2elev As Single
        o4 = thisarcequation.arc
        o4.betapc = thispc
        o4.betapt = thispt
        CalcCircleCoords(thisarcequation.arc.x3, thisarcequation.arc.y3, thisarcequation.arc.radius, thispc, o4.x1, o4.y1)
        CalcCircleCoords(thisarcequation.arc.x3, thisarcequation.arc.y3, thisarcequation.arc.radius, thispt, o4.x2, o4.y2)
        Dim dummy As Single
        'Determine the arc total subtense
        If thispc > thispt Then
            TotalSubtense = thispc - thispt
        Else
            TotalSubtense = thispc + CSng(2 * System.Math.PI) - thispt
        End If


        ' A positive accumulated angle makes z1 the new arc's end elevation, so its start lies
        ' lower by grade × arc length.
        If thisaccumangle > 0 Then

            o4.z1 = thisarcequation.arc.z1 - (thisarcequation.grade * TotalSubtense * thisarcequation.arc.radius)
            o4.z2 = thisarcequation.arc.z1
        Else
            o4.z1 = thisarcequation.arc.z1
            o4.z2 = thisarcequation.arc.z1 + (thisarcequation.grade * TotalSubtense * thisarcequation.arc.radius)
        End If
    End Sub
    ''' <summary>
    ''' Moves the end point (x2, y2) onto the line y = slope·x + yint toward the cursor, and sets z2
    ''' from z1 plus grade times the horizontal distance, signed by direction.
    ''' </summary>
    Public Sub ExtendLine(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal slope As Single, ByVal yint As Single, ByVal grade As Single, ByVal thiscursorx As Single, ByVal thiscursory As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)
        If onerrflag Then On Error Resume Next
        Dim Lengthcoefficient As Single
        ' In fixed-length mode the cursor is replaced by the point at the set length from (x1, y1)
        ' along the line, on the cursor's side. Slopes above 10000 in magnitude are treated as
        ' vertical.
        If SetDimension.LineLength.OnOff = True Then
            If Math.Abs(slope) > 10000 Then
                thiscursorx = x1
                thiscursory = (SetDimension.LineLength.Value * System.Math.Sign(thiscursory - y1)) + y1
            Else
                ' cos(atan(slope)) turns the length along the line into its x extent; for example,
                ' length 10 at slope 0 toward a cursor on the right gives x = x1 + 10.
                thiscursorx = (SetDimension.LineLength.Value * System.Math.Cos(System.Math.Atan(slope)) * System.Math.Sign(thiscursorx - x1)) + x1
                thiscursory = (slope * thiscursorx) + yint
            End If
        End If
        ' For shallow lines x is taken from the cursor and y from the equation; for steep lines it
        ' is the reverse. This keeps a small cursor move from causing a large jump.
        If slope <= 1 And slope >= -1 Then
            x2 = thiscursorx
            y2 = (slope * thiscursorx) + yint
        Else
            y2 = thiscursory
            x2 = (thiscursory - yint) / slope
        End If
        Dim dx, dy As Single
        dx = x2 - x1
        dy = y2 - y1
        ' The grade sign follows the x direction, or the y direction when the move is nearly
        ' vertical. For example, going from (0,0) to (-4,-2) with grade 0.1 gives z2 = z1 - 0.447.
        If System.Math.Abs(dx) < 0.001 Then
            Lengthcoefficient = System.Math.Sign(dy)
        Else
            Lengthcoefficient = System.Math.Sign(dx)
        End If
        Dim DeltaLength As Single
        DeltaLength = System.Math.Sqrt(dx * dx + dy * dy)
        z2 = z1 + (Lengthcoefficient * grade * DeltaLength)
    End Sub
    ''' <summary>
    ''' Fills a line equation record with the start point, slope and intercept, and with a grade
    ''' equal to dz over the horizontal length of (dx, dy).
    ''' </summary>
    Public Sub LineEquationSetup(ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal slope1 As Single, ByVal yint1 As Single, ByVal dx As Single, ByVal dy As Single, ByVal dz As Single, ByRef ThisLineEquation As LineEquationType)
        If onerrflag Then On Error Resume Next
        Dim Lengthcoefficient As Single
        ThisLineEquation.x1 = x1
        ThisLineEquation.y1 = y1
        ThisLineEquation.z1 = z1
        ThisLineEquation.slope = slope1
        ThisLineEquation.yint = yint1
        'find out if this line points TOWARDS or AWAY from Zero
        If System.Math.Abs(dx) < 1 / 100000.0# Then
            ' Only nearly vertical lines take their sign from dy; all others use +1, so their
            ' grade is dz/length whatever the sign of dx.
            Lengthcoefficient = System.Math.Sign(dy)
        Else
            Lengthcoefficient = 1
        End If
        If System.Math.Abs(dz) < 1 / 1000000.0# Then
            ThisLineEquation.grade = 0
        Else
            ' For example, dx = 30, dy = 40 and dz = 5 give a grade of 0.1. A dz under 1e-6 sets
            ' the grade to exactly 0.
            ThisLineEquation.grade = (Lengthcoefficient * dz) / CheckZero(System.Math.Sqrt(dx * dx + dy * dy))
        End If
        
    End Sub
    ''' <summary>
    ''' Returns the rise dz, the run Length and grade = dz/Length for a CR object. Lines use
    ''' horizontal length, arcs use radius × swept angle, and curves use the stored x3. For an
    ''' unknown type, the grade is set to 0 and dz and Length are left unchanged.
    ''' </summary>
    Public Sub CalcObjectGradeEquationCR(ByVal theObject As CRObject, ByRef dz As Single, ByRef grade As Single, ByRef Length As Single)
        If onerrflag Then On Error Resume Next
        Dim templength As Single
        Dim dx As Single
        Dim dy As Single
        With theObject
            Select Case .ObjectType
                Case 1, 7 'This is a line
                    dx = .x2 - .x1
                    dy = .y2 - .y1
                    dz = .z2 - .z1
                    Length = System.Math.Sqrt(dx * dx + dy * dy)
                Case 2 'This is an Arc
                    ' An arc from 0 to exactly 2π is a full circle. Otherwise the sweep from
                    ' BetaPT up to BetaPC is used, wrapping through 0; for example, radius 20 with
                    ' π/2 to 0 gives 31.42.
                    If .BetaPC = 0 And .BetaPT = CSng(System.Math.PI * 2) Then
                        Length = System.Math.PI * .Radius * 2
                    ElseIf .BetaPC > .BetaPT Then
                        Length = .Radius * (System.Math.Abs(.BetaPC - .BetaPT))
                    Else
                        Length = .Radius * (System.Math.Abs(.BetaPC + CSng(2 * System.Math.PI) - .BetaPT))
                    End If
                    dz = .z2 - .z1
                Case 3 'This is a curve
                    ' For a curve, x3 holds the length and the rise is taken as z1 - z2, the
                    ' opposite sign to lines and arcs.
                    Length = .x3
                    dz = .z1 - .z2
                Case Else
                    grade = 0
                    Exit Sub
            End Select
        End With
        'calculate the precise length of the line \
        If Length > 0.0000001 And Math.Abs(dz) > 0.000001 Then
            'find grade
            grade = dz / Length
        Else
            grade = 0
        End If
        ' Near-zero grades from rounding are forced to exactly 0.
        If Math.Abs(grade) < 0.0000001 Then grade = 0

    End Sub
    ''' <summary>
    ''' Same calculation as CalcObjectGradeEquationCR, but for a drawing object chosen by kc; here
    ''' only kc 1 counts as a line. For example, a line from (0,0,10) to (30,40,15) gives Length 50,
    ''' dz 5 and grade 0.1.
    ''' </summary>
    Public Sub CalcObjectGradeEquation(ByVal DrawingIndex As Integer, ByVal ThisObjectRow As Integer, ByRef dz As Single, ByRef grade As Single, ByRef Length As Single)
        If onerrflag Then On Error Resume Next
        Dim templength As Single
        Dim dx As Single
        Dim dy As Single
        With Drawings(DrawingIndex).ObjectArray(ThisObjectRow)
            Select Case .kc
                Case 1 'This is a line
                    dx = .x2 - .x1
                    dy = .y2 - .y1
                    dz = .z2 - .z1
                    Length = System.Math.Sqrt(dx * dx + dy * dy)
                Case 2 'This is an Arc
                    If .betapc = 0 And .betapt = CSng(2 * System.Math.PI) Then
                        Length = System.Math.PI * .radius * 2
                    ElseIf .betapc > .betapt Then
                        Length = .radius * (System.Math.Abs(.betapc - .betapt))
                    Else
                        Length = .radius * (System.Math.Abs(.betapc + CSng(2 * System.Math.PI) - .betapt))
                    End If
                    dz = .z2 - .z1
                Case 3 'This is a curve
                    ' For a curve, x3 holds the length and the rise is taken as z1 - z2, the
                    ' opposite sign to lines and arcs.
                    Length = .x3
                    dz = .z1 - .z2
                Case Else
                    grade = 0
                    Exit Sub
            End Select
        End With
        'calculate the precise Length of the line \
        If Length > 0.0000001 And Math.Abs(dz) > 0.000001 Then
            'find grade
            grade = dz / Length
        Else
            grade = 0
        End If
        ' Near-zero grades from rounding are forced to exactly 0.
        If Math.Abs(grade) < 0.0000001 Then grade = 0

    End Sub
End Module
