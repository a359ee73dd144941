<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xCNP110011
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim GridLevelNode1 As DevExpress.XtraGrid.GridLevelNode = New DevExpress.XtraGrid.GridLevelNode()
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem22 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem16 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem23 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip10 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem24 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem17 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem25 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip11 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem26 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem18 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem27 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip12 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem28 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem19 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem29 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip13 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem30 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem20 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem31 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip14 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem32 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem21 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem33 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xCNP110011))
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
        Me.IsCancelledRepositoryItemCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.GeneralRibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ConsultarPendientesBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        Me.VerPDFBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.VerXmlBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.VerAcuseXmlBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ExportarExcelBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RespuestaRibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.AceptarCancelacionBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RechazarCancelacionBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.HerramientasRibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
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
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.VerXmlBarButtonItem, Me.AceptarCancelacionBarButtonItem, Me.RechazarCancelacionBarButtonItem, Me.BuscarBarButtonItem, Me.ConsultarPendientesBarButtonItem, Me.VerAcuseXmlBarButtonItem, Me.VerPDFBarButtonItem, Me.BarSubItem1, Me.ExportarExcelBarButtonItem})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.MaxItemId = 30
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.Size = New System.Drawing.Size(786, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(786, 438)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        '
        'FoliosConsumidosGridView
        '
        Me.FoliosConsumidosGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.cFechaConsultaGridColumn, Me.cUsuarioGridColumn, Me.cFolioSerieGridColumn, Me.cFolioNumberGridColumn, Me.cUUIDGridColumn, Me.cPSECFDIGridColumn})
        Me.FoliosConsumidosGridView.GridControl = Me.FacturasGridControl
        Me.FoliosConsumidosGridView.Name = "FoliosConsumidosGridView"
        Me.FoliosConsumidosGridView.OptionsBehavior.Editable = False
        Me.FoliosConsumidosGridView.OptionsBehavior.ReadOnly = True
        Me.FoliosConsumidosGridView.OptionsView.ShowGroupPanel = False
        '
        'cFechaConsultaGridColumn
        '
        Me.cFechaConsultaGridColumn.Caption = "Fecha"
        Me.cFechaConsultaGridColumn.DisplayFormat.FormatString = "g"
        Me.cFechaConsultaGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.cFechaConsultaGridColumn.FieldName = "FechaConsulta_"
        Me.cFechaConsultaGridColumn.Name = "cFechaConsultaGridColumn"
        Me.cFechaConsultaGridColumn.Visible = True
        Me.cFechaConsultaGridColumn.VisibleIndex = 0
        '
        'cUsuarioGridColumn
        '
        Me.cUsuarioGridColumn.Caption = "Usuario"
        Me.cUsuarioGridColumn.FieldName = "Usuario_"
        Me.cUsuarioGridColumn.Name = "cUsuarioGridColumn"
        Me.cUsuarioGridColumn.Visible = True
        Me.cUsuarioGridColumn.VisibleIndex = 1
        '
        'cFolioSerieGridColumn
        '
        Me.cFolioSerieGridColumn.Caption = "FolioSerie"
        Me.cFolioSerieGridColumn.FieldName = "FolioSerie_"
        Me.cFolioSerieGridColumn.Name = "cFolioSerieGridColumn"
        Me.cFolioSerieGridColumn.Visible = True
        Me.cFolioSerieGridColumn.VisibleIndex = 2
        '
        'cFolioNumberGridColumn
        '
        Me.cFolioNumberGridColumn.Caption = "FolioNumber"
        Me.cFolioNumberGridColumn.FieldName = "FolioNumber_"
        Me.cFolioNumberGridColumn.Name = "cFolioNumberGridColumn"
        Me.cFolioNumberGridColumn.Visible = True
        Me.cFolioNumberGridColumn.VisibleIndex = 3
        '
        'cUUIDGridColumn
        '
        Me.cUUIDGridColumn.Caption = "UUID"
        Me.cUUIDGridColumn.FieldName = "UUID_"
        Me.cUUIDGridColumn.Name = "cUUIDGridColumn"
        Me.cUUIDGridColumn.Visible = True
        Me.cUUIDGridColumn.VisibleIndex = 4
        '
        'cPSECFDIGridColumn
        '
        Me.cPSECFDIGridColumn.Caption = "PSECFDI"
        Me.cPSECFDIGridColumn.FieldName = "PSECFDI_"
        Me.cPSECFDIGridColumn.Name = "cPSECFDIGridColumn"
        '
        'FacturasGridControl
        '
        Me.FacturasGridControl.Cursor = System.Windows.Forms.Cursors.Default
        GridLevelNode1.LevelTemplate = Me.FoliosConsumidosGridView
        GridLevelNode1.RelationName = "FoliosConsumidos"
        Me.FacturasGridControl.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {GridLevelNode1})
        Me.FacturasGridControl.Location = New System.Drawing.Point(2, 19)
        Me.FacturasGridControl.MainView = Me.FacturasGridView
        Me.FacturasGridControl.MenuManager = Me.RibbonControl
        Me.FacturasGridControl.Name = "FacturasGridControl"
        Me.FacturasGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.IsCancelledRepositoryItemCheckEdit, Me.RepositoryItemCheckEdit1, Me.EnProduccionRepositoryItemCheckEdit})
        Me.FacturasGridControl.Size = New System.Drawing.Size(782, 417)
        Me.FacturasGridControl.TabIndex = 7
        Me.FacturasGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FacturasGridView, Me.FoliosConsumidosGridView})
        '
        'FacturasGridView
        '
        Me.FacturasGridView.Appearance.Preview.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Italic)
        Me.FacturasGridView.Appearance.Preview.ForeColor = System.Drawing.Color.Black
        Me.FacturasGridView.Appearance.Preview.Options.UseFont = True
        Me.FacturasGridView.Appearance.Preview.Options.UseForeColor = True
        Me.FacturasGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.TipoCancelacionGridColumn, Me.FechaEmisionGridColumn, Me.FolioSerieGridColumn, Me.FolioNumberGridColumn, Me.TipoComprobanteGridColumn, Me.RFCEmisorGridColumn, Me.EmisorRazonSocialGridColumn, Me.RFCReceptorGridColumn, Me.ReceptorRazonSocialGridColumn, Me.UUIDGridColumn, Me.TotalGridColumn, Me.FechaSolicitudGridColumn, Me.FechaCancelacionGridColumn, Me.EstatusCancelacionGridColumn, Me.EstatusGridColumn, Me.OperacionIdGridColumn, Me.OperacionBookIdGridColumn, Me.ComprobanteIdGridColumn, Me.ComprobanteBookIdGridColumn, Me.MensajeGridColumn, Me.EnProduccionGridColumn})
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
        Me.FacturasGridView.OptionsView.BestFitMode = DevExpress.XtraGrid.Views.Grid.GridBestFitMode.Full
        Me.FacturasGridView.OptionsView.ColumnAutoWidth = False
        Me.FacturasGridView.OptionsView.ShowFooter = True
        Me.FacturasGridView.OptionsView.ShowPreview = True
        Me.FacturasGridView.OptionsView.ShowPreviewRowLines = DevExpress.Utils.DefaultBoolean.[False]
        Me.FacturasGridView.OptionsView.ShowViewCaption = True
        Me.FacturasGridView.PreviewFieldName = "Mensaje"
        Me.FacturasGridView.ViewCaption = "Facturas"
        '
        'TipoCancelacionGridColumn
        '
        Me.TipoCancelacionGridColumn.Caption = "Tipo Cancelación"
        Me.TipoCancelacionGridColumn.FieldName = "Tipo"
        Me.TipoCancelacionGridColumn.Name = "TipoCancelacionGridColumn"
        '
        'FechaEmisionGridColumn
        '
        Me.FechaEmisionGridColumn.Caption = "Fecha Emisión"
        Me.FechaEmisionGridColumn.FieldName = "FechaEmision"
        Me.FechaEmisionGridColumn.Name = "FechaEmisionGridColumn"
        Me.FechaEmisionGridColumn.Visible = True
        Me.FechaEmisionGridColumn.VisibleIndex = 4
        Me.FechaEmisionGridColumn.Width = 86
        '
        'FolioSerieGridColumn
        '
        Me.FolioSerieGridColumn.Caption = "Serie"
        Me.FolioSerieGridColumn.FieldName = "FolioSerie"
        Me.FolioSerieGridColumn.Name = "FolioSerieGridColumn"
        Me.FolioSerieGridColumn.Visible = True
        Me.FolioSerieGridColumn.VisibleIndex = 5
        Me.FolioSerieGridColumn.Width = 62
        '
        'FolioNumberGridColumn
        '
        Me.FolioNumberGridColumn.Caption = "Nº Folio"
        Me.FolioNumberGridColumn.FieldName = "FolioNumber"
        Me.FolioNumberGridColumn.Name = "FolioNumberGridColumn"
        Me.FolioNumberGridColumn.Visible = True
        Me.FolioNumberGridColumn.VisibleIndex = 6
        Me.FolioNumberGridColumn.Width = 71
        '
        'TipoComprobanteGridColumn
        '
        Me.TipoComprobanteGridColumn.Caption = "Tipo Comprobante"
        Me.TipoComprobanteGridColumn.FieldName = "TipoComprobante"
        Me.TipoComprobanteGridColumn.Name = "TipoComprobanteGridColumn"
        Me.TipoComprobanteGridColumn.Visible = True
        Me.TipoComprobanteGridColumn.VisibleIndex = 7
        Me.TipoComprobanteGridColumn.Width = 113
        '
        'RFCEmisorGridColumn
        '
        Me.RFCEmisorGridColumn.Caption = "RFC Emisor"
        Me.RFCEmisorGridColumn.FieldName = "RFCEmisor"
        Me.RFCEmisorGridColumn.Name = "RFCEmisorGridColumn"
        Me.RFCEmisorGridColumn.Visible = True
        Me.RFCEmisorGridColumn.VisibleIndex = 8
        Me.RFCEmisorGridColumn.Width = 94
        '
        'EmisorRazonSocialGridColumn
        '
        Me.EmisorRazonSocialGridColumn.Caption = "Razón Social Emisor"
        Me.EmisorRazonSocialGridColumn.FieldName = "EmisorRazonSocial"
        Me.EmisorRazonSocialGridColumn.Name = "EmisorRazonSocialGridColumn"
        Me.EmisorRazonSocialGridColumn.OptionsColumn.AllowEdit = False
        Me.EmisorRazonSocialGridColumn.Visible = True
        Me.EmisorRazonSocialGridColumn.VisibleIndex = 9
        '
        'RFCReceptorGridColumn
        '
        Me.RFCReceptorGridColumn.Caption = "RFC Receptor"
        Me.RFCReceptorGridColumn.FieldName = "RFCReceptor"
        Me.RFCReceptorGridColumn.Name = "RFCReceptorGridColumn"
        Me.RFCReceptorGridColumn.Visible = True
        Me.RFCReceptorGridColumn.VisibleIndex = 10
        Me.RFCReceptorGridColumn.Width = 94
        '
        'ReceptorRazonSocialGridColumn
        '
        Me.ReceptorRazonSocialGridColumn.Caption = "Razón Social Receptor"
        Me.ReceptorRazonSocialGridColumn.FieldName = "ReceptorRazonSocial"
        Me.ReceptorRazonSocialGridColumn.Name = "ReceptorRazonSocialGridColumn"
        Me.ReceptorRazonSocialGridColumn.OptionsColumn.AllowEdit = False
        Me.ReceptorRazonSocialGridColumn.Visible = True
        Me.ReceptorRazonSocialGridColumn.VisibleIndex = 11
        '
        'UUIDGridColumn
        '
        Me.UUIDGridColumn.Caption = "UUID"
        Me.UUIDGridColumn.FieldName = "UUID"
        Me.UUIDGridColumn.Name = "UUIDGridColumn"
        Me.UUIDGridColumn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", "{0}")})
        Me.UUIDGridColumn.Visible = True
        Me.UUIDGridColumn.VisibleIndex = 12
        Me.UUIDGridColumn.Width = 94
        '
        'TotalGridColumn
        '
        Me.TotalGridColumn.Caption = "Total"
        Me.TotalGridColumn.DisplayFormat.FormatString = "{0:C2}"
        Me.TotalGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TotalGridColumn.FieldName = "Total"
        Me.TotalGridColumn.Name = "TotalGridColumn"
        Me.TotalGridColumn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Total", "{0:C2}")})
        Me.TotalGridColumn.Visible = True
        Me.TotalGridColumn.VisibleIndex = 13
        Me.TotalGridColumn.Width = 94
        '
        'FechaSolicitudGridColumn
        '
        Me.FechaSolicitudGridColumn.Caption = "Fecha Consulta "
        Me.FechaSolicitudGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaSolicitudGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaSolicitudGridColumn.FieldName = "FechaSolicitud"
        Me.FechaSolicitudGridColumn.Name = "FechaSolicitudGridColumn"
        Me.FechaSolicitudGridColumn.Visible = True
        Me.FechaSolicitudGridColumn.VisibleIndex = 2
        Me.FechaSolicitudGridColumn.Width = 94
        '
        'FechaCancelacionGridColumn
        '
        Me.FechaCancelacionGridColumn.Caption = "Fecha Cancelación"
        Me.FechaCancelacionGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaCancelacionGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaCancelacionGridColumn.FieldName = "FechaCancelacion"
        Me.FechaCancelacionGridColumn.Name = "FechaCancelacionGridColumn"
        Me.FechaCancelacionGridColumn.Visible = True
        Me.FechaCancelacionGridColumn.VisibleIndex = 3
        Me.FechaCancelacionGridColumn.Width = 94
        '
        'EstatusCancelacionGridColumn
        '
        Me.EstatusCancelacionGridColumn.Caption = "Estatus Cancelación"
        Me.EstatusCancelacionGridColumn.FieldName = "EstatusCancelacion"
        Me.EstatusCancelacionGridColumn.Name = "EstatusCancelacionGridColumn"
        Me.EstatusCancelacionGridColumn.Width = 130
        '
        'EstatusGridColumn
        '
        Me.EstatusGridColumn.AppearanceCell.Font = New System.Drawing.Font("Tahoma", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle))
        Me.EstatusGridColumn.AppearanceCell.Options.UseFont = True
        Me.EstatusGridColumn.Caption = "Estatus"
        Me.EstatusGridColumn.FieldName = "Estatus"
        Me.EstatusGridColumn.Name = "EstatusGridColumn"
        Me.EstatusGridColumn.Visible = True
        Me.EstatusGridColumn.VisibleIndex = 1
        Me.EstatusGridColumn.Width = 120
        '
        'OperacionIdGridColumn
        '
        Me.OperacionIdGridColumn.Caption = "OperacionId"
        Me.OperacionIdGridColumn.FieldName = "OperacionId"
        Me.OperacionIdGridColumn.Name = "OperacionIdGridColumn"
        '
        'OperacionBookIdGridColumn
        '
        Me.OperacionBookIdGridColumn.Caption = "OperacionBookId"
        Me.OperacionBookIdGridColumn.FieldName = "OperacionBookId"
        Me.OperacionBookIdGridColumn.Name = "OperacionBookIdGridColumn"
        '
        'ComprobanteIdGridColumn
        '
        Me.ComprobanteIdGridColumn.Caption = "ComprobanteId"
        Me.ComprobanteIdGridColumn.FieldName = "ComprobanteId"
        Me.ComprobanteIdGridColumn.Name = "ComprobanteIdGridColumn"
        '
        'ComprobanteBookIdGridColumn
        '
        Me.ComprobanteBookIdGridColumn.Caption = "ComprobanteBookId"
        Me.ComprobanteBookIdGridColumn.FieldName = "ComprobanteBookId"
        Me.ComprobanteBookIdGridColumn.Name = "ComprobanteBookIdGridColumn"
        '
        'MensajeGridColumn
        '
        Me.MensajeGridColumn.Caption = "Mensaje"
        Me.MensajeGridColumn.FieldName = "Mensaje"
        Me.MensajeGridColumn.Name = "MensajeGridColumn"
        Me.MensajeGridColumn.OptionsEditForm.Visible = DevExpress.Utils.DefaultBoolean.[False]
        '
        'EnProduccionGridColumn
        '
        Me.EnProduccionGridColumn.Caption = "Estatus Empresa"
        Me.EnProduccionGridColumn.ColumnEdit = Me.EnProduccionRepositoryItemCheckEdit
        Me.EnProduccionGridColumn.FieldName = "CFDIEnProduccion"
        Me.EnProduccionGridColumn.Name = "EnProduccionGridColumn"
        '
        'EnProduccionRepositoryItemCheckEdit
        '
        Me.EnProduccionRepositoryItemCheckEdit.AutoHeight = False
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueChecked = "En Producción"
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueGrayed = "Sin Definir"
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueUnchecked = "Modo Pruebas"
        Me.EnProduccionRepositoryItemCheckEdit.Name = "EnProduccionRepositoryItemCheckEdit"
        '
        'IsCancelledRepositoryItemCheckEdit
        '
        Me.IsCancelledRepositoryItemCheckEdit.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Style16
        Me.IsCancelledRepositoryItemCheckEdit.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.IsCancelledRepositoryItemCheckEdit.Name = "IsCancelledRepositoryItemCheckEdit"
        Me.IsCancelledRepositoryItemCheckEdit.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Style16
        Me.RepositoryItemCheckEdit1.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        Me.RepositoryItemCheckEdit1.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.GeneralRibbonPageGroup, Me.RibbonPageGroup1, Me.RespuestaRibbonPageGroup, Me.HerramientasRibbonPageGroup})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        '
        'GeneralRibbonPageGroup
        '
        Me.GeneralRibbonPageGroup.ItemLinks.Add(Me.ConsultarPendientesBarButtonItem)
        Me.GeneralRibbonPageGroup.Name = "GeneralRibbonPageGroup"
        Me.GeneralRibbonPageGroup.Text = "General"
        '
        'ConsultarPendientesBarButtonItem
        '
        Me.ConsultarPendientesBarButtonItem.Caption = "Consultar Pendientes SAT"
        Me.ConsultarPendientesBarButtonItem.Id = 21
        Me.ConsultarPendientesBarButtonItem.ImageOptions.LargeImageIndex = 5
        Me.ConsultarPendientesBarButtonItem.Name = "ConsultarPendientesBarButtonItem"
        Me.ConsultarPendientesBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem22.Text = "Consultar cancelaciones pendientes SAT"
        ToolTipItem16.LeftIndent = 6
        ToolTipItem16.Text = "Consulta en el SAT los comprobantes que están en proceso de cancelación y que req" & _
    "uieren una respuesta."
        ToolTipTitleItem23.LeftIndent = 6
        ToolTipTitleItem23.Text = "RalleNia"
        SuperToolTip9.Items.Add(ToolTipTitleItem22)
        SuperToolTip9.Items.Add(ToolTipItem16)
        SuperToolTip9.Items.Add(ToolTipTitleItem23)
        Me.ConsultarPendientesBarButtonItem.SuperTip = SuperToolTip9
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarSubItem1)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.ExportarExcelBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Documentos"
        '
        'BarSubItem1
        '
        Me.BarSubItem1.Caption = "Visualizar"
        Me.BarSubItem1.Id = 25
        Me.BarSubItem1.ImageOptions.LargeImageIndex = 0
        Me.BarSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.VerPDFBarButtonItem), New DevExpress.XtraBars.LinkPersistInfo(Me.VerXmlBarButtonItem), New DevExpress.XtraBars.LinkPersistInfo(Me.VerAcuseXmlBarButtonItem)})
        Me.BarSubItem1.Name = "BarSubItem1"
        '
        'VerPDFBarButtonItem
        '
        Me.VerPDFBarButtonItem.Caption = "PDF"
        Me.VerPDFBarButtonItem.Id = 23
        Me.VerPDFBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.VerPDFBarButtonItem.Name = "VerPDFBarButtonItem"
        Me.VerPDFBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem24.Text = "Ver PDF"
        ToolTipItem17.LeftIndent = 6
        ToolTipItem17.Text = "Visualiza el reporte PDF del comprobante seleccionado."
        ToolTipTitleItem25.LeftIndent = 6
        ToolTipTitleItem25.Text = "RalleNia"
        SuperToolTip10.Items.Add(ToolTipTitleItem24)
        SuperToolTip10.Items.Add(ToolTipItem17)
        SuperToolTip10.Items.Add(ToolTipTitleItem25)
        Me.VerPDFBarButtonItem.SuperTip = SuperToolTip10
        '
        'VerXmlBarButtonItem
        '
        Me.VerXmlBarButtonItem.Caption = "Xml"
        Me.VerXmlBarButtonItem.Id = 11
        Me.VerXmlBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.VerXmlBarButtonItem.Name = "VerXmlBarButtonItem"
        Me.VerXmlBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem26.Text = "Ver Xml"
        ToolTipItem18.LeftIndent = 6
        ToolTipItem18.Text = "Visualiza el Xml del comprobante seleccionado."
        ToolTipTitleItem27.LeftIndent = 6
        ToolTipTitleItem27.Text = "RalleNia"
        SuperToolTip11.Items.Add(ToolTipTitleItem26)
        SuperToolTip11.Items.Add(ToolTipItem18)
        SuperToolTip11.Items.Add(ToolTipTitleItem27)
        Me.VerXmlBarButtonItem.SuperTip = SuperToolTip11
        '
        'VerAcuseXmlBarButtonItem
        '
        Me.VerAcuseXmlBarButtonItem.Caption = "Acuse Cancelación Xml"
        Me.VerAcuseXmlBarButtonItem.Id = 22
        Me.VerAcuseXmlBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.VerAcuseXmlBarButtonItem.Name = "VerAcuseXmlBarButtonItem"
        Me.VerAcuseXmlBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem28.Text = "Ver Acuse Xml"
        ToolTipItem19.LeftIndent = 6
        ToolTipItem19.Text = "Visualiza el Acuse Xml del comprobante seleccionado."
        ToolTipTitleItem29.LeftIndent = 6
        ToolTipTitleItem29.Text = "RalleNia"
        SuperToolTip12.Items.Add(ToolTipTitleItem28)
        SuperToolTip12.Items.Add(ToolTipItem19)
        SuperToolTip12.Items.Add(ToolTipTitleItem29)
        Me.VerAcuseXmlBarButtonItem.SuperTip = SuperToolTip12
        '
        'ExportarExcelBarButtonItem
        '
        Me.ExportarExcelBarButtonItem.Caption = "Exportar a Excel"
        Me.ExportarExcelBarButtonItem.Id = 26
        Me.ExportarExcelBarButtonItem.ImageOptions.LargeImageIndex = 6
        Me.ExportarExcelBarButtonItem.Name = "ExportarExcelBarButtonItem"
        '
        'RespuestaRibbonPageGroup
        '
        Me.RespuestaRibbonPageGroup.ItemLinks.Add(Me.AceptarCancelacionBarButtonItem)
        Me.RespuestaRibbonPageGroup.ItemLinks.Add(Me.RechazarCancelacionBarButtonItem)
        Me.RespuestaRibbonPageGroup.Name = "RespuestaRibbonPageGroup"
        Me.RespuestaRibbonPageGroup.Text = "Responder cancelación"
        '
        'AceptarCancelacionBarButtonItem
        '
        Me.AceptarCancelacionBarButtonItem.Caption = "Aceptar Cancelación"
        Me.AceptarCancelacionBarButtonItem.Id = 14
        Me.AceptarCancelacionBarButtonItem.ImageOptions.LargeImageIndex = 1
        Me.AceptarCancelacionBarButtonItem.Name = "AceptarCancelacionBarButtonItem"
        Me.AceptarCancelacionBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem30.Text = "Aceptar cancelación"
        ToolTipItem20.LeftIndent = 6
        ToolTipItem20.Text = "Acepta la cancelación del comprobante seleccionado."
        ToolTipTitleItem31.LeftIndent = 6
        ToolTipTitleItem31.Text = "RalleNia"
        SuperToolTip13.Items.Add(ToolTipTitleItem30)
        SuperToolTip13.Items.Add(ToolTipItem20)
        SuperToolTip13.Items.Add(ToolTipTitleItem31)
        Me.AceptarCancelacionBarButtonItem.SuperTip = SuperToolTip13
        '
        'RechazarCancelacionBarButtonItem
        '
        Me.RechazarCancelacionBarButtonItem.Caption = "Rechazar Cancelación"
        Me.RechazarCancelacionBarButtonItem.Id = 15
        Me.RechazarCancelacionBarButtonItem.ImageOptions.LargeImageIndex = 3
        Me.RechazarCancelacionBarButtonItem.Name = "RechazarCancelacionBarButtonItem"
        Me.RechazarCancelacionBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem32.Text = "Rechazar cancelación"
        ToolTipItem21.LeftIndent = 6
        ToolTipItem21.Text = "Rechaza la cancelación del comprobante seleccionado."
        ToolTipTitleItem33.LeftIndent = 6
        ToolTipTitleItem33.Text = "RalleNia"
        SuperToolTip14.Items.Add(ToolTipTitleItem32)
        SuperToolTip14.Items.Add(ToolTipItem21)
        SuperToolTip14.Items.Add(ToolTipTitleItem33)
        Me.RechazarCancelacionBarButtonItem.SuperTip = SuperToolTip14
        '
        'HerramientasRibbonPageGroup
        '
        Me.HerramientasRibbonPageGroup.ItemLinks.Add(Me.BuscarBarButtonItem)
        Me.HerramientasRibbonPageGroup.Name = "HerramientasRibbonPageGroup"
        Me.HerramientasRibbonPageGroup.Text = "Herramientas"
        '
        'BuscarBarButtonItem
        '
        Me.BuscarBarButtonItem.Caption = "Buscar"
        Me.BuscarBarButtonItem.Id = 16
        Me.BuscarBarButtonItem.ImageOptions.LargeImageIndex = 2
        Me.BuscarBarButtonItem.Name = "BuscarBarButtonItem"
        Me.BuscarBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'LargeImageCollection
        '
        Me.LargeImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageCollection.ImageStream = CType(resources.GetObject("LargeImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImageCollection.Images.SetKeyName(0, "ImageVista.png")
        Me.LargeImageCollection.Images.SetKeyName(1, "ImageAceptar.png")
        Me.LargeImageCollection.Images.SetKeyName(2, "ImageSerach.png")
        Me.LargeImageCollection.Images.SetKeyName(3, "ImageRechazar.png")
        Me.LargeImageCollection.Images.SetKeyName(4, "Actualizar_32.png")
        Me.LargeImageCollection.Images.SetKeyName(5, "Cambio_Puesto.png")
        Me.LargeImageCollection.Images.SetKeyName(6, "excelicon.png")
        '
        'LayoutControl1
        '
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
        '
        'LabelControlConsulta
        '
        Me.LabelControlConsulta.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControlConsulta.Appearance.Options.UseFont = True
        Me.LabelControlConsulta.Location = New System.Drawing.Point(347, 2)
        Me.LabelControlConsulta.Name = "LabelControlConsulta"
        Me.LabelControlConsulta.Size = New System.Drawing.Size(91, 13)
        Me.LabelControlConsulta.StyleController = Me.LayoutControl1
        Me.LabelControlConsulta.TabIndex = 8
        Me.LabelControlConsulta.Text = "Útima consulta: "
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem2, Me.LayoutControlItem3})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(786, 438)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.LabelControlConsulta
        Me.LayoutControlItem2.ControlAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(786, 17)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.FacturasGridControl
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 17)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(786, 421)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'xCNP110011
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(786, 599)
        Me.Name = "xCNP110011"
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
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents VerXmlBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents AceptarCancelacionBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RechazarCancelacionBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents BuscarBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents HerramientasRibbonPageGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents ConsultarPendientesBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents EmailReceptorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EmailEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents VerAcuseXmlBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents GeneralRibbonPageGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RespuestaRibbonPageGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents VerPDFBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents BarSubItem1 As DevExpress.XtraBars.BarSubItem
    Friend WithEvents LargeImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents LabelControlConsulta As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FacturasGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents FoliosConsumidosGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents cFechaConsultaGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents cUsuarioGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents cFolioSerieGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents cFolioNumberGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents cUUIDGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents cPSECFDIGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FacturasGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents TipoCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaEmisionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioSerieGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioNumberGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TipoComprobanteGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RFCEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EmisorRazonSocialGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RFCReceptorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReceptorRazonSocialGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UUIDGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TotalGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaSolicitudGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EstatusCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EstatusGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents OperacionIdGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents OperacionBookIdGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ComprobanteIdGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ComprobanteBookIdGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MensajeGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EnProduccionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EnProduccionRepositoryItemCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents IsCancelledRepositoryItemCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ExportarExcelBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
End Class
