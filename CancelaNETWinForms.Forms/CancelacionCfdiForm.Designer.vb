Partial Class CancelacionCfdiForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CancelacionCfdiForm))
        Dim GridLevelNode1 As DevExpress.XtraGrid.GridLevelNode = New DevExpress.XtraGrid.GridLevelNode()
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem1 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem11 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem12 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem13 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem14 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip8 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem15 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem8 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem16 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem17 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem9 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem2 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem18 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Me.FoliosConsumidosGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.cFechaConsultaGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cUsuarioGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cFolioSerieGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cFolioNumberGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cUUIDGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.cPSECFDIGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FacturasGridControl = New DevExpress.XtraGrid.GridControl()
        Me.FacturasGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.TipoCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaEmisionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioSerieGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioNumberGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TipoComprobanteGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RFCEmisorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EmisorRazonSocialGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RFCReceptorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReceptorRazonSocialGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UUIDGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TotalGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaSolicitudGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.OperacionIdGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.OperacionBookIdGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ComprobanteIdGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ComprobanteBookIdGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MensajeGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EnProduccionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EnProduccionRepositoryItemCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.FechaSolicitudCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaAltaGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MotivoCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UsuarioRespondioGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusSAT = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioSustitucionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RespuestaGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumnTiempoRestante = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.IsCancelledRepositoryItemCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemMemoEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemMemoEdit()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.GeneralRibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.AceptarCancelacionBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RechazarCancelacionBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ConsultarPendientesBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.StatusBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.VerXmlBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.VerPDFBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.VerAcuseXmlBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.DocumentationSupportBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.HerramientasRibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RefreshBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ExportarExcelBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.BuscarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LargeImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.LabelControlConsulta = New DevExpress.XtraEditors.LabelControl()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FoliosConsumidosGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FacturasGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FacturasGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EnProduccionRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IsCancelledRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemMemoEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        'RibbonControl
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.VerXmlBarButtonItem, Me.AceptarCancelacionBarButtonItem, Me.RechazarCancelacionBarButtonItem, Me.BuscarBarButtonItem, Me.ConsultarPendientesBarButtonItem, Me.VerAcuseXmlBarButtonItem, Me.VerPDFBarButtonItem, Me.ExportarExcelBarButtonItem, Me.StatusBarButtonItem, Me.DocumentationSupportBarButtonItem, Me.RefreshBarButtonItem})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.MaxItemId = 33
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(786, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        'ClientPanel
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(786, 438)
        'GeneralSmallImageCollection
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(4, "1412975925_Revert.png")
        'FoliosConsumidosGridView
        Me.FoliosConsumidosGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.cFechaConsultaGridColumn, Me.cUsuarioGridColumn, Me.cFolioSerieGridColumn, Me.cFolioNumberGridColumn, Me.cUUIDGridColumn, Me.cPSECFDIGridColumn})
        Me.FoliosConsumidosGridView.GridControl = Me.FacturasGridControl
        Me.FoliosConsumidosGridView.Name = "FoliosConsumidosGridView"
        Me.FoliosConsumidosGridView.OptionsBehavior.Editable = False
        Me.FoliosConsumidosGridView.OptionsBehavior.ReadOnly = True
        Me.FoliosConsumidosGridView.OptionsView.ShowGroupPanel = False
        'cFechaConsultaGridColumn
        Me.cFechaConsultaGridColumn.Caption = "Fecha de Consulta"
        Me.cFechaConsultaGridColumn.DisplayFormat.FormatString = "g"
        Me.cFechaConsultaGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.cFechaConsultaGridColumn.FieldName = "FechaConsulta_"
        Me.cFechaConsultaGridColumn.Name = "cFechaConsultaGridColumn"
        Me.cFechaConsultaGridColumn.Visible = True
        Me.cFechaConsultaGridColumn.VisibleIndex = 0
        'cUsuarioGridColumn
        Me.cUsuarioGridColumn.Caption = "Usuario"
        Me.cUsuarioGridColumn.FieldName = "Usuario_"
        Me.cUsuarioGridColumn.Name = "cUsuarioGridColumn"
        Me.cUsuarioGridColumn.Visible = True
        Me.cUsuarioGridColumn.VisibleIndex = 1
        'cFolioSerieGridColumn
        Me.cFolioSerieGridColumn.Caption = "FolioSerie"
        Me.cFolioSerieGridColumn.FieldName = "FolioSerie_"
        Me.cFolioSerieGridColumn.Name = "cFolioSerieGridColumn"
        Me.cFolioSerieGridColumn.Visible = True
        Me.cFolioSerieGridColumn.VisibleIndex = 2
        'cFolioNumberGridColumn
        Me.cFolioNumberGridColumn.Caption = "FolioNumber"
        Me.cFolioNumberGridColumn.FieldName = "FolioNumber_"
        Me.cFolioNumberGridColumn.Name = "cFolioNumberGridColumn"
        Me.cFolioNumberGridColumn.Visible = True
        Me.cFolioNumberGridColumn.VisibleIndex = 3
        'cUUIDGridColumn
        Me.cUUIDGridColumn.Caption = "UUID"
        Me.cUUIDGridColumn.FieldName = "UUID_"
        Me.cUUIDGridColumn.Name = "cUUIDGridColumn"
        Me.cUUIDGridColumn.Visible = True
        Me.cUUIDGridColumn.VisibleIndex = 4
        'cPSECFDIGridColumn
        Me.cPSECFDIGridColumn.Caption = "PSECFDI"
        Me.cPSECFDIGridColumn.FieldName = "PSECFDI_"
        Me.cPSECFDIGridColumn.Name = "cPSECFDIGridColumn"
        'FacturasGridControl
        Me.FacturasGridControl.Cursor = System.Windows.Forms.Cursors.Default
        GridLevelNode1.LevelTemplate = Me.FoliosConsumidosGridView
        GridLevelNode1.RelationName = "FoliosConsumidos"
        Me.FacturasGridControl.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {GridLevelNode1})
        Me.FacturasGridControl.Location = New System.Drawing.Point(2, 19)
        Me.FacturasGridControl.MainView = Me.FacturasGridView
        Me.FacturasGridControl.MenuManager = Me.RibbonControl
        Me.FacturasGridControl.Name = "FacturasGridControl"
        Me.FacturasGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.IsCancelledRepositoryItemCheckEdit, Me.RepositoryItemCheckEdit1, Me.EnProduccionRepositoryItemCheckEdit, Me.RepositoryItemMemoEdit1})
        Me.FacturasGridControl.Size = New System.Drawing.Size(782, 417)
        Me.FacturasGridControl.TabIndex = 7
        Me.FacturasGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FacturasGridView, Me.FoliosConsumidosGridView})
        'FacturasGridView
        Me.FacturasGridView.Appearance.Preview.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Italic)
        Me.FacturasGridView.Appearance.Preview.ForeColor = System.Drawing.Color.Black
        Me.FacturasGridView.Appearance.Preview.Options.UseFont = True
        Me.FacturasGridView.Appearance.Preview.Options.UseForeColor = True
        Me.FacturasGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.TipoCancelacionGridColumn, Me.FechaEmisionGridColumn, Me.FolioSerieGridColumn, Me.FolioNumberGridColumn, Me.TipoComprobanteGridColumn, Me.RFCEmisorGridColumn, Me.EmisorRazonSocialGridColumn, Me.RFCReceptorGridColumn, Me.ReceptorRazonSocialGridColumn, Me.UUIDGridColumn, Me.TotalGridColumn, Me.FechaSolicitudGridColumn, Me.FechaCancelacionGridColumn, Me.EstatusCancelacionGridColumn, Me.EstatusGridColumn, Me.OperacionIdGridColumn, Me.OperacionBookIdGridColumn, Me.ComprobanteIdGridColumn, Me.ComprobanteBookIdGridColumn, Me.MensajeGridColumn, Me.EnProduccionGridColumn, Me.FechaSolicitudCancelacionGridColumn, Me.FechaAltaGridColumn, Me.MotivoCancelacionGridColumn, Me.UsuarioRespondioGridColumn, Me.EstatusSAT, Me.FolioSustitucionGridColumn, Me.RespuestaGridColumn, Me.GridColumnTiempoRestante})
        Me.FacturasGridView.GridControl = Me.FacturasGridControl
        Me.FacturasGridView.Name = "FacturasGridView"
        Me.FacturasGridView.OptionsBehavior.Editable = False
        Me.FacturasGridView.OptionsSelection.CheckBoxSelectorColumnWidth = 60
        Me.FacturasGridView.OptionsSelection.EnableAppearanceFocusedRow = False
        Me.FacturasGridView.OptionsSelection.MultiSelect = True
        Me.FacturasGridView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.FacturasGridView.OptionsSelection.ShowCheckBoxSelectorInColumnHeader = DevExpress.Utils.DefaultBoolean.[True]
        Me.FacturasGridView.OptionsSelection.ShowCheckBoxSelectorInGroupRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.FacturasGridView.OptionsView.AutoCalcPreviewLineCount = True
        Me.FacturasGridView.OptionsView.BestFitMode = DevExpress.XtraGrid.Views.Grid.GridBestFitMode.Fast
        Me.FacturasGridView.OptionsView.ColumnAutoWidth = False
        Me.FacturasGridView.OptionsView.RowAutoHeight = True
        Me.FacturasGridView.OptionsView.ShowFooter = True
        Me.FacturasGridView.OptionsView.ShowPreviewRowLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.FacturasGridView.PreviewFieldName = "Mensaje"
        'TipoCancelacionGridColumn
        Me.TipoCancelacionGridColumn.Caption = "Tipo de Cancelación"
        Me.TipoCancelacionGridColumn.FieldName = "Tipo"
        Me.TipoCancelacionGridColumn.Name = "TipoCancelacionGridColumn"
        'FechaEmisionGridColumn
        Me.FechaEmisionGridColumn.Caption = "Fecha de Emisión"
        Me.FechaEmisionGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaEmisionGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaEmisionGridColumn.FieldName = "FechaEmision"
        Me.FechaEmisionGridColumn.Name = "FechaEmisionGridColumn"
        Me.FechaEmisionGridColumn.Visible = True
        Me.FechaEmisionGridColumn.VisibleIndex = 6
        Me.FechaEmisionGridColumn.Width = 86
        'FolioSerieGridColumn
        Me.FolioSerieGridColumn.Caption = "Serie"
        Me.FolioSerieGridColumn.FieldName = "FolioSerie"
        Me.FolioSerieGridColumn.Name = "FolioSerieGridColumn"
        Me.FolioSerieGridColumn.Visible = True
        Me.FolioSerieGridColumn.VisibleIndex = 13
        Me.FolioSerieGridColumn.Width = 62
        'FolioNumberGridColumn
        Me.FolioNumberGridColumn.Caption = "Nº Folio"
        Me.FolioNumberGridColumn.FieldName = "FolioNumber"
        Me.FolioNumberGridColumn.Name = "FolioNumberGridColumn"
        Me.FolioNumberGridColumn.Visible = True
        Me.FolioNumberGridColumn.VisibleIndex = 14
        Me.FolioNumberGridColumn.Width = 71
        'TipoComprobanteGridColumn
        Me.TipoComprobanteGridColumn.Caption = "Tipo de Comprobante"
        Me.TipoComprobanteGridColumn.FieldName = "TipoComprobante"
        Me.TipoComprobanteGridColumn.Name = "TipoComprobanteGridColumn"
        Me.TipoComprobanteGridColumn.Visible = True
        Me.TipoComprobanteGridColumn.VisibleIndex = 12
        Me.TipoComprobanteGridColumn.Width = 113
        'RFCEmisorGridColumn
        Me.RFCEmisorGridColumn.Caption = "RFC Emisor"
        Me.RFCEmisorGridColumn.FieldName = "RFCEmisor"
        Me.RFCEmisorGridColumn.Name = "RFCEmisorGridColumn"
        Me.RFCEmisorGridColumn.Visible = True
        Me.RFCEmisorGridColumn.VisibleIndex = 7
        Me.RFCEmisorGridColumn.Width = 94
        'EmisorRazonSocialGridColumn
        Me.EmisorRazonSocialGridColumn.Caption = "Razón Social Emisor"
        Me.EmisorRazonSocialGridColumn.FieldName = "EmisorRazonSocial"
        Me.EmisorRazonSocialGridColumn.Name = "EmisorRazonSocialGridColumn"
        Me.EmisorRazonSocialGridColumn.OptionsColumn.AllowEdit = False
        Me.EmisorRazonSocialGridColumn.Visible = True
        Me.EmisorRazonSocialGridColumn.VisibleIndex = 8
        'RFCReceptorGridColumn
        Me.RFCReceptorGridColumn.Caption = "RFC Receptor"
        Me.RFCReceptorGridColumn.FieldName = "RFCReceptor"
        Me.RFCReceptorGridColumn.Name = "RFCReceptorGridColumn"
        Me.RFCReceptorGridColumn.Visible = True
        Me.RFCReceptorGridColumn.VisibleIndex = 9
        Me.RFCReceptorGridColumn.Width = 94
        'ReceptorRazonSocialGridColumn
        Me.ReceptorRazonSocialGridColumn.Caption = "Razón Social Receptor"
        Me.ReceptorRazonSocialGridColumn.FieldName = "ReceptorRazonSocial"
        Me.ReceptorRazonSocialGridColumn.Name = "ReceptorRazonSocialGridColumn"
        Me.ReceptorRazonSocialGridColumn.OptionsColumn.AllowEdit = False
        Me.ReceptorRazonSocialGridColumn.Visible = True
        Me.ReceptorRazonSocialGridColumn.VisibleIndex = 10
        'UUIDGridColumn
        Me.UUIDGridColumn.Caption = "UUID"
        Me.UUIDGridColumn.FieldName = "UUID"
        Me.UUIDGridColumn.Name = "UUIDGridColumn"
        Me.UUIDGridColumn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", "{0}")})
        Me.UUIDGridColumn.Visible = True
        Me.UUIDGridColumn.VisibleIndex = 15
        Me.UUIDGridColumn.Width = 94
        'TotalGridColumn
        Me.TotalGridColumn.Caption = "Total"
        Me.TotalGridColumn.DisplayFormat.FormatString = "{0:C2}"
        Me.TotalGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TotalGridColumn.FieldName = "Total"
        Me.TotalGridColumn.Name = "TotalGridColumn"
        Me.TotalGridColumn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Total", "{0:C2}")})
        Me.TotalGridColumn.Visible = True
        Me.TotalGridColumn.VisibleIndex = 11
        Me.TotalGridColumn.Width = 94
        'FechaSolicitudGridColumn
        Me.FechaSolicitudGridColumn.Caption = "Fecha de Consulta "
        Me.FechaSolicitudGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaSolicitudGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaSolicitudGridColumn.FieldName = "FechaSolicitud"
        Me.FechaSolicitudGridColumn.Name = "FechaSolicitudGridColumn"
        Me.FechaSolicitudGridColumn.Width = 94
        'FechaCancelacionGridColumn
        Me.FechaCancelacionGridColumn.Caption = "Fecha de Cancelación"
        Me.FechaCancelacionGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaCancelacionGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaCancelacionGridColumn.FieldName = "FechaCancelacion"
        Me.FechaCancelacionGridColumn.Name = "FechaCancelacionGridColumn"
        Me.FechaCancelacionGridColumn.Visible = True
        Me.FechaCancelacionGridColumn.VisibleIndex = 4
        Me.FechaCancelacionGridColumn.Width = 94
        'EstatusCancelacionGridColumn
        Me.EstatusCancelacionGridColumn.Caption = "Estatus de Cancelación"
        Me.EstatusCancelacionGridColumn.FieldName = "EstatusCancelacion"
        Me.EstatusCancelacionGridColumn.Name = "EstatusCancelacionGridColumn"
        Me.EstatusCancelacionGridColumn.Width = 130
        'EstatusGridColumn
        Me.EstatusGridColumn.AppearanceCell.Font = New System.Drawing.Font("Tahoma", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle))
        Me.EstatusGridColumn.AppearanceCell.Options.UseFont = True
        Me.EstatusGridColumn.Caption = "Estatus"
        Me.EstatusGridColumn.FieldName = "Estatus"
        Me.EstatusGridColumn.Name = "EstatusGridColumn"
        Me.EstatusGridColumn.Visible = True
        Me.EstatusGridColumn.VisibleIndex = 1
        Me.EstatusGridColumn.Width = 120
        'OperacionIdGridColumn
        Me.OperacionIdGridColumn.Caption = "Operacion Id"
        Me.OperacionIdGridColumn.FieldName = "OperacionId"
        Me.OperacionIdGridColumn.Name = "OperacionIdGridColumn"
        'OperacionBookIdGridColumn
        Me.OperacionBookIdGridColumn.Caption = "Operacion BookId"
        Me.OperacionBookIdGridColumn.FieldName = "OperacionBookId"
        Me.OperacionBookIdGridColumn.Name = "OperacionBookIdGridColumn"
        'ComprobanteIdGridColumn
        Me.ComprobanteIdGridColumn.Caption = "Comprobante Id"
        Me.ComprobanteIdGridColumn.FieldName = "ComprobanteId"
        Me.ComprobanteIdGridColumn.Name = "ComprobanteIdGridColumn"
        'ComprobanteBookIdGridColumn
        Me.ComprobanteBookIdGridColumn.Caption = "Comprobante BookId"
        Me.ComprobanteBookIdGridColumn.FieldName = "ComprobanteBookId"
        Me.ComprobanteBookIdGridColumn.Name = "ComprobanteBookIdGridColumn"
        'MensajeGridColumn
        Me.MensajeGridColumn.Caption = "Información"
        Me.MensajeGridColumn.FieldName = "Mensaje"
        Me.MensajeGridColumn.Name = "MensajeGridColumn"
        Me.MensajeGridColumn.OptionsEditForm.Visible = DevExpress.Utils.DefaultBoolean.[False]
        Me.MensajeGridColumn.Visible = True
        Me.MensajeGridColumn.VisibleIndex = 5
        Me.MensajeGridColumn.Width = 99
        'EnProduccionGridColumn
        Me.EnProduccionGridColumn.Caption = "Estatus Empresa"
        Me.EnProduccionGridColumn.ColumnEdit = Me.EnProduccionRepositoryItemCheckEdit
        Me.EnProduccionGridColumn.FieldName = "CFDIEnProduccion"
        Me.EnProduccionGridColumn.Name = "EnProduccionGridColumn"
        'EnProduccionRepositoryItemCheckEdit
        Me.EnProduccionRepositoryItemCheckEdit.AutoHeight = False
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueChecked = "En Producción"
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueGrayed = "Sin Definir"
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueUnchecked = "Modo Pruebas"
        Me.EnProduccionRepositoryItemCheckEdit.Name = "EnProduccionRepositoryItemCheckEdit"
        'FechaSolicitudCancelacionGridColumn
        Me.FechaSolicitudCancelacionGridColumn.Caption = "Fecha de Solicitud"
        Me.FechaSolicitudCancelacionGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaSolicitudCancelacionGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaSolicitudCancelacionGridColumn.FieldName = "FechaSolicitudCancelacion"
        Me.FechaSolicitudCancelacionGridColumn.Name = "FechaSolicitudCancelacionGridColumn"
        Me.FechaSolicitudCancelacionGridColumn.Visible = True
        Me.FechaSolicitudCancelacionGridColumn.VisibleIndex = 2
        Me.FechaSolicitudCancelacionGridColumn.Width = 109
        'FechaAltaGridColumn
        Me.FechaAltaGridColumn.Caption = "Fecha de Alta"
        Me.FechaAltaGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaAltaGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaAltaGridColumn.FieldName = "FechaAlta"
        Me.FechaAltaGridColumn.Name = "FechaAltaGridColumn"
        'MotivoCancelacionGridColumn
        Me.MotivoCancelacionGridColumn.Caption = "Motivo de Cancelación"
        Me.MotivoCancelacionGridColumn.FieldName = "MotivoSAT"
        Me.MotivoCancelacionGridColumn.Name = "MotivoCancelacionGridColumn"
        Me.MotivoCancelacionGridColumn.Visible = True
        Me.MotivoCancelacionGridColumn.VisibleIndex = 16
        'UsuarioRespondioGridColumn
        Me.UsuarioRespondioGridColumn.Caption = "Respondió"
        Me.UsuarioRespondioGridColumn.FieldName = "UsuarioRespondio"
        Me.UsuarioRespondioGridColumn.Name = "UsuarioRespondioGridColumn"
        Me.UsuarioRespondioGridColumn.Visible = True
        Me.UsuarioRespondioGridColumn.VisibleIndex = 18
        'EstatusSAT
        Me.EstatusSAT.Caption = "Estatus SAT"
        Me.EstatusSAT.Name = "EstatusSAT"
        'FolioSustitucionGridColumn
        Me.FolioSustitucionGridColumn.Caption = "Folio Sustitución"
        Me.FolioSustitucionGridColumn.FieldName = "FolioSustitucion"
        Me.FolioSustitucionGridColumn.Name = "FolioSustitucionGridColumn"
        Me.FolioSustitucionGridColumn.Visible = True
        Me.FolioSustitucionGridColumn.VisibleIndex = 17
        'RespuestaGridColumn
        Me.RespuestaGridColumn.Caption = "Respuesta"
        Me.RespuestaGridColumn.FieldName = "Respuesta"
        Me.RespuestaGridColumn.Name = "RespuestaGridColumn"
        Me.RespuestaGridColumn.Visible = True
        Me.RespuestaGridColumn.VisibleIndex = 19
        'GridColumnTiempoRestante
        Me.GridColumnTiempoRestante.Caption = "Vencimiento Estimado En"
        Me.GridColumnTiempoRestante.FieldName = "TIEMPORESTANTE"
        Me.GridColumnTiempoRestante.Name = "GridColumnTiempoRestante"
        Me.GridColumnTiempoRestante.OptionsColumn.ReadOnly = True
        Me.GridColumnTiempoRestante.Visible = True
        Me.GridColumnTiempoRestante.VisibleIndex = 3
        Me.GridColumnTiempoRestante.Width = 163
        'IsCancelledRepositoryItemCheckEdit
        Me.IsCancelledRepositoryItemCheckEdit.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Style14
        Me.IsCancelledRepositoryItemCheckEdit.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.IsCancelledRepositoryItemCheckEdit.Name = "IsCancelledRepositoryItemCheckEdit"
        Me.IsCancelledRepositoryItemCheckEdit.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        'RepositoryItemCheckEdit1
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Style14
        Me.RepositoryItemCheckEdit1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        Me.RepositoryItemCheckEdit1.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        'RepositoryItemMemoEdit1
        Me.RepositoryItemMemoEdit1.Name = "RepositoryItemMemoEdit1"
        'RibbonPage1
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.GeneralRibbonPageGroup, Me.RibbonPageGroup1, Me.HerramientasRibbonPageGroup})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        'GeneralRibbonPageGroup
        Me.GeneralRibbonPageGroup.ItemLinks.Add(Me.AceptarCancelacionBarButtonItem)
        Me.GeneralRibbonPageGroup.ItemLinks.Add(Me.RechazarCancelacionBarButtonItem)
        Me.GeneralRibbonPageGroup.ItemLinks.Add(Me.ConsultarPendientesBarButtonItem)
        Me.GeneralRibbonPageGroup.ItemLinks.Add(Me.StatusBarButtonItem)
        Me.GeneralRibbonPageGroup.Name = "GeneralRibbonPageGroup"
        Me.GeneralRibbonPageGroup.Text = "General"
        'AceptarCancelacionBarButtonItem
        Me.AceptarCancelacionBarButtonItem.Caption = "Aceptar Cancelación"
        Me.AceptarCancelacionBarButtonItem.Id = 14
        Me.AceptarCancelacionBarButtonItem.ImageOptions.Image = CType(resources.GetObject("AceptarCancelacionBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.AceptarCancelacionBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("AceptarCancelacionBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.AceptarCancelacionBarButtonItem.Name = "AceptarCancelacionBarButtonItem"
        Me.AceptarCancelacionBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem1.Text = "Aceptar cancelación"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Acepta la cancelación del comprobante seleccionado."
        ToolTipTitleItem2.LeftIndent = 6
        ToolTipTitleItem2.Text = "RalleNia"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem2)
        Me.AceptarCancelacionBarButtonItem.SuperTip = SuperToolTip1
        'RechazarCancelacionBarButtonItem
        Me.RechazarCancelacionBarButtonItem.Caption = "Rechazar Cancelación"
        Me.RechazarCancelacionBarButtonItem.Id = 15
        Me.RechazarCancelacionBarButtonItem.ImageOptions.Image = CType(resources.GetObject("RechazarCancelacionBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.RechazarCancelacionBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("RechazarCancelacionBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.RechazarCancelacionBarButtonItem.Name = "RechazarCancelacionBarButtonItem"
        Me.RechazarCancelacionBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem3.Text = "Rechazar cancelación"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Rechaza la cancelación del comprobante seleccionado."
        ToolTipTitleItem4.LeftIndent = 6
        ToolTipTitleItem4.Text = "RalleNia"
        SuperToolTip2.Items.Add(ToolTipTitleItem3)
        SuperToolTip2.Items.Add(ToolTipItem2)
        SuperToolTip2.Items.Add(ToolTipTitleItem4)
        Me.RechazarCancelacionBarButtonItem.SuperTip = SuperToolTip2
        'ConsultarPendientesBarButtonItem
        Me.ConsultarPendientesBarButtonItem.Caption = "Consultar Solicitudes"
        Me.ConsultarPendientesBarButtonItem.Id = 21
        Me.ConsultarPendientesBarButtonItem.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources.Clipboard_Refresh
        Me.ConsultarPendientesBarButtonItem.Name = "ConsultarPendientesBarButtonItem"
        Me.ConsultarPendientesBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem5.Text = "Consultar cancelaciones pendientes SAT"
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Consulta en el SAT los comprobantes que están en proceso de cancelación y que req" &
    "uieren una respuesta."
        ToolTipTitleItem6.LeftIndent = 6
        ToolTipTitleItem6.Text = "RalleNia"
        SuperToolTip3.Items.Add(ToolTipTitleItem5)
        SuperToolTip3.Items.Add(ToolTipItem3)
        SuperToolTip3.Items.Add(ToolTipTitleItem6)
        Me.ConsultarPendientesBarButtonItem.SuperTip = SuperToolTip3
        'StatusBarButtonItem
        Me.StatusBarButtonItem.Caption = "Verificar Estatus"
        Me.StatusBarButtonItem.Id = 30
        Me.StatusBarButtonItem.ImageOptions.Image = CType(resources.GetObject("StatusBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.StatusBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("StatusBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.StatusBarButtonItem.Name = "StatusBarButtonItem"
        ToolTipTitleItem7.Text = "Verificar Estatus"
        ToolTipItem4.LeftIndent = 6
        ToolTipItem4.Text = "Verifica ante el SAT el estatus del comprobante."
        ToolTipTitleItem8.LeftIndent = 6
        ToolTipTitleItem8.Text = "RalleNia"
        SuperToolTip4.Items.Add(ToolTipTitleItem7)
        SuperToolTip4.Items.Add(ToolTipItem4)
        SuperToolTip4.Items.Add(ToolTipSeparatorItem1)
        SuperToolTip4.Items.Add(ToolTipTitleItem8)
        Me.StatusBarButtonItem.SuperTip = SuperToolTip4
        'RibbonPageGroup1
        Me.RibbonPageGroup1.ItemLinks.Add(Me.VerXmlBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.VerPDFBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.VerAcuseXmlBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.DocumentationSupportBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Documentos"
        'VerXmlBarButtonItem
        Me.VerXmlBarButtonItem.Caption = "Ver XML"
        Me.VerXmlBarButtonItem.Id = 11
        Me.VerXmlBarButtonItem.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources._5
        Me.VerXmlBarButtonItem.Name = "VerXmlBarButtonItem"
        Me.VerXmlBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem9.Text = "Ver Xml"
        ToolTipItem5.LeftIndent = 6
        ToolTipItem5.Text = "Visualiza el Xml del comprobante seleccionado."
        ToolTipTitleItem10.LeftIndent = 6
        ToolTipTitleItem10.Text = "RalleNia"
        SuperToolTip5.Items.Add(ToolTipTitleItem9)
        SuperToolTip5.Items.Add(ToolTipItem5)
        SuperToolTip5.Items.Add(ToolTipTitleItem10)
        Me.VerXmlBarButtonItem.SuperTip = SuperToolTip5
        'VerPDFBarButtonItem
        Me.VerPDFBarButtonItem.Caption = "Ver PDF"
        Me.VerPDFBarButtonItem.Id = 23
        Me.VerPDFBarButtonItem.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources._6
        Me.VerPDFBarButtonItem.Name = "VerPDFBarButtonItem"
        Me.VerPDFBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem11.Text = "Ver PDF"
        ToolTipItem6.LeftIndent = 6
        ToolTipItem6.Text = "Visualiza el reporte PDF del comprobante seleccionado."
        ToolTipTitleItem12.LeftIndent = 6
        ToolTipTitleItem12.Text = "RalleNia"
        SuperToolTip6.Items.Add(ToolTipTitleItem11)
        SuperToolTip6.Items.Add(ToolTipItem6)
        SuperToolTip6.Items.Add(ToolTipTitleItem12)
        Me.VerPDFBarButtonItem.SuperTip = SuperToolTip6
        'VerAcuseXmlBarButtonItem
        Me.VerAcuseXmlBarButtonItem.Caption = "Acuse Cancelación Xml"
        Me.VerAcuseXmlBarButtonItem.Id = 22
        Me.VerAcuseXmlBarButtonItem.ImageOptions.Image = CType(resources.GetObject("VerAcuseXmlBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.VerAcuseXmlBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("VerAcuseXmlBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.VerAcuseXmlBarButtonItem.Name = "VerAcuseXmlBarButtonItem"
        Me.VerAcuseXmlBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem13.Text = "Ver Acuse Xml"
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "Visualiza el Acuse Xml del comprobante seleccionado."
        ToolTipTitleItem14.LeftIndent = 6
        ToolTipTitleItem14.Text = "RalleNia"
        SuperToolTip7.Items.Add(ToolTipTitleItem13)
        SuperToolTip7.Items.Add(ToolTipItem7)
        SuperToolTip7.Items.Add(ToolTipTitleItem14)
        Me.VerAcuseXmlBarButtonItem.SuperTip = SuperToolTip7
        'DocumentationSupportBarButtonItem
        Me.DocumentationSupportBarButtonItem.Caption = "Soporte Documental"
        Me.DocumentationSupportBarButtonItem.Id = 31
        Me.DocumentationSupportBarButtonItem.ImageOptions.Image = CType(resources.GetObject("DocumentationSupportBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.DocumentationSupportBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("DocumentationSupportBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.DocumentationSupportBarButtonItem.Name = "DocumentationSupportBarButtonItem"
        Me.DocumentationSupportBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        'HerramientasRibbonPageGroup
        Me.HerramientasRibbonPageGroup.ItemLinks.Add(Me.RefreshBarButtonItem)
        Me.HerramientasRibbonPageGroup.ItemLinks.Add(Me.ExportarExcelBarButtonItem)
        Me.HerramientasRibbonPageGroup.Name = "HerramientasRibbonPageGroup"
        Me.HerramientasRibbonPageGroup.Text = "Herramientas"
        'RefreshBarButtonItem
        Me.RefreshBarButtonItem.Caption = "Refrescar"
        Me.RefreshBarButtonItem.Id = 32
        Me.RefreshBarButtonItem.ImageOptions.Image = CType(resources.GetObject("RefreshBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.RefreshBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("RefreshBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.RefreshBarButtonItem.Name = "RefreshBarButtonItem"
        ToolTipTitleItem15.Text = "Actualizar"
        ToolTipItem8.Text = "Recarga los datos para mostrar solo las solicitudes de cancelación que se encuent" &
    "ran en proceso."
        ToolTipTitleItem16.Text = "RalleNia"
        SuperToolTip8.Items.Add(ToolTipTitleItem15)
        SuperToolTip8.Items.Add(ToolTipItem8)
        SuperToolTip8.Items.Add(ToolTipSeparatorItem2)
        SuperToolTip8.Items.Add(ToolTipTitleItem16)
        Me.RefreshBarButtonItem.SuperTip = SuperToolTip8
        'ExportarExcelBarButtonItem
        Me.ExportarExcelBarButtonItem.Caption = "Exportar a Excel"
        Me.ExportarExcelBarButtonItem.Id = 26
        Me.ExportarExcelBarButtonItem.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources._2
        Me.ExportarExcelBarButtonItem.Name = "ExportarExcelBarButtonItem"
        Me.ExportarExcelBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        'BuscarBarButtonItem
        Me.BuscarBarButtonItem.Caption = "Buscar"
        Me.BuscarBarButtonItem.Id = 16
        Me.BuscarBarButtonItem.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources._4
        Me.BuscarBarButtonItem.Name = "BuscarBarButtonItem"
        Me.BuscarBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        'LargeImageCollection
        Me.LargeImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageCollection.ImageStream = CType(resources.GetObject("LargeImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImageCollection.InsertImage(Global.CancelaNETWinForms.Forms.My.Resources.Resources._5, "_5", GetType(Global.CancelaNETWinForms.Forms.My.Resources.Resources), 0)
        Me.LargeImageCollection.Images.SetKeyName(0, "_5")
        Me.LargeImageCollection.InsertImage(Global.CancelaNETWinForms.Forms.My.Resources.Resources._6, "_6", GetType(Global.CancelaNETWinForms.Forms.My.Resources.Resources), 1)
        Me.LargeImageCollection.Images.SetKeyName(1, "_6")
        'LayoutControl1
        Me.LayoutControl1.Controls.Add(Me.LabelControlConsulta)
        Me.LayoutControl1.Controls.Add(Me.FacturasGridControl)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(786, 438)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        'LabelControlConsulta
        Me.LabelControlConsulta.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControlConsulta.Appearance.Options.UseFont = True
        Me.LabelControlConsulta.Location = New System.Drawing.Point(347, 2)
        Me.LabelControlConsulta.Name = "LabelControlConsulta"
        Me.LabelControlConsulta.Size = New System.Drawing.Size(91, 13)
        Me.LabelControlConsulta.StyleController = Me.LayoutControl1
        Me.LabelControlConsulta.TabIndex = 8
        Me.LabelControlConsulta.Text = "Útima consulta: "
        'LayoutControlGroup1
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem2, Me.LayoutControlItem3})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(786, 438)
        Me.LayoutControlGroup1.TextVisible = False
        'LayoutControlItem2
        Me.LayoutControlItem2.Control = Me.LabelControlConsulta
        Me.LayoutControlItem2.ControlAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(786, 17)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        'LayoutControlItem3
        Me.LayoutControlItem3.Control = Me.FacturasGridControl
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 17)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(786, 421)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        'CancelacionCfdiForm
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(786, 599)
        Me.IconOptions.Icon = CType(resources.GetObject("CancelacionCfdiForm.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "CancelacionCfdiForm"
        Me.Text = "COMPROBANTES EN PROCESO DE CANCELACIÓN "
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FoliosConsumidosGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FacturasGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FacturasGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EnProduccionRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IsCancelledRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemMemoEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
