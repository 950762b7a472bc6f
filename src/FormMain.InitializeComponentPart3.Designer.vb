Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart3()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        '
        'SymbolsToolbar
        '
        Me.SymbolsToolbar.BackColor = System.Drawing.Color.White
        Me.SymbolsToolbar.Controls.Add(Me.PictureBox2)
        Me.SymbolsToolbar.Location = New System.Drawing.Point(195, 13)
        Me.SymbolsToolbar.Name = "SymbolsToolbar"
        Me.SymbolsToolbar.Size = New System.Drawing.Size(98, 77)
        Me.SymbolsToolbar.TabIndex = 122
        Me.SymbolsToolbar.Visible = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.White
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Location = New System.Drawing.Point(24, 13)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(44, 39)
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button4.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.Button4.Location = New System.Drawing.Point(160, 3)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(25, 24)
        Me.Button4.TabIndex = 27
        Me.Button4.TabStop = False
        Me.Button4.Text = "X"
        Me.Button4.UseVisualStyleBackColor = False
        '
        'TabControl1
        '
        Me.TabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.ItemSize = New System.Drawing.Size(0, 21)
        Me.TabControl1.Location = New System.Drawing.Point(5, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Padding = New System.Drawing.Point(20, 3)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.ShowToolTips = True
        Me.TabControl1.Size = New System.Drawing.Size(149, 17)
        Me.TabControl1.TabIndex = 105
        Me.TabControl1.TabStop = False
        '
        'LabelXYPlane
        '
        Me.LabelXYPlane.BackColor = System.Drawing.Color.White
        Me.LabelXYPlane.ImageIndex = 22
        Me.LabelXYPlane.ImageList = Me.ImageList1
        Me.LabelXYPlane.Location = New System.Drawing.Point(236, 10)
        Me.LabelXYPlane.Name = "LabelXYPlane"
        Me.LabelXYPlane.Size = New System.Drawing.Size(20, 19)
        Me.LabelXYPlane.TabIndex = 106
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PictureBox1.Location = New System.Drawing.Point(-8, 22)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(582, 160)
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'PopUpToolBar
        '
        Me.PopUpToolBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PopUpToolBar.Controls.Add(Me.PopUpToolStrip)
        Me.PopUpToolBar.Controls.Add(Me.PopUpToolStrip2)
        Me.PopUpToolBar.Controls.Add(Me.EditObjectDGV)
        Me.PopUpToolBar.Location = New System.Drawing.Point(897, 450)
        Me.PopUpToolBar.Name = "PopUpToolBar"
        Me.PopUpToolBar.Size = New System.Drawing.Size(417, 109)
        Me.PopUpToolBar.TabIndex = 125
        Me.PopUpToolBar.Visible = False
        '
        'PopUpToolStrip
        '
        Me.PopUpToolStrip.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PopUpToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.PopUpToolStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.PopUpToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PopupToolbarCancel, Me.PopUpToolBarFreehandEdit, Me.ToolStripSeparator35, Me.PopupToolbarZoomFence, Me.PopupToolbarZoomLast, Me.PopUpToolbarShowAll, Me.PopUpToolbarZoomObject, Me.ToolStripSeparator33, Me.PopupToolbarDelete, Me.PopupToolbarCopy, Me.PopupToolbarChange, Me.ToolStripSeparator36, Me.PopupToolbarLast})
        Me.PopUpToolStrip.Location = New System.Drawing.Point(0, 17)
        Me.PopUpToolStrip.Name = "PopUpToolStrip"
        Me.PopUpToolStrip.Size = New System.Drawing.Size(415, 25)
        Me.PopUpToolStrip.TabIndex = 0
        Me.PopUpToolStrip.Text = "ToolStrip1"
        '
        'PopupToolbarCancel
        '
        Me.PopupToolbarCancel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarCancel.Image = CType(resources.GetObject("PopupToolbarCancel.Image"), System.Drawing.Image)
        Me.PopupToolbarCancel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarCancel.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarCancel.Name = "PopupToolbarCancel"
        Me.PopupToolbarCancel.Size = New System.Drawing.Size(23, 22)
        Me.PopupToolbarCancel.Text = "ToolStripButton8"
        Me.PopupToolbarCancel.ToolTipText = "Cancel"
        '
        'PopUpToolBarFreehandEdit
        '
        Me.PopUpToolBarFreehandEdit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolBarFreehandEdit.Image = CType(resources.GetObject("PopUpToolBarFreehandEdit.Image"), System.Drawing.Image)
        Me.PopUpToolBarFreehandEdit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolBarFreehandEdit.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolBarFreehandEdit.Name = "PopUpToolBarFreehandEdit"
        Me.PopUpToolBarFreehandEdit.Size = New System.Drawing.Size(23, 22)
        Me.PopUpToolBarFreehandEdit.Text = "ToolStripButton8"
        Me.PopUpToolBarFreehandEdit.ToolTipText = "Edit Freehand"
        '
        'ToolStripSeparator35
        '
        Me.ToolStripSeparator35.Name = "ToolStripSeparator35"
        Me.ToolStripSeparator35.Size = New System.Drawing.Size(6, 25)
        '
        'PopupToolbarZoomFence
        '
        Me.PopupToolbarZoomFence.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarZoomFence.Image = CType(resources.GetObject("PopupToolbarZoomFence.Image"), System.Drawing.Image)
        Me.PopupToolbarZoomFence.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarZoomFence.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarZoomFence.Name = "PopupToolbarZoomFence"
        Me.PopupToolbarZoomFence.Size = New System.Drawing.Size(23, 22)
        Me.PopupToolbarZoomFence.Text = "ToolStripButton9"
        Me.PopupToolbarZoomFence.ToolTipText = "Zoom in Fence"
        '
        'PopupToolbarZoomLast
        '
        Me.PopupToolbarZoomLast.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarZoomLast.Image = CType(resources.GetObject("PopupToolbarZoomLast.Image"), System.Drawing.Image)
        Me.PopupToolbarZoomLast.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarZoomLast.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarZoomLast.Name = "PopupToolbarZoomLast"
        Me.PopupToolbarZoomLast.Size = New System.Drawing.Size(23, 22)
        Me.PopupToolbarZoomLast.Text = "ToolStripButton8"
        Me.PopupToolbarZoomLast.ToolTipText = "Last View"
        '
        'PopUpToolbarShowAll
        '
        Me.PopUpToolbarShowAll.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolbarShowAll.Image = CType(resources.GetObject("PopUpToolbarShowAll.Image"), System.Drawing.Image)
        Me.PopUpToolbarShowAll.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolbarShowAll.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolbarShowAll.Name = "PopUpToolbarShowAll"
        Me.PopUpToolbarShowAll.Size = New System.Drawing.Size(23, 22)
        Me.PopUpToolbarShowAll.Text = "ToolStripButton8"
        Me.PopUpToolbarShowAll.ToolTipText = "Show All Objects"
        '
        'PopUpToolbarZoomObject
        '
        Me.PopUpToolbarZoomObject.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolbarZoomObject.Image = CType(resources.GetObject("PopUpToolbarZoomObject.Image"), System.Drawing.Image)
        Me.PopUpToolbarZoomObject.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolbarZoomObject.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolbarZoomObject.Name = "PopUpToolbarZoomObject"
        Me.PopUpToolbarZoomObject.Size = New System.Drawing.Size(23, 22)
        Me.PopUpToolbarZoomObject.Text = "ToolStripButton8"
        Me.PopUpToolbarZoomObject.ToolTipText = "Zoom to Object"
        '
        'ToolStripSeparator33
        '
        Me.ToolStripSeparator33.Name = "ToolStripSeparator33"
        Me.ToolStripSeparator33.Size = New System.Drawing.Size(6, 25)
        '
        'PopupToolbarDelete
        '
        Me.PopupToolbarDelete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarDelete.Image = CType(resources.GetObject("PopupToolbarDelete.Image"), System.Drawing.Image)
        Me.PopupToolbarDelete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarDelete.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarDelete.Name = "PopupToolbarDelete"
        Me.PopupToolbarDelete.Size = New System.Drawing.Size(23, 22)
        Me.PopupToolbarDelete.Text = "ToolStripButton8"
        Me.PopupToolbarDelete.ToolTipText = "Delete"
        '
        'PopupToolbarCopy
        '
        Me.PopupToolbarCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarCopy.Image = CType(resources.GetObject("PopupToolbarCopy.Image"), System.Drawing.Image)
        Me.PopupToolbarCopy.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarCopy.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarCopy.Name = "PopupToolbarCopy"
        Me.PopupToolbarCopy.Size = New System.Drawing.Size(23, 22)
        Me.PopupToolbarCopy.Text = "ToolStripButton9"
        Me.PopupToolbarCopy.ToolTipText = "Copy"
        '
        'PopupToolbarChange
        '
        Me.PopupToolbarChange.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarChange.Image = CType(resources.GetObject("PopupToolbarChange.Image"), System.Drawing.Image)
        Me.PopupToolbarChange.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarChange.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarChange.Name = "PopupToolbarChange"
        Me.PopupToolbarChange.Size = New System.Drawing.Size(23, 22)
        Me.PopupToolbarChange.Text = "ToolStripButton10"
        Me.PopupToolbarChange.ToolTipText = "Change Properties"
        '
        'ToolStripSeparator36
        '
        Me.ToolStripSeparator36.Name = "ToolStripSeparator36"
        Me.ToolStripSeparator36.Size = New System.Drawing.Size(6, 25)
        '
        'PopupToolbarLast
        '
        Me.PopupToolbarLast.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarLast.Image = CType(resources.GetObject("PopupToolbarLast.Image"), System.Drawing.Image)
        Me.PopupToolbarLast.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarLast.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarLast.Name = "PopupToolbarLast"
        Me.PopupToolbarLast.Size = New System.Drawing.Size(23, 22)
        Me.PopupToolbarLast.Text = "ToolStripButton8"
        Me.PopupToolbarLast.ToolTipText = "Paste from Clipboard"
        '
        'PopUpToolStrip2
        '
        Me.PopUpToolStrip2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PopUpToolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.PopUpToolStrip2.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.PopUpToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PopupToolbarUndo, Me.PopupToolbarRedo, Me.ToolStripSeparator32, Me.PopupToolbarFront, Me.PopupToolbarBack, Me.ToolStripSeparator34, Me.PopupToolbarCopyClipboard, Me.PopupToolbarPaste, Me.ToolStripSeparator7, Me.PopupToolbarCreateFigure, Me.PopupToolbarDeleteFigureDef, Me.PopUpToolbarClone, Me.PopUpToolbarProfile, Me.PopUpToolbarPaint, Me.PopUpToolbarTextToolbar, Me.PopUpToolbarTerrainToolbar, Me.PopUpToolbarElevate, Me.PopupToolbarEditObject})
        Me.PopUpToolStrip2.Location = New System.Drawing.Point(0, 42)
        Me.PopUpToolStrip2.Name = "PopUpToolStrip2"
        Me.PopUpToolStrip2.Size = New System.Drawing.Size(415, 31)
        Me.PopUpToolStrip2.TabIndex = 1
        Me.PopUpToolStrip2.Text = "ToolStrip1"
        '
        'PopupToolbarUndo
        '
        Me.PopupToolbarUndo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarUndo.Image = CType(resources.GetObject("PopupToolbarUndo.Image"), System.Drawing.Image)
        Me.PopupToolbarUndo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarUndo.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarUndo.Name = "PopupToolbarUndo"
        Me.PopupToolbarUndo.Size = New System.Drawing.Size(23, 28)
        Me.PopupToolbarUndo.Text = "ToolStripButton8"
        Me.PopupToolbarUndo.ToolTipText = "Undo"
        '
        'PopupToolbarRedo
        '
        Me.PopupToolbarRedo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarRedo.Image = CType(resources.GetObject("PopupToolbarRedo.Image"), System.Drawing.Image)
        Me.PopupToolbarRedo.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarRedo.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarRedo.Name = "PopupToolbarRedo"
        Me.PopupToolbarRedo.Size = New System.Drawing.Size(23, 28)
        Me.PopupToolbarRedo.Text = "ToolStripButton8"
        Me.PopupToolbarRedo.ToolTipText = "Redo"
        '
        'ToolStripSeparator32
        '
        Me.ToolStripSeparator32.Name = "ToolStripSeparator32"
        Me.ToolStripSeparator32.Size = New System.Drawing.Size(6, 31)
        '
        'PopupToolbarFront
        '
        Me.PopupToolbarFront.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarFront.Image = CType(resources.GetObject("PopupToolbarFront.Image"), System.Drawing.Image)
        Me.PopupToolbarFront.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarFront.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarFront.Name = "PopupToolbarFront"
        Me.PopupToolbarFront.Size = New System.Drawing.Size(23, 28)
        Me.PopupToolbarFront.Text = "ToolStripButton8"
        Me.PopupToolbarFront.ToolTipText = "Bring to Front (Top)"
        '
        'PopupToolbarBack
        '
        Me.PopupToolbarBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarBack.Image = CType(resources.GetObject("PopupToolbarBack.Image"), System.Drawing.Image)
        Me.PopupToolbarBack.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarBack.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarBack.Name = "PopupToolbarBack"
        Me.PopupToolbarBack.Size = New System.Drawing.Size(23, 28)
        Me.PopupToolbarBack.Text = "ToolStripButton11"
        Me.PopupToolbarBack.ToolTipText = "Send To Back (Bottom)"
        '
        'ToolStripSeparator34
        '
        Me.ToolStripSeparator34.Name = "ToolStripSeparator34"
        Me.ToolStripSeparator34.Size = New System.Drawing.Size(6, 31)
        '
        'PopupToolbarCopyClipboard
        '
        Me.PopupToolbarCopyClipboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarCopyClipboard.Image = CType(resources.GetObject("PopupToolbarCopyClipboard.Image"), System.Drawing.Image)
        Me.PopupToolbarCopyClipboard.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarCopyClipboard.Name = "PopupToolbarCopyClipboard"
        Me.PopupToolbarCopyClipboard.Size = New System.Drawing.Size(28, 28)
        Me.PopupToolbarCopyClipboard.Text = "ToolStripButton9"
        Me.PopupToolbarCopyClipboard.ToolTipText = "Copy to Clipboard"
        '
        'PopupToolbarPaste
        '
        Me.PopupToolbarPaste.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarPaste.Image = CType(resources.GetObject("PopupToolbarPaste.Image"), System.Drawing.Image)
        Me.PopupToolbarPaste.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarPaste.Name = "PopupToolbarPaste"
        Me.PopupToolbarPaste.Size = New System.Drawing.Size(28, 28)
        Me.PopupToolbarPaste.Text = "ToolStripButton9"
        Me.PopupToolbarPaste.ToolTipText = "Paste from Clipboard"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 31)
        '
        'PopupToolbarCreateFigure
        '
        Me.PopupToolbarCreateFigure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarCreateFigure.Image = CType(resources.GetObject("PopupToolbarCreateFigure.Image"), System.Drawing.Image)
        Me.PopupToolbarCreateFigure.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarCreateFigure.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarCreateFigure.Name = "PopupToolbarCreateFigure"
        Me.PopupToolbarCreateFigure.Size = New System.Drawing.Size(23, 28)
        Me.PopupToolbarCreateFigure.Text = "ToolStripButton8"
        Me.PopupToolbarCreateFigure.ToolTipText = "Create Figure"
        '
        'PopupToolbarDeleteFigureDef
        '
        Me.PopupToolbarDeleteFigureDef.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarDeleteFigureDef.Image = CType(resources.GetObject("PopupToolbarDeleteFigureDef.Image"), System.Drawing.Image)
        Me.PopupToolbarDeleteFigureDef.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarDeleteFigureDef.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarDeleteFigureDef.Name = "PopupToolbarDeleteFigureDef"
        Me.PopupToolbarDeleteFigureDef.Size = New System.Drawing.Size(23, 28)
        Me.PopupToolbarDeleteFigureDef.Text = "ToolStripButton8"
        Me.PopupToolbarDeleteFigureDef.ToolTipText = "Delete Figure Definition"
        '
        'PopUpToolbarClone
        '
        Me.PopUpToolbarClone.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolbarClone.Image = CType(resources.GetObject("PopUpToolbarClone.Image"), System.Drawing.Image)
        Me.PopUpToolbarClone.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolbarClone.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolbarClone.Name = "PopUpToolbarClone"
        Me.PopUpToolbarClone.Size = New System.Drawing.Size(23, 28)
        Me.PopUpToolbarClone.Text = "ToolStripButton8"
        Me.PopUpToolbarClone.ToolTipText = "Clone Properties"
        '
        'PopUpToolbarProfile
        '
        Me.PopUpToolbarProfile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolbarProfile.Image = CType(resources.GetObject("PopUpToolbarProfile.Image"), System.Drawing.Image)
        Me.PopUpToolbarProfile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolbarProfile.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolbarProfile.Name = "PopUpToolbarProfile"
        Me.PopUpToolbarProfile.Size = New System.Drawing.Size(23, 28)
        Me.PopUpToolbarProfile.Text = "ToolStripButton8"
        Me.PopUpToolbarProfile.ToolTipText = "Profile..."
        '
        'PopUpToolbarPaint
        '
        Me.PopUpToolbarPaint.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolbarPaint.Image = CType(resources.GetObject("PopUpToolbarPaint.Image"), System.Drawing.Image)
        Me.PopUpToolbarPaint.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolbarPaint.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolbarPaint.Name = "PopUpToolbarPaint"
        Me.PopUpToolbarPaint.Size = New System.Drawing.Size(23, 28)
        Me.PopUpToolbarPaint.Text = "ToolStripButton9"
        Me.PopUpToolbarPaint.ToolTipText = "Picture Paint..."
        '
        'PopUpToolbarTextToolbar
        '
        Me.PopUpToolbarTextToolbar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolbarTextToolbar.Image = CType(resources.GetObject("PopUpToolbarTextToolbar.Image"), System.Drawing.Image)
        Me.PopUpToolbarTextToolbar.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolbarTextToolbar.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolbarTextToolbar.Name = "PopUpToolbarTextToolbar"
        Me.PopUpToolbarTextToolbar.Size = New System.Drawing.Size(23, 28)
        Me.PopUpToolbarTextToolbar.Text = "ToolStripButton10"
        Me.PopUpToolbarTextToolbar.ToolTipText = "Text Toolbar"
        '
        'PopUpToolbarTerrainToolbar
        '
        Me.PopUpToolbarTerrainToolbar.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolbarTerrainToolbar.Image = CType(resources.GetObject("PopUpToolbarTerrainToolbar.Image"), System.Drawing.Image)
        Me.PopUpToolbarTerrainToolbar.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolbarTerrainToolbar.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolbarTerrainToolbar.Name = "PopUpToolbarTerrainToolbar"
        Me.PopUpToolbarTerrainToolbar.Size = New System.Drawing.Size(23, 28)
        Me.PopUpToolbarTerrainToolbar.Text = "ToolStripButton8"
        Me.PopUpToolbarTerrainToolbar.ToolTipText = "Terrain Toolbar"
        '
        'PopUpToolbarElevate
        '
        Me.PopUpToolbarElevate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopUpToolbarElevate.Image = CType(resources.GetObject("PopUpToolbarElevate.Image"), System.Drawing.Image)
        Me.PopUpToolbarElevate.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopUpToolbarElevate.ImageTransparentColor = System.Drawing.Color.White
        Me.PopUpToolbarElevate.Name = "PopUpToolbarElevate"
        Me.PopUpToolbarElevate.Size = New System.Drawing.Size(23, 28)
        Me.PopUpToolbarElevate.Text = "ToolStripButton8"
        Me.PopUpToolbarElevate.ToolTipText = "Elevate..."
        '
        'PopupToolbarEditObject
        '
        Me.PopupToolbarEditObject.CheckOnClick = True
        Me.PopupToolbarEditObject.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PopupToolbarEditObject.Image = CType(resources.GetObject("PopupToolbarEditObject.Image"), System.Drawing.Image)
        Me.PopupToolbarEditObject.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.PopupToolbarEditObject.ImageTransparentColor = System.Drawing.Color.White
        Me.PopupToolbarEditObject.Name = "PopupToolbarEditObject"
        Me.PopupToolbarEditObject.Size = New System.Drawing.Size(26, 28)
        Me.PopupToolbarEditObject.Text = "ToolStripButton9"
        Me.PopupToolbarEditObject.ToolTipText = "Show Object Data Grid"
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.Label1)
        Me.Panel4.Controls.Add(Me.Label13)
        Me.Panel4.Controls.Add(Me.Label12)
        Me.Panel4.Controls.Add(Me.ProgressBar1)
        Me.Panel4.Location = New System.Drawing.Point(1108, 365)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(394, 74)
        Me.Panel4.TabIndex = 52
        Me.Panel4.Visible = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Chocolate
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(392, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "  Talrarel Working..."
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(234, 15)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(86, 18)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "100%"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(7, 26)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(138, 42)
        Me.Label12.TabIndex = 0
        Me.Label12.Text = "Working..."
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(151, 36)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(225, 18)
        Me.ProgressBar1.TabIndex = 2
        '
        'DrawingToolBar
        '
        Me.DrawingToolBar.BackColor = System.Drawing.SystemColors.Control
        Me.DrawingToolBar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.DrawingToolBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DrawingToolBar.Controls.Add(Me.ToolBar_CADedit)
        Me.DrawingToolBar.Controls.Add(Me.RunrailFPS)
        Me.DrawingToolBar.Controls.Add(Me.Button3)
        Me.DrawingToolBar.Controls.Add(Me.Button13)
        Me.DrawingToolBar.Controls.Add(Me.GroupBox3)
        Me.DrawingToolBar.Controls.Add(Me.GroupBox2)
        Me.DrawingToolBar.Controls.Add(Me.CheckBox1)
        Me.DrawingToolBar.Controls.Add(Me.ToolBar_Runrail)
        Me.DrawingToolBar.Location = New System.Drawing.Point(888, 11)
        Me.DrawingToolBar.Name = "DrawingToolBar"
        Me.DrawingToolBar.Size = New System.Drawing.Size(194, 394)
        Me.DrawingToolBar.TabIndex = 116
        Me.DrawingToolBar.Visible = False
        '
        'RunrailFPS
        '
        Me.RunrailFPS.Location = New System.Drawing.Point(109, 364)
        Me.RunrailFPS.Name = "RunrailFPS"
        Me.RunrailFPS.Size = New System.Drawing.Size(100, 58)
        Me.RunrailFPS.TabIndex = 58
        Me.RunrailFPS.Text = "0.0"
        '
        'Button3
        '
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.Location = New System.Drawing.Point(55, -2)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(25, 24)
        Me.Button3.TabIndex = 57
        Me.Button3.TabStop = False
        Me.Button3.Text = ">"
        Me.Button3.UseVisualStyleBackColor = True
        Me.Button3.Visible = False
        '
        'Button13
        '
        Me.Button13.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button13.Location = New System.Drawing.Point(-1, 0)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(25, 25)
        Me.Button13.TabIndex = 56
        Me.Button13.TabStop = False
        Me.Button13.Text = "<"
        Me.Button13.UseVisualStyleBackColor = True
        Me.Button13.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Speed2)
        Me.GroupBox3.Controls.Add(Me.Button12)
        Me.GroupBox3.Controls.Add(Me.Button8)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Button9)
        Me.GroupBox3.Controls.Add(Me.Button10)
        Me.GroupBox3.Location = New System.Drawing.Point(107, 207)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(73, 148)
        Me.GroupBox3.TabIndex = 47
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = " Train 2 "
        '
        'Speed2
        '
        Me.Speed2.Location = New System.Drawing.Point(44, 47)
        Me.Speed2.Maximum = 99
        Me.Speed2.Name = "Speed2"
        Me.Speed2.Size = New System.Drawing.Size(23, 88)
        Me.Speed2.TabIndex = 49
        Me.Speed2.Value = 90
        '
        'Button12
        '
        Me.Button12.ImageIndex = 10
        Me.Button12.ImageList = Me.DrawToolButtons
        Me.Button12.Location = New System.Drawing.Point(4, 15)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(31, 30)
        Me.Button12.TabIndex = 47
        Me.Button12.TabStop = False
        '
        'Button8
        '
        Me.Button8.ImageIndex = 24
        Me.Button8.ImageList = Me.DrawToolButtons
        Me.Button8.Location = New System.Drawing.Point(4, 47)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(31, 30)
        Me.Button8.TabIndex = 2
        Me.Button8.TabStop = False
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(38, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(32, 29)
        Me.Label6.TabIndex = 1
        Me.Label6.Text = "0"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Button9
        '
        Me.Button9.ImageIndex = 22
        Me.Button9.ImageList = Me.DrawToolButtons
        Me.Button9.Location = New System.Drawing.Point(4, 107)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(31, 30)
        Me.Button9.TabIndex = 45
        Me.Button9.TabStop = False
        '
        'Button10
        '
        Me.Button10.ImageIndex = 20
        Me.Button10.ImageList = Me.DrawToolButtons
        Me.Button10.Location = New System.Drawing.Point(4, 77)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(31, 30)
        Me.Button10.TabIndex = 44
        Me.Button10.TabStop = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Speed)
        Me.GroupBox2.Controls.Add(Me.Button11)
        Me.GroupBox2.Controls.Add(Me.Button2)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.Button7)
        Me.GroupBox2.Controls.Add(Me.Button5)
        Me.GroupBox2.Location = New System.Drawing.Point(108, 66)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(73, 139)
        Me.GroupBox2.TabIndex = 46
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = " Train 1 "
        '
        'Speed
        '
        Me.Speed.Location = New System.Drawing.Point(43, 46)
        Me.Speed.Maximum = 99
        Me.Speed.Name = "Speed"
        Me.Speed.Size = New System.Drawing.Size(23, 90)
        Me.Speed.TabIndex = 48
        Me.Speed.Value = 90
        '
        'Button11
        '
        Me.Button11.ImageIndex = 10
        Me.Button11.ImageList = Me.DrawToolButtons
        Me.Button11.Location = New System.Drawing.Point(4, 17)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(31, 30)
        Me.Button11.TabIndex = 46
        Me.Button11.TabStop = False
        '
        'Button2
        '
        Me.Button2.ImageIndex = 24
        Me.Button2.ImageList = Me.DrawToolButtons
        Me.Button2.Location = New System.Drawing.Point(4, 47)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(31, 30)
        Me.Button2.TabIndex = 2
        Me.Button2.TabStop = False
        '
        'Button7
        '
        Me.Button7.ImageIndex = 22
        Me.Button7.ImageList = Me.DrawToolButtons
        Me.Button7.Location = New System.Drawing.Point(4, 107)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(31, 30)
        Me.Button7.TabIndex = 45
        Me.Button7.TabStop = False
        '
        'Button5
        '
        Me.Button5.ImageIndex = 20
        Me.Button5.ImageList = Me.DrawToolButtons
        Me.Button5.Location = New System.Drawing.Point(4, 77)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(31, 30)
        Me.Button5.TabIndex = 44
        Me.Button5.TabStop = False
        '
        'CheckBox1
        '
        Me.CheckBox1.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox1.Image = CType(resources.GetObject("CheckBox1.Image"), System.Drawing.Image)
        Me.CheckBox1.Location = New System.Drawing.Point(42, 262)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(38, 37)
        Me.CheckBox1.TabIndex = 3
        Me.CheckBox1.TabStop = False
        Me.CheckBox1.Visible = False
        '
        'ToolStripDimensions
        '
        Me.ToolStripDimensions.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.ToolStripDimensions.AllowMerge = False
        Me.ToolStripDimensions.AutoSize = False
        Me.ToolStripDimensions.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripDimensions.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripDimensions.ImageScalingSize = New System.Drawing.Size(22, 22)
        Me.ToolStripDimensions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Dimension1ToolStripButton, Me.Dimension1TextToolStripButton, Me.ToolStripSeparator9, Me.Dimension2ToolStripButton, Me.Dimension2TextToolStripButton})
        Me.ToolStripDimensions.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStripDimensions.Location = New System.Drawing.Point(0, 0)
        Me.ToolStripDimensions.MinimumSize = New System.Drawing.Size(200, 25)
        Me.ToolStripDimensions.Name = "ToolStripDimensions"
        Me.ToolStripDimensions.Size = New System.Drawing.Size(201, 25)
        Me.ToolStripDimensions.TabIndex = 1
        '
        'Dimension1ToolStripButton
        '
        Me.Dimension1ToolStripButton.CheckOnClick = True
        Me.Dimension1ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Dimension1ToolStripButton.Image = CType(resources.GetObject("Dimension1ToolStripButton.Image"), System.Drawing.Image)
        Me.Dimension1ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Dimension1ToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.Dimension1ToolStripButton.Name = "Dimension1ToolStripButton"
        Me.Dimension1ToolStripButton.Size = New System.Drawing.Size(26, 22)
        Me.Dimension1ToolStripButton.ToolTipText = "Dimension Option  On/Off"
        '
        'Dimension1TextToolStripButton
        '
        Me.Dimension1TextToolStripButton.AutoSize = False
        Me.Dimension1TextToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Dimension1TextToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Dimension1TextToolStripButton.Name = "Dimension1TextToolStripButton"
        Me.Dimension1TextToolStripButton.Size = New System.Drawing.Size(50, 22)
        Me.Dimension1TextToolStripButton.Text = "999,999"
        Me.Dimension1TextToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Dimension1TextToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.Dimension1TextToolStripButton.ToolTipText = "Enter Dimension..."
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 25)
        '
        'Dimension2ToolStripButton
        '
        Me.Dimension2ToolStripButton.CheckOnClick = True
        Me.Dimension2ToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Dimension2ToolStripButton.Image = CType(resources.GetObject("Dimension2ToolStripButton.Image"), System.Drawing.Image)
        Me.Dimension2ToolStripButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.Dimension2ToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.Dimension2ToolStripButton.Name = "Dimension2ToolStripButton"
        Me.Dimension2ToolStripButton.Size = New System.Drawing.Size(26, 22)
        Me.Dimension2ToolStripButton.ToolTipText = "Dimension Option  On/Off"
        '
        'Dimension2TextToolStripButton
        '
        Me.Dimension2TextToolStripButton.AutoSize = False
        Me.Dimension2TextToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.Dimension2TextToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Dimension2TextToolStripButton.Name = "Dimension2TextToolStripButton"
        Me.Dimension2TextToolStripButton.Size = New System.Drawing.Size(50, 22)
        Me.Dimension2TextToolStripButton.Text = "999,999"
        Me.Dimension2TextToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Dimension2TextToolStripButton.ToolTipText = "Enter Dimension..."
        '
        'ToolStripCoordinates
        '
        Me.ToolStripCoordinates.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolStripCoordinates.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStripCoordinates.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CoordinateToolStripLabel, Me.CoordinateToolStripButton, Me.ToolStripSeparator3, Me.DeltaToolStripLabel, Me.DeltaToolStripButton, Me.ToolStripSeparator6, Me.ViewSizeToolStripLabel, Me.ViewSizeToolStripButton, Me.ToolStripSeparator8, Me.UnitsToolStripButton, Me.ToolStripSeparator17, Me.ScrollBarsToolStripButton})
        Me.ToolStripCoordinates.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStripCoordinates.Location = New System.Drawing.Point(201, 0)
        Me.ToolStripCoordinates.Name = "ToolStripCoordinates"
        Me.ToolStripCoordinates.Size = New System.Drawing.Size(610, 25)
        Me.ToolStripCoordinates.TabIndex = 0
        '
        'CoordinateToolStripLabel
        '
        Me.CoordinateToolStripLabel.AutoSize = False
        Me.CoordinateToolStripLabel.Image = CType(resources.GetObject("CoordinateToolStripLabel.Image"), System.Drawing.Image)
        Me.CoordinateToolStripLabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.CoordinateToolStripLabel.ImageTransparentColor = System.Drawing.Color.White
        Me.CoordinateToolStripLabel.Name = "CoordinateToolStripLabel"
        Me.CoordinateToolStripLabel.Size = New System.Drawing.Size(25, 22)
        '
        'CoordinateToolStripButton
        '
        Me.CoordinateToolStripButton.AutoSize = False
        Me.CoordinateToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.CoordinateToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CoordinateToolStripButton.Name = "CoordinateToolStripButton"
        Me.CoordinateToolStripButton.Size = New System.Drawing.Size(150, 22)
        Me.CoordinateToolStripButton.Text = "999,999: 999,999: 999,999"
        Me.CoordinateToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CoordinateToolStripButton.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.CoordinateToolStripButton.ToolTipText = "Enter Coordinates (x,y,z)..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'DeltaToolStripLabel
        '
        Me.DeltaToolStripLabel.AutoSize = False
        Me.DeltaToolStripLabel.Image = CType(resources.GetObject("DeltaToolStripLabel.Image"), System.Drawing.Image)
        Me.DeltaToolStripLabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.DeltaToolStripLabel.ImageTransparentColor = System.Drawing.Color.White
        Me.DeltaToolStripLabel.Name = "DeltaToolStripLabel"
        Me.DeltaToolStripLabel.Size = New System.Drawing.Size(22, 22)
        '
        'DeltaToolStripButton
        '
        Me.DeltaToolStripButton.AutoSize = False
        Me.DeltaToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.DeltaToolStripButton.Image = CType(resources.GetObject("DeltaToolStripButton.Image"), System.Drawing.Image)
        Me.DeltaToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.DeltaToolStripButton.Name = "DeltaToolStripButton"
        Me.DeltaToolStripButton.Size = New System.Drawing.Size(150, 22)
        Me.DeltaToolStripButton.Text = "999,999: 999,999: 999,999"
        Me.DeltaToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.DeltaToolStripButton.ToolTipText = "Enter Change in Coordinates (dx,dy,dz)..."
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 25)
        '
        'ViewSizeToolStripLabel
        '
        Me.ViewSizeToolStripLabel.AutoSize = False
        Me.ViewSizeToolStripLabel.Image = CType(resources.GetObject("ViewSizeToolStripLabel.Image"), System.Drawing.Image)
        Me.ViewSizeToolStripLabel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.ViewSizeToolStripLabel.Name = "ViewSizeToolStripLabel"
        Me.ViewSizeToolStripLabel.Size = New System.Drawing.Size(25, 22)
        '
        'ViewSizeToolStripButton
        '
        Me.ViewSizeToolStripButton.AutoSize = False
        Me.ViewSizeToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ViewSizeToolStripButton.Image = CType(resources.GetObject("ViewSizeToolStripButton.Image"), System.Drawing.Image)
        Me.ViewSizeToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ViewSizeToolStripButton.Name = "ViewSizeToolStripButton"
        Me.ViewSizeToolStripButton.Size = New System.Drawing.Size(150, 22)
        Me.ViewSizeToolStripButton.Text = "999,999: 999,999: 999,999"
        Me.ViewSizeToolStripButton.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ViewSizeToolStripButton.ToolTipText = "Enter View Size..."
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 25)
        '
        'UnitsToolStripButton
        '
        Me.UnitsToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.UnitsToolStripButton.Image = CType(resources.GetObject("UnitsToolStripButton.Image"), System.Drawing.Image)
        Me.UnitsToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.UnitsToolStripButton.Name = "UnitsToolStripButton"
        Me.UnitsToolStripButton.Size = New System.Drawing.Size(38, 22)
        Me.UnitsToolStripButton.Text = "Units"
        Me.UnitsToolStripButton.ToolTipText = "Enter Units..."
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        Me.ToolStripSeparator17.Size = New System.Drawing.Size(6, 25)
        '
        'ScrollBarsToolStripButton
        '
        Me.ScrollBarsToolStripButton.CheckOnClick = True
        Me.ScrollBarsToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ScrollBarsToolStripButton.Image = CType(resources.GetObject("ScrollBarsToolStripButton.Image"), System.Drawing.Image)
        Me.ScrollBarsToolStripButton.ImageTransparentColor = System.Drawing.Color.White
        Me.ScrollBarsToolStripButton.Name = "ScrollBarsToolStripButton"
        Me.ScrollBarsToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.ScrollBarsToolStripButton.Text = "ToolStripButton9"
        Me.ScrollBarsToolStripButton.ToolTipText = "Show/Hide Scrollbars"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.AllowMerge = False
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.None
        Me.MenuStrip1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ViewToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(1108, 47)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(148, 24)
        Me.MenuStrip1.Stretch = False
        Me.MenuStrip1.TabIndex = 4
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripMenuItem, Me.OpenToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.CloseToolStripMenuItem, Me.ToolStripMenuItem1, Me.ImportToolStripMenuItem, Me.ExportToolStripMenuItem, Me.PrintToolStripMenuItem, Me.ToolStripMenuItem2, Me.File1ToolStripMenuItem, Me.File2ToolStripMenuItem, Me.File3ToolStripMenuItem, Me.File4ToolStripMenuItem, Me.ToolStripMenuItem3, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'NewToolStripMenuItem
        '
        Me.NewToolStripMenuItem.Name = "NewToolStripMenuItem"
        Me.NewToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.NewToolStripMenuItem.Text = "&New"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.O), System.Windows.Forms.Keys)
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.OpenToolStripMenuItem.Text = "&Open"
        '
        'SaveToolStripMenuItem
        '
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.SaveToolStripMenuItem.Text = "&Save"
        '
        'SaveAsToolStripMenuItem
        '
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save &As..."
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Name = "CloseToolStripMenuItem"
        Me.CloseToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.CloseToolStripMenuItem.Text = "&Close"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(162, 6)
        '
        'ImportToolStripMenuItem
        '
        Me.ImportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportDXFToolStripMenuItem, Me.ImportToolStripMenuItem1, Me.MergeGartariaToolStripMenuItem})
        Me.ImportToolStripMenuItem.Name = "ImportToolStripMenuItem"
        Me.ImportToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.ImportToolStripMenuItem.Text = "&Import"
        '
        'ImportDXFToolStripMenuItem
        '
        Me.ImportDXFToolStripMenuItem.Name = "ImportDXFToolStripMenuItem"
        Me.ImportDXFToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.ImportDXFToolStripMenuItem.Text = "Import &DXF..."
        '
        'ImportToolStripMenuItem1
        '
        Me.ImportToolStripMenuItem1.Name = "ImportToolStripMenuItem1"
        Me.ImportToolStripMenuItem1.Size = New System.Drawing.Size(216, 22)
        Me.ImportToolStripMenuItem1.Text = "Import &Layers and Styles..."
        '
        'MergeGartariaToolStripMenuItem
        '
        Me.MergeGartariaToolStripMenuItem.Name = "MergeGartariaToolStripMenuItem"
        Me.MergeGartariaToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.MergeGartariaToolStripMenuItem.Text = "&Merge Talrarel 9, 10..."
        '
        'ExportToolStripMenuItem
        '
        Me.ExportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExportAsDXFToolStripMenuItem, Me.ExportAsGartaria53ToolStripMenuItem})
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.ExportToolStripMenuItem.Text = "E&xport"
        '
        'ExportAsDXFToolStripMenuItem
        '
        Me.ExportAsDXFToolStripMenuItem.Name = "ExportAsDXFToolStripMenuItem"
        Me.ExportAsDXFToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.ExportAsDXFToolStripMenuItem.Text = "Export as &DXF..."
        '
        'ExportAsGartaria53ToolStripMenuItem
        '
        Me.ExportAsGartaria53ToolStripMenuItem.Name = "ExportAsGartaria53ToolStripMenuItem"
        Me.ExportAsGartaria53ToolStripMenuItem.Size = New System.Drawing.Size(194, 22)
        Me.ExportAsGartaria53ToolStripMenuItem.Text = "Export as Talrarel 9.53"
        '
        'PrintToolStripMenuItem
        '
        Me.PrintToolStripMenuItem.Name = "PrintToolStripMenuItem"
        Me.PrintToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.PrintToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.PrintToolStripMenuItem.Text = "&Print..."
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(162, 6)
        '
        'File1ToolStripMenuItem
        '
        Me.File1ToolStripMenuItem.Name = "File1ToolStripMenuItem"
        Me.File1ToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.File1ToolStripMenuItem.Text = "File 1"
        '
        'File2ToolStripMenuItem
        '
        Me.File2ToolStripMenuItem.Name = "File2ToolStripMenuItem"
        Me.File2ToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.File2ToolStripMenuItem.Text = "File 2"
        '
        'File3ToolStripMenuItem
        '
        Me.File3ToolStripMenuItem.Name = "File3ToolStripMenuItem"
        Me.File3ToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.File3ToolStripMenuItem.Text = "File 3"
        '
        'File4ToolStripMenuItem
        '
        Me.File4ToolStripMenuItem.Name = "File4ToolStripMenuItem"
        Me.File4ToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.File4ToolStripMenuItem.Text = "File 4"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(162, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
    End Sub

End Class
