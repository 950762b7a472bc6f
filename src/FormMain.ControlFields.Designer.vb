Partial Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents testFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ArcBetweenArcs As System.Windows.Forms.ToolBarButton
    Friend WithEvents PicturesToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CopyPictureInFence As System.Windows.Forms.ToolBarButton
    Friend WithEvents SavePictureInFence As System.Windows.Forms.ToolBarButton
    Friend WithEvents InsertPictureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LayersTab As System.Windows.Forms.TabPage
    Friend WithEvents StylesList As System.Windows.Forms.ListBox
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents LayerPropertiesTreeView As System.Windows.Forms.TreeView
    Friend WithEvents DrawingToolbarButtonList As System.Windows.Forms.ImageList
    Friend WithEvents AutoFindToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ArcBetweenTangents As System.Windows.Forms.ToolBarButton
    Friend WithEvents ArcBetweenLineArc As System.Windows.Forms.ToolBarButton
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TerrainToolbar As System.Windows.Forms.Panel
    Friend WithEvents TerrainToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel2 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripButton6 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripLabel3 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripLabel4 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ToolStripSeparator15 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Friend WithEvents ToolStripButton5 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator18 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SymbolsToolbar As System.Windows.Forms.Panel
    Friend WithEvents ToolStripSeparator19 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator20 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents BringToFrontToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SendToBackToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents ExportAsGartaria53ToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents PictureBox4 As PictureBox
    Friend WithEvents TerrainToolStripButton As ToolStripButton
    Friend WithEvents TextToolBar As System.Windows.Forms.Panel
    Friend WithEvents EditTextTb As System.Windows.Forms.TextBox
End Class
