' Draws selection highlights and placed pictures onto a GDI+ Graphics, and lays out the main
' form's popup toolbar. DrawHighlightFast redraws one object of the current drawing with its pen
' recoloured to a highlight colour, in the main view or either side view. For a figure (kc 6), it
' draws the figure and then calls itself on each member object with the figure highlight colour.
' DrawPicture maps a bitmap onto three object corners, with y drawn as yoffset minus y, and
' outlines it when the pen carries a highlight colour. DrawPopupToolbar reads shared selection,
' tool, clipboard and undo state to choose which buttons show, counts them to size the toolbar,
' then paints its background and keeps it on screen.
Option Strict Off
Option Explicit On

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D


Partial Module DrawObjects

    ''' <summary>
    ''' thisdrawtype is only passed on to DrawObject. AxisType 1 and 2 pick the left and right side
    ''' pictures, and any other value picks PictureBox1. thecolor 1 picks FigureHighlightColor, and
    ''' any other value picks ObjectHighlightColor.
    ''' </summary>
    Public Sub DrawHighlightFast(ByVal thisdrawtype As Integer, ByVal AxisType As Integer, ByVal g As Graphics, ByVal theobject As Integer, ByVal thecolor As Integer)
        Dim j As Integer
        Dim counter As Integer
        Dim myobjects() As Integer
        Dim myhighlightcolor As Integer

        ' When onerrflag is set, a failing step is skipped and the rest of the sub still runs.
        If onerrflag = True Then On Error Resume Next
        ' These guards run before any other use of the object, so an index past the array or an
        ' object whose kc is zero or negative draws nothing.
        If theobject >= Drawings(CurrentDrawingIndex).ObjectArray.Length Then
            Exit Sub
        End If
        If Drawings(CurrentDrawingIndex).ObjectArray(theobject).kc <= 0 Then
            Exit Sub
        End If

        ' The pen starts black with the object's own start and end caps; each regular-object
        ' branch later replaces only its colour.
        Dim myBasePen As New Pen(Color.Black)  'Base pen
        myBasePen.SetLineCap(Drawings(CurrentDrawingIndex).ObjectArray(theobject).LineStartCap, _
        Drawings(CurrentDrawingIndex).ObjectArray(theobject).LineEndCap, DashCap.Flat)
        ' The figure itself is drawn in the main view with the plain black pen and no SetScale or
        ' SetPenColorStyle call, whatever AxisType is; AxisType only reaches the member calls.
        If Drawings(CurrentDrawingIndex).ObjectArray(theobject).kc = 6 Then 'figure
            DrawObject(thisdrawtype, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(theobject), g, _
            myBasePen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, _
            Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, _
            Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
            ' myobjects is reset to one element before GetObjects fills it, and the loop starts at
            ' 1, so element 0 is never drawn; if no members are added, nothing more is drawn.
            ReDim myobjects(0)
            GetObjects(CurrentDrawingIndex, theobject, myobjects)
            For counter = 1 To UBound(myobjects)
                j = myobjects(counter)
                ' Members are drawn with draw type 0 and colour 1, so they take
                ' FigureHighlightColor; a member that is itself a figure recurses again.
                DrawHighlightFast(0, AxisType, g, j, 1)
            Next counter
        Else 'regular object
            If thecolor = 1 Then
                myhighlightcolor = Talrarel.FigureHighlightColor
            Else
                myhighlightcolor = Talrarel.ObjectHighlightColor
            End If

            ' Each case sets the scale for its picture box, then applies the layer and style
            ' through SetPenColorStyle, and only then sets the colour, so the highlight colour
            ' replaces whatever colour that call gave the pen.
            Select Case AxisType
                Case 1 'Side
                    ' The left side view pairs the plan's X corner with its own Z corner and
                    ' scale.
                    SetScale(g, FormMain.PictureBoxSideLeft.ClientSize.Width, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale)
                    SetPenColorStyle(1, g, myBasePen, CurrentDrawingIndex, _
                    Drawings(CurrentDrawingIndex).ObjectArray(theobject).layer, _
                    Drawings(CurrentDrawingIndex).ObjectArray(theobject).Style)
                    myBasePen.Color = Color.FromArgb(myhighlightcolor)
                    DrawObject(thisdrawtype, 1, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(theobject), g, _
                    myBasePen, FormMain.PictureBoxSideLeft.ClientSize.Width, FormMain.PictureBoxSideLeft.ClientSize.Height, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ, False)
                Case 2 'Side
                    ' The right side view uses the plan's Y corner as its horizontal origin, with
                    ' its own Z corner and scale.
                    SetScale(g, FormMain.PictureBoxSideRight.ClientSize.Width, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale)
                    SetPenColorStyle(2, g, myBasePen, CurrentDrawingIndex, _
                    Drawings(CurrentDrawingIndex).ObjectArray(theobject).layer, _
                    Drawings(CurrentDrawingIndex).ObjectArray(theobject).Style)
                    myBasePen.Color = Color.FromArgb(myhighlightcolor)
                    DrawObject(thisdrawtype, 2, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(theobject), g, _
                    myBasePen, FormMain.PictureBoxSideRight.ClientSize.Width, FormMain.PictureBoxSideRight.ClientSize.Height, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, _
                    Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, False)
                Case Else
                    SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, _
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                    SetPenColorStyle(0, g, myBasePen, CurrentDrawingIndex, _
                    Drawings(CurrentDrawingIndex).ObjectArray(theobject).layer, _
                    Drawings(CurrentDrawingIndex).ObjectArray(theobject).Style)
                    myBasePen.Color = Color.FromArgb(myhighlightcolor)
                    DrawObject(thisdrawtype, 0, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(theobject), g, _
                    myBasePen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, _
                    Drawings(CurrentDrawingIndex).DrawScreen.CRScale, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, _
                    Drawings(CurrentDrawingIndex).DrawScreen.CornerY, False)
            End Select
        End If
        ' The pen is created per call and disposed here; if DrawObject fails under On Error Resume
        ' Next, execution still reaches this line.
        myBasePen.Dispose()
        Exit Sub
    End Sub

    ''' <summary>
    ''' The three destination points follow GDI+ three-point DrawImage order: (x1,y1) takes the
    ''' image's top-left, (x2,y2) its top-right, and (betapc,betapt) its bottom-left. The outline
    ''' instead runs through x1, x2, x3 and beta, back to x1.
    ''' </summary>
    Public Sub DrawPicture(ByVal thisobject As ObjectType, ByVal g As Graphics, ByVal p As Pen, ByVal yoffset As Single, ByVal highlight As Boolean, ByVal theScale As Single)
        ' if the picture is selected then p contains the color and thickness to draw the highlight with
        Dim destinationArray() As PointF
        Dim corner0 As PointF
        Dim corner1 As PointF
        Dim betapc As PointF
        Dim attributes As ImageAttributes
        Dim drawingRegion As Rectangle

        If onerrflag = True Then On Error Resume Next

        ' Subtracting from yoffset turns the drawing's upward y into the screen's downward y; for
        ' example, yoffset 500 and y1 120 place the corner at 380.
        corner0 = New PointF(thisobject.x1, yoffset - thisobject.y1)
        corner1 = New PointF(thisobject.x2, yoffset - thisobject.y2)
        betapc = New PointF(thisobject.betapc, yoffset - thisobject.betapt)

        Dim myarray(2) As PointF
        myarray(0) = corner0
        myarray(1) = corner1
        myarray(2) = betapc
        destinationArray = myarray

        ' The outline is drawn only when the pen colour equals one of the two highlight colours,
        ' as DrawHighlightFast sets them.
        If p.Color = Color.FromArgb(Talrarel.ObjectHighlightColor) Or p.Color = Color.FromArgb(Talrarel.FigureHighlightColor) Then

            ' Line width follows the scale, for example a scale of 800 gives a width of 2.
            p.Width = theScale / 400
            g.DrawLine(p, thisobject.x1, yoffset - thisobject.y1, thisobject.x2, yoffset - thisobject.y2)
            g.DrawLine(p, thisobject.x2, yoffset - thisobject.y2, thisobject.x3, yoffset - thisobject.y3)
            g.DrawLine(p, thisobject.x3, yoffset - thisobject.y3, thisobject.betapc, yoffset - thisobject.betapt)
            g.DrawLine(p, thisobject.betapc, yoffset - thisobject.betapt, thisobject.x1, yoffset - thisobject.y1)

        End If
        ' libgdiplus (Mono) aborts the program on corners that are not numbers (as a width of 0 leaves
        ' the next width) or that enclose no area (as a width of 0 leaves at x1 = 0), where GDI+ fails
        ' the one draw, so there such a picture is left undrawn.
        If Type.GetType("Mono.Runtime") IsNot Nothing AndAlso (destinationArray.Any(Function(d) Single.IsNaN(d.X + d.Y) OrElse Single.IsInfinity(d.X + d.Y)) OrElse (corner1.X - corner0.X) * (betapc.Y - corner0.Y) = (corner1.Y - corner0.Y) * (betapc.X - corner0.X)) Then Exit Sub
        ' libgdiplus (Mono) draws an image on points without the world transform, so there the
        ' points are transformed here and drawn untransformed.
        Dim worldTransform As Drawing2D.Matrix = Nothing
        If Type.GetType("Mono.Runtime") IsNot Nothing Then worldTransform = g.Transform : worldTransform.TransformPoints(destinationArray) : g.ResetTransform()
        ' Its printer graphics (no visible clip bounds) also draw an image DpiX/72 times too large
        ' from the first corner, so there the other two corners are pulled in by that much.
        If worldTransform IsNot Nothing AndAlso g.VisibleClipBounds.Width <= 0 Then
            ' Only corners 1 and 2 move, and corner 0 stays as the anchor; with DpiX 600 the
            ' factor is 72/600 = 0.12, so a corner 100 units from the first ends 12 units from it.
            For i As Integer = 1 To 2
                destinationArray(i) = New PointF(destinationArray(0).X + (destinationArray(i).X - destinationArray(0).X) * 72 / g.DpiX, destinationArray(0).Y + (destinationArray(i).Y - destinationArray(0).Y) * 72 / g.DpiX)
            Next
        End If
        ' The source rectangle is the whole bitmap, in pixels.
        drawingRegion = New Rectangle(0, 0, thisobject.bmp.Width, thisobject.bmp.Height)
        attributes = New ImageAttributes
        ' A colour value below 1 is used as a colour key whose low and high ends are the same, so
        ' only pixels of exactly that colour become transparent; values of 1 and above draw the
        ' bitmap as it is.
        If thisobject.color < 1 Then
            attributes.SetColorKey(Color.FromArgb(thisobject.color), Color.FromArgb(thisobject.color))
            g.DrawImage(thisobject.bmp, destinationArray, drawingRegion, GraphicsUnit.Pixel, attributes)
        Else
            g.DrawImage(thisobject.bmp, destinationArray, drawingRegion, GraphicsUnit.Pixel)
        End If
        attributes.Dispose()
        ' worldTransform is only set on Mono, so only there is the saved transform put back,
        ' letting later drawing on g use it again.
        If worldTransform IsNot Nothing Then g.Transform = worldTransform

    End Sub

    ''' <summary>
    ''' State comes from shared values such as MasterCol, MasterRow, DragObjectRow, DragObjectType,
    ''' HighlightObject and LastMasterCol. toolcount1 and toolcount2 count the optional buttons that
    ''' are made visible, and they decide the width at the end.
    ''' </summary>
    Public Sub DrawPopupToolbar()
        Dim toolbarheight As Integer
        Dim MouseDownAlt As Object

        Dim mytext As String
        Dim width
        Dim toolcount1 As Integer
        Dim toolcount2 As Integer
        Dim picturerect As Rectangle
        Dim mydataobject As System.Windows.Forms.IDataObject
        Dim addfreehand As Boolean
        Dim addchange As Boolean
        Dim addcopyobject As Boolean
        Dim addcreatefigure As Boolean
        Dim addprofile As Boolean
        Dim adddeletefigure As Boolean
        Dim addcloneobject As Boolean

        If onerrflag = True Then On Error Resume Next
        With FormMain
            ' With MouseDownShift equal to 2, the toolbar is hidden and no layout is done.
            If MouseDownShift = 2 Or MouseDownAlt Then
                .PopUpToolBar.Visible = False
                MouseDownAlt = False
                Exit Sub
            End If

            ' The cancel tooltip defaults to "Cancel". It becomes "Stop and Reset" for tool 15
            ' past step 1 and for tools 16 and 35 past step 2. Tool 21 always shows "Reset Tool".
            mytext = "Cancel"
            Select Case MasterCol
                Case 15
                    If ToolSetup.CommandStep > 1 Then
                        mytext = "Stop and Reset"
                    End If
                Case 16, 35
                    If ToolSetup.CommandStep > 2 Then
                        mytext = "Stop and Reset"
                    End If
                Case 21
                    mytext = "Reset Tool"
            End Select
            .PopupToolbarCancel.ToolTipText = mytext

            ' When the edit grid is shown and filled for the highlighted object, 172 pixels are
            ' added below the two strips. Otherwise only 22 are added, and the grid height is set
            ' back to 150 for its next showing.
            If .PopupToolbarEditObject.Checked = True And HighlightObject > 0 Then
                toolbarheight = 172
                .EditObjectDGV.Visible = True
                Module1.SetUpEditObjectDGV(HighlightObject)
            Else
                toolbarheight = 22
                .EditObjectDGV.Visible = False
                .EditObjectDGV.Height = 150
            End If
            .PopUpToolBar.Height = .PopUpToolStrip.Height + .PopUpToolStrip2.Height + toolbarheight

            ' With no drag row, the object buttons are hidden; otherwise four are shown and
            ' counted. The clone and copy flags are also set here, and later they stop the
            ' last-tool button from duplicating tools 2 and 3.
            If DragObjectRow = 0 Then
                .PopupToolbarDelete.Visible = False
                .PopupToolbarCopy.Visible = False
                .PopUpToolbarZoomObject.Visible = False
                .PopupToolbarEditObject.Visible = False
                .PopupToolbarCopyClipboard.Enabled = False
            Else
                .PopupToolbarDelete.Visible = True
                .PopupToolbarCopy.Visible = True
                .PopUpToolbarZoomObject.Visible = True
                .PopupToolbarEditObject.Visible = True
                addcloneobject = True
                addcopyobject = True
                toolcount1 = toolcount1 + 4
                .PopupToolbarCopyClipboard.Enabled = True
            End If
            ' Paste is enabled for a bitmap or text on the clipboard, or otherwise when
            ' ClipboardObject.ObjectNumber is non-zero.
            mydataobject = Clipboard.GetDataObject
            If mydataobject.GetDataPresent(GetType(Bitmap)) Then
                .PopupToolbarPaste.Enabled = True
            ElseIf Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) Then
                .PopupToolbarPaste.Enabled = True
            ElseIf ClipboardObject.ObjectNumber = 0 Then
                .PopupToolbarPaste.Enabled = False
            Else
                .PopupToolbarPaste.Enabled = True
            End If

            addfreehand = False
            ' Freehand edit is offered for every tool except tool 1.
            If MasterCol <> 1 Then
                .PopUpToolBarFreehandEdit.Visible = True
                addfreehand = True
                toolcount1 = toolcount1 + 1
            Else
                .PopUpToolBarFreehandEdit.Visible = False
            End If

            If DragObjectRow = 0 Then
                .PopupToolbarChange.Visible = False
            Else
                .PopupToolbarChange.Visible = True
                addchange = True
                toolcount2 = toolcount2 + 1
            End If

            ' Create Figure appears only when row 1 is a kc 6 object; Delete Figure Def appears
            ' only for kc 6 rows past 1.
            If DragObjectRow = 1 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 6 Then
                .PopupToolbarCreateFigure.Visible = True
                addcreatefigure = True
                toolcount2 = toolcount2 + 1
            Else
                .PopupToolbarCreateFigure.Visible = False
            End If

            If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 6 And DragObjectRow > 1 Then
                .PopupToolbarDeleteFigureDef.Visible = True
                adddeletefigure = True
                toolcount2 = toolcount2 + 1
            Else
                .PopupToolbarDeleteFigureDef.Visible = False
            End If

            If DragObjectRow = 0 Then
                .PopUpToolbarClone.Visible = False
            Else
                ' The clone button is shown and counted only for these DragObjectType values,
                ' though addcloneobject was already set for any drag row.
                Select Case DragObjectType
                    Case 1, 2, 3, 4, 7
                        .PopUpToolbarClone.Visible = True
                        toolcount2 = toolcount2 + 1
                    Case Else
                        .PopUpToolbarClone.Visible = False
                End Select
            End If

            If UndoDrawings.Count > 0 Then
                FormMain.PopupToolbarUndo.Enabled = True
                ' The tooltip names the newest undo entry, the last one in the list, by the text
                ' of its object 0; redo below works the same way.
                FormMain.PopupToolbarUndo.ToolTipText = "Undo: " & UndoDrawings(UndoDrawings.Count - 1).ObjectArray(0).text
            Else
                FormMain.PopupToolbarUndo.Enabled = False
                FormMain.PopupToolbarUndo.ToolTipText = "Undo"
            End If

            If RedoDrawings.Count > 0 Then
                FormMain.PopupToolbarRedo.Enabled = True
                FormMain.PopupToolbarRedo.ToolTipText = "Redo: " & RedoDrawings(RedoDrawings.Count - 1).ObjectArray(0).text
            Else
                FormMain.PopupToolbarRedo.Enabled = False
                FormMain.PopupToolbarRedo.ToolTipText = "Redo"
            End If

            If DragObjectRow > 0 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 8 Then
                .PopUpToolbarPaint.Visible = True
                toolcount2 = toolcount2 + 1
            Else
                .PopUpToolbarPaint.Visible = False
            End If

            ' Front and Back are enabled only when MasterRow and MasterCol are both 1 and an
            ' object is highlighted.
            If MasterRow = 1 And MasterCol = 1 And HighlightObject > 0 Then
                FormMain.PopupToolbarFront.Enabled = True
                FormMain.PopupToolbarBack.Enabled = True
            Else
                FormMain.PopupToolbarFront.Enabled = False
                FormMain.PopupToolbarBack.Enabled = False
            End If
            ' Profile and Elevate show together for kc 1, 2, 3 and 6, so they add two to the
            ' count.
            Select Case Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc
                Case 1, 2, 3, 6
                    .PopUpToolbarProfile.Visible = True
                    .PopUpToolbarElevate.Visible = True
                    addprofile = True
                    toolcount2 = toolcount2 + 2
                Case Else
                    .PopUpToolbarProfile.Visible = False
                    .PopUpToolbarElevate.Visible = False
            End Select

            ' The text and terrain buttons are offered only while their own toolbars are hidden.
            ' The terrain button also needs a kc 6 object with a FontSize above 0.
            If DragObjectRow > 0 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 5 AndAlso Not .TextToolBar.Visible Then
                .PopUpToolbarTextToolbar.Visible = True
                toolcount2 = toolcount2 + 1
            Else
                .PopUpToolbarTextToolbar.Visible = False
            End If

            If DragObjectRow > 0 AndAlso Not .TerrainToolbar.Visible AndAlso Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 6 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize > 0 Then
                .PopUpToolbarTerrainToolbar.Visible = True
                toolcount2 = toolcount2 + 1
            Else
                .PopUpToolbarTerrainToolbar.Visible = False
            End If

            FormMain.PopupToolbarLast.Visible = False

            ' The last-tool button shows the previous tool when it differs from the current one
            ' and is below 99. The Case list hides it when that tool already has its own button in
            ' this layout.
            If LastMasterCol > 0 AndAlso LastMasterCol <> MasterCol Then
                Dim setvisible As Boolean
                setvisible = True
                Select Case LastMasterCol
                    Case 1
                        If addfreehand = True Then setvisible = False
                    Case 2
                        If addcloneobject = True Then setvisible = False
                    Case 3
                        If addcopyobject = True Then setvisible = False
                    Case 5
                        If addchange = True Then setvisible = False
                    Case 13
                        If addprofile = True Then setvisible = False
                    Case 15
                        If addcreatefigure = True Then setvisible = False
                    Case 17
                        If adddeletefigure = True Then setvisible = False
                End Select
                If setvisible = True And (LastMasterCol < 99) Then
                    FormMain.PopupToolbarLast.Visible = True
                    ' Tool numbers start at 1 while toolbar buttons are indexed from 0, so tool n
                    ' takes button n-1's image and tooltip.
                    FormMain.PopupToolbarLast.Image = FormMain.DrawingToolbarButtonList.Images(FormMain.ToolBar_CADedit.Buttons(LastMasterCol - 1).ImageIndex)
                    FormMain.PopupToolbarLast.ToolTipText = "Last Tool: " & FormMain.ToolBar_CADedit.Buttons(LastMasterCol - 1).ToolTipText
                    toolcount1 = toolcount1 + 1
                End If
            End If

            ' The width in buttons is the largest of 4+toolcount1, 6+toolcount2 and 6. For
            ' example, toolcount1 5 and toolcount2 3 both give 9, and with 23-pixel buttons the
            ' toolbar is 9*24+15 = 231 pixels wide.
            width = 4 + toolcount1
            If width < 6 + toolcount2 Then
                width = 6 + toolcount2
            End If
            If width < 6 Then
                width = 6
            End If
            .PopUpToolBar.Width = width * (1 + .PopUpToolBarFreehandEdit.Width) + 15

            ' The gradient is painted once at the first strip's size. Each strip gets its own
            ' Clone because bm is disposed when its Using block ends.
            picturerect = New Rectangle(0, 0, .PopUpToolStrip.Width, .PopUpToolStrip.Height)
            Using bm As New Bitmap(picturerect.Width, picturerect.Height)
                Using g As Graphics = Graphics.FromImage(bm)
                    Using mybrush As New LinearGradientBrush(picturerect, _
                    Talrarel.CrBackColorLight, Color.White, 0.0F)
                        g.FillRectangle(mybrush, picturerect)
                        .PopUpToolStrip.BackgroundImage = bm.Clone
                        .PopUpToolStrip2.BackgroundImage = bm.Clone
                    End Using
                End Using
            End Using

            ' The size is final before CheckToolbarOnScreen runs, so it can keep the whole toolbar
            ' visible before it is raised and repainted.
            CheckToolbarOnScreen(FormMain.PopUpToolBar)
            FormMain.PopUpToolBar.BringToFront()
            .PopUpToolStrip.Refresh()
        End With
        Exit Sub
    End Sub

End Module
