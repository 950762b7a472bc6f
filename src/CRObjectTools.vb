' Builds display strings describing an object's geometry and turns a stored drawing record into a
' CRObject. GetObjectGeometry first runs the shared grade calculation to set Grade and the 2D
' length for any object. It then branches on ObjectType to fill the type-specific outputs, from
' the line or circle routines or straight from the spiral's stored fields. Each length goes
' through ConvertToDrawingUnits with the current drawing's units before it is formatted.
Imports System.Math
Imports Gartaria.globals
Imports Gartaria.FunctionsMath
Imports Gartaria.FunctionsDraw

Module CRObjectTools

    ''' <summary>
    ''' Only Grade and Lengthxy are set for every object. Lengthxyz and Delta are set only for types
    ''' 1, 7, 2 and 3, Tangent only for type 2 and SpiralRadius only for type 3, so other outputs
    ''' keep whatever the caller passed in.
    ''' </summary>
    Public Sub GetObjectGeometry(ByVal theObject As CRObject, ByRef Lengthxy As String, ByRef Lengthxyz As String, ByRef Grade As String, ByRef Delta As String, ByRef Tangent As String, ByRef SpiralRadius As String)

        Dim SquaredDist As Single, TheDist As Single, TheLength As Single, theY As Single, theX As Single
        Dim ThisUnits As Integer, thex2 As Single, theElev As Single

        ' Returns with all objects that are charaterized by
        '  - Lengthxy       2D length of line, circle, spiral or point
        '  - Lengthxyz      3D length of line, circle or spiral
        '  - Grade          Grade percent of line or circle
        '  - Delta          Delta angle of line, circle or spiral
        '  - Tangent        Tangent length of circle
        '  - Spiral Radius  Radius at end of spiral

        ThisUnits = Drawings(CurrentDrawingIndex).DrawScreen.Units
        FunctionsMath.CalcObjectGradeEquationCR(theObject, theX, thex2, theElev)

        ' Grade is forced to 0.00 when either grade output is within 0.0001 of zero; otherwise the
        ' slope is scaled to percent, so 0.025 shows as 2.5.
        If Math.Abs(thex2) < 0.0001 Or Math.Abs(theX) < 0.0001 Then Grade = "0.00" Else Grade = FunctionsDraw.StrgNum6(thex2 * 100)
        ' The third output of the grade calculation, once converted to drawing units, becomes the
        ' 2D length.
        ConvertToDrawingUnits(ThisUnits, theElev, TheDist)
        Lengthxy = FunctionsDraw.StrgNum6(TheDist)
        Grade = LTrim(Grade)

        Select Case theObject.ObjectType
            Case 1, 7
                Dim ThisCodename As String = ""
                Dim LineLength As Single, LineDx As Single, LineDy As Single
                FunctionsMath.CalcLineData(theObject.x1, theObject.y1, theObject.z1, theObject.x2, theObject.y2, theObject.z2, LineLength, LineDx, LineDy, ThisCodename, theY, SquaredDist, theX, 0, 0)
                ConvertToDrawingUnits(ThisUnits, LineLength, TheDist)
                Lengthxyz = FunctionsDraw.StrgNum6(TheDist)
                Delta = LTrim(ThisCodename)

            Case 2
                Dim ThisCodename As String = ""
                FunctionsMath.CalcCircleData(theObject.radius, theObject.x3, theObject.y3, theObject.x1, theObject.y1, theObject.z1, theObject.BetaPC, theObject.BetaPT, theObject.x2, theObject.y2, theObject.z2, theElev, ThisCodename, TheLength)
                ' The 3D arc length is the hypotenuse of the horizontal length from CalcCircleData
                ' and the theX value from the grade calculation, so 30 and 40 give 50.
                TheDist = Sqrt(theElev * theElev + theX * theX)
                ConvertToDrawingUnits(ThisUnits, TheDist, theElev)
                Lengthxyz = FunctionsDraw.StrgNum6(theElev)
                Delta = LTrim(ThisCodename)
                ConvertToDrawingUnits(ThisUnits, TheLength, theElev)
                Tangent = FunctionsDraw.StrgNum6(theElev)

            Case 3
                ' y3 is an angle in radians, and 57.29577952 is degrees per radian, so 0.5 shows
                ' as about 28.65.
                Delta = FunctionsDraw.StrgNum6(57.29577952 * theObject.y3)
                TheDist = Sqrt(theObject.x3 * theObject.x3 + theX * theX)
                ConvertToDrawingUnits(ThisUnits, TheDist, theElev)
                Lengthxyz = FunctionsDraw.StrgNum6(theElev)
                ' The end radius follows from angle = length / (2 × radius), so x3 = 100 with y3 =
                ' 0.25 gives 200.
                theElev = theObject.x3 / (2 * theObject.y3)
                ConvertToDrawingUnits(ThisUnits, theElev, theElev)
                SpiralRadius = FunctionsDraw.StrgNum6(theElev)

        End Select
    End Sub

    ''' <summary>
    ''' Returns Nothing when the drawing has no object array or the index is at or past its end.
    ''' Otherwise it passes every field of that structure element to the CRObject constructor in
    ''' order.
    ''' </summary>
    Public Function StrucToClass(ByVal thisDrawingIndex As Integer, ByVal thisObjectNumber As Integer) As CRObject
        ' Converts the structure into class
        Dim ThisObject As CRObject = Nothing
        If Drawings(thisDrawingIndex).ObjectArray Is Nothing Then Return Nothing
        If Drawings(thisDrawingIndex).ObjectArray.Length <= thisObjectNumber Then Return Nothing
        With Drawings(thisDrawingIndex).ObjectArray(thisObjectNumber)
            ThisObject = New CRObject(.kc, .Style, .layer, .text, .bx1, .bx2, .by1, .by2,
                                 .bz1, .bz2, .Locked, .Color, .FillStyle, .x1, .y1, .z1, .x2, .y2, .z2,
                                 .x3, .y3, .z3, .x4, .y4, .z4, .radius, .betapc, .betapt,
                                 .FontSize, .FontBold, .FontItalic, .FontName, .Rotation,
                                 .LineStartCap, .LineEndCap, .Position,
                                 .bmp, .Reserved2, .Reserved3, .Reserved6, .Reserved7, .Reserved8)
        End With
        Return ThisObject
    End Function

End Module
