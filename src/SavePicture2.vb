' A modal dialog that turns either the 3D window or a selected area of the main drawing into an
' image, then copies it to the clipboard or saves it to a file. On load it builds a preview
' according to SavePictureDialogType. Type 1 captures Form3d1 from the screen into FormBmp, and
' any other type cuts the selected area out of m_BufferBitmap. Button1 then produces the output
' from the same source: it crops FormBmp again, or re-renders the drawing at the requested width
' through DrawWindow. Before closing, Button1 writes the chosen options back into the public
' fields.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Drawing.Imaging

Public Class SavePicture2
    ''' <summary>
    ''' Pixel width of the selected drawing area, measured at load. It is the default output width
    ''' when the size box is not checked.
    ''' </summary>
    Private selectedwidth As Integer
    ''' <summary>
    ''' Screen capture of Form3d1 taken once at load. Button1 crops it later, so the saved image
    ''' shows what the window looked like when the dialog opened.
    ''' </summary>
    Private FormBmp As Bitmap
    Private gform As Graphics
    ''' <summary>
    ''' Written by Button1 just before closing, so the caller can read back the last choices;
    ''' closing through Button2 leaves them as they were.
    ''' </summary>
    Public SaveType As Integer, SetSize As Boolean, SaveSize As Single
    Private MousedownLocation As Point
    Private FormMousedownLocation As Point
    ''' <summary>
    ''' Shared by the toolbar mouse helpers below; MouseUp sets it back to 0.
    ''' </summary>
    Private MousedownState As Integer = 0

    ''' <summary>
    ''' A SaveType of 1 selects RadioButton1, which Button1 treats as the clipboard; any other value
    ''' selects RadioButton2, which Button1 treats as a file. With Option Strict Off, the Single
    ''' SaveSize is converted to text for the box.
    ''' </summary>
    Public Sub New(ByRef SaveType As Integer, ByRef SetSize As Boolean, ByRef SaveSize As Single)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Select Case SaveType
            Case 1
                RadioButton1.Checked = True
            Case Else
                RadioButton2.Checked = True
        End Select
        CheckBox1.Checked = SetSize
        TextBox1.Text = SaveSize
    End Sub

    ''' <summary>
    ''' When onerrflag is set, any failing statement here is skipped and the rest of the load still
    ''' runs.
    ''' </summary>
    Private Sub SavePicture(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim x As Integer, y As Integer, height As Integer, width As Integer
        Dim S3SourceRect As System.Drawing.Rectangle
        Dim S3TargetRect As System.Drawing.Rectangle

        ' -----------------------------------------------------------------
        If onerrflag Then On Error Resume Next
        '  Load form
        ' ------------------------------------------------------
        Call ToolBar_LoadLocate(Me, 0, 0, 0)
        Me.Icon = FormMain.Icon
        ' ------------------------------------------------------

        FormBmp = New Bitmap(Form3d1.Width, Form3d1.Height)
        gform = Graphics.FromImage(FormBmp)
        Select Case SavePictureDialogType
            Case 1
                ' Copies the window's screen pixels at its outer bounds, so title bar and borders
                ' are included; the offsets below cut them away again.
                gform.CopyFromScreen(Form3d1.Left, Form3d1.Top, 0, 0, FormBmp.Size)

                CheckBox1.Visible = False
                TextBox1.Visible = False


                ' Create a bitmap to preview
                Using PreviewBmp As New Bitmap(PictureBox1.Width, PictureBox1.Height)
                    Using graph As Graphics = Graphics.FromImage(PreviewBmp)
                        '  Define an area to be displayed
                        x = CInt((Form3d1.Width - Form3d1.ClientSize.Width) / 2)
                        height = Form3d1.Height - (Form3d1.ClientSize.Height + x)
                        If Form3d1.Panel3.Visible Then
                            y = Form3d1.Panel3.Height
                        Else
                            y = 0
                        End If
                        y = height + Form3d1.Panel2.Height + y
                        ' Under the same numbers the read area's height is 600 - (40 + 71) = 489.
                        ' This rectangle is passed as DrawImage's source, so it is the part of
                        ' FormBmp being read.
                        S3TargetRect = New System.Drawing.Rectangle(x, y, Form3d1.ClientSize.Width, Form3d1.ClientSize.Height - (Form3d1.Panel2.Height + y))
                        Dim heightwidth As Single = PreviewBmp.Height / PreviewBmp.Width
                        width = PreviewBmp.Width
                        ' Both branches end at the preview's own size up to rounding. For a 200 x
                        ' 150 preview, the ratio is 0.75, width stays 200 and height becomes 150.
                        If heightwidth > 1 Then
                            height = PreviewBmp.Height
                            width = height / heightwidth
                        Else
                            height = width * heightwidth
                        End If
                        '  Define the source you'd like to load into that area.
                        S3SourceRect = New System.Drawing.Rectangle(0, 0, width, height)
                        '  Draw the source area into that target area.
                        graph.DrawImage(FormBmp, S3SourceRect, S3TargetRect, GraphicsUnit.Pixel)
                        '  Show it.
                        PictureBox1.Image = PreviewBmp.Clone

                        If CheckBox1.Checked = False Then TextBox1.Text = width

                    End Using
                End Using

            Case Else
                CheckBox1.Visible = True
                TextBox1.Visible = True
                Dim g As Graphics = FormMain.PictureBox1.CreateGraphics
                ' Converts the first corner of the zoom selection to pixels, giving x and, in
                ' height, its vertical pixel. The next call converts the cursor corner into y and
                ' width, so these names hold coordinates, not sizes, until the lines below.
                ConvertDrawingScaleToPixels(g, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, zoomx1, zoomy1, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, x, height)
                ConvertDrawingScaleToPixels(g, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CursorX, CursorY, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, y, width)
                ' When x exceeds y or height exceeds width, the pair goes through TOMSWAP and is
                ' written back. The Math.Abs calls below make the size positive whichever order
                ' the pair ends in.
                If x > y Then
                    Dim a, b As Single
                    a = x : b = y
                    TOMSWAP(a, b)
                    y = b : x = a
                End If
                If height > width Then
                    Dim a, b As Single
                    a = height : b = width
                    TOMSWAP(a, b)
                    width = b : height = a
                End If
                selectedwidth = Math.Abs(y - x)
                Dim cgpheight As Integer = Math.Abs(width - height)

                ' Create a bitmap to preview

                Dim PreviewBmp As Bitmap
                PreviewBmp = New Bitmap(selectedwidth, cgpheight)
                Dim gout As Graphics
                gout = Graphics.FromImage(PreviewBmp)
                ' Cuts the selection out of m_BufferBitmap at its on-screen pixel size; for
                ' example, x 100 and y 350 give a preview 250 pixels wide.
                S3SourceRect = New System.Drawing.Rectangle(x, height, selectedwidth, cgpheight)
                gout.DrawImage(m_BufferBitmap, 0, 0, S3SourceRect, GraphicsUnit.Pixel)
                PictureBox1.Image = PreviewBmp
                If CheckBox1.Checked = False Then TextBox1.Text = selectedwidth
                g.Dispose()
                gout.Dispose()
        End Select
    End Sub

    ''' <summary>
    ''' Any exception inside the Try shows "Error Creating Bitmap" and still falls through to
    ''' storing the options and closing. Only the invalid-width messages keep the dialog open.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Dim x As Integer, y As Integer, q As Integer, r As Integer, p As Integer, height As Integer, width As Integer
        Dim S1SourceRect As System.Drawing.Rectangle
        Dim S3TargetRect As System.Drawing.Rectangle
        Try
            Select Case SavePictureDialogType
                Case 1
                    ' The crop below uses FormBmp from load, not a new capture.
                    Me.Hide()
                    Form3d1.Refresh()

                    '  Define an area to be displayed
                    If Form3d1.Panel3.Visible Then
                        y = Form3d1.Panel3.Height
                    Else
                        y = 0
                    End If
                    ' Same border and title offsets as the preview, but the height only removes
                    ' Panel2 and the optional Panel3. With client height 600, Panel2 at 40 and
                    ' Panel3 hidden, the saved image is 560 pixels tall.
                    r = (Form3d1.Width - Form3d1.ClientSize.Width) / 2
                    q = Form3d1.Height - (Form3d1.ClientSize.Height + r)
                    p = q + Form3d1.Panel2.Height + y
                    x = r
                    width = Form3d1.ClientSize.Width
                    height = Form3d1.ClientSize.Height - (Form3d1.Panel2.Height + y)
                    S3TargetRect = New System.Drawing.Rectangle(x, p, width, height)
                    S1SourceRect = New System.Drawing.Rectangle(0, 0, width, height)

                    ' Create the bitmap
                    Using NewBmp As New Bitmap(width, height), Graph As Graphics = Graphics.FromImage(NewBmp)
                        Graph.DrawImage(FormBmp, S1SourceRect, S3TargetRect, GraphicsUnit.Pixel)
                        If RadioButton1.Checked Then
                            ' A clone goes to the clipboard because NewBmp is disposed at End
                            ' Using.
                            Clipboard.SetDataObject(NewBmp.Clone)
                        Else
                            ' Create the save file dialog and set the initial directory
                            Dim fsedialog As New SaveFileDialog()
                            With fsedialog
                                .FileName = "Un-titled"
                                .DefaultExt = "*.gif"
                                .Filter = "(*.PNG)  Bitmap Image|*.png|" & "(*.JPG)  JPeg Image|*.jpg|" & "(*.GIF)  Gif Image|*.gif|" & "(*.BMP)  Bitmap Image|*.bmp|" & "(*.TIFF)  Bitmap Image|*.tif|" & "(*.*)  All Files|*.*"
                                ' LastPicturesFolder holds the last full file name, so only its
                                ' folder part is used to open the dialog.
                                If Talrarel.LastPicturesFolder <> "" Then .InitialDirectory = Path.GetDirectoryName(Talrarel.LastPicturesFolder)
                                .AddExtension = True
                                If .ShowDialog() = DialogResult.OK Then
                                    Talrarel.LastPicturesFolder = .FileName
                                    ' Save the file
                                    Try
                                        ' FilterIndex is 1-based; Case Else covers index 1 and the
                                        ' "All Files" entry 6, and both save as PNG.
                                        Select Case .FilterIndex
                                            Case 2 : NewBmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
                                            Case 3 : NewBmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Gif)
                                            Case 4 : NewBmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                                            Case 5 : NewBmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Tiff)
                                            Case Else : NewBmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Png)
                                        End Select
                                    Catch ex As Exception
                                        MsgBox("Could not Save picture." & Chr(13) & ex.Message, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "Save Picture")
                                    End Try
                                End If
                            End With
                        End If
                    End Using
                Case Else
                    If CheckBox1.Checked Then
                        If IsNumeric(TextBox1.Text) Then
                            width = CInt(TextBox1.Text)
                            ' Widths outside 10 to 8000 pixels, or text that is not numeric, end
                            ' the click with the dialog still open.
                            If width > 8000 Or width < 10 Then
                                MsgBox("Please Enter a Width from 10 to 8000 pixels.")
                                Exit Sub
                            End If
                        Else
                            MsgBox("Please enter a valid Width")
                            Exit Sub
                        End If
                    Else
                        width = selectedwidth
                    End If
                    ' Both corners are passed to TOMSWAP when the first is larger, in the shared
                    ' drawing variables themselves.
                    If zoomx1 > CursorX Then TOMSWAP(zoomx1, CursorX)
                    If zoomy1 > CursorY Then TOMSWAP(zoomy1, CursorY)

                    ' The height follows the selection's aspect ratio in drawing units. A
                    ' selection 100 wide and 50 tall at width 400 gives 400 / (100 / 50) = 200
                    ' pixels.
                    height = Math.Abs(CInt(width / ((CursorX - zoomx1) / (CursorY - zoomy1))))

                    Dim bufferarea As BoxType
                    bufferarea.x1 = zoomx1
                    bufferarea.y1 = zoomy1
                    bufferarea.x2 = CursorX
                    bufferarea.y2 = CursorY
                    bufferarea.z1 = 0
                    bufferarea.z2 = 0
                    '  define the storage area
                    Dim drawscreen As DrawScreenType = Drawings(CurrentDrawingIndex).DrawScreen
                    drawscreen.CornerX = bufferarea.x1
                    drawscreen.CornerY = bufferarea.y1
                    drawscreen.CRScale = bufferarea.x2 - bufferarea.x1

                    Dim myBitmap As Bitmap
                    Dim NewGraph As Graphics
                    myBitmap = New Bitmap(width, height)
                    NewGraph = Graphics.FromImage(myBitmap)
                    ' The bitmap is cleared to the drawing's background colour before drawing, so
                    ' areas the drawing does not cover keep that colour.
                    NewGraph.Clear(Color.FromArgb(Talrarel.BackgroundColor))
                    If RadioButton1.Checked Then
                        DrawWindow(0, NewGraph, CurrentDrawingIndex, drawscreen, width, height, bufferarea, False, False)
                        ' myBitmap goes to the clipboard as is; it is not disposed here.
                        Clipboard.SetDataObject(myBitmap)
                    Else
                        Dim Savedialog As New SaveFileDialog()
                        With Savedialog
                            .FileName = "Un-titled"
                            .DefaultExt = "*.GIF"
                            .Filter = "(*.png)  Bitmap Image|*.png|" & "(*.jpg)  JPeg Image|*.jpg|" & "(*.gif)  Gif Image|*.gif|" & "(*.bmp)  Bitmap Image|*.bmp|" & "(*.tif)  Bitmap Image|*.tif|" & "(*.wmf)  Metafile Image|*.wmf|" & "*.emf (Enhanced Metafile)|*.emf|" & "(*.*)  All Files|*.*"
                            If Talrarel.LastPicturesFolder <> "" Then .InitialDirectory = Path.GetDirectoryName(Talrarel.LastPicturesFolder)
                            .AddExtension = True
                            If .ShowDialog() = DialogResult.OK Then
                                Talrarel.LastPicturesFolder = .FileName
                                ' Save the file
                                Try
                                    ' For the metafile choices the drawing goes into the metafile,
                                    ' and the bitmap is left blank.
                                    If .FilterIndex = 6 Or .FilterIndex = 7 Then

                                        ' in this case have to dcx the high resolution printer as the bitmap constructor does not duplicate the picture width or set goodresolution
                                        ' the bitmap resolution is created from the screen or by setting directly
                                        Dim hdc As IntPtr = NewGraph.GetHdc()

                                        Dim dr As Rectangle = New Rectangle(0, 0, width, height)

                                        ' The metafile is created at the chosen path with a frame
                                        ' of width by height pixels. Disposing bitmapMetafile
                                        ' below finishes the file, so the context is released only
                                        ' after that.
                                        Dim bitmapMetafile As Metafile = New Metafile(Savedialog.FileName, hdc, dr, MetafileFrameUnit.Pixel)
                                        Dim m_MetaFileGraph As Graphics = Graphics.FromImage(bitmapMetafile)
                                        m_MetaFileGraph.Clear(Color.FromArgb(Talrarel.BackgroundColor))
                                        DrawWindow(0, m_MetaFileGraph, CurrentDrawingIndex, drawscreen, width, height, bufferarea, False, False)
                                        m_MetaFileGraph.Dispose()
                                        bitmapMetafile.Dispose()
                                        NewGraph.ReleaseHdc(hdc)
                                        'hdc nb did not dispose the graph!

                                    Else
                                        DrawWindow(0, NewGraph, CurrentDrawingIndex, drawscreen, width, height, bufferarea, False, False)

                                        ' Same index mapping as the other dialog, but here the
                                        ' "All Files" entry is index 8 and falls to PNG with index
                                        ' 1.
                                        Select Case .FilterIndex
                                            Case 2 : myBitmap.Save(.FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
                                            Case 3 : myBitmap.Save(.FileName, System.Drawing.Imaging.ImageFormat.Gif)
                                            Case 4 : myBitmap.Save(.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                                            Case 5 : myBitmap.Save(.FileName, System.Drawing.Imaging.ImageFormat.Tiff)
                                            Case Else : myBitmap.Save(.FileName, System.Drawing.Imaging.ImageFormat.Png)
                                        End Select

                                    End If
                                Catch ex As Exception
                                    MsgBox("Could not Save picture." & Chr(13) & ex.Message, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "Save Picture")
                                End Try
                            End If
                        End With
                    End If
            End Select
        Catch ex As Exception
            MsgBox("Error Creating Bitmap:" & Chr(13) & Chr(13) & ex.Message, MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, "Save Picture")
        End Try
        ' These run after success, cancel or a caught error alike.
        If RadioButton1.Checked Then SaveType = 1 Else SaveType = 2
        SetSize = CheckBox1.Checked
        ' Under Option Strict Off, the box text is converted here, outside the Try.
        SaveSize = CInt(TextBox1.Text)

        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button2.Click
        ' Closes without touching SaveType, SetSize or SaveSize.
        If onerrflag Then On Error Resume Next
        Me.Close()
    End Sub


    ''' <summary>
    ''' The box is editable only while the check is on. Unchecking puts the measured selection width
    ''' back into it, so Button1 and the box agree.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox1.CheckedChanged
        If onerrflag Then On Error Resume Next
        If CheckBox1.Checked = True Then
            TextBox1.Enabled = True
        Else
            TextBox1.Enabled = False
            TextBox1.Text = selectedwidth
        End If
    End Sub


    Private Sub Button3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button3.Click
        ' Opens help on the topic numbered 1156.
        ShowTalrarelHelp(1156)
    End Sub

    Private Sub thisTool_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' The form draws its own title strip through ToolBar_Paint with the caption "Save
        ' Picture".
        Call ToolBar_Paint(Me, e.Graphics, "Save Picture")
    End Sub

    Private Sub thisTool_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' The state and both locations go to ToolBar_MouseDown and ToolBar_MouseMove alike. This
        ' lets a press and the following moves act together to move the form.
        Call ToolBar_MouseDown(Me, e, MousedownState, MousedownLocation, FormMousedownLocation)
    End Sub

    Private Sub thisTool_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Call ToolBar_MouseMove(Me, e, MousedownState, MousedownLocation, FormMousedownLocation)
    End Sub

    Private Sub thisTool_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        ' Setting the state to 0 ends the press, so later moves are handled as if no button were
        ' down.
        MousedownState = 0
    End Sub
End Class
