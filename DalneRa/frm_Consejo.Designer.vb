<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_Consejo
    Inherits LORVAVEX.PROCNASA.Forms.Generic.FRM_EBook_Grl1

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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lstYears As System.Windows.Forms.ListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents txtUenName As System.Windows.Forms.TextBox
    Friend WithEvents CtrlDashBoard As DalneRa.ctrlDashBoard
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblInfo1 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblUenName As System.Windows.Forms.Label
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.lstYears = New System.Windows.Forms.ListBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtUenName = New System.Windows.Forms.TextBox
        Me.lblUenName = New System.Windows.Forms.Label
        Me.lblInfo = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblInfo1 = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.CtrlDashBoard = New DalneRa.ctrlDashBoard
        Me.grpAreaTrabajo.SuspendLayout()
        Me.grpBotones.SuspendLayout()
        CType(Me.StbpnlEstatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StbpnlMensaje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPantalla.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancelar
        '
        Me.btnCancelar.TabIndex = 1
        '
        'lblTitulo
        '
        Me.lblTitulo.Text = "Datos para Cambio de Sucursal y Período"
        '
        'grpAreaTrabajo
        '
        Me.grpAreaTrabajo.Controls.Add(Me.Panel1)
        Me.grpAreaTrabajo.Controls.Add(Me.CtrlDashBoard)
        Me.grpAreaTrabajo.Controls.Add(Me.lstYears)
        Me.grpAreaTrabajo.Controls.Add(Me.Label2)
        Me.grpAreaTrabajo.Controls.Add(Me.txtUenName)
        Me.grpAreaTrabajo.Controls.Add(Me.lblUenName)
        Me.grpAreaTrabajo.Controls.Add(Me.ListBox1)
        Me.grpAreaTrabajo.Controls.Add(Me.Label1)
        '
        'grpBotones
        '
        Me.grpBotones.Controls.Add(Me.lblInfo)
        Me.grpBotones.Controls.Add(Me.Button1)
        Me.grpBotones.Controls.SetChildIndex(Me.Button1, 0)
        Me.grpBotones.Controls.SetChildIndex(Me.btnCancelar, 0)
        Me.grpBotones.Controls.SetChildIndex(Me.lblInfo, 0)
        '
        'StbpnlMensaje
        '
        Me.StbpnlMensaje.Width = 607
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(193, 270)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(132, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Mes a Procesar:"
        '
        'ListBox1
        '
        Me.ListBox1.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListBox1.ItemHeight = 18
        Me.ListBox1.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.ListBox1.Location = New System.Drawing.Point(330, 171)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(270, 220)
        Me.ListBox1.TabIndex = 2
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(536, 16)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(104, 32)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "&Aceptar"
        '
        'lstYears
        '
        Me.lstYears.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstYears.ItemHeight = 18
        Me.lstYears.Items.AddRange(New Object() {"2007", "2008", "2009", "2010", "2011", "2012"})
        Me.lstYears.Location = New System.Drawing.Point(330, 65)
        Me.lstYears.Name = "lstYears"
        Me.lstYears.Size = New System.Drawing.Size(270, 94)
        Me.lstYears.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(188, 101)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(132, 19)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Año a Procesar:"
        '
        'txtUenName
        '
        Me.txtUenName.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUenName.Location = New System.Drawing.Point(330, 24)
        Me.txtUenName.Name = "txtUenName"
        Me.txtUenName.ReadOnly = True
        Me.txtUenName.Size = New System.Drawing.Size(270, 29)
        Me.txtUenName.TabIndex = 0
        '
        'lblUenName
        '
        Me.lblUenName.AutoSize = True
        Me.lblUenName.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUenName.Location = New System.Drawing.Point(173, 28)
        Me.lblUenName.Name = "lblUenName"
        Me.lblUenName.Size = New System.Drawing.Size(151, 19)
        Me.lblUenName.TabIndex = 7
        Me.lblUenName.Text = "Empresa a utilizar:"
        '
        'lblInfo
        '
        Me.lblInfo.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(8, 12)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(488, 32)
        Me.lblInfo.TabIndex = 3
        Me.lblInfo.Text = "Label2"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblInfo1)
        Me.Panel1.Controls.Add(Me.ProgressBar1)
        Me.Panel1.Location = New System.Drawing.Point(283, 142)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(343, 77)
        Me.Panel1.TabIndex = 22
        Me.Panel1.Visible = False
        '
        'lblInfo1
        '
        Me.lblInfo1.AutoSize = True
        Me.lblInfo1.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.lblInfo1.Location = New System.Drawing.Point(7, 11)
        Me.lblInfo1.Name = "lblInfo1"
        Me.lblInfo1.Size = New System.Drawing.Size(206, 18)
        Me.lblInfo1.TabIndex = 11
        Me.lblInfo1.Text = "Procesando Información..."
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(10, 32)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(317, 30)
        Me.ProgressBar1.TabIndex = 0
        '
        'CtrlDashBoard
        '
        Me.CtrlDashBoard.Cursor = System.Windows.Forms.Cursors.Default
        Me.CtrlDashBoard.DashBoard = Nothing
        Me.CtrlDashBoard.DashBoardId = 0
        Me.CtrlDashBoard.Location = New System.Drawing.Point(11, 309)
        Me.CtrlDashBoard.Name = "CtrlDashBoard"
        Me.CtrlDashBoard.ShowBackHomeButton = False
        Me.CtrlDashBoard.ShowDashBoardInfoPanel = False
        Me.CtrlDashBoard.ShowDrillDownInfoLabel = True
        Me.CtrlDashBoard.ShowFormattedExcelButton = False
        Me.CtrlDashBoard.ShowModifyTablesButton = False
        Me.CtrlDashBoard.ShowNavigateBackButton = False
        Me.CtrlDashBoard.ShowOptionsMenuStrip = True
        Me.CtrlDashBoard.ShowRefreshButton = False
        Me.CtrlDashBoard.ShowToolbar = True
        Me.CtrlDashBoard.Size = New System.Drawing.Size(282, 94)
        Me.CtrlDashBoard.StabarInfo = Nothing
        Me.CtrlDashBoard.TabIndex = 21
        Me.CtrlDashBoard.Visible = False
        '
        'frm_Consejo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(774, 544)
        Me.ControlBox = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frm_Consejo"
        Me.Text = "Captura de Datos para cambio de Sucursal y Periodo"
        Me.grpAreaTrabajo.ResumeLayout(False)
        Me.grpAreaTrabajo.PerformLayout()
        Me.grpBotones.ResumeLayout(False)
        CType(Me.StbpnlEstatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StbpnlMensaje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPantalla.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
