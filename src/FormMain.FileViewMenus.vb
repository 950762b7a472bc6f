' Handles the main form's File, View and toolbar commands, mostly by passing a fixed integer code
' to shared routines such as ToolBarCommands, CoordinatesClick and FilesLoadedMenuClick, so a menu
' item and a toolbar button with the same code behave alike. All handlers work on the shared
' Drawings array at CurrentDrawingIndex. After ReadDrawing loads a file, the import and merge
' handlers read the loaded tables from Drawings(0) and copy them into the current drawing.
' Handlers that change a drawing follow the same order: change the data, set SaveFlag, rebuild the
' layer and style lists or the tree, then call DrawDrawing. When onerrflag is set, most handlers
' switch to On Error Resume Next, so a failing step is skipped and the rest still run.
Option Strict Off
Option Explicit On
Partial Public Class FormMain
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Empties the current drawing and switches to the highest remaining active drawing. If no
	''' drawing remains, slot 1 is recreated as a new drawing, so there is always a drawing to show.
	''' </summary>
	Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles CloseToolStripMenuItem.Click, Button4.Click
		Dim action As Boolean

		If onerrflag Then On Error Resume Next
		
		If Drawings(CurrentDrawingIndex).SaveFlag Then
			' AskIfSaveFirst sets action to True when the user cancels, and the close is then
			' abandoned before anything is cleared.
			Call AskIfSaveFirst(CurrentDrawingIndex, "", "Close Drawing", action)
			If action Then Exit Sub
		End If
		
		' Timer1 is stopped here and this handler does not start it again.
		Timer1.Enabled = False
		' Shrinking the object array to one element drops every object. Clearing FileName and
		' SaveFlag leaves the slot unnamed and unmodified, so it gives no later save prompt, and
		' TreeViewChanged marks its tree for a rebuild.
		ReDim Drawings(CurrentDrawingIndex).ObjectArray(0)
		Drawings(CurrentDrawingIndex).FileName = ""
		Drawings(CurrentDrawingIndex).TreeViewChanged = True
		Drawings(CurrentDrawingIndex).SaveFlag = False
		
		' A result of 0 means no active drawing is left.
		CurrentDrawingIndex = GetHighestActiveDrawing
		
		' For example, closing the only open drawing gives 0 here, so slot 1 is reinitialised
		' through NewDrawing and becomes current.
		If CurrentDrawingIndex = 0 Then
			CurrentDrawingIndex = 1
			Call NewDrawing(CurrentDrawingIndex, True)
		End If
		
		' Header, layer and style lists, label and grid buttons, tree and tabs are all rebuilt for
		' the drawing that is now current, before it is redrawn.
		Call SetHeaderFileName(CurrentDrawingIndex)
		Call SetupLayersStyles(CurrentDrawingIndex)
		Call SetupLabelButtons(CurrentDrawingIndex)
		Call SetupGridButtons(CurrentDrawingIndex)
		
		Call SetupDrawingTreeOrClear()
		Call SetUpDrawingTabs()
		
		' The object grid is emptied because its rows were filled for the closed drawing.
		Call DgvObject.ClearDGV()
		
		Call MasterControl(True)
		
		
		
		Call DrawDrawing(CurrentDrawingIndex)
		
	End Sub
	
	Private Sub ImportDXFToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ImportDXFToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		' DXF import goes through the common DrawingOpen routine with mode 1 and an empty file
		' name.
		Call DrawingOpen(1, "")
		
	End Sub
	
	''' <summary>
	''' Replaces the current drawing's layer and style tables with those of a chosen drawing file.
	''' Existing objects are kept, but any object whose layer or style index is past the end of the
	''' new tables is reassigned to index 0.
	''' </summary>
	Private Sub ImportToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ImportToolStripMenuItem1.Click
		Dim status As Boolean
		Dim Layers, styles As Boolean
		Dim test As Integer
		Dim errnumber As Integer
		Dim fname As String
		
		If onerrflag Then On Error GoTo showerror
		
		' GetFileName sets status to True when no file was chosen.
		Call GetFileName(1, 1, status, fname)
		If status Then Exit Sub
		Call ReadDrawing(0, fname, 0, status, False, False, True,False)
		If status Then Exit Sub
		
		If onerrflag Then On Error Resume Next
		
		' The new tables take the sizes of the imported ones; these bounds are used for both the
		' copy and the clamping.
		Dim UBArraycur As Integer = UBound(Drawings(0).LayerArray)
		Dim UBArrayStyles As Integer = UBound(Drawings(0).StyleArray)
		
		' The drawing's current layer and style are clamped to the new tables. For example,
		' current layer 7 with imported layers 0 to 4 becomes 4.
		If Drawings(CurrentDrawingIndex).DrawScreen.Layer > UBArraycur Then _
		Drawings(CurrentDrawingIndex).DrawScreen.Layer = UBArraycur
		If Drawings(CurrentDrawingIndex).DrawScreen.Style > UBArrayStyles Then _
		Drawings(CurrentDrawingIndex).DrawScreen.Style = UBArrayStyles
		
		' ReDim without Preserve discards the old tables, so every entry is copied afresh from
		' Drawings(0).
		ReDim Drawings(CurrentDrawingIndex).LayerArray(UBArraycur)
		ReDim Drawings(CurrentDrawingIndex).StyleArray(UBArrayStyles)
		
		Dim Ctr As Integer
		For Ctr = 0 To UBArraycur
			Drawings(CurrentDrawingIndex).LayerArray(Ctr) = Drawings(0).LayerArray(Ctr)
		Next Ctr
		
		For Ctr = 0 To UBArrayStyles
			Drawings(CurrentDrawingIndex).StyleArray(Ctr) = Drawings(0).StyleArray(Ctr)
		Next Ctr
		
		' Objects from index 1 up are checked, and element 0 is skipped. For example, an object on
		' layer 6 after importing layers 0 to 4 is moved to layer 0.
		For Ctr = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
			If Drawings(CurrentDrawingIndex).ObjectArray(Ctr).layer > UBArraycur Then
				Drawings(CurrentDrawingIndex).ObjectArray(Ctr).layer = 0
				' The Layers and styles flags limit the warning to one message box per kind,
				' however many objects are moved.
				If Not Layers Then
					' The layer names in the message come from the already replaced table, so they
					' are the imported layer names.
					test = MsgBox("The existing Object Layers beyond:" & Drawings(CurrentDrawingIndex).LayerArray(UBArraycur).layername & " will be moved to: " & Drawings(CurrentDrawingIndex).LayerArray(0).layername, MsgBoxStyle.Exclamation, "Import Layers")
					Layers = True
				End If
			End If
			If Drawings(CurrentDrawingIndex).ObjectArray(Ctr).Style > UBArrayStyles Then
				Drawings(CurrentDrawingIndex).ObjectArray(Ctr).Style = 0
				If Not styles Then
					test = MsgBox("The existing Object Styles beyond:" & Drawings(CurrentDrawingIndex).StyleArray(UBArrayStyles).StyleName & " will be moved to: " & Drawings(CurrentDrawingIndex).StyleArray(0).StyleName, MsgBoxStyle.Exclamation, "Import Styles")
					styles = True
				End If
			End If
		Next Ctr
		
		' Marking SaveFlag and View3dChanged makes the change count as unsaved and makes the 3D
		' view rebuild.
		Drawings(CurrentDrawingIndex).SaveFlag = True
		Talrarel.View3dChanged(CurrentDrawingIndex) = True
		Call SetupLayersStyles(CurrentDrawingIndex)
		Call DrawDrawing(CurrentDrawingIndex)
		
exitsub:
		Exit Sub
		
showerror: 
		' status is only a local here. ErrorHandler reports the error, and Resume exitsub leaves
		' through the normal exit.
		Call ErrorHandler(Err, errnumber, "Import Layer Styles") : status = True
		Resume exitsub
	End Sub
	
	''' <summary>
	''' Appends one or more chosen drawing files to the current drawing, one file at a time. Each
	''' file's layers and styles are matched to existing ones or added. Its objects are copied after
	''' the existing ones with renumbered positions, layers and styles, and figure membership is
	''' rebuilt under the new numbers.
	''' </summary>
	Private Sub MergeGartariaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles MergeGartariaToolStripMenuItem.Click
		Dim status As Boolean
		Dim odxf As Boolean
		Dim addstyle As Boolean
		Dim layercount, stylecount As Integer
		Dim errnumber As Integer
		Dim layerschanged() As Integer
		Dim stylechanged() As Integer
		Dim filter1 As String = "*.CRW (Talrarel for Windows)|*.CRW|*.* (All Files)|*.*"
		Dim filter2 As String = "*.crw"

		If onerrflag Then On Error GoTo showerror
		
		Dim DWGFileNames As String
		
		' Set up default and configure dialog box
		OpenFileDialog1.Filter = filter1
		OpenFileDialog1.Multiselect = True
		If Not Talrarel.LastDrawingFolder = "" Then _
		OpenFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(Talrarel.LastDrawingFolder) ' Set initial directory
		
		' Call ShowDialog method and process returned DialogResult
		If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			For Each DWGFileNames In OpenFileDialog1.FileNames()
				Call ReadDrawing(2, DWGFileNames, 0, status, False, False, True,True)
				If status Then
					Call MsgBox("Could not Open: " & DWGFileNames, MsgBoxStyle.Exclamation, "Import - Merge")
					' Files merged before the failing one stay in the drawing. The view flag and
					' redraw at the end of the handler are not reached.
					Exit Sub
				End If
				
				' layerschanged and stylechanged map each layer or style index in the merged file
				' to its index in the current drawing. They are resized for every file.
				ReDim layerschanged(UBound(Drawings(0).LayerArray))
				ReDim stylechanged(UBound(Drawings(0).StyleArray))
				Dim Ctr As Integer
				For Ctr = 0 To UBound(Drawings(0).LayerArray)
					odxf = True
					For layercount = 0 To UBound(Drawings(CurrentDrawingIndex).LayerArray)
						' A layer counts as the same only when both name and color match, and the
						' first match wins. A layer whose name matches but whose color differs is
						' added again as a new layer.
						If Drawings(0).LayerArray(Ctr).layername = Drawings(CurrentDrawingIndex).LayerArray(layercount).layername And Drawings(0).LayerArray(Ctr).layercolor = Drawings(CurrentDrawingIndex).LayerArray(layercount).layercolor Then
							layerschanged(Ctr) = layercount
							odxf = False
							Exit For
						End If
					Next 
					If odxf Then
						' CreateNewLayer appends the layer, so the new upper bound read on the
						' next line is its index. Visibility is copied separately.
						Call CreateNewLayer(CurrentDrawingIndex, Drawings(0).LayerArray(Ctr).layername, Drawings(0).LayerArray(Ctr).layercolor)
						Dim layercount2 As Integer = UBound(Drawings(CurrentDrawingIndex).LayerArray)
						Drawings(CurrentDrawingIndex).LayerArray(layercount2).Visible = Drawings(0).LayerArray(Ctr).Visible
						layerschanged(Ctr) = layercount2
					End If
				Next Ctr
				
				For Ctr = 0 To UBound(Drawings(0).StyleArray)
					addstyle = True
					For stylecount = 0 To UBound(Drawings(CurrentDrawingIndex).StyleArray)
						' Styles are matched on name, width and solid type. On no match, a new
						' style is created from name and line style, and its other properties are
						' copied from the source entry.
						If Drawings(0).StyleArray(Ctr).StyleName = Drawings(CurrentDrawingIndex).StyleArray(stylecount).StyleName And Drawings(0).StyleArray(Ctr).StyleWidth = Drawings(CurrentDrawingIndex).StyleArray(stylecount).StyleWidth And Drawings(0).StyleArray(Ctr).StyleSolidType = Drawings(CurrentDrawingIndex).StyleArray(stylecount).StyleSolidType Then
							stylechanged(Ctr) = stylecount
							addstyle = False
							Exit For
						End If
					Next 
					If addstyle Then
						Call CreateNewStyle(CurrentDrawingIndex, Drawings(0).StyleArray(Ctr).StyleName, CInt(Drawings(0).StyleArray(Ctr).LineStyle))
						Dim stylecount2 As Integer = UBound(Drawings(CurrentDrawingIndex).StyleArray)
						stylechanged(Ctr) = stylecount2 
						Drawings(CurrentDrawingIndex).StyleArray(stylecount2).StyleName = Drawings(CurrentDrawingIndex).StyleArray(stylecount2).StyleName
						Drawings(CurrentDrawingIndex).StyleArray(stylecount2).Offset = Drawings(0).StyleArray(Ctr).Offset
						Drawings(CurrentDrawingIndex).StyleArray(stylecount2).FillType = Drawings(0).StyleArray(Ctr).FillType
						Drawings(CurrentDrawingIndex).StyleArray(stylecount2).FillStyle = Drawings(0).StyleArray(Ctr).FillStyle
						Drawings(CurrentDrawingIndex).StyleArray(stylecount2).FillColor = Drawings(0).StyleArray(Ctr).FillColor
						Drawings(CurrentDrawingIndex).StyleArray(stylecount2).StyleWidth = Drawings(0).StyleArray(Ctr).StyleWidth
						Drawings(CurrentDrawingIndex).StyleArray(stylecount2).StyleHeight = Drawings(0).StyleArray(Ctr).StyleHeight
						Drawings(CurrentDrawingIndex).StyleArray(stylecount2).StyleSolidType = Drawings(0).StyleArray(Ctr).StyleSolidType
					End If
				Next Ctr

				' The object array grows by the source's upper bound, and existing objects keep
				' their indices.
				Dim UBEndArray As Integer = UBound(Drawings(CurrentDrawingIndex).ObjectArray)
				ReDim Preserve Drawings(CurrentDrawingIndex).ObjectArray(UBEndArray + UBound(Drawings(0).ObjectArray))
				
				Dim Cn As Integer
				' Copying starts at source index 10, so source entries 0 to 9 are not merged. Cn =
				' Ctr + UBEndArray - 9, so with UBEndArray 50, source object 10 lands at 51 and
				' source object 30 at 71.
				For Ctr = 10 To UBound(Drawings(0).ObjectArray)
				Cn = Ctr + UBEndArray - 9
					Drawings(CurrentDrawingIndex).ObjectArray(Cn) = Drawings(0).ObjectArray(Ctr)
					' Position is shifted by UBEndArray: with UBEndArray 50, a source Position of
					' 12 becomes 62.
					Drawings(CurrentDrawingIndex).ObjectArray(Cn).Position = Drawings(0).ObjectArray(Ctr).Position + UBEndArray
					' Objects with kc 6 are put on layer 0 and style 0. All others have their
					' layer and style translated through the maps built above.
					If Drawings(0).ObjectArray(Ctr).kc = 6 Then
						Drawings(CurrentDrawingIndex).ObjectArray(Cn).layer = 0
						Drawings(CurrentDrawingIndex).ObjectArray(Cn).Style = 0
					Else
						Drawings(CurrentDrawingIndex).ObjectArray(Cn).layer = layerschanged(Drawings(0).ObjectArray(Ctr).layer)
						Drawings(CurrentDrawingIndex).ObjectArray(Cn).Style = stylechanged(Drawings(0).ObjectArray(Ctr).Style)
					End If
					' Objects with kc 6 and a FontSize above 0 also get CopyTerrainObject, which
					' copies from the source object at Ctr to the new object at Cn.
					If Drawings(0).ObjectArray(Ctr).kc = 6 And Drawings(0).ObjectArray(Ctr).FontSize > 0 Then Call CopyTerrainObject(CurrentDrawingIndex, Cn, 0, Ctr)
				Next Ctr
				
				' Only the newly appended objects are scanned. For each kc 6 object, GetObjects
				' returns its members with the count in element 0. The object's text is then
				' emptied, and each member is re-added under its shifted number. With UBEndArray
				' 50, member 12 becomes object 53.
				For Ctr = UBEndArray + 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
					If Drawings(CurrentDrawingIndex).ObjectArray(Ctr).kc = 6 Then
						Dim figobjects(0) As Integer
						Call GetObjects(CurrentDrawingIndex, Ctr, figobjects)
						Drawings(CurrentDrawingIndex).ObjectArray(Ctr).text = ""
						Dim Ctr2 As Integer
						For Ctr2 = 1 To figobjects(0)
							Dim Objnumb As Integer = figobjects(Ctr2) + UBEndArray - 9
							Call AddToFigure2(CurrentDrawingIndex, Objnumb, Ctr)
						Next Ctr2
					End If
				Next Ctr
				
				' Bounding boxes are recomputed for every kc 6 object from index 10 up, including
				' those that were already in the drawing.
				For Ctr = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
					If Drawings(CurrentDrawingIndex).ObjectArray(Ctr).kc = 6 Then _
					Call UpdateFigureBoundingBox(CurrentDrawingIndex, Ctr)
				Next 
				' The last merged file's full path is stored and reused as the dialog's starting
				' folder next time.
				Talrarel.LastDrawingFolder = DWGFileNames
				Drawings(CurrentDrawingIndex).SaveFlag = True
				
			Next DWGFileNames
		Else
			' If the dialog is cancelled, the handler returns without redrawing or touching the
			' drawing.
			status = True : Exit Sub
		End If
		
		Drawings(CurrentDrawingIndex).SaveFlag = True
		Talrarel.View3dChanged(CurrentDrawingIndex) = True
		' Runs once, after all files are merged. It is given the picture box client size and the
		' drawing's scale and corner fields, before the lists, the tree and the drawing are
		' refreshed.
		Call GetMaxScreen(0, CurrentDrawingIndex, PictureBox1.ClientSize.Width, PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CornerZ)
		
		Call SetupLayersStyles(CurrentDrawingIndex)
		Call SetupDrawingTree(CurrentDrawingIndex, True)
		Call DrawDrawing(CurrentDrawingIndex)
		Call MasterControl(True)
		
exitsub:
		Exit Sub
		
showerror: 
		' ErrorHandler reports the error, and Resume exitsub then leaves the handler. Files merged
		' before the error stay in the drawing.
		Call ErrorHandler(Err, errnumber, "Merge Talrarel") : status = True
		Resume exitsub
	End Sub
	
	''' <summary>
	''' WriteDXF runs only when the save dialog returns OK. The default name is offered each time.
	''' </summary>
	Private Sub ExportAsDXFToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ExportAsDXFToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		SaveFileDialog1.Filter = "*.dxf (Talrarel Drawing)|*.dxf"
		SaveFileDialog1.FileName = "Un-titled.dxf"
		
		If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			Dim FName As String = SaveFileDialog1.FileName
			Call WriteDXF(FName, CurrentDrawingIndex)
		End If
		
	End Sub
	
	Private Sub PrintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles PrintToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call PrintActivate()
		
	End Sub
	
	''' <summary>
	''' The four recent-file items pass their position, 1 to 4, to FilesLoadedMenuClick.
	''' </summary>
	Private Sub File1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles File1ToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call FilesLoadedMenuClick(1)
		
	End Sub
	
	Private Sub File2ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles File2ToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call FilesLoadedMenuClick(2)
		
	End Sub
	
	Private Sub File3ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles File3ToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call FilesLoadedMenuClick(3)
		
	End Sub
	
	Private Sub File4ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles File4ToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call FilesLoadedMenuClick(4)
		
	End Sub
	
	Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ExitToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		' Closing the form runs its normal closing handling rather than ending the process
		' directly.
		Me.Close()
		
	End Sub
	
	''' <summary>
	''' These zoom and redraw items use the same ToolBarCommands codes as the toolbar buttons below:
	''' 3 fence, 4 last view, 5 all, 6 in, 7 out, 8 redraw.
	''' </summary>
	Private Sub ZoomInFenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomInFenceToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(3)
		
	End Sub
	
	Private Sub ViewWidthToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ViewWidthToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		' Uses code 2, the same as ViewSizeToolStripButton.
		Call CoordinatesClick(2)
		
	End Sub
	
	Private Sub LastViewToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles LastViewToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(4)
		
	End Sub
	
	Private Sub ZoomInToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomInToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(6)
		
	End Sub
	
	Private Sub ZoomOutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomOutToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(7)
		
	End Sub
	
	Private Sub RedrawToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles RedrawToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(8)
		
	End Sub
	
	Private Sub ZoomAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomAllToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(5)
		
	End Sub
	
	''' <summary>
	''' If the menu item is unchecked, shows the 3D window and starts Direct3D. On failure the check
	''' mark is removed again, so a later click retries. If the item is already checked, the window
	''' is only brought to the front.
	''' </summary>
	Private Sub View3dToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles View3dToolStripMenuItem.Click, View3dToolStripButton.Click
		Dim Status As Boolean
		
		If onerrflag Then On Error Resume Next
		' While RunRail is set, Timer1 is paused for the duration of the handler, and its earlier
		' state is restored at the end.
		If Talrarel.RunRail Then
			Status = Timer1.Enabled
			
			Timer1.Enabled = False
		End If
		If Not View3dToolStripMenuItem.Checked Then
			View3dToolStripMenuItem.Checked = True
			
			Form3d1.Show()
			If Talrarel.RunRail Then
				' Panel3 on the 3D form is shown only in RunRail mode.
				Form3d1.Panel3.Visible = True
			Else
				Form3d1.Panel3.Visible = False
			End If
			
			If Not Form3d1.Initialize3dGraphics(Form3d1.Handle) Then
				MessageBox.Show("Talrarel could not initialize DirectX Version 9c", "Create Direct3d Device", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				View3dToolStripMenuItem.Checked = False
			Else
				' View3d is set to True and a first frame is rendered only after the device was
				' created.
				Talrarel.View3d = True
				
				Form3d1.Render()
			End If
		End If
		Form3d1.BringToFront()
		If Talrarel.RunRail Then
			Timer1.Enabled = Status
		End If
	End Sub
	
	''' <summary>
	''' Switches between a single view and the multi-view layout. It does nothing before started is
	''' set.
	''' </summary>
	Private Sub SideViewsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SideViewsToolStripMenuItem.Click
		Dim Status As Boolean
		If onerrflag Then On Error Resume Next
		If Not started Then Exit Sub
		If Talrarel.RunRail Then
			Status = Timer1.Enabled
			Timer1.Enabled = False
		End If
		If SideViewsToolStripMenuItem.Checked Then
			SideViewsToolStripMenuItem.Checked = False
			Talrarel.Multiview = False
			PanelBottom.Visible = False
			ToolBarSideLeft.Visible = False
			ToolBarSideRight.Visible = False
			PanelTop.Height = PanelMain.Height
			PanelTop.Visible = True
		Else 
			SideViewsToolStripMenuItem.Checked = True
			Talrarel.Multiview = True
			PanelBottom.Visible = True
			ToolBarSideLeft.Visible = True
			ToolBarSideRight.Visible = True
			' A stored top-panel height of 0 defaults to half the main panel: a PanelMain height
			' of 600 gives 300. The value is then kept in PanelTopHeight for later use.
			If Talrarel.PanelTopHeight = 0 Then Talrarel.PanelTopHeight = CInt(PanelMain.Height / 2)
			PanelTop.Height = Talrarel.PanelTopHeight
			PanelLeft.Width = Talrarel.PanelLeftWidth
		End If
		
		' The layout is recomputed before redrawing, and SaveBackgrounds runs after the redraw, so
		' it works on the redrawn views.
		Call FormMainResize(False)
		
		Call DrawDrawing(CurrentDrawingIndex)
		Call SaveBackgrounds()
		
		If Talrarel.RunRail Then Timer1.Enabled = Status
	End Sub
	
	''' <summary>
	''' Shows or hides the drawing manager panel and its splitter. The tree is rebuilt only when the
	''' panel is shown.
	''' </summary>
	Private Sub DrawingManagerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles DrawingManagerToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		If DrawingManagerToolStripMenuItem.Checked Then
			DrawingManagerToolStripMenuItem.Checked = False
			Talrarel.DrawingManagerVisible = False
			SplitContainer2.Panel2.Visible = False
			Splitter1.Visible = False
		Else
			DrawingManagerToolStripMenuItem.Checked = True
			Talrarel.DrawingManagerVisible = True
			SplitContainer2.Panel2.Visible = True
			Splitter1.Visible = True
			
			Call SetupDrawingTree(CurrentDrawingIndex, True)
		End If
		' After either change the form is laid out again and fully refreshed.
		Call FormMainResize(True)
		Call TotalRefresh()
		
	End Sub
	
	Private Sub PreferencesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles PreferencesToolStripMenuItem.Click, UnitsToolStripButton.Click
		If onerrflag Then On Error Resume Next
		
		' The dialog is modal. MasterControl and the grid clear run after it closes, whatever the
		' dialog result, and Using disposes the form afterwards.
		Using Preferences1 As Preferences = New Preferences
			Preferences1.ShowDialog()
			
			Call MasterControl(True)
			Call DgvObject.ClearDGV()
		End Using
		
	End Sub
	
	''' <summary>
	''' Renumbers objects and figures in the current drawing after the user confirms with OK. Cancel
	''' does nothing.
	''' </summary>
	Private Sub OptimizeDrawingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OptimizeDrawingToolStripMenuItem.Click
		Dim Optimize As Integer
		
		If onerrflag Then On Error Resume Next
		Optimize = MsgBox("This procedure will reorganize Object and Figure Numbers in the drawing to reduce file size." & vbCr & vbCr & "The Object and Figure Numbers in the Drawing will be changed." & vbCr & vbCr & "It is recommended you make a back-up copy of the drawing before proceeding." & vbCr & vbCr & "Click OK to proceed with Optimizing.", MsgBoxStyle.OkCancel, "Optimize Drawing")
		
		If Optimize = MsgBoxResult.Ok Then
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			
			' dragflag is reset before optimizing.
			dragflag = 0
			
			' The undo point is saved before FileOptimize runs, so undo returns to the numbering
			' from before the optimization.
			Call SaveUndoAction("Optimize Drawing")
			Call FileOptimize(CurrentDrawingIndex)
			
			Call MasterControl(True)
			
			Call DrawDrawing(CurrentDrawingIndex)
			
		End If
	End Sub
	
	''' <summary>
	''' Writes window state and current settings to My.Settings and saves them at once. Clearing
	''' DefaultStartup in both places keeps them matching after the save.
	''' </summary>
	Private Sub SaveCurrentSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SaveCurrentSettingsToolStripMenuItem.Click
		
		If onerrflag Then On Error Resume Next
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		Call SaveWindowState(1)
		Call CopyMySettings(True)
		Talrarel.DefaultStartup = False
		My.Settings.DefaultStartup = False
		My.Settings.Save()
		
		' ToolStripManager.SaveSettings stores the toolstrip layout of this form separately from
		' My.Settings.
		ToolStripManager.SaveSettings(Me)
		Call SetupCursor()
		
	End Sub
	
	Private Sub SaveSettingsOnExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SaveSettingsOnExitToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		' The check mark is the source of the value, which is copied to Talrarel and My.Settings
		' and saved immediately.
		SaveSettingsOnExitToolStripMenuItem.Checked = Not (SaveSettingsOnExitToolStripMenuItem.Checked)
		Talrarel.SaveSetupOnExit = SaveSettingsOnExitToolStripMenuItem.Checked
		My.Settings.SaveSetupOnExit = Talrarel.SaveSetupOnExit
		Talrarel.DefaultStartup = False
		My.Settings.DefaultStartup = False
		My.Settings.Save()
		
	End Sub
	
	''' <summary>
	''' The file and zoom toolbar buttons use ToolBarCommands codes 10 new, 0 open, 1 save and 2
	''' print, plus the zoom codes shared with the View menu.
	''' </summary>
	Private Sub NewToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles NewToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(10)
		
	End Sub
	
	Private Sub OpenToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles OpenToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(0)
		
	End Sub
	
	Private Sub SaveToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles SaveToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(1)
		
	End Sub
	
	Private Sub PrintToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles PrintToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(2)
		
	End Sub
	
	Private Sub ZoomInFenceToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomInFenceToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(3)
		
	End Sub
	
	Private Sub ZoomLastToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomLastToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(4)
		
	End Sub
	
	Private Sub ZoomAllToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomAllToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(5)
		
	End Sub
	
	Private Sub ZoomInToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomInToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(6)
		
	End Sub
	
	Private Sub ZoomOutToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomOutToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(7)
		
	End Sub
	
	Private Sub RedrawToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles RedrawToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call ToolBarCommands(8)
		
	End Sub
	
	Private Sub ZoomInToolStripButton_MouseDown(ByVal sender As System.Object, ByVal e As MouseEventArgs) Handles ZoomInToolStripButton.MouseDown
		If onerrflag Then On Error Resume Next
		' A right click on Zoom In or Zoom Out calls SetZoomWindow with 1 or 2. A left click
		' reaches the Click handlers above instead.
		If e.Button = MouseButtons.Right Then
			Call SetZoomWindow(0, 1, True)
		End If
		
	End Sub
	
	Private Sub ZoomOutToolStripButton_MouseDown(ByVal sender As System.Object, ByVal e As MouseEventArgs) Handles ZoomOutToolStripButton.MouseDown
		If onerrflag Then On Error Resume Next
		If e.Button = MouseButtons.Right Then
			Call SetZoomWindow(0, 2, True)
		End If
		
	End Sub
    
	Private Sub CoordinateToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles CoordinateToolStripButton.Click
		If onerrflag Then On Error Resume Next
		' The coordinate toolbar buttons pass 0 for coordinates and 1 for deltas; code 2 is the
		' view size.
		Call CoordinatesClick(0)
		
	End Sub
	
	Private Sub DeltaToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles DeltaToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call CoordinatesClick(1)
		
	End Sub
	
	Private Sub ViewSizeToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ViewSizeToolStripButton.Click
		Call CoordinatesClick(2)
		
	End Sub
	
	Private Sub FileToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles FileToolStripMenuItem1.Click
		If onerrflag Then On Error Resume Next
		' Each toolbar item toggles its own check mark, and the matching toolstrip's visibility
		' then follows the new check state.
		FileToolStripMenuItem1.Checked = Not (FileToolStripMenuItem1.Checked)
		ToolStripFile.Visible = FileToolStripMenuItem1.Checked
        
	End Sub
	
	Private Sub ZoomToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ZoomToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		ZoomToolStripMenuItem.Checked = Not (ZoomToolStripMenuItem.Checked)
		ToolStripZoom.Visible = ZoomToolStripMenuItem.Checked
		
	End Sub
	
	Private Sub InstructionLineToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles InstructionLineToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		' Only the check mark is toggled here.
		InstructionLineToolStripMenuItem.Checked = Not (InstructionLineToolStripMenuItem.Checked)
		
	End Sub
	
	Private Sub GridSnapOrthoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles GridSnapOrthoToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		GridSnapOrthoToolStripMenuItem.Checked = Not (GridSnapOrthoToolStripMenuItem.Checked)
		ToolStripGrid.Visible = GridSnapOrthoToolStripMenuItem.Checked
		
	End Sub
	
	Private Sub CoordinatesViewSizeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles CoordinatesViewSizeToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		CoordinatesViewSizeToolStripMenuItem.Checked = Not (CoordinatesViewSizeToolStripMenuItem.Checked)
		ToolStripCoordinates.Visible = CoordinatesViewSizeToolStripMenuItem.Checked
		
	End Sub
	
	Private Sub DimensionsAutoToolsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles DimensionsAutoToolsToolStripMenuItem.Click
		If onerrflag Then On Error Resume Next
		DimensionsAutoToolsToolStripMenuItem.Checked = Not (DimensionsAutoToolsToolStripMenuItem.Checked)
		ToolStripDimensions.Visible = DimensionsAutoToolsToolStripMenuItem.Checked
		
	End Sub
	
	Private Sub ObjectNumbersToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles ObjectNumbersToolStripButton.Click
		If onerrflag Then On Error Resume Next
		' UpdateLabels gets 0 from the object-number button and 1 from the figure-number button.
		Call UpdateLabels(0)
		
	End Sub
	
	Private Sub FigueNumbersToolStripButton_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles FigueNumbersToolStripButton.Click
		If onerrflag Then On Error Resume Next
		Call UpdateLabels(1)
		
	End Sub
End Class
