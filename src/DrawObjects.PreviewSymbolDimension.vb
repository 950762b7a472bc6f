Option Strict Off
Option Explicit On


Partial Module DrawObjects

    ''' <summary>Makes the row the highlighted object and repaints, which draws the highlight.</summary>
    Public Sub SetHighlightObject(ByVal thisObjectRow As Integer)
        If onerrflag Then On Error Resume Next
        HighlightObject = thisObjectRow
        TotalRefresh()
    End Sub

    ''' <summary>
    ''' Draws one object or figure of a drawing on its own, scaled to fill the picture box with a
    ''' margin, on the background colour.
    ''' </summary>
    Public Sub DrawObjectPreview(ByVal DrawingIndex As Integer, ByVal ThisObjectRow As Integer, ByVal ThisPicture As PictureBox, ByVal g As Graphics)
        If onerrflag Then On Error Resume Next
        Dim box As BoxType
        Dim w, h As Integer
        Dim thescale, cornerx, cornery As Single

        w = ThisPicture.ClientSize.Width
        h = ThisPicture.ClientSize.Height
        g.Clear(Color.FromArgb(Talrarel.BackgroundColor))
        If w <= 0 Or h <= 0 Then Exit Sub
        GetObjectBox(0, DrawingIndex, box, ThisObjectRow)
        ' The wider of the box and the box height at the picture's aspect, plus a fifth.
        thescale = 1.2 * Max(Abs(box.x2 - box.x1), Abs(box.y2 - box.y1) * w / h)
        If thescale <= 0 Then thescale = Drawings(DrawingIndex).DrawScreen.CRScale / 10
        cornerx = (box.x1 + box.x2) / 2 - thescale / 2
        cornery = (box.y1 + box.y2) / 2 - thescale * h / w / 2
        Using p As New Pen(Color.Black)
            If Drawings(DrawingIndex).ObjectArray(ThisObjectRow).kc = 6 Then
                DrawFigure(0, DrawingIndex, 1, ThisObjectRow, g, p, w, h, cornerx, cornery, thescale)
            Else
                DrawObject(2, 0, DrawingIndex, Drawings(DrawingIndex).ObjectArray(ThisObjectRow), g, p, w, h, thescale, cornerx, cornery, True)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Draws symbol ThisSymbolType of the symbols table as a closed outline at x, y, scaled by
    ''' symbolSize and turned by thisrotation (radians), filled in the pen colour when FillSymbol.
    ''' </summary>
    Public Sub DrawSymbol(ByVal ThisSymbolType As Integer, ByVal g As Graphics, ByVal p As Pen, ByVal x As Single, ByVal y As Single, ByVal symbolSize As Single, ByVal thisrotation As Single, ByVal ThisDirection As Single, ByVal FillSymbol As Boolean, ByVal yoffset As Single)
        If onerrflag Then On Error Resume Next
        Dim symbolcoord(10) As PointF
        Dim k, n As Integer

        n = symbols(ThisSymbolType, 0).X
        If n < 2 Then Exit Sub
        CalcSymbolCoords(ThisSymbolType, x, y, symbolSize, thisrotation, ThisDirection, symbolcoord)
        Dim outline(n - 1) As PointF
        For k = 1 To n
            outline(k - 1) = New PointF(symbolcoord(k).X, yoffset - symbolcoord(k).Y)
        Next k
        If FillSymbol Then
            Using b As New SolidBrush(p.Color)
                g.FillPolygon(b, outline)
            End Using
        End If
        g.DrawPolygon(p, outline)
    End Sub

    ''' <summary>
    ''' Draws a dimension (kc 7): the dimension line and the two extension lines from
    ''' CalcDimensionCoords, and its text at the label point. Blank text shows the measured length
    ''' as LineDimension writes it.
    ''' </summary>
    Public Sub DrawDimension(ByVal DrawingIndex As Integer, ByVal TheDim As ObjectType, ByVal g As Graphics, ByVal p As Pen, ByVal yoffset As Single)
        If onerrflag Then On Error Resume Next
        Dim ax1, ay1, ax2, ay2, bx1, by1, bx2, by2, cx1, cy1, cx2, cy2 As Single
        Dim dimlength As Single
        Dim TheText As ObjectType

        CalcDimensionCoords(g, DrawingIndex, TheDim, ax1, ay1, ax2, ay2, bx1, by1, bx2, by2, cx1, cy1, cx2, cy2, TheText.x1, TheText.y1)
        g.DrawLine(p, ax1, yoffset - ay1, ax2, yoffset - ay2)
        g.DrawLine(p, bx1, yoffset - by1, bx2, yoffset - by2)
        g.DrawLine(p, cx1, yoffset - cy1, cx2, yoffset - cy2)

        TheText.text = TheDim.text
        If LTrim(TheText.text) = "" Then
            Select Case TheDim.FillStyle
                Case 1
                    dimlength = Abs(TheDim.x1 - TheDim.x2)
                Case 2
                    dimlength = Abs(TheDim.y1 - TheDim.y2)
                Case Else
                    dimlength = Sqrt(CheckZero((TheDim.x1 - TheDim.x2) ^ 2 + (TheDim.y1 - TheDim.y2) ^ 2))
            End Select
            ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, dimlength, dimlength)
            TheText.text = StrgNumDimension(dimlength)
        End If
        TheText.kc = 5
        TheText.FontName = TheDim.FontName
        TheText.FontSize = TheDim.FontSize
        TheText.FontBold = TheDim.FontBold
        TheText.FontItalic = TheDim.FontItalic
        DrawText(TheText, g, p, yoffset, False)
    End Sub

End Module
