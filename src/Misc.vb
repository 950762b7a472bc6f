' Appends layers and styles to the shared Drawings array, reconciles layers and styles when an
' object is copied between drawings, and draws and decodes the symbols toolbar. CreateNewLayer and
' CreateNewStyle each add one row with defaults and then call SetupLayersStyles.
' CheckLayerStyleExists uses them when a source object's layer or style has no match in the target
' drawing, and leaves the target DrawScreen.Layer and Style set to the row the object should use.
' The toolbar routines share one numbering: MakeSymbolNumber turns a row and column into a symbol
' number, DrawSymbolsToolBar paints each cell from MakeObjectFromSymbolNumber, and
' SymbolToolbarMouseDown maps a click through GetSymbolsToolBarColRow to a number and applies that
' symbol to an object. PositionShellSort orders PositionType lists, and MakeNewFigureOrdered adds
' renumbered objects to a figure.
Option Explicit On

Module Misc
    '
    '
    Public Sub CreateNewLayer(ByVal DrawingIndex As Integer, ByVal newlayername As String, ByVal newlayercolor As Integer)

        ' The new row index is one past the current end, so a drawing with layers 0..3 gets layer
        ' 4.
        Dim oldu As Integer = UBound(Drawings(DrawingIndex).LayerArray) + 1
        ReDim Preserve Drawings(DrawingIndex).LayerArray(oldu)
        ' Screen3d is resized to the same bound as LayerArray so every layer index also has a 3D
        ' display entry, with wires and terrain switched on for the new one.
        ReDim Preserve Drawings(DrawingIndex).Screen3d(oldu)

        Drawings(DrawingIndex).Screen3d(oldu).Wires = True
        Drawings(DrawingIndex).Screen3d(oldu).Terrain = True

        ' This equals oldu, the row just added.
        Dim u As Integer = UBound(Drawings(DrawingIndex).LayerArray)

        ' LTrim makes a blank or all-space name take the default. Str pads positive numbers with a
        ' leading space, so row 4 becomes "Layer 4".
        If LTrim(newlayername) = "" Then
            Drawings(DrawingIndex).LayerArray(u).layername = "Layer" & Str(u)
        Else
            Drawings(DrawingIndex).LayerArray(u).layername = newlayername
        End If

        Drawings(DrawingIndex).LayerArray(u).layercolor = newlayercolor
        Drawings(DrawingIndex).LayerArray(u).Visible = 1
        ' Parent -1 and DisplayIndex equal to the row give a top-level layer listed in creation
        ' order.
        Drawings(DrawingIndex).LayerArray(u).Parent = -1
        Drawings(DrawingIndex).LayerArray(u).DisplayIndex = u

        ' Runs only after the new row is filled in, so the refresh sees the finished layer.
        SetupLayersStyles(DrawingIndex)

    End Sub
    '
    '
    Sub CreateNewStyle(ByVal DrawingIndex As Integer, ByVal newstylename As String, ByVal newstyletype As Integer)

        ' Adds exactly one style row at the end; existing rows keep their indexes.
        ReDim Preserve Drawings(DrawingIndex).StyleArray(UBound(Drawings(DrawingIndex).StyleArray) + 1)

        Dim u As Integer = UBound(Drawings(DrawingIndex).StyleArray)

        ' Blank names default the same way as layers, for example "Style 7".
        If LTrim(newstylename) = "" Then
            Drawings(DrawingIndex).StyleArray(u).StyleName = "Style" & Str(u)
        Else
            Drawings(DrawingIndex).StyleArray(u).StyleName = newstylename
        End If

        Drawings(DrawingIndex).StyleArray(u).LineStyle = newstyletype
        Drawings(DrawingIndex).StyleArray(u).Offset = 0
        Drawings(DrawingIndex).StyleArray(u).FillType = 0
        Drawings(DrawingIndex).StyleArray(u).FillStyle = 0
        Drawings(DrawingIndex).StyleArray(u).FillColor = 0
        Drawings(DrawingIndex).StyleArray(u).DisplayIndex = u
        ' Width and height both start at 0.1; CheckLayerStyleExists overwrites them when copying a
        ' style from another drawing.
        Drawings(DrawingIndex).StyleArray(u).StyleWidth = 0.1
        Drawings(DrawingIndex).StyleArray(u).StyleHeight = 0.1
        Drawings(DrawingIndex).StyleArray(u).StyleSolidType = 0

        SetupLayersStyles(DrawingIndex)

    End Sub
    '
    '
    Public Sub MakeNewFigureOrdered(ByVal DrawingIndex As Integer, ByVal oldfigobjs() As Integer, ByVal oldpos() As PositionType, ByVal newfigrow As Integer)
        Dim i, oldrow As Integer
        Dim newrow As Integer
        ' Element 0 of oldfigobjs holds the count, and rows 1..count hold object numbers; oldpos
        ' is read over the same 1..count range.
        For i = 1 To oldfigobjs(0)
            oldrow = oldfigobjs(i)
            For j = 1 To oldfigobjs(0)
                ' Each old object number is looked up in oldpos, and its NewObjectNumber is added
                ' to figure newfigrow. The outer loop sets the order, so objects join the figure
                ' in oldfigobjs order, and an entry matched twice is added twice.
                If oldrow = oldpos(j).ObjectNumber Then
                    newrow = oldpos(j).NewObjectNumber
                    Figures.AddToFigure2(DrawingIndex, newrow, newfigrow)
                End If
            Next j
        Next i
    End Sub
    '

    '
    Public Sub PositionShellSort(ByRef numbers() As PositionType)
        ' Sorts the array in place, ascending by Position. An empty array has UBound -1, so
        ' nothing runs.
        Dim i As Integer
        Dim j As Integer
        Dim increment As Integer
        Dim temp As PositionType


        ' Halving relies on Integer conversion rounding half to even: 3/2 = 1.5 stores 2, 2/2
        ' stores 1, and 1/2 = 0.5 stores 0, which ends the loop. The gaps are therefore 3, 2, 1,
        ' and the final gap-1 pass is a plain insertion sort that leaves the array fully ordered.
        increment = 3
        Do While increment > 0

            For i = 0 To UBound(numbers)
                j = i
                temp = numbers(i)
                ' AndAlso keeps numbers(j - increment) from being read once j falls below the gap.
                Do While (j >= increment) AndAlso (numbers(j - increment).Position > temp.Position)
                    numbers(j) = numbers(j - increment)
                    j = j - increment
                Loop
                numbers(j) = temp
            Next i

            If increment / 2 <> 0 Then
                increment = increment / 2
            ElseIf increment = 1 Then
                increment = 0
            Else
                increment = 1
            End If

        Loop

    End Sub
    '
    '
    Sub CheckLayerStyleExists(ByVal DrawingIndexTo As Integer, ByVal DrawingIndexFrom As Integer, _
                              ByVal ThisObjectRow As Integer, _
                              ByRef askedalready As Boolean, ByRef answered As Boolean, _
                              ByRef askedalready2 As Boolean, ByRef answered2 As Boolean)

        Dim createnewlayerstyle As Boolean

        Dim Msg As String

        Dim Ans As Integer

        ' The target's current layer and style are saved so a declined prompt can put them back.
        Dim oldstyle As Integer = Drawings(DrawingIndexTo).DrawScreen.Style

        Dim oldlayer As Integer = Drawings(DrawingIndexTo).DrawScreen.Layer

        ' The source object's layer and style rows give the names that are looked up in the target
        ' drawing.
        Dim stylename As String = Drawings(DrawingIndexFrom).StyleArray(Drawings(DrawingIndexFrom).ObjectArray(ThisObjectRow).Style).StyleName

        Dim layername As String = Drawings(DrawingIndexFrom).LayerArray(Drawings(DrawingIndexFrom).ObjectArray(ThisObjectRow).layer).layername

        Dim CurLayerColor As Integer = Drawings(DrawingIndexFrom).LayerArray(Drawings(DrawingIndexFrom).ObjectArray(ThisObjectRow).layer).layercolor

        createnewlayerstyle = True

        ' Layers match on name alone, and the first match wins. The target's current layer becomes
        ' that row.
        For j = 0 To UBound(Drawings(DrawingIndexTo).LayerArray)
            If layername = Drawings(DrawingIndexTo).LayerArray(j).layername Then
                createnewlayerstyle = False
                Drawings(DrawingIndexTo).DrawScreen.Layer = j
                Exit For
            End If
        Next

        If createnewlayerstyle Then
            ' askedalready and answered are ByRef, so the caller keeps them across many objects:
            ' the first missing layer prompts the user, and every later missing layer silently
            ' reuses that answer.
            If askedalready Then
                If answered Then
                    createnewlayerstyle = True
                Else
                    createnewlayerstyle = False
                    Drawings(DrawingIndexTo).DrawScreen.Layer = oldlayer
                End If
            Else
                Beep()
                Msg = "This Figure contains a Layer that has not been defined in the current drawing:"
                Msg = Msg & vbCr & vbCr & "Layer: " & layername
                Msg = Msg & vbCr & "Color: " & Str(CurLayerColor)
                Msg = Msg & vbCr & vbCr & "Do you want to create a new Layer for the objects ?"
                Ans = MsgBox(Msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Layer Create")
                askedalready = True
                If Ans = MsgBoxResult.Yes Then
                    createnewlayerstyle = True
                    answered = True
                Else
                    createnewlayerstyle = False
                    answered = False
                    Drawings(DrawingIndexTo).DrawScreen.Layer = oldlayer
                End If
            End If
        End If

        If createnewlayerstyle Then 'If answered yes
            ' The new layer takes the source name and color, and becomes the target's current
            ' layer.
            CreateNewLayer(DrawingIndexTo, layername, Drawings(DrawingIndexFrom).LayerArray(Drawings(DrawingIndexFrom).ObjectArray(ThisObjectRow).layer).layercolor)
            Drawings(DrawingIndexTo).DrawScreen.Layer = UBound(Drawings(DrawingIndexTo).LayerArray)
        End If
        '
        '
        ' FIrst see if there is  such a style in the drawing - if not then offer to create it
        '

        Dim DrawObjStyleRow As Integer = Drawings(DrawingIndexFrom).ObjectArray(ThisObjectRow).Style
        ' A style matches only when name, Offset, FillType and FillStyle all agree. LineStyle and
        ' FillColor are not compared.
        createnewlayerstyle = True
        For j = 0 To UBound(Drawings(DrawingIndexTo).StyleArray)
            If stylename = Drawings(DrawingIndexTo).StyleArray(j).StyleName Then
                If Drawings(DrawingIndexTo).StyleArray(j).Offset <> Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).Offset Then Continue For
                If Drawings(DrawingIndexTo).StyleArray(j).FillType <> Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).FillType Then Continue For
                If Drawings(DrawingIndexTo).StyleArray(j).FillStyle <> Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).FillStyle Then Continue For
                createnewlayerstyle = True
                ' The target style's solid type chooses the size test: types 0 and 2 compare only
                ' width, and all others compare width and height.
                Select Case Drawings(DrawingIndexTo).StyleArray(j).StyleSolidType
                    Case 0, 2
                        If Drawings(DrawingIndexTo).StyleArray(j).StyleWidth = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleWidth Then
                            createnewlayerstyle = False
                            Drawings(DrawingIndexTo).DrawScreen.Style = j
                            Exit For

                        End If
                    Case Else
                        If Drawings(DrawingIndexTo).StyleArray(j).StyleWidth = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleWidth And _
                        Drawings(DrawingIndexTo).StyleArray(j).StyleHeight = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleHeight Then
                            createnewlayerstyle = False
                            Drawings(DrawingIndexTo).DrawScreen.Style = j
                            Exit For

                        End If
                End Select
            End If
        Next

        ' The style prompt has its own askedalready2 and answered2, separate from the layer
        ' answer, so the user can accept layers and decline styles.
        If createnewlayerstyle Then
            If askedalready2 Then
                If answered2 Then
                    createnewlayerstyle = True
                Else
                    createnewlayerstyle = False
                    Drawings(DrawingIndexTo).DrawScreen.Style = oldstyle
                End If
            Else
                Beep()
                Msg = "This Figure contains a Style that has not been defined in the current drawing:"
                Msg = Msg & vbCr & vbCr & "Style: " & stylename
                Msg = Msg & vbCr & "Offset    : " & Str(Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).Offset)
                Msg = Msg & vbCr & "Solid Type: " & Str(Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleSolidType)
                Msg = Msg & vbCr & "Fill Type: " & Str(Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).FillType)
                Msg = Msg & vbCr & "Fill Style: " & Str(Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).FillStyle)
                Msg = Msg & vbCr & "Width: " & Str(Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleWidth)
                Msg = Msg & vbCr & "Height: " & Str(Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleHeight)
                Msg = Msg & vbCr & vbCr & "Do you want to create a new Style for the objects ?"
                Ans = MsgBox(Msg, MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Figure Create")
                askedalready2 = True
                If Ans = MsgBoxResult.Yes Then
                    createnewlayerstyle = True
                    answered2 = True
                Else
                    createnewlayerstyle = False
                    answered2 = False
                    Drawings(DrawingIndexTo).DrawScreen.Style = oldstyle
                End If
            End If
        End If

        If createnewlayerstyle Then 'setup with old style details
            ' A same-named style that failed the property checks also lands here, so the target
            ' can end up with two styles of one name. Every compared and displayed field is copied
            ' from the source row onto the new row.
            CreateNewStyle(DrawingIndexTo, Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleName, Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).LineStyle)

            Drawings(DrawingIndexTo).DrawScreen.Style = UBound(Drawings(DrawingIndexTo).StyleArray)
            Drawings(DrawingIndexTo).StyleArray(Drawings(DrawingIndexTo).DrawScreen.Style).Offset = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).Offset
            Drawings(DrawingIndexTo).StyleArray(Drawings(DrawingIndexTo).DrawScreen.Style).FillType = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).FillType
            Drawings(DrawingIndexTo).StyleArray(Drawings(DrawingIndexTo).DrawScreen.Style).FillStyle = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).FillStyle
            Drawings(DrawingIndexTo).StyleArray(Drawings(DrawingIndexTo).DrawScreen.Style).FillColor = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).FillColor
            Drawings(DrawingIndexTo).StyleArray(Drawings(DrawingIndexTo).DrawScreen.Style).LineStyle = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).LineStyle
            Drawings(DrawingIndexTo).StyleArray(Drawings(DrawingIndexTo).DrawScreen.Style).StyleWidth = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleWidth
            Drawings(DrawingIndexTo).StyleArray(Drawings(DrawingIndexTo).DrawScreen.Style).StyleHeight = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleHeight
            Drawings(DrawingIndexTo).StyleArray(Drawings(DrawingIndexTo).DrawScreen.Style).StyleSolidType = Drawings(DrawingIndexFrom).StyleArray(DrawObjStyleRow).StyleSolidType


        End If
    End Sub
    '
    '
    Public Sub SymbolToolbarMouseDown(ByVal x As Integer, ByVal y As Integer, ByVal theObjectRow As Integer)


        Dim c, r As Integer, s As Integer
        Dim tempobj As ObjectType
        ' Click decoding always uses the horizontal layout, whatever orientation the toolbar is
        ' drawn in.
        GetSymbolsToolBarColRow(x, y, c, r, False)
        ' With radius 12, a click at (30, 60) gives column floor(30/24) = 1 and row floor(60/24) =
        ' 2. With 5 rows that is symbol 2 + 1 * 5 = 7.
        s = MakeSymbolNumber(r, c, False)
        ' The symbol number is kept in the object's FillStyle; the size and font fields below come
        ' from the template object built for that number.
        Drawings(CurrentDrawingIndex).ObjectArray(theObjectRow).FillStyle = s
        tempobj = MakeObjectFromSymbolNumber(s)
        Drawings(CurrentDrawingIndex).ObjectArray(theObjectRow).x3 = tempobj.x3
        Drawings(CurrentDrawingIndex).ObjectArray(theObjectRow).y3 = tempobj.y3
        Drawings(CurrentDrawingIndex).ObjectArray(theObjectRow).z3 = tempobj.z3
        Drawings(CurrentDrawingIndex).ObjectArray(theObjectRow).z4 = tempobj.z4
        Drawings(CurrentDrawingIndex).ObjectArray(theObjectRow).FontName = tempobj.FontName
        ' Redraws the object, then refreshes its grid row so both show the new symbol.
        DrawObjectWindowMultiple(CurrentDrawingIndex, theObjectRow)
        Module1.SetUpObjectDGV(theObjectRow)

    End Sub
    '
    '
    Public Sub GetSymbolsToolBarColRow(ByVal x As Integer, ByVal y As Integer, ByRef c As Integer, ByRef r As Integer, ByVal isVert As Boolean)
        ' Each cell is 2 * radius wide. In vertical mode x picks the row and y the column, each
        ' capped at the count values SymbolsToolBarcols and SymbolsToolBarRows.
        If isVert Then
            r = Math.Floor(x / (2 * Talrarel.SymbolsToolBarRadius))
            If r > Talrarel.SymbolsToolBarcols Then
                r = Talrarel.SymbolsToolBarcols
            End If
            c = Math.Floor(y / (2 * Talrarel.SymbolsToolBarRadius))
            If c > Talrarel.SymbolsToolBarRows Then
                c = Talrarel.SymbolsToolBarRows
            End If
        Else
            ' The horizontal branch applies no cap, so a click past the last cell or at a negative
            ' coordinate gives an out-of-range index.
            c = Math.Floor(x / (2 * Talrarel.SymbolsToolBarRadius))
            r = Math.Floor(y / (2 * Talrarel.SymbolsToolBarRadius))
        End If


    End Sub
    '
    '
    Public Sub DrawSymbolsToolBar(ByVal g As System.Drawing.Graphics, ByVal w As Integer, ByVal h As Integer, ByVal theLayer As Integer, ByVal isVert As Boolean)

        ' When onerrflag is set, drawing errors are skipped and painting goes on with the next
        ' statement.
        If onerrflag Then On Error Resume Next
        '
        Dim cols, rows As Integer
        Dim wh As Single
        Dim sstyle, ssize As Integer
        '
        sstyle = 10
        cols = Talrarel.SymbolsToolBarcols
        rows = Talrarel.SymbolsToolBarRows
        ' In vertical layout the grid is transposed, so it is SymbolsToolBarRows cells across and
        ' SymbolsToolBarcols down.
        If isVert Then
            cols = Talrarel.SymbolsToolBarRows
            rows = Talrarel.SymbolsToolBarcols
        End If
        wh = w / h
        ssize = Talrarel.SymbolsToolBarRadius
        '
        SetScale(g, w, 0, 0, cols * 2 * ssize)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.Clear(System.Drawing.Color.White)
        '
        Dim tempobj As ObjectType
        ' Using disposes the shared pen after every cell is drawn; each cell resets its color,
        ' width and dash.
        Using PenX As New System.Drawing.Pen(System.Drawing.Color.Black)
            With PenX
                For i = 0 To cols - 1
                    For j = 0 To rows - 1
                        ' In the horizontal layout numbers run down each column. With 5 rows,
                        ' column 2, row 1 gives 1 + 2 * 5 = 11. This matches how
                        ' GetSymbolsToolBarColRow and MakeSymbolNumber decode a click.
                        Dim s As Integer = MakeSymbolNumber(j, i, isVert)
                        tempobj = MakeObjectFromSymbolNumber(s)
                        Call SetPenColorStyle(0, g, PenX, CurrentDrawingIndex, theLayer, tempobj.Style)
                        ' Width scales with cell size: a radius of 10 gives 10 / 100 = 0.1.
                        .Width = Talrarel.SymbolsToolBarRadius / 100
                        .DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                        Select Case s
                            ' Numbers 0 and 1 are drawn as points of radius 1 centred in the cell.
                            ' Numbers above 104 or below 0 match no case and leave the cell blank.
                            Case 0, 1
                                Dim radius As Integer = Talrarel.SymbolsToolBarRadius
                                ' Cell centres sit at radius + i * 2 * radius, so with radius 10
                                ' column 3 is at x = 70. y is measured up from h.
                                tempobj.x1 = radius + i * radius * 2
                                tempobj.y1 = h - (radius + j * radius * 2)
                                tempobj.radius = 1
                                DrawPoint(tempobj, g, PenX, w, h, cols * 2 * ssize, 0)

                            Case 2, 3, 4
                                Dim radius As Integer = Talrarel.SymbolsToolBarRadius
                                ' Numbers 2 to 4 go through DrawSymbol, shifted 4 left and 10 down
                                ' from the cell centre and drawn at 1.7 times the cell radius.
                                tempobj.x1 = radius + i * radius * 2 - 4
                                tempobj.y1 = h - (radius + j * radius * 2 + 10)
                                tempobj.radius = Talrarel.SymbolsToolBarRadius * 1.7
                                DrawSymbol(tempobj.FillStyle, g, PenX, tempobj.x1, tempobj.y1, tempobj.radius, tempobj.Rotation, 1, False, h)


                            Case 5 To 104

                                ' Numbers 5 to 104 keep the radius from their template object, so
                                ' the cell spacing here follows that radius and not the toolbar
                                ' radius.
                                tempobj.x1 = tempobj.radius + i * tempobj.radius * 2
                                tempobj.y1 = h - (tempobj.radius + j * tempobj.radius * 2)
                                DrawPoint(tempobj, g, PenX, w, h, cols * 2 * ssize, 0)

                        End Select

                    Next j
                Next i
            End With
        End Using
        '
        ' draws mouse click rectangle
        '
        If Talrarel.SymbolsMouseRect.X < 0 Then Exit Sub
        ' A negative SymbolsMouseRect.X means no cell is marked; otherwise the marked cell gets a
        ' red 3-pixel outline.
        Using rectPen As New System.Drawing.Pen(System.Drawing.Color.Red, 3)
            g.DrawRectangle(rectPen, Talrarel.SymbolsMouseRect)
        End Using
        '
    End Sub
    '
    '
    Public Function MakeSymbolNumber(ByVal r As Integer, ByVal c As Integer, ByVal isvert As Boolean) As Integer
        ' Both layouts multiply by SymbolsToolBarRows. In vertical layout a row holds that many
        ' cells, so r = 2, c = 3 with 5 rows gives 3 + 2 * 5 = 13.
        If isvert Then
            MakeSymbolNumber = c + r * Talrarel.SymbolsToolBarRows
        Else
            ' In horizontal layout numbers fill each column top to bottom before moving right.
            MakeSymbolNumber = r + c * Talrarel.SymbolsToolBarRows
        End If

    End Function

End Module
