Option Strict Off
Option Explicit On

''' <summary>
''' The program-wide declarations every module shares: the drawing structures, the enumerations and
''' constants, and the state of the program, of the mouse and of the tool in use.
''' </summary>
Public Module globals

    ''' <summary>
    ''' One row of a drawing's ObjectArray: every kind (kc) uses the members it needs. CRObject
    ''' mirrors it for the property grid.
    ''' </summary>
    Public Structure ObjectType
        ''' <summary>
        ''' Which members below a row uses depends on kc, whose values match KindCode: 1 line, 2
        ''' arc, 4 point, 6 figure, 8 picture. Assigning a row to a variable copies every field, but
        ''' bmp is a class reference, so the copy and the row share one Bitmap.
        ''' </summary>
        Public kc As Short
        Public Style As Short
        Public layer As Short
        Public text As String
        ''' <summary>
        ''' The terrain builder takes bx1 and by1 as the grid's smallest X and Y when the figure's
        ''' members give no extents.
        ''' </summary>
        Public bx1, bx2, by1, by2, bz1, bz2 As Single
        Public Locked As Short
        Public color As Integer
        Public FillStyle As Short
        Public x1, y1, z1, x2, y2, z2, x3, y3, z3, x4, y4, z4 As Single
        Public radius, betapc, betapt As Single
        Public FontSize As Single
        Public FontBold, FontItalic As Boolean
        Public FontName As String
        Public Rotation As Single
        Public LineStartCap, LineEndCap As Integer
        Public Position As Integer
        Public bmp As System.Drawing.Bitmap
        Public Reserved2 As Single
        Public Reserved3 As String
        Public Reserved6 As Integer
        Public Reserved7 As Single
        Public Reserved8 As String
    End Structure

    Public Structure LayerType
        Public layername As String
        Public layercolor As Integer
        Public Visible As Short
        Public Parent As Integer
        Public DisplayIndex As Integer
        Public Expanded As Boolean
    End Structure

    Public Structure StyleType
        Public StyleName As String
        Public StyleWidth, StyleHeight, Offset As Single
        Public StyleSolidType, LineStyle, FillType, FillStyle As Short
        Public FillColor As Integer
        Public DisplayIndex As Integer
    End Structure

    ''' <summary>The view of a drawing: plan window, side views, drawing defaults and labels.</summary>
    Public Structure DrawScreenType
        Public CornerX, CornerY, CornerZ, CRScale As Single
        Public SideCornerX, SideCornerY, SideLeftCornerZ, SideRightCornerZ As Single
        Public SideLeftScale, SideRightScale As Single
        ''' <summary>
        ''' Units is the code TrainProperties hands to ConvertToDrawingUnits,
        ''' ConvertFromDrawingUnits and GetUnitsName. Talrarel's car and coupler lengths are
        ''' converted into this drawing's units only for display, and back again on OK, so changing
        ''' Units changes what the boxes show, not the stored lengths.
        ''' </summary>
        Public Units As Short
        Public Layer, Style As Short
        Public Position As Integer
        Public LineStartCap, LineEndCap As Integer
        Public FontName As String
        Public TextHeight, DimensionSize As Single
        Public GridIncrement, SnapIncrement, OrthoAngle As Single
        Public GridOffOn, SnapOffOn, OrthoOffOn As Short
        Public ObjectLabels, FigureLabels, RadiusLabels, Endpoints, ElevationLabels As Short
        Public PrintFlag As Boolean
        Public BaseElevationCheck, TerrainCheck As Boolean
        Public BaseElevationText As String
        Public TerrainColor3d As Integer
        Public terrainGrids As Integer
        Public TerrainToolbar_ChangeElevation, TerrainToolbar_SetElevation As Single
        Public TerrainToolbar_TerrainColor As Integer
        Public Reserved1, Reserved2, Reserved4, Reserved5 As Integer
        Public Reserved3, Reserved6 As String
    End Structure

    ''' <summary>Printer settings of a drawing (print.vb).</summary>
    Public Structure PrnType
        Public PrinterName As String
        Public PrinterLandScape As Boolean
        Public PrinterPaperSize As System.Drawing.Printing.PaperSize
        Public pagewidth, pageheight, pagescaleratio, pagecornerx, pagecornery As Single
        Public units As Short
        Public GridIncrement As Single
        Public GridLines, border, heading As Boolean
        Public borderwidth As Single
        Public row As Integer
    End Structure

    ''' <summary>What the 3D view shows of one layer.</summary>
    Public Structure Screen3dType
        Public Wires, Terrain As Boolean
    End Structure

    ''' <summary>One cell of a terrain grid: elevation and colour.</summary>
    Public Structure GridPointType
        ''' <summary>
        ''' The terrain builder scans Z over every point, cleared squares included, to find the
        ''' lowest and highest values that drive AutoColor shading and the wall floor.
        ''' </summary>
        Public Z As Single
        ''' <summary>
        ''' A C.ToArgb of 1 clears the square whose first corner is this point, while neighbouring
        ''' squares still read this point's Z. With AutoColor off, all six vertices of a square, and
        ''' of its walls, take the ARGB of this first corner.
        ''' </summary>
        Public C As System.Drawing.Color
        Public Texture As Integer
        Public reseverved1, reseverved2, reseverved3 As Integer
    End Structure

    ''' <summary>A terrain grid of rows + 1 by cols + 1 points, GridSize apart, from corner X, Y, Z.</summary>
    Public Structure GridType
        ''' <summary>
        ''' MakeTrianglesFromTerrain2 reads grid(row, col) for row 1 to rows and col 1 to cols, and
        ''' puts point (r, k) at (k − 1) × GridSize, (r − 1) × GridSize from the figure's MinX,
        ''' MinY, joining neighbours into (rows − 1) × (cols − 1) squares. For example, rows 3, cols
        ''' 4 and GridSize 10 span 30 by 20 with 6 squares and 12 triangles.
        ''' </summary>
        Public grid(,) As GridPointType
        Public rows, cols As Integer
        Public GridSize As Single
        Public X, Y, Z As Single
        ''' <summary>
        ''' AutoColor colours each vertex by GetTerrainColor(HighZ − LowZ, Z, LowZ, False). With
        ''' DrawSides, a square in the first or last row or column adds one wall segment of six
        ''' vertices for each outer edge it has. A corner square of a grid with more than one square
        ''' each way therefore adds two segments, twelve vertices.
        ''' </summary>
        Public AutoColor, DrawSides As Boolean
        Public reseverved1, reseverved2, reseverved3 As Integer
    End Structure

    ''' <summary>One open drawing. Row 0 of ObjectArray holds the drawing's own data.</summary>
    Public Structure DrawingType
        ''' <summary>
        ''' Each array here is a reference, so two DrawingType values assigned from one another
        ''' share the same rows.
        ''' </summary>
        Public ObjectArray() As ObjectType
        Public LayerArray() As LayerType
        Public StyleArray() As StyleType
        Public Grids() As GridType
        Public Screen3d() As Screen3dType
        Public DrawScreen As DrawScreenType
        Public Prn As PrnType
        Public FileName As String
        Public SaveFlag As Boolean
        Public TreeViewChanged As Boolean
        Public Reserved1 As Integer
        ''' <summary>
        ''' Trains, FreeCars and Switches keep this drawing's run-rail state in the same shapes that
        ''' RunRailDataType exchanges.
        ''' </summary>
        Public Trains() As TrainType
        Public FreeCars() As RunrailCarsType
        Public Switches() As SwitchType
    End Structure

    ''' <summary>A figure (kc 6) with its members, parallel lists of the objects and their rows.</summary>
    Public Structure GroupType
        ''' <summary>
        ''' Index i of FigureObjects and index i of FigureObjectObjectNumbers describe the same
        ''' member, so any add or remove must hit both lists at the same index. In a new GroupType
        ''' both lists are Nothing until created.
        ''' </summary>
        Public Figure As ObjectType
        Public FigureObjects As List(Of ObjectType)
        Public FigureObjectObjectNumbers As List(Of Integer)
    End Structure

    Public Structure BoxType
        Public x1, y1, z1, x2, y2, z2 As Single
    End Structure

    Public Structure point3d
        Public x, y, z As Single
    End Structure

    ''' <summary>A vertex with its colour (ARGB) for the 3D triangle and line lists.</summary>
    Public Structure point3dC
        ''' <summary>
        ''' Triangle lists are flat: each three consecutive entries form one triangle. The terrain
        ''' builder adds six entries per square, split along the diagonal from (row + 1, col) to
        ''' (row, col + 1); for example, 6 squares add 36 entries.
        ''' </summary>
        Public x, y, z As Single
        Public c As Integer
    End Structure

    Public Structure Line3d
        Public x1, y1, z1, x2, y2, z2 As Single
    End Structure

    Public Structure LineEquationType
        Public x1, y1, z1 As Single
        Public slope, yint, grade As Single
    End Structure

    Public Structure ArcEquationType
        ''' <summary>
        ''' arc is a copy of an ObjectType row, not a link to it, so edits made to the row after it
        ''' is taken do not show here.
        ''' </summary>
        Public arc As ObjectType
        Public grade As Single
        Public firstbeta, firstx3, firsty3, firstz3 As Single
    End Structure

    Public Structure TurnoutCoordsType
        Public x1, y1, x2, y2, x3, y3, X4, Y4 As Single
    End Structure

    ''' <summary>What a drag (move, rotate, handles, extend) works on.</summary>
    Public Structure DragDataType
        ''' <summary>
        ''' dragobject and fixedobject are likewise copies of rows, so a drag result reaches the
        ''' drawing only when it is assigned back into ObjectArray, for instance at DragObjectRow.
        ''' </summary>
        Public dragobject, fixedobject As ObjectType
        Public DragObjectRow As Integer
        Public PicDragged As Integer
        Public movetooltype As Integer
        Public dragcommand1, dragcommand2 As String
        Public dragoverx, dragovery, dragoverz As Single
        Public endX, endY, endZ As Single
        Public rotatex, rotatey, rotatez As Single
        Public rotateend, rotatefoundrow As Integer
    End Structure

    Public Structure HandleType
        Public x, y As Single
        Public Visible As Boolean
        Public Color As Integer
    End Structure

    Public Structure PositionType
        Public ObjectNumber, NewObjectNumber As Integer
        Public Position As Integer
    End Structure

    Public Structure HatchArrayType
        Public Z As Single
    End Structure

    ''' <summary>
    ''' Program-wide setup and state. Colours read through Color.FromArgb are ARGB integers.
    ''' FilesOpened (1 to 4) and View3dChanged (by drawing index) are sized in InitializeTalrarel.
    ''' </summary>
    Public Structure TalrarelType
        Public DemoMode As Integer
        Public FontName As String
        Public TalrarelFontSize As Single
        Public BackgroundColor, ObjectHighlightColor, FigureHighlightColor As Integer
        Public GridLinesColor, GridTextColor As Integer
        ''' <summary>
        ''' These four are Color values, not ARGB integers like the colour fields before them.
        ''' </summary>
        Public CrBackColorDark, CrBackColorLight, CrTextColor, CrToolBarHeader As System.Drawing.Color
        Public AutoFind As Integer
        Public AutoSave As Boolean
        Public AutoSaveTime As Integer
        Public MakeBak As Boolean
        Public SaveSetupOnExit As Boolean
        Public DefaultStartup As Boolean
        Public TemplateFileName As String
        Public FilesOpened() As String
        Public LastDrawingFolder, LastPicturesFolder, LastFolder1 As String
        Public AutoToolStates As Single
        Public AutoTrimState As String
        Public DimensionFraction As Integer
        Public MaxUndos As Integer
        Public ID As String
        Public Reserved11, Reserved12, Reserved13, Reserved14, Reserved15, Reserved16 As Integer
        Public Multiview As Boolean
        Public TreeViewVisible As Integer
        Public DrawingManagerVisible, InstructionLineVisible, CoordinatesLineVisible As Boolean
        Public PanelTopHeight, PanelLeftWidth, TabControl2Width, Panel3Height As Integer
        Public DrawingToolBarX, DrawingToolBarY As Integer
        Public DTBbuttonsize, DTBpanelsize, DTBpaneltype As Integer
        Public DrawingTabPageHeaderWidth As Integer
        Public SelectedTreeview1Node As Integer
        Public ClipboardChanged As Boolean
        Public TerrainTool As Integer
        Public SymbolsObjectNumber As Integer
        Public SymbolsToolBarRadius, SymbolsToolBarRows, SymbolsToolBarcols As Integer
        Public SymbolsMouseRect As System.Drawing.Rectangle
        Public View3d As Boolean
        Public View3dChanged() As Boolean
        Public RunRail As Boolean
        Public RunrailMustUpdate As Boolean
        ''' <summary>
        ''' carlength and couplerlength hold what ConvertFromDrawingUnits returns, independent of
        ''' any one drawing's Units. TrainProperties writes them directly through ByRef arguments.
        ''' </summary>
        Public carlength, couplerlength, toleranceRunrail As Single
    End Structure

    ''' <summary>The tool in use: its step, prompt, cursor, tracer and the objects it found.</summary>
    Public Structure ToolSetupType
        Public ToolName As String
        Public Instruction As String
        Public CommandStep As Integer
        Public AutoFindStep As Integer
        Public GetFlag As Integer
        Public DefaultCursor As Integer
        Public DimensionStyle As Integer
        Public TracerType As Integer
        Public FoundObject1, FoundObject2 As Integer
    End Structure

    ''' <summary>One fixed dimension of the dimension toolbar: used when OnOff is True.</summary>
    Public Structure DimensionValueType
        Public OnOff As Boolean
        Public Value As Single
    End Structure

    Public Structure SetDimensionType
        Public LineLength, LineAzimuth As DimensionValueType
        Public CircleRadius, CircleAngle As DimensionValueType
        Public SpiralLength, SpiralRadius As DimensionValueType
        Public PointLength, PointRadius As DimensionValueType
        Public Elevation As DimensionValueType
    End Structure

    ''' <summary>The camera saved for one 3D view type (SetupViewMatrices).</summary>
    Public Structure ViewDataType
        Public valid As Boolean
        Public rdx, rdy, rdz As Single
        Public tdx, tdy, tdz As Single
        Public rotatePhiAngle As Single
        Public CameraAzimuth, CameraZenith As Single
        Public Crscale3d As Single
    End Structure

    ''' <summary>The 3D view: extent, corner and scale, and one saved camera per view type (0 to 4).</summary>
    Public Structure View3dType
        Public ViewType As Integer
        Public Max As Single
        Public Cornerx3d, Cornery3d, Cornerz3d As Single
        Public Crscale3d As Single
        Public ViewData() As ViewDataType
    End Structure

    ''' <summary>The object being copied or dragged between drawings and lists.</summary>
    Public Structure ClipboardType
        ''' <summary>
        ''' ClipObject is a full copy of the row, so the clipboard keeps the object even if the
        ''' source row changes afterwards. The exception is bmp, which stays shared.
        ''' </summary>
        Public DrawingIndex As Integer
        Public ObjectNumber As Integer
        Public ObjectType As Integer
        Public ChangeProperties As Boolean
        Public ClipObject As ObjectType
    End Structure

    ''' <summary>A car on a train or standing free: figure and anchor in the car template drawing,
    ''' front (1) and rear (3) points and heading phix. code groups uncoupled cars.</summary>
    Public Structure RunrailCarsType
        Public FigureNumber As Integer
        Public AnchorPointNumber As Integer
        Public carnumber As Integer
        Public carx1, cary1, carz1 As Single
        Public carx3, cary3, carz3 As Single
        Public phix As Single
        Public code As String
    End Structure

    Public Structure TrainType
        Public Cars() As RunrailCarsType
        Public CurrentX, CurrentY, CurrentZ As Single
        Public TrackPosition As Integer
        Public TrackEndCondition As Integer
        Public EnginePosition As Integer
        Public ForwardReverse As Integer
        Public PointDirection As Integer
        Public Speed As Integer
        Public Reserved1 As Integer
    End Structure

    ''' <summary>A turnout: end1 the points side, end3 and end4 the two routes; direction 3 or 4 is the route set.</summary>
    Public Structure SwitchType
        Public end1, end3, end4 As Integer
        Public direction As Integer
    End Structure

    ''' <summary>A car template figure in the runrailfigure drawing and its anchor point (kc 4).</summary>
    Public Structure CarTemplateType
        Public FigureNumber As Integer
        Public AnchorPointNumber As Integer
    End Structure

    ''' <summary>The points a train runs on, calclength apart.</summary>
    Public Structure TrackType
        Public track() As point3d
    End Structure

    ''' <summary>The tracks of the trains of one drawing (index 1 and 2).</summary>
    Public Structure TrackDrawingType
        Public Tracks() As TrackType
    End Structure

    ''' <summary>What one run-rail player exchanges with the others.</summary>
    Public Structure RunRailDataType
        Public Trains() As TrainType
        Public FreeCars() As RunrailCarsType
        Public Switches() As SwitchType
        Public thetime As Single
        Public chattext As String
    End Structure

    ''' <summary>
    ''' Each of these is one shared structure. Passing a field such as Talrarel.carlength ByRef
    ''' updates the shared value, as TrainProperties does, whereas copying Talrarel into a local and
    ''' changing that copy leaves the global as it was.
    ''' </summary>
    Public Talrarel As TalrarelType
    Public ToolSetup As ToolSetupType
    Public SetDimension As SetDimensionType
    Public View3d As View3dType
    Public ClipboardObject As ClipboardType

    ' Run-rail mode
    Public CarTemplates() As CarTemplateType
    Public CarMasterTemplates() As CarTemplateType
    Public TrackDrawings() As TrackDrawingType
    ''' <summary>
    ''' runrailfigure is the Drawings slot holding the car templates; 6 matches the run-rail cars
    ''' slot listed above Drawings.
    ''' </summary>
    Public runrailfigure As Integer = 6
    Public CurrentTrainIndex As Integer
    Public RunrailDrawingIndex As Integer
    Public RunrailRefreshCheck As Boolean
    Public RunrailServerPath As String
    Public RunrailSourcePath As String
    Public RunrailUsersTotal As Integer

    ''' <summary>
    ''' PI2 and TWOPI both hold 2π, as Double and as Single (about 6.2831855), and HALFPI and HPI
    ''' are the same Double. PI32 is π as Single. A Single constant used in Double arithmetic is
    ''' widened but keeps the Single's rounding.
    ''' </summary>
    Public Const PI As Double = System.Math.PI
    Public Const PI2 As Double = 2 * System.Math.PI
    Public Const HALFPI As Double = System.Math.PI / 2
    Public Const HPI As Double = System.Math.PI / 2
    Public Const TWOPI As Single = CSng(2 * System.Math.PI)
    Public Const PI32 As Single = CSng(System.Math.PI)
    Public Const cBorder As Integer = 4
    Public Const cCaption As Integer = 32
    Public Const FREEHAND As Integer = 6
    ''' <summary>
    ''' TEXT has the same value, 5, as ObjectName.text.
    ''' </summary>
    Public Const TEXT As Integer = 5
    Public Const debugMsg As Boolean = False

    Public Const RadiusCursor As Integer = 92
    Public Const AngleCursor As Integer = 94
    Public Const ElevationCursor As Integer = 96
    Public Const AngleLengthRadiusCursor As Integer = 88
    Public Const LengthCursor As Integer = 89
    Public Const LengthRadiusCursor As Integer = 90
    Public Const OrthoCursor As Integer = 91

    ''' <summary>
    ''' These are the codes held in ObjectType.kc; for example, a figure row has kc 6 and a car
    ''' template's anchor point has kc 4.
    ''' </summary>
    Public Enum KindCode
        None = 0
        line = 1
        Arc = 2
        Point = 4
        Figurex = 6
        Picture = 8
    End Enum

    ''' <summary>
    ''' ObjectName and ObjectEnum share 1 for line, 2 for arc and 3 for spiral, so a value from one
    ''' reads the same in the other.
    ''' </summary>
    Public Enum ObjectName
        notdefined = 0
        line = 1
        arc = 2
        spiral = 3
        text = 5
    End Enum

    Public Enum ObjectEnum
        Line1 = 1
        CircleArc2 = 2
        Spiral3 = 3
    End Enum

    Public Enum ObjectCode
        ONALAYOBJ_TERRAIN = 4
    End Enum

    Public Enum ObjectTypes
        None = 0
        Line = 1
        Arc = 2
        CircleRPPlane = 17
        CirleFilletLineLine = 18
        CirleFilletArcArc = 21
        CirleFilletLineArc = 24
        CirleFilletAfterPoint = 28
        ArcTP = 37
    End Enum

    Public Enum TracerName
        Line = 25
        Arrow = 26
        Turnout2 = 29
        Trim = 34
    End Enum

    Public Enum ObjectProperty
        LineSetLine = 26
    End Enum

    ''' <summary>
    ''' Line, Arc, Circle and Spiral are the bits 1, 2, 4 and 8, so they can be combined with Or and
    ''' tested with And; for example, Line Or Arc is 3. FirstPoint also has the value 4, so a bit
    ''' test for Circle also matches FirstPoint.
    ''' </summary>
    Public Enum FindObjectTypes
        Line = 1
        Arc = 2
        Circle = 4
        Spiral = 8
        FirstPoint = 4
    End Enum

    ''' <summary>
    ''' FirstPoint and Point are both 1, so either name gives the same value.
    ''' </summary>
    Public Enum SubMenuTypes
        None = 0
        FirstPoint = 1
        Point = 1
    End Enum

    Public Enum CursorTypes
        [Select] = 2
    End Enum

    Public Enum Commands
        Paste = 12
        CopyToClipboard = 11
        PopupDeleteFromFigure = 16
        PicturePaint = 19
    End Enum

    Public Enum TerrainToolType
        Raise = 1
        SetElevation = 2
        Delete = 3
        RecolorTerrain = 6
    End Enum

    Public Enum maRowSystem
        mrFreehand = 0
        mrZoomscreenbox = 8
        mrZoomwindow = 9
    End Enum

    Public Enum TalrarelDraw
        Zoom = 1
    End Enum

    Public Enum TalrarelFunc
        ZoomIn = 6
    End Enum

    Public Enum MouseDownEnum
        CtrlDown = 2
    End Enum

    ''' <summary>
    ''' SID1 and SID2 carry the same values as ViewType.SideLeft and ViewType.SideRight, 1 and 2.
    ''' </summary>
    Public Enum viewtypes
        SID1 = 1
        SID2 = 2
    End Enum

    Public Enum ViewType
        SideLeft = 1
        SideRight = 2
    End Enum

    Public Enum ZoomName
        notoolchosen = 0
    End Enum

    Public Enum DragTypes
        DragRotate = 1
        DragHandle = 4
        SetHighlight = 11
    End Enum
    ''' <summary>
    ''' An enum field starts at 0, which no DragTypes member carries, so DragType matches none of
    ''' them until a drag assigns it.
    ''' </summary>
    Public DragType As DragTypes

    Public Enum DrawingUnits
        UnitsInch = 2
    End Enum

    Public Enum HelpTopicsEnum
        TreeView = 1
        AllDrawings = 2
        FileNew = 3
        FileOpen = 4
        FileSave = 5
        FilePrint = 6
        PressF1 = 7
        ZoomPan = 8
        Redraw = 9
        GridSnapOrtho = 10
        GridSnapOrtho2 = 11
        GridSnapOrtho3 = 12
        Pictures = 13
        AutoFind = 14
        AutoSelect = 15
        AutoAlign = 16
        AutoTrim = 17
        ToggleObjectNumbers = 18
        CoordinateDelta = 19
        ViewSize = 20
        Units = 21
        ToolBoxAreaHelp = 925
        ZoomIn = 960
        ZoomLast = 962
        ZoomAll = 963
        View3d = 994
        Properties = 1011
        BeamDetailUseStyle = 1012
        CommonToolBoxDoors = 1016
        ShapeBuilder = 1033
        Runrail = 1049
        Terrain = 1182
        ShapeProfile = 1235
    End Enum

    ''' <summary>The twelve cursors InitializeTalrarel loads from the cursors folder.</summary>
    Public Structure CRCursorsType
        Public LengthAngleCursor, AngleRadiusCursor, AngleCursor, ElevationCursor, HandCursor, LengthCursor As Cursor
        Public LengthRadiusCursor, RadiusCursor, OrthoCursor, PointLength, RotateCursor, FenceCursor As Cursor
    End Structure

    Public Structure TriangleType
        Public Pt1, Pt2, Pt3 As point3d
    End Structure

    ''' <summary>The boxes of the coordinates panel (CoordinatesClick).</summary>
    Public Enum ButtonPanel
        Coordinates = 0
        Distances = 1
        DrawingView = 2
    End Enum

    ''' <summary>The buttons of the side view tool bars, in their order. The click handlers show all
    ''' for ZoomOut (button 0) and zoom out for ZoomFit (button 2).</summary>
    Public Enum LeftButtonClick
        LeftZoomOut = 0
        LeftZoomIn = 1
        LeftZoomFit = 2
        LeftWindowMax = 3
        LeftZoomFence = 4
    End Enum

    ''' <summary>
    ''' RightButtonClick numbers the buttons in the same order and with the same values as
    ''' LeftButtonClick.
    ''' </summary>
    Public Enum RightButtonClick
        RightZoomOut = 0
        RightZoomIn = 1
        RightZoomFit = 2
        RightWindowMax = 3
        RightZoomFence = 4
    End Enum

    ''' <summary>Takes the text of the drawing routines' error handlers.</summary>
    Public TextBoxMain As New TextBox

    ' Program-wide state. Slots of Drawings: 0 scratch drawing of the builders, 1 to MaxOpenDrawings
    ' open drawings, 6 run-rail cars, 8 the 3D copy, 10 figure library, 11 turnout file, 13 toolbar buttons.
    Public Drawings(13) As DrawingType
    ''' <summary>
    ''' CurrentDrawingIndex must name a filled slot before TrainProperties opens, because its Load
    ''' reads Drawings(CurrentDrawingIndex).DrawScreen.Units.
    ''' </summary>
    Public CurrentDrawingIndex, CurrentDrawingIndex3D, MaxOpenDrawings As Integer
    ''' <summary>
    ''' Adding a DrawingType to these lists copies the structure's fields, but not its arrays. A
    ''' snapshot holds rows of its own only if ObjectArray and the other arrays are copied before it
    ''' is added.
    ''' </summary>
    Public UndoDrawings As New List(Of DrawingType)
    Public RedoDrawings As New List(Of DrawingType)
    ''' <summary>
    ''' When onerrflag is True, handlers that open with On Error Resume Next pass over a failing
    ''' statement and run the rest, so TrainProperties' OK still sets DialogResult if a conversion
    ''' fails. When it is False, the exception leaves the handler.
    ''' </summary>
    Public onerrflag, onerrflag2, started As Boolean
    Public StartupDir, StartupCommand, HelpFilePath, ServerPath, FileName, LastInstruction As String
    Public StartupStep As Integer
    Public ReadTime As Double
    Public CRCursors As CRCursorsType
    Public CustomColor(15) As Integer
    Public symbols(,) As PointF

    ' Tools, mouse, drag and find state.
    Public MasterRow, MasterCol, MasterColumn, oldMasterCol, LastMasterCol As Integer
    Public CursorX, CursorY, CursorZ As Single
    Public MouseDownX, MouseDownY, MouseDownZ, LastMouseDownX, LastMouseDownY, LastMouseDownZ As Single
    Public StartMouseDownX, StartMouseDownY, StartMouseDownZ As Single
    Public FindMouseDownX, FindMouseDownY, FindMouseDownZ As Single
    Public MouseMoveX, MouseMoveY, MouseMoveZ, MouseUpX, MouseUpY, MouseUpZ As Single
    Public MouseDownTime As Single
    Public MouseDownButton, MouseDownShift, MouseMoveShift, MouseUpShift, MouseDownViewType As Integer
    Public MouseMoveFlag, MouseUpDown, DragButton As Integer
    Public dragflag, DragFenceFlag, DragFigure, DragObjectRow, DragObjectType, DragResetRow, PicDragged As Integer
    Public dragdx, dragdy, dragdz, copyDX, copyDY, copyDZ As Single
    Public DragData, LastDragData As DragDataType
    ''' <summary>
    ''' HandleArray(10) gives 11 handles, indexes 0 to 10.
    ''' </summary>
    Public HandleArray(10) As HandleType
    Public HighlightObject, AutoFindHighlightObject, AutoFindEndPointHighlight, LastAutoFindObject As Integer
    Public AutoFindEndpoint As point3d
    ''' <summary>A property, so a command handed it ByRef as its result row gets its own copy.</summary>
    Public Property FoundObjectRow As Integer
    Public FoundObjectType, firstfoundrow, firstfoundobject, secondfoundrow As Integer
    Public FigNumber, FirstFigureRow, FigureCreateObjectRow, NoFindFigure, NoFindRow, LineRow As Integer
    Public foundpointx, foundpointy, foundpointz, firstx1, firsty1, firstz1 As Single
    Public grotatex, grotatey, grotatez As Single
    Public grotateend, grotatefoundrow As Integer
    ''' <summary>
    ''' endflag carries dialog answers back: YesNoStop leaves 0, 1 or 2 on close, and
    ''' TrainProperties leaves 1 on any result but OK. Since it is one shared variable, the caller
    ''' must read it right after the dialog returns, before another dialog writes it.
    ''' </summary>
    Public endflag, endpointflag, enterflag, fenceflag, findflag, orthostep As Integer
    Public exitflag, AutoTrim As Boolean
    Public fencedx1, fencedy1 As Single
    Public ZoomCommandStep As Integer
    Public ZoomType As ZoomName
    Public zoomx1, zoomy1, zoomz1, zoomx2, zoomy2, zoomz2, mwScaleRatio As Single
    Public FirstTracer, FirstBetaDirection, sprialextendend As Integer
    Public AccumAngle, Tracerslope, TracerYint, ccMouseDownx, ccMouseDowny, spiralPIx, spiralPIy As Single
    Public OffsetToolDistance, ElevateDialogLastValue As Single
    Public ArcEquation As ArcEquationType
    Public LineEquation As LineEquationType
    Public c, d, l, o, s, pt, coords As ObjectType
    Public TurnoutObject, turnoutrow, SelectedTurnout As Integer
    Public TOx1, TOy1, TOLineX1, TOLineY1, TOLineX2, TOLineY2 As Single
    Public UseTurnoutFile As Boolean
    ' Entry values of the coordinate, delta and view boxes (FormMain.9 CoordinatesClick).
    Public ie, il, io, iq, ir, it, iu, iw, iy As Single

    ' Screen, forms and dialogs.
    Public m_BufferBitmap, sideleft_BufferBitmap, sideright_BufferBitmap As Bitmap
    Public m_BufferGraphics, sideleft_BufferGraphics, sideright_BufferGraphics As Graphics
    Public DrawWindowMax, ig, TreeViewMouseDown, TextToolbarObjectChanged As Integer
    ''' <summary>
    ''' UpdateForm changes its label only when UpdateFormMode is 2; any other value leaves the text
    ''' as designed.
    ''' </summary>
    Public NodeSection, OldNodeSection, ObjectListObjectRow, SavePictureDialogType, UpdateFormMode As Integer
    Public CancelDrawingScreen, cancelForm1Resize, cancellabelsdraw, CancelTreeView1_AfterSelect As Boolean
    Public DrawingOpenCancel, EditTextFontComboCancel, StylesListMouseDown, ObjectTabEdit As Boolean
    Public PopupToolbarLocate, toolbarpopout, ScrollMouseUp, ShowDrawingTime, StaElevChanged As Boolean
    ''' <summary>
    ''' UpdateForm sets UpdateFormResult on every close, True only when DialogResult is Yes, so each
    ''' showing replaces the previous answer.
    ''' </summary>
    Public ColorPickerStatus, UpdateFormResult, GiveUpdateMessage, BGW_Cancel, ji, jj As Boolean
    Public LastTerrainRowCol As Point
    Public SaveType As Integer, SetSize As Boolean, SaveSize As Single
    Public ShapeBuilderAxistype, ShapeBuilderColor, ShapeBuilderTabIndex, ShapeBuilderTotalSides As Integer
    Public ShapeBuilderFilled, ShapeBuilderMinimumSpacing As Boolean
    Public ShapeBuilderLength, ShapeBuilderWidth, ShapeBuilderHeight, ShapeBuilderYardLength, ShapeBuilderYardSpacing As Single
    Public ShapeBuildertoLength1, ShapeBuildertoLength2, ShapeBuildertoLength3, ShapeBuildertoLength4 As Single
    Public LastYardBuilder(3) As Single

    ' 3D view.
    Public Started3d, ResetDefault3dView, CancelCreate3dDrawing, cancel3dupdate, rendercancel As Boolean
    ''' <summary>
    ''' BaseElevation sets the floor of terrain walls: BottomZ = Min(lowest grid Z, BaseElevation).
    ''' For a grid with Z from 3 to 9, BaseElevation 0 takes the walls down to 0, while
    ''' BaseElevation 5 stops them at 3, the grid's lowest point.
    ''' </summary>
    Public minx3d, miny3d, minz3d, maxx3d, maxy3d, maxz3d, ModelDX, ModelDY, ModelDZ, BaseElevation As Single
    Public rotate3dx, rotate3dy, rotate3dz, translate3dx, translate3dy, translate3dz As Single
    Public rotatePhiAngle, CameraAzimuth, CameraZenith, terrainOffset As Single
    Public TotalTerrainRows, TotalTerrainCols As Integer
    Public terrain3d(,) As Single
    ''' <summary>
    ''' TerrainGrid3d is a GridType value whose grid array stays Nothing until something dimensions
    ''' it.
    ''' </summary>
    Public TerrainGrid3d As GridType
    Public m_Points(), m_CopyPoints() As point3d
    Public m_Triangles() As TriangleType
    Public m_NumPoints, m_NumCopyPoints, m_NumTriangles As Integer

End Module
