Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

''' <summary>
''' Base of the eBook ribbon screens: a ribbon on top, a client panel that holds the screen and a
''' status bar that shows the form name and a program message. bEnableEvents is True between
''' handlers; a handler clears it while it runs so that events raised meanwhile are dropped.
''' </summary>
Public Class eBookGeneralRibbonForm
    Inherits RibbonForm

    Public WithEvents RibbonControl As RibbonControl
    Public WithEvents RibbonStatusBar As RibbonStatusBar
    Public WithEvents ClientPanel As DevExpress.XtraEditors.PanelControl
    Public WithEvents GeneralSmallImageCollection As DevExpress.Utils.ImageCollection
    Public WithEvents RepositoryItemProgressBar1 As DevExpress.XtraEditors.Repository.RepositoryItemProgressBar
    Public WithEvents FormNameBarStaticItem As BarStaticItem
    Public WithEvents ProgramMessageBarStaticItem As BarStaticItem

    Public bEnableEvents As Boolean = True
    ''' <summary>True until a form's first Load has run (012 xCNP150010 loads its data once).</summary>
    Public bStart As Boolean = True

    Public Property DescripcionFormulario As String = String.Empty
    Public Property FechaCreacionFormulario As Date
    Public Property FechaModificacionFormulario As Date
    Public Property ProgramadorAutor As String = String.Empty
    Public Property ProgramadorUltimaModificación As String = String.Empty
    Public Property UrlDocumentation As String = String.Empty

    Public Sub New()
        MyBase.New()
        InitializeBase()
    End Sub

    Private Sub InitializeBase()
        Me.RibbonControl = New RibbonControl()
        Me.RibbonStatusBar = New RibbonStatusBar()
        Me.ClientPanel = New DevExpress.XtraEditors.PanelControl()
        Me.GeneralSmallImageCollection = New DevExpress.Utils.ImageCollection()
        Me.RepositoryItemProgressBar1 = New DevExpress.XtraEditors.Repository.RepositoryItemProgressBar()
        Me.FormNameBarStaticItem = New BarStaticItem()
        Me.ProgramMessageBarStaticItem = New BarStaticItem()
        Me.SuspendLayout()

        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Dock = DockStyle.Top
        Me.RibbonControl.Items.AddRange(New BarItem() {Me.FormNameBarStaticItem, Me.ProgramMessageBarStaticItem})
        Me.RibbonControl.RepositoryItems.Add(Me.RepositoryItemProgressBar1)
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar

        Me.FormNameBarStaticItem.Name = "FormNameBarStaticItem"
        Me.ProgramMessageBarStaticItem.Name = "ProgramMessageBarStaticItem"
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Dock = DockStyle.Bottom
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.ItemLinks.Add(Me.FormNameBarStaticItem)
        Me.RibbonStatusBar.ItemLinks.Add(Me.ProgramMessageBarStaticItem)

        Me.ClientPanel.Name = "ClientPanel"
        Me.ClientPanel.Dock = DockStyle.Fill

        Me.Controls.Add(Me.ClientPanel)
        Me.Controls.Add(Me.RibbonStatusBar)
        Me.Controls.Add(Me.RibbonControl)
        Me.Ribbon = Me.RibbonControl
        Me.StatusBar = Me.RibbonStatusBar
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Shows the message in the status bar at once, even inside a long handler.</summary>
    Public Sub SetProgramMessage(ByVal Message As String)
        Me.ProgramMessageBarStaticItem.Caption = If(Message, String.Empty)
        Me.RibbonStatusBar.Refresh()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        If String.IsNullOrEmpty(Me.FormNameBarStaticItem.Caption) Then Me.FormNameBarStaticItem.Caption = Me.Name
        MyBase.OnLoad(e)
    End Sub
End Class
