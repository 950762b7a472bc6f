' Handles toolbar and menu input and the object tree view for the current drawing. The grid
' buttons open a feet-and-inches input for one DrawScreen setting. A menu item takes a typed
' object row, checks its kind code against findflag and passes it to MasterControl as the found
' object. Tree nodes hold an object number in their text, which is parsed to highlight the object
' or to fill ClipboardObject before a drag. DropObjectOnObject rebuilds a figure's member text to
' move a dragged object next to a target member, saving with an undo string.
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One handler serves three buttons; the sender's Name picks the first argument (1, 2 or 3) and
    ''' the current drawing's DrawScreen setting for InputFtIn, and the x offset grows with button
    ''' widths so the input appears beside the pressed button.
    ''' </summary>
    Private Sub GridIncrementToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridIncrementToolStripButton.Click, SnapIncrementToolStripButton.Click, OrthoAngleToolStripButton.Click

        If onerrflag Then On Error GoTo ErrorHandler


        Select Case CType(sender, System.Windows.Forms.ToolStripButton).Name

            Case "GridIncrementToolStripButton"

                InputFtIn(1, 1, 1, ToolStripGrid.Left + 24, SplitContainer2.Top + 2, Drawings(CurrentDrawingIndex).DrawScreen.GridIncrement)

            Case "SnapIncrementToolStripButton"

                InputFtIn(2, 1, 1, ToolStripGrid.Left + GridIncrementToolStripButton.ContentRectangle.Width + 60, SplitContainer2.Top + 2, Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement)

            Case "OrthoAngleToolStripButton"

                InputFtIn(3, 1, 2, ToolStripGrid.Left + 2 * SnapIncrementToolStripButton.ContentRectangle.Width + 90, SplitContainer2.Top + 2, Drawings(CurrentDrawingIndex).DrawScreen.OrthoAngle)

        End Select

        ' Keeps the normal path from running into the error handler below.
        Exit Sub
ErrorHandler:
        PrintError("FormMain.GridLineRadioButton_Click:  " + Err.Description, "", Err.Number)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Reads an object row number typed by the user, validates it against the current find mode,
    ''' and on success records it as the found object and hands control to MasterControl.
    ''' </summary>
    Private Sub InputObjectNumberToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InputObjectNumberToolStripMenuItem.Click

        Dim k As Integer
        Dim ErrMsg As String
        Dim ErrType As Short
        Dim i As Integer


        Dim InputObjectString As String = ""

        ' When onerrflag is set, a failing step does not stop the sub; execution continues with
        ' the following line.
        If onerrflag Then On Error Resume Next

        Tip("Enter object number.", InputObjectNumberToolStripMenuItem.GetCurrentParent().Left + InputObjectNumberToolStripMenuItem.Bounds.Right + 2, InputObjectNumberToolStripMenuItem.GetCurrentParent().Top + InputObjectNumberToolStripMenuItem.Bounds.Top - 8, 0, False, 0)

        ' InputBox returns an empty string on Cancel, which leaves through the Else branch below.
        InputObjectString = InputBox("Enter the Object Number below.", "Object Input", "")
        If LTrim(InputObjectString) <> "" Then
            ' Val returns 0 for text that does not start with a number, so such input falls into
            ' the "Invalid Entry" case together with every number below 10, the first object's row.
            k = Val(LTrim(InputObjectString))
            If k < 10 Then
                ErrType = 2
            ElseIf k > UBound(Drawings(CurrentDrawingIndex).ObjectArray) Then
                ' Rows beyond the array's upper bound are reported as undefined before any array
                ' access is made with k.
                ErrType = 1
            End If
        Else
            Exit Sub
        End If

        ' Only the echoed text in messages is upper-cased; k was already parsed.
        InputObjectString = UCase(InputObjectString)


        ' The kind code is read only when k passed both range checks; a code of 0 marks a deleted
        ' row.
        If ErrType = 0 Then i = Drawings(CurrentDrawingIndex).ObjectArray(k).kc
        If ErrType = 0 Then
            If i = 0 Then
                ErrMsg = "Object:  " + InputObjectString + "   has been deleted"
            Else
                ' findflag decides which kind codes are acceptable, e.g. 1 or 7 accepts only code
                ' 1, 9 only code 5, while 5, 6 and 17 reject one code and accept the rest.
                Select Case findflag

                    Case 1, 7
                        If i <> 1 Then
                            ErrMsg = "Invalid object type. You must enter a Line."
                        End If
                    Case 2, 8
                        If i <> 2 Then
                            ErrMsg = "Invalid object type. You must enter a Circle."
                        End If
                    Case 3
                        If i <> 4 Then
                            ErrMsg = "Invalid object type. You must enter a Point."
                        End If
                    Case 5
                        If i = 5 Then
                            ErrMsg = "Invalid object type."
                        End If
                    Case 6
                        If i = 5 Then
                            ErrMsg = "Invalid object type."
                        End If
                    Case 9
                        If i <> 5 Then
                            ErrMsg = "Invalid object type. You must enter a Text Object number."
                        End If
                    Case 11
                        If i <> 4 Then
                            ErrMsg = "Invalid object type. You must enter a Spiral."
                        End If
                    Case 14
                        If i <> 4 Then
                            ErrMsg = "Invalid object type. You must enter a Spiral."
                        End If
                    Case 12
                        ' FigNumber is read right after this call; zero gives the "not part of a
                        ' Figure" message.
                        GetFigureNumber(CurrentDrawingIndex, k, FigNumber)
                        If FigNumber = 0 Then
                            ErrMsg = "Object " + InputObjectString + " is not part of a Figure"
                        End If
                    Case 15
                        ' The nested tests accept codes 1, 2 and 4 for mode 15; mode 16 below
                        ' accepts 1 through 4.
                        If i <> 1 And i <> 2 Then
                            If i <> 4 Then
                                ErrMsg = "Invalid object type. You must enter a Line or Circle."
                            End If
                        End If
                    Case 16
                        If i <> 1 And i <> 2 And i <> 3 Then
                            If i <> 4 Then
                                ErrMsg = "Invalid object type. You must enter a Line, Circle, or Spiral."
                            End If
                        End If
                    Case 17
                        If i = 4 Then
                            ErrMsg = "Invalid object type."
                        End If
                    Case 20
                        ' Mode 20 accepts a code 6 object only when its Locked value is 2 or more;
                        ' every other code is rejected.
                        If i = 6 Then
                            If Drawings(CurrentDrawingIndex).ObjectArray(k).Locked < 2 Then
                                ErrMsg = "Invalid object type. You must enter a Turnout Figure"
                            End If
                        Else
                            ErrMsg = "Invalid object type. You must enter a Turnout Figure"
                        End If

                End Select
            End If
        End If
        ' ErrType 1 leaves at once with its own message; ErrType 2 sets the message, since the
        ' kind checks above were skipped for it.
        Select Case ErrType
            Case 1
                PrintError("Object:  " + InputObjectString + "   has not been defined", "", 0)
                Exit Sub
            Case 2
                ErrMsg = "Invalid Entry: " + InputObjectString
        End Select

        ' ErrMsg has no initial value; Visual Basic treats Nothing as an empty string here, so an
        ' untouched ErrMsg passes this test.
        If ErrMsg <> "" Then
            PrintError(ErrMsg, "Object Input Error", 0)
            Exit Sub
        End If
        ' Shared fields carry the accepted row and its kind code to the code that MasterControl
        ' runs.
        FoundObjectRow = k
        FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(k).kc

        ' A figure member whose kind code is below 6 sets MouseDownShift to 2 before MasterControl
        ' runs.
        If FoundObjectType < 6 Then

            GetFigureNumber(CurrentDrawingIndex, k, FigNumber)

            If FigNumber > 0 Then
                MouseDownShift = 2
            End If

        End If

        ' A positive dragflag is reduced to 1, and enterflag is raised before MasterControl is
        ' called.
        If dragflag > 0 Then dragflag = 1
        enterflag = 1
        MasterControl(False)

        MouseMoveFlag = 0.0#


        DrawObjectHighlight(FoundObjectRow)

    End Sub

    ''' <summary>
    ''' Forwards Delete only while the drawing picture box has focus and the inline text box is
    ''' hidden, so the menu command does nothing while text is being edited.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click

        If onerrflag Then On Error GoTo ErrorHandler

        If Not EditTextTb.Visible And PictureBox1.ContainsFocus Then
            DrawingToolbarButtonClickSub("Delete")
        End If

        Exit Sub
ErrorHandler:
        MsgBox("FormMain.DeleteToolStripMenuItem.Click:  " + Err.Description + "   " + CStr(Err.Number))
        Exit Sub
    End Sub

    ''' <summary>
    ''' Stores the dragged node's object number, the current drawing and the change-properties
    ''' choice in ClipboardObject, then starts the drag; any exception is swallowed and no drag
    ''' begins.
    ''' </summary>
    Private Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TreeView1.ItemDrag

        ' OnItemDrag
        ' This is executed when an item is dragged after mousedown      
        Try


            ' Set the drag node and initiate the DragDrop

            Dim LN As Integer
            Dim ts As String
            Dim Nc As Integer

            ' GetNodeCount(True) counts child nodes as well as roots.
            Nc = TreeView1.GetNodeCount(True)


            If Nc = 0 Or Nc < Talrarel.SelectedTreeview1Node Then
                Exit Sub
            End If

            ts = TreeView1.SelectedNode.Text

            ' The object number starts at the second character and ends before the first space;
            ' with no space, e.g. "L12", InStr gives 0, LN becomes Len - 1 = 2 and Mid("L12", 2,
            ' 2) yields "12".
            LN = InStr(ts, " ") - 1
            If LN = -1 Then LN = Len(ts) - 1
            LN = Mid(ts, 2, LN)


            ClipboardObject.DrawingIndex = CurrentDrawingIndex
            ClipboardObject.ObjectNumber = LN
            Talrarel.ClipboardChanged = False
            If ChangeToolstripButton.Checked = True Then
                ClipboardObject.ChangeProperties = True
            Else
                ClipboardObject.ChangeProperties = False
            End If

            ' DoDragDrop returns only when the drag ends, after the DragDrop handler below has run
            ' for a drop on the tree.
            DoDragDrop(e.Item, DragDropEffects.All)

        Catch ex As System.Exception
            Dim MyErr As Exception = ex
            ' Ok... we don't care, just don't do any dragging!
        End Try


    End Sub

    Private Sub TreeView1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragEnter

        If onerrflag Then On Error GoTo ErrorHandler

        ' The work is done in OnDragEnter1; this handler only adds error reporting.
        OnDragEnter1(sender, e)

        Exit Sub
ErrorHandler:
        MsgBox("FormMain: TreeView1_DragEnter:  " + Err.Description + " Error Number = " + CStr(Err.Number))
        Exit Sub

    End Sub

    Private Sub TreeView1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragOver

        ' Event handler for the TreeView1 DragOver event.

        If onerrflag Then On Error GoTo ErrorHandler

        ' Drop feedback comes from OnTreeView1DragOver; this handler only adds error reporting.
        OnTreeView1DragOver(sender, e)

        Exit Sub
ErrorHandler:
        MsgBox("FormMain: TreeView1_DragOver:  " + Err.Description + " Error Number = " + CStr(Err.Number))
        Exit Sub

    End Sub

    Private Sub TreeView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView1.DragDrop

        ' Event handler for the TreeView1 DragDrop event.

        If onerrflag Then On Error GoTo ErrorHandler


        ' The drop itself is handled by OnTreeView1DragDrop; this handler only adds error
        ' reporting.
        OnTreeView1DragDrop(sender, e)

        Exit Sub
ErrorHandler:
        MsgBox("FormMain: TreeView1_DragDrop:  " + Err.Description + " Error Number = " + CStr(Err.Number))
        Exit Sub


    End Sub


    ''' <summary>
    ''' Moves srcObjectNumber within the member list of ParentFigureNumber: section 1 puts it before
    ''' DestObjectNumber, section 2 after it, and its old position is dropped. With members 10, 11,
    ''' 12, Dest 11 and src 12, section 1 gives 10, 12, 11 and section 2 gives 10, 11, 12. Other
    ''' section values change nothing.
    ''' </summary>
    Private Sub DropObjectOnObject(ByVal DestObjectNumber As Integer, ByVal thisNodeSection As Integer, ByVal srcObjectNumber As Integer, ByVal ParentFigureNumber As Integer, ByVal undoString As String)


        If onerrflag Then On Error GoTo ErrorHandler

        Dim scomp As ObjectType
        Dim sft As String
        Dim i, j As Integer
        Dim con() As Integer

        ' con is filled with the figure's member object numbers and read from index 1 upward.
        GetObjects(CurrentDrawingIndex, ParentFigureNumber, con)

        Select Case thisNodeSection

            Case 1, 2

                For i = 1 To UBound(con)
                    ' A figure with a single member matches on the first pass whatever
                    ' DestObjectNumber is.
                    If con(i) = DestObjectNumber Or UBound(con) = 1 Then
                        sft = ""
                        For j = 1 To UBound(con)
                            If Not con(j) = srcObjectNumber Then
                                If thisNodeSection = 1 Then
                                    If j = i Then sft = sft & MakeFigureString(srcObjectNumber)
                                    sft = sft & MakeFigureString(con(j))
                                Else
                                    sft = sft & MakeFigureString(con(j))
                                    If j = i Then sft = sft & MakeFigureString(srcObjectNumber)
                                End If
                            End If
                        Next j
                        ' The parent's row is copied, its text replaced by the concatenated member
                        ' strings, and saved under undoString.
                        scomp = Drawings(CurrentDrawingIndex).ObjectArray(ParentFigureNumber)
                        scomp.text = sft
                        SaveObject(scomp, 1, ParentFigureNumber, True, undoString, True, CurrentDrawingIndex)
                        ' Leaves after the first match so the figure is rebuilt and saved only
                        ' once.
                        Exit Sub
                    End If
                Next i

        End Select

        Exit Sub
ErrorHandler:
        MsgBox("FormMain.DropObjectOnObject:  " + Err.Description + "   " + CStr(Err.Number))
        Exit Sub

    End Sub


    ''' <summary>
    ''' Highlights the object named by the newly selected node. The Static flag survives between
    ''' calls and stops re-entry while SelectHighlightObject and TotalRefresh run; the error handler
    ''' clears it so a failure does not block later selections.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect


        If onerrflag Then On Error GoTo ErrorHandler

        Static AfterSubflagDragging As Boolean

        ' CancelTreeView1_AfterSelect lets other code change the selection without triggering a
        ' highlight.
        If CancelTreeView1_AfterSelect Then Exit Sub

        If AfterSubflagDragging Then Exit Sub

        AfterSubflagDragging = True

        ' After a node is selected, highlight the object

        Dim LN As Integer
        Dim ts As String

        ts = TreeView1.SelectedNode.Text

        LN = InStr(ts, " ") - 1
        If LN = -1 Then LN = Len(ts) - 1
        LN = Mid(ts, 2, LN)

        HighlightObject = LN
        SelectHighlightObject(LN)
        ' The stored node index is what the drag and mouse-leave handlers compare against the node
        ' count.
        Talrarel.SelectedTreeview1Node = TreeView1.SelectedNode.Index

        TotalRefresh()


        AfterSubflagDragging = False

        Exit Sub
ErrorHandler:
        AfterSubflagDragging = False
        MsgBox("FormMain.TreeView1_AfterSelect:  " + Err.Description + " Error Number = " + CStr(Err.Number))
        Exit Sub

    End Sub

    ''' <summary>
    ''' Selects the node under the cursor, or the top node when the press misses every node, records
    ''' its object number for dragging and highlighting, and opens TreeViewMenu on a right click.
    ''' </summary>
    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown

        If onerrflag Then On Error GoTo ErrorHandler

        Dim LN As Integer
        Dim ts As String

        ' GetNodeCount(False) counts only root nodes, so an empty tree skips the selection code.
        If TreeView1.GetNodeCount(False) > 0 Then
            ' Assigning SelectedNode to a different node raises AfterSelect, which highlights that
            ' object.
            TreeView1.SelectedNode = TreeView1.GetNodeAt(e.X, e.Y)

            If TreeView1.SelectedNode Is Nothing Then
                TreeView1.SelectedNode = TreeView1.TopNode
                Talrarel.SelectedTreeview1Node = TreeView1.SelectedNode.Index
            Else
                Talrarel.SelectedTreeview1Node = TreeView1.SelectedNode.Index
            End If
            ' This flag is what makes TreeView1_MouseLeave fill the clipboard; it is cleared
            ' there.
            TreeViewMouseDown = 1

            ts = TreeView1.SelectedNode.Text
            LN = InStr(ts, " ") - 1
            If LN = -1 Then LN = Len(ts) - 1
            LN = Mid(ts, 2, LN)
            DragObjectRow = LN
            HighlightObject = LN
        End If

        If e.Button = MouseButtons.Right Then
            TreeViewMenu.Show(TreeView1, e.Location)
        End If


        Exit Sub
ErrorHandler:
        MsgBox("FormMain.TreeView1_MouseDown:  " + Err.Description + " Error Number = " + CStr(Err.Number))
        Exit Sub

    End Sub

    ''' <summary>
    ''' When the mouse leaves the tree after a press inside it, ClipboardObject is filled the same
    ''' way as in TreeView1_ItemDrag.
    ''' </summary>
    Private Sub TreeView1_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.MouseLeave

        If Not started Or TreeViewMouseDown = 0 Then Exit Sub

        ' Cleared first so the clipboard is filled at most once for each press in the tree.
        TreeViewMouseDown = 0

        Try


            Dim LN As Integer
            Dim ts As String
            Dim Nc As Integer

            Nc = TreeView1.GetNodeCount(True)


            ' Unlike TreeView1_ItemDrag, this guard also exits when no node is selected.
            If Nc = 0 Or Nc < Talrarel.SelectedTreeview1Node Or TreeView1.SelectedNode Is Nothing Then
                Exit Sub
            End If

            ts = TreeView1.SelectedNode.Text

            LN = InStr(ts, " ") - 1
            If LN = -1 Then LN = Len(ts) - 1
            LN = Mid(ts, 2, LN)


            ClipboardObject.DrawingIndex = CurrentDrawingIndex
            ClipboardObject.ObjectNumber = LN
            Talrarel.ClipboardChanged = False
            If ChangeToolstripButton.Checked = True Then
                ClipboardObject.ChangeProperties = True
            Else
                ClipboardObject.ChangeProperties = False

            End If


        Catch ex As System.Exception
            Dim MyErr As Exception = ex
            ' Ok... we don't care, just don't do any dragging!
        End Try


    End Sub

End Class
