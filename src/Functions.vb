' Helper routines for a drawing editor whose state lives in the shared Drawings array, indexed by
' CurrentDrawingIndex or a passed drawing index. They find objects and figure members, pick free
' draw-order slots, resize a figure's grid, check entered values against the view scale, and
' evaluate a plane through three points. Most routines switch on On Error Resume Next when
' onerrflag is set, so failing steps are skipped silently rather than raised. SetGridBounds
' depends on GetGridSize, which in turn relies on the figure extents being reset before they are
' measured.
Option Strict Off
Option Explicit On

Module Functions
	
	''' <summary>
	''' Counter behind GetNewDrawingName; it starts at 0, so the first name is "Un-Titled 1", and it
	''' only grows while the module is loaded.
	''' </summary>
	Private jx As Integer
	
	Public Sub OpenURL(ByVal URL As String)
		
		If onerrflag Then
			On Error Resume Next
		End If
		
		' The argument is a path relative to the help folder under StartupDir, and the shell opens
		' it with its default handler.
		Call System.Diagnostics.Process.Start(StartupDir & "\help\" & URL)
		
	End Sub
	
	''' <summary>
	''' Returns figrow's zero-based rank among ObjectArray entries whose kc is 6, scanning from
	''' index 10 upward; for example, if entries 10, 14 and 20 have kc 6, figrow 20 gives 2. Returns
	''' 0 if figrow is not found.
	''' </summary>
	Public Function GetTreeViewNodeFromFigure(ByVal figrow As Integer) As Integer
		
		Dim ObjectCount As Integer
        Dim FigCnt As Integer
        Dim o3 As Integer
		
		If onerrflag Then
			On Error Resume Next
		End If
		
		o3 = 10
		For FigCnt = o3 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
			If Drawings(CurrentDrawingIndex).ObjectArray(FigCnt).kc = 6 Then
				
				If FigCnt = figrow Then
					GetTreeViewNodeFromFigure = ObjectCount
					Exit Function
				Else
					ObjectCount = ObjectCount + 1
				End If
				
			End If
		Next FigCnt
		
	End Function
	
    ''' <summary>
    ''' Follows nested figures down to a real object: the first 10 characters of the figure's text
    ''' hold the index of its first member. If that member is itself a kc 6 entry, the figure's
    ''' member list is fetched and the first member whose kc is not 6 is returned; otherwise the
    ''' search descends into the first member and repeats.
    ''' </summary>
    Public Function GetFirstObjectInFigure(ByVal drawingindex As Integer, ByVal figurenumber As Integer) As Integer
        If onerrflag Then
            On Error Resume Next
        End If

        Do While True
            GetFirstObjectInFigure = Val(Left(Drawings(drawingindex).ObjectArray(figurenumber).text, 10))
            ' An index past the end of the array is treated as "no object" and gives 0.
            If GetFirstObjectInFigure > UBound(Drawings(drawingindex).ObjectArray) Then
                GetFirstObjectInFigure = 0
                Exit Do
            End If

            If Drawings(drawingindex).ObjectArray(GetFirstObjectInFigure).kc = 6 Then

                Dim j As Integer
                Dim oldfigobjs() As Integer
                ReDim oldfigobjs(0)
                'Check second object of figure for a nested figure
                Call GetFigureObjects(0, drawingindex, figurenumber, oldfigobjs)

                GetFirstObjectInFigure = 0
                For j = 1 To oldfigobjs(0)
                    If Drawings(drawingindex).ObjectArray(oldfigobjs(j)).kc <> 6 Then
                        GetFirstObjectInFigure = oldfigobjs(j)
                        Exit Function
                    End If
                Next j
                ' oldfigobjs(0) holds the member count, so an empty figure ends the search with 0.
                If oldfigobjs(0) <= 0 Then
                    figurenumber = 0
                    GetFirstObjectInFigure = 0
                    Exit Do
                End If
                figurenumber = oldfigobjs(1)
            Else
                Exit Do
            End If
        Loop
    End Function
	
	Public Function GetNewDrawingName() As String
		
		If onerrflag Then
			On Error Resume Next
		End If
		
		jx = jx + 1
		GetNewDrawingName = "Un-Titled " & jx
		
	End Function
	
	Public Sub SetHeaderFileName(ByVal thisdrawingindex As Integer)
		
		FormMain.Text = GetAbriviatedName(Drawings(thisdrawingindex).FileName, 60)
		FormMain.Invalidate()
		
	End Sub
	
	''' <summary>
	''' Keeps the right-hand end of a long path and prefixes "...". For example, an 80-character
	''' name with width 60 keeps the last 60 characters; if the first backslash in them is at
	''' position 5, the last 55 are kept, giving "..." plus 55 characters.
	''' </summary>
	Public Function GetAbriviatedName(ByVal FullName As String, ByVal thewidth As Integer) As String
		
		Dim tmp As String
		Dim tp As String
		Dim X As String
		
		If onerrflag Then
			On Error Resume Next
		End If
		
		If Len(FullName) > thewidth Then
			tmp = Right(FullName, thewidth)
			tp = CStr(InStr(tmp, "\"))
			' The cut point is bounded to between 1 and 11 characters, so at most the first 11
			' characters of the kept tail are dropped, even when there is no backslash.
			If tp <= 0 Then
				tp = CStr(1)
			End If
			
			If tp > 11 Then
				tp = CStr(11)
			End If
			
			X = Right(tmp, thewidth - tp)
			
			GetAbriviatedName = "..." + X
		Else
			GetAbriviatedName = FullName
		End If
		
	End Function
	
	Public Sub CheckValueLimits(ByVal CheckType As Integer, ByVal TheValue As Single, ByRef CheckOK As Boolean, ByRef CheckMessage As String)
		
		Dim tSingle As Single
		Dim tSingle2 As Single
		Dim tSingle3 As Single
		Dim LargestValue As Single
		
		
		If onerrflag Then
			On Error Resume Next
		End If
		' CheckOK is set True on every path, and case 2 performs no check.
		LargestValue = 9999999.0#
		CheckOK = True
		Select Case CheckType
			Case 2
				
			Case 1
				
				ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Drawings(CurrentDrawingIndex).DrawScreen.CRScale, tSingle2)
				
				' The allowed range runs from 1/250 of the scale (never below 0.000001) to half
				' the scale; a scale of 500 drawing units gives 2 to 250.
				tSingle3 = tSingle2 / 250
				
				If tSingle3 < 0.000001 Then
					tSingle3 = 0.000001
				End If
				
				tSingle = TheValue
				If tSingle < tSingle3 Then
					tSingle = tSingle3
					' Values below the minimum are raised to it, and the user is shown that
					' minimum.
					MessageBox.Show("Minimum at this Scale: " & tSingle.ToString)
				Else
					If tSingle > tSingle2 / 2 Then
						
                        If tSingle2 / tSingle < 4 Then
                            tSingle = CSng(Left(StrgNum(tSingle2 / 2), 5))
                        Else
                            tSingle = CInt(tSingle2 / 2)
                        End If
                        tSingle = tSingle2 / 2
					End If
					
				End If
		End Select
	End Sub
	
	Public Sub ShowTalrarelHelp(ByVal helpid As Integer)
		
		If onerrflag Then
			On Error Resume Next
		End If
		Call System.Windows.Forms.Help.ShowHelp(StartUp, HelpFilePath, System.Windows.Forms.HelpNavigator.TopicId, Str(helpid))
	End Sub
	
	Public Function GetMouseKey(ByVal TheseModifierKeys As Integer) As Integer
		
		If onerrflag Then
			On Error Resume Next
		End If
		' The modifiers act as bit values Shift = 1, Control = 2 and Alt = 4, and each exact
		' combination maps to their sum; for example, Shift+Control gives 3. Any other key in the
		' mask gives 0.
		Select Case TheseModifierKeys
			Case Keys.Shift
				GetMouseKey = 1
			Case Keys.Control
				GetMouseKey = 2
			Case Keys.Shift + Keys.Control
				GetMouseKey = 3
			Case Keys.Alt
				GetMouseKey = 4
			Case Keys.Shift + Keys.Alt
				GetMouseKey = 5
			Case Keys.Alt + Keys.Control
				GetMouseKey = 6
			Case Keys.Shift + Keys.Alt + Keys.Control
				GetMouseKey = 7
			Case Else
				GetMouseKey = 0
		End Select
	End Function
	
	''' <summary>
	''' Builds a map from Position to object index for objects with a nonzero kc, then scans from
	''' the top down. It returns the highest position that is either unused or held by an object
	''' whose kc is 0, and 0 if there is none.
	''' </summary>
	Public Function GetMaxAvailableDrawOrder(ByVal drawingindex As Integer) As Integer
        Dim i As Integer
        Dim tind(UBound(Drawings(drawingindex).ObjectArray)) As Integer

		If onerrflag Then
			On Error Resume Next
		End If
		
		For i = 1 To UBound(Drawings(drawingindex).ObjectArray)
			If Drawings(drawingindex).ObjectArray(i).kc Then
                tind(Drawings(drawingindex).ObjectArray(i).Position) = i
			End If
		Next i
		i = UBound(tind)
		Do While i >= 1
			If tind(i) = 0 Then
				GetMaxAvailableDrawOrder = i
				Exit Do
			End If
			If Drawings(drawingindex).ObjectArray(tind(i)).kc = 0 Then
				GetMaxAvailableDrawOrder = i
				Exit Do
			End If
			i = i - 1
		Loop 
		Exit Function
	End Function
	
    Public Sub GetFigureSortedByPosition(ByVal DrawingIndex As Integer, ByVal oldfigobjs() As Integer, ByRef SortedArray() As PositionType)

        Dim i As Integer
        
		If onerrflag Then
			On Error Resume Next
		End If
		
        ' Element 0 is left at its default value; entries 1 to the count carry each member's
        ' object number and Position before sorting.
        ReDim SortedArray(oldfigobjs(0))

        For i = 1 To oldfigobjs(0)
            SortedArray(i).ObjectNumber = oldfigobjs(i)
            SortedArray(i).Position = Drawings(DrawingIndex).ObjectArray(oldfigobjs(i)).Position
        Next i

        PositionShellSort(SortedArray)
    End Sub

    Public Sub SetGridBounds(ByVal ObjectRow As Integer, ByVal DrawingIndex As Integer)

        Dim i, j As Integer
        Dim numcols, numrows As Integer
        Dim lasttextsize As Integer
        Dim ts1 As Single
        Dim tTempGrid As GridType

        If onerrflag Then
            On Error Resume Next
        End If

        ' The object's FontSize field is used as its index into the Grids array.
        lasttextsize = Drawings(DrawingIndex).ObjectArray(ObjectRow).FontSize


        If Drawings(DrawingIndex).Grids Is Nothing Then
            Exit Sub
        End If

        If Drawings(DrawingIndex).Grids.Length < 2 Then
            Exit Sub
        End If

        If Drawings(DrawingIndex).Grids(lasttextsize).rows = 0 Then
            Exit Sub
        End If

        ts1 = Drawings(DrawingIndex).Grids(lasttextsize).GridSize
        Call GetGridSize(ObjectRow, ts1, numrows, numcols)

        tTempGrid = Drawings(DrawingIndex).Grids(lasttextsize)
        ' A clone is taken because the ReDim below, which has no Preserve, discards the old grid
        ' points.
        tTempGrid.grid = CType(Drawings(DrawingIndex).Grids(lasttextsize).grid.Clone, GridPointType(,))

        ReDim Drawings(DrawingIndex).Grids(lasttextsize).grid(0 To numrows + 1, 0 To numcols + 1)
        Drawings(DrawingIndex).Grids(lasttextsize).rows = numrows
        Drawings(DrawingIndex).Grids(lasttextsize).cols = numcols

        If tTempGrid.rows > numrows Then
            j = numrows
        Else
            j = tTempGrid.rows
        End If
        If tTempGrid.cols > numcols Then
            i = numcols
        Else
            i = tTempGrid.cols
        End If

        ' Only the overlap of the old and new sizes is copied, so points outside it are dropped
        ' when the grid shrinks.
        For tind1 As Integer = 0 To j
            For tind2 As Integer = 0 To i
                Drawings(DrawingIndex).Grids(lasttextsize).grid(tind1, tind2) = tTempGrid.grid(tind1, tind2)
            Next tind2
        Next tind1
        ' Marks the drawing as changed and flags its 3D view for refresh.
        Drawings(DrawingIndex).SaveFlag = True
        Talrarel.View3dChanged(DrawingIndex) = True
    End Sub

    Public Sub GetGridSize(ByVal ObjectRow As Integer, ByVal spacing As Single, ByRef r As Integer, ByRef c As Integer)

        Dim maxx As Single
        Dim maxy As Single
        Dim tt As Single
        Dim minx As Single
        Dim miny As Single
        Dim minz As Single
        Dim trow As Integer

        If onerrflag Then
            On Error Resume Next
        End If


        ' The extent values are reset before CalcFigureMaxMinExact widens them to fit the figure.
        SetMaxLimitValues(maxx, maxy, tt, minx, miny, minz)

        'now get the minimum and maximum coordinates of this figure
        CalcFigureMaxMinExact(ObjectRow, CurrentDrawingIndex, maxx, maxy, tt, minx, miny, minz)


        trow = Drawings(CurrentDrawingIndex).ObjectArray(ObjectRow).FontSize

        If spacing > 0 Then
            ' The point count along each axis is the span divided by the spacing, rounded, plus
            ' one; a span from 0 to 10 with spacing 2.5 gives 5. Math.Round rounds halves to the
            ' even integer. With a spacing of zero or less, r and c keep the values they came in
            ' with.
            c = 1 + Math.Round(Math.Abs(minx - maxx) / spacing)
            r = 1 + Math.Round(Math.Abs(miny - maxy) / spacing)
        End If


    End Sub
    ''' <summary>
    ''' Solves the plane through p1, p2 and p3 for Z at (x, y), using the unit normal from the cross
    ''' product of two edge vectors. For example, (1,0,1), (0,1,0) and (0,0,0) give the normal
    ''' (-0.707, 0, 0.707) and d = 0, so x = 2 gives Z = 2. Collinear points or a vertical plane
    ''' make a divisor zero, so the result is not finite.
    ''' </summary>
    Public Function GetPointOnPlaneZ(ByVal p1 As point3d, ByVal p2 As point3d, ByVal p3 As point3d, ByVal x As Single, ByVal y As Single) As Single
        ' Z = (D - A*X - B*Y)/C
        Dim n, v1, v2 As point3d
        Dim A, b, c, d As Single
        v1.x = p1.x - p3.x
        v1.y = p1.y - p3.y
        v1.z = p1.z - p3.z

        v2.x = p2.x - p3.x
        v2.y = p2.y - p3.y
        v2.z = p2.z - p3.z

        n.x = v1.y * v2.z - v1.z * v2.y
        n.y = v1.z * v2.x - v1.x * v2.z
        n.z = v1.x * v2.y - v1.y * v2.x
        d = Math.Sqrt(n.x ^ 2 + n.y ^ 2 + n.z ^ 2)
        n.x = n.x / d
        n.y = n.y / d
        n.z = n.z / d
        A = n.x
        b = n.y
        c = n.z
        d = A * p3.x + b * p3.y + c * p3.z

        GetPointOnPlaneZ = (d - A * x - b * y) / c

    End Function


End Module
