' The interface helpers: cursor codes and the input toolbar.
Public Class InterfaceTests
    <Fact>
    Public Sub PointerCodePicksItsCursor()
        ' This is the default FormMain from My.Forms, and the cursor SetMousePointer chooses is
        ' read back from its picture boxes.
        Dim main As FormMain = Gartaria.My.MyProject.Forms.FormMain
        ' Three distinct stock cursors go into CRCursors, so Assert.Same can tell which field each
        ' code picked.
        CRCursors.OrthoCursor = Cursors.SizeAll
        CRCursors.HandCursor = Cursors.Hand
        CRCursors.LengthAngleCursor = Cursors.UpArrow
        SetMousePointer(OrthoCursor)
        Assert.Same(Cursors.SizeAll, main.PictureBox1.Cursor)
        ' The pan code is checked on PictureBoxSideLeft, not on PictureBox1.
        SetMousePointer(87) ' pan
        Assert.Same(Cursors.Hand, main.PictureBoxSideLeft.Cursor)
        SetMousePointer(AngleLengthRadiusCursor)
        Assert.Same(Cursors.UpArrow, main.PictureBox1.Cursor)
        ' Code 2 expects the stock Cross cursor, not any of the CRCursors fields.
        SetMousePointer(2) ' CursorTypes.Select
        Assert.Same(Cursors.Cross, main.PictureBox1.Cursor)
    End Sub

    Private shownText As String

    ' Answers the input toolbar once it is open: notes what its first box shows ("hidden" if it is
    ' not visible), retypes it, then presses OK or Cancel.
    Private Sub Answer(typed As String, ok As Boolean)
        ' A Windows Forms timer ticks only while a message loop runs, so it is started before the
        ' dialog call blocks in one.
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   Dim tb = TryCast(f, InputToolbar)
                                   ' Forms that are hidden or are not the toolbar are passed over,
                                   ' so only a toolbar that is showing gets answered.
                                   If tb Is Nothing OrElse Not tb.Visible Then Continue For
                                   ' The timer is stopped first, so one call answers exactly one
                                   ' dialog.
                                   t.Stop()
                                   shownText = If(tb.TextFtIn1.Visible, tb.TextFtIn1.Text, "hidden")
                                   tb.TextFtIn1.Text = typed
                                   If ok Then tb.Button1.PerformClick() Else tb.Button2.PerformClick()
                                   Exit For
                               Next
                           End Sub
        t.Start()
    End Sub

    <Fact>
    Public Sub LengthsAreAskedInDrawingUnitsAndCancelKeepsTheValue()
        CurrentDrawingIndex = 1
        ' 10 ft shows as 10 × 0.3048 = 3.048 m, and typing 6.096 m stores 6.096 / 0.3048 = 20 ft.
        Drawings(1).DrawScreen.Units = 3 ' metres; values are held in feet
        Dim v As Single = 10, unused As Single
        Answer("6.096", True)
        InputToolBarDialog(1, 0, 0, v, unused, unused, "Enter the Offset Distance below", "Distance", "", "", 4)
        Assert.Equal("3.048", shownText)
        Assert.Equal(0, endflag)
        Assert.Equal(20.0!, v, 3)
        Answer("1", False)
        ' Cancel sets endflag to 1 and leaves v at 20, dropping the typed 1.
        InputToolBarDialog(1, 0, 0, v, unused, unused, "Enter the Offset Distance below", "Distance", "", "", 4)
        Assert.Equal(1, endflag)
        Assert.Equal(20.0!, v, 3)
    End Sub
End Class
