' Computes geometry for drawing objects, chosen by their kc code: bounding extents, parallel
' offsets, spiral fits and symbol outlines. CalcObjectMaxMin widens min/max values held by the
' caller for each object kind and then pads axes that have no span. OffsetObject builds an inside
' and an outside copy of a line, arc or spiral, and LineOffset does the perpendicular shift both
' for lines and for the spiral's straight-end tangent. CalcSpiralSC and CalcSpiralTS fit a spiral
' between a tangent and a cursor point; both set the module-level foundpointx/foundpointy before
' calling CalcSpiralGamma, whose quadrant choice reads foundpointx. OffsetObject overwrites the
' global CursorX/CursorY around its spiral fits and puts the saved values back afterwards, and
' every routine here silently skips failing statements when onerrflag is set.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module FunctionsMath
    ''' <summary>
    ''' The method mostly only widens the six ByRef extents, so the caller must seed them before
    ''' folding in several objects. Kinds 4 and 5 instead assign some or all extents outright. An
    ''' unknown kc returns without touching anything, while all other kinds end with the padding
    ''' step at the bottom.
    ''' </summary>
    Public Sub CalcObjectMaxMin(ByVal DrawingIndex As Integer, ByVal ThisObject As ObjectType, ByVal ThisPicture As System.Windows.Forms.PictureBox, ByRef txmin As Single, ByRef tymin As Single, ByRef tzmin As Single, ByRef txmax As Single, ByRef tymax As Single, ByRef tzmax As Single)
        'Purpose-      calculate Max/Min coords of objects
        If onerrflag Then On Error Resume Next
        Dim dummy As Single
        Dim dummy0 As Single
        Dim dummy1 As Single
        Dim ObjectWidth As Single
        Dim dummy2 As Single
        Dim dummy3 As Single
        Dim dummyx1 As Single
        Dim dummyx2 As Single
        Dim dummyy1 As Single
        Dim dummyy2 As Single
        Dim dummyx3 As Single
        Dim dummyy3 As Single
        Dim dummyx4 As Single
        Dim dummyy4 As Single
        Dim TextObject As ObjectType
        Dim thisgraphics As Graphics
        Dim linex As Single
        Dim liney As Single
        Dim startbeta As Single
        Dim endbeta As Single
        Dim i As Single
        Dim deltabeta As Integer
        Dim dummySx As Single
        Dim dummySy As Single
        Dim dummybeta As Single
        Dim dummysymbol() As System.Drawing.PointF
        Dim pointindex As Integer
        Dim extralength As Single
        Select Case ThisObject.kc
            ' Kinds 1 and 7 take both endpoints on every axis. Each value is tested against the
            ' minimum first and against the maximum only otherwise, which relies on the seeded
            ' minimum not exceeding the maximum.
            Case 1, 7
                If ThisObject.x1 < txmin Then
                    txmin = ThisObject.x1
                ElseIf ThisObject.x1 > txmax Then
                    txmax = ThisObject.x1
                End If
                If ThisObject.x2 < txmin Then
                    txmin = ThisObject.x2
                ElseIf ThisObject.x2 > txmax Then
                    txmax = ThisObject.x2
                End If
                If ThisObject.y1 < tymin Then
                    tymin = ThisObject.y1
                ElseIf ThisObject.y1 > tymax Then
                    tymax = ThisObject.y1
                End If
                If ThisObject.y2 < tymin Then
                    tymin = ThisObject.y2
                ElseIf ThisObject.y2 > tymax Then
                    tymax = ThisObject.y2
                End If
                If ThisObject.z1 < tzmin Then
                    tzmin = ThisObject.z1
                ElseIf ThisObject.z1 > tzmax Then
                    tzmax = ThisObject.z1
                End If
                If ThisObject.z2 < tzmin Then
                    tzmin = ThisObject.z2
                ElseIf ThisObject.z2 > tzmax Then
                    tzmax = ThisObject.z2
                End If
                ' Kind 7 also widens x and y with the points returned by CalcDimensionCoords.
                ' These are measured with a temporary Graphics from the picture box, which the
                ' Using block disposes; z is not touched by this part.
                If ThisObject.kc = 7 Then
                    thisgraphics = ThisPicture.CreateGraphics
                    Using thisgraphics
                        CalcDimensionCoords(thisgraphics, DrawingIndex, ThisObject, dummy0, dummy1, dummy2, dummy3, dummyx1, dummyy1, dummyx2, dummyy2, dummyx3, dummyy3, dummyx4, dummyy4, TextObject.x1, TextObject.y1)
                    End Using
                    If dummy0 < txmin Then txmin = dummy0
                    If dummy0 > txmax Then txmax = dummy0
                    If dummy2 < txmin Then txmin = dummy2
                    If dummy2 > txmax Then txmax = dummy2
                    If dummy1 < tymin Then tymin = dummy1
                    If dummy1 > tymax Then tymax = dummy1
                    If dummy3 < tymin Then tymin = dummy3
                    If dummy3 > tymax Then tymax = dummy3
                    If dummyx2 < txmin Then txmin = dummyx2
                    If dummyx2 > txmax Then txmax = dummyx2
                    If dummyy2 < tymin Then tymin = dummyy2
                    If dummyy2 > tymax Then tymax = dummyy2
                    If dummyx4 < txmin Then txmin = dummyx4
                    If dummyx4 > txmax Then txmax = dummyx4
                    If dummyy4 < tymin Then tymin = dummyy4
                    If dummyy4 > tymax Then tymax = dummyy4
                    ' A text-only copy carries the label position that CalcDimensionCoords wrote
                    ' into TextObject.x1/y1, plus the font fields, so that CalcTextRect can
                    ' measure the label and its rectangle can join the extents.
                    TextObject.text = ThisObject.text
                    TextObject.FontName = ThisObject.FontName
                    TextObject.FontItalic = ThisObject.FontItalic
                    TextObject.FontBold = ThisObject.FontBold
                    TextObject.FontSize = ThisObject.FontSize
                    CalcTextRect(TextObject, ThisPicture, dummy0, dummy1, dummy2, dummy3)
                    If dummy1 > dummy3 Then TOMSWAP(dummy1, dummy3)
                    If dummy0 < txmin Then txmin = dummy0
                    If dummy0 > txmax Then txmax = dummy0
                    If dummy2 < txmin Then txmin = dummy2
                    If dummy2 > txmax Then txmax = dummy2
                    If dummy1 < tymin Then tymin = dummy1
                    If dummy1 > tymax Then tymax = dummy1
                    If dummy3 < tymin Then tymin = dummy3
                    If dummy3 > tymax Then tymax = dummy3
                End If
            Case 2
                If ThisObject.z1 < tzmin Then
                    tzmin = ThisObject.z1
                ElseIf ThisObject.z1 > tzmax Then
                    tzmax = ThisObject.z1
                End If
                If ThisObject.z2 < tzmin Then
                    tzmin = ThisObject.z2
                ElseIf ThisObject.z2 > tzmax Then
                    tzmax = ThisObject.z2
                End If
                ' A full circle is recognised only when betapc is exactly 0 and betapt exactly 2π
                ' as a Single. In that case the centre ± radius box is used directly, without
                ' sampling.
                If ThisObject.betapc = 0 And ThisObject.betapt = 6.2831855! Then
                    If (ThisObject.x3 - ThisObject.radius) < txmin Then
                        txmin = ThisObject.x3 - ThisObject.radius
                    End If
                    If (ThisObject.x3 + ThisObject.radius) > txmax Then
                        txmax = ThisObject.x3 + ThisObject.radius
                    End If
                    If (ThisObject.y3 - ThisObject.radius) < tymin Then
                        tymin = ThisObject.y3 - ThisObject.radius
                    End If
                    If (ThisObject.y3 + ThisObject.radius) > tymax Then
                        tymax = ThisObject.y3 + ThisObject.radius
                    End If
                Else
                    ' For a partial arc, startbeta is raised by whole turns until it exceeds
                    ' endbeta, so the sweep runs counterclockwise from betapt to betapc. Example:
                    ' betapc 0.5 and betapt 1 give startbeta 6.7832 and a sweep over 1..6.7832.
                    ' Betapc 1 and betapt 0.5 already pass the test and sweep 0.5..1.
                    startbeta = ThisObject.betapc
                    endbeta = ThisObject.betapt
                    Do While endbeta >= startbeta
                        startbeta = startbeta + 6.2831855!
                    Loop
                    ' Samples every π/24 (7.5°). The last step can stop short of startbeta, so the
                    ' point at startbeta is added separately after the loop.
                    For i = endbeta To startbeta Step 0.1308997!
                        linex = CSng(ThisObject.radius * Cos(i) + ThisObject.x3)
                        liney = CSng(ThisObject.radius * Sin(i) + ThisObject.y3)
                        If linex < txmin Then txmin = linex
                        If linex > txmax Then txmax = linex
                        If liney < tymin Then tymin = liney
                        If liney > tymax Then tymax = liney
                    Next i
                    linex = CSng(ThisObject.radius * Cos(startbeta) + ThisObject.x3)
                    liney = CSng(ThisObject.radius * Sin(startbeta) + ThisObject.y3)
                    If linex < txmin Then txmin = linex
                    If linex > txmax Then txmax = linex
                    If liney < tymin Then tymin = liney
                    If liney > tymax Then tymax = liney
                End If
            Case 3
                ' The magnitude of y3 is limited: below 0.001 it becomes 0.001, and above π/2 it
                ' becomes π/2. This also keeps the loop step y3/15 from being zero.
                If Abs(ThisObject.y3) < 0.001 Then
                    ThisObject.y3 = 0.001
                ElseIf Abs(ThisObject.y3) > PI / 2 Then
                    ThisObject.y3 = PI / 2
                End If
                ' Takes about 15 samples from 0.001 up to y3, passing x2, y2, x3, y3, z3 and the
                ' running parameter to CalcSpiralPoint. The deltabeta counter caps the loop at 201
                ' passes, and only x and y come from these samples.
                For dummybeta = 0.001 To ThisObject.y3 Step ThisObject.y3 / 15
                    CalcSpiralPoint(ThisObject.x2, ThisObject.y2, ThisObject.x3, ThisObject.y3, ThisObject.z3, dummybeta, dummySx, dummySy)
                    If dummySx < txmin Then txmin = dummySx
                    If dummySx > txmax Then txmax = dummySx
                    If dummySy < tymin Then tymin = dummySy
                    If dummySy > tymax Then tymax = dummySy
                    deltabeta = deltabeta + 1
                    If deltabeta > 200 Then Exit For
                Next
                ' Both stored endpoints are added on every axis, and they are the only source of
                ' the spiral's z extent.
                If ThisObject.x1 < txmin Then txmin = ThisObject.x1
                If ThisObject.x1 > txmax Then txmax = ThisObject.x1
                If ThisObject.y1 < tymin Then tymin = ThisObject.y1
                If ThisObject.y1 > tymax Then tymax = ThisObject.y1
                If ThisObject.z1 < tzmin Then tzmin = ThisObject.z1
                If ThisObject.z1 > tzmax Then tzmax = ThisObject.z1
                If ThisObject.x2 < txmin Then txmin = ThisObject.x2
                If ThisObject.x2 > txmax Then txmax = ThisObject.x2
                If ThisObject.y2 < tymin Then tymin = ThisObject.y2
                If ThisObject.y2 > tymax Then tymax = ThisObject.y2
                If ThisObject.z2 < tzmin Then tzmin = ThisObject.z2
                If ThisObject.z2 > tzmax Then tzmax = ThisObject.z2
            Case 4
                ' FillStyle decides how a symbol's extent is built. Values 2–4 use the real
                ' outline, 5–104 a box of half-size radius standing on z1, and anything else a
                ' fixed ±0.05 box. The last two replace the extents rather than widen them.
                Select Case ThisObject.FillStyle
                    Case 2 To 4
                        ReDim dummysymbol(10)
                        ' Rotation is negated and converted from degrees to radians (×π/180).
                        ' dummysymbol has room for ten points plus the count, which
                        ' CalcSymbolCoords writes into element 0.
                        CalcSymbolCoords(ThisObject.FillStyle, ThisObject.x1, ThisObject.y1, ThisObject.radius, -ThisObject.Rotation * 0.017453293, 1, dummysymbol)
                        ' Only points 1..count are read. The z range is then set to a ±0.05 band
                        ' around z1, replacing any z extent passed in.
                        For pointindex = 1 To CInt(dummysymbol(0).X)
                            If dummysymbol(pointindex).X > txmax Then txmax = dummysymbol(pointindex).X
                            If dummysymbol(pointindex).Y > tymax Then tymax = dummysymbol(pointindex).Y
                            If dummysymbol(pointindex).X < txmin Then txmin = dummysymbol(pointindex).X
                            If dummysymbol(pointindex).Y < tymin Then tymin = dummysymbol(pointindex).Y
                        Next
                        extralength = 0.05! '0.05 m just to stay away from the object
                        tzmin = ThisObject.z1 - extralength
                        tzmax = ThisObject.z1 + extralength
                    ' Example: radius 0.5 at (10,20,3) gives x 9.5–10.5, y 19.5–20.5 and z 3–4.
                    Case 5 To 104
                        extralength = ThisObject.radius
                        txmin = ThisObject.x1 - extralength
                        txmax = ThisObject.x1 + extralength
                        tymin = ThisObject.y1 - extralength
                        tymax = ThisObject.y1 + extralength
                        tzmin = ThisObject.z1
                        tzmax = ThisObject.z1 + 2 * extralength
                    Case Else
                        extralength = 0.05!
                        txmin = ThisObject.x1 - extralength
                        txmax = ThisObject.x1 + extralength
                        tymin = ThisObject.y1 - extralength
                        tymax = ThisObject.y1 + extralength
                        tzmin = ThisObject.z1 - extralength
                        tzmax = ThisObject.z1 + extralength
                End Select
            Case 5
                ' CalcTextRect fills the extents directly, with its first y output going to tymax
                ' and its second to tymin. z gets a nominal thickness of 0.01 above z1.
                CalcTextRect(ThisObject, ThisPicture, txmin, tymax, txmax, tymin)
                tzmin = ThisObject.z1
                tzmax = ThisObject.z1 + 0.01
            Case 6
                ' Kind 6 uses its bx/by/bz pairs instead of the x/y/z fields, with the same
                ' minimum-first comparison.
                If ThisObject.bx1 < txmin Then
                    txmin = ThisObject.bx1
                ElseIf ThisObject.bx1 > txmax Then
                    txmax = ThisObject.bx1
                End If
                If ThisObject.bx2 < txmin Then
                    txmin = ThisObject.bx2
                ElseIf ThisObject.bx2 > txmax Then
                    txmax = ThisObject.bx2
                End If
                If ThisObject.by1 < tymin Then
                    tymin = ThisObject.by1
                ElseIf ThisObject.by1 > tymax Then
                    tymax = ThisObject.by1
                End If
                If ThisObject.by2 < tymin Then
                    tymin = ThisObject.by2
                ElseIf ThisObject.by2 > tymax Then
                    tymax = ThisObject.by2
                End If
                If ThisObject.bz1 < tzmin Then
                    tzmin = ThisObject.bz1
                ElseIf ThisObject.bz1 > tzmax Then
                    tzmax = ThisObject.bz1
                End If
                If ThisObject.bz2 < tzmin Then
                    tzmin = ThisObject.bz2
                ElseIf ThisObject.bz2 > tzmax Then
                    tzmax = ThisObject.bz2
                End If
            Case 8
                ' Kind 8 treats four points as (x1,y1), (x2,y2), (x3,y3) and (betapc,betapt). It
                ' has no z data, so the z range is only stretched to include 0.
                If ThisObject.x1 < txmin Then txmin = ThisObject.x1
                If ThisObject.x1 > txmax Then txmax = ThisObject.x1
                If ThisObject.x2 < txmin Then txmin = ThisObject.x2
                If ThisObject.x2 > txmax Then txmax = ThisObject.x2
                If ThisObject.x3 < txmin Then txmin = ThisObject.x3
                If ThisObject.x3 > txmax Then txmax = ThisObject.x3
                If ThisObject.betapc < txmin Then txmin = ThisObject.betapc
                If ThisObject.betapc > txmax Then txmax = ThisObject.betapc
                If ThisObject.y1 < tymin Then tymin = ThisObject.y1
                If ThisObject.y1 > tymax Then tymax = ThisObject.y1
                If ThisObject.y2 < tymin Then tymin = ThisObject.y2
                If ThisObject.y2 > tymax Then tymax = ThisObject.y2
                If ThisObject.y3 < tymin Then tymin = ThisObject.y3
                If ThisObject.y3 > tymax Then tymax = ThisObject.y3
                If ThisObject.betapt < tymin Then tymin = ThisObject.betapt
                If ThisObject.betapt > tymax Then tymax = ThisObject.betapt
                If 0 < tzmin Then tzmin = 0
                If 0 > tzmax Then tzmax = 0
            Case Else
                Exit Sub
        End Select
        'enlarge maxmin
        dummy1 = 0
        ' dummy1 is reset because kind 7 used it as scratch. In what follows, dummy is the growth
        ' for axes with no span and dummy1 is the z growth that is always applied. StyleSolidType
        ' 2, text and kind 6 use a thousandth of the larger x/y span, floored at a span of 1e-5;
        ' for example, a 40 × 10 extent gives 0.04.
        If (Drawings(DrawingIndex).StyleArray(ThisObject.Style).StyleSolidType = 2 Or ThisObject.kc = 5 Or ThisObject.kc = 6) Then
            ObjectWidth = txmax - txmin
            dummy = tymax - tymin
            If ObjectWidth < dummy Then ObjectWidth = dummy
            If ObjectWidth < 0.000001 Then ObjectWidth = 1.0E-05!
            dummy = ObjectWidth / 1000
        Else 'real line, extra length is half of height
            ' Otherwise the padding is 1.1 × half the style width, so width 0.2 gives 0.11.
            ' StyleSolidType 1 also adds 1.1 × half the style height to both ends of z.
            dummy = CSng(1.1 * Drawings(DrawingIndex).StyleArray(ThisObject.Style).StyleWidth / 2)
            If Drawings(DrawingIndex).StyleArray(ThisObject.Style).StyleSolidType = 1 Then
                dummy1 = CSng(1.1 * Drawings(DrawingIndex).StyleArray(ThisObject.Style).StyleHeight / 2)
            End If
        End If
        ' The z growth is always applied, but dummy only widens an axis whose span is under
        ' 0.00002. A vertical line therefore gains width in x but keeps its y range.
        tzmin = tzmin - dummy1
        tzmax = tzmax + dummy1
        If System.Math.Abs(txmin - txmax) < 0.00002 Then
            txmin = txmin - dummy
            txmax = txmax + dummy
        End If
        If System.Math.Abs(tymin - tymax) < 0.00002 Then
            tymin = tymin - dummy
            tymax = tymax + dummy
        End If
        If System.Math.Abs(tzmin - tzmax) < 0.00002 Then
            tzmin = tzmin - dummy
            tzmax = tzmax + dummy
        End If
    End Sub
    ''' <summary>
    ''' Returns two copies of the object, shifted to either side by OffsetDistance. Both start as
    ''' full copies of thisobject, so any field a branch does not set keeps the source value. Kinds
    ''' other than 1, 2, 3 and 7 come back unchanged.
    ''' </summary>
    Public Sub OffsetObject(ByVal thisobject As ObjectType, ByVal OffsetDistance As Single, ByRef InsideObject As ObjectType, ByRef OutsideObject As ObjectType)
        'Purpose-      offset object by a distance/radius
        If onerrflag Then On Error Resume Next
        Dim x_ As Single 'direction vector
        Dim y_ As Single 'direction vector
        Dim WorkObject As ObjectType
        WorkObject = thisobject
        OutsideObject = thisobject
        InsideObject = thisobject
        Dim dummyx As Single
        Dim dummyy As Single
        Dim dummyr As Single
        Dim dummycx As Single
        Dim dummycy As Single
        Dim dummyzx As Single
        Dim dummyzy As Single
        Dim dummycircle As ObjectType 'temp dummy circle
        Dim dummyR1 As Single
        Dim dummyR2 As Single
        Dim spiralradius As Single
        Select Case WorkObject.kc
            Case 1, 7
                LineOffset(WorkObject, InsideObject, OutsideObject, OffsetDistance)
            Case 2
                ' Arcs keep their centre and angles; only the radius and endpoints change. Radius
                ' 5 with distance 1 gives 6 outside and 4 inside. The inner radius is floored at
                ' 0.0001, so distance 6 yields 0.0001 rather than a negative radius.
                dummyr = WorkObject.radius + OffsetDistance
                CalcCircleCoords(WorkObject.x3, WorkObject.y3, dummyr, WorkObject.betapc, dummyx, dummyy)
                OutsideObject.radius = dummyr
                OutsideObject.x1 = dummyx
                OutsideObject.y1 = dummyy
                CalcCircleCoords(WorkObject.x3, WorkObject.y3, dummyr, WorkObject.betapt, dummycx, dummycy)
                OutsideObject.x2 = dummycx
                OutsideObject.y2 = dummycy
                dummyr = WorkObject.radius - OffsetDistance
                If dummyr < 0.0001 Then dummyr = 0.0001
                CalcCircleCoords(WorkObject.x3, WorkObject.y3, dummyr, WorkObject.betapc, dummyx, dummyy)
                InsideObject.radius = dummyr
                InsideObject.x1 = dummyx
                InsideObject.y1 = dummyy
                CalcCircleCoords(WorkObject.x3, WorkObject.y3, dummyr, WorkObject.betapt, dummycx, dummycy)
                InsideObject.x2 = dummycx
                InsideObject.y2 = dummycy
            Case 3
                Dim fsa As Single
                Dim savedcursorx As Single = CursorX
                Dim savedcursory As Single = CursorY
                ' CalcSpiralRadius yields dummyx,dummyy, which serve below as the centre of the
                ' fitting circle. spiralradius is |x3 / (2·y3)|, the inverse of how CalcSpiralTS
                ' derives y3 from a fixed radius: x3 100 and y3 0.25 give 200. fsa is the angle
                ' from that centre to x1,y1, found by CalcCircleAngle.
                CalcSpiralRadius(WorkObject.x1, WorkObject.y1, WorkObject.x3, WorkObject.y3, WorkObject.z3, dummyx, dummyy)
                spiralradius = Abs(WorkObject.x3 / (2 * WorkObject.y3))
                CalcCircleAngle(WorkObject.x1, WorkObject.y1, dummyx, dummyy, fsa)
                ' The straight end is modelled as a line from x2,y2 running 10 units along bearing
                ' z3 (sine for x, cosine for y, measured from +y), so that LineOffset can shift it
                ' to both sides.
                WorkObject.x1 = WorkObject.x2
                WorkObject.y1 = WorkObject.y2
                x_ = CSng(10 * Sin(WorkObject.z3))
                y_ = CSng(10 * Cos(WorkObject.z3))
                WorkObject.x2 = WorkObject.x1 + x_ 'adapt x,y for the calculation
                WorkObject.y2 = WorkObject.y1 + y_
                LineOffset(WorkObject, InsideObject, OutsideObject, OffsetDistance)
                ' For y3 ≥ 0, TOMSWAP is applied to each endpoint coordinate of the two results,
                ' which ties inside and outside to the sign of y3 rather than to the line's left
                ' and right sides.
                If WorkObject.y3 >= 0 Then
                    TOMSWAP(OutsideObject.x1, InsideObject.x1)
                    TOMSWAP(OutsideObject.y1, InsideObject.y1)
                    TOMSWAP(OutsideObject.x2, InsideObject.x2)
                    TOMSWAP(OutsideObject.y2, InsideObject.y2)
                End If
                'create a dummy circle and fit the spiral to it
                dummyR2 = spiralradius + OffsetDistance
                ' The outside spiral is fitted to a concentric circle of radius spiralradius +
                ' OffsetDistance, ending at angle fsa on it. CursorX/CursorY are set to the offset
                ' tangent point before the call, and the saved values are restored at the end so
                ' callers see them unchanged.
                dummyzx = CSng(dummyR2 * Cos(fsa) + dummyx)
                dummyzy = CSng(dummyR2 * Sin(fsa) + dummyy)
                CursorX = OutsideObject.x1
                CursorY = OutsideObject.y1
                dummycircle.kc = 2
                dummycircle.radius = dummyR2
                dummycircle.x3 = dummyx
                dummycircle.y3 = dummyy
                CalcSpiralFitSC(dummycircle, dummyzx, dummyzy, OutsideObject, 0, OutsideObject)
                ' After the fit, the start point is placed on the offset circle at angle fsa.
                OutsideObject.x1 = dummyzx
                OutsideObject.y1 = dummyzy
                ' The inside spiral repeats this with radius spiralradius − OffsetDistance,
                ' reusing dummycircle. No lower bound is applied to this radius.
                dummyR1 = spiralradius - OffsetDistance
                dummycircle.radius = dummyR1
                dummyzx = CSng(dummyR1 * Cos(fsa) + dummyx)
                dummyzy = CSng(dummyR1 * Sin(fsa) + dummyy)
                CursorX = InsideObject.x1
                CursorY = InsideObject.y1
                CalcSpiralFitSC(dummycircle, dummyzx, dummyzy, InsideObject, 0, InsideObject)
                InsideObject.x1 = dummyzx
                InsideObject.y1 = dummyzy
                CursorX = savedcursorx
                CursorY = savedcursory
        End Select
    End Sub
    ''' <summary>
    ''' Shifts the segment perpendicular to its x/y direction by OffsetDistance. Outside takes the
    ''' side reached by rotating the direction from point 1 to point 2 by +90°, and Inside takes the
    ''' other side. z values are copied and no other field is written. Example: (0,0)–(10,0) with
    ''' distance 2 gives factor 0.2, outside at y = 2 and inside at y = −2.
    ''' </summary>
    Public Sub LineOffset(ByVal OffsetObject As ObjectType, ByRef InsideObject As ObjectType, ByRef OutsideObject As ObjectType, ByVal OffsetDistance As Single)
        'Purpose-       returns Inside and Outside OffsetObject
        If onerrflag Then On Error Resume Next
        Dim linelength As Double
        Dim factor As Double
        Dim sx As Double
        Dim sy As Double
        sx = OffsetObject.x2 - OffsetObject.x1
        sy = OffsetObject.y2 - OffsetObject.y1
        ' A zero-length segment is given the direction (0, OffsetDistance), so factor becomes ±1
        ' and the points move sideways in x by |OffsetDistance|. With distance 2, outside moves to
        ' x − 2 and inside to x + 2.
        If Abs(sx) + Abs(sy) < 0.00001 Then sx = 0 : sy = OffsetDistance
        linelength = Sqrt(sx * sx + sy * sy)
        ' The floor keeps the division finite when the distance is also 0. In that case factor is
        ' 0 and both results equal the input points.
        If linelength < 0.00001 Then linelength = 0.00001
        factor = OffsetDistance / linelength
        OutsideObject.x1 = CSng(OffsetObject.x1 - factor * sy)
        OutsideObject.y1 = CSng(OffsetObject.y1 + factor * sx)
        OutsideObject.z1 = OffsetObject.z1
        OutsideObject.x2 = CSng(OffsetObject.x2 - factor * sy)
        OutsideObject.y2 = CSng(OffsetObject.y2 + factor * sx)
        OutsideObject.z2 = OffsetObject.z2
        InsideObject.x1 = CSng(OffsetObject.x1 + factor * sy)
        InsideObject.y1 = CSng(OffsetObject.y1 - factor * sx)
        InsideObject.z1 = OffsetObject.z1
        InsideObject.x2 = CSng(OffsetObject.x2 + factor * sy)
        InsideObject.y2 = CSng(OffsetObject.y2 - factor * sx)
        InsideObject.z2 = OffsetObject.z2
    End Sub
    ''' <summary>
    ''' Returns the bearing from point 1 to point 2 as atan(dx/dy), measured from +y towards +x and
    ''' kept in [0, 2π). Whether π is added depends on the quadrant and on where sgx1 lies relative
    ''' to the global foundpointx, so callers set foundpointx first. Example with foundpointx 1:
    ''' (0,0)→(1,1) gives π/4, and (0,0)→(1,−1) gives atan(−1)+π = 3π/4.
    ''' </summary>
    Public Sub CalcSpiralGamma(ByVal sgx1 As Single, ByVal sgy1 As Single, ByVal sgx2 As Single, ByVal sgy2 As Single, ByRef sgamma As Single)
        'Purpose-       calculate gamma
        If onerrflag Then On Error Resume Next
        Dim sindx As Single
        Dim sindy As Single
        Dim dummy As Single
        sindx = CSng(CheckZero(sgx2 - sgx1))
        sindy = CSng(CheckZero(sgy2 - sgy1))
        If sgx2 >= sgx1 And sgy2 >= sgy1 Then
            If Sign(sindx / sindy) < 0 Then
                If sgx1 >= foundpointx Then dummy = 0 Else dummy = 3.1415927!
            Else
                If sgx1 >= foundpointx Then dummy = 3.1415927! Else dummy = 0
            End If
        ElseIf Sign(sindx / sindy) < 0 Then
            If sgx1 <= foundpointx Then
                If sgx1 < sgx2 Then
                    If sgx1 = foundpointx Then dummy = 0 Else dummy = 3.1415927!
                Else
                    If sgx1 = foundpointx Then dummy = 3.1415927! Else dummy = 0
                End If
            Else
                dummy = 0
            End If
        Else
            If sgx1 <= foundpointx Then dummy = 0 Else dummy = 3.1415927!
        End If
        sgamma = CSng(Atan(sindx / sindy) + dummy)
        ' Folding by whole turns keeps the result in [0, 2π) whichever correction was added.
        Do While sgamma >= 6.2831855!
            sgamma = sgamma - 6.2831855!
        Loop
        Do While sgamma < 0
            sgamma = sgamma + 6.2831855!
        Loop
    End Sub
    ''' <summary>
    ''' Fits a spiral that leaves the tangent point STan1, in the direction towards STan2, and heads
    ''' for the cursor. It tries four variants (± curvature sign, with and without an extra half
    ''' turn) and keeps the one whose computed end lies nearest the cursor. It stores the chord in
    ''' x3, the signed angle parameter in y3, the direction in z3, the start in x1,y1,z1 and the end
    ''' in x2,y2,z2.
    ''' </summary>
    Public Sub CalcSpiralSC(ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal STanX1 As Single, ByVal STanY1 As Single, ByVal STanZ1 As Single, ByVal STanX2 As Single, ByVal STanY2 As Single, ByVal STanZ2 As Single, ByRef NewSpiral As ObjectType)
        'Purpose-      calculate best fit spiral from start curve to points cursorx,y
        If onerrflag Then On Error Resume Next
        Dim ObjectLength As Single
        Dim dummyx As Single
        Dim dummyy As Single
        Dim dummyr As Single
        Dim foundradius As Single
        Dim thisradius As Single
        Dim i As Integer
        Dim foundcase As Integer
        Dim foundsign As Integer
        Dim extrabeta As Single
        Dim planlength As Single
        Dim tanlength As Single
        Dim tanbeta As Single
        Dim restbeta As Single
        Dim cursordist As Single
        Dim spiralx As Single
        Dim spiraly As Single
        Dim spiralbeta As Single
        Dim foundgamma As Single
        Dim bestdist As Single
        Dim endx As Single
        Dim endy As Single
        Dim errx As Single
        Dim erry As Single
        Dim dist As Single
        Dim distx As Single
        Dim disty As Single
        Dim foundbeta As Single
        Dim distq As Single
        Dim skiplength As Single
        With NewSpiral
            dist = CSng(System.Math.Abs(STanX1 - STanX2))
            distx = CSng(System.Math.Abs(STanY1 - STanY2))
            disty = CSng(System.Math.Abs(STanZ1 - STanZ2))
            ' skiplength is the grade between the tangent points. It is never negative here, being
            ' the absolute height difference over the plan distance; its sign is chosen later from
            ' the winning case. Example: a rise of 2 over 100 of plan gives 0.02.
            planlength = CSng(Sqrt(dist * dist + distx * distx))
            skiplength = disty / planlength 'slope to give the end height
            dist = CSng(System.Math.Abs(STanX1 - STanX2))
            distx = CSng(System.Math.Abs(STanY1 - STanY2))
            tanlength = CSng(CheckZero(Sqrt(dist * dist + distx * distx)))
            ' tanbeta is the tangent's angle from the y axis, folded into 0..π/2, and restbeta is
            ' its complement. Both feed each candidate's direction below.
            tanbeta = CSng(Abs(Asin(dist / tanlength)))
            restbeta = 1.5707964! - tanbeta
            spiralx = STanX1 - thisCursorX
            spiraly = STanY1 - thisCursorY
            ' foundradius is an angle parameter: the chord to the cursor divided by twice the
            ' tangent length, capped at π/2. Example: chord 50 and tangent length 100 give 0.25.
            cursordist = CSng(Sqrt(CheckZero(spiralx * spiralx + spiraly * spiraly)))
            foundradius = cursordist / (2 * tanlength)
            If foundradius > 1.5707964! Then foundradius = 1.5707964!
            ' These are the leading terms of the standard clothoid series, y ≈ L(τ/3 − τ³/42) and
            ' x ≈ L(1 − τ²/10 + τ⁴/216). With L 50 and τ 0.25 they give about 4.148 and 49.687, so
            ' foundbeta ≈ 0.083.
            ObjectLength = cursordist * (foundradius / 3 - foundradius * foundradius * foundradius / 42)
            dummyr = foundradius * foundradius / 10 + foundradius * foundradius * foundradius * foundradius / 216
            dist = cursordist * (1 - dummyr)
            distq = CSng(CheckZero(Sqrt(ObjectLength * ObjectLength + dist * dist)))
            foundbeta = CSng(Asin(ObjectLength / distq))
            distx = tanbeta - foundbeta
            spiraly = CSng(Sin(distx) * distq)
            spiralx = CSng(Cos(distx) * distq)
            ' foundpointx/foundpointy must hold STan2 before CalcSpiralGamma runs, because its
            ' quadrant choice reads foundpointx. foundgamma is then the tangent bearing from STan1
            ' to STan2.
            foundpointx = STanX2
            foundpointy = STanY2
            CalcSpiralGamma(STanX1, STanY1, STanX2, STanY2, foundgamma)
            dummyx = STanX1
            dummyy = STanY1
            bestdist = 9999999.0!
            ' Each candidate passes the chord, the signed parameter and the direction to
            ' CalcSpiralPoint from the origin. Its end is STan1 minus that result, and the squared
            ' miss to the cursor is compared. Only a strictly smaller miss replaces the best, so
            ' on a tie the lower case number wins.
            For i = 1 To 4
                Select Case i
                    Case 1 : thisradius = -foundradius : foundsign = -1 : extrabeta = 0
                    Case 2 : thisradius = foundradius : foundsign = 1 : extrabeta = 0
                    Case 3 : thisradius = -foundradius : foundsign = -1 : extrabeta = 3.1415927!
                    Case 4 : thisradius = foundradius : foundsign = 1 : extrabeta = 3.1415927!
                End Select
                spiralbeta = foundgamma + foundsign * (foundradius + restbeta + tanbeta) + extrabeta
                CalcSpiralPoint(0, 0, cursordist, thisradius, spiralbeta, thisradius, spiralx, spiraly)
                endx = STanX1 - spiralx
                endy = STanY1 - spiraly
                errx = CSng(CheckZero(thisCursorX - endx))
                erry = CSng(CheckZero(thisCursorY - endy))
                dummyr = errx * errx + erry * erry
                If dummyr < bestdist Then
                    bestdist = dummyr
                    foundcase = i
                End If
            Next i
            ' The winning case is rebuilt. Cases 2 and 3 negate skiplength, so the end height
            ' falls rather than rises over the same grade.
            Select Case foundcase
                Case 1 : thisradius = -foundradius : foundsign = -1 : extrabeta = 0
                Case 2 : thisradius = foundradius : foundsign = 1 : extrabeta = 0 : skiplength = -skiplength
                Case 3 : thisradius = -foundradius : foundsign = -1 : extrabeta = 3.1415927! : skiplength = -skiplength
                Case 4 : thisradius = foundradius : foundsign = 1 : extrabeta = 3.1415927!
            End Select
            spiralbeta = foundgamma + foundsign * (foundradius + restbeta + tanbeta) + extrabeta
            foundradius = thisradius
            CalcSpiralPoint(0, 0, cursordist, foundradius, spiralbeta, foundradius, spiralx, spiraly)
            endx = STanX1 - spiralx
            endy = STanY1 - spiraly
            ' z3 is brought into [0, 2π) before it is stored.
            Do While spiralbeta >= 6.2831855!
                spiralbeta = spiralbeta - 6.2831855!
            Loop
            Do While spiralbeta < 0
                spiralbeta = spiralbeta + 6.2831855!
            Loop
            ' x3 holds the straight chord to the cursor, and the end height is z1 plus grade × x3;
            ' for example, 0.02 × 50 gives ±1.
            .x3 = cursordist
            .y3 = foundradius
            .z3 = spiralbeta
            .x1 = dummyx 'store the start coords
            .y1 = dummyy
            .x2 = endx
            .y2 = endy
            .z1 = STanZ1 'store the start height
            .z2 = STanZ1 + (skiplength * cursordist)
        End With
    End Sub
    ''' <summary>
    ''' Fits a spiral that starts near the cursor and ends at the tangent point STan1 of the
    ''' following curve. Unlike CalcSpiralSC, the end x2,y2,z2 is STan1 and the start x1,y1 is
    ''' computed. The tangent is first turned to face the cursor, the spiral parameter comes from
    ''' the angle between tangent and chord, and fixed length or radius settings in SetDimension can
    ''' override the fit.
    ''' </summary>
    Public Sub CalcSpiralTS(ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal STanX1 As Single, ByVal STanY1 As Single, ByVal STanZ1 As Single, ByVal STanX2 As Single, ByVal STanY2 As Single, ByVal STanZ2 As Single, ByRef NewSpiral As ObjectType)
        'Purpose-      calculate best fit spiral from points cursorx,y to end curve
        If onerrflag Then On Error Resume Next
        Dim dist As Single
        Dim distx As Single
        Dim disty As Single
        Dim distq As Single
        Dim gamma As Single
        Dim foundbeta As Single
        Dim cospart As Single
        Dim sinpart As Single
        Dim skipheight As Single
        dist = CSng(System.Math.Abs(STanX1 - STanX2))
        distx = CSng(System.Math.Abs(STanY1 - STanY2))
        ' disty keeps its sign here, so skipheight carries the tangent's own slope from STan1
        ' towards STan2.
        disty = CSng(STanZ1 - STanZ2)
        distq = CSng(Sqrt(dist * dist + distx * distx))
        skipheight = disty / distq
        ' The tangent's dominant axis decides the test. If the cursor lies on the far side of
        ' STan1 from STan2 along that axis, STan2 is mirrored through STan1 (both offsets
        ' reversed) so the tangent points at the cursor; otherwise only skipheight flips sign.
        ' Example: STan1 (0,0), STan2 (10,2) and cursor (−5,1) give STan2 (−10,−2).
        If dist > distx Then
            If STanX1 < STanX2 Then
                If STanX1 > thisCursorX Then
                    If STanY1 > STanY2 Then
                        STanX2 = STanX1 - dist
                        STanY2 = STanY1 + distx
                    Else
                        STanX2 = STanX1 - dist
                        STanY2 = STanY1 - distx
                    End If
                Else
                    skipheight = -skipheight
                End If
            Else
                If STanX1 < thisCursorX Then
                    If STanY1 > STanY2 Then
                        STanX2 = STanX1 + dist
                        STanY2 = STanY1 + distx
                    Else
                        STanX2 = STanX1 + dist
                        STanY2 = STanY1 - distx
                    End If
                Else
                    skipheight = -skipheight
                End If
            End If
        Else
            If STanY1 < STanY2 Then
                If STanY1 > thisCursorY Then
                    If STanX1 >= STanX2 Then
                        STanX2 = STanX1 + dist
                        STanY2 = STanY1 - distx
                    Else
                        STanX2 = STanX1 - dist
                        STanY2 = STanY1 - distx
                    End If
                Else
                    skipheight = -skipheight
                End If
            Else
                If STanY1 < thisCursorY Then
                    If STanX1 >= STanX2 Then
                        STanX2 = STanX1 + dist
                        STanY2 = STanY1 + distx
                    Else
                        STanX2 = STanX1 - dist
                        STanY2 = STanY1 + distx
                    End If
                Else
                    skipheight = -skipheight
                End If
            End If
        End If
        ' Both bearings are computed with foundpointx set to the adjusted STan2. z3 gets the
        ' tangent bearing and gamma the bearing to the cursor, so foundbeta is how far the chord
        ' turns away from the tangent.
        foundpointx = STanX2
        foundpointy = STanY2
        CalcSpiralGamma(STanX1, STanY1, STanX2, STanY2, NewSpiral.z3)
        CalcSpiralGamma(STanX1, STanY1, thisCursorX, thisCursorY, gamma)
        foundbeta = gamma - NewSpiral.z3
        ' A tangent within 0.001 of vertical, with the cursor above STan1, gets bearing 0.
        ' foundbeta was already taken from the earlier bearing.
        If Abs(STanX1 - STanX2) < 0.001 And thisCursorY > STanY1 Then
            NewSpiral.z3 = 0
        End If
        dist = CSng(STanX1 - thisCursorX)
        distx = CSng(STanY1 - thisCursorY)
        ' The chord length becomes the spiral length, and y3 = −atan(3·tan foundbeta), computed
        ' from the sine and cosine parts. Example: foundbeta 0.1 gives tan 0.1003, times 3 is
        ' 0.301, so y3 ≈ −0.292.
        NewSpiral.x3 = CSng(Sqrt(dist * dist + distx * distx))
        sinpart = CSng(CheckZero(NewSpiral.x3 * Sin(foundbeta)))
        cospart = CSng(CheckZero(NewSpiral.x3 * Cos(foundbeta)))
        NewSpiral.y3 = -CSng(Atan(3 * (sinpart / cospart)))
        ' A fixed length replaces x3. A fixed radius R sets |y3| = x3/(2R) while keeping the
        ' fitted sign; for example, 60 and 200 give 0.15. The clamp after these overrides keeps
        ' |y3| ≤ π/2.
        If SetDimension.SpiralLength.OnOff Then
            NewSpiral.x3 = SetDimension.SpiralLength.Value
        End If
        If SetDimension.SpiralRadius.OnOff Then
            NewSpiral.y3 = CSng(Sign(NewSpiral.y3) * NewSpiral.x3 / CheckZero(2 * SetDimension.SpiralRadius.Value))
        End If
        If Abs(NewSpiral.y3) > 1.5707964! Then NewSpiral.y3 = 1.5707964! * Sign(NewSpiral.y3)
        With NewSpiral
            ' The start comes from CalcSpiralPoint at STan1 with length x3, parameter y3 and
            ' direction z3, so with a fixed length it need not land on the cursor. The start
            ' height is STanZ1 + skipheight × x3.
            .x2 = STanX1 'store the start coords
            .y2 = STanY1
            CalcSpiralPoint(STanX1, STanY1, .x3, .y3, .z3, .y3, .x1, .y1)
            .z2 = STanZ1 'store the start height
            .z1 = STanZ1 + (skipheight * .x3)
        End With
    End Sub
    ''' <summary>
    ''' Looks up the outline in the global symbols table, where entry 0's X holds the point count.
    ''' It copies that count to thisSymbolCoords(0).X and fills elements 1..count, so the caller's
    ''' array must already hold count+1 elements.
    ''' </summary>
    Public Sub CalcSymbolCoords(ByVal ThisSymbolType As Integer, ByVal pointx As Single, ByVal pointy As Single, ByVal symbolSize As Single, ByVal thisrotation As Single, ByVal ThisDirection As Single, ByRef thisSymbolCoords() As System.Drawing.PointF)
        'Purpose-       calculate points of symbol
        'ThisSymbolCoords(0) is the amount of points of the symbol
        If onerrflag Then On Error Resume Next
        Dim pointindex As Integer
        Dim scalez As Single
        Dim scale As Single
        Dim sxx As Single
        Dim sx2 As Single
        Dim sy2 As Single
        Dim sz2 As Single
        Dim saux As Single
        Dim sy1 As Single
        Dim dummysym As ObjectType
        thisSymbolCoords(0).X = symbols(ThisSymbolType, 0).X
        For pointindex = 1 To CInt(symbols(ThisSymbolType, 0).X)
            scale = symbolSize
            sy1 = scale
            scalez = scale
            saux = 0
            sz2 = 0
            sx2 = 0
            sxx = 0
            sy2 = 0
            dummysym.x1 = symbols(ThisSymbolType, pointindex).X
            dummysym.y1 = symbols(ThisSymbolType, pointindex).Y
            dummysym.kc = 4
            ' Each table point goes through CalcMatrix twice, first mode 1 with the
            ' symbolSize-based arguments and then mode 3 with thisrotation, before the placement
            ' point is added.
            CalcMatrix(dummysym, 1, 0, scale, saux, sz2, sy1, sx2, sxx, scalez, sy2)
            CalcMatrix(dummysym, 3, thisrotation, 0, 0, 0, 0, 0, 0, 0, 0)
            ' The placement pointx,pointy is added only after both CalcMatrix calls, so those
            ' calls work on the table coordinates alone.
            thisSymbolCoords(pointindex).X = dummysym.x1 + pointx
            thisSymbolCoords(pointindex).Y = dummysym.y1 + pointy
        Next pointindex
    End Sub
End Module
