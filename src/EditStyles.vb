' Lets the user edit the current drawing's line styles in a dialog. Each style row of
' Drawings(CurrentDrawingIndex).StyleArray is edited in place by control handlers, and
' UpdateStyleDisplay pushes the selected row back into the controls. A set of cancel flags keeps
' those two directions from re-triggering each other. The list shows rows in DisplayIndex order
' and can be reordered by drag and drop. On OK, the rows are compared with a snapshot taken at
' load, objects whose style geometry changed have their bounds recomputed, and the drawing is
' redrawn.
Option Strict Off
Option Explicit On
Public Class EditStyles
    ''' <summary>
    ''' Snapshot of the style rows taken in StylesEdit_Load. Button1_Click compares it row by row
    ''' against the live array, and DeleteStyle shifts it so its rows keep matching the live array's
    ''' rows.
    ''' </summary>
    Dim TempStyles(0) As globals.StyleType

    ''' <summary>
    ''' True while UpdateStyleDisplay is writing into the controls. The control handlers check it
    ''' and return early, so the values shown are not written back into the style being displayed.
    ''' </summary>
    Dim displaycancel As Boolean
    ''' <summary>
    ''' These per-control flags are set by a control's own handler around its call to
    ''' UpdateStyleDisplay. They make that call skip rewriting the control the user is still typing
    ''' in or clicking.
    ''' </summary>
    Dim textftinHeightcancel As Boolean
    Dim text2cancel As Boolean
    Dim textftinWidthcancel As Boolean
    Dim textftinOffsetcancel As Boolean
    ''' <summary>
    ''' Stays False until the load routine has built every control. Until then the display update,
    ''' paint and radio handlers do nothing, even though filling the list and combos raises their
    ''' events.
    ''' </summary>
    Dim StyleEditStarted As Boolean

    Dim radiobutton10cancel As Boolean
    Dim radiobutton20cancel As Boolean
    Dim combo1cancel As Boolean
    Dim combo2cancel As Boolean
    ''' <summary>
    ''' When True, a change of list selection does not refresh the display.
    ''' </summary>
    Dim cancellistupdate As Boolean
    ''' <summary>
    ''' Holds the list index under the mouse when the button went down, or -1 when no press is
    ''' pending or a drag has already started. It is also -1 when the press was on no item.
    ''' </summary>
    Dim listbox1mousedownflag As Integer
    ''' <summary>
    ''' Target list position for a drop. It is updated on every DragOver and falls back to the last
    ''' item when the pointer is below the items.
    ''' </summary>
    Dim indexOfItemUnderMouseToDrop As Integer

    ''' <summary>
    ''' Set to -1 while a solid-type radio handler is writing the style row, and back to 0
    ''' afterwards. NumericUpDown1_ValueChanged ignores changes while any of these is nonzero.
    ''' </summary>
    Dim RadioButton1cancel As Integer
    Dim RadioButton2cancel As Integer
    Dim RadioButton3cancel As Integer

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "window resize, close, etc"

    ''' <summary>
    ''' Builds the dialog for the current drawing. It snapshots the style rows, fills the list and
    ''' combos, and configures the three feet-inch boxes. Finally it selects the starting style,
    ''' which raises SelectedIndexChanged and so the first UpdateStyleDisplay.
    ''' </summary>
    Private Sub StylesEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Error handling that resumes past a failing statement is enabled only when
        ' globals.onerrflag is set. The two constants are local labels. Every handler below
        ' follows the same pattern.
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Form_Load"
            Const title As String = "Style Dialog"
        End If

        Cursor.Current = Cursors.WaitCursor
        Call InitilizeDialogForm(Me)

        PictureBox1.BackColor = System.Drawing.Color.FromArgb(Talrarel.BackgroundColor) 'set picturebox(1) backcolor

        ListBox1.AllowDrop = True
        'reset the style array
        ReDim TempStyles(UBound(Drawings(CurrentDrawingIndex).StyleArray))
        Dim i As Integer
        For i = 0 To UBound(TempStyles)
            Dim ts As globals.StyleType
            ts = Drawings(CurrentDrawingIndex).StyleArray(i)
            TempStyles(i) = ts
        Next i

        ' The list entries are style names in DisplayIndex order, not in row order.
        Call FillList1()

        ComboBox1.Items.Clear()
        'combo ComboBox1
        'linetype
        ComboBox1.Items.Add("Continuous")
        ComboBox1.Items.Add("Dash")
        ComboBox1.Items.Add("Dot")
        ComboBox1.Items.Add("Dash-Dot")
        ComboBox1.Items.Add("Dash-Dot-Dot")

        ComboBox2.Items.Clear()
        'combo ComboBox2
        'linetype
        ComboBox2.Items.Add("Single")
        ComboBox2.Items.Add("Double")
        ComboBox2.Items.Add("Triple")
        ComboBox2.Items.Add("Track Single")
        ComboBox2.Items.Add("Track Double")
        ComboBox2.Items.Add("Sloped")
        ComboBox2.Items.Add("Shadowed")
        ComboBox2.Items.Add("Phantom")

        ComboBox4.Items.Clear()
        'combo ComboBox4
        ComboBox4.Items.Add("Z (1/220)")
        ComboBox4.Items.Add("N (1/160)")
        ComboBox4.Items.Add("HO(1/87.1)")
        ComboBox4.Items.Add("S (1/64)")
        ComboBox4.Items.Add("O (1/48)")
        ComboBox4.Items.Add("#1(1/32)")
        ComboBox4.Items.Add("LGB(1/22.5)")
        ComboBox4.Items.Add("G (1/24)")

        ' GroupBox4 and Frame13 share a position. UpdateStyleDisplay shows GroupBox4 only for fill
        ' type 4 and Frame13 only for types 5 and 6, so at most one of them is visible.
        GroupBox4.Location = Frame13.Location

        'ComboBox3 draws fill colors
        For i = 0 To 51
            ComboBox3.Items.Add(i)
        Next i


        'tooltips
        Dim tool As New System.Windows.Forms.ToolTip
        tool.AutoPopDelay = 5000
        tool.InitialDelay = 1000
        tool.ReshowDelay = 500
        ' Force the ToolTip text to be displayed whether or not the form is active.
        tool.ShowAlways = True
        tool.SetToolTip(ListBox1, "Drag items in the List to re-order")

        Label6.Text = GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
        ' Each feet-inch box gets a Tag of 1, 2 or 3. TextFtIn_Leave reads the Tag of its sender
        ' to know whether height, offset or width was edited. The height box starts hidden and is
        ' only shown for solid type 1.
        TextFtInHeight.Style = 1
        TextFtInHeight.CloseNotVisible = False
        TextFtInHeight.LeaveEvent = False
        TextFtInHeight.EnterButton = True 'global setting
        TextFtInHeight.Visible = False
        TextFtInHeight.UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
        TextFtInHeight.Tag = 1
        TextFtInOffset.Style = 1
        TextFtInOffset.CloseNotVisible = False
        TextFtInOffset.LeaveEvent = False
        TextFtInOffset.EnterButton = True 'global setting

        TextFtInOffset.Visible = True
        TextFtInOffset.UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
        TextFtInOffset.Tag = 2
        TextFtInWidth.Style = 1
        TextFtInWidth.CloseNotVisible = False
        TextFtInWidth.LeaveEvent = False
        TextFtInWidth.EnterButton = True 'global setting
        TextFtInWidth.Visible = True
        TextFtInWidth.UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units
        TextFtInWidth.Tag = 3

        ' Set only after every control is built, so the selection change below is the first one
        ' that refreshes the display.
        StyleEditStarted = True     'don't allow style display update until complete

        ' Starts on the style selected in the main form's style list, or on the first list
        ' position when nothing is selected there.
        If FormMain.StylesList.SelectedIndex = -1 Then 'set starting style displayed
            ListBox1.SelectedIndex = 0
        Else
            ListBox1.SelectedIndex = FormMain.StylesList.SelectedIndex
        End If

    End Sub
    ''' <summary>
    ''' Copies the style at the selected list position into every control and shows or hides the
    ''' panels that belong to its fill type. The caller's cancel flag stops the control that
    ''' triggered the update from being rewritten.
    ''' </summary>
    Public Sub UpdateStyleDisplay()
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.UpdateStyleDisplay"
            Const title As String = "Style DialogUpdate"
        End If

        ' Returns without touching any control until loading has finished.
        If Not StyleEditStarted Then Exit Sub   'don't allow style display update until complete

        'disable events until finished
        displaycancel = True

        Dim x As Single = 0
        Dim styleNo As Integer
        ' The list position is mapped to a style row first, because list order follows
        ' DisplayIndex and differs from row order once styles have been dragged.
        styleNo = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        If Not textftinOffsetcancel Then
            ' Offset is stored in style units and converted into the drawing's display units for
            ' the box. TextFtIn_Leave converts it back the other way.
            Dim offset As Single = Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset
            ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, offset, offset)
            TextFtInOffset.Text = StrgNum6(offset)
        End If

        If Not text2cancel Then         'avoid recursive events
            Text2.Text = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName
        End If

        Dim linetype As Integer
        linetype = CInt(Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle)
        Dim fillstyle As Integer
        fillstyle = Drawings(CurrentDrawingIndex).StyleArray(styleNo).FillStyle
        Dim filltype As Integer
        filltype = Drawings(CurrentDrawingIndex).StyleArray(styleNo).FillType

        If Not combo1cancel Then
            ComboBox1.SelectedIndex = CInt(Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle)
            ' StyleSolidType 1 selects RadioButton2 with a height input, 2 selects RadioButton3
            ' with a pixel spinner, and any other value selects RadioButton1. Only type 2 shows
            ' NumericUpDown1.
            Select Case Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleSolidType
                Case 1
                    RadioButton2.Checked = True
                    Label1.Text = GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
                    NumericUpDown1.Visible = False
                Case 2
                    RadioButton3.Checked = True
                    Label1.Text = "Pixels"
                    NumericUpDown1.Visible = True
                Case Else
                    RadioButton1.Checked = True
                    Label1.Text = GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
                    NumericUpDown1.Visible = False
            End Select
        End If

        ' These hint texts give the same limits that TextFtIn_Leave enforces. Width and height
        ' range from 0.00001 for a continuous line, or 0.0006 otherwise, up to 100 style units.
        ' Pixel widths range from 1 to 99.
        Select Case Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleSolidType
            Case 1
                If ComboBox1.SelectedIndex = 0 Then
                    Label8.Text = "Min 0.00001  Max 100"
                Else
                    Label8.Text = "Min 0.0006  Max 100"
                End If
            Case 2
                Label8.Text = "Min 1  Max 99"
            Case Else
                If ComboBox1.SelectedIndex = 0 Then
                    Label8.Text = "Min 0.00001  Max 100"
                Else
                    Label8.Text = "Min 0.0006  Max 100"
                End If
        End Select

        ' This block is skipped while either the width or the height box is being edited, so
        ' neither box is overwritten mid-entry.
        If Not textftinWidthcancel And Not textftinHeightcancel Then
            Select Case Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleSolidType
                Case 1
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                    Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth, x)
                    Dim y As Single
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                    Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight, y)
                    TextFtInHeight.Text = StrgNum6(y)
                Case 2
                    ' In pixel mode the stored width is a pixel count. CInt rounds to even, so a
                    ' stored 2.5 shows as 2 and a stored 0.4 becomes 0, which is then raised to 1
                    ' so the spinner always gets at least 1.
                    x = CInt(Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth)
                    If x < 1 Then x = 1
                    NumericUpDown1.Value = CDec(x)
                Case Else
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                    Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth, x)
            End Select
            ' In pixel mode x holds the pixel count; otherwise it holds the converted width. The
            ' width box receives x in either case.
            TextFtInWidth.Text = StrgNum6(x)
        End If

        If Not combo2cancel Then
            ComboBox2.SelectedIndex = filltype
        End If

        If (filltype = 4) Then
            GroupBox4.Visible = True
        Else
            GroupBox4.Visible = False
        End If

        ' Types 1 to 4 show the edge-offset group together with the fill colour button and swatch.
        ' Types 5 and 6 show Frame13 instead. Every other type, including 0, hides the offset
        ' group.
        Select Case filltype
            Case 1 To 4 'if single,double,triple,trackside,trackdouble

                GroupBox1.Visible = True
                Label3.Text = "Object Centerline to Edge"
                Frame12.Visible = True
                Button4.Visible = True
                PictureBox3.Visible = True
                Frame13.Visible = False
            Case 5 To 6 'slant and shadow

                GroupBox1.Visible = True
                Label3.Text = "Object Centerline to Edge"
                Frame12.Visible = False
                Frame13.Visible = True
                ' Types 5 and 6 keep their side choice in FillStyle. A value of 0 selects
                ' RadioButton31; any other value, such as the -1 written by
                ' RadioButton30_CheckedChanged, selects RadioButton30.
                If fillstyle = 0 Then
                    RadioButton31.Checked = True
                Else
                    RadioButton30.Checked = True
                End If
            Case Else
                GroupBox1.Visible = False
                Frame12.Visible = True
                Button4.Visible = False
                PictureBox3.Visible = False
                Frame13.Visible = False
        End Select

        'index -1 is transparent
        'fill styles 2-11 are named "tint" 1% to 50%
        'styles 12+ are named "shade" 99% to 50%
        If fillstyle = 0 And filltype = 0 Then
            ComboBox3.SelectedIndex = 1
        Else
            ComboBox3.SelectedIndex = fillstyle
        End If

        ' The list, the sample line and the fill swatch are repainted so that they show the row
        ' just loaded.
        ListBox1.Refresh()
        PictureBox1.Refresh()
        PictureBox3.Refresh()

        displaycancel = False       'enable events

    End Sub

#End Region

    ''' <summary>
    ''' OK. For each row in the load snapshot, a change in width, solid type, offset or fill type
    ''' makes every object using that row have its bounds recalculated into bx1 to bz2. Then the
    ''' selected style becomes the drawing's current style, the drawing is redrawn and marked for
    ''' saving, and the 3D view is flagged.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        'ok button
        'checks tempstyle array to see what changed
        'if a change is then it finds any objects that use that style and updates their coordinates
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Button1_Click"
            Const title As String = "Style Dialog OK"
        End If
        Dim i As Integer
        ' Rows are matched by row number, which is why DeleteStyle shifts TempStyles in step with
        ' the live array.
        For i = 0 To UBound(TempStyles)
            If TempStyles(i).StyleWidth = Drawings(CurrentDrawingIndex).StyleArray(i).StyleWidth And _
             TempStyles(i).StyleSolidType = Drawings(CurrentDrawingIndex).StyleArray(i).StyleSolidType And _
             TempStyles(i).Offset = Drawings(CurrentDrawingIndex).StyleArray(i).Offset And _
             TempStyles(i).FillType = Drawings(CurrentDrawingIndex).StyleArray(i).FillType Then 'no change do nothing
            Else
                Dim j As Integer
                ' Only objects from index 10 upward are checked for the changed style.
                For j = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
                    If Drawings(CurrentDrawingIndex).ObjectArray(j).Style = i Then
                        GetMaxObjectSize(FormMain.PictureBox1, CurrentDrawingIndex, j, Drawings(CurrentDrawingIndex).ObjectArray(j).bx1, _
                        Drawings(CurrentDrawingIndex).ObjectArray(j).by1, Drawings(CurrentDrawingIndex).ObjectArray(j).bz1, _
                        Drawings(CurrentDrawingIndex).ObjectArray(j).bx2, _
                        Drawings(CurrentDrawingIndex).ObjectArray(j).by2, Drawings(CurrentDrawingIndex).ObjectArray(j).bz2)
                    End If
                Next j
            End If
        Next i

        ' The drawing's current style becomes the row shown at the selected list position, not the
        ' list index itself.
        Drawings(CurrentDrawingIndex).DrawScreen.Style = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        DrawDrawing(CurrentDrawingIndex) 'redraws boundry
        SetupLayersStyles(CurrentDrawingIndex)

        ' After redrawing and resetting layers and styles, the 3D copy of the drawing's settings
        ' is refreshed and View3dChanged is flagged for this drawing.
        Copy3dSettings(CurrentDrawingIndex, CurrentDrawingIndex3D)
        Drawings(CurrentDrawingIndex).SaveFlag = True

        Talrarel.View3dChanged(CurrentDrawingIndex) = True

        ' endflag is 0 after OK and 1 after Cancel.
        endflag = 0
        Me.Close()
    End Sub

#Region "Button2 Button3"

    ''' <summary>
    ''' Cancel only sets endflag and closes. It does not copy TempStyles back into the style array.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        'cancel button
        endflag = 1
        Me.Close()
    End Sub


    ''' <summary>
    ''' Asks GetColor for a fill colour, starting from the style's current one. The result is stored
    ''' only when it is below 1, and the display is then refreshed so PictureBox3 repaints.
    ''' </summary>
    Private Sub Button4_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Button4_Click"
            Const title As String = "Style Dialog Fill Color"
        End If
        If displaycancel Then Exit Sub

        Dim color As Integer
        Dim styleNo As Integer
        styleNo = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)
        color = GetColor(Drawings(CurrentDrawingIndex).StyleArray(styleNo).FillColor)
        If color < 1 Then
            Drawings(CurrentDrawingIndex).StyleArray(styleNo).FillColor = color   'fillcolor=-1 is transparent
        End If
        UpdateStyleDisplay()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Button5_Click"
            Const title As String = "Style Dialog Add Style"
        End If

        ' The new row goes one past the current upper bound, so with rows 0 to 4 the new row is 5.
        Dim ns As Long = UBound(Drawings(CurrentDrawingIndex).StyleArray) + 1  'number of new style row

        ReDim Preserve Drawings(CurrentDrawingIndex).StyleArray(ns)
        With Drawings(CurrentDrawingIndex).StyleArray(ns)
            ' Str puts a leading space before a positive number, so row 5 is named "Style 5".
            .StyleName = "Style" & Str(ns)  'veryshort name for display in pop-up list
            .FillColor = 0
            .FillStyle = 0
            .FillType = 0
            .LineStyle = 0
            .StyleWidth = 0.1
            .StyleHeight = 0.1
            .Offset = 0
            ' A DisplayIndex equal to the row number puts the new style at the end of the list,
            ' which matches the item added below.
            .DisplayIndex = ns
        End With
        ListBox1.Items.Add(Drawings(CurrentDrawingIndex).StyleArray(ns).StyleName)
        ' Clearing the selection first makes setting it to ns always raise SelectedIndexChanged.
        ' Otherwise that event would not fire if ns were already selected.
        ListBox1.SelectedIndex = -1
        ListBox1.SelectedIndex = ns

    End Sub

    ''' <summary>
    ''' Deletes the selected style after confirmation. Objects that used it move to the drawing
    ''' style chosen inside DeleteStyle. The current style then becomes the row at list position 0,
    ''' which is selected, and the drawing is redrawn.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Button6_Click"
            Const title As String = "Style Dialog Delete Style"
        End If

        Dim ynstyle As Integer
        Dim styleNo As Integer
        styleNo = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        ynstyle = MsgBox("Delete Style: " & Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName & _
        "?" & vbCr & vbCr & "Objects with the deleted style will be changed to the current drawing style.", _
        MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, "Delete Style")

        If ynstyle = MsgBoxResult.Ok Then
            DeleteStyle(styleNo)
            Drawings(CurrentDrawingIndex).DrawScreen.Style = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, 0)
            ListBox1.ClearSelected()
            ListBox1.SelectedIndex = 0
            DrawDrawing(CurrentDrawingIndex)
        End If

    End Sub

    ''' <summary>
    ''' Combines two styles chosen with Ctrl-click. The list's SelectedIndex gives the style that is
    ''' kept, and the first other selected position gives the style whose objects are moved into it.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim ynstyle As Integer
        Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        Dim newstyle As Integer = -1
        ' The loop stops at the first selected position that differs from SelectedIndex. Any
        ' further selections are ignored.
        For i As Integer = 0 To ListBox1.Items.Count - 1
            If i <> ListBox1.SelectedIndex Then
                If ListBox1.GetSelected(i) Then
                    newstyle = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, i)
                    Exit For
                End If
            End If
        Next
        If newstyle < 0 Then 'did not find a second style
            ynstyle = MsgBox("Please Select Two Styles to Combine." & vbCr & vbCr & _
            "Use Ctl+LMB Click to Select Two Styles in the List", MsgBoxStyle.ApplicationModal + MsgBoxStyle.OkOnly, "Move Style")
            Exit Sub
        End If

        Dim oldstylename As String = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName
        Dim newstylename As String = Drawings(CurrentDrawingIndex).StyleArray(newstyle).StyleName
        ynstyle = MsgBox("Move Style: " & newstylename & _
        vbCr & vbCr & "Into Style: " & oldstylename & _
        "?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.Critical, "Move Style")

        ' A return value of 1 is the OK result. Any other result leaves the styles unchanged.
        If ynstyle <> 1 Then Exit Sub 'ok

        ' Every object from index 1 upward is examined, skipping those whose kc is 0 or less, or
        ' 6. An object using the moved style is given the kept style. The moved style's row stays
        ' in the array.
        For j As Integer = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If (Drawings(CurrentDrawingIndex).ObjectArray(j).kc > 0 And Drawings(CurrentDrawingIndex).ObjectArray(j).kc <> 6) Then

                If Drawings(CurrentDrawingIndex).ObjectArray(j).Style = newstyle Then 'the old style
                    Drawings(CurrentDrawingIndex).ObjectArray(j).Style = CShort(styleNo)
                End If
            End If
        Next

        Drawings(CurrentDrawingIndex).DrawScreen.Style = styleNo
        Dim styleindex As Integer
        styleindex = Drawings(CurrentDrawingIndex).StyleArray(styleNo).DisplayIndex
        ' The kept style is reselected by its DisplayIndex. If that index is beyond the list
        ' count, the first list position and its row are used instead.
        If Drawings(CurrentDrawingIndex).StyleArray(styleNo).DisplayIndex > ListBox1.Items.Count Then
            Drawings(CurrentDrawingIndex).DrawScreen.Style = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, 0)
            styleindex = 0
        End If
        ListBox1.ClearSelected()
        ListBox1.SelectedIndex = styleindex
        DrawDrawing(CurrentDrawingIndex)
    End Sub

    ''' <summary>
    ''' Paints a diagonal sample line in the selected style. It builds a temporary line object and
    ''' draws it with the same pen setup and object drawing routine as the main view.
    ''' </summary>
    Private Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        'fixed relative drawing in pb using drawaline using pb and gdi
        'this sub draws the line for the style exaple in the style dialog
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StyleEdit.PictureBox1.Paint"
            Const title As String = "Style Dialog PbPaint"
        End If

        ' Paint events can arrive before loading has finished. They are ignored until then.
        If Not StyleEditStarted Then Exit Sub 'avoid problem at startup


        Dim oldpen As Pen
        Dim Line As New ObjectType
        Dim scale As Single

        Dim styleNo As Integer
        styleNo = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        Dim ScreenX As Integer  'for screen functions
        Dim ScreenY As Integer
        With PictureBox1
            ScreenX = .ClientSize.Width 'size of us in pixels
            ScreenY = .ClientSize.Height
        End With

        ' Scales the main view's CRScale by the ratio of preview width to main view width. For
        ' example, CRScale 60, a 100 pixel preview and a 600 pixel main view give a scale of 10.
        scale = CSng(Drawings(CurrentDrawingIndex).DrawScreen.CRScale * (ScreenX / FormMain.PictureBox1.ClientSize.Width)) 'scale is correct
        With Line
            ' The line runs from one sixth to five sixths of the scale on both axes. With a scale
            ' of 10 it goes from 1.667 to 8.333, leaving a margin on every side.
            .x1 = scale / 6
            .y1 = .x1
            .x2 = scale - scale / 6
            .y2 = 5 * scale / 6
            .kc = 1
            .Style = CShort(styleNo)
            .layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
        End With
        SetScale(e.Graphics, ScreenX, 0, 0, scale) 'set scale to draw
        oldpen = New Pen(Color.Black)
        Call SetPenColorStyle(0, e.Graphics, oldpen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen.Layer, styleNo)
        ' Keeps the pen at least 1.8 pixels wide in drawing units. With scale 10 and a 100 pixel
        ' preview the minimum is 0.18, so very thin styles stay visible.
        If oldpen.Width < (1.8 * scale / ScreenX) Then oldpen.Width = CSng(1.8 * scale / ScreenX)
        DrawObject(2, 0, CurrentDrawingIndex, Line, e.Graphics, oldpen, ScreenX, ScreenY, scale, 0, 0, False)
        ' The pen is created for each paint, so it is disposed here once the line is drawn.
        oldpen.Dispose() 'delete object to avoid memory leak

    End Sub

#End Region

#Region "text2, comboboxes"

    ''' <summary>
    ''' Writes the trimmed name straight into the selected style row. text2cancel keeps
    ''' UpdateStyleDisplay from rewriting Text2 while the user is typing in it.
    ''' </summary>
    Private Sub Text2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text2.TextChanged
        'update drawingstyle array with current text
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.text2_changed"
            Const title As String = "Style Dialog text2_changed"
        End If

        If Not StyleEditStarted Then Exit Sub 'avoid problem

        If displaycancel Then Exit Sub

        Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = RTrim(LTrim(Text2.Text))
        text2cancel = True      'avoid recursive calls to this event
        UpdateStyleDisplay()
        text2cancel = False


    End Sub


    ''' <summary>
    ''' Stores the combo index as FillType and refreshes the panels. combo2cancel stops the refresh
    ''' from setting this combo again.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        'solid,3hole,alternate,trackside,trackdouble,shadow,slant
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Combo2_click"
            Const title As String = "Style Dialog Combo2_click"
        End If

        If displaycancel Then Exit Sub

        combo2cancel = True
        Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        Drawings(CurrentDrawingIndex).StyleArray(styleNo).FillType = CShort(ComboBox2.SelectedIndex)

        UpdateStyleDisplay()
        combo2cancel = False


    End Sub

#End Region

#Region "picturebox1paint fh-listbox1.draw"

    ''' <summary>
    ''' Shows the style's fill colour in the swatch. A FillColor of 0 is drawn in the application
    ''' background colour.
    ''' </summary>
    Private Sub PictureBox3_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox3.Paint
        'this sub fills the picturebox 3 color from the combobox(3)
        Dim i As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)
        If Drawings(CurrentDrawingIndex).StyleArray(i).FillColor = 0 Then '=0 is default
            PictureBox3.BackColor = System.Drawing.Color.FromArgb(Talrarel.BackgroundColor)
        Else
            PictureBox3.BackColor = System.Drawing.Color.FromArgb(Drawings(CurrentDrawingIndex).StyleArray(i).FillColor)
        End If
    End Sub


    ''' <summary>
    ''' The combo index is stored as FillStyle. UpdateStyleDisplay maps it back to the same index,
    ''' apart from the case where both fill values are 0.
    ''' </summary>
    Private Sub ComboBox3_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox3.SelectedIndexChanged
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Combo3_click"
            Const title As String = "Style Dialog Combo3_click"
        End If

        If displaycancel Then Exit Sub

        Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)
        Drawings(CurrentDrawingIndex).StyleArray(styleNo).FillStyle = CShort(ComboBox3.SelectedIndex)

        UpdateStyleDisplay()

    End Sub
    ''' <summary>
    ''' Owner-draws each entry as its pattern. Index 0 is the background colour and index 1 is solid
    ''' black. Index 2 and above become HatchBrush styles offset by 2, so entry 26 draws hatch style
    ''' 24.
    ''' </summary>
    Private Sub ComboBox3_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ComboBox3.DrawItem
        'draw the combo3 fill patterns
        '0 background, 1 black solid
        '2-51 hatch

        Select Case e.Index
            'definitions from drawfillmatrix

            Case -1 'none
                ' Index -1 means there is no item to draw, as for an empty selection box.
                Exit Sub
            Case 0 'background color
                Dim b1 As New SolidBrush(System.Drawing.Color.FromArgb(Talrarel.BackgroundColor))
                e.Graphics.FillRectangle(b1, e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)
                b1.Dispose()
            Case 1  'black=99% solid fill
                Dim b1 As New SolidBrush(Color.Black)
                e.Graphics.FillRectangle(b1, e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)
                b1.Dispose()
            Case Else 'drawhatch used by combo3
                'hatchstyle 24 is largegrid
                Dim b1 As New Drawing2D.HatchBrush(e.Index - 2, System.Drawing.Color.Black, System.Drawing.Color.White)
                e.Graphics.FillRectangle(b1, e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height - 2)
                b1.Dispose()
        End Select
    End Sub


    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.ListBox.SelectedIndexChanged"
            Const title As String = "Style Dialog ListBoxselect"
        End If

        ' Whenever the selection moves, the controls are reloaded from the newly selected style.
        If cancellistupdate Then Exit Sub
        UpdateStyleDisplay()
        ListBox1.Refresh()
    End Sub

    ''' <summary>
    ''' Each entry is painted by DrawStylesList for its list position. The scroll width is then set
    ''' from the measured text of the last entry plus 50 pixels of slack.
    ''' </summary>
    Private Sub ListBox1_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles ListBox1.DrawItem
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.ListBox1.DrawItem"
            Const title As String = "Style Dialog ListBox1 Draw"
        End If

        If e.Index = -1 Then Exit Sub

        Call DrawStylesList(CurrentDrawingIndex, Drawings(CurrentDrawingIndex).StyleArray, ListBox1, _
        e.Index, e.Font, e.Graphics, e.Bounds.X, e.Bounds.Y)

        Dim size As New SizeF
        ' The measurement is repeated on every item paint and always uses the last entry's text,
        ' not the text of the entry being drawn.
        size = e.Graphics.MeasureString(ListBox1.Items(ListBox1.Items.Count - 1).ToString, ListBox1.Font)
        Dim newwidth As Integer = CInt(size.Width)
        ListBox1.HorizontalExtent = newwidth + 50

    End Sub

#End Region

#Region "listbox drag and drop"

    ''' <summary>
    ''' Remembers which entry was pressed. A drag only starts once MouseMove finds the pointer over
    ''' a different entry.
    ''' </summary>
    Private Sub ListBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDown
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.ListBox1.MouseDown(startdrag)"
            Const title As String = "Style Dialog ListBox1 MouseDown"
        End If

        listbox1mousedownflag = ListBox1.IndexFromPoint(e.X, e.Y)

    End Sub

    ''' <summary>
    ''' Starts a drag after the pointer has moved from the pressed entry onto another entry. The
    ''' pressed list position travels as text and DragDrop reads it back.
    ''' </summary>
    Private Sub ListBox1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseMove
        'choose drag item
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.ListBox1.MouseMove(choosedragitem)"
            Const title As String = "Style Dialog ListBox1 MouseMove"
        End If

        Dim origin_index As Integer

        If (listbox1mousedownflag > -1) Then

            origin_index = ListBox1.IndexFromPoint(e.X, e.Y)

            ' Moving over empty space, or within the pressed entry, does not start a drag.
            If origin_index = -1 Then Exit Sub
            If origin_index = listbox1mousedownflag Then Exit Sub

            ListBox1.DoDragDrop(CStr(listbox1mousedownflag), DragDropEffects.Copy)
            ' Cleared after the drag so that further moves do not start a second drag.
            listbox1mousedownflag = -1


        End If

    End Sub

    ''' <summary>
    ''' A release without a drag cancels the pending press.
    ''' </summary>
    Private Sub ListBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseUp
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.ListBox1.MouseUp"
            Const title As String = "Style Dialog ListBox1 MouseUp"
        End If

        listbox1mousedownflag = -1
    End Sub

    ''' <summary>
    ''' Reorders the list by renumbering DisplayIndex values. The dragged entry takes the target
    ''' position and the entries between the two positions shift one place to close the gap. Row
    ''' numbers, and therefore the styles objects refer to, never change.
    ''' </summary>
    Private Sub ListBox1_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragDrop
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.ListBox1.DragDrop(changeorder)"
            Const title As String = "Style Dialog ListBox1 DragDrop"
        End If

        listbox1mousedownflag = -1
        ' The origin is the list position that MouseMove packed into the drag data as text.
        Dim origin_index As Integer = CInt(e.Data.GetData(DataFormats.Text).ToString)
        Dim target_index As Integer = indexOfItemUnderMouseToDrop

        If (origin_index = target_index) Then Exit Sub
        If (target_index < 0) Then Exit Sub

        Dim id As Long

        ' When moving up, for example from 4 to 1, the entry at 4 becomes 1 and the entries at 1,
        ' 2 and 3 become 2, 3 and 4.
        If (target_index < origin_index) Then

            For id = 0 To UBound(Drawings(CurrentDrawingIndex).StyleArray)
                If (Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex >= target_index _
                 And Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex <= origin_index) Then
                    If (Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex = origin_index) Then
                        Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex = CShort(target_index)
                    Else
                        Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex += 1S
                    End If
                End If
            Next

        Else

            ' When moving down, for example from 1 to 4, the entry at 1 becomes 4 and the entries
            ' at 2, 3 and 4 become 1, 2 and 3.
            For id = 0 To UBound(Drawings(CurrentDrawingIndex).StyleArray)
                If (Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex >= origin_index _
                 And Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex <= target_index) Then
                    If (Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex = origin_index) Then
                        Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex = CShort(target_index)
                    Else
                        Drawings(CurrentDrawingIndex).StyleArray(id).DisplayIndex -= 1S
                    End If
                End If
            Next

        End If

        ' The list is rebuilt from the new DisplayIndex order, and the dropped style is selected
        ' at its new position.
        FillList1()
        ListBox1.SelectedIndex = target_index

        ListBox1.Refresh()
        PictureBox1.Refresh()

    End Sub

    ''' <summary>
    ''' Accepts only text data, which is the format MouseMove uses for the dragged position.
    ''' </summary>
    Private Sub ListBox1_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragEnter
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.ListBox1.DragEnter(changeorder)"
            Const title As String = "Style Dialog ListBox1 Dragenter"
        End If

        If e.Data.GetDataPresent(DataFormats.Text) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    Private Sub ListBox1_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragOver
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.ListBox.DragDrop(changeorder)"
            Const title As String = "Style Dialog ListBox1 DragDrop"
        End If

        ' Drag coordinates arrive in screen terms and are converted to the list's client area
        ' before hit testing. Below the last item the target becomes the last position.
        indexOfItemUnderMouseToDrop = ListBox1.IndexFromPoint(ListBox1.PointToClient(New Point(e.X, e.Y)))
        If (indexOfItemUnderMouseToDrop < 0) Then indexOfItemUnderMouseToDrop = ListBox1.Items.Count - 1

    End Sub
    ''' <summary>
    ''' Rebuilds the list. For each list position from 0 to the last style row, it adds the name of
    ''' the row mapped to that position. One entry is added per style row.
    ''' </summary>
    Private Sub FillList1()
        'load updates listbox1 with arraynames and
        'sets listbox1 global variable styleindex to style row
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Fillist1"
            Const title As String = "Style Dialog Filllist1"
        End If

        ListBox1.Items.Clear()
        Dim i As Integer
        For i = 0 To UBound(Drawings(CurrentDrawingIndex).StyleArray)
            Dim j As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, i)
            ListBox1.Items.Add(Drawings(CurrentDrawingIndex).StyleArray(j).StyleName)
        Next i
    End Sub

#End Region

    ''' <summary>
    ''' Shared by both side buttons. Whichever of them changed, RadioButton30 being checked stores
    ''' FillStyle -1 and otherwise 0 is stored. The display is then refreshed.
    ''' </summary>
    Private Sub RadioButton30_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton30.CheckedChanged, RadioButton31.CheckedChanged
        'rblin,rbrin,rblout
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Radio30_click"
            Const title As String = "Style Dialog Radio30_click"
        End If
        Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        If RadioButton30.Checked Then
            Drawings(CurrentDrawingIndex).StyleArray(styleNo).FillStyle = -1
        Else
            Drawings(CurrentDrawingIndex).StyleArray(styleNo).FillStyle = 0
        End If
        UpdateStyleDisplay()


    End Sub


#Region "numericupdown1 - radiobtn1-2-3"
    ''' <summary>
    ''' Copies the spinner's pixel count into the width box and moves focus there. When that box
    ''' later loses focus, TextFtIn_Leave clamps and stores the value.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.NumericBox1_change"
            Const title As String = "Style Dialog NumericBox1_change"
        End If

        If displaycancel Then Exit Sub

        ' Ignores spinner changes made while a solid-type radio handler is updating the style.
        If RadioButton1cancel Or RadioButton2cancel Or RadioButton3cancel Then Exit Sub

        TextFtInWidth.Text = CStr(NumericUpDown1.Value)
        TextFtInWidth.Focus()
    End Sub

    ''' <summary>
    ''' Selecting solid type 0 shows width only, in drawing units, and hides the height input.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Radio10_click"
            Const title As String = "Style Dialog Radio10_click"
        End If
        If Not StyleEditStarted Then Exit Sub 'avoid problem at startup
        If RadioButton1.Checked Then
            RadioButton1cancel = -1
            Label1.Text = GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
            Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)
            Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleSolidType = 0
            TextFtInHeight.Visible = False
            Label7.Visible = False
            RadioButton1cancel = 0
            UpdateStyleDisplay()
        End If
    End Sub


    ''' <summary>
    ''' Selecting solid type 1 shows width and height, both in drawing units.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Radio20_click"
            Const title As String = "Style Dialog Radio20_click"
        End If
        If Not StyleEditStarted Then Exit Sub 'avoid problem at startup
        If RadioButton2.Checked Then
            RadioButton2cancel = -1
            Label1.Text = GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
            Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)
            Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleSolidType = 1
            RadioButton2cancel = 0
            TextFtInHeight.Visible = True   'show solid height input
            Label7.Visible = True
            UpdateStyleDisplay()
        End If
    End Sub
#End Region

#Region "combo1 combo4 radio30 helpmenu"
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Combo1_click"
            Const title As String = "Style Dialog Combo1_click"
        End If

        If displaycancel Then Exit Sub
        combo1cancel = True
        Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = ComboBox1.SelectedIndex

        UpdateStyleDisplay()
        combo1cancel = False
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click
        'help menu
        ShowTalrarelHelp(1012)
    End Sub

    ''' <summary>
    ''' Overwrites the selected style with a preset for the chosen scale: name, continuous line,
    ''' solid type 0, offset, and equal width and height. Values are written in style units and
    ''' UpdateStyleDisplay converts them for display.
    ''' </summary>
    Private Sub ComboBox4_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox4.SelectedIndexChanged
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.combo4_changed"
            Const title As String = "Style Dialog Combo3_change"
        End If
        Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)
        Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleSolidType = 0
        Select Case ComboBox4.SelectedIndex
            Case 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = "Track Z Scale"
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = 0.012
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = 0.0021
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth
            Case 1
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = "Track N Scale"
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = 0.016
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = 0.0028
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth
            Case 2
                ' For example, the HO entry stores offset 0.03 with width and height 0.0052.
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = "Track HO Scale"
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = 0.03
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = 0.0052
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth
            Case 3
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = "Track S Scale"
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = 0.041
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = 0.0071
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth
            Case 4
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = "Track O Scale"
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = 0.054
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = 0.0094
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth
            Case 5
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = "Track #1 Scale"
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = 0.082
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = 0.014
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth
            Case 6
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = "Track LGB Scale"
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = 0.095
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = 0.0165
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth
            Case 7
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleName = "Track G Scale"
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).LineStyle = 0
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = 0.11
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = 0.019
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth
        End Select
        UpdateStyleDisplay()

    End Sub
    ''' <summary>
    ''' Selecting solid type 2 makes the width a pixel count in the range 1 to 99. The height input
    ''' is hidden.
    ''' </summary>
    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Radio3_click"
            Const title As String = "Style Dialog Radio3_click"
        End If
        If Not StyleEditStarted Then Exit Sub 'avoid problem at startup
        If RadioButton3.Checked Then
            RadioButton3cancel = -1
            Dim styleNo As Integer = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)
            Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleSolidType = 2
            RadioButton3cancel = 0
            TextFtInHeight.Visible = False
            Label7.Visible = False
            UpdateStyleDisplay()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' The form background is painted by DrawGradientFill on every form paint.
    ''' </summary>
    Private Sub EditStyles_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        DrawGradientFill(e.Graphics)
    End Sub

    Private Sub EditStyles_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Form.Resize"
            Const title As String = "Style Dialog Form Resize"
        End If
        ' The list is sized so that it ends 5 pixels before Frame1.
        ListBox1.Width = Frame1.Left - 5   'listbox1.width = width stylesedit - left frame1- defined space (was 10)
    End Sub

    ''' <summary>
    ''' Enter moves focus to the form itself, which makes the active feet-inch box lose focus and
    ''' run its Leave handler.
    ''' </summary>
    Private Sub EditStyles_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Me.Focus()
                'if resize form on enter still use. if set new limit  then fall through to textftinleave()
        End Select

    End Sub

    ''' <summary>
    ''' Handles value changes and focus loss for all three feet-inch boxes, told apart by Tag. It
    ''' clamps the entry, converts it from display units to style units, and stores it in the
    ''' selected style. When a value is clamped, the box is rewritten in display units.
    ''' </summary>
    Private Sub TextFtIn_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextFtInWidth.ValueChanged, TextFtInWidth.Leave, TextFtInOffset.ValueChanged, TextFtInOffset.Leave, TextFtInHeight.ValueChanged, TextFtInHeight.Leave
        'updates the style using the values entered into the styles dialog text boxes
        If globals.onerrflag Then
            On Error Resume Next
            Const helpmsg As String = "StylesEdit.Text_Leave"
            Const title As String = "Style Dialog Text Leave"
        End If
        If Not StyleEditStarted Then Exit Sub 'avoid problem at startup
        If displaycancel Then Exit Sub

        Dim x As Single
        Dim styleNo As Integer
        styleNo = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, ListBox1.SelectedIndex)

        ' Tag 1 is height, tag 2 is offset and tag 3 is width, as assigned in StylesEdit_Load.
        Select Case CInt(CType(sender, TextFtIn).Tag)
            Case 1 'textftinheight
                textftinHeightcancel = True
                x = CSng(TextFtInHeight.Value)  'tag=1
                ' A floor is applied before converting, so a blank or zero entry never reaches the
                ' style.
                If x < 0.000001 Then x = 0.000001
                Dim y As Single
                'drawingunits=ftinch; screen feet-inches, style feet
                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, x, y) 'y=ftinch
                Dim i As Single
                ' The lower limit depends on the line type. For a continuous line a converted
                ' height of 0.000005 is raised to 0.00001; any other line type has a floor of
                ' 0.0006.
                If ComboBox1.SelectedIndex = 0 Then
                    i = 0.00001
                Else
                    i = 0.0006
                End If

                If y < i And y <> 0 Then
                    y = i
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, y, x)
                    TextFtInHeight.Text = StrgNum6(x)  'display in screen units
                End If
                ' Heights above 100 style units are capped at 100, and the box shows the cap
                ' converted back into display units.
                If y > 100 Then
                    y = 100 '
                    ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, y, x)
                    TextFtInHeight.Text = StrgNum6(x)  'display in screen units
                End If
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleHeight = y
                UpdateStyleDisplay()
                textftinHeightcancel = False
            Case 2   'textftinofset
                x = CSng(TextFtInOffset.Value)  'tag=2
                ' The offset is taken as an absolute value and clamped to the range 0.0001 to
                ' 999999 in display units before conversion. A negative entry of -2 is therefore
                ' stored as 2 converted.
                x = Math.Abs(x)
                If x < 0.0001 Then x = 0.0001
                If x > 999999 Then x = 999999
                TextFtInOffset.Text = StrgNum6(x)    'if entered zero - clicked  ok -display 0.001
                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, x, x) 'convertfromdrawingunits
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).Offset = x
                ' The offset flag is raised only after the value is stored. This makes the refresh
                ' below leave the offset box as the user typed it.
                textftinOffsetcancel = True
                UpdateStyleDisplay()
                textftinOffsetcancel = False
            Case 3  'textftinwidth
                textftinWidthcancel = True
                x = CSng(TextFtInWidth.Value)  'tag=3
                If x < 0.000001 Then x = 0.000001  'cant be zero or else change to start/end
                ' width and height in styles are always in scale feet/surveyfeet/feetinch
                Dim y As Single
                ' In pixel mode, width is stored as a whole pixel count clamped to the range 1 to
                ' 99. An entry of 150 becomes 99, and the box and spinner are both set to that
                ' value.
                If RadioButton3.Checked Then    'pixels-convert to screen for feet-inches
                    y = CInt(x)
                    If y < 1 Then
                        y = 1
                        TextFtInWidth.Text = CStr(y)
                    End If
                    If y > 99 Then
                        y = 99
                        TextFtInWidth.Text = CStr(y)
                    End If
                    NumericUpDown1.Value = CDec(y)
                Else
                    ' Otherwise width is converted and clamped to the same limits as height,
                    ' depending on whether the line is continuous.
                    ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, x, y) 'x=ftinch  y=twipfeet
                    Dim i As Single
                    If ComboBox1.SelectedIndex = 0 Then
                        i = 0.00001
                    Else
                        i = 0.0006
                    End If
                    If y < i And y <> 0 Then
                        y = i
                        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, y, x)
                        TextFtInWidth.Text = StrgNum6(x)  'display in screen units
                    End If
                    If y > 100 Then
                        y = 100 '
                        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, y, x)
                        TextFtInWidth.Text = StrgNum6(x)  'display in screen units
                    End If
                End If
                ' y is either a pixel count or a width in style units, depending on the solid
                ' type.
                Drawings(CurrentDrawingIndex).StyleArray(styleNo).StyleWidth = y 'saved in style feet
                UpdateStyleDisplay()
                textftinWidthcancel = False
        End Select
    End Sub

    ''' <summary>
    ''' Clicking the form or its labels and frames moves focus to the preview. An active feet-inch
    ''' box then loses focus, and its entry is stored.
    ''' </summary>
    Private Sub EditStyles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Click, Label8.Click, Frame1.Click, Frame12.Click, Label2.Click, GroupBox2.Click, Label1.Click, GroupBox3.Click
        PictureBox1.Focus()
    End Sub
    ''' <summary>
    ''' Removes one style row and renumbers everything that refers to rows: the drawing's current
    ''' style, object styles, later rows, DisplayIndex values and the load snapshot. The list is
    ''' then rebuilt.
    ''' </summary>
    Private Sub DeleteStyle(ByVal ThisStyleRow As Integer)
        'THIS FUNCTION DELETES ROW N OF THE GLOBAL STYLE ARRAY

        'IF STVIEW = THIS STYLE MAKE STVIEW FROM 0 TO 1 OR ANY OTHER STYLE IF THIS STYLE < 3
        If Drawings(CurrentDrawingIndex).DrawScreen.Style = ThisStyleRow Then  'if this deleted style is close style then change
            If ThisStyleRow = 0 Then
                Drawings(CurrentDrawingIndex).DrawScreen.Style = 1
            Else
                Drawings(CurrentDrawingIndex).DrawScreen.Style = 0
            End If
        End If
        'THIS FUNCTION CHANGES STYLE FOR ALL OBJECTS USING 'Thison style to ctsview (avoid redraw others)
        Dim i As Integer
        ' Objects whose kc is positive and not 6 are moved off the deleted row onto the current
        ' drawing style.
        For i = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If (Drawings(CurrentDrawingIndex).ObjectArray(i).kc > 0 And Drawings(CurrentDrawingIndex).ObjectArray(i).Style = ThisStyleRow) Then
                If CInt(Drawings(CurrentDrawingIndex).ObjectArray(i).kc) <> 6 Then
                    Drawings(CurrentDrawingIndex).ObjectArray(i).Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                End If
            End If
        Next i
        'THIS FUNCTION DECREMENTS EVERY STYLE HIGER THAN CTSVIEW BY ONE(So no holes in array)
        For i = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If Drawings(CurrentDrawingIndex).ObjectArray(i).Style > ThisStyleRow Then
                Drawings(CurrentDrawingIndex).ObjectArray(i).Style -= 1S 'sub juststylename-sharedarray
            End If
        Next i
        'THIS FUNCTION DELETES ROW IF THIS STYLE IN StYLE ARRAY
        'do the deleting in style array
        For i = ThisStyleRow To UBound(Drawings(CurrentDrawingIndex).StyleArray) - 1
            Drawings(CurrentDrawingIndex).StyleArray(i) = Drawings(CurrentDrawingIndex).StyleArray(i + 1)
        Next i
        ReDim Preserve Drawings(CurrentDrawingIndex).StyleArray(UBound(Drawings(CurrentDrawingIndex).StyleArray) - 1) 'preserve deletes last one

        ' Closes the gap in display order by lowering every DisplayIndex above the list's selected
        ' position, which is the entry Button6_Click deleted.
        For i = 0 To UBound(Drawings(CurrentDrawingIndex).StyleArray)
            If (Drawings(CurrentDrawingIndex).StyleArray(i).DisplayIndex > ListBox1.SelectedIndex) Then
                Drawings(CurrentDrawingIndex).StyleArray(i).DisplayIndex -= 1S
            End If
        Next

        'now shift the styles coming from form_load() so their rows match the style array
        If ThisStyleRow <= UBound(TempStyles) Then
            For i = ThisStyleRow To UBound(TempStyles) - 1
                TempStyles(i) = TempStyles(i + 1)
            Next i
            ReDim Preserve TempStyles(UBound(TempStyles) - 1)
        End If
        FillList1()
    End Sub

End Class
