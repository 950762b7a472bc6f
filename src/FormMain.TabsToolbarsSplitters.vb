' Handles the main form's side views, tabs, toolbars, splitters and file menu, mostly by passing
' each event on to shared drawing routines. Side picture box mouse events go to MouseMaster with
' an event code (0 down, 1 move, 2 up) and a side code (1 left, 2 right). A tab change rebuilds
' every view for the drawing held in the page's Tag. A right-click on a toolbar turns the pointer
' position into a help topic. A splitter move rescales the view to the new panel sizes. The tab
' and splitter handlers hold Timer1 off while they work, then put it back.
Option Strict Off
Option Explicit On
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Partial Public Class FormMain
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' When True, TabControl1_SelectedIndexChanged returns at once, so the selected tab can change
	''' without switching drawings.
	''' </summary>
	Private cancelselectedindexchange As Boolean

#Region "  Pictureboxes"
	Private Sub PictureBoxSideLeft_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxSideLeft.MouseMove
		
		' When onerrflag is set, runtime errors in this handler are skipped and execution goes on
		' at the next statement; otherwise they propagate to the caller.
		If onerrflag Then On Error Resume Next
		
		If e.Button = System.Windows.Forms.MouseButtons.Left Then
			' The left side puts the mouse X in MouseMaster's third argument and 0 in the fourth;
			' the right-side handlers do the opposite.
			MouseMaster(1, 1, e.X, 0, e.Y, e.Button, sender.ModifierKeys, True)
		End If
		
	End Sub
	
	Private Sub PictureBoxSideLeft_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxSideLeft.MouseUp
		
		If onerrflag Then On Error Resume Next
		
		If e.Button = System.Windows.Forms.MouseButtons.Left Then
			MouseMaster(2, 1, e.X, 0, e.Y, e.Button, sender.ModifierKeys, True)
		End If
		
	End Sub
	
	Private Sub PictureBoxSideRight_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBoxSideRight.Paint
		
		If onerrflag Then On Error Resume Next
		
		' Side code 2 makes PaintAll render the right side view into this paint event's Graphics.
		PaintAll(2, e.Graphics)
	End Sub
	
	Private Sub PictureBoxSideRight_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxSideRight.MouseDown
		
		If onerrflag Then On Error Resume Next
		
		If e.Button = System.Windows.Forms.MouseButtons.Left Then
			' Only left-button presses reach MouseMaster; other buttons are ignored by all these
			' side handlers.
			MouseMaster(0, 2, 0, e.X, e.Y, e.Button, sender.ModifierKeys, True)
		End If
		
	End Sub
	
	Private Sub PictureBoxSideRight_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxSideRight.MouseMove
		
		If onerrflag Then On Error Resume Next
		
		If e.Button = System.Windows.Forms.MouseButtons.Left Then
			MouseMaster(1, 2, 0, e.X, e.Y, e.Button, sender.ModifierKeys, True)
		End If
		
	End Sub
	
	Private Sub PictureBoxSideRight_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBoxSideRight.MouseUp
		
		If onerrflag Then On Error Resume Next
		
		If e.Button = System.Windows.Forms.MouseButtons.Left Then
			MouseMaster(2, 2, 0, e.X, e.Y, e.Button, sender.ModifierKeys, True)
		End If
		
	End Sub
	
	''' <summary>
	''' Returns the selected node's Index, which is its position among its parent's nodes. Returns
	''' -1 when the tree has no root nodes, because GetNodeCount(False) counts only the top level.
	''' </summary>
	Private Function GetSelectedTreeview1Node() As Integer
		Dim totalnodes As Integer
		
		If onerrflag2 Then On Error Resume Next
		
		GetSelectedTreeview1Node = -1
		
		totalnodes = TreeView1.GetNodeCount(False)
		If totalnodes > 0 Then
			' If nodes exist but none is selected, SelectedNode is Nothing. With onerrflag2 set,
			' the failed read is skipped and -1 stays as the result.
			GetSelectedTreeview1Node = TreeView1.SelectedNode.Index
		End If
		
	End Function
	
	Private Sub Button11_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button11.Click
		
		If onerrflag Then On Error Resume Next
		' Train 1 is placed starting from command step 0, so any placement already in progress
		' starts over.
		PlaceTrainIndex = 1
		ToolSetup.CommandStep = 0
		RunRailPlaceTrain(False, 1)
	End Sub
	
	Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
		If onerrflag Then On Error Resume Next
		' Applies ZeroTrain to train 1 in the drawing shown now.
		ZeroTrain(1, CurrentDrawingIndex)
	End Sub
	
	Private Sub Button5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button5.Click
		If onerrflag Then On Error Resume Next
		RunrailOptions(4, 1)
	End Sub
	
	Private Sub Button7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button7.Click
		If onerrflag Then On Error Resume Next
		RunrailOptions(3, 1)
	End Sub
	
	Private Sub Button12_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button12.Click
		If onerrflag Then On Error Resume Next
		' Same as Button11, but for train 2.
		PlaceTrainIndex = 2
		ToolSetup.CommandStep = 0
		RunRailPlaceTrain(False, 2)
	End Sub
	
	Private Sub Button8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button8.Click
		If onerrflag Then On Error Resume Next
		ZeroTrain(2, CurrentDrawingIndex)
	End Sub
	
	Private Sub Button10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button10.Click
		If onerrflag Then On Error Resume Next
		RunrailOptions(4, 2)
	End Sub
	
	Private Sub Button9_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button9.Click
		If onerrflag Then On Error Resume Next
		RunrailOptions(3, 2)
	End Sub
#End Region
	
#Region "  CONTROL PICTURE EN TAB OWNER DRAW, TreeView"
	
	''' <summary>
	''' Owner-draws every tab of the given control. Each tab gets the light background. The selected
	''' tab gets a full border, and Button4 is moved to its right edge. Other tabs get only a
	''' separator line on their left. Text is drawn with TextRenderer in Talrarel.CrTextColor, with
	''' a leading space as padding.
	''' </summary>
	Public Sub DrawTabControl(ByVal thisTabControl As TabControl, ByVal e As DrawItemEventArgs)
		
		Dim TabText As String
		Dim TabRect As Rectangle
		Dim TabTextArea As RectangleF
		Dim TextPen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.SystemColors.ControlText)
		Dim TextFont As System.Drawing.Font = thisTabControl.Font
		Dim TextBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(System.Drawing.SystemColors.ControlText)
		Dim p As Integer
		Dim Sx As Integer
		
		If onerrflag Then On Error Resume Next
		
		' Don't draw anything if there arnt any tabs!
		If thisTabControl.TabCount = 0 Then
			' The pen and brush exist before this check, so they are disposed on the early exit
			' too; BackBrush is created only after it.
			TextPen.Dispose()
			TextBrush.Dispose()
			Exit Sub
		End If
		Dim BackBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(Talrarel.CrBackColorLight)
		
		' Draw each Tab
		For p = 0 To thisTabControl.TabCount - 1
			TabRect = thisTabControl.GetTabRect(p)
			TabTextArea = CType(thisTabControl.GetTabRect(p), System.Drawing.RectangleF)
			TabTextArea.Y = TabTextArea.Y + 2
			TabText = " " & thisTabControl.TabPages(p).Text
			
			If thisTabControl.SelectedIndex = p Then
				e.Graphics.FillRectangle(BackBrush, TabRect)
				e.Graphics.DrawRectangle(TextPen, TabRect)
				
				' Button4 is shifted right by the toolbar width plus 2 only when DrawingToolBarX
				' and DrawingToolBarY are both 0. Example: toolbar width 30, tab Left 100, Width
				' 80 gives Left = 2 + 32 + 100 + 80 - 16 = 198.
				If Talrarel.DrawingToolBarX = 0 And Talrarel.DrawingToolBarY = 0 Then
					Sx = DrawingToolBar.Width + 2
				Else
					Sx = 0
				End If
				
				Button4.Height = TabRect.Height
				Button4.Width = 16
				' The 16-pixel button sits flush with the right edge of the selected tab, so it
				' follows that tab on every redraw.
				Button4.Left = 2 + Sx + TabRect.Left + TabRect.Width - Button4.Width
				Button4.Top = 2
			Else
				e.Graphics.FillRectangle(BackBrush, TabRect)
				e.Graphics.DrawLine(TextPen, TabRect.X + 0, TabRect.Y, TabRect.X + 0, TabRect.Height)
			End If
			System.Windows.Forms.TextRenderer.DrawText(e.Graphics, TabText, TextFont, TabRect, Talrarel.CrTextColor)
		Next p
		BackBrush.Dispose()
		TextPen.Dispose()
		TextBrush.Dispose()
		
	End Sub
	
	Private Sub TabControl1_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles TabControl1.DrawItem
		
		If onerrflag Then On Error Resume Next
		
		DrawTabControl(TabControl1, e)
		
	End Sub
	
	''' <summary>
	''' Re-entrancy guard for the tab switch: while True, SelectedIndexChanged events raised by the
	''' switch's own work are ignored.
	''' </summary>
	Dim jq As Boolean
	
	''' <summary>
	''' The order matters. Undo is reset before the index changes, setup runs with
	''' CancelDrawingScreen raised, and the drawing is painted and its background saved only after
	''' every setup call has run.
	''' </summary>
	Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
		Dim DriveOn As Boolean
		
		If onerrflag Then On Error Resume Next
		
		' Nothing happens before startup finishes, during a switch already in progress, or while
		' changes are suppressed.
		If Not started Or jq Or cancelselectedindexchange Then Exit Sub
		
		' Perform a tab switch.
		If TabControl1.SelectedIndex = -1 Then Exit Sub
		
		jq = True
		Timer1.Enabled = False
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' Clears undo for the drawing being left, while CurrentDrawingIndex still points to it.
		Call ResetUndo(CurrentDrawingIndex)
		' The page's Tag holds the drawing index, so tab order need not match drawing numbers.
		CurrentDrawingIndex = TabControl1.TabPages(TabControl1.SelectedIndex).Tag
		DragObjectRow = 0
		HighlightObject = 0
		ZeroFlags()
		
		Call ClearScreen()
		
		' RunRailActivate may enable Timer1. That state is saved in DriveOn and the timer is held
		' off until the end. When RunRail is off, DriveOn stays False, so Timer1 remains off after
		' the switch.
		If Talrarel.RunRail Then
			RunRailActivate(CurrentDrawingIndex)
			DriveOn = Timer1.Enabled
			Timer1.Enabled = False
		End If
		
		' Raised while layers, buttons and tree are rebuilt, and lowered just before DrawDrawing.
		CancelDrawingScreen = True
		
		Call DgvObject.ClearDGV()
		
		Call SetupLayersStyles(CurrentDrawingIndex)
		Call SetupLabelButtons(CurrentDrawingIndex)
		Call SetupGridButtons(CurrentDrawingIndex)
		
		Call SetupDrawingTreeOrClear()
		
		' The 3D view is reset to its default camera and reloaded with the new drawing's settings
		' and layers before it renders.
		If Talrarel.View3d Then
			CancelCreate3dDrawing = False
			ResetDefault3dView = True
			Call Form3d1.ResetData(True)
			ResetDefault3dView = True
			Call Setup3dMisc(CurrentDrawingIndex)
			Call Setup3dLayers(CurrentDrawingIndex)
			Form3d1.Render()
		End If
		
		CancelDrawingScreen = False
		Call SetHeaderFileName(CurrentDrawingIndex)
		Call DrawDrawing(CurrentDrawingIndex)
		
		Call SaveBackgrounds()
		
		' Marks the 3D and RunRail output of the new drawing as needing refresh.
		Talrarel.View3dChanged(CurrentDrawingIndex) = True
		Talrarel.RunrailMustUpdate = True
		
		Call MasterControl(True)
		
		' Gives keyboard focus back to the drawing surface rather than the tab strip.
		PictureBox1.Focus()
		
		Timer1.Enabled = DriveOn
		' The guard is cleared last, so tab events raised by any step above are ignored.
		jq = False
		
	End Sub
#End Region
	
#Region " TOOLBAR"
	''' <summary>
	''' Right-click help for the CAD toolbar. The pointer is mapped onto a grid of cells ButtonSize
	''' + 7 wide and ButtonSize + 6 high, with floor(client width / cell width) cells per row.
	''' </summary>
	Private Sub ToolBar_CADedit_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolBar_CADedit.MouseDown
		Dim hitbutton As Integer
		Dim Button As Integer
		Dim sbutton As String
		Dim bwidth, bheight As Integer
		Dim noofbuttons As Integer
		Dim pX, pY As Integer
		
		If onerrflag Then On Error Resume Next
		
		If e.Button <> System.Windows.Forms.MouseButtons.Right Then Exit Sub

		sbutton = e.Button.ToString
		
		pX = e.X
		pY = e.Y
		
		bwidth = ToolBar_CADedit.ButtonSize.Width + 7
		bheight = ToolBar_CADedit.ButtonSize.Height + 6
		' Example: ButtonSize 24x24 gives cells 31x30; a client width of 70 gives 2 buttons per
		' row.
		noofbuttons = Math.Floor(ToolBar_CADedit.ClientSize.Width / bwidth)
		
		' This first estimate is kept only when the row holds fewer than 1 or more than 9 buttons;
		' the Select below replaces it otherwise.
		hitbutton = noofbuttons * Math.Floor((pY - 3) / bheight) + Math.Floor(pX / bwidth) + 1
		
		' For each column count, pY falls into three vertical bands, with top offsets of 3, 9 and
		' 11 pixels. Some bands then add a fixed correction to reach the right button number. Fix
		' truncates toward zero, so a click in the top 3-pixel margin still counts as row 0.
		' Example, 2 per row, 31x30 cells, click at (40,100): 100 < 274, so hit = 2*3 + 1 + 1 = 8.
		Select Case noofbuttons
			Case 1
				Select Case pY
					Case Is < 16 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 28 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
				End Select
			Case 2
				Select Case pY
					Case Is < 9 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 15 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 1
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton + 2
				End Select
			Case 3
				Select Case pY
					Case Is < 6 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 11 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 2
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 1
				End Select
			Case 4
				Select Case pY
					Case Is < 4 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 8 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 0
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 0
				End Select
			Case 5
				Select Case pY
					Case Is < 4 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 7 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 4
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 3
				End Select
			Case 6
				Select Case pY
					Case Is < 3 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 6 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 2
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 4
				End Select
			Case 7
				Select Case pY
					Case Is < 3 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 4 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 5
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 3
				End Select
			Case 8
				Select Case pY
					Case Is < 2 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 4 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 0
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 0
				End Select
			Case 9
				Select Case pY
					Case Is < 2 * bheight + 4
						hitbutton = noofbuttons * Fix((pY - 3) / bheight) + Fix(pX / bwidth) + 1
					Case Is < 4 * bheight + 10
						hitbutton = noofbuttons * Fix((pY - 9) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 2
					Case Else
						hitbutton = noofbuttons * Fix((pY - 11) / bheight) + Fix(pX / bwidth) + 1
						hitbutton = hitbutton - 4
				End Select
		End Select
		
		Button = hitbutton
		' Maps the button number to a help topic. Numbers 1 or below share topic 935, 7 and 8
		' share one topic, and 41 to 43 share another. Numbers 30 to 32 and above 63 fall to the
		' default topic 925.
		Select Case Button
			Case Is <= 1
				Call ShowTalrarelHelp(935)
			Case 2
				Call ShowTalrarelHelp(1096)
			Case 3
				Call ShowTalrarelHelp(1097)
			Case 4
				Call ShowTalrarelHelp(1098)
			Case 5
				Call ShowTalrarelHelp(1099)
			Case 6
				Call ShowTalrarelHelp(1100)
			Case 7
				Call ShowTalrarelHelp(1101)
			Case 8
				Call ShowTalrarelHelp(1101)
			Case 9
				Call ShowTalrarelHelp(1102)
			Case 10
				Call ShowTalrarelHelp(1103)
			Case 11
				Call ShowTalrarelHelp(1104)
			Case 12
				Call ShowTalrarelHelp(1105)
			Case 13
				Call ShowTalrarelHelp(1106)
			Case 14
				Call ShowTalrarelHelp(1107)
			Case 15
				Call ShowTalrarelHelp(1108)
			Case 16
				Call ShowTalrarelHelp(1109)
			Case 17
				Call ShowTalrarelHelp(1111)
			Case 18
				Call ShowTalrarelHelp(1112)
			Case 19
				Call ShowTalrarelHelp(1113)
			Case 20
				Call ShowTalrarelHelp(1114)
			Case 21
				Call ShowTalrarelHelp(1115)
			Case 22
				Call ShowTalrarelHelp(1116)
			Case 23
				Call ShowTalrarelHelp(1183)
			Case 24
				Call ShowTalrarelHelp(1118)
			Case 25
				Call ShowTalrarelHelp(1119)
			Case 26
				Call ShowTalrarelHelp(1120)
			Case 27
				Call ShowTalrarelHelp(1121)
			Case 28
				Call ShowTalrarelHelp(1122)
			Case 29
				Call ShowTalrarelHelp(1123)
			Case 33
				Call ShowTalrarelHelp(1125)
			Case 34
				Call ShowTalrarelHelp(1126)
			Case 35
				Call ShowTalrarelHelp(1127)
			Case 36
				Call ShowTalrarelHelp(1128)
			Case 37
				Call ShowTalrarelHelp(1129)
			Case 38
				Call ShowTalrarelHelp(1130)
			Case 39
				Call ShowTalrarelHelp(1131)
			Case 40
				Call ShowTalrarelHelp(1132)
			Case 41, 42, 43
				Call ShowTalrarelHelp(1133)
			Case 44
				Call ShowTalrarelHelp(1135)
			Case 45
				Call ShowTalrarelHelp(1136)
			Case 46
				Call ShowTalrarelHelp(1137)
			Case 47
				Call ShowTalrarelHelp(1138)
			Case 48
				Call ShowTalrarelHelp(1139)
			Case 49
				Call ShowTalrarelHelp(1140)
			Case 50
				Call ShowTalrarelHelp(1141)
			Case 51
				Call ShowTalrarelHelp(1143)
			Case 52
				Call ShowTalrarelHelp(1144)
			Case 53
				Call ShowTalrarelHelp(1145)
			Case 54
				Call ShowTalrarelHelp(1146)
			Case 55
				Call ShowTalrarelHelp(1147)
			Case 56
				Call ShowTalrarelHelp(1148)
			Case 57
				Call ShowTalrarelHelp(1150)
			Case 58
				Call ShowTalrarelHelp(1151)
			Case 59
				Call ShowTalrarelHelp(1152)
			Case 60
				Call ShowTalrarelHelp(1153)
			Case 61
				Call ShowTalrarelHelp(1154)
			Case 62
				Call ShowTalrarelHelp(1155)
			Case 63
				Call ShowTalrarelHelp(1156)
			Case Else
				Call ShowTalrarelHelp(925)
		End Select
	End Sub
#End Region
	
#Region " TOOLBAR RunRail"
	''' <summary>
	''' Right-click help for the RunRail toolbar: two columns split at X = 29, rows 28 pixels high,
	''' button = 2*row + column. Example: (35,30) gives row 1, column 2, button 4, topic 1055.
	''' Numbers above 5 show nothing.
	''' </summary>
	Private Sub ToolBar_Runrail_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ToolBar_Runrail.MouseDown
		Dim Button As Integer
		
		If onerrflag Then On Error Resume Next
		
		If e.Button = System.Windows.Forms.MouseButtons.Right Then
			If e.X < 29 Then
				Button = 2 * Fix(e.Y / 28) + 1
			Else
				Button = 2 * Fix(e.Y / 28) + 2
			End If
		Else
			Exit Sub
		End If
		
		Select Case Button
			Case Is <= 1
				Call ShowTalrarelHelp(1053)
			Case 2
				Call ShowTalrarelHelp(1052)
			Case 3
				Call ShowTalrarelHelp(1056)
			Case 4
				Call ShowTalrarelHelp(1055)
			Case 5
				Call ShowTalrarelHelp(1049)
		End Select
		
	End Sub
#End Region
	
#Region " SPLITTER FRAMES"
	''' <summary>
	''' Handles both splitters. Panel sizes are read before and after FormMainResize, and the view
	''' is adjusted so the drawing keeps its scale in the resized areas. RunRail and Timer1 are held
	''' off during the work and restored afterwards.
	''' </summary>
	Private Sub SplittersMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitterVert.SplitterMoved, SplitterHorz.SplitterMoved
		Dim ddy, ddx As Single
		Dim PrevBottom, PrevRight As Single
		Dim PrevScreenY, PrevScreenX As Single
		Dim SideLeftW, SideLeftH, SideRightW, SideRightH As Single
		Dim savercstate As Boolean
		Dim savedrive2state As Boolean
		
		If onerrflag Then On Error Resume Next
		If Not started Then Exit Sub
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' Both states are saved before they are cleared, so the end of the handler can restore
		' them exactly.
		savercstate = Talrarel.RunRail
		Talrarel.RunRail = False
		
		savedrive2state = Timer1.Enabled
		Timer1.Enabled = False
		
		Select Case CType(sender, System.Windows.Forms.Splitter).Name
			Case "SplitterHorz"
				
				' Calculate changes then adjust positions/sizes of subparts.
				PrevRight = PictureBox1.ClientSize.Width
				PrevBottom = PictureBox1.ClientSize.Height
				SideLeftW = PictureBoxSideLeft.ClientSize.Width
				SideLeftH = PictureBoxSideLeft.ClientSize.Height
				SideRightW = PictureBoxSideRight.ClientSize.Width
				SideRightH = PictureBoxSideRight.ClientSize.Height
				
				' The top panel's height follows the splitter's new Top.
				PanelTop.Height = SplitterHorz.Top
				' The new panel sizes are kept in Talrarel so the layout can be rebuilt later.
				Talrarel.PanelTopHeight = PanelTop.Height
				
			Case "SplitterVert"
				
				' Calculate changes then adjust positions/sizes of subparts.
				SideLeftW = PictureBoxSideLeft.ClientSize.Width
				SideLeftH = PictureBoxSideLeft.ClientSize.Height
				SideRightW = PictureBoxSideRight.ClientSize.Width
				SideRightH = PictureBoxSideRight.ClientSize.Height
				
				Talrarel.PanelLeftWidth = PanelLeft.Width
				
		End Select
		
		' Re-lays out the form, so every ClientSize read after this is the new size.
		Call FormMainResize(False)
		
		Select Case CType(sender, System.Windows.Forms.Splitter).Name
			Case "SplitterHorz"
				PrevScreenY = PictureBox1.ClientSize.Height
				' The CornerY shift is the height change scaled by CRScale over the old width.
				' Example: height 400 to 500, CRScale 1000, width 800 gives ddy = 125, so CornerY
				' drops by 125.
				ddy = (PrevScreenY - PrevBottom) * Drawings(CurrentDrawingIndex).DrawScreen.CRScale / PrevRight
				Drawings(CurrentDrawingIndex).DrawScreen.CornerY = Drawings(CurrentDrawingIndex).DrawScreen.CornerY - ddy
			Case "SplitterVert"
				' A side scale grows in proportion to its width, so new scale = old scale * new
				' width / old width. Example: width 200 to 250, scale 40 gives ddx = 10 and scale
				' 50. The > 0 check skips a side that had zero width.
				If SideLeftW > 0 Then
					PrevScreenX = PictureBoxSideLeft.ClientSize.Width
					ddx = (PrevScreenX - SideLeftW) * Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / SideLeftW
					Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale + ddx
				End If
				If SideRightW > 0 Then
					PrevScreenX = PictureBoxSideRight.ClientSize.Width
					ddx = (PrevScreenX - SideRightW) * Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / SideRightW
					Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale = Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale + ddx
					' The right side also moves SideCornerY by the same amount as its scale
					' change.
					Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY = Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY - ddx
				End If
		End Select
		
		Call DrawDrawing(CurrentDrawingIndex)
		Call SaveBackgrounds()
		
		' The cursor is reset after redrawing, replacing the wait cursor set at the start.
		Call SetupCursor()
		
		Talrarel.RunRail = savercstate
		Timer1.Enabled = savedrive2state
		
	End Sub
#End Region
	
#Region "Menu Strip"
	Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
		
		If onerrflag Then On Error Resume Next
		
		' Opens a drawing via DrawingOpen with arguments 0 and an empty string.
		DrawingOpen(0, "")
	End Sub
	
	Private Sub NewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		' New reuses toolbar command 10 instead of a separate routine.
		ToolBarCommands(10)
	End Sub
	
	Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		DrawingSave(CurrentDrawingIndex)
	End Sub
	
	Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
		Dim dummy As Boolean
		
		If onerrflag Then On Error Resume Next
		' dummy is passed as DrawingSaveAs's second argument, and this handler does not read it
		' afterwards.
		DrawingSaveAs(CurrentDrawingIndex, dummy)
	End Sub
#End Region
End Class
