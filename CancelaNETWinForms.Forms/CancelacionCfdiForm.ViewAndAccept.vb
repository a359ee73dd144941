' Backs three ribbon buttons on the cancellation form: showing one invoice's printed format,
' showing its XML, and accepting a cancellation that the issuer requested. Each handler follows
' the same path. It checks and clears bEnableEvents and disables the buttons, then collects the
' selected non-group grid rows and reads cell values from the first one. It switches the
' configuration connection by the receiver RFC, loads the general configuration, and then acts.
' The shared flag, the splash screen and the status message are reset in each Finally, so every
' exit from inside a Try, including Return and Exit Try, restores the UI.
Imports System.Data.SqlClient
Imports CancelaNETCore.Funciones
Imports CancelaNETCore.MOD_Funciones
Imports CancelaNETCore.DataManager
Imports LORVAVEX.MINETRA.BusinessLayer.Minetra
Imports LORVAVEX.MINETRA.EntityObjects.Minetra
Imports LORVAVEX.MINETRA.DataAccessLayer.Minetra
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports DevExpress.XtraBars

Partial Public Class CancelacionCfdiForm
    Inherits eBookGeneralRibbonForm

    ''' <summary>
    ''' Builds a one-entry map from the Guardata module to the configured project id and hands it,
    ''' with the row's UUID and book id, to VerFormato.
    ''' </summary>
    Private Async Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        ' Re-entrancy guard: while an Await is pending, the UI thread can deliver another click,
        ' and the cleared flag makes that click return here. This Return is outside the Try, so it
        ' correctly skips the Finally that would set the flag back.
        If Not bEnableEvents Then Return
        bEnableEvents = False
        EnableButtons(False)

        Try
            SetProgramMessage("Intentando visualizar la factura...")

            Dim lstFacturas As New List(Of Integer)
            ' Group header rows also appear among the selected handles. Filtering them out means a
            ' selection of one group header plus one invoice counts as 1 and is accepted.
            For Each rowHanlde As Integer In FacturasGridView.GetSelectedRows
                If Not FacturasGridView.IsGroupRow(rowHanlde) Then
                    lstFacturas.Add(rowHanlde)
                End If
            Next

            ' Exactly one invoice must remain. A Return here still runs the Finally, which
            ' re-enables the buttons.
            If lstFacturas.Count <= 0 Then
                ImageSplash.Hide()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return
            End If

            If lstFacturas.Count > 1 Then
                ImageSplash.Hide()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return
            End If

            ImageSplash.Show("Espere un momento", "Cargando Formato...")
            ImageSplash.Refresh()

            Dim NumDoc As Integer = lstFacturas(0)
            ' The field names looked up are the upper-case forms, such as "UUID",
            ' "COMPROBANTEBOOKID" and "RFCRECEPTOR".
            Dim uuid As String = FacturasGridView.GetRowCellValue(NumDoc, "UUID".ToUpper)
            ' This value is kept as text and converted only by the CInt below. Non-numeric text
            ' fails there and is reported by the outer Catch.
            Dim comprobanteBookId As String = FacturasGridView.GetRowCellValue(NumDoc, "ComprobanteBookId".ToUpper)
            Dim RfcReceptor As String = FacturasGridView.GetRowCellValue(NumDoc, "RFCReceptor".ToUpper)

            ' The connection switch and the configuration load run off the UI thread, with the
            ' switch first so the load follows it. Any exception is shown inside the task and
            ' turned into a Nothing result.
            Dim GetFormatTask = Task.Run(Function()
                                             Try
                                                 ChangeConfig99ConnectionByRFC(RfcReceptor)
                                                 Dim configInfo As CLS_GeneralConfigInfo = (New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()
                                                 Return New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, configInfo.IdGuardataProject}}
                                             Catch ex As Exception
                                                 ShowMessageBox(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                                 Return Nothing
                                             End Try
                                         End Function)
            Await GetFormatTask
            ' A Nothing result means the error was already shown, so Exit Try goes straight to the
            ' Finally.
            If GetFormatTask.Result Is Nothing Then Exit Try

            ImageSplash.Hide()
            CancelaNET.MOD_Funciones.VerFormato(GetFormatTask.Result, uuid, CInt(comprobanteBookId), eCFDModules.AuditaNet, True)

        Catch ex As Exception
            ImageSplash.Hide()
            MessageBox.Show($"{NameOf(VerPDFBarButtonItem_ItemClick)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ImageSplash.Hide()

            ' Clearing the selection after each attempt forces the user to pick a row again for
            ' the next action.
            If FacturasGridView.GetSelectedRows.Count > 0 Then FacturasGridView.ClearSelection()
            SetProgramMessage(String.Empty)
            bEnableEvents = True
            EnableButtons(True)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the format viewer, except that the splash is shown before the selection checks
    ''' and GetXml itself runs inside the background task.
    ''' </summary>
    Private Async Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If Not bEnableEvents Then Return
        bEnableEvents = False
        EnableButtons(False)

        Try
            ImageSplash.Show("Espere un momento", "Cargando Xml del comprobante...")
            SetProgramMessage("Cargando Xml...")

            Dim lstFacturas As New List(Of Integer)
            For Each rowHanlde As Integer In FacturasGridView.GetSelectedRows
                If Not FacturasGridView.IsGroupRow(rowHanlde) Then
                    lstFacturas.Add(rowHanlde)
                End If
            Next

            If lstFacturas.Count <= 0 Then
                ImageSplash.Hide()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return
            End If

            If lstFacturas.Count > 1 Then
                ImageSplash.Hide()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return
            End If

            Dim NumDoc As Integer = lstFacturas(0)
            Dim RfcReceptor As String = FacturasGridView.GetRowCellValue(NumDoc, "RFCReceptor".ToUpper)
            Dim uuid As String = FacturasGridView.GetRowCellValue(NumDoc, "UUID".ToUpper)
            ' The cell value is converted straight to Integer here, so a bad value fails at this
            ' line rather than later.
            Dim comprobanteBookId As Integer = FacturasGridView.GetRowCellValue(NumDoc, "ComprobanteBookId".ToUpper)

            Dim GetXmlTask = Task.Run(Function()
                                          Try
                                              ChangeConfig99ConnectionByRFC(RfcReceptor)
                                              Dim configInfo As CLS_GeneralConfigInfo = (New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()
                                              Return GetXml(New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, configInfo.IdGuardataProject}}, uuid, comprobanteBookId, eCFDModules.AuditaNet, True)
                                          Catch ex As Exception
                                              ShowMessageBox(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                              Return Nothing
                                          End Try
                                      End Function)
            Await GetXmlTask
            ' A null or blank XML string ends the handler. If GetXml returned empty text without
            ' throwing, no message is shown.
            If String.IsNullOrWhiteSpace(GetXmlTask.Result) Then Exit Try

            ImageSplash.Hide()
            ' The form receives a new entity that carries only the XML text. It opens modally,
            ' centered on this form.
            Dim frmComprobanteXml As Form = New xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = GetXmlTask.Result}) With {.StartPosition = FormStartPosition.CenterParent}
            frmComprobanteXml.ShowDialog()

        Catch ex As Exception
            ImageSplash.Hide()
            MessageBox.Show($"{NameOf(VerXmlBarButtonItem_ItemClick)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ImageSplash.Hide()

            If FacturasGridView.GetSelectedRows.Count > 0 Then FacturasGridView.ClearSelection()
            SetProgramMessage(String.Empty)
            bEnableEvents = True
            EnableButtons(True)
        End Try
    End Sub

    ''' <summary>
    ''' Accepts a pending cancellation for one receipt. It verifies the stored record and the
    ''' current CFDI status first, asks the user to confirm, sends the acceptance, and then notifies
    ''' the supplier.
    ''' </summary>
    Private Async Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        If Not bEnableEvents Then Return
        bEnableEvents = False
        EnableButtons(False)

        Try
            SetProgramMessage("Aceptación cancelación")

            Dim lstFacturas As New List(Of Integer)
            For Each rowHanlde As Integer In FacturasGridView.GetSelectedRows
                If Not FacturasGridView.IsGroupRow(rowHanlde) Then
                    lstFacturas.Add(rowHanlde)
                End If
            Next

            If lstFacturas.Count <= 0 Then
                ImageSplash.Hide()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return
            End If

            ' A True result from the multiselection check ends the handler here. The Finally still
            ' restores the buttons.
            Dim VerifyMultiselectionInvoicesTask = VerifyAndGetMultiselectionInvoices(lstFacturas, True)
            Await VerifyMultiselectionInvoicesTask
            If VerifyMultiselectionInvoicesTask.Result Then Return

            ' More than one row is refused unless multiple-selection mode is configured. Even
            ' then, only the first selected row is processed below.
            If lstFacturas.Count > 1 And Not CancelacionConfigInfo.GeneralConfig.MultipleSelectionMode Then
                ImageSplash.Hide()
                MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                Return
            End If

            Dim NumDoc As Integer = lstFacturas(0)
            Dim RfcReceptor As String = FacturasGridView.GetRowCellValue(NumDoc, "RFCReceptor".ToUpper)
            ' Unlike the viewers, the connection switch and the configuration load run here on the
            ' UI thread.
            ChangeConfig99ConnectionByRFC(RfcReceptor)
            Dim configInfo As CLS_GeneralConfigInfo = (New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()

            Dim ComprobanteBal As CLS_ComprobanteBAL = New CLS_ComprobanteBAL

            Dim FacturasCancelacionBal As New CLS_FacturasCancelacion_BAL

            Dim FacturasCancelacionInfo = New CLS_FacturasCancelacion_Info
            ' The record is looked up by the row's NUM_DOC value, and the lookup result replaces
            ' the instance created on the previous line. A Nothing result means no stored record
            ' exists.
            FacturasCancelacionInfo = FacturasCancelacionBal.GetEntityObject(FacturasGridView.GetRowCellValue(lstFacturas(0), "NUM_DOC".ToUpper))

            If FacturasCancelacionInfo Is Nothing Then
                ImageSplash.Hide()
                MessageBox.Show($"No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' A record without an issuer RFC is treated as a receipt that is not present in the
            ' local systems. The user is told to answer from the SAT portal or to import the
            ' receipt first.
            If String.IsNullOrWhiteSpace(FacturasCancelacionInfo.RFCEmisor) Then
                ImageSplash.Hide()
                MessageBox.Show($"El comprobante [UUID: {FacturasCancelacionInfo.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The status query is keyed by issuer RFC, receiver RFC, total and UUID, all taken
            ' from the stored record.
            Dim CfdiStatusInfo As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(FacturasCancelacionInfo.RFCEmisor, FacturasCancelacionInfo.RFCReceptor, FacturasCancelacionInfo.Total, FacturasCancelacionInfo.UUID)
            If CfdiStatusInfo Is Nothing Then
                MessageBox.Show($"No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The status is normalized before comparing: " En proceso " is trimmed, upper-cased to
            ' "EN PROCESO", then spaces become "_", giving "EN_PROCESO". Only that value
            ' continues. Any other value, or a blank status, shows the full status details and
            ' stops.
            If String.IsNullOrWhiteSpace(CfdiStatusInfo.EstatusCancelacion) OrElse RemoveSpecialCharacters(CfdiStatusInfo.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then
                Dim cfdiStatusInfoTmp = CfdiStatusInfo
                MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbCrLf}{vbCrLf}RfcEmisor: {cfdiStatusInfoTmp.RfcEmisor}{vbCrLf}RfcReceptor: {cfdiStatusInfoTmp.RfcReceptor}{vbCrLf}Total: {cfdiStatusInfoTmp.Total}{vbCrLf}UUID: {cfdiStatusInfoTmp.UUID}{vbCrLf}CodigoEstatus: {cfdiStatusInfoTmp.CodigoEstatus}{vbCrLf}Estado: {cfdiStatusInfoTmp.Estado}{vbCrLf}EsCancelable: {cfdiStatusInfoTmp.EsCancelable}{vbCrLf}EstatusCancelacion: {cfdiStatusInfoTmp.EstatusCancelacion}",
                                "Estatus CFDI",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Return
            End If

            ImageSplash.Hide()

            ' The grid's issuer email is preferred. LoadSupplierEmail by issuer RFC is used only
            ' when the cell is blank.
            Dim EmailTo As String = FacturasGridView.GetRowCellValue(NumDoc, "EmailEmisor".ToUpper).ToString
            If String.IsNullOrWhiteSpace(EmailTo) Then
                EmailTo = LoadSupplierEmail(FacturasCancelacionInfo.RFCEmisor)
            End If

            Dim QuestionMssg As String = $"¿ACEPTAR la cancelación del comprobante [Serie: {FacturasCancelacionInfo.FolioSerie}] [Folio: {FacturasCancelacionInfo.FolioNumber}] [Proveedor: {FacturasCancelacionInfo.RFCEmisor}]?"
            ' The dialog is prefilled with the email and the question. Only a Yes result proceeds,
            ' and the user may edit the email and add comments, which are read back below.
            Dim frmResponderFactura As New xCNC120010 With {.Email = EmailTo, .QuestionMssg = QuestionMssg}
            If frmResponderFactura.ShowDialog <> DialogResult.Yes Then Exit Try

            ImageSplash.Show("Espere un momento", "Enviando respuesta...")

            ' The user's trimmed comments become the cancellation reason sent with the acceptance.
            FacturasCancelacionInfo.MotivoCancelacion = frmResponderFactura.Comments.ToString.Trim

            Dim cancelacionCfdi As New CLS_CancelacionCFDI
            ' The object is prepared by InstanceCancelacionCFDI before any call on it. If
            ' AceptarCancelacion throws, the outer Catch reports the error and no notification or
            ' reload happens.
            InstanceCancelacionCFDI(cancelacionCfdi)

            cancelacionCfdi.AceptarCancelacion(FacturasCancelacionInfo.UUID, FacturasCancelacionInfo.MotivoCancelacion)

            Dim ErrorMessage As String = Nothing

            ' Notification runs in its own Try so that a mail failure does not hide the acceptance
            ' that already succeeded. The failure text is collected and reported as a partial
            ' success.
            Try

                FacturasCancelacionInfo.EmailEmisor = frmResponderFactura.Email

                If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                    ' The admin address is appended after a semicolon, so a supplier address plus
                    ' an admin address becomes "supplier;admin" in a single field.
                    FacturasCancelacionInfo.EmailEmisor &= $";{CancelacionConfigInfo.GeneralConfig.AdminEmail}"
                End If

                cancelacionCfdi.NotificarRespuestaAProveedor(FacturasCancelacionInfo, False, frmResponderFactura.Comments)

            Catch ex As Exception

                ' Appending to Nothing yields just the exception message, so the blank check below
                ' sees a non-empty string.
                ErrorMessage &= ex.Message
            End Try

            ' The pending list is reloaded whether or not the notification failed, so the grid
            ' reflects the acceptance.
            Await LoadPendientes()

            ImageSplash.Hide()
            If String.IsNullOrWhiteSpace(ErrorMessage) Then
                MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {ErrorMessage}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            ImageSplash.Hide()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Unlike the two viewers, this Finally leaves the grid selection in place.
            ImageSplash.Hide()

            SetProgramMessage(String.Empty)
            bEnableEvents = True
            EnableButtons(True)
        End Try
    End Sub

End Class
