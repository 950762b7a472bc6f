' Lets the user adjust one picture object of the current drawing for brightness, gamma,
' per-channel colour offset and opacity, with a live preview, and then save the result back into
' the drawing. On load the object's bitmap is cloned and flattened to a fully opaque source. The
' reset routine then sets the slider ranges and defaults and draws the first preview. Every slider
' move or checkbox change calls DrawCopy, which renders the source through a ColorMatrix into a
' new bitmap. That bitmap becomes both the working copy and the preview, and the OK button stores
' the working copy in the object and saves it.
Imports System.Drawing.Imaging
Imports Gartaria.globals


Public Class EditPicture
    ''' <summary>
    ''' Object row captured once at load, so saving writes to the object that was opened.
    ''' </summary>
    Dim PictureObjectRow As Integer
    ''' <summary>
    ''' Opaque source that every render starts from, so repeated slider moves never compound their
    ''' effects.
    ''' </summary>
    Dim TheOriginal As Bitmap
    ''' <summary>
    ''' Output of the latest render, and the bitmap that Button1 saves.
    ''' </summary>
    Dim TheCopy As Bitmap

    Private Sub EditPicture_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If onerrflag Then On Error Resume Next
        Me.DoubleBuffered = True
        Draw.InitilizeDialogForm(Me)

        PictureBox1.BackgroundImageLayout = ImageLayout.Zoom
        PictureObjectRow = HighlightObject
        ' Works on a clone so the stored bitmap is untouched until the user saves.
        TheCopy = CType(Drawings(CurrentDrawingIndex).ObjectArray(PictureObjectRow).bmp.Clone, Bitmap)
        Dim a As Integer
        a = TheCopy.GetPixel(0, 0).A  'Bkgnd color
        TheOriginal = ResetAlphaChannel(TheCopy)
        Alpha_VScrollBar.Maximum = 100
        ' Maps pixel alpha 0..255 onto the inverted 0..100 opacity bar; for example, a = 128 gives
        ' 100 - 50.2, which is stored as 50.
        Alpha_VScrollBar.Value = 100 - ((100 * a) / 255)
        ' Called directly with dummy arguments to set the slider ranges and produce the first
        ' preview.
        Button4_Click(0, Nothing)
    End Sub

    ''' <summary>
    ''' Round-trips through 24bpp RGB to discard alpha, then returns a 32bpp ARGB clone in which
    ''' every pixel has alpha 255.
    ''' </summary>
    Private Function ResetAlphaChannel(ByVal Bmp As Bitmap) As Bitmap
        '(because it mucks up rotated pictures on white background)
        Dim dummy As Bitmap = Nothing
        Try
            dummy = Bmp.Clone(Bmp.GetBounds(GraphicsUnit.Pixel), PixelFormat.Format24bppRgb)
            Return dummy.Clone(Bmp.GetBounds(GraphicsUnit.Pixel), PixelFormat.Format32bppArgb)
        Finally
            ' Only the intermediate is disposed; the returned bitmap is a separate clone.
            dummy.Dispose()
        End Try
    End Function

    Private Sub EditPicture_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If onerrflag Then On Error Resume Next
        Draw.DrawGradientFill(e.Graphics)
        With e.Graphics
            Using gSB As New SolidBrush(SystemColors.ControlText), gFnt As New Font("Arial", 10, FontStyle.Bold)
                .DrawString(Bright_VScrollBar.Value.ToString, gFnt, gSB, Bright_VScrollBar.Left, Bright_VScrollBar.Bottom)
                .DrawString(Gamma_VScrollBar.Value.ToString, gFnt, gSB, Gamma_VScrollBar.Left, Gamma_VScrollBar.Bottom)
                .DrawString(Red_VScrollBar.Value, gFnt, gSB, Red_VScrollBar.Left, Red_VScrollBar.Bottom)
                .DrawString(Green_VScrollBar.Value, gFnt, gSB, Green_VScrollBar.Left, Green_VScrollBar.Bottom)
                .DrawString(Blue_VScrollBar.Value, gFnt, gSB, Blue_VScrollBar.Left, Blue_VScrollBar.Bottom)
                ' Opacity is shown as 100 minus the bar value, so a bar value of 0 reads as 100.
                .DrawString(100 - Alpha_VScrollBar.Value, gFnt, gSB, Alpha_VScrollBar.Left, Alpha_VScrollBar.Bottom)
                .DrawString("Br", gFnt, gSB, Bright_VScrollBar.Left, Bright_VScrollBar.Top - 18)
                .DrawString("Gm", gFnt, gSB, Gamma_VScrollBar.Left, Gamma_VScrollBar.Top - 18)
                .DrawString("Op", gFnt, gSB, Alpha_VScrollBar.Left, Alpha_VScrollBar.Top - 18)
                .DrawString("R", gFnt, gSB, Red_VScrollBar.Left, Red_VScrollBar.Top - 18)
                .DrawString("G", gFnt, gSB, Green_VScrollBar.Left, Green_VScrollBar.Top - 18)
                .DrawString("B", gFnt, gSB, Blue_VScrollBar.Left, Blue_VScrollBar.Top - 18)
            End Using
        End With
    End Sub

    Private Sub DrawCopy()
        If onerrflag Then On Error Resume Next
        If TheCopy Is Nothing Then Exit Sub
        Using bmpDummy As New Bitmap(TheCopy.Width, TheCopy.Height)
            Using g As Graphics = Graphics.FromImage(bmpDummy)
                Dim DestRect As New Rectangle(0, 0, TheCopy.Width, TheCopy.Height)
                ' When unchecked, the source is drawn with no attributes, so the copy is simply
                ' the opaque source.
                If CheckBox1.Checked Then
                    ' Offsets from -255..255 become -1..1 in the matrix's translation row, which
                    ' adds them to each channel; for example, red 128 adds about 0.502.
                    Dim r As Single = Red_VScrollBar.Value / 255
                    Dim gg As Single = Green_VScrollBar.Value / 255
                    Dim b As Single = Blue_VScrollBar.Value / 255
                    ' Bar value 0 gives an alpha scale of 1 (opaque), and 100 gives 0 (fully
                    ' transparent).
                    Dim a As Single = 1 - (Alpha_VScrollBar.Value / 100)
                    ' The default of 50 gives a scale of 1; 100 doubles each channel, and 1 gives
                    ' 0.02.
                    Dim bright As Single = Bright_VScrollBar.Value / 50
                    Dim colormatrix As New ColorMatrix(New Single()() _
                        {New Single() {bright, 0, 0, 0, 0},
                         New Single() {0, bright, 0, 0, 0},
                         New Single() {0, 0, bright, 0, 0},
                         New Single() {0, 0, 0, a, 0},
                         New Single() {r, gg, b, 0, 1}})
                    Dim imgattr As New ImageAttributes
                    imgattr.SetColorMatrix(colormatrix)

                    ' The default of 100 gives gamma 1.0; the 1..255 range covers 0.01..2.55.
                    Dim gamma As Single = Gamma_VScrollBar.Value / 100
                    imgattr.SetGamma(gamma)

                    g.DrawImage(TheOriginal, DestRect, 0, 0, TheOriginal.Width, TheOriginal.Height, GraphicsUnit.Pixel, imgattr)
                Else
                    g.DrawImage(TheOriginal, DestRect, 0, 0, TheOriginal.Width, TheOriginal.Height, GraphicsUnit.Pixel)
                End If
                ' Clones are taken because bmpDummy is disposed when its Using block ends; the
                ' preview gets its own clone, separate from TheCopy.
                TheCopy = CType(bmpDummy.Clone, Bitmap)
                PictureBox1.BackgroundImage = CType(bmpDummy.Clone, Bitmap)
            End Using
        End Using
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If onerrflag Then On Error Resume Next
        Dim Obj As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(PictureObjectRow)
        Obj.bmp = CType(TheCopy.Clone, Bitmap)
        SaveObject(Obj, 1, PictureObjectRow, True, "Picture Editor", True, CurrentDrawingIndex)
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If onerrflag Then On Error Resume Next
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If onerrflag Then On Error Resume Next
    End Sub

    ''' <summary>
    ''' One handler serves all six bars and also repaints the form, so the value labels update.
    ''' </summary>
    Private Sub VScrollBar1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Alpha_VScrollBar.Scroll, Red_VScrollBar.Scroll, Green_VScrollBar.Scroll, Blue_VScrollBar.Scroll, Bright_VScrollBar.Scroll, Gamma_VScrollBar.Scroll
        If onerrflag Then On Error Resume Next
        DrawCopy()
        Me.PictureBox1.Invalidate()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Each bar's range is set before its value so that the value lies within the range.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If onerrflag Then On Error Resume Next

        ' These defaults make DrawCopy's brightness scale and gamma both 1.0, with zero offsets
        ' and full opacity.
        Bright_VScrollBar.Minimum = 1 : Bright_VScrollBar.Maximum = 255 : Bright_VScrollBar.Value = 50
        Gamma_VScrollBar.Minimum = 1 : Gamma_VScrollBar.Maximum = 255 : Gamma_VScrollBar.Value = 100
        Red_VScrollBar.Minimum = -255 : Red_VScrollBar.Maximum = 255 : Red_VScrollBar.Value = 0
        Green_VScrollBar.Minimum = -255 : Green_VScrollBar.Maximum = 255 : Green_VScrollBar.Value = 0
        Blue_VScrollBar.Minimum = -255 : Blue_VScrollBar.Maximum = 255 : Blue_VScrollBar.Value = 0
        Alpha_VScrollBar.Minimum = 0 : Alpha_VScrollBar.Maximum = 100 : Alpha_VScrollBar.Value = 0
        DrawCopy()
        Me.PictureBox1.Invalidate()
        Me.Invalidate()
    End Sub

    Private Sub EditPicture_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If onerrflag Then On Error Resume Next
        ' Enforces a 400x300 minimum, then fits the picture box 20px left of Button1 and 20px
        ' above the sliders.
        If Me.Width < 400 Then Me.Width = 400
        If Me.Height < 300 Then Me.Height = 300
        PictureBox1.Width = Button1.Left - (PictureBox1.Left + 20)
        PictureBox1.Height = Bright_VScrollBar.Top - 20 - PictureBox1.Top
    End Sub

    ''' <summary>
    ''' Only the picture box is repainted, because toggling changes no slider values.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If onerrflag Then On Error Resume Next
        DrawCopy()
        Me.PictureBox1.Invalidate()
    End Sub

End Class
