''' <summary>
''' One drawn element with every field any element kind can use. Fields that do not apply to a kind
''' still exist and hold whatever the caller passed. The public properties feed a property grid,
''' while GetProperties and GetValues give the same data as two parallel string lists.
''' </summary>
Public Class CRObject
    ''' <summary>
    ''' Kind code for the element. GetProperties turns codes 1 to 8 into a display name for row 0,
    ''' but GetValues writes the raw number there, so for a circle row 0 is labelled "Circle" and
    ''' holds the value "2".
    ''' </summary>
    Private _ObjectType As Short
    Private _Style As Short
    ''' <summary>
    ''' Both list methods put layer at row 1 and style at row 2. That is the reverse of the field
    ''' order and of the constructor, which takes Style before layer, so the constructor cannot be
    ''' used as a guide to list positions.
    ''' </summary>
    Private _layer As Short
    ''' <summary>
    ''' The "" initializer runs before the constructor body, which then overwrites the field with
    ''' the text argument. The Nothing check in the constructor is what keeps it non-Nothing, not
    ''' this initializer.
    ''' </summary>
    Private _text As String = ""
    Private _bx1 As Single
    Private _bx2 As Single
    Private _by1 As Single
    Private _by2 As Single
    Private _bz1 As Single
    Private _bz2 As Single
    Private _Locked As Short
    ''' <summary>
    ''' Kept as a plain Integer with no conversion. GetValues prints it as a signed decimal, so a
    ''' value with the top bit set comes out negative, for example "-16777216".
    ''' </summary>
    Private _color As Integer
    Private _FillStyle As Short
    ''' <summary>
    ''' There are twelve Singles for four points, grouped x, y, z per point. Every kind stores all
    ''' four points; nothing in this class picks which ones a kind uses.
    ''' </summary>
    Private _x1 As Single
    Private _y1 As Single
    Private _z1 As Single
    Private _x2 As Single
    Private _y2 As Single
    Private _z2 As Single
    Private _x3 As Single
    Private _y3 As Single
    Private _z3 As Single
    Private _x4 As Single
    Private _y4 As Single
    Private _z4 As Single
    ''' <summary>
    ''' Radius and the two angle fields take any Single. This class applies no unit conversion and
    ''' no range, so the degrees named in the property descriptions are not enforced.
    ''' </summary>
    Private _radius As Single
    Private _betapc As Single
    Private _betapt As Single
    ''' <summary>
    ''' The font is kept as four separate fields: size, bold, italic and name. Nothing in this class
    ''' combines them into a System.Drawing.Font.
    ''' </summary>
    Private _FontSize As Single
    Private _FontBold As Boolean = False
    Private _FontItalic As Boolean = False
    Private _FontName As String
    Private _Rotation As Single
    ''' <summary>
    ''' Both cap styles are Integer codes written verbatim. They sit at rows 4 and 5 of both lists,
    ''' directly after Locked.
    ''' </summary>
    Private _LineStartCap As Integer
    Private _LineEndCap As Integer
    ''' <summary>
    ''' This value is stored apart from the z coordinates, so changing z1 to z4 or bz1 and bz2 never
    ''' changes it, and the reverse is also true.
    ''' </summary>
    Private _Position As Integer
    Private _bmp As System.Drawing.Bitmap
    ''' <summary>
    ''' Of the five reserved fields, only Reserved6 has a public property. Reserved2, Reserved3,
    ''' Reserved7 and Reserved8 can be set only through the constructor and read back only as
    ''' strings from GetValues.
    ''' </summary>
    Private _Reserved2 As Single
    Private _Reserved3 As String
    Private _Reserved6 As Integer
    Private _Reserved7 As Single
    Private _Reserved8 As String

    ''' <summary>
    ''' Bounds parameters run bx1, bx2, by1, by2, bz1, bz2. That differs from the x, y, z grouping
    ''' of the four points and from the bx1, by1, bz1 order in GetProperties, so callers passing
    ''' arguments by position must follow this order.
    ''' </summary>
    Public Sub New(ByVal ObjectType As Short, ByVal Style As Short, ByVal layer As Short, ByVal text As String, ByVal bx1 As Single, ByVal bx2 As Single, ByVal by1 As Single, ByVal by2 As Single, ByVal bz1 As Single, ByVal bz2 As Single, ByVal Locked As Short, ByVal color As Integer, ByVal FillStyle As Short, ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single, ByVal x3 As Single, ByVal y3 As Single, ByVal z3 As Single, ByVal x4 As Single, ByVal y4 As Single, ByVal z4 As Single, ByVal radius As Single, ByVal betapc As Single, ByVal betapt As Single, ByVal FontSize As Single, ByVal FontBold As Boolean, ByVal FontItalic As Boolean, ByVal FontName As String, ByVal Rotation As Single, ByVal LineStartCap As Integer, ByVal LineEndCap As Integer, ByVal Position As Integer, ByVal bmp As System.Drawing.Bitmap, ByVal Reserved2 As Single, ByVal Reserved3 As String, ByVal Reserved6 As Integer, ByVal Reserved7 As Single, ByVal Reserved8 As String)
        ' Every argument is copied straight into its field with no range or consistency check. Any
        ' Short, Single or Integer the caller supplies is kept exactly as given, even when it does
        ' not fit the element kind.
        _ObjectType = ObjectType
        _Style = Style
        _layer = layer
        _text = text
        ' Text, FontName, Reserved3 and Reserved8 are turned from Nothing into "" here so
        ' GetValues can call ToString on them without a null check. The bitmap gets no default and
        ' may stay Nothing.
        If _text Is Nothing Then
            _text = ""
        End If
        _bx1 = bx1
        _bx2 = bx2
        _by1 = by1
        _by2 = by2
        _bz1 = bz1
        _bz2 = bz2
        ' The constructor takes Locked as a Short, so no overflow can happen here. The Locked
        ' property setter takes an Integer and narrows it, which is where out-of-range values
        ' fail.
        _Locked = Locked
        _color = color
        _FillStyle = FillStyle
        _x1 = x1
        _y1 = y1
        _z1 = z1
        _x2 = x2
        _y2 = y2
        _z2 = z2
        _x3 = x3
        _y3 = y3
        _z3 = z3
        _x4 = x4
        _y4 = y4
        _z4 = z4
        _radius = radius
        _betapc = betapc
        _betapt = betapt
        _FontSize = FontSize
        _FontBold = FontBold
        _FontItalic = FontItalic
        _FontName = FontName
        ' Same substitution as for text. An empty name is stored instead of Nothing, so GetValues
        ' row 26 is "" rather than throwing.
        If _FontName Is Nothing Then
            _FontName = ""
        End If
        _Rotation = Rotation
        _LineStartCap = LineStartCap
        _LineEndCap = LineEndCap
        _Position = Position
        ' Bitmap is a reference type, so this keeps the caller's instance itself. Disposing it
        ' elsewhere leaves this object holding a disposed image.
        _bmp = bmp
        _Reserved2 = Reserved2
        _Reserved3 = Reserved3
        ' Reserved3 and Reserved8 have no setters. After this constructor they can never become
        ' Nothing, so their ToString calls in GetValues cannot throw.
        If _Reserved3 Is Nothing Then
            _Reserved3 = ""
        End If
        _Reserved6 = Reserved6
        _Reserved7 = Reserved7
        _Reserved8 = Reserved8
        If _Reserved8 Is Nothing Then
            _Reserved8 = ""
        End If
    End Sub
    ''' <summary>
    ''' Returns 42 labels, and label i names entry i of GetValues. Adding, removing or moving a row
    ''' here needs the same change at the same index there, or every later label pairs with the
    ''' wrong value.
    ''' </summary>
    Public Function GetProperties() As List(Of String)
        ' Starting from "" means an unmatched code still yields a real string at row 0. The list
        ' therefore always has 42 entries, whatever the code.
        Dim ot As String = ""
        ' Type codes 1 to 8 give a name. Any other code, including 0, leaves the first label as
        ' "".
        Select Case _ObjectType
            Case 1
                ot = "Line"
            Case 2
                ot = "Circle"
            Case 3
                ot = "Spiral"
            Case 4
                ot = "Symbol"
            Case 5
                ot = "Text Symbol"
            Case 6
                ot = "Figure"
            Case 7
                ot = "Dimension"
            Case 8
                ot = "Picture"
        End Select

        ' A new list is built on each call. A caller may change or sort the result without
        ' affecting later calls, but a sorted copy no longer lines up with GetValues.
        Dim result As New List(Of String)
        ' Row 0 carries the kind name in place of a fixed caption. Its paired value in GetValues
        ' is the numeric code, so a consumer showing label and value side by side gets, for
        ' example, "Line" next to "1".
        result.Add(ot)
        result.Add("Layer")
        result.Add("Style")
        result.Add("Locked")
        result.Add("Start Cap")
        result.Add("End Cap")
        ' Rows 6 to 17 are the four points, three rows each in x, y, z order. Point n starts at
        ' row 3n + 3, so point 3 begins at row 12.
        result.Add("x1")
        result.Add("y1")
        result.Add("z1")
        result.Add("x2")
        result.Add("y2")
        result.Add("z2")
        result.Add("x3")
        result.Add("y3")
        result.Add("z3")
        result.Add("x4")
        result.Add("y4")
        result.Add("z4")
        result.Add("Radius")
        result.Add("Betapc")
        result.Add("Betapt")
        result.Add("Rotation")
        result.Add("Text")
        result.Add("Font Size")
        result.Add("Font Bold")
        result.Add("Font Italic")
        result.Add("Font Name")
        result.Add("Fill Style")
        ' Row 28 is labelled Image. Its value in GetValues is the literal "bmp", so this pair
        ' never reflects whether an image is set.
        result.Add("Image")
        ' Rows 29 to 34 group the bounds by corner: bx1, by1, bz1, then bx2, by2, bz2. The
        ' constructor instead takes them by axis pairs.
        result.Add("bx1")
        result.Add("by1")
        result.Add("bz1")
        result.Add("bx2")
        result.Add("by2")
        result.Add("bz2")
        ' Position is row 35 and Color is row 36. The five reserved labels fill rows 37 to 41,
        ' with Reserved6 at row 39.
        result.Add("Position")
        result.Add("Color")
        result.Add("Reserved2")
        result.Add("Reserved3")
        result.Add("Reserved6")
        result.Add("Reserved7")
        result.Add("Reserved8")
        Return result
    End Function
    ''' <summary>
    ''' Returns 42 strings in the same order as the labels from GetProperties. Numbers are formatted
    ''' with the current culture, so 1.5 reads "1,5" under a culture that uses a comma as the
    ''' decimal separator. Code that parses these strings back must use the same culture.
    ''' </summary>
    Public Function GetValues() As List(Of String)
        ' The With block makes every .Add below append to this one list, in order. The position of
        ' each call is therefore its row index.
        Dim result As New List(Of String)
        With result
            ' This is the numeric code, not the name. A type set to 0 or 9 still produces a value
            ' such as "0" here while its label in GetProperties is "".
            .Add(_ObjectType.ToString)
            .Add(_layer.ToString)
            .Add(_Style.ToString)
            ' Short values print as plain integers with no decimal part, so a Locked value of 1
            ' reads "1".
            .Add(_Locked.ToString)
            .Add(_LineStartCap.ToString)
            .Add(_LineEndCap.ToString)
            ' Single.ToString uses the general format and drops trailing zeros, so a coordinate of
            ' 3.0 reads "3". Values come back only as precise as Single holds them.
            .Add(_x1.ToString)
            .Add(_y1.ToString)
            .Add(_z1.ToString)
            .Add(_x2.ToString)
            .Add(_y2.ToString)
            .Add(_z2.ToString)
            .Add(_x3.ToString)
            .Add(_y3.ToString)
            .Add(_z3.ToString)
            .Add(_x4.ToString)
            .Add(_y4.ToString)
            .Add(_z4.ToString)
            .Add(_radius.ToString)
            .Add(_betapc.ToString)
            .Add(_betapt.ToString)
            .Add(_Rotation.ToString)
            ' This relies on _text not being Nothing. The constructor guarantees that, but the
            ' Text setter stores whatever it is given, and ToString on Nothing throws
            ' NullReferenceException.
            .Add(_text.ToString)
            .Add(_FontSize.ToString)
            ' Boolean.ToString yields "True" or "False" and does not depend on culture, unlike the
            ' numeric rows.
            .Add(_FontBold.ToString)
            .Add(_FontItalic.ToString)
            ' The same holds for _FontName, which the FontName setter can also set to Nothing.
            .Add(_FontName.ToString)
            .Add(_FillStyle.ToString)
            ' The bitmap is never read here. This row is always the literal text "bmp", whether or
            ' not an image is set.
            .Add("bmp")
            ' This follows the by-corner order of the bounds labels at rows 29 to 34, not the
            ' constructor's parameter order.
            .Add(_bx1.ToString)
            .Add(_by1.ToString)
            .Add(_bz1.ToString)
            .Add(_bx2.ToString)
            .Add(_by2.ToString)
            .Add(_bz2.ToString)
            .Add(_Position.ToString)
            ' Color is printed as a decimal Integer with no hex or named-color form. A value with
            ' the sign bit set shows up with a leading minus.
            .Add(_color.ToString)
            ' The reserved values fill the last five rows. Reserved3 at row 38 and Reserved8 at
            ' row 41 are strings that can never be Nothing.
            .Add(_Reserved2.ToString)
            .Add(_Reserved3.ToString)
            .Add(_Reserved6.ToString)
            .Add(_Reserved7.ToString)
            .Add(_Reserved8.ToString)
        End With
        Return result
    End Function

#Region " Properties "
    ''' <summary>
    ''' RefreshProperties.All makes a property grid re-read every property after this one is edited.
    ''' </summary>
    <System.ComponentModel.Description("Object Type.")> _
     <System.ComponentModel.Browsable(True)> _
     <System.ComponentModel.Category("Appearance")> _
          <System.ComponentModel.DefaultValue(0)> _
     <System.ComponentModel.RefreshProperties(System.ComponentModel.RefreshProperties.All)> _
   Public Property ObjectType() As Short
        Get
            Return _ObjectType
        End Get
        Set(ByVal Value As Short)
            ' Changing the kind here resets no other field. Switching a circle to a line keeps its
            ' radius and angles, and they still appear in both lists.
            _ObjectType = Value
        End Set
    End Property

    <System.ComponentModel.Description("Object Layer")> _
    <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Appearance")> _
          <System.ComponentModel.DefaultValue(0)> _
  Public Property Layer() As Short
        Get
            ' Any Short is accepted, including negatives; this class sets no layer range.
            Return _layer
        End Get
        Set(ByVal Value As Short)
            _layer = Value
        End Set
    End Property

    <System.ComponentModel.Description("Object Style")> _
     <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.DefaultValue(0)> _
    Public Property Style() As Short
        Get
            Return _Style
        End Get
        Set(ByVal Value As Short)
            _Style = Value
        End Set
    End Property

    <System.ComponentModel.Description("Object Z Axis Position")> _
     <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Appearance")> _
  <System.ComponentModel.DefaultValue(0)> _
  Public Property Position() As Integer
        Get
            ' Position is an Integer and is kept exactly, while the coordinates are Singles. Large
            ' Position values therefore do not lose precision the way large coordinates can.
            Return _Position
        End Get
        Set(ByVal Value As Integer)
            _Position = Value
        End Set
    End Property

    <System.ComponentModel.Description("Starting End Point Style")> _
             <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Category("Appearance")> _
          <System.ComponentModel.DefaultValue(0)> _
  Public Property LineStartCap() As Integer
        Get
            ' Any Integer is stored; this class does not check that the cap code is one a renderer
            ' knows.
            Return _LineStartCap
        End Get
        Set(ByVal Value As Integer)
            _LineStartCap = Value
        End Set
    End Property

    <System.ComponentModel.Description("Starting End Point Style")> _
         <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.DefaultValue(0)> _
         <System.ComponentModel.Category("Appearance")> _
  Public Property LineEndCap() As Integer
        Get
            Return _LineEndCap
        End Get
        Set(ByVal Value As Integer)
            _LineEndCap = Value
        End Set
    End Property

    <System.ComponentModel.Description("Text Font Style")> _
          <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.DefaultValue(0)> _
          <System.ComponentModel.Category("Appearance")> _
  Public Property Font() As System.Drawing.Font
        Get
            Dim FontObject As System.Drawing.Font
            Return FontObject
        End Get
        Set(ByVal Value As System.Drawing.Font)

        End Set
    End Property

    <System.ComponentModel.Description("Picture Object Image")> _
      <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Appearance")> _
          <System.ComponentModel.DefaultValue(0)> _
  Public Property bmp() As System.Drawing.Bitmap
        Get
            ' The getter returns the stored reference itself. Drawing on it or disposing it
            ' through the returned value changes the image this object holds.
            Return _bmp
        End Get
        Set(ByVal Value As System.Drawing.Bitmap)
            ' The same sharing as in the constructor applies: the assigned Bitmap instance is
            ' kept, not duplicated.
            _bmp = Value
        End Set
    End Property

    <System.ComponentModel.Description("Text Symbol")> _
               <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Appearance")> _
          <System.ComponentModel.DefaultValue(0)> _
       Public Property Text() As String
        Get
            ' This can return Nothing after the Text setter was given Nothing, even though the
            ' constructor never leaves it that way.
            Return _text
        End Get
        Set(ByVal Value As String)
            ' Unlike the constructor, this stores Nothing as given.
            _text = Value
        End Set
    End Property

    <System.ComponentModel.Description("Text Font Bold")> _
           <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Appearance")> _
          <System.ComponentModel.DefaultValue(0)> _
   Public Property FontSize() As Single
        Get
            Return _FontSize
        End Get
        Set(ByVal Value As Single)
            ' Zero and negative sizes are stored unchanged, because nothing here checks the value.
            _FontSize = Value
        End Set
    End Property

    <System.ComponentModel.Description("Text Font Bold")> _
   <System.ComponentModel.Browsable(True)> _
 <System.ComponentModel.Category("Appearance")> _
  <System.ComponentModel.DefaultValue(0)> _
  Public Property FontBold() As Boolean
        Get
            Return _FontBold
        End Get
        Set(ByVal Value As Boolean)
            _FontBold = Value
        End Set
    End Property

    <System.ComponentModel.Description("Text Font Italic")> _
     <System.ComponentModel.Browsable(True)> _
     <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.DefaultValue(0)> _
      Public Property FontItalic() As Boolean
        Get
            Return _FontItalic
        End Get
        Set(ByVal Value As Boolean)
            _FontItalic = Value
        End Set
    End Property

    <System.ComponentModel.Description("Text Font Bold")> _
  <System.ComponentModel.Browsable(True)> _
 <System.ComponentModel.Category("Appearance")> _
    <System.ComponentModel.DefaultValue(0)> _
    Public Property FontName() As String
        Get
            ' This can return Nothing after the FontName setter was given Nothing; straight after
            ' construction it is "" at worst.
            Return _FontName
        End Get
        Set(ByVal Value As String)
            ' Unlike the constructor, this stores Nothing as given.
            _FontName = Value
        End Set
    End Property

    <System.ComponentModel.Description("Figure Fill Style")> _
    <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Appearance")> _
          <System.ComponentModel.DefaultValue(0)> _
  Public Property FillStyle() As Short
        Get
            Return _FillStyle
        End Get
        Set(ByVal Value As Short)
            ' Any Short is stored, and the value appears at row 27 of GetValues as a plain
            ' integer.
            _FillStyle = Value
        End Set
    End Property


    <System.ComponentModel.Description("Color")> _
   <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Appearance")> _
          <System.ComponentModel.DefaultValue(0)> _
   Public Property Color() As Integer
        Get
            Return _color
        End Get
        Set(ByVal Value As Integer)
            ' The Integer is stored exactly as given, so the grid shows and edits it as a number,
            ' not as a color.
            _color = Value
        End Set
    End Property

    <System.ComponentModel.Description("Fill Opacity %")> _
          <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Appearance")> _
 <System.ComponentModel.DefaultValue(0)> _
   Public Property Reserved6() As Integer
        Get
            Return _Reserved6
        End Get
        Set(ByVal Value As Integer)
            ' This is the only reserved value editable from outside after construction. Edits show
            ' up at row 39 of GetValues.
            _Reserved6 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Prevent Geometry Change")> _
     <System.ComponentModel.Browsable(True)> _
 <System.ComponentModel.Category("Geometry")> _
            <System.ComponentModel.DefaultValue(False)> _
  Public Property Locked() As Integer
        Get
            ' Widening Short to Integer cannot lose data, so this getter never fails. No setter in
            ' this class reads _Locked, so a nonzero value does not block coordinate edits made
            ' through these properties.
            Return _Locked
        End Get
        Set(ByVal Value As Integer)
            ' Locked is exposed as Integer but stored as Short. CShort throws OverflowException
            ' for values outside -32768 to 32767, so setting 40000 fails here instead of wrapping.
            _Locked = CShort(Value)
        End Set
    End Property

    <System.ComponentModel.Description("Circle Radius Distance to +9,999,999")> _
    <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Geometry")> _
 <System.ComponentModel.DefaultValue(False)> _
        Public Property Radius() As Single
        Get
            Return _radius
        End Get
        Set(ByVal Value As Single)
            ' Negative or zero radii are stored as given, and no point is recomputed when the
            ' radius changes.
            _radius = Value
        End Set
    End Property

    <System.ComponentModel.Description("Circle PC Angle Degrees")> _
    <System.ComponentModel.Browsable(True)> _
     <System.ComponentModel.Category("Geometry")> _
    <System.ComponentModel.DefaultValue(False)> _
    Public Property BetaPC() As Single
        Get
            Return _betapc
        End Get
        Set(ByVal Value As Single)
            ' Angles are stored as given with no wrapping, so 450 stays 450 rather than becoming
            ' 90.
            _betapc = Value
        End Set
    End Property

    <System.ComponentModel.Description("Circle PT Angle Degrees")> _
        <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Category("Geometry")> _
   <System.ComponentModel.DefaultValue(False)> _
   Public Property BetaPT() As Single
        Get
            Return _betapt
        End Get
        Set(ByVal Value As Single)
            ' Stored as given, like BetaPC. The two angles are independent, and neither is
            ' adjusted when the other changes.
            _betapt = Value
        End Set
    End Property

    <System.ComponentModel.Description("Rotation Angle Degrees")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Category("Geometry")> _
              <System.ComponentModel.DefaultValue(False)> _
  Public Property Rotation() As Single
        Get
            Return _Rotation
        End Get
        Set(ByVal Value As Single)
            ' Stored without normalising, so -90 and 270 are kept as different values even if a
            ' renderer treats them the same.
            _Rotation = Value
        End Set
    End Property


#Region " Point 1 "
    ''' <summary>
    ''' The setters of all point and bounds coordinates accept any Single; the range in the
    ''' description is not checked. Whole numbers up to 9,999,999 are exact in Single because they
    ''' stay below 16,777,216. Between 8,388,608 and that limit, though, adjacent Single values are
    ''' 1 apart, so 9,999,999.5 cannot be kept and becomes a whole number.
    ''' </summary>
    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
   <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Category("Point 1")> _
     <System.ComponentModel.DefaultValue(0)> _
  Public Property x1() As Single
        Get
            Return _x1
        End Get
        Set(ByVal Value As Single)
            ' Setting a point coordinate leaves the bounds fields untouched. Moving a point does
            ' not grow or shrink bx, by or bz.
            _x1 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
         <System.ComponentModel.Browsable(True)> _
 <System.ComponentModel.Category("Point 1")> _
<System.ComponentModel.DefaultValue(0)> _
Public Property y1() As Single
        Get
            Return _y1
        End Get
        Set(ByVal Value As Single)
            _y1 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Point 1")> _
    <System.ComponentModel.DefaultValue(0)> _
 Public Property z1() As Single
        Get
            Return _z1
        End Get
        Set(ByVal Value As Single)
            _z1 = Value
        End Set
    End Property
#End Region

#Region " Point 2 "
    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
    <System.ComponentModel.Browsable(True)> _
      <System.ComponentModel.Category("Point 2")> _
           <System.ComponentModel.DefaultValue(0)> _
    Public Property x2() As Single
        Get
            Return _x2
        End Get
        Set(ByVal Value As Single)
            ' Each point coordinate is independent. Changing x2 does not shift y2, z2 or any other
            ' point.
            _x2 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
    <System.ComponentModel.Browsable(True)> _
     <System.ComponentModel.Category("Point 2")> _
         <System.ComponentModel.DefaultValue(0)> _
  Public Property y2() As Single
        Get
            Return _y2
        End Get
        Set(ByVal Value As Single)
            _y2 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
    <System.ComponentModel.Browsable(True)> _
     <System.ComponentModel.Category("Point 2")> _
    <System.ComponentModel.DefaultValue(0)> _
    Public Property z2() As Single
        Get
            Return _z2
        End Get
        Set(ByVal Value As Single)
            _z2 = Value
        End Set
    End Property
#End Region

#Region " Point 3 "
    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
        <System.ComponentModel.Browsable(True)> _
  <System.ComponentModel.Category("Point 3")> _
      <System.ComponentModel.DefaultValue(0)> _
  Public Property x3() As Single
        Get
            Return _x3
        End Get
        Set(ByVal Value As Single)
            _x3 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
       <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.Category("Point 3")> _
           <System.ComponentModel.DefaultValue(0)> _
        Public Property y3() As Single
        Get
            Return _y3
        End Get
        Set(ByVal Value As Single)
            _y3 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
     <System.ComponentModel.Browsable(True)> _
      <System.ComponentModel.Category("Point 3")> _
         <System.ComponentModel.DefaultValue(0)> _
   Public Property z3() As Single
        Get
            Return _z3
        End Get
        Set(ByVal Value As Single)
            _z3 = Value
        End Set
    End Property
#End Region

#Region " Point 4 "
    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
     <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Point 4")> _
        <System.ComponentModel.DefaultValue(0)> _
  Public Property x4() As Single
        Get
            Return _x4
        End Get
        Set(ByVal Value As Single)
            ' Point 4 follows the same rules. Its three values fill rows 15 to 17 of both lists.
            _x4 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
         <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Point 4")> _
         <System.ComponentModel.DefaultValue(0)> _
  Public Property y4() As Single
        Get
            Return _y4
        End Get
        Set(ByVal Value As Single)
            _y4 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Category("Point 4")> _
            <System.ComponentModel.DefaultValue(0)> _
Public Property z4() As Single
        Get
            Return _z4
        End Get
        Set(ByVal Value As Single)
            _z4 = Value
        End Set
    End Property
#End Region

#Region " Bounds 1 "
    ''' <summary>
    ''' Bounds 1 and Bounds 2 each group one bx, by, bz triple under its own grid heading, separate
    ''' from the four drawing points.
    ''' </summary>
    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
   <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Bounds 1")> _
    <System.ComponentModel.DefaultValue(0)> _
  Public Property bx1() As Single
        Get
            Return _bx1
        End Get
        Set(ByVal Value As Single)
            ' Nothing keeps the two corners ordered. bx1 may be larger than bx2 and no code here
            ' swaps them.
            _bx1 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
 <System.ComponentModel.Browsable(True)> _
 <System.ComponentModel.Category("Bounds 1")> _
        <System.ComponentModel.DefaultValue(0)> _
      Public Property by1() As Single
        Get
            Return _by1
        End Get
        Set(ByVal Value As Single)
            _by1 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
      <System.ComponentModel.Browsable(True)> _
     <System.ComponentModel.Category("Bounds 1")> _
        <System.ComponentModel.DefaultValue(0)> _
   Public Property bz1() As Single
        Get
            Return _bz1
        End Get
        Set(ByVal Value As Single)
            _bz1 = Value
        End Set
    End Property
#End Region

#Region " Bounds 2 "
    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
              <System.ComponentModel.Browsable(True)> _
     <System.ComponentModel.Category("Bounds 2")> _
       <System.ComponentModel.DefaultValue(0)> _
 Public Property bx2() As Single
        Get
            Return _bx2
        End Get
        Set(ByVal Value As Single)
            ' Bounds 2 fills rows 32 to 34 of both lists. As with Bounds 1, any Single is stored
            ' without a check against the points.
            _bx2 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
     <System.ComponentModel.Browsable(True)> _
   <System.ComponentModel.Category("Bounds 2")> _
       <System.ComponentModel.DefaultValue(0)> _
  Public Property by2() As Single
        Get
            Return _by2
        End Get
        Set(ByVal Value As Single)
            _by2 = Value
        End Set
    End Property

    <System.ComponentModel.Description("Coordinate value between +-9,999,999")> _
   <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.Category("Bounds 2")> _
  <System.ComponentModel.DefaultValue(0)> _
     Public Property bz2() As Single
        Get
            Return _bz2
        End Get
        Set(ByVal Value As Single)
            ' This is the last stored coordinate. Its value is row 34, just before Position at row
            ' 35.
            _bz2 = Value
        End Set
    End Property
#End Region
#End Region
End Class
