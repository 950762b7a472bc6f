#Region "Imports"
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Color
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Windows.Forms.ToolStripItemDisplayStyle
Imports System.IO
Imports System.Xml.Serialization
#End Region

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.ToolStripMenuItem4, Me.CopyToClipboardToolStripMenuItem, Me.PasteToolStripMenuItem, Me.ToolStripSeparator26, Me.DeleteToolStripMenuItem, Me.ToolStripSeparator19, Me.BringToFrontToolStripMenuItem, Me.SendToBackToolStripMenuItem, Me.ToolStripSeparator20, Me.InputObjectNumberToolStripMenuItem, Me.LastDrawingToolToolStripMenuItem, Me.SelectAllObjectsToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        '
        'UndoToolStripMenuItem
        '
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.UndoToolStripMenuItem.Text = "&Undo"
        '
        'RedoToolStripMenuItem
        '
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Q), System.Windows.Forms.Keys)
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.RedoToolStripMenuItem.Text = "&Redo"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(228, 6)
        '
        'CopyToClipboardToolStripMenuItem
        '
        Me.CopyToClipboardToolStripMenuItem.Name = "CopyToClipboardToolStripMenuItem"
        Me.CopyToClipboardToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToClipboardToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.CopyToClipboardToolStripMenuItem.Text = "&Copy to Clipboard"
        '
        'PasteToolStripMenuItem
        '
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.PasteToolStripMenuItem.Text = "&Paste"
        '
        'ToolStripSeparator26
        '
        Me.ToolStripSeparator26.Name = "ToolStripSeparator26"
        Me.ToolStripSeparator26.Size = New System.Drawing.Size(228, 6)
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Delete), System.Windows.Forms.Keys)
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.DeleteToolStripMenuItem.Text = "&Delete"
        '
        'ToolStripSeparator19
        '
        Me.ToolStripSeparator19.Name = "ToolStripSeparator19"
        Me.ToolStripSeparator19.Size = New System.Drawing.Size(228, 6)
        '
        'BringToFrontToolStripMenuItem
        '
        Me.BringToFrontToolStripMenuItem.Name = "BringToFrontToolStripMenuItem"
        Me.BringToFrontToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.BringToFrontToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.BringToFrontToolStripMenuItem.Text = "Bring to &Front"
        '
        'SendToBackToolStripMenuItem
        '
        Me.SendToBackToolStripMenuItem.Name = "SendToBackToolStripMenuItem"
        Me.SendToBackToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.B), System.Windows.Forms.Keys)
        Me.SendToBackToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.SendToBackToolStripMenuItem.Text = "Send to &Back"
        '
        'ToolStripSeparator20
        '
        Me.ToolStripSeparator20.Name = "ToolStripSeparator20"
        Me.ToolStripSeparator20.Size = New System.Drawing.Size(228, 6)
        '
        'InputObjectNumberToolStripMenuItem
        '
        Me.InputObjectNumberToolStripMenuItem.Name = "InputObjectNumberToolStripMenuItem"
        Me.InputObjectNumberToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.I), System.Windows.Forms.Keys)
        Me.InputObjectNumberToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.InputObjectNumberToolStripMenuItem.Text = "&Input Object Number..."
        '
        'LastDrawingToolToolStripMenuItem
        '
        Me.LastDrawingToolToolStripMenuItem.Name = "LastDrawingToolToolStripMenuItem"
        Me.LastDrawingToolToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.LastDrawingToolToolStripMenuItem.Text = "Last Drawing &Tool"
        Me.LastDrawingToolToolStripMenuItem.Visible = False
        '
        'SelectAllObjectsToolStripMenuItem
        '
        Me.SelectAllObjectsToolStripMenuItem.Name = "SelectAllObjectsToolStripMenuItem"
        Me.SelectAllObjectsToolStripMenuItem.Size = New System.Drawing.Size(231, 22)
        Me.SelectAllObjectsToolStripMenuItem.Text = "Se&lect All Objects"
        Me.SelectAllObjectsToolStripMenuItem.Visible = False
        '
        'ViewToolStripMenuItem
        '
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomInFenceToolStripMenuItem, Me.ViewWidthToolStripMenuItem, Me.LastViewToolStripMenuItem, Me.ZoomInToolStripMenuItem, Me.ZoomOutToolStripMenuItem, Me.ToolStripMenuItem5, Me.RedrawToolStripMenuItem, Me.ZoomAllToolStripMenuItem, Me.ZoomtoObjectToolStripMenuItem, Me.DrawingToolbarHomeToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(45, 20)
        Me.ViewToolStripMenuItem.Text = "&View"
        Me.ViewToolStripMenuItem.Visible = False
        '
        'ZoomInFenceToolStripMenuItem
        '
        Me.ZoomInFenceToolStripMenuItem.Name = "ZoomInFenceToolStripMenuItem"
        Me.ZoomInFenceToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.ZoomInFenceToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.ZoomInFenceToolStripMenuItem.Text = "Zoom in &Fence"
        '
        'ViewWidthToolStripMenuItem
        '
        Me.ViewWidthToolStripMenuItem.Name = "ViewWidthToolStripMenuItem"
        Me.ViewWidthToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F3
        Me.ViewWidthToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.ViewWidthToolStripMenuItem.Text = "&View Width..."
        '
        'LastViewToolStripMenuItem
        '
        Me.LastViewToolStripMenuItem.Name = "LastViewToolStripMenuItem"
        Me.LastViewToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F4
        Me.LastViewToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.LastViewToolStripMenuItem.Text = "&Last View"
        '
        'ZoomInToolStripMenuItem
        '
        Me.ZoomInToolStripMenuItem.Name = "ZoomInToolStripMenuItem"
        Me.ZoomInToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F5
        Me.ZoomInToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.ZoomInToolStripMenuItem.Text = "Zoom &In (bigger)"
        '
        'ZoomOutToolStripMenuItem
        '
        Me.ZoomOutToolStripMenuItem.Name = "ZoomOutToolStripMenuItem"
        Me.ZoomOutToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F6
        Me.ZoomOutToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.ZoomOutToolStripMenuItem.Text = "Zoom &Out (smaller)"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(239, 6)
        '
        'RedrawToolStripMenuItem
        '
        Me.RedrawToolStripMenuItem.Name = "RedrawToolStripMenuItem"
        Me.RedrawToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F7
        Me.RedrawToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.RedrawToolStripMenuItem.Text = "&Re-draw all Views"
        '
        'ZoomAllToolStripMenuItem
        '
        Me.ZoomAllToolStripMenuItem.Name = "ZoomAllToolStripMenuItem"
        Me.ZoomAllToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F8
        Me.ZoomAllToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.ZoomAllToolStripMenuItem.Text = "&Show all Objects"
        '
        'ZoomtoObjectToolStripMenuItem
        '
        Me.ZoomtoObjectToolStripMenuItem.Enabled = False
        Me.ZoomtoObjectToolStripMenuItem.Name = "ZoomtoObjectToolStripMenuItem"
        Me.ZoomtoObjectToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F9
        Me.ZoomtoObjectToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.ZoomtoObjectToolStripMenuItem.Text = "Zoom &to Object"
        '
        'DrawingToolbarHomeToolStripMenuItem
        '
        Me.DrawingToolbarHomeToolStripMenuItem.Name = "DrawingToolbarHomeToolStripMenuItem"
        Me.DrawingToolbarHomeToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.DrawingToolbarHomeToolStripMenuItem.Size = New System.Drawing.Size(242, 22)
        Me.DrawingToolbarHomeToolStripMenuItem.Text = "Drawing Toolbar Home"
        Me.DrawingToolbarHomeToolStripMenuItem.Visible = False
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.View3dToolStripMenuItem, Me.SideViewsToolStripMenuItem, Me.DrawingManagerToolStripMenuItem, Me.ToolStripMenuItem7, Me.ShapeBuilderToolStripMenuItem, Me.InsertPictureToolStripMenuItem, Me.ToolBarsToolStripMenuItem, Me.ToolStripMenuItem6, Me.PreferencesToolStripMenuItem, Me.OptimizeDrawingToolStripMenuItem, Me.CheckForUpdatesToolStripMenuItem9, Me.ToolStripMenuItem8, Me.SaveCurrentSettingsToolStripMenuItem, Me.SaveSettingsOnExitToolStripMenuItem, Me.testFileToolStripMenuItem})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(61, 20)
        Me.OptionsToolStripMenuItem.Text = "&Options"
        '
        'View3dToolStripMenuItem
        '
        Me.View3dToolStripMenuItem.Name = "View3dToolStripMenuItem"
        Me.View3dToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.View3dToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.View3dToolStripMenuItem.Text = "3&D View..."
        '
        'SideViewsToolStripMenuItem
        '
        Me.SideViewsToolStripMenuItem.Name = "SideViewsToolStripMenuItem"
        Me.SideViewsToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.E), System.Windows.Forms.Keys)
        Me.SideViewsToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.SideViewsToolStripMenuItem.Text = "&Side Views"
        '
        'DrawingManagerToolStripMenuItem
        '
        Me.DrawingManagerToolStripMenuItem.Name = "DrawingManagerToolStripMenuItem"
        Me.DrawingManagerToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.DrawingManagerToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.DrawingManagerToolStripMenuItem.Text = "Drawing Manager"
        Me.DrawingManagerToolStripMenuItem.Visible = False
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.W), System.Windows.Forms.Keys)
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(216, 22)
        Me.ToolStripMenuItem7.Text = "&Work Sheet..."
        '
        'ShapeBuilderToolStripMenuItem
        '
        Me.ShapeBuilderToolStripMenuItem.Name = "ShapeBuilderToolStripMenuItem"
        Me.ShapeBuilderToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.L), System.Windows.Forms.Keys)
        Me.ShapeBuilderToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.ShapeBuilderToolStripMenuItem.Text = "Shape Bui&lder..."
        '
        'InsertPictureToolStripMenuItem
        '
        Me.InsertPictureToolStripMenuItem.Name = "InsertPictureToolStripMenuItem"
        Me.InsertPictureToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.R), System.Windows.Forms.Keys)
        Me.InsertPictureToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.InsertPictureToolStripMenuItem.Text = "&Insert Picture..."
        '
        'ToolBarsToolStripMenuItem
        '
        Me.ToolBarsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem1, Me.ZoomToolStripMenuItem, Me.LayerAndStylePropertiesToolStripMenuItem, Me.InstructionLineToolStripMenuItem, Me.GridSnapOrthoToolStripMenuItem, Me.LabelsToolStripMenuItem, Me.CoordinatesViewSizeToolStripMenuItem, Me.DimensionsAutoToolsToolStripMenuItem})
        Me.ToolBarsToolStripMenuItem.Name = "ToolBarsToolStripMenuItem"
        Me.ToolBarsToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.ToolBarsToolStripMenuItem.Text = "Tool Bars"
        Me.ToolBarsToolStripMenuItem.Visible = False
        '
        'FileToolStripMenuItem1
        '
        Me.FileToolStripMenuItem1.Name = "FileToolStripMenuItem1"
        Me.FileToolStripMenuItem1.Size = New System.Drawing.Size(217, 22)
        Me.FileToolStripMenuItem1.Text = "File and Print"
        '
        'ZoomToolStripMenuItem
        '
        Me.ZoomToolStripMenuItem.Name = "ZoomToolStripMenuItem"
        Me.ZoomToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.ZoomToolStripMenuItem.Text = "&Zoom View Size"
        '
        'LayerAndStylePropertiesToolStripMenuItem
        '
        Me.LayerAndStylePropertiesToolStripMenuItem.Name = "LayerAndStylePropertiesToolStripMenuItem"
        Me.LayerAndStylePropertiesToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.LayerAndStylePropertiesToolStripMenuItem.Text = "&Layer and Style Properties"
        '
        'InstructionLineToolStripMenuItem
        '
        Me.InstructionLineToolStripMenuItem.Name = "InstructionLineToolStripMenuItem"
        Me.InstructionLineToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.InstructionLineToolStripMenuItem.Text = "&Instruction Line"
        '
        'GridSnapOrthoToolStripMenuItem
        '
        Me.GridSnapOrthoToolStripMenuItem.Name = "GridSnapOrthoToolStripMenuItem"
        Me.GridSnapOrthoToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.GridSnapOrthoToolStripMenuItem.Text = "&Grid, Snap, Ortho"
        '
        'LabelsToolStripMenuItem
        '
        Me.LabelsToolStripMenuItem.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.LabelsToolStripMenuItem.Name = "LabelsToolStripMenuItem"
        Me.LabelsToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.LabelsToolStripMenuItem.Text = "&Auto Tools, Display Labels"
        '
        'CoordinatesViewSizeToolStripMenuItem
        '
        Me.CoordinatesViewSizeToolStripMenuItem.Name = "CoordinatesViewSizeToolStripMenuItem"
        Me.CoordinatesViewSizeToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.CoordinatesViewSizeToolStripMenuItem.Text = "&Coordinates, View Size"
        '
        'DimensionsAutoToolsToolStripMenuItem
        '
        Me.DimensionsAutoToolsToolStripMenuItem.Name = "DimensionsAutoToolsToolStripMenuItem"
        Me.DimensionsAutoToolsToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.DimensionsAutoToolsToolStripMenuItem.Text = "Auto-&Dimension "
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(213, 6)
        '
        'PreferencesToolStripMenuItem
        '
        Me.PreferencesToolStripMenuItem.Name = "PreferencesToolStripMenuItem"
        Me.PreferencesToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.PreferencesToolStripMenuItem.Text = "&Preferences..."
        '
        'OptimizeDrawingToolStripMenuItem
        '
        Me.OptimizeDrawingToolStripMenuItem.Name = "OptimizeDrawingToolStripMenuItem"
        Me.OptimizeDrawingToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.OptimizeDrawingToolStripMenuItem.Text = "&Optimize Drawing..."
        '
        'CheckForUpdatesToolStripMenuItem9
        '
        Me.CheckForUpdatesToolStripMenuItem9.Name = "CheckForUpdatesToolStripMenuItem9"
        Me.CheckForUpdatesToolStripMenuItem9.Size = New System.Drawing.Size(216, 22)
        Me.CheckForUpdatesToolStripMenuItem9.Text = "Check for U&pdates..."
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(213, 6)
        '
        'SaveCurrentSettingsToolStripMenuItem
        '
        Me.SaveCurrentSettingsToolStripMenuItem.Name = "SaveCurrentSettingsToolStripMenuItem"
        Me.SaveCurrentSettingsToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.SaveCurrentSettingsToolStripMenuItem.Text = "&Save Current Settings"
        '
        'SaveSettingsOnExitToolStripMenuItem
        '
        Me.SaveSettingsOnExitToolStripMenuItem.Name = "SaveSettingsOnExitToolStripMenuItem"
        Me.SaveSettingsOnExitToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.SaveSettingsOnExitToolStripMenuItem.Text = "Save Settings on &Exit"
        '
        'testFileToolStripMenuItem
        '
        Me.testFileToolStripMenuItem.Name = "testFileToolStripMenuItem"
        Me.testFileToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.testFileToolStripMenuItem.Text = "test"
        Me.testFileToolStripMenuItem.Visible = False
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpContentsToolStripMenuItem, Me.PDFManualToolStripMenuItem, Me.TalrarelcomSupportToolStripMenuItem, Me.ToolStripSeparator13, Me.AboutGartariaToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(45, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        Me.HelpToolStripMenuItem.Visible = False
        '
        'HelpContentsToolStripMenuItem
        '
        Me.HelpContentsToolStripMenuItem.Name = "HelpContentsToolStripMenuItem"
        Me.HelpContentsToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.HelpContentsToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.HelpContentsToolStripMenuItem.Text = "Help &Contents..."
        '
        'PDFManualToolStripMenuItem
        '
        Me.PDFManualToolStripMenuItem.Name = "PDFManualToolStripMenuItem"
        Me.PDFManualToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.PDFManualToolStripMenuItem.Text = "&Manual PDF Format..."
        '
        'TalrarelcomSupportToolStripMenuItem
        '
        Me.TalrarelcomSupportToolStripMenuItem.Name = "TalrarelcomSupportToolStripMenuItem"
        Me.TalrarelcomSupportToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.TalrarelcomSupportToolStripMenuItem.Text = "trackplan.example Support..."
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(192, 6)
        '
        'AboutGartariaToolStripMenuItem
        '
        Me.AboutGartariaToolStripMenuItem.Name = "AboutGartariaToolStripMenuItem"
        Me.AboutGartariaToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.AboutGartariaToolStripMenuItem.Text = "&About Talrarel..."
        '
        'ToolStripFile
        '
        Me.ToolStripFile.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ToolStripFile.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripFile.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripFile.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripButton, Me.OpenToolStripButton, Me.SaveToolStripButton, Me.PrintToolStripButton, Me.HelpToolStripDropDownButton1})
        Me.ToolStripFile.Location = New System.Drawing.Point(7, 5)
        Me.ToolStripFile.Name = "ToolStripFile"
        Me.ToolStripFile.Size = New System.Drawing.Size(124, 25)
        Me.ToolStripFile.TabIndex = 5
        '
        'NewToolStripButton
        '
        Me.NewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NewToolStripButton.Image = CType(resources.GetObject("NewToolStripButton.Image"), System.Drawing.Image)
        Me.NewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripButton.Name = "NewToolStripButton"
        Me.NewToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.NewToolStripButton.Text = "&New"
        Me.NewToolStripButton.ToolTipText = "New Drawing"
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = CType(resources.GetObject("OpenToolStripButton.Image"), System.Drawing.Image)
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OpenToolStripButton.Text = "&Open"
        Me.OpenToolStripButton.ToolTipText = "Open Drawing..."
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = CType(resources.GetObject("SaveToolStripButton.Image"), System.Drawing.Image)
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SaveToolStripButton.Text = "&Save"
        Me.SaveToolStripButton.ToolTipText = "Save Drawing"
        '
        'PrintToolStripButton
        '
        Me.PrintToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PrintToolStripButton.Image = CType(resources.GetObject("PrintToolStripButton.Image"), System.Drawing.Image)
        Me.PrintToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrintToolStripButton.Name = "PrintToolStripButton"
        Me.PrintToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.PrintToolStripButton.Text = "&Print"
        Me.PrintToolStripButton.ToolTipText = "Print Drawing..."
        '
        'HelpToolStripDropDownButton1
        '
        Me.HelpToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowHelpToolStripMenuItem, Me.ShowPDFManualToolStripMenuItem, Me.TalrarelcomToolStripMenuItem, Me.ToolStripSeparator2, Me.AboutTalrarelToolStripMenuItem})
        Me.HelpToolStripDropDownButton1.Image = CType(resources.GetObject("HelpToolStripDropDownButton1.Image"), System.Drawing.Image)
        Me.HelpToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.White
        Me.HelpToolStripDropDownButton1.Name = "HelpToolStripDropDownButton1"
        Me.HelpToolStripDropDownButton1.Size = New System.Drawing.Size(29, 22)
        Me.HelpToolStripDropDownButton1.Text = "ToolStripDropDownButton1"
        Me.HelpToolStripDropDownButton1.ToolTipText = "Help Options"
        '
        'ShowHelpToolStripMenuItem
        '
        Me.ShowHelpToolStripMenuItem.Name = "ShowHelpToolStripMenuItem"
        Me.ShowHelpToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.ShowHelpToolStripMenuItem.Text = "Show Help..."
        '
        'ShowPDFManualToolStripMenuItem
        '
        Me.ShowPDFManualToolStripMenuItem.Name = "ShowPDFManualToolStripMenuItem"
        Me.ShowPDFManualToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.ShowPDFManualToolStripMenuItem.Text = "Show PDF Manual..."
        '
        'TalrarelcomToolStripMenuItem
        '
        Me.TalrarelcomToolStripMenuItem.Name = "TalrarelcomToolStripMenuItem"
        Me.TalrarelcomToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.TalrarelcomToolStripMenuItem.Text = "trackplan.example Support..."
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(189, 6)
        '
        'AboutTalrarelToolStripMenuItem
        '
        Me.AboutTalrarelToolStripMenuItem.Name = "AboutTalrarelToolStripMenuItem"
        Me.AboutTalrarelToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.AboutTalrarelToolStripMenuItem.Text = "About Talrarel..."
        '
        'ToolStripZoom
        '
        Me.ToolStripZoom.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripZoom.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripZoom.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZoomInFenceToolStripButton, Me.ZoomLastToolStripButton, Me.ZoomAllToolStripButton, Me.ZoomInToolStripButton, Me.ZoomOutToolStripButton, Me.ZoomPanToolStripButton, Me.RedrawToolStripButton})
        Me.ToolStripZoom.Location = New System.Drawing.Point(190, 5)
        Me.ToolStripZoom.Name = "ToolStripZoom"
        Me.ToolStripZoom.Size = New System.Drawing.Size(141, 25)
        Me.ToolStripZoom.TabIndex = 1
        '
        'ZoomInFenceToolStripButton
        '
        Me.ZoomInFenceToolStripButton.CheckOnClick = True
        Me.ZoomInFenceToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomInFenceToolStripButton.Image = CType(resources.GetObject("ZoomInFenceToolStripButton.Image"), System.Drawing.Image)
        Me.ZoomInFenceToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomInFenceToolStripButton.Name = "ZoomInFenceToolStripButton"
        Me.ZoomInFenceToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomInFenceToolStripButton.Text = "ToolStripButton1"
        Me.ZoomInFenceToolStripButton.ToolTipText = "Zoom in Fence"
        '
        'ZoomLastToolStripButton
        '
        Me.ZoomLastToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomLastToolStripButton.Image = CType(resources.GetObject("ZoomLastToolStripButton.Image"), System.Drawing.Image)
        Me.ZoomLastToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomLastToolStripButton.Name = "ZoomLastToolStripButton"
        Me.ZoomLastToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomLastToolStripButton.Text = "ToolStripButton2"
        Me.ZoomLastToolStripButton.ToolTipText = "Last View"
        '
        'ZoomAllToolStripButton
        '
        Me.ZoomAllToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomAllToolStripButton.Image = CType(resources.GetObject("ZoomAllToolStripButton.Image"), System.Drawing.Image)
        Me.ZoomAllToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomAllToolStripButton.Name = "ZoomAllToolStripButton"
        Me.ZoomAllToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomAllToolStripButton.Text = "ToolStripButton3"
        Me.ZoomAllToolStripButton.ToolTipText = "Show All Objects"
        '
        'ZoomInToolStripButton
        '
        Me.ZoomInToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomInToolStripButton.Image = CType(resources.GetObject("ZoomInToolStripButton.Image"), System.Drawing.Image)
        Me.ZoomInToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomInToolStripButton.Name = "ZoomInToolStripButton"
        Me.ZoomInToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomInToolStripButton.Text = "ToolStripButton4"
        Me.ZoomInToolStripButton.ToolTipText = "Zoom In (bigger)"
        '
        'ZoomOutToolStripButton
        '
        Me.ZoomOutToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomOutToolStripButton.Image = CType(resources.GetObject("ZoomOutToolStripButton.Image"), System.Drawing.Image)
        Me.ZoomOutToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ZoomOutToolStripButton.Name = "ZoomOutToolStripButton"
        Me.ZoomOutToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomOutToolStripButton.Text = "ToolStripButton5"
        Me.ZoomOutToolStripButton.ToolTipText = "Zoom Out (smaller)"
        '
        'ZoomPanToolStripButton
        '
        Me.ZoomPanToolStripButton.CheckOnClick = True
        Me.ZoomPanToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ZoomPanToolStripButton.Image = CType(resources.GetObject("ZoomPanToolStripButton.Image"), System.Drawing.Image)
        Me.ZoomPanToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ZoomPanToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.ZoomPanToolStripButton.Name = "ZoomPanToolStripButton"
        Me.ZoomPanToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ZoomPanToolStripButton.Text = "ToolStripButton1"
        Me.ZoomPanToolStripButton.ToolTipText = "Drag Screen"
        Me.ZoomPanToolStripButton.Visible = False
        '
        'RedrawToolStripButton
        '
        Me.RedrawToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RedrawToolStripButton.Image = CType(resources.GetObject("RedrawToolStripButton.Image"), System.Drawing.Image)
        Me.RedrawToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RedrawToolStripButton.Name = "RedrawToolStripButton"
        Me.RedrawToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.RedrawToolStripButton.Text = "ToolStripButton6"
        Me.RedrawToolStripButton.ToolTipText = "Re-draw All Views"
        '
        'ToolStripGrid
        '
        Me.ToolStripGrid.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripGrid.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripGrid.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GridToolStripButton, Me.GridIncrementToolStripButton, Me.ToolStripSeparator4, Me.SnapToolStripButton, Me.SnapIncrementToolStripButton, Me.ToolStripSeparator5, Me.OrthoToolStripButton, Me.OrthoAngleToolStripButton})
        Me.ToolStripGrid.Location = New System.Drawing.Point(360, 5)
        Me.ToolStripGrid.Name = "ToolStripGrid"
        Me.ToolStripGrid.Size = New System.Drawing.Size(234, 25)
        Me.ToolStripGrid.TabIndex = 3
        '
        'GridToolStripButton
        '
        Me.GridToolStripButton.CheckOnClick = True
        Me.GridToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.GridToolStripButton.Image = CType(resources.GetObject("GridToolStripButton.Image"), System.Drawing.Image)
        Me.GridToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.GridToolStripButton.Name = "GridToolStripButton"
        Me.GridToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.GridToolStripButton.Text = "ToolStripButton8"
        Me.GridToolStripButton.ToolTipText = "Grid On/Off"
        '
        'GridIncrementToolStripButton
        '
        Me.GridIncrementToolStripButton.AutoSize = False
        Me.GridIncrementToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.GridIncrementToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.GridIncrementToolStripButton.Name = "GridIncrementToolStripButton"
        Me.GridIncrementToolStripButton.Size = New System.Drawing.Size(50, 22)
        Me.GridIncrementToolStripButton.Text = "999,999"
        Me.GridIncrementToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.GridIncrementToolStripButton.ToolTipText = "Enter Grid Increment..."
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'SnapToolStripButton
        '
        Me.SnapToolStripButton.CheckOnClick = True
        Me.SnapToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SnapToolStripButton.Image = CType(resources.GetObject("SnapToolStripButton.Image"), System.Drawing.Image)
        Me.SnapToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.SnapToolStripButton.Name = "SnapToolStripButton"
        Me.SnapToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.SnapToolStripButton.Text = "ToolStripButton10"
        Me.SnapToolStripButton.ToolTipText = "Snap On/Off"
        '
        'SnapIncrementToolStripButton
        '
        Me.SnapIncrementToolStripButton.AutoSize = False
        Me.SnapIncrementToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.SnapIncrementToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SnapIncrementToolStripButton.Name = "SnapIncrementToolStripButton"
        Me.SnapIncrementToolStripButton.Size = New System.Drawing.Size(50, 22)
        Me.SnapIncrementToolStripButton.Text = "999,999"
        Me.SnapIncrementToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.SnapIncrementToolStripButton.ToolTipText = "Enter Snap Increment..."
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 25)
        '
        'OrthoToolStripButton
        '
        Me.OrthoToolStripButton.CheckOnClick = True
        Me.OrthoToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OrthoToolStripButton.Image = CType(resources.GetObject("OrthoToolStripButton.Image"), System.Drawing.Image)
        Me.OrthoToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OrthoToolStripButton.Name = "OrthoToolStripButton"
        Me.OrthoToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.OrthoToolStripButton.Text = "ToolStripButton12"
        Me.OrthoToolStripButton.ToolTipText = "Ortho On/Off "
        '
        'OrthoAngleToolStripButton
        '
        Me.OrthoAngleToolStripButton.AutoSize = False
        Me.OrthoAngleToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.OrthoAngleToolStripButton.Image = CType(resources.GetObject("OrthoAngleToolStripButton.Image"), System.Drawing.Image)
        Me.OrthoAngleToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OrthoAngleToolStripButton.Name = "OrthoAngleToolStripButton"
        Me.OrthoAngleToolStripButton.RightToLeftAutoMirrorImage = True
        Me.OrthoAngleToolStripButton.Size = New System.Drawing.Size(50, 22)
        Me.OrthoAngleToolStripButton.Text = "1360.000"
        Me.OrthoAngleToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.OrthoAngleToolStripButton.ToolTipText = "Enter Ortho Angle..."
        '
        'ToolStripLabels
        '
        Me.ToolStripLabels.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripLabels.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripLabels.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.View3dToolStripButton, Me.Runrail, Me.ShapeBuilderToolStripButton, Me.PicturesToolStripButton, Me.ToolStripSeparator12, Me.AutoFindToolStripButton, Me.AutoAlignToolStripButton1, Me.AutoTrimToolStripButton1, Me.ToolStripSeparator10, Me.ObjectNumbersToolStripButton, Me.FigueNumbersToolStripButton, Me.RadiusToolStripButton, Me.EndPointsToolStripButton, Me.ElevationsToolStripButton, Me.TerrainToolStripButton})
        Me.ToolStripLabels.Location = New System.Drawing.Point(7, 39)
        Me.ToolStripLabels.Name = "ToolStripLabels"
        Me.ToolStripLabels.Size = New System.Drawing.Size(320, 25)
        Me.ToolStripLabels.TabIndex = 7
        '
        'View3dToolStripButton
        '
        Me.View3dToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.View3dToolStripButton.Image = CType(resources.GetObject("View3dToolStripButton.Image"), System.Drawing.Image)
        Me.View3dToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.View3dToolStripButton.Name = "View3dToolStripButton"
        Me.View3dToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.View3dToolStripButton.Text = "ToolStripButton9"
        Me.View3dToolStripButton.ToolTipText = "3D View..."
        '
        'Runrail
        '
        Me.Runrail.CheckOnClick = True
        Me.Runrail.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Runrail.Image = CType(resources.GetObject("Runrail.Image"), System.Drawing.Image)
        Me.Runrail.ImageTransparentColor = System.Drawing.Color.White
        Me.Runrail.Name = "Runrail"
        Me.Runrail.Size = New System.Drawing.Size(23, 22)
        Me.Runrail.ToolTipText = "Runrail On/Off"
        '
        'ShapeBuilderToolStripButton
        '
        Me.ShapeBuilderToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShapeBuilderToolStripButton.Image = CType(resources.GetObject("ShapeBuilderToolStripButton.Image"), System.Drawing.Image)
        Me.ShapeBuilderToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.ShapeBuilderToolStripButton.Name = "ShapeBuilderToolStripButton"
        Me.ShapeBuilderToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ShapeBuilderToolStripButton.ToolTipText = "Shape Builder..."
        '
        'PicturesToolStripButton
        '
        Me.PicturesToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PicturesToolStripButton.Image = CType(resources.GetObject("PicturesToolStripButton.Image"), System.Drawing.Image)
        Me.PicturesToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.PicturesToolStripButton.Name = "PicturesToolStripButton"
        Me.PicturesToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.PicturesToolStripButton.Text = "PicturesToolStripButton"
        Me.PicturesToolStripButton.ToolTipText = "Insert Picture..."
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        Me.ToolStripSeparator12.Size = New System.Drawing.Size(6, 25)
        '
        'AutoFindToolStripButton
        '
        Me.AutoFindToolStripButton.CheckOnClick = True
        Me.AutoFindToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AutoFindToolStripButton.Image = CType(resources.GetObject("AutoFindToolStripButton.Image"), System.Drawing.Image)
        Me.AutoFindToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.AutoFindToolStripButton.Name = "AutoFindToolStripButton"
        Me.AutoFindToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.AutoFindToolStripButton.Text = "Auto-Find"
        Me.AutoFindToolStripButton.ToolTipText = "Auto-Find On/Off"
        '
        'AutoAlignToolStripButton1
        '
        Me.AutoAlignToolStripButton1.CheckOnClick = True
        Me.AutoAlignToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AutoAlignToolStripButton1.Image = CType(resources.GetObject("AutoAlignToolStripButton1.Image"), System.Drawing.Image)
        Me.AutoAlignToolStripButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AutoAlignToolStripButton1.ImageTransparentColor = System.Drawing.Color.White
        Me.AutoAlignToolStripButton1.Name = "AutoAlignToolStripButton1"
        Me.AutoAlignToolStripButton1.Size = New System.Drawing.Size(26, 22)
        Me.AutoAlignToolStripButton1.ToolTipText = "Auto-Align On/Off"
        '
        'AutoTrimToolStripButton1
        '
        Me.AutoTrimToolStripButton1.CheckOnClick = True
        Me.AutoTrimToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AutoTrimToolStripButton1.Image = CType(resources.GetObject("AutoTrimToolStripButton1.Image"), System.Drawing.Image)
        Me.AutoTrimToolStripButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AutoTrimToolStripButton1.ImageTransparentColor = System.Drawing.Color.White
        Me.AutoTrimToolStripButton1.Name = "AutoTrimToolStripButton1"
        Me.AutoTrimToolStripButton1.Size = New System.Drawing.Size(26, 22)
        Me.AutoTrimToolStripButton1.ToolTipText = "Auto-Trim On/Off"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 25)
        '
        'ObjectNumbersToolStripButton
        '
        Me.ObjectNumbersToolStripButton.CheckOnClick = True
        Me.ObjectNumbersToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ObjectNumbersToolStripButton.Image = CType(resources.GetObject("ObjectNumbersToolStripButton.Image"), System.Drawing.Image)
        Me.ObjectNumbersToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ObjectNumbersToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.ObjectNumbersToolStripButton.Name = "ObjectNumbersToolStripButton"
        Me.ObjectNumbersToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ObjectNumbersToolStripButton.ToolTipText = "Object Numbers Show/Hide"
        '
        'FigueNumbersToolStripButton
        '
        Me.FigueNumbersToolStripButton.CheckOnClick = True
        Me.FigueNumbersToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FigueNumbersToolStripButton.Image = CType(resources.GetObject("FigueNumbersToolStripButton.Image"), System.Drawing.Image)
        Me.FigueNumbersToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FigueNumbersToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.FigueNumbersToolStripButton.Name = "FigueNumbersToolStripButton"
        Me.FigueNumbersToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.FigueNumbersToolStripButton.ToolTipText = "Figure Numbers Show/Hide"
        '
        'RadiusToolStripButton
        '
        Me.RadiusToolStripButton.CheckOnClick = True
        Me.RadiusToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RadiusToolStripButton.Image = CType(resources.GetObject("RadiusToolStripButton.Image"), System.Drawing.Image)
        Me.RadiusToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.RadiusToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.RadiusToolStripButton.Name = "RadiusToolStripButton"
        Me.RadiusToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.RadiusToolStripButton.ToolTipText = "Circle Radius Show/Hide"
        '
        'EndPointsToolStripButton
        '
        Me.EndPointsToolStripButton.CheckOnClick = True
        Me.EndPointsToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.EndPointsToolStripButton.Image = CType(resources.GetObject("EndPointsToolStripButton.Image"), System.Drawing.Image)
        Me.EndPointsToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.EndPointsToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.EndPointsToolStripButton.Name = "EndPointsToolStripButton"
        Me.EndPointsToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.EndPointsToolStripButton.ToolTipText = "End Points  Show/Hide"
        '
        'ElevationsToolStripButton
        '
        Me.ElevationsToolStripButton.CheckOnClick = True
        Me.ElevationsToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ElevationsToolStripButton.Image = CType(resources.GetObject("ElevationsToolStripButton.Image"), System.Drawing.Image)
        Me.ElevationsToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ElevationsToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.ElevationsToolStripButton.Name = "ElevationsToolStripButton"
        Me.ElevationsToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ElevationsToolStripButton.ToolTipText = "Elevation and Grades Show/Hide"
        '
        'TerrainToolStripButton
        '
        Me.TerrainToolStripButton.CheckOnClick = True
        Me.TerrainToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TerrainToolStripButton.Image = CType(resources.GetObject("TerrainToolStripButton.Image"), System.Drawing.Image)
        Me.TerrainToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TerrainToolStripButton.Name = "TerrainToolStripButton"
        Me.TerrainToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.TerrainToolStripButton.ToolTipText = "Terrain Show/Hide"
        '
        'ToolBarButton1
        '
        Me.ToolBarButton1.ImageIndex = 28
        Me.ToolBarButton1.Name = "ToolBarButton1"
        '
        'DrawingToolbarButtonList
        '
        Me.DrawingToolbarButtonList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.DrawingToolbarButtonList.ImageSize = New System.Drawing.Size(16, 16)
        Me.DrawingToolbarButtonList.TransparentColor = System.Drawing.Color.Transparent
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ToolStripLabels)
        Me.Panel1.Controls.Add(Me.ToolStripFile)
        Me.Panel1.Controls.Add(Me.ToolStripGrid)
        Me.Panel1.Controls.Add(Me.ToolStripZoom)
        Me.Panel1.Location = New System.Drawing.Point(3, 10)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(638, 75)
        Me.Panel1.TabIndex = 118
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.ToolStripDimensions)
        Me.Panel5.Controls.Add(Me.ToolStripCoordinates)
        Me.Panel5.Location = New System.Drawing.Point(11, 507)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(630, 37)
        Me.Panel5.TabIndex = 119
        '
        'SplitContainer2
        '
        Me.SplitContainer2.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer2.Location = New System.Drawing.Point(13, 11)
        Me.SplitContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer2.Panel1.Controls.Add(Me.PanelMain)
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel1)
        Me.SplitContainer2.Panel1.Controls.Add(Me.Panel5)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.SplitContainer2.Panel2.Controls.Add(Me.TabControl2)
        Me.SplitContainer2.Panel2.Controls.Add(Me.PropertiesPb)
        Me.SplitContainer2.Size = New System.Drawing.Size(872, 557)
        Me.SplitContainer2.SplitterDistance = 644
        Me.SplitContainer2.SplitterWidth = 6
        Me.SplitContainer2.TabIndex = 121
        '
        'PropertiesPb
        '
        Me.PropertiesPb.Dock = System.Windows.Forms.DockStyle.Top
        Me.PropertiesPb.Location = New System.Drawing.Point(0, 0)
        Me.PropertiesPb.Name = "PropertiesPb"
        Me.PropertiesPb.Size = New System.Drawing.Size(222, 24)
        Me.PropertiesPb.TabIndex = 28
        Me.PropertiesPb.TabStop = False
        '
        'PictureBox4
        '
        Me.PictureBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox4.Location = New System.Drawing.Point(1108, 234)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(100, 50)
        Me.PictureBox4.TabIndex = 1
        Me.PictureBox4.TabStop = False
        '
        'TreeViewMenu
        '
        Me.TreeViewMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TreeViewMenuHelp, Me.ToolStripSeparator21, Me.TreeViewMenuZoomtoObject, Me.ToolStripSeparator1, Me.TreeViewMenuDeleteObject, Me.TreeViewMenuDeleteFromFigure, Me.TreeViewMenuDeleteFigureDefinition, Me.TreeViewMenuFillChildFigures, Me.TreeViewMenuMergeChildFigures, Me.ToolStripSeparator28, Me.TreeViewMenuPicturePaint, Me.TreeViewMenuProfile, Me.TreeViewMenuSep1, Me.TreeViewMenuUndo, Me.TreeViewMenuRedo, Me.TreeViewMenuSep2, Me.TreeViewMenuBringToFront, Me.TreeViewMenuSendToBack})
        Me.TreeViewMenu.Name = "TreeViewMenu"
        Me.TreeViewMenu.Size = New System.Drawing.Size(199, 320)
        '
        'TreeViewMenuHelp
        '
        Me.TreeViewMenuHelp.Name = "TreeViewMenuHelp"
        Me.TreeViewMenuHelp.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuHelp.Text = "Help..."
        '
        'ToolStripSeparator21
        '
        Me.ToolStripSeparator21.Name = "ToolStripSeparator21"
        Me.ToolStripSeparator21.Size = New System.Drawing.Size(195, 6)
        '
        'TreeViewMenuZoomtoObject
        '
        Me.TreeViewMenuZoomtoObject.Name = "TreeViewMenuZoomtoObject"
        Me.TreeViewMenuZoomtoObject.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuZoomtoObject.Text = "Zoom to Object"
        Me.TreeViewMenuZoomtoObject.ToolTipText = "Zoom to Object"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(195, 6)
        '
        'TreeViewMenuDeleteObject
        '
        Me.TreeViewMenuDeleteObject.Name = "TreeViewMenuDeleteObject"
        Me.TreeViewMenuDeleteObject.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuDeleteObject.Text = "Delete Object"
        '
        'TreeViewMenuDeleteFromFigure
        '
        Me.TreeViewMenuDeleteFromFigure.Name = "TreeViewMenuDeleteFromFigure"
        Me.TreeViewMenuDeleteFromFigure.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuDeleteFromFigure.Text = "Remove From Figure"
        '
        'TreeViewMenuDeleteFigureDefinition
        '
        Me.TreeViewMenuDeleteFigureDefinition.Name = "TreeViewMenuDeleteFigureDefinition"
        Me.TreeViewMenuDeleteFigureDefinition.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuDeleteFigureDefinition.Text = "Delete Figure Definition"
        '
        'TreeViewMenuFillChildFigures
        '
        Me.TreeViewMenuFillChildFigures.Name = "TreeViewMenuFillChildFigures"
        Me.TreeViewMenuFillChildFigures.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuFillChildFigures.Text = "Fill Child Figures"
        '
        'TreeViewMenuMergeChildFigures
        '
        Me.TreeViewMenuMergeChildFigures.Name = "TreeViewMenuMergeChildFigures"
        Me.TreeViewMenuMergeChildFigures.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuMergeChildFigures.Text = "Merge Child Figures"
        '
        'ToolStripSeparator28
        '
        Me.ToolStripSeparator28.Name = "ToolStripSeparator28"
        Me.ToolStripSeparator28.Size = New System.Drawing.Size(195, 6)
        '
        'TreeViewMenuPicturePaint
        '
        Me.TreeViewMenuPicturePaint.Name = "TreeViewMenuPicturePaint"
    End Sub

End Class
