Partial Class CancelacionConfigForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CancelacionConfigForm))
        Dim SuperToolTip1 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem1 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem1 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip2 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem2 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem2 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim SuperToolTip3 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem3 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem3 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem1 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem4 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip4 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem5 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem4 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem6 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip5 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem7 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem5 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem8 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip6 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem9 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem6 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem10 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip7 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem11 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem7 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem12 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip8 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem13 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem8 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem14 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip9 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem15 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem9 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem16 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip10 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem17 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem10 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipTitleItem18 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip11 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem19 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem11 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem2 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem20 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip12 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem21 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem12 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem3 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem22 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip13 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem23 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem13 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem4 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem24 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim SuperToolTip14 As DevExpress.Utils.SuperToolTip = New DevExpress.Utils.SuperToolTip()
        Dim ToolTipTitleItem25 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Dim ToolTipItem14 As DevExpress.Utils.ToolTipItem = New DevExpress.Utils.ToolTipItem()
        Dim ToolTipSeparatorItem5 As DevExpress.Utils.ToolTipSeparatorItem = New DevExpress.Utils.ToolTipSeparatorItem()
        Dim ToolTipTitleItem26 As DevExpress.Utils.ToolTipTitleItem = New DevExpress.Utils.ToolTipTitleItem()
        Me.HorasGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.RepositoryItemTimeEdit = New DevExpress.XtraEditors.Repository.RepositoryItemTimeEdit()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.GuardarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.QuitarHoraSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.UniqueSupplierCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.MultipleSelectionCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.cmbPeriodo = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RejectAfterHoursSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.RejectPreviousMonthsSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.cmbOrigen = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.SearchForClientCancellationCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.SearchForSupplierCancellationCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.AfterHourSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.ReintentosCSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.HoraDiariaTimeEdit = New DevExpress.XtraEditors.TimeEdit()
        Me.HorasGridControl = New DevExpress.XtraGrid.GridControl()
        Me.GridView1 = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.AgregarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AutomaticEnabledCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.TimeIntervalSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.AttempsSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.LayoutControlGroup1 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem22 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup4 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.RejectByDayLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem24 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem28 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem29 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.RejectLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem25 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem23 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup5 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem26 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem27 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlGroup6 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SimpleLabelItem1 = New DevExpress.XtraLayout.SimpleLabelItem()
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem10 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SimpleSeparator1 = New DevExpress.XtraLayout.SimpleSeparator()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem19 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem9 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem7 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem6 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem2 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem8 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.XtraTabControl1 = New DevExpress.XtraTab.XtraTabControl()
        Me.XtraTabPage1 = New DevExpress.XtraTab.XtraTabPage()
        Me.XtraTabPage2 = New DevExpress.XtraTab.XtraTabPage()
        Me.SplitContainerControl1 = New DevExpress.XtraEditors.SplitContainerControl()
        Me.LayoutControl2 = New DevExpress.XtraLayout.LayoutControl()
        Me.ConfigEmailSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AdminEmailTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.RemoveProjectSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.AddProjectSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ProjectsGridControl = New DevExpress.XtraGrid.GridControl()
        Me.ProjectsGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RFCGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.IdProjectGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.repositoryItemLookUpEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemLookUpEdit()
        Me.repositoryItemTextEdit1 = New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit()
        Me.LayoutControlGroup2 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem11 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem17 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem18 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem20 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem21 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControl3 = New DevExpress.XtraLayout.LayoutControl()
        Me.CancelSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.OkSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.IdProjectLookUpEdit = New DevExpress.XtraEditors.LookUpEdit()
        Me.RFCTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LayoutControlGroup3 = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.LayoutControlItem13 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem4 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem12 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem14 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem15 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem16 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem5 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.EmptySpaceItem6 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LargeImageCollection = New DevExpress.Utils.ImageCollection(Me.components)
        Me.LayoutControlGroup7 = New DevExpress.XtraLayout.LayoutControlGroup()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemTimeEdit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.UniqueSupplierCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MultipleSelectionCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbPeriodo.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RejectAfterHoursSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RejectPreviousMonthsSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbOrigen.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchForClientCancellationCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SearchForSupplierCancellationCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AfterHourSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReintentosCSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HoraDiariaTimeEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HorasGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AutomaticEnabledCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimeIntervalSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AttempsSpinEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RejectByDayLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RejectLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SimpleLabelItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SimpleSeparator1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XtraTabControl1.SuspendLayout()
        Me.XtraTabPage1.SuspendLayout()
        Me.XtraTabPage2.SuspendLayout()
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainerControl1.SuspendLayout()
        CType(Me.LayoutControl2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl2.SuspendLayout()
        CType(Me.AdminEmailTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectsGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectsGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.repositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl3.SuspendLayout()
        CType(Me.IdProjectLookUpEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RFCTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlGroup7, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.GuardarBarButtonItem})
        Me.RibbonControl.LargeImages = Me.LargeImageCollection
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(431, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.XtraTabControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(431, 519)
        '
        'GeneralSmallImageCollection
        '
        Me.GeneralSmallImageCollection.ImageStream = CType(resources.GetObject("GeneralSmallImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        '
        'HorasGridColumn
        '
        Me.HorasGridColumn.Caption = "Horas"
        Me.HorasGridColumn.ColumnEdit = Me.RepositoryItemTimeEdit
        Me.HorasGridColumn.FieldName = "Hour"
        Me.HorasGridColumn.FilterMode = DevExpress.XtraGrid.ColumnFilterMode.DisplayText
        Me.HorasGridColumn.Name = "HorasGridColumn"
        Me.HorasGridColumn.OptionsFilter.AllowAutoFilter = False
        Me.HorasGridColumn.OptionsFilter.AllowFilter = False
        Me.HorasGridColumn.SortMode = DevExpress.XtraGrid.ColumnSortMode.Value
        Me.HorasGridColumn.Visible = True
        Me.HorasGridColumn.VisibleIndex = 1
        Me.HorasGridColumn.Width = 282
        '
        'RepositoryItemTimeEdit
        '
        Me.RepositoryItemTimeEdit.AppearanceFocused.ForeColor = System.Drawing.Color.Black
        Me.RepositoryItemTimeEdit.AppearanceFocused.Options.UseForeColor = True
        Me.RepositoryItemTimeEdit.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RepositoryItemTimeEdit.DisplayFormat.FormatString = "t"
        Me.RepositoryItemTimeEdit.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.RepositoryItemTimeEdit.Mask.EditMask = "t"
        Me.RepositoryItemTimeEdit.Name = "RepositoryItemTimeEdit"
        '
        'RibbonPage1
        '
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Configuración"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.GuardarBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Opciones"
        '
        'GuardarBarButtonItem
        '
        Me.GuardarBarButtonItem.Caption = "Guardar"
        Me.GuardarBarButtonItem.Id = 9
        Me.GuardarBarButtonItem.ImageOptions.LargeImageIndex = 0
        Me.GuardarBarButtonItem.Name = "GuardarBarButtonItem"
        Me.GuardarBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.QuitarHoraSimpleButton)
        Me.LayoutControl1.Controls.Add(Me.RadioButton2)
        Me.LayoutControl1.Controls.Add(Me.RadioButton1)
        Me.LayoutControl1.Controls.Add(Me.UniqueSupplierCheckEdit)
        Me.LayoutControl1.Controls.Add(Me.MultipleSelectionCheckEdit)
        Me.LayoutControl1.Controls.Add(Me.cmbPeriodo)
        Me.LayoutControl1.Controls.Add(Me.Label2)
        Me.LayoutControl1.Controls.Add(Me.Label1)
        Me.LayoutControl1.Controls.Add(Me.RejectAfterHoursSpinEdit)
        Me.LayoutControl1.Controls.Add(Me.RejectPreviousMonthsSpinEdit)
        Me.LayoutControl1.Controls.Add(Me.cmbOrigen)
        Me.LayoutControl1.Controls.Add(Me.SearchForClientCancellationCheckEdit)
        Me.LayoutControl1.Controls.Add(Me.SearchForSupplierCancellationCheckEdit)
        Me.LayoutControl1.Controls.Add(Me.AfterHourSpinEdit)
        Me.LayoutControl1.Controls.Add(Me.ReintentosCSpinEdit)
        Me.LayoutControl1.Controls.Add(Me.HoraDiariaTimeEdit)
        Me.LayoutControl1.Controls.Add(Me.HorasGridControl)
        Me.LayoutControl1.Controls.Add(Me.AgregarSimpleButton)
        Me.LayoutControl1.Controls.Add(Me.AutomaticEnabledCheckEdit)
        Me.LayoutControl1.Controls.Add(Me.TimeIntervalSpinEdit)
        Me.LayoutControl1.Controls.Add(Me.AttempsSpinEdit)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(716, 160, 650, 400))
        Me.LayoutControl1.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl1.Root = Me.LayoutControlGroup1
        Me.LayoutControl1.Size = New System.Drawing.Size(425, 491)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'QuitarHoraSimpleButton
        '
        Me.QuitarHoraSimpleButton.ImageOptions.Image = CType(resources.GetObject("QuitarHoraSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.QuitarHoraSimpleButton.Location = New System.Drawing.Point(232, 23)
        Me.QuitarHoraSimpleButton.Name = "QuitarHoraSimpleButton"
        Me.QuitarHoraSimpleButton.Size = New System.Drawing.Size(84, 22)
        Me.QuitarHoraSimpleButton.StyleController = Me.LayoutControl1
        Me.QuitarHoraSimpleButton.TabIndex = 31
        Me.QuitarHoraSimpleButton.Text = "Quitar Hora"
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(5, 371)
        Me.RadioButton2.MaximumSize = New System.Drawing.Size(0, 20)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(168, 20)
        Me.RadioButton2.TabIndex = 30
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Solo facturas anteriores a"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(5, 347)
        Me.RadioButton1.MaximumSize = New System.Drawing.Size(0, 20)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(415, 20)
        Me.RadioButton1.TabIndex = 29
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "A todas las facturas"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'UniqueSupplierCheckEdit
        '
        Me.UniqueSupplierCheckEdit.Location = New System.Drawing.Point(208, 419)
        Me.UniqueSupplierCheckEdit.MenuManager = Me.RibbonControl
        Me.UniqueSupplierCheckEdit.Name = "UniqueSupplierCheckEdit"
        Me.UniqueSupplierCheckEdit.Properties.Caption = "Validar mismo proveedor"
        Me.UniqueSupplierCheckEdit.Size = New System.Drawing.Size(212, 19)
        Me.UniqueSupplierCheckEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem1.Text = "Validar mismo proveedor"
        ToolTipItem1.Text = "Si activa esta opción solo podrá responder múltiples solicitudes de cancelación s" &
    "i son del mismo proveedor."
        SuperToolTip1.Items.Add(ToolTipTitleItem1)
        SuperToolTip1.Items.Add(ToolTipItem1)
        Me.UniqueSupplierCheckEdit.SuperTip = SuperToolTip1
        Me.UniqueSupplierCheckEdit.TabIndex = 28
        '
        'MultipleSelectionCheckEdit
        '
        Me.MultipleSelectionCheckEdit.Location = New System.Drawing.Point(5, 419)
        Me.MultipleSelectionCheckEdit.MenuManager = Me.RibbonControl
        Me.MultipleSelectionCheckEdit.Name = "MultipleSelectionCheckEdit"
        Me.MultipleSelectionCheckEdit.Properties.Caption = "Seleccion Multiple"
        Me.MultipleSelectionCheckEdit.Size = New System.Drawing.Size(199, 19)
        Me.MultipleSelectionCheckEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem2.Text = "Selección múltiple"
        ToolTipItem2.Text = "Al activar esta opción podrá responder múltiples solicitudes de cancelación al mi" &
    "smo tiempo."
        SuperToolTip2.Items.Add(ToolTipTitleItem2)
        SuperToolTip2.Items.Add(ToolTipItem2)
        Me.MultipleSelectionCheckEdit.SuperTip = SuperToolTip2
        Me.MultipleSelectionCheckEdit.TabIndex = 27
        '
        'cmbPeriodo
        '
        Me.cmbPeriodo.Location = New System.Drawing.Point(266, 371)
        Me.cmbPeriodo.MenuManager = Me.RibbonControl
        Me.cmbPeriodo.Name = "cmbPeriodo"
        Me.cmbPeriodo.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbPeriodo.Properties.Items.AddRange(New Object() {"Años", "Meses"})
        Me.cmbPeriodo.Size = New System.Drawing.Size(71, 20)
        Me.cmbPeriodo.StyleController = Me.LayoutControl1
        Me.cmbPeriodo.TabIndex = 26
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(265, 323)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 20)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = "Horas"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(341, 371)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(79, 20)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "hacia atras"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'RejectAfterHoursSpinEdit
        '
        Me.RejectAfterHoursSpinEdit.EditValue = New Decimal(New Integer() {48, 0, 0, 0})
        Me.RejectAfterHoursSpinEdit.Location = New System.Drawing.Point(177, 323)
        Me.RejectAfterHoursSpinEdit.MenuManager = Me.RibbonControl
        Me.RejectAfterHoursSpinEdit.Name = "RejectAfterHoursSpinEdit"
        Me.RejectAfterHoursSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RejectAfterHoursSpinEdit.Properties.IsFloatValue = False
        Me.RejectAfterHoursSpinEdit.Properties.Mask.EditMask = "N00"
        Me.RejectAfterHoursSpinEdit.Properties.MaxValue = New Decimal(New Integer() {72, 0, 0, 0})
        Me.RejectAfterHoursSpinEdit.Size = New System.Drawing.Size(84, 20)
        Me.RejectAfterHoursSpinEdit.StyleController = Me.LayoutControl1
        Me.RejectAfterHoursSpinEdit.TabIndex = 23
        '
        'RejectPreviousMonthsSpinEdit
        '
        Me.RejectPreviousMonthsSpinEdit.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.RejectPreviousMonthsSpinEdit.Location = New System.Drawing.Point(177, 371)
        Me.RejectPreviousMonthsSpinEdit.MenuManager = Me.RibbonControl
        Me.RejectPreviousMonthsSpinEdit.Name = "RejectPreviousMonthsSpinEdit"
        Me.RejectPreviousMonthsSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.RejectPreviousMonthsSpinEdit.Properties.IsFloatValue = False
        Me.RejectPreviousMonthsSpinEdit.Properties.Mask.EditMask = "N00"
        Me.RejectPreviousMonthsSpinEdit.Properties.MaxValue = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.RejectPreviousMonthsSpinEdit.Size = New System.Drawing.Size(85, 20)
        Me.RejectPreviousMonthsSpinEdit.StyleController = Me.LayoutControl1
        Me.RejectPreviousMonthsSpinEdit.TabIndex = 22
        '
        'cmbOrigen
        '
        Me.cmbOrigen.EditValue = "SAT"
        Me.cmbOrigen.Location = New System.Drawing.Point(100, 466)
        Me.cmbOrigen.MenuManager = Me.RibbonControl
        Me.cmbOrigen.Name = "cmbOrigen"
        Me.cmbOrigen.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbOrigen.Properties.Items.AddRange(New Object() {"Guardata", "Validanet", "Auditanet", "SAT"})
        Me.cmbOrigen.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cmbOrigen.Size = New System.Drawing.Size(101, 20)
        Me.cmbOrigen.StyleController = Me.LayoutControl1
        Me.cmbOrigen.TabIndex = 21
        Me.cmbOrigen.ToolTip = "Indica el módulo el cual será el orígen de datos para completar los datos de las " &
    "facturas pendientes de canelaciones"
        '
        'SearchForClientCancellationCheckEdit
        '
        Me.SearchForClientCancellationCheckEdit.Location = New System.Drawing.Point(5, 253)
        Me.SearchForClientCancellationCheckEdit.MenuManager = Me.RibbonControl
        Me.SearchForClientCancellationCheckEdit.Name = "SearchForClientCancellationCheckEdit"
        Me.SearchForClientCancellationCheckEdit.Properties.Caption = "Cancelaciones Clientes"
        Me.SearchForClientCancellationCheckEdit.Size = New System.Drawing.Size(415, 19)
        Me.SearchForClientCancellationCheckEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem3.Text = "Cancelaciones Clientes"
        ToolTipItem3.LeftIndent = 6
        ToolTipItem3.Text = "Si activa esta opción se realizará el monitoreo  de Estatus de los comprobantes q" &
    "ue están en proceso de cancelación de los clientes, siempre y cuando el proceso " &
    "este activo."
        ToolTipTitleItem4.LeftIndent = 6
        ToolTipTitleItem4.Text = "RalleNia"
        SuperToolTip3.Items.Add(ToolTipTitleItem3)
        SuperToolTip3.Items.Add(ToolTipItem3)
        SuperToolTip3.Items.Add(ToolTipSeparatorItem1)
        SuperToolTip3.Items.Add(ToolTipTitleItem4)
        Me.SearchForClientCancellationCheckEdit.SuperTip = SuperToolTip3
        Me.SearchForClientCancellationCheckEdit.TabIndex = 20
        '
        'SearchForSupplierCancellationCheckEdit
        '
        Me.SearchForSupplierCancellationCheckEdit.Location = New System.Drawing.Point(5, 276)
        Me.SearchForSupplierCancellationCheckEdit.MenuManager = Me.RibbonControl
        Me.SearchForSupplierCancellationCheckEdit.Name = "SearchForSupplierCancellationCheckEdit"
        Me.SearchForSupplierCancellationCheckEdit.Properties.Caption = "Cancelaciones Proveedores"
        Me.SearchForSupplierCancellationCheckEdit.Size = New System.Drawing.Size(415, 19)
        Me.SearchForSupplierCancellationCheckEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem5.Text = "Cancelaciones Proveedores"
        ToolTipItem4.LeftIndent = 6
        ToolTipItem4.Text = "Si activa esta opción se realizará el monitoreo  de Estatus de los comprobantes q" &
    "ue están en proceso de cancelación de los proveedores, siempre y cuando el proce" &
    "so este activo."
        ToolTipTitleItem6.LeftIndent = 6
        ToolTipTitleItem6.Text = "RalleNia"
        SuperToolTip4.Items.Add(ToolTipTitleItem5)
        SuperToolTip4.Items.Add(ToolTipItem4)
        SuperToolTip4.Items.Add(ToolTipTitleItem6)
        Me.SearchForSupplierCancellationCheckEdit.SuperTip = SuperToolTip4
        Me.SearchForSupplierCancellationCheckEdit.TabIndex = 19
        '
        'AfterHourSpinEdit
        '
        Me.AfterHourSpinEdit.EditValue = New Decimal(New Integer() {24, 0, 0, 0})
        Me.AfterHourSpinEdit.Location = New System.Drawing.Point(197, 122)
        Me.AfterHourSpinEdit.MenuManager = Me.RibbonControl
        Me.AfterHourSpinEdit.Name = "AfterHourSpinEdit"
        Me.AfterHourSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AfterHourSpinEdit.Properties.IsFloatValue = False
        Me.AfterHourSpinEdit.Properties.Mask.EditMask = "N00"
        Me.AfterHourSpinEdit.Properties.MaxValue = New Decimal(New Integer() {168, 0, 0, 0})
        Me.AfterHourSpinEdit.Size = New System.Drawing.Size(95, 20)
        Me.AfterHourSpinEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem7.Text = "Consulta de estatus"
        ToolTipItem5.LeftIndent = 6
        ToolTipItem5.Text = resources.GetString("ToolTipItem5.Text")
        ToolTipTitleItem8.LeftIndent = 6
        ToolTipTitleItem8.Text = "RalleNia"
        SuperToolTip5.Items.Add(ToolTipTitleItem7)
        SuperToolTip5.Items.Add(ToolTipItem5)
        SuperToolTip5.Items.Add(ToolTipTitleItem8)
        Me.AfterHourSpinEdit.SuperTip = SuperToolTip5
        Me.AfterHourSpinEdit.TabIndex = 18
        '
        'ReintentosCSpinEdit
        '
        Me.ReintentosCSpinEdit.EditValue = New Decimal(New Integer() {15, 0, 0, 0})
        Me.ReintentosCSpinEdit.Location = New System.Drawing.Point(197, 170)
        Me.ReintentosCSpinEdit.MenuManager = Me.RibbonControl
        Me.ReintentosCSpinEdit.Name = "ReintentosCSpinEdit"
        Me.ReintentosCSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.ReintentosCSpinEdit.Properties.IsFloatValue = False
        Me.ReintentosCSpinEdit.Properties.Mask.EditMask = "N00"
        Me.ReintentosCSpinEdit.Properties.MaxValue = New Decimal(New Integer() {60, 0, 0, 0})
        Me.ReintentosCSpinEdit.Size = New System.Drawing.Size(223, 20)
        Me.ReintentosCSpinEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem9.Text = "Reintento"
        ToolTipItem6.LeftIndent = 6
        ToolTipItem6.Text = "Total de tiempo en minutos que tienen que pasar para hacer el siguiente reintento" &
    "." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Nota: No aplica para Multiempresas."
        ToolTipTitleItem10.LeftIndent = 6
        ToolTipTitleItem10.Text = "RalleNia"
        SuperToolTip6.Items.Add(ToolTipTitleItem9)
        SuperToolTip6.Items.Add(ToolTipItem6)
        SuperToolTip6.Items.Add(ToolTipTitleItem10)
        Me.ReintentosCSpinEdit.SuperTip = SuperToolTip6
        Me.ReintentosCSpinEdit.TabIndex = 17
        '
        'HoraDiariaTimeEdit
        '
        Me.HoraDiariaTimeEdit.EditValue = New Date(2018, 8, 31, 0, 0, 0, 0)
        Me.HoraDiariaTimeEdit.Location = New System.Drawing.Point(70, 23)
        Me.HoraDiariaTimeEdit.MenuManager = Me.RibbonControl
        Me.HoraDiariaTimeEdit.Name = "HoraDiariaTimeEdit"
        Me.HoraDiariaTimeEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.HoraDiariaTimeEdit.Properties.Mask.EditMask = "t"
        Me.HoraDiariaTimeEdit.Size = New System.Drawing.Size(79, 20)
        Me.HoraDiariaTimeEdit.StyleController = Me.LayoutControl1
        Me.HoraDiariaTimeEdit.TabIndex = 11
        '
        'HorasGridControl
        '
        Me.HorasGridControl.Location = New System.Drawing.Point(5, 49)
        Me.HorasGridControl.MainView = Me.GridView1
        Me.HorasGridControl.MenuManager = Me.RibbonControl
        Me.HorasGridControl.Name = "HorasGridControl"
        Me.HorasGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.RepositoryItemTimeEdit})
        Me.HorasGridControl.Size = New System.Drawing.Size(415, 69)
        Me.HorasGridControl.TabIndex = 10
        Me.HorasGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.GridView1})
        '
        'GridView1
        '
        Me.GridView1.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.HorasGridColumn})
        Me.GridView1.GridControl = Me.HorasGridControl
        Me.GridView1.Name = "GridView1"
        Me.GridView1.OptionsSelection.CheckBoxSelectorColumnWidth = 30
        Me.GridView1.OptionsSelection.MultiSelect = True
        Me.GridView1.OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.CheckBoxRowSelect
        Me.GridView1.OptionsSelection.ShowCheckBoxSelectorInColumnHeader = DevExpress.Utils.DefaultBoolean.[True]
        Me.GridView1.OptionsSelection.ShowCheckBoxSelectorInGroupRow = DevExpress.Utils.DefaultBoolean.[False]
        Me.GridView1.OptionsView.ShowGroupPanel = False
        Me.GridView1.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.HorasGridColumn, DevExpress.Data.ColumnSortOrder.Ascending)})
        '
        'AgregarSimpleButton
        '
        Me.AgregarSimpleButton.ImageOptions.Image = CType(resources.GetObject("AgregarSimpleButton.ImageOptions.Image"), System.Drawing.Image)
        Me.AgregarSimpleButton.Location = New System.Drawing.Point(153, 23)
        Me.AgregarSimpleButton.Name = "AgregarSimpleButton"
        Me.AgregarSimpleButton.Size = New System.Drawing.Size(75, 22)
        Me.AgregarSimpleButton.StyleController = Me.LayoutControl1
        Me.AgregarSimpleButton.TabIndex = 9
        Me.AgregarSimpleButton.Text = "Agregar"
        '
        'AutomaticEnabledCheckEdit
        '
        Me.AutomaticEnabledCheckEdit.Location = New System.Drawing.Point(5, 230)
        Me.AutomaticEnabledCheckEdit.MenuManager = Me.RibbonControl
        Me.AutomaticEnabledCheckEdit.Name = "AutomaticEnabledCheckEdit"
        Me.AutomaticEnabledCheckEdit.Properties.Caption = "Iniciar con el proceso automático activado"
        Me.AutomaticEnabledCheckEdit.Size = New System.Drawing.Size(415, 19)
        Me.AutomaticEnabledCheckEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem11.Text = "Iniciar con el proceso automático activado"
        ToolTipItem7.LeftIndent = 6
        ToolTipItem7.Text = "Si activa esta opción al abrir la aplicación el proceso de monitoreo iniciará aut" &
    "omáticamente."
        ToolTipTitleItem12.LeftIndent = 6
        ToolTipTitleItem12.Text = "RalleNia"
        SuperToolTip7.Items.Add(ToolTipTitleItem11)
        SuperToolTip7.Items.Add(ToolTipItem7)
        SuperToolTip7.Items.Add(ToolTipTitleItem12)
        Me.AutomaticEnabledCheckEdit.SuperTip = SuperToolTip7
        Me.AutomaticEnabledCheckEdit.TabIndex = 7
        '
        'TimeIntervalSpinEdit
        '
        Me.TimeIntervalSpinEdit.EditValue = New Decimal(New Integer() {5, 0, 0, 0})
        Me.TimeIntervalSpinEdit.Location = New System.Drawing.Point(197, 194)
        Me.TimeIntervalSpinEdit.MenuManager = Me.RibbonControl
        Me.TimeIntervalSpinEdit.Name = "TimeIntervalSpinEdit"
        Me.TimeIntervalSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.TimeIntervalSpinEdit.Properties.IsFloatValue = False
        Me.TimeIntervalSpinEdit.Properties.Mask.EditMask = "N00"
        Me.TimeIntervalSpinEdit.Properties.MaxValue = New Decimal(New Integer() {60, 0, 0, 0})
        Me.TimeIntervalSpinEdit.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.TimeIntervalSpinEdit.Size = New System.Drawing.Size(223, 20)
        Me.TimeIntervalSpinEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem13.Text = "Intervalo de tiempo"
        ToolTipItem8.LeftIndent = 6
        ToolTipItem8.Text = "Es el tiempo en segundos que tiene que transcurrir para hacer el monitoreo." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Volor recomendado: 5 segu" &
    "ndos"
        ToolTipTitleItem14.LeftIndent = 6
        ToolTipTitleItem14.Text = "RalleNia"
        SuperToolTip8.Items.Add(ToolTipTitleItem13)
        SuperToolTip8.Items.Add(ToolTipItem8)
        SuperToolTip8.Items.Add(ToolTipTitleItem14)
        Me.TimeIntervalSpinEdit.SuperTip = SuperToolTip8
        Me.TimeIntervalSpinEdit.TabIndex = 6
        '
        'AttempsSpinEdit
        '
        Me.AttempsSpinEdit.EditValue = New Decimal(New Integer() {3, 0, 0, 0})
        Me.AttempsSpinEdit.Location = New System.Drawing.Point(197, 146)
        Me.AttempsSpinEdit.MenuManager = Me.RibbonControl
        Me.AttempsSpinEdit.Name = "AttempsSpinEdit"
        Me.AttempsSpinEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.AttempsSpinEdit.Properties.IsFloatValue = False
        Me.AttempsSpinEdit.Properties.Mask.EditMask = "N00"
        Me.AttempsSpinEdit.Properties.MaxValue = New Decimal(New Integer() {10, 0, 0, 0})
        Me.AttempsSpinEdit.Size = New System.Drawing.Size(223, 20)
        Me.AttempsSpinEdit.StyleController = Me.LayoutControl1
        ToolTipTitleItem15.Text = "Reintentos"
        ToolTipItem9.LeftIndent = 6
        ToolTipItem9.Text = "Número de veces que se realizarán los procesos si llegan a fallar." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Nota: No aplica para Multiempres" &
    "a"
        ToolTipTitleItem16.LeftIndent = 6
        ToolTipTitleItem16.Text = "RalleNia"
        SuperToolTip9.Items.Add(ToolTipTitleItem15)
        SuperToolTip9.Items.Add(ToolTipItem9)
        SuperToolTip9.Items.Add(ToolTipTitleItem16)
        Me.AttempsSpinEdit.SuperTip = SuperToolTip9
        Me.AttempsSpinEdit.TabIndex = 5
        '
        'LayoutControlGroup1
        '
        Me.LayoutControlGroup1.AppearanceGroup.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.LayoutControlGroup1.AppearanceGroup.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.LayoutControlGroup1.AppearanceGroup.BorderColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.LayoutControlGroup1.AppearanceGroup.Options.UseBackColor = True
        Me.LayoutControlGroup1.AppearanceGroup.Options.UseBorderColor = True
        Me.LayoutControlGroup1.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup1.GroupBordersVisible = False
        Me.LayoutControlGroup1.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlGroup4, Me.LayoutControlGroup5, Me.LayoutControlGroup6, Me.LayoutControlGroup7})
        Me.LayoutControlGroup1.Name = "Root"
        Me.LayoutControlGroup1.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup1.Size = New System.Drawing.Size(425, 491)
        Me.LayoutControlGroup1.TextVisible = False
        '
        'LayoutControlItem22
        '
        Me.LayoutControlItem22.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem22.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem22.Control = Me.cmbOrigen
        Me.LayoutControlItem22.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem22.Name = "LayoutControlItem22"
        Me.LayoutControlItem22.Size = New System.Drawing.Size(200, 24)
        Me.LayoutControlItem22.Text = "Origen de Datos"
        Me.LayoutControlItem22.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.LayoutControlItem22.TextSize = New System.Drawing.Size(90, 13)
        Me.LayoutControlItem22.TextToControlDistance = 5
        '
        'LayoutControlGroup4
        '
        Me.LayoutControlGroup4.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.RejectByDayLayoutControlItem, Me.LayoutControlItem24, Me.LayoutControlItem28, Me.LayoutControlItem29, Me.RejectLayoutControlItem, Me.LayoutControlItem25, Me.LayoutControlItem23})
        Me.LayoutControlGroup4.Location = New System.Drawing.Point(0, 300)
        Me.LayoutControlGroup4.Name = "LayoutControlGroup4"
        Me.LayoutControlGroup4.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup4.Size = New System.Drawing.Size(425, 96)
        Me.LayoutControlGroup4.Text = "Rechazos automáticos"
        '
        'RejectByDayLayoutControlItem
        '
        Me.RejectByDayLayoutControlItem.AppearanceItemCaption.Options.UseTextOptions = True
        Me.RejectByDayLayoutControlItem.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RejectByDayLayoutControlItem.Control = Me.RejectAfterHoursSpinEdit
        Me.RejectByDayLayoutControlItem.Location = New System.Drawing.Point(0, 0)
        Me.RejectByDayLayoutControlItem.Name = "RejectByDayLayoutControlItem"
        Me.RejectByDayLayoutControlItem.OptionsToolTip.IconToolTipTitle = "Rechaza aquellas solicitudes que no fueron respondidas despues del tiempo especif" &
    "icado"
        Me.RejectByDayLayoutControlItem.OptionsToolTip.ToolTipTitle = "Rechazar solicitudes despues de las horas especificadas"
        Me.RejectByDayLayoutControlItem.Size = New System.Drawing.Size(260, 24)
        Me.RejectByDayLayoutControlItem.Text = "Rechazar solicitud después de:"
        Me.RejectByDayLayoutControlItem.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.RejectByDayLayoutControlItem.TextSize = New System.Drawing.Size(167, 13)
        Me.RejectByDayLayoutControlItem.TextToControlDistance = 5
        '
        'LayoutControlItem24
        '
        Me.LayoutControlItem24.Control = Me.Label2
        Me.LayoutControlItem24.Location = New System.Drawing.Point(260, 0)
        Me.LayoutControlItem24.Name = "LayoutControlItem24"
        Me.LayoutControlItem24.Size = New System.Drawing.Size(159, 24)
        Me.LayoutControlItem24.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem24.TextVisible = False
        '
        'LayoutControlItem28
        '
        Me.LayoutControlItem28.Control = Me.RadioButton1
        Me.LayoutControlItem28.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem28.Name = "LayoutControlItem28"
        Me.LayoutControlItem28.Size = New System.Drawing.Size(419, 24)
        Me.LayoutControlItem28.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem28.TextVisible = False
        '
        'LayoutControlItem29
        '
        Me.LayoutControlItem29.Control = Me.RadioButton2
        Me.LayoutControlItem29.Location = New System.Drawing.Point(0, 48)
        Me.LayoutControlItem29.Name = "LayoutControlItem29"
        Me.LayoutControlItem29.Size = New System.Drawing.Size(172, 24)
        Me.LayoutControlItem29.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem29.TextVisible = False
        '
        'RejectLayoutControlItem
        '
        Me.RejectLayoutControlItem.AppearanceItemCaption.Options.UseTextOptions = True
        Me.RejectLayoutControlItem.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.RejectLayoutControlItem.Control = Me.RejectPreviousMonthsSpinEdit
        Me.RejectLayoutControlItem.Location = New System.Drawing.Point(172, 48)
        Me.RejectLayoutControlItem.Name = "RejectLayoutControlItem"
        Me.RejectLayoutControlItem.OptionsToolTip.ToolTip = "Ejemplo: 1 año, rechaza las  solicitudes menores a la fecha actual menos 1 año"
        Me.RejectLayoutControlItem.OptionsToolTip.ToolTipTitle = "Rechazar solicitudes de comprobantes por fecha de emisión"
        Me.RejectLayoutControlItem.Size = New System.Drawing.Size(89, 24)
        Me.RejectLayoutControlItem.Text = "Rechazar solicitud(Fecha emisión) de:"
        Me.RejectLayoutControlItem.TextSize = New System.Drawing.Size(0, 0)
        Me.RejectLayoutControlItem.TextVisible = False
        '
        'LayoutControlItem25
        '
        Me.LayoutControlItem25.Control = Me.cmbPeriodo
        Me.LayoutControlItem25.Location = New System.Drawing.Point(261, 48)
        Me.LayoutControlItem25.Name = "LayoutControlItem25"
        Me.LayoutControlItem25.Size = New System.Drawing.Size(75, 24)
        Me.LayoutControlItem25.Text = "cmbPeriodo"
        Me.LayoutControlItem25.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem25.TextVisible = False
        '
        'LayoutControlItem23
        '
        Me.LayoutControlItem23.Control = Me.Label1
        Me.LayoutControlItem23.Location = New System.Drawing.Point(336, 48)
        Me.LayoutControlItem23.Name = "LayoutControlItem23"
        Me.LayoutControlItem23.Size = New System.Drawing.Size(83, 24)
        Me.LayoutControlItem23.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem23.TextVisible = False
        '
        'LayoutControlGroup5
        '
        Me.LayoutControlGroup5.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem26, Me.LayoutControlItem27})
        Me.LayoutControlGroup5.Location = New System.Drawing.Point(0, 396)
        Me.LayoutControlGroup5.Name = "LayoutControlGroup5"
        Me.LayoutControlGroup5.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup5.Size = New System.Drawing.Size(425, 47)
        Me.LayoutControlGroup5.Text = "Respuesta múltiple"
        '
        'LayoutControlItem26
        '
        Me.LayoutControlItem26.Control = Me.MultipleSelectionCheckEdit
        Me.LayoutControlItem26.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem26.Name = "LayoutControlItem26"
        Me.LayoutControlItem26.Size = New System.Drawing.Size(203, 23)
        Me.LayoutControlItem26.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem26.TextVisible = False
        '
        'LayoutControlItem27
        '
        Me.LayoutControlItem27.Control = Me.UniqueSupplierCheckEdit
        Me.LayoutControlItem27.Location = New System.Drawing.Point(203, 0)
        Me.LayoutControlItem27.Name = "LayoutControlItem27"
        Me.LayoutControlItem27.Size = New System.Drawing.Size(216, 23)
        Me.LayoutControlItem27.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem27.TextVisible = False
        '
        'LayoutControlGroup6
        '
        Me.LayoutControlGroup6.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem5, Me.SimpleLabelItem1, Me.LayoutControlItem2, Me.LayoutControlItem10, Me.LayoutControlItem3, Me.SimpleSeparator1, Me.LayoutControlItem4, Me.LayoutControlItem19, Me.LayoutControlItem9, Me.LayoutControlItem7, Me.LayoutControlItem6, Me.EmptySpaceItem2, Me.LayoutControlItem1, Me.LayoutControlItem8})
        Me.LayoutControlGroup6.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlGroup6.Name = "LayoutControlGroup6"
        Me.LayoutControlGroup6.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup6.Size = New System.Drawing.Size(425, 300)
        Me.LayoutControlGroup6.Text = "Monitor automático"
        '
        'LayoutControlItem5
        '
        Me.LayoutControlItem5.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem5.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem5.Control = Me.AfterHourSpinEdit
        Me.LayoutControlItem5.Location = New System.Drawing.Point(0, 99)
        Me.LayoutControlItem5.Name = "LayoutControlItem5"
        Me.LayoutControlItem5.Size = New System.Drawing.Size(291, 24)
        Me.LayoutControlItem5.Text = "Consultar estatus de comprobantes de "
        Me.LayoutControlItem5.TextSize = New System.Drawing.Size(189, 13)
        '
        'SimpleLabelItem1
        '
        Me.SimpleLabelItem1.AllowHotTrack = False
        Me.SimpleLabelItem1.Location = New System.Drawing.Point(291, 99)
        Me.SimpleLabelItem1.MaxSize = New System.Drawing.Size(200, 17)
        Me.SimpleLabelItem1.MinSize = New System.Drawing.Size(50, 17)
        Me.SimpleLabelItem1.Name = "SimpleLabelItem1"
        Me.SimpleLabelItem1.Size = New System.Drawing.Size(128, 24)
        Me.SimpleLabelItem1.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.SimpleLabelItem1.Text = " Horas o más"
        Me.SimpleLabelItem1.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.SimpleLabelItem1.TextSize = New System.Drawing.Size(50, 20)
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem2.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem2.Control = Me.AttempsSpinEdit
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 123)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(419, 24)
        Me.LayoutControlItem2.Text = "Número de intentos:"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(189, 13)
        '
        'LayoutControlItem10
        '
        Me.LayoutControlItem10.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem10.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem10.Control = Me.ReintentosCSpinEdit
        Me.LayoutControlItem10.Location = New System.Drawing.Point(0, 147)
        Me.LayoutControlItem10.Name = "LayoutControlItem10"
        Me.LayoutControlItem10.Size = New System.Drawing.Size(419, 24)
        Me.LayoutControlItem10.Text = "Reintentos cada (min):"
        Me.LayoutControlItem10.TextSize = New System.Drawing.Size(189, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem3.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem3.Control = Me.TimeIntervalSpinEdit
        Me.LayoutControlItem3.Location = New System.Drawing.Point(0, 171)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(419, 24)
        Me.LayoutControlItem3.Text = "Intervalo de tiempo (seg):"
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(189, 13)
        '
        'SimpleSeparator1
        '
        Me.SimpleSeparator1.AllowHotTrack = False
        Me.SimpleSeparator1.Location = New System.Drawing.Point(0, 195)
        Me.SimpleSeparator1.Name = "SimpleSeparator1"
        Me.SimpleSeparator1.Size = New System.Drawing.Size(419, 12)
        Me.SimpleSeparator1.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 5, 5)
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.AutomaticEnabledCheckEdit
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 207)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(419, 23)
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'LayoutControlItem19
        '
        Me.LayoutControlItem19.Control = Me.SearchForClientCancellationCheckEdit
        Me.LayoutControlItem19.Location = New System.Drawing.Point(0, 230)
        Me.LayoutControlItem19.Name = "LayoutControlItem19"
        Me.LayoutControlItem19.Size = New System.Drawing.Size(419, 23)
        Me.LayoutControlItem19.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem19.TextVisible = False
        '
        'LayoutControlItem9
        '
        Me.LayoutControlItem9.Control = Me.SearchForSupplierCancellationCheckEdit
        Me.LayoutControlItem9.Location = New System.Drawing.Point(0, 253)
        Me.LayoutControlItem9.Name = "LayoutControlItem9"
        Me.LayoutControlItem9.Size = New System.Drawing.Size(419, 23)
        Me.LayoutControlItem9.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem9.TextVisible = False
        '
        'LayoutControlItem7
        '
        Me.LayoutControlItem7.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem7.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem7.Control = Me.HoraDiariaTimeEdit
        Me.LayoutControlItem7.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem7.MaxSize = New System.Drawing.Size(148, 24)
        Me.LayoutControlItem7.MinSize = New System.Drawing.Size(148, 24)
        Me.LayoutControlItem7.Name = "LayoutControlItem7"
        Me.LayoutControlItem7.Size = New System.Drawing.Size(148, 26)
        Me.LayoutControlItem7.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem7.Text = "Hora Diaria:"
        Me.LayoutControlItem7.TextAlignMode = DevExpress.XtraLayout.TextAlignModeItem.CustomSize
        Me.LayoutControlItem7.TextSize = New System.Drawing.Size(60, 13)
        Me.LayoutControlItem7.TextToControlDistance = 5
        '
        'LayoutControlItem6
        '
        Me.LayoutControlItem6.Control = Me.HorasGridControl
        Me.LayoutControlItem6.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem6.Name = "LayoutControlItem6"
        Me.LayoutControlItem6.Size = New System.Drawing.Size(419, 73)
        Me.LayoutControlItem6.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem6.TextVisible = False
        '
        'EmptySpaceItem2
        '
        Me.EmptySpaceItem2.AllowHotTrack = False
        Me.EmptySpaceItem2.Location = New System.Drawing.Point(315, 0)
        Me.EmptySpaceItem2.Name = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Size = New System.Drawing.Size(104, 26)
        Me.EmptySpaceItem2.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.Control = Me.AgregarSimpleButton
        Me.LayoutControlItem1.Location = New System.Drawing.Point(148, 0)
        Me.LayoutControlItem1.MaxSize = New System.Drawing.Size(79, 26)
        Me.LayoutControlItem1.MinSize = New System.Drawing.Size(79, 26)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(79, 26)
        Me.LayoutControlItem1.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem1.TextVisible = False
        '
        'LayoutControlItem8
        '
        Me.LayoutControlItem8.Control = Me.QuitarHoraSimpleButton
        Me.LayoutControlItem8.Location = New System.Drawing.Point(227, 0)
        Me.LayoutControlItem8.MaxSize = New System.Drawing.Size(88, 26)
        Me.LayoutControlItem8.MinSize = New System.Drawing.Size(88, 26)
        Me.LayoutControlItem8.Name = "LayoutControlItem8"
        Me.LayoutControlItem8.Size = New System.Drawing.Size(88, 26)
        Me.LayoutControlItem8.SizeConstraintsType = DevExpress.XtraLayout.SizeConstraintsType.Custom
        Me.LayoutControlItem8.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem8.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(200, 0)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(219, 24)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'XtraTabControl1
        '
        Me.XtraTabControl1.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.XtraTabControl1.Appearance.Options.UseBackColor = True
        Me.XtraTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.XtraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.XtraTabControl1.Name = "XtraTabControl1"
        Me.XtraTabControl1.SelectedTabPage = Me.XtraTabPage1
        Me.XtraTabControl1.Size = New System.Drawing.Size(431, 519)
        Me.XtraTabControl1.TabIndex = 1
        Me.XtraTabControl1.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {Me.XtraTabPage1, Me.XtraTabPage2})
        '
        'XtraTabPage1
        '
        Me.XtraTabPage1.Controls.Add(Me.LayoutControl1)
        Me.XtraTabPage1.Name = "XtraTabPage1"
        Me.XtraTabPage1.Size = New System.Drawing.Size(425, 491)
        Me.XtraTabPage1.Text = "Monitor"
        '
        'XtraTabPage2
        '
        Me.XtraTabPage2.Appearance.PageClient.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.XtraTabPage2.Appearance.PageClient.Options.UseBackColor = True
        Me.XtraTabPage2.Controls.Add(Me.SplitContainerControl1)
        Me.XtraTabPage2.Name = "XtraTabPage2"
        Me.XtraTabPage2.Size = New System.Drawing.Size(774, 390)
        Me.XtraTabPage2.Text = "Proyectos"
        '
        'SplitContainerControl1
        '
        Me.SplitContainerControl1.Appearance.BackColor = System.Drawing.Color.FromArgb(CType(CType(235, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(239, Byte), Integer))
        Me.SplitContainerControl1.Appearance.Options.UseBackColor = True
        Me.SplitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerControl1.Horizontal = False
        Me.SplitContainerControl1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainerControl1.Name = "SplitContainerControl1"
        '
        'SplitContainerControl1.Panel1
        '
        Me.SplitContainerControl1.Panel1.Controls.Add(Me.LayoutControl2)
        Me.SplitContainerControl1.Panel1.Text = "Panel1"
        '
        'SplitContainerControl1.Panel2
        '
        Me.SplitContainerControl1.Panel2.Controls.Add(Me.LayoutControl3)
        Me.SplitContainerControl1.Panel2.Text = "Panel2"
        Me.SplitContainerControl1.Size = New System.Drawing.Size(774, 390)
        Me.SplitContainerControl1.SplitterPosition = 269
        Me.SplitContainerControl1.TabIndex = 0
        Me.SplitContainerControl1.Text = "SplitContainerControl1"
        '
        'LayoutControl2
        '
        Me.LayoutControl2.Controls.Add(Me.ConfigEmailSimpleButton)
        Me.LayoutControl2.Controls.Add(Me.AdminEmailTextEdit)
        Me.LayoutControl2.Controls.Add(Me.RemoveProjectSimpleButton)
        Me.LayoutControl2.Controls.Add(Me.AddProjectSimpleButton)
        Me.LayoutControl2.Controls.Add(Me.ProjectsGridControl)
        Me.LayoutControl2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl2.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LayoutControl2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.LayoutControl2.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl2.Name = "LayoutControl2"
        Me.LayoutControl2.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl2.Root = Me.LayoutControlGroup2
        Me.LayoutControl2.Size = New System.Drawing.Size(774, 269)
        Me.LayoutControl2.TabIndex = 0
        Me.LayoutControl2.Text = "LayoutControl2"
        '
        'ConfigEmailSimpleButton
        '
        Me.ConfigEmailSimpleButton.Location = New System.Drawing.Point(522, 12)
        Me.ConfigEmailSimpleButton.Name = "ConfigEmailSimpleButton"
        Me.ConfigEmailSimpleButton.Size = New System.Drawing.Size(197, 22)
        Me.ConfigEmailSimpleButton.StyleController = Me.LayoutControl2
        Me.ConfigEmailSimpleButton.TabIndex = 9
        Me.ConfigEmailSimpleButton.Text = "Config. Email"
        '
        'AdminEmailTextEdit
        '
        Me.AdminEmailTextEdit.Location = New System.Drawing.Point(84, 12)
        Me.AdminEmailTextEdit.MenuManager = Me.RibbonControl
        Me.AdminEmailTextEdit.Name = "AdminEmailTextEdit"
        Me.AdminEmailTextEdit.Size = New System.Drawing.Size(429, 20)
        Me.AdminEmailTextEdit.StyleController = Me.LayoutControl2
        ToolTipTitleItem17.Text = "Correo del administrador"
        ToolTipItem10.LeftIndent = 6
        ToolTipItem10.Text = "Correo que servirá para notificar sobre las cancelaciones pendientes que fueron e" &
    "ncontradas."
        ToolTipTitleItem18.LeftIndent = 6
        ToolTipTitleItem18.Text = "RalleNia"
        SuperToolTip10.Items.Add(ToolTipTitleItem17)
        SuperToolTip10.Items.Add(ToolTipItem10)
        SuperToolTip10.Items.Add(ToolTipTitleItem18)
        Me.AdminEmailTextEdit.SuperTip = SuperToolTip10
        Me.AdminEmailTextEdit.TabIndex = 8
        '
        'RemoveProjectSimpleButton
        '
        Me.RemoveProjectSimpleButton.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RemoveProjectSimpleButton.Appearance.ForeColor = System.Drawing.Color.Maroon
        Me.RemoveProjectSimpleButton.Appearance.Options.UseFont = True
        Me.RemoveProjectSimpleButton.Appearance.Options.UseForeColor = True
        Me.RemoveProjectSimpleButton.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources.DelIcon24x24
        Me.RemoveProjectSimpleButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        Me.RemoveProjectSimpleButton.Location = New System.Drawing.Point(683, 72)
        Me.RemoveProjectSimpleButton.Name = "RemoveProjectSimpleButton"
        Me.RemoveProjectSimpleButton.Size = New System.Drawing.Size(79, 30)
        Me.RemoveProjectSimpleButton.StyleController = Me.LayoutControl2
        Me.RemoveProjectSimpleButton.TabIndex = 7
        '
        'AddProjectSimpleButton
        '
        Me.AddProjectSimpleButton.Appearance.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AddProjectSimpleButton.Appearance.ForeColor = System.Drawing.Color.RoyalBlue
        Me.AddProjectSimpleButton.Appearance.Options.UseFont = True
        Me.AddProjectSimpleButton.Appearance.Options.UseForeColor = True
        Me.AddProjectSimpleButton.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources.AddIcon24x24
        Me.AddProjectSimpleButton.ImageOptions.ImageToTextAlignment = DevExpress.XtraEditors.ImageAlignToText.TopCenter
        Me.AddProjectSimpleButton.Location = New System.Drawing.Point(683, 38)
        Me.AddProjectSimpleButton.Name = "AddProjectSimpleButton"
        Me.AddProjectSimpleButton.Size = New System.Drawing.Size(79, 30)
        Me.AddProjectSimpleButton.StyleController = Me.LayoutControl2
        Me.AddProjectSimpleButton.TabIndex = 6
        '
        'ProjectsGridControl
        '
        Me.ProjectsGridControl.Location = New System.Drawing.Point(12, 38)
        Me.ProjectsGridControl.MainView = Me.ProjectsGridView
        Me.ProjectsGridControl.Name = "ProjectsGridControl"
        Me.ProjectsGridControl.RepositoryItems.AddRange(New DevExpress.XtraEditors.Repository.RepositoryItem() {Me.repositoryItemLookUpEdit1, Me.repositoryItemTextEdit1})
        Me.ProjectsGridControl.Size = New System.Drawing.Size(667, 219)
        Me.ProjectsGridControl.TabIndex = 5
        Me.ProjectsGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ProjectsGridView})
        '
        'ProjectsGridView
        '
        Me.ProjectsGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.RFCGridColumn, Me.IdProjectGridColumn})
        Me.ProjectsGridView.GridControl = Me.ProjectsGridControl
        Me.ProjectsGridView.Name = "ProjectsGridView"
        Me.ProjectsGridView.NewItemRowText = "Nuevo Proyecto"
        Me.ProjectsGridView.OptionsEditForm.EditFormColumnCount = 1
        Me.ProjectsGridView.OptionsNavigation.EnterMoveNextColumn = True
        Me.ProjectsGridView.OptionsView.ShowGroupPanel = False
        Me.ProjectsGridView.OptionsView.ShowViewCaption = True
        Me.ProjectsGridView.ViewCaption = "Proyectos configurados"
        '
        'RFCGridColumn
        '
        Me.RFCGridColumn.Caption = "RFC Empresa"
        Me.RFCGridColumn.FieldName = "RFC"
        Me.RFCGridColumn.Name = "RFCGridColumn"
        Me.RFCGridColumn.OptionsColumn.AllowEdit = False
        Me.RFCGridColumn.OptionsColumn.ReadOnly = True
        Me.RFCGridColumn.Visible = True
        Me.RFCGridColumn.VisibleIndex = 0
        '
        'IdProjectGridColumn
        '
        Me.IdProjectGridColumn.Caption = "Id Proyecto"
        Me.IdProjectGridColumn.FieldName = "ProjectId"
        Me.IdProjectGridColumn.Name = "IdProjectGridColumn"
        Me.IdProjectGridColumn.OptionsColumn.AllowEdit = False
        Me.IdProjectGridColumn.Visible = True
        Me.IdProjectGridColumn.VisibleIndex = 1
        '
        'repositoryItemLookUpEdit1
        '
        Me.repositoryItemLookUpEdit1.AutoHeight = False
        Me.repositoryItemLookUpEdit1.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.repositoryItemLookUpEdit1.Name = "repositoryItemLookUpEdit1"
        '
        'repositoryItemTextEdit1
        '
        Me.repositoryItemTextEdit1.AutoHeight = False
        Me.repositoryItemTextEdit1.Name = "repositoryItemTextEdit1"
        '
        'LayoutControlGroup2
        '
        Me.LayoutControlGroup2.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup2.GroupBordersVisible = False
        Me.LayoutControlGroup2.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem11, Me.LayoutControlItem17, Me.LayoutControlItem18, Me.LayoutControlItem20, Me.LayoutControlItem21})
        Me.LayoutControlGroup2.Name = "LayoutControlGroup2"
        Me.LayoutControlGroup2.Size = New System.Drawing.Size(774, 269)
        Me.LayoutControlGroup2.TextVisible = False
        '
        'LayoutControlItem11
        '
        Me.LayoutControlItem11.Control = Me.ProjectsGridControl
        Me.LayoutControlItem11.Location = New System.Drawing.Point(0, 26)
        Me.LayoutControlItem11.Name = "LayoutControlItem11"
        Me.LayoutControlItem11.Size = New System.Drawing.Size(671, 223)
        Me.LayoutControlItem11.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem11.TextVisible = False
        '
        'LayoutControlItem17
        '
        Me.LayoutControlItem17.Control = Me.AddProjectSimpleButton
        Me.LayoutControlItem17.Location = New System.Drawing.Point(671, 26)
        Me.LayoutControlItem17.Name = "LayoutControlItem17"
        Me.LayoutControlItem17.Size = New System.Drawing.Size(83, 34)
        Me.LayoutControlItem17.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem17.TextVisible = False
        '
        'LayoutControlItem18
        '
        Me.LayoutControlItem18.Control = Me.RemoveProjectSimpleButton
        Me.LayoutControlItem18.Location = New System.Drawing.Point(671, 60)
        Me.LayoutControlItem18.Name = "LayoutControlItem18"
        Me.LayoutControlItem18.Size = New System.Drawing.Size(83, 189)
        Me.LayoutControlItem18.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem18.TextVisible = False
        '
        'LayoutControlItem20
        '
        Me.LayoutControlItem20.AppearanceItemCaption.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LayoutControlItem20.AppearanceItemCaption.Options.UseForeColor = True
        Me.LayoutControlItem20.Control = Me.AdminEmailTextEdit
        Me.LayoutControlItem20.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem20.Name = "LayoutControlItem20"
        Me.LayoutControlItem20.Size = New System.Drawing.Size(510, 26)
        Me.LayoutControlItem20.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 5, 0, 0)
        Me.LayoutControlItem20.Text = "Admin. Email *"
        Me.LayoutControlItem20.TextSize = New System.Drawing.Size(69, 13)
        '
        'LayoutControlItem21
        '
        Me.LayoutControlItem21.Control = Me.ConfigEmailSimpleButton
        Me.LayoutControlItem21.Location = New System.Drawing.Point(510, 0)
        Me.LayoutControlItem21.Name = "LayoutControlItem21"
        Me.LayoutControlItem21.Size = New System.Drawing.Size(244, 26)
        Me.LayoutControlItem21.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 43, 0, 0)
        Me.LayoutControlItem21.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem21.TextVisible = False
        '
        'LayoutControl3
        '
        Me.LayoutControl3.Controls.Add(Me.CancelSimpleButton)
        Me.LayoutControl3.Controls.Add(Me.OkSimpleButton)
        Me.LayoutControl3.Controls.Add(Me.IdProjectLookUpEdit)
        Me.LayoutControl3.Controls.Add(Me.RFCTextEdit)
        Me.LayoutControl3.Controls.Add(Me.LabelControl2)
        Me.LayoutControl3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl3.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl3.Name = "LayoutControl3"
        Me.LayoutControl3.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Nullable(Of System.Drawing.Rectangle)(New System.Drawing.Rectangle(837, 284, 650, 400))
        Me.LayoutControl3.OptionsView.UseDefaultDragAndDropRendering = False
        Me.LayoutControl3.Root = Me.LayoutControlGroup3
        Me.LayoutControl3.Size = New System.Drawing.Size(774, 116)
        Me.LayoutControl3.TabIndex = 0
        Me.LayoutControl3.Text = "LayoutControl3"
        '
        'CancelSimpleButton
        '
        Me.CancelSimpleButton.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources.Symbol_Delete_12x12
        Me.CancelSimpleButton.Location = New System.Drawing.Point(430, 88)
        Me.CancelSimpleButton.Name = "CancelSimpleButton"
        Me.CancelSimpleButton.Size = New System.Drawing.Size(332, 22)
        Me.CancelSimpleButton.StyleController = Me.LayoutControl3
        ToolTipTitleItem19.Text = "Cancelar"
        ToolTipItem11.LeftIndent = 6
        ToolTipItem11.Text = "Cancela la captura del proyecto."
        ToolTipTitleItem20.LeftIndent = 6
        ToolTipTitleItem20.Text = "RalleNia"
        SuperToolTip11.Items.Add(ToolTipTitleItem19)
        SuperToolTip11.Items.Add(ToolTipItem11)
        SuperToolTip11.Items.Add(ToolTipSeparatorItem2)
        SuperToolTip11.Items.Add(ToolTipTitleItem20)
        Me.CancelSimpleButton.SuperTip = SuperToolTip11
        Me.CancelSimpleButton.TabIndex = 8
        Me.CancelSimpleButton.Text = "Cancelar"
        '
        'OkSimpleButton
        '
        Me.OkSimpleButton.ImageOptions.Image = Global.CancelaNETWinForms.Forms.My.Resources.Resources.Symbol_Check
        Me.OkSimpleButton.Location = New System.Drawing.Point(142, 88)
        Me.OkSimpleButton.Name = "OkSimpleButton"
        Me.OkSimpleButton.Size = New System.Drawing.Size(284, 22)
        Me.OkSimpleButton.StyleController = Me.LayoutControl3
        ToolTipTitleItem21.Text = "Aceptar"
        ToolTipItem12.LeftIndent = 6
        ToolTipItem12.Text = "Agrega en al lista el proyecto capturado."
        ToolTipTitleItem22.LeftIndent = 6
        ToolTipTitleItem22.Text = "RalleNia"
        SuperToolTip12.Items.Add(ToolTipTitleItem21)
        SuperToolTip12.Items.Add(ToolTipItem12)
        SuperToolTip12.Items.Add(ToolTipSeparatorItem3)
        SuperToolTip12.Items.Add(ToolTipTitleItem22)
        Me.OkSimpleButton.SuperTip = SuperToolTip12
        Me.OkSimpleButton.TabIndex = 7
        Me.OkSimpleButton.Text = "Aceptar"
        '
        'IdProjectLookUpEdit
        '
        Me.IdProjectLookUpEdit.Location = New System.Drawing.Point(79, 64)
        Me.IdProjectLookUpEdit.MenuManager = Me.RibbonControl
        Me.IdProjectLookUpEdit.Name = "IdProjectLookUpEdit"
        Me.IdProjectLookUpEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.IdProjectLookUpEdit.Size = New System.Drawing.Size(683, 20)
        Me.IdProjectLookUpEdit.StyleController = Me.LayoutControl3
        ToolTipTitleItem23.Text = "Id Proyecto"
        ToolTipItem13.LeftIndent = 6
        ToolTipItem13.Text = "Seleccione el Id del proyecto correspondiente al RFC capturado."
        ToolTipTitleItem24.LeftIndent = 6
        ToolTipTitleItem24.Text = "RalleNia"
        SuperToolTip13.Items.Add(ToolTipTitleItem23)
        SuperToolTip13.Items.Add(ToolTipItem13)
        SuperToolTip13.Items.Add(ToolTipSeparatorItem4)
        SuperToolTip13.Items.Add(ToolTipTitleItem24)
        Me.IdProjectLookUpEdit.SuperTip = SuperToolTip13
        Me.IdProjectLookUpEdit.TabIndex = 6
        '
        'RFCTextEdit
        '
        Me.RFCTextEdit.Location = New System.Drawing.Point(79, 40)
        Me.RFCTextEdit.MenuManager = Me.RibbonControl
        Me.RFCTextEdit.Name = "RFCTextEdit"
        Me.RFCTextEdit.Size = New System.Drawing.Size(683, 20)
        Me.RFCTextEdit.StyleController = Me.LayoutControl3
        ToolTipTitleItem25.Text = "RFC Empresa"
        ToolTipItem14.LeftIndent = 6
        ToolTipItem14.Text = "Capture el RFC correspondiente de la empresa."
        ToolTipTitleItem26.LeftIndent = 6
        ToolTipTitleItem26.Text = "RalleNia"
        SuperToolTip14.Items.Add(ToolTipTitleItem25)
        SuperToolTip14.Items.Add(ToolTipItem14)
        SuperToolTip14.Items.Add(ToolTipSeparatorItem5)
        SuperToolTip14.Items.Add(ToolTipTitleItem26)
        Me.RFCTextEdit.SuperTip = SuperToolTip14
        Me.RFCTextEdit.TabIndex = 5
        '
        'LabelControl2
        '
        Me.LabelControl2.Appearance.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelControl2.Appearance.Options.UseFont = True
        Me.LabelControl2.Location = New System.Drawing.Point(12, 12)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(107, 14)
        Me.LabelControl2.StyleController = Me.LayoutControl3
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "Captura de datos"
        '
        'LayoutControlGroup3
        '
        Me.LayoutControlGroup3.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.LayoutControlGroup3.GroupBordersVisible = False
        Me.LayoutControlGroup3.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem13, Me.EmptySpaceItem4, Me.LayoutControlItem12, Me.LayoutControlItem14, Me.LayoutControlItem15, Me.LayoutControlItem16, Me.EmptySpaceItem5, Me.EmptySpaceItem6})
        Me.LayoutControlGroup3.Name = "Root"
        Me.LayoutControlGroup3.Size = New System.Drawing.Size(774, 132)
        Me.LayoutControlGroup3.TextVisible = False
        '
        'LayoutControlItem13
        '
        Me.LayoutControlItem13.Control = Me.LabelControl2
        Me.LayoutControlItem13.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem13.Name = "LayoutControlItem13"
        Me.LayoutControlItem13.Size = New System.Drawing.Size(754, 18)
        Me.LayoutControlItem13.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem13.TextVisible = False
        '
        'EmptySpaceItem4
        '
        Me.EmptySpaceItem4.AllowHotTrack = False
        Me.EmptySpaceItem4.Location = New System.Drawing.Point(0, 102)
        Me.EmptySpaceItem4.Name = "EmptySpaceItem4"
        Me.EmptySpaceItem4.Size = New System.Drawing.Size(754, 10)
        Me.EmptySpaceItem4.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem12
        '
        Me.LayoutControlItem12.Control = Me.RFCTextEdit
        Me.LayoutControlItem12.Location = New System.Drawing.Point(0, 28)
        Me.LayoutControlItem12.Name = "LayoutControlItem12"
        Me.LayoutControlItem12.Size = New System.Drawing.Size(754, 24)
        Me.LayoutControlItem12.Text = "RFC Empresa"
        Me.LayoutControlItem12.TextSize = New System.Drawing.Size(64, 13)
        '
        'LayoutControlItem14
        '
        Me.LayoutControlItem14.Control = Me.IdProjectLookUpEdit
        Me.LayoutControlItem14.Location = New System.Drawing.Point(0, 52)
        Me.LayoutControlItem14.Name = "LayoutControlItem14"
        Me.LayoutControlItem14.Size = New System.Drawing.Size(754, 24)
        Me.LayoutControlItem14.Text = "Id Proyecto"
        Me.LayoutControlItem14.TextSize = New System.Drawing.Size(64, 13)
        '
        'LayoutControlItem15
        '
        Me.LayoutControlItem15.Control = Me.OkSimpleButton
        Me.LayoutControlItem15.Location = New System.Drawing.Point(130, 76)
        Me.LayoutControlItem15.Name = "LayoutControlItem15"
        Me.LayoutControlItem15.Size = New System.Drawing.Size(288, 26)
        Me.LayoutControlItem15.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem15.TextVisible = False
        '
        'LayoutControlItem16
        '
        Me.LayoutControlItem16.Control = Me.CancelSimpleButton
        Me.LayoutControlItem16.Location = New System.Drawing.Point(418, 76)
        Me.LayoutControlItem16.Name = "LayoutControlItem16"
        Me.LayoutControlItem16.Size = New System.Drawing.Size(336, 26)
        Me.LayoutControlItem16.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem16.TextVisible = False
        '
        'EmptySpaceItem5
        '
        Me.EmptySpaceItem5.AllowHotTrack = False
        Me.EmptySpaceItem5.Location = New System.Drawing.Point(0, 76)
        Me.EmptySpaceItem5.Name = "EmptySpaceItem5"
        Me.EmptySpaceItem5.Size = New System.Drawing.Size(130, 26)
        Me.EmptySpaceItem5.TextSize = New System.Drawing.Size(0, 0)
        '
        'EmptySpaceItem6
        '
        Me.EmptySpaceItem6.AllowHotTrack = False
        Me.EmptySpaceItem6.Location = New System.Drawing.Point(0, 18)
        Me.EmptySpaceItem6.Name = "EmptySpaceItem6"
        Me.EmptySpaceItem6.Size = New System.Drawing.Size(754, 10)
        Me.EmptySpaceItem6.TextSize = New System.Drawing.Size(0, 0)
        '
        'LargeImageCollection
        '
        Me.LargeImageCollection.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageCollection.ImageStream = CType(resources.GetObject("LargeImageCollection.ImageStream"), DevExpress.Utils.ImageCollectionStreamer)
        Me.LargeImageCollection.Images.SetKeyName(0, "Ribbon_Save_32x32.png")
        '
        'LayoutControlGroup7
        '
        Me.LayoutControlGroup7.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.EmptySpaceItem1, Me.LayoutControlItem22})
        Me.LayoutControlGroup7.Location = New System.Drawing.Point(0, 443)
        Me.LayoutControlGroup7.Name = "LayoutControlGroup7"
        Me.LayoutControlGroup7.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.LayoutControlGroup7.Size = New System.Drawing.Size(425, 48)
        Me.LayoutControlGroup7.Text = "Búsqueda de comprobantes"
        '
        'CancelacionConfigForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(431, 680)
        Me.DescripcionFormulario = "Formulario que permite realizar la configuración general de CancelaNet"
        Me.FechaCreacionFormulario = New Date(2019, 5, 22, 10, 59, 11, 0)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.IconOptions.Icon = CType(resources.GetObject("xCNC100120.IconOptions.Icon"), System.Drawing.Icon)
        Me.IconOptions.ShowIcon = False
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "xCNC100120"
        Me.ProgramadorAutor = "Ing. Juan Pérez"
        Me.ShowInTaskbar = False
        Me.Text = "Configuración General"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemTimeEdit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.UniqueSupplierCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MultipleSelectionCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbPeriodo.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RejectAfterHoursSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RejectPreviousMonthsSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbOrigen.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchForClientCancellationCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SearchForSupplierCancellationCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AfterHourSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ReintentosCSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HoraDiariaTimeEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HorasGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridView1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AutomaticEnabledCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimeIntervalSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AttempsSpinEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RejectByDayLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RejectLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SimpleLabelItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SimpleSeparator1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.XtraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XtraTabControl1.ResumeLayout(False)
        Me.XtraTabPage1.ResumeLayout(False)
        Me.XtraTabPage2.ResumeLayout(False)
        CType(Me.SplitContainerControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainerControl1.ResumeLayout(False)
        CType(Me.LayoutControl2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl2.ResumeLayout(False)
        CType(Me.AdminEmailTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectsGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectsGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repositoryItemLookUpEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.repositoryItemTextEdit1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl3.ResumeLayout(False)
        CType(Me.IdProjectLookUpEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RFCTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LargeImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlGroup7, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
