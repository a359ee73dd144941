Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.DataAccess

' Grid-binding helpers for TryReloadData and TryRefreshData, and the voucher download and PDF
' export that the export-voucher buttons use.
Partial Public Class CancellationForm

    ''' <summary>Binds a reloaded voucher list on the grid's thread (TryReloadData).</summary>
    Friend NotInheritable Class GridBindingContext
        Public _owner As CancellationForm
        Public Vouchers As List(Of CLS_Facturas_Cancelacion_Info)

        ''' <summary>Only Vouchers is copied; _owner must be set separately.</summary>
        Public Sub New(ByVal other As GridBindingContext)
            If other IsNot Nothing Then Me.Vouchers = other.Vouchers
        End Sub

        Friend Sub BindGrid()
            _owner.ComprobantesGridControl.DataSource = Vouchers
        End Sub
    End Class

    ''' <summary>Binds a refreshed invoice list on the grid's thread (TryRefreshData).</summary>
    Friend NotInheritable Class GridBindingContext2
        Public Form As CancellationForm
        Public Invoices As List(Of CLS_Facturas_Cancelacion_Info)

        ''' <summary>Only Invoices is copied; Form must be set separately.</summary>
        Public Sub New(ByVal other As GridBindingContext2)
            If other IsNot Nothing Then Me.Invoices = other.Invoices
        End Sub

        Friend Sub BindGrid()
            Form.ComprobantesGridControl.DataSource = Invoices
        End Sub
    End Class

    ''' <summary>
    ''' Downloads from SAT the cancellation vouchers of the selected requests represented by a
    ''' third party (RepresentadoPor = 1), each under its receiver's project, into the requests'
    ''' book; ExportarAcusesPDF then writes them to the folder.
    ''' </summary>
    Private Function DownloadAcuses(directoryToExport As String, facturas As List(Of CLS_Facturas_Cancelacion_Info)) As Boolean
        For Each porReceptor In facturas.Where(Function(x) x.RepresentadoPor = 1).GroupBy(Function(x) x.RFCReceptor)
            Progress("Descargando acuses", String.Format("Receptor {0}", porReceptor.Key))
            ChangeConfig99ConnectionByRFC(porReceptor.Key)
            Dim uuids As List(Of String) = porReceptor.Select(Function(x) x.UUID).ToList()
            Dim bal As New CLS_CancellationRequests_BAL()
            bal.DownloadCancellationVouchers(uuids)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Writes the stored voucher PDFs of the selected requests to the folder, as
    ''' &lt;UUID&gt;_&lt;field&gt;.pdf: the request voucher (SOLICITUD), the cancellation voucher
    ''' (CANCELACION) or both (TODO). A request without the voucher is skipped.
    ''' </summary>
    Private Sub ExportarAcusesPDF(directoryToExport As String, facturas As List(Of CLS_Facturas_Cancelacion_Info), contenido As String)
        Dim fields As New List(Of String)
        If contenido <> "CANCELACION" Then fields.Add(HasRequestVoucherGridColumn.FieldName)
        If contenido <> "SOLICITUD" Then fields.Add(HasCancellationVoucherGridColumn.FieldName)
        For Each factura In facturas
            ChangeConfig99ConnectionByRFC(factura.RFCReceptor)
            Progress("Exportando acuses", factura.UUID)
            For Each field In fields
                Dim query As String = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL().GetCancellationRequestPDFPath(factura.Id, field, _TipoComprobante)
                Dim bytes = SqlHelper.ExecuteScalar(Of Byte())(CONFIG.CONN_STRING_BOOK, CommandType.Text, query)
                If bytes IsNot Nothing AndAlso bytes.Length > 0 Then
                    System.IO.File.WriteAllBytes(System.IO.Path.Combine(directoryToExport, String.Format("{0}_{1}.pdf", factura.UUID, field)), bytes)
                End If
            Next
        Next
    End Sub

End Class
