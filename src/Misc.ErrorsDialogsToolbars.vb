Option Explicit On

''' <summary>
''' Interface helpers: cursors, error messages, the progress panel, the input toolbar, pictures
''' and the edit-text toolbar.
''' </summary>
Partial Module Misc
    ''' <summary>The text object as it was when the edit-text toolbar opened, and its row.</summary>
    Private EditTextOriginal As ObjectType
    Private EditTextRow As Integer

    ''' <summary>
    ''' Sets the cursor of the drawing views from a pointer code: 0 default, 1 arrow, 2 cross, 86
    ''' fence zoom, 87 hand (pan) and 88 to 96 the dimension cursors of globals.
    ''' </summary>
    Public Sub SetMousePointer(ByVal PointerCode As Integer)
        If onerrflag Then On Error Resume Next
        Dim c As Cursor
        Select Case PointerCode
            Case 1 : c = Cursors.Arrow
            Case 2 : c = Cursors.Cross
            Case 86 : c = CRCursors.FenceCursor
            Case 87 : c = CRCursors.HandCursor
            Case AngleLengthRadiusCursor : c = CRCursors.LengthAngleCursor
            Case LengthCursor : c = CRCursors.LengthCursor
            Case LengthRadiusCursor : c = CRCursors.LengthRadiusCursor
            Case OrthoCursor : c = CRCursors.OrthoCursor
            Case RadiusCursor : c = CRCursors.RadiusCursor
            Case 93 : c = CRCursors.AngleRadiusCursor
            Case AngleCursor : c = CRCursors.AngleCursor
            Case ElevationCursor : c = CRCursors.ElevationCursor
            Case Else : c = Cursors.Default
        End Select
        FormMain.PictureBox1.Cursor = c
        FormMain.PictureBoxSideLeft.Cursor = c
        FormMain.PictureBoxSideRight.Cursor = c
    End Sub

    ''' <summary>Reports an error trapped in a procedure; ErrLine is Erl or the caller's step counter.</summary>
    Public Sub ErrorHandler(ByVal ErrObj As ErrObject, ByVal ErrLine As Integer, ByVal ProcName As String)
        MsgBox(ProcName & ":  " & ErrObj.Description & " Error Number = " & CStr(ErrObj.Number) & "  Line = " & CStr(ErrLine), MsgBoxStyle.Exclamation, "Talrarel Error")
    End Sub

    ''' <summary>Shows a message; ErrNumber 0 is a plain warning.</summary>
    Public Sub PrintError(ByVal Message As String, ByVal Title As String, ByVal ErrNumber As Integer)
        If ErrNumber <> 0 Then Message = Message & vbCr & "Error Number = " & CStr(ErrNumber)
        If Title = "" Then Title = "Talrarel"
        MsgBox(Message, MsgBoxStyle.Exclamation, Title)
    End Sub

    ''' <summary>Reports the current error (Err) of the named procedure.</summary>
    Public Sub HandleError(ByVal ProcName As String)
        MsgBox(ProcName & ":  " & Err.Description & " Error Number = " & CStr(Err.Number), MsgBoxStyle.Exclamation, "Talrarel Error")
    End Sub

    ''' <summary>
    ''' Shows the working panel (Panel4) with its caption and percent. The callers hide Panel4 when
    ''' their work is done.
    ''' </summary>
    Public Sub ProgressbarVisible(ByVal Caption As String, ByVal Percent As Integer)
        If onerrflag Then On Error Resume Next
        With FormMain
            .Label12.Text = Caption
            .Label13.Text = CStr(Percent) & "%"
            .ProgressBar1.Value = Percent
            If Not .Panel4.Visible Then
                .Panel4.Location = New Point((.ClientSize.Width - .Panel4.Width) \ 2, (.ClientSize.Height - .Panel4.Height) \ 2)
                .Panel4.Visible = True
                .Panel4.BringToFront()
            End If
            .Panel4.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Asks for up to three values in the InputToolbar. InputType: 1 one length, 2 a length and an
    ''' angle, 6 one elevation, 9 two elevations, 11 three lengths. Lengths are shown in drawing
    ''' units and come back in feet; angles as typed. endflag 0 is OK (values set), 1 Cancel.
    ''' LocateType is that of ToolBar_LoadLocate for the point x, y.
    ''' </summary>
    Public Sub InputToolBarDialog(ByVal InputType As Integer, ByVal x As Single, ByVal y As Single, _
                                  ByRef Value1 As Single, ByRef Value2 As Single, ByRef Value3 As Single, _
                                  ByVal Instruction As String, ByVal Label1Text As String, ByVal Label2Text As String, _
                                  ByVal Label3Text As String, ByVal LocateType As Integer)
        If onerrflag Then On Error Resume Next
        Dim styles() As Integer
        Select Case InputType
            Case 2 : styles = New Integer() {1, 2}
            Case 6 : styles = New Integer() {3}
            Case 9 : styles = New Integer() {3, 3}
            Case 11 : styles = New Integer() {1, 1, 3}
            Case Else : styles = New Integer() {1}
        End Select
        Dim values() As Single = {Value1, Value2, Value3}
        Dim names() As String = {Label1Text, Label2Text, Label3Text}
        Dim units As Integer = Drawings(CurrentDrawingIndex).DrawScreen.Units
        Dim shown As Single
        endflag = 1
        Using tb As New InputToolbar("Input")
            Dim boxes() As TextFtIn = {tb.TextFtIn1, tb.TextFtIn2, tb.TextFtIn3}
            Dim labels() As Label = {tb.Label1, tb.Label2, tb.Label3}
            For i As Integer = 0 To 2
                If i > UBound(styles) Then
                    boxes(i).Visible = False
                    labels(i).Visible = False
                Else
                    ' Added to the hidden form, a TextFtIn hides itself; as in Elevate it is shown again.
                    boxes(i).CloseNotVisible = False
                    boxes(i).Visible = True
                    boxes(i).Style = styles(i)
                    boxes(i).UnitsCR = units
                    boxes(i).EnterButton = False
                    boxes(i).LeaveEvent = False
                    labels(i).Text = names(i)
                    shown = values(i)
                    If styles(i) <> 2 Then ConvertToDrawingUnits(units, values(i), shown)
                    boxes(i).Text = shown.ToString
                End If
            Next i
            tb.Label4.Text = Instruction
            ToolBar_LoadLocate(tb, x, y, LocateType)
            tb.ShowDialog()
            If endflag = 0 Then
                For i As Integer = 0 To UBound(styles)
                    values(i) = CSng(boxes(i).Value)
                    If styles(i) <> 2 Then ConvertFromDrawingUnits(units, CSng(boxes(i).Value), values(i))
                Next i
                Value1 = values(0) : Value2 = values(1) : Value3 = values(2)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Saves bmp as a new picture object (kc) whose top-left corner is at pixel px, py of the main
    ''' view, one tenth of the view wide; returns its row.
    ''' </summary>
    Public Function InsertPicture(ByVal DrawingIndex As Integer, ByVal bmp As Bitmap, ByVal px As Single, ByVal py As Single, _
                                  ByVal kc As Integer, ByVal z As Single, ByVal Rotation As Single) As Integer
        If onerrflag Then On Error Resume Next
        Dim o As ObjectType
        Dim NewRow As Integer
        Dim scx As Single = Drawings(DrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width
        Dim w As Single = Drawings(DrawingIndex).DrawScreen.CRScale / 10
        o.kc = kc
        o.x1 = Drawings(DrawingIndex).DrawScreen.CornerX + px * scx
        o.y1 = Drawings(DrawingIndex).DrawScreen.CornerY + (FormMain.PictureBox1.ClientSize.Height - py) * scx
        ' As DropSaveBitmap: point 2 top right, point 3 bottom right, betapc/betapt bottom left.
        o.x2 = o.x1 + w : o.y2 = o.y1
        o.x3 = o.x2 : o.y3 = o.y1 - w * bmp.Height / bmp.Width
        o.betapc = o.x1 : o.betapt = o.y3
        o.z1 = z : o.z2 = z : o.z3 = z
        o.radius = w
        o.Rotation = Rotation
        o.bmp = bmp
        o.color = 1
        SaveObject(o, 0, NewRow, True, "Insert Picture", True, DrawingIndex)
        DrawDrawing(DrawingIndex)
        Return NewRow
    End Function

    ''' <summary>
    ''' Opens a picture file. InsertType 0 inserts it as a new picture and returns its row in
    ''' ObjectRow; 1 replaces the picture of object ObjectRow (a picture keeps its top edge and
    ''' takes the new height-to-width ratio).
    ''' </summary>
    Public Sub InsertPictureDialog(ByRef ObjectRow As Integer, ByVal InsertType As Integer)
        Dim s As String = GetPictureFileNameDialog()
        If s = "" Then Exit Sub
        Dim bmp As Bitmap
        Try
            Using fileBmp As Bitmap = CType(Image.FromFile(s), Bitmap)
                bmp = CType(fileBmp.Clone(), Bitmap)
            End Using
        Catch ex As Exception
            MsgBox("Could not open picture." & vbCr & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Open Picture")
            Exit Sub
        End Try
        If InsertType = 0 Then
            ObjectRow = InsertPicture(CurrentDrawingIndex, bmp, 0, 0, 8, 0, 0)
            Exit Sub
        End If
        With Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow)
            .bmp = bmp
            If .kc = 8 Then
                Dim k As Single = CSng(bmp.Height / bmp.Width)
                .betapc = .x1 + (.y2 - .y1) * k : .betapt = .y1 - (.x2 - .x1) * k
                .x3 = .x2 + (.y2 - .y1) * k : .y3 = .y2 - (.x2 - .x1) * k
            End If
        End With
        Drawings(CurrentDrawingIndex).SaveFlag = True
        DrawDrawing(CurrentDrawingIndex)
    End Sub

    ''' <summary>Asks for the width a picture covers, in drawing units; EndFlag 0 is OK.</summary>
    Public Sub GetPictureWidthDialog(ByVal x As Integer, ByVal y As Integer, ByVal DrawingIndex As Integer, _
                                     ByRef PictureWidth As Single, ByRef EndFlag As Integer)
        InputToolBarDialog(1, x, y, PictureWidth, 0, 0, "Enter the Picture Width below", "Width", "", "", 4)
        EndFlag = globals.endflag
    End Sub

    ''' <summary>Returns the picture file chosen, or "" when cancelled.</summary>
    Public Function GetPictureFileNameDialog() As String
        Using fdialog As New OpenFileDialog
            fdialog.Filter = "Pictures (*.png *.jpg *.gif *.bmp *.tif)|*.png;*.jpg;*.jpeg;*.gif;*.bmp;*.tif;*.tiff|(*.*)  All Files|*.*"
            If Talrarel.LastPicturesFolder <> "" Then fdialog.InitialDirectory = System.IO.Path.GetDirectoryName(Talrarel.LastPicturesFolder)
            If fdialog.ShowDialog() <> DialogResult.OK Then Return ""
            Talrarel.LastPicturesFolder = fdialog.FileName
            Return fdialog.FileName
        End Using
    End Function

    ''' <summary>
    ''' Opens the edit-text toolbar and the edit box on a text: ShowType 1 the text in ObjectRow,
    ''' 2 the new text that CommandText put in row 0.
    ''' </summary>
    Public Sub ShowEditTextToolbarGroup(ByVal ObjectRow As Integer, ByVal ShowType As Integer)
        If onerrflag Then On Error Resume Next
        If ShowType = 1 Then TextToolbarObjectChanged = 0
        DragObjectRow = ObjectRow
        DragObjectType = TEXT
        EditTextRow = ObjectRow
        EditTextOriginal = Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow)
        EditTextTbSetup(ObjectRow, 1)
        With FormMain
            .TextToolBar.Location = New Point(.EditTextTb.Left, .EditTextTb.Top - (.TextToolBar.Height + 4))
            CheckToolbarOnPicture1(.TextToolBar)
            .TextToolBar.Visible = True
            .TextToolBar.BringToFront()
            .EditTextTb.Visible = True
            .EditTextTb.BringToFront()
            .EditTextTb.Focus()
        End With
    End Sub

    ''' <summary>
    ''' SetupType 0: the toolbar's controls changed, so they go into the text in ObjectRow (font
    ''' size is written by FontSizeTbFtin itself). 1: the controls are set from the text. Either
    ''' way the edit box is laid over the text at its size in the view.
    ''' </summary>
    Public Sub EditTextTbSetup(ByVal ObjectRow As Integer, ByVal SetupType As Integer)
        If onerrflag Then On Error Resume Next
        Dim units As Integer = Drawings(CurrentDrawingIndex).DrawScreen.Units
        Dim px, py As Integer
        Dim tsize As Single
        With Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow)
            If SetupType = 0 Then
                .text = FormMain.EditTextTb.Text
                .FontBold = FormMain.FontBoldCb.Checked
                .FontItalic = FormMain.FontItalicCb.Checked
                If FormMain.FontNameCombo.SelectedIndex >= 0 Then .FontName = FormMain.FontNameCombo.Text
                If TextToolbarObjectChanged <> 2 Then TextToolbarObjectChanged = 1
            Else
                EditTextFontComboCancel = True
                If FormMain.FontNameCombo.Items.Count = 0 Then
                    For Each family As FontFamily In FontFamily.Families
                        FormMain.FontNameCombo.Items.Add(family.Name)
                    Next
                End If
                FormMain.FontNameCombo.SelectedIndex = FormMain.FontNameCombo.FindStringExact(.FontName)
                FormMain.FontBoldCb.Checked = .FontBold
                FormMain.FontItalicCb.Checked = .FontItalic
                FormMain.EditTextTb.Text = .text
                ConvertToDrawingUnits(units, .FontSize, tsize)
                FormMain.FontSizeTbFtin.CloseNotVisible = False
                FormMain.FontSizeTbFtin.Visible = True
                FormMain.FontSizeTbFtin.UnitsCR = units
                FormMain.FontSizeTbFtin.Text = tsize.ToString
                EditTextFontComboCancel = False
            End If
            ConvertDrawing2Pixels(.x1, .y1, FormMain.PictureBox1, CurrentDrawingIndex, px, py)
            tsize = .FontSize * FormMain.PictureBox1.ClientSize.Width / Drawings(CurrentDrawingIndex).DrawScreen.CRScale
            If tsize < 8 Then tsize = 8
            FormMain.EditTextTb.Font = New Font(.FontName, tsize, GetTextFontStyle(.FontBold, .FontItalic), GraphicsUnit.Pixel)
            FormMain.EditTextTb.Location = New Point(FormMain.PictureBox1.Left + px, FormMain.PictureBox1.Top + py)
            Dim textsize As Size = TextRenderer.MeasureText(.text & "W", FormMain.EditTextTb.Font)
            FormMain.EditTextTb.Size = New Size(Math.Max(100, textsize.Width + 8), textsize.Height + 8)
        End With
    End Sub

    ''' <summary>
    ''' Closes the edit-text toolbar. A changed text (1) is saved with undo, a new text (2) is saved
    ''' when not empty, and otherwise (0, e.g. Escape) the text goes back to what it was.
    ''' </summary>
    Public Sub HideEditTextToolbar()
        If onerrflag Then On Error Resume Next
        Dim NewRow As Integer
        Dim edited As ObjectType
        FormMain.EditTextTb.Visible = False
        FormMain.TextToolBar.Visible = False
        With Drawings(CurrentDrawingIndex)
            Select Case TextToolbarObjectChanged
                Case 1
                    edited = .ObjectArray(EditTextRow)
                    .ObjectArray(EditTextRow) = EditTextOriginal
                    SaveObject(edited, 1, EditTextRow, True, "Edit Text", True, CurrentDrawingIndex)
                Case 2
                    If LTrim(.ObjectArray(0).text) <> "" Then SaveObject(.ObjectArray(0), 0, NewRow, True, "Insert Text", True, CurrentDrawingIndex)
                Case Else
                    .ObjectArray(EditTextRow) = EditTextOriginal
            End Select
        End With
        TextToolbarObjectChanged = 0
        DragObjectRow = 0
        DrawDrawing(CurrentDrawingIndex)
    End Sub

    ''' <summary>Moves a floating toolbar back inside its parent's client area.</summary>
    Public Sub CheckToolbarOnScreen(ByVal theToolbar As Control)
        KeepToolbarInside(theToolbar, theToolbar.Parent.ClientRectangle)
    End Sub

    ''' <summary>Moves a toolbar of PanelTop back over the main view (PictureBox1).</summary>
    Public Sub CheckToolbarOnPicture1(ByVal theToolbar As Control)
        KeepToolbarInside(theToolbar, FormMain.PictureBox1.Bounds)
    End Sub

    Private Sub KeepToolbarInside(ByVal theToolbar As Control, ByVal area As Rectangle)
        If onerrflag Then On Error Resume Next
        ' The far edges are checked first, so a toolbar larger than the area sits at its top left.
        If theToolbar.Right > area.Right Then theToolbar.Left = area.Right - theToolbar.Width
        If theToolbar.Bottom > area.Bottom Then theToolbar.Top = area.Bottom - theToolbar.Height
        If theToolbar.Left < area.Left Then theToolbar.Left = area.Left
        If theToolbar.Top < area.Top Then theToolbar.Top = area.Top
    End Sub

    ''' <summary>
    ''' Returns the handle of the window that currently has the foreground: the form of this
    ''' program that holds the focus, else the active form, else zero. The MouseEnter handlers
    ''' compare it with their form's handle. (user32's GetForegroundWindow is not there under Mono.)
    ''' </summary>
    Public Function GetForegroundWindow() As IntPtr
        For Each f As Form In Application.OpenForms
            If f.ContainsFocus Then Return f.Handle
        Next
        If Form.ActiveForm Is Nothing Then Return IntPtr.Zero
        Return Form.ActiveForm.Handle
    End Function
End Module
