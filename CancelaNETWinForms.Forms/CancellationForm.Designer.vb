Partial Class CancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CancellationForm))
        Dim GridLevelNode1 As DevExpress.XtraGrid.GridLevelNode = New DevExpress.XtraGrid.GridLevelNode()
        Dim SuperToolTip12 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem12 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem12 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem9 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem2 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem19 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Me.DetallesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.DetIdGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DetFechaConsultaGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DetUsuarioGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DetFolioNumberGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DetFolioSerieGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DetUUIDGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DetPSECFDIGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ComprobantesGridControl = New DevExpress.XtraGrid.GridControl()
        Me.ComprobantesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.IdGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.HasRequestVoucherGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.HasCancellationVoucherGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UUIDGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SerieGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EmisorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EmisorRSGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReceptorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ReceptorRSGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TotalGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaSolicitudGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaEmisionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EmailEmisorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EmailReceptorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TipoComprobanteGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TipoGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MotivoCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UserNameGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MotivoSATGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MotivoCancelacionRepositoryItemLookUpEdit = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.FolioSustitucionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UsuarioRespondioGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RespuestaGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.XmlBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.PDFBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.DescargarAcuseBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.BarSubItem1 = New DevExpress.XtraBars.BarSubItem()
        Me.ExportarAcuseSolicitudBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ExportarAcuseCancelacionBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ExportarAcuseTodosBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.StatusBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.ExcelBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.GlosarioBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.FindBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.AcuseBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.FechaFinalDateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.FechaInicialDateTimePicker = New System.Windows.Forms.DateTimePicker()
        Me.SearchSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.MonthBarEditItem = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.TipoFechaComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.concetpToolTipController = New DevExpress.Utils.ToolTipController(Me.components)
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DetallesGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComprobantesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComprobantesGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MotivoCancelacionRepositoryItemLookUpEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.MonthBarEditItem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TipoFechaComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.AcuseBarButtonItem, Me.ExcelBarButtonItem, Me.FindBarButtonItem, Me.PDFBarButtonItem, Me.XmlBarButtonItem, Me.GlosarioBarButtonItem, Me.DescargarAcuseBarButtonItem, Me.ExportarAcuseTodosBarButtonItem, Me.StatusBarButtonItem, Me.ExportarAcuseSolicitudBarButtonItem, Me.ExportarAcuseCancelacionBarButtonItem, Me.BarSubItem1})
        Me.RibbonControl.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.RibbonControl.MaxItemId = 21
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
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
        Me.ClientPanel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.ClientPanel.Size = New System.Drawing.Size(790, 438)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(4, "1412975925_Revert.png")
        '
        'DetallesGridView
        '
        Me.DetallesGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.DetIdGridColumn, Me.DetFechaConsultaGridColumn, Me.DetUsuarioGridColumn, Me.DetFolioNumberGridColumn, Me.DetFolioSerieGridColumn, Me.DetUUIDGridColumn, Me.DetPSECFDIGridColumn})
        Me.DetallesGridView.GridControl = Me.ComprobantesGridControl
        Me.DetallesGridView.Name = "DetallesGridView"
        Me.DetallesGridView.OptionsBehavior.Editable = False
        Me.DetallesGridView.OptionsBehavior.ReadOnly = True
        Me.DetallesGridView.OptionsDetail.ShowDetailTabs = False
        Me.DetallesGridView.OptionsView.ShowGroupPanel = False
        Me.DetallesGridView.ViewCaption = "Detalles de consulta"
        '
        'DetIdGridColumn
        '
        Me.DetIdGridColumn.Caption = "Id"
        Me.DetIdGridColumn.FieldName = "Id"
        Me.DetIdGridColumn.Name = "DetIdGridColumn"
        '
        'DetFechaConsultaGridColumn
        '
        Me.DetFechaConsultaGridColumn.Caption = "Fecha de Consulta"
        Me.DetFechaConsultaGridColumn.DisplayFormat.FormatString = "G"
        Me.DetFechaConsultaGridColumn.FieldName = "FechaConsulta_"
        Me.DetFechaConsultaGridColumn.Name = "DetFechaConsultaGridColumn"
        Me.DetFechaConsultaGridColumn.Visible = True
        Me.DetFechaConsultaGridColumn.VisibleIndex = 0
        Me.DetFechaConsultaGridColumn.Width = 270
        '
        'DetUsuarioGridColumn
        '
        Me.DetUsuarioGridColumn.Caption = "Usuario que consultó"
        Me.DetUsuarioGridColumn.FieldName = "Usuario_"
        Me.DetUsuarioGridColumn.Name = "DetUsuarioGridColumn"
        Me.DetUsuarioGridColumn.Visible = True
        Me.DetUsuarioGridColumn.VisibleIndex = 1
        Me.DetUsuarioGridColumn.Width = 270
        '
        'DetFolioNumberGridColumn
        '
        Me.DetFolioNumberGridColumn.Caption = "Folio consumido"
        Me.DetFolioNumberGridColumn.FieldName = "FolioNumber_"
        Me.DetFolioNumberGridColumn.Name = "DetFolioNumberGridColumn"
        Me.DetFolioNumberGridColumn.Visible = True
        Me.DetFolioNumberGridColumn.VisibleIndex = 2
        Me.DetFolioNumberGridColumn.Width = 270
        '
        'DetFolioSerieGridColumn
        '
        Me.DetFolioSerieGridColumn.Caption = "Serie"
        Me.DetFolioSerieGridColumn.FieldName = "FolioSerie_"
        Me.DetFolioSerieGridColumn.Name = "DetFolioSerieGridColumn"
        Me.DetFolioSerieGridColumn.Visible = True
        Me.DetFolioSerieGridColumn.VisibleIndex = 3
        Me.DetFolioSerieGridColumn.Width = 187
        '
        'DetUUIDGridColumn
        '
        Me.DetUUIDGridColumn.Caption = "UUID"
        Me.DetUUIDGridColumn.FieldName = "UUID_"
        Me.DetUUIDGridColumn.Name = "DetUUIDGridColumn"
        Me.DetUUIDGridColumn.Visible = True
        Me.DetUUIDGridColumn.VisibleIndex = 4
        Me.DetUUIDGridColumn.Width = 395
        '
        'DetPSECFDIGridColumn
        '
        Me.DetPSECFDIGridColumn.Caption = "PSECFDI"
        Me.DetPSECFDIGridColumn.FieldName = "PSECFDI_"
        Me.DetPSECFDIGridColumn.Name = "DetPSECFDIGridColumn"
        Me.DetPSECFDIGridColumn.Visible = True
        Me.DetPSECFDIGridColumn.VisibleIndex = 5
        Me.DetPSECFDIGridColumn.Width = 230
        '
        'ComprobantesGridControl
        '
        GridLevelNode1.LevelTemplate = Me.DetallesGridView
        GridLevelNode1.RelationName = "Details"
        Me.ComprobantesGridControl.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {GridLevelNode1})
        Me.ComprobantesGridControl.Location = New System.Drawing.Point(2, 28)
        Me.ComprobantesGridControl.MainView = Me.ComprobantesGridView
        Me.ComprobantesGridControl.MenuManager = Me.RibbonControl
        Me.ComprobantesGridControl.Name = "ComprobantesGridControl"
        Me.ComprobantesGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.MotivoCancelacionRepositoryItemLookUpEdit, Me.RepositoryItemCheckEdit1})
        Me.ComprobantesGridControl.Size = New System.Drawing.Size(786, 408)
        Me.ComprobantesGridControl.TabIndex = 4
        Me.ComprobantesGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ComprobantesGridView, Me.DetallesGridView})
        '
        'ComprobantesGridView
        '
        Me.ComprobantesGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.IdGridColumn, Me.HasRequestVoucherGridColumn, Me.HasCancellationVoucherGridColumn, Me.UUIDGridColumn, Me.SerieGridColumn, Me.FolioGridColumn, Me.EmisorGridColumn, Me.EmisorRSGridColumn, Me.ReceptorGridColumn, Me.ReceptorRSGridColumn, Me.TotalGridColumn, Me.FechaSolicitudGridColumn, Me.FechaEmisionGridColumn, Me.FechaCancelacionGridColumn, Me.EmailEmisorGridColumn, Me.EmailReceptorGridColumn, Me.TipoComprobanteGridColumn, Me.TipoGridColumn, Me.EstatusCancelacionGridColumn, Me.MotivoCancelacionGridColumn, Me.UserNameGridColumn, Me.EstatusGridColumn, Me.MotivoSATGridColumn, Me.FolioSustitucionGridColumn, Me.UsuarioRespondioGridColumn, Me.RespuestaGridColumn})
        Me.ComprobantesGridView.GridControl = Me.ComprobantesGridControl
        Me.ComprobantesGridView.Name = "ComprobantesGridView"
        Me.ComprobantesGridView.OptionsBehavior.Editable = False
        Me.ComprobantesGridView.OptionsBehavior.ReadOnly = True
        Me.ComprobantesGridView.OptionsMenu.ShowFooterItem = True
        Me.ComprobantesGridView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.ComprobantesGridView.OptionsSelection.CheckBoxSelectorColumnWidth = 30
        Me.ComprobantesGridView.OptionsSelection.MultiSelect = True
        Me.ComprobantesGridView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.ComprobantesGridView.OptionsSelection.ShowCheckBoxSelectorInColumnHeader = DevExpress.Utils.DefaultBoolean.[True]
        Me.ComprobantesGridView.OptionsSelection.ShowCheckBoxSelectorInGroupRow = DevExpress.Utils.DefaultBoolean.[False]
        Me.ComprobantesGridView.OptionsView.ColumnAutoWidth = False
        Me.ComprobantesGridView.OptionsView.ShowFooter = True
        '
        'IdGridColumn
        '
        Me.IdGridColumn.Caption = "Id"
        Me.IdGridColumn.FieldName = "Id"
        Me.IdGridColumn.Name = "IdGridColumn"
        Me.IdGridColumn.OptionsColumn.AllowEdit = False
        Me.IdGridColumn.OptionsColumn.ReadOnly = True
        Me.IdGridColumn.Width = 49
        '
        'HasRequestVoucherGridColumn
        '
        Me.HasRequestVoucherGridColumn.Caption = "Acuse de Solicitud"
        Me.HasRequestVoucherGridColumn.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.HasRequestVoucherGridColumn.FieldName = "AcuseCancelacionSolicitud"
        Me.HasRequestVoucherGridColumn.Name = "HasRequestVoucherGridColumn"
        Me.HasRequestVoucherGridColumn.Visible = True
        Me.HasRequestVoucherGridColumn.VisibleIndex = 1
        Me.HasRequestVoucherGridColumn.Width = 85
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgCheckBox1
        Me.RepositoryItemCheckEdit1.ImageOptions.ImageChecked = CType(resources.GetObject("RepositoryItemCheckEdit1.ImageOptions.ImageChecked"), System.Drawing.Image)
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'HasCancellationVoucherGridColumn
        '
        Me.HasCancellationVoucherGridColumn.Caption = "Acuse de Cancelación"
        Me.HasCancellationVoucherGridColumn.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.HasCancellationVoucherGridColumn.FieldName = "AcuseCancelacionFinal"
        Me.HasCancellationVoucherGridColumn.Name = "HasCancellationVoucherGridColumn"
        Me.HasCancellationVoucherGridColumn.Visible = True
        Me.HasCancellationVoucherGridColumn.VisibleIndex = 2
        Me.HasCancellationVoucherGridColumn.Width = 87
        '
        'UUIDGridColumn
        '
        Me.UUIDGridColumn.Caption = "UUID"
        Me.UUIDGridColumn.FieldName = "UUID"
        Me.UUIDGridColumn.Name = "UUIDGridColumn"
        Me.UUIDGridColumn.OptionsColumn.AllowEdit = False
        Me.UUIDGridColumn.OptionsColumn.ReadOnly = True
        Me.UUIDGridColumn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", "Comprobantes: {0}")})
        Me.UUIDGridColumn.Visible = True
        Me.UUIDGridColumn.VisibleIndex = 3
        Me.UUIDGridColumn.Width = 163
        '
        'SerieGridColumn
        '
        Me.SerieGridColumn.Caption = "Serie"
        Me.SerieGridColumn.FieldName = "FolioSerie"
        Me.SerieGridColumn.Name = "SerieGridColumn"
        Me.SerieGridColumn.OptionsColumn.AllowEdit = False
        Me.SerieGridColumn.OptionsColumn.ReadOnly = True
        Me.SerieGridColumn.Visible = True
        Me.SerieGridColumn.VisibleIndex = 4
        Me.SerieGridColumn.Width = 56
        '
        'FolioGridColumn
        '
        Me.FolioGridColumn.Caption = "Folio"
        Me.FolioGridColumn.FieldName = "FolioNumber"
        Me.FolioGridColumn.Name = "FolioGridColumn"
        Me.FolioGridColumn.OptionsColumn.AllowEdit = False
        Me.FolioGridColumn.OptionsColumn.ReadOnly = True
        Me.FolioGridColumn.Visible = True
        Me.FolioGridColumn.VisibleIndex = 5
        Me.FolioGridColumn.Width = 61
        '
        'EmisorGridColumn
        '
        Me.EmisorGridColumn.Caption = "RFC Emisor"
        Me.EmisorGridColumn.FieldName = "RFCEmisor"
        Me.EmisorGridColumn.Name = "EmisorGridColumn"
        Me.EmisorGridColumn.OptionsColumn.AllowEdit = False
        Me.EmisorGridColumn.OptionsColumn.ReadOnly = True
        Me.EmisorGridColumn.Visible = True
        Me.EmisorGridColumn.VisibleIndex = 6
        Me.EmisorGridColumn.Width = 121
        '
        'EmisorRSGridColumn
        '
        Me.EmisorRSGridColumn.Caption = "Razón Social Emisor"
        Me.EmisorRSGridColumn.FieldName = "EmisorRazonSocial"
        Me.EmisorRSGridColumn.Name = "EmisorRSGridColumn"
        Me.EmisorRSGridColumn.OptionsColumn.AllowEdit = False
        Me.EmisorRSGridColumn.OptionsColumn.ReadOnly = True
        Me.EmisorRSGridColumn.Visible = True
        Me.EmisorRSGridColumn.VisibleIndex = 7
        Me.EmisorRSGridColumn.Width = 180
        '
        'ReceptorGridColumn
        '
        Me.ReceptorGridColumn.Caption = "RFC Receptor"
        Me.ReceptorGridColumn.FieldName = "RFCReceptor"
        Me.ReceptorGridColumn.Name = "ReceptorGridColumn"
        Me.ReceptorGridColumn.OptionsColumn.AllowEdit = False
        Me.ReceptorGridColumn.OptionsColumn.ReadOnly = True
        Me.ReceptorGridColumn.Visible = True
        Me.ReceptorGridColumn.VisibleIndex = 8
        Me.ReceptorGridColumn.Width = 117
        '
        'ReceptorRSGridColumn
        '
        Me.ReceptorRSGridColumn.Caption = "Razón Social Receptor"
        Me.ReceptorRSGridColumn.FieldName = "ReceptorRazonSocial"
        Me.ReceptorRSGridColumn.Name = "ReceptorRSGridColumn"
        Me.ReceptorRSGridColumn.OptionsColumn.AllowEdit = False
        Me.ReceptorRSGridColumn.OptionsColumn.ReadOnly = True
        Me.ReceptorRSGridColumn.Visible = True
        Me.ReceptorRSGridColumn.VisibleIndex = 9
        Me.ReceptorRSGridColumn.Width = 180
        '
        'TotalGridColumn
        '
        Me.TotalGridColumn.Caption = "Total"
        Me.TotalGridColumn.DisplayFormat.FormatString = "{0:c2}"
        Me.TotalGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TotalGridColumn.FieldName = "Total"
        Me.TotalGridColumn.Name = "TotalGridColumn"
        Me.TotalGridColumn.OptionsColumn.AllowEdit = False
        Me.TotalGridColumn.OptionsColumn.ReadOnly = True
        Me.TotalGridColumn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Sum, "Total", "{0:c2}")})
        Me.TotalGridColumn.Visible = True
        Me.TotalGridColumn.VisibleIndex = 10
        Me.TotalGridColumn.Width = 77
        '
        'FechaSolicitudGridColumn
        '
        Me.FechaSolicitudGridColumn.Caption = "Fecha de Solicitud"
        Me.FechaSolicitudGridColumn.DisplayFormat.FormatString = "G"
        Me.FechaSolicitudGridColumn.FieldName = "FechaSolicitudCancelacion"
        Me.FechaSolicitudGridColumn.Name = "FechaSolicitudGridColumn"
        Me.FechaSolicitudGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaSolicitudGridColumn.OptionsColumn.ReadOnly = True
        Me.FechaSolicitudGridColumn.Visible = True
        Me.FechaSolicitudGridColumn.VisibleIndex = 12
        Me.FechaSolicitudGridColumn.Width = 101
        '
        'FechaEmisionGridColumn
        '
        Me.FechaEmisionGridColumn.Caption = "Fecha de Emisión"
        Me.FechaEmisionGridColumn.DisplayFormat.FormatString = "G"
        Me.FechaEmisionGridColumn.FieldName = "FechaEmision"
        Me.FechaEmisionGridColumn.Name = "FechaEmisionGridColumn"
        Me.FechaEmisionGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaEmisionGridColumn.OptionsColumn.ReadOnly = True
        Me.FechaEmisionGridColumn.Visible = True
        Me.FechaEmisionGridColumn.VisibleIndex = 11
        Me.FechaEmisionGridColumn.Width = 96
        '
        'FechaCancelacionGridColumn
        '
        Me.FechaCancelacionGridColumn.Caption = "Fecha de Cancelación"
        Me.FechaCancelacionGridColumn.DisplayFormat.FormatString = "G"
        Me.FechaCancelacionGridColumn.FieldName = "FechaCancelacion"
        Me.FechaCancelacionGridColumn.Name = "FechaCancelacionGridColumn"
        Me.FechaCancelacionGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaCancelacionGridColumn.OptionsColumn.ReadOnly = True
        Me.FechaCancelacionGridColumn.Visible = True
        Me.FechaCancelacionGridColumn.VisibleIndex = 13
        Me.FechaCancelacionGridColumn.Width = 115
        '
        'EmailEmisorGridColumn
        '
        Me.EmailEmisorGridColumn.Caption = "Correo del Emisor"
        Me.EmailEmisorGridColumn.FieldName = "EmailEmisor"
        Me.EmailEmisorGridColumn.Name = "EmailEmisorGridColumn"
        Me.EmailEmisorGridColumn.OptionsColumn.AllowEdit = False
        Me.EmailEmisorGridColumn.OptionsColumn.ReadOnly = True
        '
        'EmailReceptorGridColumn
        '
        Me.EmailReceptorGridColumn.Caption = "Correo del Receptor"
        Me.EmailReceptorGridColumn.FieldName = "EmailReceptor"
        Me.EmailReceptorGridColumn.Name = "EmailReceptorGridColumn"
        Me.EmailReceptorGridColumn.OptionsColumn.AllowEdit = False
        Me.EmailReceptorGridColumn.OptionsColumn.ReadOnly = True
        '
        'TipoComprobanteGridColumn
        '
        Me.TipoComprobanteGridColumn.Caption = "Tipo de Comprobante"
        Me.TipoComprobanteGridColumn.FieldName = "TipoComprobante"
        Me.TipoComprobanteGridColumn.Name = "TipoComprobanteGridColumn"
        Me.TipoComprobanteGridColumn.OptionsColumn.AllowEdit = False
        Me.TipoComprobanteGridColumn.OptionsColumn.ReadOnly = True
        Me.TipoComprobanteGridColumn.Width = 120
        '
        'TipoGridColumn
        '
        Me.TipoGridColumn.Caption = "Tipo de Cancelación"
        Me.TipoGridColumn.FieldName = "Tipo"
        Me.TipoGridColumn.Name = "TipoGridColumn"
        Me.TipoGridColumn.OptionsColumn.AllowEdit = False
        Me.TipoGridColumn.OptionsColumn.ReadOnly = True
        '
        'EstatusCancelacionGridColumn
        '
        Me.EstatusCancelacionGridColumn.Caption = "Estatus de Cancelación"
        Me.EstatusCancelacionGridColumn.FieldName = "EstatusCancelacion"
        Me.EstatusCancelacionGridColumn.Name = "EstatusCancelacionGridColumn"
        Me.EstatusCancelacionGridColumn.OptionsColumn.AllowEdit = False
        Me.EstatusCancelacionGridColumn.OptionsColumn.ReadOnly = True
        Me.EstatusCancelacionGridColumn.Visible = True
        Me.EstatusCancelacionGridColumn.VisibleIndex = 14
        Me.EstatusCancelacionGridColumn.Width = 140
        '
        'MotivoCancelacionGridColumn
        '
        Me.MotivoCancelacionGridColumn.Caption = "Observaciones"
        Me.MotivoCancelacionGridColumn.FieldName = "MotivoCancelacion"
        Me.MotivoCancelacionGridColumn.Name = "MotivoCancelacionGridColumn"
        Me.MotivoCancelacionGridColumn.OptionsColumn.AllowEdit = False
        Me.MotivoCancelacionGridColumn.OptionsColumn.ReadOnly = True
        Me.MotivoCancelacionGridColumn.Visible = True
        Me.MotivoCancelacionGridColumn.VisibleIndex = 20
        Me.MotivoCancelacionGridColumn.Width = 276
        '
        'UserNameGridColumn
        '
        Me.UserNameGridColumn.Caption = "Usuario"
        Me.UserNameGridColumn.FieldName = "UsuarioEstatus"
        Me.UserNameGridColumn.Name = "UserNameGridColumn"
        Me.UserNameGridColumn.OptionsColumn.AllowEdit = False
        Me.UserNameGridColumn.OptionsColumn.ReadOnly = True
        '
        'EstatusGridColumn
        '
        Me.EstatusGridColumn.Caption = "Estatus"
        Me.EstatusGridColumn.FieldName = "Estatus"
        Me.EstatusGridColumn.Name = "EstatusGridColumn"
        Me.EstatusGridColumn.OptionsColumn.AllowEdit = False
        Me.EstatusGridColumn.OptionsColumn.ReadOnly = True
        Me.EstatusGridColumn.Visible = True
        Me.EstatusGridColumn.VisibleIndex = 15
        '
        'MotivoSATGridColumn
        '
        Me.MotivoSATGridColumn.Caption = "Motivo de Cancelación (SAT)"
        Me.MotivoSATGridColumn.ColumnEdit = Me.MotivoCancelacionRepositoryItemLookUpEdit
        Me.MotivoSATGridColumn.FieldName = "MotivoSAT"
        Me.MotivoSATGridColumn.Name = "MotivoSATGridColumn"
        Me.MotivoSATGridColumn.Visible = True
        Me.MotivoSATGridColumn.VisibleIndex = 16
        Me.MotivoSATGridColumn.Width = 155
        '
        'MotivoCancelacionRepositoryItemLookUpEdit
        '
        Me.MotivoCancelacionRepositoryItemLookUpEdit.AutoHeight = False
        Me.MotivoCancelacionRepositoryItemLookUpEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MotivoCancelacionRepositoryItemLookUpEdit.Name = "MotivoCancelacionRepositoryItemLookUpEdit"
        Me.MotivoCancelacionRepositoryItemLookUpEdit.NullText = " "
        Me.MotivoCancelacionRepositoryItemLookUpEdit.ReadOnly = True
        '
        'FolioSustitucionGridColumn
        '
        Me.FolioSustitucionGridColumn.Caption = "Folio Sustitución"
        Me.FolioSustitucionGridColumn.FieldName = "FolioSustitucion"
        Me.FolioSustitucionGridColumn.Name = "FolioSustitucionGridColumn"
        Me.FolioSustitucionGridColumn.Visible = True
        Me.FolioSustitucionGridColumn.VisibleIndex = 17
        Me.FolioSustitucionGridColumn.Width = 165
        '
        'UsuarioRespondioGridColumn
        '
        Me.UsuarioRespondioGridColumn.Caption = "Usuario que Respondió"
        Me.UsuarioRespondioGridColumn.FieldName = "UsuarioRespondio"
        Me.UsuarioRespondioGridColumn.Name = "UsuarioRespondioGridColumn"
        Me.UsuarioRespondioGridColumn.Visible = True
        Me.UsuarioRespondioGridColumn.VisibleIndex = 18
        Me.UsuarioRespondioGridColumn.Width = 122
        '
        'RespuestaGridColumn
        '
        Me.RespuestaGridColumn.Caption = "Respuesta"
        Me.RespuestaGridColumn.FieldName = "Respuesta"
        Me.RespuestaGridColumn.Name = "RespuestaGridColumn"
        Me.RespuestaGridColumn.Visible = True
        Me.RespuestaGridColumn.VisibleIndex = 19
        Me.RespuestaGridColumn.Width = 194
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "General"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.XmlBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.PDFBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.DescargarAcuseBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.BarSubItem1)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Visualizar"
        '
        'XmlBarButtonItem
        '
        Me.XmlBarButtonItem.Caption = "Ver XML"
        Me.XmlBarButtonItem.Id = 14
        Me.XmlBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._5
        Me.XmlBarButtonItem.Name = "XmlBarButtonItem"
        ToolTipTitleItem12.Text = "Ver XML"
        ToolTipItem12.Text = "Visualiza el archivo XML del comprobante seleccionado."
        SuperToolTip12.Items.Add(ToolTipTitleItem12)
        SuperToolTip12.Items.Add(ToolTipItem12)
        Me.XmlBarButtonItem.SuperTip = SuperToolTip12
        '
        'PDFBarButtonItem
        '
        Me.PDFBarButtonItem.Caption = "Ver PDF"
        Me.PDFBarButtonItem.Id = 13
        Me.PDFBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._6
        Me.PDFBarButtonItem.Name = "PDFBarButtonItem"
        ToolTipTitleItem7.Text = "Ver PDF"
        ToolTipItem7.Text = "Visualiza la representación impresa del comprobante seleccionado."
        SuperToolTip7.Items.Add(ToolTipTitleItem7)
        SuperToolTip7.Items.Add(ToolTipItem7)
        Me.PDFBarButtonItem.SuperTip = SuperToolTip7
        '
        'DescargarAcuseBarButtonItem
        '
        Me.DescargarAcuseBarButtonItem.Caption = "Descargar Acuse"
        Me.DescargarAcuseBarButtonItem.Id = 16
        Me.DescargarAcuseBarButtonItem.ImageOptions.Image = CType(resources.GetObject("DescargarAcuseBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.DescargarAcuseBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._6
        Me.DescargarAcuseBarButtonItem.Name = "DescargarAcuseBarButtonItem"
        ToolTipTitleItem3.Text = "Descargar acuse"
        ToolTipItem3.Text = "Descarga desde el SAT los acuses de solicitud y de cancelación de los comprobante" & "s seleccionados. Si se selecciona un comprobante con acuse, este proceso volver" & "á a hacer la descarga."
        SuperToolTip3.Items.Add(ToolTipTitleItem3)
        SuperToolTip3.Items.Add(ToolTipItem3)
        Me.DescargarAcuseBarButtonItem.SuperTip = SuperToolTip3
        '
        'BarSubItem1
        '
        Me.BarSubItem1.Caption = "Exportar Acuses"
        Me.BarSubItem1.Id = 20
        Me.BarSubItem1.ImageOptions.Image = CType(resources.GetObject("BarSubItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.BarSubItem1.ImageOptions.LargeImage = CType(resources.GetObject("BarSubItem1.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.BarSubItem1.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.ExportarAcuseSolicitudBarButtonItem), New DevExpress.XtraBars.LinkPersistInfo(Me.ExportarAcuseCancelacionBarButtonItem), New DevExpress.XtraBars.LinkPersistInfo(Me.ExportarAcuseTodosBarButtonItem)})
        Me.BarSubItem1.Name = "BarSubItem1"
        ToolTipTitleItem4.Text = "Exportar Acuses"
        ToolTipItem4.Text = resources.GetString("ToolTipItem6.Text")
        SuperToolTip4.Items.Add(ToolTipTitleItem4)
        SuperToolTip4.Items.Add(ToolTipItem4)
        Me.BarSubItem1.SuperTip = SuperToolTip4
        '
        'ExportarAcuseSolicitudBarButtonItem
        '
        Me.ExportarAcuseSolicitudBarButtonItem.Caption = "Exportar Acuses de Solicitud"
        Me.ExportarAcuseSolicitudBarButtonItem.Id = 18
        Me.ExportarAcuseSolicitudBarButtonItem.ImageOptions.Image = CType(resources.GetObject("ExportarAcuseSolicitudBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.ExportarAcuseSolicitudBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("ExportarAcuseSolicitudBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.ExportarAcuseSolicitudBarButtonItem.Name = "ExportarAcuseSolicitudBarButtonItem"
        '
        'ExportarAcuseCancelacionBarButtonItem
        '
        Me.ExportarAcuseCancelacionBarButtonItem.Caption = "Exportar Acuses de Cancelación"
        Me.ExportarAcuseCancelacionBarButtonItem.Id = 19
        Me.ExportarAcuseCancelacionBarButtonItem.ImageOptions.Image = CType(resources.GetObject("ExportarAcuseCancelacionBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.ExportarAcuseCancelacionBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("ExportarAcuseCancelacionBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.ExportarAcuseCancelacionBarButtonItem.Name = "ExportarAcuseCancelacionBarButtonItem"
        '
        'ExportarAcuseTodosBarButtonItem
        '
        Me.ExportarAcuseTodosBarButtonItem.Caption = "Exportar Todos los Acuses"
        Me.ExportarAcuseTodosBarButtonItem.Id = 17
        Me.ExportarAcuseTodosBarButtonItem.ImageOptions.Image = CType(resources.GetObject("ExportarAcuseTodosBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.ExportarAcuseTodosBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("ExportarAcuseTodosBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.ExportarAcuseTodosBarButtonItem.Name = "ExportarAcuseTodosBarButtonItem"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.StatusBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.ExcelBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.GlosarioBarButtonItem)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Herramientas"
        '
        'StatusBarButtonItem
        '
        Me.StatusBarButtonItem.Caption = "Verificar Estatus"
        Me.StatusBarButtonItem.Id = 17
        Me.StatusBarButtonItem.ImageOptions.Image = CType(resources.GetObject("StatusBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.StatusBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("StatusBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.StatusBarButtonItem.Name = "StatusBarButtonItem"
        ToolTipTitleItem9.Text = "Verificar Estatus"
        ToolTipItem9.LeftIndent = 6
        ToolTipItem9.Text = "Verifica ante el SAT el estatus del comprobante."
        SuperToolTip9.Items.Add(ToolTipTitleItem9)
        SuperToolTip9.Items.Add(ToolTipItem9)
        Me.StatusBarButtonItem.SuperTip = SuperToolTip9
        '
        'ExcelBarButtonItem
        '
        Me.ExcelBarButtonItem.Caption = "Exportar a Excel"
        Me.ExcelBarButtonItem.Id = 10
        Me.ExcelBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._2
        Me.ExcelBarButtonItem.Name = "ExcelBarButtonItem"
        ToolTipTitleItem5.Text = "Exportar a Excel"
        ToolTipItem5.Text = "Exporta los datos de la tabla a un archivo de Excel y a continuación lo abre."
        SuperToolTip5.Items.Add(ToolTipTitleItem5)
        SuperToolTip5.Items.Add(ToolTipItem5)
        Me.ExcelBarButtonItem.SuperTip = SuperToolTip5
        '
        'GlosarioBarButtonItem
        '
        Me.GlosarioBarButtonItem.Caption = "Ver Glosario"
        Me.GlosarioBarButtonItem.Id = 15
        Me.GlosarioBarButtonItem.ImageOptions.Image = CType(resources.GetObject("GlosarioBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.GlosarioBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("GlosarioBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.GlosarioBarButtonItem.Name = "GlosarioBarButtonItem"
        '
        'FindBarButtonItem
        '
        Me.FindBarButtonItem.Caption = "Buscar"
        Me.FindBarButtonItem.Id = 11
        Me.FindBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._4
        Me.FindBarButtonItem.Name = "FindBarButtonItem"
        '
        'AcuseBarButtonItem
        '
        Me.AcuseBarButtonItem.Id = 12
        Me.AcuseBarButtonItem.Name = "AcuseBarButtonItem"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.FechaFinalDateTimePicker)
        Me.LayoutControl1.Controls.Add(Me.FechaInicialDateTimePicker)
        Me.LayoutControl1.Controls.Add(Me.SearchSimpleButton)
        Me.LayoutControl1.Controls.Add(Me.MonthBarEditItem)
        Me.LayoutControl1.Controls.Add(Me.ComprobantesGridControl)
        Me.LayoutControl1.Controls.Add(Me.TipoFechaComboBoxEdit)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.HiddenItems.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem3})
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(484, 336, 650, 400)
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(790, 438)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'FechaFinalDateTimePicker
        '
        Me.FechaFinalDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.FechaFinalDateTimePicker.Location = New System.Drawing.Point(234, 2)
        Me.FechaFinalDateTimePicker.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FechaFinalDateTimePicker.Name = "FechaFinalDateTimePicker"
        Me.FechaFinalDateTimePicker.Size = New System.Drawing.Size(104, 21)
        Me.FechaFinalDateTimePicker.TabIndex = 19
        Me.FechaFinalDateTimePicker.Value = New Date(2000, 1, 1, 0, 0, 0, 0)
        '
        'FechaInicialDateTimePicker
        '
        Me.FechaInicialDateTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.FechaInicialDateTimePicker.Location = New System.Drawing.Point(64, 2)
        Me.FechaInicialDateTimePicker.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.FechaInicialDateTimePicker.Name = "FechaInicialDateTimePicker"
        Me.FechaInicialDateTimePicker.Size = New System.Drawing.Size(104, 21)
        Me.FechaInicialDateTimePicker.TabIndex = 18
        Me.FechaInicialDateTimePicker.Value = New Date(2000, 1, 1, 0, 0, 0, 0)
        '
        'SearchSimpleButton
        '
        Me.SearchSimpleButton.ImageOptions.Image = CType(resources.GetObject("SearchSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.SearchSimpleButton.Location = New System.Drawing.Point(593, 2)
        Me.SearchSimpleButton.Name = "SearchSimpleButton"
        Me.SearchSimpleButton.Size = New System.Drawing.Size(80, 22)
        Me.SearchSimpleButton.StyleController = Me.LayoutControl1
        Me.SearchSimpleButton.TabIndex = 17
        Me.SearchSimpleButton.Text = "Buscar"
        '
        'MonthBarEditItem
        '
        Me.MonthBarEditItem.Enabled = False
        Me.MonthBarEditItem.Location = New System.Drawing.Point(193, 12)
        Me.MonthBarEditItem.Name = "MonthBarEditItem"
        Me.MonthBarEditItem.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.MonthBarEditItem.Properties.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.MonthBarEditItem.Size = New System.Drawing.Size(146, 20)
        Me.MonthBarEditItem.StyleController = Me.LayoutControl1
        Me.MonthBarEditItem.TabIndex = 16
        '
        'TipoFechaComboBoxEdit
        '
        Me.TipoFechaComboBoxEdit.Location = New System.Drawing.Point(404, 2)
        Me.TipoFechaComboBoxEdit.MaximumSize = New System.Drawing.Size(185, 20)
        Me.TipoFechaComboBoxEdit.Name = "TipoFechaComboBoxEdit"
        Me.TipoFechaComboBoxEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TipoFechaComboBoxEdit.Size = New System.Drawing.Size(185, 20)
        Me.TipoFechaComboBoxEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem2.Text = "Filtrar Por"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Fecha por la que se filtrara los comprobantes"
        ToolTipTitleItem19.LeftIndent = 6
        ToolTipTitleItem19.Text = "Sistemas Ejemplo"
        SuperToolTip2.Items.Add(ToolTipTitleItem2)
        SuperToolTip2.Items.Add(ToolTipItem2)
        SuperToolTip2.Items.Add(ToolTipSeparatorItem2)
        SuperToolTip2.Items.Add(ToolTipTitleItem19)
        Me.TipoFechaComboBoxEdit.SuperTip = SuperToolTip2
        Me.TipoFechaComboBoxEdit.TabIndex = 4
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.MonthBarEditItem
        Me.LayoutControlItem3.Location = New System.Drawing.Point(155, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(176, 26)
        Me.LayoutControlItem3.Text = "Mes:"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(23, 13)
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.EmptySpaceItem1, Me.LayoutControlItem4, Me.LayoutControlItem5, Me.LayoutControlItem6})
        Me.LayoutControlGroup1.Name = "Root"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(790, 438)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.ComprobantesGridControl
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(790, 412)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.ContentVertAlignment = DevExpress.Utils.VertAlignment.Bottom
        Me.LayoutControlItem2.Control = Me.SearchSimpleButton
        Me.LayoutControlItem2.Location = New System.Drawing.Point(591, 0)
        Me.LayoutControlItem2.MaxSize = New System.Drawing.Size(84, 26)
        Me.LayoutControlItem2.MinSize = New System.Drawing.Size(84, 26)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(84, 26)
        Me.LayoutControlItem2.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem2.TextLocation = DevExpress.Utils.Locations.Right
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(675, 0)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(115, 26)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem4.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem4.Control = Me.FechaInicialDateTimePicker
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem4.MaxSize = New System.Drawing.Size(170, 24)
        Me.LayoutControlItem4.MinSize = New System.Drawing.Size(170, 24)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(170, 26)
        Me.LayoutControlItem4.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem4.Text = "Fecha Inicial"
        Me.LayoutControlItem4.TextLocation = DevExpress.Utils.Locations.Left
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(59, 13)
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem5.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem5.Control = Me.FechaFinalDateTimePicker
        Me.LayoutControlItem5.Location = New System.Drawing.Point(170, 0)
        Me.LayoutControlItem5.MaxSize = New System.Drawing.Size(170, 24)
        Me.LayoutControlItem5.MinSize = New System.Drawing.Size(170, 24)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(170, 26)
        Me.LayoutControlItem5.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem5.Text = "Fecha Final"
        Me.LayoutControlItem5.TextLocation = DevExpress.Utils.Locations.Left
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(59, 13)
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.TipoFechaComboBoxEdit
        Me.LayoutControlItem6.ControlAlignment = System.Drawing.ContentAlignment.TopLeft
        Me.LayoutControlItem6.CustomizationFormText = "PSECFDI:"
        Me.LayoutControlItem6.Location = New System.Drawing.Point(340, 0)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(251, 26)
        Me.LayoutControlItem6.Text = "  Filtrar Por:"
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(59, 13)
        '
        'CancellationForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(790, 599)
        Me.DescripcionFormulario = "Permite ver un reporte de los comprobantes cancelados en base al mes seleccionad" & "o [Fecha Emision]"
        Me.FechaCreacionFormulario = New Date(2019, 5, 15, 9, 22, 47, 0)
        Me.IconOptions.Icon = CType(resources.GetObject("xCNR100010.IconOptions.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "xCNR100010"
        Me.ProgramadorAutor = "Juan Pérez Gómez"
        Me.Text = "Histórico de cancelaciones"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DetallesGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComprobantesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComprobantesGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MotivoCancelacionRepositoryItemLookUpEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.MonthBarEditItem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TipoFechaComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
