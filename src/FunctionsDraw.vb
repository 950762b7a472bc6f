' Supplies the shared helpers the drawing views rely on: number, unit and station text; conversion
' between drawing units, PictureBox pixels and screen points; hit tests; zoom and fit-to-extents
' view control; back-buffer bitmap handling; and pen, line-cap and shade selection. Many routines
' read or write the global Drawings(CurrentDrawingIndex).DrawScreen record, where CornerX, CornerY
' and CRScale describe the main view and the Side* fields describe the two side views. A zoom
' routine changes that record and then calls a redraw, which paints from it. Each view maps
' drawing units to pixels with a single factor, client width divided by the view's scale, and
' flips y so that drawing y grows upward. Many routines begin with On Error Resume Next when
' onerrflag is set, so a failing statement is skipped and ByRef outputs can keep earlier values.
Imports System.Drawing.Drawing2D

Module FunctionsDraw

    ''' <summary>
    ''' Converts a length held in feet into the current drawing's units with ConvertToDrawingUnits,
    ''' then formats it. Magnitudes under 0.1 always show six decimals so small values are not lost:
    ''' 0.05 ft in feet units gives ".050000". Larger values go through StrgNum6, which trims
    ''' trailing zeros. An exact zero takes the third format section and prints "0.000000".
    ''' </summary>
    Function TextConvert(ByVal thisvalue As Single) As String
        If onerrflag Then On Error Resume Next
        Dim newVal As Single = thisvalue
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, newVal, newVal)
        If Math.Abs(newVal) < 0.1 Then
            TextConvert = Format(newVal, "######.##00000;;\0.000000")
        Else
            TextConvert = StrgNum6(newVal)
        End If
    End Function

    Function StrgNum(ByVal xx As Single) As String
        Dim convertnumber As String = ""
        If onerrflag Then On Error Resume Next
        ' Below 30000 the format always shows three decimals because the last digit is a forced 0,
        ' drops the leading zero and prints zero as "0.000": 12.5 gives "12.500" and 0.25 gives
        ' ".250". Larger magnitudes use up to three optional decimals.
        If Math.Abs(xx) < 30000.0# Then
            convertnumber = Format(xx, "######.##0;;\0.000")
        Else
            convertnumber = Format(xx, "#######.###")
        End If
        StrgNum = convertnumber
    End Function

    ''' <summary>
    ''' Splits a decimal angle into whole degrees, whole minutes and seconds to one decimal. For
    ''' example, 12.5125 gives 12°, then 0.5125 × 60 = 30.75 gives 30’, then 0.75 × 60 gives 45.0",
    ''' so the result reads 12° 30’ 45.0". Math.Abs drops the sign, so −12.5125 returns the same
    ''' text. Seconds under 1 print without a leading zero, as in ".5".
    ''' </summary>
    Public Function DegreesToHrMinSec(ByVal theValue As Double) As String
        Dim hrHold As Decimal
        Dim mHold As String
        Dim minHold As Decimal
        Dim sHold As String
        Dim minTrunc As Decimal
        Dim secondstring As String

        Dim hmsString As String = ""
        hrHold = Math.Abs(theValue)
        mHold = Math.Truncate(hrHold) & Chr(176)
        minHold = (hrHold - Math.Truncate(hrHold)) * 60
        minTrunc = minHold - Math.Truncate(minHold)
        sHold = Math.Truncate(minHold) & "’"
        secondstring = String.Format("{0:##.0}", (minTrunc * 60)) & """"

        hmsString = mHold & " " & sHold & " " & secondstring
        DegreesToHrMinSec = hmsString
    End Function

    ''' <summary>
    ''' Formats a length as feet/inch text for units code 1 (through MakeFraction64) or code 2
    ''' (whole part, hyphen, MakeFraction32 of the fraction in 32nds, then an inch mark). The sign
    ''' is removed first and put back in front of the finished text, so the fraction helpers only
    ''' receive non-negative values. NaN input, any other units code or an exception gives "0.000".
    ''' For other codes the sign is still added, so −2 with code 3 returns "-0.000".
    ''' </summary>
    Function GetFeetInchString(ByVal theValue As Double, ByVal theUnits As Integer) As String
        Dim tempString As String
        Dim signChar As String

        tempString = "0.000"
        signChar = ""
        Try
            If Not Double.IsNaN(theValue) Then
                If System.Math.Sign(theValue) < 0 Then
                    signChar = "-"
                End If
                theValue = Math.Abs(theValue)
                Select Case theUnits
                    Case 1
                        tempString = MakeFraction64(theValue)
                    Case 2
                        Dim feet As Single
                        Dim inches As Single
                        ' Only the fractional part is scaled to 32nds, and the whole part is
                        ' written separately: 3.25 keeps 3 and passes 0.25 × 32 = 8 to
                        ' MakeFraction32.
                        feet = theValue - Math.Floor(theValue)
                        inches = 32 * feet
                        tempString = MakeFraction32(inches)

                        Dim signString As String = ""
                        ' The joining hyphen is added only when MakeFraction32 returned non-blank
                        ' text, so a blank fraction produces text like 3" rather than 3-".
                        If tempString.Trim <> "" Then
                            signString = "-"
                        End If

                        tempString = Math.Floor(theValue).ToString & signString & tempString.ToString & Chr(34)

                End Select
                tempString = signChar & tempString
            End If
        Catch ex As Exception

            ' Any failure discards the partial text, including the sign, and returns the default.
            tempString = "0.000"
        End Try

        Return tempString

    End Function

    ''' <summary>
    ''' Builds dimension label text in the current drawing's units. For units 1 and 2 with
    ''' DimensionFraction 0 it returns the GetFeetInchString text with no unit suffix. Otherwise
    ''' DimensionFraction 2 selects six fixed decimals and any other value selects three, and the
    ''' GetUnitsNameAbbrv suffix is appended: 12.5 in meters with fraction 1 gives "12.500m".
    ''' Magnitudes of 30000 or more use optional decimals instead of fixed ones.
    ''' </summary>
    Function StrgNumDimension(ByVal xx As Single) As String
        If onerrflag2 Then On Error Resume Next

        Select Case Drawings(CurrentDrawingIndex).DrawScreen.Units
            Case 1, 2

                Select Case Talrarel.DimensionFraction
                    Case 0
                        StrgNumDimension = GetFeetInchString(xx, Drawings(CurrentDrawingIndex).DrawScreen.Units)
                    Case Else
                        Select Case Talrarel.DimensionFraction
                            Case 2
                                If Math.Abs(xx) < 30000.0# Then
                                    ' Six forced decimals below 30000, so 2.5 gives "2.500000" and
                                    ' zero prints "0.000000" from the third section.
                                    StrgNumDimension = Format(xx, "######.#####0;;\0.000000")
                                Else
                                    StrgNumDimension = Format(xx, "#######.#######")
                                End If
                            Case Else
                                If Math.Abs(xx) < 30000.0# Then
                                    StrgNumDimension = Format(xx, "######.##0;;\0.000")
                                Else
                                    StrgNumDimension = Format(xx, "#######.###")
                                End If
                        End Select
                        StrgNumDimension = StrgNumDimension & GetUnitsNameAbbrv(CurrentDrawingIndex)
                End Select

            Case Else
                Select Case Talrarel.DimensionFraction
                    Case 2
                        If Math.Abs(xx) < 30000.0# Then
                            StrgNumDimension = Format(xx, "######.#####0;;\0.000000")
                        Else
                            StrgNumDimension = Format(xx, "#######.#######")
                        End If
                    Case Else
                        If Math.Abs(xx) < 30000.0# Then
                            StrgNumDimension = Format(xx, "######.##0;;\0.000")
                        Else
                            StrgNumDimension = Format(xx, "#######.###")
                        End If
                End Select
                StrgNumDimension = StrgNumDimension & GetUnitsNameAbbrv(CurrentDrawingIndex)
        End Select


    End Function

    ''' <summary>
    ''' Maps a lock code to its label. 1 gives "Locked", 2 gives "Turnout", and every other value,
    ''' including 0 and negatives, gives "Off".
    ''' </summary>
    Public Function GetLockedStr(ByVal thisLockedValue As Integer) As String
        Dim tempString As String = "Off"
        Select Case thisLockedValue
            Case 1
                tempString = "Locked"
            Case 2
                tempString = "Turnout"

        End Select
        Return tempString
    End Function

    ''' <summary>
    ''' Returns the full unit name for a units code. Codes 2 to 5 are inches, meters, centimeters
    ''' and millimeters. Every other code, including 1 and 0, reads "Feet", which matches the
    ''' pass-through default in ConvertToDrawingUnits.
    ''' </summary>
    Function GetUnitsName(ByVal UnitsType As Integer) As String
        If onerrflag Then On Error Resume Next

        Select Case UnitsType
            Case 2
                GetUnitsName = "Inches"
            Case 3
                GetUnitsName = "Meters"
            Case 4
                GetUnitsName = "Centimeters"
            Case 5
                GetUnitsName = "Millimeters"
            Case Else
                GetUnitsName = "Feet"
        End Select

    End Function

    ''' <summary>
    ''' Returns the short unit suffix for a drawing's units: an inch mark for 2, m, cm or mm for 3
    ''' to 5, and a foot mark for every other code.
    ''' </summary>
    Function GetUnitsNameAbbrv(ByVal DrawingIndex As Integer) As String
        If onerrflag Then On Error Resume Next

        Select Case Drawings(DrawingIndex).DrawScreen.Units
            Case 2
                GetUnitsNameAbbrv = Chr(34)
            Case 3
                GetUnitsNameAbbrv = "m"
            Case 4
                GetUnitsNameAbbrv = "cm"
            Case 5
                GetUnitsNameAbbrv = "mm"
            Case Else
                GetUnitsNameAbbrv = "'"
        End Select

    End Function

    ''' <summary>
    ''' Builds a short object label from a row number and a type code: type 2 with row 15 gives "15
    ''' C". Str puts a leading space before non-negative numbers, and LTrim removes it. Codes 4 and
    ''' 8 both use the letter P, and codes outside 1 to 8 give an empty string.
    ''' </summary>
    Function MakeObjectNumber(ByVal fObjectType As Integer, ByVal fObjectRow As Integer) As String
        If onerrflag Then On Error Resume Next
        Dim MakeObjectNum As String = ""
        Select Case fObjectType
            Case 1
                MakeObjectNum = LTrim(Str(fObjectRow)) & " L"
            Case 2
                MakeObjectNum = LTrim(Str(fObjectRow)) & " C"
            Case 3
                MakeObjectNum = LTrim(Str(fObjectRow)) & " S"
            Case 4
                MakeObjectNum = LTrim(Str(fObjectRow)) & " P"
            Case 5
                MakeObjectNum = LTrim(Str(fObjectRow)) & " T"
            Case 6
                MakeObjectNum = LTrim(Str(fObjectRow)) & " F"
            Case 7
                MakeObjectNum = LTrim(Str(fObjectRow)) & " D"
            Case 8
                MakeObjectNum = LTrim(Str(fObjectRow)) & " P"
        End Select
        Return MakeObjectNum
    End Function

    ''' <summary>
    ''' Right-aligns the number in a 10-character field, so 42 becomes eight spaces followed by
    ''' "42". Longer numbers are not cut.
    ''' </summary>
    Function MakeFigureString(ByVal thisobjectrow As Integer) As String
        Return thisobjectrow.ToString.PadLeft(10)
    End Function

    ''' <summary>
    ''' Tests whether a point falls in an axis-aligned rectangle grown by buffer on every side. Rx1
    ''' and Ry1 must be the smaller corner. The comparisons are strict, so with buffer 0 a point
    ''' exactly on an edge is outside. For rectangle (0,0)-(10,5) with buffer 1, point (10.5, 5.9)
    ''' is inside and point (11, 3) is not.
    ''' </summary>
    Sub CheckPointInRect(ByVal px As Single, ByVal py As Single, ByVal Rx1 As Single, ByVal Ry1 As Single, ByVal Rx2 As Single, ByVal Ry2 As Single, ByVal buffer!, ByRef inout As Boolean)
        If onerrflag Then On Error Resume Next
        inout = False
        If px > Rx1 - buffer Then
            If px < Rx2 + buffer Then
                If py > Ry1 - buffer And py < Ry2 + buffer Then
                    inout = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the same rectangle test as CheckPointInRect but returns the result instead of
    ''' setting a ByRef flag, and has no error-resume handling.
    ''' </summary>
    Function CheckPointInRect2(ByVal px As Single, ByVal py As Single, ByVal Rx1 As Single, ByVal Ry1 As Single, ByVal Rx2 As Single, ByVal Ry2 As Single, ByVal buffer!) As Boolean
        Dim inout As Boolean = False
        If px > Rx1 - buffer AndAlso px < Rx2 + buffer AndAlso py > Ry1 - buffer And py < Ry2 + buffer Then
            inout = True
        End If
        Return inout
    End Function

    ''' <summary>
    ''' Copies one object's stored bounding box fields bx1 to bz2 into b1 without reordering, so b1
    ''' keeps whatever corner order the object holds.
    ''' </summary>
    Sub GetObjectBox(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByRef b1 As BoxType, ByVal thisobjectrow As Integer)
        If onerrflag Then On Error Resume Next
        b1.x1 = Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx1
        b1.y1 = Drawings(DrawingIndex).ObjectArray(thisobjectrow).by1
        b1.z1 = Drawings(DrawingIndex).ObjectArray(thisobjectrow).bz1
        b1.x2 = Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx2
        b1.y2 = Drawings(DrawingIndex).ObjectArray(thisobjectrow).by2
        b1.z2 = Drawings(DrawingIndex).ObjectArray(thisobjectrow).bz2
    End Sub

    ''' <summary>
    ''' Decides whether the direction from the arc's centre (x3, y3) to the point lies inside the
    ''' arc's angular range. The range runs counterclockwise from betapt to betapc, the same sweep
    ''' LoadProfile uses to compute arc length. A stored range of exactly 0 to 2π is a full circle
    ''' and always passes.
    ''' </summary>
    Sub CheckBetweenCircleEnds2(ByVal DrawingIndex As Integer, ByVal xin!, ByVal yin!, ByVal CircleNumber As Integer, ByRef yesbetweenendsflag As Boolean)
        If onerrflag Then On Error Resume Next
        Dim dy As Single
        Dim dx As Single
        Dim c2 As Single = Drawings(DrawingIndex).ObjectArray(CircleNumber).betapc
        Dim d2 As Single = Drawings(DrawingIndex).ObjectArray(CircleNumber).betapt
        If c2 = 0.0# And d2 = CSng(2 * Math.PI) Then
            yesbetweenendsflag = True
            Exit Sub
        End If
        dy = CheckZero(yin - Drawings(DrawingIndex).ObjectArray(CircleNumber).y3)
        dx = CheckZero(xin - Drawings(DrawingIndex).ObjectArray(CircleNumber).x3)
        Dim a2 As Single = CheckZero(System.Math.Atan(dy / dx))
        ' Atan returns a value in (−π/2, π/2), and the quadrant shifts move a2 into roughly [0,
        ' 2π]: π is added when dx ≤ 0 and 2π in the fourth quadrant. For a point at (−1, 1) from
        ' the centre, Atan(−1) = −π/4, and adding π gives 3π/4.
        If dx > 0.0# And dy > 0.0# Then
        ElseIf dx <= 0.0# And dy > 0.0# Then
            a2 = a2 + Math.PI
        ElseIf dx <= 0.0# And dy <= 0.0# Then
            a2 = a2 + Math.PI
        ElseIf dx > 0.0# And dy <= 0.0# Then
            a2 = a2 + CSng(2 * Math.PI)
        End If
        ' A point within 0.001 radian of either end angle counts as on the arc, which also covers
        ' endpoints that sit right at the wrap.
        If Math.Abs(a2 - c2) < 0.001 Or Math.Abs(a2 - d2) < 0.001 Then
            yesbetweenendsflag = True
            Exit Sub
        End If
        ' The three empty branches are the outside cases. When betapc > betapt the arc covers
        ' [betapt, betapc], so a2 above both or below both is outside. When betapc < betapt the
        ' arc wraps through 0, so a2 strictly between them is outside. Every other case, including
        ' betapc = betapt, is inside. For example, betapt = π/2, betapc = π and a2 = 3π/4 reach
        ' Else and pass.
        If c2 > d2 And (a2 > c2 And a2 > d2) Then
        ElseIf c2 > d2 And (a2 < c2 And a2 < d2) Then
        ElseIf c2 < d2 And (a2 > c2 And a2 < d2) Then
        Else
            yesbetweenendsflag = True
            Exit Sub
        End If
        yesbetweenendsflag = False
    End Sub

    ''' <summary>
    ''' Convert Drawing Units to Pixels.
    ''' </summary>
    Sub ConvertDrawingScaleToPixels(ByVal g As System.Drawing.Graphics, ByVal w As Integer, ByVal h As Integer, ByVal scalex As Single, ByVal scaley As Single, ByVal ThisCornerX As Single, ByVal ThisCornerY As Single, ByVal ThisCRScale As Single, ByRef pixelx As Integer, ByRef pixely As Integer)
        ' Uses one factor for both axes, width divided by the view's width in drawing units, and
        ' measures y up from the bottom edge. With w 800, h 600, ThisCRScale 20 and corner (0,0)
        ' there are 40 pixels per unit, so point (5, 3) maps to pixel (200, 480). CInt rounds to
        ' the nearest pixel and sends halves to even.
        If onerrflag Then On Error Resume Next
        If onerrflag Then On Error Resume Next
        Dim scx As Single = w / ThisCRScale
        pixelx = CInt((scalex - ThisCornerX) * scx)
        pixely = CInt(h - (scaley - ThisCornerY) * scx)
    End Sub

    Sub ConvertPixels2Drawing(ByVal pX As Integer, ByVal pY As Integer, ByVal pWidth As Integer, ByVal pHeight As Integer, ByVal TheScale As Single, ByVal TheCornerX As Single, ByVal TheCornerY As Single, ByRef DrawingX As Single, ByRef DrawingY As Single)
        ' Converts screen coordinates (pixels) to drawing units.
        If onerrflag Then On Error Resume Next
        ' Inverse of the drawing-to-pixel mapping: TheScale / pWidth is drawing units per pixel,
        ' and y is counted up from the bottom edge. With width 800, height 600, scale 20 and
        ' corner (0,0), pixel (200, 480) maps back to (5, 3).
        Dim returnscale As Single = TheScale / pWidth
        DrawingX = TheCornerX + pX * returnscale
        DrawingY = TheCornerY + (pHeight - pY) * returnscale
    End Sub

    ''' <summary>
    ''' Uses the same mapping as ConvertDrawingScaleToPixels, but reads the corner and CRScale from
    ''' the drawing's DrawScreen and the size from the PictureBox client area. Its results therefore
    ''' line up with what SetScale sets for the main view.
    ''' </summary>
    Sub ConvertDrawing2Pixels(ByVal DrawingX As Single, ByVal DrawingY As Single, ByVal thepic As PictureBox, ByVal DrawingIndex As Integer, ByRef pX As Integer, ByRef pY As Integer)
        If onerrflag Then On Error Resume Next
        Dim scx As Single = thepic.ClientSize.Width / Drawings(DrawingIndex).DrawScreen.CRScale
        pX = CInt((DrawingX - Drawings(DrawingIndex).DrawScreen.CornerX) * scx)
        pY = CInt(thepic.ClientSize.Height - (DrawingY - Drawings(DrawingIndex).DrawScreen.CornerY) * scx)
    End Sub

    ''' <summary>
    ''' Computes client pixels as ConvertDrawing2Pixels does, then converts them to desktop
    ''' coordinates with PointToScreen, which is the form Cursor.Position takes in
    ''' SetMousePointerPosition.
    ''' </summary>
    Sub ConvertDrawing2Screen(ByVal DrawingX As Single, ByVal DrawingY As Single, ByVal thepic As PictureBox, ByVal DrawingIndex As Integer, ByRef pX As Integer, ByRef pY As Integer)
        If onerrflag Then On Error Resume Next
        Dim scx As Single = thepic.ClientSize.Width / Drawings(DrawingIndex).DrawScreen.CRScale
        pX = CInt((DrawingX - Drawings(DrawingIndex).DrawScreen.CornerX) * scx)
        pY = CInt(thepic.ClientSize.Height - (DrawingY - Drawings(DrawingIndex).DrawScreen.CornerY) * scx)

        Dim p As New Point
        p.X = pX
        p.Y = pY
        p = thepic.PointToScreen(p)
        pX = p.X
        pY = p.Y
    End Sub

    ''' <summary>
    ''' Resizes the back buffer of the main view to its current client size, and the side-view
    ''' buffers too when Multiview is on, then repaints through TotalRefresh. Calling it after a
    ''' control resize keeps each buffer the same size as its control.
    ''' </summary>
    Sub SaveBackgrounds()
        If onerrflag Then On Error Resume Next
        SaveDrawingBackground(FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, m_BufferGraphics, m_BufferBitmap)
        If Talrarel.Multiview Then
            SaveDrawingBackground(FormMain.PictureBoxSideLeft.ClientSize.Width, FormMain.PictureBoxSideLeft.ClientSize.Height, sideleft_BufferGraphics, sideleft_BufferBitmap)
            SaveDrawingBackground(FormMain.PictureBoxSideRight.ClientSize.Width, FormMain.PictureBoxSideRight.ClientSize.Height, sideright_BufferGraphics, sideright_BufferBitmap)
        End If

        TotalRefresh()
    End Sub

    ''' <summary>
    ''' Replaces a buffer pair with a new w × h bitmap. The old Graphics is disposed before a new
    ''' one is created on the new bitmap. The old bitmap's content is then drawn at the top-left, so
    ''' overlapping pixels survive: a shrink crops them and a grow leaves the new area at the
    ''' bitmap's initial pixels. Only after that copy is the old bitmap disposed. Both parameters
    ''' are ByRef, so the caller's fields end up holding the new pair.
    ''' </summary>
    Sub SaveDrawingBackground(ByVal w As Integer, ByVal h As Integer, ByRef thisBufferGraphics As System.Drawing.Graphics, ByRef thisBufferBitmap As Bitmap)
        If onerrflag Then On Error Resume Next
        Dim workspace As System.Drawing.Bitmap = New Bitmap(w, h)
        If thisBufferGraphics IsNot Nothing Then thisBufferGraphics.Dispose()
        thisBufferGraphics = Graphics.FromImage(CType(workspace, Image))
        If thisBufferBitmap IsNot Nothing Then
            thisBufferGraphics.DrawImage(thisBufferBitmap, 0, 0)
            Dim abitmap As Bitmap = thisBufferBitmap
            thisBufferBitmap = Nothing
            abitmap.Dispose()
        End If
        thisBufferBitmap = workspace
    End Sub

    ''' <summary>
    ''' Paints a buffer bitmap at the control's pixel origin. ResetTransform runs first so that a
    ''' drawing-unit transform left by SetScale does not scale or shift the copy. A Nothing bitmap
    ''' draws nothing.
    ''' </summary>
    Sub CopyDrawingBackground(ByVal gr As System.Drawing.Graphics, ByVal the_BufferBitmap As Bitmap)
        If onerrflag Then On Error Resume Next
        If Not the_BufferBitmap Is Nothing Then
            gr.ResetTransform()
            gr.DrawImage(the_BufferBitmap, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Prepares a Graphics for drawing in drawing units. It translates by (−CornerX, +CornerY) and
    ''' sets PageScale to pixels per unit: with w 800 and TheScale 20, PageScale is 40, so CornerX +
    ''' 1 lands 40 pixels from the left. Callers draw y as view height minus y, as
    ''' DrawFenceRectangle does, so a point's pixel row becomes h − (y − CornerY) × 40, which
    ''' matches ConvertDrawing2Pixels. A negative width or scale returns before ResetTransform and
    ''' leaves the previous transform in place.
    ''' </summary>
    Sub SetScale(ByVal g As System.Drawing.Graphics, ByVal w As Integer, ByVal ThisCornerX As Single, ByVal ThisCornery As Single, ByVal TheScale As Single)
        If onerrflag Then On Error Resume Next
        If w < 0 OrElse TheScale < 0 Then Exit Sub
        With g
            .ResetTransform()
            .TranslateTransform(-ThisCornerX, ThisCornery)
            .PageUnit = GraphicsUnit.Pixel
            .PageScale = w / TheScale
            ' libgdiplus (Mono) does not apply PageScale in pixel units, so there the page scale goes
            ' into the world transform as well (an invalid scale leaves the old one, as on Windows).
            If Type.GetType("Mono.Runtime") IsNot Nothing Then .ScaleTransform(.PageScale, .PageScale, MatrixOrder.Append)
            .SmoothingMode = SmoothingMode.AntiAlias
        End With
    End Sub

    ''' <summary>
    ''' Sets an existing pen's colour from a layer's ARGB value and its dash and width from a style
    ''' row. LineStyle is cast straight to DashStyle, so it must hold a DashStyle value. Width
    ''' depends on StyleSolidType. Type 1 uses StyleHeight in the side views (AxisType 1 or 2) and
    ''' StyleWidth elsewhere. Type 2 gives a fixed on-screen width: StyleWidth 1 at PageScale 40
    ''' gives 0.05 units, which is 2 pixels. Any other type draws one pixel (1/PageScale) in the
    ''' side views and StyleWidth in drawing units elsewhere. PageScale must already be set, for
    ''' example by SetScale.
    ''' </summary>
    Sub SetPenColorStyle(ByVal AxisType As Integer, ByVal g As System.Drawing.Graphics, ByRef ThePen As System.Drawing.Pen, ByVal DrawingIndex As Integer, ByVal LayerArrayRow As Integer, ByVal StyleArrayRow As Integer)
        If onerrflag Then On Error Resume Next
        With ThePen
            .Color = Color.FromArgb(Drawings(DrawingIndex).LayerArray(LayerArrayRow).layercolor)
            .DashStyle = CType(Drawings(DrawingIndex).StyleArray(StyleArrayRow).LineStyle, DashStyle)
            Select Case Drawings(DrawingIndex).StyleArray(StyleArrayRow).StyleSolidType
                Case 1
                    Select Case AxisType
                        Case 1, 2
                            .Width = Drawings(DrawingIndex).StyleArray(StyleArrayRow).StyleHeight
                        Case Else
                            .Width = Drawings(DrawingIndex).StyleArray(StyleArrayRow).StyleWidth
                    End Select
                Case 2
                    .Width = 2 / g.PageScale * Drawings(DrawingIndex).StyleArray(StyleArrayRow).StyleWidth
                Case Else
                    Select Case AxisType
                        Case 1, 2
                            .Width = 1 / g.PageScale
                        Case Else
                            .Width = Drawings(DrawingIndex).StyleArray(StyleArrayRow).StyleWidth
                    End Select
            End Select
        End With

    End Sub

    ''' <summary>
    ''' Formats a number with up to six decimals and no trailing zeros. A whole value prints with no
    ''' decimals through Str, so 7 gives "7". Other values below 30000 are formatted to six
    ''' decimals, then at most five trailing zeros are removed, so at least one decimal always
    ''' stays: 2.5 becomes "2.500000" and then "2.5", and 0.25 gives ".25". Larger magnitudes use
    ''' optional decimals directly.
    ''' </summary>
    Function StrgNum6(ByVal xx As Single) As String
        If onerrflag Then On Error Resume Next
        ' Int floors toward negative infinity, so the difference is zero only for whole values,
        ' negatives included: Int(−3) is −3, while Int(−2.5) is −3, which leaves a difference of
        ' 0.5.
        If xx - Int(xx) = 0 Then
            StrgNum6 = LTrim(Str(Int(xx)))
        ElseIf Math.Abs(xx) < 30000.0# Then
            StrgNum6 = Format(xx, "######.#####0;;\0.000000")
            For y As Integer = 1 To 5
                If Right(StrgNum6, 1) = "0" Then
                    StrgNum6 = Left(StrgNum6, Len(StrgNum6) - 1)
                Else
                    Exit For
                End If
            Next
        Else
            StrgNum6 = Format(xx, "#######.######")
        End If

    End Function

    ''' <summary>
    ''' Converts feet into the length unit of the units code: × 12 for inches (2), × 0.3048 for
    ''' meters (3), × 30.48 for centimeters (4) and × 304.8 for millimeters (5). Every other code is
    ''' treated as feet and passes through unchanged. For example, 10 ft with code 3 gives 3.048.
    ''' </summary>
    Sub ConvertToDrawingUnits(ByVal UnitsType As Integer, ByVal Feet As Single, ByRef drawingunits As Single)
        If onerrflag Then On Error Resume Next
        Select Case UnitsType
            Case 2
                drawingunits = Feet * 12.0#
            Case 3
                drawingunits = Feet * 0.3048
            Case 4
                drawingunits = Feet * 30.48
            Case 5
                drawingunits = Feet * 304.8
            Case Else
                drawingunits = Feet
        End Select
    End Sub

    ''' <summary>
    ''' Inverse of ConvertToDrawingUnits, dividing by the same factors, so 3.048 with code 3 gives
    ''' 10 ft. A round trip can differ in the last Single digit.
    ''' </summary>
    Sub ConvertFromDrawingUnits(ByVal UnitsType As Integer, ByVal drawingunits As Single, ByRef Feet As Single)
        If onerrflag Then On Error Resume Next
        Select Case UnitsType
            Case 2
                Feet = drawingunits / 12.0#
            Case 3
                Feet = drawingunits / 0.3048
            Case 4
                Feet = drawingunits / 30.48
            Case 5
                Feet = drawingunits / 304.8
            Case Else
                Feet = drawingunits
        End Select
    End Sub

    ''' <summary>
    ''' Changes the view of the current drawing, then redraws it. ThisZoomType 1 zooms in, 2 zooms
    ''' out, 3 swaps with the stored view, 4 fits the drawing's extents and 5 frames the highlighted
    ''' object. Types 1, 2 and 4 honour AxisType: 1 is the left side view, 2 the right side view and
    ''' any other value the main view. Types 3 and 5 always act on the main view. ZoomFactor True
    ''' selects finer steps.
    ''' </summary>
    Sub SetZoomWindow(ByVal AxisType As Integer, ByVal ThisZoomType As Integer, ByVal ZoomFactor As Boolean)
        If onerrflag Then On Error Resume Next
        Dim tempCornerX!
        Dim tempCornerY!
        Dim tempCRScale!
        Dim HeightDivWidth As Single

        mwScaleRatio = 0
        ' Every type except 3 first stores the current main view with SaveOrGetLastZoom mode 1, so
        ' a later type 3 call can return to it. Type 3 skips this step so that the stored view is
        ' read before being overwritten. The stored values are always the main view's corner and
        ' scale, even when a side view is being zoomed.
        If ThisZoomType <> 3 Then
            SaveOrGetLastZoom(1, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
        End If

        ' When the fence-zoom toolbar button is checked, MasterControl(True) runs before the view
        ' changes.
        If FormMain.ZoomInFenceToolStripButton.Checked Then MasterControl(True)

        Dim zfactor!
        Dim zfiner!
        Dim stepgrowfactor!
        ' With fine steps the side views change by 1/12 of their width per call and the main view
        ' by a factor of 1.08; coarse steps use 1/4 and 1.3. stepgrowfactor equals (zfiner − 1) /
        ' 2 in both sets, and this is what keeps the main view's centre fixed below.
        If ZoomFactor Then
            zfactor = 12
            zfiner = 1.08
            stepgrowfactor = 0.04
        Else
            zfactor = 4
            zfiner = 1.3
            stepgrowfactor = 0.15
        End If
        Dim sizebig!
        Dim returnvalue As Integer
        Dim tZoomCornerX!
        Dim tZoomCornerY!
        Dim tZoomCRScale!
        Dim pheight As Integer
        Dim pwidth As Integer
        Dim nscalefactor! 'ratio of width to height
        Dim wratio!
        Dim hratio!
        Dim ratio1! 'need to inflate by at least this factor
        Dim returnscale! 'need to inflate (zoom in) by a least this factor
        Dim temp1 As Single
        Dim temp2 As Single
        Select Case ThisZoomType
            Case 1
                Select Case AxisType
                    Case 1
                        pheight = FormMain.PictureBoxSideLeft.ClientSize.Height
                        pwidth = FormMain.PictureBoxSideLeft.ClientSize.Width
                        HeightDivWidth = pheight / pwidth
                        ' A side-view zoom in shrinks the width by Scale/zfactor and moves the
                        ' corner by half of that, so the centre stays put. With zfactor 4 and
                        ' SideLeftScale 100, the corner moves +12.5 and the scale becomes 75; the
                        ' old centre at corner + 50 equals the new one at corner + 12.5 + 37.5.
                        ' The vertical corner moves by the same shift multiplied by height/width.
                        Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX = Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX + Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / (zfactor * 2)
                        Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ + HeightDivWidth * Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / (zfactor * 2)
                        Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale - Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / zfactor
                    Case 2
                        pheight = FormMain.PictureBoxSideRight.ClientSize.Height
                        pwidth = FormMain.PictureBoxSideRight.ClientSize.Width
                        HeightDivWidth = pheight / pwidth
                        ' The right side view follows the same steps on SideCornerY,
                        ' SideRightCornerZ and SideRightScale.
                        Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY = Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY + Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / (zfactor * 2)
                        Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ = Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ + HeightDivWidth * Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / (zfactor * 2)
                        Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale = Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale - Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / zfactor
                    Case Else
                        ' A main-view zoom in divides CRScale by zfiner. Below 0.05 it stops at
                        ' 0.05, shows a message and sets ScrollMouseUp. The corner then moves by
                        ' the new scale × stepgrowfactor. With CRScale 100 and zfiner 1.3, the new
                        ' width is 76.92 and the corner moves 11.54, so the centre stays at corner
                        ' + 50. When the clamp applies, the centre is not kept exactly.
                        tZoomCRScale = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / zfiner
                        If tZoomCRScale < 0.05 Then
                            returnvalue = MsgBox("View Size is at minimum.", MsgBoxStyle.OkOnly, "Talrarel: Zoom Message")
                            Drawings(CurrentDrawingIndex).DrawScreen.CRScale = 0.05
                            ScrollMouseUp = True
                        Else
                            Drawings(CurrentDrawingIndex).DrawScreen.CRScale = tZoomCRScale
                        End If
                        pheight = FormMain.PictureBox1.ClientSize.Height
                        pwidth = FormMain.PictureBox1.ClientSize.Width
                        HeightDivWidth = pheight / pwidth
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerX = Drawings(CurrentDrawingIndex).DrawScreen.CornerX + Drawings(CurrentDrawingIndex).DrawScreen.CRScale * stepgrowfactor
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerY = Drawings(CurrentDrawingIndex).DrawScreen.CornerY + Drawings(CurrentDrawingIndex).DrawScreen.CRScale * HeightDivWidth * stepgrowfactor
                End Select
            Case 2
                Select Case AxisType
                    Case 1
                        pheight = FormMain.PictureBoxSideLeft.ClientSize.Height
                        pwidth = FormMain.PictureBoxSideLeft.ClientSize.Width
                        HeightDivWidth = pheight / pwidth
                        ' A side-view zoom out mirrors zoom in: the corner moves back by
                        ' Scale/(2·zfactor) of the old width, then the width grows by
                        ' Scale/zfactor. A width of 100 gives corner −12.5 and scale 125, with the
                        ' centre unchanged.
                        Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX = Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX - Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / (zfactor * 2)
                        Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ - HeightDivWidth * Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / (zfactor * 2)
                        Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale + Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / zfactor
                    Case 2
                        pheight = FormMain.PictureBoxSideRight.ClientSize.Height
                        pwidth = FormMain.PictureBoxSideRight.ClientSize.Width
                        HeightDivWidth = pheight / pwidth
                        Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY = Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY - Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / (zfactor * 2)
                        Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ = Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ - HeightDivWidth * Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / (zfactor * 2)
                        Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale = Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale + Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / zfactor
                    Case Else
                        pheight = FormMain.PictureBox1.ClientSize.Height
                        pwidth = FormMain.PictureBox1.ClientSize.Width
                        HeightDivWidth = pheight / pwidth
                        ' A main-view zoom out moves the corner by the old scale × stepgrowfactor
                        ' before enlarging the scale, the reverse order of zoom in, and this again
                        ' keeps the centre. With scale 100 and zfiner 1.3, the corner moves −15
                        ' and the scale becomes 130, so the centre is corner − 15 + 65, which is
                        ' still +50. The width is capped at 9999999.
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerX = Drawings(CurrentDrawingIndex).DrawScreen.CornerX - Drawings(CurrentDrawingIndex).DrawScreen.CRScale * stepgrowfactor
                        Drawings(CurrentDrawingIndex).DrawScreen.CornerY = Drawings(CurrentDrawingIndex).DrawScreen.CornerY - Drawings(CurrentDrawingIndex).DrawScreen.CRScale * HeightDivWidth * stepgrowfactor
                        tZoomCRScale = Drawings(CurrentDrawingIndex).DrawScreen.CRScale * zfiner
                        If tZoomCRScale > 9999999.0# Then
                            tZoomCRScale = 9999999.0#
                        End If
                        Drawings(CurrentDrawingIndex).DrawScreen.CRScale = tZoomCRScale
                End Select
            Case 3
                ' Type 3 reads the stored view with mode 0. A stored scale of zero or less leaves
                ' the view alone. Otherwise the current view is copied into temporaries, replaced
                ' by the stored one and then saved in its place, so repeated calls toggle between
                ' two views.
                SaveOrGetLastZoom(0, CurrentDrawingIndex, tempCornerX, tempCornerY, tempCRScale)
                If tempCRScale > 0 Then
                    temp1 = Drawings(CurrentDrawingIndex).DrawScreen.CornerX
                    temp2 = Drawings(CurrentDrawingIndex).DrawScreen.CornerY
                    tZoomCRScale = Drawings(CurrentDrawingIndex).DrawScreen.CRScale
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerX = tempCornerX
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerY = tempCornerY
                    Drawings(CurrentDrawingIndex).DrawScreen.CRScale = tempCRScale
                    SaveOrGetLastZoom(1, CurrentDrawingIndex, temp1, temp2, tZoomCRScale)
                End If
            Case 4
                ' When the ObjectArray upper bound is below 10, the main view resets to a 20-unit
                ' width at the origin, whatever AxisType is. Otherwise GetMaxScreen fits the
                ' chosen view to the drawing's extents, and for the main view FitToToolBar then
                ' widens the result.
                If UBound(Drawings(CurrentDrawingIndex).ObjectArray) < 10 Then
                    'set the scale to 20 feet.
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerX = 0
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerY = 0
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerZ = 0
                    Drawings(CurrentDrawingIndex).DrawScreen.CRScale = 20
                Else
                    Select Case AxisType
                        Case 1
                            GetMaxScreen(1, CurrentDrawingIndex, FormMain.PictureBoxSideLeft.ClientSize.Width, FormMain.PictureBoxSideLeft.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ)
                        Case 2
                            GetMaxScreen(2, CurrentDrawingIndex, FormMain.PictureBoxSideRight.ClientSize.Width, FormMain.PictureBoxSideRight.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ)
                        Case Else
                            GetMaxScreen(0, CurrentDrawingIndex, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CornerZ)
                            FitToToolBar(Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                    End Select
                End If
            Case 5
                'zoom just object
                wratio = System.Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).bx2 - Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).bx1)
                hratio = System.Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).by2 - Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).by1)
                ' Type 5 frames the highlighted object's bounding box in the main view at twice
                ' its size, centred on the box. Here HeightDivWidth holds the client width divided
                ' by the client height. If the box is relatively wider than the screen, its width
                ' decides the view; otherwise its height does. A 10 × 2 box on an 800 × 600 client
                ' (ratio 1.333) gives a view width of 20 and a view height of 15, so the corner is
                ' the box centre minus (10, 7.5).
                tZoomCornerX = Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).bx1 + wratio / 2
                tZoomCornerY = Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).by1 + hratio / 2
                pwidth = FormMain.PictureBox1.ClientSize.Width
                pheight = FormMain.PictureBox1.ClientSize.Height
                ratio1 = 2
                nscalefactor = wratio / hratio
                HeightDivWidth = pwidth / pheight ' screen aspect ratio
                If nscalefactor > HeightDivWidth Then
                    sizebig = wratio * ratio1
                    tZoomCRScale = sizebig / HeightDivWidth
                Else
                    tZoomCRScale = hratio * ratio1
                    sizebig = tZoomCRScale * HeightDivWidth
                End If
                returnscale = sizebig
                ' A width below 0.05 is raised to 0.05 with a message and ScrollMouseUp set, as in
                ' zoom in.
                If returnscale < 0.05 Then
                    returnvalue = MsgBox("View Size is at minimum.", MsgBoxStyle.OkOnly, "Talrarel: Zoom Message")
                    returnscale = 0.05
                    ScrollMouseUp = True
                End If
                Drawings(CurrentDrawingIndex).DrawScreen.CRScale = returnscale
                Drawings(CurrentDrawingIndex).DrawScreen.CornerX = tZoomCornerX - sizebig / 2
                Drawings(CurrentDrawingIndex).DrawScreen.CornerY = tZoomCornerY - tZoomCRScale / 2
        End Select

        ' Only the view that changed is redrawn: a side view is drawn and refreshed directly, and
        ' the main view goes through DrawDrawing.
        Select Case AxisType
            Case 1
                DrawSideLeftView(CurrentDrawingIndex)
                FormMain.PictureBoxSideLeft.Refresh()
            Case 2
                DrawSideRightView(CurrentDrawingIndex)
                FormMain.PictureBoxSideRight.Refresh()
            Case Else
                DrawDrawing(CurrentDrawingIndex)
        End Select

    End Sub

    ''' <summary>
    ''' Widens a fitted main view so that the extents are not hidden under the drawing toolbar. It
    ''' acts only when the toolbar's Top is 0 and the PictureBox height/width ratio exceeds 0.5. The
    ''' toolbar width is converted to drawing units at the current CRScale. The corner then moves
    ''' left by that amount, the width grows by it, and CornerY drops by half of it. With a 40-pixel
    ''' toolbar, CRScale 100 and client width 800, the amount is 5 units, giving CornerX −5, CRScale
    ''' +5 and CornerY −2.5.
    ''' </summary>
    Sub FitToToolBar(ByRef thisCornerX As Single, ByRef thisCornerY As Single, ByRef thisCRScale As Single)
        If onerrflag Then On Error Resume Next
        Dim whereIsToolBarTop As Single
        whereIsToolBarTop = FormMain.DrawingToolBar.Top
        If whereIsToolBarTop <> 0 Then Exit Sub
        Dim diffWidth As Single
        diffWidth = FormMain.PictureBox1.Height / FormMain.PictureBox1.Width
        If diffWidth > 0.5 Then
            ' The scale is read from the drawing's DrawScreen rather than from thisCRScale.
            ' SetZoomWindow passes those same fields ByRef, so the two agree there.
            diffWidth = FormMain.DrawingToolBar.Width * Drawings(CurrentDrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width
        Else
            diffWidth = 0
        End If
        thisCornerX = thisCornerX - diffWidth
        thisCRScale = thisCRScale + diffWidth
        thisCornerY = thisCornerY - 0.5 * diffWidth

    End Sub

    ''' <summary>
    ''' Returns the main view's height in drawing units, client height × units per pixel: 600 × (20
    ''' / 800) = 15. DrawFenceRectangle subtracts y from it to flip drawing y for SetScale.
    ''' </summary>
    Function GetYoffset(ByVal DrawingIndex As Integer) As Single
        If onerrflag Then On Error Resume Next
        Dim ygwidth = FormMain.PictureBox1.ClientSize.Height * (Drawings(DrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width)
        Return ygwidth
    End Function

    ''' <summary>
    ''' Returns seven pixels expressed in drawing units at the main view scale, so handles keep a
    ''' constant on-screen size: 7 × 20 / 800 = 0.175. CheckHandleHit takes a size like this.
    ''' </summary>
    Function GetHandleSize(ByVal DrawingIndex As Integer) As Single
        If onerrflag Then On Error Resume Next
        Dim hs = (7 * (Drawings(DrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width))
        Return hs
    End Function

    ''' <summary>
    ''' Computes a scale and corner that fit the extents from GetMaxDrawing into a w × h view with a
    ''' 20% margin. AxisType 1 fits x against z, 2 fits y against z and any other value fits x
    ''' against y. If the extents are relatively wider than the screen, their width sets the scale
    ''' and both axes are centred. Otherwise their height sets the scale, the horizontal axis is
    ''' centred and the lower edge sits 10% of the height below the minimum. For x 0..100 and y
    ''' 0..50 on an 800 × 600 view: scale 120, CornerX −10, CornerY 25 − 90/2 = −20.
    ''' </summary>
    Sub GetMaxScreen(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal w!, ByVal h!, ByRef MCRScale!, ByRef MCornerX!, ByRef MCornerY!, ByRef MCornerZ!)
        If onerrflag Then On Error Resume Next
        Dim wwidth As Single
        Dim hheight As Single
        Dim drawingratio As Single
        Dim minx As Single
        Dim miny As Single
        Dim minz As Single
        Dim maxx As Single
        Dim maxy As Single
        Dim maxz As Single
        Dim xxgwidth As Single
        Dim yygwidth As Single
        Dim extra As Single
        Dim screenratio As Single
        ' An ObjectArray upper bound of 1 or less returns the default 20-unit view at the origin
        ' and leaves the Z corner unchanged.
        If UBound(Drawings(DrawingIndex).ObjectArray) > 1 Then
            extra = 9999999.0#
            GetMaxDrawing(DrawingIndex, minx, miny, minz, maxx, maxy, maxz)
            screenratio = w / h
            ' A minx still at ±9999999 means GetMaxDrawing found nothing to measure. After a
            ' message, the current main view values are returned unchanged, even for a side view.
            If Math.Abs(minx) = extra Or Math.Abs(minx) = extra Or Math.Abs(minx) = extra Then
                'what happens if not in drawing rectangle then
                MsgBox("View size beyond limits.", vbInformation + vbOKOnly, "Talrarel Screen Message")
                MCRScale = Drawings(DrawingIndex).DrawScreen.CRScale
                MCornerX = Drawings(DrawingIndex).DrawScreen.CornerX
                MCornerY = Drawings(DrawingIndex).DrawScreen.CornerY
                MCornerZ = Drawings(DrawingIndex).DrawScreen.CornerZ
            Else
                Select Case AxisType
                    Case 1
                        wwidth = maxx - minx
                        hheight = maxz - minz
                        'we need screen width/height ratio
                        drawingratio = wwidth / CheckZero(hheight)
                        If drawingratio > screenratio Then
                            'get max zoomscale from maxx-minx
                            MCRScale = wwidth * 1.2
                            MCornerX = minx + wwidth / 2 - MCRScale / 2
                            ' Passing the corner through StrgNum and back into Single rounds it to
                            ' three decimals. The other axes use StrgNum6, which rounds to up to
                            ' six.
                            MCornerX = StrgNum(MCornerX)
                            MCornerZ = StrgNum(minz + hheight / 2 - MCRScale / screenratio / 2)
                        Else
                            MCRScale = hheight * 1.2 * screenratio
                            MCornerZ = StrgNum(minz - hheight * 0.1)
                            MCornerX = minx + wwidth / 2 - MCRScale / 2
                            MCornerX = StrgNum(MCornerX)
                        End If
                    Case 2
                        wwidth = maxy - miny
                        hheight = maxz - minz
                        drawingratio = wwidth / CheckZero(hheight)
                        If drawingratio > screenratio Then
                            'get max zoomscale from maxy-miny
                            MCRScale = wwidth * 1.2
                            MCornerY = miny + wwidth / 2 - MCRScale / 2
                            MCornerY = StrgNum6(MCornerY)
                            MCornerZ = StrgNum6(minz + hheight / 2 - MCRScale / screenratio / 2)
                        Else
                            MCRScale = hheight * 1.2 * screenratio
                            MCornerZ = StrgNum6(minz - hheight * 0.1)
                            MCornerY = miny + wwidth / 2 - MCRScale / 2
                            MCornerY = StrgNum6(MCornerY)
                        End If
                    Case Else
                        'use 0
                        xxgwidth = Math.Abs(maxx - minx)
                        yygwidth = Math.Abs(maxy - miny)
                        Dim abigbox As Boolean = False
                        ' Extents wider than 19999990 in x or y switch to SetMaxView's fixed view
                        ' and return at once, so the scale clamps at the end are skipped for that
                        ' case.
                        If xxgwidth > 19999990.0# Then abigbox = True
                        If yygwidth > 19999990.0# Then abigbox = True
                        If abigbox Then
                            SetMaxView(MCRScale, MCornerX, MCornerY)
                            Exit Sub
                        Else
                            drawingratio = xxgwidth / CheckZero(yygwidth)
                            If drawingratio > screenratio Then
                                MCRScale = xxgwidth * 1.2
                                MCornerX = minx + xxgwidth / 2 - MCRScale / 2
                                MCornerX = StrgNum6(MCornerX)
                                MCornerY = StrgNum6(miny + yygwidth / 2 - MCRScale / screenratio / 2)
                            Else
                                MCRScale = yygwidth * 1.2 * screenratio
                                MCornerY = StrgNum6(miny - yygwidth * 0.1)
                                MCornerX = minx + xxgwidth / 2 - MCRScale / 2
                                MCornerX = StrgNum6(MCornerX)
                            End If
                        End If
                End Select
            End If
        Else
            MCRScale = 20
            MCornerX = 0
            MCornerY = 0
        End If
        ' The final clamp keeps the width between 0.05 and 9999999 on every path that reaches this
        ' point.
        If MCRScale > 9999999.0# Then MCRScale = 9999999.0#
        If MCRScale < 0.05 Then
            MCRScale = 0.05
        End If
    End Sub

    ''' <summary>
    ''' Sets the widest fixed main view: 20000000 units wide with the corner at −10000000 on both
    ''' axes, and shows a message.
    ''' </summary>
    Private Sub SetMaxView(ByRef thisCRScale As Single, ByRef thisCornerX As Single, ByRef thisCornerY As Single)
        If onerrflag Then On Error Resume Next
        thisCRScale = 20000000.0#
        thisCornerX = -10000000.0#
        thisCornerY = -10000000.0#
        MsgBox("View size is at Maximum.", vbInformation + vbOKOnly, "Talrarel Screen Message")
    End Sub

    Sub GetMaxDrawing(ByVal DrawingIndex As Integer, ByRef minx!, ByRef miny!, ByRef minz!, ByRef maxx!, ByRef maxy!, ByRef maxz!)
        'Given a drawing index, will return the drawing rectangle extremes.
        If onerrflag Then On Error Resume Next
        Dim bigx1 As Single
        'set the first screen default
        bigx1 = 9999999.0#
        ' Minimums start at +9999999 and maximums at −9999999 so that the first accepted
        ' coordinate replaces each one. If no object qualifies they stay at these values, which
        ' GetMaxScreen checks for.
        minx = bigx1
        maxx = -bigx1
        miny = bigx1
        maxy = -bigx1
        minz = bigx1
        maxz = -bigx1
        Dim extra As Single = 9999999.0#
        Dim i1 As Integer
        With Drawings(DrawingIndex)
            For i1 = 1 To UBound(.ObjectArray)
                With .ObjectArray(i1)
                    If .kc = 0 Then GoTo nextobj1 'skip deleted
                    ' Objects with kc 6 are also left out. GetMaxObjectSize and LoadProfile fetch
                    ' the members of kc 6 objects through GetFigureObjects.
                    If .kc = 6 Then GoTo nextobj1
                    If Drawings(DrawingIndex).LayerArray(.layer).Visible <= 0 Then GoTo nextobj1 'skip objects not visible
                    ' x and y come from the stored bounding box. A coordinate equal to ±9999999,
                    ' the same value used as the starting limit, is ignored.
                    If .bx1 < minx Then
                        If Math.Abs(.bx1) <> extra Then
                            minx = .bx1
                        End If
                    End If
                    If .bx2 < minx Then
                        If Math.Abs(.bx2) <> extra Then
                            minx = .bx2
                        End If
                    End If
                    If .bx1 > maxx Then
                        If Math.Abs(.bx1) <> extra Then
                            maxx = .bx1
                        End If
                    End If
                    If .bx2 > maxx Then
                        If Math.Abs(.bx2) <> extra Then
                            maxx = .bx2
                        End If
                    End If
                    If .by1 < miny Then
                        If Math.Abs(.by1) <> extra Then
                            miny = .by1
                        End If
                    End If
                    If .by2 < miny Then
                        If Math.Abs(.by2) <> extra Then
                            miny = .by2
                        End If
                    End If
                    If .by1 > maxy Then
                        If Math.Abs(.by1) <> extra Then
                            maxy = .by1
                        End If
                    End If
                    If .by2 > maxy Then
                        If Math.Abs(.by2) <> extra Then
                            maxy = .by2
                        End If
                    End If
                    ' z comes from the object's own z1 and z2 rather than from the box. kc 1, 2,
                    ' 3, 7 and 8 use both values, kc 4 and 5 use only z1, and other kc values add
                    ' nothing to the z range.
                    Select Case .kc
                        Case 1, 7, 8
                            If .z1 < minz Then minz = .z1
                            If .z1 > maxz Then maxz = .z1
                            If .z2 < minz Then minz = .z2
                            If .z2 > maxz Then maxz = .z2
                        Case 2
                            If .z1 < minz Then minz = .z1
                            If .z1 > maxz Then maxz = .z1
                            If .z2 < minz Then minz = .z2
                            If .z2 > maxz Then maxz = .z2
                        Case 3
                            If .z2 < minz Then minz = .z2
                            If .z2 > maxz Then maxz = .z2
                            If .z1 < minz Then minz = .z1
                            If .z1 > maxz Then maxz = .z1
                        Case 4, 5
                            If .z1 < minz Then minz = .z1
                            If .z1 > maxz Then maxz = .z1
                    End Select
nextobj1:
                End With
            Next
        End With

    End Sub

    ''' <summary>
    ''' Shows fewer decimals as the magnitude grows: 0.0005 gives ".0005", 0.5 gives ".5", 5.25
    ''' gives "5.25", 123.456 gives "123.5" and 5000 gives "5000". Zero prints as "0.", and values
    ''' under 1 lose their leading zero.
    ''' </summary>
    Function StrgNumGrid(ByVal n As Single) As String
        If onerrflag Then On Error Resume Next
        Select Case Math.Abs(n)
            Case 0.0#
                StrgNumGrid = "0."
            Case Is < 0.001
                StrgNumGrid = Format(n, "#.######")
            Case Is < 0.01
                StrgNumGrid = Format(n, "#.#####")
            Case Is < 0.1
                StrgNumGrid = Format(n, "#.####")
            Case Is < 1
                StrgNumGrid = Format(n, "#.####")
            Case Is < 10
                StrgNumGrid = Format(n, "##.###")
            Case Is < 100
                StrgNumGrid = Format(n, "###.###")
            Case Is < 1000
                StrgNumGrid = Format(n, "####.#")
            Case Is < 10000
                StrgNumGrid = Format(n, "#####")
            Case Else
                StrgNumGrid = Format(n, "#######")
        End Select
    End Function

    ''' <summary>
    ''' Returns a name for a code from 1 to 8 through the ByRef argument. Any other code gives an
    ''' empty string.
    ''' </summary>
    Sub MakeObjectName(ByRef ObjectName As String, ByVal monObjectRow As Integer)
        If onerrflag Then On Error Resume Next

        Select Case monObjectRow
            Case 1
                ObjectName = "Line"
            Case 2
                ObjectName = "Circle"
            Case 3
                ObjectName = "Spiral"
            Case 4
                ObjectName = "Symbol"
            Case 5
                ObjectName = "Text"
            Case 6
                ObjectName = "Figure"
            Case 7
                ObjectName = "Dimension"
            Case 8
                ObjectName = "Picture"
            Case Else
                ObjectName = ""
        End Select

    End Sub

    ''' <summary>
    ''' Rounds each coordinate to the nearest multiple of SnapIncrement. CInt rounds halves to even,
    ''' so with increment 0.5 the value 1.25 (ratio 2.5) becomes 1.0, while 1.3 (ratio 2.6) becomes
    ''' 1.5. A zero increment gives an infinite ratio, which CInt cannot convert and which raises an
    ''' overflow.
    ''' </summary>
    Sub MakeSnap(ByRef snap1 As Single, ByRef snap2 As Single, ByRef snap3 As Single)
        If onerrflag Then On Error Resume Next
        If onerrflag Then On Error Resume Next
        snap1 = CInt(snap1 / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement) * Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement
        snap2 = CInt(snap2 / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement) * Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement
        snap3 = CInt(snap3 / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement) * Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement
    End Sub

    ''' <summary>
    ''' Constrains the cursor to one of four directions 90° apart through the mouse-down point,
    ''' keeping the cursor's distance from that point. It runs only when MasterCol is 34, 35 or 60.
    ''' MouseDownViewType 1 works in the x–z plane, 2 in y–z and any other value in x–y. Only the
    ''' x–y case also snaps the length to SnapIncrement when snapping is on.
    ''' </summary>
    Sub MakeOrtho(ByRef thisCursorX As Single, ByRef thisCursorY As Single, ByRef thisCursorZ As Single, ByVal thisMouseDownX As Single, ByVal thisMouseDownY As Single, ByVal thisMouseDownZ As Single)
        If onerrflag Then On Error Resume Next
        Dim dangle As Single
        Dim sd1 As Single
        Dim sd2 As Single
        Dim x1 As Single
        Dim y1 As Single
        Dim z1 As Single
        Dim slength As Single
        Select Case MasterCol
            Case 34, 35, 60
            Case Else
                Exit Sub
        End Select
        ' OrthoAngle is in degrees, and 0.017453293 is π/180. Subtracting the angle from π/2 turns
        ' an angle measured from the +y axis toward +x into one measured counterclockwise from +x:
        ' 30° becomes 60°. Negative results are wrapped into [0, 2π).
        dangle = 0.017453293 * Drawings(CurrentDrawingIndex).DrawScreen.OrthoAngle
        dangle = Math.PI / 2 - dangle
        If dangle < 0.0# Then
            dangle = dangle + 2 * Math.PI
        End If
        Select Case MouseDownViewType
            Case 1
                ' Two reference points define diagonal lines through the mouse-down point: one at
                ' dangle − 45°, the other opposite dangle + 45°. The signs of the cursor's
                ' SignedDistance from these lines pick the direction. Both non-negative keeps
                ' dangle, only sd1 negative turns −90°, only sd2 negative turns +90°, and both
                ' negative turns 180°. With OrthoAngle 0 the four results are up, right, left and
                ' down.
                x1 = thisMouseDownX + Math.Cos(dangle - Math.PI / 4)
                z1 = thisMouseDownZ + Math.Sin(dangle - Math.PI / 4)

                SignedDistance(thisCursorX, thisCursorZ, thisMouseDownX, thisMouseDownZ, x1, z1, sd1)
                x1 = thisMouseDownX - Math.Cos(dangle + Math.PI / 4)
                z1 = thisMouseDownZ - Math.Sin(dangle + Math.PI / 4)
                SignedDistance(thisCursorX, thisCursorZ, thisMouseDownX, thisMouseDownZ, x1, z1, sd2)
                x1 = thisCursorX - thisMouseDownX
                z1 = thisCursorZ - thisMouseDownZ
                ' slength is the cursor's distance from the mouse-down point. The cursor is then
                ' placed that far along the chosen direction.
                slength = Math.Sqrt(CheckZero(x1 * x1 + z1 * z1))
                If sd2 < 0.0# Then
                    If sd1 < 0.0# Then
                        dangle = dangle + Math.PI
                    Else
                        dangle = dangle + Math.PI / 2
                    End If
                Else
                    If sd1 < 0.0# Then
                        dangle = dangle - Math.PI / 2
                    Else
                        dangle = dangle
                    End If
                End If
                thisCursorX = thisMouseDownX + Math.Cos(dangle) * slength
                thisCursorZ = thisMouseDownZ + Math.Sin(dangle) * slength
            Case 2
                y1 = thisMouseDownY + Math.Cos(dangle - Math.PI / 4)
                z1 = thisMouseDownZ + Math.Sin(dangle - Math.PI / 4)
                SignedDistance(thisCursorY, thisCursorZ, thisMouseDownY, thisMouseDownZ, y1, z1, sd1)
                y1 = thisMouseDownY - Math.Cos(dangle + Math.PI / 4)
                z1 = thisMouseDownZ - Math.Sin(dangle + Math.PI / 4)
                SignedDistance(thisCursorY, thisCursorZ, thisMouseDownY, thisMouseDownZ, y1, z1, sd2)
                y1 = thisCursorY - thisMouseDownY
                z1 = thisCursorZ - thisMouseDownZ
                slength = Math.Sqrt(CheckZero(y1 * y1 + z1 * z1))
                If sd2 < 0.0# Then
                    If sd1 < 0.0# Then
                        dangle = dangle + Math.PI
                    Else
                        dangle = dangle + Math.PI / 2
                    End If
                Else
                    If sd1 < 0.0# Then
                        dangle = dangle - Math.PI / 2
                    Else
                        dangle = dangle
                    End If
                End If
                thisCursorY = thisMouseDownY + Math.Cos(dangle) * slength
                thisCursorZ = thisMouseDownZ + Math.Sin(dangle) * slength
            Case Else
                x1 = thisMouseDownX + Math.Cos(dangle - Math.PI / 4)
                y1 = thisMouseDownY + Math.Sin(dangle - Math.PI / 4)
                SignedDistance(thisCursorX, thisCursorY, thisMouseDownX, thisMouseDownY, x1, y1, sd1)
                x1 = thisMouseDownX - Math.Cos(dangle + Math.PI / 4)
                y1 = thisMouseDownY - Math.Sin(dangle + Math.PI / 4)
                SignedDistance(thisCursorX, thisCursorY, thisMouseDownX, thisMouseDownY, x1, y1, sd2)
                x1 = thisCursorX - thisMouseDownX
                y1 = thisCursorY - thisMouseDownY
                slength = Math.Sqrt(CheckZero(x1 * x1 + y1 * y1))
                If sd2 < 0.0# Then
                    If sd1 < 0.0# Then
                        dangle = dangle + Math.PI
                    Else
                        dangle = dangle + Math.PI / 2
                    End If
                Else
                    If sd1 < 0.0# Then
                        dangle = dangle - Math.PI / 2
                    Else
                        dangle = dangle
                    End If
                End If
                If Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn <> 0 Then
                    ' Length snapping uses CInt, so an exact half rounds to the even multiple of
                    ' SnapIncrement.
                    slength = CInt(slength / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement) * Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement
                End If
                thisCursorX = thisMouseDownX + Math.Cos(dangle) * slength
                thisCursorY = thisMouseDownY + Math.Sin(dangle) * slength
        End Select

    End Sub

    ''' <summary>
    ''' Finds which of handles 0 to 9 contains the point. Each handle is tested as a square,
    ''' handlesize wide, extending right of and below the handle's (x, y) in drawing coordinates.
    ''' Hidden handles never match. When squares overlap, the highest index wins because the loop
    ''' keeps the last hit. The result is 20 + index (handle 3 gives 23), or 0 when nothing is hit.
    ''' ThisHandleArray needs at least 10 entries.
    ''' </summary>
    Sub CheckHandleHit(ByVal x!, ByVal y!, ByRef ThisPicHandle As Integer, ByVal ThisHandleArray() As HandleType, ByVal handlesize!)
        If onerrflag Then On Error Resume Next
        Dim j As Integer
        Dim inout As Boolean
        ThisPicHandle = 0
        For j = 0 To 9
            CheckPointInRect(x, y, ThisHandleArray(j).x, ThisHandleArray(j).y - 1 * handlesize, ThisHandleArray(j).x + 1 * handlesize, ThisHandleArray(j).y, 0, inout)
            If inout And ThisHandleArray(j).Visible = True Then
                ThisPicHandle = 20 + j
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves the system mouse pointer onto a drawing point in the main view, using the desktop
    ''' coordinates from ConvertDrawing2Screen.
    ''' </summary>
    Sub SetMousePointerPosition(ByVal tx As Single, ByVal ty As Single)
        If onerrflag Then On Error Resume Next
        Dim pX As Integer
        Dim pY As Integer

        ConvertDrawing2Screen(tx, ty, FormMain.PictureBox1, CurrentDrawingIndex, pX, pY)
        Dim point1 As New Point(pX, pY)
        System.Windows.Forms.Cursor.Position = point1


    End Sub

    ''' <summary>
    ''' Presets the three minimums to +9999999 and the three maximums to −9999999 so that the first
    ''' real value compared replaces each one.
    ''' </summary>
    Sub SetMaxLimitValues(ByRef txmin As Single, ByRef tymin As Single, ByRef tzmin As Single, ByRef txmax As Single, ByRef tymax As Single, ByRef tzmax As Single)
        If onerrflag Then On Error Resume Next
        txmin = 9999999.0#
        tymin = 9999999.0#
        tzmin = 9999999.0#
        txmax = -9999999.0#
        tymax = -9999999.0#
        tzmax = -9999999.0#
    End Sub

    Sub GetMaxObjectSize(ByVal ThisPicture As System.Windows.Forms.PictureBox, ByVal DrawingIndex As Integer, ByVal DIObjectRow As Integer, ByRef txmin As Single, ByRef tymin As Single, ByRef tzmin As Single, ByRef txmax As Single, ByRef tymax As Single, ByRef tzmax As Single)
        'Given an object row, this returns the max screen for it.
        If onerrflag Then On Error Resume Next

        ' The extents start at the ±9999999 limits. For kc 6 the members from GetFigureObjects are
        ' merged, with each member's box padded in z only. For other objects, kc 1, 2 and 3 are
        ' widened through OffsetObject according to their style and fill, and all other objects
        ' are measured directly by CalcObjectMaxMin.
        txmin = 9999999.0#
        tymin = 9999999.0#
        tzmin = 9999999.0#
        txmax = -9999999.0#
        tymax = -9999999.0#
        tzmax = -9999999.0#
        Select Case Drawings(DrawingIndex).ObjectArray(DIObjectRow).kc
            Case 6 'figure
                Dim figureobjects() As Integer
                ReDim figureobjects(0)
                GetFigureObjects(0, DrawingIndex, DIObjectRow, figureobjects)
                Dim i1 As Integer
                Dim i2 As Integer
                Dim b1 As BoxType
                Dim tempobject2 As ObjectType
                Dim tempoffset2!
                Dim thiswidth As Single
                Dim abigz1!
                Dim abigz2!
                Dim abigx1!
                Dim abigx2!
                Dim abigy1!
                Dim abigy2!
                ' figureobjects(0) holds the member count, and entries 1 to that count hold the
                ' object rows. A count of 0 leaves the extents at their starting limits.
                For i1 = 1 To figureobjects(0)
                    SetMaxLimitValues(abigx1, abigy1, abigz1, abigx2, abigy2, abigz2)

                    tempobject2 = Drawings(DrawingIndex).ObjectArray(figureobjects(i1))
                    i2 = figureobjects(i1)
                    GetObjectBox(0, DrawingIndex, b1, i2)
                    tempoffset2 = 0
                    ' For StyleSolidType 2 the padding is 1/1000 of the larger extent merged so
                    ' far. On the first member the extents are still the starting limits, so the
                    ' width is negative, is raised to 0.00001 and gives a padding of 1E-8. Other
                    ' types pad by 1.1 × half the style width, or 1.1 × half the style height for
                    ' type 1.
                    If Drawings(DrawingIndex).StyleArray(tempobject2.Style).StyleSolidType = 2 Then
                        thiswidth = txmax - txmin
                        If thiswidth < tymax - tymin Then
                            thiswidth = tymax - tymin
                        End If
                        If thiswidth < 0.000001 Then
                            thiswidth = 0.00001
                        End If
                        tempoffset2 = thiswidth / 1000
                    Else
                        tempoffset2 = 1.1 * Drawings(DrawingIndex).StyleArray(tempobject2.Style).StyleWidth / 2
                        If Drawings(DrawingIndex).StyleArray(tempobject2.Style).StyleSolidType = 1 Then
                            tempoffset2 = 1.1 * Drawings(DrawingIndex).StyleArray(tempobject2.Style).StyleHeight / 2
                        End If
                    End If

                    ' Padding moves each z end outward, whichever order z1 and z2 are stored in.
                    ' x1 and y1 feed only the minimums, and x2 and y2 only the maximums, exactly
                    ' as stored.
                    If b1.z1 < b1.z2 Then
                        b1.z1 = b1.z1 - tempoffset2
                        b1.z2 = b1.z2 + tempoffset2
                    Else
                        b1.z2 = b1.z2 - tempoffset2
                        b1.z1 = b1.z1 + tempoffset2
                    End If

                    If b1.x1 < txmin Then
                        txmin = b1.x1
                    End If

                    If b1.y1 < tymin Then
                        tymin = b1.y1
                    End If

                    If b1.z1 < tzmin Then
                        tzmin = b1.z1
                    End If

                    If b1.x2 > txmax Then
                        txmax = b1.x2
                    End If

                    If b1.y2 > tymax Then
                        tymax = b1.y2
                    End If

                    If b1.z2 > tzmax Then
                        tzmax = b1.z2
                    End If
                Next

            Case Else
                Dim offset1 As Single
                Dim tempobject As ObjectType
                Dim thiswidth As Single
                Dim abigx As Single
                Dim tempobject1 As ObjectType
                Dim tempobject2 As ObjectType
                tempobject = Drawings(DrawingIndex).ObjectArray(DIObjectRow)
                ' The offset starts from the style's Offset value and is then replaced or scaled
                ' below.
                offset1 = Drawings(DrawingIndex).StyleArray(tempobject.Style).Offset
                Select Case tempobject.kc
                    Case 1, 2, 3
                        Select Case Drawings(DrawingIndex).StyleArray(tempobject.Style).FillType
                            Case 0
                                ' Without a fill, type 2 styles get a padding of 1% of the
                                ' object's larger extent, with that extent kept at least 0.00001.
                                ' Other styles get 1.1 × half the style width. The
                                ' CalcObjectMaxMin call here accumulates into the starting limits,
                                ' and those extents are reset before the final measurement.
                                If Drawings(DrawingIndex).StyleArray(tempobject.Style).StyleSolidType = 2 Then
                                    CalcObjectMaxMin(DrawingIndex, tempobject, ThisPicture, txmin, tymin, tzmin, txmax, tymax, tzmax)
                                    thiswidth = txmax - txmin
                                    If thiswidth < tymax - tymin Then
                                        thiswidth = tymax - tymin
                                    End If
                                    If thiswidth < 0.000001 Then
                                        thiswidth = 0.00001
                                    End If
                                    offset1 = thiswidth / 100
                                Else
                                    offset1 = 1.1 * Drawings(DrawingIndex).StyleArray(tempobject.Style).StyleWidth / 2
                                End If
                            Case Else
                                Dim offsettype2 As Integer
                                Dim offsetlevel2 As Integer
                                'object has filltype
                                offsettype2 = Drawings(DrawingIndex).StyleArray(tempobject.Style).FillType
                                offsetlevel2 = Drawings(DrawingIndex).StyleArray(tempobject.Style).FillStyle
                                ' With a fill, FillType 4 triples the offset when FillStyle is
                                ' positive and multiplies it by 1.5 otherwise. FillType 5
                                ' multiplies it by 2.4, and other fills by 1.1. For example,
                                ' Offset 0.2 with FillType 5 gives 0.48.
                                Select Case offsettype2
                                    Case 4
                                        If offsetlevel2 > 0 Then
                                            offset1 = 3 * offset1
                                        Else
                                            offset1 = 1.5 * offset1
                                        End If
                                    Case 5
                                        offset1 = 2.4 * offset1
                                    Case Else
                                        offset1 = 1.1 * offset1
                                End Select
                                If Drawings(DrawingIndex).StyleArray(tempobject.Style).StyleSolidType = 2 Then
                                    CalcObjectMaxMin(DrawingIndex, tempobject, ThisPicture, txmin, tymin, tzmin, txmax, tymax, tzmax)
                                    ' For type 2 styles an offset below 0.02 ends up as 1% of the
                                    ' object's larger extent. Other styles keep an offset of at
                                    ' least 1.1 × half the style width.
                                    If offset1 < 0.02 Then
                                        offset1 = 0.02
                                        abigx = txmax - txmin
                                        If abigx < tymax - tymin Then
                                            abigx = tymax - tymin
                                        End If
                                        If abigx < 0.000001 Then
                                            abigx = 0.000001
                                        End If
                                        offset1 = abigx / 100
                                    End If
                                Else
                                    If offset1 < 1.1 * Drawings(DrawingIndex).StyleArray(tempobject.Style).StyleWidth / 2 Then
                                        offset1 = 1.1 * Drawings(DrawingIndex).StyleArray(tempobject.Style).StyleWidth / 2
                                    End If
                                End If
                        End Select

                        ' The extents are reset, then both objects returned by OffsetObject for
                        ' offset1 are measured into the same limits, so the result is the union of
                        ' the two.
                        OffsetObject(tempobject, offset1, tempobject1, tempobject2)
                        tempobject = tempobject1
                        SetMaxLimitValues(txmin, tymin, tzmin, txmax, tymax, tzmax)
                        CalcObjectMaxMin(DrawingIndex, tempobject, ThisPicture, txmin, tymin, tzmin, txmax, tymax, tzmax)
                        tempobject = tempobject2
                        CalcObjectMaxMin(DrawingIndex, tempobject, ThisPicture, txmin, tymin, tzmin, txmax, tymax, tzmax)

                    Case Else
                        CalcObjectMaxMin(DrawingIndex, tempobject, ThisPicture, txmin, tymin, tzmin, txmax, tymax, tzmax)

                End Select

        End Select

    End Sub

    ''' <summary>
    ''' Returns startcap string name.
    ''' </summary>
    ''' <param name="LineCapNumber">The linecap number. (ObjectEndCapNum)</param>
    Function GetLineCapName(ByVal LineCapNumber As Integer) As String
        ' Names the cap numbers used by the end-style pickers. These numbers are cast straight to
        ' LineCap when drawn, as in DrawComboEndStyle. Values not listed, such as 17, read "None".
        If onerrflag Then On Error Resume Next

        Select Case LineCapNumber
            Case 0
                GetLineCapName = "Flat End"
            Case 1
                GetLineCapName = "Square Anchor"
            Case 2
                GetLineCapName = "Round End"
            Case 3
                GetLineCapName = "Triangle End"
            Case 20
                GetLineCapName = "Arrow End"
            Case 18
                GetLineCapName = "Round Anchor"
            Case 19
                GetLineCapName = "Diamond Anchor"
            Case Else
                GetLineCapName = "None"
        End Select

    End Function

    Sub SetLineCapNumber(ByVal Index As Integer, ByRef theend As Integer)
        If onerrflag Then On Error Resume Next

        ' Set theend variable to actual linecap number based on index
        ' (combobox selection index)

        Select Case Index
            ' The combobox order is Arrow, Diamond, Flat, Round, Round Anchor, Square, Triangle,
            ' matching the names in GetLineCapName. GetLineCapIndex is the exact inverse. An index
            ' outside 0 to 6, such as −1, leaves theend unchanged.
            Case 0
                theend = 20
            Case 1
                theend = 19
            Case 2
                theend = 0
            Case 3
                theend = 2
            Case 4
                theend = 18
            Case 5
                theend = 1
            Case 6
                theend = 3
        End Select
    End Sub

    Sub GetLineCapIndex(ByVal Number As Integer, ByRef Index As Integer)
        If onerrflag Then On Error Resume Next

        'Get the index for the number.  (actual = 0,1,2,3,18,19,20)
        'returned index is for use in the combobox

        Select Case Number
            ' Inverse of SetLineCapNumber: 20 gives 0 and 3 gives 6. A number outside the seven
            ' listed leaves Index unchanged.
            Case 0
                Index = 2
            Case 1
                Index = 5
            Case 2
                Index = 3
            Case 3
                Index = 6
            Case 18
                Index = 4
            Case 19
                Index = 1
            Case 20
                Index = 0
        End Select
    End Sub

    ''' <summary>
    ''' Returns the drawing units that cover one eighth of an inch on screen. w / DpiX is the view
    ''' width in inches, and multiplying by 8 counts eighths. A width of 960 at 96 DPI is 10 inches,
    ''' or 80 eighths, so CRScale 20 gives 0.25 units.
    ''' </summary>
    Function GetConstantScaleBlock(ByVal g As System.Drawing.Graphics, ByVal w As Integer, ByVal TheCRScale As Single) As Single
        If onerrflag Then On Error Resume Next

        Return TheCRScale / (8 * w / g.DpiX)
    End Function

    ''' <summary>
    ''' Parses user text into a Single and returns 0 instead of failing. Any character from the
    ''' reject list, which holds punctuation and lowercase letters, returns 0 at once, so "NaN",
    ''' "1e3" and "2.5ft" all give 0. Uppercase "1E3" reaches Single.Parse with NumberStyles.Float
    ''' and gives 1000. Any exception during parsing also returns 0.
    ''' </summary>
    Function GetTextSingle(ByVal thetext As String) As Single
        Try

            Dim singlestringhold As Single
            Dim bnote As String
            bnote = "?<>:;'\|][}{=_)(*&^%$#@!~`abcdefghijklmnopqrstuvwxyz"
            Dim mg As String
            Dim temps As String
            Dim n As Integer
            For n = 1 To Len(thetext)
                mg = Mid(thetext, n, 1)
                If InStr(bnote, mg) > 0 Then
                    Return 0
                End If
            Next
            temps = LTrim(RTrim(thetext))
            ' These lone signs and separators would otherwise reach Parse. "/" is not in this
            ' routine's reject list, so "/" on its own is caught here, and any other text
            ' containing it fails in Parse and returns 0.
            If temps = "0" Or temps = "" Or temps = "." Or temps = "," Or temps = "-" Or temps = "-." Or temps = "+" Or temps = "/" Or temps = ".." Or temps = "--" Then
                Return 0
            End If
            singlestringhold = Single.Parse(thetext, System.Globalization.NumberStyles.Float)
            Return singlestringhold

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Applies GetTextSingle's rules to a ComboBox's Text, except that "/" is in the reject list
    ''' here, while "0" and "--" are not tested separately.
    ''' </summary>
    Function GetComboBoxSingle(ByVal thecombobox As System.Windows.Forms.ComboBox) As Single
        Dim thetext As String = thecombobox.Text
        Try
            Dim singlestringhold As Single
            Dim bnote As String
            bnote = "?<>:;'\/|][}{=_)(*&^%$#@!~`abcdefghijklmnopqrstuvwxyz"
            Dim mg As String
            Dim temps As String
            Dim n As Integer
            For n = 1 To Len(thetext)
                mg = Mid(thetext, n, 1)
                If InStr(bnote, mg) > 0 Then
                    Return 0
                End If
            Next
            temps = LTrim(RTrim(thetext))
            If temps = "" Or temps = "." Or temps = "," Or temps = "-" Or temps = "-." Or temps = "+" Or temps = "/" Or temps = ".." Then
                Return 0

            End If
            singlestringhold = Single.Parse(thetext, System.Globalization.NumberStyles.Float)
            Return singlestringhold
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Repaints the main view synchronously, and both side views too when Multiview is on. The
    ''' Static flag blocks re-entry: a call made while a repaint started here is still running
    ''' returns at once instead of starting another round.
    ''' </summary>
    Sub TotalRefresh()
        If onerrflag Then On Error Resume Next
        Static no1 As Boolean
        If no1 Then Exit Sub
        no1 = True
        FormMain.PictureBox1.Refresh()
        If Talrarel.Multiview Then
            FormMain.PictureBoxSideLeft.Refresh()
            FormMain.PictureBoxSideRight.Refresh()
        End If
        no1 = False
    End Sub

    ''' <summary>
    ''' Returns matrix of profile elevations. Horizontal distance is measured in drawing lengths.
    ''' </summary>
    ''' <param name="profiledata">profiledata(0,0)=highlightlayerrow 
    ''' profiledata(0,1)=px 
    ''' profiledata(0,2)--py 
    ''' profiledata(0,3)--Station value of first point (px,py) 
    ''' profiledata(0,4)--pz
    '''  profiledata(1,0)=objectrow 
    ''' profiledata(1,1)=x coordinate of second point 
    ''' profiledata(1,2)--py 
    ''' profiledata(1,3)--Station value of second point (px,py) 
    ''' profiledata(1,4)--pz
    ''' </param>
    Sub LoadProfile(ByVal DrawingIndex As Integer, ByVal thisfignum As Integer, ByVal checkendpoints As Boolean, ByVal rejectifnotstationed As Boolean, ByRef profiledata(,) As Single)
        ' Returns matrix of profile elevations. Horizontal distance is measured in drawing lengths.
        If onerrflag Then On Error Resume Next
        ' pxfa, pyfa and pzfa hold the current end point during the walk. As Static variables they
        ' keep their values between calls. Ends count as touching when x and y each differ by less
        ' than predictlength, 0.01 model units, and z is not compared.
        Static pxfa As Single
        Static pyfa As Single
        Static pzfa As Single
        Dim figureobjects() As Integer

        ReDim figureobjects(0)
        If Drawings(DrawingIndex).ObjectArray(thisfignum).kc = 6 Then
            GetFigureObjects(0, DrawingIndex, thisfignum, figureobjects)
        Else
            ReDim figureobjects(1)
            figureobjects(0) = 1
            figureobjects(1) = thisfignum
        End If
        Dim i1 As Integer
        Dim stationvalue!
        Dim predictlength!
        Dim tempxpxc!
        Dim temxpxc!
        Dim temypxc!
        Dim temzpxc!
        Dim tempypxc!
        Dim tempzpxc!
        Dim templ1 As Integer = 0
        Dim profilerow As Integer = 0
        Dim tempnextobjectrow As Integer
        Dim tempnextobjecttype As Integer
        Dim tempthisobjecttype As Integer
        Dim tempobjectnumber As String
        Dim temp1 As Integer
        Dim arcLength As Single
        Dim tx1 As Single
        Dim ty1 As Single
        Dim tx2 As Single
        Dim ty2 As Single
        Dim tz2 As Single
        Dim theobjectrow As Integer

        ' With no members, a one-row array is returned and endflag is set to 1. Otherwise
        ' profiledata gets one row per member plus the start row.
        Select Case figureobjects(0)
            Case Is < 1
                ReDim profiledata(0, 4)
                endflag = 1
                Exit Sub
            Case Else
                ReDim profiledata(figureobjects(0), 4)
                predictlength = 0.01 'model units
                For i1 = 1 To figureobjects(0)

                    theobjectrow = figureobjects(i1)
                    tempthisobjecttype = Drawings(DrawingIndex).ObjectArray(theobjectrow).kc

                    ' templ1 stays 0 until the start point is found, so this block runs only for
                    ' the first member.
                    If templ1 = 0 Then
                        ' A kc 6 object holds its starting station in x1, and −1 there marks it as
                        ' not stationed. With rejectifnotstationed the walk stops and sets endflag
                        ' to 1; otherwise stationing starts from 0.
                        If Drawings(DrawingIndex).ObjectArray(thisfignum).kc = 6 Then
                            stationvalue = Drawings(DrawingIndex).ObjectArray(thisfignum).x1
                        Else
                            stationvalue = 0
                        End If
                        If stationvalue = -1 Then
                            If rejectifnotstationed Then
                                endflag = 1
                                Exit Sub
                            End If
                            stationvalue = 0
                        End If
                        Dim r1 As ObjectType = Drawings(DrawingIndex).ObjectArray(theobjectrow)
                        ' The first member's two ends are copied into temporaries in order: first
                        ' x, second x, first y, second y, first z, second z. For kc 3 the ends are
                        ' taken reversed. A first member whose kc is not 1, 2 or 3 ends the call
                        ' with the array sized but unfilled.
                        Select Case tempthisobjecttype
                            Case 1
                                tempxpxc = r1.x1
                                temxpxc = r1.x2
                                temypxc = r1.y1
                                temzpxc = r1.y2
                                tempypxc = r1.z1
                                tempzpxc = r1.z2
                            Case 2
                                tempxpxc = r1.x1
                                temxpxc = r1.x2
                                temypxc = r1.y1
                                temzpxc = r1.y2
                                tempypxc = r1.z1
                                tempzpxc = r1.z2
                            Case 3
                                tempxpxc = r1.x2
                                temxpxc = r1.x1
                                temypxc = r1.y2
                                temzpxc = r1.y1
                                tempypxc = r1.z2
                                tempzpxc = r1.z1
                            Case Else
                                Exit Sub
                        End Select

                        ' The start point is the first member's end that does not touch the next
                        ' member. If the next member touches the first end, the walk starts from
                        ' the second end, and the reverse. A lone member starts at its first end.
                        ' When the next member touches neither end, the first end is used, and
                        ' with checkendpoints a single warning names that next member.
                        If figureobjects(0) = 1 Then
                            pxfa = tempxpxc
                            pyfa = temypxc
                            pzfa = tempypxc
                        Else
                            tempnextobjectrow = figureobjects(i1 + 1)
                            tempnextobjecttype = Drawings(DrawingIndex).ObjectArray(tempnextobjectrow).kc
                            tempobjectnumber = MakeObjectNumber(tempnextobjecttype, tempnextobjectrow)
                            Dim r2 As ObjectType = Drawings(DrawingIndex).ObjectArray(tempnextobjectrow)
                            Select Case tempnextobjecttype
                                Case 1
                                    If Math.Abs(r2.x1 - tempxpxc) < predictlength And Math.Abs(r2.y1 - temypxc) < predictlength Then
                                        pxfa = temxpxc
                                        pyfa = temzpxc
                                        pzfa = tempzpxc
                                    ElseIf Math.Abs(r2.x2 - tempxpxc) < predictlength And Math.Abs(r2.y2 - temypxc) < predictlength Then
                                        pxfa = temxpxc
                                        pyfa = temzpxc
                                        pzfa = tempzpxc
                                    Else
                                        If Math.Abs(r2.x1 - temxpxc) < predictlength And Math.Abs(r2.y1 - temzpxc) < predictlength Then
                                            pxfa = tempxpxc
                                            pyfa = temypxc
                                            pzfa = tempypxc
                                        ElseIf Math.Abs(r2.x2 - temxpxc) < predictlength And Math.Abs(r2.y2 - temzpxc) < predictlength Then
                                            pxfa = tempxpxc
                                            pyfa = temypxc
                                            pzfa = tempypxc
                                        Else
                                            pxfa = tempxpxc
                                            pyfa = temypxc
                                            pzfa = tempypxc
                                            If checkendpoints AndAlso temp1 = 0 Then
                                                PrintError("Warning, endpoints don't match. Object:  " & tempobjectnumber, "Stations", 0)
                                                temp1 = 1
                                            End If
                                        End If
                                    End If
                                Case 2, 3
                                    ' A spiral neighbour's ends are swapped in the local copy r2
                                    ' only, so the stored object is not changed.
                                    If tempnextobjecttype = 3 Then
                                        TOMSWAP(r2.x1, r2.x2)
                                        TOMSWAP(r2.y1, r2.y2)
                                        TOMSWAP(r2.z1, r2.z2)
                                    End If
                                    If Math.Abs(r2.x1 - tempxpxc) < predictlength And Math.Abs(r2.y1 - temypxc) < predictlength Then
                                        pxfa = temxpxc
                                        pyfa = temzpxc
                                        pzfa = tempzpxc
                                    ElseIf Math.Abs(r2.x2 - tempxpxc) < predictlength And Math.Abs(r2.y2 - temypxc) < predictlength Then
                                        pxfa = temxpxc
                                        pyfa = temzpxc
                                        pzfa = tempzpxc
                                    ElseIf Math.Abs(r2.x1 - temxpxc) < predictlength And Math.Abs(r2.y1 - temzpxc) < predictlength Then
                                        pxfa = tempxpxc
                                        pyfa = temypxc
                                        pzfa = tempypxc
                                    ElseIf Math.Abs(r2.x2 - temxpxc) < predictlength And Math.Abs(r2.y2 - temzpxc) < predictlength Then
                                        pxfa = tempxpxc
                                        pyfa = temypxc
                                        pzfa = tempypxc
                                    Else
                                        pxfa = tempxpxc
                                        pyfa = temypxc
                                        pzfa = tempypxc
                                        If checkendpoints AndAlso temp1 = 0 Then
                                            PrintError("Warning, endpoints don't match. Object:  " & tempobjectnumber, "Stations", 0)
                                            temp1 = 1
                                        End If
                                    End If
                            End Select
                        End If
                        templ1 = 1
                        profiledata(0, 0) = theobjectrow
                        profiledata(0, 1) = pxfa
                        profiledata(0, 2) = pyfa
                        profiledata(0, 3) = stationvalue
                        profiledata(0, 4) = pzfa
                    End If

                    ' For each member, the end that matches the current point is entered and the
                    ' other end becomes the new current point. If neither end matches, the walk
                    ' continues from the member's first stored end and a once-only warning is
                    ' raised.
                    Dim r3 As ObjectType = Drawings(DrawingIndex).ObjectArray(theobjectrow)
                    Select Case tempthisobjecttype
                        Case 1
                            If Math.Abs(r3.x1 - pxfa) < predictlength And Math.Abs(r3.y1 - pyfa) < predictlength Then
                                pxfa = r3.x2
                                pyfa = r3.y2
                                pzfa = r3.z2
                            ElseIf Math.Abs(r3.x2 - pxfa) < predictlength And Math.Abs(r3.y2 - pyfa) < predictlength Then
                                pxfa = r3.x1
                                pyfa = r3.y1
                                pzfa = r3.z1
                            Else
                                pxfa = r3.x1
                                pyfa = r3.y1
                                pzfa = r3.z1
                                StationErrorMessage(checkendpoints, temp1, tempthisobjecttype, theobjectrow)
                            End If
                            ' A line adds the square root of the sum of the squares of CalcLine's
                            ' tx1 and ty1 outputs to the station.
                            CalcLine(r3.x1, r3.y1, r3.z1, r3.x2, r3.y2, r3.z2, tx2, ty2, tx1, ty1, tz2)
                            stationvalue = stationvalue + Math.Sqrt(tx1 * tx1 + ty1 * ty1)
                        Case 2
                            If Math.Abs(r3.x1 - pxfa) < predictlength And Math.Abs(r3.y1 - pyfa) < predictlength Then
                                pxfa = r3.x2
                                pyfa = r3.y2
                                pzfa = r3.z2
                            ElseIf Math.Abs(r3.x2 - pxfa) < predictlength And Math.Abs(r3.y2 - pyfa) < predictlength Then
                                pxfa = r3.x1
                                pyfa = r3.y1
                                pzfa = r3.z1
                            Else
                                pxfa = r3.x1
                                pyfa = r3.y1
                                pzfa = r3.z1
                                StationErrorMessage(checkendpoints, temp1, tempthisobjecttype, theobjectrow)
                            End If
                            ' An arc adds its counterclockwise sweep from betapt to betapc times
                            ' the radius, wrapping through 0 when betapt is larger. With betapt
                            ' 3π/2 and betapc π/2, the sweep is 2π − 3π/2 + π/2 = π, a half
                            ' circle. A stored range of exactly 0 to 2π counts as a full circle.
                            Dim tempdelta As Single
                            If r3.betapt > r3.betapc Then
                                tempdelta = CSng(2 * Math.PI) - r3.betapt + r3.betapc
                            Else
                                tempdelta = r3.betapc - r3.betapt
                            End If
                            If r3.betapc = 0.0# And r3.betapt = CSng(2 * Math.PI) Then
                                tempdelta = CSng(2 * Math.PI)
                            End If
                            arcLength = tempdelta * r3.radius
                            stationvalue = stationvalue + arcLength
                        Case 3
                            ' Spirals test the x2/y2 end first, the reverse of lines and arcs, and
                            ' add the stored x3 to the station.
                            If Math.Abs(r3.x2 - pxfa) < predictlength And Math.Abs(r3.y2 - pyfa) < predictlength Then
                                pxfa = r3.x1
                                pyfa = r3.y1
                                pzfa = r3.z1
                            ElseIf Math.Abs(r3.x1 - pxfa) < predictlength And Math.Abs(r3.y1 - pyfa) < predictlength Then
                                pxfa = r3.x2
                                pyfa = r3.y2
                                pzfa = r3.z2
                            Else
                                pxfa = r3.x1
                                pyfa = r3.y1
                                pzfa = r3.z1
                                StationErrorMessage(checkendpoints, temp1, tempthisobjecttype, theobjectrow)
                            End If
                            stationvalue = stationvalue + r3.x3
                        ' kc 4 and 5 raise a warning. They, and any other kc value, leave the
                        ' point and station unchanged, so their row repeats the previous values.
                        Case 4, 5
                            StationErrorMessage2(checkendpoints, temp1, tempthisobjecttype, theobjectrow)
                    End Select
                    ' Each member writes exactly one row, so the last row index equals the member
                    ' count set by the ReDim.
                    profilerow = profilerow + 1
                    profiledata(profilerow, 0) = theobjectrow
                    profiledata(profilerow, 1) = pxfa
                    profiledata(profilerow, 2) = pyfa
                    profiledata(profilerow, 3) = stationvalue
                    profiledata(profilerow, 4) = pzfa
                Next
        End Select
    End Sub

    ''' <summary>
    ''' Prints the endpoint mismatch warning only while the caller's firsterror flag is 0, then sets
    ''' it to 1 so the walk reports at most once.
    ''' </summary>
    Private Sub StationErrorMessage(ByVal CheckEndpoints As Boolean, ByRef firsterror As Integer, ByVal staobjtype As Integer, ByVal staobjrow As Integer)
        If onerrflag Then On Error Resume Next
        Dim tempobjectnumber1 As String
        If CheckEndpoints AndAlso firsterror = 0 Then
            tempobjectnumber1 = MakeObjectNumber(staobjtype, staobjrow)
            PrintError("Warning, endpoints don't match. Object:  " & tempobjectnumber1, "Stations", 0)
            firsterror = 1
        End If
    End Sub

    ''' <summary>
    ''' Prints the same once-only style of warning for kc 4 or 5 members in a chain. It shares the
    ''' caller's flag with the mismatch warning, so only one of the two messages prints per walk.
    ''' </summary>
    Private Sub StationErrorMessage2(ByVal CheckEndpoints As Boolean, ByRef firsterror As Integer, ByVal staobjtype As Integer, ByVal staobjrow As Integer)
        If onerrflag Then On Error Resume Next
        Dim tempobjectnumber1 As String
        If CheckEndpoints AndAlso firsterror = 0 Then
            tempobjectnumber1 = MakeObjectNumber(staobjtype, staobjrow)
            PrintError("Warning, Point or Text in figure. Object:  " & tempobjectnumber1, "Stations", 0)
            firsterror = 1
        End If
    End Sub

    ''' <summary>
    ''' Formats a station as hundreds, then "+", then the two-digit remainder, then two digits of
    ''' hundredths: 1234.56 gives "12+34.56", 1205 gives "12+05.00" and 0 gives "0+00.00". When the
    ''' hundredths round to 100, as with 1234.996, the function calls itself on the next whole
    ''' station and returns "12+35.00".
    ''' </summary>
    Public Function StringStation(ByVal Station As Single) As String

        If onerrflag Then On Error Resume Next
        Dim tempstring As String
        Dim tempstring1 As String
        Dim temps As Double
        Dim tempfSta As Double
        Dim tempfSta2 As Double

        tempfSta2 = Fix(Station / 100)
        tempfSta = Fix(Station) - tempfSta2 * 100
        If tempfSta < 10 Then
            ' Str puts a leading space before non-negative numbers, so Mid from position 2 skips
            ' it, and single digits get a leading zero.
            tempstring = "0" & Mid(Str(tempfSta), 2, 1)
        Else
            tempstring = Mid(Str(tempfSta), 2, 2)
        End If
        If tempfSta = 0 Then
            tempstring = "00"
        End If
        temps = CInt((Station - Fix(Station) + 0.00001) * 100)
        If temps >= 100 Then Return StringStation(Fix(Station) + 1)
        Select Case temps
            Case Is < 1
                tempstring1 = "00"
            Case Is < 10
                tempstring1 = "0" & Mid(Str(temps), 2, 1)
            Case Else
                tempstring1 = Mid(Str(temps), 2, 2)
        End Select
        StringStation = LTrim(Str(tempfSta2)) + "+" + tempstring + "." & tempstring1
    End Function

    ''' <summary>
    ''' Draws the fence box as a dotted red outline: its x–y footprint in the main view and, with
    ''' Multiview, its x–z and y–z faces in the side views. The corners are reordered so that (x1,
    ''' y1, z1) is the minimum. Each size is raised to at least 1/200 of the main view width, so a
    ''' flat or zero-size fence still shows. The pen width is 2 pixels, expressed in each view's
    ''' drawing units.
    ''' </summary>
    Public Sub DrawFenceRectangle(ByVal g As System.Drawing.Graphics, ByVal x1 As Single, ByVal y1 As Single, ByVal z1 As Single, ByVal x2 As Single, ByVal y2 As Single, ByVal z2 As Single)
        If onerrflag Then On Error Resume Next

        Dim thepen As System.Drawing.Pen
        Dim tempWidth As Single
        Dim tempLength As Single
        Dim tempHeight As Single
        Dim yOffset As Single
        Dim mWidth As Single
        Dim leftheight As Single
        Dim rightheight As Single

        thepen = New Pen(Color.Black)

        'THE BOX IS CONFUSING TO GET RIGHT BEFORE THE SIDE VIEW.
        If onerrflag Then On Error Resume Next
        If x2 < x1 Then TOMSWAP(x1, x2)
        If y2 < y1 Then TOMSWAP(y1, y2)
        If z2 < z1 Then TOMSWAP(z1, z2)
        tempWidth = x2 - x1
        tempLength = y2 - y1
        tempHeight = z2 - z1
        mWidth = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 200
        If Math.Abs(tempLength) < mWidth Then tempLength = mWidth
        If Math.Abs(tempWidth) < mWidth Then tempWidth = mWidth
        If Math.Abs(tempHeight) < mWidth Then tempHeight = mWidth
        yOffset = GetYoffset(CurrentDrawingIndex)

        With thepen
            .DashStyle = Drawing2D.DashStyle.Dot
            .Color = Drawing.Color.Red
            .Width = 2.0 * Drawings(CurrentDrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width
        End With

        'Topview, draw base
        SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
        ' The rectangle's top is yOffset − (y1 + length), which together with SetScale's +CornerY
        ' shift puts drawing y at the correct pixel row. With a view height of 15, y1 of 2 and a
        ' length of 3, the top sits at 10 in the flipped units.
        g.DrawRectangle(thepen, x1, yOffset - (y1 + tempLength), tempWidth, tempLength)
        If Talrarel.Multiview Then
            Dim sideLeftg As Graphics
            Dim sideRightg As Graphics

            ' The side views are drawn directly onto Graphics objects created from the controls
            ' rather than into the buffer bitmaps, and both are disposed after drawing.
            sideLeftg = FormMain.PictureBoxSideLeft.CreateGraphics
            sideRightg = FormMain.PictureBoxSideRight.CreateGraphics

            SetScale(sideLeftg, FormMain.PictureBoxSideLeft.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale)
            SetScale(sideRightg, FormMain.PictureBoxSideRight.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale)
            ' The side-view heights in drawing units are computed as GetYoffset does for the main
            ' view, and they flip z the same way.
            leftheight = FormMain.PictureBoxSideLeft.ClientSize.Height * (Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / FormMain.PictureBoxSideLeft.ClientSize.Width)
            rightheight = FormMain.PictureBoxSideRight.ClientSize.Height * (Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / FormMain.PictureBoxSideRight.ClientSize.Width)

            thepen.Width = 2 * Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / FormMain.PictureBoxSideLeft.ClientSize.Width

            sideLeftg.DrawRectangle(thepen, x1, leftheight - (z1 + tempHeight), tempWidth, tempHeight)
            thepen.Width = 2 * Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / FormMain.PictureBoxSideRight.ClientSize.Width

            sideRightg.DrawRectangle(thepen, y1, rightheight - (z1 + tempHeight), Math.Abs(tempLength), tempHeight)

            sideLeftg.Dispose()
            sideRightg.Dispose()
        End If

        thepen.Dispose()

    End Sub

    ''' <summary>
    ''' Fills the main back buffer with the background colour and immediately paints it onto the
    ''' main PictureBox. With Multiview the side buffers are cleared too, and each side control is
    ''' painted from m_BufferBitmap through CopyDrawingBackground.
    ''' </summary>
    Public Sub ClearScreen()
        If onerrflag Then On Error Resume Next
        Using g1 As System.Drawing.Graphics = FormMain.PictureBox1.CreateGraphics

            m_BufferGraphics.Clear(Color.FromArgb(Talrarel.BackgroundColor))
            CopyDrawingBackground(g1, m_BufferBitmap)

            If Talrarel.Multiview Then
                sideleft_BufferGraphics.Clear(Color.FromArgb(Talrarel.BackgroundColor))
                Using gLeft As System.Drawing.Graphics = FormMain.PictureBoxSideLeft.CreateGraphics
                    CopyDrawingBackground(gLeft, m_BufferBitmap)
                End Using
                sideright_BufferGraphics.Clear(Color.FromArgb(Talrarel.BackgroundColor))
                Using gRight As System.Drawing.Graphics = FormMain.PictureBoxSideRight.CreateGraphics
                    CopyDrawingBackground(gRight, m_BufferBitmap)
                End Using
            End If
        End Using
    End Sub

    ''' <summary>
    ''' The Font constructor falls back to another family for an unknown name instead of throwing,
    ''' so the name is compared after creation. A mismatch or any failure returns Talrarel.FontName.
    ''' </summary>
    Function CheckFontExists(ByVal thisFontName As String) As String
        Try
            Using f As New Font(thisFontName, 10)
                ' The comparison ignores case under the invariant culture, so "arial" matches a
                ' created family named "Arial" and is returned exactly as it was passed in.
                If String.Compare(thisFontName, f.Name, StringComparison.InvariantCultureIgnoreCase) = 0 Then
                    Return thisFontName
                Else
                    Return Talrarel.FontName
                End If
            End Using
        Catch ex As Exception
            Return Talrarel.FontName
        End Try
    End Function

    ''' <summary>
    ''' Owner-draws one item of an end-style ComboBox. SetLineCapNumber turns the item index into a
    ''' LineCap, shown on a 10-pixel black line that ends at a gray marker 15 pixels in from the
    ''' edge. leftright 0 puts the marker at the left and uses a start cap; any other value puts it
    ''' at the right and uses an end cap. An index of −1 leaves the cap number at 0, which draws a
    ''' flat end.
    ''' </summary>
    Sub DrawComboEndStyle(ByVal e As System.Windows.Forms.DrawItemEventArgs, ByVal leftright As Integer)

        Dim leftoffset As Integer
        Dim thisCapIndex As Integer
        leftoffset = 15
        SetLineCapNumber(e.Index, thisCapIndex)
        Dim g1 As Graphics = e.Graphics
        Dim thepen As Pen
        e.DrawBackground()
        ' Draw the list item.
        g1.FillRectangle(Brushes.White, 0, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)
        ' The pen is disposed in Finally, while e.Graphics belongs to the event and is only
        ' released, not disposed.
        thepen = New Pen(Color.Black, 10)
        Try
            If leftright = 0 Then
                g1.DrawLine(Pens.Gray, leftoffset, e.Bounds.Y, leftoffset, e.Bounds.Y + e.Bounds.Height)
                thepen.SetLineCap(CType(thisCapIndex, LineCap), LineCap.Flat, DashCap.Flat)
                g1.DrawLine(thepen, leftoffset, e.Bounds.Y + CInt(e.Bounds.Height / 2), CInt(0.7 * e.Bounds.Width), e.Bounds.Y + CInt(e.Bounds.Height / 2))
            Else
                g1.DrawLine(Pens.Gray, e.Bounds.Width - leftoffset, e.Bounds.Y, e.Bounds.Width - leftoffset, e.Bounds.Y + e.Bounds.Height)
                thepen.SetLineCap(LineCap.Flat, CType(thisCapIndex, LineCap), DashCap.Flat)
                g1.DrawLine(thepen, CInt(0.3 * e.Bounds.Width), e.Bounds.Y + CInt(e.Bounds.Height / 2), e.Bounds.Width - leftoffset, e.Bounds.Y + CInt(e.Bounds.Height / 2))
            End If
        Finally
            thepen.Dispose()
        End Try
        g1 = Nothing
    End Sub

    ''' <summary>
    ''' Grid-cell version of DrawComboEndStyle. It draws inside rect, offsetting by rect.X and
    ''' rect.Y, uses the given colour, and takes a LineCap number directly rather than a combobox
    ''' index.
    ''' </summary>
    Sub DrawDGVComboEndStyle(ByVal e As System.Windows.Forms.DataGridViewCellPaintingEventArgs, ByVal leftright As Integer, ByVal thisCapIndex As Integer, ByVal rect As Rectangle, ByVal thisColor As Color)

        Dim leftoffset As Integer
        leftoffset = 15
        Dim g1 As Graphics = e.Graphics
        Dim thepen As Pen
        g1.FillRectangle(Brushes.White, rect)
        thepen = New Pen(thisColor, 10)
        Try
            Using thepen2 As Pen = New Pen(Color.Gray, 1)
                If leftright = 0 Then
                    g1.DrawLine(thepen2, rect.X + leftoffset, rect.Y, rect.X + leftoffset, rect.Y + rect.Height)
                    thepen.SetLineCap(CType(thisCapIndex, LineCap), LineCap.Flat, DashCap.Flat)
                    g1.DrawLine(thepen, rect.X + leftoffset, rect.Y + CInt(rect.Height / 2), rect.X + CInt(0.7 * rect.Width), rect.Y + CInt(rect.Height / 2))
                Else
                    g1.DrawLine(thepen2, rect.X + rect.Width - leftoffset, rect.Y, rect.X + rect.Width - leftoffset, rect.Y + rect.Height)
                    thepen.SetLineCap(LineCap.Flat, CType(thisCapIndex, LineCap), DashCap.Flat)
                    g1.DrawLine(thepen, rect.X + CInt(0.3 * rect.Width), rect.Y + CInt(rect.Height / 2), rect.X + rect.Width - leftoffset, rect.Y + CInt(rect.Height / 2))
                End If
            End Using
        Finally
            thepen.Dispose()
        End Try
        g1 = Nothing
    End Sub

    ''' <summary>
    ''' Builds the terrain color. Returns RGB value.
    ''' </summary>
    ''' <param name="lightcolor">true for lighter color</param>
    Function GetTerrainColor(ByVal dz As Single, ByVal elevation As Single, ByVal belevation As Single, ByVal lightcolor As Boolean) As Integer
        ' Shades the drawing's TerrainColor3d by the ratio |elevation − belevation| / dz. A dz of
        ' 0 leaves the colour unchanged, and equal elevations darken every channel by 90.
        ' Otherwise the change is ratio × 120 − 80 for the light colour and ratio × 40 − 80 for
        ' the dark one. For a base grey of 128 with ratio 0.5 and the light colour: 60 − 80 = −20,
        ' giving 108. Each channel is clamped to 1..235, and alpha is set to 255.
        If onerrflag Then On Error Resume Next


        Dim thiscolor As Color = Color.FromArgb(Drawings(CurrentDrawingIndex).DrawScreen.TerrainColor3d)
        Dim thisR As Integer
        Dim thisG As Integer
        Dim thisB As Integer
        Dim clipG As Integer
        Dim thiscolorchange As Integer
        If dz = 0 Then
            thiscolorchange = 0
        Else
            If elevation - belevation = 0 Then
                thiscolorchange = -90
            Else
                If lightcolor Then
                    ' Assigning the Single result to an Integer rounds to the nearest value, with
                    ' halves going to even.
                    thiscolorchange = CSng(System.Math.Abs((elevation - belevation) / dz)) * 120 - 80.0
                Else
                    thiscolorchange = CSng(System.Math.Abs((elevation - belevation) / dz)) * 40 - 80.0
                End If
            End If
        End If
        thisR = thiscolor.R + thiscolorchange
        thisG = thiscolor.G + thiscolorchange
        thisB = thiscolor.B + thiscolorchange
        clipG = 235
        If thisR > clipG Then thisR = clipG
        If thisG > clipG Then thisG = clipG
        If thisB > clipG Then thisB = clipG
        If thisR < 1 Then thisR = 1
        If thisG < 1 Then thisG = 1
        If thisB < 1 Then thisB = 1
        Dim aColor As Color = Color.FromArgb(255, thisR, thisG, thisB)
        Return aColor.ToArgb

    End Function

    ''' <summary>
    ''' Builds the embankment color. 
    ''' </summary>
    ''' <param name="dz">The change in elevation between posts.</param>
    ''' <param name="elevation">The elevation at the first post.</param>
    ''' <param name="belevation">The elevation at the second post.</param>
    ''' <returns>Returns drawing RGB value.</returns>
    Function GetEmbankmentColor(ByVal dz As Single, ByVal elevation As Single, ByVal belevation As Single) As Integer
        ' Uses the same shading as the light terrain colour, but starts from the drawing's
        ' Reserved1 colour and clamps channels to 1..245. For example, base 200 with ratio 1 gives
        ' 200 + 40 = 240.
        If onerrflag Then On Error Resume Next


        Dim thiscolor As Color = Color.FromArgb(Drawings(CurrentDrawingIndex).Reserved1)
        Dim thisR As Integer
        Dim thisG As Integer
        Dim thisB As Integer
        Dim clipG As Integer
        Dim thiscolorchange As Integer
        If dz = 0 Then
            thiscolorchange = 0
        Else
            If elevation - belevation = 0 Then
                thiscolorchange = -90
            Else
                thiscolorchange = CSng(System.Math.Abs((elevation - belevation) / dz)) * 120 - 80.0
            End If
        End If
        thisR = thiscolor.R + thiscolorchange
        thisG = thiscolor.G + thiscolorchange
        thisB = thiscolor.B + thiscolorchange
        clipG = 245
        If thisR > clipG Then thisR = clipG
        If thisG > clipG Then thisG = clipG
        If thisB > clipG Then thisB = clipG
        If thisR < 1 Then thisR = 1
        If thisG < 1 Then thisG = 1
        If thisB < 1 Then thisB = 1
        Dim aColor As Color = Color.FromArgb(255, thisR, thisG, thisB)
        Return aColor.ToArgb

    End Function

    ''' <summary>
    ''' Builds a RectangleF from an object's stored box. The origin is bx1 and by1 exactly as
    ''' stored, and the sizes are the absolute differences. The rectangle therefore starts at the
    ''' smaller corner only when bx1 ≤ bx2 and by1 ≤ by2.
    ''' </summary>
    Public Function BoxToRectf(ByVal thisObjectIndex As Integer, ByVal drawingIndex As Integer) As RectangleF
        Dim width = System.Math.Abs(Drawings(drawingIndex).ObjectArray(thisObjectIndex).bx2 - Drawings(drawingIndex).ObjectArray(thisObjectIndex).bx1)
        Dim height = System.Math.Abs(Drawings(drawingIndex).ObjectArray(thisObjectIndex).by2 - Drawings(drawingIndex).ObjectArray(thisObjectIndex).by1)
        Dim rect As New RectangleF(Drawings(drawingIndex).ObjectArray(thisObjectIndex).bx1, Drawings(drawingIndex).ObjectArray(thisObjectIndex).by1, width, height)
        Return rect
    End Function

End Module
