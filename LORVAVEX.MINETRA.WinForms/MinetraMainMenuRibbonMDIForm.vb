Imports DevExpress.XtraBars
Imports DevExpress.XtraBars.Ribbon

''' <summary>
''' Base of a program's main window: an MDI container whose ribbon pages are the program's menu,
''' with an application menu, a tool bar at the right and a status bar that shows a program
''' message. bEnableEvents is True between handlers, as in eBookGeneralRibbonForm.
''' </summary>
Public Class MinetraMainMenuRibbonMDIForm
    Inherits RibbonForm

    Public WithEvents RibbonControl As RibbonControl
    Public WithEvents RibbonStatusBar As RibbonStatusBar
    Public WithEvents MainApplicationMenu As ApplicationMenu
    Public WithEvents MainDefaultLookAndFeel As DevExpress.LookAndFeel.DefaultLookAndFeel
    Public WithEvents LargeImage As DevExpress.Utils.ImageCollection
    Public WithEvents SmallImageStatus As DevExpress.Utils.ImageCollection
    Public WithEvents XtraMinetraToolBar1 As ToolStrip
    Public WithEvents ProgramMessageBarStaticItem As BarStaticItem

    Public bEnableEvents As Boolean = True

    Public Sub New()
        MyBase.New()
        InitializeBase()
    End Sub

    Private Sub InitializeBase()
        Me.RibbonControl = New RibbonControl()
        Me.RibbonStatusBar = New RibbonStatusBar()
        Me.MainApplicationMenu = New ApplicationMenu()
        Me.MainDefaultLookAndFeel = New DevExpress.LookAndFeel.DefaultLookAndFeel()
        Me.LargeImage = New DevExpress.Utils.ImageCollection()
        Me.SmallImageStatus = New DevExpress.Utils.ImageCollection()
        Me.XtraMinetraToolBar1 = New ToolStrip()
        Me.ProgramMessageBarStaticItem = New BarStaticItem()
        Me.SuspendLayout()

        Me.IsMdiContainer = True
        Me.RibbonControl.Name = "RibbonControl"
        Me.RibbonControl.Dock = DockStyle.Top
        Me.RibbonControl.LargeImages = Me.LargeImage
        Me.RibbonControl.Items.AddRange(New BarItem() {Me.ProgramMessageBarStaticItem})
        Me.RibbonControl.StatusBar = Me.RibbonStatusBar
        Me.MainApplicationMenu.Ribbon = Me.RibbonControl

        Me.ProgramMessageBarStaticItem.Name = "ProgramMessageBarStaticItem"
        Me.RibbonStatusBar.Name = "RibbonStatusBar"
        Me.RibbonStatusBar.Dock = DockStyle.Bottom
        Me.RibbonStatusBar.Ribbon = Me.RibbonControl
        Me.RibbonStatusBar.ItemLinks.Add(Me.ProgramMessageBarStaticItem)

        Me.XtraMinetraToolBar1.Name = "XtraMinetraToolBar1"
        Me.XtraMinetraToolBar1.Dock = DockStyle.Right
        Me.XtraMinetraToolBar1.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow

        Me.Controls.Add(Me.XtraMinetraToolBar1)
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
End Class
