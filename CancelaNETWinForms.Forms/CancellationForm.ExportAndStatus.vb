' Handles two ribbon actions on the cancellation form: exporting acknowledgment PDFs for the
' selected invoices, and querying the status of one invoice with the SAT. The export path gathers
' the selected invoice rows and asks for a folder. If it needs to, it installs the scraper and
' downloads acknowledgments first, then exports PDFs whose content depends on the clicked button,
' and reloads the grid. The status path picks a connection by RFC, loads the stored invoice by Id,
' queries the SAT, and writes the derived status back. Both handlers share the bEnableEvents flag
' and EnableButtons to block re-entry while awaits are pending.
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA
Imports System.Text
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Partial Public Class CancellationForm
    Inherits eBookGeneralRibbonForm

    ''' <summary>
    ''' One handler serves three buttons, and the button in e.Item only decides the export content;
    ''' the collection, download and refresh steps are the same for all three.
    ''' </summary>
    Private Async Sub ExportarAcuseBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportarAcuseTodosBarButtonItem.ItemClick, ExportarAcuseCancelacionBarButtonItem.ItemClick, ExportarAcuseSolicitudBarButtonItem.ItemClick
        ' The flag is cleared here and set again only in Finally, so a second click during any
        ' Await is ignored. Early Exit Sub calls inside Try still reach Finally.
        If Not Me.bEnableEvents Then Exit Sub
        Me.bEnableEvents = False

        Try
            EnableButtons(False)

            ' Selected handles can include group rows when the grid is grouped. Those carry no
            ' invoice object, so they are skipped.
            Dim selectedRows = ComprobantesGridView.GetSelectedRows
            Dim facturas = New List(Of CLS_Facturas_Cancelacion_Info)
            For Each row In selectedRows
                If ComprobantesGridView.IsGroupRow(row) Then Continue For
                Dim fact = TryCast(ComprobantesGridView.GetRow(row), CLS_Facturas_Cancelacion_Info)
                If facturas Is Nothing Then Continue For
                facturas.Add(fact)
            Next

            ' With an empty selection the handler stops before the folder dialog is shown.
            If facturas.Count <= 0 Then
                MessageBox.Show("Debe seleccionar uno o más comprobantes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim dlg As New FolderBrowserDialog()
            If Not dlg.ShowDialog = DialogResult.OK Then
                Exit Sub
            End If

            Dim directoryToExport As String = dlg.SelectedPath
            splash.Show("Espere un momento", "Verificando acuses...")

            'compruebe que exista el Scraper
            Dim found99 = facturas.FindAll(Function(x) x.RepresentadoPor = 1)
            ' The scraper is installed only when at least one selected invoice has RepresentadoPor
            ' = 1. The download then receives the whole list, not just those rows. If
            ' InstallScraper returns False, nothing is exported.
            If found99 IsNot Nothing AndAlso found99.Count > 0 Then
                splash.SetDescription("Descargando scraper...")
                Dim resultado = Await InstallScraper()
                If Not resultado Then Exit Sub

                splash.SetDescription("Iniciando descarga de acuses...")
                ' The download is awaited, so the PDF export below starts only after it has
                ' finished writing to the same folder.
                Await Task.Run(Function() DownloadAcuses(directoryToExport, facturas))
            End If

            Dim contenido As String = "TODO"
            If e.Item.Equals(ExportarAcuseSolicitudBarButtonItem) Then contenido = "SOLICITUD"
            If e.Item.Equals(ExportarAcuseCancelacionBarButtonItem) Then contenido = "CANCELACION"

            ' The export runs on a worker thread so the splash and the form stay responsive.
            Await Task.Run(Sub() ExportarAcusesPDF(directoryToExport, facturas, contenido))

            ' The grid is reloaded only when a download ran. Groups are expanded again afterwards
            ' because the reload leaves them collapsed.
            If found99 IsNot Nothing AndAlso found99.Count > 0 Then
                splash.SetDescription("Recargando datos...")
                Await Task.Run(Function() TryRefreshData())
                ComprobantesGridView.ExpandAllGroups()
            End If


            splash.Hide()

            MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            ' The splash is hidden here and again in Finally, so it also closes on paths that exit
            ' early after it was shown, such as a failed scraper install.
            splash.Hide()
            MessageBox.Show(String.Format("ExportarAcuseBarButtonItem_ItemClick:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Me.bEnableEvents = True
            EnableButtons(True)
            splash.Hide()
        End Try
    End Sub

    ''' <summary>
    ''' Queries the SAT for exactly one selected invoice, stores the derived status and shows the
    ''' raw response.
    ''' </summary>
    Private Async Sub StatusBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles StatusBarButtonItem.ItemClick
        If Not Me.bEnableEvents Then Exit Sub
        Me.bEnableEvents = False

        Try
            EnableButtons(False)

            ' Only data rows are counted, so one invoice inside an expanded group counts as a
            ' single selection.
            Dim selectedRows As New List(Of Integer)
            Dim selected = ComprobantesGridView.GetSelectedRows()
            For Each row In selected
                If ComprobantesGridView.IsGroupRow(row) Then Continue For
                selectedRows.Add(row)
            Next
            If selectedRows.Count <= 0 Then
                MessageBox.Show("No ha seleccionado un comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            ElseIf selectedRows.Count > 1 Then
                MessageBox.Show("Debe seleccionar solo un comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim rowIndex As Integer = selectedRows(0)
            ' When TipoComprobante is 0 the issuer RFC picks the connection; any other value uses
            ' the receiver RFC.
            Dim fieldName As String = If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")
            Dim rfc As String = ComprobantesGridView.GetRowCellValue(rowIndex, fieldName)

            ' If the connection switch fails, the handler returns before any splash is shown or
            ' any data is read.
            Dim success = Await ChangeConfig99ConnectionByRFCAsync(rfc)
            If Not success Then Exit Sub

            splash.Show("Espere un momento", "Iniciando consulta...")

            Dim bal As New CLS_FacturasCancelacion_BAL()

            ' Exceptions are caught inside the lambda and turned into Nothing, so the Await does
            ' not throw. The caller then shows its own message as well.
            Dim taskGetInfo = Task.Run(Function()
                                           Dim info As CLS_FacturasCancelacion_Info
                                           Try
                                               info = bal.GetEntityObject(ComprobantesGridView.GetRowCellValue(rowIndex, "Id"))
                                           Catch ex As Exception
                                               ShowMessageBox(String.Format("Ocurrió un conflicto buscar el comprobante en base de datos: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                               info = Nothing
                                           End Try
                                           Return info
                                       End Function)
            Await taskGetInfo

            ' Reading Result after the Await does not block, because the task has already
            ' completed.
            Dim compInfo As CLS_FacturasCancelacion_Info = taskGetInfo.Result
            If compInfo Is Nothing Then
                splash.Hide()
                MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(compInfo.RFCEmisor) OrElse
               String.IsNullOrWhiteSpace(compInfo.RFCReceptor) OrElse
               String.IsNullOrWhiteSpace(compInfo.UUID) Then

                splash.Hide()
                MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            splash.Show("Espere un momento", "Consultando estatus en el SAT...")
            Dim taskEstatus = Task.Run(Function()
                                           Dim estatus As CLS_CfdiStatusInfo
                                           Try
                                               ' A Nothing response is treated as a document the
                                               ' SAT did not find, with Estado "NO_ENCONTRADO".
                                               Dim statusInfo = CLS_ComprobanteBAL.GetCfdiStatus(compInfo.RFCEmisor, compInfo.RFCReceptor, compInfo.Total, compInfo.UUID)
                                               If statusInfo Is Nothing Then
                                                   statusInfo = New CLS_CfdiStatusInfo() With {
                                                        .Estado = "NO_ENCONTRADO"
                                                   }
                                               End If

                                               ' A blank cancellation status is normalized to an
                                               ' empty string, so the enum mapping and the motive
                                               ' text below never get Nothing.
                                               If String.IsNullOrWhiteSpace(statusInfo.EstatusCancelacion) Then
                                                   statusInfo.EstatusCancelacion = String.Empty
                                               End If

                                               compInfo.EstatusCancelacion = CLS_CancelacionCFDI.GetEnumEstatusCancelacion(statusInfo.EstatusCancelacion)
                                               ' The cancelled test only trims and uppercases, so
                                               ' "Cancelado " matches.
                                               Dim IsCancelado As Boolean = statusInfo.Estado.Trim().ToUpper = "CANCELADO"
                                               compInfo.Estatus = "VIGENTE"
                                               ' The not-found test also turns spaces into
                                               ' underscores and strips special characters, so "No
                                               ' Encontrado" becomes "NO_ENCONTRADO". Any other
                                               ' state stays "VIGENTE".
                                               If Funciones.RemoveSpecialCharacters(statusInfo.Estado.Trim().ToUpper().Replace(" ", "_")) = "NO_ENCONTRADO" Then
                                                   compInfo.Estatus = "NO_ENCONTRADO"
                                               End If
                                               ' For a cancelled invoice the local time is stored
                                               ' as the cancellation date. When the mapped status
                                               ' equals 5, the note is appended; for example, a
                                               ' motive "X" becomes "X. No se respondió antes de
                                               ' 72hrs", and an empty motive gets the note alone.
                                               If IsCancelado Then
                                                   compInfo.FechaCancelacion = Now
                                                   compInfo.MotivoCancelacion = statusInfo.EstatusCancelacion
                                                   compInfo.Estatus = "CANCELADO"
                                                   If compInfo.EstatusCancelacion = 5 Then
                                                       If Not String.IsNullOrWhiteSpace(compInfo.MotivoCancelacion) Then compInfo.MotivoCancelacion &= ". "
                                                       compInfo.MotivoCancelacion &= "No se respondió antes de 72hrs"
                                                   End If
                                               End If
                                               ' The record is updated for every outcome, including
                                               ' "NO_ENCONTRADO" and "VIGENTE".
                                               bal.UpdateEstatusCancelacion(compInfo)
                                               estatus = statusInfo
                                           Catch ex As Exception
                                               ' Returning Nothing makes the caller show "No fue
                                               ' posible obtener un estatus."
                                               ShowMessageBox(String.Format("Ocurrió un conflicto al consultar el estatus del comprobante: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                               estatus = Nothing
                                           End Try
                                           Return estatus
                                       End Function)

            Await taskEstatus
            ' The splash is hidden before the result dialog so it does not cover it.
            splash.Hide()

            Dim estatusInfo = taskEstatus.Result

            If estatusInfo Is Nothing Then
                MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                ' The details come from the SAT response, not from the updated compInfo.
                Dim details = New StringBuilder()
                details.AppendLine(String.Format("Código Estatus: {0}", estatusInfo.CodigoEstatus))
                details.AppendLine(String.Format("Rfc Emisor: {0}", estatusInfo.RfcEmisor))
                details.AppendLine(String.Format("Rfc Receptor: {0}", estatusInfo.RfcReceptor))
                details.AppendLine(String.Format("Total: {0}", estatusInfo.Total))
                details.AppendLine(String.Format("UUID: {0}", estatusInfo.UUID))
                details.AppendLine(String.Format("Estado: {0}", estatusInfo.Estado))
                details.AppendLine(String.Format("Es Cancelable: {0}", estatusInfo.EsCancelable))
                details.AppendLine(String.Format("Estatus Cancelación: {0}", estatusInfo.EstatusCancelacion))
                MessageBox.Show(details.ToString, "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("StatusBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Re-enables events and buttons on every exit path, including the validation exits
            ' above.
            Me.bEnableEvents = True
            EnableButtons(True)
        End Try
    End Sub

End Class
