' Handles the main form's terrain, symbol, text-input and dimension toolbars, storing each choice
' either in the current drawing, Drawings(CurrentDrawingIndex), or in Talrarel, and then redrawing
' as needed. Numeric entry runs along one shared path. A click handler works out a screen position
' and calls InputFtIn, which shows the tText1 box holding the stored value in drawing units and
' records a tool index, a style and a button number on it. When tText1 raises ValueChanged,
' tText_ValueChanged reads that tool index back, converts and clamps the typed value, and writes
' it to the matching field. Terrain grid settings reach their grid through the object at
' DragObjectRow, whose FontSize value is used as the Grids index. When onerrflag is set, each
' handler carries on past runtime errors instead of raising them.
Option Explicit On
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        'DRAWING OPTIONS

        If onerrflag Then On Error Resume Next
        ' The dialog is modal, so FormMainResize runs only after it closes and can lay out the
        ' form with whatever options were chosen.
        DrawingToolbarOptions.ShowDialog()
        FormMainResize(False)

    End Sub

    
#Region " Terrain Toolbar "

    ''' <summary>
    ''' Treats buttons 1, 2, 3 and 6 as one exclusive group by unchecking every member except noset.
    ''' Buttons 4, 5 and 8 are independent grid toggles, so they are not touched here. Passing a
    ''' number outside the group, such as 0, unchecks all four.
    ''' </summary>
    Private Sub TerrainButtonsOff(ByVal noset As Integer)

        If onerrflag Then On Error Resume Next

        If noset <> 1 Then ToolStripButton1.Checked = False
        If noset <> 2 Then ToolStripButton2.Checked = False
        If noset <> 3 Then ToolStripButton3.Checked = False
        If noset <> 6 Then ToolStripButton6.Checked = False

    End Sub
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click

        If onerrflag Then On Error Resume Next

        ' The button's Checked state has already toggled by the time Click fires. Checking it
        ' selects terrain tool 1 and clears the other tools; unchecking it sets TerrainTool to 0,
        ' meaning no terrain tool.
        If ToolStripButton1.Checked = True Then
            Talrarel.TerrainTool = 1
            TerrainButtonsOff(1)
        Else
            Talrarel.TerrainTool = 0
        End If

    End Sub

    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click

        If onerrflag Then On Error Resume Next

        ' Works the same way as button 1: checked selects tool 2 and clears the others, unchecked
        ' sets TerrainTool back to 0.
        If ToolStripButton2.Checked = True Then
            Talrarel.TerrainTool = 2
            TerrainButtonsOff(2)
        Else
            Talrarel.TerrainTool = 0
        End If

    End Sub

    Private Sub ToolStripButton3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton3.Click

        If onerrflag Then On Error Resume Next

        ' Works the same way as button 1, but for tool 3.
        If ToolStripButton3.Checked = True Then
            Talrarel.TerrainTool = 3
            TerrainButtonsOff(3)
        Else
            Talrarel.TerrainTool = 0
        End If


    End Sub

    Private Sub ToolStripButton4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton4.Click

        If onerrflag Then On Error Resume Next
        Dim i As Integer
        ' The selected object's FontSize is rounded with CInt and used as the grid index. For
        ' example, a FontSize of 2 edits Grids(2).
        i = CInt(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize)
        Drawings(CurrentDrawingIndex).Grids(i).AutoColor = ToolStripButton4.Checked
        ' While AutoColor is on, button 6 (terrain tool 6) is disabled. Its current Checked state
        ' and TerrainTool are left as they are.
        If ToolStripButton4.Checked = True Then
            ToolStripButton6.Enabled = False
        Else
            ToolStripButton6.Enabled = True
        End If
        ' Redraws everything so the colour change shows at once.
        TotalRefresh()
    End Sub

    Private Sub ToolStripButton5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton5.Click

        If onerrflag Then On Error Resume Next
        Dim i As Integer
        i = CInt(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize)
        ' Stores the flag only. Nothing is redrawn here, so the change shows on the next refresh.
        Drawings(CurrentDrawingIndex).Grids(i).DrawSides = ToolStripButton5.Checked
    End Sub

    Private Sub ToolStripButton6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton6.Click

        If onerrflag Then On Error Resume Next

        If ToolStripButton6.Checked = True Then
            Talrarel.TerrainTool = 6
            TerrainButtonsOff(6)
        Else
            Talrarel.TerrainTool = 0
        End If

    End Sub

    Private Sub ToolStripButton8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton8.Click

        If onerrflag Then On Error Resume Next
        Dim i As Integer
        i = CInt(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize)

        ' The checked state is stored as the integer 1 or 0 in the selected grid's reseverved3
        ' field.
        If ToolStripButton8.Checked = True Then
            Drawings(CurrentDrawingIndex).Grids(i).reseverved3 = 1
        Else
            Drawings(CurrentDrawingIndex).Grids(i).reseverved3 = 0
        End If


    End Sub

    Private Sub ToolStripLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLabel1.Click

        If onerrflag Then On Error Resume Next
        Dim x0, x1 As Single
        x0 = Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_ChangeElevation
        Dim i, j As Integer

        ' Places the input box just right of button 1 and level with the toolbar strip. The
        ' offsets add up the containers above it: the top of SplitContainer2, the height of
        ' Panel1, the toolbar's Y and the strip's Y, plus 7 pixels. For example, a toolbar X of 0
        ' and a button width of 23 give i = 28.
        i = TerrainToolbar.Location.X + ToolStripButton1.Width + 5
        j = SplitContainer2.Top + Panel1.Height + TerrainToolbar.Location.Y + _
            TerrainToolStrip.Location.Y + 7
        ' Tool index 5 makes tText_ValueChanged write the result to
        ' TerrainToolbar_ChangeElevation. Style 3 makes InputFtIn show the stored value converted
        ' to drawing units.
        InputFtIn(5, 3, 1, i, j, x0)

    End Sub

    Private Sub ToolStripLabel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLabel2.Click

        If onerrflag Then On Error Resume Next
        Dim x0, x1 As Single
        x0 = Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_SetElevation
        Dim i, j As Integer

        ' Places the box past button 1, label 1 and button 2, with a 10-pixel margin, so it lines
        ' up over label 2.
        i = TerrainToolbar.Location.X + ToolStripButton1.Width + ToolStripLabel1.Width + _
            ToolStripButton2.Width + 10
        j = SplitContainer2.Top + Panel1.Height + TerrainToolbar.Location.Y + _
            TerrainToolStrip.Location.Y + 7
        ' Tool index 6 sends the result to TerrainToolbar_SetElevation.
        InputFtIn(6, 3, 1, i, j, x0)

    End Sub

    Private Sub ToolStripLabel3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLabel3.Click

        If onerrflag Then On Error Resume Next
        Dim newcolor As Integer
        ' GetColor is given the current terrain colour and returns the picked colour as an
        ' integer.
        newcolor = GetColor(Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_TerrainColor)
        If newcolor >= 1 Then Exit Sub

        Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_TerrainColor = newcolor
        ' Repaints the colour label so it matches the stored TerrainToolbar_TerrainColor.
        DrawTerrainColorLabel()

    End Sub

    Private Sub ToolStripLabel4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLabel4.Click

        If onerrflag Then On Error Resume Next

        Dim i, j, k As Integer
        Dim VSng As Single
        i = CInt(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize)
        ' The grid size comes from the grid indexed by the selected object's FontSize, the same
        ' lookup used by the terrain buttons.
        VSng = Drawings(CurrentDrawingIndex).Grids(i).GridSize

        ' Takes six widths of button 1 as the width of the six buttons before label 4, so the
        ' placement holds only while those buttons are equally wide.
        j = TerrainToolbar.Location.X + 6 * ToolStripButton1.Width + 2 * ToolStripLabel1.Width + ToolStripLabel3.Width + 10
        k = SplitContainer2.Top + Panel1.Height + TerrainToolbar.Location.Y + _
            TerrainToolStrip.Location.Y + 7
        ' Tool index 7 makes tText_ValueChanged reject values of zero or less, clamp the rest, and
        ' then rebuild the grid bounds.
        InputFtIn(7, 3, 1, j, k, VSng)


    End Sub

    Private Sub SplitContainer2_SplitterMoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles SplitContainer2.SplitterMoved

        If onerrflag Then On Error Resume Next
        ' The started flag keeps splitter events raised during startup from writing a width or
        ' re-laying out the form too early.
        If started = False Then Exit Sub
        ' Saves the new width of TabControl2 in Talrarel before the resize, so
        ' FormMainResize(True) works from the updated width.
        Talrarel.TabControl2Width = TabControl2.Width
        FormMainResize(True)
        DrawPropertiesButton()

    End Sub

    Private Sub SymbolsToolbar_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles SymbolsToolbar.Paint


        If onerrflag Then On Error Resume Next

        ' A negative SymbolsObjectNumber means no symbol is chosen. In that case the handler
        ' returns before clearing, and the toolbar is not painted over.
        If Talrarel.SymbolsObjectNumber < 0 Then Exit Sub


        e.Graphics.Clear(Color.FromArgb(Talrarel.BackgroundColor))
        e.Graphics.DrawRectangle(Pens.Black, 0, 0, SymbolsToolbar.ClientSize.Width - 1, SymbolsToolbar.ClientSize.Height - 1)

        'dummy object
        Dim ThisObject As New ObjectType
        ' Builds a throwaway object from the chosen symbol number purely for the preview. The
        ' drawing itself is never changed.
        ThisObject = Trees.MakeObjectFromSymbolNumber(Talrarel.SymbolsObjectNumber)

        ' Sizes the first symbol to 90% of the toolbar's half-height. For a toolbar 40 pixels
        ' high, radius = 18, x1 = 20 and y1 = 25.
        ThisObject.radius = CSng(0.9 * SymbolsToolbar.Height / 2)
        ThisObject.x1 = ThisObject.radius + 2
        ThisObject.y1 = ThisObject.radius + 7
        ' When x3 is 1, z4 is set to 7 (the font size, per the comment below). Otherwise z4 is 0.
        If ThisObject.x3 = 1 Then
            'filled
            ThisObject.z4 = 7  'font_size
        Else
            ThisObject.z4 = 0
        End If

        Dim Vpixelsize, Vpixelsize2, VCurrentScale, PointScale As Single
        Dim VWidth As Integer
        Dim SymbolPen As Pen

        'screen pixel size
        Vpixelsize = e.Graphics.VisibleClipBounds.Width / e.Graphics.VisibleClipBounds.Height
        VWidth = CInt(e.Graphics.VisibleClipBounds.Width)
        SymbolPen = New Pen(Color.Red, 3)
        ' Lets the symbol's layer and style replace the red 3-pixel default colour and style on
        ' SymbolPen.
        SetPenColorStyle(0, e.Graphics, SymbolPen, CurrentDrawingIndex, ThisObject.layer, ThisObject.Style)
        'Draw biggest symbol in middle of screen
        Vpixelsize2 = e.Graphics.VisibleClipBounds.Height

        ' Scale is 2.5 radii times the aspect ratio. With radius 18 and ratio 10, VCurrentScale =
        ' 45 and PointScale = 450.
        VCurrentScale = 2.5 * ThisObject.radius
        PointScale = CSng(Vpixelsize * VCurrentScale)
        SetScale(e.Graphics, VWidth, 0, 0, PointScale)

        'Draw symbols in symbol toolbar box
        DrawPoint(ThisObject, e.Graphics, SymbolPen, VWidth, Vpixelsize2, PointScale, 0)

        ' The second preview sits at x1 = 3 radii with 80% of the radius. z1 gets the original
        ' radius only when FillStyle is below 5. For radius 18, this gives x1 = 54, a new radius
        ' of 14.4, and z1 = 18 or 0.
        If ThisObject.FillStyle < 5 Then
            ThisObject.z1 = ThisObject.radius
        Else
            ThisObject.z1 = 0
        End If
        ThisObject.x1 = 3 * ThisObject.radius
        ThisObject.radius = CSng(ThisObject.radius * 0.8)

        ' The second DrawPoint call differs from the first only in its last argument (1 instead of
        ' 0) and in the changed object fields.
        DrawPoint(ThisObject, e.Graphics, SymbolPen, VWidth, Vpixelsize2, PointScale, 1)

        'draw the font name in the bottom left corner
        Dim SymbolFont As New Font(Talrarel.FontName, Talrarel.TalrarelFontSize)
        ' Labels the preview with the symbol's font name and its symbol number. The text starts 10
        ' pixels in, at 95% of the toolbar height.
        e.Graphics.DrawString(ThisObject.FontName & " " & _
                              Talrarel.SymbolsObjectNumber.ToString, _
        SymbolFont, Brushes.Black, 10, CType(0.95 * SymbolsToolbar.Height, Single))
        ' The font and pen are created on every paint, so they are disposed here to avoid leaking
        ' GDI handles.
        SymbolFont.Dispose()
        SymbolPen.Dispose()

    End Sub

    Private Sub SymbolsToolbar_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SymbolsToolbar.Resize


        If onerrflag Then On Error Resume Next


        ' The symbol grid is right-aligned in the toolbar. Its width is 2 plus one diameter per
        ' column. For example, 21 columns of radius 10 give 422.
        PictureBox2.Height = SymbolsToolbar.ClientSize.Height - 2
        PictureBox2.Top = 0
        PictureBox2.Width = 2 + (Talrarel.SymbolsToolBarcols * Talrarel.SymbolsToolBarRadius * 2)
        ' If the toolbar is narrower than the grid, Left goes negative and the left part of the
        ' grid is cut off.
        PictureBox2.Left = SymbolsToolbar.ClientSize.Width - PictureBox2.Width

    End Sub

    Private Sub PictureBox2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox2.MouseDown

        If onerrflag Then On Error Resume Next



        Dim col, row As Integer

        ' Maps the click's pixel position to a column and row in the symbol grid. MakeSymbolNumber
        ' then turns that cell into the symbol number.
        GetSymbolsToolBarColRow(e.X, e.Y, col, row, False)
        Talrarel.SymbolsObjectNumber = MakeSymbolNumber(row, col, False)
        ' Refresh forces SymbolsToolbar_Paint to run at once, so the preview shows the new symbol.
        SymbolsToolbar.Refresh()

    End Sub

    Private Sub PictureBox2_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox2.Paint

        If onerrflag Then On Error Resume Next
        ' Draws the grid for the current drawing's screen layer. PictureBox4 draws the same kind
        ' of grid for the highlighted object's layer instead.
        DrawSymbolsToolBar(e.Graphics, PictureBox2.ClientSize.Width, _
            PictureBox2.ClientSize.Height, Drawings(CurrentDrawingIndex).DrawScreen.Layer, False)
    End Sub

    Private Sub ExportAsGartaria53ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportAsGartaria53ToolStripMenuItem.Click

        If onerrflag Then On Error Resume Next
        Dim VCancel As Boolean
        Dim index, i, ipos As Integer
        Dim fname As String
        index = CurrentDrawingIndex
' Target of the GoTo further down. The save dialog is set up again and shown again whenever the
' chosen name is already open.
again:
        SaveFileDialog1.Filter = "*.CRW (Talrarel Drawing)|*.crw"
        fname = System.IO.Path.GetDirectoryName(Drawings(index).FileName)
        ' Starts in the folder of the drawing's own file. For a drawing with no file name, it
        ' falls back to LastDrawingFolder. That value can hold a full file path (it is set from
        ' the chosen file name below), so GetDirectoryName reduces it to a folder.
        If fname <> "" Then
            SaveFileDialog1.InitialDirectory = fname
            Talrarel.LastDrawingFolder = fname
        ElseIf Talrarel.LastDrawingFolder <> "" Then
            SaveFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(Talrarel.LastDrawingFolder)
        End If
        SaveFileDialog1.FileName = Drawings(index).FileName
        ' Cancelling the dialog leaves without writing anything.
        If SaveFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            VCancel = True
            Exit Sub
        End If

        fname = SaveFileDialog1.FileName
        Talrarel.LastDrawingFolder = fname

        ' Compares the chosen name with the file name of every open drawing slot from 1 to
        ' MaxOpenDrawings, the exported drawing included. Any match shows a message and shows the
        ' dialog again, so an open file is never overwritten.
        For i = 1 To MaxOpenDrawings
            If Drawings(i).FileName = fname Then
                MsgBox(fname & " is already open.")
                fname = ""
                GoTo again
            End If
        Next i
        ' Runs only after the chosen name has passed the open-file check.
        WriteV953(fname, index)
        VCancel = False

    End Sub

    Private Sub PictureBox4_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox4.MouseDown

        If onerrflag Then On Error Resume Next
        ' Applies the symbol under the click to HighlightObject, then hides the popup grid, so
        ' each pick closes it.
        SymbolToolbarMouseDown(e.X, e.Y, HighlightObject)
        PictureBox4.Visible = False

    End Sub

    Private Sub PictureBox4_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox4.MouseLeave

        If onerrflag Then On Error Resume Next
        ' The popup closes as soon as the mouse leaves it, even if nothing was picked.
        PictureBox4.Visible = False

    End Sub

    Private Sub PictureBox4_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox4.Paint

        If onerrflag Then On Error Resume Next
        ' Uses the layer of the highlighted object rather than the screen layer, so the grid
        ' offered matches the object being edited.
        DrawSymbolsToolBar(e.Graphics, PictureBox4.ClientSize.Width, PictureBox4.ClientSize.Height, _
            Drawings(CurrentDrawingIndex).ObjectArray(HighlightObject).layer, False)

    End Sub

    Private Sub Panel1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel1.MouseDown

        If onerrflag Then On Error Resume Next
        ' Moves keyboard focus to PictureBox1 whenever Panel1 is clicked.
        PictureBox1.Focus()

    End Sub

    Private Sub TerrainToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TerrainToolStripButton.Click

        If onerrflag Then On Error Resume Next
        ' CInt on a Boolean gives -1 for True and 0 for False, so Reserved5 holds -1 or 0. The
        ' drawing is then redrawn to show or hide the terrain.
        Drawings(CurrentDrawingIndex).DrawScreen.Reserved5 = CInt(TerrainToolStripButton.Checked)
        DrawDrawing(CurrentDrawingIndex)

    End Sub

#End Region

#Region " Text Input toolbar "




    Private Sub FontNameCombo_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles FontNameCombo.DrawItem

        If onerrflag Then On Error Resume Next
        ' An Index of -1 means there is no item to draw, for example in an empty combo, so nothing
        ' is painted.
        If e.Index <= -1 Then Exit Sub


        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        e.Graphics.FillRectangle(Brushes.White, e.Bounds)

        ' Each entry is drawn in its own font at the combo's font size, so the list previews each
        ' font. The font is disposed straight after drawing.
        Dim FontItem As New Font(FontNameCombo.Items(e.Index).ToString, FontNameCombo.Font.Size)

        e.Graphics.DrawString(FontNameCombo.Items(e.Index).ToString, _
                                FontItem, Brushes.Black, 0, e.Bounds.Y)
        FontItem.Dispose()

    End Sub

    ''' <summary>
    ''' One handler covers the font combo, the text box and both style check boxes, so any change to
    ''' them rebuilds the text box setup for the object at DragObjectRow.
    ''' </summary>
    Private Sub FontNameCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FontNameCombo.SelectedIndexChanged, EditTextTb.TextChanged, FontBoldCb.CheckedChanged, FontItalicCb.CheckedChanged

        ' When EditTextFontComboCancel is True, changes to these controls are ignored. This check
        ' comes before the error setting, so it applies whatever onerrflag holds.
        If EditTextFontComboCancel = True Then Exit Sub
        If onerrflag Then On Error Resume Next

        EditTextTbSetup(DragObjectRow, 0)
        ' Puts focus back in the text box so typing can carry on after a font or style change.
        EditTextTb.Focus()

    End Sub

    Private Sub tText1_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs)
        'tText1 is the small text box next to a graphic toolbar

        If onerrflag Then On Error Resume Next
        ' Turns the form's KeyPreview back on, which InputFtIn switched off.
        Me.KeyPreview = True

    End Sub

#End Region

    ''' <summary>
    ''' Shows tText1 at screen position (x, y) holding thevalue and records which tool and button
    ''' asked for it. tText_ValueChanged later reads ToolIndex, Style and ToolButton back to decide
    ''' where the result goes.
    ''' </summary>
    Public Sub InputFtIn(ByVal thisToolIndex As Integer, ByVal thisButtonIndex As Integer, _
                         ByVal thisStyle As Integer, ByVal x As Integer, ByVal y As Integer, _
                         ByVal thevalue As Single)

        'Inputs feet and inches value
        'Style 1 is distance
        'Style 2 is angle
        'Style 3 is elevation (style 1 for now)
        'ToolIndex:
        'ToolIndex 1 is gridlines
        'ToolIndex 2 is gridlines
        'ToolIndex 3 is orthogonal angle
        'ToolIndex 4 is drawing
        'ToolIndex 5 is changing terrain in terrain t/b
        'ToolIndex 6 is setting terrain elevation in terrain t/b
        'ToolIndex 7 is the terrain grid size in terrain t/b

        'ToolButton is the button number on a toolbar
        'HelpButton is activated by Shift F1

        If onerrflag Then On Error Resume Next


        ' Holds thevalue after conversion to drawing units, used for styles 1 and 3.
        Dim VResult As Single


        With tText1
            ' Zero clears tText1 before the new settings are applied, so nothing carries over from
            ' an earlier input.
            .Zero()
            .Location = New Point(x, y)
            .Style = thisStyle
            .ToolIndex = thisToolIndex
            .ToolButton = thisButtonIndex
            .HelpButton = True
            ' Copies the drawing's units onto the input box along with the value shown.
            .UnitsCR = Drawings(CurrentDrawingIndex).DrawScreen.Units

            Select Case thisStyle
                ' Lengths (style 1) and elevations (style 3) are stored in internal units and
                ' shown in drawing units. Any other style, such as an angle, is shown unconverted.
                Case 1, 3
                    ConvertToDrawingUnits( _
                           Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                           thevalue, VResult)
                    .Text = VResult.ToString
                Case Else
                    .Text = thevalue.ToString
            End Select
            .Visible = True
            .Focus()
        End With
        ' With KeyPreview off, keystrokes reach the input box without first going through the
        ' form's key handling.
        Me.KeyPreview = False


    End Sub


    Private Sub tText_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tText1.ValueChanged
        'HELP: Shift + F1 with mouse over the tText1 textbox for instructions

        If onerrflag Then On Error Resume Next
        ' Hides the input box first, whichever branch below then handles the value.
        tText1.Visible = False

        Dim value, value1, setValue, minValue As Single
        Dim maxValue As Single
        Select Case tText1.ToolIndex
            Case 1, 2
                'grid size: The user left clicked on a text box
                'Get the grid increment typed in by user
                setValue = CSng(tText1.Value)

                'convert max and min to drawing units
                ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                    Drawings(CurrentDrawingIndex).DrawScreen.CRScale, _
                     maxValue)
                ' The upper bound is CRScale converted to drawing units, and the lower bound is
                ' 1/250 of it, but never below 0.000001. For a maxValue of 500 the bound is 2, so
                ' a typed 1 becomes 2.
                minValue = CSng(maxValue / 250)
                If minValue < 0.000001 Then minValue = 0.000001
                'limit to screen size
                If setValue < minValue Then
                    setValue = minValue
                ElseIf setValue > maxValue / 2 Then
                    'don't want infinite loop
                    If maxValue / setValue < 4 Then
                        setValue = CSng(Strings.Left(StrgNum(maxValue / 2), 5))
                    Else
                        setValue = CInt(maxValue / 2)
                    End If
                    ' Whatever the branch above chose, a value above half of maxValue ends as
                    ' exactly maxValue / 2. For example, with maxValue 500, a typed 400 becomes
                    ' 250.
                    setValue = maxValue / 2
                End If
                ' Converts the limited value back to internal units before storing it.
                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                    setValue, value)

                'blocking gridline line size
                Select Case tText1.ToolIndex
                    Case 1
                        Drawings(CurrentDrawingIndex).DrawScreen.GridIncrement = value
                        ' A new grid increment triggers a redraw only while the grid is visible. A
                        ' new snap increment needs no redraw.
                        If Drawings(CurrentDrawingIndex).DrawScreen.GridOffOn Then
                            DrawDrawing(CurrentDrawingIndex)
                        End If
                    Case 2
                        Drawings(CurrentDrawingIndex).DrawScreen.SnapIncrement = value
                End Select
                ShowGridLabels(CurrentDrawingIndex)

            Case 3
                'ortho button angle
                'value is decimal degrees
                Drawings(CurrentDrawingIndex).DrawScreen.OrthoAngle = CSng(tText1.Value)
                ShowGridLabels(CurrentDrawingIndex)
            Case 4
                'Set Dimension input
                value = CSng(tText1.Value)
                Dim VDouble As Double

                With tText1
                    VDouble = value
                    ' The branch depends on the style InputSetDimension passed in. Style 1
                    ' (lengths and radii) is held between 0.000001 and 9999999. Style 3
                    ' (elevations) is held between -9999999 and 9999999. Both are then converted
                    ' to internal units. Style 2 (angles) is used as typed.
                    Select Case .Style
                        Case 1
                            'radius, or length
                            If VDouble < 0.000001 Then VDouble = 0.000001
                            If VDouble > 9999999 Then VDouble = 9999999
                            ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                                CSng(VDouble), value1)
                        Case 2
                            'Angle
                            value1 = CSng(tText1.Value)
                        Case 3
                            'Plus or minus
                            If VDouble < -9999999 Then VDouble = -9999999
                            If VDouble > 9999999 Then VDouble = 9999999
                            ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                                CSng(VDouble), value1)
                    End Select
                End With

                ' Chooses which SetDimension field gets value1, from the current dimension style
                ' and the button recorded by InputFtIn. The mapping matches InputSetDimension, so
                ' a value goes back to the field it was read from.
                Select Case ToolSetup.DimensionStyle
                    Case 4, 5, 6
                        'circle
                        Select Case tText1.ToolButton
                            Case 1
                                'radius
                                SetDimension.CircleRadius.Value = value1
                            Case 2
                                'Angle
                                SetDimension.CircleAngle.Value = value1
                        End Select
                    Case 1, 2
                        'line
                        Select Case tText1.ToolButton
                            Case 1
                                'length
                                SetDimension.LineLength.Value = value1
                            Case 2
                                'Angle or bulge
                                SetDimension.LineAzimuth.Value = value1
                        End Select
                    Case 7, 8, 9
                        'spiral
                        Select Case tText1.ToolButton
                            Case 1
                                'spiral length
                                SetDimension.SpiralLength.Value = value1
                            Case 2
                                'spiral radius
                                SetDimension.SpiralRadius.Value = value1
                        End Select
                    Case 10
                        'point
                        'distance radius only
                        SetDimension.PointLength.Value = value1
                    Case 11
                        'elevation
                        SetDimension.Elevation.Value = value1
                    Case 14
                        'point radius and elevation
                        Select Case tText1.ToolButton
                            Case 1
                                'point radius
                                SetDimension.PointRadius.Value = value1
                            Case 2
                                'point elevation
                                SetDimension.Elevation.Value = value1
                        End Select
                    ' Styles 3, 12, 13 and any unlisted style store nothing and return before
                    ' DrawSetDimension.
                    Case 3, 12, 13
                        Exit Sub
                    Case Else
                        Exit Sub
                End Select
                DrawSetDimension()

            Case 5
                'terrain tool bar
                value = CSng(tText1.Value)
                ' The label shows the value as typed, in drawing units. The field below stores it
                ' in internal units.
                ToolStripLabel1.Text = StrgNum(value)

                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                    value, value)
                ' Limits the size to 9999999 and keeps the sign. For example, -12000000 becomes
                ' -9999999.
                If System.Math.Abs(value) > 9999999 Then value = 9999999 * System.Math.Sign(value)

                Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_ChangeElevation = value
            Case 6
                'terrain tool bar
                value = CSng(tText1.Value)
                ' Same as tool 5, but for the set-elevation label and field.
                ToolStripLabel2.Text = StrgNum(value)
                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                    value, value)
                If System.Math.Abs(value) > 9999999 Then value = 9999999 * System.Math.Sign(value)

                Drawings(CurrentDrawingIndex).DrawScreen.TerrainToolbar_SetElevation = value

            Case 7
                'terrain grid size in terrain toolbar
                value = CSng(tText1.Value)
                ' A grid size of zero or less is dropped before anything changes, so the label and
                ' grid keep their old values.
                If value <= 0 Then Exit Sub
                ToolStripLabel4.Text = StrgNum(value)
                ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, _
                    value, value)


                Dim i As Integer
                ' Finds the grid through the selected object's FontSize, the same lookup the
                ' toolbar handlers use. The size is then held between 0.000001 and 9999999.
                i = CInt(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).FontSize)
                If value < 0.000001 Then value = 0.000001
                If value > 9999999 Then value = 9999999
                Drawings(CurrentDrawingIndex).Grids(i).GridSize = value

                ' After the size changes, the grid's bounds are recalculated before the object
                ' grid view is rebuilt and the screen refreshed. Later steps depend on the new
                ' bounds.
                SetGridBounds(DragObjectRow, CurrentDrawingIndex)
                SetUpObjectDGV(DragObjectRow)

                TotalRefresh()

        End Select

    End Sub


    ''' <summary>
    ''' Reads the current value of dimension 1 or 2 for the active dimension style and opens the
    ''' input box for it. VToolIndex is passed as InputFtIn's style argument: 1 is a distance, 2 an
    ''' angle and 3 an elevation. VButton becomes the ToolButton that tText_ValueChanged and
    ''' DimensionButtonOn use later.
    ''' </summary>
    Private Sub InputSetDimension(ByVal Index As Integer)
        'dimension tool setup

        If onerrflag Then On Error Resume Next
        Dim value As Single
        Dim VTitle As String
        Dim VToolIndex, VButton As Integer


        Select Case ToolSetup.DimensionStyle
            Case 4, 5, 6
                'circle
                Select Case Index
                    Case 1  'radius
                        VTitle = "Radius"
                        VToolIndex = 1
                        VButton = 1
                        value = SetDimension.CircleRadius.Value
                    Case 2
                        VTitle = "Angle"
                        VToolIndex = 2
                        VButton = 2
                        value = SetDimension.CircleAngle.Value
                End Select
            Case 1, 2
                'line
                Select Case Index
                    Case 1
                        VTitle = "Length"
                        VToolIndex = 1
                        VButton = 1
                        value = SetDimension.LineLength.Value
                    Case 2
                        VTitle = "Azimuth"
                        VToolIndex = 2
                        VButton = 2
                        value = SetDimension.LineAzimuth.Value
                End Select

            Case 7, 8, 9
                'SPIRAL
                Select Case Index
                    Case 1
                        VTitle = "Length"
                        VToolIndex = 1
                        VButton = 1
                        value = SetDimension.SpiralLength.Value
                    Case 2
                        VTitle = "Radius"
                        ' The spiral radius uses style 1, so it is converted and clamped like a
                        ' length even though it sits on button 2.
                        VToolIndex = 1
                        VButton = 2
                        value = SetDimension.SpiralRadius.Value
                End Select
            Case 10
                'point
                VTitle = "Distance"
                value = SetDimension.PointLength.Value
                VToolIndex = 1
                VButton = 1


            Case 11
                'elevation
                VTitle = "Elevation"
                VToolIndex = 3
                value = SetDimension.Elevation.Value
                VButton = 2

            Case 14
                'point radius and elevation
                Select Case Index
                    Case 1
                        'point radius
                        VTitle = "Radius"
                        value = SetDimension.PointRadius.Value
                        VToolIndex = 1
                        VButton = 1
                    Case 2
                        'point elevation
                        VTitle = "Elevation"
                        VToolIndex = 3
                        VButton = 2
                        value = SetDimension.Elevation.Value
                End Select
            ' Styles 3, 12, 13 and any unlisted style have no typed dimension, so no input box is
            ' shown.
            Case 3, 12, 13
                Exit Sub
            Case Else
                Exit Sub
        End Select

        Dim i, j As Integer


        ' Both input boxes appear 2 pixels below the top of Panel5, offset by SplitContainer2's
        ' top.
        j = Panel5.Top + SplitContainer2.Top + 2

        Select Case Index
            Case 1
                ' Box 1 sits just past the first dimension button. Box 2 sits past the first
                ' button, its text button and the second button, plus 2 pixels.
                i = Panel5.Left + ToolStripDimensions.Left + Dimension1ToolStripButton.Width
            Case 2
                i = Panel5.Left + ToolStripDimensions.Left + Dimension1ToolStripButton.Width + Dimension1TextToolStripButton.Width + _
                    Dimension2ToolStripButton.Width + 2

        End Select

        InputFtIn(4, VButton, VToolIndex, i, j, value)

    End Sub

    Private Sub Dimension1ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Dimension1ToolStripButton.Click, Dimension2ToolStripButton.Click


        If onerrflag Then On Error Resume Next
        ' Both dimension buttons share this handler and are told apart by their Name.
        Select Case (CType(sender, ToolStripButton)).Name
            Case "Dimension1ToolStripButton"
                ' Unchecking a dimension button resets that dimension. Checking it opens the input
                ' box and marks the dimension as on.
                If Dimension1ToolStripButton.Checked = False Then
                    SetDimensionReset(1)
                Else
                    InputSetDimension(1)
                    ' Must follow InputSetDimension, because DimensionButtonOn relies on the
                    ' tText1.ToolButton that InputSetDimension sets through InputFtIn.
                    DimensionButtonOn()
                End If
            Case "Dimension2ToolStripButton"
                If Dimension2ToolStripButton.Checked = False Then
                    SetDimensionReset(2)
                Else
                    InputSetDimension(2)
                    DimensionButtonOn()
                End If
        End Select

        ' The cursor is updated after every click on or off, since it depends on which dimensions
        ' are active.
        SetupCursor()

    End Sub

    ''' <summary>
    ''' Sets the OnOff flag of the SetDimension field chosen by the current dimension style and
    ''' tText1.ToolButton, using the same mapping as InputSetDimension. Styles 3, 12 and 13 change
    ''' nothing.
    ''' </summary>
    Private Sub DimensionButtonOn()

        If onerrflag Then On Error Resume Next
        Select Case ToolSetup.DimensionStyle
            Case 4, 5, 6
                'circle
                Select Case tText1.ToolButton
                    Case 1
                        SetDimension.CircleRadius.OnOff = True
                    Case 2
                        SetDimension.CircleAngle.OnOff = True
                End Select
            Case 1, 2
                'line
                Select Case tText1.ToolButton
                    Case 1
                        SetDimension.LineLength.OnOff = True
                    Case 2
                        SetDimension.LineAzimuth.OnOff = True
                End Select

            Case 7, 8, 9
                'SPIRAL
                Select Case tText1.ToolButton
                    Case 1
                        'spiral length
                        SetDimension.SpiralLength.OnOff = True
                    Case 2
                        'spiral radius
                        SetDimension.SpiralRadius.OnOff = True
                End Select
            Case 10
                'point
                SetDimension.PointLength.OnOff = True
            Case 11
                'elevation
                SetDimension.Elevation.OnOff = True
            Case 14
                'point radius and elevation
                Select Case tText1.ToolButton
                    Case 1
                        'point radius
                        SetDimension.PointRadius.OnOff = True
                    Case 2
                        'point elevation
                        SetDimension.Elevation.OnOff = True
                End Select
            Case 3, 12, 13
                Exit Sub

        End Select

    End Sub

    Private Sub Dimension1TextToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Dimension1TextToolStripButton.Click, Dimension2TextToolStripButton.Click

        If onerrflag Then On Error Resume Next
        ' The text buttons only open the input box for their dimension. Unlike the main dimension
        ' buttons, they do not change any OnOff flag.
        Select Case (CType(sender, ToolStripButton)).Name
            Case "Dimension1TextToolStripButton"
                InputSetDimension(1)
            Case "Dimension2TextToolStripButton"
                InputSetDimension(2)
        End Select

    End Sub

    Private Sub GridToolStripButtons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GridToolStripButton.Click, OrthoToolStripButton.Click, SnapToolStripButton.Click

        If onerrflag Then On Error Resume Next
        ' The branch is chosen by the sender's string form. Grid redraws both the drawing and the
        ' screen. Snap only stores its flag. Ortho also refreshes the dimension buttons and the
        ' cursor.
        Select Case sender.ToString
            Case "ToolStripButton8"
                ' CShort on the Checked state stores -1 for on and 0 for off.
                Drawings(CurrentDrawingIndex).DrawScreen.GridOffOn = CShort(GridToolStripButton.Checked)
                DrawDrawing(CurrentDrawingIndex)
                TotalRefresh()
            Case "ToolStripButton10"
                Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn = CShort(SnapToolStripButton.Checked)
            Case "ToolStripButton12"
                Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn = CShort(OrthoToolStripButton.Checked)
                SetUpDimensionButtons()
                SetupCursor()
        End Select
    End Sub

End Class
