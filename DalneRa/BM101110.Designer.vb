<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BM101110
    Inherits LORVAVEX.MINETRA.WinForms.frm_Menu_Grl_1

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BM101110))
        Me.mnuMain = New System.Windows.Forms.MenuStrip()
        Me.mnuPrincipal = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTableros = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSucursales = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuCierreMes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuGeneraSilencioso = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTableroStandard = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.mnuRepConsejo = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlTools.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.mnuMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlHeader
        '
        Me.pnlHeader.Controls.Add(Me.ToolStrip1)
        Me.pnlHeader.Controls.Add(Me.mnuMain)
        '
        'pnlCentro
        '
        Me.pnlCentro.BackgroundImage = CType(resources.GetObject("pnlCentro.BackgroundImage"), System.Drawing.Image)
        Me.pnlCentro.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        '
        'mnuMain
        '
        Me.mnuMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuPrincipal})
        Me.mnuMain.Location = New System.Drawing.Point(0, 0)
        Me.mnuMain.Name = "mnuMain"
        Me.mnuMain.Size = New System.Drawing.Size(752, 24)
        Me.mnuMain.TabIndex = 0
        Me.mnuMain.Text = "MenuStrip1"
        '
        'mnuPrincipal
        '
        Me.mnuPrincipal.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTableros})
        Me.mnuPrincipal.Name = "mnuPrincipal"
        Me.mnuPrincipal.Size = New System.Drawing.Size(87, 20)
        Me.mnuPrincipal.Text = "Menú Principal"
        '
        'mnuTableros
        '
        Me.mnuTableros.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSucursales, Me.mnuCierreMes, Me.mnuGeneraSilencioso, Me.mnuRepConsejo, Me.mnuTableroStandard})
        Me.mnuTableros.Name = "mnuTableros"
        Me.mnuTableros.Size = New System.Drawing.Size(152, 22)
        Me.mnuTableros.Text = "A. Tableros"
        '
        'mnuSucursales
        '
        Me.mnuSucursales.Name = "mnuSucursales"
        Me.mnuSucursales.Size = New System.Drawing.Size(350, 22)
        Me.mnuSucursales.Text = "A. Sucursales"
        '
        'mnuCierreMes
        '
        Me.mnuCierreMes.Name = "mnuCierreMes"
        Me.mnuCierreMes.Size = New System.Drawing.Size(350, 22)
        Me.mnuCierreMes.Text = "B. Calcula Books Cierre Mes Sucursal (proceso externo)"
        '
        'mnuGeneraSilencioso
        '
        Me.mnuGeneraSilencioso.Name = "mnuGeneraSilencioso"
        Me.mnuGeneraSilencioso.Size = New System.Drawing.Size(350, 22)
        Me.mnuGeneraSilencioso.Text = "C. Genera XLS Silencioso Sucursal (proceso externo)"
        '
        'mnuTableroStandard
        '
        Me.mnuTableroStandard.Name = "mnuTableroStandard"
        Me.mnuTableroStandard.Size = New System.Drawing.Size(350, 22)
        Me.mnuTableroStandard.Text = "Z. DashBoardStandard"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(752, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'mnuRepConsejo
        '
        Me.mnuRepConsejo.Name = "mnuRepConsejo"
        Me.mnuRepConsejo.Size = New System.Drawing.Size(350, 22)
        Me.mnuRepConsejo.Text = "D. Reconstruir Rep. Consejo"
        '
        'BM101110
        '
        Me.ClientSize = New System.Drawing.Size(752, 480)
        Me.MainMenuStrip = Me.mnuMain
        Me.Name = "BM101110"
        Me.pnlTools.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.pnlHeader.PerformLayout()
        Me.mnuMain.ResumeLayout(False)
        Me.mnuMain.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents mnuMain As MenuStrip
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents mnuPrincipal As ToolStripMenuItem
    Friend WithEvents mnuTableros As ToolStripMenuItem
    Friend WithEvents mnuSucursales As ToolStripMenuItem
    Friend WithEvents mnuCierreMes As ToolStripMenuItem
    Friend WithEvents mnuGeneraSilencioso As ToolStripMenuItem
    Friend WithEvents mnuTableroStandard As ToolStripMenuItem
    Friend WithEvents mnuRepConsejo As ToolStripMenuItem
End Class
