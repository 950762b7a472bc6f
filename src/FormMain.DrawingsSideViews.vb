' Manages the fixed set of drawing slots in Drawings and the side-view panes, object preview box,
' coordinate entry and train timer built around them. DrawingOpen uses GetHighestEmptyDrawing to
' choose a slot (falling back to slot 1), loads or creates the drawing there, and then rebuilds
' the tabs through SetUpDrawingTabs and redraws. DrawingSave and DrawingSaveAs write a slot back
' to disk and refresh the header, the files list and the tabs. Nearly every routine reads the
' shared CurrentDrawingIndex and the started flag. When onerrflag is True, each routine resumes
' after a failing statement instead of stopping.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.IO
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form
#Region "Drawing Objects"
    ''' <summary>
    ''' Scans every slot and keeps overwriting the result, so it returns the last slot whose
    ''' ObjectArray upper bound is at least 10 and whose FileName is not empty. It returns 0 if no
    ''' slot qualifies, because the function value is never assigned in that case.
    ''' </summary>
    Private Function GetHighestActiveDrawing() As Int32
        'This function returns the highest drawing array open.
        'The highest drawing has, by definition had the most objects added.

        If onerrflag = True Then On Error Resume Next

        Dim rowcounter As Int32

        For rowcounter = 1 To MaxOpenDrawings

            If Drawings(rowcounter).ObjectArray Is Nothing = False Then
                ' An upper bound below 10 is treated as a slot that holds no user objects, so it
                ' is skipped here.
                If UBound(Drawings(rowcounter).ObjectArray) < 10 Then
                    '10 cause we have objectarray(7) is userlayer4 with point zero
                Else
                    If Drawings(rowcounter).FileName <> "" Then

                        GetHighestActiveDrawing = rowcounter

                    End If
                End If

            End If

        Next rowcounter

    End Function
    ''' <summary>
    ''' Despite the comment below, the Exit For statements make this return the lowest-numbered free
    ''' slot. A slot is free if its ObjectArray was never created, or if it has an upper bound under
    ''' 10, is unsaved-flag False, and has an empty or "Un-Titled…" name. It returns 0 when every
    ''' slot is in use, and DrawingOpen handles that 0 by reusing slot 1.
    ''' </summary>
    Private Function GetHighestEmptyDrawing() As Int32
        'This function returns the highest drawing array open.
        'The highest drawing has, by definition had the most objects added.

        If onerrflag = True Then On Error Resume Next

        Dim rowcounter As Int32

        For rowcounter = 1 To MaxOpenDrawings

            If Drawings(rowcounter).ObjectArray Is Nothing = True Then
                GetHighestEmptyDrawing = rowcounter
                Exit For
            Else
                If UBound(Drawings(rowcounter).ObjectArray) < 10 Then
                    '10 cause we have objectarray(7) is userlayer4 with point zero
                    If Drawings(rowcounter).SaveFlag = False Then
                        ' The Or is not short-circuiting, but both tests are plain string reads,
                        ' so evaluating both does no harm.
                        If Drawings(rowcounter).FileName = "" Or VB.Left(Drawings(rowcounter).FileName, 9) = "Un-Titled" Then
                            GetHighestEmptyDrawing = rowcounter
                            Exit For
                        End If
                    End If
                End If
            End If
        Next rowcounter

    End Function
    ''' <summary>
    ''' Rebuilds TabControl1 from scratch. It walks the slots in order and gives each one with an
    ''' ObjectArray upper bound of 9 or more the next of the five fixed TabPage controls. Each
    ''' page's Tag stores the slot number, and the page for CurrentDrawingIndex becomes the selected
    ''' page. cancelselectedindexchange stays True for the whole rebuild and is only reset to False
    ''' at the end.
    ''' </summary>
    Private Sub SetUpDrawingTabs()
        If onerrflag = True Then On Error Resume Next
        Dim rowcounter As Int32
        Dim tabcount As Int32
        Dim tempstring As String
        Dim focustab As Int32
        cancelselectedindexchange = True

        ' Clearing removes the pages from the control but keeps TabPage1 to TabPage5 themselves,
        ' so they can be added again below.
        TabControl1.TabPages.Clear()
        For rowcounter = 1 To MaxOpenDrawings
            If Drawings(rowcounter).ObjectArray Is Nothing = False Then
                If UBound(Drawings(rowcounter).ObjectArray) >= 9 Then
                    ' The header text is shortened to the configured width, and the full path goes
                    ' in the tooltip.
                    tempstring = GetAbriviatedName(Drawings(rowcounter).FileName, Talrarel.DrawingTabPageHeaderWidth)
                    '--------------------------------------------------------------
                    tabcount = tabcount + 1
                    ' Only counts 1 to 5 have a page; a sixth or later qualifying slot is counted
                    ' but gets no tab.
                    Select Case tabcount
                        Case 1
                            TabControl1.TabPages.Add(TabPage1)
                            TabPage1.Tag = rowcounter
                            TabPage1.Text = tempstring
                            TabPage1.ToolTipText = Drawings(rowcounter).FileName
                        Case 2
                            TabControl1.TabPages.Add(TabPage2)
                            TabPage2.Tag = rowcounter
                            TabPage2.Text = tempstring
                            TabPage2.ToolTipText = Drawings(rowcounter).FileName
                        Case 3
                            TabControl1.TabPages.Add(TabPage3)
                            TabPage3.Tag = rowcounter
                            TabPage3.Text = tempstring
                            TabPage3.ToolTipText = Drawings(rowcounter).FileName
                        Case 4
                            TabControl1.TabPages.Add(TabPage4)
                            TabPage4.Tag = rowcounter
                            TabPage4.Text = tempstring
                            TabPage4.ToolTipText = Drawings(rowcounter).FileName
                        Case 5
                            TabControl1.TabPages.Add(TabPage5)
                            TabPage5.Tag = rowcounter
                            TabPage5.Text = tempstring
                            TabPage5.ToolTipText = Drawings(rowcounter).FileName
                    End Select
                    '--------------------------------------------------------------
                    If rowcounter = CurrentDrawingIndex Then
                        focustab = tabcount
                    End If
                End If
            End If
        Next rowcounter
        ' With no qualifying slot, TabPage1 stands in for slot 1, so the control is never left
        ' without a page.
        If tabcount = 0 Then
            'object array has not been created yet, set up a tab first
            TabControl1.TabPages.Add(TabPage1)
            TabPage1.Tag = 1
            TabPage1.Text = GetAbriviatedName(Drawings(1).FileName, Talrarel.DrawingTabPageHeaderWidth) & "  "
            focustab = 1
        End If
        ' focustab is a 1-based count and SelectedIndex is 0-based. For example, if the current
        ' drawing gets the third tab, the index is 2.
        TabControl1.SelectedIndex = (focustab - 1)
        cancelselectedindexchange = False

    End Sub
    ''' <summary>
    ''' Opens a drawing into a slot. FileType 1 means a DXF import; any other value means a .crw
    ''' drawing. An empty or blank NewName shows the open dialog first. A name starting with
    ''' "Un-Titled" creates a blank drawing rather than reading a file. The order matters: the slot
    ''' is chosen and cleared, the file is read, train state is reset or updated, the view is fitted
    ''' if needed, and then layers, buttons, tabs, 3D and Runrail are set up before the final draw.
    ''' </summary>
    Private Sub DrawingOpen(ByVal FileType As Int32, ByVal NewName As String)
        Dim i As Int32
        Dim ActualDrawing As Int32
        Dim cancel1 As Boolean
        Dim tempstring As String
        Dim iserror As Boolean
        Dim DrawingName As String

        If onerrflag = True Then On Error Resume Next

        ' VB.Timer gives seconds since midnight, and it is stored as the start time of this open.
        ReadTime = VB.Timer()
        If Talrarel.RunRail Then
            ' A running train on the current drawing is stopped before the current drawing
            ' changes.
            StopStartTrain(CurrentDrawingIndex, False)
        End If
        If LTrim(NewName) = "" Then
            Select Case FileType
                Case 1
                    OpenFileDialog1.Filter = "*.DXF (Acad DXF Drawing)|*.dxf"
                Case Else
                    OpenFileDialog1.Filter = "*.CRW (Talrarel Drawing)|*.crw"
            End Select
            If Talrarel.LastDrawingFolder <> "" Then OpenFileDialog1.InitialDirectory = Path.GetDirectoryName(Talrarel.LastDrawingFolder)
            If OpenFileDialog1.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                Exit Sub
            End If
            NewName = OpenFileDialog1.FileName
            ' The full file path is stored; callers take GetDirectoryName of it to get the folder.
            Talrarel.LastDrawingFolder = NewName
        End If
        ' An imported DXF takes the .crw name. Names are compared as exact strings, with the name the
        ' drawing will take. A match only brings the open drawing's tab forward and ends the open.
        DrawingName = IIf(FileType = 1, Mid$(NewName, 1, Len(NewName) - 3) & "crw", NewName)
        For i = 1 To MaxOpenDrawings
            If Drawings(i).FileName = DrawingName Then
                SetTabFocus(i)
                MsgBox("The file:  " & Drawings(i).FileName & "  is already open.")
                Exit Sub
            End If
        Next i
        ActualDrawing = GetHighestEmptyDrawing()

        ' The check for values above MaxOpenDrawings is kept together with the 0 case. Either way,
        ' slot 1 is reused, and the user is asked to save it only if it has unsaved changes.
        If (ActualDrawing > MaxOpenDrawings) Or (ActualDrawing = 0) Then
            If Drawings(1).SaveFlag Then
                'Max Drawings reached, close one
                tempstring = "This will exceed the maximum open drawings. " & _
                             "Therefore, a drawing needs to be closed."
                AskIfSaveFirst(1, tempstring, "Close Drawing", cancel1)
                ' A cancelled save prompt aborts before any slot state has been touched.
                If cancel1 Then Exit Sub
            End If
            CurrentDrawingIndex = 1
        Else
            CurrentDrawingIndex = ActualDrawing
        End If
        If VB.Left(NewName, 9) = "Un-Titled" Then
            NewDrawing(CurrentDrawingIndex, True)
            NewName = Drawings(CurrentDrawingIndex).FileName
            Call ResetUndo(CurrentDrawingIndex)
            If started Then
                ClearScreen()
                ZeroFlags()
            End If
        Else
            ' The name is set before NewDrawing(…, False) runs, so the slot already carries the
            ' .crw name when it is cleared and read.
            Drawings(CurrentDrawingIndex).FileName = DrawingName
            NewDrawing(CurrentDrawingIndex, False)
            If started Then
                ClearScreen()
                ZeroFlags()
                SetUpDrawingTabs()
            End If
            ResetRunrail(CurrentDrawingIndex)
            ReadDrawing(FileType, NewName, CurrentDrawingIndex, iserror, False, False, False, False)
            If iserror Then
                ' If the read fails, the slot is replaced with a fresh untitled drawing, and
                ' NewName takes that generated name.
                NewDrawing(CurrentDrawingIndex, True)
                NewName = Drawings(CurrentDrawingIndex).FileName
            End If
            Call ResetUndo(CurrentDrawingIndex)
            If Drawings(CurrentDrawingIndex).Trains Is Nothing Then
                'NewDrawing was just performed... therfore there is no train array
                ResetRunrail(CurrentDrawingIndex)
            Else
                If UBound(Drawings(CurrentDrawingIndex).Trains) > 1 Then
                    ' Both of the first two trains sitting at (0,0) is taken to mean no saved
                    ' train positions, so Runrail starts fresh. Otherwise, the saved cars are
                    ' brought up to date with RunrailFreeCarUpdate.
                    If Drawings(CurrentDrawingIndex).Trains(1).CurrentX = 0 And Drawings(CurrentDrawingIndex).Trains(1).CurrentY = 0 And Drawings(CurrentDrawingIndex).Trains(2).CurrentX = 0 And Drawings(CurrentDrawingIndex).Trains(2).CurrentY = 0 Then
                        ResetRunrail(CurrentDrawingIndex)
                    Else
                        RunrailFreeCarUpdate(CurrentDrawingIndex)
                    End If
                Else
                    ResetRunrail(CurrentDrawingIndex)
                End If
            End If
        End If
        Cursor.Current = Cursors.WaitCursor
        SetHeaderFileName(CurrentDrawingIndex)
        ' A scale of 0 or above 9999999 triggers GetMaxScreen, which recomputes scale and corner
        ' from the PictureBox1 client size so the whole drawing fits.
        If (Drawings(CurrentDrawingIndex).DrawScreen.CRScale = 0 Or Drawings(CurrentDrawingIndex).DrawScreen.CRScale > 9999999.0F) Then
            Call GetMaxScreen(0, CurrentDrawingIndex, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CornerZ)
        End If
        ' CancelDrawingScreen is held True while layers, label and grid buttons, and tabs are
        ' rebuilt, and is released before the final DrawDrawing.
        CancelDrawingScreen = True
        If (started) Then SetupLayersStyles(CurrentDrawingIndex)
        SetupLabelButtons(CurrentDrawingIndex)
        SetupGridButtons(CurrentDrawingIndex)
        SetUpDrawingTabs()
        CancelDrawingScreen = False
        If Talrarel.View3d And started Then
            Call Setup3dMisc(CurrentDrawingIndex)
            Call Setup3dLayers(CurrentDrawingIndex)
        End If
        If Talrarel.RunRail Then RunRailActivate(CurrentDrawingIndex)
        ResetDefault3dView = True

        ' Marks this slot's 3D view and the Runrail view as needing a refresh on their next
        ' update.
        Talrarel.View3dChanged(CurrentDrawingIndex) = True
        Talrarel.RunrailMustUpdate = True
        If started = True Then ProgressbarVisible("Drawing new file...", 100)
        Call DrawDrawing(CurrentDrawingIndex)
        SetupDrawingTreeOrClear()
        If started = True Then Panel4.Refresh()

        ' After the draw, the form is relaid out, the file is added to the loaded-files list, and
        ' focus returns to the main picture box.
        FormMainResize(False)
        FilesLoadedList(Drawings(CurrentDrawingIndex).FileName)
        MasterControl(True)

        PictureBox1.Focus()
        If started = True Then Panel4.Visible = False

    End Sub
    ''' <summary>
    ''' Saves a slot to its current name. An empty or untitled name is sent to DrawingSaveAs
    ''' instead. Otherwise, an optional backup is made, any existing file is deleted, and the
    ''' drawing is written fresh, after which the unsaved flag is cleared and the header and cursor
    ''' are refreshed.
    ''' </summary>
    Private Sub DrawingSave(ByVal DrawingIndex As Int32)

        Dim daFileNum As Int32
        If onerrflag = True Then On Error Resume Next

        If (Drawings(DrawingIndex).FileName = "" Or VB.Left(Drawings(DrawingIndex).FileName, 9) = "Un-Titled") Then
            'NEW DRAWING, ASK FOR SAVE FILE NAME
            DrawingSaveAs(DrawingIndex, False)
        Else
            If (Talrarel.MakeBak) Then SaveBackup(DrawingIndex)
            ' Dir returns a non-empty name only when the file exists, so the delete runs only for
            ' a file that is already on disk.
            If Dir(Drawings(DrawingIndex).FileName, FileAttribute.Normal) <> "" Then
                System.IO.File.Delete(Drawings(DrawingIndex).FileName)
            End If
            WriteDrawing(Drawings(DrawingIndex).FileName, DrawingIndex)
            Drawings(DrawingIndex).SaveFlag = False
            FilesLoadedList(Drawings(DrawingIndex).FileName)
            SetHeaderFileName(DrawingIndex)
            SetupCursor()
        End If

    End Sub
#End Region

#Region "Drawing Preview Line Caps"
    Private Sub LineCapStart_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs)

        If onerrflag = True Then On Error Resume Next

        ' Item drawing for the start line-cap list is delegated to DrawComboEndStyle, with 0 as
        ' its second argument.
        DrawComboEndStyle(e, 0)

    End Sub
#End Region

#Region "Form Stuff"
    Private Sub Form1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If onerrflag = True Then On Error Resume Next
        ToolsHide()
    End Sub
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If onerrflag = True Then On Error Resume Next
        ' The form's close-event Cancel flag is passed to EndTALRAREL along with True.
        EndTALRAREL(e.Cancel, True)
    End Sub
#End Region

#Region "Drawing Objects Splitters"
    Private Sub Splitters_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Splitter2.LocationChanged, Splitter1.LocationChanged
        If onerrflag = True Then On Error Resume Next
        If started = False Then Exit Sub
        ' Splitter moves before startup are ignored, so layout runs only once the form is up.
        DrawingTabsResize()
    End Sub
    Private Sub ObjectTab_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ObjectsTab.Resize
        If onerrflag = True Then On Error Resume Next
        DrawingTabsResize()
    End Sub
    Dim inDrawingTabsResize As Boolean
    ''' <summary>
    ''' Places TreeView1 directly under Splitter2 and its toolstrip, filling the rest of ObjectsTab.
    ''' The inDrawingTabsResize flag blocks re-entry while the tree is being moved. For example,
    ''' with Splitter2 at top 200 and height 4, and a toolstrip 25 high, the tree top is 231 and its
    ''' height is the tab client height minus 231.
    ''' </summary>
    Private Sub DrawingTabsResize()
        Dim tempheight As Int32
        If onerrflag = True Then On Error Resume Next
        If started = False Then Exit Sub
        If inDrawingTabsResize = True Then Exit Sub
        inDrawingTabsResize = True
        DgvObject.BringToFront()
        tempheight = Splitter2.Top + Splitter2.Height + DrawingTreeToolStrip.Height + 2
        TreeView1.Top = tempheight
        TreeView1.Height = ObjectsTab.ClientSize.Height - tempheight
        TreeView1.Left = Splitter2.Left
        TreeView1.Width = Splitter2.Width
        PictureBox3.Refresh()
        inDrawingTabsResize = False
    End Sub
#End Region

#Region "Editing in Drawing Object Table tab "
    Private Sub PictureBox3_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox3.MouseMove
        If onerrflag = True Then On Error Resume Next
        ToolsHide()
    End Sub
    ''' <summary>
    ''' Draws the object preview for the object being created first, then the highlighted object,
    ''' and otherwise the object found while editing in DgvObject. A row is only previewed when its
    ''' kc is above 0. The preview is skipped until a drawing is current, and the box is cleared to
    ''' the background colour while DrawingOpenCancel is set.
    ''' </summary>
    Private Sub PictureBox3_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox3.Paint
        Dim row As Int32
        If onerrflag = True Then On Error Resume Next
        If CurrentDrawingIndex = 0 Then Exit Sub
        If DrawingOpenCancel Then
            e.Graphics.Clear(Color.FromArgb(Talrarel.BackgroundColor))
            Exit Sub
        End If
        If HighlightObject > 0 Or FigureCreateObjectRow > 0 Then
            If FigureCreateObjectRow > 0 Then
                row = FigureCreateObjectRow
            Else
                row = HighlightObject
            End If
            If Drawings(CurrentDrawingIndex).ObjectArray(row).kc > 0 Then
                DrawObjectPreview(CurrentDrawingIndex, row, PictureBox3, e.Graphics)
            End If
        Else
            ' And evaluates both sides; FoundObjectRow must also be positive for the preview to be
            ' drawn.
            If DgvObject.EditObject IsNot Nothing And FoundObjectRow > 0 Then
                DrawObjectPreview(CurrentDrawingIndex, FoundObjectRow, PictureBox3, e.Graphics)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Asks for a .crw name and writes the slot under it. The dialog repeats until the user picks a
    ''' name no open slot already uses, or cancels. cancel reports the user's choice back to the
    ''' caller. The slot's FileName changes only after the write, and the tabs are then rebuilt so
    ''' the new name shows.
    ''' </summary>
    Private Sub DrawingSaveAs(ByVal DrawingIndex As Int32, ByRef cancel As Boolean)
        Dim tempname As String
        Dim i As Int32
        If onerrflag = True Then On Error Resume Next
ReStartSaveAs:
        SaveFileDialog1.Filter = "*.CRW (Talrarel Drawing)|*.crw"
        tempname = Path.GetDirectoryName(Drawings(DrawingIndex).FileName)
        ' A drawing with a path starts the dialog in its own folder; otherwise the dialog starts
        ' from the folder of the last drawing used.
        If tempname <> "" Then
            SaveFileDialog1.InitialDirectory = tempname
            Talrarel.LastDrawingFolder = tempname
        ElseIf Talrarel.LastDrawingFolder <> "" Then
            SaveFileDialog1.InitialDirectory = Path.GetDirectoryName(Talrarel.LastDrawingFolder)
        End If
        SaveFileDialog1.FileName = Drawings(DrawingIndex).FileName
        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            tempname = SaveFileDialog1.FileName
            Talrarel.LastDrawingFolder = tempname
            For i = 1 To MaxOpenDrawings
                ' The match is an exact string compare against every slot, including this one, so
                ' choosing the drawing's current name also re-prompts.
                If Drawings(i).FileName = tempname Then
                    MsgBox(tempname & " is already open.")
                    tempname = ""
                    GoTo ReStartSaveAs
                End If
            Next i
            ' Object array space is checked before WriteDrawing serializes the slot.
            CheckObjectArraySpace(DrawingIndex)
            WriteDrawing(tempname, DrawingIndex)
            Drawings(DrawingIndex).SaveFlag = False
            Drawings(DrawingIndex).FileName = tempname
            cancel = False
            FilesLoadedList(Drawings(DrawingIndex).FileName)
            SetHeaderFileName(DrawingIndex)
            SetUpDrawingTabs()
        Else
            cancel = True
        End If

    End Sub
#End Region

#Region "Runrail Timer"
    Dim inTimerTick As Boolean
    Dim lastFpsTime As Double
    Dim tickCount As Int32

    ''' <summary>
    ''' Each tick advances the trains, repaints the main view, and renders the 3D form unless
    ''' rendercancel is set. inTimerTick drops any tick that arrives while one is still running.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim tnow As Double
        Dim tdiff As Double
        If onerrflag = True Then On Error Resume Next
        If inTimerTick = True Then Exit Sub
        inTimerTick = True
        TrainStep()
        RunrailRefreshCheck = False
        PictureBox1.Refresh()
        If Talrarel.View3d Then
            If rendercancel = False Then
                Form3d1.Render()
            End If
        End If


        ' Every 20 ticks, the elapsed time tdiff gives frames per second as 20/tdiff and the mean
        ' time per tick as 1000·tdiff/20 = 50·tdiff ms. For example, tdiff = 0.8 s shows 25.0 fps
        ' and 40.0 ms. lastFpsTime starts at 0, so the first reading measures from midnight.
        tickCount = tickCount + 1
        If tickCount >= 20 Then
            tickCount = 0
            tnow = VB.Timer()
            tdiff = tnow - lastFpsTime
            RunrailFPS.Text = (20 / tdiff).ToString("f1") & " fps" & vbLf & (50 * tdiff).ToString("f1") & " ms"
            lastFpsTime = tnow
        End If
        inTimerTick = False
    End Sub
#End Region

#Region "UnDo"
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If onerrflag = True Then On Error Resume Next
        PictureBox1.Refresh()
    End Sub
    ''' <summary>
    ''' Each of the four side-view scroll bars has its own re-entry guard and its own last thumb
    ''' value.
    ''' </summary>
    Dim inHScroll1 As Boolean
    Dim inVScroll1 As Boolean
    Dim inHScroll2 As Boolean
    Dim inVScroll2 As Boolean
    Dim lastHScroll1 As Int32
    Dim lastVScroll1 As Int32
    Dim lastHScroll2 As Int32
    Dim lastVScroll2 As Int32
    ''' <summary>
    ''' The scroll bars act as self-centring joysticks. Each move passes the change from the last
    ''' value, last minus new, to Scrolling, and EndScroll snaps the thumb and the stored value back
    ''' to 50. For example, last 50 and new 47 scroll by 3. A stored 0 means no scroll yet and is
    ''' read as 50. Horizontal bars pass 1 and vertical bars pass 0 as Scrolling's third argument.
    ''' </summary>
    Private Sub HScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar1.Scroll
        Dim tempint As Int32
        If onerrflag = True Then On Error Resume Next
        If inHScroll1 = True Or started = False Then Exit Sub
        inHScroll1 = True
        If e.Type = ScrollEventType.EndScroll Then
            e.NewValue = 50
            lastHScroll1 = 50
        Else
            If lastHScroll1 = 0 Then lastHScroll1 = 50
            tempint = (lastHScroll1 - e.NewValue)
            If tempint <> 0 Then
                ' The left pane passes 1 as the last argument, and the right-pane handlers pass 2.
                ' Both panes use the current drawing's single DrawScreen.
                Scrolling(False, CurrentDrawingIndex, 1, tempint, PictureBoxSideLeft, sideleft_BufferGraphics, sideleft_BufferBitmap, Drawings(CurrentDrawingIndex).DrawScreen, 1)
                lastHScroll1 = e.NewValue
            End If
        End If
        inHScroll1 = False
    End Sub
    Private Sub VScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar1.Scroll
        Dim tempint As Int32
        If onerrflag = True Then On Error Resume Next
        If inVScroll1 = True Or started = False Then Exit Sub
        inVScroll1 = True
        If e.Type = ScrollEventType.EndScroll Then
            e.NewValue = 50
            lastVScroll1 = 50
        Else
            If lastVScroll1 = 0 Then lastVScroll1 = 50
            tempint = (lastVScroll1 - e.NewValue)
            If tempint <> 0 Then
                Scrolling(False, CurrentDrawingIndex, 0, tempint, PictureBoxSideLeft, sideleft_BufferGraphics, sideleft_BufferBitmap, Drawings(CurrentDrawingIndex).DrawScreen, 1)
                lastVScroll1 = e.NewValue
            End If
        End If
        inVScroll1 = False

    End Sub
    Private Sub HScrollBar2_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScrollBar2.Scroll
        Dim tempint As Int32
        If onerrflag = True Then On Error Resume Next
        If inHScroll2 = True Or started = False Then Exit Sub
        inHScroll2 = True
        If e.Type = ScrollEventType.EndScroll Then
            e.NewValue = 50
            lastHScroll2 = 50
        Else
            If lastHScroll2 = 0 Then lastHScroll2 = 50
            tempint = (lastHScroll2 - e.NewValue)
            If tempint <> 0 Then
                Scrolling(False, CurrentDrawingIndex, 1, tempint, PictureBoxSideRight, sideright_BufferGraphics, sideright_BufferBitmap, Drawings(CurrentDrawingIndex).DrawScreen, 2)
                lastHScroll2 = e.NewValue
            End If
        End If
        inHScroll2 = False
    End Sub
    Private Sub VScrollBar2_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollBar2.Scroll
        Dim tempint As Int32
        If onerrflag = True Then On Error Resume Next
        If inVScroll2 = True Or started = False Then Exit Sub
        inVScroll2 = True
        If e.Type = ScrollEventType.EndScroll Then
            e.NewValue = 50
            lastVScroll2 = 50
        Else
            If lastVScroll2 = 0 Then lastVScroll2 = 50
            tempint = (lastVScroll2 - e.NewValue)
            If tempint <> 0 Then
                Scrolling(False, CurrentDrawingIndex, 0, tempint, PictureBoxSideRight, sideright_BufferGraphics, sideright_BufferBitmap, Drawings(CurrentDrawingIndex).DrawScreen, 2)
                lastVScroll2 = e.NewValue
            End If
        End If
        inVScroll2 = False
    End Sub

#End Region

#Region "ToolBarSideRight & ToolBarSideLeft_ButtonClick Events"
    ''' <summary>
    ''' Dispatches by the clicked button's position in the toolbar, so the button order must match
    ''' RightButtonClick. Zoom out, in and fit call SetZoomWindow with codes 4, 1 and 2 for pane 2.
    ''' The max button shows only the bottom row with the right pane (DrawWindowMax = 2) or restores
    ''' all panes (0), then relays out the form.
    ''' </summary>
    Private Sub ToolBarSideRight_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarSideRight.ButtonClick
        Dim tempsingle As Single
        If onerrflag = True Then On Error Resume Next
        tempsingle = PictureBoxSideRight.ClientSize.Height / PictureBoxSideRight.ClientSize.Width
        Select Case ToolBarSideRight.Buttons.IndexOf(e.Button)
            Case RightButtonClick.RightZoomOut
                SetZoomWindow(2, 4, False)
            Case RightButtonClick.RightZoomIn
                SetZoomWindow(2, 1, False)
            Case RightButtonClick.RightZoomFit
                SetZoomWindow(2, 2, False)
            Case RightButtonClick.RightWindowMax
                If SideRightMax.Pushed Then
                    DrawWindowMax = 2
                    PanelTop.Visible = False
                    PanelBottom.Visible = True
                    PanelLeft.Visible = False
                    PanelRight.Visible = True
                    ToolBarSideLeft.Visible = False
                    ToolBarSideRight.Visible = True
                    PanelRight.Height = PanelMain.Height
                    SplitterVert.Visible = False
                    SplitterHorz.Visible = False
                Else
                    DrawWindowMax = 0
                    PanelTop.Visible = True
                    PanelBottom.Visible = True
                    PanelLeft.Visible = True
                    PanelRight.Visible = True
                    ToolBarSideLeft.Visible = True
                    ToolBarSideRight.Visible = True
                    PanelRight.Height = PanelBottom.Height
                    SplitterVert.Visible = True
                    SplitterHorz.Visible = True
                End If
                FormMainResize(True)
            Case RightButtonClick.RightZoomFence
                ZoomType = 1
                CommandZoomInFence(False)
        End Select
    End Sub
    ''' <summary>
    ''' The left-pane twin of the handler above. It uses pane 1 and LeftButtonClick order.
    ''' Maximising sets DrawWindowMax to 1 and sizes PanelLeft to all of PanelMain. Restoring gives
    ''' PanelLeft half of PanelBottom's width.
    ''' </summary>
    Private Sub ToolBarSideLeft_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarSideLeft.ButtonClick
        Dim tempsingle As Single
        If onerrflag = True Then On Error Resume Next
        tempsingle = PictureBoxSideLeft.ClientSize.Height / PictureBoxSideLeft.ClientSize.Width
        Select Case ToolBarSideLeft.Buttons.IndexOf(e.Button)
            Case LeftButtonClick.LeftZoomOut
                SetZoomWindow(1, 4, False)
            Case LeftButtonClick.LeftZoomIn
                SetZoomWindow(1, 1, False)
            Case LeftButtonClick.LeftZoomFit
                SetZoomWindow(1, 2, False)
            Case LeftButtonClick.LeftWindowMax
                If SideLeftMax.Pushed Then
                    DrawWindowMax = 1
                    PanelTop.Visible = False
                    PanelBottom.Visible = True
                    PanelLeft.Visible = True
                    PanelRight.Visible = False
                    ToolBarSideLeft.Visible = True
                    ToolBarSideRight.Visible = False
                    SplitterVert.Visible = False
                    SplitterHorz.Visible = False
                    PanelLeft.Width = PanelMain.Width
                    PanelLeft.Height = PanelMain.Height
                Else
                    DrawWindowMax = 0
                    PanelTop.Visible = True
                    PanelBottom.Visible = True
                    PanelLeft.Visible = True
                    PanelRight.Visible = True
                    ToolBarSideLeft.Visible = True
                    ToolBarSideRight.Visible = True
                    SplitterVert.Visible = True
                    SplitterHorz.Visible = True
                    PanelLeft.Width = CInt(PanelBottom.Width / 2)
                End If
                FormMainResize(True)
            Case LeftButtonClick.LeftZoomFence
                ZoomType = 1
                CommandZoomInFence(False)
        End Select
    End Sub
#End Region

#Region "Coordinates Input"
    ''' <summary>
    ''' Opens a three-value entry box beside the status toolstrip and applies the result. For
    ''' coordinates and distances, the entry box is seeded from the stored trio for that mode, and
    ''' accepted values are stored back so the next open shows them. For DrawingView, it is seeded
    ''' from the current scale and lower-left corner. Accepted values either drive MouseMaster as a
    ''' point, a drag, or a move, or they replace the view.
    ''' </summary>
    Private Sub CoordinatesClick(ByVal index As Int32)
        Dim ErrNum As Int32
        Dim Entry1Text As String
        Dim Entry2Text As String
        Dim Entry3Text As String
        Dim Entry4Text As String
        Dim LeftOffset As Int32
        Dim FlagTemp As Int32
        If onerrflag = True Then On Error Resume Next
        ErrNum = 11
        Select Case index
            Case ButtonPanel.Coordinates
                Entry1Text = "Enter the coordinates below"
                Entry2Text = "X coordinate"
                Entry3Text = "Y coordinate"
                Entry4Text = "Z coordinate"
                ie = iq
                il = ir
                io = it
                ' LeftOffset adds up the toolstrip item widths to the left of the clicked item, so
                ' the box opens roughly under it.
                LeftOffset = Panel5.Left + ToolStripCoordinates.Left + CoordinateToolStripLabel.Width
            Case ButtonPanel.Distances
                Entry1Text = "Enter the distances below"
                Entry2Text = "Delta X"
                Entry3Text = "Delta Y"
                Entry4Text = "Delta Z"
                ie = iu
                il = iw
                io = iy
                LeftOffset = Panel5.Left + ToolStripCoordinates.Left + DeltaToolStripButton.Width + CoordinateToolStripLabel.Width
            Case ButtonPanel.DrawingView
                Entry1Text = "Enter the Drawing View below"
                Entry2Text = " Plan View Width "
                Entry3Text = " Lower Left X"
                Entry4Text = " Lower Left Y"
                ie = Drawings(CurrentDrawingIndex).DrawScreen.CRScale
                il = Drawings(CurrentDrawingIndex).DrawScreen.CornerX
                io = Drawings(CurrentDrawingIndex).DrawScreen.CornerY
                LeftOffset = Panel5.Left + ToolStripCoordinates.Left + ViewSizeToolStripButton.Width + DeltaToolStripButton.Width + CoordinateToolStripLabel.Width + ViewSizeToolStripLabel.Width
        End Select
        Dim topcoord As Int32
        topcoord = Me.Height - (Panel5.Height + 180)
        ' MouseUpDown is saved before the modal dialog and restored after it, so interaction with
        ' the dialog cannot change the drawing's mouse state.
        FlagTemp = MouseUpDown
        InputToolBarDialog(ErrNum, Me.Left + LeftOffset, Me.Top + topcoord, ie, il, io, Entry1Text, Entry2Text, Entry3Text, Entry4Text, 4)
        MouseUpDown = FlagTemp

        ' A nonzero endflag after the dialog means nothing is applied, and the flag is cleared for
        ' the next use.
        If endflag = 0 Then
            Select Case index
                Case ButtonPanel.Coordinates      'Coordinates
                    iq = ie
                    ir = il
                    it = io
                    MouseMaster(0, 0, ie, il, io, 1048576, 0, False)
                Case ButtonPanel.Distances      'Delta's
                    iu = ie
                    iw = il
                    iy = io
                    Dim tempx As Single
                    Dim tempy As Single
                    Dim tempz As Single
                    ' Deltas are relative to the last mouse-down point. For example, MouseDownX 10
                    ' with a delta of 5 gives X = 15.
                    tempx = MouseDownX + ie
                    tempy = MouseDownY + il
                    tempz = MouseDownZ + io
                    ' With MasterRow 1 and an object highlighted, a drag state is built from the
                    ' last mouse-down point to the target, and MouseMaster is called with 2.
                    ' Otherwise, MouseMaster is called with 0.
                    If (MasterRow = 1 And HighlightObject > 0) Then
                        MouseUpDown = 1
                        MouseMoveFlag = 1
                        dragflag = 3
                        DragData.dragoverx = tempx
                        DragData.dragovery = tempy
                        DragData.dragoverz = tempz
                        StartMouseDownX = MouseDownX
                        StartMouseDownY = MouseDownY
                        StartMouseDownZ = MouseDownZ
                        MouseMaster(2, 0, tempx, tempy, tempz, 1048576, 0, False)

                    Else
                        MouseMaster(0, 0, tempx, tempy, tempz, 1048576, 0, False)
                    End If
                Case ButtonPanel.DrawingView      'Drawing View
                    ' The width is clamped to at least 0.0001, so a zero or negative entry still
                    ' gives a usable scale.
                    If ie < 0.0001 Then
                        ie = 0.0001
                    End If
                    ' The current view is saved through SaveOrGetLastZoom before it is
                    ' overwritten, so the earlier zoom can be returned to.
                    SaveOrGetLastZoom(1, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                    Drawings(CurrentDrawingIndex).DrawScreen.CRScale = ie
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerX = il
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerY = io
                    DrawDrawing(CurrentDrawingIndex)
            End Select
        Else
            endflag = 0
        End If
    End Sub
#End Region

#Region "PictureBo1_Side Events"

    Private Sub PictureBoxSideLeft_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBoxSideLeft.Paint
        If onerrflag = True Then On Error Resume Next
        PaintAll(1, e.Graphics)
    End Sub

    Private Sub PictureBoxSideLeft_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxSideLeft.MouseDown
        If onerrflag = True Then On Error Resume Next
        If e.Button = MouseButtons.Left Then
            ' Only the left button is forwarded to MouseMaster. The pane's X and Y are passed in
            ' the third and fifth positions with 0 between them. sender.ModifierKeys is
            ' late-bound, which Option Strict Off allows.
            MouseMaster(0, 1, e.X, 0, e.Y, e.Button, sender.ModifierKeys, True)
        End If
    End Sub
#End Region

End Class
