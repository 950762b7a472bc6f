' A two-column DataGridView that shows and edits the properties of one drawing object: column 0
' holds property names and column 1 their values. InitializeObjectDgv builds the rows from the
' object's property list, hides or renames rows by ObjectType and appends derived rows, then
' FillDgv writes the value text. Selecting a value cell calls BeginEditProperty, which either lays
' a list box, button or picture box over the grid or arms the hidden TextFtIn1 editor. List picks
' and typed values both end in SaveObjectProperty, which writes the change into
' Drawings(DrawingIndex).ObjectArray(ObjectNumber), redraws, and rebuilds or refreshes the grid.
' CancelUpdate and two list-specific flags are raised around programmatic changes so change events
' do not save back, and LastEditRow carries the edited row from selection to save.
Imports System.ComponentModel
Imports System.Drawing.Text

Partial Public Class CRObjectDGV
    Inherits DataGridView
    ''' <summary>
    ''' Hidden editor whose Style, ToolIndex and ToolButton are set by BeginEditProperty.
    ''' CellValueChanged hands it the typed text and reads back Value, and its ToolIndex becomes the
    ''' first argument of SaveObjectProperty, which decides clamping and unit conversion from it.
    ''' </summary>
    Private WithEvents TextFtIn1 As New TextFtIn With {.Parent = Me, .Visible = False}

    ''' <summary>
    ''' Owner-drawn overlay list, parented to the grid and hidden until BeginEditProperty sizes and
    ''' shows it; items are added in display order in InitializeObjectDgv, so a list position must
    ''' be mapped back to an array row before saving.
    ''' </summary>
    Private WithEvents LayersList As New ListBox With {.Parent = Me, .Visible = False, .DrawMode = DrawMode.OwnerDrawFixed}

    ''' <summary>
    ''' Styles and end caps follow the same overlay pattern; the end-cap list is shared by the Start
    ''' Cap and End Cap rows, and its draw and save handlers tell them apart by the row name at
    ''' LastEditRow.
    ''' </summary>
    Private WithEvents StylesList As New ListBox With {.Parent = Me, .Visible = False, .DrawMode = DrawMode.OwnerDrawFixed}
    Private WithEvents EndCapsList As New ListBox With {.Parent = Me, .Visible = False, .DrawMode = DrawMode.OwnerDrawFixed}

    Private WithEvents FontNamesList As New ListBox With {.Parent = Me, .Visible = False, .DrawMode = DrawMode.OwnerDrawFixed}
    ''' <summary>
    ''' Plain list reused for small fixed choices; SetupValuesList refills it every time it is
    ''' shown, and its selected index is saved directly as the property value.
    ''' </summary>
    Private WithEvents ValuesList As New ListBox With {.Parent = Me, .Visible = False, .BorderStyle = BorderStyle.Fixed3D, .BackColor = Color.AliceBlue, .ItemHeight = 22}
    ''' <summary>
    ''' Holds the numbers 0 to 52; each item is drawn by DrawFillSTyles using its index as the fill
    ''' style.
    ''' </summary>
    Private WithEvents FillStyleList As New ListBox With {.Parent = Me, .Visible = False, .DrawMode = DrawMode.OwnerDrawFixed}
    ''' <summary>
    ''' Symbol picker shown for the Fill Style row of kc 4 objects; a click in it picks the symbol.
    ''' </summary>
    Private WithEvents PictureBox2 As New PictureBox With {.Parent = Me, .Visible = False} 'Figures property
    ''' <summary>
    ''' One button shared by the Image, Fill Color and Color Transparent rows; ElipsBtn_Click
    ''' decides what to do from the name of the row at LastEditRow.
    ''' </summary>
    Private WithEvents ElipsBtn As New Button With {.Parent = Me, .Visible = False, .Size = New Size(80, 22), .Text = "Options..."} 'Image, Fill Color 

    ''' <summary>
    ''' Raised after the grid is rebuilt or refreshed so the host can update its command controls.
    ''' </summary>
    Public Event DGVupdated As EventHandler
    ''' <summary>
    ''' Starts at -2 until the first selection; SelectionChanged stores the current row here, and
    ''' the list handlers and ElipsBtn_Click pass it to SaveObjectProperty as the row whose name
    ''' decides which field changes. ClearDGV and a click below the editable rows set it to 0.
    ''' </summary>
    Private LastEditRow As Integer = -2
    Private _EditObject As CRObject
    Private _DrawingIndex, _ObjectNumber As Integer
    ''' <summary>
    ''' Raised while BeginEditProperty sets the end-cap list's initial selection so the change event
    ''' does not save it.
    ''' </summary>
    Private EndCapsCbcancel As Boolean
    ''' <summary>
    ''' Same role as EndCapsCbcancel for the font name list.
    ''' </summary>
    Private FontnamesCbcancel As Boolean
    ''' <summary>
    ''' Raised around programmatic edits (row rebuilding, cell value writes, list selection setup)
    ''' so SelectionChanged, CellValueChanged and list handlers return without saving; if it were
    ''' left True, no edit would ever be saved.
    ''' </summary>
    Private CancelUpdate As Boolean

    ''' <summary>
    ''' Used both as the row template height and to compute the Top of overlay controls, so the two
    ''' stay in step only if rows keep this height.
    ''' </summary>
    Private DGVRowHeight As Integer = 20


    ''' <summary>
    ''' Leaves the grid empty; InitializeObjectDgv must be called before the grid shows any object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        AddHandler PictureBox2.MouseMove, AddressOf PictureBox2_MouseMove
    End Sub

    ''' <summary>
    ''' Builds the rows for the given object at once, before the MouseMove handler is attached.
    ''' </summary>
    Public Sub New(EditObject As CRObject, DrawingIndex As Integer, ObjectNumber As Integer)
        MyBase.New()
        InitializeObjectDgv(EditObject, DrawingIndex, ObjectNumber)
        AddHandler PictureBox2.MouseMove, AddressOf PictureBox2_MouseMove
    End Sub

    ''' <summary>
    ''' Class view of the edited object; the stored record is
    ''' Drawings(DrawingIndex).ObjectArray(ObjectNumber), which SaveObjectProperty edits and
    ''' ResetDGV reloads through StrucToClass.
    ''' </summary>
    Public Property EditObject As CRObject

        Get
            Return _EditObject
        End Get
        Set(value As CRObject)
            _EditObject = value
        End Set
    End Property

    Public Property ObjectNumber As Integer

        Get
            Return _ObjectNumber
        End Get
        Set(value As Integer)
            _ObjectNumber = value
        End Set
    End Property

    Public Property DrawingIndex As Integer

        Get
            Return _DrawingIndex
        End Get
        Set(value As Integer)
            _DrawingIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Column 1 opens the editor for the row; any other column hides all overlays. LastEditRow is
    ''' updated in both cases, and later list and button handlers save into that row.
    ''' </summary>
    Private Sub DGV_SelectionChanged(sender As Object, e As EventArgs) Handles Me.SelectionChanged
        Dim RowIndex As Integer = CurrentCellAddress.Y
        Dim ColIndex As Integer = CurrentCellAddress.X
        If CancelUpdate Then Exit Sub
        ' When TextFtIn1 still holds a row index from an earlier numeric edit, it is set to -2.
        If TextFtIn1.ToolButton > -1 Then TextFtIn1.ToolButton = -2 'if new workspace
        If ColIndex = 1 And Not CancelUpdate Then
            BeginEditProperty(RowIndex, ColIndex)
        Else
            HideControls()
        End If

        LastEditRow = RowIndex
    End Sub

    ''' <summary>
    ''' Owner-paints selected value cells instead of their text, setting e.Handled so the grid skips
    ''' its own drawing. It only runs once EditObject is set and DrawingIndex is above 0, so after
    ''' ClearDGV every cell shows plain text. The tested rows are fixed positions from
    ''' InitializeObjectDgv: 1 layer, 2 style, 4 and 5 caps, rows 36, 42 and 48 for ObjectType 6 and
    ''' row 43 for ObjectType 8.
    ''' </summary>
    Private Sub CRObjectDGV_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles Me.CellPainting
        If EditObject IsNot Nothing AndAlso DrawingIndex > 0 Then
            ' Moves the rectangle one pixel up and left; the list DrawItem handlers use the same
            ' offset so cells and list items line up.
            Dim myRect As Rectangle = New Rectangle(e.CellBounds.X - 1, e.CellBounds.Y - 1, e.CellBounds.Width, e.CellBounds.Height) 'glitch, no idea why, extra pixel on right and below

            'Layer Cell
            If e.RowIndex = 1 AndAlso e.ColumnIndex = 1 Then
                ' Bitmap sized to the cell and disposed by the Using block after drawing.
                Dim aBmp As Bitmap = Draw.DrawLayerItem(Drawings(DrawingIndex).LayerArray, EditObject.Layer, DefaultCellStyle.Font, New Rectangle(0, 0, myRect.Width, myRect.Height))
                Using aBmp
                    e.Graphics.DrawImage(aBmp, myRect)
                    e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
                End Using
                e.Handled = True
            End If

            'Style Cell
            If e.RowIndex = 2 AndAlso e.ColumnIndex = 1 Then
                Dim aBmp As Bitmap
                Dim aFont As Font
                Dim W1 As Integer = 30
                Dim H1 As Integer = 20
                ' Swatch is a 30 by 20 bitmap drawn in the object's layer colour; the style name
                ' is written 2 pixels to its right, at x + 32, and 3 pixels down.
                aBmp = Draw.DrawStyleItem(Drawings(DrawingIndex).StyleArray, EditObject.Style, DrawingIndex, New Rectangle(0, 0, W1, H1), Color.FromArgb((Drawings(DrawingIndex).LayerArray(EditObject.Layer).layercolor)))
                Using aBmp
                    e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(Talrarel.BackgroundColor)), myRect)
                    e.Graphics.DrawImage(aBmp, myRect.X, myRect.Y)
                    e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
                    aFont = New Font("Arial", 9, FontStyle.Bold)
                    e.Graphics.DrawString(Drawings(DrawingIndex).StyleArray(EditObject.Style).StyleName, aFont, Brushes.Black, myRect.X + W1 + 2, myRect.Y + 3)
                End Using
                e.Handled = True
            End If

            'EndCap Start Cell
            If e.RowIndex = 4 AndAlso e.ColumnIndex = 1 Then
                ' Second argument 0 draws a start cap and 1 an end cap, the same convention
                ' EndCapsCb_DrawItem uses.
                DrawDGVComboEndStyle(e, 0, EditObject.LineStartCap, myRect, Color.FromArgb(Drawings(DrawingIndex).LayerArray(EditObject.Layer).layercolor))
                e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
                e.Handled = True
            End If

            'EndCap End Cell
            If e.RowIndex = 5 AndAlso e.ColumnIndex = 1 Then
                DrawDGVComboEndStyle(e, 1, EditObject.LineEndCap, myRect, Color.FromArgb(Drawings(DrawingIndex).LayerArray(EditObject.Layer).layercolor))
                e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
                e.Handled = True
            End If

            'Fill Style Cell
            If e.RowIndex = 42 AndAlso e.ColumnIndex = 1 AndAlso EditObject.ObjectType = 6 Then
                DrawFillSTyles(e.Graphics, EditObject.FillStyle, myRect)
                e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
                e.Handled = True
            End If

            'Fill Color Cell
            If e.RowIndex = 36 AndAlso e.ColumnIndex = 1 AndAlso EditObject.ObjectType = 6 Then
                ' Colour 0 is painted with the background colour, matching the way DrawFillSTyles
                ' shows style 0.
                If EditObject.Color = 0 Then
                    e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(Talrarel.BackgroundColor)), myRect)
                Else
                    e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(EditObject.Color)), myRect)
                End If

                e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
                e.Handled = True
            End If

            'Image Color Transparent Cell
            If e.RowIndex = 48 AndAlso e.ColumnIndex = 1 AndAlso EditObject.ObjectType = 6 Then
                ' For ObjectType 6 the LineEndCap field carries the transparent colour: a negative
                ' value is painted as an ARGB colour, zero or positive shows "None".
                If EditObject.LineEndCap < 0 Then
                    e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(EditObject.LineEndCap)), myRect)
                Else
                    e.Graphics.FillRectangle(Brushes.White, myRect)
                    e.Graphics.DrawString("None", Font, Brushes.Black, myRect.X, myRect.Y)
                End If

                e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
                e.Handled = True
            End If

            'Figure Color Transparent Cell
            If e.RowIndex = 43 AndAlso e.ColumnIndex = 1 AndAlso EditObject.ObjectType = 8 Then
                ' For ObjectType 8 a Color of 1 is shown as "None"; any other value is painted as
                ' an ARGB colour.
                If EditObject.Color = 1 Then
                    e.Graphics.FillRectangle(Brushes.White, myRect)
                    e.Graphics.DrawString("None", Font, Brushes.Black, myRect.X, myRect.Y)
                Else
                    e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(EditObject.Color)), myRect)
                End If

                e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' The list position is a display position; GetLayerRowFromDisplayIndex turns it into the
    ''' LayerArray row, which is saved as the layer with tool index 4, so no clamping or unit
    ''' conversion applies. When onerrflag is set, errors in the handler are skipped.
    ''' </summary>
    Private Sub LayersList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LayersList.SelectedIndexChanged
        If onerrflag Then On Error Resume Next 'required
        Dim LayerRow As Integer = GetLayerRowFromDisplayIndex(Drawings(DrawingIndex).LayerArray, LayersList.SelectedIndex)
        If Not CancelUpdate Then SaveObjectProperty(4, LayerRow, "", LastEditRow)
    End Sub

    ''' <summary>
    ''' Draws each entry as the layer bitmap for the array row behind that display position, framed
    ''' in dark grey.
    ''' </summary>
    Private Sub LayersList_DrawItem(sender As Object, e As DrawItemEventArgs) Handles LayersList.DrawItem
        If onerrflag Then On Error Resume Next 'required
        Dim theLayerRow As Integer
        Dim myRect As New Rectangle(e.Bounds.X - 1, e.Bounds.Y - 1, e.Bounds.Width, e.Bounds.Height) 'glitch

        theLayerRow = GetLayerRowFromDisplayIndex(Drawings(DrawingIndex).LayerArray, e.Index)
        Dim aBmp As Bitmap = Draw.DrawLayerItem(Drawings(DrawingIndex).LayerArray, theLayerRow, Me.Font, New Rectangle(0, 0, myRect.Width, myRect.Height))
        Using aBmp
            e.Graphics.DrawImage(aBmp, myRect)
            e.Graphics.DrawRectangle(New Pen(New SolidBrush(Color.DarkGray), 1), myRect)
        End Using
    End Sub

    ''' <summary>
    ''' Same mapping as the layer list: display position to StyleArray row, saved with tool index 4.
    ''' </summary>
    Private Sub StylesList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles StylesList.SelectedIndexChanged
        If onerrflag Then On Error Resume Next 'required
        If CancelUpdate = False Then SaveObjectProperty(4, GetStyleRowFromDisplayIndex(Drawings(DrawingIndex).StyleArray, StylesList.SelectedIndex), "", LastEditRow)
    End Sub

    Private Sub StylesList_DrawItem(sender As Object, e As DrawItemEventArgs) Handles StylesList.DrawItem
        If onerrflag Then On Error Resume Next
        Dim myRect As New Rectangle(e.Bounds.X - 1, e.Bounds.Y - 1, e.Bounds.Width, e.Bounds.Height) 'glitch
        ' Hands drawing to Draw.DrawStylesList at the item's own bounds.
        Draw.DrawStylesList(DrawingIndex, Drawings(DrawingIndex).StyleArray, StylesList, e.Index, e.Font, e.Graphics, e.Bounds.X, e.Bounds.Y)
    End Sub

    ''' <summary>
    ''' SetLineCapNumber converts the list position into the stored cap value in x;
    ''' BeginEditProperty does the reverse with GetLineCapIndex while EndCapsCbcancel is raised, so
    ''' only a user pick reaches the save.
    ''' </summary>
    Private Sub EndCapsList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles EndCapsList.SelectedIndexChanged
        If onerrflag Then On Error Resume Next
        If EndCapsCbcancel Then Exit Sub
        Dim x As Integer
        SetLineCapNumber(EndCapsList.SelectedIndex, x)
        SaveObjectProperty(4, x, "", LastEditRow)
    End Sub

    Private Sub EndCapsCb_DrawItem(sender As Object, e As DrawItemEventArgs) Handles EndCapsList.DrawItem
        ' Chooses start or end cap drawing from the name of the row being edited, so LastEditRow
        ' must point at an existing row whenever the list repaints.
        If Rows(LastEditRow).Cells(0).Value.ToString = "Start Cap" Then
            DrawComboEndStyle(e, 0)
        Else
            DrawComboEndStyle(e, 1)
        End If
    End Sub

    ''' <summary>
    ''' Draws each family name in its own face at size 10; index -1 (no item) draws nothing.
    ''' </summary>
    Private Sub FontNamesList_DrawItem(sender As Object, e As DrawItemEventArgs) Handles FontNamesList.DrawItem
        If onerrflag Then On Error Resume Next
        If e.Index = -1 Then Exit Sub
        e.DrawBackground()
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        Dim aFont As New Font(CStr(FontNamesList.Items(e.Index)), 10)
        e.Graphics.DrawString(FontNamesList.Items(e.Index).ToString, aFont, Brushes.Black, 0, e.Bounds.Y)
    End Sub

    Private Sub FontNamesList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FontNamesList.SelectedIndexChanged
        If onerrflag Then On Error Resume Next  'for missing font
        If FontnamesCbcancel Then Exit Sub
        ' The font name goes in as strValue; SaveObjectProperty ignores the numeric 0 for the Font
        ' Name and Name rows.
        SaveObjectProperty(4, 0, FontNamesList.Items(FontNamesList.SelectedIndex).ToString, LastEditRow)
    End Sub

    ''' <summary>
    ''' Draws a fill-style sample into rect using the absolute value, so a negative stored style
    ''' looks like its positive one. 0 paints the background with "None", 1 solid black, 2 a path
    ''' gradient from a black centre to the background colour at the edge, 3 a fixed image resource,
    ''' 5 to 56 a black-on-white hatch. Style 4 and anything above 56 leave only the white fill.
    ''' </summary>
    Private Sub DrawFillSTyles(g As Graphics, thisFillStyle As Integer, rect As Rectangle)

        With g
            .FillRectangle(Brushes.White, rect)
            thisFillStyle = Math.Abs(thisFillStyle)
            Select Case thisFillStyle
                Case 0 'draw none = transparent
                    Using aBrush As New SolidBrush(Color.FromArgb(Talrarel.BackgroundColor))
                        .FillRectangle(aBrush, rect)
                        .DrawString("None", New Font("Arial", 11), Brushes.Black, rect.X + 2, rect.Y + 2)
                    End Using

                Case 1 'draw solid color
                    Using aBrush As New SolidBrush(Color.Black)
                        .FillRectangle(aBrush, rect)
                    End Using
                Case 2 'draw gradient color
                    Using aPath As New System.Drawing.Drawing2D.GraphicsPath
                        aPath.AddRectangle(rect)
                        Using aPGBrush As New System.Drawing.Drawing2D.PathGradientBrush(aPath)
                            aPGBrush.CenterColor = Color.Black
                            Dim theColors = New Color() {Color.FromArgb(Talrarel.BackgroundColor)}
                            aPGBrush.SurroundColors = theColors
                            .FillPath(aPGBrush, aPath)
                        End Using
                    End Using

                Case 3
                    .DrawImage(My.Resources.drawtool__113, rect.X + 4, rect.Y)
                Case Else
                    If thisFillStyle > 4 AndAlso thisFillStyle < 57 Then
                        ' HatchStyle is the style minus 4, so style 5 gives HatchStyle 1 and list
                        ' item 52 gives 48; the hatch is inset one pixel at top and bottom.
                        Dim aBrush As New System.Drawing.Drawing2D.HatchBrush(CType(thisFillStyle - 4, System.Drawing.Drawing2D.HatchStyle), Color.Black, Color.White)
                        .FillRectangle(aBrush, rect.X, rect.Y + 1, rect.Width, rect.Height - 2)
                        aBrush.Dispose()
                    End If
            End Select
        End With

    End Sub

    ''' <summary>
    ''' The item index is the fill style, so list position and stored style agree for 0 to 52.
    ''' </summary>
    Private Sub FillStyleList_DrawItem(sender As Object, e As DrawItemEventArgs) Handles FillStyleList.DrawItem
        If onerrflag Then On Error Resume Next 'images go outside of range reading settings.ini
        DrawFillSTyles(e.Graphics, e.Index, e.Bounds)
    End Sub

    ''' <summary>
    ''' Shows the rows for the chosen style, then saves the list index with tool index 4. Choosing 3
    ''' (image) runs the file and scale dialogs; if they are cancelled the list is set back to 0,
    ''' which raises this handler again and saves style 0. Any other choice drops the object's
    ''' bitmap.
    ''' </summary>
    Private Sub FillStyleList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles FillStyleList.SelectedIndexChanged
        If onerrflag Then On Error Resume Next
        If CancelUpdate Then Exit Sub
        Dim isCanceled As Integer
        SetFigureOptions(FillStyleList.SelectedIndex)
        If FillStyleList.SelectedIndex = 3 Then 'image selected
            Dim IsCanceled1 As Boolean
            IsCanceled1 = SetPictureFileNameScale()


            If IsCanceled1 Then
                FillStyleList.SelectedIndex = 0
                Exit Sub
            End If
        Else
            Drawings(DrawingIndex).ObjectArray(ObjectNumber).bmp = Nothing
        End If

        Select Case Drawings(DrawingIndex).ObjectArray(ObjectNumber).FillStyle
            Case -1, 0
                isCanceled = -1

            Case Else
                isCanceled = 1
        End Select
        ' A colour of 0 becomes opaque black when the stored fill style is non-zero, so a visible
        ' fill does not start out with colour 0.
        If Drawings(DrawingIndex).ObjectArray(ObjectNumber).color = 0 And Not Drawings(DrawingIndex).ObjectArray(ObjectNumber).FillStyle = 0 Then Drawings(DrawingIndex).ObjectArray(ObjectNumber).color = Color.Black.ToArgb

        SaveObjectProperty(4, FillStyleList.SelectedIndex, "", LastEditRow)
    End Sub

    ''' <summary>
    ''' The row name at LastEditRow picks the action. Fill Color saves Draw.GetColor's result only
    ''' when it is below 1; Color Transparent opens ColorPicker and refreshes when ColorPickerStatus
    ''' is set, otherwise just hides the overlays; Image runs InsertPictureDialog, reloads
    ''' EditObject from the drawing array and refreshes.
    ''' </summary>
    Private Sub ElipsBtn_Click(sender As Object, e As EventArgs) Handles ElipsBtn.Click
        Dim isCanceled As Integer
        Dim ElipsBtnPurpose As String

        ElipsBtnPurpose = Rows(LastEditRow).Cells(0).Value.ToString
        Select Case ElipsBtnPurpose
            Case "Fill Color"
                isCanceled = Draw.GetColor(EditObject.Color)
                If isCanceled < 1 Then SaveObjectProperty(4, isCanceled, "", LastEditRow)

            Case "Color Transparent"
                ColorPicker.ShowDialog()
                If ColorPickerStatus Then
                    ResetDGV()
                Else
                    HideControls()
                End If

            Case "Image" 'figures

                InsertPictureDialog(ObjectNumber, 1)
                EditObject = StrucToClass(DrawingIndex, ObjectNumber)
                ResetDGV()
        End Select
    End Sub

    ''' <summary>
    ''' Maps the click, with y reduced by 6, to a symbol toolbar cell, turns that into a symbol
    ''' number and stores it in FillStyle. Coordinates x3, y3, z3, z4 and FontName are copied from a
    ''' template object built for that symbol.
    ''' </summary>
    Private Sub PictureBox2_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox2.MouseDown
        Dim Col, Row As Integer
        Dim NewObject As ObjectType
        Dim symbolnumber As Integer

        GetSymbolsToolBarColRow(e.Y - 6, e.X, Col, Row, True)
        symbolnumber = MakeSymbolNumber(Row, Col, True)
        Drawings(DrawingIndex).ObjectArray(ObjectNumber).FillStyle = CShort(symbolnumber)
        NewObject = MakeObjectFromSymbolNumber(symbolnumber)

        Drawings(DrawingIndex).ObjectArray(ObjectNumber).x3 = NewObject.x3
        Drawings(DrawingIndex).ObjectArray(ObjectNumber).y3 = NewObject.y3
        Drawings(DrawingIndex).ObjectArray(ObjectNumber).z3 = NewObject.z3
        Drawings(DrawingIndex).ObjectArray(ObjectNumber).z4 = NewObject.z4
        Drawings(DrawingIndex).ObjectArray(ObjectNumber).FontName = NewObject.FontName


        ' For kc 4 the Fill Style case of SaveObjectProperty keeps the FillStyle already written
        ' above, so the 0 passed here has no effect; focus then returns to the grid.
        SaveObjectProperty(4, 0, "", LastEditRow)
        Me.Focus()

    End Sub

    ''' <summary>
    ''' The picker closes as soon as the pointer leaves it.
    ''' </summary>
    Private Sub PictureBox2_MouseLeave(sender As Object, e As EventArgs) Handles PictureBox2.MouseLeave
        PictureBox2.Visible = False
    End Sub

    Private Sub PictureBox2_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles PictureBox2.Paint
        ' The toolbar is drawn for the edited object's layer at the picker's current client size.
        DrawSymbolsToolBar(e.Graphics, PictureBox2.ClientSize.Width, PictureBox2.ClientSize.Height, Drawings(DrawingIndex).ObjectArray(ObjectNumber).layer, True)
    End Sub

    ''' <summary>
    ''' Hides every overlay editor; BeginEditProperty calls it before showing a new one and the save
    ''' paths call it afterwards, so editors from an earlier row do not stay on screen.
    ''' </summary>
    Public Sub HideControls()
        If LayersList.Visible = True Then LayersList.Visible = False
        If StylesList.Visible = True Then StylesList.Visible = False
        If EndCapsList.Visible = True Then EndCapsList.Visible = False
        If FontNamesList.Visible = True Then FontNamesList.Visible = False
        If FillStyleList.Visible = True Then FillStyleList.Visible = False
        If PictureBox2.Visible = True Then PictureBox2.Visible = False
        If ElipsBtn.Visible = True Then ElipsBtn.Visible = False
        If TextFtIn1.Visible = True Then TextFtIn1.Visible = False
        If ValuesList.Visible = True Then ValuesList.Visible = False
    End Sub

    ''' <summary>
    ''' Empties the grid and resets indexes with CancelUpdate raised, so removing rows does not run
    ''' selection or value-change edits. DrawingIndex 0 also switches off the custom cell painting
    ''' until the next InitializeObjectDgv.
    ''' </summary>
    Public Sub ClearDGV()
        CancelUpdate = True 'do not process Events

        If RowCount > 0 Then 'otherwise error on the next line
            'need this for error, if removed datagridview clears but this flag and object are important
            Rows.Clear()
        End If

        ObjectNumber = 0
        DrawingIndex = 0
        LastEditRow = 0
        EditObject = Nothing
        HideControls()
        CancelUpdate = False
    End Sub

    ''' <summary>
    ''' Returns "On" for True and "Off" otherwise.
    ''' </summary>
    Private Function GetBoolOffOnString(theValue As Boolean) As String
        GetBoolOffOnString = "Off"
        If theValue = True Then GetBoolOffOnString = "On"
    End Function

    ''' <summary>
    ''' Fills ValuesList for thisStyle: 1 Off/On, 2 Off/Locked, 3 Off/Locked/Turnout, 4
    ''' Linear/Surround; any other style leaves it empty. The list is made one item taller than its
    ''' entries, so Off/On is 3 × 20 = 60 pixels.
    ''' </summary>
    Private Sub SetupValuesList(thisStyle As Integer, l As Integer, w As Integer, thisvalue As Integer, thisName As String)
        ValuesList.Items.Clear()
        ValuesList.ItemHeight = 20

        Select Case thisStyle
            Case 1
                ValuesList.Items.Add("Off")
                ValuesList.Items.Add("On")
                ValuesList.Height = 3 * ValuesList.ItemHeight

            Case 2
                ValuesList.Items.Add("Off")
                ValuesList.Items.Add("Locked")
                ValuesList.Height = 4 * ValuesList.ItemHeight

            Case 3
                ValuesList.Items.Add("Off")
                ValuesList.Items.Add("Locked")
                ValuesList.Items.Add("Turnout")
                ValuesList.Height = 5 * ValuesList.ItemHeight
            Case 4
                ValuesList.Items.Add("Linear")
                ValuesList.Items.Add("Surround")
                ValuesList.Height = 4 * ValuesList.ItemHeight

            Case Else
        End Select

        ' The Top uses the visible position of the named row, not its index, because hidden rows
        ' take no space; the third visible row with no scrolling gives 2 × 20 = 40.
        Dim CurrentRowIndex As Integer = GetRowIndex(thisName) 'which came first, positions list box over selected row



        ValuesList.Top = CurrentRowIndex * DGVRowHeight - VerticalScrollingOffset


        ' The list covers the right half of the grid: with w = 300 and l = 2 it is 150 wide at x
        ' 152.
        ValuesList.Width = w / 2
        ValuesList.Left = l + ValuesList.Width
        ' Initial selection is set with CancelUpdate raised so showing the list saves nothing;
        ' thisvalue must be -1 or a valid index.
        CancelUpdate = True
        ValuesList.SelectedIndex = thisvalue
        CancelUpdate = False
        ValuesList.Visible = True
        ValuesList.BringToFront()

    End Sub

    ''' <summary>
    ''' Opens the editor for the row's property name; row 0 is never edited. Layer, Style, Font
    ''' Name, End/Start Cap and kc 6 Fill Style show lists at the top of the grid; small choices use
    ''' SetupValuesList; Image, Fill Color and Color Transparent show ElipsBtn beside the row;
    ''' numeric rows arm TextFtIn1 with a Style and ToolIndex that SaveObjectProperty later uses to
    ''' clamp and convert the typed value.
    ''' </summary>
    Private Sub BeginEditProperty(theRowIndex As Integer, theColIndex As Integer)
        Dim Box1 As BoxType
        Dim offset As Integer = 1
        Dim H1, W1, L1, R1, thisvalue, thisValue1 As Integer
        Dim StartDrag As Boolean = False

        Dim aObject As ObjectType
        Dim aRowIndex As Integer
        Dim aFont As Drawing.Text.InstalledFontCollection
        Dim aFont1 As FontFamily
        Dim theCell As Rectangle
        Dim idx As Integer
        Dim ImageStyle As Integer
        Dim temp As Single
        Dim FontCount, FontIndex As Integer

        HideControls()
        If theRowIndex > 0 Then
            ' Box1 holds the object's current extent so the drag preparation below can redraw that
            ' area.
            GetObjectBox(0, DrawingIndex, Box1, ObjectNumber)
            aObject = Drawings(DrawingIndex).ObjectArray(ObjectNumber)
            ' R1 is the row's visible position times 20 minus the scroll offset: visible row 5
            ' with no scrolling gives 100.
            aRowIndex = GetRowIndex(Rows(theRowIndex).Cells(0).Value.ToString)
            W1 = Me.ClientSize.Width - 18
            L1 = 2
            R1 = aRowIndex * DGVRowHeight - VerticalScrollingOffset
            H1 = Me.ClientSize.Height - 4
            ' Keeps full-height lists at least 10 pixels tall when the control is very short.
            If H1 < 10 Then H1 = 10
            Select Case Rows(theRowIndex).Cells(0).Value.ToString
                Case "Layer"  'Layer
                    LayersList.Width = W1
                    LayersList.Top = 2
                    LayersList.Left = L1
                    LayersList.Height = H1
                    LayersList.Visible = True
                    LayersList.BringToFront()
                    LayersList.Focus()

                Case "Style"
                    StylesList.Width = W1
                    StylesList.Top = 2
                    StylesList.Left = L1
                    StylesList.Height = H1
                    StylesList.Visible = True
                    StylesList.BringToFront()
                    StylesList.Focus()
                Case "Locked"
                    ' kc 6 objects get a third choice, Turnout (value 2), which SaveObjectProperty
                    ' checks against the object's members; others get Off and Locked. The stored
                    ' Locked value is used as the list index.
                    Select Case aObject.kc
                        Case 6 'Figure
                            SetupValuesList(3, L1, W1, aObject.Locked, “Locked”)
                        Case Else
                            SetupValuesList(2, L1, W1, aObject.Locked, “Locked”)
                    End Select

                Case "Start Cap"
                    EndCapsList.Top = 2
                    EndCapsList.Left = L1
                    EndCapsList.Width = W1
                    ' GetLineCapIndex converts the stored cap into the list position idx; the
                    ' cancel flag keeps this selection from being saved.
                    GetLineCapIndex(Drawings(DrawingIndex).ObjectArray(ObjectNumber).LineStartCap, idx)
                    EndCapsCbcancel = True
                    EndCapsList.SelectedIndex = idx
                    EndCapsCbcancel = False
                    EndCapsList.Visible = True
                    EndCapsList.Focus()


                Case "End Cap"
                    EndCapsList.Top = 2
                    EndCapsList.Left = L1
                    EndCapsList.Width = W1
                    GetLineCapIndex(Drawings(DrawingIndex).ObjectArray(ObjectNumber).LineEndCap, idx)
                    EndCapsCbcancel = True
                    EndCapsList.SelectedIndex = idx
                    EndCapsCbcancel = False
                    EndCapsList.Visible = True
                    EndCapsList.Focus()

                ' Angle rows use ToolIndex 3, for which SaveObjectProperty does no clamping or
                ' unit conversion; they do not start the drag preparation.
                Case "Betapc", "Betapt", "Rotation", "Delta", "Azimuth", "Image Rotation", "Gradient Angle"
                    If theColIndex = 1 Then 'edittoolbox
                        TextFtIn1.Style = 2
                        TextFtIn1.ToolIndex = 3
                        TextFtIn1.ToolButton = theRowIndex
                    End If
                ' Terrain counts as On when FontSize is above 0, since FontSize holds the terrain
                ' grid index for these objects.
                Case "Terrain"
                    thisvalue = 0
                    If CInt(aObject.FontSize) > 0 Then thisvalue = 1
                    SetupValuesList(1, L1, W1, thisvalue, "Terrain") 'On Off

                ' ToolIndex 1 makes SaveObjectProperty keep the value between 0.0000001 and
                ' 9999999 and convert it from drawing units, so sizes cannot reach zero or go
                ' negative.
                Case "Radius", "Font Size"
                    If theColIndex = 1 Then
                        TextFtIn1.Style = 1
                        TextFtIn1.ToolIndex = 1
                        TextFtIn1.ToolButton = theRowIndex
                        StartDrag = True
                    End If

                Case "Text"
                Case "Font Bold"
                    thisValue1 = 0
                    If aObject.FontBold Then thisValue1 = 1
                    SetupValuesList(1, L1, W1, thisValue1, "Font Bold") 'Off On

                Case "Font Italic"
                    thisValue1 = 0
                    If aObject.FontItalic Then thisValue1 = 1
                    SetupValuesList(1, L1, W1, thisValue1, "Font Italic") 'Off On

                Case "Font Name"
                    aFont = New InstalledFontCollection
                    FontNamesList.Items.Clear()
                    For Each aFont1 In aFont.Families
                        ' Families lacking any of regular, bold or italic are left out. FontIndex
                        ' counts listed families only, so it matches list positions, and it stays
                        ' 0 when no listed name matches.
                        If aFont1.IsStyleAvailable(FontStyle.Regular) And aFont1.IsStyleAvailable(FontStyle.Bold) And aFont1.IsStyleAvailable(FontStyle.Italic) Then
                            FontNamesList.Items.Add(aFont1.Name)
                            If Drawings(DrawingIndex).ObjectArray(DragObjectRow).FontName = aFont1.Name Then FontIndex = FontCount
                            FontCount += 1
                        End If
                    Next
                    ' The preselection is made with FontnamesCbcancel raised so opening the list
                    ' does not save a font.
                    FontnamesCbcancel = True
                    FontNamesList.SelectedIndex = FontIndex
                    FontnamesCbcancel = False
                    ' Items are 1.5 times the list font height to fit names drawn at size 10 in
                    ' their own face.
                    FontNamesList.ItemHeight = CInt(1.5 * FontNamesList.Font.Height)
                    FontNamesList.Width = W1
                    FontNamesList.Top = 2
                    FontNamesList.Left = L1
                    FontNamesList.Height = Me.ClientSize.Height - 4
                    FontNamesList.Visible = True
                    FontNamesList.BringToFront()
                Case "Fill Style"
                    Select Case aObject.kc
                        ' Picker width is 2 + SymbolsToolBarRows × radius × 2 and height 8 +
                        ' SymbolsToolBarcols × radius × 2; with 4 rows and radius 10 the width is
                        ' 82.
                        Case 4 'pictureFigures
                            PictureBox2.Top = 0
                            PictureBox2.Width = 2 + TalraRel.SymbolsToolBarRows * TalraRel.SymbolsToolBarRadius * 2
                            PictureBox2.Height = 8 + TalraRel.SymbolsToolBarcols * (TalraRel.SymbolsToolBarRadius * 2 + 0)
                            PictureBox2.Visible = True
                            PictureBox2.BringToFront()
                            PictureBox2.Invalidate()

                        Case 5
                        Case 6
                            FillStyleList.Top = 2
                            FillStyleList.Left = L1
                            FillStyleList.Width = W1
                            FillStyleList.ItemHeight = 22
                            FillStyleList.Height = Me.ClientSize.Height - 4
                            CancelUpdate = True
                            ' The absolute stored style is the list index; selecting it under
                            ' CancelUpdate keeps the list from saving it back.
                            FillStyleList.SelectedIndex = CInt(Math.Abs(Drawings(DrawingIndex).ObjectArray(ObjectNumber).FillStyle))
                            CancelUpdate = False
                            FillStyleList.Visible = True
                            FillStyleList.BringToFront()
                            FillStyleList.Focus()
                    End Select

                Case "Image"
                    ' ElipsBtn sits just right of the name column, one pixel in, at the row's
                    ' visible Top R1.
                    ElipsBtn.Visible = True
                    ElipsBtn.Left = offset + Columns(0).Width
                    ElipsBtn.Top = offset + R1
                    ElipsBtn.Visible = True
                    ElipsBtn.BringToFront()
                Case "Fill Color"
                    ElipsBtn.Visible = True
                    ElipsBtn.Left = offset + Columns(0).Width
                    ElipsBtn.Top = offset + R1
                    ElipsBtn.Visible = True
                    ElipsBtn.BringToFront()
                Case "Gradient Type" 'Surround, Horizontal etc
                    ' LineStartCap doubles as the gradient type: 0 Linear, 1 Surround.
                    SetupValuesList(4, L1, W1, aObject.LineStartCap, "Gradient Type")
                Case "Image Scale Width"
                    If theColIndex = 1 Then
                        TextFtIn1.Style = 1
                        TextFtIn1.ToolIndex = 1
                        TextFtIn1.ToolButton = theRowIndex
                        StartDrag = True
                    End If

                ' Tile Image reads the FontBold flag, the field SaveObjectProperty toggles for
                ' this row.
                Case "Tile Image"
                        thisvalue = 0
                        If aObject.FontBold = True Then thisvalue = 1
                        SetupValuesList(1, L1, W1, thisvalue, "Tile Image") 'On Off
                    Case "Color Transparent"
                        ElipsBtn.Visible = True
                        ElipsBtn.Left = offset + Columns(0).Width
                        ElipsBtn.Top = offset + R1
                        ElipsBtn.Visible = True
                        ElipsBtn.BringToFront()
                    ' ToolIndex 4 passes the typed value unchanged, so percentages are neither
                    ' clamped nor converted to drawing units here.
                    Case "Grade %"
                        If theColIndex = 1 Then
                            TextFtIn1.Style = 5
                            TextFtIn1.ToolIndex = 4
                            TextFtIn1.ToolButton = theRowIndex
                            StartDrag = True
                        End If
                Case "Fill Opacity %"
                        If theColIndex = 1 Then
                            TextFtIn1.Style = 5
                            TextFtIn1.ToolIndex = 4
                            TextFtIn1.ToolButton = theRowIndex
                            StartDrag = True
                        End If

                ' Other numeric rows use ToolIndex 2: values whose magnitude exceeds 9999999 are
                ' replaced and the rest converted from drawing units.
                Case Else
                    If theColIndex = 1 Then
                        TextFtIn1.Style = 1
                        TextFtIn1.ToolIndex = 2
                        TextFtIn1.ToolButton = theRowIndex
                        StartDrag = True
                    End If
            End Select

            ' For rows that start a drag, the old box and the object window are redrawn and one
            ' CommandDrag call runs with dragflag 7; dragflag goes back to 0 before the full
            ' refresh.
            If StartDrag Then

                DrawWindowMultiple(Box1, True, True)
                DrawObjectWindowMultiple(DrawingIndex, ObjectNumber)
                dragflag = 7 'dragging prepare
                CommandDrag(False, 0, False, 0, 0)
                dragflag = 0

                TotalRefresh()
                FormMain.PictureBox3.Refresh()
            End If

            ' Main form key preview stays off while the property is being edited;
            ' SaveObjectProperty turns it back on.
            FormMain.KeyPreview = False
        End If

    End Sub

    ''' <summary>
    ''' For style 3 runs the picture file and scale dialogs and returns 0; otherwise returns
    ''' Draw.GetColor's result for theColor.
    ''' </summary>
    Private Function GetFillColor(theColor As Integer, thisFillStyle As Integer) As Integer
        ':"None", "Solid Fill", "Linear Gradient", "Image", "Hatched 1", "Hatched 2", "Hatched 3", "Hatched 4", "Hatched 5", "Hatched 6","Hatched 7",
        Dim isCanceled As Integer
        Dim IsCanceled1 As Boolean
        If thisFillStyle = 3 Then 'image selected
            IsCanceled1 = SetPictureFileNameScale()
            If Not IsCanceled1 Then
            End If
        Else
            isCanceled = Draw.GetColor(theColor)
            If isCanceled < 1 Then
            End If
        End If
        Return isCanceled
    End Function

    ''' <summary>
    ''' Writes the value text of every visible row from theObject; hidden rows keep whatever text
    ''' they had. Geometry strings (lengths, grade, delta or azimuth, tangent, spiral radius) come
    ''' once from GetObjectGeometry. Plain numeric rows use the matching GetValues entry, parsed in
    ''' the current culture and converted to drawing units. Returns at once when theObject is
    ''' Nothing.
    ''' </summary>
    Public Sub FillDgv(theObject As CRObject, thisDrawingIndex As Integer, thisObjectNumber As Integer)
        Dim i, idx, idx1 As Integer
        Dim thisValue As Single = 0.0
        Dim TerrainSpacing As Single
        Dim s As String = ""
        Dim s1, LengthXYZ, LengthXY, Grade, PCstation, DS, Tan As String
        LengthXYZ = "" : LengthXY = "" : Grade = "" : DS = "" : Tan = "" : PCstation = ""
        Dim zpc As Single = 0.0
        Dim ok As Boolean
        Dim lst As New List(Of String)
        If theObject Is Nothing Then Exit Sub

        GetObjectGeometry(theObject, LengthXY, LengthXYZ, Grade, DS, Tan, PCstation)
        lst = theObject.GetValues()
        idx = 0
        thisValue = 0
        zpc = 0.0
        Me.SuspendLayout()
        For i = 0 To Rows.Count - 1
            If Rows(i).Cells(1).Visible Then
                With Me

                    ' Rows 0 to 41 line up one to one with the GetValues entries; rows from 42 on
                    ' are the derived rows appended by InitializeObjectDgv and get their text from
                    ' the named cases below.
                    If i < 42 Then
                        If String.IsNullOrEmpty(lst(i)) Then
                            zpc = 0
                        Else
                            ok = Single.TryParse(lst(i), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, zpc)
                            ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, zpc, thisValue)
                        End If
                    End If

                    Select Case Rows(i).Cells(0).Value.ToString

                        Case "Line", "Circle", "Spiral", "Symbol", "Figure", "Dimension", "Picture", "Text Symbol"
                            ' Row 0 heading: object number 0 shows "Temporary Object", 1
                            ' "Temporary Figure", anything else the number itself; CellFormatting
                            ' looks for "Temporary Object" to skip tooltips.
                            Select Case thisObjectNumber
                                Case 0
                                    s = "Temporary Object"
                                Case 1
                                    s = "Temporary Figure"
                                Case Else
                                    s = CStr(thisObjectNumber)
                            End Select
                        Case "Layer"
                            s = Drawings(thisDrawingIndex).LayerArray(theObject.Layer).layername
                        Case "Style"
                            s = Drawings(thisDrawingIndex).StyleArray(theObject.Style).StyleName
                        Case "Locked"
                            s = GetLockedStr(theObject.Locked)
                        Case "Start Cap"
                            s = CStr(theObject.LineStartCap)
                        Case "End Cap"
                            s = CStr(theObject.LineEndCap)

                        Case "Betapc"
                            ' 57.29577952 is degrees per radian, so a BetaPC of 1.5708 is shown as
                            ' about 90.
                            s = StrgNum6(57.29577952 * theObject.BetaPC)
                        Case "Betapt"
                            s = StrgNum6(57.29577952 * theObject.BetaPT)
                        Case "Terrain"
                            ' Row 23 (Spacing Terrain for ObjectType 6) is shown only while the
                            ' terrain is on.
                            If theObject.FontSize > 0 Then
                                s = "On"
                                Rows(23).Visible = True
                            Else
                                s = "Off"
                                Rows(23).Visible = False
                            End If
                        Case "Spacing Terrain"
                            ' FontSize is used as the index into Grids; that grid's spacing is
                            ' converted to drawing units for display.
                            idx1 = CInt(theObject.FontSize)
                            TerrainSpacing = Drawings(DrawingIndex).Grids(idx1).GridSize
                            ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TerrainSpacing, TerrainSpacing)
                            s = StrgNum6(TerrainSpacing)
                        Case "Text"
                            s = theObject.Text
                        Case "Font Name", "Name"
                            s = theObject.FontName
                        Case "Font Bold", "Tile Image"
                            s = GetBoolOffOnString(theObject.FontBold)
                        Case "Font Italic"
                            s = GetBoolOffOnString(theObject.FontItalic)
                        Case "Scale Width"
                            s = StrgNum6(theObject.Radius)

                        Case "Length (xyz)"
                            s = LengthXYZ
                        Case "Length (xy)"
                            s = LengthXY
                        Case "Grade %"
                            s = Grade
                        ' Azimuth and Delta rows show the DS text produced by GetObjectGeometry.
                        Case "Azimuth", "Delta"
                            s = DS
                        Case "Tangent"
                            s = Tan
                        Case "SC Radius"
                            s = PCstation
                        Case "Image"
                            s = "Set..."
                        Case "Fill Style"
                            ' For ObjectType 6 the Fill Style row shows LineStartCap; other types
                            ' show the absolute FillStyle.
                            Select Case theObject.ObjectType
                                Case 6
                                    s = theObject.LineStartCap.ToString
                                Case Else
                                    s = Math.Abs(theObject.FillStyle).ToString
                            End Select
                        Case "Color Transparent"
                            s = theObject.LineEndCap.ToString
                        Case "Fill Color"
                            s = theObject.Color.ToString
                        Case "Gradient Type"
                            Select Case theObject.LineStartCap
                                Case 1
                                    s = "Surround"
                                Case Else
                                    s = "Linear"
                            End Select

                        Case "Rotation", "Azimuth", "Gradient Angle", "Image Rotation"
                            s = StrgNum6(theObject.Rotation)
                        Case "Image Scale Width"
                            Select Case theObject.ObjectType
                                ' For ObjectType 8 the width is x2 − x1 converted to drawing
                                ' units; other types use Radius.
                                Case 8 'figure, different radius or = x2-x2
                                    ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, theObject.x2 - theObject.x1, thisValue)
                                    s = StrgNum6(thisValue)
                                Case Else
                                    ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, theObject.Radius, thisValue)
                                    s = StrgNum6(thisValue)
                            End Select

                        Case "Tile Image"
                            s = theObject.FontBold.ToString

                        Case "Station"
                            Select Case theObject.ObjectType
                                Case 6
                                    ' For ObjectType 6 any station below 0.000001, negatives
                                    ' included, is shown as 0.
                                    If thisValue < 0.000001 Then thisValue = 0
                                    s = StrgNum6(thisValue)
                                Case Else
                                    s = StrgNum6(thisValue)
                            End Select
                        Case "Fill Opacity %"
                            ' An opacity of 0 is treated as 100 and written into theObject, so the
                            ' grid never shows 0%.
                            If theObject.Reserved6 = 0 Then theObject.Reserved6 = 100
                            s = theObject.Reserved6.ToString
                        Case Else
                            s = StrgNum6(thisValue)
                    End Select

                    ' Raised only for the write so CellValueChanged does not treat the new text as
                    ' a user edit.
                    CancelUpdate = True
                    Rows(i).Cells(1).Value = s
                    CancelUpdate = False
                End With
            End If
        Next
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for one object: stores the object and indexes, refills the overlay lists,
    ''' rebuilds all rows, then fills values and raises DGVupdated. Rows follow GetProperties in
    ''' order, the first six have read-only values, and ObjectType-specific rows are appended after
    ''' them, addressed from index 42 on; CellPainting, SetFigureOptions, CellValueChanged and
    ''' MouseDown rely on these fixed positions. SaveObjectProperty calls it again after changes
    ''' that can alter which rows apply.
    ''' </summary>
    Public Sub InitializeObjectDgv(theObject As CRObject, thisDrawingIndex As Integer, thisObjectNumber As Integer)
        EditObject = theObject
        DrawingIndex = thisDrawingIndex
        ObjectNumber = thisObjectNumber
        Dim s As String

        'Fill Style List
        FillStyleList.Items.Clear()
        Dim idx As Integer
        ' 53 entries, 0 to 52, each drawn as a fill-style sample.
        For idx = 0 To 52
            FillStyleList.Items.Add(idx)
        Next

        'EndCaps Comboboxes
        EndCapsList.Items.Clear()
        ' The order here is the list position that SetLineCapNumber and GetLineCapIndex convert to
        ' and from stored cap values.
        EndCapsList.Items.Add("Arrow End")
        EndCapsList.Items.Add("Diamond Anchor")
        EndCapsList.Items.Add("Flat End")
        EndCapsList.Items.Add("Round End")
        EndCapsList.Items.Add("Round Anchor")
        EndCapsList.Items.Add("Square Anchor")
        EndCapsList.Items.Add("Triangle End")
        EndCapsList.Visible = False
        EndCapsList.ItemHeight = 22
        ' Eight item heights for seven entries leaves one spare row of space.
        EndCapsList.Height = 8 * EndCapsList.ItemHeight

        'Layers Combobox
        LayersList.ItemHeight = 20
        LayersList.Visible = False
        LayersList.Items.Clear()

        Dim ctr, row As Integer
        ' Layers are listed in display order; the selection handler maps positions back with the
        ' same helper.
        For ctr = 0 To UBound(Drawings(DrawingIndex).LayerArray)
            row = GetLayerRowFromDisplayIndex(Drawings(DrawingIndex).LayerArray, ctr)
            LayersList.Items.Add(Drawings(DrawingIndex).LayerArray(row).layername)
        Next
        LayersList.Height = 250

        'stack so can add Layer Name etc to dga
        StylesList.Width = Me.Width
        ' Row height 20 leaves room for the style swatch drawn in each item.
        StylesList.ItemHeight = 20 'has to be bigger for image
        StylesList.Height = 250 'show 10 rows to start
        StylesList.Top = Me.Top
        StylesList.Left = Me.Left
        StylesList.Visible = False

        StylesList.Items.Clear()
        For ctr = 0 To UBound(Drawings(DrawingIndex).StyleArray)
            row = GetStyleRowFromDisplayIndex(Drawings(DrawingIndex).StyleArray, ctr)
            StylesList.Items.Add(Drawings(DrawingIndex).StyleArray(row).StyleName)
        Next

        With Me
            .SuspendLayout()
            ' Scroll bars stay off while rows are rebuilt and are switched back on at the end.
            .ScrollBars = ScrollBars.None 'scroll bars are slow
            .AllowUserToAddRows = False
            .AllowUserToResizeRows = False 'height
            .AllowUserToResizeColumns = True
            .AllowUserToDeleteRows = False
            .AllowUserToOrderColumns = False
            .EditMode = DataGridViewEditMode.EditOnEnter
            ' Stays raised while rows are rebuilt so each Rows.Add and label change runs no edits.
            CancelUpdate = True
            .Rows.Clear()
            .RowHeadersVisible = False 'include the left pointer
            .ColumnHeadersVisible = False 'those property titles at top
            .ColumnCount = 2
            .ReadOnly = False 'fix combos
            .Columns(0).ReadOnly = True
            .Columns(0).MinimumWidth = 80
            .Columns(1).MinimumWidth = 80

            Dim LeftColumnWidth4 As Integer = CInt(Math.Floor(Me.ClientRectangle.Width / 2))
            .RowTemplate.DefaultCellStyle.Font = New Font(Me.Font.Name, 8)
            .RowTemplate.Height = DGVRowHeight
            .RowTemplate.DefaultCellStyle.ForeColor = Color.Black
            .ShowCellToolTips = True
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            LastEditRow = 0


            Dim lst2 As New List(Of String)
            Dim lst As New List(Of String)

            lst2 = theObject.GetValues()
            lst = theObject.GetProperties()

            s = ""

            Dim i As Integer
            For i = 0 To lst.Count - 1
                Select Case i
                    ' Values in rows 0 to 5 are read-only; layer, style and caps there are changed
                    ' through overlay lists, not typing.
                    Case < 6
                        .Rows.Add(lst(i), s)
                        .Rows(i).Cells(1).ReadOnly = True

                    Case Else
                        .Rows.Add(lst(i), s)
                End Select
            Next

            ' Derived rows: ObjectType 1 and 2 get three, 3 and 7 get two; they are filled from
            ' GetObjectGeometry, not from GetValues.
            Select Case theObject.ObjectType
                Case 1, 2
                    .Rows.Add("Length (xyz)", s)
                    .Rows.Add("Length (xy)", s)
                    .Rows.Add("Grade %", s)
                Case 3
                    .Rows.Add("Length (xy)", s)
                    .Rows.Add("Grade %", s)
                Case 7
                    .Rows.Add("Length (xyz)", s)
                    .Rows.Add("Length (xy)", s)
            End Select

            Select Case theObject.ObjectType
                Case 1 'Line
                    ' Azimuth is appended after the three derived rows, so for ObjectType 1 it is
                    ' row 45.
                    For i = 12 To 41
                        .Rows(i).Visible = False 'hides the rotation row
                    Next
                    .Rows.Add("Azimuth", s)

                Case 2 'Circle
                    ' Rows 12 and 13 are relabelled Rx and Ry, which SaveObjectProperty handles
                    ' like x3 and y3.
                    .Rows(12).Cells(0).Value = "Rx"
                    .Rows(13).Cells(0).Value = "Ry"
                    .Rows(14).Visible = False 'Radius Rx3
                    .Rows(15).Visible = False 'Rotation
                    .Rows(16).Visible = False 'Locked
                    .Rows(17).Visible = False 'Color Position
                    .Rows(19).Cells(1).Value = "Beta PC"
                    .Rows(20).Cells(1).Value = "Beta PT"
                    For i = 21 To 41
                        .Rows(i).Visible = False
                    Next
                    .Rows.Add("Delta", s)
                    .Rows.Add("Tangent", s)

                Case 3 'Spiral
                    For i = 12 To 41
                        .Rows(i).Visible = False 'hides the rotation row
                    Next
                    .Rows(12).Visible = False
                    .Rows.Add("Delta", s)
                    .Rows.Add("SC Radius", s)

                ' Rows 2 to 5 and 9 to 41 are hidden, then 18, 21 and 27 are shown again.
                Case 4 'Symbol
                    .Rows(2).Visible = False
                    .Rows(3).Visible = False 'style
                    .Rows(4).Visible = False 'LineStartCap
                    .Rows(5).Visible = False 'LineEndcap
                    For i = 9 To 41
                        .Rows(i).Visible = False
                    Next
                    .Rows(18).Visible = True

                    .Rows(21).Visible = True
                    .Rows(27).Visible = True

                Case 5
                    .Rows(2).Visible = False
                    .Rows(4).Visible = False
                    .Rows(5).Visible = False
                    For i = 9 To 20
                        .Rows(i).Visible = False
                    Next
                    For i = 27 To 41
                        .Rows(i).Visible = False
                    Next
                    .Rows(24).Cells(1).ReadOnly = True
                    .Rows(25).Cells(1).ReadOnly = True
                    .Rows(26).Cells(1).ReadOnly = True


                ' Rows 1 to 41 are hidden and a few are shown and relabelled; rows 42 to 49 are
                ' appended in the order SetFigureOptions and CellPainting expect: 42 Fill Style,
                ' 43 Gradient Type, 44 Gradient Angle, 45 Image Scale Width, 46 Image Rotation, 47
                ' Tile Image, 48 Color Transparent, 49 Fill Opacity %.
                Case 6
                    For i = 1 To 41
                        .Rows(i).Visible = False
                    Next
                    .Rows(3).Visible = True 'style
                    .Rows(6).Visible = True
                    .Rows(6).Cells(0).Value = "Station"

                    .Rows(19).Visible = True ' On/Off
                    .Rows(19).Cells(0).Value = "Terrain"
                    .Rows(19).Cells(1).ReadOnly = True

                    .Rows(23).Cells(0).Value = "Spacing Terrain"
                    .Rows(26).Visible = True ' text
                    .Rows(26).Cells(0).Value = "Name"

                    .Rows(36).Cells(0).Value = "Fill Color"
                    .Rows(36).Cells(1).ReadOnly = True ' "Fill Color"

                    .Rows.Add("Fill Style", s)
                    .Rows(42).Cells(1).ReadOnly = True ' "Fill Style"

                    .Rows.Add("Gradient Type", s) 'Linear, Surround
                    .Rows(43).Cells(1).ReadOnly = True

                    .Rows.Add("Gradient Angle", s)
                    .Rows.Add("Image Scale Width", s)
                    .Rows.Add("Image Rotation", s)

                    .Rows.Add("Tile Image", s)
                    .Rows(47).Cells(1).ReadOnly = True

                    .Rows.Add("Color Transparent", s)
                    .Rows(48).Cells(1).ReadOnly = True
                    .Rows.Add("Fill Opacity %", s)
                    ' Hides the fill rows that do not apply to the current fill style.
                    SetFigureOptions(theObject.FillStyle)

                Case 7 'Dimension
                    For i = 14 To 41
                        .Rows(i).Visible = False
                    Next
                    .Rows(18).Visible = True
                    .Rows(18).Cells(0).Value = "Dimension Size"
                    .Rows(22).Visible = True
                    .Rows(23).Visible = True 'lock direction

                    .Rows(24).Visible = True ' text
                    .Rows(25).Visible = True ' text
                    .Rows(26).Visible = True ' text
                    .Rows(24).Cells(1).ReadOnly = True ' text
                    .Rows(25).Cells(1).ReadOnly = True ' text
                    .Rows(26).Cells(1).ReadOnly = True ' text

                ' ObjectType 8 appends Image Scale Width as row 42 and Color Transparent as row
                ' 43, the row CellPainting paints for this type.
                Case 8 'Picture
                    .Rows(2).Visible = False
                    .Rows(4).Visible = False
                    .Rows(5).Visible = False
                    For i = 15 To 41
                        .Rows(i).Visible = False
                    Next
                    .Rows(28).Visible = True
                    .Rows(28).Cells(1).ReadOnly = True ' text
                    .Rows.Add("Image Scale Width", s)
                    .Rows.Add("Color Transparent", s)
                    .Rows(43).Cells(1).ReadOnly = True ' "Color Transparent"


            End Select
            .ResumeLayout()
            .ScrollBars = ScrollBars.Both

        End With 'dgvObjectSettings

        ' Values are written only after the row layout is final, because FillDgv skips hidden
        ' rows.
        FillDgv(EditObject, thisDrawingIndex, thisObjectNumber)
        CancelUpdate = False

        RaiseEvent DGVupdated(Me, EventArgs.Empty) 'enable all command controls properly
    End Sub

    ''' <summary>
    ''' Applies one edited value to the object in Drawings and refreshes. thisToolIndex picks
    ''' preprocessing: 1 keeps the value between 0.0000001 and 9999999 and converts from drawing
    ''' units, 2 replaces values whose magnitude exceeds 9999999 by 9999999 and converts, 3 and 4
    ''' pass the value through. The name of the row at RowIndex picks which fields change.
    ''' Afterwards the old box is redrawn and the grid is rebuilt when isCanceled is set, otherwise
    ''' refreshed with ResetDGV.
    ''' </summary>
    Public Sub SaveObjectProperty(thisToolIndex As Integer, thisValue As Single, strValue As String, RowIndex As Integer)

        Dim bln1 As Boolean
        Dim PCPT, dx, dy, dz, dxt, dyt, dzt, Dz1 As Single
        Dim Box1 As BoxType
        Dim ds As Single
        Dim L1m, L2m As Single
        Dim ArcLength, ArcZ, ArcAngle, AngleRatio, LengthRatio, SpiralRadius, NewY3 As Single
        Dim ArcText As String
        Dim ArcDelta As Double
        Dim thisObject As ObjectType
        Select Case thisToolIndex
            Case 1
                If thisValue < 0.0000001 Then thisValue = 0.0000001
                If thisValue > 9999999.0! Then thisValue = 9999999.0!

                ConvertFromDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, thisValue, thisValue)
            Case 2
                If Math.Abs(thisValue) > 9999999.0! Then thisValue = 9999999.0!
                ConvertFromDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, thisValue, thisValue)
            Case 3
            Case 4
        End Select

        Dim isCanceled As Boolean
        Dim s As String = ""
        ' The box is taken before any change so the area the object used to cover is redrawn too.
        GetObjectBox(0, DrawingIndex, Box1, ObjectNumber) 'save original Box before mods for drawing after mods
        ' temp holds the converted value used by coordinate cases; angle and percent cases read
        ' thisValue.
        Dim temp As Single = thisValue
        bln1 = True
        thisObject = Drawings(DrawingIndex).ObjectArray(ObjectNumber)
        With thisObject
            Select Case Rows(RowIndex).Cells(0).Value.ToString
                Case "Layer"
                    .layer = CShort(thisValue)
                    isCanceled = True
                Case "Style"
                    .Style = CShort(thisValue)
                    isCanceled = True
                Case "Locked"
                    ' Setting a kc 6 object to 2 (Turnout) first checks its members from
                    ' GetObjects: an upper bound below 3 aborts without saving, and entries 1 to 3
                    ' must all be kc 1 lines or it aborts. Slopes of entries 1 and 2 come from
                    ' CalcLineData; both steeper than 10000 count as matching, otherwise a
                    ' difference over 0.01 only warns and the value is still saved.
                    If .kc = 6 And thisValue = 2 Then 'Figure, save for new Layer name
                        Dim ok As Boolean = False
                        Dim ArrayValues(0) As Integer
                        GetObjects(DrawingIndex, ObjectNumber, ArrayValues)
                        If UBound(ArrayValues) < 3 Then
                            Beep() : s = MsgBox("The Figure must contain at least 3 Lines to be defined as a Turnout.", MsgBoxStyle.OkOnly, "Define Turnout Figure") : Exit Sub
                        Else

                            ok = True
                            Dim i As Integer
                            For i = 1 To 3 'first 2 objects must be same slope
                                If Drawings(DrawingIndex).ObjectArray(ArrayValues(i)).kc <> 1 Then
                                    Beep() : s = MsgBox("The first 3 objects in the Figure must be Lines.", MsgBoxStyle.OkOnly, "Define Turnout Figure") : Exit Sub
                                End If
                            Next

                            With Drawings(DrawingIndex).ObjectArray(ArrayValues(1))
                                Dim L1x1 As Single = .x1, L1y1 As Single = .y1, L1z1 As Single = .z1
                                Dim L1x2 As Single = .x2, L1y2 As Single = .y2, L1z2 As Single = .z2
                                Dim L1dxr, L1dyr, L1Length, L1dzr, L1r, L1m2, L1Grade As Single
                                Dim L1Rotation As String
                                L1r = 0 : L1m2 = 0 : L1Rotation = "" : L1Grade = 0 : L1dzr = 0 : L1dyr = 0 : L1dxr = 0 : L1Length = 0

                                CalcLineData(L1x1, L1y1, L1z1, L1x2, L1y2, L1z2, L1Length, L1r, L1m2, L1Rotation, L1Grade, L1dyr, L1dxr, L1m, L1dzr)
                            End With
                            With Drawings(DrawingIndex).ObjectArray(ArrayValues(2))
                                Dim L2x1 As Single = .x1, L2y1 As Single = .y1, L2z1 As Single = .z1
                                Dim L2x2 As Single = .x2, L2y2 As Single = .y2, L2z2 As Single = .z2
                                Dim L2dxr, L2dyr, L2Length, L2dzr, L2r, L2m2 As Single
                                Dim L2Rotation As String = ""
                                Dim L2Grade As Single = 0
                                L2r = 0 : L2m2 = 0 : L2Rotation = "" : L2Grade = 0 : L2dzr = 0 : L2dyr = 0 : L2dxr = 0 : L2Length = 0

                                CalcLineData(L2x1, L2y1, L2z1, L2x2, L2y2, L2z2, L2Length, L2r, L2m2, L2Rotation, L2Grade, L2dyr, L2dxr, L2m, L2dzr)
                            End With
                            Dim diff2, diff1 As Single
                            diff2 = Math.Abs(L1m) - Math.Abs(L2m)
                            If Math.Abs(L1m) > 10000 And Math.Abs(L2m) > 10000 Then
                            ElseIf Math.Abs(L1m - L2m) > 0.01 Then
                                Beep() : s = MsgBox("Warning: the first 2 objects in the Turnout Figure should have the same slope." & vbCr & "This Turnout will not function properly with some Turnout tools." & vbCr & "See Rule 3 for setting the Figure Turnout Property in Help.", MsgBoxStyle.Exclamation, "Define Turnout Figure")

                            End If
                        End If

                    End If
                        ' Locked takes the list index: 0 Off, 1 Locked, 2 Turnout.
                        .Locked = CShort(thisValue)
                    isCanceled = True
                Case "Start Cap"
                    .LineStartCap = CShort(thisValue)
                    isCanceled = True
                Case "End Cap"
                    .LineEndCap = CShort(thisValue)
                    isCanceled = True
                Case "x1"
                    Select Case .kc
                        ' For kc 2, 3 and 8 a point edit moves the whole object by the difference
                        ' through AddDxyToObject: changing x1 from 10 to 15 shifts it 5 in x.
                        ' Other kinds set just that coordinate.
                        Case 2, 3, 8
                            dx = temp - .x1
                            AddDxyToObject(thisObject, dx, dy, 0)
                        Case Else
                            .x1 = temp
                    End Select
                Case "y1"
                    Select Case .kc
                        Case 2, 3, 8
                            dy = temp - .y1
                            AddDxyToObject(thisObject, dx, dy, 0)
                        Case Else
                            .y1 = temp
                    End Select
                Case "z1"
                        .z1 = temp
                Case "x2"
                    Select Case .kc
                        Case 2, 3, 8
                            dx = temp - .x2
                            AddDxyToObject(thisObject, dx, dy, 0)
                        Case Else
                            .x2 = temp
                    End Select
                Case "y2"
                    Select Case .kc
                        Case 2, 3, 8
                            dy = temp - .y2
                            AddDxyToObject(thisObject, dx, dy, 0)
                        Case Else
                            .y2 = temp
                    End Select
                Case "z2"
                        .z2 = temp
                Case "x3", "Rx"
                    Select Case .kc
                        Case 8 'picture
                            dx = temp - .x3
                            AddDxyToObject(thisObject, dx, dy, 0)
                        Case Else
                            .x3 = temp
                            ' Moving a circle centre recomputes both end points from the radius
                            ' and the two beta angles.
                            CalcCircleCoords(.x3, .y3, .radius, .betapc, .x1, .y1)
                            CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
                    End Select


                Case "y3", "Ry"
                    Select Case .kc
                        Case 8 'picture
                            dy = temp - .y3
                            AddDxyToObject(thisObject, dx, dy, 0)
                        Case Else
                            .y3 = temp
                            CalcCircleCoords(.x3, .y3, .radius, .betapc, .x1, .y1)
                            CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
                    End Select

                Case "z3"
                    Select Case .kc
                        Case 8 'picture
                            dz = temp - .z3
                            AddDxyToObject(thisObject, dx, dy, dz)
                        Case Else
                            .z3 = temp
                    End Select

                Case "x4"
                    Select Case .kc
                        Case 8 'picture
                            ' Picture width edit: x1 and y1 stay, x2 and x3 become x1 + width, and
                            ' y3 is set so the old ratio of x span to (y2 − y3) is kept. With an
                            ' old x span of 10, y2 − y3 of 5 and a new width of 20, y3 becomes y1
                            ' − 10; betapt mirrors y3.
                            dxt = (.x2 - .x1) / (.y2 - .y3)
                            .x2 = .x1 + temp
                            .x3 = .x2
                            .y3 = .y1 - temp / dxt
                            .betapt = .y3
                        Case Else
                            .x4 = temp
                    End Select



                Case "y4"
                    Select Case .kc
                        Case 8 'picture
                            dy = temp - .y4
                            AddDxyToObject(thisObject, dx, dy, dz)
                        Case Else
                            .y4 = temp
                    End Select
                Case "z4"
                    Select Case .kc
                        Case 8 'picture
                            dz = temp - .z4
                            AddDxyToObject(thisObject, dx, dy, dz)
                        Case Else
                            .z4 = temp
                    End Select
                ' After a radius change a circle's end points are recomputed from the centre and
                ' beta angles.
                Case "Radius", "Dimension Size"
                        .radius = temp
                        Select Case .kc
                            Case 2
                            CalcCircleCoords(.x3, .y3, .radius, .betapc, .x1, .y1)
                            CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
                            Case 3 'spiral turns
                            ' Spiral: y3 = sign(y3) × x3 / (2 × radius), so length 100 with radius
                            ' 200 gives 0.25, keeping the spiral's direction; the end point is
                            ' then recomputed.
                            .y3 = Math.Sign(.y3) * .x3 / (2 * temp)
                            CalcSpiralPoint(.x2, .y2, .x3, .y3, .z3, .y3, .x1, .y1)
                        End Select
                Case "Betapc"
                    Select Case .kc
                        Case 8 'picture
                            dx = thisValue - .betapc
                            AddDxyToObject(thisObject, dx, dy, dz)
                        Case Else
                            ' Input is in degrees and stored in radians: 90 becomes 1.5708.
                            ' Pictures are shifted by the difference instead.
                            .betapc = thisValue * 0.017453293
                            CalcCircleCoords(.x3, .y3, .radius, .betapc, .x1, .y1)
                    End Select


                Case "Betapt"
                    Select Case .kc
                        Case 8 'picture
                            dx = thisValue - .betapt
                            AddDxyToObject(thisObject, dx, dy, dz)
                        Case Else
                            .betapt = thisValue * 0.017453293
                            CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
                    End Select


                ' For lines the azimuth also moves the end point, keeping the horizontal length;
                ' other kinds only store Rotation.
                Case "Rotation", "Azimuth", "Gradient Angle", "Image Rotation"
                    .Rotation = thisValue
                    Select Case .kc
                        Case 1 'recalc x2,y2
                            ' 90 − azimuth turns a compass bearing into a math angle: a line with
                            ' dx 3 and dy 4 (length 5) at azimuth 90 gets x2 = x1 + 5 and y2 = y1.
                            thisValue = 90 - thisValue
                            CalcLine(.x1, .y1, .z1, .x2, .y2, .z2, PCPT, ds, dx, dy, dz)
                            dxt = Math.Sqrt(dx * dx + dy * dy)
                            .x2 = .x1 + dxt * Math.Cos(thisValue * 0.017453293)
                            .y2 = .y1 + dxt * Math.Sin(thisValue * 0.017453293)
                            Dz1 = .x2
                            ' Results are kept within ±9999999.
                            If Math.Abs(Dz1) < 9999999.0! Then
                                .x2 = Dz1
                            Else
                                .x2 = 9999999 * Math.Sign(Dz1)
                            End If
                            Dz1 = .y2
                            If Math.Abs(Dz1) < 9999999.0! Then
                                .y2 = Dz1
                            Else
                                .x2 = 9999999 * Math.Sign(Dz1)
                            End If
                    End Select

                Case "Terrain"
                    ' An undo step is recorded before the terrain change; bln1 is cleared because
                    ' SetTerrainGrid writes into Drawings directly, so SaveObject is skipped.
                    Undo.SaveUndoAction("Edit Terrain")
                    SetTerrainGrid(DrawingIndex, ObjectNumber, RowIndex, thisValue)
                    Rows(23).Visible = (thisValue <> 0)
                    bln1 = False
                Case "Spacing Terrain"
                    Undo.SaveUndoAction("Edit Terrain")
                    ' The grid at index FontSize is re-dimensioned for the new spacing; ReDim
                    ' without Preserve clears the old grid values.
                    Dim iGrid As Integer = CInt(Drawings(DrawingIndex).ObjectArray(ObjectNumber).FontSize)
                    Dim arows, acols As Integer
                    GetGridSize(ObjectNumber, thisValue, arows, acols)
                    ReDim Drawings(DrawingIndex).Grids(iGrid).grid(arows + 1, acols + 1)
                    Drawings(DrawingIndex).Grids(iGrid).GridSize = thisValue
                    Drawings(DrawingIndex).Grids(iGrid).rows = arows
                    Drawings(DrawingIndex).Grids(iGrid).cols = acols
                    bln1 = False
                Case "Text"
                    .text = strValue
                Case "Font Size"
                        .FontSize = thisValue
                Case "Font Bold", "Tile Image"
                        ' Toggles rather than reading the value; the list only raises a change
                        ' when a different entry is picked, so the toggle ends on the picked
                        ' value.
                        .FontBold = Not .FontBold
                Case "Font Italic"
                        .FontItalic = Not .FontItalic
                Case "Font Name", "Name"
                        .FontName = strValue

                Case "Fill Style"
                    'thisValue=symbol number
                    Select Case .kc
                        ' kc 4 keeps the FillStyle the symbol picker already wrote into the array;
                        ' other kinds take the list index.
                        Case 4
                            .FillStyle = Drawings(DrawingIndex).ObjectArray(ObjectNumber).FillStyle
                            bln1 = False 'FillStyleChange

                        Case Else
                            .FillStyle = CShort(thisValue)
                    End Select
                    isCanceled = True

                ' No field changes for Image; the picture was already set by the dialog, and the
                ' rebuild shows it.
                Case "Image"
                    bln1 = False 'FillStyleChange
                    isCanceled = True
                Case "Gradient Type"
                        .LineStartCap = CInt(thisValue)
                    isCanceled = True
                Case "Fill Color"
                        ' The colour is stored as an ARGB integer.
                        .color = CInt(thisValue)
                    isCanceled = True
                Case "Image Scale Width"
                    ' Same width rule as x4 for pictures; other kinds store the width in radius.
                    Select Case .kc
                        Case 8
                            dyt = (.x2 - .x1) / (.y2 - .y3)
                            .x2 = .x1 + temp
                            .x3 = .x2
                            .y3 = .y1 - temp / dyt
                            .betapt = .y3
                        Case Else
                            .radius = temp
                    End Select

                Case "Image Rotation"
                    .Rotation = thisValue
                    isCanceled = True
                Case "Station"
                    .x1 = temp
                Case "Length (xyz)"
                    Select Case .kc
                        ' Scales the line about its start to the new 3D length: dx 3, dy 4, dz 0
                        ' (length 5) set to 10 gives a ratio of 2, so x2 = x1 + 6 and y2 = y1 + 8.
                        Case 1, 7
                            CalcLine(.x1, .y1, .z1, .x2, .y2, .z2, PCPT, ds, dx, dy, dz)
                            dxt = Math.Sqrt(dx * dx + dy * dy + dz * dz)
                            LengthRatio = temp / dxt
                            .x2 = .x1 + dx * LengthRatio
                            .y2 = .y1 + dy * LengthRatio
                            .z2 = .z1 + dz * LengthRatio
                        Case 2
                            ' The arc angle is scaled by new length over old 3D length: arc 10,
                            ' radius 10, dz 0 and a new length of 5 give 0.5 radians. The end
                            ' angle and dz change only when the result is below 2π.
                            CalcCircleData(.radius, .x3, .y3, .x1, .y1, .z1, .betapc, .betapt, .x2, .y2, .z2, ArcLength, ArcText, ArcZ)
                            dz = .z2 - .z1
                            ArcAngle = ArcLength / .radius
                            dxt = Math.Sqrt(ArcLength * ArcLength + dz * dz)
                            AngleRatio = ArcAngle * temp / dxt
                            If AngleRatio < 2 * CSng(Math.PI) Then
                                .betapt = .betapc - AngleRatio
                                If .betapt < 0.0! Then .betapt = .betapt + 2 * CSng(Math.PI)
                                CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
                                dz = dz * temp / dxt
                            End If
                            .z2 = .z1 + dz
                        Case 3, 4, 5, 6
                    End Select
                Case "Length (xy)"
                    Select Case .kc
                        Case 1, 7
                            ' PCPT acts as the slope and ds as the intercept (y2 = PCPT × x2 +
                            ' ds); a slope above 10000 is treated as vertical and only y2 moves.
                            CalcLine(.x1, .y1, .z1, .x2, .y2, .z2, PCPT, ds, dx, dy, dz)
                            If Math.Abs(PCPT) > 10000 Then
                                .y2 = temp + .y1
                            Else
                                .x2 = temp * Math.Cos(Math.Atan(PCPT)) + .x1
                                .y2 = PCPT * .x2 + ds
                            End If
                            Dz1 = .x2
                            If Math.Abs(Dz1) < 9999999.0! Then
                                .x2 = Dz1
                            Else
                                .x2 = 9999999 * Math.Sign(Dz1)
                            End If
                            Dz1 = .y2
                            If Math.Abs(Dz1) < 9999999.0! Then
                                .y2 = Dz1
                            Else
                                .y2 = 9999999 * Math.Sign(Dz1)
                            End If
                        Case 2
                            ' The new delta is length / radius: radius 10 and length 5 give 0.5
                            ' radians, and betapt = betapc − 0.5, wrapped into 0 to 2π; lengths of
                            ' a full turn or more are ignored.
                            ArcDelta = temp / .radius
                            If ArcDelta < 2 * CSng(Math.PI) Then
                                .betapt = .betapc - ArcDelta
                                If .betapt < 0.0! Then .betapt = .betapt + 2 * CSng(Math.PI)
                                CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
                            End If
                        Case 3
                            ' The current radius x3 / (2 × y3) is kept while the length changes:
                            ' x3 100, y3 0.25 is radius 200, so a new length of 200 gives y3 0.5.
                            ' Results of π/2 or more are not used.
                            SpiralRadius = .x3 / (2 * .y3)
                            .x3 = temp
                            NewY3 = .x3 / (2 * SpiralRadius)
                            If Math.Abs(NewY3) < CSng(Math.PI) / 2 Then
                                .y3 = NewY3
                            Else
                                SpiralRadius = Math.Abs(.x3 / (2 * .y3))
                                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, SpiralRadius, Dz1)
                                .y3 = Dz1
                            End If
                            CalcSpiralPoint(.x2, .y2, .x3, .y3, .z3, .y3, .x1, .y1)
                        Case 4, 5, 6
                    End Select
                Case "Grade %"
                    Select Case .kc
                        Case 1
                            ' z2 = z1 + grade × horizontal length / 100: a line with dx 3 and dy 4
                            ' at grade 2 rises 0.1. Circles use the arc length, and spirals
                            ' subtract grade × x3 / 100.
                            CalcLine(.x1, .y1, .z1, .x2, .y2, .z2, PCPT, ds, dx, dy, dz)
                            dz1 = Math.Sqrt(dx * dx + dy * dy)
                            .z2 = .z1 + thisValue * dz1 / 100.0!
                        Case 2
                            CalcCircleData(.radius, .x3, .y3, .x1, .y1, .z1, .betapc, .betapt, .x2, .y2, .z2, ArcLength, ArcText, ArcZ) 'arclength
                            .z2 = .z1 + thisValue * ArcLength / 100.0!
                        Case 3
                            .z2 = .z1 - thisValue * .x3 / 100.0!
                    End Select
                Case "Delta"
                    Select Case .kc
                        Case 2
                            ' Delta in degrees becomes radians below betapc: 90 puts betapt 1.5708
                            ' below betapc, wrapped into 0 to 2π.
                            .betapt = .betapc - thisValue * 0.017453293
                            If .betapt < 0.0! Then .betapt = .betapt + 2 * CSng(Math.PI)
                            CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
                        Case 3
                            ' Spiral deltas outside −90 to 90 degrees are ignored.
                            If thisValue >= -90.0! And thisValue <= 90.0! Then
                                .y3 = thisValue * 0.017453293
                                CalcSpiralPoint(.x2, .y2, .x3, .y3, .z3, .y3, .x1, .y1)
                            End If
                    End Select
                Case "Tangent"
                    ' Radius = tangent / tan(delta / 2): a tangent of 10 over a 90° arc gives
                    ' radius 10, and both end points are recomputed.
                    CalcCircleData(.radius, .x3, .y3, .x1, .y1, .z1, .betapc, .betapt, .x2, .y2, .z2, ArcLength, ArcText, ArcZ)
                    Dim BetaDelta As Double = ArcLength / .radius
                    .radius = thisValue / Math.Tan(BetaDelta / 2)  'tangent=z/tan(delta/2)
                    CalcCircleCoords(.x3, .y3, .radius, .betapc, .x1, .y1)
                    CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)
                Case "SC Radius"
                    ' Sets the spiral angle from the new radius as in the Radius case, keeping its
                    ' sign.
                    .y3 = Math.Sign(.y3) * .x3 / (2 * thisValue)
                    CalcSpiralPoint(.x2, .y2, .x3, .y3, .z3, .y3, .x1, .y1)

                Case "Fill Opacity %"
                    ' Values below 1 become 100 and values above 100 are capped, so 0 gives 100
                    ' and 50 stays 50.
                    If thisValue < 1.0 Then thisValue = 100.0
                    If thisValue > 100.0 Then thisValue = 100.0
                    .Reserved6 = CInt(thisValue)
                ' Unknown rows change nothing and skip SaveObject.
                Case Else
                    bln1 = False
            End Select
        End With

        ' SaveObject writes the changed object back with an undo label "Changed Object <row
        ' name>"; the text toolbar is refreshed when visible.
        If bln1 Then
            SaveObject(thisObject, 1, ObjectNumber, True, "Changed Object " & Rows(RowIndex).Cells(0).Value.ToString, False, DrawingIndex)
            If FormMain.TextToolBar.Visible = True Then EditTextTbSetup(ObjectNumber, 1)
        End If
        DrawWindowMultiple(Box1, True, True)
        ' A full rebuild runs for changes that can alter row layout or painted cells; other
        ' changes only refresh the values.
        If isCanceled Then 'redraw properly
            EditObject = StrucToClass(DrawingIndex, ObjectNumber)
            InitializeObjectDgv(EditObject, DrawingIndex, ObjectNumber)
        Else
            ResetDGV()
        End If
        TotalRefresh()
        HideControls()
        ' Restores key preview, marks the current drawing as changed and flags its 3D view for
        ' updating.
        FormMain.KeyPreview = True
        FormMain.PictureBox3.Invalidate()
        Drawings(CurrentDrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(CurrentDrawingIndex) = True

    End Sub

    ''' <summary>
    ''' Reloads EditObject from the drawing array, refreshes the values and redraws the object, then
    ''' raises DGVupdated. When the object no longer exists, dragflag is cleared.
    ''' </summary>
    Public Sub ResetDGV()
        Dim SelectMode As Integer
        EditObject = StrucToClass(DrawingIndex, ObjectNumber)
        If EditObject IsNot Nothing Then
            FillDgv(EditObject, DrawingIndex, ObjectNumber)
            ' While a drag mode is active, one CommandDrag call runs with dragflag 11, which the
            ' code's own comment ties to deselecting boxes.
            If dragflag > 0 Then
                dragflag = 11
                CommandDrag(False, 0, False, 0, 0) 'need this to deselect any selected boxes
            End If
            DrawObjectWindowMultiple(DrawingIndex, ObjectNumber)
        Else
            dragflag = 0
        End If
        ' The current drag mode is saved, one CommandDrag call runs with dragflag 7, and the saved
        ' mode is put back.
        SelectMode = dragflag
        dragflag = 7
        CommandDrag(False, 0, False, 0, 0)
        dragflag = SelectMode
        ' Marks the edited object as the highlighted one for the following refresh.
        HighlightObject = ObjectNumber
        Dim aObjectnumber
        aObjectnumber = ObjectNumber
        TotalRefresh()
        FormMain.PictureBox3.Refresh()
        HideControls()
        RaiseEvent DGVupdated(Me, EventArgs.Empty) 'enable all command controls properly
    End Sub

    ''' <summary>
    ''' ObjectType 4, 5 and 8 only open the layer tree from row 1; ObjectType 6 opens the profile
    ''' dialog from row 6 and refreshes afterwards; other types open the layer tree from row 1 or
    ''' the style editor from row 2.
    ''' </summary>
    Private Sub CRObjectDGV_DoubleClick(sender As Object, e As EventArgs) Handles MyBase.DoubleClick
        Dim RowIndex As Integer = CurrentCellAddress.Y
        If onerrflag Then On Error Resume Next

        Select Case EditObject.ObjectType 'if symbol, picture, figure only allow Layer, style and Color
            Case 4, 5, 8

                If RowIndex = 1 Then LayerTreeViewClickSub()
            Case 6
                If RowIndex = 6 Then
                    ShowProfileDialog(DrawingIndex, ObjectNumber, endflag)
                    endflag = 0
                    If endflag = 0 Then ResetDGV()
                    endflag = 0
                End If
            Case Else
                Select Case RowIndex
                    Case 1 'layer
                        LayerTreeViewClickSub()
                    Case 2
                        Using EditStylesForm As New EditStyles
                            EditStylesForm.ShowDialog()
                        End Using
                End Select
        End Select
    End Sub


    ''' <summary>
    ''' Returns True when the picture could not be chosen, loaded or scaled, False on success.
    ''' </summary>
    Private Function SetPictureFileNameScale() As Boolean
        Dim status As Boolean = False
        Dim s1, s, s11 As String
        Dim x, y As Integer
        Dim EndFlag As Integer
        ' An empty name means the file dialog was dismissed.
        s1 = GetPictureFileNameDialog()
        If s1 <> "" Then
            Try

                Using objBitmap As System.Drawing.Bitmap = System.Drawing.Image.FromFile(s1)
                    ' The object keeps a clone; the bitmap loaded from the file is disposed when
                    ' the Using block ends.
                    Drawings(DrawingIndex).ObjectArray(ObjectNumber).bmp = objBitmap.Clone()
                End Using

            Catch ex As Exception ', when not clicked properly, immediate close?
                s = MsgBox("Could not open picture." & vbCr & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Open Picture")
                status = True
                Return status
            End Try
            ' Rotation is reset to 0 so the new picture starts unrotated.
            Drawings(DrawingIndex).ObjectArray(ObjectNumber).Rotation = 0           'prev Rotation is else atangent leftover default
            ' The current radius is the starting scale, and the width dialog is placed at the
            ' centre of this control.
            Dim zoomfactor As Single = Drawings(DrawingIndex).ObjectArray(ObjectNumber).radius
            x = Me.Left + Me.ClientSize.Width / 2
            y = Me.Top + Me.ClientSize.Height / 2
            GetPictureWidthDialog(x, y, DrawingIndex, zoomfactor, EndFlag)

            If EndFlag = 0 Then
                Drawings(DrawingIndex).ObjectArray(ObjectNumber).radius = zoomfactor
            Else
                status = True
            End If
        Else
            ' A dismissed file dialog counts as cancelled, and the image rows are still shown.
            status = True
            SetFigureOptions(3)
        End If
        Return status

    End Function

    ''' <summary>
    ''' Hides fill rows 28, 36 and 43 to 49, then shows those for the style: 1 colour and opacity, 2
    ''' colour, gradient type and angle, 3 rows 28 and 45 to 48 for the image, 0 nothing, any other
    ''' colour only. The grid must have at least 50 rows, which only the ObjectType 6 layout builds.
    ''' </summary>
    Private Sub SetFigureOptions(thisFillStyle As Integer)
        Rows(28).Visible = False
        Rows(36).Visible = False
        Rows(43).Visible = False
        Rows(44).Visible = False
        Rows(45).Visible = False
        Rows(46).Visible = False
        Rows(47).Visible = False
        Rows(48).Visible = False
        Rows(49).Visible = False
        Select Case Math.Abs(thisFillStyle)
            Case 0
            Case 1
                Rows(36).Visible = True
                Rows(49).Visible = True
            Case 2
                Rows(36).Visible = True
                Rows(43).Visible = True 'solid, end
                Rows(44).Visible = True 'solid, end
            Case 3
                Rows(28).Visible = True
                Rows(45).Visible = True
                Rows(46).Visible = True
                Rows(47).Visible = True
                Rows(48).Visible = True
            Case Else
                Rows(36).Visible = True
        End Select
    End Sub


    ''' <summary>
    ''' A click below the rows that can be edited for the object's type clears the selection, resets
    ''' LastEditRow and hides the overlays; with no object any click does.
    ''' </summary>
    Private Sub CRObjectDGV_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If onerrflag Then On Error Resume Next 'in case EditObject.ObjectType had a '' due to error check
        ' CInt rounds to nearest, ties to even: y 50 over row height 20 is 2.5 and gives row 2, y
        ' 70 gives row 4.
        Dim CurrentRow As Integer = CInt(e.Y / Me.RowTemplate.Height)

        Dim ok As Boolean = False

        If EditObject IsNot Nothing Then
            Select Case EditObject.ObjectType
                Case 1 'Line
                    If CurrentRow > 15 Then
                        ok = True
                    End If
                Case 2 'Circle
                    If CurrentRow > 21 Then
                        ok = True
                    End If

                Case 3
                    If CurrentRow > 16 Then
                        ok = True
                    End If

                Case 4 'Symbol
                    If CurrentRow > 8 Then
                        ok = True
                    End If

                Case 5 'Figures
                    If CurrentRow > 11 Then
                        ok = True
                    End If


                Case 6 'Profile
                    ' Counts visible editable rows for ObjectType 6: 6 with terrain on, 5 without,
                    ' plus 2, 3 or 5 for fill styles 1, 2 and 3; terrain off with style 2 gives 8.
                    Dim lastrow As Integer = 6
                    If EditObject.FontSize = 0 Then lastrow = 5
                    Select Case EditObject.FillStyle
                        Case 0
                        Case 1
                            lastrow += 2
                        Case 2
                            lastrow += 3

                        Case 3
                            lastrow += 5
                    End Select
                    If CurrentRow > lastrow Then
                        ok = True
                    End If

                Case 7
                    If CurrentRow > 21 Then
                        ok = True
                    End If

                Case 8 'Picture
                    If CurrentRow > 14 Then ok = True
            End Select
        Else
            ok = True
        End If

        If ok = True Then
            ClearSelection()
            LastEditRow = 0
            HideControls()
        End If

    End Sub

    ''' <summary>
    ''' A positive value turns terrain on: it asks for a grid spacing (starting from the object's
    ''' current grid or 1) and, when accepted, binds a grid slot to the object through FontSize and
    ''' sizes it. A value of 0 releases the object's grid and sets FontSize back to 0.
    ''' </summary>
    Private Sub SetTerrainGrid(thisDrawingIndex As Integer, thisObjectNumber As Integer, thisRowIndex As Integer, thisValue As Single)
        Dim thisGridIndex As Integer
        Dim GridRows, GridCols As Integer
        If thisValue > 0 Then
            Dim idx As Integer
            Dim status As Boolean
            Dim thisGridSpacing As Single = 1.0!
            If Drawings(thisDrawingIndex).ObjectArray(thisObjectNumber).FontSize > 0 Then
                thisGridIndex = Drawings(thisDrawingIndex).ObjectArray(thisObjectNumber).FontSize
                thisGridSpacing = Drawings(thisDrawingIndex).Grids(thisGridIndex).GridSize
            End If
            ' The dialog result is accepted only when endflag is 0 afterwards.
            InputToolBarDialog(1, 0, 0, thisGridSpacing, 0, 0, "Terrain Grid Properties", "Grid Spacing", "", "", 3)
            If endflag = 0 Then
                ' The loop picks the first entry with no grid or zero rows; a result of 0 appends
                ' a new entry instead, so index 0 is never bound to an object.
                If Drawings(thisDrawingIndex).Grids IsNot Nothing Then
                    If Drawings(thisDrawingIndex).Grids.Length > 1 Then
                        For idx = 0 To Drawings(thisDrawingIndex).Grids.Length - 1
                            If Drawings(thisDrawingIndex).Grids(idx).grid IsNot Nothing Then
                                If Drawings(thisDrawingIndex).Grids(idx).rows = 0 Then
                                    thisGridIndex = idx
                                    Exit For
                                End If
                            Else
                                thisGridIndex = idx
                                Exit For
                            End If
                        Next
                    End If
                    If thisGridIndex = 0 Then
                        ReDim Preserve Drawings(thisDrawingIndex).Grids(Drawings(thisDrawingIndex).Grids.Length)
                        thisGridIndex = Drawings(thisDrawingIndex).Grids.Length - 1
                    End If
                Else
                    ' With no Grids array yet, two entries are created and index 1 is used.
                    ReDim Drawings(thisDrawingIndex).Grids(1)
                    thisGridIndex = 1
                End If
                ' The grid is sized from the spacing: 10 rows by 8 columns gives upper bounds 11
                ' and 9, so 12 × 10 points.
                GetGridSize(ObjectNumber, thisGridSpacing, GridRows, GridCols)
                ReDim Drawings(thisDrawingIndex).Grids(thisGridIndex).grid(GridRows + 1, GridCols + 1)
                Drawings(thisDrawingIndex).ObjectArray(thisObjectNumber).FontSize = thisGridIndex
                Drawings(thisDrawingIndex).Grids(thisGridIndex).GridSize = thisGridSpacing
                Drawings(thisDrawingIndex).Grids(thisGridIndex).rows = GridRows
                Drawings(thisDrawingIndex).Grids(thisGridIndex).cols = GridCols
                Drawings(thisDrawingIndex).Grids(thisGridIndex).AutoColor = True

            End If
        Else 'Value is 0
            ' Turning terrain off shrinks the grid to one zero point and clears its size fields.
            thisGridIndex = CInt(Drawings(thisDrawingIndex).ObjectArray(thisObjectNumber).FontSize)
            If thisGridIndex > 0 Then
                ReDim Drawings(thisDrawingIndex).Grids(thisGridIndex).grid(0, 0)
                Drawings(thisDrawingIndex).Grids(thisGridIndex).grid(0, 0).Z = 0
                Drawings(thisDrawingIndex).ObjectArray(thisObjectNumber).FontSize = 0
                Drawings(thisDrawingIndex).Grids(thisGridIndex).rows = 0
                Drawings(thisDrawingIndex).Grids(thisGridIndex).cols = 0
                Drawings(thisDrawingIndex).Grids(thisGridIndex).GridSize = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the row's visible position, counting only visible rows before it: rows 0 to 3 with
    ''' row 2 hidden put row 3 at position 2. A missing name returns the count of visible rows.
    ''' </summary>
    Private Function GetRowIndex(thisName As String) As Integer
        'Names unique
        Dim RowIndex As Integer = 0
        Dim i As Integer
        For i = 0 To Rows.Count - 1
            If Rows(i).Cells(0).Value.ToString = thisName Then Exit For
            If Rows(i).Visible Then RowIndex += 1
        Next
        GetRowIndex = RowIndex
    End Function

    ''' <summary>
    ''' Saves the list index: Off 0 and On 1, Locked 1 and Turnout 2, Linear 0 and Surround 1.
    ''' </summary>
    Private Sub ValuesList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ValuesList.SelectedIndexChanged
        If CancelUpdate = False Then
            SaveObjectProperty(4, ValuesList.SelectedIndex, "", LastEditRow) 'On=false, =1
        End If
    End Sub


    ''' <summary>
    ''' Sets unit tooltips on value cells: angle rows show DegreesToHrMinSec of the value, other
    ''' numeric rows GetFeetInchString. Rows whose values are names or choices get none.
    ''' </summary>
    Private Sub CRObjectDGV_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles Me.CellFormatting
        If onerrflag Then On Error Resume Next
        If e.RowIndex > 0 Then
            Rows(e.RowIndex).Cells(1).ToolTipText = ""
            ' A temporary object gets no tooltips.
            If Rows(0).Cells(1).Value.ToString = "Temporary Object" Then Exit Sub
            ' Tooltips are only made for drawing units 1 and 2.
            Select Case Drawings(CurrentDrawingIndex).DrawScreen.Units
                Case 1, 2
                Case Else
                    Exit Sub
            End Select

            Dim [cstr], cstr1 As String
            Select Case Rows(e.RowIndex).Cells(0).Value.ToString
                Case "Layer", "Style", "Locked", "Start Cap", "End Cap", "Terrain", "Text", "Font Size", "Font Bold", "Font Italic", "Font Name", "Name", "Fill Style", "Tile Image", "Image", "Gradient Type", "Fill Color", "Grade %"
                    Exit Sub
                Case "Delta", "Rotation", "Azimuth", "Gradient Angle", "Image Rotation", "PC Angle", "PT Angle", "Betapc", "Betapt"
                    If Rows(e.RowIndex).Cells(1).Value IsNot "" Then
                        [cstr] = DegreesToHrMinSec(Rows(e.RowIndex).Cells(1).Value)
                        Rows(e.RowIndex).Cells(1).ToolTipText = [cstr]
                    End If

                Case Else
                    If IsNumeric(Rows(e.RowIndex).Cells(1).Value) AndAlso Rows(e.RowIndex).Cells(1).Value IsNot Nothing AndAlso Rows(e.RowIndex).Cells(1).Value IsNot "" Then
                        cstr1 = GetFeetInchString(Rows(e.RowIndex).Cells(1).Value, Drawings(CurrentDrawingIndex).DrawScreen.Units)
                        Rows(e.RowIndex).Cells(1).ToolTipText = cstr1
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Handles typed values using the current cell, not the event's cell. Each row is either parsed
    ''' through TextFtIn1 in the drawing's units and saved with TextFtIn1.ToolIndex, taken as text,
    ''' or refused; a refused row runs ResetDGV, which puts the object's value back.
    ''' </summary>
    Private Sub CRObjectDGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles Me.CellValueChanged
        If onerrflag Then On Error Resume Next
        Dim RowIndex, ColIndex As Integer


        Dim thisValue As Single = 0.0
        Dim strval As String = ""

        Dim thisIndex As Integer
        Dim ListOK As Boolean = True

        'can have tooltips in every cell regardless, avoids switch logic
        ColIndex = CurrentCellAddress.X
        RowIndex = CurrentCellAddress.Y
        thisIndex = RowIndex
        If CancelUpdate Then Exit Sub
        If RowIndex > 0 AndAlso thisIndex < Rows.Count Then
            thisValue = 0.0
            strval = ""
            ListOK = True
            TextFtIn1.UnitsCR = Drawings(DrawingIndex).DrawScreen.Units
            ' Rows 19 and 20 parse beta angles except for ObjectType 6; row 22 is text; row 26 is
            ' text only for ObjectType 6; rows 42 and 46 parse only for the listed types.
            Select Case thisIndex
                Case 19, 20 'betas
                    Select Case EditObject.ObjectType
                        Case 6
                            ListOK = False : Exit Select
                        Case Else
                            TextFtIn1.Text = Rows(thisIndex).Cells(1).Value.ToString
                            thisValue = CDbl(TextFtIn1.Value) 'radian
                    End Select

                Case 22 'Text String
                    strval = Rows(thisIndex).Cells(1).Value.ToString

                Case 26
                    Select Case EditObject.ObjectType
                        Case 6
                            strval = Rows(thisIndex).Cells(1).Value.ToString

                        Case Else
                            ListOK = False
                    End Select
                Case 42 'Length xy

                    Select Case EditObject.ObjectType
                        Case 1, 2, 3, 7, 8
                            TextFtIn1.Text = Rows(thisIndex).Cells(1).Value.ToString
                            thisValue = CDbl(TextFtIn1.Value)
                        Case 4, 6
                            ListOK = False
                        Case Else
                            ListOK = False
                    End Select

                Case 46
                    Select Case EditObject.ObjectType
                        Case 2, 3, 6
                            TextFtIn1.Text = Rows(thisIndex).Cells(1).Value.ToString
                            thisValue = CDbl(TextFtIn1.Value)
                        Case 4, 5
                            ListOK = False
                        Case Else
                            ListOK = False
                    End Select

                ' Rows edited through lists, buttons or read-only cells are not parsed from text.
                Case 0, 1, 2, 3, 4, 5, 24, 25, 27, 28, 36, 47, 48 'text
                    ListOK = False
                Case Else
                    TextFtIn1.Text = Rows(thisIndex).Cells(1).Value.ToString
                    thisValue = CDbl(TextFtIn1.Value) 'global
            End Select

            ' ToolIndex is the one BeginEditProperty set when the cell was selected, so clamping
            ' and conversion match the row.
            If ListOK Then
                SaveObjectProperty(TextFtIn1.ToolIndex, thisValue, strval, thisIndex)
            Else
                ResetDGV()
            End If

        End If
    End Sub


End Class
