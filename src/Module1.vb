' Startup, command dispatch and screen-state upkeep for the drawing editor, all working on shared
' globals such as Drawings, CurrentDrawingIndex, MasterRow, MasterCol, HighlightObject and
' FoundObjectRow. InitializeTalrarel has to run first: it fixes StartupDir, runs the license file
' check, and loads the symbol table, the cursors and the font that later code relies on.
' MasterControl then runs the command chosen by MasterRow and MasterCol, passes work to the
' command routines, and afterwards redraws the regions they report and brings the cursor,
' dimension buttons, object grid, drawing tree and Edit menu up to date through the helpers
' further down. Scrolling shifts the buffered picture and redraws only the strip it exposes. The
' grid, tree and settings helpers copy drawing and preference state into form controls and
' My.Settings and back.
Option Explicit On
Imports System.Drawing.Text

Module Module1
    ''' <summary>
    ''' Box shared by three parts of MasterControl: column 101 passes it to CommandFence,
    ''' GetObjectBox writes into it when a command leaves origobject set, and ScaleBox enlarges it
    ''' by 1.5 for the mark-all redraw.
    ''' </summary>
    Dim SelectionBox As BoxType
    ''' <summary>
    ''' The one 3D view form, created with the module; MasterControl calls its Render on a reset
    ''' pass when the current drawing's View3dChanged flag and Talrarel.View3d are both True.
    ''' </summary>
    Public Form3d1 As New Form3d
    ''' <summary>
    ''' Reentrancy guards for Scrolling, SetUpObjectDGV, SetUpEditObjectDGV and SetupDrawingTree.
    ''' Each routine returns at once while its own flag is True and clears the flag when it
    ''' finishes, so a call made while an update is still running is dropped rather than nested.
    ''' </summary>
    Dim ScrollingBusy, ObjectDgvBusy, EditObjectDgvBusy, DrawingTreeBusy As Boolean
    ''' <summary>
    ''' With LastMasterCol, holds the command cell seen on the previous MasterControl pass;
    ''' SetUpDimensionButtons runs only when MasterRow or MasterCol differs from these, so the
    ''' toolbar is not rebuilt on every pass.
    ''' </summary>
    Dim LastMasterRow As Integer
    ''' <summary>
    ''' Timer1's Enabled state, saved by SetupDrawingTree before it stops the timer for a rebuild
    ''' and put back when the rebuild ends.
    ''' </summary>
    Dim TimerWasEnabled As Boolean
    Dim LastMasterCol As Integer

    ''' <summary>
    ''' Runs once at startup, in stages marked by StartupStep 11, 22, 33 and 44, each shown in a
    ''' message box when debugMsg is True. Order matters: StartupDir must end in a backslash before
    ''' the help, symbol and cursor paths are built from it. The license check can switch DemoMode
    ''' to 30 and then rejoins at KeyByPass, so arrays, symbols, cursors and the font load in both
    ''' modes. Each phase installs its own On Error target, so a failure goes to the handler for
    ''' that phase rather than to FileError.
    ''' </summary>
    Public Sub InitializeTalrarel()
        On Error GoTo FileError
        '*****************************************************************************
        'all initialization of main variables is done here
        '*****************************************************************************
        Dim sum As Double, yx As Single
        Dim total As Double, CornerX As Double
        Dim symbolnum As Integer
        StartupStep = 11
        If debugMsg Then MsgBox("Initialize")
        ' Other routines in this module install their On Error handlers only when onerrflag is
        ' True, so setting it here turns that error handling on for the rest of the run.
        onerrflag = True : onerrflag2 = True
        Talrarel.DemoMode = 0
        Dim thisItem As System.Drawing.FontFamily

        ' Only the first command-line argument is kept in StartupCommand, because Exit For stops
        ' after it; with no arguments StartupCommand is left as it was.
        For Each thiscommand In My.Application.CommandLineArgs
            StartupCommand = thiscommand.ToString
            Exit For
        Next 'thiscommand
        StartupDir = _
        System.Windows.Forms.Application.StartupPath
        StartupStep = 22
        If debugMsg Then MsgBox("App Folder: " & StartupDir)
        ServerPath = "http://updates.cadtracks.example/updates10/"
        ' Adds a trailing backslash when it is missing, so that the names appended below (help
        ' file, symbol file, cursors folder) form valid paths.
        If Right(StartupDir, 1) <> "\" Then StartupDir = RTrim(StartupDir) & "\"
        ' The help file is expected in StartupDir; its path is only built here, and nothing checks
        ' that the file exists.
        HelpFilePath = StartupDir & "cr10help1a.chm"
        Dim Open1070error As Boolean = False
        ' DemoMode and Open1070error were just set to 0 and False, so with onerrflag True the
        ' license check always runs with OpenError as its handler; with onerrflag False the check
        ' is skipped by jumping to KeyBypass.
        If onerrflag And Talrarel.DemoMode = 0 And Open1070error = False Then
            On Error GoTo OpenError
        Else
            GoTo KeyBypass
        End If
' Target of Resume Retry1070 from OpenError. Channel 5 is closed first, so a retry after a failed
' open or read does not hit a file number that is still open.
Retry1070:
        FileClose(5)
        FileName = Environ("systemroot") & "\system32\ven1070c.dl1"
        ' Four numbers are read in order from the file on channel 5; a missing file or an
        ' unreadable field raises an error that goes to OpenError.
        FileOpen(5, FileName, OpenMode.Input)
        Input(5, total)
        Input(5, yx)
        Input(5, sum)
        Input(5, CornerX)
        FileClose(5)

        ' The first and third values are added, divided by 3 and truncated with Int, and the
        ' result must equal the fourth value; any mismatch goes to OpenErrorBypass and demo mode.
        sum = Int((total + sum) / 3)
        If sum <> CornerX Then GoTo OpenErrorBypass
' The licensed path and the demo path both arrive here, and FileError becomes the handler again
' for the loading steps that follow.
KeyByPass:
        On Error GoTo FileError
        ' FilesOpened gets slots 0 to 4, of which CopyMySettings copies 1 to 4 as recent files;
        ' View3dChanged is indexed by drawing index, from 0 to 7.
        ReDim Talrarel.FilesOpened(4)
        ReDim Talrarel.View3dChanged(7)
        ReDim View3d.ViewData(4)
        'open talrarelsymbols.crl

        Dim a As String = ""
        Dim SymbolLine As String = ""
        ' Symbol file layout, as read below: lines starting with * are skipped, the first other
        ' line gives the number of symbols, and each symbol then has a point-count line followed
        ' by that many X and Y fields.
        FileName = StartupDir & "TalrarelSymbols.crl"
        FileOpen(5, FileName, OpenMode.Input)
        Do While Not EOF(5)
            Input(5, SymbolLine)
            ' Val of the first non-comment line is the symbol count. A non-numeric line gives 0,
            ' which leaves the For loop below empty and the table with no symbols.
            If Left(SymbolLine, 1) <> "*" Then symbolnum = Val(SymbolLine) : Exit Do
        Loop
        ' The loop fills rows 1 to symbolnum. Column 0 keeps the point count in its X field and
        ' columns 1 to 10 hold the points, so a symbol may have at most 10 points; a larger count
        ' indexes past the array and ends up in FileError.
        ReDim symbols(symbolnum, 10)
        For i = 1 To symbolnum
            ' Comment lines are skipped only before each point count, not between the coordinate
            ' fields that follow it.
            Do While Not EOF(5)
                Input(5, a)
                If Left(a, 1) <> "*" Then Exit Do
            Loop
            Dim a1 As Integer = Val(a)
            symbols(i, 0).X = a1
            For j = 1 To a1
                Input(5, symbols(i, j).X)
                Input(5, symbols(i, j).Y)
            Next j
        Next i
        FileClose(5)
        StartupStep = 33
        If debugMsg Then MsgBox("Initialize Symbols")
        ' From here on a cursor that fails to load ends the program, because every cursor file
        ' below is required.
        If onerrflag Then On Error GoTo CursorError
        FileName = StartupDir & "cursors\cursagln.cur"
        ' Each cursor is loaded from the cursors subfolder of StartupDir; New Cursor throws on a
        ' missing or unreadable file, which jumps to CursorError.
        CRCursors.LengthAngleCursor _
        = New Cursor(StartupDir & "cursors\cursagln.cur")
        CRCursors.AngleRadiusCursor _
        = New Cursor(StartupDir & "cursors\cursagrd.cur")
        CRCursors.AngleCursor _
        = New Cursor(StartupDir & "cursors\cursang.cur")
        CRCursors.ElevationCursor _
        = New Cursor(StartupDir & "cursors\curselev.cur")
        CRCursors.HandCursor _
        = New Cursor(StartupDir & "cursors\curshand.cur")
        CRCursors.LengthCursor _
        = New Cursor(StartupDir & "cursors\curslen.cur")
        CRCursors.LengthRadiusCursor _
        = New Cursor(StartupDir & "cursors\curslnrd.cur")
        CRCursors.RadiusCursor _
        = New Cursor(StartupDir & "cursors\cursrad.cur")
        CRCursors.OrthoCursor _
        = New Cursor(StartupDir & "cursors\ortho.cur")
        CRCursors.PointLength _
        = New Cursor(StartupDir & "cursors\pointlen.cur")
        CRCursors.RotateCursor _
        = New Cursor(StartupDir & "cursors\rotate.cur")
        CRCursors.FenceCursor _
       = New Cursor(StartupDir & "cursors\zoom_fen.cur")

        MaxOpenDrawings = 5
        If onerrflag Then On Error GoTo FontError
        ' An empty or all-space FontName from the settings falls back to Times New Roman before
        ' the installed fonts are searched.
        If LTrim(Talrarel.FontName) = "" Then _
        Talrarel.FontName = "Times New Roman"
        Dim InstalledFonts As New InstalledFontCollection

        Dim name As String, fontfound As Boolean

        name = ""
        ' A family is considered only when it offers Regular, Bold and Italic styles, and its name
        ' must then equal FontName; the first match sets fontfound and ends the search.
        For Each thisItem In InstalledFonts.Families
            name = thisItem.Name
            If thisItem.IsStyleAvailable(FontStyle.Regular) _
          And thisItem.IsStyleAvailable(FontStyle.Bold) _
          And thisItem.IsStyleAvailable(FontStyle.Italic) Then
                If Talrarel.FontName = thisItem.Name Then fontfound = True : Exit For
            End If
        Next thisItem

        If fontfound = False Then
            Beep()
            ' StartUp is sent back only while started is False, so the startup form does not cover
            ' the message box that follows.
            If started = False Then StartUp.SendToBack()
            MsgBox("Could not find Prefered font." _
            & vbCr & "Please select a font available on this system using the Preferences Dialog box" _
            & vbCr & vbCr & "Defaulting to Arial Font", , "Talrarel Startup Message")
            ' If there is no match, Arial becomes the font, as the message box says.
            Talrarel.FontName = "Arial"
        End If
        StartupStep = 44
        If debugMsg Then MsgBox("Font: " & Talrarel.FontName)
        ' The normal path ends here, so control does not fall into the handler blocks below.
        Exit Sub
' Any cursor failure is fatal: the message shows FileName, and End stops the whole program at
' once.
CursorError:
        Beep()
        If started = False Then StartUp.SendToBack()
        MsgBox("A critical component cound not be found or read:" _
            & vbCr & vbCr & FileName _
            & vbCr & vbCr & "Ending Talrarel", , "Talrarel Startup Message")
        End
StartupExit:
        Exit Sub
' Reached when opening or reading the check file fails. Each visit adds one to OErrorCount and
' retries at Retry1070, and once the count is above 3 the next failure resumes at OpenErrorBypass.
' The read is therefore tried five times in all: the first attempt plus four retries.
OpenError:
        Dim OErrorCount As Integer
        If OErrorCount > 3 Then
            Resume OpenErrorBypass
        End If
        OErrorCount = OErrorCount + 1
        Resume Retry1070

' Also reached straight from a value mismatch. DemoMode 30 marks demo mode for the rest of the
' run, channel 5 is closed in case the failure left it open, and GoTo KeyByPass rejoins the normal
' loading path.
OpenErrorBypass:
        Beep()
        If started = False Then StartUp.SendToBack()
        Dim msg1 As Integer = MsgBox("Could not verify License." _
        & vbCr & vbCr & "Starting In Demo Mode", , "Talrarel Startup Message")
        FileClose(5)
        Talrarel.DemoMode = 30
        GoTo KeyByPass
' Any error during the font search lands here. FontName becomes System, and Resume StartupExit
' both clears the error and leaves the Sub, so the StartupStep 44 marker is not set.
FontError:
        Talrarel.FontName = "System"
        Beep()
        If started = False Then StartUp.SendToBack()
        MsgBox("Could not Identify any TrueType Fonts" _
            & vbCr & vbCr & "Please select a font available on this system using the Preferences Dialog box" _
            & vbCr & vbCr & "Defaulting to System Fonts", , "Talrarel Startup Message")
        Resume StartupExit
' General handler for the loading steps. ErrorHandler reports Err and Erl, then Resume Next
' carries on with the next statement, so a bad line in the symbol file does not stop startup.
FileError:
        ErrorHandler(Err, Erl, "Main Startup")
        Resume Next
    End Sub

    ''' <summary>
    ''' Drives the current user command. Each pass runs the command picked by MasterRow and
    ''' MasterCol, and the Do loop repeats while ResetFlagMC is True at the end of a pass; one
    ''' example is column 17 rejecting a non-figure object. A reset pass first clears flags, the
    ''' highlight and the local redraw markers. After the dispatch, the markers the commands leave
    ''' (AskMarkAllFlag, origobject, abox, bbox, cbox, redrawsymbol) decide what is redrawn, and the
    ''' cursor, toolbar, tree and menu are then brought in line.
    ''' </summary>
    Public Sub MasterControl(ByVal ResetFlagMC As Boolean)
        '*****************************************************************************
        '  This program is the main loop for processing commands. It is content driven
        '  It processes master controls and drag objects
        '*****************************************************************************
        Dim abox, bbox, cbox As Integer
        ' With abox, bbox and cbox above, these locals collect what the commands report back. When
        ' AskMarkAllFlag is True the SelectionBox area is redrawn at 1.5 times its size, and each
        ' positive box value is passed to DrawObjectWindowMultiple; each marker is cleared once it
        ' has been used.
        Dim AskMarkAllFlag As Boolean
        ' When a command leaves origobject set, it is passed with SelectionBox to GetObjectBox
        ' after the dispatch and is then set back to 0.
        Dim origobject As Integer
        Dim thisbutton As Boolean
        ' Set by RunRail column 4 or by any of the redraw markers; the TotalRefresh near the end
        ' of the pass depends on it.
        Dim redrawsymbol As Boolean
        ' With onerrflag True any error goes to ErrorHandler, which reports it and resumes at the
        ' next statement.
        If onerrflag Then On Error GoTo ErrorHandler
        Do
            ' Start-of-command reset. ResetFlagMC is cleared here, so the loop ends after this
            ' pass unless something sets it True again.
            If ResetFlagMC Then
                ZeroFlags()
                ResetFlagMC = False
                abox = 0 : bbox = 0 : cbox = 0
                origobject = 0 : AskMarkAllFlag = False
                GetAutoButton(1, thisbutton)
                If FoundObjectRow > 0 And thisbutton = True Then
                    'undo previous highlight
                    SetHighlightObject(FoundObjectRow)
                    FoundObjectRow = 0
                End If
                ' Columns 2 to 17 act at once on a highlight, so their own result is not kept highlighted.
                If MasterRow = 1 And MasterCol > 1 And MasterCol < 18 Then FoundObjectRow = 0 : HighlightObject = 0
                ' With AutoFind off the whole screen is refreshed on every reset. For that reason
                ' the redraw at the end of a pass is skipped when ResetFlagMC is True and AutoFind
                ' is False: the next pass will begin with this refresh anyway.
                If Talrarel.AutoFind = False Then TotalRefresh()
                ' The 3D form is rendered again only when the current drawing's 3D view has been
                ' marked as changed and the 3D view is turned on.
                If Talrarel.View3dChanged(CurrentDrawingIndex) = True And Talrarel.View3d = True Then Form3d1.Render()
            End If

            ' FoundObjectRow from the previous pass becomes the highlight and is then cleared,
            ' unless it was just entered (enterflag) or found by a Shift press for the command.
            If FoundObjectRow > 0 Then
                HighlightObject = FoundObjectRow
            End If
            If enterflag = 0 And MouseDownShift Mod 2 = 0 Then FoundObjectRow = 0
            ' A drag takes priority over the command table. It is handled only when a picture was
            ' dragged, a drag row exists and an object is highlighted; dragflag 3 is moved to 4
            ' before the call, as in the column 1 branches below.
            If PicDragged > 0 And DragObjectRow > 0 And HighlightObject > 0 Then
                'an object was dragged
                'being a drag object, it must first be selected
                If dragflag = 3 Then dragflag = 4
                CommandDrag(ResetFlagMC, origobject, AskMarkAllFlag, abox, FoundObjectRow)
                'return : got to master control : do master control with fresh click
            Else
                'this is where the master control is selected and issues the instructions to the tools that use the master control

                Select Case MasterRow
                    ' Row 1 is the drawing tool row. Column 1 is selection and drag. When an
                    ' object is highlighted, most columns from 2 to 17 act on it through
                    ' DragToolCommand; with nothing highlighted, they start the column's own
                    ' command instead.
                    Case Is = 1
                        ' For column 1 with a highlight the drag runs here, and Exit Select leaves
                        ' the MasterRow Select, skipping the column table below and going straight
                        ' to the redraw steps.
                        If MasterCol = 1 And HighlightObject > 0 Then
                            Select Case MasterCol
                                Case Is = 1
                                    If dragflag = 3 Then dragflag = 4
                                    CommandDrag(ResetFlagMC, origobject, AskMarkAllFlag, abox, FoundObjectRow)
                                    'return : got to master control : do master control with fresh click
                                Case Else
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'does the normal tool
                            End Select
                            Exit Select
                        End If
                        Select Case MasterCol
                            Case Is = 1
                                'select object
                                If dragflag = 3 Then dragflag = 4
                                CommandDrag(ResetFlagMC, origobject, AskMarkAllFlag, abox, FoundObjectRow)
                                'return : got to master control : do master control with fresh click
                            Case Is = 2
                                If HighlightObject > 0 Then
                                    'delete object
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    'delete drawing
                                    CommandDelete(ResetFlagMC)
                                End If
                            Case Is = 3
                                If HighlightObject > 0 Then
                                    'Copy Object
                                    FoundObjectRow = 0
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    'new drawing
                                    CommandCopy(ResetFlagMC, origobject, AskMarkAllFlag, abox, FoundObjectRow)
                                End If
                            Case Is = 5
                                If HighlightObject > 0 Then
                                    'Locked Object
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    'so be it
                                    CommandChange(ResetFlagMC, abox, FoundObjectRow)
                                End If
                            ' Columns 6 to 9 share one branch, and only the DragToolCommand call
                            ' receives MasterCol to tell them apart.
                            Case 6 To 9
                                If HighlightObject > 0 Then
                                    'do a matrix object
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    ' make object a matrix object
                                    CommandMatrixChange(ResetFlagMC, FoundObjectRow)
                                End If
                            Case Is = 10
                                If HighlightObject > 0 Then
                                    'isolate a circle and do a reverse move
                                    'future : topology reverse
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    'make a circle reverse
                                    CircleReverse(ResetFlagMC, abox, FoundObjectRow)
                                End If
                            Case Is = 11 'divide into segments
                                If HighlightObject > 0 Then
                                    'isolate object and do an divide into segments
                                    'future : topology segment divide
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    'make a Divide Into Segments
                                    DivideIntoSegments(ResetFlagMC, FoundObjectRow)
                                End If
                            Case Is = 12
                                If HighlightObject > 0 Then
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    'Divide At Spacing
                                    DivideAtSpacing(ResetFlagMC, FoundObjectRow, 1)
                                End If
                            Case Is = 13
                                ' Elevate with a highlight runs in two steps. CommandElevate runs
                                ' first as if Enter had been pressed at step 1 on the drag row,
                                ' then dragflag 11 hands over to CommandDrag. popupx is 2 when
                                ' PopupToolbarLocate is True and 0 otherwise, while the branch
                                ' with nothing highlighted passes 1.
                                If HighlightObject > 0 Then
                                    'elevate object drag process
                                    enterflag = 1 'force enter to start

                                    ToolSetup.CommandStep = 1
                                    FoundObjectRow = DragObjectRow
                                    Dim popupx As Integer = 0
                                    If PopupToolbarLocate = True _
                                    Then popupx = 2
                                    CommandElevate(ResetFlagMC, abox, FoundObjectRow, popupx)
                                    dragflag = 11
                                    ' CommandDrag receives throwaway locals here, so its outputs
                                    ' cannot change this pass's redraw markers. ResetFlagMC is
                                    ' then forced False, which ends the loop after this pass.
                                    Dim Xdragflag As Boolean, Xorigobject As Integer
                                    Dim XAskMarkAllFlag As Boolean, Xabox, Xzbox As Integer
                                    CommandDrag(Xdragflag, Xorigobject, XAskMarkAllFlag, Xabox, Xzbox)
                                    ResetFlagMC = False
                                Else
                                    'elevate no object start
                                    CommandElevate(ResetFlagMC, abox, FoundObjectRow, 1)
                                End If
                            Case Is = 14
                                ' Figure drag. FigNumber and FoundObjectRow both take
                                ' DragObjectRow, and FigurePopUp runs with AskMarkAllFlag cleared.
                                ' dragflag 11 and CommandDrag then follow as in column 13, and the
                                ' loop is ended with ResetFlagMC False.
                                If HighlightObject > 0 Then
                                    'unSelected Figure Drag Process
                                    enterflag = 1 'force enter to start
                                    ToolSetup.CommandStep = 1
                                    FoundObjectRow = DragObjectRow
                                    FigNumber = DragObjectRow
                                    FoundObjectRow = FigNumber
                                    AskMarkAllFlag = False
                                    FigurePopUp(AskMarkAllFlag, FigNumber, FoundObjectRow, 0)
                                    dragflag = 11
                                    Dim Xorigobject As Integer
                                    Dim Xabox, Xzbox As Integer
                                    AskMarkAllFlag = False
                                    Xorigobject = 0
                                    CommandDrag(AskMarkAllFlag, Xorigobject, False, Xabox, Xzbox)
                                    ResetFlagMC = False
                                Else
                                    'Figure Start Editing
                                    CommandFigure(ResetFlagMC, origobject, AskMarkAllFlag, abox, bbox, FoundObjectRow)
                                End If
                            Case Is = 15
                                If HighlightObject > 0 Then
                                    DragToolCommand(MasterCol, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    'Figure Create
                                    FigureCreate(ResetFlagMC, FoundObjectRow)
                                End If
                            Case Is = 16
                                If HighlightObject > 0 Then
                                    'Figure Edit
                                    DragToolCommand(16, abox, FoundObjectRow, 0) 'do the normal tool
                                Else
                                    'Figure Edit
                                    CommandFigure(ResetFlagMC, origobject, AskMarkAllFlag, abox, bbox, FoundObjectRow)
                                End If
                            Case Is = 17
                                ' Column 17 acts only on a figure (kc 6). A highlighted non-figure
                                ' gets a message and ResetFlagMC True, so another pass runs and
                                ' its reset clears the state. With nothing highlighted,
                                ' CommandFigure runs without the forced Enter and without
                                ' CommandStep 2.
                                If HighlightObject > 0 And Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).kc = 6 Then
                                    'Figure Edit
                                    enterflag = 1 'force enter to start
                                    ToolSetup.CommandStep = 2
                                    FigNumber = DragObjectRow
                                    FoundObjectRow = DragObjectRow
                                    bbox = 0
                                    'figure edit process
                                    CommandFigure(ResetFlagMC, origobject, AskMarkAllFlag, abox, bbox, FoundObjectRow)
                                    ' Once the figure edit has started, MasterCol is switched to
                                    ' column 1, the select column, for the passes that follow.
                                    MasterCol = 1
                                ElseIf HighlightObject > 0 Then
                                    MsgBox("The selected object: " & Str(DragObjectRow) & "  - is not a Figure.", MsgBoxStyle.Information, "Delete Figure Definition")
                                    ResetFlagMC = True
                                Else
                                    'Figure Edit
                                    bbox = 0
                                    CommandFigure(ResetFlagMC, origobject, AskMarkAllFlag, abox, bbox, FoundObjectRow)
                                End If
                            Case Is = 20
                                'Align
                                bbox = 0
                                CommandAlign(ResetFlagMC, bbox, FoundObjectRow)
                            Case Is = 21
                                'Offset
                                CommandOffset(ResetFlagMC)
                            Case Is = 22
                                'DivideAtPoint
                                DivideAtPoint(ResetFlagMC)
                            Case Is = 23
                                'DivideAtIntersection
                                DivideAtIntersection(ResetFlagMC)
                            Case Is = 24
                                'Trim
                                CommandTrim(ResetFlagMC)
                            Case Is = 25
                                'Extend
                                CommandExtend(ResetFlagMC, origobject, AskMarkAllFlag, abox, bbox, FoundObjectRow)
                            Case Is = 26
                                'Info
                                CommandInfo(ResetFlagMC, FoundObjectRow)
                            Case Is = 27
                                'Auto Create Figures  
                                FigureAutoCreate(ResetFlagMC, abox, FoundObjectRow)
                            Case Is = 28
                                'Turnout Insert
                                TurnoutInsert(ResetFlagMC, 0, FoundObjectRow)
                            Case Is = 29
                                'Turnout Slide
                                TurnoutSlide(ResetFlagMC, FoundObjectRow)
                            Case Is = 30
                                'Turnout Connect
                                TurnoutConnect(ResetFlagMC, FoundObjectRow)
                            Case Is = 31
                                'Turnout Ladder
                                TurnoutLadder(ResetFlagMC, FoundObjectRow)
                            Case Is = 32
                                'Turnout Crossover
                                TurnoutCrossover(ResetFlagMC, FoundObjectRow)
                            Case Is = 33
                            Case Is = 34
                                'Line Freehand
                                LineFreehand(ResetFlagMC, abox, FoundObjectRow)
                            Case Is = 35
                                'Line Multiple
                                LineMultiple(ResetFlagMC, FoundObjectRow)
                            Case Is = 36
                                'line Rectangle
                                LineRectangle(ResetFlagMC, FoundObjectRow)
                            Case Is = 37
                                'line Vertical
                                LineVertical(ResetFlagMC, FoundObjectRow)
                            Case Is = 38
                                'line Perpendicular
                                LinePerpendicular(ResetFlagMC, FoundObjectRow)
                            Case Is = 39
                                'line between circles
                                LineBetweenCircles(ResetFlagMC, FoundObjectRow)
                            Case Is = 40
                                'line circle to point
                                LineCircleToPoint(ResetFlagMC, FoundObjectRow)
                            Case Is = 41
                                'line Tangent
                                LineTangent(ResetFlagMC, FoundObjectRow)
                            ' Columns 43 to 45 make the same call with the same arguments, as do
                            ' 55 and 56, and 57 and 58, so any difference between them can come
                            ' only from global state such as MasterCol.
                            Case Is = 43
                                'Line Dimension
                                LineDimension(ResetFlagMC, FoundObjectRow)
                            Case Is = 44
                                'Line Dimension
                                LineDimension(ResetFlagMC, FoundObjectRow)
                            Case Is = 45
                                'Line Dimension
                                LineDimension(ResetFlagMC, FoundObjectRow)
                            Case Is = 46
                                'Circle PC to radius
                                CirclePCtoRadius(ResetFlagMC, FoundObjectRow)
                            Case Is = 47
                                'Circle Radius to PC
                                CircleRadiusToPC(ResetFlagMC, FoundObjectRow)
                            Case Is = 48
                                'Circle PC to PT
                                CircleFull(ResetFlagMC, FoundObjectRow)
                            Case Is = 49
                                'Circle fillet
                                CircleFillet(ResetFlagMC, FoundObjectRow)
                            Case Is = 51
                                'arc from three points
                                ArcFrom3Points(ResetFlagMC, FoundObjectRow)
                            Case Is = 52
                                'circle tangent to two lines
                                CircleTangent(ResetFlagMC, origobject, AskMarkAllFlag, abox, FoundObjectRow)
                            Case Is = 53
                                'circle projection to points
                                CircleProject(ResetFlagMC, abox, FoundObjectRow)
                            Case Is = 54
                                'spiral freehand
                                SpiralFreehand(ResetFlagMC, FoundObjectRow)
                            Case Is = 55
                                'spiral 3 tangents
                                SpiralFitToTangent(ResetFlagMC, FoundObjectRow)
                            Case Is = 56
                                'spiral 3 tangents
                                SpiralFitToTangent(ResetFlagMC, FoundObjectRow)
                            Case Is = 57
                                'spiral 2 tangents
                                SpiralBetweenTangents(ResetFlagMC, FoundObjectRow)
                            Case Is = 58
                                'spiral 2 tangents
                                SpiralBetweenTangents(ResetFlagMC, FoundObjectRow)
                            Case Is = 59
                                'spiral tangent to line
                                SpiralTangent(ResetFlagMC, origobject, AskMarkAllFlag, abox, FoundObjectRow)
                            Case Is = 60
                                CommandText(ResetFlagMC, abox, FoundObjectRow)
                            Case Is = 61
                                'symbols command
                                CommandSymbols(ResetFlagMC, FoundObjectRow)
                            Case 62, 63
                                CommandPointDistAng(ResetFlagMC)
                            Case Is = 64
                                CommandPointOnLineArc(ResetFlagMC, FoundObjectRow)
                            Case Is = 66
                                'CommandPointAtRadius
                                CommandPointAtRadius(ResetFlagMC, FoundObjectRow)
                            Case Is = 67
                                'CommandPictureInFence
                                CommandPictureInFence(ResetFlagMC)

                            ' The only command in this table that receives the module's
                            ' SelectionBox, together with AskMarkAllFlag; if the flag is True
                            ' afterwards, that box is redrawn scaled by 1.5.
                            Case 101
                                'Suspended command
                                CommandFence(ResetFlagMC, AskMarkAllFlag, SelectionBox, FoundObjectRow)
                            ' Columns without a case of their own, such as 4, 42, 50 or 65, do
                            ' nothing and end the loop.
                            Case Else
                                ResetFlagMC = False
                        End Select
                    ' Row 7 is the RunRail row. While ToolSetup.CommandStep is 9, every pass goes
                    ' to RunRailPlaceTrain, whatever MasterCol holds.
                    Case 7
                        If ToolSetup.CommandStep = 9 Then
                            ' Run Rails as part of the drawing loadout
                            RunRailPlaceTrain(ResetFlagMC, PlaceTrainIndex)
                        Else
                            Select Case MasterCol
                                ' Column 0 only resets the instruction text and the command step.
                                ' Columns 3 and 5 open options and help without touching
                                ' ResetFlagMC, and column 4 calls FindAllTurnouts and then sets
                                ' redrawsymbol for a full refresh.
                                Case Is = 0
                                    ToolSetup.Instruction = "Talrarel.RunRail Ready"
                                    ToolSetup.CommandStep = 0
                                Case Is = 1
                                    'RunRail Run (Toggle Switches)
                                    RunRailChangeSwitch(ResetFlagMC)
                                Case Is = 2
                                    'RunRail Uncouple
                                    RunRailUncouple(ResetFlagMC)
                                Case Is = 3
                                    'RunRail Options
                                    RunrailOptions(2, 1)
                                Case Is = 4
                                    FindAllTurnouts()
                                    redrawsymbol = True
                                Case Is = 5
                                    ShowTalrarelHelp(1049)
                            End Select
                        End If
                    ' Any other row leaves at once with an instruction message, so none of the
                    ' redraw or interface updates below run for it.
                    Case Else
                        ToolSetup.Instruction = "Select a Command from the Tool Bar"
                        ResetFlagMC = False
                        Exit Sub
                End Select
                'This renders the drawing area with for the new view field when EXIT is selected
                If AskMarkAllFlag Or abox > 0 Or bbox > 0 Or cbox > 0 Then redrawsymbol = True

                ' The mark-all redraw covers SelectionBox enlarged 1.5 times about its centre, as
                ' worked through in ScaleBox.
                If AskMarkAllFlag Then
                    Dim drawbox As BoxType
                    drawbox = ScaleBox(SelectionBox, 1.5)
                    DrawWindowMultiple(drawbox, True, True)
                    AskMarkAllFlag = False
                End If

                If origobject > 0 Then
                    'this will redraw the screen to original box and set
                    'flags to start the master processing, to get the correct
                    'FoundObjectRow value to return to the foundobjectrow variable
                    GetObjectBox(0, CurrentDrawingIndex, SelectionBox, origobject)
                    origobject = 0
                End If
                If abox > 0 Then
                    DrawObjectWindowMultiple(CurrentDrawingIndex, abox)
                    abox = 0
                End If

                If bbox > 0 Then
                    DrawObjectWindowMultiple(CurrentDrawingIndex, bbox)
                    bbox = 0
                End If
                If cbox > 0 Then
                    DrawObjectWindowMultiple(CurrentDrawingIndex, cbox)
                    cbox = 0
                End If
                If LastMasterRow <> MasterRow Or LastMasterCol <> MasterCol Then
                    LastMasterRow = MasterRow : LastMasterCol = MasterCol
                    SetUpDimensionButtons()
                End If
                ' SetupCursor reads ToolSetup.DimensionStyle and the SetDimension on/off flags,
                ' which the command just run may have changed, so the cursor is set again on every
                ' pass.
                SetupCursor()
                If FoundObjectRow > 0 Then
                    Drawings(CurrentDrawingIndex).ObjectArray(0).kc = 0
                    ' A found row whose kc is above 0 is a real object: it becomes the highlight
                    ' and its tab is drawn. kc 0 marks an empty slot, and the object grid is then
                    ' cleared only when another pass is coming. The kc of row 0 is set to 0 just
                    ' before this test.
                    If Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc > 0 Then
                        'A new HighlightObject
                        HighlightObject = FoundObjectRow
                        DrawObjectsTab(FoundObjectRow)
                    Else
                        'FoundObjectRow is an empty object. 
                        If ResetFlagMC Then FormMain.DgvObject.ClearDGV()
                    End If
                End If
                ' The tree is rebuilt only when something has set the drawing's TreeViewChanged
                ' flag; SetupDrawingTree clears that flag when it finishes.
                If Drawings(CurrentDrawingIndex).TreeViewChanged = True Then SetupDrawingTree(CurrentDrawingIndex, True)
                If redrawsymbol Then
                    If ResetFlagMC And Talrarel.AutoFind = False Then 'do nothing

                    Else
                        TotalRefresh()
                    End If
                    redrawsymbol = False
                End If

                ' The Edit menu and the instruction line are updated last, after every state
                ' change of the pass; the Using block disposes the Graphics from CreateGraphics
                ' once DrawInstructions returns.
                SetupEditMenu()
                Using g As Graphics = FormMain.CreateGraphics
                    DrawInstructions(g)
                End Using
            End If
        Loop While ResetFlagMC = True
        Exit Sub
' Reports the error with the failing line from Erl, then resumes at the next statement, so a
' single failing step does not abandon the rest of the pass.
ErrorHandler:
        ErrorHandler(Err, Erl, "Master Control")
        Resume Next
    End Sub
    ''' <summary>
    ''' Returns a box with the same centre as bx and every side multiplied by scalefactor. For x1 =
    ''' 0, x2 = 10 and a factor of 1.5: the width is 10, the new x1 is 0 + 5 - 7.5 = -2.5 and the
    ''' new x2 is -2.5 + 15 = 12.5. bx is only read. A box with x1 greater than x2 keeps that order,
    ''' because its negative width is scaled the same way.
    ''' </summary>
    Public Function ScaleBox(ByRef bx As BoxType, ByVal scalefactor As Double) As BoxType
        Dim _width As Double = bx.x2 - bx.x1
        Dim _height As Double = bx.y2 - bx.y1
        Dim _depth As Double = bx.z2 - bx.z1
        ScaleBox = New BoxType
        ScaleBox.x1 = bx.x1 + _width / 2 - scalefactor * _width / 2
        ScaleBox.y1 = bx.y1 + _height / 2 - scalefactor * _height / 2
        ScaleBox.z1 = bx.z1 + _depth / 2 - scalefactor * _depth / 2
        ScaleBox.x2 = ScaleBox.x1 + scalefactor * _width
        ScaleBox.y2 = ScaleBox.y1 + scalefactor * _height
        ScaleBox.z2 = ScaleBox.z1 + scalefactor * _depth
    End Function
    ''' <summary>
    ''' Hides the object grid's editing controls and the tText1 box; any exception raised while
    ''' doing so is ignored.
    ''' </summary>
    Public Sub ToolsHide()
        Try
            FormMain.DgvObject.HideControls()
            If FormMain.tText1.Visible = True Then FormMain.tText1.Visible = False
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Makes thisObjectIndex the highlight. While a drag is active (dragflag above 0), it also
    ''' becomes the drag row: a figure (kc 6) sets DragFigure to itself, anything else sets
    ''' DragFigure to 0, and DragObjectType takes the kc either way. CommandDrag then runs once with
    ''' dragflag 12 and throwaway locals, after which the caller's dragflag is put back. The object
    ''' grid and PictureBox3 are refreshed in every case.
    ''' </summary>
    Public Sub SelectHighlightObject(ByVal thisObjectIndex As Integer)
        'it selects an object
        HighlightObject = thisObjectIndex
        If dragflag > 0 Then

            DragObjectRow = HighlightObject
            If Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).kc = 6 Then
                DragFigure = HighlightObject
                DragObjectType = 6
            Else
                DragFigure = 0
                DragObjectType = Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).kc
            End If
            ' The saved flag is restored after the call, so whatever drag mode was in progress
            ' carries on unchanged.
            Dim thisdragflag As Integer = dragflag
            dragflag = 12 'do the GetObjectRotate, but do not draw anything
            'this will draw the previous position
            Dim tdrag As Boolean, torig As Integer, tabox As Boolean, tbbox As Integer, tcbox As Integer
            CommandDrag(tdrag, torig, tabox, tbbox, tcbox)
            dragflag = thisdragflag
        Else
            DragObjectRow = 0
        End If
        SetUpObjectDGV(HighlightObject)
        FormMain.PictureBox3.Refresh()
    End Sub
    ''' <summary>
    ''' Switches off one dimension lock for the current DimensionStyle. Index 1 is the first toolbar
    ''' dimension and 2 the second, matching the two buttons that SetUpDimensionButtons sets up for
    ''' each style. Styles 10 and 11 ignore the index, and styles not listed, such as 3, 12 and 13,
    ''' change nothing.
    ''' </summary>
    Public Sub SetDimensionReset(ByVal index As Integer)
        If onerrflag Then On Error Resume Next
        Select Case ToolSetup.DimensionStyle
            Case Is = 1, 2
                Select Case index
                    Case 1
                        SetDimension.LineLength.OnOff = False
                    Case 2
                        SetDimension.LineAzimuth.OnOff = False
                End Select
            Case Is = 4, 5, 6
                Select Case index
                    Case 1
                        SetDimension.CircleRadius.OnOff = False
                    Case 2
                        SetDimension.CircleAngle.OnOff = False
                End Select
            Case Is = 7, 8, 9
                Select Case index
                    Case 1
                        SetDimension.SpiralLength.OnOff = False
                    Case 2
                        SetDimension.SpiralRadius.OnOff = False
                End Select
            Case Is = 10
                SetDimension.PointLength.OnOff = False
            Case Is = 11
                SetDimension.Elevation.OnOff = False
            Case Is = 14
                Select Case index
                    Case 1
                        SetDimension.PointRadius.OnOff = False
                    Case 2
                        SetDimension.Elevation.OnOff = False
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Chooses the mouse pointer from DimensionStyle and from which SetDimension values are
    ''' switched on. The first matching case sets the pointer and exits. A listed style with none of
    ''' its values switched on, or a style that is not listed, falls through to the default at the
    ''' end: pointer 1 in RunRail mode, OrthoCursor while ortho is on, and ToolSetup.DefaultCursor
    ''' otherwise. Styles 12 and 13 always exit early, with pointer 1 and OrthoCursor.
    ''' </summary>
    Public Sub SetupCursor()
        If onerrflag Then On Error Resume Next

        Select Case ToolSetup.DimensionStyle
            Case Is = 1
                ' diagonal length and rotate dimension
                If SetDimension.LineLength.OnOff = True And SetDimension.LineAzimuth.OnOff = True Then
                    SetMousePointer(AngleLengthRadiusCursor)
                    Exit Sub
                ElseIf SetDimension.LineLength.OnOff = True Then
                    SetMousePointer(LengthCursor)
                    Exit Sub
                ElseIf SetDimension.LineAzimuth.OnOff = True Then
                    SetMousePointer(AngleCursor)
                    Exit Sub
                End If
            Case Is = 2
                'horizontal dimension
                If SetDimension.LineLength.OnOff = True Then
                    SetMousePointer(LengthCursor)
                    Exit Sub
                End If
            Case Is = 4
                'fillet dimension (circular dimension)
                If SetDimension.CircleRadius.OnOff And SetDimension.CircleAngle.OnOff = True Then
                    SetMousePointer(93)
                    Exit Sub
                ElseIf SetDimension.CircleRadius.OnOff = True Then
                    SetMousePointer(RadiusCursor)
                    Exit Sub
                ElseIf SetDimension.CircleAngle.OnOff = True Then
                    SetMousePointer(AngleCursor)
                    Exit Sub
                End If
            Case Is = 5
                'circel Radius Data
                If SetDimension.CircleRadius.OnOff = True Then
                    SetMousePointer(RadiusCursor)
                    Exit Sub
                End If
            Case Is = 6
                'circel Angle Data
                If SetDimension.CircleAngle.OnOff = True Then
                    SetMousePointer(AngleCursor)
                    Exit Sub
                End If

            Case Is = 7
                'spiral dimension (circular dimension)
                If SetDimension.SpiralLength.OnOff = True And SetDimension.SpiralRadius.OnOff = True Then
                    SetMousePointer(LengthRadiusCursor)
                    Exit Sub

                ElseIf SetDimension.SpiralLength.OnOff = True Then
                    SetMousePointer(LengthCursor)
                    Exit Sub

                ElseIf SetDimension.SpiralRadius.OnOff = True Then
                    SetMousePointer(RadiusCursor)
                    Exit Sub
                End If
            Case Is = 8
                'spiral radius (circular dimension)
                If SetDimension.SpiralRadius.OnOff = True Then
                    SetMousePointer(RadiusCursor)
                    Exit Sub
                End If
            Case Is = 9
                'spiral length (circular dimension)
                If SetDimension.SpiralLength.OnOff = True Then
                    SetMousePointer(LengthCursor)
                    Exit Sub
                End If
            Case Is = 10
                'point length dimension
                If SetDimension.PointLength.OnOff = True Then
                    SetMousePointer(LengthCursor)
                    Exit Sub
                End If
            Case Is = 11
                'elevation data only
                If SetDimension.Elevation.OnOff = True Then
                    SetMousePointer(ElevationCursor)
                    Exit Sub
                End If
            Case Is = 12 'no dimensions
                SetMousePointer(1)
                Exit Sub
            Case Is = 13 'orthogonal
                SetMousePointer(OrthoCursor)
                Exit Sub
            Case Is = 14 'elevation point dimension
                ' With both point radius and elevation switched on, the radius cursor is shown,
                ' the same as for radius alone.
                If SetDimension.PointRadius.OnOff = True And SetDimension.Elevation.OnOff = True Then
                    SetMousePointer(RadiusCursor)
                    Exit Sub
                ElseIf SetDimension.PointRadius.OnOff = True Then
                    SetMousePointer(RadiusCursor)
                    Exit Sub
                ElseIf SetDimension.Elevation.OnOff = True Then
                    SetMousePointer(ElevationCursor)
                    Exit Sub
                End If
        End Select
        If Talrarel.RunRail Then
            SetMousePointer(1)
        Else
            If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn Then
                SetMousePointer(OrthoCursor)
            Else
                SetMousePointer(ToolSetup.DefaultCursor)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the two dimension toolbar buttons and their text boxes for the current
    ''' DimensionStyle. Everything is disabled and blanked first, so a style not listed below, such
    ''' as 3, 12 or 13, leaves both buttons off. Lengths, radii and elevations pass through
    ''' ConvertToDrawingUnits into the drawing's units before display, while angles (LineAzimuth,
    ''' CircleAngle) are shown as stored through StrgNum. Image index 32 goes with lengths, 33 with
    ''' angles, 31 with radii and 34 with elevation.
    ''' </summary>
    Public Sub SetUpDimensionButtons()
        If onerrflag Then On Error Resume Next
        Dim DimensionInUnits As Single = 0.0
        FormMain.Dimension1ToolStripButton.Enabled = False
        FormMain.Dimension2ToolStripButton.Enabled = False
        FormMain.Dimension1TextToolStripButton.Text = ""
        FormMain.Dimension2TextToolStripButton.Text = ""
        FormMain.Dimension1TextToolStripButton.Enabled = False
        FormMain.Dimension2TextToolStripButton.Enabled = False

        Select Case ToolSetup.DimensionStyle
            Case Is = 1
                ' diagonal length and rotate dimension
                FormMain.Dimension1ToolStripButton.Image = FormMain.DrawToolButtons.Images.Item(32)
                FormMain.Dimension1ToolStripButton.Enabled = True
                FormMain.Dimension1TextToolStripButton.Enabled = True
                If SetDimension.LineLength.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.LineLength.value, DimensionInUnits)
                    FormMain.Dimension1TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension1ToolStripButton.Checked = True
                Else
                    FormMain.Dimension1ToolStripButton.Checked = False
                End If

                FormMain.Dimension2ToolStripButton.Image = FormMain.DrawToolButtons.Images.Item(33)

                If SetDimension.LineAzimuth.OnOff = True Then
                    FormMain.Dimension2TextToolStripButton.Text = StrgNum(SetDimension.LineAzimuth.value)
                    FormMain.Dimension2ToolStripButton.Checked = True
                Else
                    FormMain.Dimension2ToolStripButton.Checked = False
                End If
                ' In style 1 the angle button and its text are enabled only while ortho is off;
                ' their Checked state and text are set above either way.
                If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn = 0 Then
                    FormMain.Dimension2TextToolStripButton.Enabled = True
                    FormMain.Dimension2ToolStripButton.Enabled = True
                End If

            Case Is = 2
                'horizontal dimension
                FormMain.Dimension1ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(32)
                FormMain.Dimension1ToolStripButton.Enabled = True
                FormMain.Dimension1TextToolStripButton.Enabled = True
                If SetDimension.LineLength.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.LineLength.value, DimensionInUnits)
                    FormMain.Dimension1TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension1ToolStripButton.Checked = True
                Else
                    FormMain.Dimension1ToolStripButton.Checked = False
                End If

            Case Is = 4
                'fillet dimension (circular dimension)
                FormMain.Dimension1ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(31)
                FormMain.Dimension1ToolStripButton.Enabled = True
                FormMain.Dimension1TextToolStripButton.Enabled = True
                If SetDimension.CircleRadius.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.CircleRadius.value, DimensionInUnits)
                    FormMain.Dimension1TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension1ToolStripButton.Checked = True
                Else
                    FormMain.Dimension1ToolStripButton.Checked = False
                End If
                FormMain.Dimension2ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(33)
                FormMain.Dimension2ToolStripButton.Enabled = True
                FormMain.Dimension2TextToolStripButton.Enabled = True
                If SetDimension.CircleAngle.OnOff = True Then
                    FormMain.Dimension2TextToolStripButton.Text = StrgNum(SetDimension.CircleAngle.value)
                    FormMain.Dimension2ToolStripButton.Checked = True
                Else
                    FormMain.Dimension2ToolStripButton.Checked = False
                End If

            Case Is = 5
                'circel Radius Data
                FormMain.Dimension1ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(31)
                FormMain.Dimension1ToolStripButton.Enabled = True
                FormMain.Dimension1TextToolStripButton.Enabled = True
                If SetDimension.CircleRadius.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.CircleRadius.value, DimensionInUnits)
                    FormMain.Dimension1TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension1ToolStripButton.Checked = True
                Else
                    FormMain.Dimension1ToolStripButton.Checked = False
                End If
            Case Is = 6
                'circel Angle Data
                FormMain.Dimension2ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(33)
                FormMain.Dimension2ToolStripButton.Enabled = True
                FormMain.Dimension2TextToolStripButton.Enabled = True
                If SetDimension.CircleAngle.OnOff = True Then
                    FormMain.Dimension2TextToolStripButton.Text = StrgNum(SetDimension.CircleAngle.value)
                    FormMain.Dimension2ToolStripButton.Checked = True
                Else
                    FormMain.Dimension2ToolStripButton.Checked = False
                End If
            Case Is = 7
                'spiral dimension (circular dimension)
                FormMain.Dimension1ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(32)
                FormMain.Dimension1ToolStripButton.Enabled = True
                FormMain.Dimension1TextToolStripButton.Enabled = True
                If SetDimension.SpiralLength.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.SpiralLength.value, DimensionInUnits)
                    FormMain.Dimension1TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension1ToolStripButton.Checked = True
                Else
                    FormMain.Dimension1ToolStripButton.Checked = False
                End If
                FormMain.Dimension2ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(31)
                FormMain.Dimension2ToolStripButton.Enabled = True
                FormMain.Dimension2TextToolStripButton.Enabled = True
                If SetDimension.SpiralRadius.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.SpiralRadius.value, DimensionInUnits)
                    FormMain.Dimension2TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension2ToolStripButton.Checked = True
                Else
                    FormMain.Dimension2ToolStripButton.Checked = False
                End If
            Case Is = 8
                'spiral radius (circular dimension)
                FormMain.Dimension2ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(31)
                FormMain.Dimension2ToolStripButton.Enabled = True
                FormMain.Dimension2TextToolStripButton.Enabled = True
                If SetDimension.SpiralRadius.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.SpiralRadius.value, DimensionInUnits)
                    FormMain.Dimension2TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension2ToolStripButton.Checked = True
                Else
                    FormMain.Dimension2ToolStripButton.Checked = False
                End If
            Case Is = 9
                'spiral length (circular dimension)
                FormMain.Dimension1ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(32)
                FormMain.Dimension1ToolStripButton.Enabled = True
                FormMain.Dimension1TextToolStripButton.Enabled = True
                If SetDimension.SpiralLength.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.SpiralLength.value, DimensionInUnits)
                    FormMain.Dimension1TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension1ToolStripButton.Checked = True
                Else
                    FormMain.Dimension1ToolStripButton.Checked = False
                End If
            Case Is = 10
                FormMain.Dimension1ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(32)
                FormMain.Dimension1ToolStripButton.Enabled = True
                FormMain.Dimension1TextToolStripButton.Enabled = True
                If SetDimension.PointLength.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.PointLength.value, DimensionInUnits)
                    FormMain.Dimension1TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension1ToolStripButton.Checked = True
                Else
                    FormMain.Dimension1ToolStripButton.Checked = False
                End If
            Case Is = 11
                'elevation data only
                FormMain.Dimension2ToolStripButton.Image _
                = FormMain.DrawToolButtons.Images.Item(34)
                FormMain.Dimension2ToolStripButton.Enabled = True
                FormMain.Dimension2TextToolStripButton.Enabled = True
                If SetDimension.Elevation.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.Elevation.value, DimensionInUnits)
                    FormMain.Dimension2TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension2ToolStripButton.Checked = True
                Else
                    FormMain.Dimension2ToolStripButton.Checked = False
                End If
            Case Is = 14
                FormMain.Dimension1ToolStripButton.Image = _
                FormMain.DrawToolButtons.Images.Item(31)
                FormMain.Dimension1ToolStripButton.Enabled = True
                FormMain.Dimension1TextToolStripButton.Enabled = True
                If SetDimension.PointRadius.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.PointRadius.value, DimensionInUnits)
                    FormMain.Dimension1TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension1ToolStripButton.Checked = True
                Else
                    FormMain.Dimension1ToolStripButton.Checked = False
                End If
                FormMain.Dimension2ToolStripButton.Image = _
                FormMain.DrawToolButtons.Images.Item(34)
                FormMain.Dimension2ToolStripButton.Enabled = True
                FormMain.Dimension2TextToolStripButton.Enabled = True
                If SetDimension.Elevation.OnOff = True Then
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.Elevation.value, DimensionInUnits)
                    FormMain.Dimension2TextToolStripButton.Text = DimensionInUnits.ToString
                    FormMain.Dimension2ToolStripButton.Checked = True
                Else
                    FormMain.Dimension2ToolStripButton.Checked = False
                End If
        End Select
        ' Fixed size and no image scaling are applied after every rebuild, whatever the style.
        FormMain.Dimension1ToolStripButton.AutoSize = False
        FormMain.Dimension2ToolStripButton.AutoSize = False
        FormMain.Dimension1ToolStripButton.ImageScaling _
        = Windows.Forms.ToolStripItemImageScaling.None
        FormMain.Dimension2ToolStripButton.ImageScaling _
         = Windows.Forms.ToolStripItemImageScaling.None

    End Sub

    ''' <summary>
    ''' Copies the given drawing's label display options onto the toolbar check buttons.
    ''' cancellabelsdraw is True only while these Checked values are being assigned.
    ''' TerrainToolStripButton is checked for any non-zero Reserved5.
    ''' </summary>
    Public Sub SetupLabelButtons(ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        cancellabelsdraw = True
        FormMain.ObjectNumbersToolStripButton.Checked = Drawings(DrawingIndex).DrawScreen.ObjectLabels
        FormMain.FigueNumbersToolStripButton.Checked = Drawings(DrawingIndex).DrawScreen.FigureLabels
        FormMain.RadiusToolStripButton.Checked = Drawings(DrawingIndex).DrawScreen.RadiusLabels
        FormMain.EndPointsToolStripButton.Checked = Drawings(DrawingIndex).DrawScreen.Endpoints
        FormMain.ElevationsToolStripButton.Checked = Drawings(DrawingIndex).DrawScreen.ElevationLabels
        FormMain.TerrainToolStripButton.Checked = Not (Drawings(DrawingIndex).DrawScreen.Reserved5 = 0)
        cancellabelsdraw = False
    End Sub
    ''' <summary>
    ''' Copies the grid, snap and ortho on/off states to the toolbar, then updates the increment
    ''' labels through ShowGridLabels.
    ''' </summary>
    Public Sub SetupGridButtons(ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next

        FormMain.GridToolStripButton.Checked = Drawings(DrawingIndex).DrawScreen.GridOffOn
        FormMain.SnapToolStripButton.Checked = Drawings(DrawingIndex).DrawScreen.SnapOffOn
        FormMain.OrthoToolStripButton.Checked = Drawings(DrawingIndex).DrawScreen.OrthoOffOn
        ShowGridLabels(DrawingIndex)
    End Sub
    ''' <summary>
    ''' Shows the grid and snap increments converted to the drawing's units, and the ortho angle as
    ''' stored with leading spaces trimmed. DimensionInUnits is reused for both conversions, and
    ''' each conversion overwrites it before its label is set.
    ''' </summary>
    Public Sub ShowGridLabels(ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        Dim DimensionInUnits As Single
        ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, Drawings(DrawingIndex).DrawScreen.GridIncrement, DimensionInUnits)
        FormMain.GridIncrementToolStripButton.Text = StrgNum(DimensionInUnits)
        ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, Drawings(DrawingIndex).DrawScreen.SnapIncrement, DimensionInUnits)
        FormMain.SnapIncrementToolStripButton.Text = StrgNum(DimensionInUnits)
        FormMain.OrthoAngleToolStripButton.Text = LTrim(StrgNum(Drawings(DrawingIndex).DrawScreen.OrthoAngle))

    End Sub

    ''' <summary>
    ''' Pans a view by a fraction of its size without a full redraw. It moves the view corner,
    ''' copies the old buffer image shifted by the same number of pixels into a new bitmap, and
    ''' draws only the exposed strip with DrawWindow. AxisType 1 uses the SideCornerX,
    ''' SideLeftCornerZ and SideLeftScale fields, 2 uses SideCornerY, SideRightCornerZ and
    ''' SideRightScale, and any other value uses CornerX, CornerY and CRScale. With useGlobalBitmap
    ''' the shared m_BufferBitmap is both source and result; otherwise the caller's ByRef bitmap and
    ''' graphics are replaced.
    ''' </summary>
    Public Sub Scrolling(ByVal useGlobalBitmap As Boolean, ByVal drawingindex As Integer, ByVal Scrolltype As Integer,
     ByVal DirectionAmount As Integer, ByVal ThePicture As PictureBox,
      ByRef thisBufferGraphics As Graphics, ByRef thisBufferBitmap As Bitmap, ByRef ThisDrawScreen As DrawScreenType,
      ByVal AxisType As Integer)
        '*****************************************************************************
        '                    Screen Down and Screen Up (Row 5 Col 5 & 6)
        '*****************************************************************************
        Dim diry As Integer, dirx As Integer
        Dim srcRectangle As Rectangle
        Dim scalex As Single, cornery As Single, cornerx As Single, CRScale As Single
        Dim tbox As BoxType
        If ScrollingBusy = True Then Exit Sub
        ScrollingBusy = True
        Try

            Select Case AxisType
                Case Is = 1
                    cornerx = ThisDrawScreen.SideCornerX
                    cornery = ThisDrawScreen.SideLeftCornerZ
                    CRScale = ThisDrawScreen.SideLeftScale
                Case Is = 2
                    cornerx = ThisDrawScreen.SideCornerY
                    cornery = ThisDrawScreen.SideRightCornerZ
                    CRScale = ThisDrawScreen.SideRightScale
                Case Else
                    cornerx = ThisDrawScreen.CornerX
                    cornery = ThisDrawScreen.CornerY
                    CRScale = ThisDrawScreen.CRScale
            End Select
            ' scalex is pixels per drawing unit: a picture 660 pixels wide showing CRScale = 100
            ' units gives 6.6.
            scalex = ThePicture.ClientSize.Width / CRScale

            'height moves off corner by 33 lines
            If Scrolltype = 1 Then
                ' Scrolltype 1 scrolls horizontally, and DirectionAmount counts steps of one
                ' thirty-third of the picture. A width of 660 with DirectionAmount 1 gives dirx =
                ' 20 pixels, and with scalex 6.6 cornerx drops by 20 / 6.6, about 3.03 units. A
                ' positive amount moves the corner left and the image right.
                dirx = DirectionAmount / 33 * ThePicture.ClientSize.Width
                cornerx = cornerx - (dirx / scalex)
            Else
                ' Vertical scrolling uses the same fraction of the height. A positive amount
                ' raises cornery, and the old image is then drawn diry pixels lower.
                diry = DirectionAmount / 33 * ThePicture.ClientSize.Height
                cornery = cornery + (diry / scalex)
            End If
            If useGlobalBitmap Then
                ' Clone gives a private copy of the shared buffer to read from while
                ' m_BufferBitmap is replaced. The copy overwrites the caller's ByRef bitmap
                ' reference and is disposed at the end.
                thisbufferbitmap = m_BufferBitmap.Clone
            End If

            ' The new bitmap has the picture's client size, so any area not copied from the old
            ' image shows the background colour until DrawWindow paints the strip.
            Using newBufferBitmap As New Bitmap _
                (ThePicture.ClientSize.Width, ThePicture.ClientSize.Height)
                'draw the bitmap
                Using newBufferGraphics As _
                    Graphics = Graphics.FromImage(newBufferBitmap)
                    newBufferGraphics.Clear(ThePicture.BackColor)
                    ' srcRectangle is the part of the old image that stays visible: the full size
                    ' minus the scroll distance. For dirx below 0 its left edge is cut off and it
                    ' is drawn at x 0, leaving the right strip empty. For other values it starts
                    ' at x 0 and is drawn dirx pixels to the right, leaving the left strip empty.
                    If Scrolltype = 1 Then
                        srcRectangle.Y = 0
                        srcRectangle.Width = ThePicture.ClientSize.Width - Math.Abs(dirx)
                        srcRectangle.Height = ThePicture.ClientSize.Height

                        If dirx < 0 Then
                            srcRectangle.X = Math.Abs(dirx)
                            newBufferGraphics.DrawImage(thisbufferbitmap, 0, 0, srcRectangle, GraphicsUnit.Pixel)
                        Else
                            srcRectangle.X = 0
                            newBufferGraphics.DrawImage(thisbufferbitmap, Math.Abs(dirx), 0, srcRectangle, GraphicsUnit.Pixel)
                        End If
                        'if direction down 
                    Else
                        srcRectangle.X = 0
                        srcRectangle.Width = ThePicture.ClientSize.Width
                        srcRectangle.Height = ThePicture.ClientSize.Height - Math.Abs(diry)
                        ' diry above 0 draws the kept image lower, leaving a strip at the top;
                        ' diry of 0 or less crops the top of the image and draws it at y 0,
                        ' leaving a strip at the bottom.
                        If diry > 0 Then
                            srcRectangle.Y = 0
                            newBufferGraphics.DrawImage(thisbufferbitmap, 0, Math.Abs(diry), srcRectangle, GraphicsUnit.Pixel)
                        Else
                            srcRectangle.Y = Math.Abs(diry)
                            newBufferGraphics.DrawImage(thisbufferbitmap, 0, 0, srcRectangle, GraphicsUnit.Pixel)
                        End If

                    End If

                    ' make new window
                    Select Case AxisType
                        ' The moved corner is written back into ThisDrawScreen before
                        ' ThisDrawScreen is handed to DrawWindow.
                        Case Is = 1
                            ThisDrawScreen.SideCornerX = cornerx
                            ThisDrawScreen.SideLeftCornerZ = cornery
                        Case Is = 2
                            ThisDrawScreen.SideCornerY = cornerx
                            ThisDrawScreen.SideRightCornerZ = cornery
                        Case Else
                            ThisDrawScreen.CornerX = cornerx
                            ThisDrawScreen.CornerY = cornery
                    End Select
                    Dim block As Single
                    ' block widens the redrawn strip beyond the exposed pixels. It is 1.2 times
                    ' GetConstantScaleBlock when the grid is on, and otherwise CRScale / 50, which
                    ' is 2 units for CRScale 100.
                    If ThisDrawScreen.GridOffOn <> 0 Then
                        block = 1.2 * GetConstantScaleBlock(newBufferGraphics,
                        ThePicture.ClientSize.Width, CRScale)

                    Else
                        block = CRScale / 50
                    End If
                    Dim ratio As Single
                    ' ratio turns the view width in drawing units into its height: a picture of
                    ' 660 by 440 pixels gives 0.667, so CRScale 100 shows about 66.7 units
                    ' vertically.
                    ratio = ThePicture.ClientSize.Height / ThePicture.ClientSize.Width
                    If Scrolltype = 1 Then
                        ' For dirx below 0 the exposed strip lies at the cornerx + CRScale edge,
                        ' reaching back by the scroll distance plus block. Otherwise it starts at
                        ' cornerx; in the example, dirx 20 gives x1 = cornerx and x2 = cornerx +
                        ' 3.03 + 2. The strip always spans the full view height.
                        If dirx < 0 Then
                            tbox.x1 = cornerx + CRScale - (Math.Abs(dirx) / scalex + block)
                            tbox.x2 = cornerx + CRScale
                        Else
                            tbox.x1 = cornerx
                            tbox.x2 = cornerx + Math.Abs(dirx) / scalex + block
                        End If
                        tbox.y1 = cornery
                        tbox.y2 = cornery + CRScale * ratio
                    Else
                        ' For diry above 0 the strip lies at the cornery + CRScale * ratio end and
                        ' reaches back by the scroll distance plus block; otherwise it starts at
                        ' cornery. The strip always spans the full view width.
                        If diry > 0 Then
                            tbox.y1 = cornery + CRScale * ratio - (Math.Abs(diry / scalex) + block)
                            tbox.y2 = cornery + CRScale * ratio
                        Else
                            tbox.y1 = cornery
                            tbox.y2 = cornery + Math.Abs(diry / scalex) + block
                        End If
                        tbox.x1 = cornerx
                        tbox.x2 = cornerx + CRScale
                    End If
                    If tbox.x1 > tbox.x2 Then TOMSWAP(tbox.x1, tbox.x2)
                    If tbox.y1 > tbox.y2 Then TOMSWAP(tbox.y1, tbox.y2)
                    'figure out grid offset regions for x2 and y1
                    '*****************************************************************************
                    Select Case AxisType
                        ' For AxisType 1 the strip's vertical range is copied into z. For AxisType
                        ' 2 the vertical range goes to z and the horizontal range to y. Every
                        ' other AxisType uses x and y exactly as computed.
                        Case Is = 1
                            tbox.z1 = tbox.y1
                            tbox.z2 = tbox.y2
                        Case Is = 2
                            tbox.z1 = tbox.y1
                            tbox.z2 = tbox.y2
                            tbox.y1 = tbox.x1
                            tbox.y2 = tbox.x2
                    End Select
                    DrawWindow(AxisType, newBufferGraphics, drawingindex, ThisDrawScreen, ThePicture.ClientSize.Width, ThePicture.ClientSize.Height, tbox, True, False)
                    If useGlobalBitmap Then
                        ' The temporary source clone and the previous buffer are released before
                        ' the buffer is replaced.
                        thisbufferbitmap.Dispose()
                        If m_BufferGraphics IsNot Nothing Then m_BufferGraphics.Dispose()
                        m_BufferBitmap.Dispose()
                        ' The Clone is needed because newBufferBitmap is disposed when its Using
                        ' block ends. The grid axes, and in RunRail mode the switches, are then
                        ' drawn onto the new buffer.
                        m_BufferBitmap = newBufferBitmap.Clone
                        m_BufferGraphics = Graphics.FromImage(m_BufferBitmap)
                        If ThisDrawScreen.GridOffOn Then DrawGrid.DrawGridAxis(AxisType, m_BufferGraphics, drawingindex, ThisDrawScreen, ThePicture.ClientSize.Width, ThePicture.ClientSize.Height, True)
                        If Talrarel.RunRail Then DrawSwitches() 'RunRail
                    Else
                        ' The caller receives a clone and a new Graphics on it, for the same
                        ' reason: the source bitmap is disposed when the Using block ends.
                        thisbufferbitmap = newBufferBitmap.clone
                        thisBufferGraphics = Graphics.FromImage(thisbufferbitmap)
                        If ThisDrawScreen.GridOffOn Then DrawGrid.DrawGridAxis(AxisType, thisBufferGraphics, drawingindex, ThisDrawScreen, ThePicture.ClientSize.Width, ThePicture.ClientSize.Height, True)
                    End If

                End Using
                ' Refresh makes ThePicture repaint; focus then goes to PictureBox1, whichever
                ' picture was scrolled.
                ThePicture.Refresh()
                FormMain.PictureBox1.Focus()
            End Using
        Catch ex As Exception
            ' Any failure is shown to the user and swallowed, so ScrollingBusy is cleared below
            ' and later scroll calls are not blocked.
            MessageBox.Show("Scrolling Problem." & vbCr & vbCr & ex.Message)
        End Try
        ScrollingBusy = False
    End Sub

    ''' <summary>
    ''' Saved state of one top-level tree node, its text and whether it was expanded, so
    ''' SetupDrawingTree can expand the matching nodes again after a rebuild.
    ''' </summary>
    Public Structure TempNodeInfoType
        Public isexpanded As Boolean
        Public text As String
    End Structure

    ''' <summary>
    ''' Selects the top-level tree node whose number equals ThisHighlightObject; child nodes are not
    ''' searched. The number is the text after the one-letter prefix, up to the first space. For
    ''' F123 Yard, InStr finds the space at 5, a31 is 4, and Mid(text, 2, 4) returns 123 with a
    ''' trailing space, which CInt reads as 123. Text with no space, such as F123, gives a31 = 3 and
    ''' the same 123. The first match wins.
    ''' </summary>
    Public Sub SetTreeViewSelectedNode(ByVal ThisHighlightObject As Integer)
        If onerrflag Then On Error Resume Next
        Dim a31 As Integer
        For Each thisnode As TreeNode In FormMain.TreeView1.Nodes
            a31 = InStr(thisnode.Text, " ") - 1
            If a31 = -1 Then a31 = Len(thisnode.Text) - 1
            If CInt(Mid(thisnode.Text, 2, a31)) = ThisHighlightObject Then FormMain.TreeView1.SelectedNode = thisnode : Exit For
        Next 'thisnode

    End Sub

    ''' <summary>
    ''' Loads the object at ThisObjectRow into the main object grid: StrucToClass builds a CRObject
    ''' from that row of the current drawing, and InitializeObjectDgv fills the grid from it.
    ''' Nothing happens while a previous call is still running or in RunRail mode. Row 0 is still
    ''' loaded, but PictureBox3 is refreshed only for rows above 0.
    ''' </summary>
    Public Sub SetUpObjectDGV(ByVal ThisObjectRow As Integer)
        If onerrflag Then On Error Resume Next
        If ObjectDgvBusy = True Or Talrarel.RunRail Then Exit Sub
        ObjectDgvBusy = True
        FormMain.DgvObject.HideControls()
        Dim CRObject As CRObject
        CRObject = StrucToClass(CurrentDrawingIndex, ThisObjectRow)
        FormMain.DgvObject.InitializeObjectDgv(CRObject, CurrentDrawingIndex, ThisObjectRow)
        FormMain.DgvObject.RowTemplate.Height = 22
        FormMain.DgvObject.EditMode = DataGridViewEditMode.EditOnEnter
        FormMain.DgvObject.Refresh()
        If ThisObjectRow > 0 Then FormMain.PictureBox3.Refresh()

        ' Under On Error Resume Next a failing step does not skip this line, so the busy flag is
        ' cleared even after an error.
        ObjectDgvBusy = False
    End Sub
    ''' <summary>
    ''' Works like SetUpObjectDGV, but for EditObjectDGV and with its own busy flag. The grid itself
    ''' is not refreshed, and PictureBox3 is refreshed for every row, 0 included.
    ''' </summary>
    Public Sub SetUpEditObjectDGV(ByVal ThisObjectRow As Integer)
        If onerrflag Then On Error Resume Next
        If EditObjectDgvBusy = True Or Talrarel.RunRail Then Exit Sub
        EditObjectDgvBusy = True
        FormMain.EditObjectDGV.HideControls()

        Dim CRObject As CRObject
        CRObject = StrucToClass(CurrentDrawingIndex, ThisObjectRow)
        FormMain.EditObjectDGV.InitializeObjectDgv(CRObject, CurrentDrawingIndex, ThisObjectRow)

        FormMain.EditObjectDGV.RowTemplate.Height = 22
        FormMain.EditObjectDGV.EditMode = DataGridViewEditMode.EditOnEnter
        FormMain.PictureBox3.Refresh()
        EditObjectDgvBusy = False
    End Sub

    ''' <summary>
    ''' Fills GridDataArray as a two-column table for one object of drawing drawingindex:
    ''' GridDataArray(0, r) holds a label and GridDataArray(1, r) its value, both as strings. Most
    ''' kinds share rows 0 to 5, kind-specific rows follow, and some kinds reuse lower row numbers
    ''' for their own labels. Coordinates and lengths are converted to the current drawing's units
    ''' and formatted with StrgNum. The array is not cleared first, so any row a kind does not write
    ''' keeps its previous text.
    ''' </summary>
    Public Sub MakeObjectData(ByVal drawingindex As Integer, ByVal thisobjectrow As Integer, ByRef GridDataArray(,) As String)
        If onerrflag Then On Error Resume Next
        Dim Text1 As String = ""
        Dim dx, dy, dz, zd As Single
        Dim Length, Length2D As Single, theta2, theta22, theta32 As Single
        Dim Grade As String
        Dim azimuth, delta As String
        Dim a6 As Integer, ObjectKind As Integer
        Dim a22 As Single
        Dim a7 As Single, a8 As Single
        Dim a15 As String, a13 As String
        Dim a5 As Integer
        Dim a1311, a1712, a1312 As Single
        Dim a3, a9 As String, a1115, a1112 As String
        Dim CircleObjects() As Integer

        Select Case Drawings(drawingindex).ObjectArray(thisobjectrow).kc

            ' Figure (kc 6). Row 0 holds the figure's FontName as its label and its number as its
            ' value, rows 1 to 5 hold lock, fill style, fill colour, position and station, and
            ' each row from 6 on holds one member object.
            Case Is = 6

                ReDim CircleObjects(0)
                ' GetObjects fills CircleObjects with the member count at index 0 and the member
                ' rows from index 1, which is the layout the loop below reads.
                GetObjects(drawingindex, thisobjectrow, CircleObjects)

                If UBound(GridDataArray, 1) < CircleObjects(0) + 5 Then
                    ' ReDim without Preserve discards the caller's contents and makes room for
                    ' rows 0 to count + 5, that is six fixed rows plus one per member; for
                    ' example, 4 members need rows up to 9.
                    ReDim GridDataArray(1, CircleObjects(0) + 5)
                End If
                GridDataArray(0, 0) = Drawings(drawingindex).ObjectArray(thisobjectrow).FontName
                ' Object row 1 is shown as Temporary Figure. Any other figure shows its number
                ' from Str, leading space included, with F appended, so 12 gives " 12F".
                If thisobjectrow = 1 Then
                    GridDataArray(1, 0) = "Temporary Figure"
                Else
                    GridDataArray(1, 0) = Str(thisobjectrow) & "F"
                End If
                GridDataArray(0, 1) = "Locked"
                ' For figures, Locked 2 is shown as TURNOUT; the other kinds below show both 1 and
                ' 2 as ON.
                Select Case Drawings(drawingindex).ObjectArray(thisobjectrow).Locked
                    Case Is = 1
                        GridDataArray(1, 1) = "ON"
                    Case Is = 2
                        GridDataArray(1, 1) = "TURNOUT"
                    Case Else
                        GridDataArray(1, 1) = "OFF"
                End Select
                GridDataArray(0, 2) = "Fill Style"
                ' The fill style is shown without its sign, because the sign is read separately
                ' below to choose between Background and Foreground.
                GridDataArray(1, 2) = CInt(System.Math.Abs(Drawings(drawingindex).ObjectArray(thisobjectrow).FillStyle))
                GridDataArray(0, 3) = "Fill Color"
                ' A colour of 1 is shown as None; any other value is read as an ARGB integer and
                ' shown as the Color's text.
                If Drawings(drawingindex).ObjectArray(thisobjectrow).color = 1 Then
                    GridDataArray(1, 3) = "None"
                Else
                    GridDataArray(1, 3) =
                    System.Drawing.Color.
                    FromArgb(Drawings(drawingindex).
                    ObjectArray(thisobjectrow).color).ToString
                End If
                GridDataArray(0, 4) = "Position"
                ' When the drawing's Position setting is 0, the sign of the fill style decides:
                ' negative shows Background, anything else Foreground. Otherwise the object's own
                ' Position number is shown.
                If Drawings(drawingindex).DrawScreen.Position = 0 Then
                    If Drawings(drawingindex).ObjectArray(thisobjectrow).FillStyle < 0 Then
                        GridDataArray(1, 4) = "Background"
                    Else
                        GridDataArray(1, 4) = "Foreground"
                    End If
                Else
                    GridDataArray(1, 4) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)
                End If

                GridDataArray(0, 5) = "Station"
                ' The Station row reads x1; a value of zero or less shows None.
                If Drawings(drawingindex).ObjectArray(thisobjectrow).x1 <= 0 Then
                    GridDataArray(1, 5) = "None"
                Else
                    GridDataArray(1, 5) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).x1)
                End If

                ' Only value cells are written for member rows. Each shows MakeObjectNumber of the
                ' member's kc and row number.
                For a6 = 0 To CircleObjects(0) - 1
                    ObjectKind = CircleObjects(a6 + 1)
                    a5 = Drawings(CurrentDrawingIndex).ObjectArray(ObjectKind).kc
                    GridDataArray(1, a6 + 6) = MakeObjectNumber(a5, ObjectKind)
                Next a6
            ' Picture (kc 8). Four corners are shown; the fourth corner's x, y and z come from
            ' betapc, betapt and radius. Scale Width is x2 - x1 in drawing units, so corners at x
            ' 10 and x 25 give 15.
            Case Is = 8 'picture
                Dim TypeString As String = ""
                MakeObjectName(TypeString, Drawings(drawingindex).ObjectArray(thisobjectrow).kc)
                GridDataArray(0, 0) = TypeString
                GridDataArray(1, 0) = Str(thisobjectrow)
                GridDataArray(0, 1) = "Layer"
                GridDataArray(1, 1) = Drawings(CurrentDrawingIndex).LayerArray(Drawings(drawingindex).ObjectArray(thisobjectrow).layer).layername
                GridDataArray(0, 2) = "Locked"
                Select Case Drawings(drawingindex).ObjectArray(thisobjectrow).Locked
                    Case Is = 1, 2
                        GridDataArray(1, 2) = "ON"
                    Case Else
                        GridDataArray(1, 2) = "OFF"
                End Select
                GridDataArray(0, 3) = "x1" : GridDataArray(0, 4) = "y1" : GridDataArray(0, 5) = "z1"
                GridDataArray(0, 6) = "x2" : GridDataArray(0, 7) = "y2" : GridDataArray(0, 8) = "z2"
                GridDataArray(0, 9) = "x3" : GridDataArray(0, 10) = "y3" : GridDataArray(0, 11) = "z3"
                GridDataArray(0, 12) = "x4" : GridDataArray(0, 13) = "y4" : GridDataArray(0, 14) = "z4"
                GridDataArray(0, 15) = "Scale Width"
                GridDataArray(0, 16) = "Transparent Color"
                GridDataArray(0, 17) = "Position"

                ConvertToDrawingUnits _
                 (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                GridDataArray(1, 3) = StrgNum(dx)
                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, dy)
                GridDataArray(1, 4) = StrgNum(dy)
                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, dz)
                GridDataArray(1, 5) = StrgNum(dz)
                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, dx)
                GridDataArray(1, 6) = StrgNum(dx)

                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, dy)
                GridDataArray(1, 7) = StrgNum(dy)
                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, dz)
                GridDataArray(1, 8) = StrgNum(dz)

                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x3, dx)
                GridDataArray(1, 9) = StrgNum(dx)

                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y3, dy)
                GridDataArray(1, 10) = StrgNum(dy)
                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z3, dz)
                GridDataArray(1, 11) = StrgNum(dz)

                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).betapc, dx)
                GridDataArray(1, 12) = StrgNum(dx)
                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).betapt, dy)
                GridDataArray(1, 13) = StrgNum(dy)
                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).radius, dz)
                GridDataArray(1, 14) = StrgNum(dz)

                ConvertToDrawingUnits _
                (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x2 - Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                GridDataArray(1, 15) = StrgNum(dx)
                If Drawings(drawingindex).ObjectArray(thisobjectrow).color = 1 Then
                    GridDataArray(1, 16) = "None"
                Else
                    GridDataArray(1, 16) =
                    System.Drawing.Color.FromArgb(Drawings(drawingindex).ObjectArray(thisobjectrow).color).ToString
                End If
                GridDataArray(1, 17) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)
            ' All other kinds share rows 0 to 5 (kind name and number, layer, style, locked, start
            ' cap, end cap) and then add rows according to kc; points and text overwrite some of
            ' these shared rows.
            Case Else
                Dim TypeString As String = ""
                MakeObjectName(TypeString, Drawings(drawingindex).ObjectArray(thisobjectrow).kc)
                GridDataArray(0, 0) = TypeString
                GridDataArray(1, 0) = Str(thisobjectrow)
                GridDataArray(0, 1) = "Layer"
                GridDataArray(0, 2) = "Style"
                GridDataArray(0, 3) = "Locked"

                GridDataArray(0, 4) = "Start Line Cap"
                GridDataArray(0, 5) = "End Line Cap"

                GridDataArray(1, 1) = Drawings(CurrentDrawingIndex).LayerArray(Drawings(drawingindex).ObjectArray(thisobjectrow).layer).layername
                GridDataArray(1, 2) = Drawings(CurrentDrawingIndex).StyleArray(Drawings(drawingindex).ObjectArray(thisobjectrow).Style).StyleName
                Select Case Drawings(drawingindex).ObjectArray(thisobjectrow).Locked
                    Case Is = 1, 2
                        GridDataArray(1, 3) = "ON"
                    Case Else
                        GridDataArray(1, 3) = "OFF"
                End Select

                GridDataArray(1, 4) = GetLineCapName(Drawings(drawingindex).ObjectArray(thisobjectrow).LineStartCap)
                GridDataArray(1, 5) = GetLineCapName(Drawings(drawingindex).ObjectArray(thisobjectrow).LineEndCap)

                ' CalcObjectGradeEquation supplies the Length2D, theta22 and theta32 used by the
                ' grade and length rows below. For lines, Grade is computed before CalcLineData
                ' runs, so it uses these values even though CalcLineData later overwrites Length2D
                ' and theta22.
                CalcObjectGradeEquation(CurrentDrawingIndex, thisobjectrow, Length2D, theta22, theta32)
                Select Case Drawings(drawingindex).ObjectArray(thisobjectrow).kc
                    Case Is = 1 'line
                        GridDataArray(0, 6) = "x1" : GridDataArray(0, 7) = "y1" : GridDataArray(0, 8) = "z1"
                        GridDataArray(0, 9) = "x2" : GridDataArray(0, 10) = "y2" : GridDataArray(0, 11) = "z2"
                        GridDataArray(0, 12) = "Length(x,y,z)"
                        GridDataArray(0, 13) = "Length(x,y)"
                        GridDataArray(0, 14) = "Grade"
                        GridDataArray(0, 15) = "Azimuth"
                        GridDataArray(0, 16) = "Position"
                        ' Grade is theta22 as a percentage, so 0.025 gives 2.5 %. It shows 0.00 %
                        ' when theta22 or Length2D is smaller than 0.0001 in size, so a flat or
                        ' zero-length line does not show a tiny figure.
                        If System.Math.Abs(theta22) < 0.0001 Or System.Math.Abs(Length2D) < 0.0001 Then
                            Grade = "0.00 %"
                        Else
                            Grade = (StrgNum(theta22 * 100.0!) & " %")
                        End If
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                        GridDataArray(1, 6) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, dy)
                        GridDataArray(1, 7) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, dz)
                        GridDataArray(1, 8) = StrgNum(dz)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, dx)
                        GridDataArray(1, 9) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, dy)
                        GridDataArray(1, 10) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, dz)
                        GridDataArray(1, 11) = StrgNum(dz)
                        CalcLineData(Drawings(drawingindex).ObjectArray(thisobjectrow).x1, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, Length, Length2D, theta2, azimuth, a7, a8, theta22, delta, zd)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Length, dz)
                        GridDataArray(1, 12) = StrgNum(dz)
                        ' Row 13 takes theta32 from CalcObjectGradeEquation, not a value from
                        ' CalcLineData.
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, theta32, dy)
                        GridDataArray(1, 13) = StrgNum(dy)
                        GridDataArray(1, 14) = LTrim(Grade)
                        GridDataArray(1, 15) = LTrim(azimuth)
                        GridDataArray(1, 16) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)
                    Case Is = 2 'circle
                        GridDataArray(0, 6) = "PCx" : GridDataArray(0, 7) = "PCy" : GridDataArray(0, 8) = "PCz"
                        GridDataArray(0, 9) = "PTx" : GridDataArray(0, 10) = "PTy" : GridDataArray(0, 11) = "PTz"
                        GridDataArray(0, 12) = "Length (x,y,z)"
                        GridDataArray(0, 13) = "Length (x,y)"
                        GridDataArray(0, 14) = "Grade"
                        GridDataArray(0, 15) = "Delta"
                        GridDataArray(0, 16) = "Radius"
                        GridDataArray(0, 17) = "Rx"
                        GridDataArray(0, 18) = "Ry"
                        GridDataArray(0, 19) = "Tangent"
                        GridDataArray(0, 20) = "Position"
                        ' Circles show the grade without its sign through Math.Abs; lines and
                        ' spirals keep the sign.
                        If System.Math.Abs(theta22) < 0.0001 Or System.Math.Abs(Length2D) < 0.0001 Then
                            Grade = "0.00 %"
                        Else
                            Grade = (StrgNum(Math.Abs(theta22) * 100.0!) & " %")
                        End If

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                        GridDataArray(1, 6) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, dy)
                        GridDataArray(1, 7) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, dz)
                        GridDataArray(1, 8) = StrgNum(dz)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, dx)
                        GridDataArray(1, 9) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, dy)
                        GridDataArray(1, 10) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, dz)
                        GridDataArray(1, 11) = StrgNum(dz)

                        CalcCircleData(Drawings(drawingindex).ObjectArray(thisobjectrow).radius, Drawings(drawingindex).ObjectArray(thisobjectrow).x3, Drawings(drawingindex).ObjectArray(thisobjectrow).y3, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, Drawings(drawingindex).ObjectArray(thisobjectrow).betapc, Drawings(drawingindex).ObjectArray(thisobjectrow).betapt, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, a15, delta, a9)
                        ' Row 12 treats a15 and Length2D as the two legs of a right triangle, so
                        ' 40 and 3 give about 40.11. a15 also fills row 13, and a9 fills the
                        ' Tangent row 19.
                        a13 = CStr((Math.Sqrt((a15 * a15) + (Length2D * Length2D))))
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, a13, a1311)
                        GridDataArray(1, 12) = StrgNum(a1311)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, a15, a1312)
                        GridDataArray(1, 13) = StrgNum(a1312)
                        GridDataArray(1, 14) = LTrim(Grade)
                        GridDataArray(1, 15) = LTrim(delta)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).radius, a1712)
                        GridDataArray(1, 16) = StrgNum(a1712)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x3, a1115)
                        GridDataArray(1, 17) = StrgNum(a1115)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y3, a1112)
                        GridDataArray(1, 18) = StrgNum(a1112)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, a9, a1311)
                        GridDataArray(1, 19) = StrgNum(a1311)
                        GridDataArray(1, 20) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)
                    Case Is = 3 'spiral
                        ' Spiral (kc 3). The TS rows read point 2 and the SC rows read point 1. x3
                        ' supplies the Length (x,y) row, and y3, in radians, supplies the Delta
                        ' row.
                        GridDataArray(0, 6) = "TSx" : GridDataArray(0, 7) = "TSy" : GridDataArray(0, 8) = "TSz"
                        GridDataArray(0, 9) = "SCx" : GridDataArray(0, 10) = "SCy" : GridDataArray(0, 11) = "SCz"
                        GridDataArray(0, 12) = "Length (x,y,z)"
                        GridDataArray(0, 13) = "Length (x,y)"
                        GridDataArray(0, 14) = "Grade"
                        GridDataArray(0, 15) = "Delta"
                        GridDataArray(0, 16) = "SC Rad"
                        GridDataArray(0, 17) = "Position"
                        ' 57.29577952 is 180/π, so a y3 of 0.5 radians is shown as about 28.65
                        ' degrees.
                        a3 = StrgNum(57.29577952 * Drawings(drawingindex).ObjectArray(thisobjectrow).y3)
                        ' SC radius = |x3 / (2 * y3)|, so x3 = 100 and y3 = 0.25 give 200.
                        a22 = Math.Abs(Drawings(drawingindex).ObjectArray(thisobjectrow).x3 / (2 * Drawings(drawingindex).ObjectArray(thisobjectrow).y3))
                        If System.Math.Abs(theta22) < 0.0001 Or System.Math.Abs(Length2D) < 0.0001 Then
                            Grade = "0.00 %"
                        Else
                            Grade = (StrgNum(theta22 * 100.0!) & " %")
                        End If
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, dx)
                        GridDataArray(1, 6) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, dy)
                        GridDataArray(1, 7) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, dz)
                        GridDataArray(1, 8) = StrgNum(dz)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                        GridDataArray(1, 9) = StrgNum(dx)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, dy)
                        GridDataArray(1, 10) = StrgNum(dy)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, dz)
                        GridDataArray(1, 11) = StrgNum(dz)
                        Length2D = Drawings(drawingindex).ObjectArray(thisobjectrow).x3
                        ' The length along the slope is L * sqrt(1 + g²), with plan length L = x3
                        ' and grade g = theta22; L = 100 and g = 0.02 give about 100.02.
                        Length = CStr((Math.Sqrt((Length2D * Length2D) + (theta22 * Length2D * theta22 * Length2D))))
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Length, a1311)
                        GridDataArray(1, 12) = StrgNum(a1311)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x3, a1312)
                        GridDataArray(1, 13) = StrgNum(a1312)
                        GridDataArray(1, 14) = LTrim(Grade)
                        GridDataArray(1, 15) = LTrim(a3)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, a22, a1712)
                        GridDataArray(1, 16) = StrgNum(a1712)
                        GridDataArray(1, 17) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)
                    ' Point (kc 4). Rows 4 to 8 replace the shared cap rows with X, Y, Z, Type and
                    ' Position; Type joins FontName and FillStyle with a space.
                    Case Is = 4 'Point
                        GridDataArray(0, 4) = "X" : GridDataArray(0, 5) = "Y" : GridDataArray(0, 6) = "Z"
                        GridDataArray(0, 7) = "Type" : GridDataArray(0, 8) = "Position"
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                        GridDataArray(1, 4) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, dy)
                        GridDataArray(1, 5) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, dz)
                        GridDataArray(1, 6) = StrgNum(dz)
                        GridDataArray(1, 7) = Drawings(drawingindex).ObjectArray(thisobjectrow).FontName & " " & CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).FillStyle)
                        GridDataArray(1, 8) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)
                    ' Text (kc 5). Rows 2 to 10 replace Style, Locked and the cap rows with
                    ' height, font, bold, italic, X, Y, text, rotation and position. Height is
                    ' FontSize converted to drawing units, and Rotation is shown as stored.
                    Case Is = 5 'Text
                        GridDataArray(0, 2) = "Height"
                        GridDataArray(0, 3) = "Font"
                        GridDataArray(0, 4) = "Bold" : GridDataArray(0, 5) = "Italic"
                        GridDataArray(0, 6) = "X" : GridDataArray(0, 7) = "Y"
                        GridDataArray(0, 8) = "Text"
                        GridDataArray(0, 9) = "Rotation"
                        GridDataArray(0, 10) = "Position"

                        dy = Drawings(drawingindex).ObjectArray(thisobjectrow).FontSize
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, dy, dx)
                        GridDataArray(1, 2) = StrgNum(dx)
                        GridDataArray(1, 3) = Drawings(drawingindex).ObjectArray(thisobjectrow).FontName
                        If Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).FontBold = True Then
                            Text1 = "ON"
                        Else
                            Text1 = "OFF"
                        End If
                        GridDataArray(1, 4) = Text1
                        If Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).FontItalic = True Then
                            Text1 = "ON"
                        Else
                            Text1 = "OFF"
                        End If
                        GridDataArray(1, 5) = Text1
                        ConvertToDrawingUnits _
                            (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                        GridDataArray(1, 6) = StrgNum(dx)

                        ConvertToDrawingUnits _
                            (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, dy)
                        GridDataArray(1, 7) = StrgNum(dy)
                        GridDataArray(1, 8) = Drawings(drawingindex).ObjectArray(thisobjectrow).text
                        GridDataArray(1, 9) = StrgNum(Drawings(drawingindex).ObjectArray(thisobjectrow).Rotation)
                        GridDataArray(1, 10) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)

                    ' Dimension (kc 7). Rows 6 to 11 hold the two end points, 12 and 13 the text
                    ' position from x3 and y3, then the text, Size from radius, Font Size, and
                    ' Distance from CalcLineData's Length.
                    Case Is = 7 'Dimension
                        GridDataArray(0, 6) = "x1" : GridDataArray(0, 7) = "y1" : GridDataArray(0, 8) = "z1"
                        GridDataArray(0, 9) = "x2" : GridDataArray(0, 10) = "y2" : GridDataArray(0, 11) = "z2"
                        GridDataArray(0, 12) = "Text X" : GridDataArray(0, 13) = "Text Y"
                        GridDataArray(0, 14) = "Text"
                        GridDataArray(0, 15) = "Size"
                        GridDataArray(0, 16) = "Font Size"
                        GridDataArray(0, 17) = "Distance"
                        GridDataArray(0, 18) = "Position"

                        CalcLineData(Drawings(drawingindex).ObjectArray(thisobjectrow).x1, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, Length, Length2D, theta2, azimuth, a7, a8, theta22, delta, zd)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                        GridDataArray(1, 6) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, dy)
                        GridDataArray(1, 7) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, dz)
                        GridDataArray(1, 8) = StrgNum(dz)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, dx)
                        GridDataArray(1, 9) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, dy)
                        GridDataArray(1, 10) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, dz)
                        GridDataArray(1, 11) = StrgNum(dz)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x3, dx)
                        GridDataArray(1, 12) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y3, dy)
                        GridDataArray(1, 13) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Length, dz)
                        GridDataArray(1, 14) = Drawings(drawingindex).ObjectArray(thisobjectrow).text

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).radius, dy)
                        GridDataArray(1, 15) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).FontSize, dx)
                        GridDataArray(1, 16) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Length, dx)
                        GridDataArray(1, 17) = StrgNum(dx)
                        GridDataArray(1, 18) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)

                        GridDataArray(0, 6) = "x1" : GridDataArray(0, 7) = "y1" : GridDataArray(0, 8) = "z1"
                        GridDataArray(0, 9) = "x2" : GridDataArray(0, 10) = "y2" : GridDataArray(0, 11) = "z2"
                        GridDataArray(0, 18) = "Position"
                        ConvertToDrawingUnits _
                          (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x1, dx)
                        GridDataArray(1, 6) = StrgNum(dx)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y1, dy)
                        GridDataArray(1, 7) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z1, dz)
                        GridDataArray(1, 8) = StrgNum(dz)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).x2, dx)
                        GridDataArray(1, 9) = StrgNum(dx)

                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, dy)
                        GridDataArray(1, 10) = StrgNum(dy)
                        ConvertToDrawingUnits _
                        (Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(drawingindex).ObjectArray(thisobjectrow).z2, dz)
                        GridDataArray(1, 11) = StrgNum(dz)
                        GridDataArray(1, 18) = CStr(Drawings(drawingindex).ObjectArray(thisobjectrow).Position)
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' Adds one child node for each member of figure Figurenumber under ParentNode, and calls
    ''' itself for member figures, so nested figures form a subtree. A node's text is a letter for
    ''' the kind plus the row number: L line, C circle, S spiral, P for both point and picture (kc 4
    ''' and 8), T text, D dimension, and F for figures followed by the figure's FontName. A member
    ''' is added only when its row is below UBound and its kc is above 0.
    ''' </summary>
    Public Sub MakeFigureNode(ByVal DrawingIndex As Integer, ByVal Figurenumber As Integer, ByVal ParentNode As TreeNode)
        Dim thisobject As Integer
        If onerrflag Then On Error Resume Next
        Dim NodeText As String = "", newNode As TreeNode
        Dim ThisFigureObjects() As Integer
        Dim objectindex As Integer
        ReDim ThisFigureObjects(0)
        GetObjects(DrawingIndex, Figurenumber, ThisFigureObjects)
        For objectindex = 1 To ThisFigureObjects(0)
            thisobject = ThisFigureObjects(objectindex)
            If thisobject < UBound(Drawings(DrawingIndex).ObjectArray) And Drawings(DrawingIndex).ObjectArray(thisobject).kc > 0 Then
                Select Case Drawings(DrawingIndex).ObjectArray(thisobject).kc
                    Case Is = 1
                        'line
                        NodeText = "L" & LTrim(Str(thisobject))
                        ParentNode.Nodes.Add(New TreeNode(NodeText))
                    Case Is = 2
                        NodeText = "C" & LTrim(Str(thisobject))
                        ParentNode.Nodes.Add(New TreeNode(NodeText))
                    Case Is = 3
                        NodeText = "S" & LTrim(Str(thisobject))
                        ParentNode.Nodes.Add(New TreeNode(NodeText))
                    Case Is = 4
                        NodeText = "P" & LTrim(Str(thisobject))
                        ParentNode.Nodes.Add(New TreeNode(NodeText))
                    Case Is = 5
                        NodeText = "T" & LTrim(Str(thisobject))
                        ParentNode.Nodes.Add(New TreeNode(NodeText))
                    Case Is = 6
                        Dim DrawName As String
                        If LTrim(Drawings(DrawingIndex).ObjectArray(thisobject).FontName) <> "" Then
                            DrawName = " " & Drawings(DrawingIndex).ObjectArray(thisobject).FontName
                        Else
                            DrawName = " "
                        End If
                        ' Figure nodes are built with & rather than LTrim(Str()), and the text
                        ' always ends with a space even when FontName is blank, so
                        ' SetTreeViewSelectedNode finds a space after the digits.
                        newNode = ParentNode.Nodes.Add("F" & thisobject & DrawName)
                        MakeFigureNode(DrawingIndex, thisobject, newNode)
                    Case Is = 7
                        NodeText = "D" & LTrim(Str(thisobject))
                        ParentNode.Nodes.Add(New TreeNode(NodeText))
                    Case Is = 8
                        NodeText = "P" & LTrim(Str(thisobject))
                        ParentNode.Nodes.Add(New TreeNode(NodeText))
                End Select
            End If
        Next objectindex
    End Sub
    ''' <summary>
    ''' Rebuilds TreeView1 from the figures of DrawingIndex. It does nothing while a rebuild is
    ''' running, before startup has finished, or while the drawing manager or the tree is hidden.
    ''' The text and expanded state of each top-level node and the position of the selected one are
    ''' saved first. The tree is then cleared and refilled with one node per root figure from object
    ''' row 10 up, with members placed under it through MakeFigureNode. CancelTreeView1_AfterSelect
    ''' is True while nodes are replaced and reselected.
    ''' </summary>
    Public Sub SetupDrawingTree(ByVal DrawingIndex As Integer, ByVal SetSelectedNode As Boolean)
        If onerrflag Then On Error Resume Next
        If DrawingTreeBusy = True Then Exit Sub
        If started = False Then Exit Sub
        If Talrarel.DrawingManagerVisible = False Then Exit Sub
        If Not Talrarel.TreeViewVisible = 1 Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        TimerWasEnabled = FormMain.Timer1.Enabled
        FormMain.Timer1.Enabled = False

        Dim index As Integer
        ' Above this many figures, a progress bar is shown and advanced during the rebuild;
        ' otherwise Panel4 is hidden.
        Dim Maxtreeviewnodes As Integer = 4000
        Dim thisNode As TreeNode
        Dim NodeNumber As Integer
        Dim NumberFigures As Integer, temploop As Integer, TotalObjects As Integer
        Dim templatestring As String
        Dim TempNodeInfo() As TempNodeInfoType
        Dim thispos As Integer
        ' Counts all nodes, children included, so TempNodeInfo is large enough for the top-level
        ' nodes saved below.
        Dim nodecount As Integer = FormMain.TreeView1.GetNodeCount(True)
        DrawingTreeBusy = True
        TotalObjects = UBound(Drawings(DrawingIndex).ObjectArray)
        ' Scanning starts at row 10, as does the build loop below, so rows below 10 never become
        ' top-level nodes.
        For a1 As Integer = 10 To TotalObjects
            If Drawings(DrawingIndex).ObjectArray(a1).kc = 6 Then NumberFigures += 1
        Next
        If NumberFigures > Maxtreeviewnodes Then
            ProgressbarVisible("Updating Drawing Tree", 5)
        Else
            FormMain.Panel4.Visible = False
        End If
        ReDim TempNodeInfo(nodecount)
        If nodecount > 0 Then
            ' Only top-level nodes are visited. index counts them, and thispos keeps the selected
            ' node's position, staying 0 when no top-level node is selected.
            For Each thisNode In FormMain.TreeView1.Nodes
                TempNodeInfo(index).isexpanded = FormMain.TreeView1.Nodes(index).IsExpanded
                TempNodeInfo(index).text = FormMain.TreeView1.Nodes(index).Text
                If FormMain.TreeView1.Nodes(index).IsSelected Then thispos = FormMain.TreeView1.SelectedNode.Index
                index += 1
            Next
        End If
        CancelTreeView1_AfterSelect = True
        FormMain.TreeView1.BeginUpdate()
        FormMain.TreeView1.Nodes.Clear()
        For Figure1 As Integer = 10 To UBound(Drawings(DrawingIndex).ObjectArray)
            If Drawings(DrawingIndex).ObjectArray(Figure1).kc = 6 Then
                ' Only figures with no parent figure (temploop 0) become top-level nodes, and
                ' their members appear beneath them; temploop is reused further down for the
                ' progress percentage.
                GetParentFigureFather(CurrentDrawingIndex, Figure1, temploop)
                If temploop = 0 Then
                    If LTrim(Drawings(DrawingIndex).ObjectArray(Figure1).FontName) <> "" Then
                        templatestring = " " & Drawings(DrawingIndex).ObjectArray(Figure1).FontName
                    Else
                        templatestring = " "
                    End If
                    thisNode = FormMain.TreeView1.Nodes.Add("F" & Figure1 & templatestring)
                    MakeFigureNode(DrawingIndex, Figure1, thisNode)

                    ' Matching is by position and by text. If a figure was added or removed ahead
                    ' of this one, the later nodes shift and no longer line up with their saved
                    ' expanded states.
                    If UBound(TempNodeInfo) > 0 And NodeNumber <= nodecount Then
                        If thisNode.Text = TempNodeInfo(NodeNumber).text Then
                            If TempNodeInfo(NodeNumber).isexpanded Then
                                FormMain.TreeView1.Nodes(NodeNumber).Expand()
                            End If
                        End If
                    End If
                    NodeNumber += 1
                    If NumberFigures > Maxtreeviewnodes Then
                        Dim updatetime As Single
                        If updatetime < DateAndTime.Timer Then
                            ' Progress runs from 5 to 99 percent: 2000 of 8000 figures gives 5 +
                            ' 94 * 0.25 = 28.5, stored as 28. updatetime holds the next Timer
                            ' value at which the bar may move, so it is redrawn about once a
                            ' second.
                            temploop = 5 + 94 * (NodeNumber / NumberFigures)
                            If temploop > 99 Then temploop = 99
                            ProgressbarVisible("Updating Drawing Tree", temploop)
                            updatetime = DateAndTime.Timer + 1
                        End If
                    End If
                End If
            End If
        Next Figure1
        nodecount = FormMain.TreeView1.GetNodeCount(False)
        ' thispos is a position among the top-level nodes from before the rebuild. It is used only
        ' while still in range, and if the order has changed it can select a different figure.
        If nodecount > 0 And SetSelectedNode = True Then
            If thispos < nodecount Then
                FormMain.TreeView1.SelectedNode = FormMain.TreeView1.Nodes(thispos)
                Talrarel.SelectedTreeview1Node = FormMain.TreeView1.SelectedNode.Index
            End If
        End If
        CancelTreeView1_AfterSelect = False
        FormMain.TreeView1.EndUpdate()
        ' Clearing TreeViewChanged stops MasterControl from rebuilding the tree again on its next
        ' pass.
        Drawings(DrawingIndex).TreeViewChanged = False
        FormMain.Panel4.Visible = False
        DrawingTreeBusy = False
        ' Timer1 is restored to its earlier state rather than simply enabled, so a timer that was
        ' off stays off.
        FormMain.Timer1.Enabled = TimerWasEnabled

    End Sub
    ''' <summary>
    ''' Sets ValidTool for the current tool. While zooming (ZoomType above 0), every zoom type
    ''' except 2 is valid. Otherwise only columns 1 to 10, 13 and 15 to 17, the columns 34 to 36 and
    ''' column 61 are valid; MasterRow is not checked.
    ''' </summary>
    Public Sub MouseMasterToolViewCheck(ByRef ValidTool As Boolean)
        '******************************************************************************************
        '               make valid tool in current  template,  tool row/col determination
        '              MasterRow 1 Cols 1-16 and Masterrow 2, cols 1-13, MasterRow4, cols 1,2
        '******************************************************************************************
        If onerrflag Then On Error Resume Next
        ValidTool = False
        If ZoomType > 0 Then
            'zoom is active
            Select Case ZoomType
                Case Is = 2
                    'zoom in or out
                    ValidTool = False 'initialize to a cancel
                Case Else
                    ValidTool = True
            End Select
            Exit Sub
        End If

        Select Case MasterCol
            Case Is = 1, 2, 3, 4, 5 To 10, 13, 15 To 17 'standard drawing commands
                ValidTool = True
            Case Is = 34, 35, 36 'freehand lines with start
                ValidTool = True
            Case Is = 61 'symbols
                ValidTool = True
        End Select
    End Sub
    ''' <summary>
    ''' Copies preferences between the Talrarel fields and My.Settings: True writes to My.Settings,
    ''' False reads from it. Both branches must list the same fields, or a setting is saved and
    ''' never restored, or the other way round. Custom colours are written as text through
    ''' CopyCustomColors but read straight into CustomColor, and AutoToolStates is kept in the
    ''' Reserved3 setting. No Save call is made here.
    ''' </summary>
    Public Sub CopyMySettings(ByVal ReadWriteType As Boolean)
        If onerrflag Then On Error Resume Next
        If ReadWriteType = True Then
            My.Settings.BackgroundColor = Talrarel.BackgroundColor
            My.Settings.ObjectHighlightColor = Talrarel.ObjectHighlightColor
            My.Settings.FigureHighlightColor = Talrarel.FigureHighlightColor
            My.Settings.GridLinesColor = Talrarel.GridLinesColor
            My.Settings.GridTextColor = Talrarel.GridTextColor
            My.Settings.TalrarelFontSize = Talrarel.TalrarelFontSize
            My.Settings.FontName = Talrarel.FontName
            My.Settings.AutoSave = Talrarel.AutoSave
            My.Settings.MakeBak = Talrarel.MakeBak
            My.Settings.AutoSaveTime = Talrarel.AutoSaveTime
            My.Settings.SaveSetupOnExit = Talrarel.SaveSetupOnExit
            My.Settings.TemplateFileName = Talrarel.TemplateFileName
            My.Settings.CarLength = Talrarel.carlength
            My.Settings.CouplerLength = Talrarel.couplerlength
            My.Settings.ToleranceRunrail = Talrarel.toleranceRunrail
            ' Recent files use slots 1 to 4 of FilesOpened, which InitializeTalrarel sizes to
            ' 0..4; slot 0 is not saved.
            My.Settings.LastFiles1 = Talrarel.FilesOpened(1)
            My.Settings.LastFiles2 = Talrarel.FilesOpened(2)
            My.Settings.LastFiles3 = Talrarel.FilesOpened(3)
            My.Settings.LastFiles4 = Talrarel.FilesOpened(4)
            CopyCustomColors()

            My.Settings.PanelTopHeight = Talrarel.PanelTopHeight 'future remove
            My.Settings.PanelLeftWidth = Talrarel.PanelLeftWidth ' future remove
            My.Settings.Panel2Width = Talrarel.TabControl2Width
            My.Settings.Panel3Height = Talrarel.Panel3Height
            My.Settings.Multiview = Talrarel.Multiview
            '*******************************************************************************************
            'Note: When Multiview is True, User must start sketching in the plan picturebox
            '*******************************************************************************************
            My.Settings.TreeViewVisible = Talrarel.TreeViewVisible
            My.Settings.DrawingManagerVisible = Talrarel.DrawingManagerVisible
            My.Settings.InstructionLineVisible = Talrarel.InstructionLineVisible
            My.Settings.CoordinatesLineVisible = Talrarel.CoordinatesLineVisible
            My.Settings.DrawingToolBarX = Talrarel.DrawingToolBarX
            My.Settings.DrawingToolBarY = Talrarel.DrawingToolBarY
            My.Settings.DefaultStartup = Talrarel.DefaultStartup
            My.Settings.Reserved3 = Talrarel.AutoToolStates
            My.Settings.DimensionFraction = Talrarel.DimensionFraction
            My.Settings.LastDrawingFolder = Talrarel.LastDrawingFolder
            My.Settings.LastPicturesFolder = Talrarel.LastPicturesFolder
            My.Settings.LastFolder1 = Talrarel.LastFolder1
            My.Settings.AutoFind = Talrarel.AutoFind
            My.Settings.DTBbuttonsize = Talrarel.DTBbuttonsize ' future remove
            My.Settings.DTBpanelsize = Talrarel.DTBpanelsize : My.Settings.Reserved11 = Talrarel.Reserved11
            My.Settings.Reserved12 = Talrarel.Reserved12 : My.Settings.Reserved13 = Talrarel.Reserved13
            My.Settings.Reserved14 = Talrarel.Reserved14 : My.Settings.Reserved15 = Talrarel.Reserved15
            My.Settings.Reserved16 = Talrarel.Reserved16 : My.Settings.ID = Talrarel.ID
            My.Settings.MaxUndos = Talrarel.MaxUndos
        Else
            Talrarel.BackgroundColor = My.Settings.BackgroundColor
            Talrarel.ObjectHighlightColor = My.Settings.ObjectHighlightColor
            Talrarel.FigureHighlightColor = My.Settings.FigureHighlightColor
            Talrarel.GridLinesColor = My.Settings.GridLinesColor
            Talrarel.GridTextColor = My.Settings.GridTextColor
            Talrarel.TalrarelFontSize = My.Settings.TalrarelFontSize
            Talrarel.FontName = My.Settings.FontName
            Talrarel.AutoSave = My.Settings.AutoSave
            Talrarel.MakeBak = My.Settings.MakeBak
            Talrarel.AutoSaveTime = My.Settings.AutoSaveTime
            Talrarel.SaveSetupOnExit = My.Settings.SaveSetupOnExit
            Talrarel.TemplateFileName = My.Settings.TemplateFileName
            Talrarel.carlength = My.Settings.CarLength
            Talrarel.couplerlength = My.Settings.CouplerLength

            Talrarel.toleranceRunrail = My.Settings.ToleranceRunrail
            Talrarel.FilesOpened(1) = My.Settings.LastFiles1
            Talrarel.FilesOpened(2) = My.Settings.LastFiles2
            Talrarel.FilesOpened(3) = My.Settings.LastFiles3
            Talrarel.FilesOpened(4) = My.Settings.LastFiles4
            CustomColor(1) = My.Settings.CustomColor1
            CustomColor(2) = My.Settings.CustomColor2
            CustomColor(3) = My.Settings.CustomColor3
            CustomColor(4) = My.Settings.CustomColor4
            CustomColor(5) = My.Settings.CustomColor5
            CustomColor(6) = My.Settings.CustomColor6
            CustomColor(7) = My.Settings.CustomColor7
            CustomColor(8) = My.Settings.CustomColor8
            CustomColor(9) = My.Settings.CustomColor9
            CustomColor(10) = My.Settings.CustomColor10
            CustomColor(11) = My.Settings.CustomColor11
            CustomColor(12) = My.Settings.CustomColor12
            CustomColor(13) = My.Settings.CustomColor13
            CustomColor(14) = My.Settings.CustomColor14
            CustomColor(15) = My.Settings.CustomColor15
            Talrarel.PanelTopHeight = My.Settings.PanelTopHeight 'future remove  
            Talrarel.PanelLeftWidth = My.Settings.PanelLeftWidth 'future remove
            Talrarel.TabControl2Width = My.Settings.Panel2Width
            Talrarel.Panel3Height = My.Settings.Panel3Height
            Talrarel.Multiview = My.Settings.Multiview
            '***********************************************************
            'Note: When Multiview is True, User must start sketching in the plan picturebox
            '******************************************************************************
            Talrarel.TreeViewVisible = My.Settings.TreeViewVisible
            Talrarel.DrawingManagerVisible = My.Settings.DrawingManagerVisible
            Talrarel.InstructionLineVisible = My.Settings.InstructionLineVisible
            Talrarel.CoordinatesLineVisible = My.Settings.CoordinatesLineVisible
            Talrarel.DrawingToolBarX = My.Settings.DrawingToolBarX
            Talrarel.DrawingToolBarY = My.Settings.DrawingToolBarY
            Talrarel.DefaultStartup = My.Settings.DefaultStartup
            Talrarel.AutoToolStates = My.Settings.Reserved3
            Talrarel.DimensionFraction = My.Settings.DimensionFraction
            Talrarel.LastDrawingFolder = My.Settings.LastDrawingFolder : Talrarel.LastPicturesFolder = My.Settings.LastPicturesFolder
            Talrarel.LastFolder1 = My.Settings.LastFolder1
            Talrarel.AutoFind = My.Settings.AutoFind
            Talrarel.DTBbuttonsize = My.Settings.DTBbuttonsize 'future remove 
            Talrarel.DTBpanelsize = My.Settings.DTBpanelsize : Talrarel.Reserved11 = My.Settings.Reserved11
            Talrarel.Reserved12 = My.Settings.Reserved12 : Talrarel.Reserved13 = My.Settings.Reserved13
            Talrarel.Reserved14 = My.Settings.Reserved14 : Talrarel.Reserved15 = My.Settings.Reserved15
            Talrarel.Reserved16 = My.Settings.Reserved16
            Talrarel.ID = My.Settings.ID : Talrarel.MaxUndos = My.Settings.MaxUndos
        End If
    End Sub

    ''' <summary>
    ''' Writes CustomColor slots 1 to 15 as their ToString text; slot 0 is not stored.
    ''' </summary>
    Public Sub CopyCustomColors()
        If onerrflag Then On Error Resume Next
        My.Settings.CustomColor1 = CustomColor(1).ToString
        My.Settings.CustomColor2 = CustomColor(2).ToString
        My.Settings.CustomColor3 = CustomColor(3).ToString
        My.Settings.CustomColor4 = CustomColor(4).ToString
        My.Settings.CustomColor5 = CustomColor(5).ToString
        My.Settings.CustomColor6 = CustomColor(6).ToString
        My.Settings.CustomColor7 = CustomColor(7).ToString
        My.Settings.CustomColor8 = CustomColor(8).ToString
        My.Settings.CustomColor9 = CustomColor(9).ToString
        My.Settings.CustomColor10 = CustomColor(10).ToString
        My.Settings.CustomColor11 = CustomColor(11).ToString
        My.Settings.CustomColor12 = CustomColor(12).ToString
        My.Settings.CustomColor13 = CustomColor(13).ToString
        My.Settings.CustomColor14 = CustomColor(14).ToString
        My.Settings.CustomColor15 = CustomColor(15).ToString
    End Sub
    ''' <summary>
    ''' Enables Edit menu items from the current state. Zoom to object needs a highlight, and delete
    ''' and copy need a drag row. Paste needs a bitmap or text on the system clipboard, or a program
    ''' ClipboardObject with a non-zero ObjectNumber. Bring to front and send to back need row 1,
    ''' column 1 and a highlight. Undo and Redo show the text stored in row 0 of the last drawing in
    ''' each list.
    ''' </summary>
    Public Sub SetupEditMenu()
        If onerrflag Then On Error Resume Next
        If HighlightObject = 0 Then
            FormMain.ZoomtoObjectToolStripMenuItem.Enabled = False
        Else
            FormMain.ZoomtoObjectToolStripMenuItem.Enabled = True
        End If
        If DragObjectRow = 0 Then
            FormMain.DeleteToolStripMenuItem.Enabled = False
            FormMain.CopyToClipboardToolStripMenuItem.Enabled = False
        Else
            FormMain.DeleteToolStripMenuItem.Enabled = True
            FormMain.CopyToClipboardToolStripMenuItem.Enabled = True
        End If
        ' The system clipboard is checked before the program's own ClipboardObject, so a bitmap or
        ' text there enables Paste whatever ClipboardObject holds.
        Dim CurrentCbObjects As IDataObject = Clipboard.GetDataObject()
        If CurrentCbObjects.GetDataPresent(GetType(Bitmap)) = True Then
            FormMain.PasteToolStripMenuItem.Enabled = True
        ElseIf Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) Then
            FormMain.PasteToolStripMenuItem.Enabled = True
        ElseIf ClipboardObject.ObjectNumber = 0 Then
            FormMain.PasteToolStripMenuItem.Enabled = False
        Else
            FormMain.PasteToolStripMenuItem.Enabled = True

        End If
        If UndoDrawings.Count > 0 Then
            FormMain.UndoToolStripMenuItem.Enabled = True
            ' The label after Undo: is the text in object row 0 of the last element of
            ' UndoDrawings.
            FormMain.UndoToolStripMenuItem.Text = "Undo: " & UndoDrawings(UndoDrawings.Count - 1).ObjectArray(0).text
        Else
            FormMain.UndoToolStripMenuItem.Enabled = False
            FormMain.UndoToolStripMenuItem.Text = "Undo"
        End If
        If RedoDrawings.Count > 0 Then
            FormMain.RedoToolStripMenuItem.Enabled = True
            FormMain.RedoToolStripMenuItem.Text = "Redo: " & RedoDrawings(RedoDrawings.Count - 1).ObjectArray(0).text
        Else
            FormMain.RedoToolStripMenuItem.Enabled = False
            FormMain.RedoToolStripMenuItem.Text = "Redo"
        End If
        If MasterRow = 1 And MasterCol = 1 And HighlightObject > 0 Then
            FormMain.BringToFrontToolStripMenuItem.Enabled = True
            FormMain.SendToBackToolStripMenuItem.Enabled = True
        Else
            FormMain.BringToFrontToolStripMenuItem.Enabled = False
            FormMain.SendToBackToolStripMenuItem.Enabled = False
        End If
    End Sub
    Public Sub SetupDrawingTreeOrClear()
        If onerrflag Then On Error Resume Next
        If FormMain.AutoUpdateToolStripButton.Checked = True And Talrarel.TreeViewVisible = 1 Then
            SetupDrawingTree(CurrentDrawingIndex, True)
        Else
            If Talrarel.DrawingManagerVisible Then FormMain.TreeView1.Nodes.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Reads one on/off flag from the digits of Talrarel.AutoToolStates. Str puts a leading space
    ''' before a positive number, so character 3 is the second digit, 4 the third and 5 the fourth.
    ''' For 21211, Str gives " 21211": character 3 is 1 (autofind on), 4 is 2 (figure off) and 5 is
    ''' 1 (painter on). A digit of 1 means on and anything else off. Button types other than 2 to 4
    ''' leave autostate as it was passed.
    ''' </summary>
    Public Sub GetAutoButton(ByVal buttontype As Integer, ByRef autostate As Boolean)
        'buttontype = 2 autofind	
        'buttontype = 3 Figure
        'buttontype = 4 Painter
        '***************************************************************************
        If onerrflag Then On Error Resume Next
        ' tempstring is a Single, so the selected character is converted to a number before it is
        ' compared with 1.
        Dim tempstring As Single
        Select Case buttontype
            Case Is = 2
                tempstring = Mid(Str(Talrarel.AutoToolStates), 3, 1)
                If tempstring = 1 Then
                    autostate = True
                Else
                    autostate = False
                End If
            Case Is = 3
                tempstring = Mid(Str(Talrarel.AutoToolStates), 4, 1)
                If tempstring = 1 Then
                    autostate = True
                Else
                    autostate = False
                End If
            Case Is = 4
                tempstring = Mid(Str(Talrarel.AutoToolStates), 5, 1)
                If tempstring = 1 Then
                    autostate = True
                Else
                    autostate = False
                End If

        End Select
    End Sub
    ''' <summary>
    ''' Writes one flag back into AutoToolStates. The button's digit becomes 1 for on or 2 for off,
    ''' at the same character positions GetAutoButton reads, and the string is converted back with
    ''' CSng. For 21211 with type 3 set on, " 21211" becomes " 21111", stored as 21111.
    ''' </summary>
    Public Sub SetAutoState(ByVal buttontype As Integer, ByRef autostate As Boolean)
        'buttontype = 2 autofind
        'buttontype = 3 Figure
        'buttontype = 4 Painter
        '***************************************************************************
        If onerrflag Then On Error Resume Next
        Dim tempstring As String
        tempstring = Str(Talrarel.AutoToolStates)
        Select Case buttontype
            Case Is = 2
                If autostate = True Then
                    Mid(tempstring, 3, 1) = CStr(1)
                Else
                    Mid(tempstring, 3, 1) = CStr(2)
                End If
            Case Is = 3
                If autostate = True Then
                    Mid(tempstring, 4, 1) = CStr(1)
                Else
                    Mid(tempstring, 4, 1) = CStr(2)
                End If
            Case Is = 4
                If autostate = True Then
                    Mid(tempstring, 5, 1) = CStr(1)
                Else
                    Mid(tempstring, 5, 1) = CStr(2)
                End If
        End Select
        ' CSng ignores the leading space that Str added and returns the plain number.
        Talrarel.AutoToolStates = CSng(tempstring)
    End Sub
    ''' <summary>
    ''' Checks a key made of three dot-separated parts. The first two parts go to GetKeyAtPosition,
    ''' and the third, read as an integer, must equal the value it returns. Any other number of
    ''' parts, a third part that is not numeric, or any exception gives False.
    ''' </summary>
    Public Function VerifyKey(ByVal thisKey As String) As Boolean
        VerifyKey = False
        Try
            Dim x0 As Object()
            Dim sk As String
            Dim currentKey As Integer
            x0 = Split(thisKey, ".")
            If x0.Length = 3 Then
                ' The first two parts are joined again with the dot, so 12.3.456 passes 12.3 to
                ' GetKeyAtPosition and compares 456 with its result.
                sk = x0(0) & "." & x0(1)

                currentKey = GetKeyAtPosition(sk)
                If CInt(x0(2)) = currentKey Then
                    VerifyKey = True
                Else
                    VerifyKey = False
                End If
            End If
        Catch e As Exception
            VerifyKey = False
        End Try
    End Function


    ''' <summary>
    ''' Reads a number from the keys resource text. The integer part of k1 is the start position and
    ''' the tenths digit shortens a length of 10: 12.3 gives start 12 and length 10 - 3 = 7, so
    ''' Mid(key, 12, 7) is returned after conversion to Integer. The tenths digit is rounded when
    ''' stored in kk2, which also absorbs Single error such as 2.9999 for .3. Only values whose CInt
    ''' is below 1000 are looked up. A k1 or substring that cannot be converted shows Invalid Key
    ''' Parameter, and the function keeps its initial result.
    ''' </summary>
    Private Function GetKeyAtPosition(ByVal k1 As String) As Integer
        Dim key As String, kk As Single, kk1 As Integer, kk2 As Integer

        key = My.Resources.keys
        GetKeyAtPosition = 0
        Try
            kk = k1
            If CInt(k1) < 1000 Then
                kk1 = Math.Floor(kk)
                kk2 = 10 * (kk - kk1)
                GetKeyAtPosition = Mid(key, kk1, 10 - kk2)
            End If
        Catch ex As Exception
            MsgBox("Invalid Key Parameter")
        End Try
    End Function
End Module
