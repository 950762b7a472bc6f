Option Strict Off
Option Explicit On

''' <summary>
''' The drawing files, the recent files list and the window state. A .crw file is text, one record
''' a line, its fields split by tabs: the header "Talrarel Drawing" and the version, then "Drawing"
''' (the drawing's own numbers), one record for each part that is a structure (DrawScreen, Prn),
''' and for each array "Name()" with its upper bounds followed by one "Name, index" record for each
''' element that is not blank. A record's values are "member=value" and only members that are not
''' zero or Nothing are written. Arrays inside an element (a grid's points, a train's cars) follow
''' the element's record. The 9.53 form that Merge reads holds only the V953Parts.
''' </summary>
Module FileCRW
    Const CRWHeader As String = "Talrarel Drawing"
    Const CRWVersion As String = "10"
    Const V953Version As String = "9.53"
    ReadOnly V953Parts() As String = {"DrawScreen", "LayerArray", "StyleArray", "Grids", "ObjectArray"}
    ' Run-time state of a slot, never written.
    ReadOnly RunTimeParts() As String = {"FileName", "SaveFlag", "TreeViewChanged"}

    ''' <summary>
    ''' FileType 1 reads a .dxf through ReadDXF, any other a .crw of either form into slot
    ''' DrawingIndex. cancelflag comes back True when nothing was read. No caller sets Reserved5 or
    ''' Reserved6; LibrarySlot is True for the side slots (0, 10, 11, run-rail cars) and MergeRead for
    ''' Merge, which both read a whole file like an open does.
    ''' </summary>
    Public Sub ReadDrawing(ByVal FileType As Integer, ByVal FileName As String, ByVal DrawingIndex As Integer, ByRef cancelflag As Boolean, _
                           ByVal Reserved5 As Boolean, ByVal Reserved6 As Boolean, ByVal LibrarySlot As Boolean, ByVal MergeRead As Boolean)
        Dim line As String
        Dim d As ValueType
        Dim current As Array = Nothing
        Dim currentindex As Integer
        cancelflag = False
        Try
            If FileType = 1 Then
                FileOpen(3, FileName, OpenMode.Input)
                ReadDXF(DrawingIndex, cancelflag)
                FileClose(3)
                Exit Sub
            End If
            d = Drawings(DrawingIndex)
            Using sr As New StreamReader(FileName)
                line = sr.ReadLine()
                If line Is Nothing OrElse Split(line, vbTab)(0) <> CRWHeader Then
                    MsgBox("The file:  " & FileName & "  is not a Talrarel drawing.", MsgBoxStyle.Exclamation, "Open Drawing")
                    cancelflag = True
                    Exit Sub
                End If
                line = sr.ReadLine()
                Do While line IsNot Nothing
                    ReadRecord(Split(line, vbTab), d, current, currentindex)
                    line = sr.ReadLine()
                Loop
            End Using
            Drawings(DrawingIndex) = CType(d, DrawingType)
            Drawings(DrawingIndex).SaveFlag = False
        Catch ex As Exception
            FileClose(3)
            MsgBox("Could not read:  " & FileName & vbCr & vbCr & ex.Message, MsgBoxStyle.Exclamation, "Open Drawing")
            cancelflag = True
        End Try
    End Sub

    ' One record into d. current/currentindex are the last top-level element read, which owns the
    ' arrays of the records that follow it (grid, Cars).
    Private Sub ReadRecord(ByVal r() As String, ByVal d As ValueType, ByRef current As Array, ByRef currentindex As Integer)
        Dim f As FieldInfo
        Dim el As ValueType
        Dim owner As ValueType = Nothing
        Dim arr As Array
        Dim n As Integer
        If r(0) = "Drawing" Then SetFields(d, r, 1) : Exit Sub
        f = GetType(DrawingType).GetField(r(0).TrimEnd("("c, ")"c))
        If f Is Nothing Then
            If current Is Nothing Then Exit Sub
            owner = current.GetValue(currentindex)
            f = owner.GetType().GetField(r(0).TrimEnd("("c, ")"c))
            If f Is Nothing Then Exit Sub
        End If
        If r(0).EndsWith("()") Then
            Dim bounds(UBound(r) - 1) As Integer
            For n = 1 To UBound(r)
                bounds(n - 1) = CInt(r(n)) + 1
            Next n
            arr = Array.CreateInstance(f.FieldType.GetElementType(), bounds)
            If owner Is Nothing Then
                f.SetValue(d, arr)
            Else
                f.SetValue(owner, arr)
                current.SetValue(owner, currentindex)
            End If
        ElseIf f.FieldType.IsArray Then
            If owner Is Nothing Then arr = f.GetValue(d) Else arr = f.GetValue(owner)
            el = Activator.CreateInstance(f.FieldType.GetElementType())
            SetFields(el, r, 1 + arr.Rank)
            If arr.Rank = 2 Then
                arr.SetValue(el, CInt(r(1)), CInt(r(2)))
            Else
                arr.SetValue(el, CInt(r(1)))
            End If
            If owner Is Nothing Then current = arr : currentindex = CInt(r(1))
        Else
            el = Activator.CreateInstance(f.FieldType)
            SetFields(el, r, 1)
            f.SetValue(d, el)
        End If
    End Sub

    Private Sub SetFields(ByVal target As ValueType, ByVal r() As String, ByVal first As Integer)
        Dim f As FieldInfo
        Dim p As Integer
        For k As Integer = first To UBound(r)
            p = r(k).IndexOf("="c)
            f = target.GetType().GetField(r(k).Substring(0, p))
            If f IsNot Nothing Then f.SetValue(target, FromText(r(k).Substring(p + 1), f.FieldType))
        Next k
    End Sub

    Public Sub WriteDrawing(ByVal FileName As String, ByVal DrawingIndex As Integer)
        WriteCRW(FileName, DrawingIndex, CRWVersion)
    End Sub

    ''' <summary>Export as 9.53: the older form, which Merge reads back.</summary>
    Public Sub WriteV953(ByVal FileName As String, ByVal DrawingIndex As Integer)
        WriteCRW(FileName, DrawingIndex, V953Version)
    End Sub

    Private Sub WriteCRW(ByVal FileName As String, ByVal DrawingIndex As Integer, ByVal Version As String)
        Dim d As Object = Drawings(DrawingIndex)
        Dim v As Object
        Try
            Using sw As New StreamWriter(FileName, False)
                sw.WriteLine(CRWHeader & vbTab & Version)
                If Version = CRWVersion Then sw.WriteLine("Drawing" & FieldsText(d))
                For Each f As FieldInfo In GetType(DrawingType).GetFields()
                    v = f.GetValue(d)
                    If IsSimple(f.FieldType) Or v Is Nothing Then Continue For
                    If Version = V953Version And Array.IndexOf(V953Parts, f.Name) < 0 Then Continue For
                    If f.FieldType.IsArray Then
                        WriteArray(sw, f.Name, v)
                    Else
                        sw.WriteLine(f.Name & FieldsText(v))
                    End If
                Next f
            End Using
        Catch ex As Exception
            MsgBox("Could not save:  " & FileName & vbCr & vbCr & ex.Message, MsgBoxStyle.Exclamation, "Save Drawing")
        End Try
    End Sub

    Private Sub WriteArray(ByVal sw As StreamWriter, ByVal name As String, ByVal arr As Array)
        Dim u1 As Integer
        Dim el, v As Object
        Dim text, index As String
        Dim inner As List(Of FieldInfo)
        If arr.Rank = 2 Then u1 = arr.GetUpperBound(1)
        sw.WriteLine(name & "()" & vbTab & arr.GetUpperBound(0) & If(arr.Rank = 2, vbTab & u1, ""))
        inner = arr.GetType().GetElementType().GetFields().Where(Function(f) f.FieldType.IsArray).ToList()
        For i As Integer = 0 To arr.GetUpperBound(0)
            For j As Integer = 0 To u1
                If arr.Rank = 2 Then el = arr.GetValue(i, j) : index = vbTab & i & vbTab & j Else el = arr.GetValue(i) : index = vbTab & i
                text = FieldsText(el)
                If text <> "" Or inner.Any(Function(f) f.GetValue(el) IsNot Nothing) Then sw.WriteLine(name & index & text)
                For Each f As FieldInfo In inner
                    v = f.GetValue(el)
                    If v IsNot Nothing Then WriteArray(sw, f.Name, v)
                Next f
            Next j
        Next i
    End Sub

    ' The members of one structure that are not zero or Nothing, as tab, name=value.
    Private Function FieldsText(ByVal obj As Object) As String
        Dim sb As New System.Text.StringBuilder
        Dim v As Object
        For Each f As FieldInfo In obj.GetType().GetFields()
            If Not IsSimple(f.FieldType) Or Array.IndexOf(RunTimeParts, f.Name) >= 0 Then Continue For
            v = f.GetValue(obj)
            If v Is Nothing Then Continue For
            If TypeOf v Is ValueType AndAlso v.Equals(Activator.CreateInstance(v.GetType())) Then Continue For
            sb.Append(vbTab & f.Name & "=" & ToText(v))
        Next f
        Return sb.ToString()
    End Function

    Private Function IsSimple(ByVal t As Type) As Boolean
        Return t.IsPrimitive Or t Is GetType(String) Or t Is GetType(Bitmap) Or t Is GetType(Color) Or t Is GetType(PaperSize)
    End Function

    Private Function ToText(ByVal v As Object) As String
        If TypeOf v Is Bitmap Then
            Using ms As New MemoryStream
                CType(v, Bitmap).Save(ms, Imaging.ImageFormat.Png)
                Return Convert.ToBase64String(ms.ToArray())
            End Using
        ElseIf TypeOf v Is Color Then
            Return CType(v, Color).ToArgb().ToString()
        ElseIf TypeOf v Is PaperSize Then
            Return v.RawKind & "|" & v.Width & "|" & v.Height & "|" & Escape(v.PaperName)
        ElseIf TypeOf v Is Single Or TypeOf v Is Double Then
            Return CType(v, IFormattable).ToString("R", CultureInfo.InvariantCulture)
        ElseIf TypeOf v Is String Then
            Return Escape(v)
        End If
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    Private Function FromText(ByVal s As String, ByVal t As Type) As Object
        If t Is GetType(Bitmap) Then
            Using ms As New MemoryStream(Convert.FromBase64String(s)), b As New Bitmap(ms)
                Return New Bitmap(b)
            End Using
        ElseIf t Is GetType(Color) Then
            Return Color.FromArgb(CInt(s))
        ElseIf t Is GetType(PaperSize) Then
            Dim p() As String = s.Split("|".ToCharArray(), 4)
            Dim ps As New PaperSize(Unescape(p(3)), CInt(p(1)), CInt(p(2)))
            ps.RawKind = CInt(p(0))
            Return ps
        ElseIf t Is GetType(String) Then
            Return Unescape(s)
        End If
        Return Convert.ChangeType(s, t, CultureInfo.InvariantCulture)
    End Function

    Private Function Escape(ByVal s As String) As String
        Return s.Replace("\", "\\").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
    End Function

    Private Function Unescape(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer
        Do While i < s.Length
            If s(i) = "\"c And i + 1 < s.Length Then
                i += 1
                Select Case s(i)
                    Case "t"c : sb.Append(vbTab)
                    Case "r"c : sb.Append(vbCr)
                    Case "n"c : sb.Append(vbLf)
                    Case Else : sb.Append(s(i))
                End Select
            Else
                sb.Append(s(i))
            End If
            i += 1
        Loop
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Drops deleted rows (kc 0) above row 9 and renumbers the rest in order, with their figure
    ''' lists and turnout switches, and gives the kept rows draw positions 10, 11, ... in their old
    ''' draw order.
    ''' </summary>
    Public Sub FileOptimize(ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        Dim n, m, last As Integer
        Dim members() As Integer
        With Drawings(DrawingIndex)
            Dim newrows(UBound(.ObjectArray)) As Integer
            last = 9
            For n = 0 To UBound(.ObjectArray)
                If n <= 9 Then
                    newrows(n) = n
                ElseIf .ObjectArray(n).kc <> 0 Then
                    last += 1
                    newrows(n) = last
                End If
            Next n
            Dim optimized(last) As ObjectType
            Dim keys(last - 10) As Long
            Dim rows(last - 10) As Integer
            For n = 0 To UBound(.ObjectArray)
                If n > 9 And newrows(n) = 0 Then Continue For
                optimized(newrows(n)) = .ObjectArray(n)
                If .ObjectArray(n).kc = 6 Then
                    ReDim members(0)
                    GetObjects(DrawingIndex, n, members)
                    optimized(newrows(n)).text = ""
                    For m = 1 To members(0)
                        If members(m) > 0 AndAlso members(m) <= UBound(newrows) AndAlso newrows(members(m)) > 0 Then
                            optimized(newrows(n)).text &= newrows(members(m)).ToString.PadLeft(10)
                        End If
                    Next m
                End If
                If n > 9 Then
                    keys(newrows(n) - 10) = CLng(.ObjectArray(n).Position) * (UBound(.ObjectArray) + 1) + n
                    rows(newrows(n) - 10) = newrows(n)
                End If
            Next n
            Array.Sort(keys, rows)
            For m = 0 To last - 10
                optimized(rows(m)).Position = 10 + m
            Next m
            If .Switches IsNot Nothing Then
                For n = 1 To UBound(.Switches)
                    .Switches(n).end1 = newrows(.Switches(n).end1)
                    .Switches(n).end3 = newrows(.Switches(n).end3)
                    .Switches(n).end4 = newrows(.Switches(n).end4)
                Next n
            End If
            .ObjectArray = optimized
            .SaveFlag = True
            .TreeViewChanged = True
        End With
        Talrarel.View3dChanged(DrawingIndex) = True
    End Sub

    ''' <summary>
    ''' OpenSave 1 asks for a file to open, 0 for a name to save as. FileType 4 is a figure or turnout
    ''' library (folder LastFolder1, at first the program's own), any other a drawing.
    ''' </summary>
    Public Sub GetFileName(ByVal OpenSave As Integer, ByVal FileType As Integer, ByRef cancel As Boolean, ByRef FileName As String)
        If onerrflag Then On Error Resume Next
        Dim dialog As FileDialog
        Dim folder As String
        If OpenSave = 1 Then
            FormMain.OpenFileDialog1.Multiselect = False
            dialog = FormMain.OpenFileDialog1
        Else
            dialog = FormMain.SaveFileDialog1
        End If
        If FileType = 4 Then
            dialog.Filter = "*.CRW (Talrarel Figures)|*.crw"
            folder = Talrarel.LastFolder1
            dialog.InitialDirectory = StartupDir
        Else
            dialog.Filter = "*.CRW (Talrarel Drawing)|*.crw"
            folder = Talrarel.LastDrawingFolder
        End If
        If folder <> "" Then dialog.InitialDirectory = Path.GetDirectoryName(folder)
        dialog.FileName = ""
        cancel = dialog.ShowDialog() <> DialogResult.OK
        If cancel Then Exit Sub
        FileName = dialog.FileName
        If FileType = 4 Then Talrarel.LastFolder1 = FileName Else Talrarel.LastDrawingFolder = FileName
    End Sub

    ''' <summary>
    ''' Puts FileName first in the recent files (Talrarel.FilesOpened 1 to 4), unless it is a new
    ''' Un-Titled drawing, and shows them in the File menu.
    ''' </summary>
    Public Sub FilesLoadedList(ByVal FileName As String)
        If onerrflag Then On Error Resume Next
        Dim i, found As Integer
        If FileName <> "" And Left(FileName, 9) <> "Un-Titled" Then
            found = 4
            For i = 1 To 4
                If Talrarel.FilesOpened(i) = FileName Then found = i : Exit For
            Next i
            For i = found To 2 Step -1
                Talrarel.FilesOpened(i) = Talrarel.FilesOpened(i - 1)
            Next i
            Talrarel.FilesOpened(1) = FileName
        End If
        Dim items() As ToolStripMenuItem = {FormMain.File1ToolStripMenuItem, FormMain.File2ToolStripMenuItem, FormMain.File3ToolStripMenuItem, FormMain.File4ToolStripMenuItem}
        For i = 1 To 4
            items(i - 1).Text = "&" & i & " " & Talrarel.FilesOpened(i)
            items(i - 1).Visible = Talrarel.FilesOpened(i) <> ""
        Next i
    End Sub

    ''' <summary>Copies the drawing's file, before it is written over, to the same name with .bak.</summary>
    Public Sub SaveBackup(ByVal DrawingIndex As Integer)
        If onerrflag Then On Error Resume Next
        Dim name As String = Drawings(DrawingIndex).FileName
        If File.Exists(name) Then File.Copy(name, Path.ChangeExtension(name, ".bak"), True)
    End Sub

    ''' <summary>
    ''' Takes the main window's state and splitters into My.Settings before they are saved; the
    ''' other panel sizes are kept in Talrarel as they change. WindowIndex 1 is the main window.
    ''' </summary>
    Public Sub SaveWindowState(ByVal WindowIndex As Integer)
        If onerrflag Then On Error Resume Next
        If FormMain.WindowState <> FormWindowState.Minimized Then My.Settings._WindowState = FormMain.WindowState
        My.Settings.Splitter1top = FormMain.Splitter1.Top
        My.Settings.Splitter2top = FormMain.Splitter2.Top
    End Sub
End Module
