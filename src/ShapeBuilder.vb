' Builds three kinds of drawing geometry from one tabbed dialog: an extruded regular polygon or
' rectangle, a three-line turnout figure, and a yard made of repeated copies of a chosen turnout
' joined by yard lines and a closing fillet. One floating TextFtIn editor serves every dimension
' label; each tab's click routine opens it with its own ToolIndex and ToolButton, and its
' ValueChanged handler writes the value back to the matching label. Stored builder values live in
' module-level ShapeBuilder globals in internal units: Load converts them to drawing units for
' display, and each build button converts the label text back before use. Option Strict Off lets
' Single, Decimal, Integer and Boolean values convert implicitly throughout.
Option Strict Off
Option Explicit On
Imports System.Math
Public Class ShapeBuilder
    ''' <summary>
    ''' Turnout names already listed. Slot 0 is never filled, so the name of list item i sits at
    ''' index i + 1; the array is used to skip duplicate names while the list is built.
    ''' </summary>
    Dim turnoutnames() As String
    ''' <summary>
    ''' Object row of the turnout figure behind each list item. It runs parallel to turnoutnames, so
    ''' list index i maps to turnoutrows(i + 1). It is rebuilt by Load from the current drawing and
    ''' by Button7 from drawing slot 11.
    ''' </summary>
    Dim turnoutrows() As Long
    ''' <summary>
    ''' The yard builder's turnout figure for the previous step. It starts as the picked turnout,
    ''' moves to each new copy, and is passed with lq to TurnoutFitToLine and read for the anchor
    ''' point of the next copy.
    ''' </summary>
    Dim lp As Integer
    ''' <summary>
    ''' Object row of the second member (findex(2)) of the figure held in lp. The two fields are
    ''' always updated together.
    ''' </summary>
    Dim lq As Integer
    ''' <summary>
    ''' Declared WithEvents so TextFtIn1_ValueChanged can use a Handles clause. The control is
    ''' created in code rather than by the designer.
    ''' </summary>
    Private WithEvents TextFtIn1 As TextFtIn

    ''' <summary>
    ''' Creates the shared dimension editor before InitializeComponent, parents it to the form and
    ''' keeps it hidden until a dimension label is clicked.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        TextFtIn1 = New TextFtIn
        TextFtIn1.Parent = Me
        TextFtIn1.Visible = False

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Saves the current tab so the next Load reopens the dialog on the same tab.
    ''' </summary>
    Private Sub Button1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button1.Click
        On Error Resume Next
        ShapeBuilderTabIndex = TabControl1.SelectedIndex
        Close()
    End Sub


    Private Sub Button3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button3.Click
        On Error Resume Next

        ShowTalrarelHelp(1033)

    End Sub

    Private Sub ShapeBuilder_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        InitilizeDialogForm(Me)
        TabControl1.SelectedIndex = ShapeBuilderTabIndex
        ' Finds the centre of the main view in drawing coordinates. The x offset is half of
        ' CRScale and the y offset is scaled by the height/width ratio of the main picture box.
        ' For example, with CRScale 100 on a 400 × 300 picture, ar is 0.75, so the centre lies 50
        ' right of and 37.5 above CornerX/CornerY.
        Dim ar As Single = FormMain.PictureBox1.Height / FormMain.PictureBox1.Width
        MouseDownX = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2
        MouseDownY = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2 * ar
        CursorX = MouseDownX
        CursorY = MouseDownY
        ' Places the cylinder dimension labels at fixed offsets over the diagram picture, so they
        ' appear beside the edges they describe. Label7 then sits just under the picture's lower
        ' right corner.
        LengthS.Left = PictureBox1.Left + 120
        LengthS.Top = PictureBox1.Top + 80
        WidthS.Left = PictureBox1.Left + 16
        WidthS.Top = PictureBox1.Top + 144
        HeightS.Left = PictureBox1.Left + 152
        HeightS.Top = PictureBox1.Top + 24
        Label7.Text = "Units: " & GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
        Label7.Left = PictureBox1.Left + PictureBox1.Width - Label7.Width
        Label7.Top = PictureBox1.Top + PictureBox1.Height + 2
        ComboBox1.Items.Add("X axis")
        ComboBox1.Items.Add("Y axis")
        ComboBox1.Items.Add("Z axis")
        ' ShapeBuilderAxistype indexes the three items just added: 0 is X, 1 is Y and 2 is Z.
        ' Button5 stores ComboBox1.SelectedIndex back into it.
        ComboBox1.SelectedIndex = ShapeBuilderAxistype

        Dim newlength As Single

        ' Stored values are kept in internal units and are converted to the drawing's units only
        ' for display. Every build routine reverses this with ConvertFromDrawingUnits after
        ' parsing the label text, so the labels always show drawing units.
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuilderLength, newlength)
        LengthS.Text = CStr(newlength)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuilderWidth, newlength)
        WidthS.Text = CStr(newlength)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuilderHeight, newlength)
        HeightS.Text = CStr(newlength)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuildertoLength1, newlength)
        toLength1.Text = CStr(newlength)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuildertoLength2, newlength)
        toLength2.Text = CStr(newlength)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuildertoLength3, newlength)
        toLength3.Text = CStr(newlength)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuildertoLength4, newlength)
        toLength4.Text = CStr(newlength)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuilderYardSpacing, newlength)
        YardSpacing.Text = CStr(newlength)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, ShapeBuilderYardLength, newlength)
        YardLength.Text = CStr(newlength)
        CheckBox3.Checked = ShapeBuilderMinimumSpacing
        ' A nonzero Integer counts as True here, so a stored colour of zero leaves the designer's
        ' swatch colour in place.
        If ShapeBuilderColor Then
            PictureBox2.BackColor = Color.FromArgb(ShapeBuilderColor)
        End If
        ' A stored side count below 1 keeps the control's default. A value outside the control's
        ' Minimum/Maximum makes the Value setter throw, and On Error Resume Next skips that
        ' assignment.
        If ShapeBuilderTotalSides >= 1 Then
            NumericUpDown1.Value = ShapeBuilderTotalSides
        End If

        CheckBox1.Checked = ShapeBuilderFilled
        ' This runs after CheckBox1 is set, so CheckBox2 always starts disabled and checked,
        ' whatever CheckBox1's change handler did. It becomes enabled again only when CheckBox1 is
        ' toggled on.
        CheckBox2.Enabled = False
        CheckBox2.Checked = True
        CheckBox3.Checked = False

        ' Positions the four turnout dimension labels over the turnout diagram in PictureBox4.
        toLength1.Left = PictureBox4.Left + 40
        toLength1.Top = PictureBox4.Top + 10
        toLength2.Left = PictureBox4.Left + 35
        toLength2.Top = PictureBox4.Top + 117
        toLength3.Left = PictureBox4.Left + 48
        toLength3.Top = PictureBox4.Top + 180
        toLength4.Left = PictureBox4.Left + 215
        toLength4.Top = PictureBox4.Top + 66
        Label8.Text = "Units: " & GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
        Label8.Left = PictureBox4.Left + PictureBox4.Width + 10
        ' Both arrays are reset to a single unused slot 0, which keeps the list-index-plus-one
        ' mapping used by Button8.
        ReDim turnoutrows(0)
        ReDim turnoutnames(0)
        YardLength.Left = 110 + PictureBox5.Left
        YardLength.Top = 80 + PictureBox5.Top
        YardSpacing.Left = 300 + PictureBox5.Left
        YardSpacing.Top = 30 + PictureBox5.Top
        ' The minimum-spacing box is placed just under the offset label it disables. Its value is
        ' reapplied from the stored setting here, replacing the False set a few steps earlier.
        CheckBox3.Left = YardSpacing.Left - 40
        CheckBox3.Top = YardSpacing.Bottom + 10
        CheckBox3.Checked = ShapeBuilderMinimumSpacing

        Dim objectindex As Integer
        Dim l As Integer
        Dim turnoutname As String
        Dim newname As Boolean
        ' Lists the turnouts of the current drawing. A turnout is any object with Locked = 2, the
        ' mark Button6 puts on the figure it builds, and its name is taken from FontName. Only the
        ' first row with a given name is kept. For example, if rows 5 and 9 are both named
        ' "Turnout", the list gets one item and turnoutrows(1) = 5.
        For objectindex = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If Drawings(CurrentDrawingIndex).ObjectArray(objectindex).Locked = 2 Then
                turnoutname = Drawings(CurrentDrawingIndex).ObjectArray(objectindex).FontName
                ' LTrim removes only leading spaces, so a name made of spaces is treated as blank
                ' and listed under the fallback name.
                If LTrim(turnoutname) = "" Then turnoutname = "Un-named Turnout"
                newname = True
                For l = 1 To UBound(turnoutnames)
                    If turnoutname = turnoutnames(l) Then
                        newname = False
                        Exit For
                    End If
                Next l
                If newname Then
                    ListBox1.Items.Add(turnoutname)
                    ReDim Preserve turnoutrows(UBound(turnoutrows) + 1)
                    turnoutrows(UBound(turnoutrows)) = objectindex
                    ReDim Preserve turnoutnames(UBound(turnoutnames) + 1)
                    turnoutnames(UBound(turnoutnames)) = turnoutname
                End If
            End If
        Next objectindex
        If ListBox1.Items.Count > 0 Then
            ListBox1.SelectedIndex = 0
            Label15.Text = ListBox1.Items(0)
        Else
            Label15.Text = "no turnout selected"
        End If
        Label15.Text = "Units: " & GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
        ' LastYardBuilder(3) holds the last turnout count; zero or less falls back to 1. Editing a
        ' yard dimension does not write this slot (see TextFtIn1_ValueChanged).
        If LastYardBuilder(3) > 0 Then
            NumericUpDown2.Value = LastYardBuilder(3)
        Else
            NumericUpDown2.Value = 1
        End If
        ' Marks the list as referring to rows of the current drawing. Button7 sets this flag when
        ' the list is loaded from a file, and Button8 reads it.
        UseTurnoutFile = False
        HeightS.Focus()
    End Sub

    Private Sub CheckBox1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        On Error Resume Next
        If CheckBox1.Checked Then
            Label5.Visible = True
            PictureBox2.Visible = True
            Button4.Visible = True
        Else
            Label5.Visible = False
            PictureBox2.Visible = False
            Button4.Visible = 0
        End If
    End Sub

    ''' <summary>
    ''' The cylinder label handlers pass 1 for length, 2 for width and 3 for height. ValueChanged
    ''' uses the same numbers as ToolButton to pick which label to update.
    ''' </summary>
    Private Sub HeightS_Click_1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles HeightS.Click
        On Error Resume Next

        Call DimensionClick(3)
    End Sub


    Private Sub LengthS_Click_1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LengthS.Click
        On Error Resume Next

        Call DimensionClick(1)
    End Sub


    Private Sub WidthS_Click_1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles WidthS.Click
        On Error Resume Next

        Call DimensionClick(2)
    End Sub


    ''' <summary>
    ''' Builds an extruded shape. It validates the inputs, draws the cross-section as a figure in
    ''' scratch drawing 0, copies it along the chosen axis to make the far end, adds one figure per
    ''' side face, groups everything, and drops the group into the current drawing at the view
    ''' centre.
    ''' </summary>
    Private Sub Button5_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button5.Click
        Dim objectlength As Single
        Dim minimumlength As Single
        Dim totalsides As Integer
        Dim figurecount As Integer
        Dim copyfigure As Integer
        Dim edgefigure As Integer
        Dim groupfigure As Integer
        Dim colorvalue As Integer
        Dim planeselection As Integer
        Dim j As Integer
        Dim m As Integer
        Dim objectheight As Single
        Try
            Dim newobject As ObjectType
            Dim filltype As Short
            Dim lastobject As Integer
            Dim findex() As Integer = New Integer(0) {}
            Dim figureobjects() As Integer = New Integer(0) {}
            Dim objectwidth As Single
            Dim sidelength As Single
            Dim angleincrement As Single
            Dim length As Single
            Dim middlex As Single
            totalsides = NumericUpDown1.Value
            ' 0.00001 internal units is the smallest accepted length and width. It is converted to
            ' drawing units only to word the message, while the checks compare internal values
            ' after converting the entered text.
            sidelength = 0.00001
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, sidelength, minimumlength)
            objectlength = GetTextSingle(LengthS.Text)
            ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, objectlength, objectlength)
            If objectlength < sidelength Then
                MsgBox("Enter a Length greater than " & CStr(minimumlength) & vbCr & vbCr & "Click a number in the drawing to change its value.")
                Exit Sub
            End If
            objectwidth = GetTextSingle(WidthS.Text)
            ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, objectwidth, objectwidth)
            If objectwidth < sidelength Then
                MsgBox("Enter a Width greater than " & CStr(minimumlength))
                Exit Sub
            End If
            ' Height is read only for four sides, where the cross-section is a width × height
            ' rectangle. For any other count objectheight stays 0, and that 0 is what gets stored
            ' as ShapeBuilderHeight.
            If totalsides = 4 Then
                objectheight = GetTextSingle(HeightS.Text)
                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, objectheight, objectheight)
                If objectheight < sidelength Then
                    MsgBox("Enter a Height greater than " & CStr(minimumlength))
                    Exit Sub
                End If
            End If
            ' The shape is assembled in drawing 0 and moved into the current drawing only by
            ' DropNewObject at the end. Undo is saved before the current drawing is changed.
            NewDrawing(0, False)
            SaveUndoAction("Cylinder Builder")
            ' Each side spans 2π/n radians, and the first vertex starts half a step past angle 0,
            ' so an edge rather than a vertex lies across the zero direction. The radius is half
            ' the entered width. For n = 6 and width 10, the vertices sit at 30°, 90°, 150° and so
            ' on, on a circle of radius 5; the first is at (4.33, 2.5).
            angleincrement = 6.28318548 / totalsides
            length = objectwidth / 2
            colorvalue = PictureBox2.BackColor.ToArgb
            planeselection = ComboBox1.SelectedIndex

            If CheckBox1.Checked = True Then
                filltype = 1
            Else
                filltype = 0
            End If
            ' Remembers the accepted inputs, in internal units, for the next time the dialog
            ' opens.
            ShapeBuilderLength = objectlength
            ShapeBuilderWidth = objectwidth
            ShapeBuilderHeight = objectheight
            ShapeBuilderColor = colorvalue
            ShapeBuilderAxistype = planeselection
            ShapeBuilderTotalSides = totalsides
            If filltype = 1 Then
                ShapeBuilderFilled = True
            Else
                ShapeBuilderFilled = False
            End If
            MakeNewFigure(0, figurecount)
            middlex = angleincrement / 2
            ' With four sides the cross-section is an axis-aligned rectangle with one corner at
            ' the origin, not a square on the polygon circle. Its edges are added top, right,
            ' bottom, left so they form a closed loop in the plane at right angles to the chosen
            ' axis.
            If totalsides = 4 Then
                newobject.kc = 1
                Select Case planeselection
                    ' X axis: the rectangle lies in the YZ plane and is later extruded along X.
                    Case 0
                        newobject.y1 = 0
                        newobject.z1 = objectheight
                        newobject.y2 = objectwidth
                        newobject.z2 = objectheight
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.y1 = objectwidth
                        newobject.z1 = objectheight
                        newobject.y2 = objectwidth
                        newobject.z2 = 0
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.y1 = objectwidth
                        newobject.z1 = 0
                        newobject.y2 = 0
                        newobject.z2 = 0
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.y1 = 0
                        newobject.z1 = 0
                        newobject.y2 = 0
                        newobject.z2 = objectheight
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                    ' Y axis: the rectangle lies in the XZ plane. Only the rectangle coordinates
                    ' assigned after the cosine and sine lines reach SaveObject.
                    Case 1
                        newobject.x1 = length * Cos(m * angleincrement + middlex)
                        newobject.z1 = length * Sin(m * angleincrement + middlex)
                        newobject.x2 = length * Cos((m + 1) * angleincrement + middlex)
                        newobject.z2 = length * Sin((m + 1) * angleincrement + middlex)
                        newobject.x1 = 0
                        newobject.z1 = objectheight
                        newobject.x2 = objectwidth
                        newobject.z2 = objectheight
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.x1 = objectwidth
                        newobject.z1 = objectheight
                        newobject.x2 = objectwidth
                        newobject.z2 = 0
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.x1 = objectwidth
                        newobject.z1 = 0
                        newobject.x2 = 0
                        newobject.z2 = 0
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.x1 = 0
                        newobject.z1 = 0
                        newobject.x2 = 0
                        newobject.z2 = objectheight
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                    ' Z axis, or any other index: the rectangle lies in the XY plane.
                    Case Else
                        newobject.x1 = 0
                        newobject.y1 = objectheight
                        newobject.x2 = objectwidth
                        newobject.y2 = objectheight
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.x1 = objectwidth
                        newobject.y1 = objectheight
                        newobject.x2 = objectwidth
                        newobject.y2 = 0
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.x1 = objectwidth
                        newobject.y1 = 0
                        newobject.x2 = 0
                        newobject.y2 = 0
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                        newobject.x1 = 0
                        newobject.y1 = 0
                        newobject.x2 = 0
                        newobject.y2 = objectheight
                        SaveObject(newobject, 0, lastobject, False, "", False, 0)
                        AddToFigure(0, lastobject, figurecount, 0, False)
                End Select
            Else
                ' Side m runs from vertex m to vertex m + 1. The last side ends at 2π plus the
                ' half step, which is the first vertex again up to Single rounding, so the outline
                ' closes.
                For m = 0 To totalsides - 1
                    newobject.kc = 1
                    Select Case planeselection
                        Case 0
                            newobject.y1 = length * Cos(m * angleincrement + middlex)
                            newobject.z1 = length * Sin(m * angleincrement + middlex)
                            newobject.y2 = length * Cos((m + 1) * angleincrement + middlex)
                            newobject.z2 = length * Sin((m + 1) * angleincrement + middlex)
                        Case 1
                            newobject.x1 = length * Cos(m * angleincrement + middlex)
                            newobject.z1 = length * Sin(m * angleincrement + middlex)
                            newobject.x2 = length * Cos((m + 1) * angleincrement + middlex)
                            newobject.z2 = length * Sin((m + 1) * angleincrement + middlex)
                        Case Else
                            newobject.x1 = length * Cos(m * angleincrement + middlex)
                            newobject.y1 = length * Sin(m * angleincrement + middlex)
                            newobject.x2 = length * Cos((m + 1) * angleincrement + middlex)
                            newobject.y2 = length * Sin((m + 1) * angleincrement + middlex)
                    End Select
                    SaveObject(newobject, 0, lastobject, False, "", False, 0)
                    AddToFigure(0, lastobject, figurecount, 0, False)
                Next m
            End If
            ' Fill style and colour are set on the cross-section's figure row. Each face figure
            ' below gets the same values.
            Drawings(0).ObjectArray(figurecount).FillStyle = filltype
            Drawings(0).ObjectArray(figurecount).color = colorvalue
            MakeNewFigure(0, groupfigure)
            ' CheckBox2 is forced checked at load and can only be changed while fill is on. When
            ' it is checked, the front cross-section and its copy join the group along with the
            ' face figures.
            If CheckBox2.Checked Then AddToFigure(0, figurecount, groupfigure, 0, False)
            ' Copies the cross-section by objectlength along X, Y or Z for selector 0, 1 or 2 to
            ' make the far end cap. This must match the axis used for the face connectors below.
            Select Case planeselection
                Case 0
                    CopyObject(0, figurecount, objectlength, 0, 0, False, False, copyfigure, False)
                Case 1
                    CopyObject(0, figurecount, 0, objectlength, 0, False, False, copyfigure, False)
                Case Else
                    CopyObject(0, figurecount, 0, 0, objectlength, False, False, copyfigure, False)
            End Select
            If CheckBox2.Checked Then AddToFigure(0, copyfigure, groupfigure, 0, False)
            ' findex(0) holds the member count and findex(1..count) the member rows. Each side j
            ' gets its own figure: the side itself, a connector from its start to the far end, the
            ' side shifted by objectlength, and a connector from its end. Together these are the
            ' four edges of one rectangular face, which can then be filled.
            GetFigureObjects(0, 0, figurecount, findex)
            For m = 1 To findex(0)
                MakeNewFigure(0, edgefigure)
                j = findex(m)
                AddToFigure(0, j, edgefigure, 0, False)
                newobject.kc = 1
                Select Case planeselection
                    Case 0
                        newobject.x1 = Drawings(0).ObjectArray(j).x1
                        newobject.y1 = Drawings(0).ObjectArray(j).y1
                        newobject.z1 = Drawings(0).ObjectArray(j).z1
                        newobject.x2 = Drawings(0).ObjectArray(j).x1 + objectlength
                        newobject.y2 = Drawings(0).ObjectArray(j).y1
                        newobject.z2 = Drawings(0).ObjectArray(j).z1
                    Case 1
                        newobject.x1 = Drawings(0).ObjectArray(j).x1
                        newobject.y1 = Drawings(0).ObjectArray(j).y1
                        newobject.z1 = Drawings(0).ObjectArray(j).z1
                        newobject.x2 = Drawings(0).ObjectArray(j).x1
                        newobject.y2 = Drawings(0).ObjectArray(j).y1 + objectlength
                        newobject.z2 = Drawings(0).ObjectArray(j).z1
                    Case Else
                        newobject.x1 = Drawings(0).ObjectArray(j).x1
                        newobject.y1 = Drawings(0).ObjectArray(j).y1
                        newobject.z1 = Drawings(0).ObjectArray(j).z1
                        newobject.x2 = Drawings(0).ObjectArray(j).x1
                        newobject.y2 = Drawings(0).ObjectArray(j).y1
                        newobject.z2 = Drawings(0).ObjectArray(j).z1 + objectlength
                End Select
                SaveObject(newobject, 0, lastobject, False, "", False, 0)
                AddToFigure(0, lastobject, edgefigure, 0, False)
                newobject.kc = 1
                Select Case planeselection
                    Case 0
                        newobject.x1 = Drawings(0).ObjectArray(j).x1 + objectlength
                        newobject.y1 = Drawings(0).ObjectArray(j).y1
                        newobject.z1 = Drawings(0).ObjectArray(j).z1
                        newobject.x2 = Drawings(0).ObjectArray(j).x2 + objectlength
                        newobject.y2 = Drawings(0).ObjectArray(j).y2
                        newobject.z2 = Drawings(0).ObjectArray(j).z2
                    Case 1
                        newobject.x1 = Drawings(0).ObjectArray(j).x1
                        newobject.y1 = Drawings(0).ObjectArray(j).y1 + objectlength
                        newobject.z1 = Drawings(0).ObjectArray(j).z1
                        newobject.x2 = Drawings(0).ObjectArray(j).x2
                        newobject.y2 = Drawings(0).ObjectArray(j).y2 + objectlength
                        newobject.z2 = Drawings(0).ObjectArray(j).z2
                    Case Else
                        newobject.x1 = Drawings(0).ObjectArray(j).x1
                        newobject.y1 = Drawings(0).ObjectArray(j).y1
                        newobject.z1 = Drawings(0).ObjectArray(j).z1 + objectlength
                        newobject.x2 = Drawings(0).ObjectArray(j).x2
                        newobject.y2 = Drawings(0).ObjectArray(j).y2
                        newobject.z2 = Drawings(0).ObjectArray(j).z2 + objectlength
                End Select
                SaveObject(newobject, 0, lastobject, False, "", False, 0)
                AddToFigure(0, lastobject, edgefigure, 0, False)
                newobject.kc = 1
                Select Case planeselection
                    Case 0
                        newobject.x1 = Drawings(0).ObjectArray(j).x2
                        newobject.y1 = Drawings(0).ObjectArray(j).y2
                        newobject.z1 = Drawings(0).ObjectArray(j).z2
                        newobject.x2 = Drawings(0).ObjectArray(j).x2 + objectlength
                        newobject.y2 = Drawings(0).ObjectArray(j).y2
                        newobject.z2 = Drawings(0).ObjectArray(j).z2
                    Case 1
                        newobject.x1 = Drawings(0).ObjectArray(j).x2
                        newobject.y1 = Drawings(0).ObjectArray(j).y2
                        newobject.z1 = Drawings(0).ObjectArray(j).z2
                        newobject.x2 = Drawings(0).ObjectArray(j).x2
                        newobject.y2 = Drawings(0).ObjectArray(j).y2 + objectlength
                        newobject.z2 = Drawings(0).ObjectArray(j).z2
                    Case Else
                        newobject.x1 = Drawings(0).ObjectArray(j).x2
                        newobject.y1 = Drawings(0).ObjectArray(j).y2
                        newobject.z1 = Drawings(0).ObjectArray(j).z2
                        newobject.x2 = Drawings(0).ObjectArray(j).x2
                        newobject.y2 = Drawings(0).ObjectArray(j).y2
                        newobject.z2 = Drawings(0).ObjectArray(j).z2 + objectlength
                End Select
                SaveObject(newobject, 0, lastobject, False, "", False, 0)
                AddToFigure(0, lastobject, edgefigure, 0, False)
                Drawings(0).ObjectArray(edgefigure).FillStyle = filltype
                Drawings(0).ObjectArray(edgefigure).color = colorvalue
                AddToFigure(0, edgefigure, groupfigure, 0, False)
            Next m
            ' Recomputes the view centre the same way as Load, because the view may have changed
            ' since the dialog opened. The grouped figure is dropped there.
            MouseDownX = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2
            Dim ar As Single = FormMain.PictureBox1.Height / FormMain.PictureBox1.Width
            MouseDownY = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2 * ar
            DropNewObject(CurrentDrawingIndex, 0, groupfigure, MouseDownX, MouseDownY, True, groupfigure, False, True)
            ' Flags the 3D view, save state and tree view for refresh, then selects the new group
            ' so its properties and highlights show.
            Talrarel.View3dChanged(CurrentDrawingIndex) = True
            Drawings(CurrentDrawingIndex).SaveFlag = True
            Drawings(CurrentDrawingIndex).TreeViewChanged = True
            MasterControl(True)
            HighlightObject = groupfigure
            SetUpObjectDGV(groupfigure)
            SetObjectHighlights(groupfigure)
            TotalRefresh()
        Catch ex As Exception
            MessageBox.Show("An exception occured Creating Shape:" & vbCr & vbCr & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The four turnout label handlers pass 1 to 4. These match ToolButton in ValueChanged and the
    ''' Length 1, 2, 3 and Height fields.
    ''' </summary>
    Private Sub Label13_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles toLength1.Click
        On Error Resume Next
        Call TurnoutDimensionClick(1)
    End Sub

    Private Sub Label12_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles toLength2.Click
        On Error Resume Next
        Call TurnoutDimensionClick(2)
    End Sub

    Private Sub Label11_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles toLength3.Click
        On Error Resume Next
        Call TurnoutDimensionClick(3)
    End Sub

    Private Sub Label10_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles toLength4.Click
        On Error Resume Next
        Call TurnoutDimensionClick(4)
    End Sub

    ''' <summary>
    ''' Builds a turnout figure of three lines at the view centre: a straight run of length2, the
    ''' rest of the straight run up to length3, and a diverging line from the end of the first run
    ''' to a point length1 from the start and height to the side. For example, with lengths 60, 20,
    ''' 50 and height 8 from (0,0), the lines are (0,0)-(20,0), (20,0)-(50,0) and (20,0)-(60,8).
    ''' </summary>
    Private Sub Button6_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button6.Click
        Dim length1 As Single
        Dim length2 As Single
        Dim length3 As Single
        Dim height As Single
        Try
            Dim newobject As ObjectType
            Dim result As Integer
            Dim totalobjects As Integer
            Dim figureindex As Integer
            Dim figureobjects() As Integer = New Integer(0) {}
            Dim boxlimits As BoxType
            length1 = GetTextSingle(toLength1.Text)
            ' Each value is checked for zero before unit conversion. A zero in any field stops the
            ' build before undo is saved; negative values are not rejected here.
            If length1 = 0 Then
                Beep()
                result = MsgBox("You have not entered a value for Length 1.", MsgBoxStyle.Critical, "Turnout Builder")
                Exit Sub
            End If
            length2 = GetTextSingle(toLength2.Text)
            If length2 = 0 Then
                Beep()
                result = MsgBox("You have not entered a value for Length 2.", MsgBoxStyle.Critical, "Turnout Builder")
                Exit Sub
            End If
            length3 = GetTextSingle(toLength3.Text)
            If length3 = 0 Then
                Beep()
                result = MsgBox("You have not entered a value for Length 3.", MsgBoxStyle.Critical, "Turnout Builder")
                Exit Sub
            End If
            height = GetTextSingle(toLength4.Text)
            If height = 0 Then
                Beep()
                result = MsgBox("You have not entered a value for the Height.", MsgBoxStyle.Critical, "Turnout Builder")
                Exit Sub
            End If
            ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, length1, length1)
            ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, length2, length2)
            ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, length3, length3)
            ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, height, height)
            ' Stores the converted values, in internal units, so Load can show them the next time
            ' the dialog opens.
            ShapeBuildertoLength1 = length1
            ShapeBuildertoLength2 = length2
            ShapeBuildertoLength3 = length3
            ShapeBuildertoLength4 = height
            SaveUndoAction("Turnout Builder")
            CursorX = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2
            Dim ar As Single = FormMain.PictureBox1.Height / FormMain.PictureBox1.Width
            CursorY = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2 * ar
            ' Builds the turnout straight into the current drawing (last SaveObject argument) at
            ' the view centre, with z = 0, so no scratch drawing or drop step is needed.
            newobject.x1 = CursorX
            newobject.y1 = CursorY
            newobject.x2 = newobject.x1 + length2
            newobject.y2 = newobject.y1
            newobject.z1 = 0
            newobject.z2 = 0
            newobject.kc = 1
            SaveObject(newobject, 0, totalobjects, False, "", True, CurrentDrawingIndex)
            ' figureobjects slot 0 stays unused. Each saved row is appended and later added to the
            ' figure from index 1.
            ReDim Preserve figureobjects(UBound(figureobjects) + 1)
            figureobjects(UBound(figureobjects)) = totalobjects
            newobject.x1 = newobject.x2
            newobject.y1 = newobject.y2
            newobject.x2 = newobject.x1 + length3 - length2
            newobject.y2 = newobject.y1
            SaveObject(newobject, 0, totalobjects, False, "", True, CurrentDrawingIndex)
            ReDim Preserve figureobjects(UBound(figureobjects) + 1)
            figureobjects(UBound(figureobjects)) = totalobjects
            ' x1 and y1 still hold the end of the first run, because only x2 and y2 change here,
            ' so the diverging line starts where the straight runs meet.
            newobject.x2 = newobject.x1 + length1 - length2
            newobject.y2 = newobject.y1 + height
            SaveObject(newobject, 0, totalobjects, False, "", True, CurrentDrawingIndex)
            ReDim Preserve figureobjects(UBound(figureobjects) + 1)
            figureobjects(UBound(figureobjects)) = totalobjects
            MakeNewFigure(CurrentDrawingIndex, figureindex)
            For result = 1 To UBound(figureobjects)
                AddToFigure(CurrentDrawingIndex, figureobjects(result), figureindex, 0, False)
            Next result
            ' Locked = 2 and the name "Turnout" are what Load and Button7 search for, so this
            ' figure appears in the yard builder's list the next time the list is built.
            Drawings(CurrentDrawingIndex).ObjectArray(figureindex).Locked = 2
            Drawings(CurrentDrawingIndex).ObjectArray(figureindex).FontName = "Turnout"
            GetObjectBox(0, CurrentDrawingIndex, boxlimits, figureindex)
            DrawWindowMultiple(boxlimits, False, True)
            Talrarel.View3dChanged(CurrentDrawingIndex) = True
            Drawings(CurrentDrawingIndex).SaveFlag = True
            Drawings(CurrentDrawingIndex).TreeViewChanged = True
            MasterControl(True)
            HighlightObject = figureindex
            SetUpObjectDGV(HighlightObject)
            SetObjectHighlights(HighlightObject)
            TotalRefresh()
        Catch ex As Exception
            MessageBox.Show("An exception occured Creating Turnout:" & vbCr & vbCr & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the floating editor over one turnout label. If the editor is already showing for
    ''' another label, its value is committed first. Tool index 2 tells ValueChanged to write into
    ''' the turnout labels. If the label text is not numeric, CSng fails, the error is skipped, and
    ''' the editor opens with 0.
    ''' </summary>
    Private Sub TurnoutDimensionClick(ByVal index As Integer)
        On Error Resume Next
        If TextFtIn1.Visible Then TextFtIn1_ValueChanged(0, Nothing)
        Dim InitialText As Single
        Dim InitialX As Integer
        Dim InitialY As Integer
        Select Case index
            Case 1
                InitialX = TabControl1.Left + Turnout.Left + toLength1.Left
                InitialY = TabControl1.Left + Turnout.Top + toLength1.Top
                InitialText = CSng(toLength1.Text)
            Case 2
                InitialX = TabControl1.Left + Turnout.Left + toLength2.Left
                InitialY = TabControl1.Left + Turnout.Top + toLength2.Top
                InitialText = CSng(toLength2.Text)
            Case 3
                InitialX = TabControl1.Left + Turnout.Left + toLength3.Left
                InitialY = TabControl1.Left + Turnout.Top + toLength3.Top
                InitialText = CSng(toLength3.Text)
            Case 4
                InitialX = TabControl1.Left + Turnout.Left + toLength4.Left
                InitialY = TabControl1.Left + Turnout.Top + toLength4.Top
                InitialText = CSng(toLength4.Text)
        End Select
        With TextFtIn1
            .Zero()
            .Style = 1
            .ToolIndex = 2
            .ToolButton = index
            .UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
            .Left = InitialX
            .Top = InitialY
            .Text = InitialText.ToString
            .Visible = True
            .Focus()
            .SelectAll()
        End With
    End Sub

    ''' <summary>
    ''' Builds a yard. It copies the selected turnout NumericUpDown2.Value times, shifting each copy
    ''' along one line direction and fitting it to the previous one. It can join successive copies
    ''' with connecting lines, add yard lines of the given length, and close the far side with a
    ''' final line and fillet. Everything is grouped and centred in the view.
    ''' </summary>
    Private Sub Button8_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button8.Click
        Dim length As Double
        Dim result As Integer
        Dim newlength As Single
        Dim findex() As Integer = New Integer(0) {}
        Dim lastobjects() As Integer = New Integer(0) {}
        Dim lastobjects2() As Integer = New Integer(0) {}
        Dim turnoutcoords As TurnoutCoordsType
        Dim yardlength As Single
        Dim yardoffset As Single
        Dim totalturnouts As Integer
        Dim turnoutindex As Integer
        Dim turnoutobject As Integer
        Dim minimumoffset As Boolean
        Dim lineangle As Single
        Dim turnoutangle As Single
        Dim xtransx As Single
        Dim xtransy As Single
        Dim ytransx As Single
        Dim ytransy As Single
        Dim dx As Single
        Dim dy As Single
        Dim picklength As Single
        Dim overlap As Double
        Dim yardx As Single
        Dim yardy As Single
        Dim pickx As Single
        Dim picky As Single
        Dim lastline As Integer
        Dim newline As Integer
        Dim newobject As ObjectType
        Dim newangle As Single
        Dim nextx As Single
        Dim nexty As Single
        Dim fillet1 As Integer
        Dim prevturnout As Integer
        Dim prevturnoutend As Integer
        Dim l As Integer
        Dim dragsaveholdcolor As Integer
        Dim saveturnoutrow As Integer
        Dim figureobject As Integer
        Dim ar As Single
        Dim yardbox As BoxType
        Dim boxlimits As BoxType
        Try
            If ListBox1.SelectedIndex = -1 Then
                result = MsgBox("You have not selected a turnout type in the list box.", MsgBoxStyle.Exclamation, "Yard Builder")
                Exit Sub
            End If
            ' length is reused only for these zero checks. A zero offset is accepted when minimum
            ' spacing is checked, because the offset is then calculated.
            length = GetTextSingle(Me.YardLength.Text)
            If length = 0 Then
                Beep()
                result = MsgBox("You have not entered a value for the Length.", MsgBoxStyle.Exclamation, "Yard Builder")
                Exit Sub
            End If
            length = GetTextSingle(YardSpacing.Text)
            If length = 0 And (CheckBox3.Checked = False) Then
                Beep()
                result = MsgBox("You have not entered a value for the Offset.", MsgBoxStyle.Exclamation, "Yard Builder")
                Exit Sub
            End If
            LastYardBuilder(3) = NumericUpDown2.Value
            ' Placeholder text leaves the value at 0. A yard length of 0 means no yard lines or
            ' closing fillet are drawn.
            If Me.YardLength.Text <> "Length" Then
                yardlength = GetTextSingle(Me.YardLength.Text)
                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, yardlength, yardlength)
            End If
            If YardSpacing.Text <> "Offset" Then
                yardoffset = GetTextSingle(YardSpacing.Text)
                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, yardoffset, yardoffset)
            End If
            ShapeBuilderYardLength = yardlength
            ShapeBuilderYardSpacing = yardoffset
            ShapeBuilderMinimumSpacing = CheckBox3.Checked
            ' List index i maps to turnoutrows(i + 1). When the list came from a file,
            ' CopyTurnoutFile is handed that row and returns the row used from then on as the
            ' turnout in the current drawing.
            prevturnout = turnoutrows(ListBox1.SelectedIndex + 1)
            If UseTurnoutFile Then
                saveturnoutrow = prevturnout
                CopyTurnoutFile(saveturnoutrow, 0, 0)
                prevturnout = saveturnoutrow
            End If
            GetFigureObjects(0, CurrentDrawingIndex, prevturnout, findex)
            GetTurnoutCoords(prevturnout, turnoutcoords)
            ' findex(2) is the figure's second member. For a figure built by Button6 this is the
            ' continuation of the straight run.
            prevturnoutend = findex(2)

            foundpointx = turnoutcoords.x3
            foundpointy = turnoutcoords.y3
            ' lineangle, the direction CalcCircleAngle gives for the turnout's points 3 and 2, is
            ' the single direction along which every copy and the final yard line are shifted.
            CalcCircleAngle(turnoutcoords.x3, turnoutcoords.y3, turnoutcoords.x2, turnoutcoords.y2, lineangle)
            minimumoffset = CheckBox3.Checked

            lp = prevturnout
            lq = prevturnoutend
            GetTurnoutCoords(prevturnout, turnoutcoords)
            CalcTurnoutAngle(prevturnout, turnoutangle)
            ' picklength is the distance between points 1 and 3, and picklength ×
            ' |sin(turnoutangle)| is the sideways spread of the turnout. With minimum spacing this
            ' spread becomes the offset. Otherwise a smaller entered offset only triggers a
            ' warning. For example, picklength 40 and angle 0.1 rad give a spread of about 3.99.
            dx = turnoutcoords.x1 - turnoutcoords.x3
            dy = turnoutcoords.y1 - turnoutcoords.y3
            picklength = System.Math.Sqrt(dx * dx + dy * dy)
            If minimumoffset Then
                yardoffset = System.Math.Abs(picklength * System.Math.Sin(turnoutangle))
            Else
                overlap = System.Math.Abs(picklength * System.Math.Sin(turnoutangle))
                If overlap > yardoffset Then
                    Beep()
                    result = MsgBox("Warning: The Turnouts overlap using the specified yard line offset.", MsgBoxStyle.Exclamation, "Yard Builder")
                End If
            End If
            SaveUndoAction("Yard Builder")
            ' From a file, the first pass uses the copied turnout itself and later passes copy it.
            ' Otherwise every pass copies the picked turnout, so the original is never moved.
            For turnoutindex = 1 To CInt(NumericUpDown2.Value)
                If UseTurnoutFile Then
                    If turnoutindex > 1 Then
                        CopyObject(CurrentDrawingIndex, prevturnout, 0, 0, 0, False, False, saveturnoutrow, False)
                    Else
                        saveturnoutrow = prevturnout
                    End If
                Else
                    CopyObject(CurrentDrawingIndex, prevturnout, 0, 0, 0, False, False, saveturnoutrow, False)
                End If
                GetFigureObjects(0, CurrentDrawingIndex, saveturnoutrow, findex)
                ' Moves every member of the copy onto the drawing's current layer.
                For l = 1 To findex(0)
                    totalturnouts = findex(l)
                    Drawings(CurrentDrawingIndex).ObjectArray(totalturnouts).layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                Next l
                ReDim Preserve lastobjects(UBound(lastobjects) + 1)
                lastobjects(UBound(lastobjects)) = saveturnoutrow
                ' Minimum spacing: the shift is the previous turnout's span from point 2 to point
                ' 3 (point 4 when turnoutobject is 1), plus the new copy's span from point 1 to
                ' point 2, applied along lineangle.
                If minimumoffset Then
                    GetTurnoutCoords(prevturnout, turnoutcoords)
                    If turnoutobject = 1 Then
                        dx = System.Math.Abs(turnoutcoords.x2 - turnoutcoords.X4)
                        dy = System.Math.Abs(turnoutcoords.y2 - turnoutcoords.Y4)
                    Else
                        dx = System.Math.Abs(turnoutcoords.x2 - turnoutcoords.x3)
                        dy = System.Math.Abs(turnoutcoords.y2 - turnoutcoords.y3)
                    End If
                    newlength = System.Math.Sqrt(dx * dx + dy * dy)
                    GetTurnoutCoords(saveturnoutrow, turnoutcoords)
                    dx = System.Math.Abs(turnoutcoords.x2 - turnoutcoords.x1)
                    dy = System.Math.Abs(turnoutcoords.y2 - turnoutcoords.y1)
                    length = System.Math.Sqrt(dx * dx + dy * dy)
                    newlength = newlength + length
                    xtransx = System.Math.Cos(lineangle) * newlength
                    xtransy = System.Math.Sin(lineangle) * newlength
                Else
                    ' Entered offset: the shift along the line is offset / |sin(angle)|, which
                    ' gives a sideways separation equal to the offset. For example, offset 5 at
                    ' 0.1 rad gives a shift of about 50.1. A zero angle gives no shift instead of
                    ' dividing by zero.
                    CalcTurnoutAngle(prevturnout, turnoutangle)
                    If turnoutangle = 0 Then
                        newlength = 0
                    Else
                        newlength = System.Math.Abs(yardoffset / System.Math.Sin(turnoutangle))
                    End If
                    xtransx = (System.Math.Cos(lineangle) * newlength)
                    xtransy = (System.Math.Sin(lineangle) * newlength)
                End If
                ' The shift from the copy's own angle is used for every pass after the first. The
                ' first pass uses the value just computed from the previous turnout.
                CalcTurnoutAngle(saveturnoutrow, turnoutangle)
                If turnoutangle = 0 Then
                    newlength = 0
                Else
                    newlength = System.Math.Abs(yardoffset / System.Math.Sin(turnoutangle))
                End If
                ytransx = (System.Math.Cos(lineangle) * newlength)
                ytransy = (System.Math.Sin(lineangle) * newlength)
                ' The copy is fitted against the previous turnout (lp, lq). The previous turnout's
                ' point 2 then serves as the anchor for placing the copy.
                TurnoutFitToLine(lp, lq, saveturnoutrow, 0, 0, 0)
                GetTurnoutCoords(lp, turnoutcoords)
                nextx = turnoutcoords.x2
                nexty = turnoutcoords.y2
                If turnoutindex = 1 Then
                    dx = xtransx
                    dy = xtransy
                Else
                    dx = ytransx
                    dy = ytransy
                End If

                GetTurnoutCoords(saveturnoutrow, turnoutcoords)
                ' Translation that puts the copy's point 2 at the anchor plus the chosen shift.
                ' For example, anchor (100,0), shift (50,0) and copy point 2 at (30,5) give a
                ' translation of (120,−5).
                xtransx = nextx + dx - turnoutcoords.x2
                xtransy = nexty + dy - turnoutcoords.y2
                GetFigureObjects(0, CurrentDrawingIndex, saveturnoutrow, findex)
                For l = 1 To findex(0)
                    totalturnouts = findex(l)
                    ' Each member is shifted and saved back to its own row with mode 1. Mode 0,
                    ' used elsewhere here, is for objects that are new.
                    newobject = Drawings(CurrentDrawingIndex).ObjectArray(totalturnouts)
                    AddDxyToObject(newobject, xtransx, xtransy, 0)
                    SaveObject(newobject, 1, totalturnouts, False, "", False, CurrentDrawingIndex)
                Next l
                ' Recomputes the bounding box stored on the copy's figure row after its members
                ' moved.
                GetMaxObjectSize(FormMain.PictureBox1, CurrentDrawingIndex, saveturnoutrow, Drawings(CurrentDrawingIndex).ObjectArray(saveturnoutrow).bx1, Drawings(CurrentDrawingIndex).ObjectArray(saveturnoutrow).by1, Drawings(CurrentDrawingIndex).ObjectArray(saveturnoutrow).bz1, Drawings(CurrentDrawingIndex).ObjectArray(saveturnoutrow).bx2, Drawings(CurrentDrawingIndex).ObjectArray(saveturnoutrow).by2, Drawings(CurrentDrawingIndex).ObjectArray(saveturnoutrow).bz2)
                ' New lines take the layer and style of the copy's first member, so yard lines
                ' match the turnout's track.
                lastline = findex(1)
                ' With an entered offset, every copy after the first is joined by a line from the
                ' previous turnout's point 3 to its own point 1.
                If (Not minimumoffset) And (turnoutindex > 1) Then
                    GetTurnoutCoords(lp, turnoutcoords)
                    pickx = turnoutcoords.x3
                    picky = turnoutcoords.y3
                    GetTurnoutCoords(saveturnoutrow, turnoutcoords)
                    newobject.x1 = pickx
                    newobject.y1 = picky
                    newobject.x2 = turnoutcoords.x1
                    newobject.y2 = turnoutcoords.y1
                    newobject.kc = 1
                    SaveObject(newobject, 0, newline, False, "", False, CurrentDrawingIndex)
                    Drawings(CurrentDrawingIndex).ObjectArray(newline).layer = Drawings(CurrentDrawingIndex).ObjectArray(lastline).layer
                    Drawings(CurrentDrawingIndex).ObjectArray(newline).Style = Drawings(CurrentDrawingIndex).ObjectArray(lastline).Style
                    ReDim Preserve lastobjects2(UBound(lastobjects2) + 1)
                    lastobjects2(UBound(lastobjects2)) = newline
                End If
                ' Advances the previous-turnout pair to this copy before the next pass.
                lp = saveturnoutrow
                lq = findex(2)
                ' A yard line of yardlength starts at the copy's point 4, in the direction
                ' CalcCircleAngle gives for points 4 and 2.
                If yardlength > 0 Then
                    GetTurnoutCoords(lp, turnoutcoords)
                    CalcCircleAngle(turnoutcoords.X4, turnoutcoords.Y4, turnoutcoords.x2, turnoutcoords.y2, newangle)
                    newobject.x1 = turnoutcoords.X4
                    newobject.y1 = turnoutcoords.Y4
                    newobject.x2 = turnoutcoords.X4 + yardlength * System.Math.Cos(newangle)
                    newobject.y2 = turnoutcoords.Y4 + yardlength * System.Math.Sin(newangle)
                    newobject.kc = 1
                    SaveObject(newobject, 0, newline, False, "", False, CurrentDrawingIndex)
                    Drawings(CurrentDrawingIndex).ObjectArray(newline).layer = Drawings(CurrentDrawingIndex).ObjectArray(lastline).layer
                    Drawings(CurrentDrawingIndex).ObjectArray(newline).Style = Drawings(CurrentDrawingIndex).ObjectArray(lastline).Style
                    ReDim Preserve lastobjects2(UBound(lastobjects2) + 1)
                    lastobjects2(UBound(lastobjects2)) = newline
                End If
            Next turnoutindex
            ' After the last copy, one more yard line is placed one shift beyond the last
            ' turnout's point 2 and filleted to that turnout's second member. findex still holds
            ' the last copy's members at this point. ToolSetup.FoundObject1/2 and foundpointx/y
            ' are set first because Fillet2 is given them.
            If yardlength > 0 Then
                CalcTurnoutAngle(lp, turnoutangle)
                newlength = System.Math.Abs(yardoffset / System.Math.Sin(turnoutangle))
                xtransx = (System.Math.Cos(lineangle) * newlength)
                xtransy = (System.Math.Sin(lineangle) * newlength)
                GetTurnoutCoords(lp, turnoutcoords)
                CalcCircleAngle(turnoutcoords.X4, turnoutcoords.Y4, turnoutcoords.x2, turnoutcoords.y2, newangle)
                newobject.x1 = turnoutcoords.x2 + xtransx
                newobject.y1 = turnoutcoords.y2 + xtransy
                newobject.x2 = turnoutcoords.x2 + xtransx + yardlength * System.Math.Cos(newangle)
                newobject.y2 = turnoutcoords.y2 + xtransy + yardlength * System.Math.Sin(newangle)
                newobject.kc = 1
                SaveObject(newobject, 0, newline, False, "", False, CurrentDrawingIndex)
                Drawings(CurrentDrawingIndex).ObjectArray(newline).layer = Drawings(CurrentDrawingIndex).ObjectArray(lastline).layer
                Drawings(CurrentDrawingIndex).ObjectArray(newline).Style = Drawings(CurrentDrawingIndex).ObjectArray(lastline).Style
                dx = newobject.x2 - newobject.x1
                dy = newobject.y2 - newobject.y1
                nextx = newobject.x2
                nexty = newobject.y2
                ToolSetup.FoundObject1 = newline

                yardx = turnoutcoords.x2
                yardy = turnoutcoords.y2
                ToolSetup.FoundObject2 = findex(2)

                foundpointx = turnoutcoords.x3
                foundpointy = turnoutcoords.y3
                Fillet2(True, nextx, nexty, yardx, yardy, newobject, ToolSetup.FoundObject1, ToolSetup.FoundObject2, 0)

                ' The object passed to Fillet2 is then saved as a new row for the fillet and added
                ' to the yard's extra lines.
                SaveObject(newobject, 0, fillet1, False, "", False, CurrentDrawingIndex)
                ReDim Preserve lastobjects2(UBound(lastobjects2) + 1)
                lastobjects2(UBound(lastobjects2)) = fillet1
                Drawings(CurrentDrawingIndex).ObjectArray(fillet1).layer = Drawings(CurrentDrawingIndex).ObjectArray(lastline).layer
                Drawings(CurrentDrawingIndex).ObjectArray(fillet1).Style = Drawings(CurrentDrawingIndex).ObjectArray(lastline).Style
                newobject = Drawings(CurrentDrawingIndex).ObjectArray(newline)
                ' Finds which fillet end touches point 3 (city-block distance under 0.00001) and
                ' moves the yard line's end to the other fillet end. Its start is then placed dx,
                ' dy beyond that point, so the line keeps its length and runs the opposite way. A
                ' line with |dx| + |dy| of 0.001 or less is deleted instead of saved.
                If (System.Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(fillet1).x1 - foundpointx) + System.Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(fillet1).y1 - foundpointy)) < 0.00001 Then
                    newobject.x2 = Drawings(CurrentDrawingIndex).ObjectArray(fillet1).x2
                    newobject.y2 = Drawings(CurrentDrawingIndex).ObjectArray(fillet1).y2
                Else
                    newobject.x2 = Drawings(CurrentDrawingIndex).ObjectArray(fillet1).x1
                    newobject.y2 = Drawings(CurrentDrawingIndex).ObjectArray(fillet1).y1
                End If
                newobject.x1 = newobject.x2 + dx
                newobject.y1 = newobject.y2 + dy
                If (System.Math.Abs(newobject.x1 - newobject.x2) + System.Math.Abs(newobject.y1 - newobject.y2)) > 0.001 Then
                    SaveObject(newobject, 1, newline, False, "", False, CurrentDrawingIndex)
                    ReDim Preserve lastobjects2(UBound(lastobjects2) + 1)
                    lastobjects2(UBound(lastobjects2)) = newline
                Else
                    DeleteObject(CurrentDrawingIndex, newline, False, False, 0)
                End If
            End If
            dragsaveholdcolor = Talrarel.FigureHighlightColor
            ' Groups every turnout copy and yard line. Locked = 1 marks the yard figure, so the
            ' turnout scans, which look for Locked = 2, do not list it.
            MakeNewFigure(CurrentDrawingIndex, figureobject)
            For l = 1 To UBound(lastobjects)
                AddToFigure(CurrentDrawingIndex, lastobjects(l), figureobject, 0, False)
            Next l
            For l = 1 To UBound(lastobjects2)
                AddToFigure(CurrentDrawingIndex, lastobjects2(l), figureobject, 0, False)
            Next l
            Drawings(CurrentDrawingIndex).ObjectArray(figureobject).Locked = 1
            GetObjectBox(0, CurrentDrawingIndex, yardbox, figureobject)
            ar = FormMain.PictureBox1.Height / FormMain.PictureBox1.Width
            foundpointx = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2
            foundpointy = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 2 * ar
            ' Moves the yard so its bounding-box centre sits at the view centre. For example, a
            ' box spanning x 10 to 50 has its centre at 30; with the view centre at 100, dx = −(10
            ' − 100 + 20) = 70.
            dx = -(yardbox.x1 - foundpointx + System.Math.Abs(yardbox.x2 - yardbox.x1) / 2)
            dy = -(yardbox.y1 - foundpointy + System.Math.Abs(yardbox.y2 - yardbox.y1) / 2)
            MoveObject(CurrentDrawingIndex, figureobject, dx, dy, 0, False, False)
            Talrarel.View3dChanged(CurrentDrawingIndex) = True
            Drawings(CurrentDrawingIndex).SaveFlag = True
            Drawings(CurrentDrawingIndex).TreeViewChanged = True
            MasterControl(True)
            HighlightObject = figureobject
            GetObjectBox(0, CurrentDrawingIndex, boxlimits, HighlightObject)
            DrawWindowMultiple(boxlimits, False, True)
            TotalRefresh()
            SetUpObjectDGV(HighlightObject)
            SetObjectHighlights(HighlightObject)
        Catch ex As Exception
            MessageBox.Show("An exception occured Creating Yard:" & vbCr & vbCr & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Yard labels use 1 for length and 2 for offset, matching ToolButton under tool index 3.
    ''' </summary>
    Private Sub Label21_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles YardLength.Click
        Call DimensionClickYard(1)
    End Sub

    Private Sub Label20_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles YardSpacing.Click
        Call DimensionClickYard(2)
    End Sub

    ''' <summary>
    ''' After the list is cleared the index is −1, so reading the item fails and the error is
    ''' skipped, leaving the label unchanged.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        On Error Resume Next
        Label17.Text = ListBox1.Items(ListBox1.SelectedIndex)
    End Sub


    ''' <summary>
    ''' Loads turnouts from a drawing file into slot 11. A cancelled or failed read leaves the
    ''' current list untouched. Only objects with kc = 6 and Locked = 2 are listed, with the same
    ''' naming and duplicate rules as Load. Setting UseTurnoutFile makes Button8 pass the chosen row
    ''' through CopyTurnoutFile.
    ''' </summary>
    Private Sub Button7_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button7.Click
        Dim newturnoutfile As Boolean
        Dim filename As String = ""
        Dim objectindex As Integer
        Dim l As Integer
        Dim turnoutname As String
        Dim newname As Boolean
        On Error Resume Next

        GetFileName(1, 4, newturnoutfile, filename)
        If newturnoutfile = True Then Exit Sub
        ReadDrawing(0, filename, 11, newturnoutfile, False, False, True, False)
        If newturnoutfile = True Then Exit Sub

        ReDim turnoutrows(0)
        ReDim turnoutnames(0)
        ListBox1.Items.Clear()

        For objectindex = 1 To UBound(Drawings(11).ObjectArray)
            If Drawings(11).ObjectArray(objectindex).kc = 6 Then
                If Drawings(11).ObjectArray(objectindex).Locked = 2 Then
                    turnoutname = Drawings(11).ObjectArray(objectindex).FontName
                    If LTrim(turnoutname) = "" Then turnoutname = "Un-named Turnout"
                    newname = True
                    For l = 1 To UBound(turnoutnames)
                        If turnoutname = turnoutnames(l) Then
                            newname = False
                            Exit For
                        End If
                    Next l
                    If newname Then
                        ListBox1.Items.Add(turnoutname)
                        ReDim Preserve turnoutrows(UBound(turnoutrows) + 1)
                        turnoutrows(UBound(turnoutrows)) = objectindex
                        ReDim Preserve turnoutnames(UBound(turnoutnames) + 1)
                        turnoutnames(UBound(turnoutnames)) = turnoutname
                    End If
                End If
            End If
        Next objectindex

        If ListBox1.Items.Count > 0 Then ListBox1.SelectedIndex = 0

        UseTurnoutFile = True
    End Sub

    ''' <summary>
    ''' Colour and group controls are usable only while fill is on. Button4.Enabled accepts 0
    ''' because it converts to False under Option Strict Off.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged_1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CheckBox1.CheckedChanged
        On Error Resume Next
        If CheckBox1.Checked Then
            Label5.Enabled = True
            PictureBox2.Enabled = True
            Button4.Enabled = True
            CheckBox2.Enabled = True
        Else
            Label5.Enabled = False
            PictureBox2.Enabled = False
            Button4.Enabled = 0
            CheckBox2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' The picked colour is applied only when GetColor returns a value below 1. An opaque colour's
    ''' ARGB value is negative as an Integer, so it passes; a positive result leaves the swatch as
    ''' it was.
    ''' </summary>
    Private Sub Button4_Click_1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Button4.Click
        Dim newcolor As Integer
        Dim screencolor As Integer
        On Error Resume Next

        screencolor = PictureBox2.BackColor.ToArgb
        newcolor = GetColor(screencolor)
        If newcolor < 1 Then PictureBox2.BackColor = Color.FromArgb(newcolor)
    End Sub

    ''' <summary>
    ''' Four sides switches to the rectangle diagram (PictureBox3) and shows the height label. Any
    ''' other count shows the polygon diagram, where only length and width apply.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged_1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles NumericUpDown1.ValueChanged

        On Error Resume Next

        If NumericUpDown1.Value = 4 Then
            HeightS.Visible = True
            PictureBox1.Visible = False
            PictureBox3.Visible = True
        Else
            HeightS.Visible = False
            PictureBox1.Visible = True
            PictureBox3.Visible = False
        End If
    End Sub


    Private Sub ShapeBuilder_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        DrawGradientFill(e.Graphics)
    End Sub

    ''' <summary>
    ''' Cylinder version of the label editor opener. It commits any open edit, places the editor
    ''' over the clicked label, and tags it with tool index 1 so ValueChanged updates LengthS,
    ''' WidthS or HeightS.
    ''' </summary>
    Private Sub DimensionClick(ByVal index As Integer)
        On Error Resume Next
        If TextFtIn1.Visible Then TextFtIn1_ValueChanged(0, Nothing)
        Dim InitialText As Single
        Dim InitialX As Integer
        Dim InitialY As Integer
        Select Case index
            Case 1
                InitialX = TabControl1.Left + Cylinder.Left + LengthS.Left
                InitialY = TabControl1.Left + Cylinder.Top + LengthS.Top
                InitialText = CSng(LengthS.Text)
            Case 2
                InitialX = TabControl1.Left + Cylinder.Left + WidthS.Left
                InitialY = TabControl1.Left + Cylinder.Top + WidthS.Top
                InitialText = CSng(WidthS.Text)
            Case 3
                InitialX = TabControl1.Left + Cylinder.Left + HeightS.Left
                InitialY = TabControl1.Left + Cylinder.Top + HeightS.Top
                InitialText = CSng(HeightS.Text)
        End Select
        With TextFtIn1
            .Zero()
            .Style = 1
            .ToolIndex = 1
            .ToolButton = index
            .UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
            .Left = InitialX
            .Top = InitialY
            .Text = InitialText.ToString
            .Visible = True
            .Focus()
            .SelectAll()
        End With
    End Sub
    ''' <summary>
    ''' Yard version of the label editor opener, with tool index 3 so ValueChanged writes to
    ''' YardLength or YardSpacing.
    ''' </summary>
    Private Sub DimensionClickYard(ByVal index As Integer)
        On Error Resume Next
        If TextFtIn1.Visible Then TextFtIn1_ValueChanged(0, Nothing)
        Dim InitialText As Single
        Dim InitialX As Integer
        Dim InitialY As Integer
        Select Case index
            Case 1
                InitialX = TabControl1.Left + Yard.Left + YardLength.Left
                InitialY = TabControl1.Left + Cylinder.Top + YardLength.Top
                InitialText = CSng(YardLength.Text)
            Case 2
                InitialX = TabControl1.Left + Yard.Left + YardSpacing.Left
                InitialY = TabControl1.Left + Yard.Top + YardSpacing.Top
                InitialText = CSng(YardSpacing.Text)
        End Select
        With TextFtIn1
            .Zero()
            .Style = 1
            .ToolIndex = 3
            .ToolButton = index
            .UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
            .Left = InitialX
            .Top = InitialY
            .Text = InitialText.ToString
            .Visible = True
            .Focus()
            .SelectAll()
        End With
    End Sub
    ''' <summary>
    ''' Copies the entered value, in drawing units, to the label the editor was opened for.
    ''' Conversion to internal units happens only when building. The value is also recorded in
    ''' LastYardBuilder at the tab's ToolIndex, except for the yard tab, whose slot holds the
    ''' turnout count.
    ''' </summary>
    Private Sub TextFtIn1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextFtIn1.ValueChanged
        Dim EnteredValue As Single
        Dim NewDimensionTotal As Single = 0
        NewDimensionTotal = TextFtIn1.Value
        ' Clamps the entry to between 0.0000001 and 9999999. For example, −3 becomes 0.0000001 and
        ' 12,000,000 becomes 9999999, so an edited label never holds zero or a negative value.
        If NewDimensionTotal < 0.0000001 Then
            NewDimensionTotal = 0.0000001
        End If
        If NewDimensionTotal > 9999999 Then
            NewDimensionTotal = 9999999
        End If
        EnteredValue = NewDimensionTotal

        If TextFtIn1.ToolIndex <> 3 Then LastYardBuilder(TextFtIn1.ToolIndex) = EnteredValue
        Select Case TextFtIn1.ToolIndex
            Case 1 '' cylinder builder
                Select Case TextFtIn1.ToolButton
                    Case 1
                        LengthS.Text = StrgNum(EnteredValue)
                    Case 2
                        WidthS.Text = StrgNum(EnteredValue)
                    Case 3
                        HeightS.Text = StrgNum(EnteredValue)
                End Select

            Case 2
                Select Case TextFtIn1.ToolButton
                    Case 1
                        toLength1.Text = StrgNum(EnteredValue)
                    Case 2
                        toLength2.Text = StrgNum(EnteredValue)
                    Case 3
                        toLength3.Text = StrgNum(EnteredValue)
                    Case 4
                        toLength4.Text = StrgNum(EnteredValue)
                End Select

            Case 3 '' yard builder
                Select Case TextFtIn1.ToolButton
                    Case 1
                        YardLength.Text = StrgNum(EnteredValue)
                    Case 2
                        YardSpacing.Text = StrgNum(EnteredValue)
                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Clicking the form, a tab page or a diagram hides the editor and commits its value. Clicking
    ''' another dimension label commits the value too, but moves the editor rather than hiding it.
    ''' </summary>
    Private Sub ShapeBuilder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click, Cylinder.Click, PictureBox1.Click, Turnout.Click, PictureBox4.Click, Yard.Click, PictureBox5.Click
        If TextFtIn1.Visible Then
            TextFtIn1.Visible = False
            TextFtIn1_ValueChanged(0, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' With minimum spacing on, the offset is calculated from the turnout, so its label cannot be
    ''' edited.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked = True Then
            YardSpacing.Enabled = False
        Else
            YardSpacing.Enabled = True
        End If
    End Sub

    Private Sub ShapeBuilder_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub
End Class
