' Runs a set of interactive drawing commands: figure create, auto-create, add, remove, delete and
' pop-up, plus extend, fence and elevate. The caller invokes each command once per pick. Each call
' advances ToolSetup.CommandStep, or fenceflag for fences, and returns until the next click. State
' between calls lives in Static locals and in shared module values such as FoundObjectRow,
' enterflag, exitflag, findflag and CursorX/Y/Z, so the steps must run in order. A command signals
' that it has finished by setting ResetFlag. Commands that change the drawing set SaveFlag,
' TreeViewChanged and View3dChanged so the file, tree and 3D view are refreshed.
Option Strict Off
Option Explicit On

Module Commands_E_J
    ''' <summary>
    ''' Called once per pick while the tool is active. Step 0 primes the prompt, and each later call
    ''' merges the object found by FindObject into one target figure. The Static locals keep the
    ''' target figure row (FigNumber), whether the first pick is still pending (FirstFigure) and the
    ''' last dialog answer between calls. They must keep their values between calls or the target
    ''' figure is lost. An empty pick or an exit from FindObject turns the call into the first
    ''' corner of a fence instead.
    ''' </summary>
    Public Sub FigureCreate(ByRef ResetFlag As Boolean, ByRef sethighlightobjectrow As Integer)
        Static FirstFigure As Boolean
        Static FigNumber As Integer
        Static AnswerInt As Integer

        ' With onerrflag set, any runtime error in the rest of the routine is passed over and
        ' execution goes on at the next statement, so later steps run on whatever values were
        ' already in place.
        If onerrflag = True Then On Error Resume Next

        Dim foundobjectnumber(0) As Integer


        Select Case ToolSetup.CommandStep
            Case 0
                '[draw command]
                ToolSetup.ToolName = "Figure: Create"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select an Object for the Figure (Ctrl+ to Select in Fence)"
                findflag = 13
                ToolSetup.AutoFindStep = findflag
                ' FirstFigure is what makes the next pick either create a new figure or ask about
                ' an existing one; every branch that sets a target figure clears it.
                FirstFigure = True

            Case 1, 2
                If enterflag = 0 Then
                    ' Find Named Object
                    FindObject(13, 9, exitflag)
                End If
                ' Nothing was picked, or FindObject signalled exit. The cursor becomes the first
                ' fence corner in zoomx1..zoomz1, and the current MasterCol is parked in
                ' oldMasterCol. MasterCol is set to 101 with fenceflag 1, so the next click is
                ' handled as the fence's opposite corner; CommandFence restores MasterCol from
                ' oldMasterCol when it finishes.
                If exitflag Or FoundObjectRow = 0 Then
                    ToolSetup.TracerType = 1
                    zoomx1 = CursorX
                    zoomy1 = CursorY
                    zoomz1 = CursorZ
                    exitflag = False
                    MouseUpDown = 1
                    ToolSetup.Instruction = "Select the opposite corner of the fence (Right Mouse Button to Cancel)"
                    oldMasterCol = MasterCol
                    MasterCol = 101
                    fenceflag = 1
                Else
                    ToolSetup.CommandStep = 2
                    Dim FoundFigNum As Integer
                    ' GetFigureNumber writes the owning figure's row into FoundFigNum; a value
                    ' above 0 is taken below as "already in a figure".
                    GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, FoundFigNum)
                    'When FirstFigure is true, if Figure Number is greater than 0, then the selected object is already part of a defined Figure
                    If FoundFigNum > 0 And FirstFigure = True Then
                        'Query - add to figure or create a new figure
                        AnswerInt = MsgBox("This object is part of Figure: " & Str(FoundFigNum) & Chr(13) & "Select YES to Add Objects to the existing Figure or NO to Create a New Figure?", MsgBoxStyle.YesNoCancel, "Create Figure")
                        ' MsgBox returns 6 for Yes and 7 for No. Yes makes the existing figure the
                        ' target. No creates a fresh figure and adds the existing figure to it as
                        ' one member. Cancel, or closing the box, sets ResetFlag and leaves before
                        ' the drawing is marked as changed.
                        Select Case AnswerInt
                            Case 6 'YES Add objects to the existing figure
                                FigNumber = FoundFigNum
                            Case 7 'NO Create a new figure
                                MakeNewFigure(CurrentDrawingIndex, FigNumber)
                                FirstFigure = False
                                ' The existing figure's row, not the picked object, is added, so
                                ' the whole figure becomes one member of the new figure.
                                AddToFigure(CurrentDrawingIndex, FoundFigNum, FigNumber, 1, True)
                            Case Else
                                ResetFlag = True
                                Exit Sub
                        End Select

                        ' Clearing enterflag and MouseUpDown and setting findflag 13 readies the
                        ' next pick; CommandStep stays 2, so later calls return to this branch.
                        FoundFigNum = 0
                        FirstFigure = False
                        ToolSetup.Instruction = "2. Select the next Object to add to the Figure (Right Mouse Button to stop)."
                        enterflag = 0
                        findflag = 13
                        MouseUpDown = 0
                    Else
                        ' On a first pick of a free object, the target figure is created here, so
                        ' FigNumber holds a valid row before AddToFigure uses it.
                        If FirstFigure = True Then
                            MakeNewFigure(CurrentDrawingIndex, FigNumber)
                            FirstFigure = False
                        End If
                        ' A pick that already belongs to the target returns the target's own row,
                        ' so nothing is added and only a message shows. Example: with target
                        ' figure row 120, picking one of its members gives FoundFigNum 120, and
                        ' the add is skipped.
                        If FoundFigNum = FigNumber Then
                            Beep()
                            AnswerInt = MsgBox("This object is already defined in the Figure", MsgBoxStyle.Question, "Create Figure")
                        Else
                            ' When the picked object sits in some other figure, that figure's row
                            ' is added rather than the object, so figures join the target as whole
                            ' units. The argument 1 asks for a warning if the row is already a
                            ' member.
                            If FoundFigNum > 0 Then
                                AddToFigure(CurrentDrawingIndex, FoundFigNum, FigNumber, 1, True) '1 is warning that it is already in the Figure
                            Else
                                AddToFigure(CurrentDrawingIndex, FoundObjectRow, FigNumber, 1, True)
                            End If
                            ' A non-zero FillStyle on the target figure row triggers a redraw of
                            ' the figure's window so the fill takes in the new member.
                            If Drawings(CurrentDrawingIndex).ObjectArray(FigNumber).FillStyle <> 0 Then
                                DrawObjectWindowMultiple(CurrentDrawingIndex, FigNumber)
                            End If
                        End If

                        ToolSetup.Instruction = "2. Select the next Object to add to the Figure (Right Mouse Button to stop)."
                        enterflag = 0
                        findflag = 13
                        MouseUpDown = 0
                    End If


                    ' Each successful pass marks the drawing unsaved and flags the tree view and
                    ' 3D view for refresh. It records the target in FigureCreateObjectRow and
                    ' highlights it.
                    Drawings(CurrentDrawingIndex).SaveFlag = True
                    Drawings(CurrentDrawingIndex).TreeViewChanged = True
                    Talrarel.View3dChanged(CurrentDrawingIndex) = True
                    FigureCreateObjectRow = FigNumber
                    DrawObjectHighlight(FigNumber)


                End If

        End Select
    End Sub
    ''' <summary>
    ''' Shared entry for three figure tools chosen by MasterCol: 14 (pop up), 16 (remove from) and
    ''' 17 (delete definition). Step 0 sets prompts and find modes, step 1 takes the first pick, and
    ''' later steps take further picks. After the step logic, the MasterCol dispatch at the end
    ''' hands off to the tool's own routine on the same call. The figure acted on is FigNumber,
    ''' which this routine reads but never assigns.
    ''' </summary>
    Public Sub CommandFigure(ByRef ResetFlag As Boolean, ByRef SaveOldPosition As Integer, ByRef DrawOldPosition As Boolean, ByRef DrawNewPosition1 As Integer, ByRef DrawNewPosition2 As Integer, ByRef sethighlightobjectrow As Integer)
        If onerrflag = True Then On Error Resume Next

        sethighlightobjectrow = 0

        Select Case ToolSetup.CommandStep
            Case 0
                ' Find mode 12 is the default for all three tools; only pop-up overrides it with
                ' 24. The value is copied to AutoFindStep, which the find calls below reuse for
                ' pop-up.
                findflag = 12

                Select Case MasterCol
                    Case 14
                        ToolSetup.ToolName = "Object: Pop Up"
                        findflag = 24
                        ToolSetup.Instruction = "1. Select a Line, Arc, Spiral or Figure"
                    Case 16
                        ToolSetup.ToolName = "Figure: Remove from"
                        ToolSetup.Instruction = "1. Select an Object End Point in the Figure"
                    Case 17
                        ToolSetup.ToolName = "Figure: Delete Definition"
                        ToolSetup.Instruction = "1. Select an Object End Point in the Figure"
                End Select
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.AutoFindStep = findflag
                Exit Sub

            Case 1
                ' Pop-up searches with the mode stored at step 0, and the other tools use mode 12.
                ' With enterflag set, the object already held in FoundObjectRow is used and
                ' enterflag is cleared.
                If enterflag = 0 Then
                    If MasterCol = 14 Then
                        FindObject(ToolSetup.AutoFindStep, 0, exitflag)
                    Else
                        FindObject(12, 0, exitflag)
                    End If
                Else
                    enterflag = 0
                End If

                ' An empty pick ends the tool.
                If exitflag Or FoundObjectRow = 0 Then
                    ResetFlag = True
                    Exit Sub
                End If

                If FigNumber > 0 Then
                    DrawObjectHighlight(FigNumber)
                End If

                ' Setting CommandStep to 2 before the dispatch below matters for tool 16.
                ' FigureRemoveFrom runs its step-2 setup on this same call and moves on to step 3,
                ' so the next pick is the first one actually removed.
                ToolSetup.CommandStep = 2
                DrawObjectHighlightTemp(FigNumber)

            Case Else
                ' Later picks use find mode 13. On the enterflag path with nothing found,
                ' FindObject runs once more, and the call returns without acting; a message shows
                ' if that search also fails.
                If enterflag = 0 Then
                    If MasterCol = 14 Then
                        FindObject(ToolSetup.AutoFindStep, 0, exitflag)
                    Else
                        FindObject(13, 0, exitflag)
                    End If
                    If exitflag Then Exit Sub
                Else
                    If FoundObjectRow = 0 Then
                        FindObject(13, 0, exitflag)
                        If exitflag Then
                            MsgBox("No Object Found", MsgBoxStyle.Exclamation, "Remove From Figure")
                        End If
                        Exit Sub
                    End If
                    enterflag = 0
                End If

                ' The drawing is marked changed on every later pick, before the dispatch acts on
                ' it.
                Drawings(CurrentDrawingIndex).SaveFlag = True
                Drawings(CurrentDrawingIndex).TreeViewChanged = True
                Talrarel.View3dChanged(CurrentDrawingIndex) = True

        End Select


        ' Pop-up and remove-from return straight after their routine and leave ResetFlag to it.
        ' Delete-definition falls through to the ResetFlag below, so that tool ends after one
        ' pick: step 0, first pick, dispatch, DeleteFigureDef, reset.
        Select Case MasterCol
            Case 14
                FigurePopUp(ResetFlag, FoundObjectRow, sethighlightobjectrow, 1)
                Exit Sub
            Case 16
                'Figure: Remove from
                FigureRemoveFrom(ResetFlag, FigNumber, SaveOldPosition, DrawNewPosition1, DrawNewPosition2)
                Exit Sub
            Case 17
                'Figure: Delete Definition
                FigureDeleteDefinition(ResetFlag, CurrentDrawingIndex, FigNumber)
                sethighlightobjectrow = 0
        End Select

        ResetFlag = True
        Exit Sub

    End Sub
    ''' <summary>
    ''' Spins for about 0.2 seconds on DateAndTime.Timer, which counts seconds since midnight, and
    ''' then calls DeleteFigureDef. It then clears DragObjectRow and HighlightObject so no row stays
    ''' highlighted or draggable. All parameters are ByVal, and CommandFigure sets ResetFlag itself
    ''' after this call returns.
    ''' </summary>
    Public Sub FigureDeleteDefinition(ByVal ResetFlag As Boolean, ByVal CurrentDrawingIndex As Integer, ByVal ThisFigNumber As Integer)
        '---Save Figure setting--
        Dim endoftimer As Single

        endoftimer = CSng(DateAndTime.Timer + 0.2)
        Do
        Loop While endoftimer > DateAndTime.Timer

        DeleteFigureDef(CurrentDrawingIndex, ThisFigNumber, True, True)
        DragObjectRow = 0
        HighlightObject = 0
        ResetFlag = True
    End Sub
    ''' <summary>
    ''' Builds a figure by walking a chain of lines, arcs and spirals that meet end to end, starting
    ''' from the end of the picked object nearest the click. Each connecting candidate is
    ''' highlighted, and the user confirms it in a Yes/No/Stop dialog. An accepted object becomes
    ''' the new chain end, and the scan restarts from its free end. When no further joint is found
    ''' from either end, the chain closes on itself, or the user stops, the accepted rows are
    ''' written into a new figure's text via MakeFigureString.
    ''' </summary>
    Public Sub FigureAutoCreate(ByRef ResetFlag As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObjectRow As Integer)
        Static newfignumber As Integer
        Dim xi0 As Single
        Dim yi0 As Single
        Dim xi1 As Single
        Dim yi1 As Single

        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Figure: Auto-Create"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ' Find mode 10 is stored in AutoFindStep before findflag is cleared, so the stored
                ' value, not findflag, carries the mode to the pick.
                findflag = 10
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "1. Select a Line, Circle, or Spiral End Point."
                MouseUpDown = 0
                findflag = 0

            Case 1
                Dim foundobjectnumber() As Integer
                Dim figureobjectnumber() As Integer
                Dim FigureString As String
                Dim notstopped As Boolean
                Dim g As Graphics
                Dim foundpenusedtoday As Boolean
                Dim foundpenused As Boolean
                Dim thisobjectrow As Integer
                Dim newbx1, newby1 As Single
                Dim returnx1, returny1, returnx2, returny2, drawbuffer As Single
                Dim Endit As YesNoStop
                ' The Graphics object is created before any early exit, which is why each exit
                ' path below disposes it first.
                g = FormMain.PictureBox1.CreateGraphics
                If enterflag = 0 Then
                    FindObject(16, 1, exitflag)
                    If exitflag Then
                        g.Dispose()
                        Exit Sub
                    End If
                End If
                ToolSetup.AutoFindStep = 99
                Dim FoundFigureNumber As Integer
                GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, FoundFigureNumber)
                Dim foundobject As ObjectType
                ' Objects already owned by a figure are refused, so auto-create only ever gathers
                ' free objects.
                If FoundFigureNumber > 0 Then
                    Dim Answer As Integer
                    Answer = MsgBox("This object is part of Figure: " & Str(FoundFigureNumber) & Chr(13) & "Figures cannot be added with Auto-Create", MsgBoxStyle.OkOnly, "Auto-Create Figure")
                    ResetFlag = True
                    g.Dispose()
                    Exit Sub
                Else
                    ' Undo is captured before any change. foundobjectnumber lists every row that
                    ' reached the dialog or was picked, so the walk can detect closing on itself.
                    ' figureobjectnumber lists only accepted rows. Both arrays fill from index 1,
                    ' and index 0 stays unused.
                    Undo.SaveUndoAction("Auto-Create Figure")
                    drawbuffer = 0.01
                    ReDim foundobjectnumber(1)
                    foundobjectnumber(1) = FoundObjectRow
                    thisobjectrow = FoundObjectRow
                    foundobject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                    ReDim figureobjectnumber(1)
                    figureobjectnumber(UBound(figureobjectnumber)) = FoundObjectRow
                    Drawings(CurrentDrawingIndex).SaveFlag = True
                    enterflag = 0
                    MouseUpDown = 0
                    notstopped = True

                    ' Loads the chain's two ends: xi0/yi0 is the end searched from, and xi1/yi1 is
                    ' the far end. Lines (kc 1) start from x1/y1, while kc 2 and 3 start from
                    ' x2/y2. Any other kc leaves both ends at zero.
                    Select Case foundobject.kc
                        Case 1
                            xi0 = foundobject.x1
                            xi1 = foundobject.x2
                            yi0 = foundobject.y1
                            yi1 = foundobject.y2
                        Case 2
                            xi0 = foundobject.x2
                            xi1 = foundobject.x1
                            yi0 = foundobject.y2
                            yi1 = foundobject.y1
                        Case Is = 3
                            xi0 = foundobject.x2
                            xi1 = foundobject.x1
                            yi0 = foundobject.y2
                            yi1 = foundobject.y1
                    End Select

                    ' If the click is more than 0.01 away (|dx| + |dy|) from the search end,
                    ' TOMSWAP is applied to both coordinate pairs so the search starts at the
                    ' clicked end. Example: for a line (0,0)-(10,0) picked at (10,0), the distance
                    ' is 10, which exceeds 0.01, so searching starts from (10,0).
                    If (Math.Abs(foundpointx - xi0) + Math.Abs(foundpointy - yi0)) > 0.01 Then
                        TOMSWAP(xi0, xi1)
                        TOMSWAP(yi0, yi1)
                    End If


                    ' The return values hold the current ends so they can be put back when a
                    ' candidate is declined; returny2 pairs with yi1 and returny1 with yi0.
                    returnx1 = xi0
                    returny2 = yi1
                    returnx2 = xi1
                    returny1 = yi0

                    'Object already selected
                    DrawObjectWithLabels(0, g, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 3, FoundObjectRow, False, 1)
Again:
                    'Look for another connecting object
                    For ObjectNumber = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
                        Select Case Drawings(CurrentDrawingIndex).ObjectArray(ObjectNumber).kc
                            Case 1, 2, 3 'LINE, ARC, ELLIPSE(SPIRALS ARE TAGGED AS ELLIPSE)
                                If Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(ObjectNumber).Layer).Visible = 1 Then
                                    'Make Sure This object is not the found object
                                    If ObjectNumber <> thisobjectrow Then
                                        'Have we found an connect object?
                                        newbx1 = Drawings(CurrentDrawingIndex).ObjectArray(ObjectNumber).x1
                                        newby1 = Drawings(CurrentDrawingIndex).ObjectArray(ObjectNumber).y1
                                        Dim newbx2, newby2 As Single
                                        newbx2 = Drawings(CurrentDrawingIndex).ObjectArray(ObjectNumber).x2
                                        newby2 = Drawings(CurrentDrawingIndex).ObjectArray(ObjectNumber).y2
                                        Dim CloseEnoughType As Integer
                                        CloseEnoughType = 0

                                        ' Two ends join when |dx| + |dy| < drawbuffer (0.01). If
                                        ' the search end touches both ends of a candidate, the
                                        ' second test wins and CloseEnoughType is 2. Example:
                                        ' search end (10,0) and candidate (10.004,0.003)-(20,5)
                                        ' give 0.007, so type 1, and the new search end becomes
                                        ' (20,5).
                                        If (Math.Abs(xi0 - newbx1) + Math.Abs(yi0 - newby1)) < drawbuffer Then
                                            CloseEnoughType = 1
                                        End If

                                        If (Math.Abs(xi0 - newbx2) + Math.Abs(yi0 - newby2)) < drawbuffer Then
                                            CloseEnoughType = 2
                                        End If

                                        ' On a joint, the current ends are saved and the
                                        ' candidate's far end becomes the search end.
                                        ' foundpenusedtoday records that at least one joint was
                                        ' found, which later suppresses the reverse-direction
                                        ' retry.
                                        If CloseEnoughType > 0 Then
                                            foundpenusedtoday = True
                                            returnx1 = xi0
                                            returny2 = yi1
                                            returnx2 = xi1
                                            returny1 = yi0
                                            If CloseEnoughType = 1 Then
                                                xi0 = newbx2
                                                yi0 = newby2
                                                xi1 = newbx1
                                                yi1 = newby1
                                            Else
                                                xi0 = newbx1
                                                yi0 = newby1
                                                xi1 = newbx2
                                                yi1 = newby2
                                            End If
                                            'already found this one - finish the figure
                                            For TestPreviousAddedObjects = 1 To UBound(foundobjectnumber)
                                                If foundobjectnumber(TestPreviousAddedObjects) = ObjectNumber Then
                                                    GoTo MakeFigure
                                                End If
                                            Next TestPreviousAddedObjects
                                            'Check to make sure the Object is not already defined in another figure 
                                            GetFigureNumber(CurrentDrawingIndex, ObjectNumber, FoundFigureNumber)
                                            ' Candidates owned by another figure are passed over
                                            ' silently; the ends are restored further down.
                                            If FoundFigureNumber <= 0 Then
                                                ReDim Preserve foundobjectnumber(UBound(foundobjectnumber) + 1)
                                                foundobjectnumber(UBound(foundobjectnumber)) = ObjectNumber
                                                ' Redrawing every accepted object before
                                                ' highlighting the candidate keeps the whole
                                                ' accepted chain visible while the dialog is open.
                                                For ShowPreviouslyAddedObjects = 1 To UBound(figureobjectnumber)
                                                    DrawObjectWithLabels(0, g, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 3, figureobjectnumber(ShowPreviouslyAddedObjects), False, 0)
                                                Next ShowPreviouslyAddedObjects
                                                'Draw New Object, Add to List, Reset Loop
                                                DrawObjectWithLabels(0, g, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 2, ObjectNumber, False, 1)
                                                FigureString = MakeObjectNumber(Drawings(CurrentDrawingIndex).ObjectArray(ObjectNumber).kc, ObjectNumber)
                                                Endit = New YesNoStop
                                                Endit.Label1.Text = "Add   " & FigureString & "   to the Figure?"
                                                Endit.Button1.Text = "Yes"
                                                Endit.Button2.Text = "No"
                                                ' UBound 2 means this is the first candidate after
                                                ' the picked object. The third button then reads
                                                ' Cancel, and choosing it clears notstopped so no
                                                ' figure is created. On later candidates the button
                                                ' reads Stop, and a figure is made from what was
                                                ' accepted.
                                                If UBound(foundobjectnumber) = 2 Then
                                                    Endit.Button3.Text = "Cancel"
                                                Else
                                                    Endit.Button3.Text = "Stop"
                                                End If
                                                Endit.ShowDialog()
                                                ' endflag is read after the modal dialog closes: 0
                                                ' accepts the candidate, 1 skips it, and any other
                                                ' value jumps to MakeFigure.
                                                Select Case endflag
                                                    Case 0
                                                        ReDim Preserve figureobjectnumber(UBound(figureobjectnumber) + 1)
                                                        figureobjectnumber(UBound(figureobjectnumber)) = ObjectNumber
                                                        DrawObjectWithLabels(0, g, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 3, ObjectNumber, False, 1)
                                                        ' Accepting moves thisobjectrow to the candidate and
                                                        ' sets ObjectNumber to 0. Continue For then resumes
                                                        ' at row 1, so the whole array is scanned again from
                                                        ' the new free end.
                                                        thisobjectrow = ObjectNumber
                                                        ObjectNumber = 0
                                                        Continue For
                                                    Case 1
                                                        'Skip this object
                                                    Case Else
                                                        If UBound(foundobjectnumber) = 2 Then
                                                            notstopped = False
                                                        End If
                                                        GoTo MakeFigure
                                                End Select
                                            End If
                                            ' Reached after a skip or a figure-owned candidate.
                                            ' The saved ends are restored so the search goes on
                                            ' from the same point, and the candidate is redrawn
                                            ' with draw mode 1.
                                            xi0 = returnx1
                                            yi1 = returny2
                                            xi1 = returnx2
                                            yi0 = returny1

                                            DrawObjectWithLabels(0, g, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, ObjectNumber, False, 1)
                                        End If
                                    End If
                                End If
                        End Select
                    Next ObjectNumber
                    ' After a full scan that found no joint at all, the ends are reversed once
                    ' (foundpenused guards this) and the scan repeats from the other end of the
                    ' picked object. Once any joint has been found, the retry is skipped.
                    If Not (foundpenusedtoday = True Or foundpenused = True) Then
                        foundpenused = True
                        foundpenusedtoday = False
                        TOMSWAP(xi0, xi1)
                        TOMSWAP(yi0, yi1)
                        GoTo Again
                    End If

                    Dim Answer As Integer
                    ' Reached only when the scans end without closing a loop and without the user
                    ' stopping.
                    Answer = MsgBox("No additional connecting objects found", MsgBoxStyle.Information, "Auto-Create Figure")
MakeFigure:
                    'Once we are done finding all the connecting figures, set the Definition
                    If notstopped Then
                        Dim figuretextstring As String
                        figuretextstring = ""
                        For FigureMakeString = 1 To UBound(figureobjectnumber)
                            Dim ThisFigureString As String
                            ThisFigureString = MakeFigureString(figureobjectnumber(FigureMakeString))
                            figuretextstring = figuretextstring & ThisFigureString
                        Next FigureMakeString
                        'RESAVE
                        MakeNewFigure(CurrentDrawingIndex, newfignumber)
                        Drawings(CurrentDrawingIndex).ObjectArray(newfignumber).text = figuretextstring
                        Call UpdateFigureBoundingBox(CurrentDrawingIndex, newfignumber)
                        DrawNewPosition = newfignumber
                        Drawings(CurrentDrawingIndex).TreeViewChanged = True
                        SetHighlightObjectRow = newfignumber
                    End If
                End If
                ' Every path past the pick ends the tool and disposes the Graphics object.
                ResetFlag = True
                g.Dispose()
        End Select
    End Sub
    ''' <summary>
    ''' Adds picked objects to the figure in FigNumber, one per call, until the user stops with the
    ''' right mouse button; this routine never sets ResetFlag. Step 1 remembers the target in the
    ''' Static oldfignum, highlights it and puts its row in NoFindRow. Steps 2 and 3 add whatever
    ''' FoundObjectRow holds, so it must be set before each call.
    ''' </summary>
    Public Sub FigureAddTo(ByRef ResetFlag As Boolean)
        Static oldfignum As Integer
        Dim foundfignum As Integer

        Select Case ToolSetup.CommandStep
            Case 1
                'Determine if Figure is Defined
                oldfignum = FigNumber
                HighlightObject = FigNumber
                NoFindRow = FigNumber
                ToolSetup.CommandStep = 2
                findflag = 0
                MouseUpDown = 0
            Case 2, 3
                GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, foundfignum)
                'IF already in a figure, Make the selected figure the found figure
                'Do not allow the same figure to be added to itself
                If foundfignum > 0 And MouseDownShift = 0 And oldfignum <> foundfignum Then
                    FoundObjectRow = foundfignum
                End If


                ' Argument 1 selects the warning shown when the row is already a member, and a
                ' non-zero FillStyle on the target triggers a redraw of its window.
                AddToFigure(CurrentDrawingIndex, FoundObjectRow, oldfignum, 1, True) '1 indicates a warning - it is already in the figure
                If Drawings(CurrentDrawingIndex).ObjectArray(oldfignum).FillStyle <> 0 Then
                    DrawObjectWindowMultiple(CurrentDrawingIndex, oldfignum)
                End If
                ' findflag 5 and CommandStep 3 prime the next pick. The instruction below is set
                ' on every call, including step 1.
                enterflag = 0
                findflag = 5
                Drawings(CurrentDrawingIndex).SaveFlag = True
                ToolSetup.CommandStep = 3
        End Select
        ToolSetup.Instruction = "2. Select the next Object to add to the Figure (Right Mouse Button to stop)."
    End Sub
    ''' <summary>
    ''' Removes picked objects from one figure over several calls. Step 2 runs on the same call as
    ''' the first pick, because CommandFigure sets CommandStep 2 before dispatching; it stores the
    ''' figure in the Static oldfignum and sets the redraw targets. Step 3 removes FoundObjectRow
    ''' from that figure and refreshes the object grid via SetUpObjectDGV.
    ''' </summary>
    Public Sub FigureRemoveFrom(ByRef ResetFlag As Boolean, ByRef ThisFignum As Integer, ByRef SaveOldPosition As Integer, ByRef DrawNewPosition1 As Integer, ByRef DrawNewPosition2 As Integer)
        Static oldfignum As Integer
        Dim DrawOldPosition As Object

        Select Case ToolSetup.CommandStep
            Case 2
                ToolSetup.CommandStep = 3
                MouseUpDown = 0
                findflag = 0
                oldfignum = ThisFignum
                ' SaveOldPosition and DrawNewPosition1/2 return the figure row and the picked row
                ' to the caller for redrawing.
                SaveOldPosition = ThisFignum
                HighlightObject = 0
                ToolSetup.Instruction = "2. Select next Object to Remove from the Figure (Right Mouse Button to stop)."
                DrawOldPosition = True
                DrawNewPosition1 = FoundObjectRow
                DrawNewPosition2 = ThisFignum
            Case 3
                Drawings(CurrentDrawingIndex).SaveFlag = True
                FigureCreateObjectRow = ThisFignum
                ' A zero oldfignum falls back to the figure passed in.
                If oldfignum = 0 Then
                    oldfignum = ThisFignum
                End If

                ' RemoveFromFigure sets exitflag when the object is not a member. The user may
                ' then continue (ResetFlag False) or cancel (ResetFlag True).
                RemoveFromFigure(CurrentDrawingIndex, FoundObjectRow, oldfignum, exitflag, True, True)

                If exitflag = True Then
                    Dim Answer As Integer
                    Answer = MsgBox("Figure:" & Str(oldfignum) & " does not contain the Selected Object" & Chr(13) & "Continue Remove Objects?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel, "Remove From Figure")
                    If Answer = MsgBoxResult.Cancel Then
                        ResetFlag = True
                    Else
                        ResetFlag = False
                    End If
                Else
                    ToolSetup.Instruction = "2. Select the next OBJECT to be removed from the Figure"
                End If

                ' If oldfignum is still 0 because no figure was passed in either, exitflag is
                ' raised and the returned figure row is 0, so the grid and redraw targets receive
                ' 0.
                If oldfignum = 0 Then
                    exitflag = True
                    ThisFignum = 0
                End If
                SaveOldPosition = ThisFignum
                DrawOldPosition = True
                DrawNewPosition1 = FoundObjectRow
                DrawNewPosition2 = ThisFignum
                ToolSetup.CommandStep = 3
                findflag = 0
                SetUpObjectDGV(ThisFignum)
        End Select
    End Sub

    ''' <summary>
    ''' Raises a figure, or a single object when MouseDownShift is 3, by a height the user enters.
    ''' It builds a copy at the new height and a vertical post for each line-type member, then
    ''' groups the copy, the posts and the original into a new figure. The height lives in the
    ''' Static PopUpDownValue, so the dialog offers the last value again. Undo is saved only after
    ''' the dialog is accepted.
    ''' </summary>
    Public Sub FigurePopUp(ByRef ResetFlag As Boolean, ByVal foundrow As Integer, ByRef sethighlightobjectrow As Integer, ByVal Locatetype As Integer)
        Static PopUpDownValue As Single
        Dim figurearea(0) As Point
        Dim figureobject(0) As Integer
        Dim ObjectList(0) As Integer
        Dim figurenum As Integer
        Dim FoundObjectNumber As Integer
        Dim FoundObjectNumber2 As Integer
        Dim newobjectrow, NewFoundRow As Integer
        Dim xend, yend As Single

        FoundObjectNumber = foundrow
        ' Unless MouseDownShift is 3, a pick inside a figure is widened to the whole figure.
        If MouseDownShift <> 3 Then
            FoundObjectNumber2 = 0
            GetFigureNumber(CurrentDrawingIndex, foundrow, FoundObjectNumber2)
            If FoundObjectNumber2 > 0 Then
                FoundObjectNumber = FoundObjectNumber2
            End If
        End If
        DrawObjectHighlightTemp(FoundObjectNumber)

        Dim x1, y1 As Integer
        ' The dialog is anchored at the object's bx2/by2 corner, rounded by CInt. endflag 1 means
        ' it was cancelled; the flag is cleared so it does not carry into the next command.
        x1 = CInt(Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectNumber).bx2)
        y1 = CInt(Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectNumber).by2)
        InputToolBarDialog(6, x1, y1, PopUpDownValue, 0, 0, "Enter the Height below:", "Height", "", "", Locatetype)
        If endflag = 1 Then
            ResetFlag = True
            endflag = 0
            Exit Sub
        End If
        Undo.SaveUndoAction("Pop-Up Figure")

        ' CopyObject receives 0, 0 and the height as its x, y and z offsets, the same order
        ' CommandFence uses for moves. NewFoundRow returns the copy's row, which becomes the new
        ' figure's first member.
        Call CopyObject(CurrentDrawingIndex, FoundObjectNumber, 0, 0, PopUpDownValue, True, True, NewFoundRow, False)
        'Get all figure members
        GetFigureObjects(0, CurrentDrawingIndex, FoundObjectNumber, figureobject)
        figurenum = figureobject(0)
        ' For each member of kc 1-4, a post is built: the member is collapsed to a vertical
        ' segment at one of its ends, running from that end's z up by the height, and saved as a
        ' new line (kc 1). Other kinds are skipped.
        For objectnumber = 1 To figureobject(0)
            Dim Editobject As ObjectType
            Editobject = Drawings(CurrentDrawingIndex).ObjectArray(figureobject(objectnumber))
            If Editobject.kc <> 1 And Editobject.kc <> 2 And Editobject.kc <> 3 And Editobject.kc <> 4 Then GoTo nextnumberloop
            ' xend/yend carry the previous member's far end, so a chain gets one post per shared
            ' vertex. They start at (0,0). Example: members (1,0)-(5,0) then (5,0)-(5,5): the
            ' first matches neither end and gets a post at (1,0), with xend (5,0). The second
            ' matches at x1 and gets a post at (5,0).
            If (Math.Abs(xend - Editobject.x1) + Math.Abs(yend - Editobject.y1)) < 0.00001 Then
                xend = Editobject.x2
                yend = Editobject.y2
                Editobject.x2 = Editobject.x1
                Editobject.y2 = Editobject.y1
                Editobject.z2 = Editobject.z1 + PopUpDownValue
            ElseIf (Math.Abs(xend - Editobject.x2) + Math.Abs(yend - Editobject.y2)) < 0.00001 Then
                xend = Editobject.x1
                yend = Editobject.y1
                Editobject.x1 = Editobject.x2
                Editobject.y1 = Editobject.y2
                Editobject.z1 = Editobject.z2 + PopUpDownValue
            Else
                xend = Editobject.x2
                yend = Editobject.y2
                Editobject.x2 = Editobject.x1
                Editobject.y2 = Editobject.y1
                Editobject.z2 = Editobject.z1 + PopUpDownValue
            End If
            Editobject.kc = 1
            ' SaveObject returns the new row in newobjectrow; each row is appended to ObjectList,
            ' whose index 0 is unused.
            Call SaveObject(Editobject, 0, newobjectrow, False, "", True, CurrentDrawingIndex)
            ReDim Preserve ObjectList(UBound(ObjectList) + 1)
            ObjectList(UBound(ObjectList)) = newobjectrow
nextnumberloop:
        Next objectnumber

        Dim newfignumber As Integer
        ' All members are added with mode 0 and False. The original object or figure is added
        ' last, so the new figure holds the raised copy, the posts and the original.
        MakeNewFigure(CurrentDrawingIndex, newfignumber)
        'Add the Selected Object for Populating
        AddToFigure(CurrentDrawingIndex, NewFoundRow, newfignumber, 0, False)
        For addnewtofigloop = 1 To UBound(ObjectList)
            AddToFigure(CurrentDrawingIndex, ObjectList(addnewtofigloop), newfignumber, 0, False)
        Next addnewtofigloop
        'ADD the original found row
        AddToFigure(CurrentDrawingIndex, FoundObjectNumber, newfignumber, 0, False)

        ResetFlag = True
        Talrarel.View3dChanged(CurrentDrawingIndex) = True
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Drawings(CurrentDrawingIndex).TreeViewChanged = True
        sethighlightobjectrow = newfignumber
        Exit Sub
    End Sub
    ''' <summary>
    ''' Lengthens or shortens a line, arc or spiral from the picked end. Step 1 records the object
    ''' and which end stays fixed and which moves, in Static locals and the shared equation records.
    ''' Step 2 takes the target: a free point, an intersection with a picked line or circle (Shift),
    ''' or a set length when the line-length dimension is on. It then saves the changed object with
    ''' undo label "Extend". With the length dimension on, step 1 jumps into step 2 via GetLine on
    ''' the same call.
    ''' </summary>
    Public Sub CommandExtend(ByRef ResetFlag As Boolean, ByRef SaveOldPosition As Integer, ByRef DrawOldPosition As Boolean, ByRef DrawNewPosition1 As Integer, ByRef DrawNewPosition2 As Integer, ByRef SetHighlightObjectRow As Integer)
        ' These Static values carry step-1 results into the step-2 call: the moving end
        ' (xpos..zpos), the fixed end (*StartCenter), line slopes and intercepts, and the found
        ' rows.
        Static xpos, ypos, zpos As Single
        Static XStartCenter, YStartCenter, ZStartCenter As Single
        Static ExtendSlope, ExtendYint, TargetSlope, TargetYint As Single
        Static firstc, secondc As Single
        Static FoundExtendRow, FoundObjectNumber As Integer
        Dim ArcAlpha, ArcBeta As Single
        Dim extrashape As BoxType
        Dim intersectflag As Integer
        Dim dx, dy, dz, slope, LineYint, Grade, Firstgrade As Single
        Dim XI1, YI1, XI2, YI2 As Single
        Dim spiralpointx, spiralpointy As Single
        Dim Framex, Framey, yextendstartdist, xextendstartdist, extendincrement, CircleRadius, CircleXCenter, CircleYCenter As Single
        Dim returnx, returny, returnz, oldbetapc, Radiusfix As Single
        Dim spiralgrade, spiralendx, spiralendy, spiralratio, spiralslope, spiralyint, firstptr, secondptr As Single

        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Extend"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 2
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.AutoFindStep = 16
                ToolSetup.Instruction = "1. Select a Line, Arc, or Spiral End Point"
                findflag = 16
                NoFindRow = 0

            Case 1
                ' enterflag 1 turns this call into an end-point prompt and sets enterflag 2. The
                ' next pick then uses find mode 4, unless findflag is already 4; otherwise find
                ' mode 16 is used.
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the Object End Point"
                        Exit Sub
                    Case 2
                        If findflag <> 4 Then
                            FindObject(4, 1, exitflag)
                            If exitflag = True Then Exit Sub
                        End If
                    Case Else
                        FindObject(16, 1, exitflag)
                        If exitflag = True Then Exit Sub
                End Select
                ' Locked objects end the tool at once, and exitflag is cleared so it does not leak
                ' into the next command.
                CheckLocked(FoundObjectRow, 0, True, exitflag)
                If exitflag = True Then
                    exitflag = False
                    ResetFlag = True
                    Exit Sub
                End If
                FoundExtendRow = FoundObjectRow
                ToolSetup.FoundObject1 = FoundObjectRow
                ' ArcEquation is filled with the grade, the stored object and a start angle for
                ' ExtendArc2 in step 2.
                CalcObjectGradeEquation(CurrentDrawingIndex, FoundExtendRow, Firstgrade, Grade, 0)
                ArcEquation.grade = Grade
                ArcEquation.arc = Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow)
                ArcEquation.firstbeta = c.betapc

                Select Case Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow).kc
                    Case 1 'Line
                        l = Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow)
                        'Swap the end points so that xpos is loaded with the closest end point
                        If (Math.Abs(foundpointx - l.x1) + Math.Abs(foundpointy - l.y1)) < 0.01 Then
                            XStartCenter = l.x2
                            YStartCenter = l.y2
                            ZStartCenter = l.z2
                            xpos = l.x1
                            ypos = l.y1
                            zpos = l.z1
                        Else
                            XStartCenter = l.x1
                            YStartCenter = l.y1
                            ZStartCenter = l.z1
                            xpos = l.x2
                            ypos = l.y2
                            zpos = l.z2
                        End If
                        ' The slope and intercept from CalcLine are kept for the intersection
                        ' tests and the tracer. LineEquationSetup anchors the line equation at the
                        ' fixed end, which ExtendLine uses in step 2.
                        CalcLine(l.x1, l.y1, l.z1, l.x2, l.y2, l.z2, slope, LineYint, dx, dy, dz)
                        ExtendSlope = slope
                        ExtendYint = LineYint
                        Tracerslope = slope
                        TracerYint = LineYint
                        MouseDownX = XStartCenter
                        MouseDownY = YStartCenter
                        MouseDownZ = ZStartCenter
                        ToolSetup.TracerType = 23
                        LineEquationSetup(XStartCenter, YStartCenter, ZStartCenter, slope, LineYint, dx, dy, dz, LineEquation)
                        ' With a fixed length set, no second pick is needed. FoundObjectRow and
                        ' FoundObjectType are cleared so step 2 sees no target object, and control
                        ' jumps to GetLine.
                        If SetDimension.LineLength.OnOff = True Then
                            FoundObjectRow = 0
                            FoundObjectType = 0
                            MouseUpDown = 1
                            GoTo GetLine
                        End If
                    Case 2 'Arc
                        c = Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow)
                        firstc = c.betapc
                        secondc = c.betapt
                        FirstTracer = 2
                        'flip the arc->because the arc is rendered in a clockwise direction
                        'Since were are using the start beta as the anchor, need to given the start/end beta to the correct compass points
                        If (Math.Abs((c.x1) - foundpointx) + Math.Abs((c.y1) - foundpointy)) < 0.01 Then
                            'flip arc c
                            c.x1 = c.x2
                            c.y1 = c.y2
                            TOMSWAP(c.z1, c.z2)
                            FirstBetaDirection = Math.Sign(c.betapt - c.betapc)

                            'invert the sign change
                            If c.betapt > c.betapc Then
                                FirstBetaDirection = -1 * FirstBetaDirection
                            End If
                            c.betapc = c.betapt
                        Else
                            ' In both branches the two Sign tests cancel out. Clicking the x1 end
                            ' always gives FirstBetaDirection -1, and clicking elsewhere gives +1
                            ' (0 if the two angles are equal). Example: betapc 1, betapt 2 at x1
                            ' gives Sign(1) = 1, then negated to -1.
                            FirstBetaDirection = Math.Sign(c.betapc - c.betapt)
                            'invert the sign change
                            If c.betapt > c.betapc Then
                                FirstBetaDirection = -1 * FirstBetaDirection
                            End If
                        End If

                        ' The start angle is recomputed from the start point and the centre. The
                        ' cursor is placed at the click so that a fixed-length jump measures from
                        ' there.
                        CalcCircleAngle(c.x1, c.y1, c.x3, c.y3, c.betapc)
                        CursorX = foundpointx
                        CursorY = foundpointy
                        CursorZ = foundpointz
                        c.Style = Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow).Style
                        c.layer = Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow).layer
                        If SetDimension.LineLength.OnOff = True Then
                            FoundObjectRow = 0
                            FoundObjectType = 0
                            MouseUpDown = 1

                            GoTo GetLine
                        Else
                            ToolSetup.TracerType = 12
                        End If

                    Case 3
                        s = Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow)
                        'Swap the end points so that xpos is loaded with the closest end point
                        If Math.Abs(foundpointx - s.x2) < 0.001 And Math.Abs(foundpointy - s.y2) < 0.001 Then
                            'Found point is at the end of the Spiral
                            sprialextendend = 1
                            XStartCenter = s.x1
                            YStartCenter = s.y1
                            ZStartCenter = s.z1
                            xpos = s.x2
                            ypos = s.y2
                            zpos = s.z2
                        Else
                            sprialextendend = 2
                            XStartCenter = s.x2
                            YStartCenter = s.y2
                            ZStartCenter = s.z2
                            xpos = s.x1
                            ypos = s.y1
                            zpos = s.z1
                        End If
                        If (SetDimension.LineLength.OnOff = True) Then
                            'First get the length of the current line
                            FoundObjectRow = 0
                            FoundObjectType = 0
                            MouseUpDown = 1
                            GoTo GetLine
                        Else 'Line Length Dimension is Off
                            ToolSetup.TracerType = 22
                        End If
                End Select
                ' Sets up the target pick with find mode 15. NoFindRow takes the extended object's
                ' row before FoundObjectRow is cleared, so step 2 starts with no target.
                findflag = 15
                ToolSetup.AutoFindStep = 15
                enterflag = 0
                NoFindRow = FoundObjectRow
                FoundObjectRow = 0
                FoundObjectType = 0
                ToolSetup.Instruction = "2. Select the new Object End Point (Shift+ to Extend to Object)."
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 2
                ToolSetup.DefaultCursor = 2
                SaveOldPosition = ToolSetup.FoundObject1
                Exit Sub

            Case 2
GetLine:
                ' extrashape is filled only in fixed-length mode.
                If SetDimension.LineLength.OnOff = True Then
                    GetObjectBox(1, CurrentDrawingIndex, extrashape, FoundExtendRow)
                End If

                SetHighlightObjectRow = FoundExtendRow
                Select Case Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow).kc
                    Case 1
                        'LINE
                        Framex = xpos - XStartCenter
                        Framey = ypos - YStartCenter
                        Firstgrade = zpos - ZStartCenter
                        Grade = CSng(Firstgrade / Math.Sqrt(Framex * Framex + Framey * Framey))

                        Select Case enterflag
                            Case 1
                                enterflag = 2
                                ToolSetup.Instruction = "Select the approximate Intersection point on the Object"
                                Exit Sub
                            Case Else
                                enterflag = 0
                                ' FoundObjectType > 0 means the pick hit an object (the Shift
                                ' extend-to-object path), and the cursor is replaced by the
                                ' intersection with it. Without an object, the plain cursor point
                                ' is used.
                                If FoundObjectType > 0 Then
                                    FoundObjectNumber = FoundObjectRow
                                    DrawNewPosition2 = FoundObjectRow
                                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 2, FoundObjectNumber, False, 0)

                                    Select Case FoundObjectType
                                        Case 1
                                            'LineX Line
                                            l = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectNumber)
                                            CalcLine(l.x1, l.y1, l.z1, l.x2, l.y2, l.z2, TargetSlope, TargetYint, dx, dy, dz)
                                            ' Equal slopes (within 0.0001) with different
                                            ' intercepts mean parallel lines, so the tool ends
                                            ' with a message and redraws the object.
                                            If Math.Abs(ExtendSlope - TargetSlope) < 0.0001 And Math.Abs(TargetYint - ExtendYint) > 0.0001 Then
                                                Beep()
                                                MsgBox("No Intersection Found", MsgBoxStyle.OkOnly, "Extend to Object")
                                                DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, FoundExtendRow, False, 1)
                                                ResetFlag = True
                                                Exit Sub
                                            End If

                                            ' A vertical extend line (fixed and moving x within
                                            ' 0.00001) has no usable slope-intercept form. The
                                            ' target's y at the fixed x is used instead. When the
                                            ' target's x1 also lies on that x, the target end with
                                            ' the smaller x offset is taken.
                                            If Math.Abs(xpos - XStartCenter) < 0.00001 Then
                                                'in the case of an point/y intercept
                                                If Math.Abs(l.x1 - XStartCenter) < 0.0001 Then
                                                    yextendstartdist = l.x1 - XStartCenter
                                                    xextendstartdist = l.x2 - XStartCenter
                                                    If yextendstartdist < xextendstartdist Then
                                                        CursorX = l.x1
                                                        CursorY = l.y1
                                                    Else
                                                        CursorX = l.x2
                                                        CursorY = l.y2
                                                    End If
                                                Else
                                                    CursorX = XStartCenter
                                                    CursorY = TargetSlope * CursorX + TargetYint
                                                End If
                                            Else
                                                ' When an intercept is beyond ±9999 or both the
                                                ' intercepts and slopes are equal, no intersection is solved.
                                                ' The target end nearer the fixed end is used
                                                ' instead, and a target end lying on the fixed end
                                                ' is passed over for the other one.
                                                If Math.Abs(ExtendYint) > 9999 Or Math.Abs(TargetYint) > 9999 Or (Math.Abs(TargetYint - ExtendYint) < 0.00001 And Math.Abs(ExtendSlope - TargetSlope) < 0.0001) Then
                                                    Framex = l.x1 - XStartCenter
                                                    Framey = l.y1 - YStartCenter
                                                    yextendstartdist = Framex * Framex + Framey * Framey
                                                    Framex = l.x2 - XStartCenter
                                                    Framey = l.y2 - YStartCenter
                                                    xextendstartdist = Framex * Framex + Framey * Framey
                                                    If yextendstartdist < 0.00001 Then
                                                        CursorX = l.x2
                                                        CursorY = l.y2
                                                    Else
                                                        If xextendstartdist < 0.00001 Then
                                                            CursorX = l.x1
                                                            CursorY = l.y1
                                                        ElseIf yextendstartdist < xextendstartdist Then
                                                            CursorX = l.x1
                                                            CursorY = l.y1
                                                        Else
                                                            CursorX = l.x2
                                                            CursorY = l.y2
                                                        End If
                                                    End If
                                                Else
                                                    ' Solves y = m1·x + b1 against y = m2·x + b2 as x =
                                                    ' (b2 - b1) / (m1 - m2), with both parts passed
                                                    ' through CheckZero. Example: extending y = x to
                                                    ' meet y = -x + 4 gives x = 4 / 2 = 2 and y = 2.
                                                    CursorX = CSng(CheckZero(TargetYint - ExtendYint) / CheckZero(ExtendSlope - TargetSlope))
                                                    CursorY = ExtendSlope * CursorX + ExtendYint
                                                End If
                                            End If
                                        Case 2
                                            c = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectNumber)
                                            ' IntersectLineCircle uses the infinite line through
                                            ' the fixed and moving ends. Flag 1 gives one point;
                                            ' flag 2 gives two, and the one nearer the cursor by
                                            ' squared distance wins. Example: cursor (9,0) with
                                            ' hits (8,0) and (-8,0) gives 1 against 289, so (8,0)
                                            ' is used.
                                            IntersectLineCircle(XStartCenter, YStartCenter, xpos, ypos, c.x3, c.y3, c.radius, XI1, YI1, XI2, YI2, intersectflag, ArcAlpha, ArcBeta)
                                            Select Case intersectflag
                                                Case 1
                                                    CursorX = XI1
                                                    CursorY = YI1
                                                Case 2
                                                    dx = CursorX - XI1
                                                    dy = CursorY - YI1
                                                    yextendstartdist = dx * dx + dy * dy
                                                    dx = CursorX - XI2
                                                    dy = CursorY - YI2
                                                    xextendstartdist = dx * dx + dy * dy
                                                    If yextendstartdist < xextendstartdist Then
                                                        CursorX = XI1
                                                        CursorY = YI1
                                                    Else
                                                        CursorX = XI2
                                                        CursorY = YI2
                                                    End If
                                                Case Else
                                                    Beep()
                                                    MsgBox("No Intersection Found", MsgBoxStyle.OkOnly, "Extend to Object")
                                                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, FoundExtendRow, False, 1)
                                                    ResetFlag = True
                                                    Exit Sub
                                            End Select
                                        Case Else
                                            Beep()
                                            MsgBox("Sorry, can only extend to a Line or Circle.", MsgBoxStyle.OkOnly, "Extend to Object")
                                            DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, FoundExtendRow, False, 1)
                                            ResetFlag = True
                                            Exit Sub
                                    End Select
                                    ' Z at the target follows the grade. Example: Grade 2 and a
                                    ' target 7 units (horizontal) from the fixed end give CursorZ
                                    ' = start z + 14.
                                    Framex = CursorX - XStartCenter
                                    Framey = CursorY - YStartCenter
                                    Radiusfix = CSng(Math.Sqrt(Framex * Framex + Framey * Framey))
                                    CursorZ = ZStartCenter + Grade * Radiusfix
                                End If
                                DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FoundExtendRow, False, 1)
                                ' Fixed-length mode overrides the cursor and places the end Value
                                ' along the line from the fixed end, on the cursor's side
                                ' (Math.Sign). Slopes above 10000 in magnitude are treated as
                                ' vertical. Example: slope 0.75 and Value 10 give cos(atan 0.75) =
                                ' 0.8, so x moves 8 units from the start.
                                If SetDimension.LineLength.OnOff = True Then
                                    Framex = xpos - XStartCenter
                                    Framey = ypos - YStartCenter
                                    Firstgrade = zpos - ZStartCenter
                                    Grade = CSng(Firstgrade / Math.Sqrt(Framex ^ 2 + Framey ^ 2))
                                    If Math.Abs(slope) > 10000 Then
                                        CursorX = xpos
                                        CursorY = SetDimension.LineLength.Value * Math.Sign(CursorY - YStartCenter) + YStartCenter
                                    Else
                                        CursorX = CSng(SetDimension.LineLength.Value * Math.Cos(Math.Atan(ExtendSlope)) * Math.Sign(CursorX - XStartCenter) + XStartCenter)
                                        CursorY = ExtendSlope * CursorX + LineYint
                                    End If
                                    CursorZ = ZStartCenter + SetDimension.LineLength.Value * Grade
                                End If
                                ' ExtendLine adjusts the cursor point against the line equation.
                                ' The saved line keeps the equation's start point, ends at the
                                ' adjusted cursor, is forced to kc 1, and is saved with undo label
                                ' "Extend".
                                ExtendLine(LineEquation.x1, LineEquation.y1, LineEquation.z1, LineEquation.slope, LineEquation.yint, LineEquation.grade, CursorX, CursorY, CursorX, CursorY, CursorZ)
                                l = Drawings(CurrentDrawingIndex).ObjectArray(FoundExtendRow)
                                l.x1 = LineEquation.x1
                                l.y1 = LineEquation.y1
                                l.z1 = LineEquation.z1
                                l.x2 = CursorX
                                l.y2 = CursorY
                                l.z2 = CursorZ
                                l.kc = 1
                                SaveObject(l, 1, FoundExtendRow, True, "Extend", True, CurrentDrawingIndex)
                        End Select

                    Case 2
                        'ARC CIRCLE INTERSECTIONS
                        If FoundObjectRow > 0 Then
                            FoundObjectNumber = FoundObjectRow
                            Select Case FoundObjectType
                                Case 1
                                    'Line-Arc
                                    l = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectNumber)
                                    IntersectLineCircle(l.x1, l.y1, l.x2, l.y2, c.x3, c.y3, c.radius, XI1, YI1, XI2, YI2, intersectflag, ArcAlpha, ArcBeta)
                                    Select Case intersectflag
                                        Case 1
                                            CursorX = XI1
                                            CursorY = YI1
                                        Case 2
                                            dx = CursorX - XI1
                                            dy = CursorY - YI1
                                            yextendstartdist = dx * dx + dy * dy
                                            dx = CursorX - XI2
                                            dy = CursorY - YI2
                                            xextendstartdist = dx * dx + dy * dy
                                            If yextendstartdist < xextendstartdist Then
                                                CursorX = XI1
                                                CursorY = YI1
                                            Else
                                                CursorX = XI2
                                                CursorY = YI2
                                            End If
                                        Case Else
                                            Beep()
                                            MsgBox("No Intersection Found. Try again.", MsgBoxStyle.OkOnly, "Extend to Object")
                                            DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, FoundExtendRow, False, 1)
                                            ResetFlag = True
                                            Exit Sub
                                    End Select

                                Case 2
                                    'Arc-Arc intersection

                                    CircleXCenter = c.x3
                                    CircleYCenter = c.y3
                                    CircleRadius = c.radius
                                    returnx = c.x1
                                    returny = c.y1
                                    returnz = c.z1

                                    oldbetapc = c.betapc
                                    Dim copyof2circles As ObjectType
                                    copyof2circles = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectNumber)

                                    ' Intersect2Circles flags work as for lines: 1 or 2 points,
                                    ' with the nearer one chosen. Flag -1 with radii equal within
                                    ' 0.001 is treated as the same circle, and the target arc's
                                    ' nearer end is used. Afterwards, the centre, radius, start
                                    ' point and start angle saved before the call are put back.
                                    Intersect2Circles(CircleXCenter, CircleYCenter, CircleRadius, copyof2circles.x3, copyof2circles.y3, copyof2circles.radius, XI1, YI1, XI2, YI2, intersectflag)
                                    Select Case intersectflag
                                        Case -1
                                            'WAS ARC-ARC
                                            If Math.Abs(copyof2circles.radius - CircleRadius) < 0.001 Then
                                                'SAME CIRCLE
                                                Framex = CursorX - copyof2circles.x1
                                                Framey = CursorY - copyof2circles.y1
                                                yextendstartdist = Framex * Framex + Framey * Framey
                                                Framex = CursorX - copyof2circles.x2
                                                Framey = CursorY - copyof2circles.y2
                                                xextendstartdist = Framex * Framex + Framey * Framey
                                                If yextendstartdist < xextendstartdist Then
                                                    CursorX = copyof2circles.x1
                                                    CursorY = copyof2circles.y1
                                                Else
                                                    CursorX = copyof2circles.x2
                                                    CursorY = copyof2circles.y2
                                                End If
                                            End If
                                        Case 1
                                            CursorX = XI1
                                            CursorY = YI1
                                        Case 2
                                            Framex = CursorX - XI1
                                            Framey = CursorY - YI1
                                            yextendstartdist = Framex * Framex + Framey * Framey
                                            Framex = CursorX - XI2
                                            Framey = CursorY - YI2
                                            xextendstartdist = Framex * Framex + Framey * Framey
                                            If yextendstartdist < xextendstartdist Then
                                                CursorX = XI1
                                                CursorY = YI1
                                            Else
                                                CursorX = XI2
                                                CursorY = YI2
                                            End If
                                        Case Else
                                            Beep()
                                            MsgBox("No Intersection Found.", MsgBoxStyle.OkOnly, "Extend to Object")
                                            DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 1, FoundExtendRow, False, 1)
                                            ResetFlag = True
                                            Exit Sub
                                    End Select

                                    c.x3 = CircleXCenter
                                    c.y3 = CircleYCenter
                                    c.radius = CircleRadius
                                    c.x1 = returnx
                                    c.y1 = returny
                                    c.z1 = returnz
                                    c.betapc = oldbetapc
                                Case Else
                                    Beep()
                                    MsgBox("Sorry, can only extend to a Line or Circle.", MsgBoxStyle.OkOnly, "Extend to Object")
                                    ResetFlag = True
                                    Exit Sub
                            End Select
                        End If
                        ' For a fixed length on an arc, length over radius is the swept angle in
                        ' radians. It is applied against FirstBetaDirection from the start angle,
                        ' and a negative result is wrapped by 2π. Example: length 5 and radius 10
                        ' give 0.5 rad; start 0.2 with direction 1 gives -0.3, which wraps to
                        ' about 5.98.
                        If SetDimension.LineLength.OnOff = True Then
                            extendincrement = SetDimension.LineLength.Value / c.radius
                            extendincrement = c.betapc - FirstBetaDirection * extendincrement
                            If extendincrement < 0 Then extendincrement = extendincrement + TWOPI
                            CalcCircleCoords(c.x3, c.y3, c.radius, extendincrement, CursorX, CursorY)
                        End If
                        ' The end angle comes from the cursor. Both branches give AccumAngle =
                        ' -FirstBetaDirection × |betapt - betapc|, so the start and end angles are
                        ' exchanged exactly when the x1 end was clicked (direction -1) and the
                        ' angles differ. The end point is then recomputed on the circle before
                        ' ExtendArc2 rebuilds the arc.
                        CalcCircleAngle(CursorX, CursorY, c.x3, c.y3, c.betapt)
                        If c.betapt < c.betapc Then
                            AccumAngle = FirstBetaDirection * (c.betapt - c.betapc)
                        Else
                            AccumAngle = FirstBetaDirection * (c.betapc - c.betapt)
                        End If
                        CalcCircleAngle(CursorX, CursorY, c.x3, c.y3, c.betapt)
                        CalcCircleCoords(c.x3, c.y3, c.radius, c.betapt, c.x2, c.y2)

                        If AccumAngle > 0 Then
                            TOMSWAP(c.betapc, c.betapt)
                        End If
                        ExtendArc2(ArcEquation, c.betapc, c.betapt, foundpointx, foundpointy, c)
                        SaveObject(c, 1, FoundExtendRow, True, "Extend", True, CurrentDrawingIndex)
                    Case 3
                        'Spiral
                        Framex = s.x2 - s.x1
                        Framey = s.y2 - s.y1
                        yextendstartdist = CSng(Math.Sqrt(Framex * Framex + Framey * Framey))

                        If sprialextendend = 1 Then
                            spiralendx = s.x1
                            spiralendy = s.y1
                        Else
                            spiralendx = s.x2
                            spiralendy = s.y2
                        End If

                        Framex = spiralendx - CursorX
                        Framey = spiralendy - CursorY
                        xextendstartdist = CSng(Math.Sqrt(Framex * Framex + Framey * Framey))
                        ' In fixed-length mode, the grade per unit length is taken from the old x3
                        ' field, x3 is replaced by Value, and CalcSpiralPoint rebuilds the moving
                        ' end. The moving z becomes the fixed z plus grade times the new length.
                        If SetDimension.LineLength.OnOff = True Then
                            spiralgrade = (zpos - ZStartCenter) / s.x3
                            s.x3 = SetDimension.LineLength.Value
                            If sprialextendend = 1 Then
                                CalcSpiralPoint(s.x2, s.y2, s.x3, s.y3, s.z3, s.y3, spiralpointx, spiralpointy)
                                s.x2 = s.x2 + (s.x1 - spiralpointx)
                                s.y2 = s.y2 + (s.y1 - spiralpointy)
                                s.z2 = s.z1 + spiralgrade * s.x3
                            Else
                                CalcSpiralPoint(s.x2, s.y2, s.x3, s.y3, s.z3, s.y3, s.x1, s.y1)
                                s.z1 = s.z2 + spiralgrade * s.x3
                            End If
                        Else
                            ' For a free point, the ratio of cursor distance to chord goes to
                            ' CalcMatrix, with per-axis offsets that reduce to end × (1 - ratio),
                            ' since 2e / (-2/r) + e = e(1 - r). Example: chord 10, cursor 15 away
                            ' and fixed-end x of 100 give r = 1.5 and an x offset of -50.
                            spiralratio = xextendstartdist / yextendstartdist
                            spiralslope = spiralratio
                            extendincrement = CSng(spiralendx * 2.0)
                            spiralyint = CSng(spiralendy * 2.0)
                            extendincrement = CSng(extendincrement / (-2.0 / spiralratio) + extendincrement / 2)
                            spiralyint = CSng(spiralyint / (-2.0 / spiralslope) + spiralyint / 2)
                            firstptr = foundpointz
                            secondptr = spiralratio

                            CalcMatrix(s, 1, 0, spiralratio, 0, 0, spiralslope, extendincrement, spiralyint, secondptr, firstptr)
                        End If

                        ' The spiral is saved with undo label "Extend"; unlike the line and arc
                        ' saves, the last flag here is False.
                        SaveObject(s, 1, FoundExtendRow, True, "Extend", False, CurrentDrawingIndex)
                End Select

                ' Every shape finishes by reporting its row for redraw, clearing NoFindRow and
                ' ending the tool.
                DrawOldPosition = True
                DrawNewPosition1 = FoundExtendRow
                NoFindRow = 0
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Runs fence operations as a state machine on fenceflag: 0 takes the first corner, 1 the
    ''' opposite corner, and 2 the destination for copy or move. The operation comes from
    ''' oldMasterCol: 1 drag fence, 2 delete, 3 copy, 4 move, 5 change properties and 15 make
    ''' figure, as the code's labels show. Finished paths restore MasterCol, set ResetFlag and mark
    ''' the drawing changed; steps that wait for another click exit early.
    ''' </summary>
    Public Sub CommandFence(ByRef ResetFlag As Boolean, ByRef DrawOldPosition As Boolean, ByRef DrawOldPositionBox As BoxType, ByRef SetHighlightObjectRow As Integer)
        Dim newfignumber, newrow, FirstObjectActionRow As Integer

        If onerrflag = True Then On Error Resume Next

        Select Case fenceflag
            Case 0
                Select Case oldMasterCol
                    ' Mode 1 starts a drag (DragFenceFlag, dragflag) and restores MasterCol at
                    ' once. The other listed modes wait for the opposite corner with fenceflag 1.
                    ' Unknown modes beep and fall through to the reset.
                    Case 1 'Fence 
                        ToolSetup.TracerType = 1
                        zoomx1 = CursorX
                        zoomy1 = CursorY
                        zoomz1 = CursorZ
                        DragFenceFlag = 1
                        dragflag = 1
                        exitflag = False
                        MouseUpDown = 1
                        ToolSetup.Instruction = "2. Select the opposite corner of the fence (Right Mouse Button to Cancel)"
                        MasterCol = oldMasterCol
                        Exit Sub
                    Case 2, 3, 4, 5, 15
                        fenceflag = 1
                        ToolSetup.TracerType = 1
                        zoomx1 = CursorX
                        zoomy1 = CursorY
                        zoomz1 = CursorZ
                        ToolSetup.Instruction = "1. Select the Opposite Corner of the Fence"
                        Exit Sub
                    Case Else
                        Beep()
                End Select

            Case 1
                Dim foundobjectnumber(0) As Integer
                ' GetObjectsInBox fills rows from index 1, so a UBound of 0 means the fence is
                ' empty. Undo is labelled for delete and change properties; the other modes save
                ' it with an empty label.
                GetObjectsInBox(MouseDownViewType, zoomx1, zoomy1, CursorX, CursorY, foundobjectnumber)
                If UBound(foundobjectnumber) > 0 Then
                    Dim fenceobject As ObjectType
                    Dim undostring As String
                    undostring = ""
                    Select Case oldMasterCol
                        Case 2 'fence Delete
                            undostring = "Delete in Fence"
                        Case 5 'fence change properties
                            undostring = "Change Properties in Fence"
                    End Select
                    Undo.SaveUndoAction(undostring)
                    Cursor.Current = Cursors.WaitCursor
                    Select Case oldMasterCol
                        Case 2, 5
                            Cursor.Current = Cursors.WaitCursor
                            ToolSetup.TracerType = 0
                            Dim g As Graphics
                            Dim p As Pen
                            g = FormMain.PictureBox1.CreateGraphics
                            p = New Pen(Color.Black)
                            Call SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                            ' Each object is first drawn in the highlight colour, with figures (kc
                            ' 6) drawn through DrawFigure, so the selection shows before it is
                            ' deleted or re-saved. The pen colour is set after SetPenColorStyle so
                            ' the highlight wins.
                            For CreateFenceList = 1 To UBound(foundobjectnumber)
                                'SETUP THE HIGHLIGHT OBJECT COLORS BEFORE DRAWING
                                SetPenColorStyle(0, g, p, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(foundobjectnumber(CreateFenceList)).layer, Drawings(CurrentDrawingIndex).ObjectArray(foundobjectnumber(CreateFenceList)).Style)
                                p.Color = System.Drawing.Color.FromArgb(Talrarel.ObjectHighlightColor)
                                If Drawings(CurrentDrawingIndex).ObjectArray(foundobjectnumber(CreateFenceList)).kc = 6 Then
                                    DrawFigure(0, CurrentDrawingIndex, 2, foundobjectnumber(CreateFenceList), g, p, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                                Else
                                    DrawObject(2, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(foundobjectnumber(CreateFenceList)), g, p, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
                                End If
                            Next CreateFenceList
                            g.Dispose()
                            p.Dispose()
                            ' Delete removes each row. Change properties re-saves each object with
                            ' mode 2, and a figure is expanded into its members (count in element
                            ' 0) so that the members, not the figure row, are saved.
                            For FenceDelete = 1 To UBound(foundobjectnumber)
                                Dim Thisobjectnumber As Integer
                                Thisobjectnumber = foundobjectnumber(FenceDelete)
                                Select Case oldMasterCol
                                    Case 2
                                        DeleteObject(CurrentDrawingIndex, Thisobjectnumber, False, False, 0)
                                    Case 5
                                        If Drawings(CurrentDrawingIndex).ObjectArray(Thisobjectnumber).kc = 6 Then
                                            Dim fininfo() As Integer
                                            ReDim fininfo(0)
                                            GetFigureObjects(0, CurrentDrawingIndex, Thisobjectnumber, fininfo)
                                            For addfenceobjectstolist = 1 To fininfo(0)
                                                Thisobjectnumber = fininfo(addfenceobjectstolist)
                                                fenceobject = Drawings(CurrentDrawingIndex).ObjectArray(Thisobjectnumber)
                                                SaveObject(fenceobject, 2, Thisobjectnumber, False, "", False, CurrentDrawingIndex)
                                            Next addfenceobjectstolist
                                        Else
                                            fenceobject = Drawings(CurrentDrawingIndex).ObjectArray(Thisobjectnumber)
                                            SaveObject(fenceobject, 2, Thisobjectnumber, False, "", False, CurrentDrawingIndex)
                                        End If
                                End Select
                            Next FenceDelete

                            DrawOldPosition = True
                            DrawOldPositionBox.x1 = zoomx1
                            DrawOldPositionBox.y1 = zoomy1
                            DrawOldPositionBox.x2 = CursorX
                            DrawOldPositionBox.y2 = CursorY

                            'Now do the swap on the return box to do comparison with drawwindowmultiple
                            'Since drawwindowmultiples returns boxtype(1) is < boxtype(2)
                            If DrawOldPositionBox.x1 > DrawOldPositionBox.x2 Then
                                TOMSWAP(DrawOldPositionBox.x1, DrawOldPositionBox.x2)
                            End If
                            If DrawOldPositionBox.y1 > DrawOldPositionBox.y2 Then TOMSWAP(DrawOldPositionBox.y1, DrawOldPositionBox.y2)
                        Case 3, 4 'Copy/Move Objects
                            Dim t As Graphics
                            t = FormMain.PictureBox1.CreateGraphics()
                            ToolSetup.TracerType = 0
                            FirstObjectActionRow = 0
                            ' For copy or move, the chosen objects are redrawn plain and the
                            ' tracer switches to mode 2. The second corner is stored in
                            ' fencedx1/fencedy1 as the anchor for the offset, and fenceflag 2
                            ' makes the next click the destination; the call exits without
                            ' resetting.
                            For copyobjectloop = 1 To UBound(foundobjectnumber)
                                'unhighlight the found objects
                                DrawObjectWithLabels(0, t, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 2, foundobjectnumber(copyobjectloop), False, 0)
                            Next copyobjectloop

                            ToolSetup.TracerType = 2
                            fenceflag = 2
                            FirstTracer = 0
                            fencedx1 = CursorX
                            fencedy1 = CursorY
                            ToolSetup.Instruction = "2. Move the Fence to the new LOCATION"
                            t.Dispose()
                            Exit Sub

                        Case 15
                            CreateFenceFigure(MouseDownViewType, zoomx1, zoomy1, CursorX, CursorY, newfignumber)
                            SetHighlightObjectRow = newfignumber
                    End Select
                Else
                    MsgBox("No Objects Found", MsgBoxStyle.Information, "Fence")
                End If

            Case 2
                Dim moveX, moveY, moveZ As Single
                Dim foundobjectnumber(0) As Integer
                ' Offset = destination - anchor, with z unchanged. The box from the first corner
                ' to the anchor is queried again, so the set is taken from the current drawing.
                ' Example: first corner (0,0), anchor (10,5) and click (25,5) give an offset of
                ' (15,0).
                moveX = CursorX - fencedx1
                moveY = CursorY - fencedy1
                moveZ = 0
                Cursor.Current = Cursors.WaitCursor
                GetObjectsInBox(MouseDownViewType, zoomx1, zoomy1, fencedx1, fencedy1, foundobjectnumber)
                If UBound(foundobjectnumber) > 0 Then
                    Undo.SaveUndoAction("Copy/Move in Fence")
                    FirstObjectActionRow = 0
                    Dim copybox As BoxType
                    Dim movearray() As Integer
                    ReDim movearray(0)
                    For copymoveloop = 1 To UBound(foundobjectnumber)
                        Dim yobject2 As ObjectType
                        Dim thisFoundObjectNumber As Integer
                        thisFoundObjectNumber = foundobjectnumber(copymoveloop)
                        yobject2 = Drawings(CurrentDrawingIndex).ObjectArray(thisFoundObjectNumber)
                        'Copy/Move the Found Object
                        If yobject2.kc > 0 Then
                            If oldMasterCol = 4 Then
                                MoveObject(CurrentDrawingIndex, thisFoundObjectNumber, moveX, moveY, moveZ, False, False)
                            Else
                                CopyObject(CurrentDrawingIndex, thisFoundObjectNumber, moveX, moveY, moveZ, False, False, newrow, False)
                                foundobjectnumber(copymoveloop) = newrow
                            End If
                        End If
                    Next copymoveloop

                    ' The repaint box is the fence shifted so its anchor sits at the destination,
                    ' then normalised. Example: continuing the case above, x1 = 25 - (10 - 0) =
                    ' 15, giving 15..25 by 0..5.
                    copybox.x1 = CursorX - (fencedx1 - zoomx1)
                    copybox.y1 = CursorY - (fencedy1 - zoomy1)
                    copybox.x2 = CursorX
                    copybox.y2 = CursorY
                    If copybox.x1 > copybox.x2 Then
                        TOMSWAP(copybox.x1, copybox.x2)
                    End If
                    If copybox.y1 > copybox.y2 Then
                        TOMSWAP(copybox.y1, copybox.y2)
                    End If
                    DrawWindowMultiple(copybox, True, True)
                Else
                    MsgBox("No Objects Found", MsgBoxStyle.Information, "Fence")
                End If

        End Select
        MasterCol = oldMasterCol
        ResetFlag = True
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(CurrentDrawingIndex) = True
        Drawings(CurrentDrawingIndex).TreeViewChanged = True
    End Sub
    ''' <summary>
    ''' Groups everything inside the fence into a new figure. An empty fence, or one holding just a
    ''' single figure row (kc 6), is refused with a message. Members are added with AddToFigure2,
    ''' and GetMaxObjectSize writes the figure's bx1..bz2 box. The figure is then highlighted and
    ''' held for about 0.3 s, with a window redraw when figure labels are on.
    ''' </summary>
    Public Sub CreateFenceFigure(ByVal ThisMouseDownViewType As Integer, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByRef NewFigureRow As Integer)
        Dim foundobjectrow(0) As Integer
        If onerrflag = True Then On Error Resume Next
        Cursor.Current = Cursors.WaitCursor
        ToolSetup.TracerType = 0

        GetObjectsInBox(ThisMouseDownViewType, x1, y1, x2, y2, foundobjectrow)

        ' Element 0 of the found list is read as the count here, and a count of 1 is checked for
        ' an existing figure.
        Select Case foundobjectrow(0)
            Case 0 'No Objects found
                MsgBox("No Objects Found", MsgBoxStyle.Information, "Select in Fence")
                Exit Sub
            Case 1
                If Drawings(CurrentDrawingIndex).ObjectArray(foundobjectrow(1)).kc = 6 Then
                    MsgBox("Objects are already defined as a Figure", MsgBoxStyle.Information, "Select in Fence")
                    Exit Sub
                End If
        End Select

        Undo.SaveUndoAction("Create Figure in Fence")
        MakeNewFigure(CurrentDrawingIndex, NewFigureRow)
        For fenceaddobjecttoFigloop = 1 To UBound(foundobjectrow)
            AddToFigure2(CurrentDrawingIndex, foundobjectrow(fenceaddobjecttoFigloop), NewFigureRow)
        Next fenceaddobjecttoFigloop
        GetMaxObjectSize(FormMain.PictureBox1, CurrentDrawingIndex, NewFigureRow, Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow).bx1, Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow).by1, Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow).bz1, Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow).bx2, Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow).by2, Drawings(CurrentDrawingIndex).ObjectArray(NewFigureRow).bz2)
        'Restore the return to the top
        MasterCol = oldMasterCol
        Dim g As Graphics
        Dim p As Pen
        g = FormMain.PictureBox1.CreateGraphics
        p = New Pen(Color.Black)
        Call SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
        DrawHighlightFast(2, 0, g, NewFigureRow, False)
        g.Dispose()
        p.Dispose()
        Dim endoftimer As Single


        ' Spins until DateAndTime.Timer has moved on by more than 0.3 seconds, keeping the
        ' highlight on screen.
        endoftimer = CSng(DateAndTime.Timer)

        Do
        Loop Until DateAndTime.Timer - endoftimer > 0.3

        If Drawings(CurrentDrawingIndex).DrawScreen.FigureLabels <> 0 Then
            DrawObjectWindowMultiple(CurrentDrawingIndex, NewFigureRow)
        End If
    End Sub
    ''' <summary>
    ''' Moves an object or figure up or down by an amount entered in the Elevate dialog. A pick
    ''' inside a figure lifts the whole figure unless MouseDownShift is non-zero. The direction
    ''' (Static ElevateDirection) and the amount (ElevateDialogLastValue) are kept as defaults for
    ''' the next use.
    ''' </summary>
    Public Sub CommandElevate(ByRef ResetFlag As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObjectRow As Integer, ByVal LocateType As Integer)
        Static ElevateDirection As Integer = 0

        Dim Figurenumber As Integer
        Dim ThisBox As BoxType

        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Elevate Object"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select an Object to Elevate"
                findflag = 24
                ToolSetup.AutoFindStep = findflag
                NoFindRow = 0

            Case 1
                ' With enterflag set, FoundObjectRow is used directly and is never widened to a
                ' figure.
                If enterflag = 0 Then
                    FindObject(13, 1, exitflag)
                    If exitflag = True Then Exit Sub

                    GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, Figurenumber)
                    If Figurenumber > 0 And MouseDownShift = 0 Then
                        DrawObjectHighlight(Figurenumber)
                    Else
                        Figurenumber = FoundObjectRow
                    End If
                Else
                    enterflag = 0
                    Figurenumber = FoundObjectRow
                End If

                DrawObjectHighlightTemp(Figurenumber)

                '-new ELEVATE DIALOG
                Dim thisdz As Single = ElevateDialogLastValue
                ' The stored amount is converted to the drawing's units for the dialog, and the
                ' dialog's result is converted back. ElevateDialogLastValue therefore always holds
                ' the value as ConvertFromDrawingUnits produces it.
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ElevateDialogLastValue, thisdz)
                Dim UnitString As String = GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)


                Using estr As New Elevate(thisdz, ElevateDirection, UnitString, _
                            Drawings(CurrentDrawingIndex).DrawScreen.Units, Figurenumber, LocateType)

                    estr.ShowDialog()
                    ' ElevateType 9 is handled as cancel: the tool ends with no change and no undo
                    ' entry.
                    If estr.ElevateType = 9 Then
                        endflag = 0
                        ResetFlag = True
                        Exit Sub
                    End If

                    ElevateDirection = estr.ElevateType

                    ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, estr.thisdz, thisdz)
                End Using

                'save
                ElevateDialogLastValue = thisdz

                'Object End/LocateStart and height
                Cursor.Current = Cursors.WaitCursor

                ' The box is taken before elevating, so the repaint covers where the object was.
                ' Undo is saved before AddDxyzToAnyObject changes anything.
                GetObjectBox(0, CurrentDrawingIndex, ThisBox, Figurenumber)
                Call Undo.SaveUndoAction("Elevate Object")
                Call AddDxyzToAnyObject(CurrentDrawingIndex, Figurenumber, 0, 0, ElevateDialogLastValue, ElevateDirection)
                DrawWindowMultiple(ThisBox, True, True)
                DrawNewPosition = Figurenumber
                ResetFlag = True
                SetHighlightObjectRow = Figurenumber

        End Select
    End Sub
End Module
