<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSucursales
    Inherits LORVAVEX.MINETRA.WinForms.frm_eBook_Grl2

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSucursales))
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.ToolStrip2 = New System.Windows.Forms.ToolStrip()
        Me.tsbtnHome = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnBack = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnExportExcel = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnExcelFormattedFile = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnMaximoDetalleERP = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnReportDesglosarAnexoCuentasERP = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnCrystalReport = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnModify = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnGetChangeData = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnGetRefreshData = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnMakeAdition = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnTendencias = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator9 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnExit = New System.Windows.Forms.ToolStripButton()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.tslInfo1 = New System.Windows.Forms.ToolStripLabel()
        Me.tslInfo0 = New System.Windows.Forms.ToolStripLabel()
        Me.tslInfo4 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel2 = New System.Windows.Forms.ToolStripLabel()
        Me.tslInfo2 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripLabel3 = New System.Windows.Forms.ToolStripLabel()
        Me.tslInfo3 = New System.Windows.Forms.ToolStripLabel()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.btnTaskListSucs = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblInfo1 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.btnTaskListCompara = New System.Windows.Forms.Button()
        Me.btnProgressBar = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnProgressBar2 = New System.Windows.Forms.Button()
        Me.CtrlDashBoard = New DalneRa.ctrlDashBoard()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.pnlPantalla.SuspendLayout()
        Me.pnlHeader.SuspendLayout()
        Me.ToolStrip2.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(12, 28)
        Me.lblTitle.Size = New System.Drawing.Size(707, 22)
        '
        'pnlPantalla
        '
        Me.pnlPantalla.Controls.Add(Me.Panel2)
        Me.pnlPantalla.Controls.Add(Me.Panel1)
        Me.pnlPantalla.Controls.Add(Me.CtrlDashBoard)
        Me.pnlPantalla.Controls.Add(Me.btnProgressBar2)
        Me.pnlPantalla.Controls.Add(Me.btnProgressBar)
        Me.pnlPantalla.Controls.Add(Me.btnTaskListCompara)
        Me.pnlPantalla.Controls.Add(Me.btnTaskListSucs)
        Me.pnlPantalla.Controls.Add(Me.pnlHeader)
        Me.pnlPantalla.Size = New System.Drawing.Size(730, 480)
        '
        'pnlHeader
        '
        Me.pnlHeader.Controls.Add(Me.ToolStrip2)
        Me.pnlHeader.Controls.Add(Me.ToolStrip1)
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(730, 83)
        Me.pnlHeader.TabIndex = 1
        '
        'ToolStrip2
        '
        Me.ToolStrip2.AutoSize = False
        Me.ToolStrip2.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip2.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbtnHome, Me.tsbtnBack, Me.tsbtnRefresh, Me.ToolStripSeparator4, Me.tsbtnExportExcel, Me.tsbtnExcelFormattedFile, Me.ToolStripSeparator5, Me.tsbtnMaximoDetalleERP, Me.tsbtnReportDesglosarAnexoCuentasERP, Me.ToolStripSeparator10, Me.tsbtnCrystalReport, Me.tsbtnModify, Me.tsbtnGetChangeData, Me.ToolStripSeparator6, Me.tsbtnGetRefreshData, Me.ToolStripSeparator7, Me.tsbtnMakeAdition, Me.ToolStripSeparator8, Me.tsbtnTendencias, Me.ToolStripSeparator9, Me.tsbtnExit})
        Me.ToolStrip2.Location = New System.Drawing.Point(0, 43)
        Me.ToolStrip2.Name = "ToolStrip2"
        Me.ToolStrip2.Size = New System.Drawing.Size(730, 38)
        Me.ToolStrip2.TabIndex = 16
        Me.ToolStrip2.Text = "ToolStrip2"
        '
        'tsbtnHome
        '
        Me.tsbtnHome.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnHome.Image = CType(resources.GetObject("tsbtnHome.Image"), System.Drawing.Image)
        Me.tsbtnHome.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnHome.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnHome.Name = "tsbtnHome"
        Me.tsbtnHome.Size = New System.Drawing.Size(36, 35)
        Me.tsbtnHome.Text = "Inicio"
        Me.tsbtnHome.ToolTipText = "Presentación Inicial del Tablero"
        '
        'tsbtnBack
        '
        Me.tsbtnBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnBack.Image = CType(resources.GetObject("tsbtnBack.Image"), System.Drawing.Image)
        Me.tsbtnBack.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnBack.Name = "tsbtnBack"
        Me.tsbtnBack.Size = New System.Drawing.Size(36, 35)
        Me.tsbtnBack.Text = "Regresar"
        Me.tsbtnBack.ToolTipText = "Regresar Drill Down"
        '
        'tsbtnRefresh
        '
        Me.tsbtnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnRefresh.Enabled = False
        Me.tsbtnRefresh.Image = CType(resources.GetObject("tsbtnRefresh.Image"), System.Drawing.Image)
        Me.tsbtnRefresh.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnRefresh.Name = "tsbtnRefresh"
        Me.tsbtnRefresh.Size = New System.Drawing.Size(36, 35)
        Me.tsbtnRefresh.Text = "Actualizar"
        Me.tsbtnRefresh.ToolTipText = "Actualizar WorkSpace"
        Me.tsbtnRefresh.Visible = False
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 38)
        '
        'tsbtnExportExcel
        '
        Me.tsbtnExportExcel.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnExportExcel.Image = CType(resources.GetObject("tsbtnExportExcel.Image"), System.Drawing.Image)
        Me.tsbtnExportExcel.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnExportExcel.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnExportExcel.Name = "tsbtnExportExcel"
        Me.tsbtnExportExcel.Size = New System.Drawing.Size(30, 35)
        Me.tsbtnExportExcel.Text = "Exportar Excel"
        Me.tsbtnExportExcel.ToolTipText = "Exportar la Vista actual del Tablero a Excel "
        '
        'tsbtnExcelFormattedFile
        '
        Me.tsbtnExcelFormattedFile.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnExcelFormattedFile.Image = CType(resources.GetObject("tsbtnExcelFormattedFile.Image"), System.Drawing.Image)
        Me.tsbtnExcelFormattedFile.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnExcelFormattedFile.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnExcelFormattedFile.Name = "tsbtnExcelFormattedFile"
        Me.tsbtnExcelFormattedFile.Size = New System.Drawing.Size(30, 35)
        Me.tsbtnExcelFormattedFile.Text = "Archivo Excel Formateado"
        Me.tsbtnExcelFormattedFile.ToolTipText = "Abrir Archivo Excel Formateado"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 38)
        '
        'tsbtnMaximoDetalleERP
        '
        Me.tsbtnMaximoDetalleERP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnMaximoDetalleERP.Image = CType(resources.GetObject("tsbtnMaximoDetalleERP.Image"), System.Drawing.Image)
        Me.tsbtnMaximoDetalleERP.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnMaximoDetalleERP.Name = "tsbtnMaximoDetalleERP"
        Me.tsbtnMaximoDetalleERP.Size = New System.Drawing.Size(28, 35)
        Me.tsbtnMaximoDetalleERP.Text = "ToolStripButton2"
        Me.tsbtnMaximoDetalleERP.ToolTipText = "Máximo Detalle ERP"
        '
        'tsbtnReportDesglosarAnexoCuentasERP
        '
        Me.tsbtnReportDesglosarAnexoCuentasERP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnReportDesglosarAnexoCuentasERP.Image = CType(resources.GetObject("tsbtnReportDesglosarAnexoCuentasERP.Image"), System.Drawing.Image)
        Me.tsbtnReportDesglosarAnexoCuentasERP.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnReportDesglosarAnexoCuentasERP.Name = "tsbtnReportDesglosarAnexoCuentasERP"
        Me.tsbtnReportDesglosarAnexoCuentasERP.Size = New System.Drawing.Size(28, 35)
        Me.tsbtnReportDesglosarAnexoCuentasERP.Text = "ToolStripButton1"
        Me.tsbtnReportDesglosarAnexoCuentasERP.ToolTipText = "Desglosar Anexo ERP"
        '
        'tsbtnCrystalReport
        '
        Me.tsbtnCrystalReport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCrystalReport.Image = CType(resources.GetObject("tsbtnCrystalReport.Image"), System.Drawing.Image)
        Me.tsbtnCrystalReport.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCrystalReport.Name = "tsbtnCrystalReport"
        Me.tsbtnCrystalReport.Size = New System.Drawing.Size(28, 35)
        Me.tsbtnCrystalReport.Text = "CrystalReport"
        Me.tsbtnCrystalReport.ToolTipText = "Abrir Crystal Report"
        '
        'tsbtnModify
        '
        Me.tsbtnModify.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnModify.Enabled = False
        Me.tsbtnModify.Image = CType(resources.GetObject("tsbtnModify.Image"), System.Drawing.Image)
        Me.tsbtnModify.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnModify.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnModify.Name = "tsbtnModify"
        Me.tsbtnModify.Size = New System.Drawing.Size(36, 35)
        Me.tsbtnModify.Text = "Cambiar Empresa"
        Me.tsbtnModify.ToolTipText = "Cambiar el Cuaderno de EF para otra Empresa/Sucursal"
        Me.tsbtnModify.Visible = False
        '
        'tsbtnGetChangeData
        '
        Me.tsbtnGetChangeData.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnGetChangeData.Image = CType(resources.GetObject("tsbtnGetChangeData.Image"), System.Drawing.Image)
        Me.tsbtnGetChangeData.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnGetChangeData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnGetChangeData.Name = "tsbtnGetChangeData"
        Me.tsbtnGetChangeData.Size = New System.Drawing.Size(36, 35)
        Me.tsbtnGetChangeData.Text = "Cambia Periodo"
        Me.tsbtnGetChangeData.ToolTipText = "Cambia el Periodo de Información de la Empresa a Consultar "
        Me.tsbtnGetChangeData.Visible = False
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 38)
        '
        'tsbtnGetRefreshData
        '
        Me.tsbtnGetRefreshData.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnGetRefreshData.Image = CType(resources.GetObject("tsbtnGetRefreshData.Image"), System.Drawing.Image)
        Me.tsbtnGetRefreshData.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnGetRefreshData.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnGetRefreshData.Name = "tsbtnGetRefreshData"
        Me.tsbtnGetRefreshData.Size = New System.Drawing.Size(36, 35)
        Me.tsbtnGetRefreshData.Text = "Cambia MES Comparativo"
        Me.tsbtnGetRefreshData.ToolTipText = "Cambia MES del Comparativo consultado"
        Me.tsbtnGetRefreshData.Visible = False
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(6, 38)
        '
        'tsbtnMakeAdition
        '
        Me.tsbtnMakeAdition.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnMakeAdition.Image = CType(resources.GetObject("tsbtnMakeAdition.Image"), System.Drawing.Image)
        Me.tsbtnMakeAdition.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnMakeAdition.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnMakeAdition.Name = "tsbtnMakeAdition"
        Me.tsbtnMakeAdition.Size = New System.Drawing.Size(36, 35)
        Me.tsbtnMakeAdition.Text = "Cambia MES UEN"
        Me.tsbtnMakeAdition.ToolTipText = "Cambia MES de la UEN que se está consultando"
        Me.tsbtnMakeAdition.Visible = False
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        Me.ToolStripSeparator8.Size = New System.Drawing.Size(6, 38)
        '
        'tsbtnTendencias
        '
        Me.tsbtnTendencias.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnTendencias.Image = CType(resources.GetObject("tsbtnTendencias.Image"), System.Drawing.Image)
        Me.tsbtnTendencias.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnTendencias.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnTendencias.Name = "tsbtnTendencias"
        Me.tsbtnTendencias.Size = New System.Drawing.Size(36, 35)
        Me.tsbtnTendencias.Text = "Cambia Periodo Tendencias"
        Me.tsbtnTendencias.ToolTipText = "Cambia Periodo Tendencias o la Sucursal a consultar"
        Me.tsbtnTendencias.Visible = False
        '
        'ToolStripSeparator9
        '
        Me.ToolStripSeparator9.Name = "ToolStripSeparator9"
        Me.ToolStripSeparator9.Size = New System.Drawing.Size(6, 38)
        '
        'tsbtnExit
        '
        Me.tsbtnExit.Image = CType(resources.GetObject("tsbtnExit.Image"), System.Drawing.Image)
        Me.tsbtnExit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.tsbtnExit.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnExit.Name = "tsbtnExit"
        Me.tsbtnExit.Size = New System.Drawing.Size(65, 35)
        Me.tsbtnExit.Text = "Salir"
        Me.tsbtnExit.ToolTipText = "Salir del Tablero"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.tslInfo1, Me.tslInfo0, Me.tslInfo4, Me.ToolStripSeparator1, Me.ToolStripLabel2, Me.tslInfo2, Me.ToolStripSeparator2, Me.ToolStripLabel3, Me.tslInfo3, Me.ToolStripSeparator3})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(730, 43)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(68, 40)
        Me.ToolStripLabel1.Text = "EMPRESA : "
        '
        'tslInfo1
        '
        Me.tslInfo1.Font = New System.Drawing.Font("Tahoma", 9.5!)
        Me.tslInfo1.Name = "tslInfo1"
        Me.tslInfo1.Size = New System.Drawing.Size(104, 40)
        Me.tslInfo1.Text = "xxxxxxxxxxxxxxxx"
        '
        'tslInfo0
        '
        Me.tslInfo0.Font = New System.Drawing.Font("Tahoma", 9.5!)
        Me.tslInfo0.Name = "tslInfo0"
        Me.tslInfo0.Size = New System.Drawing.Size(21, 40)
        Me.tslInfo0.Text = " - "
        '
        'tslInfo4
        '
        Me.tslInfo4.Font = New System.Drawing.Font("Tahoma", 9.5!)
        Me.tslInfo4.Name = "tslInfo4"
        Me.tslInfo4.Size = New System.Drawing.Size(80, 40)
        Me.tslInfo4.Text = "xxxxxxxxxxxx"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 43)
        '
        'ToolStripLabel2
        '
        Me.ToolStripLabel2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel2.Name = "ToolStripLabel2"
        Me.ToolStripLabel2.Size = New System.Drawing.Size(36, 40)
        Me.ToolStripLabel2.Text = "AÑO :"
        '
        'tslInfo2
        '
        Me.tslInfo2.Font = New System.Drawing.Font("Tahoma", 9.5!)
        Me.tslInfo2.Name = "tslInfo2"
        Me.tslInfo2.Size = New System.Drawing.Size(80, 40)
        Me.tslInfo2.Text = "xxxxxxxxxxxx"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 43)
        '
        'ToolStripLabel3
        '
        Me.ToolStripLabel3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ToolStripLabel3.Name = "ToolStripLabel3"
        Me.ToolStripLabel3.Size = New System.Drawing.Size(63, 40)
        Me.ToolStripLabel3.Text = "PERIODO :"
        '
        'tslInfo3
        '
        Me.tslInfo3.Font = New System.Drawing.Font("Tahoma", 9.5!)
        Me.tslInfo3.Name = "tslInfo3"
        Me.tslInfo3.Size = New System.Drawing.Size(80, 40)
        Me.tslInfo3.Text = "xxxxxxxxxxxx"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 43)
        '
        'btnTaskListSucs
        '
        Me.btnTaskListSucs.Enabled = False
        Me.btnTaskListSucs.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTaskListSucs.Location = New System.Drawing.Point(906, 208)
        Me.btnTaskListSucs.Name = "btnTaskListSucs"
        Me.btnTaskListSucs.Size = New System.Drawing.Size(122, 40)
        Me.btnTaskListSucs.TabIndex = 12
        Me.btnTaskListSucs.Text = "Sucursales Lista"
        Me.btnTaskListSucs.UseVisualStyleBackColor = True
        Me.btnTaskListSucs.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblInfo1)
        Me.Panel1.Controls.Add(Me.ProgressBar1)
        Me.Panel1.Location = New System.Drawing.Point(334, 192)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(343, 77)
        Me.Panel1.TabIndex = 13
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
        'btnTaskListCompara
        '
        Me.btnTaskListCompara.Enabled = False
        Me.btnTaskListCompara.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTaskListCompara.Location = New System.Drawing.Point(906, 254)
        Me.btnTaskListCompara.Name = "btnTaskListCompara"
        Me.btnTaskListCompara.Size = New System.Drawing.Size(122, 40)
        Me.btnTaskListCompara.TabIndex = 14
        Me.btnTaskListCompara.Text = "Comparativos Lista"
        Me.btnTaskListCompara.UseVisualStyleBackColor = True
        Me.btnTaskListCompara.Visible = False
        '
        'btnProgressBar
        '
        Me.btnProgressBar.Location = New System.Drawing.Point(906, 346)
        Me.btnProgressBar.Name = "btnProgressBar"
        Me.btnProgressBar.Size = New System.Drawing.Size(122, 40)
        Me.btnProgressBar.TabIndex = 15
        Me.btnProgressBar.Text = "btnProgressBar"
        Me.btnProgressBar.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(3, 32)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(339, 31)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 17
        Me.PictureBox1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Location = New System.Drawing.Point(334, 275)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(343, 77)
        Me.Panel2.TabIndex = 18
        Me.Panel2.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 12.0!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Label1.Location = New System.Drawing.Point(7, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(206, 18)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Procesando Información..."
        '
        'btnProgressBar2
        '
        Me.btnProgressBar2.Location = New System.Drawing.Point(906, 392)
        Me.btnProgressBar2.Name = "btnProgressBar2"
        Me.btnProgressBar2.Size = New System.Drawing.Size(122, 40)
        Me.btnProgressBar2.TabIndex = 19
        Me.btnProgressBar2.Text = "btnProgressBar2"
        Me.btnProgressBar2.UseVisualStyleBackColor = True
        '
        'CtrlDashBoard
        '
        Me.CtrlDashBoard.Cursor = System.Windows.Forms.Cursors.Default
        Me.CtrlDashBoard.DashBoard = Nothing
        Me.CtrlDashBoard.DashBoardId = 0
        Me.CtrlDashBoard.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CtrlDashBoard.Location = New System.Drawing.Point(0, 83)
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
        Me.CtrlDashBoard.Size = New System.Drawing.Size(730, 397)
        Me.CtrlDashBoard.StabarInfo = Nothing
        Me.CtrlDashBoard.TabIndex = 20
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        Me.ToolStripSeparator10.Size = New System.Drawing.Size(6, 38)
        '
        'frmSucursales
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.ClientSize = New System.Drawing.Size(731, 558)
        Me.Name = "frmSucursales"
        Me.ShowInTaskbar = True
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pnlPantalla.ResumeLayout(False)
        Me.pnlHeader.ResumeLayout(False)
        Me.ToolStrip2.ResumeLayout(False)
        Me.ToolStrip2.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pnlHeader As Panel
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents ToolStripLabel1 As ToolStripLabel
    Friend WithEvents ToolStripSeparator1 As ToolStripSeparator
    Friend WithEvents ToolStripLabel2 As ToolStripLabel
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents ToolStripLabel3 As ToolStripLabel
    Friend WithEvents btnTaskListSucs As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents lblInfo1 As Label
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents tslInfo1 As ToolStripLabel
    Friend WithEvents tslInfo2 As ToolStripLabel
    Friend WithEvents tslInfo3 As ToolStripLabel
    Friend WithEvents btnTaskListCompara As Button
    Friend WithEvents btnProgressBar As Button
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents tsbtnExit As ToolStripButton
    Friend WithEvents tsbtnHome As ToolStripButton
    Friend WithEvents tsbtnBack As ToolStripButton
    Friend WithEvents tsbtnRefresh As ToolStripButton
    Friend WithEvents tsbtnExcelFormattedFile As ToolStripButton
    Friend WithEvents tsbtnModify As ToolStripButton
    Friend WithEvents tsbtnExportExcel As ToolStripButton
    Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Friend WithEvents tsbtnGetChangeData As ToolStripButton
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Label1 As Label
    Friend WithEvents btnProgressBar2 As Button
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Friend WithEvents CtrlDashBoard As ctrlDashBoard
    Friend WithEvents ToolStripSeparator7 As ToolStripSeparator
    Friend WithEvents tsbtnGetRefreshData As ToolStripButton
    Friend WithEvents ToolStripSeparator9 As ToolStripSeparator
    Friend WithEvents tsbtnMakeAdition As ToolStripButton
    Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Friend WithEvents tsbtnTendencias As ToolStripButton
    Friend WithEvents tsbtnCrystalReport As ToolStripButton
    Friend WithEvents tslInfo0 As ToolStripLabel
    Friend WithEvents tslInfo4 As ToolStripLabel
    Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Friend WithEvents tsbtnMaximoDetalleERP As ToolStripButton
    Friend WithEvents tsbtnReportDesglosarAnexoCuentasERP As ToolStripButton
    Friend WithEvents ToolStripSeparator10 As ToolStripSeparator
End Class
