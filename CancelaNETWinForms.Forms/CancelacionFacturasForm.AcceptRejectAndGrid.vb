' Manages the grid of pending CFDI cancellation requests on this form. The accept and reject
' buttons each check that exactly one data row is selected, reload its stored record and query its
' live status. They then confirm with the user through a dialog, send the answer, notify the
' supplier and reload the list on a background thread. Both handlers share the bEnableEvents flag
' as a reentrancy guard and create their own SplashScreenManager on each click. Row styling marks
' problem rows, and background work reports back through callback_GralCallBack, which switches on
' a step string to drive the loading splash, update rows, bind data and adjust columns.
Imports LORVAVEX.MINETRA
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraEditors
Imports System.Threading
Imports System.Math
Imports System.Linq
Imports System.ComponentModel
Imports System.Drawing
Imports DevExpress.XtraBars

Partial Public Class CancelacionFacturasForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Accepts a pending cancellation for one selected row. The checks run in a fixed order:
    ''' selection count, stored record, issuer RFC, then live status. Any failed check ends the
    ''' click with a message before anything is sent.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        ' While bEnableEvents is false, further clicks and the other handlers that check it do
        ' nothing. The Finally block restores it on every exit path, including the early Returns
        ' and Exit Subs inside the Try.
        If bEnableEvents Then
            bEnableEvents = False

            Cursor = Cursors.WaitCursor

            ' The manager is created on each click, and its wait form is shown only after the user
            ' confirms. Because of this, the close calls before that point are guarded by
            ' IsSplashFormVisible.
            Dim SplashManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WinForms.WaitForm1), True, False)

            Try
                SetProgramMessage("Aceptación cancelación")

                Dim SelectedRowHandles As New List(Of Integer)

                ' GetSelectedRows can return group-row handles when the grid is grouped, for
                ' example by the production column. These are skipped so that only data rows count
                ' toward the single-row rule.
                For Each rowHandle As Integer In FacturasGridView.GetSelectedRows()
                    If Not FacturasGridView.IsGroupRow(rowHandle) Then
                        SelectedRowHandles.Add(rowHandle)
                    End If
                Next rowHandle

                If SelectedRowHandles.Count <= 0 Then
                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                End If

                ' Only one document can be answered per click. FacturasGridView_SelectionChanged
                ' also tries to keep a single selection, but this is the check that blocks the
                ' action.
                If SelectedRowHandles.Count > 1 Then
                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                End If

                Dim rowHandle1 As Integer = SelectedRowHandles(0)
                ' The RFC that picks the connection depends on the list type: the issuer column
                ' for received documents, otherwise the receiver column. Column names are
                ' upper-cased to match the grid fields. A DBNull cell makes the CType throw, and
                ' the outer Catch shows that as a message.
                Dim RfcPac As String = CType(FacturasGridView.GetRowCellValue(rowHandle1, If(TipoPendiente = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidos, "RFCEmisor", "RFCReceptor").ToUpper), String)
                ' This is called before the configuration and the record are loaded, so those
                ' reads go through the connection selected for this RFC.
                ChangeConfig99ConnectionByRFC(RfcPac)

                Dim GeneralConfigBal = New CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                GeneralConfigBal.LoadGeneralConfiguracion()

                Dim ComprobantesBal = New Facturak.BusinessLayer.CLS_ComprobanteBAL
                Dim FacturasCancelacionBal1 = New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                Dim FacturasCancelacionInfo1 = New Facturak.EntityObjects.CLS_FacturasCancelacion_Info()

                ' The record is fetched again by the row's NUM_DOC value instead of being read
                ' from the grid cells. Later steps therefore use the stored data rather than a
                ' possibly stale row.
                FacturasCancelacionInfo1 = FacturasCancelacionBal1.GetEntityObject(FacturasGridView.GetRowCellValue(SelectedRowHandles.Item(0), "NUM_DOC".ToUpper))
                If FacturasCancelacionInfo1 Is Nothing Then
                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                End If

                ' A blank issuer RFC means the record is not in the local systems, so no answer
                ' can be sent from here. The same condition colours the row salmon in
                ' FacturasGridView_RowStyle.
                If String.IsNullOrWhiteSpace(FacturasCancelacionInfo1.RFCEmisor) Then
                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    MessageBox.Show($"El comprobante [UUID: {FacturasCancelacionInfo1.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o " +
                                    "importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                End If

                ' The live status is looked up with issuer, receiver, total and UUID. The Exit Sub
                ' below still runs the Finally block, which resets the cursor, program message and
                ' event flag.
                Dim Estatus As Facturak.EntityObjects.CLS_CfdiStatusInfo = Facturak.BusinessLayer.CLS_ComprobanteBAL.GetCfdiStatus(FacturasCancelacionInfo1.RFCEmisor, FacturasCancelacionInfo1.RFCReceptor, FacturasCancelacionInfo1.Total, FacturasCancelacionInfo1.UUID)
                If Estatus Is Nothing Then
                    MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' The status text is normalised before the comparison: trimmed, upper-cased,
                ' spaces turned into underscores, then passed through RemoveSpecialCharacters. For
                ' example, " En proceso " becomes "EN_PROCESO" before the last step. An empty or
                ' different status stops here, and the full status record is shown so the user can
                ' see why.
                If String.IsNullOrWhiteSpace(Estatus.EstatusCancelacion) OrElse LORVAVEX.PROCNASA.Funciones.RemoveSpecialCharacters(Estatus.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then
                    MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbCrLf}{vbCrLf}RfcEmisor: {Estatus.RfcEmisor}{vbCrLf}RfcReceptor: {Estatus.RfcReceptor}{vbCrLf}Total: {Estatus.Total}{vbCrLf}UUID: {Estatus.UUID}{vbCrLf}CodigoEstatus: {Estatus.CodigoEstatus}{vbCrLf}Estado: {Estatus.Estado}{vbCrLf}EsCancelable: {Estatus.EsCancelable}{vbCrLf}EstatusCancelacion: {Estatus.EstatusCancelacion}", "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If SplashManager.IsSplashFormVisible Then
                    SplashManager.CloseWaitForm()
                End If

                ' A DBNull cell becomes an empty string through ToString, so a missing address
                ' falls through to LoadSupplierEmail. A Nothing cell would throw and end in the
                ' outer Catch.
                Dim Email As String = FacturasGridView.GetRowCellValue(SelectedRowHandles(0), "EmailEmisor".ToUpper).ToString
                If String.IsNullOrWhiteSpace(Email) Then
                    Email = LoadSupplierEmail(FacturasCancelacionInfo1.RFCEmisor)
                End If

                Dim QuestionMssg As String = $"¿ACEPTAR la cancelación del comprobante [Serie: {FacturasCancelacionInfo1.FolioSerie}] [Folio: {FacturasCancelacionInfo1.FolioNumber}] [Proveedor: {FacturasCancelacionInfo1.RFCEmisor}]?"

                ' The dialog is given the address and the question. After it closes, the possibly
                ' edited address and the user's comments are read back from it.
                Dim ConfirmForm = New xCNC120010() With {.Email = Email, .QuestionMssg = QuestionMssg}

                If ConfirmForm.ShowDialog = DialogResult.Yes Then
                    SplashManager.ShowWaitForm()
                    SplashManager.SetWaitFormCaption("Espere un momento...")
                    SplashManager.SetWaitFormDescription("Enviando respuesta...")

                    ' The dialog comments become the motive stored on the record and sent with the
                    ' answer.
                    FacturasCancelacionInfo1.MotivoCancelacion = ConfirmForm.Comments.ToString.Trim

                    Dim CancelacionCFDIBal01 = New Facturak.BusinessLayer.CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionCFDIBal01)

                    ' If sending the answer throws, control jumps to the outer Catch, so no
                    ' notification is sent and the list is not reloaded.
                    CancelacionCFDIBal01.AceptarCancelacion(FacturasCancelacionInfo1.UUID, FacturasCancelacionInfo1.MotivoCancelacion)

                    ' Notification errors are collected instead of rethrown. The answer has
                    ' already gone out at this point, so a mail failure only turns the final
                    ' message into a warning.
                    Dim SendMssgError As String = Nothing

                    Try
                        FacturasCancelacionInfo1.EmailEmisor = ConfirmForm.Email

                        ' The recipients are the dialog's address, followed by a semicolon and the
                        ' admin address when a configuration with a non-empty admin address is
                        ' loaded.
                        If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            FacturasCancelacionInfo1.EmailEmisor &= $";{CancelacionConfigInfo.GeneralConfig.AdminEmail}"
                        End If

                        ' False tells the notification that the cancellation was accepted; the
                        ' reject handler passes True.
                        CancelacionCFDIBal01.NotificarRespuestaAProveedor(FacturasCancelacionInfo1, False, ConfirmForm.Comments)
                    Catch ex As Exception
                        SendMssgError &= ex.Message
                    End Try

                    ' The pending list is reloaded on a separate thread. Its results arrive
                    ' through the callback handler, not in this method.
                    Callback.RunMethod(New Thread(Sub()
                                                      LoadPendientes(False)
                                                  End Sub))

                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    ' SendMssgError stays Nothing unless the notification threw, so a clean run
                    ' shows the success message.
                    If String.IsNullOrWhiteSpace(SendMssgError) Then
                        MessageBox.Show($"Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {SendMssgError}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            Catch ex As Exception
                ' Any exception from the row lookup through sending the answer ends here as a
                ' warning with the exception text.
                If SplashManager.IsSplashFormVisible Then
                    SplashManager.CloseWaitForm()
                End If

                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                ' This runs on every exit. It closes a wait form that is still open and restores
                ' the cursor, the program message and the event flag, so the next click is
                ' accepted.
                If SplashManager.IsSplashFormVisible Then
                    SplashManager.CloseWaitForm()
                End If

                SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rejects a pending cancellation using the same checks in the same order as the accept
    ''' handler. It differs only in the question text, the RechazarCancelacion call and the True
    ''' flag passed to the notification.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False

            Cursor = Cursors.WaitCursor

            Dim SplashManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WinForms.WaitForm1), True, False)

            Try
                SetProgramMessage("Rechazo cancelación")

                Dim SelectedRowHandles As New List(Of Integer)

                ' Group rows are skipped here for the same reason as in the accept handler.
                For Each rowHandle As Integer In FacturasGridView.GetSelectedRows()
                    If Not FacturasGridView.IsGroupRow(rowHandle) Then
                        SelectedRowHandles.Add(rowHandle)
                    End If
                Next rowHandle

                If SelectedRowHandles.Count <= 0 Then
                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                End If

                If SelectedRowHandles.Count > 1 Then
                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                End If

                Dim rowHandle1 As Integer = SelectedRowHandles(0)
                ' As in the accept handler, the list type decides whether the issuer or receiver
                ' RFC selects the connection, and the switch happens before any data is loaded.
                Dim RfcPac As String = CType(FacturasGridView.GetRowCellValue(rowHandle1, If(TipoPendiente = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidos, "RFCEmisor", "RFCReceptor").ToUpper), String)
                ChangeConfig99ConnectionByRFC(RfcPac)

                Dim GeneralConfigBal = New CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                GeneralConfigBal.LoadGeneralConfiguracion()

                Dim ComprobantesBal = New Facturak.BusinessLayer.CLS_ComprobanteBAL
                Dim FacturasCancelacionBal1 = New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                Dim FacturasCancelacionInfo1 = New Facturak.EntityObjects.CLS_FacturasCancelacion_Info()

                ' The stored record is loaded by NUM_DOC; a missing record or a blank issuer RFC
                ' stops the rejection before the status query.
                FacturasCancelacionInfo1 = FacturasCancelacionBal1.GetEntityObject(FacturasGridView.GetRowCellValue(SelectedRowHandles.Item(0), "NUM_DOC".ToUpper))
                If FacturasCancelacionInfo1 Is Nothing Then
                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                End If

                If String.IsNullOrWhiteSpace(FacturasCancelacionInfo1.RFCEmisor) Then
                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    MessageBox.Show($"El comprobante [UUID: {FacturasCancelacionInfo1.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o " +
                                    "importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Return
                End If

                Dim Estatus As Facturak.EntityObjects.CLS_CfdiStatusInfo = Facturak.BusinessLayer.CLS_ComprobanteBAL.GetCfdiStatus(FacturasCancelacionInfo1.RFCEmisor, FacturasCancelacionInfo1.RFCReceptor, FacturasCancelacionInfo1.Total, FacturasCancelacionInfo1.UUID)
                If Estatus Is Nothing Then
                    MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' A rejection also goes ahead only while the normalised status equals EN_PROCESO.
                ' Any other status is shown in full and the click ends.
                If String.IsNullOrWhiteSpace(Estatus.EstatusCancelacion) OrElse LORVAVEX.PROCNASA.Funciones.RemoveSpecialCharacters(Estatus.EstatusCancelacion.Trim.ToUpper.Replace(" ", "_")) <> "EN_PROCESO" Then
                    MessageBox.Show($"El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{vbCrLf}{vbCrLf}RfcEmisor: {Estatus.RfcEmisor}{vbCrLf}RfcReceptor: {Estatus.RfcReceptor}{vbCrLf}Total: {Estatus.Total}{vbCrLf}UUID: {Estatus.UUID}{vbCrLf}CodigoEstatus: {Estatus.CodigoEstatus}{vbCrLf}Estado: {Estatus.Estado}{vbCrLf}EsCancelable: {Estatus.EsCancelable}{vbCrLf}EstatusCancelacion: {Estatus.EstatusCancelacion}", "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' An empty cell value falls back to the supplier address from LoadSupplierEmail.
                Dim Email As String = FacturasGridView.GetRowCellValue(SelectedRowHandles(0), "EmailEmisor".ToUpper).ToString
                If String.IsNullOrWhiteSpace(Email) Then
                    Email = LoadSupplierEmail(FacturasCancelacionInfo1.RFCEmisor)
                End If

                Dim QuestionMssg As String = $"¿RECHAZAR la cancelación del comprobante [Serie: {FacturasCancelacionInfo1.FolioSerie}] [Folio: {FacturasCancelacionInfo1.FolioNumber}] [Proveedor: {FacturasCancelacionInfo1.RFCEmisor}]?"

                Dim ConfirmForm = New xCNC120010() With {.Email = Email, .QuestionMssg = QuestionMssg}

                If ConfirmForm.ShowDialog = DialogResult.Yes Then
                    SplashManager.ShowWaitForm()
                    SplashManager.SetWaitFormCaption("Espere un momento...")
                    SplashManager.SetWaitFormDescription("Enviando respuesta...")

                    ' The comments entered in the dialog are the motive sent with the rejection.
                    FacturasCancelacionInfo1.MotivoCancelacion = ConfirmForm.Comments.ToString.Trim

                    Dim CancelacionCFDIBal01 = New Facturak.BusinessLayer.CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionCFDIBal01)

                    ' A failure here goes to the outer Catch before any notification or reload
                    ' happens.
                    CancelacionCFDIBal01.RechazarCancelacion(FacturasCancelacionInfo1.UUID, FacturasCancelacionInfo1.MotivoCancelacion)

                    Dim SendMssgError As String = Nothing

                    Try
                        FacturasCancelacionInfo1.EmailEmisor = ConfirmForm.Email

                        ' The admin address is appended after a semicolon only when the
                        ' configuration is loaded and the address is non-empty.
                        If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            FacturasCancelacionInfo1.EmailEmisor &= $";{CancelacionConfigInfo.GeneralConfig.AdminEmail}"
                        End If

                        ' True marks this notification as a rejection.
                        CancelacionCFDIBal01.NotificarRespuestaAProveedor(FacturasCancelacionInfo1, True, ConfirmForm.Comments)
                    Catch ex As Exception
                        SendMssgError &= ex.Message
                    End Try

                    ' The reload runs in the background after the answer has been sent, whether or
                    ' not the notification succeeded.
                    Callback.RunMethod(New Thread(Sub()
                                                      LoadPendientes(False)
                                                  End Sub))

                    If SplashManager.IsSplashFormVisible Then
                        SplashManager.CloseWaitForm()
                    End If

                    If String.IsNullOrWhiteSpace(SendMssgError) Then
                        MessageBox.Show($"Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {SendMssgError}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            Catch ex As Exception
                If SplashManager.IsSplashFormVisible Then
                    SplashManager.CloseWaitForm()
                End If

                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                ' The Finally block resets the splash, cursor, program message and event flag on
                ' every path out of the rejection.
                If SplashManager.IsSplashFormVisible Then
                    SplashManager.CloseWaitForm()
                End If

                SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Colours rows by two rules. A blank issuer RFC gives salmon. Status code 6 with a request at
    ''' least 24 hours old gives yellow, which wins because it is assigned later. For example, a
    ''' request made 30 hours ago gives 30h &gt;= 24h, so the row turns yellow; at exactly 24 hours
    ''' it also turns yellow.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles FacturasGridView.RowStyle
        With Me
            Try
                Dim Mensaje As String = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper).ToString
                If String.IsNullOrWhiteSpace(Mensaje) Then
                    e.Appearance.BackColor = Color.Salmon
                    e.Appearance.BackColor2 = Color.SeaShell
                End If

                ' CInt throws on a DBNull status. The empty Catch then keeps whatever colour was
                ' already set, so such rows only get the salmon check.
                Dim EstatusCancelacion As Integer = CInt(Me.FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper))
                If EstatusCancelacion = 6 Then
                    Dim FechaSolicitudCancelacion As DateTime = CType(Me.FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitudCancelacion".ToUpper), DateTime)
                    If Not String.IsNullOrEmpty(CStr(FechaSolicitudCancelacion)) Then
                        ' Now is local time, so FechaSolicitudCancelacion is compared as a local
                        ' timestamp.
                        If Now.Subtract(FechaSolicitudCancelacion) >= New TimeSpan(24, 0, 0) Then
                            e.Appearance.BackColor = Color.Yellow
                            e.Appearance.BackColor2 = Color.LightYellow

                            ' The message is written only while MENSAJE is empty. Repeated
                            ' RowStyle calls therefore neither overwrite a message set by the
                            ' callback nor rewrite this one each time the row is painted.
                            Dim MENSAJE_SET As String = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString
                            If String.IsNullOrWhiteSpace(MENSAJE_SET) Then
                                Me.FacturasGridView.SetRowCellValue(e.RowHandle, "MENSAJE", "Ya pasaron más de 24 horas sin responder.")
                            End If
                        End If
                    End If
                End If
            Catch
            End Try
        End With
    End Sub

    ''' <summary>
    ''' The search button toggles the grid's find panel on or off depending on whether it is already
    ''' visible.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        With Me
            If .FacturasGridView.IsFindPanelVisible Then
                .FacturasGridView.HideFindPanel()
            Else
                .FacturasGridView.ShowFindPanel()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keeps at most one row selected. When a row is added, every other selected handle is
    ''' unselected, so a Ctrl- or Shift-click leaves only the controller row. Removals are left
    ''' alone.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            If e.Action = CollectionChangeAction.Add Then
                For Each rowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                    If rowHandle <> e.ControllerRow Then
                        Me.FacturasGridView.UnselectRow(rowHandle)
                    End If
                Next rowHandle
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the steps reported by background work. Each StepCustom string maps to one UI action,
    ''' and any step not listed is ignored without a message.
    ''' </summary>
    Private Sub callback_GralCallBack(sender As Object, e As BackgroundTask.CLS_BackgroundResponse)
        With Me
            Try
                Select Case e.Response.StepCustom
                    Case "ERROR"
                        MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Case "CANCEL"
                        MessageBox.Show("Proceso cancelado por el usuario.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' SHOWLOADING and HIDELOADING come as a pair. Events stay disabled from the
                    ' first until the second arrives, which also blocks the accept and reject
                    ' buttons.
                    Case "SHOWLOADING"
                        .bEnableEvents = False
                        .LoadingSplash.SetProgressValue(0)
                        .LoadingSplash.Show("Espere un momento", "procesando...")
                    Case "HIDELOADING"
                        .LoadingSplash.Hide()
                        .bEnableEvents = True
                    ' IntValue carries the progress value, while MssgGral and MssgDet fill the
                    ' caption and description.
                    Case "PROGRESS"
                        .LoadingSplash.SetCaption(e.Response.MssgGral)
                        .LoadingSplash.SetDescription(e.Response.MssgDet)
                        .LoadingSplash.SetProgressValue(e.Response.IntValue)
                    Case "SETROWMESSAGE"
                        ' TryCast gives Nothing for anything that is not a DataRow, and such
                        ' responses are ignored.
                        Dim Row As DataRow = TryCast(e.Response.Obj, DataRow)
                        If Row IsNot Nothing Then
                            Row("MENSAJE") = e.Response.StrValue
                        End If
                    Case "UPDATEROW"
                        Dim Row As DataRow = TryCast(e.Response.Obj, DataRow)
                        If Row IsNot Nothing Then
                            Row("EstatusCancelacion".ToUpper) = e.Response.IntValue
                            Row("MENSAJE") = e.Response.StrValue
                            ' The ESTATUS text is derived from the same numeric code written to
                            ' the status column, which keeps the code, message and text consistent
                            ' with each other.
                            Row("ESTATUS") = Facturak.BusinessLayer.CLS_CancelacionCFDI.GetEstatusCancelacion(CType(e.Response.IntValue, Facturak.CLS_ComprobanteInfo.eEstatusCancelacion))
                        End If
                    Case "SHOWFORM"
                        ' TryCast gives Nothing for anything other than a DataTable, which leaves
                        ' the grid without data.
                        .FacturasGridControl.DataSource = TryCast(e.Response.Obj, DataTable)
                        .FacturasGridControl.Refresh()

                        ' Row messages are filled in on another background thread only when
                        ' isLoadEvent is set.
                        If .isLoadEvent Then
                            .Callback.RunMethod(New Thread(AddressOf AssingRowsMssgs))
                        End If
                    Case "ADDCOLUMN"
                        ' A response that does not hold a GridColumn adds Nothing.
                        .FacturasGridView.Columns.Add(TryCast(e.Response.Obj, DevExpress.XtraGrid.Columns.GridColumn))
                    Case "SHOWCOLUMN"
                        ' Shows the production column and makes it the first grouping level, which
                        ' creates the group rows the button handlers skip.
                        .EnProduccionGridColumn.Visible = True
                        .EnProduccionGridColumn.Group()
                        .EnProduccionGridColumn.GroupIndex = 0
                    Case "FINISHED"
                        MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End Select
            Catch ex As Exception
                ' The method name is put in front of the message so callback failures can be told
                ' apart from the handlers' own warnings.
                MessageBox.Show($"callback_GralCallBack: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try
        End With
    End Sub

End Class
