<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class PendingCancellationsForm2
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PendingCancellationsForm2))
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
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem1 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem11 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem12 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem13 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem14 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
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
        Me.MotivoSAT = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioSustitucion = New DevExpress.XtraGrid.Columns.GridColumn()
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
        Me.DocumentationSupportBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RespuestaRibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.AceptarCancelacionBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RechazarCancelacionBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.HerramientasRibbonPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.BuscarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LargeImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.LabelControlConsulta = New DevExpress.XtraEditors.LabelControl()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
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
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.VerXmlBarButtonItem, Me.AceptarCancelacionBarButtonItem, Me.RechazarCancelacionBarButtonItem, Me.BuscarBarButtonItem, Me.ConsultarPendientesBarButtonItem, Me.VerAcuseXmlBarButtonItem, Me.VerPDFBarButtonItem, Me.BarSubItem1, Me.ExportarExcelBarButtonItem, Me.DocumentationSupportBarButtonItem})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.MaxItemId = 28
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.[Near]
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(790, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(790, 438)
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
        GridLevelNode1.LevelTemplate = Me.FoliosConsumidosGridView
        GridLevelNode1.RelationName = "FoliosConsumidos"
        Me.FacturasGridControl.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {GridLevelNode1})
        Me.FacturasGridControl.Location = New System.Drawing.Point(2, 19)
        Me.FacturasGridControl.MainView = Me.FacturasGridView
        Me.FacturasGridControl.MenuManager = Me.RibbonControl
        Me.FacturasGridControl.Name = "FacturasGridControl"
        Me.FacturasGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.IsCancelledRepositoryItemCheckEdit, Me.RepositoryItemCheckEdit1, Me.EnProduccionRepositoryItemCheckEdit})
        Me.FacturasGridControl.Size = New System.Drawing.Size(786, 417)
        Me.FacturasGridControl.TabIndex = 7
        Me.FacturasGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FacturasGridView, Me.FoliosConsumidosGridView})
        '
        'FacturasGridView
        '
        Me.FacturasGridView.Appearance.Preview.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Italic)
        Me.FacturasGridView.Appearance.Preview.ForeColor = System.Drawing.Color.Black
        Me.FacturasGridView.Appearance.Preview.Options.UseFont = True
        Me.FacturasGridView.Appearance.Preview.Options.UseForeColor = True
        Me.FacturasGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.TipoCancelacionGridColumn, Me.FechaEmisionGridColumn, Me.FolioSerieGridColumn, Me.FolioNumberGridColumn, Me.TipoComprobanteGridColumn, Me.RFCEmisorGridColumn, Me.EmisorRazonSocialGridColumn, Me.RFCReceptorGridColumn, Me.ReceptorRazonSocialGridColumn, Me.UUIDGridColumn, Me.TotalGridColumn, Me.FechaSolicitudGridColumn, Me.FechaCancelacionGridColumn, Me.EstatusCancelacionGridColumn, Me.EstatusGridColumn, Me.OperacionIdGridColumn, Me.OperacionBookIdGridColumn, Me.ComprobanteIdGridColumn, Me.ComprobanteBookIdGridColumn, Me.MensajeGridColumn, Me.EnProduccionGridColumn, Me.MotivoSAT, Me.FolioSustitucion})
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
        'MotivoSAT
        '
        Me.MotivoSAT.Caption = "Motivo SAT"
        Me.MotivoSAT.FieldName = "MotivoSAT"
        Me.MotivoSAT.Name = "MotivoSAT"
        '
        'FolioSustitucion
        '
        Me.FolioSustitucion.Caption = "Folio Sustitución"
        Me.FolioSustitucion.FieldName = "FolioSustitucion"
        Me.FolioSustitucion.Name = "FolioSustitucion"
        '
        'IsCancelledRepositoryItemCheckEdit
        '
        Me.IsCancelledRepositoryItemCheckEdit.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Standard
        Me.IsCancelledRepositoryItemCheckEdit.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.IsCancelledRepositoryItemCheckEdit.Name = "IsCancelledRepositoryItemCheckEdit"
        Me.IsCancelledRepositoryItemCheckEdit.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Standard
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
        ToolTipTitleItem1.Text = "Consultar cancelaciones pendientes SAT"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Consulta en el SAT los comprobantes que están en proceso de cancelación y que re" &
    "quieren una respuesta."
        ToolTipTitleItem2.LeftIndent = 6
        ToolTipTitleItem2.Text = "RalleNia"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem2)
        Me.ConsultarPendientesBarButtonItem.SuperTip = SuperToolTip1
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarSubItem1)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.ExportarExcelBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.DocumentationSupportBarButtonItem)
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
        ToolTipTitleItem3.Text = "Ver PDF"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Visualiza el reporte PDF del comprobante seleccionado."
        ToolTipTitleItem4.LeftIndent = 6
        ToolTipTitleItem4.Text = "RalleNia"
        SuperToolTip2.Items.Add(ToolTipTitleItem3)
        SuperToolTip2.Items.Add(ToolTipItem2)
        SuperToolTip2.Items.Add(ToolTipTitleItem4)
        Me.VerPDFBarButtonItem.SuperTip = SuperToolTip2
        '
        'VerXmlBarButtonItem
        '
        Me.VerXmlBarButtonItem.Caption = "Xml"
        Me.VerXmlBarButtonItem.Id = 11
        Me.VerXmlBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.VerXmlBarButtonItem.Name = "VerXmlBarButtonItem"
        Me.VerXmlBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem5.Text = "Ver Xml"
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Visualiza el Xml del comprobante seleccionado."
        ToolTipTitleItem6.LeftIndent = 6
        ToolTipTitleItem6.Text = "RalleNia"
        SuperToolTip3.Items.Add(ToolTipTitleItem5)
        SuperToolTip3.Items.Add(ToolTipItem3)
        SuperToolTip3.Items.Add(ToolTipTitleItem6)
        Me.VerXmlBarButtonItem.SuperTip = SuperToolTip3
        '
        'VerAcuseXmlBarButtonItem
        '
        Me.VerAcuseXmlBarButtonItem.Caption = "Acuse Cancelación Xml"
        Me.VerAcuseXmlBarButtonItem.Id = 22
        Me.VerAcuseXmlBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.VerAcuseXmlBarButtonItem.Name = "VerAcuseXmlBarButtonItem"
        Me.VerAcuseXmlBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem7.Text = "Ver Acuse Xml"
        ToolTipItem4.LeftIndent = 6
        ToolTipItem4.Text = "Visualiza el Acuse Xml del comprobante seleccionado."
        ToolTipTitleItem8.LeftIndent = 6
        ToolTipTitleItem8.Text = "RalleNia"
        SuperToolTip4.Items.Add(ToolTipTitleItem7)
        SuperToolTip4.Items.Add(ToolTipItem4)
        SuperToolTip4.Items.Add(ToolTipTitleItem8)
        Me.VerAcuseXmlBarButtonItem.SuperTip = SuperToolTip4
        '
        'ExportarExcelBarButtonItem
        '
        Me.ExportarExcelBarButtonItem.Caption = "Exportar a Excel"
        Me.ExportarExcelBarButtonItem.Id = 26
        Me.ExportarExcelBarButtonItem.ImageOptions.LargeImageIndex = 6
        Me.ExportarExcelBarButtonItem.Name = "ExportarExcelBarButtonItem"
        '
        'DocumentationSupportBarButtonItem
        '
        Me.DocumentationSupportBarButtonItem.Caption = "Soporte Documental"
        Me.DocumentationSupportBarButtonItem.Id = 27
        Me.DocumentationSupportBarButtonItem.ImageOptions.Image = My.Resources.Resources.projectfile_16x16
        Me.DocumentationSupportBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources.projectfile_32x32
        Me.DocumentationSupportBarButtonItem.Name = "DocumentationSupportBarButtonItem"
        ToolTipTitleItem9.Text = "Soporte Documental"
        ToolTipItem5.Text = "Presenta los documentos asociados al comprobante seleccionado que tienden a darle " &
    "el soporte documental del porque de la cancelación del comprobante."
        ToolTipTitleItem10.Text = "RalleNia"
        SuperToolTip5.Items.Add(ToolTipTitleItem9)
        SuperToolTip5.Items.Add(ToolTipItem5)
        SuperToolTip5.Items.Add(ToolTipSeparatorItem1)
        SuperToolTip5.Items.Add(ToolTipTitleItem10)
        Me.DocumentationSupportBarButtonItem.SuperTip = SuperToolTip5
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
        ToolTipTitleItem11.Text = "Aceptar cancelación"
        ToolTipItem6.LeftIndent = 6
        ToolTipItem6.Text = "Acepta la cancelación del comprobante seleccionado."
        ToolTipTitleItem12.LeftIndent = 6
        ToolTipTitleItem12.Text = "RalleNia"
        SuperToolTip6.Items.Add(ToolTipTitleItem11)
        SuperToolTip6.Items.Add(ToolTipItem6)
        SuperToolTip6.Items.Add(ToolTipTitleItem12)
        Me.AceptarCancelacionBarButtonItem.SuperTip = SuperToolTip6
        '
        'RechazarCancelacionBarButtonItem
        '
        Me.RechazarCancelacionBarButtonItem.Caption = "Rechazar Cancelación"
        Me.RechazarCancelacionBarButtonItem.Id = 15
        Me.RechazarCancelacionBarButtonItem.ImageOptions.LargeImageIndex = 3
        Me.RechazarCancelacionBarButtonItem.Name = "RechazarCancelacionBarButtonItem"
        Me.RechazarCancelacionBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem13.Text = "Rechazar cancelación"
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "Rechaza la cancelación del comprobante seleccionado."
        ToolTipTitleItem14.LeftIndent = 6
        ToolTipTitleItem14.Text = "RalleNia"
        SuperToolTip7.Items.Add(ToolTipTitleItem13)
        SuperToolTip7.Items.Add(ToolTipItem7)
        SuperToolTip7.Items.Add(ToolTipTitleItem14)
        Me.RechazarCancelacionBarButtonItem.SuperTip = SuperToolTip7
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
        Me.LayoutControl1.Size = New System.Drawing.Size(790, 438)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'LabelControlConsulta
        '
        Me.LabelControlConsulta.Appearance.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LabelControlConsulta.Appearance.Options.UseFont = True
        Me.LabelControlConsulta.Location = New System.Drawing.Point(349, 2)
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
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(790, 438)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.FacturasGridControl
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 17)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(790, 421)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.LabelControlConsulta
        Me.LayoutControlItem2.ControlAlignment = System.Drawing.ContentAlignment.TopCenter
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(790, 17)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'PendingCancellationsForm2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(790, 599)
        Me.IconOptions.Icon = CType(resources.GetObject("PendingCancellationsForm2.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "PendingCancellationsForm2"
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
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ExportarExcelBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MotivoSAT As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioSustitucion As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DocumentationSupportBarButtonItem As DevExpress.XtraBars.BarButtonItem
End Class
