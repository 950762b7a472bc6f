''' <summary>
''' Keeps the main form's layer tree, style list and properties preview in step with a drawing's
''' layer and style arrays. SetupLayersStyles rebuilds both controls from Drawings(index) through
''' FillTreeview and AddChildNodes, then restores the selection from DrawScreen.Layer and
''' DrawScreen.Style. Each tree node's Tag holds its row in LayerArray, and DisplayIndex holds that
''' row's place in the tree's flattened order; the lookup helpers and the drag-drop handler rely on
''' both. The tree's event handlers write visibility, parentage, order and expanded state back into
''' the array. The two module flags let a visibility click suppress one selection change and one
''' opening of the layer editor.
''' </summary>
Module LayersStyles
    ''' <summary>
    ''' Armed by a click on a node's visibility strip; LayersTreeView_BeforeSelectSub uses it once
    ''' to cancel the next selection change, then clears it.
    ''' </summary>
    Public CancelTreeviewSelectedNodeChange As Boolean
    ''' <summary>
    ''' Armed together with the flag above; LayerTreeViewClickSub uses it once to skip opening the
    ''' layer editor, then clears it.
    ''' </summary>
    Public CancelTreeviewDoubleClick As Boolean

    ''' <summary>The two colours a layer or style carries.</summary>
    Public Enum ColorType
        LayerColor
        FillColor
    End Enum

    ''' <summary>
    ''' Refills the style list in display order and the layer tree from the given drawing, then
    ''' reselects the current layer and style and refreshes the two cap images. It runs again after
    ''' a drop or an accepted layer edit, so the controls may already hold items when it starts.
    ''' </summary>
    Public Sub SetupLayersStyles(DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        Dim counter As Integer
        Dim row As Integer
        Dim thisindex As Integer

        FormMain.StylesList.Items.Clear()

        ' Walks display positions, not rows: GetStyleRowFromDisplayIndex maps each position to its
        ' StyleArray row, so a list index equals a display position. thisindex records the
        ' position whose row is the current style and stays 0 if none matches.
        For counter = 0 To UBound(Drawings(DrawingIndex).StyleArray)
            row = GetStyleRowFromDisplayIndex(Drawings(DrawingIndex).StyleArray, counter)
            FormMain.StylesList.Items.Add((Drawings(DrawingIndex).StyleArray(row).StyleName))
            If row = Drawings(DrawingIndex).DrawScreen.Style Then thisindex = counter
        Next counter

        FillTreeview(FormMain.LayerPropertiesTreeView, Drawings(DrawingIndex).LayerArray)
        ' GetLayerNode returns Nothing when no node carries the current layer, and in that case
        ' the tree is left with no selection.
        FormMain.LayerPropertiesTreeView.SelectedNode = GetLayerNode(FormMain.LayerPropertiesTreeView, Drawings(DrawingIndex).DrawScreen.Layer)
        ' This is the display position found above, not the style row; the two differ once styles
        ' have been reordered.
        FormMain.StylesList.SelectedIndex = thisindex

        SetPropertiesStartCapImage(Drawings(DrawingIndex).DrawScreen.LineStartCap)
        SetPropertiesEndCapImage(Drawings(DrawingIndex).DrawScreen.LineEndCap)

        ' The 3D layer setup runs only while the 3D view is on.
        If Talrarel.View3d Then Setup3dLayers(DrawingIndex)
    End Sub

    ''' <summary>
    ''' Puts on the start-cap button the image of the menu item for the given cap code. The codes
    ''' are the same DrawScreen values that DrawPropertiesButton passes to Pen.SetLineCap, so they
    ''' are LineCap values. Any code other than the seven listed leaves the previous image in place.
    ''' </summary>
    Public Sub SetPropertiesStartCapImage(thisindex As Integer)
        Select Case thisindex
            Case 20
                FormMain.PropertiesToolstripStartEndcap.Image = FormMain.ToolStripMenuItem9.Image
            Case 18
                FormMain.PropertiesToolstripStartEndcap.Image = FormMain.ToolStripMenuItem10.Image
            Case 19
                FormMain.PropertiesToolstripStartEndcap.Image = FormMain.ToolStripMenuItem11.Image
            Case 0
                FormMain.PropertiesToolstripStartEndcap.Image = FormMain.ToolStripMenuItem12.Image
            Case 2
                FormMain.PropertiesToolstripStartEndcap.Image = FormMain.ToolStripMenuItem13.Image
            Case 1
                FormMain.PropertiesToolstripStartEndcap.Image = FormMain.ToolStripMenuItem14.Image
            Case 3
                FormMain.PropertiesToolstripStartEndcap.Image = FormMain.ToolStripMenuItem15.Image
        End Select
    End Sub

    ''' <summary>
    ''' Does the same as SetPropertiesStartCapImage for the end-cap button, using the second set of
    ''' menu items; it handles the same seven codes, and any other code leaves the image unchanged.
    ''' </summary>
    Public Sub SetPropertiesEndCapImage(thisindex As Integer)
        Select Case thisindex
            Case 20
                FormMain.PropertiesToolstripEndEndcap.Image = FormMain.ToolStripMenuItem16.Image
            Case 18
                FormMain.PropertiesToolstripEndEndcap.Image = FormMain.ToolStripMenuItem17.Image
            Case 19
                FormMain.PropertiesToolstripEndEndcap.Image = FormMain.ToolStripMenuItem18.Image
            Case 0
                FormMain.PropertiesToolstripEndEndcap.Image = FormMain.ToolStripMenuItem19.Image
            Case 2
                FormMain.PropertiesToolstripEndEndcap.Image = FormMain.ToolStripMenuItem20.Image
            Case 1
                FormMain.PropertiesToolstripEndEndcap.Image = FormMain.ToolStripMenuItem21.Image
            Case 3
                FormMain.PropertiesToolstripEndEndcap.Image = FormMain.ToolStripMenuItem22.Image
        End Select
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from a layer array. Rows are first copied into a temporary array at their
    ''' DisplayIndex, so top-level layers are added in display order. Each root's Tag is set to its
    ''' LayerArray row, and its descendants are attached by AddChildNodes through the Parent field.
    ''' </summary>
    Public Sub FillTreeview(theTreeView As TreeView, theseLayers() As globals.LayerType)
        If onerrflag Then On Error Resume Next
        Dim listCounter As Integer

        With theTreeView
            .BeginUpdate()
            ' Mono's Clear selects the next node in place of a removed selected one and raises
            ' AfterSelect, which would make that node's layer the current one.
            If Type.GetType("Mono.Runtime") IsNot Nothing Then .SelectedNode = Nothing
            .Nodes.Clear()
            ' Owner-drawn text hands node painting to LayersTreeViewDrawNodeSub, which draws the
            ' colour swatch and the visibility icon.
            .DrawMode = TreeViewDrawMode.OwnerDrawText
            .Font = New Font("Arial", 9, FontStyle.Bold)
            .ShowNodeToolTips = False


            ' DisplayIndex values must be a permutation of 0 to Length-1. A duplicate leaves some
            ' slot at its default value. With error resumption on, an out-of-range value makes
            ' that row's copy fail and be skipped.
            Dim templayers(theseLayers.Length - 1) As globals.LayerType
            Dim Node As TreeNode

            For listCounter = 0 To theseLayers.Length - 1   ' This has to accomodate blank rows ?????
                templayers(theseLayers(listCounter).DisplayIndex) = theseLayers(listCounter)
            Next

            For listCounter = 0 To templayers.Length - 1
                ' Only roots, marked by Parent = -1, are added here. Parent holds the parent's
                ' LayerArray row, so children come in through AddChildNodes.
                If templayers(listCounter).Parent = -1 Then
                    Node = .Nodes.Add(" " & templayers(listCounter).layername)
                    ' Tag must be the LayerArray row, not the display position, because every
                    ' other routine indexes the layer array with it. Example: if row 3 has
                    ' DisplayIndex 0, templayers(0) holds row 3's data and the Tag becomes 3.
                    Node.Tag = GetLayerFromDisplayIndex(listCounter, theseLayers)
                    ' The node name equals its text. The drag-drop handler compares names to
                    ' detect a drop onto the source itself, so two layers with the same name look
                    ' alike there.
                    Node.Name = Node.Text
                    Node.ToolTipText = Node.Text

                    AddChildNodes(Node, Node.Tag, theseLayers)

                    ' Expanding only after the children exist restores the stored Expanded state;
                    ' layers stored as collapsed stay collapsed.
                    If theseLayers(Node.Tag).Expanded Then Node.Expand()
                End If
            Next listCounter
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Adds under node every row whose Parent equals layerindex, in LayerArray row order rather
    ''' than DisplayIndex order, and recurses for each child. Parent links must form a tree, and
    ''' each level scans the whole array.
    ''' </summary>
    Private Sub AddChildNodes(node As TreeNode, layerindex As Integer, thisLayerArray() As globals.LayerType)
        'Recursive sub that adds child nodes
        If onerrflag Then On Error Resume Next

        Dim childcount As Integer
        Dim childNode As TreeNode

        For childcount = 0 To thisLayerArray.Length - 1
            If thisLayerArray(childcount).Parent = layerindex Then
                childNode = node.Nodes.Add(" " & thisLayerArray(childcount).layername)
                ' Like a root's, a child's Tag is its LayerArray row.
                childNode.Tag = childcount
                childNode.Name = childNode.Text
                AddChildNodes(childNode, childcount, thisLayerArray)

                If thisLayerArray(childcount).Expanded Then childNode.Expand()
            End If
        Next childcount
    End Sub

    ''' <summary>
    ''' Copies a layer's Visible value to its children, and on down from each child, but only while
    ''' the layer passed in is expanded; children of a collapsed layer keep their own values.
    ''' Example: if layer 2 is expanded with Visible 0, every row whose Parent is 2 gets 0, and the
    ''' copy then continues from each of those rows, stopping at any that is collapsed.
    ''' </summary>
    Public Sub SetChildNodes(layerindex As Integer, theseLayers() As globals.LayerType)
        If onerrflag Then On Error Resume Next

        Dim childcount As Integer

        For childcount = 0 To theseLayers.Length - 1
            If theseLayers(childcount).Parent = layerindex Then
                If theseLayers(layerindex).Expanded Then
                    theseLayers(childcount).Visible = theseLayers(layerindex).Visible
                    SetChildNodes(childcount, theseLayers)
                End If
            End If
        Next childcount
    End Sub

    ''' <summary>
    ''' Finds the node whose Tag equals a LayerArray row. Each root is checked; when a root doesn't
    ''' match, its whole subtree is flattened by GetChildren and searched. Returns Nothing when no
    ''' node matches.
    ''' </summary>
    Public Function GetLayerNode(theTreeView As TreeView, thelayer As Integer) As TreeNode
        If onerrflag Then On Error Resume Next

        Dim objNode As TreeNode
        Dim objNodes As List(Of TreeNode)
        Dim returnvalue As TreeNode

        For Each objNode In theTreeView.Nodes
            ' CInt on the Tag relies on every node carrying an integer row, as FillTreeview and
            ' AddChildNodes assign.
            If CInt(objNode.Tag) = thelayer Then
                returnvalue = objNode
                Exit For
            Else
                If objNode.GetNodeCount(True) > 0 Then
                    objNodes = GetChildren(objNode)

                    For Each SubNodeThing As TreeNode In objNodes
                        If CInt(SubNodeThing.Tag) = thelayer Then
                            returnvalue = SubNodeThing
                            Exit For
                        End If
                    Next
                End If
            End If
        Next

        Return returnvalue

    End Function

    ''' <summary>
    ''' Runs the same search as GetLayerNode but returns the match's Index, which is its position
    ''' among its own siblings rather than in the whole tree. Returns 0 when nothing matches.
    ''' </summary>
    Public Function GetDisplayIndexFromLayer(theTreeView As TreeView, thelayer As Integer) As Integer

        If onerrflag Then On Error Resume Next

        Dim objNode As TreeNode
        Dim objNodes As List(Of TreeNode)

        For Each objNode In theTreeView.Nodes
            If CInt(objNode.Tag) = thelayer Then
                GetDisplayIndexFromLayer = objNode.Index
                Exit For
            Else
                If objNode.GetNodeCount(True) > 0 Then
                    objNodes = GetChildren(objNode)

                    For Each SubNodeThing As TreeNode In objNodes
                        If CInt(SubNodeThing.Tag) = thelayer Then
                            GetDisplayIndexFromLayer = SubNodeThing.Index
                            Exit For
                        End If
                    Next
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' Flattens the subtree below parentNode, leaving parentNode itself out. The order is depth
    ''' first, so each child comes before its own descendants.
    ''' </summary>
    Public Function GetChildren(parentNode As TreeNode) As List(Of TreeNode)
        If onerrflag Then On Error Resume Next

        ' make a list to hold the results
        Dim nodes As New List(Of TreeNode)

        ' get all of the children
        GetAllChildren(parentNode, nodes)

        ' return the list
        Return nodes
    End Function

    ''' <summary>
    ''' Appends into the caller's list instead of returning one, so a single list collects every
    ''' level.
    ''' </summary>
    Private Sub GetAllChildren(parentNode As TreeNode, nodes As List(Of TreeNode))
        If onerrflag Then On Error Resume Next
        ' put all child nodes in the collection
        For Each childNode As TreeNode In parentNode.Nodes
            nodes.Add(childNode)
            GetAllChildren(childNode, nodes)
        Next
    End Sub

    ''' <summary>
    ''' Searches linearly for the row whose DisplayIndex equals the given position. When no row
    ''' matches it returns 0, which can't be told apart from row 0.
    ''' </summary>
    Public Function GetLayerFromDisplayIndex(displayindex As Integer, theseLayers() As globals.LayerType) As Integer
        If onerrflag Then On Error Resume Next
        For counter As Integer = 0 To theseLayers.Length - 1
            If theseLayers(counter).DisplayIndex = displayindex Then
                GetLayerFromDisplayIndex = counter
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Paints one layer node. It clears the node's bounds to white and fills a swatch in the layer
    ''' colour from 30 pixels in. A selected node gets a dashed green outline. The name is written
    ''' in black or white for contrast, and a visibility icon goes in the first 32 pixels, the strip
    ''' where LayersTreeViewMouseClickSub reads visibility clicks.
    ''' </summary>
    Public Sub LayersTreeViewDrawNodeSub(e As System.Windows.Forms.DrawTreeNodeEventArgs, thisTreeView As TreeView, theselayers() As globals.LayerType)

        Dim layerpen As Pen
        Dim thebrush As SolidBrush
        Dim blackbrush As SolidBrush

        ' A node with empty bounds is skipped.
        If e.Node.Bounds.Width > 0 Then
            If e.Node.Bounds.Height > 0 Then

                e.Graphics.FillRectangle(System.Drawing.Brushes.White, e.Node.Bounds.Left, e.Node.Bounds.Top, e.Node.Bounds.Width, e.Node.Bounds.Height)

                ' Guards against a Tag past the end of the array, so a tree out of step with the
                ' layers draws nothing for that node.
                If CInt(e.Node.Tag) < theselayers.Length Then

                    ' layercolor holds a packed ARGB integer.
                    thebrush = New SolidBrush(Color.FromArgb(theselayers(e.Node.Tag).layercolor))

                    Try
                        e.Graphics.FillRectangle(thebrush, e.Node.Bounds.Left + 30, e.Node.Bounds.Top + 2, e.Node.Bounds.Width + 6, e.Node.Bounds.Height - 2)

                        If (e.State And TreeNodeStates.Selected) <> 0 Then
                            layerpen = New Pen(System.Drawing.Brushes.LimeGreen)

                            Try
                                layerpen.Width = 2
                                layerpen.DashStyle = Drawing2D.DashStyle.Dash
                                e.Graphics.DrawRectangle(layerpen, e.Node.Bounds.Left + 0, e.Node.Bounds.Top, e.Node.Bounds.Width + 38, e.Node.Bounds.Height)
                            Finally
                                If layerpen IsNot Nothing Then layerpen.Dispose()
                            End Try

                        End If

                        blackbrush = New SolidBrush(Color.Black)

                        Try
                            ' CInt on the first channel makes the sum Integer arithmetic; adding
                            ' three Byte values alone would overflow past 255. Example: yellow
                            ' (255,255,0) sums to 510 and gets black text, while blue (0,0,255)
                            ' sums to 255 and gets white.
                            If CInt(thebrush.Color.R) + thebrush.Color.G + thebrush.Color.B > 384 Then
                                blackbrush.Color = Color.Black
                            Else
                                blackbrush.Color = Color.White
                            End If

                            e.Graphics.DrawString(e.Node.Text, thisTreeView.Font, blackbrush, e.Bounds.Left + 33, e.Bounds.Top + 2)

                            If e.Node.Tag IsNot Nothing Then
                                Dim thimes As Single = 1

                                ' Visible is a three-state code: 1 draws the green icon, 2 the
                                ' orange one, and any other value, including 0, the red one.
                                Select Case theselayers(e.Node.Tag).Visible
                                    Case 1
                                        e.Graphics.DrawImage(My.Resources.Resources.signal_green_icon, e.Node.Bounds.Left, e.Node.Bounds.Top + 1, 32 * thimes, e.Node.Bounds.Height * thimes)
                                    Case 2
                                        e.Graphics.DrawImage(My.Resources.Resources.signal_orange_icon, e.Node.Bounds.Left, e.Node.Bounds.Top + 1, 32 * thimes, e.Node.Bounds.Height * thimes)
                                    Case Else
                                        e.Graphics.DrawImage(My.Resources.Resources.signal_red_icon, e.Node.Bounds.Left, e.Node.Bounds.Top + 1, 32 * thimes, e.Node.Bounds.Height * thimes)
                                End Select

                            End If

                        Finally
                            If blackbrush IsNot Nothing Then blackbrush.Dispose()
                        End Try
                    Finally
                        If thebrush IsNot Nothing Then thebrush.Dispose()
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits a click by its horizontal place within the node: the first 30 pixels set visibility,
    ''' and 30 or more selects the node. In the strip, more than 20 pixels in sets Visible 0, more
    ''' than 10 sets 2, and anything else sets 1. Example: with Left 40, a click at X 55 is 15
    ''' pixels in and sets 2.
    ''' </summary>
    Public Sub LayersTreeViewMouseClickSub(e As System.Windows.Forms.MouseEventArgs, thisTreeView As TreeView, theseLayers() As globals.LayerType, drawingindex As Integer)
        If onerrflag Then On Error Resume Next

        Dim thisnode As TreeNode
        Dim layer As Integer

        thisnode = thisTreeView.GetNodeAt(e.X, e.Y)
        If thisnode Is Nothing Then Exit Sub
        layer = thisnode.Tag

        If e.X > thisnode.Bounds.Left And e.X < thisnode.Bounds.Left + 30 Then
            Select Case e.X
                Case Is > thisnode.Bounds.Left + 20
                    theseLayers(layer).Visible = 0
                Case Is > thisnode.Bounds.Left + 10
                    theseLayers(layer).Visible = 2
                Case Else
                    theseLayers(layer).Visible = 1
            End Select

            ' Children of an expanded layer take the new value before the drawing is redrawn.
            SetChildNodes(layer, theseLayers)

            DrawObjects.DrawDrawing(drawingindex)
            ' Arms the two one-shot flags, so LayersTreeView_BeforeSelectSub cancels the next
            ' selection change and the next call to LayerTreeViewClickSub opens no editor.
            CancelTreeviewSelectedNodeChange = True
            CancelTreeviewDoubleClick = True
        ElseIf e.X >= thisnode.Bounds.Left + 30 Then

            thisTreeView.SelectedNode = thisnode
        End If


        ' If the highlighted object now lies on a layer with Visible 0, the highlight is dropped
        ' and the whole view refreshed. This check reads CurrentDrawingIndex, not the drawingindex
        ' argument.
        If HighlightObject > 0 Then
            If Drawings(CurrentDrawingIndex).LayerArray(Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).layer).Visible = 0 Then
                HighlightObject = 0
                TotalRefresh()
            End If
        End If

        ' Repaints the tree so the changed visibility icons show.
        thisTreeView.Refresh()

    End Sub

    ''' <summary>
    ''' Moves a dragged node to the drop point, then rewrites Parent and DisplayIndex in the layer
    ''' array from the resulting tree. NodeSection, set by LayersTreeViewDragOverSub, picks the
    ''' spot: 1 inserts before the target as a sibling, 2 inserts after it, and any other value
    ''' makes the source the target's last child. The source is cloned into place and then removed,
    ''' so its Tag and subtree travel with the clone.
    ''' </summary>
    Public Sub LayersTreeViewDragDropSub(sender As Object, e As System.Windows.Forms.DragEventArgs, thisTreeView As TreeView, theseLayers() As globals.LayerType)
        If onerrflag Then On Error Resume Next

        ' Drops that don't carry a TreeNode are ignored.
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", False) Then
        Else
            Exit Sub
        End If

        Dim DestinationNode As TreeNode
        Dim SourceNode As TreeNode
        Dim pt As Point

        pt = CType(sender, TreeView).PointToClient(New Point(e.X, e.Y))
        DestinationNode = (CType(sender, TreeView)).GetNodeAt(pt)

        If DestinationNode Is Nothing Then
            ' A drop below the last node targets the last root.
            DestinationNode = thisTreeView.Nodes(thisTreeView.Nodes.Count - 1)
        End If
        SourceNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)


        ' Names are node texts, so a drop onto another layer with the same name is also refused
        ' here.
        If DestinationNode.Name = SourceNode.Name Then
            Exit Sub
        End If

        ' Walks up from the target and refuses a drop into the source's own subtree, since
        ' removing the source would then remove the clone with it.
        Dim AncestorNode As TreeNode = DestinationNode.Parent
        Do While AncestorNode IsNot Nothing
            If AncestorNode Is SourceNode Then Exit Sub
            AncestorNode = AncestorNode.Parent
        Loop

        Select Case NodeSection
            Case 1
                If DestinationNode.Level = 0 Then
                    thisTreeView.Nodes.Insert(DestinationNode.Index, SourceNode.Clone)
                Else

                    DestinationNode.Parent.Nodes.Insert(DestinationNode.Index, SourceNode.Clone)
                End If
            Case 2
                If DestinationNode Is Nothing Then
                    'If the node is dropped below the limit of the 
                    'nodes of the tree then it is added as a child of the root.
                    thisTreeView.Nodes.Add(SourceNode.Clone)
                Else
                    If DestinationNode.Level = 0 Then
                        If DestinationNode.Index = thisTreeView.Nodes.Count Then
                            thisTreeView.Nodes.Add(SourceNode.Clone)
                        Else
                            thisTreeView.Nodes.Insert(DestinationNode.Index + 1, SourceNode.Clone)
                        End If
                    Else
                        If DestinationNode.Index = DestinationNode.Parent.Nodes.Count Then
                            DestinationNode.Parent.Nodes.Add(SourceNode.Clone)
                        Else
                            DestinationNode.Parent.Nodes.Insert(DestinationNode.Index + 1, SourceNode.Clone)
                        End If

                    End If
                End If
            Case Else
                DestinationNode.Nodes.Add(SourceNode.Clone)
                DestinationNode.Expand()
        End Select
        ' Mono's Remove selects another node in place of a removed selected one and raises
        ' AfterSelect, as Clear does in FillTreeview.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then thisTreeView.SelectedNode = Nothing
        ' Removal comes after the clone is inserted, so the source's position is still valid when
        ' the destination is chosen.
        SourceNode.Remove()

        Dim ThisNode As TreeNode
        Dim objNodes As List(Of TreeNode)
        Dim thiscounter As Integer

        ' Rebuilds the order from the tree. Each root gets Parent -1 and the next counter value;
        ' its descendants, in GetChildren order, get their node parent's Tag and the following
        ' values. Example: roots A, with children B and C, and D give DisplayIndex A 0, B 1, C 2,
        ' D 3, with B and C parented to A's row.
        For Each ThisNode In thisTreeView.Nodes
            theseLayers(ThisNode.Tag).Parent = -1
            theseLayers(ThisNode.Tag).DisplayIndex = thiscounter
            thiscounter += 1

            If ThisNode.GetNodeCount(True) > 0 Then
                objNodes = GetChildren(ThisNode)

                For Each SubNodeThing As TreeNode In objNodes
                    theseLayers(SubNodeThing.Tag).Parent = SubNodeThing.Parent.Tag
                    theseLayers(SubNodeThing.Tag).DisplayIndex = thiscounter
                    thiscounter += 1
                Next
            End If
        Next

        ' Refilling from the rewritten array makes the controls match the stored order and
        ' reselects the current layer.
        SetupLayersStyles(CurrentDrawingIndex)

        ' Reset so that the next drag starts without trying to undraw an earlier marker.
        OldNodeSection = 0

    End Sub

    ''' <summary>
    ''' Tracks where a drag would land. It scrolls the tree near its top or bottom edge and classes
    ''' the pointer's offset into the target as section 1 (top quarter), 2 (bottom quarter) or 3
    ''' (middle). It then draws a reversible line and frame at the matching edge or centre.
    ''' NodeSection is kept for LayersTreeViewDragDropSub, while OldNodeSection and the static
    ''' points remember the previous marker so it can be undrawn.
    ''' </summary>
    Public Sub LayersTreeViewDragOverSub(sender As Object, e As System.Windows.Forms.DragEventArgs, thisTreeView As TreeView)
        If onerrflag Then On Error Resume Next

        Dim pt As Point
        Dim DestinationNode As TreeNode
        Dim RectangleWidth As Integer = 30

        pt = (CType(sender, TreeView)).PointToClient(New Point(e.X, e.Y))
        DestinationNode = (CType(sender, TreeView)).GetNodeAt(pt)
        ' Static locals keep the last marker's screen points between calls; their initialisers run
        ' only on the first call.
        Static lineX1 As Point = thisTreeView.PointToScreen(New Point(DestinationNode.Bounds.Left, DestinationNode.Bounds.Top))
        Static lineX2 As Point = thisTreeView.PointToScreen(New Point(DestinationNode.Bounds.Right + RectangleWidth, DestinationNode.Bounds.Top))

        Dim rect As Rectangle

        If Not DestinationNode Is Nothing Then

            Select Case pt.Y
                Case Is < DestinationNode.Bounds.Height
                    ' The first case fires within one node height of the client area's top and the
                    ' second within one node height of its bottom. Each sends the tree's window
                    ' the same message, with wParam 0 or 1.
                    SendMessage(thisTreeView.Handle, &H115, 0, 1)
                Case Is > thisTreeView.ClientSize.Height - DestinationNode.Bounds.Height
                    SendMessage(thisTreeView.Handle, &H115, 1, 1)
            End Select

            ' Example: with a node height of 16, offsets 0 to 4 give section 1, 12 and above give
            ' section 2, and 5 to 11 give section 3.
            Select Case pt.Y - (DestinationNode.Bounds.Y)
                Case Is <= Math.Floor(DestinationNode.Bounds.Height * CDbl(1 / 4))
                    NodeSection = 1
                Case Is >= Math.Ceiling(DestinationNode.Bounds.Height * CDbl(3 / 4))
                    NodeSection = 2
                Case Else
                    NodeSection = 3
            End Select


            rect = New Rectangle(lineX1.X, lineX1.Y - 2, RectangleWidth + lineX2.X - lineX1.X, 4)

            ' Drawing a reversible line or frame a second time at the same points erases it, so
            ' the previous marker is drawn again here to remove it before the new one is placed.
            If OldNodeSection > 0 Then
                If lineX2.X > 0 Then
                    ControlPaint.DrawReversibleLine(lineX1, lineX2, Color.Yellow)
                    ControlPaint.DrawReversibleFrame(rect, Color.Green, FrameStyle.Thick)
                End If
            End If

            Select Case NodeSection
                Case 1
                    lineX1 = thisTreeView.PointToScreen(New Point(DestinationNode.Bounds.Left, DestinationNode.Bounds.Top))
                    lineX2 = thisTreeView.PointToScreen(New Point(DestinationNode.Bounds.Right + RectangleWidth, DestinationNode.Bounds.Top))
                Case 2
                    lineX1 = thisTreeView.PointToScreen(New Point(DestinationNode.Bounds.Left, DestinationNode.Bounds.Bottom))
                    lineX2 = thisTreeView.PointToScreen(New Point(DestinationNode.Bounds.Right + RectangleWidth, DestinationNode.Bounds.Bottom))
                Case Else
                    lineX1 = thisTreeView.PointToScreen(New Point(DestinationNode.Bounds.Left, (DestinationNode.Bounds.Top + DestinationNode.Bounds.Bottom) / 2))
                    lineX2 = thisTreeView.PointToScreen(New Point(DestinationNode.Bounds.Right + RectangleWidth, (DestinationNode.Bounds.Top + DestinationNode.Bounds.Bottom) / 2))
            End Select
            rect = New Rectangle(lineX1.X, lineX1.Y - 2, RectangleWidth + lineX2.X - lineX1.X, 4)


            ControlPaint.DrawReversibleLine(lineX1, lineX2, Color.Yellow)
            ControlPaint.DrawReversibleFrame(rect, Color.Green, FrameStyle.Thick)
            ' A nonzero value records that a marker is on screen and must be undrawn next time.
            OldNodeSection = NodeSection
        End If

    End Sub

    ''' <summary>
    ''' Makes the selected node's layer the drawing's current layer and redraws the properties
    ''' preview. The picture box and symbols toolbar are repainted only while the picture box is
    ''' visible.
    ''' </summary>
    Public Sub LayersTreeViewAfterSelectSub(sender As Object, e As System.Windows.Forms.TreeViewEventArgs, drawingindex As Integer)
        If onerrflag Then On Error Resume Next
        Drawings(drawingindex).DrawScreen.Layer = e.Node.Tag
        DrawPropertiesButton()

        If FormMain.PictureBox2.Visible Then
            FormMain.PictureBox2.Invalidate()
            FormMain.SymbolsToolbar.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Cancels one selection change after a visibility click and disarms the flag, so later
    ''' selections go through.
    ''' </summary>
    Public Sub LayersTreeView_BeforeSelectSub(e As System.Windows.Forms.TreeViewCancelEventArgs)
        If onerrflag Then On Error Resume Next
        If CancelTreeviewSelectedNodeChange Then
            CancelTreeviewSelectedNodeChange = False
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Stores the collapsed state in the current drawing's layer row. When the event comes from the
    ''' control named LayerFlyoutTreeView, the matching node in the main layer tree is collapsed
    ''' too. For any other sender the local stays Nothing and nothing more is done.
    ''' </summary>
    Public Sub LayersTreeviewCollapseSub(sender As Object, e As System.Windows.Forms.TreeViewEventArgs)
        If onerrflag Then On Error Resume Next
        Dim theCollapsedNode As TreeNode

        Drawings(CurrentDrawingIndex).LayerArray(e.Node.Tag).Expanded = False

        Select Case sender.name
            Case "LayerFlyoutTreeView"
                theCollapsedNode = GetLayerNode(FormMain.LayerPropertiesTreeView, e.Node.Tag)
        End Select


        If (theCollapsedNode IsNot Nothing) Then
            theCollapsedNode.Collapse()
        End If

    End Sub

    ''' <summary>
    ''' Mirrors the collapse handler: it stores Expanded = True and repeats an expansion from the
    ''' flyout tree on the main layer tree.
    ''' </summary>
    Public Sub LayersTreeviewExpandSub(sender As Object, e As System.Windows.Forms.TreeViewEventArgs)
        If onerrflag Then On Error Resume Next
        Dim theExpandedNode As TreeNode

        Drawings(CurrentDrawingIndex).LayerArray(e.Node.Tag).Expanded = True

        Select Case sender.name
            Case "LayerFlyoutTreeView"
                theExpandedNode = GetLayerNode(FormMain.LayerPropertiesTreeView, e.Node.Tag)
        End Select

        If (theExpandedNode IsNot Nothing) Then
            theExpandedNode.Expand()
        End If

    End Sub

    ''' <summary>
    ''' Opens the layer editor unless a visibility click has just armed CancelTreeviewDoubleClick;
    ''' in that case the flag is cleared and nothing opens. An undo point is saved first. If the
    ''' dialog leaves endflag at 1, that undo is applied at once, the newest redo entry is dropped
    ''' and the 3D settings are copied. Otherwise the layer controls are rebuilt from the edited
    ''' drawing.
    ''' </summary>
    Public Sub LayerTreeViewClickSub()
        If onerrflag Then On Error Resume Next

        If CancelTreeviewDoubleClick Then
            CancelTreeviewDoubleClick = False
            Exit Sub
        End If

        SaveUndoAction("Edit Layer")
        ' Cleared before the dialog so that a leftover 1 can't make this call undo the edit.
        endflag = 0

        Using EditLayers As New EditLayers
            EditLayers.ShowDialog()
            If endflag = 1 Then
                UndoAction(False)
                RedoDrawings.Remove(RedoDrawings(RedoDrawings.Count - 1))
                Copy3dSettings(CurrentDrawingIndex, CurrentDrawingIndex3D)
            Else
                SetupLayersStyles(CurrentDrawingIndex)
            End If
            ' Cleared again so that the next dialog starts from 0.
            endflag = 0
        End Using

    End Sub

    ''' <summary>
    ''' Renders the properties-button preview for the current drawing off screen. It fills a strip
    ''' in the current layer's colour from x 50 and writes "layer - style" in a contrasting colour.
    ''' A short sample line is drawn through DrawObjects.DrawObject with the current style, layer
    ''' colour and line caps. A clone then replaces the picture box's image.
    ''' </summary>
    Public Sub DrawPropertiesButton()
        Dim thistype As globals.ObjectType

        If onerrflag Then On Error Resume Next

        ' A CurrentDrawingIndex of 0 leaves the preview untouched.
        If CurrentDrawingIndex = 0 Then Exit Sub

        Dim gwidth As Integer = FormMain.PropertiesPb.Width
        Dim gheight As Integer = FormMain.PropertiesPb.Height

        Dim display As New Bitmap(gwidth, gheight)
        Dim dcgoutput As Graphics = Graphics.FromImage(display)

        dcgoutput.Clear(Color.FromArgb(Talrarel.BackgroundColor))

        Dim plotscale As Integer = 30
        Dim height As Integer = 20
        Dim layer As Integer
        Dim style As Integer

        Dim layercolor As Integer

        layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer

        ' A current layer or style outside its array leaves the old preview in place; the bitmap
        ' and graphics are disposed before leaving.
        If layer > UBound(Drawings(CurrentDrawingIndex).LayerArray) Then
            dcgoutput.Dispose()
            display.Dispose()
            Exit Sub
        End If

        If Drawings(CurrentDrawingIndex).LayerArray(layer).layercolor = 0 Then
            layercolor = 0
        Else
            layercolor = Drawings(CurrentDrawingIndex).LayerArray(layer).layercolor
        End If


        style = Drawings(CurrentDrawingIndex).DrawScreen.Style

        If style > UBound(Drawings(CurrentDrawingIndex).StyleArray) Then
            dcgoutput.Dispose()
            display.Dispose()
            Exit Sub
        End If


        ' When the layer colour equals the background, the background is cleared to black or white
        ' by the same channel-sum rule, so the strip stays distinct. Example: layer and background
        ' both white, summing to 765, give a black background.
        If layercolor = Talrarel.BackgroundColor Then
            Using labelbrush1 = New SolidBrush(Color.FromArgb(layercolor)), labelbrush2 = New SolidBrush(Color.Black)
                If CInt(labelbrush1.Color.R) + labelbrush1.Color.G + labelbrush1.Color.B > 384 Then
                    labelbrush2.Color = Color.Black
                Else
                    labelbrush2.Color = Color.White
                End If
                dcgoutput.Clear(labelbrush2.Color)
            End Using
        Else
            dcgoutput.Clear(Color.FromArgb(Talrarel.BackgroundColor))
        End If

        Dim thetext As String

        Using sb As New SolidBrush(Color.FromArgb(layercolor)), thefont As New Font("Microsoft San Serif", 9, FontStyle.Bold)
            dcgoutput.ResetTransform()
            dcgoutput.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            dcgoutput.FillRectangle(sb, 50, 0, display.Width, display.Height)
            If CInt(sb.Color.R) + sb.Color.G + sb.Color.B > 384 Then
                sb.Color = Color.Black
            Else
                sb.Color = Color.White
            End If


            thetext = " " & Drawings(CurrentDrawingIndex).LayerArray(layer).layername & " - " & Drawings(CurrentDrawingIndex).StyleArray(style).StyleName
            dcgoutput.DrawString(thetext, thefont, sb, 50, 4)

        End Using

        Dim scale As Single

        ' Offset 0 gives a fixed scale of 2. Otherwise the scale is six times the offset, floored
        ' at 0.001 so it stays positive. Example: offset 0.5 gives 3, so the sample line runs from
        ' x 0.3 to 4.2 at y 0.75.
        If Drawings(CurrentDrawingIndex).StyleArray(style).Offset = 0 Then
            scale = 2
        Else
            scale = Drawings(CurrentDrawingIndex).StyleArray(style).Offset * 6
            If scale <= 0.001 Then scale = 0.001
        End If


        With thistype
            .kc = 1
            .x1 = scale * 0.1
            .x2 = scale * 1.4
            .y1 = scale * 0.25
            .y2 = scale * 0.25
            .Style = style
            .layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer

            SetScale(dcgoutput, plotscale, 0, 0, scale)


            Using mp As New Pen(Color.Black)
                dcgoutput.SmoothingMode = Drawing2D.SmoothingMode.None
                SetPenColorStyle(0, dcgoutput, mp, CurrentDrawingIndex, 0, style)
                ' SetPenColorStyle sets the pen from the style, and the colour is then forced to
                ' the layer colour.
                mp.Color = Color.FromArgb(layercolor)

                ' Raises the width to at least 1.8 times scale over plotscale, e.g. 0.12 at scale
                ' 2, so a thin style still shows in the small preview.
                If mp.Width < (1.8 * scale / plotscale) Then mp.Width = CSng(1.8 * scale / plotscale)

                mp.SetLineCap(Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap, Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap, Drawing2D.DashCap.Flat)
                DrawObjects.DrawObject(2, 0, CurrentDrawingIndex, thistype, dcgoutput, mp, plotscale, height, scale, 0, 0, False)
            End Using
        End With

        Dim oldImage As Image = FormMain.PropertiesPb.Image
        ' The clone gives the picture box its own bitmap, so display can be disposed below. The
        ' old image is disposed only after it has been replaced.
        FormMain.PropertiesPb.Image = display.Clone
        If oldImage IsNot Nothing Then oldImage.Dispose()
        dcgoutput.Dispose()
        display.Dispose()

    End Sub

    ''' <summary>
    ''' Hands item painting to Draw.DrawStylesList, then measures every item's text and sets the
    ''' horizontal scroll extent to the longest name plus 25 pixels.
    ''' </summary>
    Public Sub StylesList_DrawItemSub(e As System.Windows.Forms.DrawItemEventArgs, theList As ListBox)
        If onerrflag Then On Error Resume Next

        Dim listcounter As Integer
        Dim itemWidth As Integer
        Dim maxWidth As Integer

        Draw.DrawStylesList(CurrentDrawingIndex, Drawings(CurrentDrawingIndex).StyleArray, theList, e.Index, e.Font, e.Graphics, e.Bounds.X, e.Bounds.Y)

        For listcounter = 0 To theList.Items.Count - 1
            itemWidth = CInt(e.Graphics.MeasureString(theList.Items(listcounter).ToString, theList.Font).Width)
            If itemWidth > maxWidth Then
                maxWidth = itemWidth
            End If
        Next
        theList.HorizontalExtent = maxWidth + 25

    End Sub

    ''' <summary>
    ''' A right-button press opens the style editor as a modal dialog and clears
    ''' StylesListMouseDown; any other button changes nothing here.
    ''' </summary>
    Public Sub StylesList_MouseDownSub(e As System.Windows.Forms.MouseEventArgs)
        If onerrflag Then On Error Resume Next

        If e.Button = Windows.Forms.MouseButtons.Right Then
            Using EditStyles As New EditStyles
                EditStyles.ShowDialog()
            End Using
            StylesListMouseDown = False
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Maps the list position back to a StyleArray row. While ObjectTabEdit is set, the style goes
    ''' to the object at DragObjectRow, which is saved with an undo label, redrawn and shown again
    ''' in its grid. Otherwise the row becomes the drawing's current style and the preview is
    ''' redrawn.
    ''' </summary>
    Public Sub StylesList_SelectedIndexChangedSub(theList As ListBox)
        If onerrflag Then On Error Resume Next
        Dim style As Integer
        Dim thisobject As ObjectType

        style = GetStyleRowFromDisplayIndex(Drawings(CurrentDrawingIndex).StyleArray, theList.SelectedIndex)

        If ObjectTabEdit Then
            thisobject = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
            thisobject.Style = style
            Objects.SaveObject(thisobject, 1, DragObjectRow, True, "Change Object Style", False, CurrentDrawingIndex)
            DrawObjects.DrawObjectWindowMultiple(CurrentDrawingIndex, DragObjectRow)
            TotalRefresh()
            SetUpObjectDGV(DragObjectRow)

        Else
            Drawings(CurrentDrawingIndex).DrawScreen.Style = style
            DrawPropertiesButton()
        End If

        theList.Refresh()

    End Sub

    ''' <summary>
    ''' Records the object row for the profile dialog, saves an undo point and shows the dialog. If
    ''' the caller's endflag is 1 afterwards, the undo point just saved is discarded and endflag is
    ''' reset to 0.
    ''' </summary>
    Public Sub ShowProfileDialog(drawingIndex As Integer, objectNumber As Integer, ByRef endflag As Integer)
        If onerrflag Then On Error Resume Next

        ObjectListObjectRow = objectNumber

        SaveUndoAction("Edit Profile")

        Using EditProfiles As New Profile
            EditProfiles.ShowDialog()

            If endflag = 1 Then
                UndoDrawings.Remove(UndoDrawings(UndoDrawings.Count - 1))
                endflag = 0
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Private, and called in this module only by the drag-over handler to scroll the tree.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
End Module
