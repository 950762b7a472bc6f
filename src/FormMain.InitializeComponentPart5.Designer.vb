Partial Class FormMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponentPart5()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.TreeViewMenuPicturePaint.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuPicturePaint.Text = "Picture Paint..."
        '
        'TreeViewMenuProfile
        '
        Me.TreeViewMenuProfile.Name = "TreeViewMenuProfile"
        Me.TreeViewMenuProfile.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuProfile.Text = "Profile..."
        '
        'TreeViewMenuSep1
        '
        Me.TreeViewMenuSep1.Name = "TreeViewMenuSep1"
        Me.TreeViewMenuSep1.Size = New System.Drawing.Size(195, 6)
        '
        'TreeViewMenuUndo
        '
        Me.TreeViewMenuUndo.Name = "TreeViewMenuUndo"
        Me.TreeViewMenuUndo.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuUndo.Text = "Undo"
        '
        'TreeViewMenuRedo
        '
        Me.TreeViewMenuRedo.Name = "TreeViewMenuRedo"
        Me.TreeViewMenuRedo.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuRedo.Text = "Redo"
        '
        'TreeViewMenuSep2
        '
        Me.TreeViewMenuSep2.Name = "TreeViewMenuSep2"
        Me.TreeViewMenuSep2.Size = New System.Drawing.Size(195, 6)
        '
        'TreeViewMenuBringToFront
        '
        Me.TreeViewMenuBringToFront.Name = "TreeViewMenuBringToFront"
        Me.TreeViewMenuBringToFront.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuBringToFront.Text = "Bring to Front"
        '
        'TreeViewMenuSendToBack
        '
        Me.TreeViewMenuSendToBack.Name = "TreeViewMenuSendToBack"
        Me.TreeViewMenuSendToBack.Size = New System.Drawing.Size(198, 22)
        Me.TreeViewMenuSendToBack.Text = "Send to Back"
        '
        'dgvObjectMenu
        '
        Me.dgvObjectMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.dgvObjectMenuHelp, Me.ToolStripSeparator22, Me.dgvObjectMenuLayers, Me.dgvObjectMenuStyles, Me.ToolStripSeparator30, Me.dgvObjectMenuDelete, Me.ToolStripSeparator29, Me.dgvObjectMenuPicturePaint, Me.dgvObjectMenuProfile, Me.ToolStripSeparator23, Me.dgvObjectMenuUndo, Me.dgvObjectMenuRedo, Me.ToolStripSeparator24, Me.dgvObjectMenuFront, Me.dgvObjectMenuBack})
        Me.dgvObjectMenu.Name = "PopUpMenu"
        Me.dgvObjectMenu.Size = New System.Drawing.Size(193, 254)
        '
        'dgvObjectMenuHelp
        '
        Me.dgvObjectMenuHelp.Name = "dgvObjectMenuHelp"
        Me.dgvObjectMenuHelp.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuHelp.Text = "Help..."
        '
        'ToolStripSeparator22
        '
        Me.ToolStripSeparator22.Name = "ToolStripSeparator22"
        Me.ToolStripSeparator22.Size = New System.Drawing.Size(189, 6)
        '
        'dgvObjectMenuLayers
        '
        Me.dgvObjectMenuLayers.Name = "dgvObjectMenuLayers"
        Me.dgvObjectMenuLayers.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuLayers.Text = "Edit Layers..."
        '
        'dgvObjectMenuStyles
        '
        Me.dgvObjectMenuStyles.Name = "dgvObjectMenuStyles"
        Me.dgvObjectMenuStyles.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuStyles.Text = "Edit Styles..."
        '
        'ToolStripSeparator30
        '
        Me.ToolStripSeparator30.Name = "ToolStripSeparator30"
        Me.ToolStripSeparator30.Size = New System.Drawing.Size(189, 6)
        '
        'dgvObjectMenuDelete
        '
        Me.dgvObjectMenuDelete.Name = "dgvObjectMenuDelete"
        Me.dgvObjectMenuDelete.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuDelete.Text = "Delete Object"
        '
        'ToolStripSeparator29
        '
        Me.ToolStripSeparator29.Name = "ToolStripSeparator29"
        Me.ToolStripSeparator29.Size = New System.Drawing.Size(189, 6)
        '
        'dgvObjectMenuPicturePaint
        '
        Me.dgvObjectMenuPicturePaint.Name = "dgvObjectMenuPicturePaint"
        Me.dgvObjectMenuPicturePaint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.G), System.Windows.Forms.Keys)
        Me.dgvObjectMenuPicturePaint.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuPicturePaint.Text = "Picture Paint..."
        '
        'dgvObjectMenuProfile
        '
        Me.dgvObjectMenuProfile.Name = "dgvObjectMenuProfile"
        Me.dgvObjectMenuProfile.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuProfile.Text = "Profile..."
        '
        'ToolStripSeparator23
        '
        Me.ToolStripSeparator23.Name = "ToolStripSeparator23"
        Me.ToolStripSeparator23.Size = New System.Drawing.Size(189, 6)
        '
        'dgvObjectMenuUndo
        '
        Me.dgvObjectMenuUndo.Name = "dgvObjectMenuUndo"
        Me.dgvObjectMenuUndo.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuUndo.Text = "Undo"
        '
        'dgvObjectMenuRedo
        '
        Me.dgvObjectMenuRedo.Name = "dgvObjectMenuRedo"
        Me.dgvObjectMenuRedo.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuRedo.Text = "Redo"
        '
        'ToolStripSeparator24
        '
        Me.ToolStripSeparator24.Name = "ToolStripSeparator24"
        Me.ToolStripSeparator24.Size = New System.Drawing.Size(189, 6)
        '
        'dgvObjectMenuFront
        '
        Me.dgvObjectMenuFront.Name = "dgvObjectMenuFront"
        Me.dgvObjectMenuFront.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuFront.Text = "Bring to Front"
        '
        'dgvObjectMenuBack
        '
        Me.dgvObjectMenuBack.Name = "dgvObjectMenuBack"
        Me.dgvObjectMenuBack.Size = New System.Drawing.Size(192, 22)
        Me.dgvObjectMenuBack.Text = "Send to Back"
        '
        'EditObjectDGV
        '
        Me.EditObjectDGV.AllowUserToAddRows = False
        Me.EditObjectDGV.AllowUserToDeleteRows = False
        Me.EditObjectDGV.AllowUserToResizeRows = False
        Me.EditObjectDGV.BackgroundColor = System.Drawing.SystemColors.ControlDark
        Me.EditObjectDGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.EditObjectDGV.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.EditObjectDGV.DrawingIndex = 0
        Me.EditObjectDGV.EditObject = Nothing
        Me.EditObjectDGV.Location = New System.Drawing.Point(0, 73)
        Me.EditObjectDGV.MultiSelect = False
        Me.EditObjectDGV.Name = "EditObjectDGV"
        Me.EditObjectDGV.ObjectNumber = 0
        Me.EditObjectDGV.ReadOnly = True
        Me.EditObjectDGV.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditObjectDGV.RowTemplate.Height = 17
        Me.EditObjectDGV.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.EditObjectDGV.Size = New System.Drawing.Size(415, 34)
        Me.EditObjectDGV.TabIndex = 8
        '
        'FontSizeTbFtin
        '
        Me.FontSizeTbFtin.AutoCompleteCustomSource.AddRange(New String() {"", ""})
        Me.FontSizeTbFtin.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.FontSizeTbFtin.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource
        Me.FontSizeTbFtin.HideSelection = False
        Me.FontSizeTbFtin.Location = New System.Drawing.Point(4, 29)
        Me.FontSizeTbFtin.Name = "FontSizeTbFtin"
        Me.FontSizeTbFtin.Size = New System.Drawing.Size(101, 20)
        Me.FontSizeTbFtin.TabIndex = 4
        '
        'DgvObject
        '
        Me.DgvObject.AllowUserToAddRows = False
        Me.DgvObject.AllowUserToDeleteRows = False
        Me.DgvObject.AllowUserToResizeRows = False
        Me.DgvObject.BackgroundColor = System.Drawing.SystemColors.ControlDark
        Me.DgvObject.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DgvObject.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvObject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DgvObject.DrawingIndex = 0
        Me.DgvObject.EditObject = Nothing
        Me.DgvObject.Location = New System.Drawing.Point(0, 72)
        Me.DgvObject.MultiSelect = False
        Me.DgvObject.Name = "DgvObject"
        Me.DgvObject.ObjectNumber = 0
        Me.DgvObject.ReadOnly = True
        Me.DgvObject.RowTemplate.DefaultCellStyle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DgvObject.RowTemplate.Height = 17
        Me.DgvObject.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.DgvObject.Size = New System.Drawing.Size(212, 154)
        Me.DgvObject.TabIndex = 7
        '
        'FormMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(780, 429)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Controls.Add(Me.PopUpToolBar)
        Me.Controls.Add(Me.PictureBox4)
        Me.Controls.Add(Me.DrawingToolBar)
        Me.Controls.Add(Me.SplitContainer2)
        Me.Controls.Add(Me.Panel4)
        Me.DataBindings.Add(New System.Windows.Forms.Binding("Location", My.MySettings.Default, "_Location", True, System.Windows.Forms.DataSourceUpdateMode.OnPropertyChanged))
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Location = My.MySettings.Default._Location
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(300, 200)
        Me.Name = "FormMain"
        Me.Text = "Talrarel"
        Me.WindowState = My.MySettings.Default._WindowState
        Me.TabControl2.ResumeLayout(False)
        Me.ObjectsTab.ResumeLayout(False)
        Me.ObjectsTab.PerformLayout()
        Me.DrawingTreeToolStrip.ResumeLayout(False)
        Me.DrawingTreeToolStrip.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayersTab.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.LayerPropertiesToolStrip1.ResumeLayout(False)
        Me.LayerPropertiesToolStrip1.PerformLayout()
        Me.PropertiesEndCapsToolStrip.ResumeLayout(False)
        Me.PropertiesEndCapsToolStrip.PerformLayout()
        Me.FiguresTab.ResumeLayout(False)
        Me.FiguresTabToolStrip.ResumeLayout(False)
        Me.FiguresTabToolStrip.PerformLayout()
        Me.PanelMain.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelRight.ResumeLayout(False)
        Me.PanelRight.PerformLayout()
        CType(Me.PictureBoxSideRight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelLeft.ResumeLayout(False)
        Me.PanelLeft.PerformLayout()
        CType(Me.PictureBoxSideLeft, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelTop.ResumeLayout(False)
        Me.PanelTop.PerformLayout()
        Me.TerrainToolbar.ResumeLayout(False)
        Me.TerrainToolStrip.ResumeLayout(False)
        Me.TerrainToolStrip.PerformLayout()
        Me.TextToolBar.ResumeLayout(False)
        Me.TextToolBar.PerformLayout()
        Me.SymbolsToolbar.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PopUpToolBar.ResumeLayout(False)
        Me.PopUpToolBar.PerformLayout()
        Me.PopUpToolStrip.ResumeLayout(False)
        Me.PopUpToolStrip.PerformLayout()
        Me.PopUpToolStrip2.ResumeLayout(False)
        Me.PopUpToolStrip2.PerformLayout()
        Me.Panel4.ResumeLayout(False)
        Me.DrawingToolBar.ResumeLayout(False)
        Me.DrawingToolBar.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ToolStripDimensions.ResumeLayout(False)
        Me.ToolStripDimensions.PerformLayout()
        Me.ToolStripCoordinates.ResumeLayout(False)
        Me.ToolStripCoordinates.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStripFile.ResumeLayout(False)
        Me.ToolStripFile.PerformLayout()
        Me.ToolStripZoom.ResumeLayout(False)
        Me.ToolStripZoom.PerformLayout()
        Me.ToolStripGrid.ResumeLayout(False)
        Me.ToolStripGrid.PerformLayout()
        Me.ToolStripLabels.ResumeLayout(False)
        Me.ToolStripLabels.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.ResumeLayout(False)
        CType(Me.PropertiesPb, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TreeViewMenu.ResumeLayout(False)
        Me.dgvObjectMenu.ResumeLayout(False)
        CType(Me.EditObjectDGV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DgvObject, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
