' A dialog for editing the current drawing's layers. On load it copies the drawing's layer array
' into TempLayers and shows it in a tree view whose node Tags hold layer indexes. Add, rename and
' recolor change only TempLayers until OK hands that array back to the drawing, refreshes 3D
' settings and styles, and redraws. Delete works at once on the drawing: it renumbers objects,
' parents, display order and the 3D screen entries, then rebuilds TempLayers from the result.
' Reordering and clicks go to shared helpers that get the tree and TempLayers, and endflag records
' 0 for OK and 1 for Cancel.
Imports System.Windows.Forms.TreeView
Imports System.Convert
imports System.Drawing
Imports System.Windows.Forms

Public Class EditLayers
    ''' <summary>
    ''' Set while UpdateLayerDisplay fills the text box, so TextChanged does not take that fill as a
    ''' rename by the user.
    ''' </summary>
    Dim displaycancel As Boolean
    ''' <summary>
    ''' The working list of layers; every tree node's Tag is an index into this array.
    ''' </summary>
    Dim TempLayers(0) As LayerType
    Dim listbox1mousedownflag As Integer
    Dim indexOfItemUnderMouseToDrop As Integer
    Private Sub LayersEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When onerrflag is set, any runtime error moves on to the next statement; every handler
        ' that has this line works the same way.
        If onerrflag Then On Error Resume Next
        Cursor.Current = Cursors.WaitCursor
        InitilizeDialogForm(Me)
        LayerEditorTreeView.ItemHeight = 18
        LayerEditorTreeView.HideSelection = False
        LayerEditorTreeView.AllowDrop = True

        ' set tooltips
        Dim tmptooltip As New ToolTip
        tmptooltip.AutoPopDelay = 5000
        tmptooltip.InitialDelay = 1000
        tmptooltip.ReshowDelay = 500
        tmptooltip.ShowAlways = True
        tmptooltip.SetToolTip(LayerEditorTreeView, "Drag items in the List to re-order")

        Dim S As Integer
        ' A new array is sized to the drawing's upper bound and filled element by element, so
        ' TempLayers is a separate array object from the drawing's LayerArray.
        ReDim TempLayers(UBound(Drawings(CurrentDrawingIndex).LayerArray))
        For S = 0 To UBound(Drawings(CurrentDrawingIndex).LayerArray)
            Dim tmplayer As LayerType = Drawings(CurrentDrawingIndex).LayerArray(S)
            TempLayers(S) = tmplayer
        Next S

        FillTreeview(LayerEditorTreeView, TempLayers)
        ' Starts the dialog on the node for the drawing's current layer.
        LayerEditorTreeView.SelectedNode = GetLayerNode(LayerEditorTreeView, Drawings(CurrentDrawingIndex).DrawScreen.Layer)
        UpdateLayerDisplay()

    End Sub
    Sub UpdateLayerDisplay()
        If onerrflag Then On Error Resume Next
        displaycancel = True
        Dim CurLayer As Integer
        ' With no node selected, CurLayer stays 0, so layer 0's details are shown.
        If (Not LayerEditorTreeView.SelectedNode Is Nothing) Then CurLayer = LayerEditorTreeView.SelectedNode.Tag
        ' layercolor is stored as an ARGB integer.
        PictureBox1.BackColor = Color.FromArgb(TempLayers(CurLayer).layercolor)
        TextBox1.Text = TempLayers(CurLayer).layername
        LayerEditorTreeView.Refresh()
        displaycancel = False
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If onerrflag Then On Error Resume Next
        ReDim Drawings(CurrentDrawingIndex).LayerArray(UBound(TempLayers))
        ' Arrays are reference types, so from here the drawing and the dialog hold the same array.
        Drawings(CurrentDrawingIndex).LayerArray = TempLayers
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(CurrentDrawingIndex) = True
        If Not LayerEditorTreeView.SelectedNode Is Nothing Then
            Drawings(CurrentDrawingIndex).DrawScreen.Layer = LayerEditorTreeView.SelectedNode.Tag
        End If
        ' Once the layer list has changed, 3D settings are copied, layer styles rebuilt and the
        ' drawing redrawn, in that order.
        Copy3dSettings(CurrentDrawingIndex, CurrentDrawingIndex3D)
        SetupLayersStyles(CurrentDrawingIndex)
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(CurrentDrawingIndex) = True
        DrawDrawing(CurrentDrawingIndex)
        endflag = 0
        Me.Close()
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If onerrflag Then On Error Resume Next
        endflag = 1
        Me.Close()
    End Sub
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If onerrflag Then On Error Resume Next
        ' The new layer goes one past the last index: with layers 0 to 3, indexnum is 4 and Str
        ' gives " 4", so the name is "Layer 4".
        Dim indexnum As Integer = UBound(TempLayers) + 1
        ReDim Preserve TempLayers(indexnum)

        TempLayers(indexnum).layername = "Layer" & Str(indexnum)
        TempLayers(indexnum).layercolor = Color.Black.ToArgb
        TempLayers(indexnum).Visible = 1
        ' Parent -1 makes the layer top-level, and its DisplayIndex is set to its own index.
        TempLayers(indexnum).Parent = -1
        TempLayers(indexnum).DisplayIndex = indexnum

        FillTreeview(LayerEditorTreeView, TempLayers)
        ' FillTreeview rebuilds the nodes, so the new layer is selected again by its index.
        LayerEditorTreeView.SelectedNode = GetLayerNode(LayerEditorTreeView, indexnum)
        UpdateLayerDisplay()
        Drawings(CurrentDrawingIndex).SaveFlag = True
    End Sub
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        If onerrflag Then On Error Resume Next
        Dim CurLayer As Integer = LayerEditorTreeView.SelectedNode.Tag
        Dim r As Integer = MsgBox("Delete Layer: " & TempLayers(CurLayer).layername & "?" & vbCr _
            & vbCr & "Objects with the deleted Layer will be changed to the current drawing Layer.", CType((MsgBoxStyle.OkCancel + (MsgBoxStyle.Critical + MsgBoxStyle.Question)), MsgBoxStyle), _
            "Delete Layer")
        ' MsgBox returns 1 for OK; any other answer leaves everything unchanged.
        If r <> 1 Then Exit Sub
        ' If the layer being deleted is the current one, the current layer moves to a layer that
        ' survives. Example: deleting layer 0 while it is current sets current to 1, and the shift
        ' below turns that into 0.
        If Drawings(CurrentDrawingIndex).DrawScreen.Layer = CurLayer Then
            If CurLayer = 0 Then
                Drawings(CurrentDrawingIndex).DrawScreen.Layer = 1
            Else
                Drawings(CurrentDrawingIndex).DrawScreen.Layer = 0
            End If
        End If
        Dim S As Integer

        ' Objects start at index 1. Those with kc above 0 on the deleted layer move to the current
        ' layer, except kc 6.
        For S = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If Drawings(CurrentDrawingIndex).ObjectArray(S).kc > 0 And Drawings(CurrentDrawingIndex).ObjectArray(S).layer = CurLayer Then
                If Drawings(CurrentDrawingIndex).ObjectArray(S).kc <> 6 Then
                    Drawings(CurrentDrawingIndex).ObjectArray(S).layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                End If
            End If
        Next S
        ' The remaining steps edit the working array through the drawing's reference.
        Drawings(CurrentDrawingIndex).LayerArray = TempLayers
        ' Layer indexes above the deleted one drop by one to match the shift below; deleting layer
        ' 2 moves an object on layer 5 to layer 4.
        For S = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If Drawings(CurrentDrawingIndex).ObjectArray(S).layer > CurLayer Then
                Drawings(CurrentDrawingIndex).ObjectArray(S).layer = Drawings(CurrentDrawingIndex).ObjectArray(S).layer - 1
            End If
        Next S

        Dim it As Integer
        For it = 0 To Drawings(CurrentDrawingIndex).LayerArray.Length - 1
            ' Children of the deleted layer take its parent. A parent below 0 leaves them at
            ' -1, which is the value new layers get as top-level.
            If Drawings(CurrentDrawingIndex).LayerArray(it).Parent = CurLayer Then
                If Drawings(CurrentDrawingIndex).LayerArray(CurLayer).Parent >= 0 Then
                    Drawings(CurrentDrawingIndex).LayerArray(it).Parent = Drawings(CurrentDrawingIndex).LayerArray(CurLayer).Parent
                Else
                    Drawings(CurrentDrawingIndex).LayerArray(it).Parent = -1
                End If
            End If
        Next

        ' Parent links are renumbered the same way as object layers.
        For S = 0 To UBound(Drawings(CurrentDrawingIndex).LayerArray)
            If Drawings(CurrentDrawingIndex).LayerArray(S).Parent > CurLayer Then
                Drawings(CurrentDrawingIndex).LayerArray(S).Parent -= 1
            End If
        Next

        ' Every DisplayIndex at or above the deleted layer's drops by one. Example: with display
        ' indexes 0 to 3, deleting the one at 1 turns 2 and 3 into 1 and 2; the deleted entry also
        ' drops, but it is removed below.
        Dim CurDisplayindex As Integer = Drawings(CurrentDrawingIndex).LayerArray(CurLayer).DisplayIndex
        For S = 0 To UBound(Drawings(CurrentDrawingIndex).LayerArray)
            If Drawings(CurrentDrawingIndex).LayerArray(S).DisplayIndex >= CurDisplayindex Then
                Drawings(CurrentDrawingIndex).LayerArray(S).DisplayIndex -= 1
            End If
        Next

        ' Entries after the deleted slot move down one place. Screen3d wires and terrain move with
        ' them, so per-layer 3D data keeps the same index as its layer.
        For S = CurLayer To UBound(Drawings(CurrentDrawingIndex).LayerArray) - 1
            Drawings(CurrentDrawingIndex).LayerArray(S) = Drawings(CurrentDrawingIndex).LayerArray(S + 1)
            Drawings(CurrentDrawingIndex).Screen3d(S).Wires = Drawings(CurrentDrawingIndex).Screen3d(S + 1).Wires
            Drawings(CurrentDrawingIndex).Screen3d(S).Terrain = Drawings(CurrentDrawingIndex).Screen3d(S + 1).Terrain
        Next S

        ' The last slot, now a duplicate, is dropped, and Screen3d is cut to the same upper bound.
        ReDim Preserve Drawings(CurrentDrawingIndex).LayerArray(UBound(Drawings(CurrentDrawingIndex).LayerArray) - 1)
        ReDim Preserve Drawings(CurrentDrawingIndex).Screen3d(UBound(Drawings(CurrentDrawingIndex).LayerArray))

        ' TempLayers is rebuilt from the compacted array so the tree shows the result.
        ReDim TempLayers(UBound(Drawings(CurrentDrawingIndex).LayerArray))
        TempLayers = Drawings(CurrentDrawingIndex).LayerArray

        FillTreeview(LayerEditorTreeView, TempLayers)
        UpdateLayerDisplay()
        Drawings(CurrentDrawingIndex).SaveFlag = True
        ' The current layer index is renumbered with the same rule used for objects.
        If Drawings(CurrentDrawingIndex).DrawScreen.Layer = CurLayer Then Drawings(CurrentDrawingIndex).DrawScreen.Layer = 0
        If Drawings(CurrentDrawingIndex).DrawScreen.Layer > CurLayer Then Drawings(CurrentDrawingIndex).DrawScreen.Layer -= 1
    End Sub
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        ' Color
        If onerrflag Then On Error Resume Next
        Dim newcolor As Integer
        Dim CurLayer As Integer = LayerEditorTreeView.SelectedNode.Tag
        newcolor = GetColor(TempLayers(CurLayer).layercolor)
        ' Only results below 1 are kept. An opaque ARGB color has its top bit set and is negative
        ' as an Integer, so such colors pass this test.
        If newcolor < 1 Then TempLayers(CurLayer).layercolor = newcolor
        UpdateLayerDisplay()
    End Sub
    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        If onerrflag Then On Error Resume Next
        If displaycancel = True Then Exit Sub
        Dim inTextChange As Boolean
        If inTextChange = True Then Exit Sub
        inTextChange = True
        ' Renames need a selected node, since its Tag picks the layer.
        If LayerEditorTreeView.SelectedNode Is Nothing Then Exit Sub
        If LayerEditorTreeView.SelectedNode.Index < 0 Then Exit Sub
        Dim CurLayer As Integer = LayerEditorTreeView.SelectedNode.Tag
        TempLayers(CurLayer).layername = TextBox1.Text
        ' The tree is refilled to show the new name, then the same layer is selected again by
        ' index.
        FillTreeview(LayerEditorTreeView, TempLayers)
        LayerEditorTreeView.SelectedNode = GetLayerNode(LayerEditorTreeView, CurLayer)
        inTextChange = False
    End Sub
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ShowTalrarelHelp(1011)
    End Sub
    Private Sub EditLayers_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) _
    Handles MyBase.Paint
        DrawGradientFill(e.Graphics)
    End Sub
    Private Sub EditLayers_Resize(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles MyBase.Resize
        If onerrflag Then On Error Resume Next
        ' The tree widens or narrows with the form and keeps a 20-pixel gap before the text box.
        LayerEditorTreeView.Width = TextBox1.Left - 20
    End Sub

    Private Sub LayerEditorTreeView_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles LayerEditorTreeView.AfterSelect
        If onerrflag Then On Error Resume Next
        UpdateLayerDisplay()
    End Sub
    Private Sub LayerEditorTreeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LayerEditorTreeView.DragDrop
        ' The drop is handled by a shared helper that gets the working array, so reordering acts
        ' on TempLayers.
        LayersTreeViewDragDropSub(sender, e, LayerEditorTreeView, TempLayers)
    End Sub
    Private Sub LayerEditorTreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LayerEditorTreeView.DragEnter
        If onerrflag Then On Error Resume Next
        ' Every drag that enters the tree is accepted as a move.
        e.Effect = DragDropEffects.Move
    End Sub
    Private Sub LayerEditorTreeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles LayerEditorTreeView.DragOver
        LayersTreeViewDragOverSub(sender, e, LayerEditorTreeView)
    End Sub
    Private Sub LayerEditorTreeView_DrawNode(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawTreeNodeEventArgs) Handles LayerEditorTreeView.DrawNode
        ' Nodes are drawn by the owner from the data in TempLayers.
        LayersTreeViewDrawNodeSub(e, LayerEditorTreeView, TempLayers)
    End Sub
    Private Sub LayerEditorTreeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles LayerEditorTreeView.ItemDrag
        If onerrflag Then On Error Resume Next
        ' The dragged node is the drag data that DragDrop receives.
        DoDragDrop(e.Item, DragDropEffects.Move)
    End Sub
    Private Sub LayerEditorTreeView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LayerEditorTreeView.MouseClick
        If onerrflag Then On Error Resume Next
        ' Click handling gets the working array and the drawing index.
        LayersTreeViewMouseClickSub(e, LayerEditorTreeView, TempLayers, CurrentDrawingIndex)
    End Sub
End Class
