' Handles the main form's toolbar, menu, keyboard, scrollbar and speed-slider events, mostly by
' handing the work to shared drawing routines. The three label buttons shown here call
' UpdateLabels, which copies the button's state into the current drawing's DrawScreen flags. When
' a label kind is switched on, it paints that kind of label over every object on a visible layer,
' in the main view and, with Multiview on, the two side views, and then saves the backgrounds;
' when it is switched off, it redraws the drawing instead. Most handlers begin with "If onerrflag
' Then On Error Resume Next", so while that flag is set a runtime error moves on to the next
' statement. The handlers share form-level state: started, CurrentDrawingIndex, Drawings, the
' Talrarel settings and the static blocker flags.
Option Strict Off
Option Explicit On

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ObjectNumbersToolStripButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' UpdateLabels reads this button's Checked state for label type 1, the figure labels.
    ''' </summary>
    Friend WithEvents FigueNumbersToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents RadiusToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents EndPointsToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ElevationsToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents AutoAlignToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents LabelsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
#End Region

    ''' <summary>
    ''' Radius labels are label type 2 in UpdateLabels.
    ''' </summary>
    Private Sub RadiusToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadiusToolStripButton.Click
        If onerrflag Then On Error Resume Next
        UpdateLabels(2)
    End Sub

    ''' <summary>
    ''' Endpoint labels are label type 3 in UpdateLabels.
    ''' </summary>
    Private Sub EndPointsToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EndPointsToolStripButton.Click
        If onerrflag Then On Error Resume Next
        UpdateLabels(3)
    End Sub

    ''' <summary>
    ''' Elevation and text labels are label type 4 in UpdateLabels.
    ''' </summary>
    Private Sub ElevationsToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElevationsToolStripButton.Click
        If onerrflag Then On Error Resume Next
        UpdateLabels(4)
    End Sub

    ''' <summary>
    ''' LabelType 0 to 4 picks the objects, figures, radius, endpoints or elevations button. Any
    ''' other value leaves LabelState False, so the call takes the redraw branch at the end.
    ''' </summary>
    Private Sub UpdateLabels(ByVal LabelType As Integer)
        Dim LabelState As Boolean
        Dim LabelColor As Integer
        Dim k As Integer
        Dim Temp As Boolean
        Dim FirstObject As Integer
        Dim LayerVisible As Integer

        If onerrflag Then On Error Resume Next

        ' Until the form reports started, Drawings and CurrentDrawingIndex may not be set up yet,
        ' so nothing is touched.
        If started = False Then Exit Sub
        If cancellabelsdraw = True Then Exit Sub 'to prevent tree view focus while loading

        ' Moving focus back to the main picture box matters later, because KeyHandler only accepts
        ' Delete while PictureBox1 contains the focus.
        PictureBox1.Focus()

        ' The checked state is stored in the drawing's DrawScreen so that later redraws of this
        ' drawing keep the label setting. LabelState becomes True only when the button has just
        ' been switched on.
        Select Case LabelType
            Case 0 'objects
                Drawings(CurrentDrawingIndex).DrawScreen.ObjectLabels = ObjectNumbersToolStripButton.Checked
                If ObjectNumbersToolStripButton.Checked = True Then LabelState = True
            Case 1 'figures
                Drawings(CurrentDrawingIndex).DrawScreen.FigureLabels = FigueNumbersToolStripButton.Checked
                If FigueNumbersToolStripButton.Checked = True Then LabelState = True
            Case 2 'radius
                Drawings(CurrentDrawingIndex).DrawScreen.RadiusLabels = RadiusToolStripButton.Checked
                If RadiusToolStripButton.Checked = True Then LabelState = True
            Case 3 'endpoints
                Drawings(CurrentDrawingIndex).DrawScreen.Endpoints = EndPointsToolStripButton.Checked
                If EndPointsToolStripButton.Checked = True Then LabelState = True
            Case 4 'elevations/text
                Drawings(CurrentDrawingIndex).DrawScreen.ElevationLabels = ElevationsToolStripButton.Checked
                If ElevationsToolStripButton.Checked = True Then LabelState = True
        End Select

        ' Only types 1, 3 and 4 get a color here, and types 1 and 4 are set to the same value
        ' again inside the loop. Type 3 keeps ObjectHighlightColor for every object. Types 0 and 2
        ' stay at 0 until the loop gives them the object's layer color.
        If LabelState = True Then

            Select Case LabelType
                Case 1 'highlight
                    LabelColor = Talrarel.FigureHighlightColor
                Case 3 'highlight
                    LabelColor = Talrarel.ObjectHighlightColor
                Case 4 'Grid/Title Text
                    LabelColor = Talrarel.GridTextColor
            End Select

            ' The buffer graphics are scaled to the view's corner and scale before any label is
            ' drawn, so labels land at the same drawing coordinates as the objects under them.
            SetScale(m_BufferGraphics, PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)

            If Talrarel.Multiview = True Then
                ' The left side view pairs SideCornerX with its own Z corner, and the right side
                ' view pairs SideCornerY with its Z corner. Each side view also has its own scale.
                SetScale(sideleft_BufferGraphics, PictureBoxSideLeft.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale)
                SetScale(sideright_BufferGraphics, PictureBoxSideRight.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale)
            End If

            ' Index 0 of ObjectArray is never visited. If the array's upper bound is 0, no labels
            ' are drawn, but SaveBackgrounds still runs.
            For k = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)

                ' Visibility is read as an integer, and only values above 0 count as visible. A
                ' figure label (kc 6) takes the layer of the first object in its figure, not its
                ' own layer. A blank slot (kc 0) is always skipped.
                Select Case Drawings(CurrentDrawingIndex).ObjectArray(k).kc 'layer visibility, from the first object if Block (Figure)
                    Case 0 'blank
                        LayerVisible = 0
                    Case 6 'figure label
                        FirstObject = GetFirstObjectInFigure(CurrentDrawingIndex, k)
                        LayerVisible = Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(FirstObject).layer).Visible
                    Case Else
                        LayerVisible = Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(k).layer).Visible
                End Select

                If LayerVisible > 0 Then

                    ' For types 0 and 2 the color comes from the layer of object k itself. For a
                    ' figure label this can differ from the layer that was checked for visibility
                    ' above.
                    Select Case LabelType
                        Case 0, 2
                            'change the label color
                            LabelColor = Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(k).layer).layercolor
                        Case 1  'preserve highlighted figure, ignore layer color
                            LabelColor = Talrarel.FigureHighlightColor
                        Case 4, 5  'grid text color
                            LabelColor = Talrarel.GridTextColor
                    End Select

                    ' For figure labels, type 1 draws label kind 1 and type 3 draws kind 3, both
                    ' only when the figure's first-object layer is visible. Type 4 draws kinds 4
                    ' and 5. Types 0 and 2 draw nothing.
                    Select Case Drawings(CurrentDrawingIndex).ObjectArray(k).kc
                        Case 6 'figures
                            Select Case LabelType
                                Case 1
                                    FirstObject = GetFirstObjectInFigure(CurrentDrawingIndex, k)
                                    If Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(FirstObject).layer).Visible > 0 Then
                                        ' The first DrawLabel argument selects the view: 0 is the
                                        ' main view, 1 the left side and 2 the right side. The
                                        ' graphics, size and scale passed with it must belong to
                                        ' that same view. Temp is passed in each call, but its
                                        ' value is never read here.
                                        DrawLabel(0, m_BufferGraphics, CurrentDrawingIndex, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 1, LabelColor, Temp)
                                        If Talrarel.Multiview = True Then
                                            DrawLabel(1, sideleft_BufferGraphics, CurrentDrawingIndex, PictureBoxSideLeft.ClientSize.Width, PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 1, LabelColor, Temp)
                                            DrawLabel(2, sideright_BufferGraphics, CurrentDrawingIndex, PictureBoxSideRight.ClientSize.Width, PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 1, LabelColor, Temp)
                                        End If
                                    End If
                                Case 4
                                    ' Elevation/text labels on figures draw two label kinds in a
                                    ' row, 4 and then 5, on the main buffer. With Multiview on,
                                    ' the side views get the same pair.
                                    DrawLabel(0, m_BufferGraphics, CurrentDrawingIndex, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 4, LabelColor, Temp)
                                    DrawLabel(0, m_BufferGraphics, CurrentDrawingIndex, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 5, LabelColor, Temp)
                                    If Talrarel.Multiview = True Then
                                        DrawLabel(1, sideleft_BufferGraphics, CurrentDrawingIndex, PictureBoxSideLeft.ClientSize.Width, PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 4, LabelColor, Temp)
                                        DrawLabel(2, sideright_BufferGraphics, CurrentDrawingIndex, PictureBoxSideRight.ClientSize.Width, PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 4, LabelColor, Temp)
                                        DrawLabel(1, sideleft_BufferGraphics, CurrentDrawingIndex, PictureBoxSideLeft.ClientSize.Width, PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 5, LabelColor, Temp)
                                        DrawLabel(2, sideright_BufferGraphics, CurrentDrawingIndex, PictureBoxSideRight.ClientSize.Width, PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 5, LabelColor, Temp)
                                    End If
                                Case 3
                                    FirstObject = GetFirstObjectInFigure(CurrentDrawingIndex, k)
                                    If Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(FirstObject).layer).Visible > 0 Then
                                        DrawLabel(0, m_BufferGraphics, CurrentDrawingIndex, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 3, LabelColor, Temp)
                                        If Talrarel.Multiview = True Then
                                            DrawLabel(1, sideleft_BufferGraphics, CurrentDrawingIndex, PictureBoxSideLeft.ClientSize.Width, PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 3, LabelColor, Temp)
                                            DrawLabel(2, sideright_BufferGraphics, CurrentDrawingIndex, PictureBoxSideRight.ClientSize.Width, PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), 3, LabelColor, Temp)
                                        End If
                                    End If
                            End Select 'type = x
                        ' For ordinary objects the label kind is the LabelType itself. Figure
                        ' numbers (type 1) are excluded because they apply only to kc 6. Any kc
                        ' not listed here, such as 5, gets no label.
                        Case 1, 2, 3, 4, 7, 8
                            If LabelType <> 1 Then
                                DrawLabel(0, m_BufferGraphics, CurrentDrawingIndex, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), LabelType, LabelColor, Temp)
                                If Talrarel.Multiview = True Then
                                    DrawLabel(1, sideleft_BufferGraphics, CurrentDrawingIndex, PictureBoxSideLeft.ClientSize.Width, PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), LabelType, LabelColor, Temp)
                                    DrawLabel(2, sideright_BufferGraphics, CurrentDrawingIndex, PictureBoxSideRight.ClientSize.Width, PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, k, Drawings(CurrentDrawingIndex).ObjectArray(k), LabelType, LabelColor, Temp)
                                End If
                            End If
                    End Select
                End If
            Next k
            'now write colored labels to backgrounds, after objects so not erased by erase screen
            SaveBackgrounds()
        Else
            'lose current colored labels
            DrawDrawing(CurrentDrawingIndex)
            TotalRefresh()
        End If

    End Sub

    ''' <summary>
    ''' SetAutoState slot 2 holds auto-align. The instruction shown depends on whether an object row
    ''' is being dragged (DragObjectRow above 0), which selects the step 2 prompt; otherwise the
    ''' step 1 prompt is shown. Ctrl inverts whichever mode is checked.
    ''' </summary>
    Private Sub AutoAlignToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoAlignToolStripButton1.Click
        If onerrflag Then On Error Resume Next
        SetAutoState(2, AutoAlignToolStripButton1.Checked)
        If DragObjectRow > 0 Then
            If AutoAlignToolStripButton1.Checked = True Then
                ToolSetup.Instruction = "2. Drag to position or Click a tool button (Ctrl+ to cancel Auto-Align)."
            Else
                ToolSetup.Instruction = "2. Drag to position or Click a tool button (Ctrl+ to Align)."
            End If
        Else
            ToolSetup.Instruction = "1. Click on an Object to Edit (Ctrl+ to cancel Figure select)."
        End If
    End Sub

    ''' <summary>
    ''' This follows the same pattern as auto-align, but uses SetAutoState slot 3 for auto-trim.
    ''' </summary>
    Private Sub AutoTrimToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoTrimToolStripButton1.Click
        If onerrflag Then On Error Resume Next
        SetAutoState(3, AutoTrimToolStripButton1.Checked)
        If DragObjectRow > 0 Then
            If AutoTrimToolStripButton1.Checked = True Then
                ToolSetup.Instruction = "2. Drag to position or Click a tool button ((Ctrl+ to prevent Trimming))."
            Else
                ToolSetup.Instruction = "2. Drag to position or Click a tool button ((Ctrl+ to Trim Objects))."
            End If
        Else
            ToolSetup.Instruction = "1. Click on an Object to Edit (Ctrl+ to cancel Figure select)."
        End If
    End Sub

    ''' <summary>
    ''' The menu check mark and the labels toolstrip's visibility are kept equal by flipping the
    ''' check and then copying it.
    ''' </summary>
    Private Sub LabelsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelsToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next
        LabelsToolStripMenuItem.Checked = Not LabelsToolStripMenuItem.Checked
        ToolStripLabels.Visible = LabelsToolStripMenuItem.Checked
    End Sub

    ''' <summary>
    ''' KeyHandler routes Escape, PageUp/PageDown, Delete and the arrow keys. The static KeyBlocker
    ''' makes any call that arrives while another is still running return at once. Timer1 is paused
    ''' for the whole call and then restored to the state it had before, so a timer tick cannot run
    ''' in the middle of a key action.
    ''' </summary>
    Private Sub KeyHandler(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim KeyCode As Integer
        Dim TimerSet As Boolean
        Dim ScrollTicks As Single
        Dim TempCol As Integer
        Static KeyBlocker As Boolean

        If onerrflag Then On Error Resume Next

        If KeyBlocker = True Then Exit Sub
        KeyBlocker = True

        KeyCode = e.KeyCode
        TimerSet = Timer1.Enabled
        Timer1.Enabled = False
        ' Each arrow press scrolls one tick. Left and Up pass +1, Right and Down pass -1; axis 1
        ' is horizontal and axis 0 is vertical.
        ScrollTicks = 1

        Select Case KeyCode
            Case Keys.Escape
                ' Escape resets through MasterControl(True), refreshes the views and empties the
                ' object grid.
                MasterControl(True)
                TotalRefresh()
                DgvObject.ClearDGV()
                e.Handled = True
            Case Keys.PageUp 'pages turn pages
                ' PageUp sends toolbar command 7 and PageDown sends command 6.
                ToolBarCommands(7)
                e.Handled = True
            Case Keys.PageDown
                ToolBarCommands(6)
                e.Handled = True
            Case Keys.Delete 'break
                ' Delete only breaks an object while the text edit box is hidden and the picture
                ' box has the focus, so typing Delete in the edit box or another control is not
                ' taken over.
                If Not EditTextTb.Visible And PictureBox1.ContainsFocus Then
                    ' MasterCol is saved before the break and put back after it, because
                    ' DragToolCommand may change it and the following MasterControl call must see
                    ' the old value.
                    TempCol = MasterCol
                    DragToolCommand(2, 0, 0, 0) 'break
                    e.Handled = True
                    MasterCol = TempCol
                    MasterControl(True)
                    TotalRefresh()
                End If
            Case Else
                ' When the tree view has the focus, arrow keys are left to move through the tree
                ' instead of scrolling the drawing.
                If Not TreeView1.Focused Then
                    Select Case KeyCode
                        Case Keys.Left 'arrows scroll drawing
                            Scrolling(True, CurrentDrawingIndex, 1, ScrollTicks, PictureBox1, Nothing, Nothing, Drawings(CurrentDrawingIndex).DrawScreen, 0)
                            e.Handled = True
                        Case Keys.Up 'arrows scroll drawing
                            Scrolling(True, CurrentDrawingIndex, 0, ScrollTicks, PictureBox1, Nothing, Nothing, Drawings(CurrentDrawingIndex).DrawScreen, 0)
                            e.Handled = True
                        Case Keys.Right 'arrows scroll drawing
                            Scrolling(True, CurrentDrawingIndex, 1, -ScrollTicks, PictureBox1, Nothing, Nothing, Drawings(CurrentDrawingIndex).DrawScreen, 0)
                            e.Handled = True
                        Case Keys.Down 'arrows scroll drawing
                            Scrolling(True, CurrentDrawingIndex, 0, -ScrollTicks, PictureBox1, Nothing, Nothing, Drawings(CurrentDrawingIndex).DrawScreen, 0)
                            e.Handled = True
                    End Select
                End If
        End Select
        ' Every key that reaches this point is marked handled, including keys that no case above
        ' matched.
        e.Handled = True
        Timer1.Enabled = TimerSet
        KeyBlocker = False
    End Sub

    ''' <summary>
    ''' The scrollbar works like a spring centered on 50: each event scrolls the drawing by the
    ''' thumb's change since the last event, and EndScroll puts the thumb and OldVal back to 50. For
    ''' example, OldVal 50 and NewValue 53 give a ChangeValue of -3, then 53 to 55 gives -2. The
    ''' negative sign matches the Right arrow.
    ''' </summary>
    Private Sub HScroll1_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles HScroll1.Scroll
        Static OldVal As Integer
        Static ScrollBlocker As Boolean
        Dim ChangeValue As Integer

        ScrollBlocker = True
        Try
            If e.Type = ScrollEventType.EndScroll Then e.NewValue = 50 : OldVal = 50 : Exit Try
            ' OldVal starts at 0 and is read as 50 on the first event. A thumb that has reached 0
            ' is also treated this way on the next event.
            If OldVal = 0 Then OldVal = 50
            ChangeValue = OldVal - e.NewValue
            ' Under Option Strict Off the integer is tested as a Boolean, so any change other than
            ' zero scrolls.
            If ChangeValue Then
                Scrolling(True, CurrentDrawingIndex, 1, ChangeValue, PictureBox1, Nothing, Nothing, Drawings(CurrentDrawingIndex).DrawScreen, 0)
                ' OldVal keeps track of the thumb, so the next event measures only the new
                ' movement.
                OldVal = e.NewValue  'since calling routine ignors scrollbar
            End If
        Catch ex As Exception
            ' Errors here show a message box instead of following onerrflag.
            MessageBox.Show("Horizontal Scrollbar Problem." + Chr(13) + CStr(Chr(13)) + ex.Message)
        End Try
        ScrollBlocker = False
    End Sub

    Private Sub EditToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next
        ' Opening the Edit menu rebuilds its dropdown items before they are shown.
        SetupEditMenu()  'Edit Dropdown Menu
    End Sub

    ''' <summary>
    ''' When the auto-update button is checked, the drawing tree is rebuilt straight away and the
    ''' manual Update button is disabled. When it is unchecked, TreeViewVisible goes back to 0 and
    ''' manual updates are enabled again.
    ''' </summary>
    Private Sub AutoUpdateToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoUpdateToolStripButton.Click
        If onerrflag Then On Error Resume Next
        If AutoUpdateToolStripButton.Checked = True Then
            Talrarel.TreeViewVisible = 1
            UpdateToolStripButton.Enabled = False
            SetupDrawingTree(CurrentDrawingIndex, True)
        Else
            Talrarel.TreeViewVisible = 0
            UpdateToolStripButton.Enabled = True
        End If
    End Sub

    Private Sub UpdateToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateToolStripButton.Click
        If onerrflag Then On Error Resume Next
        Dim TvFlag As Integer

        ' TreeViewVisible is forced to 1 only while the tree is rebuilt, then set back to its
        ' saved value, so a manual update leaves the auto-update setting as it was.
        TvFlag = Talrarel.TreeViewVisible
        Talrarel.TreeViewVisible = 1
        SetupDrawingTree(CurrentDrawingIndex, False)
        Talrarel.TreeViewVisible = TvFlag
    End Sub

    ''' <summary>
    ''' Moving the mouse over any of these six toolstrips hides the tool popups.
    ''' </summary>
    Private Sub ToolStripInstruction_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolStripZoom.MouseMove, ToolStripGrid.MouseMove, ToolStripCoordinates.MouseMove, ToolStripFile.MouseMove, ToolStripDimensions.MouseMove, ToolStripLabels.MouseMove
        If onerrflag Then On Error Resume Next
        ' Mono raises a move after a click without the mouse moving; that one leaves the input open.
        Static lastlocation As Point
        ' e.Location is relative to whichever toolstrip sent the event. A move to the same
        ' coordinates on a different strip is therefore skipped too.
        If e.Location = lastlocation Then Exit Sub
        lastlocation = e.Location
        ToolsHide()
    End Sub

    Private Sub ZoomPanToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomPanToolStripButton.Click
        If onerrflag Then On Error Resume Next
        ' The zoom/pan button sends toolbar command 14.
        ToolBarCommands(14)
    End Sub

    Private Sub Speed_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Speed.Scroll
        If onerrflag Then On Error Resume Next
        ' The slider is inverted: the speed is 90 minus the value, so a value of 30 gives 60. The
        ' third argument selects train 1.
        ScrollTrainSpeed(90 - Speed.Value, CurrentDrawingIndex, 1, True, True)
    End Sub

    Private Sub Speed2_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Speed2.Scroll
        If onerrflag Then On Error Resume Next
        ' This does the same for the second slider, with train 2.
        ScrollTrainSpeed(90 - Speed2.Value, CurrentDrawingIndex, 2, True, True)
    End Sub

    Private Sub Speed_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Speed.ValueChanged
        If onerrflag Then On Error Resume Next
        ' The readout shows the same 90-minus-value number that Speed_Scroll sends. It is not
        ' updated before start-up or while CurrentDrawingIndex is 0.
        If started = False Or CurrentDrawingIndex = 0 Then Exit Sub
        Label9.Text = CStr(90 - Speed.Value)
    End Sub

    Private Sub Speed2_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Speed2.ValueChanged
        If onerrflag Then On Error Resume Next
        If started = False Or CurrentDrawingIndex = 0 Then Exit Sub
        Label6.Text = CStr(90 - Speed2.Value)
    End Sub

    Private Sub ZoomtoObjectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZoomtoObjectToolStripMenuItem.Click, PopUpToolbarZoomObject.Click, TreeViewMenuZoomtoObject.Click
        If onerrflag Then On Error Resume Next
        ' Zooming happens only when an object is highlighted. The popup toolbar is hidden in
        ' either case.
        If HighlightObject > 0 Then SetZoomWindow(0, 5, False)
        If PopUpToolBar.Visible = True Then PopUpToolBar.Visible = False
    End Sub

    Private Sub ViewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next
        ' The View menu uses the same dropdown setup routine as the Edit menu.
        SetupEditMenu()  'Edit Dropdown Menu
    End Sub

    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        If onerrflag Then On Error Resume Next
        ' Each click opens a new WorkSheet window without blocking (Show, not ShowDialog) and
        ' marks the menu item as checked.
        Dim spreadsheetdialogue As WorkSheet
        spreadsheetdialogue = New WorkSheet()
        spreadsheetdialogue.Show()
        ToolStripMenuItem7.Checked = True
    End Sub

    Private Sub ShapeBuilderToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShapeBuilderToolStripMenuItem.Click
        If onerrflag Then On Error Resume Next
        Dim shapebuilderdialogue As ShapeBuilder  'Load and Run ShapeBuilder
        ' ShapeBuilder is opened modally, and its window is disposed once it closes.
        shapebuilderdialogue = New ShapeBuilder()
        shapebuilderdialogue.ShowDialog()
        shapebuilderdialogue.Dispose()
    End Sub

    Private Sub ShapeBuilderToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShapeBuilderToolStripButton.Click
        If onerrflag Then On Error Resume Next
        ' The Using block disposes the modal ShapeBuilder when it closes, in the same way the menu
        ' handler does.
        Using shapebuildertoolbardialog As ShapeBuilder = New ShapeBuilder()
            shapebuildertoolbardialog.ShowDialog()
        End Using
    End Sub
End Class
