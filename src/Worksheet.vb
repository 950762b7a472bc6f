''' <summary>
''' A worksheet form that reports on the drawing selected by CurrentDrawingIndex in the shared
''' Drawings array, reading each object from index 10 upward and dispatching on its kc code. Button1
''' builds per-layer length totals and per-font counts into TextBox1, Button2 writes a two-row block
''' per object into TextBox2, Button3 fills DataGridView1 with scaled bitmaps through MakePicture,
''' and Button4 collects font names into ListBox1. Button2 and ButtonCancel share the CancelReport
''' flag, which only takes effect while Button2's loop yields through DoEvents. When the global
''' onerrflag is set, most handlers switch to On Error Resume Next, so a failing statement is
''' skipped and the handler carries on.
''' </summary>
Public Class WorkSheet

    ''' <summary>
    ''' Set by ButtonCancel and reset at the start of each Button2 run; Button2 reads it only at its
    ''' progress checkpoints.
    ''' </summary>
    Dim CancelReport As Boolean

    Private Sub WorkSheet_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Clears the check mark on a FormMain menu item when this form closes.
        FormMain.ToolStripMenuItem7.Checked = False
    End Sub

    Private Sub WorkSheet_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If onerrflag Then On Error Resume Next

        Cursor.Current = Cursors.WaitCursor

        Icon = FormMain.Icon

        ' Removing these pages at load leaves only the remaining tabs visible, while their
        ' controls still exist and are still resized by WorkSheet_Resize.
        TabControl1.TabPages.Remove(TabPage3)
        TabControl1.TabPages.Remove(TabPage4)
        TabControl1.TabPages.Remove(TabPage5)

    End Sub

    ''' <summary>
    ''' Builds a text summary in TextBox1: lengths summed per layer for kc 1, 2 and 3 objects, and a
    ''' count of kc 6 objects per font name.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        Dim i, j, fc, StartingObject As Integer
        Dim Ftotal As Integer()
        Dim FNmtotal, tline, nbrline As String
        Dim m As Single
        Dim Ltotal As Single()
        Dim Fnames As String()

        ' Both arrays start with one slot at index 0 whose name is Nothing; VB string equality
        ' treats Nothing as an empty string, so text objects with an empty FontName are counted
        ' there and printed as "Un-named" further down.
        Fnames = New String(0) {}
        Ftotal = New Integer(0) {}

        fc = UBound(Drawings(CurrentDrawingIndex).LayerArray)

        ' One total per layer, indexed 0..fc, so each object's layer value must lie in that range.
        ReDim Ltotal(fc)

        If onerrflag Then On Error Resume Next

        Cursor.Current = Cursors.WaitCursor

        StartingObject = 10

        ' Slots below index 10 are never read, and objects with kc 0 or less are skipped.
        For i = StartingObject To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If Drawings(CurrentDrawingIndex).ObjectArray(i).kc > 0 Then
                Dim x1 As Single
                Dim x4, y4 As Single

                Select Case Drawings(CurrentDrawingIndex).ObjectArray(i).kc

                    Case 1  'line

                        Dim x2, y2 As Single
                        Dim x3, y3, z3 As Single
                        Dim s1 As String

                        ' CalcLineData fills several output values; only x2 is used here, as the
                        ' length added to the layer total.
                        CalcLineData(Drawings(CurrentDrawingIndex).ObjectArray(i).x1, Drawings(CurrentDrawingIndex).ObjectArray(i).y1, Drawings(CurrentDrawingIndex).ObjectArray(i).z1, _
                                    Drawings(CurrentDrawingIndex).ObjectArray(i).x2, Drawings(CurrentDrawingIndex).ObjectArray(i).y2, Drawings(CurrentDrawingIndex).ObjectArray(i).z2, _
                                     x2, y2, x1, s1, x3, y3, z3, x4, y4)

                        ' The converted value comes back in m, which is then added to the layer's
                        ' running total.
                        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, x2, m)

                        Ltotal(Drawings(CurrentDrawingIndex).ObjectArray(i).layer) = Ltotal(Drawings(CurrentDrawingIndex).ObjectArray(i).layer) + m

                    Case 2  ' circle

                        Dim b5, e3 As Single
                        Dim s5 As String
                        Dim dh, h2 As Single

                        dh = Drawings(CurrentDrawingIndex).ObjectArray(i).z1 - Drawings(CurrentDrawingIndex).ObjectArray(i).z2

                        CalcCircleData(Drawings(CurrentDrawingIndex).ObjectArray(i).radius, Drawings(CurrentDrawingIndex).ObjectArray(i).x3, Drawings(CurrentDrawingIndex).ObjectArray(i).y3, _
                                 Drawings(CurrentDrawingIndex).ObjectArray(i).x1, Drawings(CurrentDrawingIndex).ObjectArray(i).y1, Drawings(CurrentDrawingIndex).ObjectArray(i).z1, _
                                 Drawings(CurrentDrawingIndex).ObjectArray(i).betapc, Drawings(CurrentDrawingIndex).ObjectArray(i).betapt, _
                                 Drawings(CurrentDrawingIndex).ObjectArray(i).x2, Drawings(CurrentDrawingIndex).ObjectArray(i).y2, Drawings(CurrentDrawingIndex).ObjectArray(i).z2, _
                                    h2, s5, e3)

                        ' Combines the h2 value from CalcCircleData with the height difference,
                        ' e.g. h2 = 3 and dh = 4 give 5.
                        b5 = Math.Sqrt(h2 * h2 + dh * dh)

                        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, b5, m)

                        Ltotal(Drawings(CurrentDrawingIndex).ObjectArray(i).layer) = Ltotal(Drawings(CurrentDrawingIndex).ObjectArray(i).layer) + m

                    Case 3  '  arc

                        Dim dy1 As Single

                        ' The same combination using the object's stored x3 value and its z1 - z2
                        ' difference, e.g. x3 = 6 and a height change of 8 give 10.
                        dy1 = Math.Sqrt(Drawings(CurrentDrawingIndex).ObjectArray(i).x3 * Drawings(CurrentDrawingIndex).ObjectArray(i).x3 + _
                                        (Drawings(CurrentDrawingIndex).ObjectArray(i).z1 - Drawings(CurrentDrawingIndex).ObjectArray(i).z2) * (Drawings(CurrentDrawingIndex).ObjectArray(i).z1 - Drawings(CurrentDrawingIndex).ObjectArray(i).z2))

                        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, dy1, m)

                        Ltotal(Drawings(CurrentDrawingIndex).ObjectArray(i).layer) = Ltotal(Drawings(CurrentDrawingIndex).ObjectArray(i).layer) + m

                    Case 6  '  text

                        Dim c As Boolean
                        Dim j2 As Integer

                        c = False   'initialize flag

                        'for each font in the font name array
                        For j = 0 To UBound(Ftotal)
                            'if equals the font name is already stored
                            If Drawings(CurrentDrawingIndex).ObjectArray(i).FontName = Fnames(j) Then
                                Ftotal(j) = Ftotal(j) + 1 'then add one to the count
                                c = True
                                Exit For
                            End If
                        Next j

                        ' An unseen font name grows both arrays by one slot so that names and
                        ' counts stay aligned by index; e.g. fonts "A", "A", "B" end with counts 2
                        ' and 1 in slots 1 and 2.
                        If c = False Then
                            j2 = UBound(Ftotal) + 1

                            ReDim Preserve Ftotal(j2), Fnames(j2)


                            Fnames(j2) = Drawings(CurrentDrawingIndex).ObjectArray(i).FontName
                            Ftotal(j2) = 1

                        End If

                End Select
            End If

        Next i

        FNmtotal = "File Name:  " & Drawings(CurrentDrawingIndex).FileName & vbCrLf
        FNmtotal = FNmtotal & "Units: " & GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units) & vbCrLf & vbCrLf
        FNmtotal = FNmtotal & "Layer Totals" & vbCrLf & vbCrLf

        For i = 0 To fc
            nbrline = LTrim(StrgNum(Ltotal(i)))
            ' Right-aligns each number in a 20-character field, e.g. "12.5" gets 16 leading
            ' spaces.
            tline = New String(" ", 20 - Len(nbrline))
            FNmtotal = FNmtotal & tline & nbrline & "   " & Drawings(CurrentDrawingIndex).LayerArray(i).layername & vbCrLf
        Next
        FNmtotal = FNmtotal & vbCrLf & vbCrLf & "Figure Totals" & vbCrLf & vbCrLf

        ' Overwrites the label of slot 0 only after counting, so the "Un-named" label never
        ' matches a real font name during the search.
        Fnames(0) = "Un-named"

        For i = 0 To UBound(Fnames)
            nbrline = LTrim(Ftotal(i))
            tline = New String(" ", 20 - Len(nbrline))
            FNmtotal = FNmtotal & tline & nbrline & " - " & Fnames(i) & vbCrLf
        Next i

        TextBox1.Text = FNmtotal

    End Sub

    ''' <summary>
    ''' Writes a per-object report into TextBox2, showing a cancellable progress panel when the
    ''' drawing holds more than 200 object slots.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim i, j, Strnum As Integer
        Dim ReportLine(1, 20) As String
        Dim ReportSample As String
        Dim FullNames, blanknms As String
        Dim rflag As Boolean
        Dim aline As String
        Dim TotalObjects As Integer
        Dim ReportIncrement As Single
        Dim NextReport As Single

        If onerrflag Then On Error Resume Next

        Cursor.Current = Cursors.WaitCursor

        TotalObjects = UBound(Drawings(CurrentDrawingIndex).ObjectArray)
        ' One percent of the slot count; with 1000 slots the progress bar is updated about every
        ' 10 objects.
        ReportIncrement = TotalObjects / 100 'calc % of total records

        If UBound(Drawings(CurrentDrawingIndex).ObjectArray) > 200 Then
            rflag = True
        End If

        If rflag Then
            Panel4.Left = 100
            Panel4.Top = TextBox2.Top + 10
            Panel4.Visible = True
            ProgressBar1.Value = 1
            Label5.Text = "Generating Report...  " & ProgressBar1.Value & "%"
            System.Windows.Forms.Cursor.Current = Cursors.Default
            Panel4.Refresh()
        End If

        TextBox2.Text = ""
        TextBox2.Refresh()

        ReportSample = Drawings(CurrentDrawingIndex).FileName & vbCrLf & vbCrLf
        Strnum = 30
        CancelReport = False

        For i = 10 To TotalObjects
            If Drawings(CurrentDrawingIndex).ObjectArray(i).kc > 0 Then
                ' Resets both rows to empty strings for each object, so values from the previous
                ' object cannot carry over into this one's block.
                ReDim ReportLine(1, 20)

                MakeObjectData(CurrentDrawingIndex, i, ReportLine)
                aline = ""

                blanknms = " "
                FullNames = ""

                ' Columns 0 to 19 of each row are padded or cut to 30 characters, giving a
                ' fixed-width table; column 20 is never printed. The second row starts with one
                ' extra space.
                For j = 0 To UBound(ReportLine, 2) - 1
                    aline = aline & Strings.Left(ReportLine(0, j) & "                                        ", 30)
                    blanknms = blanknms & Strings.Left(ReportLine(1, j) & "                                        ", 30)
                Next j
                FullNames = aline & vbCrLf & blanknms & vbCrLf & vbCrLf
                ReportSample = ReportSample & FullNames

                ' NextReport starts at 0 and advances by ReportIncrement each time i passes it, so
                ' the progress check runs roughly once per percent, and only when the panel is
                ' shown.
                If i > NextReport And rflag Then
                    NextReport = NextReport + ReportIncrement
                    ' DoEvents at each checkpoint lets a ButtonCancel click run and set
                    ' CancelReport; the loop then exits and the partial report built so far is
                    ' still written to TextBox2.
                    If CancelReport Then
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        System.Windows.Forms.Application.DoEvents()
                        Exit For
                    Else
                        ' i never exceeds TotalObjects, so the value stays within 0..100.
                        ProgressBar1.Value = 100 * (i / TotalObjects)
                        Label5.Text = "Generating Report...  " & ProgressBar1.Value & "%"
                        System.Windows.Forms.Application.DoEvents()
                    End If
                End If
            End If
        Next i

        TextBox2.Text = ReportSample
        If rflag Then
            Panel4.Visible = False
        End If

        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Stretches the tab control to the form with a 5-pixel left margin, then sizes each text box
    ''' and grid to fill its tab page from its current Top down.
    ''' </summary>
    Private Sub WorkSheet_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If onerrflag Then On Error Resume Next

        With TabControl1
            .Height = ClientSize.Height - (TabControl1.Top + 10)
            .Width = ClientSize.Width - 10
            .Left = 5
        End With

        With TextBox1
            .Height = TabControl1.ClientSize.Height - (TextBox1.Top + 30)
            .Width = TabControl1.ClientSize.Width - 40
            .Left = 5
        End With

        With TextBox2
            .Height = TabControl1.ClientSize.Height - (TextBox2.Top + 30)
            .Width = TabControl1.ClientSize.Width - 40
            .Left = 5
        End With

        With DataGridView1
            .Height = TabControl1.ClientSize.Height - (DataGridView1.Top + 30)
            .Width = TabControl1.ClientSize.Width - 40
            .Left = 5
        End With

        With DataGridView3
            .Height = TabControl1.ClientSize.Height - (DataGridView3.Top + 30)
            .Width = TabControl1.ClientSize.Width - 40
            .Left = 5
        End With

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Only sets the flag; Button2 notices it at its next progress checkpoint.
        CancelReport = True
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Fills DataGridView1 with one row per kc 8 object: the scaled bitmap in column 0, the object
    ''' index in column 1, and its color, coordinates and Position in columns 2 to 7.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click

        If onerrflag Then On Error Resume Next
        DataGridView1.Rows.Clear()

        ' Rows are cleared first, so repeated clicks rebuild the grid instead of appending
        ' duplicates.
        For i = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)

            If Drawings(CurrentDrawingIndex).ObjectArray(i).kc = 8 Then
                Dim j As Integer
                j = DataGridView1.Rows.Add()
                With Drawings(CurrentDrawingIndex).ObjectArray(i)
                    MakePicture(i, DataGridView1, j, 0, CurrentDrawingIndex)
                    DataGridView1.Rows(j).Cells(1).Value = i

                    DataGridView1.Rows(j).Cells(2).Value = .color
                    DataGridView1.Rows(j).Cells(3).Value = .x1
                    DataGridView1.Rows(j).Cells(4).Value = .y1
                    DataGridView1.Rows(j).Cells(5).Value = .x2
                    DataGridView1.Rows(j).Cells(6).Value = .y2
                    DataGridView1.Rows(j).Cells(7).Value = .Position

                End With

            End If

        Next i

    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click

        If onerrflag Then On Error Resume Next
        ' Only clears the grid; nothing here adds rows back.
        DataGridView3.Rows.Clear()

    End Sub

    ''' <summary>
    ''' Sets the row height to the image height.
    ''' </summary>
    Private Sub MakePicture(ByVal bmprow As Integer, ByVal dgv As DataGridView, ByVal dgvIndex As Integer, ByVal dgvColumn As Integer, ByVal DrawingIndex As Integer)
        Dim pheight As Integer
        Dim d As Single
        Dim pwidth As Integer

        Dim bmp As Bitmap = Drawings(DrawingIndex).ObjectArray(bmprow).bmp

        'This sub accepts a datagridview, the index for the new row, the index for the column and this data index. 
        'It retrieves the image from the currentlayout object data structure and assigns it to the selected datagridview
        'and positions it in row rowindex column columnindex of the datagridview.

        If Drawings(DrawingIndex).ObjectArray(bmprow).bmp IsNot Nothing Then
            ' d is height divided by width; portrait images (d > 1) are fixed at 100 pixels high,
            ' e.g. a 200x400 bitmap gives d = 2 and a 50x100 thumbnail.
            d = Drawings(DrawingIndex).ObjectArray(bmprow).bmp.Height / Drawings(DrawingIndex).ObjectArray(bmprow).bmp.Width    'calc aspect ratio of bitmap
            pwidth = dgv.Columns(1).Width    'set image width in pixels based on width of a datagridview column

            If d > 1 Then
                pheight = 100
                pwidth = pheight / d
            Else
                ' Landscape or square images take the width of column 1, whatever dgvColumn is;
                ' with a 120-pixel column, a 400x200 bitmap gives d = 0.5 and a 120x60 thumbnail.
                pheight = pwidth * d
            End If

            Using btm As New Bitmap(pwidth, pheight)
                Using gr As Graphics = Graphics.FromImage(btm)
                    gr.DrawImage(Drawings(DrawingIndex).ObjectArray(bmprow).bmp, 0, 0, pwidth, pheight)
                    dgv.Rows(dgvIndex).Height = pheight
                    ' A clone is stored because btm is disposed when the Using block ends.
                    dgv.Rows(dgvIndex).Cells(dgvColumn).Value = btm.Clone()
                End Using
            End Using
        End If

        bmp = Nothing

    End Sub

    ''' <summary>
    ''' Adds the FontName of each kc 5 object to ListBox1, skipping names already found; the list is
    ''' not cleared, so earlier entries remain.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        Dim i As Object
        Dim b As Integer

        ' i is declared As Object, so the loop counter and the array indexing go through late
        ' binding.
        For i = 10 To Drawings(CurrentDrawingIndex).ObjectArray.Length - 1

            If Drawings(CurrentDrawingIndex).ObjectArray(i).kc = 5 Then
                ' FindString matches the start of an item, ignoring case, so a name that is a
                ' prefix of an item already listed, such as "Arial" when "Arial Black" is present,
                ' is not added.
                b = ListBox1.FindString(Drawings(CurrentDrawingIndex).ObjectArray(i).FontName)
                If b < 0 Then
                    ListBox1.Items.Add(Drawings(CurrentDrawingIndex).ObjectArray(i).FontName)
                End If
            End If
        Next

    End Sub
End Class
