''' <summary>
''' Provides a modal color picker that keeps one SelectedColor in step across several sources: a
''' color panel, a color grid, ARGB component boxes, a packed ARGB box, a saved custom-color list,
''' named known colors and the current drawing's layer colors. Every source's change handler funnels
''' into SetSelectedColorControls, passing a number that identifies the source. That method updates
''' the text boxes and re-selects matching entries in the other sources, then repaints the preview.
''' The shared CancelEvent flag is raised while controls are written programmatically, so their own
''' change handlers return early instead of feeding back into the method. Custom colors persist as
''' comma-joined "name|argb" entries and are written back to settings only when OK is clicked.
''' </summary>
Public Class ColorDialogCr
    Public SelectedColor As Color
    Public CancelEvent As Boolean
    ''' <summary>
    ''' Holds the list index pressed in CustomList, or -1 when no press is in progress; MouseMove
    ''' starts a drag only while it is 0 or more.
    ''' </summary>
    Dim listbox1mousedownflag As Integer = -1
    ''' <summary>
    ''' Set by DragOver to the item under the pointer and read by DragDrop as the drop target.
    ''' </summary>
    Dim indexOfItemUnderMouseToDrop As Integer
    Private WithEvents ColorMenu As New System.Windows.Forms.ContextMenuStrip
    Private Sub Form3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the shared onerrflag is True, a runtime error in this handler continues at the next
        ' statement instead of propagating; each handler below repeats this.
        If onerrflag = True Then On Error Resume Next
        Cursor.Current = Cursors.WaitCursor

        Me.Text = "Color Select"
        InitilizeDialogForm(Me)
        Me.DoubleBuffered = True
        ' Kept True while the lists are filled so that selecting Black and adding items do not
        ' push colors through SetSelectedColorControls before all controls exist.
        CancelEvent = True

        ' The setting holds entries joined by commas, and each entry is "name|argb". Saving and
        ' renaming put a space for a comma or a pipe in a name, which would otherwise be split into
        ' the wrong fields here and in every later Split on "|".
        Dim CustomColorArray() As String = Split(My.Settings.CustomColor0, ",")
        For cc As Integer = 0 To CustomColorArray.Length - 1
            CustomList.Items.Add(CustomColorArray(cc))
        Next cc


        Dim knowncolornames() As String = System.Enum.GetNames(GetType(System.Drawing.KnownColor))
        ' Drops system colors such as control and window colors, and Transparent, leaving only the
        ' named fixed colors; items are stored as Color values, and their names are painted in
        ' KnownColorsCb_DrawItem.
        For Each knowname In knowncolornames.Where(Function(x) Not Color.FromName(x).IsSystemColor AndAlso Not Color.FromName(x) = Color.Transparent)
            KnownColorsCb.Items.Add(Color.FromName(knowname))
        Next
        KnownColorsCb.ItemHeight = 20

        KnownColorsCb.SelectedItem = Color.Black
        LayerColorsCb.ItemHeight = 20

        ' Layers are added in display order, so a combo index is a display index; every later
        ' lookup converts it back to an array row with GetLayerRowFromDisplayIndex.
        For layeridx As Integer = 0 To UBound(Drawings(CurrentDrawingIndex).LayerArray)
            Dim lay As Integer = GetLayerRowFromDisplayIndex(Drawings(CurrentDrawingIndex).LayerArray, layeridx)
            LayerColorsCb.Items.Add(Drawings(CurrentDrawingIndex).LayerArray(lay).layername)
        Next layeridx
        CancelEvent = False
        ' Pushes whatever SelectedColor holds at load time into every control, using the
        ' component-box path so that every other source is re-matched.
        SetSelectedColorControls(SelectedColor, 5)
    End Sub
    Private Sub ColorDialogCr_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If onerrflag = True Then On Error Resume Next
        DrawGradientFill(e.Graphics)


    End Sub
    ''' <summary>
    ''' One handler serves all four component boxes, so typing in any of them rebuilds the color
    ''' from all four current texts.
    ''' </summary>
    Private Sub AlphaTb_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AlphaTb.TextChanged, Rtb.TextChanged, Gtb.TextChanged, Btb.TextChanged
        If onerrflag = True Then On Error Resume Next
        If CancelEvent = False Then
            Dim Aint As Integer, Rint As Integer, Gint As Integer, Bint As Integer
            ' Blank or non-numeric text counts as 0, and each value is clamped to 0..255; for
            ' example "300" becomes 255 and "-5" becomes 0, so Color.FromArgb never receives an
            ' out-of-range component.
            If Integer.TryParse(AlphaTb.Text, Aint) = False Then Aint = 0
            If Integer.TryParse(Rtb.Text, Rint) = False Then Rint = 0
            If Integer.TryParse(Gtb.Text, Gint) = False Then Gint = 0
            If Integer.TryParse(Btb.Text, Bint) = False Then Bint = 0
            If Aint > 255 Then Aint = 255 Else Aint = Math.Max(Aint, 0)
            If Rint > 255 Then Rint = 255 Else Rint = Math.Max(Rint, 0)
            If Gint > 255 Then Gint = 255 Else Gint = Math.Max(Gint, 0)
            If Bint > 255 Then Bint = 255 Else Bint = Math.Max(Bint, 0)
            Dim newclr As Color = Color.FromArgb(Aint, Rint, Gint, Bint)
            SetSelectedColorControls(newclr, 5)
        End If

    End Sub
    Private Sub ARGBtb_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ARGBtb.TextChanged
        If onerrflag = True Then On Error Resume Next
        If CancelEvent = False Then
            Dim argbint As Integer
            ' The box holds the signed 32-bit packed value; for example "-16777216" unpacks to
            ' A=255, R=G=B=0 (opaque black), and unparsable text gives 0, which is fully
            ' transparent black.
            If Integer.TryParse(ARGBtb.Text, argbint) = False Then argbint = 0
            ' Raised before the four component boxes are written so that their shared TextChanged
            ' handler ignores these programmatic edits.
            CancelEvent = True
            Dim newclr As Color = Color.FromArgb(argbint)
            AlphaTb.Text = newclr.A.ToString
            Rtb.Text = newclr.R.ToString
            Gtb.Text = newclr.G.ToString
            Btb.Text = newclr.B.ToString
            SetSelectedColorControls(newclr, 6)
        End If

    End Sub

    Private Sub ColorPanel1_ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorPanel1.ColorChanged
        If onerrflag = True Then On Error Resume Next
        If CancelEvent = False Then
            SetSelectedColorControls(ColorPanel1.SelectedColor, 1)
        End If

    End Sub

    Private Sub ColorGrid1_ColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ColorGrid1.ColorChanged
        If onerrflag = True Then On Error Resume Next
        If CancelEvent = False Then
            SetSelectedColorControls(ColorGrid1.SelectedColor, 2)
        End If

    End Sub

    Private Sub CustomList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomList.SelectedIndexChanged
        If onerrflag = True Then On Error Resume Next
        ' Repainted first so that the owner-drawn selection outline moves to the new item even
        ' when no color is applied.
        CustomList.Refresh()
        If CustomList.SelectedIndex > -1 Then
            If CancelEvent = False Then
                Dim colorname As String = CustomList.Items(CustomList.SelectedIndex).ToString
                ' Field 0 is the display name and field 1 is the packed ARGB integer, as built by
                ' Button4 and the rename menu.
                Dim args() As String = Split(colorname, "|")
                SetSelectedColorControls(Color.FromArgb(CInt(args(1))), 3)
                ColorPanel1.Refresh()
                ' Puts the entry's name in the name box, so clicking the add button next
                ' overwrites this entry rather than adding a new one.
                CustomText.Text = args(0)

            End If
        End If


    End Sub

    Private Sub KnownColorsCb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles KnownColorsCb.SelectedIndexChanged
        If onerrflag = True Then On Error Resume Next

        If KnownColorsCb.SelectedIndex > -1 Then
            If CancelEvent = False Then
                Dim knowncolor As Color = CType(KnownColorsCb.Items(KnownColorsCb.SelectedIndex), Color)
                SetSelectedColorControls(knowncolor, 4)
            End If
        End If
    End Sub

    Private Sub LayerColorsCb_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LayerColorsCb.SelectedIndexChanged
        If onerrflag = True Then On Error Resume Next
        If LayerColorsCb.SelectedIndex > -1 Then
            If CancelEvent = False Then
                Dim layerrow As Integer = GetLayerRowFromDisplayIndex(Drawings(CurrentDrawingIndex).LayerArray, LayerColorsCb.SelectedIndex)
                Dim layerclr As Color = Color.FromArgb(Drawings(CurrentDrawingIndex).LayerArray(layerrow).layercolor)
                SetSelectedColorControls(layerclr, 7)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Selects the first layer whose stored color equals the given ARGB value exactly, alpha
    ''' included; when none match, the selection is left as the caller set it.
    ''' </summary>
    Private Sub LayerColorsSet(ByVal clr As Color)
        If onerrflag = True Then On Error Resume Next
        For lidx As Integer = 0 To LayerColorsCb.Items.Count - 1
            If clr.ToArgb = Drawings(CurrentDrawingIndex).LayerArray(GetLayerRowFromDisplayIndex(Drawings(CurrentDrawingIndex).LayerArray, lidx)).layercolor Then LayerColorsCb.SelectedIndex = lidx : Exit For
        Next lidx
    End Sub

    ''' <summary>
    ''' Same first-exact-match search over the known colors; with the non-system named colors as
    ''' listed, a color with alpha below 255 will not match any of them.
    ''' </summary>
    Private Sub KnownColorsSet(ByVal clr As Color)
        If onerrflag = True Then On Error Resume Next
        For kcidx As Integer = 0 To KnownColorsCb.Items.Count - 1
            If clr.ToArgb = CType(KnownColorsCb.Items(kcidx), Color).ToArgb Then KnownColorsCb.SelectedIndex = kcidx : Exit For
        Next kcidx
    End Sub
    ''' <summary>
    ''' Central sync point. It stores the color, rewrites the component and packed text boxes, then
    ''' clears and re-matches every source except the one named by setType (1 panel, 2 grid, 3
    ''' custom list, 4 known colors, 5 component boxes, 6 packed box, 7 layers), and finally
    ''' repaints the preview.
    ''' </summary>
    Private Sub SetSelectedColorControls(ByVal clr As Color, ByVal setType As Integer)
        If onerrflag = True Then On Error Resume Next
        SelectedColor = clr
        ' The text boxes are written only when no programmatic update is already running; during
        ' one (as in ARGBtb_TextChanged), the caller has already filled the boxes it needs.
        If CancelEvent = False Then
            CancelEvent = True
            AlphaTb.Text = clr.A.ToString
            Rtb.Text = clr.R.ToString
            Gtb.Text = clr.G.ToString
            Btb.Text = clr.B.ToString
            ARGBtb.Text = clr.ToArgb.ToString
        End If
        ' Stays raised for the whole Select so that the SelectedIndex and SetColorValue changes
        ' below do not re-enter their change handlers.
        CancelEvent = True
        Select Case setType
            Case 1  'from picturepanel
                ' Each case first clears every other source and then re-selects only those that
                ' hold an exact match, so a stale selection never survives a color change.
                CustomList.SelectedIndex = -1
                KnownColorsCb.SelectedIndex = -1
                LayerColorsCb.SelectedIndex = -1
                ' Cleared before SetColorValue so the grid shows no stale highlight; SetColorValue
                ' then shows the new color there.
                ColorGrid1.SelectedColor = Nothing
                ColorGrid1.SetColorValue(clr)
                KnownColorsSet(clr)
                LayerColorsSet(clr)
                SetCustomColorIndexFromColor(clr)
            Case 2  'from colorgrid
                CustomList.SelectedIndex = -1
                KnownColorsCb.SelectedIndex = -1
                LayerColorsCb.SelectedIndex = -1
                ColorPanel1.SelectedColor = Nothing
                ColorPanel1.SetColorValue(clr)
                KnownColorsSet(clr)
                LayerColorsSet(clr)
                SetCustomColorIndexFromColor(clr)

            ' The custom list is left untouched here because it is the source, and re-matching by
            ' color could jump to an earlier entry that has the same ARGB.
            Case 3  'from ddown listbox
                KnownColorsCb.SelectedIndex = -1
                LayerColorsCb.SelectedIndex = -1
                ColorPanel1.SelectedColor = Nothing
                ColorGrid1.SelectedColor = Nothing
                ColorPanel1.SetColorValue(clr)
                ColorGrid1.SetColorValue(clr)
                KnownColorsSet(clr)
                LayerColorsSet(clr)
            Case 4  'from ddown knowncolors
                CustomList.SelectedIndex = -1
                LayerColorsCb.SelectedIndex = -1
                ColorPanel1.SelectedColor = Nothing
                ColorGrid1.SelectedColor = Nothing
                ColorPanel1.SetColorValue(clr)
                ColorGrid1.SetColorValue(clr)
                SetCustomColorIndexFromColor(clr)
                LayerColorsSet(clr)
            Case 5, 6 'from argb or components
                KnownColorsCb.SelectedIndex = -1
                LayerColorsCb.SelectedIndex = -1
                CustomList.SelectedIndex = -1
                ColorPanel1.SelectedColor = Nothing
                ColorGrid1.SelectedColor = Nothing
                ColorPanel1.SetColorValue(clr)
                ColorGrid1.SetColorValue(clr)
                KnownColorsSet(clr)
                LayerColorsSet(clr)
                SetCustomColorIndexFromColor(clr)

            Case 7  'layercolor
                KnownColorsCb.SelectedIndex = -1
                CustomList.SelectedIndex = -1
                ColorPanel1.SelectedColor = Nothing
                ColorGrid1.SelectedColor = Nothing
                ColorPanel1.SetColorValue(clr)
                ColorGrid1.SetColorValue(clr)
                KnownColorsSet(clr)
                SetCustomColorIndexFromColor(clr)

        End Select

        PictureBox1.Refresh()
        ' Lowered only at the end; from here on, user edits in any control trigger syncing again.
        CancelEvent = False

    End Sub

    Private Sub PictureBox1_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox1.Paint
        If onerrflag = True Then On Error Resume Next
        Dim r As Rectangle = PictureBox1.ClientRectangle
        ' Leaves a 10-pixel white border around the swatch, so a partly transparent color shows
        ' blended over white.
        r.Inflate(-10, -10)
        e.Graphics.Clear(Color.White)
        Using sb As New SolidBrush(SelectedColor)
            e.Graphics.FillRectangle(sb, r)
        End Using
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If onerrflag = True Then On Error Resume Next
        ' The entry is stored in the same "name|argb" form that the settings string and the Split
        ' calls expect, so a comma or a pipe in the name becomes a space.
        Dim customname As String = CustomText.Text.Replace(",", " ").Replace("|", " ")
        Dim customstr As String = customname & "|" & SelectedColor.ToArgb.ToString
        Dim overwizcolor As Boolean = True
        Dim comparecolor As Color
        For cc As Integer = 0 To CustomList.Items.Count - 1
            Dim itm As String = CustomList.Items(cc).ToString
            Dim splits() As String = Split(itm, "|")
            comparecolor = Color.FromArgb(CInt(splits(1)))
            If customname = splits(0) Then overwizcolor = False : CustomList.Items(cc) = customstr : Exit For
        Next cc
        If overwizcolor = True Then CustomList.Items.Add(customstr)

    End Sub
    ''' <summary>
    ''' Selects the first custom entry with the same packed ARGB value; when none match, the index
    ''' keeps whatever value the caller set.
    ''' </summary>
    Private Sub SetCustomColorIndexFromColor(ByVal clr As Color)
        If onerrflag = True Then On Error Resume Next
        For cc As Integer = 0 To CustomList.Items.Count - 1
            Dim itm As String = CustomList.Items(cc).ToString
            Dim splits() As String = Split(itm, "|")

            Dim comparecolor As Color = Color.FromArgb(CInt(splits(1)))
            If clr.ToArgb = comparecolor.ToArgb Then CustomList.SelectedIndex = cc : Exit For
        Next cc


    End Sub

    Private Sub CustomList_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles CustomList.DrawItem
        If onerrflag = True Then On Error Resume Next
        ' Each row is filled with its own color and shows the name followed by the packed value,
        ' for example "Sky   -8388353".
        Dim itm As String = CustomList.Items(e.Index).ToString
        Dim splits() As String = Split(itm, "|")
        Dim clr As Color = Color.FromArgb(CInt(splits(1)))
        Dim contrastColor As Color = Color.White
        ' The components are summed as Integer, because Byte arithmetic would overflow. Black text
        ' and outline are used only above 504, for near-white colors: white (765) gets black text,
        ' while (250,250,0) sums to 500 and keeps white.
        If CInt(clr.R) + clr.G + clr.B > 240 + 240 + 24 Then
            contrastColor = Color.Black
        End If
        Using fillbrush As New SolidBrush(clr)
            e.Graphics.FillRectangle(fillbrush, e.Bounds)
        End Using
        ' The selected row is marked with a 2-pixel outline in the contrast color, inset by 1
        ' pixel so that it stays inside the row bounds.
        If e.Index = CustomList.SelectedIndex Then
            Dim co As Rectangle = e.Bounds
            co.Inflate(-1, -1)
            Using outlinepen As New System.Drawing.Pen(contrastColor, 2)
                e.Graphics.DrawRectangle(outlinepen, co)
            End Using

        End If
        Using textbrush As New SolidBrush(contrastColor)
            e.Graphics.DrawString(splits(0) & "   " & splits(1).ToString, e.Font, textbrush, e.Bounds.X + 2, e.Bounds.Y + 2)
        End Using
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If onerrflag = True Then On Error Resume Next
        ' Entries are joined with commas in list order, which is the form Form3_Load splits; an
        ' empty list stores an empty string.
        If CustomList.Items.Count > 0 Then
            Dim initialcolorstr As String = CustomList.Items.Item(0).ToString
            For n As Integer = 1 To CustomList.Items.Count - 1
                Dim nextcolorstr As String = CustomList.Items.Item(n).ToString
                initialcolorstr = initialcolorstr & "," & nextcolorstr
            Next n
            ' The setting is changed in memory only when OK is clicked, so Cancel or closing the
            ' window discards adds, renames, deletes and reorders.
            My.Settings.CustomColor0 = initialcolorstr
        Else
            My.Settings.CustomColor0 = ""
        End If
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        If onerrflag = True Then On Error Resume Next
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If onerrflag = True Then On Error Resume Next

    End Sub

    ''' <summary>
    ''' Draws each layer row in that layer's color, converting the display index to an array row
    ''' with the same mapping used when the list was filled.
    ''' </summary>
    Private Sub LayerColorsCb_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles LayerColorsCb.DrawItem
        If onerrflag = True Then On Error Resume Next

        Dim lay As Integer = GetLayerRowFromDisplayIndex(Drawings(CurrentDrawingIndex).LayerArray, e.Index)

        Dim layerclr As Color = Color.FromArgb(Drawings(CurrentDrawingIndex).LayerArray(lay).layercolor)
        Using b As New SolidBrush(layerclr)
            e.Graphics.FillRectangle(b, e.Bounds)
            ' A stricter threshold than the custom list uses: black text only when R+G+B exceeds
            ' 540, so (200,200,200)=600 gets black and (180,180,180)=540 stays white.
            If CInt(b.Color.R) + b.Color.G + b.Color.B > 210 + 210 + 120 Then
                e.Graphics.DrawString(Drawings(CurrentDrawingIndex).LayerArray(lay).layername, KnownColorsCb.Font, Brushes.Black, e.Bounds.X + 2, e.Bounds.Y + 2)
            Else
                e.Graphics.DrawString(Drawings(CurrentDrawingIndex).LayerArray(lay).layername, KnownColorsCb.Font, Brushes.White, e.Bounds.X + 2, e.Bounds.Y + 2)
            End If
        End Using
    End Sub
    ''' <summary>
    ''' Draws each known color row filled with the color itself and labelled with its name, with the
    ''' same 540 brightness threshold as the layer list.
    ''' </summary>
    Private Sub KnownColorsCb_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles KnownColorsCb.DrawItem
        If onerrflag = True Then On Error Resume Next

        Using b As SolidBrush = New SolidBrush(CType(KnownColorsCb.Items(e.Index), Color))
            With e.Graphics
                .FillRectangle(b, e.Bounds)
                If CInt(b.Color.R) + b.Color.G + b.Color.B > 210 + 210 + 120 Then
                    .DrawString(CType(KnownColorsCb.Items(e.Index), Color).Name, KnownColorsCb.Font, Brushes.Black, e.Bounds.X + 2, e.Bounds.Y + 2)
                Else
                    .DrawString(CType(KnownColorsCb.Items(e.Index), Color).Name, KnownColorsCb.Font, Brushes.White, e.Bounds.X + 2, e.Bounds.Y + 2)

                End If

            End With
        End Using

    End Sub

    Private Sub CustomList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CustomList.MouseDown
        If onerrflag = True Then On Error Resume Next
        ' IndexFromPoint returns -1 (ListBox.NoMatches) below the last item, so pressing on empty
        ' space never starts a drag.
        listbox1mousedownflag = CustomList.IndexFromPoint(e.X, e.Y)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The right button also records the pressed index, but only the context menu acts on
            ' it; Delete and Rename work on SelectedIndex.
            ColorMenuStrip.Show(Me.CustomList, e.Location)
        End If

    End Sub

    Private Sub CustomList_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CustomList.MouseMove
        If onerrflag = True Then On Error Resume Next
        If listbox1mousedownflag > -1 Then
            Dim ItemIndex As Integer = CustomList.IndexFromPoint(e.X, e.Y)
            ' Exit if the mouse is not over an item.
            If ItemIndex = ListBox.NoMatches Then Exit Sub
            ' Exit if the mouse is over the item being dragged.
            If ItemIndex = listbox1mousedownflag Then Exit Sub
            ' Start dragging the item.
            CustomList.DoDragDrop(CStr(listbox1mousedownflag), DragDropEffects.Copy)
        End If

    End Sub
    Private Sub CustomList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CustomList.MouseUp
        If onerrflag = True Then On Error Resume Next
        ' Releasing the button without a drag clears the pending press, so a later mouse move over
        ' another item does not start a drag.
        listbox1mousedownflag = -1

    End Sub

    Private Sub CustomList_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles CustomList.DragDrop
        If onerrflag = True Then On Error Resume Next
        listbox1mousedownflag = -1  'reset this mousedownflag
        ' Converts the text payload from MouseMove back to the dragged index.
        Dim ItemIndex As Integer = CInt(e.Data.GetData(DataFormats.Text).ToString)
        Dim mouseindex As Integer = indexOfItemUnderMouseToDrop
        ' Exit if the drop target is the item being dragged.
        If ItemIndex = mouseindex Then Exit Sub
        ' DragOver falls back to Count-1 when the pointer is not over an item, which is -1 only
        ' when the list is empty.
        If mouseindex < 0 Then Exit Sub
        ' Move the string to the new location.
        Dim item As String = CustomList.Items(ItemIndex).ToString
        CustomList.Items.Remove(CustomList.Items(ItemIndex))
        ' Tracing A,B,C,D: dragging D (3) onto B (1) removes D, moves the target from 1 to 2 and
        ' gives A,B,D,C. Dragging A (0) onto C (2) removes A, keeps 2 and gives B,C,A,D. Either
        ' way, the item lands just after the target.
        If ItemIndex > mouseindex Then mouseindex += 1
        CustomList.Items.Insert(mouseindex, item)
        ' Select the new location.
        CustomList.SelectedIndex = mouseindex

        ' Refreshed so that all rows redraw, since removing and inserting shifts which row carries
        ' the selection outline.
        CustomList.Refresh()

    End Sub

    Private Sub CustomList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles CustomList.DragEnter
        If onerrflag = True Then On Error Resume Next
        ' Accepts only text payloads, which is what MouseMove puts on the drag.
        If e.Data.GetDataPresent(DataFormats.Text) Then
            ' Allow this data to be copied or moved.
            e.Effect = DragDropEffects.Copy

        Else
            e.Effect = DragDropEffects.None

        End If

    End Sub

    Private Sub CustomList_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles CustomList.DragOver
        If onerrflag = True Then On Error Resume Next
        ' Drag coordinates are in screen space, so they are converted to list client coordinates
        ' before the hit test.
        indexOfItemUnderMouseToDrop = CustomList.IndexFromPoint(CustomList.PointToClient(New Point(e.X, e.Y)))
        ' Dropping below the last row targets the last item, so the dragged entry moves to the end
        ' of the list.
        If indexOfItemUnderMouseToDrop < 0 Then indexOfItemUnderMouseToDrop = CustomList.Items.Count - 1

    End Sub

    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
        If onerrflag = True Then On Error Resume Next
        If CustomList.SelectedIndex > -1 Then
            ' Removes the selected item itself; removing another entry with the same string would
            ' also be harmless, because the result is identical.
            CustomList.Items.Remove(CustomList.SelectedItem)
        End If

    End Sub

    Private Sub RenameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click
        If CustomList.SelectedIndex > -1 Then
            If onerrflag = True Then On Error Resume Next
            Dim itm As String = CustomList.Items(CustomList.SelectedIndex).ToString
            Dim splits() As String = Split(itm, "|")
            Dim oldname As String = splits(0)
            ' Commas and pipes become spaces so the name cannot break the "name|argb" and
            ' comma-joined formats; InputBox returns an empty string on Cancel, which the next
            ' line treats as no change.
            Dim newname As String = InputBox("Enter the New Name", "Rename Custom Color", oldname).Replace(",", " ").Replace("|", " ").Trim
            If newname = "" Then Exit Sub
            ' Only the name changes; the packed color in field 1 is carried over unchanged.
            newname = newname & "|" & splits(1)
            CustomList.Items(CustomList.SelectedIndex) = newname
            CustomList.Refresh()
        End If

    End Sub
End Class
