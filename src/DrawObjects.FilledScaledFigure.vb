' Fills polygons with solid, gradient, bitmap-texture or hatch brushes, and draws one object or a
' compiled figure scaled to fit a Graphics surface. DrawObjectScaled measures the object's extent
' on the chosen axis pair, pads it and calls SetScale. It then either passes a compiled figure (kc
' 6) to DrawFigureTotal or draws the object and its labels itself. DrawFigureTotal collects a
' figure's embedded figures and member objects and draws them in two passes, ordered either by
' fill sign around the outlines or by each object's Position. All three methods read the shared
' Drawings array and skip failing statements when onerrflag is set.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math
Partial Module DrawObjects
    ''' <summary>
    ''' Picks a brush from the absolute FillStyle of object ObjectNumber in drawing DrawingIndex and
    ''' fills thePolygon on g. Colours are ARGB integers from the object's color field and from
    ''' Talrarel.BackgroundColor, which serves as the second colour of every gradient and hatch.
    ''' </summary>
    Public Sub DrawFilledPolygon(ByVal ObjectNumber As Integer, ByVal DrawingIndex As Integer, _
                ByVal g As Graphics, ByVal gwidth As Integer, _
            ByVal thePolygon() As PointF)

        ' With onerrflag set, a failing statement such as an out-of-range index is skipped and
        ' drawing goes on, so a fill may come out partly drawn instead of raising.
        If onerrflag Then
            On Error Resume Next
        End If

        Dim pen_thickness As Integer
        Dim drawing_color As Integer
        Dim drawing_fill As Integer
        Dim drawing_transparency As Integer, drawing_rotation As Single

        drawing_color = Drawings(DrawingIndex).ObjectArray(ObjectNumber).color
        ' Reserved6 holds an opacity percentage that is used only by the solid fill below.
        drawing_transparency = Drawings(DrawingIndex).ObjectArray(ObjectNumber).Reserved6
        ' Zero, negative or over-100 percentages all fall back to fully opaque.
        If drawing_transparency < 1 Or drawing_transparency > 100 Then drawing_transparency = 100
        ' Maps percent to an alpha byte, e.g. 50 gives 127.5, which rounds to 128 when stored in
        ' the Integer.
        drawing_transparency = 255 * drawing_transparency / 100
        drawing_rotation = Drawings(DrawingIndex).ObjectArray(ObjectNumber).Rotation
        ' An object whose colour equals the background colour is always filled solid, whatever its
        ' FillStyle says.
        If Drawings(DrawingIndex).ObjectArray(ObjectNumber).color = Talrarel.BackgroundColor Then
            drawing_fill = 1
        Else
            drawing_fill = Drawings(DrawingIndex).ObjectArray(ObjectNumber).FillStyle
        End If


        ' Abs lets the negative FillStyle values that DrawFigureTotal uses to draw fills beneath
        ' outlines select the same brush as their positive counterparts.
        Select Case Abs(drawing_fill)
            Case Is = 0
                'do nothing
            Case Is = 1  'use solid color
                ' The inner FromArgb turns the stored integer into a colour, and the outer call
                ' replaces its alpha with the computed opacity.
                Dim mySolidBrush As New SolidBrush(Color.FromArgb(drawing_transparency, Color.FromArgb(drawing_color)))
                g.FillPolygon(mySolidBrush, thePolygon)
                mySolidBrush.Dispose()
            Case Is = 2
                Dim j As Integer
                ' LineStartCap is reused here as the gradient selector: 1 gives a radial gradient
                ' and any other value gives a linear one.
                Select Case Drawings(DrawingIndex).ObjectArray(ObjectNumber).LineStartCap
                    Case Is = 1
                        Using mypath As New GraphicsPath
                            ' AddLines joins the points in order, and the path gradient runs from
                            ' the object colour at the centre point out to the background colour
                            ' on the boundary.
                            mypath.AddLines(thePolygon)
                            Using myPathBrush As New PathGradientBrush(mypath)
                                myPathBrush.CenterColor = Color.FromArgb(drawing_color)
                                ' A single surround colour is applied to every boundary point.
                                Dim myBlendColor(0) As Color
                                myBlendColor(0) = Color.FromArgb(Talrarel.BackgroundColor)
                                myPathBrush.SurroundColors = myBlendColor
                                g.FillPath(myPathBrush, mypath)
                            End Using
                        End Using
                    Case Else
                        Dim myLinearGradientBrush As LinearGradientBrush
                        Dim maxX, maxY, minX, minY As Single
                        Dim MidX, MidY, totaldiameter As Single
                        Dim X1, Y1, X2, Y2 As Single
                        Dim p1, p2 As PointF
                        ' Sentinel start values make sure the first point scanned replaces each
                        ' extreme.
                        maxX = -1000000000.0!
                        maxY = -1000000000.0!
                        minX = 1000000000.0!
                        minY = 1000000000.0!
                        ' Scans elements 1 to the upper bound of thePolygon to find its bounding
                        ' box.
                        For j = 1 To UBound(thePolygon)
                            If thePolygon(j).X > maxX Then
                                maxX = thePolygon(j).X
                            End If
                            If thePolygon(j).X < minX Then
                                minX = thePolygon(j).X
                            End If
                            If thePolygon(j).Y > maxY Then
                                maxY = thePolygon(j).Y
                            End If
                            If thePolygon(j).Y < minY Then
                                minY = thePolygon(j).Y
                            End If
                        Next
                        MidX = minX + (maxX - minX) / 2
                        MidY = minY + (maxY - minY) / 2
                        ' Takes half the box diagonal and stretches it by 10 percent, so the
                        ' gradient line reaches past the box at any angle; a 30 by 40 box gives a
                        ' diagonal of 50 and a half-length of 27.5.
                        totaldiameter = 1.1 * System.Math.Sqrt((maxX - minX) ^ 2 + (maxY - minY) ^ 2) / 2
                        ' 0.017453293 converts degrees to radians, and the two points sit
                        ' symmetrically about the box centre. Rotation 0 runs the gradient left to
                        ' right from the object colour to the background, and 90 runs it downward
                        ' on a y-down surface.
                        X1 = MidX - totaldiameter * System.Math.Cos(drawing_rotation * 0.017453293) 'now rotate the gradient
                        Y1 = MidY - totaldiameter * System.Math.Sin(drawing_rotation * 0.017453293)
                        X2 = MidX + totaldiameter * System.Math.Cos(drawing_rotation * 0.017453293)
                        Y2 = MidY + totaldiameter * System.Math.Sin(drawing_rotation * 0.017453293)
                        p1 = New PointF(X1, Y1)
                        p2 = New PointF(X2, Y2)
                        myLinearGradientBrush = New LinearGradientBrush(p1, p2, Color.FromArgb(drawing_color), _
                                Color.FromArgb(Talrarel.BackgroundColor))
                        ' Tile repeats the gradient beyond its endpoints, although the stretched
                        ' line already covers the whole box.
                        myLinearGradientBrush.WrapMode = WrapMode.Tile
                        g.FillPolygon(myLinearGradientBrush, thePolygon)
                        myLinearGradientBrush.Dispose()
                End Select
            Case Is = 3 ' talrarel fill, this is the new one that works in Talrarel10
                ' Without a bitmap the whole method returns and nothing is filled.
                If Drawings(DrawingIndex).ObjectArray(ObjectNumber).bmp Is Nothing = True Then
                    Exit Sub
                End If
                Dim scale As Single
                Dim original_width As Single
                scale = gwidth / Drawings(DrawingIndex).DrawScreen.CRScale
                Dim bmp_width As Single
                Dim bmp_height As Single

                Dim bmp_scale As Single
                bmp_width = Drawings(DrawingIndex).ObjectArray(ObjectNumber).bmp.Width
                bmp_height = Drawings(DrawingIndex).ObjectArray(ObjectNumber).bmp.Height
                ' The Rotation field supplies the texture angle in degrees for RotateTransform
                ' below.
                bmp_scale = Drawings(DrawingIndex).ObjectArray(ObjectNumber).Rotation
                ' The radius field gives the width, in drawing units, that the whole bitmap is
                ' scaled to.
                original_width = Drawings(DrawingIndex).ObjectArray(ObjectNumber).radius
                Using mypath As New GraphicsPath
                    mypath.AddLines(thePolygon)

                    Dim mybounds As RectangleF
                    mybounds = mypath.GetBounds
                    Dim tempBit As Bitmap = Drawings(DrawingIndex).ObjectArray(ObjectNumber).bmp
                    ' A negative LineEndCap is read as an ARGB colour with a high alpha byte, and
                    ' that colour is made transparent. tempBit refers to the stored bitmap itself,
                    ' so the change persists in the object.
                    If Drawings(DrawingIndex).ObjectArray(ObjectNumber).LineEndCap < 0 Then
                        ' apparently bitmaps retain the transparency from bitmaps hand drawn from usercontrol.paint event
                        tempBit.MakeTransparent(Color.FromArgb(Drawings(DrawingIndex).ObjectArray(ObjectNumber).LineEndCap))
                    End If
                    Using myTextureBrush As New TextureBrush(tempBit)

                        ' FontBold is reused as the wrap flag: Tile repeats the image across the
                        ' path, and Clamp paints a single copy.
                        If Drawings(DrawingIndex).ObjectArray(ObjectNumber).FontBold = True Then   'wrap
                            myTextureBrush.WrapMode = WrapMode.Tile
                        Else
                            myTextureBrush.WrapMode = WrapMode.Clamp
                        End If
                        Dim bmpscale As Single
                        Dim trX, [trY] As Single


                        ' Converts bitmap pixels to drawing units, e.g. radius 50 with a
                        ' 200-pixel-wide bitmap gives 0.25.
                        bmpscale = original_width / bmp_width
                        trX = mybounds.Width * 0.5 / bmpscale + mybounds.X / bmpscale
                        [trY] = mybounds.Height * 0.5 / bmpscale + mybounds.Y / bmpscale
                        ' TextureBrush transform calls prepend by default, so the last translation
                        ' acts on texture points first. The image is offset, rotated about (trX,
                        ' trY), then scaled, which is why every offset here is divided by
                        ' bmpscale. With bounds X 100 and width 40, bmpscale 0.25 and radius 50,
                        ' trX is 480, which scales back to the bounds centre at 120.
                        myTextureBrush.ScaleTransform(bmpscale, bmpscale) ' this forces the whole image to fit in the space determined by trX, trY
                        myTextureBrush.TranslateTransform(trX, [trY]) ' this moves the textured area to the center of the blue rectangle
                        myTextureBrush.RotateTransform(bmp_scale) ' this rotates the textured area
                        myTextureBrush.TranslateTransform(-trX, -[trY]) ' move the textured area back to center (0,0)
                        ' Moves the image's top-left corner half a scaled image before the centre.
                        ' Continuing the example, 400 + 80 - 100 gives 380, so the 200-pixel image
                        ' spans 95 to 145 after scaling. The height term uses the bitmap's
                        ' height-to-width ratio so the image keeps its proportions.
                        trX = mybounds.X / bmpscale + mybounds.Width * 0.5 / bmpscale - original_width * 0.5 / bmpscale
                        [trY] = mybounds.Y / bmpscale + mybounds.Height * 0.5 / bmpscale - _
                                tempBit.Height / tempBit.Width * original_width * 0.5 / bmpscale
                        myTextureBrush.TranslateTransform(trX, [trY])
                        g.FillPath(myTextureBrush, mypath)
                    End Using
                End Using
            Case Else
                ' Hatch style index is Abs(fill) - 4, so FillStyle 4 maps to HatchStyle 0;
                ' positive values of 57 and above draw nothing.
                If drawing_fill < 57 Then 'hatched color
                    Dim myHatchBrush As HatchBrush
                    myHatchBrush = New HatchBrush((Abs(drawing_fill) - 4), Color.FromArgb(drawing_color), Color.FromArgb(Talrarel.BackgroundColor))
                    g.FillPolygon(myHatchBrush, thePolygon)
                    myHatchBrush.Dispose()
                End If
        End Select

    End Sub
    ''' <summary>
    ''' Fits one object of drawing DrawingIndex onto a w by h surface. Axistype 1 projects onto x
    ''' and z, axistype 2 onto y and z, and any other value onto x and y. The object's extent sets a
    ''' horizontal span and a corner, which go to SetScale before the object is drawn.
    ''' </summary>
    Public Sub DrawObjectScaled(ByVal axistype As Integer,
            ByVal g As System.Drawing.Graphics, ByVal w As Single, ByVal h As Single,
            ByVal DrawingIndex As Integer, ByVal thisobjectrow As Integer, ByVal DrawLabels As Boolean)

        If onerrflag Then
            On Error Resume Next
        End If

        Dim maxhd, maxvd, maxdiameter As Single
        Dim vecdiameter, horzdiameter, totaldiameter As Single
        Dim CornerX, CornerY, CornerZ As Single
        Dim minor_axis As Single
        Dim xp1, yp1 As Single
        Dim lattemp As Single
        Dim aspect_ratio As Single
        Dim p As Pen

        ' A row beyond the object array draws nothing.
        If UBound(Drawings(DrawingIndex).ObjectArray) < thisobjectrow Then
            Exit Sub
        End If

        ' kc 0 marks an erased object.
        If Drawings(DrawingIndex).ObjectArray(thisobjectrow).kc = 0 Then
            Exit Sub    'if it is erased do not draw
        End If
        aspect_ratio = w / h
        Select Case axistype
            Case Is = 1
                vecdiameter = Abs(Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx2 - Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx1)
                lattemp = Abs(Drawings(DrawingIndex).ObjectArray(thisobjectrow).bz2 - Drawings(DrawingIndex).ObjectArray(thisobjectrow).bz1)
                If vecdiameter > lattemp Then
                    maxdiameter = vecdiameter
                Else
                    maxdiameter = lattemp
                End If
            Case Is = 2
                horzdiameter = Abs(Drawings(DrawingIndex).ObjectArray(thisobjectrow).by2 - Drawings(DrawingIndex).ObjectArray(thisobjectrow).by1)
                lattemp = Abs(Drawings(DrawingIndex).ObjectArray(thisobjectrow).bz2 - Drawings(DrawingIndex).ObjectArray(thisobjectrow).bz1)
                If horzdiameter > lattemp Then
                    maxdiameter = horzdiameter
                Else
                    maxdiameter = lattemp
                End If
            Case Else
                vecdiameter = Abs(Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx2 - Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx1)
                horzdiameter = Abs(Drawings(DrawingIndex).ObjectArray(thisobjectrow).by2 - Drawings(DrawingIndex).ObjectArray(thisobjectrow).by1)
                ' Compares the object's own width-to-height ratio with the surface's ratio.
                xp1 = vecdiameter / FunctionsMath.CheckZero(horzdiameter)
                ' Wide objects fit by width; tall ones use height times aspect so the vertical
                ' extent fills the surface. With w 400 and h 200 (aspect 2), a 10 by 8 object
                ' gives a ratio of 1.25, so the span becomes 16.
                If xp1 > aspect_ratio Then
                    maxdiameter = vecdiameter
                Else
                    maxdiameter = horzdiameter * aspect_ratio
                End If
        End Select
        ' Point-sized objects get a minimum span of 0.001, and spans above 9999990 draw nothing.
        If maxdiameter < 0.001 Then maxdiameter = 0.001
        If maxdiameter > 9999990 Then
            Exit Sub
        End If
        p = New Pen(Color.Black)
        ' The margin is a twelfth of the span divided by aspect, and the span grows by four
        ' margins. In the example this is 16 / 24, about 0.667, making the span about 18.67.
        minor_axis = maxdiameter / (aspect_ratio * 12)
        maxdiameter = maxdiameter + 4 * minor_axis
        Select Case axistype
            Case Is = 1
                ' For the two z views the corner is the object's first coordinate less one margin,
                ' not the smaller of its two ends.
                CornerX = Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx1 - minor_axis
                CornerZ = Drawings(DrawingIndex).ObjectArray(thisobjectrow).bz1 - minor_axis
            Case Is = 2
                CornerY = Drawings(DrawingIndex).ObjectArray(thisobjectrow).by1 - minor_axis
                CornerZ = Drawings(DrawingIndex).ObjectArray(thisobjectrow).bz1 - minor_axis
            Case Else
                ' The x-y view centres the object: half the span is taken off horizontally, and
                ' half the span divided by aspect vertically (about 4.67 in the example).
                CornerX = (Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx1 + Drawings(DrawingIndex).ObjectArray(thisobjectrow).bx2) / 2 - maxdiameter / 2
                CornerY = (Drawings(DrawingIndex).ObjectArray(thisobjectrow).by1 + Drawings(DrawingIndex).ObjectArray(thisobjectrow).by2) / 2 - maxdiameter / (2 * aspect_ratio)
        End Select
        Select Case axistype
            Case Is = 1
                SetScale(g, w, CornerX, CornerZ, maxdiameter)
            Case Is = 2
                SetScale(g, w, CornerY, CornerZ, maxdiameter)
            Case Else
                SetScale(g, w, CornerX, CornerY, maxdiameter)
        End Select

        ' Compiled figures are drawn as a whole through DrawFigureTotal with layer visibility
        ' enforced. Other objects are drawn only when their layer is visible.
        Select Case Drawings(DrawingIndex).ObjectArray(thisobjectrow).kc
            Case Is = 6 'compiled figure
                DrawFigureTotal(axistype, DrawingIndex, thisobjectrow, g, p, w, h, CornerX, CornerY, CornerZ, maxdiameter, True)
            Case Else
                If Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer).Visible > 0 Then
                    SetPenColorStyle(axistype, g, p, DrawingIndex, Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer, Drawings(DrawingIndex).ObjectArray(thisobjectrow).Style)
                    ' The same LineStartCap and LineEndCap fields that act as fill selectors above
                    ' serve here as the pen's end caps.
                    p.SetLineCap(Drawings(DrawingIndex).ObjectArray(thisobjectrow).LineStartCap,
                        Drawings(DrawingIndex).ObjectArray(thisobjectrow).LineEndCap, DashCap.Flat)
                    Select Case axistype
                        Case Is = 1
                            ' The first argument is 2 here, while DrawFigureTotal passes its pass
                            ' number (1 and then 0) in the same place.
                            DrawObject(2, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(thisobjectrow), g, p, w, h, maxdiameter, CornerX, CornerZ, False)
                        Case Is = 2
                            DrawObject(2, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(thisobjectrow), g, p, w, h, maxdiameter, CornerY, CornerZ, False)
                        Case Else
                            DrawObject(2, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(thisobjectrow), g, p, w, h, maxdiameter, CornerX, CornerY, False)
                    End Select
                    ' Each label kind (codes 0, 2, 3 and 4) is drawn only when its DrawScreen flag
                    ' equals 1, and always in the layer's colour.
                    If DrawLabels Then
                        If Drawings(DrawingIndex).DrawScreen.ObjectLabels = 1 Then DrawLabel(axistype, g, DrawingIndex, w, h, maxdiameter, thisobjectrow,
                              Drawings(DrawingIndex).ObjectArray(thisobjectrow), 0, Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer).layercolor, 0)
                        If Drawings(DrawingIndex).DrawScreen.RadiusLabels = 1 Then DrawLabel(axistype, g, DrawingIndex, w, h, maxdiameter, thisobjectrow,
                              Drawings(DrawingIndex).ObjectArray(thisobjectrow), 2, Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer).layercolor, 0)
                        If Drawings(DrawingIndex).DrawScreen.Endpoints = 1 Then DrawLabel(axistype, g, DrawingIndex, w, h, maxdiameter, thisobjectrow,
                              Drawings(DrawingIndex).ObjectArray(thisobjectrow), 3, Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer).layercolor, 0)
                        If Drawings(DrawingIndex).DrawScreen.ElevationLabels = 1 Then DrawLabel(axistype, g, DrawingIndex, w, h, maxdiameter, thisobjectrow,
                              Drawings(DrawingIndex).ObjectArray(thisobjectrow), 4, Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer).layercolor, 0)
                    End If
                End If
        End Select
        ' The pen is created and disposed here; DrawFigureTotal only reconfigures it per member.
        p.Dispose()

    End Sub
    ''' <summary>
    ''' Draws a compiled figure at a scale and corner already set by the caller, reusing pen p for
    ''' every member. DrawVisible True skips members on hidden layers, and False draws them
    ''' regardless. DrawScreen.Position chooses between ordering by fill sign and ordering by each
    ''' object's Position value.
    ''' </summary>
    Public Sub DrawFigureTotal(ByVal axistype As Integer, ByVal DrawingIndex As Integer, ByVal thisobjectrow As Integer,
                ByVal g As System.Drawing.Graphics, ByVal p As Pen,
                ByVal w As Integer, ByVal h As Integer, ByVal ThisCornerX As Single, ByVal ThisCornerY As Single,
                ByVal ThisCornerZ As Single, ByVal ThisScale As Single, ByVal DrawVisible As Boolean)

        If onerrflag Then
            On Error Resume Next
        End If

        ' Starting with one element means UBound is 0 when no embedded figures are returned, so
        ' the loops from 1 do nothing.
        Dim emb() As Integer = {0}
        Dim i, iEmb, iFig As Integer
        Dim mysortedlist() As Integer = {0}

        GetEmbeddedFigures(DrawingIndex, thisobjectrow, emb)
        ' Sorting processes embedded figures in ascending row order.
        Array.Sort(emb)
        '*************
        'here is where to change between everything, and sort by position
        '*************
        If Drawings(DrawingIndex).DrawScreen.Position = 0 Then 'all objects on top of each other
            ' In this mode, negative fills are painted before any outline so outlines lie on top
            ' of them, and positive fills are painted last, over the outlines.
            If Drawings(DrawingIndex).ObjectArray(thisobjectrow).FillStyle < 0 Then 'do negative fill only
                DrawFigureFilled(axistype, g, w, h, thisobjectrow, DrawingIndex, ThisScale)
            End If
            For i = 1 To UBound(emb)
                iEmb = emb(i)
                If Drawings(DrawingIndex).ObjectArray(iEmb).FillStyle < 0 Then 'do negative fill only
                    DrawFigureFilled(axistype, g, w, h, iEmb, DrawingIndex, ThisScale)
                End If
            Next
            ' Element 0 of mysortedlist is read as the member count in the loop below.
            GetFigureObjects(0, DrawingIndex, thisobjectrow, mysortedlist)
            Dim mysortedpositionlist(mysortedlist.Length) As PositionType
            Dim iList, iPos As Integer

            Dim temp As Integer
            Dim tempPos As PositionType
            GetFigureSortedByPosition(DrawingIndex, mysortedlist, mysortedpositionlist)

            ' Every member is drawn twice, first with pass 1 and then with pass 0, and the pass
            ' number is passed on to DrawObject.
            For iPos = 1 To 0 Step -1
                For iList = 1 To mysortedlist(0)
                    iEmb = mysortedpositionlist(iList).ObjectNumber
                    ' Only when DrawVisible is set does a hidden layer keep a member from being
                    ' drawn.
                    If DrawVisible Then
                        If Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(iEmb).layer).Visible > 0 Then
                            SetPenColorStyle(axistype, g, p, DrawingIndex, Drawings(DrawingIndex).ObjectArray(iEmb).layer, Drawings(DrawingIndex).ObjectArray(iEmb).Style)
                            p.SetLineCap(Drawings(DrawingIndex).ObjectArray(iEmb).LineStartCap,
                                    Drawings(DrawingIndex).ObjectArray(iEmb).LineEndCap, DashCap.Flat)
                            Select Case axistype
                                Case Is = 1
                                    DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(iEmb), g, p, w, h, ThisScale, ThisCornerX, ThisCornerZ, False)
                                Case Is = 2
                                    DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(iEmb), g, p, w, h, ThisScale, ThisCornerY, ThisCornerZ, False)
                                Case Else
                                    DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(iEmb), g, p, w, h, ThisScale, ThisCornerX, ThisCornerY, False)
                            End Select
                        End If
                    Else
                        SetPenColorStyle(axistype, g, p, DrawingIndex, Drawings(DrawingIndex).ObjectArray(iEmb).layer, Drawings(DrawingIndex).ObjectArray(iEmb).Style)
                        p.SetLineCap(Drawings(DrawingIndex).ObjectArray(iEmb).LineStartCap,
                                    Drawings(DrawingIndex).ObjectArray(iEmb).LineEndCap, DashCap.Flat)
                        Select Case axistype
                            Case Is = 1
                                DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(iEmb), g, p, w, h, ThisScale, ThisCornerX, ThisCornerZ, False)
                            Case Is = 2
                                DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(iEmb), g, p, w, h, ThisScale, ThisCornerY, ThisCornerZ, False)
                            Case Else
                                DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(iEmb), g, p, w, h, ThisScale, ThisCornerX, ThisCornerY, False)
                        End Select
                    End If
                Next
            Next
            If Drawings(DrawingIndex).ObjectArray(thisobjectrow).FillStyle > 0 Then 'do positive fill only
                DrawFigureFilled(axistype, g, w, h, thisobjectrow, DrawingIndex, ThisScale)
            End If
            For i = 1 To UBound(emb)
                iEmb = emb(i)
                If Drawings(DrawingIndex).ObjectArray(iEmb).FillStyle > 0 Then 'do positive fill only
                    DrawFigureFilled(axistype, g, w, h, iEmb, DrawingIndex, ThisScale)
                End If
            Next
        Else 'draw objects by drawing position instead of object number
            ' Slots are indexed by each object's Position, so every Position must lie within the
            ' object array bounds. Two objects with the same Position keep only the one entered
            ' later.
            Dim mysortedpositionlist(UBound(Drawings(DrawingIndex).ObjectArray)) As Integer
            Dim objectvalue As Integer
            Dim iPos As Integer
            Dim iList As Integer
            Dim iObj As Integer
            ' Filled figures go in first, so member objects entered afterwards take over any slot
            ' they share.
            If Drawings(DrawingIndex).ObjectArray(thisobjectrow).FillStyle <> 0 Then
                mysortedpositionlist(Drawings(DrawingIndex).ObjectArray(thisobjectrow).Position) = thisobjectrow
            End If
            For i = 1 To UBound(emb)
                iEmb = emb(i)
                If Drawings(DrawingIndex).ObjectArray(iEmb).FillStyle <> 0 Then
                    mysortedpositionlist(Drawings(DrawingIndex).ObjectArray(iEmb).Position) = iEmb
                End If
            Next
            GetFigureObjects(0, DrawingIndex, thisobjectrow, mysortedlist)
            For i = 1 To mysortedlist(0)
                iEmb = mysortedlist(i)
                mysortedpositionlist(Drawings(DrawingIndex).ObjectArray(iEmb).Position) = iEmb
            Next
            For iPos = 1 To 0 Step -1
                ' Slot order is draw order; slot 0 is not visited and empty slots (value 0) are
                ' skipped.
                For iObj = 1 To UBound(mysortedpositionlist)
                    objectvalue = mysortedpositionlist(iObj)

                    If objectvalue > 0 Then
                        If DrawVisible Then 'only draw visible stuff
                            If Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(objectvalue).layer).Visible > 0 Then
                                ' Figure entries are filled only in pass 1, so every fill is
                                ' painted before the pass-0 drawing of all members.
                                If Drawings(DrawingIndex).ObjectArray(objectvalue).kc = 6 Then
                                    If iPos = 1 Then
                                        DrawFigureFilled(axistype, g, w, h, objectvalue, DrawingIndex, ThisScale)
                                    End If
                                Else
                                    SetPenColorStyle(axistype, g, p, DrawingIndex, Drawings(DrawingIndex).ObjectArray(objectvalue).layer, Drawings(DrawingIndex).ObjectArray(objectvalue).Style)
                                    p.SetLineCap(Drawings(DrawingIndex).ObjectArray(objectvalue).LineStartCap,
                                                    Drawings(DrawingIndex).ObjectArray(objectvalue).LineEndCap, DashCap.Flat)
                                    Select Case axistype
                                        Case Is = 1
                                            DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(objectvalue), g, p, w, h, ThisScale, ThisCornerX, ThisCornerZ, False)
                                        Case Is = 2
                                            DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(objectvalue), g, p, w, h, ThisScale, ThisCornerY, ThisCornerZ, False)
                                        Case Else
                                            DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(objectvalue), g, p, w, h, ThisScale, ThisCornerX, ThisCornerY, False)
                                    End Select
                                End If
                            End If
                        Else ' always draw figure fill
                            ' Without DrawVisible, layer visibility is ignored and figure fills
                            ' and member objects are drawn in the same slot order.
                            If Drawings(DrawingIndex).ObjectArray(objectvalue).kc = 6 Then
                                If iPos = 1 Then
                                    DrawFigureFilled(axistype, g, w, h, objectvalue, DrawingIndex, ThisScale)
                                End If
                            Else
                                SetPenColorStyle(axistype, g, p, DrawingIndex, Drawings(DrawingIndex).ObjectArray(objectvalue).layer, Drawings(DrawingIndex).ObjectArray(objectvalue).Style)
                                p.SetLineCap(Drawings(DrawingIndex).ObjectArray(objectvalue).LineStartCap,
                                                    Drawings(DrawingIndex).ObjectArray(objectvalue).LineEndCap, DashCap.Flat)
                                Select Case axistype
                                    Case Is = 1
                                        DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(objectvalue), g, p, w, h, ThisScale, ThisCornerX, ThisCornerZ, False)
                                    Case Is = 2
                                        DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(objectvalue), g, p, w, h, ThisScale, ThisCornerY, ThisCornerZ, False)
                                    Case Else
                                        DrawObject(iPos, axistype, DrawingIndex, Drawings(DrawingIndex).ObjectArray(objectvalue), g, p, w, h, ThisScale, ThisCornerX, ThisCornerY, False)
                                End Select
                            End If
                        End If
                    End If
                Next
            Next
        End If
    End Sub

End Module
