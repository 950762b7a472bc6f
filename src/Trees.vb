' Builds and draws map symbols, chiefly plan and side views of tree symbols.
' MakeObjectFromSymbolNumber turns a toolbar index into an ObjectType, storing the tree's branch
' pattern in y3, its density in z3 and its transparency in z4. DrawTree fills the crown in plan
' views and then calls DrawBranches. DrawBranches asks GetTree for a list of 3-D segments and
' draws one half of that list, depending on the view axis. Screen y is yoffset minus model y
' throughout, so model y grows upward.
Option Strict Off
Option Explicit On

Imports System.Drawing.Imaging
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Module Trees
    ''' <summary>
    ''' Treats the symbol index as column-major: c is the column and r the row within it. With, say,
    ''' 5 rows, n = 12 gives c = 2 and r = 12 - 10 = 2. Math.Floor returns Double, and Option Strict
    ''' Off lets it convert to Integer.
    ''' </summary>
    Public Sub GetRowColFromSymbolNumber(ByVal n As Integer, ByRef r As Integer, ByRef c As Integer)
        c = Math.Floor(n / Talrarel.SymbolsToolBarRows)
        r = Math.Floor(n - c * Talrarel.SymbolsToolBarRows)
    End Sub
    ''' <summary>
    ''' Starts from the cursor position, the current drawing's layer and style, and a default
    ''' radius. The index is kept in FillStyle so DrawTree can later choose the crown fill from it.
    ''' </summary>
    Public Function MakeObjectFromSymbolNumber(ByVal n As Integer) As ObjectType
        Dim Symbol As ObjectType
        Symbol.kc = 4
        Dim c, r, sc, r0 As Integer
        Symbol.FillStyle = n
        Symbol.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
        Symbol.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
        Symbol.x1 = CursorX
        Symbol.y1 = CursorY
        Symbol.z1 = CursorZ
        Symbol.radius = 0.05   'Symbol size
        Select Case Symbol.FillStyle
            Case 0
                Symbol.FontName = "Round Point"
            Case 1
                Symbol.FontName = "Square Point"
            Case 2
                Symbol.FontName = "Square Flag"
            Case 3
                Symbol.FontName = "Triangle Flag"
            Case 4
                Symbol.FontName = "Wye Flag"
            Case 5 To 104
                Symbol.FontName = "Tree"
        End Select
        Select Case n
            Case 5 To 104
                ' Note the argument order: r0 receives the toolbar row and r receives the toolbar
                ' column.
                GetRowColFromSymbolNumber(n, r0, r)
                ' Columns are split into three groups. c is the group number, y3 is the column
                ' within the group (stepped by 7) and GetTree reads it as the branch pattern, and
                ' z3 is the row plus one, used as branch density. A y3 outside 1 to 6 leaves only
                ' the trunk.
                c = Math.Floor(r / (Talrarel.SymbolsToolBarcols / 3))
                sc = r0 + 1
                Symbol.radius = Talrarel.SymbolsToolBarRadius
                Symbol.x3 = c
                Symbol.y3 = r - c * 7
                Symbol.z3 = sc
                ' Group 1 gets z4 = 7, which GetOpaqueColor turns into an alpha of 76 of 255.
                ' Other groups keep their pen's alpha.
                If c = 1 Then
                    Symbol.z4 = 7
                Else
                    Symbol.z4 = 0
                End If
        End Select
        MakeObjectFromSymbolNumber = Symbol
    End Function
    Public Sub DrawTree(ByVal g As System.Drawing.Graphics, ByVal p As Pen, ByVal tr As ObjectType, ByVal AxisType As Integer, ByVal yoffset As Single)
        ' Crowns are filled only in views 0 and 9; side views draw only branch lines. FillStyle 35
        ' to 69 gets a solid circle, 70 to 104 a radial gradient, and lower indices no fill.
        If AxisType = 0 Or AxisType = 9 Then
            Using brush As New SolidBrush(getopaquecolor(p.Color, tr.z4))
                ' When the pen already carries a highlight colour at alpha 25, the fill uses that
                ' colour as is instead of applying the z4 transparency.
                If p.Color = Drawing.Color.FromArgb(25, Drawing.Color.FromArgb(Talrarel.ObjectHighlightColor)) Then
                    brush.Color = p.Color
                ElseIf p.Color = Drawing.Color.FromArgb(25, Drawing.Color.FromArgb(Talrarel.FigureHighlightColor)) Then
                    brush.Color = p.Color
                End If
                Dim r As RectangleF
                Select Case tr.FillStyle
                    Case 35 To 69
                        ' The circle is centred on (x1, y1) with y mirrored about yoffset, so its
                        ' top edge lies at yoffset - (y1 + radius).
                        r = New RectangleF(tr.x1 - tr.radius, yoffset - (tr.y1 + tr.radius), 2 * tr.radius, 2 * tr.radius)
                        g.FillEllipse(brush, r)
                    Case 70 To 104
                        DrawEllipseGradientFill(g, tr, yoffset, p)
                End Select
            End Using
        End If
        DrawBranches(g, p, tr, AxisType, yoffset)
    End Sub
    ''' <summary>
    ''' Uses the same circle as the solid fill, but the path gradient puts the tree colour at the
    ''' centre and blends toward the brush's surround colour at the edge.
    ''' </summary>
    Private Sub DrawEllipseGradientFill(ByVal g As Graphics, ByVal tr As ObjectType, ByVal yoffset As Single, ByVal p As Pen)
        Using path As New GraphicsPath
            Dim r As New RectangleF(tr.x1 - tr.radius, yoffset - (tr.y1 + tr.radius), 2 * tr.radius, 2 * tr.radius)
            path.AddEllipse(r)
            ' Fill the ellipse.
            Using pthGrBrush As New PathGradientBrush(path)
                pthGrBrush.CenterColor = getopaquecolor(p.color, tr.z4)
                g.FillPath(pthGrBrush, path)
            End Using
        End Using
    End Sub
    ''' <summary>
    ''' Appends to the caller's list without clearing it. Each of the six patterns runs two passes
    ''' of equal length, and a trunk segment is added last. With N segments per pass the list holds
    ''' 2N + 1 entries: the first N are pass 0 and the rest are pass 1 plus the trunk, the split
    ''' DrawBranches relies on.
    ''' </summary>
    Public Sub GetTree(ByVal tr As ObjectType, ByRef tree As List(Of Line3d))
        Dim a, rl As Single
        Dim i As Integer
        Dim j As Integer
        Dim l As Single
        Dim k As Integer
        Dim vinc, r, zi, l1, l2, m As Single
        Dim l0 As Double
        Dim sl() As Integer
        Dim b As Integer
        Dim l3d As Line3d
        ' m is the angular step for patterns 3 and 4: a quarter turn divided by z3. So z3 = 3
        ' gives about 0.52 rad, and the fan gets denser as z3 grows.
        m = ((PI / 2) - 0) / tr.z3
        l2 = tr.radius * 0.9
        ' Ten factors cycled by index. In pattern 1, sl(i)/10 scales the branch length, so sl(0) =
        ' 8 gives 0.8 of l2.
        Dim zvar(9) As Integer
        zvar(0) = 8
        zvar(1) = 7
        zvar(2) = 6
        zvar(3) = 7
        zvar(4) = 5
        zvar(5) = 4
        zvar(6) = 5
        zvar(7) = 3
        zvar(8) = 2
        zvar(9) = 1

        sl = zvar

        ' With z3 of zero or less nothing is added, not even the trunk.
        If tr.z3 > 0 Then

            zi = tr.radius * 2 / 10

            Select Case tr.y3
                Case 1 'blocky
                    b = 2
                    zi = 0
                    For j = 0 To 1
                        k = 0
                        i = 0

                        ' Each angle adds two segments from the centre: one of length l at rl and
                        ' one of half that length turned 2 rad further. i starts at 1 and sticks
                        ' at 9, so late branches in pass 1 shrink to 0.1 of l2.
                        For rl = 0 To 6.2831855 Step 2.199114857512855 / tr.z3
                            k += 1
                            i += 1
                            If i >= 10 Then i = 9
                            If j = 1 Then l = (sl(i) / 10) * l2 Else l = l2
                            l3d.x1 = tr.x1
                            l3d.y1 = tr.y1
                            l3d.z1 = tr.z1 + zi * k
                            For s As Integer = 1 To b
                                l3d.x2 = l3d.x1 + (Cos(rl + (2 * (s - 1))) * (l / s))
                                l3d.y2 = l3d.y1 + (Sin(rl + (2 * (s - 1))) * (l / s))
                                l3d.z2 = l3d.z1 + (zi * 4)
                                tree.Add(l3d)
                            Next s
                        Next rl
                        ' After the flat pass, the climb per angle is set so the k steps of pass 1
                        ' span 1.5 radii.
                        zi = (tr.radius * 1.5) / k
                    Next j
                Case 2 'old style
                    zi = 0
                    For j = 0 To 1
                        k = 0

                        ' Each c step adds ten segments that shorten by l2/11 each, so the last is
                        ' 2/11 of l2. k restarts for every c and ends at 10, so zi becomes
                        ' radius/5.
                        For c As Single = 0 To tr.z3

                            k = 0
                            i = 0
                            Do
                                k = k + 1
                                l3d.x1 = tr.x1
                                l3d.y1 = tr.y1
                                l3d.z1 = tr.z1 + zi * k
                                a = (c * 108 + sl(i) * 36 / 57.8) + (2 * i)
                                rl = l2 - (i * (l2 / 11))
                                l3d.x2 = l3d.x1 + Cos(a) * rl
                                l3d.y2 = l3d.y1 + Sin(a) * rl
                                ' z2 sits one zi below z1, so branches droop in pass 1; in pass 0
                                ' zi is 0 and they stay flat.
                                l3d.z2 = (l3d.z1 - zi)
                                tree.Add(l3d)
                                i = i + 1
                            Loop Until i = 10
                        Next c
                        zi = (tr.radius * 2) / k
                    Next j
                Case 3 'new style - lines along branches
                    zi = 0
                    For j = 0 To 1
                        k = 0
                        i = 0
                        ' Each step adds a spoke from the centre to its tip, then a second segment
                        ' to the same tip from a point at half length, one step m further round,
                        ' forming a barb.
                        For rl = 0 To (PI * 2) - 0 Step m
                            k += 1
                            i += 1
                            If i > 9 Then i = 0
                            ' Pass 0 doubles the angle, so the spokes go round twice. Pass 1
                            ' shortens each spoke by half its height zi*k and offsets its angle by
                            ' 36*sl(i), with i cycling 1 to 9 and then 0.
                            If j = 0 Then
                                l = 0.9 * l2
                                a = rl * 2
                            Else
                                l = (l2 - (0.5 * zi * k))
                                a = (rl + (36 * sl(i)))
                            End If
                            l3d.x1 = tr.x1
                            l3d.y1 = tr.y1
                            l3d.z1 = tr.z1 + zi * k
                            l3d.x2 = tr.x1 + Cos(a) * l
                            l3d.y2 = tr.y1 + Sin(a) * l
                            l3d.z2 = l3d.z1
                            tree.Add(l3d)
                            l3d.x1 = tr.x1 + Cos(a + (m / 1)) * (l * 0.5)
                            l3d.y1 = tr.y1 + Sin(a + (m / 1)) * (l * 0.5)
                            l3d.z1 = l3d.z1
                            tree.Add(l3d)
                        Next rl
                        zi = (tr.radius * 1.5) / k
                    Next j
                    k = 0

                Case 4 'spirals
                    zi = 0
                    zi = 0
                    l = l2
                    For j = 0 To 1
                        k = 0
                        i = 0
                        ' Each step draws a segment from half length, half a step back, out to
                        ' full length at angle a. In pass 1 the length follows |sin rl|, so
                        ' branches vanish near 0 and pi and peak at a quarter turn.
                        For rl = 0 To (PI * 2) - 0 Step m / 1
                            k += 1
                            i += 1
                            If i > 9 Then i = 0
                            If j = 1 Then
                                l = l2 * System.Math.Abs(Sin(rl))
                                a = rl + ((36 * sl(i)) / 57.3)
                            Else
                                a = rl
                            End If
                            l3d.x1 = tr.x1 + (Cos(a - (m / 2)) * (l - (l / 2)))
                            l3d.y1 = tr.y1 + (Sin(a - (m / 2)) * (l - (l / 2)))
                            ' Segments start one radius above the base and climb by zi/2 per step;
                            ' zi is 0 in pass 0.
                            l3d.z1 = tr.z1 + tr.radius + (zi / 2 * k)
                            l3d.x2 = tr.x1 + Cos(a) * l
                            l3d.y2 = tr.y1 + Sin(a) * l
                            l3d.z2 = l3d.z1 + zi * 4
                            tree.Add(l3d)
                        Next rl
                        zi = (tr.radius * 2) / k
                    Next j
                Case 5 'pie
                    vinc = (((PI / 2) - 0) / (tr.z3 + 1))
                    ' Only this second assignment takes effect: vinc is a quarter turn over z3.
                    vinc = CSng(PI / 2) / tr.z3
                    zi = 0
                    For j = 0 To 1
                        k = 0
                        i = 0
                        ' Each step draws a zigzag from 0.3*l2 at rl out to l2 at rl + vinc/2,
                        ' then back in to 0.3*l2 at rl + vinc. The zigzag starts one radius above
                        ' the base and rises half a radius on each leg. Both passes are identical
                        ' here.
                        For rl = 0 To (PI * 2) - 0 Step vinc
                            k += 1
                            r = rl
                            l = l2 * 0.3
                            l3d.x1 = tr.x1 + (Cos(r) * (l))
                            l3d.y1 = tr.y1 + (Sin(r) * (l))
                            l3d.z1 = tr.z1 + tr.radius
                            a = rl + (vinc / 2)
                            l3d.x2 = tr.x1 + (Cos(a) * (l2))
                            l3d.y2 = tr.y1 + (Sin(a) * (l2))
                            l3d.z2 = l3d.z1 + tr.radius / 2
                            tree.Add(l3d)
                            l3d.x1 = l3d.x2
                            l3d.y1 = l3d.y2
                            l3d.z1 = l3d.z2
                            a = rl + vinc
                            l3d.x2 = tr.x1 + (Cos(a) * (l))
                            l3d.y2 = tr.y1 + (Sin(a) * (l))
                            l3d.z2 = l3d.z2 + tr.radius / 2
                            tree.Add(l3d)
                        Next rl
                        zi = (tr.radius * 2) / (6.283185307179586 / vinc)
                    Next j
                Case 6 : 'round scrolls
                    l0 = 0.5235987901687622
                    zi = 0
                    For j = 0 To 1
                        k = 0
                        i = 0
                        ' Rings shrink from the full radius by a tenth of it per ring, down to l1,
                        ' so a larger z3 gives more rings. With radius 1 and z3 = 2, l1 is about
                        ' 0.80 and the rings fall at 1.0 and 0.9.
                        l1 = (tr.radius - (tr.z3 * tr.radius / 10.1))
                        For l = tr.radius To l1 Step -tr.radius / 10
                            k += 1
                            ' Each ring is drawn as straight chords of angle l0, and each inner
                            ' ring is lifted radius/5 higher.
                            For r = 0 To (PI * 2) - 0 Step l0
                                l3d.x1 = tr.x1 + (Cos(r) * (l))
                                l3d.y1 = tr.y1 + (Sin(r) * (l))
                                l3d.z1 = tr.z1 + tr.radius + ((k * tr.radius / 5))
                                l3d.x2 = tr.x1 + (Cos(r + l0) * (l))
                                l3d.y2 = tr.y1 + (Sin(r + l0) * (l))
                                l3d.z2 = l3d.z1
                                tree.Add(l3d)
                            Next r
                        Next l
                    Next j
            End Select
            ' The trunk is a vertical segment rising 1.5 radii and is always the last entry. Side
            ' views draw it, while the plan view, where it would be a point, skips it.
            l3d.x1 = tr.x1
            l3d.y1 = tr.y1
            l3d.z1 = tr.z1
            l3d.x2 = tr.x1
            l3d.y2 = tr.y1
            l3d.z2 = tr.z1 + tr.radius * 1.5
            tree.Add(l3d)
        End If
    End Sub
    ''' <summary>
    ''' Plan views draw pass 0 using x and y. View 1 draws x against z and view 2 draws y against z,
    ''' both from pass 1 plus the trunk. Other axis values enter the second loop but draw nothing.
    ''' </summary>
    Private Sub DrawBranches(ByVal g As Graphics, ByVal p1 As Pen, ByVal tr As ObjectType, ByVal thisAxisType As Integer, ByVal yoffset As Single)
        Dim old_transform, new_transform As Matrix
        Dim dashval As Single
        Dim delt, theeta, rad As Double
        If tr.z3 > 0 Then
            Dim l3d As Line3d, tree As New List(Of Line3d)
            GetTree(tr, tree)
            dashval = tr.radius / 100
            delt = (PI / 2) / tr.z3
            rad = tr.radius * 0.9
            old_transform = New Drawing2D.Matrix
            new_transform = New Matrix
            new_transform.Dispose()
            ' Graphics.Transform returns a copy, so new_transform keeps the starting transform for
            ' the end. old_transform can then be rotated and assigned back.
            new_transform = g.Transform
            ' Rotation applies only in view 0, about the tree's centre in screen coordinates; view
            ' 9 and the side views draw unrotated.
            If tr.Rotation <> 0 And thisAxisType = 0 Then
                old_transform.Dispose()
                old_transform = g.Transform
                old_transform.RotateAt(tr.Rotation, New PointF(tr.x1, (yoffset - tr.y1)))
                g.Transform = old_transform
            End If
            Dim i, j As Integer
            ' A separate pen with p1's colour, width and dash style, so disposing it leaves p1
            ' untouched.
            Dim penDash As New Pen(p1.Color, p1.Width)
            Using penDash

                penDash.DashStyle = p1.DashStyle
                Select Case thisAxisType
                    ' For 2N + 1 entries, Floor(2N/2) - 1 = N - 1, so the plan loop ends on the
                    ' last pass-0 segment.
                    Case 0, 9
                        'full rotation
                        For i = 0 To Floor((tree.Count - 1) / 2) - 1
                            g.DrawLine(penDash, tree(i).x1, yoffset - tree(i).y1, tree(i).x2, yoffset - tree(i).y2)
                        Next i
                    ' Starts at index N, the first pass-1 segment, and runs through the trunk.
                    Case Else
                        'height variation only
                        For i = Floor((tree.Count - 1) / 2) To tree.Count - 1
                            Select Case thisAxisType
                                Case 1 'x
                                    g.DrawLine(penDash, tree(i).x1, yoffset - tree(i).z1, tree(i).x2, yoffset - tree(i).z2)
                                Case 2 'y
                                    g.DrawLine(penDash, tree(i).y1, yoffset - tree(i).z1, tree(i).y2, yoffset - tree(i).z2)
                            End Select
                        Next i
                End Select
            End Using
            ' Restores the transform saved before any rotation, then releases both matrices.
            g.Transform = new_transform
            old_transform.Dispose()
            new_transform.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Draws a fan of recursive branches from the centre, one per delt step from -pi/2 to 1.3 pi.
    ''' Each branch is depth 7 and starts at length radius/4, shrinking by 0.9 and turning 0.3 rad
    ''' per level. x1 and y1 are rounded to Integer, and y is not mirrored here.
    ''' </summary>
    Private Sub DrawTreeFractal(ByVal g As Graphics, ByVal tr As ObjectType)
        If tr.z3 <= 0 Then Exit Sub
        Dim delt As Double = (Math.PI * 2) / tr.z3
        Dim rad As Double = 0.9
        For i As Single = -(Math.PI / 2) To (Math.PI * 2) * 0.65 Step delt
            DrawBranchFractal(g, tr.x1, tr.y1, tr.radius / 4, 7, i, rad, 0.3)
        Next i
    End Sub
    ''' <summary>
    ''' Each call draws one segment and, while depth &gt; 1, two children turned by plus and minus
    ''' dtheta and scaled by thescale, so depth 7 draws 127 segments. The root (bstep 0) is drawn at
    ''' half length. For example, length 10 at rotation 0 draws 5 units, then children of length 9
    ''' at ±0.3 rad.
    ''' </summary>
    Private Sub DrawBranchFractal(ByVal gr As Graphics, ByVal X As Integer, ByVal Y As Integer, ByVal length As Double, ByVal depth As Integer, ByVal rotation As Double, ByVal thescale As Double, ByVal dtheta As Double, Optional ByVal bstep As Integer = 0)
        Dim col As System.Drawing.Color
        Dim cx As Integer, cy As Integer
        Dim scale As Double
        If bstep > 20 Then Exit Sub
        col = Color.Olive
        If bstep = 0 Then scale = 0.5 Else scale = 1
        bstep = bstep + 1
        ' End points are rounded to Integer, and the pen width is a twentieth of the length.
        cx = X + (scale * length * Math.Cos(rotation))
        cy = Y + (scale * length * Math.Sin(rotation))
        Using penDash As New Pen(col, 1)
            penDash.Width = length / 20
            penDash.EndCap = Drawing2D.LineCap.Triangle
            gr.DrawLine(penDash, X, Y, cx, cy)
        End Using
        If depth > 1 Then
            DrawBranchFractal(gr, cx, cy, length * thescale, depth - 1, rotation + dtheta, thescale, dtheta, bstep)
            DrawBranchFractal(gr, cx, cy, length * thescale, depth - 1, rotation - dtheta, thescale, dtheta, bstep)
        End If
    End Sub
    ''' <summary>
    ''' a is a transparency step: alpha = 255*(10 - a)/10, so a = 7 gives 76.5, converted to 76. An
    ''' a of 0 or less keeps c's own alpha. An a above 10 gives a negative alpha, which
    ''' Color.FromArgb rejects with an exception.
    ''' </summary>
    Private Function GetOpaqueColor(ByVal c As System.Drawing.Color, ByVal a As Integer) As System.Drawing.Color
        If a > 0 Then
            GetOpaqueColor = Drawing.Color.FromArgb(255 * (10 - a) / 10, c)
        Else
            GetOpaqueColor = c
        End If
    End Function
End Module
