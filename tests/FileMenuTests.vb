' The File menu: its handlers run as the menu calls them; a timer answers their file dialogs,
' questions and the DXF units dialog.
Public Class FileMenuTests
    Private Shared ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "gartaria-filemenu")).FullName
    Private shown As New List(Of String)

    Private Shared Sub Menu(name As String, ParamArray args() As Object)
        If args.Length = 0 Then args = {Nothing, EventArgs.Empty}
        GetType(FormMain).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Global.Gartaria.My.MyProject.Forms.FormMain, args)
    End Sub

    Private Shared Iterator Function All(c As Control) As IEnumerable(Of Control)
        For Each k As Control In c.Controls
            Yield k
            For Each k2 In All(k) : Yield k2 : Next
        Next
    End Function

    ' Each file dialog gets the next answer typed as its file name, each message box the next
    ' answer as the button pressed (its title is noted in shown); the units dialog gets Inches.
    Private Function Answer(ParamArray answers() As String) As Timer
        Dim queue As New Queue(Of String)(answers)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Not f.Visible OrElse Not f.Modal Then Continue For
                                   If TypeOf f Is ConvertUnits Then
                                       CType(f, ConvertUnits).ComboBox1.SelectedIndex = 1
                                       f.DialogResult = DialogResult.OK
                                       Continue For
                                   End If
                                   Dim a As String = If(queue.Count > 0, queue.Dequeue(), "OK")
                                   Dim name = All(f).OfType(Of ComboBox).FirstOrDefault(Function(b) b.DropDownStyle = ComboBoxStyle.DropDown)
                                   If name Is Nothing Then shown.Add(f.Text) Else name.Text = a
                                   All(f).OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = a OrElse (name IsNot Nothing AndAlso {"Open", "Save"}.Contains(b.Text.Replace("&", ""))))?.PerformClick()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ' A line, an arc and a text on two layers, in the current drawing.
    Private Shared Sub Draw()
        With Drawings(CurrentDrawingIndex)
            ReDim Preserve .ObjectArray(12)
            ReDim .LayerArray(1)
            .LayerArray(0).layername = "Track" : .LayerArray(1).layername = "Yard"
            .LayerArray(0).Visible = 1 : .LayerArray(1).Visible = 1
            .ObjectArray(10).kc = 1 : .ObjectArray(10).x1 = 1 : .ObjectArray(10).y1 = 2 : .ObjectArray(10).x2 = 6 : .ObjectArray(10).y2 = 4
            .ObjectArray(11).kc = 2 : .ObjectArray(11).layer = 1 : .ObjectArray(11).x3 = 8 : .ObjectArray(11).y3 = 3 : .ObjectArray(11).radius = 2
            .ObjectArray(11).betapc = CSng(Math.PI / 2) : .ObjectArray(11).betapt = 0
            .ObjectArray(12).kc = 5 : .ObjectArray(12).layer = 1 : .ObjectArray(12).text = "Yard" : .ObjectArray(12).x1 = 3 : .ObjectArray(12).y1 = 5 : .ObjectArray(12).FontSize = 0.5
            For i = 10 To 12 : .ObjectArray(i).Position = i : Next
            .SaveFlag = True
        End With
    End Sub

    Private Shared Function Found(kc As Short) As ObjectType()
        Return Drawings(CurrentDrawingIndex).ObjectArray.Where(Function(o) o.kc = kc).ToArray()
    End Function

    ' The program's start routines, as FormMain's Load runs them, if it has not run (FormMain stays
    ' unshown: StartTests shows it first).
    Private Sub Start()
        onerrflag = True
        If MaxOpenDrawings = 0 Then
            Using Answer() : InitializeTalrarel() : CopyMySettings(False) : End Using
        End If
        shown.Clear()
    End Sub

    <Fact>
    Public Sub NewSaveCloseOpenAndRecentFiles()
        Start()
        Dim name As String = Path.Combine(Dir, "drawn.crw")
        File.Delete(name)
        Menu("NewToolStripMenuItem_Click")
        Dim d As Integer = CurrentDrawingIndex
        Assert.StartsWith("Un-Titled", Drawings(d).FileName)
        Draw()
        ' Save of a new drawing asks its name.
        Using Answer(name) : Menu("SaveToolStripMenuItem_Click") : End Using
        Assert.True(File.Exists(name))
        Assert.Equal(name, Drawings(d).FileName)
        Assert.False(Drawings(d).SaveFlag)
        Assert.Equal(name, Talrarel.FilesOpened(1))
        Assert.Equal("&1 " & name, Global.Gartaria.My.MyProject.Forms.FormMain.File1ToolStripMenuItem.Text)
        ' Close asks to save a changed drawing; Cancel keeps it, No closes it.
        Drawings(d).SaveFlag = True
        Using Answer("Cancel") : Menu("CloseToolStripMenuItem_Click") : End Using
        Assert.Equal(name, Drawings(d).FileName)
        Using Answer("No") : Menu("CloseToolStripMenuItem_Click") : End Using
        Assert.Equal(2, shown.Count)
        Assert.DoesNotContain(Drawings.Take(MaxOpenDrawings + 1), Function(x) x.FileName = name)
        Using Answer(name) : Menu("OpenToolStripMenuItem_Click") : End Using
        Assert.Equal(name, Drawings(CurrentDrawingIndex).FileName)
        Assert.Equal(3, Found(1).Length + Found(2).Length + Found(5).Length)
        Assert.Equal("Yard", Found(5)(0).text)
        Assert.Equal("Yard", Drawings(CurrentDrawingIndex).LayerArray(1).layername)
        Menu("CloseToolStripMenuItem_Click")
        Menu("File1ToolStripMenuItem_Click")
        Assert.Equal(name, Drawings(CurrentDrawingIndex).FileName)
        Menu("CloseToolStripMenuItem_Click")
    End Sub

    <Fact>
    Public Sub ExitAsksToSaveAndCancelStaysOpen()
        Start()
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Dim e As New ComponentModel.CancelEventArgs
        Using Answer("Cancel") : Menu("Form1_Closing", Nothing, e) : End Using
        Assert.True(e.Cancel)
        Assert.Single(shown)
        Drawings(CurrentDrawingIndex).SaveFlag = False
    End Sub

    <Fact>
    Public Sub DxfExportedIsImportedWithTheSameObjectsAndLayers()
        Start()
        Dim name As String = Path.Combine(Dir, "drawn.dxf")
        File.Delete(name)
        Menu("NewToolStripMenuItem_Click")
        Draw()
        Using Answer(name) : Menu("ExportAsDXFToolStripMenuItem_Click") : End Using
        Assert.Contains("LAYER| 70|     2|", String.Join("|", File.ReadAllLines(name)))
        Drawings(CurrentDrawingIndex).SaveFlag = False
        Menu("CloseToolStripMenuItem_Click")
        Using Answer(name) : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        Assert.Equal({"Track", "Yard"}, Drawings(CurrentDrawingIndex).LayerArray.Select(Function(l) l.layername))
        Dim line As ObjectType = Found(1).Single(), arc As ObjectType = Found(2).Single(), text As ObjectType = Found(5).Single()
        Assert.Equal({1.0F, 2, 6, 4, 0}, {line.x1, line.y1, line.x2, line.y2, line.layer}.Select(Function(v) CSng(Math.Round(v, 4))))
        Assert.Equal({8.0F, 3, 2, 1}, {arc.x3, arc.y3, arc.radius, arc.layer}.Select(Function(v) CSng(Math.Round(v, 4))))
        Assert.Equal(Math.PI / 2, arc.betapc, 4)
        Assert.Equal(0, arc.betapt, 4)
        Assert.Equal("Yard", text.text)
        Assert.Equal({3.0F, 5, 1}, {text.x1, text.y1, text.layer}.Select(Function(v) CSng(Math.Round(v, 3))))
        Menu("CloseToolStripMenuItem_Click")
    End Sub

    <Fact>
    Public Sub DxfExportKeepsTheLineTypesOfTheStyles()
        Start()
        Dim name As String = Path.Combine(Dir, "styles.dxf")
        File.Delete(name)
        Menu("NewToolStripMenuItem_Click")
        Draw()
        ' The arc keeps the solid style 0, the line takes a new dashed style.
        CreateNewStyle(CurrentDrawingIndex, "Dashed", 1)
        Drawings(CurrentDrawingIndex).ObjectArray(10).Style = 1
        Using Answer(name) : Menu("ExportAsDXFToolStripMenuItem_Click") : End Using
        Drawings(CurrentDrawingIndex).SaveFlag = False
        Menu("CloseToolStripMenuItem_Click")
        Using Answer(name) : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        With Drawings(CurrentDrawingIndex)
            Assert.Equal({1S, 0S}, {.StyleArray(Found(1).Single().Style).LineStyle, .StyleArray(Found(2).Single().Style).LineStyle})
        End With
        Menu("CloseToolStripMenuItem_Click")
    End Sub

    ' An imported DXF takes the .crw name, so Save writes the drawing beside the DXF.
    <Fact>
    Public Sub SaveAfterDxfImportWritesACrwBesideTheDxfThatIsThenOpen()
        Start()
        Dim name As String = Path.Combine(Dir, "sample.dxf"), crw As String = Path.Combine(Dir, "sample.crw")
        File.Copy(Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "sample.dxf")), name, True)
        File.Delete(crw)
        Dim dxf() As Byte = File.ReadAllBytes(name)
        Using Answer(name) : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        Assert.Equal(crw, Talrarel.FilesOpened(1))
        Menu("SaveToolStripMenuItem_Click")
        Assert.Equal(dxf, File.ReadAllBytes(name))
        Assert.StartsWith("Talrarel Drawing", File.ReadAllLines(crw)(0))
        ' Imported again while that drawing is open, it is said to be open already.
        Using Answer(name) : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        Assert.Single(shown)
        Assert.Single(Drawings.Where(Function(d) d.FileName = crw))
        Menu("CloseToolStripMenuItem_Click")
    End Sub

    <Fact>
    Public Sub DxfFromAnotherProgramImports()
        Start()
        Dim name As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "sample.dxf"))
        Using Answer(name) : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        ' The line and the closed polyline's three sides; the arc and the circle; the text.
        Assert.Equal(4, Found(1).Length)
        Assert.Equal(2, Found(2).Length)
        Assert.Equal("Station", Found(5).Single().text)
        Assert.Equal("TRACK", Drawings(CurrentDrawingIndex).LayerArray(Found(1)(0).layer).layername)
        Assert.Equal(10.0F, Found(1).Max(Function(o) o.x2), 4)
        Assert.Equal(5.0F, Found(2)(0).radius, 4)
        Menu("CloseToolStripMenuItem_Click")
    End Sub

    ' An entity without a linetype takes its layer's: TRACK, the first layer, is DASHED; YARD names
    ' none and so gives style 0 (CONTINUOUS), as does every layer once the file's layers name none.
    ' A closed polyline's closing side keeps the polyline's layer and style.
    <Fact>
    Public Sub DxfEntityWithoutLineTypeTakesItsLayers()
        Start()
        Dim name As String = Path.Combine(Dir, "layers.dxf")
        Dim dxf As String = File.ReadAllText(Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data", "layers.dxf")))
        File.WriteAllText(name, dxf)
        Using Answer(name) : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        Assert.Empty(shown)
        ' Rows 11 and 12 are the line on TRACK and the one on YARD, rows 13 to 15 the sides of the
        ' closed polyline on TRACK; the three sides of the block's closed polyline on YARD,
        ' inserted on layer 0, follow.
        With Drawings(CurrentDrawingIndex)
            Assert.Equal({1S, 0S}, {.StyleArray(.ObjectArray(11).Style).LineStyle, .StyleArray(.ObjectArray(12).Style).LineStyle})
            Assert.Equal({"TRACK 1", "TRACK 1", "TRACK 1"}, {13, 14, 15}.Select(Function(i) .LayerArray(.ObjectArray(i).layer).layername & " " & .StyleArray(.ObjectArray(i).Style).LineStyle))
            Assert.Equal(3, Found(1).Skip(5).Count)
            Assert.All(Found(1).Skip(5), Sub(o) Assert.Equal("YARD", .LayerArray(o.layer).layername))
        End With
        Menu("CloseToolStripMenuItem_Click")
        ' With layer 0's linetype gone, the last one the layers name is TRACK's DASHED; the block's
        ' sides still take YARD's.
        File.WriteAllText(name, dxf.Replace("  6" & vbCrLf & "CONTINUOUS" & vbCrLf, ""))
        Using Answer(name) : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        With Drawings(CurrentDrawingIndex)
            Assert.All(Found(1).Skip(5), Sub(o) Assert.Equal(0S, .StyleArray(o.Style).LineStyle))
        End With
        Menu("CloseToolStripMenuItem_Click")
        File.WriteAllText(name, dxf.Replace("  6" & vbCrLf & "DASHED" & vbCrLf, "").Replace("  6" & vbCrLf & "CONTINUOUS" & vbCrLf, ""))
        Using Answer(name) : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        Assert.Empty(shown)
        With Drawings(CurrentDrawingIndex)
            Assert.Equal({0S, 0S}, {.StyleArray(.ObjectArray(11).Style).LineStyle, .StyleArray(.ObjectArray(12).Style).LineStyle})
        End With
        Menu("CloseToolStripMenuItem_Click")
    End Sub

    <Fact>
    Public Sub MergeReadsA953Export()
        Start()
        Dim name As String = Path.Combine(Dir, "old.crw")
        File.Delete(name)
        Menu("NewToolStripMenuItem_Click")
        Draw()
        Using Answer(name) : Menu("ExportAsGartaria53ToolStripMenuItem_Click") : End Using
        Drawings(CurrentDrawingIndex).SaveFlag = False
        Menu("CloseToolStripMenuItem_Click")
        Menu("NewToolStripMenuItem_Click")
        Using Answer(name) : Menu("MergeGartariaToolStripMenuItem_Click") : End Using
        Assert.Equal(3, Found(1).Length + Found(2).Length + Found(5).Length)
        Assert.Equal("Yard", Drawings(CurrentDrawingIndex).LayerArray(Found(5)(0).layer).layername)
        Assert.True(Drawings(CurrentDrawingIndex).SaveFlag)
        Assert.Empty(shown)
        Drawings(CurrentDrawingIndex).SaveFlag = False
        Menu("CloseToolStripMenuItem_Click")
        ' With a second file that is no drawing, the first is merged and the drawing is still marked changed.
        Dim notes As String = Path.Combine(Dir, "notes.crw")
        File.WriteAllText(notes, "12,13" & vbCrLf & "no drawing")
        Menu("NewToolStripMenuItem_Click")
        Using Answer("""old.crw"" ""notes.crw""") : Menu("MergeGartariaToolStripMenuItem_Click") : End Using
        Assert.Equal(3, Found(1).Length + Found(2).Length + Found(5).Length)
        Assert.Contains("Import - Merge", shown)
        Assert.True(Drawings(CurrentDrawingIndex).SaveFlag)
        Drawings(CurrentDrawingIndex).SaveFlag = False
        Menu("CloseToolStripMenuItem_Click")
    End Sub

    <Fact>
    Public Sub ForeignFileIsRefusedByImportDxf()
        Start()
        Dim name As String = Path.Combine(Dir, "notes.dxf")
        File.WriteAllText(name, "12,13" & vbCrLf & "no drawing")
        Using Answer(name, "OK") : Menu("ImportDXFToolStripMenuItem_Click") : End Using
        Assert.Equal({"DXF Import"}, shown)
        Assert.StartsWith("Un-Titled", Drawings(CurrentDrawingIndex).FileName)
    End Sub

    ' File > New starts its drawing with no undo of the drawing open before it.
    <Fact>
    Public Sub NewDrawingTakesNoUndoOfTheDrawingBefore()
        Start()
        Menu("NewToolStripMenuItem_Click")
        SaveUndoAction("Line Freehand")
        Menu("NewToolStripMenuItem_Click")
        Assert.Empty(UndoDrawings)
        Menu("CloseToolStripMenuItem_Click")
        Menu("CloseToolStripMenuItem_Click")
    End Sub
End Class
