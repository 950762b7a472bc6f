Option Explicit On 
Imports System.Drawing.Printing
#If Not PocketPC Then
Imports System.Drawing.Drawing2D
#End If

Module print
    '   Printing functions for Talrarel

    Public WithEvents pd As New PrintDocument
    Private PrintDrawingDialog As New PrintDrawingDialog()
    Public PrintDrawScreen As DrawScreenType
    ''' <summary>
    ''' These hold the column and row of the page being printed. They must be set before each Print
    ''' call.
    ''' </summary>
    Public printerpagecol As Integer
    Public printerpagerow As Integer

#If Not PocketPC Then
    Public Sub PrintActivate()

        '   Display print dialog then print file
        If onerrflag Then On Error Resume Next

        ' An empty name means no settings were saved for this drawing, so the dialog opens with
        ' the current printer defaults.
        If Drawings(CurrentDrawingIndex).Prn.PrinterName <> "" Then  '   Use existing settings

            pd.PrinterSettings.PrinterName = Drawings(CurrentDrawingIndex).Prn.PrinterName
            pd.DefaultPageSettings.Landscape = Drawings(CurrentDrawingIndex).Prn.PrinterLandScape
            pd.DefaultPageSettings.PaperSize = Drawings(CurrentDrawingIndex).Prn.PrinterPaperSize

        End If

        PrintDrawingDialog.ShowDialog()

        Exit Sub


    End Sub
#End If

    ''' <summary>
    ''' This handler never sets HasMorePages, so each Print call gives one page. The caller picks
    ''' that page through printerpagecol and printerpagerow.
    ''' </summary>
    Private Sub PrintDrawingWindow(sender As Object, e As PrintPageEventArgs) Handles pd.PrintPage

        '  prints window contents with scale bar and page information block
        '  scales page contents if necessary

        '  calculations entirely in inches

        Dim DrawScale As New ObjectType
        Dim pen As Pen = New Pen(Color.Black)
        Dim PrintBLX, PrintBLY As Single '   Lower left corner of box to be printed
        Dim PrintBRX, PrintBRY As Single '   Upper right corner of box to be printed
        Dim PBoxRect As Rectangle
        Dim CornerX, CornerY As Single
        Dim PAGEWIDTH, PAGEHEIGHT, SCALERATIO As Single
        Dim ErrX As Integer
        Dim iPBLX, iPBLY As Integer
        Dim r As Region
        Dim drawingUnits As Integer

        If onerrflag Then On Error GoTo L1

        ' A zero ratio would give a zero CRScale and an empty drawing box, so the page is skipped.
        If Drawings(CurrentDrawingIndex).Prn.pagescaleratio = 0 Then pen.Dispose() : Exit Sub

        Dim x_dpi As Integer = CInt(e.Graphics.DpiX)
        Dim y_dpi As Integer = CInt(e.Graphics.DpiY)
        ' When units is above 2, page sizes are held in centimetres. They become inches here, and
        ' the ratio becomes drawing units per inch.
        If Drawings(CurrentDrawingIndex).Prn.units > 2 Then '               Mod V6.0.2
            CornerX = Drawings(CurrentDrawingIndex).Prn.pagecornerx '          Mod V6.0.2
            CornerY = Drawings(CurrentDrawingIndex).Prn.pagecornery '          Mod V6.0.2
            PAGEWIDTH = CSng(Drawings(CurrentDrawingIndex).Prn.pagewidth / 2.54) '   Width of printed page in inches  Mod V6.0.2
            PAGEHEIGHT = CSng(Drawings(CurrentDrawingIndex).Prn.pageheight / 2.54) '   Height of printed page in inches  Mod V6.0.2
            SCALERATIO = CSng(Drawings(CurrentDrawingIndex).Prn.pagescaleratio * 2.54) '   Scale of printed page   Mod V6.0.2
        Else    '  Mod V6.0.2
            CornerX = Drawings(CurrentDrawingIndex).Prn.pagecornerx '          Mod V6.0.2
            CornerY = Drawings(CurrentDrawingIndex).Prn.pagecornery '          Mod V6.0.2
            PAGEWIDTH = Drawings(CurrentDrawingIndex).Prn.pagewidth '   Width of printed page in inches  Mod V6.0.2
            PAGEHEIGHT = Drawings(CurrentDrawingIndex).Prn.pageheight '   Height of printed page in inches  Mod V6.0.2
            SCALERATIO = Drawings(CurrentDrawingIndex).Prn.pagescaleratio '   Scale of printed page   Mod V6.0.2
        End If

        Dim pagewidthin, pageheightin As Single
        pagewidthin = CSng(e.Graphics.VisibleClipBounds.Width)
        pageheightin = CSng(e.Graphics.VisibleClipBounds.Height)
        ' libgdiplus (Mono) gives a printer page no visible clip bounds, so there the page bounds stand in.
        If pagewidthin <= 0 Then pagewidthin = e.PageBounds.Width : pageheightin = e.PageBounds.Height
        ' VisibleClipBounds is in hundredths of an inch, so dividing by 100 gives inches and
        ' multiplying by dpi gives printer dots. Half of the spare width goes on each side, which
        ' centres the printed area. For example, a width of 850, PAGEWIDTH 8 and 600 dpi gives
        ' (8.5 - 8) * 600 / 2 = 150 dots, and PrintBRX = 5100 - 150 = 4950.
        PrintBLX = ((pagewidthin / 100 - PAGEWIDTH) * x_dpi) / 2 '          Left side and bottom are fixed
        PrintBLY = ((pageheightin / 100 - PAGEHEIGHT) * y_dpi) / 2
        PrintBRX = pagewidthin * x_dpi / 100 - PrintBLX
        PrintBRY = pageheightin * y_dpi / 100 - PrintBLY

        ' The values go back to hundredths of an inch. The box grows by 2 on each edge so lines
        ' that lie exactly on the boundary are not clipped away.
        iPBLX = CInt(100 * PrintBLX / x_dpi - 2)
        iPBLY = CInt(100 * PrintBLY / y_dpi - 2)
        '   Create print box rectangle
        PBoxRect.X = iPBLX                   '   X coord of LL corner of box
        PBoxRect.Y = iPBLY                   '   Y coord of LL corner of box
        PBoxRect.Width = CInt(100 * (PrintBRX - PrintBLX) / x_dpi + 2) '   X Extent of box
        PBoxRect.Height = CInt(100 * (PrintBRY - PrintBLY) / y_dpi + 2) '   Y extent of box
        '   Create print box region
        ' It is given in printer dots, because libgdiplus (Mono) reads a clip set in hundredths of an
        ' inch as dots once DrawWindow switches to pixel units.
        Dim PBoxDots As New RectangleF(PBoxRect.X * x_dpi / 100, PBoxRect.Y * y_dpi / 100, PBoxRect.Width * x_dpi / 100, PBoxRect.Height * y_dpi / 100)
        e.Graphics.PageUnit = GraphicsUnit.Pixel
        r = New Region(PBoxDots)
        e.Graphics.SetClip(r, CombineMode.Replace)

        '   Draw the drawing into this page with a drawscale of PrintDrawScreen

        PrintDrawScreen.CRScale = (PAGEWIDTH + PrintBLX / x_dpi) * SCALERATIO  'scale to fit width of printed page
        If Drawings(CurrentDrawingIndex).Prn.units > 2 Then '       Mod V6.0.2
            ' Each page column moves right by one printed width in drawing units. The left margin
            ' is taken off so the page's own margin area does not shift the drawing.
            PrintDrawScreen.CornerX = printerpagecol * SCALERATIO * PAGEWIDTH + CornerX - PrintBLX * SCALERATIO / x_dpi '        Mod V6.0.2
            PrintDrawScreen.CornerY = printerpagerow * SCALERATIO * PAGEHEIGHT + CornerY '   Mod V6.0.2  Don't extract y_dpi, odd page number fix
        Else
            PrintDrawScreen.CornerX = printerpagecol * SCALERATIO * PAGEWIDTH + CornerX - PrintBLX * SCALERATIO / x_dpi '        Mod V6.0.2
            PrintDrawScreen.CornerY = printerpagerow * SCALERATIO * PAGEHEIGHT + CornerY '   Mod V6.0.2  Don't extract y_dpi, odd page number fix
        End If
        PrintDrawScreen.Units = Drawings(CurrentDrawingIndex).Prn.units
        PrintDrawScreen.GridOffOn = CShort(CInt(Drawings(CurrentDrawingIndex).Prn.GridLines))
        PrintDrawScreen.GridIncrement = Drawings(CurrentDrawingIndex).Prn.GridIncrement

        PrintDrawScreen.FontName = Talrarel.FontName '   Set font name
        PrintDrawScreen.PrintFlag = True '   Mod V7.??  V7.1.2 moved up here from next statement
        PrintDrawScreen.ObjectLabels = Drawings(CurrentDrawingIndex).DrawScreen.ObjectLabels
        PrintDrawScreen.RadiusLabels = Drawings(CurrentDrawingIndex).DrawScreen.RadiusLabels
        PrintDrawScreen.FigureLabels = Drawings(CurrentDrawingIndex).DrawScreen.FigureLabels
        PrintDrawScreen.ElevationLabels = Drawings(CurrentDrawingIndex).DrawScreen.ElevationLabels
        PrintDrawScreen.Endpoints = Drawings(CurrentDrawingIndex).DrawScreen.Endpoints
        Dim DrawBox As BoxType
        DrawBox.x1 = PrintDrawScreen.CornerX                    '   Don't print everything, just the print box + a bit
        DrawBox.y1 = PrintDrawScreen.CornerY
        DrawBox.x2 = DrawBox.x1 + PrintDrawScreen.CRScale
        ' The box height keeps the page's aspect ratio, using the same proportion as BlockYOffset
        ' below.
        DrawBox.y2 = DrawBox.y1 + PrintDrawScreen.CRScale * PrintBRY / PrintBRX '  Added V6.0.2 to avoid rounding errors in loop remainder comparisons
        ' The flag is cleared again straight after drawing. If an error stops DrawWindow, the
        ' handler resumes at the next line, so the clear still runs.
        Drawings(CurrentDrawingIndex).DrawScreen.PrintFlag = True
        DrawObjects.DrawWindow(0, e.Graphics, CurrentDrawingIndex, PrintDrawScreen, CInt(PrintBRX), CInt(PrintBRY), DrawBox, False, False)
        Drawings(CurrentDrawingIndex).DrawScreen.PrintFlag = False

        Dim BlockYOffset As Single = PrintBRY * (PrintDrawScreen.CRScale / PrintBRX) '        Mod V6.0.2

        ' The transform is set again for the heading text, because DrawWindow leaves the graphics
        ' state as it finished it.
        FunctionsDraw.SetScale(e.Graphics, CInt(PrintBRX), PrintDrawScreen.CornerX, PrintDrawScreen.CornerY, PrintDrawScreen.CRScale) '        Mod V6.0.2

        '   Draw box and page information

        If Drawings(CurrentDrawingIndex).Prn.heading Then

            '   Create output string

            pen.Color = Color.Black
            pen.DashStyle = DashStyle.Solid
            DrawScale.kc = 5    '        Add V7.1.2
            DrawScale.FontName = Talrarel.FontName '   use default font
            DrawScale.FontBold = False
            DrawScale.FontItalic = False

            Dim ConstantPageHeight As Single
            Dim ConstantScaleBlockSize As Single
            ConstantScaleBlockSize = FunctionsDraw.GetConstantScaleBlock(e.Graphics, CInt(PrintBRX), PrintDrawScreen.CRScale)
            DrawScale.FontSize = ConstantScaleBlockSize '        Mod V7.1
            If Drawings(CurrentDrawingIndex).Prn.units > 2 Then
                ' 0.0394 is inches per millimetre, so the border width is taken as millimetres on
                ' metric pages.
                ConstantPageHeight = CSng(2 * ConstantScaleBlockSize + 0.0394 * Drawings(CurrentDrawingIndex).Prn.borderwidth * Drawings(CurrentDrawingIndex).Prn.pagescaleratio) 'Scale block height from bottom
            Else    '       Mod V6.0.2
                ConstantPageHeight = ConstantScaleBlockSize + Drawings(CurrentDrawingIndex).Prn.borderwidth * Drawings(CurrentDrawingIndex).Prn.pagescaleratio 'Scale block height from bottom
            End If      '       Mod V6.0.2
            DrawScale.x1 = CSng(PrintDrawScreen.CornerX + ConstantPageHeight)
            DrawScale.y1 = CSng(PrintDrawScreen.CornerY + BlockYOffset - ConstantPageHeight * 1) '        Mod V6.0.2
            pen.Width = 0.5
            Dim strPageNumber As String
            ' Pages are numbered down each column first. For example, 3 rows with column 1 and row
            ' 2 gives 3 + 2 + 1 = 6.
            strPageNumber = CStr(Drawings(CurrentDrawingIndex).Prn.row * printerpagecol + printerpagerow + 1)
            Dim strUserUnitName As String
            If Drawings(CurrentDrawingIndex).Prn.units > 2 Then     '   Mod V6.0.2
                strUserUnitName = "mm"
            Else    '       Mod V6.0.2
                strUserUnitName = "in"
            End If  '       Mod V6.0.2

            Dim dScale As Single
            dScale = ConvertToUserPageScale(Drawings(CurrentDrawingIndex).Prn.units, Drawings(CurrentDrawingIndex).Prn.pagescaleratio)
            Dim shortFilename As String
            shortFilename = GetAbriviatedName(Drawings(CurrentDrawingIndex).FileName, 50)
            DrawScale.text = "File: " & shortFilename & "    Scale: 1 " & strUserUnitName & "  =  " & FunctionsDraw.StrgNum(dScale) & " " & FunctionsDraw.GetUnitsName(Drawings(CurrentDrawingIndex).Prn.units) & "    " & DateString & " @" & TimeString & "  Page " & strPageNumber

            DrawObjects.DrawText(DrawScale, e.Graphics, pen, BlockYOffset, False) '        Add V6.0.2
        End If

        If Drawings(CurrentDrawingIndex).Prn.border Then  '   draw bounding box of area

            Dim gr As System.Drawing.Graphics
            gr = e.Graphics
            ' The transform is dropped so the border is drawn in page units. It follows the
            ' current visible clip bounds and is inset by 1 so the 4-wide pen stays inside.
            gr.ResetTransform()
            gr.PageScale = 1.0F
            pen.Color = Color.Black
            pen.DashStyle = DashStyle.Solid
            pen.Width = 4
            Dim clipBox As RectangleF = gr.VisibleClipBounds
            ' libgdiplus (Mono) printer graphics have no visible clip bounds; there the print box in dots stands in.
            If clipBox.Width <= 0 Then clipBox = PBoxDots
            gr.DrawRectangle(pen, CInt(clipBox.X + 1), CInt(clipBox.Y + 1), CInt(clipBox.Width - 2), CInt(clipBox.Height - 2))
            gr = Nothing
        End If

L0:     '       Exit Sub

        pen.Dispose()
        r.Dispose()
        Exit Sub

L1:
        ErrX = Err.Number
        ErrorHandler(Err, drawingUnits, "Print Page")
        Select Case ErrX
            ' These codes end the page at L0, where the pen and region are released. Any other
            ' code continues at the statement after the fault.
            Case 52, 53, 54, 55, 57, 58, 59, 75, 76, 458, 480, 482
                Resume L0
        End Select
        drawingUnits = 0
        Resume Next

    End Sub
    Public Function ConvertToUserPageScale(ByVal theseunits As Integer, ByVal thisratio As Single) As Single

        'The given Drawings(CurrentDrawingIndex).Units needs to be converted TO user page scale

        Select Case theseunits
            ' The factors for 3, 4 and 5 step by 100 and then by 10. For example, a ratio of 100
            ' with units 4 gives 304.8.
            Case 3
                ConvertToUserPageScale = CSng(thisratio * 0.03048)
            Case 4
                ConvertToUserPageScale = CSng(thisratio * 3.048)
            Case 5
                ConvertToUserPageScale = CSng(thisratio * 30.48)
            Case Else
                FunctionsDraw.ConvertToDrawingUnits(theseunits, thisratio, ConvertToUserPageScale)
        End Select

    End Function
    Public Function ConvertFromUserPageScale(ByVal theseunits As Integer, ByVal thisuserratio As Single) As Single

        'taking the user page scale back to the units as TEXT units in registry

        Select Case theseunits
            ' This is the exact inverse of ConvertToUserPageScale, so a value converted there and
            ' back is unchanged apart from Single rounding.
            Case 3
                ConvertFromUserPageScale = CSng(thisuserratio / 0.03048)
            Case 4
                ConvertFromUserPageScale = CSng(thisuserratio / 3.048)
            Case 5
                ConvertFromUserPageScale = CSng(thisuserratio / 30.48)
            Case Else
                FunctionsDraw.ConvertFromDrawingUnits(theseunits, thisuserratio, ConvertFromUserPageScale)
        End Select

    End Function
End Module
