' Drag handlers that update drawing objects in place as a handle is dragged, plus a lock check and
' a rotation-point finder. DragFreehand reads the handle number (PicDragged) and cursor position
' (dragoverx, dragovery) and rewrites the points of thisDragData.dragobject. For a figure group it
' hands off to FigureGroupSize, which scales or shifts every member, then saves the figure and its
' members and resizes child pictures with the same factor. CheckLocked asks the user before
' unlocking and reports a cancel through exitflag2. MakeFigureRotationPoint picks a point from an
' object, recursing through figure rows, and leaves it in the grotate globals that its next call
' reads back.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Module Commands_A_D
    ''' <summary>
    ''' Works on the caller's DragDataType (ByRef). PicDragged picks the action: 20 and 21 usually
    ''' move an endpoint, 26 moves the whole object, and higher numbers are kind-specific. The empty
    ''' Case 22–25 branches accept those handle numbers but leave the object unchanged.
    ''' </summary>
    Public Sub DragFreehand(ByRef thisDragData As DragDataType)
        'resizes freehand objects in "drawfigures"
        '02/10/2013
        Dim AMatrix As Single
        Dim BMatrix As Single
        Dim CMatrix As Single
        Dim DMatrix As Single
        Dim EMatrix As Single
        Dim FMatrix As Single
        Dim spirx As Single
        Dim spiry As Single
        Dim spirz As Single
        Dim spirr As Single
        Dim spircx As Single
        Dim spircy As Single
        Dim spirs As Single
        Dim lastcx As Single
        Dim lasttx As Single
        'spiral drag
        Dim spirdeltax As Single
        Dim spirdeltay As Single
        Dim spirhandledz As Single
        Dim spirhandledy As Single
        Dim scale3d As Single
        Dim tx As Single
        Dim ty As Single
        Dim tz As Single
        Dim ox As Single
        Dim oy As Single
        Dim cj As Integer
        Dim ctemp As Integer
        Dim GroupTemp As GroupType
        Dim drawthisObject As ObjectType
        'text drag
        Dim ttextobjectwidth As Single
        Dim ttextobjectheight As Single
        'size group
        Dim figureweight As Single
        Dim groupsizex As Single
        Dim groupsizey As Single
        Dim groupfirstx As Single
        Dim grouplastx As Single
        Dim groupdxscale As Single
        Dim groupdyscale As Single
        Dim groupsizecx As Single
        Dim groupsizecy As Single
        Dim diffsizecx As Single
        Dim diffsizecy As Single
        Dim fontscale As Single
        ' Branches on kc. The case labels carry their own comments, and any kc value not listed
        ' here falls through with no change.
        Select Case thisDragData.dragobject.kc
            Case 1 'line
                Select Case thisDragData.PicDragged
                    Case 20    'start point
                        thisDragData.dragobject.x1 = thisDragData.dragoverx
                        thisDragData.dragobject.y1 = thisDragData.dragovery
                    Case 21    'end point
                        thisDragData.dragobject.x2 = thisDragData.dragoverx
                        thisDragData.dragobject.y2 = thisDragData.dragovery
                    Case 26    'move line
                        ' Half of the line's vector is kept so that length and direction are
                        ' unchanged while the midpoint lands on the cursor. Example: x1=0, x2=10
                        ' and cursor x=20 give spirdeltax=5, so x1=15 and x2=25.
                        spirdeltax = (thisDragData.dragobject.x2 - thisDragData.dragobject.x1) / 2
                        spirdeltay = (thisDragData.dragobject.y2 - thisDragData.dragobject.y1) / 2
                        thisDragData.dragobject.x1 = thisDragData.dragoverx - spirdeltax
                        thisDragData.dragobject.y1 = thisDragData.dragovery - spirdeltay
                        thisDragData.dragobject.x2 = thisDragData.dragoverx + spirdeltax
                        thisDragData.dragobject.y2 = thisDragData.dragovery + spirdeltay
                    Case 22
                    Case 23
                    Case 24
                    Case 25
                End Select
            Case 2 'arc
                Select Case thisDragData.PicDragged
                    Case 20    'start point - move center
                        ' CircFromPoints gets the current start point, the cursor and
                        ' DragObjectRow, and returns a center (spircx, spircy) and radius spirr in
                        ' its output arguments. The cursor's angle about that center goes into
                        ' betapc, and the start point is then rebuilt on the new circle at that
                        ' angle.
                        Call CircFromPoints(thisDragData.dragobject.x1, thisDragData.dragobject.y1, thisDragData.dragoverx, thisDragData.dragovery, DragObjectRow, spirx, spiry, spircx, spircy, spirr)
                        Call CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, spircx, spircy, thisDragData.dragobject.betapc)
                        Call CalcCircleCoords(spircx, spircy, spirr, thisDragData.dragobject.betapc, thisDragData.dragobject.x1, thisDragData.dragobject.y1)
                        ' Storing the new radius and center in radius, x3 and y3 is what handles
                        ' 26 and 27 read later, so these three must stay in step with the
                        ' endpoints.
                        thisDragData.dragobject.radius = spirr
                        thisDragData.dragobject.x3 = spircx
                        thisDragData.dragobject.y3 = spircy
                    Case 21    'end point - move center
                        ' Mirror of handle 20 for the end point, writing betapt and x2, y2 instead
                        ' of betapc and x1, y1.
                        Call CircFromPoints(thisDragData.dragobject.x2, thisDragData.dragobject.y2, thisDragData.dragoverx, thisDragData.dragovery, DragObjectRow, spirx, spiry, spircx, spircy, spirr)
                        Call CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, spircx, spircy, thisDragData.dragobject.betapt)
                        Call CalcCircleCoords(spircx, spircy, spirr, thisDragData.dragobject.betapt, thisDragData.dragobject.x2, thisDragData.dragobject.y2)
                        thisDragData.dragobject.radius = spirr
                        thisDragData.dragobject.x3 = spircx
                        thisDragData.dragobject.y3 = spircy
                    Case 26    'move arc
                        ' Takes an angle halfway between betapc and betapt, adding TWOPI to betapt
                        ' first when betapc is the smaller one. Example: betapc=5 and betapt=1
                        ' give tx=1 and ty=3. With betapc=1 and betapt=2, tx=2+TWOPI≈8.28 and
                        ' ty≈4.64.
                        If thisDragData.dragobject.betapc < thisDragData.dragobject.betapt Then
                            tx = thisDragData.dragobject.betapt + TWOPI
                        Else
                            tx = thisDragData.dragobject.betapt
                        End If
                        ty = (tx + thisDragData.dragobject.betapc) / 2
                        ' Wraps the averaged angle back into the 0..TWOPI range so Cos and Sin act
                        ' on a normalized value.
                        If ty > TWOPI Then ty = ty - TWOPI
                        ' The offset from the arc point at angle ty to the cursor is added to both
                        ' endpoints and the center. The whole arc translates rigidly and that arc
                        ' point ends up under the cursor.
                        spirdeltax = thisDragData.dragoverx - (thisDragData.dragobject.x3 + (thisDragData.dragobject.radius * Cos(ty)))
                        spirdeltay = thisDragData.dragovery - (thisDragData.dragobject.y3 + (thisDragData.dragobject.radius * Sin(ty)))
                        thisDragData.dragobject.x1 = thisDragData.dragobject.x1 + spirdeltax
                        thisDragData.dragobject.y1 = thisDragData.dragobject.y1 + spirdeltay
                        thisDragData.dragobject.x2 = thisDragData.dragobject.x2 + spirdeltax
                        thisDragData.dragobject.y2 = thisDragData.dragobject.y2 + spirdeltay
                        thisDragData.dragobject.x3 = thisDragData.dragobject.x3 + spirdeltax
                        thisDragData.dragobject.y3 = thisDragData.dragobject.y3 + spirdeltay
                    Case 27    'change diameter
                        ' The new radius is the distance from center (x3, y3) to the cursor.
                        ' Example: center (0,0) and cursor (3,4) give radius 5. When the cursor
                        ' sits exactly on the center nothing changes, so the radius cannot
                        ' collapse to zero here.
                        spirdeltax = thisDragData.dragoverx - thisDragData.dragobject.x3
                        spirdeltay = thisDragData.dragovery - thisDragData.dragobject.y3
                        If spirdeltax <> 0 Or spirdeltay <> 0 Then
                            thisDragData.dragobject.radius = Sqrt(CheckZero(spirdeltax * spirdeltax + spirdeltay * spirdeltay))
                            ' Endpoint angles are measured from the current endpoints before they
                            ' move. Each endpoint is then pushed along its own angle to the new
                            ' radius, so the arc's sweep stays the same while its size changes.
                            Call CalcCircleAngle(thisDragData.dragobject.x1, thisDragData.dragobject.y1, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.betapc)
                            Call CalcCircleAngle(thisDragData.dragobject.x2, thisDragData.dragobject.y2, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.betapt)
                            thisDragData.dragobject.x1 = thisDragData.dragobject.radius * Cos(thisDragData.dragobject.betapc) + thisDragData.dragobject.x3
                            thisDragData.dragobject.y1 = thisDragData.dragobject.radius * Sin(thisDragData.dragobject.betapc) + thisDragData.dragobject.y3
                            thisDragData.dragobject.x2 = thisDragData.dragobject.radius * Cos(thisDragData.dragobject.betapt) + thisDragData.dragobject.x3
                            thisDragData.dragobject.y2 = thisDragData.dragobject.radius * Sin(thisDragData.dragobject.betapt) + thisDragData.dragobject.y3
                        End If
                    Case 28    '3 point style drag of arc
                        ' The three-point drag is delegated entirely to Arc3Points, with the
                        ' object and the cursor position.
                        Call Arc3Points(thisDragData.dragobject, thisDragData.dragoverx, thisDragData.dragovery)
                    Case 22
                    Case 23
                    Case 24
                    Case 25
                End Select
            Case 3 'spiral
                Select Case thisDragData.PicDragged
                    Case 20    'start point - move second circle center
                        ' CursorX and CursorY are shared module-level values. They are set here
                        ' before being passed to CalcSpiralTS, so they also hold this cursor
                        ' position after the call.
                        CursorX = thisDragData.dragoverx
                        CursorY = thisDragData.dragovery
                        ' Starting point for CalcSpiralTS: x2, y2 offset by distance x3 at angle
                        ' z3. Sin is used for x and Cos for y, so angle 0 points along +y.
                        spirx = thisDragData.dragobject.x2 + (thisDragData.dragobject.x3 * Sin(thisDragData.dragobject.z3))     'initial - translated x, y, scale
                        spiry = thisDragData.dragobject.y2 + (thisDragData.dragobject.x3 * Cos(thisDragData.dragobject.z3))
                        spirz = 0
                        Call CalcSpiralTS(CursorX, CursorY, thisDragData.dragobject.x2, thisDragData.dragobject.y2, thisDragData.dragobject.z1, spirx, spiry, spirz, thisDragData.dragobject)
                    Case 21    'end point - alters radius of 1st circle
                        CursorX = thisDragData.dragoverx
                        CursorY = thisDragData.dragovery
                        spirx = thisDragData.dragobject.x1
                        spiry = thisDragData.dragobject.y1
                        spirz = 0
                        ' CalcSpiralRadius returns lastcx and lasttx from the first point, x3, y3
                        ' and z3. CalcSpiralSC then uses them with the cursor to update the
                        ' object.
                        Call CalcSpiralRadius(thisDragData.dragobject.x1, thisDragData.dragobject.y1, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.z3, lastcx, lasttx)
                        Call CalcSpiralSC(CursorX, CursorY, spirx, spiry, spirz, lastcx, lasttx, spirs, thisDragData.dragobject)
                        ' Clamps the magnitude of y3 to 1.5607963705062866 and keeps its sign.
                        ' Example: y3=-2 becomes -1.5607963705062866, while 1.2 stays as it is.
                        If Abs(thisDragData.dragobject.y3) > 1.5607963705062866 Then thisDragData.dragobject.y3 = Sign(thisDragData.dragobject.y3) * 1.5607963705062866
                    Case 26    'move spiral
                        ' The offset from x2, y2 to the cursor is subtracted from both point
                        ' pairs, so x2, y2 lands on the cursor. x3, y3 and z3 are not translated.
                        spirhandledz = thisDragData.dragobject.x2 - thisDragData.dragoverx
                        spirhandledy = thisDragData.dragobject.y2 - thisDragData.dragovery
                        thisDragData.dragobject.x1 = thisDragData.dragobject.x1 - spirhandledz
                        thisDragData.dragobject.y1 = thisDragData.dragobject.y1 - spirhandledy
                        thisDragData.dragobject.x2 = thisDragData.dragobject.x2 - spirhandledz
                        thisDragData.dragobject.y2 = thisDragData.dragobject.y2 - spirhandledy
                    Case 22
                    Case 23
                    Case 24
                    Case 25
                End Select
            Case 4 'Text
                ' Text branches on FillStyle, not only on the handle. Values 0 and 1 move anchor
                ' x1, y1 to the cursor whatever handle is dragged, 2 to 104 look at the handle,
                ' and any other value changes nothing.
                Select Case thisDragData.dragobject.FillStyle
                    Case 0, 1
                        thisDragData.dragobject.x1 = thisDragData.dragoverx
                        thisDragData.dragobject.y1 = thisDragData.dragovery
                    Case 2 To 104
                        Select Case thisDragData.PicDragged
                            Case 20    'top left
                                ' Radius is 0.7 times the distance from x1, y1 to the cursor,
                                ' clamped to the range CRScale/100 to CRScale*3. Example: with
                                ' CRScale=300, a distance of 2 gives 1.4, which is raised to 3,
                                ' and a distance of 10 gives 7, which is kept.
                                thisDragData.dragobject.radius = 0.7 * Sqrt((thisDragData.dragobject.x1 - thisDragData.dragoverx) ^ 2 + (thisDragData.dragobject.y1 - thisDragData.dragovery) ^ 2)
                                If thisDragData.dragobject.radius < Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100 Then thisDragData.dragobject.radius = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100
                                If thisDragData.dragobject.radius > Drawings(CurrentDrawingIndex).DrawScreen.CRScale * 3 Then thisDragData.dragobject.radius = Drawings(CurrentDrawingIndex).DrawScreen.CRScale * 3
                            Case 26
                                ' Shifts x1, y1 by the cursor's offset from the box corner (bx2,
                                ' by1), so that corner follows the cursor. Example: bx2=10 and
                                ' cursor x=12 give width -2, so x1 grows by 2.
                                ttextobjectwidth = thisDragData.dragobject.bx2 - thisDragData.dragoverx
                                ttextobjectheight = thisDragData.dragobject.by1 - thisDragData.dragovery
                                thisDragData.dragobject.x1 = thisDragData.dragobject.x1 - ttextobjectwidth
                                thisDragData.dragobject.y1 = thisDragData.dragobject.y1 - ttextobjectheight
                        End Select
                End Select
            Case 5 'Dimension Text
                Select Case thisDragData.PicDragged
                    Case 20    'change fontsize
                        ' Sizing is measured against fixedobject, not the current dragobject, so
                        ' repeated calls at one cursor position give the same size rather than
                        ' compounding. ox is the fixed box width, tx its height from by1 to y1, oy
                        ' and ty the cursor offsets from bx1 and y1, and tz the width/height
                        ' ratio.
                        ox = thisDragData.fixedobject.bx2 - thisDragData.fixedobject.bx1
                        oy = thisDragData.dragoverx - thisDragData.fixedobject.bx1
                        tx = thisDragData.fixedobject.y1 - thisDragData.fixedobject.by1
                        ty = thisDragData.fixedobject.y1 - thisDragData.dragovery
                        tz = Abs(ox / tx)
                        ' Uses whichever cursor offset is larger in proportion to the box.
                        ' Example: width 20 and height 10 give tz=2. With oy=30 and ty=12,
                        ' oy/tz=15 exceeds 12, so ty becomes 15.
                        If Abs(oy / tz) > Abs(ty) Then ty = oy / tz
                        ' The base size is the fixed font size, or CRScale/30 when that size is
                        ' zero or negative. The new size is the base plus the growth of ty over
                        ' the original height, clamped to CRScale/100 to CRScale*3 as text radius
                        ' is.
                        If thisDragData.fixedobject.FontSize > 0 Then
                            fontscale = thisDragData.fixedobject.FontSize
                        Else
                            fontscale = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 30
                        End If
                        thisDragData.dragobject.FontSize = fontscale + (ty - tx)
                        If thisDragData.dragobject.FontSize < Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100 Then thisDragData.dragobject.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100
                        If thisDragData.dragobject.FontSize > Drawings(CurrentDrawingIndex).DrawScreen.CRScale * 3 Then thisDragData.dragobject.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.CRScale * 3
                    Case 26    'move dimension
                        ' Same corner-follows-cursor move as for text, using bx2 and by1.
                        ttextobjectwidth = thisDragData.dragobject.bx2 - thisDragData.dragoverx
                        ttextobjectheight = thisDragData.dragobject.by1 - thisDragData.dragovery
                        thisDragData.dragobject.x1 = thisDragData.dragobject.x1 - ttextobjectwidth
                        thisDragData.dragobject.y1 = thisDragData.dragobject.y1 - ttextobjectheight
                    Case 21
                    Case 22
                    Case 23
                    Case 24
                    Case 25
                End Select
            Case 6 'Figure Group
                ' Group resizing runs only when dragflag is 4. The order matters: FigureGroupSize
                ' must fill GroupTemp and figureweight before the figure row and each member with
                ' kc above 0 are saved back to their own object numbers, and
                ' SizeFigureChildrenPics then reuses the same factor.
                If dragflag = 4 Then
                    GroupTemp = GetFigureGroup(CurrentDrawingIndex, thisDragData.DragObjectRow)
                    Call FigureGroupSize(thisDragData, CurrentDrawingIndex, thisDragData.DragObjectRow, GroupTemp, figureweight)
                    Call SaveObject(GroupTemp.Figure, 1, thisDragData.DragObjectRow, False, "", False, CurrentDrawingIndex)
                    For cj = 0 To GroupTemp.FigureObjects.Count - 1
                        drawthisObject = GroupTemp.FigureObjects.Item(cj)
                        ctemp = GroupTemp.FigureObjectObjectNumbers.Item(cj)
                        If drawthisObject.kc > 0 Then Call SaveObject(drawthisObject, 1, ctemp, False, "", False, CurrentDrawingIndex)
                    Next
                    Call SizeFigureChildrenPics(thisDragData.DragObjectRow, figureweight)
                End If
            Case 7 'Hatch
                Select Case thisDragData.PicDragged
                    Case 20
                        thisDragData.dragobject.x1 = thisDragData.dragoverx
                        thisDragData.dragobject.y1 = thisDragData.dragovery
                    Case 21
                        thisDragData.dragobject.x2 = thisDragData.dragoverx
                        thisDragData.dragobject.y2 = thisDragData.dragovery
                    Case 26
                        ' The move offset is taken from x3, y3 to the cursor and applied to all
                        ' three point pairs, so x3, y3 lands on the cursor. Handle 27 moves x3, y3
                        ' alone.
                        ttextobjectwidth = thisDragData.dragobject.x3 - thisDragData.dragoverx
                        ttextobjectheight = thisDragData.dragobject.y3 - thisDragData.dragovery
                        thisDragData.dragobject.x1 = thisDragData.dragobject.x1 - ttextobjectwidth
                        thisDragData.dragobject.y1 = thisDragData.dragobject.y1 - ttextobjectheight
                        thisDragData.dragobject.x2 = thisDragData.dragobject.x2 - ttextobjectwidth
                        thisDragData.dragobject.y2 = thisDragData.dragobject.y2 - ttextobjectheight
                        thisDragData.dragobject.x3 = thisDragData.dragobject.x3 - ttextobjectwidth
                        thisDragData.dragobject.y3 = thisDragData.dragobject.y3 - ttextobjectheight
                    Case 27
                        thisDragData.dragobject.x3 = thisDragData.dragoverx
                        thisDragData.dragobject.y3 = thisDragData.dragovery
                    Case 22
                    Case 23
                    Case 24
                    Case 25
                End Select
            Case 8
                ' For kind 8 the four stored points are (x1,y1), (x2,y2), (x3,y3) and
                ' (betapc,betapt). Each handle 20–23 takes one of them as the fixed point and
                ' pairs it with another. groupsize* is the vector from the fixed point to the
                ' cursor and diffsize* the vector from the fixed point to its paired point.
                Select Case thisDragData.PicDragged
                    Case 20
                        groupsizex = thisDragData.dragobject.x2 - thisDragData.dragoverx
                        groupsizey = thisDragData.dragobject.y2 - thisDragData.dragovery
                        diffsizecx = thisDragData.dragobject.x2 - thisDragData.dragobject.betapc
                        diffsizecy = thisDragData.dragobject.y2 - thisDragData.dragobject.betapt
                        groupsizecx = thisDragData.dragobject.x2 'fixed end
                        groupsizecy = thisDragData.dragobject.y2
                    Case 21
                        groupsizex = thisDragData.dragobject.x1 - thisDragData.dragoverx
                        groupsizey = thisDragData.dragobject.y1 - thisDragData.dragovery
                        diffsizecx = thisDragData.dragobject.x1 - thisDragData.dragobject.x3
                        diffsizecy = thisDragData.dragobject.y1 - thisDragData.dragobject.y3
                        groupsizecx = thisDragData.dragobject.x1 'fixed end
                        groupsizecy = thisDragData.dragobject.y1
                    Case 22
                        groupsizex = thisDragData.dragobject.x3 - thisDragData.dragoverx
                        groupsizey = thisDragData.dragobject.y3 - thisDragData.dragovery
                        diffsizecx = thisDragData.dragobject.x3 - thisDragData.dragobject.x1
                        diffsizecy = thisDragData.dragobject.y3 - thisDragData.dragobject.y1
                        groupsizecx = thisDragData.dragobject.x3 'fixed end
                        groupsizecy = thisDragData.dragobject.y3
                    Case 23
                        groupsizex = thisDragData.dragobject.betapc - thisDragData.dragoverx
                        groupsizey = thisDragData.dragobject.betapt - thisDragData.dragovery
                        diffsizecx = thisDragData.dragobject.betapc - thisDragData.dragobject.x2
                        diffsizecy = thisDragData.dragobject.betapt - thisDragData.dragobject.y2
                        groupsizecx = thisDragData.dragobject.betapc 'fixed end
                        groupsizecy = thisDragData.dragobject.betapt
                    ' Handle 28 translates the whole object by the cursor's offset from x3, y3 and
                    ' leaves before any scaling.
                    Case 28
                        diffsizecx = thisDragData.dragoverx - thisDragData.dragobject.x3
                        diffsizecy = thisDragData.dragovery - thisDragData.dragobject.y3
                        Call AddDxyToObject(thisDragData.dragobject, diffsizecx, diffsizecy, 0)
                        Exit Sub
                End Select
                ' The scale factor tx is the ratio of the cursor distance to the paired-point
                ' distance from the fixed point. Example: paired point 10 away and cursor 15 away
                ' give tx=1.5. It is applied equally to x and y.
                groupfirstx = Sqrt(groupsizex * groupsizex + groupsizey * groupsizey)
                grouplastx = Sqrt(diffsizecx * diffsizecx + diffsizecy * diffsizecy)
                tx = groupfirstx / grouplastx
                groupdxscale = Abs(thisDragData.dragobject.x3 - thisDragData.dragobject.x1)
                groupdyscale = Abs(thisDragData.dragobject.y3 - thisDragData.dragobject.y1)
                groupdxscale = groupdxscale * tx
                groupdyscale = groupdyscale * tx
                AMatrix = tx
                DMatrix = tx
                scale3d = tx
                ' The algebra reduces to a translate of c*(1-s) for fixed coordinate c and scale
                ' s, which is what keeps the fixed point in place. Example: c=10 and s=1.5 give
                ' E=20, then 20/(-2/1.5)+10 = -15+10 = -5 = 10*(1-1.5).
                EMatrix = groupsizecx * 2 'set translate to fixed end
                FMatrix = groupsizecy * 2
                EMatrix = EMatrix / (-2 / AMatrix) + (EMatrix / 2) 'adjust translate terms since matrix transform is applied from object center (reduces x coord by this value)
                FMatrix = FMatrix / (-2 / DMatrix) + (FMatrix / 2)
                ' The global foundpointz is passed as the last CalcMatrix argument; B and C are
                ' left at their default of zero.
                spirr = foundpointz
                Call CalcMatrix(thisDragData.dragobject, 1, 0, AMatrix, BMatrix, CMatrix, DMatrix, EMatrix, FMatrix, scale3d, spirr)
        End Select
        thisDragData.dragobject = thisDragData.dragobject
    End Sub
    ''' <summary>
    ''' Reports the uniform scale factor through dr and replaces each member of
    ''' thisGroup.FigureObjects with its transformed copy. The caller uses dr again for
    ''' SizeFigureChildrenPics.
    ''' </summary>
    Public Sub FigureGroupSize(ByVal thisDD As DragDataType, ByVal thisdrawingindex As Integer, ByVal thisfigureindex As Integer, ByRef thisGroup As Gartaria.globals.GroupType, ByRef dr As Single)
        'resizes figure and contents as one unit in "drawfigures"
        '08/06/08
        Dim diffprevx As Single
        Dim diffprevy As Single
        Dim ThisObject As ObjectType
        Dim dox As Single
        Dim doy As Single
        Dim groupsizecx As Single
        Dim groupsizecy As Single
        Dim diffsizecx As Single
        Dim diffsizecy As Single
        'figure resize
        Dim AMatrix As Single
        Dim BMatrix As Single
        Dim CMatrix As Single
        Dim DMatrix As Single
        Dim FMatrix As Single
        Dim groupfirsty As Single
        Dim scale3d As Single
        Dim spirr As Single
        'resize

        dox = thisDD.dragoverx 'get cursor location
        doy = thisDD.dragovery
        ' Each corner handle sets one x and one y of dragobject to the cursor and takes the
        ' opposite bounding-box corner (bx/by) as the fixed point. Handle 28 only records the
        ' offset of the cursor from (bx2, by1) and leaves the fixed point at zero.
        Select Case thisDD.PicDragged
            Case 20  'start of line handle (bx1,By1)
                thisDD.dragobject.x1 = dox
                thisDD.dragobject.y1 = doy
                groupsizecx = thisDD.dragobject.bx2  'get fixed end of figure
                groupsizecy = thisDD.dragobject.by2
            Case 21  'end of line handle (bx2,By1)
                thisDD.dragobject.x2 = dox
                thisDD.dragobject.y1 = doy
                groupsizecx = thisDD.dragobject.bx1   'get fixed end of figure
                groupsizecy = thisDD.dragobject.by2
            Case 22  '(bx1,By2)
                thisDD.dragobject.x1 = dox
                thisDD.dragobject.y2 = doy
                groupsizecx = thisDD.dragobject.bx2  'get fixed end of figure
                groupsizecy = thisDD.dragobject.by1
            Case 23  '(bx2,By2)
                thisDD.dragobject.x2 = dox
                thisDD.dragobject.y2 = doy
                groupsizecx = thisDD.dragobject.bx1   'get fixed end of figure
                groupsizecy = thisDD.dragobject.by1
            Case 28    '3 point style drag of line
                diffsizecx = dox - thisDD.dragobject.bx2
                diffsizecy = doy - thisDD.dragobject.by1
        End Select
        ' tempfx and tempfy are the width and height of the fixedobject box, passed through
        ' CheckZero before they are used as divisors. templx and temply are the cursor's offset
        ' from the fixed corner as a fraction of those sizes. Example: width 20, fixed x 0 and
        ' cursor x 30 give templx=1.5.
        Dim tempfx As Single = CheckZero((thisDD.fixedobject.bx2 - thisDD.fixedobject.bx1))
        Dim tempfy As Single = CheckZero(thisDD.fixedobject.by1 - thisDD.fixedobject.by2)
        diffprevx = dox - groupsizecx
        diffprevy = doy - groupsizecy
        Dim templx As Single = diffprevx / tempfx
        Dim temply As Single = diffprevy / tempfy

        'NewX = PrevX / OriginalX * NewX
        'NewY = PrevY / OriginalY * NewY
        If diffprevx <= tempfx And diffprevy <= tempfy Then
            If templx < temply Then
                dr = templx
            Else
                dr = temply
            End If
        ElseIf diffprevx > tempfx And diffprevy > tempfy Then
            If templx > temply Then
                dr = templx
            Else
                dr = temply
            End If
        ElseIf diffprevx < tempfx Or diffprevy < tempfy Then
            If templx < temply Then
                dr = templx
            Else
                dr = temply
            End If
        Else
            If templx > temply Then
                dr = templx
            Else
                dr = temply
            End If
        End If

        ' dr is forced to a nonzero positive value because it is used as a multiplier here and by
        ' the caller. Example: 0 becomes 0.00001 and -1.2 becomes 1.2.
        If dr = 0 Then dr = 0.00001
        If dr < 0 Then dr = -dr

        ' The box edges use the per-axis ratios, not dr. Since tempfx*templx equals diffprevx,
        ' each moved edge is set from the fixed edge by the cursor's own offset on that axis.
        Select Case thisDD.PicDragged
            Case 20
                thisDD.dragobject.bx1 = thisDD.dragobject.bx2 - (tempfx * templx)
                thisDD.dragobject.by1 = thisDD.dragobject.by2 + (tempfy * temply)
            Case 21
                thisDD.dragobject.bx2 = thisDD.dragobject.bx1 + (tempfx * templx)
                thisDD.dragobject.by1 = thisDD.dragobject.by2 + (tempfy * temply)
            Case 22
                thisDD.dragobject.bx1 = thisDD.dragobject.bx2 - (tempfx * templx)
                thisDD.dragobject.by2 = thisDD.dragobject.by1 - (tempfy * temply)
            Case 23
                thisDD.dragobject.bx2 = thisDD.dragobject.bx1 + (tempfx * templx)
                thisDD.dragobject.by2 = thisDD.dragobject.by1 - (tempfy * temply)
        End Select

        ' This is the same scale-about-a-point setup as in DragFreehand: the x translate ends up
        ' as groupsizecx*(1-dr). Here FMatrix holds the x translate and groupfirsty the y
        ' translate, and they go into CalcMatrix's E and F slots.
        AMatrix = dr
        BMatrix = 0 'matrix inserts for Scale About a point; extracted from 3d routine
        CMatrix = 0
        DMatrix = dr
        scale3d = dr
        FMatrix = groupsizecx * 2 'set translate to fixed end
        groupfirsty = groupsizecy * 2
        FMatrix = FMatrix / (-2 / AMatrix) + (FMatrix / 2) 'adjust translate terms since matrix transform is applied from object center (reduces x coord by this value)
        groupfirsty = groupfirsty / (-2 / DMatrix) + (groupfirsty / 2)
        spirr = foundpointz

        'apply transform to all objects in group
        For cj As Integer = 0 To thisGroup.FigureObjects.Count - 1
            ThisObject = thisGroup.FigureObjects.Item(cj)
            If ThisObject.kc > 0 Then
                If thisDD.PicDragged = 28 Then
                    'Add deltax to all the points in an object and redraw it
                    Call AddDxyToObject(ThisObject, diffsizecx, diffsizecy, 0)
                Else
                    Call CalcMatrix(ThisObject, 1, 0, AMatrix, 0, 0, DMatrix, FMatrix, groupfirsty, scale3d, spirr)
                End If
                thisGroup.FigureObjects(cj) = ThisObject
            End If
        Next
        ' The figure row checked is the one held in the global DragFigure. When its FillStyle is 3
        ' or -3 and the drag is not a plain move, the figure radius scales with the members.
        ' Example: radius 4 and dr 1.5 give 6.
        If Abs(Drawings(CurrentDrawingIndex).ObjectArray(DragFigure).FillStyle) = 3 And thisDD.PicDragged <> 28 Then thisGroup.Figure.radius = thisGroup.Figure.radius * dr

    End Sub
    ''' <summary>
    ''' exitflag2 comes back True only when the user cancels a prompt. Choosing OK clears Locked
    ''' only when SetLockedProperty is True, so a caller can ask without changing anything.
    ''' </summary>
    Public Sub CheckLocked(ByVal thisobjectrow As Integer, ByVal ThisDragFigure As Integer, ByVal SetLockedProperty As Boolean, ByRef exitflag2 As Boolean)
        'called by: checkobjectpaste, checkobjectcopy, checklmb, checkactivewindowControls, lmbdoubleclick
        'check if any object part of a (possibly subfigure) is locked
        Dim answer As Integer
        Dim strwork As String = ""
        Dim thisfigurerow As Integer
        Dim objectlist() As Integer
        ReDim objectlist(0)
        Dim thisobjectkc As Integer = Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).kc
        exitflag2 = False
        ' MakeObjectName fills strwork with the object's name for its kc, and the prompts append
        ' to it.
        Call MakeObjectName(strwork, thisobjectkc)
        ' For a figure row the lock tested is on ThisDragFigure. The prompt appears only when
        ' GetFigureObjects reports a nonzero count in objectlist(0); with a zero count nothing is
        ' asked and exitflag2 stays False.
        If thisobjectkc = 6 Then
            If Drawings(CurrentDrawingIndex).ObjectArray(ThisDragFigure).Locked > 0 Then
                Call GetFigureObjects(0, CurrentDrawingIndex, thisobjectrow, objectlist)
                If objectlist(0) > 0 Then 'subfigures in thisobjectrow figure
                    strwork = strwork + Str(ThisDragFigure) + ":" + RTrim(Drawings(CurrentDrawingIndex).ObjectArray(ThisDragFigure).FontName) + " is Locked." + Chr(13) + "Would you like to Un-Lock the Figure?"
                    answer = MsgBox(strwork, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Locked Figure")
                    ' MsgBox returns 1 for OK; any other button counts as cancel.
                    If answer = 1 Then
                        'if ok then un-lock and continue
                        If SetLockedProperty = True Then Drawings(CurrentDrawingIndex).ObjectArray(ThisDragFigure).Locked = 0
                    Else
                        exitflag2 = True
                        Exit Sub
                    End If
                End If
            Else
                ' An unlocked figure still has Locked written to 0 when SetLockedProperty is True.
                If SetLockedProperty = True Then Drawings(CurrentDrawingIndex).ObjectArray(ThisDragFigure).Locked = 0
            End If
        Else
            ' For any other kind, the containing figure row is found first. A locked containing
            ' figure takes priority over the object's own lock.
            Call GetFigureNumber(CurrentDrawingIndex, thisobjectrow, thisfigurerow)
            If thisfigurerow > 0 And Drawings(CurrentDrawingIndex).ObjectArray(thisfigurerow).Locked > 0 Then 'object pasted is already part of a locked figure group
                Call GetFigureObjects(0, CurrentDrawingIndex, thisfigurerow, objectlist)
                If objectlist(0) > 0 Then 'subfigures in figure being pasted into
                    'see if user wants to override 'locked' state of Figure
                    strwork = strwork + Str(thisobjectrow) + " is part of Locked Figure " + Str(thisfigurerow) + "." + Chr(13) + "Would you like to Un-Lock the Figure?"
                    answer = MsgBox(strwork, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Locked Figure")
                    If answer = 1 Then
                        'if ok then un-lock figure and continue
                        If SetLockedProperty = True Then Drawings(CurrentDrawingIndex).ObjectArray(thisfigurerow).Locked = 0
                    Else
                        'if cancel then exit
                        exitflag2 = True
                    End If
                Else 'object part of malformed figures
                    ' A locked containing figure with a zero member count is unlocked without
                    ' asking.
                    If SetLockedProperty = True Then Drawings(CurrentDrawingIndex).ObjectArray(thisfigurerow).Locked = 0
                End If
            Else
                ' This is reached only when the object has no containing figure row or that figure
                ' is not locked; then the object's own Locked value decides whether to ask.
                If Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).Locked > 0 Then 'object pasted is locked
                    strwork = strwork + Str(thisobjectrow) + " is Locked." + Chr(13) + "Would you like to Un-Lock the Object?"
                    answer = MsgBox(strwork, MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Locked Object")

                    If answer = 1 Then
                        If SetLockedProperty = True Then Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).Locked = 0
                    Else
                        exitflag2 = True
                        Exit Sub
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the point through thisrotatex, thisrotatey and thisrotatez and records it with its
    ''' row and end in the grotate globals. Later calls on figures depend on those globals, so the
    ''' order of calls changes the result.
    ''' </summary>
    Public Sub MakeFigureRotationPoint(ByVal thisrotatefoundrow As Integer, ByRef thisrotatex As Single, ByRef thisrotatey As Single, ByRef thisrotatez As Single, ByVal thisrotateend As Integer)
        'Finds the rotation point for figure and saves figure rotation point

        Dim thisobject As ObjectType
        Dim firstrowarray() As Integer
        Dim figurerotaterow As Integer
        ' When onerrflag is True, On Error GoTo 0 turns off any active error handler for this
        ' routine.
        If onerrflag = True Then On Error GoTo 0
        thisobject = Drawings(CurrentDrawingIndex).ObjectArray(thisrotatefoundrow)
        Select Case thisobject.kc
            Case 1
                ' Kinds 1 and 2 take x1, y1 for end 1 and x2, y2 otherwise. Kind 3 is reversed,
                ' and kinds 4, 5 and 7 always use x1, y1. thisrotatez is never assigned in these
                ' branches.
                If thisrotateend = 1 Then
                    thisrotatex = thisobject.x1
                    thisrotatey = thisobject.y1
                Else
                    thisrotatex = thisobject.x2
                    thisrotatey = thisobject.y2
                End If
            Case 2
                If thisrotateend = 1 Then
                    thisrotatex = thisobject.x1
                    thisrotatey = thisobject.y1
                Else
                    thisrotatex = thisobject.x2
                    thisrotatey = thisobject.y2
                End If
            Case 3
                If thisrotateend = 1 Then
                    thisrotatex = thisobject.x2
                    thisrotatey = thisobject.y2
                Else
                    thisrotatex = thisobject.x1
                    thisrotatey = thisobject.y1
                End If
            Case 4
                thisrotatex = thisobject.x1
                thisrotatey = thisobject.y1
            Case 5
                thisrotatex = thisobject.x1
                thisrotatey = thisobject.y1
            ' A figure resolves to one of its rows by recursion. With no earlier row recorded, the
            ' first row GetFigureObjects lists is used. If the recorded row is this same figure,
            ' GetFigureRotationPoint supplies the point and the routine returns before the globals
            ' are updated. Otherwise the recorded row is the starting point.
            Case 6 'get closest distance to next figure in new figure
                ReDim firstrowarray(0)
                If grotatefoundrow = 0 Then 'original point not set yet: get start of object pasted/undone
                    Call GetFigureObjects(0, CurrentDrawingIndex, thisrotatefoundrow, firstrowarray)
                    figurerotaterow = firstrowarray(1)
                Else
                    If Drawings(CurrentDrawingIndex).ObjectArray(grotatefoundrow).kc = 6 Then
                        If grotatefoundrow = thisrotatefoundrow Then ' rotation defined in this figure
                            Call GetFigureRotationPoint(thisrotatefoundrow, foundpointx, foundpointy, thisrotatex, thisrotatey, thisrotatez, thisrotateend)
                            Exit Sub
                        Else
                            figurerotaterow = grotatefoundrow 'start here if current figure scan was interrupted by nested figures
                        End If
                    Else
                        figurerotaterow = grotatefoundrow  'start here if rotation defined past current (possibly sub-figure) figure
                    End If
                End If
                ' After the recursive call has set the globals from the chosen row, the lines
                ' below overwrite grotatefoundrow with this figure's row. So a later call on the
                ' same figure takes the GetFigureRotationPoint path.
                Call MakeFigureRotationPoint(figurerotaterow, thisrotatex, thisrotatey, thisrotatez, thisrotateend)
            Case 7
                thisrotatex = thisobject.x1
                thisrotatey = thisobject.y1
            Case 8
                ' Ends 1–4 pick the matching stored point. Any other end leaves the outputs as
                ' passed in, and they are still recorded below.
                Select Case thisrotateend
                    Case 1
                        thisrotatex = thisobject.x1
                        thisrotatey = thisobject.y1
                    Case 2
                        thisrotatex = thisobject.x2
                        thisrotatey = thisobject.y2
                    Case 3
                        thisrotatex = thisobject.x3
                        thisrotatey = thisobject.y3
                    Case 4
                        thisrotatex = thisobject.betapc
                        thisrotatey = thisobject.betapt
                End Select
        End Select
        ' Records the result so the next call can see where rotation was last defined.
        grotatefoundrow = thisrotatefoundrow
        grotatex = thisrotatex
        grotatey = thisrotatey
        grotatez = thisrotatez
        grotateend = thisrotateend
    End Sub
End Module
