Imports System.ComponentModel

''' <summary>
''' Holds a wrapper class for each object type. Each wrapper exposes the fields of its object type
''' as property-grid rows, and the attributes give each row its group, help text and visibility.
''' </summary>
Public Class Shapes
    ''' <summary>
    ''' InitializePropertiesGrid picks a wrapper by comparing against these numeric values, so
    ''' renumbering them changes which wrapper an object gets.
    ''' </summary>
    Public Enum eObjectType
        ''' <summary>
        ''' An object of this type gets no wrapper, and the grid is left unchanged.
        ''' </summary>
        None = 0
        ''' <summary>
        ''' Select Case in InitializePropertiesGrid has no Case Else. A kc value outside 0 to 8,
        ''' such as 9 or -1, therefore matches no branch, and the call only changes the grid title.
        ''' </summary>
        Line = 1
        Circle = 2
        ''' <summary>
        ''' Spiral's branch copies the same twenty drawing fields as Circle's, but into a separate
        ''' wrapper class. A test such as TypeOf SelectedObject Is Shapes.Spiral can still tell the
        ''' two apart.
        ''' </summary>
        Spiral = 3
        Symbol = 4
        Text = 5
        ''' <summary>
        ''' Figure is the one branch that copies point A only partly. Only x1 reaches its wrapper,
        ''' so the drawing's y1 and z1 get no row for a figure.
        ''' </summary>
        Figure = 6
        Dimension = 7
        ''' <summary>
        ''' Picture, the highest value, is the only branch that fills point D (x4, y4 and z4). No
        ''' other case assigns those members.
        ''' </summary>
        Picture = 8
    End Enum
    ''' <summary>
    ''' Fills thisPG with a wrapper for one object of the current drawing. The wrapper class chosen
    ''' decides which rows and groups the grid shows.
    ''' </summary>
    Private Sub InitializePropertiesGrid(ByRef thisPG As PropertyGrid, ByVal ThisObjectRow As Integer)
        ' Each wrapper variable is assigned, and handed to the grid, only inside its own Case. So
        ' at most one of the eight is non-Nothing after a call. The method reads thisPG and sets
        ' its properties but never assigns it a new grid, so ByRef gives the caller nothing beyond
        ' what ByVal would.
        Dim frmLine As Shapes.Line, frmCircle As Shapes.Circle, frmSpiral As Shapes.Spiral
        Dim frmSymbol As Shapes.Symbol, frmText As Shapes.Text, frmFigure As Shapes.Figure
        Dim frmDimension As Shapes.Dimension, frmPicture As Shapes.Picture

        ' The title is set before the type check, so it changes even when the method returns early
        ' for None.
        thisPG.Text = "Object Properties"
        ' ThisObjectRow must be a valid index into the objects of the drawing at
        ' CurrentDrawingIndex.
        Dim DO1 As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(ThisObjectRow)
        ' Each case builds a new wrapper holding only the fields that shape type shows. Any value
        ' without a case leaves SelectedObject as it was before the call.
        Select Case DO1.kc
            ' Returning here leaves whatever object the grid showed before still selected, though
            ' the title has already been set.
            Case eObjectType.None
                Exit Sub
            ' Every public property of Shapes.Line is assigned in this branch, so no visible row
            ' keeps its class default. The grid shows twelve top-level rows: Layer, Style,
            ' Position, the two caps, Locked, and the six coordinates of points A and B.
            Case eObjectType.Line
                ' A fresh wrapper is built on every call. Showing the same object again rebuilds
                ' its rows from the drawing, and any edits made to the earlier wrapper are
                ' dropped.
                frmLine = New Shapes.Line
                With frmLine
                    ' ShapeType is hidden from the grid, so the value written here never appears
                    ' as a row.
                    .ShapeType = eObjectType.None
                    ' If any assignment in a With block throws, the method leaves before
                    ' SelectedObject is set. The grid then keeps showing its previous object,
                    ' under the title already set above.
                    .Layer = DO1.layer
                    .Style = DO1.Style
                    .Position = DO1.Position
                    ' Drawing values pass through the same Set blocks as grid edits, so CShort
                    ' rounds Locked here too. A drawing value of 2.5 would arrive as 2 and 3.5 as
                    ' 4, because ties go to the even number.
                    .Locked = DO1.Locked
                    ' Point A is copied in every branch that builds a wrapper. Figure is the one
                    ' that takes only x1 of it.
                    .x1 = DO1.x1
                    .y1 = DO1.y1
                    .z1 = DO1.z1
                    ' The caps are set between the two points, and the order of these assignments
                    ' does not matter. No setter reads another property, and Locked and FillStyle
                    ' each convert only their own value.
                    .LineStartCap = DO1.LineStartCap
                    .LineEndCap = DO1.LineEndCap
                    ' Point B fills the Point B group. Symbol, Text and Figure have no point B, so
                    ' their branches skip these three fields.
                    .x2 = DO1.x2
                    .y2 = DO1.y2
                    .z2 = DO1.z2
                End With
                ' The grid reads and edits the wrapper's own fields. Nothing in this method copies
                ' grid edits back to the drawing object.
                thisPG.SelectedObject = frmLine
            ' The Circle and Spiral branches assign the same twenty members, in the same order,
            ' from the same drawing fields. A field added to one branch is not picked up by the
            ' other.
            Case eObjectType.Circle
                frmCircle = New Shapes.Circle
                With frmCircle
                    .ShapeType = eObjectType.None
                    .Layer = DO1.layer
                    .Style = DO1.Style
                    .Position = DO1.Position
                    .Locked = DO1.Locked
                    .x1 = DO1.x1
                    .y1 = DO1.y1
                    .z1 = DO1.z1
                    .LineStartCap = DO1.LineStartCap
                    .LineEndCap = DO1.LineEndCap
                    .x2 = DO1.x2
                    .y2 = DO1.y2
                    .z2 = DO1.z2
                    ' Point C is filled only by the Circle, Spiral, Dimension and Picture
                    ' branches. Those are the four wrappers that declare x3, y3 and z3.
                    .x3 = DO1.x3
                    .y3 = DO1.y3
                    .z3 = DO1.z3
                    ' radius, betapc and betapt are copied with no unit or range conversion.
                    ' Whatever the drawing stores is what the Radius, PcAngle and PtAngle rows
                    ' display.
                    .Radius = DO1.radius
                    .PcAngle = DO1.betapc
                    .PtAngle = DO1.betapt
                    .Rotation = DO1.Rotation
                End With
                thisPG.SelectedObject = frmCircle
            ' Spiral gets its own wrapper instance even though its rows match Circle's. Nothing is
            ' shared between two calls, so editing one shape's wrapper never touches another's.
            Case eObjectType.Spiral
                frmSpiral = New Shapes.Spiral
                With frmSpiral
                    .ShapeType = eObjectType.None
                    .Layer = DO1.layer
                    .Style = DO1.Style
                    .Position = DO1.Position
                    .Locked = DO1.Locked
                    .x1 = DO1.x1
                    .y1 = DO1.y1
                    .z1 = DO1.z1
                    .LineStartCap = DO1.LineStartCap
                    .LineEndCap = DO1.LineEndCap
                    .x2 = DO1.x2
                    .y2 = DO1.y2
                    .z2 = DO1.z2
                    .x3 = DO1.x3
                    .y3 = DO1.y3
                    .z3 = DO1.z3
                    .Radius = DO1.radius
                    .PcAngle = DO1.betapc
                    .PtAngle = DO1.betapt
                    .Rotation = DO1.Rotation
                End With
                thisPG.SelectedObject = frmSpiral
            ' A symbol shows point A with fill style, radius and rotation, and has no points B or
            ' C. Its twelve top-level rows are six under Appearance, three under Geometry and
            ' three for Point A.
            Case eObjectType.Symbol
                frmSymbol = New Shapes.Symbol
                With frmSymbol
                    .ShapeType = eObjectType.None
                    .Layer = DO1.layer
                    .Style = DO1.Style
                    .Position = DO1.Position
                    .Locked = DO1.Locked
                    .x1 = DO1.x1
                    .y1 = DO1.y1
                    .z1 = DO1.z1
                    .LineStartCap = DO1.LineStartCap
                    .LineEndCap = DO1.LineEndCap
                    ' FillStyle goes through two conversions. The drawing value becomes the String
                    ' the property takes, and CType then turns it back into Int16. A value of 4 is
                    ' stored as 4 and shown as "4", while a value outside the Int16 range throws
                    ' here and ends the method.
                    .FillStyle = DO1.FillStyle
                    .Radius = DO1.radius
                    .Rotation = DO1.Rotation
                End With
                thisPG.SelectedObject = frmSymbol
            ' Text objects get no caps, fill or second point. Font is the one value built here
            ' rather than copied, and a missing font leaves only the Font row empty.
            Case eObjectType.Text
                frmText = New Shapes.Text
                With frmText
                    .ShapeType = eObjectType.None
                    .Layer = DO1.layer
                    .Style = DO1.Style
                    .Position = DO1.Position
                    .Locked = DO1.Locked
                    .x1 = DO1.x1
                    .y1 = DO1.y1
                    .z1 = DO1.z1
                    ' The Text wrapper names its text property lr, so the text is assigned here
                    ' rather than through a Text property.
                    .lr = DO1.text
                    ' A Font is built only when a name is present and the size is positive.
                    If DO1.FontName IsNot Nothing Then
                        ' The Font constructor throws ArgumentException for a size of zero or
                        ' less, so this guard is what keeps a zero FontSize from failing the whole
                        ' grid setup. If either guard fails, Font stays Nothing.
                        If DO1.FontSize > 0 Then
                            ' A NaN FontSize also stops at the size guard, because NaN > 0 is
                            ' False. Font then stays Nothing and the constructor is never reached.
                            Dim style As FontStyle
                            ' FontStyle is a flag set. Bold is 1 and Italic is 2, so Bold Or
                            ' Italic gives 3 and the font is drawn both bold and italic.
                            If DO1.FontBold And DO1.FontItalic Then
                                ' The combined test must come first. If the Bold-only test were
                                ' checked first, a bold italic object would stop there and lose
                                ' its italic.
                                style = FontStyle.Bold Or FontStyle.Italic
                            ElseIf DO1.FontBold Then
                                style = FontStyle.Bold
                            ElseIf DO1.FontItalic Then
                                style = FontStyle.Italic
                            Else
                                ' Regular is 0, so an object with neither flag gets a Font with no
                                ' style bits set.
                                style = FontStyle.Regular
                            End If
                            ' Font is immutable, so the grid edits this row by replacing the whole
                            ' Font object rather than changing size or style in place.
                            .Font = New System.Drawing.Font(DO1.FontName, DO1.FontSize, style)
                        End If
                    End If
                    ' Rotation is copied whether or not a Font was built, so a text object with no
                    ' font name still shows its angle.
                    .Rotation = DO1.Rotation
                End With
                ' When the Font was skipped, the Font row starts empty. Choosing a font in the
                ' grid later sets it on this wrapper only.
                thisPG.SelectedObject = frmText
            ' A figure keeps its font as four plain rows rather than a Font object, so no Font
            ' constructor runs here. If the name is missing or the size is not positive, FontName
            ' stays Nothing, FontSize stays 0 and both flags stay False.
            Case eObjectType.Figure
                frmFigure = New Shapes.Figure
                With frmFigure
                    .ShapeType = eObjectType.None
                    .Layer = DO1.layer
                    .Style = DO1.Style
                    .Position = DO1.Position
                    .Locked = DO1.Locked
                    ' Only x1 is copied from point A for a figure, matching the single coordinate
                    ' the Figure wrapper declares.
                    .x1 = DO1.x1
                    .LineStartCap = DO1.LineStartCap
                    .LineEndCap = DO1.LineEndCap
                    .FillStyle = DO1.FillStyle
                    .Text = DO1.text
                    Dim style As FontStyle
                    ' Take a named font of size 12 that is bold only. Both guards pass, style
                    ' becomes Bold, and the four rows read the name, 12, True and False. With size
                    ' 0 the inner guard fails and none of the four is written.
                    If DO1.FontName IsNot Nothing Then
                        If DO1.FontSize > 0 Then
                            If DO1.FontBold And DO1.FontItalic Then
                                style = FontStyle.Bold Or FontStyle.Italic
                            ElseIf DO1.FontBold Then
                                style = FontStyle.Bold
                            ElseIf DO1.FontItalic Then
                                style = FontStyle.Italic
                            Else
                                style = FontStyle.Regular
                            End If
                            .FontName = DO1.FontName
                            .FontSize = DO1.FontSize
                            ' FontBold is read back from style by masking. For a bold italic
                            ' object style is 3, and 3 And 1 gives 1, so FontBold is True. For
                            ' italic only style is 2, and 2 And 1 gives 0, so it is False.
                            .FontBold = (style And FontStyle.Bold) = FontStyle.Bold
                            ' FontItalic masks with 2 in the same way. Style 3 gives 2, which is
                            ' True, and style 1 gives 0, which is False.
                            .FontItalic = (style And FontStyle.Italic) = FontStyle.Italic
                        End If
                    End If
                    ' Image takes the same Bitmap reference the drawing object holds, so anything
                    ' done to that Bitmap through the wrapper also affects the drawing's image.
                    .Image = DO1.bmp
                    ' Radius and Rotation are copied for a figure, but PcAngle and PtAngle are
                    ' not, because the Figure wrapper has no property for either angle.
                    .Radius = DO1.radius
                    .Rotation = DO1.Rotation
                End With
                thisPG.SelectedObject = frmFigure
            ' A dimension gets three points, a text label, fill style, font size, Radius and both
            ' angles, but no Rotation row. Its twenty-one top-level rows are eight under
            ' Appearance, four under Geometry and nine coordinates.
            Case eObjectType.Dimension
                frmDimension = New Shapes.Dimension
                With frmDimension
                    .ShapeType = eObjectType.None
                    .Layer = DO1.layer
                    .Style = DO1.Style
                    .Position = DO1.Position
                    .Locked = DO1.Locked
                    .x1 = DO1.x1
                    .y1 = DO1.y1
                    .z1 = DO1.z1
                    .LineStartCap = DO1.LineStartCap
                    .LineEndCap = DO1.LineEndCap
                    .FillStyle = DO1.FillStyle
                    ' The label goes through Dimension's own Text property here. The Text wrapper,
                    ' by contrast, takes its text through lr.
                    .Text = DO1.text
                    Dim style As FontStyle
                    ' The style worked out here only matters for font size, which is the sole font
                    ' value Dimension keeps.
                    If DO1.FontName IsNot Nothing Then
                        If DO1.FontSize > 0 Then
                            If DO1.FontBold And DO1.FontItalic Then
                                style = FontStyle.Bold Or FontStyle.Italic
                            ElseIf DO1.FontBold Then
                                style = FontStyle.Bold
                            ElseIf DO1.FontItalic Then
                                style = FontStyle.Italic
                            Else
                                style = FontStyle.Regular
                            End If
                            ' For a dimension, FontSize is copied only when FontName is set and
                            ' FontSize is above zero. Otherwise the row stays 0.
                            .FontSize = DO1.FontSize
                        End If
                    End If
                    ' Points B and C are assigned after the font block, so they are filled even
                    ' when the font guards skip FontSize.
                    .x2 = DO1.x2
                    .y2 = DO1.y2
                    .z2 = DO1.z2
                    .x3 = DO1.x3
                    .y3 = DO1.y3
                    .z3 = DO1.z3
                    .Radius = DO1.radius
                    .PcAngle = DO1.betapc
                    .PtAngle = DO1.betapt
                End With
                thisPG.SelectedObject = frmDimension
            ' Picture is the only branch that fills point D, and it has no cap, fill, text or font
            ' rows. Its twenty top-level rows are Layer, Style, Position, Image, four Geometry
            ' values and twelve coordinates.
            Case eObjectType.Picture
                frmPicture = New Shapes.Picture
                With frmPicture
                    .ShapeType = eObjectType.None
                    .Layer = DO1.layer
                    .Style = DO1.Style
                    .Position = DO1.Position
                    .Locked = DO1.Locked
                    .x1 = DO1.x1
                    .y1 = DO1.y1
                    .z1 = DO1.z1
                    .x2 = DO1.x2
                    .y2 = DO1.y2
                    .z2 = DO1.z2
                    .x3 = DO1.x3
                    .y3 = DO1.y3
                    .z3 = DO1.z3
                    ' x4, y4 and z4 are the coordinates that no other branch sets. They land in
                    ' the Point D group, which sorts after Point C.
                    .x4 = DO1.x4
                    .y4 = DO1.y4
                    .z4 = DO1.z4
                    ' Choosing a new image in the grid only repoints this wrapper's field. DO1.bmp
                    ' still refers to the Bitmap it had before.
                    .Image = DO1.bmp
                    .Radius = DO1.radius
                    .PcAngle = DO1.betapc
                    .PtAngle = DO1.betapt
                End With
                ' From here the grid builds its rows from the Picture wrapper's browsable
                ' properties, grouped under Appearance, Geometry and Point A to Point D.
                thisPG.SelectedObject = frmPicture
        End Select
    End Sub
    ''' <summary>
    ''' Carries every field any shape uses: all four points, the font pieces, the image, the fill
    ''' style, and the radius, angles and rotation.
    ''' </summary>
    Public Class None
        ''' <summary>
        ''' _ShapeType has no initializer, so a new wrapper starts at 0, which is eObjectType.None.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        ''' <summary>
        ''' The explicit = 0 initializers give the same value .NET would give Int16 and Int32 fields
        ''' anyway. The Single fields below start at 0 without one.
        ''' </summary>
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        Dim _LineStartCap As Int32 = 0
        Dim _LineEndCap As Int32 = 0
        Dim _FillStyle As Int16 = 0
        ''' <summary>
        ''' _Text, _FontName, _Font and _Image start as Nothing. Their rows show empty until
        ''' something assigns them.
        ''' </summary>
        Dim _Text As String
        Dim _Font As System.Drawing.Font
        Dim _FontSize As Single
        Dim _FontBold As Boolean
        Dim _FontItalic As Boolean
        Dim _FontName As String
        ''' <summary>
        ''' _Locked is stored as Int16 while its property takes and returns Single. The widening on
        ''' Get is exact, so a stored 2 reads back as 2.0 and shows as 2.
        ''' </summary>
        Dim _Locked As Int16
        ''' <summary>
        ''' Each point is three separate Single fields. The grid groups them by their Category text,
        ''' not by any point type.
        ''' </summary>
        Dim _x1 As Single
        Dim _y1 As Single
        Dim _z1 As Single
        Dim _x2 As Single
        Dim _y2 As Single
        Dim _z2 As Single
        Dim _x3 As Single
        Dim _y3 As Single
        Dim _z3 As Single
        Dim _x4 As Single
        Dim _y4 As Single
        Dim _z4 As Single
        Dim _Image As System.Drawing.Bitmap
        ''' <summary>
        ''' _Radius and the three angle fields keep exactly what they are given, with no
        ''' normalising. A rotation of 370 stays 370, and -90 stays -90.
        ''' </summary>
        Dim _Radius As Single
        Dim _PcAngle As Single
        Dim _PtAngle As Single
        Dim _Rotation As Single
        ''' <summary>
        ''' Browsable(False) keeps this out of the grid. RefreshProperties.All makes the grid
        ''' re-read every property whenever this one changes through its property descriptor.
        ''' </summary>
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(False)> _
        <DefaultValue(GetType(eObjectType), "None")> _
        <System.ComponentModel.Description("Object Type.")> _
        <RefreshProperties(RefreshProperties.All)> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        ''' <summary>
        ''' The grid groups rows by Category. In its default categorized view the groups are sorted
        ''' by name: Appearance, Geometry, Point A, Point B, Point C, Point D.
        ''' </summary>
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Object Layer")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Object Style")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        ''' <summary>
        ''' Position is Int32 while Layer and Style are Int16. The grid's converter rejects a layer
        ''' or style entry outside -32768 to 32767 before the setter runs.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Z Axis Position")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        ''' <summary>
        ''' The caps are plain Int32 rows, so the grid gives a text box rather than a list of named
        ''' cap styles. Any whole number in Int32 range is stored.
        ''' </summary>
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        Public Property LineStartCap() As Int32
            Get
                Return _LineStartCap
            End Get
            Set(ByVal value As Int32)
                _LineStartCap = value
            End Set
        End Property
        <System.ComponentModel.Description("Starting End Point Style")> _
       <System.ComponentModel.Category("Appearance")> _
       <Browsable(True)> _
       <DefaultValue(0)> _
        Public Property LineEndCap() As Int32
            Get
                Return _LineEndCap
            End Get
            Set(ByVal value As Int32)
                _LineEndCap = value
            End Set
        End Property
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Text Font Style")> _
        Public Property Font() As System.Drawing.Font
            Get
                Return _Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                _Font = value
            End Set
        End Property
        ''' <summary>
        ''' The getter hands back the held Bitmap itself, so drawing on the returned object changes
        ''' what this row refers to.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Picture Object Image")> _
        <Browsable(True)> _
        Public Property Image() As System.Drawing.Bitmap
            Get
                Return _Image
            End Get
            Set(ByVal value As System.Drawing.Bitmap)
                _Image = value
            End Set
        End Property
        ''' <summary>
        ''' Text keeps whatever string it is given, Nothing included. The setter sets no length
        ''' limit.
        ''' </summary>
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Text Symbol")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value
            End Set
        End Property
        ''' <summary>
        ''' Stored as Int16 but exposed as String.
        ''' </summary>
        <System.ComponentModel.Description("Figure Fill Style")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property FillStyle() As String
            Get
                ' The Int16 field is handed back as text, so a stored 3 reads as "3". The grid
                ' therefore edits fill style as a free string, not as a number.
                Return _FillStyle
            End Get
            Set(ByVal value As String)
                ' CType from String to Int16 throws InvalidCastException on empty or non-numeric
                ' text and OverflowException outside -32768 to 32767. Fractional text is rounded,
                ' so "2.6" is stored as 3. The grid reports a throwing setter as an invalid
                ' property value and keeps the old value.
                _FillStyle = CType(value, Int16)
            End Set
        End Property
        ''' <summary>
        ''' No setter in this class reads _Locked. A nonzero Locked does not stop the coordinate
        ''' rows from being edited through the grid.
        ''' </summary>
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Prevent Geometry Change")> _
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                ' CShort rounds to the nearest whole number with ties going to the even one: 0.5
                ' stores 0, 1.5 and 2.5 both store 2, and 1.4 stores 1. Anything outside -32768 to
                ' 32767 throws OverflowException, which the grid shows as an invalid value.
                _Locked = CShort(value)
            End Set
        End Property
        ''' <summary>
        ''' The setter stores any Single, including negative values; the upper limit is only stated
        ''' in the description.
        ''' </summary>
        <System.ComponentModel.Category("Geometry")> _
        <DefaultValue(False)> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Circle Radius Distance to +9,999,999")> _
        Public Property Radius() As Single
            Get
                Return _Radius
            End Get
            Set(ByVal value As Single)
                _Radius = value
            End Set
        End Property
        ''' <summary>
        ''' PcAngle and PtAngle appear in the Geometry group beside Radius. Each setter stores any
        ''' Single, including values past 360 or below zero.
        ''' </summary>
        <System.ComponentModel.Description("Circle PC Angle Degrees")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property PcAngle() As Single
            Get
                Return _PcAngle
            End Get
            Set(ByVal value As Single)
                _PcAngle = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Circle PT Angle Degrees")> _
        <System.ComponentModel.Category("Geometry")> _
        <DefaultValue(False)> _
        Public Property PtAngle() As Single
            Get
                Return _PtAngle
            End Get
            Set(ByVal value As Single)
                _PtAngle = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Rotation Angle Degrees")> _
        <DefaultValue(False)> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property Rotation() As Single
            Get
                Return _Rotation
            End Get
            Set(ByVal value As Single)
                _Rotation = value
            End Set
        End Property
        ''' <summary>
        ''' The setter stores any Single; the range is only stated in the description. Single holds
        ''' whole numbers exactly up to 16,777,216, so 9,999,999 is exact. At that size, though, the
        ''' step between values is 1, and 9,999,999.4 is stored as 9,999,999.
        ''' </summary>
        <System.ComponentModel.Category("Point A")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
        ''' <summary>
        ''' Rows inside a group sort by name, so in categorized view Point A lists x1, y1 and z1 in
        ''' that order.
        ''' </summary>
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property y1() As Single
            Get
                Return _y1
            End Get
            Set(ByVal value As Single)
                _y1 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        Public Property z1() As Single
            Get
                Return _z1
            End Get
            Set(ByVal value As Single)
                _z1 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Point B")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property x2() As Single
            Get
                Return _x2
            End Get
            Set(ByVal value As Single)
                _x2 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point B")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property y2() As Single
            Get
                Return _y2
            End Get
            Set(ByVal value As Single)
                _y2 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point B")> _
        Public Property z2() As Single
            Get
                Return _z2
            End Get
            Set(ByVal value As Single)
                _z2 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point C")> _
        <DefaultValue(0)> _
        Public Property x3() As Single
            Get
                Return _x3
            End Get
            Set(ByVal value As Single)
                _x3 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point C")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property y3() As Single
            Get
                Return _y3
            End Get
            Set(ByVal value As Single)
                _y3 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point C")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        Public Property z3() As Single
            Get
                Return _z3
            End Get
            Set(ByVal value As Single)
                _z3 = value
            End Set
        End Property
        ''' <summary>
        ''' Among these classes only None and Picture carry point D. Point D sorts last among the
        ''' groups, after Point C.
        ''' </summary>
        <System.ComponentModel.Category("Point D")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        Public Property x4() As Single
            Get
                Return _x4
            End Get
            Set(ByVal value As Single)
                _x4 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point D")> _
        Public Property y4() As Single
            Get
                Return _y4
            End Get
            Set(ByVal value As Single)
                _y4 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point D")> _
        <Browsable(True)> _
        Public Property z4() As Single
            Get
                Return _z4
            End Get
            Set(ByVal value As Single)
                _z4 = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A line shows layer, style, position, caps, lock and two points.
    ''' </summary>
    Public Class Line
        ''' <summary>
        ''' Line has no fill, text, font, image, radius or angle fields. Its grid has only the
        ''' Appearance, Geometry, Point A and Point B groups.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        Dim _LineStartCap As Int32 = 0
        Dim _LineEndCap As Int32 = 0
        ''' <summary>
        ''' _Locked has no initializer and starts at 0, like the numeric fields set to 0 explicitly
        ''' above.
        ''' </summary>
        Dim _Locked As Int16
        Dim _x1 As Single
        Dim _y1 As Single
        Dim _z1 As Single
        Dim _x2 As Single
        Dim _y2 As Single
        Dim _z2 As Single
        ''' <summary>
        ''' The attributes on each property of every wrapper follow the same pattern, so a row added
        ''' to one class needs its Category, Description and Browsable set to match.
        ''' </summary>
        <Browsable(False)> _
        <DefaultValue(GetType(eObjectType), "None")> _
        <System.ComponentModel.Description("Object Type.")> _
        <RefreshProperties(RefreshProperties.All)> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        ''' <summary>
        ''' Layer is Int16 here too. If the drawing's layer value is a wider number outside -32768
        ''' to 32767, the implicit conversion in InitializePropertiesGrid throws OverflowException
        ''' before the grid is updated.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Layer")> _
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Object Style")> _
        <DefaultValue(0)> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        ''' <summary>
        ''' The Int32 converter refuses text such as "1.5" or "abc" for Position. The grid reports
        ''' the error and the old value stays in place.
        ''' </summary>
        <System.ComponentModel.Description("Object Z Axis Position")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        ''' <summary>
        ''' The Appearance rows sort by name as Layer, LineEndCap, LineStartCap, Position and Style.
        ''' So the end cap row sits above the start cap row, whatever the declaration order.
        ''' </summary>
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        Public Property LineStartCap() As Int32
            Get
                Return _LineStartCap
            End Get
            Set(ByVal value As Int32)
                _LineStartCap = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property LineEndCap() As Int32
            Get
                Return _LineEndCap
            End Get
            Set(ByVal value As Int32)
                _LineEndCap = value
            End Set
        End Property
        ''' <summary>
        ''' Locked is the line's only Geometry row. A number typed into it is rounded to a whole
        ''' Int16, so 0.4 stores 0 and -1.5 stores -2, because ties go to the even number.
        ''' </summary>
        <System.ComponentModel.Description("Prevent Geometry Change")> _
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                _Locked = CShort(value)
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        <DefaultValue(0)> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        Public Property y1() As Single
            Get
                Return _y1
            End Get
            Set(ByVal value As Single)
                _y1 = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        Public Property z1() As Single
            Get
                Return _z1
            End Get
            Set(ByVal value As Single)
                _z1 = value
            End Set
        End Property
        ''' <summary>
        ''' Point B's rows follow the same pattern as point A's. A line shows six coordinate rows in
        ''' all, x1 through z2, split over two groups.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point B")> _
        <Browsable(True)> _
        Public Property x2() As Single
            Get
                Return _x2
            End Get
            Set(ByVal value As Single)
                _x2 = value
            End Set
        End Property
        <DefaultValue(0)> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point B")> _
        Public Property y2() As Single
            Get
                Return _y2
            End Get
            Set(ByVal value As Single)
                _y2 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point B")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property z2() As Single
            Get
                Return _z2
            End Get
            Set(ByVal value As Single)
                _z2 = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A circle adds point C, radius, the two angles and rotation to the line's rows.
    ''' </summary>
    Public Class Circle
        ''' <summary>
        ''' A circle shows nineteen top-level rows in the grid: five under Appearance, five under
        ''' Geometry and nine coordinates across points A to C.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        Dim _LineStartCap As Int32 = 0
        Dim _LineEndCap As Int32 = 0
        Dim _Locked As Int16
        Dim _x1 As Single
        Dim _y1 As Single
        Dim _z1 As Single
        Dim _x2 As Single
        Dim _y2 As Single
        Dim _z2 As Single
        Dim _x3 As Single
        Dim _y3 As Single
        Dim _z3 As Single
        ''' <summary>
        ''' _Radius, _PcAngle and _PtAngle back the Radius and angle rows. They hold any Single
        ''' given to them.
        ''' </summary>
        Dim _Radius As Single
        Dim _PcAngle As Single
        Dim _PtAngle As Single
        <Browsable(False)> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(GetType(eObjectType), "None")> _
        <System.ComponentModel.Description("Object Type.")> _
        <RefreshProperties(RefreshProperties.All)> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        <System.ComponentModel.Description("Object Layer")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <DefaultValue(0)> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Object Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        <System.ComponentModel.Description("Object Z Axis Position")> _
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        Public Property LineStartCap() As Int32
            Get
                Return _LineStartCap
            End Get
            Set(ByVal value As Int32)
                _LineStartCap = value
            End Set
        End Property
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property LineEndCap() As Int32
            Get
                Return _LineEndCap
            End Get
            Set(ByVal value As Int32)
                _LineEndCap = value
            End Set
        End Property
        ''' <summary>
        ''' Within Geometry the rows sort as Locked, PcAngle, PtAngle, Radius and Rotation, so
        ''' Locked comes first.
        ''' </summary>
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Prevent Geometry Change")> _
        Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                _Locked = CShort(value)
            End Set
        End Property
        ''' <summary>
        ''' Radius is not derived from the points. Changing x1 or x3 in the grid leaves Radius as it
        ''' was, and changing Radius moves no point.
        ''' </summary>
        <Browsable(True)> _
        <System.ComponentModel.Category("Geometry")> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Circle Radius Distance to +9,999,999")> _
        Public Property Radius() As Single
            Get
                Return _Radius
            End Get
            Set(ByVal value As Single)
                _Radius = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Circle PC Angle Degrees")> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property PcAngle() As Single
            Get
                Return _PcAngle
            End Get
            Set(ByVal value As Single)
                _PcAngle = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Circle PT Angle Degrees")> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property PtAngle() As Single
            Get
                Return _PtAngle
            End Get
            Set(ByVal value As Single)
                _PtAngle = value
            End Set
        End Property
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Rotation Angle Degrees")> _
        Public Property Rotation() As Single
            Get
                Dim value As Single
                Return value
            End Get
            Set(ByVal value As Single)
                Dim thisvalue As Single = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        <DefaultValue(0)> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        <Browsable(True)> _
        Public Property y1() As Single
            Get
                Return _y1
            End Get
            Set(ByVal value As Single)
                _y1 = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        <Browsable(True)> _
        Public Property z1() As Single
            Get
                Return _z1
            End Get
            Set(ByVal value As Single)
                _z1 = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point B")> _
        Public Property x2() As Single
            Get
                Return _x2
            End Get
            Set(ByVal value As Single)
                _x2 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point B")> _
        Public Property y2() As Single
            Get
                Return _y2
            End Get
            Set(ByVal value As Single)
                _y2 = value
            End Set
        End Property
        <Browsable(True)> _
     <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
     <System.ComponentModel.Category("Point B")> _
     <DefaultValue(0)> _
        Public Property z2() As Single
            Get
                Return _z2
            End Get
            Set(ByVal value As Single)
                _z2 = value
            End Set
        End Property
        ''' <summary>
        ''' Point C's rows are filled from the drawing's x3, y3 and z3. As with the other points,
        ''' the range in the description is not checked.
        ''' </summary>
        <System.ComponentModel.Category("Point C")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        Public Property x3() As Single
            Get
                Return _x3
            End Get
            Set(ByVal value As Single)
                _x3 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Point C")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        Public Property y3() As Single
            Get
                Return _y3
            End Get
            Set(ByVal value As Single)
                _y3 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point C")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        Public Property z3() As Single
            Get
                Return _z3
            End Get
            Set(ByVal value As Single)
                _z3 = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A spiral has the same rows as a circle.
    ''' </summary>
    Public Class Spiral
        ''' <summary>
        ''' A spiral shows the same nineteen top-level rows as a circle. It is still a separate
        ''' class, so code can tell the two apart by type.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        Dim _LineStartCap As Int32 = 0
        Dim _LineEndCap As Int32 = 0
        Dim _FillStyle As Int16 = 0
        Dim _Locked As Int16
        Dim _x1 As Single
        Dim _y1 As Single
        Dim _z1 As Single
        Dim _x2 As Single
        Dim _y2 As Single
        Dim _z2 As Single
        Dim _x3 As Single
        Dim _y3 As Single
        Dim _z3 As Single
        ''' <summary>
        ''' _Radius backs the Radius row and takes the drawing's radius unchanged.
        ''' </summary>
        Dim _Radius As Single
        <DefaultValue(GetType(eObjectType), "None")> _
        <System.ComponentModel.Category("Appearance")> _
        <RefreshProperties(RefreshProperties.All)> _
        <System.ComponentModel.Description("Object Type.")> _
        <Browsable(False)> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Object Layer")> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <System.ComponentModel.Description("Object Style")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        <System.ComponentModel.Description("Object Z Axis Position")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property LineStartCap() As Int32
            Get
                Return _LineStartCap
            End Get
            Set(ByVal value As Int32)
                _LineStartCap = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property LineEndCap() As Int32
            Get
                Return _LineEndCap
            End Get
            Set(ByVal value As Int32)
                _LineEndCap = value
            End Set
        End Property
        ''' <summary>
        ''' Locked accepts any Single from the grid but keeps a rounded Int16. 7.5 stores 8, and 8.5
        ''' also stores 8, because ties go to the even number.
        ''' </summary>
        <System.ComponentModel.Category("Geometry")> _
        <System.ComponentModel.Description("Prevent Geometry Change")> _
        <DefaultValue(False)> _
        <Browsable(True)> _
         Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                _Locked = CShort(value)
            End Set
        End Property
        ''' <summary>
        ''' Radius is stored as entered, with no check against the three points. A value of 0 or
        ''' below is kept as it is.
        ''' </summary>
        <System.ComponentModel.Description("Circle Radius Distance to +9,999,999")> _
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        Public Property Radius() As Single
            Get
                Return _Radius
            End Get
            Set(ByVal value As Single)
                _Radius = value
            End Set
        End Property
        <System.ComponentModel.Category("Geometry")> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Circle PC Angle Degrees")> _
        <Browsable(True)> _
        Public Property PcAngle() As Single
            Get
                Dim thisPcAngle As Single
                ' Tag for the Text case only: the text goes through the lr property.
                Return thisPcAngle
            End Get
            Set(ByVal value As Single)
                Dim thisPcAngle As Single = value
            End Set
        End Property
        <System.ComponentModel.Description("Circle PT Angle Degrees")> _
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        Public Property PtAngle() As Single
            Get
                Dim thisPtAngle As Single
                Return thisPtAngle
            End Get
            Set(ByVal value As Single)
                Dim thisPtAngle As Single = value
            End Set
        End Property
        <System.ComponentModel.Description("Rotation Angle Degrees")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property Rotation() As Single
            Get
                Dim thisRotation As Single
                Return thisRotation
            End Get
            Set(ByVal value As Single)
                Dim thisRotation As Single = value
            End Set
        End Property
        ''' <summary>
        ''' Point A's rows for a spiral come from the drawing's x1, y1 and z1, copied in the same
        ''' way as for a circle.
        ''' </summary>
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property y1() As Single
            Get
                Return _y1
            End Get
            Set(ByVal value As Single)
                _y1 = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        Public Property z1() As Single
            Get
                Return _z1
            End Get
            Set(ByVal value As Single)
                _z1 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point B")> _
        <DefaultValue(0)> _
        Public Property x2() As Single
            Get
                Return _x2
            End Get
            Set(ByVal value As Single)
                _x2 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point B")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        Public Property y2() As Single
            Get
                Return _y2
            End Get
            Set(ByVal value As Single)
                _y2 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Point B")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property z2() As Single
            Get
                Return _z2
            End Get
            Set(ByVal value As Single)
                _z2 = value
            End Set
        End Property
        ''' <summary>
        ''' Point C is the spiral's last coordinate group, so it is the bottom group in categorized
        ''' view.
        ''' </summary>
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point C")> _
        Public Property x3() As Single
            Get
                Return _x3
            End Get
            Set(ByVal value As Single)
                _x3 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Point C")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property y3() As Single
            Get
                Return _y3
            End Get
            Set(ByVal value As Single)
                _y3 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Point C")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property z3() As Single
            Get
                Return _z3
            End Get
            Set(ByVal value As Single)
                _z3 = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A symbol shows one point plus fill style, radius and rotation.
    ''' </summary>
    Public Class Symbol
        ''' <summary>
        ''' A symbol's grid has twelve top-level rows: six under Appearance, three under Geometry,
        ''' and x1, y1 and z1 under Point A.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        Dim _LineStartCap As Int32 = 0
        Dim _LineEndCap As Int32 = 0
        ''' <summary>
        ''' _FillStyle is Int16 behind a String property, so the field itself never holds text. Only
        ''' the property converts in each direction.
        ''' </summary>
        Dim _FillStyle As Int16 = 0
        Dim _FontName As String
        Dim _Locked As Int16
        Dim _x1 As Single
        Dim _y1 As Single
        Dim _z1 As Single
        ''' <summary>
        ''' _Radius and _Rotation back the two Geometry rows besides Locked. Both keep any Single
        ''' given to them.
        ''' </summary>
        Dim _Radius As Single
        Dim _Rotation As Single
        <DefaultValue(GetType(eObjectType), "None")> _
        <System.ComponentModel.Category("Appearance")> _
        <RefreshProperties(RefreshProperties.All)> _
        <System.ComponentModel.Description("Object Type.")> _
        <Browsable(False)> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Layer")> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Style")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Z Axis Position")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property LineStartCap() As Int32
            Get
                Return _LineStartCap
            End Get
            Set(ByVal value As Int32)
                _LineStartCap = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property LineEndCap() As Int32
            Get
                Return _LineEndCap
            End Get
            Set(ByVal value As Int32)
                _LineEndCap = value
            End Set
        End Property
        ''' <summary>
        ''' In the Appearance group FillStyle sorts first by name, ahead of Layer and the caps. Text
        ''' such as "12.5" goes through a Double and rounds to the even tie, so 12 is stored.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Figure Fill Style")> _
        Public Property FillStyle() As String
            Get
                Return _FillStyle
            End Get
            Set(ByVal value As String)
                ' Same String-over-Int16 conversion as the other FillStyle properties: bad or
                ' out-of-range text throws in the setter.
                _FillStyle = CType(value, Int16)
            End Set
        End Property
        ''' <summary>
        ''' Locked keeps a whole Int16 here too, so a grid entry of 1.2 stores 1 and reads back as
        ''' 1.
        ''' </summary>
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Prevent Geometry Change")> _
        Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                _Locked = CShort(value)
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Circle Radius Distance to +9,999,999")> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property Radius() As Single
            Get
                Return _Radius
            End Get
            Set(ByVal value As Single)
                _Radius = value
            End Set
        End Property
        ''' <summary>
        ''' Rotation is stored unchanged, so 450 stays 450 rather than becoming 90.
        ''' </summary>
        <Browsable(True)> _
        <System.ComponentModel.Category("Geometry")> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Rotation Angle Degrees")> _
        Public Property Rotation() As Single
            Get
                Return _Rotation
            End Get
            Set(ByVal value As Single)
                _Rotation = value
            End Set
        End Property
        ''' <summary>
        ''' Point A is the symbol's only point, so its grid ends with a single coordinate group of
        ''' three rows.
        ''' </summary>
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        Public Property y1() As Single
            Get
                Return _y1
            End Get
            Set(ByVal value As Single)
                _y1 = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property z1() As Single
            Get
                Return _z1
            End Get
            Set(ByVal value As Single)
                _z1 = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A text object shows one point, its text, font and rotation, with no caps or fill.
    ''' </summary>
    Public Class Text
        ''' <summary>
        ''' A text object's grid has ten top-level rows: five under Appearance, Locked and Rotation
        ''' under Geometry, and three under Point A.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        ''' <summary>
        ''' _Text is the field behind the lr property. It starts as Nothing.
        ''' </summary>
        Dim _Text As String
        ''' <summary>
        ''' _Font holds the Font built in InitializePropertiesGrid or chosen in the grid. It is
        ''' Nothing when neither has happened.
        ''' </summary>
        Dim _Font As System.Drawing.Font
        Dim _FontSize As Single
        Dim _FontBold As Boolean
        Dim _FontItalic As Boolean
        Dim _FontName As String
        Dim _Locked As Int16
        Dim _x1 As Single
        Dim _y1 As Single
        Dim _z1 As Single
        Dim _Rotation As Single
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(False)> _
        <DefaultValue(GetType(eObjectType), "None")> _
        <System.ComponentModel.Description("Object Type.")> _
        <RefreshProperties(RefreshProperties.All)> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        ''' <summary>
        ''' Layer takes the drawing's layer unchanged. A grid entry outside the Int16 range, such as
        ''' -40000, is refused before the setter runs.
        ''' </summary>
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Layer")> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Style")> _
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        ''' <summary>
        ''' Position is Int32, so it takes much larger values than Layer or Style, up to
        ''' 2,147,483,647.
        ''' </summary>
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Z Axis Position")> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        ''' <summary>
        ''' The grid shows Font as an expandable row with name, size and style sub-properties.
        ''' </summary>
        <System.ComponentModel.Description("Text Font Style")> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        Public Property Font() As System.Drawing.Font
            Get
                Return _Font
            End Get
            Set(ByVal value As System.Drawing.Font)
                _Font = value
            End Set
        End Property
        ''' <summary>
        ''' Without a DisplayName attribute the grid labels this row lr, and it holds the object's
        ''' text.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Text Symbol")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        Public Property lr() As String
            Get
                ' The getter returns _Text as stored. Nothing comes back as Nothing, and the grid
                ' shows that as an empty row.
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value
            End Set
        End Property
        ''' <summary>
        ''' Locked and Rotation are the Text wrapper's only Geometry rows. Locked rounds to a whole
        ''' Int16 on every set.
        ''' </summary>
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Prevent Geometry Change")> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                _Locked = CShort(value)
            End Set
        End Property
        ''' <summary>
        ''' Rotation keeps any Single. A negative angle such as -30 is not turned into 330.
        ''' </summary>
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Category("Geometry")> _
        <System.ComponentModel.Description("Rotation Angle Degrees")> _
        Public Property Rotation() As Single
            Get
                Return _Rotation
            End Get
            Set(ByVal value As Single)
                _Rotation = value
            End Set
        End Property
        ''' <summary>
        ''' Point A is the only point a text object has, filled from the drawing's x1, y1 and z1.
        ''' </summary>
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point A")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property y1() As Single
            Get
                Return _y1
            End Get
            Set(ByVal value As Single)
                _y1 = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point A")> _
        Public Property z1() As Single
            Get
                Return _z1
            End Get
            Set(ByVal value As Single)
                _z1 = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A figure shows caps, fill, text, separate font fields, image, radius and rotation.
    ''' </summary>
    Public Class Figure
        ''' <summary>
        ''' A figure's grid has fourteen top-level rows: ten under Appearance, Locked, Radius and
        ''' Rotation under Geometry, and x1 alone under Point A.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        Dim _LineStartCap As Int32 = 0
        Dim _LineEndCap As Int32 = 0
        ''' <summary>
        ''' _FillStyle starts at 0, so FillStyle reads "0" until a value is assigned.
        ''' </summary>
        Dim _FillStyle As Int16 = 0
        Dim _Text As String
        Dim _Font As System.Drawing.Font
        ''' <summary>
        ''' _FontSize, _FontBold, _FontItalic and _FontName each back their own row. Nothing in this
        ''' class combines them into a Font.
        ''' </summary>
        Dim _FontSize As Single
        Dim _FontBold As Boolean
        Dim _FontItalic As Boolean
        Dim _FontName As String
        Dim _Locked As Int16
        ''' <summary>
        ''' _x1 is the only coordinate field, matching the single x1 row.
        ''' </summary>
        Dim _x1 As Single
        Dim _Image As System.Drawing.Bitmap
        Dim _Radius As Single
        Dim _PcAngle As Single
        Dim _PtAngle As Single
        Dim _Rotation As Single
        <DefaultValue(GetType(eObjectType), "None")> _
        <System.ComponentModel.Category("Appearance")> _
        <RefreshProperties(RefreshProperties.All)> _
        <System.ComponentModel.Description("Object Type.")> _
        <Browsable(False)> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        ''' <summary>
        ''' Browsable(False) hides a figure's layer, and the style below it too, from the grid. Both
        ''' are still copied in from the drawing object.
        ''' </summary>
        <System.ComponentModel.Description("Object Layer")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(False)> _
        <DefaultValue(0)> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <Browsable(False)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        ''' <summary>
        ''' With Layer and Style hidden, the visible Appearance rows sort as FillStyle, FontBold,
        ''' FontItalic, FontName, FontSize, Image, LineEndCap, LineStartCap, Position and Text.
        ''' </summary>
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Object Z Axis Position")> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        ''' <summary>
        ''' The cap rows take any Int32. The grid refuses text that is not a whole number, and the
        ''' old value stays in place.
        ''' </summary>
        <DefaultValue(0)> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property LineStartCap() As Int32
            Get
                Return _LineStartCap
            End Get
            Set(ByVal value As Int32)
                _LineStartCap = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property LineEndCap() As Int32
            Get
                Return _LineEndCap
            End Get
            Set(ByVal value As Int32)
                _LineEndCap = value
            End Set
        End Property
        ''' <summary>
        ''' Image is filled from the drawing's bitmap. When the drawing has none, it stays Nothing
        ''' and the row shows empty.
        ''' </summary>
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Picture Object Image")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Image() As System.Drawing.Bitmap
            Get
                Return _Image
            End Get
            Set(ByVal value As System.Drawing.Bitmap)
                _Image = value
            End Set
        End Property
        ''' <summary>
        ''' Text keeps the string exactly as given, Nothing included. The setter does no trimming or
        ''' checking.
        ''' </summary>
        <System.ComponentModel.Description("Text Symbol")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value
            End Set
        End Property
        ''' <summary>
        ''' Same String-over-Int16 conversion as the other FillStyle properties: bad or out-of-range
        ''' text throws in the setter.
        ''' </summary>
        <System.ComponentModel.Description("Figure Fill Style")> _
         <System.ComponentModel.Category("Appearance")> _
          <Browsable(True)> _
         <DefaultValue(0)> _
        Public Property FillStyle() As String
            Get
                Return _FillStyle
            End Get
            Set(ByVal value As String)
                _FillStyle = CType(value, Int16)
            End Set
        End Property
        ''' <summary>
        ''' FontSize, FontBold, FontItalic and FontName appear as separate rows here rather than as
        ''' one Font object.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Text Font Size")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        Public Property FontSize() As Single
            Get
                ' The getter returns the stored size. It is 0 when the font guards in
                ' InitializePropertiesGrid failed and the grid has not set it since.
                Return _FontSize
            End Get
            Set(ByVal value As Single)
                ' The setter takes any Single, so a size of 0 or a negative size entered in the
                ' grid is stored. No Font is built from it in this class.
                _FontSize = value
            End Set
        End Property
        ''' <summary>
        ''' FontBold and FontItalic are Boolean rows, which the grid edits with a True and False
        ''' drop-down.
        ''' </summary>
        <System.ComponentModel.Description("Text Font Size")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property FontBold() As Boolean
            Get
                Return _FontBold
            End Get
            Set(ByVal value As Boolean)
                _FontBold = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Description("Text Font Size")> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        Public Property FontItalic() As Boolean
            Get
                Return _FontItalic
            End Get
            Set(ByVal value As Boolean)
                _FontItalic = value
            End Set
        End Property
        ''' <summary>
        ''' FontName is free text. The setter does not check that a font of that name exists.
        ''' </summary>
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Text Font Name")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property FontName() As String
            Get
                Return _FontName
            End Get
            Set(ByVal value As String)
                _FontName = value
            End Set
        End Property
        ''' <summary>
        ''' Locked rounds on set in the same way as in the other wrappers, so 5.5 stores 6 and 6.5
        ''' stores 6.
        ''' </summary>
        <System.ComponentModel.Category("Geometry")> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Prevent Geometry Change")> _
        <Browsable(True)> _
        Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                _Locked = CShort(value)
            End Set
        End Property
        ''' <summary>
        ''' Radius keeps any Single. A figure has no angle rows, so Radius and Rotation are its only
        ''' numeric Geometry values besides Locked.
        ''' </summary>
        <System.ComponentModel.Description("Circle Radius Distance to +9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property Radius() As Single
            Get
                Return _Radius
            End Get
            Set(ByVal value As Single)
                _Radius = value
            End Set
        End Property
        ''' <summary>
        ''' Rotation is copied from the drawing and kept unchanged, so 720 stays 720.
        ''' </summary>
        <System.ComponentModel.Description("Rotation Angle Degrees")> _
        <DefaultValue(False)> _
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        Public Property Rotation() As Single
            Get
                Return _Rotation
            End Get
            Set(ByVal value As Single)
                _Rotation = value
            End Set
        End Property
        ''' <summary>
        ''' Figure carries only x1 from point A, so its Point A group shows a single row.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A dimension shows three points, text, font size, fill, radius and the two angles.
    ''' </summary>
    Public Class Dimension
        ''' <summary>
        ''' A dimension's grid has twenty-one top-level rows: eight under Appearance, four under
        ''' Geometry and nine coordinates across points A to C.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        Dim _LineStartCap As Int32 = 0
        Dim _LineEndCap As Int32 = 0
        Dim _FillStyle As Int16 = 0
        Dim _Text As String
        ''' <summary>
        ''' _FontSize stays 0 unless the font guards in InitializePropertiesGrid pass or the grid
        ''' sets it.
        ''' </summary>
        Dim _FontSize As Single
        Dim _Locked As Int16
        Dim _x1 As Single
        Dim _y1 As Single
        Dim _z1 As Single
        Dim _x2 As Single
        Dim _y2 As Single
        Dim _z2 As Single
        Dim _x3 As Single
        Dim _y3 As Single
        Dim _z3 As Single
        Dim _Radius As Single
        Dim _PcAngle As Single
        Dim _PtAngle As Single
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(False)> _
        <DefaultValue(GetType(eObjectType), "None")> _
        <System.ComponentModel.Description("Object Type.")> _
        <RefreshProperties(RefreshProperties.All)> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        ''' <summary>
        ''' Layer and Style are visible for a dimension, unlike for a figure, so both appear in its
        ''' Appearance group.
        ''' </summary>
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Object Layer")> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <DefaultValue(0)> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Object Style")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Object Z Axis Position")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        ''' <summary>
        ''' The Appearance rows sort as FillStyle, FontSize, Layer, LineEndCap, LineStartCap,
        ''' Position, Style and Text.
        ''' </summary>
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Starting End Point Style")> _
        <Browsable(True)> _
        Public Property LineStartCap() As Int32
            Get
                Return _LineStartCap
            End Get
            Set(ByVal value As Int32)
                _LineStartCap = value
            End Set
        End Property
        <System.ComponentModel.Description("Starting End Point Style")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property LineEndCap() As Int32
            Get
                Return _LineEndCap
            End Get
            Set(ByVal value As Int32)
                _LineEndCap = value
            End Set
        End Property
        ''' <summary>
        ''' FontSize is a bare Single row, and 0 or a negative value is stored without complaint. No
        ''' font name or style sits beside it in this class.
        ''' </summary>
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Text Font Size")> _
        <System.ComponentModel.Category("Appearance")> _
        Public Property FontSize() As Single
            Get
                Return _FontSize
            End Get
            Set(ByVal value As Single)
                _FontSize = value
            End Set
        End Property
        ''' <summary>
        ''' Text holds the dimension's label as given, Nothing included.
        ''' </summary>
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Text Symbol")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal value As String)
                _Text = value
            End Set
        End Property
        <System.ComponentModel.Category("Appearance")> _
         <Browsable(True)> _
        <DefaultValue(0)> _
         <System.ComponentModel.Description("Figure Fill Style")> _
        Public Property FillStyle() As String
            Get
                Return _FillStyle
            End Get
            Set(ByVal value As String)
                ' Same String-over-Int16 conversion as the other FillStyle properties: bad or
                ' out-of-range text throws in the setter.
                _FillStyle = CType(value, Int16)
            End Set
        End Property
        ''' <summary>
        ''' Locked is stored as a rounded Int16. An entry of 40000 throws OverflowException in
        ''' CShort, and the grid reports it as an invalid value.
        ''' </summary>
        <DefaultValue(False)> _
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
          <System.ComponentModel.Description("Prevent Geometry Change")> _
        Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                _Locked = CShort(value)
            End Set
        End Property
        ''' <summary>
        ''' Radius is independent of the three points. Editing either one leaves the other
        ''' unchanged.
        ''' </summary>
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Circle Radius Distance to +9,999,999")> _
        <DefaultValue(False)> _
        Public Property Radius() As Single
            Get
                Return _Radius
            End Get
            Set(ByVal value As Single)
                _Radius = value
            End Set
        End Property
        ''' <summary>
        ''' PcAngle and PtAngle are filled from the drawing's betapc and betapt, with no conversion
        ''' on the way in or when edited.
        ''' </summary>
        <DefaultValue(False)> _
        <System.ComponentModel.Category("Geometry")> _
        <System.ComponentModel.Description("Circle PC Angle Degrees")> _
        <Browsable(True)> _
        Public Property PcAngle() As Single
            Get
                Return _PcAngle
            End Get
            Set(ByVal value As Single)
                _PcAngle = value
            End Set
        End Property
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Circle PT Angle Degrees")> _
        <DefaultValue(False)> _
        Public Property PtAngle() As Single
            Get
                Return _PtAngle
            End Get
            Set(ByVal value As Single)
                _PtAngle = value
            End Set
        End Property
        ''' <summary>
        ''' Point A for a dimension comes from the drawing's x1, y1 and z1, the same fields every
        ''' other branch reads.
        ''' </summary>
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point A")> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Point A")> _
       <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        Public Property y1() As Single
            Get
                Return _y1
            End Get
            Set(ByVal value As Single)
                _y1 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
    <System.ComponentModel.Category("Point A")> _
    <DefaultValue(0)> _
    <Browsable(True)> _
        Public Property z1() As Single
            Get
                Return _z1
            End Get
            Set(ByVal value As Single)
                _z1 = value
            End Set
        End Property
        ''' <summary>
        ''' Point B's rows are set after the font block in InitializePropertiesGrid, so they are
        ''' filled even when FontSize is skipped.
        ''' </summary>
        <DefaultValue(0)> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point B")> _
        Public Property x2() As Single
            Get
                Return _x2
            End Get
            Set(ByVal value As Single)
                _x2 = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point B")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        Public Property y2() As Single
            Get
                Return _y2
            End Get
            Set(ByVal value As Single)
                _y2 = value
            End Set
        End Property
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point B")> _
        <Browsable(True)> _
        Public Property z2() As Single
            Get
                Return _z2
            End Get
            Set(ByVal value As Single)
                _z2 = value
            End Set
        End Property
        ''' <summary>
        ''' Point C is the dimension's last group, and it is filled from x3, y3 and z3.
        ''' </summary>
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point C")> _
        <Browsable(True)> _
        Public Property x3() As Single
            Get
                Return _x3
            End Get
            Set(ByVal value As Single)
                _x3 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point C")> _
        <DefaultValue(0)> _
         <Browsable(True)> _
          <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property y3() As Single
            Get
                Return _y3
            End Get
            Set(ByVal value As Single)
                _y3 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
       <System.ComponentModel.Category("Point C")> _
       <DefaultValue(0)> _
       <Browsable(True)> _
        Public Property z3() As Single
            Get
                Return _z3
            End Get
            Set(ByVal value As Single)
                _z3 = value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' A picture shows four points, A to D, along with its image, radius and the two angles.
    ''' </summary>
    Public Class Picture
        ''' <summary>
        ''' A picture's grid has no cap, fill, text or font rows. Its Appearance group holds Image,
        ''' Layer, Position and Style, in that order.
        ''' </summary>
        Dim _ShapeType As Shapes.eObjectType
        Dim _Layer As Int16 = 0
        Dim _Style As Int16 = 0
        Dim _Position As Int32 = 0
        Dim _FontBold As Boolean
        Dim _FontItalic As Boolean
        ''' <summary>
        ''' _Locked is an Int16 behind a Single property, like the other wrappers, so it is rounded
        ''' on every set.
        ''' </summary>
        Dim _Locked As Int16
        Dim _x1 As Single
        Dim _y1 As Single
        Dim _z1 As Single
        Dim _x2 As Single
        Dim _y2 As Single
        Dim _z2 As Single
        Dim _x3 As Single
        Dim _y3 As Single
        Dim _z3 As Single
        ''' <summary>
        ''' _x4, _y4 and _z4 back the Point D group. Among the branches in InitializePropertiesGrid,
        ''' only Picture fills it.
        ''' </summary>
        Dim _x4 As Single
        Dim _y4 As Single
        Dim _z4 As Single
        ''' <summary>
        ''' _Image starts as Nothing and takes whatever Bitmap reference the drawing supplies.
        ''' </summary>
        Dim _Image As System.Drawing.Bitmap
        Dim _Radius As Single
        Dim _PcAngle As Single
        Dim _PtAngle As Single
        ''' <summary>
        ''' Hidden from the grid like every ShapeType, and it re-reads all rows when changed through
        ''' its descriptor.
        ''' </summary>
        <RefreshProperties(RefreshProperties.All)> _
        <System.ComponentModel.Description("Object Type.")> _
        <System.ComponentModel.Category("Appearance")> _
        <Browsable(False)> _
        <DefaultValue(GetType(eObjectType), "None")> _
        Public Property ShapeType() As Shapes.eObjectType
            Get
                Return _ShapeType
            End Get
            Set(ByVal value As Shapes.eObjectType)
                _ShapeType = value
            End Set
        End Property
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
         <Browsable(True)> _
        <System.ComponentModel.Description("Object Layer")> _
        Public Property Layer() As Int16
            Get
                Return _Layer
            End Get
            Set(ByVal value As Int16)
                _Layer = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Appearance")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Object Style")> _
        Public Property Style() As Int16
            Get
                Return _Style
            End Get
            Set(ByVal value As Int16)
                _Style = value
            End Set
        End Property
        <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.Description("Object Z Axis Position")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        Public Property Position() As Int32
            Get
                Return _Position
            End Get
            Set(ByVal value As Int32)
                _Position = value
            End Set
        End Property
        ''' <summary>
        ''' The Image row refers to the Bitmap the drawing holds until the grid replaces it with
        ''' another.
        ''' </summary>
        <DefaultValue(0)> _
       <System.ComponentModel.Category("Appearance")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Picture Object Image")> _
        Public Property Image() As System.Drawing.Bitmap
            Get
                Return _Image
            End Get
            Set(ByVal value As System.Drawing.Bitmap)
                _Image = value
            End Set
        End Property
        ''' <summary>
        ''' Locked heads the Geometry group, followed by PcAngle, PtAngle and Radius. A picture has
        ''' no Rotation row.
        ''' </summary>
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Prevent Geometry Change")> _
        <System.ComponentModel.Category("Geometry")> _
        <Browsable(True)> _
        Public Property Locked() As Single
            Get
                Return _Locked
            End Get
            Set(ByVal value As Single)
                _Locked = CShort(value)
            End Set
        End Property
        ''' <summary>
        ''' Radius is copied from the drawing and kept as given. Nothing here relates it to the four
        ''' corner coordinates.
        ''' </summary>
        <System.ComponentModel.Category("Geometry")> _
        <System.ComponentModel.Description("Circle Radius Distance to +9,999,999")> _
        <DefaultValue(False)> _
        <Browsable(True)> _
        Public Property Radius() As Single
            Get
                Return _Radius
            End Get
            Set(ByVal value As Single)
                _Radius = value
            End Set
        End Property
        ''' <summary>
        ''' PcAngle keeps any Single, so an entry of 400 is stored as 400.
        ''' </summary>
        <DefaultValue(False)> _
        <Browsable(True)> _
        <System.ComponentModel.Category("Geometry")> _
        <System.ComponentModel.Description("Circle PC Angle Degrees")> _
        Public Property PcAngle() As Single
            Get
                Return _PcAngle
            End Get
            Set(ByVal value As Single)
                _PcAngle = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(False)> _
        <System.ComponentModel.Description("Circle PT Angle Degrees")> _
        <System.ComponentModel.Category("Geometry")> _
        Public Property PtAngle() As Single
            Get
                Return _PtAngle
            End Get
            Set(ByVal value As Single)
                _PtAngle = value
            End Set
        End Property
        ''' <summary>
        ''' Point A's rows take the drawing's x1, y1 and z1. Like every coordinate setter, this one
        ''' accepts values beyond the range in the description.
        ''' </summary>
        <System.ComponentModel.Category("Point A")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        Public Property x1() As Single
            Get
                Return _x1
            End Get
            Set(ByVal value As Single)
                _x1 = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
         <System.ComponentModel.Category("Point A")> _
       <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property y1() As Single
            Get
                Return _y1
            End Get
            Set(ByVal value As Single)
                _y1 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point A")> _
        <DefaultValue(0)> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property z1() As Single
            Get
                Return _z1
            End Get
            Set(ByVal value As Single)
                _z1 = value
            End Set
        End Property
        ''' <summary>
        ''' Point B is filled from x2, y2 and z2 and edited independently of the other points.
        ''' </summary>
        <System.ComponentModel.Category("Point B")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property x2() As Single
            Get
                Return _x2
            End Get
            Set(ByVal value As Single)
                _x2 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point B")> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property y2() As Single
            Get
                Return _y2
            End Get
            Set(ByVal value As Single)
                _y2 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point B")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property z2() As Single
            Get
                Return _z2
            End Get
            Set(ByVal value As Single)
                _z2 = value
            End Set
        End Property
        ''' <summary>
        ''' Point C comes from x3, y3 and z3. Changing it moves none of the other points.
        ''' </summary>
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point C")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        Public Property x3() As Single
            Get
                Return _x3
            End Get
            Set(ByVal value As Single)
                _x3 = value
            End Set
        End Property
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Category("Point C")> _
        Public Property y3() As Single
            Get
                Return _y3
            End Get
            Set(ByVal value As Single)
                _y3 = value
            End Set
        End Property
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Category("Point C")> _
        Public Property z3() As Single
            Get
                Return _z3
            End Get
            Set(ByVal value As Single)
                _z3 = value
            End Set
        End Property
        ''' <summary>
        ''' Point D sorts after Point C, so its x4, y4 and z4 rows come last in categorized view.
        ''' </summary>
        <System.ComponentModel.Category("Point D")> _
        <Browsable(True)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <DefaultValue(0)> _
        Public Property x4() As Single
            Get
                Return _x4
            End Get
            Set(ByVal value As Single)
                _x4 = value
            End Set
        End Property
        <System.ComponentModel.Category("Point D")> _
        <Browsable(True)> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property y4() As Single
            Get
                Return _y4
            End Get
            Set(ByVal value As Single)
                _y4 = value
            End Set
        End Property
        <Browsable(True)> _
        <System.ComponentModel.Category("Point D")> _
        <DefaultValue(0)> _
        <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        Public Property z4() As Single
            Get
                Return _z4
            End Get
            Set(ByVal value As Single)
                _z4 = value
            End Set
        End Property
    End Class
End Class
