' Measures how close a picked point lies to drawing objects (spirals, pictures, text and
' dimensions), snaps to a found object's nearest stored point, derives a line's slope and
' intercept, and lays out the segments and text position of a dimension. The distance routines
' share a ByRef accumulator pattern: callers pass MinDistance, MinObjRow and sometimes
' MinObjectType across several calls, and each routine writes them when its object qualifies.
' CalcDimensionDistance runs CalcDimensionCoords first, then tests each returned segment and the
' label box. All routines read the global Drawings array. The "2" variants and CalcSpiralDistance2
' read FindMouseDownX/Y/Z, so those globals must be set before these calls. FindEndPoint writes
' the shared CursorX/Y/Z, MouseDownX/Y/Z and endpointflag globals.
Option Strict Off
Option Explicit On

Imports System.Math

Imports VB = Microsoft.VisualBasic
Partial Module FunctionsMath

    ''' <summary>
    ''' Samples the spiral stored in row ObjRow and lowers MinDistance and MinObjRow whenever a
    ''' sample lies closer to the mouse-down point. Distances here are squared and never put through
    ''' Sqrt, so any MinDistance passed in must already be in squared units. The spiral is always
    ''' evaluated from x2, y2, x3, y3 and z3, whatever the axis.
    ''' </summary>
    Public Sub CalcSpiralDistance2(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByRef MinDistance As Double, ByRef MinObjRow As Integer)
        If onerrflag Then On Error Resume Next

        Dim count As Integer
        Dim newdistance As Single
        Dim tx As Single
        Dim ty As Single
        Dim segdx As Single
        Dim segdy As Single
        Dim tmin As Single
        Dim ObjectType
        Dim thisx As Single, thisy As Single
        ' AxisType picks which two mouse-down coordinates form the 2D test point: 1 gives X and Z,
        ' 2 gives Y and Z, and any other value gives X and Y.
        Select Case AxisType
            Case 1
                thisx = FindMouseDownX
                thisy = FindMouseDownZ
            Case 2
                thisx = FindMouseDownY
                thisy = FindMouseDownZ
            Case Else
                thisx = FindMouseDownX
                thisy = FindMouseDownY
        End Select

        ' The stored point (x2, y2) is the first candidate. For example, a mouse point of (3, 4)
        ' against (0, 0) gives 9 + 16 = 25.
        segdx = Abs(thisx - Drawings(DrawingIndex).ObjectArray(ObjRow).x2)
        segdy = Abs(thisy - Drawings(DrawingIndex).ObjectArray(ObjRow).y2)
        newdistance = segdx * segdx + segdy * segdy
        If newdistance < MinDistance Then
            MinDistance = newdistance
            MinObjRow = ObjRow
            ObjectType = 3
        End If
        ' The second candidate is the spiral point at parameter 0.001. CalcSpiralPoint returns it
        ' through tx and ty.
        tmin = 0.001
        CalcSpiralPoint(Drawings(DrawingIndex).ObjectArray(ObjRow).x2, Drawings(DrawingIndex).ObjectArray(ObjRow).y2, Drawings(DrawingIndex).ObjectArray(ObjRow).x3, Drawings(DrawingIndex).ObjectArray(ObjRow).y3, Drawings(DrawingIndex).ObjectArray(ObjRow).z3, tmin, tx, ty)
        segdx = Abs(thisx - tx)
        segdy = Abs(thisy - ty)
        newdistance = segdx * segdx + segdy * segdy
        If newdistance < MinDistance Then
            MinDistance = newdistance
            MinObjRow = ObjRow
            ObjectType = 3
        End If

        count = 0
        ' The parameter runs from 0.0001, carrying the sign of y3, up to y3 in steps of y3/50,
        ' which is about 50 samples. For y3 = 10 it visits 0.0001, 0.2001 and so on up to 9.8001.
        ' A negative y3 gives a negative step, so the sweep runs downward.
        For t As Single = Sign(Drawings(DrawingIndex).ObjectArray(ObjRow).y3) * 0.0001 To Drawings(DrawingIndex).ObjectArray(ObjRow).y3 Step Drawings(DrawingIndex).ObjectArray(ObjRow).y3 / 50
            tmin = t
            CalcSpiralPoint(Drawings(DrawingIndex).ObjectArray(ObjRow).x2, Drawings(DrawingIndex).ObjectArray(ObjRow).y2, Drawings(DrawingIndex).ObjectArray(ObjRow).x3, Drawings(DrawingIndex).ObjectArray(ObjRow).y3, Drawings(DrawingIndex).ObjectArray(ObjRow).z3, tmin, tx, ty)
            segdx = Abs(thisx - tx)
            segdy = Abs(thisy - ty)
            newdistance = segdx * segdx + segdy * segdy
            ' Each swept sample is floored at 0.001, so the sweep cannot push MinDistance below
            ' 0.001. The two single checks above have no such floor.
            If newdistance < 0.001 Then newdistance = 0.001
            If newdistance < MinDistance Then
                MinDistance = newdistance
                MinObjRow = ObjRow
                ObjectType = 3
            End If
            count = count + 1
            ' This counter stops the sweep after 103 iterations, whatever rounding happens in the
            ' Single step.
            If count > 102 Then Exit For
        Next t

    End Sub

    ''' <summary>
    ''' Unlike the spiral and text routines, this one always overwrites MinDistance, MinObjRow and
    ''' MinObjectType (type 8). It writes the true Euclidean distance from (pX, pY) to the centre of
    ''' the bx/by box, so the caller must compare the result with earlier candidates. For example,
    ''' box (0,0)-(4,2) and point (2,4) give centre (2,1) and a distance of 3.
    ''' </summary>
    Public Sub CalcPictureDistance(ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByVal pX As Single, ByVal pY As Single, ByRef MinDistance As Single, ByRef MinObjRow As Integer, ByRef MinObjectType As Integer)
        If onerrflag Then On Error Resume Next

        Dim midx As Single
        Dim midy As Single
        Dim segdx As Single
        Dim segdy As Single

        midx = Drawings(DrawingIndex).ObjectArray(ObjRow).bx1 + (Drawings(DrawingIndex).ObjectArray(ObjRow).bx2 - Drawings(DrawingIndex).ObjectArray(ObjRow).bx1) / 2
        midy = Drawings(DrawingIndex).ObjectArray(ObjRow).by1 + (Drawings(DrawingIndex).ObjectArray(ObjRow).by2 - Drawings(DrawingIndex).ObjectArray(ObjRow).by1) / 2
        segdx = midx - pX
        segdy = midy - pY
        MinDistance = Math.Sqrt(segdx * segdx + segdy * segdy)
        MinObjRow = ObjRow
        MinObjectType = 8
    End Sub

    ''' <summary>
    ''' Writes its outputs only when (pX, pY) falls inside the text's bx/by box. In that case it
    ''' reports a small fixed distance, FontSize/4 capped at CRScale/200, so that text under the
    ''' point competes with nearby lines; for example, FontSize 12 with CRScale 400 gives min(3, 2)
    ''' = 2. The type is 5. A point outside the box leaves all outputs untouched.
    ''' </summary>
    Public Sub CalcTextDistance(ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByVal pX As Single, ByVal pY As Single, ByRef MinDistance As Single, ByRef MinObjRow As Integer, ByRef MinObjectType As Integer)
        If onerrflag Then On Error Resume Next

        Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single
        Dim found As Boolean

        x1 = Drawings(DrawingIndex).ObjectArray(ObjRow).bx1
        y1 = Drawings(DrawingIndex).ObjectArray(ObjRow).by1
        x2 = Drawings(DrawingIndex).ObjectArray(ObjRow).bx2
        y2 = Drawings(DrawingIndex).ObjectArray(ObjRow).by2
        ' When y1 exceeds y2, the y pair goes through TOMSWAP before the rectangle test. The x
        ' pair is passed as stored.
        If y1 > y2 Then TOMSWAP(y1, y2)
        CheckPointInRect(pX, pY, x1, y1, x2, y2, 0, found)
        If found Then
            MinDistance = Drawings(DrawingIndex).ObjectArray(ObjRow).FontSize / 4
            If MinDistance > (Drawings(DrawingIndex).DrawScreen.CRScale / 200) Then MinDistance = Drawings(DrawingIndex).DrawScreen.CRScale / 200
            MinObjRow = ObjRow
            MinObjectType = 5
        End If
    End Sub
    ''' <summary>
    ''' Runs the same inside-box test as CalcTextDistance, but uses the FindMouseDownX/Y globals
    ''' instead of a passed point. It works with a Double MinDistance and sets no object type, so
    ''' only MinDistance and MinObjRow change on a hit.
    ''' </summary>
    Public Sub CalcTextDistance2(ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByRef MinDistance As Double, ByRef MinObjRow As Integer)
        If onerrflag Then On Error Resume Next

        Dim x1 As Single, y1 As Single, x2 As Single, y2 As Single
        Dim found As Boolean, sx As Single, sy As Single

        sx = FindMouseDownX : sy = FindMouseDownY
        x1 = Drawings(DrawingIndex).ObjectArray(ObjRow).bx1
        y1 = Drawings(DrawingIndex).ObjectArray(ObjRow).by1
        x2 = Drawings(DrawingIndex).ObjectArray(ObjRow).bx2
        y2 = Drawings(DrawingIndex).ObjectArray(ObjRow).by2
        If y1 > y2 Then TOMSWAP(y1, y2)
        CheckPointInRect(sx, sy, x1, y1, x2, y2, 0, found)
        If found Then
            MinDistance = Drawings(DrawingIndex).ObjectArray(ObjRow).FontSize / 4
            If MinDistance > (Drawings(DrawingIndex).DrawScreen.CRScale / 200) Then MinDistance = Drawings(DrawingIndex).DrawScreen.CRScale / 200
            MinObjRow = ObjRow
        End If
    End Sub
    ''' <summary>
    ''' Chooses a snap point (fx, fy, fz) on the found object according to its type code. For type
    ''' codes not handled below, fx, fy and fz keep the values the caller passed in. endpointflag is
    ''' set to 1 on every call, including when nothing is chosen.
    ''' </summary>
    Public Sub FindEndPoint(ByVal NoDrawEndpoint As Integer, ByVal DrawingIndex As Integer, ByVal ThisFoundObjectType As Integer, ByVal ThisFoundObjectRow As Integer, ByVal ThisFindMouseDownX As Single, ByVal ThisFindMouseDownY As Single, ByVal ThisFindMouseDownZ As Single, ByRef fx As Single, ByRef fy As Single, ByRef fz As Single)

        If onerrflag Then On Error Resume Next


        Dim distance1 As Double
        Dim distance2 As Double
        Dim delta1 As Single
        Dim delta2 As Single

        Select Case ThisFoundObjectType
            Case 1
                ' For type 1 the comparison plane follows MouseDownViewType: 1 gives X/Z, 2 gives
                ' Y/Z, and anything else gives X/Y. Because the test below is "distance1 >
                ' distance2", a tie picks point 1.
                Select Case MouseDownViewType
                    Case 1
                        distance1 = Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1 - ThisFindMouseDownX) ^ 2 + Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z1 - ThisFindMouseDownZ) ^ 2
                        distance2 = CheckZero(Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2 - ThisFindMouseDownX) ^ 2 + Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z2 - ThisFindMouseDownZ) ^ 2)
                    Case 2
                        distance1 = Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1 - ThisFindMouseDownY) ^ 2 + Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z1 - ThisFindMouseDownZ) ^ 2
                        distance2 = CheckZero(Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2 - ThisFindMouseDownY) ^ 2 + Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z2 - ThisFindMouseDownZ) ^ 2)
                    Case Else
                        distance1 = Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1 - ThisFindMouseDownX) ^ 2 + Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1 - ThisFindMouseDownY) ^ 2
                        distance2 = Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2 - ThisFindMouseDownX) ^ 2 + Abs(Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2 - ThisFindMouseDownY) ^ 2
                End Select
                If distance1 > distance2 Then
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2
                    fz = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z2
                Else
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1
                    fz = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z1
                End If
            Case 2
                ' Type 2 always compares in X/Y, whatever the view. Here a tie picks point 2
                ' because the test is "<". For example, mouse (1,0), p1 (0,0) and p2 (3,0) give 1
                ' against 9, so p1 wins.
                distance1 = (Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1 - ThisFindMouseDownX) ^ 2 + (Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1 - ThisFindMouseDownY) ^ 2
                distance2 = (Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2 - ThisFindMouseDownX) ^ 2 + (Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2 - ThisFindMouseDownY) ^ 2
                If distance1 < distance2 Then
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1
                    fz = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z1
                Else
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2
                    fz = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z2
                End If
            Case 3
                ' Type 3 compares the sum of absolute x and y differences instead of squared
                ' distance. A tie again picks point 2.
                delta1 = Abs(ThisFindMouseDownX - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1) + Abs(ThisFindMouseDownY - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1)
                delta2 = Abs(ThisFindMouseDownX - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2) + Abs(ThisFindMouseDownY - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2)
                If delta1 < delta2 Then
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1
                    fz = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z1
                Else
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2
                    fz = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z2
                End If
            Case 4
                ' Types 4 and 5 always snap to point 1; type 5 forces z to 0.
                fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1
                fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1
                fz = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).z1
            Case 5
                fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1
                fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1
                fz = 0.0!
            Case 8
                ' Type 8 measures against the current CursorX/CursorY, not the passed mouse-down
                ' point. It chooses among four stored points: (x1,y1), (x2,y2), (x3,y3) and
                ' (betapc,betapt). The strict "<" test means an earlier candidate wins a tie. fz
                ' is not set in this branch, so it keeps its incoming value.
                Dim newdistance As Single
                Dim smalldistance As Single
                smalldistance = 9999999
                newdistance = Abs(CursorX - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1) + Abs(CursorY - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1)
                If newdistance < smalldistance Then
                    smalldistance = newdistance
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x1
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y1
                End If
                newdistance = Abs(CursorX - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2) + Abs(CursorY - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2)
                If newdistance < smalldistance Then
                    smalldistance = newdistance
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x2
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y2
                End If
                newdistance = Abs(CursorX - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x3) + Abs(CursorY - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y3)
                If newdistance < smalldistance Then
                    smalldistance = newdistance
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).x3
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).y3
                End If
                newdistance = Abs(CursorX - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).betapc) + Abs(CursorY - Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).betapt)
                If newdistance < smalldistance Then
                    smalldistance = newdistance
                    fx = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).betapc
                    fy = Drawings(DrawingIndex).ObjectArray(ThisFoundObjectRow).betapt
                End If
        End Select

        ' With NoDrawEndpoint = 99 the snap point is only returned; the cursor and mouse-down
        ' globals stay where they were.
        If NoDrawEndpoint <> 99 Then
            CursorX = fx
            CursorY = fy
            CursorZ = fz
            MouseDownX = CursorX
            MouseDownY = CursorY
            MouseDownZ = CursorZ
        End If
        endpointflag = 1
        ' The highlight is drawn only when the object is not type 5 and NoDrawEndpoint is neither
        ' 19 nor 99.
        If ThisFoundObjectType <> 5 Then If NoDrawEndpoint <> 19 And NoDrawEndpoint <> 99 Then DrawEndpointHighlight(fx, fy, fz)
    End Sub

    ''' <summary>
    ''' Returns the deltas, the slope dy/dx and the y-intercept taken through the second point, with
    ''' CheckZero applied to both deltas and to the slope. For (0,1) to (2,5) the deltas are 2 and
    ''' 4, the slope is 2, and the intercept is 5 − 2·2 = 1.
    ''' </summary>
    Public Sub LineSlope(ByVal lsx1 As Double, ByVal lsy1 As Double, ByVal lsx2 As Double, ByVal lsy2 As Double, ByRef lsdx As Double, ByRef lsdy As Double, ByRef lslope As Double, ByRef lsyint As Double)
        If onerrflag Then On Error Resume Next

        lsdx = CheckZero(lsx2 - lsx1)
        lsdy = CheckZero(lsy2 - lsy1)

        lslope = CheckZero(lsdy / lsdx)
        lsyint = lsy2 - lslope * lsx2
    End Sub
    ''' <summary>
    ''' Works from the dimension's two measured points (x1,y1) and (x2,y2), its placement point
    ''' (x3,y3) and radius as a size unit. It computes segment a through the placement point,
    ''' segments b and c running from near each measured point across a, and the label origin.
    ''' FillStyle selects the layout: 1 puts a at y = y3, 2 puts a at x = x3, and 3 runs a parallel
    ''' to the measured points.
    ''' </summary>
    Public Sub CalcDimensionCoords(ByVal g As Graphics, ByVal DrawingIndex As Integer, ByVal TheDim As ObjectType, ByRef ax1 As Single, ByRef ay1 As Single, ByRef ax2 As Single, ByRef ay2 As Single, ByRef bx1 As Single, ByRef by1 As Single, ByRef bx2 As Single, ByRef by2 As Single, ByRef cx1 As Single, ByRef cy1 As Single, ByRef cx2 As Single, ByRef cy2 As Single, ByRef thistextx1 As Single, ByRef thistexty1 As Single)

        If onerrflag Then On Error Resume Next


        Dim dA As Single
        Dim tLen As Integer
        Dim flFontSize As Single
        Dim flTextLgth As Single
        Dim strMtext As String
        Dim lnglen As Integer
        Dim TextSize As SizeF

        Dim SwapBC As Boolean = True
        Dim SwapCB As Boolean = True
        Dim scalefactor As Single = 0.5
        Dim w As Single
        Dim h As Single
        Dim bh As Single
        Dim bz As Single
        Dim dh As Single
        Dim slope As Single
        Dim dx As Single
        Dim dy As Single
        Dim db As Single

        ' When x3 lies strictly between x1 and x2, a spans exactly x1..x2. Otherwise it is
        ' extended by 2·radius at each end so it reaches a label placed outside. For example, x1 =
        ' 0, x2 = 10, radius 1 and x3 = 15 give a from −2 to 12.
        Select Case TheDim.FillStyle
            Case 1
                ay1 = TheDim.y3
                ay2 = TheDim.y3
                If TheDim.x3 > TheDim.x1 And TheDim.x3 < TheDim.x2 Then
                    ax1 = TheDim.x1
                    ax2 = TheDim.x2
                Else
                    ax1 = TheDim.x1 - 2 * TheDim.radius
                    ax2 = TheDim.x2 + 2 * TheDim.radius
                End If
                bx1 = TheDim.x1
                bx2 = TheDim.x1
                ' Segment b is vertical at x1. It starts 0.5·radius off the measured point toward
                ' y3, clamped so it does not pass line a, and ends 0.5·radius beyond a. For
                ' example, y1 = 0, y3 = 10 and radius 2 give by1 = 1 and by2 = 11.
                If TheDim.y3 < TheDim.y1 Then
                    If SwapBC = True Then
                        by1 = TheDim.y1 - TheDim.radius * scalefactor
                        If by1 < ay1 Then by1 = ay1
                    Else
                        by1 = TheDim.y3 + TheDim.radius * scalefactor
                    End If
                    by2 = TheDim.y3 - 0.5 * TheDim.radius
                Else
                    If SwapBC = True Then
                        by1 = TheDim.y1 + TheDim.radius * scalefactor
                        If by1 > ay1 Then by1 = ay1
                    Else
                        by1 = TheDim.y3 - TheDim.radius * scalefactor
                    End If
                    by2 = TheDim.y3 + 0.5 * TheDim.radius
                End If
                cx1 = TheDim.x2
                cx2 = TheDim.x2
                If TheDim.y3 < TheDim.y2 Then
                    If SwapCB = True Then
                        cy1 = TheDim.y2 - TheDim.radius * scalefactor
                        If cy1 < ay1 Then cy1 = ay1
                    Else
                        cy1 = TheDim.y3 + TheDim.radius * scalefactor
                    End If
                    cy2 = TheDim.y3 - 0.5 * TheDim.radius
                Else
                    If SwapCB = True Then
                        cy1 = TheDim.y2 + TheDim.radius * scalefactor
                        If cy1 > ay1 Then cy1 = ay1
                    Else
                        cy1 = TheDim.y3 - TheDim.radius * scalefactor
                    End If
                    cy2 = TheDim.y3 + 0.5 * TheDim.radius
                End If


            ' The measured point with the larger y becomes (w, h) and the other becomes (dh, bh).
            ' Line a is vertical at x3 and spans bh..h, extended by 2·radius when y3 lies outside
            ' that range. Segment b runs at y = h from near w past x3, and segment c runs at y =
            ' bh from near dh.
            Case 2
                ax1 = TheDim.x3
                ax2 = TheDim.x3
                If TheDim.y1 > TheDim.y2 Then
                    h = TheDim.y1
                    bh = TheDim.y2
                    w = TheDim.x1
                    dh = TheDim.x2
                Else
                    h = TheDim.y2
                    bh = TheDim.y1
                    w = TheDim.x2
                    dh = TheDim.x1
                End If
                If TheDim.y3 < h And TheDim.y3 > bh Then
                    ay1 = h
                    ay2 = bh
                Else
                    ay1 = h + 2 * TheDim.radius
                    ay2 = bh - 2 * TheDim.radius
                End If
                by1 = h
                by2 = h
                If TheDim.x3 < w Then
                    If SwapBC = True Then
                        bx1 = w - TheDim.radius * scalefactor
                        If bx1 < ax1 Then bx1 = ax1
                    Else
                        bx1 = TheDim.x3 + TheDim.radius * scalefactor
                    End If

                    bx2 = TheDim.x3 - 0.5 * TheDim.radius
                Else
                    If SwapBC = True Then
                        bx1 = w + TheDim.radius * scalefactor
                        If bx1 > ax1 Then bx1 = ax1
                    Else
                        bx1 = TheDim.x3 - TheDim.radius * scalefactor
                    End If
                    bx2 = TheDim.x3 + 0.5 * TheDim.radius
                End If
                cy1 = bh
                cy2 = bh
                If TheDim.x3 < dh Then
                    If SwapCB = True Then
                        cx1 = dh - TheDim.radius * 0.5
                        If cx1 < ax1 Then cx1 = ax1
                    Else
                        cx1 = TheDim.x3 + TheDim.radius * scalefactor
                    End If
                    cx2 = TheDim.x3 - TheDim.radius * scalefactor
                Else

                    If SwapCB = True Then
                        cx1 = dh + TheDim.radius * scalefactor
                        If cx1 > ax1 Then cx1 = ax1
                    Else
                        cx1 = TheDim.x3 - TheDim.radius * scalefactor
                    End If
                    cx2 = TheDim.x3 + TheDim.radius * scalefactor
                End If



            ' dA is the signed distance of the placement point from the measured line. The slope
            ' from CalcLineData is used as an angle in Sin and Cos, so (bh, bz) = (−sin·dA,
            ' cos·dA) is a perpendicular offset of length |dA|. For an angle of 0 and dA = 5 the
            ' offset is (0, 5), so a lies 5 units off in y.
            Case 3
                SignedDistance(TheDim.x3, TheDim.y3,
                            TheDim.x1, TheDim.y1, TheDim.x2, TheDim.y2, dA)
                CalcLineData(TheDim.x1, TheDim.y1, 0, TheDim.x2, TheDim.y2, 0, Nothing, slope, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing)
                bh = -Sin(slope) * dA
                bz = Cos(slope) * dA

                ' (w, dh) points the same way as the offset but is only 0.5·radius long, giving
                ' the gap beyond line a. When the gap would be longer than the offset itself, the
                ' offset is used instead.
                w = -Sin(slope) * TheDim.radius * Sign(dA) * scalefactor
                dh = Cos(slope) * TheDim.radius * Sign(dA) * scalefactor
                If Abs(w) > Abs(bh) Or Abs(dh) > Abs(bz) Then
                    w = bh : dh = bz
                End If

                ax1 = TheDim.x1 + bh
                ay1 = TheDim.y1 + bz

                ax2 = TheDim.x2 + bh
                ay2 = TheDim.y2 + bz
                ' When the placement point is outside the span of a, both ends move outward along
                ' the line by 4·0.5·radius = 2·radius. The two Sign(dA) factors cancel, so this
                ' does not depend on the side. A vertical line (x1 = x2) tests y3 instead of x3.
                If TheDim.x1 = TheDim.x2 Then
                    If TheDim.y3 < ay1 Or TheDim.y3 > ay2 Then

                        ax1 = ax1 - 4 * dh * Sign(dA)
                        ay1 = ay1 + 4 * w * Sign(dA)
                        ax2 = ax2 + 4 * dh * Sign(dA)
                        ay2 = ay2 - 4 * w * Sign(dA)
                    End If
                Else
                    If TheDim.x3 < ax1 Or TheDim.x3 > ax2 Then

                        ax1 = ax1 - 4 * dh * Sign(dA)
                        ay1 = ay1 + 4 * w * Sign(dA)
                        ax2 = ax2 + 4 * dh * Sign(dA)
                        ay2 = ay2 - 4 * w * Sign(dA)
                    End If
                End If

                ' Segments b and c start at the gap offset from each measured point and end at
                ' offset plus gap, so they cross line a by the gap length.
                If SwapBC = True Then
                    bx1 = TheDim.x1 + w
                    by1 = TheDim.y1 + dh
                Else
                    bx1 = TheDim.x1 + bh - w
                    by1 = TheDim.y1 + bz - dh
                End If
                bx2 = TheDim.x1 + bh + w
                by2 = TheDim.y1 + bz + dh

                If SwapCB = True Then
                    cx1 = TheDim.x2 + w
                    cy1 = TheDim.y2 + dh
                Else
                    cx1 = TheDim.x2 + bh - w
                    cy1 = TheDim.y2 + bz - dh
                End If
                cx2 = TheDim.x2 + bh + w
                cy2 = TheDim.y2 + bz + dh
        End Select
        ' Whenever a segment's first x exceeds its second, both its x pair and its y pair go
        ' through TOMSWAP together, which keeps each endpoint's coordinates paired.
        If ax1 > ax2 Then
            TOMSWAP(ax1, ax2)
            TOMSWAP(ay1, ay2)
        End If
        If bx1 > bx2 Then
            TOMSWAP(bx1, bx2)
            TOMSWAP(by1, by2)
        End If
        If cx1 > cx2 Then
            TOMSWAP(cx1, cx2)
            TOMSWAP(cy1, cy2)
        End If

        ' A blank label is replaced by the measured value. MasterCol 11 gives |Δx|, 12 gives |Δy|,
        ' and any other value gives the straight distance; for (0,0) to (3,4) these are 3, 4 and
        ' 5. The value is converted to drawing units before formatting.
        If LTrim(TheDim.text) = "" Then
            bh = TheDim.x1 - TheDim.x2
            bz = TheDim.y1 - TheDim.y2
            Select Case MasterCol
                Case 11
                    dA = Abs(bh)
                Case 12
                    dA = Abs(bz)
                Case Else
                    dA = Math.Sqrt(CheckZero(bh * bh + bz * bz))
            End Select
            ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, dA, dA)

            strMtext = StrgNumDimension(dA)
        Else
            strMtext = TheDim.text
        End If

        lnglen = Len(strMtext)
        flFontSize = TheDim.FontSize
        ' The font is created only to measure the label and is disposed at once; only the
        ' width-to-height ratio of the measurement is used afterwards.
        Dim dimFont As New Font(TheDim.FontName, TheDim.FontSize)
        TextSize = g.MeasureString(strMtext, dimFont)
        dimFont.Dispose()


        ' The label length is expressed in the drawing's font-size units rather than pixels. For
        ' example, a measured 60×15 string at FontSize 2.5 gives 2.5·4 = 10.
        flTextLgth = flFontSize * (TextSize.Width / TextSize.Height)

        ' For layout 1 the label is centred at x3. The side of the measured line decides its y: a
        ' non-negative dA gives y3 + 0.6·radius + FontSize, and a negative dA gives y3 −
        ' 0.5·radius.
        Select Case TheDim.FillStyle
            Case 1
                thistextx1 = TheDim.x3
                SignedDistance(TheDim.x3, TheDim.y3,
                            TheDim.x1, TheDim.y1, TheDim.x2, TheDim.y2, dA)
                If dA >= 0 Then
                    thistexty1 = TheDim.y3 + 0.6 * TheDim.radius + flFontSize
                Else
                    thistexty1 = TheDim.y3 - 0.5 * TheDim.radius
                End If
            ' For layout 2 the side of the line from the higher to the lower point decides the
            ' label's x. A positive dA starts the label 0.3·FontSize past x3; otherwise it starts
            ' 1.3 label lengths before x3, so it clears line a either way.
            Case 2
                thistexty1 = TheDim.y3
                If TheDim.y1 > TheDim.y2 Then
                    w = TheDim.x1
                    h = TheDim.y1
                    dh = TheDim.x2
                    bh = TheDim.y2
                Else
                    w = TheDim.x2
                    h = TheDim.y2
                    dh = TheDim.x1
                    bh = TheDim.y1
                End If
                SignedDistance(TheDim.x3, TheDim.y3, w, h, dh, bh, dA)
                If dA > 0 Then
                    thistextx1 = TheDim.x3 + 0.3 * flFontSize
                Else
                    thistextx1 = TheDim.x3 - 1.3 * flTextLgth
                End If
            ' dy is reused here to hold CalcLineData's last output. A negative value shifts the
            ' label by 0.5·radius in x.
            Case 3
                CalcLineData(ax1, ay1, 0, ax2, ay2, 0, Nothing, slope, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, dy)

                If dy < 0 Then
                    dy = 0.5 * TheDim.radius
                Else
                    dy = 0
                End If
                SignedDistance(TheDim.x3, TheDim.y3,
                               TheDim.x1, TheDim.y1, TheDim.x2, TheDim.y2, dA)
                ' tLen records the side of the line (0 for a negative dA). Combined with whether
                ' y1 < y2, it sets dx to −1 in two of the four cases, which moves the label back
                ' by its full length. tLen = 1 also lifts the label by one FontSize.
                If Sign(dA) < 0 Then
                    tLen = 0
                Else
                    tLen = 1
                End If
                If TheDim.y1 < TheDim.y2 Then
                    If tLen = 0 Then
                        dx = 0
                    Else
                        dx = -1
                    End If
                Else
                    If tLen = 0 Then
                        dx = -1
                    Else
                        dx = 0
                    End If
                End If
                thistextx1 = TheDim.x3 + dy + dx * flTextLgth
                thistexty1 = TheDim.y3 + tLen * flFontSize
        End Select
    End Sub


    ''' <summary>
    ''' Tests the dimension's three segments through CalcLineDistance, sharing the caller's ByRef
    ''' accumulators, and then tests its label box. A point inside the label box reports CRScale/100
    ''' when the current MinDistance is larger, and claims type 7. For example, CRScale 500 gives 5.
    ''' </summary>
    Public Sub CalcDimensionDistance(ByVal g As Graphics, ByVal DrawingIndex As Integer, ByVal ObjRow As Integer, ByVal pX As Single, ByVal pY As Single, ByRef MinDistance As Single, ByRef MinObjRow As Integer, ByRef MinObjectType As Integer)
        If onerrflag Then On Error Resume Next

        Dim ax1 As Single
        Dim ay1 As Single
        Dim ax2 As Single
        Dim ay2 As Single
        Dim bx1 As Single
        Dim by1 As Single
        Dim bx2 As Single
        Dim by2 As Single
        Dim cx1 As Single
        Dim cy1 As Single
        Dim cx2 As Single
        Dim cy2 As Single

        ' TheText is a scratch object. CalcDimensionCoords fills its x1 and y1 with the label
        ' origin, and the font fields are copied from the dimension below so that CalcTextRect can
        ' size the label.
        Dim TheText As globals.ObjectType
        Dim found As Boolean
        Dim dwgType As Integer

        Dim mindis As Single

        mindis = Drawings(DrawingIndex).DrawScreen.CRScale / 50

        dwgType = 7

        CalcDimensionCoords(g, DrawingIndex, Drawings(DrawingIndex).ObjectArray(ObjRow), ax1, ay1, ax2, ay2, bx1, by1, bx2, by2, cx1, cy1, cx2, cy2, TheText.x1, TheText.y1)

        CalcLineDistance(DrawingIndex, ObjRow, 1, pX, pY, ax1, ay1, ax2, ay2, MinDistance, MinObjRow, MinObjectType)
        CalcLineDistance(DrawingIndex, ObjRow, 1, pX, pY, bx1, by1, bx2, by2, MinDistance, MinObjRow, MinObjectType)
        CalcLineDistance(DrawingIndex, ObjRow, 1, pX, pY, cx1, cy1, cx2, cy2, MinDistance, MinObjRow, MinObjectType)

        TheText.text = Drawings(DrawingIndex).ObjectArray(ObjRow).text
        TheText.FontName = Drawings(DrawingIndex).ObjectArray(ObjRow).FontName
        TheText.FontItalic = Drawings(DrawingIndex).ObjectArray(ObjRow).FontItalic
        TheText.FontBold = Drawings(DrawingIndex).ObjectArray(ObjRow).FontBold
        TheText.FontSize = Drawings(DrawingIndex).ObjectArray(ObjRow).FontSize
        ' ax1..ay2 are passed again after segment a has already been tested. From here on they
        ' serve as the label rectangle for the hit test, with the y pair put through TOMSWAP when
        ' ay1 exceeds ay2.
        CalcTextRect(TheText, FormMain.PictureBox1, ax1, ay1, ax2, ay2)
        If ay1 > ay2 Then TOMSWAP(ay1, ay2)
        CheckPointInRect(pX, pY, ax1, ay1, ax2, ay2, 0, found)
        If found = True Then
            If MinDistance > (mindis / 2) Then
                MinDistance = mindis / 2
                MinObjRow = ObjRow
                MinObjectType = dwgType

            End If
        End If


    End Sub
End Module
