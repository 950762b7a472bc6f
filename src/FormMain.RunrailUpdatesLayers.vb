Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Math
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Net
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Devices
Partial Public Class FormMain
    Inherits Form

    Private Sub Runrail_Click(sender As Object, e As EventArgs) Handles Runrail.Click

        ' When onerrflag is set, On Error Resume Next makes any runtime error in this handler
        ' continue at the next statement instead of being raised; almost every handler below opens
        ' the same way.
        If onerrflag Then On Error Resume Next
        ' Talrarel.RunRail decides the direction of the toggle: True means this click leaves
        ' Runrail mode for editing, False means it enters Runrail mode. Leaving sets
        ' MasterRow/MasterCol to 1,1 and entering sets them to 7,1.
        If Talrarel.RunRail = True Then
            'Return To CADedit Mode
            MasterRow = 1
            MasterCol = 1
            ToolBar_CADedit.Visible = True
            Timer1.Enabled = False
            Talrarel.RunRail = False
            ' With the 3D view open, the view is switched to top, the Runrail triangle and line
            ' arrays are cut back to a single element and Panel3 is hidden, all before
            ' Form3d1.Render is called.
            If Talrarel.View3d = True Then
                Form3d1.RadioButton1.Checked = True   'Set To top view
                View3d.ViewType = 0
                ReDim RunRailTriangles(0)
                ReDim RunRailLines(0)
                Form3d1.Panel3.Visible = False
                Form3d1.Render()
            End If
            ' RunRail is already False here, so the current drawing is redrawn in edit mode.
            DrawObjects.DrawDrawing(CurrentDrawingIndex)
        Else  'Start Runrail Mode
            ' Entering Runrail mode: flags and the object grid are cleared and the edit and
            ' terrain toolbars hidden before RunRail is set.
            ZeroFlags()
            DgvObject.ClearDGV()
            MasterRow = 7
            MasterCol = 1
            ToolBar_CADedit.Visible = False   'Reset toolbar
            HideTerrainToolbar()
            Talrarel.RunRail = True
            ' The cars template is read only while CarsDrawingLoaded is False, so later entries
            ' skip it.
            If Not CarsDrawingLoaded Then ReadRunrailTemplate()
            ' RunRail is True before the drawing is redrawn and before RunRailActivate runs on the
            ' same drawing index.
            DrawObjects.DrawDrawing(CurrentDrawingIndex)
            RunRails.RunRailActivate(CurrentDrawingIndex)
        End If
        ' Both branches end here, so the form layout is recomputed for whichever mode is now set.
        FormMainResize(False)
    End Sub


    ''' <summary>
    ''' Button13 and the menu item below run the same three steps: restore the drawing toolbar home
    ''' layout, hide Button13 and lay the form out again.
    ''' </summary>
    Private Sub Button13_Click(sender As Object, e As EventArgs) Handles Button13.Click
        If onerrflag Then On Error Resume Next
        DrawingToolbarHome()
        Button13.Visible = False
        FormMainResize(False)
    End Sub


    Private Sub DrawingToolbarHomeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DrawingToolbarHomeToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next
        DrawingToolbarHome()
        Button13.Visible = False
        FormMainResize(False)
    End Sub


    ''' <summary>
    ''' The manual check passes True, so every outcome, including "no new updates", is reported in a
    ''' message box.
    ''' </summary>
    Private Sub CheckForUpdatesToolStripMenuItem9_Click(sender As Object, e As EventArgs) Handles CheckForUpdatesToolStripMenuItem9.Click
        If onerrflag Then On Error Resume Next
        UpdateTalrarel(True)
    End Sub

    ''' <summary>
    ''' Starts the update check on a BackgroundWorker. givemessage is copied into GiveUpdateMessage
    ''' because the worker handlers read that field, not a parameter. In demo mode nothing starts,
    ''' and the demo message appears only when givemessage is True.
    ''' </summary>
    Private Sub UpdateTalrarel(ByVal givemessage As Boolean)
        Try
            If Talrarel.DemoMode > 0 Then
                If givemessage Then MessageBox.Show("Auto-Update is disabled in Demo mode." & vbCr &
                           "Use Options - Preferences - Setup to turn off update checking", "Talrarel Update")
                Exit Sub
            End If
            GiveUpdateMessage = givemessage
            Using bgw As New BackgroundWorker
                AddHandler bgw.DoWork, AddressOf Me.bgw_DoWork
                AddHandler bgw.RunWorkerCompleted, AddressOf Me.bgw_RunWorkerCompleted
                ' RunWorkerAsync returns at once, so this sub finishes before the check does;
                ' bgw_DoWork runs on a worker thread and its e.Result reaches
                ' bgw_RunWorkerCompleted.
                bgw.RunWorkerAsync()
            End Using
        Catch ex As Exception
            MessageBox.Show("Error creating temporary folder." & vbCr & vbCr & ex.Message)
            UpdateForm.Close()
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns the whole response body of url as one string. Any exception gives "" instead, and
    ''' GetResponse throws for HTTP error statuses too, so callers treat "" as an unreachable
    ''' server.
    ''' </summary>
    Private Function ReturnTextFromURL(ByVal url As String) As String
        Dim strText As String = ""
        Try
            Dim request As WebRequest = WebRequest.Create(url)
            Using response As HttpWebResponse = request.GetResponse
                Using stream As Stream = response.GetResponseStream
                    Using reader As StreamReader = New StreamReader(stream)
                        Dim strLine As String = reader.ReadToEnd
                        strText = strLine
                    End Using
                End Using
            End Using
            request = Nothing
        Catch ex As Exception
            strText = ""
        End Try
        Return strText
    End Function

    Private Sub bgw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            Dim thisversion As Single
            Dim thisvers1 As Single
            Dim updatevers1 As Single
            Dim updatevers2 As Single
            ' Reads the version text published on the server and compares it with the running
            ' assembly version: e.Result becomes 1 when the server value is greater, 0 when it is
            ' not, and stays unset when no text came back.
            Dim returnText As String = ReturnTextFromURL(ServerPath & "talrarelupdate0.txt")
            If returnText <> "" And BGW_Cancel = False Then
                ' Both versions are parsed by position: the first four characters form the main
                ' value and characters 6–7 are added in thousandths. For example "12.3.45" gives
                ' 12.3 + 45/1000 = 12.345, and the assembly version string is reduced the same
                ' way.
                thisversion = Strings.Left(returnText, 4)  'First 2 numbers
                thisvers1 = Mid(returnText, 6, 2)  'first decimal
                If thisvers1 > 0 Then thisversion = thisversion + (thisvers1 / 1000)
                updatevers1 = Strings.Left(My.Application.Info.Version.ToString, 4)
                updatevers2 = Mid(My.Application.Info.Version.ToString, 6, 2)
                If updatevers2 > 0 Then updatevers1 += updatevers2 / 1000
                ' The test is strictly greater, so an equal version yields 0 and the "no new
                ' updates" path.
                If thisversion > updatevers1 Then
                    e.Result = 1
                Else
                    e.Result = 0
                End If
            Else
                ' With messages requested and no cancel pending, the throw jumps to the catch
                ' below so the warning is shown. Otherwise BGW_Cancel is reset to False for the
                ' next check, and e.Result stays Nothing.
                If BGW_Cancel = False And GiveUpdateMessage Then Throw New WebException("The update server could not be reached.")
                BGW_Cancel = False
            End If
        Catch ex As Exception
            MessageBox.Show("Problem checking Talrarel Update status. You may not be connected to the Internet." & vbCr & vbCr & ex.Message &
                            vbCr & vbCr & "To disable update checking, use menu item OPTIONS - PREFERENCES - PROGRAM SETUP tab.",
                                "Talrarel Update", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Clearing GiveUpdateMessage keeps the completion handler from also showing "No new
            ' updates", since e.Result is unset after this path.
            GiveUpdateMessage = False
            Exit Sub
        End Try
    End Sub

    Private Sub bgw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' e.Result is an Object; Nothing and 0 both convert to False, so only a result of 1 from
        ' bgw_DoWork reaches the update prompt.
        If e.Result Then
            UpdateFormMode = 2
            ' UpdateFormMode 2 sets the dialog up to ask whether to update; UpdateFormResult is
            ' read once it closes, and True means go ahead.
            UpdateForm.ShowDialog()   'Ask if ok to begin update
            UpdateForm.Close()
            Application.DoEvents()
            If UpdateFormResult = True Then
                Try
                    Dim KillTalrarel As Boolean
                    ' The installer is started only if KillTalrarel is False after EndTALRAREL
                    ' returns.
                    EndTALRAREL(KillTalrarel, False)
                    If KillTalrarel = False Then
                        Dim updatesfolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Dravotix_Software\Talrarel\Update"
                        ' Shell returns the started process ID, or zero when nothing started. A
                        ' positive ID leads to End, which stops this application at once without
                        ' further form events.
                        Dim nret As Integer = Shell(updatesfolder & "\setup.exe", AppWinStyle.NormalFocus, False)
                        If nret > 0 Then
                            End  'Exit Talrarel
                        Else
                            MessageBox.Show("Error starting update program")
                        End If
                    End If
                Catch ex As Exception
                    MessageBox.Show("Error starting update program - " & ex.Message)
                End Try
            End If
        Else
            ' Reached when no newer version was found, when the check failed or when it was
            ' cancelled; GiveUpdateMessage is False after a reported failure, so that case shows
            ' no second message.
            If GiveUpdateMessage = True Then
                MessageBox.Show("No new updates are available" & vbCr & vbCr & "Version " & My.Application.Info.Version.ToString & " installed",
                                "Talrarel Updates", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Exchanges Runrail state for drawing 6 through .dat files copied between the local Runrail
    ''' folder and RunrailServerPath. With thisRunrailPlayers = 2 this instance merges engineer
    ''' changes into the drawing and uploads runrailmaster.dat; any other value acts as engineer 1,
    ''' merging master changes and uploading engineer1.dat. Free cars are carried over when carx1 or
    ''' cary1 differ, switches when direction differs.
    ''' </summary>
    Private Sub RunrailPlayersStep(ByVal thisRunrailPlayers As Integer)
        If onerrflag Then On Error Resume Next
        RunrailDrawingIndex = 6  'Re Copy Layers for Runrail
        Dim thatengineer As RunRailDataType
        ' Indexed by engineer number from 1 to RunrailUsersTotal; element 0 is never used by the
        ' loops below.
        Dim RunrailEngineestrains2(RunrailUsersTotal) As RunRailDataType
        RunrailSourcePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) &
                     "\Dravotix_Software\Talrarel\Runrail"
        ' The local folder under application data is created when missing, since every download
        ' and new file below is written there.
        If Directory.Exists(RunrailSourcePath) = False Then Directory.CreateDirectory(RunrailSourcePath)
        Dim eng1a As RunRailDataType
        Dim eng1b As RunRailDataType
        Dim RRpassword As Object
        Dim RRusername As Object
        If thisRunrailPlayers = 2 Then      'Rail2Server - Only step number2 engineer
            ' Assigning the array fields shares the drawing's arrays rather than copying them, so
            ' element writes to eng1b below change drawing 6 even before the final assignments.
            eng1b.FreeCars = Drawings(RunrailDrawingIndex).FreeCars
            eng1b.Switches = Drawings(RunrailDrawingIndex).Switches
            eng1b.Trains = Drawings(RunrailDrawingIndex).Trains
            eng1b.Trains(CurrentTrainIndex) = Drawings(RunrailDrawingIndex).Trains(CurrentTrainIndex)
            eng1b.thetime = DateAndTime.Timer
            eng1b.chattext = ""
            Dim i As Integer
            ' For each engineer i: its file is downloaded, then each free car and switch that
            ' differs between RunrailEngineestrains2(i) and thatengineer takes thatengineer's
            ' entry, and train i always comes from thatengineer.
            For i = 1 To RunrailUsersTotal
                Dim RunrailPath As String = RunrailSourcePath & "\engineer" & i.ToString & ".dat"
                Dim RunrailServerFile As String = RunrailServerPath & "\engineer" & i.ToString & ".dat"
                My.Computer.Network.DownloadFile(RunrailServerFile, RunrailPath, RRusername, RRpassword)
                Dim stream1 As New FileStream(RunrailPath, FileMode.Open, FileAccess.Read)
                stream1.Close()
                Dim j As Integer
                ' These loops start at 1, so element 0 of each array is never compared or copied.
                For j = 1 To UBound(thatengineer.FreeCars)
                    If RunrailEngineestrains2(i).FreeCars(j).carx1 <> thatengineer.FreeCars(j).carx1 Or
                                RunrailEngineestrains2(i).FreeCars(j).cary1 <> thatengineer.FreeCars(j).cary1 Then eng1b.FreeCars(j) = thatengineer.FreeCars(j)
                Next j
                For j = 1 To UBound(thatengineer.Switches)
                    If RunrailEngineestrains2(i).Switches(j).direction <> thatengineer.Switches(j).direction Then eng1b.Switches(j) = thatengineer.Switches(j)
                Next j
                eng1b.Trains(i) = thatengineer.Trains(i)
                ' RunrailEngineestrains2(i) now holds thatengineer, the base for any later
                ' comparison of engineer i.
                RunrailEngineestrains2(i) = thatengineer
            Next i
            ' FileMode.Create creates or truncates the local runrailmaster.dat before it is
            ' uploaded over the server copy.
            Dim stream As New FileStream(RunrailSourcePath & "\runrailmaster.dat", FileMode.Create)
            stream.Close()
            My.Computer.Network.UploadFile(RunrailSourcePath & "\runrailmaster.dat", RunrailServerPath & "\runrailmaster.dat", RRusername, RRpassword)
            ' The merged arrays are written back to drawing 6.
            Drawings(RunrailDrawingIndex).FreeCars = eng1b.FreeCars
            Drawings(RunrailDrawingIndex).Switches = eng1b.Switches
            Drawings(RunrailDrawingIndex).Trains = eng1b.Trains
        Else   'Engineer Step
            ' i fixed at 1 names this instance's file (engineer1.dat) and the one train that is
            ' never overwritten from the master.
            Dim i As Integer = 1   'Even steps only
            ' thatengineer starts from the drawing's current arrays, again sharing them rather
            ' than copying.
            thatengineer.FreeCars = Drawings(RunrailDrawingIndex).FreeCars   'Copy into Runrail array
            thatengineer.Switches = Drawings(RunrailDrawingIndex).Switches
            thatengineer.Trains = Drawings(RunrailDrawingIndex).Trains

            'Download latest version of master
            Dim RunrailServerPath0 As String = RunrailServerPath & "\runrailmaster.dat"
            My.Computer.Network.DownloadFile(RunrailServerPath0, RunrailSourcePath & "\runrailmaster.dat", RRusername, RRpassword)
            Dim stream0 As New FileStream(RunrailSourcePath & "\runrailmaster.dat", FileMode.Open, FileAccess.Read)
            stream0.Close()

            Dim j As Integer
            ' eng1a holds the previous master state and eng1b the new one; only entries that
            ' changed between the two overwrite local state, so local changes to other cars and
            ' switches stay.
            For j = 1 To UBound(eng1b.FreeCars)
                If eng1a.FreeCars(j).carx1 <> eng1b.FreeCars(j).carx1 _
                    Or eng1a.FreeCars(j).cary1 <> eng1b.FreeCars(j).cary1 Then thatengineer.FreeCars(j) = eng1b.FreeCars(j)
            Next j
            For j = 1 To UBound(eng1b.Switches)
                If eng1a.Switches(j).direction <> eng1b.Switches(j).direction Then thatengineer.Switches(j) = eng1b.Switches(j)
            Next j
            ' Every train except number i is taken from the master; train i keeps its local value.
            For j = 1 To UBound(eng1b.Trains)
                If j <> i Then thatengineer.Trains(j) = eng1b.Trains(j)
            Next j
            ' eng1a takes eng1b, so the next comparison starts from this master.
            eng1a = eng1b
            ' engineer1.dat is created or truncated locally and then uploaded to the server folder
            ' under the same name.
            Dim stream As New FileStream(RunrailSourcePath & "\engineer" & i.ToString & ".dat", FileMode.Create)
            stream.Close()
            Dim RunrailPath As String = RunrailSourcePath & "\engineer" & i.ToString & ".dat"
            Dim RunrailServerFile As String = RunrailServerPath & "\engineer" & i.ToString & ".dat"
            My.Computer.Network.UploadFile(RunrailPath, RunrailServerFile, RRusername, RRpassword)
            eng1a = eng1b
            Drawings(RunrailDrawingIndex).FreeCars = thatengineer.FreeCars   'Put changes back thisdrawing
            Drawings(RunrailDrawingIndex).Switches = thatengineer.Switches
            Drawings(RunrailDrawingIndex).Trains = thatengineer.Trains
        End If
    End Sub


    ''' <summary>
    ''' Shared by the toolbar button and the Insert Picture menu item. filenumber starts at 0 and
    ''' goes to InsertPictureDialog; after MasterControl(True), if MasterCol is 1, CommandDrag is
    ''' started with DragObjectRow = filenumber, dragflag 7 and DragObjectType 8.
    ''' </summary>
    Private Sub PicturesToolStripButton_Click(sender As Object, e As EventArgs) Handles PicturesToolStripButton.Click, InsertPictureToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next
        Dim filenumber As Integer = 0
        InsertPictureDialog(filenumber, 0)
        MasterControl(True)
        If MasterCol = 1 Then
            DragObjectRow = filenumber
            dragflag = 7
            DragObjectType = 8
            CommandDrag(False, Nothing, False, Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Places the split container's contents by hand: the layer tree under its toolstrip fills the
    ''' rest of Panel1, and the styles list fills Panel2. Example: toolstrip bottom 25 puts the tree
    ''' at Top 33, and SplitterDistance 300 gives Height 300 − 34 = 266.
    ''' </summary>
    Private Sub ResizeSplitContainer1()
        If onerrflag Then On Error Resume Next
        LayerPropertiesTreeView.Left = 0
        LayerPropertiesTreeView.Top = LayerPropertiesToolStrip1.Bottom + 8
        LayerPropertiesTreeView.Width = SplitContainer1.Width
        ' The splitter distance is Panel1's height; Mono gives the hidden page's Panel1 no height yet.
        LayerPropertiesTreeView.Height = SplitContainer1.SplitterDistance - (LayerPropertiesTreeView.Top + 1)
        StylesList.Top = PropertiesEndCapsToolStrip.Bottom + 5
        StylesList.Left = 0
        ' The list's height is Panel2's client height minus PropertiesEndCapsToolStrip.Height + 2,
        ' and its width matches that client width.
        StylesList.Height = SplitContainer1.Panel2.ClientSize.Height - (PropertiesEndCapsToolStrip.Height + 2)
        StylesList.Width = SplitContainer1.Panel2.ClientSize.Width
    End Sub

    ''' <summary>
    ''' Resize and SplitterMoved both rerun the same layout, so the panel contents follow either
    ''' change.
    ''' </summary>
    Private Sub SplitContainer1_Resize(sender As Object, e As EventArgs) Handles SplitContainer1.Resize
        If onerrflag Then On Error Resume Next
        ResizeSplitContainer1()
    End Sub

    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        If onerrflag Then On Error Resume Next
        ResizeSplitContainer1()
        ' The distance is saved to Talrarel.Reserved16 only once started is True, so splitter
        ' moves raised during startup do not overwrite the stored value.
        If started = True Then
            Talrarel.Reserved16 = SplitContainer1.SplitterDistance
        End If
    End Sub

    ''' <summary>
    ''' The tree view events forward to shared Layers subs, passing the current drawing's index or
    ''' LayerArray so they act on the drawing shown.
    ''' </summary>
    Private Sub LayerPropertiesTreeView_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles LayerPropertiesTreeView.AfterCollapse
        If onerrflag Then On Error Resume Next
        LayersTreeviewCollapseSub(sender, e)
    End Sub

    Private Sub LayerPropertiesTreeView_AfterExpand(sender As Object, e As TreeViewEventArgs) Handles LayerPropertiesTreeView.AfterExpand
        If onerrflag Then On Error Resume Next
        LayersTreeviewExpandSub(sender, e)
    End Sub

    Private Sub LayerPropertiesTreeView_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles LayerPropertiesTreeView.AfterSelect
        If onerrflag Then On Error Resume Next
        LayersTreeViewAfterSelectSub(sender, e, CurrentDrawingIndex)
    End Sub

    Private Sub LayerPropertiesTreeView_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles LayerPropertiesTreeView.BeforeSelect
        If onerrflag Then On Error Resume Next
        LayersTreeView_BeforeSelectSub(e)
    End Sub

    Private Sub LayerPropertiesTreeView_DragOver(sender As Object, e As DragEventArgs) Handles LayerPropertiesTreeView.DragOver
        If onerrflag Then On Error Resume Next
        LayersTreeViewDragOverSub(sender, e, LayerPropertiesTreeView)
    End Sub

    Private Sub LayerPropertiesTreeView_DrawNode(sender As Object, e As DrawTreeNodeEventArgs) Handles LayerPropertiesTreeView.DrawNode
        If onerrflag Then On Error Resume Next
        LayersTreeViewDrawNodeSub(e, LayerPropertiesTreeView, Drawings(CurrentDrawingIndex).LayerArray)
    End Sub


    ''' <summary>
    ''' Dragging a node starts a Move drag with the node as data; DragEnter accepts anything as
    ''' Move, and DragDrop hands the drop to LayersTreeViewDragDropSub.
    ''' </summary>
    Private Sub LayerPropertiesTreeView_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles LayerPropertiesTreeView.ItemDrag
        If onerrflag Then On Error Resume Next
        DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub

    Private Sub LayerPropertiesTreeView_DragEnter(sender As Object, e As DragEventArgs) Handles LayerPropertiesTreeView.DragEnter
        If onerrflag Then On Error Resume Next
        e.Effect = DragDropEffects.Move
    End Sub

    Private Sub LayerPropertiesTreeView_DragDrop(sender As Object, e As DragEventArgs) Handles LayerPropertiesTreeView.DragDrop
        If onerrflag Then On Error Resume Next
        LayersTreeViewDragDropSub(sender, e, LayerPropertiesTreeView, Drawings(CurrentDrawingIndex).LayerArray)
    End Sub

    Private Sub LayerPropertiesTreeView_MouseClick(sender As Object, e As MouseEventArgs) Handles LayerPropertiesTreeView.MouseClick
        If onerrflag Then On Error Resume Next
        LayersTreeViewMouseClickSub(e, LayerPropertiesTreeView, Drawings(CurrentDrawingIndex).LayerArray, CurrentDrawingIndex)
    End Sub

    Private Sub LayerPropertiesTreeView_MouseDown(sender As Object, e As MouseEventArgs) Handles LayerPropertiesTreeView.MouseDown
        If onerrflag Then On Error Resume Next
        ' Only the right button opens the layer editor here; double-click and
        ' LayerPropertiesLayersEdit open it through the handler below.
        If e.Button = Windows.Forms.MouseButtons.Right Then LayerTreeViewClickSub()
    End Sub

    Private Sub LayerPropertiesTreeView_MouseEnter(sender As Object, e As EventArgs) Handles LayerPropertiesTreeView.MouseEnter
        If onerrflag Then On Error Resume Next
        ' Focus is taken only when this form is the foreground window, so hovering while another
        ' window is active does not pull focus; StylesList below follows the same rule.
        Dim hforeground As IntPtr = GetForegroundWindow()
        If Me.Handle = hforeground Then
            If LayerPropertiesTreeView.Focused = False Then LayerPropertiesTreeView.Focus()
        End If
    End Sub

    Private Sub LayerPropertiesTreeView_DoubleClick(sender As Object, e As EventArgs) Handles LayerPropertiesTreeView.DoubleClick, LayerPropertiesLayersEdit.Click
        If onerrflag Then On Error Resume Next
        LayerTreeViewClickSub()
    End Sub

    Private Sub StylesList_DrawItem(sender As Object, e As DrawItemEventArgs) Handles StylesList.DrawItem
        If onerrflag Then On Error Resume Next
        StylesList_DrawItemSub(e, StylesList)
    End Sub

    ''' <summary>
    ''' StylesListMouseDown is cleared on mouse-up and on Leave, so it does not stay True when focus
    ''' moves away before the button is released.
    ''' </summary>
    Private Sub StylesList_Leave(sender As Object, e As EventArgs) Handles StylesList.Leave
        StylesListMouseDown = False
    End Sub

    Private Sub StylesList_MouseDown(sender As Object, e As MouseEventArgs) Handles StylesList.MouseDown
        If onerrflag Then On Error Resume Next
        StylesList_MouseDownSub(e)
    End Sub

    Private Sub StylesList_MouseUp(sender As Object, e As MouseEventArgs) Handles StylesList.MouseUp
        If onerrflag Then On Error Resume Next
        StylesListMouseDown = False
    End Sub

    Private Sub StylesList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StylesList.SelectedIndexChanged
        If onerrflag Then On Error Resume Next
        StylesList_SelectedIndexChangedSub(StylesList)
    End Sub

    Private Sub StylesList_MouseEnter(sender As Object, e As EventArgs) Handles StylesList.MouseEnter
        If onerrflag Then On Error Resume Next
        Dim hforeground As IntPtr = GetForegroundWindow()
        If Me.Handle = hforeground Then
            If StylesList.Focused = False Then StylesList.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Sizes the drawing toolbar and rebuilds its images. Columns (buttnums) and rows (rowpercols)
    ''' come from Talrarel.DTBpanelsize; button faces are drawn from drawing 13 and cut into a
    ''' 10-by-10 grid of images in DrawingToolbarButtonList, which the popup toolbar also uses.
    ''' </summary>
    Private Sub DrawDrawingToolbar()

        If onerrflag Then On Error Resume Next
        Dim buttnums As Single
        Dim bsize As Integer = Talrarel.DTBbuttonsize  'button size
        ToolBar_CADedit.ButtonSize = New Size(bsize, bsize)
        Dim toolbarlength As Integer = 67
        Dim rowpercols As Single
        Dim realbuttonsize As Single
        Dim bottomlimit As Integer
        ' bottomlimit stays 0 unless Multiview is on, when it is the side picture box height plus
        ' 20.
        If Talrarel.Multiview Then
            bottomlimit = PictureBoxSideLeft.Height + 20
        End If
        Select Case Talrarel.DTBpanelsize
            Case 1
                If Talrarel.DTBpaneltype = 1 Then
                    buttnums = 9
                    rowpercols = 8
                Else
                    ' Fit mode: realbuttonsize is how many rows fit the available height, buttnums
                    ' is 67 divided by that plus one (at most 9), and rowpercols follows from
                    ' buttnums. E.g. bsize 24, bottomlimit 0, PictureBox1.Height 600:
                    ' Floor(560/29) = 19, buttnums = Floor(67/19)+1 = 4, rowpercols =
                    ' Floor(67/4)+1 = 17, then 16 by the 4-column rule.
                    realbuttonsize = Floor((bottomlimit - 40 + PictureBox1.Height) / (bsize + 5))
                    buttnums = Floor(toolbarlength / realbuttonsize) + 1
                    If buttnums > 9 Then buttnums = 9
                    rowpercols = Floor(toolbarlength / buttnums) + 1
                    ' Three columns give Floor(67/3)+1 = 23, lowered to 22, the value DTBpanelsize
                    ' 2 uses.
                    If rowpercols = 23 Then rowpercols = 22
                    If buttnums = 4 Then rowpercols = 16
                End If
            Case 2
                buttnums = 3
                rowpercols = 22
            Case 4
                buttnums = 5
                rowpercols = 14
            Case 5
                buttnums = 9
                rowpercols = 8
            Case Else
                buttnums = 4
                rowpercols = 16
        End Select
        DrawingToolBar.BackColor = Talrarel.CrBackColorLight
        ' Runrail mode uses a fixed 100×450 panel with the Runrail controls stacked below
        ' ToolBar_Runrail; otherwise size follows the grid, e.g. bsize 24 with 4 columns gives
        ' (24+7)*4+4 = 128 pixels wide.
        If Talrarel.RunRail Then
            DrawingToolBar.Width = 100
            DrawingToolBar.Height = 450
            ToolBar_Runrail.Left = ToolBar_CADedit.Left
            GroupBox2.Top = ToolBar_Runrail.Bottom + 4
            GroupBox2.Left = ToolBar_Runrail.Left
            GroupBox3.Top = GroupBox2.Top + GroupBox2.Height + 4
            GroupBox3.Left = GroupBox2.Left
            RunrailFPS.Top = GroupBox3.Bottom + 20
            RunrailFPS.Left = GroupBox3.Left
        Else
            DrawingToolBar.Width = (ToolBar_CADedit.ButtonSize.Width + 7) * buttnums + 4
            DrawingToolBar.Height = Button13.Height + (ToolBar_CADedit.ButtonSize.Height + 6) * rowpercols + 18
        End If
        Button3.Left = DrawingToolBar.Width - (Button3.Width + 2)
        Button3.Top = Button13.Top
        Button3.Height = Button13.Height
        Button3.Visible = True
        ToolBar_CADedit.Width = DrawingToolBar.Width
        ToolBar_CADedit.Height = DrawingToolBar.Height - Button13.Height
        ' Drawing 13 is drawn at scale 10 with its corner at 0,0 over the view box 0–10 into a
        ' bitmap 10·bsize pixels square; each bsize cell of that bitmap becomes one button face.
        Using Windowtobutton As New Bitmap(10 * bsize, 10 * bsize)
            Using g = Graphics.FromImage(Windowtobutton)
                Dim VBox As BoxType
                VBox.x1 = 0 : VBox.y1 = 0 : VBox.x2 = 10 : VBox.y2 = 10
                Drawings(13).DrawScreen.CRScale = 10
                Drawings(13).DrawScreen.CornerX = 0
                Drawings(13).DrawScreen.CornerY = 0
                DrawObjects.DrawWindow(0, g, 13, Drawings(13).DrawScreen, Windowtobutton.Width, Windowtobutton.Height, VBox, True, False)
            End Using
            DrawingToolbarButtonList.ImageSize = New Size(bsize, bsize)
            Using ButtonBitmap As New Bitmap(bsize, bsize)   'Bitmap for each button
                Using g = Graphics.FromImage(ButtonBitmap)
                    Dim rectPict As New Rectangle(0, 0, bsize, bsize) 'size of destination
                    Dim rectPict1 As New Rectangle(0, 0, bsize, bsize)
                    'Add blank bitmap to imagelist[0]
                    DrawingToolbarButtonList.Images.Clear()
                    DrawingToolbarButtonList.Images.Add(ButtonBitmap.Clone)
                    Dim buttons As Integer
                    For buttons = 1 To 10
                        Dim cols As Integer
                        For cols = 1 To 10
                            rectPict1.X = bsize * (cols - 1)   'Source to build button from
                            rectPict1.Y = bsize * (buttons - 1)
                            Dim buttonnum As Integer = (buttons - 1) * 10 + (cols - 1) + 1
                            ' The one ButtonBitmap is cleared to white and redrawn for each cell,
                            ' and a Clone is added each time, so entries are separate bitmaps from
                            ' the one disposed when the Using ends.
                            g.Clear(Color.White)
                            g.DrawImage(Windowtobutton, rectPict, rectPict1, GraphicsUnit.Pixel)
                            DrawingToolbarButtonList.Images.Add(ButtonBitmap.Clone)
                        Next cols
                    Next buttons
                End Using
            End Using
            ToolBar_CADedit.ImageList = DrawingToolbarButtonList
        End Using

        ' Indices follow that grid: 78 is row 8 column 8 and 1 is row 1 column 1; the zoom entries
        ' reuse the images of existing toolstrip buttons instead.
        PopupToolbarCancel.Image = DrawingToolbarButtonList.Images(78)
        PopUpToolBarFreehandEdit.Image = DrawingToolbarButtonList.Images(1)
        PopupToolbarDelete.Image = DrawingToolbarButtonList.Images(2)
        PopupToolbarCopy.Image = DrawingToolbarButtonList.Images(3)
        PopupToolbarChange.Image = DrawingToolbarButtonList.Images(4)
        PopupToolbarUndo.Image = DrawingToolbarButtonList.Images(36)
        PopupToolbarRedo.Image = DrawingToolbarButtonList.Images(37)
        PopupToolbarFront.Image = DrawingToolbarButtonList.Images(38)
        PopupToolbarBack.Image = DrawingToolbarButtonList.Images(39)
        PopUpToolbarShowAll.Image = ZoomAllToolStripButton.Image
        PopupToolbarZoomLast.Image = ZoomLastToolStripButton.Image
        PopUpToolbarZoomObject.Image = DrawingToolbarButtonList.Images(34)
        PopupToolbarZoomFence.Image = ZoomInFenceToolStripButton.Image
        PopupToolbarCreateFigure.Image = DrawingToolbarButtonList.Images(14)
        PopupToolbarDeleteFigureDef.Image = DrawingToolbarButtonList.Images(16)
        PopUpToolbarClone.Image = DrawingToolbarButtonList.Images(79)
        PopUpToolbarPaint.Image = DrawingToolbarButtonList.Images(67)
        PopUpToolbarTextToolbar.Image = DrawingToolbarButtonList.Images(68)
        PopUpToolbarTerrainToolbar.Image = DrawingToolbarButtonList.Images(69)
        PopUpToolbarProfile.Image = DrawingToolbarButtonList.Images(35)
        PopUpToolbarElevate.Image = DrawingToolbarButtonList.Images(12)
    End Sub


    Private Sub AutoFindToolStripButton_Click(sender As Object, e As EventArgs) Handles AutoFindToolStripButton.Click
        If onerrflag Then On Error Resume Next
        ' The checked state is stored as 1 or 0, saved to My.Settings so it is kept for later
        ' sessions, and MasterControl(True) is then called.
        If AutoFindToolStripButton.Checked Then
            Talrarel.AutoFind = 1
        Else
            Talrarel.AutoFind = 0
        End If
        My.Settings.AutoFind = Talrarel.AutoFind
        MasterControl(True)
    End Sub

End Class
