' Paints, drags and places borderless tool windows, and supplies TextFtIn, a TextBox for lengths
' (feet-inches, inches, metric), angles, percentages or plain text. The ToolBar subs keep no state
' of their own: the calling form owns the drag variables and passes them ByRef, so
' ToolBar_MouseDown must run before ToolBar_MouseMove can move anything. In TextFtIn each
' TextChanged runs TextBoxTextChanged, which parses Text into Value and ValueString and rebuilds
' the help tooltip text. Enter, Escape, losing focus or hiding the box lead to the Closed event,
' and some of these also raise ValueChanged.
Option Explicit On 

Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Windows.Forms.ControlPaint
Imports System.ComponentModel
Imports System.Drawing
Imports Gartaria.Talrarel

Module ToolBars

#Region "Sub ToolBar_Paint"
    ''' <summary>
    ''' Meant to be called with the form's paint Graphics. It draws in layers, each over the last: a
    ''' horizontal gradient across the whole client area, then a 20-pixel Chocolate title band, then
    ''' the title with a shadow, then a black border.
    ''' </summary>
    Public Sub ToolBar_Paint(ByVal theForm As Form, ByVal g As Graphics, ByVal theTitle As String)

        Dim rect As New Rectangle(0, 0, theForm.ClientRectangle.Width, theForm.ClientRectangle.Height)

        ' The rectangle sets both the fill area and the gradient span, so the colour runs from
        ' CrBackColorLight at the left edge to WhiteSmoke at the right. A zero-width or
        ' zero-height client area makes this constructor throw.
        Dim b As New LinearGradientBrush(rect, Talrarel.CrBackColorLight, Color.WhiteSmoke, LinearGradientMode.Horizontal)

        ' The Finally block disposes the brush even when FillRectangle throws.
        Try
            g.FillRectangle(b, rect)
        Finally
            If Not (b Is Nothing) Then
                b.Dispose()
            End If
        End Try

        ' The same rectangle is reused at full width and cut to its top 20 pixels to make the
        ' title band.
        rect.Height = 20

        Using titleBrush As New SolidBrush(Color.Chocolate)
            g.FillRectangle(titleBrush, rect)
        End Using

        Using titleFont As New Font(theForm.Font.FontFamily, 14, FontStyle.Bold)
            ' The black copy sits one pixel up and left of the white one, so it shows as a shadow.
            ' The negative Y lifts the 14-point bold text into the 20-pixel band.
            g.DrawString(theTitle, titleFont, Brushes.Black, 4, -2)
            g.DrawString(theTitle, titleFont, Brushes.White, 5, -1)
        End Using

        ControlPaint.DrawBorder(g, theForm.DisplayRectangle, Color.Black, ButtonBorderStyle.Solid)


    End Sub
#End Region

#Region "Sub ToolBar_MouseDown ToolBar_MouseMove ToolBar_LoadLocate"
    ''' <summary>
    ''' Only the left button starts a drag. It saves the pointer's client position and the form's
    ''' screen position. Neither sub here sets MousedownState back to 0, so the drag lasts until the
    ''' caller resets it.
    ''' </summary>
    Public Sub ToolBar_MouseDown(ByVal theForm As Form, ByVal e As System.Windows.Forms.MouseEventArgs,
        ByRef MousedownState As Integer, ByRef MousedownLocation As Point, ByRef FormMousedownLocation As Point)
        If e.Button = MouseButtons.Left Then
            MousedownState = 1
            MousedownLocation = e.Location
            FormMousedownLocation = theForm.Location
        End If
    End Sub

    ''' <summary>
    ''' e.Location is relative to the form, and the form moves with the pointer, so the pointer goes
    ''' back to about MousedownLocation after each move. Each diff is therefore only the step since
    ''' the last event. Example: press at (10,5) with the form at (100,100), then move to (15,7):
    ''' diff is (5,2), and the form and FormMousedownLocation both become (105,102).
    ''' </summary>
    Public Sub ToolBar_MouseMove(ByVal theForm As Form, ByVal e As System.Windows.Forms.MouseEventArgs,
    ByRef MousedownState As Integer, ByRef MousedownLocation As Point, ByRef FormMousedownLocation As Point)

        If MousedownState > 0 Then
            Dim diffX As Integer = e.X - MousedownLocation.X
            Dim diffY As Integer = e.Y - MousedownLocation.Y

            theForm.Location = New Point(FormMousedownLocation.X + diffX, FormMousedownLocation.Y + diffY)

            ' The saved form position must advance by the same step, because the next diff is
            ' added to it. If it stayed at the press-time position, the form would jump back.
            FormMousedownLocation.X += diffX
            FormMousedownLocation.Y += diffY
        End If

    End Sub


    ''' <summary>
    ''' locateType picks where the form goes. 1 converts drawing coordinates fx, fy through
    ''' ConvertDrawing2Screen. 2 places it 2 pixels right of PopUpToolBar. 3 places it 400 pixels
    ''' left of FormMain's right edge, level with Splitter1. 4 takes fx, fy as screen coordinates.
    ''' Any other value places it 20 right of and 40 below DrawingToolBar. The result is then kept
    ''' on the primary screen.
    ''' </summary>
    Public Sub ToolBar_LoadLocate(ByVal theForm As Form, ByVal fx As Single, ByVal fy As Single, ByVal locateType As Integer)

        Dim NewPoint As New Point

        Select Case locateType
            Case 1
                ConvertDrawing2Screen(fx, fy, FormMain.PictureBox1, CurrentDrawingIndex, NewPoint.X, NewPoint.Y)
            Case 2
                ' PopUpToolBar's edges are in FormMain client coordinates, so PointToScreen turns
                ' them into screen coordinates for Location.
                NewPoint = FormMain.PointToScreen(New Point(FormMain.PopUpToolBar.Right + 2,
                                FormMain.PopUpToolBar.Top))
            Case 3
                'Top right under defaultsoptions
                NewPoint = New Point(FormMain.Right - 400,
                     FormMain.Top + FormMain.Splitter1.Top)

            Case 4
                ' CInt rounds to nearest, with halves going to the even number.
                NewPoint = New Point(CInt(fx), CInt(fy))

            Case Else
                NewPoint = FormMain.PointToScreen(New Point(FormMain.DrawingToolBar.Right + 20,
                                FormMain.DrawingToolBar.Top + 40))
        End Select
        ' The right and bottom edges are clamped first, then the left and top. A form larger than
        ' the screen therefore ends at 0. Example: on a 1920-wide screen with a 300-wide form, X
        ' of 1800 becomes 1620.
        If NewPoint.X > Screen.PrimaryScreen.Bounds.Width - theForm.Width Then
            NewPoint.X = Screen.PrimaryScreen.Bounds.Width - theForm.Width
        End If
        If NewPoint.Y > Screen.PrimaryScreen.Bounds.Height - theForm.Height Then
            NewPoint.Y = Screen.PrimaryScreen.Bounds.Height - theForm.Height
        End If

        If NewPoint.X < 0 Then NewPoint.X = 0
        If NewPoint.Y < 0 Then NewPoint.Y = 0

        theForm.Location = NewPoint

        'Note: for your multi-screen needs, you'll need to address the spanning-multi-monitors problem
        'One screen may be at 0,0 and the other one -1024,0 if it's to your left or 1280,0 if it's to your right

    End Sub
#End Region

End Module

'_______________________________________________________
'_______________________________________________________


Public Class TextFtIn
    Inherits TextBox

    ''' <summary>
    ''' Raised on Escape, at the end of tTextBoxClose, or on Leave.
    ''' </summary>
    Public Event Closed As EventHandler
    ''' <summary>
    ''' Raised only from tTextBoxClose, on the call that does not exit early to hide the box.
    ''' </summary>
    Public Event ValueChanged As EventHandler
    Private WithEvents toolTip1 As New System.Windows.Forms.ToolTip()

    ''' <summary>
    ''' Pixels added to each button's side and used as the gap between the two buttons.
    ''' </summary>
    Private bBorder As Integer = 2
    Private WithEvents btnEnter As System.Windows.Forms.Button
    Private WithEvents btnHelp As System.Windows.Forms.Button

    ''' <summary>
    ''' Chooses the parser in TextBoxTextChanged: 1 and 3 depend on UnitsCR, 2 is angles, 4 is plain
    ''' text, 5 is a percentage. FeetInchStringToDecimal leaves its outputs alone unless Style is 1
    ''' or 3.
    ''' </summary>
    Public Style As Integer = 1         'ft inches fraction
    Public ToolIndex As Integer = 1     'Target Talrarel Tool
    Public ToolButton As Integer = -2   'Target Talrarel Tool
    ''' <summary>
    ''' Holds the latest parse result. The parsers write it directly through their ByRef arguments.
    ''' </summary>
    Public Value As Double = 0
    Public ValueString As String = ""
    ''' <summary>
    ''' 1 is feet-inches and 2 is inches. 3 to 5 are m, cm and mm, which are parsed as plain
    ''' decimals.
    ''' </summary>
    Public UnitsCR As Integer = 1
    Public HelpString As String = ""
    Public HelpButton As Boolean = True
    Public EnterButton As Boolean = True
    ''' <summary>
    ''' TextBoxTextChanged redraws the tooltip only while this is True.
    ''' </summary>
    Private ToolTipVisible As Boolean = False
    Public LeaveEvent As Boolean = True
    ''' <summary>
    ''' When True, closing is done in two passes. tTextBoxClose first only hides the box.
    ''' VisibleChanged then calls tTextBoxClose again, and that second call raises ValueChanged and
    ''' Closed.
    ''' </summary>
    Public CloseNotVisible As Boolean = True
    Private HelpStringLines As Integer = 1
    ''' <summary>
    ''' These three flags drive the click-to-select behaviour in TextFtIn_MouseClick. TextFtIn_Enter
    ''' sets MouseCalling, and TextFtIn_Leave resets the other two.
    ''' </summary>
    Private CaretPosition As Boolean = False
    Private ClickedOnce As Boolean = False
    Private MouseCalling As Boolean = False


    ''' <summary>
    ''' The two square buttons are children of the box and are sized from the client height at
    ''' construction time. Help sits at the right edge and Enter sits to its left. Only
    ''' btnEnter.Left is moved later, in VisibleChanged.
    ''' </summary>
    Public Sub New()
        toolTip1.AutomaticDelay = 500

        btnEnter = New Button With {.Parent = Me}
        btnEnter.Size = New Size(Me.ClientSize.Height + bBorder, Me.ClientSize.Height + bBorder)
        btnEnter.Location = New Point(Me.ClientSize.Width - 2 * (Me.ClientSize.Height + bBorder), -1)
        btnEnter.Text = "^"
        btnEnter.TextAlign = ContentAlignment.TopCenter
        ' With TabStop off, the Tab key skips the buttons.
        btnEnter.TabStop = False

        btnHelp = New Button With {.Parent = Me}
        btnHelp.Size = New Size(Me.ClientSize.Height + bBorder, Me.ClientSize.Height + bBorder)
        btnHelp.Location = New Point(Me.ClientSize.Width - (Me.ClientSize.Height + bBorder), -1)
        btnHelp.Text = "?"
        btnHelp.TextAlign = ContentAlignment.TopCenter
        btnHelp.TabStop = False
        ' Keeps the selection highlighted while focus is on a button.
        Me.HideSelection = False

    End Sub
#Region "Sub - FeetInchStringToDecimal"
    ''' <summary>
    ''' Text whose trimmed length is over 2 is split into tokens. Shorter text is parsed as a
    ''' decimal only if it is numeric; otherwise the outputs keep their old values. The body reads
    ''' the field UnitsCR, not theUnitsCR.
    ''' </summary>
    Private Sub FeetInchStringToDecimal(ByVal theString As String, ByVal theUnitsCR As Integer, ByRef thisDec As Double, ByRef thisFeetStr As String)

        Dim thisSign As Integer = 1
        Dim thisSignStr As String = ""
        ' thisSign is needed because the feet token carries the minus sign, while the inches and
        ' fraction tokens are always added as positive numbers.
        If theString.Length > 0 AndAlso theString.Substring(0, 1) = "-" Then
            thisSign = -1
            thisSignStr = "-"
        End If

        Dim splitChar(1) As Char
        Dim thisFeet As Integer
        Dim thisDenom As Integer, thisNumer As Integer
        Dim thisDoubleVal As Double, thisIntVal As Integer

        Dim thisFeetValue As Double
        Dim thisInchesValue As Integer
        Dim thisFractionValue As Double


        If theString.Trim.Length > 2 Then

            splitChar(0) = " "c
            splitChar(1) = "/"c
            ' Splits at spaces and slashes into at most 3 parts, and the last part keeps the rest
            ' of the text. "4 3 1/2" gives "4", "3" and "1/2". The third part is then split again
            ' on the slash.
            Dim StringArray() As String = theString.Split(splitChar, 3)

            Dim Feetstring As String = StringArray(0)
            Dim RandNoOK As Boolean
            RandNoOK = Double.TryParse(Feetstring, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, thisDoubleVal)
            ' The cap keeps the later CInt(Math.Floor) within Integer range for large positive
            ' input.
            If thisDoubleVal > 9999999 Then thisDoubleVal = 9999999

            thisFeet = CInt(Math.Floor(thisDoubleVal))  'flatten
            If UnitsCR = 1 Then
                Select Case StringArray.Length
                    Case 1 'Only feet

                    Case 2 'Feet Inches
                        Int32.TryParse(StringArray(1), thisInchesValue)
                    Case 3 'Feet Inches Fraction
                        Int32.TryParse(StringArray(1), thisInchesValue)
                        splitChar = New Char() {"/"c}
                        Dim StringArray2() As String = StringArray(2).Split(splitChar, 2)
                        Select Case StringArray2.Length
                            Case 1 'No denominator
                                Double.TryParse(StringArray2(0), thisFractionValue)
                            Case Else ' include denominator
                                Int32.TryParse(StringArray2(0), thisNumer)
                                Int32.TryParse(StringArray2(1), thisDenom)
                                If thisDenom = 0 Then
                                    thisFractionValue = 0
                                Else
                                    thisFractionValue = thisNumer / thisDenom
                                End If
                        End Select
                    Case Else
                        Exit Sub
                End Select
            Else
                ' For inches, the first token is the whole inches. "3 1/2" splits on both the
                ' space and the slash into "3", "1", "2", so it goes to Case Else: 3 + 1/2 = 3.5.
                thisInchesValue = thisFeet
                thisFeet = 0

                If StringArray.Length > 1 Then
                    Select Case StringArray.Length
                        Case 1 'Only Inches
                            Int32.TryParse(StringArray(0), thisInchesValue)
                        Case 2 ' Inches fraction no denominator
                            Double.TryParse(StringArray(1), thisFractionValue)
                        Case Else ' All inches fraction
                            Int32.TryParse(StringArray(1), thisNumer)
                            Int32.TryParse(StringArray(2), thisDenom)
                            If thisDenom = 0 Then
                                thisFractionValue = 0
                            Else
                                thisFractionValue = thisNumer / thisDenom
                            End If
                    End Select
                End If
            End If
            Select Case Style
                Case 1
                Case 2 'Was used = Degrees minutes seconds - but no longer in use
                    Exit Sub
                Case 3
                Case Else
                    Exit Sub
            End Select


            ' If the first token was typed with a decimal separator, such as "4.25 3", the whole
            ' entry is taken as that decimal (4.25) and the other tokens are ignored.
            If thisDoubleVal.ToString.Trim.Length > 1 AndAlso thisDoubleVal.ToString.Contains(Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) Then
                thisFeetStr = DecimalToUnitString(thisDoubleVal, UnitsCR)
                thisDec = thisDoubleVal
            Else
                If UnitsCR = 1 Then ' ArchFeetInchString
                    ' Zero inches and fraction gives a whole-feet value, such as "10 0" giving 10
                    ' and 10' 0".
                    If (thisInchesValue + thisFractionValue) = 0 Then
                        thisDec = thisFeet
                        thisFeetStr = thisFeet.ToString & "' 0" & chr(34)
                    Else
                        ' "-0" parses as zero, which would lose the sign, so it is negated here.
                        ' "-0 6" gives -0.5.
                        If StringArray(0) = "-0" Then
                            thisDec = -1 * ((thisInchesValue + thisFractionValue) / 12)
                            thisFeetStr = "-0' " & thisInchesValue.ToString
                        Else
                            ' Example: "-4 6" gives -4 + (-1 × 6/12) = -4.5. "4 3 1/2" gives 4 +
                            ' 3.5/12 = 4.2917.
                            thisDec = thisFeet + (thisSign * ((thisInchesValue + thisFractionValue) / 12))
                            thisFeetStr = thisFeet.ToString & "' " & thisInchesValue.ToString
                        End If
                        ' The fraction is shown as typed and not reduced. "4 3 2/4" shows 4'
                        ' 3-2/4" while its value uses 0.5.
                        If (thisNumer <> 0) And (thisDenom <> 0) Then
                            thisFeetStr &= "-" & thisNumer.ToString & "/" & thisDenom.ToString & chr(34)
                        Else
                            thisFeetStr &= chr(34)
                        End If
                    End If
                Else ' Inches Only 
                    Dim FracHelp As String = ""
                    If thisFractionValue = 0 Then
                        thisDec = thisInchesValue
                        thisFeetStr = thisInchesValue.ToString & chr(34)
                    Else
                        thisDec = thisInchesValue + (thisSign * thisFractionValue)
                        thisFeetStr = thisSignStr & Math.Abs(thisInchesValue).ToString
                        If (thisNumer <> 0) And (thisDenom <> 0) Then
                            thisFeetStr &= " - " & thisNumer.ToString & " / " & thisDenom.ToString & chr(34)
                        Else
                            thisFeetStr &= chr(34)
                        End If
                    End If
                End If

            End If
        ElseIf IsNumeric(theString) Then
            ' A short numeric string such as "12" is taken directly as a decimal in the current
            ' units.
            Dim RandNoOK As Boolean
            RandNoOK = Double.TryParse(theString.Trim, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, thisDoubleVal)
            thisDec = thisDoubleVal

            thisFeetStr = DecimalToUnitString(thisDoubleVal, UnitsCR)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Splits on spaces into degrees, minutes and seconds. "47 3 22" gives 47 + 3/60 + 22/3600 =
    ''' 47.0561. A decimal entry takes the other path: it is split back into d, m, s for the text
    ''' only.
    ''' </summary>
    Private Sub AngleStringToDecimal(ByVal theString As String, ByRef thisDegrees As Double, ByRef thisAngleStr As String)
        Dim splitChar(1) As Char
        Dim thisSign As Integer
        Dim thisDeg As Integer, thisMin As Integer
        Dim thisSec As Double
        Dim thisDegValue As Double

        If theString.Trim.Length > 2 Then

            splitChar(0) = " "c
            splitChar(1) = " "c
            Dim StringArray() As String = theString.Split(splitChar, 3)
            Dim Degstring As String = StringArray(0)
            Dim RandNoOK As Boolean
            RandNoOK = Double.TryParse(Degstring, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, thisDegValue)
            thisDeg = CInt(Math.Floor(thisDegValue))  'flatten

            If thisDegValue.ToString.Trim.Length > 1 AndAlso thisDegValue.ToString.Contains(Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator) Then
                ' Example: 47.0561 gives 47 degrees, then 60 × 0.0561 = 3.366, so 3 minutes, then
                ' CInt(21.96) = 22 seconds.
                Value = thisDegValue
                thisDeg = CInt(Math.Floor(thisDegValue))  'flatten
                Dim dummyval As Double = 60 * (Value - thisDeg)  'as decimal minutes
                thisMin = CInt(Math.Floor(dummyval))
                thisSec = CInt(60 * (dummyval - thisMin))

            Else

                Select Case StringArray.Length
                    Case 1  'only degrees 
                    Case 2  'degrees minutes
                        Int32.TryParse(StringArray(1), thisMin)
                    Case 3  'degrees mins sec
                        Int32.TryParse(StringArray(1), thisMin)
                        Double.TryParse(StringArray(2), thisSec)
                End Select

                ' Same "-0" sign rescue as in the length parser: "-0 30" gives -0.5.
                If StringArray(0) = "-0" Then
                    thisDegrees = -1 * ((thisMin / 60) + (thisSec / 3600))
                Else
                    thisDegrees = (thisDeg) + (thisMin / 60) + (thisSec / 3600)  'comes as Decimal Value...We want angle for this...
                End If
            End If
        ElseIf IsNumeric(theString) Then
            Dim RandNoOK As Boolean = Double.TryParse(theString.Trim, Globalization.NumberStyles.Float,
                                                     Globalization.CultureInfo.CurrentCulture, thisDegrees)
            thisDeg = CInt(Math.Floor(thisDegrees))  'flatten
        End If
        ' Built on every path from the integer degrees and minutes. Short non-numeric text yields
        ' "0d 0m 0s".
        thisAngleStr = thisDeg.ToString & "d " & thisMin.ToString & "m " & thisSec.ToString & "s"

    End Sub

    ''' <summary>
    ''' Rebuilds Value, ValueString, HelpString and HelpStringLines from Text, according to Style
    ''' and UnitsCR. It runs on every TextChanged and when ShowHideHelp is asked to update. Any
    ''' exception sets ValueString to "XXX", and Value keeps whatever was already written.
    ''' </summary>
    Public Sub TextBoxTextChanged()

        Try
            Dim RandNoOK As Boolean
            Select Case Style
                Case 1, 3

                    Dim Thisunit As String = GetUnitsStr(UnitsCR)
                    Select Case UnitsCR
                        Case 1
                            FeetInchStringToDecimal(Me.Text, Me.UnitsCR, Value, ValueString)
                            HelpString = "Enter the value as Decimal XXX.XXX or" & _
                                                      chr(10) & "Feet Inches Fraction separated by spaces FF II f/f" & _
                                                 chr(10) & "Examples: 4 3 1/2 = 4' 3-1/2" & chr(34) & " = 4.2917" & _
                                                 chr(10) & "          0 0 1/2 = 0' 0-1/2" & chr(34) & " = 0.0417" & _
                    chr(10) & "Current:  " & Value.ToString("f3") & Thisunit & "  =  " & ValueString

                            HelpStringLines = 4
                        Case 2
                            FeetInchStringToDecimal(Me.Text, Me.UnitsCR, Value, ValueString)
                            HelpString = "Enter the value as Decimal XXX.XXX or" & _
                                 chr(10) & "Inches Fraction separated by spaces II f/f" & _
                                                 chr(10) & "Examples: 3 1/2 = 3-1/2" & chr(34) & " = 3.5" & _
                                                 chr(10) & "          0 1/2 = 0-1/2" & chr(34) & " = 0.0417" & _
                    chr(10) & "Current:  " & Value.ToString("f3") & Thisunit & "  =  " & ValueString

                            HelpStringLines = 4
                        ' Metric units use a plain decimal parse, and ValueString is not updated
                        ' here. A failed TryParse sets Value to 0.
                        Case Else
                            HelpString = "Enter the value as Decimal XXX.XXX" & Thisunit
                            RandNoOK = Double.TryParse(Me.Text, Globalization.NumberStyles.Float,
                            Globalization.CultureInfo.CurrentCulture, Value)
                            HelpStringLines = 1
                    End Select


                Case 2 'Was used = Degrees minutes seconds 
                    AngleStringToDecimal(Me.Text, Value, ValueString)
                    HelpString = "Enter the value as Decimal XXX.XXX or" & _
                    chr(10) & "Degrees Minutes Seconds separated by spaces DD MM SS" & _
                                 chr(10) & "Example: 47 3 22 = 47.0561 deg" & _
                    chr(10) & "Current:  " & Value.ToString("f3") & " deg = " & ValueString
                    HelpStringLines = 4
                ' Plain-text mode leaves Value and ValueString unchanged; the text itself is the
                ' result.
                Case 4  'text
                    HelpString = "Enter the Text."
                    HelpStringLines = 1
                Case 5  'percentage
                    Dim percenstr As String = ""

                    ' The percent sign is stripped, so "2%" and "2" both give Value 2.
                    If Me.Text.Contains("%") Then
                        percenstr = Me.Text.Replace("%", "")
                    Else
                        percenstr = Me.Text

                    End If
                    RandNoOK = Double.TryParse(percenstr, Globalization.NumberStyles.Float,
                                               Globalization.CultureInfo.CurrentCulture, Value)

                    HelpString = "Enter the value as Decimal XXX.XXX Percentage" & _
                                 chr(10) & "Example: 2 = 2% = 2/100" & _
                                 chr(10) & chr(10) & "Current  " & Value.ToString("f3") & " %"
                    HelpStringLines = 3

            End Select
            ' update is passed as False, because True would make ShowHideHelp call back into this
            ' method.
            If ToolTipVisible Then ShowHideHelp(True, False)
        Catch ex As Exception
            ValueString = "XXX"
        End Try

    End Sub

    Private Sub tTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.TextChanged

        TextBoxTextChanged()

    End Sub

    ''' <summary>
    ''' Enter and Escape are handled only when EnterButton is True.
    ''' </summary>
    Private Sub tTextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If EnterButton Then
            Select Case (e.KeyCode)
                Case Keys.Enter
                    tTextBoxClose()
                Case Keys.Escape
                    Me.toolTip1.Hide(Me)
                    ' Clearing CloseNotVisible before hiding stops VisibleChanged from running
                    ' tTextBoxClose, so Escape raises only Closed and never ValueChanged. The flag
                    ' stays False after this.
                    CloseNotVisible = False
                    Me.Visible = False
                    RaiseEvent Closed(Me, New EventArgs())
                    'Tried to be a plus and signal closed with no change value 
                    'or was close to change line style...never mind
            End Select
        End If
    End Sub

    ''' <summary>
    ''' With CloseNotVisible set and the box shown, the first call only hides the box. The resulting
    ''' VisibleChanged calls this again, and that call raises ValueChanged and then Closed.
    ''' </summary>
    Public Sub tTextBoxClose()

        If ToolTipVisible Then toolTip1.Hide(Me)

        If CloseNotVisible AndAlso Me.Visible Then
            Me.Visible = False
            Exit Sub
        End If
        RaiseEvent ValueChanged(Me, New EventArgs())
        RaiseEvent Closed(Me, New EventArgs())
    End Sub

    Public Sub btnEnter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEnter.Click
        tTextBoxClose()
    End Sub

    Private Sub btn1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnEnter.MouseMove, btnHelp.MouseMove
        ' Shows the arrow cursor over the buttons instead of the text-box cursor.
        Cursor.Current = Cursors.Arrow
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ShowHideHelp(Not (ToolTipVisible), False)
    End Sub

    ''' <summary>
    ''' Turning help on can first reparse the text. The tooltip is placed above the box, raised 24
    ''' pixels per help line, scaled from 96 DPI. Example: 4 lines at 144 DPI gives -144. With
    ''' HelpButton False, nothing is shown and ToolTipVisible stays False.
    ''' </summary>
    Public Sub ShowHideHelp(ByVal thisState As Boolean, ByVal update As Boolean)
        If thisState Then
            If update Then tTextBox_TextChanged(0, Nothing)
            If HelpButton Then
                Dim DpiScaler As Double
                Using g = Me.CreateGraphics()
                    DpiScaler = g.DpiX / 96.0F
                End Using

                Me.toolTip1.Show(HelpString, Me, New Point(-30, CInt((-HelpStringLines) * 24 * DpiScaler)))

                ToolTipVisible = True
            End If
        Else
            Me.toolTip1.Hide(Me)
            ToolTipVisible = False
        End If
    End Sub

    ''' <summary>
    ''' When shown, Enter moves just left of Help, or takes Help's slot when Help is hidden.
    ''' </summary>
    Private Sub TextFtIn_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        If Me.Visible Then
            If HelpButton Then
                btnHelp.Visible = True
                btnEnter.Left = btnHelp.Left - (btnEnter.Width + bBorder)
                ' Hides any old tooltip.
                ShowHideHelp(False, True)
            Else
                btnHelp.Visible = False
                btnEnter.Left = btnHelp.Left
                ' HelpButton is False here, so this only reparses the text and shows no tooltip.
                ShowHideHelp(Me.Visible, True)
            End If

            If EnterButton Then
                btnEnter.Visible = True
            Else
                btnEnter.Visible = False
            End If
        Else
            'Not Visible
            If CloseNotVisible Then tTextBoxClose()
        End If

    End Sub

    ''' <summary>
    ''' Clears ValueString only and leaves Value as it is.
    ''' </summary>
    Public Sub Zero()
        Dim Dummy1 As Object = 0
        ValueString = ""
        Dim Dummy3 As Object = 0
        Dim Dummy4 As Object = ""
    End Sub

#Region "Sub - DecimalToUnitString"
    ''' <summary>
    ''' tDecimal is Single, so a Double Value passed in keeps about seven significant digits. Case 1
    ''' reads feet: 4.2917 gives 4 feet, then 0.2917 × 12 = 3.5 inches, then 3 inches with 0.5 left.
    ''' The remainder goes to MakeFraction32 counted in 32nds, here 16.
    ''' </summary>
    Public Function DecimalToUnitString(ByVal tDecimal As Single, ByVal theUnits As Integer) As String
        Dim tInches, tFeet, tFraction, signdbl As Single
        Dim tFractionStr As String
        Dim sign As Int32 = 1

        Select Case theUnits
            Case 1
                tFeet = Fix(tDecimal)
                tFraction = (tDecimal - tFeet) * 12
                tInches = Fix(tFraction)
                tFraction = tFraction - tInches
                ' Carries a full 12 inches over into a foot, in either sign.
                If Fix(tInches) = 12 Then tFeet += 1 : tInches = 0
                If Fix(tInches) = -12 Then tFeet -= 1 : tInches = 0
                DecimalToUnitString = tFeet.ToString & "' " & tInches.ToString
                If Not (tFraction = 0) Then
                    DecimalToUnitString &= "-" & MakeFraction32(tFraction * 32) & chr(34)
                Else
                    DecimalToUnitString &= chr(34)
                End If

            ' Case 2 reads inches. Whole inches are split into feet and inches, and the sign is
            ' applied to each part. Example: 15.5 gives 1' 3 with 0.5 inch, which is 16 32nds.
            Case 2
                signdbl = Math.Sign(tDecimal)
                tDecimal = Math.Abs(tDecimal)
                tFeet = Fix(tDecimal)
                tFraction = tDecimal - tFeet
                tFractionStr = MakeFraction32(signdbl * 32 * tFraction)
                ' A non-empty fraction string is swapped for a single space. The fraction itself
                ' comes from the second MakeFraction32 call below.
                If Not (tFractionStr = "") Then tFractionStr = " "


                DecimalToUnitString = (signdbl * Int(tFeet / 12)).ToString & "' " & _
                                      (signdbl * (tFeet - Int(tFeet / 12) * 12)).ToString & _
                                       tFractionStr & MakeFraction32(signdbl * 32 * tFraction) & chr(34)

            Case Else
                ' The suffix comes from the field UnitsCR, not theUnits.
                Dim Thisunit As String = GetUnitsStr(UnitsCR)

                DecimalToUnitString = tDecimal.ToString & Thisunit
        End Select

    End Function
#End Region

#Region "Funktion - GetUnitsStr"
    ''' <summary>
    ''' Any code other than 1 to 5 returns an empty suffix.
    ''' </summary>
    Private Function GetUnitsStr(ByVal thisUnitsCR As Integer) As String
        Dim Thisunit As String = ""

        Select Case thisUnitsCR
            Case 1
                Thisunit = " ft"
            Case 2
                Thisunit = " in"
            Case 3
                Thisunit = " m"
            Case 4
                Thisunit = " cm"
            Case 5
                Thisunit = " mm"
        End Select
        Return Thisunit
    End Function
#End Region

    Private Sub TextFtIn_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        Me.SelectAll()
        ' Records whether focus came by a mouse press rather than by keyboard. The click handler
        ' uses this.
        If MouseButtons = MouseButtons.None Then
            MouseCalling = False
        Else
            MouseCalling = True
        End If
    End Sub
    ''' <summary>
    ''' Resets the click sequence. When LeaveEvent is set and the box hides here, VisibleChanged
    ''' runs the two-pass close, which raises Closed. That is why Closed is raised here only when
    ''' the box did not hide.
    ''' </summary>
    Private Sub TextFtIn_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        DeselectAll()
        ClickedOnce = False
        CaretPosition = False
        If LeaveEvent Then
            toolTip1.Hide(Me)
            Dim closedByHide As Boolean = CloseNotVisible AndAlso Me.Visible
            If CloseNotVisible Then Me.Visible = False
            DeselectAll()
            If Not closedByHide Then RaiseEvent Closed(Me, New EventArgs())
        End If
    End Sub

    ''' <summary>
    ''' After a mouse-driven focus, the first left click selects all the text, because the click's
    ''' own mouse-up can undo the SelectAll done in Enter. The second click clears the selection so
    ''' the caret can be placed. Later clicks are left alone until Leave resets the flags.
    ''' </summary>
    Private Sub TextFtIn_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick

        If e.Button = MouseButtons.Left Then
            If MouseCalling Then
                ' Selecting Text 
                If Not (ClickedOnce) Then
                    Me.SelectAll() ' ReadOnly formerly set = FALSE
                    ClickedOnce = True
                ElseIf Not (CaretPosition) Then
                    DeselectAll()
                    CaretPosition = True
                End If
            Else
                MouseCalling = False
                ' This is a check if second click gives the caret position - but only by moving the mouse over the retangle
            End If
        End If
    End Sub

End Class
