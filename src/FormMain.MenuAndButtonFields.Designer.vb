Partial Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolStripSeparator35 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator36 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton8 As System.Windows.Forms.ToolStripButton
    Friend WithEvents RunrailFPS As System.Windows.Forms.Label
Friend WithEvents Runrail_Help As System.Windows.Forms.ToolBarButton
Friend WithEvents PopupToolbarEditObject As System.Windows.Forms.ToolStripButton
Friend WithEvents EditObjectDGV As Gartaria.CRObjectDGV
    Friend WithEvents ToolStripSeparator17 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ScrollBarsToolStripButton As System.Windows.Forms.ToolStripButton

    Friend WithEvents View3dToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents LayerPropertiesStylesEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents PopupToolbarZoomFence As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents HelpToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents ShowHelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowPDFManualToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutTalrarelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TalrarelcomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TalrarelcomSupportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PopupToolbarCopyClipboard As System.Windows.Forms.ToolStripButton
    Friend WithEvents PopupToolbarPaste As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton9 As System.Windows.Forms.ToolStripButton
    Friend WithEvents PropertiesPb As System.Windows.Forms.PictureBox

Friend WithEvents CADedit_CreateFigure As System.Windows.Forms.ToolBarButton

End Class
