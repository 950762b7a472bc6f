' Converts drawings to and from text DXF. WriteDXF writes HEADER, TABLES (linetypes and layers),
' BLOCKS with one block per figure, and ENTITIES through file number 5. ReadDXF walks a file
' already open as number 3, section by section. The ReadDxf* readers each consume one line per
' call, and each dxfRead* entity reader stops after reading group code 0. dxfInit must run first
' to fill ACI and sDXFBadChars. During import, dxfStyles, nLayerStyle, objBlock and objBlockObj
' hold LTYPE, LAYER and BLOCKS data that later entities and INSERTs refer to by index or name,
' until Cleanup clears them.
Option Explicit On
Imports System.Math
Imports System.IO
Imports System.Collections.Generic
Friend Module FileDXF
    ''' <summary>
    ''' One red, green and blue triple of the color table. The distance functions below compare each
    ''' channel as a plain integer against a System.Drawing.Color.
    ''' </summary>
    Public Structure colorRGB
        Public Red As Integer
        Public Green As Integer
        Public Blue As Integer
    End Structure

    ''' <summary>
    ''' Color table indexed by color number. initACI sizes it from 0 to 256 and fills entries 0 to
    ''' 255. DistACI, MinDistACI, both ClosestACI overloads and BkgContrast all read it, so it is
    ''' empty until dxfInit has run.
    ''' </summary>
    Private ACI() As colorRGB
    ''' <summary>
    ''' Color number nearest to the drawing background. dxfInit sets it through the Long overload of
    ''' ClosestACI after turning the background into its OLE integer form.
    ''' </summary>
    Private BkgIndx As Integer
    ''' <summary>
    ''' Block headers read from the BLOCKS section, one per BLOCK, from index 1 up. For each block,
    ''' FontName holds the name, x2, y2 and z2 hold the base point, and text holds the member rows
    ''' in objBlockObj as 10-character fields.
    ''' </summary>
    Private objBlock(0) As ObjectType
    ''' <summary>
    ''' Every object read inside any block, stored from index 1 in reading order. The row numbers
    ''' kept in a block's text point into this array, so entries are only appended while blocks are
    ''' read and never reordered.
    ''' </summary>
    Private objBlockObj(0) As ObjectType

    ''' <summary>
    ''' Linetypes from the LTYPE table. Row 0 holds the name and row 1 the style code as a string.
    ''' The column number equals the index of the matching StyleArray entry, which is the value
    ''' dxfMakeStyle returns.
    ''' </summary>
    Private dxfStyles(1, 4) As String
    ''' <summary>
    ''' Style index for each layer index, filled from code 6 of each LAYER entry. Entity readers
    ''' fall back on it when an entity names no linetype, so it needs an entry for every layer
    ''' number an entity can carry.
    ''' </summary>
    Private nLayerStyle() As Integer
    ''' <summary>
    ''' Number of LAYER entries read so far. Only layer numbers 0 up to this count minus 1 can be
    ''' matched by dxfMakeLayer.
    ''' </summary>
    Private dxfTotalLayers As Integer
    ''' <summary>
    ''' Number of LTYPE entries read so far. dxfMakeStyle searches dxfStyles columns 0 up to this
    ''' count minus 1.
    ''' </summary>
    Private dxfTotalStyles As Integer
    ''' <summary>
    ''' Last used index of objBlockObj. dxfSaveBlockFigure raises it before each store, so index 0
    ''' is never filled.
    ''' </summary>
    Private lBlockObjCnt As Integer
    ''' <summary>
    ''' Index in objBlock of the block being read. dxfSaveBlockFigure appends each new member row to
    ''' this block's text.
    ''' </summary>
    Private lBlockCnt As Integer
    ''' <summary>
    ''' Characters that strDXF replaces with dashes in layer and block names. dxfInit sets the list;
    ''' Cleanup in ReadDXF empties it again.
    ''' </summary>
    Private sDXFBadChars As String
    ''' <summary>
    ''' Block indices that EmbedInsertFig is currently embedding. A block already listed is refused,
    ''' so a block that inserts itself, directly or through other blocks, returns 0 instead of
    ''' recursing without end.
    ''' </summary>
    Private dxfBlocksInProgress As New List(Of Integer)

    '-------------------------------------------------------------------
    '								E X P O R T
    '-------------------------------------------------------------------
    Public Sub WriteDXF(ByVal dxffile As String, ByVal drawingindex As Integer)

        'Procedure							Level of importance
        '-------------------------------------------------------------------------
        'Save as CRW DXF file				Top
        'write DXF information				1
        'initialize DXF Color array			1
        'Check DXF color array for colors	2
        'strDXF - erase illegal chars in name of figure 3
        'Output a figure in DXF format		1
        'Output object in DXF format		2
        'Make figure names in DXF files		3

        Dim j As Integer
        Dim i As Integer
        ' Set to True below, so every writer adds the Z values under codes 30 and 31 and the block
        ' and insert base points get a Z as well.
        Dim b As Boolean
        ' When True, each entity names its own linetype through makestylestring. When False, the
        ' header sets $CELTYPE to BYLAYER instead.
        Dim boolStyleByObject As Boolean
        Dim msize As Single
        Dim sName As String
        ' Cleaned layer names indexed like LayerArray, so an entity's layer number picks its DXF
        ' layer name directly.
        Dim DXFAcadLayerNames() As String
        ' Marks the rows already written inside a block, so the ENTITIES pass does not write them
        ' a second time.
        Dim b_array() As Boolean
        ' Member rows of one figure, with the member count in element 0, as filled by
        ' GetFigureObjects and read by the loop from 1 to figobj(0).
        Dim figobj() As Integer
        Dim p As Long
        Dim member As Long
        ' Counts written objects across both the BLOCKS and ENTITIES passes, so DoEvents runs once
        ' for every 100 objects overall.
        Dim objcount As Long
        ' Reused for the layer count, then for each layer's color number, then for the length of
        ' the file name.
        Dim column As Integer

        sName = ""

        ' Base length for the linetype patterns, one twentieth of the screen scale. For CRScale
        ' 100, msize is 5, so DASHED below is 5 long with a 3.75 dash and a 1.25 gap.
        msize = Drawings(drawingindex).DrawScreen.CRScale / 20.0

        ' A pending end request is consumed here, and the export stops before any file is touched.
        If endflag = 1 Then endflag = 0 : Exit Sub

        boolStyleByObject = True

        'Write Z coordinates as well
        b = True

        'Set up the 256 DXF colors.
        dxfInit()

        ' Lets the window repaint before the long write starts.
        Application.DoEvents()

        ' Any old file is removed and an empty one is created and closed at once. The actual
        ' writing goes through VB file number 5, opened next.
        If File.Exists(dxffile) Then File.Delete(dxffile)

        Dim fileHandle As Stream = File.Create(dxffile)
        fileHandle.Close()
        ' Every output helper in this module prints to file number 5. This open must therefore
        ' come before any of them, and the FileClose at the end closes it.
        FileOpen(5, dxffile, OpenMode.Output, OpenAccess.Write)
        ' Group codes and values alternate one per line: a right-aligned code such as "  0",
        ' followed by its value on the next line.
        PrintLine(5, "  0")
        PrintLine(5, "SECTION")
        PrintLine(5, "  2")
        'Write out the header variables to save
        PrintLine(5, "HEADER")

        ' $EXTMIN and $EXTMAX give the screen corner and the corner plus CRScale on X and Y,
        ' multiplied by 12 like every entity coordinate written through printAcadNumberFormat12.
        ' For a corner at (1,2) and CRScale 10, the extents run from (12,24) to (132,144).
        PrintLine(5, "  9")
        PrintLine(5, "$EXTMIN")
        PrintLine(5, " 10")
        PrintLine(5, Drawings(drawingindex).DrawScreen.CornerX * 12) 'WRITE XMIN
        PrintLine(5, " 20")
        PrintLine(5, Drawings(drawingindex).DrawScreen.CornerY * 12) 'WRITE YMIN
        PrintLine(5, " 30")
        PrintLine(5, Drawings(drawingindex).DrawScreen.CornerZ * 12) 'WRITE ZMIN

        PrintLine(5, "  9")
        PrintLine(5, "$EXTMAX")
        PrintLine(5, " 10")
        PrintLine(5, (Drawings(drawingindex).DrawScreen.CornerX + Drawings(drawingindex).DrawScreen.CRScale) * 12) 'WRITE XMAX
        PrintLine(5, " 20")
        PrintLine(5, (Drawings(drawingindex).DrawScreen.CornerY + Drawings(drawingindex).DrawScreen.CRScale) * 12) 'WRITE YMAX
        PrintLine(5, " 30")
        ' The Z maximum repeats the Z corner, so the extents are flat in Z.
        PrintLine(5, Drawings(drawingindex).DrawScreen.CornerZ * 12) 'WRITE ZMAX

        ' $ANGDIR 0 and $ANGBASE 0 declare angles counterclockwise from the X axis. That is the
        ' direction in which outputcircle writes its ARC start and end angles.
        PrintLine(5, "  9")
        PrintLine(5, "$ANGDIR")
        PrintLine(5, " 70")
        PrintLine(5, "     0")
        PrintLine(5, "  9")
        PrintLine(5, "$ANGBASE")
        PrintLine(5, " 50")
        PrintLine(5, "0.0")

        ' The limits use the same rectangle as the extents, but only X and Y.
        PrintLine(5, "  9")
        PrintLine(5, "$LIMMIN")
        PrintLine(5, " 10")
        PrintLine(5, (Drawings(drawingindex).DrawScreen.CornerX * 12)) 'WRITE XMIN
        PrintLine(5, " 20")
        PrintLine(5, (Drawings(drawingindex).DrawScreen.CornerY * 12)) 'WRITE YMIN

        PrintLine(5, "  9")
        PrintLine(5, "$LIMMAX")
        PrintLine(5, " 10")
        PrintLine(5, (Drawings(drawingindex).DrawScreen.CornerX + Drawings(drawingindex).DrawScreen.CRScale) * 12) 'WRITE XMAX
        PrintLine(5, " 20")
        PrintLine(5, (Drawings(drawingindex).DrawScreen.CornerY + Drawings(drawingindex).DrawScreen.CRScale) * 12) 'WRITE YMAX

        ' $CELTYPE BYLAYER is written only when entities do not carry their own linetype names.
        If boolStyleByObject = False Then
            PrintLine(5, "  9")
            PrintLine(5, "$CELTYPE")
            PrintLine(5, "  6")
            PrintLine(5, "BYLAYER")
        End If

        ' $LUNITS 2 selects decimal units and $AUNITS 0 decimal degrees, each with 7 places of
        ' precision under $LUPREC and $AUPREC.
        PrintLine(5, "  9")
        PrintLine(5, "$LUNITS")
        PrintLine(5, " 70")
        PrintLine(5, "     2")
        PrintLine(5, "  9")
        PrintLine(5, "$LUPREC")
        PrintLine(5, " 70")
        PrintLine(5, "     7")

        PrintLine(5, "  9")
        PrintLine(5, "$AUNITS")
        PrintLine(5, " 70")
        PrintLine(5, "     0")
        PrintLine(5, "  9")
        PrintLine(5, "$AUPREC")
        PrintLine(5, " 70")
        PrintLine(5, "     7")

        PrintLine(5, "  0")
        PrintLine(5, "ENDSEC")
        PrintLine(5, "  0")

        'Output the table section of information
        PrintLine(5, "SECTION")
        ' Linetypes and layers are defined here so that entities in BLOCKS and ENTITIES can name
        ' them under codes 6 and 8.
        PrintLine(5, "  2")
        PrintLine(5, "TABLES")

        ' The linetype table holds CONTINUOUS, DASHED, PHANTOM, DOT and DASHDOT. These are the
        ' same five names makestylestring can write, so every code 6 value in the file has a
        ' definition here.
        PrintLine(5, "  0")
        PrintLine(5, "TABLE")
        PrintLine(5, "  2")
        PrintLine(5, "LTYPE")
        PrintLine(5, " 70")
        PrintLine(5, "     8")
        PrintLine(5, "  0")
        PrintLine(5, "LTYPE")
        PrintLine(5, "  2")
        PrintLine(5, "CONTINUOUS")
        PrintLine(5, " 70")
        PrintLine(5, "    64")
        PrintLine(5, "  3")
        PrintLine(5, "Solid line")
        PrintLine(5, " 72")
        PrintLine(5, "    65")
        PrintLine(5, " 73")
        PrintLine(5, "     0")
        PrintLine(5, " 40")
        ' A total pattern length of 0 with no elements gives a solid line.
        PrintLine(5, "0.0")
        PrintLine(5, "  0")
        PrintLine(5, "LTYPE")
        PrintLine(5, "  2")
        PrintLine(5, "DASHED")
        PrintLine(5, " 70")
        PrintLine(5, "    64")
        PrintLine(5, "  3")
        PrintLine(5, "__ __ __ __ __ __ __ __ __ __ __ __ __ __ __ __")
        PrintLine(5, " 72")
        PrintLine(5, "    65")
        PrintLine(5, " 73")
        ' DASHED has two elements: a dash of 0.75 msize and a gap of 0.25 msize. Gaps are negative
        ' under code 49, and the absolute lengths add up to the total under code 40.
        PrintLine(5, "     2")
        PrintLine(5, " 40")
        printAcadNumberFormat(msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(0.75 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(-0.25 * msize)
        PrintLine(5, "  0")
        PrintLine(5, "LTYPE")
        PrintLine(5, "  2")
        PrintLine(5, "PHANTOM")
        PrintLine(5, " 70")
        PrintLine(5, "    64")
        PrintLine(5, "  3")
        PrintLine(5, "______  __  __  ______  __  __  ______  __  __ ")
        PrintLine(5, " 72")
        PrintLine(5, "    65")
        PrintLine(5, " 73")
        ' PHANTOM has six elements: one 0.375 dash, then alternating 0.125 gaps and dashes. Their
        ' absolute lengths again add up to one msize.
        PrintLine(5, "     6")
        PrintLine(5, " 40")
        printAcadNumberFormat(msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(0.375 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(-0.125 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(0.125 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(-0.125 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(0.125 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(-0.125 * msize)
        PrintLine(5, "  0")
        PrintLine(5, "LTYPE")
        PrintLine(5, "  2")
        PrintLine(5, "DOT")
        PrintLine(5, " 70")
        PrintLine(5, "    64")
        PrintLine(5, "  3")
        PrintLine(5, ". . . . . . . . . . . . . . . . . . . . . . . .")
        PrintLine(5, " 72")
        PrintLine(5, "    65")
        PrintLine(5, " 73")
        ' DOT is a 0.125 dash and a 0.125 gap, for a total of 0.25 msize.
        PrintLine(5, "     2")
        PrintLine(5, " 40")
        printAcadNumberFormat(0.25 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(0.125 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(-0.125 * msize)
        PrintLine(5, "  0")
        PrintLine(5, "LTYPE")
        PrintLine(5, "  2")
        PrintLine(5, "DASHDOT")
        PrintLine(5, " 70")
        PrintLine(5, "    64")
        PrintLine(5, "  3")
        PrintLine(5, "__ . __ . __ . __ . __ . __ . __ . __ . __ . __")
        PrintLine(5, " 72")
        PrintLine(5, "    65")
        PrintLine(5, " 73")
        ' DASHDOT is a 0.375 dash, a 0.25 gap, a 0.125 dash and a 0.25 gap, for a total of one
        ' msize.
        PrintLine(5, "     4")
        PrintLine(5, " 40")
        printAcadNumberFormat(msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(0.375 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(-0.25 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(0.125 * msize)
        PrintLine(5, " 49")
        printAcadNumberFormat(-0.25 * msize)
        PrintLine(5, "  0")
        PrintLine(5, "ENDTAB")
        PrintLine(5, "  0")
        ' The LAYER table has one entry per LayerArray element, each with a cleaned name, a color
        ' number and the CONTINUOUS linetype.
        PrintLine(5, "TABLE")
        PrintLine(5, "  2")
        PrintLine(5, "LAYER")
        PrintLine(5, " 70")
        ' Str puts a leading space before a positive number, so the padding right-aligns the layer
        ' count in six characters: 3 becomes "     3" and 12 becomes "    12".
        column = UBound(Drawings(drawingindex).LayerArray) + 1 'WRITE numofLayers
        If column > 9 Then
            sName = "   " & Str(column)
        Else
            sName = "    " & Str(column)
        End If
        PrintLine(5, sName)

        ' Sized like LayerArray, so that layer number j of any entity has its cleaned name at
        ' index j.
        ReDim DXFAcadLayerNames(0 To UBound(Drawings(drawingindex).LayerArray))
        For j = 0 To UBound(Drawings(drawingindex).LayerArray)
            PrintLine(5, "  0")
            PrintLine(5, "LAYER")

            PrintLine(5, "  2")

            ' Leading spaces are dropped before bad characters become dashes, so the layer name "
            ' Walls A" is written as "Walls-A".
            sName = LTrim(Drawings(drawingindex).LayerArray(j).layername)
            Call strDXF(sName) 'Change bad characters to dashes
            DXFAcadLayerNames(j) = sName
            PrintLine(5, sName)

            PrintLine(5, " 70")
            PrintLine(5, "    64")

            PrintLine(5, " 62")

            Dim LColor As System.Drawing.Color
            ' layercolor holds a packed ARGB integer, the same form the import stores with ToArgb.
            ' The nearest table entry by summed channel difference becomes the layer's color
            ' number.
            LColor = System.Drawing.Color.FromArgb(Drawings(drawingindex).LayerArray(j).layercolor)
            column = ClosestACI(LColor)

            ' Right-aligns the color number in six characters: 7 becomes "     7", because Str
            ' already adds one leading space.
            sName = Right$("     " & Str(column), 6)
            PrintLine(5, sName)

            PrintLine(5, "  6")

            PrintLine(5, "CONTINUOUS")
        Next j

        PrintLine(5, "  0")
        PrintLine(5, "ENDTAB")
        PrintLine(5, "  0")
        PrintLine(5, "ENDSEC")

        PrintLine(5, "  0")
        ' In the BLOCKS section, each figure (kind 6) becomes a BLOCK holding its members at their
        ' own drawing coordinates, and those member rows are marked so ENTITIES skips them.
        PrintLine(5, "SECTION")
        PrintLine(5, "  2")
        PrintLine(5, "BLOCKS")

        objcount = 0
        ' Covers rows 0 to the top of ObjectArray, so member row numbers can index it directly.
        ReDim b_array(UBound(Drawings(drawingindex).ObjectArray)) 'set up boolean array

        ' Row 0 is skipped because outputspiral overwrites it as scratch while writing.
        For p = 1 To UBound(Drawings(drawingindex).ObjectArray)
            If Drawings(drawingindex).ObjectArray(CInt(p)).kc = 6 Then
                ' Writes the BLOCK header with the name from MakeFigName(row, drawingindex). The
                ' INSERT in ENTITIES rebuilds the same name with the other overload, from the same
                ' FontName and row.
                Call outputfigure(CInt(p), b, drawingindex)

                ' figobj is reset to one element before each call, so no rows of the previous
                ' figure remain in it.
                ReDim figobj(0) : GetFigureObjects(0, drawingindex, CInt(p), figobj)

                For i = 1 To figobj(0)

                    ' DoEvents every 100 objects keeps the window responsive. objcount carries
                    ' over into the ENTITIES pass.
                    If (objcount Mod 100) = 0 Then Application.DoEvents()
                    objcount = objcount + 1
                    member = figobj(i)
                    ' j is the member's layer index, used to pick its name from DXFAcadLayerNames.
                    j = Drawings(drawingindex).ObjectArray(CInt(member)).layer
                    Select Case Drawings(drawingindex).ObjectArray(CInt(member)).kc
                        Case 1
                            Call outputline(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)

                        Case 2
                            Call outputcircle(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)

                        Case 3
                            Call outputspiral(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)

                        Case 4
                            Call outputpoint(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)

                        Case 5
                            Call outputtext(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)
                    End Select
                    ' The row is marked even when its kind has no writer above, so the member
                    ' never appears again in ENTITIES.
                    b_array(CInt(member)) = True
                Next
                ' Closes the block opened by outputfigure for this figure.
                PrintLine(5, "  0")
                PrintLine(5, "ENDBLK")
            End If
        Next

        PrintLine(5, "  0")
        PrintLine(5, "ENDSEC")

        'Output the Entitites section of information
        PrintLine(5, "  0")
        ' The ENTITIES section holds every row not already written inside a block. Each figure is
        ' represented here by an INSERT of its block.
        PrintLine(5, "SECTION")
        PrintLine(5, "  2")
        PrintLine(5, "ENTITIES")

        ' member is a Long and is converted with CInt at each use, so row numbers must fit an
        ' Integer.
        For member = 1 To UBound(Drawings(drawingindex).ObjectArray)

            ' Rows written inside a block are skipped here; everything else, including the figure
            ' rows themselves, is written.
            If b_array(CInt(member)) = False Then
                If (objcount Mod 100) = 0 Then Application.DoEvents()
                objcount = objcount + 1

                j = Drawings(drawingindex).ObjectArray(CInt(member)).layer
                Select Case Drawings(drawingindex).ObjectArray(CInt(member)).kc
                    Case 1
                        Call outputline(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)
                    Case 2
                        Call outputcircle(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)
                    Case 3
                        Call outputspiral(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)
                    Case 4
                        Call outputpoint(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)

                    Case 5
                        Call outputtext(drawingindex, CInt(member), b, boolStyleByObject, DXFAcadLayerNames, j)

                    ' A figure becomes an INSERT of its block at the origin, with scale 1 and no
                    ' rotation. This works because the block's members were written at their own
                    ' drawing coordinates around a base point of 0,0,0.
                    Case 6
                        PrintLine(5, "  0")
                        PrintLine(5, "INSERT")
                        PrintLine(5, "  8") 'Layer name
                        PrintLine(5, DXFAcadLayerNames(j))

                        ' Calls the (drawingindex, Long row) overload, which builds the same name
                        ' as the (row, drawingindex) overload used by outputfigure. For FontName
                        ' "Door 2" and row 15, both give "Door-215".
                        sName = MakeFigName(drawingindex, member)
                        PrintLine(5, "  2")
                        PrintLine(5, sName)
                        PrintLine(5, " 10") 'Insertion point
                        printAcadNumberFormat(0)
                        PrintLine(5, " 20")
                        printAcadNumberFormat(0)
                        ' The Z of the insertion point is written only when Z values are written
                        ' everywhere else, matching the block header.
                        If b = True Then

                            PrintLine(5, " 30")
                            printAcadNumberFormat(0)
                        End If
                        PrintLine(5, " 41") 'X scale factor
                        printAcadNumberFormat(1)
                        PrintLine(5, " 42") 'Y scale factor
                        printAcadNumberFormat(1)
                        PrintLine(5, " 50") 'Rotation angle
                        printAcadNumberFormat(0)
                End Select
            End If
        Next
        PrintLine(5, "  0")
        PrintLine(5, "ENDSEC")
        PrintLine(5, "  0")
        PrintLine(5, "EOF")

        ' FileClose without a file number closes every file opened with FileOpen, including number
        ' 5.
        FileClose()

        ' The name is changed only in the local ByVal copy, so the caller's string is unaffected.
        column = Len(dxffile)
        dxffile = Mid$(dxffile, 1, column - 3) & "CRW"
    End Sub

    '---------------------------------------------------------------------
    '								I M P O R T
    '---------------------------------------------------------------------
    Public Sub ReadDXF(ByVal drawingindex As Integer, ByRef cancelflag As Boolean)

        'This procedure imports a DXF file opened as file #3.

        Dim nCode As Integer
        ' Receives the codes skipped by ReadDxfZero, so that nCode keeps the last code the
        ' dispatcher acted on.
        Dim nTmpVal As Integer
        Dim sVal As String
        Dim nSectIdx As Integer
        ' True only while the BLOCKS section is read. The entity readers then store into
        ' objBlockObj instead of the drawing.
        Dim bBlockFlag As Boolean
        Dim nBlkColor As Integer
        Dim i As Integer

        Dim objTmp As ObjectType

        Dim thisobjectrow As Integer
        Dim nLayer As Integer
        Dim nStyle As Integer
        ' Set from the header variable $ANGDIR. When True, the start and end angles of each ARC
        ' are swapped on reading.
        Dim boolBlockRotCW As Boolean
        Dim sHandle As String = ""
        Dim v As String
        Dim block As String
        Dim blockx As Single
        Dim blocky As Single
        Dim blockz As Single
        Dim blocklayer As Integer
        Dim blockstyle As Integer
        Dim insertlayer As Integer
        ' Flags of the current POLYLINE from code 70. Bit 1 asks for a closing line from the last
        ' vertex back to the first.
        Dim nPolyFlag As Integer
        ' False until the first VERTEX of the current polyline has been read; dxfReadVertex uses
        ' it to tell the first vertex from later ones.
        Dim firstvertices As Boolean
        ' Position of the first vertex, kept so a closed polyline can draw its last line back to
        ' it.
        Dim firstx As Single
        Dim firsty As Single
        Dim firstz As Single
        Dim polylinelayer As Integer
        Dim polylinestyle As Integer

        Dim tmpstr As String
        ' Starts at 0, so the unit conversion loop calls DoEvents on its first row and then about
        ' every half second.
        Dim timestart As Single

        ' lTableCount counts entries between status updates, and lTableTotal is the running total
        ' shown in the status text.
        Dim lTableCount As Integer
        Dim lTableTotal As Integer
        Dim nStyleFlag As Integer
        Dim buflen As Integer
        Dim lclose As ObjectType

        Dim spiral_high As Single, spiral_low As Single
        Dim half As Single

        Dim scalex, scaley, plunge As Single
        Dim rot As Single
        Dim block_unit As ConvertUnits
        ' Value of the header variable $LUNITS. Cleanup uses it to decide whether the drawing
        ' units are set directly or asked for.
        Dim nLayerUnits As Integer
        Dim BlockConvertUnits As Integer
        Dim figobj() As Integer

        ' Resets the module state left by any earlier import, since every style, layer and block
        ' lookup below counts from scratch.
        ReDim figobj(0)
        dxfTotalLayers = 0 'reset layer count
        ReDim nLayerStyle(0)
        ReDim dxfStyles(1, 4)
        dxfTotalStyles = 0 'reset style count
        ReDim objBlock(0) 'reset block storage
        ReDim objBlockObj(0) 'reset block storage
        lBlockObjCnt = 0
        lBlockCnt = 0 'reinitialize counter for block

        'check to see if it's a DXF file
        Drawings(drawingindex).DrawScreen.Style = 0

        sVal = LineInput(3) 'should be SECTION
        ' Only the first nine characters, left-trimmed, are compared, so a line "  0" matches Case
        ' "0".
        Select Case LTrim(Left(sVal, 9))
            Case "SECTION"
            Case "0"
                sVal = LineInput(3) 'should follow 0
                If sVal = "SECTION" Then 'this is DXF file
                Else
                    FileClose(3) : cancelflag = True
                    PrintError("The File was not found or is not valid DXF format", "DXF Import", 0) : Exit Sub
                End If

            Case Else
                FileClose(3)
                cancelflag = True
                PrintError("The File was not found or is not valid DXF format", "DXF Import", 0)
                Exit Sub
        End Select

        ' Rows 0 to 10 of ObjectArray are reserved. SaveObjectFast raises thisobjectrow before
        ' storing, so the first imported object lands at row 11, and row 0 serves as scratch for
        ' EmbedInsertFig.
        ReDim Preserve Drawings(drawingindex).ObjectArray(10)
        thisobjectrow = 10

        ' With onerrflag set, any runtime error jumps to terr, which reports it and then still
        ' runs Cleanup.
        If onerrflag Then
            On Error GoTo terr
        End If

        ' Fills ACI for the color lookups in the LAYER table and sets the bad-character list used
        ' by strDXF.
        Call dxfInit()

        boolBlockRotCW = False
        bBlockFlag = False

        ' After the check, sVal holds "SECTION", so parsing starts by dispatching that value
        ' instead of reading a new line.
        sVal = Strings.Trim(sVal)
        If sVal <> "" Then GoTo SELECTSECTION

INPUTDXF:
        ' A nonzero nCode means the last group code read was not 0. Lines are then skipped up to
        ' the next code 0, whose value names the next item to dispatch.
        If nCode Then
            If Not ReadDxfZero(nTmpVal) Then GoTo Cleanup
        End If

        If Not ReadDxfLine(sVal) Then GoTo Cleanup

SELECTSECTION:
        'Decide from the input what we should do with it next.
        Select Case sVal

            Case "SECTION"
                nSectIdx = nSectIdx + 1
                ' The code after SECTION should be 2, whose value names the section. Otherwise
                ' nothing is dispatched, and the lines are passed over by the fall-through.
                If Not ReadDxfInt(nCode) Then GoTo Cleanup

                If nCode = 2 Then '2: Section "name"

                    If Not ReadDxfLine(sVal) Then GoTo Cleanup
                    Select Case sVal

                        Case "HEADER"

                            ToolSetup.Instruction = "Reading Header"
                            FormMain.Refresh()
                            ' The progress bar is set to fixed steps of 20, 40, 60 and 80 as
                            ' HEADER, TABLES, BLOCKS and ENTITIES begin.
                            Call ProgressbarVisible("Import DXF", 20)
                            'Read the header looking for some specific header variables.
                            Do
                                ' nCode is 9 or 0 at the top only when the previous pass stopped
                                ' on such a code. Any other value means the next line is a code
                                ' still to be read.
                                If nCode <> 9 And nCode <> 0 Then
                                    If Not ReadDxfInt(nCode) Then GoTo ENDSECTION
                                End If

                                If nCode = 9 Then

                                    If Not ReadDxfLine(sVal) Then GoTo ENDSECTION

                                    Select Case sVal

                                        Case "$ANGDIR"
                                            ' For $ANGDIR, a value of 1 under code 70 means
                                            ' clockwise, and any other value keeps
                                            ' counterclockwise.
                                            If ReadDxfInt(nCode) Then
                                                '70: 0=counterclockwise positive
                                                If nCode = 70 Then
                                                    If ReadDxfInt(nTmpVal) Then
                                                        If nTmpVal = 1 Then
                                                            boolBlockRotCW = True

                                                        Else
                                                            boolBlockRotCW = False

                                                        End If
                                                    End If
                                                End If
                                            End If

                                        Case "$LUNITS"
                                            ' Only the integer under code 70 is kept; its effect
                                            ' comes in Cleanup.
                                            If ReadDxfInt(nCode) Then
                                                If (nCode = 70) Then
                                                    If (ReadDxfInt(nTmpVal)) Then nLayerUnits = nTmpVal
                                                End If
                                            End If

                                        Case Else
                                            ' Unknown header variables are skipped pair by pair
                                            ' until code 0 or 9. That leaves nCode at that code
                                            ' for the test at the loop top.
                                            Do
                                                If Not ReadDxfInt(nCode) Then Exit Do
                                                Select Case nCode
                                                    'until we find another section, variable
                                                    'or the end of the section or file.
                                                    Case 0, 9
                                                        Exit Do

                                                    Case Else
                                                        If Not ReadDxfLine(sVal) Then Exit Do
                                                End Select
                                            Loop

                                    End Select 'Select Case sVal

                                ElseIf nCode = 0 Then '0 Denotes Section

                                    ' A code 0 inside HEADER is followed by ENDSEC or EOF; either
                                    ' ends the header through ENDSECTION.
                                    If Not ReadDxfLine(sVal) Then GoTo ENDSECTION
                                    Select Case sVal

                                        Case "ENDSEC" : GoTo ENDSECTION 'entire section

                                        Case "EOF" : GoTo ENDSECTION 'entire file
                                    End Select
                                End If
                            Loop


                        Case "TABLES"

                            ' The code after TABLES should be 0. The table loop then reads its
                            ' value, TABLE, on the first pass without skipping.
                            If Not ReadDxfInt(nCode) Then GoTo Cleanup

                            If nCode = 0 Then

                                ' Starting at 99 makes the first entry update the status line at
                                ' once, because the counter reaches 100 on its first increment.
                                lTableCount = 99
                                lTableTotal = 0

                                Call ProgressbarVisible("Import DXF", 40)
                                Do
                                    If nCode Then If Not ReadDxfZero(nTmpVal) Then Exit Do

                                    If Not ReadDxfLine(sVal) Then Exit Do
                                    Select Case sVal
                                        'until we find another section, variable
                                        'or the end of the section or file.
                                        Case "TABLE"

                                            ' Forces ReadDxfZero on the next pass to skip the
                                            ' table's header pairs up to the first entry's code 0.
                                            ' ReadDxfZero reads every line as an integer, values
                                            ' included, and stops at the first one that equals 0.
                                            nCode = 1

                                            Do
                                                lTableCount = lTableCount + 1
                                                If lTableCount >= 100 Then
                                                    ToolSetup.Instruction = "Reading Tables " & lTableTotal.ToString
                                                    FormMain.Refresh()
                                                    Application.DoEvents()

                                                    lTableCount = 0
                                                    lTableTotal = lTableTotal + 100
                                                End If

                                                If nCode Then If Not ReadDxfZero(nTmpVal) Then Exit Do
                                                If Not ReadDxfLine(sVal) Then Exit Do


                                                Select Case sVal 'LAYER-TABLE

                                                    Case "LTYPE"
                                                        ' Each LTYPE entry adds one dxfStyles column and one
                                                        ' StyleArray element at the same index, so a style's
                                                        ' index is its position in the table.
                                                        ReDim Preserve dxfStyles(1, dxfTotalStyles)
                                                        ReDim Preserve Drawings(drawingindex).StyleArray(dxfTotalStyles)

                                                        Do
                                                            ' Reads the entry's pairs until the next code 0.
                                                            ' That leaves nCode at 0, so the next pass reads the
                                                            ' following value directly.
                                                            If Not ReadDxfInt(nCode) Then Exit Do
                                                            Select Case nCode
                                                                'until we find another section, variable
                                                                'or the end of the section or file.
                                                                Case 0 'end of block
                                                                    Exit Do

                                                                Case 2
                                                                    If Not ReadDxfLine(sVal) Then Exit Do
                                                                    dxfStyles(0, dxfTotalStyles) = sVal

                                                                Case 73
                                                                    If Not ReadDxfInt(nStyleFlag) Then Exit Do

                                                                Case Else
                                                                    If Not ReadDxfLine(sVal) Then Exit Do

                                                            End Select
                                                        Loop
                                                        ' Each imported style gets width 1, solid type 2 and
                                                        ' a display index equal to its position in the
                                                        ' table.
                                                        Drawings(drawingindex).StyleArray(dxfTotalStyles).StyleName = dxfStyles(0, dxfTotalStyles)
                                                        Drawings(drawingindex).StyleArray(dxfTotalStyles).DisplayIndex = CShort(dxfTotalStyles)
                                                        Drawings(drawingindex).StyleArray(dxfTotalStyles).StyleWidth = 1
                                                        Drawings(drawingindex).StyleArray(dxfTotalStyles).StyleSolidType = 2

                                                        ' Known names map to fixed style codes, with HIDDEN
                                                        ' and PHANTOM sharing code 4. Any other name falls
                                                        ' back on the code 73 value: for example, 3 gives
                                                        ' style 3 and 4 gives style 2.
                                                        Select Case UCase(dxfStyles(0, dxfTotalStyles))
                                                            Case "DASHED" : dxfStyles(1, dxfTotalStyles) = "1" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 1
                                                            Case "DOT" : dxfStyles(1, dxfTotalStyles) = "2" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 2

                                                            Case "DASHDOT" : dxfStyles(1, dxfTotalStyles) = "3" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 3

                                                            Case "HIDDEN", "PHANTOM" : dxfStyles(1, dxfTotalStyles) = "4" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 4

                                                            Case "CONTINUOUS" : dxfStyles(1, dxfTotalStyles) = "0" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 0 : Drawings(drawingindex).StyleArray(dxfTotalStyles).StyleWidth = 1 : Drawings(drawingindex).StyleArray(dxfTotalStyles).StyleSolidType = 2

                                                            Case Else
                                                                Select Case nStyleFlag
                                                                    Case 0 : dxfStyles(1, dxfTotalStyles) = "0" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 0
                                                                    Case 1 : dxfStyles(1, dxfTotalStyles) = "1" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 1
                                                                    Case 2 : dxfStyles(1, dxfTotalStyles) = "2" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 2
                                                                    Case 3 : dxfStyles(1, dxfTotalStyles) = "3" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 3
                                                                    Case 4 : dxfStyles(1, dxfTotalStyles) = "2" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 2 'otherwise hidden lines
                                                                    Case Else : dxfStyles(1, dxfTotalStyles) = "0" : Drawings(drawingindex).StyleArray(dxfTotalStyles).LineStyle = 0
                                                                End Select

                                                        End Select

                                                        ' The count rises only after the entry is stored, so
                                                        ' it always equals the number of usable columns.
                                                        dxfTotalStyles = dxfTotalStyles + 1

                                                    Case "LAYER"
                                                        ' Each LAYER entry appends one layer, whose index is
                                                        ' its position in the table. dxfMakeLayer later
                                                        ' returns that index for entities that name the
                                                        ' layer.
                                                        ReDim Preserve Drawings(drawingindex).LayerArray(dxfTotalLayers)
                                                        ReDim Preserve nLayerStyle(0 To dxfTotalLayers)
                                                        Do
                                                            If Not ReadDxfInt(nCode) Then Exit Do
                                                            Select Case nCode
                                                                'until we find another section, variable
                                                                'or the end of the section or file.
                                                                Case 0
                                                                    Exit Do

                                                                Case 2
                                                                    If Not ReadDxfLine(sVal) Then Exit Do
                                                                    ' A layer gets its name, a display index equal to
                                                                    ' its position, no parent (-1) and visibility 1 as
                                                                    ' soon as its name is read.
                                                                    Drawings(drawingindex).LayerArray(dxfTotalLayers).layername = sVal
                                                                    Drawings(drawingindex).LayerArray(dxfTotalLayers).DisplayIndex = CShort(dxfTotalLayers)
                                                                    Drawings(drawingindex).LayerArray(dxfTotalLayers).Parent = -1
                                                                    Drawings(drawingindex).LayerArray(dxfTotalLayers).Visible = 1
                                                                Case 6
                                                                    ' dxfMakeStyle reads the linetype name and returns
                                                                    ' its column in dxfStyles, or 0 if the name is not
                                                                    ' listed, so layers must follow the LTYPE table to
                                                                    ' match.
                                                                    Call dxfMakeStyle(nStyle)
                                                                    nLayerStyle(dxfTotalLayers) = nStyle

                                                                Case 62 'color
                                                                    If Not ReadDxfInt(nBlkColor) Then Exit Do

                                                                    ' BkgContrast replaces an out-of-range color number,
                                                                    ' or one too close to the background, with one at
                                                                    ' least 100 away from the background color.
                                                                    nBlkColor = BkgContrast(nBlkColor)
                                                                    'Locate color in RGB table
                                                                    Dim lTmp As System.Drawing.Color
                                                                    ' The color is stored as packed ARGB, the same form
                                                                    ' WriteDXF reads back with Color.FromArgb.
                                                                    lTmp = System.Drawing.Color.FromArgb(ACI(nBlkColor).Red, ACI(nBlkColor).Green, ACI(nBlkColor).Blue)
                                                                    Drawings(drawingindex).LayerArray(dxfTotalLayers).layercolor = lTmp.ToArgb

                                                                Case Else
                                                                    If Not ReadDxfLine(sVal) Then Exit Do
                                                            End Select
                                                        Loop

                                                        ' The count rises after the entry's pairs are read,
                                                        ' so a following entry cannot overwrite it.
                                                        dxfTotalLayers = dxfTotalLayers + 1

                                                    ' ENDTAB ends one table. The outer loop then reads
                                                    ' the next TABLE, or ENDSEC to leave the section.
                                                    Case "ENDTAB" : Exit Do

                                                    Case "ENDSEC" : Exit Do
                                                    Case "EOF" : Exit Do
                                                End Select  'layer-table

                                            Loop 'LTYPE LAYER ENDTAB ENDSEC EOF

                                        Case "ENDSEC" : Exit Do
                                        Case "EOF" : Exit Do
                                    End Select

                                Loop Until sVal = "ENDSEC" Or sVal = "EOF" 'TABLES

                            End If

                        Case "BLOCKS"
                            ' From here to the end of the section, every entity reader stores into
                            ' objBlockObj through dxfSaveBlockFigure instead of into the drawing.
                            bBlockFlag = True

                            If Not ReadDxfInt(nCode) Then GoTo Cleanup
                            If nCode = 0 Then  'ok we know it's BLOCKS

                                Call ProgressbarVisible("Import DXF", 60)

                                'What can we expect here?
                                'Expect the terms BLOCK...ENDBLK and all pertinent variables
                                'that fall in between to start and end each block
                                'Cases included here are
                                'BLOCK...EOF, BLOCK...ENDSEC, BLOCK ENDBLK...EOF or ENDSEC
                                Do
                                    ' The first pass follows the code 0 already read after BLOCKS,
                                    ' so its value is read directly.
                                    If nCode Then If Not ReadDxfZero(nTmpVal) Then Exit Do
                                    If Not ReadDxfLine(sVal) Then Exit Do

                                    Select Case sVal

                                        Case "BLOCK"
                                            'Begin new block in DXF file
                                            blockstyle = -1
                                            blocklayer = 0
                                            ' Like an entity, the block header starts with no
                                            ' linetype (-1, use the layer's) on layer 0.
                                            nStyle = -1 : nLayer = 0
                                            ' The block name starts empty, so a code 3 name is
                                            ' used only when no code 2 name came before it.
                                            v = ""

                                            'General idea of process:
                                            'for each block in DXF file, create a block in CAD, then
                                            'read the DXF file and import each block one figure at a time.

                                            Do
                                                ' The BLOCK header's pairs are read until code 0,
                                                ' which introduces the first entity of the block.
                                                If Not ReadDxfInt(nCode) Then Exit Do
                                                Select Case nCode

                                                    Case 0
                                                        Exit Do
                                                    Case 5 'handle
                                                        If Not ReadDxfLine(sHandle) Then Exit Do
                                                    Case 6 'linetype name (refers to the LTYPE table)
                                                        Call dxfMakeStyle(nStyle)
                                                    Case 8 'layer name
                                                        Call dxfMakeLayer(drawingindex, nLayer)
                                                    Case 2 'block name
                                                        If Not ReadDxfLine(v) Then Exit Do
                                                    Case 3 'block name
                                                        If Not ReadDxfLine(sVal) Then Exit Do
                                                        'Only use it if no name was given yet
                                                        If v = "" Then v = sVal
                                                    Case 10 ' X insertion point
                                                        If Not ReadDxfDbl(blockx) Then Exit Do
                                                    Case 20 ' Y insertion point
                                                        If Not ReadDxfDbl(blocky) Then Exit Do
                                                    Case 30 '  Z insertion point
                                                        If Not ReadDxfDbl(blockz) Then Exit Do
                                                    Case Else
                                                        If Not ReadDxfLine(sVal) Then Exit Do
                                                End Select
                                            Loop

                                            ' Kept so that each entity of the block starts from
                                            ' the block header's layer and linetype, whatever the
                                            ' previous entity set.
                                            blockstyle = nStyle
                                            blocklayer = nLayer

                                            ' The new block gets the next index from 1. The array
                                            ' grows with 100 spare slots, so it is rarely regrown.
                                            lBlockCnt = lBlockCnt + 1

                                            If lBlockCnt > UBound(objBlock) Then ReDim Preserve objBlock(0 To lBlockCnt + 100) 'First number is the block number

                                            ' The header is stored as a figure (kind 6) with an
                                            ' empty member list. dxfSaveBlockFigure fills the
                                            ' member list as the block's entities are read.
                                            objBlock(lBlockCnt).kc = 6
                                            objBlock(lBlockCnt).FontName = v
                                            objBlock(lBlockCnt).text = ""
                                            objBlock(lBlockCnt).x2 = blockx
                                            objBlock(lBlockCnt).y2 = blocky
                                            objBlock(lBlockCnt).z2 = blockz

                                            ' Restarts the status counter for each block, so the
                                            ' first entity of a block updates the status line.
                                            lTableCount = 99
                                            lTableTotal = 0
                                            'Insert the inner figures of the outer block
                                            Do 'until AutoCAD Command ENDBLK

                                                lTableCount = lTableCount + 1
                                                If lTableCount >= 100 Then
                                                    ToolSetup.Instruction = "Reading Block: " & v & " " & lTableTotal.ToString
                                                    FormMain.Refresh()
                                                    Application.DoEvents()

                                                    lTableCount = 0
                                                    lTableTotal = lTableTotal + 100
                                                End If

                                                'restore layer and linetype
                                                nLayer = blocklayer
                                                nStyle = blockstyle

                                                ' The entity readers stop after reading code 0,
                                                ' which leaves nCode at 0, so the value after it is
                                                ' read directly here.
                                                If nCode Then If Not ReadDxfZero(nTmpVal) Then Exit Do
                                                ' If the value matches no reader, nCode stays 1
                                                ' until Case Else reads through to the next code 0.
                                                nCode = 1
                                                If Not ReadDxfLine(sVal) Then Exit Do

' The polyline handling jumps here with sVal already holding the value that ended the vertex list,
' so that value is dispatched without reading another line.
BLOCKFIGS:
                                                Select Case sVal

                                                    Case "LINE"
                                                        Call dxfReadLine(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal)

                                                    Case "ARC", "CIRCLE"
                                                        Call dxfReadArc(drawingindex, nCode, nStyle, nLayer, boolBlockRotCW, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal)

                                                    Case "POINT"
                                                        Call dxfReadPoint(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal)

                                                    Case "TEXT", "ATTRIB"
                                                        Call dxfReadText(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal)

                                                    ' A nested INSERT is stored as a member of the
                                                    ' current block with kind 6. EmbedInsertFig resolves
                                                    ' it by name only when the outer block is placed.
                                                    Case "INSERT"  'used for placing blocks into the drawing
                                                        scalex = 1
                                                        scaley = 1
                                                        rot = 0
                                                        plunge = 1
                                                        blockx = 0
                                                        blocky = 0
                                                        blockz = 0
                                                        block = ""
                                                        spiral_high = 0
                                                        spiral_low = 0
                                                        half = 0
                                                        insertlayer = nLayer
                                                        Do 'until we find the end of the block
                                                            'until we find another section, variable
                                                            'or the end of the section or file.
                                                            If Not ReadDxfInt(nCode) Then Exit Do

                                                            Select Case nCode
                                                                Case 0
                                                                    Exit Do

                                                                Case 2 'Block name
                                                                    If Not ReadDxfLine(block) Then Exit Do
                                                                Case 5 'Block Handle
                                                                    If Not ReadDxfLine(sHandle) Then Exit Do
                                                                Case 8 'Layer name
                                                                    Call dxfMakeLayer(drawingindex, nLayer)
                                                                Case 10 ' X insertion point
                                                                    If Not ReadDxfDbl(blockx) Then Exit Do

                                                                Case 20 ' Y insertion point
                                                                    If Not ReadDxfDbl(blocky) Then Exit Do
                                                                Case 30 '  Z insertion point
                                                                    If Not ReadDxfDbl(blockz) Then Exit Do
                                                                Case 41 'X scale
                                                                    If Not ReadDxfDbl(scalex) Then Exit Do
                                                                Case 42  'Y scale
                                                                    If Not ReadDxfDbl(scaley) Then Exit Do
                                                                Case 43  'Z scale
                                                                    If Not ReadDxfDbl(plunge) Then Exit Do
                                                                Case 50 'rotation angle
                                                                    If Not ReadDxfDbl(rot) Then Exit Do
                                                                    rot = rot * 0.017453293 'convert to radians
                                                                Case 210 'extrusion direction
                                                                    If Not ReadDxfDbl(spiral_high) Then Exit Do
                                                                Case 220 'extrusion direction
                                                                    If Not ReadDxfDbl(spiral_low) Then Exit Do
                                                                Case 230 'extrusion direction
                                                                    If Not ReadDxfDbl(half) Then Exit Do
                                                                Case Else
                                                                    If Not ReadDxfLine(sVal) Then Exit Do
                                                            End Select
                                                        Loop

                                                        'Store the inserted block as a figure of the current block
                                                        If block <> "" Then
                                                            ' text carries the inserted block's name here, while
                                                            ' x2, y2 and z2 carry the scale factors and Rotation
                                                            ' carries the angle in radians.
                                                            objTmp.kc = 6
                                                            objTmp.text = block
                                                            objTmp.layer = CShort(nLayer)
                                                            objTmp.x1 = blockx
                                                            objTmp.y1 = blocky
                                                            objTmp.z1 = blockz

                                                            objTmp.x2 = scalex
                                                            objTmp.y2 = scaley
                                                            objTmp.z2 = plunge
                                                            objTmp.Rotation = rot
                                                            dxfSaveBlockFigure(objTmp)
                                                        End If

                                                        insertlayer = nLayer

                                                    ' Reads the POLYLINE header, then takes VERTEX
                                                    ' entities one by one until some other value ends
                                                    ' the sequence.
                                                    Case "POLYLINE"
                                                        Call dxfReadPolyline(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal, nPolyFlag, firstvertices, polylinelayer, polylinestyle)
                                                        Do
                                                            If nCode Then If Not ReadDxfZero(nTmpVal) Then Exit Do
                                                            If Not ReadDxfLine(sVal) Then Exit Do
                                                            ' Each VERTEX after the first stores one line from
                                                            ' the previous vertex to the new one; the first
                                                            ' vertex only records its position.
                                                            If sVal = "VERTEX" Then
                                                                Call dxfReadVertex(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal, firstvertices, polylinelayer, polylinestyle, firstx, firsty, firstz)
                                                            ElseIf nPolyFlag And 1 Then
                                                                'The close polyline flag has been sent so draw the
                                                                'missing last line drawn in AutoCAD's close command.
                                                                lclose.x1 = firstx : lclose.y1 = firsty : lclose.z1 = firstz : lclose.kc = 1
                                                                ' l.x2 to l.z2 still hold the last vertex read, as
                                                                ' dxfReadVertex leaves them. Vertices (0,0), (10,0)
                                                                ' and (10,5) with bit 1 set give lines between (0,0)
                                                                ' and (10,0), between (10,0) and (10,5), and the
                                                                ' closing line between (0,0) and (10,5).
                                                                lclose.x2 = l.x2 : lclose.y2 = l.y2 : lclose.z2 = l.z2
                                                                lclose.layer = l.layer : lclose.Style = l.Style
                                                                If bBlockFlag Then
                                                                    objTmp = lclose
                                                                    dxfSaveBlockFigure(objTmp)
                                                                Else
                                                                    SaveObjectFast(drawingindex, lclose, thisobjectrow)
                                                                End If
                                                                ' The value that ended the vertices is dispatched as
                                                                ' a new entity. An unknown value, such as SEQEND, is
                                                                ' read through to its next code 0 by Case Else.
                                                                GoTo BLOCKFIGS
                                                            Else
                                                                GoTo BLOCKFIGS
                                                            End If
                                                        Loop

                                                    ' ENDBLK ends the current block. Its own pairs are
                                                    ' read up to code 0, and the jump to ENDBLOCKS lets
                                                    ' the outer loop read the next BLOCK or ENDSEC.
                                                    Case "ENDBLK"
                                                        Do
                                                            If Not ReadDxfInt(nCode) Then GoTo ENDBLOCKS
                                                            Select Case nCode
                                                                Case 0 : GoTo ENDBLOCKS
                                                                Case 5
                                                                    If Not ReadDxfLine(sHandle) Then GoTo ENDBLOCKS
                                                                Case Else
                                                                    If Not ReadDxfLine(sVal) Then GoTo ENDBLOCKS
                                                            End Select
                                                        Loop
                                                    Case "ENDSEC" : GoTo ENDBLOCKS 'entire section
                                                    Case "EOF" : GoTo ENDBLOCKS 'entire file

                                                    ' Entities with no reader are read pair by pair up
                                                    ' to the next code 0 and dropped; only their handle
                                                    ' is kept.
                                                    Case Else
                                                        Do
                                                            If Not ReadDxfInt(nCode) Then Exit Do
                                                            Select Case nCode
                                                                'until we find another section, variable
                                                                'or the end of the section or file.
                                                                Case 0
                                                                    Exit Do

                                                                Case 5
                                                                    If Not ReadDxfLine(sHandle) Then Exit Do
                                                                Case Else
                                                                    If Not ReadDxfLine(sVal) Then Exit Do

                                                            End Select
                                                        Loop

                                                End Select 'Select Case sVal

                                            Loop

                                        Case "ENDSEC" : Exit Do
                                        Case "EOF" : Exit Do

                                    End Select
' Reached by GoTo from inside the block loop. The loop condition then decides whether more blocks
' follow or the section has ended.
ENDBLOCKS:
                                Loop Until sVal = "ENDSEC" Or sVal = "EOF" 'outer loop that includes BLOCK ENDBLOCK

                            End If
                            ' Entities read after this point go into the drawing itself.
                            bBlockFlag = False

                        Case "ENTITIES"

                            ' nCode 1 makes the first pass skip ahead to the code 0 that
                            ' introduces the first entity.
                            nCode = 1
                            lTableCount = 99
                            lTableTotal = 0
                            Do

                                ' Called on every entity; the progress bar stays at 80 for the
                                ' whole section.
                                Call ProgressbarVisible("Import DXF", 80)

                                lTableCount = lTableCount + 1
                                If lTableCount >= 100 Then
                                    ToolSetup.Instruction = "Reading Entities " & lTableTotal.ToString
                                    FormMain.Refresh()
                                    Application.DoEvents()

                                    lTableCount = 0
                                    lTableTotal = lTableTotal + 100
                                End If

                                ' Each entity starts with no linetype of its own (-1, use the
                                ' layer's) and on layer 0, unless its own codes 6 and 8 say
                                ' otherwise.
                                nStyle = -1
                                nLayer = 0

                                ' After a reader has consumed code 0, nCode is 0, so no skipping
                                ' is needed before the next value.
                                If nCode Then If Not ReadDxfZero(nTmpVal) Then Exit Do
                                nCode = 1
                                If Not ReadDxfLine(sVal) Then Exit Do
outputenties:
                                Select Case sVal
                                    Case "LINE"
                                        Call dxfReadLine(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal)

                                    Case "ARC", "CIRCLE"
                                        Call dxfReadArc(drawingindex, nCode, nStyle, nLayer, boolBlockRotCW, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal)

                                    Case "POINT"
                                        Call dxfReadPoint(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal)

                                    Case "TEXT", "ATTRIB"
                                        Call dxfReadText(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal)

                                    ' Same polyline handling as in BLOCKS, but the lines go into
                                    ' the drawing through SaveObjectFast, and the ending value is
                                    ' re-dispatched at outputenties.
                                    Case "POLYLINE"
                                        Call dxfReadPolyline(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal, nPolyFlag, firstvertices, polylinelayer, polylinestyle)
                                        Do
                                            If nCode Then If Not ReadDxfZero(nTmpVal) Then Exit Do

                                            If Not ReadDxfLine(sVal) Then Exit Do

                                            If sVal = "VERTEX" Then
                                                Call dxfReadVertex(drawingindex, nCode, nStyle, nLayer, bBlockFlag, objTmp, lBlockObjCnt, objBlockObj, thisobjectrow, sHandle, sVal, firstvertices, polylinelayer, polylinestyle, firstx, firsty, firstz)
                                            ElseIf nPolyFlag And 1 Then
                                                'The close polyline flag has been sent so draw the
                                                'missing last line drawn in AutoCAD's close command.
                                                lclose.x1 = firstx
                                                lclose.y1 = firsty
                                                lclose.z1 = firstz
                                                lclose.kc = 1
                                                lclose.x2 = l.x2
                                                lclose.y2 = l.y2
                                                lclose.z2 = l.z2
                                                lclose.layer = l.layer
                                                lclose.Style = l.Style
                                                If bBlockFlag Then
                                                    objTmp = lclose
                                                    dxfSaveBlockFigure(objTmp)
                                                Else
                                                    SaveObjectFast(drawingindex, lclose, thisobjectrow)
                                                End If
                                                GoTo outputenties
                                            Else
                                                GoTo outputenties
                                            End If
                                        Loop

                                    ' The block named by code 2 is placed with its own insertion
                                    ' point, scales and rotation. Defaults are scale 1, rotation 0
                                    ' and the origin.
                                    Case "INSERT"  'used for placing blocks into the drawing
                                        scalex = 1
                                        scaley = 1
                                        rot = 0
                                        plunge = 1
                                        blockx = 0
                                        blocky = 0
                                        blockz = 0
                                        spiral_high = 0
                                        spiral_low = 0
                                        half = 0
                                        block = ""
                                        Do 'until we find the end of the block
                                            'until we find another section, variable
                                            'or the end of the section or file.
                                            If Not ReadDxfInt(nCode) Then Exit Do

                                            Select Case nCode
                                                Case 0
                                                    Exit Do

                                                Case 2 'block name
                                                    If Not ReadDxfLine(block) Then Exit Do
                                                Case 5 'handle
                                                    If Not ReadDxfLine(sHandle) Then Exit Do
                                                Case 8 'layer name
                                                    Call dxfMakeLayer(drawingindex, nLayer)
                                                Case 10 ' X insertion point
                                                    If Not ReadDxfDbl(blockx) Then Exit Do
                                                Case 20 ' Y insertion point
                                                    If Not ReadDxfDbl(blocky) Then Exit Do
                                                Case 30 '  Z insertion point
                                                    If Not ReadDxfDbl(blockz) Then Exit Do
                                                Case 41 'X scale
                                                    If Not ReadDxfDbl(scalex) Then Exit Do
                                                Case 42  'Y scale
                                                    If Not ReadDxfDbl(scaley) Then Exit Do
                                                Case 43  'Z scale
                                                    If Not ReadDxfDbl(plunge) Then Exit Do
                                                Case 50 'rotation angle
                                                    If Not ReadDxfDbl(rot) Then Exit Do
                                                    rot = rot * 0.017453293 'convert to radians
                                                Case 210 'extrusion direction
                                                    If Not ReadDxfDbl(spiral_high) Then Exit Do
                                                Case 220 'extrusion direction
                                                    If Not ReadDxfDbl(spiral_low) Then Exit Do
                                                Case 230 'extrusion direction
                                                    If Not ReadDxfDbl(half) Then Exit Do
                                                Case Else
                                                    If Not ReadDxfLine(sVal) Then Exit Do

                                            End Select
                                        Loop

                                        'Place the stored block into the drawing as a figure
                                        If block = "" Then Exit Sub
                                        objTmp.kc = 6
                                        objTmp.text = block
                                        objTmp.layer = CShort(nLayer)
                                        objTmp.x1 = blockx
                                        objTmp.y1 = blocky
                                        objTmp.z1 = blockz

                                        objTmp.x2 = scalex
                                        objTmp.y2 = scaley
                                        objTmp.z2 = plunge
                                        objTmp.Rotation = rot
                                        ' The block is looked up by name among the stored blocks
                                        ' and copied into the drawing as a new figure. An unknown
                                        ' name or an empty block adds nothing.
                                        Call EmbedInsertFig(drawingindex, thisobjectrow, objTmp, objBlock, objBlockObj)

                                    ' ENDSEC and EOF both leave the section; ENDSECTION then
                                    ' continues reading unless the file has ended.
                                    Case "ENDSEC"
                                        GoTo ENDSECTION

                                    Case "EOF"
                                        GoTo ENDSECTION

                                    ' Entities of other types are read pair by pair up to the next
                                    ' code 0 and dropped.
                                    Case Else
                                        Do
                                            If Not ReadDxfInt(nCode) Then Exit Do

                                            Select Case nCode
                                                'until we find another section, variable
                                                'or the end of the section or file.
                                                Case 0 : Exit Do

                                                Case 5
                                                    If Not ReadDxfLine(sHandle) Then Exit Do
                                                Case Else
                                                    If Not ReadDxfLine(sVal) Then Exit Do
                                            End Select
                                        Loop

                                End Select

                            Loop
                        ' A section named EOF ends the import, like the EOF value below.
                        Case "EOF"
                            GoTo Cleanup
                    End Select
                End If

            Case "EOF"
                'we are done!
                GoTo Cleanup
        End Select

ENDSECTION:
        ' After a section, anything but EOF continues reading at INPUTDXF, while EOF falls through
        ' into Cleanup.
        If sVal <> "EOF" Then GoTo INPUTDXF

' Runs on normal end, on EOF and after errors. It clears block storage so a later import starts
' empty, but keeps ACI.
Cleanup:
        ReDim objBlock(0)
        ReDim objBlockObj(0)
        dxfBlocksInProgress.Clear()
        sDXFBadChars = ""

        ToolSetup.Instruction = "Converting units..."
        FormMain.Refresh()

        Call ProgressbarVisible("Import DXF", 80)

        ' $LUNITS 3 and 4 are the engineering and architectural formats, and both set the drawing
        ' to inches directly. For any other value, the ConvertUnits dialog is shown.
        Select Case nLayerUnits
            Case 3, 4
                ' We have enough information to set the
                ' drawing units.
                Drawings(drawingindex).DrawScreen.Units = DrawingUnits.UnitsInch
            Case Else
                ' We need to ask the user.
                block_unit = New ConvertUnits
                block_unit.ShowDialog()
        End Select

        tmpstr = ""

        ' An escape during the dialog clears endflag and skips conversion, leaving coordinates as
        ' read.
        If endflag = 1 Then
            endflag = 0 'User hit ESC
        ElseIf Drawings(drawingindex).DrawScreen.Units > 1 Then

            ' A units setting above 1 means coordinates are converted. Each object from row 10 on
            ' has its position and box fields converted in place.
            BlockConvertUnits = Drawings(drawingindex).DrawScreen.Units

            ToolSetup.Instruction = "Converting Units"
            FormMain.Refresh()
            For i = 10 To UBound(Drawings(drawingindex).ObjectArray)

                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).bx1, Drawings(drawingindex).ObjectArray(i).bx1)
                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).bx2, Drawings(drawingindex).ObjectArray(i).bx2)
                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).by1, Drawings(drawingindex).ObjectArray(i).by1)
                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).by2, Drawings(drawingindex).ObjectArray(i).by2)

                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).x1, Drawings(drawingindex).ObjectArray(i).x1)
                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).x2, Drawings(drawingindex).ObjectArray(i).x2)
                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).y1, Drawings(drawingindex).ObjectArray(i).y1)
                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).y2, Drawings(drawingindex).ObjectArray(i).y2)
                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).z1, Drawings(drawingindex).ObjectArray(i).z1)
                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).z2, Drawings(drawingindex).ObjectArray(i).z2)

                ' Beyond the shared fields, lines and arcs also convert x3 to z3, arcs convert
                ' their radius, spirals convert x3, and text converts its font size.
                Select Case Drawings(drawingindex).ObjectArray(i).kc

                    Case 1
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).x3, Drawings(drawingindex).ObjectArray(i).x3)
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).y3, Drawings(drawingindex).ObjectArray(i).y3)
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).z3, Drawings(drawingindex).ObjectArray(i).z3)

                    Case 2
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).x3, Drawings(drawingindex).ObjectArray(i).x3)
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).y3, Drawings(drawingindex).ObjectArray(i).y3)
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).z3, Drawings(drawingindex).ObjectArray(i).z3)
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).radius, Drawings(drawingindex).ObjectArray(i).radius)

                    Case 3
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).x3, Drawings(drawingindex).ObjectArray(i).x3)

                    Case 5
                        Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).ObjectArray(i).FontSize, Drawings(drawingindex).ObjectArray(i).FontSize)
                End Select

                ' Lets the window respond about twice a second during long conversions.
                If DateAndTime.Timer > timestart Then timestart = DateAndTime.Timer + 0.5 : Application.DoEvents()
            Next i

            ' Style offsets are converted from index 1 on.
            For i = 1 To UBound(Drawings(drawingindex).StyleArray)

                Call ConvertFromDrawingUnits(BlockConvertUnits, Drawings(drawingindex).StyleArray(i).Offset, Drawings(drawingindex).StyleArray(i).Offset)
            Next

        End If

        ' Position records each object's own row, from 10 on.
        For i = 10 To UBound(Drawings(drawingindex).ObjectArray)

            Drawings(drawingindex).ObjectArray(i).Position = i

        Next i

        ' Fits the view to the imported objects, using the size of the picture box.
        Call GetMaxScreen(0, drawingindex, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, Drawings(drawingindex).DrawScreen.CRScale, Drawings(drawingindex).DrawScreen.CornerX, Drawings(drawingindex).DrawScreen.CornerY, Drawings(drawingindex).DrawScreen.CornerZ)

        ' Refreshes the program's controls for the new drawing before the progress bar reaches
        ' 100.
        Call MasterControl(True)

        Call ProgressbarVisible("Import DXF", 100)

        Exit Sub
terr:
        ' Resume Cleanup continues at Cleanup, so the storage is cleared and the view refreshed
        ' even after an error.
        Call ErrorHandler(Err, buflen, "Read DXF") : Resume Cleanup

    End Sub

    '------------------------------------------------------------------
    '		S U B'S   U S E D   F O R   I M P O R T I N G   D X F
    '------------------------------------------------------------------
    Private Function CleanFigName(ByVal sName As String) As String
        Dim Pos As Integer

        ' Cuts off "_CRrow" and everything after it: "Door_CRrow12" becomes "Door", and a name
        ' without the marker is returned unchanged.
        Pos = InStr(sName, "_CRrow")
        If Pos > 0 Then
            CleanFigName = Left(sName, Pos - 1)
        Else
            CleanFigName = sName
        End If
    End Function

    'Saves an object
    Private Sub SaveObjectFast(ByVal drawingindex As Integer, ByVal ThisObject As ObjectType, ByRef NewObjectRow As Integer)

        ' With onerrflag2 set, runtime errors inside are skipped and execution continues with the
        ' next statement.
        If onerrflag2 = True Then
            On Error Resume Next
        End If

        ' The row is raised before storing, so NewObjectRow always names the last stored row.
        ' Callers pass in the last row already used.
        NewObjectRow = NewObjectRow + 1

        ' Grows with 500 spare rows, so regrowth happens only once every 500 objects.
        If UBound(Drawings(drawingindex).ObjectArray) < NewObjectRow Then
            ReDim Preserve Drawings(drawingindex).ObjectArray(0 To NewObjectRow + 500)
        End If

        ' Lines are stored with x1 no greater than x2. Swapping all three coordinates keeps the
        ' same segment, so (10,0)-(0,0) becomes (0,0)-(10,0).
        If ThisObject.kc = 1 And ThisObject.x1 > ThisObject.x2 Then
            Call TOMSWAP(ThisObject.x1, ThisObject.x2)
            Call TOMSWAP(ThisObject.y1, ThisObject.y2)
            Call TOMSWAP(ThisObject.z1, ThisObject.z2)
        End If

        Drawings(drawingindex).ObjectArray(NewObjectRow) = ThisObject

        ' GetMaxObjectSize writes the bounding box into bx1 to bz2 of the stored row.
        Call GetMaxObjectSize(FormMain.PictureBox1, drawingindex, NewObjectRow, Drawings(drawingindex).ObjectArray(NewObjectRow).bx1, Drawings(drawingindex).ObjectArray(NewObjectRow).by1, Drawings(drawingindex).ObjectArray(NewObjectRow).bz1, Drawings(drawingindex).ObjectArray(NewObjectRow).bx2, Drawings(drawingindex).ObjectArray(NewObjectRow).by2, Drawings(drawingindex).ObjectArray(NewObjectRow).bz2)

        ' The object's layer number indexes LayerArray directly, so it must be a layer that
        ' exists.
        Drawings(drawingindex).LayerArray(Drawings(drawingindex).ObjectArray(NewObjectRow).layer).Visible = 1

    End Sub
    'this is the same as makenewfigure except it only updates screen controls not necessary for reading in a dxf file.
    Public Sub MakeNewFigureFast(ByVal drawingindex As Integer, ByRef NewObjectRow As Integer)
        Dim ffig As ObjectType

        ' Uses the same 500-row growth as SaveObjectFast. ffig is a default ObjectType, so the new
        ' row starts cleared before being marked as a figure.
        NewObjectRow = NewObjectRow + 1
        If UBound(Drawings(drawingindex).ObjectArray) < NewObjectRow Then ReDim Preserve Drawings(drawingindex).ObjectArray(0 To NewObjectRow + 500)
        Drawings(drawingindex).ObjectArray(NewObjectRow) = ffig
        Drawings(drawingindex).ObjectArray(NewObjectRow).kc = 6
        Drawings(drawingindex).ObjectArray(NewObjectRow).x1 = 0
    End Sub

    'Places a stored block into the drawing as a new figure, including any
    'blocks nested in it. Returns the row of the new figure or 0.
    Private Function EmbedInsertFig(ByVal DrawingIndex As Integer, ByRef NewObjectRow As Integer, ByRef eo As ObjectType, ByRef objBlock() As ObjectType, ByRef objBlockObj() As ObjectType) As Integer
        Dim insx As Single, offx As Single, insy As Single, offy As Single, insz As Single, offz As Single
        Dim cx As Single, cy As Single
        Dim members() As Integer
        Dim result As Integer
        Dim figlayer As Integer
        Dim partindex As Long, memberrow As Long, nmembers As Long
        Dim k As Integer, blockindex As Integer, newfig As Integer
        Dim nparts As Long, partrow As Long
        Dim part As ObjectType
        Dim rot As Single
        ' The INSERT keeps the block's name in text, as ReadDXF stores it.
        Dim blockname As String = eo.text
        Dim memberlist As String

        ' Insertion point, scales and angle come from fields of eo as ReadDXF filled them: x1 to
        ' z1 hold the position, x2 to z2 the scales, and Rotation the angle in radians.
        insx = eo.x1
        insy = eo.y1
        insz = eo.z1
        Dim scalex As Single = eo.x2
        Dim scaley As Single = eo.y2
        Dim scalez As Single = eo.z2
        rot = eo.Rotation
        figlayer = eo.layer

        ' Linear search by name from index 1. When nothing matches, blockindex ends one past the
        ' upper bound.
        For blockindex = 1 To UBound(objBlock)
            If objBlock(blockindex).FontName = blockname Then Exit For
        Next

        ' Returns 0 for an unknown name, and for a block already being embedded higher up the
        ' chain of calls.
        If blockindex > UBound(objBlock) OrElse dxfBlocksInProgress.Contains(blockindex) Then
            result = 0
        Else
            ' Registered before any nested inserts are resolved, so a cycle back to this block is
            ' caught.
            dxfBlocksInProgress.Add(blockindex)
            ReDim members(0)
            ' GetObjects is given row 0, so the block is first copied into that scratch row. Its
            ' members are rows of objBlockObj, which GetObjects lists as they stand.
            Drawings(DrawingIndex).ObjectArray(0) = objBlock(blockindex)
            GetObjects(DrawingIndex, 0, members)
            nmembers = members(0)
            ' A block with no members yields no figure and returns 0.
            If nmembers = 0 Then
                result = 0
            Else
                ' A block header with its own layer overrides the layer of the INSERT.
                If objBlock(blockindex).layer > 0 Then figlayer = objBlock(blockindex).layer

                'First place the nested blocks
                memberlist = ""
                For k = 1 To CInt(nmembers)
                    part = objBlockObj(members(k))
                    If part.kc = 6 Then
                        ' A member on layer 0 takes the figure's layer: an INSERT on layer 3 puts
                        ' its layer 0 parts on layer 3, while a part on layer 5 stays there.
                        If part.layer = 0 Then part.layer = CShort(figlayer)
                        memberrow = EmbedInsertFig(DrawingIndex, NewObjectRow, part, objBlock, objBlockObj)
                        If memberrow > 0 Then memberlist = memberlist & Drawings(DrawingIndex).ObjectArray(CInt(memberrow)).text
                    End If
                Next

                ' The new figure row comes after all rows that the nested inserts have added.
                MakeNewFigureFast(DrawingIndex, NewObjectRow)
                newfig = NewObjectRow
                Drawings(DrawingIndex).ObjectArray(newfig) = objBlock(blockindex)
                ' The copied header keeps the block's base point in x2 to z2, and its name is
                ' cleaned of the "_CRrow" marker.
                Drawings(DrawingIndex).ObjectArray(newfig).FontName = CleanFigName(Drawings(DrawingIndex).ObjectArray(newfig).FontName)
                Drawings(DrawingIndex).ObjectArray(newfig).text = memberlist
                Drawings(DrawingIndex).ObjectArray(newfig).layer = CShort(figlayer)

                'Then the plain objects of the block
                For k = 1 To CInt(nmembers)
                    part = objBlockObj(members(k))
                    If part.kc <> 6 Then
                        If part.layer = 0 Then part.layer = CShort(figlayer)
                        SaveObjectFast(DrawingIndex, part, NewObjectRow)
                        AddToFigure2(DrawingIndex, NewObjectRow, newfig)
                    End If
                Next

                'Move, scale and rotate all the objects of the figure to the insertion point
                memberlist = Drawings(DrawingIndex).ObjectArray(newfig).text
                nparts = CLng(Len(memberlist) / 10)
                ' The offset moves the block's base point onto the insertion point: base (2,3)
                ' inserted at (10,10) gives an offset of (8,7).
                offx = insx - objBlock(blockindex).x2
                offy = insy - objBlock(blockindex).y2
                offz = insz - objBlock(blockindex).z2
                For partindex = 1 To nparts
                    partrow = CLng(Val(Left(memberlist, 10)))
                    memberlist = Right(memberlist, Len(memberlist) - 10)
                    part = Drawings(DrawingIndex).ObjectArray(CInt(partrow))
                    AddDxyToObject(part, offx, offy, offz)
                    ' Scaling runs only when both X and Y scales are nonzero and at least one
                    ' scale differs from 1. cx works out to insx times (1 - scalex), so insx 10
                    ' with scalex 2 gives -10.
                    If scalex <> 0 And scaley <> 0 And (scalex <> 1 Or scaley <> 1 Or scalez <> 1) Then
                        cx = CSng(insx * 2.0 / (-2.0 / scalex) + insx * 2.0 / 2.0)
                        cy = CSng(insy * 2.0 / (-2.0 / scaley) + insy * 2.0 / 2.0)
                        CalcMatrix(part, 1, 0, scalex, 0, 0, scaley, cx, cy, scalez, 0)
                    End If
                    ' The rotation is in radians. CalcMatrix receives twice the insertion point as
                    ' its center arguments.
                    If rot <> 0 Then
                        cx = CSng(insx * 2.0)
                        cy = CSng(insy * 2.0)
                        CalcMatrix(part, 3, rot, 0, 0, 0, 0, cx, cy, 0, 0)
                    End If
                    ' The moved part is written back to its own row, and its bounding box is then
                    ' recomputed from the new coordinates.
                    Drawings(DrawingIndex).ObjectArray(CInt(partrow)) = part
                    GetMaxObjectSize(FormMain.PictureBox1, DrawingIndex, CInt(partrow), Drawings(DrawingIndex).ObjectArray(CInt(partrow)).bx1, Drawings(DrawingIndex).ObjectArray(CInt(partrow)).by1, Drawings(DrawingIndex).ObjectArray(CInt(partrow)).bz1, Drawings(DrawingIndex).ObjectArray(CInt(partrow)).bx2, Drawings(DrawingIndex).ObjectArray(CInt(partrow)).by2, Drawings(DrawingIndex).ObjectArray(CInt(partrow)).bz2)
                Next
                ' Once every part has moved, the figure's bounding box is rebuilt from its
                ' members.
                UpdateFigureBoundingBox(DrawingIndex, newfig)
                result = newfig
            End If
            ' Removed again, so the same block can be inserted later at another place.
            dxfBlocksInProgress.Remove(blockindex)
        End If

        Return result
    End Function

    'Reads a line from the input file, trimmed of leading and
    'trailing white-space.
    Private Function ReadDxfLine(ByRef sVal As String) As Boolean

        ' Any error, such as reading past the end of the file, returns False. Callers treat False
        ' as the end of input.
        On Error GoTo L0
        sVal = LineInput(3)
        sVal = Strings.Trim(sVal)
        ReadDxfLine = True
        Exit Function

L0:
        ReadDxfLine = False

    End Function

    'Reads a line from the input file, trimmed of leading and
    'trailing white-space.
    Private Function ReadDxfStr(ByRef sVal As String) As Boolean

        ' Same as ReadDxfLine; both numeric readers go through it.
        ReadDxfStr = ReadDxfLine(sVal)
    End Function

    'Reads an integer value from the input file and checks it
    'for errors. Sets -32768 if the value is not a valid integer.
    'Returns False only if the line could not be read.
    Private Function ReadDxfInt(ByRef nVal As Integer) As Boolean
        Dim sVal As String
        Dim i As Integer
        Dim lAccuVal As Long

        sVal = ""
        ReadDxfInt = ReadDxfStr(sVal)
        ' Accepts only numeric text without a decimal point and shorter than seven characters.
        ' "1.5" and "1234567" both give -32768, yet the function still returns True because the
        ' line was read.
        If ReadDxfInt And IsNumeric(sVal) And InStr(sVal, ".") = 0 _
        And Len(sVal) < 7 Then
            'Make sure that we don't have some number followed by text.
            For i = 2 To Len(sVal)
                ' The scan starts at the second character, so a leading minus sign survives: "-5"
                ' stays -5.
                If Not IsNumeric(Mid(sVal, i, 1)) Then
                    sVal = Left(sVal, i - 1)
                    Exit For
                End If
            Next i
            lAccuVal = CLng(sVal)
            ' Values of 32768 and above become -32768, so they match no group code a caller tests
            ' for.
            If lAccuVal < 32768 Then
                nVal = CInt(lAccuVal)
            Else
                nVal = -32768
            End If
        Else
            nVal = -32768
        End If
    End Function

    'Reads a floating-point value from the input file and checks it
    'for errors. Sets -3.4E+38 if the value is not numeric.
    Private Function ReadDxfDbl(ByRef fVal As Single) As Boolean
        Dim sVal As String

        sVal = ""
        ReadDxfDbl = ReadDxfStr(sVal)
        ' Returns True whenever a line was read. A non-numeric value shows only as the sentinel in
        ' fVal.
        If ReadDxfDbl And IsNumeric(sVal) Then
            fVal = CSng(CDbl(sVal))
        Else
            fVal = -3.4E+38!
        End If
    End Function

    'Reads a single-precision value from the input file and checks it
    'for errors. Sets -3.4E+38 if the value is not numeric.
    Private Function ReadDxfSng(ByRef fVal As Single) As Boolean
        Dim sVal As Double

        ' Goes through ReadDxfDbl, so it returns the same success flag and sentinel.
        ReadDxfSng = ReadDxfDbl(sVal)
        fVal = sVal

    End Function

    'Prepares a DXF input file for reading a pair of (code,value) info.
    'Reads group codes until we run into a zero.
    Private Function ReadDxfZero(ByRef nVal As Integer) As Boolean

        ' Every line is read as an integer, values included, until one equals 0 or reading fails.
        ' The result is False only on failure.
        Do
            ReadDxfZero = ReadDxfInt(nVal)
        Loop Until Not ReadDxfZero Or nVal = 0
    End Function

    ''' <summary>
    ''' Fills ACI from fixed values for color numbers 0 to 255. dxfInit calls it before any color
    ''' lookup.
    ''' </summary>
    Sub initACI()

        ReDim ACI(0 To 256)

        ACI(0).Red = 0 : ACI(0).Green = 0 : ACI(0).Blue = 0
        ACI(1).Red = 255 : ACI(1).Green = 0 : ACI(1).Blue = 0
        ACI(2).Red = 255 : ACI(2).Green = 255 : ACI(2).Blue = 0
        ACI(3).Red = 0 : ACI(3).Green = 255 : ACI(3).Blue = 0
        ACI(4).Red = 0 : ACI(4).Green = 255 : ACI(4).Blue = 255
        ACI(5).Red = 0 : ACI(5).Green = 0 : ACI(5).Blue = 255
        ACI(6).Red = 255 : ACI(6).Green = 0 : ACI(6).Blue = 255
        ACI(7).Red = 255 : ACI(7).Green = 255 : ACI(7).Blue = 255
        ACI(8).Red = 128 : ACI(8).Green = 128 : ACI(8).Blue = 128
        ACI(9).Red = 192 : ACI(9).Green = 192 : ACI(9).Blue = 192
        ACI(10).Red = 255 : ACI(10).Green = 0 : ACI(10).Blue = 0
        ACI(11).Red = 255 : ACI(11).Green = 128 : ACI(11).Blue = 128
        ACI(12).Red = 166 : ACI(12).Green = 0 : ACI(12).Blue = 0
        ACI(13).Red = 166 : ACI(13).Green = 83 : ACI(13).Blue = 83
        ACI(14).Red = 128 : ACI(14).Green = 0 : ACI(14).Blue = 0
        ACI(15).Red = 128 : ACI(15).Green = 64 : ACI(15).Blue = 64
        ACI(16).Red = 77 : ACI(16).Green = 0 : ACI(16).Blue = 0
        ACI(17).Red = 77 : ACI(17).Green = 38 : ACI(17).Blue = 38
        ACI(18).Red = 38 : ACI(18).Green = 0 : ACI(18).Blue = 0
        ACI(19).Red = 38 : ACI(19).Green = 19 : ACI(19).Blue = 19
        ACI(20).Red = 255 : ACI(20).Green = 64 : ACI(20).Blue = 0
        ACI(21).Red = 255 : ACI(21).Green = 159 : ACI(21).Blue = 128
        ACI(22).Red = 166 : ACI(22).Green = 41 : ACI(22).Blue = 0
        ACI(23).Red = 166 : ACI(23).Green = 104 : ACI(23).Blue = 83
        ACI(24).Red = 128 : ACI(24).Green = 32 : ACI(24).Blue = 0
        ACI(25).Red = 128 : ACI(25).Green = 80 : ACI(25).Blue = 64
        ACI(26).Red = 77 : ACI(26).Green = 19 : ACI(26).Blue = 0
        ACI(27).Red = 77 : ACI(27).Green = 48 : ACI(27).Blue = 38
        ACI(28).Red = 38 : ACI(28).Green = 10 : ACI(28).Blue = 0
        ACI(29).Red = 38 : ACI(29).Green = 24 : ACI(29).Blue = 19
        ACI(30).Red = 255 : ACI(30).Green = 128 : ACI(30).Blue = 0
        ACI(31).Red = 255 : ACI(31).Green = 191 : ACI(31).Blue = 128
        ACI(32).Red = 166 : ACI(32).Green = 83 : ACI(32).Blue = 0
        ACI(33).Red = 166 : ACI(33).Green = 124 : ACI(33).Blue = 83
        ACI(34).Red = 128 : ACI(34).Green = 64 : ACI(34).Blue = 0
        ACI(35).Red = 128 : ACI(35).Green = 96 : ACI(35).Blue = 64
        ACI(36).Red = 77 : ACI(36).Green = 38 : ACI(36).Blue = 0
        ACI(37).Red = 77 : ACI(37).Green = 57 : ACI(37).Blue = 38
        ACI(38).Red = 38 : ACI(38).Green = 19 : ACI(38).Blue = 0
        ACI(39).Red = 38 : ACI(39).Green = 29 : ACI(39).Blue = 19
        ACI(40).Red = 255 : ACI(40).Green = 191 : ACI(40).Blue = 0
        ACI(41).Red = 255 : ACI(41).Green = 223 : ACI(41).Blue = 128
        ACI(42).Red = 166 : ACI(42).Green = 124 : ACI(42).Blue = 0
        ACI(43).Red = 166 : ACI(43).Green = 145 : ACI(43).Blue = 83
        ACI(44).Red = 128 : ACI(44).Green = 96 : ACI(44).Blue = 0
        ACI(45).Red = 128 : ACI(45).Green = 112 : ACI(45).Blue = 64
        ACI(46).Red = 77 : ACI(46).Green = 57 : ACI(46).Blue = 0
        ACI(47).Red = 77 : ACI(47).Green = 67 : ACI(47).Blue = 38
        ACI(48).Red = 38 : ACI(48).Green = 29 : ACI(48).Blue = 0
        ACI(49).Red = 38 : ACI(49).Green = 33 : ACI(49).Blue = 19
        ACI(50).Red = 255 : ACI(50).Green = 255 : ACI(50).Blue = 0
        ACI(51).Red = 255 : ACI(51).Green = 255 : ACI(51).Blue = 128
        ACI(52).Red = 166 : ACI(52).Green = 166 : ACI(52).Blue = 0
        ACI(53).Red = 166 : ACI(53).Green = 166 : ACI(53).Blue = 83
        ACI(54).Red = 128 : ACI(54).Green = 128 : ACI(54).Blue = 0
        ACI(55).Red = 128 : ACI(55).Green = 128 : ACI(55).Blue = 64
        ACI(56).Red = 77 : ACI(56).Green = 77 : ACI(56).Blue = 0
        ACI(57).Red = 77 : ACI(57).Green = 77 : ACI(57).Blue = 38
        ACI(58).Red = 38 : ACI(58).Green = 38 : ACI(58).Blue = 0
        ACI(59).Red = 38 : ACI(59).Green = 38 : ACI(59).Blue = 19
        ACI(60).Red = 191 : ACI(60).Green = 255 : ACI(60).Blue = 0
        ACI(61).Red = 223 : ACI(61).Green = 255 : ACI(61).Blue = 128
        ACI(62).Red = 124 : ACI(62).Green = 166 : ACI(62).Blue = 0
        ACI(63).Red = 145 : ACI(63).Green = 166 : ACI(63).Blue = 83
        ACI(64).Red = 96 : ACI(64).Green = 128 : ACI(64).Blue = 0
        ACI(65).Red = 112 : ACI(65).Green = 128 : ACI(65).Blue = 64
        ACI(66).Red = 57 : ACI(66).Green = 77 : ACI(66).Blue = 0
        ACI(67).Red = 67 : ACI(67).Green = 77 : ACI(67).Blue = 38
        ACI(68).Red = 29 : ACI(68).Green = 38 : ACI(68).Blue = 0
        ACI(69).Red = 33 : ACI(69).Green = 38 : ACI(69).Blue = 19
        ACI(70).Red = 128 : ACI(70).Green = 255 : ACI(70).Blue = 0
        ACI(71).Red = 191 : ACI(71).Green = 255 : ACI(71).Blue = 128
        ACI(72).Red = 83 : ACI(72).Green = 166 : ACI(72).Blue = 0
        ACI(73).Red = 124 : ACI(73).Green = 166 : ACI(73).Blue = 83
        ACI(74).Red = 64 : ACI(74).Green = 128 : ACI(74).Blue = 0
        ACI(75).Red = 96 : ACI(75).Green = 128 : ACI(75).Blue = 64
        ACI(76).Red = 38 : ACI(76).Green = 77 : ACI(76).Blue = 0
        ACI(77).Red = 57 : ACI(77).Green = 77 : ACI(77).Blue = 38
        ACI(78).Red = 19 : ACI(78).Green = 38 : ACI(78).Blue = 0
        ACI(79).Red = 29 : ACI(79).Green = 38 : ACI(79).Blue = 19
        ACI(80).Red = 64 : ACI(80).Green = 255 : ACI(80).Blue = 0
        ACI(81).Red = 159 : ACI(81).Green = 255 : ACI(81).Blue = 128
        ACI(82).Red = 41 : ACI(82).Green = 166 : ACI(82).Blue = 0
        ACI(83).Red = 104 : ACI(83).Green = 166 : ACI(83).Blue = 83
        ACI(84).Red = 32 : ACI(84).Green = 128 : ACI(84).Blue = 0
        ACI(85).Red = 80 : ACI(85).Green = 128 : ACI(85).Blue = 64
        ACI(86).Red = 19 : ACI(86).Green = 77 : ACI(86).Blue = 0
        ACI(87).Red = 48 : ACI(87).Green = 77 : ACI(87).Blue = 38
        ACI(88).Red = 10 : ACI(88).Green = 38 : ACI(88).Blue = 0
        ACI(89).Red = 24 : ACI(89).Green = 38 : ACI(89).Blue = 19
        ACI(90).Red = 0 : ACI(90).Green = 255 : ACI(90).Blue = 0
        ACI(91).Red = 128 : ACI(91).Green = 255 : ACI(91).Blue = 128
        ACI(92).Red = 0 : ACI(92).Green = 166 : ACI(92).Blue = 0
        ACI(93).Red = 83 : ACI(93).Green = 166 : ACI(93).Blue = 83
        ACI(94).Red = 0 : ACI(94).Green = 128 : ACI(94).Blue = 0
        ACI(95).Red = 64 : ACI(95).Green = 128 : ACI(95).Blue = 64
        ACI(96).Red = 0 : ACI(96).Green = 77 : ACI(96).Blue = 0
        ACI(97).Red = 38 : ACI(97).Green = 77 : ACI(97).Blue = 38
        ACI(98).Red = 0 : ACI(98).Green = 38 : ACI(98).Blue = 0
        ACI(99).Red = 19 : ACI(99).Green = 38 : ACI(99).Blue = 19
        ACI(100).Red = 0 : ACI(100).Green = 255 : ACI(100).Blue = 64
        ACI(101).Red = 128 : ACI(101).Green = 255 : ACI(101).Blue = 159
        ACI(102).Red = 0 : ACI(102).Green = 166 : ACI(102).Blue = 41
        ACI(103).Red = 83 : ACI(103).Green = 166 : ACI(103).Blue = 104
        ACI(104).Red = 0 : ACI(104).Green = 128 : ACI(104).Blue = 32
        ACI(105).Red = 64 : ACI(105).Green = 128 : ACI(105).Blue = 80
        ACI(106).Red = 0 : ACI(106).Green = 77 : ACI(106).Blue = 19
        ACI(107).Red = 38 : ACI(107).Green = 77 : ACI(107).Blue = 48
        ACI(108).Red = 0 : ACI(108).Green = 38 : ACI(108).Blue = 10
        ACI(109).Red = 19 : ACI(109).Green = 38 : ACI(109).Blue = 24
        ACI(110).Red = 0 : ACI(110).Green = 255 : ACI(110).Blue = 128
        ACI(111).Red = 128 : ACI(111).Green = 255 : ACI(111).Blue = 191
        ACI(112).Red = 0 : ACI(112).Green = 166 : ACI(112).Blue = 83
        ACI(113).Red = 83 : ACI(113).Green = 166 : ACI(113).Blue = 124
        ACI(114).Red = 0 : ACI(114).Green = 128 : ACI(114).Blue = 64
        ACI(115).Red = 64 : ACI(115).Green = 128 : ACI(115).Blue = 96
        ACI(116).Red = 0 : ACI(116).Green = 77 : ACI(116).Blue = 38
        ACI(117).Red = 38 : ACI(117).Green = 77 : ACI(117).Blue = 57
        ACI(118).Red = 0 : ACI(118).Green = 38 : ACI(118).Blue = 19
        ACI(119).Red = 19 : ACI(119).Green = 38 : ACI(119).Blue = 29
        ACI(120).Red = 0 : ACI(120).Green = 255 : ACI(120).Blue = 191
        ACI(121).Red = 128 : ACI(121).Green = 255 : ACI(121).Blue = 223
        ACI(122).Red = 0 : ACI(122).Green = 166 : ACI(122).Blue = 124
        ACI(123).Red = 83 : ACI(123).Green = 166 : ACI(123).Blue = 145
        ACI(124).Red = 0 : ACI(124).Green = 128 : ACI(124).Blue = 96
        ACI(125).Red = 64 : ACI(125).Green = 128 : ACI(125).Blue = 112
        ACI(126).Red = 0 : ACI(126).Green = 77 : ACI(126).Blue = 57
        ACI(127).Red = 38 : ACI(127).Green = 77 : ACI(127).Blue = 67
        ACI(128).Red = 0 : ACI(128).Green = 38 : ACI(128).Blue = 29
        ACI(129).Red = 19 : ACI(129).Green = 38 : ACI(129).Blue = 33
        ACI(130).Red = 0 : ACI(130).Green = 255 : ACI(130).Blue = 255
        ACI(131).Red = 128 : ACI(131).Green = 255 : ACI(131).Blue = 255
        ACI(132).Red = 0 : ACI(132).Green = 166 : ACI(132).Blue = 166
        ACI(133).Red = 83 : ACI(133).Green = 166 : ACI(133).Blue = 166
        ACI(134).Red = 0 : ACI(134).Green = 128 : ACI(134).Blue = 128
        ACI(135).Red = 64 : ACI(135).Green = 128 : ACI(135).Blue = 128
        ACI(136).Red = 0 : ACI(136).Green = 77 : ACI(136).Blue = 77
        ACI(137).Red = 38 : ACI(137).Green = 77 : ACI(137).Blue = 77
        ACI(138).Red = 0 : ACI(138).Green = 38 : ACI(138).Blue = 38
        ACI(139).Red = 19 : ACI(139).Green = 38 : ACI(139).Blue = 38
        ACI(140).Red = 0 : ACI(140).Green = 191 : ACI(140).Blue = 255
        ACI(141).Red = 128 : ACI(141).Green = 223 : ACI(141).Blue = 255
        ACI(142).Red = 0 : ACI(142).Green = 124 : ACI(142).Blue = 166
        ACI(143).Red = 83 : ACI(143).Green = 145 : ACI(143).Blue = 166
        ACI(144).Red = 0 : ACI(144).Green = 96 : ACI(144).Blue = 128
        ACI(145).Red = 64 : ACI(145).Green = 112 : ACI(145).Blue = 128
        ACI(146).Red = 0 : ACI(146).Green = 57 : ACI(146).Blue = 77
        ACI(147).Red = 38 : ACI(147).Green = 67 : ACI(147).Blue = 77
        ACI(148).Red = 0 : ACI(148).Green = 29 : ACI(148).Blue = 38
        ACI(149).Red = 19 : ACI(149).Green = 33 : ACI(149).Blue = 38
        ACI(150).Red = 0 : ACI(150).Green = 128 : ACI(150).Blue = 255
        ACI(151).Red = 128 : ACI(151).Green = 191 : ACI(151).Blue = 255
        ACI(152).Red = 0 : ACI(152).Green = 83 : ACI(152).Blue = 166
        ACI(153).Red = 83 : ACI(153).Green = 124 : ACI(153).Blue = 166
        ACI(154).Red = 0 : ACI(154).Green = 64 : ACI(154).Blue = 128
        ACI(155).Red = 64 : ACI(155).Green = 96 : ACI(155).Blue = 128
        ACI(156).Red = 0 : ACI(156).Green = 38 : ACI(156).Blue = 77
        ACI(157).Red = 38 : ACI(157).Green = 57 : ACI(157).Blue = 77
        ACI(158).Red = 0 : ACI(158).Green = 19 : ACI(158).Blue = 38
        ACI(159).Red = 19 : ACI(159).Green = 29 : ACI(159).Blue = 38
        ACI(160).Red = 0 : ACI(160).Green = 64 : ACI(160).Blue = 255
        ACI(161).Red = 128 : ACI(161).Green = 159 : ACI(161).Blue = 255
        ACI(162).Red = 0 : ACI(162).Green = 41 : ACI(162).Blue = 166
        ACI(163).Red = 83 : ACI(163).Green = 104 : ACI(163).Blue = 166
        ACI(164).Red = 0 : ACI(164).Green = 32 : ACI(164).Blue = 128
        ACI(165).Red = 64 : ACI(165).Green = 80 : ACI(165).Blue = 128
        ACI(166).Red = 0 : ACI(166).Green = 19 : ACI(166).Blue = 77
        ACI(167).Red = 38 : ACI(167).Green = 48 : ACI(167).Blue = 77
        ACI(168).Red = 0 : ACI(168).Green = 10 : ACI(168).Blue = 38
        ACI(169).Red = 19 : ACI(169).Green = 24 : ACI(169).Blue = 38
        ACI(170).Red = 0 : ACI(170).Green = 0 : ACI(170).Blue = 255
        ACI(171).Red = 128 : ACI(171).Green = 128 : ACI(171).Blue = 255
        ACI(172).Red = 0 : ACI(172).Green = 0 : ACI(172).Blue = 166
        ACI(173).Red = 83 : ACI(173).Green = 83 : ACI(173).Blue = 166
        ACI(174).Red = 0 : ACI(174).Green = 0 : ACI(174).Blue = 128
        ACI(175).Red = 64 : ACI(175).Green = 64 : ACI(175).Blue = 128
        ACI(176).Red = 0 : ACI(176).Green = 0 : ACI(176).Blue = 77
        ACI(177).Red = 38 : ACI(177).Green = 38 : ACI(177).Blue = 77
        ACI(178).Red = 0 : ACI(178).Green = 0 : ACI(178).Blue = 38
        ACI(179).Red = 19 : ACI(179).Green = 19 : ACI(179).Blue = 38
        ACI(180).Red = 64 : ACI(180).Green = 0 : ACI(180).Blue = 255
        ACI(181).Red = 159 : ACI(181).Green = 128 : ACI(181).Blue = 255
        ACI(182).Red = 41 : ACI(182).Green = 0 : ACI(182).Blue = 166
        ACI(183).Red = 104 : ACI(183).Green = 83 : ACI(183).Blue = 166
        ACI(184).Red = 32 : ACI(184).Green = 0 : ACI(184).Blue = 128
        ACI(185).Red = 80 : ACI(185).Green = 64 : ACI(185).Blue = 128
        ACI(186).Red = 10 : ACI(186).Green = 0 : ACI(186).Blue = 77
        ACI(187).Red = 48 : ACI(187).Green = 38 : ACI(187).Blue = 77
        ACI(188).Red = 10 : ACI(188).Green = 0 : ACI(188).Blue = 38
        ACI(189).Red = 24 : ACI(189).Green = 19 : ACI(189).Blue = 38
        ACI(190).Red = 128 : ACI(190).Green = 0 : ACI(190).Blue = 255
        ACI(191).Red = 191 : ACI(191).Green = 128 : ACI(191).Blue = 255
        ACI(192).Red = 83 : ACI(192).Green = 0 : ACI(192).Blue = 166
        ACI(193).Red = 124 : ACI(193).Green = 83 : ACI(193).Blue = 166
        ACI(194).Red = 64 : ACI(194).Green = 0 : ACI(194).Blue = 128
        ACI(195).Red = 96 : ACI(195).Green = 64 : ACI(195).Blue = 128
        ACI(196).Red = 38 : ACI(196).Green = 0 : ACI(196).Blue = 77
        ACI(197).Red = 57 : ACI(197).Green = 38 : ACI(197).Blue = 77
        ACI(198).Red = 19 : ACI(198).Green = 0 : ACI(198).Blue = 38
        ACI(199).Red = 29 : ACI(199).Green = 19 : ACI(199).Blue = 38
        ACI(200).Red = 191 : ACI(200).Green = 0 : ACI(200).Blue = 255
        ACI(201).Red = 223 : ACI(201).Green = 128 : ACI(201).Blue = 255
        ACI(202).Red = 124 : ACI(202).Green = 0 : ACI(202).Blue = 166
        ACI(203).Red = 145 : ACI(203).Green = 83 : ACI(203).Blue = 166
        ACI(204).Red = 96 : ACI(204).Green = 0 : ACI(204).Blue = 128
        ACI(205).Red = 112 : ACI(205).Green = 64 : ACI(205).Blue = 128
        ACI(206).Red = 57 : ACI(206).Green = 0 : ACI(206).Blue = 77
        ACI(207).Red = 67 : ACI(207).Green = 38 : ACI(207).Blue = 77
        ACI(208).Red = 29 : ACI(208).Green = 0 : ACI(208).Blue = 38
        ACI(209).Red = 33 : ACI(209).Green = 19 : ACI(209).Blue = 38
        ACI(210).Red = 255 : ACI(210).Green = 0 : ACI(210).Blue = 255
        ACI(211).Red = 255 : ACI(211).Green = 128 : ACI(211).Blue = 255
        ACI(212).Red = 166 : ACI(212).Green = 0 : ACI(212).Blue = 166
        ACI(213).Red = 166 : ACI(213).Green = 83 : ACI(213).Blue = 166
        ACI(214).Red = 128 : ACI(214).Green = 0 : ACI(214).Blue = 128
        ACI(215).Red = 128 : ACI(215).Green = 64 : ACI(215).Blue = 128
        ACI(216).Red = 77 : ACI(216).Green = 0 : ACI(216).Blue = 77
        ACI(217).Red = 77 : ACI(217).Green = 38 : ACI(217).Blue = 77
        ACI(218).Red = 38 : ACI(218).Green = 0 : ACI(218).Blue = 38
        ACI(219).Red = 38 : ACI(219).Green = 19 : ACI(219).Blue = 38
        ACI(220).Red = 255 : ACI(220).Green = 0 : ACI(220).Blue = 191
        ACI(221).Red = 255 : ACI(221).Green = 128 : ACI(221).Blue = 223
        ACI(222).Red = 166 : ACI(222).Green = 0 : ACI(222).Blue = 124
        ACI(223).Red = 166 : ACI(223).Green = 83 : ACI(223).Blue = 145
        ACI(224).Red = 128 : ACI(224).Green = 0 : ACI(224).Blue = 96
        ACI(225).Red = 128 : ACI(225).Green = 64 : ACI(225).Blue = 112
        ACI(226).Red = 77 : ACI(226).Green = 0 : ACI(226).Blue = 57
        ACI(227).Red = 77 : ACI(227).Green = 38 : ACI(227).Blue = 67
        ACI(228).Red = 38 : ACI(228).Green = 0 : ACI(228).Blue = 29
        ACI(229).Red = 38 : ACI(229).Green = 19 : ACI(229).Blue = 33
        ACI(230).Red = 255 : ACI(230).Green = 0 : ACI(230).Blue = 128
        ACI(231).Red = 255 : ACI(231).Green = 128 : ACI(231).Blue = 191
        ACI(232).Red = 166 : ACI(232).Green = 0 : ACI(232).Blue = 83
        ACI(233).Red = 166 : ACI(233).Green = 83 : ACI(233).Blue = 124
        ACI(234).Red = 128 : ACI(234).Green = 0 : ACI(234).Blue = 64
        ACI(235).Red = 128 : ACI(235).Green = 64 : ACI(235).Blue = 96
        ACI(236).Red = 77 : ACI(236).Green = 0 : ACI(236).Blue = 38
        ACI(237).Red = 77 : ACI(237).Green = 38 : ACI(237).Blue = 57
        ACI(238).Red = 38 : ACI(238).Green = 0 : ACI(238).Blue = 19
        ACI(239).Red = 38 : ACI(239).Green = 19 : ACI(239).Blue = 29
        ACI(240).Red = 255 : ACI(240).Green = 0 : ACI(240).Blue = 64
        ACI(241).Red = 255 : ACI(241).Green = 128 : ACI(241).Blue = 159
        ACI(242).Red = 166 : ACI(242).Green = 0 : ACI(242).Blue = 41
        ACI(243).Red = 166 : ACI(243).Green = 83 : ACI(243).Blue = 104
        ACI(244).Red = 128 : ACI(244).Green = 0 : ACI(244).Blue = 32
        ACI(245).Red = 128 : ACI(245).Green = 64 : ACI(245).Blue = 80
        ACI(246).Red = 77 : ACI(246).Green = 0 : ACI(246).Blue = 19
        ACI(247).Red = 77 : ACI(247).Green = 38 : ACI(247).Blue = 48
        ACI(248).Red = 38 : ACI(248).Green = 0 : ACI(248).Blue = 10
        ACI(249).Red = 38 : ACI(249).Green = 19 : ACI(249).Blue = 24
        ACI(250).Red = 84 : ACI(250).Green = 84 : ACI(250).Blue = 84
        ACI(251).Red = 118 : ACI(251).Green = 118 : ACI(251).Blue = 118
        ACI(252).Red = 152 : ACI(252).Green = 152 : ACI(252).Blue = 152
        ACI(253).Red = 187 : ACI(253).Green = 187 : ACI(253).Blue = 187
        ACI(254).Red = 221 : ACI(254).Green = 221 : ACI(254).Blue = 221
        ACI(255).Red = 255 : ACI(255).Green = 255 : ACI(255).Blue = 255

    End Sub

    'Keeps track of the layers brought in by a DXF file. This way, all new
    'lines will be put into layers that correspond to the same layer name
    'in the DXF file.
    Private Sub dxfMakeLayer(ByVal drawingindex As Integer, ByRef currentlayer As Integer)

        Dim sName As String
        Dim i As Integer

        sName = ""
        ' Layer 0 is the result when the name cannot be read or matches no layer from the LAYER
        ' table.
        currentlayer = 0

        'We get the name of the layer read in.
        If ReadDxfLine(sName) Then
            ' Compares against the names read so far, and the first match wins, so a repeated name
            ' always maps to its earlier layer.
            For i = 0 To dxfTotalLayers - 1
                'Compare the string to all the strings already in the
                'layer list. If it exists, then we make the current layer
                'the one indexed by the current value of i.
                If Drawings(drawingindex).LayerArray(i).layername = sName Then
                    currentlayer = i
                    Exit For
                End If
            Next i
        End If
    End Sub

    'Reads an object (line) from the input stream and saves it either in
    'the drawing or in the current block.

    Private Sub dxfReadLine(ByVal drawingindex As Integer, ByRef thiscode As Integer, ByRef currentstyle As Integer, ByRef currentlayer As Integer, ByVal blockflag As Boolean, ByRef objTmp As ObjectType, ByRef lBlockObjCnt As Integer, ByRef objBlockObj() As ObjectType, ByRef NewObjectRow As Integer, ByRef sHandle As String, ByRef dummy As String)
        Dim dAAXY As Double, dAAXZ As Double, dAAYZ As Double

        'procedure									level
        '
        'dxfmakestyle								2
        'make layer									2
        'determine if block flag is set				3
        '-------------------------------------------------------------------

        'initialize value of arrays
        l.x1 = 0 : l.x2 = 0 : l.y1 = 0 : l.y2 = 0 : l.z1 = 0 : l.z2 = 0
        ' Clearing both endpoints first means a LINE missing a coordinate code gets 0 there, not
        ' the previous line's value.
        l.kc = 1

        dAAXY = 0 : dAAXZ = 0 : dAAYZ = 0

        Do
            ' Each code decides whether the next line is a coordinate, a name or a value to skip.
            ' The loop stops after code 0, leaving thiscode at 0 for the caller.
            If Not ReadDxfInt(thiscode) Then Exit Do

            Select Case thiscode
                'until we find another section, variable
                'or the end of the section or file.
                Case 0
                    Exit Do
                Case 5
                    If Not ReadDxfLine(sHandle) Then Exit Do
                Case 6   'linetype name (refers to the LTYPE table)
                    Call dxfMakeStyle(currentstyle)
                Case 8 'layer name
                    Call dxfMakeLayer(drawingindex, currentlayer)
                Case 10 'X1
                    If Not ReadDxfDbl(l.x1) Then Exit Do
                Case 20 'Y1
                    If Not ReadDxfDbl(l.y1) Then Exit Do
                Case 30 'Z1
                    If Not ReadDxfDbl(l.z1) Then Exit Do
                Case 11 'X2
                    If Not ReadDxfDbl(l.x2) Then Exit Do
                Case 21 'Y2
                    If Not ReadDxfDbl(l.y2) Then Exit Do
                Case 31 'Z2
                    If Not ReadDxfDbl(l.z2) Then Exit Do
                Case 38
                    ' Code 38 sets both Z values to the same number.
                    If Not ReadDxfDbl(l.z1) Then Exit Do
                    l.z2 = l.z1 'THICKNESS
                Case 210
                    If Not ReadDxfDbl(dAAXY) Then Exit Do 'Extrusion direction
                Case 220
                    If Not ReadDxfDbl(dAAXZ) Then Exit Do 'Extrusion direction
                Case 230
                    If Not ReadDxfDbl(dAAYZ) Then Exit Do 'Extrusion direction
                Case Else
                    If Not ReadDxfLine(dummy) Then Exit Do
            End Select
        Loop

        'assign line to correct layer
        l.layer = CShort(currentlayer)
        ' -1 means the entity named no linetype, so the style of its layer is taken from
        ' nLayerStyle.
        If currentstyle <> -1 Then
            l.Style = CShort(currentstyle)
        Else
            l.Style = CShort(nLayerStyle(l.layer)) 'if object doesn't have a style use layer's style
        End If
        ' blockflag decides whether the line goes into the current block or straight into the
        ' drawing.
        If blockflag Then
            'the line has been placed in a block
            objTmp = l
            Call dxfSaveBlockFigure(objTmp)
        Else
            Call SaveObjectFast(drawingindex, l, NewObjectRow) 'use dxf layer number
        End If
    End Sub


    ''' <summary>
    ''' Reads an ARC or CIRCLE entity up to code 0. It stores the center in x3 and y3, the angles in
    ''' radians, and endpoints computed from them.
    ''' </summary>
    Private Sub dxfReadArc(ByVal drawingindex As Integer, ByRef thiscode As Integer, ByRef currentstyle As Integer, ByRef currentlayer As Integer, ByVal bRotCW As Boolean, ByVal blockflag As Boolean, ByRef objTmp As ObjectType, ByRef lBlockObjCnt As Integer, ByRef objBlockObj() As ObjectType, ByRef newobjectrow As Integer, ByRef sHandle As String, ByRef dummy As String)
        Dim dAAXY As Double, dAAXZ As Double, dAAYZ As Double

        'Procedure									level
        '
        'dxfmakestyle								2
        'make layer									2
        'determine if block flag is set				3
        '-------------------------------------------------------------------

        'Reads an object (circle arc) from a DXF file and saves it
        Dim vTmpStr As String
        Dim suf As Single
        ' The entity's type name is kept here because dummy is overwritten by the skipped values
        ' in the loop.
        vTmpStr = dummy

        With c
            .kc = 2

            dAAXY = 0 : dAAXZ = 0 : dAAYZ = 0

            Do
                'Get the next variable.
                If Not ReadDxfInt(thiscode) Then Exit Do
                Select Case thiscode
                    Case 0 ' End of the entity
                        Exit Do

                    Case 5 ' Entity handle
                        If Not ReadDxfLine(sHandle) Then Exit Do
                    Case 6   'linetype name (refers to the LTYPE table)
                        Call dxfMakeStyle(currentstyle)

                    Case 8 ' Layer name
                        Call dxfMakeLayer(drawingindex, currentlayer)
                    Case 10 ' Center X
                        If Not ReadDxfDbl(.x3) Then Exit Do

                    Case 20 ' Center Y
                        If Not ReadDxfDbl(.y3) Then Exit Do

                    Case 30 ' Z1
                        ' The Z under code 30 goes to both z1 and z2, while the center's X and Y
                        ' stay in x3 and y3.
                        If Not ReadDxfDbl(.z1) Then Exit Do
                        .z2 = .z1

                    Case 38
                        If Not ReadDxfDbl(.z1) Then Exit Do
                        .z2 = .z1 'THICKNESS

                    Case 40 ' Radius
                        If Not ReadDxfDbl(.radius) Then Exit Do

                    Case 50 ' Start angle
                        If Not ReadDxfDbl(.betapt) Then Exit Do
                        ' Angles are folded into 0 to 360 degrees and then converted to radians:
                        ' -90 becomes 270, then about 4.712.
                        .betapt = .betapt Mod 360
                        If .betapt < 0 Then .betapt = .betapt + 360
                        .betapt = .betapt * 0.017453293

                    Case 51 ' End angle
                        If Not ReadDxfDbl(.betapc) Then Exit Do
                        .betapc = .betapc Mod 360
                        If .betapc < 0 Then .betapc = .betapc + 360
                        .betapc = .betapc * 0.017453293

                    Case 210
                        If Not ReadDxfDbl(dAAXY) Then Exit Do ' 'Extrusion direction
                    Case 220
                        If Not ReadDxfDbl(dAAXZ) Then Exit Do ' 'Extrusion direction
                    Case 230
                        If Not ReadDxfDbl(dAAYZ) Then Exit Do ' 'Extrusion direction
                    Case Else
                        If Not ReadDxfLine(dummy) Then Exit Do
                End Select

            Loop
            'We simply ignore unused parameters.

            'If the arc goes the other way, swap them.
            If vTmpStr = "CIRCLE" Then
                ' A CIRCLE gets betapc 0 and betapt 2π. As a Single, that equals the 6.2831855
                ' outputcircle tests for to write it back as a CIRCLE.
                .betapc = 0
                .betapt = 2 * Math.PI
            Else
                ' With clockwise angles set in the header, start and end trade places, so the arc
                ' keeps covering the same part of the circle in counterclockwise order.
                If bRotCW Then
                    'reverse the start and end angles
                    suf = .betapt
                    .betapt = .betapc
                    .betapc = suf
                End If
            End If

            'calculate the actual endpoints
            Call CalcCircleCoords(.x3, .y3, .radius, .betapc, .x1, .y1)
            ' x1 and y1 come from betapc, and x2 and y2 from betapt, so a clockwise swap also
            ' swaps the endpoints.
            Call CalcCircleCoords(.x3, .y3, .radius, .betapt, .x2, .y2)

            'assign circle to correct layer

            .layer = CShort(currentlayer)

            ' An arc without its own linetype takes the style of its layer from nLayerStyle.
            If currentstyle <> -1 Then
                .Style = CShort(currentstyle)
            Else
                .Style = CShort(nLayerStyle(.layer)) 'if object doesn't have a style use layer's style
            End If

            If blockflag Then
                'the circle has been placed in a block
                objTmp = c
                Call dxfSaveBlockFigure(objTmp)
            Else
                Call SaveObjectFast(drawingindex, c, newobjectrow) 'use dxf layer number

            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads a POINT entity up to code 0 and stores it as kind 4, in the current block or in the
    ''' drawing.
    ''' </summary>
    Private Sub dxfReadPoint(ByVal drawingindex As Integer, ByRef thiscode As Integer, ByRef currentstyle As Integer, ByRef currentlayer As Integer, ByVal blockflag As Boolean, ByRef objTmp As ObjectType, ByRef lBlockObjCnt As Integer, ByRef objBlockObj() As ObjectType, ByRef NewObjectRow As Integer, ByRef sHandle As String, ByRef dummy As String)

        Dim dAAXY As Double, dAAXZ As Double, dAAYZ As Double

        'Procedure									level
        '
        'make layer									2
        'determine if block flag is set				3
        '-------------------------------------------------------------------

        pt.x1 = 0 : pt.y1 = 0 : pt.z1 = 0
        ' A point has no case for code 6, so its linetype comes from the caller's value: -1 in
        ' ENTITIES, and so the style of its layer.
        pt.kc = 4

        dAAXY = 0 : dAAXZ = 0 : dAAYZ = 0


        Do
            'Get the next variable.
            If Not ReadDxfInt(thiscode) Then Exit Do
            Select Case thiscode
                Case 0 ' End of the entity
                    Exit Do

                Case 5
                    If Not ReadDxfLine(sHandle) Then Exit Do
                Case 8 ' Layer name
                    Call dxfMakeLayer(drawingindex, currentlayer)
                Case 10 ' X1
                    If Not ReadDxfDbl(pt.x1) Then Exit Do
                Case 20 ' Y1
                    If Not ReadDxfDbl(pt.y1) Then Exit Do
                Case 30 ' Z1
                    If Not ReadDxfDbl(pt.z1) Then Exit Do
                Case 38
                    ' Code 38 replaces the Z read under code 30.
                    If Not ReadDxfDbl(pt.z1) Then Exit Do  'THICKNESS
                Case 210
                    If Not ReadDxfDbl(dAAXY) Then Exit Do 'Extrusion direction
                Case 220
                    If Not ReadDxfDbl(dAAXZ) Then Exit Do 'Extrusion direction
                Case 230
                    If Not ReadDxfDbl(dAAYZ) Then Exit Do 'Extrusion direction
                Case Else
                    If Not ReadDxfLine(dummy) Then Exit Do
            End Select
        Loop

        'assign point to correct layer

        pt.layer = CShort(currentlayer)
        If currentstyle <> -1 Then
            pt.Style = CShort(currentstyle)
        Else
            pt.Style = CShort(nLayerStyle(pt.layer)) 'if object doesn't have a style use layer's style
        End If

        If blockflag Then
            'the point has been placed in a block
            objTmp = pt
            Call dxfSaveBlockFigure(objTmp)
        Else
            Call SaveObjectFast(drawingindex, pt, NewObjectRow)
        End If
    End Sub

    ''' <summary>
    ''' Reads a TEXT or ATTRIB entity up to code 0 and stores it as kind 5. The insertion point is
    ''' moved so the text is aligned the way the program draws text.
    ''' </summary>
    Private Sub dxfReadText(ByVal drawingindex As Integer, ByRef thiscode As Integer, ByRef currentstyle As Integer, ByRef currentlayer As Integer, ByVal blockflag As Boolean, ByRef objTmp As ObjectType, ByRef lBlockObjCnt As Integer, ByRef objBlockObj() As ObjectType, ByRef NewObjectRow As Integer, ByRef sHandle As String, ByRef dummy As String)

        'Procedure									level
        '
        'make layer									2
        'determine if block flag is set				3
        '-------------------------------------------------------------------
        Dim o As New ObjectType
        ' The text starts at the origin with style 1, no rotation and an empty string, so missing
        ' codes give those values.
        o.x1 = 0 : o.y1 = 0 : o.z1 = 0
        o.Style = 1
        o.kc = 5
        o.Rotation = 0
        o.text = ""

        Do
            If Not ReadDxfInt(thiscode) Then Exit Do

            Select Case thiscode
                'until we find another section, variable
                'or the end of the section or file.
                Case 0 'end of entity
                    Exit Do
                Case 1 'text
                    If Not ReadDxfLine(o.text) Then Exit Do
                Case 5
                    If Not ReadDxfLine(sHandle) Then Exit Do
                Case 8 ' Layer name
                    Call dxfMakeLayer(drawingindex, currentlayer)
                Case 10 ' X1
                    If Not ReadDxfDbl(o.x1) Then Exit Do

                Case 20 ' Y1
                    If Not ReadDxfDbl(o.y1) Then Exit Do

                Case 30 ' Z1
                    If Not ReadDxfDbl(o.z1) Then Exit Do

                Case 38 ' Thickness
                    If Not ReadDxfDbl(o.z1) Then Exit Do

                Case 40 'Height
                    If Not ReadDxfSng(o.FontSize) Then Exit Do
                    ' The height is multiplied by 1.25 here and by 1.333 after the offset is
                    ' computed, a total factor of about 1.666.
                    o.FontSize = o.FontSize * 1.25

                Case 50 'Rotation
                    If Not ReadDxfSng(o.Rotation) Then Exit Do
                    ' Negated so the stored rotation turns the other way; outputtext negates it
                    ' again when writing.
                    o.Rotation = -(o.Rotation) 'get and adjust the angle

                Case Else
                    If Not ReadDxfLine(dummy) Then Exit Do
            End Select
        Loop

        ' Every imported text takes the drawing's current font.
        o.FontName = Drawings(drawingindex).DrawScreen.fontname

        'We now have all the necessary variables to save the object. First
        '	get the offset since we aligned at left-bottom as default, then
        '	rotate the offset by the angle, and do the rest of the processing

        Dim dX As Double, dY As Double

        ' With height 2 and rotation 0, FontSize is 2.5 at this point, so dX is -0.3 and dY is
        ' 2.7. The insertion point moves 0.3 left and 2.7 up, and FontSize ends at 3.3325.
        dX = -(0.12 * o.FontSize)
        dX = dX + (o.FontSize * Math.Sin(o.Rotation * 0.017453293) * 1.08)
        dY = (o.FontSize * Math.Cos(o.Rotation * 0.017453293) * 1.08)

        o.FontSize = o.FontSize * 1.333
        o.x1 = CSng(o.x1 + dX)
        o.y1 = CSng(o.y1 + dY)
        o.layer = CShort(currentlayer)

        ' Text never takes a layer style; its style stays 1 wherever it is stored.
        If blockflag Then
            objTmp = o
            Call dxfSaveBlockFigure(o)
        Else
            Call SaveObjectFast(drawingindex, o, NewObjectRow)
        End If
    End Sub

    ''' <summary>
    ''' Reads the POLYLINE header up to code 0. It keeps the flags, layer and linetype the following
    ''' VERTEX entities need, and stores no object itself.
    ''' </summary>
    Private Sub dxfReadPolyline(ByVal drawingindex As Integer, ByRef thiscode As Integer, ByRef currentstyle As Integer, ByRef currentlayer As Integer, ByVal blockflag As Boolean, ByRef objTmp As ObjectType, ByRef lBlockObjCnt As Integer, ByRef objBlockObj() As ObjectType, ByRef NewObjectRow As Integer, ByRef sHandle As String, ByRef dummy As String, ByRef nPolyFlag As Integer, ByRef firstvertices As Boolean, ByRef polylinelayer As Integer, ByRef polylinestyle As Integer)
        Dim dAAXY As Double, dAAXZ As Double, dAAYZ As Double
        Dim dAAJogscale As Double, dAAKnock As Double

        ' Starts open, so a header without code 70 gives no closing line.
        nPolyFlag = 0 'initialize flag to say open

        dAAXY = 0 : dAAXZ = 0 : dAAYZ = 0  'initialize values to 0
        dAAJogscale = 0 : dAAKnock = 0

        ' Only flags, layer and linetype matter here; any other header pair is read and dropped.
        Do
            If Not ReadDxfInt(thiscode) Then Exit Do

            Select Case thiscode
                'until we find another section, variable
                'or the end of the section or file.
                Case 0
                    Exit Do
                Case 5
                    If Not ReadDxfLine(sHandle) Then Exit Do
                Case 6   'linetype name (refers to the LTYPE table)
                    Call dxfMakeStyle(currentstyle)

                Case 8 ' Layer name
                    Call dxfMakeLayer(drawingindex, currentlayer)
                Case 40 'JOGSCALE
                    If Not ReadDxfDbl(dAAJogscale) Then Exit Do
                Case 41 'KNOCK
                    If Not ReadDxfDbl(dAAKnock) Then Exit Do

                Case 70 'FLAG, bit 1 = closed polyline
                    If Not ReadDxfInt(nPolyFlag) Then Exit Do

                Case 210
                    If Not ReadDxfDbl(dAAXY) Then Exit Do 'Extrusion direction

                Case 220
                    If Not ReadDxfDbl(dAAXZ) Then Exit Do 'Extrusion direction

                Case 230
                    If Not ReadDxfDbl(dAAYZ) Then Exit Do 'Extrusion direction

                Case Else
                    If Not ReadDxfLine(dummy) Then Exit Do
            End Select
        Loop

        ' Reset so that the next VERTEX is treated as the first of a new polyline.
        firstvertices = False 'A flag for when the first vertices are read
        ' Vertices take their layer and linetype from the POLYLINE header.
        polylinelayer = currentlayer
        polylinestyle = currentstyle

    End Sub

    ''' <summary>
    ''' Reads one VERTEX up to code 0 and, for every vertex after the first, stores a line from the
    ''' previous vertex to this one.
    ''' </summary>
    Private Sub dxfReadVertex(ByVal drawingindex As Integer, ByRef thiscode As Integer, ByRef currentstyle As Integer, ByRef currentlayer As Integer, ByVal blockflag As Boolean, ByRef objTmp As ObjectType, ByRef lBlockObjCnt As Integer, ByRef objBlockObj() As ObjectType, ByRef NewObjectRow As Integer, ByRef sHandle As String, ByRef dummy As String, ByRef firstvertices As Boolean, ByRef polylinelayer As Integer, ByRef polylinestyle As Integer, ByRef firstx As Single, ByRef firsty As Single, ByRef firstz As Single)

        ' Only the x1 side is cleared. l.x2 to l.z2 still hold the previous vertex, which is what
        ' joins consecutive vertices, so nothing else may change l between vertices of one
        ' polyline.
        l.x1 = 0 : l.y1 = 0 : l.z1 = 0
        l.kc = 1
        ' Layer and linetype are reset from the header on each vertex. A vertex's own code 8 is
        ' skipped by Case Else, while a code 6 still overrides the linetype.
        currentstyle = polylinestyle

        currentlayer = polylinelayer

        Do
            'Get the next variable.
            If Not ReadDxfInt(thiscode) Then Exit Do

            Select Case thiscode
                Case 0 'End of the entity
                    Exit Do
                Case 5
                    If Not ReadDxfLine(sHandle) Then Exit Do

                Case 6   'Linetype name (refers to the LTYPE table)
                    Call dxfMakeStyle(currentstyle)

                Case 10 'X1
                    If Not ReadDxfDbl(l.x1) Then Exit Do

                Case 20 'Y1
                    If Not ReadDxfDbl(l.y1) Then Exit Do

                Case 30 'Z1
                    If Not ReadDxfDbl(l.z1) Then Exit Do

                Case Else
                    If Not ReadDxfLine(dummy) Then Exit Do
            End Select
        Loop

        'If this is the second or greater pair of points for the polyline,
        ' then the figure needs to be saved.  It uses the previous set of points.

        If firstvertices Then

            l.layer = CShort(currentlayer)
            If currentstyle <> -1 Then
                l.Style = CShort(currentstyle)
            Else
                l.Style = CShort(nLayerStyle(l.layer)) 'if object doesn't have a style use layer's style
            End If

            'first save the second endpoints
            Dim temp_x, temp_y, temp_z As Single

            ' The new vertex is the x1 side of a line whose x2 side is the previous vertex. After
            ' saving, it is copied into x2 for the next vertex.
            temp_x = l.x1
            temp_y = l.y1
            temp_z = l.z1
            If blockflag Then
                'the line has been placed in a block
                objTmp = l
                Call dxfSaveBlockFigure(objTmp)
            Else
                Call SaveObjectFast(drawingindex, l, NewObjectRow) 'use dxf layer number
            End If

            l.x2 = temp_x
            l.y2 = temp_y
            l.z2 = temp_z

        Else
            ' This is the first pair of points for the polyline.  Save the points
            ' but don't save them in a line figure yet.
            firstx = l.x1
            firsty = l.y1
            firstz = l.z1
            ' x2 is set to the first vertex, so the second vertex draws its line back to it.
            l.x2 = l.x1
            l.y2 = l.y1
            l.z2 = l.z1
            firstvertices = True
        End If

    End Sub

    'Saves an object being read in from a DXF file into a block.
    Private Sub dxfSaveBlockFigure(ByVal objTmp As ObjectType)

        ' Grows with 500 spare rows. Index 0 stays unused because the count is raised before
        ' storing.
        lBlockObjCnt = lBlockObjCnt + 1
        If lBlockObjCnt > UBound(objBlockObj) Then
            ReDim Preserve objBlockObj(0 To lBlockObjCnt + 500)
        End If
        objBlockObj(lBlockObjCnt) = objTmp
        ' Appends the row right-aligned in 10 characters, so row 7 adds nine spaces and "7". An
        ' Integer has at most 10 digits, so a field never overflows, and EmbedInsertFig reads the
        ' list back in 10-character steps.
        objBlock(lBlockCnt).text = objBlock(lBlockCnt).text & New String(" "c, 10 - Len(CStr(lBlockObjCnt))) & CStr(lBlockObjCnt)

    End Sub

    'Finds the style read in from a DXF file in the styles of the LTYPE
    'table. If it is not found, style 0 is used.
    Private Sub dxfMakeStyle(ByRef currentstyle As Integer)

        Dim sName As String
        Dim i As Integer

        'define
        sName = ""
        ' Style 0 is the result when the name cannot be read or is not in the LTYPE table.
        currentstyle = 0

        'We get the name of the style read in.
        If ReadDxfLine(sName) Then

            For i = 0 To (dxfTotalStyles - 1)
                'Compare the string to all the strings already in the
                'style list. If it exists, then we make the current style
                'the style indexed by the current value of i.

                If dxfStyles(0, i) = sName Then

                    currentstyle = i
                    Exit For
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Prepares the shared tables that both import and export depend on: the bad-character list,
    ''' the color table and the background color number.
    ''' </summary>
    Public Sub dxfInit()

        Dim BkgRGB As System.Drawing.Color  'drawing background color
        Dim BkgBGR As Integer               'background color as integer BGR with blue being the most significant byte

        sDXFBadChars = " ~`!@#%^&*()+={}[]<>?/|\" & Chr(34) & "'.,:;" ' characters forbidden in names

        Call initACI()

        ' BackgroundColor is read as packed ARGB and turned into the OLE integer form. The Long
        ' overload of ClosestACI then splits that integer into channels.
        BkgRGB = System.Drawing.Color.FromArgb(Talrarel.BackgroundColor)
        BkgBGR = System.Drawing.ColorTranslator.ToOle(BkgRGB)
        BkgIndx = ClosestACI(BkgBGR)
    End Sub

    ''' <summary>
    ''' Writes one number on its own line to file 5, using the same layout for every value.
    ''' </summary>
    Private Sub printAcadNumberFormat(ByVal thenumber As Single)
        On Error Resume Next

        ' Magnitudes under 1E-10 print as "0.0", which keeps tiny floating-point leftovers out of
        ' the file.
        If Abs(thenumber) < 1.0E-10 Then
            PrintLine(5, "0.0")
            Exit Sub
        End If

        ' The pattern uses only optional digits, up to 8 before and 14 after the point, so no
        ' padding is added.
        PrintLine(5, Format(thenumber, "########.##############"))

    End Sub

    ''' <summary>
    ''' Same as printAcadNumberFormat, but scales the value by 12 first. Every entity coordinate and
    ''' size goes through it.
    ''' </summary>
    Private Sub printAcadNumberFormat12(ByVal thenumber As Single)
        On Error Resume Next

        ' The zero test uses the unscaled value. Anything else is multiplied by 12 before
        ' formatting, so 2.5 is written as 30.
        If Abs(thenumber) < 1.0E-10 Then
            PrintLine(5, "0.0")
            Exit Sub
        End If

        PrintLine(5, Format(thenumber * 12.0, "########.##############"))

    End Sub

    ''' <summary>
    ''' Nearest color number for a System.Drawing.Color, used for the layer colors of the export.
    ''' </summary>
    Private Function ClosestACI(ByVal nCol As System.Drawing.Color) As Integer
        ' A minimum distance of 0 makes MinDistACI return the plain nearest color number.
        Return MinDistACI(nCol, 0)
    End Function

    'Finds the AutoCAD color index closest to a color that is at least
    'nMinDist away from it.
    Private Function MinDistACI(ByVal nCol As System.Drawing.Color, ByVal nMinDist As Integer) As Integer
        Dim i As Integer, iCol As Integer
        ' Each distance is a sum of three channel differences of at most 255, so at most 765.
        ' Starting at 1000 lets the first qualifying entry win.
        Dim iMin As Integer = 1000

        ' Index 0 is never considered. If no entry is at least nMinDist away, iCol stays 0 and 0
        ' is returned.
        For i = 1 To 255
            Dim iDiff As Integer = DistACI(i, nCol)
            If iDiff < iMin And iDiff >= nMinDist Then
                iMin = iDiff
                iCol = i
                ' An entry exactly nMinDist away cannot be beaten, so the search stops. With
                ' nMinDist 20, entries at distances 12, 40 and 25 give the one at 25.
                If iDiff = nMinDist Then Exit For
            End If
        Next i
        Return iCol
    End Function

    ''' <summary>
    ''' Distance between a table entry and a color, as the sum of absolute channel differences.
    ''' </summary>
    Private Function DistACI(ByVal nACI As Integer, ByVal col As System.Drawing.Color) As Integer
        ' Color (100,100,100) against an entry of (128,128,128) gives 28 + 28 + 28 = 84.
        Return Abs(ACI(nACI).Red - col.R) + Abs(ACI(nACI).Green - col.G) + Abs(ACI(nACI).Blue - col.B)
    End Function

    'Makes sure a color index is visible on the drawing background.
    Private Function BkgContrast(ByVal ndx As Integer) As Integer
        Dim nIndex As Integer
        Dim nMinDist As Integer = 100

        ' Abs folds a negative color number back to its index before any lookup.
        nIndex = Abs(ndx)
        Dim BkgColor As System.Drawing.Color = System.Drawing.Color.FromArgb(Talrarel.BackgroundColor)
        ' An index beyond the table, or a color less than 100 away from the background, is
        ' replaced by the closest entry at least 100 away from the background.
        If nIndex > UBound(ACI) OrElse DistACI(nIndex, BkgColor) < nMinDist Then
            nIndex = MinDistACI(BkgColor, nMinDist)
        End If
        Return nIndex
    End Function

    ''' <summary>
    ''' Nearest color number for a packed integer color, used by dxfInit for the background.
    ''' </summary>
    Private Function ClosestACI(ByVal lCol As Long) As Integer

        Dim iCol As Integer, iDiff As Integer, i As Integer
        Dim iMin As Integer, lRed As Integer, lGreen As Integer, lBlue As Integer

        iMin = 1000
        ' Splits the packed value into channels by masking with QBColor values and shifting down
        ' with integer division by 256 and 65536.
        lRed = CInt(lCol And QBColor(4))
        lGreen = CInt((lCol And QBColor(2)) \ 256)
        lBlue = CInt((lCol And QBColor(1)) \ 65536)

        ' Unlike MinDistACI, this scans from index 0 and stops at the first entry closer than 10.
        For i = 0 To 255
            iDiff = Abs(ACI(i).Red - lRed) + Abs(ACI(i).Green - lGreen) + Abs(ACI(i).Blue - lBlue)
            If iDiff < iMin Then iMin = iDiff : iCol = i : If iDiff < 10 Then Exit For
        Next i
        ' A result of 0 is replaced by 250.
        If iCol = 0 Then iCol = 250 ' For improved legibility on a white background
        ClosestACI = iCol

    End Function

    ''' <summary>
    ''' Replaces, in place, every character of sName that appears in sDXFBadChars, so names can be
    ''' used as DXF layer and block names.
    ''' </summary>
    Private Sub strDXF(ByRef sName As String)
        Dim i As Integer
        Dim c As String

        ' Each bad character is overwritten with a dash, so length and positions are kept: "Door
        ' 2.1" becomes "Door-2-1".
        For i = 1 To Len(sName)
            c = Mid$(sName, i, 1)
            If InStr(sDXFBadChars, c) > 0 Then Mid$(sName, i, 1) = "-"
        Next i

    End Sub

    'Exports a figure in a manner that coincides with the CAD
    'function of grouping lines into a figure. Blocks are used
    'because they are very similar in concept. The lines are
    'grouped into a named block so AutoCAD knows that
    'they are to be used as one.

    Private Sub outputfigure(ByVal ThisFigureRow As Integer, ByVal option3d As Boolean, ByVal drawingindex As Integer)
        Dim nmc As String

        PrintLine(5, "  0")
        PrintLine(5, "BLOCK")
        ' The block header is on layer "0" with flag 0 and base point 0,0,0; its members keep
        ' their own layers.
        PrintLine(5, "  8")
        PrintLine(5, "0")

        ' This (row, drawingindex) overload must yield the same name that the INSERT in WriteDXF
        ' builds, or the reference would not find its block.
        nmc = MakeFigName(ThisFigureRow, drawingindex)

        PrintLine(5, "  2")

        PrintLine(5, nmc)

        PrintLine(5, " 70")
        PrintLine(5, "     0")
        PrintLine(5, " 10")
        printAcadNumberFormat(0)
        PrintLine(5, " 20")
        printAcadNumberFormat(0)
        If option3d = True Then
            PrintLine(5, " 30")
            printAcadNumberFormat(0)
        End If

        ' Code 3 repeats the block name given under code 2.
        PrintLine(5, "  3")

        PrintLine(5, nmc)
    End Sub

    ''' <summary>
    ''' Builds a block name from a figure's FontName and row for the export.
    ''' </summary>
    Private Function MakeFigName(ByVal row As Integer, ByVal drawingindex As Integer) As String

        Dim sName As String
        'This is the name of the figure

        'names for DXF imports and exports
        sName = Drawings(drawingindex).ObjectArray(row).FontName

        ' Appending the row keeps names distinct even when figures share a FontName. An empty
        ' FontName gives "fig" plus the row, such as "fig15".
        If Len(sName) > 0 Then
            sName = sName & CStr(row)
            Call strDXF(sName)
        Else
            sName = "fig" & CStr(row)

        End If

        MakeFigName = sName

    End Function

    'Exports a line
    Private Sub outputline(ByVal drawingindex As Integer, ByVal thisobjectrow As Integer, ByVal option3d As Boolean, ByVal stylebyobject As Boolean, ByVal acadlayernames() As String, ByVal objectlayer As Integer)

        'output data line object from structure
        l = Drawings(drawingindex).ObjectArray(thisobjectrow)

        ' Writes LINE with its layer name, an optional linetype, and both endpoints scaled by 12.
        PrintLine(5, "  0")
        PrintLine(5, "LINE")
        PrintLine(5, "  8") 'Layer name
        PrintLine(5, acadlayernames(objectlayer))
        ' The linetype code is written between the layer and the coordinates, so each line carries
        ' its own style.
        If stylebyobject = True Then
            Call makestylestring(drawingindex, thisobjectrow)
        End If

        PrintLine(5, " 10")
        printAcadNumberFormat12(l.x1)
        PrintLine(5, " 20")
        printAcadNumberFormat12(l.y1)
        ' The Z values are written only when option3d is True, for both endpoints.
        If option3d = True Then

            PrintLine(5, " 30")
            printAcadNumberFormat12(l.z1)
        End If
        PrintLine(5, " 11")
        printAcadNumberFormat12(l.x2)
        PrintLine(5, " 21")
        printAcadNumberFormat12(l.y2)
        If option3d = True Then
            PrintLine(5, " 31")
            printAcadNumberFormat12(l.z2)
        End If

    End Sub

    ''' <summary>
    ''' Writes code 6 with the linetype name for an object's style.
    ''' </summary>
    Private Sub makestylestring(ByVal drawingindex As Integer, ByVal thisobjectrow As Integer)
        Dim tmpstr As String
        'generate output string for line style.

        PrintLine(5, "  6")

        ' The object's Style indexes StyleArray. LineStyle 1 to 4 map to DASHED, DOT, DASHDOT and
        ' PHANTOM, the names defined in the LTYPE table of WriteDXF, and any other value to
        ' CONTINUOUS.
        Select Case Drawings(drawingindex).StyleArray(Drawings(drawingindex).ObjectArray(thisobjectrow).Style).LineStyle
            Case 1
                tmpstr = "DASHED"

            Case 2
                tmpstr = "DOT"

            Case 3
                tmpstr = "DASHDOT"

            Case 4
                tmpstr = "PHANTOM"

            Case Else
                tmpstr = "CONTINUOUS"
        End Select

        PrintLine(5, tmpstr)
    End Sub

    'Exports a circle or an arc
    'Circles are written as CIRCLEs and arcs are written as ARCs.
    'In the CAD system, we keep track of both items with a center,
    'radius, start angle, and end angle.
    'Circles have start angles of 0 and end angles of 6.2831855.

    Private Sub outputcircle(ByVal drawingindex As Integer, ByVal thisobjectrow As Integer, ByVal option3d As Boolean, ByVal stylebyobject As Boolean, ByVal acadlayernames() As String, ByVal objectlayer As Integer)
        Dim ab As Single
        Dim startang As Single, endang As Single, sua As Single

        ' OUTPUT data circle/arc object from structure
        c = Drawings(drawingindex).ObjectArray(thisobjectrow)

        ' Exact comparison with the Single value of 2π that dxfReadArc sets for circles, so
        ' imported circles are written back as CIRCLE.
        If c.betapc = 0 And c.betapt = 6.2831855! Then
            PrintLine(5, "  0")
            PrintLine(5, "CIRCLE")
            PrintLine(5, "  8") 'Layer name
            PrintLine(5, acadlayernames(objectlayer))
            If stylebyobject = True Then
                Call makestylestring(drawingindex, thisobjectrow)
            End If

            PrintLine(5, " 10") ' Center of circle X
            printAcadNumberFormat12(c.x3)
            PrintLine(5, " 20") ' Center of circle Y
            printAcadNumberFormat12(c.y3)
            If option3d = True Then
                PrintLine(5, " 30") ' Center of circle Z
                printAcadNumberFormat12(c.z3)
            End If
            PrintLine(5, " 40") ' Radius of the arc
            printAcadNumberFormat12(c.radius)

        Else
            'Start at 0 degrees rotation and rotate clockwise
            'to avoid negative numbers

            If c.betapt > c.betapc Then
                ' Sweep from betapt around to betapc. With betapt at 270 degrees and betapc at 90
                ' degrees, the sweep is 180 degrees.
                ab = 6.283185308 - c.betapt + c.betapc
            Else
                ab = c.betapc - c.betapt
            End If

            ' betapt 0 with betapc at 90 degrees gives startang 90 and endang 0. betapt at 270
            ' with betapc at 90 gives startang 90 and endang -90, which is raised to 270.
            sua = -ab * 57.29577952
            startang = c.betapc * 57.29577952
            endang = startang + sua
            If startang >= 360 Then startang = startang - 360
            If endang >= 360 Then startang = startang - 360
            If startang < 0 Then startang = startang + 360
            If endang < 0 Then endang = endang + 360
            'Don't draw anything if the arc is too small.
            If Abs(endang - startang) < 0.01 Then Exit Sub

            PrintLine(5, "  0")
            PrintLine(5, "ARC")
            PrintLine(5, "  8") 'Layer name
            PrintLine(5, acadlayernames(objectlayer))

            If stylebyobject = True Then
                Call makestylestring(drawingindex, thisobjectrow)
            End If

            PrintLine(5, " 10") ' Center of arc X
            printAcadNumberFormat12(c.x3)
            PrintLine(5, " 20") ' Center of arc Y
            printAcadNumberFormat12(c.y3)
            If (option3d = True) Then
                PrintLine(5, " 30")  ' Center of arc Z
                printAcadNumberFormat12(c.z1)
            End If
            PrintLine(5, " 40")  ' Radius of the arc
            printAcadNumberFormat12(c.radius)
            ' endang goes under code 50 and startang under code 51, so the arc runs
            ' counterclockwise from endang to startang.
            PrintLine(5, " 50")  ' Angle of arc start
            printAcadNumberFormat(endang)
            PrintLine(5, " 51")  ' Angle of arc end
            printAcadNumberFormat(startang)
        End If
    End Sub

    'Exports a spiral
    'Spirals, at present, are broken into lines and then exported.

    Private Sub outputspiral(ByVal drawingindex As Integer, ByVal thisobjectrow As Integer, ByVal option3d As Boolean, ByVal stylebyobject As Boolean, ByVal acadlayernames() As String, ByVal objectlayer As Integer)
        Dim txx As Double, tyy As Double, tzz As Double
        Dim seglen As Double, ndz As Double, oldz As Double

        'OUTPUT data spiral object from structure
        l.x1 = Drawings(drawingindex).ObjectArray(thisobjectrow).x2
        l.y1 = Drawings(drawingindex).ObjectArray(thisobjectrow).y2
        l.z1 = Drawings(drawingindex).ObjectArray(thisobjectrow).z2

        ' Spirals whose y3 is at most 0.01 in size write nothing.
        If Abs(Drawings(drawingindex).ObjectArray(thisobjectrow).y3) <= 0.01 Then Exit Sub

        ' Writing starts at x2, y2, z2 and ends at x1, y1, z1, which the last line joins.
        txx = Drawings(drawingindex).ObjectArray(thisobjectrow).x2
        tyy = Drawings(drawingindex).ObjectArray(thisobjectrow).y2
        tzz = Drawings(drawingindex).ObjectArray(thisobjectrow).z2

        ' ndz spreads the Z change along the path: each segment's Z grows by its length times ndz.
        ndz = (Drawings(drawingindex).ObjectArray(thisobjectrow).z1 - Drawings(drawingindex).ObjectArray(thisobjectrow).z2) / Drawings(drawingindex).ObjectArray(thisobjectrow).x3

        l.kc = 1

        Dim spiralx As Double, spiraly As Double

        Dim i As Double
        ' With y3 at 30, i runs 0.6, 2.6 and so on up to 28.6, which is 15 points. One last line
        ' to the end point follows, for 16 lines in all.
        For i = Drawings(drawingindex).ObjectArray(thisobjectrow).y3 / 50 To Drawings(drawingindex).ObjectArray(thisobjectrow).y3 Step Drawings(drawingindex).ObjectArray(thisobjectrow).y3 / 15
            Call CalcSpiralPoint(Drawings(drawingindex).ObjectArray(thisobjectrow).x2, Drawings(drawingindex).ObjectArray(thisobjectrow).y2, Drawings(drawingindex).ObjectArray(thisobjectrow).x3, Drawings(drawingindex).ObjectArray(thisobjectrow).y3, Drawings(drawingindex).ObjectArray(thisobjectrow).z3, CSng(i), spiralx, spiraly)

            seglen = Math.Sqrt((CheckZero(txx - spiralx) ^ 2 + CheckZero(tyy - spiraly) ^ 2))
            oldz = tzz + seglen * ndz

            l.x1 = txx
            l.y1 = tyy
            l.z1 = tzz

            l.x2 = spiralx
            l.y2 = spiraly
            l.z2 = oldz

            ' Row 0 is scratch, so outputline can read each segment from ObjectArray. Whatever row
            ' 0 held before is overwritten.
            Drawings(drawingindex).ObjectArray(0) = l
            Drawings(drawingindex).ObjectArray(0).Style = Drawings(drawingindex).ObjectArray(thisobjectrow).Style

            Call outputline(drawingindex, 0, option3d, stylebyobject, acadlayernames, objectlayer)

            txx = spiralx
            tyy = spiraly
            tzz = oldz
        Next i

        ' The last line joins the final computed point to the spiral's end point, x1, y1, z1.
        l.x1 = txx
        l.y1 = tyy
        l.z1 = tzz

        l.x2 = Drawings(drawingindex).ObjectArray(thisobjectrow).x1
        l.y2 = Drawings(drawingindex).ObjectArray(thisobjectrow).y1
        l.z2 = Drawings(drawingindex).ObjectArray(thisobjectrow).z1

        Drawings(drawingindex).ObjectArray(0) = l

        Call outputline(drawingindex, 0, option3d, stylebyobject, acadlayernames, objectlayer)

    End Sub

    Private Sub outputpoint(ByVal drawingindex As Integer, ByVal thisobjectrow As Integer, ByVal option3d As Boolean, ByVal stylebyobject As Boolean, ByVal acadlayernames() As String, ByVal objectlayer As Integer)

        ' Points carry no linetype; only the layer and the coordinates are written.
        pt = Drawings(drawingindex).ObjectArray(thisobjectrow)

        PrintLine(5, "  0")
        PrintLine(5, "POINT")
        PrintLine(5, "  8") 'Layer name
        PrintLine(5, acadlayernames(objectlayer))
        PrintLine(5, " 10")
        printAcadNumberFormat12(pt.x1)
        PrintLine(5, " 20")
        printAcadNumberFormat12(pt.y1)
        If option3d = True Then
            PrintLine(5, " 30")
            printAcadNumberFormat12(pt.z1)
        End If

    End Sub

    'Exports text
    'In the CAD system, the text is one object with several lines and
    '	a rotation angle. The DXF format holds each line of text separately.
    '	Therefore each line is written out one at a time, moved down
    '	relative to the first line by the rotation angle.

    Private Sub outputtext(ByVal drawingindex As Integer, ByVal thisobjectrow As Integer, ByVal option3d As Boolean, ByVal stylebyobject As Boolean, ByVal acadlayernames() As String, ByVal objectlayer As Integer)

        Dim holdx As Single, holdy As Single
        Dim slantx As Single, slanty As Single, holdrot As Single
        Dim ind As Integer, hld As Integer
        Dim nlen As Integer, dxtx As String
        Dim oFig As ObjectType
        Dim csize As Single

        oFig = Drawings(drawingindex).ObjectArray(thisobjectrow)

        'get size of text
        If oFig.FontSize < 0 Then
            Dim d As Single
            d = Math.Abs(oFig.FontSize)
            If d < 8 Then
                csize = Drawings(drawingindex).DrawScreen.CRScale / 50
            ElseIf d < 10 Then
                csize = Drawings(drawingindex).DrawScreen.CRScale / 45
            ElseIf d < 12 Then
                csize = Drawings(drawingindex).DrawScreen.CRScale / 40
            ElseIf d < 18 Then
                csize = Drawings(drawingindex).DrawScreen.CRScale / 35
            ElseIf d < 24 Then
                csize = Drawings(drawingindex).DrawScreen.CRScale / 30
            ElseIf d < 36 Then
                csize = Drawings(drawingindex).DrawScreen.CRScale / 25
            Else
                csize = Drawings(drawingindex).DrawScreen.CRScale / 20
            End If
        Else
            csize = oFig.FontSize * 0.75
        End If

        'get lines of the text
        'Loop reads each line, determines the next position
        '	and sends the line out as a line of text in the output file
        holdx = oFig.x1 : holdy = oFig.y1
        ' With rotation 0, slantx is -1.08 csize and slanty is 0.12 csize. Each line, the first
        ' included, sits 1.08 csize lower and 0.12 csize right of the previous one; for csize 10,
        ' the first line starts 1.2 right of and 10.8 below x1, y1.
        slantx = -Math.Cos(0.017453293 * oFig.Rotation) * csize * 1.08
        slanty = -Math.Sin(0.017453293 * oFig.Rotation) * csize * 1.08
        slanty = slanty + (0.12 * csize)
        ind = 1 : hld = 0
        ' Empty text writes nothing, because the loop condition fails at once.
        Do While hld < Len(oFig.text)
            ' Lines are split at Chr(10), with two characters dropped at each break. For "AB", CR,
            ' LF, "CD", hld becomes 5 and nlen 2, which gives "AB", then "CD" from the remainder.
            hld = InStr(ind, oFig.text, Chr(10))

            'if end of text calculate length
            If hld = 0 Then
                hld = Len(oFig.text)
                nlen = 1 + hld - ind
            Else
                hld = hld + 1
                nlen = hld - (ind + 2)
            End If

            'set string variable to value of line
            dxtx = Mid$(oFig.text, ind, nlen)
            'increment the start count of next line
            ind = hld

            'output line to DXF
            PrintLine(5, "  0")
            PrintLine(5, "TEXT")
            PrintLine(5, "  8") ' Layer name
            PrintLine(5, acadlayernames(objectlayer))
            PrintLine(5, " 10")

            holdx = holdx + slanty : holdy = holdy + slantx

            printAcadNumberFormat12(holdx)

            PrintLine(5, " 20")

            printAcadNumberFormat12(holdy)

            If option3d = True Then
                PrintLine(5, " 30")
                PrintLine(5, "0.0")
            End If
            PrintLine(5, " 40")
            ' The height written is 0.8 csize, multiplied by 12 like the coordinates.
            printAcadNumberFormat12(csize * 0.8)
            PrintLine(5, "  1")
            PrintLine(5, dxtx)
            PrintLine(5, " 50")
            ' Rotation is negated on writing, undoing the negation dxfReadText applies on reading.
            holdrot = -oFig.Rotation 'Rotation is clockwise

            printAcadNumberFormat(holdrot)
        Loop

    End Sub

    'This function makes meaningful names for exporting to other
    '   file formats.
    Private Function MakeFigName(ByVal drawingindex As Integer, ByVal row As Long) As String

        Dim cName As String

        'This is the name of the figure, used by the DXF export.
        cName = Drawings(drawingindex).ObjectArray(row).FontName

        ' Same rule as the other overload. & turns the Long row into its digits, so both overloads
        ' give the same name for the same row.
        If Len(cName) > 0 Then
            cName = cName & row
            Call strDXF(cName)
        Else
            cName = "fig" & row
        End If

        MakeFigName = cName

    End Function

End Module
