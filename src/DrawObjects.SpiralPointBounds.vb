' Draws the highlight, marker and curve shapes for drawing objects in three views: axis type 1
' (side left), axis type 2 (side right) and any other value (the main plan view). In side views
' the horizontal coordinate is x or y, and z is drawn upward as yoffset minus z. In the plan view
' y is drawn the same way. The window routines at the end repaint one box of the drawing into the
' main buffer and, when Multiview is on, into both side buffers. Most routines read the shared
' Drawings array at CurrentDrawingIndex, and several change the pen they are handed.
Option Strict Off
Option Explicit On
Imports System.Drawing.Drawing2D

Partial Module DrawObjects

    ''' <summary>
    ''' Draws each found tool object twice with the same geometry. The first pass uses a solid pen
    ''' in the highlight colour, and the second lays a dotted yellow pen of equal width on top, so
    ''' the object shows as a two-tone dashed outline. Only axis types of zero or less draw
    ''' anything.
    ''' </summary>
    Public Sub DrawTracerObjectHightlights(ByVal axistype As Integer, ByVal gr As Graphics)
        ' if this really was an object id for a tracer point we need to draw it highlighted
        Dim w As Single

        If axistype <= 0 Then
            ' Clears the auto-find highlight whenever a highlight pass runs.
            AutoFindHighlightObject = 0

            ' base highlight line width on the current screen extent
            Select Case axistype
                Case 1
                    w = (Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / 400)
                Case 2
                    w = (Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / 400)
                Case Else
                    w = (Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 400)
            End Select

            ' for highlighting thick lines with black and yellow
            Using thinypen As New Pen(Color.Black)
                ' Despite its name, this pen is the yellow dotted overlay that is drawn over the
                ' highlight-coloured pass.
                Using thinblackpen As New Pen(Color.Yellow)
                    thinblackpen.DashStyle = DashStyle.Dot
                    'create a thick pen object
                    'just to draw a few highlights 
                    ' Make sure the object points exist first please!
                    If ToolSetup.FoundObject1 > 0 Then
                        ' Lets the object's layer and style set up the pen first; the colour set
                        ' there is then replaced by the highlight colour.
                        SetPenColorStyle(0, gr, thinypen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1).layer, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1).Style)
                        ' highlight boxes around the locations
                        thinypen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                        ' Copies the width so the dotted overlay exactly covers the solid
                        ' highlight underneath.
                        thinblackpen.Width = thinypen.Width
                        ' Draws into the main picture box, using its client size and the main
                        ' screen scale and corner.
                        DrawObject(2, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1), gr, thinypen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
                        DrawObject(2, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1), gr, thinblackpen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
                    End If

                    ' A found index of zero or less means there is no second object, so nothing is
                    ' drawn for it.
                    If ToolSetup.FoundObject2 > 0 Then
                        SetPenColorStyle(0, gr, thinypen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2).layer, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2).Style)
                        ' highlight boxes around the locations
                        thinypen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                        thinblackpen.Width = thinypen.Width
                        DrawObject(2, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2), gr, thinypen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
                        DrawObject(2, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2), gr, thinblackpen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
                    End If
                End Using
            End Using

        End If


    End Sub

    ''' <summary>
    ''' Outlines an object's stored bounding box (bx, by, bz fields) as four dotted lines. It picks
    ''' the pair of box axes that matches the view. The caller's pen is changed in width, dash style
    ''' and colour, and it stays changed after the call.
    ''' </summary>
    Public Sub DrawBoundingRectangle(ByVal Axistype As Integer, ByVal g As System.Drawing.Graphics, ByVal p As System.Drawing.Pen, ByVal drawingindex As Integer, ByVal ObjectRowNum As Integer)

        ' With onerrflag set, any failing line, such as a bad row index, is skipped and drawing
        ' continues.
        If onerrflag Then On Error Resume Next

        ' Ties the line width to the main scale; for example, a CRScale of 800 gives a width of 2
        ' drawing units.
        p.Width = Drawings(drawingindex).DrawScreen.CRScale / 400
        p.DashStyle = DashStyle.Dot
        p.Color = System.Drawing.Color.FromArgb(Talrarel.ObjectHighlightColor)
        Dim wsegnum As Single
        ' Side left uses x against z, side right uses y against z, and every other axis type uses
        ' x against y in plan.
        Select Case Axistype
            Case 1
                ' Box coordinates come from the current drawing's object array, while the scales
                ' and sizes come from drawingindex.
                With Drawings(CurrentDrawingIndex)
                    ' Height of the side left picture box in drawing units: pixel height times
                    ' units per pixel across. For example, 600 px high, 800 px wide and a scale of
                    ' 400 give 600 × 0.5 = 300. The result is passed as the vertical offset of
                    ' each line.
                    wsegnum = (FormMain.PictureBoxSideLeft.ClientSize.Height * (Drawings(drawingindex).DrawScreen.SideLeftScale / FormMain.PictureBoxSideLeft.ClientSize.Width))
                    'top
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).bx1, .ObjectArray(ObjectRowNum).bz2, .ObjectArray(ObjectRowNum).bx2, .ObjectArray(ObjectRowNum).bz2, wsegnum)
                    'right
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).bx2, .ObjectArray(ObjectRowNum).bz1, .ObjectArray(ObjectRowNum).bx2, .ObjectArray(ObjectRowNum).bz2, wsegnum)
                    'bottom
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).bx1, .ObjectArray(ObjectRowNum).bz1, .ObjectArray(ObjectRowNum).bx2, .ObjectArray(ObjectRowNum).bz1, wsegnum)
                    'left
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).bx1, .ObjectArray(ObjectRowNum).bz1, .ObjectArray(ObjectRowNum).bx1, .ObjectArray(ObjectRowNum).bz2, wsegnum)
                End With
            Case 2
                With Drawings(CurrentDrawingIndex)
                    ' Same height-in-units calculation, using the side right picture box and its
                    ' own scale.
                    wsegnum = (FormMain.PictureBoxSideRight.ClientSize.Height * (Drawings(drawingindex).DrawScreen.SideRightScale / FormMain.PictureBoxSideRight.ClientSize.Width))
                    'top
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).by1, .ObjectArray(ObjectRowNum).bz2, .ObjectArray(ObjectRowNum).by2, .ObjectArray(ObjectRowNum).bz2, wsegnum)
                    'right
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).by2, .ObjectArray(ObjectRowNum).bz1, .ObjectArray(ObjectRowNum).by2, .ObjectArray(ObjectRowNum).bz2, wsegnum)
                    'bottom
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).by1, .ObjectArray(ObjectRowNum).bz1, .ObjectArray(ObjectRowNum).by2, .ObjectArray(ObjectRowNum).bz1, wsegnum)
                    'left
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).by1, .ObjectArray(ObjectRowNum).bz1, .ObjectArray(ObjectRowNum).by1, .ObjectArray(ObjectRowNum).bz2, wsegnum)
                End With
            Case Else
                With Drawings(CurrentDrawingIndex)
                    ' Same calculation for the main picture box with CRScale. This is the
                    ' plan-view flip offset for the four edges.
                    wsegnum = (FormMain.PictureBox1.ClientSize.Height * (Drawings(drawingindex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width))
                    'top
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).bx1, .ObjectArray(ObjectRowNum).by2, .ObjectArray(ObjectRowNum).bx2, .ObjectArray(ObjectRowNum).by2, wsegnum)
                    'right
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).bx2, .ObjectArray(ObjectRowNum).by1, .ObjectArray(ObjectRowNum).bx2, .ObjectArray(ObjectRowNum).by2, wsegnum)
                    'bottom
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).bx1, .ObjectArray(ObjectRowNum).by1, .ObjectArray(ObjectRowNum).bx2, .ObjectArray(ObjectRowNum).by1, wsegnum)
                    'left
                    DrawScaledLine(g, p, .ObjectArray(ObjectRowNum).bx1, .ObjectArray(ObjectRowNum).by1, .ObjectArray(ObjectRowNum).bx1, .ObjectArray(ObjectRowNum).by2, wsegnum)
                End With

        End Select
    End Sub


    ''' <summary>
    ''' Draws a spiral object from its stored fields. x2, y2, z2 is the start, x1, y1, z1 the end,
    ''' x3 and y3 the two spiral parameters, and z3 is passed through to CalcSpiralPoint. Side views
    ''' build a 3D polyline whose height grows with the length walked in plan. The plan view draws a
    ''' capped chain of short chords.
    ''' </summary>
    Public Sub DrawSpiral(ByVal ThisSpiral As ObjectType, ByVal g As System.Drawing.Graphics, ByVal p As System.Drawing.Pen, ByVal yoffset As Single, ByVal AxisType As Integer)
        ' With onerrflag2 set, failing lines are skipped rather than ending the drawing.
        If onerrflag2 Then On Error Resume Next 'throws out of bounds exceptions

        Dim i As Integer
        Dim xo As Single
        Dim yo As Single
        Dim xn As Single
        Dim yn As Single
        Dim zo As Single
        Dim zn As Single
        Dim sx As Single
        Dim sy As Single
        Dim sz As Single
        Dim rx As Single
        Dim ry As Single
        Dim rz As Single
        Dim zslope As Single
        Dim segnum As Single
        Dim segnumv As Single
        Dim sfactor As Single
        Dim vnov As Single
        Dim avdist As Single

        Select Case AxisType
            Case 1, 2

                sx = ThisSpiral.x1
                sy = ThisSpiral.y1
                sz = ThisSpiral.z1

                rx = ThisSpiral.x2
                ry = ThisSpiral.y2
                rz = ThisSpiral.z2

                vnov = ThisSpiral.y3

                avdist = ThisSpiral.x3

                xo = rx
                yo = ry
                zo = rz

                ' Height change per unit of the x3 value, spread along the walked plan length
                ' below. If x3 is zero the division has no finite result.
                zslope = (sz - rz) / avdist

                ' Walks the spiral parameter from y3/50 up to y3 in steps of y3/15. For example,
                ' y3 = 0.3 gives 0.006, 0.026, … 0.286, which is 15 points. A negative y3 walks
                ' downward the same way.
                For segnumv = vnov / 50 To vnov Step vnov / 15
                    CalcSpiralPoint(rx, ry, avdist, vnov, ThisSpiral.z3, segnumv, xn, yn)

                    ' Plan length of the chord just added, used to raise the height in proportion
                    ' to the distance covered.
                    sfactor = System.Math.Sqrt((CheckZero(xo - xn) ^ 2.0#) + (CheckZero(yo - yn) ^ 2.0#))
                    'pythagoras theroem

                    zn = zo + sfactor * zslope 'that last height segment
                    ' The side right view plots y horizontally. Every other axis in this branch
                    ' plots x.
                    Select Case AxisType

                        Case 2 'side view
                            g.DrawLine(p, yo, yoffset - zo, yn, yoffset - zn)
                        Case Else 'rear and side left views
                            g.DrawLine(p, xo, yoffset - zo, xn, yoffset - zn)

                    End Select

                    ' The new point becomes the start of the next chord.
                    xo = xn
                    yo = yn
                    zo = zn
                Next segnumv
                'send last line back to center
                Select Case AxisType
                    Case 2

                        ' Closes the polyline to the stored end point, whatever height the
                        ' accumulated chords reached.
                        g.DrawLine(p, yo, yoffset - zo, sy, yoffset - sz)

                    Case Else
                        g.DrawLine(p, xo, yoffset - zo, sx, yoffset - sz)

                End Select


            Case Else
                ' A spiral parameter this close to zero is drawn as a plain straight line from
                ' start to end.
                If System.Math.Abs(ThisSpiral.y3) < 0.001 Then
                    DrawScaledLine(g, p, ThisSpiral.x2, ThisSpiral.y2, ThisSpiral.x1, ThisSpiral.y1, yoffset)
                    Return
                Else

                    ' Values beyond this fixed limit are not drawn at all.
                    If System.Math.Abs(ThisSpiral.y3) > 1.5717963705062865 Then
                        Return
                    End If

                    ' Only the first chord gets the object's start cap. Inner chords get square
                    ' caps, and the last gets the end cap, so the chain joins without gaps.
                    p.SetLineCap(CType(ThisSpiral.LineStartCap, System.Drawing.Drawing2D.LineCap), Drawing2D.LineCap.Square, Drawing2D.DashCap.Flat)

                    ' The first plan point sits one fifteenth of the way along the parameter.
                    sfactor = ThisSpiral.y3 / 15

                    'reverse spiral stuff
                    CalcSpiralPoint(ThisSpiral.x2, ThisSpiral.y2, ThisSpiral.x3, ThisSpiral.y3, ThisSpiral.z3, sfactor, xo, yo)
                    ' First chord, from the stored start point to that first spiral point.
                    g.DrawLine(p, ThisSpiral.x2, yoffset - ThisSpiral.y2, xo, yoffset - yo)
                    p.SetLineCap(Drawing2D.LineCap.Square, Drawing2D.LineCap.Square, Drawing2D.DashCap.Flat)

                    ' Stops short of the final twelfth so that the closing line reaches x1, y1.
                    ' For example, y3 = 0.6 steps 0.04 up to 0.55, which gives points 0.04 to
                    ' 0.52, 13 in all.
                    For segnum = ThisSpiral.y3 / 15 To ThisSpiral.y3 - (ThisSpiral.y3 / 12) Step ThisSpiral.y3 / 15

                        CalcSpiralPoint(ThisSpiral.x2, ThisSpiral.y2, ThisSpiral.x3, ThisSpiral.y3, ThisSpiral.z3, segnum, xn, yn)
                        g.DrawLine(p, xo, yoffset - yo, xn, yoffset - yn)

                        ' do the return line if it is visible in width
                        If g.VisibleClipBounds.Width < 0.5 Then
                            g.DrawLine(p, xn, yoffset - yn, xo, yoffset - yo)
                        End If

                        xo = xn
                        yo = yn
                        'toss in a failsafe here 
                        i += 1
                        ' Caps the loop at 200 chords whatever the step size.
                        If i > 200 Then
                            Exit For
                        End If
                    Next segnum

                    ' Closing row for spiral generation

                    p.SetLineCap(Drawing2D.LineCap.Square, ThisSpiral.LineEndCap, Drawing2D.DashCap.Flat)
                    ' Closing chord from the last computed point to the stored end point, drawn
                    ' with the object's end cap.
                    g.DrawLine(p, xn, yoffset - yn, ThisSpiral.x1, yoffset - ThisSpiral.y1)
                    'do the return line if it is visible in width
                    If g.VisibleClipBounds.Width < 0.5 Then
                        g.DrawLine(p, ThisSpiral.x1, yoffset - ThisSpiral.y1, xn, yoffset - yn)

                    End If
                End If


        End Select

    End Sub

    ''' <summary>
    ''' Draws a point-type object as a marker sized from the view: crad = 4 × TheScale / w, and the
    ''' inner radius is a quarter of that. For example, TheScale 400 and w 800 give crad 2, srad 0.5
    ''' and a pen width of 1. FillStyle picks the symbol. The pen's width and dash style are left
    ''' changed for the caller.
    ''' </summary>
    Public Sub DrawPoint(ByVal TheObject As ObjectType, ByVal g As System.Drawing.Graphics, ByVal p As System.Drawing.Pen, ByVal w As Integer, ByVal yoffset As Single, ByVal TheScale As Single, ByVal AxisType As Integer)
        Dim TheAngle As Single
        If onerrflag Then On Error Resume Next 'throws out of bounds exceptions

        Dim crad As Single
        Dim srad As Single

        crad = (4 * TheScale / w) 'circle radius
        srad = crad / 4 'small radius
        p.Width = crad / 2
        p.DashStyle = Drawing2D.DashStyle.Solid

        Select Case AxisType
            ' Side views centre the marker on x1 (side left) or y1 (side right) at height z1.
            ' Styles 2 to 4 have no rotated symbol here and show as the plain double circle.
            Case 1, 2
                Select Case TheObject.FillStyle
                    Case 0, 2, 3, 4

                        Select Case AxisType
                            Case 1 'Side left view
                                ' DrawArc takes a bounding box, so the top edge is yoffset minus
                                ' (z1 plus radius) in the flipped vertical.
                                g.DrawArc(p, TheObject.x1 - srad, yoffset - (TheObject.z1 + srad), (2 * srad), (2 * srad), 0, 360)
                                g.DrawArc(p, TheObject.x1 - crad, yoffset - (TheObject.z1 + crad), (2 * crad), (2 * crad), 0, 360)

                            Case 2 'side right view
                                g.DrawArc(p, TheObject.y1 - srad, yoffset - (TheObject.z1 + srad), (2 * srad), (2 * srad), 0, 360)
                                g.DrawArc(p, TheObject.y1 - crad, yoffset - (TheObject.z1 + crad), (2 * crad), (2 * crad), 0, 360)

                        End Select

                    ' Style 1 keeps its small circle but replaces the outer circle with a square
                    ' that is never rotated.
                    Case 1
                        Select Case AxisType
                            Case 1 'Side left view
                                'draw circle with square fill not rotating on vertical axis but this symbol
                                g.DrawArc(p, TheObject.x1 - srad, yoffset - (TheObject.z1 + srad), (2 * srad), (2 * srad), 0, 360)
                                g.DrawRectangle(p, TheObject.x1 - crad, yoffset - (TheObject.z1 + crad), (2 * crad), (2 * crad))

                            Case 2 'side right view
                                'draw circle with square fill not rotating on vertical axis but this symbol
                                g.DrawArc(p, TheObject.y1 - srad, yoffset - (TheObject.z1 + srad), (2 * srad), (2 * srad), 0, 360)
                                g.DrawRectangle(p, TheObject.y1 - crad, yoffset - (TheObject.z1 + crad), (2 * crad), (2 * crad))

                        End Select
                    ' Fill styles 5 to 104 are handed to DrawTree; any other style draws nothing
                    ' in the side views.
                    Case 5 To 104 'trees
                        DrawTree(g, p, TheObject, AxisType, yoffset)
                End Select
            Case Else
                Select Case TheObject.FillStyle
                    Case 0 'circle point

                        g.DrawArc(p, TheObject.x1 - srad, yoffset - (TheObject.y1 + srad), (2 * srad), (2 * srad), 0, 360)
                        g.DrawArc(p, TheObject.x1 - crad, yoffset - (TheObject.y1 + crad), (2 * crad), (2 * crad), 0, 360)

                    Case 1 'circle point with square fill not rotating
                        g.DrawArc(p, TheObject.x1 - srad, yoffset - (TheObject.y1 + srad), (2 * srad), (2 * srad), 0, 360)
                        g.DrawRectangle(p, TheObject.x1 - crad, yoffset - (TheObject.y1 + crad), (2 * crad), (2 * crad))
                    ' Only these styles pass the object's own Rotation to DrawSymbol.
                    Case 2, 3, 4 'only these types of objects rotate i don't want square and circle rotating 
                        DrawSymbol(TheObject.FillStyle, g, p, TheObject.x1, TheObject.y1, TheObject.radius, TheObject.Rotation, 1, False, yoffset)

                    Case 5 To 104 'trees

                        DrawTree(g, p, TheObject, AxisType, yoffset)

                    ' For a station marker, the color field holds the row of a related object, and
                    ' its angle is worked out from that object's geometry.
                    Case 1000 ' a station marker 'we need to find out if there is a line to get the direction
                        Dim sm As Integer
                        sm = TheObject.color
                        If sm > 0 Then
                            ' The related object's kc selects how its direction is measured; for
                            ' other kc values the angle stays 0.
                            Select Case Drawings(CurrentDrawingIndex).ObjectArray(sm).kc

                                Case 1
                                    Dim vsline1x1 As Single
                                    Dim vsline1y1 As Single
                                    Dim vsline1z1 As Single
                                    Dim vsline1x2 As Single
                                    Dim vsline1y2 As Single
                                    Dim vsline1z2 As Single
                                    vsline1x1 = Drawings(CurrentDrawingIndex).ObjectArray(sm).x1
                                    vsline1y1 = Drawings(CurrentDrawingIndex).ObjectArray(sm).y1
                                    ' Both z values are zeroed so the angle from CalcLineData is
                                    ' measured in plan only.
                                    vsline1z1 = 0
                                    vsline1x2 = Drawings(CurrentDrawingIndex).ObjectArray(sm).x2
                                    vsline1y2 = Drawings(CurrentDrawingIndex).ObjectArray(sm).y2
                                    vsline1z2 = 0
                                    CalcLineData(vsline1x1, vsline1y1, vsline1z1, vsline1x2, vsline1y2, vsline1z2, 0, TheAngle, 0, CStr(0), 0, 0, 0, 0, 0)
                                ' For kc 2 the angle runs from the related object's x3, y3 to this
                                ' marker, then turns a quarter turn so the symbol sits across that
                                ' direction.
                                Case 2
                                    Dim vAline1x2 As Single
                                    Dim vAline1y2 As Single
                                    Dim vAline1z2 As Single
                                    Dim vAline1x1 As Single
                                    Dim vAline1y1 As Single
                                    Dim vAline1z1 As Single
                                    vAline1x2 = Drawings(CurrentDrawingIndex).ObjectArray(sm).x3
                                    vAline1y2 = Drawings(CurrentDrawingIndex).ObjectArray(sm).y3
                                    vAline1z2 = 0
                                    vAline1x1 = TheObject.x1
                                    vAline1y1 = TheObject.y1
                                    vAline1z1 = 0
                                    CalcLineData(vAline1x2, vAline1y2, vAline1z2, vAline1x1, vAline1y1, vAline1z1, 0, TheAngle, 0, CStr(0), 0, 0, 0, 0, 0)
                                    TheAngle = TheAngle + CSng(PI / 2)
                            End Select
                            ' A negative Rotation turns the marker through a half turn, both with
                            ' and without a related object.
                            If TheObject.Rotation < 0 Then TheAngle = TheAngle + PI

                        Else
                            If TheObject.Rotation < 0 Then TheAngle = TheAngle + PI
                        End If

                        ' The marker is drawn with the computed angle, not the stored Rotation.
                        DrawSymbol(TheObject.FillStyle, g, p, TheObject.x1, TheObject.y1, TheObject.radius, TheAngle, 1, False, yoffset)

                    Case Else 'Case Else perhaps do nothing

                End Select

        End Select
    End Sub

    ''' <summary>
    ''' Repaints just the region covered by one object's box. The main view is always redrawn; both
    ''' side views are redrawn only in Multiview. Each view is erased first and saves its
    ''' background.
    ''' </summary>
    Public Sub DrawObjectWindowMultiple(ByVal drawingindex As Integer, ByVal theobjectrow As Integer)
        If onerrflag Then On Error Resume Next

        Dim dbox As BoxType

        ' Fills dbox with the object's bounds in view 0 before any window is drawn.
        GetObjectBox(0, drawingindex, dbox, theobjectrow)

        DrawWindow(0, m_BufferGraphics, drawingindex, Drawings(drawingindex).DrawScreen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, dbox, True, True)

        If Talrarel.Multiview = True Then
            DrawWindow(1, sideleft_BufferGraphics, drawingindex, Drawings(drawingindex).DrawScreen, FormMain.PictureBoxSideLeft.ClientSize.Width, FormMain.PictureBoxSideLeft.ClientSize.Height, dbox, True, True)
            DrawWindow(2, sideright_BufferGraphics, drawingindex, Drawings(drawingindex).DrawScreen, FormMain.PictureBoxSideRight.ClientSize.Width, FormMain.PictureBoxSideRight.ClientSize.Height, dbox, True, True)
        End If
    End Sub


    ''' <summary>
    ''' Repaints the box w1 of the current drawing into each view's buffer. Each view gets its own
    ''' picture box size, so boxes of any aspect ratio map onto side views that differ from the main
    ''' one in size. Views 1 and 2 are drawn only when Multiview is on.
    ''' </summary>
    Public Sub DrawWindowMultiple(ByVal w1 As BoxType, ByVal EraseFirst As Boolean, ByVal SaveBackground As Boolean)
        If onerrflag Then On Error Resume Next

        'most of the time when DrawWindowMultiple is called by a function it calls from:0,0 to pic1.width, pic1.height
        ' But it does not have to call it with this aspect ratio. In addition, the other two AxisType picture boxes
        ' may be a different size than the main graphics window (Autocad interface units) so this function handles all that
        ' conversion to real number objects and for PICTURE physical resolution units

        ' 12/14/18 in the interest of making this entire line of code easier to read I've re-written it so that it explains what it is doing

        DrawWindow(0, m_BufferGraphics, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, w1, EraseFirst, SaveBackground)
        If Talrarel.Multiview = True Then
            DrawWindow(1, sideleft_BufferGraphics, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen, FormMain.PictureBoxSideLeft.ClientSize.Width, FormMain.PictureBoxSideLeft.ClientSize.Height, w1, EraseFirst, SaveBackground)
            DrawWindow(2, sideright_BufferGraphics, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen, FormMain.PictureBoxSideRight.ClientSize.Width, FormMain.PictureBoxSideRight.ClientSize.Height, w1, EraseFirst, SaveBackground)
        End If

    End Sub

End Module
