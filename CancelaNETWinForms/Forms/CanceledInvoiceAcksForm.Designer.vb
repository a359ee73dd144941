Namespace Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CanceledInvoiceAcksForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CanceledInvoiceAcksForm))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem1 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem2 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim EditorButtonImageOptions1 As DevExpress.XtraEditors.Controls.EditorButtonImageOptions = New DevExpress.XtraEditors.Controls.EditorButtonImageOptions()
        Dim SerializableAppearanceObject1 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject2 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject3 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SerializableAppearanceObject11 As DevExpress.Utils.SerializableAppearanceObject = New DevExpress.Utils.SerializableAppearanceObject()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem3 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Me.GeneralPage = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.ProcessPageGroup = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.SyncFacturasEmitidasButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.SyncFacturasRecibidasButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.FacturasCanceladasGridControl = New DevExpress.XtraGrid.GridControl()
        Me.FacturasCanceladasGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.FolioFiscalGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.ArchivoColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DownloadFileColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.DownloadFileButton = New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit()
        Me.InitialDateEdit = New DevExpress.XtraEditors.DateEdit()
        Me.FinishDateEdit = New DevExpress.XtraEditors.DateEdit()
        Me.PathButtonEdit = New DevExpress.XtraEditors.ButtonEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SyncFacturaRecibidaUUIDButtonItem = New DevExpress.XtraBars.BarButtonItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.FacturasCanceladasGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FacturasCanceladasGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DownloadFileButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InitialDateEdit.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InitialDateEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FinishDateEdit.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.FinishDateEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PathButtonEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.SyncFacturasEmitidasButtonItem, Me.SyncFacturasRecibidasButtonItem, Me.SyncFacturaRecibidaUUIDButtonItem})
        Me.RibbonControl.MaxItemId = 12
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.GeneralPage})
        Me.RibbonControl.Size = New System.Drawing.Size(890, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(890, 438)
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
        'GeneralPage
        '
        Me.GeneralPage.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.ProcessPageGroup})
        Me.GeneralPage.Name = "GeneralPage"
        Me.GeneralPage.Text = "General"
        '
        'ProcessPageGroup
        '
        Me.ProcessPageGroup.ItemLinks.Add(Me.SyncFacturasEmitidasButtonItem)
        Me.ProcessPageGroup.ItemLinks.Add(Me.SyncFacturasRecibidasButtonItem)
        Me.ProcessPageGroup.ItemLinks.Add(Me.SyncFacturaRecibidaUUIDButtonItem)
        Me.ProcessPageGroup.Name = "ProcessPageGroup"
        Me.ProcessPageGroup.Text = "Procesos"
        '
        'SyncFacturasEmitidasButtonItem
        '
        Me.SyncFacturasEmitidasButtonItem.Caption = "Descargar acuses emitidos"
        Me.SyncFacturasEmitidasButtonItem.Id = 9
        Me.SyncFacturasEmitidasButtonItem.ImageOptions.Image = CType(resources.GetObject("SyncFacturasEmitidasButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.SyncFacturasEmitidasButtonItem.Name = "SyncFacturasEmitidasButtonItem"
        Me.SyncFacturasEmitidasButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem1.Text = "Descargar acuses emitidos"
        ToolTipItem1.LeftIndent = 6
        ToolTipItem1.Text = "Permite descargar los acuses de facturas canceladas emitidos por un rango de fech" & _
    "as."
        ToolTipTitleItem2.LeftIndent = 6
        ToolTipTitleItem2.Text = "RalleNia"
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        SuperToolTip1.Items.Add(ToolTipSeparatorItem1)
        SuperToolTip1.Items.Add(ToolTipTitleItem2)
        Me.SyncFacturasEmitidasButtonItem.SuperTip = SuperToolTip1
        '
        'SyncFacturasRecibidasButtonItem
        '
        Me.SyncFacturasRecibidasButtonItem.Caption = "Descargar acuses recibidos"
        Me.SyncFacturasRecibidasButtonItem.Id = 10
        Me.SyncFacturasRecibidasButtonItem.ImageOptions.Image = CType(resources.GetObject("SyncFacturasRecibidasButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.SyncFacturasRecibidasButtonItem.Name = "SyncFacturasRecibidasButtonItem"
        Me.SyncFacturasRecibidasButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem3.Text = "Descargar acuses recibidos"
        ToolTipItem2.LeftIndent = 6
        ToolTipItem2.Text = "Permite descargar los acuses de facturas canceladas recibidos por un rango de fec" & _
    "has."
        ToolTipTitleItem4.LeftIndent = 6
        ToolTipTitleItem4.Text = "RalleNia"
        SuperToolTip2.Items.Add(ToolTipTitleItem3)
        SuperToolTip2.Items.Add(ToolTipItem2)
        SuperToolTip2.Items.Add(ToolTipSeparatorItem2)
        SuperToolTip2.Items.Add(ToolTipTitleItem4)
        Me.SyncFacturasRecibidasButtonItem.SuperTip = SuperToolTip2
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.FacturasCanceladasGridControl)
        Me.LayoutControl1.Controls.Add(Me.InitialDateEdit)
        Me.LayoutControl1.Controls.Add(Me.FinishDateEdit)
        Me.LayoutControl1.Controls.Add(Me.PathButtonEdit)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(890, 438)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'FacturasCanceladasGridControl
        '
        Me.FacturasCanceladasGridControl.Location = New System.Drawing.Point(12, 78)
        Me.FacturasCanceladasGridControl.MainView = Me.FacturasCanceladasGridView
        Me.FacturasCanceladasGridControl.MenuManager = Me.RibbonControl
        Me.FacturasCanceladasGridControl.Name = "FacturasCanceladasGridControl"
        Me.FacturasCanceladasGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.DownloadFileButton})
        Me.FacturasCanceladasGridControl.Size = New System.Drawing.Size(866, 348)
        Me.FacturasCanceladasGridControl.TabIndex = 4
        Me.FacturasCanceladasGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.FacturasCanceladasGridView})
        '
        'FacturasCanceladasGridView
        '
        Me.FacturasCanceladasGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.FolioFiscalGridColumn, Me.ArchivoColumn, Me.DownloadFileColumn})
        Me.FacturasCanceladasGridView.GridControl = Me.FacturasCanceladasGridControl
        Me.FacturasCanceladasGridView.Name = "FacturasCanceladasGridView"
        Me.FacturasCanceladasGridView.OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.[True]
        '
        'FolioFiscalGridColumn
        '
        Me.FolioFiscalGridColumn.Caption = "Folio fiscal"
        Me.FolioFiscalGridColumn.FieldName = "FolioFiscal"
        Me.FolioFiscalGridColumn.Name = "FolioFiscalGridColumn"
        Me.FolioFiscalGridColumn.OptionsColumn.AllowEdit = False
        Me.FolioFiscalGridColumn.OptionsColumn.ReadOnly = True
        Me.FolioFiscalGridColumn.Visible = True
        Me.FolioFiscalGridColumn.VisibleIndex = 0
        '
        'ArchivoColumn
        '
        Me.ArchivoColumn.Caption = "Archivo"
        Me.ArchivoColumn.FieldName = "Archivo"
        Me.ArchivoColumn.Name = "ArchivoColumn"
        Me.ArchivoColumn.OptionsColumn.AllowEdit = False
        Me.ArchivoColumn.OptionsColumn.ReadOnly = True
        Me.ArchivoColumn.Visible = True
        Me.ArchivoColumn.VisibleIndex = 1
        '
        'DownloadFileColumn
        '
        Me.DownloadFileColumn.Caption = "Ver"
        Me.DownloadFileColumn.ColumnEdit = Me.DownloadFileButton
        Me.DownloadFileColumn.FieldName = "DownloadFile"
        Me.DownloadFileColumn.Name = "DownloadFileColumn"
        Me.DownloadFileColumn.Visible = True
        Me.DownloadFileColumn.VisibleIndex = 2
        '
        'DownloadFileButton
        '
        Me.DownloadFileButton.AutoHeight = False
        EditorButtonImageOptions1.Image = CType(resources.GetObject("EditorButtonImageOptions1.Image"), System.Drawing.Image)
        Me.DownloadFileButton.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph, "", -1, True, True, False, EditorButtonImageOptions1, New DevExpress.Utils.KeyShortcut(System.Windows.Forms.Keys.None), SerializableAppearanceObject1, SerializableAppearanceObject2, SerializableAppearanceObject3, SerializableAppearanceObject11, "", Nothing, Nothing, DevExpress.Utils.ToolTipAnchor.Default)})
        Me.DownloadFileButton.Name = "DownloadFileButton"
        Me.DownloadFileButton.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        '
        'InitialDateEdit
        '
        Me.InitialDateEdit.EditValue = Nothing
        Me.InitialDateEdit.Location = New System.Drawing.Point(86, 42)
        Me.InitialDateEdit.MenuManager = Me.RibbonControl
        Me.InitialDateEdit.Name = "InitialDateEdit"
        Me.InitialDateEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.InitialDateEdit.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.InitialDateEdit.Size = New System.Drawing.Size(140, 20)
        Me.InitialDateEdit.StyleController = Me.LayoutControl1
        Me.InitialDateEdit.TabIndex = 5
        '
        'FinishDateEdit
        '
        Me.FinishDateEdit.EditValue = Nothing
        Me.FinishDateEdit.Location = New System.Drawing.Point(292, 42)
        Me.FinishDateEdit.MenuManager = Me.RibbonControl
        Me.FinishDateEdit.Name = "FinishDateEdit"
        Me.FinishDateEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FinishDateEdit.Properties.CalendarTimeProperties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.FinishDateEdit.Size = New System.Drawing.Size(172, 20)
        Me.FinishDateEdit.StyleController = Me.LayoutControl1
        Me.FinishDateEdit.TabIndex = 6
        '
        'PathButtonEdit
        '
        Me.PathButtonEdit.Location = New System.Drawing.Point(530, 42)
        Me.PathButtonEdit.MenuManager = Me.RibbonControl
        Me.PathButtonEdit.Name = "PathButtonEdit"
        Me.PathButtonEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.PathButtonEdit.Properties.ReadOnly = True
        Me.PathButtonEdit.Properties.UseReadOnlyAppearance = False
        Me.PathButtonEdit.Size = New System.Drawing.Size(336, 20)
        Me.PathButtonEdit.StyleController = Me.LayoutControl1
        Me.PathButtonEdit.TabIndex = 7
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem1, Me.LayoutControlGroup2})
        Me.LayoutControlGroup1.Name = "LayoutControlGroup1"
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(890, 438)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.FacturasCanceladasGridControl
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 66)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(870, 352)
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4})
        Me.LayoutControlGroup2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(870, 66)
        Me.LayoutControlGroup2.Text = "Filtro de búsqueda"
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.Control = Me.InitialDateEdit
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(206, 24)
        Me.LayoutControlItem2.Text = "Fecha inicio:"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(59, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.FinishDateEdit
        Me.LayoutControlItem3.Location = New System.Drawing.Point(206, 0)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(238, 24)
        Me.LayoutControlItem3.Text = "Fecha fin:"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(59, 13)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.PathButtonEdit
        Me.LayoutControlItem4.Location = New System.Drawing.Point(444, 0)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(402, 24)
        Me.LayoutControlItem4.Text = "Directorio:"
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(59, 13)
        '
        'SyncFacturaRecibidaUUIDButtonItem
        '
        Me.SyncFacturaRecibidaUUIDButtonItem.Caption = "Descargar acuse por UUID"
        Me.SyncFacturaRecibidaUUIDButtonItem.Id = 11
        Me.SyncFacturaRecibidaUUIDButtonItem.ImageOptions.Image = CType(resources.GetObject("BarButtonItem1.ImageOptions.Image"), System.Drawing.Image)
        Me.SyncFacturaRecibidaUUIDButtonItem.Name = "SyncFacturaRecibidaUUIDButtonItem"
        Me.SyncFacturaRecibidaUUIDButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        ToolTipTitleItem5.Text = "Descargar acuse por UUID"
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Permite descargar el acuse de factura cancelada emitido por un UUID específico."
        ToolTipTitleItem6.LeftIndent = 6
        ToolTipTitleItem6.Text = "RalleNia"
        SuperToolTip3.Items.Add(ToolTipTitleItem5)
        SuperToolTip3.Items.Add(ToolTipItem3)
        SuperToolTip3.Items.Add(ToolTipSeparatorItem3)
        SuperToolTip3.Items.Add(ToolTipTitleItem6)
        Me.SyncFacturaRecibidaUUIDButtonItem.SuperTip = SuperToolTip3
        '
        'xCNP140010
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(890, 599)
        Me.Name = "xCNP140010"
        Me.Text = "Acuses de facturas canceladas"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.FacturasCanceladasGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FacturasCanceladasGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DownloadFileButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InitialDateEdit.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InitialDateEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FinishDateEdit.Properties.CalendarTimeProperties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.FinishDateEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PathButtonEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GeneralPage As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents ProcessPageGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents SyncFacturasEmitidasButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SyncFacturasRecibidasButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents FacturasCanceladasGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents FacturasCanceladasGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents InitialDateEdit As DevExpress.XtraEditors.DateEdit
    Friend WithEvents FinishDateEdit As DevExpress.XtraEditors.DateEdit
    Friend WithEvents PathButtonEdit As DevExpress.XtraEditors.ButtonEdit
    Friend WithEvents LayoutControlGroup1 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlGroup2 As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents FolioFiscalGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents ArchivoColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DownloadFileColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents DownloadFileButton As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
    Friend WithEvents SyncFacturaRecibidaUUIDButtonItem As DevExpress.XtraBars.BarButtonItem
End Class
End Namespace
