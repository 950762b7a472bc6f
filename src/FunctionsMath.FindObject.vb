Option Strict Off
Option Explicit On

Partial Module FunctionsMath

    ''' <summary>
    ''' Finds the object nearest FindMouseDownX/Y/Z in the plane of MouseDownViewType, within 1/50 of
    ''' the view scale, among the kinds FindType takes. Rows below 10, NoFindRow, members of
    ''' NoFindFigure and objects on layers not set to 1 are passed over. A hit sets FoundObjectRow
    ''' and FoundObjectType (its kc), a miss sets both to 0 and exitflag True. End point types then
    ''' put the nearest end in foundpointx/y/z through FindEndPoint, which SubMenu is handed to
    ''' (99 leaves the cursor, 19 draws no marker); the autofind pass (AutoFind 2) skips this.
    ''' FindType 4 takes the end of a row already in FoundObjectRow without a search.
    ''' </summary>
    Public Sub FindObject(ByVal FindType As FindObjectTypes, ByVal SubMenu As SubMenuTypes, ByRef exitflag As Boolean)
        If onerrflag Then On Error Resume Next

        Dim i As Integer
        Dim MinObjRow, MinObjectType, MinFigure As Integer
        Dim TryRow, figrow As Integer
        Dim MinDistance, TryDistance As Single
        Dim takeit As Boolean

        exitflag = False
        If FindType = 4 And FoundObjectRow > 0 Then
            FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
        Else
            Select Case MouseDownViewType
                Case 1
                    MinDistance = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale / 50
                Case 2
                    MinDistance = Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale / 50
                Case Else
                    MinDistance = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 50
            End Select
            ' The graphics only measure dimension labels.
            Using bmp As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(bmp)
                For i = 10 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
                    With Drawings(CurrentDrawingIndex).ObjectArray(i)
                        If .kc = 0 OrElse i = NoFindRow OrElse Drawings(CurrentDrawingIndex).LayerArray(.layer).Visible <> 1 Then Continue For
                        If Not FindObjectKind(FindType, .kc) Then Continue For
                        ' A picture counts only when the click is inside it.
                        If .kc = 8 AndAlso Not CheckPointInRect2(FindMouseDownX, FindMouseDownY, .bx1, Math.Min(.by1, .by2), .bx2, Math.Max(.by1, .by2), 0) Then Continue For
                    End With
                    TryRow = MinObjRow
                    TryDistance = MinDistance
                    GetObjectDistance(g, CurrentDrawingIndex, i, FindType, TryRow, MinObjectType, TryDistance)
                    If TryRow <> i Then Continue For
                    ' Figure rules are checked only for a row that came nearer.
                    figrow = 0
                    If NoFindFigure > 0 Or FindType = 12 Or FindType = 20 Or FindType = 22 Or FindType = 24 Then GetFigureNumber(CurrentDrawingIndex, i, figrow)
                    takeit = (NoFindFigure = 0 Or figrow <> NoFindFigure)
                    Select Case FindType
                        Case 12
                            takeit = takeit And figrow > 0
                        Case 20
                            takeit = takeit And figrow > 0 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(figrow).Locked >= 2
                        Case 22, 24
                            takeit = takeit And (Drawings(CurrentDrawingIndex).ObjectArray(i).kc <= 3 Or figrow > 0)
                    End Select
                    If takeit Then
                        MinObjRow = i
                        MinDistance = TryDistance
                        MinFigure = figrow
                    End If
                Next i
            End Using
            If MinObjRow = 0 Then
                FoundObjectRow = 0
                FoundObjectType = 0
                exitflag = True
                Exit Sub
            End If
            FoundObjectRow = MinObjRow
            FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(MinObjRow).kc
            If FindType = 12 Or FindType = 20 Then FigNumber = MinFigure
        End If

        If Talrarel.AutoFind = 2 Then Exit Sub
        Select Case FindType
            Case 4, 6, 7, 8, 10, 12, 16, 18, 19, 20, 21
                ' Kinds without ends leave the click as the found point.
                foundpointx = FindMouseDownX : foundpointy = FindMouseDownY : foundpointz = FindMouseDownZ
                FindEndPoint(SubMenu, CurrentDrawingIndex, FoundObjectType, FoundObjectRow, FindMouseDownX, FindMouseDownY, FindMouseDownZ, foundpointx, foundpointy, foundpointz)
        End Select
    End Sub

    ''' <summary>
    ''' The kinds (kc) each FindType takes, as the object number input checks them (FormMain.15).
    ''' </summary>
    Private Function FindObjectKind(ByVal FindType As Integer, ByVal kc As Integer) As Boolean
        Select Case FindType
            Case 1, 7
                Return kc = 1
            Case 2, 8
                Return kc = 2
            Case 3
                Return kc = 4
            Case 5, 6
                Return kc <> 5
            Case 9
                Return kc = 5
            Case 10
                Return kc <= 3
            Case 15
                Return kc = 1 Or kc = 2 Or kc = 4
            Case 16
                Return kc <= 4
            Case 17
                Return kc <> 4
            Case 19
                Return kc = 2 Or kc = 3
            Case Else
                Return True
        End Select
    End Function

End Module
