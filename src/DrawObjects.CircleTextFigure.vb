' Draws circles, arcs, helix segments, text and whole figures onto a GDI+ Graphics. Every routine
' flips the model's upward y axis by subtracting coordinates from yoffset. DrawFigure collects a
' figure's member objects in position order and picks a colour from drawtype. It then hands each
' object to DrawObject or DrawObjectWithLabels, and draws the figure's fill before or after them.
' When onerrflag is set, each routine switches to On Error Resume Next, so a failing statement is
' skipped instead of ending the draw.
Option Strict Off
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Module DrawObjects

    ''' <summary>
    ''' AxisType 1 and 2 draw the arc as a polyline whose z rises linearly from (x2,y2,z2) to
    ''' (x1,y1,z1). Any other AxisType draws a flat plan or side view, as a true arc or a small
    ''' polyline depending on radius.
    ''' </summary>
    Public Sub DrawCircle(ByVal TheObject As ObjectType, ByVal g As Graphics, ByVal p As Pen,
                            ByVal yoffset As Single, ByVal AxisType As Integer)
        If onerrflag Then On Error Resume Next

        Dim Angle1, Angle2 As Single, sweep As Single
        Dim Start As Single

        Select Case AxisType

            Case 1, 2 'tube in tube coordinates

                Dim BetaStep, Beta As Single, BetaPolyline As Single, BetaEndX, BetaEndY, BetaEndZ, BetaZoom, BetaStart As Single
                Dim EndX, EndY, EndZ As Single

                ' A full turn (betapc 0, betapt 2π) runs 0 to 2π. Otherwise the path runs from
                ' betapt to betapc, and 2π is added to the end when the start exceeds it, so the
                ' loop always ascends; betapt 5 and betapc 1 give an end of 7.283, sweeping 2.283
                ' rad through zero.
                If TheObject.betapc = 0 And TheObject.betapt = TWOPI Then
                    BetaEndX = TheObject.betapt
                    BetaStart = TheObject.betapc
                Else
                    BetaEndX = TheObject.betapc
                    BetaStart = TheObject.betapt
                    If BetaStart > BetaEndX Then
                        BetaEndX = BetaEndX + TWOPI
                    End If
                End If

                ' A step of 0.05 rad gives about 126 segments for a full turn.
                BetaPolyline = 0.05
                ' BetaStep is the z change per unit of arc length, so z at Beta equals z2 plus (z1
                ' minus z2) times the fraction of the sweep covered. For z2 0, z1 10, radius 2 and
                ' a sweep of π, BetaStep is 1.59 and the midpoint has z 5.
                BetaStep = CSng((TheObject.z1 - TheObject.z2) / CheckZero(TheObject.radius * (BetaEndX - BetaStart)))
                EndX = TheObject.x2
                EndY = TheObject.y2
                EndZ = TheObject.z2

                ' Find the IntersectionPoint points between and draw lines 

                For Beta = BetaStart + BetaPolyline To BetaEndX Step BetaPolyline
                    ' BetaEndY holds the point's x and BetaZoom its y.
                    BetaEndY = CSng(TheObject.radius * Math.Cos(Beta) + TheObject.x3)
                    BetaZoom = CSng(TheObject.radius * Math.Sin(Beta) + TheObject.y3)
                    BetaEndZ = CSng(TheObject.z2 + BetaStep * (Beta - BetaStart) * TheObject.radius)

                    Select Case AxisType
                        Case 2
                            ' AxisType 2 plots y horizontally against z; AxisType 1 plots x
                            ' against z.
                            g.DrawLine(p, EndY, yoffset - EndZ, BetaZoom, (yoffset - BetaEndZ))
                        Case Else
                            g.DrawLine(p, EndX, yoffset - EndZ, BetaEndY, (yoffset - BetaEndZ))
                    End Select

                    ' Do not redraw lines starting from next one
                    EndX = BetaEndY
                    EndY = BetaZoom
                    EndZ = BetaEndZ
                Next Beta

                ' Draw last line in polyline
                Select Case AxisType
                    Case 2
                        ' The loop's last Beta can stop up to one step short of BetaEndX, so this
                        ' segment ends exactly on the end point.
                        g.DrawLine(p, EndY, (yoffset - EndZ), TheObject.y1, (yoffset - TheObject.z1))
                    Case Else
                        g.DrawLine(p, EndX, (yoffset - EndZ), TheObject.x1, (yoffset - TheObject.z1))
                End Select

            Case Else 'plan and side elevation

                Dim yoffset100 As Single
                ' Radius is judged against yoffset. With yoffset 1000, a radius above 10 draws a
                ' true arc and one above 0.1 draws a polyline; anything smaller draws nothing.
                yoffset100 = yoffset / 100

                If TheObject.radius > yoffset100 Then

                    '   ************ BEGIN DRAWING A CIRCLE *************
                    Dim DiameterX As Single

                    DiameterX = 2 * TheObject.radius

                    ' Here the full circle is detected with betapc below 0.01, while the polyline
                    ' branches require exactly 0.
                    If TheObject.betapc < 0.01 And TheObject.betapt = TWOPI Then
                        Start = 0
                        sweep = 360
                        g.DrawArc(p, TheObject.x3 - TheObject.radius, yoffset - (TheObject.y3 + TheObject.radius), DiameterX, DiameterX, Start, sweep)
                    Else
                        ' Multiplying by 57.29577952 turns radians into degrees. Subtracting from
                        ' 360 mirrors the angle for the downward screen y axis, so π/2 becomes
                        ' 270.
                        Angle1 = CSng(360 - TheObject.betapc * 57.29577952)
                        Angle2 = CSng(360 - TheObject.betapt * 57.29577952)
                        If Angle1 > Angle2 Then Angle2 += 360
                        Start = Angle1
                        sweep = Angle2 - Angle1
                        ' Arcs sweeping 0.5 degrees or less are skipped.
                        If sweep > 0.5 AndAlso TheObject.radius > (yoffset / 1000) Then
                            g.DrawArc(p, TheObject.x3 - TheObject.radius, yoffset - (TheObject.y3 + TheObject.radius), DiameterX, DiameterX, Start, sweep)
                        End If
                    End If

                ElseIf TheObject.radius > (yoffset / 10000) Then

                    ' if radius is less than yoffset / 100 then a line is drawn because
                    ' we assume circles that small are meant to draw a bolt and so needs to look nice

                    ' Draw polyline with radiuses

                    p.EndCap = LineCap.Round
                    ' The round caps are set on the caller's pen and stay on it after this call.
                    p.StartCap = LineCap.Round

                    Dim beta As Single, BetaEndX As Single
                    Dim BetaStart As Single, BetaPolyline As Single
                    Dim BetaEndY As Single, BetaZoom As Single
                    Dim EndX As Single, EndY As Single

                    If TheObject.betapc = 0 And TheObject.betapt = TWOPI Then
                        BetaEndX = TheObject.betapt
                        BetaStart = TheObject.betapc
                    Else
                        BetaEndX = TheObject.betapc
                        BetaStart = TheObject.betapt
                        If BetaStart > BetaEndX Then BetaEndX += TWOPI
                    End If

                    ' This polyline uses a coarser 0.1 rad step.
                    BetaPolyline = 0.1
                    EndX = TheObject.x2
                    EndY = TheObject.y2

                    ' Find the points between and draw lines 

                    For beta = BetaStart + BetaPolyline To BetaEndX Step BetaPolyline

                        BetaEndY = CSng(TheObject.radius * Math.Cos(beta) + TheObject.x3)
                        BetaZoom = CSng(TheObject.radius * Math.Sin(beta) + TheObject.y3)

                        g.DrawLine(p, EndX, yoffset - EndY, BetaEndY, yoffset - BetaZoom)

                        Dim ClipRect As RectangleF
                        ClipRect = g.VisibleClipBounds ' rectangle of objects currently on display
                        ' When the visible clip is under half a unit wide, each segment is drawn a
                        ' second time in reverse.
                        If ClipRect.Width < 0.5 Then
                            g.DrawLine(p, BetaEndY, yoffset - BetaZoom, EndX, yoffset - EndY)
                        End If

                        ' Do not redraw lines starting from next one
                        EndX = BetaEndY
                        EndY = BetaZoom
                    Next beta
                    ' Draw last line in polyline
                    g.DrawLine(p, EndX, yoffset - EndY, TheObject.x1, yoffset - TheObject.y1)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' libgdiplus (Mono) rounds text below a pixel in size to whole pixels, laying glyphs on top
    ''' of each other, so there text is laid out and measured this many times larger.
    ''' </summary>
    Public ReadOnly TextLayoutScale As Single = If(Type.GetType("Mono.Runtime") Is Nothing, 1, 100)
    ''' <summary>
    ''' Text is turned into glyph outlines anchored at (x1, yoffset − y1), shrunk back by
    ''' TextLayoutScale, rotated about that anchor, then filled with the pen's colour. Empty text or
    ''' a non-positive size draws nothing.
    ''' </summary>
    Public Sub DrawText(ByVal TheObject As ObjectType, ByVal g As Graphics, ByVal p As Pen,
                          ByVal yoffset As Single, ByVal eraseText As Boolean)
        If onerrflag Then On Error Resume Next

        If TheObject.text = "" Then Exit Sub
        If TheObject.FontSize <= 0 Then Exit Sub

        ' The font is checked through CheckFontExists only when it differs from Talrarel.FontName.
        If TheObject.FontName <> Talrarel.FontName Then TheObject.FontName = CheckFontExists(TheObject.FontName)

        g.SmoothingMode = SmoothingMode.HighQuality
        Dim BoldItalicStyle As FontStyle = GetTextFontStyle(TheObject.FontBold, TheObject.FontItalic)
        Dim PointO As New PointF(TheObject.x1, yoffset - TheObject.y1)
        Dim fontpath As New GraphicsPath(FillMode.Winding)
        Dim myMatrix As Matrix

        Dim k As Single = TextLayoutScale
        fontpath.AddString(TheObject.text, New FontFamily(TheObject.FontName), BoldItalicStyle, TheObject.FontSize * k, PointO, StringFormat.GenericDefault)
        ' The matrix scales by 1/k about PointO, leaving the anchor fixed. With k 100 and PointO.X
        ' 50, a point laid out at 150 maps to 150/100 + 50 × 0.99 = 51.
        If k <> 1 Then fontpath.Transform(New Matrix(1 / k, 0, 0, 1 / k, PointO.X * (1 - 1 / k), PointO.Y * (1 - 1 / k)))
        If TheObject.Rotation <> 0 Then
            myMatrix = New Matrix
            ' RotateAt takes degrees, and rotation is applied after the scale-down, about the same
            ' anchor.
            myMatrix.RotateAt(TheObject.Rotation, PointO) ' rotation is about this point
            fontpath.Transform(myMatrix)
        End If
        Using myBrush As New SolidBrush(p.Color())
            g.FillPath(myBrush, fontpath)
            ' For erasing, the same pen outlines the glyphs so that their edges are covered too.
            If eraseText Then g.DrawPath(p, fontpath) 'puts an outline around the text in the background color so that it can be erased
        End Using
    End Sub

    ' draws a single figure or both at once
    Public Sub DrawFigure(ByVal AxisType As Integer, ByVal DrawingIndex As Integer, ByVal drawtype As Integer,
                            ByVal ThisFigRow As Integer, ByVal g As Graphics, ByVal p As Pen,
                            ByVal w As Integer, ByVal h As Integer, ByVal ThisCornerX As Single,
                            ByVal ThisCornerY As Single, ByVal ThisCRScale As Single)

        If onerrflag Then On Error Resume Next

        Dim k, ThisobjectNumber, ThisColor As Integer
        Dim NumberOfObjectsInFigure(0) As Integer
        ' The object count is returned in element 0, and Positions is sized one larger because it
        ' is read from index 1.
        Call GetFigureObjects(0, DrawingIndex, ThisFigRow, NumberOfObjectsInFigure)

        Dim Positions(NumberOfObjectsInFigure(0)) As PositionType
        Call GetFigureSortedByPosition(DrawingIndex, NumberOfObjectsInFigure, Positions)

        Select Case drawtype
            Case 0 'erase background
                ThisColor = Talrarel.BackgroundColor
            Case 2 'highlight
                ThisColor = Talrarel.FigureHighlightColor
            Case Else 'normal
                ThisColor = Drawings(DrawingIndex).ObjectArray(ThisFigRow).color
        End Select

        ' The scale must be set before anything below draws.
        SetScale(g, w, ThisCornerX, ThisCornerY, ThisCRScale)

        Dim ii As Integer
        Select Case drawtype
            Case 1, 2 'normal
                ' The sign of FillStyle orders the fill. A negative fill goes first, so the
                ' outlines lie on top; a positive fill goes after and covers them. Highlighting
                ' (drawtype 2) draws no fill.
                If Drawings(DrawingIndex).ObjectArray(ThisFigRow).FillStyle < 0 And drawtype = 1 Then
                    'only draw behind if fill style is less than zero
                    Call DrawFigureFilled(AxisType, g, w, h, ThisFigRow, DrawingIndex, ThisCRScale)
                End If

                ' Every object is drawn twice, with ii passed to DrawObject as 1 and then 0.
                For ii = 1 To 0 Step -1
                    For k = 1 To NumberOfObjectsInFigure(0)
                        'use positions array to draw objects in figure
                        ThisobjectNumber = Positions(k).ObjectNumber

                        SetPenColorStyle(AxisType, g, p, DrawingIndex, Drawings(DrawingIndex).ObjectArray(ThisobjectNumber).layer, Drawings(DrawingIndex).ObjectArray(ThisobjectNumber).Style)
                        ' The highlight colour must come after SetPenColorStyle, which would
                        ' otherwise replace it.
                        If drawtype = 2 Then p.Color = Color.FromArgb(Talrarel.FigureHighlightColor)
                        p.SetLineCap(Drawings(DrawingIndex).ObjectArray(ThisobjectNumber).LineStartCap, Drawings(DrawingIndex).ObjectArray(ThisobjectNumber).LineEndCap, DashCap.Flat)

                        'draw normal
                        Call DrawObject(ii, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(ThisobjectNumber),
                                  g, p, w, h, ThisCRScale, ThisCornerX, ThisCornerY, False)
                    Next k
                Next ii

                If Drawings(DrawingIndex).ObjectArray(ThisFigRow).FillStyle > 0 And drawtype = 1 Then
                    'draw in front of others that are behind
                    Call DrawFigureFilled(AxisType, g, w, h, ThisFigRow, DrawingIndex, ThisCRScale)
                End If

                ' draw labels next
                If Drawings(DrawingIndex).DrawScreen.FigureLabels Then
                    ' Labels always use the figure highlight colour in this branch.
                    Call DrawLabel(AxisType, g, DrawingIndex, w, h, ThisCRScale,
                        ThisFigRow, Drawings(DrawingIndex).ObjectArray(ThisFigRow), 1, Talrarel.FigureHighlightColor, 0)
                End If

            ' Any drawtype other than 1 or 2 erases. Labels are redrawn in the background colour
            ' first, then each object goes through DrawObjectWithLabels.
            Case Else 'erase background
                ThisColor = Talrarel.BackgroundColor
                If Drawings(DrawingIndex).DrawScreen.FigureLabels Then
                    Call DrawLabel(AxisType, g, DrawingIndex, w, h, ThisCRScale,
                        ThisFigRow, Drawings(DrawingIndex).ObjectArray(ThisFigRow), 1, ThisColor, 0)
                End If
                For k = 1 To NumberOfObjectsInFigure(0)
                    'use positions array to draw objects in figure
                    ThisobjectNumber = Positions(k).ObjectNumber
                    'draw normal
                    Call DrawObjectWithLabels(AxisType, g, w, h, DrawingIndex, 0, ThisobjectNumber, False, -1)
                Next k
                ' Fill in figure background to erase hatch pattern when drawtype = 0
                If Math.Abs(Drawings(DrawingIndex).ObjectArray(ThisFigRow).FillStyle) > 0 Then
                    ' A fill of either sign is redrawn last, after its outlines, so that the hatch
                    ' pattern is covered.
                    Call DrawFigureFilled(AxisType, g, w, h, ThisFigRow, DrawingIndex, ThisCRScale)
                End If
        End Select
    End Sub
End Module
