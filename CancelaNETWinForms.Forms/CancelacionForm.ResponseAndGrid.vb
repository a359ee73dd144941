' Lets the user accept or reject a pending CFDI cancellation request picked in FacturasGridView,
' and handles the grid's row colouring, find panel, single selection, Excel export, layout saving
' and the first-show processing of queued entries. The accept and reject handlers follow the same
' path: check the selection, switch the connection by the row's RFC, load the document record,
' confirm with the status service that the cancellation is still "EN_PROCESO", ask the user
' through xCNC120010, send the response, notify by email, and reload the pending list through
' LoadPendientes. The shared bEnableEvents flag blocks re-entry while a handler runs, and each
' Finally block restores it.
Imports System.ComponentModel
Imports System.Threading
Imports DevExpress.Data
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask

Partial Public Class CancelacionForm
    Inherits eBookGeneralRibbonForm

#Region "Variables"

#End Region '/Variables

#Region "Events"

    ''' <summary>
    ''' Sends an acceptance for the selected request. The second argument to
    ''' NotificarRespuestaAProveedor is False here and True in the reject handler; that is the only
    ''' difference in the notification call.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        ' Re-entry guard: a second click while this handler runs returns at once. Every Exit Sub
        ' below still passes through Finally, which sets the flag back to True, so an early exit
        ' never leaves the buttons dead.
        If Not bEnableEvents Then Return
        bEnableEvents = False

        Me.Cursor = Cursors.WaitCursor

        ' The wait form is only displayed after the user confirms. The CloseWaitForm calls before
        ' that point only act if it happens to be visible.
        Dim wSplash As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Dim msg As String

        Try
            SetProgramMessage("Aceptación cancelación")

            ' Group rows have no data of their own, so they are dropped and only real data row
            ' handles are kept.
            Dim SelectedRows As New List(Of Integer)
            For Each selRowHandle As Integer In FacturasGridView.GetSelectedRows()
                If FacturasGridView.IsGroupRow(selRowHandle) Then Continue For
                SelectedRows.Add(selRowHandle)
            Next

            If SelectedRows.Count <= 0 Then
                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' When VerifyAndGetMultiselectionInvoices returns True, the handler stops with no
            ' further message. The True argument marks this as the accept path; the reject handler
            ' passes False.
            If VerifyAndGetMultiselectionInvoices(SelectedRows, True) Then
                Exit Sub
            End If

            ' Accepting several rows is allowed only when MultipleSelectionMode is on. Even then,
            ' only the first handle in SelectedRows is processed below.
            If SelectedRows.Count > 1 And Not CancelacionConfigInfo.GeneralConfig.MultipleSelectionMode Then
                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' All lookups that follow read from this first selected data row.
            Dim RowHandle As Integer = SelectedRows(0)

            'Buscar la configuracion acorde al PrefijoPrivado
            Dim RFC = CStr(FacturasGridView.GetRowCellValue(RowHandle,
                                                              If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.UserCancela,
                                                                  "RFCEmisor", "RFCReceptor").ToUpper))

            ' The RFC comes from the RFCEmisor column when TipoPendiente is UserCancela and from
            ' RFCReceptor otherwise, with the column name uppercased. The connection switch runs
            ' before the configuration and document loads that follow.
            ChangeConfig99ConnectionByRFC(RFC)

            Dim GeneralConfigBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
            GeneralConfigBAL.LoadGeneralConfiguracion()

            Dim ComprobanteBAL As New CLS_ComprobanteBAL

            Dim FacturasCancelacion_BAL As New CLS_FacturasCancelacion_BAL
            Dim FacturasCancelacion_Info As New CLS_FacturasCancelacion_Info

            ' Loads the stored record by the row's NUM_DOC value. Every later step uses this
            ' record, not the grid cells.
            FacturasCancelacion_Info = FacturasCancelacion_BAL.GetEntityObject(FacturasGridView.GetRowCellValue(SelectedRows(0), "NUM_DOC".ToUpper))

            If FacturasCancelacion_Info Is Nothing Then
                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
                MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' A blank emitter RFC means the document was not found in the local systems. The
            ' response must then be given elsewhere, as the message tells the user.
            If String.IsNullOrWhiteSpace(FacturasCancelacion_Info.RFCEmisor) Then
                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
                MessageBox.Show($"El comprobante [UUID: {FacturasCancelacion_Info.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Asks the status service using the emitter, receiver, total and UUID. A Nothing
            ' result ends the handler; Finally still resets the cursor and the flag.
            Dim CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(FacturasCancelacion_Info.RFCEmisor,
                                                                  FacturasCancelacion_Info.RFCReceptor,
                                                                  FacturasCancelacion_Info.Total,
                                                                  FacturasCancelacion_Info.UUID)

            If CfdiStatusInfo Is Nothing Then
                MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The status is normalised before comparing: " En proceso " is trimmed to "En
            ' proceso", uppercased to "EN PROCESO" and has its space turned into "EN_PROCESO"
            ' before RemoveSpecialCharacters runs. Any other value, or a blank one, shows the full
            ' status and stops.
            If String.IsNullOrWhiteSpace(CfdiStatusInfo.EstatusCancelacion) OrElse
               Funciones.RemoveSpecialCharacters(CfdiStatusInfo.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then

                With CfdiStatusInfo
                    MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbCrLf & vbCrLf}RfcEmisor: {CfdiStatusInfo.RfcEmisor}{vbCrLf}RfcReceptor: {CfdiStatusInfo.RfcReceptor}{vbCrLf}Total: {CfdiStatusInfo.Total}{vbCrLf}UUID: {CfdiStatusInfo.UUID}{vbCrLf}CodigoEstatus: {CfdiStatusInfo.CodigoEstatus}{vbCrLf}Estado: {CfdiStatusInfo.Estado}{vbCrLf}EsCancelable: {CfdiStatusInfo.EsCancelable}{vbCrLf}EstatusCancelacion: {CfdiStatusInfo.EstatusCancelacion}", "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
                Exit Sub
            End If

            'Preguntar si desea aceptar la cancelación.
            If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()

            ' The email comes from the grid's EMAILEMISOR cell. If that is blank, it is looked up
            ' by emitter RFC. The dialog below shows it and may return an edited address.
            Dim Email As String = FacturasGridView.GetRowCellValue(RowHandle, "EmailEmisor".ToUpper).ToString
            If String.IsNullOrWhiteSpace(Email) Then Email = LoadSupplierEmail(FacturasCancelacion_Info.RFCEmisor)

            Dim Mssg As String = $"¿ACEPTAR la cancelación del comprobante [Serie: {FacturasCancelacion_Info.FolioSerie}] [Folio: {FacturasCancelacion_Info.FolioNumber}] [Proveedor: {FacturasCancelacion_Info.RFCEmisor}]?"
            Dim QuestionDialog As New xCNC120010 With {.Email = Email, .QuestionMssg = Mssg}

            ' Only a Yes result proceeds. Any other result falls through to Finally without
            ' sending anything.
            If QuestionDialog.ShowDialog() = Windows.Forms.DialogResult.Yes Then

                wSplash.ShowWaitForm()
                wSplash.SetWaitFormCaption("Espere un momento...")
                wSplash.SetWaitFormDescription("Enviando respuesta...")

                ' The trimmed dialog comments become the reason that is sent with the response.
                FacturasCancelacion_Info.MotivoCancelacion = QuestionDialog.Comments.ToString.Trim

                'Aceptar
                Dim AceptarCancelacion As New CLS_CancelacionCFDI
                ' The CLS_CancelacionCFDI object is set up by InstanceCancelacionCFDI before any
                ' call on it. If AceptarCancelacion throws, control goes to the outer Catch and no
                ' notification is sent.
                InstanceCancelacionCFDI(AceptarCancelacion)

                AceptarCancelacion.AceptarCancelacion(FacturasCancelacion_Info.UUID, FacturasCancelacion_Info.MotivoCancelacion)
                ' msg gathers only notification errors, so it is cleared after the response
                ' succeeds.
                msg = Nothing

                'Enviar notificación
                Try
                    ' Recipients are the dialog's address plus the admin address when one is set,
                    ' joined by ";": "Proveedor" and "Admin" become "Proveedor;Admin".
                    FacturasCancelacion_Info.EmailEmisor = QuestionDialog.Email
                    If CancelacionConfigInfo IsNot Nothing AndAlso
                   Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                        FacturasCancelacion_Info.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                    End If

                    With AceptarCancelacion
                        .NotificarRespuestaAProveedor(FacturasCancelacion_Info,
                            False,
                            QuestionDialog.Comments)
                    End With

                Catch ex As Exception
                    ' A notification failure is appended to msg rather than thrown. The response
                    ' already sent stands, and the final message becomes a warning.
                    msg &= ex.Message
                End Try

                'Volver a cargar las facturas pendientes de cancelar.
                Callback.RunMethod(New Thread(
                      Sub()
                          ' Reloads the pending list through Callback.RunMethod wrapped in a new
                          ' Thread. This runs whether or not the notification failed.
                          LoadPendientes(False)
                      End Sub))

                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()

                ' A blank msg means both the response and the notification completed.
                If String.IsNullOrWhiteSpace(msg) Then
                    MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Proceso finalizado, sin embargo ocurrieron algunos errores: " & msg, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

            End If


        Catch ex As Exception
            ' Any exception from the response or the loads is shown as is. Finally then resets the
            ' program message, the cursor and the flag.
            If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()

            SetProgramMessage(String.Empty)

            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try

    End Sub

    ''' <summary>
    ''' Sends a rejection for the selected request. It follows the accept handler step for step,
    ''' with the differences noted below.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        If Not bEnableEvents Then Return
        bEnableEvents = False

        Me.Cursor = Cursors.WaitCursor

        Dim wSplash As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Dim msg As String

        Try
            SetProgramMessage("Rechazo cancelación")

            Dim SelectedRows As New List(Of Integer)
            For Each selRowHandle As Integer In FacturasGridView.GetSelectedRows()
                If FacturasGridView.IsGroupRow(selRowHandle) Then Continue For
                SelectedRows.Add(selRowHandle)
            Next

            If SelectedRows.Count <= 0 Then
                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' False marks this as the reject path for VerifyAndGetMultiselectionInvoices. A True
            ' return ends the handler silently.
            If VerifyAndGetMultiselectionInvoices(SelectedRows, False) Then
                Exit Sub
            End If

            ' Unlike accepting, rejecting always needs exactly one row, whatever
            ' MultipleSelectionMode says.
            If SelectedRows.Count > 1 Then
                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim RowHandle As Integer = SelectedRows(0)

            'Buscar la configuracion acorde al PrefijoPrivado
            Dim RFC = CStr(FacturasGridView.GetRowCellValue(RowHandle,
                                                              If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.UserCancela,
                                                                  "RFCEmisor", "RFCReceptor").ToUpper))

            ' The RFC column is chosen by TipoPendiente just as in the accept handler, before the
            ' configuration and record are loaded.
            ChangeConfig99ConnectionByRFC(RFC)

            Dim GeneralConfigBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
            GeneralConfigBAL.LoadGeneralConfiguracion()

            Dim ComprobanteBAL As New CLS_ComprobanteBAL

            Dim FacturasCancelacion_BAL As New CLS_FacturasCancelacion_BAL
            Dim FacturasCancelacion_Info As New CLS_FacturasCancelacion_Info

            ' The record comes from the first selected row's NUM_DOC value. A missing record or a
            ' blank emitter RFC stops the handler below.
            FacturasCancelacion_Info = FacturasCancelacion_BAL.GetEntityObject(FacturasGridView.GetRowCellValue(SelectedRows(0), "NUM_DOC".ToUpper))

            If FacturasCancelacion_Info Is Nothing Then
                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
                MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(FacturasCancelacion_Info.RFCEmisor) Then
                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
                MessageBox.Show($"El comprobante [UUID: {FacturasCancelacion_Info.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The rejection is only sent if the status service reports "EN_PROCESO" after the same
            ' normalisation used for accepting.
            Dim CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(FacturasCancelacion_Info.RFCEmisor,
                                                                  FacturasCancelacion_Info.RFCReceptor,
                                                                  FacturasCancelacion_Info.Total,
                                                                  FacturasCancelacion_Info.UUID)
            If CfdiStatusInfo Is Nothing Then
                MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(CfdiStatusInfo.EstatusCancelacion) OrElse
               Funciones.RemoveSpecialCharacters(CfdiStatusInfo.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then

                With CfdiStatusInfo
                    MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbCrLf & vbCrLf}RfcEmisor: {CfdiStatusInfo.RfcEmisor}{vbCrLf}RfcReceptor: {CfdiStatusInfo.RfcReceptor}{vbCrLf}Total: {CfdiStatusInfo.Total}{vbCrLf}UUID: {CfdiStatusInfo.UUID}{vbCrLf}CodigoEstatus: {CfdiStatusInfo.CodigoEstatus}{vbCrLf}Estado: {CfdiStatusInfo.Estado}{vbCrLf}EsCancelable: {CfdiStatusInfo.EsCancelable}{vbCrLf}EstatusCancelacion: {CfdiStatusInfo.EstatusCancelacion}", "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
                Exit Sub
            End If

            'Preguntar si desea rechazar la cancelación.
            Dim Email As String = FacturasGridView.GetRowCellValue(RowHandle, "EmailEmisor".ToUpper).ToString
            ' A blank grid email falls back to the address looked up by emitter RFC.
            If String.IsNullOrWhiteSpace(Email) Then Email = LoadSupplierEmail(FacturasCancelacion_Info.RFCEmisor)

            Dim Mssg As String = $"¿RECHAZAR la cancelación del comprobante [Serie: {FacturasCancelacion_Info.FolioSerie}] [Folio: {FacturasCancelacion_Info.FolioNumber}] [Proveedor: {FacturasCancelacion_Info.RFCEmisor}]?"
            Dim QuestionDialog As New xCNC120010 With {.Email = Email, .QuestionMssg = Mssg}

            ' The wait form was never shown before this point, so no close is needed before the
            ' dialog opens.
            If QuestionDialog.ShowDialog() = Windows.Forms.DialogResult.Yes Then

                wSplash.ShowWaitForm()
                wSplash.SetWaitFormCaption("Espere un momento...")
                wSplash.SetWaitFormDescription("Enviando respuesta...")

                FacturasCancelacion_Info.MotivoCancelacion = QuestionDialog.Comments.ToString.Trim

                'Rechazar
                Dim RechazarCancelacion As New CLS_CancelacionCFDI
                ' If RechazarCancelacion throws, the outer Catch shows the error and no
                ' notification goes out.
                InstanceCancelacionCFDI(RechazarCancelacion)

                RechazarCancelacion.RechazarCancelacion(FacturasCancelacion_Info.UUID, FacturasCancelacion_Info.MotivoCancelacion)
                msg = Nothing

                'Enviar notificación
                Try
                    FacturasCancelacion_Info.EmailEmisor = QuestionDialog.Email
                    ' This test is equivalent to the IsNullOrEmpty check in the accept handler.
                    ' The admin address is appended after ";" only when it is non-empty.
                    If CancelacionConfigInfo IsNot Nothing AndAlso
                   CancelacionConfigInfo.GeneralConfig.AdminEmail IsNot Nothing AndAlso
                   CancelacionConfigInfo.GeneralConfig.AdminEmail.Length > 0 Then
                        FacturasCancelacion_Info.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                    End If

                    With RechazarCancelacion
                        .NotificarRespuestaAProveedor(
                            FacturasCancelacion_Info,
                            True,
                            QuestionDialog.Comments)
                    End With

                Catch ex As Exception
                    ' Notification errors only turn the final message into a warning. The
                    ' rejection already sent is not undone.
                    msg &= ex.Message
                End Try

                'Volver a cargar las facturas pendientes de cancelar.
                Callback.RunMethod(New Thread(
                      Sub()
                          ' The pending list is reloaded the same way as after an acceptance.
                          LoadPendientes(False)
                      End Sub))

                If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()

                If String.IsNullOrWhiteSpace(msg) Then
                    MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("Proceso finalizado, sin embargo ocurrieron algunos errores: " & msg, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If

        Catch ex As Exception
            If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If wSplash.IsSplashFormVisible Then wSplash.CloseWaitForm()

            SetProgramMessage(String.Empty)

            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Colours each row as it is drawn. The salmon gradient marks rows missing the emitter RFC or
    ''' the request date. The yellow gradient is assigned later, so it overrides salmon when both
    ''' apply.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try

            Dim RFCEmisor As String = FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper)
            Dim FechaSolicitudCancelacion As String = FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitudCancelacion".ToUpper)

            If String.IsNullOrWhiteSpace(RFCEmisor) OrElse
                String.IsNullOrWhiteSpace(FechaSolicitudCancelacion) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If

            ' The yellow check only applies to rows whose EstatusCancelacion equals 6.
            Dim EstatusCancelacion As Integer = FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper)

            If EstatusCancelacion = 6 Then
                Dim FechaSolicitud As Date = FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitudCancelacion".ToUpper)
                If Not String.IsNullOrEmpty(FechaSolicitud) Then
                    ' The colour depends on ValidarDias. If it returns 50 hours, then 50 ≥ 48 and
                    ' the row turns yellow; 47 hours leaves it unchanged.
                    Dim Resultado As TimeSpan = ValidarDias(FechaSolicitud)
                    If Resultado >= New TimeSpan(48, 0, 0) Then 'son horas
                        e.Appearance.BackColor = Color.Yellow
                        e.Appearance.BackColor2 = Color.LightYellow

                        ' The note is written only when MENSAJE is blank, so a message already
                        ' present is kept. Repeated repaints do not overwrite it.
                        If String.IsNullOrWhiteSpace(FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString) Then
                            FacturasGridView.SetRowCellValue(e.RowHandle, "MENSAJE", "Ya pasaron más de 48 horas sin responder.")
                        End If
                    End If
                End If

            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the grid's find panel: each click hides it if it is visible and shows it otherwise.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If FacturasGridView.IsFindPanelVisible Then
            FacturasGridView.HideFindPanel()
        Else
            FacturasGridView.ShowFindPanel()
        End If

    End Sub

    ''' <summary>
    ''' When a row is added to the selection, every other selected row is unselected and only
    ''' e.ControllerRow is kept. This keeps the selection to one row when the handler receives the
    ''' grid's events.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If e.Action = CollectionChangeAction.Add Then
                For Each rowhandle In FacturasGridView.GetSelectedRows
                    If rowhandle <> e.ControllerRow Then FacturasGridView.UnselectRow(rowhandle)
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the grid to Excel and opens the file, guarded by the same bEnableEvents flag as the
    ''' response buttons.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If Not bEnableEvents Then Return
        bEnableEvents = False

        Me.Cursor = Cursors.WaitCursor

        Try

            ' An empty grid or one with no data source ends quietly. Finally still restores the
            ' cursor and the flag.
            If FacturasGridView Is Nothing OrElse
               FacturasGridView.RowCount <= 0 OrElse
               FacturasGridControl Is Nothing OrElse
               FacturasGridControl.DataSource Is Nothing Then Exit Sub

            CLS_Excel.ExportAndOpenExcelFile(FacturasGridControl)

        Catch ex As Exception
            MessageBox.Show($"ExportarExcelBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Saves the grid layout keyed by the form name and TipoPendiente as text, so each pending type
    ''' keeps its own layout. Errors are ignored so that closing the form is never blocked.
    ''' </summary>
    Private Sub CancelacionForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim Client As New CLS_xtraGridControl
            Client.SaveDevexpressLayout(Me.Name, CStr(TipoPendiente), FacturasGridView)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Processes the queued ProjectandUUIDs entries once the form is shown. Each key and value pair
    ''' is sent to EnviarUUIDAuditaNEt only when the configured data source is AUDITANET, compared
    ''' after uppercasing.
    ''' </summary>
    Private Sub CancelacionForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If ProjectandUUIDs.Count > 0 Then
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                For Each kvp As KeyValuePair(Of String, String) In ProjectandUUIDs
                    EnviarUUIDAuditaNEt(kvp.Key, kvp.Value)
                Next
            End If
            ' The queue is cleared and the table refreshed whenever it had entries, even if the
            ' data source did not match and nothing was sent.
            ProjectandUUIDs.Clear()
            ContAuto = 1
            ActualizarTabla()

        End If
    End Sub

#End Region '/Events

End Class
