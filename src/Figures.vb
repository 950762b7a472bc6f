''' <summary>
''' Maintains figures: rows of a drawing's ObjectArray whose kc is 6 and whose text holds an ordered
''' list of member row numbers. Each row number is right-aligned in its own 10-character field.
''' Members may themselves be figures, so the routines walk the tree in both directions. Downward,
''' they parse a figure's text, recursing into nested figures. Upward, they search every figure's
''' text with InStr for a row padded to 10 characters. Editing routines rewrite these lists, save an
''' undo step first when asked, and then refresh stored bounding boxes for the edited figure, its
''' nested figures and its ancestors; the polygon builder flattens a figure and chains its lines,
''' arcs and spirals into one projected point list.
''' </summary>
Module Figures


    ''' <summary>
    ''' Finds the outermost figure that contains thisobjectrow, directly or through nested figures,
    ''' and returns 0 when none does. Entries are matched by searching for the row padded to 10
    ''' characters, so row 1 ("         1") does not match the entry for row 11 ("        11").
    ''' </summary>
    Sub GetFigureNumber(ByVal DrawingIndex As Integer, ByVal thisobjectrow As Integer, ByRef ThisFigureRow As Integer)
        ' With onerrflag set, a failing statement is skipped and ThisFigureRow keeps whatever was
        ' last assigned to it.
        If onerrflag = True Then On Error Resume Next
        Dim p As String
        Dim a As Integer
        p = thisobjectrow.ToString.PadLeft(10)
        ThisFigureRow = 0
        ' Row 1 is checked first only when the global DragObjectRow is 1, whatever thisobjectrow
        ' is; a hit there returns 1 without climbing any further.
        If DragObjectRow = 1 Then
            'see if it is in the root figure
            If InStr(1, Drawings(DrawingIndex).ObjectArray(1).text, p, vbBinaryCompare) Then
                ThisFigureRow = 1
                Exit Sub
            End If
        End If

        ' Scans from the highest row down, so when several figures list the row, the
        ' highest-numbered one is taken as the starting parent.
        For n = UBound(Drawings(DrawingIndex).ObjectArray) To 1 Step -1
            With Drawings(DrawingIndex).ObjectArray(n)
                If .kc = 6 Then
                    If InStr(1, .text, p, vbBinaryCompare) > 0 Then
                        ThisFigureRow = n
' Climb step: restarts the scan looking for a figure that lists the current ThisFigureRow, and
' repeats until no other figure lists it, which leaves the top of the chain. Example: object 40 is
' in figure 50 and figure 50 is in figure 60. The outer loop hits 50, the climb finds 60, and the
' next pass finds no container for 60, so the result is 60.
ch1:
                        For a = UBound(Drawings(DrawingIndex).ObjectArray) To 1 Step -1
                            With Drawings(DrawingIndex).ObjectArray(a)
                                If .kc = 6 Then
                                    Dim find As String
                                    find = ThisFigureRow.ToString.PadLeft(10)
                                    If InStr(1, .text, find, vbBinaryCompare) > 0 Then
                                        ' The a <> ThisFigureRow test stops a figure that lists
                                        ' itself from restarting the climb on itself.
                                        If a <> ThisFigureRow Then
                                            ThisFigureRow = a
                                            GoTo ch1
                                        End If
                                    End If
                                End If
                            End With
                        Next a
                        Exit For
                    End If
                End If
            End With
        Next n
        ' A figure row that no other figure lists is its own outermost figure.
        If Drawings(DrawingIndex).ObjectArray(thisobjectrow).kc = 6 And ThisFigureRow = 0 Then ThisFigureRow = thisobjectrow
    End Sub

    ''' <summary>
    ''' Fills TheseFigRows with every ancestor figure of thisobjectrow, outermost first and
    ''' immediate parent last, with the count in element 0. It recurses on the parent before
    ''' appending it, so for object 40 in figure 50 inside figure 60 the result is {2, 60, 50}.
    ''' </summary>
    Sub GetParentFiguresAll(ByVal DrawingIndex As Integer, ByVal thisobjectrow As Integer, ByRef TheseFigRows() As Integer)
        Dim p As String
        Dim a As Integer

        p = thisobjectrow.ToString.PadLeft(10)
        ' The recursive call re-dims the same ByRef array, which does no harm because it happens
        ' before this level appends its own parent.
        ReDim TheseFigRows(0)

        ' Only the lowest-numbered figure listing the row is followed (Exit For), so a row listed
        ' in two figures yields a single chain.
        For n = 1 To UBound(Drawings(DrawingIndex).ObjectArray)
            With Drawings(DrawingIndex).ObjectArray(n)
                If .kc = 6 Then
                    If InStr(1, .text, p, vbBinaryCompare) > 0 Then
                        GetParentFiguresAll(DrawingIndex, n, TheseFigRows)
                        a = UBound(TheseFigRows) + 1
                        ReDim Preserve TheseFigRows(a)
                        TheseFigRows(a) = n
                        Exit For
                    End If
                End If
            End With
        Next n
        ' Every level rewrites the count, and the outermost call writes last, so the final value
        ' is the full length.
        TheseFigRows(0) = UBound(TheseFigRows)
    End Sub
    ''' <summary>
    ''' Returns the immediate parent: the lowest-numbered figure whose list contains thisobjectrow,
    ''' or 0 when none does.
    ''' </summary>
    Sub GetParentFigureFather(ByVal DrawingIndex As Integer, ByVal thisobjectrow As Integer, ByRef parentFigureRow As Integer)
        Dim p As String

        p = thisobjectrow.ToString.PadLeft(10)
        parentFigureRow = 0

        For n = 1 To UBound(Drawings(DrawingIndex).ObjectArray)
            With Drawings(DrawingIndex).ObjectArray(n)
                If .kc = 6 Then
                    If InStr(1, .text, p, vbBinaryCompare) > 0 Then
                        parentFigureRow = n
                        Exit For
                    End If
                End If
            End With
        Next n

    End Sub


    ''' <summary>
    ''' Appends NewObjectRow to figure AddFigRow. With checkflag = 1 it first refuses duplicates and
    ''' reports back through checkflag: 2 when the object was found and nothing changed, 0 when the
    ''' check passed. Any other checkflag value skips the check and is returned unchanged.
    ''' </summary>
    Sub AddToFigure(ByVal DrawingIndex As Integer, ByVal NewObjectRow As Integer, ByVal AddFigRow As Integer, ByRef checkflag As Integer, ByVal saveundo As Boolean)
        Dim FoundFig As Integer
        Dim p As String
        Dim ans As Integer
        Dim EmbeddNum As Integer

        If checkflag = 1 Then
            ' CheckInFigure returns nonzero when the object is already a member of AddFigRow or of
            ' a figure nested in it.
            FoundFig = CheckInFigure(DrawingIndex, NewObjectRow, AddFigRow)
            If FoundFig > 0 Then
                ans = MsgBox("The selected object (or an object in a parent figure):" + Str(NewObjectRow) + "  is already referenced in Figure " + Str(AddFigRow), MsgBoxStyle.Exclamation, "Add to Figure")
                checkflag = 2
                Exit Sub
            End If
            checkflag = 0
        End If
        ' Count of existing entries, used only to label the undo step; an empty list means this
        ' add creates the figure.
        EmbeddNum = Len(Drawings(DrawingIndex).ObjectArray(AddFigRow).text) / 10
        If saveundo = True Then
            Dim UndoText As String = ""
            If EmbeddNum > 0 Then
                UndoText = "Add to Figure"
            Else
                UndoText = "Create Figure"
            End If
            SaveUndoAction(UndoText)
        End If

        ' The undo step is saved before this exit, so a zero row records an undo action but
        ' changes no list.
        If NewObjectRow = 0 Then Exit Sub
        p = NewObjectRow.ToString.PadLeft(10)
        ' The new entry is the row right-aligned in 10 characters, so row 42 is appended as eight
        ' spaces followed by 42.
        Drawings(DrawingIndex).ObjectArray(AddFigRow).text = Drawings(DrawingIndex).ObjectArray(AddFigRow).text + p
        Drawings(DrawingIndex).SaveFlag = True
        ' Refreshes this figure's box, the boxes of figures nested in it and the boxes of all its
        ' ancestors.
        UpdateFigureBoundingBox(DrawingIndex, AddFigRow)
    End Sub

    ''' <summary>
    ''' Appends an empty figure row (kc 6, empty member list) at the end of ObjectArray and returns
    ''' its index in newrow; members are then added with AddToFigure or AddToFigure2.
    ''' </summary>
    Sub MakeNewFigure(ByVal DrawingIndex As Integer, ByRef newrow As Integer)

        newrow = UBound(Drawings(DrawingIndex).ObjectArray) + 1
        ReDim Preserve Drawings(DrawingIndex).ObjectArray(newrow)
        Dim blank As ObjectType
        Drawings(DrawingIndex).ObjectArray(newrow) = blank
        Drawings(DrawingIndex).ObjectArray(newrow).kc = 6
        ' newrow has just become the upper bound, so the draw-order Position takes the row index.
        If newrow = UBound(Drawings(DrawingIndex).ObjectArray) Then
            Drawings(DrawingIndex).ObjectArray(newrow).Position = newrow
        Else
            Drawings(DrawingIndex).ObjectArray(newrow).Position = GetMaxAvailableDrawOrder(DrawingIndex)
        End If
    End Sub
    ''' <summary>
    ''' Removes a figure definition. It detaches the figure from its immediate parent, optionally
    ''' erases its label on screen, blanks the row and refreshes the parent's box. The member
    ''' objects stay in ObjectArray; only the grouping is removed.
    ''' </summary>
    Sub DeleteFigureDef(ByVal DrawingIndex As Integer, ByVal FigureRow As Integer, ByVal saveundo As Boolean, ByVal UpdateScreen As Boolean)
        Dim DummyFlag As Boolean
        Dim parentRow As Integer

        If saveundo = True Then SaveUndoAction("Delete Figure Definition")
        ' The parent is found before RemoveFromFigure strips the entry, and is kept for the box
        ' refresh at the end.
        Call GetParentFigureFather(DrawingIndex, FigureRow, parentRow)

        If parentRow > 0 Then
            ' If this figure was the parent's only member, RemoveFromFigure deletes the parent
            ' through this same routine, so empty parents are removed up the chain. parentRow then
            ' names a blank row, and the later box update returns at once because its kc is no
            ' longer 6.
            Call RemoveFromFigure(DrawingIndex, FigureRow, parentRow, DummyFlag, False, False)
        End If
        Dim ob As BoxType
        If UpdateScreen Then
            ' The box is read and the label drawn in the background colour while the row still
            ' holds the figure, so the old label is painted over before the row is cleared; ob
            ' then gives the area to redraw.
            Call GetObjectBox(0, DrawingIndex, ob, FigureRow)
            DrawLabel(0, m_BufferGraphics, DrawingIndex, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(DrawingIndex).DrawScreen.CRScale, FigureRow, Drawings(DrawingIndex).ObjectArray(FigureRow), 1, Talrarel.BackgroundColor, 0)
        End If
        Dim blank As ObjectType
        ' kc 0 marks the row as empty; the row itself is kept, so no other row numbers shift.
        blank.kc = 0
        Drawings(DrawingIndex).ObjectArray(FigureRow) = blank
        If UpdateScreen Then Call DrawWindowMultiple(ob, True, True)
        ' UpdateFigureBoundingBox ignores a parentRow of 0, so a top-level figure needs no
        ' separate check.
        Call UpdateFigureBoundingBox(DrawingIndex, parentRow)
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Drawings(CurrentDrawingIndex).TreeViewChanged = True
    End Sub
    ''' <summary>
    ''' Appends every figure nested in TheFigure, at any depth, to FigureList in depth-first order
    ''' (a child before its own children), and sets FigureList(0) to the count. Existing entries are
    ''' kept, so callers pass an array holding only element 0. Non-figure members and rows above the
    ''' upper bound are skipped.
    ''' </summary>
    Sub GetEmbeddedFigures(ByVal DrawingIndex As Integer, ByVal TheFigure As Integer, ByRef FigureList() As Integer)
        Dim EmbeddNum, n, NewObjectRow, m As Integer
        EmbeddNum = Len(Drawings(DrawingIndex).ObjectArray(TheFigure).text) / 10
        For n = 1 To EmbeddNum
            ' CInt accepts the leading spaces of the 10-character field, so "        42" gives 42.
            NewObjectRow = CInt(Mid$(Drawings(DrawingIndex).ObjectArray(TheFigure).text, (n - 1) * 10 + 1, 10))
            If NewObjectRow <= UBound(Drawings(DrawingIndex).ObjectArray) Then
                If Drawings(DrawingIndex).ObjectArray(NewObjectRow).kc = 6 Then
                    m = UBound(FigureList) + 1
                    ReDim Preserve FigureList(m)
                    FigureList(m) = NewObjectRow
                    GetEmbeddedFigures(DrawingIndex, NewObjectRow, FigureList)
                End If
            End If
        Next n
        ' Each recursive level also writes this count, but the outermost call writes last.
        FigureList(0) = UBound(FigureList)
    End Sub

    ''' <summary>
    ''' Removes RemoveObjectRow from figure FigureRow. If it is the last entry, the whole figure
    ''' definition is deleted and FigureRow is set to 0 for the caller. exitflag comes back True,
    ''' with nothing changed, when the list is empty or does not contain the row.
    ''' </summary>
    Sub RemoveFromFigure(ByVal DrawingIndex As Integer, ByVal RemoveObjectRow As Integer, ByRef FigureRow As Integer, ByRef exitflag As Boolean, ByVal saveundo As Boolean, ByVal updatebox As Boolean)
        Dim SearchNum, TotalEmbeddNum, CharSplit As Integer
        Dim text_Before, text_After, Oldtext As String
        Dim FigureRowList(0) As Integer
        ' Ancestors are gathered before anything changes, because deleting the figure removes the
        ' entry these searches rely on.
        Call GetParentFiguresAll(DrawingIndex, FigureRow, FigureRowList)
        Oldtext = Drawings(DrawingIndex).ObjectArray(FigureRow).text
        TotalEmbeddNum = Len(Oldtext) / 10
        ' SearchNum is the 1-based start of the matching 10-character entry; 30 characters of text
        ' hold 3 entries.
        SearchNum = InStr(1, Oldtext, RemoveObjectRow.ToString.PadLeft(10), vbBinaryCompare)
        If Oldtext.Trim = "" Or SearchNum = 0 Then
            exitflag = True
            Exit Sub
        End If
        exitflag = False
        If saveundo = True Then
            ' A single remaining entry means this removal deletes the definition, hence the
            ' different undo label.
            If Len(Drawings(DrawingIndex).ObjectArray(FigureRow).text) = 10 Then
                SaveUndoAction("Remove Figure Definition")
            Else
                SaveUndoAction("Remove From Figure")
            End If
        End If

        If TotalEmbeddNum = 1 Then
            Call DeleteFigureDef(DrawingIndex, FigureRow, False, False)
            FigureRow = 0
            ' The figure itself is gone, so only its former ancestors, gathered above, are
            ' refreshed, outermost first.
            If updatebox = True Then
                For n As Integer = 1 To FigureRowList(0)
                    Call UpdateFigureBoundingBox(DrawingIndex, FigureRowList(n))
                Next n
            End If
        Else
            ' Turns the start position into an entry number. Entry k starts at (k-1)*10+1, so Int
            ' of that over 10 is k-1. For the third entry SearchNum = 21, so CharSplit = 1 +
            ' Int(2.1) = 3.
            CharSplit = 1 + Int(SearchNum / 10)
            If CharSplit = 1 Then
                text_Before = ""
            Else
                ' Keeps the first k-1 entries, which is 20 characters when k is 3.
                text_Before = Left$(Oldtext, ((CharSplit - 1) * 10))
            End If
            If CharSplit = TotalEmbeddNum Then
                text_After = ""
            Else
                ' Takes everything after entry k; for entry 3 of 5 that is characters 31 to 50.
                text_After = Mid$(Oldtext, (CharSplit * 10) + 1, Len(Oldtext))
            End If
            Drawings(DrawingIndex).ObjectArray(FigureRow).text = text_Before + text_After
            ' Only the single-entry branch clears FigureRow, so it is still positive here; the box
            ' update also covers nested and ancestor figures.
            If updatebox And FigureRow > 0 Then UpdateFigureBoundingBox(DrawingIndex, FigureRow)
        End If
    End Sub
    ''' <summary>
    ''' Builds polygondata, an outline of figure ThisFigureRow projected to one plane: AxisType 1
    ''' gives (x, z), 2 gives (y, z), and anything else (x, y). Member objects come in list order
    ''' from GetFigureObjects. Each object adds points starting from its end nearest the current
    ''' point (XYx, XYy), so lines, arcs and spirals chain into one path. Y values are mirrored for
    ''' the screen at the end.
    ''' </summary>
    Sub MakeFigurePolygon(ByVal AxisType As Integer, ByVal g As System.Drawing.Graphics, ByVal w As Integer, ByVal h As Integer, ByVal DrawingIndex As Integer, ByRef polygondata() As PointF, ByVal ThisFigureRow As Integer, ByVal ThisCRScale As Single)
        Dim dist1 As Single
        Dim dist2 As Single
        Dim distc As Single
        Dim Dist As Single
        Dim XYx, XYy As Single
        ' FC receives the flattened member rows, with the count in FC(0).
        Dim FC(0) As Integer
        Dim polyCount As Integer
        Dim svx1, svy1, svx2, svy2 As Single
        Dim dsx1, dsy1, dx, dy, distx As Single
        GetFigureObjects(0, DrawingIndex, ThisFigureRow, FC)
        For n = 1 To FC(0)
            With Drawings(DrawingIndex).ObjectArray(FC(n))
                Dim x1, x2, y1, y2 As Single
                Select Case AxisType
                    Case 1
                        x1 = .x1
                        y1 = .z1
                        x2 = .x2
                        y2 = .z2
                    Case 2
                        x1 = .y1
                        y1 = .z1
                        x2 = .y2
                        y2 = .z2
                    Case Else
                        x1 = .x1
                        y1 = .y1
                        x2 = .x2
                        y2 = .y2

                End Select


                If .kc > 0 Then
                    ' find first
                    Dim fflag As Boolean
                    If fflag = False Then
                        fflag = True
                        ' Saves the first object's end points; kc 3 stores them swapped, so (x2,
                        ' y2) comes first.
                        Select Case .kc
                            Case 1, 2
                                svx1 = x1
                                svy1 = y1
                                svx2 = x2
                                svy2 = y2
                            Case 3
                                svx1 = x2
                                svy1 = y2
                                svx2 = x1
                                svy2 = y1
                        End Select
                        ' With one object there is no next one, so that object's own end points,
                        ' swapped and read from x/y whatever AxisType is, stand in for it.
                        If FC(0) = 1 Then
                            With Drawings(DrawingIndex).ObjectArray(FC(1))
                                x1 = .x2
                                y1 = .y2
                                x2 = .x1
                                y2 = .y1
                            End With
                        Else
                            ' Otherwise the next object in the list is loaded, with kc 3 end
                            ' points swapped the same way.
                            With Drawings(DrawingIndex).ObjectArray(FC(n + 1))
                                Select Case AxisType
                                    Case 1
                                        x1 = .x1
                                        y1 = .z1
                                        x2 = .x2
                                        y2 = .z2
                                    Case 2
                                        x1 = .y1
                                        y1 = .z1
                                        x2 = .y2
                                        y2 = .z2
                                    Case Else
                                        x1 = .x1
                                        y1 = .y1
                                        x2 = .x2
                                        y2 = .y2
                                End Select
                                Select Case .kc
                                    Case 3
                                        TOMSWAP(x1, x2)
                                        TOMSWAP(y1, y2)
                                End Select
                            End With

                        End If
                        ' Picks the start vertex: the end of the first object that is not joined
                        ' to the next object. If a saved end lies within squared distance 0.00001
                        ' of either end of the next object, the other saved end is taken.
                        ' Otherwise the end opposite the closest pair is used. Example: first line
                        ' (0,0)-(1,0) and next line (1.1,0)-(2,0); the closest pair is
                        ' (1,0)/(1.1,0), so the path starts at (0,0).
                        dx = svx1 - x1
                        dy = svy1 - y1
                        distx = dx * dx + dy * dy
                        If distx < 0.00001 Then
                            XYx = svx2
                            XYy = svy2
                        Else
                            dist1 = distx
                            dsx1 = svx2
                            dsy1 = svy2
                            dx = svx2 - x1
                            dy = svy2 - y1
                            distx = dx * dx + dy * dy
                            If distx < 0.00001 Then
                                XYx = svx1
                                XYy = svy1
                            Else
                                If distx < dist1 Then
                                    dist1 = distx
                                    dsx1 = svx1
                                    dsy1 = svy1
                                End If
                                dx = svx1 - x2
                                dy = svy1 - y2
                                distx = dx * dx + dy * dy
                                If distx < 0.00001 Then
                                    XYx = svx2
                                    XYy = svy2
                                Else
                                    If distx < dist1 Then
                                        dist1 = distx
                                        dsx1 = svx2
                                        dsy1 = svy2
                                    End If
                                    dx = svx2 - x2
                                    dy = svy2 - y2
                                    distx = dx * dx + dy * dy
                                    If distx < 0.00001 Then
                                        XYx = svx1
                                        XYy = svy1
                                    Else
                                        If distx < dist1 Then
                                            dist1 = distx
                                            dsx1 = svx1
                                            dsy1 = svy1
                                        End If
                                        XYx = dsx1
                                        XYy = dsy1
                                    End If
                                End If
                            End If
                        End If
                        ' The current object's coordinates are reloaded because the search above
                        ' overwrote x1..y2 with the next object's. polyCount restarts at 0, so the
                        ' start vertex becomes point 0 of a rebuilt array.
                        With Drawings(DrawingIndex).ObjectArray(FC(n))
                            Select Case AxisType
                                Case 1
                                    x1 = .x1
                                    y1 = .z1
                                    x2 = .x2
                                    y2 = .z2
                                Case 2
                                    x1 = .y1
                                    y1 = .z1
                                    x2 = .y2
                                    y2 = .z2
                                Case Else
                                    x1 = .x1
                                    y1 = .y1
                                    x2 = .x2
                                    y2 = .y2
                            End Select
                            polyCount = 0
                            ReDim Preserve polygondata(polyCount)
                            polygondata(polyCount).X = XYx
                            polygondata(polyCount).Y = XYy
                        End With
                    End If
                    ' Each case appends this object's points from the current point and leaves
                    ' XYx, XYy at the last point added, which the next object uses to pick its
                    ' starting end.
                    Select Case .kc
                        Case 1
                            polyCount += 1
                            ReDim Preserve polygondata(polyCount)
                            svx1 = x1
                            svy1 = y1
                            svx2 = x2
                            svy2 = y2
                            dx = svx1 - XYx
                            dy = svy1 - XYy
                            dist1 = dx * dx + dy * dy
                            dx = svx2 - XYx
                            dy = svy2 - XYy
                            dist2 = dx * dx + dy * dy
                            ' Line: the end farther from the current point is appended, because
                            ' the nearer end is treated as already reached. Example: current point
                            ' (0,0) and line (0.1,0)-(5,0) give dist1 = 0.01 < dist2 = 25, so
                            ' (5,0) is added.
                            If dist1 < dist2 Then
                                polygondata(polyCount).X = svx2
                                polygondata(polyCount).Y = svy2
                            Else
                                polygondata(polyCount).X = svx1
                                polygondata(polyCount).Y = svy1
                            End If
                            XYx = polygondata(polyCount).X
                            XYy = polygondata(polyCount).Y

                        Case 2
                            Dim da, x2c, x4, ds, pret1 As Single
                            'calculate break count for arc'
                            If Drawings(CurrentDrawingIndex).DrawScreen.PrintFlag Then
                                ' The angular step in radians grows with CRScale, shrinks with
                                ' radius and has a floor of 0.01. For example, CRScale 40 and
                                ' radius 1 give 0.1, so a half circle takes about 32 stepped
                                ' points.
                                ds = print.PrintDrawScreen.CRScale / (400 * .radius)
                            Else
                                ds = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / (400 * .radius)
                            End If
                            If ds < 0.01 Then ds = 0.01
                            ' TWOPI is 2π as a Single. A full circle is walked from 0 to 2π
                            ' with a positive step, whatever the current point.
                            If .betapc = 0 And .betapt = TWOPI Then
                                da = .betapc
                                x4 = .betapt
                                x2c = 1
                            Else
                                ' Otherwise the walk direction depends on which end is nearer the
                                ' current point. Nearer (x1, y1) walks from betapc down to betapt
                                ' with a negative step; otherwise it walks from betapt up to
                                ' betapc. 2π is added where needed so the start lies on the right
                                ' side of the end for that step sign.
                                dx = XYx - x2
                                dy = XYy - y2
                                dist1 = dx * dx + dy * dy
                                dx = XYx - x1
                                dy = XYy - y1
                                dist2 = dx * dx + dy * dy
                                If dist2 < dist1 Then
                                    da = .betapc
                                    x4 = .betapt
                                    If da < x4 Then da = da + TWOPI
                                    x2c = -1
                                Else
                                    da = .betapt
                                    x4 = .betapc
                                    If da > x4 Then x4 = x4 + TWOPI
                                    x2c = 1
                                End If
                            End If
                            ' pret1 is the change in z per unit of arc length, so in the side
                            ' views Y runs from z2 at betapt to z1 at betapc. Example: z1 = 10, z2
                            ' = 0, radius 2, betapc = π and betapt = 0 give pret1 = 10/(2π). At
                            ' angle π/2 the height is then 10/(2π)·(π/2)·2 = 5.
                            pret1 = (.z1 - .z2) / CheckZero(.radius * (.betapc - .betapt))
                            For n1 = da To x4 Step ds * x2c
                                polyCount += 1
                                ReDim Preserve polygondata(polyCount)
                                Select Case AxisType
                                    Case 1
                                        polygondata(polyCount).X = CheckZero(.radius * Math.Cos(n1) + .x3)
                                        polygondata(polyCount).Y = .z2 + pret1 * (n1 - .betapt) * .radius
                                    Case 2
                                        polygondata(polyCount).X = CheckZero(.radius * Math.Sin(n1) + .y3)
                                        polygondata(polyCount).Y = .z2 + pret1 * (n1 - .betapt) * .radius
                                    Case Else
                                        polygondata(polyCount).X = CheckZero(.radius * Math.Cos(n1) + .x3)
                                        polygondata(polyCount).Y = CheckZero(.radius * Math.Sin(n1) + .y3)
                                End Select
                            Next n1
                            ' The For loop may stop short of x4, so the exact end angle is
                            ' appended as the last point.
                            polyCount += 1
                            ReDim Preserve polygondata(polyCount)
                            Select Case AxisType
                                Case 1
                                    polygondata(polyCount).X = CheckZero(.radius * Math.Cos(x4) + .x3)
                                    polygondata(polyCount).Y = .z2 + pret1 * (x4 - .betapt) * .radius
                                Case 2
                                    polygondata(polyCount).X = CheckZero(.radius * Math.Sin(x4) + .y3)
                                    polygondata(polyCount).Y = .z2 + pret1 * (x4 - .betapt) * .radius
                                Case Else
                                    polygondata(polyCount).X = CheckZero(.radius * Math.Cos(x4) + .x3)
                                    polygondata(polyCount).Y = CheckZero(.radius * Math.Sin(x4) + .y3)
                            End Select
                            XYx = polygondata(polyCount).X
                            XYy = polygondata(polyCount).Y
                        Case 3 ' spiral
                            Dim dspt, dspc As Single
                            Dim spiralcode As Integer
                            Dim dds As Single
                            ' Spiral: the parameter runs between 0 and .y3 in steps of 0.05, and
                            ' Math.Sign(.y3) gives the step its sign. If the current point is
                            ' nearer (x2, y2) the walk goes from 0 to .y3, otherwise from .y3 back
                            ' to 0.
                            dds = 0.05
                            dx = XYx - x2
                            dy = XYy - y2
                            dist1 = dx * dx + dy * dy
                            dx = XYx - x1
                            dy = XYy - y1
                            dist2 = dx * dx + dy * dy
                            If dist2 > dist1 Then
                                distc = 0
                                Dist = .y3
                                spiralcode = 1 * Math.Sign(.y3)
                            Else
                                distc = .y3
                                Dist = 0
                                spiralcode = -1 * Math.Sign(.y3)
                            End If

                            For n1 = distc To Dist Step dds * spiralcode
                                polyCount += 1
                                ReDim Preserve polygondata(polyCount)
                                CalcSpiralPoint(x2, y2, .x3, .y3, .z3, n1, dspc, dspt)
                                polygondata(polyCount).X = dspc 'XY output
                                polygondata(polyCount).Y = dspt 'Z output
                            Next n1
                            ' As with arcs, the end value Dist is added explicitly in case the
                            ' stepping stops short of it.
                            polyCount += 1
                            ReDim Preserve polygondata(polyCount)
                            CalcSpiralPoint(x2, y2, .x3, .y3, .z3, Dist, dspc, dspt)
                            polygondata(polyCount).X = dspc 'XY output
                            polygondata(polyCount).Y = dspt 'Z output
                            XYx = polygondata(polyCount).X
                            XYy = polygondata(polyCount).Y

                        ' kc 4 adds only its (x1, y1) point and moves the current point to svx1,
                        ' svy1, the end last saved by the first-object or line branch.
                        Case 4
                            polyCount += 1
                            ReDim Preserve polygondata(polyCount)
                            polygondata(polyCount).X = x1
                            polygondata(polyCount).Y = y1
                            XYx = svx1
                            XYy = svy1
                        ' kc 6 repeats the previous point, adding no new position.
                        Case 6
                            polyCount += 1
                            ReDim Preserve polygondata(polyCount)
                            polygondata(polyCount).X = polygondata(polyCount - 1).X
                            polygondata(polyCount).Y = polygondata(polyCount - 1).Y
                            XYx = svx1
                            XYy = svy1
                    End Select
                End If
            End With
        Next n
        Dim tolerr1 As Single
        ' tolerr1 = h·CRScale/w, and each Y becomes tolerr1 − Y, which mirrors the path
        ' vertically. Example: w = 800, h = 600 and CRScale = 40 give 30, so Y = 10 becomes 20.
        tolerr1 = h * (ThisCRScale / w)
        For n = 0 To UBound(polygondata)
            polygondata(n).Y = tolerr1 - polygondata(n).Y
        Next n
    End Sub

    ''' <summary>
    ''' Appends NewObjectRow to figure AddFigRow without AddToFigure's duplicate check, undo step,
    ''' SaveFlag or box update.
    ''' </summary>
    Sub AddToFigure2(ByVal DrawingIndex As Integer, ByVal NewObjectRow As Integer, ByVal AddFigRow As Integer)
        Dim p As String
        p = NewObjectRow.ToString.PadLeft(10)
        Drawings(DrawingIndex).ObjectArray(AddFigRow).text = Drawings(DrawingIndex).ObjectArray(AddFigRow).text + p
    End Sub

    ''' <summary>
    ''' Parses a figure's member list into values, with the entry count in values(0) and the row
    ''' numbers in list order from values(1) on. A Nothing or empty list gives {0}. Text of 1 to 5
    ''' characters rounds to 0 entries and returns with values untouched.
    ''' </summary>
    Sub GetObjects(ByVal drawingindex As Integer, ByVal TheFigure As Integer, ByRef values() As Integer)
        Dim FigureList As String
        Dim z, count As Integer
        Dim u As UInteger
        Dim t As ULong
        Dim y As Char
        FigureList = Drawings(drawingindex).ObjectArray(TheFigure).text
        If FigureList Is Nothing Or FigureList = "" Then
            ReDim values(0)
            values(0) = 0
            Exit Sub
        End If
        Dim EmbeddNum As Integer = Len(FigureList) / 10
        If EmbeddNum = 0 Then Exit Sub
        ReDim values(EmbeddNum)
        values(0) = EmbeddNum
        ' Each 10-character field is decoded by hand. Leading spaces are skipped by advancing z
        ' inside the For loop, then each digit adds its character code minus 48, the code of "0".
        ' Example: "       123" skips 7 spaces, then t becomes 1, 12 and 123.
        For n = 0 To FigureList.Length - 10 Step 10
            t = 0
            For z = n To n + 9
                y = FigureList.Chars(z)
                u = Convert.ToUInt16(y)
                While u = 32 AndAlso z <= n + 9
                    z += 1
                    y = FigureList.Chars(z)
                    u = Convert.ToUInt16(y)
                End While
                u = u - 48UI
                t = t * 10UL + u
            Next
            If CInt(t) > 0 Then
                values(count + 1) = CInt(t)
            Else
                values(count + 1) = 0
            End If
            count += 1
        Next
    End Sub

    ''' <summary>
    ''' Expands a figure into its member objects, replacing each nested figure with its own expanded
    ''' contents, so TheArray holds only non-figure rows in list order, with the count in
    ''' TheArray(0). TheArray becomes {-1} when more than 10000 is passed in, after a nested
    ''' failure, when the count exceeds 1000 after a nested call, or on any run-time error while
    ''' onerrflag is set. An empty figure returns with TheArray untouched.
    ''' </summary>
    Sub GetFigureObjects(ByVal totalrecursions As Integer, ByVal drawingindex As Integer, ByVal TheFigure As Integer, ByRef TheArray() As Integer)
        Dim n, MaxObject, m, TheObject, Htotal As Integer
        Dim values(0) As Integer
        If onerrflag = True Then On Error GoTo L1
        If totalrecursions > 10000 Then
            ReDim TheArray(0)
            TheArray(0) = -1
            totalrecursions = 0
            Exit Sub
        End If
        Dim EmbeddNum As Integer = Len(Drawings(drawingindex).ObjectArray(TheFigure).text) / 10
        If EmbeddNum = 0 Then Exit Sub
        MaxObject = UBound(Drawings(drawingindex).ObjectArray)
        ReDim TheArray(100)

        For n = 1 To EmbeddNum
            TheObject = CInt(Mid$(Drawings(drawingindex).ObjectArray(TheFigure).text, ((n - 1) * 10) + 1, 10))
            ' Entries for rows 9 and below, or past the end of ObjectArray, are ignored. A slot is
            ' reserved for each kept entry, and the array grows in blocks of 100.
            If TheObject <= MaxObject And TheObject > 9 Then
                Htotal += 1
                If UBound(TheArray) < Htotal Then ReDim Preserve TheArray(Htotal + 100)
                If TheObject <> TheFigure Then
                    If Drawings(drawingindex).ObjectArray(TheObject).kc = 6 Then
                        ReDim values(0)
                        ' totalrecursions counts the nested figures met at this level, starting
                        ' from the caller's value, and is passed down as the next level's start;
                        ' it is ByVal, so the resets here affect only this call.
                        totalrecursions += 1
                        m = totalrecursions
                        GetFigureObjects(m, drawingindex, TheObject, values)
                        If values(0) < 0 Or m > 1000 Then
                            ReDim TheArray(0)
                            TheArray(0) = -1
                            totalrecursions = 1001
                            Exit Sub
                        End If
                        ' The reserved slot is given back before the nested figure's rows are
                        ' copied in, so a figure member takes no slot of its own.
                        Htotal -= 1
                        If values(0) > 0 Then
                            For m1 = 1 To values(0)
                                Htotal += 1
                                If UBound(TheArray) < Htotal Then ReDim Preserve TheArray(Htotal + 100)
                                TheArray(Htotal) = values(m1)
                            Next m1
                        End If
                    Else
                        TheArray(Htotal) = TheObject
                    End If
                End If
            End If
        Next n
        ' Trims the spare capacity so UBound equals the count.
        ReDim Preserve TheArray(Htotal)
        TheArray(0) = Htotal
        totalrecursions = 0
L0:
        Exit Sub
L1:
        ReDim TheArray(0)
        TheArray(0) = -1
        totalrecursions = 1001
        Resume L0
    End Sub

    ''' <summary>
    ''' Recomputes the stored bounding boxes (bx1..bz2) of figure ThisFigureRow, then of every
    ''' figure nested in it, then of each ancestor, so a change inside one figure reaches all the
    ''' way up. Row 0 and rows that are not figures are ignored.
    ''' </summary>
    Sub UpdateFigureBoundingBox(ByVal DrawingIndex As Integer, ByVal ThisFigureRow As Integer)
        If ThisFigureRow <= 0 Then Exit Sub
        If Drawings(DrawingIndex).ObjectArray(ThisFigureRow).kc <> 6 Then Exit Sub
        Dim ThisEmbeddArray(0) As Integer
        Dim ThisObjectRow As Integer
        Dim ParentFigArray(0) As Integer
        Dim mblx1, mbly1, mblz1, mblx2, mbly2, mblz2 As Single
        ' GetMaxObjectSize writes directly into the figure's bx1..bz2 fields.
        GetMaxObjectSize(FormMain.PictureBox1, DrawingIndex, ThisFigureRow, Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bx1, Drawings(DrawingIndex).ObjectArray(ThisFigureRow).by1, Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bz1, Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bx2, Drawings(DrawingIndex).ObjectArray(ThisFigureRow).by2, Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bz2)
        ' ThisEmbeddArray starts with only element 0, because GetEmbeddedFigures appends to
        ' whatever it is given.
        GetEmbeddedFigures(DrawingIndex, ThisFigureRow, ThisEmbeddArray)
        For m = 1 To ThisEmbeddArray(0)
            GetMaxObjectSize(FormMain.PictureBox1, DrawingIndex, ThisEmbeddArray(m), mblx1, mbly1, mblz1, mblx2, mbly2, mblz2)
            Drawings(DrawingIndex).ObjectArray(ThisEmbeddArray(m)).bx1 = mblx1
            Drawings(DrawingIndex).ObjectArray(ThisEmbeddArray(m)).by1 = mbly1
            Drawings(DrawingIndex).ObjectArray(ThisEmbeddArray(m)).bz1 = mblz1
            Drawings(DrawingIndex).ObjectArray(ThisEmbeddArray(m)).bx2 = mblx2
            Drawings(DrawingIndex).ObjectArray(ThisEmbeddArray(m)).by2 = mbly2
            Drawings(DrawingIndex).ObjectArray(ThisEmbeddArray(m)).bz2 = mblz2
            ' Nested figures with FontSize above 0 also get SetGridBounds, as does this figure
            ' just below.
            If Drawings(DrawingIndex).ObjectArray(ThisEmbeddArray(m)).FontSize > 0.0# Then SetGridBounds(ThisEmbeddArray(m), DrawingIndex)
        Next m
        If Drawings(DrawingIndex).ObjectArray(ThisFigureRow).kc = 6 And Drawings(DrawingIndex).ObjectArray(ThisFigureRow).FontSize > 0.0# Then SetGridBounds(ThisFigureRow, DrawingIndex)

        'update figure boxes housing this figure
        ReDim ParentFigArray(0)
        ' Ancestors come outermost first, and each is recomputed from its contents.
        GetParentFiguresAll(DrawingIndex, ThisFigureRow, ParentFigArray)
        If ParentFigArray(0) > 0 Then
            For n = 1 To ParentFigArray(0)
                ThisObjectRow = ParentFigArray(n)
                GetMaxObjectSize(FormMain.PictureBox1, DrawingIndex, ThisObjectRow, Drawings(DrawingIndex).ObjectArray(ThisObjectRow).bx1, Drawings(DrawingIndex).ObjectArray(ThisObjectRow).by1, Drawings(DrawingIndex).ObjectArray(ThisObjectRow).bz1, Drawings(DrawingIndex).ObjectArray(ThisObjectRow).bx2, Drawings(DrawingIndex).ObjectArray(ThisObjectRow).by2, Drawings(DrawingIndex).ObjectArray(ThisObjectRow).bz2)
            Next n
        End If

    End Sub
    ''' <summary>
    ''' Looks for ObjectRow among the members of FigureRow and of figures nested in it. It returns
    ''' ObjectRow when it is a direct member of FigureRow or a non-figure member of a child figure.
    ''' It returns a grandchild figure's row when the recursive search finds ObjectRow under it, and
    ''' 0 when nothing matches.
    ''' </summary>
    Function CheckInFigure(ByVal DrawingIndex As Integer, ByVal ObjectRow As Integer, ByVal FigureRow As Integer) As Integer
        Dim FoundFig As Integer
        Dim FigureList(0), ThisObject, n1 As Integer
        Dim FigureList1(0) As Integer
        GetObjects(DrawingIndex, FigureRow, FigureList)
        For n = 1 To FigureList(0)
            If ObjectRow = FigureList(n) Then
                FoundFig = ObjectRow
                Exit For
            Else
                ' A child figure's members are scanned here: figures among them are searched
                ' recursively, and other members are compared directly.
                If Drawings(DrawingIndex).ObjectArray(FigureList(n)).kc = 6 Then
                    GetObjects(DrawingIndex, FigureList(n), FigureList1)
                    For n1 = 1 To FigureList1(0)
                        If Drawings(DrawingIndex).ObjectArray(FigureList1(n1)).kc = 6 Then
                            ThisObject = CheckInFigure(DrawingIndex, ObjectRow, FigureList1(n1))
                            If ThisObject > 0 Then
                                FoundFig = FigureList1(n1)
                                Return FoundFig
                            End If
                        Else
                            If ObjectRow = FigureList1(n1) Then
                                FoundFig = ObjectRow
                                Return FoundFig
                            End If
                        End If
                    Next n1
                End If
            End If
        Next n
        CheckInFigure = FoundFig
    End Function

    ''' <summary>
    ''' Replaces the entry for oldrow with newrow in the lowest-numbered figure that lists oldrow,
    ''' keeping its place in the list; any other figure listing oldrow keeps it. Example: for a
    ''' 30-character list matched at u = 11, the result is the first 10 characters, the new field,
    ''' then the last 30 − 20 = 10 characters.
    ''' </summary>
    Sub ReplaceFigureObject(ByVal drawingindex As Integer, ByVal oldrow As Integer, ByRef newrow As Integer)
        Dim p, FigureList As String
        Dim u As Integer
        p = newrow.ToString.PadLeft(10)
        Dim oldp As String = oldrow.ToString.PadLeft(10)
        For n = 1 To UBound(Drawings(drawingindex).ObjectArray)
            If Drawings(drawingindex).ObjectArray(n).kc = 6 Then
                FigureList = Drawings(drawingindex).ObjectArray(n).text
                u = InStr(FigureList, oldp, vbBinaryCompare)
                If u > 0 Then
                    Drawings(drawingindex).ObjectArray(n).text = Left$(FigureList, u - 1) + p + Right$(FigureList, Len(FigureList) - (u + 9))
                    Exit For
                End If
            End If
        Next n
    End Sub

    ''' <summary>
    ''' Detaches thisObjectRow, without an undo step, from the first figure that lists it, skipping
    ''' the row itself. That figure's Locked value 2 is lowered to 1 first. If the object was its
    ''' only member, RemoveFromFigure deletes that figure.
    ''' </summary>
    Sub RemoveFromFigures(ByVal DrawingIndex As Integer, ByVal thisObjectRow As Integer, ByVal updateBox As Boolean)
        Dim p As String
        For n = 1 To UBound(Drawings(DrawingIndex).ObjectArray)
            If Drawings(DrawingIndex).ObjectArray(n).kc = 6 Then
                If n <> thisObjectRow Then
                    p = thisObjectRow.ToString.PadLeft(10)
                    If InStr(1, Drawings(DrawingIndex).ObjectArray(n).text, p, vbBinaryCompare) > 0 Then
                        If Drawings(DrawingIndex).ObjectArray(n).Locked = 2 Then Drawings(DrawingIndex).ObjectArray(n).Locked = 1
                        RemoveFromFigure(DrawingIndex, thisObjectRow, n, exitflag, False, updateBox)
                        Exit For
                    End If
                End If
            End If
        Next n
    End Sub
    ''' <summary>
    ''' Flattens figure thisMergeFigureNumber in place. Its member list is rewritten to hold only
    ''' non-figure objects, gathered depth-first in list order from all nested figures, and those
    ''' nested figure rows are cleared. A copy of each cleared figure is appended to
    ''' thisCancelChildFigs, with kc holding its row number instead of a kind.
    ''' </summary>
    Public Sub FigureMerge(ByVal thisDrawingIndex As Integer, ByVal thisMergeFigureNumber As Integer, ByRef thisCancelChildFigs() As ObjectType)
        Dim thisNewFig(0) As Integer
        Call FigureMergeSub(thisDrawingIndex, thisNewFig, thisMergeFigureNumber, thisCancelChildFigs)
        Drawings(thisDrawingIndex).ObjectArray(thisMergeFigureNumber).text = ""
        ' thisNewFig(0) is the unused starting element, so entries are read from 1.
        For thisn As Integer = 1 To UBound(thisNewFig)
            Dim P As String
            P = thisNewFig(thisn).ToString.PadLeft(10)
            Drawings(thisDrawingIndex).ObjectArray(thisMergeFigureNumber).text = Drawings(thisDrawingIndex).ObjectArray(thisMergeFigureNumber).text + P
        Next
    End Sub
    ''' <summary>
    ''' Recursive worker for FigureMerge: appends the non-figure members of ThisMergeFigNum to
    ''' ThisNewFig and dissolves each nested figure after first handling that figure's own children.
    ''' </summary>
    Public Sub FigureMergeSub(ByVal thisdrawingindex As Integer, ByRef ThisNewFig() As Integer, ByVal ThisMergeFigNum As Integer, ByRef thisCancelChildFigs() As ObjectType)
        Dim ThisMergeList(0) As Integer
        GetObjects(thisdrawingindex, ThisMergeFigNum, ThisMergeList)
        For thisn As Integer = 1 To UBound(ThisMergeList)
            Dim thisMergeFig As Integer = ThisMergeList(thisn)
            If Drawings(thisdrawingindex).ObjectArray(thisMergeFig).kc = 6 Then
                Call FigureMergeSub(thisdrawingindex, ThisNewFig, thisMergeFig, thisCancelChildFigs)
                ' The copy is taken after the recursion but before this figure's text is cleared,
                ' so it keeps its original member list; appending from UBound + 1 leaves the
                ' caller's element 0 untouched.
                Dim thisupperbound As Integer = UBound(thisCancelChildFigs) + 1
                ReDim Preserve thisCancelChildFigs(thisupperbound)
                thisCancelChildFigs(thisupperbound) = Drawings(thisdrawingindex).ObjectArray(thisMergeFig)
                thisCancelChildFigs(thisupperbound).kc = thisMergeFig
                Drawings(thisdrawingindex).ObjectArray(thisMergeFig).text = ""
                ' kc 0 marks the row as empty, as DeleteFigureDef does.
                Drawings(thisdrawingindex).ObjectArray(thisMergeFig).kc = 0
            Else
                Dim thisupperbound As Integer = UBound(ThisNewFig) + 1
                ReDim Preserve ThisNewFig(thisupperbound)
                ThisNewFig(thisupperbound) = thisMergeFig
            End If
        Next
    End Sub
End Module
