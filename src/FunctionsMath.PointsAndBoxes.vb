Option Strict Off
Option Explicit On
Partial Module FunctionsMath
    ''' <summary>
    ''' Takes the endpoint of the stored object that is farther from the found point and computes
    ''' the circle through that endpoint and the cursor, with its center on the ray from the
    ''' endpoint toward x3,y3. If the found point is within 0.0001 of x1,y1 (x and y gaps summed),
    ''' x2,y2 is used instead. With chord length B and angle α between chord and ray, r = B / (2 cos
    ''' α). Example: endpoint (0,0), x3,y3 (10,0), radius 10, cursor (5,5): B = 7.071, cos α =
    ''' 0.7071, r = 5, center (5,0).
    ''' </summary>
    Public Sub CircFromPoints(ByVal thisfoundpointx As Single, ByVal thisfoundpointy As Single, ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal thisFoundObjectRow As Integer, ByRef thisx1 As Single, ByRef thisY1 As Single, ByRef thisrx As Single, ByRef thisry As Single, ByRef thisr As Single)
        ' When the global onerrflag is set, a runtime error here is skipped and execution
        ' continues at the next statement, so the ByRef outputs can be left partly assigned.
        If onerrflag Then On Error Resume Next
        Dim a As Single
        Dim temp As ObjectType
        temp = Drawings(CurrentDrawingIndex).ObjectArray(thisFoundObjectRow)
        Dim cosalfa, B, C, Delta_x_2, Delta_y_2, Delta_x_3, Delta_y_3, Delta_xy As Single
        a = Math.Abs(temp.x1 - thisfoundpointx) + Math.Abs(temp.y1 - thisfoundpointy)
        If a < 0.0001 Then
            thisx1 = temp.x2
            thisY1 = temp.y2
        Else
            thisx1 = temp.x1
            thisY1 = temp.y1
        End If

        Delta_x_2 = thisx1 - thisCursorX
        Delta_y_2 = thisY1 - thisCursorY
        B = Math.Sqrt(CheckZero(Delta_x_2 * Delta_x_2 + Delta_y_2 * Delta_y_2))
        Delta_x_3 = thisx1 - temp.x3
        Delta_y_3 = thisY1 - temp.y3
        C = Math.Sqrt(CheckZero(Delta_x_3 * Delta_x_3 + Delta_y_3 * Delta_y_3))

        ' Delta_xy is the dot product of the endpoint-to-cursor and endpoint-to-center vectors, so
        ' dividing by B*C gives the cosine of the angle between them.
        Delta_xy = Delta_x_2 * Delta_x_3 + Delta_y_2 * Delta_y_3
        cosalfa = Delta_xy / CheckZero(B * C)
        ' Abs keeps the radius positive when the cursor lies behind the endpoint relative to the
        ' center, where the cosine is negative.
        thisr = Math.Abs(B / (2 * cosalfa))
        ' As the cursor nears the perpendicular to the endpoint-center ray the cosine nears zero
        ' and the radius grows without bound, so it is capped at 1,000,000.
        If thisr > 1000000 Then thisr = 1000000
        ' The endpoint-to-x3,y3 vector is scaled by r / temp.radius, which puts the center at
        ' distance r only when that vector's length equals temp.radius, that is, when the endpoint
        ' lies on the stored circle.
        thisrx = thisx1 + ((temp.x3 - thisx1) * (thisr / temp.radius))
        thisry = thisY1 + ((temp.y3 - thisY1) * (thisr / temp.radius))
    End Sub


    ''' <summary>
    ''' Moves one object by dx, dy, dz within the given drawing. A kc 6 object acts as a container:
    ''' its members from GetObjects are moved by recursive calls, grids and kc 4 objects may be
    ''' adjusted according to adjustTerrainStyle, and its bounding box is recomputed. The container
    ''' itself is not saved. Any other kind is shifted on CalcObject by AddDxyToObject. A kc 4
    ''' object may then have z1 replaced by the terrain elevation, and the result is written back
    ''' through SaveObject.
    ''' </summary>
    Public Sub AddDxyzToAnyObject(ByVal thisDrawingIndex As Integer, ByVal thisObjectIndex As Integer, ByVal thisDx As Single, ByVal thisDy As Single, ByVal thisDz As Single, ByVal adjustTerrainStyle As Integer)
        Dim kc As Short
        Dim i, j As Integer
        Dim TempGrid, POrigin As Integer
        kc = Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).kc
        If kc = 6 Then
            ' A positive FontSize on a kc 6 object is used as the index into the drawing's Grids;
            ' zero or a negative value skips both the grid and the kc 4 adjustments.
            If Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).FontSize > 0 Then
                If adjustTerrainStyle = 2 Or adjustTerrainStyle = 3 Then 'The *Point* or the *Point+Intersection* radio buttons are checked.
                    'Adjust elevations of grid under GridText
                    POrigin = CInt(Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).FontSize)
                    Dim RowsOrigin As Integer = Drawings(thisDrawingIndex).Grids(POrigin).rows
                    Dim ColsOrigin As Integer = Drawings(thisDrawingIndex).Grids(POrigin).cols
                    ' Only the Z of each node, rows 1 to rows and columns 1 to cols, is raised by
                    ' thisDz; node X and Y are not shifted here.
                    For TempGrid = 1 To RowsOrigin
                        For j = 1 To ColsOrigin
                            Drawings(thisDrawingIndex).Grids(POrigin).grid(TempGrid, j).Z = _
                            Drawings(thisDrawingIndex).Grids(POrigin).grid(TempGrid, j).Z + thisDz
                        Next j
                    Next TempGrid
                End If
                If adjustTerrainStyle = 1 Or adjustTerrainStyle = 3 Then 'The *Intersection* or the *Point+Intersection* radio buttons are checked.
                    Dim boxRF As RectangleF
                    Dim CItemp As Integer
                    'Adjust every GridText contained inside the TextBox
                    For CItemp = 1 To (Drawings(thisDrawingIndex).ObjectArray.Length) - 1
                        If Drawings(thisDrawingIndex).ObjectArray(CItemp).kc = 4 Then
                            'First get the TextBox Rectangle
                            boxRF = BoxToRectf(CItemp, thisDrawingIndex)
                            'Then use the origin of all GridTexts (x1, y1) as a test point, so:
                            If boxRF.Contains(New System.Drawing.PointF(Drawings(thisDrawingIndex).ObjectArray(CItemp).x1, Drawings(thisDrawingIndex).ObjectArray(CItemp).y1)) Then
                                ' The recursive call for a kc 4 object takes the non-container
                                ' path, so it is shifted, possibly set to the terrain elevation,
                                ' and saved.
                                AddDxyzToAnyObject(thisDrawingIndex, CItemp, thisDx, thisDy, thisDz, adjustTerrainStyle)
                            End If
                        End If
                    Next CItemp
                End If
            End If
            Dim ItemsArray(0) As Integer
            ' The loop below reads the count from element 0 of ItemsArray and moves the index held
            ' in each element from 1 onward.
            Call GetObjects(thisDrawingIndex, thisObjectIndex, ItemsArray)
            For i = 1 To ItemsArray(0)
                ' Members that are containers recurse through this same branch, so nested groups
                ' are moved depth first and their own grid and kc 4 adjustments are applied again
                ' at each level.
                AddDxyzToAnyObject(thisDrawingIndex, ItemsArray(i), thisDx, thisDy, thisDz, adjustTerrainStyle)
            Next
            ' Runs after all members have moved and hands over the container's six bounding-box
            ' fields, so they can be refreshed from the new member positions.
            GetMaxObjectSize(FormMain.PictureBox1, thisDrawingIndex, thisObjectIndex, Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).bx1, _
               Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).by1, Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).bz1, _
               Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).bx2, Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).by2, _
               Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).bz2)
            Exit Sub
        End If

        Dim CalcObject As ObjectType
        ' The shift is applied to CalcObject and reaches the drawing only when SaveObject stores
        ' it at the same index.
        CalcObject = Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex)
        AddDxyToObject(CalcObject, thisDx, thisDy, thisDz)
        'Elevate to Terrain
        If CalcObject.kc = 4 Then 'IsGridText
            If adjustTerrainStyle = 1 Or adjustTerrainStyle = 3 Then 'The *Intersection* or the *Point+Intersection* radio buttons are checked.
                ' The terrain elevation is looked up only when the object's layer has Visible = 1;
                ' otherwise z1 keeps just the thisDz shift.
                If Drawings(thisDrawingIndex).LayerArray(Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).layer).Visible = 1 Then
                    Dim ZZ As Single = CheckTerrainElevation(Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).x1, Drawings(thisDrawingIndex).ObjectArray(thisObjectIndex).y1)
                    ' A returned value of -99.9 leaves z1 as shifted; any other value replaces z1
                    ' outright, discarding thisDz for that point.
                    If ZZ <> -99.9F Then
                        CalcObject.z1 = ZZ
                    End If
                End If
            End If
        End If
        ' Stores the modified object back at thisObjectIndex in thisDrawingIndex under the
        ' "Elevate Figure" label.
        SaveObject(CalcObject, 1, thisObjectIndex, False, "Elevate Figure", False, thisDrawingIndex)
    End Sub

    ''' <summary>
    ''' Adds the offsets to an object passed by reference. The bounding-box corners are always
    ''' shifted; which point fields follow depends on kc. Kinds 4 and 5 shift one point, 1 and 3 two
    ''' points, 2 and 7 three points, and 8 four points plus betapc, betapt and radius. Any other
    ''' kc, including 0 and 6, has only its bounding box moved.
    ''' </summary>
    Public Sub AddDxyToObject(ByRef thisobject As ObjectType, ByVal aax As Single, ByVal aay As Single, ByVal aaz As Single)
        If onerrflag Then On Error Resume Next
        'Elevation Changes
        thisobject.bx1 = thisobject.bx1 + aax
        thisobject.by1 = thisobject.by1 + aay
        thisobject.bz1 = thisobject.bz1 + aaz
        thisobject.bx2 = thisobject.bx2 + aax
        thisobject.by2 = thisobject.by2 + aay
        thisobject.bz2 = thisobject.bz2 + aaz
        Select Case thisobject.kc
            Case 1, 3 '(spiral, line, grid, picturetext)
                'Elevation Changes
                thisobject.x1 = thisobject.x1 + aax
                thisobject.y1 = thisobject.y1 + aay
                thisobject.z1 = thisobject.z1 + aaz
                thisobject.x2 = thisobject.x2 + aax
                thisobject.y2 = thisobject.y2 + aay
                thisobject.z2 = thisobject.z2 + aaz
            Case 2 'arc
                thisobject.x1 = thisobject.x1 + aax
                thisobject.y1 = thisobject.y1 + aay
                thisobject.z1 = thisobject.z1 + aaz
                thisobject.x2 = thisobject.x2 + aax
                thisobject.y2 = thisobject.y2 + aay
                thisobject.z2 = thisobject.z2 + aaz
                thisobject.x3 = thisobject.x3 + aax
                thisobject.y3 = thisobject.y3 + aay
                thisobject.z3 = thisobject.z3 + aaz
            Case 4, 5 '(gridtext, varaxis)
                thisobject.x1 = thisobject.x1 + aax
                thisobject.y1 = thisobject.y1 + aay
                thisobject.z1 = thisobject.z1 + aaz
            Case 7 '(extend)
                thisobject.x1 = thisobject.x1 + aax
                thisobject.y1 = thisobject.y1 + aay
                thisobject.z1 = thisobject.z1 + aaz
                thisobject.x2 = thisobject.x2 + aax
                thisobject.y2 = thisobject.y2 + aay
                thisobject.z2 = thisobject.z2 + aaz
                thisobject.x3 = thisobject.x3 + aax
                thisobject.y3 = thisobject.y3 + aay
                thisobject.z3 = thisobject.z3 + aaz
            Case 8 '(dimension)
                thisobject.x1 = thisobject.x1 + aax
                thisobject.y1 = thisobject.y1 + aay
                thisobject.z1 = thisobject.z1 + aaz
                thisobject.x2 = thisobject.x2 + aax
                thisobject.y2 = thisobject.y2 + aay
                thisobject.z2 = thisobject.z2 + aaz
                thisobject.x3 = thisobject.x3 + aax
                thisobject.y3 = thisobject.y3 + aay
                thisobject.z3 = thisobject.z3 + aaz
                thisobject.x4 = thisobject.x4 + aax
                thisobject.y4 = thisobject.y4 + aay
                thisobject.z4 = thisobject.z4 + aaz
                ' For kc 8, betapc, betapt and radius are shifted by the x, y and z offsets
                ' respectively, so here they are handled as one more coordinate triple.
                thisobject.betapc = thisobject.betapc + aax
                thisobject.betapt = thisobject.betapt + aay
                thisobject.radius = thisobject.radius + aaz
        End Select
    End Sub

    ''' <summary>
    ''' Collects objects of the current drawing whose bounding box lies fully inside the given box.
    ''' It considers only indices 10 and up, kc other than 0 and 6, and layers with Visible = 1. An
    ''' object with a figure number above 0 is reported by that figure number, once; other objects
    ''' are reported by their own index. On return the array is trimmed to the hit count, which is
    ''' stored in element 0, with the hits in elements 1 onward.
    ''' </summary>
    Public Sub GetObjectsInBox(ByVal AxisType As Integer, ByVal boxX1 As Single, ByVal boxY1 As Single, ByVal boxX2 As Single, ByVal boxY2 As Single, ByRef TheseObjectsInBox() As Integer)
        If onerrflag Then On Error Resume Next

        'Get the objects which reside in the box specified by the x,y parameters
        Dim objectNumber As Integer
        Dim returnvalue As Boolean
        Dim ActualFIgureNumber As Integer
        Dim Tempobject As RectangleF
        ' Both rectangles are built from the lower corner with height y1 - y2, so they are correct
        ' when boxY1 and by1 are the larger y values. Example: box (0,10)-(20,0) becomes X 0, Y 0,
        ' width 20, height 10.
        Dim boxtempobject As RectangleF = New RectangleF(boxX1, boxY2, boxX2 - boxX1, boxY1 - boxY2)
        Dim k As Integer = 10 'object pointing counter
        Dim CountObjectsInBox As Integer
        Dim j As Integer
        For k = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            With Drawings(CurrentDrawingIndex).ObjectArray(k)
                If (.kc > 0) AndAlso (.kc <> 6) AndAlso Drawings(CurrentDrawingIndex).LayerArray(.layer).Visible = 1 Then
                    Tempobject = New RectangleF(.bx1, .by2, .bx2 - .bx1, .by1 - .by2)
                    ' Contains(RectangleF) requires the whole object box to lie inside the
                    ' selection box; a partial overlap is not a hit.
                    If boxtempobject.Contains(Tempobject) Then
                        objectNumber = k
                        returnvalue = True
                        Call GetFigureNumber(CurrentDrawingIndex, k, ActualFIgureNumber)
                        If ActualFIgureNumber > 0 Then
                            ' Scans every slot of the array, including those beyond the current
                            ' count, so a figure already recorded is not added again when another
                            ' of its objects is also inside the box.
                            For j = 1 To UBound(TheseObjectsInBox)
                                If TheseObjectsInBox(j) = ActualFIgureNumber Then
                                    returnvalue = False
                                    Exit For
                                End If
                            Next
                            objectNumber = ActualFIgureNumber
                        End If
                        If returnvalue Then
                            CountObjectsInBox = CountObjectsInBox + 1
                            ' Grows the array by 100 spare slots whenever it fills; for example, a
                            ' first hit with an array of upper bound 0 resizes it to 101.
                            If CountObjectsInBox > UBound(TheseObjectsInBox) Then
                                ReDim Preserve TheseObjectsInBox(CountObjectsInBox + 100)
                            End If
                            TheseObjectsInBox(CountObjectsInBox) = objectNumber

                        End If
                    End If
                End If
            End With
        Next k
        ' Drops the spare slots so UBound equals the count; with no hits only element 0 remains,
        ' set to 0.
        ReDim Preserve TheseObjectsInBox(CountObjectsInBox)
        TheseObjectsInBox(0) = CountObjectsInBox
    End Sub

    ' Purpose   : Check If an Object is within a specified box.
    Public Sub CheckObjectInBox(ByVal AxisType As Integer, ByVal CheckObjectRow As Integer, ByVal boxX1 As Single, ByVal boxY1 As Single, ByVal boxX2 As Single, ByVal boxY2 As Single, ByRef inout As Boolean)
        If onerrflag Then On Error Resume Next
        Dim x As Single
        Dim x2 As Single
        Dim y As Single
        Dim y2 As Single
        ' AxisType 1 compares the object's x and z extents, 2 its y and z extents, and any other
        ' value its x and y extents; the box corners are read in those same two axes.
        Select Case AxisType
            Case 1
                x = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).bx1
                y = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).bz1
                x2 = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).bx2
                y2 = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).bz2
            Case 2
                x = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).by1
                y = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).bz1
                x2 = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).by2
                y2 = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).bz2
            Case Else
                'all other cases
                x = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).bx1
                y = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).by1
                x2 = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).bx2
                y2 = Drawings(CurrentDrawingIndex).ObjectArray(CheckObjectRow).by2
        End Select
        ' When the x corners are reversed, both corner pairs are swapped together so each x stays
        ' with its y. The parameters are ByVal, so the caller's values are unchanged. Example:
        ' (10,0)-(0,5) becomes (0,5)-(10,0).
        If boxX1 > boxX2 Then
            TOMSWAP(boxX1, boxX2)
            TOMSWAP(boxY1, boxY2)
        End If
        inout = False
        ' All comparisons are strict, so an object corner exactly on a box edge counts as outside;
        ' both object corners must be inside on both axes.
        If x > boxX1 And x < boxX2 Then
            If x2 > boxX1 And x2 < boxX2 Then
                ' The swap does not order the y values, so both orders are tested here.
                If boxY1 > boxY2 Then
                    If y > boxY2 And y < boxY1 Then
                        If y2 > boxY2 And y2 < boxY1 Then
                            inout = True
                        End If
                    End If
                Else
                    If y > boxY1 And y < boxY2 Then
                        If y2 > boxY1 And y2 < boxY2 Then
                            inout = True
                        End If
                    End If
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Returns the foot of the perpendicular from the cursor to the infinite line through the two
    ''' points. It moves the cursor a distance N along the unit normal (Δy, -Δx)/length, which lands
    ''' on the line when SignedDistance's sign agrees with that normal. For the line (0,0)-(10,0)
    ''' and cursor (3,4), N = 4 gives (3,0).
    ''' </summary>
    Public Sub PointOnLine(ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal lx1 As Single, ByVal ly1 As Single, ByVal lx2 As Single, ByVal ly2 As Single, ByRef thisX As Single, ByRef thisY As Single)
        If onerrflag Then On Error Resume Next
        Dim N, Delta_x, Delta_y, Dist2 As Single
        SignedDistance(thisCursorX, thisCursorY, lx1, ly1, lx2, ly2, N) 'Compute Distance between point p0 and line between p1 and p2

        Delta_x = lx2 - lx1
        Delta_y = ly2 - ly1
        ' If the two line points coincide, Dist2 is 0 and the Single divisions below give
        ' non-finite coordinates rather than raising an error.
        Dist2 = Math.Sqrt(Delta_x * Delta_x + Delta_y * Delta_y)
        thisX = thisCursorX + (Delta_y * N / Dist2)
        thisY = thisCursorY - (Delta_x * N / Dist2)
    End Sub

    ''' <summary>
    ''' Projects the cursor radially onto the circle of the given radius centered at rx,ry. Example:
    ''' center (0,0), radius 5, cursor (6,8): S = 10, result (3,4). A cursor exactly at the center
    ''' makes S zero and the results non-finite.
    ''' </summary>
    Public Sub PointOnCircle(ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal radius As Single, ByVal rx As Single, ByVal ry As Single, ByRef thisX As Single, ByRef thisY As Single)
        Dim dx, dy As Single
        Dim S As Single
        dx = thisCursorX - rx
        dy = thisCursorY - ry
        S = Math.Sqrt((dx * dx) + (dy * dy))
        thisX = rx + (dx * radius / S)
        thisY = ry + (dy * radius / S)
    End Sub

    ''' <summary>
    ''' Classifies where the cursor lies relative to the object at the first point, returning -2,
    ''' -1, 0, 1 or 2. The sign is the sign of dot. The magnitude is 2 when N and dot share a sign
    ''' (an N of zero counts as negative) and 1 otherwise. A dot of zero gives 0, which is also the
    ''' result for any kc not listed, since N and dot then stay 0.
    ''' </summary>
    Public Sub SetDirection(ByVal thisFoundObjectRow As Integer, ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal thisPointFirstX As Single, ByVal thisPointFirstY As Single, ByRef ThisDirection1 As Integer)
        If onerrflag Then On Error Resume Next
        Dim N, dot As Single
        Dim deltaX, deltaY As Single
        Dim perpX, perpY As Single
        Dim rx1, ry1, rx2, ry2 As Single
        Dim DirectionObject As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(thisFoundObjectRow)

        Select Case DirectionObject.kc
            Case 0, 1, 8
                rx1 = DirectionObject.x1
                ry1 = DirectionObject.y1
                rx2 = DirectionObject.x2
                ry2 = DirectionObject.y2
                ' For a nearly vertical line the endpoints are ordered so the reference direction
                ' runs from lower to higher y, whichever end is stored first.
                If Math.Abs(rx2 - rx1) < 0.00000001 Then
                    If DirectionObject.y1 > DirectionObject.y2 Then
                        TOMSWAP(rx1, rx2)
                        TOMSWAP(ry1, ry2)
                    End If
                End If
                deltaX = rx2 - rx1
                deltaY = ry2 - ry1
                ' perpX,perpY is the first point offset by the line direction rotated 90 degrees.
                ' N therefore gives the cursor's side of the perpendicular through the first
                ' point, ahead of or behind it along the line, and dot gives its side of the line
                ' itself.
                perpX = thisPointFirstX - deltaY
                perpY = thisPointFirstY + deltaX
                SignedDistance(thisCursorX, thisCursorY, thisPointFirstX, thisPointFirstY, perpX, perpY, N) 'Compute Distance between point p0 and line between p1 and p2
                SignedDistance(thisCursorX, thisCursorY, rx1, ry1, rx2, ry2, dot) ' Compute direction

            Case 2
                ' For an arc the reference is the radius from the first point to the center. The
                ' perpendicular is rotated one way or the other depending on the sign of deltaX,
                ' and N is negated in the same case. Here dot is measured against the
                ' perpendicular and N against the radius, the reverse of the line case.
                deltaX = DirectionObject.x3 - thisPointFirstX
                deltaY = DirectionObject.y3 - thisPointFirstY
                If deltaX >= 0 Then
                    perpX = thisPointFirstX - deltaY
                    perpY = thisPointFirstY + deltaX
                Else
                    perpX = thisPointFirstX + deltaY
                    perpY = thisPointFirstY - deltaX
                End If
                SignedDistance(thisCursorX, thisCursorY, thisPointFirstX, thisPointFirstY, perpX, perpY, dot) 'compute direction
                SignedDistance(thisCursorX, thisCursorY, thisPointFirstX, thisPointFirstY, DirectionObject.x3, DirectionObject.y3, N) 'Compute Distance between point p0 and line between p1 and p2
                If deltaX >= 0 Then N = -N
            Case 3
                ' The first point counts as the spiral center when it is within 0.001 of x1,y1,
                ' with the x and y gaps summed.
                If Math.Abs(thisPointFirstX - DirectionObject.x1) + Math.Abs(thisPointFirstY - DirectionObject.y1) < 0.001 Then
                    'the mouse is positioned on center. Rotate it
                    CalcSpiralRadius(DirectionObject.x1, DirectionObject.y1, DirectionObject.x3, _
                    DirectionObject.y3, DirectionObject.z3, DirectionObject.x2, DirectionObject.y2)
                    ' After CalcSpiralRadius is given x1,y1,x3,y3,z3 and DirectionObject's x2,y2,
                    ' those x2,y2 are read as the point that fixes the reference direction.
                    deltaX = DirectionObject.x2 - thisPointFirstX
                    deltaY = DirectionObject.y2 - thisPointFirstY
                    If deltaX >= 0 Then
                        rx1 = thisPointFirstX - deltaY
                        ry1 = thisPointFirstY + deltaX
                    Else
                        rx1 = thisPointFirstX + deltaY
                        ry1 = thisPointFirstY - deltaX
                    End If
                    rx2 = DirectionObject.x1
                    ry2 = DirectionObject.y1
                Else
                    ' Otherwise the reference line runs from x2,y2 to a point offset from x1,y1 by
                    ' one eighth of the screen's CRScale at angle z3, with the cosine subtracted
                    ' and the sine added.
                    rx1 = DirectionObject.x2
                    ry1 = DirectionObject.y2
                    rx2 = DirectionObject.x1 - (Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 8) * Math.Cos(DirectionObject.z3)
                    ry2 = DirectionObject.y1 + (Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 8) * Math.Sin(DirectionObject.z3)
                End If
                deltaX = rx2 - rx1
                deltaY = ry2 - ry1
                perpX = thisPointFirstX - deltaY
                perpY = thisPointFirstY + deltaX
                SignedDistance(thisCursorX, thisCursorY, thisPointFirstX, thisPointFirstY, perpX, perpY, N) 'Compute Distance between point p0 and line between p1 and p2
                SignedDistance(thisCursorX, thisCursorY, rx1, ry1, rx2, ry2, dot)
        End Select
        If Math.Sign(dot) < 0 Then
            If Math.Sign(N) > 0 Then
                ThisDirection1 = 1
            Else
                ThisDirection1 = 2
            End If
            ThisDirection1 = ThisDirection1 * Math.Sign(dot)
        Else
            If Math.Sign(N) > 0 Then
                ThisDirection1 = 2
            Else
                ThisDirection1 = 1
            End If
            ThisDirection1 = ThisDirection1 * Math.Sign(dot)
        End If
    End Sub

    ''' <summary>
    ''' Finds a point on the line object matched to the cursor along one axis and interpolates its
    ''' elevation. For slopes between -1 and 1 the cursor x is kept and y comes from the line; for
    ''' steeper slopes the cursor y is kept and x is solved, avoiding division by a small slope. Z
    ''' is the planar distance from an end, divided by the line length a, times the DX from
    ''' CalcLine. Example: slope 0.5, intercept 0, line (0,0)-(10,5), cursor (4,9): point (4,2), b/a
    ''' = 0.4, z = z1 + 0.4·DX.
    ''' </summary>
    Public Sub GetLinePoint(ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal thisobject As ObjectType, ByRef glpPx1 As Single, ByRef glpPy1 As Single, ByRef glpPz1 As Single)
        If onerrflag Then On Error Resume Next
        Dim a As Single
        Dim b As Single
        Dim a1 As Single
        Dim a2 As Single
        Dim DX As Single
        Dim LineSlope, LineIntercept As Single
        CalcLine(thisobject.x1, thisobject.y1, thisobject.z1, thisobject.x2, thisobject.y2, thisobject.z2, LineSlope, LineIntercept, a1, a2, DX)
        If LineSlope <= 1 And LineSlope >= 0 Then
            glpPx1 = thisCursorX
            glpPy1 = LineSlope * glpPx1 + LineIntercept
        End If
        If LineSlope >= -1 And LineSlope <= 0 Then
            glpPx1 = thisCursorX
            glpPy1 = LineSlope * glpPx1 + LineIntercept
        End If
        If LineSlope > 1 Or LineSlope < -1 Then
            glpPy1 = thisCursorY
            glpPx1 = (glpPy1 - LineIntercept) / LineSlope
        End If
        a = CheckZero(Math.Sqrt(((thisobject.x2 - thisobject.x1) ^ 2) + ((thisobject.y2 - thisobject.y1) ^ 2)))
        ' Strictly between x1 and x2 with x1 the smaller, the distance is measured from the first
        ' end and added to z1. Left of x1 it is measured from the second end and subtracted from
        ' z2. Every other case, including x1 greater than x2, measures from the first end.
        If (thisobject.x1 < glpPx1 And thisobject.x2 > glpPx1) Then
            b = (Math.Sqrt(((glpPx1 - thisobject.x1) ^ 2) + ((glpPy1 - thisobject.y1) ^ 2)))
            glpPz1 = thisobject.z1 + (DX * b / a)
        Else
            If glpPx1 < thisobject.x1 Then
                b = (Math.Sqrt(((glpPx1 - thisobject.x2) ^ 2) + ((glpPy1 - thisobject.y2) ^ 2)))
                glpPz1 = thisobject.z2 - (DX * b / a)
            Else
                b = (Math.Sqrt(((glpPx1 - thisobject.x1) ^ 2) + ((glpPy1 - thisobject.y1) ^ 2)))
                glpPz1 = thisobject.z1 + (DX * b / a)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the point at arc distance dist from a picked point, plus its elevation. A full
    ''' circle, recognized by betapc 0 and betapt exactly TWOPI, uses the globals FindMouseDownX/Y;
    ''' a partial arc uses foundpointx/foundpointy. The point is placed at angle PSI on the circle
    ''' around x3,y3.
    ''' </summary>
    Public Sub CalcCirclePoint(ByVal thisobject As ObjectType, ByVal dist As Single, ByRef ThisPx1 As Single, ByRef ThisPy1 As Single, ByRef ThisPz1 As Single)

        If onerrflag Then On Error Resume Next
        Dim PXC, PYC, Radi As Single
        Dim FIC, TANFI, PSI As Single
        Dim DZ As Single

        If thisobject.betapc = 0 And thisobject.betapt = TWOPI Then 'implies it is a complete circle
            PXC = CheckZero(thisobject.x3 - FindMouseDownX)
            PYC = CheckZero(thisobject.y3 - FindMouseDownY)
            ' In the full-circle case PSI is only ±dist/radius measured from angle 0, its sign
            ' chosen by the sign of the arctangent of the center-minus-mouse ratio.
            TANFI = Math.Atan(PYC / PXC)
            If TANFI > 0 Then
                PSI = dist / thisobject.radius ' calculates new beta1c - angle beta
            Else
                PSI = -(dist / thisobject.radius) ' calculates new beta1c - angle beta
            End If
        Else ' Part of a Circular Line
            PXC = CheckZero(thisobject.x3 - foundpointx)
            PYC = CheckZero(thisobject.y3 - foundpointy) 'got to avoid division by zero
            ' TANFI becomes the polar angle of the found point about the center in [0, 2π). Atan
            ' of the ratio covers only a half plane, so negative results are lifted by 2π, and a
            ' found point left of the center (PXC > 0) gets π more. Example: center (0,0), found
            ' (-1,1): Atan(-1) = -π/4, +2π, +π, -2π gives 3π/4.
            TANFI = Math.Atan(PYC / PXC)
            If TANFI < 0 Then
                TANFI = TANFI + TWOPI ' take mod 2PI
            End If
            ' Determine if selected point is past 180 degrees
            If PXC > 0 Then ' point is in quadrant 2 or 3
                TANFI = TANFI + Math.PI ' take mod 2PI with the real beta1c angle
                If TANFI > TWOPI Then TANFI = TANFI - TWOPI
                ' A found angle matching betapc within the tolerance is treated as the start end,
                ' so the step is subtracted; otherwise it is added.
                If Math.Abs(TANFI - thisobject.betapc) > 0.01 Then ' means it's beta2c now
                    PSI = TANFI + (dist / thisobject.radius) ' calculates new beta2c - angle beta
                Else
                    PSI = TANFI - (dist / thisobject.radius) ' calculates new beta1c - angle beta
                End If
            Else ' point is in quadrant 1 or 4
                If TANFI > thisobject.betapc + 0.00001 Or TANFI < thisobject.betapc - 0.0001 Then ' means it's beta2c now
                    PSI = TANFI + (dist / thisobject.radius) ' calculates new beta2c - angle beta
                Else
                    PSI = TANFI - (dist / thisobject.radius) ' calculates new beta1c - angle beta
                End If
            End If
        End If

        ThisPx1 = thisobject.x3 + (thisobject.radius * Math.Cos(PSI))
        ThisPy1 = thisobject.y3 + (thisobject.radius * Math.Sin(PSI))
        ' The elevation is the fraction of the sweep from betapc to the found angle TANFI, not to
        ' PSI, times z2 - z1, with both angles passed through CalcCircleDelta.
        Radi = thisobject.betapt
        CalcCircleDelta(thisobject.betapc, Radi)
        DZ = thisobject.z2 - thisobject.z1
        FIC = TANFI
        CalcCircleDelta(thisobject.betapc, FIC)
        ThisPz1 = (thisobject.z1 + (DZ * FIC / CheckZero(Radi)))

    End Sub
    ''' <summary>
    ''' Converts thisbeta into the angle swept from ThisBetaPC down to thisbeta, wrapping through
    ''' 2π. Example: ThisBetaPC 1 and thisbeta 0.5 give 0.5; thisbeta 2 gives 1 + 2π - 2 = 5.283.
    ''' Values up to 0.0001 above ThisBetaPC take the non-wrapping branch and come out slightly
    ''' negative.
    ''' </summary>
    Public Sub CalcCircleDelta(ByVal ThisBetaPC As Single, ByRef thisbeta As Single)
        If onerrflag Then On Error Resume Next
        If thisbeta > ThisBetaPC + 0.0001 Then
            thisbeta = ThisBetaPC + TWOPI - thisbeta
        Else
            thisbeta = ThisBetaPC - thisbeta
        End If
    End Sub

    ''' <summary>
    ''' Places the cursor's angle about x3,y3, from CalcCircleAngle, on the circle. It interpolates
    ''' elevation by the angle swept down from betapc to that angle, divided by the total sweep
    ''' radi. Example: betapc π, betapt 0, cursor at π/2: radi = π and z = z1 + dz·0.5.
    ''' </summary>
    Public Sub GetCirclePoint(ByVal thisCursorX As Single, ByVal thisCursorY As Single, ByVal thisobject As ObjectType, ByRef GCPpx1 As Single, ByRef GCPpy1 As Single, ByRef GCPpz1 As Single)
        If onerrflag Then On Error Resume Next
        Dim radi As Single
        Dim dz, fi As Single
        If thisobject.betapc = 0 And thisobject.betapt = TWOPI Then
            radi = TWOPI
        Else
            radi = thisobject.betapt
            CalcCircleDelta(thisobject.betapc, radi)
        End If
        CalcCircleAngle(thisCursorX, thisCursorY, thisobject.x3, thisobject.y3, fi)
        GCPpx1 = thisobject.radius * Math.Cos(fi) + thisobject.x3
        GCPpy1 = thisobject.radius * Math.Sin(fi) + thisobject.y3
        dz = thisobject.z2 - thisobject.z1
        ' When fi equals betapc exactly, the wrapped branch is taken and the sweep counts as a
        ' full 2π.
        If thisobject.betapc > fi Then
            GCPpz1 = thisobject.z1 + (dz * (thisobject.betapc - fi) / CheckZero(radi))
        Else
            GCPpz1 = thisobject.z1 + (dz * (thisobject.betapc + TWOPI - fi) / CheckZero(radi))
        End If

    End Sub

End Module
