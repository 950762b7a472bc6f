' Two PictureBox-based color pickers live here. ColorGrid paints a fixed palette of 48 swatches,
' laid out once in its constructor, and selects one by click. ColorPanel paints a strip of
' precomputed base colors plus opacity, red, green and blue ramps, and edits a color by clicking
' or dragging across them. Each control keeps its current choice in a public SelectedColor field
' and raises ColorChanged when the user picks. SetColorValue lets callers set the choice without
' raising the event, and every change ends in Refresh so the marker follows.
Imports System.Drawing.Drawing2D

'------------------------------------------------------------
Public Class ColorGrid
    Inherits Windows.Forms.PictureBox

    Public Event ColorChanged As EventHandler

    Public Border As Integer = 20
    Public SelectedColor As Color = Color.Black
    ''' <summary>
    ''' Maps each palette color to its swatch rectangle. Dictionary.Add throws on a duplicate key,
    ''' so each table value must appear only once.
    ''' </summary>
    Dim Colors As New Dictionary(Of Color, Rectangle)
    Dim SelectedRect As Rectangle = Rectangle.Empty

    Public Sub New()
        MyBase.New()
        Me.BackColor = Color.White

        Dim items As New List(Of Integer)

        items.AddRange({&H8080FF, &H80FFFF, &H80FF80, &H80FF00, &HFFFF80, &HFF8000, &HC080FF, &HFF80FF, &HFF, &HFFFF, &HFF80, &H40FF00, &HFFFF00, &HC08000, &HC08080, &HFF00FF,
                        &H404080, &H4080FF, &HFF00, &H808000, &H804000, &HFF8080, &H400080, &H8000FF, &H80, &H80FF, &H8000, &H408000, &HFF0000, &HA00000, &H800080, &HFF0080,
                        &H40, &H4080, &H4000, &H404000, &H800000, &H400000, &H400040, &H800040, &H0, &H8080, &H408080, &H808080, &H808040, &HC0C0C0, &H330033, &HFFFFFF})
        ' m is the x and n the y of the next cell, stepping 22 px. x runs 1, 23, … 155, which is
        ' eight cells; the next value, 177, reaches 172 and wraps to a row 22 px lower, so the 48
        ' values form six rows of eight.
        Dim m As Integer = 1
        Dim n As Integer = 1

        For Each col As Integer In items
            If m >= 172 Then
                n += 22 : m = 1
            End If

            ' FromWin32 reads each integer as a Win32 color with red in the low byte. The 15 px
            ' swatch sits 2 px into its 22 px cell, leaving 7 px gaps that hit-testing ignores.
            Colors.Add(Drawing.ColorTranslator.FromWin32(col), New Rectangle(m + 2, n + 2, 15, 15))
            m += 22
        Next
    End Sub

    ''' <summary>
    ''' The swatch layout is fixed in pixels, so a resize only forces a full repaint.
    ''' </summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)

        Invalidate()

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        MyBase.OnPaint(e)

        e.Graphics.Clear(Me.BackColor)

        For Each col As Color In Colors.Keys
            Using brush As New SolidBrush(col)
                Dim r As Rectangle = Colors(col)
                e.Graphics.FillRectangle(brush, r)
                ' The outline sits one pixel outside the fill: a swatch filling x 3 to 17 gets a
                ' frame on x 2 and 18.
                e.Graphics.DrawRectangle(Pens.Black, r.X - 1, r.Y - 1, r.Width + 1, r.Height + 1)
            End Using

            ' Colors(SelectedColor) looks up by key, so SelectedColor must hold one of the
            ' dictionary's own Color values. The frame starts 3 px out and is 20 px wide, so with
            ' the swatch at x 3 it lands on x 0 and 20, leaving a one-pixel ring clear of the
            ' outline.
            If Not SelectedColor = Nothing Then
                Dim r As Rectangle = Colors(SelectedColor)
                e.Graphics.DrawRectangle(Pens.Black, r.X - 3, r.Y - 3, 20, 20)
            End If
        Next
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)

        For Each col As Color In Colors.Keys
            Dim r As Rectangle = Colors(col)

            ' Only a point inside a swatch counts. A click in the gaps matches nothing, keeps the
            ' selection and raises no event.
            If r.Contains(e.Location) Then
                SelectedRect = Colors(col)
                SelectedColor = col
                RaiseEvent ColorChanged(Me, New EventArgs())
                ' Refresh repaints at once so the frame moves under the cursor.
                Me.Refresh()
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' Compares ARGB values rather than Color equality, so a named color finds the palette entry
    ''' with the same components. Storing the dictionary's own key keeps the key lookup in OnPaint
    ''' working. A color not in the palette changes nothing and triggers no repaint, and
    ''' ColorChanged is never raised here.
    ''' </summary>
    Public Sub SetColorValue(clr As Color)


        For Each col As Color In Colors.Keys

            If col.ToArgb = clr.ToArgb Then
                SelectedRect = Colors(col)
                SelectedColor = col
                Me.Refresh()
                Exit For
            End If
        Next


    End Sub

End Class

'------------------------------------------------------------
Public Class ColorPanel
    Inherits Windows.Forms.PictureBox

    Public Event ColorChanged As EventHandler

    Public FHeight As Single = 9
    Public Border As Integer = 5
    ''' <summary>
    ''' The vertical gap between bars, 18 px with the default FHeight of 9, which also holds each
    ''' bar's label. It is computed once, so changing FHeight later does not change it.
    ''' </summary>
    Public Border2 As Integer = 2.0F * FHeight
    Public SelectedColor As Color
    ''' <summary>
    ''' Index into ColorList of the base color marked on the top strip.
    ''' </summary>
    Public ColorValue As Integer = 0
    Public ColorList As New List(Of Color)
    Public Sub New()
        MyBase.New()

        Dim Inc As Integer
        Inc = 10

        ' Five ramps stepping by 10 build the base strip. 0 to 120 gives 13 entries, 127 down to 7
        ' gives 13, the three 0–255 ramps give 26 each, and a final pure red makes 105.
        For n As Integer = 0 To 126 Step Inc
            ColorList.Add(Color.FromArgb(255, n, 0, n))
        Next

        For n As Integer = 127 To 0 Step -Inc
            ColorList.Add(Color.FromArgb(255, n, 0, 255 - n))
        Next

        For n As Integer = 0 To 255 Step Inc
            ColorList.Add(Color.FromArgb(255, 0, n, 255 - n))
        Next

        For n As Integer = 0 To 255 Step Inc
            ColorList.Add(Color.FromArgb(255, n, 255, 0))
        Next

        For n As Integer = 255 To 0 Step -Inc
            ColorList.Add(Color.FromArgb(255, 255, n, 0))
        Next
        ColorList.Add(Color.FromArgb(255, 255, 0, 0))

    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        Invalidate()

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        ' The top strip comes from GetWheelRect. The four channel bars are copies of it moved down
        ' by its height plus Border2 each time.
        Dim WheelRect As Rectangle = GetWheelRect()

        Dim g As Graphics = e.Graphics
        g.Clear(Me.BackColor)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        Using penB As New Pen(Color.Black, 1)
            Using F As New Font("arial", FHeight, FontStyle.Regular), Fbrush As New SolidBrush(Color.Black)
                Using brush As New SolidBrush(Color.Black)
                    Dim b As Single, c As Single
                    ' b is the width of one entry: 285 px over 105 entries is about 2.71 px. Each
                    ' strip is drawn b+1 wide so fractional positions leave no seams.
                    b = (WheelRect.Width) / ColorList.Count

                    For a As Integer = 0 To ColorList.Count - 1
                        brush.Color = ColorList(a)
                        c = WheelRect.X + b * a
                        g.FillRectangle(brush, c, WheelRect.Y, b + 1, WheelRect.Height)
                    Next
                    Dim r1, r2 As Rectangle

                    r1 = WheelRect
                    r1.X += CInt(ColorValue * b)
                    r1.Width = CInt(b + 1)
                    g.DrawRectangle(Pens.White, r1)
                    r1.Inflate(1, 1)
                    g.DrawRectangle(Pens.Black, r1)
                    ' The label is drawn from the strip's bottom edge into the Border2 gap below
                    ' it.
                    g.DrawString("Base Color", F, Fbrush, WheelRect.X, WheelRect.Bottom)


                    r2 = WheelRect
                    r2.Offset(0, WheelRect.Height + Border2)

                    ' The opacity bar ramps alpha over the base color from ColorList, while its
                    ' marker shows SelectedColor.A.
                    DrawColorBar(1, e.Graphics, r2, "Opacity", ColorList(ColorValue), SelectedColor.A)

                    r2.Offset(0, r2.Height + Border2)
                    DrawColorBar(2, e.Graphics, r2, "Red", ColorList(ColorValue), SelectedColor.R)

                    r2.Offset(0, r2.Height + Border2)
                    DrawColorBar(3, e.Graphics, r2, "Green", ColorList(ColorValue), SelectedColor.G)

                    r2.Offset(0, r2.Height + Border2)
                    DrawColorBar(4, e.Graphics, r2, "Blue", ColorList(ColorValue), SelectedColor.B)

                End Using
            End Using
        End Using
        g = Nothing

    End Sub

    Private Sub DrawColorBar(thisStyle As Integer, ByVal g As Graphics, ByVal rectA As Rectangle, ByVal title As String, ByVal baseColor As Color, ByVal value As Integer)

        With g 'using basecolor opacity 0(trans) to 100 percent

            Using F As New Font("arial", FHeight, FontStyle.Regular), Fbrush As New SolidBrush(Color.Black)
                Using brush As New SolidBrush(Color.Black)
                    Dim b As Single
                    Dim c As Single
                    ' Draws 256 strips for values 0 to 255, each width/255 wide. thisStyle picks
                    ' the ramp: 1 for alpha over baseColor, 2 to 4 for pure red, green or blue.
                    b = rectA.Width / 255
                    For a As Integer = 0 To 255
                        c = rectA.X + b * a
                        Select Case thisStyle
                            Case 1 : brush.Color = Color.FromArgb(CInt(a), baseColor)
                            Case 2 : brush.Color = Color.FromArgb(255, CInt(a), 0, 0)
                            Case 3 : brush.Color = Color.FromArgb(255, 0, CInt(a), 0)
                            Case 4 : brush.Color = Color.FromArgb(255, 0, 0, CInt(a))
                        End Select
                        .FillRectangle(brush, c, rectA.Y, b, rectA.Height)
                    Next
                    Dim r1 As Rectangle

                    r1 = rectA
                    ' value*b places the marker with the same scale MouseSet uses to turn x back
                    ' into a value.
                    r1.X += CInt(value * b)
                    r1.Width = CInt(b + 1)
                    .DrawRectangle(Pens.White, r1)
                    r1.Inflate(1, 1)
                    .DrawRectangle(Pens.Black, r1)
                    .DrawString(title & " " & value.ToString, F, Fbrush, rectA.X, rectA.Bottom)
                End Using
            End Using
        End With
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)

        MouseSet(e)

    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)

        MouseSet(e)

    End Sub

    Private Sub MouseSet(ByVal e As MouseEventArgs)

        ' Only the left button acts. OnMouseMove also lands here, so dragging with the button held
        ' keeps updating.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim r As Rectangle = GetWheelRect

            Dim Yorg As Integer = r.Y - e.Y
            If Yorg < 0 Then Yorg = 0

            Dim b As Single = (r.Width) / ColorList.Count

            Dim ty As Single = e.X - r.X
            Dim tx As Double = r.Width / 255

            ' Maps x across the strip width to 0–255: with width 255, a point 100 px in gives 100.
            ' The clamps pin drags past either end.
            Dim val As Integer = Math.Floor(ty / tx - 0)
            If val > 255 Then val = 255
            If val < 0 Then val = 0

            ' e.Y picks a band of strip height plus Border2, starting 5 px below the top strip.
            ' With height 40 and bottom 45, the bands are y<50 base, <108 opacity, <166 red, <224
            ' green and <282 blue. Lower points change nothing, but the event is still raised.
            Select Case e.Y
                Case Is < r.Bottom + 5
                    ' Floor of x / b. With b = 2, a point 7 px in gives 3.5,
                    ' so index 3.
                    Dim idx As Double = Math.Floor(ty / b)
                    If idx < 0 Then idx = 0
                    If idx > ColorList.Count - 1 Then idx = ColorList.Count - 1
                    ColorValue = CInt(idx)
                    ' Picking a base color replaces SelectedColor outright, resetting alpha to 255
                    ' and dropping channel edits.
                    SelectedColor = ColorList(ColorValue)
                Case Is < r.Bottom + 5 + r.Height + Border2
                    ' FromArgb(alpha, color) keeps the RGB and swaps only alpha.
                    SelectedColor = Color.FromArgb(val, SelectedColor)
                Case Is < r.Bottom + 5 + 2 * (r.Height + Border2)
                    SelectedColor = Color.FromArgb(CInt(SelectedColor.A), val, CInt(SelectedColor.G), CInt(SelectedColor.B))
                Case Is < r.Bottom + 5 + 3 * (r.Height + Border2)
                    SelectedColor = Color.FromArgb(CInt(SelectedColor.A), CInt(SelectedColor.R), val, CInt(SelectedColor.B))
                Case Is < r.Bottom + 5 + 4 * (r.Height + Border2)
                    SelectedColor = Color.FromArgb(CInt(SelectedColor.A), CInt(SelectedColor.R), CInt(SelectedColor.G), val)
            End Select


            ' Raised on every left-button call, including each move during a drag, even when the
            ' value is unchanged.
            RaiseEvent ColorChanged(Me, New EventArgs())    'Explicitly raise the event
            Me.Refresh()

        End If

    End Sub

    ''' <summary>
    ''' Recomputed from the current size on every call, so painting and hit-testing agree after a
    ''' resize. Height splits what is left after two borders and five Border2 gaps into five equal
    ''' bars: a 300 px control gives (300 - 100) / 5 = 40.
    ''' </summary>
    Private Function GetWheelRect() As Rectangle

        Dim r As Rectangle = New Rectangle(Border, Border, Me.Width - (3 * Border), (Me.Height - ((2 * Border) + (5 * (Border2)))) / 5)

        Return r
    End Function

    ''' <summary>
    ''' SelectedColor takes clr exactly. The marker moves to the first ColorList entry whose R, G
    ''' and B each differ from clr by less than 5, ignoring alpha: (252,255,3) matches (250,255,0).
    ''' With no match the marker stays at index 0, and no event is raised.
    ''' </summary>
    Public Sub SetColorValue(clr As Color)

        ColorValue = 0
        SelectedColor = clr

        Dim c As Color
        Dim m As Integer = 5

        Dim x As Integer = CInt(clr.R)
        Dim y As Integer = CInt(clr.G)
        Dim z As Integer = CInt(clr.B)

        For n As Integer = 0 To ColorList.Count - 1

            c = ColorList(n)

            If x > c.R - m AndAlso x < c.R + m Then
                If y > c.G - m AndAlso y < c.G + m Then
                    If z > c.B - m AndAlso z < c.B + m Then

                        ColorValue = n
                        Exit For

                    End If
                End If
            End If

        Next
        Me.Refresh()
    End Sub
End Class
