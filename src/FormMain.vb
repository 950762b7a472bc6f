' Holds part of the application's main form: the constructor runs the designer's
' InitializeComponent, Dispose releases the designer's component container before the base form,
' and the region declares the designer's controls. These include toolbars with editing and
' run-rail buttons, scroll bars, panels, splitters, tab pages, file dialogs and a timer. Some
' fields are built by their initializers before InitializeComponent runs: a ButtonBar, a hidden
' TextFtIn, an autocomplete list, five tab pages, a ten-slot integer array and a flag.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Threading
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

    Public WithEvents CloseBBar As New ButtonBar(2, 4, Color.Silver, Color.DimGray, Color.AntiqueWhite)
    ''' <summary>
    ''' Field initializers run before the constructor body, so setting Parent puts this control in
    ''' the form's Controls before InitializeComponent runs. It stays hidden until some code sets
    ''' Visible.
    ''' </summary>
    Public WithEvents tText1 As New TextFtIn With {.Parent = Me, .Visible = False}
    ''' <summary>
    ''' Starts empty; nothing here adds entries to it.
    ''' </summary>
    Dim acSource As New AutoCompleteStringCollection
    ''' <summary>
    ''' These pages are created apart from the designer and belong to no TabControl until code adds
    ''' them.
    ''' </summary>
    Dim TabPage1 As New TabPage
    Dim TabPage2 As New TabPage
    Dim TabPage3 As New TabPage
    Dim TabPage4 As New TabPage
    Dim TabPage5 As New TabPage
    ''' <summary>
    ''' A bound of 9 gives indices 0 through 9, ten elements, all starting at zero.
    ''' </summary>
    Dim LastToolMasterCol(9) As Integer
    ''' <summary>
    ''' Starts False, and nothing in this file changes it.
    ''' </summary>
    Dim ClipboardListenerSupported As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The container is released only on an explicit Dispose call (disposing True). The Nothing
        ' check covers a form whose container was never created.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Runs on both paths, so the base form always releases its own handle and child controls.
        MyBase.Dispose(disposing)
    End Sub

#Region "WinForm Designer Stuff"
    ''' <summary>
    ''' WithEvents lets Handles clauses wire these controls' events. Assigning a new object to a
    ''' field moves those handlers onto it.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents ToolBar_CADedit As System.Windows.Forms.ToolBar
    Friend WithEvents CADedit_Delete As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_Copy As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolBar_Runrail As System.Windows.Forms.ToolBar
    Friend WithEvents HScroll1 As System.Windows.Forms.HScrollBar
    Friend WithEvents VScroll1 As System.Windows.Forms.VScrollBar
    Friend WithEvents TabControl2 As System.Windows.Forms.TabControl
    Friend WithEvents DrawToolButtons As System.Windows.Forms.ImageList
    Friend WithEvents CADedit_Move As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_Info As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_ChangeProperties As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_Align As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_Rotate As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_Size As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_FlipUpDown As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_FlipLeftRight As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_Offset As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_DivideAtPoint As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_DivideIntoSegments As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_DivideAtIntersection As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_DivideAtSpacing As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_Trim As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_Extend As System.Windows.Forms.ToolBarButton
    Friend WithEvents CADedit_ObjectEditor As System.Windows.Forms.ToolBarButton
    Friend WithEvents Runrail_UnCouple As System.Windows.Forms.ToolBarButton
    Friend WithEvents Runrail_ChangeTurnout As System.Windows.Forms.ToolBarButton
    Friend WithEvents FiguresTab As System.Windows.Forms.TabPage
    Friend WithEvents FiguresList As System.Windows.Forms.ListBox
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents ObjectsTab As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Runrail_CarSize As System.Windows.Forms.ToolBarButton
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The unqualified types here resolve through the System.Windows.Forms import.
    ''' </summary>
    Friend WithEvents HScrollBar1 As HScrollBar
    Friend WithEvents VScrollBar1 As VScrollBar
    Friend WithEvents VScrollBar2 As VScrollBar
    Friend WithEvents HScrollBar2 As HScrollBar
    Friend WithEvents PanelBottom As Panel
    Friend WithEvents PanelRight As Panel
    Friend WithEvents SplitterVert As Splitter
    Friend WithEvents PanelLeft As Panel
    Friend WithEvents SplitterHorz As Splitter
    Friend WithEvents PanelTop As Panel
    Friend WithEvents PanelMain As Panel
#End Region
End Class
