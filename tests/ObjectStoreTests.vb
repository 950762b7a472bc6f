' The object store the drawing and editing tools end in: rows, figures and draw order.
Public Class ObjectStoreTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test starts on drawing 1 freshly made by
    ''' NewDrawing.
    ''' </summary>
    Public Sub New()
        onerrflag = True
        ReDim Talrarel.View3dChanged(7)
        CurrentDrawingIndex = 1
        NewDrawing(1, False)
    End Sub

    ''' <summary>
    ''' With 0 as the second argument, SaveObject appends l and hands back the new row in row; with
    ''' 1, as used below, it writes over the row given.
    ''' </summary>
    Private Function NewLine(x1 As Single, x2 As Single) As Integer
        Dim l As New ObjectType
        Dim row As Integer
        l.kc = 1 : l.x1 = x1 : l.y1 = 0 : l.x2 = x2 : l.y2 = 1
        SaveObject(l, 0, row, True, "Create Line", True, CurrentDrawingIndex)
        Return row
    End Function

    ' A figure of the given rows, made as the rectangle tool makes one.
    Private Function NewFigure(ParamArray rows() As Integer) As Integer
        Dim fn As Integer
        MakeNewFigure(CurrentDrawingIndex, fn)
        For Each r In rows
            AddToFigure(CurrentDrawingIndex, r, fn, 0, False)
        Next
        Return fn
    End Function

    ''' <summary>
    ''' GetObjects fills rows, and the members are read from index 1 on.
    ''' </summary>
    Private Function Members(fig As Integer) As Integer()
        Dim rows(0) As Integer
        GetObjects(CurrentDrawingIndex, fig, rows)
        Return rows.Skip(1).ToArray
    End Function

    ''' <summary>
    ''' These are the live rows (kc not 0) from 10 up, ordered by Position with the back first and
    ''' the front last, as ObjectToFront2 putting a last shows.
    ''' </summary>
    Private Function DrawOrder() As Integer()
        Dim a = Drawings(1).ObjectArray
        Return Enumerable.Range(10, a.Length - 10).Where(Function(i) a(i).kc <> 0).OrderBy(Function(i) a(i).Position).ToArray
    End Function

    <Fact>
    Public Sub SaveObjectAppendsRowsFromTenAndKeepsFiguresWhole()
        Dim a = NewLine(0, 2), b = NewLine(5, 6)
        Assert.Equal({10, 11}, {a, b})
        ' The array grows by exactly one row for each new object.
        Assert.Equal(11, UBound(Drawings(1).ObjectArray))
        Assert.True(Drawings(1).ObjectArray(b).bx1 <= 5 And Drawings(1).ObjectArray(b).bx2 >= 6)
        ' The figure takes a row in the same array, so the next line lands at fig + 1.
        Dim fig = NewFigure(a, b)
        ' A member written back far away stays in its figure, and the figure box follows it.
        Dim moved = Drawings(1).ObjectArray(b)
        moved.x1 = 50 : moved.x2 = 60
        SaveObject(moved, 1, b, False, "", True, 1)
        Dim other = NewLine(7, 8)
        Assert.Equal({a, b}, Members(fig))
        Assert.True(Drawings(1).ObjectArray(fig).bx2 >= 60)
        Assert.Equal(fig + 1, other)
    End Sub

    <Fact>
    Public Sub MoveAndDeleteKeepFigureMembership()
        Dim a = NewLine(0, 2), b = NewLine(3, 4), c = NewLine(8, 9)
        Dim fig = NewFigure(a, b)
        ' Moving the figure by dx 10 shifts each member: a.x1 goes from 0 to 10 and b.x2 from 4 to
        ' 14, while c, outside the figure, stays at 8.
        MoveObject(1, fig, 10, 0, 0, True, True)
        Assert.Equal(10.0!, Drawings(1).ObjectArray(a).x1)
        Assert.Equal(14.0!, Drawings(1).ObjectArray(b).x2)
        Assert.Equal(8.0!, Drawings(1).ObjectArray(c).x1)
        Assert.Equal({a, b}, Members(fig))
        ' Deleting a member takes it out of the figure; deleting the figure takes the rest.
        DeleteObject(1, a, True, True, 3)
        Assert.Equal(0, CInt(Drawings(1).ObjectArray(a).kc))
        Assert.Equal({b}, Members(fig))
        DeleteObject(1, fig, True, True, 3)
        Assert.Equal(0, CInt(Drawings(1).ObjectArray(b).kc))
        Assert.Equal(0, CInt(Drawings(1).ObjectArray(fig).kc))
        Assert.Equal(1, CInt(Drawings(1).ObjectArray(c).kc))
    End Sub

    <Fact>
    Public Sub FrontAndBackReorderObjectsAndWholeFigures()
        Dim a = NewLine(0, 1), b = NewLine(2, 3), c = NewLine(4, 5)
        ObjectToFront2(1, a)
        Assert.Equal({b, c, a}, DrawOrder())
        ObjectToBack2(1, c)
        Assert.Equal({c, b, a}, DrawOrder())
        Dim fig = NewFigure(b, a)
        Dim d = NewLine(6, 7)
        ' The figure goes back as a block: members b and a in their order, then the figure row,
        ' all behind c and d.
        FigureToBack(1, fig)
        Assert.Equal({b, a, fig, c, d}, DrawOrder())
        ' To the front it moves as the same block, now after c and d.
        FigureToFront(1, fig)
        Assert.Equal({c, d, b, a, fig}, DrawOrder())
    End Sub
End Class
