' Declares some of the main form's menu and toolbar controls as fields, so code anywhere in this
' partial class can build, place and handle them. Each field is Friend WithEvents: any code in the
' assembly can reach it, and methods can bind to its events with a Handles clause. Assigning a new
' control to one of these fields moves those handlers to the new instance. The Imports bring
' DirectX, Direct3D and an Imaging alias into scope for this file.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Imaging = System.Drawing.Imaging

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents SaveSettingsOnExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutGartariaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NewToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents SaveToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents PrintToolStripButton As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' Coordinate, Delta and ViewSize each get both a button and a label further down, so changing
    ''' one readout usually means touching both fields of its pair.
    ''' </summary>
    Friend WithEvents CoordinateToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents DeltaToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ViewSizeToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CoordinateToolStripLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents DeltaToolStripLabel As System.Windows.Forms.ToolStripLabel
    Friend WithEvents ViewSizeToolStripLabel As System.Windows.Forms.ToolStripLabel
    ''' <summary>
    ''' Each dimension, 1 and 2, has a plain button and a separate Text button.
    ''' </summary>
    Friend WithEvents Dimension1ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Dimension1TextToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Dimension2ToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Dimension2TextToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolBarsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ZoomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LayerAndStylePropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InstructionLineToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GridSnapOrthoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CoordinatesViewSizeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DimensionsAutoToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator10 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    ''' <summary>
    ''' This is a ToolBarButton, not a ToolStripItem. It has no Click event of its own, so its
    ''' clicks arrive through the owning ToolBar's ButtonClick event.
    ''' </summary>
    Friend WithEvents Runrail_ResetTurnouts As System.Windows.Forms.ToolBarButton
    ''' <summary>
    ''' Unlike the items above, this is a ToolStrip container, which holds ToolStripItems in its
    ''' Items collection.
    ''' </summary>
    Friend WithEvents DrawingTreeToolStrip As System.Windows.Forms.ToolStrip
End Class
