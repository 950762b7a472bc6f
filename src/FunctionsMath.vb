Partial Module FunctionsMath

    ''' <summary>
    ''' Exchanges two Single values through a temporary; both arguments are ByRef, so the caller's
    ''' variables change.
    ''' </summary>
    Public Sub TOMSWAP(ByRef t1 As Single, ByRef t2 As Single)
        If onerrflag = True Then On Error Resume Next
        Dim T3 As Single

        T3 = t1
        t1 = t2
        t2 = T3

    End Sub

    ''' <summary>
    ''' Double counterpart of TOMSWAP; it has no onerrflag check, so errors are never suppressed
    ''' here.
    ''' </summary>
    Public Sub TOMSWAPdbl(ByRef t1 As Double, ByRef t2 As Double)
        Dim T3 As Double

        T3 = t1
        t1 = t2
        t2 = T3

    End Sub

    ''' <summary>
    ''' Finds the point at distance slength/(2*stheta) from (scx1, scy1), taken across the direction
    ''' given by sgamma and stheta, and returns it in srx/sry; this follows the clothoid relation in
    ''' which the angle swept over a length L ending at radius R is L/(2R).
    ''' </summary>
    Public Sub CalcSpiralRadius(ByVal scx1 As Single, ByVal scy1 As Single, ByVal slength As Single, ByVal stheta As Single, ByVal sgamma As Single, ByRef srx As Single, ByRef sry As Single)
        If onerrflag = True Then On Error Resume Next
        Dim slat As Single
        Dim sdep As Single

        ' A zero angle would divide by zero, so the sub returns early and srx/sry keep whatever
        ' the caller had in them.
        If stheta = 0 Then
            Exit Sub
        End If
        ' Example: slength 100 and stheta 0.5 give slat = -100; a negative stheta flips the sign,
        ' so the point falls on the other side.
        slat = -slength / (2 * stheta)
        sdep = HPI - (sgamma - stheta)
        srx = scx1 + slat * Math.Sin(sdep)
        sry = scy1 - slat * Math.Cos(sdep)

    End Sub

    ''' <summary>
    ''' Returns in cbeta the angle of (xin, yin) as seen from the centre (radcircx, radcircy),
    ''' measured from the +x axis and kept non-negative.
    ''' </summary>
    Public Sub CalcCircleAngle(ByVal xin As Single, ByVal yin As Single, ByVal radcircx As Single, ByVal radcircy As Single, ByRef cbeta As Single)
        If onerrflag = True Then On Error Resume Next
        Dim dx As Single
        Dim dy As Single

        ' CheckZero turns an exact zero difference into 1e-9, so the division below never divides
        ' by zero, and a point level with the centre counts as dy > 0.
        dx = CheckZero(xin - radcircx)
        dy = CheckZero(yin - radcircy)
        cbeta = Math.Atan(dy / dx)
        ' Math.Atan only covers one half-turn, so the signs pick the quadrant: upper-left adds PI,
        ' lower-right adds TWOPI to the negative result, and lower-left adds PI. Example: dx = 1,
        ' dy = -1 gives -π/4 + TWOPI.
        If dy > 0 Then
            If dx < 0 Then cbeta = cbeta + PI
        Else
            If dx > 0 Then
                cbeta = cbeta + TWOPI
            Else
                cbeta = cbeta + PI
            End If
        End If
        If cbeta < 0 Then cbeta = cbeta + TWOPI
    End Sub

    ''' <summary>
    ''' Fits a spiral that ends at (tempscx, tempscy): it measures the turn between the radius line
    ''' and the tangent line, derives a length from it, then picks, from four orientations, the one
    ''' whose start lies nearest the cursor. It writes the length to spiral.x3, the angle to y3, the
    ''' direction to z3 and the start point to x2/y2.
    ''' </summary>
    Public Sub CalcSpiralFitSC(ByVal FitObject As ObjectType, ByVal tempscx As Single, ByVal tempscy As Single, ByVal tangent As ObjectType, ByVal fittype As Integer, ByRef spiral As ObjectType)
        If onerrflag = True Then On Error Resume Next
        Dim tempscx1 As Single
        Dim tempscy1 As Single
        Dim scz1 As Single
        Dim tempscx2 As Single
        Dim tempscy2 As Single
        Dim scz2 As Single
        Dim distance As Single
        Dim scBeta As Single
        Dim scAzm As Single
        Dim sctan As Single
        Dim clAzimuth As String
        Dim scdx As Single
        Dim scdy As Single
        Dim scdz As Single
        Dim clSlope As Single
        Dim clYint As Single
        Dim cltemp As Single
        Dim clAzimuth1 As String
        Dim scBeta1 As Single
        Dim scAzm1 As Single
        Dim scdx1 As Single
        Dim scdy1 As Single
        Dim scdz1 As Single
        Dim clSlope1 As Single
        Dim clYint1 As Single
        Dim cltemp1 As Single
        Dim clAzimuth2 As String
        Dim scBeta2 As Single
        Dim scAzm2 As Single
        Dim scdx2 As Single
        Dim scdy2 As Single
        Dim scdz2 As Single
        Dim clSlope2 As Single
        Dim clYint2 As Single
        Dim cltemp2 As Single
        Dim j As Integer
        Dim tf As Single
        Dim tfc As Single
        Dim tft As Single
        Dim R1 As Single
        Dim x1 As Single
        Dim spcoord(1) As Single
        Dim D2 As Single
        Dim d3 As Single
        Dim d5 As Single
        Dim D6 As Single
        Dim d7 As Single
        Dim dbeta As Single
        Dim dx2 As Single
        Dim dy2 As Single
        Dim dz2 As Single
        Dim dbeta1 As Single
        Dim dx3 As Single
        Dim dy3 As Single
        Dim dz3 As Single
        Dim D8 As Single
        Dim mindist As Single
        Dim minnum As Integer
        Dim dn As Single
        Dim dbeta2 As Single
        Dim d9 As Single
        Dim sptheta As Single

        ' For kc 3 the radius point comes from CalcSpiralRadius, using x1/y1 as start, x3 as
        ' length, y3 as angle and z3 as direction, which are the same fields this sub writes; any
        ' other kc takes x3/y3 directly as the radius point.
        Select Case FitObject.kc
            Case 3
                CalcSpiralRadius(FitObject.x1, FitObject.y1, FitObject.x3, FitObject.y3, FitObject.z3, tempscx1, tempscy1)
                tempscx2 = tempscx
                tempscy2 = tempscy
            Case Else
                tempscx1 = FitObject.x3
                tempscy1 = FitObject.y3
                tempscx2 = tempscx
                tempscy2 = tempscy
        End Select
        ' Gives the azimuth in degrees of the line from that radius point to (tempscx, tempscy);
        ' scz1 and scz2 are never assigned, so they stay 0.
        CalcLineData(tempscx1, tempscy1, scz1, tempscx2, tempscy2, scz2, distance, scBeta, scAzm, clAzimuth, scdx, scdy, 0, clSlope, clYint)
        scBeta1 = (scAzm - 90) * 0.017453293
        If scBeta1 < 0 Then scBeta1 = scBeta1 + TWOPI
        ' Radius azimuth plus 90 degrees, converted to radians and lifted into positive range,
        ' gives the direction across the radius line.
        scBeta1 = (scAzm + 90) * 0.017453293
        If scBeta1 < 0 Then scBeta1 = scBeta1 + TWOPI
        tempscx1 = tangent.x1
        tempscy1 = tangent.y1
        tempscx2 = tangent.x2
        tempscy2 = tangent.y2
        ' Reuses the same output variables for the tangent line, so scAzm, scdx and scdy now
        ' describe the tangent, and the ARCTAN call further down relies on that.
        CalcLineData(tempscx1, tempscy1, scz1, tempscx2, tempscy2, scz2, distance, scBeta, scAzm, clAzimuth, scdx, scdy, scdz, clSlope, clYint)
        scBeta2 = scAzm * 0.017453293
        ' d7 is the turn between the tangent direction and the direction across the radius line;
        ' the loops bring it into -HPI..HPI, adding TWOPI while it is too low and taking off PI
        ' while it is too high.
        d7 = scBeta2 - scBeta1
        Do While d7 < -HPI
            d7 = d7 + TWOPI
        Loop
        Do While d7 > HPI
            d7 = d7 - PI
        Loop
        ' The tangent line reaches the y of (tempscx, tempscy) at x = tangent.x1 +
        ' D6·tan(scBeta2); d5 is the horizontal gap to that x, and d3 scales the gap by sin(HPI -
        ' scBeta2) into an offset measured across the tangent.
        D6 = (tempscy - tangent.y1)
        D2 = (D6 * Math.Tan(scBeta2))
        d5 = (tempscx - (tangent.x1 + D2))
        D8 = HPI - scBeta2
        d3 = (d5 * Math.Sin(D8))
        ' These are the series for the spiral's along-tangent (tfc) and offset (tft) coordinates
        ' per unit length at angle d7, the same series that CalcSpiralPoint uses.
        tfc = 1 - (d7 * d7 / 10) + (d7 * d7 * d7 * d7 / 216)
        tft = d7 / 3 - (d7 * d7 * d7 / 42)
        ' fittype 1 takes the length from the circle radius as 2·R·d7; other types divide the
        ' offset by tft. Example: d7 = 0.3 gives tft ≈ 0.09936, so an offset d3 of 5 gives a
        ' length near 50.3.
        Select Case fittype
            Case 1
                spiral.x3 = Math.Abs(2 * FitObject.radius * d7)
            Case Else
                If Math.Abs(d3) < 0.00001 Then 'startangle = finser is radius point
                    d3 = tempscy - tangent.y1
                End If
                spiral.x3 = Math.Abs(d3 / tft)
        End Select
        ' A near-zero tft makes the length explode; in that case the length comes from the offset
        ' relation y ≈ L²/(6R), with the vertical gap used as y.
        If spiral.x3 > 999999 Then
            spiral.x3 = Math.Sqrt(FitObject.radius * 6 * Math.Abs(tempscy - tangent.y1))
        End If
        ' Takes the direction of the tangent line, from its dx and dy as ARCTAN measures it, as
        ' the base spiral direction.
        dbeta = ARCTAN(scdx, scdy)


        ' Tries the four combinations of turn sign (-d7 or d7) and direction (dbeta or dbeta +
        ' PI). Each candidate is placed to end at (tempscx, tempscy), and the one whose start is
        ' nearest the shared CursorX/CursorY is kept; the strict < keeps the earliest candidate on
        ' a tie.
        mindist = 9999999
        For j = 1 To 4
            Select Case j
                Case 1
                    sptheta = -d7
                    dn = 0
                Case 2
                    sptheta = d7
                    dn = 0
                Case 3
                    sptheta = -d7
                    dn = PI
                Case 4
                    sptheta = d7
                    dn = PI
            End Select
            dbeta1 = dbeta + dn
            ' Passing sptheta as both the total angle and the angle reached gives the spiral's end
            ' offset from a start at the origin.
            CalcSpiralPoint(0, 0, spiral.x3, sptheta, dbeta1, sptheta, dx2, dy2)
            dx3 = (tempscx - dx2)
            dy3 = (tempscy - dy2)
            d9 = CheckZero(CursorX - dx3)
            D8 = CheckZero(CursorY - dy3)
            If d9 * d9 + D8 * D8 < mindist Then
                mindist = d9 * d9 + D8 * D8
                minnum = j
            End If

        Next j
        ' If no candidate came within the 9999999 starting bound, minnum stays 0 and no case
        ' matches, so the values left by the fourth pass (d7, with PI added) are used.
        Select Case minnum
            Case 1
                sptheta = -d7
                dn = 0
            Case 2
                sptheta = d7
                dn = 0
            Case 3
                sptheta = -d7
                dn = PI
            Case 4
                sptheta = d7
                dn = PI
        End Select
        spiral.y3 = sptheta
        spiral.z3 = dbeta + dn
        ' One wrap each way keeps the stored direction within -TWOPI..TWOPI, provided it started
        ' no more than one turn outside that range.
        If spiral.z3 > TWOPI Then spiral.z3 = spiral.z3 - TWOPI
        If spiral.z3 < -TWOPI Then spiral.z3 = spiral.z3 + TWOPI

        ' Recomputes the end offset for the chosen orientation and sets the start, so that the
        ' spiral finishes exactly at (tempscx, tempscy).
        CalcSpiralPoint(0, 0, spiral.x3, spiral.y3, spiral.z3, spiral.y3, dx2, dy2)
        spiral.x2 = tempscx - dx2
        spiral.y2 = tempscy - dy2
    End Sub

    ''' <summary>
    ''' Gives the point on a circle at angle beta from the +x axis. Example: radius 10 at beta 0
    ''' gives (circradx + 10, circrady).
    ''' </summary>
    Public Sub CalcCircleCoords(ByVal circradx As Single, ByVal circrady As Single, ByVal circrad As Single, ByVal beta As Single, ByRef circx As Single, ByRef circy As Single)
        If onerrflag = True Then On Error Resume Next

        circx = circrad * Math.Cos(beta) + circradx
        circy = circrad * Math.Sin(beta) + circrady
    End Sub

    ''' <summary>
    ''' Gives the point on a spiral of total length slength and total angle stheta, starting at
    ''' (ttsx, ttsy) with direction sgamma, at the place where the angle theta1 has been reached; x
    ''' uses the sine of the direction and y the cosine.
    ''' </summary>
    Public Sub CalcSpiralPoint(ByVal ttsx As Single, ByVal ttsy As Single, ByVal slength As Single, ByVal stheta As Single, ByVal sgamma As Single, ByVal theta1 As Single, ByRef tscx As Single, ByRef tscy As Single)
        If onerrflag = True Then On Error Resume Next
        Dim scumx As Single
        Dim scumy As Single
        Dim spiral1 As Single
        Dim theta As Single
        Dim spgamma As Single
        Dim spdist As Single


        ' A total angle within 1e-5 of zero returns the start point itself.
        If Math.Abs(stheta) > 0.00001 Then
            ' The angle grows with the square of the distance along the spiral, so the distance
            ' reached at theta1 is slength·sqrt(theta1/stheta); Abs keeps the root real when the
            ' two signs differ.
            scumx = Math.Sqrt(Math.Abs(slength * slength * theta1 / stheta))
            ' Along-tangent and offset coordinates come from the clothoid series. Example: slength
            ' 100 with stheta = theta1 = 0.5 gives about 97.53 along and 16.37 offset.
            scumy = scumx * (1 - (theta1 * theta1 / 10) + (theta1 * theta1 * theta1 * theta1 / 216))
            spiral1 = scumx * ((theta1 / 3) - (theta1 * theta1 * theta1 / 42))
            ' The chord from the start makes angle theta with the start direction and has length
            ' offset/sin(theta), so the point lies along sgamma - theta. Continuing the example,
            ' theta ≈ 0.166 and the chord ≈ 98.9.
            theta = Math.Atan(spiral1 / CheckZero(scumy))
            spgamma = sgamma - theta
            spdist = spiral1 / CheckZero(Math.Sin(theta))
            tscx = spdist * Math.Sin(spgamma) + ttsx
            tscy = spdist * Math.Cos(spgamma) + ttsy
        Else
            tscx = ttsx
            tscy = ttsy
        End If

    End Sub

    ''' <summary>
    ''' Replaces an exact zero with 1e-9 so the result can serve as a divisor; every other value,
    ''' however small, passes through unchanged. Callers mostly pass and store Single, so the result
    ''' is narrowed back on assignment.
    ''' </summary>
    Public Function CheckZero(ByVal czvalue As Double) As Double
        If onerrflag = True Then On Error Resume Next

        If czvalue = 0 Then
            CheckZero = 0.000000001
            Exit Function
        End If
        CheckZero = czvalue

    End Function

    ''' <summary>
    ''' For the segment from point 1 to point 2, computes the 3-D length, the differences, slope and
    ''' y-intercept from CalcLine, an azimuth in degrees from the +y axis in clAzm with its StrgNum
    ''' text in clAzimuth, and an angle in radians in clBeta.
    ''' </summary>
    Public Sub CalcLineData(ByVal clX1 As Single, ByVal clY1 As Single, ByVal clZ1 As Single, ByVal clX2 As Single, ByVal clY2 As Single, ByVal clZ2 As Single, ByRef distance As Single, ByRef clBeta As Single, ByRef clAzm As Single, ByRef clAzimuth As String, ByRef cldx As Single, ByRef cldy As Single, ByRef cldz As Single, ByRef clSlope As Single, ByRef clYint As Single)
        If onerrflag = True Then On Error Resume Next
        Dim cltemp As Single

        ' When x and y of both ends are all zero, the sub sets the shared endflag to 0 and
        ' returns, leaving every output as the caller passed it.
        If clX1 = 0 Then
            If clX2 = 0 And clY1 = 0 And clY2 = 0 Then
                endflag = 0
                Exit Sub
            End If
        End If

        ' dx, dy and dz come back with exact zeros turned into 1e-9 by CheckZero.
        Call CalcLine(clX1, clY1, clZ1, clX2, clY2, clZ2, clSlope, clYint, cldx, cldy, cldz)
        distance = Math.Sqrt(cldx * cldx + cldy * cldy + cldz * cldz)
        cltemp = Math.Sqrt(cldx * cldx + cldy * cldy)
        ' A 1e-9 difference vanishes when squared and added in Single, so for a line along an axis
        ' the horizontal length equals that axis's difference exactly; these branches set clAzm to
        ' 0 or 90 and leave clBeta untouched.
        If Math.Abs(cldy) = cltemp Then 'line is = to y
            clAzm = 0
        Else
            If Math.Abs(cldx) = cltemp Then 'line is = to x
                clAzm = 90
            Else
                ' clBeta starts as the line's angle to the x axis, 0..π/2 from Asin, and the two
                ' sign tests below replace it by TWOPI minus that angle. clAzm is 90 less clBeta
                ' in degrees, wrapped into 0..360. Example: (0,0) to (1,1) gives clBeta π/4 and
                ' clAzm 45.
                clBeta = Math.Asin(Math.Abs(cldy) / cltemp)
                If clX2 < clX1 And clY2 > clY1 Then clBeta = TWOPI - clBeta
                If clX2 > clX1 And clY2 < clY1 Then clBeta = TWOPI - clBeta
                clAzm = 90 - (57.29577952 * clBeta)
                If clAzm < 0 Then clAzm = clAzm + 360
                If clAzm >= 360 Then clAzm = clAzm - 360
            End If
        End If
        clAzimuth = StrgNum(clAzm)

    End Sub

    ''' <summary>
    ''' Differences are end minus start, with zeros replaced by 1e-9, so a vertical line still gets
    ''' a finite slope: dy = 5 gives a slope of 5e9. The intercept is taken through the second
    ''' point.
    ''' </summary>
    Public Sub CalcLine(ByVal clX1 As Single, ByVal clY1 As Single, ByVal clZ1 As Single, ByVal clX2 As Single, ByVal clY2 As Single, ByVal clZ2 As Single, ByRef clSlope As Single, ByRef clYint As Single, ByRef cldx As Single, ByRef cldy As Single, ByRef cldz As Single)
        If onerrflag = True Then On Error Resume Next

        cldx = CheckZero(clX2 - clX1)
        cldy = CheckZero(clY2 - clY1)
        cldz = CheckZero(clZ2 - clZ1)
        clSlope = CheckZero(cldy / cldx)
        clYint = clY2 - clSlope * clX2
    End Sub

    ''' <summary>
    ''' Returns the direction of the vector (AtanDX, AtanDY) from the +y axis, with x on the sine
    ''' side, in 0..TWOPI.
    ''' </summary>
    Public Function ARCTAN(ByVal AtanDX As Single, ByVal AtanDY As Single) As Single
        If onerrflag = True Then On Error Resume Next
        Dim atan1 As Single

        ' A zero dy returns PI/2 without looking at the sign of dx.
        If AtanDY = 0 Then
            ARCTAN = PI / 2
        Else
            ' A VB Boolean counts as -1 in arithmetic, so dy < 0 adds PI, and dx < 0 with dy > 0
            ' adds TWOPI. Examples: (1, 1) gives π/4, (1, -1) gives 3π/4 and (-1, 1) gives 7π/4.
            ARCTAN = Math.Atan(AtanDX / AtanDY)
            atan1 = -PI * ((AtanDY < 0) + 2 * (AtanDX < 0 And AtanDY > 0))
            ARCTAN = ARCTAN + atan1
            ' A result of exactly TWOPI is folded back to 0.
            If 2 * PI = ARCTAN Then ARCTAN = 0
        End If

    End Function

    ''' <summary>
    ''' Returns the angle of (x, y) from the +x axis in 0..TWOPI; for x = 0 it gives PI/2 when y ≥ 0
    ''' and 3·PI/2 when y &lt; 0, again counting True as -1.
    ''' </summary>
    Public Function ARTAN(ByVal x As Single, ByVal y As Single) As Single
        If onerrflag = True Then On Error Resume Next
        If x = 0 Then
            ARTAN = (1 - 2 * (y < 0)) * PI / 2
        Else
            ' x < 0 adds PI, and y < 0 with x > 0 adds TWOPI. Example: (1, -1) gives -π/4 + TWOPI.
            ARTAN = Math.Atan(y / x) - PI * ((x < 0) + 2 * (y < 0 And x > 0))
        End If

    End Function

    ''' <summary>
    ''' Gives the perpendicular distance from the cursor to the infinite line through the two
    ''' points, not clipped to the segment, signed by which side the cursor is on: the cross product
    ''' of the cursor offset with the line direction gives the sign, and dividing by the length
    ''' gives the size.
    ''' </summary>
    Public Sub SignedDistance(ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal lx1 As Single, ByVal ly1 As Single, ByVal lx2 As Single, ByVal ly2 As Single, ByRef d1 As Single)
        If onerrflag = True Then On Error Resume Next
        Dim a As Single
        Dim B As Single
        Dim c As Single
        Dim d As Single
        Dim e As Single
        Dim f As Single

        ' The variables are reused: B and d become the direction, e its squared length, f and a
        ' the cursor offset from the first point, and c the cross product.
        a = lx1
        c = ly1
        B = lx2
        d = ly2
        B = B - a
        d = d - c
        e = B * B + d * d
        ' Equal points would make e zero; CheckZero keeps the division defined, and c is then zero
        ' too, so d1 comes out 0.
        e = CheckZero(e)
        f = thisCursorX - a
        a = thisCursorY - c
        c = a * B - f * d
        ' Example: the line (0,0)-(10,0) with the cursor at (3,4) gives e = 100, c = 40 and d1 =
        ' 4; a cursor at (3,-4) gives -4.
        d1 = Math.Sign(c) * Math.Sqrt((c * c) / e)
    End Sub

    ''' <summary>
    ''' Derives arc data from the angles of its two ends: the swept angle, its text in degrees, the
    ''' arc length, and the tangent length R·tan(angle/2).
    ''' </summary>
    Public Sub CalcCircleData(ByVal CDCircrad As Single, ByVal CDcircradx As Single, ByVal CDcircrady As Single, ByVal CDcircpcx As Single, ByVal CDcircpcy As Single, ByVal CDcircpcz As Single, ByVal CDbetapc As Single, ByVal CDbetapt As Single, ByVal CDcircptx As Single, ByVal CDcircpty As Single, ByVal CDcircptz As Single, ByRef CDLength As Single, ByRef CDAngle As String, ByRef ltan As Single)
        If onerrflag = True Then On Error Resume Next
        Dim salpha As Single

        ' The swept angle runs from betapt to betapc, wrapping through zero when betapt is the
        ' larger. Examples: betapc 1 with betapt 0.5 gives 0.5; betapc 0.5 with betapt 1 gives
        ' TWOPI - 0.5.
        If CDbetapt > CDbetapc Then
            salpha = TWOPI - CDbetapt + CDbetapc
        Else
            salpha = CDbetapc - CDbetapt
        End If

        CDAngle = StrgNum(57.29577952 * salpha)
        ltan = CDCircrad * Math.Tan(salpha / 2)

        ' Near a half-turn tan grows without bound, so a tangent length beyond ±9999999 is
        ' reported as 0.
        If ltan > 9999999 Or ltan < -9999999 Then
            ltan = 0
        End If

        CDLength = salpha * CDCircrad
        ' A full circle is stored as betapc 0 and betapt TWOPI, which the wrap above turns into a
        ' zero angle; this branch restores the full circumference, a 0 tangent and the text "
        ' 360".
        If CDbetapc = 0 And CDbetapt = TWOPI Then
            CDLength = PI * CDCircrad * 2
            ltan = 0
            CDAngle = " 360"
        End If


    End Sub

    ''' <summary>
    ''' Pick test for a circle or arc: when (pX, pY) lies within the arc's angular span, its
    ''' distance from the curve is |distance to the centre (x3, y3) - radius|, and this replaces
    ''' MinDistance only when strictly smaller, with MinObjectType 2.
    ''' </summary>
    Public Sub CalcCircleDistance(ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByVal pX As Single, ByVal pY As Single, ByRef MinDistance As Single, ByRef MinObjRow As Integer, ByRef MinObjectType As Integer)
        If onerrflag = True Then On Error Resume Next
        Dim d1 As Single
        Dim criticalflag As Boolean

        ' A full circle needs no span test; any other arc asks CheckBetweenCircleEnds2 to set
        ' criticalflag.
        If Drawings(DrawingIndex).ObjectArray(ObjRow).betapc = 0 And Drawings(DrawingIndex).ObjectArray(ObjRow).betapt = TWOPI Then
            criticalflag = True
        Else
            Call CheckBetweenCircleEnds2(DrawingIndex, pX, pY, ObjRow, criticalflag)
        End If
        If criticalflag = True Then
            d1 = (pX - Drawings(DrawingIndex).ObjectArray(ObjRow).x3) * (pX - Drawings(DrawingIndex).ObjectArray(ObjRow).x3) + (pY - Drawings(DrawingIndex).ObjectArray(ObjRow).y3) * (pY - Drawings(DrawingIndex).ObjectArray(ObjRow).y3)
            If d1 < 0.00001 Then d1 = 0.00001
            d1 = Math.Abs(Math.Sqrt(d1) - Drawings(DrawingIndex).ObjectArray(ObjRow).radius)
            If d1 < MinDistance Then
                MinDistance = d1
                MinObjRow = ObjRow
                MinObjectType = 2
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the same test for the current mouse-down point, in Double and without a type code; in
    ''' view types 1 and 2 the work goes instead to CalcLineDistance2, for CurrentDrawingIndex
    ''' rather than DrawingIndex.
    ''' </summary>
    Public Sub CalcCircleDistance2(ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByRef MinDistance As Double, ByRef MinObjRow As Integer)
        If onerrflag = True Then On Error Resume Next
        Dim DistanceCircle As Double
        Dim circleendpointx As Single
        Dim circleendpointy As Single
        Dim result As Single

        Select Case MouseDownViewType
            Case 1, 2
                CalcLineDistance2(CurrentDrawingIndex, ObjRow, MinDistance, MinObjRow)
            Case Else
                Dim circleendpoint1x As Single
                Dim circleendpoint1y As Single
                Dim circleendpoint2x As Single
                Dim circleendpoint2y As Single
                Dim dMousex As Single
                Dim dMousey As Single
                dMousex = FindMouseDownX
                dMousey = FindMouseDownY
                Dim criticalflag As Boolean
                If Drawings(DrawingIndex).ObjectArray(ObjRow).betapc = 0 And Drawings(DrawingIndex).ObjectArray(ObjRow).betapt = TWOPI Then
                    criticalflag = True
                Else
                    Call CheckBetweenCircleEnds2(DrawingIndex, dMousex, dMousey, ObjRow, criticalflag)
                End If
                If criticalflag = True Then
                    'find circle distance
                    DistanceCircle = (FindMouseDownX - Drawings(DrawingIndex).ObjectArray(ObjRow).x3) * (dMousex - Drawings(DrawingIndex).ObjectArray(ObjRow).x3) + (dMousey - Drawings(DrawingIndex).ObjectArray(ObjRow).y3) * (dMousey - Drawings(DrawingIndex).ObjectArray(ObjRow).y3)
                    If DistanceCircle < 0.00001 Then DistanceCircle = 0.00001
                    DistanceCircle = CSng(System.Math.Abs(System.Math.Sqrt(DistanceCircle) - Drawings(DrawingIndex).ObjectArray(ObjRow).radius))
                    If DistanceCircle < MinDistance Then
                        MinDistance = DistanceCircle
                        MinObjRow = ObjRow
                    End If

                End If
        End Select

    End Sub

    ''' <summary>
    ''' Pick test for a point object. It picks the plane from MouseDownViewType (1: x and z, 2: y
    ''' and z, otherwise x and y) and compares squared distances to the insertion point; for symbol
    ''' styles it checks the bounding box and then the outline. A hit sets MinObjectType 4.
    ''' </summary>
    Public Sub CalcPointDistance(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByVal FindType As Integer, ByVal pX As Single, ByVal pY As Single, ByRef MinDistance As Single, ByRef MinObjRow As Integer, ByRef MinObjectType As Integer)
        If onerrflag = True Then On Error Resume Next
        Dim d1 As Single
        Dim cursorsize As Single
        Dim cursorsize1 As Single
        Dim pointx As Single
        Dim pointy As Single
        Dim inrectflag As Boolean
        Dim linecolor As Integer
        Dim k1 As Integer
        Dim k As Integer

        Dim rotation As Single

        cursorsize = Drawings(DrawingIndex).DrawScreen.CRScale / 100
        cursorsize1 = Drawings(DrawingIndex).DrawScreen.CRScale / 50

        Dim spx As Single
        Dim spy As Single
        Select Case MouseDownViewType
            Case 1
                spx = Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                spy = Drawings(DrawingIndex).ObjectArray(ObjRow).z1
            Case 2
                spx = Drawings(DrawingIndex).ObjectArray(ObjRow).y1
                spy = Drawings(DrawingIndex).ObjectArray(ObjRow).z1
            Case Else
                spx = Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                spy = Drawings(DrawingIndex).ObjectArray(ObjRow).y1
        End Select

        ' FindType 6 compares only the squared distance to the insertion point and skips all
        ' symbol handling.
        If FindType = 6 Then
            d1 = (pX - spx) * (pX - spx) + (pY - spy) * (pY - spy)
            If d1 < MinDistance Then
                MinDistance = d1
                MinObjRow = ObjRow
                MinObjectType = 4
            End If
            Exit Sub
        End If

        Select Case Drawings(DrawingIndex).ObjectArray(ObjRow).FillStyle
            Case 0, 1
                d1 = (pX - spx) * (pX - spx) + (pY - spy) * (pY - spy)
                'not zero length, since zero length lines are now points
                If d1 < MinDistance Then
                    MinDistance = d1
                    MinObjRow = ObjRow
                    MinObjectType = 4
                End If
            Case Else
                ' Symbol styles first test the box bx1..by2, with cursorsize1 (CRScale/50) passed
                ' along. A point inside counts as distance 0.9·cursorsize1, which is 1.8 for
                ' CRScale 100, unless something nearer was already found.
                Call CheckPointInRect(pX, pY, Drawings(DrawingIndex).ObjectArray(ObjRow).bx1, Drawings(DrawingIndex).ObjectArray(ObjRow).by1, Drawings(DrawingIndex).ObjectArray(ObjRow).bx2, Drawings(DrawingIndex).ObjectArray(ObjRow).by2, cursorsize1, inrectflag)

                If inrectflag = True Then
                    If MinDistance > cursorsize1 * 0.9 Then
                        MinDistance = cursorsize1 * 0.9
                        MinObjRow = ObjRow
                        MinObjectType = 4
                    End If
                Else
                    Select Case Drawings(DrawingIndex).ObjectArray(ObjRow).FillStyle
                        Case 2 To 4
                            Dim symbolcoordnum As Integer
                            Dim symbolcoord(10) As PointF
                            Dim symbolcolor As Integer
                            Dim linelocalslope As Single
                            Dim linelocalyint As Single
                            Dim cldistance As Single
                            Dim clAzm As Single
                            Dim clAzimuth As String
                            Dim clx As Single
                            Dim cly As Single
                            Dim clz As Single
                            Dim clslope1 As Single
                            Dim clyint1 As Single

                            ' The color field serves as the row of a reference object whose kc
                            ' sets the symbol's alignment: kc 1 uses the angle of that line, kc 2
                            ' the angle of the line from that circle's centre to this point plus
                            ' HPI, and any other kc leaves the angle at 0.
                            symbolcolor = Drawings(DrawingIndex).ObjectArray(ObjRow).color
                            Select Case Drawings(DrawingIndex).ObjectArray(symbolcolor).kc
                                Case 1
                                    Dim x1r As Single
                                    Dim y1r As Single
                                    Dim z1r As Single
                                    Dim x2r As Single
                                    Dim y2r As Single
                                    Dim z2r As Single

                                    x1r = Drawings(DrawingIndex).ObjectArray(symbolcolor).x1
                                    y1r = Drawings(DrawingIndex).ObjectArray(symbolcolor).y1
                                    z1r = 0
                                    x2r = Drawings(DrawingIndex).ObjectArray(symbolcolor).x2
                                    y2r = Drawings(DrawingIndex).ObjectArray(symbolcolor).y2
                                    z2r = 0

                                    cldistance = 0
                                    clAzm = 0
                                    clAzimuth = CStr(0)
                                    clx = 0
                                    cly = 0
                                    clz = 0
                                    clslope1 = 0
                                    clyint1 = 0

                                    ' linelocalslope sits in the clBeta slot, so it receives the
                                    ' angle in radians; for a line along an axis, CalcLineData
                                    ' leaves it at 0.
                                    Call CalcLineData(x1r, y1r, z1r, x2r, y2r, z2r, cldistance, linelocalslope, clAzm, clAzimuth, clx, cly, clz, clslope1, clyint1)
                                Case 2
                                    Dim x1r As Single
                                    Dim y1r As Single
                                    Dim z1r As Single
                                    Dim x2r As Single
                                    Dim y2r As Single
                                    Dim z2r As Single

                                    x1r = Drawings(DrawingIndex).ObjectArray(symbolcolor).x3
                                    y1r = Drawings(DrawingIndex).ObjectArray(symbolcolor).y3
                                    z1r = 0
                                    x2r = Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                                    y2r = Drawings(DrawingIndex).ObjectArray(ObjRow).y1
                                    z2r = 0

                                    clyint1 = 0
                                    clslope1 = 0
                                    clAzimuth = CStr(0)
                                    clz = 0
                                    cly = 0
                                    clx = 0
                                    clAzm = 0
                                    cldistance = 0

                                    ' Only the clBeta slot, filled by linelocalslope, matters
                                    ' here; the other variables just receive the remaining
                                    ' outputs.
                                    Call CalcLineData(x1r, y1r, z1r, x2r, y2r, z2r, clyint1, linelocalslope, clslope1, clAzimuth, clz, cly, clx, clAzm, cldistance)
                                    linelocalslope = linelocalslope + HPI
                            End Select

                            ' A negative Rotation turns the alignment by a half-turn before
                            ' CalcSymbolCoords builds the outline around (x1, y1), using the
                            ' object's radius as its size.
                            If Drawings(DrawingIndex).ObjectArray(ObjRow).Rotation < 0 Then linelocalslope = linelocalslope + PI
                            pointx = Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                            pointy = Drawings(DrawingIndex).ObjectArray(ObjRow).y1
                            Call CalcSymbolCoords(Drawings(DrawingIndex).ObjectArray(ObjRow).FillStyle, pointx, pointy, Drawings(DrawingIndex).ObjectArray(ObjRow).radius, linelocalslope, Drawings(DrawingIndex).ObjectArray(ObjRow).Rotation, symbolcoord)
                            ' Entry (FillStyle, 0).X of symbols holds the number of outline points,
                            ' which slot 0 of symbolcoord holds too, so the edges start at point 1.
                            ' symbolcoord has 11 slots, so that number must not exceed 10. Each
                            ' edge is measured within its extent, as a line is.
                            For k = 2 To symbols(Drawings(DrawingIndex).ObjectArray(ObjRow).FillStyle, 0).X
                                Call CalcLineDistance(DrawingIndex, ObjRow, 4, pX, pY, symbolcoord(k - 1).X, symbolcoord(k - 1).Y, symbolcoord(k).X, symbolcoord(k).Y, MinDistance, MinObjRow, MinObjectType)
                            Next

                        Case Else
                            ' Other symbol styles accept the squared distance only when it is also
                            ' below the object's radius.
                            d1 = (pX - spx) * (pX - spx) + (pY - spy) * (pY - spy)
                            If d1 < Drawings(DrawingIndex).ObjectArray(ObjRow).radius And d1 < MinDistance Then
                                MinDistance = d1
                                MinObjRow = ObjRow
                                MinObjectType = 4
                            End If
                    End Select

                End If
        End Select

    End Sub

    ''' <summary>
    ''' Double counterpart of CalcPointDistance: it reads the point from the FindMouseDown globals,
    ''' picks the plane from AxisType rather than MouseDownViewType, and keeps no type code.
    ''' </summary>
    Public Sub CalcPointDistance2(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByVal FindType As Integer, ByRef MinDistance As Double, ByRef MinObjRow As Integer)
        If onerrflag = True Then On Error Resume Next
        Dim d1 As Double
        Dim endpointx As Single
        Dim endpointy As Single
        Dim pointx As Single
        Dim pointy As Single
        Dim d2 As Double
        Dim cursorsize As Double
        Dim cursorsize1 As Double
        Dim inrectflag As Boolean
        Dim linecolor As Integer
        Dim k1 As Integer
        Dim k As Integer

        cursorsize = Drawings(DrawingIndex).DrawScreen.CRScale / 100
        cursorsize1 = Drawings(DrawingIndex).DrawScreen.CRScale / 50
        Dim dMousex As Single
        Dim dMousey As Single
        Dim dPx As Single
        Dim dPy As Single
        Select Case AxisType
            Case 1
                dMousex = FindMouseDownX
                dMousey = FindMouseDownZ
                dPx = Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                dPy = Drawings(DrawingIndex).ObjectArray(ObjRow).z1
            Case 2
                dMousex = FindMouseDownY
                dMousey = FindMouseDownZ
                dPx = Drawings(DrawingIndex).ObjectArray(ObjRow).y1
                dPy = Drawings(DrawingIndex).ObjectArray(ObjRow).z1
            Case Else
                dMousex = FindMouseDownX
                dMousey = FindMouseDownY
                dPx = Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                dPy = Drawings(DrawingIndex).ObjectArray(ObjRow).y1
        End Select

        If FindType = 6 Then
            d1 = (dMousex - dPx) * (dMousex - dPx) + (dMousey - dPy) * (dMousey - dPy)
            If d1 < MinDistance Then
                MinDistance = d1
                MinObjRow = ObjRow
            End If
            Exit Sub
        End If

        Select Case Drawings(DrawingIndex).ObjectArray(ObjRow).FillStyle
            Case 0, 1
                d1 = (dMousex - dPx) * (dMousex - dPx) + (dMousey - dPy) * (dMousey - dPy)
                'not zero length, since zero length lines are now points
                If d1 < MinDistance Then
                    MinDistance = d1
                    MinObjRow = ObjRow
                End If

            Case Else
                Call CheckPointInRect(dMousex, dMousey, Drawings(DrawingIndex).ObjectArray(ObjRow).bx1, Drawings(DrawingIndex).ObjectArray(ObjRow).by1, Drawings(DrawingIndex).ObjectArray(ObjRow).bx2, Drawings(DrawingIndex).ObjectArray(ObjRow).by2, cursorsize1, inrectflag)

                If inrectflag = True Then
                    If MinDistance > cursorsize1 * 0.9 Then
                        MinDistance = CSng(cursorsize1 * 0.9)
                        MinObjRow = ObjRow
                    End If
                Else
                    Select Case Drawings(DrawingIndex).ObjectArray(ObjRow).FillStyle
                        Case 2 To 4
                            Dim symbolcoordnum As Integer
                            Dim symbolcoord(10) As PointF
                            Dim symbolcolor As Integer
                            Dim linelocalslope As Single
                            Dim linelocalyint As Double
                            Dim cldistance As Single
                            Dim clAzm As Single
                            Dim clAzimuth As String
                            Dim clx As Single
                            Dim cly As Single
                            Dim clz As Single
                            Dim clslope1 As Single
                            Dim clyint1 As Single
                            Dim dclz As Single
                            Dim dclAzimuth As String
                            Dim dclAzm As Single
                            Dim dcldx As Single
                            Dim dcldy As Single
                            Dim dcldz As Single
                            Dim dclslope As Single
                            Dim dclyint As Single
                            symbolcolor = Drawings(DrawingIndex).ObjectArray(ObjRow).color
                            ' Uses the same reference-object alignment as CalcPointDistance.
                            Select Case Drawings(DrawingIndex).ObjectArray(symbolcolor).kc
                                Case 1
                                    Dim x1r As Single
                                    Dim y1r As Single
                                    Dim z1r As Single
                                    Dim x2r As Single
                                    Dim y2r As Single
                                    Dim z2r As Single

                                    x1r = Drawings(DrawingIndex).ObjectArray(symbolcolor).x1
                                    y1r = Drawings(DrawingIndex).ObjectArray(symbolcolor).y1
                                    z1r = 0
                                    x2r = Drawings(DrawingIndex).ObjectArray(symbolcolor).x2
                                    y2r = Drawings(DrawingIndex).ObjectArray(symbolcolor).y2
                                    z2r = 0

                                    cldistance = 0
                                    clAzm = 0
                                    clAzimuth = CStr(0)
                                    clx = 0
                                    cly = 0
                                    clz = 0
                                    dclyint = 0
                                    dclslope = 0

                                    Call CalcLineData(x1r, y1r, z1r, x2r, y2r, z2r, cldistance, linelocalslope, clAzm, clAzimuth, clx, cly, clz, dclyint, dclslope)
                                Case 2
                                    Dim x1r As Single
                                    Dim y1r As Single
                                    Dim z1r As Single
                                    Dim x2r As Single
                                    Dim y2r As Single
                                    Dim z2r As Single

                                    x1r = Drawings(DrawingIndex).ObjectArray(symbolcolor).x3
                                    y1r = Drawings(DrawingIndex).ObjectArray(symbolcolor).y3
                                    z1r = 0
                                    x2r = Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                                    y2r = Drawings(DrawingIndex).ObjectArray(ObjRow).y1
                                    z2r = 0

                                    dclslope = 0
                                    dclyint = 0
                                    clAzimuth = CStr(0)
                                    clz = 0
                                    cly = 0
                                    clx = 0
                                    clAzm = 0
                                    cldistance = 0

                                    Call CalcLineData(x1r, y1r, z1r, x2r, y2r, z2r, dclslope, linelocalslope, dclyint, clAzimuth, clz, cly, clx, clAzm, cldistance)
                                    linelocalslope = linelocalslope + HPI
                            End Select
                            If Drawings(DrawingIndex).ObjectArray(ObjRow).Rotation < 0 Then linelocalslope = linelocalslope + PI
                            pointx = Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                            pointy = Drawings(DrawingIndex).ObjectArray(ObjRow).y1
                            Call CalcSymbolCoords(Drawings(DrawingIndex).ObjectArray(ObjRow).FillStyle, pointx, pointy, Drawings(DrawingIndex).ObjectArray(ObjRow).radius, linelocalslope, Drawings(DrawingIndex).ObjectArray(ObjRow).Rotation, symbolcoord)
                            ' Unlike CalcPointDistance, each pair of neighbouring slots is
                            ' measured by SignedDistance to its whole infinite line, and the
                            ' absolute value is compared, so a cursor beyond an edge's end can
                            ' still match that edge.
                            For k = 1 To symbols(Drawings(DrawingIndex).ObjectArray(ObjRow).FillStyle, 0).X
                                Call SignedDistance(dMousex, dMousey, symbolcoord(k).X, symbolcoord(k).Y, symbolcoord(k - 1).X, symbolcoord(k - 1).Y, d2)
                                If Math.Abs(d2) < MinDistance Then
                                    MinDistance = Math.Abs(d2)
                                    MinObjRow = ObjRow
                                End If
                            Next
                        Case Else
                            d1 = (dMousex - dPx) * (dMousex - dPx) + (dMousey - dPy) * (dMousey - dPy)
                            If d1 < Drawings(DrawingIndex).ObjectArray(ObjRow).radius And d1 < MinDistance Then
                                MinDistance = d1
                                MinObjRow = ObjRow
                            End If
                    End Select
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Pick test for a spiral that starts at (x2, y2) with length x3, angle y3 and direction z3: it
    ''' samples points along it and keeps the smallest squared distance to (pX, pY), with
    ''' MinObjectType 3.
    ''' </summary>
    Public Sub CalcSpiralDistance(ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByVal pX As Single, ByVal pY As Single, ByRef MinDistance As Single, ByRef MinObjRow As Integer, ByRef MinObjectType As Integer)
        If onerrflag = True Then On Error Resume Next
        Dim k As Integer
        Dim d1 As Single
        Dim t1 As Single
        Dim cndx As Single
        Dim cndy As Single
        Dim thetam As Single
        Dim tx As Single
        Dim ty As Single

        cndx = Math.Abs(pX - Drawings(DrawingIndex).ObjectArray(ObjRow).x2)
        cndy = Math.Abs(pY - Drawings(DrawingIndex).ObjectArray(ObjRow).y2)
        d1 = cndx * cndx + cndy * cndy
        If d1 < MinDistance Then
            MinDistance = d1
            MinObjRow = ObjRow
            MinObjectType = 3
        End If

        ' Tests a point just past the start, at angle 0.001.
        t1 = 0.001
        Call CalcSpiralPoint(Drawings(DrawingIndex).ObjectArray(ObjRow).x2, Drawings(DrawingIndex).ObjectArray(ObjRow).y2, Drawings(DrawingIndex).ObjectArray(ObjRow).x3, Drawings(DrawingIndex).ObjectArray(ObjRow).y3, Drawings(DrawingIndex).ObjectArray(ObjRow).z3, t1, tx, ty)

        cndx = Math.Abs(pX - tx)
        cndy = Math.Abs(pY - ty)
        d1 = cndx * cndx + cndy * cndy
        If d1 < MinDistance Then
            MinDistance = d1
            MinObjRow = ObjRow
            MinObjectType = 3
        End If

        'now divide theta into segments to find which is closest to cursor
        k = 0
        ' Steps the reached angle from 0.0001, with the sign of y3, towards y3 in fiftieths of y3,
        ' giving about 50 samples; when y3 is 0 the step is also 0, and only the k limit ends the
        ' loop.
        For thetam = Math.Sign(Drawings(DrawingIndex).ObjectArray(ObjRow).y3) * 0.0001 To Drawings(DrawingIndex).ObjectArray(ObjRow).y3 Step Drawings(DrawingIndex).ObjectArray(ObjRow).y3 / 50
            t1 = thetam
            Call CalcSpiralPoint(Drawings(DrawingIndex).ObjectArray(ObjRow).x2, Drawings(DrawingIndex).ObjectArray(ObjRow).y2, Drawings(DrawingIndex).ObjectArray(ObjRow).x3, Drawings(DrawingIndex).ObjectArray(ObjRow).y3, Drawings(DrawingIndex).ObjectArray(ObjRow).z3, t1, tx, ty)
            cndx = Math.Abs(pX - tx)
            cndy = Math.Abs(pY - ty)
            d1 = cndx * cndx + cndy * cndy
            'almost zero length
            If d1 < 0.001 Then d1 = 0.001
            If d1 < MinDistance Then
                MinDistance = d1
                MinObjRow = ObjRow
                MinObjectType = 3
            End If
            k = k + 1
            'patch because program hangs sometimes with very large radius spirals
            If k > 102 Then Exit For
        Next thetam
    End Sub

End Module
