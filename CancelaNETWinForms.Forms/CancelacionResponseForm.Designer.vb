<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class CancelacionResponseForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CancelacionResponseForm))
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.AceptarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.CancelarBarButtonItem = New DevExpress.XtraBars.BarButtonItem()
        Me.LayoutControl1 = New DevExpress.XtraLayout.LayoutControl()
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
        Me.LayoutControlItem2 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem3 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.LayoutControlItem4 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.EmptySpaceItem1 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.EmptySpaceItem2 = New DevExpress.XtraLayout.EmptySpaceItem()
        Me.LayoutControlItem1 = New DevExpress.XtraLayout.LayoutControlItem()
        Me.CorreosProveedoresTextEdit = New DevExpress.XtraEditors.TextEdit()
        Me.CorreosProveedores = New DevExpress.XtraLayout.LayoutControlItem()
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClientPanel.SuspendLayout()
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.LayoutControl1.SuspendLayout()
        CType(Me.SolicitudesGridControl, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SolicitudesComprobantesGridView, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmailTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CorreosProveedoresTextEdit.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CorreosProveedores, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'RibbonControl
        '
        Me.RibbonControl.ApplicationButtonImageOptions.Image = CType(resources.GetObject("RibbonControl.ApplicationButtonImageOptions.Image"), System.Drawing.Image)
        Me.RibbonControl.ExpandCollapseItem.Id = 0
        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.AceptarBarButtonItem, Me.CancelarBarButtonItem})
        Me.RibbonControl.MaxItemId = 11
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonControl.SearchEditItem.Alignment = DevExpress.XtraBars.BarItemLinkAlignment.Right
        Me.RibbonControl.SearchEditItem.EditWidth = 150
        Me.RibbonControl.SearchEditItem.Id = -5000
        Me.RibbonControl.SearchEditItem.ImageOptions.AllowGlyphSkinning = DevExpress.Utils.DefaultBoolean.[True]
        Me.RibbonControl.Size = New System.Drawing.Size(835, 141)
        Me.RibbonControl.Toolbar.ShowCustomizeItem = False
        '
        'ClientPanel
        '
        Me.ClientPanel.Controls.Add(Me.LayoutControl1)
        Me.ClientPanel.Location = New System.Drawing.Point(0, 141)
        Me.ClientPanel.Size = New System.Drawing.Size(835, 473)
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
        Me.AceptarBarButtonItem.Caption = "Aceptar"
        Me.AceptarBarButtonItem.Id = 9
        Me.AceptarBarButtonItem.ImageOptions.Image = My.Resources.Resources.Symbol_Check_2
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
        '
        'LayoutControl1
        '
        Me.LayoutControl1.Controls.Add(Me.CorreosProveedoresTextEdit)
        Me.LayoutControl1.Controls.Add(Me.MotivoTextBox)
        Me.LayoutControl1.Controls.Add(Me.SolicitudesGridControl)
        Me.LayoutControl1.Controls.Add(Me.EmailTextEdit)
        Me.LayoutControl1.Controls.Add(Me.AplicarSimpleButton)
        Me.LayoutControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutControl1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControl1.Name = "LayoutControl1"
        Me.LayoutControl1.OptionsCustomizationForm.DesignTimeCustomizationFormPositionAndSize = New System.Drawing.Rectangle(716, 89, 650, 400)
        Me.LayoutControl1.Root = Me.Root
        Me.LayoutControl1.Size = New System.Drawing.Size(835, 473)
        Me.LayoutControl1.TabIndex = 0
        Me.LayoutControl1.Text = "LayoutControl1"
        '
        'MotivoTextBox
        '
        Me.MotivoTextBox.Location = New System.Drawing.Point(148, 12)
        Me.MotivoTextBox.Multiline = True
        Me.MotivoTextBox.Name = "MotivoTextBox"
        Me.MotivoTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.MotivoTextBox.Size = New System.Drawing.Size(675, 44)
        Me.MotivoTextBox.TabIndex = 8
        '
        'SolicitudesGridControl
        '
        Me.SolicitudesGridControl.Location = New System.Drawing.Point(12, 153)
        Me.SolicitudesGridControl.MainView = Me.SolicitudesComprobantesGridView
        Me.SolicitudesGridControl.MenuManager = Me.RibbonControl
        Me.SolicitudesGridControl.Name = "SolicitudesGridControl"
        Me.SolicitudesGridControl.Size = New System.Drawing.Size(811, 308)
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
        Me.FechaEmisionGridColumn.Caption = "Fecha de Emisión"
        Me.FechaEmisionGridColumn.FieldName = "FechaEmision"
        Me.FechaEmisionGridColumn.Name = "FechaEmisionGridColumn"
        Me.FechaEmisionGridColumn.OptionsColumn.AllowEdit = False
        Me.FechaEmisionGridColumn.Visible = True
        Me.FechaEmisionGridColumn.VisibleIndex = 3
        '
        'TotalGridColumn
        '
        Me.TotalGridColumn.Caption = "Total"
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
        Me.CorreoAdicionalGridColumn.Visible = True
        Me.CorreoAdicionalGridColumn.VisibleIndex = 7
        '
        'MotivoCancelacionGridColumn
        '
        Me.MotivoCancelacionGridColumn.Caption = "Motivo de cancelación"
        Me.MotivoCancelacionGridColumn.FieldName = "MotivoCancelacion"
        Me.MotivoCancelacionGridColumn.Name = "MotivoCancelacionGridColumn"
        Me.MotivoCancelacionGridColumn.Visible = True
        Me.MotivoCancelacionGridColumn.VisibleIndex = 8
        '
        'MensajeGridColumn
        '
        Me.MensajeGridColumn.Caption = "Mensaje"
        Me.MensajeGridColumn.FieldName = "Mensaje"
        Me.MensajeGridColumn.Name = "MensajeGridColumn"
        '
        'EmailTextEdit
        '
        Me.EmailTextEdit.Location = New System.Drawing.Point(148, 60)
        Me.EmailTextEdit.MenuManager = Me.RibbonControl
        Me.EmailTextEdit.Name = "EmailTextEdit"
        Me.EmailTextEdit.Size = New System.Drawing.Size(675, 20)
        Me.EmailTextEdit.StyleController = Me.LayoutControl1
        Me.EmailTextEdit.TabIndex = 5
        '
        'AplicarSimpleButton
        '
        Me.AplicarSimpleButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AplicarSimpleButton.ImageOptions.Image = My.Resources.Resources.Symbol_Check
        Me.AplicarSimpleButton.Location = New System.Drawing.Point(608, 108)
        Me.AplicarSimpleButton.Name = "AplicarSimpleButton"
        Me.AplicarSimpleButton.Size = New System.Drawing.Size(215, 22)
        Me.AplicarSimpleButton.StyleController = Me.LayoutControl1
        Me.AplicarSimpleButton.TabIndex = 6
        Me.AplicarSimpleButton.Text = "Aplicar a todo"
        '
        'Root
        '
        Me.Root.EnableIndentsWithoutBorders = DevExpress.Utils.DefaultBoolean.[True]
        Me.Root.GroupBordersVisible = False
        Me.Root.Items.AddRange(New DevExpress.XtraLayout.BaseLayoutItem() {Me.LayoutControlItem2, Me.LayoutControlItem3, Me.LayoutControlItem4, Me.EmptySpaceItem1, Me.EmptySpaceItem2, Me.LayoutControlItem1, Me.CorreosProveedores})
        Me.Root.Name = "Root"
        Me.Root.Size = New System.Drawing.Size(835, 473)
        Me.Root.TextVisible = False
        '
        'LayoutControlItem2
        '
        Me.LayoutControlItem2.AppearanceItemCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LayoutControlItem2.AppearanceItemCaption.ForeColor = System.Drawing.Color.Black
        Me.LayoutControlItem2.AppearanceItemCaption.Options.UseFont = True
        Me.LayoutControlItem2.AppearanceItemCaption.Options.UseForeColor = True
        Me.LayoutControlItem2.Control = Me.EmailTextEdit
        Me.LayoutControlItem2.Location = New System.Drawing.Point(0, 48)
        Me.LayoutControlItem2.Name = "LayoutControlItem2"
        Me.LayoutControlItem2.Size = New System.Drawing.Size(815, 24)
        Me.LayoutControlItem2.Text = "Correo(s) a notificar"
        Me.LayoutControlItem2.TextSize = New System.Drawing.Size(133, 13)
        '
        'LayoutControlItem3
        '
        Me.LayoutControlItem3.Control = Me.AplicarSimpleButton
        Me.LayoutControlItem3.Location = New System.Drawing.Point(596, 96)
        Me.LayoutControlItem3.Name = "LayoutControlItem3"
        Me.LayoutControlItem3.Size = New System.Drawing.Size(219, 26)
        Me.LayoutControlItem3.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem3.TextVisible = False
        '
        'LayoutControlItem4
        '
        Me.LayoutControlItem4.Control = Me.SolicitudesGridControl
        Me.LayoutControlItem4.Location = New System.Drawing.Point(0, 141)
        Me.LayoutControlItem4.Name = "LayoutControlItem4"
        Me.LayoutControlItem4.Size = New System.Drawing.Size(815, 312)
        Me.LayoutControlItem4.TextSize = New System.Drawing.Size(0, 0)
        Me.LayoutControlItem4.TextVisible = False
        '
        'EmptySpaceItem1
        '
        Me.EmptySpaceItem1.AllowHotTrack = False
        Me.EmptySpaceItem1.Location = New System.Drawing.Point(0, 96)
        Me.EmptySpaceItem1.Name = "EmptySpaceItem1"
        Me.EmptySpaceItem1.Size = New System.Drawing.Size(596, 26)
        Me.EmptySpaceItem1.TextSize = New System.Drawing.Size(0, 0)
        '
        'EmptySpaceItem2
        '
        Me.EmptySpaceItem2.AllowHotTrack = False
        Me.EmptySpaceItem2.Location = New System.Drawing.Point(0, 122)
        Me.EmptySpaceItem2.Name = "EmptySpaceItem2"
        Me.EmptySpaceItem2.Size = New System.Drawing.Size(815, 19)
        Me.EmptySpaceItem2.TextSize = New System.Drawing.Size(0, 0)
        '
        'LayoutControlItem1
        '
        Me.LayoutControlItem1.AppearanceItemCaption.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.LayoutControlItem1.AppearanceItemCaption.ForeColor = System.Drawing.Color.Red
        Me.LayoutControlItem1.AppearanceItemCaption.Options.UseFont = True
        Me.LayoutControlItem1.AppearanceItemCaption.Options.UseForeColor = True
        Me.LayoutControlItem1.Control = Me.MotivoTextBox
        Me.LayoutControlItem1.CustomizationFormText = "LayoutControlItem1"
        Me.LayoutControlItem1.Location = New System.Drawing.Point(0, 0)
        Me.LayoutControlItem1.Name = "LayoutControlItem1"
        Me.LayoutControlItem1.Size = New System.Drawing.Size(815, 48)
        Me.LayoutControlItem1.Text = "Motivo de Cancelación"
        Me.LayoutControlItem1.TextSize = New System.Drawing.Size(133, 13)
        '
        'CorreosProveedoresTextEdit
        '
        Me.CorreosProveedoresTextEdit.Location = New System.Drawing.Point(148, 84)
        Me.CorreosProveedoresTextEdit.MenuManager = Me.RibbonControl
        Me.CorreosProveedoresTextEdit.Name = "CorreosProveedoresTextEdit"
        Me.CorreosProveedoresTextEdit.Size = New System.Drawing.Size(675, 20)
        Me.CorreosProveedoresTextEdit.StyleController = Me.LayoutControl1
        Me.CorreosProveedoresTextEdit.TabIndex = 9
        '
        'CorreosProveedores
        '
        Me.CorreosProveedores.Control = Me.CorreosProveedoresTextEdit
        Me.CorreosProveedores.Location = New System.Drawing.Point(0, 72)
        Me.CorreosProveedores.Name = "CorreosProveedores"
        Me.CorreosProveedores.Size = New System.Drawing.Size(815, 24)
        Me.CorreosProveedores.Text = "Correo(s) de Proveedor(es)"
        Me.CorreosProveedores.TextSize = New System.Drawing.Size(133, 13)
        '
        'CancelacionResponseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(835, 638)
        Me.DescripcionFormulario = "Permite agregar comentarios y correo del proveedor"
        Me.FechaCreacionFormulario = New Date(2021, 2, 9, 19, 21, 29, 0)
        Me.IconOptions.Icon = CType(resources.GetObject("xCNP140010.IconOptions.Icon"), System.Drawing.Icon)
        Me.IconOptions.ShowIcon = False
        Me.KeyPreview = True
        Me.Name = "CancelacionResponseForm"
        Me.ProgramadorAutor = "Ing. Juan Pérez"
        Me.Text = "Respuesta de Cancelación"
        CType(Me.RibbonControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ClientPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClientPanel.ResumeLayout(False)
        CType(Me.GeneralSmallImageCollection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RepositoryItemProgressBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.LayoutControl1.ResumeLayout(False)
        CType(Me.SolicitudesGridControl, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SolicitudesComprobantesGridView, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmailTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Root, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EmptySpaceItem2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayoutControlItem1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CorreosProveedoresTextEdit.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CorreosProveedores, System.ComponentModel.ISupportInitialize).EndInit()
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
    Friend WithEvents LayoutControlItem2 As DevExpress.XtraLayout.LayoutControlItem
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
    Friend WithEvents EmptySpaceItem2 As DevExpress.XtraLayout.EmptySpaceItem
    Friend WithEvents RFCEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MotivoTextBox As System.Windows.Forms.TextBox
    Friend WithEvents LayoutControlItem1 As DevExpress.XtraLayout.LayoutControlItem
    Friend WithEvents CancelarBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents CorreoAdicionalGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents MensajeGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents CorreosProveedoresTextEdit As DevExpress.XtraEditors.TextEdit
    Friend WithEvents CorreosProveedores As DevExpress.XtraLayout.LayoutControlItem
End Class
