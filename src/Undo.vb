' Keeps undo and redo histories as lists of whole snapshots of the current drawing. SaveUndoAction
' copies the drawing before a change, labels the copy with the tool name in object row 0, pushes
' it onto UndoDrawings and clears RedoDrawings. UndoAction moves between the two lists: it
' snapshots the present state onto the opposite list, restores the top snapshot there and
' refreshes every view. CopyDrawing makes each snapshot and restore, and row 0 is carried over by
' hand because CopyDrawing does not copy rows below 10.
Option Strict Off
Option Explicit On

Module Undo
    ''' <summary>
    ''' The top entry of the list being taken from must exist; with an empty list its index is -1
    ''' and the indexing fails.
    ''' </summary>
    Public Sub UndoAction(ByVal redoflag As Boolean)
        Dim undoredodrawing As DrawingType
        Dim thisrow As Integer
        Dim UndoIndex As Integer
        Dim RedoIndex As Integer
        Dim NumObjects As Integer

        NumObjects = Drawings(CurrentDrawingIndex).ObjectArray.Length - 1
        undoredodrawing = New DrawingType

        If redoflag Then

            'Redo
            UndoIndex = UndoDrawings.Count - 1
            If (UndoIndex > 0) Then
                ' Holds the undo list at MaxUndos + 1 entries, the same cap SaveUndoAction keeps.
                ' Example with MaxUndos 20: 21 entries give UndoIndex 20, the oldest is dropped,
                ' and the Add below brings the count back to 21.
                If UndoIndex = Talrarel.MaxUndos Then UndoDrawings.Remove(UndoDrawings(0))
            End If
            CopyDrawing(Drawings(CurrentDrawingIndex), undoredodrawing)
            UndoIndex = RedoDrawings.Count - 1
            ' The new undo entry takes the label of the redo entry being applied, so the label
            ' stays with its action as it moves between lists.
            undoredodrawing.ObjectArray(0) = RedoDrawings(UndoIndex).ObjectArray(0)

            'transfer current drawing to last undo drawing
            UndoDrawings.Add(undoredodrawing)
            ' Restore first, then remove, since UndoIndex still points at the entry being applied.
            CopyDrawing(RedoDrawings(UndoIndex), Drawings(CurrentDrawingIndex))
            RedoDrawings.Remove(RedoDrawings(UndoIndex))

        Else
            'Undo

            RedoIndex = RedoDrawings.Count - 1

            'transfer current drawing to last redo drawing
            CopyDrawing(Drawings(CurrentDrawingIndex), undoredodrawing)
            UndoIndex = UndoDrawings.Count - 1
            ' The redo entry takes the tool name of the undo entry it reverses; CopyDrawing leaves
            ' row 0 at its default.
            undoredodrawing.ObjectArray(0) = UndoDrawings(UndoIndex).ObjectArray(0)

            RedoDrawings.Add(undoredodrawing)

            CopyDrawing(UndoDrawings(UndoIndex), Drawings(CurrentDrawingIndex))
            UndoDrawings.Remove(UndoDrawings(UndoIndex))

        End If

        ' A restored drawing counts as modified and unsaved.
        Drawings(CurrentDrawingIndex).SaveFlag = True

        'update screen3d
        Talrarel.View3dChanged(CurrentDrawingIndex) = True

        'update screen2d
        If (FormMain.AutoUpdateToolStripButton.Checked And Talrarel.TreeViewVisible = 1) Then
            ' The tree is rebuilt now only when auto-update is on and the tree is shown; otherwise
            ' it is flagged for a later rebuild.
            SetupDrawingTree(CurrentDrawingIndex, True)
        Else
            Drawings(CurrentDrawingIndex).TreeViewChanged = True
        End If
        SetupEditMenu()


        DrawDrawing(CurrentDrawingIndex)
        SetupLayersStyles(CurrentDrawingIndex)
        Copy3dSettings(CurrentDrawingIndex, CurrentDrawingIndex3D)
        MasterControl(True)
        Cursor.Current = Cursors.Default

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Save contents of dwgFrom to dwgTo (for ObjectAray, LayerArray and StyleArray)
    ''' </summary>
    ''' <param name="dwgFrom">Drawing to save</param>
    ''' <param name="dwgTo">Drawing that contains saves data</param>
    ''' <remarks>
    ''' Used to make copies of drawings for implementing Undo/Redo functions
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Public Sub CopyDrawing(ByVal dwgFrom As DrawingType, ByRef dwgTo As DrawingType)
        Dim j As Integer
        Dim i As Integer
        Dim k As Integer
        Dim m As Integer
        Dim n As Integer
        Dim thisrows As Integer
        Dim thiscols As Integer

        'add new object to object array

        ReDim dwgTo.ObjectArray(dwgFrom.ObjectArray.Length - 1)

        ' Rows below 10 are not copied and keep the default values from the ReDim; callers write
        ' row 0 themselves.
        For j = 10 To dwgFrom.ObjectArray.Length - 1
            dwgTo.ObjectArray(j) = dwgFrom.ObjectArray(j)
        Next j

        ' handle layer structure
        ReDim dwgTo.LayerArray(dwgFrom.LayerArray.Length - 1)
        For i = 0 To dwgFrom.LayerArray.Length - 1
            dwgTo.LayerArray(i) = dwgFrom.LayerArray(i)
        Next i

        ' handle style structure
        ReDim dwgTo.StyleArray(dwgFrom.StyleArray.Length - 1)
        For k = 0 To dwgFrom.StyleArray.Length - 1
            dwgTo.StyleArray(k) = dwgFrom.StyleArray(k)
        Next k

        'handle grid items
        If Not dwgFrom.Grids Is Nothing Then
            ' When the source has no grids, dwgTo.Grids is left as it was, not emptied.
            If (dwgFrom.Grids.Length <> 0) Then
                ReDim dwgTo.Grids(dwgFrom.Grids.Length - 1)

                For m = 0 To dwgFrom.Grids.Length - 1
                    thisrows = dwgFrom.Grids(m).rows
                    thiscols = dwgFrom.Grids(m).cols
                    dwgTo.Grids(m).GridSize = dwgFrom.Grids(m).GridSize
                    dwgTo.Grids(m).rows = thisrows
                    dwgTo.Grids(m).cols = thiscols
                    dwgTo.Grids(m).AutoColor = dwgFrom.Grids(m).AutoColor
                    dwgTo.Grids(m).DrawSides = dwgFrom.Grids(m).DrawSides
                    dwgTo.Grids(m).reseverved1 = dwgFrom.Grids(m).reseverved1
                    dwgTo.Grids(m).reseverved2 = dwgFrom.Grids(m).reseverved2
                    dwgTo.Grids(m).reseverved3 = dwgFrom.Grids(m).reseverved3
                    dwgTo.Grids(m).X = dwgFrom.Grids(m).X
                    dwgTo.Grids(m).Y = dwgFrom.Grids(m).Y
                    dwgTo.Grids(m).Z = dwgFrom.Grids(m).Z

                    If Not dwgFrom.Grids(m).grid Is Nothing Then
                        ' The target is one larger in each direction than the copied range.
                        ' Example: rows 3 and cols 4 give indices 0..4 by 0..5, of which 0..3 by
                        ' 0..4 are filled and the last row and column stay default.
                        ReDim dwgTo.Grids(m).grid(thisrows + 1, thiscols + 1)

                        For j = 0 To thisrows
                            For n = 0 To thiscols
                                dwgTo.Grids(m).grid(j, n).C = dwgFrom.Grids(m).grid(j, n).C
                                dwgTo.Grids(m).grid(j, n).Z = dwgFrom.Grids(m).grid(j, n).Z
                                dwgTo.Grids(m).grid(j, n).reseverved1 = dwgFrom.Grids(m).grid(j, n).reseverved1
                                dwgTo.Grids(m).grid(j, n).reseverved2 = dwgFrom.Grids(m).grid(j, n).reseverved2
                                dwgTo.Grids(m).grid(j, n).reseverved3 = dwgFrom.Grids(m).grid(j, n).reseverved3
                                dwgTo.Grids(m).grid(j, n).Texture = dwgFrom.Grids(m).grid(j, n).Texture
                            Next n
                        Next j
                    End If
                Next m
            End If
        End If
    End Sub

    Public Sub SaveUndoAction(ByVal thisToolName As String)
        Dim UndoDrawing As DrawingType
        Dim UndoCount As Integer

        UndoCount = UndoDrawings.Count

        ' Drops the oldest entry once the count passes MaxUndos. Example with MaxUndos 20: 21
        ' entries drop to 20, then the Add makes 21.
        If UndoCount > Talrarel.MaxUndos Then
            UndoDrawings.Remove(UndoDrawings(0))
        End If

        'create empty drawing to move redo drawing to
        UndoDrawing = New DrawingType

        'transfer current drawing to last redo drawing
        CopyDrawing(Drawings(CurrentDrawingIndex), UndoDrawing)

        ' CopyDrawing does not fill row 0, so it is free to hold the tool name that labels this
        ' step.
        UndoDrawing.ObjectArray(0).text = thisToolName

        UndoDrawings.Add(UndoDrawing)

        'Check if the RedoDrawings could be emptied. Note that this code might cause a problem if
        ' used with multiple drawings at once. But then it wouldn't work anyway.
        RedoDrawings.Clear()

    End Sub

    ''' <summary>
    ''' Widens UndoBox so it also encloses the bounding box of the given object row, one axis at a
    ''' time, skipping rows whose kc is 0. Example: x1 5 and bx1 2 give x1 2.
    ''' </summary>
    Private Sub getundobox(ByRef UndoBox As BoxType, ByVal thisobjectrow As Integer)
        'redo old box

        If (Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).kc = 0) Then
            Exit Sub
        End If

        'has something been erased??
        If (UndoBox.x1 > Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).bx1) Then UndoBox.x1 = Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).bx1
        If (UndoBox.x2 < Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).bx2) Then UndoBox.x2 = Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).bx2
        If (UndoBox.y1 > Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).by1) Then UndoBox.y1 = Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).by1
        If (UndoBox.y2 < Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).by2) Then UndoBox.y2 = Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).by2
        If (UndoBox.z1 > Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).bz1) Then UndoBox.z1 = Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).bz1
        If (UndoBox.z2 < Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).bz2) Then UndoBox.z2 = Drawings(CurrentDrawingIndex).ObjectArray(thisobjectrow).bz2

    End Sub

    ''' <summary>
    ''' Empties both histories, so neither undo nor redo has an entry afterwards.
    ''' </summary>
    Public Sub ResetUndo(ByVal DrawingIndex As Integer)
        'depreciated
        UndoDrawings.Clear()
        RedoDrawings.Clear()

    End Sub

End Module
