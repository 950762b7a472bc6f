' Helpers that paint the main form's status text, previews and backgrounds from the current
' drawing and the shared Talrarel colours. Style previews share one path: DrawStylesList and
' DrawStyleItem reach DrawStyleSample, directly or through GetStylePic, and it builds a temporary
' one-line object and hands it to DrawObjects.DrawObject. The status helpers convert stored values
' with ConvertToDrawingUnits before writing them into FormMain toolbar buttons. Most routines turn
' on On Error Resume Next when onerrflag is set, so a failing step is skipped and drawing
' continues.
Imports System
Imports System.Drawing
Imports Gartaria.globals
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing.Drawing2D.LineCap
Imports System.Windows.Forms


Module Draw

    ''' <summary>
    ''' Lengths, radii and elevations are converted to drawing units before display, while azimuths
    ''' and angles are shown as stored. Dimension1 carries the length-type value and Dimension2 the
    ''' angle or second value, so one-value styles update only one button. Styles 12 and 13, and any
    ''' unlisted style, change neither button.
    ''' </summary>
    Public Sub DrawSetDimension()
        If onerrflag Then On Error Resume Next
        Dim theVar As Single
        Select Case ToolSetup.DimensionStyle
            Case 1 ' Line Distances
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.LineLength.Value, theVar)
                FormMain.Dimension1TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
                FormMain.Dimension2TextToolStripButton.Text = FunctionsDraw.StrgNum(SetDimension.LineAzimuth.Value)
            Case 2 ' Line length only
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.LineLength.Value, theVar)
                FormMain.Dimension1TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
            Case 3 ' Line azimuth only
                FormMain.Dimension2TextToolStripButton.Text = FunctionsDraw.StrgNum(SetDimension.LineAzimuth.Value)
            Case 4 ' Circle distances
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.CircleRadius.Value, theVar)
                FormMain.Dimension1TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
                FormMain.Dimension2TextToolStripButton.Text = FunctionsDraw.StrgNum(SetDimension.CircleAngle.Value)
            Case 5 ' Circle radius only
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.CircleRadius.Value, theVar)
                FormMain.Dimension1TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
            Case 6 ' Circle angle only
                FormMain.Dimension2TextToolStripButton.Text = FunctionsDraw.StrgNum(SetDimension.CircleAngle.Value)
            Case 7 ' Spiral distances
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.SpiralLength.Value, theVar)
                FormMain.Dimension1TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.SpiralRadius.Value, theVar)
                FormMain.Dimension2TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
            Case 8 ' Spiral radius only
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.SpiralRadius.Value, theVar)
                FormMain.Dimension2TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
            Case 9 ' Spiral Length
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.SpiralLength.Value, theVar)
                FormMain.Dimension1TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
            Case 10 ' Point Length
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.PointLength.Value, theVar)
                FormMain.Dimension1TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
            Case 11 ' drawing elevation
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.Elevation.Value, theVar)
                FormMain.Dimension2TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
            Case 12 ' static text rotation
            Case 13 ' static text height
            Case 14 ' point radius and elevation
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.PointRadius.Value, theVar)
                FormMain.Dimension1TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, SetDimension.Elevation.Value, theVar)
                FormMain.Dimension2TextToolStripButton.Text = FunctionsDraw.StrgNum(theVar)
        End Select

    End Sub

    ''' <summary>
    ''' Draws a horizontal line of the given style across the full width w so its dash pattern and
    ''' caps can be seen. g is cleared to the background colour first, so any earlier content is
    ''' lost. StartCap and EndCap are passed to Pen.SetLineCap as LineCap values, so 0 is Flat and 2
    ''' is Round.
    ''' </summary>
    Public Sub DrawStyleSample(ByRef g As System.Drawing.Graphics, ByVal Drawingindex As Integer, ThisColor As Integer, ThisStyle As Integer,
                          ByVal w As Integer, ByVal h As Integer, StartCap As Integer, EndCap As Integer)
        If onerrflag Then On Error Resume Next

        Dim drawpen As System.Drawing.Pen
        Dim TheScale As Single
        ' Used to display a sample of the current line style
        Dim TempObject As ObjectType

        drawpen = New Drawing.Pen(Color.Black)
        g.Clear(Color.FromArgb(Talrarel.BackgroundColor))

        ' A style with no offset uses a scale of 2. Otherwise the scale is six times the offset,
        ' held at a floor of 0.001, so an offset of 0.5 gives 3.
        If Drawings(Drawingindex).StyleArray(ThisStyle).Offset = 0 Then
            TheScale = 2
        Else
            TheScale = Drawings(Drawingindex).StyleArray(ThisStyle).Offset * 6
            If TheScale <= 0.001 Then TheScale = 0.001
        End If

        ' Set the scale so one unit = world units
        With TempObject
            ' The sample line runs from x = 0 to x = w at a height of 0.3 of the scale, on the
            ' drawing's current layer.
            .kc = 1
            .x1 = 0
            .x2 = w
            .y1 = TheScale * 0.3
            .y2 = TheScale * 0.3
            .Style = ThisStyle
            .layer = Drawings(Drawingindex).DrawScreen.Layer
        End With

        Call FunctionsDraw.SetScale(g, w, 0, 0, TheScale)
        g.SmoothingMode = SmoothingMode.None

        ' SetPen color and style
        Call FunctionsDraw.SetPenColorStyle(0, g, drawpen, Drawingindex, 0, ThisStyle)

        ' Setting the colour after SetPenColorStyle makes ThisColor the final pen colour.
        drawpen.Color = Color.FromArgb(ThisColor)
        ' The pen gets a minimum width of 1.8 × scale / w, so a scale of 2 on a 30-pixel sample
        ' gives at least 0.12.
        If drawpen.Width < 1.8 * TheScale / w Then drawpen.Width = (1.8 * TheScale / w)
        drawpen.SetLineCap(StartCap, EndCap, DashCap.Flat)

        Call DrawObjects.DrawObject(2, 0, Drawingindex, TempObject, g, drawpen, w, h, TheScale, 0, 0, False)
        drawpen.Dispose()

    End Sub

    ''' <summary>
    ''' Returns a bitmap filled with the layer's colour and labelled with its name in 8-point bold
    ''' of the given font family. The copy is taken inside the Using blocks because the working
    ''' bitmap is disposed when they end.
    ''' </summary>
    Public Function DrawLayerItem(ByVal TheLayers() As LayerType, ByVal ThisIndex As Integer, ByVal ThisFont As Font, ByVal theRect As Rectangle) As Bitmap
        ' returns a bitmap that shows the color and layer name of this index
        Dim WhiteBrush As SolidBrush, bm As Bitmap
        Dim i As Integer = ThisIndex
        WhiteBrush = New SolidBrush(Color.FromArgb(TheLayers(i).layercolor))

        Using bmp As New Bitmap(theRect.Width, theRect.Height)
            Using g = Graphics.FromImage(bmp)
                g.FillRectangle(WhiteBrush, theRect)
                Dim MyBrush As SolidBrush
                ' Text contrast rule shared by several routines: if the red, green and blue
                ' channels sum to more than 384 the text is black, otherwise white. For example
                ' (200, 200, 0) sums to 400 and gets black.
                If CInt(WhiteBrush.Color.R) + WhiteBrush.Color.G + WhiteBrush.Color.B > 128 + 128 + 128 Then
                    MyBrush = Brushes.Black
                Else
                    MyBrush = Brushes.White
                End If
                Using layerFont As New Font(ThisFont.Name, 8, FontStyle.Bold)
                    g.DrawString(TheLayers(i).layername, layerFont, MyBrush, 0, 4)
                End Using
                bm = DirectCast(bmp.Clone, Bitmap)
            End Using
        End Using
        WhiteBrush.Dispose()
        Return bm
    End Function

    ''' <summary>
    ''' Fills the rectangle with thisColor and writes theText inside it, wrapped to the rectangle,
    ''' using the same black-or-white contrast rule.
    ''' </summary>
    Public Sub DrawFillColorTextItem(ByVal g As System.Drawing.Graphics, ByVal theText As String, ByVal ThisFont As System.Drawing.Font, ByVal thisColor As Color,
                                       ByVal theRect As Rectangle)
        Using forecolorBrush As New SolidBrush(thisColor)
            g.FillRectangle(forecolorBrush, theRect)

            Dim foreText As SolidBrush
            If CInt(forecolorBrush.Color.R) + forecolorBrush.Color.G + forecolorBrush.Color.B > 128 + 128 + 128 Then
                foreText = Brushes.Black
            Else
                foreText = Brushes.White
            End If
            g.DrawString(theText, ThisFont, foreText, theRect)
        End Using
    End Sub

    ''' <summary>
    ''' Renders the style sample with flat caps in theColor, then returns a clone so the result
    ''' outlives the disposed working bitmap.
    ''' </summary>
    Public Function DrawStyleItem(ByVal TheStyles() As StyleType, ByVal ThisStyleIndex As Integer, ByVal ThisDrawingIndex As Integer, ByVal theRect As Rectangle, theColor As Color) As Bitmap
        ' returns a bitmap that shows the color and name of this index
        Using bmp As New Bitmap(theRect.Width, theRect.Height)
            Using g = Graphics.FromImage(bmp)
                Using myPen = New Drawing.Pen(theColor)
                    ' Draw the styles sample picture
                    Call DrawStyleSample(g, ThisDrawingIndex, theColor.ToArgb, ThisStyleIndex, theRect.Width, theRect.Height, 0, 0)
                    Return DirectCast(bmp.Clone, Bitmap)
                End Using
            End Using
        End Using
    End Function
    ''' <summary>
    ''' Draws into the caller's bitmap in place, choosing black or white from the background colour
    ''' by the RGB-sum rule and using round caps at both ends.
    ''' </summary>
    Public Sub GetStylePic(ByVal DrawingIndex As Integer, ByVal TheStyleRow As Integer, w As Integer, h As Integer, ByRef ThisBMP As Bitmap)

        If onerrflag Then On Error Resume Next

        Dim g As Graphics, TheForeColor As Integer, backBrush As SolidBrush

        backBrush = New SolidBrush(Color.Yellow)
        backBrush.Color = Color.FromArgb(Talrarel.BackgroundColor)
        Dim fore As SolidBrush = New SolidBrush(Color.Black)
        If CInt(backBrush.Color.R) + backBrush.Color.G + backBrush.Color.B > 128 + 128 + 128 Then
            TheForeColor = Color.Black.ToArgb
        Else
            TheForeColor = Color.White.ToArgb
        End If
        g = Graphics.FromImage(ThisBMP)
        g.Clear(Color.FromArgb(Talrarel.BackgroundColor))
        g.SmoothingMode = SmoothingMode.None
        ' Draw the styles sample picture
        Call DrawStyleSample(g, DrawingIndex, TheForeColor, TheStyleRow, w, h, 2, 2)
        g.Dispose()
        backBrush.Dispose()
        fore.Dispose()

    End Sub

    ''' <summary>
    ''' Owner-draw painter for one row of a styles list box. It maps the display index to a style
    ''' row and paints a white strip the width of the client area. It then draws a 30×16 sample at
    ''' the left edge and the style name 30 pixels in.
    ''' </summary>
    Public Sub DrawStylesList(ByVal DrawingIndex As Integer, ByVal TheStyles() As StyleType, ByVal ThisListBox As System.Windows.Forms.Listbox,
                              ByVal ThisIndex As Integer, ByVal ThisFont As Font, g As System.Drawing.Graphics,
                              ByVal x As Integer, ByVal y As Integer)

        ' Draws the line styles list box
        If onerrflag Then On Error Resume Next

        Dim StyleRow As Integer = GetStyleRowFromDisplayIndex(TheStyles, ThisIndex)

        Dim w As Integer = 30, h As Integer = 16
        Dim ThisBMP As New Bitmap(w, h), thePen As System.Drawing.Pen

        ' Sets the ThisBMP with the Styles pic
        Call GetStylePic(DrawingIndex, StyleRow, w, h, thisBMP)

        g.FillRectangle(Brushes.White, x, y, ThisListBox.ClientSize.Width, h)
        g.DrawImage(ThisBMP, 0, y + 1)

        Dim fw As New Font("Arial", 9, FontStyle.Bold)
        g.DrawString(TheStyles(StyleRow).StyleName, fw, Brushes.Black, 30, y)

        ' draw this item
        If (ThisIndex > -1) AndAlso ThisListBox.GetSelected(ThisIndex) AndAlso (Not StylesListMouseDown) Then
            thePen = New Pen(Color.Black)
            thePen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            thePen.Color = Color.LimeGreen
            thePen.Width = 2
            g.DrawRectangle(thePen, -1, y + 1, ThisListBox.Width, h - 2)
            thePen.Dispose()
        End If

        ThisBMP.Dispose()
        fw.Dispose()

    End Sub

    ''' <summary>
    ''' With snap on, the point is rounded to the nearest snap increment before display, and the
    ''' converted cursor position goes to the coordinate button. The delta button shows the offset
    ''' from the mouse-down point in drawing units, or zeros when MouseMoveFlag is not 1.
    ''' </summary>
    Public Sub DrawCursorCoordinates(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        ' Displays the values in the current units

        Dim Ex As Single, Ey As Single, ez As Single
        Dim DX As Single, Dy As Single, Dz As Single
        Dim s As String

        If onerrflag Then On Error Resume Next

        If Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn = 1 Then
            ' Snapping is done only when the x and y quotients are below 32000. CInt rounds half
            ' to even, so with an increment of 0.5, x = 3.7 gives 7 × 0.5 = 3.5.
            If (x / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement < 32000) And (y / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement < 32000) Then
                x = CInt(x / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement) * Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement
                y = CInt(y / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement) * Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement
                z = CInt(z / Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement) * Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement
            End If
        End If

        ' Show the coordinates
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, x, Ex)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, y, Ey)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, z, ez)

        s = FunctionsDraw.StrgNum(Ex) + "  " + FunctionsDraw.StrgNum(Ey) + "  " + FunctionsDraw.StrgNum(ez)
        FormMain.CoordinateToolStripButton.Text = s

        ' Show the deltas
        If MouseMoveFlag = 1 Then
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, MouseDownX, Dx)
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, MouseDownY, Dy)
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, MouseDownZ, Dz)
            ' The x, y and z parameters are reused here to hold the deltas.
            x = Ex - Dx : y = Ey - Dy : z = ez - Dz
        Else
            x = 0 : y = 0 : z = 0
        End If
        s = FunctionsDraw.StrgNum(x) + "  " + FunctionsDraw.StrgNum(y) + "  " + FunctionsDraw.StrgNum(z)
        FormMain.DeltaToolStripButton.Text = s
        Exit Sub

    End Sub

    ''' <summary>
    ''' Shows a colour dialog seeded with ThisColor and the stored custom colours, and returns the
    ''' chosen colour as ARGB. On OK the dialog's custom colours are kept in CustomColor, copied by
    ''' CopyCustomColors and saved with My.Settings. Cancel returns 1 and leaves the stored custom
    ''' colours unchanged.
    ''' </summary>
    Public Function GetColor(ByVal ThisColor As Integer) As Integer
        If onerrflag Then On Error Resume Next
        Dim cd As ColorDialog
        Dim ThisCustomColor() As Integer
        cd = New ColorDialog
        cd.AllowFullOpen = True
        cd.CustomColors = CustomColor
        cd.ShowHelp = True
        cd.Color = Color.FromArgb(ThisColor)

        If cd.ShowDialog = DialogResult.OK Then
            GetColor = cd.Color.ToArgb
            ThisCustomColor = cd.CustomColors
            CustomColor = ThisCustomColor
            Call CopyCustomColors()
            My.Settings.Save()
            cd.Dispose()
            Exit Function
        Else
            GetColor = 1
            cd.Dispose()
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Returns early on a zero-size clip area because LinearGradientBrush rejects an empty
    ''' rectangle. The area is filled with the light colour, then a dark-to-light gradient is
    ''' painted over it at -90 degrees.
    ''' </summary>
    Public Sub DrawGradientFill(g As Graphics)
        If onerrflag Then On Error Resume Next

        ' fills the background with a gradient fill
        If g.VisibleClipBounds.Width = 0 Or g.VisibleClipBounds.Height = 0 Then Exit Sub

        Dim rect As New System.Drawing.Rectangle(0, 0, g.VisibleClipBounds.Width, g.VisibleClipBounds.Height)

        Using lightBrush As New SolidBrush(Talrarel.CrBackColorLight)
            g.FillRectangle(lightBrush, rect)
        End Using
        Using gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(rect, Talrarel.CrBackColorDark, Talrarel.CrBackColorLight, -90.0F)
            g.FillRectangle(gradientBrush, rect)
        End Using

    End Sub
    ''' <summary>
    ''' Same zero-size guard as DrawGradientFill, but it paints only the flat light colour.
    ''' </summary>
    Public Sub DrawGradientFillMetro(g As Graphics)
        If onerrflag Then On Error Resume Next

        ' fills the background with a metro fill
        If g.VisibleClipBounds.Width = 0 Or g.VisibleClipBounds.Height = 0 Then Exit Sub
        Dim rect As New System.Drawing.Rectangle(0, 0, g.VisibleClipBounds.Width, g.VisibleClipBounds.Height)
        Using lightBrush As New SolidBrush(Talrarel.CrBackColorLight)
            g.FillRectangle(lightBrush, rect)
        End Using

    End Sub

    ''' <summary>
    ''' Fills the visible clip area with the light colour and, unlike the gradient fills, has no
    ''' zero-size check.
    ''' </summary>
    Public Sub DrawSolidFill(ByVal g As System.Drawing.Graphics)
        If onerrflag Then On Error Resume Next

        ' fills the background with a solid color
        Using fillBrush As New SolidBrush(Talrarel.CrBackColorLight)
            Dim rect As New System.Drawing.Rectangle(0, 0, g.VisibleClipBounds.Width, g.VisibleClipBounds.Height)
            g.FillRectangle(fillBrush, rect)
        End Using

    End Sub

    Public Sub InitilizeDialogForm(ByVal theForm As System.Windows.Forms.Form)
        If onerrflag Then On Error Resume Next

        ' Gives any dialog form the Talrarel look and icon
        theForm.Icon = FormMain.Icon
        theForm.BackColor = SystemColors.ControlLightLight

    End Sub
    ''' <summary>
    ''' Letterbox or pillarbox fit. If the picture is wider in aspect than the area, it takes the
    ''' full width and is centred vertically; otherwise it takes the full height and is centred
    ''' horizontally. For example, a 200×100 picture in a 300×300 area is drawn 300×150 at y = 75.
    ''' </summary>
    Public Sub DrawFitToWindow(ByVal pic As Bitmap, ByVal g As Graphics)
        ' Draws the pic to fill the given graphic area while keeping aspect ratio
        If onerrflag Then On Error Resume Next

        Dim picHeight As Integer, picX As Integer, picY As Integer, picWidth As Integer
        Dim PicAspect As Single = CType((pic.Width / pic.Height), Single)

        With g
            If PicAspect > .VisibleClipBounds.Width / .VisibleClipBounds.Height Then
                picWidth = .VisibleClipBounds.Width
                picHeight = CType(picWidth / PicAspect, Integer)
                picY = CType(.VisibleClipBounds.Height / 2 - picHeight / 2, Integer)
            Else
                picHeight = .VisibleClipBounds.Height
                picWidth = CType(picHeight * PicAspect, Integer)
                picX = CType(.VisibleClipBounds.Width / 2 - picWidth / 2, Integer)
            End If
            .DrawImage(pic, picX, picY, picWidth, picHeight)
        End With

    End Sub

    ''' <summary>
    ''' Paints a bitmap the size of ToolStripLabel3 in the drawing's terrain colour and makes it the
    ''' label's background. The old image is disposed only after the new one is assigned, so the
    ''' label never points at a disposed image.
    ''' </summary>
    Public Sub DrawTerrainColorLabel()
        Dim bm As Bitmap
        ' Used in the terrain surface view
        If onerrflag Then On Error Resume Next
        ' Draw the pic
        bm = New Bitmap(FormMain.ToolStripLabel3.Width, FormMain.ToolStripLabel3.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        Using g As Graphics = Graphics.FromImage(bm)
            Using terrainBrush As New SolidBrush(Color.FromArgb(Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_TerrainColor))
                g.FillRectangle(terrainBrush, bm.GetBounds(Drawing.GraphicsUnit.Pixel))
                Dim oldImage As Image = FormMain.ToolStripLabel3.BackgroundImage
                FormMain.ToolStripLabel3.BackgroundImage = bm
                If oldImage IsNot Nothing Then oldImage.Dispose()
            End Using
        End Using

    End Sub
    ''' <summary>
    ''' Paints the caption-bar strip showing the current tool title and its instruction. The strip
    ''' starts 50 pixels right of the menu strip and ends 10 pixels left of the close bar, with top
    ''' cBorder + 3 and height cCaption - 12. It also records the instruction in LastInstruction.
    ''' </summary>
    Public Sub DrawInstructions(ByVal g As System.Drawing.Graphics)
        ' Draw the top of form toolbar and tool instructions
        Dim theRect As New Rectangle(FormMain.MenuStrip1.Right + 50, cBorder + 3, FormMain.ClientSize.Width - (FormMain.MenuStrip1.Right + FormMain.CloseBBar.Width + 60), cCaption - 12)
        Dim s1 As String, s2 As String

        ' Select the instruction title
        Select Case MasterRow
            Case maRowSystem.mrFreehand
                s1 = "Edit: Freehand"
            Case maRowSystem.mrZoomscreenbox
                s1 = "Drag Screen"
            Case maRowSystem.mrZoomwindow
                s1 = "Zoom In Fence"
            Case Else
                Select Case MasterCol
                    Case 0
                        s1 = "No Tool Selected"
                    Case Else
                        s1 = ToolSetup.ToolName
                End Select
        End Select
        LastInstruction = ToolSetup.Instruction

        With g
            ' Draw The instructions 
            Using darkBrush As New SolidBrush(Talrarel.CrBackColorDark)
                .FillRectangle(darkBrush, theRect)
            End Using
            ' A light wash at alpha 80 of 255 is laid over the dark fill, giving a tint between
            ' the two theme colours.
            Using lightBrush As New SolidBrush(Color.FromArgb(80, Talrarel.CrBackColorLight))
                .FillRectangle(lightBrush, theRect)
            End Using
            s2 = s1 + ":  " + ToolSetup.Instruction
            Using textBrush As New SolidBrush(Talrarel.CrTextColor)
                .DrawString(s2, FormMain.Font, textBrush, theRect.X + 10, theRect.Y + 2)
            End Using
            ' Draw the top of screen separator bar
            .DrawLine(Pens.Goldenrod, cBorder, cCaption - 2, FormMain.ClientSize.Width - cBorder, cCaption - 2)
        End With

    End Sub

End Module
