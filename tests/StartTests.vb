' The program's start: FormMain's Load, and a drawing named on the command line. .ci/run runs
' these in a process of their own, so the start meets the program as it is at start.
Public Class StartTests
    <Fact>
    Public Sub LoadLeavesADrawingReadyInDemoMode()
        Dim boxes As Integer
        ' The start's message boxes (licence, font) are answered by a timer.
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each m As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If m.GetType().Name = "MessageBoxForm" Then boxes += 1 : m.Close()
                                   Next
                               End Sub
            t.Start()
            Global.Gartaria.My.MyProject.Forms.FormMain.Show()
        End Using
        Assert.True(started)
        Assert.True(boxes > 0)
        Assert.True(Talrarel.DemoMode > 0)
        Assert.NotNull(Drawings(CurrentDrawingIndex).ObjectArray)
        Assert.StartsWith("Un-Titled", Drawings(CurrentDrawingIndex).FileName)
        Assert.Equal(1, MasterRow)
        Assert.Equal(1, MasterCol)
        Assert.Equal("Edit Freehand", ToolSetup.ToolName)
        ' The plan view takes drops (a figure dragged from the Library list).
        Assert.True(Global.Gartaria.My.MyProject.Forms.FormMain.PictureBox1.AllowDrop)
        Global.Gartaria.My.MyProject.Forms.FormMain.Hide()
    End Sub

    <Fact>
    Public Sub DrawingNamedOnTheCommandLineOpens()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "gartaria-start")
        Directory.CreateDirectory(dir)
        Dim name As String = Path.Combine(dir, "startdrawing.crw")
        onerrflag = True
        NewDrawing(7, False)
        WriteDrawing(name, 7)
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Gartaria.exe")
        Dim p As Process = Process.Start(New ProcessStartInfo("mono", """" & exe & """ """ & name & """") With {.UseShellExecute = False})
        Dim found As Boolean
        Try
            ' The start's message boxes are answered with Enter until the window shows the name.
            For i = 1 To 60
                Threading.Thread.Sleep(1000)
                Dim s As Process = Process.Start(New ProcessStartInfo("xdotool", "search --name startdrawing") With {.UseShellExecute = False, .RedirectStandardOutput = True})
                found = s.StandardOutput.ReadToEnd().Trim() <> ""
                s.WaitForExit()
                If found Then Exit For
                Process.Start(New ProcessStartInfo("xdotool", "search --name ""Talrarel Startup Message"" windowfocus key Return") With {.UseShellExecute = False}).WaitForExit()
            Next
        Finally
            p.Kill()
        End Try
        Assert.True(found)
    End Sub
End Class
