''' <summary>
''' FormMain's own caption buttons. Controls(i) is the button whose click sets ButtonClicked = i
''' (1 close, 2 maximize, 3 minimize, 4 help, 5 about, laid out from the right; 6 the label);
''' index 0 holds no button.
''' </summary>
Public Class ButtonBar
    Inherits Panel

    Public Event SelectionChanged As EventHandler
    Public ButtonClicked As Integer
    Public fontok As Boolean            'Marlett is installed, so the buttons show its glyphs
    Public ToolTip1 As New ToolTip

    ''' <summary>
    ''' spacing: gap between buttons; border: margin round them; then button back, glyph and hover colours.
    ''' </summary>
    Public Sub New(ByVal spacing As Integer, ByVal border As Integer, ByVal backCol As Color, ByVal foreCol As Color, ByVal hoverCol As Color)
        Dim names() As String = {"", "CloseBtn", "MaximizeBtn", "MinimizeBtn", "HelpBtn", "AboutBtn"}
        Dim tips() As String = {"", "Close", "Maximize Window", "Minimize Window", "Help", "About"}
        Dim glyphs() As String = {"", "X", "[]", "_", "?", "i"}
        Dim b As Button
        Dim i As Integer
        Dim bw As Integer = 26, bh As Integer = 20

        Using f As New Font("Marlett", 10)
            fontok = (f.Name = "Marlett")
        End Using
        If fontok Then glyphs = New String() {"", "r", "1", "0", "s", "i"}

        BackColor = Color.Transparent
        Size = New Size(2 * border + 5 * bw + 4 * spacing, 2 * border + bh)
        Controls.Add(New Label With {.Visible = False})
        For i = 1 To 5
            b = New Button With {.Name = names(i), .Text = glyphs(i), .Size = New Size(bw, bh), .TabStop = False, _
                .FlatStyle = FlatStyle.Flat, .BackColor = backCol, .ForeColor = foreCol}
            b.Location = New Point(Width - border - i * bw - (i - 1) * spacing, border)
            b.FlatAppearance.BorderSize = 0
            b.FlatAppearance.MouseOverBackColor = hoverCol
            If fontok Then b.Font = New Font("Marlett", 10)
            ToolTip1.SetToolTip(b, tips(i))
            AddHandler b.Click, AddressOf Button_Click
            Controls.Add(b)
        Next
        Dim l As New Label With {.AutoSize = False, .Size = New Size(0, bh)}
        AddHandler l.Click, AddressOf Button_Click
        Controls.Add(l)
    End Sub

    Private Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        ButtonClicked = Controls.IndexOf(sender)
        RaiseEvent SelectionChanged(Me, EventArgs.Empty)
    End Sub
End Class
