Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.DrawToolButtons = New System.Windows.Forms.ImageList(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.ToolBar_CADedit = New System.Windows.Forms.ToolBar
        Me.Cadedit_Freehand = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Delete = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Copy = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Move = New System.Windows.Forms.ToolBarButton
        Me.CADedit_ChangeProperties = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Rotate = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Size = New System.Windows.Forms.ToolBarButton
        Me.CADedit_FlipUpDown = New System.Windows.Forms.ToolBarButton
        Me.CADedit_FlipLeftRight = New System.Windows.Forms.ToolBarButton
        Me.ArcReverse = New System.Windows.Forms.ToolBarButton
        Me.CADedit_DivideIntoSegments = New System.Windows.Forms.ToolBarButton
        Me.CADedit_DivideAtSpacing = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Elevate = New System.Windows.Forms.ToolBarButton
        Me.PopUpObject = New System.Windows.Forms.ToolBarButton
        Me.CADedit_FigureCreate = New System.Windows.Forms.ToolBarButton
        Me.CADedit_RemoveFromFigure = New System.Windows.Forms.ToolBarButton
        Me.CADedit_DeleteFigureDef = New System.Windows.Forms.ToolBarButton
        Me.CADedit_ObjectEditor = New System.Windows.Forms.ToolBarButton
        Me.ToolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Align = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Offset = New System.Windows.Forms.ToolBarButton
        Me.CADedit_DivideAtPoint = New System.Windows.Forms.ToolBarButton
        Me.CADedit_DivideAtIntersection = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Trim = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Extend = New System.Windows.Forms.ToolBarButton
        Me.CADedit_Info = New System.Windows.Forms.ToolBarButton
        Me.CADedit_AutoCreateFigure = New System.Windows.Forms.ToolBarButton
        Me.CADedit_InsertTurnout = New System.Windows.Forms.ToolBarButton
        Me.CADedit_SlideTurnout = New System.Windows.Forms.ToolBarButton
        Me.CADedit_ConnectTurnout = New System.Windows.Forms.ToolBarButton
        Me.CADedit_YardLadder = New System.Windows.Forms.ToolBarButton
        Me.CADedit_CrossoverTurnouts = New System.Windows.Forms.ToolBarButton
        Me.space = New System.Windows.Forms.ToolBarButton
        Me.LineFreehand = New System.Windows.Forms.ToolBarButton
        Me.LineMultiple = New System.Windows.Forms.ToolBarButton
        Me.LineRectangle = New System.Windows.Forms.ToolBarButton
        Me.LineVertical = New System.Windows.Forms.ToolBarButton
        Me.LinePerpendicular = New System.Windows.Forms.ToolBarButton
        Me.LineBetweenArcs = New System.Windows.Forms.ToolBarButton
        Me.LineArcPoint = New System.Windows.Forms.ToolBarButton
        Me.LineTangent = New System.Windows.Forms.ToolBarButton
        Me.LineProject = New System.Windows.Forms.ToolBarButton
        Me.LineHorizontalDimension = New System.Windows.Forms.ToolBarButton
        Me.LineVerticalDimension = New System.Windows.Forms.ToolBarButton
        Me.LineAlignedDimension = New System.Windows.Forms.ToolBarButton
        Me.ArcPcToRadis = New System.Windows.Forms.ToolBarButton
        Me.ArcRadiustoPC = New System.Windows.Forms.ToolBarButton
        Me.ArcFullCircle = New System.Windows.Forms.ToolBarButton
        Me.ArcBetweenTangents = New System.Windows.Forms.ToolBarButton
        Me.ArcBetweenLineArc = New System.Windows.Forms.ToolBarButton
        Me.ArcBetweenArcs = New System.Windows.Forms.ToolBarButton
        Me.ArcTangent = New System.Windows.Forms.ToolBarButton
        Me.ArcProject = New System.Windows.Forms.ToolBarButton
        Me.SprialFreehand = New System.Windows.Forms.ToolBarButton
        Me.SpiralParallelToTangent = New System.Windows.Forms.ToolBarButton
        Me.SpiralFitToTangent = New System.Windows.Forms.ToolBarButton
        Me.SpiralBetweenTangents = New System.Windows.Forms.ToolBarButton
        Me.SpiralBetweenTangentsWithArc = New System.Windows.Forms.ToolBarButton
        Me.SpiralTangent = New System.Windows.Forms.ToolBarButton
        Me.TextDraw = New System.Windows.Forms.ToolBarButton
        Me.PointFreehand = New System.Windows.Forms.ToolBarButton
        Me.PointDistanceAzimuth = New System.Windows.Forms.ToolBarButton
        Me.PointDistanceAngle = New System.Windows.Forms.ToolBarButton
        Me.PointOnLine = New System.Windows.Forms.ToolBarButton
        Me.PointOnArc = New System.Windows.Forms.ToolBarButton
        Me.PointRadius = New System.Windows.Forms.ToolBarButton
        Me.SavePictureInFence = New System.Windows.Forms.ToolBarButton
        Me.ToolBar_Runrail = New System.Windows.Forms.ToolBar
        Me.Runrail_ChangeTurnout = New System.Windows.Forms.ToolBarButton
        Me.Runrail_UnCouple = New System.Windows.Forms.ToolBarButton
        Me.Runrail_CarSize = New System.Windows.Forms.ToolBarButton
        Me.Runrail_ResetTurnouts = New System.Windows.Forms.ToolBarButton
        Me.Runrail_Help = New System.Windows.Forms.ToolBarButton
        Me.HScroll1 = New System.Windows.Forms.HScrollBar
        Me.VScroll1 = New System.Windows.Forms.VScrollBar
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.ObjectsTab = New System.Windows.Forms.TabPage
        Me.DrawingTreeToolStrip = New System.Windows.Forms.ToolStrip
        Me.UpdateToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.AutoUpdateToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.LayersTab = New System.Windows.Forms.TabPage
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.LayerPropertiesToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.LayerPropertiesVisibleButton = New System.Windows.Forms.ToolStripButton
        Me.LayerPropertiesFrozenButton = New System.Windows.Forms.ToolStripButton
        Me.LayerPropertiesHiddenButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator31 = New System.Windows.Forms.ToolStripSeparator
        Me.LayerPropertiesLayersEdit = New System.Windows.Forms.ToolStripButton
        Me.LayerPropertiesTreeView = New System.Windows.Forms.TreeView
        Me.PropertiesEndCapsToolStrip = New System.Windows.Forms.ToolStrip
        Me.PropertiesToolstripStartEndcap = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem11 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripMenuItem
        Me.PropertiesToolstripEndEndcap = New System.Windows.Forms.ToolStripDropDownButton
        Me.ToolStripMenuItem16 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem19 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem20 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem21 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripMenuItem
        Me.LayerPropertiesStylesEdit = New System.Windows.Forms.ToolStripButton
        Me.StylesList = New System.Windows.Forms.ListBox
        Me.FiguresTab = New System.Windows.Forms.TabPage
        Me.FiguresTabToolStrip = New System.Windows.Forms.ToolStrip
        Me.FiguresOpenToolstripButton = New System.Windows.Forms.ToolStripButton
        Me.ChangeToolstripButton = New System.Windows.Forms.ToolStripButton
        Me.FiguresList = New System.Windows.Forms.ListBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Label9 = New System.Windows.Forms.Label
        Me.HScrollBar1 = New System.Windows.Forms.HScrollBar
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.PanelMain = New System.Windows.Forms.Panel
        Me.PanelBottom = New System.Windows.Forms.Panel
        Me.PanelRight = New System.Windows.Forms.Panel
        Me.LabelYZPlane = New System.Windows.Forms.Label
        Me.ToolBarSideRight = New System.Windows.Forms.ToolBar
        Me.SideRightZoomAll = New System.Windows.Forms.ToolBarButton
        Me.SideRightZoomIn = New System.Windows.Forms.ToolBarButton
        Me.SideRightZoomOut = New System.Windows.Forms.ToolBarButton
        Me.SideRightMax = New System.Windows.Forms.ToolBarButton
        Me.SideRightZoomFence = New System.Windows.Forms.ToolBarButton
        Me.VScrollBar2 = New System.Windows.Forms.VScrollBar
        Me.PictureBoxSideRight = New System.Windows.Forms.PictureBox
        Me.HScrollBar2 = New System.Windows.Forms.HScrollBar
        Me.SplitterVert = New System.Windows.Forms.Splitter
        Me.PanelLeft = New System.Windows.Forms.Panel
        Me.LabelXZPlane = New System.Windows.Forms.Label
        Me.ToolBarSideLeft = New System.Windows.Forms.ToolBar
        Me.SideLeftZoomAll = New System.Windows.Forms.ToolBarButton
        Me.SideLeftZoomIn = New System.Windows.Forms.ToolBarButton
        Me.SideLeftZoomOut = New System.Windows.Forms.ToolBarButton
        Me.SideLeftMax = New System.Windows.Forms.ToolBarButton
        Me.SideLeftZoomFence = New System.Windows.Forms.ToolBarButton
        Me.PictureBoxSideLeft = New System.Windows.Forms.PictureBox
        Me.SplitterHorz = New System.Windows.Forms.Splitter
        Me.PanelTop = New System.Windows.Forms.Panel
        Me.TerrainToolbar = New System.Windows.Forms.Panel
        Me.TerrainToolStrip = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator16 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripSeparator18 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripLabel4 = New System.Windows.Forms.ToolStripLabel
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton9 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton
        Me.EditTextTb = New System.Windows.Forms.TextBox
        Me.TextToolBar = New System.Windows.Forms.Panel
        Me.FontItalicCb = New System.Windows.Forms.CheckBox
        Me.FontBoldCb = New System.Windows.Forms.CheckBox
        Me.FontNameCombo = New System.Windows.Forms.ComboBox
        Me.SymbolsToolbar = New System.Windows.Forms.Panel
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.Button4 = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.LabelXYPlane = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PopUpToolBar = New System.Windows.Forms.Panel
        Me.PopUpToolStrip = New System.Windows.Forms.ToolStrip
        Me.PopupToolbarCancel = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolBarFreehandEdit = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator35 = New System.Windows.Forms.ToolStripSeparator
        Me.PopupToolbarZoomFence = New System.Windows.Forms.ToolStripButton
        Me.PopupToolbarZoomLast = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolbarShowAll = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolbarZoomObject = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator33 = New System.Windows.Forms.ToolStripSeparator
        Me.PopupToolbarDelete = New System.Windows.Forms.ToolStripButton
        Me.PopupToolbarCopy = New System.Windows.Forms.ToolStripButton
        Me.PopupToolbarChange = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator36 = New System.Windows.Forms.ToolStripSeparator
        Me.PopupToolbarLast = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolStrip2 = New System.Windows.Forms.ToolStrip
        Me.PopupToolbarUndo = New System.Windows.Forms.ToolStripButton
        Me.PopupToolbarRedo = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator32 = New System.Windows.Forms.ToolStripSeparator
        Me.PopupToolbarFront = New System.Windows.Forms.ToolStripButton
        Me.PopupToolbarBack = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator34 = New System.Windows.Forms.ToolStripSeparator
        Me.PopupToolbarCopyClipboard = New System.Windows.Forms.ToolStripButton
        Me.PopupToolbarPaste = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator
        Me.PopupToolbarCreateFigure = New System.Windows.Forms.ToolStripButton
        Me.PopupToolbarDeleteFigureDef = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolbarClone = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolbarProfile = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolbarPaint = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolbarTextToolbar = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolbarTerrainToolbar = New System.Windows.Forms.ToolStripButton
        Me.PopUpToolbarElevate = New System.Windows.Forms.ToolStripButton
        Me.PopupToolbarEditObject = New System.Windows.Forms.ToolStripButton
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.DrawingToolBar = New System.Windows.Forms.Panel
        Me.RunrailFPS = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button13 = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.Speed2 = New System.Windows.Forms.VScrollBar
        Me.Button12 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.Button9 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Speed = New System.Windows.Forms.VScrollBar
        Me.Button11 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.ToolStripDimensions = New System.Windows.Forms.ToolStrip
        Me.Dimension1ToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.Dimension1TextToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator
        Me.Dimension2ToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.Dimension2TextToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripCoordinates = New System.Windows.Forms.ToolStrip
        Me.CoordinateToolStripLabel = New System.Windows.Forms.ToolStripLabel
        Me.CoordinateToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.DeltaToolStripLabel = New System.Windows.Forms.ToolStripLabel
        Me.DeltaToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.ViewSizeToolStripLabel = New System.Windows.Forms.ToolStripLabel
        Me.ViewSizeToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator
        Me.UnitsToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator
        Me.ScrollBarsToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CloseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.ImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImportDXFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImportToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.MergeGartariaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportAsDXFToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExportAsGartaria53ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PrintToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.File1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.File2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.File3ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.File4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator
        Me.CopyToClipboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator26 = New System.Windows.Forms.ToolStripSeparator
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator19 = New System.Windows.Forms.ToolStripSeparator
        Me.BringToFrontToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SendToBackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator20 = New System.Windows.Forms.ToolStripSeparator
        Me.InputObjectNumberToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LastDrawingToolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SelectAllObjectsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomInFenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewWidthToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LastViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomInToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomOutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.RedrawToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomtoObjectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DrawingToolbarHomeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.View3dToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SideViewsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DrawingManagerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem
        Me.ShapeBuilderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InsertPictureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolBarsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FileToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ZoomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LayerAndStylePropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InstructionLineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.GridSnapOrthoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LabelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CoordinatesViewSizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DimensionsAutoToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator
        Me.PreferencesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OptimizeDrawingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CheckForUpdatesToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator
        Me.SaveCurrentSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveSettingsOnExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.testFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PDFManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TalrarelcomSupportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator
        Me.AboutGartariaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripFile = New System.Windows.Forms.ToolStrip
        Me.NewToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.PrintToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.HelpToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.ShowHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ShowPDFManualToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TalrarelcomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.AboutTalrarelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripZoom = New System.Windows.Forms.ToolStrip
        Me.ZoomInFenceToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomLastToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomAllToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomInToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomOutToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ZoomPanToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.RedrawToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripGrid = New System.Windows.Forms.ToolStrip
        Me.GridToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.GridIncrementToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.SnapToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.SnapIncrementToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.OrthoToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.OrthoAngleToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripLabels = New System.Windows.Forms.ToolStrip
        Me.View3dToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.Runrail = New System.Windows.Forms.ToolStripButton
        Me.ShapeBuilderToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.PicturesToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator
        Me.AutoFindToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.AutoAlignToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.AutoTrimToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator
        Me.ObjectNumbersToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.FigueNumbersToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.RadiusToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.EndPointsToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ElevationsToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.TerrainToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.DrawingToolbarButtonList = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.PropertiesPb = New System.Windows.Forms.PictureBox
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.TreeViewMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TreeViewMenuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator21 = New System.Windows.Forms.ToolStripSeparator
        Me.TreeViewMenuZoomtoObject = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.TreeViewMenuDeleteObject = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuDeleteFromFigure = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuDeleteFigureDefinition = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuFillChildFigures = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuMergeChildFigures = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator28 = New System.Windows.Forms.ToolStripSeparator
        Me.TreeViewMenuPicturePaint = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuProfile = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuSep1 = New System.Windows.Forms.ToolStripSeparator
        Me.TreeViewMenuUndo = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuRedo = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuSep2 = New System.Windows.Forms.ToolStripSeparator
        Me.TreeViewMenuBringToFront = New System.Windows.Forms.ToolStripMenuItem
        Me.TreeViewMenuSendToBack = New System.Windows.Forms.ToolStripMenuItem
        Me.dgvObjectMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.dgvObjectMenuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator22 = New System.Windows.Forms.ToolStripSeparator
        Me.dgvObjectMenuLayers = New System.Windows.Forms.ToolStripMenuItem
        Me.dgvObjectMenuStyles = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator30 = New System.Windows.Forms.ToolStripSeparator
        Me.dgvObjectMenuDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator29 = New System.Windows.Forms.ToolStripSeparator
        Me.dgvObjectMenuPicturePaint = New System.Windows.Forms.ToolStripMenuItem
        Me.dgvObjectMenuProfile = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator23 = New System.Windows.Forms.ToolStripSeparator
        Me.dgvObjectMenuUndo = New System.Windows.Forms.ToolStripMenuItem
        Me.dgvObjectMenuRedo = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator24 = New System.Windows.Forms.ToolStripSeparator
        Me.dgvObjectMenuFront = New System.Windows.Forms.ToolStripMenuItem
        Me.dgvObjectMenuBack = New System.Windows.Forms.ToolStripMenuItem
        Me.EditObjectDGV = New Gartaria.CRObjectDGV
        Me.FontSizeTbFtin = New Gartaria.TextFtIn
        Me.DgvObject = New Gartaria.CRObjectDGV
        Me.TabControl2.SuspendLayout()
        Me.ObjectsTab.SuspendLayout()
        Me.DrawingTreeToolStrip.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayersTab.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.LayerPropertiesToolStrip1.SuspendLayout()
        Me.PropertiesEndCapsToolStrip.SuspendLayout()
        Me.FiguresTab.SuspendLayout()
        Me.FiguresTabToolStrip.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        CType(Me.PictureBoxSideRight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelLeft.SuspendLayout()
        CType(Me.PictureBoxSideLeft, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelTop.SuspendLayout()
        Me.TerrainToolbar.SuspendLayout()
        Me.TerrainToolStrip.SuspendLayout()
        Me.TextToolBar.SuspendLayout()
        Me.SymbolsToolbar.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PopUpToolBar.SuspendLayout()
        Me.PopUpToolStrip.SuspendLayout()
        Me.PopUpToolStrip2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.DrawingToolBar.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.ToolStripDimensions.SuspendLayout()
        Me.ToolStripCoordinates.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStripFile.SuspendLayout()
        Me.ToolStripZoom.SuspendLayout()
        Me.ToolStripGrid.SuspendLayout()
        Me.ToolStripLabels.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.PropertiesPb, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TreeViewMenu.SuspendLayout()
        Me.dgvObjectMenu.SuspendLayout()
        CType(Me.EditObjectDGV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DgvObject, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "")
        Me.ImageList1.Images.SetKeyName(1, "")
        Me.ImageList1.Images.SetKeyName(2, "")
        Me.ImageList1.Images.SetKeyName(3, "")
        Me.ImageList1.Images.SetKeyName(4, "")
        Me.ImageList1.Images.SetKeyName(5, "")
        Me.ImageList1.Images.SetKeyName(6, "")
        Me.ImageList1.Images.SetKeyName(7, "")
        Me.ImageList1.Images.SetKeyName(8, "")
        Me.ImageList1.Images.SetKeyName(9, "labels_object.bmp")
        Me.ImageList1.Images.SetKeyName(10, "labels_figures.bmp")
        Me.ImageList1.Images.SetKeyName(11, "labels_radius.bmp")
        Me.ImageList1.Images.SetKeyName(12, "labels_endpoints.bmp")
        Me.ImageList1.Images.SetKeyName(13, "labels_elevation.bmp")
        Me.ImageList1.Images.SetKeyName(14, "autoalign.bmp")
        Me.ImageList1.Images.SetKeyName(15, "autotrim.bmp")
        Me.ImageList1.Images.SetKeyName(16, "drawtool_ 63.bmp")
        Me.ImageList1.Images.SetKeyName(17, "drawtool_ 64.bmp")
        Me.ImageList1.Images.SetKeyName(18, "drawtool_ 65.bmp")
        Me.ImageList1.Images.SetKeyName(19, "drawtool_ 118.bmp")
        Me.ImageList1.Images.SetKeyName(20, "locked.bmp")
        Me.ImageList1.Images.SetKeyName(21, "turnout.bmp")
        Me.ImageList1.Images.SetKeyName(22, "axis xy.bmp")
        Me.ImageList1.Images.SetKeyName(23, "axis xz2.bmp")
        Me.ImageList1.Images.SetKeyName(24, "axis yz.bmp")
        Me.ImageList1.Images.SetKeyName(25, "CURSHAND.ICO")
        Me.ImageList1.Images.SetKeyName(26, "profile orient.bmp")
        '
        'DrawToolButtons
        '
        Me.DrawToolButtons.ImageStream = CType(resources.GetObject("DrawToolButtons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.DrawToolButtons.TransparentColor = System.Drawing.Color.White
        Me.DrawToolButtons.Images.SetKeyName(0, "")
        Me.DrawToolButtons.Images.SetKeyName(1, "")
        Me.DrawToolButtons.Images.SetKeyName(2, "")
        Me.DrawToolButtons.Images.SetKeyName(3, "")
        Me.DrawToolButtons.Images.SetKeyName(4, "")
        Me.DrawToolButtons.Images.SetKeyName(5, "")
        Me.DrawToolButtons.Images.SetKeyName(6, "drawtool_ 60.bmp")
        Me.DrawToolButtons.Images.SetKeyName(7, "")
        Me.DrawToolButtons.Images.SetKeyName(8, "")
        Me.DrawToolButtons.Images.SetKeyName(9, "")
        Me.DrawToolButtons.Images.SetKeyName(10, "")
        Me.DrawToolButtons.Images.SetKeyName(11, "")
        Me.DrawToolButtons.Images.SetKeyName(12, "")
        Me.DrawToolButtons.Images.SetKeyName(13, "")
        Me.DrawToolButtons.Images.SetKeyName(14, "")
        Me.DrawToolButtons.Images.SetKeyName(15, "")
        Me.DrawToolButtons.Images.SetKeyName(16, "")
        Me.DrawToolButtons.Images.SetKeyName(17, "")
        Me.DrawToolButtons.Images.SetKeyName(18, "")
        Me.DrawToolButtons.Images.SetKeyName(19, "")
        Me.DrawToolButtons.Images.SetKeyName(20, "")
        Me.DrawToolButtons.Images.SetKeyName(21, "")
        Me.DrawToolButtons.Images.SetKeyName(22, "")
        Me.DrawToolButtons.Images.SetKeyName(23, "")
        Me.DrawToolButtons.Images.SetKeyName(24, "")
        Me.DrawToolButtons.Images.SetKeyName(25, "")
        Me.DrawToolButtons.Images.SetKeyName(26, "drawing manager tree.bmp")
        Me.DrawToolButtons.Images.SetKeyName(27, "find all turnouts.bmp")
        Me.DrawToolButtons.Images.SetKeyName(28, "axis xy.bmp")
        Me.DrawToolButtons.Images.SetKeyName(29, "axis xz2.bmp")
        Me.DrawToolButtons.Images.SetKeyName(30, "axis yz.bmp")
        Me.DrawToolButtons.Images.SetKeyName(31, "drawtool_ 65.bmp")
        Me.DrawToolButtons.Images.SetKeyName(32, "drawtool_ 63.bmp")
        Me.DrawToolButtons.Images.SetKeyName(33, "drawtool_ 64.bmp")
        Me.DrawToolButtons.Images.SetKeyName(34, "drawtool_ 118.bmp")
        Me.DrawToolButtons.Images.SetKeyName(35, "drawtool_ 70.bmp")
        Me.DrawToolButtons.Images.SetKeyName(36, "drawtool_ 71.bmp")
        Me.DrawToolButtons.Images.SetKeyName(37, "drawtool_ 43.bmp")
        Me.DrawToolButtons.Images.SetKeyName(38, "drawtool_ 44.bmp")
        Me.DrawToolButtons.Images.SetKeyName(39, "drawtool_ 49.bmp")
        Me.DrawToolButtons.Images.SetKeyName(40, "drawtool_ 98.bmp")
        '
        'ToolBar_CADedit
        '
        Me.ToolBar_CADedit.AutoSize = False
        Me.ToolBar_CADedit.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.Cadedit_Freehand, Me.CADedit_Delete, Me.CADedit_Copy, Me.CADedit_Move, Me.CADedit_ChangeProperties, Me.CADedit_Rotate, Me.CADedit_Size, Me.CADedit_FlipUpDown, Me.CADedit_FlipLeftRight, Me.ArcReverse, Me.CADedit_DivideIntoSegments, Me.CADedit_DivideAtSpacing, Me.CADedit_Elevate, Me.PopUpObject, Me.CADedit_FigureCreate, Me.CADedit_RemoveFromFigure, Me.CADedit_DeleteFigureDef, Me.CADedit_ObjectEditor, Me.ToolBarButton2, Me.CADedit_Align, Me.CADedit_Offset, Me.CADedit_DivideAtPoint, Me.CADedit_DivideAtIntersection, Me.CADedit_Trim, Me.CADedit_Extend, Me.CADedit_Info, Me.CADedit_AutoCreateFigure, Me.CADedit_InsertTurnout, Me.CADedit_SlideTurnout, Me.CADedit_ConnectTurnout, Me.CADedit_YardLadder, Me.CADedit_CrossoverTurnouts, Me.space, Me.LineFreehand, Me.LineMultiple, Me.LineRectangle, Me.LineVertical, Me.LinePerpendicular, Me.LineBetweenArcs, Me.LineArcPoint, Me.LineTangent, Me.LineProject, Me.LineHorizontalDimension, Me.LineVerticalDimension, Me.LineAlignedDimension, Me.ArcPcToRadis, Me.ArcRadiustoPC, Me.ArcFullCircle, Me.ArcBetweenTangents, Me.ArcBetweenLineArc, Me.ArcBetweenArcs, Me.ArcTangent, Me.ArcProject, Me.SprialFreehand, Me.SpiralParallelToTangent, Me.SpiralFitToTangent, Me.SpiralBetweenTangents, Me.SpiralBetweenTangentsWithArc, Me.SpiralTangent, Me.TextDraw, Me.PointFreehand, Me.PointDistanceAzimuth, Me.PointDistanceAngle, Me.PointOnLine, Me.PointOnArc, Me.PointRadius, Me.SavePictureInFence})
        Me.ToolBar_CADedit.ButtonSize = New System.Drawing.Size(27, 27)
        Me.ToolBar_CADedit.Divider = False
        Me.ToolBar_CADedit.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar_CADedit.DropDownArrows = True
        Me.ToolBar_CADedit.ImageList = Me.DrawToolButtons
        Me.ToolBar_CADedit.Location = New System.Drawing.Point(2, 66)
        Me.ToolBar_CADedit.Name = "ToolBar_CADedit"
        Me.ToolBar_CADedit.ShowToolTips = True
        Me.ToolBar_CADedit.Size = New System.Drawing.Size(108, 178)
        Me.ToolBar_CADedit.TabIndex = 16
        '
        'Cadedit_Freehand
        '
        Me.Cadedit_Freehand.ImageIndex = 1
        Me.Cadedit_Freehand.Name = "Cadedit_Freehand"
        Me.Cadedit_Freehand.Pushed = True
        Me.Cadedit_Freehand.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.Cadedit_Freehand.ToolTipText = "Freehand Edit"
        '
        'CADedit_Delete
        '
        Me.CADedit_Delete.ImageIndex = 2
        Me.CADedit_Delete.Name = "CADedit_Delete"
        Me.CADedit_Delete.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Delete.ToolTipText = "Delete Object"
        '
        'CADedit_Copy
        '
        Me.CADedit_Copy.ImageIndex = 3
        Me.CADedit_Copy.Name = "CADedit_Copy"
        Me.CADedit_Copy.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Copy.ToolTipText = "Copy Object"
        '
        'CADedit_Move
        '
        Me.CADedit_Move.ImageIndex = 79
        Me.CADedit_Move.Name = "CADedit_Move"
        Me.CADedit_Move.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Move.ToolTipText = "Clone Properties"
        Me.CADedit_Move.Visible = False
        '
        'CADedit_ChangeProperties
        '
        Me.CADedit_ChangeProperties.ImageIndex = 4
        Me.CADedit_ChangeProperties.Name = "CADedit_ChangeProperties"
        Me.CADedit_ChangeProperties.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_ChangeProperties.ToolTipText = "Change Object Properties"
        '
        'CADedit_Rotate
        '
        Me.CADedit_Rotate.ImageIndex = 5
        Me.CADedit_Rotate.Name = "CADedit_Rotate"
        Me.CADedit_Rotate.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Rotate.ToolTipText = "Rotate Object"
        '
        'CADedit_Size
        '
        Me.CADedit_Size.ImageIndex = 6
        Me.CADedit_Size.Name = "CADedit_Size"
        Me.CADedit_Size.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Size.ToolTipText = "Size Object"
        '
        'CADedit_FlipUpDown
        '
        Me.CADedit_FlipUpDown.ImageIndex = 7
        Me.CADedit_FlipUpDown.Name = "CADedit_FlipUpDown"
        Me.CADedit_FlipUpDown.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_FlipUpDown.ToolTipText = "Flip Object Up/Down"
        '
        'CADedit_FlipLeftRight
        '
        Me.CADedit_FlipLeftRight.ImageIndex = 8
        Me.CADedit_FlipLeftRight.Name = "CADedit_FlipLeftRight"
        Me.CADedit_FlipLeftRight.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_FlipLeftRight.ToolTipText = "Flip Object Left/Right"
        '
        'ArcReverse
        '
        Me.ArcReverse.ImageIndex = 9
        Me.ArcReverse.Name = "ArcReverse"
        Me.ArcReverse.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcReverse.ToolTipText = "ArcReverse"
        '
        'CADedit_DivideIntoSegments
        '
        Me.CADedit_DivideIntoSegments.ImageIndex = 10
        Me.CADedit_DivideIntoSegments.Name = "CADedit_DivideIntoSegments"
        Me.CADedit_DivideIntoSegments.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_DivideIntoSegments.ToolTipText = "Divide Into Segments"
        '
        'CADedit_DivideAtSpacing
        '
        Me.CADedit_DivideAtSpacing.ImageIndex = 11
        Me.CADedit_DivideAtSpacing.Name = "CADedit_DivideAtSpacing"
        Me.CADedit_DivideAtSpacing.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_DivideAtSpacing.ToolTipText = "Divide at Spacing"
        '
        'CADedit_Elevate
        '
        Me.CADedit_Elevate.ImageIndex = 12
        Me.CADedit_Elevate.Name = "CADedit_Elevate"
        Me.CADedit_Elevate.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Elevate.ToolTipText = "Elevate Object..."
        '
        'PopUpObject
        '
        Me.PopUpObject.ImageIndex = 13
        Me.PopUpObject.Name = "PopUpObject"
        Me.PopUpObject.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.PopUpObject.ToolTipText = "Pop-Up Object..."
        '
        'CADedit_FigureCreate
        '
        Me.CADedit_FigureCreate.ImageIndex = 14
        Me.CADedit_FigureCreate.Name = "CADedit_FigureCreate"
        Me.CADedit_FigureCreate.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_FigureCreate.ToolTipText = "Create or Add to Figure"
        '
        'CADedit_RemoveFromFigure
        '
        Me.CADedit_RemoveFromFigure.ImageIndex = 15
        Me.CADedit_RemoveFromFigure.Name = "CADedit_RemoveFromFigure"
        Me.CADedit_RemoveFromFigure.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_RemoveFromFigure.ToolTipText = "Remove From Figure"
        '
        'CADedit_DeleteFigureDef
        '
        Me.CADedit_DeleteFigureDef.ImageIndex = 16
        Me.CADedit_DeleteFigureDef.Name = "CADedit_DeleteFigureDef"
        Me.CADedit_DeleteFigureDef.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_DeleteFigureDef.ToolTipText = "Delete Figure Definition"
        '
        'CADedit_ObjectEditor
        '
        Me.CADedit_ObjectEditor.ImageIndex = 17
        Me.CADedit_ObjectEditor.Name = "CADedit_ObjectEditor"
        Me.CADedit_ObjectEditor.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_ObjectEditor.ToolTipText = "Object Editor"
        Me.CADedit_ObjectEditor.Visible = False
        '
        'ToolBarButton2
        '
        Me.ToolBarButton2.Name = "ToolBarButton2"
        Me.ToolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'CADedit_Align
        '
        Me.CADedit_Align.ImageIndex = 21
        Me.CADedit_Align.Name = "CADedit_Align"
        Me.CADedit_Align.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Align.ToolTipText = "Align Object"
        '
        'CADedit_Offset
        '
        Me.CADedit_Offset.ImageIndex = 22
        Me.CADedit_Offset.Name = "CADedit_Offset"
        Me.CADedit_Offset.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Offset.ToolTipText = "Offset Object"
        '
        'CADedit_DivideAtPoint
        '
        Me.CADedit_DivideAtPoint.ImageIndex = 23
        Me.CADedit_DivideAtPoint.Name = "CADedit_DivideAtPoint"
        Me.CADedit_DivideAtPoint.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_DivideAtPoint.ToolTipText = "Divide at Point"
        '
        'CADedit_DivideAtIntersection
        '
        Me.CADedit_DivideAtIntersection.ImageIndex = 24
        Me.CADedit_DivideAtIntersection.Name = "CADedit_DivideAtIntersection"
        Me.CADedit_DivideAtIntersection.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_DivideAtIntersection.ToolTipText = "Divide at Intersection"
        '
        'CADedit_Trim
        '
        Me.CADedit_Trim.ImageIndex = 25
        Me.CADedit_Trim.Name = "CADedit_Trim"
        Me.CADedit_Trim.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Trim.ToolTipText = "Trim at Endpoint"
        '
        'CADedit_Extend
        '
        Me.CADedit_Extend.ImageIndex = 26
        Me.CADedit_Extend.Name = "CADedit_Extend"
        Me.CADedit_Extend.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Extend.ToolTipText = "Extend Object"
        '
        'CADedit_Info
        '
        Me.CADedit_Info.ImageIndex = 27
        Me.CADedit_Info.Name = "CADedit_Info"
        Me.CADedit_Info.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_Info.ToolTipText = "Data Between Points"
        '
        'CADedit_AutoCreateFigure
        '
        Me.CADedit_AutoCreateFigure.ImageIndex = 28
        Me.CADedit_AutoCreateFigure.Name = "CADedit_AutoCreateFigure"
        Me.CADedit_AutoCreateFigure.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_AutoCreateFigure.ToolTipText = "AutoCreate Figure"
        '
        'CADedit_InsertTurnout
        '
        Me.CADedit_InsertTurnout.ImageIndex = 29
        Me.CADedit_InsertTurnout.Name = "CADedit_InsertTurnout"
        Me.CADedit_InsertTurnout.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_InsertTurnout.ToolTipText = "Insert Turnout"
        '
        'CADedit_SlideTurnout
        '
        Me.CADedit_SlideTurnout.ImageIndex = 30
        Me.CADedit_SlideTurnout.Name = "CADedit_SlideTurnout"
        Me.CADedit_SlideTurnout.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_SlideTurnout.ToolTipText = "Slide Turnout"
        '
        'CADedit_ConnectTurnout
        '
        Me.CADedit_ConnectTurnout.ImageIndex = 31
        Me.CADedit_ConnectTurnout.Name = "CADedit_ConnectTurnout"
        Me.CADedit_ConnectTurnout.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_ConnectTurnout.ToolTipText = "Connect Turnout"
        '
        'CADedit_YardLadder
        '
        Me.CADedit_YardLadder.ImageIndex = 32
        Me.CADedit_YardLadder.Name = "CADedit_YardLadder"
        Me.CADedit_YardLadder.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_YardLadder.ToolTipText = "Yard Ladder"
        '
        'CADedit_CrossoverTurnouts
        '
        Me.CADedit_CrossoverTurnouts.ImageIndex = 33
        Me.CADedit_CrossoverTurnouts.Name = "CADedit_CrossoverTurnouts"
        Me.CADedit_CrossoverTurnouts.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.CADedit_CrossoverTurnouts.ToolTipText = "Crossover Turnouts"
        '
        'space
        '
        Me.space.Enabled = False
        Me.space.Name = "space"
        Me.space.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'LineFreehand
        '
        Me.LineFreehand.ImageIndex = 41
        Me.LineFreehand.Name = "LineFreehand"
        Me.LineFreehand.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineFreehand.ToolTipText = "Line: Freehand"
        '
        'LineMultiple
        '
        Me.LineMultiple.ImageIndex = 42
        Me.LineMultiple.Name = "LineMultiple"
        Me.LineMultiple.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineMultiple.ToolTipText = "Line: Multiple"
        '
        'LineRectangle
        '
        Me.LineRectangle.ImageIndex = 43
        Me.LineRectangle.Name = "LineRectangle"
        Me.LineRectangle.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineRectangle.ToolTipText = "Line: Rectangle"
        '
        'LineVertical
        '
        Me.LineVertical.ImageIndex = 44
        Me.LineVertical.Name = "LineVertical"
        Me.LineVertical.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineVertical.ToolTipText = "Line: Vertical"
        '
        'LinePerpendicular
        '
        Me.LinePerpendicular.ImageIndex = 45
        Me.LinePerpendicular.Name = "LinePerpendicular"
        Me.LinePerpendicular.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LinePerpendicular.ToolTipText = "Line: Perpendicular"
        '
        'LineBetweenArcs
        '
        Me.LineBetweenArcs.ImageIndex = 46
        Me.LineBetweenArcs.Name = "LineBetweenArcs"
        Me.LineBetweenArcs.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineBetweenArcs.ToolTipText = "Line: Between Two Arcs"
        '
        'LineArcPoint
        '
        Me.LineArcPoint.ImageIndex = 47
        Me.LineArcPoint.Name = "LineArcPoint"
        Me.LineArcPoint.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineArcPoint.ToolTipText = "Line: from Arc to Point"
        '
        'LineTangent
        '
        Me.LineTangent.ImageIndex = 48
        Me.LineTangent.Name = "LineTangent"
        Me.LineTangent.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineTangent.ToolTipText = "Line: Tangent to Object"
        '
        'LineProject
        '
        Me.LineProject.ImageIndex = 29
        Me.LineProject.Name = "LineProject"
        Me.LineProject.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineProject.ToolTipText = "Line: Project From Object"
        Me.LineProject.Visible = False
        '
        'LineHorizontalDimension
        '
        Me.LineHorizontalDimension.ImageIndex = 49
        Me.LineHorizontalDimension.Name = "LineHorizontalDimension"
        Me.LineHorizontalDimension.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineHorizontalDimension.ToolTipText = "Line: Horizontal Dimension"
        '
        'LineVerticalDimension
        '
        Me.LineVerticalDimension.ImageIndex = 50
        Me.LineVerticalDimension.Name = "LineVerticalDimension"
        Me.LineVerticalDimension.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineVerticalDimension.ToolTipText = "Line: Vertical Dimension"
        '
        'LineAlignedDimension
        '
        Me.LineAlignedDimension.ImageIndex = 51
        Me.LineAlignedDimension.Name = "LineAlignedDimension"
        Me.LineAlignedDimension.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.LineAlignedDimension.ToolTipText = "Line: Aligned Dimension"
        '
        'ArcPcToRadis
        '
        Me.ArcPcToRadis.ImageIndex = 54
        Me.ArcPcToRadis.Name = "ArcPcToRadis"
        Me.ArcPcToRadis.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcPcToRadis.ToolTipText = "Arc: PC to Radius"
        '
        'ArcRadiustoPC
        '
        Me.ArcRadiustoPC.ImageIndex = 55
        Me.ArcRadiustoPC.Name = "ArcRadiustoPC"
        Me.ArcRadiustoPC.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcRadiustoPC.ToolTipText = "Arc: Radius to PC"
        '
        'ArcFullCircle
        '
        Me.ArcFullCircle.ImageIndex = 56
        Me.ArcFullCircle.Name = "ArcFullCircle"
        Me.ArcFullCircle.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcFullCircle.ToolTipText = "Arc: Full Circle"
        '
        'ArcBetweenTangents
        '
        Me.ArcBetweenTangents.ImageIndex = 57
        Me.ArcBetweenTangents.Name = "ArcBetweenTangents"
        Me.ArcBetweenTangents.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcBetweenTangents.ToolTipText = "Arc Fillet"
        '
        'ArcBetweenLineArc
        '
        Me.ArcBetweenLineArc.ImageIndex = 58
        Me.ArcBetweenLineArc.Name = "ArcBetweenLineArc"
        Me.ArcBetweenLineArc.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcBetweenLineArc.ToolTipText = "Arc: Between Line and Arc"
        Me.ArcBetweenLineArc.Visible = False
        '
        'ArcBetweenArcs
        '
        Me.ArcBetweenArcs.ImageIndex = 58
        Me.ArcBetweenArcs.Name = "ArcBetweenArcs"
        Me.ArcBetweenArcs.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcBetweenArcs.ToolTipText = "Arc: from 3 Points"
        '
        'ArcTangent
        '
        Me.ArcTangent.ImageIndex = 59
        Me.ArcTangent.Name = "ArcTangent"
        Me.ArcTangent.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcTangent.ToolTipText = "Arc: Tangent to Object"
        '
        'ArcProject
        '
        Me.ArcProject.ImageIndex = 60
        Me.ArcProject.Name = "ArcProject"
        Me.ArcProject.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.ArcProject.ToolTipText = "Arc: Project from Object"
        '
        'SprialFreehand
        '
        Me.SprialFreehand.ImageIndex = 61
        Me.SprialFreehand.Name = "SprialFreehand"
        Me.SprialFreehand.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SprialFreehand.ToolTipText = "Spiral: Freehand"
        '
        'SpiralParallelToTangent
        '
        Me.SpiralParallelToTangent.ImageIndex = 62
        Me.SpiralParallelToTangent.Name = "SpiralParallelToTangent"
        Me.SpiralParallelToTangent.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SpiralParallelToTangent.ToolTipText = "Spiral: Parallel to Tangent"
        '
        'SpiralFitToTangent
        '
        Me.SpiralFitToTangent.ImageIndex = 63
        Me.SpiralFitToTangent.Name = "SpiralFitToTangent"
        Me.SpiralFitToTangent.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SpiralFitToTangent.ToolTipText = "Spiral: Fit to Tangent"
        '
        'SpiralBetweenTangents
        '
        Me.SpiralBetweenTangents.ImageIndex = 64
        Me.SpiralBetweenTangents.Name = "SpiralBetweenTangents"
        Me.SpiralBetweenTangents.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SpiralBetweenTangents.ToolTipText = "Spiral: Between Two Tangents"
        '
        'SpiralBetweenTangentsWithArc
        '
        Me.SpiralBetweenTangentsWithArc.ImageIndex = 65
        Me.SpiralBetweenTangentsWithArc.Name = "SpiralBetweenTangentsWithArc"
        Me.SpiralBetweenTangentsWithArc.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SpiralBetweenTangentsWithArc.ToolTipText = "Spiral: Between Tangents with Arc"
        '
        'SpiralTangent
        '
        Me.SpiralTangent.ImageIndex = 66
        Me.SpiralTangent.Name = "SpiralTangent"
        Me.SpiralTangent.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SpiralTangent.ToolTipText = "Spiral: Tangent to Object"
        '
        'TextDraw
        '
        Me.TextDraw.ImageIndex = 71
        Me.TextDraw.Name = "TextDraw"
        Me.TextDraw.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.TextDraw.ToolTipText = "Text Symbol..."
        '
        'PointFreehand
        '
        Me.PointFreehand.ImageIndex = 72
        Me.PointFreehand.Name = "PointFreehand"
        Me.PointFreehand.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.PointFreehand.ToolTipText = "Symbol: Freehand"
        '
        'PointDistanceAzimuth
        '
        Me.PointDistanceAzimuth.ImageIndex = 73
        Me.PointDistanceAzimuth.Name = "PointDistanceAzimuth"
        Me.PointDistanceAzimuth.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.PointDistanceAzimuth.ToolTipText = "Point: From Distance-Azimuth"
        '
        'PointDistanceAngle
        '
        Me.PointDistanceAngle.ImageIndex = 74
        Me.PointDistanceAngle.Name = "PointDistanceAngle"
        Me.PointDistanceAngle.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.PointDistanceAngle.ToolTipText = "Point: From Distance-Angle"
        '
        'PointOnLine
        '
        Me.PointOnLine.ImageIndex = 75
        Me.PointOnLine.Name = "PointOnLine"
        Me.PointOnLine.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.PointOnLine.ToolTipText = "Point: on Line or Arc"
        '
        'PointOnArc
        '
        Me.PointOnArc.ImageIndex = 36
        Me.PointOnArc.Name = "PointOnArc"
        Me.PointOnArc.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.PointOnArc.ToolTipText = "Point: on Arc"
        Me.PointOnArc.Visible = False
        '
        'PointRadius
        '
        Me.PointRadius.ImageIndex = 76
        Me.PointRadius.Name = "PointRadius"
        Me.PointRadius.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.PointRadius.ToolTipText = "Point: at Arc Radius"
        '
        'SavePictureInFence
        '
        Me.SavePictureInFence.ImageIndex = 77
        Me.SavePictureInFence.Name = "SavePictureInFence"
        Me.SavePictureInFence.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.SavePictureInFence.ToolTipText = "Save Picture In Fence"
        '
        'ToolBar_Runrail
        '
        Me.ToolBar_Runrail.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.Runrail_ChangeTurnout, Me.Runrail_UnCouple, Me.Runrail_CarSize, Me.Runrail_ResetTurnouts, Me.Runrail_Help})
        Me.ToolBar_Runrail.ButtonSize = New System.Drawing.Size(27, 27)
        Me.ToolBar_Runrail.Divider = False
        Me.ToolBar_Runrail.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar_Runrail.DropDownArrows = True
        Me.ToolBar_Runrail.ImageList = Me.DrawToolButtons
        Me.ToolBar_Runrail.Location = New System.Drawing.Point(107, -1)
        Me.ToolBar_Runrail.Name = "ToolBar_Runrail"
        Me.ToolBar_Runrail.ShowToolTips = True
        Me.ToolBar_Runrail.Size = New System.Drawing.Size(74, 60)
        Me.ToolBar_Runrail.TabIndex = 24
        '
        'Runrail_ChangeTurnout
        '
        Me.Runrail_ChangeTurnout.ImageIndex = 12
        Me.Runrail_ChangeTurnout.Name = "Runrail_ChangeTurnout"
        Me.Runrail_ChangeTurnout.Pushed = True
        Me.Runrail_ChangeTurnout.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.Runrail_ChangeTurnout.ToolTipText = "Change Turnout"
        '
        'Runrail_UnCouple
        '
        Me.Runrail_UnCouple.ImageIndex = 11
        Me.Runrail_UnCouple.Name = "Runrail_UnCouple"
        Me.Runrail_UnCouple.Style = System.Windows.Forms.ToolBarButtonStyle.ToggleButton
        Me.InitializeComponentPart2()
        Me.InitializeComponentPart3()
        Me.InitializeComponentPart4()
        Me.InitializeComponentPart5()
    End Sub

#End Region

End Class
