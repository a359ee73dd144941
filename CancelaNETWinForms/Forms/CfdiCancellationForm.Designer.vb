Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.Complementos.Pagos
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

Namespace Forms
''' <summary>
''' The controls and fields of CfdiCancellationForm (PCANC / code xCNP190010, "Facturas emitidas a
''' clientes"), whose designer file is not in the tree: written from what its three code files name.
''' Its handlers carry no Handles clause, so they are wired here to the controls they name.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class CfdiCancellationForm

    Friend WithEvents RibbonPage1 As DevExpress.XtraBars.Ribbon.RibbonPage
    Friend WithEvents RibbonPageGroup1 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents RibbonPageGroup2 As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents CancelBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents PendingCancellationsBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents VerXMLBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents VerPrintFormatBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents DownloadXMLBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents DownloadPDFBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FilterBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents SearchBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents ExportExcelBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FilterPanel As DevExpress.XtraEditors.PanelControl
    Friend WithEvents MonthComboBoxEdit As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents OrigenlabelControl As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PagosGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents NotasDeCreditoGridView As DevExpress.XtraGrid.Views.Grid.GridView

    ' Fields the code files use and declare nowhere.
    Private CallBack As CLS_BackgroundCallBack
    Private LoadingSplash As CTRL_LoadingSplash
    Private ReportNameGenericPayments As String
    Private ReportBal As New CLS_ReportBAL
    Private ReportInfo As CLS_ReportInfo
    Private PagosBAL As LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_ComplementosPagosBAL
    Private FieldsMaestra As CLS_gMaestraInfo.FieldNames
    Private FieldsPago As CLS_Pago.FieldNames
    Private FieldsDocto As CLS_DoctoRelacionado.FieldNames
    Private FieldsComprobante As CLS_gComprobanteInfo.FieldNames

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.RibbonPage1 = New DevExpress.XtraBars.Ribbon.RibbonPage()
        Me.RibbonPageGroup1 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.RibbonPageGroup2 = New DevExpress.XtraBars.Ribbon.RibbonPageGroup()
        Me.CancelBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Cancelar CFDI", .Name = "CancelBarButtonItem"}
        Me.PendingCancellationsBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Cancelaciones pendientes", .Name = "PendingCancellationsBarButtonItem"}
        Me.VerXMLBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Ver XML", .Name = "VerXMLBarButtonItem"}
        Me.VerPrintFormatBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Ver formato", .Name = "VerPrintFormatBarButtonItem"}
        Me.DownloadXMLBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Descargar XML", .Name = "DownloadXMLBarButtonItem"}
        Me.DownloadPDFBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Descargar PDF", .Name = "DownloadPDFBarButtonItem"}
        Me.FilterBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Filtro", .Name = "FilterBarButtonItem"}
        Me.SearchBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Buscar", .Name = "SearchBarButtonItem"}
        Me.ExportExcelBarButtonItem = New DevExpress.XtraBars.BarButtonItem() With {.Caption = "Exportar a Excel", .Name = "ExportExcelBarButtonItem"}
        Me.FilterPanel = New DevExpress.XtraEditors.PanelControl()
        Me.AnioSpinEdit = New DevExpress.XtraEditors.SpinEdit()
        Me.MonthComboBoxEdit = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.OrigenlabelControl = New DevExpress.XtraEditors.LabelControl()
        Me.SearchSimpleButton = New DevExpress.XtraEditors.SimpleButton()
        Me.ImportGrid2Control1 = New DevExpress.XtraGrid.GridControl()
        Me.ImportGrid1View = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.PagosGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.NotasDeCreditoGridView = New DevExpress.XtraGrid.Views.Grid.GridView()
        Me.IsCancelledGridColumn = New DevExpress.XtraGrid.Columns.GridColumn() With {.Caption = "Cancelado (SAT)", .FieldName = "Cancelado", .Name = "IsCancelledGridColumn", .Visible = True}
        Me.EstatusCancelaciongridColumn = New DevExpress.XtraGrid.Columns.GridColumn() With {.Caption = "Estatus cancelación", .FieldName = "EstatusCancelacion", .Name = "EstatusCancelaciongridColumn", .Visible = True}
        Me.CanceladoPagoGridColumn = New DevExpress.XtraGrid.Columns.GridColumn() With {.Caption = "Cancelado", .FieldName = "Cancelado", .Name = "CanceladoPagoGridColumn", .Visible = True}
        Me.CanceladoNCGridColumn = New DevExpress.XtraGrid.Columns.GridColumn() With {.Caption = "Cancelado", .FieldName = "Cancelado", .Name = "CanceladoNCGridColumn", .Visible = True}
        Me.SuspendLayout()

        Me.RibbonControl.Items.AddRange(New DevExpress.XtraBars.BarItem() {Me.CancelBarButtonItem, Me.PendingCancellationsBarButtonItem, Me.VerXMLBarButtonItem,
            Me.VerPrintFormatBarButtonItem, Me.DownloadXMLBarButtonItem, Me.DownloadPDFBarButtonItem, Me.FilterBarButtonItem, Me.SearchBarButtonItem, Me.ExportExcelBarButtonItem})
        Me.RibbonControl.Pages.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPage() {Me.RibbonPage1})
        Me.RibbonPage1.Groups.AddRange(New DevExpress.XtraBars.Ribbon.RibbonPageGroup() {Me.RibbonPageGroup1, Me.RibbonPageGroup2})
        Me.RibbonPage1.Name = "RibbonPage1"
        Me.RibbonPage1.Text = "Opciones"
        Me.RibbonPageGroup1.Text = "Cancelación"
        Me.RibbonPageGroup1.ItemLinks.Add(Me.CancelBarButtonItem)
        Me.RibbonPageGroup1.ItemLinks.Add(Me.PendingCancellationsBarButtonItem)
        Me.RibbonPageGroup2.Text = "Comprobante"
        For Each item As DevExpress.XtraBars.BarItem In {Me.VerXMLBarButtonItem, Me.VerPrintFormatBarButtonItem, Me.DownloadXMLBarButtonItem,
                                                         Me.DownloadPDFBarButtonItem, Me.FilterBarButtonItem, Me.SearchBarButtonItem, Me.ExportExcelBarButtonItem}
            Me.RibbonPageGroup2.ItemLinks.Add(item)
        Next

        Me.AnioSpinEdit.Location = New System.Drawing.Point(10, 8)
        Me.AnioSpinEdit.Size = New System.Drawing.Size(80, 20)
        Me.AnioSpinEdit.Name = "AnioSpinEdit"
        Me.MonthComboBoxEdit.Location = New System.Drawing.Point(100, 8)
        Me.MonthComboBoxEdit.Size = New System.Drawing.Size(120, 20)
        Me.MonthComboBoxEdit.Name = "MonthComboBoxEdit"
        Me.MonthComboBoxEdit.Properties.Items.AddRange(New Object() {"Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.OrigenlabelControl.Location = New System.Drawing.Point(230, 11)
        Me.OrigenlabelControl.Name = "OrigenlabelControl"
        Me.SearchSimpleButton.Location = New System.Drawing.Point(330, 6)
        Me.SearchSimpleButton.Size = New System.Drawing.Size(90, 24)
        Me.SearchSimpleButton.Name = "SearchSimpleButton"
        Me.SearchSimpleButton.Text = "Buscar"
        Me.FilterPanel.Dock = DockStyle.Top
        Me.FilterPanel.Height = 38
        Me.FilterPanel.Controls.AddRange(New Control() {Me.AnioSpinEdit, Me.MonthComboBoxEdit, Me.OrigenlabelControl, Me.SearchSimpleButton})

        Me.ImportGrid2Control1.Dock = DockStyle.Fill
        Me.ImportGrid2Control1.Name = "ImportGrid2Control1"
        Me.ImportGrid2Control1.MainView = Me.ImportGrid1View
        Me.ImportGrid2Control1.ViewCollection.AddRange(New DevExpress.XtraGrid.Views.Base.BaseView() {Me.ImportGrid1View, Me.PagosGridView, Me.NotasDeCreditoGridView})
        Me.ImportGrid1View.GridControl = Me.ImportGrid2Control1
        Me.ImportGrid1View.Name = "ImportGrid1View"
        ' The columns of the month's data (GetDtTotalesCalculado) and of its two relations.
        Me.ImportGrid1View.Columns.AddRange(Columns("Serie", "Folio", "UUID", "RFCReceptor", "RazonSocialReceptor", "TipoComprobante", "FechaFacturacion", "Subtotal", "Iva", "Total", "Saldo"))
        Me.ImportGrid1View.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.IsCancelledGridColumn, Me.EstatusCancelaciongridColumn})
        Me.PagosGridView.GridControl = Me.ImportGrid2Control1
        Me.PagosGridView.Name = "PagosGridView"
        Me.PagosGridView.Columns.AddRange(Columns("UUIDPago", "FechaPago", "NumParcialidad", "ImpSaldoAnt", "ImpPagado", "ImpSaldoInsoluto"))
        Me.PagosGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.CanceladoPagoGridColumn})
        Me.NotasDeCreditoGridView.GridControl = Me.ImportGrid2Control1
        Me.NotasDeCreditoGridView.Name = "NotasDeCreditoGridView"
        Me.NotasDeCreditoGridView.Columns.AddRange(Columns("UUID", "Serie", "Folio", "FechaFacturacion", "Total"))
        Me.NotasDeCreditoGridView.Columns.AddRange(New DevExpress.XtraGrid.Columns.GridColumn() {Me.CanceladoNCGridColumn})
        Me.ImportGrid2Control1.LevelTree.Nodes.AddRange(New DevExpress.XtraGrid.GridLevelNode() {
            New DevExpress.XtraGrid.GridLevelNode() With {.RelationName = "Pagos", .LevelTemplate = Me.PagosGridView},
            New DevExpress.XtraGrid.GridLevelNode() With {.RelationName = "Notas de Crédito", .LevelTemplate = Me.NotasDeCreditoGridView}})

        Me.ClientPanel.Controls.Add(Me.ImportGrid2Control1)
        Me.ClientPanel.Controls.Add(Me.FilterPanel)
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.Name = "xCNP190010"
        Me.Text = "Facturas Emitidas con sus Documentos Relacionados - Clientes [SAT]"

        ' The code files' handlers, wired to the controls they name.
        AddHandler Me.Load, AddressOf CfdiCancellationForm_Load
        AddHandler Me.FormClosing, AddressOf CfdiCancellationForm_FormClosing
        AddHandler Me.SearchSimpleButton.Click, AddressOf SearchSimpleButton_Click
        AddHandler Me.CancelBarButtonItem.ItemClick, AddressOf CancelBarButtonItem_ItemClick
        AddHandler Me.PendingCancellationsBarButtonItem.ItemClick, AddressOf PendingCancellationsBarButtonItem_ItemClick
        AddHandler Me.VerXMLBarButtonItem.ItemClick, AddressOf VerXMLBarButtonItem_ItemClick
        AddHandler Me.VerPrintFormatBarButtonItem.ItemClick, AddressOf VerPrintFormatBarButtonItem_ItemClick
        AddHandler Me.DownloadXMLBarButtonItem.ItemClick, AddressOf DownloadXMLBarButtonItem_ItemClick
        AddHandler Me.DownloadPDFBarButtonItem.ItemClick, AddressOf DownloadPDFBarButtonItem_ItemClick
        AddHandler Me.FilterBarButtonItem.ItemClick, AddressOf FilterBarButtonItem_ItemClick
        AddHandler Me.SearchBarButtonItem.ItemClick, AddressOf SearchBarButtonItem_ItemClick
        AddHandler Me.ExportExcelBarButtonItem.ItemClick, AddressOf ExportExcelBarButtonItem_ItemClick
        ' ImportGrid1View_CustomUnboundColumnData stays unjoined: it fills tax columns named in
        ' columnasNuevas from dtFacturasImpuestos, and no code creates those columns or fills either.
        AddHandler Me.ImportGrid1View.CustomColumnDisplayText, AddressOf ImportGrid1View_CustomColumnDisplayText
        AddHandler Me.ImportGrid1View.RowStyle, AddressOf ImportGrid1View_RowStyle
        AddHandler Me.PagosGridView.RowStyle, AddressOf PagosGridView_RowStyle
        AddHandler Me.NotasDeCreditoGridView.RowStyle, AddressOf NotasDeCreditoGridView_RowStyle
        Me.ResumeLayout(False)
    End Sub

    ''' <summary>Shown columns bound to these fields, captioned with them.</summary>
    Private Shared Function Columns(ParamArray fields As String()) As DevExpress.XtraGrid.Columns.GridColumn()
        Return fields.Select(Function(field) New DevExpress.XtraGrid.Columns.GridColumn() With {.Caption = field, .FieldName = field, .Name = field & "GridColumn", .Visible = True}).ToArray()
    End Function

    ''' <summary>Search defaults to the current year and month.</summary>
    Private Sub loadActualDate()
        Me.AnioSpinEdit.EditValue = Date.Today.Year
        Me.MonthComboBoxEdit.SelectedIndex = Date.Today.Month - 1
    End Sub

    ''' <summary>
    ''' The origin the user may see. This screen lists the invoices issued to customers, so the
    ''' origin is "Clientes" (SearchSimpleButton refuses to search with none).
    ''' </summary>
    Private Sub LoadUserPermissions()
        Me.OrigenlabelControl.Text = "Clientes"
    End Sub
End Class
End Namespace
