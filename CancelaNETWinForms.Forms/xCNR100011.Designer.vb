<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class xCNR100011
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(xCNR100011))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem1 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.PDFBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.XmlBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.AcuseCancelacionBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.SaveAcuseBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.ExcelBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.FindBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.GlosarioBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.StatusBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.AcuseBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.SearchSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.MonthBarEditItem = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.YearBarEditItem = New DevExpress.XtraEditors.SpinEdit()
        Me.ComprobantesGridControl = New DevExpress.XtraGrid.GridControl()
        Me.ComprobantesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.IdGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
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
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.concetpToolTipController = New DevExpress.Utils.ToolTipController(Me.components)
        Me.AcusesBarSubItem = New DevExpress.XtraBars.BarSubItem()
        Me.AcuseSolicitudBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.AcuseFinalBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.MotivoCancelacionSATGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.UUIDSustitucionSATGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MotivoCancelacionERPGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FolioCancelacionERPGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.MonthBarEditItem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.YearBarEditItem.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComprobantesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ComprobantesGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MotivoCancelacionRepositoryItemLookUpEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.AcuseBarButtonItem, Me.ExcelBarButtonItem, Me.FindBarButtonItem, Me.PDFBarButtonItem, Me.XmlBarButtonItem, Me.GlosarioBarButtonItem, Me.AcuseCancelacionBarButtonItem, Me.SaveAcuseBarButtonItem, Me.StatusBarButtonItem, Me.AcusesBarSubItem, Me.AcuseSolicitudBarButtonItem, Me.AcuseFinalBarButtonItem})
        Me.RibbonControl.MaxItemId = 21
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(790, 154)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 154)
        Me.ClientPanel.Size = New System.Drawing.Size(790, 408)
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
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "General"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.PDFBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.XmlBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.AcusesBarSubItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.AcuseCancelacionBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.SaveAcuseBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Visualizar"
        '
        'PDFBarButtonItem
        '
        Me.PDFBarButtonItem.Caption = "PDF"
        Me.PDFBarButtonItem.Id = 13
        Me.PDFBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._6
        Me.PDFBarButtonItem.Name = "PDFBarButtonItem"
        '
        'XmlBarButtonItem
        '
        Me.XmlBarButtonItem.Caption = "XML"
        Me.XmlBarButtonItem.Id = 14
        Me.XmlBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._5
        Me.XmlBarButtonItem.Name = "XmlBarButtonItem"
        '
        'AcuseCancelacionBarButtonItem
        '
        Me.AcuseCancelacionBarButtonItem.Caption = "Acuse PDF"
        Me.AcuseCancelacionBarButtonItem.Id = 16
        Me.AcuseCancelacionBarButtonItem.ImageOptions.Image = CType(resources.GetObject("AcuseCancelacionBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.AcuseCancelacionBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._6
        Me.AcuseCancelacionBarButtonItem.Name = "AcuseCancelacionBarButtonItem"
        '
        'SaveAcuseBarButtonItem
        '
        Me.SaveAcuseBarButtonItem.Caption = "Guardar Acuse"
        Me.SaveAcuseBarButtonItem.Id = 17
        Me.SaveAcuseBarButtonItem.ImageOptions.Image = CType(resources.GetObject("SaveAcuseBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.SaveAcuseBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("SaveAcuseBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.SaveAcuseBarButtonItem.Name = "SaveAcuseBarButtonItem"
        '
        'RibbonPageGroup2
        '
        Me.RibbonPageGroup2.ItemLinks.Add(Me.ExcelBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.FindBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.GlosarioBarButtonItem)
        Me.RibbonPageGroup2.ItemLinks.Add(Me.StatusBarButtonItem)
        Me.RibbonPageGroup2.Name = "RibbonPageGroup2"
        Me.RibbonPageGroup2.Text = "Herramientas"
        '
        'ExcelBarButtonItem
        '
        Me.ExcelBarButtonItem.Caption = "Exportar a Excel"
        Me.ExcelBarButtonItem.Id = 10
        Me.ExcelBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._2
        Me.ExcelBarButtonItem.Name = "ExcelBarButtonItem"
        '
        'FindBarButtonItem
        '
        Me.FindBarButtonItem.Caption = "Buscar"
        Me.FindBarButtonItem.Id = 11
        Me.FindBarButtonItem.ImageOptions.LargeImage = My.Resources.Resources._4
        Me.FindBarButtonItem.Name = "FindBarButtonItem"
        '
        'GlosarioBarButtonItem
        '
        Me.GlosarioBarButtonItem.Caption = "Ver Glosario"
        Me.GlosarioBarButtonItem.Id = 15
        Me.GlosarioBarButtonItem.ImageOptions.Image = CType(resources.GetObject("GlosarioBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.GlosarioBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("GlosarioBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.GlosarioBarButtonItem.Name = "GlosarioBarButtonItem"
        '
        'StatusBarButtonItem
        '
        Me.StatusBarButtonItem.Caption = "Verificar Estatus"
        Me.StatusBarButtonItem.Id = 17
        Me.StatusBarButtonItem.ImageOptions.Image = CType(resources.GetObject("StatusBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.StatusBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("StatusBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.StatusBarButtonItem.Name = "StatusBarButtonItem"
        ToolTipTitleItem1.Text = "Verificar Estatus"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Verifica ante el SAT el estatus del comprobante."
        ToolTipTitleItem2.LeftIndent = 6
        ToolTipTitleItem2.Text = "Sistemas Fiscales Delta"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        SuperToolTip1.Items.Add(ToolTipSeparatorItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem2)
        Me.StatusBarButtonItem.SuperTip = SuperToolTip1
        '
        'AcuseBarButtonItem
        '
        Me.AcuseBarButtonItem.Id = 12
        Me.AcuseBarButtonItem.Name = "AcuseBarButtonItem"
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.SearchSimpleButton)
        Me.LayoutControl1.Controls.Add(Me.MonthBarEditItem)
        Me.LayoutControl1.Controls.Add(Me.YearBarEditItem)
        Me.LayoutControl1.Controls.Add(Me.ComprobantesGridControl)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.HiddenItems.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem3})
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(484, 336, 650, 400))
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(790, 408)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'SearchSimpleButton
        '
        Me.SearchSimpleButton.Location = New System.Drawing.Point(167, 12)
        Me.SearchSimpleButton.Name = "SearchSimpleButton"
        Me.SearchSimpleButton.Size = New System.Drawing.Size(128, 27)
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
        Me.MonthBarEditItem.Size = New System.Drawing.Size(146, 22)
        Me.MonthBarEditItem.StyleController = Me.LayoutControl1
        Me.MonthBarEditItem.TabIndex = 16
        '
        'YearBarEditItem
        '
        Me.YearBarEditItem.EditValue = New Decimal(New Integer() {2000, 0, 0, 0})
        Me.YearBarEditItem.Location = New System.Drawing.Point(38, 12)
        Me.YearBarEditItem.Name = "YearBarEditItem"
        Me.YearBarEditItem.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.YearBarEditItem.Properties.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.YearBarEditItem.Properties.EditFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.YearBarEditItem.Properties.IsFloatValue = False
        Me.YearBarEditItem.Properties.Mask.EditMask = "N00"
        Me.YearBarEditItem.Properties.MaxLength = 4
        Me.YearBarEditItem.Properties.MaxValue = New Decimal(New Integer() {2100, 0, 0, 0})
        Me.YearBarEditItem.Properties.MinValue = New Decimal(New Integer() {2000, 0, 0, 0})
        Me.YearBarEditItem.Size = New System.Drawing.Size(125, 22)
        Me.YearBarEditItem.StyleController = Me.LayoutControl1
        Me.YearBarEditItem.TabIndex = 14
        '
        'ComprobantesGridControl
        '
        Me.ComprobantesGridControl.Location = New System.Drawing.Point(12, 43)
        Me.ComprobantesGridControl.MainView = Me.ComprobantesGridView
        Me.ComprobantesGridControl.MenuManager = Me.RibbonControl
        Me.ComprobantesGridControl.Name = "ComprobantesGridControl"
        Me.ComprobantesGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.MotivoCancelacionRepositoryItemLookUpEdit})
        Me.ComprobantesGridControl.Size = New System.Drawing.Size(766, 353)
        Me.ComprobantesGridControl.TabIndex = 4
        Me.ComprobantesGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ComprobantesGridView})
        '
        'ComprobantesGridView
        '
        Me.ComprobantesGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.IdGridColumn, Me.UUIDGridColumn, Me.SerieGridColumn, Me.FolioGridColumn, Me.EmisorGridColumn, Me.EmisorRSGridColumn, Me.ReceptorGridColumn, Me.ReceptorRSGridColumn, Me.TotalGridColumn, Me.FechaSolicitudGridColumn, Me.FechaEmisionGridColumn, Me.FechaCancelacionGridColumn, Me.EmailEmisorGridColumn, Me.EmailReceptorGridColumn, Me.TipoComprobanteGridColumn, Me.TipoGridColumn, Me.EstatusCancelacionGridColumn, Me.MotivoCancelacionGridColumn, Me.UserNameGridColumn, Me.EstatusGridColumn, Me.MotivoSATGridColumn, Me.FolioSustitucionGridColumn, Me.MotivoCancelacionSATGridColumn, Me.UUIDSustitucionSATGridColumn, Me.MotivoCancelacionERPGridColumn, Me.FolioCancelacionERPGridColumn})
        Me.ComprobantesGridView.CustomizationFormBounds = New System.Drawing.Rectangle(1493, 494, 322, 245)
        Me.ComprobantesGridView.GridControl = Me.ComprobantesGridControl
        Me.ComprobantesGridView.Name = "ComprobantesGridView"
        Me.ComprobantesGridView.OptionsBehavior.Editable = False
        Me.ComprobantesGridView.OptionsBehavior.ReadOnly = True
        Me.ComprobantesGridView.OptionsMenu.ShowFooterItem = True
        Me.ComprobantesGridView.OptionsMenu.ShowGroupSummaryEditorItem = True
        Me.ComprobantesGridView.OptionsSelection.CheckBoxSelectorColumnWidth = 60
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
        Me.IdGridColumn.Visible = True
        Me.IdGridColumn.VisibleIndex = 1
        Me.IdGridColumn.Width = 49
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
        Me.UUIDGridColumn.VisibleIndex = 2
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
        Me.SerieGridColumn.VisibleIndex = 3
        Me.SerieGridColumn.Width = 60
        '
        'FolioGridColumn
        '
        Me.FolioGridColumn.Caption = "Folio"
        Me.FolioGridColumn.FieldName = "FolioNumber"
        Me.FolioGridColumn.Name = "FolioGridColumn"
        Me.FolioGridColumn.OptionsColumn.AllowEdit = False
        Me.FolioGridColumn.OptionsColumn.ReadOnly = True
        Me.FolioGridColumn.Visible = True
        Me.FolioGridColumn.VisibleIndex = 4
        Me.FolioGridColumn.Width = 50
        '
        'EmisorGridColumn
        '
        Me.EmisorGridColumn.Caption = "RFC Emisor"
        Me.EmisorGridColumn.FieldName = "RFCEmisor"
        Me.EmisorGridColumn.Name = "EmisorGridColumn"
        Me.EmisorGridColumn.OptionsColumn.AllowEdit = False
        Me.EmisorGridColumn.OptionsColumn.ReadOnly = True
        Me.EmisorGridColumn.Visible = True
        Me.EmisorGridColumn.VisibleIndex = 5
        Me.EmisorGridColumn.Width = 84
        '
        'EmisorRSGridColumn
        '
        Me.EmisorRSGridColumn.Caption = "Emisor Razon Social"
        Me.EmisorRSGridColumn.FieldName = "EmisorRazonSocial"
        Me.EmisorRSGridColumn.Name = "EmisorRSGridColumn"
        Me.EmisorRSGridColumn.OptionsColumn.AllowEdit = False
        Me.EmisorRSGridColumn.OptionsColumn.ReadOnly = True
        Me.EmisorRSGridColumn.Visible = True
        Me.EmisorRSGridColumn.VisibleIndex = 6
        '
        'ReceptorGridColumn
        '
        Me.ReceptorGridColumn.Caption = "RFC Receptor"
        Me.ReceptorGridColumn.FieldName = "RFCReceptor"
        Me.ReceptorGridColumn.Name = "ReceptorGridColumn"
        Me.ReceptorGridColumn.OptionsColumn.AllowEdit = False
        Me.ReceptorGridColumn.OptionsColumn.ReadOnly = True
        Me.ReceptorGridColumn.Visible = True
        Me.ReceptorGridColumn.VisibleIndex = 7
        Me.ReceptorGridColumn.Width = 78
        '
        'ReceptorRSGridColumn
        '
        Me.ReceptorRSGridColumn.Caption = "Receptor Razon Social"
        Me.ReceptorRSGridColumn.FieldName = "ReceptorRazonSocial"
        Me.ReceptorRSGridColumn.Name = "ReceptorRSGridColumn"
        Me.ReceptorRSGridColumn.OptionsColumn.AllowEdit = False
        Me.ReceptorRSGridColumn.OptionsColumn.ReadOnly = True
        Me.ReceptorRSGridColumn.Visible = True
        Me.ReceptorRSGridColumn.VisibleIndex = 8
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
        Me.TotalGridColumn.VisibleIndex = 9
        Me.TotalGridColumn.Width = 76
        '
        'FechaSolicitudGridColumn
        '
        Me.FechaSolicitudGridColumn.Caption = "Fecha de Solicitud"
        Me.FechaSolicitudGridColumn.FieldName = "FechaSolicitud"
        Me.FechaSolicitudGridColumn.Name = "FechaSolicitudGridColumn"
        Me.FechaSolicitudGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaSolicitudGridColumn.OptionsColumn.ReadOnly = True
        Me.FechaSolicitudGridColumn.Visible = True
        Me.FechaSolicitudGridColumn.VisibleIndex = 11
        '
        'FechaEmisionGridColumn
        '
        Me.FechaEmisionGridColumn.Caption = "Fecha Emision"
        Me.FechaEmisionGridColumn.FieldName = "FechaEmision"
        Me.FechaEmisionGridColumn.Name = "FechaEmisionGridColumn"
        Me.FechaEmisionGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaEmisionGridColumn.OptionsColumn.ReadOnly = True
        Me.FechaEmisionGridColumn.Visible = True
        Me.FechaEmisionGridColumn.VisibleIndex = 10
        Me.FechaEmisionGridColumn.Width = 76
        '
        'FechaCancelacionGridColumn
        '
        Me.FechaCancelacionGridColumn.Caption = "Fecha Cancelación"
        Me.FechaCancelacionGridColumn.FieldName = "FechaCancelacion"
        Me.FechaCancelacionGridColumn.Name = "FechaCancelacionGridColumn"
        Me.FechaCancelacionGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaCancelacionGridColumn.OptionsColumn.ReadOnly = True
        Me.FechaCancelacionGridColumn.Visible = True
        Me.FechaCancelacionGridColumn.VisibleIndex = 12
        Me.FechaCancelacionGridColumn.Width = 112
        '
        'EmailEmisorGridColumn
        '
        Me.EmailEmisorGridColumn.Caption = "Email Emisor"
        Me.EmailEmisorGridColumn.FieldName = "EmailEmisor"
        Me.EmailEmisorGridColumn.Name = "EmailEmisorGridColumn"
        Me.EmailEmisorGridColumn.OptionsColumn.AllowEdit = False
        Me.EmailEmisorGridColumn.OptionsColumn.ReadOnly = True
        '
        'EmailReceptorGridColumn
        '
        Me.EmailReceptorGridColumn.Caption = "Email Receptor"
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
        Me.TipoGridColumn.Caption = "Tipo"
        Me.TipoGridColumn.FieldName = "Tipo"
        Me.TipoGridColumn.Name = "TipoGridColumn"
        Me.TipoGridColumn.OptionsColumn.AllowEdit = False
        Me.TipoGridColumn.OptionsColumn.ReadOnly = True
        '
        'EstatusCancelacionGridColumn
        '
        Me.EstatusCancelacionGridColumn.Caption = "Estatus Cancelacion"
        Me.EstatusCancelacionGridColumn.FieldName = "EstatusCancelacion"
        Me.EstatusCancelacionGridColumn.Name = "EstatusCancelacionGridColumn"
        Me.EstatusCancelacionGridColumn.OptionsColumn.AllowEdit = False
        Me.EstatusCancelacionGridColumn.OptionsColumn.ReadOnly = True
        Me.EstatusCancelacionGridColumn.Visible = True
        Me.EstatusCancelacionGridColumn.VisibleIndex = 13
        '
        'MotivoCancelacionGridColumn
        '
        Me.MotivoCancelacionGridColumn.Caption = "Motivo Cancelacion"
        Me.MotivoCancelacionGridColumn.FieldName = "MotivoCancelacion"
        Me.MotivoCancelacionGridColumn.Name = "MotivoCancelacionGridColumn"
        Me.MotivoCancelacionGridColumn.OptionsColumn.AllowEdit = False
        Me.MotivoCancelacionGridColumn.OptionsColumn.ReadOnly = True
        Me.MotivoCancelacionGridColumn.Visible = True
        Me.MotivoCancelacionGridColumn.VisibleIndex = 14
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
        Me.MotivoSATGridColumn.Caption = "Motivo Cancelación SAT"
        Me.MotivoSATGridColumn.ColumnEdit = Me.MotivoCancelacionRepositoryItemLookUpEdit
        Me.MotivoSATGridColumn.FieldName = "MotivoSAT"
        Me.MotivoSATGridColumn.Name = "MotivoSATGridColumn"
        Me.MotivoSATGridColumn.Visible = True
        Me.MotivoSATGridColumn.VisibleIndex = 16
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
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlItem2, Me.LayoutControlItem5, Me.EmptySpaceItem1})
        Me.LayoutControlGroup1.Name = "Root"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(790, 408)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.ComprobantesGridControl
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 31)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(770, 357)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.SearchSimpleButton
        Me.LayoutControlItem2.Location = New System.Drawing.Point(155, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(132, 31)
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem2.TextVisible = False
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.Control = Me.YearBarEditItem
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(155, 31)
        Me.LayoutControlItem5.Text = "Año:"
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(23, 13)
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(287, 0)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(483, 31)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'AcusesBarSubItem
        '
        Me.AcusesBarSubItem.Caption = "Acuses PDF"
        Me.AcusesBarSubItem.Id = 18
        Me.AcusesBarSubItem.ImageOptions.LargeImage = My.Resources.Resources._6
        Me.AcusesBarSubItem.LinksPersistInfo.AddRange(New DevExpress.XtraBars.LinkPersistInfo() {New DevExpress.XtraBars.LinkPersistInfo(Me.AcuseSolicitudBarButtonItem), New DevExpress.XtraBars.LinkPersistInfo(Me.AcuseFinalBarButtonItem)})
        Me.AcusesBarSubItem.Name = "AcusesBarSubItem"
        '
        'AcuseSolicitudBarButtonItem
        '
        Me.AcuseSolicitudBarButtonItem.Caption = "Acuses de solicitud"
        Me.AcuseSolicitudBarButtonItem.Id = 19
        Me.AcuseSolicitudBarButtonItem.Name = "AcuseSolicitudBarButtonItem"
        '
        'AcuseFinalBarButtonItem
        '
        Me.AcuseFinalBarButtonItem.Caption = "Acuse Final"
        Me.AcuseFinalBarButtonItem.Id = 20
        Me.AcuseFinalBarButtonItem.Name = "AcuseFinalBarButtonItem"
        '
        'MotivoCancelacionSATGridColumn
        '
        Me.MotivoCancelacionSATGridColumn.Caption = "Motivo Cancelación SAT"
        Me.MotivoCancelacionSATGridColumn.FieldName = "MotivoCancelacionSAT"
        Me.MotivoCancelacionSATGridColumn.MinWidth = 25
        Me.MotivoCancelacionSATGridColumn.Name = "MotivoCancelacionSATGridColumn"
        Me.MotivoCancelacionSATGridColumn.Visible = True
        Me.MotivoCancelacionSATGridColumn.VisibleIndex = 18
        Me.MotivoCancelacionSATGridColumn.Width = 94
        '
        'UUIDSustitucionSATGridColumn
        '
        Me.UUIDSustitucionSATGridColumn.Caption = "UUID Sustitución SAT"
        Me.UUIDSustitucionSATGridColumn.FieldName = "UUIDSustitucionSAT"
        Me.UUIDSustitucionSATGridColumn.MinWidth = 25
        Me.UUIDSustitucionSATGridColumn.Name = "UUIDSustitucionSATGridColumn"
        Me.UUIDSustitucionSATGridColumn.Visible = True
        Me.UUIDSustitucionSATGridColumn.VisibleIndex = 19
        Me.UUIDSustitucionSATGridColumn.Width = 94
        '
        'MotivoCancelacionERPGridColumn
        '
        Me.MotivoCancelacionERPGridColumn.Caption = "Motivo Cancelación Interna"
        Me.MotivoCancelacionERPGridColumn.FieldName = "MotivoCancelacionERP"
        Me.MotivoCancelacionERPGridColumn.MinWidth = 25
        Me.MotivoCancelacionERPGridColumn.Name = "MotivoCancelacionERPGridColumn"
        Me.MotivoCancelacionERPGridColumn.Visible = True
        Me.MotivoCancelacionERPGridColumn.VisibleIndex = 20
        Me.MotivoCancelacionERPGridColumn.Width = 94
        '
        'FolioCancelacionERPGridColumn
        '
        Me.FolioCancelacionERPGridColumn.Caption = "Folio Cancelación Interna"
        Me.FolioCancelacionERPGridColumn.FieldName = "FolioCancelacionERP"
        Me.FolioCancelacionERPGridColumn.MinWidth = 25
        Me.FolioCancelacionERPGridColumn.Name = "FolioCancelacionERPGridColumn"
        Me.FolioCancelacionERPGridColumn.Visible = True
        Me.FolioCancelacionERPGridColumn.VisibleIndex = 21
        Me.FolioCancelacionERPGridColumn.Width = 94
        '
        'xCNR100011
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(790, 599)
        Me.DescripcionFormulario = "Permite ver un reporte de los comprobantes cancelados en base al mes seleccionado [Fecha Emision]"
        Me.FechaCreacionFormulario = New Date(2019, 5, 15, 9, 22, 47, 0)
        Me.KeyPreview = True
        Me.Name = "xCNR100011"
        Me.ProgramadorAutor = "Luis Herrera Campos"
        Me.Text = "Reporte de Cancelaciones"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.MonthBarEditItem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.YearBarEditItem.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComprobantesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ComprobantesGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MotivoCancelacionRepositoryItemLookUpEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage

    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents ComprobantesGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents ComprobantesGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents AcuseBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SearchSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents MonthBarEditItem As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents YearBarEditItem As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents IdGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UUIDGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SerieGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReceptorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaEmisionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TotalGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ExcelBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FindBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents EmailEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EmailReceptorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TipoComprobanteGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaSolicitudGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TipoGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EstatusCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EmisorRSGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ReceptorRSGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MotivoCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents PDFBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents XmlBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents UserNameGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ConceptoToolTipController As DevExpress.Utils.ToolTipController
    Friend WithEvents EstatusGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents GlosarioBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents AcuseCancelacionBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents StatusBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MotivoSATGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MotivoCancelacionRepositoryItemLookUpEdit As DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit
    Friend WithEvents FolioSustitucionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents SaveAcuseBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ConceptToolTipController As DevExpress.Utils.ToolTipController
    Friend WithEvents concetpToolTipController As DevExpress.Utils.ToolTipController
    Friend WithEvents AcusesBarSubItem As DevExpress.XtraBars.BarSubItem
    Friend WithEvents AcuseSolicitudBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents AcuseFinalBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents MotivoCancelacionSATGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents UUIDSustitucionSATGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MotivoCancelacionERPGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FolioCancelacionERPGridColumn As DevExpress.XtraGrid.Columns.GridColumn
End Class
