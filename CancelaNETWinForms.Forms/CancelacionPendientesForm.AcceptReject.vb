' Handles the ribbon and grid events for a list of pending CFDI cancellation requests: accepting
' or rejecting one request, colouring rows, toggling the find panel and keeping the grid to one
' selected row. Accept and reject follow the same path. Each takes exactly one data row and
' switches the connection by that row's RFC. It then loads the request by NUM_DOC and checks live
' that its cancellation status is in process. A dialog collects the email and comments before the
' response is sent and the supplier is notified. The pending list is then reloaded. Both handlers
' use the shared bEnableEvents flag as a re-entry guard and restore it in Finally.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA

Partial Public Class CancelacionPendientesForm
    Inherits eBookGeneralRibbonForm

    ''' <summary>
    ''' Accepts the cancellation request on the single selected row, after checking that the request
    ''' exists locally and is still in process.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick

        ' While one handler runs, bEnableEvents is False, so a second click on either button
        ' returns at once; every exit, including each early Exit Sub below, reaches the Finally
        ' block that sets it back to True.
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        ' The manager is created up front so every exit path can close its wait form; the wait
        ' form itself is only shown once the user confirms in the dialog.
        Dim SplashManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Try
            SetProgramMessage("Aceptación cancelación")
            Dim RowInxList As New List(Of Integer)
            Dim iRowInx As Integer, RFC As String
            Dim FacturaCancelacion As CLS_FacturasCancelacion_Info

            'determinar el numero de fila.
            For Each iRowInx In FacturasGridView.GetSelectedRows
                If Not FacturasGridView.IsGroupRow(iRowInx) Then
                    RowInxList.Add(iRowInx)
                End If
            Next

            ' Exactly one data row is required. For example, two selected rows give Count = 2,
            ' show the message and exit; Finally still resets the cursor and the flag.
            If RowInxList.Count <= 0 Then
                If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            ElseIf RowInxList.Count > 1 Then
                If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            iRowInx = RowInxList(0)

            ' The RFC that picks the connection depends on TipoPendiente: for Recibida it is the
            ' issuer column (RFCEMISOR), otherwise the receiver column (RFCRECEPTOR). Column names
            ' are upper-cased to match the grid's field names.
            RFC = FacturasGridView.GetRowCellValue(iRowInx, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibida, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
            ' The connection must be switched before the configuration load and the entity lookup
            ' below, because both run against whichever connection is active.
            ChangeConfig99ConnectionByRFC(RFC)
            Dim ConfigBal = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
            ConfigBal.LoadGeneralConfiguracion()
            Dim CfdiBal As New CLS_ComprobanteBAL
            Dim FacturasCancelacionBal As New CLS_FacturasCancelacion_BAL
            FacturaCancelacion = New CLS_FacturasCancelacion_Info
            ' The request is loaded fresh from the row's NUM_DOC value rather than read from the
            ' grid cells.
            FacturaCancelacion = FacturasCancelacionBal.GetEntityObject(FacturasGridView.GetRowCellValue(RowInxList(0), "NUM_DOC".ToUpper))

            If FacturaCancelacion Is Nothing Then
                If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
                MessageBox.Show("No se encontró el comprobante.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' An empty issuer RFC means the document is not held locally, so the user is told to
            ' answer elsewhere; FacturasGridView_RowStyle paints these same rows salmon.
            If String.IsNullOrWhiteSpace(FacturaCancelacion.RFCEmisor) Then
                If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
                MessageBox.Show($"El comprobante [UUID: {FacturaCancelacion.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). " &
                                "Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.",
                                "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Queries the live CFDI status using issuer, receiver, total and UUID; the answer
            ' decides whether a response may be sent.
            Dim CfdiStatus = CLS_ComprobanteBAL.GetCfdiStatus(FacturaCancelacion.RFCEmisor,
                                                              FacturaCancelacion.RFCReceptor,
                                                              FacturaCancelacion.Total,
                                                              FacturaCancelacion.UUID)

            If CfdiStatus Is Nothing Then
                MessageBox.Show("No fue posible obtener un estatus.", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The status text is trimmed, upper-cased, spaces become underscores, then special
            ' characters are removed, so "En proceso" becomes "EN_PROCESO" and passes. Any other
            ' or empty status shows every status field and exits without sending anything.
            If String.IsNullOrWhiteSpace(CfdiStatus.EstatusCancelacion) OrElse
                    Funciones.RemoveSpecialCharacters(CfdiStatus.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then
                With CfdiStatus
                    MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbCrLf}{vbCrLf}RfcEmisor: {.RfcEmisor}{vbCrLf}RfcReceptor: {.RfcReceptor}{vbCrLf}Total: {.Total}{vbCrLf}UUID: {.UUID}{vbCrLf}CodigoEstatus: {.CodigoEstatus}{vbCrLf}Estado: {.Estado}{vbCrLf}EsCancelable: {.EsCancelable}{vbCrLf}EstatusCancelacion: {.EstatusCancelacion}",
                                    "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
                Exit Sub
            End If

            ' The wait form is closed before the modal dialog opens, so the dialog is not covered.
            If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
            Dim Email As String, qMsg As String
            Email = FacturasGridView.GetRowCellValue(iRowInx, "EmailEmisor".ToUpper).ToString()
            ' The grid's email column is used first; only when it is blank is the supplier email
            ' looked up by issuer RFC.
            If String.IsNullOrWhiteSpace(Email) Then Email = LoadSupplierEmail(FacturaCancelacion.RFCEmisor)
            qMsg = $"¿ACEPTAR la cancelación del comprobante [Serie: {FacturaCancelacion.FolioSerie}] [Folio: {FacturaCancelacion.FolioNumber}] [Proveedor: {FacturaCancelacion.RFCEmisor}]?"
            ' The dialog shows the question with the email prefilled. It returns the user's choice
            ' and exposes the edited Email and the Comments.
            Dim FormRespuesta As New xCNC120010 With {.Email = Email, .QuestionMssg = qMsg}
            ' Any result other than Yes ends the handler before anything is sent.
            If FormRespuesta.ShowDialog() <> DialogResult.Yes Then
                Exit Sub
            End If
            SplashManager.ShowWaitForm()
            SplashManager.SetWaitFormCaption("Espere un momento...")
            SplashManager.SetWaitFormDescription($"Enviando respuesta...")

            ' The trimmed comments become the stated reason and are passed with the UUID in the
            ' accept call.
            FacturaCancelacion.MotivoCancelacion = FormRespuesta.Comments.ToString.Trim
            Dim CancelacionCfdi As New CLS_CancelacionCFDI
            ' InstanceCancelacionCFDI prepares the new object; it must run before
            ' AceptarCancelacion or NotificarRespuestaAProveedor is called on it.
            InstanceCancelacionCFDI(CancelacionCfdi)
            ' This call is outside the inner Try. If it throws, the outer Catch shows the error,
            ' and neither the notification nor the reload happens.
            CancelacionCfdi.AceptarCancelacion(FacturaCancelacion.UUID, FacturaCancelacion.MotivoCancelacion)
            Dim sError As String = Nothing
            ' Notification errors are collected in sError instead of aborting, because by this
            ' point the response has already been sent.
            Try
                FacturaCancelacion.EmailEmisor = FormRespuesta.Email
                If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                    ' The admin address is appended with a semicolon separator, for example
                    ' "proveedor@x" becomes "proveedor@x;admin@y", so both receive the
                    ' notification.
                    FacturaCancelacion.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                End If
                ' False marks the notification as an acceptance; the reject handler passes True.
                CancelacionCfdi.NotificarRespuestaAProveedor(FacturaCancelacion, False, FormRespuesta.Comments)
            Catch ex As Exception
                sError &= ex.Message
            End Try

            ' The pending list is refreshed through Callback.RunMethod with a new thread running
            ' LoadPendientes(False), after the response and notification.
            Callback.RunMethod(New Threading.Thread(Sub() LoadPendientes(False)))
            If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
            ' sError stays Nothing when notification succeeded, giving the plain success message;
            ' otherwise the collected text is shown as a warning.
            If String.IsNullOrWhiteSpace(sError) Then
                MessageBox.Show("Proceso finalizado correctamente.", "Información",
                                 MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {sError}", "Información",
                                 MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            ' Any exception not caught above, including one from the accept call, lands here,
            ' closes the wait form and shows only the exception message.
            If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
            MessageBox.Show(ex.Message, "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' Finally runs after every Exit Sub inside the Try as well, so the wait form, status
            ' message, cursor and event flag are always restored.
            If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
            SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Rejects the cancellation request on the single selected row. It follows the accept handler
    ''' step for step, differing in the service call and the notification flag.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick

        ' Shares bEnableEvents with the accept handler, so accept and reject cannot overlap.
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Dim SplashManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Try
            SetProgramMessage("Rechazo cancelación")
            Dim RowInxList As New List(Of Integer)
            Dim iRowInx As Integer, RFC As String
            Dim FacturaCancelacion As CLS_FacturasCancelacion_Info

            ' Group header rows are skipped so only data rows are counted toward the single-row
            ' rule.
            For Each iRowInx In FacturasGridView.GetSelectedRows
                If Not FacturasGridView.IsGroupRow(iRowInx) Then
                    RowInxList.Add(iRowInx)
                End If
            Next

            If RowInxList.Count <= 0 Then
                If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            ElseIf RowInxList.Count > 1 Then
                If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            iRowInx = RowInxList(0)
            ' Issuer or receiver RFC is chosen by TipoPendiente as in the accept handler, and the
            ' connection is switched before any lookup.
            RFC = FacturasGridView.GetRowCellValue(iRowInx, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibida, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
            ChangeConfig99ConnectionByRFC(RFC)
            Dim ConfigBal = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
            ConfigBal.LoadGeneralConfiguracion()
            Dim CfdiBal As New CLS_ComprobanteBAL
            Dim FacturasCancelacionBal As New CLS_FacturasCancelacion_BAL
            FacturaCancelacion = New CLS_FacturasCancelacion_Info
            FacturaCancelacion = FacturasCancelacionBal.GetEntityObject(FacturasGridView.GetRowCellValue(RowInxList(0), "NUM_DOC".ToUpper))

            If FacturaCancelacion Is Nothing Then
                If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
                MessageBox.Show("No se encontró el comprobante.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Requests without an issuer RFC are not held locally and cannot be answered from
            ' here.
            If String.IsNullOrWhiteSpace(FacturaCancelacion.RFCEmisor) Then
                If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
                MessageBox.Show($"El comprobante [UUID: {FacturaCancelacion.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). " &
                                "Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.",
                                "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim CfdiStatus = CLS_ComprobanteBAL.GetCfdiStatus(FacturaCancelacion.RFCEmisor,
                                                              FacturaCancelacion.RFCReceptor,
                                                              FacturaCancelacion.Total,
                                                              FacturaCancelacion.UUID)

            If CfdiStatus Is Nothing Then
                MessageBox.Show("No fue posible obtener un estatus.", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' The same normalisation as in the accept handler; only a status that normalises to
            ' EN_PROCESO may be rejected.
            If String.IsNullOrWhiteSpace(CfdiStatus.EstatusCancelacion) OrElse
                    Funciones.RemoveSpecialCharacters(CfdiStatus.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then
                With CfdiStatus
                    MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbCrLf}{vbCrLf}RfcEmisor: {.RfcEmisor}{vbCrLf}RfcReceptor: {.RfcReceptor}{vbCrLf}Total: {.Total}{vbCrLf}UUID: {.UUID}{vbCrLf}CodigoEstatus: {.CodigoEstatus}{vbCrLf}Estado: {.Estado}{vbCrLf}EsCancelable: {.EsCancelable}{vbCrLf}EstatusCancelacion: {.EstatusCancelacion}",
                                    "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End With
                Exit Sub
            End If

            Dim Email As String, qMsg As String
            Email = FacturasGridView.GetRowCellValue(iRowInx, "EmailEmisor".ToUpper).ToString()
            If String.IsNullOrWhiteSpace(Email) Then Email = LoadSupplierEmail(FacturaCancelacion.RFCEmisor)
            qMsg = $"¿RECHAZAR la cancelación del comprobante [Serie: {FacturaCancelacion.FolioSerie}] [Folio: {FacturaCancelacion.FolioNumber}] [Proveedor: {FacturaCancelacion.RFCEmisor}]?"
            ' A Yes from the dialog is required before anything is sent.
            Dim FormRespuesta As New xCNC120010 With {.Email = Email, .QuestionMssg = qMsg}
            If FormRespuesta.ShowDialog() <> DialogResult.Yes Then
                Exit Sub
            End If
            SplashManager.ShowWaitForm()
            SplashManager.SetWaitFormCaption("Espere un momento...")
            SplashManager.SetWaitFormDescription($"Enviando respuesta...")

            FacturaCancelacion.MotivoCancelacion = FormRespuesta.Comments.ToString.Trim
            Dim CancelacionCfdi As New CLS_CancelacionCFDI
            InstanceCancelacionCFDI(CancelacionCfdi)
            ' RechazarCancelacion sends the rejection with the trimmed comments; a failure here
            ' skips the notification and goes to the outer Catch.
            CancelacionCfdi.RechazarCancelacion(FacturaCancelacion.UUID, FacturaCancelacion.MotivoCancelacion)
            Dim sError As String = Nothing
            Try
                FacturaCancelacion.EmailEmisor = FormRespuesta.Email
                If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                    FacturaCancelacion.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                End If
                ' True marks the notification as a rejection.
                CancelacionCfdi.NotificarRespuestaAProveedor(FacturaCancelacion, True, FormRespuesta.Comments)
            Catch ex As Exception
                sError &= ex.Message
            End Try

            ' The list is reloaded only after the rejection and notification attempt.
            Callback.RunMethod(New Threading.Thread(Sub() LoadPendientes(False)))
            If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
            If String.IsNullOrWhiteSpace(sError) Then
                MessageBox.Show("Proceso finalizado correctamente.", "Información",
                                 MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {sError}", "Información",
                                 MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
            MessageBox.Show(ex.Message, "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' Restores the shared state on every exit path, including the early exits inside the
            ' Try.
            If SplashManager.IsSplashFormVisible Then SplashManager.CloseWaitForm()
            SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Colours each row as it is drawn. An empty issuer RFC gives salmon. Status code 6 with a
    ''' request at least 48 hours old gives yellow and fills an empty MENSAJE cell. The yellow is
    ''' set later, so it overrides the salmon when both apply.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try
            Dim RFCEmisor As String
            RFCEmisor = FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper).ToString()
            If String.IsNullOrWhiteSpace(RFCEmisor) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
            ' The status cell is converted implicitly to Integer and compared with 6; other codes
            ' keep the default or salmon colouring.
            Dim eCancelStatus As Integer = FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper)
            If eCancelStatus = 6 Then

                Dim FechaSolicitud As Date = FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitudCancelacion".ToUpper)
                ' Example: a request made 50 hours ago gives a span of 50 hours, which is at least
                ' 48, so the row turns yellow; one made 47 hours ago keeps its colour.
                If Not String.IsNullOrEmpty(FechaSolicitud) AndAlso Now.Subtract(FechaSolicitud) >= TimeSpan.FromHours(48) Then
                    e.Appearance.BackColor = Color.Yellow
                    e.Appearance.BackColor2 = Color.LightYellow
                    ' The message is written only when the cell is blank, so an existing message
                    ' is never overwritten.
                    If String.IsNullOrWhiteSpace(FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString()) Then
                        FacturasGridView.SetRowCellValue(e.RowHandle, "MENSAJE", "Ya pasaron más de 48 horas sin responder.")
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the grid's find panel on each click.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If FacturasGridView.IsFindPanelVisible Then
            FacturasGridView.HideFindPanel()
        Else
            FacturasGridView.ShowFindPanel()
        End If

    End Sub

    ''' <summary>
    ''' When a row is added to the selection, every other selected row is unselected, so only
    ''' e.ControllerRow stays selected. This keeps the grid to the one-row selection that accept and
    ''' reject require; removals are left alone.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            If e.Action = ComponentModel.CollectionChangeAction.Add Then
                Dim iPos As Integer
                For Each iPos In FacturasGridView.GetSelectedRows
                    If iPos <> e.ControllerRow Then
                        FacturasGridView.UnselectRow(iPos)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
