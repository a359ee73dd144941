' Handles three ribbon buttons on the CFDI cancellation form: rejecting a cancellation that is in
' process, querying and saving one invoice's current CFDI status, and refreshing the pending grid.
' All three share the bEnableEvents re-entrancy flag and EnableButtons, which are turned off on
' entry and restored in each Finally block, so early Returns also restore them. The reject and
' status handlers take one non-group grid row, switch the connection by the receiver RFC, load the
' record by NUM_DOC and call GetCfdiStatus with emisor, receptor, total and UUID. Rejection then
' needs an EN_PROCESO status, a confirmation dialog, the reject call and a supplier notification,
' and it finishes by reloading the pending list.
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms

Partial Public Class CancelacionCfdiForm
    Inherits eBookGeneralRibbonForm


#Region "RechazarCancelacion"

    ''' <summary>
    ''' The single-record rejection path runs only when VerifyAndGetMultiselectionInvoices returns
    ''' False. When it returns True, this handler does nothing more than its Finally cleanup.
    ''' </summary>
    Private Async Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        ' A click that arrives while another handler is running is ignored. The flag and buttons
        ' are restored in Finally, which also runs after every Return inside the Try.
        If Not Me.bEnableEvents Then Return
        Me.bEnableEvents = False
        Me.EnableButtons(False)

        Try
            'Muestra mensaje
            Me.SetProgramMessage("Rechazo cancelación")

            'Obtiene registros seleccionados
            Dim iRowsSelected As New List(Of Integer)

            ' GetSelectedRows returns row handles, which can include group rows. Group rows carry
            ' no cell values, so they are filtered out before counting.
            Dim lRowsSelected As Integer() = Me.FacturasGridView.GetSelectedRows()
            For Each iRowId As Integer In lRowsSelected
                'Verificar si no se trata de un renglón de grupo (odigo generado por el grid)
                If (Not Me.FacturasGridView.IsGroupRow(iRowId)) Then
                    iRowsSelected.Add(iRowId)
                End If
            Next

            If iRowsSelected.Count <= 0 Then
                Me.ImageSplash.Hide()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' False is passed as the second argument. Only a False result leads to the one-invoice
            ' rejection below.
            Dim bContinuar As Boolean = Await Me.VerifyAndGetMultiselectionInvoices(iRowsSelected, False)
            If Not bContinuar Then
                Dim iRowId As Integer
                'Verifica que solo tenga seleccionado un registro
                If iRowsSelected.Count > 1 Then
                    Me.ImageSplash.Hide()
                    MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                iRowId = iRowsSelected(0)

                'Actualiza el RFC del receptor
                Dim rfcPrincipal As String = Me.FacturasGridView.GetRowCellValue(iRowId, "RFCReceptor".ToUpper())
                ' The connection is switched before the configuration load and the NUM_DOC lookup,
                ' so both run after it. Unlike the status handler, this synchronous variant
                ' returns nothing that is checked.
                Me.ChangeConfig99ConnectionByRFC(rfcPrincipal)

                Dim oConfigBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL()
                oConfigBAL.LoadGeneralConfiguracion()

                Dim oComprobanteBAL As New CLS_ComprobanteBAL
                Dim oFacturaFinal As CLS_FacturasCancelacion_Info
                Dim oFacturaFinalBAL As New CLS_FacturasCancelacion_BAL

                oFacturaFinal = New CLS_FacturasCancelacion_Info()
                ' The new instance created above is replaced at once by the lookup result.
                ' iRowsSelected(0) is the same row as iRowId. A Nothing result is handled next.
                oFacturaFinal = oFacturaFinalBAL.GetEntityObject(Me.FacturasGridView.GetRowCellValue(iRowsSelected(0), "NUM_DOC".ToUpper))

                If oFacturaFinal Is Nothing Then
                    Me.ImageSplash.Hide()
                    MessageBox.Show("No se encontró el comprobante.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                ' A record found without an emisor RFC cannot be answered from here. The user is
                ' sent to the SAT portal or asked to import the invoice first.
                If String.IsNullOrWhiteSpace(oFacturaFinal.RFCEmisor) Then
                    Me.ImageSplash.Hide()
                    MessageBox.Show($"El comprobante [UUID: {oFacturaFinal.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                Dim oCfdiStatusInfo As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(oFacturaFinal.RFCEmisor, oFacturaFinal.RFCReceptor, oFacturaFinal.Total, oFacturaFinal.UUID)

                If oCfdiStatusInfo Is Nothing Then
                    MessageBox.Show("No fue posible obtener un estatus.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                ' The status text is trimmed, upper-cased, has its spaces turned into underscores
                ' and goes through RemoveSpecialCharacters before being compared. For example, "en
                ' proceso " becomes "EN PROCESO" and then "EN_PROCESO". Any other value, or a
                ' blank one, shows the full status and stops.
                If String.IsNullOrWhiteSpace(oCfdiStatusInfo.EstatusCancelacion) OrElse LORVAVEX.PROCNASA.Funciones.RemoveSpecialCharacters(oCfdiStatusInfo.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then
                    MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbCrLf}{vbCrLf}RfcEmisor: {oCfdiStatusInfo.RfcEmisor}{vbCrLf}RfcReceptor: {oCfdiStatusInfo.RfcReceptor}{vbCrLf}Total: {oCfdiStatusInfo.Total}{vbCrLf}UUID: {oCfdiStatusInfo.UUID}{vbCrLf}CodigoEstatus: {oCfdiStatusInfo.CodigoEstatus}{vbCrLf}Estado: {oCfdiStatusInfo.Estado}{vbCrLf}EsCancelable: {oCfdiStatusInfo.EsCancelable}{vbCrLf}EstatusCancelacion: {oCfdiStatusInfo.EstatusCancelacion}", "Estatus CFDI",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If
                ' The e-mail cell of the grid row comes first. LoadSupplierEmail by emisor RFC is
                ' used only when that cell is blank.
                Dim sEmail As String =
                    Me.FacturasGridView.GetRowCellValue(iRowId, "EmailEmisor".ToUpper).ToString()

                If String.IsNullOrWhiteSpace(sEmail) Then
                    sEmail = Me.LoadSupplierEmail(oFacturaFinal.RFCEmisor)
                End If

                Dim strQuestion = $"¿RECHAZAR la cancelación del comprobante [Serie: {oFacturaFinal.FolioSerie}] [Folio: {oFacturaFinal.FolioNumber}] [Proveedor: {oFacturaFinal.RFCEmisor}]?"

                ' The dialog receives the recipient and the question. Its Comments later become
                ' the rejection reason and its Email replaces the recipient, so edits made in the
                ' dialog take effect. Any result other than Yes ends the handler.
                Dim xc = New xCNC120010 With {
                    .Email = sEmail,
                    .QuestionMssg = strQuestion
                }
                Dim dlgRes As DialogResult = xc.ShowDialog()
                If dlgRes <> Windows.Forms.DialogResult.Yes Then Return
                ' The splash is shown only after confirmation, so it does not cover the dialog.
                Me.ImageSplash.Show("Espere un momento", "Enviando respuesta...")

                oFacturaFinal.MotivoCancelacion = xc.Comments.ToString().Trim()

                Dim CancelacionCFDI As New CLS_CancelacionCFDI
                InstanceCancelacionCFDI(CancelacionCFDI)
                ' The rejection is sent outside the inner Try. If it throws, the outer Catch shows
                ' the message, and the notification and the grid reload are skipped.
                CancelacionCFDI.RechazarCancelacion(oFacturaFinal.UUID, oFacturaFinal.MotivoCancelacion)

                Dim sError As String = Nothing
                ' A notification failure is collected in sError instead of aborting. The grid is
                ' still reloaded and the user gets a warning instead of the success message.
                Try
                    oFacturaFinal.EmailEmisor = xc.Email
                    If Not Me.CancelacionConfigInfo Is Nothing AndAlso
                   Not String.IsNullOrEmpty(Me.CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                        ' When an admin e-mail is configured, it is appended after a semicolon to
                        ' the supplier address, so the notification goes to both.
                        oFacturaFinal.EmailEmisor &= ";" & Me.CancelacionConfigInfo.GeneralConfig.AdminEmail
                    End If

                    CancelacionCFDI.NotificarRespuestaAProveedor(oFacturaFinal, True, xc.Comments)
                Catch ex As Exception
                    sError &= ex.Message
                End Try

                ' The pending list is reloaded only after the rejection succeeded, so the grid
                ' reflects the new state.
                Await Me.LoadPendientes()

                Me.ImageSplash.Hide()

                If String.IsNullOrWhiteSpace(sError) Then
                    MessageBox.Show("Proceso finalizado correctamente.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {sError}", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        Catch ex As Exception
            ' Hide is also called in Finally. Calling it here dismisses the splash before the
            ' error message box appears.
            Me.ImageSplash.Hide()
            MessageBox.Show(ex.Message, "Información",
                MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            'Oculta mensaje
            Me.ImageSplash.Hide()
            Me.SetProgramMessage(String.Empty)
            Me.bEnableEvents = True
            Me.EnableButtons(True)
        End Try
    End Sub

#End Region

#Region "StatusBarButtonItem_ItemClick"

    ''' <summary>
    ''' Shows the current CFDI status of one invoice and saves that status on its record. Unlike
    ''' rejection, there is no multiselection path: exactly one non-group row is required.
    ''' </summary>
    Private Async Sub StatusBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles StatusBarButtonItem.ItemClick
        If Not Me.bEnableEvents Then Return
        Me.bEnableEvents = False
        Me.EnableButtons(False)


        Try
            'Obtiene registros seleccionados
            Dim iRowsSelected As New List(Of Integer)

            Dim lRowsSelected As Integer() = Me.FacturasGridView.GetSelectedRows()
            For Each iSelectedRow As Integer In lRowsSelected
                'Verificar si no se trata de un renglón de grupo (odigo generado por el grid)
                If (Not Me.FacturasGridView.IsGroupRow(iSelectedRow)) Then
                    iRowsSelected.Add(iSelectedRow)
                End If
            Next

            If iRowsSelected.Count <= 0 Then
                Me.ImageSplash.Hide()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            'Verifica que solo tenga seleccionado un registro
            If iRowsSelected.Count > 1 Then
                Me.ImageSplash.Hide()
                MessageBox.Show("Debe seleccionar solo un comprobante.", "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim iRowId As Integer = iRowsSelected(0)

            ' The splash stays up through the connection change, the lookup and the background
            ' query. It is hidden before any result message.
            Me.ImageSplash.Show("Espere un momento", "Consultando estatus del comprobante")

            'Actualiza el RFC del receptor
            Dim rfcPrincipal As String = Me.FacturasGridView.GetRowCellValue(iRowId, "RFCReceptor".ToUpper())
            ' The async variant reports whether to continue. Exit Sub on False shows no message
            ' here, but the Finally still hides the splash and re-enables the buttons.
            Dim bContinuar As Boolean = Await Me.ChangeConfig99ConnectionByRFCAsync(rfcPrincipal)

            If Not bContinuar Then
                Exit Sub
            End If

            Dim oFacturasFinalBAL As New CLS_FacturasCancelacion_BAL()
            Dim oFacturaFinal As CLS_FacturasCancelacion_Info = oFacturasFinalBAL.GetEntityObject(Me.FacturasGridView.GetRowCellValue(iRowId, "NUM_DOC".ToUpper()))

            If oFacturaFinal Is Nothing Then
                Me.ImageSplash.Hide()
                MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The emisor, receptor and UUID are checked before querying because they are the keys
            ' passed to GetCfdiStatus.
            If String.IsNullOrWhiteSpace(oFacturaFinal.RFCEmisor) OrElse String.IsNullOrWhiteSpace(oFacturaFinal.RFCReceptor) OrElse String.IsNullOrWhiteSpace(oFacturaFinal.UUID) Then
                Me.ImageSplash.Hide()
                MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The status query and the save run on a worker thread so the UI stays responsive. The
            ' lambda changes the captured oFacturaFinal. Exceptions are caught inside and turned
            ' into a Nothing result, so awaiting does not rethrow them.
            Dim oProcess As Task(Of CLS_CfdiStatusInfo) = Task.Run(
            Function()
                Try
                    Dim oStatus As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(oFacturaFinal.RFCEmisor, oFacturaFinal.RFCReceptor, oFacturaFinal.Total, oFacturaFinal.UUID)
                    Dim oFacturasFinalBAL2 As New CLS_FacturasCancelacion_BAL()
                    ' The status text is converted with GetEnumEstatusCancelacion before saving,
                    ' so the stored record follows the latest query. If GetCfdiStatus returned
                    ' Nothing, reading EstatusCancelacion throws, the Catch reports it and Nothing
                    ' is returned.
                    oFacturaFinal.EstatusCancelacion = CLS_CancelacionCFDI.GetEnumEstatusCancelacion(oStatus.EstatusCancelacion)
                    oFacturasFinalBAL2.Save(oFacturaFinal)
                    Return oStatus
                Catch ex As Exception
                    ShowMessageBox($"Ocurrió un conflicto al consultar el estatus del comprobante: {ex.Message}", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return Nothing
                End Try
            End Function)

            Await oProcess

            Me.ImageSplash.Hide()

            ' After the Await the task is complete, so Result does not block. Nothing here means
            ' the query failed or returned nothing.
            If oProcess.Result Is Nothing Then
                MessageBox.Show("No fue posible obtener un estatus.", "Información",
                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                With oProcess.Result
                    ' Builds one line per status field for a single summary message.
                    Dim sbStatus As New StringBuilder()

                    sbStatus.AppendLine($"Código Estatus: {.CodigoEstatus}")
                    sbStatus.AppendLine($"Rfc Emisor: {.RfcEmisor}")
                    sbStatus.AppendLine($"Rfc Receptor: {.RfcReceptor}")
                    sbStatus.AppendLine($"Total: {.Total}")
                    sbStatus.AppendLine($"UUID: {.UUID}")
                    sbStatus.AppendLine($"Estado: {.Estado}")
                    sbStatus.AppendLine($"Es Cancelable: {.EsCancelable}")
                    sbStatus.AppendLine($"Estatus Cancelación: {.EstatusCancelacion}")

                    MessageBox.Show(sbStatus.ToString(), "Estatus CFDI",
                                   MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
            End If
        Catch ex As Exception
            ' The handler name is prefixed so errors that escape the worker lambda can be told
            ' apart from other messages.
            MessageBox.Show($"StatusBarButtonItem_ItemClick: {ex.Message}", "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.bEnableEvents = True
            Me.ImageSplash.Hide()
            Me.EnableButtons(True)
        End Try

    End Sub

#End Region

#Region "RefreshBarButtonItem_ItemClick"

    ''' <summary>
    ''' Reloads the pending grid from scratch. It uses the same re-entrancy flag and button locking
    ''' as the other handlers.
    ''' </summary>
    Private Async Sub RefreshBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RefreshBarButtonItem.ItemClick
        If Not Me.bEnableEvents Then Exit Sub
        Me.bEnableEvents = False
        Me.EnableButtons(False)

        Try
            ' The flag is cleared as the first step of the refresh, before any reload call.
            Me.show_message_time_without_consult = False
            Me.ImageSplash.Show("Refrescando datos", "Consultando información...")
            'Actualiza los uuid del Grid
            Me.LoadedUuids.Clear()
            ' The order matters: LoadedUuids is emptied and the last consult date is fetched
            ' before LoadPendientes(True), so the reload starts with an empty UUID set.
            Await Me.GetLastConsultDate()
            Await Me.LoadPendientes(True)
            Me.ImageSplash.Hide()
        Catch ex As Exception
            Me.ImageSplash.Hide()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            Me.ImageSplash.Hide()
            Me.bEnableEvents = True
            Me.EnableButtons(True)
        End Try
    End Sub

#End Region

End Class
