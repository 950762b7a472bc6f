''' <summary>
''' Shows a splash window sized to its picture, with the application version centred beneath a title
''' label and an extra label added when Talrarel.DemoMode is above zero. If started is false, a
''' background worker waits about four seconds and its completion handler closes the form; otherwise
''' the corner button is shown and the form stays open until it is clicked.
''' </summary>
Public Class StartUp
    Private Sub StartUp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If onerrflag = True Then On Error Resume Next
        Me.Width = PictureBox1.Width
        Me.Height = PictureBox1.Height
        PictureBox1.Left = 0
        PictureBox1.Top = 0
        Label1.Left = Me.Width / 2 - Label1.Width / 2
        Label2.Left = Label1.Left
        ' The bottom of Label1 sits at the vertical middle: a 400-high form with a 20-high label
        ' gives Top 180.
        Label1.Top = Me.Height / 2 - Label1.Height
        Label2.Top = Label1.Top + Label1.Height
        Label2.Text = My.Application.Info.Version.ToString
        Label4.Top = Label2.Bottom
        ' This pins the button to the picture's top-right corner.
        Button1.Left = PictureBox1.Right - Button1.Width
        Button1.Top = PictureBox1.Top
        Me.TopMost = True
        Me.BringToFront()
        If Talrarel.DemoMode > 0 Then
            Label3.Left = (Me.Width / 2) - (Label3.Width / 2)
            Label3.Visible = True
            Label3.Top = Label2.Top + Label2.Height
            Label3.BringToFront()
        End If
        If started = True Then
            Button1.Visible = True
        Else
            Dim bgw As New System.ComponentModel.BackgroundWorker
            AddHandler bgw.DoWork, AddressOf bgw_DoWork
            AddHandler bgw.RunWorkerCompleted, AddressOf bgw_RunWorkerCompleted
            bgw.RunWorkerAsync()
        End If

    End Sub
    Private Sub bgw_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim end1 As Date
        Dim exc As Exception
        Try
            ' The wait spins on the worker thread, so the UI thread keeps painting the splash.
            end1 = Now.AddSeconds(4)
            Do

            Loop Until Now >= end1
        Catch exc
        End Try
    End Sub
    Private Sub bgw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' The worker was started from the UI thread, so this handler runs there and can close the
        ' form directly.
        Me.Close()
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If onerrflag Then On Error Resume Next
        Me.Close()
    End Sub
End Class
