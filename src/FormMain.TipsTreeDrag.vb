Option Explicit On

Partial Public Class FormMain
    ''' <summary>Only called when ClipboardListenerSupported is set, which it never is off Windows.</summary>
    Private Declare Function RemoveClipboardFormatListener Lib "user32.dll" (ByVal hwnd As IntPtr) As Boolean
    Private TipToolTip As New ToolTip

    Private Sub ReportVBError(ByVal ProcName As String)
        HandleError("FormMain." & ProcName)
    End Sub

    ''' <summary>
    ''' Shows a tip at screen point x, y for Duration ms (0: the tooltip's usual time); TipIcon is a
    ''' ToolTipIcon value.
    ''' </summary>
    Private Sub Tip(ByVal TipText As String, ByVal x As Integer, ByVal y As Integer, ByVal Duration As Integer, ByVal IsBalloon As Boolean, ByVal TipIcon As Integer)
        If onerrflag Then On Error Resume Next
        If Duration <= 0 Then Duration = TipToolTip.AutoPopDelay
        TipToolTip.IsBalloon = IsBalloon
        TipToolTip.ToolTipIcon = CType(TipIcon, ToolTipIcon)
        TipToolTip.Show(TipText, Me, PointToClient(New Point(x, y)), Duration)
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        FormMainResize(False)
    End Sub

    ''' <summary>Marks the symbol cell under the mouse; DrawSymbolsToolBar draws the mark.</summary>
    Private Sub PictureBox2_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles PictureBox2.MouseMove, PictureBox4.MouseMove
        If onerrflag Then On Error Resume Next
        Dim col, row As Integer
        GetSymbolsToolBarColRow(e.X, e.Y, col, row, False)
        Dim d As Integer = 2 * Talrarel.SymbolsToolBarRadius
        Dim r As New Rectangle(col * d, row * d, d, d)
        If r <> Talrarel.SymbolsMouseRect Then
            Talrarel.SymbolsMouseRect = r
            CType(sender, Control).Invalidate()
        End If
    End Sub

    ''' <summary>Only nodes of the drawing tree (from TreeView1_ItemDrag) can be moved in it.</summary>
    Private Sub OnDragEnter1(ByVal sender As Object, ByVal e As DragEventArgs)
        If e.Data.GetDataPresent(GetType(TreeNode)) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>Sets NodeSection (1 before, 2 after, 3 into) and marks it, as in the layer trees.</summary>
    Private Sub OnTreeView1DragOver(ByVal sender As Object, ByVal e As DragEventArgs)
        LayersTreeViewDragOverSub(sender, e, TreeView1)
    End Sub

    ''' <summary>
    ''' A member dropped before (NodeSection 1) or after (2) another member of the same figure
    ''' moves there in the figure's order; other drops change nothing.
    ''' </summary>
    Private Sub OnTreeView1DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        Dim src As TreeNode = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
        Dim dest As TreeNode = TreeView1.GetNodeAt(TreeView1.PointToClient(New Point(e.X, e.Y)))
        If src IsNot Nothing AndAlso dest IsNot Nothing AndAlso src IsNot dest _
           AndAlso src.Parent IsNot Nothing AndAlso src.Parent Is dest.Parent Then
            DropObjectOnObject(TreeNodeRow(dest), NodeSection, TreeNodeRow(src), TreeNodeRow(src.Parent), "Figure Order")
            SetupDrawingTree(CurrentDrawingIndex, True)
        End If
        TreeView1.Refresh()
        OldNodeSection = 0
    End Sub

    ''' <summary>The object row in a tree node's text: "F42 Yard" and "L42" give 42.</summary>
    Private Function TreeNodeRow(ByVal node As TreeNode) As Integer
        Dim ts As String = node.Text
        Dim LN As Integer = InStr(ts, " ") - 1
        If LN = -1 Then LN = Len(ts) - 1
        Return CInt(Val(Mid(ts, 2, LN)))
    End Function
End Class
