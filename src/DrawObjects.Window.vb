' Renders one view of a drawing into a Graphics, using the x-y, x-z or y-z projection chosen by
' AxisType, and draws fills, outlines, labels and grid in a fixed order. DrawWindow pads and
' range-checks the window, sets scale and clip, and builds figuretocall, which maps each Position
' slot to an object row so that drawing follows that order. DrawWindowFigures fills figures behind
' or in front of everything else and zeroes their member rows in figuretocall, so it must run
' before the main object loop for those members to be skipped there. TestVisible decides whether
' each figure and object is drawn by testing its extents against the clip, and labelobjects,
' filled while drawing, later chooses which rows get labels. The ho field stops a second
' DrawWindow call from drawing while one is already in progress.
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing.Text
Partial Module DrawObjects
    ''' <summary>
    ''' Set to True once DrawWindow passes its guard and back to False on each of its exits after
    ''' that point; a call that finds it True disposes its pen and returns at once.
    ''' </summary>
    Private ho As Boolean

    ''' <summary>
    ''' AxisType 1 and 2 select the side views' scale and corner fields from WindowDrawScreen, and
    ''' any other value uses CRScale, CornerX and CornerY. TheWindow is the region to draw in
    ''' drawing units. EraseFirst paints that region with the background colour first, and
    ''' SaveBackground copies the finished result into the buffer pair that matches the view.
    ''' </summary>
    Public Sub DrawWindow(ByVal AxisType As Integer, ByVal g As Graphics, ByVal DrawingIndex As Integer, ByVal WindowDrawScreen As DrawScreenType, ByVal grWidth As Integer, ByVal grHeight As Integer, ByVal TheWindow As BoxType, ByVal EraseFirst As Boolean, ByVal SaveBackground As Boolean)
        'AxisType  1 = x-z view
        'AxisType 2 = y-z view
        'otherwise draw in xy view
        'this is a window onto a piece of a drawing
        Dim windowlength As Single
        Dim WindowScale As Single
        Dim ScreenCornerX As Single
        Dim ScreenCornerY As Single
        Dim o As Integer
        Dim FirstObjectInFigure As Integer
        Dim LineCount As Integer
        Dim textscale As Single
        Dim labelobjects() As Boolean
        Dim figuretocall() As Integer

        ' A drawing with no object array draws nothing; this check comes before ho is set, so the
        ' guard is left untouched.
        If Drawings(DrawingIndex).ObjectArray Is Nothing Then Exit Sub
        ' The stopwatch only runs when ShowDrawingTime is set, and its milliseconds are printed
        ' near the end.
        Dim TotalDrawTime As New Stopwatch

        If ShowDrawingTime Then TotalDrawTime.Start()

        ' One flag per object row; a row is flagged once it has been drawn or its figure has been
        ' found visible, and only flagged rows receive object, figure, radius, endpoint and kind 5
        ' elevation labels.
        ReDim labelobjects(UBound(Drawings(DrawingIndex).ObjectArray, 1))
        Dim p As New Pen(Color.Black)

        ' With onerrflag2 set, a runtime error jumps to DrawObjectsR, which reports it and resumes
        ' at DrawWindowExit so the pen is disposed and ho is cleared.
        If onerrflag2 Then On Error GoTo DrawObjectsR
        'exit if called during a draw scroll
        If ho Then
            p.Dispose()
            Exit Sub
        End If
        ho = True
        Dim i As Integer
        Dim TextHeight As Single

        Dim WindowDim As Single

        ' A window axis narrower than a hundredth of CRScale is widened by that amount on each
        ' side, keeping the order of its two corners. With CRScale 1000, WindowDim is 10; X1 = 5
        ' and X2 = 8 span only 3, so they become -5 and 18, a span of 23.
        WindowDim = WindowDrawScreen.CRScale / 100 'make sure scale not too small
        If Abs(TheWindow.X1 - TheWindow.X2) < WindowDim Then
            If TheWindow.X1 < TheWindow.X2 Then
                TheWindow.X1 = TheWindow.X1 - WindowDim
                TheWindow.X2 = TheWindow.X2 + WindowDim
            Else
                TheWindow.X1 = TheWindow.X1 + WindowDim
                TheWindow.X2 = TheWindow.X2 - WindowDim
            End If
        End If
        If Abs(TheWindow.Y1 - TheWindow.Y2) < WindowDim Then
            If TheWindow.Y1 < TheWindow.Y2 Then
                TheWindow.Y1 = TheWindow.Y1 - WindowDim
                TheWindow.Y2 = TheWindow.Y2 + WindowDim
            Else
                TheWindow.Y1 = TheWindow.Y1 + WindowDim
                TheWindow.Y2 = TheWindow.Y2 - WindowDim
            End If
        End If
        If Abs(TheWindow.Z1 - TheWindow.Z2) < WindowDim Then
            If TheWindow.Z1 < TheWindow.Z2 Then
                TheWindow.Z1 = TheWindow.Z1 - WindowDim
                TheWindow.Z2 = TheWindow.Z2 + WindowDim
            Else
                TheWindow.Z1 = TheWindow.Z1 + WindowDim
                TheWindow.Z2 = TheWindow.Z2 - WindowDim
            End If
        End If
        Dim maxlimit As Single
        ' A window spanning more than 40,000,000 drawing units on any axis is not drawn; ho is
        ' released before leaving.
        maxlimit = 40000000
        If Abs(TheWindow.X1 - TheWindow.X2) > maxlimit Or Abs(TheWindow.Y1 - TheWindow.Y2) > maxlimit _
            Or Abs(TheWindow.Z1 - TheWindow.Z2) > maxlimit Then
            ho = False
            Exit Sub
        End If
        'if all points in view not moved, then don't redraw
        If TheWindow.X1 = 9999999 Then
            ho = False
            Exit Sub
        End If


        ' The view decides which scale and corner define the transform: the x-z view uses the
        ' left-side fields and the y-z view the right-side fields.
        Select Case AxisType
            Case 1
                WindowScale = WindowDrawScreen.SideLeftScale
                ScreenCornerX = WindowDrawScreen.SideCornerX
                ScreenCornerY = WindowDrawScreen.SideLeftCornerZ
            Case 2
                WindowScale = WindowDrawScreen.SideRightScale
                ScreenCornerX = WindowDrawScreen.SideCornerY
                ScreenCornerY = WindowDrawScreen.SideRightCornerZ

            Case Else
                WindowScale = WindowDrawScreen.CRScale
                ScreenCornerX = WindowDrawScreen.CornerX
                ScreenCornerY = WindowDrawScreen.CornerY
        End Select

        Dim WindowStartX, WindowEndX, WindowStartY As Single
        ' Projects the 3-D window onto the screen axes. WindowStartX and WindowEndX span the
        ' horizontal axis, while WindowStartY and TextHeight hold the lower and upper bounds of
        ' the vertical axis, which is Z in the side views and Y in plan.
        Select Case AxisType
            Case 1
                WindowStartX = TheWindow.X1
                WindowEndX = TheWindow.X2 + textscale * 5
                WindowStartY = TheWindow.Z1 + textscale * 2
                TextHeight = TheWindow.Z2
            Case 2
                WindowStartX = TheWindow.Y1
                WindowEndX = TheWindow.Y2 + textscale * 5
                WindowStartY = TheWindow.Z1
                TextHeight = TheWindow.Z2 + textscale * 2
            Case Else
                WindowStartX = TheWindow.X1
                WindowEndX = TheWindow.X2 + textscale * 5
                WindowStartY = TheWindow.Y1
                TextHeight = TheWindow.Y2 + textscale * 2
        End Select


        ' A projected bound beyond 9,999,998 in magnitude aborts the draw.
        If Abs(WindowStartX) > 9999998 Or Abs(WindowStartY) > 9999998 Or Abs(WindowEndX) > 9999998 Or Abs(TextHeight) > 9999998 Then
            ho = False
            Exit Sub
        End If

        Dim newwidth As Single
        Dim newheight As Single
        Dim GetoutY As Single

        ' GetoutY is the surface height in drawing units, taking WindowScale as the width that
        ' grWidth pixels span. For an 800 by 600 surface at scale 1000, GetoutY is 600 * 1000 /
        ' 800 = 750. Later rectangles subtract a drawing y from it, because y runs downward on the
        ' surface.
        SetScale(g, grWidth, ScreenCornerX, ScreenCornerY, WindowScale)
        GetoutY = grHeight * (WindowScale / grWidth)
        ' textscale is a fiftieth of the view width, for example 20 units at scale 1000, and pads
        ' the clip and the erase rectangle on every side.
        textscale = WindowScale / 50


        'allow to draw a slightly larger area in case text overlays window
        newwidth = Abs(WindowEndX - WindowStartX)
        newheight = Abs(WindowStartY - TextHeight)

        ' On screen, the clip is the window padded by textscale, with its top at GetoutY minus the
        ' upper bound. When printing, AxisType becomes 9. That value reaches the grid routines and
        ' lets TestVisible count printed objects as visible when the printer graphics has no
        ' visible area. It also skips the border pass and the toolbar update, which both require
        ' AxisType 0.
        If WindowDrawScreen.PrintFlag = False Then
            Dim dclipRect As New RectangleF
            dclipRect.X = WindowStartX - textscale
            dclipRect.Y = GetoutY - (TextHeight + textscale)
            dclipRect.Width = newwidth + textscale * 2
            dclipRect.Height = newheight + textscale * 2
            g.SetClip(dclipRect, CombineMode.Replace)
        Else 'if printing then don't show grid or screen cross
            AxisType = 9
        End If
        ' Erasing uses the same padded rectangle as the clip, so the whole region about to be
        ' redrawn is cleared to the background colour.
        If EraseFirst Then
            Dim myBrush As New SolidBrush(Color.FromArgb(Talrarel.BackgroundColor))
            g.FillRectangle(myBrush, WindowStartX - textscale, GetoutY - (TextHeight + textscale), newwidth + textscale * 2, newheight + textscale * 2)
            myBrush.Dispose()
        End If

        ' The grid is drawn before any object, so objects cover it.
        If WindowDrawScreen.GridOffOn <> 0 Then
            DrawGridScreen(AxisType, g, DrawingIndex, WindowDrawScreen, grWidth, grHeight)
        End If


        Dim ArrowWidth As Single
        Dim ArrowHeight As Single
        'size of depth arrows = 5% of screen
        ArrowWidth = WindowScale / 20
        ArrowHeight = ArrowWidth / 10
        '1st pass--draw lines, circles, curves, pixels
        '2nd pass--draw dimensions, figure indicator
        '3rd pass--draw  tables
        '4th pass--draw all text

        LineCount = 0 'used to offset text by lines


        Dim thisone As Integer
        ' Slot n receives the row whose Position is n, so later loops visit objects in Position
        ' order. If two rows share a Position, the higher row wins, and slots left at 0 are
        ' skipped.
        ReDim figuretocall(UBound(Drawings(DrawingIndex).ObjectArray, 1))


        ' look through data for figures to draw first
        For i = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
            ' Only rows with kc above 0 take a slot.
            If Drawings(DrawingIndex).ObjectArray(i).kc > 0 Then
                ' A row whose Position is past the end of the array is not placed; instead slot 0
                ' points at the last row, which the main loop visits first.
                If Drawings(DrawingIndex).ObjectArray.Length > Drawings(DrawingIndex).ObjectArray(i).Position Then
                    figuretocall(Drawings(DrawingIndex).ObjectArray(i).Position) = i
                Else
                    'error in file, set so figure shows in earlier version, doesn't solve problem
                    figuretocall(0) = Drawings(DrawingIndex).ObjectArray.Length - 1
                End If
            End If
        Next

        Dim layercolor As Integer

        'first get background objects

        If Drawings(DrawingIndex).DrawScreen.Position = 0 Then
            ' With DrawScreen.Position 0, figures with a negative FillStyle are filled first and
            ' their member rows are cleared from figuretocall, so the loop below does not draw
            ' those members again.
            DrawWindowFigures(figuretocall, 0, DrawingIndex, g, AxisType, GetoutY, grWidth, grHeight, WindowDrawScreen, WindowScale, labelobjects)
        End If

        thisone = 2
        Dim visibletest As Boolean
        ' Main pass in Position order, starting at slot 0 so that a row redirected there is
        ' included. Rows with kc 6 act only when DrawScreen.Position is 1; any other row with kc
        ' above 0, on a visible layer, is drawn as an outline when TestVisible accepts it.
        For sobject = 0 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
            o = figuretocall(sobject)
            If o > 0 Then
                'get background figures withnedge only if not filled
                ' these are only ones with edges
                If Drawings(DrawingIndex).ObjectArray(o).kc = 6 Then
                    If Drawings(DrawingIndex).DrawScreen.Position = 1 Then
                        ' A figure's visibility follows the layer of its first object; when
                        ' GetFirstObjectInFigure returns 0, the second test fails and the figure
                        ' is skipped.
                        FirstObjectInFigure = GetFirstObjectInFigure(DrawingIndex, o)
                        If Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(FirstObjectInFigure).layer).Visible > 0 And FirstObjectInFigure > 0 Then
                            TestVisible(o, GetoutY, g, AxisType, DrawingIndex, visibletest)
                            If visibletest Then
                                labelobjects(o) = True
                                ' A terrain line is drawn only for a positive FontSize, in the
                                ' plan or printed view, and when DrawScreen.Reserved5 is set.
                                If Drawings(DrawingIndex).ObjectArray(o).FontSize > 0 Then ' draw terrain line
                                    If AxisType = 0 Or AxisType = 9 Then
                                        If Drawings(DrawingIndex).DrawScreen.Reserved5 Then
                                            DrawTerrain(g, GetoutY, o, False, False)
                                        End If
                                    End If
                                End If
                                If Drawings(DrawingIndex).ObjectArray(o).FillStyle <> 0 Then
                                    Select Case AxisType
                                        Case 1
                                            DrawFigureFilled(AxisType, g, grWidth, grHeight, o, DrawingIndex, WindowDrawScreen.SideLeftScale)
                                        Case 2
                                            DrawFigureFilled(AxisType, g, grWidth, grHeight, o, DrawingIndex, WindowDrawScreen.SideRightScale)
                                        Case Else
                                            ' In the plan view, a figure is filled only when its
                                            ' larger extent exceeds a thousandth of the view
                                            ' width, for example more than 1 unit at scale 1000,
                                            ' so figures too small to see are not filled.
                                            windowlength = Abs(Drawings(DrawingIndex).ObjectArray(o).bx2 - Drawings(DrawingIndex).ObjectArray(o).bx1)
                                            If windowlength < Abs(Drawings(DrawingIndex).ObjectArray(o).by2 - Drawings(DrawingIndex).ObjectArray(o).by1) Then
                                                windowlength = Abs(Drawings(DrawingIndex).ObjectArray(o).by2 - Drawings(DrawingIndex).ObjectArray(o).by1)
                                            End If
                                            If windowlength > WindowScale / 1000 Then
                                                DrawFigureFilled(AxisType, g, grWidth, grHeight, o, DrawingIndex, WindowDrawScreen.CRScale)
                                            End If
                                    End Select


                                End If
                            End If

                        End If
                    End If

                Else
                    ' Reset so that a row skipped by the kc or layer test is not drawn on the
                    ' previous row's result.
                    visibletest = False
                    If Drawings(DrawingIndex).ObjectArray(o).kc > 0 Then
                        If Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(o).layer).Visible > 0 Then
                            TestVisible(o, GetoutY, g, AxisType, DrawingIndex, visibletest)
                        End If
                    End If
                    If visibletest Then
                        ' The pen takes its colour and dash from the object's layer and style, and
                        ' its caps from the object's own cap fields, before DrawObject draws it
                        ' with the current view's scale and corner.
                        SetPenColorStyle(AxisType, g, p, DrawingIndex, Drawings(DrawingIndex).ObjectArray(o).layer, Drawings(DrawingIndex).ObjectArray(o).style)
                        p.SetLineCap(CType(Drawings(DrawingIndex).ObjectArray(o).LineStartCap, LineCap), CType(Drawings(DrawingIndex).ObjectArray(o).LineEndCap, LineCap), DashCap.Flat)
                        Select Case AxisType
                            Case 1
                                DrawObject(thisone, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(o), g, p, grWidth, grHeight, WindowDrawScreen.SideLeftScale, WindowDrawScreen.SideCornerX, WindowDrawScreen.SideCornerY, False)
                            Case 2
                                DrawObject(thisone, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(o), g, p, grWidth, grHeight, WindowDrawScreen.SideRightScale, WindowDrawScreen.SideCornerX, WindowDrawScreen.SideCornerY, False)
                            Case Else
                                DrawObject(thisone, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(o), g, p, grWidth, grHeight, WindowDrawScreen.CRScale, WindowDrawScreen.CornerX, WindowDrawScreen.CornerY, False)
                        End Select
                        ' Flagging the row here makes it eligible for the label passes below.
                        labelobjects(o) = True
                    End If
                End If
            End If
        Next
        ' Plan view only, so printing and the side views skip this pass. For figures with Locked 2
        ' whose first object's style has a fill with FillType 4, rows listfig2(2) and listfig2(3)
        ' are redrawn over the fills with the first object's style. Both use the caps of
        ' listfig2(2), and only listfig2(2) is tested for visibility.
        If AxisType = 0 Then
            For i = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
                o = figuretocall(i)
                If o > 0 Then
                    'draw any objects inside figure if figure fill is border
                    If Drawings(DrawingIndex).ObjectArray(o).kc = 6 Then
                        If Drawings(DrawingIndex).ObjectArray(o).Locked = 2 Then
                            FirstObjectInFigure = GetFirstObjectInFigure(DrawingIndex, o)
                            If Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(FirstObjectInFigure).layer).Visible > 0 And FirstObjectInFigure > 0 Then
                                Dim sstyle As Integer
                                sstyle = Drawings(DrawingIndex).ObjectArray(FirstObjectInFigure).style
                                If Drawings(DrawingIndex).StyleArray(sstyle).FillStyle > 0 And Drawings(DrawingIndex).StyleArray(sstyle).FillType = 4 Then
                                    Dim listfig2(0) As Integer
                                    GetFigureObjects(0, DrawingIndex, o, listfig2)
                                    Dim anobjectrow As Integer
                                    anobjectrow = listfig2(2)
                                    TestVisible(anobjectrow, GetoutY, g, AxisType, DrawingIndex, visibletest)
                                    If visibletest Then
                                        SetPenColorStyle(AxisType, g, p, DrawingIndex, Drawings(DrawingIndex).ObjectArray(anobjectrow).layer, sstyle)
                                        p.SetLineCap(CType(Drawings(DrawingIndex).ObjectArray(anobjectrow).LineStartCap, LineCap), CType(Drawings(DrawingIndex).ObjectArray(anobjectrow).LineEndCap, LineCap), DashCap.Flat)
                                        DrawObject(0, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(anobjectrow), g, p, grWidth, grHeight, WindowDrawScreen.CRScale, WindowDrawScreen.CornerX, WindowDrawScreen.CornerY, False)
                                        DrawObject(0, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(listfig2(3)), g, p, grWidth, grHeight, WindowDrawScreen.CRScale, WindowDrawScreen.CornerX, WindowDrawScreen.CornerY, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        'second pass--get figures and objects that are in front of other
        'objects but behind text for labels
        If Drawings(DrawingIndex).DrawScreen.Position = 0 Then
            ' Figures with a positive FillStyle are filled now, over the outlines but under the
            ' labels, and their members leave figuretocall; neither DrawWindowFigures call fills a
            ' figure whose FillStyle is 0.
            DrawWindowFigures(figuretocall, 1, DrawingIndex, g, AxisType, GetoutY, grWidth, grHeight, WindowDrawScreen, WindowScale, labelobjects)
        End If

        ' Reset so the object labels start at the first text offset.
        LineCount = 0
        Dim mydimstylecolor As Integer
        Dim figurecolor As Integer
        mydimstylecolor = Talrarel.ObjectHighlightColor
        figurecolor = Talrarel.GridTextColor
        'labels for figure
        Dim ClipRect As New RectangleF
        '--- set clipping area to either whole window if not printing
        '     and three times the area of window for printing

        If WindowDrawScreen.PrintFlag = False Then
            ' The clip grows to three times the current clip bounds, centred on them, so labels
            ' near the window edge are not cut off. For clip bounds at X 100 with width 50, the
            ' new clip starts at X 50 with width 150.
            ClipRect.X = g.ClipBounds.X - g.ClipBounds.Width
            ClipRect.Y = g.ClipBounds.Y - g.ClipBounds.Height
            'draw all objects in file around off screen window region
            '  found this to be necessary in cases where figure objects may extend off 
            '  current window boundaries
            ClipRect.Width = 3 * g.ClipBounds.Width
            ClipRect.Height = 3 * g.ClipBounds.Height
            g.SetClip(ClipRect, CombineMode.Replace)
        End If

        ' Only flagged rows with kc 1, 2, 3, 4, 7 or 8 get kind 0 labels in their layer colour;
        ' the empty Case arms fall through to DrawLabel, while Case Else skips the row. LineCount
        ' is not reset before the figure label pass, so the two passes continue one text offset
        ' sequence.
        If WindowDrawScreen.ObjectLabels <> 0 Then
            For i = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
                If labelobjects(i) Then
                    Select Case Drawings(DrawingIndex).ObjectArray(i).kc
                        Case 1 'circles
                        Case 2 'lines
                        Case 3
                        Case 4
                        Case 7
                        Case 8
                        Case Else
                            Continue For
                    End Select
                    layercolor = Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(i).layer).layercolor
                    DrawLabel(AxisType, g, DrawingIndex, grWidth, grHeight, WindowScale, i, Drawings(DrawingIndex).ObjectArray(i), 0, layercolor, LineCount)
                End If
            Next
        End If
        'labels for figures

        If WindowDrawScreen.FigureLabels <> 0 Then
            ' Kind 1 labels use FigureHighlightColor for each kc 6 row that was flagged when its
            ' figure was found visible.
            layercolor = Talrarel.FigureHighlightColor
            For i = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
                If Drawings(DrawingIndex).ObjectArray(i).kc = 6 Then
                    If labelobjects(i) Then
                        DrawLabel(AxisType, g, DrawingIndex, grWidth, grHeight, WindowScale, i, Drawings(DrawingIndex).ObjectArray(i), 1, layercolor, LineCount)
                    End If
                End If
            Next
        End If
        'Dimensions
        LineCount = 0
        ' Kind 2 labels go only to flagged rows with kc 2 or 3, in their layer colour.
        If WindowDrawScreen.RadiusLabels <> 0 Then
            For i = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
                If labelobjects(i) Then
                    If Drawings(DrawingIndex).ObjectArray(i).kc = 2 Or Drawings(DrawingIndex).ObjectArray(i).kc = 3 Then
                        layercolor = Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(i).layer).layercolor
                        DrawLabel(AxisType, g, DrawingIndex, grWidth, grHeight, WindowScale, i, Drawings(DrawingIndex).ObjectArray(i), 2, layercolor, LineCount)
                    End If
                End If
            Next
        End If
        LineCount = 0
        ' Kind 3 labels go to every flagged row, whatever its kc, in the object highlight colour.
        If WindowDrawScreen.Endpoints <> 0 Then
            layercolor = Talrarel.ObjectHighlightColor

            For i = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
                If labelobjects(i) Then
                    DrawLabel(AxisType, g, DrawingIndex, grWidth, grHeight, WindowScale, i, Drawings(DrawingIndex).ObjectArray(i), 3, layercolor, LineCount)
                End If
            Next
        End If
        LineCount = 0
        ' Kind 5 labels go to flagged rows; then kind 4 labels go to every kc 6 row with x1 above
        ' -1, flagged or not, all in the grid text colour.
        If WindowDrawScreen.ElevationLabels <> 0 Then
            layercolor = Talrarel.GridTextColor
            For i = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
                If labelobjects(i) Then
                    DrawLabel(AxisType, g, DrawingIndex, grWidth, grHeight, WindowScale, i, Drawings(DrawingIndex).ObjectArray(i), 5, layercolor, LineCount)
                End If
            Next
            For i = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
                If Drawings(DrawingIndex).ObjectArray(i).kc = 6 Then
                    If Drawings(DrawingIndex).ObjectArray(i).x1 > -1 Then
                        DrawLabel(AxisType, g, DrawingIndex, grWidth, grHeight, WindowScale, i, Drawings(DrawingIndex).ObjectArray(i), 4, layercolor, LineCount)
                    End If
                End If
            Next
        End If

        ' The grid axis is drawn after all objects and labels, so it stays on top.
        If WindowDrawScreen.GridOffOn <> 0 Then
            DrawGridAxis(AxisType, g, DrawingIndex, WindowDrawScreen, grWidth, grHeight, True)
        End If
        'end timer for drawing time
        If ShowDrawingTime Then
            TotalDrawTime.Stop()
            Using timeFont As New Font("arial", 14, FontStyle.Bold)
                ' The elapsed milliseconds appear at the top of the visible clip, a quarter of its
                ' width from the left.
                g.DrawString(TotalDrawTime.ElapsedMilliseconds.ToString, timeFont, Brushes.Black, g.VisibleClipBounds.X + g.VisibleClipBounds.Width / 4, g.VisibleClipBounds.Y)
            End Using
        End If
        Dim crscale As Single
        Dim vstext As String
        ' Plan view only: the toolbar shows the scale and corner of the CurrentDrawingIndex
        ' drawing's DrawScreen, each converted to that screen's units and joined with colons;
        ' crscale receives each conversion in turn.
        If AxisType = 0 Then
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, crscale)
            vstext = StrgNum(crscale)
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, crscale)
            vstext = vstext & ":" & StrgNum(crscale)
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, crscale)
            vstext = vstext & ":" & StrgNum(crscale)
            FormMain.ViewSizeToolStripButton.Text = vstext
        End If
        'save full drawing or back ground for other window
        If SaveBackground Then
            Select Case AxisType
                Case 1
                    SaveDrawingBackground(grWidth, grHeight, sideleft_BufferGraphics, sideleft_BufferBitmap)
                Case 2
                    SaveDrawingBackground(grWidth, grHeight, sideright_BufferGraphics, sideright_BufferBitmap)
                Case Else
                    SaveDrawingBackground(grWidth, grHeight, m_BufferGraphics, m_BufferBitmap)
            End Select
        End If
' Normal completion and the error handler both end here, disposing the pen and releasing ho.
DrawWindowExit:
        p.Dispose()
        ho = False
        Exit Sub
DrawObjectsR:
        ' The error text is prefixed with the method name before control resumes at the exit
        ' label.
        TextBoxMain.Text = "DrawWindow" & ErrorToString()
        Resume DrawWindowExit
    End Sub
    ''' <summary>
    ''' Builds a rectangle from the row's extents on the view's two axes, flips its vertical
    ''' position using yoffset, and tests it against the visible region. The result goes to
    ''' visibletest; if an error occurs, the handler reports it and visibletest keeps its incoming
    ''' value.
    ''' </summary>
    Friend Sub TestVisible(ByVal ThisFigureRow As Integer, ByVal yoffset As Single, ByVal g As Graphics, ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByRef visibletest As Boolean)
        Dim ythick, xthick As Single
        Dim minwidth As Single
        Dim r As RectangleF
        If onerrflag Then On Error GoTo TestvisibleR
        ' Each side of the rectangle is at least a tenth of yoffset's magnitude, so rows with zero
        ' extent on an axis can still be found visible. With yoffset 750 the floor is 75, so a
        ' line with by1 = by2 = 300 gets ythick 75 and a top at 450.
        minwidth = Abs(yoffset) / 10
        Select Case AxisType
            Case 1
                xthick = Abs(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bx2 - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bx1)
                If xthick < minwidth Then xthick = minwidth
                ythick = Abs(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bz2 - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bz1)
                If ythick < minwidth Then ythick = minwidth
                ' The top edge is yoffset minus bz2, so bz2 is treated as the upper bound. The x-z
                ' view uses bx horizontally and the y-z view uses by.
                r = New RectangleF(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bx1, yoffset - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bz2, xthick, ythick)
            Case 2
                xthick = Abs(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).by2 - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).by1)
                If xthick < minwidth Then xthick = minwidth
                ythick = Abs(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bz2 - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bz1)
                If ythick < minwidth Then ythick = minwidth
                r = New RectangleF(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).by1, yoffset - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bz2, xthick, ythick)
            Case Else

                xthick = Abs(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bx2 - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bx1)
                If xthick < minwidth Then xthick = minwidth
                ythick = Abs(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).by2 - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).by1)
                If ythick < minwidth Then ythick = minwidth
                r = New RectangleF(Drawings(DrawingIndex).ObjectArray(ThisFigureRow).bx1, yoffset - Drawings(DrawingIndex).ObjectArray(ThisFigureRow).by2, xthick, ythick)
        End Select
        ' libgdiplus (Mono) tests IsVisible in whole-unit steps against bounds rounded to whole
        ' drawing units, so there the clip's bounds decide.
        If Type.GetType("Mono.Runtime") Is Nothing Then visibletest = g.IsVisible(r) Else visibletest = g.ClipBounds.IntersectsWith(r)
        ' libgdiplus (Mono) printer graphics have no visible area, so IsVisible is False there and
        ' a printed object counts as visible.
        If AxisType = 9 AndAlso g.VisibleClipBounds.Width <= 0 Then visibletest = True

TestvisibleExit:
        Exit Sub
TestvisibleR:
        TextBoxMain.Text = "TestVisible" & ErrorToString()
        Resume TestvisibleExit
    End Sub
    ''' <summary>
    ''' Visits draworder slots from 1 on, taking each visible kc 6 row whose first object's layer is
    ''' visible. Each such figure is flagged for labels before its FillStyle is checked, so every
    ''' visible figure is flagged in either pass. Only a figure whose FillStyle sign matches
    ''' GroundType, negative for 0 and positive for 1, has its member rows cleared from draworder
    ''' and is filled.
    ''' </summary>
    Private Sub DrawWindowFigures(ByRef draworder() As Integer, ByVal GroundType As Integer, ByVal DrawingIndex As Integer _
              , ByVal g As Graphics, ByVal AxisType As Integer, ByVal yoffset As Single, ByVal grwidth As Integer, ByVal grheight As Integer, ByVal windowdrawscreen As DrawScreenType, ByVal DrawWindowScale As Single, ByRef labelobjects() As Boolean)
        'GroundType =0 draw figures not in front
        'GroundType =1 draw figures in front
        Dim i2 As Integer
        Dim isvisible As Boolean
        Dim isfigure As Integer
        Dim firstobject As Integer
        Dim windowlength As Single
        Dim listfig() As Integer
        If onerrflag Then On Error GoTo DrawWindowFiguresRtn
        'first get background objects

        For sobject = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
            isfigure = draworder(sobject)
            ' Empty slots hold 0, so row 0's kc is read for them.
            If Drawings(DrawingIndex).ObjectArray(isfigure).kc <> 6 Then Continue For
            TestVisible(isfigure, yoffset, g, AxisType, DrawingIndex, isvisible)
            If isvisible Then
                firstobject = GetFirstObjectInFigure(DrawingIndex, isfigure)
                If Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(firstobject).layer).Visible <= 0 Then Continue For
                labelobjects(isfigure) = True
                If GroundType = 0 Then
                    If Drawings(DrawingIndex).ObjectArray(isfigure).FillStyle >= 0 Then Continue For
                Else
                    If Drawings(DrawingIndex).ObjectArray(isfigure).FillStyle <= 0 Then Continue For
                End If
                ReDim listfig(0)
                GetFigureObjects(0, DrawingIndex, isfigure, listfig)
                ' For each member row, draworder is searched and the first matching slot is set to
                ' 0. This makes the pass quadratic in the number of objects.
                For figureobject = 1 To listfig(0)
                    'take all figures and make them not get called later
                    For i2 = 1 To UBound(Drawings(DrawingIndex).ObjectArray, 1)
                        If listfig(figureobject) = draworder(i2) Then
                            draworder(i2) = 0
                            Exit For
                        End If
                    Next
                Next

                Select Case AxisType
                    Case 1
                        DrawFigureFilled(AxisType, g, grwidth, grheight, isfigure, DrawingIndex, windowdrawscreen.SideLeftScale)
                    Case 2
                        DrawFigureFilled(AxisType, g, grwidth, grheight, isfigure, DrawingIndex, windowdrawscreen.SideRightScale)
                    Case Else
                        ' In the plan view, a figure whose larger extent is at most a 150th of the
                        ' scale, about 6.67 units at scale 1000, is not filled, although its
                        ' members have already been cleared from draworder.
                        windowlength = Abs(Drawings(DrawingIndex).ObjectArray(isfigure).bx2 - Drawings(DrawingIndex).ObjectArray(isfigure).bx1)
                        If windowlength < Abs(Drawings(DrawingIndex).ObjectArray(isfigure).by2 - Drawings(DrawingIndex).ObjectArray(isfigure).by1) Then
                            windowlength = Abs(Drawings(DrawingIndex).ObjectArray(isfigure).by2 - Drawings(DrawingIndex).ObjectArray(isfigure).by1)
                        End If
                        isvisible = False
                        If windowlength > DrawWindowScale / 150 Then isvisible = True
                        If isvisible Then
                            DrawFigureFilled(AxisType, g, grwidth, grheight, isfigure, DrawingIndex, windowdrawscreen.CRScale)
                        End If
                End Select
            End If
        Next


DrawWindowFiguresExit:
        Exit Sub
DrawWindowFiguresRtn:
        TextBoxMain.Text = "DrawWindowFigures" & ErrorToString()
        Resume DrawWindowFiguresExit
    End Sub
    ''' <summary>
    ''' MakeFigurePolygon fills ListFigurePoints with the figure's outline for the given view and
    ''' scale, and DrawFilledPolygon fills it. Errors are reported to TextBoxMain, and the method
    ''' then returns.
    ''' </summary>
    Public Sub DrawFigureFilled(ByVal AxisType As Integer, ByVal g As Graphics, ByVal w As Integer, ByVal h As Integer, ByVal ThisFigureRow As Integer, ByVal DrawingIndex As Integer, ByVal ThisCRScale As Single)
        Dim ListFigurePoints(0) As PointF
        Dim i As Integer
        If onerrflag Then On Error GoTo DrawFigureFilledR
        MakeFigurePolygon(AxisType, g, w, h, DrawingIndex, ListFigurePoints, ThisFigureRow, ThisCRScale)
        'fill any figures
        i = UBound(ListFigurePoints, 1)
        ' Only an upper bound above 2 is filled; a bound of 2, meaning three elements, leaves the
        ' figure unfilled.
        If i > 2 Then
            DrawFilledPolygon(ThisFigureRow, DrawingIndex, g, w, ListFigurePoints)
        End If

DrawFigureFilledExit:
        Exit Sub
DrawFigureFilledR:
        TextBoxMain.Text = "DrawFigureFilled" & ErrorToString()
        Resume DrawFigureFilledExit
    End Sub
End Module
