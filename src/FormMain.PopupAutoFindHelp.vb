' Handles the drawing popup toolbar, the draggable text toolbar, several toolstrip and menu items
' and the custom caption-button bar. Most handlers send a right click to a fixed help topic and a
' left click to shared command routines such as ToolBarCommands and DrawingToolbarButtonClickSub.
' DrawAutoFind takes the current modifier keys and highlights the object under the cursor while
' hovering. It saves the cursor, mouse-down, found-object, highlight, drag and figure globals,
' runs FindObject as a probe, records the hover results, and then puts the saved globals back so
' the active command is not disturbed. Dragging the text toolbar uses three form fields that are
' set on mouse down, read on mouse move and cleared on mouse up, so those events must arrive in
' that order.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic, Microsoft.Win32.Registry, Microsoft.DirectX.Direct3D, Microsoft.DirectX
Imports System.Threading.Thread
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Bitmap
Imports System.Drawing.Color

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Form location of the text toolbar as of the last drag step; it is advanced on every move so
    ''' each new offset applies to the latest position.
    ''' </summary>
    Dim TextToolbarLocation As System.Drawing.Point
    ''' <summary>
    ''' Mouse position in the toolbar's own client coordinates, captured on left mouse down; every
    ''' drag offset is measured against it.
    ''' </summary>
    Dim TxtToolbarMouseDown As System.Drawing.Point
    ''' <summary>
    ''' Drag state: 1 while the left button is held on the text toolbar and 0 after mouse up; any
    ''' value above zero makes mouse move drag the toolbar.
    ''' </summary>
    Dim TextToolbarMouseState As Integer

    ''' <summary>
    ''' Shared handler for the popup toolbar buttons, dispatched by the sender's Name. A right click
    ''' only shows that button's help topic and returns. Any other button hides the popup, runs the
    ''' button's command with PopupToolbarLocate raised, then lowers the flag and redraws
    ''' everything. Renaming a button in the designer drops it from both Select Case blocks without
    ''' any error.
    ''' </summary>
    Private Sub PopupToolbarCancel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PopupToolbarCreateFigure.MouseDown, PopUpToolBarFreehandEdit.MouseDown, PopupToolbarCopy.MouseDown, PopupToolbarChange.MouseDown, PopupToolbarDelete.MouseDown, PopupToolbarCancel.MouseDown, PopUpToolbarZoomObject.MouseDown, PopUpToolbarProfile.MouseDown, PopUpToolbarClone.MouseDown, PopupToolbarEditObject.MouseDown, PopupToolbarPaste.MouseDown, PopupToolbarCopyClipboard.MouseDown, PopUpToolbarShowAll.MouseDown, PopupToolbarUndo.MouseDown, PopUpToolbarTerrainToolbar.MouseDown, PopupToolbarZoomFence.MouseDown, PopupToolbarZoomLast.MouseDown, PopupToolbarLast.MouseDown, PopupToolbarFront.MouseDown, PopupToolbarBack.MouseDown, PopupToolbarDeleteFigureDef.MouseDown, PopUpToolbarElevate.MouseDown, PopupToolbarRedo.MouseDown, PopUpToolbarTextToolbar.MouseDown
        If onerrflag Then On Error Resume Next

        Dim wNum As Integer
        Dim bb As System.Windows.Forms.ToolBarButtonClickEventArgs

        ' The Exit Sub below keeps a help click from also running the command.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            'start popup help
            Select Case CType(sender, System.Windows.Forms.ToolStripButton).Name
                Case "PopupToolbarDelete"
                    Call ShowTalrarelHelp(1096)
                Case "PopupToolbarCancel"
                    Call ShowTalrarelHelp(933)
                Case "PopUpToolBarFreehandEdit"
                    Call ShowTalrarelHelp(935)
                Case "PopupToolbarCopy"
                    Call ShowTalrarelHelp(1097)
                Case "PopupToolbarChange"
                    Call ShowTalrarelHelp(1098)
                Case "PopupToolbarCreateFigure"
                    Call ShowTalrarelHelp(1107)
                Case "PopupToolbarDeleteFigureDef"
                    Call ShowTalrarelHelp(1109)
                Case "PopUpToolbarElevate"
                    Call ShowTalrarelHelp(1105)
                Case "PopUpToolbarShowAll"
                    Call ShowTalrarelHelp(963)
                Case "PopupToolbarZoomLast"
                    Call ShowTalrarelHelp(962)
                Case "PopupToolbarZoomFence"
                    Call ShowTalrarelHelp(960)
                Case "PopUpToolbarZoomObject"
                    Call ShowTalrarelHelp(1294)
                Case "PopupToolbarLast"
                    Call ShowTalrarelHelp(1096)
                Case "PopUpToolbarClone"
                    Call ShowTalrarelHelp(1252)
                Case "PopUpToolbarTextToolbar"
                    Call ShowTalrarelHelp(945)
                Case "PopUpToolbarTerrainToolbar"
                    Call ShowTalrarelHelp(1182)
                Case "PopupToolbarEditObject"
                    Call ShowTalrarelHelp(1240)
                Case "PopUpToolbarProfile"
                    Call ShowTalrarelHelp(1207)
                Case "PopupToolbarRedo"
                    Call ShowTalrarelHelp(1159)
                Case "PopupToolbarUndo"
                    Call ShowTalrarelHelp(1158)
                ' Front and Back share one help topic, as do Paste and Copy to Clipboard.
                Case "PopupToolbarFront", "PopupToolbarBack"
                    Call ShowTalrarelHelp(1160)
                Case "PopupToolbarPaste", "PopupToolbarCopyClipboard"
                    Call ShowTalrarelHelp(1436)
            End Select
            'end popup help
            Exit Sub
        End If

        ' The flag stays True until the command returns, so any code the command calls sees it
        ' set; it is lowered afterwards even when no case matches.
        PopupToolbarLocate = True
        'dont want to snap due to items on popup
        PopUpToolBar.Visible = False
        'hide the popup
        PopUpToolBar.Refresh()

        Select Case CType(sender, System.Windows.Forms.ToolStripButton).Name
            Case "PopupToolbarCopyClipboard"
                Call ToolBarCommands(11)
            Case "PopupToolbarPaste"
                Call ToolBarCommands(12)
            Case "PopupToolbarDelete"
                Call DrawingToolbarButtonClickSub("Delete")
            Case "PopupToolbarCancel"
                Call DrawingToolbarButtonClickSub("PopupToolbarCancel")
            Case "PopUpToolBarFreehandEdit"
                ' The highlighted row is saved before the command and re-applied afterwards if it
                ' was above zero, so the object is still highlighted after freehand edit.
                wNum = HighlightObject
                Call DrawingToolbarButtonClickSub("PopUpToolBarFreehandEdit")
                If wNum > 0 Then Call SetHighlightObject(wNum)
            Case "PopupToolbarCopy"
                Call DrawingToolbarButtonClickSub("PopupToolbarCopy")
            Case "PopupToolbarChange"
                Call DrawingToolbarButtonClickSub("PopupToolbarChange")
            Case "PopupToolbarCreateFigure"
                Call DrawingToolbarButtonClickSub("PopupToolbarCreateFigure")
            Case "PopupToolbarDeleteFigureDef"
                Call DrawingToolbarButtonClickSub("PopupToolbarDeleteFigureDef")
            Case "PopUpToolbarElevate"
                Call DrawingToolbarButtonClickSub("PopUpToolbarElevate")
            Case "PopUpToolbarShowAll"
                Call ToolBarCommands(5)
            Case "PopupToolbarZoomLast"
                Call ToolBarCommands(4)
            Case "PopupToolbarZoomFence"
                Call ToolBarCommands(3)
            Case "PopupToolbarLast"
                ' Repeats the last master command. The button collection is zero based while
                ' LastMasterCol counts from one, so LastMasterCol = 3 feeds Buttons(2) to the
                ' click handler. The handler updates MasterCol, and that button is then shown
                ' pressed. With LastMasterCol at zero nothing is clicked, but MasterControl still
                ' runs.
                If LastMasterCol > 0 Then
                    bb = New System.Windows.Forms.ToolBarButtonClickEventArgs( _
                         ToolBar_CADedit.Buttons(LastMasterCol - 1))
                    'real col is one less
                    Call ToolBar_CADedit_ButtonClick(0, bb)
                    'changes commandcol = to lastmastercol
                    ToolBar_CADedit.Buttons(MasterCol - 1).Pushed = True
                End If
                Call MasterControl(True)
            Case "PopUpToolbarClone"
                Call DragToolCommand(4, 0, 0, 0)
            Case "PopUpToolbarTextToolbar"
                ' The text toolbar opens for the highlighted object; when nothing is highlighted
                ' the value passed is 0.
                Call ShowEditTextToolbarGroup(HighlightObject, 1)
            Case "PopUpToolbarTerrainToolbar"
                Call DrawTerrainToolbar()
        End Select

        ' Lowered after every branch, including names that match no case, so the flag does not
        ' stay set once the handler ends.
        PopupToolbarLocate = False

        Call TotalRefresh()

    End Sub

    ''' <summary>
    ''' Each check-state change, whether to checked or unchecked, rebuilds the popup through
    ''' DrawPopupToolbar and shows it again.
    ''' </summary>
    Private Sub PopupToolbarEditObject_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PopupToolbarEditObject.CheckedChanged
        If onerrflag Then On Error Resume Next

        DrawPopupToolbar()
        PopUpToolBar.Visible = True
    End Sub

    Private Sub ScrollBarsToolStripButton_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ScrollBarsToolStripButton.CheckedChanged
        If onerrflag Then On Error Resume Next

        If ScrollBarsToolStripButton.Checked Then
            VScroll1.Visible = True
            HScroll1.Visible = True
        Else
            VScroll1.Visible = False
            HScroll1.Visible = False
        End If
        ' Layout is recalculated only once started is True; before that, toggling the button
        ' changes only the scroll bars' visibility.
        If started Then Call FormMainResize(True)
    End Sub

    ''' <summary>
    ''' A right click shows help. A left click starts a drag by recording the press point and the
    ''' toolbar's current location for MouseMove.
    ''' </summary>
    Private Sub TextToolBar_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextToolBar.MouseDown
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Call ShowTalrarelHelp(925) 'popup
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            TextToolbarMouseState = 1   '1 is down
            TxtToolbarMouseDown = e.Location
            TextToolbarLocation = TextToolBar.Location
        End If
    End Sub

    Private Sub TextToolBar_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextToolBar.MouseMove
        If onerrflag Then On Error Resume Next

        Dim XMovement As Integer
        Dim YMovement As Integer

        ' Event locations are in the toolbar's client coordinates, which move with the toolbar.
        ' The press point stays fixed while the stored location advances by each offset, so the
        ' next offset is relative to the new position. Example: a toolbar at (100, 50) pressed at
        ' (10, 5) that then reports a move at (14, 8) gets an offset of (4, 3) and moves to (104,
        ' 53).
        If TextToolbarMouseState > 0 Then   ' 1 is down
            XMovement = e.X - TxtToolbarMouseDown.X
            YMovement = e.Y - TxtToolbarMouseDown.Y
            TextToolBar.Location = New System.Drawing.Point(TextToolbarLocation.X + XMovement, _
                                        TextToolbarLocation.Y + YMovement)
            TextToolbarLocation.X = TextToolbarLocation.X + XMovement
            TextToolbarLocation.Y = TextToolbarLocation.Y + YMovement
            ' When the toolbar's top comes within 2 pixels of the tab control's bottom edge, or
            ' goes above it, the tab control is repainted to clear leftover drawing.
            If TextToolBar.Top < TabControl1.Bottom + 2 Then
                TabControl1.Refresh()
            End If
        Else
            ' Hovering over the toolbar without dragging hides the object grid's editing controls.
            EditObjectDGV.HideControls()
        End If

    End Sub

    Private Sub TextToolBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextToolBar.MouseUp
        If onerrflag Then On Error Resume Next

        TextToolbarMouseState = 0
        ' The toolbar's final position is passed to CheckToolbarOnPicture1 once the drag state has
        ' been cleared.
        Call CheckToolbarOnPicture1(TextToolBar)
    End Sub

    Private Sub PictureBoxSideLeft_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBoxSideLeft.MouseEnter
        'causes scroll bars to function on windows OS (for Edges)
        If onerrflag Then On Error Resume Next
        ' Focus is taken only when this form is the foreground window, so hovering over the edge
        ' of an inactive window does not pull focus from another application.
        Dim activehandle As IntPtr = GetForegroundWindow()

        If Me.Handle = activehandle Then
            PictureBoxSideLeft.Focus()
        End If
    End Sub

    Private Sub PictureBoxSideRight_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBoxSideRight.MouseEnter
        'causes scroll bars to function on windows OS (for Edges)
        If onerrflag Then On Error Resume Next
        ' Same foreground check as the left edge, for the right edge.
        Dim activehandle As IntPtr = GetForegroundWindow()

        If Me.Handle = activehandle Then
            PictureBoxSideRight.Focus()
        End If
    End Sub

    ''' <summary>
    ''' GetMouseKey reduces TheseModifierKeys to wmk, and the values 1 and 3 change what is searched
    ''' for. The search mode passed to FindObject (popbool) is ToolSetup.AutoFindStep when that
    ''' value is 1 to 98; step 66 gives 6 when wmk is positive. Otherwise a search happens only when
    ''' MasterCol is 1, with mode 6 for wmk 1, 17 for wmk 3 and 13 for any other value.
    ''' </summary>
    Public Sub DrawAutoFind(ByVal TheseModifierKeys As Integer)
        'process autofind mode

        Dim findFigNo As Integer
        Dim findEndpointx As Single
        Dim findEndpointy As Single
        Dim findEndpointz As Single

        If onerrflag Then On Error Resume Next
        Dim wmk As Integer

        wmk = GetMouseKey(TheseModifierKeys)

        ' Step 99 turns hover finding off before any state is touched.
        If ToolSetup.AutoFindStep = 99 Then Exit Sub

        ' In step 66 with no modifier key, no search is made; leftover hover highlights are
        ' cleared only when nothing is highlighted or being dragged.
        If ToolSetup.AutoFindStep = 66 And wmk = 0 Then
            If HighlightObject = 0 And DragObjectRow = 0 Then
                AutoFindHighlightObject = 0
                AutoFindEndPointHighlight = 0
                Call TotalRefresh()
            End If
            Exit Sub
        End If

        'dont redraw until finished
        Static busy As Boolean = False
        ' Re-entrant calls return at once. Every exit after this point must reset busy, or all
        ' later calls would be ignored.
        If busy Then Exit Sub
        busy = True

        Dim savex As Single, savey As Single, savez As Single
        Dim saveMouseDownX As Single, saveMouseDownY As Single, saveMouseDownZ As Single
        Dim savedragflag As Integer
        Dim saveobject As Integer
        Dim savefig As Integer
        Dim savedraginfo As Integer
        Dim savefindflag As Integer
        Dim popbool As Integer
        Dim tempobjectrow As Integer
        Dim tempobjecttype As Integer

        'get current values
        savex = CursorX
        savey = CursorY
        savez = CursorZ
        saveMouseDownX = MouseDownX
        saveMouseDownY = MouseDownY
        saveMouseDownZ = MouseDownZ
        ' The found row and type are cleared after being saved so that only FindObject's new
        ' result is tested below.
        tempobjectrow = FoundObjectRow
        tempobjecttype = FoundObjectType
        savefig = FigNumber
        savefindflag = findflag
        tempobjectrow = FoundObjectRow
        FoundObjectRow = 0
        savedraginfo = DragObjectRow
        saveobject = HighlightObject
        savedragflag = dragflag
        FoundObjectRow = 0
        FoundObjectType = 0
        'dont want to lose values if dragging stuff or doing anything else
        'don't want to lose figure selected as temp figure if it is there

        FindMouseDownX = MouseMoveX
        FindMouseDownY = MouseMoveY
        FindMouseDownZ = MouseMoveZ

        ' Example: AutoFindStep 0 with MasterCol 1 and wmk 3 gives mode 17; AutoFindStep 66 with
        ' wmk 2 gives 6; AutoFindStep 10 gives 10.
        If ToolSetup.AutoFindStep > 0 And ToolSetup.AutoFindStep < 99 Then
            Select Case ToolSetup.AutoFindStep
                Case 66
                    If wmk > 0 Then
                        popbool = 6
                    Else
                        popbool = 0
                    End If
                Case Else
                    popbool = ToolSetup.AutoFindStep
            End Select
        Else
            If MasterCol = 1 Then
                Select Case wmk
                    Case 1
                        popbool = 6
                    Case 3
                        popbool = 17
                    Case Else
                        popbool = 13
                End Select
            Else
                ' Outside an auto-find step, only MasterCol 1 searches; busy is cleared before
                ' this early return.
                busy = False
                Exit Sub
            End If
        End If

        ' The AutoFind setting is 2 only while FindObject runs and is set back to 1 straight
        ' after.
        Talrarel.AutoFind = 2
        Call FindObject(popbool, 99, exitflag)
        Talrarel.AutoFind = 1

        ' Hover highlights are cleared before each evaluation, so only a new find sets them again.
        AutoFindHighlightObject = 0
        AutoFindEndPointHighlight = 0

        ' When FindObject sets exitflag, the flag is reset for the next call. The saved row is
        ' dropped, so the restore below leaves FoundObjectRow at 0. The view is redrawn only when
        ' no command step or mouse-move operation is active.
        If exitflag Then
            exitflag = False
            tempobjectrow = 0
            If ToolSetup.CommandStep = 0 And MouseMoveFlag = 0 Then
                Call TotalRefresh()
            End If
        Else
            ' Objects already taken as the command's first or second pick are not highlighted
            ' again.
            If FoundObjectRow = ToolSetup.FoundObject1 Or FoundObjectRow = ToolSetup.FoundObject2 Then
                'dont highlight current object
            Else
                'if fig then convert to button else move on

                If FoundObjectType <> 6 AndAlso wmk <> 3 Then
                    Select Case ToolSetup.AutoFindStep
                        Case 1, 2, 3, 10, 15, 16 'if in select symbol or figure mode dont find figures
                            '14 is deleting fig, 13 is find any object
                        Case Else
                            'find figure always over an object
                            If wmk <> 1 Then
                                Call GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, findFigNo)
                                If findFigNo > 0 Then
                                    FoundObjectRow = findFigNo
                                    FoundObjectType = 6
                                    FigNumber = findFigNo
                                End If
                            End If
                    End Select
                End If

                ' The properties grid is refreshed only when the hovered object differs from the
                ' previous call's, and only when nothing is highlighted, TracerType is 0 and
                ' dragflag is below 3. Hovering over empty space empties a grid that has rows.
                If LastAutoFindObject <> FoundObjectRow Then
                    If HighlightObject = 0 And ToolSetup.TracerType = 0 And dragflag < 3 Then
                        If FoundObjectRow > 0 Then
                            Call SetUpObjectDGV(FoundObjectRow)
                        Else
                            If DgvObject.RowCount > 0 Then
                                DgvObject.ClearDGV()
                                PictureBox3.Invalidate()
                            End If
                        End If
                    End If
                End If

                ' The hover highlight is set only for a found object that is not already the
                ' highlighted one. With GetFlag 1 and wmk 1, the end point that FindEndPoint
                ' returns for the cursor position is also stored and flagged for drawing.
                If FoundObjectRow > 0 AndAlso FoundObjectRow <> HighlightObject Then
                    AutoFindHighlightObject = FoundObjectRow
                    If FoundObjectRow > 0 AndAlso ToolSetup.GetFlag = 1 Then
                        If wmk = 1 Then
                            Call FindEndPoint(99, CurrentDrawingIndex, FoundObjectType, FoundObjectRow, FindMouseDownX, FindMouseDownY, FindMouseDownZ, findEndpointx, findEndpointy, findEndpointz)
                            AutoFindEndpoint.x = findEndpointx
                            AutoFindEndpoint.y = findEndpointy
                            AutoFindEndpoint.z = findEndpointz
                            AutoFindEndPointHighlight = 1
                        End If
                    End If
                    Call TotalRefresh()
                End If
            End If
        End If

        ' Recorded whether or not anything was found, so the comparison above has the previous
        ' value on the next call.
        LastAutoFindObject = FoundObjectRow

        'set back values
        CursorX = savex
        CursorY = savey
        CursorZ = savez
        MouseDownX = saveMouseDownX
        MouseDownY = saveMouseDownY
        MouseDownZ = saveMouseDownZ
        FoundObjectRow = tempobjectrow
        FoundObjectType = tempobjecttype
        findflag = savefindflag
        DragObjectRow = savedraginfo
        HighlightObject = saveobject
        dragflag = savedragflag
        FigNumber = savefig
        busy = False

    End Sub

    Private Sub EditObjectDGV_DGVupdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditObjectDGV.DGVupdated
        If onerrflag Then On Error Resume Next

        ' Each grid update redraws the objects tab for the highlighted object.
        Call DrawObjectsTab(HighlightObject)

    End Sub

    Private Sub ToolStripButton_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles OrthoToolStripButton.MouseMove, Dimension2ToolStripButton.MouseMove, Dimension1ToolStripButton.MouseMove, SnapToolStripButton.MouseMove, GridToolStripButton.MouseMove
        'prevents lowres raster grid from "flashing" when on grid then moving to over the buttons
        If onerrflag Then On Error Resume Next
        ' Mono raises a move after a click without the mouse moving; that one leaves the input open.
        Static lastlocation As Point
        ' The static keeps the last point across calls for all five buttons, so a repeated event
        ' at the same point is ignored.
        If e.Location = lastlocation Then Exit Sub
        lastlocation = e.Location

        Dim activehandle As IntPtr = GetForegroundWindow()
        ' Tools are hidden only while this form is the foreground window.
        If Me.Handle = activehandle Then
            Call ToolsHide()
        End If

    End Sub

    ''' <summary>
    ''' This handler and the three below it react only to the right button, each showing a fixed
    ''' help topic; other buttons do nothing here.
    ''' </summary>
    Private Sub LayerPropertiesVisibleButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayerPropertiesHiddenButton.MouseDown, LayerPropertiesFrozenButton.MouseDown, LayerPropertiesVisibleButton.MouseDown
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then Call ShowTalrarelHelp(1009)

    End Sub

    Private Sub LayerPropertiesLayersEdit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayerPropertiesLayersEdit.MouseDown
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then Call ShowTalrarelHelp(1011)

    End Sub

    Private Sub LayerPropertiesStylesEdit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayerPropertiesStylesEdit.MouseDown, PropertiesToolstripEndEndcap.MouseDown, PropertiesToolstripStartEndcap.MouseDown
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then Call ShowTalrarelHelp(1012)

    End Sub

    Private Sub FiguresOpenToolstripButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FiguresOpenToolstripButton.MouseDown, ChangeToolstripButton.MouseDown
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then Call ShowTalrarelHelp(1016)

    End Sub

    ''' <summary>
    ''' Clears the form to the dark background colour, draws the logo at (8, 4) with near-black
    ''' pixels made transparent, then lets Draw.DrawInstructions paint over it.
    ''' </summary>
    Private Sub FormMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim g As System.Drawing.Graphics = e.Graphics
        Dim imgattr As System.Drawing.Imaging.ImageAttributes
        Dim rec As System.Drawing.Rectangle
        g.Clear(Talrarel.CrBackColorDark)

        imgattr = New System.Drawing.Imaging.ImageAttributes
        ' Every pixel whose red, green and blue all lie between 0 and 20 is drawn as transparent,
        ' so the logo's dark backing does not show against the background.
        imgattr.SetColorKey(Color.FromArgb(0, 0, 0), Color.FromArgb(20, 20, 20))

        Dim logo As System.Drawing.Bitmap = My.Resources.Crlogo
        rec = New System.Drawing.Rectangle(8, 4, logo.Width, logo.Height)
        g.DrawImage(logo, rec, 0, 0, logo.Width, logo.Height, GraphicsUnit.Pixel, imgattr)
        imgattr.Dispose()
        logo.Dispose()

        Call Draw.DrawInstructions(e.Graphics)
        g = Nothing
    End Sub

    ''' <summary>
    ''' Acts on the index the caption bar stores in ButtonClicked: 5 shows the startup form, 4 opens
    ''' help, 3 minimises, 2 toggles the maximised state and 1 closes; 6 and any other value do
    ''' nothing.
    ''' </summary>
    Public Sub tbSelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If onerrflag Then On Error Resume Next

        Select Case CloseBBar.ButtonClicked
            Case 6
                'Clicked on Label - so Leave the default case below to handle it
            Case 5
                StartUp.Show()
            Case 4
                ToolBarCommands(13)  'help
            Case 3
                Me.WindowState = FormWindowState.Minimized
            Case 2

                ' The maximise button's tooltip and caption follow the window state. When fontok
                ' is set the caption is "1" or "2", otherwise the plain text "[]" or "=".
                ' FormMain_Shown uses the same pairs at startup.
                If Me.WindowState = FormWindowState.Maximized Then
                    Me.WindowState = FormWindowState.Normal
                    CloseBBar.ToolTip1.SetToolTip(CloseBBar.Controls(CloseBBar.ButtonClicked), "Maximize Window")
                    If CloseBBar.fontok Then
                        CloseBBar.Controls(CloseBBar.ButtonClicked).Text = "1"
                    Else
                        CloseBBar.Controls(CloseBBar.ButtonClicked).Text = "[]"
                    End If
                Else
                    Me.WindowState = FormWindowState.Maximized
                    CloseBBar.ToolTip1.SetToolTip(CloseBBar.Controls(CloseBBar.ButtonClicked), "Restore Window")
                    If CloseBBar.fontok Then
                        CloseBBar.Controls(CloseBBar.ButtonClicked).Text = "2"
                    Else
                        CloseBBar.Controls(CloseBBar.ButtonClicked).Text = "="
                    End If
                End If
                ' Layout is recalculated straight after the state change.
                Call Form1_Resize(0, Nothing)
            Case 1
                Me.Close()
        End Select
    End Sub

    Private Sub ShowHelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpContentsToolStripMenuItem.Click, ShowHelpToolStripMenuItem.Click
        Call ToolBarCommands(13)
    End Sub

    Private Sub AboutTalrarelToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutTalrarelToolStripMenuItem.Click, AboutGartariaToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next

        StartUp.Show()
    End Sub

    ''' <summary>
    ''' Opens the support page with the system's default handler; any failure shows an error box
    ''' instead of raising an exception.
    ''' </summary>
    Private Sub TalrarelcomToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TalrarelcomToolStripMenuItem.Click, TalrarelcomSupportToolStripMenuItem.Click
        Dim testString As String

        Try
            'Display the support web page:
            testString = "http://www.vendor.example/support.htm"
            System.Diagnostics.Process.Start(testString)

        Catch excpt As Exception
            MessageBox.Show("A problem occured accesing the web site : " & vbLf & vbLf, "Talrarel", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Exit Sub

    End Sub

    ''' <summary>
    ''' Opens the manual PDF in the startup folder with its associated program, or warns when the
    ''' file is missing. StartupDir is joined without a separator, so it must already end with one.
    ''' </summary>
    Private Sub ShowPDFManualToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowPDFManualToolStripMenuItem.Click, PDFManualToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next

        Dim FileName As String

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        FileName = StartupDir & "Talrarel Manual.pdf"

        If System.IO.File.Exists(FileName) Then
            System.Diagnostics.Process.Start(FileName)
        Else
            MsgBox("Talrarel cannot find the file: " _
                & vbCr & vbCr & FileName & vbCr & vbCr & "The file may have been moved.", vbExclamation, "Open Manual PDF")
        End If

    End Sub

    ''' <summary>
    ''' After one undo step is saved for the whole batch, sets z1 of each symbol (kc 4) on a visible
    ''' layer to the terrain elevation at its x1, y1. A result of -99.9 leaves z1 unchanged. The
    ''' loop starts at index 1, so index 0 is never processed, and SaveObject is called for every
    ''' index, including objects that did not change.
    ''' </summary>
    Private Sub ToolStripButton9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton9.Click
        Dim rtnValue As Integer
        Dim wx1 As Integer
        Dim NewObject As ObjectType
        Dim wElev As Single

        rtnValue = MessageBox.Show("Fit all Symbols to the Selected Terrain Elevation?", "Talrarel Terrain", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If rtnValue = Windows.Forms.DialogResult.Yes Then
            Cursor = Cursors.WaitCursor
            Call SaveUndoAction("Symbols To Terrain")
            For wx1 = 1 To Drawings(CurrentDrawingIndex).ObjectArray.Length - 1
                NewObject = Drawings(CurrentDrawingIndex).ObjectArray(wx1)
                If NewObject.kc = 4 Then
                    'this is a symbol - use x1 y1 and get elevation
                    If Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(wx1).layer).Visible = 1 Then
                        wElev = CheckTerrainElevation(Drawings(CurrentDrawingIndex).ObjectArray(wx1).x1, Drawings(CurrentDrawingIndex).ObjectArray(wx1).y1)
                        If wElev <> -99.9F Then
                            NewObject.z1 = wElev
                        End If
                    End If
                End If
                Call SaveObject(NewObject, 1, wx1, False, "Elevate Figure", False, CurrentDrawingIndex)
            Next wx1
            Cursor = Cursors.Default

        End If
    End Sub

    ''' <summary>
    ''' On first display, shows the split container and sets the maximise button's caption and
    ''' tooltip to match the starting window state.
    ''' </summary>
    Private Sub FormMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        SplitContainer2.Visible = True
        If Me.WindowState = FormWindowState.Maximized Then
            CloseBBar.ToolTip1.SetToolTip(CloseBBar.Controls("MaximizeBtn"), "Restore Window")
            If CloseBBar.fontok Then
                CloseBBar.Controls("MaximizeBtn").Text = "2"
            Else
                CloseBBar.Controls("MaximizeBtn").Text = "="
            End If
        Else
            CloseBBar.ToolTip1.SetToolTip(CloseBBar.Controls("MaximizeBtn"), "Maximize Window")
            If CloseBBar.fontok Then
                CloseBBar.Controls("MaximizeBtn").Text = "1"
            Else
                CloseBBar.Controls("MaximizeBtn").Text = "[]"
            End If
        End If
    End Sub

    ''' <summary>
    ''' A right click shows help. Any other button selects the first tab of TabControl2 when pressed
    ''' within the left 50 pixels, and the second tab anywhere else.
    ''' </summary>
    Private Sub PropertiesPb_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PropertiesPb.MouseDown
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Call ShowTalrarelHelp(1011)
        ElseIf e.X < 50 Then
            TabControl2.SelectedIndex = 0
        Else
            TabControl2.SelectedIndex = 1
        End If

    End Sub


End Class   'class FormMain
