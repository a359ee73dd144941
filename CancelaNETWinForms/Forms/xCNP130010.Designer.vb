Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xCNP130010
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridLevelNode1 As DevExpress.XtraGrid.GridLevelNode = New DevExpress.XtraGrid.GridLevelNode()
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xCNP130010))
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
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
        Me.RFCReceptorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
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
        Me.RepositoryItemCheckEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.EmailEmisorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.IsCancelledRepositoryItemCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.RepositoryItemCheckEdit2 = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.EnProduccionRepositoryItemCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.DataGridControl = New DevExpress.XtraGrid.GridControl()
        Me.DataGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.GridColumn1 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaTimbradoGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SerieGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RFCEmisor_GridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn2 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn3 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.GridColumn4 = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CanceladoRepositoryItemCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SplitterItem1 = New DevExpress.XtraLayout.SplitterItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.CargarExcelBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.AceptarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RechazarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FoliosConsumidosGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FacturasGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FacturasGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.IsCancelledRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EnProduccionRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.DataGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CanceladoRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitterItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.AceptarBarButtonItem, Me.RechazarBarButtonItem, Me.CargarExcelBarButtonItem})
        Me.RibbonControl.MaxItemId = 13
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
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
        Me.GeneralSmallImageCollection.Images.SetKeyName(0, "exit_24_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(1, "user_32.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(2, "win_32_hot.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(3, "Help.png")
        Me.GeneralSmallImageCollection.Images.SetKeyName(4, "1412975925_Revert.png")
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
        Me.FacturasGridControl.Location = New System.Drawing.Point(401, 12)
        Me.FacturasGridControl.MainView = Me.FacturasGridView
        Me.FacturasGridControl.MenuManager = Me.RibbonControl
        Me.FacturasGridControl.Name = "FacturasGridControl"
        Me.FacturasGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.IsCancelledRepositoryItemCheckEdit, Me.RepositoryItemCheckEdit2, Me.RepositoryItemCheckEdit1})
        Me.FacturasGridControl.Size = New System.Drawing.Size(377, 414)
        Me.FacturasGridControl.TabIndex = 7
        Me.FacturasGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FacturasGridView, Me.FoliosConsumidosGridView})
        '
        'FacturasGridView
        '
        Me.FacturasGridView.Appearance.Preview.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Italic)
        Me.FacturasGridView.Appearance.Preview.ForeColor = System.Drawing.Color.Black
        Me.FacturasGridView.Appearance.Preview.Options.UseFont = True
        Me.FacturasGridView.Appearance.Preview.Options.UseForeColor = True
        Me.FacturasGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.TipoCancelacionGridColumn, Me.FechaEmisionGridColumn, Me.FolioSerieGridColumn, Me.FolioNumberGridColumn, Me.TipoComprobanteGridColumn, Me.RFCEmisorGridColumn, Me.RFCReceptorGridColumn, Me.UUIDGridColumn, Me.TotalGridColumn, Me.FechaSolicitudGridColumn, Me.FechaCancelacionGridColumn, Me.EstatusCancelacionGridColumn, Me.EstatusGridColumn, Me.OperacionIdGridColumn, Me.OperacionBookIdGridColumn, Me.ComprobanteIdGridColumn, Me.ComprobanteBookIdGridColumn, Me.MensajeGridColumn, Me.EnProduccionGridColumn, Me.EmailEmisorGridColumn})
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
        Me.FacturasGridView.ViewCaption = "Comprobantes a responder"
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
        'RFCReceptorGridColumn
        '
        Me.RFCReceptorGridColumn.Caption = "RFC Receptor"
        Me.RFCReceptorGridColumn.FieldName = "RFCReceptor"
        Me.RFCReceptorGridColumn.Name = "RFCReceptorGridColumn"
        Me.RFCReceptorGridColumn.Visible = True
        Me.RFCReceptorGridColumn.VisibleIndex = 9
        Me.RFCReceptorGridColumn.Width = 94
        '
        'UUIDGridColumn
        '
        Me.UUIDGridColumn.Caption = "UUID"
        Me.UUIDGridColumn.FieldName = "UUID"
        Me.UUIDGridColumn.Name = "UUIDGridColumn"
        Me.UUIDGridColumn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", "{0}")})
        Me.UUIDGridColumn.Visible = True
        Me.UUIDGridColumn.VisibleIndex = 10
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
        Me.TotalGridColumn.VisibleIndex = 11
        Me.TotalGridColumn.Width = 94
        '
        'FechaSolicitudGridColumn
        '
        Me.FechaSolicitudGridColumn.Caption = "Fecha Solicitud Can."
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
        Me.EnProduccionGridColumn.ColumnEdit = Me.RepositoryItemCheckEdit1
        Me.EnProduccionGridColumn.FieldName = "CFDIEnProduccion"
        Me.EnProduccionGridColumn.Name = "EnProduccionGridColumn"
        '
        'RepositoryItemCheckEdit1
        '
        Me.RepositoryItemCheckEdit1.AutoHeight = False
        Me.RepositoryItemCheckEdit1.DisplayValueChecked = "En Producción"
        Me.RepositoryItemCheckEdit1.DisplayValueGrayed = "Sin Definir"
        Me.RepositoryItemCheckEdit1.DisplayValueUnchecked = "Modo Pruebas"
        Me.RepositoryItemCheckEdit1.Name = "RepositoryItemCheckEdit1"
        '
        'EmailEmisorGridColumn
        '
        Me.EmailEmisorGridColumn.Caption = "EmailEmisor"
        Me.EmailEmisorGridColumn.FieldName = "EmailEmisor"
        Me.EmailEmisorGridColumn.Name = "EmailEmisorGridColumn"
        '
        'IsCancelledRepositoryItemCheckEdit
        '
        Me.IsCancelledRepositoryItemCheckEdit.CheckStyle = CType(16, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.IsCancelledRepositoryItemCheckEdit.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.IsCancelledRepositoryItemCheckEdit.Name = "IsCancelledRepositoryItemCheckEdit"
        Me.IsCancelledRepositoryItemCheckEdit.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Inactive
        '
        'RepositoryItemCheckEdit2
        '
        Me.RepositoryItemCheckEdit2.AutoHeight = False
        Me.RepositoryItemCheckEdit2.CheckStyle = CType(16, DevExpress.XtraEditors.Controls.CheckStyles)
        Me.RepositoryItemCheckEdit2.LookAndFeel.Style = DevExpress.LookAndFeel.LookAndFeelStyle.Flat
        Me.RepositoryItemCheckEdit2.Name = "RepositoryItemCheckEdit2"
        Me.RepositoryItemCheckEdit2.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Inactive
        '
        'EnProduccionRepositoryItemCheckEdit
        '
        Me.EnProduccionRepositoryItemCheckEdit.AutoHeight = False
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueChecked = "En Producción"
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueGrayed = "Sin Definir"
        Me.EnProduccionRepositoryItemCheckEdit.DisplayValueUnchecked = "Modo Pruebas"
        Me.EnProduccionRepositoryItemCheckEdit.Name = "EnProduccionRepositoryItemCheckEdit"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.DataGridControl)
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
        'DataGridControl
        '
        Me.DataGridControl.Location = New System.Drawing.Point(12, 12)
        Me.DataGridControl.MainView = Me.DataGridView
        Me.DataGridControl.MenuManager = Me.RibbonControl
        Me.DataGridControl.Name = "DataGridControl"
        Me.DataGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.CanceladoRepositoryItemCheckEdit})
        Me.DataGridControl.Size = New System.Drawing.Size(380, 414)
        Me.DataGridControl.TabIndex = 5
        Me.DataGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DataGridView})
        '
        'DataGridView
        '
        Me.DataGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.GridColumn1, Me.FechaTimbradoGridColumn, Me.SerieGridColumn, Me.FolioGridColumn, Me.RFCEmisor_GridColumn, Me.GridColumn2, Me.GridColumn3, Me.GridColumn4})
        Me.DataGridView.GridControl = Me.DataGridControl
        Me.DataGridView.GroupSummary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", Nothing, "(Recuento={0})"), New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", Me.GridColumn3, "{0}")})
        Me.DataGridView.Name = "DataGridView"
        Me.DataGridView.OptionsBehavior.Editable = False
        Me.DataGridView.OptionsBehavior.ReadOnly = True
        Me.DataGridView.OptionsSelection.CheckBoxSelectorColumnWidth = 30
        Me.DataGridView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.DataGridView.OptionsSelection.ShowCheckBoxSelectorInGroupRow = DevExpress.Utils.DefaultBoolean.[False]
        Me.DataGridView.OptionsView.ShowFooter = True
        Me.DataGridView.OptionsView.ShowPreview = True
        Me.DataGridView.OptionsView.ShowViewCaption = True
        Me.DataGridView.PreviewFieldName = "Observaciones"
        Me.DataGridView.ViewCaption = "Comprobantes a responder"
        '
        'GridColumn1
        '
        Me.GridColumn1.Caption = "FechaEmision"
        Me.GridColumn1.FieldName = "FechaEmision"
        Me.GridColumn1.Name = "GridColumn1"
        Me.GridColumn1.Visible = True
        Me.GridColumn1.VisibleIndex = 2
        '
        'FechaTimbradoGridColumn
        '
        Me.FechaTimbradoGridColumn.Caption = "FechaTimbrado"
        Me.FechaTimbradoGridColumn.FieldName = "FechaTimbrado"
        Me.FechaTimbradoGridColumn.Name = "FechaTimbradoGridColumn"
        Me.FechaTimbradoGridColumn.Visible = True
        Me.FechaTimbradoGridColumn.VisibleIndex = 3
        '
        'SerieGridColumn
        '
        Me.SerieGridColumn.Caption = "Serie"
        Me.SerieGridColumn.FieldName = "Serie"
        Me.SerieGridColumn.Name = "SerieGridColumn"
        Me.SerieGridColumn.Visible = True
        Me.SerieGridColumn.VisibleIndex = 4
        '
        'FolioGridColumn
        '
        Me.FolioGridColumn.Caption = "Folio"
        Me.FolioGridColumn.FieldName = "Folio"
        Me.FolioGridColumn.Name = "FolioGridColumn"
        Me.FolioGridColumn.Visible = True
        Me.FolioGridColumn.VisibleIndex = 5
        '
        'RFCEmisor_GridColumn
        '
        Me.RFCEmisor_GridColumn.Caption = "RFCEmisor"
        Me.RFCEmisor_GridColumn.FieldName = "RFCEmisor"
        Me.RFCEmisor_GridColumn.Name = "RFCEmisor_GridColumn"
        Me.RFCEmisor_GridColumn.Visible = True
        Me.RFCEmisor_GridColumn.VisibleIndex = 0
        '
        'GridColumn2
        '
        Me.GridColumn2.Caption = "RFCReceptor"
        Me.GridColumn2.FieldName = "RFCReceptor"
        Me.GridColumn2.Name = "GridColumn2"
        Me.GridColumn2.Visible = True
        Me.GridColumn2.VisibleIndex = 1
        '
        'GridColumn3
        '
        Me.GridColumn3.Caption = "UUID"
        Me.GridColumn3.FieldName = "UUID"
        Me.GridColumn3.Name = "GridColumn3"
        Me.GridColumn3.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", "{0}")})
        Me.GridColumn3.Visible = True
        Me.GridColumn3.VisibleIndex = 6
        '
        'GridColumn4
        '
        Me.GridColumn4.Caption = "Total"
        Me.GridColumn4.FieldName = "Total"
        Me.GridColumn4.Name = "GridColumn4"
        Me.GridColumn4.Visible = True
        Me.GridColumn4.VisibleIndex = 7
        '
        'CanceladoRepositoryItemCheckEdit
        '
        Me.CanceladoRepositoryItemCheckEdit.AutoHeight = False
        Me.CanceladoRepositoryItemCheckEdit.DisplayValueChecked = "Si"
        Me.CanceladoRepositoryItemCheckEdit.DisplayValueGrayed = "Sin definir"
        Me.CanceladoRepositoryItemCheckEdit.DisplayValueUnchecked = "No"
        Me.CanceladoRepositoryItemCheckEdit.Name = "CanceladoRepositoryItemCheckEdit"
        Me.CanceladoRepositoryItemCheckEdit.Tag = ""
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.SplitterItem1})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(790, 438)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.DataGridControl
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(384, 418)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.FacturasGridControl
        Me.LayoutControlItem2.Location = New System.Drawing.Point(389, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(381, 418)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'SplitterItem1
        '
        Me.SplitterItem1.AllowHotTrack = True
        Me.SplitterItem1.Location = New System.Drawing.Point(384, 0)
        Me.SplitterItem1.Name = "SplitterItem1"
        Me.SplitterItem1.Size = New System.Drawing.Size(5, 418)
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.CargarExcelBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "General"
        '
        'CargarExcelBarButtonItem
        '
        Me.CargarExcelBarButtonItem.Caption = "Cargar Excel"
        Me.CargarExcelBarButtonItem.Id = 12
        Me.CargarExcelBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._2
        Me.CargarExcelBarButtonItem.Name = "CargarExcelBarButtonItem"
        ToolTipTitleItem1.Text = "Cargar Excel"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Carga un archivo con los comprobantes que se quieren responder, este archivo sirv" & _
            "e para validar la respuesta de cancelación"
        ToolTipTitleItem2.LeftIndent = 6
        ToolTipTitleItem2.Text = "RalleNia"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem2)
        Me.CargarExcelBarButtonItem.SuperTip = SuperToolTip1
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.AceptarBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.RechazarBarButtonItem)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Responder Cancelación"
        '
        'AceptarBarButtonItem
        '
        Me.AceptarBarButtonItem.Caption = "Aceptar Cancelación"
        Me.AceptarBarButtonItem.Id = 10
        Me.AceptarBarButtonItem.ImageOptions.Image = CType(resources.GetObject("AceptarBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.AceptarBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("AceptarBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.AceptarBarButtonItem.Name = "AceptarBarButtonItem"
        ToolTipTitleItem3.Text = "Aceptar Cancelación"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Acepta la cancelación de los comprobantes seleccionados, es decir que estos compr" & _
            "obantes cambiarán su estatus a ""Cancelado"" en el SAT."
        ToolTipTitleItem4.LeftIndent = 6
        ToolTipTitleItem4.Text = "RalleNia"
        SuperToolTip2.Items.Add(ToolTipTitleItem3)
        SuperToolTip2.Items.Add(ToolTipItem2)
        SuperToolTip2.Items.Add(ToolTipTitleItem4)
        Me.AceptarBarButtonItem.SuperTip = SuperToolTip2
        '
        'RechazarBarButtonItem
        '
        Me.RechazarBarButtonItem.Caption = "Rechazar Cancelación"
        Me.RechazarBarButtonItem.Id = 11
        Me.RechazarBarButtonItem.ImageOptions.Image = CType(resources.GetObject("RechazarBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.RechazarBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("RechazarBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.RechazarBarButtonItem.Name = "RechazarBarButtonItem"
        ToolTipTitleItem5.Text = "Rechazar Cancelación"
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Rechaza la cancelación de los comprobantes seleccionados, estos comprobantes segu" & _
            "iran con el estatus ""Vigente"" en el SAT."
        ToolTipTitleItem6.LeftIndent = 6
        ToolTipTitleItem6.Text = "RalleNia"
        SuperToolTip3.Items.Add(ToolTipTitleItem5)
        SuperToolTip3.Items.Add(ToolTipItem3)
        SuperToolTip3.Items.Add(ToolTipTitleItem6)
        Me.RechazarBarButtonItem.SuperTip = SuperToolTip3
        '
        'xCNP130010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(790, 599)
        Me.DescripcionFormulario = "Formulario para responder las cancelaciones pendientes validando la respuesta med" & _
            "iante un archivo de Excel"
        Me.FechaCreacionFormulario = New Date(2019, 6, 24, 18, 48, 33, 0)
        Me.KeyPreview = True
        Me.Name = "xCNP130010"
        Me.ProgramadorAutor = "Ing. Luis Ramírez Soto"
        Me.Text = "CANCELACIONES PENDIENTES"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FoliosConsumidosGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FacturasGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FacturasGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.IsCancelledRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemCheckEdit2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EnProduccionRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.DataGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CanceladoRepositoryItemCheckEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SplitterItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents AceptarBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents RechazarBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CargarExcelBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents EnProduccionRepositoryItemCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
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
    Friend WithEvents RFCReceptorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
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
    Friend WithEvents RepositoryItemCheckEdit1 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents EmailEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents IsCancelledRepositoryItemCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents RepositoryItemCheckEdit2 As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents DataGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents DataGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents GridColumn1 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaTimbradoGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SerieGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn2 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn3 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GridColumn4 As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CanceladoRepositoryItemCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents RFCEmisor_GridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SplitterItem1 As DevExpress.XtraLayout.SplitterItem
End Class
End Namespace
