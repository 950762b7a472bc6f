Imports Gartaria.globals
Imports System.Math
Imports VB = Microsoft.VisualBasic
Module RunRails
    Public CarsDrawingLoaded As Boolean
    ''' <summary>
    ''' Distance between neighbouring generated track points. RunRailActivate and the train
    ''' properties dialog set it to (carlength + couplerlength) / carratio, so carratio points span
    ''' one car plus its coupler. With carlength 40, couplerlength 8 and carratio 48 it is 1, and a
    ''' 10-unit line yields about 10 points.
    ''' </summary>
    Public calclength As Single
    ''' <summary>
    ''' Number of track points between the front of one car and the next. CarStep moves carratio *
    ''' PointDirection points per car, and RunRailActivate sets it to 48. Uncoupling and coupling
    ''' divide or multiply point counts by it.
    ''' </summary>
    Public carratio As Integer
    ''' <summary>
    ''' Loop bound for every per-train pass. ResetRunrail sizes Trains and Tracks to index 2 and
    ''' leaves index 0 unused, and RunRailUncouple compares its failure counters with 2.
    ''' </summary>
    Public TotalRunrailTrains As Integer = 2
    Public PlaceTrainIndex As Integer
    ''' <summary>
    ''' Set by RunRailUncouple and cleared by TrainStep. When it is set, TrainStep skips
    ''' CouplingCheck for one step, so cars just left beside the train are not coupled straight
    ''' back.
    ''' </summary>
    Public justcoupled As Boolean
    ''' <summary>
    ''' When True, ScrollTrainSpeed returns at once without touching speeds or the timer.
    ''' </summary>
    Public speedscrollcancel As Boolean
    Public RunrailPaintCancel As Boolean
    ''' <summary>
    ''' Reset to 0 by ZeroTrain and RunRailActivate.
    ''' </summary>
    Public LastTrainTime As Single
    Public CarIDs(9) As String
    ''' <summary>
    ''' Cleared at the start of each DrawTrain pass and refilled by CalcCarTriangles as each car is
    ''' drawn.
    ''' </summary>
    Public RunrailTriangles(0), RunrailLines(0) As point3dC
    ''' <summary>
    ''' Objects of the path being built, appended in travel order by CalcPathObject; element 0 is
    ''' never filled. FindPath resets it. setswitchcondition and checkswitchends read its last
    ''' element as the object the path arrived from.
    ''' </summary>
    Public pathobjects(0) As pathtype
    ''' <summary>
    ''' End coordinates of one track object, oriented for the path. CalcPathObject generates points
    ''' from end 2 toward end 1, and FindPath looks for the next object at end 1, swapping a
    ''' neighbour's ends when its end 1 is the touching one.
    ''' </summary>
    Public Structure pathtype
        Dim x1 As Single
        Dim y1 As Single
        Dim z1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim z2 As Single
        ''' <summary>
        ''' Row of the object in the drawing's ObjectArray. FindPath compares it with each candidate
        ''' to detect a path that returns to an object already used.
        ''' </summary>
        Dim objectrow As Integer
        ''' <summary>
        ''' Copy of the object's kc value at the moment it was added.
        ''' </summary>
        Dim objecttype As Integer
    End Structure
    ''' <summary>
    ''' Two-step tool. Step 0 sets the prompt and jumps CommandStep to 9. The click that follows
    ''' builds a fresh path for the given train from the mouse-down point, then sets ResetFlag.
    ''' </summary>
    Public Sub RunRailPlaceTrain(ByRef ResetFlag As Boolean, ByVal thistrainindex As Integer)
        If onerrflag Then On Error Resume Next
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.GetFlag = 0
                ToolSetup.CommandStep = 9
                ToolSetup.Instruction = "1. Select the STARTING POINT of the Train"
                ToolSetup.ToolName = "Runrail: Place Train " & thistrainindex
                ToolSetup.DefaultCursor = 2
                SetupCursor()
            Case 9
                ' makenewpath True cuts the train's track back to a single slot and starts point
                ' generation at position 1 from the clicked object, instead of continuing from the
                ' train's current head.
                FindPath(CurrentDrawingIndex, FindMouseDownX, FindMouseDownY, thistrainindex, True)
                ResetFlag = True

        End Select
    End Sub
    ''' <summary>
    ''' Splits cars off a train at the coupling nearest the cursor and turns them into free cars.
    ''' The first click only sets the prompt. On the second, for every train with at least four
    ''' track points and more than one car, it samples the track point at each car boundary and
    ''' picks the closest one. It converts that point's offset from the head into a car count, moves
    ''' those cars into FreeCars with their own positions, and relays the shortened train. A click
    ''' farther than CRScale/50 from any boundary beeps and restarts the tool.
    ''' </summary>
    Public Sub RunRailUncouple(ByRef ResetFlag As Boolean)
        If onerrflag Then On Error Resume Next
        Dim chosendrawingindex As Integer = CurrentDrawingIndex
        Dim phix As Single
        Dim carcodes As String
        Dim dist, mindist As Single
        Dim trainindexchosen, trackpointchosen As Integer
        Dim trackx, tracky, trackz As Single
        Dim newtrackx, newtracky, newtrackz As Single
        Dim refx1, y1, refy1 As Single
        Dim refnum As Integer
        Dim reversecarloop As Integer
        Dim nearestpointnumber, trackfoundpointnumber As Integer
        Dim trackpointdistance As Single
        Dim thistruckcount, trackpointcount, firstpositive As Integer
        Dim thiscarnumber, trucknumber, freecartotal, secondb, secondc As Integer
        Dim countb As Integer
        Dim trackcountnumber, trackupperposition As Integer
        With TrackDrawings(chosendrawingindex)
            Select Case ToolSetup.CommandStep
                Case 0
                    ToolSetup.CommandStep = 1
                    ToolSetup.Instruction = "1. Click Between the CARS to Un-Couple"
                    ToolSetup.GetFlag = 0
                    ToolSetup.ToolName = "Runrail: Un-Couple"
                Case 1
                    ' Large sentinel. If it survives the scan, no car boundary was measured and
                    ' the click is rejected.
                    dist = 999999
                    freecartotal = UBound(Drawings(chosendrawingindex).FreeCars)
                    For thistruckcount = 1 To TotalRunrailTrains
                        ' A track with fewer than four points, or none, counts as an unplaced
                        ' train. secondc reaching 2 means neither train can be uncoupled.
                        If .Tracks(thistruckcount).track Is Nothing Or UBound(.Tracks(thistruckcount).track) < 3 Then
                            secondc = secondc + 1
                        Else
                            If UBound(Drawings(chosendrawingindex).Trains(thistruckcount).Cars) > 1 Then
                                mindist = 999999
                                ' Head point of this train. The samples below step from it by
                                ' whole car lengths in the train's point direction.
                                trackfoundpointnumber = Drawings(chosendrawingindex).Trains(thistruckcount).TrackPosition + refnum
                                trackupperposition = UBound(.Tracks(thistruckcount).track)
                                trucknumber = UBound(Drawings(chosendrawingindex).Trains(thistruckcount).Cars)
                                For trackpointcount = 1 To trucknumber
                                    ' Track point at the back of car number trackpointcount. With
                                    ' the head at 480, carratio 48 and PointDirection 1, the first
                                    ' sample is 528; on a 500-point track the wrap below turns it
                                    ' into 28.
                                    trackcountnumber = trackfoundpointnumber + carratio * trackpointcount * Drawings(chosendrawingindex).Trains(thistruckcount).PointDirection
                                    If trackcountnumber > trackupperposition Then
                                        trackcountnumber = trackcountnumber - trackupperposition
                                        If trackcountnumber < 1 Then trackcountnumber = 1
                                    End If
                                    If trackcountnumber < 1 Then
                                        trackcountnumber = trackcountnumber + trackupperposition
                                        If trackcountnumber > trackupperposition Then trackcountnumber = trackupperposition
                                    End If
                                    ' Distance is measured in plan only; z is ignored when
                                    ' choosing the boundary.
                                    trackpointdistance = Sqrt((CursorX - .Tracks(thistruckcount).track(trackcountnumber).x) ^ 2 + _
                                    (CursorY - .Tracks(thistruckcount).track(trackcountnumber).y) ^ 2)
                                    If trackpointdistance < mindist Then
                                        nearestpointnumber = trackcountnumber
                                        mindist = trackpointdistance
                                    End If
                                Next trackpointcount
                                ' Keeps the boundary closest over both trains, remembering which
                                ' train and which track point it belongs to.
                                If mindist < dist Then
                                    trainindexchosen = thistruckcount
                                    trackpointchosen = nearestpointnumber
                                    dist = mindist
                                End If
                            Else
                                ' Counts trains that have a track but at most one car. Reaching 2
                                ' means there is nothing to uncouple on either train.
                                firstpositive = firstpositive + 1
                            End If
                        End If
                    Next thistruckcount

                    ' Both trains failed the track test, so no train has been placed.
                    If secondc = 2 Then
                        PrintError("You must PLACE the Train on the Track before Un-Coupling", "", 0)
                        ResetFlag = True
                        Exit Sub
                    End If
                    If firstpositive = 2 Then
                        PrintError("You must have One or more cars on the Engine to Un-Couple", "", 0)
                        ResetFlag = True
                        Exit Sub
                    End If

                    If dist = 999999 Or trainindexchosen = 0 Then
                        Beep()
                        Exit Sub
                    End If
                    thistruckcount = trainindexchosen
                    nearestpointnumber = trackpointchosen
                    mindist = dist
                    trackfoundpointnumber = Drawings(chosendrawingindex).Trains(thistruckcount).TrackPosition
                    trackupperposition = UBound(.Tracks(thistruckcount).track)
                    trucknumber = UBound(Drawings(chosendrawingindex).Trains(thistruckcount).Cars)
                    ' Whole car lengths between the head and the chosen boundary; assigning the
                    ' division to an Integer rounds it. With the head at 200, the boundary at 104
                    ' and carratio 48 this gives 2, so with 5 cars countb becomes 3, the cars
                    ' behind that boundary.
                    thiscarnumber = (trackfoundpointnumber - nearestpointnumber) / carratio
                    countb = trucknumber - Abs(thiscarnumber)
                    ' When the boundary lies past the wrap point of a looping track, the plain
                    ' difference leaves no cars. Adding the track length to the head position
                    ' measures the distance the other way round the loop.
                    If countb < 1 Then countb = trucknumber - Abs(CInt((trackfoundpointnumber + trackupperposition - nearestpointnumber) / carratio))
                    ' Either no cars would be split off or the cursor was too far from the
                    ' boundary for the current zoom, so the command restarts with a beep.
                    If countb < 1 Or mindist > Drawings(chosendrawingindex).DrawScreen.CRScale / 50 Then
                        Beep()
                        ToolSetup.CommandStep = 0
                        ResetFlag = True
                        Exit Sub
                    End If
                    ' Steps one point from the boundary in the point direction, so the free cars'
                    ' layout starts on a fresh point. Position 1 is the lowest allowed.
                    nearestpointnumber = nearestpointnumber + Drawings(chosendrawingindex).Trains(thistruckcount).PointDirection
                    If nearestpointnumber < 1 Then nearestpointnumber = 1
                    ' More cars are counted than sit behind the engine, so the cars ahead of the
                    ' boundary are detached instead. countb becomes that front count and the
                    ' engine index drops by it. The free cars are laid out from the old head, and
                    ' the train's new head becomes the boundary point.
                    If countb > trucknumber - Drawings(chosendrawingindex).Trains(thistruckcount).EnginePosition Then
                        countb = trucknumber - countb
                        trackcountnumber = trackfoundpointnumber
                        trackfoundpointnumber = nearestpointnumber
                        Drawings(chosendrawingindex).Trains(thistruckcount).EnginePosition -= countb
                        ' FreeCars grows by the detached count. New entries go after the
                        ' freecartotal existing ones, so earlier free cars keep their indexes.
                        ReDim Preserve Drawings(chosendrawingindex).FreeCars(freecartotal + countb)
                        For trackpointcount = freecartotal + 1 To freecartotal + countb
                            Drawings(chosendrawingindex).FreeCars(trackpointcount) = Drawings(chosendrawingindex).Trains(thistruckcount).Cars(trackpointcount - freecartotal)
                            ' carcodes collects the FigureNumber of every detached car, each
                            ' preceded by a space. It becomes the code shared by the whole group,
                            ' and CouplingCheck splits it to learn the group size.
                            carcodes = carcodes & " " & Drawings(chosendrawingindex).FreeCars(trackpointcount).FigureNumber
                        Next trackpointcount
                        trucknumber -= countb
                        ' Closes the gap left by the detached front cars by moving the remaining
                        ' cars down countb places before the array is shrunk.
                        For trackpointcount = 1 To trucknumber
                            Drawings(chosendrawingindex).Trains(thistruckcount).Cars(trackpointcount) = Drawings(chosendrawingindex).Trains(thistruckcount).Cars(trackpointcount + countb)
                        Next trackpointcount
                    Else
                        ' Rear split: the last countb cars are copied out and the train keeps its
                        ' head where it was. The free car layout starts from the boundary point.
                        ReDim Preserve Drawings(chosendrawingindex).FreeCars(freecartotal + countb)
                        trucknumber -= countb
                        trackcountnumber = nearestpointnumber
                        For trackpointcount = freecartotal + 1 To freecartotal + countb
                            Drawings(chosendrawingindex).FreeCars(trackpointcount) = Drawings(chosendrawingindex).Trains(thistruckcount).Cars(trackpointcount + trucknumber - freecartotal)
                            carcodes = carcodes & " " & Drawings(chosendrawingindex).FreeCars(trackpointcount).FigureNumber
                        Next trackpointcount
                    End If
                    ' Shrinks the train to the cars that stay attached. In both branches these are
                    ' now the first trucknumber entries.
                    ReDim Preserve Drawings(chosendrawingindex).Trains(thistruckcount).Cars(trucknumber)
                    reversecarloop = 0
                    newtrackx = .Tracks(thistruckcount).track(trackcountnumber).x
                    newtracky = .Tracks(thistruckcount).track(trackcountnumber).y
                    newtrackz = .Tracks(thistruckcount).track(trackcountnumber).z
                    ' Lays out each detached car the way CalcTrainCoords lays out train cars. It
                    ' steps carratio points, takes the previous point as the car's front, and
                    ' derives the rear point and angle from the line between them.
                    For reversecarloop = 1 To countb
                        CarStep(trackcountnumber, secondb, thistruckcount)
                        ' A nonzero secondb means CarStep ran off the end of a dead-end track; the
                        ' remaining free cars keep whatever positions they had.
                        If secondb > 0 Then Exit For
                        trackx = .Tracks(thistruckcount).track(trackcountnumber).x
                        tracky = .Tracks(thistruckcount).track(trackcountnumber).y
                        trackz = .Tracks(thistruckcount).track(trackcountnumber).z
                        CalcCarCoords(newtrackx, newtracky, newtrackz, trackx, tracky, trackz, refx1, y1, refy1, phix)
                        Drawings(chosendrawingindex).FreeCars(reversecarloop + freecartotal).carx1 = newtrackx
                        Drawings(chosendrawingindex).FreeCars(reversecarloop + freecartotal).cary1 = newtracky
                        Drawings(chosendrawingindex).FreeCars(reversecarloop + freecartotal).carz1 = newtrackz
                        Drawings(chosendrawingindex).FreeCars(reversecarloop + freecartotal).carx3 = refx1
                        Drawings(chosendrawingindex).FreeCars(reversecarloop + freecartotal).cary3 = y1
                        Drawings(chosendrawingindex).FreeCars(reversecarloop + freecartotal).carz3 = refy1
                        Drawings(chosendrawingindex).FreeCars(reversecarloop + freecartotal).phix = phix
                        ' Every car of the group gets the same code. For detached figures 12 and
                        ' 15 it is " 12 15". Split turns that into three items with an empty first
                        ' one, so its upper bound, 2, is the car count.
                        Drawings(chosendrawingindex).FreeCars(reversecarloop + freecartotal).code = carcodes
                        newtrackx = .Tracks(thistruckcount).track(trackcountnumber).x
                        newtracky = .Tracks(thistruckcount).track(trackcountnumber).y
                        newtrackz = .Tracks(thistruckcount).track(trackcountnumber).z
                    Next reversecarloop

                    ' Tells TrainStep to skip coupling on its next step, so the group just left
                    ' beside the train is not picked up again.
                    justcoupled = True
                    ' Relays the train from its possibly moved head before storing that head, so
                    ' the cars and TrackPosition agree.
                    CalcTrainCoords(chosendrawingindex, trackfoundpointnumber, 0, thistruckcount)
                    Drawings(chosendrawingindex).Trains(thistruckcount).TrackPosition = trackfoundpointnumber
                    ToolSetup.CommandStep = 0

                    ResetFlag = True
            End Select

        End With

    End Sub
    ''' <summary>
    ''' Toggles the turnout nearest the click between its two legs. For each switch's end3 and end4
    ''' object, the squared distance from the cursor to the object's first endpoint is taken, and
    ''' only values under CRScale/20 count. On a hit the direction alternates between 3 and 4, which
    ''' selects end3 or end4 as the open leg. The switches are then redrawn and both trains' paths
    ''' are rebuilt from their current heads.
    ''' </summary>
    Public Sub RunRailChangeSwitch(ByRef ResetFlag As Boolean)
        Dim disttotem As Single
        Dim mindist As Single
        Dim trialdist As Single
        Dim delt1x As Single
        Dim delt1y As Single
        Dim delt2x As Single
        Dim delt2y As Single
        Dim nearest As Integer
        Dim sizecheck, scratch As Single
        Dim totemx, totemy As Single
        Dim scratchobject As Integer
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.CommandStep = 1
                ToolSetup.Instruction = "1. Select the SWITCH to change"
                ToolSetup.GetFlag = 0
                ToolSetup.ToolName = "Runrail: Change Turnout"
            Case Else
                mindist = 999999
                sizecheck = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 20
                ' Switches start at index 1; index 0 is the empty slot left by ReDim in
                ' FindSwitches.
                For switchcount = 1 To UBound(Drawings(CurrentDrawingIndex).Switches)
                    For totemcount = 2 To 3
                        If totemcount = 2 Then
                            scratchobject = Drawings(CurrentDrawingIndex).Switches(switchcount).end4
                        Else
                            scratchobject = Drawings(CurrentDrawingIndex).Switches(switchcount).end3
                        End If
                        ' Rows whose kc is zero or negative are skipped, so they never attract the
                        ' click.
                        If Drawings(CurrentDrawingIndex).ObjectArray(scratchobject).kc > 0 Then
                            delt1x = CursorX - Drawings(CurrentDrawingIndex).ObjectArray(scratchobject).x1
                            delt1y = CursorY - Drawings(CurrentDrawingIndex).ObjectArray(scratchobject).y1
                            trialdist = delt1x * delt1x + delt1y * delt1y
                            totemx = Drawings(CurrentDrawingIndex).ObjectArray(scratchobject).x1
                            totemy = Drawings(CurrentDrawingIndex).ObjectArray(scratchobject).y1
                            delt2x = CursorX - totemx
                            delt2y = CursorY - totemy
                            disttotem = delt2x * delt2x + delt2y * delt2y
                            If trialdist > disttotem Then
                                scratch = disttotem
                            Else
                                scratch = trialdist
                            End If
                            If scratch < mindist And scratch < sizecheck Then
                                mindist = scratch
                                nearest = switchcount
                            End If
                        End If
                    Next totemcount
                Next switchcount
                If nearest > 0 Then
                    ' Any direction other than 4 becomes 4, and 4 becomes 3.
                    If Drawings(CurrentDrawingIndex).Switches(nearest).direction = 4 Then Drawings(CurrentDrawingIndex).Switches(nearest).direction = 3 _
                    Else Drawings(CurrentDrawingIndex).Switches(nearest).direction = 4
                    DrawSwitches()
                    ' Paths are rebuilt with makenewpath False, so each placed train keeps its
                    ' place and its cars follow the new route past the turnout.
                    GetNewTrainPaths(CurrentDrawingIndex, False)
                    ResetFlag = True
                Else
                    Beep()
                    ToolSetup.Instruction = "No Switch found. Try again."
                    TotalRefresh()
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Copies only the six end coordinates; objectrow and objecttype in TheEnds keep their previous
    ''' values.
    ''' </summary>
    Private Sub CopyPathObject(ByVal TheObject As ObjectType, ByRef TheEnds As pathtype)
        TheEnds.x1 = TheObject.x1
        TheEnds.x2 = TheObject.x2
        TheEnds.y1 = TheObject.y1
        TheEnds.y2 = TheObject.y2
        TheEnds.z1 = TheObject.z1
        TheEnds.z2 = TheObject.z2
    End Sub
    ''' <summary>
    ''' Sets yescommon True only when the last object in pathobjects shares an endpoint with both
    ''' the switch's end3 object and its end4 object. Endpoints count as shared when the summed
    ''' absolute x and y differences are under 0.00001, and all four end pairings are tried for each
    ''' leg. setswitchcondition uses this for switches whose end1 is 0, to tell that the path
    ''' arrived on the track both legs meet.
    ''' </summary>
    Private Sub checkswitchends(ByRef yescommon As Boolean, ByVal numberswitch As Integer, ByVal checkbaserow As Integer)
        Dim thisend As Single
        Dim checkend3row, checkend4row As Integer
        checkend3row = Drawings(CurrentDrawingIndex).Switches(numberswitch).end3
        checkend4row = Drawings(CurrentDrawingIndex).Switches(numberswitch).end4
        yescommon = False
        checkbaserow = pathobjects(UBound(pathobjects)).objectrow
        thisend = Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).x1 - Drawings(CurrentDrawingIndex).ObjectArray(checkend3row).x1) _
        + Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).y1 - Drawings(CurrentDrawingIndex).ObjectArray(checkend3row).y1)
        If thisend < 0.00001 Then
            yescommon = True
        Else
            thisend = Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).x2 - Drawings(CurrentDrawingIndex).ObjectArray(checkend3row).x1) _
            + Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).y2 - Drawings(CurrentDrawingIndex).ObjectArray(checkend3row).y1)
            If thisend < 0.00001 Then
                yescommon = True
            Else
                thisend = Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).x1 - Drawings(CurrentDrawingIndex).ObjectArray(checkend3row).x2) _
                + Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).y1 - Drawings(CurrentDrawingIndex).ObjectArray(checkend3row).y2)
                If thisend < 0.00001 Then
                    yescommon = True
                Else
                    thisend = Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).x2 - Drawings(CurrentDrawingIndex).ObjectArray(checkend3row).x2) _
                    + Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).y2 - Drawings(CurrentDrawingIndex).ObjectArray(checkend3row).y2)
                    If thisend < 0.00001 Then
                        yescommon = True
                    End If
                End If
            End If
        End If
        ' The end4 test runs only after end3 matched. yescommon is reset first, so the final value
        ' needs both legs.
        If yescommon Then
            thisend = Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).x1 - Drawings(CurrentDrawingIndex).ObjectArray(checkend4row).x1) _
               + Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).y1 - Drawings(CurrentDrawingIndex).ObjectArray(checkend4row).y1)
            yescommon = False
            If thisend < 0.00001 Then
                yescommon = True
            Else
                thisend = Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).x2 - Drawings(CurrentDrawingIndex).ObjectArray(checkend4row).x1) _
                + Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).y2 - Drawings(CurrentDrawingIndex).ObjectArray(checkend4row).y1)
                If thisend < 0.00001 Then
                    yescommon = True
                Else
                    thisend = Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).x1 - Drawings(CurrentDrawingIndex).ObjectArray(checkend4row).x2) _
                    + Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).y1 - Drawings(CurrentDrawingIndex).ObjectArray(checkend4row).y2)
                    If thisend < 0.00001 Then
                        yescommon = True
                    Else
                        thisend = Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).x2 - Drawings(CurrentDrawingIndex).ObjectArray(checkend4row).x2) _
                        + Abs(Drawings(CurrentDrawingIndex).ObjectArray(checkbaserow).y2 - Drawings(CurrentDrawingIndex).ObjectArray(checkend4row).y2)
                        If thisend < 0.00001 Then
                            yescommon = True
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reports how FindPath should treat a candidate object. The result is 1 when the object
    ''' belongs to no switch or is a switch's end1. Otherwise it is the value from
    ''' setswitchcondition for the leg selected by the switch's direction. Only the first switch
    ''' that lists the object is consulted.
    ''' </summary>
    Private Sub CheckForSwitch(ByVal thistestobject As Integer, ByRef switchcondition As Integer)
        switchcondition = 1
        For chkend = 1 To UBound(Drawings(CurrentDrawingIndex).Switches)
            If thistestobject = Drawings(CurrentDrawingIndex).Switches(chkend).end1 _
            Or thistestobject = Drawings(CurrentDrawingIndex).Switches(chkend).end3 Or thistestobject = Drawings(CurrentDrawingIndex).Switches(chkend).end4 Then
                If thistestobject = Drawings(CurrentDrawingIndex).Switches(chkend).end1 Then
                    switchcondition = 1
                Else
                    If Drawings(CurrentDrawingIndex).Switches(chkend).direction = 3 Then
                        setswitchcondition(thistestobject, chkend, Drawings(CurrentDrawingIndex).Switches(chkend).end3, switchcondition)
                    Else
                        setswitchcondition(thistestobject, chkend, Drawings(CurrentDrawingIndex).Switches(chkend).end4, switchcondition)
                    End If
                End If
                Exit Sub
            End If
        Next chkend
    End Sub
    ''' <summary>
    ''' Returns 1 when the candidate is the open leg, so FindPath follows it. For the closed leg it
    ''' returns 0, which makes FindPath skip the candidate, when the last path object is the
    ''' switch's end1, its open leg, or (for end1 0) an object touching both legs. Otherwise it
    ''' returns 2, which makes FindPath add the closed leg as the last object in that direction.
    ''' </summary>
    Private Sub setswitchcondition(ByVal thistestobject As Integer, ByVal numberswitch As Integer, ByVal thisswitchside As Integer, ByRef switchcondition As Integer)
        Dim yescommontrack As Boolean
        If thistestobject = thisswitchside Then
            switchcondition = 1
        Else
            ' end1 of 0 marks a switch recorded by FindSwitches from geometry, so the common track
            ' is recognised by shared endpoints rather than by row number.
            If Drawings(CurrentDrawingIndex).Switches(numberswitch).end1 = 0 Then
                checkswitchends(yescommontrack, numberswitch, thistestobject)
                If yescommontrack Then
                    switchcondition = 0
                Else
                    switchcondition = 2
                End If
            Else
                ' The path came along end1, so the closed leg is a neighbour to be skipped, not
                ' entered.
                If pathobjects(UBound(pathobjects)).objectrow = Drawings(CurrentDrawingIndex).Switches(numberswitch).end1 Then
                    switchcondition = 0
                Else
                    If Drawings(CurrentDrawingIndex).Switches(numberswitch).direction = 3 Then
                        If pathobjects(UBound(pathobjects)).objectrow = Drawings(CurrentDrawingIndex).Switches(numberswitch).end3 Then
                            switchcondition = 0
                        Else
                            switchcondition = 2
                        End If
                    Else
                        If pathobjects(UBound(pathobjects)).objectrow = Drawings(CurrentDrawingIndex).Switches(numberswitch).end4 Then
                            switchcondition = 0
                        Else
                            switchcondition = 2
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds a train's track point list by chaining touching track objects, starting from the
    ''' object found at the given point. It follows the path forward until it ends or reaches an
    ''' object already used. If it ended, it goes back to the first object and follows the other
    ''' direction, then reorders the points into one run from the far reverse end to the forward
    ''' end. The train's head is set to the point nearest the starting reference and its cars are
    ''' laid out. TrackEndCondition records 1 for a closed loop or 2 for a path with two ends.
    ''' </summary>
    Private Sub FindPath(ByVal drawingindex As Integer, ByVal thisFindMouseDownX As Single, ByVal thisFindMouseDownY As Single, _
                         ByVal ThisTrainIndex As Integer, ByVal makenewpath As Boolean)
        Dim pathstorerow, lastpathrow, lastfoundnumber, startposition As Integer
        Dim pathok, flagmatch, reversecount, pathreverse As Integer
        Dim lastK As Single
        Dim loopflag As Boolean
        Dim lastswitchpositiong, lastswitchfixed As Integer
        Dim trackpoints(0) As point3d
        globals.NoFindRow = 0
        Dim masterMouseDownX, masterMouseDownY As Single
        ' FindObject works on the global mouse-down position, so the requested point is put there
        ' for the search and the stored values are restored straight after.
        masterMouseDownX = FindMouseDownX : masterMouseDownY = FindMouseDownY
        FindMouseDownX = thisFindMouseDownX
        FindMouseDownY = thisFindMouseDownY
        FindObject(6, 1, exitflag)
        FindMouseDownX = masterMouseDownX : FindMouseDownY = masterMouseDownY
        ' exitflag set by FindObject means no object was found at the point; nothing is changed.
        If exitflag Then Exit Sub
        Dim oldtrackposition, controlcounter, newtrackclod As Integer
        Dim savestarttimer As Integer
        Dim TempTimer As Single
        Dim trackx1, tracky1, trackstepx, trackstepy As Single
        Dim trackdirectionx, trackdirectiony As Single
        Dim trackdistance, mindistance As Single
        Dim currentB, currentC, seventy7 As Single
        Dim trackclod, nearestposition, objectfoundrow, savefoundrow As Integer
        oldtrackposition = Drawings(drawingindex).Trains(ThisTrainIndex).TrackPosition
        TempTimer = VB.Timer + 0.5
        ' The train timer is switched off while the path is rebuilt, so TrainStep does not run
        ' against a half-built track. savestarttimer restarts it at the end.
        If FormMain.Timer1.Enabled Then
            FormMain.Timer1.Enabled = False : savestarttimer = 1
        End If
        Cursor.Current = Cursors.WaitCursor
        ToolSetup.Instruction = "Please wait, CALCULATING the path..."
        SetScale(m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, Drawings(drawingindex).DrawScreen.CornerX, Drawings(drawingindex).DrawScreen.CornerY, Drawings(drawingindex).DrawScreen.CRScale)

        ' Three copies of the start row are kept. objectfoundrow feeds the first CalcPathObject,
        ' savefoundrow is the row being extended, and lastfoundnumber lets the reverse pass
        ' restart from the first object.
        objectfoundrow = FoundObjectRow
        savefoundrow = FoundObjectRow
        lastfoundnumber = FoundObjectRow
        pathreverse = 0

        ' pathobjects is emptied, so its last element and the loop check below refer only to this
        ' path.
        ReDim pathobjects(0)
        Dim tolerance As Single = Talrarel.toleranceRunrail
        Dim pathtotem, endobject, startobject As pathtype
        ' pathtotem holds the ends of the object being extended; endobject keeps the first
        ' object's ends for the reverse pass.
        CopyPathObject(Drawings(drawingindex).ObjectArray(FoundObjectRow), pathtotem)
        endobject = pathtotem
        If makenewpath Then
            ' A new path overwrites the train's track from position 1. The click becomes the
            ' reference point for choosing the head afterwards.
            ReDim Preserve TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(1)
            oldtrackposition = 1
            trackx1 = thisFindMouseDownX : tracky1 = thisFindMouseDownY : startposition = 1
        Else
            ' When continuing, the reference point is the train's current head, so after
            ' rebuilding the head lands on the nearest new point.
            oldtrackposition = Drawings(drawingindex).Trains(ThisTrainIndex).TrackPosition
            If oldtrackposition < 1 Then oldtrackposition = 1
            trackx1 = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(oldtrackposition).x
            tracky1 = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(oldtrackposition).y
            startposition = oldtrackposition
            ' This reads the point after oldtrackposition. When the head is on the last point,
            ' the step is taken from the point before it.
            If oldtrackposition >= UBound(TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track) Then oldtrackposition -= 1
            trackstepx = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(oldtrackposition + 1).x - TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(oldtrackposition).x
            trackstepy = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(oldtrackposition + 1).y - TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(oldtrackposition).y

            ' Direction of the clicked object at the head. For kc 2 it is the vector from (x3,y3)
            ' to the head, rotated a quarter turn; for any other kc it is end 2 to end 1.
            Select Case Drawings(drawingindex).ObjectArray(FoundObjectRow).kc
                Case 2
                    trackdirectiony = -(Drawings(drawingindex).ObjectArray(FoundObjectRow).x3 - trackx1)
                    trackdirectionx = Drawings(drawingindex).ObjectArray(FoundObjectRow).y3 - tracky1
                Case Else
                    trackdirectionx = pathtotem.x1 - pathtotem.x2
                    trackdirectiony = pathtotem.y1 - pathtotem.y2
            End Select

            ' If either sign differs from the old track's step at the head, the object's ends are
            ' swapped. New points then keep running the way the old ones did, and the cars keep
            ' their side of the head.
            If Not Sign(trackdirectionx) = Sign(trackstepx) Or Not Sign(trackdirectiony) = Sign(trackstepy) Then
                TOMSWAP(pathtotem.x1, pathtotem.x2)
                TOMSWAP(pathtotem.y1, pathtotem.y2)
                TOMSWAP(pathtotem.z1, pathtotem.z2)
                endobject = pathtotem
            End If

            ' New points overwrite the track from position 1. The old head survives only as the
            ' reference point in trackx1 and tracky1.
            oldtrackposition = 1
        End If
' Each pass appends pathtotem's object to pathobjects and generates its points from
' oldtrackposition on. CalcPathObject advances oldtrackposition past the last point written.
NewPath:
        startobject = pathtotem
        CalcPathObject(oldtrackposition, objectfoundrow, pathreverse, pathtotem, ThisTrainIndex)
' Scan entry used both after each new object and when the reverse pass starts.
Jump11:
        pathstorerow = savefoundrow
        If pathok = 2 Then GoTo Jump3
        objectfoundrow = 0
        loopflag = False

        ' Rows below 10 are never treated as track.
        For tempx = 10 To UBound(Drawings(drawingindex).ObjectArray)
            If Drawings(drawingindex).ObjectArray(tempx).kc > 0 And Drawings(drawingindex).ObjectArray(tempx).kc < 4 And Drawings(drawingindex).ObjectArray(tempx).kc > 0 Then
                If Drawings(drawingindex).LayerArray(Drawings(drawingindex).ObjectArray(tempx).layer).Visible = 1 Then
                    If tempx <> savefoundrow Then
                        trackclod = 0
                        ' Touching test on pathtotem's leaving end (x1,y1). trackclod is 1 when
                        ' the candidate's end 1 is within tolerance and 2 when its end 2 is. The
                        ' end 2 test runs second, so it wins when both match.
                        If Abs(pathtotem.x1 - Drawings(drawingindex).ObjectArray(tempx).x1) + Abs(pathtotem.y1 - Drawings(drawingindex).ObjectArray(tempx).y1) < tolerance Then trackclod = 1
                        If Abs(pathtotem.x1 - Drawings(drawingindex).ObjectArray(tempx).x2) + Abs(pathtotem.y1 - Drawings(drawingindex).ObjectArray(tempx).y2) < tolerance Then trackclod = 2

                        If trackclod > 0 Then
                            ' flagmatch 1 follows the candidate and 2 adds it and ends this
                            ' direction. Any other value falls through, so the candidate is
                            ' skipped.
                            CheckForSwitch(tempx, flagmatch)
                            Select Case flagmatch
                                Case 1
                                    ' The candidate is already in the path, so the track has
                                    ' closed on itself. pathok 1 marks a loop, and the position is
                                    ' stepped back past the spare slot.
                                    For newtrackclod = 1 To UBound(pathobjects)
                                        If pathobjects(newtrackclod).objectrow = tempx Then
                                            pathok = 1
                                            oldtrackposition -= 1
                                            If oldtrackposition < 1 Then oldtrackposition = 1
                                            GoTo Jump3
                                        End If
                                    Next newtrackclod
                                    CopyPathObject(Drawings(drawingindex).ObjectArray(tempx), pathtotem)
                                    ' The candidate touches with its end 1, so its ends are
                                    ' swapped to make end 2 the entry end, the order
                                    ' CalcPathObject expects.
                                    If trackclod = 1 Then
                                        TOMSWAP(pathtotem.x1, pathtotem.x2)
                                        TOMSWAP(pathtotem.y1, pathtotem.y2)
                                        TOMSWAP(pathtotem.z1, pathtotem.z2)
                                    End If
                                    savefoundrow = tempx
                                    lastpathrow = tempx
                                    objectfoundrow = tempx
                                    ' loopflag sends control back to NewPath to generate this
                                    ' object and look for the next one.
                                    loopflag = True
                                    GoTo Jump4
                                ' Closed turnout leg: its points are generated, then the search in
                                ' this direction stops because loopflag stays False.
                                Case 2
                                    savefoundrow = tempx
                                    CopyPathObject(Drawings(drawingindex).ObjectArray(tempx), pathtotem)
                                    If trackclod = 1 Then
                                        TOMSWAP(pathtotem.x1, pathtotem.x2)
                                        TOMSWAP(pathtotem.y1, pathtotem.y2)
                                        TOMSWAP(pathtotem.z1, pathtotem.z2)
                                    End If
                                    CalcPathObject(oldtrackposition, savefoundrow, pathreverse, pathtotem, ThisTrainIndex)
                                    GoTo Jump4
                            End Select
                            ' Skipped candidate: restores the row and ends being extended, so
                            ' later rows are tested against the same leaving end.
                            savefoundrow = pathstorerow
                            pathtotem = startobject
                        End If
                    End If
                End If
            End If
        Next tempx
Jump4:
        If loopflag Then GoTo NewPath
        ' The forward direction ended and this is the first time. The search restarts from the
        ' first object's other end (endobject with ends swapped), with pathreverse 1 so that
        ' CalcPathObject measures spacing from point 1.
        If lastK = 0 And pathok = 0 Then
            lastK = 1
            pathtotem = endobject
            TOMSWAP(pathtotem.x1, pathtotem.x2)
            TOMSWAP(pathtotem.y1, pathtotem.y2)
            TOMSWAP(pathtotem.z1, pathtotem.z2)
            savefoundrow = lastfoundnumber
            ' Last point written in the forward pass. The forward points are 1 to
            ' lastswitchpositiong, and lastswitchfixed marks the last forward object for the end
            ' swap below.
            lastswitchpositiong = oldtrackposition - 1
            lastswitchfixed = UBound(pathobjects)
            currentB = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).x
            currentC = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).y
            seventy7 = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).z
            ' That point's coordinates are saved in currentB, currentC and seventy7 and set to 0
            ' for the reverse pass; they are written back before the reorder.
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).x = 0
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).y = 0
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).z = 0
            pathreverse = 1
            GoTo Jump11
        End If
        If UBound(pathobjects) = 1 Then
            If Drawings(drawingindex).ObjectArray(pathobjects(1).objectrow).kc = 2 Then
                ' A single kc 2 object whose angles run from about 0 to a full turn closes on
                ' itself, so it is marked as a loop like any other closed path.
                If Drawings(drawingindex).ObjectArray(pathobjects(1).objectrow).betapc < 0.01 And Drawings(drawingindex).ObjectArray(pathobjects(1).objectrow).betapt = 2 * PI32 Then
                    pathok = 1
                    oldtrackposition -= 1
                    ReDim Preserve TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(oldtrackposition)
                    GoTo Jump3
                End If
            End If
        End If
        ' Reaching here means both directions ended, so the track has two dead ends.
        pathok = 2
        TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).x = currentB
        TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).y = currentC
        TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(lastswitchpositiong).z = seventy7
        ' trackpoints is a snapshot of every point, so the track array can be rewritten in place.
        ReDim trackpoints(oldtrackposition + 1)
        For controlcounter = 1 To oldtrackposition
            trackpoints(controlcounter).x = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter).x
            trackpoints(controlcounter).y = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter).y
            trackpoints(controlcounter).z = TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter).z
        Next controlcounter
        ' Points written by the reverse pass. Example: forward points 1 to 100 and reverse points
        ' 101 to 130 leave oldtrackposition at 131, so reversecount is 30. New points 1 to 30 are
        ' old 130 down to 101, and new 31 to 130 are old 1 to 100.
        reversecount = oldtrackposition - lastswitchpositiong - 1
        For controlcounter = 1 To reversecount
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter).x = trackpoints(oldtrackposition - controlcounter).x
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter).y = trackpoints(oldtrackposition - controlcounter).y
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter).z = trackpoints(oldtrackposition - controlcounter).z
        Next controlcounter
        For controlcounter = 1 To lastswitchpositiong
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter + reversecount).x = trackpoints(controlcounter).x
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter + reversecount).y = trackpoints(controlcounter).y
            TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter + reversecount).z = trackpoints(controlcounter).z
        Next controlcounter
        ' Objects from lastswitchfixed on have their ends flipped to match the final point order.
        For newtrackclod = lastswitchfixed To UBound(pathobjects)
            TOMSWAP(pathobjects(newtrackclod).x1, pathobjects(newtrackclod).x2)
            TOMSWAP(pathobjects(newtrackclod).y1, pathobjects(newtrackclod).y2)
            TOMSWAP(pathobjects(newtrackclod).z1, pathobjects(newtrackclod).z2)
        Next newtrackclod
        trackpoints = Nothing
' Final step for every outcome: pause one second while still handling window messages, then trim
' the track and choose the head.
Jump3:
        TempTimer = VB.Timer + 1
        While VB.Timer < TempTimer
            Application.DoEvents()
        End While
        ' Drops the spare slot that the last cpoinc call added, leaving oldtrackposition - 1
        ' points.
        ReDim Preserve TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(oldtrackposition - 1)
        mindistance = 999999
        ' The head is the generated point nearest the reference point (the click or the old head).
        ' When none is found it falls back to 1.
        For controlcounter = 1 To UBound(TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track)
            trackdirectionx = trackx1 - TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter).x
            trackdirectiony = tracky1 - TrackDrawings(drawingindex).Tracks(ThisTrainIndex).track(controlcounter).y
            trackdistance = Sqrt(trackdirectionx * trackdirectionx + trackdirectiony * trackdirectiony)
            If trackdistance < mindistance Then
                mindistance = trackdistance
                nearestposition = controlcounter
            End If
        Next controlcounter
        If nearestposition > 0 Then oldtrackposition = nearestposition Else oldtrackposition = 1
        Drawings(drawingindex).Trains(ThisTrainIndex).TrackPosition = oldtrackposition
        CalcTrainCoords(drawingindex, Drawings(drawingindex).Trains(ThisTrainIndex).TrackPosition, 0, ThisTrainIndex)
        ' CarStep wraps unless the condition is 2. TrainStep wraps on 1 and bounces on 2.
        Drawings(drawingindex).Trains(ThisTrainIndex).TrackEndCondition = pathok
        ' Restarts the timer only if it was running when the search began.
        If savestarttimer > 0 Then FormMain.Timer1.Enabled = True
        If UBound(pathobjects) = 0 Then ToolSetup.Instruction = "Path not Determined, try again"
        TotalRefresh()
    End Sub
    ''' <summary>
    ''' Returns with foundlastobject True when the candidate row is the first object. Otherwise it
    ''' records the row and makes TheEnds' start the candidate's end that does not touch TheEnds'
    ''' end 2 (within 0.01 in x and in y), then sets foundnewflag to 1.
    ''' </summary>
    Private Sub SortPathEnds2(ByVal DrawingIndex As Integer, ByRef TheEnds As pathtype, ByRef thispathfoundrow As Integer, _
                            ByVal foundrownumber As Integer, ByVal lastfoundnumber As Integer, _
                            ByRef foundlastobject As Boolean, ByRef foundnewflag As Integer)
        Dim tolerance As Single = 0.01
        ' Control routine purpose
        'Once the common end of two objects is found, determine the actual end
        'of the object and change it to the completely connected end.
        With Drawings(DrawingIndex)
            If lastfoundnumber = foundrownumber Then
                foundlastobject = True : Exit Sub
            End If
            thispathfoundrow = foundrownumber
            With .ObjectArray(thispathfoundrow)
                'check whether the starting point (end1) coincides with the path starting
                'point (x1,y1)
                If Abs(TheEnds.x2 - .x1) < tolerance And Abs(TheEnds.y2 - .y1) < tolerance Then
                    'it coincides so make the new beginning of the path the
                    'other end (end2) of this object
                    TheEnds.x1 = .x2
                    TheEnds.y1 = .y2
                    TheEnds.z1 = .z2
                Else
                    TheEnds.x1 = .x1
                    TheEnds.y1 = .y1
                    TheEnds.z1 = .z1
                End If
            End With
            foundnewflag = 1
        End With

    End Sub
    ''' <summary>
    ''' If TheEnds' end 2 lies on the test point within 0.01 in both x and y, the switch's end3 row
    ''' becomes the next object through SortPathEnds2. Otherwise the current object's points are
    ''' generated with CalcPathObject and foundnewflag is cleared.
    ''' </summary>
    Private Sub SortPathEnds(ByVal TestEndX As Single, ByVal TestEndY As Single, ByVal DrawingIndex As Integer, _
                           ByVal ThisTrainIndex As Integer, ByVal ThisTrackPosition As Integer, ByRef TheEnds As pathtype, _
                           ByRef thispathfoundrow As Integer, ByRef foundrownumber As Integer, _
                           ByVal lastfoundnumber As Integer, ByVal numberswitch As Integer, ByRef foundlastobject As Boolean, _
                           ByRef foundnewflag As Integer, ByRef pathreverse As Integer)
        Dim tolerance As Single = 0.01

        'Find the end of the path object and its coordinates
        'The new found object must coincide with the last end
        With TheEnds
            If Abs(.x2 - TestEndX) < tolerance And Abs(.y2 - TestEndY) < tolerance Then
                foundrownumber = Drawings(CurrentDrawingIndex).Switches(numberswitch).end3
                SortPathEnds2(DrawingIndex, TheEnds, thispathfoundrow, foundrownumber, lastfoundnumber, foundlastobject, foundnewflag)
            Else
                CalcPathObject(ThisTrackPosition, thispathfoundrow, pathreverse, TheEnds, ThisTrainIndex)
                foundnewflag = 0
            End If
        End With
    End Sub
    ''' <summary>
    ''' Appends the object to pathobjects and writes its track points into the train's track from
    ''' ThisTrackPosition on. The points are spaced calclength apart and run from theends end 2
    ''' toward end 1. Each point goes through cpoinc, which marks it on screen, advances
    ''' ThisTrackPosition and grows the array by one, so one spare slot always follows the last
    ''' point. When the previous point exists, the first point is placed calclength minus that
    ''' point's distance from end 2, keeping the spacing even across joins. With pathreverse 1 that
    ''' distance is measured from point 1, and pathreverse is cleared.
    ''' </summary>
    Public Sub CalcPathObject(ByRef ThisTrackPosition As Integer, ByVal TheObjectNumber As Integer, ByRef pathreverse As Integer, _
                                ByVal theends As pathtype, ByVal ThisTrainIndex As Integer)
        If onerrflag Then On Error Resume Next
        Dim BetaDif, r, c As Single
        Dim k, p1 As Integer
        Dim p2 As Single
        Dim difx, dify As Single
        Dim tempx, tempy As Single
        Dim stepdirection As Single
        Dim useelevation, slavegain, basetrackx, pathsteps As Single
        Dim throwbackx As Single
        Dim rscalemax As Single
        Dim currententryposition, nextarc As Single
        Dim spiralposition As Single
        Dim ridgecheck As Single

        ' Row 0 means no object; nothing is appended or generated.
        If TheObjectNumber > 0 Then
            p1 = UBound(pathobjects) + 1
            ReDim Preserve pathobjects(p1)
            pathobjects(p1).x1 = theends.x1
            pathobjects(p1).y1 = theends.y1
            pathobjects(p1).z1 = theends.z1
            pathobjects(p1).x2 = theends.x2
            pathobjects(p1).y2 = theends.y2
            pathobjects(p1).z2 = theends.z2
            pathobjects(p1).objecttype = Drawings(CurrentDrawingIndex).ObjectArray(TheObjectNumber).kc
            pathobjects(p1).objectrow = TheObjectNumber
            Select Case Drawings(CurrentDrawingIndex).ObjectArray(TheObjectNumber).kc
                Case 1 'linear
                    useelevation = CheckZero(theends.x2 - theends.x1)
                    slavegain = CheckZero(theends.y2 - theends.y1)
                    pathsteps = CheckZero(theends.z2 - theends.z1)
                    basetrackx = Sqrt(useelevation * useelevation + slavegain * slavegain)
                    ' Slope of the line, clamped to plus or minus 30000 so near-vertical lines
                    ' give finite values; dify is the intercept through end 2.
                    difx = CheckZero(slavegain / useelevation)
                    If difx > 30000 Then difx = 30000
                    If difx < -30000 Then difx = -30000
                    dify = theends.y2 - difx * theends.x2
                    ' Steep lines are stepped along y and shallow ones along x, so the loop
                    ' advances along the longer axis.
                    If difx > 1 Or difx < -1 Then
                        If theends.y2 < theends.y1 Then k = 1 Else k = -1
                        ' Step in y that moves calclength along the line, signed toward end 1. For
                        ' end 2 at (0,0), end 1 at (3,4) and calclength 1, k is 1 and the step is
                        ' 0.8, with x following at 0.6 per step. c makes z run linearly from z2 at
                        ' end 2 to z1 at end 1.
                        rscalemax = calclength * Abs(slavegain / basetrackx) * k
                        c = pathsteps / slavegain * k
                        If pathreverse = 0 Then
                            ' A previous point with positive y counts as existing, and its
                            ' leftover spacing shifts the first y by r.
                            If TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).y > 0 Then ' added track 
                                p2 = CheckZero(theends.x2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).x)
                                BetaDif = CheckZero(theends.y2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).y)
                                r = calclength - Sqrt(BetaDif * BetaDif + p2 * p2)
                                tempy = theends.y2 + k * r
                            Else
                                tempy = theends.y2
                            End If

                        Else
                            ' First object of a reverse pass: it starts one step beyond point 1 of
                            ' the track, where the forward pass began.
                            tempy = TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(1).y + rscalemax
                            pathreverse = 0
                        End If
                        For throwbackx = tempy To theends.y1 Step rscalemax
                            TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).x = CheckZero((throwbackx - dify) / difx)
                            TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).y = CheckZero(throwbackx)
                            TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).z = theends.z2 + Abs(theends.y2 - throwbackx) * c + ridgecheck
                            cpoinc(ThisTrackPosition, ThisTrainIndex)
                        Next throwbackx
                    Else
                        If theends.x2 > theends.x1 Then k = -1 Else k = 1
                        rscalemax = calclength * Abs(useelevation / basetrackx) * k
                        c = pathsteps / useelevation * k
                        If pathreverse = 0 Then
                            If TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).x > 0 Then ' added track 
                                p2 = CheckZero(theends.x2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).x)
                                BetaDif = CheckZero(theends.y2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).y)
                                r = calclength - Sqrt(BetaDif * BetaDif + p2 * p2)
                                ' A previous point farther than calclength from end 2 gives a
                                ' negative remainder. It is clamped, so the first point is end 2
                                ' itself.
                                If r < 0 Then r = 0
                                tempx = theends.x2 + k * r
                            Else
                                tempx = theends.x2
                            End If

                        Else
                            tempx = TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(1).x + rscalemax
                            pathreverse = 0
                        End If
                        For throwbackx = tempx To theends.x1 Step rscalemax
                            TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).y = CheckZero(difx * throwbackx + dify)
                            TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).x = CheckZero(throwbackx)
                            TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).z = theends.z2 + Abs(theends.x2 - throwbackx) * c + ridgecheck
                            cpoinc(ThisTrackPosition, ThisTrainIndex)
                        Next throwbackx
                    End If
                    Exit Sub
                Case 2 'circular
                    o = Drawings(CurrentDrawingIndex).ObjectArray(TheObjectNumber)
                    ' A full circle is walked once, from angle 0 to a full turn in the positive
                    ' sense.
                    If o.betapc = 0 And o.betapt = 2 * PI32 Then
                        currententryposition = o.betapc
                        nextarc = o.betapt
                        k = 1
                    Else
                        c = theends.x2 - o.x2
                        r = theends.y2 - o.y2
                        currententryposition = c * c + r * r
                        c = theends.x2 - o.x1
                        r = theends.y2 - o.y1
                        BetaDif = c * c + r * r
                        ' The walk starts from the arc end nearer to theends end 2. Near (x1,y1)
                        ' the angle falls from betapc to betapt; otherwise it rises from betapt to
                        ' betapc. A full turn is added where needed so the loop runs in the
                        ' direction of its step.
                        If BetaDif < currententryposition Then
                            currententryposition = o.betapc
                            nextarc = o.betapt
                            k = -1
                            If currententryposition < nextarc Then currententryposition = currententryposition + 2 * PI32
                        Else
                            currententryposition = o.betapt
                            nextarc = o.betapc
                            k = 1
                            If currententryposition > nextarc Then nextarc = nextarc + 2 * PI32
                        End If
                    End If
                    slavegain = currententryposition
                    If pathreverse = 0 Then
                        If TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).x > 0 Then ' added track 
                            throwbackx = calclength - Sqrt((theends.x2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).x) ^ 2 _
                            + (theends.y2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).y) ^ 2)
                            ' The leftover spacing is turned into an angle, asin(length / radius),
                            ' written with Atan. The ratio is held within plus or minus 0.999 so
                            ' the square root stays real.
                            useelevation = throwbackx / o.radius
                            If useelevation > 1 Then useelevation = 0.999
                            If useelevation < -1 Then useelevation = -0.999
                            useelevation = Math.Atan(useelevation / Sqrt(-useelevation * useelevation + 1))
                            currententryposition = currententryposition + k * useelevation
                        End If
                    Else
                        throwbackx = calclength - Sqrt((theends.x2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(1).x) ^ 2 _
                        + (theends.y2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(1).y) ^ 2)
                        useelevation = throwbackx / o.radius
                        If useelevation > 1 Then useelevation = 0.999
                        If useelevation < -1 Then useelevation = -0.999
                        useelevation = Math.Atan(useelevation / Sqrt(-useelevation * useelevation + 1))
                        currententryposition = currententryposition + k * useelevation
                        pathreverse = 0
                    End If
                    ' The angular step is asin(calclength / radius), signed by k. For radius 10
                    ' and calclength 1 that is about 0.1002 radians, roughly 63 points around a
                    ' full circle. If calclength exceeds the radius, the whole span is one step.
                    If calclength / o.radius > 1 Then r = nextarc - currententryposition Else r = k * Asin(calclength / o.radius)
                    stepdirection = CheckZero(theends.z2 - theends.z1)
                    If o.betapt > o.betapc Then c = 2 * PI32 - o.betapt + o.betapc Else c = o.betapc - o.betapt
                    basetrackx = o.radius * PI * Abs(c)
                    useelevation = stepdirection / basetrackx
                    ' z changes in proportion to the angle turned from the entry angle held in
                    ' slavegain.
                    For BetaDif = currententryposition To nextarc Step r
                        TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).x = CheckZero(o.radius * Cos(BetaDif) + o.x3)
                        TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).y = CheckZero(o.radius * Sin(BetaDif) + o.y3)
                        TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).z = theends.z2 + k * o.radius * PI * (slavegain - BetaDif) * useelevation + ridgecheck
                        cpoinc(ThisTrackPosition, ThisTrainIndex)
                    Next BetaDif
                    Exit Sub
                Case 3 'spiral
                    o = Drawings(CurrentDrawingIndex).ObjectArray(TheObjectNumber)
                    ' The squared distances from theends end 2 to the spiral's two ends decide
                    ' which way the spiral parameter runs.
                    r = theends.x2 - o.x2
                    c = theends.y2 - o.y2
                    BetaDif = r * r + c * c
                    r = theends.x2 - o.x1
                    c = theends.y2 - o.y1
                    currententryposition = r * r + c * c
                    If pathreverse = 0 Then
                        If TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).x > 0 Then ' added track 
                            throwbackx = calclength - Sqrt((theends.x2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).x) ^ 2 _
                            + (theends.y2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition - 1).y) ^ 2)
                        End If
                    Else
                        throwbackx = calclength - Sqrt((theends.x2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(1).x) ^ 2 _
                        + (theends.y2 - TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(1).y) ^ 2)
                        pathreverse = 0
                    End If
                    ' Entering nearer (x2,y2), the parameter rises from the leftover spacing to
                    ' o.x3 in steps of calclength. Entering nearer (x1,y1), it falls from o.x3
                    ' minus the leftover to 0. When no previous point is found, the leftover stays
                    ' 0.
                    If currententryposition > BetaDif Then
                        slavegain = throwbackx : nextarc = o.x3 : pathsteps = calclength
                    Else
                        slavegain = o.x3 - throwbackx : nextarc = 0 : pathsteps = -calclength
                    End If

                    ' z runs linearly from o.z2 at parameter 0 to o.z1 at parameter o.x3.
                    basetrackx = (o.z1 - o.z2) / Abs(o.x3)
                    For throwbackx = slavegain To nextarc Step pathsteps
                        ' The parameter goes through a square law, o.y3 times (t / o.x3) squared,
                        ' before CalcSpiralPoint turns it into x and y.
                        spiralposition = o.y3 * (throwbackx * throwbackx / (o.x3 * o.x3))
                        CalcSpiralPoint(o.x2, o.y2, o.x3, o.y3, o.z3, spiralposition, difx, dify)
                        TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).x = CheckZero(difx)
                        TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).y = CheckZero(dify)
                        TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).z = o.z2 + Abs(throwbackx) * basetrackx
                        cpoinc(ThisTrackPosition, ThisTrainIndex)
                    Next throwbackx
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Lays the train's cars along its track from the head point ThisTrackPosition. The head
    ''' becomes CurrentX, CurrentY and CurrentZ. Each car then steps carratio points with CarStep,
    ''' takes the previous sample as its front point (carx1, cary1, carz1), and gets its rear point
    ''' and angle from CalcCarCoords. With the head at 200, carratio 48 and PointDirection -1, car 1
    ''' spans points 200 to 152 and car 2 spans 152 to 104.
    ''' </summary>
    Public Sub CalcTrainCoords(ByVal DrawingIndex As Integer, ByVal ThisTrackPosition As Integer, ByRef ThisTrainStatus As Integer, ByVal ThisTrainIndex As Integer)
        ' Control routine purpose: 
        ' Figure out where each car should be positioned on the train track. 
        Dim carnumber, trackcountnumber As Integer
        ' Fewer than four points is treated as no track, and the train is left untouched.
        If TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track Is Nothing Or UBound(TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track) < 3 Then Exit Sub
        If Drawings(DrawingIndex).Trains Is Nothing Or UBound(Drawings(DrawingIndex).Trains) = 0 Then Exit Sub
        With Drawings(DrawingIndex).Trains(ThisTrainIndex)
            Dim trackx2, tracky2, trackz2 As Single
            Dim tcarx2, tcary2, tcarz2 As Single
            trackx2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).x
            tracky2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).y
            trackz2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).z
            Drawings(DrawingIndex).Trains(ThisTrainIndex).CurrentX = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).x
            Drawings(DrawingIndex).Trains(ThisTrainIndex).CurrentY = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).y
            Drawings(DrawingIndex).Trains(ThisTrainIndex).CurrentZ = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(ThisTrackPosition).z
            trackcountnumber = ThisTrackPosition
            For carnumber = 1 To UBound(.Cars)
                CarStep(trackcountnumber, ThisTrainStatus, ThisTrainIndex)
                ' A status above 0 from CarStep means the next car would run off a dead end. Later
                ' cars keep their old positions, and the status goes back to the caller; TrainStep
                ' uses it to turn the train around.
                If ThisTrainStatus > 0 Then Exit For
                tcarx2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(trackcountnumber).x
                tcary2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(trackcountnumber).y
                tcarz2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(trackcountnumber).z
                CalcCarCoords(trackx2, tracky2, trackz2, tcarx2, tcary2, tcarz2, .Cars(carnumber).carx3, .Cars(carnumber).cary3, _
                .Cars(carnumber).carz3, .Cars(carnumber).phix)
                .Cars(carnumber).carx1 = trackx2
                Drawings(DrawingIndex).Trains(ThisTrainIndex).Cars(carnumber).cary1 = tracky2
                Drawings(DrawingIndex).Trains(ThisTrainIndex).Cars(carnumber).carz1 = trackz2
                ' The point just reached becomes the front of the next car, one car-plus-coupler
                ' length behind this car's front.
                trackx2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(trackcountnumber).x
                tracky2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(trackcountnumber).y
                trackz2 = TrackDrawings(DrawingIndex).Tracks(ThisTrainIndex).track(trackcountnumber).z
            Next carnumber
        End With
    End Sub
    ''' <summary>
    ''' Redraws both placed trains and then the free cars. A train counts as placed when CurrentX or
    ''' CurrentY is nonzero, the test used throughout this module. TrainCarPositionTranslate moves
    ''' each car's template figure into place immediately before DrawCar draws it, because cars with
    ''' the same FigureNumber share one set of template objects.
    ''' </summary>
    Public Sub DrawTrain(ByVal g As System.Drawing.Graphics)
        If onerrflag Then On Error Resume Next
        Static reentrytrain As Integer
        ' Triangle and line lists are rebuilt from scratch on every pass, since DrawCar appends to
        ' them.
        ReDim RunrailTriangles(0)
        ReDim RunrailLines(0)
        Dim thistruckcount As Integer
        Dim carnumber As Integer
        For thistruckcount = 1 To TotalRunrailTrains
            With Drawings(CurrentDrawingIndex).Trains(thistruckcount)
                If .CurrentX <> 0 Or .CurrentY <> 0 Then
                    For carnumber = 1 To UBound(Drawings(CurrentDrawingIndex).Trains(thistruckcount).Cars)
                        TrainCarPositionTranslate(carnumber, thistruckcount, CurrentDrawingIndex)
                        DrawCar(g, Drawings(CurrentDrawingIndex).Trains(thistruckcount).Cars(carnumber))
                    Next carnumber
                End If
            End With
        Next thistruckcount
        If UBound(Drawings(CurrentDrawingIndex).FreeCars) > 0 Then DrawFreeCars(g)
        reentrytrain = 0
    End Sub
    ''' <summary>
    ''' Moves and turns one car's template figure in the runrailfigure drawing to the car's stored
    ''' place; ThisTrainIndex 0 selects a FreeCars entry instead of a train car. All objects of the
    ''' figure are shifted by the difference between the car's front point and the figure's anchor
    ''' point. The figure is then rotated about the anchor by the car's phix minus the angle last
    ''' applied, which is kept in the figure object's FontSize field. Storing the new phix in
    ''' FontSize keeps the next call's difference correct.
    ''' </summary>
    Public Sub TrainCarPositionTranslate(ByVal ThisCarNumber As Integer, ByVal ThisTrainIndex As Integer, ByVal ThisDrawingIndex As Integer)
        Dim phiz, MoveEndX, MoveEndY, MoveEndZ As Single
        Dim carfigureobjects() As Integer : ReDim carfigureobjects(0)
        Dim subcountobjects, carfignumber As Integer
        Dim anchorcountpoint As Integer
        If ThisTrainIndex = 0 Then
            carfignumber = Drawings(ThisDrawingIndex).FreeCars(ThisCarNumber).FigureNumber
            GetFigureObjects(0, runrailfigure, carfignumber, carfigureobjects)
            anchorcountpoint = Drawings(ThisDrawingIndex).FreeCars(ThisCarNumber).AnchorPointNumber
            MoveEndX = Drawings(ThisDrawingIndex).FreeCars(ThisCarNumber).carx1 - Drawings(runrailfigure).ObjectArray(anchorcountpoint).x1
            MoveEndY = Drawings(ThisDrawingIndex).FreeCars(ThisCarNumber).cary1 - Drawings(runrailfigure).ObjectArray(anchorcountpoint).y1
            MoveEndZ = Drawings(ThisDrawingIndex).FreeCars(ThisCarNumber).carz1 - Drawings(runrailfigure).ObjectArray(anchorcountpoint).z1
        Else
            carfignumber = Drawings(ThisDrawingIndex).Trains(ThisTrainIndex).Cars(ThisCarNumber).FigureNumber
            GetFigureObjects(0, runrailfigure, carfignumber, carfigureobjects)
            anchorcountpoint = Drawings(ThisDrawingIndex).Trains(ThisTrainIndex).Cars(ThisCarNumber).AnchorPointNumber
            MoveEndX = Drawings(ThisDrawingIndex).Trains(ThisTrainIndex).Cars(ThisCarNumber).carx1 - Drawings(runrailfigure).ObjectArray(anchorcountpoint).x1
            MoveEndY = Drawings(ThisDrawingIndex).Trains(ThisTrainIndex).Cars(ThisCarNumber).cary1 - Drawings(runrailfigure).ObjectArray(anchorcountpoint).y1
            MoveEndZ = Drawings(ThisDrawingIndex).Trains(ThisTrainIndex).Cars(ThisCarNumber).carz1 - Drawings(runrailfigure).ObjectArray(anchorcountpoint).z1
        End If
        ' carfigureobjects(0) holds the number of member rows listed after it.
        For subcountobjects = 1 To carfigureobjects(0)
            AddDxyToObject(Drawings(runrailfigure).ObjectArray(carfigureobjects(subcountobjects)), MoveEndX, MoveEndY, MoveEndZ)
        Next subcountobjects
        If ThisTrainIndex = 0 Then
            phiz = Drawings(ThisDrawingIndex).FreeCars(ThisCarNumber).phix - Drawings(runrailfigure).ObjectArray(carfignumber).FontSize
            Drawings(runrailfigure).ObjectArray(carfignumber).FontSize = Drawings(ThisDrawingIndex).FreeCars(ThisCarNumber).phix
        Else
            phiz = Drawings(ThisDrawingIndex).Trains(ThisTrainIndex).Cars(ThisCarNumber).phix - Drawings(runrailfigure).ObjectArray(carfignumber).FontSize
            Drawings(runrailfigure).ObjectArray(carfignumber).FontSize = Drawings(ThisDrawingIndex).Trains(ThisTrainIndex).Cars(ThisCarNumber).phix
        End If
        ' No rotation is applied when the angle has not changed since the figure was last placed.
        If phiz <> 0 Then RotateObject(runrailfigure, carfignumber, 0, Drawings(runrailfigure).ObjectArray(anchorcountpoint).x1, Drawings(runrailfigure).ObjectArray(anchorcountpoint).y1, Drawings(runrailfigure).ObjectArray(anchorcountpoint).z1, phiz)
    End Sub
    ''' <summary>
    ''' Moves a position one car length, carratio points, in the train's point direction. Past
    ''' either end, a track whose TrackEndCondition is 2 sets ThisTrainStatus to 2 and leaves the
    ''' position out of range. Any other track wraps by the point count, so 528 on a 500-point track
    ''' becomes 28.
    ''' </summary>
    Public Sub CarStep(ByRef NextPosition As Integer, ByRef ThisTrainStatus As Integer, ByVal ThisTrainIndex As Integer)
        Dim totalcountobjects As Integer = UBound(TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track)
        NextPosition += carratio * Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).PointDirection
        If NextPosition > totalcountobjects Then
            If Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).TrackEndCondition = 2 Then ThisTrainStatus = 2 Else NextPosition -= totalcountobjects
        ElseIf NextPosition < 1 Then
            If Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).TrackEndCondition = 2 Then ThisTrainStatus = 2 Else NextPosition += totalcountobjects
        End If
    End Sub
    ''' <summary>
    ''' Heading and rear point of a car whose front is point 1 and whose next sample is point 2.
    ''' Atan gives an angle within a quarter turn of zero, and adding PI when x1 &lt; x2 makes phix
    ''' point from point 2 toward point 1. The rear point is then carlength back from point 1 toward
    ''' point 2 and takes z from point 2.
    ''' </summary>
    Public Sub CalcCarCoords(ByVal tcarx1 As Single, ByVal tcary1 As Single, ByVal tcarz1 As Single, _
                            ByVal tcarx2 As Single, ByVal tcary2 As Single, ByVal tcarz2 As Single, _
                            ByRef tcarx3 As Single, ByRef tcary3 As Double, ByRef tcarz3 As Single, _
                            ByRef phix As Single)
        phix = Atan(CheckZero(tcary2 - tcary1) / CheckZero(tcarx2 - tcarx1))
        If tcarx1 < tcarx2 Then phix += PI
        tcarx3 = tcarx1 - Talrarel.carlength * Cos(phix)
        tcary3 = tcary1 - Talrarel.carlength * Sin(phix)
        tcarz3 = tcarz2
    End Sub
    ''' <summary>
    ''' Draws every turnout into the back buffer. The leg that is not set is drawn in gray and the
    ''' set leg (end3 when direction is 3, end4 otherwise) in the highlight colour, with a pen at
    ''' least CRScale/200 wide. A switch is drawn only when both leg indexes pass the ObjectArray
    ''' length check, both rows have kc above 0, and the first passes TestVisible. The buffer is
    ''' then saved as the drawing background.
    ''' </summary>
    Public Sub DrawSwitches()
        If onerrflag Then On Error Resume Next
        If Drawings(CurrentDrawingIndex).Switches Is Nothing Then Exit Sub
        Dim switchcount, switchtotem1, switchtotem2 As Integer
        Dim check As Boolean
        Dim yoffset, maxpen As Single
        Dim DefaultPen As New Pen(Color.Black)

        SetScale(m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)

        For switchcount = 1 To UBound(Drawings(CurrentDrawingIndex).Switches)
            If Drawings(CurrentDrawingIndex).Switches(switchcount).direction = 3 Then
                switchtotem1 = Drawings(CurrentDrawingIndex).Switches(switchcount).end4
                switchtotem2 = Drawings(CurrentDrawingIndex).Switches(switchcount).end3
            Else
                switchtotem1 = Drawings(CurrentDrawingIndex).Switches(switchcount).end3
                switchtotem2 = Drawings(CurrentDrawingIndex).Switches(switchcount).end4
            End If
            If Drawings(CurrentDrawingIndex).ObjectArray.Length >= switchtotem1 AndAlso Drawings(CurrentDrawingIndex).ObjectArray.Length >= switchtotem2 Then
                If Drawings(CurrentDrawingIndex).ObjectArray(switchtotem1).kc > 0 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(switchtotem2).kc > 0 Then
                    yoffset = GetYoffset(CurrentDrawingIndex)
                    TestVisible(switchtotem1, yoffset, m_BufferGraphics, 0, CurrentDrawingIndex, check)
                    If check Then
                        SetPenColorStyle(0, m_BufferGraphics, DefaultPen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(switchtotem1).layer, Drawings(CurrentDrawingIndex).ObjectArray(switchtotem1).Style)
                        maxpen = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 200
                        If DefaultPen.Width < maxpen Then DefaultPen.Width = maxpen
                        DefaultPen.Color = Color.Gray
                        DrawObject(2, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(switchtotem1), m_BufferGraphics, DefaultPen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
                        SetPenColorStyle(0, m_BufferGraphics, DefaultPen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(switchtotem2).layer, Drawings(CurrentDrawingIndex).ObjectArray(switchtotem2).Style)
                        DefaultPen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                        If DefaultPen.Width < maxpen Then DefaultPen.Width = maxpen
                        DrawObject(2, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(switchtotem2), m_BufferGraphics, DefaultPen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
                    End If
                End If
            End If
        Next switchcount

        SaveDrawingBackground(FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, m_BufferGraphics, m_BufferBitmap)
        DefaultPen.Dispose()
    End Sub
    ''' <summary>
    ''' Draws every free car, moving its template figure into place first. The static flag makes a
    ''' nested call return at once.
    ''' </summary>
    Public Sub DrawFreeCars(ByVal g As System.Drawing.Graphics)
        If onerrflag Then On Error Resume Next
        Static FreeCarReentry As Boolean
        If FreeCarReentry Then Exit Sub
        FreeCarReentry = True
        Dim carnumber As Integer
        For carnumber = 1 To UBound(Drawings(CurrentDrawingIndex).FreeCars)
            TrainCarPositionTranslate(carnumber, 0, CurrentDrawingIndex)
            DrawCar(g, Drawings(CurrentDrawingIndex).FreeCars(carnumber))
        Next carnumber
        FreeCarReentry = False
    End Sub
    ''' <summary>
    ''' Returns the row's coordinates in the order x1, y1, x2, y2, z1, z2, which differs from the
    ''' field order. FindSwitches relies on this order, so there base1 and top1 are x1 and y1.
    ''' </summary>
    Public Sub LoadRunObject(ByVal loObjectRow As Integer, ByRef tx1 As Single, ByRef ty1 As Single, _
                             ByRef tx2 As Single, ByRef ty2 As Single, ByRef tz1 As Single, ByRef tz2 As Single)
        With Drawings(CurrentDrawingIndex).ObjectArray(loObjectRow)
            tx1 = .x1 : ty1 = .y1
            tz1 = .z1 : tx2 = .x2
            ty2 = .y2 : tz2 = .z2
        End With
    End Sub
    ''' <summary>
    ''' Marks a just-written track point with a small circle drawn straight onto the picture box,
    ''' sized from GetConstantScaleBlock / 6 and with y flipped about yoffset. It then advances the
    ''' position and grows the track array by one, so the next point has a slot. FindPath trims this
    ''' spare slot at the end.
    ''' </summary>
    Public Sub cpoinc(ByRef thistrackposition As Integer, ByVal ThisTrainIndex As Integer)
        ' Control routine purpose: plot circle representing the next
        ' possible position of a train on the layout
        Dim g As System.Drawing.Graphics = FormMain.PictureBox1.CreateGraphics
        SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, _
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
        Dim yoffset As Single = GetYoffset(CurrentDrawingIndex)
        Dim twopercentplotter As Single = GetConstantScaleBlock(g, FormMain.PictureBox1.ClientSize.Width, _
                                                                      Drawings(CurrentDrawingIndex).DrawScreen.CRScale) / 6
        Dim rgnDemo As New Pen(Color.Black)
        rgnDemo.Color = Color.FromArgb(Talrarel.FigureHighlightColor)
        rgnDemo.Width = twopercentplotter / 2

        g.DrawArc(rgnDemo, TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(thistrackposition).x - twopercentplotter / 2, _
                                                                        yoffset + -(TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(thistrackposition).y + twopercentplotter / 2), _
                                                                        twopercentplotter, _
                                                                        twopercentplotter, _
                                                                        0, 360)
        rgnDemo.Dispose()
        g.Dispose()
        thistrackposition += 1
        ReDim Preserve TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track(thistrackposition)
    End Sub
    ''' <summary>
    ''' Appends the car figure's triangles and line vertices in layers. First come the embedded
    ''' figures and the figure itself with negative FillStyle, then every object listed by
    ''' GetFigureObjects, then the embedded figures and the figure with positive FillStyle. Embedded
    ''' figures are sorted by row, and a FillStyle of 0 adds nothing for the figure or an embedded
    ''' figure.
    ''' </summary>
    Public Sub CalcCarTriangles(ByRef TheTriangleArray() As point3dC, ByRef TheLineVertexList() As point3dC, _
                                ByVal carfigurenumber As Integer)
        Dim figurearrayposition As Integer
        Dim carfigureobjectlist() As Integer : ReDim carfigureobjectlist(0)

        figurearrayposition = runrailfigure
        GetEmbeddedFigures(figurearrayposition, carfigurenumber, carfigureobjectlist)
        Array.Sort(carfigureobjectlist)
        If Drawings(figurearrayposition).ObjectArray(carfigurenumber).FillStyle < 0 Then CalcObjectTriangles(TheTriangleArray, TheLineVertexList, carfigurenumber, figurearrayposition)
        Dim countembededfigures, counteachobjects, counteachfigure As Integer
        Dim thisfigureobjectlist() As Integer
        For countembededfigures = 1 To UBound(carfigureobjectlist)
            counteachfigure = carfigureobjectlist(countembededfigures)
            If Drawings(figurearrayposition).ObjectArray(counteachfigure).FillStyle < 0 Then
                CalcObjectTriangles(TheTriangleArray, TheLineVertexList, counteachfigure, figurearrayposition)
            End If
        Next
        ReDim thisfigureobjectlist(0)
        GetFigureObjects(0, figurearrayposition, carfigurenumber, thisfigureobjectlist)
        Dim countpoints As Integer
        For counteachobjects = 1 To CInt(thisfigureobjectlist(0))
            countpoints = thisfigureobjectlist(counteachobjects)
            CalcObjectTriangles(TheTriangleArray, TheLineVertexList, countpoints, figurearrayposition)
        Next counteachobjects

        If Drawings(figurearrayposition).ObjectArray(carfigurenumber).FillStyle > 0 Then CalcObjectTriangles(TheTriangleArray, TheLineVertexList, carfigurenumber, figurearrayposition)
        For countembededfigures = 1 To UBound(carfigureobjectlist)
            counteachfigure = carfigureobjectlist(countembededfigures)
            Select Case Drawings(figurearrayposition).ObjectArray(counteachfigure).FillStyle
                Case Is > 0
                    CalcObjectTriangles(TheTriangleArray, TheLineVertexList, counteachfigure, figurearrayposition)
            End Select
        Next countembededfigures
    End Sub
    ''' <summary>
    ''' Rebuilds the drawing's turnout list. First, each row with Locked = 2 is read as a ready-made
    ''' turnout whose first three listed objects become end1, end3 and end4. Then every visible kc 2
    ''' object is paired with every other visible kc 1 or kc 2 object that shares an endpoint with
    ''' it within 0.01. Tests on the directions at the shared point decide whether the pair is
    ''' recorded, with the other object as end3, the kc 2 object as end4, end1 0 and direction 3. No
    ''' object is recorded as a leg of two switches.
    ''' </summary>
    Public Sub FindSwitches()
        Dim w, q, h, totemcount, switchcount, countobjects As Long
        Dim slope1, slope2, slavegain, closeangle, slavegain1, pathsteps, pathrise, rightangle As Double
        Dim endslope1, endslope2, arcstart, arcend As Double
        Dim tolerance, betatolerance As Double
        Dim switchfound, totem1 As Integer
        Dim base1, base2, top1, top2 As Double
        Dim tempx3, tempz3, tempz2 As Double
        Dim tempobject, tempslope As Double
        Dim objectarraysize As Integer
        Dim tempstyle As Double
        Dim newobject As ObjectType
        If onerrflag Then On Error Resume Next
        Cursor.Current = Cursors.WaitCursor
        ToolSetup.Instruction = "Please wait, Finding the Turnouts..."
        System.Windows.Forms.Application.DoEvents()
        tolerance = 0.01
        betatolerance = 0.01
        ' Starting from an empty list means every call rediscovers all turnouts, and every
        ' direction the user chose is reset to 3.
        ReDim Drawings(CurrentDrawingIndex).Switches(0)

        For countobjects = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If Drawings(CurrentDrawingIndex).ObjectArray(countobjects).Locked = 2 Then
                Dim carfigureobjectlist() As Integer : ReDim carfigureobjectlist(0)
                GetFigureObjects(0, CurrentDrawingIndex, countobjects, carfigureobjectlist)
                ' The figure's object list holds the count in item 0, so items 1 to 3 are taken as
                ' the common track and the two legs.
                h = carfigureobjectlist(2)
                q = carfigureobjectlist(3)
                objectarraysize = UBound(Drawings(CurrentDrawingIndex).Switches) + 1
                ReDim Preserve Drawings(CurrentDrawingIndex).Switches(objectarraysize)
                Drawings(CurrentDrawingIndex).Switches(objectarraysize).direction = 3
                Drawings(CurrentDrawingIndex).Switches(objectarraysize).end3 = h
                Drawings(CurrentDrawingIndex).Switches(objectarraysize).end4 = q
                Drawings(CurrentDrawingIndex).Switches(objectarraysize).end1 = carfigureobjectlist(1)
            End If
        Next countobjects

        For switchcount = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            'Control routine purpose
            'To identify switches as a line object intersecting another line 
            'object and to generate the white space around the
            'switch.
            If Drawings(CurrentDrawingIndex).ObjectArray(switchcount).kc = 2 Then
                newobject = Drawings(CurrentDrawingIndex).ObjectArray(switchcount)
                If Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(switchcount).layer).Visible = 1 Then
                    slope1 = newobject.betapc
                    slope2 = newobject.betapt
                    ' base1, top1 and base2, top2 are this object's end 1 and end 2 in x and y, in
                    ' the order LoadRunObject returns them.
                    LoadRunObject(switchcount, base1, top1, base2, top2, tempz3, tempstyle)
                    tempx3 = Drawings(CurrentDrawingIndex).ObjectArray(switchcount).x3
                    tempz3 = Drawings(CurrentDrawingIndex).ObjectArray(switchcount).y3
                    For totemcount = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
                        If Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(totemcount).layer).Visible = 1 And Drawings(CurrentDrawingIndex).ObjectArray(totemcount).kc > 0 And Drawings(CurrentDrawingIndex).ObjectArray(totemcount).kc < 4 Then
                            If totemcount <> switchcount Then
                                ' For the other object, tempslope and tempobject receive its end
                                ' 1, and closeangle and slavegain receive its end 2.
                                LoadRunObject(totemcount, tempslope, tempobject, closeangle, slavegain, slavegain1, tempz2)
                                Select Case Drawings(CurrentDrawingIndex).ObjectArray(totemcount).kc
                                    Case 2
                                    Case 1
                                    Case Else
                                        Continue For
                                End Select
                                ' w records which ends meet: 1 is end 1 with end 1, 2 is end 1
                                ' with the other's end 2, 3 is end 2 with the other's end 1, and 4
                                ' is end 2 with end 2. pathsteps and pathrise are then the vector
                                ' from the other object's far end to the shared point.
                                If Abs(base1 - tempslope) + Abs(top1 - tempobject) < tolerance Then
                                    w = 1
                                    pathsteps = base1 - closeangle
                                    pathrise = top1 - slavegain
                                ElseIf Abs(base1 - closeangle) + Abs(top1 - slavegain) < tolerance Then
                                    w = 2
                                    pathsteps = base1 - tempslope
                                    pathrise = top1 - tempobject
                                ElseIf Abs(base2 - tempslope) + Abs(top2 - tempobject) < tolerance Then
                                    w = 3
                                    pathsteps = base2 - closeangle
                                    pathrise = top2 - slavegain
                                ElseIf Abs(base2 - closeangle) + Abs(top2 - slavegain) < tolerance Then
                                    w = 4
                                    pathsteps = base2 - tempslope
                                    pathrise = top2 - tempobject
                                Else
                                    w = 0
                                End If
                                If w > 0 Then
                                    If Drawings(CurrentDrawingIndex).ObjectArray(totemcount).kc = 1 Then
                                        switchfound = 0
                                        pathsteps = CheckZero(pathsteps)
                                        pathrise = CheckZero(pathrise)
                                        rightangle = Abs(Atan(pathsteps / pathrise) + Atan(pathrise / pathsteps))
                                        If Abs(rightangle - PI32 / 2) < betatolerance Then
                                            ' A copy of the kc 2 object is narrowed to 0.1 radian
                                            ' of angle at the shared end, so endslope below
                                            ' measures the arc's direction into that end.
                                            If w = 3 Or w = 4 Then
                                                newobject.betapc = slope2 + 0.1
                                                newobject.betapt = slope2

                                            Else
                                                newobject.betapc = slope1
                                                newobject.betapt = slope1 - 0.1
                                            End If
                                            If newobject.betapt > 2 * PI32 Then newobject.betapt = newobject.betapt - 2 * PI32
                                            If newobject.betapc < 0 Then newobject.betapc = newobject.betapc + 2 * PI32
                                            Select Case w
                                                Case 1, 2
                                                    endslope1 = base1 - (newobject.radius * Cos(newobject.betapt) + newobject.x3)
                                                    endslope2 = top1 - (newobject.radius * Sin(newobject.betapt) + newobject.y3)

                                                Case 3, 4
                                                    endslope1 = base2 - (newobject.radius * Cos(newobject.betapc) + newobject.x3)
                                                    endslope2 = top2 - (newobject.radius * Sin(newobject.betapc) + newobject.y3)
                                            End Select
                                            endslope1 = CheckZero(endslope1)
                                            endslope2 = CheckZero(endslope2)
                                            ' The line's larger component decides the test. Its
                                            ' sign must match the arc's direction into the shared
                                            ' point, so both arrive there from the same side.
                                            If Abs(pathsteps) > Abs(pathrise) Then
                                                If Sign(pathsteps) = Sign(endslope1) Then switchfound = 1
                                            Else
                                                If Sign(pathrise) = Sign(endslope2) Then switchfound = 1
                                            End If
                                        End If
                                    Else
                                        ' Two kc 2 objects: the direction from the other object's
                                        ' (x3,y3) to its shared end is compared with the direction
                                        ' from this object's (x3,y3) to the shared point. Ratios
                                        ' within 0.01 mean the directions are parallel.
                                        Dim controlj As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(totemcount)
                                        switchfound = 0
                                        Select Case w
                                            Case 1
                                                tempobject = controlj.x1 - controlj.x3
                                                tempslope = CheckZero(controlj.y1 - controlj.y3)
                                                endslope1 = base1 - tempx3
                                                endslope2 = CheckZero(top1 - tempz3)
                                            Case 2
                                                tempobject = controlj.x2 - controlj.x3
                                                tempslope = CheckZero(controlj.y2 - controlj.y3)
                                                endslope1 = base1 - tempx3
                                                endslope2 = CheckZero(top1 - tempz3)
                                            Case 3
                                                tempobject = controlj.x1 - controlj.x3
                                                tempslope = CheckZero(controlj.y1 - controlj.y3)
                                                endslope1 = base2 - tempx3
                                                endslope2 = CheckZero(top2 - tempz3)
                                            Case 4
                                                tempobject = controlj.x2 - controlj.x3
                                                tempslope = CheckZero(controlj.y2 - controlj.y3)
                                                endslope1 = base2 - tempx3
                                                endslope2 = CheckZero(top2 - tempz3)
                                        End Select
                                        ' Zero components are replaced by a tiny value, so the
                                        ' ratios below never divide by zero.
                                        If tempobject = 0 Then tempobject = 0.000001
                                        If endslope1 = 0 Then endslope1 = 0.000001
                                        If tempslope = 0 Then tempslope = 0.000001
                                        If endslope2 = 0 Then endslope2 = 0.000001
                                        closeangle = tempobject / tempslope
                                        slavegain = endslope1 / endslope2
                                        ' For w 1 and 4, both component signs must match and the
                                        ' two objects' angle spans must have the same sign. For w
                                        ' 2 and 3, at least one component sign must differ, with
                                        ' an extra angle check when the x components are nearly
                                        ' equal. When the ratios differ by more than 1000000, the
                                        ' x signs must differ.
                                        Select Case w
                                            Case 1, 4
                                                If Abs(closeangle - slavegain) < 0.01 And Sign(tempobject) = Sign(endslope1) And Sign(tempslope) = Sign(endslope2) Then
                                                    If slope1 > slope2 Then tempobject = slope1 - slope2 Else tempobject = slope2 - slope1
                                                    If controlj.betapc > controlj.betapt Then endslope1 = controlj.betapc - controlj.betapt Else endslope1 = controlj.betapc + controlj.betapt
                                                    If Sign(tempobject) = Sign(endslope1) Then switchfound = 1
                                                End If
                                            Case Else
                                                If Abs(closeangle - slavegain) < 0.01 Then
                                                    If Sign(tempobject) <> Sign(endslope1) Or Sign(tempslope) <> Sign(endslope2) Then
                                                        If Abs(tempobject - endslope1) < 0.000001 Then
                                                            Dim controli As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(switchcount)
                                                            arcstart = controli.betapc
                                                            arcend = controli.betapt
                                                            controli = Drawings(CurrentDrawingIndex).ObjectArray(totemcount)
                                                            If arcstart < arcend Then
                                                                If Abs(arcstart - controli.betapc) > 0.00001 And Abs(arcstart - controli.betapt) > 0.00001 Then switchfound = 1
                                                            Else
                                                                If Abs(arcstart - controli.betapt) > 0.00001 And Abs(arcend - controli.betapc) > 0.00001 Then switchfound = 1
                                                            End If
                                                        Else
                                                            switchfound = 1
                                                        End If
                                                    End If
                                                ElseIf Abs(closeangle - slavegain) > 1000000 Then
                                                    If Abs(closeangle) > 100000 And Abs(slavegain) > 100000 Then
                                                        If Sign(tempobject) <> Sign(endslope1) Then switchfound = 1
                                                    Else
                                                        If Sign(tempslope) = Sign(endslope2) And Sign(tempobject) <> Sign(endslope1) Then switchfound = 1
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    If switchfound = 1 Then
                                        ' The pair is rejected if the other object is already a
                                        ' leg of a recorded switch.
                                        For totem1 = 1 To objectarraysize
                                            If Drawings(CurrentDrawingIndex).Switches(totem1).end4 = totemcount Or _
                                                Drawings(CurrentDrawingIndex).Switches(totem1).end3 = totemcount Then
                                                switchfound = 0 : Exit For
                                            End If
                                        Next totem1
                                        'only one switch at one point
                                        For totem1 = 1 To objectarraysize
                                            If Drawings(CurrentDrawingIndex).Switches(totem1).end4 = switchcount Or _
                                                Drawings(CurrentDrawingIndex).Switches(totem1).end3 = switchcount Then
                                                switchfound = 0 : Exit For
                                            End If
                                        Next totem1
                                        If switchfound = 1 Then
                                            ' objectarraysize tracks the last used index, so the
                                            ' duplicate checks above also see switches added
                                            ' earlier in this loop.
                                            objectarraysize = objectarraysize + 1
                                            ReDim Preserve Drawings(CurrentDrawingIndex).Switches(objectarraysize)
                                            Drawings(CurrentDrawingIndex).Switches(objectarraysize).direction = 3
                                            Drawings(CurrentDrawingIndex).Switches(objectarraysize).end3 = totemcount
                                            Drawings(CurrentDrawingIndex).Switches(objectarraysize).end4 = switchcount
                                            Drawings(CurrentDrawingIndex).Switches(objectarraysize).end1 = 0 ' setup temp to not assign end1 
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next totemcount
                End If
            End If
            ' Keeps the window responsive during the nested scan, which visits every pair of rows.
            System.Windows.Forms.Application.DoEvents()
        Next switchcount
        DrawSwitches()
    End Sub
    ''' <summary>
    ''' Handles the train option buttons for one train. Button 2 opens the properties dialog; when
    ''' endflag is still 0 afterwards, it recomputes calclength, renumbers the cars and relays the
    ''' train if placed. Button 3 reverses PointDirection, so the cars are laid on the other side of
    ''' the same head point. Button 4 reverses ForwardReverse, the way TrainStep moves the head.
    ''' Buttons 3 and 4 beep when the train has fewer than four track points. The drawing is then
    ''' refreshed and, if anything changed, the trains are drawn straight onto the picture box.
    ''' </summary>
    Public Sub RunrailOptions(ByVal ButtonType As Integer, ByVal ThisTrainIndex As Integer)
        If onerrflag Then On Error Resume Next
        Dim redrawtrain As Boolean
        Dim sceneg As System.Drawing.Graphics
        Dim pointercode As Integer
        Select Case ButtonType
            Case 2
                endflag = 0
                ToolSetup.Instruction = "Use the dialog box to change properties."
                Dim trainproperty As New TrainProperties
                trainproperty.ShowDialog()
                If endflag = 0 Then
                    calclength = (Talrarel.carlength + Talrarel.couplerlength) / carratio
                    For pointercode = 1 To UBound(Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars)
                        Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(pointercode).carnumber = pointercode
                    Next pointercode
                    ' Only a train with both CurrentX and CurrentY nonzero is relaid here.
                    If Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).CurrentX <> 0 And Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).CurrentY <> 0 Then CalcTrainCoords(CurrentDrawingIndex, Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).TrackPosition, 0, ThisTrainIndex)
                    redrawtrain = True
                Else
                    endflag = 0
                End If
            Case 3
                If TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track Is Nothing Or UBound(TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track) < 3 Then
                    Beep()
                Else
                    Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).PointDirection = Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).PointDirection * -1
                    CalcTrainCoords(CurrentDrawingIndex, Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).TrackPosition, 0, ThisTrainIndex)
                    redrawtrain = True
                End If
                ToolSetup.Instruction = "Talrarel.RunRail Ready"
            Case 4
                If TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track Is Nothing Or UBound(TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track) < 3 Then
                    Beep()
                Else
                    If Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).ForwardReverse = -1 Then
                        Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).ForwardReverse = 1
                    Else
                        Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).ForwardReverse = -1
                    End If
                    redrawtrain = True
                End If
                ToolSetup.Instruction = "Talrarel.RunRail Ready"
        End Select
        TotalRefresh()
        If redrawtrain Then
            sceneg = FormMain.PictureBox1.CreateGraphics()
            DrawTrain(sceneg)
            sceneg.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Stops one train: its speed slider goes back to 90 and its speed to 0 through
    ''' ScrollTrainSpeed, which also stops the timer once both trains are at 0. RunRailActivate sets
    ''' the sliders to 90 minus the speed, so 90 shows a stopped train.
    ''' </summary>
    Public Sub ZeroTrain(ByVal ThisTrainIndex As Integer, ByVal ThisDrawingIndex As Integer)
        endflag = 0
        If ThisTrainIndex = 1 Then FormMain.Speed.Value = 90 Else FormMain.Speed2.Value = 90
        LastTrainTime = 0
        ScrollTrainSpeed(0, ThisDrawingIndex, ThisTrainIndex, False, False)
    End Sub
    ''' <summary>
    ''' Maps a speed to the number of track points the head moves per tick, in bands. Speed 35 gives
    ''' 14 points, about 0.3 of a car-plus-coupler length with carratio 48. speedtime is set only in
    ''' the top band.
    ''' </summary>
    Private Sub GetSpeedTime(ByVal TrainSpeed As Integer, ByRef speedtime As Single, ByRef SpeedStep As Integer)
        Select Case TrainSpeed
            Case Is <= 0 : SpeedStep = 0
            Case Is < 4 : SpeedStep = 1
            Case Is < 8 : SpeedStep = 2
            Case Is < 12 : SpeedStep = 3
            Case Is < 16 : SpeedStep = 4
            Case Is < 20 : SpeedStep = 5
            Case Is < 26 : SpeedStep = 7
            Case Is < 31 : SpeedStep = 10
            Case Is < 41 : SpeedStep = 14
            Case Is < 51 : SpeedStep = 18
            Case Is < 61 : SpeedStep = 22
            Case Else : speedtime = 0.04 : SpeedStep = 28
        End Select
    End Sub
    ''' <summary>
    ''' Advances every placed train by one tick. The head moves SpeedStep points in the direction of
    ''' ForwardReverse. At a track end, a looping track (condition 1) wraps, and a dead-end track
    ''' (condition 2) turns the train around and steps again. The cars are then laid out from the
    ''' new head. If the tail would run off a dead end, the train reverses once and retries; if that
    ''' also fails, its position is not stored. A successful step runs CouplingCheck before the new
    ''' head is stored.
    ''' </summary>
    Public Sub TrainStep()
        Dim currentspeed, trainnumber, SpeedStep, returntrainstatus As Integer
        Dim TrainVisible As Boolean
        Dim testtrainnumber As Integer
        Dim SpeedTime As Single
        Static reentry As Boolean = False
        If onerrflag Then On Error Resume Next
        ' The static flag drops a tick that arrives while the previous one is still running.
        If reentry Then Exit Sub
        reentry = True
        For thistruckcount = 1 To TotalRunrailTrains
            With Drawings(CurrentDrawingIndex)
                If .Trains(thistruckcount).CurrentX <> 0 Or .Trains(thistruckcount).CurrentY <> 0 Then
                    trainnumber = .Trains(thistruckcount).TrackPosition
                    currentspeed = .Trains(thistruckcount).Speed
                    GetSpeedTime(currentspeed, SpeedTime, SpeedStep)
                    Dim trackcountupper As Integer = UBound(TrackDrawings(CurrentDrawingIndex).Tracks(thistruckcount).track)
                    ' An empty track array means the train has no path yet.
                    If trackcountupper = 0 Then Continue For

                    TrainVisible = False
                    Do
                        Select Case .Trains(thistruckcount).ForwardReverse
                            Case 1
                                trainnumber += SpeedStep
                                If trainnumber > trackcountupper Then
                                    Select Case .Trains(thistruckcount).TrackEndCondition
                                        Case 1
                                            ' Loop wrap: 495 plus a step of 10 on a 500-point
                                            ' track gives 505, which becomes 5. The second test
                                            ' covers a step longer than the track.
                                            trainnumber -= trackcountupper
                                            If trainnumber > trackcountupper Then trainnumber -= trackcountupper
                                        Case 2
                                            ' Bounce: the head is placed one step inside the end
                                            ' and the direction flips; the next pass then moves it
                                            ' one more step back.
                                            trainnumber = trackcountupper - SpeedStep
                                            .Trains(thistruckcount).ForwardReverse = -1 * .Trains(thistruckcount).ForwardReverse
                                            Continue Do
                                    End Select
                                End If
                            ' Any ForwardReverse other than 1 moves the head toward point 1.
                            Case Else
                                trainnumber -= SpeedStep
                                If trainnumber < 1 Then
                                    Select Case .Trains(thistruckcount).TrackEndCondition
                                        Case 1
                                            trainnumber = trainnumber + trackcountupper
                                            If trainnumber < 1 Then trainnumber += trackcountupper
                                        Case 2
                                            trainnumber = SpeedStep
                                            .Trains(thistruckcount).ForwardReverse = -1 * .Trains(thistruckcount).ForwardReverse
                                            Continue Do
                                    End Select
                                End If
                        End Select
                        returntrainstatus = 0
                        testtrainnumber = trainnumber
                        CalcTrainCoords(CurrentDrawingIndex, trainnumber, returntrainstatus, thistruckcount)
                        If returntrainstatus = 0 Then
                            ' The step right after an uncouple skips CouplingCheck once.
                            If justcoupled Then
                                justcoupled = False : Exit Do
                            End If
                            ' CouplingCheck takes trainnumber by reference and may move it when
                            ' cars are added in front; the moved value is what gets stored.
                            CouplingCheck(thistruckcount, trainnumber)
                            Exit Do
                        Else
                            ' On the first failure, the retry is marked, the direction reverses,
                            ' and the advanced position is restored so the next pass steps back
                            ' from it. A second failure jumps past the store.
                            returntrainstatus = 0 ' check to see if turning around will solve the end stop
                            If TrainVisible Then
                                TrainVisible = False
                                GoTo JUMPTRAINVISIBLE
                            End If
                        End If
                        TrainVisible = True
                        .Trains(thistruckcount).ForwardReverse = -1 * .Trains(thistruckcount).ForwardReverse
                        trainnumber = testtrainnumber
                    Loop
                    ' Reached only through Exit Do, after a successful layout.
                    .Trains(thistruckcount).TrackPosition = trainnumber
JUMPTRAINVISIBLE:
                End If
            End With
        Next thistruckcount
        reentry = False
    End Sub
    ''' <summary>
    ''' Couples at most one group of free cars to the train per call. Only the first and last cars
    ''' are tested, each against every free car. Contact means some pairing of their front and rear
    ''' points lies closer than carlength / (carratio * 0.5); with carlength 48 and carratio 48 that
    ''' is 2. On contact, the whole group sharing the touched car's code is inserted at the front or
    ''' back of the train. When cars go ahead of the engine, the head moves by the group's length.
    ''' The group is then removed from FreeCars and the train is relaid.
    ''' </summary>
    Private Sub CouplingCheck(ByVal ThisTrainIndex As Integer, ByRef ThisTrackPosition As Integer)
        Dim trainarraysize, controlcount, trainnumberfreecar, modcount As Integer
        Dim distance, mindist As Single
        Dim totem, freecarcount, firstfigure, superpositioncount, carcount, changeengine As Integer
        Dim movefreecar, freecaroffset As Integer
        Dim attachcode As String
        Dim attachinfo() As String
        Dim toplimit As Integer
        Dim enginedirect As Boolean

        Dim oldflag, newcountobjects, totalnumber As Integer
        toplimit = UBound(TrackDrawings(CurrentDrawingIndex).Tracks(ThisTrainIndex).track)
        trainarraysize = UBound(Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars)
        totalnumber = UBound(Drawings(CurrentDrawingIndex).FreeCars)
        mindist = Talrarel.carlength / (carratio * 0.5)
        newcountobjects = trainarraysize - 1
        If newcountobjects < 1 Then newcountobjects = 1
        ' A step of trainarraysize - 1 visits only car 1 and the last car. With one car, the step
        ' is clamped to 1 and only car 1 is tested.
        For freecarcount = 1 To trainarraysize Step newcountobjects
            For modcount = 1 To totalnumber
                distance = Sqrt((Drawings(CurrentDrawingIndex).FreeCars(modcount).carx1 - Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(freecarcount).carx1) ^ 2 _
                + (Drawings(CurrentDrawingIndex).FreeCars(modcount).cary1 - Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(freecarcount).cary1) ^ 2)
                If distance < mindist Then
                    oldflag = 1
                Else
                    distance = Sqrt((Drawings(CurrentDrawingIndex).FreeCars(modcount).carx1 - Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(freecarcount).carx3) ^ 2 _
                    + (Drawings(CurrentDrawingIndex).FreeCars(modcount).cary1 - Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(freecarcount).cary3) ^ 2)
                    If distance < mindist Then
                        oldflag = 1
                    Else
                        distance = Sqrt((Drawings(CurrentDrawingIndex).FreeCars(modcount).carx3 - Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(freecarcount).carx1) ^ 2 _
                        + (Drawings(CurrentDrawingIndex).FreeCars(modcount).cary3 - Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(freecarcount).cary1) ^ 2)
                        If distance < mindist Then
                            oldflag = 1
                        Else
                            distance = Sqrt((Drawings(CurrentDrawingIndex).FreeCars(modcount).carx3 - Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(freecarcount).carx3) ^ 2 _
                            + (Drawings(CurrentDrawingIndex).FreeCars(modcount).cary3 - Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(freecarcount).cary3) ^ 2)
                            If distance < mindist Then oldflag = 1
                        End If
                    End If
                End If

                If oldflag > 0 Then
                    ' controlcount 1 means the contact is at the train's first car; 2 means its
                    ' last car.
                    If freecarcount = 1 Then controlcount = 1 Else controlcount = 2
                    trainnumberfreecar = modcount
                    attachcode = Drawings(CurrentDrawingIndex).FreeCars(trainnumberfreecar).code
                    ' The group is the run of FreeCars entries sharing the touched car's code.
                    ' superpositioncount is where it starts and totem is its first figure.
                    ' Uncoupling stores each group contiguously, and removal here keeps that, so
                    ' the next carcount entries are the group.
                    For firstfigure = 1 To totalnumber
                        If attachcode = Drawings(CurrentDrawingIndex).FreeCars(firstfigure).code Then
                            superpositioncount = firstfigure
                            totem = Drawings(CurrentDrawingIndex).FreeCars(firstfigure).FigureNumber
                            Exit For
                        End If
                    Next firstfigure
                    ' The code starts with a space, so Split yields an empty first item and the
                    ' upper bound equals the number of cars: " 12 15" gives carcount 2.
                    attachinfo = Split(Drawings(CurrentDrawingIndex).FreeCars(trainnumberfreecar).code)
                    carcount = UBound(attachinfo)
                    ' movefreecar is 1 for a single car, or when the code's first figure matches
                    ' the group's first entry. The copy loops below keep the group's FreeCars
                    ' order in every branch.
                    If carcount = 1 Then
                        movefreecar = 1
                    ElseIf attachinfo(1) = totem Then
                        movefreecar = 1
                    Else
                        movefreecar = 0
                    End If
                    If controlcount = 1 Then
                        ' Cars go ahead of the engine when the engine is not the first car. They
                        ' also do when travel and point direction are opposite: ForwardReverse 1
                        ' with PointDirection -1, or -1 with 1.
                        If Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).EnginePosition <> 1 Then
                            enginedirect = True
                        Else
                            If Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).ForwardReverse = 1 And Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).PointDirection = -1 Then
                                enginedirect = True
                            ElseIf Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).ForwardReverse = -1 And Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).PointDirection = 1 Then
                                enginedirect = True
                            End If
                        End If
                        If enginedirect Then
                            Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).EnginePosition += carcount
                            ' Moves the head carcount car lengths against the point direction,
                            ' wrapping within the track, so the added cars fit ahead of the old
                            ' first car.
                            changeengine = ThisTrackPosition - carratio * Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).PointDirection * carcount
                            If changeengine > toplimit Then
                                changeengine = changeengine - toplimit
                                If changeengine < 1 Then changeengine = 1
                            End If
                            If changeengine < 1 Then
                                changeengine = changeengine + toplimit
                                If changeengine > toplimit Then changeengine = toplimit
                            End If
                            ThisTrackPosition = changeengine
                        End If
                    End If
                    ' Room for the group is made at the end of Cars first; the front branch then
                    ' shifts the existing cars up by carcount.
                    ReDim Preserve Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(trainarraysize + carcount)
                    If controlcount = 1 And Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).EnginePosition <> 1 Then
                        For firstfigure = trainarraysize To 1 Step -1
                            Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(firstfigure + carcount) = Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(firstfigure)
                        Next firstfigure
                        If movefreecar = 1 Then
                            For firstfigure = carcount To 1 Step -1
                                Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(firstfigure) = Drawings(CurrentDrawingIndex).FreeCars(firstfigure + superpositioncount - 1)
                            Next firstfigure
                        Else
                            For firstfigure = 1 To carcount
                                Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(firstfigure) = Drawings(CurrentDrawingIndex).FreeCars(firstfigure + superpositioncount - 1)
                            Next firstfigure
                        End If
                    Else
                        If movefreecar = 1 Then
                            For firstfigure = 1 + trainarraysize To trainarraysize + carcount
                                Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(firstfigure) = Drawings(CurrentDrawingIndex).FreeCars(freecaroffset + superpositioncount)
                                freecaroffset += 1
                            Next firstfigure
                        Else
                            controlcount = carcount
                            For firstfigure = trainarraysize + carcount To 1 + trainarraysize Step -1
                                controlcount -= 1
                                Drawings(CurrentDrawingIndex).Trains(ThisTrainIndex).Cars(firstfigure) = Drawings(CurrentDrawingIndex).FreeCars(controlcount + superpositioncount)
                            Next firstfigure
                        End If
                    End If
                    ' The group is removed by shifting later free cars down over it. With free
                    ' cars A, B, C where B and C form the group, nothing shifts and the array
                    ' shrinks to A. With A and B as the group, C moves to slot 1.
                    For firstfigure = superpositioncount To totalnumber - carcount
                        Drawings(CurrentDrawingIndex).FreeCars(firstfigure) = Drawings(CurrentDrawingIndex).FreeCars(firstfigure + carcount)
                    Next firstfigure
                    ReDim Preserve Drawings(CurrentDrawingIndex).FreeCars(totalnumber - carcount)
                    CalcTrainCoords(CurrentDrawingIndex, ThisTrackPosition, 0, ThisTrainIndex)
                    Exit Sub
                End If
            Next modcount
        Next freecarcount
    End Sub
    ''' <summary>
    ''' Sets one train's speed and keeps the timer in step with it. A train that is not placed
    ''' (CurrentX and CurrentY both 0) is forced to speed 0 and its slider reset to 90, with a
    ''' message if asked. The timer starts for any positive speed and stops once both trains are at
    ''' 0. The 3D view's track bar follows the train selected there.
    ''' </summary>
    Public Sub ScrollTrainSpeed(ByVal scrollvalue As Integer, ByVal ThisDrawingIndex As Integer, ByVal ThisTrainIndex As Integer, _
                                    ByVal GiveCheckPlacementError As Boolean, ByVal setpicfocus As Boolean)
        If onerrflag Then On Error Resume Next
        If speedscrollcancel Then Exit Sub
        Static reentry As Boolean
        ' The static flag makes a nested call return at once.
        If reentry Then Exit Sub
        reentry = True
        Dim theticker As Integer = scrollvalue
        With Drawings(ThisDrawingIndex)
            If .Trains(ThisTrainIndex).CurrentX = 0 And .Trains(ThisTrainIndex).CurrentY = 0 Then
                If GiveCheckPlacementError Then PrintError("You must first PLACE the Train on the Track", "", 0)
                theticker = 0
                If ThisTrainIndex = 1 Then
                    FormMain.Speed.Value = 90
                Else
                    FormMain.Speed2.Value = 90
                End If
            End If
            .Trains(ThisTrainIndex).Speed = theticker
            If Talrarel.View3d Then
                If Form3d1.RadioButton4.Checked And ThisTrainIndex = 1 Then Form3d1.TrackBar1.Value = .Trains(ThisTrainIndex).Speed
                If Form3d1.RadioButton5.Checked And ThisTrainIndex = 2 Then Form3d1.TrackBar1.Value = .Trains(ThisTrainIndex).Speed
            End If
            If setpicfocus Then FormMain.PictureBox1.Focus()
            If theticker > 0 And Not FormMain.Timer1.Enabled Then FormMain.Timer1.Enabled = True
            If Drawings(ThisDrawingIndex).Trains(1).Speed = 0 And Drawings(ThisDrawingIndex).Trains(2).Speed = 0 And FormMain.Timer1.Enabled Then FormMain.Timer1.Enabled = False
        End With
        reentry = False
    End Sub
    ''' <summary>
    ''' Loads the car template drawing from the startup folder into the runrailfigure slot and
    ''' prepares one template per car figure. For each row of kc 6 that contains a member of kc 4,
    ''' that member becomes the anchor. Every member is transformed with CalcMatrix, using carlength
    ''' and the figure's bz2 angle, and gets new bounds, and the figure is registered in
    ''' CarTemplates. A copy made with CopyObject goes into CarMasterTemplates, with its own first
    ''' kc 4 member as anchor. Style sizes are then scaled by carlength, and ResetRunrail builds
    ''' fresh trains from the templates.
    ''' </summary>
    Public Sub ReadRunrailTemplate()
        Dim cancelpaste As Boolean
        Dim copycarnewfigure, dummy As Integer
        Dim localerrline As Integer
        If onerrflag Then On Error GoTo errorhandler
        NewDrawing(runrailfigure, False)
        FileName = StartupDir & "talrarel car template.crw"

        ReadDrawing(0, FileName, runrailfigure, cancelpaste, False, False, True, False)
        ' A failed read leaves CarsDrawingLoaded False and skips all template setup.
        If cancelpaste Then MsgBox("Could not read Runrail cars drawing" & vbCr & vbCr & FileName) : CarsDrawingLoaded = False : Exit Sub
        CarsDrawingLoaded = True
        Dim figurelength, carfignumber, subcountobjects, countobjects As Integer
        Dim figureactualx2, figureactualy2 As Single
        Dim alignxx, alignxz, alignxy, alignyx, alignyz, alignyy As Single
        Dim theanchorangle As Single
        Dim anchorcountpoint As Integer
        Dim carfigureobjects() As Integer
        alignxx = Talrarel.carlength
        alignxz = 0 : alignxy = 0
        alignyx = Talrarel.carlength
        alignyz = 0 : alignyy = 0
        figureactualy2 = Talrarel.carlength
        figureactualx2 = 0
        For countobjects = 10 To UBound(Drawings(runrailfigure).ObjectArray)
            If Drawings(runrailfigure).ObjectArray(countobjects).kc = 6 Then
                ReDim carfigureobjects(0)
                GetFigureObjects(0, runrailfigure, countobjects, carfigureobjects)
                For subcountobjects = 1 To CInt(carfigureobjects(0))
                    If Drawings(runrailfigure).ObjectArray(carfigureobjects(subcountobjects)).kc = 4 Then
                        theanchorangle = Drawings(runrailfigure).ObjectArray(countobjects).bz2
                        For figurelength = 1 To CInt(carfigureobjects(0))
                            carfignumber = carfigureobjects(figurelength)
                            CalcMatrix(Drawings(runrailfigure).ObjectArray(carfignumber), 1, figureactualx2, alignxx, alignxz, _
                            alignxy, alignyx, alignyz, alignyy, figureactualy2, theanchorangle)
                            GetMaxObjectSize(FormMain.PictureBox1, runrailfigure, carfignumber, _
                                             Drawings(runrailfigure).ObjectArray(carfignumber).bx1, Drawings(runrailfigure).ObjectArray(carfignumber).by1, _
                                             Drawings(runrailfigure).ObjectArray(carfignumber).bz1, Drawings(runrailfigure).ObjectArray(carfignumber).bx2, _
                                             Drawings(runrailfigure).ObjectArray(carfignumber).by2, Drawings(runrailfigure).ObjectArray(carfignumber).bz2)
                        Next figurelength
                        UpdateFigureBoundingBox(runrailfigure, countobjects)
                        ' Template numbers start at 1 and follow the order of the figures in the
                        ' drawing. CreateTrain takes cars from the start of this list.
                        copycarnewfigure += 1
                        ReDim Preserve CarTemplates(copycarnewfigure)
                        ReDim Preserve CarMasterTemplates(copycarnewfigure)
                        CarTemplates(copycarnewfigure).FigureNumber = countobjects
                        CarTemplates(copycarnewfigure).AnchorPointNumber = carfigureobjects(subcountobjects)
                        ' dummy receives the row of the new copy, which is then searched for its
                        ' own anchor.
                        CopyObject(runrailfigure, countobjects, 0, 0, 0, False, False, dummy, False)
                        ReDim carfigureobjects(0)
                        GetFigureObjects(0, runrailfigure, dummy, carfigureobjects)
                        For anchorcountpoint = 1 To CInt(carfigureobjects(0))
                            If Drawings(runrailfigure).ObjectArray(carfigureobjects(anchorcountpoint)).kc = 4 Then
                                CarMasterTemplates(copycarnewfigure).AnchorPointNumber = carfigureobjects(anchorcountpoint)
                                Exit For
                            End If
                        Next anchorcountpoint
                        CarMasterTemplates(copycarnewfigure).FigureNumber = dummy
                        ' Only the first kc 4 member of each figure is used as its anchor.
                        Exit For
                    End If
                Next subcountobjects
            End If
        Next countobjects
        Dim countstyles As Integer
        For countstyles = 1 To UBound(Drawings(runrailfigure).StyleArray)
            ' Style width and height are treated as multiples of carlength and are scaled here.
            Drawings(runrailfigure).StyleArray(countstyles).StyleWidth = Drawings(runrailfigure).StyleArray(countstyles).StyleWidth * Talrarel.carlength
            Drawings(runrailfigure).StyleArray(countstyles).StyleHeight = Drawings(runrailfigure).StyleArray(countstyles).StyleHeight * Talrarel.carlength
        Next countstyles
        ResetRunrail(CurrentDrawingIndex)
        Exit Sub
errorhandler:
        ErrorHandler(Err, localerrline, "Runrail Template Setup")
        ' Errors are reported and then skipped, so setup continues with the next statement.
        Resume Next
    End Sub
    ''' <summary>
    ''' Prepares run mode for a drawing. It stops the timer, sets carratio and calclength, and finds
    ''' turnouts if none are stored, otherwise just drawing them. It then rebuilds the paths of
    ''' placed trains, repositions the free car figures, and restores both speed sliders and the
    ''' timer from the stored speeds. The 3D view's controls follow the train chosen there.
    ''' </summary>
    Public Sub RunRailActivate(ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        FormMain.Timer1.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        carratio = 48
        calclength = (Talrarel.carlength + Talrarel.couplerlength) / carratio
        endflag = 0
        ToolSetup.TracerType = 0 : ToolSetup.DimensionStyle = 0
        LastTrainTime = 0
        If UBound(Drawings(DrawingIndex).ObjectArray) > 0 Then
            If Drawings(DrawingIndex).Switches Is Nothing Then
                FindSwitches()
            ElseIf UBound(Drawings(DrawingIndex).Switches) = 0 Then
                FindSwitches()
            Else
                DrawSwitches()
            End If
        End If
        ' With no track arrays at all, paths are built fresh. If either track already has points,
        ' placed trains continue from their stored heads. Empty arrays also get fresh paths.
        ' GetNewTrainPaths acts only on placed trains.
        If TrackDrawings(DrawingIndex).Tracks(1).track Is Nothing And TrackDrawings(DrawingIndex).Tracks(2).track Is Nothing Then
            GetNewTrainPaths(DrawingIndex, True)
        ElseIf UBound(TrackDrawings(DrawingIndex).Tracks(1).track) > 0 Or UBound(TrackDrawings(DrawingIndex).Tracks(2).track) > 0 Then
            GetNewTrainPaths(DrawingIndex, False)
        Else
            GetNewTrainPaths(DrawingIndex, True)
        End If
        RunrailFreeCarUpdate(DrawingIndex)
        If Drawings(DrawingIndex).Trains(1).Speed > 0 Then
            ' The slider value is 90 minus the speed, so a speed of 30 shows as 60. A positive
            ' speed also starts the timer.
            FormMain.Speed.Value = 90 - Drawings(DrawingIndex).Trains(1).Speed
            FormMain.Timer1.Enabled = True
        Else
            FormMain.Speed.Value = 90
        End If
        If Drawings(DrawingIndex).Trains(2).Speed > 0 Then
            FormMain.Speed2.Value = 90 - Drawings(DrawingIndex).Trains(2).Speed
            FormMain.Timer1.Enabled = True
        Else
            FormMain.Speed2.Value = 90
        End If
        If Talrarel.View3d Then
            If Form3d1.RadioButton4.Checked Then CurrentTrainIndex = 1 Else CurrentTrainIndex = 2
            Form3d1.TrackBar1.Value = Drawings(DrawingIndex).Trains(CurrentTrainIndex).Speed
            Form3d1.TrackBar2.Value = Drawings(DrawingIndex).Trains(CurrentTrainIndex).Reserved1
            Form3d1.Panel3.Visible = True
            Form3d1.Render()
        End If
    End Sub
    ''' <summary>
    ''' Creates empty track and train data for a drawing. Both track arrays hold only slot 0 and
    ''' FreeCars is empty. Each train starts unplaced (CurrentX and CurrentY 0) and stopped, with
    ''' the engine as car 1 at track position 1, moving forward with PointDirection -1. CreateTrain
    ''' then gives it cars. Index 0 of Trains and Tracks is not used.
    ''' </summary>
    Public Sub ResetRunrail(ByVal TheDrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        ' TrackDrawings is grown here, never shrunk.
        If TrackDrawings Is Nothing Then
            ReDim TrackDrawings(TheDrawingIndex)
        Else
            If TheDrawingIndex > UBound(TrackDrawings) Then ReDim Preserve TrackDrawings(TheDrawingIndex)
        End If
        ReDim TrackDrawings(TheDrawingIndex).Tracks(2)
        ReDim TrackDrawings(TheDrawingIndex).Tracks(1).track(0)
        ReDim TrackDrawings(TheDrawingIndex).Tracks(2).track(0)
        ReDim Drawings(TheDrawingIndex).FreeCars(0)
        ReDim Drawings(TheDrawingIndex).Trains(2)
        ReDim Drawings(TheDrawingIndex).Trains(1).Cars(0)
        ReDim Drawings(TheDrawingIndex).Trains(2).Cars(0)
        For i = 1 To TotalRunrailTrains
            Drawings(TheDrawingIndex).Trains(i).EnginePosition = 1
            Drawings(TheDrawingIndex).Trains(i).ForwardReverse = 1
            Drawings(TheDrawingIndex).Trains(i).PointDirection = -1
            Drawings(TheDrawingIndex).Trains(i).TrackPosition = 1
            Drawings(TheDrawingIndex).Trains(i).CurrentX = 0
            Drawings(TheDrawingIndex).Trains(i).CurrentY = 0
            Drawings(TheDrawingIndex).Trains(i).Speed = 0
            CreateTrain(i, TheDrawingIndex)
        Next i
    End Sub
    ''' <summary>
    ''' Gives a train one car per template, up to 5, taken from CarTemplates in order. Both trains
    ''' therefore use the same template figures, which is why each car's figure is moved into place
    ''' just before it is drawn.
    ''' </summary>
    Public Sub CreateTrain(ByVal ThisTrainIndex As Integer, ByVal drawingindex As Integer)
        Dim trainpointer As Integer
        Dim positions(0) As Integer
        If onerrflag Then On Error Resume Next
        trainpointer = UBound(CarTemplates)
        If trainpointer > 5 Then trainpointer = 5
        ReDim Preserve Drawings(drawingindex).Trains(ThisTrainIndex).Cars(trainpointer)
        For countobjects = 1 To trainpointer
            With Drawings(drawingindex).Trains(ThisTrainIndex)
                .Cars(countobjects).FigureNumber = CarTemplates(countobjects).FigureNumber
                .Cars(countobjects).AnchorPointNumber = CarTemplates(countobjects).AnchorPointNumber
                .Cars(countobjects).phix = 0
            End With
        Next countobjects
    End Sub
    ''' <summary>
    ''' Rebuilds the path of every placed train, passing its current head to FindPath as the point
    ''' at which to search for a track object. NewPath chooses between a fresh path and a
    ''' continuation of the old point order.
    ''' </summary>
    Public Sub GetNewTrainPaths(ByVal ThisDrawingIndex As Integer, ByVal NewPath As Boolean)
        Dim thisobject As Integer
        With Drawings(ThisDrawingIndex)
            For thisobject = 1 To TotalRunrailTrains
                If .Trains(thisobject).CurrentX <> 0 Or .Trains(thisobject).CurrentY <> 0 Then
                    FindPath(ThisDrawingIndex, .Trains(thisobject).CurrentX, .Trains(thisobject).CurrentY, thisobject, NewPath)
                End If
            Next thisobject
        End With
    End Sub
    ''' <summary>
    ''' Moves and turns each free car's template figure to the car's stored position and angle, the
    ''' same way TrainCarPositionTranslate does for a single car.
    ''' </summary>
    Public Sub RunrailFreeCarUpdate(ByVal ThisDrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        Dim figureanchorrotation, figureactualx1, figureactualy1, figureactualz1 As Single
        Dim totalrasterarray() As Integer
        Dim carindex, object2, runrailfigurenumber As Integer
        With Drawings(ThisDrawingIndex)
            For carindex = 1 To UBound(.FreeCars)
                ReDim totalrasterarray(0)
                GetFigureObjects(0, runrailfigure, .FreeCars(carindex).FigureNumber, totalrasterarray)
                figureactualx1 = .FreeCars(carindex).carx1 - Drawings(runrailfigure).ObjectArray(.FreeCars(carindex).AnchorPointNumber).x1
                figureactualy1 = .FreeCars(carindex).cary1 - Drawings(runrailfigure).ObjectArray(.FreeCars(carindex).AnchorPointNumber).y1
                figureactualz1 = .FreeCars(carindex).carz1 - Drawings(runrailfigure).ObjectArray(.FreeCars(carindex).AnchorPointNumber).z1
                For object2 = 1 To CInt(totalrasterarray(0))
                    AddDxyToObject(Drawings(runrailfigure).ObjectArray(totalrasterarray(object2)), figureactualx1, figureactualy1, figureactualz1)
                Next object2
                runrailfigurenumber = Drawings(ThisDrawingIndex).FreeCars(carindex).FigureNumber
                figureanchorrotation = Drawings(ThisDrawingIndex).FreeCars(carindex).phix - Drawings(runrailfigure).ObjectArray(runrailfigurenumber).FontSize
                Drawings(runrailfigure).ObjectArray(runrailfigurenumber).FontSize = Drawings(ThisDrawingIndex).FreeCars(carindex).phix
                RotateObject(runrailfigure, runrailfigurenumber, 0, Drawings(runrailfigure).ObjectArray(Drawings(ThisDrawingIndex).FreeCars(carindex).AnchorPointNumber).x1, _
                Drawings(runrailfigure).ObjectArray(Drawings(ThisDrawingIndex).FreeCars(carindex).AnchorPointNumber).y1, Drawings(runrailfigure).ObjectArray(.FreeCars(carindex).AnchorPointNumber).z1, figureanchorrotation)
            Next carindex
        End With
    End Sub
    ''' <summary>
    ''' Draws the car's template figure from the runrailfigure drawing where
    ''' TrainCarPositionTranslate last put it. It then appends the figure's triangles and lines to
    ''' RunrailTriangles and RunrailLines.
    ''' </summary>
    Public Sub DrawCar(ByVal g As System.Drawing.Graphics, ByVal TheCar As RunrailCarsType)
        Dim yoffset As Single
        Dim selectedarray(4) As PointF
        Dim ThisPen As New Pen(Color.Yellow)
        Dim LocalMatrix(0) As Integer
        If onerrflag Then On Error Resume Next
        yoffset = GetYoffset(CurrentDrawingIndex)
        SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)

        DrawFigureTotal(0, runrailfigure, TheCar.FigureNumber, g, ThisPen, FormMain.PictureBox1.ClientSize.Width, _
                         FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, _
                         CInt(Drawings(CurrentDrawingIndex).DrawScreen.CornerZ), _
                         Drawings(CurrentDrawingIndex).DrawScreen.CRScale, True)
        CalcCarTriangles(RunrailTriangles, RunrailLines, TheCar.FigureNumber)
        ThisPen.Dispose()
    End Sub
    ''' <summary>
    ''' Places a label next to the car. Within a quarter turn of zero heading, the label starts from
    ''' the rear point offset by fractions of carlength. Otherwise it starts from the front point,
    ''' with the angle turned by PI so the text is not upside down. The angle is scaled by a fixed
    ''' factor and negated for DrawText. The text is black when the fill colour's red, green and
    ''' blue sum to more than 384, and white otherwise.
    ''' </summary>
    Private Sub DrawCarID(ByVal TheCar As RunrailCarsType, ByVal fillcolor As Integer, ByVal g As System.Drawing.Graphics, ByVal yoffset As Single)
        Dim tangle, tempx1, tempy1, p1, p2 As Single
        Dim ThisObject As ObjectType
        Dim LocalPen As Pen
        p2 = 0.2 * Talrarel.carlength * Cos(TheCar.phix) + 0.1 * Talrarel.carlength * Sin(TheCar.phix)
        p1 = 0.2 * Talrarel.carlength * Sin(-TheCar.phix) + 0.1 * Talrarel.carlength * Cos(TheCar.phix)
        tangle = TheCar.phix
        If -PI32 / 2 < tangle And tangle < PI32 / 2 Then
            tempx1 = TheCar.carx3 + p1
            tempy1 = TheCar.cary3 + p2
        Else
            tangle = tangle - PI
            tempx1 = TheCar.carx1 - p1
            tempy1 = TheCar.cary1 - p2
        End If
        tangle = -tangle * 57.29577952
        LocalPen = New Pen(Color.Yellow)
        LocalPen.Color = Color.FromArgb(fillcolor)
        If CInt(LocalPen.Color.R) + LocalPen.Color.G + LocalPen.Color.B > 384 Then LocalPen.Color = Color.Black Else LocalPen.Color = Color.White
        With ThisObject
            .x1 = tempx1 : .y1 = tempy1
            .FontName = Talrarel.FontName : .FontSize = Talrarel.carlength * 0.2
            .Rotation = tangle : .text = "1234"
        End With
        DrawText(ThisObject, g, LocalPen, yoffset, False)
        LocalPen.Dispose()
    End Sub
    ''' <summary>
    ''' Pauses or resumes both trains of a drawing. Pausing stores both speeds in static variables,
    ''' stops the timer and zeroes each train. Resuming starts the timer and reapplies the stored
    ''' speeds through ScrollTrainSpeed, which stops the timer again if both were 0.
    ''' </summary>
    Public Sub StopStartTrain(ByVal thisindex As Integer, ByVal StopStartType As Boolean)
        Static Speed1, Speed2 As Integer
        If onerrflag Then On Error Resume Next
        If StopStartType Then
            FormMain.Timer1.Enabled = True : ScrollTrainSpeed(Speed1, thisindex, 1, False, False)
            ScrollTrainSpeed(Speed2, thisindex, 2, False, False)
        Else
            'store current train speed
            Speed1 = Drawings(thisindex).Trains(1).Speed
            Speed2 = Drawings(thisindex).Trains(2).Speed
            FormMain.Timer1.Enabled = False
            ZeroTrain(1, thisindex)
            ZeroTrain(2, thisindex)
        End If
    End Sub
    ''' <summary>
    ''' Rediscovers turnouts with both trains paused, so no tick runs while the switch list and
    ''' paths are rebuilt. Paths then continue from each train's head and the drawing is redrawn.
    ''' The trains stay stopped afterwards.
    ''' </summary>
    Public Sub FindAllTurnouts()
        If onerrflag Then On Error Resume Next
        Cursor.Current = Cursors.WaitCursor
        StopStartTrain(CurrentDrawingIndex, False)
        FindSwitches()
        GetNewTrainPaths(CurrentDrawingIndex, False)
        DrawDrawing(CurrentDrawingIndex)
    End Sub
End Module
