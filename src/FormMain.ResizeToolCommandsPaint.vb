' Lays out the main window whenever it resizes and then redraws the current drawing, turns toolbar
' button indexes into file, print, zoom, help and clipboard actions, and paints and routes mouse
' input for the main picture box. FormMainResize sizes the controls in a fixed order, from the top
' strips down to the side pictures and floating toolbars, and only then redraws. ToolBarCommands
' and the paste path share the ClipboardObject record and the Talrarel.ClipboardChanged flag to
' choose between copying objects inside the program and taking text or bitmaps from the system
' clipboard. PaintAll stacks overlays onto a cached background bitmap for whichever view is
' painted. Option Strict Off lets the handlers read sender.ModifierKeys through late binding.
Option Strict Off
Option Explicit On

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form
    Private ip As Single
    Private jc As Boolean
    Friend WithEvents PictureBoxSideLeft As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBoxSideRight As System.Windows.Forms.PictureBox
    Friend WithEvents ToolBarSideLeft As System.Windows.Forms.ToolBar
    Friend WithEvents ToolBarSideRight As System.Windows.Forms.ToolBar
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents DrawingToolBar As System.Windows.Forms.Panel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents ToolStripZoom As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripGrid As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripCoordinates As System.Windows.Forms.ToolStrip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStripFile As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripDimensions As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabels As System.Windows.Forms.ToolStrip
    ''' <summary>
    ''' Places the controls in dependency order, because each step reads sizes set by the steps
    ''' before it: caption button, menu, SplitContainer2, toolstrips, main picture and scrollbars,
    ''' the two side pictures, plane labels, drawing toolbar, tabs and symbols toolbar. It then
    ''' clears CancelDrawingScreen and redraws; drawthedrawing forces the redraw, and otherwise a
    ''' drawing is redrawn only when it has fewer than 20000 object slots.
    ''' </summary>
    Public Sub FormMainResize(ByVal drawthedrawing As Boolean)
        Dim topy As Integer
        Dim row1y, heightx As Integer
        Dim th, tw, maxx2y, toolx2, maxwidth As Integer
        Dim vol, ib1stuff As Integer
        Dim nmid As Integer

        ' With onerrflag set, a failing step is skipped and the layout goes on with the rest of
        ' the controls.
        If onerrflag Then On Error Resume Next

        If Not started Then Exit Sub

        If WindowState = FormWindowState.Minimized Then Exit Sub
        If cancelForm1Resize Then Exit Sub
        ' jc is set True just below and reset only at the very end, so a resize raised while this
        ' layout runs returns here at once instead of nesting.
        If jc Then Exit Sub

        ' Keeps the form at least 300 pixels tall before any sizes are derived from it.
        If Height < 300 Then Height = 300
        ' Stays True for the whole layout and is cleared just before the final redraw.
        CancelDrawingScreen = True
        jc = True

        With CloseBBar
            ' Pins CloseBBar to the top right corner; with ClientSize.Width 1000, width 60 and
            ' cBorder 4, x = 1000 - 64 = 936.
            .Location = New Point(ClientSize.Width - (CloseBBar.Width + cBorder), 1)
        End With
        MenuStrip1.Location = New Point(150, cBorder)

        row1y = MenuStrip1.Height + 1
        ' Only the DrawWindowMax 1 case keeps this value, where it becomes the right side
        ' picture's height; the other cases overwrite it.
        ib1stuff = row1y + ToolStripFile.Height + 1
        ' SplitContainer2 fills the client area below the caption and inside the border; for a
        ' 1000x700 client, cBorder 4 and cCaption 30, it gets Top 31, Left 4, Width 992 and Height
        ' 664.
        SplitContainer2.Top = cCaption + 1
        SplitContainer2.Left = cBorder
        SplitContainer2.Width = ClientSize.Width - 2 * cBorder
        SplitContainer2.Height = ClientSize.Height - (cCaption + cBorder + 2)

        Panel5.Height = ToolStripDimensions.Height


        ' The file, zoom, grid and labels strips run left to right at y = 1, each starting at the
        ' previous one's Right, with 5 pixels between them except 10 before the grid strip.
        vol = 5
        ToolStripFile.Location = New Point(4, 1)
        ToolStripZoom.Location = New Point(ToolStripFile.Right + vol, 1)
        ToolStripGrid.Location = New Point(ToolStripZoom.Right + 10, 1)
        ToolStripLabels.Location = New Point(ToolStripGrid.Right + vol, 1)

        Panel1.Height = ToolStripFile.Bottom - 1

        ToolStripDimensions.Location = New Point(3, 0)
        ToolStripCoordinates.Location = New Point(ToolStripDimensions.Right + 1, 0)
        ' Overrides the earlier Panel5 height, leaving two pixels more than the dimensions strip
        ' now that it sits at y = 0.
        Panel5.Height = ToolStripDimensions.Height + 2


        nmid = 0
        ' DrawWindowMax 2 leaves this full client height unchanged, and it then becomes the left
        ' side picture's height.
        heightx = ClientSize.Height - nmid
        topy = 0
        ' In single view PanelTop takes all of PanelMain's height; in multiview each splitter is
        ' pulled back so at least 20 pixels remain, and the reduced size is written back to
        ' Talrarel.
        If globals.Talrarel.Multiview = False Then
            PanelTop.Height = PanelMain.Height
        Else
            If SplitterHorz.Top > PanelMain.Height - 20 Then
                PanelTop.Height = PanelMain.Height - 20
                Talrarel.PanelTopHeight = PanelTop.Height
            End If
            If SplitterVert.Left > PanelMain.Width - 20 Then
                PanelLeft.Width = PanelMain.Width - 20
                globals.Talrarel.PanelLeftWidth = PanelLeft.Width
            End If
        End If

        If started Then
            ' Restores SplitContainer1's splitter from globals.Talrarel.Reserved16 on every
            ' resize.
            SplitContainer1.SplitterDistance = globals.Talrarel.Reserved16
        End If

        TabControl1.Top = 0
        TabControl1.Height = 25
        ' th and tw start at 0 on each call and take a scrollbar's size only while it is visible,
        ' so a hidden scrollbar gives its space to the picture.
        If (HScroll1.Visible = True) Then th = HScroll1.Height
        If (VScroll1.Visible = True) Then tw = VScroll1.Width
        PictureBox1.Left = 0
        PictureBox1.Top = TabControl1.Top + TabControl1.Height
        PictureBox1.Width = PanelTop.ClientSize.Width - tw
        ' PictureBox1 sits under the 25 pixel tab strip; with PanelTop's client area 800x500 and
        ' both scrollbars 17, it is 783 wide and 500 - 42 = 458 high.
        PictureBox1.Height = PanelTop.ClientSize.Height - (0 + th + TabControl1.Top + TabControl1.Height)
        HScroll1.Top = PictureBox1.Top + PictureBox1.Height
        HScroll1.Left = PictureBox1.Left
        HScroll1.Width = PictureBox1.Width
        VScroll1.Top = PictureBox1.Top
        VScroll1.Height = PictureBox1.Height
        ' Using PictureBox1.Width as the left edge works only because the picture's Left is 0.
        VScroll1.Left = PictureBox1.Width

        ' This default counts only when DrawWindowMax is 2, because the other cases overwrite
        ' maxwidth; it drops to the splitter distance when SplitContainer2's second panel is
        ' narrower than 50.
        maxwidth = 2 + MenuStrip1.Width + ToolStripGrid.Width + ToolStripZoom.Width + ToolStripLabels.Width
        If SplitContainer2.Panel2.Width < 50 Then
            maxwidth = SplitContainer2.SplitterDistance
        End If

        ' Case 1 sizes only the left picture from PanelLeft, leaving maxx2y at 0 and ib1stuff from
        ' the strip heights. Case 2 sizes only the right picture to fill PanelMain. Any other
        ' value sizes both, giving them the same height below PanelTop. Every computed size is
        ' floored at 10.
        Select Case DrawWindowMax
            Case 1
                heightx = PanelLeft.ClientSize.Height - HScrollBar1.Height
                If heightx < 10 Then heightx = 10
                maxwidth = PanelLeft.ClientSize.Width - VScrollBar1.Width
                If maxwidth < 10 Then maxwidth = 10
            Case 2
                maxx2y = PanelMain.ClientSize.Width - VScrollBar2.Width
                If maxx2y < 10 Then maxx2y = 10
                ib1stuff = PanelMain.ClientSize.Height - HScrollBar2.Height
                If ib1stuff < 10 Then ib1stuff = 10
            Case Else
                maxx2y = PanelRight.ClientSize.Width - (VScrollBar2.Width + 5)
                If maxx2y < 10 Then maxx2y = 10
                ' Example: PanelMain client height 700, PanelTop 400, HScrollBar1 17 and
                ' SplitterHorz 3 give 280, and the next lines give the right picture that same
                ' height through ib1stuff.
                heightx = PanelMain.ClientSize.Height - (PanelTop.Height + HScrollBar1.Height + SplitterHorz.Height)
                If heightx < 10 Then heightx = 10
                ib1stuff = heightx
                maxwidth = PanelLeft.ClientSize.Width - VScrollBar1.Width
                If maxwidth < 10 Then maxwidth = 10
        End Select

        PictureBoxSideLeft.Left = 0
        PictureBoxSideLeft.Top = 0
        PictureBoxSideLeft.Width = maxwidth
        PictureBoxSideLeft.Height = heightx
        HScrollBar1.Top = PictureBoxSideLeft.Top + PictureBoxSideLeft.Height
        HScrollBar1.Left = PictureBoxSideLeft.Left
        HScrollBar1.Width = PictureBoxSideLeft.Width
        VScrollBar1.Top = PictureBoxSideLeft.Top
        VScrollBar1.Height = PictureBoxSideLeft.Height
        ' Each side picture is anchored at 0,0, with its scrollbars along its bottom and right
        ' edges, the same way as the main picture.
        VScrollBar1.Left = PictureBoxSideLeft.Left + PictureBoxSideLeft.Width

        PictureBoxSideRight.Left = 0
        PictureBoxSideRight.Top = 0
        PictureBoxSideRight.Width = maxx2y
        PictureBoxSideRight.Height = ib1stuff
        HScrollBar2.Top = PictureBoxSideRight.Top + PictureBoxSideRight.Height
        HScrollBar2.Left = PictureBoxSideRight.Left
        HScrollBar2.Width = PictureBoxSideRight.Width
        VScrollBar2.Top = PictureBoxSideRight.Top
        VScrollBar2.Height = PictureBoxSideRight.Height

        VScrollBar2.Left = PictureBoxSideRight.Left + PictureBoxSideRight.Width

        ToolBarSideLeft.Top = PictureBoxSideLeft.Top
        ' Aligns the side toolbar with the picture's right edge, 2 pixels in; a 300 wide picture
        ' with a 40 wide toolbar gives Left 258.
        ToolBarSideLeft.Left = PictureBoxSideLeft.Left + PictureBoxSideLeft.Width - (ToolBarSideLeft.Width + 2)

        ToolBarSideRight.Top = PictureBoxSideRight.Top
        ToolBarSideRight.Left = PictureBoxSideRight.Left + PictureBoxSideRight.Width - (ToolBarSideRight.Width + 2)

        If Talrarel.DrawingManagerVisible = True Then
            DrawingTabsResize()
        End If

        ' Each plane label sits in its horizontal scrollbar's row, just past the scrollbar's right
        ' end.
        LabelXYPlane.Top = HScroll1.Top
        LabelXYPlane.Left = HScroll1.Left + HScroll1.Width
        LabelXZPlane.Top = HScrollBar1.Top
        LabelXZPlane.Left = HScrollBar1.Left + HScrollBar1.Width
        LabelYZPlane.Top = HScrollBar2.Top
        LabelYZPlane.Left = HScrollBar2.Left + HScrollBar2.Width
        DrawDrawingToolbar()

        ' A saved position of (0,0) means the toolbar is homed and the tab control starts just to
        ' its right. Any other position keeps it floating: it is clamped back inside PanelMain,
        ' the clamped value is stored in Talrarel, and the tabs start at 0.
        If globals.Talrarel.DrawingToolBarX = 0 And globals.Talrarel.DrawingToolBarY = 0 Then
            DrawingToolbarHome()
            toolx2 = DrawingToolBar.Width + 2
        Else
            'keep the drawing toolbar on the screen in case the size of the form is reduced
            If globals.Talrarel.DrawingToolBarX > PanelMain.Width - (DrawingToolBar.Width + VScroll1.Width) Then globals.Talrarel.DrawingToolBarX = PanelMain.Width - (DrawingToolBar.Width + VScroll1.Width)
            ' The Y limit allows 50 pixels past PanelMain's height; with PanelMain 600, toolbar
            ' 200 and HScroll1 17, Y is capped at 433.
            If globals.Talrarel.DrawingToolBarY > 50 + PanelMain.Height - (DrawingToolBar.Height + HScroll1.Height) Then globals.Talrarel.DrawingToolBarY = 50 + PanelMain.Height - (DrawingToolBar.Height + HScroll1.Height)

            DrawingToolBar.Location = New Point(globals.Talrarel.DrawingToolBarX, globals.Talrarel.DrawingToolBarY)
            toolx2 = 0
        End If
        ' The tabs run from toolx2 to the splitter distance, and Button4 is placed at their right
        ' end and brought to the front above any control that overlaps it.
        TabControl1.Width = SplitContainer2.SplitterDistance - toolx2
        TabControl1.Left = toolx2
        Button4.Top = TabControl1.Top
        Button4.Left = TabControl1.Right
        Button4.BringToFront()

        Panel1.Refresh()
        Panel5.Refresh()

        If SymbolsToolbar.Visible Then
            ' The symbols toolbar starts 10 pixels right of a homed drawing toolbar, or 10 pixels
            ' from the left when that toolbar floats.
            If globals.Talrarel.DrawingToolBarX = 0 And globals.Talrarel.DrawingToolBarY = 0 Then
                nmid = DrawingToolBar.Width + 10
            Else
                nmid = 10
            End If
            SymbolsToolbar.Left = nmid
            SymbolsToolbar.Top = 2 + TabControl1.Height
            ' Sized from the radius and the grid; radius 10, 2 rows and 5 cols give height 4 + 40
            ' = 44 and width 54 + 44 + 100 = 198.
            SymbolsToolbar.Height = 4 + 2 * globals.Talrarel.SymbolsToolBarRadius * globals.Talrarel.SymbolsToolBarRows
            SymbolsToolbar.Width = 54 + SymbolsToolbar.Height + 2 * globals.Talrarel.SymbolsToolBarRadius * globals.Talrarel.SymbolsToolBarcols
            PictureBox2.Invalidate() 'redraw the symbols 
        End If

        If PictureBox4.Visible = True Then
            ' Lines PictureBox4's right edge up with the splitter distance, at a fixed y of 200.
            PictureBox4.Left = SplitContainer2.SplitterDistance - PictureBox4.Width
            PictureBox4.Top = 200
        End If

        ' Runs whether or not DrawingManagerVisible is set, so with the manager visible the tabs
        ' are resized twice in each layout.
        DrawingTabsResize()


        CancelDrawingScreen = False
        If drawthedrawing = True Then
            DrawDrawing(CurrentDrawingIndex)
        Else
            ' Length counts array slots, not only used objects, so this size limit is measured on
            ' the array itself.
            If Drawings(CurrentDrawingIndex).ObjectArray.Length < 20000 Then
                DrawDrawing(CurrentDrawingIndex)
            End If
        End If
        ' The backgrounds are saved after the drawing is made, and jc is cleared last so that the
        ' next resize can run.
        SaveBackgrounds()
        Invalidate()
        jc = False
    End Sub

    ''' <summary>
    ''' Runs the action for a toolbar button index. Timer1 is paused during the command and turned
    ''' back on only if it was running before. SetupEditMenu runs after every index, including 9 and
    ''' any unlisted one, which do nothing else.
    ''' </summary>
    Private Sub ToolBarCommands(ByVal index As Integer)
        Dim timerflag As Boolean
        Dim vol, ib1stuff As Integer
        Dim XTempObject As ObjectType

        If onerrflag Then On Error Resume Next

        If Timer1.Enabled = True Then
            Timer1.Enabled = False
            timerflag = True
        End If

        Select Case index

            Case 0
                DrawingOpen(0, "")
                PictureBox1.Focus()

            Case 1
                DrawingSave(CurrentDrawingIndex)

            Case 2
                PrintActivate()

            Case 3
                ' Starting a fence zoom ends pan mode (ZoomType 2) by unchecking its button, then
                ' restarts the zoom steps as ZoomType 1.
                If ZoomType = 2 Then
                    ZoomPanToolStripButton.Checked = False
                End If
                ZoomCommandStep = 0
                ZoomType = 1
                CommandZoomInFence(False)

            Case 4
                SetZoomWindow(0, 3, False)

            Case 5
                SetZoomWindow(0, 4, False)

            Case 6
                SetZoomWindow(0, 1, False)

            Case 7
                SetZoomWindow(0, 2, False)

            Case 8
                DrawDrawing(CurrentDrawingIndex)

            Case 9

            Case 10
                DrawingOpen(0, "Un-Titled")


            Case 11 'copy selected object to clipboard
                ' Copies only while the main picture has focus. The clipboard is first set to a
                ' plain 0, so an object whose kc is neither 5 (its text) nor 8 (its bmp) leaves
                ' only that value on the system clipboard.
                If PictureBox1.Focused Then
                    System.Windows.Forms.Clipboard.SetDataObject(0)
                    vol = (Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc)
                    Select Case vol
                        Case 5
                            System.Windows.Forms.Clipboard.SetDataObject(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).text)
                        Case 8
                            System.Windows.Forms.Clipboard.SetDataObject(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bmp)
                    End Select
                    System.Windows.Forms.Application.DoEvents()
                    ' Clearing ClipboardChanged and recording the drawing, row, type and object
                    ' makes the next paste take the in-program path below.
                    Talrarel.ClipboardChanged = False 'from cutting and pasting text between applications
                    ClipboardObject.DrawingIndex = CurrentDrawingIndex
                    ClipboardObject.ObjectNumber = DragObjectRow
                    Talrarel.ClipboardChanged = False 'from cutting and pasting text between applications
                    ClipboardObject.ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc
                    ClipboardObject.ChangeProperties = False
                    ClipboardObject.ClipObject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                End If

            Case 12 'paste

                If PictureBox1.Focused Then
                    Dim iData As System.Windows.Forms.IDataObject = System.Windows.Forms.Clipboard.GetDataObject()
                    Dim bitm As System.Drawing.Bitmap
                    Dim TempText As String
                    Dim DropXY As Single
                    Dim DropXZ As Single
                    Dim DropYZ As Single
                    Dim SingleAsp As Single

                    ' The system clipboard is used when Talrarel.ClipboardChanged is set or when
                    ' nothing has been copied here (ObjectNumber 0). A bitmap is checked for
                    ' before text.
                    If Talrarel.ClipboardChanged Or ClipboardObject.ObjectNumber = 0 Then
                        If iData.GetDataPresent(GetType(System.Drawing.Bitmap)) Then
                            bitm = CType(iData.GetData(GetType(System.Drawing.Bitmap)), System.Drawing.Bitmap)
                            InsertPicture(CurrentDrawingIndex, bitm, ip, ib1stuff, 8, 0, 0)
                        Else
                            If System.Windows.Forms.Clipboard.GetDataObject().GetDataPresent(System.Windows.Forms.DataFormats.Text) = True Then
                                XTempObject.kc = 5
                                XTempObject.text = System.Windows.Forms.Clipboard.GetDataObject().GetData(System.Windows.Forms.DataFormats.Text).ToString
                                ' Puts the text at the centre of the view; CornerX 100 and CRScale
                                ' 50 give x = 125, and a 800 wide, 400 high client gives SingleAsp
                                ' 0.5, so with CornerY 20, y = 20 + 50 * 0.5 / 2 = 32.5.
                                XTempObject.x1 = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2
                                SingleAsp = CSng((PictureBox1.ClientSize.Height / PictureBox1.ClientSize.Width))
                                XTempObject.y1 = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + Drawings(CurrentDrawingIndex).DrawScreen.CRScale * SingleAsp / 2

                                ' With RTF present, the font name is read from the first character
                                ' through a temporary RichTextBox that Using disposes; otherwise
                                ' the drawing's own font is used.
                                If System.Windows.Forms.Clipboard.ContainsText(System.Windows.Forms.TextDataFormat.Rtf) Then
                                    Dim rtfText As String = CStr(System.Windows.Forms.Clipboard.GetData(System.Windows.Forms.DataFormats.Rtf))
                                    Using rtb As New System.Windows.Forms.RichTextBox
                                        rtb.Rtf = rtfText
                                        rtb.Select(0, 1)
                                        XTempObject.FontName = rtb.SelectionFont.Name
                                    End Using
                                Else
                                    XTempObject.FontName = Drawings(CurrentDrawingIndex).DrawScreen.FontName
                                End If

                                XTempObject.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.TextHeight
                                XTempObject.FontBold = False
                                XTempObject.FontItalic = False
                                ' After saving the object, the drawing is refreshed and flagged as
                                ' unsaved and as needing its tree view rebuilt.
                                SaveObject(XTempObject, 0, 0, True, "Insert Text", True, CurrentDrawingIndex)
                                TotalRefresh()
                                Drawings(CurrentDrawingIndex).SaveFlag = True
                                Drawings(CurrentDrawingIndex).TreeViewChanged = True
                            End If
                        End If

                    Else 'not cuttting and pasting from a different application or first time
                        ' Works out the same view centre as the text paste, with DropXZ taken from
                        ' CornerY.
                        DropXY = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2
                        SingleAsp = CSng((PictureBox1.ClientSize.Height / PictureBox1.ClientSize.Width))
                        DropXZ = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + Drawings(CurrentDrawingIndex).DrawScreen.CRScale * SingleAsp / 2

                        Talrarel.ClipboardChanged = False

                        ' When the copied row is 1, the stored ClipObject is written back into row
                        ' 1 of its source drawing before DropNewObject is called with that drawing
                        ' and row.
                        If ClipboardObject.ObjectNumber = 1 Then 'some object
                            Drawings(ClipboardObject.DrawingIndex).ObjectArray(1) = ClipboardObject.ClipObject
                        End If

                        DropNewObject(CurrentDrawingIndex, ClipboardObject.DrawingIndex, ClipboardObject.ObjectNumber, DropXY, DropXZ, False, 0, True, True)
                    End If

                End If


            Case 13
                System.Windows.Forms.Help.ShowHelp(StartUp, HelpFilePath, System.Windows.Forms.HelpNavigator.Topic)

            Case 14
                ' Pressing the button a second time toggles pan off: ZoomType returns to 0 and the
                ' cursor is reset.
                If ZoomType = 2 Then
                    ZoomType = 0
                    ZoomCommandStep = 0
                    SetupCursor()
                Else
                    ZoomType = 2
                    CommandZoomPan(False)
                End If

            Case 15 'copy
                ' Unlike index 11, this copies without checking focus, without clearing the
                ' clipboard first and without updating ClipboardObject.
                vol = (Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc)
                Select Case vol
                    Case 5
                        System.Windows.Forms.Clipboard.SetDataObject(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).text)
                    Case 8
                        System.Windows.Forms.Clipboard.SetDataObject(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).bmp)
                End Select
        End Select
        SetupEditMenu()

        If timerflag Then
            Timer1.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Acts only when MasterRow is 1. The object under the cursor comes from FindObject; unless the
    ''' mouse key code is 3, its figure replaces it with type 6. Type 5 opens the text toolbar group
    ''' and type 6 opens the terrain toolbar when FontSize is positive, for DragObjectRow in both
    ''' cases. Math.Abs gives negative types the same handling.
    ''' </summary>
    Private Sub PictureBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.DoubleClick

        If onerrflag Then On Error Resume Next
        If MasterRow <> 1 Then Exit Sub
        NoFindRow = 0
        FindObject(13, 9, exitflag)
        If exitflag = True Then Exit Sub
        ' ModifierKeys is read through late binding on sender; it reports the modifier keys held
        ' at that moment, not at the time of the click.
        Dim mouseKey As Integer = GetMouseKey(sender.ModifierKeys)
        If mouseKey <> 3 Then
            GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, DragFigure)
            If DragFigure > 0 Then
                FoundObjectType = 6
                FoundObjectRow = DragFigure
            End If
        End If
        Select Case Math.Abs(FoundObjectType)
            Case 5
                ShowEditTextToolbarGroup(DragObjectRow, 1)
            Case 6
                If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize > 0 Then
                    DrawTerrainToolbar()
                End If
            Case Else
                Exit Sub
        End Select
    End Sub

    Private Sub PictureBox1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PictureBox1.DragOver
        If onerrflag Then On Error Resume Next
        ' Only a copied row above 9 makes the picture accept a drop; otherwise the effect keeps
        ' its default of none.
        If ClipboardObject.ObjectNumber > 9 Then
            e.Effect = DragDropEffects.All
        End If

    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        If onerrflag Then On Error Resume Next

        ' The main picture always paints view 0.
        PaintAll(0, e.Graphics)
    End Sub

    ''' <summary>
    ''' Paints only when CurrentDrawingIndex is positive. axistype 1 and 2 take the left and right
    ''' buffers and any other value the main one. With RunRail set, only the main view gets the
    ''' train and no highlights are drawn. Otherwise the tracer is drawn under the highlight while
    ''' MouseMoveFlag is 0 and over it while the mouse moves.
    ''' </summary>
    Private Sub PaintAll(ByVal axistype As Integer, ByVal g As Graphics)
        If onerrflag Then On Error Resume Next
        If CurrentDrawingIndex > 0 Then
            Select Case axistype
                Case 1
                    CopyDrawingBackground(g, sideleft_BufferBitmap)
                Case 2
                    CopyDrawingBackground(g, sideright_BufferBitmap)
                Case Else
                    CopyDrawingBackground(g, m_BufferBitmap)
            End Select

            If globals.Talrarel.RunRail = True Then
                If axistype = 0 Then
                    DrawTrain(g)
                End If
            Else
                If AutoFindHighlightObject > 0 Then
                    ' The auto-find highlight is skipped when it is the same object as
                    ' HighlightObject, because that object is drawn with the regular highlight
                    ' below.
                    If AutoFindHighlightObject <> HighlightObject Then
                        DrawHighlightFast(2, axistype, g, AutoFindHighlightObject, 0)
                        If AutoFindEndPointHighlight = 1 Then
                            DrawEndpointHighlight2(g, AutoFindEndpoint.X, AutoFindEndpoint.Y, AutoFindEndpoint.Z)
                        End If
                    End If
                End If
                If MouseMoveFlag = 0 Then
                    If ToolSetup.TracerType > 0 Then
                        DrawTracer(axistype, ToolSetup.TracerType, g)
                    End If
                End If
                If HighlightObject > 0 Or FigureCreateObjectRow > 0 Then
                    DrawHighlightObject(axistype, g)
                End If
                If MouseMoveFlag > 0 Then
                    If ToolSetup.TracerType > 0 Then
                        DrawTracer(axistype, ToolSetup.TracerType, g)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        If onerrflag Then On Error Resume Next

        ' Passes the click position, the button and the current modifier keys to MouseMaster,
        ' which does the mouse-down handling.
        MouseMaster(0, 0, e.X, e.Y, 0, e.Button, sender.ModifierKeys, True)

    End Sub

End Class
