Option Strict Off
Option Explicit On

Partial Public Class FormMain

    ''' <summary>
    ''' The start: InitializeTalrarel (licence, symbols, cursors, fonts), the splash, the saved
    ''' settings, the caption bar and the first drawing, an empty one or the one named on the
    ''' command line.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' InitializeTalrarel checks that the preferred font of the settings is installed.
        Talrarel.FontName = My.Settings.FontName
        InitializeTalrarel()
        If onerrflag Then On Error Resume Next
        ' The splash comes after the start messages: under Mono a form does not close while a
        ' message box is open, and the splash closes itself after its worker.
        StartUp.Show()
        Application.DoEvents()
        CopyMySettings(False)
        With Talrarel
            .CrBackColorDark = Color.DimGray
            .CrBackColorLight = Color.Gainsboro
            .CrTextColor = Color.White
            .CrToolBarHeader = Color.SteelBlue
            .SymbolsToolBarRadius = 10
            .SymbolsToolBarRows = 5
            .SymbolsToolBarcols = 21
            .DrawingTabPageHeaderWidth = 20
        End With
        Controls.Add(CloseBBar)
        CloseBBar.BringToFront()
        AddHandler CloseBBar.SelectionChanged, AddressOf tbSelectionChanged
        AddHandler tText1.Closed, AddressOf tText1_Closed
        SaveSettingsOnExitToolStripMenuItem.Checked = Talrarel.SaveSetupOnExit
        ScrollBarsToolStripButton.Checked = My.Settings.ScrollBars
        ' The tool strips above, the dimension and coordinate strips below, the views between.
        Panel1.Dock = DockStyle.Top
        Panel5.Dock = DockStyle.Bottom
        PanelMain.Dock = DockStyle.Fill
        PanelMain.BringToFront()
        ' Mono first lays this strip out too narrow and leaves its last buttons off it until the next layout.
        ToolStripLabels.PerformLayout()
        PictureBox1.Visible = True
        PictureBox1.AllowDrop = True
        DrawingToolBar.Visible = True
        DrawingToolBar.BringToFront()

        MasterRow = 1 : MasterCol = 1 : LastToolMasterCol(1) = 1
        If StartupCommand <> "" Then
            DrawingOpen(IIf(LCase(Strings.Right(StartupCommand, 4)) = ".dxf", 1, 0), StartupCommand)
        Else
            DrawingOpen(0, GetNewDrawingName())
        End If
        started = True
        ' The drawing buffers must exist before the first redraw.
        SaveBackgrounds()
        ' The side views menu item turns the saved side views on or off and lays out the views.
        SideViewsToolStripMenuItem.Checked = Not Talrarel.Multiview
        SideViewsToolStripMenuItem_Click(Nothing, Nothing)
        FormMainResize(True)
        SetupLayersStyles(CurrentDrawingIndex)
        SetupDrawingTreeOrClear()
        MasterControl(True)
        SetupCursor()
    End Sub

    Private Sub FormMain_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If onerrflag Then On Error Resume Next
        ' Shift and Control change what auto-find shows; every other key goes to the key commands.
        If e.KeyCode = Keys.ShiftKey Or e.KeyCode = Keys.ControlKey Then
            DrawAutoFind(ModifierKeys)
        Else
            KeyHandler(e)
        End If
    End Sub

    Private Sub FormMain_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp
        If onerrflag Then On Error Resume Next
        If e.KeyCode = Keys.ShiftKey Or e.KeyCode = Keys.ControlKey Then DrawAutoFind(ModifierKeys)
    End Sub

    ''' <summary>Form1_Resize lays out without redrawing; the drawing is redrawn once the resize ends.</summary>
    Private Sub FormMain_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        FormMainResize(True)
    End Sub

    Private Sub PictureBox2_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.MouseLeave
        If onerrflag Then On Error Resume Next
        Talrarel.SymbolsMouseRect = Rectangle.Empty
        PictureBox2.Invalidate()
    End Sub

End Class
