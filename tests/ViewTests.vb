' The views, layers and styles, dialogs and settings as FormMain's handlers drive them. FormMain is
' not shown here: its start belongs to the start test.
Public Class ViewTests
    ' Drawing 1: a line (0,0)-(50,10) on layer 1 and a line (0,-1.2)-(50,-1.2) on layer 0 (style 0,
    ' 0.01 wide), view 100 wide at the origin.
    Private Shared Function Setup() As FormMain
        onerrflag = True : onerrflag2 = True
        CurrentDrawingIndex = 1
        NewDrawing(1, False)
        With Drawings(1)
            ReDim Preserve .LayerArray(1)
            .LayerArray(1) = .LayerArray(0) : .LayerArray(1).layername = "Track" : .LayerArray(1).DisplayIndex = 1
            .StyleArray(0).StyleSolidType = 0 : .StyleArray(0).StyleWidth = 0.01 ' boxes widen by the style's width
        End With
        Dim o As ObjectType, row As Integer
        o.kc = 1 : o.x2 = 50 : o.y2 = 10 : o.layer = 1 : o.color = Color.Black.ToArgb
        SaveObject(o, 3, row, False, "", False, 1)
        o.y1 = -1.2 : o.y2 = -1.2 : o.layer = 0
        SaveObject(o, 3, row, False, "", False, 1)
        Drawings(1).DrawScreen.CRScale = 100
        Return Global.Gartaria.My.MyProject.Forms.FormMain
    End Function

    <Fact>
    Public Sub ZoomButtonsAndFenceMoveTheView()
        Dim f = Setup()
        Dim hw As Single = f.PictureBox1.ClientSize.Height / f.PictureBox1.ClientSize.Width
        With Drawings(1).DrawScreen
            f.ZoomInToolStripButton.PerformClick()
            Assert.Equal(100 / 1.3!, .CRScale, 3)
            Assert.Equal(.CRScale * 0.15!, .CornerX, 3)
            Assert.Equal(.CRScale * hw * 0.15!, .CornerY, 3)
            f.ZoomOutToolStripButton.PerformClick()
            Assert.Equal(100, .CRScale, 3)
            Assert.Equal(0, .CornerX, 3)
            ' Last view goes back to the zoomed-in view, and again to this one.
            f.ZoomLastToolStripButton.PerformClick()
            Assert.Equal(100 / 1.3!, .CRScale, 3)
            f.ZoomLastToolStripButton.PerformClick()
            Assert.Equal(100, .CRScale, 3)
            ' Show all: the boxes' extents (about 50 by 11), 20% wider than the wider fit, centred.
            f.ZoomAllToolStripButton.PerformClick()
            Dim o = Drawings(1).ObjectArray
            Dim w As Single = o(10).bx2 - o(10).bx1, h As Single = o(10).by2 - o(11).by1
            Dim scale As Single = If(w / h > 1 / hw, w * 1.2!, h * 1.2! / hw)
            Assert.Equal(scale, .CRScale, 2)
            Assert.Equal(o(10).bx1 + w / 2 - scale / 2, .CornerX, 2)
            ' Fence from (10, 20) to (30, 10): fitted to the view with a margin, centred on (20, 15).
            zoomx1 = 10 : zoomy1 = 20 : zoomx2 = 30 : zoomy2 = 10
            MouseDownViewType = 0 : ZoomCommandStep = 2
            CommandZoomInFence(False)
            scale = If(2 > 1 / hw, 20, 10 / hw)
            scale += 4 * scale * hw / 30
            Assert.Equal(scale, .CRScale, 2)
            Assert.Equal(20 - scale / 2, .CornerX, 2)
            Assert.Equal(15 - scale * hw / 2, .CornerY, 2)
            ' A wheel notch up after the fence zooms in by an eighth about the point under the pointer.
            Dim cw As Integer = f.PictureBox1.ClientSize.Width, px As Integer = 40, py As Integer = 30
            Dim ux As Single = .CornerX + px * .CRScale / cw, uy As Single = .CornerY + (cw * hw - py) * .CRScale / cw
            GetType(FormMain).GetMethod("VScroll1_MouseWheel", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.PictureBox1, New MouseEventArgs(MouseButtons.None, 0, px, py, 120)})
            Assert.Equal(scale * 7 / 8, .CRScale, 2)
            Assert.Equal(ux, .CornerX + px * .CRScale / cw, 2)
            Assert.Equal(uy, .CornerY + (cw * hw - py) * .CRScale / cw, 2)
        End With
    End Sub

    <Fact>
    Public Sub ZoomToObjectFromTheDrawingTreeMenu()
        Dim f = Setup()
        HighlightObject = 10
        f.TreeViewMenuZoomtoObject.PerformClick()
        ' The line's box (about 50 by 10) is doubled in its limiting direction and centred.
        Dim wh As Single = f.PictureBox1.ClientSize.Width / f.PictureBox1.ClientSize.Height
        Dim o As ObjectType = Drawings(1).ObjectArray(10)
        Dim w As Single = o.bx2 - o.bx1, h As Single = o.by2 - o.by1
        Dim scale As Single = If(w / h > wh, 2 * w, 2 * h * wh)
        With Drawings(1).DrawScreen
            Assert.Equal(scale, .CRScale, 2)
            Assert.Equal(o.bx1 + w / 2 - scale / 2, .CornerX, 2)
        End With
        HighlightObject = 0
    End Sub

    <Fact>
    Public Sub SideViewButtonsZoomTheirView()
        Dim f = Setup()
        Dim click = Sub(b As ToolBarButton) GetType(FormMain).GetMethod("ToolBarSideLeft_ButtonClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, {f.ToolBarSideLeft, New ToolBarButtonClickEventArgs(b)})
        With Drawings(1).DrawScreen
            .SideLeftScale = 20
            click(f.SideLeftZoomIn)
            Assert.Equal(15, .SideLeftScale, 3)
            click(f.SideLeftZoomOut)
            Assert.Equal(15 * 1.25!, .SideLeftScale, 3)
            ' Show all fits the boxes' x extent (the lines are flat in z), 20% wider, centred.
            click(f.SideLeftZoomAll)
            Dim o As ObjectType = Drawings(1).ObjectArray(10)
            Assert.Equal((o.bx2 - o.bx1) * 1.2!, .SideLeftScale, 3)
            Assert.Equal((o.bx1 + o.bx2) / 2 - .SideLeftScale / 2, .SideCornerX, 3)
        End With
    End Sub

    <Fact>
    Public Sub GridSnapAndOrthoValuesTypedInTheirBox()
        Dim f = Setup()
        Drawings(1).DrawScreen.Units = 2 ' inches; values are held in feet
        For Each entry In {(f.GridIncrementToolStripButton, "12"), (f.SnapIncrementToolStripButton, "6"), (f.OrthoAngleToolStripButton, "30")}
            entry.Item1.PerformClick()
            f.tText1.Text = entry.Item2
            f.tText1.tTextBoxClose() ' as Enter does
        Next
        With Drawings(1).DrawScreen
            Assert.Equal(1, .GridIncrement, 4)
            Assert.Equal(0.5!, .SnapIncrement, 4)
            Assert.Equal(30, .OrthoAngle, 4)
            ' Snap rounds each coordinate to the increment.
            Dim x As Single = 1.13, y As Single = -0.4, z As Single = 0.1
            MakeSnap(x, y, z)
            Assert.Equal({1.0!, -0.5!, 0}, {x, y, z})
            ' Ortho angle 30 (clockwise from the y axis) allows the directions at 60, 150, 240 and
            ' 330 degrees from the x axis; the cursor at about 11 degrees goes onto 330, keeping its
            ' distance from the press point.
            MasterCol = 34 : MouseDownViewType = 0
            x = 1 : y = 0.2
            MakeOrtho(x, y, z, 0, 0, 0)
            Dim d As Single = Math.Sqrt(1.04)
            Assert.Equal(d * Math.Cos(Math.PI / 6), x, 4)
            Assert.Equal(-d * Math.Sin(Math.PI / 6), y, 4)
        End With
    End Sub

    <Fact>
    Public Sub ViewSizeIsTypedInTheInputToolbar()
        Dim f = Setup()
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each tb In Application.OpenForms.OfType(Of InputToolbar).Where(Function(x) x.Visible).ToList()
                                   t.Stop()
                                   tb.TextFtIn1.Text = "24" : tb.TextFtIn2.Text = "-2" : tb.TextFtIn3.Text = "-3"
                                   tb.Button1.PerformClick()
                               Next
                           End Sub
        ' A window that stands for the main form: it takes input again once the toolbar has gone.
        Using owner As New Form
            owner.Show()
            t.Start()
            f.ViewSizeToolStripButton.PerformClick()
            t.Dispose()
            Assert.True(owner.Enabled)
        End Using
        Assert.Equal({24.0!, -2.0!, -3.0!}, {Drawings(1).DrawScreen.CRScale, Drawings(1).DrawScreen.CornerX, Drawings(1).DrawScreen.CornerY})
    End Sub

    <Fact>
    Public Sub HiddenLayerIsNeitherDrawnNorFound()
        Setup()
        Using host As New Form
            Dim tree As TreeView = LayerTree(host)
            ' The third zone of the node's signal hides the layer, the first shows it again.
            Dim b As Rectangle = GetLayerNode(tree, 1).Bounds
            LayersTreeViewMouseClickSub(New MouseEventArgs(MouseButtons.Left, 1, b.Left + 25, b.Top + 5, 0), tree, Drawings(1).LayerArray, 1)
            Assert.Equal(0, Drawings(1).LayerArray(1).Visible)
            FindMouseDownX = 25 : FindMouseDownY = 5 : MouseDownViewType = 0 : NoFindRow = 0 : NoFindFigure = 0
            FindObject(13, 99, exitflag)
            Assert.True(exitflag)
            ' Layer 1's line passes (0.5, 0.1), pixel (100, 40); layer 0's stays.
            Dim shown = Render(New Bitmap(250, 200))
            Assert.Equal(0, shown.GetPixel(100, 40).A)
            Assert.NotEqual(0, shown.GetPixel(100, 170).A)
            LayersTreeViewMouseClickSub(New MouseEventArgs(MouseButtons.Left, 1, b.Left + 5, b.Top + 5, 0), tree, Drawings(1).LayerArray, 1)
            Assert.Equal(1, Drawings(1).LayerArray(1).Visible)
            Assert.NotEqual(0, Render(New Bitmap(250, 200)).GetPixel(100, 40).A)
        End Using
    End Sub

    <Fact>
    Public Sub DraggedLayerGoesBeforeOrUnderTheLayerItIsDroppedOn()
        Setup()
        Using host As New Form
            Dim tree As TreeView = LayerTree(host)
            ' The top quarter of Layer 0 puts Track before it; its middle takes Layer 0 under Track.
            DragLayer(tree, 1, 0, 1)
            Assert.Equal({0, 1}, {Drawings(1).LayerArray(1).DisplayIndex, Drawings(1).LayerArray(0).DisplayIndex})
            DragLayer(tree, 0, 1, GetLayerNode(tree, 1).Bounds.Height \ 2)
            Assert.Equal({-1, 1}, {Drawings(1).LayerArray(1).Parent, Drawings(1).LayerArray(0).Parent})
        End Using
    End Sub

    <Fact>
    Public Sub CurrentLayerStaysWhenTheLayerTreeIsRebuiltOrItsNodeDragged()
        Setup()
        Using host As New Form
            Dim tree As TreeView = LayerTree(host)
            AddHandler tree.AfterSelect, Sub(s, e) LayersTreeViewAfterSelectSub(s, e, 1) ' as FormMain's tree
            tree.SelectedNode = GetLayerNode(tree, 0)
            ' EditLayers OK or Cancel, a drag, Undo and EditStyles OK rebuild the tree so.
            FillTreeview(tree, Drawings(1).LayerArray)
            Assert.Equal(0S, Drawings(1).DrawScreen.Layer)
            ' The current layer's own node dragged under Track.
            tree.SelectedNode = GetLayerNode(tree, 0)
            DragLayer(tree, 0, 1, GetLayerNode(tree, 1).Bounds.Height - 1)
            Assert.Equal(0S, Drawings(1).DrawScreen.Layer)
        End Using
    End Sub

    <Fact>
    Public Sub ClickBelowTheLayersChangesNoLayer()
        Setup()
        Using host As New Form
            Dim tree As TreeView = LayerTree(host)
            ' In the signal's third zone, but below the last node.
            Dim b As Rectangle = GetLayerNode(tree, 1).Bounds
            LayersTreeViewMouseClickSub(New MouseEventArgs(MouseButtons.Left, 1, b.Left + 25, tree.ClientSize.Height - 5, 0), tree, Drawings(1).LayerArray, 1)
            Assert.Equal(1, Drawings(1).LayerArray(0).Visible)
            Assert.Equal(1, Drawings(1).LayerArray(1).Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DeletingALayerKeepsTheCurrentLayerAndTheLastLayers3dSettings()
        Setup()
        CreateNewLayer(1, "Yard", Color.Black.ToArgb)
        Drawings(1).DrawScreen.Layer = 2
        ' The editor deletes Track and is closed with OK; its message box is answered OK.
        Dim t As New Timer With {.Interval = 100}, ok As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each dlg In Application.OpenForms.OfType(Of EditLayers).Where(Function(x) x.Visible).ToList()
                                   t.Stop()
                                   dlg.LayerEditorTreeView.SelectedNode = GetLayerNode(dlg.LayerEditorTreeView, 1)
                                   dlg.Button5.PerformClick()
                                   dlg.Button1.PerformClick()
                               Next
                           End Sub
        AddHandler ok.Tick, Sub()
                                For Each m In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible AndAlso x.GetType().Name = "MessageBoxForm").ToList()
                                    m.Controls.OfType(Of Button).First(Function(x) x.Text.Replace("&", "") = "OK").PerformClick()
                                Next
                            End Sub
        t.Start() : ok.Start()
        ' As Edit Layers... opens the editor.
        CancelTreeviewDoubleClick = False
        LayerTreeViewClickSub()
        t.Dispose() : ok.Dispose()
        Assert.Equal({"Layer 0", "Yard"}, Drawings(1).LayerArray.Select(Function(l) l.layername))
        ' Yard is still the current layer, and keeps its 3D wires.
        Assert.Equal(1S, Drawings(1).DrawScreen.Layer)
        Assert.True(Drawings(1).Screen3d(1).Wires)
    End Sub

    ' The drawing's layer tree, shown on a form of its own.
    Private Shared Function LayerTree(host As Form) As TreeView
        Dim tree As New TreeView With {.Dock = DockStyle.Fill}
        host.Controls.Add(tree)
        FillTreeview(tree, Drawings(1).LayerArray)
        host.Show()
        Application.DoEvents()
        Return tree
    End Function

    ' Drags the layer's node over the target's node, offsetY pixels below its top, and drops it.
    Private Shared Sub DragLayer(tree As TreeView, layer As Integer, target As Integer, offsetY As Integer)
        Dim b As Rectangle = GetLayerNode(tree, target).Bounds
        Dim p As Point = tree.PointToScreen(New Point(b.Left + 5, b.Top + offsetY))
        Dim e As New DragEventArgs(New DataObject(GetLayerNode(tree, layer)), 1, p.X, p.Y, DragDropEffects.Move, DragDropEffects.Move)
        LayersTreeViewDragOverSub(tree, e, tree)
        LayersTreeViewDragDropSub(tree, e, tree, Drawings(1).LayerArray)
    End Sub

    ' The top view, 2.5 units over 250 pixels at the corner (-0.5, -1.5). (Under Mono the lowest
    ' rows of so small a unit once failed the visibility test.)
    Private Shared Function Render(bmp As Bitmap) As Bitmap
        Dim box As BoxType
        box.X1 = -0.5 : box.X2 = 2 : box.Y1 = -1.5 : box.Y2 = 0.5
        With Drawings(1).DrawScreen
            .CRScale = 2.5 : .CornerX = -0.5 : .CornerY = -1.5
        End With
        Using g = Graphics.FromImage(bmp)
            DrawWindow(0, g, 1, Drawings(1).DrawScreen, 250, 200, box, False, False)
        End Using
        Return bmp
    End Function

    <Fact>
    Public Sub StyleWidthReachesTheDrawnLines()
        Setup()
        ' Layer 0's line lies at y = -1.2: pixel row 170 of 200.
        Dim thickness = Function(b As Bitmap) Enumerable.Range(160, 20).Count(Function(y) b.GetPixel(100, y).A > 0)
        Assert.InRange(thickness(Render(New Bitmap(250, 200))), 1, 2)
        Drawings(1).StyleArray(0).StyleWidth = 0.05 ' 5 pixels at 100 pixels a unit
        Assert.InRange(thickness(Render(New Bitmap(250, 200))), 5, 7)
        ' A side view of width 0 draws nothing and spoils nothing: zoomed, the same graphics shows
        ' the lines on z = 0 across its middle.
        Using bmp As New Bitmap(250, 200), g = Graphics.FromImage(bmp)
            Dim box As BoxType
            For Each scale As Single In {0, 50}
                With Drawings(1).DrawScreen
                    .SideLeftScale = scale : .SideCornerX = -0.5 : .SideLeftCornerZ = -20
                    box.X1 = -0.5 : box.X2 = scale - 0.5 : box.Z1 = -20 : box.Z2 = scale * 0.8! - 20
                End With
                DrawWindow(1, g, 1, Drawings(1).DrawScreen, 250, 200, box, False, False)
            Next
            Assert.NotEqual(0, bmp.GetPixel(125, 100).A)
        End Using
    End Sub

    ' A style of fill type 5 draws a slanted line over each segment of the object, the last one
    ' too: layer 0's line is cut every 0.3 from x = 50 down to 0.2, then at its end, 0; the last
    ' segment's line runs from (0, -1.2) to (0.2, -0.6), pixels (50, 170) to (70, 110).
    <Fact>
    Public Sub OffsetStyleDrawsTheLastSegmentsLine()
        Setup()
        Drawings(1).StyleArray(0).FillType = 5 : Drawings(1).StyleArray(0).Offset = 0.3
        Dim shown = Render(New Bitmap(250, 200))
        Assert.True(Enumerable.Range(135, 20).Any(Function(y) shown.GetPixel(58, y).A > 0))
    End Sub

    <Fact>
    Public Sub PreferencesReachTalrarelAndSettingsComeBack()
        Setup()
        Dim old As (Integer, Single) = (Talrarel.BackgroundColor, Talrarel.TalrarelFontSize)
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each p In Application.OpenForms.OfType(Of Preferences).Where(Function(x) x.Visible).ToList()
                                   t.Stop()
                                   p.ComboBox1.SelectedIndex = 2 ' metres
                                   p.NumericUpDown1.Value = 11
                                   p.Button1.PerformClick()
                               Next
                           End Sub
        t.Start()
        ' As Options - Preferences opens it (the menu then sets the tools up, which wants a started
        ' program).
        Using p As New Preferences
            p.ShowDialog()
        End Using
        t.Dispose()
        Assert.Equal(3, Drawings(1).DrawScreen.Units)
        Assert.Equal(11.0!, Talrarel.TalrarelFontSize)
        ' Written to the settings and read back, as Save Current Settings and the next start do.
        Talrarel.BackgroundColor = Color.Khaki.ToArgb
        CustomColor(3) = 12345
        CopyMySettings(True)
        Talrarel.BackgroundColor = 0 : Talrarel.TalrarelFontSize = 0 : CustomColor(3) = 0
        CopyMySettings(False)
        Assert.Equal(Color.Khaki.ToArgb, Talrarel.BackgroundColor)
        Assert.Equal(11.0!, Talrarel.TalrarelFontSize)
        Assert.Equal(12345, CustomColor(3))
        Talrarel.BackgroundColor = old.Item1 : Talrarel.TalrarelFontSize = old.Item2
        Global.Gartaria.My.MySettingsProperty.Settings.Reload()
    End Sub

    <Fact>
    Public Sub SettingsSavedAtOnceKeepTheirDefaultValues()
        Dim f = Setup(), settings = Global.Gartaria.My.MySettingsProperty.Settings
        ' Options - Save Settings on Exit saves the settings at once; the next start reads them.
        f.SaveSettingsOnExitToolStripMenuItem.PerformClick()
        settings.Reload()
        Assert.Equal("DejaVu Sans", settings.FontName)
        Assert.Equal("Black|-16777216", settings.CustomColor0)
        f.SaveSettingsOnExitToolStripMenuItem.PerformClick()
    End Sub

    ' The layer, style, picture, shape-builder and colour dialogs paint their background from the
    ' dark colour at the bottom to the light one at the top.
    <Fact>
    Public Sub DialogBackgroundRunsFromDarkToLight()
        Talrarel.CrBackColorDark = Color.DimGray : Talrarel.CrBackColorLight = Color.Gainsboro
        Using bmp As New Bitmap(40, 100), g = Graphics.FromImage(bmp)
            DrawGradientFill(g)
            Assert.InRange(CInt(bmp.GetPixel(20, 1).R), 210, 220)
            Assert.InRange(CInt(bmp.GetPixel(20, 98).R), 105, 115)
        End Using
    End Sub
End Class
