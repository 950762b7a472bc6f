' Handles the context menus, toolbar right-clicks and a few small events of the main drawing form,
' turning menu picks into calls on shared drawing state. The tree view and object grid menus
' choose which items to show in their Opening handlers. They base that on DragObjectRow,
' DragFigure, HighlightObject, MasterRow/MasterCol and the undo and redo stacks. Their Click
' handlers then act on that same DragObjectRow within Drawings(CurrentDrawingIndex). Edits save an
' undo point first, then set SaveFlag, TreeViewChanged or View3dChanged and redraw. Several
' handlers dispatch on a menu item's Text or a control's Name, so those strings must match the
' designer exactly, and all but the tab-drawing handler use On Error Resume Next when onerrflag is
' set.
Imports System.io
Imports System.ComponentModel
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Releasing any mouse button over the tree resets TreeViewMouseDown to 0, whichever button was
    ''' pressed.
    ''' </summary>
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseUp

        ' With onerrflag set, a failing statement is skipped and execution continues at the next
        ' one; the same pattern appears in almost every handler below.
        If onerrflag Then On Error Resume Next
        TreeViewMouseDown = 0
    End Sub

    ''' <summary>
    ''' Reads a tree node's label to get its parent figure number and its own object number, both
    ''' returned ByRef. A label is read as one leading letter, then digits, then optionally a space
    ''' and more text. Text starting with F is treated as a figure; any other text is a plain object
    ''' whose whole remaining text is the number. A Nothing node leaves both outputs as they were.
    ''' </summary>
    Private Sub GetTreeViewParentFigure( ByVal thisNode As TreeNode,  ByRef thisParentFigureNumber As Integer,ByRef thisObjectNumber As integer)


        Dim endtext As Integer = 0
        If onerrflag Then On Error Resume Next
        If Not (thisNode Is Nothing) Then
            ' A root node has no parent, so the parent figure is 0 and the object number is taken
            ' from after the first letter up to the first space: for "A3 rest", IndexOf gives 2
            ' and Substring(1, 2) is "3 ", read as 3.
            If thisNode.Level = 0 Then
                'this node is the drawing
                endtext = thisNode.Text.IndexOf(" ")
                thisParentFigureNumber = 0
                thisObjectNumber = thisNode.Text.Substring(1, endtext)
                Exit Sub
            End If

            If thisNode.Text.Substring(0, 1) = "F" Then
                endtext = thisNode.Parent.Text.IndexOf(" ")
                ' When the parent label has no space, endtext becomes Length - 1 so Substring(1,
                ' endtext) takes everything after the first letter; for "F7" that is Substring(1,
                ' 1) = "7".
                If endtext = -1 Then endtext = thisNode.Parent.Text.Length - 1
                thisParentFigureNumber = thisNode.Parent.Text.Substring(1, endtext)
                endtext = thisNode.Text.IndexOf(" ")
                thisObjectNumber = thisNode.Text.Substring(1, endtext)
            Else
                ' Non-figure labels carry no trailing text, so everything after the first
                ' character is the number: "a25" gives 25.
                thisObjectNumber = thisNode.Text.Substring(1)
                endtext = thisNode.Parent.Text.IndexOf(" ")
                If endtext = -1 Then endtext = thisNode.Parent.Text.Length - 1
                thisParentFigureNumber = thisNode.Parent.Text.Substring(1, endtext)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Runs each time the tree view menu is about to open and only sets item visibility and
    ''' captions for the current selection; no drawing data is changed.
    ''' </summary>
    Private Sub TreeViewMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TreeViewMenu.Opening
        Dim PlaceHolder As Integer
        Dim TempDrawing As DrawingType
        If onerrflag Then On Error Resume Next

        ' The menu is suppressed while RunRail is set, while Ctrl is held, when CancelPopupMenu
        ' was raised, or when ObjectArray has fewer than 11 entries. CancelPopupMenu works as a
        ' one-shot: it is cleared here, so it blocks only the next opening.
        If Talrarel.RunRail Or MouseDownShift = MouseDownEnum.CtrlDown Or CancelPopupMenu Or Drawings(CurrentDrawingIndex).ObjectArray.Length < 11 Then
            e.Cancel = True
            CancelPopupMenu = False
            Exit Sub
        End If


        'place an undo/redo on the menu, if available
        '
        If UndoDrawings.Count > 0 Then
            TreeViewMenuUndo.Visible = True
            ' The last drawing in UndoDrawings is the one the next undo restores, and its entry 0
            ' Text is shown as the action name; with an empty stack the item is hidden and its
            ' plain caption put back.
            TempDrawing = UndoDrawings(UndoDrawings.Count - 1)
            TreeViewMenuUndo.Text = "Undo: " & TempDrawing.ObjectArray(0).Text

        Else
            TreeViewMenuUndo.Visible = False
            TreeViewMenuUndo.Text = "Undo"
        End If

        If RedoDrawings.Count > 0 Then
            TreeViewMenuRedo.Visible = True
            ' Same as undo, using the top of RedoDrawings.
            TempDrawing = RedoDrawings(RedoDrawings.Count - 1)
            TreeViewMenuRedo.Text = "Redo: " & TempDrawing.ObjectArray(0).Text
        Else
            TreeViewMenuRedo.Visible = False
            TreeViewMenuRedo.Text = "Redo"
        End If

        'can't delete the screen
        '
        If DragObjectRow = 0 Then
            ' Row 0 is the screen entry, so Zoom to Object is hidden together with Delete.
            TreeViewMenuDeleteObject.Visible = False
            TreeViewMenuZoomtoObject.Visible = False
        Else
            TreeViewMenuDeleteObject.Visible = True
            TreeViewMenuZoomtoObject.Visible = True
        End If

        'can only delete figure name and figure if highlighted
        'remove child items from figure if object highlighted
        '
        If DragObjectRow > 0 And DragFigure > 0 Then
            ' The figure-only items need both a selected row and a nonzero DragFigure; the Fill
            ' Child Figures click branch has no row check of its own and depends on this.
            TreeViewMenuDeleteFigureDefinition.Visible = True
            TreeViewMenuMergeChildFigures.Visible = True
            TreeViewMenuFillChildFigures.Visible = True
        Else
            TreeViewMenuDeleteFigureDefinition.Visible = False
            TreeViewMenuMergeChildFigures.Visible = False
            TreeViewMenuFillChildFigures.Visible = False
        End If
        If DragObjectRow > 0 Then
            If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = KindCode.Figurex Then

                ' A figure gets Remove From Figure only when GetParentFigureFather reports a
                ' parent figure above it (PlaceHolder > 0); any other selected object always gets
                ' the item.
                GetParentFigureFather(CurrentDrawingIndex, DragObjectRow, PlaceHolder)
                If PlaceHolder > 0 Then
                    TreeViewMenuDeleteFromFigure.Visible = True
                Else
                    TreeViewMenuDeleteFromFigure.Visible = False
                End If

            Else
                TreeViewMenuDeleteFromFigure.Visible = True

            End If
        Else
            TreeViewMenuDeleteFromFigure.Visible = False
        End If
        'remove figure from child if object highlighted

        'change to picture of highlight object, enable then
        '
        If DragObjectRow > 0 And _
           Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = KindCode.Picture Then
            TreeViewMenuPicturePaint.Visible = True
        Else
            TreeViewMenuPicturePaint.Visible = False
        End If
        '
        'send back and front of someting if the screen is self
        '
        If MasterRow = 1 And MasterCol = 1 And HighlightObject > 0 Then
            TreeViewMenuBringToFront.Visible = True
            TreeViewMenuSendToBack.Visible = True
        Else
            TreeViewMenuBringToFront.Visible = False
            TreeViewMenuSendToBack.Visible = False
        End If

        'profiles
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc

            ' Profiles are offered for points, arcs, lines and figures; with DragObjectRow at 0
            ' this reads the kind of entry 0.
            Case KindCode.Point, KindCode.Arc, KindCode.line, KindCode.Figurex
                TreeViewMenuProfile.Visible = True
            Case Else
                TreeViewMenuProfile.Visible = False
        End Select
    End Sub


    ''' <summary>
    ''' Runs the tree view menu commands, choosing the branch by the clicked item's Text, so each
    ''' Case string must equal the menu caption exactly. Branches that change the drawing keep the
    ''' tree in step either by removing nodes directly or by rebuilding it with SetupDrawingTree.
    ''' </summary>
    Private Sub TreeViewMenus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewMenuDeleteFromFigure.Click, _
                                                                                                   TreeViewMenuMergeChildFigures.Click, _
                                                                                                   TreeViewMenuDeleteFigureDefinition.Click, _
                                                                                                   TreeViewMenuHelp.Click, _
                                                                                                   TreeViewMenuFillChildFigures.Click

        Dim thisItemText As String
        Dim SelectedNode As TreeNode
        Dim ParentFigure As Integer
        Dim tempnode As TreeNode
        Dim tempnode1 As TreeNode
        Dim ChildArray() As ObjectType
        Dim objarray() As Integer
        Dim tempobject As ObjectType
        Dim i, k As Integer

        If onerrflag Then On Error Resume Next

        thisItemText = CType(sender, ToolStripMenuItem).Text

        Select Case thisItemText

            Case "Help..."
                ShowTalrarelHelp(HelpTopicsEnum.TreeView)

            Case "Delete Figure Definition"
                If (DragObjectRow > 0) And (DragObjectType = KindCode.Figurex) Then
                    ' The selected node is captured before DeleteFigureDef runs so the same node
                    ' can be taken out of the tree once the definition is gone.
                    SelectedNode = TreeView1.SelectedNode
                    DeleteFigureDef(CurrentDrawingIndex, DragObjectRow, True, True)
                    SelectedNode.Remove()
                    MasterControl(True)
                End If

            Case "Remove From Figure"
                If (DragObjectRow > 0) Then
                    SelectedNode = TreeView1.SelectedNode
                    GetParentFigureFather(CurrentDrawingIndex, DragObjectRow, ParentFigure)
                    If ParentFigure > 0 Then
                        ' The removal itself goes through DragToolCommand on the current
                        ' selection; the tree is then patched node by node instead of being
                        ' rebuilt.
                        DragToolCommand(Commands.PopupDeleteFromFigure,0,0,0)

                        'Parentfigure is a node, now, and is the highlighted node
                        If SelectedNode.Level > 0 Then
                            tempnode = SelectedNode.Parent
                            SelectedNode.Remove()
                            ' If the parent figure's entry now has kind None, the figure entry is
                            ' gone, so its name node is removed as well.
                            If Drawings(CurrentDrawingIndex).ObjectArray(ParentFigure).kc = KindCode.None Then
                                tempnode.Remove() ' the figure name 
                            End If
                        End If
                    Else
                        ' With no parent figure, only the tree node is removed.
                        SelectedNode.Remove()
                    End If

                End If


            Case "Merge Child Figures"
                If (DragObjectRow > 0) And (DragObjectType = KindCode.Figurex) Then
                    ' ChildArray starts as a one-element array for FigureMerge; the whole tree is
                    ' then rebuilt with SetupDrawingTree rather than patched.
                    ReDim ChildArray(0)
                    FigureMerge(CurrentDrawingIndex, DragObjectRow, ChildArray)
                    SetupDrawingTree(CurrentDrawingIndex, False)
                End If

            Case "Fill Child Figures"
                ReDim objarray(0)
                ' The undo point is saved before any child is changed, so one undo covers the
                ' whole fill.
                SaveUndoAction("Fill Child Figures")
                ' The loop treats objarray(0) as the count and elements 1 to count as object
                ' indices: for objarray = {2, 15, 17} it visits k = 15 and k = 17.
                GetObjects(CurrentDrawingIndex, DragObjectRow, objarray)
                For i = 1 To objarray(0)
                    k = objarray(i)
                    If Drawings(CurrentDrawingIndex).ObjectArray(k).kc = KindCode.Figurex Then
                        ' Only children that are figures change: each starts from its own record,
                        ' takes the selected figure's fill style, Reserved6, color, bmp, radius,
                        ' FontBold, Rotation and LineStartCap, and is written back at index k
                        ' through SaveObject, keeping its other fields.
                        tempobject = Drawings(CurrentDrawingIndex).ObjectArray(k)
                        tempobject.FillStyle = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FillStyle
                        tempobject.Reserved6 = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).Reserved6
                        tempobject.color = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).color
                        tempobject.bmp = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bmp
                        tempobject.radius = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).radius
                        tempobject.FontBold = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontBold
                        tempobject.Rotation = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).Rotation
                        tempobject.LineStartCap = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).LineStartCap
                        SaveObject(tempobject, 1, k, False, "", False, CurrentDrawingIndex)

                    End If
                Next i
                ' Redrawing and flagging happen once after the loop, not per child.
                DrawObjectWindowMultiple(CurrentDrawingIndex, DragObjectRow)

                TotalRefresh()
                Drawings(CurrentDrawingIndex).SaveFlag = True
                Talrarel.View3dChanged(CurrentDrawingIndex) = True

        End Select

    End Sub

    ''' <summary>
    ''' Keeps the drawing in step with edits made in the object grid.
    ''' </summary>
    Private Sub DGVupdated(ByVal sender As Object, ByVal e As System.EventArgs) Handles DgvObject.DGVupdated
        Dim TempHighlightObject As Integer
        'Draw the new one first, then erase the old one
        TempHighlightObject = HighlightObject
        If onerrflag Then On Error Resume Next

        ' When nothing is highlighted, HighlightObject is briefly set to the grid's object so the
        ' PictureBox3 repaint shows it, then restored from the value saved above so the highlight
        ' state is unchanged afterwards.
        If (HighlightObject = 0) Then HighlightObject = DgvObject.ObjectNumber
        PictureBox3.Refresh()
        HighlightObject = TempHighlightObject
        ' An ObjectNumber of 0 means the grid holds no object, so nothing is redrawn.
        If DgvObject.ObjectNumber > 0 Then DrawObjectWindowMultiple(DgvObject.DrawingIndex, DgvObject.ObjectNumber)

    End Sub
    ''' <summary>
    ''' Handles the grid menu's help, layer and style items by caption; NeedReset starts True, so
    ''' the grid is rebuilt with ResetDGV after the layer or style editors, but not after help.
    ''' </summary>
    Private Sub dgvObjectMenu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvObjectMenuStyles.Click, dgvObjectMenuLayers.Click, dgvObjectMenuHelp.Click
        Dim thisitem As String
        Dim ParentFigure As Integer
        Dim NeedReset As Boolean = True
        Dim ct As LayersStyles.ColorType
        If onerrflag Then On Error Resume Next

        thisitem = CType(sender, ToolStripMenuItem).Text

        Select Case thisitem
            Case "Help..."
                ShowTalrarelHelp(HelpTopicsEnum.AllDrawings)
                NeedReset = False
            Case "Edit Layers..."
                LayersStyles.LayerTreeViewClickSub()
            Case "Edit Styles..."
                ' Using disposes the style editor once its modal dialog closes.
                Using EditStyleForm As New EditStyles
                    EditStyleForm.ShowDialog()
                End Using
        End Select
        If NeedReset Then DgvObject.ResetDGV()

    End Sub

    ''' <summary>
    ''' Applies the tree menu's visibility rules to the object grid's menu, with fewer items; it is
    ''' cancelled only while RunRail is set and does not check Ctrl or CancelPopupMenu.
    ''' </summary>
    Private Sub dgvObjectMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles dgvObjectMenu.Opening
        Dim PlaceHolder As Integer
        Dim TempDrawing As DrawingType
        If onerrflag Then On Error Resume Next

        If Talrarel.RunRail Then
            e.Cancel = True
            Exit Sub
        End If

        'place an undo/redo on the menu, if available
        '
        If UndoDrawings.Count > 0 Then
            dgvObjectMenuUndo.Visible = True
            TempDrawing = UndoDrawings(UndoDrawings.Count - 1)
            dgvObjectMenuUndo.Text = "Undo: " & TempDrawing.ObjectArray(0).Text

        Else
            dgvObjectMenuUndo.Visible = False
            dgvObjectMenuUndo.Text = "Undo"
        End If

        If RedoDrawings.Count > 0 Then
            dgvObjectMenuRedo.Visible = True
            TempDrawing = RedoDrawings(RedoDrawings.Count - 1)
            dgvObjectMenuRedo.Text = "Redo: " & TempDrawing.ObjectArray(0).Text
        Else
            dgvObjectMenuRedo.Visible = False
            dgvObjectMenuRedo.Text = "Redo"
        End If

        'can't delete the screen
        '
        If DragObjectRow = 0 Then
            dgvObjectMenuDelete.Visible = False
        Else
            dgvObjectMenuDelete.Visible = True
        End If

        'send back and front of someting if the screen is self
        '
        If MasterRow = 1 And MasterCol = 1 And HighlightObject > 0 Then
            dgvObjectMenuFront.Visible = True
            dgvObjectMenuBack.Visible = True
        Else
            dgvObjectMenuFront.Visible = False
            dgvObjectMenuBack.Visible = False
        End If

        'change to picture of highlight object, enable then
        '
        If DragObjectRow > 0 And _
           Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = KindCode.Picture Then
            dgvObjectMenuPicturePaint.Visible = True
        Else
            dgvObjectMenuPicturePaint.Visible = False
        End If

        'profiles
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc

            ' As in the tree menu, with DragObjectRow at 0 this reads entry 0's kind.
            Case KindCode.Point, KindCode.Arc, KindCode.line, KindCode.Figurex
                dgvObjectMenuProfile.Visible = True
            Case Else
                dgvObjectMenuProfile.Visible = False
        End Select

    End Sub

    Private Sub DgvObject_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DgvObject.MouseDown
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The menu is shown by hand on right button down, at the click point in grid
            ' coordinates.
            dgvObjectMenu.Show(DgvObject, e.Location)
        End If
    End Sub

    Private Sub DgvObject_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles DgvObject.MouseEnter
        Dim h As IntPtr

        If onerrflag Then On Error Resume Next

        ' GetForegroundWindow returns the window the user is working in; the grid takes keyboard
        ' focus on hover only when that is this form, so hovering does not pull focus from another
        ' window.
        h = GetForegroundWindow()
        If Me.Handle = h Then
            If DgvObject.Focused = False Then
                DgvObject.Focus()
            End If
        End If
    End Sub

    Private Sub DeleteItems_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewMenuDeleteObject.Click, dgvObjectMenuDelete.Click
        If onerrflag Then On Error Resume Next

        ' Both delete items go through the drawing toolbar's Delete path, so menu and toolbar
        ' deletion behave the same.
        DrawingToolbarButtonClickSub("Delete")
    End Sub

    Private Sub CopyToClipboardMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToClipboardToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next
        ToolBarCommands(Commands.CopyToClipboard)

    End Sub

    Private Sub PasteMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next
        ToolBarCommands(Commands.Paste)
    End Sub

    Private Sub UndoToolMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UndoToolStripMenuItem.Click, TreeViewMenuUndo.Click, dgvObjectMenuUndo.Click, PopupToolbarUndo.Click
        If onerrflag Then On Error Resume Next
        ' UndoAction's argument picks the direction: False undoes here, True redoes in the redo
        ' handler; four menu and toolbar entries share each handler.
        UndoAction(False)

    End Sub

    Private Sub RedoMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RedoToolStripMenuItem.Click, TreeViewMenuRedo.Click, dgvObjectMenuRedo.Click, PopupToolbarRedo.Click
        If onerrflag Then On Error Resume Next
        UndoAction(True)
    End Sub

    ''' <summary>
    ''' Brings the selected object or figure to the front for the main menu, both context menus and
    ''' the popup toolbar.
    ''' </summary>
    Private Sub BringToFrontMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BringToFrontToolStripMenuItem.Click, TreeViewMenuBringToFront.Click, dgvObjectMenuFront.Click, PopupToolbarFront.Click

        Dim ObjectToTransport() As Integer
        If onerrflag Then On Error Resume Next

        ' Requires UBound of at least 11, that is 12 or more entries; with 11 entries UBound is 10
        ' and the handler returns at once.
        If UBound(Drawings(CurrentDrawingIndex).ObjectArray) < 11 Then Exit Sub
        ' The undo point is saved before reordering so undo restores the old order.
        SaveUndoAction("Bring to Front")
        ReDim ObjectToTransport(0)

        If DragObjectType = KindCode.Figurex Then
            FigureToFront(CurrentDrawingIndex, DragObjectRow)
        Else
            'dont need to save cause saved earlier
            ObjectToFront2(CurrentDrawingIndex, DragObjectRow)
        End If
        ' Only the moved object is redrawn here, while Send To Back redraws the whole drawing with
        ' DrawDrawing.
        DrawObjectWindowMultiple(CurrentDrawingIndex, DragObjectRow)

        Drawings(CurrentDrawingIndex).SaveFlag = True
        Drawings(CurrentDrawingIndex).TreeViewChanged = True
        Talrarel.View3dChanged(CurrentDrawingIndex) = True

        ' dragflag is set to 7 before CommandDrag runs; both front and back handlers end with this
        ' same sequence and MasterControl(True).
        dragflag = 7

        CommandDrag(False, 0, False, 0, 0)

        MasterControl(True)


    End Sub

    Private Sub SendToBackMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SendToBackToolStripMenuItem.Click, TreeViewMenuSendToBack.Click, dgvObjectMenuBack.Click, PopupToolbarBack.Click

        If onerrflag Then On Error Resume Next


        If UBound(Drawings(CurrentDrawingIndex).ObjectArray) < 11 Then Exit Sub
        ' The wait cursor is set and the form repainted right away so the busy state shows before
        ' the slower work.
        Cursor.Current = Cursors.WaitCursor
        Me.Refresh()
        SaveUndoAction("Send To Back")

        If DragObjectType = KindCode.Figurex Then
            FigureToBack(CurrentDrawingIndex, DragObjectRow)
        Else
            'don't need to save because this is saved before
            ObjectToBack2(CurrentDrawingIndex, DragObjectRow)
        End If
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Drawings(CurrentDrawingIndex).TreeViewChanged = True
        Talrarel.View3dChanged(CurrentDrawingIndex) = True

        ' The whole drawing is redrawn, since an object sent back may now be covered by others.
        DrawDrawing(CurrentDrawingIndex)

        dragflag = 7

        CommandDrag(False, 0, False, 0, 0)

        MasterControl(True)

    End Sub

    Private Sub PicturePaintMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewMenuPicturePaint.Click, dgvObjectMenuPicturePaint.Click, PopUpToolbarPaint.Click
        If onerrflag Then On Error Resume Next
        ' The paint command acts through DragToolCommand on the current selection; the grid and
        ' PictureBox3 are then refreshed to show the result.
        DragToolCommand(Commands.PicturePaint,0,0,0)
        DgvObject.ResetDGV()
        PictureBox3.Refresh()


    End Sub

    Private Sub ProfileMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeViewMenuProfile.Click, dgvObjectMenuProfile.Click, PopUpToolbarProfile.Click

        If onerrflag Then On Error Resume Next

        ' The kind is checked again because the popup toolbar reaches this handler without either
        ' menu's Opening filter; only points, arcs, lines and figures continue.
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc

            Case KindCode.Point, KindCode.Arc, KindCode.line, KindCode.Figurex
            Case Else
                Exit Sub
        End Select
        If PopUpToolBar.Visible Then PopUpToolBar.Visible = False
        ' endflag is read after the dialog returns: the grid is rebuilt only when it is still 0,
        ' and it is set back to 0 so the next call starts clear.
        LayersStyles.ShowProfileDialog(CurrentDrawingIndex, DragObjectRow, endflag)
        If endflag = 0 Then DgvObject.ResetDGV()
        endflag = 0

    End Sub

    ''' <summary>
    ''' Applies the font size spinner to the dragged object's FontSize.
    ''' </summary>
    Private Sub FontSizeTbFtin_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FontSizeTbFtin.ValueChanged
        Dim tfs As Single

        tfs = FontSizeTbFtin.Value
        If onerrflag Then On Error Resume Next

        ' The spinner value, read before the error handler is turned on, is clamped to at least
        ' 1/1000, so 0 becomes 0.001. It is then passed as both input and output of
        ' ConvertFromDrawingUnits with the drawing's units.
        If tfs < 1 / 1000 Then tfs = 1 / 1000
        ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, tfs, tfs)
        Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize = tfs
        EditTextTbSetup(DragObjectRow, 0)

    End Sub

  
    ''' <summary>
    ''' Right-clicking a toolbar button opens its help topic; the button is matched by Name, so
    ''' renaming it in the designer drops its help. Several buttons share one topic, and the zoom in
    ''' and zoom out cases show nothing.
    ''' </summary>
    Private Sub ToolStripButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ZoomInFenceToolStripButton.MouseDown, ZoomLastToolStripButton.MouseDown, ZoomAllToolStripButton.MouseDown, ZoomInToolStripButton.MouseDown, ZoomOutToolStripButton.MouseDown, RedrawToolStripButton.MouseDown, GridToolStripButton.MouseDown, GridIncrementToolStripButton.MouseDown, SnapToolStripButton.MouseDown, SnapIncrementToolStripButton.MouseDown, OrthoToolStripButton.MouseDown, OrthoAngleToolStripButton.MouseDown, NewToolStripButton.MouseDown, OpenToolStripButton.MouseDown, SaveToolStripButton.MouseDown, PrintToolStripButton.MouseDown, CoordinateToolStripButton.MouseDown, DeltaToolStripButton.MouseDown, ViewSizeToolStripButton.MouseDown, Dimension1ToolStripButton.MouseDown, Dimension1TextToolStripButton.MouseDown, Dimension2ToolStripButton.MouseDown, Dimension2TextToolStripButton.MouseDown, ObjectNumbersToolStripButton.MouseDown, FigueNumbersToolStripButton.MouseDown, RadiusToolStripButton.MouseDown, EndPointsToolStripButton.MouseDown, ElevationsToolStripButton.MouseDown, AutoAlignToolStripButton1.MouseDown, AutoTrimToolStripButton1.MouseDown, ZoomPanToolStripButton.MouseDown, Runrail.MouseDown, ShapeBuilderToolStripButton.MouseDown, UnitsToolStripButton.MouseDown, PicturesToolStripButton.MouseDown, AutoFindToolStripButton.MouseDown, TerrainToolStripButton.MouseDown, View3dToolStripButton.MouseDown

        If onerrflag Then On Error Resume Next

        ' The two = operators apply left to right as (e.Button = Right) = False, so any button
        ' other than the right one exits here.
        If e.Button = Windows.Forms.MouseButtons.Right = False Then Exit Sub

        Select Case CType(sender, ToolStripButton).Name

            Case "NewToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.FileNew)
            Case "OpenToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.FileOpen)
            Case "SaveToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.FileSave)
            Case "PrintToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.FilePrint)
            Case "HelpToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.PressF1)
            Case "ZoomInFenceToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ZoomIn)
            Case "ZoomLastToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ZoomLast)
            Case "ZoomAllToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ZoomAll)
            Case "ZoomInToolStripButton"
            Case "ZoomOutToolStripButton"
            Case "ZoomPanToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ZoomPan)
            Case "RedrawToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.Redraw)
            Case "PropertiesToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.Properties)
            Case "GridToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.GridSnapOrtho)
            Case "GridIncrementToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.GridSnapOrtho)
            Case "SnapToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.GridSnapOrtho2)
            Case "SnapIncrementToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.GridSnapOrtho2)
            Case "OrthoToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.GridSnapOrtho3)
            Case "OrthoAngleToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.GridSnapOrtho3)
            Case "View3dToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.View3d)
            Case "Runrail"
                ShowTalrarelHelp(HelpTopicsEnum.Runrail)
            Case "ShapeBuilderToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ShapeBuilder)
            Case "PicturesToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.Pictures)
            Case "AutoFindToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.AutoFind)
            Case "AutoSelectToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.AutoSelect)
            Case "AutoAlignToolStripButton1"
                ShowTalrarelHelp(HelpTopicsEnum.AutoAlign)
            Case "AutoTrimToolStripButton1"
                ShowTalrarelHelp(HelpTopicsEnum.AutoTrim)
            Case "ObjectNumbersToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ToggleObjectNumbers)
            Case "FigueNumbersToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ToggleObjectNumbers)
            Case "RadiusToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ToggleObjectNumbers)
            Case "EndPointsToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ToggleObjectNumbers)
            Case "ElevationsToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ToggleObjectNumbers)
            Case "TerrainToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.Terrain)
            Case "Dimension1ToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ShapeProfile)
            Case "Dimension1TextToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ShapeProfile)
            Case "Dimension2ToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ShapeProfile)
            Case "Dimension2TextToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ShapeProfile)
            Case "CoordinateToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.CoordinateDelta)
            Case "DeltaToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.CoordinateDelta)
            Case "ViewSizeToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.ViewSize)
            Case "UnitsToolStripButton"
                ShowTalrarelHelp(HelpTopicsEnum.Units)
        End Select

    End Sub

    ''' <summary>
    ''' Gives the same right-click help for the status labels, matched by Name.
    ''' </summary>
    Private Sub SelectedToolToolStripLabel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CoordinateToolStripLabel.MouseDown, DeltaToolStripLabel.MouseDown, ViewSizeToolStripLabel.MouseDown
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right = False Then Exit Sub

        Select Case CType(sender, ToolStripLabel).Name
            Case "SelectedToolToolStripLabel"
                ShowTalrarelHelp(HelpTopicsEnum.ToolBoxAreaHelp)

            Case "InstructionToolStripLabel"
                ShowTalrarelHelp(HelpTopicsEnum.ToolBoxAreaHelp)

            Case "CoordinateToolStripLabel"
                ShowTalrarelHelp(HelpTopicsEnum.CoordinateDelta)

            Case "DeltaToolStripLabel"
                ShowTalrarelHelp(HelpTopicsEnum.CoordinateDelta)

            Case "ViewSizeToolStripLabel"
                ShowTalrarelHelp(HelpTopicsEnum.ViewSize)

        End Select
    End Sub
    ''' <summary>
    ''' A plain click on ToolStripButton7 opens the terrain help topic.
    ''' </summary>
    Private Sub ToolStripButton7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStripButton7.Click

        If onerrflag Then On Error Resume Next
        ShowTalrarelHelp(HelpTopicsEnum.Terrain)

    End Sub


    ''' <summary>
    ''' The right button shows the beam detail style help; other buttons do nothing.
    ''' </summary>
    Private Sub StyleEnd1ComboBox_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If onerrflag Then On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Right Then ShowTalrarelHelp(HelpTopicsEnum.BeamDetailUseStyle)
    End Sub

    ''' <summary>
    ''' Right-clicking either update button shows the tree view help topic.
    ''' </summary>
    Private Sub AutoUpdateToolStripButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles AutoUpdateToolStripButton.MouseDown, UpdateToolStripButton.MouseDown
        If onerrflag Then On Error Resume Next
        If e.Button = Windows.Forms.MouseButtons.Right Then ShowTalrarelHelp(HelpTopicsEnum.TreeView)
    End Sub

    Private Sub OpenFiguresButton_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If onerrflag Then On Error Resume Next
        ' The right button shows the common toolbox help topic; other buttons do nothing.
        If e.Button = Windows.Forms.MouseButtons.Right Then ShowTalrarelHelp(HelpTopicsEnum.CommonToolBoxDoors)
    End Sub

    ''' <summary>
    ''' Draws each tab of TabControl2 by hand: the selected tab gets the light back color, the
    ''' others the dark one. The caption uses a 9-point font of the tab font's family, offset 2
    ''' pixels right and 4 down. Brushes and the font are created and disposed on every draw through
    ''' Using.
    ''' </summary>
    Private Sub TabControl2_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles TabControl2.DrawItem

        Dim TabName As String
        TabName = TabControl2.TabPages.Item(e.Index).Text

        If e.Index = TabControl2.SelectedIndex Then
            Using BackBrush As New SolidBrush(Talrarel.CrBackColorLight)
                e.Graphics.FillRectangle(BackBrush, e.Bounds)
            End Using
        Else
            Using BackBrush As New SolidBrush(Talrarel.CrBackColorDark)
                e.Graphics.FillRectangle(BackBrush, e.Bounds)
            End Using
        End If
        Using TabFont As New Font(e.Font.Name, 9), TextBrush As New SolidBrush(Talrarel.CrTextColor)
            e.Graphics.DrawString(TabName, TabFont, TextBrush, e.Bounds.X + 2, e.Bounds.Y + 4)
        End Using

    End Sub

End Class
