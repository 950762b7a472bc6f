' Declares the form's controls, menus and toolbar items as Friend WithEvents fields, so code in
' the same assembly can reach them and any method of the class with a Handles clause naming one of
' them receives its events. No field gets a value here; each stays Nothing until it is assigned,
' and a Handles-bound handler fires only after that assignment. Because the class is Partial, any
' other part of FormMain that states a base class must name the same Form base.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Assigning a new control to a WithEvents field detaches Handles-bound handlers from the old
    ''' instance and attaches them to the new one, and assigning Nothing detaches them.
    ''' </summary>
    Friend WithEvents FontItalicCb As System.Windows.Forms.CheckBox
    Friend WithEvents FontBoldCb As System.Windows.Forms.CheckBox
    Friend WithEvents FontNameCombo As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' DgvObject is typed as CRObjectDGV, so only the events that type exposes can be handled
    ''' through this field.
    ''' </summary>
    Friend WithEvents DgvObject As CRObjectDGV
    ''' <summary>
    ''' The ToolStripMenuItem and separator fields that follow appear in a menu only once they are
    ''' added to a strip's Items collection. Declaring them here does not place them.
    ''' </summary>
    Friend WithEvents TreeViewMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TreeViewMenuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeViewMenuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeViewMenuSep1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TreeViewMenuDeleteObject As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeViewMenuDeleteFromFigure As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeViewMenuMergeChildFigures As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeViewMenuProfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeViewMenuSep2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TreeViewMenuBringToFront As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeViewMenuSendToBack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TreeViewMenuDeleteFigureDefinition As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter

    Friend WithEvents TreeViewMenuPicturePaint As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Renaming any of these fields breaks every Handles clause that names it. That shows up as a
    ''' compile error, not as a silent loss of event wiring.
    ''' </summary>
    Friend WithEvents dgvObjectMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents dgvObjectMenuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator22 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents dgvObjectMenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvObjectMenuPicturePaint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator23 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents dgvObjectMenuUndo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvObjectMenuRedo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator24 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents dgvObjectMenuFront As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvObjectMenuBack As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvObjectMenuLayers As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvObjectMenuStyles As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgvObjectMenuProfile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator26 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator28 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator30 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator29 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' FontSizeTbFtin is of type Gartaria.TextFtIn, and its events reach handlers only if that type
    ''' declares them.
    ''' </summary>
    Friend WithEvents FontSizeTbFtin As Gartaria.TextFtIn
    Friend WithEvents ToolStripSeparator21 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TreeViewMenuHelp As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton7 As System.Windows.Forms.ToolStripButton
    Friend WithEvents TreeViewMenuFillChildFigures As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' PopUpToolBar is a Panel and PopUpToolStrip is a ToolStrip. The buttons after them are
    ''' ToolStripButtons whose Click events can be handled through these fields once the buttons are
    ''' created.
    ''' </summary>
    Friend WithEvents PopUpToolBar As System.Windows.Forms.Panel
    Friend WithEvents PopUpToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents PopUpToolBarFreehandEdit As System.Windows.Forms.ToolStripButton
    Friend WithEvents PopupToolbarCancel As System.Windows.Forms.ToolStripButton
    Friend WithEvents PopupToolbarCopy As System.Windows.Forms.ToolStripButton
    Friend WithEvents PopupToolbarChange As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator33 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PopupToolbarDelete As System.Windows.Forms.ToolStripButton
    Friend WithEvents PopUpToolbarShowAll As System.Windows.Forms.ToolStripButton


End Class
