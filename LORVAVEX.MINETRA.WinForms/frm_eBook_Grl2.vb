''' <summary>
''' Base of the eBook screens without ribbon: a title label, a screen panel and a status strip
''' that shows the form name and a progress bar. bInicio is True until the first activation;
''' bContinua is True while no handler is running.
''' </summary>
Public Class frm_eBook_Grl2
    Inherits Form

    Public WithEvents lblTitle As Label
    Public WithEvents pnlPantalla As Panel
    Public WithEvents staMain As StatusStrip
    Public WithEvents tslFormName As ToolStripStatusLabel
    Public WithEvents tspProgress As ToolStripProgressBar

    Public bInicio As Boolean = True
    Public bContinua As Boolean = True

    Public Sub New()
        MyBase.New()
        Me.lblTitle = New Label()
        Me.pnlPantalla = New Panel()
        Me.staMain = New StatusStrip()
        Me.tslFormName = New ToolStripStatusLabel()
        Me.tspProgress = New ToolStripProgressBar()
        Me.SuspendLayout()

        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Font = New Font(Me.Font.FontFamily, 12.0!, FontStyle.Bold)
        Me.pnlPantalla.Name = "pnlPantalla"
        Me.pnlPantalla.Dock = DockStyle.Fill
        Me.pnlPantalla.Controls.Add(Me.lblTitle)
        Me.staMain.Name = "staMain"
        Me.staMain.Items.AddRange(New ToolStripItem() {Me.tslFormName, Me.tspProgress})
        Me.tslFormName.Name = "tslFormName"
        Me.tspProgress.Name = "tspProgress"
        Me.tspProgress.Style = ProgressBarStyle.Marquee
        Me.tspProgress.Visible = False

        Me.Controls.Add(Me.pnlPantalla)
        Me.Controls.Add(Me.staMain)
        Me.ResumeLayout(False)
    End Sub
End Class
