' The editing tools as the program runs them: MasterControl with the tool's column and the press
' points a user gives, the toolbar and Edit menu handlers, the object grid, undo and redo.
Public Class EditingTests
    Private Shared ReadOnly fm As FormMain = Global.Gartaria.My.MyProject.Forms.FormMain

    ' Drawing 1 in a 24-unit view: rows 10 (0,0)-(4,0), 11 (2,-3)-(2,3), 12 (12,-2)-(12,6),
    ' 13 (6,-3)-(6,-1), 14 (4,1)-(8,3) and the text "Yard" (row 15); layers 0 and 1.
    Private Shared Sub MakeDrawing()
        ' The program's start (its licence message is answered) when no test has shown it yet.
        If Not started Then
            Using Answer(New List(Of String)) : fm.Show() : fm.Hide() : End Using
        End If
        onerrflag = True
        NewDrawing(1, False)
        CurrentDrawingIndex = 1
        MouseDownViewType = 0 : NoFindRow = 0 : NoFindFigure = 0 : enterflag = 0
        MouseDownShift = 0 : MouseUpShift = 0 : endpointflag = 0 : PicDragged = 0 : DragResetRow = 0
        HighlightObject = 0 : DragObjectRow = 0
        UndoDrawings.Clear() : RedoDrawings.Clear()
        With Drawings(1)
            .DrawScreen.CRScale = 24 : .DrawScreen.SnapOffOn = 0
            ReDim Preserve .LayerArray(1)
            .LayerArray(1).layername = "Yard" : .LayerArray(1).Visible = 1 : .LayerArray(1).DisplayIndex = 1
        End With
        Dim l As ObjectType, row As Integer
        For Each p In {({0, 0, 4, 0}), ({2, -3, 2, 3}), ({12, -2, 12, 6}), ({6, -3, 6, -1}), ({4, 1, 8, 3})}
            l.kc = 1 : l.x1 = p(0) : l.y1 = p(1) : l.x2 = p(2) : l.y2 = p(3)
            SaveObject(l, 0, row, False, "", False, 1)
        Next
        Dim t As ObjectType
        t.kc = 5 : t.text = "Yard" : t.x1 = 2 : t.y1 = 8 : t.FontSize = 0.5 : t.FontName = "DejaVu Sans"
        SaveObject(t, 0, row, False, "", False, 1)
    End Sub

    ' The tool as its toolbar button starts it.
    Private Shared Sub Tool(col As Integer)
        MasterRow = 1 : MasterCol = col
        HighlightObject = 0 : DragObjectRow = 0 : FoundObjectRow = 0
        MasterControl(True)
    End Sub

    ' A left press at (x, y) as MouseMasterDown hands it to MasterControl.
    Private Shared Sub Press(x As Single, y As Single)
        FindMouseDownX = x : FindMouseDownY = y : CursorX = x : CursorY = y
        StartMouseDownX = x : StartMouseDownY = y : MouseDownX = x : MouseDownY = y
        MouseUpDown = 1
        MasterControl(False)
    End Sub

    Private Shared Sub Handler(name As String, ParamArray args() As Object)
        If args.Length = 0 Then args = {Nothing, EventArgs.Empty}
        GetType(FormMain).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(fm, args)
    End Sub

    ' Answers each input box with the next text and Ok; message boxes are closed and noted.
    Private Shared Function Answer(seen As List(Of String), ParamArray texts() As String) As Timer
        Dim queue As New Queue(Of String)(texts)
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Not f.Visible OrElse f Is fm Then Continue For
                                   Dim box = f.Controls.OfType(Of TextBox).FirstOrDefault()
                                   If box Is Nothing Then seen.Add(f.Text) : f.Close() : Continue For
                                   box.Text = If(queue.Count > 0, queue.Dequeue(), "")
                                   f.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "").ToUpper = "OK").PerformClick()
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    Private Shared Function Obj(row As Integer) As ObjectType
        Return Drawings(1).ObjectArray(row)
    End Function

    Private Shared Function Members(fig As Integer) As Integer()
        Dim rows(0) As Integer
        GetObjects(1, fig, rows)
        Return rows.Skip(1).ToArray
    End Function

    <Fact>
    Public Sub MoveDragsThePickedObjectAndUndoRedoRestoreIt()
        MakeDrawing()
        Tool(1)
        Press(12, 3)
        Assert.Equal(12, HighlightObject)
        ' Released 3 to the right and 1 up after a drag.
        CursorX = 15 : CursorY = 4
        MasterControl(False)
        Assert.Equal({15.0!, -1.0!, 7.0!}, {Obj(12).x1, Obj(12).y1, Obj(12).y2})
        UndoAction(False)
        Assert.Equal({12.0!, -2.0!}, {Obj(12).x1, Obj(12).y1})
        UndoAction(True)
        Assert.Equal({15.0!, -1.0!}, {Obj(12).x1, Obj(12).y1})
        Assert.Empty(RedoDrawings)
    End Sub

    <Fact>
    Public Sub CopyToolMakesOneCopyAtThePickedOffsetAndStartsOver()
        MakeDrawing()
        Tool(3)
        Press(12, 3)
        Press(14, 3)
        Assert.Equal(16, UBound(Drawings(1).ObjectArray))
        Assert.Equal({14.0!, 14.0!, -2.0!, 6.0!}, {Obj(16).x1, Obj(16).x2, Obj(16).y1, Obj(16).y2})
        ' The tool starts over: the next press picks anew, nothing is acted on at once.
        Assert.Equal({3, 1, 0}, {MasterCol, ToolSetup.CommandStep, HighlightObject})
        ' Shift on a figure's member copies the whole figure from that member's picked end.
        Tool(15) : Press(12, 3) : Press(6, -2)
        Tool(3)
        MouseDownShift = 1 : Press(12, 5)
        MouseDownShift = 0 : Press(20, 10)
        Dim copy = Drawings(1).ObjectArray.ToList().FindLastIndex(Function(o) o.kc = 1 And o.x1 = o.x2 And o.y2 - o.y1 = 8)
        Assert.Equal({20.0!, 2.0!, 10.0!}, {Obj(copy).x1, Obj(copy).y1, Obj(copy).y2})
    End Sub

    <Fact>
    Public Sub RotateToolTurnsTheObjectAboutThePickedEnd()
        MakeDrawing()
        Dim seen As New List(Of String)
        Tool(6)
        Using Answer(seen, "90")
            Press(12, 6)
        End Using
        ' A quarter turn counterclockwise about (12, 6) takes (12, -2) to (20, 6).
        Dim o = Obj(12)
        Assert.Equal({12.0!, 6.0!}, {o.x1, o.y1})
        Assert.InRange(o.x2, 19.999!, 20.001!) : Assert.InRange(o.y2, 5.999!, 6.001!)
    End Sub

    <Fact>
    Public Sub DeleteToolDeletesEachPickedObjectAndStays()
        MakeDrawing()
        Tool(2)
        Press(12, 3)
        Press(2, 2)
        Assert.Equal({0S, 0S, 1S}, {Obj(12).kc, Obj(11).kc, Obj(10).kc})
        Assert.Equal(2, MasterCol)
    End Sub

    <Fact>
    Public Sub FigureCreateAddsEachPickAndRemoveFromTakesThePickedMember()
        MakeDrawing()
        Tool(15)
        Press(12, 3)
        Press(6, -2)
        Press(0.5, 0)
        Dim fig As Integer = Array.FindIndex(Drawings(1).ObjectArray, Function(o) o.kc = 6)
        Assert.Equal({12, 13, 10}, Members(fig))
        ' The first pick of Remove From fixes the figure; the next one is taken out.
        Tool(16)
        Assert.Equal(0, FigureCreateObjectRow)
        Press(12, 3)
        Press(6, -2)
        Assert.Equal({12, 10}, Members(fig))
        ' Delete Figure Definition on the highlighted figure keeps its members.
        HighlightObject = fig : DragObjectRow = fig : MasterCol = 17
        MasterControl(False)
        Assert.Equal(0S, Obj(fig).kc)
        Assert.Equal(1S, Obj(12).kc)
    End Sub

    <Fact>
    Public Sub ObjectGridChangesLayerAndFont()
        MakeDrawing()
        Dim rowOf = Function(caption As String) fm.DgvObject.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = caption).Index
        SetUpObjectDGV(10)
        fm.DgvObject.SaveObjectProperty(4, 1, "", rowOf("Layer"))
        Assert.Equal(1S, Obj(10).layer)
        SetUpObjectDGV(15)
        fm.DgvObject.SaveObjectProperty(4, 0, "DejaVu Serif", rowOf("Font Name"))
        Assert.Equal("DejaVu Serif", Obj(15).FontName)
    End Sub

    <Fact>
    Public Sub ObjectGridLengthOfARisingArcKeepsItsGrade()
        MakeDrawing()
        ' A quarter turn of radius 5 about (0, 0), from (0, 5) to (5, 0), rising 2.
        Dim a As ObjectType, row As Integer
        a.kc = 2 : a.radius = 5 : a.betapc = CSng(Math.PI / 2) : a.y1 = 5 : a.x2 = 5 : a.z2 = 2
        SaveObject(a, 0, row, False, "", False, 1)
        SetUpObjectDGV(row)
        Dim length As Integer = fm.DgvObject.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "Length (xyz)").Index
        ' Twice the length (xyz) is a half turn, ending at (0, -5) and rising 4.
        fm.DgvObject.SaveObjectProperty(2, 2 * Math.Sqrt((2.5 * Math.PI) ^ 2 + 4), "", length)
        Assert.Equal(-5.0!, Obj(row).y2, 3)
        Assert.Equal(4.0!, Obj(row).z2, 3)
    End Sub

    <Fact>
    Public Sub CopyToClipboardAndPasteDropAnEqualObject()
        MakeDrawing()
        Tool(1)
        Press(12, 3)
        ' Both act only while the drawing has the focus.
        fm.Show()
        Dim focus = Sub()
                        For i = 1 To 20
                            fm.Activate() : fm.PictureBox1.Focus() : Application.DoEvents()
                            If fm.PictureBox1.Focused Then Exit For
                            Threading.Thread.Sleep(50)
                        Next
                    End Sub
        focus()
        Handler("CopyToClipboardMenuItem_Click")
        focus()
        Handler("PasteMenuItem_Click")
        fm.Hide()
        Assert.Equal(16, UBound(Drawings(1).ObjectArray))
        Dim o = Obj(16)
        Assert.Equal(1S, o.kc)
        Assert.Equal(o.x1, o.x2)
        Assert.Equal(8.0!, o.y2 - o.y1)
    End Sub

    ' An entered object number reaches the tool through FoundObjectRow (enterflag); text and
    ' numbers below 10 are refused.
    <Fact>
    Public Sub InputObjectNumberSelectsTheRowAndRefusesText()
        MakeDrawing()
        Dim seen As New List(Of String)
        Tool(1)
        For Each refused In {"abc", "9"}
            seen.Clear()
            Using Answer(seen, refused)
                Handler("InputObjectNumberToolStripMenuItem_Click")
            End Using
            Assert.Equal(0, HighlightObject)
            Assert.Contains("Object Input Error", seen)
        Next
        ' Row 10 holds the drawing's first object.
        For Each row In {10, 11}
            Using Answer(seen, CStr(row))
                Handler("InputObjectNumberToolStripMenuItem_Click")
            End Using
            Assert.Equal({row, row}, {HighlightObject, DragObjectRow})
        Next
    End Sub

    ' A Shift press finds its object before MasterControl; Extend then meets that object.
    <Fact>
    Public Sub ExtendWithShiftEndsTheLineWhereItMeetsTheObject()
        MakeDrawing()
        Tool(25)
        Press(6, -1.1)
        MouseDownShift = 1
        FindMouseDownX = 7 : FindMouseDownY = 2.5
        FindObject(5, 1, exitflag)
        Press(7, 2.5)
        MouseDownShift = 0
        Dim o = Obj(13)
        Assert.Equal({6.0!, -3.0!, 6.0!}, {o.x1, o.y1, o.x2})
        Assert.InRange(o.y2, 1.999!, 2.001!)
    End Sub

    ' Extend meets a line that crosses it on the y axis, where both lines have the intercept -1.
    <Fact>
    Public Sub ExtendMeetsALineCrossingOnTheYAxis()
        MakeDrawing()
        Dim l As ObjectType, row As Integer
        l.kc = 1 : l.x1 = -1 : l.y1 = 0 : l.x2 = 1 : l.y2 = -2
        SaveObject(l, 0, row, False, "", False, 1)
        Tool(25)
        Press(4.2, 1.1)
        MouseDownShift = 1
        FindMouseDownX = 0.5 : FindMouseDownY = -1.5
        FindObject(5, 1, exitflag)
        Press(0.5, -1.5)
        MouseDownShift = 0
        Dim o = Obj(14)
        Assert.Equal({8.0!, 3.0!}, {o.x1, o.y1})
        Assert.InRange(o.x2, -0.001!, 0.001!) : Assert.InRange(o.y2, -1.001!, -0.999!)
    End Sub

    ' Divide at Intersection splits a line drawn right to left where the other line crosses it.
    <Fact>
    Public Sub DivideAtIntersectionSplitsALineDrawnRightToLeft()
        MakeDrawing()
        Dim l = Obj(10), row As Integer = 10
        l.x1 = 4 : l.x2 = 0
        SaveObject(l, 1, row, False, "", False, 1)
        Tool(23)
        Press(1, 0)
        Press(2, 2)
        Assert.Equal(16, UBound(Drawings(1).ObjectArray))
        Dim a = Obj(10), b = Obj(16)
        Assert.Equal({0.0!, 4.0!}, {a.x1, b.x1})
        Assert.InRange(a.x2, 1.999!, 2.001!) : Assert.InRange(b.x2, 1.999!, 2.001!)
    End Sub

    ' The toolbar remembers the tool before the current one for the pop-up's Last Tool button.
    <Fact>
    Public Sub PopUpOffersTheToolUsedBefore()
        MakeDrawing()
        Dim click = Sub(i As Integer) Handler("ToolBar_CADedit_ButtonClick", Nothing, New ToolBarButtonClickEventArgs(fm.ToolBar_CADedit.Buttons(i)))
        click(10)
        click(0)
        Assert.Equal(11, LastMasterCol)
        Press(12, 3)
        DrawPopupToolbar()
        Assert.Equal("Last Tool: Divide Into Segments", fm.PopupToolbarLast.ToolTipText)
    End Sub

    ' A click on a handle of the selected object that does not move it leaves Delete acting on it.
    <Fact>
    Public Sub DeleteActsAfterAClickOnAHandle()
        MakeDrawing()
        Tool(1)
        Press(12, 3)
        Dim h = HandleArray(0)
        Handler("MouseMasterDown", 0, CInt(MouseButtons.Left), h.x + 0.01!, h.y - 0.01!, 0!)
        Handler("MouseMasterUp", 0, h.x + 0.01!, h.y - 0.01!, 0!)
        Handler("ToolBar_CADedit_ButtonClick", Nothing, New ToolBarButtonClickEventArgs(fm.ToolBar_CADedit.Buttons(1)))
        Assert.Equal(0S, Obj(12).kc)
    End Sub

    ' Divide at Spacing refuses a spacing longer than the object, leaving it and the undo list as
    ' they were, and asks again with its message.
    <Fact>
    Public Sub DivideAtSpacingAsksAgainForASpacingLongerThanTheObject()
        MakeDrawing()
        Dim typed As New Queue(Of String)({"20", "3"})
        Dim shown As String = ""
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each tb In Application.OpenForms.OfType(Of InputToolbar)().Where(Function(f) f.Visible).ToList()
                                       If typed.Count = 1 Then shown = tb.Label4.Text
                                       If typed.Count > 0 Then tb.TextFtIn1.Text = typed.Dequeue() : tb.Button1.PerformClick() Else tb.Button2.PerformClick()
                                   Next
                               End Sub
            t.Start()
            Tool(12)
            Press(1, 0)
        End Using
        Assert.Empty(typed)
        Assert.Equal("Spacing entered is beyond the length of the Object.", shown)
        Assert.Single(UndoDrawings)
    End Sub
End Class
