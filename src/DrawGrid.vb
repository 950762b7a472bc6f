''' <summary>
''' Draws the background grid and the labelled axis bands for the plan view and the left and right
''' side elevations. It also holds helpers that snap numbers onto 1-2-5 steps. Both drawing routines
''' follow the same path: pick the scale and corner for the axis type, convert them to drawing
''' units, and ask GetGridStepFactor how dense the grid would be, stopping early if it is too dense.
''' They then call SetScale, align the first line with GridCorner and step across the view. The view
''' is tCRScale drawing units wide, and its height follows from the grHeight/grWidth pixel ratio.
''' When the module's error flags are set, On Error Resume Next makes a failing statement be skipped
''' rather than abort the drawing.
''' </summary>
Module DrawGrid

    'Grid and measuremebnt display commands
    Public Sub DrawGridScreen(ByVal AxisType As Integer, ByVal g As Graphics, ByVal DrawingIndex As Integer, ByVal TheDrawScreen As DrawScreenType, ByVal grWidth As Single, ByVal grHeight As Single) 'sum
        'AxisType indicates the type of Axis
        '0 = CR = plan = cross-section
        '1 = Left Side elevation
        '2 = Right side elevation
        'Calls:
        ' GetGridStepFactor

        If onerrflag2 = True Then On Error Resume Next

        Dim spacing As Single, tempcornerx As Single, tempcornery As Single, tempcornerz As Single
        Dim tgrHeight As Single, tCRScale As Single, testePen As System.Drawing.Pen
        Dim x1 As Single, x2 As Single, y1 As Single, y2 As Single, scalediff As Single, tGridIncrement As Single
        Dim iint As Integer, jint As Integer, recwidth As Single, recheight As Single, gridstepfactor As Single
        Dim widthfact As Single, gridwidth As Single, gridheight As Single
        'Set the draw screen scale based on the AxisType
        Select Case AxisType
            ' Left elevation: the horizontal axis is SideCornerX and the vertical axis is the left
            ' Z corner, so the converted Z value replaces tempcornery.
            Case 1
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.SideLeftScale, tCRScale)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.SideCornerX, tempcornerx)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.SideCornerY, tempcornery)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.SideLeftCornerZ, tempcornerz)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.GridIncrement, tGridIncrement)
                tempcornery = tempcornerz
            ' Right elevation: the horizontal axis comes from SideCornerY and the vertical axis
            ' from the right Z corner, so both corners shift down one place.
            Case 2
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.SideRightScale, tCRScale)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.SideCornerX, tempcornerx)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.SideCornerY, tempcornery)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.SideRightCornerZ, tempcornerz)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.GridIncrement, tGridIncrement)
                tempcornerx = tempcornery
                tempcornery = tempcornerz
            ' Any other AxisType, including 0, is drawn as the plan/cross-section view.
            Case Else
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.CRScale, tCRScale)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.CornerX, tempcornerx)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.CornerY, tempcornery)
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheDrawScreen.GridIncrement, tGridIncrement)
        End Select
        'test for zoom level
        GetGridStepFactor(tCRScale, tGridIncrement, gridstepfactor)

        ' The only step factor above 51 is 1000, which GetGridStepFactor returns when the view
        ' spans more than 500 increments. For example, scale 3000 with increment 5 gives ratio
        ' 600, and no grid is drawn.
        If gridstepfactor > 51 Then
            Exit Sub
        End If
        SetScale(g, grWidth, tempcornerx, tempcornery, tCRScale)
        'Find current Draw Coordinates of grid corner
        Dim cornerx As Single, drawcornerx As Single, pdrawcornerx As Single, cornery As Single, drawcornery As Single, pdrawcornery As Single
        ' Both starting corners sit on a multiple of the increment, ten increments before the view
        ' corner, so the loops below begin off-screen.
        GridCorner(tCRScale, tGridIncrement, tempcornerx, drawcornerx)
        GridCorner(tCRScale, tGridIncrement, tempcornery, drawcornery)

        x1 = tempcornerx
        y1 = tempcornery
        x2 = x1 + tCRScale
        ' The visible height keeps the pixel aspect ratio. For example, scale 100 on an 800x600
        ' surface gives y2 = y1 + 75.
        y2 = y1 + tCRScale * (grHeight / grWidth)
        testePen = New System.Drawing.Pen(System.Drawing.Color.FromArgb(Talrarel.GridLinesColor))
        spacing = 24.0#
        widthfact = spacing

        Select Case AxisType
            Case 1
                ' The pen width is a 24th of GetConstantScaleBlock for the unconverted scale of
                ' the chosen axis.
                testePen.Width = GetConstantScaleBlock(g, grWidth, TheDrawScreen.SideLeftScale) / widthfact
            Case 2
                testePen.Width = GetConstantScaleBlock(g, grWidth, TheDrawScreen.SideRightScale) / widthfact
            Case Else
                testePen.Width = GetConstantScaleBlock(g, grWidth, TheDrawScreen.CRScale) / widthfact
        End Select

        ' Anti-aliasing is off only while grid lines are drawn, and it is set to AntiAlias
        ' afterwards whatever it was before.
        g.SmoothingMode = Drawing2D.SmoothingMode.None

        ' Visible height in drawing units, equal to y2 - y1; each DrawScaledLine call receives it.
        recheight = grHeight * (tCRScale / grWidth)
        'loop through screen coordinates

        For cornerx = drawcornerx To x2 Step tGridIncrement
            ' Lines at or before the view edge are skipped. For example, corner 37 with increment
            ' 5 starts at -15, skips -15 through 35, and draws 40 first.
            If cornerx > x1 Then
                DrawScaledLine(g, testePen, cornerx, y1, cornerx, y2, recheight)
            End If
        Next cornerx

        For cornery = drawcornery To y2 Step tGridIncrement
            If cornery > y1 Then
                DrawScaledLine(g, testePen, x1, cornery, x2, cornery, recheight)
            End If
        Next cornery

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        testePen.Dispose()

        ' SetScale is reapplied with the unconverted draw screen values, so anything drawn after
        ' this call uses the screen's own units.
        Select Case AxisType
            Case 1
                SetScale(g, grWidth, TheDrawScreen.SideCornerX, TheDrawScreen.SideLeftCornerZ, TheDrawScreen.SideLeftScale)
            Case 2
                SetScale(g, grWidth, TheDrawScreen.SideCornerY, TheDrawScreen.SideRightCornerZ, TheDrawScreen.SideRightScale)
            Case Else
                SetScale(g, grWidth, TheDrawScreen.CornerX, TheDrawScreen.CornerY, TheDrawScreen.CRScale)
        End Select

    End Sub

    ''' <summary>
    ''' Rounds the magnitude up to the next grid-friendly step and keeps the sign. For example, -3.7
    ''' has magnitude 3.7, which is below 5, so the result is -5.
    ''' </summary>
    Public Sub MakeGridUnit(ByRef thenumber As Single) 'nc
        If onerrflag = True Then On Error Resume Next

        Dim signflag As Integer, absnumber As Single
        signflag = Math.Sign(thenumber)
        absnumber = Math.Abs(thenumber)
        ' From 0.01 upward the steps follow 1-2-5 and stop at 10000, which also covers larger
        ' inputs. Below 0.01 only 0.0001, 0.001 and 0.01 are used.
        Select Case absnumber
            Case Is < 0.0001! : thenumber = 0.0001!
            Case Is < 0.001! : thenumber = 0.001!
            Case Is < 0.01! : thenumber = 0.01!
            Case Is < 0.02! : thenumber = 0.02!
            Case Is < 0.05! : thenumber = 0.05!
            Case Is < 0.1! : thenumber = 0.1!
            Case Is < 0.2! : thenumber = 0.2!
            Case Is < 0.5! : thenumber = 0.5!
            Case Is < 1! : thenumber = 1.0!
            Case Is < 2! : thenumber = 2.0!
            Case Is < 5! : thenumber = 5.0!
            Case Is < 10.0! : thenumber = 10.0!
            Case Is < 20.0! : thenumber = 20.0!
            Case Is < 50.0! : thenumber = 50.0!
            Case Is < 100.0! : thenumber = 100.0!
            Case Is < 200.0! : thenumber = 200.0!
            Case Is < 500.0! : thenumber = 500.0!
            Case Is < 1000.0! : thenumber = 1000.0!
            Case Is < 2000.0! : thenumber = 2000.0!
            Case Is < 5000.0! : thenumber = 5000.0!
            Case Is < 10000.0! : thenumber = 10000.0!
            Case Else : thenumber = 10000.0!
        End Select
        ' Math.Sign(0) is 0, so an input of zero comes back as 0 rather than 0.0001.
        thenumber = thenumber * signflag

    End Sub

    ''' <summary>
    ''' Gives the grid line ten increments before the nearest multiple of the increment to corner.
    ''' </summary>
    Public Sub GridCorner(ByVal CornerScale As Single, ByVal increment As Single, ByVal corner As Single, ByRef roundedcorner As Single) 'nc
        If onerrflag = True Then On Error Resume Next
        Dim cornerstepfact As Integer
        Dim basecorner As Single

        ' CInt rounds halves to even. For example, 37.5/5 = 7.5 becomes 8 (result -10), while
        ' 32.5/5 = 6.5 becomes 6 (result -20).
        cornerstepfact = CInt(corner / CheckZero(increment))
        roundedcorner = cornerstepfact * increment - 10 * increment
    End Sub

    ''' <summary>
    ''' Sets gStepFactor to 1, which is the only value this routine hands back to its caller.
    ''' </summary>
    Public Sub MakeGridIncrement(ByVal gCRScale As Single, ByVal gGridIncrement As Single, ByRef gStepFactor As Single) 'nc
        If onerrflag = True Then On Error Resume Next
        ' Each scale is mapped to a tenth of the 1-2-5 bound it falls under. For example, scale 37
        ' is at most 50 and gives 5.
        Select Case gCRScale
            Case Is <= 0.1D : gGridIncrement = 0.01D
            Case Is <= 0.2D : gGridIncrement = 0.02D
            Case Is <= 0.5D : gGridIncrement = 0.05D
            Case Is <= 1.0! : gGridIncrement = 0.1D
            Case Is <= 2.0! : gGridIncrement = 0.2D
            Case Is <= 5.0! : gGridIncrement = 0.5D
            Case Is <= 10.0! : gGridIncrement = 1.0D
            Case Is <= 20.0! : gGridIncrement = 2.0D
            Case Is <= 50.0! : gGridIncrement = 5.0D
            Case Is <= 100.0! : gGridIncrement = 10.0D
            Case Is <= 200.0! : gGridIncrement = 20.0D
            Case Is <= 500.0! : gGridIncrement = 50.0D
            Case Is <= 1000.0! : gGridIncrement = 100.0D
            Case Is <= 2000.0! : gGridIncrement = 200.0D
            Case Is <= 5000.0! : gGridIncrement = 500.0D
            Case Is <= 10000.0! : gGridIncrement = 1000.0D
            Case Is <= 20000.0! : gGridIncrement = 2000.0D
            Case Is <= 50000.0! : gGridIncrement = 5000.0D
            Case Is <= 100000.0! : gGridIncrement = 10000.0D
            Case Is <= 200000.0! : gGridIncrement = 20000.0D
            Case Is <= 500000.0! : gGridIncrement = 50000.0D
            Case Is <= 1000000.0! : gGridIncrement = 100000.0D
            Case Is <= 2000000.0! : gGridIncrement = 200000.0D
            Case Is <= 5000000.0! : gGridIncrement = 500000.0D
            Case Else : gGridIncrement = 10000.0D
        End Select

        gStepFactor = 1
    End Sub

    ''' <summary>
    ''' The ratio is the number of grid increments across the view width. The result is a coarsening
    ''' factor for labels and the measure used to decide when drawing stops.
    ''' </summary>
    Public Sub GetGridStepFactor(ByVal UserCRScale As Single, ByVal tGridIncrement As Single, ByRef stepfactor As Single) 'nc
        'Grid step factor
        If onerrflag = True Then On Error Resume Next
        Dim ratio As Single
        ' For example, scale 300 with increment 5 gives ratio 60 and factor 10. A zero increment
        ' gives Infinity or NaN, neither matches a bounded case, and both fall to 1000.
        ratio = UserCRScale / tGridIncrement
        Select Case ratio
            Case Is <= 0.001D : stepfactor = 0.0001D
            Case Is <= 0.01D : stepfactor = 0.001D
            Case Is <= 0.1D : stepfactor = 0.01D
            Case Is <= 1! : stepfactor = 0.1D
            Case Is <= 10.0! : stepfactor = 1
            Case Is <= 20! : stepfactor = 2
            Case Is <= 50! : stepfactor = 5
            Case Is <= 100! : stepfactor = 10
            Case Is <= 200 : stepfactor = 20
            Case Is <= 500! : stepfactor = 50
            Case Else : stepfactor = 1000
        End Select
        Exit Sub
    End Sub

    ''' <summary>
    ''' Draws a band of number labels and ticks along the bottom of the view and a rotated band
    ''' along its right edge. The labels are spaced every gridstepfactor grid increments.
    ''' </summary>
    Public Sub DrawGridAxis(ByVal AxisType As Integer, ByRef g As Graphics, ByVal DrawingIndex As Integer, ByVal AxisDrawScreen As DrawScreenType, ByVal grWidth As Integer, ByVal grHeight As Integer, ByVal Convert As Boolean) 'nc
        If onerrflag2 = True Then On Error Resume Next

        Dim x1 As Single, y1 As Single, z1 As Single
        Dim x2 As Single, y2 As Single, z2 As Single
        Dim CRScale As Single, GridIncrement As Single, gridlabelincrement As Single
        Dim temparea As System.Drawing.SolidBrush, xdraw As Single
        Dim XMove As Single
        Dim YMove As Single
        Dim tempcornerx As Single
        Dim tempcornery As Single
        Dim ydraw As Single
        Dim xstep As Single
        Dim recwidth As Single, recheight As Single, RecY As Single, recX As Single, recx2 As Single, Recy2 As Single
        Dim tgridstepfactor As Single, tGridIncrement As Single, tCRScale As Single
        Dim gridscalediff As Single
        Dim IR As ObjectType
        Dim gridstepfactor As Single
        Dim gridpen As System.Drawing.Pen, gridtextpen As System.Drawing.Pen
        Dim cornerx As Single, cornery As Single, drawcornerx As Single, drawcornery As Single, cornerzoom As Single
        Dim pdrawcornerx As Single, pdrawcornery As Single

        ' Conversions here use AxisDrawScreen.Units, whereas DrawGridScreen uses the units of
        ' Drawings(DrawingIndex).
        ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.GridIncrement, tGridIncrement)
        Select Case AxisType
            Case 1
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.SideLeftScale, tCRScale)
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.SideCornerX, tempcornerx)
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.SideLeftCornerZ, tempcornery)
            Case 2
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.SideRightScale, tCRScale)
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.SideCornerY, tempcornerx)
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.SideRightCornerZ, tempcornery)
            Case Else
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.CRScale, tCRScale)
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.CornerX, tempcornerx)
                ConvertToDrawingUnits(AxisDrawScreen.Units, AxisDrawScreen.CornerY, tempcornery)
        End Select

        'test for zoom level
        GetGridStepFactor(tCRScale, tGridIncrement, gridstepfactor)

        ' This cutoff is tighter than the grid's: labels stop once the factor is 50 or 1000,
        ' meaning more than 200 increments across the view.
        If gridstepfactor > 20 Then
            Exit Sub
        End If
        SetScale(g, grWidth, tempcornerx, tempcornery, tCRScale)

        GridCorner(tCRScale, tGridIncrement, tempcornerx, drawcornerx)
        GridCorner(tCRScale, tGridIncrement, tempcornery, drawcornery)
        ' The label font, band thickness and tick offsets all scale from this font size.
        IR.FontSize = 1.2 * GetConstantScaleBlock(g, grWidth, tCRScale)
        IR.FontName = AxisDrawScreen.FontName
        recheight = grHeight * (tCRScale / grWidth)
        RecY = recheight
        recX = tempcornerx
        ' xdraw is the left edge of the right-hand label band, one band thickness inside the right
        ' view edge. YMove is the top of the bottom band, one band thickness above the view
        ' corner.
        xdraw = recX + tCRScale - 1.2 * IR.FontSize
        YMove = tempcornery + 1.2 * IR.FontSize
        recx2 = recX + tCRScale
        Recy2 = tempcornery + recheight
        y1 = (IR.FontSize / 5.0!)
        ' Label spacing. For example, increment 5 with factor 10 gives a label every 50 units, and
        ' with ratio at most 10 every grid line gets a label.
        cornerzoom = tGridIncrement * gridstepfactor

        GridCorner(tCRScale, cornerzoom, tempcornerx, drawcornerx)
        GridCorner(tCRScale, cornerzoom, tempcornery, drawcornery)
        gridpen = New System.Drawing.Pen(System.Drawing.Color.FromArgb(Talrarel.GridLinesColor))
        gridtextpen = New System.Drawing.Pen(System.Drawing.Color.FromArgb(Talrarel.GridTextColor))
        ' A width of scale/grWidth is one pixel in drawing units. For example, scale 800 on 400
        ' pixels gives 2.
        gridpen.Width = tCRScale / grWidth
        gridtextpen.Width = gridpen.Width

        ' The gap between the view corner and the aligned start, measured in label steps, bounds
        ' the label loop. If it exceeds 1000 the pens are freed and nothing is drawn.
        If (System.Math.Abs(((tempcornerx - drawcornerx) / cornerzoom)) > 1000) Then
            gridpen.Dispose()
            gridtextpen.Dispose()
            Exit Sub
        End If
        temparea = New System.Drawing.SolidBrush(Color.FromArgb(Talrarel.BackgroundColor))

        ' On screen, not in print, the bottom band is painted with the background colour and edged
        ' with a line before its labels go on.
        If AxisDrawScreen.PrintFlag = False Then
            g.FillRectangle(temparea, tempcornerx, RecY - YMove, tCRScale, System.Math.Abs(xdraw - tempcornerx))
            DrawScaledLine(g, gridpen, tempcornerx, YMove, recx2, YMove, RecY)

            DrawScaledLine(g, gridpen, tempcornerx, YMove, recx2, YMove, RecY)
        End If
        ' The loop starts one step before the aligned corner and, unlike the vertical loop, has no
        ' bound check. Each tick runs from the view corner up to YMove.
        For xstep = drawcornerx - cornerzoom To xdraw Step cornerzoom
            IR.x1 = xstep
            IR.y1 = YMove
            IR.text = StrgNumGrid(xstep)
            DrawScaledLine(g, gridpen, xstep, tempcornery, xstep, YMove, RecY)
            DrawText(IR, g, gridtextpen, RecY, False)

        Next
        If AxisDrawScreen.PrintFlag = False Then
            ' The right band is painted and edged the same way before its labels go on.
            g.FillRectangle(temparea, xdraw, RecY - Recy2, System.Math.Abs(xdraw - recx2), recheight)
            DrawScaledLine(g, gridpen, xdraw, YMove, xdraw, Recy2, RecY)

        End If
        ' Vertical labels are rotated -90 degrees to run along the right band.
        IR.Rotation = -90.0#
        For ydraw = drawcornery To Recy2 Step cornerzoom
            ' Only labels above YMove are drawn, so they stay clear of the bottom band.
            If ydraw > YMove Then
                IR.x1 = xdraw
                IR.y1 = ydraw
                IR.text = StrgNumGrid(ydraw)
                DrawScaledLine(g, gridpen, xdraw, ydraw, recx2, ydraw, RecY)
                DrawText(IR, g, gridtextpen, RecY, False)

            End If
        Next
        ' SetScale is not called again here, so g keeps the converted scale set above.
        gridpen.Dispose()
        gridtextpen.Dispose()
        temparea.Dispose()
    End Sub

End Module
