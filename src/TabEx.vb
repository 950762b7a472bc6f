' An owner-drawn tab strip paints every tab header with a background, a close "X" at its right
' end, the optional shared TabIcon and the page text, using colors from Talrarel. The mouse
' handlers keep MouseIndex (the hovered tab, -1 for none) and MouseState (0 idle, 1 pressed, 2
' pointer over the close area), and OnPaint reads both. TabClosed fires when a left press is
' released over the close area of the selected tab. The control itself removes no page.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Text

'------------------------------------------------------------
Public Class TabEx
    Inherits Windows.Forms.TabControl

    Public Event TabClosed As EventHandler

    Public TabIcon As Bitmap = Nothing
    ''' <summary>
    ''' Sets the close glyph's box and the width of the close zone used by the mouse handlers.
    ''' </summary>
    Public ButtonSize As New Size(16, 16)
    Private MouseState As Integer
    Private MouseIndex As Integer = -1

    Public Sub New()
        DoubleBuffered = True
        Alignment = TabAlignment.Top
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        ' Enabling UserPaint once the control exists lets OnPaint draw the headers, at a fixed 22
        ' px header height.
        SetStyle(ControlStyles.UserPaint, True)
        SizeMode = TabSizeMode.Normal
        ItemSize = New Size(200, 22)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim g As Graphics = e.Graphics
        g.SmoothingMode = SmoothingMode.HighQuality
        g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

        Using brushTextColor As New SolidBrush(Color.FromArgb(255, Talrarel.CrTextColor)),
        brushClosing As New SolidBrush(Color.DimGray),
        brushClosing2 As New SolidBrush(Color.LightGray),
        brushBack As New SolidBrush(Color.FromArgb(255, Talrarel.CrBackColorDark)),
        brushBackHighlight As New SolidBrush(Color.FromArgb(100, Talrarel.CrBackColorLight)),
        brushBackHighlight2 As New SolidBrush(Color.FromArgb(200, Talrarel.CrBackColorLight)),
        penLine As New Pen(Color.FromArgb(255, 200, 200, 200)),
        penSelect As New Pen(Color.FromArgb(255, Color.Chocolate), 2),
        brushShadow As New SolidBrush(Color.FromArgb(5, Talrarel.CrBackColorLight)),
        fontClose As New Font(Me.Font.Name, Me.Font.Size, FontStyle.Bold),
        brushCloseText As New SolidBrush(Talrarel.CrTextColor)

            Dim rect As Rectangle
            Dim iconW As Integer
            For i As Integer = 0 To Me.TabPages.Count - 1

                'draw background
                rect = Me.GetTabRect(i)

                ' The glyph sits ButtonSize.Width+1 px in from the right and is centered
                ' vertically: a 22 px tab gives (22 - 16) / 2 = 3.
                Dim closeX As Integer = rect.X + rect.Width - (ButtonSize.Width + 1)
                Dim closeY As Integer = rect.Y + (rect.Height - ButtonSize.Height) / 2

                If Me.SelectedIndex = i Then
                    ' The selected tab is filled shifted 2 px up and left, then underlined near
                    ' the bottom of the header row.
                    g.FillRectangle(brushBackHighlight, New Rectangle(rect.Location.X - 2, rect.Location.Y - 2, rect.Width, rect.Height + 1))
                    g.DrawLine(penSelect, New Point(rect.X - 2, rect.Y + Me.ItemSize.Height - 2), New Point(rect.X + rect.Width - 2, rect.Y + Me.ItemSize.Height - 2))
                Else
                    g.FillRectangle(brushBack, rect)
                End If
                If i = MouseIndex Then
                    g.FillRectangle(brushBackHighlight2, rect)
                    g.DrawString("X", fontClose, brushCloseText, CSng(closeX), CSng(closeY))
                    ' State 2 marks the pointer over the close zone, so a gray box with a light
                    ' "X" is drawn over the plain glyph.
                    If MouseState = 2 Then
                        Dim rectC As New Rectangle(closeX - 2, closeY, ButtonSize.Width, ButtonSize.Height)
                        g.FillRectangle(brushClosing, rectC)
                        g.DrawString("X", fontClose, brushClosing2, CSng(closeX), CSng(closeY))
                    End If
                Else
                    g.DrawString("X", fontClose, brushCloseText, CSng(closeX), CSng(closeY))
                End If

                iconW = 0
                If Not TabIcon Is Nothing Then
                    ' The icon is 60% of the tab height and starts 20% down, which centers it. The
                    ' text is then shifted right by its width.
                    iconW = CInt(0.6 * rect.Height)
                    g.DrawImage(TabIcon, New Rectangle(rect.X + 3, CInt(rect.Y + (0.2 * rect.Height)), CInt(0.6 * rect.Height), CInt(0.6 * rect.Height)))
                End If

                Dim strSize = g.MeasureString(Me.TabPages(i).Text, Me.Font)
                closeX = iconW + rect.X
                closeY = CInt(rect.Y + ((rect.Height - strSize.Height) / 2))
                g.DrawString(Me.TabPages(i).Text, Me.Font, brushTextColor, CSng(closeX), CSng(closeY))
            Next

            ' A separator runs the full width just below the header row.
            g.DrawLine(penLine, New Point(0, Me.ItemSize.Height + 2), New Point(Me.Width, Me.ItemSize.Height + 2))

        End Using
        g = Nothing
    End Sub


    Private Sub Tab_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' Any press while a tab is selected arms closing (state 1), wherever it lands. MouseMove
        ' and MouseUp decide whether it counts.
        ToolsHide()
        If Me.SelectedIndex > -1 Then MouseState = 1 Else MouseState = 0
        Invalidate()
    End Sub

    Private Sub Tab_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove

        For i As Integer = 0 To Me.TabCount - 1
            Dim rect As Rectangle = Me.GetTabRect(i)
            If rect.Contains(e.Location) Then
                MouseIndex = i
                ' The close zone is tested on x only: the last ButtonSize.Width px of the tab.
                ' State 2 is set only from idle, so an armed press stays armed inside the zone;
                ' moving out resets to 0 and disarms it.
                If e.X > rect.X + rect.Width - ButtonSize.Width Then
                    Me.Cursor = Cursors.Hand
                    If MouseState = 0 Then MouseState = 2
                Else
                    Me.Cursor = Cursors.Default
                    MouseState = 0
                End If
                Exit For
            End If
        Next

        Invalidate()
    End Sub

    Private Sub Tab_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp

        If Me.SelectedIndex > -1 Then
            Dim rect As Rectangle = Me.GetTabRect(Me.SelectedIndex)
            ' The event carries no index, so handlers use SelectedIndex to find the tab whose
            ' close zone was released on.
            If MouseState = 1 AndAlso e.Button = Windows.Forms.MouseButtons.Left AndAlso
                e.X > rect.X + rect.Width - ButtonSize.Width Then
                RaiseEvent TabClosed(Me, New EventArgs)
            End If
        End If
        ' Every release ends the press, whether or not a tab closed.
        MouseState = 0
        Invalidate()
    End Sub

    Private Sub Tab_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        ' Clears the hover so no tab keeps its highlight once the pointer leaves.
        MouseState = 0
        MouseIndex = -1
        Invalidate()
    End Sub

End Class
