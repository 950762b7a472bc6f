' Handles mouse-up, toolbar, scroll and drag-and-drop events for the main drawing form, plus the
' save-and-exit routine. Toolbar clicks record the clicked button's 1-based position in MasterCol
' and the previous tool in LastToolMasterCol, then restart the active tool through MasterControl.
' The figures list draws its own rows and acts as a drag source. It records the chosen object in
' ClipboardObject and clears Talrarel.ClipboardChanged, so the picture box drop handler places
' that library object instead of reading external text, pictures or files. The flags ji and jj
' keep the wheel and scroll handlers from running inside themselves.
Imports System.IO
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Ends a mouse press in one of the views. A press counts as a finished drag only if it was
    ''' held over 0.2 seconds and moved more than a small distance. Otherwise it may end a fence
    ''' drag or release a dragged picture. The coordinates are drawing units in the view given by
    ''' ViewType.
    ''' </summary>
    Private Sub MouseMasterUp(ByVal ViewType As Integer, ByVal x As Single, ByVal y As Single, ByVal z As Single)
        Dim Avoid As Boolean
        ' When onerrflag is set, a failing statement is skipped and the next one runs, so later
        ' steps can see partly updated state.
        If onerrflag Then On Error Resume Next
        Dim DownSeconds As Double = DateAndTime.Timer - MouseDownTime
        Dim MinCDist As Double

        ' The drag threshold is 1/500 of the scale of the view the mouse is in: 1 and 2 are the
        ' side views, and anything else uses the main view. With a CRScale of 1000, the pointer
        ' must move more than 2 drawing units.
        Select Case ViewType
            Case 1
                MinCDist = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / 500
            Case 2
                MinCDist = Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / 500
            Case Else
                MinCDist = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 500
        End Select

        ' The distance is the sum of the absolute moves on x, y and z. A move of 1.5 on x and 1 on
        ' y gives 2.5, which passes the threshold of 2 above.
        If MouseUpDown = 1 And MouseMoveFlag = 1 And DownSeconds > 0.2 And Math.Abs(x - StartMouseDownX) + Math.Abs(y - StartMouseDownY) + Math.Abs(z - StartMouseDownZ) > MinCDist Then

            FindMouseDownX = x
            FindMouseDownY = y
            FindMouseDownZ = z

            ' The drag's release point is stored twice: the raw mouse position in FindMouseDown
            ' and the cursor position in MouseDown.
            MouseDownX = CursorX
            MouseDownY = CursorY
            MouseDownZ = CursorZ

            ' A MouseDownShift of 2 or 6 inverts the AutoTrim toolbar button for this drag only,
            ' so the same modifier can switch trimming either on or off.
            If AutoTrimToolStripButton1.Checked Then
                If MouseDownShift = 2 Or MouseDownShift = 6 Then
                    AutoTrim = False
                Else
                    AutoTrim = True
                End If
            Else
                If MouseDownShift = 2 Or MouseDownShift = 6 Then
                    AutoTrim = True
                Else
                    AutoTrim = False
                End If
            End If

            If AutoTrim Then
                Talrarel.AutoTrimState = " (Ctrl+ Cancel AutoTrim)"
            Else
                Talrarel.AutoTrimState = " (Ctrl+ AutoTrim)"
            End If

            ' Object finding after a drag runs only with a modifier held on release. It is skipped
            ' during a fence operation, or when a picture drag (dragflag 3) was in progress.
            If ToolSetup.GetFlag > 0 And MouseUpShift > 0 Then
                If dragflag = 3 And MouseUpShift > 0 Then
                    Avoid = True
                End If
                If fenceflag = 0 And Not Avoid Then
                    Select Case ToolSetup.GetFlag
                        Case 1
                            If DragFenceFlag = 0 Then
                                ' The first FindObject argument differs depending on whether
                                ' enterflag is set. exitflag is passed in and tested right after
                                ' the call.
                                If enterflag > 0 Then
                                    FindObject(4, 9, exitflag)
                                Else
                                    FindObject(6, 9, exitflag)
                                End If
                                ' Returning here leaves MouseUpDown unchanged, because the reset
                                ' at the end of the method is never reached.
                                If exitflag = True Then
                                    If MouseUpShift = 1 Then
                                        Exit Sub
                                    End If
                                End If
                            End If
                            ' Busy-waits 0.2 seconds on the clock when AutoFind is off. This
                            ' blocks the UI thread before the tool restarts.
                            If Talrarel.AutoFind = 0 Then
                                Dim thistime As Double = DateAndTime.Timer + 0.2
                                Do While DateAndTime.Timer < thistime
                                Loop
                            End If
                        Case 2
                            If enterflag = 0 Then
                                FindObject(5, 1, exitflag)
                                If exitflag Then
                                    Exit Sub
                                End If
                            End If
                    End Select
                End If
            End If
            ' Stops the current tool step so the finished drag is applied before the full redraw.
            MasterControl(False)
            TotalRefresh()
        ElseIf MouseUpDown > 0 Then
            ' A press too short or too small to count as a drag: it ends a fence drag, or turns a
            ' picture drag back into a plain drag with no picture held.
            Select Case dragflag
                Case 1
                    If DragFenceFlag = 1 Then
                        DragFenceFlag = 0
                        dragflag = 0
                        MasterControl(True)
                    End If
                Case 3
                    dragflag = 1
                    PicDragged = 0
                    DragData.PicDragged = 0
                    ToolSetup.TracerType = 0
                    If Talrarel.AutoFind = 0 Then TotalRefresh()
            End Select
            MouseMoveFlag = 1
        End If
        ' Clears the button-down state on every path that reaches this line, so the next press
        ' starts fresh.
        MouseUpDown = 0
    End Sub

    ''' <summary>
    ''' Switches the active CAD edit tool. The toolbar position of the last tool is kept in
    ''' LastToolMasterCol(1) so its button can be released.
    ''' </summary>
    Private Sub ToolBar_CADedit_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar_CADedit.ButtonClick
        If onerrflag Then On Error Resume Next


        ' A popped-out toolbar is docked back first and the form is laid out again.
        If toolbarpopout Then
            DrawingToolbarHome()
            Button13.Visible = False
            FormMainResize(False)
            toolbarpopout = False
        End If

        PictureBox1.Focus()

        If TerrainToolbar.Visible Then HideTerrainToolbar()
        If EditTextTb.Visible Then HideEditTextToolbar()

        ' LastMasterCol takes the tool that was active before this click, unless that value was
        ' below 1. In that case the earlier LastMasterCol is kept.
        Dim prevmastercol As Integer = LastMasterCol

        LastMasterCol = MasterCol
        MasterRow = 1
        MasterCol = ToolBar_CADedit.Buttons.IndexOf(e.Button) + 1

        If LastMasterCol < 1 Then LastMasterCol = prevmastercol

        ' Clicking the active tool again keeps its button pressed instead of toggling it off.
        ' Clicking the select tool again also drops the highlighted object.
        If MasterCol = LastToolMasterCol(1) Then
            ToolBar_CADedit.Buttons(MasterCol - 1).Pushed = True
            If MasterCol = 1 Then '- select tool
                HighlightObject = 0
                DragObjectRow = 0
            Else
                ToolBar_CADedit.Buttons(0).Pushed = False
            End If
            Exit Sub
        End If

        ' With an object already highlighted, buttons 2 to 17 act as one-shot commands. Their
        ' button is released and the previous tool is restarted with enterflag set so its values
        ' are recalculated.
        If HighlightObject > 0 Then 'object already highlighted
            Select Case MasterCol
                Case 1
                    If LastToolMasterCol(1) - 1 >= 1 Then
                        ToolBar_CADedit.Buttons(LastToolMasterCol(1) - 1).Pushed = False
                    End If
                    MasterControl(True)

                Case 2
                    ToolBar_CADedit.Buttons(MasterCol - 1).Pushed = False
                    MasterControl(False)
                    MasterCol = LastToolMasterCol(1)
                    enterflag = 1 ' re-calc values
                    ToolSetup.CommandStep = 0
                    MasterControl(True)
                    SetupCursor()

                ' The highlight is saved in ho before the restart and put back afterwards, so the
                ' command applies to the object the user had chosen. CommandStep 1 then skips the
                ' pick step.
                Case 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17
                    ToolBar_CADedit.Buttons(MasterCol - 1).Pushed = False
                    MasterControl(False)
                    enterflag = 1
                    MasterCol = LastToolMasterCol(1)
                    Dim ho As Integer = HighlightObject
                    ToolSetup.CommandStep = 0
                    MasterControl(True)

                    HighlightObject = ho
                    If ho > 0 Then
                        DragFigure = ho
                        SetHighlightObject(ho)
                    End If
                    ' A picture drag in progress is turned back into a plain drag after the
                    ' restart.
                    If dragflag = 3 Then dragflag = 1
                    ToolSetup.CommandStep = 1

                    SetupCursor()

                Case Else
                    ' Any other button becomes the new tool and the previous tool's button is
                    ' released.
                    ToolBar_CADedit.Buttons(LastToolMasterCol(1) - 1).Pushed = False
                    MasterControl(True)
            End Select
        Else
            ToolBar_CADedit.Buttons(LastToolMasterCol(1) - 1).Pushed = False
            MasterControl(True)
        End If

        TotalRefresh()

        ' In the one-shot cases MasterCol was set back to the previous tool, so the stored tool
        ' does not change.
        LastToolMasterCol(1) = MasterCol

        PictureBox1.Focus()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Handles the run-rail toolbar. Buttons 1 and 2 are tools that stay selected. Buttons 3 to 5
    ''' run once and then hand control back to whichever of 1 or 2 was active.
    ''' </summary>
    Private Sub ToolBar_Runrail_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar_Runrail.ButtonClick
        If onerrflag Then On Error Resume Next


        Dim nextclick As Boolean

        MasterCol = ToolBar_Runrail.Buttons.IndexOf(e.Button) + 1

        Select Case MasterCol
            Case 1, 2, 3
                ' Re-clicking one of the first three buttons while it is the stored tool keeps it
                ' pressed and changes nothing else.
                If MasterCol = LastToolMasterCol(3) Then
                    ToolBar_Runrail.Buttons(MasterCol - 1).Pushed = True
                    Exit Sub
                End If

        End Select

        ' Releases the previous tool's button before the new tool starts in MasterControl(True).
        Select Case LastToolMasterCol(3)
            Case 1
                Runrail_ChangeTurnout.Pushed = False
            Case 2
                Runrail_UnCouple.Pushed = False
            Case 3
                Runrail_CarSize.Pushed = False
            Case 4
                Runrail_ResetTurnouts.Pushed = False
            Case 5
                Runrail_Help.Pushed = False
        End Select

        MasterControl(True)

        Select Case MasterCol
            Case 3
                Runrail_CarSize.Pushed = False
                nextclick = True
            Case 4
                Runrail_ResetTurnouts.Pushed = False
                nextclick = True
            Case 5 ' Help
                Runrail_Help.Pushed = False
                nextclick = True
        End Select


        ' After a one-shot button, the previous tool is pressed again and restarted.
        ' LastToolMasterCol(3) therefore keeps pointing at tool 1 or 2.
        If nextclick Then
            MasterCol = LastToolMasterCol(3)
            Select Case MasterCol
                Case 1
                    Runrail_ChangeTurnout.Pushed = True
                Case 2
                    Runrail_UnCouple.Pushed = True
            End Select
            MasterControl(True)
        End If


        LastToolMasterCol(3) = MasterCol

        PictureBox1.Focus()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Zooms the main view around the mouse pointer. Each wheel notch changes CRScale by one
    ''' eighth. The wheel is ignored while a mouse button is down or while a zoom is already
    ''' running.
    ''' </summary>
    Private Sub VScroll1_MouseWheel(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VScroll1.MouseWheel, PictureBox1.MouseWheel
        If onerrflag Then On Error Resume Next


        If ji Then Exit Sub
        If MouseUpDown > 0 Then Exit Sub
        ji = True
        Dim yo As Single = GetYoffset(CurrentDrawingIndex)
        Dim cornerCrx As Single
        Dim cornerCry As Single
        Dim crs As Single
        Dim mws As Single
        Dim displaywidth As Single

        displaywidth = PictureBox1.ClientSize.Width

        crs = Drawings(CurrentDrawingIndex).DrawScreen.CRScale

        mwScaleRatio = crs / displaywidth

        ' A CRScale of 800 in a 400-pixel-wide box gives a ratio of 2. With the mouse at x = 100,
        ' the point under it is CornerX + 200. One notch forward makes the scale 700 and the ratio
        ' 1.75, so the new CornerX is CornerX + 200 - 175, which is CornerX + 25.
        If mwScaleRatio <> 0 Then
            ' The drawing point under the mouse is found with the ratio of the current scale and
            ' width. It is then re-anchored at the same pixel through the new ratio, so that point
            ' stays fixed under the cursor while zooming.
            cornerCrx = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + e.X * mwScaleRatio
            cornerCry = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + (yo - e.Y * mwScaleRatio)

            ' A positive Delta shrinks the visible width (zoom in) and a negative Delta enlarges
            ' it. Math.Sign ignores how large Delta is, and a Delta of 0 leaves the scale
            ' unchanged.
            mws = crs - Math.Sign(e.Delta) * crs / 8

            mwScaleRatio = mws / displaywidth
            Drawings(CurrentDrawingIndex).DrawScreen.CRScale = mws
            ' The Y offset is read again after CRScale changes, so the anchor is restored with the
            ' value that matches the new scale.
            yo = GetYoffset(CurrentDrawingIndex)

            Drawings(CurrentDrawingIndex).DrawScreen.CornerX = cornerCrx - e.X * mwScaleRatio
            Drawings(CurrentDrawingIndex).DrawScreen.CornerY = cornerCry - (yo - e.Y * mwScaleRatio)
            DrawDrawing(CurrentDrawingIndex)
        Else
            mwScaleRatio = crs / displaywidth
        End If

        ji = False

    End Sub

    ''' <summary>
    ''' Turns scrollbar movement into vertical panning. The thumb is kept around position 50 and
    ''' only the change since the last event is passed to Scrolling.
    ''' </summary>
    Private Sub VScroll1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScroll1.Scroll
        If jj = True Then Exit Sub
        If started = False Then Exit Sub
        jj = True

        Dim dif As Integer

        Try
            ' When a scroll ends, the thumb is put back to 50 and the remembered position ig is
            ' reset. Each gesture therefore measures from the middle, and the bar never runs out
            ' of travel.
            If e.Type = ScrollEventType.EndScroll Then
                e.NewValue = 50
                ig = 50
                Exit Try
            End If
            If ig = 0 Then ig = 50
            ' With ig at 50 and a new value of 47, dif is 3 and the view pans by 3 steps. ig then
            ' becomes 47, so the next event only counts further movement.
            dif = ig - e.NewValue

            If dif <> 0 Then
                Scrolling(True, CurrentDrawingIndex, 0, dif, PictureBox1, Nothing, Nothing, Drawings(CurrentDrawingIndex).DrawScreen, 0)
                ig = e.NewValue
            End If

        Catch ex As Exception
            MessageBox.Show("Vertical Scrollbar Problem." & vbCr & vbCr & ex.Message)
        End Try

        jj = False
    End Sub

    ''' <summary>
    ''' Keeps the figures list filling the tab below its top edge, with 2 pixels to spare on the
    ''' right.
    ''' </summary>
    Private Sub FiguresTab_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles FiguresTab.Resize
        If onerrflag Then On Error Resume Next

        FiguresList.Left = 0
        FiguresList.Width = FiguresTab.Width - 2
        FiguresList.Height = FiguresTab.Height - FiguresList.Top
    End Sub


    ''' <summary>
    ''' Owner-draws one library figure per row. The font name goes at the top, the label "F" and the
    ''' object number 18 pixels down, and a square thumbnail from 22 pixels down. A line marks the
    ''' row's top edge. The row height must be over 22 pixels for the thumbnail to have a size.
    ''' </summary>
    Private Sub FiguresList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles FiguresList.DrawItem
        If onerrflag Then On Error Resume Next


        If e.Index = -1 Then Exit Sub


        Dim imagesize As Integer = e.Bounds.Height - 22
        Dim bmap As New Bitmap(imagesize, imagesize)
        Dim gx As Graphics = Graphics.FromImage(bmap)
        gx.Clear((System.Drawing.Color.FromArgb(Talrarel.BackgroundColor)))


        ' Each list item holds an object number from drawing 10, which is the drawing the figures
        ' are taken from.
        Dim objectnumber As Integer = CInt(FiguresList.Items(e.Index))
        DrawObjectScaled(0, gx, imagesize, imagesize, 10, objectnumber, False)

        e.Graphics.DrawImage(bmap, 0, e.Bounds.Y + 22)

        e.Graphics.DrawString(Drawings(10).ObjectArray(objectnumber).FontName, e.Font, Brushes.Black, 2, e.Bounds.Y + 2)
        e.Graphics.DrawString("F " & objectnumber, e.Font, Brushes.Black, 2, e.Bounds.Y + 18)

        ' The bitmap, its Graphics and the pen are created for each row and disposed at the end,
        ' because this runs on every repaint.
        Dim pen As New Pen(Color.Black)
        pen.Width = 1
        e.Graphics.DrawLine(pen, 0, e.Bounds.Y, e.Bounds.Width, e.Bounds.Y)

        gx.Dispose()
        bmap.Dispose()
        pen.Dispose()


    End Sub

    ''' <summary>
    ''' Right-click opens a help topic. Left-click starts dragging the figure under the mouse.
    ''' </summary>
    Private Sub FiguresList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles FiguresList.MouseDown
        If onerrflag Then On Error Resume Next


        If e.Button = Windows.Forms.MouseButtons.Right Then
            ShowTalrarelHelp(1016)
            Exit Sub
        End If

        Dim idx As Integer = FiguresList.IndexFromPoint(e.X, e.Y)

        If idx > -1 Then
            ' Records the figure as the object to drop and clears ClipboardChanged.
            ' PictureBox1_DragDrop then places this library object rather than reading the dragged
            ' data.
            ClipboardObject.DrawingIndex = 10
            ClipboardObject.ObjectNumber = CInt(FiguresList.Items(idx))
            Talrarel.ClipboardChanged = False
            If ChangeToolstripButton.Checked = True Then
                ClipboardObject.ChangeProperties = True
            Else
                ClipboardObject.ChangeProperties = False
            End If

            ' Only the object number travels as text. DoDragDrop returns once the drop has
            ' finished or been cancelled.
            FiguresList.DoDragDrop(CStr(FiguresList.Items(idx)), DragDropEffects.Copy)


        End If
    End Sub

    ''' <summary>
    ''' Gives the list keyboard and wheel focus when the mouse enters, but only while this form is
    ''' the foreground window, so hovering does not pull focus from another application.
    ''' </summary>
    Private Sub FiguresList_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles FiguresList.MouseEnter

        If onerrflag Then On Error Resume Next

        Dim Activewin As IntPtr = GetForegroundWindow()

        If Me.Handle = Activewin Then
            If FiguresList.Focused = False Then
                FiguresList.Focus()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Accepts a drop of image files, text or a bitmap.
    ''' </summary>
    Private Sub PictureBox1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PictureBox1.DragEnter
        If onerrflag Then On Error Resume Next

        ' For a file drop, one file with an accepted extension is enough to allow the copy. The
        ' method returns early, so a file drop is never accepted as text or bitmap.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim fls As String() = CType(e.Data.GetData("FileDrop", True), String())
            Dim ext As String
            Dim formats As String

            For Each i As String In fls
                formats = ".jpg.png.bmp.gif"
                ext = System.IO.Path.GetExtension(i).ToLower
                If formats.Contains(ext) Then
                    e.Effect = DragDropEffects.Copy
                    Exit For
                End If
            Next
            Exit Sub
        End If

        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        ElseIf e.Data.GetDataPresent(DataFormats.Bitmap) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If


    End Sub

    ''' <summary>
    ''' Places dropped content at the drawing point under the mouse. The screen position is
    ''' converted to client pixels, then to drawing coordinates.
    ''' </summary>
    Private Sub PictureBox1_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles PictureBox1.DragDrop

        If onerrflag Then On Error Resume Next

        Dim prevscale As Single = Drawings(CurrentDrawingIndex).DrawScreen.CRScale
        Dim mapx, mapy As Single
        Dim screenscale As Single = prevscale / PictureBox1.ClientSize.Width
        Dim newobject As New ObjectType

        Dim locPoint As System.Drawing.Point = PictureBox1.PointToClient(New Point(e.X, e.Y))
        ConvertPixels2Drawing(locPoint.X, locPoint.Y, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, mapx, mapy)

        ' External data is used when the clipboard has changed since the last list drag, or when
        ' no object is recorded. Otherwise the recorded library object is dropped.
        If Talrarel.ClipboardChanged Or ClipboardObject.ObjectNumber = 0 Then

            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim fls As String() = CType(e.Data.GetData("FileDrop", True), String())
                Dim ext As String
                Dim formats As String


                For Each i As String In fls
                    formats = ".jpg.png.bmp.gif"

                    ext = System.IO.Path.GetExtension(i).ToLower

                    ' Splitting the list on dots puts the part before the first dot at index 0.
                    ' Only the four names after it count as a match. A file named "a.jpeg" gives
                    ' "jpeg", which is not found, so it is skipped.
                    If Array.IndexOf(formats.Split("."c), ext.TrimStart("."c)) > 0 Then
                        ' The file bitmap is disposed after use, because DropSaveBitmap stores its
                        ' own clone.
                        Using bmap As New Bitmap(i)
                            DropSaveBitmap(bmap, mapx, mapy)
                        End Using
                    End If
                Next
                TotalRefresh()
                Drawings(CurrentDrawingIndex).SaveFlag = True
                Drawings(CurrentDrawingIndex).TreeViewChanged = True
                Exit Sub
            End If

            ' A bitmap is checked before rich text, and rich text before plain text. Data offered
            ' in several formats is placed as the first of these that is present.
            If e.Data.GetDataPresent(DataFormats.Bitmap) Then
                Dim bmap As Bitmap
                bmap = DirectCast(e.Data.GetData(DataFormats.Bitmap, True), Bitmap)
                Using bmap
                    DropSaveBitmap(bmap, mapx, mapy)
                End Using
            ElseIf e.Data.GetDataPresent(DataFormats.Rtf) Then

                newobject.kc = 5 'KeyCode

                newobject.text = CStr(e.Data.GetData(DataFormats.Text, True))

                newobject.x1 = mapx
                newobject.y1 = mapy

                ' The font name is taken from the first character of the rich text. The text
                ' itself comes from the plain-text format, so styling beyond the font name is not
                ' kept.
                Dim rtf As String = CStr(e.Data.GetData(DataFormats.Rtf, True))
                Using rtBoxfont As New RichTextBox
                    rtBoxfont.Rtf = rtf
                    rtBoxfont.Select(0, 1)
                    newobject.FontName = rtBoxfont.SelectionFont.Name
                End Using

                'Next line added - new TextHeight (instead of FontSize)  20/06/2013
                newobject.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.TextHeight
                newobject.FontBold = False
                newobject.FontItalic = False

                SaveObject(newobject, 0, 0, True, "Drop Rich Text", True, CurrentDrawingIndex)


            ElseIf e.Data.GetDataPresent(DataFormats.Text) Then

                newobject.kc = 5 'KeyCode

                newobject.text = CStr(e.Data.GetData(DataFormats.Text, True))

                newobject.x1 = mapx
                newobject.y1 = mapy

                newobject.FontName = Drawings(CurrentDrawingIndex).DrawScreen.FontName
                newobject.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.TextHeight
                newobject.FontBold = False
                newobject.FontItalic = False

                SaveObject(newobject, 0, 0, True, "Drop Text", True, CurrentDrawingIndex)
            Else
                Exit Sub
            End If

            TotalRefresh()
            Drawings(CurrentDrawingIndex).SaveFlag = True
            Drawings(CurrentDrawingIndex).TreeViewChanged = True
            Exit Sub

        End If


        ' The timer is paused while the library object is placed and then restored to its earlier
        ' state, so a timer that was off stays off.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Dim tflag As Boolean

        tflag = Timer1.Enabled
        Timer1.Enabled = False
        DropNewObject(CurrentDrawingIndex, ClipboardObject.DrawingIndex, ClipboardObject.ObjectNumber, mapx, mapy, ClipboardObject.ChangeProperties, 0, True, True)
        SetupCursor()
        Timer1.Enabled = tflag


    End Sub

    ''' <summary>
    ''' Adds a picture object whose width is one tenth of the visible width and whose height keeps
    ''' the bitmap's aspect ratio. With CRScale 500 and a 200 by 100 bitmap, the picture is 50 by 25
    ''' drawing units.
    ''' </summary>
    Public Sub DropSaveBitmap(ByVal bmap As Bitmap, ByVal x As Single, ByVal y As Single)
        If bmap Is Nothing OrElse bmap.Width <= 0 OrElse bmap.Height <= 0 Then Exit Sub

        Dim mywidth As Single = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 10
        Dim myheight As Single = mywidth * bmap.Height / bmap.Width
        Dim newobject As New ObjectType

        newobject.kc = 8 'Key code - Picture
        ' The first corner is the drop point, the second lies to its right, and the third lies
        ' below the second, because y decreases downward in drawing units.
        newobject.x1 = x
        newobject.y1 = y
        newobject.z1 = 0
        newobject.x2 = newobject.x1 + mywidth
        newobject.y2 = newobject.y1
        newobject.z2 = 0
        newobject.x3 = newobject.x2
        newobject.y3 = newobject.y1 - myheight
        newobject.z3 = 0
        newobject.radius = mywidth
        newobject.betapc = newobject.x1
        newobject.betapt = newobject.y3
        ' The object stores a copy of the bitmap, so callers may dispose theirs afterwards.
        newobject.bmp = CType(bmap.Clone(), Bitmap)
        newobject.color = 1 ' assume objects 1
        SaveObject(newobject, 0, 0, True, "Drop Picture", True, CurrentDrawingIndex)

    End Sub

    ''' <summary>
    ''' Prepares the program to close. Each of drawings 1 to 5 with unsaved changes is offered for
    ''' saving, then settings are written.
    ''' </summary>
    Private Sub EndTALRAREL(ByRef cancel As Boolean, ByVal shutdown As Boolean)
        Dim cncl As Boolean
        If onerrflag Then On Error GoTo Bugger
        For A As Integer = 1 To 5
            If Drawings(A).SaveFlag = True Then
                AskIfSaveFirst(A, "", "Exiting Talrarel", cncl)
                ' Cancelling any save prompt stops the exit at once, before any setting is
                ' written.
                If cncl Then
                    cancel = True
                    Exit Sub
                End If
            End If
        Next
        ' With SaveSetupOnExit, the full window state is copied into the settings. Otherwise only
        ' the recent files and folders are stored. The splitter, panel and view settings below are
        ' saved in both cases.
        If Talrarel.SaveSetupOnExit Then
            SaveWindowState(1)
            CopyMySettings(True)
            Talrarel.DefaultStartup = False
            My.Settings.DefaultStartup = False
        Else
            My.Settings.LastFiles1 = Talrarel.FilesOpened(1)
            My.Settings.LastFiles2 = Talrarel.FilesOpened(2)
            My.Settings.LastFiles3 = Talrarel.FilesOpened(3)
            My.Settings.LastFiles4 = Talrarel.FilesOpened(4)
            My.Settings.LastDrawingFolder = Talrarel.LastDrawingFolder
            My.Settings.LastPicturesFolder = Talrarel.LastPicturesFolder
            My.Settings.LastFolder1 = Talrarel.LastFolder1
        End If
        My.Settings.Splitter1top = Splitter1.Top
        My.Settings.Splitter2top = Splitter2.Top

        My.Settings.PanelLeftWidth = Talrarel.PanelLeftWidth
        My.Settings.PanelTopHeight = Talrarel.PanelTopHeight
        My.Settings.Multiview = Talrarel.Multiview

        My.Settings.ScrollBars = ScrollBarsToolStripButton.Checked

        My.Settings.Reserved3 = CInt(Talrarel.AutoToolStates)
        My.Settings.Reserved16 = Talrarel.Reserved16

        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Normal
        End If
        My.Settings.Save()
        ' The clipboard listener is removed only when shutting down, and only where it is
        ' supported.
        If shutdown AndAlso ClipboardListenerSupported Then RemoveClipboardFormatListener(Me.Handle)
        Exit Sub
Bugger:
        ' Any error while closing shows the error and then ends the process without returning to
        ' the caller.
        MsgBox("A Problem Occured while Closing. Talrarel will now Shutdown." & vbLf & vbLf & Err.ToString & vbLf & vbLf, MsgBoxStyle.Critical, "Talrarel Closing")
        End

    End Sub

    ''' <summary>
    ''' Opens the recent file stored at the given index of Talrarel.FilesOpened.
    ''' </summary>
    Private Sub FilesLoadedMenuClick(ByVal Index As Integer)
        If onerrflag Then On Error Resume Next
        DrawingOpen(0, Talrarel.FilesOpened(Index))

    End Sub

    ''' <summary>
    ''' Asks whether to save one drawing. cancel is True when the user chooses Cancel or closes the
    ''' dialog, or when Save As is cancelled.
    ''' </summary>
    Private Sub AskIfSaveFirst(ByVal DrawingIndex As Integer, ByVal TheMessage As String, ByVal TheTitle As String, ByRef cancel As Boolean)
        ' If an exception occurs, cancel is set to True.
        Try

            Dim rsp As Integer
            Dim dwgname As String

            If Drawings(DrawingIndex).FileName = "" Then
                dwgname = GetNewDrawingName()
            Else
                dwgname = Drawings(DrawingIndex).FileName
            End If

            ' OkCancel (1) combined with AbortRetryIgnore (2) gives style value 3, which is
            ' YesNoCancel, so the dialog offers Yes, No and Cancel.
            rsp = MsgBox(TheMessage & vbCr & "Save: " & dwgname & " ?", MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, TheTitle)

            cancel = False

            If rsp = MsgBoxResult.Yes Then
                ' A drawing with no file name, or with a name starting "Un-Titled", goes through
                ' Save As so the user can choose a name. Save As may itself set cancel.
                If Drawings(DrawingIndex).FileName = "" Or Strings.Left(Drawings(DrawingIndex).FileName, 9) = "Un-Titled" Then
                    DrawingSaveAs(DrawingIndex, cancel)
                Else
                    DrawingSave(DrawingIndex)
                End If
            ElseIf rsp = MsgBoxResult.No Then
                cancel = False
            Else
                cancel = True
            End If

        Catch ex As Exception
            MsgBox("An Operation Problem Occurred: " & vbLf & vbLf & ex.ToString & vbLf & vbLf, MsgBoxStyle.Critical, "Talrarel Save File?")
            cancel = True
        End Try

    End Sub

    ''' <summary>
    ''' Selects the tab whose tooltip equals the drawing's file name.
    ''' </summary>
    Private Sub SetTabFocus(ByVal thisdrawingindex As Integer)
        If onerrflag Then On Error Resume Next

        Dim A As Integer
        ' If no tab matches, the loop leaves A one past MaxOpenDrawings. The selection below
        ' changes the tab only for values 1 to 5.
        For A = 1 To MaxOpenDrawings
            Select Case A
                Case 1
                    If TabPage1.ToolTipText = Drawings(thisdrawingindex).FileName Then Exit For
                Case 2
                    If TabPage2.ToolTipText = Drawings(thisdrawingindex).FileName Then Exit For
                Case 3
                    If TabPage3.ToolTipText = Drawings(thisdrawingindex).FileName Then Exit For
                Case 4
                    If TabPage4.ToolTipText = Drawings(thisdrawingindex).FileName Then Exit For
                Case 5
                    If TabPage5.ToolTipText = Drawings(thisdrawingindex).FileName Then Exit For
            End Select
        Next
        Select Case A
            Case 1
                TabControl1.SelectedTab = TabPage1
            Case 2
                TabControl1.SelectedTab = TabPage2
            Case 3
                TabControl1.SelectedTab = TabPage3
            Case 4
                TabControl1.SelectedTab = TabPage4
            Case 5
                TabControl1.SelectedTab = TabPage5
        End Select


    End Sub



End Class
