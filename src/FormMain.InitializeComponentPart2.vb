Imports System.Drawing.Printing
Imports System.Collections.Generic
Imports System.Windows.Forms


Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart2()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        '
        'Runrail_UnCouple
        '
        Me.Runrail_UnCouple.ToolTipText = "Un-couple Cars"
        '
        'Runrail_CarSize
        '
        Me.Runrail_CarSize.ImageIndex = 23
        Me.Runrail_CarSize.Name = "Runrail_CarSize"
        Me.Runrail_CarSize.ToolTipText = "Runrail Properties..."
        '
        'Runrail_ResetTurnouts
        '
        Me.Runrail_ResetTurnouts.ImageIndex = 27
        Me.Runrail_ResetTurnouts.Name = "Runrail_ResetTurnouts"
        Me.Runrail_ResetTurnouts.ToolTipText = "Find all Turnouts"
        '
        'Runrail_Help
        '
        Me.Runrail_Help.ImageIndex = 40
        Me.Runrail_Help.Name = "Runrail_Help"
        Me.Runrail_Help.ToolTipText = "Show Help..."
        Me.Runrail_Help.Visible = False
        '
        'HScroll1
        '
        Me.HScroll1.Location = New System.Drawing.Point(12, 152)
        Me.HScroll1.Maximum = 101
        Me.HScroll1.Minimum = 1
        Me.HScroll1.Name = "HScroll1"
        Me.HScroll1.Size = New System.Drawing.Size(173, 18)
        Me.HScroll1.TabIndex = 25
        Me.HScroll1.Value = 50
        '
        'VScroll1
        '
        Me.VScroll1.Location = New System.Drawing.Point(296, -3)
        Me.VScroll1.Maximum = 101
        Me.VScroll1.Minimum = 1
        Me.VScroll1.Name = "VScroll1"
        Me.VScroll1.Size = New System.Drawing.Size(17, 83)
        Me.VScroll1.TabIndex = 26
        Me.VScroll1.Value = 50
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.ObjectsTab)
        Me.TabControl2.Controls.Add(Me.LayersTab)
        Me.TabControl2.Controls.Add(Me.FiguresTab)
        Me.TabControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl2.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControl2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl2.ItemSize = New System.Drawing.Size(62, 25)
        Me.TabControl2.Location = New System.Drawing.Point(0, 24)
        Me.TabControl2.Multiline = True
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(222, 533)
        Me.TabControl2.TabIndex = 27
        Me.TabControl2.TabStop = False
        '
        'ObjectsTab
        '
        Me.ObjectsTab.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ObjectsTab.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ObjectsTab.Controls.Add(Me.DrawingTreeToolStrip)
        Me.ObjectsTab.Controls.Add(Me.Splitter2)
        Me.ObjectsTab.Controls.Add(Me.Panel3)
        Me.ObjectsTab.Controls.Add(Me.TreeView1)
        Me.ObjectsTab.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ObjectsTab.Location = New System.Drawing.Point(4, 29)
        Me.ObjectsTab.Name = "ObjectsTab"
        Me.ObjectsTab.Size = New System.Drawing.Size(214, 500)
        Me.ObjectsTab.TabIndex = 1
        Me.ObjectsTab.Text = "Objects"
        '
        'DrawingTreeToolStrip
        '
        Me.DrawingTreeToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UpdateToolStripButton, Me.AutoUpdateToolStripButton})
        Me.DrawingTreeToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.DrawingTreeToolStrip.Location = New System.Drawing.Point(0, 232)
        Me.DrawingTreeToolStrip.Name = "DrawingTreeToolStrip"
        Me.DrawingTreeToolStrip.Size = New System.Drawing.Size(212, 29)
        Me.DrawingTreeToolStrip.TabIndex = 12
        Me.DrawingTreeToolStrip.Text = "ToolStrip1"
        '
        'UpdateToolStripButton
        '
        Me.UpdateToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.UpdateToolStripButton.Image = CType(resources.GetObject("UpdateToolStripButton.Image"), System.Drawing.Image)
        Me.UpdateToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.UpdateToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.UpdateToolStripButton.Name = "UpdateToolStripButton"
        Me.UpdateToolStripButton.Size = New System.Drawing.Size(31, 26)
        Me.UpdateToolStripButton.ToolTipText = "Update Drawing Tree"
        '
        'AutoUpdateToolStripButton
        '
        Me.AutoUpdateToolStripButton.CheckOnClick = True
        Me.AutoUpdateToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AutoUpdateToolStripButton.Image = CType(resources.GetObject("AutoUpdateToolStripButton.Image"), System.Drawing.Image)
        Me.AutoUpdateToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.AutoUpdateToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.AutoUpdateToolStripButton.Name = "AutoUpdateToolStripButton"
        Me.AutoUpdateToolStripButton.Size = New System.Drawing.Size(31, 26)
        Me.AutoUpdateToolStripButton.ToolTipText = "Auto-Update Drawing Tree On/Off"
        '
        'Splitter2
        '
        Me.Splitter2.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Splitter2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter2.Location = New System.Drawing.Point(0, 226)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(212, 6)
        Me.Splitter2.TabIndex = 10
        Me.Splitter2.TabStop = False
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Splitter1)
        Me.Panel3.Controls.Add(Me.DgvObject)
        Me.Panel3.Controls.Add(Me.PictureBox3)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(212, 226)
        Me.Panel3.TabIndex = 9
        '
        'Splitter1
        '
        Me.Splitter1.BackColor = System.Drawing.SystemColors.InactiveCaption
        Me.Splitter1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter1.Location = New System.Drawing.Point(0, 72)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(212, 6)
        Me.Splitter1.TabIndex = 11
        Me.Splitter1.TabStop = False
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.Color.White
        Me.PictureBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.PictureBox3.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(212, 72)
        Me.PictureBox3.TabIndex = 0
        Me.PictureBox3.TabStop = False
        '
        'TreeView1
        '
        Me.TreeView1.AllowDrop = True
        Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView1.HideSelection = False
        Me.TreeView1.Location = New System.Drawing.Point(16, 278)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(53, 89)
        Me.TreeView1.TabIndex = 8
        Me.TreeView1.TabStop = False
        '
        'LayersTab
        '
        Me.LayersTab.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.LayersTab.Controls.Add(Me.SplitContainer1)
        Me.LayersTab.Location = New System.Drawing.Point(4, 29)
        Me.LayersTab.Name = "LayersTab"
        Me.LayersTab.Size = New System.Drawing.Size(214, 500)
        Me.LayersTab.TabIndex = 2
        Me.LayersTab.Text = "Properties"
        '
        'SplitContainer1
        '
        Me.SplitContainer1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.SplitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.SplitContainer1.Panel1.Controls.Add(Me.LayerPropertiesToolStrip1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.LayerPropertiesTreeView)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.SplitContainer1.Panel2.Controls.Add(Me.PropertiesEndCapsToolStrip)
        Me.SplitContainer1.Panel2.Controls.Add(Me.StylesList)
        Me.SplitContainer1.Size = New System.Drawing.Size(214, 500)
        Me.SplitContainer1.SplitterDistance = 200
        Me.SplitContainer1.SplitterWidth = 6
        Me.SplitContainer1.TabIndex = 32
        '
        'LayerPropertiesToolStrip1
        '
        Me.LayerPropertiesToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LayerPropertiesVisibleButton, Me.LayerPropertiesFrozenButton, Me.LayerPropertiesHiddenButton, Me.ToolStripSeparator31, Me.LayerPropertiesLayersEdit})
        Me.LayerPropertiesToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.LayerPropertiesToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.LayerPropertiesToolStrip1.Name = "LayerPropertiesToolStrip1"
        Me.LayerPropertiesToolStrip1.Size = New System.Drawing.Size(212, 23)
        Me.LayerPropertiesToolStrip1.TabIndex = 42
        Me.LayerPropertiesToolStrip1.Text = "ToolStrip1"
        '
        'LayerPropertiesVisibleButton
        '
        Me.LayerPropertiesVisibleButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LayerPropertiesVisibleButton.Image = My.Resources.Resources.signal_green_icon
        Me.LayerPropertiesVisibleButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.LayerPropertiesVisibleButton.ImageTransparentColor = System.Drawing.Color.White
        Me.LayerPropertiesVisibleButton.Name = "LayerPropertiesVisibleButton"
        Me.LayerPropertiesVisibleButton.Size = New System.Drawing.Size(36, 19)
        Me.LayerPropertiesVisibleButton.ToolTipText = "All Layers Visible"
        '
        'LayerPropertiesFrozenButton
        '
        Me.LayerPropertiesFrozenButton.CheckOnClick = True
        Me.LayerPropertiesFrozenButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LayerPropertiesFrozenButton.Image = My.Resources.Resources.signal_orange_icon
        Me.LayerPropertiesFrozenButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.LayerPropertiesFrozenButton.ImageTransparentColor = System.Drawing.Color.White
        Me.LayerPropertiesFrozenButton.Name = "LayerPropertiesFrozenButton"
        Me.LayerPropertiesFrozenButton.Size = New System.Drawing.Size(36, 19)
        Me.LayerPropertiesFrozenButton.ToolTipText = "All Layers Frozen"
        '
        'LayerPropertiesHiddenButton
        '
        Me.LayerPropertiesHiddenButton.CheckOnClick = True
        Me.LayerPropertiesHiddenButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LayerPropertiesHiddenButton.Image = My.Resources.Resources.signal_red_icon
        Me.LayerPropertiesHiddenButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.LayerPropertiesHiddenButton.ImageTransparentColor = System.Drawing.Color.White
        Me.LayerPropertiesHiddenButton.Name = "LayerPropertiesHiddenButton"
        Me.LayerPropertiesHiddenButton.Size = New System.Drawing.Size(36, 19)
        Me.LayerPropertiesHiddenButton.ToolTipText = "All Layers Hidden"
        '
        'ToolStripSeparator31
        '
        Me.ToolStripSeparator31.Name = "ToolStripSeparator31"
        Me.ToolStripSeparator31.Size = New System.Drawing.Size(6, 23)
        '
        'LayerPropertiesLayersEdit
        '
        Me.LayerPropertiesLayersEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LayerPropertiesLayersEdit.Image = CType(resources.GetObject("LayerPropertiesLayersEdit.Image"), System.Drawing.Image)
        Me.LayerPropertiesLayersEdit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.LayerPropertiesLayersEdit.ImageTransparentColor = System.Drawing.Color.White
        Me.LayerPropertiesLayersEdit.Name = "LayerPropertiesLayersEdit"
        Me.LayerPropertiesLayersEdit.Size = New System.Drawing.Size(23, 20)
        Me.LayerPropertiesLayersEdit.Text = "ToolStripButton8"
        Me.LayerPropertiesLayersEdit.ToolTipText = "Edit Layers..."
        '
        'LayerPropertiesTreeView
        '
        Me.LayerPropertiesTreeView.AllowDrop = True
        Me.LayerPropertiesTreeView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LayerPropertiesTreeView.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayerPropertiesTreeView.Location = New System.Drawing.Point(4, 66)
        Me.LayerPropertiesTreeView.Name = "LayerPropertiesTreeView"
        Me.LayerPropertiesTreeView.Size = New System.Drawing.Size(147, 68)
        Me.LayerPropertiesTreeView.TabIndex = 31
        '
        'PropertiesEndCapsToolStrip
        '
        Me.PropertiesEndCapsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.PropertiesEndCapsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PropertiesToolstripStartEndcap, Me.PropertiesToolstripEndEndcap, Me.LayerPropertiesStylesEdit})
        Me.PropertiesEndCapsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.PropertiesEndCapsToolStrip.Name = "PropertiesEndCapsToolStrip"
        Me.PropertiesEndCapsToolStrip.Size = New System.Drawing.Size(212, 25)
        Me.PropertiesEndCapsToolStrip.TabIndex = 37
        Me.PropertiesEndCapsToolStrip.Text = "ToolStrip1"
        '
        'PropertiesToolstripStartEndcap
        '
        Me.PropertiesToolstripStartEndcap.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PropertiesToolstripStartEndcap.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem9, Me.ToolStripMenuItem10, Me.ToolStripMenuItem11, Me.ToolStripMenuItem12, Me.ToolStripMenuItem13, Me.ToolStripMenuItem14, Me.ToolStripMenuItem15})
        Me.PropertiesToolstripStartEndcap.Image = CType(resources.GetObject("PropertiesToolstripStartEndcap.Image"), System.Drawing.Image)
        Me.PropertiesToolstripStartEndcap.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PropertiesToolstripStartEndcap.ImageTransparentColor = System.Drawing.Color.White
        Me.PropertiesToolstripStartEndcap.Name = "PropertiesToolstripStartEndcap"
        Me.PropertiesToolstripStartEndcap.Size = New System.Drawing.Size(29, 22)
        Me.PropertiesToolstripStartEndcap.Text = "End Caps Start"
        Me.PropertiesToolstripStartEndcap.ToolTipText = "Start Cap"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.AutoSize = False
        Me.ToolStripMenuItem9.Image = CType(resources.GetObject("ToolStripMenuItem9.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem9.Text = "Arrow"
        Me.ToolStripMenuItem9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.AutoSize = False
        Me.ToolStripMenuItem10.Image = CType(resources.GetObject("ToolStripMenuItem10.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem10.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem10.Text = "Circle"
        '
        'ToolStripMenuItem11
        '
        Me.ToolStripMenuItem11.AutoSize = False
        Me.ToolStripMenuItem11.Image = CType(resources.GetObject("ToolStripMenuItem11.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem11.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem11.Name = "ToolStripMenuItem11"
        Me.ToolStripMenuItem11.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem11.Text = "Diamond"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.AutoSize = False
        Me.ToolStripMenuItem12.Image = CType(resources.GetObject("ToolStripMenuItem12.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem12.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem12.Text = "Flat"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.AutoSize = False
        Me.ToolStripMenuItem13.Image = CType(resources.GetObject("ToolStripMenuItem13.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem13.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        Me.ToolStripMenuItem13.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem13.Text = "Round"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.AutoSize = False
        Me.ToolStripMenuItem14.Image = CType(resources.GetObject("ToolStripMenuItem14.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem14.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        Me.ToolStripMenuItem14.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem14.Text = "Square"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.AutoSize = False
        Me.ToolStripMenuItem15.Image = CType(resources.GetObject("ToolStripMenuItem15.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem15.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        Me.ToolStripMenuItem15.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem15.Text = "Triangle"
        '
        'PropertiesToolstripEndEndcap
        '
        Me.PropertiesToolstripEndEndcap.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PropertiesToolstripEndEndcap.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem16, Me.ToolStripMenuItem17, Me.ToolStripMenuItem18, Me.ToolStripMenuItem19, Me.ToolStripMenuItem20, Me.ToolStripMenuItem21, Me.ToolStripMenuItem22})
        Me.PropertiesToolstripEndEndcap.Image = CType(resources.GetObject("PropertiesToolstripEndEndcap.Image"), System.Drawing.Image)
        Me.PropertiesToolstripEndEndcap.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PropertiesToolstripEndEndcap.ImageTransparentColor = System.Drawing.Color.White
        Me.PropertiesToolstripEndEndcap.Name = "PropertiesToolstripEndEndcap"
        Me.PropertiesToolstripEndEndcap.Size = New System.Drawing.Size(29, 22)
        Me.PropertiesToolstripEndEndcap.Text = "End Cap End"
        Me.PropertiesToolstripEndEndcap.ToolTipText = "End Cap"
        '
        'ToolStripMenuItem16
        '
        Me.ToolStripMenuItem16.AutoSize = False
        Me.ToolStripMenuItem16.Image = CType(resources.GetObject("ToolStripMenuItem16.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem16.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem16.Name = "ToolStripMenuItem16"
        Me.ToolStripMenuItem16.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem16.Text = "Arrow"
        Me.ToolStripMenuItem16.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.AutoSize = False
        Me.ToolStripMenuItem17.Image = CType(resources.GetObject("ToolStripMenuItem17.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem17.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        Me.ToolStripMenuItem17.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem17.Text = "Circle"
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.AutoSize = False
        Me.ToolStripMenuItem18.Image = CType(resources.GetObject("ToolStripMenuItem18.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem18.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        Me.ToolStripMenuItem18.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem18.Text = "Diamond"
        '
        'ToolStripMenuItem19
        '
        Me.ToolStripMenuItem19.AutoSize = False
        Me.ToolStripMenuItem19.Image = CType(resources.GetObject("ToolStripMenuItem19.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem19.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem19.Name = "ToolStripMenuItem19"
        Me.ToolStripMenuItem19.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem19.Text = "Flat End"
        '
        'ToolStripMenuItem20
        '
        Me.ToolStripMenuItem20.AutoSize = False
        Me.ToolStripMenuItem20.Image = CType(resources.GetObject("ToolStripMenuItem20.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem20.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem20.Name = "ToolStripMenuItem20"
        Me.ToolStripMenuItem20.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem20.Text = "Round"
        '
        'ToolStripMenuItem21
        '
        Me.ToolStripMenuItem21.AutoSize = False
        Me.ToolStripMenuItem21.Image = CType(resources.GetObject("ToolStripMenuItem21.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem21.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem21.Name = "ToolStripMenuItem21"
        Me.ToolStripMenuItem21.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem21.Text = "Square"
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.AutoSize = False
        Me.ToolStripMenuItem22.Image = CType(resources.GetObject("ToolStripMenuItem22.Image"), System.Drawing.Image)
        Me.ToolStripMenuItem22.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        Me.ToolStripMenuItem22.Size = New System.Drawing.Size(150, 24)
        Me.ToolStripMenuItem22.Text = "Triangle"
        '
        'LayerPropertiesStylesEdit
        '
        Me.LayerPropertiesStylesEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LayerPropertiesStylesEdit.Image = CType(resources.GetObject("LayerPropertiesStylesEdit.Image"), System.Drawing.Image)
        Me.LayerPropertiesStylesEdit.ImageTransparentColor = System.Drawing.Color.White
        Me.LayerPropertiesStylesEdit.Name = "LayerPropertiesStylesEdit"
        Me.LayerPropertiesStylesEdit.Size = New System.Drawing.Size(23, 22)
        Me.LayerPropertiesStylesEdit.Text = "ToolStripButton9"
        Me.LayerPropertiesStylesEdit.ToolTipText = "Edit Styles..."
        '
        'StylesList
        '
        Me.StylesList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.StylesList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.StylesList.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StylesList.FormattingEnabled = True
        Me.StylesList.Location = New System.Drawing.Point(2, 49)
        Me.StylesList.Name = "StylesList"
        Me.StylesList.Size = New System.Drawing.Size(144, 65)
        Me.StylesList.TabIndex = 31
        '
        'FiguresTab
        '
        Me.FiguresTab.BackColor = System.Drawing.SystemColors.ControlDark
        Me.FiguresTab.Controls.Add(Me.FiguresTabToolStrip)
        Me.FiguresTab.Controls.Add(Me.FiguresList)
        Me.FiguresTab.Location = New System.Drawing.Point(4, 29)
        Me.FiguresTab.Name = "FiguresTab"
        Me.FiguresTab.Size = New System.Drawing.Size(214, 500)
        Me.FiguresTab.TabIndex = 0
        Me.FiguresTab.Text = "Library"
        '
        'FiguresTabToolStrip
        '
        Me.FiguresTabToolStrip.AutoSize = False
        Me.FiguresTabToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.FiguresTabToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FiguresOpenToolstripButton, Me.ChangeToolstripButton})
        Me.FiguresTabToolStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.FiguresTabToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.FiguresTabToolStrip.Name = "FiguresTabToolStrip"
        Me.FiguresTabToolStrip.Size = New System.Drawing.Size(214, 37)
        Me.FiguresTabToolStrip.TabIndex = 13
        Me.FiguresTabToolStrip.Text = "ToolStrip1"
        '
        'FiguresOpenToolstripButton
        '
        Me.FiguresOpenToolstripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.FiguresOpenToolstripButton.AutoSize = False
        Me.FiguresOpenToolstripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FiguresOpenToolstripButton.Image = CType(resources.GetObject("FiguresOpenToolstripButton.Image"), System.Drawing.Image)
        Me.FiguresOpenToolstripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.FiguresOpenToolstripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.FiguresOpenToolstripButton.Name = "FiguresOpenToolstripButton"
        Me.FiguresOpenToolstripButton.Size = New System.Drawing.Size(32, 32)
        Me.FiguresOpenToolstripButton.ToolTipText = "Open Figures Drawing..."
        '
        'ChangeToolstripButton
        '
        Me.ChangeToolstripButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ChangeToolstripButton.AutoSize = False
        Me.ChangeToolstripButton.CheckOnClick = True
        Me.ChangeToolstripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ChangeToolstripButton.Image = CType(resources.GetObject("ChangeToolstripButton.Image"), System.Drawing.Image)
        Me.ChangeToolstripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ChangeToolstripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.ChangeToolstripButton.Name = "ChangeToolstripButton"
        Me.ChangeToolstripButton.Size = New System.Drawing.Size(32, 32)
        Me.ChangeToolstripButton.ToolTipText = "Change Properties to Current"
        '
        'FiguresList
        '
        Me.FiguresList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FiguresList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FiguresList.ItemHeight = 120
        Me.FiguresList.Location = New System.Drawing.Point(34, 53)
        Me.FiguresList.Name = "FiguresList"
        Me.FiguresList.Size = New System.Drawing.Size(105, 120)
        Me.FiguresList.TabIndex = 0
        Me.FiguresList.TabStop = False
        Me.FiguresList.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Interval = 10
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(38, 13)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(32, 29)
        Me.Label9.TabIndex = 1
        Me.Label9.Text = "0"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'HScrollBar1
        '
        Me.HScrollBar1.Location = New System.Drawing.Point(19, 92)
        Me.HScrollBar1.Maximum = 101
        Me.HScrollBar1.Minimum = 1
        Me.HScrollBar1.Name = "HScrollBar1"
        Me.HScrollBar1.Size = New System.Drawing.Size(87, 19)
        Me.HScrollBar1.TabIndex = 45
        Me.HScrollBar1.Value = 50
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Location = New System.Drawing.Point(134, 9)
        Me.VScrollBar1.Maximum = 101
        Me.VScrollBar1.Minimum = 1
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(20, 83)
        Me.VScrollBar1.TabIndex = 47
        Me.VScrollBar1.Value = 50
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.PanelBottom)
        Me.PanelMain.Controls.Add(Me.SplitterHorz)
        Me.PanelMain.Controls.Add(Me.PanelTop)
        Me.PanelMain.Location = New System.Drawing.Point(11, 147)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(611, 324)
        Me.PanelMain.TabIndex = 49
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.SystemColors.Control
        Me.PanelBottom.Controls.Add(Me.PanelRight)
        Me.PanelBottom.Controls.Add(Me.SplitterVert)
        Me.PanelBottom.Controls.Add(Me.PanelLeft)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottom.Location = New System.Drawing.Point(0, 203)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(611, 121)
        Me.PanelBottom.TabIndex = 53
        '
        'PanelRight
        '
        Me.PanelRight.BackColor = System.Drawing.SystemColors.Control
        Me.PanelRight.Controls.Add(Me.LabelYZPlane)
        Me.PanelRight.Controls.Add(Me.ToolBarSideRight)
        Me.PanelRight.Controls.Add(Me.VScrollBar2)
        Me.PanelRight.Controls.Add(Me.PictureBoxSideRight)
        Me.PanelRight.Controls.Add(Me.HScrollBar2)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelRight.Location = New System.Drawing.Point(172, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(439, 121)
        Me.PanelRight.TabIndex = 54
        '
        'LabelYZPlane
        '
        Me.LabelYZPlane.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.LabelYZPlane.BackColor = System.Drawing.Color.White
        Me.LabelYZPlane.ImageIndex = 24
        Me.LabelYZPlane.ImageList = Me.ImageList1
        Me.LabelYZPlane.Location = New System.Drawing.Point(110, 73)
        Me.LabelYZPlane.Name = "LabelYZPlane"
        Me.LabelYZPlane.Size = New System.Drawing.Size(20, 18)
        Me.LabelYZPlane.TabIndex = 107
        '
        'ToolBarSideRight
        '
        Me.ToolBarSideRight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ToolBarSideRight.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.SideRightZoomAll, Me.SideRightZoomIn, Me.SideRightZoomOut, Me.SideRightMax, Me.SideRightZoomFence})
        Me.ToolBarSideRight.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBarSideRight.DropDownArrows = True
        Me.ToolBarSideRight.ImageList = Me.ImageList1
        Me.ToolBarSideRight.Location = New System.Drawing.Point(6, 7)
        Me.ToolBarSideRight.Name = "ToolBarSideRight"
        Me.ToolBarSideRight.ShowToolTips = True
        Me.ToolBarSideRight.Size = New System.Drawing.Size(31, 95)
        Me.ToolBarSideRight.TabIndex = 51
        '
        'SideRightZoomAll
        '
        Me.SideRightZoomAll.ImageIndex = 4
        Me.SideRightZoomAll.Name = "SideRightZoomAll"
        Me.SideRightZoomAll.ToolTipText = "Show All Objects"
        '
        'SideRightZoomIn
        '
        Me.SideRightZoomIn.ImageIndex = 6
        Me.SideRightZoomIn.Name = "SideRightZoomIn"
        Me.SideRightZoomIn.ToolTipText = "Zoom In (+)"
        '
        'SideRightZoomOut
        '
        Me.SideRightZoomOut.ImageIndex = 7
        Me.SideRightZoomOut.Name = "SideRightZoomOut"
        Me.SideRightZoomOut.ToolTipText = "Zoom Out (-)"
        '
        'SideRightMax
        '
        Me.SideRightMax.Name = "SideRightMax"
        Me.SideRightMax.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SideRightMax.ToolTipText = "Maximize/Normal"
        Me.SideRightMax.Visible = False
        '
        'SideRightZoomFence
        '
        Me.SideRightZoomFence.ImageIndex = 3
        Me.SideRightZoomFence.Name = "SideRightZoomFence"
        Me.SideRightZoomFence.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SideRightZoomFence.ToolTipText = "Zoom In Fence"
        '
        'VScrollBar2
        '
        Me.VScrollBar2.Location = New System.Drawing.Point(125, 18)
        Me.VScrollBar2.Maximum = 101
        Me.VScrollBar2.Minimum = 1
        Me.VScrollBar2.Name = "VScrollBar2"
        Me.VScrollBar2.Size = New System.Drawing.Size(19, 84)
        Me.VScrollBar2.TabIndex = 48
        Me.VScrollBar2.Value = 50
        '
        'PictureBoxSideRight
        '
        Me.PictureBoxSideRight.BackColor = System.Drawing.Color.White
        Me.PictureBoxSideRight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBoxSideRight.Location = New System.Drawing.Point(19, 9)
        Me.PictureBoxSideRight.Name = "PictureBoxSideRight"
        Me.PictureBoxSideRight.Size = New System.Drawing.Size(103, 83)
        Me.PictureBoxSideRight.TabIndex = 44
        Me.PictureBoxSideRight.TabStop = False
        '
        'HScrollBar2
        '
        Me.HScrollBar2.Location = New System.Drawing.Point(24, 93)
        Me.HScrollBar2.Maximum = 101
        Me.HScrollBar2.Minimum = 1
        Me.HScrollBar2.Name = "HScrollBar2"
        Me.HScrollBar2.Size = New System.Drawing.Size(86, 19)
        Me.HScrollBar2.TabIndex = 46
        Me.HScrollBar2.Value = 50
        '
        'SplitterVert
        '
        Me.SplitterVert.BackColor = System.Drawing.SystemColors.ControlDark
        Me.SplitterVert.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitterVert.Location = New System.Drawing.Point(166, 0)
        Me.SplitterVert.Name = "SplitterVert"
        Me.SplitterVert.Size = New System.Drawing.Size(6, 121)
        Me.SplitterVert.TabIndex = 51
        Me.SplitterVert.TabStop = False
        '
        'PanelLeft
        '
        Me.PanelLeft.BackColor = System.Drawing.SystemColors.Control
        Me.PanelLeft.Controls.Add(Me.LabelXZPlane)
        Me.PanelLeft.Controls.Add(Me.ToolBarSideLeft)
        Me.PanelLeft.Controls.Add(Me.VScrollBar1)
        Me.PanelLeft.Controls.Add(Me.PictureBoxSideLeft)
        Me.PanelLeft.Controls.Add(Me.HScrollBar1)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(166, 121)
        Me.PanelLeft.TabIndex = 50
        '
        'LabelXZPlane
        '
        Me.LabelXZPlane.BackColor = System.Drawing.Color.White
        Me.LabelXZPlane.ImageIndex = 23
        Me.LabelXZPlane.ImageList = Me.ImageList1
        Me.LabelXZPlane.Location = New System.Drawing.Point(113, 74)
        Me.LabelXZPlane.Name = "LabelXZPlane"
        Me.LabelXZPlane.Size = New System.Drawing.Size(19, 18)
        Me.LabelXZPlane.TabIndex = 107
        '
        'ToolBarSideLeft
        '
        Me.ToolBarSideLeft.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ToolBarSideLeft.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.SideLeftZoomAll, Me.SideLeftZoomIn, Me.SideLeftZoomOut, Me.SideLeftMax, Me.SideLeftZoomFence})
        Me.ToolBarSideLeft.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBarSideLeft.DropDownArrows = True
        Me.ToolBarSideLeft.ImageList = Me.ImageList1
        Me.ToolBarSideLeft.Location = New System.Drawing.Point(5, 5)
        Me.ToolBarSideLeft.Name = "ToolBarSideLeft"
        Me.ToolBarSideLeft.ShowToolTips = True
        Me.ToolBarSideLeft.Size = New System.Drawing.Size(31, 95)
        Me.ToolBarSideLeft.TabIndex = 50
        '
        'SideLeftZoomAll
        '
        Me.SideLeftZoomAll.ImageIndex = 4
        Me.SideLeftZoomAll.Name = "SideLeftZoomAll"
        Me.SideLeftZoomAll.ToolTipText = "Show All Objects"
        '
        'SideLeftZoomIn
        '
        Me.SideLeftZoomIn.ImageIndex = 6
        Me.SideLeftZoomIn.Name = "SideLeftZoomIn"
        Me.SideLeftZoomIn.ToolTipText = "Zoom In (+)"
        '
        'SideLeftZoomOut
        '
        Me.SideLeftZoomOut.ImageIndex = 7
        Me.SideLeftZoomOut.Name = "SideLeftZoomOut"
        Me.SideLeftZoomOut.ToolTipText = "Zoom Out (-)"
        '
        'SideLeftMax
        '
        Me.SideLeftMax.Name = "SideLeftMax"
        Me.SideLeftMax.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SideLeftMax.ToolTipText = "Maximize/Normal"
        Me.SideLeftMax.Visible = False
        '
        'SideLeftZoomFence
        '
        Me.SideLeftZoomFence.ImageIndex = 3
        Me.SideLeftZoomFence.Name = "SideLeftZoomFence"
        Me.SideLeftZoomFence.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SideLeftZoomFence.ToolTipText = "Zoom In Fence"
        '
        'PictureBoxSideLeft
        '
        Me.PictureBoxSideLeft.BackColor = System.Drawing.Color.White
        Me.PictureBoxSideLeft.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBoxSideLeft.Location = New System.Drawing.Point(19, 9)
        Me.PictureBoxSideLeft.Name = "PictureBoxSideLeft"
        Me.PictureBoxSideLeft.Size = New System.Drawing.Size(106, 83)
        Me.PictureBoxSideLeft.TabIndex = 43
        Me.PictureBoxSideLeft.TabStop = False
        '
        'SplitterHorz
        '
        Me.SplitterHorz.BackColor = System.Drawing.SystemColors.ControlDark
        Me.SplitterHorz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SplitterHorz.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterHorz.Location = New System.Drawing.Point(0, 197)
        Me.SplitterHorz.MinSize = 5
        Me.SplitterHorz.Name = "SplitterHorz"
        Me.SplitterHorz.Size = New System.Drawing.Size(611, 6)
        Me.SplitterHorz.TabIndex = 52
        Me.SplitterHorz.TabStop = False
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.TerrainToolbar)
        Me.PanelTop.Controls.Add(Me.EditTextTb)
        Me.PanelTop.Controls.Add(Me.TextToolBar)
        Me.PanelTop.Controls.Add(Me.SymbolsToolbar)
        Me.PanelTop.Controls.Add(Me.Button4)
        Me.PanelTop.Controls.Add(Me.TabControl1)
        Me.PanelTop.Controls.Add(Me.HScroll1)
        Me.PanelTop.Controls.Add(Me.VScroll1)
        Me.PanelTop.Controls.Add(Me.LabelXYPlane)
        Me.PanelTop.Controls.Add(Me.PictureBox1)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Size = New System.Drawing.Size(611, 197)
        Me.PanelTop.TabIndex = 49
        '
        'TerrainToolbar
        '
        Me.TerrainToolbar.BackColor = System.Drawing.SystemColors.ControlDark
        Me.TerrainToolbar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TerrainToolbar.Controls.Add(Me.TerrainToolStrip)
        Me.TerrainToolbar.Location = New System.Drawing.Point(134, 40)
        Me.TerrainToolbar.Name = "TerrainToolbar"
        Me.TerrainToolbar.Size = New System.Drawing.Size(468, 50)
        Me.TerrainToolbar.TabIndex = 118
        Me.TerrainToolbar.Visible = False
        '
        'TerrainToolStrip
        '
        Me.TerrainToolStrip.AutoSize = False
        Me.TerrainToolStrip.BackColor = System.Drawing.SystemColors.Control
        Me.TerrainToolStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TerrainToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TerrainToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.ToolStripLabel1, Me.ToolStripSeparator15, Me.ToolStripButton2, Me.ToolStripLabel2, Me.ToolStripSeparator16, Me.ToolStripButton3, Me.ToolStripButton4, Me.ToolStripButton6, Me.ToolStripLabel3, Me.ToolStripSeparator18, Me.ToolStripLabel4, Me.ToolStripButton5, Me.ToolStripButton8, Me.ToolStripButton9, Me.ToolStripButton7})
        Me.TerrainToolStrip.Location = New System.Drawing.Point(0, 18)
        Me.TerrainToolStrip.Name = "TerrainToolStrip"
        Me.TerrainToolStrip.Size = New System.Drawing.Size(466, 30)
        Me.TerrainToolStrip.TabIndex = 0
        Me.TerrainToolStrip.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.AutoSize = False
        Me.ToolStripButton1.CheckOnClick = True
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(26, 27)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.ToolTipText = "Up/Down  Elevation On/Off (Shift+ = Down)"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AutoSize = False
        Me.ToolStripLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(50, 22)
        Me.ToolStripLabel1.Text = "000.000"
        Me.ToolStripLabel1.ToolTipText = "Define Elevation Change..."
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        Me.ToolStripSeparator15.Size = New System.Drawing.Size(6, 30)
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.AutoSize = False
        Me.ToolStripButton2.CheckOnClick = True
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = CType(resources.GetObject("ToolStripButton2.Image"), System.Drawing.Image)
        Me.ToolStripButton2.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(30, 27)
        Me.ToolStripButton2.Text = "ToolStripButton2"
        Me.ToolStripButton2.ToolTipText = "Set Elevation On/Off"
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.AutoSize = False
        Me.ToolStripLabel2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(50, 22)
        Me.ToolStripLabel2.Text = "000.000"
        Me.ToolStripLabel2.ToolTipText = "Define Elevation..."
        '
        'ToolStripSeparator16
        '
        Me.ToolStripSeparator16.Name = "ToolStripSeparator16"
        Me.ToolStripSeparator16.Size = New System.Drawing.Size(6, 30)
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.AutoSize = False
        Me.ToolStripButton3.CheckOnClick = True
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(27, 27)
        Me.ToolStripButton3.Text = "ToolStripButton3"
        Me.ToolStripButton3.ToolTipText = "Clear Color"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.AutoSize = False
        Me.ToolStripButton4.CheckOnClick = True
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = CType(resources.GetObject("ToolStripButton4.Image"), System.Drawing.Image)
        Me.ToolStripButton4.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(26, 27)
        Me.ToolStripButton4.Text = "ToolStripButton4"
        Me.ToolStripButton4.ToolTipText = "Auto-Color On/Off"
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.AutoSize = False
        Me.ToolStripButton6.CheckOnClick = True
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.Image = CType(resources.GetObject("ToolStripButton6.Image"), System.Drawing.Image)
        Me.ToolStripButton6.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.ToolStripButton6.Size = New System.Drawing.Size(26, 27)
        Me.ToolStripButton6.Text = "ToolStripButton1"
        Me.ToolStripButton6.ToolTipText = "Set Color On/Off"
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.AutoSize = False
        Me.ToolStripLabel3.BackColor = System.Drawing.Color.MediumTurquoise
        Me.ToolStripLabel3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(40, 22)
        Me.ToolStripLabel3.Text = "Color"
        Me.ToolStripLabel3.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.ToolStripLabel3.ToolTipText = "Select Color..."
        '
        'ToolStripSeparator18
        '
        Me.ToolStripSeparator18.Name = "ToolStripSeparator18"
        Me.ToolStripSeparator18.Size = New System.Drawing.Size(6, 30)
        '
        'ToolStripLabel4
        '
        Me.ToolStripLabel4.AutoSize = False
        Me.ToolStripLabel4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripLabel4.Name = "ToolStripLabel4"
        Me.ToolStripLabel4.Size = New System.Drawing.Size(50, 22)
        Me.ToolStripLabel4.Text = "000.000"
        Me.ToolStripLabel4.ToolTipText = "Grid Spacing..."
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.AutoSize = False
        Me.ToolStripButton5.CheckOnClick = True
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton5.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        Me.ToolStripButton5.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Size = New System.Drawing.Size(30, 27)
        Me.ToolStripButton5.Text = "ToolStripButton5"
        Me.ToolStripButton5.ToolTipText = "Draw Sides in 3d View"
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.AutoSize = False
        Me.ToolStripButton8.CheckOnClick = True
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton8.Image = CType(resources.GetObject("ToolStripButton8.Image"), System.Drawing.Image)
        Me.ToolStripButton8.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton8.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton8.Name = "ToolStripButton8"
        Me.ToolStripButton8.Size = New System.Drawing.Size(26, 27)
        Me.ToolStripButton8.Text = "ToolStripButton8"
        Me.ToolStripButton8.ToolTipText = "Show Elevations"
        '
        'ToolStripButton9
        '
        Me.ToolStripButton9.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton9.Image = CType(resources.GetObject("ToolStripButton9.Image"), System.Drawing.Image)
        Me.ToolStripButton9.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton9.ImageTransparentColor = System.Drawing.Color.White
        Me.ToolStripButton9.Name = "ToolStripButton9"
        Me.ToolStripButton9.Size = New System.Drawing.Size(26, 27)
        Me.ToolStripButton9.Text = "ToolStripButton9"
        Me.ToolStripButton9.ToolTipText = "Symbols To Terrain"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.AutoSize = False
        Me.ToolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton7.Image = CType(resources.GetObject("ToolStripButton7.Image"), System.Drawing.Image)
        Me.ToolStripButton7.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ToolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton7.Name = "ToolStripButton7"
        Me.ToolStripButton7.Size = New System.Drawing.Size(23, 27)
        Me.ToolStripButton7.Text = "Help..."
        '
        'EditTextTb
        '
        Me.EditTextTb.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EditTextTb.HideSelection = False
        Me.EditTextTb.Location = New System.Drawing.Point(9, 37)
        Me.EditTextTb.Margin = New System.Windows.Forms.Padding(0)
        Me.EditTextTb.Multiline = True
        Me.EditTextTb.Name = "EditTextTb"
        Me.EditTextTb.Size = New System.Drawing.Size(100, 20)
        Me.EditTextTb.TabIndex = 122
        Me.EditTextTb.Visible = False
        '
        'TextToolBar
        '
        Me.TextToolBar.BackColor = System.Drawing.SystemColors.Control
        Me.TextToolBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextToolBar.Controls.Add(Me.FontSizeTbFtin)
        Me.TextToolBar.Controls.Add(Me.FontItalicCb)
        Me.TextToolBar.Controls.Add(Me.FontBoldCb)
        Me.TextToolBar.Controls.Add(Me.FontNameCombo)
        Me.TextToolBar.Location = New System.Drawing.Point(12, 91)
        Me.TextToolBar.Name = "TextToolBar"
        Me.TextToolBar.Size = New System.Drawing.Size(324, 57)
        Me.TextToolBar.TabIndex = 124
        Me.TextToolBar.Visible = False
        '
        'FontItalicCb
        '
        Me.FontItalicCb.Appearance = System.Windows.Forms.Appearance.Button
        Me.FontItalicCb.BackColor = System.Drawing.SystemColors.Control
        Me.FontItalicCb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontItalicCb.Location = New System.Drawing.Point(143, 24)
        Me.FontItalicCb.Name = "FontItalicCb"
        Me.FontItalicCb.Size = New System.Drawing.Size(26, 25)
        Me.FontItalicCb.TabIndex = 2
        Me.FontItalicCb.Text = "I"
        Me.FontItalicCb.UseVisualStyleBackColor = False
        '
        'FontBoldCb
        '
        Me.FontBoldCb.Appearance = System.Windows.Forms.Appearance.Button
        Me.FontBoldCb.BackColor = System.Drawing.SystemColors.Control
        Me.FontBoldCb.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontBoldCb.Location = New System.Drawing.Point(111, 24)
        Me.FontBoldCb.Name = "FontBoldCb"
        Me.FontBoldCb.Size = New System.Drawing.Size(26, 25)
        Me.FontBoldCb.TabIndex = 1
        Me.FontBoldCb.Text = "B"
        Me.FontBoldCb.UseVisualStyleBackColor = False
        '
        'FontNameCombo
        '
        Me.FontNameCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FontNameCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontNameCombo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FontNameCombo.FormattingEnabled = True
        Me.FontNameCombo.Location = New System.Drawing.Point(175, 26)
        Me.FontNameCombo.Name = "FontNameCombo"
        Me.FontNameCombo.Size = New System.Drawing.Size(139, 23)
        Me.FontNameCombo.TabIndex = 0
        '
        'SymbolsToolbar
        '
        Me.SymbolsToolbar.AutoScroll = True

    End Sub

End Class
