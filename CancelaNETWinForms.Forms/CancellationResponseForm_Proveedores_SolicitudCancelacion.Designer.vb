<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CancellationResponseForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CancellationResponseForm))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.AceptarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.CancelarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
        Me.DefaultReasonCheckEdit = New DevExpress.XtraEditors.CheckEdit()
        Me.SuppliersComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.CorreosProveedoresTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.MotivoTextBox = New System.Windows.Forms.TextBox()
        Me.SolicitudesGridControl = New DevExpress.XtraGrid.GridControl()
        Me.SolicitudesComprobantesGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.RFCEmisorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FoliNumberGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaSolicitudGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EmisorRazonSocialGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.FechaEmisionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.TotalGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EstatusCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EmailEmisorGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.CorreoAdicionalGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MotivoCancelacionGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.MensajeGridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
        Me.EmailTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.AplicarSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.Root = New DevExpress.XtraLayout.LayoutControlGroup()
        Me.InternalMailLayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.SupplierLayoutControlItem5 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.CorreosProveedores = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem4 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.DefaultReasonLayoutControlItem = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem2 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.EmptySpaceItem3 = New DevExpress.XtraLayout.EmptySpaceItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.DefaultReasonCheckEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SuppliersComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CorreosProveedoresTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SolicitudesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SolicitudesComprobantesGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmailTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InternalMailLayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SupplierLayoutControlItem5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CorreosProveedores, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DefaultReasonLayoutControlItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.AceptarBarButtonItem, Me.CancelarBarButtonItem})
        Me.RibbonControl.MaxItemId = 11
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Far
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(1124, 130)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 130)
        Me.ClientPanel.Size = New System.Drawing.Size(1124, 477)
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
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "General"
        '
        'RibbonPageGroup1
        '
        Me.RibbonPageGroup1.ItemLinks.Add(Me.AceptarBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.CancelarBarButtonItem)
        Me.RibbonPageGroup1.Name = "RibbonPageGroup1"
        Me.RibbonPageGroup1.Text = "Opciones"
        '
        'AceptarBarButtonItem
        '
        Me.AceptarBarButtonItem.Caption = "Confirmar"
        Me.AceptarBarButtonItem.Id = 9
        Me.AceptarBarButtonItem.ImageOptions.Image = CType(resources.GetObject("AceptarBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.AceptarBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("AceptarBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.AceptarBarButtonItem.Name = "AceptarBarButtonItem"
        Me.AceptarBarButtonItem.RibbonStyle = DevExpress.XtraBars.Ribbon.RibbonItemStyles.Large
        '
        'CancelarBarButtonItem
        '
        Me.CancelarBarButtonItem.Caption = "Cancelar"
        Me.CancelarBarButtonItem.Id = 10
        Me.CancelarBarButtonItem.ImageOptions.Image = CType(resources.GetObject("CancelarBarButtonItem.ImageOptions.Image"), System.Drawing.Image)
        Me.CancelarBarButtonItem.ImageOptions.LargeImage = CType(resources.GetObject("CancelarBarButtonItem.ImageOptions.LargeImage"), System.Drawing.Image)
        Me.CancelarBarButtonItem.Name = "CancelarBarButtonItem"
        Me.CancelarBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.DefaultReasonCheckEdit)
        Me.LayoutControl1.Controls.Add(Me.SuppliersComboBoxEdit)
        Me.LayoutControl1.Controls.Add(Me.CorreosProveedoresTextEdit)
        Me.LayoutControl1.Controls.Add(Me.MotivoTextBox)
        Me.LayoutControl1.Controls.Add(Me.SolicitudesGridControl)
        Me.LayoutControl1.Controls.Add(Me.EmailTextEdit)
        Me.LayoutControl1.Controls.Add(Me.AplicarSimpleButton)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(654, 640, 650, 400)
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(1124, 477)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'DefaultReasonCheckEdit
        '
        Me.DefaultReasonCheckEdit.Location = New System.Drawing.Point(732, 26)
        Me.DefaultReasonCheckEdit.MenuManager = Me.RibbonControl
        Me.DefaultReasonCheckEdit.Name = "DefaultReasonCheckEdit"
        Me.DefaultReasonCheckEdit.Properties.Caption = "Default"
        Me.DefaultReasonCheckEdit.Size = New System.Drawing.Size(390, 19)
        Me.DefaultReasonCheckEdit.StyleController = Me.LayoutControl1
        Me.DefaultReasonCheckEdit.TabIndex = 11
        '
        'SuppliersComboBoxEdit
        '
        Me.SuppliersComboBoxEdit.Location = New System.Drawing.Point(131, 2)
        Me.SuppliersComboBoxEdit.MenuManager = Me.RibbonControl
        Me.SuppliersComboBoxEdit.Name = "SuppliersComboBoxEdit"
        Me.SuppliersComboBoxEdit.Properties.AllowDropDownWhenReadOnly = DevExpress.Utils.DefaultBoolean.[False]
        Me.SuppliersComboBoxEdit.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.SuppliersComboBoxEdit.Properties.HighlightedItemStyle = DevExpress.XtraEditors.HighlightStyle.Skinned
        Me.SuppliersComboBoxEdit.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.SuppliersComboBoxEdit.Size = New System.Drawing.Size(597, 20)
        Me.SuppliersComboBoxEdit.StyleController = Me.LayoutControl1
        Me.SuppliersComboBoxEdit.TabIndex = 10
        '
        'CorreosProveedoresTextEdit
        '
        Me.CorreosProveedoresTextEdit.Location = New System.Drawing.Point(131, 55)
        Me.CorreosProveedoresTextEdit.MenuManager = Me.RibbonControl
        Me.CorreosProveedoresTextEdit.Name = "CorreosProveedoresTextEdit"
        Me.CorreosProveedoresTextEdit.Size = New System.Drawing.Size(597, 20)
        Me.CorreosProveedoresTextEdit.StyleController = Me.LayoutControl1
        Me.CorreosProveedoresTextEdit.TabIndex = 9
        '
        'MotivoTextBox
        '
        Me.MotivoTextBox.Location = New System.Drawing.Point(131, 26)
        Me.MotivoTextBox.Multiline = True
        Me.MotivoTextBox.Name = "MotivoTextBox"
        Me.MotivoTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.MotivoTextBox.Size = New System.Drawing.Size(597, 25)
        Me.MotivoTextBox.TabIndex = 8
        '
        'SolicitudesGridControl
        '
        Me.SolicitudesGridControl.Location = New System.Drawing.Point(2, 129)
        Me.SolicitudesGridControl.MainView = Me.SolicitudesComprobantesGridView
        Me.SolicitudesGridControl.MenuManager = Me.RibbonControl
        Me.SolicitudesGridControl.Name = "SolicitudesGridControl"
        Me.SolicitudesGridControl.Size = New System.Drawing.Size(1120, 346)
        Me.SolicitudesGridControl.TabIndex = 7
        Me.SolicitudesGridControl.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.SolicitudesComprobantesGridView})
        '
        'SolicitudesComprobantesGridView
        '
        Me.SolicitudesComprobantesGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.RFCEmisorGridColumn, Me.FoliNumberGridColumn, Me.FechaSolicitudGridColumn, Me.EmisorRazonSocialGridColumn, Me.FechaEmisionGridColumn, Me.TotalGridColumn, Me.EstatusCancelacionGridColumn, Me.EmailEmisorGridColumn, Me.CorreoAdicionalGridColumn, Me.MotivoCancelacionGridColumn, Me.MensajeGridColumn})
        Me.SolicitudesComprobantesGridView.GridControl = Me.SolicitudesGridControl
        Me.SolicitudesComprobantesGridView.GroupCount = 1
        Me.SolicitudesComprobantesGridView.Name = "SolicitudesComprobantesGridView"
        Me.SolicitudesComprobantesGridView.OptionsView.AutoCalcPreviewLineCount = True
        Me.SolicitudesComprobantesGridView.OptionsView.ColumnAutoWidth = False
        Me.SolicitudesComprobantesGridView.OptionsView.ShowPreview = True
        Me.SolicitudesComprobantesGridView.OptionsView.ShowViewCaption = True
        Me.SolicitudesComprobantesGridView.PreviewFieldName = "Mensaje"
        Me.SolicitudesComprobantesGridView.SortInfo.AddRange(New DevExpress.XtraGrid.Columns.GridColumnSortInfo() {New DevExpress.XtraGrid.Columns.GridColumnSortInfo(Me.RFCEmisorGridColumn, DevExpress.Data.ColumnSortOrder.Ascending)})
        Me.SolicitudesComprobantesGridView.ViewCaption = "Solicitudes de cancelación"
        '
        'RFCEmisorGridColumn
        '
        Me.RFCEmisorGridColumn.Caption = "RFC Emisor"
        Me.RFCEmisorGridColumn.FieldName = "RFCEmisor"
        Me.RFCEmisorGridColumn.Name = "RFCEmisorGridColumn"
        Me.RFCEmisorGridColumn.Visible = True
        Me.RFCEmisorGridColumn.VisibleIndex = 0
        '
        'FoliNumberGridColumn
        '
        Me.FoliNumberGridColumn.Caption = "Folio Fiscal"
        Me.FoliNumberGridColumn.FieldName = "UUID"
        Me.FoliNumberGridColumn.Name = "FoliNumberGridColumn"
        Me.FoliNumberGridColumn.OptionsColumn.AllowEdit = False
        Me.FoliNumberGridColumn.Visible = True
        Me.FoliNumberGridColumn.VisibleIndex = 0
        '
        'FechaSolicitudGridColumn
        '
        Me.FechaSolicitudGridColumn.Caption = "Fecha de Solicitud"
        Me.FechaSolicitudGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaSolicitudGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaSolicitudGridColumn.FieldName = "FechaSolicitud"
        Me.FechaSolicitudGridColumn.Name = "FechaSolicitudGridColumn"
        Me.FechaSolicitudGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaSolicitudGridColumn.Visible = True
        Me.FechaSolicitudGridColumn.VisibleIndex = 1
        '
        'EmisorRazonSocialGridColumn
        '
        Me.EmisorRazonSocialGridColumn.Caption = "Razón Social Emisor"
        Me.EmisorRazonSocialGridColumn.FieldName = "EmisorRazonSocial"
        Me.EmisorRazonSocialGridColumn.Name = "EmisorRazonSocialGridColumn"
        Me.EmisorRazonSocialGridColumn.OptionsColumn.AllowEdit = False
        Me.EmisorRazonSocialGridColumn.Visible = True
        Me.EmisorRazonSocialGridColumn.VisibleIndex = 2
        '
        'FechaEmisionGridColumn
        '
        Me.FechaEmisionGridColumn.Caption = "Fecha de emision"
        Me.FechaEmisionGridColumn.DisplayFormat.FormatString = "g"
        Me.FechaEmisionGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.DateTime
        Me.FechaEmisionGridColumn.FieldName = "FechaEmision"
        Me.FechaEmisionGridColumn.Name = "FechaEmisionGridColumn"
        Me.FechaEmisionGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaEmisionGridColumn.Visible = True
        Me.FechaEmisionGridColumn.VisibleIndex = 3
        '
        'TotalGridColumn
        '
        Me.TotalGridColumn.Caption = "Total"
        Me.TotalGridColumn.DisplayFormat.FormatString = "{0:C2}"
        Me.TotalGridColumn.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
        Me.TotalGridColumn.FieldName = "Total"
        Me.TotalGridColumn.Name = "TotalGridColumn"
        Me.TotalGridColumn.OptionsColumn.AllowEdit = False
        Me.TotalGridColumn.Visible = True
        Me.TotalGridColumn.VisibleIndex = 4
        '
        'EstatusCancelacionGridColumn
        '
        Me.EstatusCancelacionGridColumn.Caption = "Estatus de Cancelación"
        Me.EstatusCancelacionGridColumn.FieldName = "EstatusCancelacion"
        Me.EstatusCancelacionGridColumn.Name = "EstatusCancelacionGridColumn"
        Me.EstatusCancelacionGridColumn.OptionsColumn.AllowEdit = False
        Me.EstatusCancelacionGridColumn.Visible = True
        Me.EstatusCancelacionGridColumn.VisibleIndex = 5
        '
        'EmailEmisorGridColumn
        '
        Me.EmailEmisorGridColumn.Caption = "Correo del Proveedor"
        Me.EmailEmisorGridColumn.FieldName = "EmailEmisor"
        Me.EmailEmisorGridColumn.Name = "EmailEmisorGridColumn"
        Me.EmailEmisorGridColumn.Visible = True
        Me.EmailEmisorGridColumn.VisibleIndex = 6
        '
        'CorreoAdicionalGridColumn
        '
        Me.CorreoAdicionalGridColumn.Caption = "Correo Interno"
        Me.CorreoAdicionalGridColumn.FieldName = "CorreoInterno"
        Me.CorreoAdicionalGridColumn.Name = "CorreoAdicionalGridColumn"
        '
        'MotivoCancelacionGridColumn
        '
        Me.MotivoCancelacionGridColumn.Caption = "Motivo de cancelación"
        Me.MotivoCancelacionGridColumn.FieldName = "MotivoCancelacion"
        Me.MotivoCancelacionGridColumn.Name = "MotivoCancelacionGridColumn"
        Me.MotivoCancelacionGridColumn.Visible = True
        Me.MotivoCancelacionGridColumn.VisibleIndex = 7
        '
        'MensajeGridColumn
        '
        Me.MensajeGridColumn.Caption = "Mensaje"
        Me.MensajeGridColumn.FieldName = "Mensaje"
        Me.MensajeGridColumn.Name = "MensajeGridColumn"
        '
        'EmailTextEdit
        '
        Me.EmailTextEdit.Location = New System.Drawing.Point(131, 79)
        Me.EmailTextEdit.MenuManager = Me.RibbonControl
        Me.EmailTextEdit.Name = "EmailTextEdit"
        Me.EmailTextEdit.Size = New System.Drawing.Size(597, 20)
        Me.EmailTextEdit.StyleController = Me.LayoutControl1
        Me.EmailTextEdit.TabIndex = 5
        '
        'AplicarSimpleButton
        '
        Me.AplicarSimpleButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AplicarSimpleButton.ImageOptions.Image = My.Resources.Resources.Symbol_Check
        Me.AplicarSimpleButton.Location = New System.Drawing.Point(634, 103)
        Me.AplicarSimpleButton.Name = "AplicarSimpleButton"
        Me.AplicarSimpleButton.Size = New System.Drawing.Size(94, 22)
        Me.AplicarSimpleButton.StyleController = Me.LayoutControl1
        Me.AplicarSimpleButton.TabIndex = 6
        Me.AplicarSimpleButton.Text = "Aplicar"
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.InternalMailLayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.EmptySpaceItem1, Me.LayoutControlItem1, Me.SupplierLayoutControlItem5, Me.CorreosProveedores, Me.EmptySpaceItem4, Me.DefaultReasonLayoutControlItem, Me.EmptySpaceItem2})
        Me.Root.Name = "Root"
        Me.Root.Padding = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 0)
        Me.Root.Size = New System.Drawing.Size(1124, 477)
        Me.Root.TextVisible = False
        '
        'InternalMailLayoutControlItem2
        '
        Me.InternalMailLayoutControlItem2.AppearanceItemCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.InternalMailLayoutControlItem2.AppearanceItemCaption.ForeColor = System.Drawing.Color.Black
        Me.InternalMailLayoutControlItem2.AppearanceItemCaption.Options.UseFont = True
        Me.InternalMailLayoutControlItem2.AppearanceItemCaption.Options.UseForeColor = True
        Me.InternalMailLayoutControlItem2.AppearanceItemCaption.Options.UseTextOptions = True
        Me.InternalMailLayoutControlItem2.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.InternalMailLayoutControlItem2.Control = Me.EmailTextEdit
        Me.InternalMailLayoutControlItem2.Location = New System.Drawing.Point(0, 77)
        Me.InternalMailLayoutControlItem2.Name = "InternalMailLayoutControlItem2"
        Me.InternalMailLayoutControlItem2.Size = New System.Drawing.Size(730, 24)
        Me.InternalMailLayoutControlItem2.Text = "Correo(s) a notificar"
        Me.InternalMailLayoutControlItem2.TextSize = New System.Drawing.Size(126, 13)
        Me.InternalMailLayoutControlItem2.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.AplicarSimpleButton
        Me.LayoutControlItem3.Location = New System.Drawing.Point(632, 101)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(98, 26)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.SolicitudesGridControl
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 127)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(1124, 350)
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 101)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(632, 26)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.AppearanceItemCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LayoutControlItem1.AppearanceItemCaption.ForeColor = System.Drawing.Color.Red
        Me.LayoutControlItem1.AppearanceItemCaption.Options.UseFont = True
        Me.LayoutControlItem1.AppearanceItemCaption.Options.UseForeColor = True
        Me.LayoutControlItem1.AppearanceItemCaption.Options.UseTextOptions = True
        Me.LayoutControlItem1.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.LayoutControlItem1.Control = Me.MotivoTextBox
        Me.LayoutControlItem1.CustomizationFormText = "LayoutControlItem1"
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 24)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(730, 29)
        Me.LayoutControlItem1.Text = "Motivo de Cancelación"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(126, 13)
        '
        'SupplierLayoutControlItem5
        '
        Me.SupplierLayoutControlItem5.AppearanceItemCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.SupplierLayoutControlItem5.AppearanceItemCaption.ForeColor = System.Drawing.Color.Red
        Me.SupplierLayoutControlItem5.AppearanceItemCaption.Options.UseFont = True
        Me.SupplierLayoutControlItem5.AppearanceItemCaption.Options.UseForeColor = True
        Me.SupplierLayoutControlItem5.AppearanceItemCaption.Options.UseTextOptions = True
        Me.SupplierLayoutControlItem5.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.SupplierLayoutControlItem5.Control = Me.SuppliersComboBoxEdit
        Me.SupplierLayoutControlItem5.Location = New System.Drawing.Point(0, 0)
        Me.SupplierLayoutControlItem5.Name = "SupplierLayoutControlItem5"
        Me.SupplierLayoutControlItem5.Size = New System.Drawing.Size(730, 24)
        Me.SupplierLayoutControlItem5.Text = "Proveedor"
        Me.SupplierLayoutControlItem5.TextSize = New System.Drawing.Size(126, 13)
        '
        'CorreosProveedores
        '
        Me.CorreosProveedores.AppearanceItemCaption.Options.UseTextOptions = True
        Me.CorreosProveedores.AppearanceItemCaption.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far
        Me.CorreosProveedores.Control = Me.CorreosProveedoresTextEdit
        Me.CorreosProveedores.Location = New System.Drawing.Point(0, 53)
        Me.CorreosProveedores.Name = "CorreosProveedores"
        Me.CorreosProveedores.Size = New System.Drawing.Size(730, 24)
        Me.CorreosProveedores.Text = "Correo del Proveedor"
        Me.CorreosProveedores.TextSize = New System.Drawing.Size(126, 13)
        '
        'EmptySpaceItem4
        '
        Me.EmptySpaceItem4.AllowHotTrack = False
        Me.EmptySpaceItem4.Location = New System.Drawing.Point(730, 47)
        Me.EmptySpaceItem4.Name = "EmptySpaceItem4"
        Me.EmptySpaceItem4.Size = New System.Drawing.Size(394, 80)
        Me.EmptySpaceItem4.TextSize = New System.Drawing.Size(0, 0)
        '
        'DefaultReasonLayoutControlItem
        '
        Me.DefaultReasonLayoutControlItem.Control = Me.DefaultReasonCheckEdit
        Me.DefaultReasonLayoutControlItem.Location = New System.Drawing.Point(730, 24)
        Me.DefaultReasonLayoutControlItem.Name = "DefaultReasonLayoutControlItem"
        Me.DefaultReasonLayoutControlItem.Size = New System.Drawing.Size(394, 23)
        Me.DefaultReasonLayoutControlItem.TextSize = New System.Drawing.Size(0, 0)
        Me.DefaultReasonLayoutControlItem.TextVisible = False
        Me.DefaultReasonLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        '
        'EmptySpaceItem2
        '
        Me.EmptySpaceItem2.AllowHotTrack = False
        Me.EmptySpaceItem2.Location = New System.Drawing.Point(730, 0)
        Me.EmptySpaceItem2.Name = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Size = New System.Drawing.Size(394, 24)
        Me.EmptySpaceItem2.TextSize = New System.Drawing.Size(0, 0)
        '
        'EmptySpaceItem3
        '
        Me.EmptySpaceItem3.AllowHotTrack = False
        Me.EmptySpaceItem3.Location = New System.Drawing.Point(0, 0)
        Me.EmptySpaceItem3.Name = "EmptySpaceItem3"
        Me.EmptySpaceItem3.Size = New System.Drawing.Size(0, 0)
        Me.EmptySpaceItem3.TextSize = New System.Drawing.Size(0, 0)
        '
        'CancellationResponseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1124, 638)
        Me.DescripcionFormulario = "Permite agregar comentarios y correo del proveedor"
        Me.FechaCreacionFormulario = New Date(2021, 2, 9, 19, 21, 29, 0)
        Me.IconOptions.Icon = CType(resources.GetObject("xCNP140011.IconOptions.Icon"), System.Drawing.Icon)
        Me.IconOptions.ShowIcon = False
        Me.KeyPreview = True
        Me.Name = "xCNP140011"
        Me.ProgramadorAutor = "Ing. Luis Romero Vega"
        Me.Text = "Respuesta de Cancelación"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.DefaultReasonCheckEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SuppliersComboBoxEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CorreosProveedoresTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SolicitudesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SolicitudesComprobantesGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmailTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InternalMailLayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SupplierLayoutControlItem5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CorreosProveedores, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DefaultReasonLayoutControlItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents AceptarBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LayoutControl1 As DevExpress.XtraLayout.LayoutControl
    Friend WithEvents EmailTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents AplicarSimpleButton As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents Root As DevExpress.XtraLayout.LayoutControlGroup
    Friend WithEvents InternalMailLayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents LayoutControlItem3 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents SolicitudesGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents SolicitudesComprobantesGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents FoliNumberGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaSolicitudGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EmisorRazonSocialGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaEmisionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents TotalGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EstatusCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents EmailEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MotivoCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents LayoutControlItem4 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem1 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents RFCEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MotivoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents CancelarBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CorreoAdicionalGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MensajeGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CorreosProveedoresTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CorreosProveedores As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents SuppliersComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents SupplierLayoutControlItem5 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem4 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents EmptySpaceItem3 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents DefaultReasonCheckEdit As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DefaultReasonLayoutControlItem As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents EmptySpaceItem2 As DevExpress.XtraLayout.EmptySpaceItem
End Class
