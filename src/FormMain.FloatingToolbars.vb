' Handles the main form's floating toolbars and a set of toolbar, panel and tree-view events. The
' popup, terrain and drawing toolbars are dragged the same way. A left-button MouseDown stores the
' cursor point and panel location and sets a state flag, MouseMove shifts the panel by the cursor
' delta while the flag is set, and MouseUp clears the flag and keeps the panel in view. The
' drawing toolbar also either snaps home or saves its floating position in Talrarel.
' DrawingToolbarButtonClickSub maps button names from the popup toolbar and toolstrip onto
' ToolBar_CADedit_ButtonClick or MasterControl. When onerrflag is set, each handler that traps
' errors reports them to ReportVBError under its own label and leaves through ExitSub.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Environment

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form



    'popup toolbar
    ''' <summary>
    ''' Panel position while it is being dragged. It is updated on every move so deltas do not
    ''' accumulate.
    ''' </summary>
    Private PopupToolbarLocation As Point
    ''' <summary>
    ''' Cursor position inside the popup toolbar's client area at the left-button press; MouseMove
    ''' measures each delta from this point.
    ''' </summary>
    Private PopupToolbarMouseDown As Point
    ''' <summary>
    ''' Set to 1 by a left-button press and back to 0 on MouseUp; MouseMove only drags while it is
    ''' above 0.
    ''' </summary>
    Private PopupToolbarMouseState As Integer


    ''' <summary>
    ''' Drag state for the drawing toolbar, kept the same way as the popup toolbar fields above.
    ''' </summary>
    Private DrawingToolbarLocation As Point
    Private DrawingToolbarMouseDown As Point
    Private DrawingToolbarMouseState As Integer

    ''' <summary>
    ''' Called with a button name from either the popup toolbar or the toolstrip, so both spellings
    ''' share one Case. Names that match no Case do nothing.
    ''' </summary>
    Private Sub DrawingToolbarButtonClickSub(ByVal ButtonName As String)
        If onerrflag Then On Error GoTo ReportError

        Select Case ButtonName
            ' Cancel zeroes TextToolbarObjectChanged, so MasterControl(1) runs without a pending
            ' text change, then empties the DGV.
            Case "PopupToolbarCancel" 'popup toolbar
                TextToolbarObjectChanged = 0
                MasterControl(1)
                DgvObject.ClearDGV()
            ' Freehand edit forces MasterCol and MasterRow to 1 but keeps the prior tool in
            ' LastMasterCol. Example: with MasterCol 5, LastMasterCol and s1 become 5. If
            ' LastToolMasterCol(1) was 3, button index 2 is released and button 0 is pushed.
            Case "Edit Freehand", "PopUpToolBarFreehandEdit"
                Dim s1 As Integer
                If MasterCol > 1 Then LastMasterCol = MasterCol
                s1 = LastMasterCol
                MasterCol = 1
                MasterRow = 1
                ' Index 0 is skipped here because the next line pushes that same button.
                If (LastToolMasterCol(1) - 1) >= 1 Then
                    ToolBar_CADedit.Buttons(LastToolMasterCol(1) - 1).Pushed = 0
                End If
                ToolBar_CADedit.Buttons(MasterCol - 1).Pushed = 1
                Call MasterControl(1)
                LastToolMasterCol(1) = MasterCol
                ' Puts the saved tool back if the steps above left LastMasterCol below 2, so a
                ' later return to the previous tool still has a target.
                If LastMasterCol < 2 Then LastMasterCol = s1
            Case "Delete" 'toolstrip
                ' Builds a click event for the matching CAD edit button and routes it through
                ' ToolBar_CADedit_ButtonClick, so these names act exactly like pressing that
                ' toolbar button.
                Dim e As New ToolBarButtonClickEventArgs(CADedit_Delete)
                ToolBar_CADedit_ButtonClick(0, e)
            Case "Copy", "PopupToolbarCopy" 'popup toolbar/toolstrip
                Dim e As New ToolBarButtonClickEventArgs(CADedit_Copy)
                ToolBar_CADedit_ButtonClick(0, e)
            Case "Change", "PopupToolbarChange" 'popup toolbar/toolstrip
                Dim e As New ToolBarButtonClickEventArgs(CADedit_ChangeProperties)
                ToolBar_CADedit_ButtonClick(0, e)
            Case "Create Figure", "PopupToolbarCreateFigure" 'popup toolbar/toolstrip
                ' MasterCol is 15 only for the length of this MasterControl call, then goes back
                ' to 1.
                MasterCol = 15
                Call MasterControl(False)
                MasterCol = 1
            Case "PopupToolbarDeleteFigureDef" 'popup toolbar
                Dim e As New ToolBarButtonClickEventArgs(CADedit_DeleteFigureDef)
                ToolBar_CADedit_ButtonClick(0, e)
            Case "PopUpToolbarElevate" 'popup toolbar
                Dim e As New ToolBarButtonClickEventArgs(CADedit_Elevate)
                ToolBar_CADedit_ButtonClick(0, e)
        End Select


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("DrawingToolbarButtonClickSub")
        Resume ExitSub

    End Sub

    ''' <summary>
    ''' Shared by the text box and the font controls of the text toolbar, so Escape in any of them
    ''' ends text editing.
    ''' </summary>
    Private Sub EditTextTb_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles EditTextTb.KeyDown, FontItalicCb.KeyDown, FontBoldCb.KeyDown, FontNameCombo.KeyDown, FontSizeTbFtin.KeyDown
        If onerrflag Then On Error GoTo ReportError

        Select Case e.KeyCode
            ' Key code 27 is Escape. It drops the pending text change before handing control back
            ' to MasterControl(1).
            Case 27
                TextToolbarObjectChanged = 0
                MasterControl(1)
        End Select

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("EditTextTb_KeyDown")
        Resume ExitSub

    End Sub
    Private Sub TabControl1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TabControl1.MouseDown
        If onerrflag Then On Error GoTo ReportError

        ' A press on the tab strip closes any open tool flyouts.
        ToolsHide()

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("TabControl1_MouseDown")
        Resume ExitSub

    End Sub
    Private Sub PanelTop_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PanelTop.MouseDown
        If onerrflag Then On Error GoTo ReportError

        ' Hides the tText1 box before the flyouts, so a press on the top panel dismisses both.
        If tText1.Visible = True Then
            tText1.Visible = False
        End If
        ToolsHide()


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("PanelTop_MouseDown")
        Resume ExitSub

    End Sub

    Private Sub PictureBox1_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.MouseEnter
        If onerrflag Then On Error GoTo ReportError

        ' Focus is only taken while this form is the foreground window, so hovering over the
        ' canvas does not pull focus from another application.
        Dim activeWindow As IntPtr = GetForegroundWindow()
        If Me.Handle = activeWindow Then
            ' The canvas does not take focus while the text edit box is showing, so typing stays
            ' in the box.
            If Not EditTextTb.Visible Then
                If PictureBox1.Focused = False Then
                    PictureBox1.Focus()
                    ' dragflag is only raised when focus moves here and MasterCol is 1.
                    If MasterCol = 1 Then dragflag = 1
                End If
            End If
        End If

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("PictureBox1_MouseEnter_MouseEnter")
        Resume ExitSub

    End Sub
    Private Sub TreeView1_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles TreeView1.MouseEnter
        If onerrflag Then On Error GoTo ReportError

        ' Same foreground check as the canvas, so hovering the tree never takes focus from another
        ' window.
        Dim activeWindow As IntPtr = GetForegroundWindow()
        If Me.Handle = activeWindow Then

            If TreeView1.Focused = False Then
                TreeView1.Focus()
            End If
        End If

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("TreeView1_MouseEnter")
        Resume ExitSub

    End Sub

    Private Sub StylesEditToolstripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StylesList.DoubleClick, LayerPropertiesStylesEdit.Click

        If onerrflag Then On Error GoTo ReportError

        ' An undo point is saved before the dialog opens, so the styles edit can be rolled back as
        ' one step.
        SaveUndoAction("Edit Styles")

        ' endflag is cleared before and after the dialog, so only a value set during this dialog
        ' can choose the rollback branch.
        endflag = 0
        Using Frm As New EditStyles
            Frm.ShowDialog()
            If endflag = 1 Then
                ' With endflag 1 after the dialog, the saved undo point is applied, the newest
                ' RedoDrawings item is dropped and the 3D settings are copied again. Any other
                ' value keeps the edit and rebuilds the layer styles.
                UndoAction(False)
                RedoDrawings.Remove(RedoDrawings.Item(RedoDrawings.Count - 1))
                Copy3dSettings(CurrentDrawingIndex, CurrentDrawingIndex3D)
            Else
                SetupLayersStyles(CurrentDrawingIndex)
            End If
            endflag = 0
        End Using

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("StylesEditToolstripButton_Click")
        Resume ExitSub

    End Sub
    Private Sub LayerPropertiesVisibleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayerPropertiesVisibleButton.Click, LayerPropertiesHiddenButton.Click, LayerPropertiesFrozenButton.Click

        If onerrflag Then On Error GoTo ReportError

        Dim i As Integer
        ' Visibility code written to every layer: the Hidden button gives 0, the Frozen button
        ' gives 2, and any other sender (the Visible button) gives 1. The cast means the sender
        ' must be a ToolStripButton.
        Dim newvissetting = 1
        Select Case CType(sender, ToolStripButton).Name
            Case "LayerPropertiesFrozenButton"
                newvissetting = 2
            Case "LayerPropertiesHiddenButton"
                newvissetting = 0
            Case "LayerPropertiesFrozenButton"
                newvissetting = 2
            Case Else
                newvissetting = 1

        End Select

        ' All layers of the current drawing get the same value, whatever their display order.
        For i = 0 To Drawings(CurrentDrawingIndex).LayerArray.Length - 1
            Drawings(CurrentDrawingIndex).LayerArray(i).Visible = newvissetting
        Next i

        ' Highlight is cleared before the tree is refreshed and the drawing is redrawn with the
        ' new visibility.
        HighlightObject = 0
        LayerPropertiesTreeView.Refresh()
        DrawDrawing(CurrentDrawingIndex)

ExitSub:
        Exit Sub
ReportError:

        ReportVBError("LayerPropertiesVisibleButton_Click")
        Resume ExitSub

    End Sub

    Private Sub FiguresOpenToolstripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FiguresOpenToolstripButton.Click

        If onerrflag Then On Error GoTo ReportError

        Dim cancelflag As Boolean
        Dim filename As String = ""
        Dim ParentFloat As Integer
        Dim FigureJ As Integer

        ' If the dialog is cancelled, the method leaves without touching FiguresList, so the
        ' previous list stays.
        GetFileName(1, 4, cancelflag, filename)
        If cancelflag Then GoTo ExitSub '(1 = go to open (0=save as) / 4=figures file type) 
        ' Drawing slot 10 is cleared and then loaded from the chosen file, and later steps read
        ' only that slot. A failed read leaves through ExitSub with the list unchanged.
        NewDrawing(10, False)
        ReadDrawing(0, filename, 10, cancelflag, False, False, True, False)
        If cancelflag Then GoTo ExitSub
        NewDrawing(10, False)
        ReadDrawing(0, filename, 10, cancelflag, False, False, True, False)
        If cancelflag Then GoTo ExitSub

        FiguresList.Items.Clear()
        ' The scan starts at object index 10 of slot 10. Only kc 6 objects whose
        ' GetParentFigureFather result is 0 are listed, so nested figures stay out and only
        ' top-level figures appear.
        For FigureJ = 10 To UBound(Drawings(10).ObjectArray)
            Select Case Drawings(10).ObjectArray(FigureJ).kc
                Case 6
                    'only track father
                    'get to parent
                    Call GetParentFigureFather(10, FigureJ, ParentFloat)
                    If ParentFloat = 0 Then
                        FiguresList.Items.Add(FigureJ)
                        ' The count is checked after the Add, so the loop stops once the list
                        ' holds 2001 entries and shows the message.
                        If FiguresList.Items.Count > 2000 Then
                            MsgBox("Toolbar Maximum of 2000 Figures Exceeded.")
                            Exit For
                        End If
                    End If
            End Select
        Next

        FiguresList.Visible = True

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("FiguresOpenToolstripButton_Click")
        Resume ExitSub

    End Sub

    ''' <summary>
    ''' Each ToolStripMenuItem name and its Flyout twin map to the same integer cap code. The
    ''' clicked item's image becomes the button image, so the button shows the current choice.
    ''' </summary>
    Private Sub ToolStripEndCapStartMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click, ToolStripMenuItem10.Click, ToolStripMenuItem11.Click, ToolStripMenuItem12.Click, ToolStripMenuItem13.Click, ToolStripMenuItem14.Click, ToolStripMenuItem15.Click
        If onerrflag Then On Error GoTo ReportError

        PropertiesToolstripStartEndcap.Image = CType(sender, ToolStripMenuItem).Image
        Dim EndCap As Integer
        Select Case CType(sender, ToolStripMenuItem).Name
            Case "ToolStripMenuItem9", "FlyoutToolStripArrow"
                EndCap = 20
            Case "ToolStripMenuItem10", "FlyoutToolStripCircle"
                EndCap = 18
            Case "ToolStripMenuItem11", "FlyoutToolStripDiamond"
                EndCap = 19
            Case "ToolStripMenuItem12", "FlyoutToolStripFlat"
                EndCap = 0
            Case "ToolStripMenuItem13", "FlyoutToolStripRound"
                EndCap = 2
            Case "ToolStripMenuItem14", "FlyoutToolStripSquare"
                EndCap = 1
            Case "ToolStripMenuItem15", "FlyoutToolStripTriangle"
                EndCap = 3
        End Select
        ' An unmatched name leaves EndCap at 0. The code is stored on the current drawing's
        ' DrawScreen, and SetupLayersStyles is then run for that drawing.
        Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap = EndCap
        SetupLayersStyles(CurrentDrawingIndex)

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("ToolStripEndCapStartMenuItem_Click")
        Resume ExitSub

    End Sub
    ''' <summary>
    ''' Mirror of the start-cap handler: same codes and name pairs, written to LineEndCap and the
    ''' end-cap button image.
    ''' </summary>
    Private Sub StripEndCapEndMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem16.Click, ToolStripMenuItem17.Click, ToolStripMenuItem18.Click, ToolStripMenuItem19.Click, ToolStripMenuItem20.Click, ToolStripMenuItem21.Click, ToolStripMenuItem22.Click
        If onerrflag Then On Error GoTo ReportError

        PropertiesToolstripEndEndcap.Image = CType(sender, ToolStripMenuItem).Image
        Dim EndCap As Integer
        Select Case CType(sender, ToolStripMenuItem).Name
            Case "ToolStripMenuItem16", "FlyoutToolStripArrowEnd"
                EndCap = 20
            Case "ToolStripMenuItem17", "FlyoutToolStripCircleEnd"
                EndCap = 18
            Case "ToolStripMenuItem18", "FlyoutToolStripDiamondEnd"
                EndCap = 19
            Case "ToolStripMenuItem19", "FlyoutToolStripFlatEnd"
                EndCap = 0
            Case "ToolStripMenuItem20", "FlyoutToolStripRoundEnd"
                EndCap = 2
            Case "ToolStripMenuItem21", "FlyoutToolStripSquareEnd"
                EndCap = 1
            Case "ToolStripMenuItem22", "FlyoutToolStripTriangleEnd"
                EndCap = 3
        End Select
        Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap = EndCap
        SetupLayersStyles(CurrentDrawingIndex)

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("StripEndCapEndMenuItem_Click")
        Resume ExitSub

    End Sub

    Private Sub PopUpToolBar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PopUpToolBar.MouseDown
        If onerrflag Then On Error GoTo ReportError

        ' Right-click opens a help topic by number instead of starting a drag.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(1277)
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            PopupToolbarMouseState = 1
            ' e.Location is in the toolbar's client coordinates. It is paired with the panel
            ' location so MouseMove can turn cursor motion into panel motion.
            PopupToolbarMouseDown = e.Location
            PopupToolbarLocation = PopUpToolBar.Location
        End If

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("PopUpToolBar_MouseDown")
        Resume ExitSub

    End Sub
    Private Sub PopUpToolBar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PopUpToolBar.MouseMove
        If onerrflag Then On Error GoTo ReportError

        Dim dx As Integer
        Dim dy As Integer
        If PopupToolbarMouseState > 0 Then
            ' Because the panel moves with the cursor, each delta is measured from the press point
            ' inside the panel. Example: panel at (100,50), press at (10,5), next event at (13,9)
            ' gives dx 3 and dy 4, moving the panel to (103,54).
            dx = e.X - PopupToolbarMouseDown.X
            dy = e.Y - PopupToolbarMouseDown.Y
            PopUpToolBar.Location = New Point(PopupToolbarLocation.X + dx, PopupToolbarLocation.Y + dy)
            PopupToolbarLocation.X += dx
            PopupToolbarLocation.Y += dy
            ' The tab control is only repainted while the toolbar is near the top. Example:
            ' PictureBox1.Top 100 and TabControl1.Height 30 give a limit of 166.
            If PopUpToolBar.Top < PictureBox1.Top + 2.2 * TabControl1.Height Then
                TabControl1.Refresh()
            End If
        Else
            ' Hovering without a drag hides the EditObjectDGV controls.
            EditObjectDGV.HideControls()
        End If

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("PopUpToolBar_MouseMove")
        Resume ExitSub

    End Sub

    Private Sub PopUpToolBar_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PopUpToolBar.MouseUp
        If onerrflag Then On Error GoTo ReportError

        PopupToolbarMouseState = 0

        ' After a drop, CheckToolbarOnScreen is given the popup toolbar.
        CheckToolbarOnScreen(PopUpToolBar)

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("PopUpToolBar_MouseUp")
        Resume ExitSub

    End Sub
    ''' <summary>
    ''' Drag state for the terrain toolbar, used like the popup toolbar fields.
    ''' </summary>
    Private TerrainToolbarLocation As Point
    Private TerrainToolbarMouseDown As Point
    '0 = up, 1 = down
    Public TerrainToolbarMouseState As Integer
    Private Sub TerrainToolbar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TerrainToolbar.MouseDown
        If onerrflag Then On Error GoTo ReportError

        Dim iFrm As Object

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Right-click shows the terrain help topic and returns at once, before the drag fields
            ' are set.
            ShowTalrarelHelp(1182)
            Exit Sub
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            TerrainToolbarMouseState = 1
            TerrainToolbarMouseDown = e.Location
            TerrainToolbarLocation = TerrainToolbar.Location
            iFrm = True
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("TerrainToolbar_MouseDown")
        Resume ExitSub

    End Sub
    Private Sub TerrainToolbar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TerrainToolbar.MouseMove
        If onerrflag Then On Error GoTo ReportError

        Dim dx As Integer
        Dim dy As Integer
        If TerrainToolbarMouseState > 0 Then
            dx = e.X - TerrainToolbarMouseDown.X
            dy = e.Y - TerrainToolbarMouseDown.Y
            TerrainToolbar.Location = New Point(TerrainToolbarLocation.X + dx, TerrainToolbarLocation.Y + dy)
            TerrainToolbarLocation.X += dx
            TerrainToolbarLocation.Y += dy
            ' The canvas is invalidated on every step, so the area the toolbar leaves is redrawn.
            PictureBox1.Invalidate()
            ' The tab control is only repainted once the toolbar's top is within 2 pixels below
            ' the tab control's bottom, or above it.
            If TerrainToolbar.Top < TabControl1.Bottom + 2 Then TabControl1.Refresh()
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("TerrainToolbar_MouseMove")
        Resume ExitSub

    End Sub
    Private Sub TerrainToolbar_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles TerrainToolbar.MouseUp
        If onerrflag Then On Error GoTo ReportError

        TerrainToolbarMouseState = 0
        ' The terrain toolbar is checked with CheckToolbarOnPicture1, not the whole-screen check
        ' the other toolbars use.
        CheckToolbarOnPicture1(TerrainToolbar)


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("TerrainToolbar_MouseUp")
        Resume ExitSub

    End Sub

    Private Sub TextToolBarPn1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles TextToolBar.Paint
        If onerrflag Then On Error GoTo ReportError

        ' A 3-pixel black line is drawn along the bottom edge before the background fills.
        e.Graphics.DrawLine(New Pen(Color.Black, 3), 0, TextToolBar.ClientSize.Height - 1, TextToolBar.ClientSize.Width, TextToolBar.ClientSize.Height - 1)

        Dim rect As New Rectangle(0, 0, TextToolBar.Width, TextToolBar.Height)
        ' Gradient angle 0 runs left to right, from CrBackColorLight to white, over the whole
        ' panel. The top 20 pixels are then covered with the solid header color.
        Using b As New Drawing2D.LinearGradientBrush(rect, Talrarel.CrBackColorLight, Color.White, 0)
            Using header As New SolidBrush(Talrarel.CrToolBarHeader)
                e.Graphics.FillRectangle(b, rect)
                rect.Height = 20
                e.Graphics.FillRectangle(header, rect)
            End Using
        End Using

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("TextToolBar_Paint")
        Resume ExitSub

    End Sub
    Private Sub LayerPropertiesTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles LayerPropertiesTreeView.AfterLabelEdit

        If onerrflag Then On Error GoTo ReportError

        Dim workingLayer As Integer
        ' Label is Nothing when the edit is cancelled, and an empty label is ignored, so the layer
        ' keeps its name in both cases.
        If e.Label IsNot Nothing Then
            If e.Label.Length > 0 Then
                ' The node's position in the tree is turned into a LayerArray index with
                ' GetLayerFromDisplayIndex, since tree order need not match array order. SaveFlag
                ' marks the drawing as changed.
                workingLayer = GetLayerFromDisplayIndex(e.Node.Index, Drawings(CurrentDrawingIndex).LayerArray)
                Drawings(CurrentDrawingIndex).LayerArray(workingLayer).layername = e.Label.ToString
                Drawings(CurrentDrawingIndex).SaveFlag = True
            End If
        End If
        ' sender.name is late-bound, which Option Strict Off allows. The properties tree is only
        ' refreshed when the sender's name is LayerFlyoutTreeView.
        Select Case sender.name
            Case "LayerFlyoutTreeView"
                LayerPropertiesTreeView.Refresh()
        End Select

        DrawPropertiesButton()

ExitSub:
        Exit Sub
ReportError:
        ReportVBError("LayerPropertiesTreeView_AfterLabelEdit")
        Resume ExitSub

    End Sub
    ''' <summary>
    ''' These right-button handlers open help by topic number and return. Left clicks pass through
    ''' untouched.
    ''' </summary>
    Private Sub Button11_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Button11.MouseDown, Button12.MouseDown ' Home/ Save/SaveAs Menubutton
        If onerrflag Then On Error GoTo ReportError

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(1050)
            Exit Sub
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("Button11_MouseDown")
        Resume ExitSub

    End Sub
    Private Sub Button2_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Button2.MouseDown 'Create Button
        If onerrflag Then On Error GoTo ReportError

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(1050)
            Exit Sub
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("Button2_MouseDown")
        Resume ExitSub

    End Sub
    Private Sub Button8_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Button2.MouseDown, Button8.MouseDown ' stations/station zero
        If onerrflag Then On Error GoTo ReportError

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(1060)
            Exit Sub
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("Button8_MouseDown")
        Resume ExitSub

    End Sub
    Private Sub Button10_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Button5.MouseDown, Button10.MouseDown 'Zoom Feet Button
        If onerrflag Then On Error GoTo ReportError

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(1054)
            Exit Sub
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("Button10_MouseDown")
        Resume ExitSub

    End Sub

    Private Sub Button9_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Button7.MouseDown, Button9.MouseDown 'Zoom Station Button
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(1051)
            Exit Sub
        End If

    End Sub
    Private Sub Speed_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Speed.MouseDown, Speed2.MouseDown ' speed
        If onerrflag Then On Error GoTo ReportError

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(1059)
            Exit Sub
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("Speed_MouseDown")
        Resume ExitSub

    End Sub
    Private Sub EditObjectDGV_MouseEnter(sender As Object, e As EventArgs) Handles EditObjectDGV.MouseEnter
        If onerrflag Then On Error GoTo ReportError

        If onerrflag Then On Error GoTo ReportError

        ' Same foreground-window check as the canvas and tree, so the grid only takes focus while
        ' this form is active.
        Dim activeWindow As IntPtr = GetForegroundWindow()

        If Me.Handle = activeWindow Then
            If Not EditObjectDGV.Focused Then
                EditObjectDGV.Focus()
            End If
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("EditObjectDGV_MouseEnter")
        Resume ExitSub

    End Sub
    Private Sub DrawingToolBar_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DrawingToolBar.MouseDown
        If onerrflag Then On Error GoTo ReportError

        ' Right-click opens help. A left press starts a drag in the same way as the popup toolbar.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(925)
        ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
            DrawingToolbarMouseState = 1
            DrawingToolbarMouseDown = e.Location
            DrawingToolbarLocation = DrawingToolBar.Location
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("DrawingToolBarPn1_MouseDown")
        Resume ExitSub

    End Sub

    Private Sub DrawingToolBar_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DrawingToolBar.MouseMove
        If onerrflag Then On Error GoTo ReportError

        Dim dx As Integer
        Dim dy As Integer

        If DrawingToolbarMouseState > 0 Then
            dx = e.X - DrawingToolbarMouseDown.X
            dy = e.Y - DrawingToolbarMouseDown.Y
            DrawingToolBar.Location = New Point(DrawingToolbarLocation.X + dx, DrawingToolbarLocation.Y + dy)

            DrawingToolbarLocation.X += dx
            DrawingToolbarLocation.Y += dy
            ' Unlike the popup toolbar, this limit uses the drawing toolbar's own height.
            If DrawingToolBar.Top < PictureBox1.Top + 2.2 * DrawingToolBar.Height Then
                TabControl1.Refresh()
            End If
        End If


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("DrawingToolBar_MouseMove")
        Resume ExitSub

    End Sub
    ''' <summary>
    ''' Clears the saved floating position in Talrarel and docks the toolbar at x = cBorder, one
    ''' pixel below Panel1 inside SplitContainer2. DrawingToolBar_MouseUp calls it when a drop lands
    ''' near the top-left.
    ''' </summary>
    Private Sub DrawingToolbarHome()
        Talrarel.DTBpaneltype = 0
        Talrarel.DrawingToolBarX = 0
        Talrarel.DrawingToolBarY = 0
        DrawingToolBar.Location = New Point(cBorder, SplitContainer2.Top + Panel1.Bottom + 1)

    End Sub
    Private Sub DrawingToolBar_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles DrawingToolBar.MouseUp
        If onerrflag Then On Error GoTo ReportError

        DrawingToolbarMouseState = 0
        ' A drop within 20 px of the left edge and above the docked row snaps the toolbar home and
        ' hides Button13. Any other drop leaves it floating, shows Button13 and saves its position
        ' in Talrarel.
        If DrawingToolBar.Location.X < 20 And DrawingToolBar.Location.Y < SplitContainer2.Top + Panel1.Bottom + 1 Then
            Button13.Visible = False
            DrawingToolbarHome()
        Else
            Button13.Visible = True
            CheckToolbarOnScreen(DrawingToolBar)
            Talrarel.DrawingToolBarX = DrawingToolBar.Location.X
            Talrarel.DrawingToolBarY = DrawingToolBar.Location.Y
        End If


        ' The form layout is recalculated after either outcome, since docking or floating changes
        ' the space the other panels can use.
        FormMainResize(False)


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("DrawingToolBarPn1_MouseUp")
        Resume ExitSub

    End Sub
    Private Sub DrawingToolBar_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles DrawingToolBar.Paint
        If onerrflag Then On Error GoTo ReportError

        Dim rect As Rectangle
        rect = DrawingToolBar.ClientRectangle
        ' Only a strip as tall as Button13 at the top of the toolbar is filled with the dark
        ' background color, which forms its drag bar.
        rect.Height = Button13.Height
        e.Graphics.FillRectangle(New SolidBrush(Talrarel.CrBackColorDark), rect)


ExitSub:
        Exit Sub
ReportError:
        ReportVBError("DrawingToolBar_CADedit_Paint2")
        Resume ExitSub

    End Sub

End Class
