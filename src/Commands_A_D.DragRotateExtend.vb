' Turns a drag on a selected object's handle into an edit of that object in the current drawing.
' DragHandles resets the working copy in dragobject from fixedobject and routes by the handle
' number in PicDragged to freehand, rotate or extend logic, and the meaning of handles 20 to 28
' differs by object kind. DragRotate and DragExtend reshape dragobject from the cursor position in
' dragoverx, dragovery, some kinds pivoting on rotatex, rotatey. GetFigureRotationPoint finds the
' end of an object lying at a clicked point and also stores it in the module-wide grotate fields.
' Groups are handled as a GroupType from GetFigureGroup: FigureGroupRotate transforms its members,
' FigureGroupDraw previews them, and DragRotate saves them back with SaveObject before adjusting
' nested figures recursively.
Option Strict Off
Option Explicit On
Partial Module Commands_A_D
    ''' <summary>
    ''' Picks the end of the object in row thisrotatefoundrow that lies at the clicked point (findx,
    ''' findy), and returns its coordinates and an end number through the ByRef arguments. A point
    ''' matches when the sum of its x and y differences from the click is under a small tolerance; z
    ''' plays no part in the test. Whatever the outputs end up as, they are also copied to the
    ''' grotate module fields at the end.
    ''' </summary>
    Public Sub GetFigureRotationPoint(ByVal thisrotatefoundrow As Integer, ByVal findx As Single, ByVal findy As Single, ByRef thisrotatex As Single, ByRef thisrotatey As Single, ByRef thisrotatez As Single, ByRef thisrotateend As Integer)
        With Drawings(CurrentDrawingIndex).ObjectArray(thisrotatefoundrow)
            Select Case .kc
                Case 1, 2, 7
                    ' Kinds 1, 2 and 7: x1,y1 is end 1 when within 0.00001 of the click, e.g. a
                    ' click at (10.000003, 5) against (10, 5) sums to 0.000003 and picks end 1;
                    ' any other click falls to end 2 without testing x2,y2 at all.
                    If System.Math.Abs(.x1 - findx) + System.Math.Abs(.y1 - findy) < 0.00001 Then
                        thisrotateend = 1
                        thisrotatex = .x1
                        thisrotatey = .y1
                        thisrotatez = .z1
                    Else
                        thisrotateend = 2
                        thisrotatex = .x2
                        thisrotatey = .y2
                        thisrotatez = .z2
                    End If
                Case 3
                    ' Polylines test x2,y2 first and call that end 1, with a tighter 0.000001
                    ' tolerance; a click anywhere else yields x1,y1 as end 2.
                    If System.Math.Abs(.x2 - findx) + System.Math.Abs(.y2 - findy) < 0.000001 Then
                        thisrotateend = 1
                        thisrotatex = .x2
                        thisrotatey = .y2
                        thisrotatez = .z2
                    Else
                        thisrotateend = 2
                        thisrotatex = .x1
                        thisrotatey = .y1
                        thisrotatez = .z1
                    End If
                Case 4 'text note
                    ' Text notes pivot on x1,y1 regardless of where the click was.
                    thisrotateend = 1
                    thisrotatex = .x1
                    thisrotatey = .y1
                    thisrotatez = .z1
                Case 5 'dimension
                    thisrotateend = 1
                    thisrotatex = .x1
                    thisrotatey = .y1
                    ' Dimensions pivot on x1,y1 with z forced to 0 rather than taken from z1.
                    thisrotatez = 0
                Case 6 'group
                    'find first line not in as group
                    'or if not line set rotate point to base point
                    Dim groupobjectrow(0) As Integer
                    Dim foundrow As Integer
                    ' GetFigureObjects fills groupobjectrow with the member rows, read here and in
                    ' GetFigureGroup as a count in element 0 followed by rows from index 1.
                    GetFigureObjects(0, CurrentDrawingIndex, thisrotatefoundrow, groupobjectrow)
                    ' A group with no members has nothing to pivot on, so its own base point
                    ' bx1,by1,bz1 is used as end 1.
                    If groupobjectrow(0) <= 0 Then
                        thisrotatex = Drawings(CurrentDrawingIndex).ObjectArray(thisrotatefoundrow).bx1
                        thisrotatey = Drawings(CurrentDrawingIndex).ObjectArray(thisrotatefoundrow).by1
                        thisrotatez = Drawings(CurrentDrawingIndex).ObjectArray(thisrotatefoundrow).bz1
                        thisrotateend = 1
                    Else
                        ' The module-wide FoundObjectRow is preferred; when it is zero or less the
                        ' first member row is used instead.
                        foundrow = FoundObjectRow
                        If foundrow <= 0 Then foundrow = groupobjectrow(1)
                        ' A member that is itself a group pivots on its base point, and in this
                        ' branch thisrotateend keeps the value the caller passed in. Any other
                        ' member is resolved by recursing with the same click point, so the pivot
                        ' comes from that member's own ends.
                        If Drawings(CurrentDrawingIndex).ObjectArray(foundrow).kc = 6 Or foundrow = 0 Then
                            thisrotatex = Drawings(CurrentDrawingIndex).ObjectArray(foundrow).bx1
                            thisrotatey = Drawings(CurrentDrawingIndex).ObjectArray(foundrow).by1
                            thisrotatez = Drawings(CurrentDrawingIndex).ObjectArray(foundrow).bz1
                        Else
                            GetFigureRotationPoint(foundrow, findx, findy, thisrotatex, thisrotatey, thisrotatez, thisrotateend)
                        End If
                    End If
                Case 8
                    ' Kind 8 has four candidate points tested in order: x1,y1 as end 1, x2,y2 as
                    ' end 2, x3,y3 as end 3, and betapc,betapt as end 4 with radius as its z. If
                    ' none is within tolerance, the ByRef outputs keep the values passed in.
                    If System.Math.Abs(.x1 - findx) + System.Math.Abs(.y1 - findy) < 0.00001 Then
                        thisrotatex = .x1
                        thisrotatey = .y1
                        thisrotatez = .z1
                        thisrotateend = 1
                    ElseIf System.Math.Abs(.x2 - findx) + System.Math.Abs(.y2 - findy) < 0.00001 Then
                        thisrotatex = .x2
                        thisrotatey = .y2
                        thisrotatez = .z2
                        thisrotateend = 2
                    ElseIf System.Math.Abs(.x3 - findx) + System.Math.Abs(.y3 - findy) < 0.00001 Then
                        thisrotatex = .x3
                        thisrotatey = .y3
                        thisrotatez = .z3
                        thisrotateend = 3
                    ElseIf System.Math.Abs(.betapc - findx) + System.Math.Abs(.betapt - findy) < 0.00001 Then
                        thisrotatex = .betapc
                        thisrotatey = .betapt
                        thisrotatez = .radius
                        thisrotateend = 4
                    End If
            End Select
        End With
        ' In the group case the recursive call writes these fields first, then this outer call
        ' overwrites grotatefoundrow with the group's own row while keeping the member's
        ' coordinates.
        grotatefoundrow = thisrotatefoundrow
        grotatex = thisrotatex
        grotatey = thisrotatey
        grotatez = thisrotatez
        grotateend = thisrotateend

    End Sub
    ''' <summary>
    ''' Starts each drag step from a fresh copy of fixedobject, so every move is computed from the
    ''' object as it was when the drag began rather than stacking on the previous step. movetooltype
    ''' is cleared here and set to 1 only when a rotation was done.
    ''' </summary>
    Private Sub DragHandles(ByRef thisDragData As DragDataType)
        thisDragData.movetooltype = 0
        'old fixed type changes

        thisDragData.dragobject = thisDragData.fixedobject
        Select Case thisDragData.dragobject.kc
            ' Groups and kind 8 rotate on handles 24 to 27 and move freehand on 20 to 23 or 28;
            ' they have no extend handles.
            Case 6, 8
                Select Case thisDragData.PicDragged 'PtrQueue header 

                    Case 20, 21, 22, 23, 28
                        DragFreehand(thisDragData)
                    Case 24, 25, 26, 27
                        DragRotate(thisDragData)
                        thisDragData.movetooltype = 1
                End Select
            Case Else
                ' Other kinds rotate on 22 and 23 and extend on 24 and 25. A handle number outside
                ' these lists leaves dragobject as the reset copy with nothing else changed.
                Select Case thisDragData.PicDragged 'PtrQueue header 
                    Case 20, 21, 26, 27, 28
                        DragFreehand(thisDragData)
                    Case 22, 23
                        DragRotate(thisDragData)
                        thisDragData.movetooltype = 1
                    Case 24, 25
                        DragExtend(thisDragData)
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Walks the direct children of figure row thisfig and, for each child that is itself a group,
    ''' reduces its Rotation by beta1 scaled by 57.3 when its absolute FillStyle is 3. The recursion
    ''' runs for every group child whatever its FillStyle, so deeper figures are reached even when
    ''' their parent is not adjusted.
    ''' </summary>
    Private Sub RotateFigureChildrenPics(ByVal thisfig As Integer, ByVal beta1 As Single)
        Dim groupobjectrow(0) As Integer
        GetObjects(CurrentDrawingIndex, thisfig, groupobjectrow)
        Dim i, j As Integer
        For j = 1 To groupobjectrow(0)
            i = groupobjectrow(j)
            If Drawings(CurrentDrawingIndex).ObjectArray(i).kc = 6 Then
                If System.Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(i).FillStyle) = 3 Then
                    Drawings(CurrentDrawingIndex).ObjectArray(i).Rotation = Drawings(CurrentDrawingIndex).ObjectArray(i).Rotation - beta1 * 57.3
                End If
                RotateFigureChildrenPics(i, beta1)
            End If
        Next j
    End Sub
    ''' <summary>
    ''' Same walk as RotateFigureChildrenPics, but multiplies radius by dr for group children whose
    ''' absolute FillStyle is 3; a dr of 1 leaves them unchanged and 2 doubles them.
    ''' </summary>
    Private Sub SizeFigureChildrenPics(ByVal thisfig As Integer, ByVal dr As Single)
        Dim groupobjectrow(0) As Integer
        GetObjects(CurrentDrawingIndex, thisfig, groupobjectrow)
        Dim i, j As Integer
        For j = 1 To groupobjectrow(0)
            i = groupobjectrow(j)
            If Drawings(CurrentDrawingIndex).ObjectArray(i).kc = 6 Then
                If System.Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(i).FillStyle) = 3 Then
                    Drawings(CurrentDrawingIndex).ObjectArray(i).radius = Drawings(CurrentDrawingIndex).ObjectArray(i).radius * dr
                End If
                SizeFigureChildrenPics(i, dr)
            End If
        Next j
    End Sub
    ''' <summary>
    ''' Rotates dragobject toward the cursor, with pivot and method chosen by object kind. Lines,
    ''' circles and polylines turn about the end opposite the dragged handle; text notes and
    ''' dimensions measure angles from points of fixedobject; kind 8 and groups turn about rotatex,
    ''' rotatey. Group members are written to the drawing immediately rather than left in
    ''' dragobject.
    ''' </summary>
    Public Sub DragRotate(ByRef thisDragData As DragDataType)
        'Purpose: rotate/move handles in picture (DragRotate)
        Dim R1x, R1y, R1len, newR1x, newR1y As Single
        Dim R2Len As Single
        Dim rotatepointx, rotatepointy, beta1, beta2 As Single
        Dim width, height As Single
        Dim thisGroup As GroupType
        Dim thisFigureObject As ObjectType
        Dim thisObjectRow, k As Integer
        Dim oppositeop As Single
        Dim linex, liney As Single
        Select Case thisDragData.dragobject.kc
            Case 1, 7 'line or text
                ' R1 is the end that stays put: handle 22 moves x1,y1 and keeps x2,y2, handle 23
                ' the reverse.
                Select Case thisDragData.PicDragged 'PtrQueue header
                    Case 22
                        R1x = thisDragData.dragobject.x2
                        R1y = thisDragData.dragobject.y2
                    Case 23
                        R1x = thisDragData.dragobject.x1
                        R1y = thisDragData.dragobject.y1
                End Select
                width = thisDragData.dragobject.x2 - thisDragData.dragobject.x1
                height = thisDragData.dragobject.y2 - thisDragData.dragobject.y1
                ' The original length is kept: the moving end is placed along the direction from
                ' the fixed end to the cursor at that same length. For a line (0,0)-(3,4) of
                ' length 5 dragged by handle 22 to (3,10), R2 is 6 and the new offset is (0,5), so
                ' x1,y1 becomes (3,9) while x2,y2 stays (3,4).
                R1len = System.Math.Sqrt(CheckZero(width * width + height * height)) 'length of R1 ray
                width = thisDragData.dragoverx - R1x
                height = thisDragData.dragovery - R1y
                R2Len = System.Math.Sqrt(CheckZero(width * width + height * height)) 'length of R2 ray
                newR1x = width * R1len / R2Len 'new length of R1x ray
                newR1y = height * R1len / R2Len 'new length of R1y ray
                Select Case thisDragData.PicDragged 'PtrQueue header
                    Case 22
                        thisDragData.dragobject.x1 = newR1x + R1x
                        thisDragData.dragobject.y1 = newR1y + R1y
                        thisDragData.dragobject.x2 = R1x
                        thisDragData.dragobject.y2 = R1y
                    Case 23
                        thisDragData.dragobject.x1 = R1x
                        thisDragData.dragobject.y1 = R1y
                        thisDragData.dragobject.x2 = newR1x + R1x
                        thisDragData.dragobject.y2 = newR1y + R1y
                End Select
                'fix up rotate end number if the object is  flipped to the opposite orientation from when the
                'user selected a rotate end handle. Otherwise when the dragobjectsnap sub runs with
                'object set to rotate at the fixed end number will be wrong.
                If thisDragData.rotateend > 0 Then
                    ' The swap is tested on the new coordinates alone: whenever rotateend is set
                    ' and x1 now exceeds x2, the number is swapped between 1 and 2, with no check
                    ' of how the line was oriented before the drag.
                    If thisDragData.dragobject.x1 > thisDragData.dragobject.x2 Then
                        If thisDragData.rotateend = 1 Then
                            thisDragData.rotateend = 2
                        Else
                            thisDragData.rotateend = 1
                        End If
                    End If
                End If
            Case 2 'circle or arc
                Select Case thisDragData.PicDragged 'PtrQueue header
                    ' Circles and arcs turn about the opposite end: beta1 is the angle of the
                    ' dragged end and beta2 that of the cursor, both about the pivot, and their
                    ' difference goes to CalcMatrix in mode 3 with twice the pivot coordinates in
                    ' the width and height slots, the same convention used for polylines and group
                    ' members.
                    Case 22
                        rotatepointx = thisDragData.dragobject.x2
                        rotatepointy = thisDragData.dragobject.y2
                        CalcCircleAngle(thisDragData.dragobject.x1, thisDragData.dragobject.y1, rotatepointx, rotatepointy, beta1)
                        CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, rotatepointx, rotatepointy, beta2)
                        width = CType(rotatepointx * 2, Single)
                        height = CType(rotatepointy * 2, Single)
                        oppositeop = beta2 - beta1
                        CalcMatrix(thisDragData.dragobject, 3, oppositeop, 0, 0, 0, 0, width, height, 0, 0)

                    Case 23
                        rotatepointx = thisDragData.dragobject.x1
                        rotatepointy = thisDragData.dragobject.y1
                        CalcCircleAngle(thisDragData.dragobject.x2, thisDragData.dragobject.y2, rotatepointx, rotatepointy, beta1)
                        CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, rotatepointx, rotatepointy, beta2)
                        width = CType(rotatepointx * 2, Single)
                        height = CType(rotatepointy * 2, Single)
                        oppositeop = beta2 - beta1
                        CalcMatrix(thisDragData.dragobject, 3, oppositeop, 0, 0, 0, 0, width, height, 0, 0)
                End Select
            Case 3 'polyline
                ' Same pivot rule as circles, but the angle change is computed once after the
                ' handle-specific setup; any other handle leaves beta1, beta2, width and height at
                ' zero, so a zero change is passed on.
                Select Case thisDragData.PicDragged 'PtrQueue header
                    Case 22
                        width = CType(thisDragData.dragobject.x2 * 2, Single)
                        height = CType(thisDragData.dragobject.y2 * 2, Single)
                        CalcCircleAngle(thisDragData.dragobject.x1, thisDragData.dragobject.y1, thisDragData.dragobject.x2, thisDragData.dragobject.y2, beta1)
                        CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, thisDragData.dragobject.x2, thisDragData.dragobject.y2, beta2)
                    Case 23
                        width = CType(thisDragData.dragobject.x1 * 2, Single)
                        height = CType(thisDragData.dragobject.y1 * 2, Single)
                        CalcCircleAngle(thisDragData.dragobject.x2, thisDragData.dragobject.y2, thisDragData.dragobject.x1, thisDragData.dragobject.y1, beta1)
                        CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, thisDragData.dragobject.x1, thisDragData.dragobject.y1, beta2)
                End Select
                oppositeop = beta2 - beta1
                CalcMatrix(thisDragData.dragobject, 3, oppositeop, 0, 0, 0, 0, width, height, 0, 0)
            Case 4 'text note
                ' A note with FillStyle 1 or less is simply moved to the cursor; other notes
                ' rotate about x1,y1 of the original, measuring the start angle from its bx2,by1
                ' corner.
                If thisDragData.dragobject.FillStyle <= 1 Then
                    thisDragData.dragobject.x1 = thisDragData.dragoverx
                    thisDragData.dragobject.y1 = thisDragData.dragovery
                Else
                    CalcCircleAngle(thisDragData.fixedobject.bx2, thisDragData.fixedobject.by1, thisDragData.fixedobject.x1, thisDragData.fixedobject.y1, beta1)
                    CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, thisDragData.fixedobject.x1, thisDragData.fixedobject.y1, beta2)
                    ' The angle change is scaled by 57.29577952, degrees per radian, and
                    ' subtracted from the starting Rotation; only results above 360 are reduced by
                    ' one turn.
                    beta2 = (beta2 - beta1) * 57.29577952
                    thisDragData.dragobject.Rotation = thisDragData.fixedobject.Rotation - beta2
                    If thisDragData.dragobject.Rotation > 360 Then
                        thisDragData.dragobject.Rotation = thisDragData.dragobject.Rotation - 360
                    End If
                End If
            Case 5 'dimension
                ' Dimensions set Rotation the same way as rotated notes, except that the start
                ' angle is measured about rotatex, rotatey while the cursor angle is measured
                ' about x1,y1 of the original.
                CalcCircleAngle(thisDragData.fixedobject.bx2, thisDragData.fixedobject.by1, thisDragData.rotatex, thisDragData.rotatey, beta1)
                CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, thisDragData.fixedobject.x1, thisDragData.fixedobject.y1, beta2)
                beta2 = (beta2 - beta1) * 57.29577952
                thisDragData.dragobject.Rotation = thisDragData.fixedobject.Rotation - beta2
                If thisDragData.dragobject.Rotation > 360 Then
                    thisDragData.dragobject.Rotation = thisDragData.dragobject.Rotation - 360
                End If
            Case 6 'group
                'rotate objects in the group
                If dragflag = DragType.DragHandle Then
                    'find first line not in as group
                    thisGroup = GetFigureGroup(CurrentDrawingIndex, thisDragData.DragObjectRow)
                    For k = 0 To thisGroup.FigureObjects.Count - 1
                        'get x1,y1 of the end of thisline that was selected
                        'it could change.
                        thisFigureObject = thisGroup.FigureObjects(k)
                        thisObjectRow = thisGroup.FigureObjectObjectNumbers(k)
                        If thisDragData.rotatefoundrow = thisObjectRow And thisFigureObject.kc = 1 Then
                            If thisDragData.rotateend = 1 Then
                                linex = thisFigureObject.x1
                                liney = thisFigureObject.y1
                            Else
                                linex = thisFigureObject.x2
                                liney = thisFigureObject.y2
                            End If
                        End If
                    Next k

                    ' beta2 is passed ByRef, so after this call it holds the angle change
                    ' FigureGroupRotate applied, which is reused for the nested figures below.
                    FigureGroupRotate(thisDragData, CurrentDrawingIndex, thisDragData.DragObjectRow, thisGroup, beta2)
                    'save figure record
                    SaveObject(thisGroup.Figure, 1, thisDragData.DragObjectRow, False, "", False, CurrentDrawingIndex)

                    'find first line not in as group
                    'get x1,y1 of this line that was rotated
                    For k = 0 To thisGroup.FigureObjects.Count - 1
                        thisFigureObject = thisGroup.FigureObjects(k)
                        If thisFigureObject.kc > 0 Then
                            ' FigureObjectObjectNumbers runs parallel to FigureObjects, so index k
                            ' gives the row each rotated member is saved into; members of kind 0
                            ' or less are not saved.
                            thisObjectRow = thisGroup.FigureObjectObjectNumbers(k)
                            SaveObject(thisFigureObject, 1, thisObjectRow, False, "", False, CurrentDrawingIndex)
                            ' If the remembered end of the tracked line moved by more than 0.00001
                            ' in x or y, the rotation carried it away and the end number is
                            ' swapped between 1 and 2.
                            If thisDragData.rotatefoundrow = thisObjectRow And thisFigureObject.kc = 1 Then
                                If thisDragData.rotateend = 1 Then
                                    If System.Math.Abs(linex - thisFigureObject.x1) > 0.00001 Or System.Math.Abs(liney - thisFigureObject.y1) > 0.00001 Then
                                        If thisDragData.rotateend = 1 Then
                                            thisDragData.rotateend = 2
                                        Else
                                            thisDragData.rotateend = 1
                                        End If
                                    End If
                                Else
                                    If System.Math.Abs(linex - thisFigureObject.x2) > 0.00001 Or System.Math.Abs(liney - thisFigureObject.y2) > 0.00001 Then
                                        If thisDragData.rotateend = 1 Then
                                            thisDragData.rotateend = 2
                                        Else
                                            thisDragData.rotateend = 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next k
                    'rotate any figures inside this figure
                    RotateFigureChildrenPics(thisDragData.DragObjectRow, beta2)
                End If
            Case 8 'pline
                Select Case thisDragData.PicDragged 'PtrQueue header
                    ' The dragged handle picks the point whose angle about rotatex, rotatey is the
                    ' start angle: 24 uses betapc,betapt, 25 x3,y3, 26 x1,y1 and 27 x2,y2.
                    Case 24
                        rotatepointx = thisDragData.dragobject.betapc
                        rotatepointy = thisDragData.dragobject.betapt
                    Case 25
                        rotatepointx = thisDragData.dragobject.x3
                        rotatepointy = thisDragData.dragobject.y3
                    Case 26
                        rotatepointx = thisDragData.dragobject.x1
                        rotatepointy = thisDragData.dragobject.y1
                    Case 27
                        rotatepointx = thisDragData.dragobject.x2
                        rotatepointy = thisDragData.dragobject.y2

                End Select
                CalcCircleAngle(rotatepointx, rotatepointy, thisDragData.rotatex, thisDragData.rotatey, beta1)
                CalcCircleAngle(thisDragData.dragoverx, thisDragData.dragovery, thisDragData.rotatex, thisDragData.rotatey, beta2)
                ' The angle passed to RotatePoint is the object's Rotation plus the angle change;
                ' each of the four stored points, including betapc,betapt with radius as its z, is
                ' turned about rotatex, rotatey and written back in place.
                beta1 = thisDragData.dragobject.Rotation + (beta2 - beta1)
                RotatePoint(0, beta1, thisDragData.dragobject.x1, thisDragData.dragobject.y1, thisDragData.dragobject.z1, thisDragData.rotatex, thisDragData.rotatey, 0, thisDragData.dragobject.x1, thisDragData.dragobject.y1, thisDragData.dragobject.z1)
                RotatePoint(0, beta1, thisDragData.dragobject.x2, thisDragData.dragobject.y2, thisDragData.dragobject.z2, thisDragData.rotatex, thisDragData.rotatey, 0, thisDragData.dragobject.x2, thisDragData.dragobject.y2, thisDragData.dragobject.z2)
                RotatePoint(0, beta1, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.z3, thisDragData.rotatex, thisDragData.rotatey, 0, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.z3)
                RotatePoint(0, beta1, thisDragData.dragobject.betapc, thisDragData.dragobject.betapt, thisDragData.dragobject.radius, thisDragData.rotatex, thisDragData.rotatey, 0, thisDragData.dragobject.betapc, thisDragData.dragobject.betapt, thisDragData.dragobject.radius)
        End Select
        thisDragData.dragobject = thisDragData.dragobject
    End Sub
    ''' <summary>
    ''' Draws a preview of a group while it is dragged: the members are first rotated or sized from
    ''' the current drag data, then each member with a kind above 0 is drawn with one black pen. The
    ''' pen takes its colour and style from the first member's layer and style, and the Using block
    ''' disposes it after the loop.
    ''' </summary>
    Public Sub FigureGroupDraw(ByVal axistype As Integer, ByVal thisDrawType As Integer, ByVal g As System.Drawing.Graphics, ByVal thisDD As DragDataType, ByVal thisDrawingIndex As Integer, ByVal w As Integer, ByVal h As Integer, ByVal thisFigureGroup As GroupType)
        Dim thisFigureObject As ObjectType
        Dim k As Integer

        Select Case thisDrawType
            Case DragType.DragRotate
                ' A rotate drag previews through FigureGroupRotate and every other draw type
                ' through FigureGroupSize; the literal 0 given for the ByRef angle means the angle
                ' computed there is discarded.
                FigureGroupRotate(thisDD, thisDrawingIndex, thisDD.DragObjectRow, thisFigureGroup, 0)
            Case Else
                FigureGroupSize(thisDD, thisDrawingIndex, thisDD.DragObjectRow, thisFigureGroup, 0)
        End Select

        ' An empty group draws nothing; the pen is only created when there is at least one member
        ' to style it from.
        If thisFigureGroup.FigureObjects.Count > 0 Then
            thisFigureObject = New ObjectType
            Using blackpen As New System.Drawing.Pen(System.Drawing.Color.Black)
                SetPenColorStyle(0, g, blackpen, thisDrawingIndex, thisFigureGroup.FigureObjects(0).layer, thisFigureGroup.FigureObjects(0).Style)
                ' Scaling is set from the drawing's screen corner and CRScale before any member is
                ' drawn, and DrawObject receives the same values for each member.
                SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(thisDrawingIndex).DrawScreen.CornerX, Drawings(thisDrawingIndex).DrawScreen.CornerY, Drawings(thisDrawingIndex).DrawScreen.CRScale)

                For k = 0 To thisFigureGroup.FigureObjects.Count - 1
                    thisFigureObject = thisFigureGroup.FigureObjects(k)
                    If thisFigureObject.kc > 0 Then
                        DrawObject(2, axistype, thisDrawingIndex, thisFigureObject, g, blackpen, w, h, Drawings(thisDrawingIndex).DrawScreen.CRScale, Drawings(thisDrawingIndex).DrawScreen.CornerX, Drawings(thisDrawingIndex).DrawScreen.CornerY, False)
                    End If
                Next k
            End Using
        End If
    End Sub
    ''' <summary>
    ''' Turns every member of thisGroup about rotatex, rotatey by the angle between a dragged
    ''' bounding-box corner of fixedobject and the cursor, and hands that angle back through beta1.
    ''' </summary>
    Public Sub FigureGroupRotate(ByVal thisDD As DragDataType, ByVal thisdrawingindex As Integer, ByVal thisfigureindex As Integer, ByRef thisGroup As GroupType, ByRef beta1 As Single)
        Dim beta2 As Single
        Dim DragOverX As Single = thisDD.dragoverx
        Dim DragOverY As Single = thisDD.dragovery
        Dim width, height As Single
        Dim thisFigureObject As ObjectType
        Dim handleX As Single
        Dim handleY As Single
        Dim i As Integer
        Select Case thisDD.PicDragged
            ' Handles 24 to 27 choose the corner: 24 is bx1,by1, 25 bx2,by1, 26 bx1,by2 and 27
            ' bx2,by2. Any other handle leaves the start point at 0,0.
            Case 24 'use bounding box rotate
                handleX = thisDD.fixedobject.bx1
                handleY = thisDD.fixedobject.by1
            Case 25 'use bounding box rotate
                handleX = thisDD.fixedobject.bx2
                handleY = thisDD.fixedobject.by1
            Case 26 'use bounding box rotate
                handleX = thisDD.fixedobject.bx1
                handleY = thisDD.fixedobject.by2
            Case 27 'use bounding box rotate
                handleX = thisDD.fixedobject.bx2
                handleY = thisDD.fixedobject.by2
        End Select
        CalcCircleAngle(handleX, handleY, thisDD.rotatex, thisDD.rotatey, beta1) 'get beta1, beta2, for line
        CalcCircleAngle(DragOverX, DragOverY, thisDD.rotatex, thisDD.rotatey, beta2) 'get beta1, beta2, for line
        ' beta1 now holds the change from the corner's angle to the cursor's angle; it is both the
        ' amount applied below and the value returned to the caller.
        beta1 = beta2 - beta1   'mouse is beyond pic end handle
        width = CType(thisDD.rotatex * 2, Single)
        height = CType(thisDD.rotatey * 2, Single)
        ' Members with kind 0 or less are left untransformed, and each entry is assigned back into
        ' the list so the group holds the transformed object.
        For i = 0 To thisGroup.FigureObjects.Count - 1
            thisFigureObject = thisGroup.FigureObjects(i)
            If thisFigureObject.kc > 0 Then
                CalcMatrix(thisFigureObject, 3, beta1, 0, 0, 0, 0, width, height, 0, 0)
            End If
            thisGroup.FigureObjects(i) = thisFigureObject
        Next i
        ' A figure whose absolute FillStyle is 3 also records the turn in its own Rotation, scaled
        ' by 57.3 as in RotateFigureChildrenPics.
        If System.Math.Abs(thisGroup.Figure.FillStyle) = 3 Then
            thisGroup.Figure.Rotation = thisGroup.Figure.Rotation - beta1 * 57.3
        End If
    End Sub
    ''' <summary>
    ''' Builds a GroupType for a figure: its own record, the member objects read from the drawing,
    ''' and, at matching positions, their row numbers. Members keep the order GetFigureObjects lists
    ''' them in, and a figure with no members gives two empty lists.
    ''' </summary>
    Public Function GetFigureGroup(ByVal thisdrawingindex As Integer, ByVal thisfigureindex As Integer) As GroupType
        Dim returngroup As New GroupType
        Dim thisFigureObject As ObjectType
        Dim figureobjectrow(0) As Integer
        Dim thisFigureObjects As New List(Of ObjectType)
        Dim thisFigureObjectsObjectNumbers As New List(Of Integer)
        Dim i As Integer
        GetFigureObjects(0, thisdrawingindex, thisfigureindex, figureobjectrow)
        For i = 1 To figureobjectrow(0)
            thisFigureObject = Drawings(thisdrawingindex).ObjectArray(figureobjectrow(i))
            thisFigureObjects.Add(thisFigureObject)
            thisFigureObjectsObjectNumbers.Add(figureobjectrow(i))
        Next i
        returngroup.Figure = Drawings(thisdrawingindex).ObjectArray(thisfigureindex)
        returngroup.FigureObjects = thisFigureObjects
        returngroup.FigureObjectObjectNumbers = thisFigureObjectsObjectNumbers
        Return returngroup
    End Function
    ''' <summary>
    ''' Stretches or reshapes dragobject toward the cursor, with per-kind rules: lines keep
    ''' direction and change length, arcs move an end around the circle, polylines are rescaled, and
    ''' text notes and dimensions move or change a size value.
    ''' </summary>
    Public Sub DragExtend(ByRef thisDragData As DragDataType)
        Dim beta1 As Single

        Dim ptirx, ptiry, width, height As Single
        Dim newpx, newpy As Single
        Dim pex, pey As Single
        Dim pexp2pointx, pexpointy As Single
        Dim m, mx, my, b As Single
        Dim oppositeop As Single
        Dim sx, sy, foundwidth, dw, dh As Single
        Dim d2 As Single
        Dim d1 As Single
        Select Case thisDragData.dragobject.kc
            Case 1, 7 'line or text
                'dragpointend = handle position line
                'dragovery =  dragoverx y in line
                Select Case thisDragData.PicDragged 'PtrQueue header
                    ' The end not being dragged stays fixed: handle 24 moves x1,y1 and keeps
                    ' x2,y2, handle 25 the reverse.
                    Case 24
                        ptirx = thisDragData.dragobject.x2
                        ptiry = thisDragData.dragobject.y2
                    Case 25
                        ptirx = thisDragData.dragobject.x1
                        ptiry = thisDragData.dragobject.y1
                End Select
                width = thisDragData.dragobject.x2 - thisDragData.dragobject.x1
                height = thisDragData.dragobject.y2 - thisDragData.dragobject.y1
                d2 = System.Math.Sqrt(CheckZero(width * width + height * height))
                ' With snap on, the moved end slides along the line's equation from CalcLine, y =
                ' mx·x + my: for slopes from -1 to 1 the cursor's x is kept and y computed, for
                ' steeper slopes the cursor's y is kept and x solved, so the division is by a
                ' slope above 1 in size.
                If Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn = 1 Then
                    CalcLine(thisDragData.dragobject.x1, thisDragData.dragobject.y1, 0, thisDragData.dragobject.x2, thisDragData.dragobject.y2, 0, mx, my, m, b, oppositeop) 'find new endpoint of modified object
                    If mx <= 1 And mx >= -1 Then
                        newpx = thisDragData.dragoverx
                        newpy = mx * newpx + my
                    End If
                    If System.Math.Abs(mx) > 1 Then
                        newpy = thisDragData.dragovery
                        newpx = (newpy - my) / mx
                    End If
                    Select Case thisDragData.PicDragged 'PtrQueue header
                        Case 24
                            thisDragData.dragobject.x1 = newpx
                            thisDragData.dragobject.y1 = newpy
                        Case 25
                            thisDragData.dragobject.x2 = newpx
                            thisDragData.dragobject.y2 = newpy
                    End Select
                Else
                    ' With snap off, the new length is the distance from the fixed end to the
                    ' cursor and the direction stays that of the original line. For a line
                    ' (0,0)-(4,0) dragged by handle 25 to (6,3), d1 is about 6.708 and d2 is 4, so
                    ' x2,y2 becomes about (6.708, 0).
                    pex = thisDragData.dragoverx - ptirx
                    pey = thisDragData.dragovery - ptiry
                    d1 = System.Math.Sqrt(CheckZero(pex * pex + pey * pey))
                    pex = width * d1 / d2 'new x,y
                    pey = height * d1 / d2
                    Select Case thisDragData.PicDragged 'PtrQueue header
                        Case 24
                            ' Handle 24 subtracts the offset because width and height point from
                            ' x1 toward x2, so x1 is placed behind the fixed x2 on the same line.
                            thisDragData.dragobject.x1 = ptirx - pex
                            thisDragData.dragobject.y1 = ptiry - pey
                            thisDragData.dragobject.x2 = ptirx
                            thisDragData.dragobject.y2 = ptiry
                        Case 25
                            thisDragData.dragobject.x1 = ptirx
                            thisDragData.dragobject.y1 = ptiry
                            thisDragData.dragobject.x2 = pex + ptirx
                            thisDragData.dragobject.y2 = pey + ptiry
                    End Select
                End If
            Case 2 'circle or arc
                Select Case thisDragData.PicDragged 'PtrQueue header
                    Case 24 'x1,y1 depend on dragfrom and x2,y2
                        ' The end moves onto the circle at the current radius, in the direction
                        ' from the centre x3,y3 toward the cursor; centre (0,0), radius 2 and
                        ' cursor (3,4) give d2 of 5 and x1,y1 of (1.2, 1.6). Both betapc and
                        ' betapt are then recomputed from the two ends.
                        width = thisDragData.dragoverx - thisDragData.dragobject.x3
                        height = thisDragData.dragovery - thisDragData.dragobject.y3
                        d2 = System.Math.Sqrt(CheckZero(width * width + height * height))
                        pex = width * thisDragData.dragobject.radius / d2
                        pey = height * thisDragData.dragobject.radius / d2
                        thisDragData.dragobject.x1 = pex + thisDragData.dragobject.x3
                        thisDragData.dragobject.y1 = pey + thisDragData.dragobject.y3
                        CalcCircleAngle(thisDragData.dragobject.x1, thisDragData.dragobject.y1, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.betapc)
                        CalcCircleAngle(thisDragData.dragobject.x2, thisDragData.dragobject.y2, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.betapt)

                    Case 25 'x2,y2 depend on dragfrom and x1,y1
                        ' Handle 25 does the same for x2,y2, and both angles are again recomputed
                        ' so they match the moved end.
                        width = thisDragData.dragoverx - thisDragData.dragobject.x3
                        height = thisDragData.dragovery - thisDragData.dragobject.y3
                        d2 = System.Math.Sqrt(CheckZero(width * width + height * height))
                        pex = width * thisDragData.dragobject.radius / d2
                        pey = height * thisDragData.dragobject.radius / d2
                        thisDragData.dragobject.x2 = pex + thisDragData.dragobject.x3
                        thisDragData.dragobject.y2 = pey + thisDragData.dragobject.y3
                        CalcCircleAngle(thisDragData.dragobject.x1, thisDragData.dragobject.y1, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.betapc)
                        CalcCircleAngle(thisDragData.dragobject.x2, thisDragData.dragobject.y2, thisDragData.dragobject.x3, thisDragData.dragobject.y3, thisDragData.dragobject.betapt)
                End Select
            Case 3 'polyline
                'dragpointx,y = to fixed point on extend line
                '.dragoverx,y
                Select Case thisDragData.PicDragged 'PtrQueue header
                    Case 24
                        pexp2pointx = thisDragData.dragobject.x2
                        pexpointy = thisDragData.dragobject.y2
                    Case 25
                        pexp2pointx = thisDragData.dragobject.x1
                        pexpointy = thisDragData.dragobject.y1
                End Select
                'get bax,bay,d1=length of polyline
                width = thisDragData.dragobject.x2 - thisDragData.dragobject.x1
                height = thisDragData.dragobject.y2 - thisDragData.dragobject.y1
                ' d1 is the current length between x1,y1 and x2,y2 and d2 the distance from the
                ' fixed end to the cursor; sx = d2 / d1 is the scale factor, so dragging out to
                ' twice the length gives 2.
                d1 = System.Math.Sqrt(width * width + height * height)
                'get d2 length of handletoext
                width = pexp2pointx - thisDragData.dragoverx
                height = pexpointy - thisDragData.dragovery
                d2 = System.Math.Sqrt(width * width + height * height)
                sx = d2 / d1
                beta1 = sx
                pex = pexp2pointx * 2
                pey = pexpointy * 2
                ' Each fixed coordinate p ends up as p × (1 − sx); with p = 10 and sx = 2, 20 /
                ' (−1) + 10 gives −10.
                pex = pex / (-2 / beta1) + pex / 2 'reverse scale since scale is done relative to basepoint
                pey = pey / (-2 / beta1) + pey / 2 'reverse scale since scale is done relative to basepoint
                ' sy is taken from the module-wide foundpointz value and passed to CalcMatrix
                ' unchanged.
                sy = foundpointz

                'scale picture and paste in polyline
                foundwidth = d1 / thisDragData.dragobject.x3 'scale factor for picture length
                CalcMatrix(thisDragData.dragobject, 1, 0, sx, mx, my, beta1, pex, pey, foundwidth, sy)
            Case 4
                Select thisDragData.dragobject.FillStyle
                    ' FillStyle 0 or 1 moves the note, 2 to 104 change its radius, and any other
                    ' FillStyle, negatives included, leaves the note unchanged.
                    Case 0 To 1 'move text note
                        thisDragData.dragobject.x1 = thisDragData.dragoverx
                        thisDragData.dragobject.y1 = thisDragData.dragovery
                    Case 2 To 104 'text note
                        ' dh is half the distance from the original x2,y2 to the cursor, positive
                        ' when dragovery is less than y2, negative when greater, and zero when
                        ' equal.
                        dh = 0.5 * System.Math.Sign(thisDragData.fixedobject.y2 - thisDragData.dragovery) * System.Math.Sqrt(System.Math.Pow(thisDragData.fixedobject.x2 - thisDragData.dragoverx, 2) + System.Math.Pow(thisDragData.fixedobject.y2 - thisDragData.dragovery, 2))
                        thisDragData.dragobject.radius = thisDragData.dragobject.radius + dh
                        ' radius is clamped to the range CRScale/100 to CRScale×3; with a CRScale
                        ' of 10 that is 0.1 to 30.
                        If thisDragData.dragobject.radius < Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100 Then thisDragData.dragobject.radius = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100
                        If thisDragData.dragobject.radius > Drawings(CurrentDrawingIndex).DrawScreen.CRScale * 3 Then thisDragData.dragobject.radius = Drawings(CurrentDrawingIndex).DrawScreen.CRScale * 3
                End Select
            Case 5
                ' Dimensions change FontSize by half the vertical offset of the cursor from the
                ' original y2, then clamp it to the same CRScale-based range as note radius; a y2
                ' of 8 and cursor y of 4 add 2.
                dw = 0.5 * (thisDragData.fixedobject.y2 - thisDragData.dragovery)
                thisDragData.dragobject.FontSize = thisDragData.dragobject.FontSize + dw
                If thisDragData.dragobject.FontSize < Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100 Then thisDragData.dragobject.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100
                If thisDragData.dragobject.FontSize > Drawings(CurrentDrawingIndex).DrawScreen.CRScale * 3 Then thisDragData.dragobject.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.CRScale * 3
        End Select

        thisDragData.dragobject = thisDragData.dragobject
    End Sub

    ''' <summary>
    ''' Marks row thisobjectIndex for highlighting: the module-wide dragflag and DragObjectRow are
    ''' set first so CommandDrag runs with them in place, then SetHighlightObject is called on that
    ''' row.
    ''' </summary>
    Public Sub SetObjectHighlights(ByVal thisobjectIndex As Integer)
        dragflag = DragType.SetHighlight
        DragObjectRow = thisobjectIndex
        CommandDrag(False, 0, False, 0, 0)
        SetHighlightObject(DragObjectRow)
    End Sub
End Module
