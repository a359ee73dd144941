' Downloads cancellation vouchers for the invoices selected in the grid, then reloads the grid.
' The click handler gathers the selected rows and awaits the scraper installation. Only if that
' succeeds does it run a background task that groups the invoices by RFCReceptor, switches the
' connection for each RFC and passes that RFC's UUIDs to CLS_CancellationRequests_BAL. A second
' background task reloads the data, and the results of both tasks decide the closing message. The
' bEnableEvents flag and the disabled buttons block a second click until the Finally block
' restores them.
Imports DevExpress.XtraBars
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.WinForms

Partial Public Class CancellationForm
    Inherits eBookGeneralRibbonForm

#Region "Eventos"

    Private Async Sub DescargarAcuseBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) _
        Handles DescargarAcuseBarButtonItem.ItemClick
        ' Re-entrancy guard: while a download is in progress, further clicks return here. Every
        ' exit after this point, including the empty-selection Exit Sub, passes through Finally,
        ' which resets the flag and re-enables the buttons.
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Try
            Me.EnableButtons(False)
            Dim selectedRows As Integer() = ComprobantesGridView.GetSelectedRows()
            Dim fcSeleccionados As New List(Of CLS_Facturas_Cancelacion_Info)
            For Each selectedRowHandle In selectedRows
                ' Group header rows carry no invoice object, so they are skipped. Only data rows
                ' are gathered.
                If Not ComprobantesGridView.IsGroupRow(selectedRowHandle) Then
                    Dim row As Object = ComprobantesGridView.GetRow(selectedRowHandle)
                    Dim fc As CLS_Facturas_Cancelacion_Info = TryCast(ComprobantesGridView.GetRow(selectedRowHandle),
                                                                      CLS_Facturas_Cancelacion_Info)
                    If fcSeleccionados IsNot Nothing Then
                        fcSeleccionados.Add(fc)
                    End If
                End If
            Next
            ' An empty selection stops here before the splash is shown or the scraper is
            ' installed.
            If fcSeleccionados.Count <= 0 Then
                MessageBox.Show("Debe seleccionar uno o más comprobantes.", "Información", MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Exit Sub
            End If
            splash.Show("Espere un momento", "Descargando scraper...")
            Dim taskS = Me.InstallScraper()
            Await taskS
            ' If the scraper installation returns False, no download happens and no message is
            ' shown. Finally only hides the splash and re-enables the controls.
            If taskS.Result Then
                splash.SetDescription("Iniciando descarga de acuses...")
                Dim taskResult = Task.Run(Function()
                                              ' The work runs through Task.Run so the UI thread
                                              ' stays responsive. The lambda returns True or
                                              ' Nothing, so the task's result is an Object that is
                                              ' later tested as a Boolean.
                                              Dim lFacturasEntrantes =
                                                        fcSeleccionados.ConvertAll(
                                                            Function(lfc As CLS_Facturas_Cancelacion_Info) lfc)
                                              Try
                                                  'Cambiar conexión y descargar lo requerido
                                                  Dim lRFCEmisores =
                                                          lFacturasEntrantes.Select(
                                                              Function(x)
                                                                  ' Keys are upper-cased and trimmed, so values that
                                                                  ' differ only in case or surrounding spaces share
                                                                  ' one connection pass. For example, "abc010101xyz "
                                                                  ' and "ABC010101XYZ" give one entry.
                                                                  If x Is Nothing OrElse String.IsNullOrWhiteSpace(x.RFCReceptor) Then Return Nothing
                                                                  Return x.RFCReceptor.ToUpper.Trim
                                                              End Function).Distinct.ToList
                                                  For Each RFCEmisor In lRFCEmisores
                                                      Try
                                                          ' Builds a progress label such as "2 de 3:
                                                          ' ABC010101XYZ", using the RFC's position in the
                                                          ' distinct list.
                                                          Dim strEstatus = String.Format("{0} de {1}: {2}",
                                                                          lRFCEmisores.IndexOf(RFCEmisor) + 1,
                                                                          lRFCEmisores.Count, RFCEmisor)
                                                          Progress(strEstatus, "Cambiando conexión...")
                                                          ' The connection is switched before the download for
                                                          ' each RFC, so each RFC's batch of UUIDs follows its
                                                          ' own connection change.
                                                          ChangeConfig99ConnectionByRFC(RFCEmisor)
                                                          Progress(strEstatus, "Descargando acuses faltantes...")
                                                          Dim lEntrantesDelRFC = fcSeleccionados.FindAll(Function(x) x.RFCReceptor.ToUpper.Trim = RFCEmisor.ToUpper.Trim)
                                                          ' UUIDs are lower-cased and de-duplicated, so the
                                                          ' same invoice selected twice is requested only
                                                          ' once.
                                                          Dim lUUIDs = lEntrantesDelRFC.Select(Function(x) x.UUID.ToLower).Distinct.ToList
                                                          Dim lBAL_CC = New CLS_CancellationRequests_BAL With {.Callback = Callback}
                                                          lBAL_CC.DownloadCancellationVouchers(lUUIDs)
                                                      Catch ex As Exception
                                                          ' A failure for one RFC is reported and the loop
                                                          ' moves on to the next RFC. The task still returns
                                                          ' True in that case.
                                                          ShowMessageBox(String.Format("Error al tratar de descargar los acuses del RFC {0}: {1}", RFCEmisor, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                      End Try
                                                  Next
                                              Catch ex As Exception
                                                  ShowMessageBox(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                                                  ' Nothing, converted to Boolean in the final check,
                                                  ' counts as False, so the "con errores" message is
                                                  ' shown.
                                                  Return Nothing
                                              End Try
                                              Return True
                                          End Function)

                Await taskResult
                splash.SetDescription("Recargando datos...")
                Dim taskResultReload = Task.Run(Function()
                                                    Dim tResult = TryReloadData()
                                                    Return tResult
                                                End Function)
                Await taskResultReload
                ' After the Await, execution is back on the UI thread, where the reloaded grid's
                ' groups are expanded.
                ComprobantesGridView.ExpandAllGroups()
                splash.Hide()
                ' Success requires both the download task and the reload task to report True.
                If taskResult.Result AndAlso taskResultReload.Result Then
                    MessageBox.Show("Proceso finalizado correctamente", "Información", MessageBoxButtons.OK,
                    MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Proceso finalizado con errores", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            splash.Hide()
            MessageBox.Show(String.Format("DescargarAcuseBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' Hides the splash on every path, including the early exits where it was never shown
            ' or was already hidden.
            splash.Hide()
            Me.EnableButtons(True)
            bEnableEvents = True
        End Try
    End Sub

#End Region

End Class
