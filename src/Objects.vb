Option Strict Off
Option Explicit On

''' <summary>
''' The object store of a drawing. Rows 0 to 9 of ObjectArray are kept back and objects start at
''' row 10; new rows are appended, deleted rows are blanked to kc 0 so row numbers stay valid.
''' Position is the draw order: a larger Position is drawn later, in front.
''' </summary>
Module Objects
    ' The answers CheckLayerStyleExists keeps for the rows of one drop.
    Private askedLayer, answeredLayer, askedStyle, answeredStyle As Boolean

    ''' <summary>
    ''' SaveType 0 adds ThisObject as a new row with the drawing's current layer, style and caps, 3
    ''' adds it keeping its own; both return the new row in ObjectRow. 1 writes it over ObjectRow as
    ''' it is, 2 writes it there with the current layer, style and caps. UpdateFigureBox refreshes
    ''' the boxes of the figures that hold the row.
    ''' </summary>
    Public Sub SaveObject(ByVal ThisObject As ObjectType, ByVal SaveType As Integer, ByRef ObjectRow As Integer, ByVal saveundo As Boolean, ByVal UndoName As String, ByVal UpdateFigureBox As Boolean, ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        If saveundo Then SaveUndoAction(UndoName)
        If SaveType = 0 Or SaveType = 2 Then
            ThisObject.layer = Drawings(DrawingIndex).DrawScreen.Layer
            ThisObject.Style = Drawings(DrawingIndex).DrawScreen.Style
            ThisObject.LineStartCap = Drawings(DrawingIndex).DrawScreen.LineStartCap
            ThisObject.LineEndCap = Drawings(DrawingIndex).DrawScreen.LineEndCap
        End If
        If SaveType = 0 Or SaveType = 3 Then
            ObjectRow = Math.Max(UBound(Drawings(DrawingIndex).ObjectArray) + 1, 10)
            ReDim Preserve Drawings(DrawingIndex).ObjectArray(ObjectRow)
            ' A new row is drawn in front of everything before it.
            ThisObject.Position = ObjectRow
        Else
            If ObjectRow > UBound(Drawings(DrawingIndex).ObjectArray) Then ReDim Preserve Drawings(DrawingIndex).ObjectArray(ObjectRow)
            ' A row keeps its place in the draw order.
            If Drawings(DrawingIndex).ObjectArray(ObjectRow).kc <> 0 Then ThisObject.Position = Drawings(DrawingIndex).ObjectArray(ObjectRow).Position
        End If
        Drawings(DrawingIndex).ObjectArray(ObjectRow) = ThisObject
        GetMaxObjectSize(FormMain.PictureBox1, DrawingIndex, ObjectRow, Drawings(DrawingIndex).ObjectArray(ObjectRow).bx1, Drawings(DrawingIndex).ObjectArray(ObjectRow).by1, Drawings(DrawingIndex).ObjectArray(ObjectRow).bz1, Drawings(DrawingIndex).ObjectArray(ObjectRow).bx2, Drawings(DrawingIndex).ObjectArray(ObjectRow).by2, Drawings(DrawingIndex).ObjectArray(ObjectRow).bz2)
        If UpdateFigureBox Then UpdateHolderBoxes(DrawingIndex, ObjectRow)
        If ThisObject.kc = 6 Then Drawings(DrawingIndex).TreeViewChanged = True
        If started And DrawingIndex = CurrentDrawingIndex Then DrawObjectWindowMultiple(DrawingIndex, ObjectRow)
        Drawings(DrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(DrawingIndex) = True
    End Sub

    ''' <summary>Refreshes the box of every figure that lists the row, and of their ancestors.</summary>
    Private Sub UpdateHolderBoxes(ByVal DrawingIndex As Integer, ByVal ObjectRow As Integer)
        Dim p As String = ObjectRow.ToString.PadLeft(10)
        For n As Integer = 1 To UBound(Drawings(DrawingIndex).ObjectArray)
            If Drawings(DrawingIndex).ObjectArray(n).kc = 6 AndAlso n <> ObjectRow Then
                If InStr(1, Drawings(DrawingIndex).ObjectArray(n).text, p, vbBinaryCompare) > 0 Then UpdateFigureBoundingBox(DrawingIndex, n)
            End If
        Next n
    End Sub

    ''' <summary>
    ''' Copies a row, or a figure with its members and nested figures, moved by dx, dy, dz. The copy
    ''' keeps the layers and styles; NewRow returns its row.
    ''' </summary>
    Public Sub CopyObject(ByVal DrawingIndex As Integer, ByVal ObjectRow As Integer, ByVal dx As Single, ByVal dy As Single, ByVal dz As Single, ByVal saveundo As Boolean, ByVal UpdateScreen As Boolean, ByRef NewRow As Integer, ByVal CopyFlag As Boolean)
        If onerrflag Then On Error Resume Next
        If saveundo Then SaveUndoAction(If(Drawings(DrawingIndex).ObjectArray(ObjectRow).kc = 6, "Copy Figure", "Copy Object"))
        NewRow = CopyRows(DrawingIndex, DrawingIndex, ObjectRow, dx, dy, dz, 3)
        copyDX = dx : copyDY = dy : copyDZ = dz
        FinishNewRows(DrawingIndex, NewRow, UpdateScreen)
    End Sub

    ''' <summary>
    ''' Drops a copy of row FromRow of drawing FromDrawing into drawing ToDrawing with its box centre
    ''' at x, y. ChangeProperties gives the copy the current layer and style; otherwise layers and
    ''' styles missing in ToDrawing are offered for creation. NewRow returns the new row.
    ''' </summary>
    Public Sub DropNewObject(ByVal ToDrawing As Integer, ByVal FromDrawing As Integer, ByVal FromRow As Integer, ByVal x As Single, ByVal y As Single, ByVal ChangeProperties As Boolean, ByRef NewRow As Integer, ByVal saveundo As Boolean, ByVal UpdateScreen As Boolean)
        If onerrflag Then On Error Resume Next
        Dim b As BoxType
        Dim oldlayer As Integer = Drawings(ToDrawing).DrawScreen.Layer
        Dim oldstyle As Integer = Drawings(ToDrawing).DrawScreen.Style
        If saveundo Then SaveUndoAction("Insert Object")
        GetObjectBox(0, FromDrawing, b, FromRow)
        askedLayer = False : askedStyle = False
        NewRow = CopyRows(ToDrawing, FromDrawing, FromRow, x - (b.x1 + b.x2) / 2, y - (b.y1 + b.y2) / 2, 0, If(ChangeProperties, 0, 3))
        ' CheckLayerStyleExists leaves its match in DrawScreen; the current layer and style come back.
        Drawings(ToDrawing).DrawScreen.Layer = oldlayer
        Drawings(ToDrawing).DrawScreen.Style = oldstyle
        FinishNewRows(ToDrawing, NewRow, UpdateScreen)
    End Sub

    ''' <summary>
    ''' Appends a copy of FromRow to ToDrawing with SaveObject's SaveType 0 or 3 and returns its row.
    ''' Figures are copied member by member, and the copies keep the draw order of the originals.
    ''' </summary>
    Private Function CopyRows(ByVal ToDrawing As Integer, ByVal FromDrawing As Integer, ByVal FromRow As Integer, ByVal dx As Single, ByVal dy As Single, ByVal dz As Single, ByVal SaveType As Integer) As Integer
        Dim oldpos As New List(Of Integer)
        Dim newrows As New List(Of Integer)
        CopyRows = CopyRow(ToDrawing, FromDrawing, FromRow, dx, dy, dz, SaveType, oldpos, newrows)
        Dim keys() As Integer = oldpos.ToArray
        Dim rows() As Integer = newrows.ToArray
        Dim sortedrows() As Integer = newrows.ToArray
        Array.Sort(keys, rows)
        Array.Sort(sortedrows)
        For k As Integer = 0 To rows.Length - 1
            Drawings(ToDrawing).ObjectArray(rows(k)).Position = sortedrows(k)
        Next k
    End Function

    Private Function CopyRow(ByVal ToDrawing As Integer, ByVal FromDrawing As Integer, ByVal FromRow As Integer, ByVal dx As Single, ByVal dy As Single, ByVal dz As Single, ByVal SaveType As Integer, ByVal oldpos As List(Of Integer), ByVal newrows As List(Of Integer)) As Integer
        Dim o As ObjectType = Drawings(FromDrawing).ObjectArray(FromRow)
        Dim newrow As Integer
        If o.kc = 6 Then
            Dim members(0) As Integer
            Dim position As Integer
            GetObjects(FromDrawing, FromRow, members)
            MakeNewFigure(ToDrawing, newrow)
            position = Drawings(ToDrawing).ObjectArray(newrow).Position
            o.text = ""
            For i As Integer = 1 To members(0)
                If members(i) > 9 Then o.text = o.text & CopyRow(ToDrawing, FromDrawing, members(i), dx, dy, dz, SaveType, oldpos, newrows).ToString.PadLeft(10)
            Next i
            ' Across drawings a figure row takes layer and style 0, as a merge gives it.
            If ToDrawing <> FromDrawing Then o.layer = 0 : o.Style = 0
            o.Position = position
            Drawings(ToDrawing).ObjectArray(newrow) = o
            If o.FontSize > 0 Then CopyTerrainObject(ToDrawing, newrow, FromDrawing, FromRow)
        Else
            If ToDrawing <> FromDrawing And SaveType = 3 Then
                CheckLayerStyleExists(ToDrawing, FromDrawing, FromRow, askedLayer, answeredLayer, askedStyle, answeredStyle)
                o.layer = Drawings(ToDrawing).DrawScreen.Layer
                o.Style = Drawings(ToDrawing).DrawScreen.Style
            End If
            AddDxyToObject(o, dx, dy, dz)
            SaveObject(o, SaveType, newrow, False, "", False, ToDrawing)
        End If
        oldpos.Add(Drawings(FromDrawing).ObjectArray(FromRow).Position)
        newrows.Add(newrow)
        Return newrow
    End Function

    ''' <summary>Box, flags and screen after rows were added by a copy or drop.</summary>
    Private Sub FinishNewRows(ByVal DrawingIndex As Integer, ByVal NewRow As Integer, ByVal UpdateScreen As Boolean)
        If Drawings(DrawingIndex).ObjectArray(NewRow).kc = 6 Then
            UpdateFigureBoundingBox(DrawingIndex, NewRow)
            Drawings(DrawingIndex).TreeViewChanged = True
        End If
        Drawings(DrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(DrawingIndex) = True
        If UpdateScreen And DrawingIndex = CurrentDrawingIndex Then
            DrawObjectWindowMultiple(DrawingIndex, NewRow)
            TotalRefresh()
        End If
    End Sub

    ''' <summary>
    ''' Moves a row by dx, dy, dz; a figure moves with all its members. Membership is unchanged and
    ''' the boxes of the figures holding the row follow.
    ''' </summary>
    Public Sub MoveObject(ByVal DrawingIndex As Integer, ByVal ObjectRow As Integer, ByVal dx As Single, ByVal dy As Single, ByVal dz As Single, ByVal saveundo As Boolean, ByVal UpdateScreen As Boolean)
        If onerrflag Then On Error Resume Next
        Dim ob As BoxType
        Dim rows(0) As Integer
        If saveundo Then SaveUndoAction(If(Drawings(DrawingIndex).ObjectArray(ObjectRow).kc = 6, "Move Figure", "Move Object"))
        GetObjectBox(0, DrawingIndex, ob, ObjectRow)
        If Drawings(DrawingIndex).ObjectArray(ObjectRow).kc = 6 Then
            GetFigureObjects(0, DrawingIndex, ObjectRow, rows)
            For i As Integer = 1 To rows(0)
                AddDxyToObject(Drawings(DrawingIndex).ObjectArray(rows(i)), dx, dy, dz)
            Next i
            UpdateFigureBoundingBox(DrawingIndex, ObjectRow)
        Else
            AddDxyToObject(Drawings(DrawingIndex).ObjectArray(ObjectRow), dx, dy, dz)
            UpdateHolderBoxes(DrawingIndex, ObjectRow)
        End If
        Drawings(DrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(DrawingIndex) = True
        If UpdateScreen And DrawingIndex = CurrentDrawingIndex Then
            DrawWindowMultiple(ob, True, True)
            DrawObjectWindowMultiple(DrawingIndex, ObjectRow)
            TotalRefresh()
        End If
    End Sub

    ''' <summary>
    ''' Blanks a row. A figure goes with its members and nested figures; an object is first taken
    ''' out of the figure holding it, which is deleted too when it is left empty.
    ''' </summary>
    Public Sub DeleteObject(ByVal DrawingIndex As Integer, ByVal ObjectRow As Integer, ByVal saveundo As Boolean, ByVal UpdateScreen As Boolean, ByVal DeleteType As Integer)
        If onerrflag Then On Error Resume Next
        Dim ob As BoxType
        Dim blank As ObjectType
        Dim rows(0) As Integer
        Dim figs(0) As Integer
        If saveundo Then SaveUndoAction(If(Drawings(DrawingIndex).ObjectArray(ObjectRow).kc = 6, "Delete Figure", "Delete Object"))
        GetObjectBox(0, DrawingIndex, ob, ObjectRow)
        If Drawings(DrawingIndex).ObjectArray(ObjectRow).kc = 6 Then
            GetFigureObjects(0, DrawingIndex, ObjectRow, rows)
            GetEmbeddedFigures(DrawingIndex, ObjectRow, figs)
            For i As Integer = 1 To rows(0)
                Drawings(DrawingIndex).ObjectArray(rows(i)) = blank
            Next i
            For i As Integer = 1 To figs(0)
                Drawings(DrawingIndex).ObjectArray(figs(i)) = blank
            Next i
            Drawings(DrawingIndex).TreeViewChanged = True
        End If
        RemoveFromFigures(DrawingIndex, ObjectRow, True)
        Drawings(DrawingIndex).ObjectArray(ObjectRow) = blank
        Drawings(DrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(DrawingIndex) = True
        If UpdateScreen And DrawingIndex = CurrentDrawingIndex Then
            DrawWindowMultiple(ob, True, True)
            TotalRefresh()
        End If
    End Sub

    ''' <summary>Drops the free (kc 0) rows at the end, keeping rows 0 to 9 and every Position in range.</summary>
    Public Sub CheckObjectArraySpace(ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        Dim lastrow As Integer = 9
        For i As Integer = 10 To UBound(Drawings(DrawingIndex).ObjectArray)
            If Drawings(DrawingIndex).ObjectArray(i).kc <> 0 Then
                lastrow = Math.Max(lastrow, Math.Max(i, Drawings(DrawingIndex).ObjectArray(i).Position))
            End If
        Next i
        If lastrow < UBound(Drawings(DrawingIndex).ObjectArray) Then ReDim Preserve Drawings(DrawingIndex).ObjectArray(lastrow)
    End Sub

    ''' <summary>
    ''' Empties a drawing slot: rows 0 to 9, one layer and one style, a 20-unit view at the origin.
    ''' NewName gives it the next "Un-Titled" name; otherwise the slot keeps its file name.
    ''' </summary>
    Public Sub NewDrawing(ByVal DrawingIndex As Integer, ByVal NewName As Boolean)
        If onerrflag Then On Error Resume Next
        Dim thisfilename As String = Drawings(DrawingIndex).FileName
        Drawings(DrawingIndex) = New DrawingType
        ReDim Drawings(DrawingIndex).ObjectArray(9)
        ReDim Drawings(DrawingIndex).LayerArray(0)
        ReDim Drawings(DrawingIndex).Screen3d(0)
        ReDim Drawings(DrawingIndex).StyleArray(0)
        With Drawings(DrawingIndex)
            .LayerArray(0).layername = "Layer 0"
            .LayerArray(0).layercolor = Color.Black.ToArgb
            .LayerArray(0).Visible = 1
            .LayerArray(0).Parent = -1
            .Screen3d(0).Wires = True
            .Screen3d(0).Terrain = True
            .StyleArray(0).StyleName = "Style 0"
            .StyleArray(0).StyleWidth = 1
            .StyleArray(0).StyleSolidType = 2
            .DrawScreen.CRScale = 20
            .DrawScreen.SideLeftScale = 20
            .DrawScreen.SideRightScale = 20
            .DrawScreen.Units = 1
            .DrawScreen.GridIncrement = 1
            .DrawScreen.SnapIncrement = 1
            .DrawScreen.FontName = Talrarel.FontName
            .DrawScreen.TextHeight = 0.5
            .DrawScreen.DimensionSize = 0.25
            .FileName = If(NewName, GetNewDrawingName(), thisfilename)
            .TreeViewChanged = True
        End With
        Talrarel.View3dChanged(DrawingIndex) = True
        ' Drawing reads both trains whether or not run-rail is on.
        ResetRunrail(DrawingIndex)
    End Sub

    ''' <summary>Clears the step and flags of the tool in use, so it starts again from its set-up.</summary>
    Public Sub ZeroFlags()
        ToolSetup.CommandStep = 0
        dragflag = 0
        DragFenceFlag = 0
        findflag = 0
        NoFindRow = 0
        enterflag = 0
        endflag = 0
        endpointflag = 0
        fenceflag = 0
        orthostep = 0
        exitflag = False
        MouseUpDown = 0
        FirstTracer = 0
        FigureCreateObjectRow = 0
    End Sub

    ''' <summary>
    ''' Rotates (MirrorFlag 3), sizes (1) or flips in X (2) or Y (5) a row, or a figure when
    ''' ThisObjectType is 6, about px, py, pz; MirrorFlag is CalcMatrix's option. Angle and factor are
    ''' asked for, and a cancel sets endflag to 1.
    ''' </summary>
    Public Sub MatrixObject(ByVal ThisObjectType As Integer, ByVal ObjectRow As Integer, ByVal FigureRow As Integer, ByVal MirrorFlag As Integer, ByVal px As Single, ByVal py As Single, ByVal pz As Single, ByVal toolbartype As Integer)
        If onerrflag Then On Error Resume Next
        Dim answer As String
        Dim f As Single
        Dim rows() As Integer = {1, ObjectRow}
        Dim figs(0) As Integer
        Dim o As ObjectType
        endflag = 0
        Select Case MirrorFlag
            Case 3
                answer = InputBox("Enter the Rotation Angle (degrees, counterclockwise)", "Rotate")
            Case 1
                answer = InputBox("Enter the Scale Factor", "Size")
            Case Else
                answer = "1"
        End Select
        If Not IsNumeric(answer) Then endflag = 1 : Exit Sub
        f = CSng(answer)
        If MirrorFlag = 1 And f <= 0 Then endflag = 1 : Exit Sub
        If ThisObjectType = 6 Then
            ReDim rows(0)
            GetFigureObjects(0, CurrentDrawingIndex, ObjectRow, rows)
        End If
        For i As Integer = 1 To rows(0)
            o = Drawings(CurrentDrawingIndex).ObjectArray(rows(i))
            Select Case MirrorFlag
                Case 3
                    CalcMatrix(o, 3, f * 0.017453293, 0, 0, 0, 0, 2 * px, 2 * py, 0, 0)
                Case 1
                    CalcMatrix(o, 1, 0, f, 0, 0, f, px * (1 - f), py * (1 - f), f, pz)
                Case 2
                    CalcMatrix(o, 2, 0, -1, 0, 0, 1, 2 * px, 0, 0, 0)
                Case 5
                    CalcMatrix(o, 5, 0, 1, 0, 0, -1, 0, 2 * py, 0, 0)
            End Select
            SaveObject(o, 1, rows(i), False, "", False, CurrentDrawingIndex)
        Next i
        If ThisObjectType = 6 Then
            ' Figures with a rotated fill (FillStyle 3) turn their fill with them.
            If MirrorFlag = 3 Then
                GetEmbeddedFigures(CurrentDrawingIndex, ObjectRow, figs)
                figs(0) = ObjectRow
                For Each j As Integer In figs
                    If Math.Abs(Drawings(CurrentDrawingIndex).ObjectArray(j).FillStyle) = 3 Then Drawings(CurrentDrawingIndex).ObjectArray(j).Rotation -= f
                Next j
            End If
            UpdateFigureBoundingBox(CurrentDrawingIndex, ObjectRow)
        ElseIf FigureRow > 0 Then
            UpdateFigureBoundingBox(CurrentDrawingIndex, FigureRow)
        End If
    End Sub

    ''' <summary>Brings a row to the front of the draw order.</summary>
    Public Sub ObjectToFront2(ByVal DrawingIndex As Integer, ByVal ObjectRow As Integer)
        SetDrawOrder(DrawingIndex, New Integer() {ObjectRow}, True)
    End Sub

    ''' <summary>Sends a row to the back of the draw order.</summary>
    Public Sub ObjectToBack2(ByVal DrawingIndex As Integer, ByVal ObjectRow As Integer)
        SetDrawOrder(DrawingIndex, New Integer() {ObjectRow}, False)
    End Sub

    ''' <summary>Brings a figure, its nested figures and members to the front, keeping their own order.</summary>
    Public Sub FigureToFront(ByVal DrawingIndex As Integer, ByVal FigureRow As Integer)
        SetDrawOrder(DrawingIndex, GetFigureRows(DrawingIndex, FigureRow), True)
    End Sub

    ''' <summary>Sends a figure, its nested figures and members to the back, keeping their own order.</summary>
    Public Sub FigureToBack(ByVal DrawingIndex As Integer, ByVal FigureRow As Integer)
        SetDrawOrder(DrawingIndex, GetFigureRows(DrawingIndex, FigureRow), False)
    End Sub

    Private Function GetFigureRows(ByVal DrawingIndex As Integer, ByVal FigureRow As Integer) As Integer()
        Dim rows(0) As Integer
        Dim figs(0) As Integer
        GetFigureObjects(0, DrawingIndex, FigureRow, rows)
        GetEmbeddedFigures(DrawingIndex, FigureRow, figs)
        rows(0) = FigureRow
        figs(0) = FigureRow
        Return rows.Concat(figs).ToArray
    End Function

    ''' <summary>
    ''' Puts the rows in MovedRows after (ToFront) or before all other live rows in the draw order.
    ''' The rows share out the Position values they held, so the rest keep their order.
    ''' </summary>
    Private Sub SetDrawOrder(ByVal DrawingIndex As Integer, ByVal MovedRows() As Integer, ByVal ToFront As Boolean)
        Dim rows As New List(Of Integer)
        Dim positions As New List(Of Integer)
        Dim moved As New List(Of Integer)
        For i As Integer = 10 To UBound(Drawings(DrawingIndex).ObjectArray)
            If Drawings(DrawingIndex).ObjectArray(i).kc <> 0 Then rows.Add(i)
        Next i
        rows.Sort(Function(a, b) If(Drawings(DrawingIndex).ObjectArray(a).Position = Drawings(DrawingIndex).ObjectArray(b).Position, a.CompareTo(b), Drawings(DrawingIndex).ObjectArray(a).Position.CompareTo(Drawings(DrawingIndex).ObjectArray(b).Position)))
        For Each r As Integer In rows
            positions.Add(Drawings(DrawingIndex).ObjectArray(r).Position)
            If Array.IndexOf(MovedRows, r) >= 0 Then moved.Add(r)
        Next r
        rows.RemoveAll(Function(r) moved.Contains(r))
        If ToFront Then rows.AddRange(moved) Else rows.InsertRange(0, moved)
        For k As Integer = 0 To rows.Count - 1
            Drawings(DrawingIndex).ObjectArray(rows(k)).Position = positions(k)
        Next k
    End Sub

    ''' <summary>The StyleArray row shown at a list position; 0 when no style has it.</summary>
    Public Function GetStyleRowFromDisplayIndex(ByVal theseStyles() As StyleType, ByVal displayindex As Integer) As Integer
        If onerrflag Then On Error Resume Next
        For counter As Integer = 0 To theseStyles.Length - 1
            If theseStyles(counter).DisplayIndex = displayindex Then Return counter
        Next
        Return 0
    End Function

    ''' <summary>The LayerArray row shown at a display position (LayersStyles.GetLayerFromDisplayIndex).</summary>
    Public Function GetLayerRowFromDisplayIndex(ByVal theseLayers() As LayerType, ByVal displayindex As Integer) As Integer
        Return GetLayerFromDisplayIndex(displayindex, theseLayers)
    End Function

    Public Function GetTextFontStyle(ByVal FontBold As Boolean, ByVal FontItalic As Boolean) As FontStyle
        GetTextFontStyle = FontStyle.Regular
        If FontBold Then GetTextFontStyle = GetTextFontStyle Or FontStyle.Bold
        If FontItalic Then GetTextFontStyle = GetTextFontStyle Or FontStyle.Italic
    End Function

End Module
