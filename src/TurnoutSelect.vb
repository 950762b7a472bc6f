' Lets the user pick one turnout, either from the drawing being edited or from another drawing
' file, and returns its object row in SelectedTurnout. The list box and the arrays turnoutnames
' and turnoutrows are filled together, and each array keeps an unused slot 0, so list item k
' matches array element k + 1. Load fills them from the current drawing and clears UseTurnoutFile.
' Choosing a file refills them from drawing slot 11 and sets UseTurnoutFile, which tells the
' reader of SelectedTurnout which drawing the row belongs to.
Option Strict Off
Option Explicit On

Public Class TurnoutSelect
    Dim turnoutnames() As String
    ''' <summary>
    ''' Object row of the first object with each listed name, in list order from element 1.
    ''' </summary>
    Dim turnoutrows() As Long

    Private Sub Command10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command10.Click
        If onerrflag Then On Error GoTo ErrorHandler

        ' Items start at array element 1, so item 0 maps to turnoutrows(1). With nothing selected,
        ' SelectedIndex is -1 and the placeholder element 0, which holds 0, is returned.
        SelectedTurnout = turnoutrows(List1.SelectedIndex + 1)
        Me.Close()

        Exit Sub
ErrorHandler:
        HandleError("Command1_Click")

    End Sub

    Private Sub TurnoutSelect_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If onerrflag Then On Error GoTo ErrorHandler

        Dim i As Long
        Dim j As Long
        Dim thisname As String
        Dim item As Boolean
        ' Reset to just the placeholder slot so the list is rebuilt from nothing.
        ReDim turnoutrows(0)
        ReDim turnoutnames(0)
        List1.Items.Clear()

        Me.Icon = FormMain.Icon

        'get the name of the tunrout from the screen
        UseTurnoutFile = False

        ' Row 0 is skipped, and any object whose Locked value is 2 counts as a turnout here, with
        ' no check of kc.
        For i = 1 To UBound(Drawings(CurrentDrawingIndex).ObjectArray)
            If (Drawings(CurrentDrawingIndex).ObjectArray(i).Locked = 2) Then
                thisname = Drawings(CurrentDrawingIndex).ObjectArray(i).FontName
                ' Blank or space-only names all become one label, so the duplicate check below
                ' lists them once.
                If (LTrim(thisname) = "") Then thisname = "Un-named Turnout"

                ' make sure we haven't already added this turnout name
                item = True
                ' Only the first object with a given name is kept. Example: rows 3 and 7 both
                ' named "East" give one item "East" with row 3.
                For j = 1 To UBound(turnoutnames)
                    If thisname = turnoutnames(j) Then
                        item = False
                        Exit For
                    End If
                Next j

                If item Then
                    List1.Items.Add(thisname)

                    ReDim Preserve turnoutrows(UBound(turnoutrows) + 1)
                    turnoutrows(UBound(turnoutrows)) = i
                    ReDim Preserve turnoutnames(UBound(turnoutnames) + 1)
                    turnoutnames(UBound(turnoutnames)) = thisname

                End If
            End If
        Next i

        ' Preselecting the first item shows its name in Label11 and lets OK return a row without a
        ' click.
        If List1.Items.Count > 0 Then List1.SelectedIndex = 0

        Exit Sub
ErrorHandler:
        HandleError("Form_Load")

    End Sub

    Private Sub Command12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command12.Click
        If onerrflag Then On Error GoTo ErrorHandler
        'open file open dialog to allow selection of other cdw files for turnouts dialog

        Dim filerr As Boolean
        Dim ThisFileName As String
        Dim row As Long
        Dim d As Long
        Dim updatedmode As Boolean
        Dim thisname As String

        GetFileName(1, 0, filerr, ThisFileName)
        ' If no file is chosen, the previous list stays as it was and UseTurnoutFile keeps
        ' matching it.
        If Not filerr Then

            'User selction of existing drawing
            ReadDrawing(0, ThisFileName, 11, False, False, False, True, False)

            ' Cleared only after a file was read, so the old list survives a cancelled dialog.
            ReDim turnoutrows(0)
            ReDim turnoutnames(0)
            List1.Items.Clear()

            For row = 1 To UBound(Drawings(11).ObjectArray)
                If (Drawings(11).ObjectArray(row).kc = 6) Then  '6 = TURNOUT
                    ' Unlike the load scan, this also requires kc = 6 and accepts both 2 and -2.
                    If Math.Abs(Drawings(11).ObjectArray(row).Locked) = 2 Then
                        thisname = Drawings(11).ObjectArray(row).FontName
                        If (LTrim(thisname) = "") Then thisname = "Un-named Turnout"

                        ' make sure we haven't already added this turnout name
                        updatedmode = True
                        For d = 1 To UBound(turnoutnames)
                            If thisname = turnoutnames(CInt(d)) Then
                                updatedmode = False
                                Exit For
                            End If
                        Next d
                        If updatedmode Then
                            List1.Items.Add(thisname)

                            ReDim Preserve turnoutrows(UBound(turnoutrows) + 1)
                            turnoutrows(UBound(turnoutrows)) = row
                            ReDim Preserve turnoutnames(UBound(turnoutnames) + 1)
                            turnoutnames(UBound(turnoutnames)) = thisname

                        End If
                    End If
                End If
            Next row

            If List1.Items.Count > 0 Then List1.SelectedIndex = 0

            ' Set once the list is rebuilt, so SelectedTurnout is read against Drawings(11) rather
            ' than the current drawing.
            UseTurnoutFile = True

        Else
            ' Rows still refer to wherever the current list came from.
        End If


        Exit Sub
ErrorHandler:
        HandleError("DeleteAllItems_Click")


    End Sub

    Private Sub Command11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Command11.Click
        If onerrflag Then On Error GoTo ErrorHandler

        ' Cancel leaves SelectedTurnout unchanged and signals the caller through endflag = 1.
        endflag = 1
        Me.Close()

        Exit Sub
ErrorHandler:
        HandleError("Command2_Click")
    End Sub

    Private Sub List1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles List1.SelectedIndexChanged
        If onerrflag Then On Error GoTo ErrorHandler
        ' SelectedIndex is -1 after Items.Clear, so the guard avoids indexing Items with -1.
        If List1.SelectedIndex >= 0 Then Label11.Text = List1.Items(List1.SelectedIndex)
        Exit Sub
ErrorHandler:
        HandleError("List1_SelectedIndexChanged")

    End Sub

    Private Sub List1_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List1.DoubleClick
        If onerrflag Then On Error GoTo ErrorHandler

        ' Same mapping as the OK button: list index plus one into turnoutrows.
        SelectedTurnout = turnoutrows(List1.SelectedIndex + 1)
        Me.Close()

        Exit Sub
ErrorHandler:
        HandleError("List1_DoubleClick")
    End Sub
End Class
