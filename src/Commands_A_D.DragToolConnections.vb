' Carries out the pop-up drag toolbar's commands on the object or figure being dragged, and snaps
' a dragged object to a nearby line, arc or spline end. DragToolCommand picks one action by tool
' index and works on DragObjectRow, HighlightObject and CurrentDrawingIndex. It passes new row
' numbers back through its ByRef arguments. CheckEndpointsDrag calls FindConnection once per
' candidate object, then moves the object so its end lands on the found point. All three routines
' share their results through module-wide state rather than return values: exitflag,
' FoundObjectRow, foundpointx/y, FindMouseDownX/Y and the dragdx/dy/dz offsets.
Option Strict Off
Option Explicit On
Partial Module Commands_A_D

    ''' <summary>
    ''' Runs one toolbar action by ThisToolIndex. Not every case writes DrawNewPosition and
    ''' SetHighlightObject2, so a case that skips them leaves the caller's values as they were.
    ''' toolbartype is only passed on to MatrixObject.
    ''' </summary>
    Public Sub DragToolCommand(ByVal ThisToolIndex As Integer, ByRef DrawNewPosition As Integer, ByRef SetHighlightObject2 As Integer, ByVal toolbartype As Integer)

        Dim TempBox As BoxType
        Dim insertobj As Integer
        Dim objectrows() As Integer
        Dim i, j As Integer
        Dim holdfoundrow As Object
        Dim commandname As String
        Dim actiontype As Integer
        Dim figurenumber As Integer
        Dim NewFigureRow As Integer
        Dim figureposition As Integer
        Dim FigureString As String
        Dim keepoldfigure As Boolean


        ' Only the indices listed below do anything; any other index falls through with no effect.
        Select Case ThisToolIndex
            Case 2
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                ' The box is read before the delete so the redraw below can still cover the area
                ' the object used to fill.
                Call GetObjectBox(0, CurrentDrawingIndex, TempBox, DragObjectRow)

                Call DeleteObject(CurrentDrawingIndex, DragObjectRow, True, True, 3)
                Call DrawWindowMultiple(TempBox, True, True)
                HighlightObject = 0
                DragObjectRow = 0
                dragflag = 0
                MasterCol = 1
                Call MasterControl(True)
                FormMain.DgvObject.ClearDGV()

            ' The copy is placed with CopyObject, and the new row is returned through insertobj.
            ' That row then becomes the dragged and highlighted object.
            Case 3

                'Copy Object
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


                Dim CRScale100 As Single

                ' Derived from the current screen scale, e.g. CRScale 60 gives 2. The same value
                ' is passed to two of CopyObject's parameters.
                CRScale100 = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 30


                If DragObjectType = 6 Then
                    Drawings(CurrentDrawingIndex).TreeViewChanged = True
                End If

                Call CopyObject(CurrentDrawingIndex, DragObjectRow, CRScale100, CRScale100, 0, True, True, insertobj, True)

                DragObjectRow = insertobj
                DrawNewPosition = DragObjectRow
                SetHighlightObject2 = DragObjectRow
                ' Row 1's kind is cleared to 0 after the copy. Case 15 tests row 1's kind, and
                ' this keeps a stale value there from being read later.
                Drawings(CurrentDrawingIndex).ObjectArray(1).kc = 0

                ' The new mouse-down point is the saved rotation point plus the copy offsets. The
                ' rotation point is then looked up again for the copy.
                FindMouseDownX = DragData.rotatex + copyDX
                FindMouseDownY = DragData.rotatey + copyDY
                FindMouseDownZ = DragData.rotatez + copyDZ

                DragData.DragObjectRow = DragObjectRow
                ' FindObject reports failure through exitflag. On failure the flag is reset here
                ' so later code doesn't see a stale True.
                Call FindObject(17, 19, exitflag)
                If exitflag = False Then
                    DragData.rotatefoundrow = FoundObjectRow
                    Call GetFigureRotationPoint(DragData.rotatefoundrow, FindMouseDownX, FindMouseDownY, DragData.rotatex, DragData.rotatey, DragData.rotatez, DragData.rotateend)
                Else
                    exitflag = False
                End If

                ' Keeping the new row and a copy of DragData lets later drag steps reset to this
                ' state.
                DragResetRow = DragObjectRow
                LastDragData = DragData

            Case 4

                'Get Object Style and Layer
                Drawings(CurrentDrawingIndex).DrawScreen.Style = Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).Style
                ' The highlighted object's style and layer become the drawing's current defaults.
                ' SetupLayersStyles then applies them to the screen.
                Drawings(CurrentDrawingIndex).DrawScreen.Layer = Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).layer
                Call SetupLayersStyles(CurrentDrawingIndex)

            Case 5

                'Change Object or Figure Properties
                If DragObjectType = 6 Then
                    ' For a figure, one undo action is opened first. Each member row is then saved
                    ' under it, so the whole property change can be undone together.
                    Call SaveUndoAction("Change Figure Properties")
                    ReDim objectrows(0)
                    Call GetFigureObjects(0, CurrentDrawingIndex, DragObjectRow, objectrows)

                    ' objectrows(0) holds the member count and rows 1..count hold the member row
                    ' numbers. A count of 0 saves nothing.
                    For i = 1 To objectrows(0)
                        j = objectrows(i)
                        Call SaveObject(Drawings(CurrentDrawingIndex).ObjectArray(j), 2, j, False, "Change Properties", True, CurrentDrawingIndex)
                    Next i
                    SetHighlightObject2 = DragObjectRow

                Else
                    Call SaveObject(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow), 2, DragObjectRow, True, "Change Properties", True, CurrentDrawingIndex)
                    SetHighlightObject2 = DragObjectRow
                End If

                ' dragflag 11 tells CommandDrag which drag mode to continue in after the
                ' properties change.
                dragflag = 11

                Call CommandDrag(False, 0, False, 0, 0)
                DrawNewPosition = DragObjectRow

            Case 6, 7, 8, 9
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                ' Each tool sets an actiontype code for MatrixObject and a name for the undo list:
                ' 3 rotate, 1 size, 2 flip X, 5 flip Y.
                Select Case ThisToolIndex
                    Case 6

                        ' RotateObject
                        If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc <> 6 Then

                            Call CheckLocked(DragObjectRow, 0, True, exitflag)
                        End If
                        actiontype = 3
                        commandname = "Rotate Object"
                    Case 7

                        ' Size Object
                        Call CheckLocked(DragObjectRow, DragFigure, True, exitflag)
                        actiontype = 1
                        commandname = "Size Object"

                    Case 8
                        actiontype = 2
                        commandname = "Flip X"

                    Case 9
                        actiontype = 5
                        commandname = "Flip Y"

                End Select


                ' The type is read again from the row itself, so the code below follows the
                ' object's actual kind rather than an earlier setting.
                DragObjectType = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc
                If DragObjectType = 6 Then
                    holdfoundrow = DragObjectRow
                Else
                    holdfoundrow = 0
                End If
                ' exitflag True here means CheckLocked refused the change, so nothing is saved or
                ' drawn. The flag is then cleared.
                If exitflag = False Then
                    Call GetObjectBox(0, CurrentDrawingIndex, TempBox, DragObjectRow)

                    ' The undo entry is saved before the transform so it holds the object's state
                    ' from before the change.
                    Call SaveUndoAction(commandname)

                    ' The transform centre is the global rotation point grotatex/y/z. It also
                    ' becomes the found point afterwards.
                    CursorX = grotatex
                    CursorY = grotatey
                    CursorZ = grotatez


                    Call MatrixObject(DragObjectType, DragObjectRow, DragFigure, actiontype, CursorX, CursorY, CursorZ, toolbartype)
                    ' endflag 1 after MatrixObject makes the code drop the last undo entry, the
                    ' one just saved, so no entry is left behind. endflag is reset to 0 for the
                    ' next use.
                    If endflag = 1 Then
                        endflag = 0
                        UndoDrawings.Remove(UndoDrawings(UndoDrawings.Count - 1))
                    End If

                    ' The old box is redrawn first to clear the previous image. The object is then
                    ' drawn at its new place.
                    Call DrawWindowMultiple(TempBox, True, True)
                    Call DrawObjectWindowMultiple(CurrentDrawingIndex, DragObjectRow)

                    foundpointx = grotatex
                    foundpointy = grotatey
                    foundpointz = grotatez

                    SetHighlightObject2 = DragObjectRow
                    ' Marks this drawing's 3D view as changed and the drawing as unsaved.
                    Talrarel.View3dChanged(CurrentDrawingIndex) = True

                    Drawings(CurrentDrawingIndex).SaveFlag = True
                Else
                    exitflag = False
                End If
                DragResetRow = DragObjectRow
                LastDragData = DragData

            Case 10

                'Reverse circle arc
                ToolSetup.CommandStep = 1
                enterflag = 1
                FoundObjectRow = HighlightObject
                keepoldfigure = False
                Call CircleReverse(keepoldfigure, DrawNewPosition, SetHighlightObject2)

            Case 11

                'Divide into segments
                ToolSetup.CommandStep = 2
                ' The kind check runs only for highlight rows of 10 and above. For lower rows the
                ' divide runs without it.
                If HighlightObject >= 10 Then
                    enterflag = 1
                    FoundObjectRow = HighlightObject
                    ' Kinds 1 (line) and 2 (arc) may be divided; any other kind shows a message
                    ' and leaves the routine.
                    Select Case Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).kc
                        Case 1, 2
                        Case Else
                            MsgBox("Only Lines and Arcs can be Divided", MsgBoxStyle.OkOnly, "Divide")
                            Exit Sub
                    End Select
                End If
                keepoldfigure = False
                Call DivideIntoSegments(keepoldfigure, SetHighlightObject2)
                ' The value DivideIntoSegments wrote to SetHighlightObject2 is replaced by
                ' DragObjectRow.
                SetHighlightObject2 = DragObjectRow
                MasterCol = 1

            Case 12

                'Divide at Spacing
                ToolSetup.CommandStep = 2
                If HighlightObject >= 10 Then
                    enterflag = 1
                    Select Case Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).kc
                        Case 1, 2
                        Case Else
                            MsgBox("Only Lines and Arcs can be Divided", MsgBoxStyle.OkOnly, "Divide")
                            Exit Sub
                    End Select
                End If

                keepoldfigure = False
                ' Unlike Case 11, FoundObjectRow is not set here, and SetHighlightObject2 keeps
                ' whatever DivideAtSpacing returns.
                Call DivideAtSpacing(keepoldfigure, SetHighlightObject2, 0)
                MasterCol = 1


            Case 15
                'Create Figure
                If Drawings(CurrentDrawingIndex).ObjectArray(1).kc = 6 Then


                    Call SaveUndoAction("Create Figure")
                    ReDim objectrows(0)
                    ' Gets the objects that belong to row 1. A single member that is already a
                    ' figure is refused, because the figure would only wrap another figure.
                    Call GetObjects(CurrentDrawingIndex, 1, objectrows)

                    If objectrows(0) = 1 Then
                        If Drawings(CurrentDrawingIndex).ObjectArray(objectrows(1)).kc = 6 Then
                            Beep()
                            MsgBox("The selected object is already defined as Figure " & Str(objectrows(1)), MsgBoxStyle.Information, "Edit- Create Figure")

                            ' The screen is fully refreshed before leaving so the drag highlight
                            ' is cleared.
                            Call TotalRefresh()
                            Exit Sub
                        End If
                    End If


                    ' A new figure row is made, and row 1's whole record is copied into it. The
                    ' new row's own Position is kept, since the copy would otherwise overwrite it
                    ' with row 1's.
                    Call MakeNewFigure(CurrentDrawingIndex, NewFigureRow)
                    figureposition = Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow).Position
                    Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow) = Drawings(CurrentDrawingIndex).ObjectArray(1)

                    ' Row 1's kind is cleared so the group record no longer looks like a figure.
                    Drawings(CurrentDrawingIndex).ObjectArray(1).kc = 0
                    Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow).Position = figureposition
                    SetHighlightObject2 = NewFigureRow


                Else
                    If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 6 Then
                        Beep()
                        MsgBox("The selected object is already defined as Figure " & Str(DragObjectRow), MsgBoxStyle.Information, "Edit- Create Figure")

                        Call TotalRefresh()
                        Exit Sub
                    End If

                    ' GetFigureNumber returns 0 when the object belongs to no figure. Any positive
                    ' value is the figure that holds it, and the object is refused.
                    Call GetFigureNumber(CurrentDrawingIndex, DragObjectRow, figurenumber)
                    If figurenumber > 0 Then

                        Beep()
                        MsgBox("The selected object is already defined in Figure " & Str(figurenumber), MsgBoxStyle.Information, "Edit- Create Figure")
                        Call TotalRefresh()

                        Exit Sub
                    Else
                        Call MakeNewFigure(CurrentDrawingIndex, NewFigureRow)
                        ' For a single object the new figure starts empty and the object is added
                        ' to it.
                        Call AddToFigure(CurrentDrawingIndex, DragObjectRow, NewFigureRow, 1, True)
                    End If
                End If
                ' Both paths end with the new figure as the highlighted and dragged object.
                ' dragflag 7 then makes CommandDrag carry on with the figure.
                HighlightObject = NewFigureRow
                DragObjectRow = NewFigureRow
                DragObjectType = 6
                Drawings(CurrentDrawingIndex).SaveFlag = True
                Drawings(CurrentDrawingIndex).TreeViewChanged = True

                dragflag = 7
                Call CommandDrag(False, 0, False, 0, 0)

                DrawNewPosition = NewFigureRow


            Case 16
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


                ' A figure's text holds its members' figure strings, so a substring match on the
                ' text finds the figure that holds HighlightObject. The first match in row order
                ' wins.
                FigureString = MakeFigureString(HighlightObject)
                ' exitflag starts True, and RemoveFromFigure is expected to clear it on success. A
                ' True after the loop means either no figure matched or the removal failed.
                exitflag = True
                For figureposition = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
                    If InStr(1, Drawings(CurrentDrawingIndex).ObjectArray(figureposition).text, FigureString) > 0 Then
                        ' After Exit For, figureposition still holds the matching figure's row.
                        ' That row is used for the redraw below.
                        Call RemoveFromFigure(CurrentDrawingIndex, HighlightObject, figureposition, exitflag, True, True)
                        Exit For
                    End If
                Next figureposition

                If exitflag Then
                    MsgBox("The Selected Object: " & HighlightObject.ToString & "  is not part of a Figure." & vbLf & vbLf _
                           & "Use <shift>+<ctrl> keys to select a single object to be Removed from a Figure.", MsgBoxStyle.OkOnly, "Remove From Figure")
                    exitflag = False
                Else
                    Drawings(CurrentDrawingIndex).SaveFlag = True
                    Drawings(CurrentDrawingIndex).TreeViewChanged = True

                    Using Pen_DrawSelect As New System.Drawing.Pen(System.Drawing.Color.White, 1)

                        ' The remaining figure is drawn into the back buffer with the pen set to
                        ' its own layer and style. The drawing uses the current screen corner and
                        ' scale.
                        Call SetPenColorStyle(0, m_BufferGraphics, Pen_DrawSelect, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(figureposition).layer, Drawings(CurrentDrawingIndex).ObjectArray(figureposition).Style)
                        Call DrawFigure(0, CurrentDrawingIndex, 2, figureposition, m_BufferGraphics, Pen_DrawSelect,
                               m_BufferGraphics.VisibleClipBounds.Width, m_BufferGraphics.VisibleClipBounds.Height,
                              Drawings(CurrentDrawingIndex).DrawScreen.CornerX,
                            Drawings(CurrentDrawingIndex).DrawScreen.CornerY,
                          Drawings(CurrentDrawingIndex).DrawScreen.CRScale)

                    End Using

                End If
                ' Both outputs are cleared so the caller does not move or highlight any object.
                DrawNewPosition = 0
                SetHighlightObject2 = 0

            ' Opens the picture editor as a modal dialog, then hides the pop-up toolbar if it is
            ' still showing.
            Case 19
                Using EditPicture1 As New EditPicture
                    EditPicture.ShowDialog()
                End Using
                If FormMain.PopUpToolBar.Visible Then
                    FormMain.PopUpToolBar.Visible = False
                End If

        End Select


    End Sub
    ''' <summary>
    ''' Snaps the dragged object or figure to the nearest connecting end found by FindConnection.
    ''' With FinalKeyState 2 it starts the align command instead. rotatex and rotatey are not read.
    ''' exitflag is always False when the routine returns.
    ''' </summary>
    Public Sub CheckEndpointsDrag(ByVal rotatex As Single, ByVal rotatey As Single, ByVal FinalKeyState As Integer, ByRef dragobject As ObjectType, ByRef fixedobject As ObjectType, ByRef endX As Single, ByRef endY As Single, ByRef Instruction As String)

        Dim i As Integer
        Dim foundx, foundy As Single
        Dim pickdistance, holddistance As Single
        Dim ObjectRows() As Integer
        Dim FoundRow, holdrow As Integer
        Dim holdfoundrow As Integer
        Dim figureposition, figureobjectrow As Integer
        Dim holdobjectrow, holdfoundtype As Integer
        Dim holdx, holdy As Single
        Dim holdfoundpointx, holdfoundpointy As Single
        Dim dx, dy As Single


        ' For a figure, each member is tried as the connecting object and the closest outside
        ' match is kept. NoFindFigure holds the figure while the search runs and is cleared
        ' afterwards.
        If DragObjectType = 6 Then
            NoFindFigure = DragFigure

            ' Starts at 1e8 so the first valid candidate's squared distance always replaces it.
            holddistance = 100000000.0#
            ReDim ObjectRows(0)
            Call GetFigureObjects(0, CurrentDrawingIndex, DragFigure, ObjectRows)

            ' A figure whose member array goes above 200 is not searched at all; the routine
            ' simply leaves.
            If UBound(ObjectRows) > 200 Then
                NoFindFigure = 0
                Exit Sub
            End If

            For figureposition = 1 To ObjectRows(0)
                figureobjectrow = ObjectRows(figureposition)
                ' endX and endY are zeroed so FindConnection starts from the member's default end
                ' rather than a value left over from the last member.
                endX = 0
                endY = 0
                Call FindConnection(figureobjectrow, endX, endY, exitflag, FoundRow)

                If exitflag = False Then
                    ' A match whose found row is a member of the same figure is discarded, so a
                    ' figure cannot snap to itself.
                    For i = 1 To ObjectRows(0)
                        If FoundObjectRow = ObjectRows(i) Then
                            exitflag = True
                            Exit For
                        End If
                    Next i

                    If exitflag = True Then
                        exitflag = False
                    Else
                        dx = foundpointx - endX
                        dy = foundpointy - endY
                        ' Squared distance is used for ranking, so no square root is needed. For
                        ' example, dx 3 and dy 4 give 25.
                        pickdistance = dx * dx + dy * dy
                        If pickdistance < holddistance Then
                            holdobjectrow = figureobjectrow
                            holdfoundrow = FoundObjectRow
                            holddistance = pickdistance
                            holdx = endX
                            holdy = endY
                            holdfoundpointx = foundpointx
                            holdfoundpointy = foundpointy
                        End If
                    End If
                End If
            Next figureposition

            ' holdobjectrow stays 0 when no member found an outside match. The routine then leaves
            ' with nothing moved.
            If holdobjectrow = 0 Then
                exitflag = True
            Else
                ' The winning candidate is copied back into the shared found-point state.
                ' DragObjectRow becomes the member that connects.
                FoundObjectRow = holdfoundrow
                FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(holdfoundrow).kc
                DragObjectRow = holdobjectrow
                endX = holdx
                endY = holdy
                foundpointx = holdfoundpointx
                foundpointy = holdfoundpointy
                FindMouseDownX = endX
                FindMouseDownY = endY
                exitflag = False
            End If
        Else
            NoFindFigure = 0
            ' A single object is searched directly, starting from whatever endX and endY the
            ' caller passed in.
            Call FindConnection(DragObjectRow, endX, endY, exitflag, FoundRow)
        End If

        NoFindFigure = 0

        If exitflag = True Then
            exitflag = False
            Exit Sub
        End If

        ' FinalKeyState 2 turns the snap into an align. The found object is saved here and
        ' restored after CommandAlign, which needs the dragged object as its found object.
        If FinalKeyState = 2 Then
            holdfoundtype = FoundObjectType
            holdrow = FoundObjectRow
            FoundObjectRow = DragObjectRow
            FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc
            foundx = foundpointx
            foundy = foundpointy
            ' The cursor is mirrored about the found point. For example, a found x of 10 and a
            ' mouse-down x of 7 put the cursor at 13.
            CursorX = foundpointx + (foundpointx - FindMouseDownX)
            CursorY = foundpointy + (foundpointy - FindMouseDownY)
            Call SetMousePointerPosition(CursorX, CursorY)
            If DragFigure > 0 Then
                ' Moving by the negated dragdx/dy/dz undoes the offset from the last snap before
                ' the align begins.
                Call MoveObject(CurrentDrawingIndex, DragFigure, -dragdx, -dragdy, -dragdz, False, False)
            Else
                Call MoveObject(CurrentDrawingIndex, DragObjectRow, -dragdx, -dragdy, -dragdz, False, False)
            End If
            foundpointx = FindMouseDownX - dragdx
            foundpointy = FindMouseDownY - dragdy
            FigNumber = DragFigure
            ToolSetup.CommandStep = 0
            Call CommandAlign(False, 3, 0)
            Call SetupDragHandles(New ObjectType)
            FoundObjectType = holdfoundtype
            FoundObjectRow = holdrow

            secondfoundrow = holdrow
            foundpointx = foundx
            foundpointy = foundy
            ' Leaves the tool waiting at step 3 of the align, with tracer 20 and dragflag 5, for
            ' the user to pick a direction.
            ToolSetup.TracerType = 20
            dragflag = 5
            ToolSetup.CommandStep = 3
            ToolSetup.Instruction = "3. Select the Object Direction to Align."
            Exit Sub
        End If


        ' The offset carries the dragged end onto the found point. For example, an end at (2,3)
        ' and a found point at (5,7) give a move of (3,4).
        dragdx = foundpointx - FindMouseDownX
        dragdy = foundpointy - FindMouseDownY
        dragdz = foundpointz - FindMouseDownZ
        Call MoveObject(CurrentDrawingIndex, DragObjectRow, dragdx, dragdy, dragdz, False, False)
        ' Both output records get the same current record: the figure row when a figure is
        ' dragged, otherwise the object row.
        If DragObjectType = 6 Then
            dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragFigure)
            fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragFigure)
        Else
            dragobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
            fixedobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)

        End If

    End Sub
    ''' <summary>
    ''' Looks for another object whose end touches either end of a line, arc or spline. It returns
    ''' the object's matched end in ThisEndX/Y and the other object in thisFoundObjectRow. exitflag
    ''' comes back True when nothing qualifies.
    ''' </summary>
    Public Sub FindConnection(ByVal thisobjectrow As Integer, ByRef ThisEndX As Single, ByRef ThisEndY As Single, ByRef exitflag As Boolean, ByRef thisFoundObjectRow As Integer)

        Dim endposition1X, endposition1Y, end1positionX, end1positionY As Single
        Dim endposition2X, startholdY, end2positionX, end2positionY As Single
        Dim holdpickdistance As Single
        Dim pickdistance As Single
        Dim newx, newy As Single
        Dim holdfoundrow As Integer
        Dim holdcursorx, holdcursory, holdendx, holdendy As Single

        exitflag = False
        With Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow)
            Select Case .kc
                ' endposition2X/startholdY hold this object's start point and end2positionX/Y its
                ' other end. They are compared with the found object's ends further down.
                Case 1 'line
                    endposition2X = .x1
                    startholdY = .y1
                    end2positionX = .x2
                    end2positionY = .y2
                    ' A passed end of exactly (0,0) counts as no end given, so the search starts
                    ' from x1,y1.
                    If ThisEndX = 0 And ThisEndY = 0 Then
                        ThisEndX = .x1
                        ThisEndY = .y1
                    End If
                    FindMouseDownX = ThisEndX
                    FindMouseDownY = ThisEndY
                    ' NoFindRow holds this object's own row during the searches and is reset to 0
                    ' afterwards.
                    NoFindRow = thisobjectrow
                    Call FindObject(16, 19, exitflag)
                    If exitflag = False Then
                        holdcursorx = foundpointx - FindMouseDownX
                        holdcursory = foundpointy - FindMouseDownY
                        ' A successful first search records its squared distance and its result,
                        ' so it can be compared with the other end below.
                        holdpickdistance = holdcursorx * holdcursorx + holdcursory * holdcursory
                        holdfoundrow = FoundObjectRow
                        holdendx = ThisEndX
                        holdendy = ThisEndY
                        newx = foundpointx
                        newy = foundpointy
                    End If

                    exitflag = False
                    With Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow)
                        ' An end within a Manhattan distance of 0.01 of x1,y1 counts as the start,
                        ' so the search switches to x2,y2. Otherwise it switches to x1,y1.
                        If Math.Abs(ThisEndX - .x1) + Math.Abs(ThisEndY - .y1) < 0.01 Then
                            FindMouseDownX = .x2
                            FindMouseDownY = .y2
                            ThisEndX = .x2
                            ThisEndY = .y2
                        Else
                            FindMouseDownX = .x1
                            FindMouseDownY = .y1
                            ThisEndX = .x1
                            ThisEndY = .y1
                        End If
                        Call FindObject(16, 19, exitflag)
                        ' When both ends find something, the first is kept only if it is strictly
                        ' closer. A first match at exactly zero distance leaves holdpickdistance
                        ' at 0, so the code treats it the same as no first match.
                        If exitflag = False And holdpickdistance > 0 Then
                            holdcursorx = foundpointx - FindMouseDownX
                            holdcursory = foundpointy - FindMouseDownY
                            pickdistance = holdcursorx * holdcursorx + holdcursory * holdcursory
                            If holdpickdistance < pickdistance Then
                                foundpointx = newx
                                foundpointy = newy
                                FindMouseDownX = holdendx
                                FindMouseDownY = holdendy
                                ThisEndX = holdendx
                                ThisEndY = holdendy
                                FoundObjectRow = holdfoundrow
                            End If
                        ElseIf holdpickdistance > 0 Then
                            exitflag = False
                            foundpointx = newx
                            foundpointy = newy

                            FindMouseDownX = holdendx
                            FindMouseDownY = holdendy
                            ThisEndX = holdendx
                            ThisEndY = holdendy
                            FoundObjectRow = holdfoundrow

                        End If
                    End With


                Case 2 'arc

                    endposition2X = .x1
                    startholdY = .y1
                    end2positionX = .x2
                    end2positionY = .y2
                    If ThisEndX = 0 And ThisEndY = 0 Then
                        ThisEndX = .x1
                        ThisEndY = .y1
                    End If

                    FindMouseDownX = ThisEndX
                    FindMouseDownY = ThisEndY
                    NoFindRow = thisobjectrow
                    Call FindObject(16, 19, exitflag)
                    ' For an arc the second end is tried only when the first finds nothing; there
                    ' is no distance comparison as for lines.
                    If exitflag = True Then
                        exitflag = False
                        With Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow)
                            If Math.Abs(ThisEndX - .x1) + Math.Abs(ThisEndY - .y1) < 0.01 Then
                                FindMouseDownX = .x2
                                FindMouseDownY = .y2
                                ThisEndX = .x2
                                ThisEndY = .y2
                            Else
                                FindMouseDownX = .x1
                                FindMouseDownY = .y1
                                ThisEndX = .x1
                                ThisEndY = .y1
                            End If
                            Call FindObject(16, 19, exitflag)

                        End With
                    End If

                Case 3 'spline
                    ' A spline's default starting end is x2,y2, so its start and end are stored in
                    ' the opposite order from lines and arcs.
                    endposition2X = .x2 'reversed
                    startholdY = .y2
                    end2positionX = .x1
                    end2positionY = .y1
                    If ThisEndX = 0 And ThisEndY = 0 Then
                        ThisEndX = .x2
                        ThisEndY = .y2
                    End If
                    FindMouseDownX = ThisEndX
                    FindMouseDownY = ThisEndY

                    NoFindRow = thisobjectrow
                    Call FindObject(16, 19, exitflag)

                    If exitflag = True Then
                        exitflag = False
                        If Math.Abs(ThisEndX - .x2) + Math.Abs(ThisEndY - .y2) < 0.01 Then
                            With Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow)
                                FindMouseDownX = .x1
                                FindMouseDownY = .y1
                                ThisEndX = .x1
                                ThisEndY = .y1
                            End With
                        Else
                            With Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow)
                                FindMouseDownX = .x2
                                FindMouseDownY = .y2
                                ThisEndX = .x2
                                ThisEndY = .y2
                            End With
                        End If
                        Call FindObject(16, 19, exitflag)

                    End If
                ' Kinds other than line, arc or spline cannot connect, so the routine fails at
                ' once.
                Case Else
                    exitflag = True
            End Select

        End With
        NoFindRow = 0
        Dim testresult As Boolean
        If exitflag = False Then
            ' The found object's two ends are loaded the same way. A found kind other than 1 to 3
            ' leaves them all at 0.
            With Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                Select Case .kc
                    Case 1 'line
                        endposition1X = .x1
                        endposition1Y = .y1
                        end1positionX = .x2
                        end1positionY = .y2
                    Case 2 'arc
                        endposition1X = .x1
                        endposition1Y = .y1
                        end1positionX = .x2
                        end1positionY = .y2
                    Case 3 'spline
                        endposition1X = .x2 'reversed
                        endposition1Y = .y2
                        end1positionX = .x1
                        end1positionY = .y1
                End Select

                ' The tolerance follows the zoom; for example, CRScale 50 gives 0.5.
                Dim ScaleCaliper As Single = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100

                ' Each test compares one coordinate alone, X or Y, across the four end pairings. A
                ' single close coordinate is enough. For example, start X values of 10.0 and 10.3
                ' pass at 0.5 whatever their Y values.
                If Math.Abs(endposition2X - endposition1X) < ScaleCaliper Then
                    testresult = True
                ElseIf Math.Abs(end2positionX - end1positionX) < ScaleCaliper Then
                    testresult = True
                ElseIf Math.Abs(startholdY - endposition1Y) < ScaleCaliper Then
                    testresult = True
                ElseIf Math.Abs(end2positionY - end1positionY) < ScaleCaliper Then
                    testresult = True
                ElseIf Math.Abs(endposition2X - end1positionX) < ScaleCaliper Then
                    testresult = True
                ElseIf Math.Abs(end2positionX - endposition1X) < ScaleCaliper Then
                    testresult = True
                ElseIf Math.Abs(startholdY - end1positionY) < ScaleCaliper Then
                    testresult = True
                ElseIf Math.Abs(end2positionY - endposition1Y) < ScaleCaliper Then
                    testresult = True
                End If
                If testresult Then
                    exitflag = False
                Else
                    exitflag = True
                End If


            End With

        End If
        ' Set on every path, including failure. In that case it holds whatever FoundObjectRow held
        ' last.
        thisFoundObjectRow = FoundObjectRow

    End Sub

End Module
