''' <summary>
''' Base of a program's menu window: a header panel that holds the menu and tool strip, a tools
''' panel, a central panel for the background and a status strip with a progress bar. bInicio is
''' True until the first activation; bContinua is True while no menu option is running.
''' </summary>
Public Class frm_Menu_Grl_1
    Inherits Form

    Public WithEvents pnlHeader As Panel
    Public WithEvents pnlTools As Panel
    Public WithEvents pnlCentro As Panel
    Public WithEvents staMain As StatusStrip
    Public WithEvents stapgbProgress As ToolStripProgressBar

    Public bInicio As Boolean = True
    Public bContinua As Boolean = True

    Public Sub New()
        MyBase.New()
        Me.pnlHeader = New Panel()
        Me.pnlTools = New Panel()
        Me.pnlCentro = New Panel()
        Me.staMain = New StatusStrip()
        Me.stapgbProgress = New ToolStripProgressBar()
        Me.SuspendLayout()

        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Dock = DockStyle.Top
        Me.pnlHeader.Height = 50
        Me.pnlTools.Name = "pnlTools"
        Me.pnlTools.Dock = DockStyle.Left
        Me.pnlTools.Width = 0
        Me.pnlCentro.Name = "pnlCentro"
        Me.pnlCentro.Dock = DockStyle.Fill
        Me.staMain.Name = "staMain"
        Me.staMain.Items.AddRange(New ToolStripItem() {Me.stapgbProgress})
        Me.stapgbProgress.Name = "stapgbProgress"

        Me.Controls.Add(Me.pnlCentro)
        Me.Controls.Add(Me.pnlTools)
        Me.Controls.Add(Me.pnlHeader)
        Me.Controls.Add(Me.staMain)
        Me.ResumeLayout(False)
    End Sub
End Class
