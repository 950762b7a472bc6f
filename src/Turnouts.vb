''' <summary>
''' Fits, trims and copies turnout figures, each made of three line objects that GetTurnoutCoords
''' reduces to four points: point 2 where rows(1) and rows(2) meet, points 1 and 3 at their other
''' ends, and point 4 at the end of rows(3) away from point 2. FindTOoverlap collects existing lines
''' that touch points 1, 3 or 4 at a matching angle, and TrimTurnout cuts such lines back to those
''' points. AlignTurnout and TurnoutFitToLine mirror, rotate and shift every object of a turnout
''' figure to follow existing track. TurnoutFitToLine uses CalcTurnoutAngle's sign to decide whether
''' to mirror. CopyTurnoutFile copies a figure from drawing 11 into the current drawing. All
''' procedures act on CurrentDrawingIndex, several share the o variable, and GetTurnoutCoords is
''' rerun after each transform before the points are read again.
''' </summary>
Module Turnouts
    ''' <summary>
    ''' Fills FoundRows from index 1 upward, leaving slot 0 unused, with the rows FindObject finds
    ''' at points 1, 3 and 4 whose angle matches the turnout leg at that point in either direction.
    ''' When nothing matches, UBound stays 0.
    ''' </summary>
    Public Sub FindTOoverlap(ByVal turnoutrow As Integer, ByRef FoundRows() As Integer)
        ' PURPOSE: This procedure finds existing turnouts in a route that overlaps a new turnout.

        Dim subrow As Integer
        Dim DiffAngle As Single
        Dim thisangle As Single
        Dim turnout As TurnoutCoordsType
        ReDim FoundRows(0)

        ' Look for line tangent to turnout#1
        Dim rows(0) As Integer
        ' rows(1) to rows(3) are the turnout's own lines. Each one is put in NoFindRow before the
        ' probe at its own end, and NoFindRow is set back to 0 when the search ends.
        GetFigureObjects(0, CurrentDrawingIndex, turnoutrow, rows)
        NoFindRow = rows(1)
        GetTurnoutCoords(turnoutrow, turnout)
        ' Points 1 and 3 are both tested against the leg from point 1 to point 2. A found line
        ' matches when its angle equals that angle, or differs from it by pi, within 0.0001
        ' radians.
        Call CalcCircleAngle(turnout.x1, turnout.y1, turnout.x2, turnout.y2, DiffAngle)
        ' FindObject probes at the FindMouseDown coordinates and reports a hit through exitflag =
        ' False and FoundObjectRow.
        FindMouseDownX = turnout.x1
        FindMouseDownY = turnout.y1
        Call FindObject(1, 9, exitflag)
        If exitflag = False Then
            o = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
            Call CalcCircleAngle(o.x1, o.y1, o.x2, o.y2, thisangle)
            ' Example: with a reference of 0.5 rad, lines at 0.5, at 3.6416 (0.5 + pi) and at
            ' -2.6416 (0.5 - pi) all pass.
            If Math.Abs(thisangle - DiffAngle) < 0.0001 Or Math.Abs(thisangle - (DiffAngle + Math.PI)) < 0.0001 Or Math.Abs(thisangle + Math.PI - DiffAngle) < 0.0001 Then
                ReDim Preserve FoundRows(UBound(FoundRows) + 1)
                FoundRows(UBound(FoundRows)) = FoundObjectRow
            End If
        End If
        FindMouseDownX = turnout.x3
        FindMouseDownY = turnout.y3

        NoFindRow = rows(2)
        Call FindObject(1, 9, exitflag)
        If exitflag = False Then
            ' A line already collected at point 1, such as one long line reaching both ends, is
            ' not added twice. exitflag is reused as the duplicate marker.
            For subrow = 1 To UBound(FoundRows)
                If FoundObjectRow = FoundRows(subrow) Then exitflag = True : Exit For
            Next
            If exitflag = False Then
                o = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                Call CalcCircleAngle(o.x1, o.y1, o.x2, o.y2, thisangle)
                If Math.Abs(thisangle - DiffAngle) < 0.0001 Or Math.Abs(thisangle - (DiffAngle + Math.PI)) < 0.0001 Or Math.Abs(thisangle + Math.PI - DiffAngle) < 0.0001 Then
                    ReDim Preserve FoundRows(UBound(FoundRows) + 1)
                    FoundRows(UBound(FoundRows)) = FoundObjectRow
                End If
            End If
        End If

        ' Point 4 lies on the diverging leg, so the reference angle is recomputed from point 4 to
        ' point 2.
        Call CalcCircleAngle(turnout.X4, turnout.Y4, turnout.x2, turnout.y2, DiffAngle)
        FindMouseDownX = turnout.X4
        FindMouseDownY = turnout.Y4
        NoFindRow = rows(3)
        Call FindObject(1, 9, exitflag)
        If exitflag = False Then
            For subrow = 1 To UBound(FoundRows)
                If FoundObjectRow = FoundRows(subrow) Then exitflag = True : Exit For
            Next
            If exitflag = False Then
                o = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                Call CalcCircleAngle(o.x1, o.y1, o.x2, o.y2, thisangle)
                If Math.Abs(thisangle - DiffAngle) < 0.0001 Or Math.Abs(thisangle - (DiffAngle + Math.PI)) < 0.0001 Or Math.Abs(thisangle + Math.PI - DiffAngle) < 0.0001 Then
                    ReDim Preserve FoundRows(UBound(FoundRows) + 1)
                    FoundRows(UBound(FoundRows)) = FoundObjectRow
                End If
            End If
        End If

        NoFindRow = 0
    End Sub
    ''' <summary>
    ''' Derives the four turnout points from the figure's three lines. Two ends count as the same
    ''' point when the sum of their x and y differences is below 0.001.
    ''' </summary>
    Public Sub GetTurnoutCoords(ByVal turnoutrow As Integer, ByRef Turnout As TurnoutCoordsType)
        ' PURPOSE: This procedure returns the new coordinates from a turnout drawing that includes the track and the road number.

        Dim x1, y1, x2, y2, e As Single
        Dim rows(0) As Integer

        GetFigureObjects(0, CurrentDrawingIndex, turnoutrow, rows)
        x1 = Drawings(CurrentDrawingIndex).ObjectArray(rows(1)).x1
        y1 = Drawings(CurrentDrawingIndex).ObjectArray(rows(1)).y1
        x2 = Drawings(CurrentDrawingIndex).ObjectArray(rows(1)).x2
        y2 = Drawings(CurrentDrawingIndex).ObjectArray(rows(1)).y2

        o = Drawings(CurrentDrawingIndex).ObjectArray(rows(2))
        e = 0.001
        ' When rows(2) is vertical, both lines are first reordered so that end 1 has the larger y.
        ' This changes which ends are compared first. The swaps act on the local values and on o,
        ' not on the drawing.
        If Math.Abs(o.x1 - o.x2) < e Then
            If y1 < y2 Then
                Call TOMSWAP(x1, x2)
                Call TOMSWAP(y1, y2)
            End If
            If o.y1 < o.y2 Then
                Call TOMSWAP(o.x1, o.x2)
                Call TOMSWAP(o.y1, o.y2)
            End If
        End If
        ' Example: rows(1) (0,0)-(10,0) and rows(2) (10,0)-(20,0) fail this test and match the
        ' next one, giving point 1 (0,0), point 2 (10,0) and point 3 (20,0).
        If Math.Abs(o.x1 - x1) + Math.Abs(o.y1 - y1) < e Then
            Turnout.x1 = x2 : Turnout.y1 = y2 : Turnout.x2 = x1 : Turnout.y2 = y1 : Turnout.x3 = o.x2 : Turnout.y3 = o.y2
        ElseIf Math.Abs(o.x1 - x2) + Math.Abs(o.y1 - y2) < e Then
            Turnout.x1 = x1 : Turnout.y1 = y1 : Turnout.x2 = x2 : Turnout.y2 = y2 : Turnout.x3 = o.x2 : Turnout.y3 = o.y2
        ElseIf Math.Abs(o.x2 - x1) + Math.Abs(o.y2 - y1) < e Then
            Turnout.x1 = x2 : Turnout.y1 = y2 : Turnout.x2 = x1 : Turnout.y2 = y1 : Turnout.x3 = o.x1 : Turnout.y3 = o.y1
        Else
            ' When none of the three tests hits, end 2 of rows(2) is taken to meet end 2 of
            ' rows(1).
            Turnout.x1 = x1 : Turnout.y1 = y1 : Turnout.x2 = x2 : Turnout.y2 = y2 : Turnout.x3 = o.x1 : Turnout.y3 = o.y1
        End If

        o = Drawings(CurrentDrawingIndex).ObjectArray(rows(3))
        ' With rows(3) at (10,0)-(18,3) in that example, end 1 lies on point 2, so point 4 becomes
        ' (18,3). Otherwise end 1 is used without any further check.
        If Math.Abs(Turnout.x2 - o.x1) + Math.Abs(Turnout.y2 - o.y1) < e Then
            Turnout.X4 = o.x2 : Turnout.Y4 = o.y2
        Else
            Turnout.X4 = o.x1 : Turnout.Y4 = o.y1
        End If

    End Sub
    ''' <summary>
    ''' Turns every object of the turnout figure about (endx1,endy1) and then shifts it to
    ''' (endx2,endy2); the side the find point lies on picks one of four orientations. With
    ''' saveobjectflag set, results are written back through SaveObject. Otherwise they are only
    ''' drawn on g as a preview.
    ''' </summary>
    Public Sub AlignTurnout(ByVal g As System.Drawing.Graphics, ByVal saveobjectflag As Boolean, ByVal findx As Single, ByVal findy As Single, ByVal endx2 As Single, ByVal endy2 As Single, ByVal ObjectRow1 As Integer, ByVal endx1 As Single, ByVal endy1 As Single, ByVal turnoutrow As Integer, ByVal TOLineX1 As Single, ByVal TOLineY1 As Single, ByVal TOLineX2 As Single, ByVal TOLineY2 As Single)
        ' PURPOSE: This procedure aligns a turnout so that point 3 is as close as possible to 2 and 1 is then tangent to the
        ' line, TOLine1 to TOLine2, and 2 remains on the line.

        Dim dx, dy, Distance As Single
        Dim x1, y1, dist, x1L, y1L, x2L, y2L, x, y As Single
        Dim deltay, dist2, AddX, AddY, X4, Y4 As Single
        Dim deg1, deg2, thisangle As Single
        Dim objectrow, i, i1, j As Integer
        Dim rows() As Integer
        Dim FlipFlag, exitflag As Boolean
        Dim o As ObjectType
        dist2 = 9999999
        ' The rotation center (endx1,endy1) is passed to CalcMatrix doubled, the same form
        ' TurnoutFitToLine uses for its center.
        X4 = endx1 * 2 : Y4 = endy1 * 2

        ' Applied after the rotation, this offset carries the center point from (endx1,endy1) to
        ' (endx2,endy2).
        dx = endx2 - endx1 : dy = endy2 - endy1
        Call CalcTangentSlope(ObjectRow1, endx1, endy1, deltay)
        Call CalcLine(TOLineX1, TOLineY1, 0, TOLineX2, TOLineY2, 0, x1L, y1L, x2L, y2L, dist)
        ' deg1 is the direction of ObjectRow1's tangent at (endx1,endy1), and deg2 is the
        ' direction of slope x1L that CalcLine gives for the TOLine points. Their difference is
        ' the base turn.
        deg1 = ARCTAN(1, deltay)
        deg2 = ARCTAN(1, x1L)
        ' AddX and AddY divide the cross product of a direction (x1,y1) from CalcLine and the
        ' offset from (endx2,endy2) to the find point by that direction's length. Their signs tell
        ' which side of each of two lines through (endx2,endy2) the find point is on.
        x = endx2 + x1L : y = endy2 - 1
        Call CalcLine(endx2, endy2, 0, x, y, 0, x, y2L, x1, y1, dist)
        dist = Math.Sqrt(x1 * x1 + y1 * y1)
        AddX = (y1 * (findx - endx2) - x1 * (findy - endy2)) / dist
        x = endx2 + 1 * Math.Sign(deltay)
        y = endy2 + x1L * Math.Sign(deltay)
        Call CalcLine(endx2, endy2, 0, x, y, 0, x, y2L, x1, y1, dist)
        dist = Math.Sqrt(x1 * x1 + y1 * y1)
        AddY = (y1 * (findx - endx2) - x1 * (findy - endy2)) / dist
        ' Both negative gives case 0, AddY negative with AddX not negative gives 1, both
        ' non-negative gives 2, and AddY non-negative with AddX negative gives 3.
        If AddY < 0 Then
            If AddX < 0 Then
                i = 0
            Else
                i = 1
            End If
        ElseIf AddX < 0 Then
            i = 3
        Else
            i = 2
        End If

        exitflag = True

        thisangle = deg1 - deg2
        ' Cases 1 and 3 mirror the turnout, and cases 2 and 3 add a half turn. Example: deg1 -
        ' deg2 = 0.2 in case 3 gives a mirrored turnout turned 3.3416 rad.
        Select Case i
            Case 0 : FlipFlag = False
            Case 1 : FlipFlag = True
            Case 2 : FlipFlag = False : thisangle = thisangle + Math.PI
            Case Else : FlipFlag = True : thisangle = thisangle + Math.PI
        End Select
        ' Only angles above 2*pi are brought down; a negative angle is left as it is.
        While thisangle > CSng(Math.PI * 2)
            thisangle = thisangle - CSng(Math.PI * 2)
        End While

        ReDim rows(0)
        GetFigureObjects(0, CurrentDrawingIndex, turnoutrow, rows)

        For j = 1 To rows(0)
            objectrow = rows(j)
            o = Drawings(CurrentDrawingIndex).ObjectArray(objectrow)
            ' The mirror is built from a rotation by deg1 about the doubled center, then the
            ' mode-2 call with factors 1 and -1, then the reverse rotation.
            If FlipFlag = True Then
                Call CalcMatrix(o, 3, deg1, 0, 0, 0, 0, X4, Y4, 0, 0)
                Call CalcMatrix(o, 2, 0, 1, 0, 0, -1, 0, Y4, 0, 0)
                Call CalcMatrix(o, 3, -deg1, 0, 0, 0, 0, X4, Y4, 0, 0)
            End If
            Call CalcMatrix(o, 3, thisangle, 0, 0, 0, 0, X4, Y4, 0, 0)
            Call AddDxyToObject(o, dx, dy, 0)
            ' exitflag is set True above and never cleared, so each object is either saved or
            ' drawn.
            If exitflag = True Then
                If saveobjectflag Then
                    Call SaveObject(o, 1, objectrow, False, "", False, CurrentDrawingIndex)
                Else
                    ' Using disposes the pen after each object. Scale, colour and style are set
                    ' from the drawing's screen settings and the object's layer and style before
                    ' it is drawn.
                    Using objpen As New System.Drawing.Pen(Color.Black)
                        Call SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                        Call SetPenColorStyle(0, g, objpen, CurrentDrawingIndex, o.layer, o.Style)
                        Call DrawObject(2, 0, CurrentDrawingIndex, o, g, objpen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
                    End Using
                End If
            End If

            ' For ObjectRow1, the squared distance from the find point to the end away from
            ' (endx2,endy2) is kept in dist2, with its case in i1.
            If objectrow = ObjectRow1 Then
                If Math.Abs(endx2 - o.x1) + Math.Abs(endy2 - o.y1) < 0.001 Then
                    x = findx - o.x2 : y = findy - o.y2
                Else
                    x = findx - o.x1 : y = findy - o.y1
                End If
                Distance = (x * x) + (y * y)
                If Distance < dist2 Then
                    i1 = i
                    dist2 = Distance
                End If
            End If
        Next

        ' The figure's bounding box is refreshed in preview mode too.
        Call UpdateFigureBoundingBox(CurrentDrawingIndex, turnoutrow)

    End Sub
    ''' <summary>
    ''' Shortens, splits or deletes each line in linerows, from index 1 and skipping entries not
    ''' above 0, so it stops at the turnout's points. Rows created by splits are appended to
    ''' linerows for the caller.
    ''' </summary>
    Public Sub TrimTurnout(ByVal turnoutrow As Integer, ByVal TurnoutObject As Integer, ByRef linerows() As Integer)
        ' PURPOSE: This procedure trims a line object relative to a turnout object.

        Dim i, i1, addrow As Integer
        Dim x, y As Single
        Dim T As TurnoutCoordsType

        ' Line 1 = edge1, Line 2 = center line, Line 3 = edge2
        GetTurnoutCoords(turnoutrow, T)
        ' The For bound is read once, so rows appended during the loop are not visited in this
        ' call.
        For i = 1 To UBound(linerows) ' For all objects found to be tangent to the turnout find its position
            If linerows(i) > 0 Then
                Dim rows(0) As Integer
                o = Drawings(CurrentDrawingIndex).ObjectArray(linerows(i))
                GetFigureObjects(0, CurrentDrawingIndex, turnoutrow, rows)
                ' When trimming against rows(3), the only choice is which end moves to point 4:
                ' case 10 moves end 2 and case 11 moves end 1.
                If TurnoutObject = rows(3) Then
                    ' A vertical line is ordered with end 1 higher and compared on y. Other lines
                    ' are compared on x, with a 0.000001 tolerance.
                    If Math.Abs(o.x1 - o.x2) < 0.000001 Then
                        If o.y1 < o.y2 Then Call TOMSWAP(o.x1, o.x2) : Call TOMSWAP(o.y1, o.y2)
                        If T.Y4 < T.y2 Then
                            If o.y2 < T.Y4 Then
                                If o.y1 > T.Y4 Then
                                    i1 = 11
                                Else
                                    i1 = 10
                                End If
                            Else
                                i1 = 10
                            End If
                        Else
                            If o.y1 > T.Y4 Then
                                If o.y2 < T.Y4 + 0.000001 Then
                                    i1 = 10
                                Else
                                    i1 = 11
                                End If
                            Else
                                i1 = 11
                            End If
                        End If
                    Else
                        ' Example: point 2 at x 10, point 4 at x 2 and a line from x -5 to 5 give
                        ' o.x1 < 2 and o.x2 > 2, so case 10 moves end 2 to point 4.
                        If T.X4 < T.x2 Then
                            If o.x1 < T.X4 - 0.000001 Then
                                If o.x2 > T.X4 - 0.000001 Then
                                    i1 = 10
                                Else
                                    i1 = 11
                                End If
                            Else
                                i1 = 11
                            End If
                        Else
                            If o.x2 > T.X4 + 0.000001 Then
                                If o.x1 < T.X4 + 0.000001 Then
                                    i1 = 11
                                Else
                                    i1 = 10
                                End If
                            Else
                                i1 = 10
                            End If
                        End If
                    End If
                Else
                    ' For the straight leg, each end is tested against points 1 and 3. A line
                    ' spanning both points is split (1 or 5), a line crossing one point is
                    ' shortened (2, 3, 6 or 7), and a line lying between them is deleted (4).
                    If Math.Abs(o.x1 - o.x2) < 0.000001 Then
                        If o.y1 < o.y2 Then Call TOMSWAP(o.x1, o.x2) : Call TOMSWAP(o.y1, o.y2)
                        If T.y3 < T.y1 Then
                            If o.y1 > T.y1 + 0.000001 Then
                                If o.y2 < T.y3 - 0.000001 Then
                                    i1 = 1
                                Else
                                    i1 = 3
                                End If
                            Else
                                If o.y2 < T.y3 - 0.000001 Then
                                    i1 = 2
                                Else
                                    i1 = 4
                                End If
                            End If
                        Else
                            If o.y1 > T.y3 + 0.000001 Then
                                If o.y2 < T.y1 - 0.000001 Then
                                    i1 = 5
                                Else
                                    i1 = 7
                                End If
                            Else
                                If o.y2 < T.y1 - 0.000001 Then
                                    i1 = 6
                                Else
                                    i1 = 4
                                End If
                            End If
                        End If
                    Else
                        ' Example: points 1 and 3 at x 0 and 20 and a line from x -10 to 30 give
                        ' case 1. The old row keeps x -10 to 0, and a new row from 20 to 30 is
                        ' added.
                        If T.x1 < T.x3 Then
                            If o.x1 < (T.x1 - 0.000001) Then
                                If o.x2 > T.x3 Then
                                    i1 = 1
                                Else
                                    i1 = 3
                                End If
                            Else
                                If o.x2 > T.x3 Then
                                    i1 = 2
                                Else
                                    i1 = 4
                                End If
                            End If
                        Else
                            If o.x1 < T.x3 - 0.000001 Then
                                If o.x2 > T.x1 Then
                                    i1 = 5
                                Else
                                    i1 = 7
                                End If
                            Else
                                If o.x2 > T.x1 Then
                                    i1 = 6
                                Else
                                    i1 = 4
                                End If
                            End If
                        End If
                    End If
                End If
                Select Case i1
                    ' 1 = three lines, 2 = edge1, 3 = line, 4 = edge2
                    ' 5 = three lines, 6 = edge2, 7 = line, 4 = edge1
                    ' 10 = trim from x4y4 = x2y2, 11 = trim from x4y4 = x1y1
                    Case 1
                        x = o.x2 : y = o.y2
                        ' Case 1 sets kc to 1 on o, so both the shortened line and the added piece
                        ' are saved with it. Case 5 leaves kc unchanged.
                        o.x2 = T.x1 : o.y2 = T.y1 : o.kc = 1
                        Call SaveObject(o, 1, linerows(i), False, "", True, CurrentDrawingIndex)
                        o.x1 = T.x3 : o.y1 = T.y3 : o.x2 = x : o.y2 = y
                        ' SaveObject with mode 0 adds a new object and returns its row in addrow.
                        ' The new row then copies the layer and style of the original line.
                        Call SaveObject(o, 0, addrow, False, "", True, CurrentDrawingIndex)
                        Drawings(CurrentDrawingIndex).ObjectArray(addrow).layer = Drawings(CurrentDrawingIndex).ObjectArray(linerows(i)).layer
                        Drawings(CurrentDrawingIndex).ObjectArray(addrow).Style = Drawings(CurrentDrawingIndex).ObjectArray(linerows(i)).Style
                    Case 2
                        o.x1 = T.x3 : o.y1 = T.y3
                        Call SaveObject(o, 1, linerows(i), False, "", True, CurrentDrawingIndex)
                    Case 3
                        o.x2 = T.x1 : o.y2 = T.y1
                        Call SaveObject(o, 1, linerows(i), False, "", True, CurrentDrawingIndex)
                    Case 4
                        ' Case 4 removes a line lying wholly between the turnout's points.
                        DeleteObject(CurrentDrawingIndex, linerows(i), False, True, 0)
                    Case 5
                        x = o.x2 : y = o.y2
                        o.x2 = T.x3 : o.y2 = T.y3
                        Call SaveObject(o, 1, linerows(i), False, "", True, CurrentDrawingIndex)
                        o.x1 = T.x1 : o.y1 = T.y1 : o.x2 = x : o.y2 = y
                        Call SaveObject(o, 0, addrow, False, "", True, CurrentDrawingIndex)
                        Drawings(CurrentDrawingIndex).ObjectArray(addrow).layer = Drawings(CurrentDrawingIndex).ObjectArray(linerows(i)).layer
                        Drawings(CurrentDrawingIndex).ObjectArray(addrow).Style = Drawings(CurrentDrawingIndex).ObjectArray(linerows(i)).Style
                    Case 6
                        o.x1 = T.x1 : o.y1 = T.y1
                        Call SaveObject(o, 1, linerows(i), False, "", True, CurrentDrawingIndex)
                    Case 7
                        o.x2 = T.x3 : o.y2 = T.y3
                        Call SaveObject(o, 1, linerows(i), False, "", True, CurrentDrawingIndex)

                    Case 10
                        o.x2 = T.X4 : o.y2 = T.Y4
                        Call SaveObject(o, 1, linerows(i), False, "", True, CurrentDrawingIndex)
                    Case 11
                        o.x1 = T.X4 : o.y1 = T.Y4
                        Call SaveObject(o, 1, linerows(i), False, "", True, CurrentDrawingIndex)

                End Select
                ' addrow is reset to 0 so that a later line which is not split does not append the
                ' same row again.
                If addrow > 0 Then
                    ReDim Preserve linerows(UBound(linerows) + 1)
                    linerows(UBound(linerows)) = addrow
                    addrow = 0
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Copies figure turnoutrow from drawing 11 into the current drawing as a new figure, shifted
    ''' so the first object's end 1 lands on (px1,py1). The new figure's row is returned in
    ''' turnoutrow, which comes back as 0 if the source figure has no objects.
    ''' </summary>
    Public Sub CopyTurnoutFile(ByRef turnoutrow As Integer, ByVal px1 As Single, ByVal py1 As Single)
        ' PURPOSE: This procedure copies a turnout file to a drawing.

        If onerrflag Then On Error Resume Next

        Dim rows(0) As Integer
        Dim dx, dy, dz As Single
        Dim objectrow, objectrow2, i, u, Position As Integer
        Dim o As ObjectType

        GetFigureObjects(0, 11, turnoutrow, rows)
        If rows(0) > 0 Then
            For i = 1 To rows(0)
                objectrow = rows(i)
                o = Drawings(11).ObjectArray(objectrow)
                ' The offset and the new figure u are set up once, from the first object, and
                ' reused for the rest.
                If i = 1 Then
                    dx = px1 - o.x1 : dy = py1 - o.y1 : dz = 0
                    Call MakeNewFigure(CurrentDrawingIndex, u)
                    ' Copying the source header overwrites the new figure's whole record, so its
                    ' Position is saved first and restored afterwards.
                    Position = Drawings(CurrentDrawingIndex).ObjectArray(u).Position
                    Drawings(CurrentDrawingIndex).ObjectArray(u) = Drawings(11).ObjectArray(turnoutrow)
                    Drawings(CurrentDrawingIndex).ObjectArray(u).text = ""
                    Drawings(CurrentDrawingIndex).ObjectArray(u).Position = Position
                End If
                Call AddDxyToObject(o, dx, dy, dz)
                ' Each shifted object is added as a new row and attached to figure u.
                Call SaveObject(o, 0, objectrow2, False, "", False, CurrentDrawingIndex)
                Call AddToFigure(CurrentDrawingIndex, objectrow2, u, 0, False)
            Next
            ' GetMaxObjectSize is given u's bounding-box fields to fill once all objects are
            ' attached.
            Call GetMaxObjectSize(FormMain.PictureBox1, CurrentDrawingIndex, u, _
                        Drawings(CurrentDrawingIndex).ObjectArray(u).bx1, Drawings(CurrentDrawingIndex).ObjectArray(u).by1, Drawings(CurrentDrawingIndex).ObjectArray(u).bz1, _
                        Drawings(CurrentDrawingIndex).ObjectArray(u).bx2, Drawings(CurrentDrawingIndex).ObjectArray(u).by2, Drawings(CurrentDrawingIndex).ObjectArray(u).bz2)
        End If
        turnoutrow = u
    End Sub
    ''' <summary>
    ''' Mirrors, rotates and optionally moves turnoutrow so that its rows(2) line follows BaseObject
    ''' at BaseTurnout's point 2. crossover = 1 changes both the mirror choice and the final turn.
    ''' </summary>
    Public Sub TurnoutFitToLine(ByVal BaseTurnout As Integer, ByVal BaseObject As Integer, ByVal turnoutrow As Integer, ByVal PointObject As Integer, ByVal MoveObjectFlag As Integer, ByVal crossover As Integer)
        ' PURPOSE: This procedure sets the turnouts in a route to the same angle as the base (new) turnout.  It is used when working with a route and the base turnout is first added to the route.

        Dim o As ObjectType
        Dim rows() As Integer
        Dim ix1, iy1 As Single
        Dim Rotate, basex1, basey1 As Single
        Dim thisangle, thisangle2, basex2, basey2 As Single
        Dim i, objectrow As Integer
        Dim addflag As Boolean
        Dim T As TurnoutCoordsType

        GetTurnoutCoords(BaseTurnout, T)
        o = Drawings(CurrentDrawingIndex).ObjectArray(BaseObject)
        ' The angle is taken pointing into point 2, whichever end of BaseObject lies there,
        ' matching the rule used for thisangle2 below.
        If Math.Abs(T.x2 - o.x1) + Math.Abs(T.y2 - o.y1) < 0.00001 Then
            Call CalcCircleAngle(o.x2, o.y2, o.x1, o.y1, basex2)
        Else
            Call CalcCircleAngle(o.x1, o.y1, o.x2, o.y2, basex2)
        End If
        Call CalcTurnoutAngle(turnoutrow, thisangle)
        Call CalcTurnoutAngle(BaseTurnout, basey2)
        ReDim rows(0)
        GetFigureObjects(0, CurrentDrawingIndex, BaseTurnout, rows)
        ' The mirror choice depends on whether the two turnout angles share a sign and on whether
        ' BaseObject is the base turnout's rows(2); crossover = 1 inverts it. Example: without a
        ' crossover, with BaseObject = rows(2) and angles 0.3 and -0.3, addflag is True.
        If crossover = 1 Then
            If rows(2) = BaseObject Then
                If Math.Sign(thisangle) = Math.Sign(basey2) Then addflag = True Else addflag = False
            Else
                If Math.Sign(thisangle) = Math.Sign(basey2) Then addflag = False Else addflag = True
            End If
        Else
            If rows(2) = BaseObject Then
                If Math.Sign(thisangle) = Math.Sign(basey2) Then addflag = False Else addflag = True
            Else
                If Math.Sign(thisangle) = Math.Sign(basey2) Then addflag = True Else addflag = False
            End If
        End If

        ReDim rows(0)
        GetFigureObjects(0, CurrentDrawingIndex, turnoutrow, rows)
        o = Drawings(CurrentDrawingIndex).ObjectArray(rows(1))
        ' End 1 of rows(1) is the center for both the mirror and the rotation, passed doubled as
        ' in AlignTurnout.
        ix1 = o.x1 * 2 : iy1 = o.y1 * 2
        If addflag = True Then
            For i = 1 To rows(0)
                objectrow = rows(i)
                o = Drawings(CurrentDrawingIndex).ObjectArray(objectrow)
                ' Each object is mirrored with the mode-2 call, using factors 1 and -1 about iy1,
                ' and saved at once, so GetTurnoutCoords below reads the mirrored lines.
                Call CalcMatrix(o, 2, (Math.PI * 2), 1, 0, 0, -1, 0, iy1, 0, 0)
                Call SaveObject(o, 1, objectrow, False, "", False, CurrentDrawingIndex)
            Next
        End If

        Call GetTurnoutCoords(turnoutrow, T)
        o = Drawings(CurrentDrawingIndex).ObjectArray(rows(2))
        If Math.Abs(T.x2 - o.x1) + Math.Abs(T.y2 - o.y1) < 0.00001 Then
            Call CalcCircleAngle(o.x2, o.y2, o.x1, o.y1, thisangle2)
        Else
            Call CalcCircleAngle(o.x1, o.y1, o.x2, o.y2, thisangle2)
        End If
        ' Rotate turns rows(2) onto BaseObject's direction, for example 1.2 - 0.4 = 0.8 rad. A
        ' crossover adds a half turn plus the turnout angle measured before mirroring, then takes
        ' off one 2*pi if the sum exceeds it.
        Rotate = basex2 - thisangle2
        If crossover = 1 Then
            Rotate = Rotate + Math.PI + thisangle
            If Rotate > CSng(Math.PI * 2) Then Rotate = Rotate - CSng(Math.PI * 2)
        End If
        ' Turns of 0.000001 rad or less skip the rotate-and-save pass.
        If Math.Abs(Rotate) > 0.000001 Then
            For i = 1 To rows(0)
                objectrow = rows(i)
                o = Drawings(CurrentDrawingIndex).ObjectArray(objectrow)
                Call CalcMatrix(o, 3, Rotate, 0, 0, 0, 0, ix1, iy1, 0, 0)
                Call SaveObject(o, 1, objectrow, False, "", False, CurrentDrawingIndex)
            Next
        End If

        ' With MoveObjectFlag = 1, the figure is shifted so point 2 lands on the point CalcPI
        ' gives for BaseObject and PointObject. Coordinates are reread first because the mirror
        ' and rotation moved point 2.
        If MoveObjectFlag = 1 Then
            Call GetTurnoutCoords(turnoutrow, T)

            Call CalcPI(BaseObject, PointObject, basex1, basey1, 0)
            basex1 = basex1 - T.x2 : basey1 = basey1 - T.y2
            For i = 1 To rows(0)
                objectrow = rows(i)
                o = Drawings(CurrentDrawingIndex).ObjectArray(objectrow)
                Call AddDxyToObject(o, basex1, basey1, 0)
                Call SaveObject(o, 1, objectrow, False, "", True, CurrentDrawingIndex)
            Next
        End If
        Call UpdateFigureBoundingBox(CurrentDrawingIndex, turnoutrow)
    End Sub
    ''' <summary>
    ''' Returns the angle from point 3 to point 2 minus the angle from point 4 to point 2, brought
    ''' into -pi to pi by one 2*pi step either way. For example, a raw 5.0 becomes 5.0 - 6.2832 =
    ''' -1.2832. TurnoutFitToLine compares the signs of two turnouts' angles and adds this value to
    ''' a crossover's turn.
    ''' </summary>
    Public Sub CalcTurnoutAngle(ByVal thisturnout As Integer, ByRef thisangle As Single)
        ' PURPOSE: This procedure calculates the angle of the turnout.

        Dim thisangle2 As Single
        Dim T As TurnoutCoordsType

        Call GetTurnoutCoords(thisturnout, T)
        Call CalcCircleAngle(T.x3, T.y3, T.x2, T.y2, thisangle)
        Call CalcCircleAngle(T.X4, T.Y4, T.x2, T.y2, thisangle2)
        thisangle = thisangle - thisangle2
        If thisangle > Math.PI Then thisangle = thisangle - CSng(Math.PI * 2)
        If thisangle < -Math.PI Then thisangle = thisangle + CSng(Math.PI * 2)
    End Sub
End Module
