<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CancelacionComprobantesForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CancelacionComprobantesForm))
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Me.DataGridControl = New DevExpress.XtraGrid.GridControl()
        Me.DataGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.FechaEmisionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaTimbradoGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.SerieGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RFCEmisorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RFCReceptorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UUIDGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TotalGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MotivoSATGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioSustitucionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CanceladoGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CanceladoRepositoryItemCheckEdit = New DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit()
        Me.ObservacionesGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EsCancelableGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.CancelarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.CargarExcelBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.CargarPendientesBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LargeImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.ProgressBarControl1 = New DevExpress.XtraEditors.ProgressBarControl()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.RibbonControl, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridControl, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DataGridView, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CanceladoRepositoryItemCheckEdit, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImageCollection, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.ProgressBarControl1.Properties, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.CargarExcelBarButtonItem, Me.CancelarBarButtonItem, Me.CargarPendientesBarButtonItem})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.MaxItemId = 13
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(778, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(778, 419)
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
        'DataGridControl
        '
        Me.DataGridControl.Location = New System.Drawing.Point(7, 7)
        Me.DataGridControl.MainView = Me.DataGridView
        Me.DataGridControl.MenuManager = Me.RibbonControl
        Me.DataGridControl.Name = "DataGridControl"
        Me.DataGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.CanceladoRepositoryItemCheckEdit})
        Me.DataGridControl.Size = New System.Drawing.Size(764, 385)
        Me.DataGridControl.TabIndex = 0
        Me.DataGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.DataGridView})
        '
        'DataGridView
        '
        Me.DataGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.FechaEmisionGridColumn, Me.FechaTimbradoGridColumn, Me.SerieGridColumn, Me.FolioGridColumn, Me.RFCEmisorGridColumn, Me.RFCReceptorGridColumn, Me.UUIDGridColumn, Me.TotalGridColumn, Me.MotivoSATGridColumn, Me.FolioSustitucionGridColumn, Me.CanceladoGridColumn, Me.ObservacionesGridColumn, Me.EstatusGridColumn, Me.EsCancelableGridColumn, Me.EstatusCancelacionGridColumn})
        Me.DataGridView.GridControl = Me.DataGridControl
        Me.DataGridView.GroupSummary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", Nothing, "(Recuento={0})"), New DevExpress.XtraGrid.GridGroupSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", Me.UUIDGridColumn, "{0}")})
        Me.DataGridView.Name = "DataGridView"
        Me.DataGridView.OptionsBehavior.Editable = False
        Me.DataGridView.OptionsBehavior.ReadOnly = True
        Me.DataGridView.OptionsSelection.CheckBoxSelectorColumnWidth = 30
        Me.DataGridView.OptionsSelection.MultiSelect = True
        Me.DataGridView.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.DataGridView.OptionsSelection.ShowCheckBoxSelectorInGroupRow = DevExpress.Utils.DefaultBoolean.[True]
        Me.DataGridView.OptionsView.ShowFooter = True
        Me.DataGridView.OptionsView.ShowGroupPanel = False
        Me.DataGridView.OptionsView.ShowPreview = True
        Me.DataGridView.OptionsView.ShowViewCaption = True
        Me.DataGridView.PreviewFieldName = "Observaciones"
        Me.DataGridView.ViewCaption = "Comprobantes a cancelar"
        '
        'FechaEmisionGridColumn
        '
        Me.FechaEmisionGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FechaEmisionGridColumn.AppearanceHeader.Options.UseFont = True
        Me.FechaEmisionGridColumn.Caption = "FechaEmision"
        Me.FechaEmisionGridColumn.FieldName = "FechaEmision"
        Me.FechaEmisionGridColumn.Name = "FechaEmisionGridColumn"
        Me.FechaEmisionGridColumn.Visible = True
        Me.FechaEmisionGridColumn.VisibleIndex = 1
        '
        'FechaTimbradoGridColumn
        '
        Me.FechaTimbradoGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FechaTimbradoGridColumn.AppearanceHeader.Options.UseFont = True
        Me.FechaTimbradoGridColumn.Caption = "FechaTimbrado"
        Me.FechaTimbradoGridColumn.FieldName = "FechaTimbrado"
        Me.FechaTimbradoGridColumn.Name = "FechaTimbradoGridColumn"
        Me.FechaTimbradoGridColumn.Visible = True
        Me.FechaTimbradoGridColumn.VisibleIndex = 2
        '
        'SerieGridColumn
        '
        Me.SerieGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.SerieGridColumn.AppearanceHeader.Options.UseFont = True
        Me.SerieGridColumn.Caption = "Serie"
        Me.SerieGridColumn.FieldName = "Serie"
        Me.SerieGridColumn.Name = "SerieGridColumn"
        Me.SerieGridColumn.Visible = True
        Me.SerieGridColumn.VisibleIndex = 3
        '
        'FolioGridColumn
        '
        Me.FolioGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FolioGridColumn.AppearanceHeader.Options.UseFont = True
        Me.FolioGridColumn.Caption = "Folio"
        Me.FolioGridColumn.FieldName = "Folio"
        Me.FolioGridColumn.Name = "FolioGridColumn"
        Me.FolioGridColumn.Visible = True
        Me.FolioGridColumn.VisibleIndex = 4
        '
        'RFCEmisorGridColumn
        '
        Me.RFCEmisorGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.RFCEmisorGridColumn.AppearanceHeader.Options.UseFont = True
        Me.RFCEmisorGridColumn.Caption = "RFCEmisor"
        Me.RFCEmisorGridColumn.FieldName = "RFCEmisor"
        Me.RFCEmisorGridColumn.Name = "RFCEmisorGridColumn"
        Me.RFCEmisorGridColumn.Visible = True
        Me.RFCEmisorGridColumn.VisibleIndex = 5
        '
        'RFCReceptorGridColumn
        '
        Me.RFCReceptorGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.RFCReceptorGridColumn.AppearanceHeader.Options.UseFont = True
        Me.RFCReceptorGridColumn.Caption = "RFCReceptor"
        Me.RFCReceptorGridColumn.FieldName = "RFCReceptor"
        Me.RFCReceptorGridColumn.Name = "RFCReceptorGridColumn"
        Me.RFCReceptorGridColumn.Visible = True
        Me.RFCReceptorGridColumn.VisibleIndex = 6
        '
        'UUIDGridColumn
        '
        Me.UUIDGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.UUIDGridColumn.AppearanceHeader.Options.UseFont = True
        Me.UUIDGridColumn.Caption = "UUID"
        Me.UUIDGridColumn.FieldName = "UUID"
        Me.UUIDGridColumn.Name = "UUIDGridColumn"
        Me.UUIDGridColumn.Summary.AddRange(New DevExpress.XtraGrid.GridSummaryItem() {New DevExpress.XtraGrid.GridColumnSummaryItem(DevExpress.Data.SummaryItemType.Count, "UUID", "{0}")})
        Me.UUIDGridColumn.Visible = True
        Me.UUIDGridColumn.VisibleIndex = 7
        '
        'TotalGridColumn
        '
        Me.TotalGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.TotalGridColumn.AppearanceHeader.Options.UseFont = True
        Me.TotalGridColumn.Caption = "Total"
        Me.TotalGridColumn.FieldName = "Total"
        Me.TotalGridColumn.Name = "TotalGridColumn"
        Me.TotalGridColumn.Visible = True
        Me.TotalGridColumn.VisibleIndex = 8
        '
        'MotivoSATGridColumn
        '
        Me.MotivoSATGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.MotivoSATGridColumn.AppearanceHeader.Options.UseFont = True
        Me.MotivoSATGridColumn.Caption = "MotivoSAT"
        Me.MotivoSATGridColumn.FieldName = "MotivoSAT"
        Me.MotivoSATGridColumn.Name = "MotivoSATGridColumn"
        Me.MotivoSATGridColumn.Visible = True
        Me.MotivoSATGridColumn.VisibleIndex = 9
        '
        'FolioSustitucionGridColumn
        '
        Me.FolioSustitucionGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.FolioSustitucionGridColumn.AppearanceHeader.Options.UseFont = True
        Me.FolioSustitucionGridColumn.Caption = "FolioSustitucion"
        Me.FolioSustitucionGridColumn.FieldName = "FolioSustitucion"
        Me.FolioSustitucionGridColumn.Name = "FolioSustitucionGridColumn"
        Me.FolioSustitucionGridColumn.Visible = True
        Me.FolioSustitucionGridColumn.VisibleIndex = 10
        '
        'CanceladoGridColumn
        '
        Me.CanceladoGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic)
        Me.CanceladoGridColumn.AppearanceHeader.Options.UseFont = True
        Me.CanceladoGridColumn.Caption = "Cancelado"
        Me.CanceladoGridColumn.ColumnEdit = Me.CanceladoRepositoryItemCheckEdit
        Me.CanceladoGridColumn.FieldName = "Cancelado"
        Me.CanceladoGridColumn.Name = "CanceladoGridColumn"
        Me.CanceladoGridColumn.Visible = True
        Me.CanceladoGridColumn.VisibleIndex = 11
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
        'ObservacionesGridColumn
        '
        Me.ObservacionesGridColumn.Caption = "Observaciones"
        Me.ObservacionesGridColumn.FieldName = "Observaciones"
        Me.ObservacionesGridColumn.Name = "ObservacionesGridColumn"
        '
        'EstatusGridColumn
        '
        Me.EstatusGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic)
        Me.EstatusGridColumn.AppearanceHeader.Options.UseFont = True
        Me.EstatusGridColumn.Caption = "Estatus"
        Me.EstatusGridColumn.FieldName = "Estatus"
        Me.EstatusGridColumn.Name = "EstatusGridColumn"
        Me.EstatusGridColumn.Visible = True
        Me.EstatusGridColumn.VisibleIndex = 12
        '
        'EsCancelableGridColumn
        '
        Me.EsCancelableGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic)
        Me.EsCancelableGridColumn.AppearanceHeader.Options.UseFont = True
        Me.EsCancelableGridColumn.Caption = "EsCancelable"
        Me.EsCancelableGridColumn.FieldName = "EsCancelable"
        Me.EsCancelableGridColumn.Name = "EsCancelableGridColumn"
        Me.EsCancelableGridColumn.Visible = True
        Me.EsCancelableGridColumn.VisibleIndex = 13
        '
        'EstatusCancelacionGridColumn
        '
        Me.EstatusCancelacionGridColumn.AppearanceHeader.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic)
        Me.EstatusCancelacionGridColumn.AppearanceHeader.Options.UseFont = True
        Me.EstatusCancelacionGridColumn.Caption = "EstatusCancelacion"
        Me.EstatusCancelacionGridColumn.FieldName = "EstatusCancelacion"
        Me.EstatusCancelacionGridColumn.Name = "EstatusCancelacionGridColumn"
        Me.EstatusCancelacionGridColumn.Visible = True
        Me.EstatusCancelacionGridColumn.VisibleIndex = 14
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.CancelarBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.CargarExcelBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.CargarPendientesBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "General"
        '
        'CancelarBarButtonItem
        '
        Me.CancelarBarButtonItem.Caption = "Iniciar proceso"
        Me.CancelarBarButtonItem.Id = 11
        Me.CancelarBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.CancelarBarButtonItem.Name = "CancelarBarButtonItem"
        ToolTipTitleItem5.Text = "Iniciar/Detener"
        ToolTipItem5.LeftIndent = 6
        ToolTipItem5.Text = "Inicia/Detiene el proceso de cancelación de todos los comprobantes cargados."
        ToolTipTitleItem6.LeftIndent = 6
        ToolTipTitleItem6.Text = "Contoso"
        SuperToolTip3.Items.Add(ToolTipTitleItem5)
        SuperToolTip3.Items.Add(ToolTipItem5)
        SuperToolTip3.Items.Add(ToolTipTitleItem6)
        Me.CancelarBarButtonItem.SuperTip = SuperToolTip3
        '
        'CargarExcelBarButtonItem
        '
        Me.CargarExcelBarButtonItem.Caption = "Cargar Comprobantes"
        Me.CargarExcelBarButtonItem.Id = 9
        Me.CargarExcelBarButtonItem.ImageOptions.LargeImageIndex = 2
        Me.CargarExcelBarButtonItem.Name = "CargarExcelBarButtonItem"
        ToolTipTitleItem7.Text = "Cargar Comprobantes"
        ToolTipItem6.LeftIndent = 6
        ToolTipItem6.Text = "Carga un archivo de Excel con la lista de comprobantes a cancelar." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "El archivo de Excel debe tener los" & 
    " mismos campos marcados en negritas en la tabla de este formulario."
        ToolTipTitleItem8.LeftIndent = 6
        ToolTipTitleItem8.Text = "Contoso"
        SuperToolTip4.Items.Add(ToolTipTitleItem7)
        SuperToolTip4.Items.Add(ToolTipItem6)
        SuperToolTip4.Items.Add(ToolTipTitleItem8)
        Me.CargarExcelBarButtonItem.SuperTip = SuperToolTip4
        '
        'CargarPendientesBarButtonItem
        '
        Me.CargarPendientesBarButtonItem.Caption = "Cargar Pendientes"
        Me.CargarPendientesBarButtonItem.Id = 12
        Me.CargarPendientesBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("CargarPendientesBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.CargarPendientesBarButtonItem.Name = "CargarPendientesBarButtonItem"
        ToolTipTitleItem9.Text = "Cargar Pendientes"
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "Carga los comprobantes registrados en la base de datos que aún están pendientes p" & 
    "or cancelar."
        ToolTipTitleItem10.LeftIndent = 6
        ToolTipTitleItem10.Text = "Contoso"
        SuperToolTip5.Items.Add(ToolTipTitleItem9)
        SuperToolTip5.Items.Add(ToolTipItem7)
        SuperToolTip5.Items.Add(ToolTipTitleItem10)
        Me.CargarPendientesBarButtonItem.SuperTip = SuperToolTip5
        '
        'LargeImageCollection
        '
        Me.LargeImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageCollection.ImageStream = CType(resources.GetObject("LargeImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImageCollection.Images.SetKeyName(0, "play_32x32.png")
        Me.LargeImageCollection.Images.SetKeyName(1, "stop_32x32.png")
        Me.LargeImageCollection.Images.SetKeyName(2, "excelicon.png")
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.ProgressBarControl1)
        Me.LayoutControl1.Controls.Add(Me.DataGridControl)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(778, 419)
        Me.LayoutControl1.TabIndex = 1
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'ProgressBarControl1
        '
        Me.ProgressBarControl1.Location = New System.Drawing.Point(7, 396)
        Me.ProgressBarControl1.MenuManager = Me.RibbonControl
        Me.ProgressBarControl1.Name = "ProgressBarControl1"
        Me.ProgressBarControl1.Properties.ShowTitle = True
        Me.ProgressBarControl1.Size = New System.Drawing.Size(764, 16)
        Me.ProgressBarControl1.StyleController = Me.LayoutControl1
        Me.ProgressBarControl1.TabIndex = 4
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(5, 5, 5, 5)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(778, 419)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.DataGridControl
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(768, 389)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.ProgressBarControl1
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 389)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(768, 20)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'CancelacionComprobantesForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 582)
        Me.IconOptions.Icon = CType(resources.GetObject("xCNP120010.IconOptions.Icon"), System.Drawing.Icon)
        Me.Name = "xCNP120010"
        Me.Text = "COMPROBANTES A CANCELAR"
        CType(Me.RibbonControl, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridControl, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DataGridView, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CanceladoRepositoryItemCheckEdit, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImageCollection, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.ProgressBarControl1.Properties, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DataGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents DataGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents CargarExcelBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents LargeImageCollection As DevExpress.Utils.ImageCollection
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents CancelarBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CargarPendientesBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FechaEmisionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaTimbradoGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SerieGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RFCReceptorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UUIDGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TotalGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ProgressBarControl1 As DevExpress.XtraEditors.ProgressBarControl
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents ObservacionesGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CanceladoGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CanceladoRepositoryItemCheckEdit As DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit
    Friend WithEvents EstatusGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EsCancelableGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EstatusCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RFCEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MotivoSATGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioSustitucionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
End Class
