Partial Module FunctionsMath
    Public Sub CalcLineDistance(ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, _
     ByVal thisTempObjectType As Integer, ByVal pX As Single, ByVal pY As Single, _
    ByVal ldx1 As Single, ByVal ldy1 As Single, ByVal ldx2 As Single, ByVal ldy2 As Single, _
     ByRef MinDistance As Single, ByRef MinObjRow As Integer, ByRef MinObjectType As Integer)

        'Equation names: Ax + By + C = 0
        'x1slope * x + y1slope * y + Lslope = 0
        'm * x + y + b = 0

        'Determines shortest distance from a point to a line defined by
        'ldx1,ldy1 and ldx2,ldy2.
        'If the point lies within the extent of the line (plus a margin of a
        'quarter of the screen scale) and the distance is less than MinDistance,
        'then the distance, row and object type are written back

        If globals.onerrflag Then On Error Resume Next

        Dim thisLine3D As Single 'This line length in 2D
        Dim asquared As Single 'Denominator, then shortest (perpendicular) distance
        Dim LineDistance As Single 'Shortest distance (output value)
        Dim dVar As Single 'Distance variable
        Dim dx1limit As Single 'Distance from start of line
        Dim dx2limit As Single 'Distance from end of line
        Dim CRScale As Single

        'Coefficients
        Dim Lslope As Single
        Dim ym As Single 'slope
        Dim xm As Single 'slope

        'Find scale in model world co-ordinates
        CRScale = globals.Drawings(DrawingIndex).DrawScreen.CRScale / 100

        'Set distance to from left to right
        If (ldx1 > ldx2) Then
            ' The extent test below needs ldx1 to be the left end. Both coordinates swap together
            ' so the end points stay paired. The y order is not normalised, which is why the steep
            ' branch tests both orders.
            TOMSWAP(ldx1, ldx2)
            TOMSWAP(ldy1, ldy2)
        End If

        'Get slope and coefficients of the line
        Dim InternalThislope As Single
        Call LineSlope(ldx1, ldy1, ldx2, ldy2, InternalThislope, xm, ym, Lslope)

        'Now find how far the point is from the line

        'Perpendicular distance
        asquared = ym * ym + 1 'Work out denominator
        If (asquared < 0.00001) Then 'Prevent divide by zero
            asquared = 0.00001
        End If

        'Actual distance from point to the line found here
        LineDistance = Math.Abs(Lslope + ym * pX - pY) / Math.Sqrt(asquared)

        ' A slope under 1 (below 45 degrees) tests the click against the x extent. Steeper lines
        ' test the y extent instead, so near-vertical lines, whose x range is close to zero, still
        ' get a usable window. The margin is CRScale/4 at each end; a raw screen CRScale of 400
        ' gives 4, so the margin is 1 model unit.
        If (Math.Abs(ym) < 1) Then
            'Line (mostly) horizontal on screen

            'Now calculate them being within range
            If (((ldx1 - (CRScale / 4) < pX) And _
            (ldx2 + (CRScale / 4) > pX))) Then
                ' The test is strict, so on a tie the earlier row is kept. The caller carries
                ' MinDistance across calls and must start it above any real distance; if it starts
                ' at zero, no row is ever chosen.
                If (LineDistance < MinDistance) Then
                    MinDistance = LineDistance
                    MinObjRow = ObjRow
                    MinObjectType = thisTempObjectType
                End If
            End If
        Else
            'Line (mostly) vertical on screen

            'Calculate distance from ldy1-ldy2
            If (ldy1 > ldy2) Then
                'If ldy1 is greater than ldy2 then
                'use the range directly
                If (((ldy1 + (CRScale / 4) > pY) And _
                (ldy2 - (CRScale / 4) < pY))) Then
                    'Check if it is less than the minimum distance
                    If (LineDistance < MinDistance) Then
                        MinDistance = LineDistance
                        MinObjRow = ObjRow
                        MinObjectType = thisTempObjectType
                    End If
                End If
            Else
                'As above, but opposite way round
                If (((ldy1 - (CRScale / 4) < pY) And _
               (ldy2 + (CRScale / 4) > pY))) Then
                    If (LineDistance < MinDistance) Then
                        MinDistance = LineDistance
                        MinObjRow = ObjRow
                        MinObjectType = thisTempObjectType
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub CalcLineDistance2(ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, _
     ByRef MinDistance As Double, ByRef MinObjRow As Integer)

        'Determines shortest distance from the point where the mouse
        'was clicked (in model co-ordinates) to the line in row ObjRow,
        'in the plane of the view that was clicked.
        'If the point lies within the extent of the line (plus a margin of a
        'quarter of the screen scale) and the distance is less than MinDistance,
        'then the distance and row are written back

        If globals.onerrflag Then On Error Resume Next

        Dim thisLine3D As Single 'This line length in 2D
        Dim asquared As Double 'Denominator, then shortest (perpendicular) distance
        Dim LineDistance As Double 'Shortest distance (output value)
        Dim dVar As Single 'Distance variable
        Dim dx1limit As Single 'Distance from start of line
        Dim dx2limit As Single 'Distance from end of line
        Dim CRScale As Single

        'Coefficients
        Dim mx As Double 'X coordinate from mouse click
        Dim my As Double 'Y coordinate from mouse click
        Dim ldx1 As Double
        Dim ldy1 As Double
        Dim ldx2 As Double
        Dim ldy2 As Double
        Dim Lslope As Double
        Dim ym As Double 'slope
        Dim xm As Double 'slope

        ' The view type picks which two model axes form the plane: 1 is X-Z, 2 is Y-Z, and any
        ' other value is X-Y.
        Select Case globals.MouseDownViewType
            Case 1 'X-Z view
                mx = globals.FindMouseDownX
                my = globals.FindMouseDownZ
                ldx1 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                ldy1 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).z1
                ldx2 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).x2
                ldy2 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).z2
            Case 2 'Y-Z view
                mx = globals.FindMouseDownY
                my = globals.FindMouseDownZ
                ldx1 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).y1
                ldy1 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).z1
                ldx2 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).y2
                ldy2 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).z2
            Case Else
                mx = globals.FindMouseDownX
                my = globals.FindMouseDownY
                ldx1 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).x1
                ldy1 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).y1
                ldx2 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).x2
                ldy2 = globals.Drawings(DrawingIndex).ObjectArray(ObjRow).y2
        End Select

        'Find scale in model world co-ordinates
        CRScale = globals.Drawings(DrawingIndex).DrawScreen.CRScale / 100

        'Set distance to from left to right
        If (ldx1 > ldx2) Then
            TOMSWAPdbl(ldx1, ldx2)
            TOMSWAPdbl(ldy1, ldy2)
        End If

        'Get slope and coefficients of the line
        Call LineSlope(ldx1, ldy1, ldx2, ldy2, 0, xm, ym, Lslope)

        'Now find how far the point is from the line

        'Perpendicular distance
        asquared = ym * ym + 1 'Work out denominator
        If (asquared < 0.00001) Then 'Prevent divide by zero
            asquared = 0.00001
        End If

        'Actual distance from point to the line found here
        LineDistance = Math.Abs(Lslope + ym * mx - my) / Math.Sqrt(asquared)

        ' Same rule as CalcLineDistance: slopes under 1 check the x extent and steeper ones check
        ' the y extent, each widened by CRScale/4.
        If (Math.Abs(ym) < 1) Then
            'Line (mostly) horizontal on screen

            'Now calculate them being within range
            If (((ldx1 - (CRScale / 4) < mx) And _
            (ldx2 + (CRScale / 4) > mx))) Then
                ' The test is strict, so a tie keeps the earlier row, and MinDistance must start
                ' above any real distance.
                If (LineDistance < MinDistance) Then
                    MinDistance = LineDistance
                    MinObjRow = ObjRow
                End If
            End If
        Else
            'Line (mostly) vertical on screen

            'Calculate distance from ldy1-ldy2
            If (ldy1 > ldy2) Then
                'If ldy1 is greater than ldy2 then
                'use the range directly
                If (((ldy1 + (CRScale / 4) > my) And _
                (ldy2 - (CRScale / 4) < my))) Then
                    'Check if it is less than the minimum distance
                    If (LineDistance < MinDistance) Then
                        MinDistance = LineDistance
                        MinObjRow = ObjRow
                    End If
                End If
            Else
                'As above, but opposite way round
                If (((ldy1 - (CRScale / 4) < my) And _
               (ldy2 + (CRScale / 4) > my))) Then
                    If (LineDistance < MinDistance) Then
                        MinDistance = LineDistance
                        MinObjRow = ObjRow
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub CalcMatrix(ByRef thisobject As globals.ObjectType, ByVal cmoption As Integer, ByVal cmbeta As Single, _
    ByVal aa As Single, ByVal bb As Single, ByVal cc As Single, ByVal dd As Single, _
    ByVal ee As Single, ByVal ff As Single, ByVal zz As Single, ByVal gg As Single)

        Dim beta2 As Single
        Dim x1temp As Single
        Dim y1temp As Single

        'my semantics
        'aa = sx
        'dd = sy
        'ee = dx
        'ff = dy

        If globals.onerrflag Then On Error Resume Next

        Select Case thisobject.kc
            Case 1 'Line
                Select Case cmoption
                    Case 1
                        ' Option 1 applies the 2D coefficients and also scales z about level gg by
                        ' zz: z' = gg + (z - gg) * zz. With gg = 10, zz = 2 and z = 15, z' = 20.
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        x1temp = thisobject.x2
                        thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                        thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                        thisobject.z1 = gg + (thisobject.z1 - gg) * zz
                        thisobject.z2 = gg + (thisobject.z2 - gg) * zz
                    ' Options 3 and 4 ignore the aa..dd coefficients and rotate each point by
                    ' cmbeta through CalcMatrix2.
                    Case 3, 4
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x1, thisobject.y1)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x2, thisobject.y2)
                    Case Else
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        x1temp = thisobject.x2
                        thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                        thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                End Select

                ' Lines are kept with x1 <= x2 after any transform. z is swapped with x and y so
                ' each end keeps its own height.
                If (thisobject.x1 > thisobject.x2) Then
                    TOMSWAP(thisobject.x1, thisobject.x2)
                    TOMSWAP(thisobject.y1, thisobject.y2)
                    TOMSWAP(thisobject.z1, thisobject.z2)
                End If

                '*******************************************************************************
            Case 2 'Arc
                '*******************************************************************************
                Select Case cmoption
                    Case 1
                        x1temp = thisobject.x3
                        thisobject.x3 = thisobject.x3 * aa + thisobject.y3 * cc + ee
                        thisobject.y3 = x1temp * bb + thisobject.y3 * dd + ff

                        ' A full circle is marked by betapc = 0 and betapt = TWOPI (2*pi as a
                        ' Single). The test is an exact float compare, so a full circle must store
                        ' exactly this constant. Its end points are then put back at the centre
                        ' plus radius along x rather than transformed.
                        If ((thisobject.betapc = 0) And (thisobject.betapt = TWOPI)) Then
                            'Coincident point - special case, do not calculate
                            thisobject.x2 = thisobject.x3 + thisobject.radius
                            thisobject.y2 = thisobject.y3
                            thisobject.x1 = thisobject.x2
                            thisobject.y1 = thisobject.y2
                        Else
                            x1temp = thisobject.x1
                            thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                            thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                            x1temp = thisobject.x2
                            thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                            thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff

                            'Need to rotate the arc independently of rotating the whole circle
                            'so that the beta angles still face the way they're meant to
                            'when the arc is disturbed by the slope.
                            'If the denominators are negative, the beta angles have to be mirrored
                            If ((dd < 0) And (aa > 0)) Then
                                thisobject.betapc = -thisobject.betapc
                                thisobject.betapt = -thisobject.betapt
                                TOMSWAP(thisobject.betapt, thisobject.betapc)
                                TOMSWAP(thisobject.x1, thisobject.x2)
                                TOMSWAP(thisobject.y1, thisobject.y2)
                            ElseIf ((aa < 0) And (dd > 0)) Then
                                thisobject.betapc = Math.PI - thisobject.betapc
                                thisobject.betapt = Math.PI - thisobject.betapt
                                TOMSWAP(thisobject.betapt, thisobject.betapc)
                                TOMSWAP(thisobject.x1, thisobject.x2)
                                TOMSWAP(thisobject.y1, thisobject.y2)
                            End If

                            '************************************************
                            'Keep both beta angles within 0 to 2*pi
                            If thisobject.betapc < 0 Then
                                thisobject.betapc = TWOPI + thisobject.betapc
                            ElseIf thisobject.betapc > TWOPI Then
                                thisobject.betapc = thisobject.betapc - TWOPI
                            End If
                            If thisobject.betapt < 0 Then
                                thisobject.betapt = TWOPI + thisobject.betapt
                            ElseIf thisobject.betapt > TWOPI Then
                                thisobject.betapt = thisobject.betapt - TWOPI
                            End If
                        End If

                        ' Only aa scales the radius, so with aa different from dd the radius
                        ' follows the x scale. Abs keeps the radius positive after a mirror.
                        thisobject.radius = thisobject.radius * Math.Abs(aa)

                        thisobject.z1 = gg + (thisobject.z1 - gg) * zz
                        thisobject.z2 = gg + (thisobject.z2 - gg) * zz

                        '************************************************************
                    Case 3, 4

                        CalcMatrix2(cmbeta, ee, ff, thisobject.x3, thisobject.y3)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x1, thisobject.y1)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x2, thisobject.y2)

                        If ((thisobject.betapc = 0) And (thisobject.betapt = TWOPI)) Then
                            'Coincident point - special case, do not calculate
                            thisobject.x2 = thisobject.x3 + thisobject.radius
                            thisobject.y2 = thisobject.y3
                            thisobject.x1 = thisobject.x2
                            thisobject.y1 = thisobject.y2
                        Else
                            ' After a rotation the angles are measured again from the rotated end
                            ' points about the rotated centre, rather than by adding cmbeta.
                            CalcCircleAngle(thisobject.x1, thisobject.y1, thisobject.x3, thisobject.y3, beta2)
                            thisobject.betapc = beta2
                            CalcCircleAngle(thisobject.x2, thisobject.y2, thisobject.x3, thisobject.y3, beta2)
                            thisobject.betapt = beta2
                        End If
                        '************************************************************

                    Case Else
                        x1temp = thisobject.x3
                        thisobject.x3 = thisobject.x3 * aa + thisobject.y3 * cc + ee
                        thisobject.y3 = x1temp * bb + thisobject.y3 * dd + ff

                        If ((thisobject.betapc = 0) And (thisobject.betapt = TWOPI)) Then
                            'Coincident point - special case, do not calculate
                            thisobject.x2 = thisobject.x3 + thisobject.radius
                            thisobject.y2 = thisobject.y3
                            thisobject.x1 = thisobject.x2
                            thisobject.y1 = thisobject.y2
                        Else
                            x1temp = thisobject.x1
                            thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                            thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                            x1temp = thisobject.x2
                            thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                            thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                        End If

                        ' Options 2 and 5 reverse the arc's ends, including z, before the angles
                        ' are taken again from the new end points.
                        If (cmoption = 2) Or (cmoption = 3) Or (cmoption = 5) Or (cmoption = 6) Then
                            Select Case cmoption
                                Case 2, 5
                                    TOMSWAP(thisobject.x1, thisobject.x2)
                                    TOMSWAP(thisobject.y1, thisobject.y2)
                                    TOMSWAP(thisobject.z1, thisobject.z2)
                            End Select

                            If ((thisobject.betapc = 0) And (thisobject.betapt = TWOPI)) Then
                                'Coincident point - special case, do not calculate
                            Else
                                CalcCircleAngle(thisobject.x1, thisobject.y1, thisobject.x3, thisobject.y3, beta2)
                                thisobject.betapc = beta2
                                CalcCircleAngle(thisobject.x2, thisobject.y2, thisobject.x3, thisobject.y3, beta2)
                                thisobject.betapt = beta2
                            End If
                        End If
                End Select

                '*******************************************************************************
            Case 3 'Polyline 2d
                '*******************************************************************************
                Select Case cmoption
                    Case 1
                        x1temp = thisobject.x2
                        thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                        thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        ' x3 of a 2D polyline gets only the x scale, with no offset or shear.
                        thisobject.x3 = thisobject.x3 * aa
                        thisobject.z2 = gg + (thisobject.z2 - gg) * zz
                        thisobject.z1 = gg + (thisobject.z1 - gg) * zz

                    Case 3, 4
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x2, thisobject.y2)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x1, thisobject.y1)
                        ' z3 is an angle in radians. It is reduced by cmbeta and wrapped into
                        ' 0..2*pi. With z3 = 0.5 and cmbeta = 1, the result is -0.5 + 6.283 =
                        ' 5.783.
                        x1temp = thisobject.z3 - cmbeta
                        If (x1temp >= TWOPI) Then x1temp = x1temp - TWOPI
                        If (x1temp < 0) Then x1temp = x1temp + TWOPI
                        thisobject.z3 = x1temp

                    Case Else
                        x1temp = thisobject.x2
                        thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                        thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff

                        If (cmoption = 2) Or (cmoption = 3) Or (cmoption = 5) Or (cmoption = 6) Then
                            Select Case cmoption
                                ' The mirror and turn options change z3 here without wrapping it,
                                ' so the result can fall outside 0..2*pi.
                                Case 2
                                    thisobject.y3 = -thisobject.y3
                                    thisobject.z3 = -thisobject.z3 + Math.PI
                                Case 5
                                    thisobject.z3 = -thisobject.z3
                                    thisobject.y3 = -thisobject.y3
                                Case 6
                                    thisobject.z3 = thisobject.z3 + Math.PI
                            End Select
                        End If
                End Select

                '*******************************************************************************
            Case 4 'Shape 2d utility - rotate and scale
                '*******************************************************************************

                Select Case cmoption
                    Case 3, 4
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x1, thisobject.y1)
                        ' Rotation is in degrees and 0.017453293 is radians per degree. A positive
                        ' cmbeta lowers Rotation, so cmbeta = 0.5236 subtracts 30. The single wrap
                        ' leaves the result in 0..360, and 360 itself is kept.
                        thisobject.Rotation = thisobject.Rotation + (-cmbeta / 0.017453293)
                        If (thisobject.Rotation > 360) Then
                            thisobject.Rotation = thisobject.Rotation - 360
                        End If
                        If (thisobject.Rotation < 0) Then
                            thisobject.Rotation = thisobject.Rotation + 360
                        End If
                    Case Else
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        thisobject.z1 = gg + (thisobject.z1 - gg) * zz
                        thisobject.radius = thisobject.radius * aa
                End Select

                '*******************************************************************************
            Case 5 '3D Text
                '*******************************************************************************

                Select Case cmoption
                    Case 3, 4
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x1, thisobject.y1)
                        thisobject.Rotation = thisobject.Rotation + (-cmbeta / 0.017453293)
                        If (thisobject.Rotation > 360) Then
                            thisobject.Rotation = thisobject.Rotation - 360
                        End If
                        If (thisobject.Rotation < 0) Then
                            thisobject.Rotation = thisobject.Rotation + 360
                        End If
                    Case Else
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        ' Font size follows aa only for option 1. Other non-rotating options move
                        ' the text without resizing it.
                        If (cmoption = 1) Then thisobject.FontSize = thisobject.FontSize * aa
                End Select

                '*******************************************************************************
            Case 7 'Polyline 3d (replacement for "three-point line" and others)
                '*******************************************************************************

                Select Case cmoption
                    Case 1
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        x1temp = thisobject.x2
                        thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                        thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                        x1temp = thisobject.x3
                        thisobject.x3 = thisobject.x3 * aa + thisobject.y3 * cc + ee
                        thisobject.y3 = x1temp * bb + thisobject.y3 * dd + ff
                        thisobject.z1 = gg + (thisobject.z1 - gg) * zz
                        thisobject.z2 = gg + (thisobject.z2 - gg) * zz
                    Case 3, 4
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x1, thisobject.y1)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x2, thisobject.y2)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x3, thisobject.y3)

                    Case Else
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        x1temp = thisobject.x2
                        thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                        thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                        x1temp = thisobject.x3
                        thisobject.x3 = thisobject.x3 * aa + thisobject.y3 * cc + ee
                        thisobject.y3 = x1temp * bb + thisobject.y3 * dd + ff
                End Select

                If (thisobject.x1 > thisobject.x2) Then
                    TOMSWAP(thisobject.x1, thisobject.x2)
                    TOMSWAP(thisobject.y1, thisobject.y2)
                    TOMSWAP(thisobject.z1, thisobject.z2)
                End If

                '*******************************************************************************
            Case 8 'Beam
                '*******************************************************************************

                Select Case cmoption
                    Case 1
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        x1temp = thisobject.x2
                        thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                        thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                        x1temp = thisobject.x3
                        thisobject.x3 = thisobject.x3 * aa + thisobject.y3 * cc + ee
                        thisobject.y3 = x1temp * bb + thisobject.y3 * dd + ff
                        ' For beams, betapc and betapt are transformed as an extra x,y point, not
                        ' as angles. Radius is scaled as a z value about gg.
                        x1temp = thisobject.betapc
                        thisobject.betapc = thisobject.betapc * aa + thisobject.betapt * cc + ee
                        thisobject.betapt = x1temp * bb + thisobject.betapt * dd + ff
                        thisobject.z1 = gg + (thisobject.z1 - gg) * zz
                        thisobject.z2 = gg + (thisobject.z2 - gg) * zz
                        thisobject.z3 = gg + (thisobject.z3 - gg) * zz
                        thisobject.radius = gg + (thisobject.radius - gg) * zz
                    Case 3, 4
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x1, thisobject.y1)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x2, thisobject.y2)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.x3, thisobject.y3)
                        CalcMatrix2(cmbeta, ee, ff, thisobject.betapc, thisobject.betapt)

                    Case Else
                        x1temp = thisobject.x1
                        thisobject.x1 = thisobject.x1 * aa + thisobject.y1 * cc + ee
                        thisobject.y1 = x1temp * bb + thisobject.y1 * dd + ff
                        x1temp = thisobject.x2
                        thisobject.x2 = thisobject.x2 * aa + thisobject.y2 * cc + ee
                        thisobject.y2 = x1temp * bb + thisobject.y2 * dd + ff
                        x1temp = thisobject.x3
                        thisobject.x3 = thisobject.x3 * aa + thisobject.y3 * cc + ee
                        thisobject.y3 = x1temp * bb + thisobject.y3 * dd + ff
                        x1temp = thisobject.betapc
                        thisobject.betapc = thisobject.betapc * aa + thisobject.betapt * cc + ee
                        thisobject.betapt = x1temp * bb + thisobject.betapt * dd + ff
                End Select

                '*******************************************************************************
            Case 6 'Polygon 2D replacing Polyline2d
                '*******************************************************************************

            Case Else
                ' Object kinds not listed are left untouched.
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' Rotates X,Y by cmbeta radians about the point (ee/2, ff/2) and adds that half offset back,
    ''' so the result is a turn with no net move. With ee = ff = 0, point (1,0) and cmbeta = pi/2,
    ''' the result is (0,1).
    ''' </summary>
    Public Sub CalcMatrix2(ByVal cmbeta As Single, ByVal ee As Single, ByVal ff As Single, ByRef X As Single, ByRef Y As Single)
        'Re-calculates point X,Y using the translation
        'moved (ee,ff) and the rotated values cmbeta radians
        'and writes it back into X,Y

        Dim b As Single 'Current (translated) length
        Dim TempX As Single, tempy As Single
        Dim dx As Single, dy As Single
        Dim d As Single 'new total length
        Dim beta As Single 'new angle

        If globals.onerrflag Then On Error Resume Next

        'Set to zero to avoid small margins of error
        TempX = CheckZero(X - (ee / 2))
        tempy = CheckZero(Y - (ff / 2))

        'Get b, the current length of the line (translated only)
        b = Math.Sqrt(Math.Pow(TempX, 2) + Math.Pow(tempy, 2))

        'Calculate new beta value (translated and rotated)
        beta = Math.Atan(tempy / TempX) + cmbeta
        ' Atan only returns -pi/2 to pi/2, so points left of the centre need pi added to reach the
        ' correct half-plane. When TempX is zero the Single division gives an infinity, and Atan
        ' turns that into +/-pi/2.
        If (TempX < 0) Then beta = beta + Math.PI

        X = (b * Math.Cos(beta)) + (ee / 2)
        Y = (b * Math.Sin(beta)) + (ff / 2)
    End Sub

    Public Sub CalcTextRect(ByVal ThisText As globals.ObjectType, ByVal ThisPicture As System.Windows.Forms.PictureBox, _
    ByRef tx1 As Single, ByRef ty1 As Single, ByRef tx2 As Single, ByRef ty2 As Single)

        If globals.onerrflag Then On Error Resume Next

        'Variables for text area
        Dim tx1temp As Single
        Dim ty1temp As Single
        Dim td As Single
        Dim ta As Single 'angle
        Dim ta2 As Single 'modular 2*pi angle
        'Variables for other rectangular points
        Dim CRangle As Single
        Dim CRLength As Single
        Dim P1 As PointF
        Dim P2 As PointF
        Dim P3 As PointF
        Dim P4 As PointF 'Actual points
        Dim tx_min As Single
        Dim tx_max As Single
        Dim ty_min As Single
        Dim ty_max As Single
        Dim thisFont As System.Drawing.Font
        Dim thisFontFamily As System.Drawing.FontFamily
        Dim thisGraphics As System.Drawing.Graphics
        Dim i As Integer
        Dim InstrReturn As Integer
        Dim NextInstrPos As Integer
        Dim StringLength As Integer
        Dim NextStringLength As Integer
        Dim ThisString As String
        Dim LineCount As Integer
        Dim ThisFontSize As Single
        Dim ThisText2 As String
        Dim TextSize As System.Drawing.SizeF
        Dim ThisHeight As Single
        Dim ThisWidth As Single

        ThisText2 = ThisText.text
        ' Blank text is measured as "M" so the box still has a size.
        If (ThisText2.Trim = "") Then ThisText2 = "M"

        'Get Rounded angle
        ta2 = (360 - ThisText.Rotation) Mod 360
        ta = ta2 * 0.017453293

        P1.X = ThisText.x1
        P1.Y = ThisText.y1

        'Find length of longest string
        InstrReturn = 1
        If (ThisText2.Length = 0) Then
            InstrReturn = 0
        Else
            NextInstrPos = InStr(ThisText2.Length, ThisText2, vbLf)
        End If
        If (NextInstrPos = ThisText2.Length) Then
            LineCount = 1
        End If

        'Lines of text ending in \n or not
        NextInstrPos = 1
        i = 1
        ' Scans the newline-separated lines, keeping the one with the most characters in
        ' ThisString and counting lines in LineCount. Only that line sets the width, and in a
        ' proportional font it may not be the widest when drawn.
        While i < ThisText2.Length

            NextInstrPos = InStr(InstrReturn, ThisText2, vbLf)

            i = NextInstrPos
            If (NextInstrPos = 0) Then
                NextInstrPos = Len(ThisText2)
                i = NextInstrPos
                NextStringLength = NextInstrPos + 1 - InstrReturn
            Else
                NextInstrPos = NextInstrPos + 1
                NextStringLength = NextInstrPos - (InstrReturn + 2)
            End If

            If (NextStringLength > StringLength) Then
                ThisString = Mid(ThisText2, InstrReturn, NextStringLength)
                StringLength = NextStringLength
            End If
            InstrReturn = NextInstrPos

            LineCount = LineCount + 1
        End While

        ' If no line was picked, the whole text is measured.
        If (ThisString = "") Then ThisString = ThisText2
        If (LineCount = 0) Then LineCount = 1

        'Use character point height (and width) to calculate area
        TextSize = New System.Drawing.SizeF
        ' The Graphics and the Font are created for each call and disposed once MeasureString is
        ' done.
        thisGraphics = ThisPicture.CreateGraphics
        ThisText.FontName = FunctionsDraw.CheckFontExists(ThisText.FontName)
        thisFontFamily = New System.Drawing.FontFamily(ThisText.FontName)
        ThisFontSize = ThisText.FontSize
        ' System.Drawing.Font rejects a size of zero, so a tiny size is used instead.
        If (ThisFontSize = 0) Then ThisFontSize = 0.1
        thisFont = New System.Drawing.Font(thisFontFamily, ThisFontSize * TextLayoutScale)
        TextSize = thisGraphics.MeasureString(ThisString, thisFont)
        TextSize = New System.Drawing.SizeF(TextSize.Width / TextLayoutScale, TextSize.Height / TextLayoutScale)
        thisGraphics.Dispose()
        thisFont.Dispose()
        thisFontFamily.Dispose()

        ' The height covers every line: the measured height times LineCount, scaled by 0.8 like
        ' the width.
        ThisHeight = 0.8 * TextSize.Height * LineCount
        ThisWidth = 0.8 * TextSize.Width

        ' P1 is the insertion corner, P2 lies along the height direction, P4 along the width
        ' direction, and P3 is opposite P1. With ta = 0 and height H, width W: P2 = (x1, y1 - H),
        ' P4 = (x1 + W, y1), P3 = (x1 + W, y1 - H).
        P2.X = P1.X + (ThisHeight * Math.Sin(ta))
        P2.Y = P1.Y - (ThisHeight * Math.Cos(ta))

        'Note - my original program used zero rotation
        P3.X = P1.X + (ThisWidth * Math.Cos(ta)) + (ThisHeight * Math.Sin(ta))
        P3.Y = P1.Y + (ThisWidth * Math.Sin(ta)) - (ThisHeight * Math.Cos(ta))

        P4.X = P1.X + (ThisWidth * Math.Cos(ta))
        P4.Y = P1.Y + (ThisWidth * Math.Sin(ta))

        tx_min = P1.X 'This is rarely altered
        ty_min = P1.Y 'This is rarely altered
        tx_max = tx_min
        ty_max = ty_min

        'Find maximum co-ordinates
        If (tx_min > P2.X) Then tx_min = P2.X
        If (tx_max < P2.X) Then tx_max = P2.X
        If (tx_min > P3.X) Then tx_min = P3.X
        If (tx_max < P3.X) Then tx_max = P3.X
        If (tx_min > P4.X) Then tx_min = P4.X
        If (tx_max < P4.X) Then tx_max = P4.X

        If (ty_min > P2.Y) Then ty_min = P2.Y
        If (ty_max < P2.Y) Then ty_max = P2.Y
        If (ty_min > P3.Y) Then ty_min = P3.Y
        If (ty_max < P3.Y) Then ty_max = P3.Y
        If (ty_min > P4.Y) Then ty_min = P4.Y
        If (ty_max < P4.Y) Then ty_max = P4.Y

        ' Output order: tx1 is left, tx2 is right, ty1 is the top (largest y), and ty2 is the
        ' bottom.
        tx1 = tx_min
        tx2 = tx_max
        ty1 = ty_max
        ty2 = ty_min

        'Ensure all co-ordinates are in the right order
        If (tx1 > tx2) Then TOMSWAP(tx1, tx2)
        If (ty2 > ty1) Then TOMSWAP(ty1, ty2)

    End Sub

    Public Sub CalcFigureMaxMinExact(ByVal ThisFigureRow As Integer, ByVal DrawingIndex As Integer, _
   ByRef txmin As Single, ByRef tymin As Single, ByRef tzmin As Single, _
   ByRef txmax As Single, ByRef tymax As Single, ByRef tzmax As Single)

        'Calculates the exact maximum and minimum co-ordinates for objects
        'in a figure. Takes into account all bounding material.

        If globals.onerrflag Then On Error Resume Next

        Dim i As Integer
        Dim j As Integer
        Dim ThisFigureObjects(0) As Integer

        ' Element 0 holds the object count and the object rows follow from index 1. With a count
        ' of zero the loop does not run and the extents are returned as passed in.
        Call Figures.GetFigureObjects(0, DrawingIndex, ThisFigureRow, ThisFigureObjects)

        For i = 1 To (ThisFigureObjects(0))
            j = ThisFigureObjects(i)
            ' The extent values are handed on to each call in turn, so whatever they hold on entry
            ' is what the first object sees.
            Call CalcObjectMaxMin(globals.CurrentDrawingIndex, globals.Drawings(DrawingIndex).ObjectArray(j), FormMain.PictureBox1, txmin, tymin, tzmin, txmax, tymax, tzmax)
        Next i
    End Sub
End Module
