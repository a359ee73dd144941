' Handles the cancellation monitor's actions and background events: rejecting one selected pending
' cancellation, querying one comprobante's CFDI status, toggling the grid's find panel, exporting
' the grid to Excel, colouring rows, and saving the grid layout on close. The reject and status
' actions share one path. They collect the selected non-group rows and require exactly one. Then
' they pick the configuration connection from the row's RFC, load the record by NUM_DOC and query
' CLS_ComprobanteBAL.GetCfdiStatus. The bEnableEvents flag is shared state: guarded handlers
' return at once while it is False and set it back in Finally, and the background callback toggles
' it around its loading splash. A hidden browser steps through Login, ConsultaCancelacion and
' Logout, tracked in CLS_SATProcess.CurrentStep, to fetch and store pending cancellations.
Imports AuditaNET.Classes
Imports AuditaNET.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

Partial Public Class CancelacionMonitorForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Rejects the cancellation request of exactly one selected comprobante, and only when its live
    ''' status normalises to EN_PROCESO. After the rejection is sent, it notifies the supplier and
    ''' reloads the pending list.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        ' A click that arrives while another guarded action is running is ignored.
        If Not Me.bEnableEvents Then
            Return
        End If

        ' Cleared before any work so a second click is dropped. Finally sets it back on every exit
        ' path, including the early Returns below.
        Me.bEnableEvents = False

        Me.Cursor = Cursors.WaitCursor

        Dim splash As DevExpress.XtraSplashScreen.SplashScreenManager
        ' The splash manager is created here but only shown after the user confirms in the dialog.
        ' Every close call below is guarded by IsSplashFormVisible, so closing when nothing is
        ' shown is harmless.
        splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Try
            SetProgramMessage("Rechazo cancelación")
            Dim statusInfo As CLS_CfdiStatusInfo
            Dim listIndexGrid As New List(Of Integer)
            Dim rowHandles() As Integer = Me.FacturasGridView.GetSelectedRows()
            Dim com As Integer
            ' Group rows are skipped so that only data rows count toward the single-selection
            ' rule.
            For Each handle As Integer In rowHandles
                If Not Me.FacturasGridView.IsGroupRow(handle) Then
                    listIndexGrid.Add(handle)
                End If
            Next

            ' Zero rows and more than one row each end with a message and a Return. Finally still
            ' resets the cursor, the status message and bEnableEvents.
            If listIndexGrid.Count <= 0 Then
                If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Return
            Else
                If listIndexGrid.Count > 1 Then
                    If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                    Return
                End If
            End If

            com = listIndexGrid.Item(0)

            ' The RFC column depends on TipoPendiente. For example, 0 reads the RFCEMISOR cell and
            ' any other value reads RFCRECEPTOR, because the names are upper-cased before lookup.
            Dim rfcSelected As String = CStr(Me.FacturasGridView.GetRowCellValue(com, If(TipoPendiente = 0, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))

            ' The connection is chosen from the row's RFC before the configuration load and the
            ' record lookup below run.
            ChangeConfig99ConnectionByRFC(rfcSelected)
            Dim GeneralConfigBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
            GeneralConfigBAL.LoadGeneralConfiguracion()
            Dim BAL As New CLS_ComprobanteBAL
            Dim biz As New CLS_FacturasCancelacion_BAL
            Dim dataDB As New CLS_FacturasCancelacion_Info
            ' The record is looked up by the row's NUM_DOC value, and the result replaces the
            ' empty instance created on the line above.
            dataDB = biz.GetEntityObject(Me.FacturasGridView.GetRowCellValue(listIndexGrid.Item(0), "NUM_DOC".ToUpper))
            If dataDB Is Nothing Then
                If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                MessageBox.Show("No se encontró el comprobante.", "Información",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Return
            Else
                ' A record found without an issuer RFC cannot be answered here, so the user is
                ' told to respond from the SAT portal or import the comprobante first.
                If String.IsNullOrWhiteSpace(dataDB.RFCEmisor) Then
                    If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                    MessageBox.Show($"El comprobante [UUID: {dataDB.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.",
                                    "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                    Return
                End If
            End If
            ' The live status query uses issuer, receptor, total and UUID from the stored record,
            ' not from the grid.
            statusInfo = CLS_ComprobanteBAL.GetCfdiStatus(dataDB.RFCEmisor,
                                                         dataDB.RFCReceptor,
                                                         dataDB.Total,
                                                         dataDB.UUID)

            ' The splash has not been shown yet on this path, so the method just returns.
            If statusInfo Is Nothing Then
                MessageBox.Show("No fue posible obtener un estatus.", "Información",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Return
            End If

            ' The status text is trimmed, upper-cased and has its spaces turned into underscores
            ' before RemoveSpecialCharacters runs. For example, "En proceso" becomes "EN_PROCESO"
            ' before that last step. An empty status, or any other result, takes the informational
            ' branch and nothing is rejected.
            If String.IsNullOrWhiteSpace(statusInfo.EstatusCancelacion) OrElse
               Funciones.RemoveSpecialCharacters(statusInfo.EstatusCancelacion.Trim().ToUpper().Replace(" ", "_")) <> "EN_PROCESO" Then

                With statusInfo
                    ' {0} is vbCrLf, so "{0}{0}" leaves a blank line between the heading and the
                    ' status fields.
                    MessageBox.Show(
                       String.Format("El comprobante no se encuentra en proceso de cancelación, el estatus actual del comprobante es el siguiente:{0}{0}RfcEmisor: {1}{0}RfcReceptor: {2}{0}Total: {3}{0}UUID: {4}{0}CodigoEstatus: {5}{0}Estado: {6}{0}EsCancelable: {7}{0}EstatusCancelacion: {8}",
                                     vbCrLf,
                                     .RfcEmisor,
                                     .RfcReceptor,
                                     .Total,
                                     .UUID,
                                     .CodigoEstatus,
                                     .Estado,
                                     .EsCancelable,
                                     .EstatusCancelacion),
                       "Estatus CFDI",
                       MessageBoxButtons.OK,
                       MessageBoxIcon.Information)

                End With

            Else
                ' The grid's EMAILEMISOR cell is tried first. If it is blank, the address is
                ' loaded from the issuer RFC.
                Dim Email As String = Me.FacturasGridView.GetRowCellValue(com, "EmailEmisor".ToUpper).ToString()

                If String.IsNullOrWhiteSpace(Email) Then
                    Email = LoadSupplierEmail(dataDB.RFCEmisor)
                End If

                Dim QuestionMssg As String = $"¿RECHAZAR la cancelación del comprobante [Serie: {dataDB.FolioSerie}] [Folio: {dataDB.FolioNumber}] [Proveedor: {dataDB.RFCEmisor}]?"
                ' The dialog is given the address and question. Its Email and Comments are read
                ' back only when it returns Yes, and any other result leaves the record untouched.
                Dim WinMotivo = New xCNC120010 With {.Email = Email, .QuestionMssg = QuestionMssg}

                If WinMotivo.ShowDialog = Windows.Forms.DialogResult.Yes Then
                    splash.ShowWaitForm()
                    splash.SetWaitFormCaption("Espere un momento...")
                    splash.SetWaitFormDescription("Enviando respuesta...")
                    ' The trimmed comments become MotivoCancelacion, which is the reason sent with
                    ' the rejection on the next lines.
                    dataDB.MotivoCancelacion = WinMotivo.Comments.ToString.Trim
                    Dim cancelacionBAL As New CLS_CancelacionCFDI
                    ' The cancellation object is prepared by InstanceCancelacionCFDI before
                    ' RechazarCancelacion uses it. If the rejection throws, the outer Catch
                    ' reports it and no notification is attempted.
                    InstanceCancelacionCFDI(cancelacionBAL)
                    cancelacionBAL.RechazarCancelacion(dataDB.UUID, dataDB.MotivoCancelacion)

                    Dim errNotiProv As String = Nothing

                    ' Notification errors are caught here on their own, so a rejection that was
                    ' already sent is still reported as finished, just with a warning.
                    Try
                        ' The address edited in the dialog replaces the stored one. When an admin
                        ' address is configured, it is appended after a semicolon, giving
                        ' "supplier;admin".
                        dataDB.EmailEmisor = WinMotivo.Email

                        If CancelacionConfigInfo IsNot Nothing Then
                            If Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                dataDB.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        End If

                        cancelacionBAL.NotificarRespuestaAProveedor(dataDB, True, WinMotivo.Comments)
                    Catch ex As Exception
                        errNotiProv &= ex.Message
                    End Try

                    ' The pending list is reloaded whether or not the notification succeeded.
                    Me.FacturasGridControl.DataSource = LoadPendientes(False)
                    If splash.IsSplashFormVisible Then splash.CloseWaitForm()

                    ' An empty errNotiProv means the notification worked, so the plain success
                    ' message is shown. Otherwise the collected error text is shown as a warning.
                    If String.IsNullOrWhiteSpace(errNotiProv) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
                    Else
                        MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {errNotiProv}", "Información",
                                       MessageBoxButtons.OK,
                                       MessageBoxIcon.Warning)
                    End If
                End If
            End If
        Catch ex As Exception
            ' The splash is closed before the error box so it does not stay over the message.
            If splash.IsSplashFormVisible Then splash.CloseWaitForm()
            MessageBox.Show(ex.Message, "Información",
                               MessageBoxButtons.OK,
                               MessageBoxIcon.Warning)
        Finally
            ' Finally runs after every Return inside the Try as well, so cursor, status text and
            ' bEnableEvents are always restored.
            If splash.IsSplashFormVisible Then splash.CloseWaitForm()
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
            Me.bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Rows with an empty RFCEMISOR are painted salmon. Rows whose ESTATUSCANCELACION equals 6 and
    ''' whose request is at least 24 hours old are painted yellow and get a MENSAJE text. Any
    ''' exception, for example converting an empty date cell, is swallowed, so that row just keeps
    ''' its default style.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(ByVal sender As Object, ByVal e As RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try
            Dim estatus As String = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper).ToString
            If String.IsNullOrWhiteSpace(estatus) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
            ' Only rows with this status value are checked for age.
            If CInt(Me.FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper)) = 6 Then
                Dim fcan As Date = CDate(Me.FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitudCancelacion".ToUpper))
                If Not String.IsNullOrEmpty(fcan) Then
                    ' The age is measured from now. A request made 25 hours ago gives 25:00:00 and
                    ' turns yellow, while one made 23 hours ago is left as is.
                    Dim fDif As TimeSpan = Now.Subtract(fcan)
                    If fDif >= New TimeSpan(24, 0, 0) Then '24 horas
                        e.Appearance.BackColor = Color.Yellow
                        e.Appearance.BackColor2 = Color.LightYellow
                        Dim spMssg As String = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString
                        ' The notice is written only when MENSAJE is empty, so it never overwrites
                        ' an existing message on later repaints.
                        If String.IsNullOrWhiteSpace(spMssg) Then
                            Me.FacturasGridView.SetRowCellValue(e.RowHandle, "MENSAJE", "Ya pasaron más de 24 horas sin responder.")
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the grid's search panel: each click shows it if hidden and hides it if shown.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If Me.FacturasGridView.IsFindPanelVisible Then
            Me.FacturasGridView.HideFindPanel()
        Else
            Me.FacturasGridView.ShowFindPanel()
        End If
    End Sub
    ''' <summary>
    ''' Keeps only the row just added to the selection. For example, if row 3 is selected and row 7
    ''' is then added, row 3 is unselected. Removals and other actions change nothing.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            If e.Action = System.ComponentModel.CollectionChangeAction.Add Then
                Dim rowHandles() As Integer = FacturasGridView.GetSelectedRows()
                For Each handle As Integer In rowHandles
                    If handle <> e.ControllerRow Then
                        Me.FacturasGridView.UnselectRow(handle)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches background-task responses by StepCustom, and any value not listed is ignored.
    ''' SHOWLOADING clears bEnableEvents and HIDELOADING sets it back, so the guarded buttons stay
    ''' blocked while the loading splash is up.
    ''' </summary>
    Private Sub callback_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue,
                                    "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
                Case "CANCEL"
                    MessageBox.Show("Proceso cancelado por el usuario.",
                                    "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                Case "SHOWLOADING"
                    ' Progress starts at 0 each time the loading splash is shown.
                    Me.bEnableEvents = False
                    Me.LoadingSplash.SetProgressValue(0)
                    Me.LoadingSplash.Show("Espere un momento", "procesando...")
                Case "HIDELOADING"
                    Me.LoadingSplash.Hide()
                    Me.bEnableEvents = True
                Case "PROGRESS"
                    Me.LoadingSplash.SetCaption(e.Response.MssgGral)
                    Me.LoadingSplash.SetDescription(e.Response.MssgDet)
                    Me.LoadingSplash.SetProgressValue(e.Response.IntValue)
                Case "SETROWMESSAGE"
                    ' The row cases only act when Obj is a DataRow. TryCast gives Nothing for
                    ' anything else, and the update is then skipped.
                    Dim row As DataRow = TryCast(e.Response.Obj, DataRow)
                    If row IsNot Nothing Then
                        row("MENSAJE") = e.Response.StrValue
                    End If
                Case "UPDATEROW"
                    Dim row As DataRow = TryCast(e.Response.Obj, DataRow)
                    If row IsNot Nothing Then
                        ' The numeric status, the message and the display text from
                        ' GetEstatusCancelacion are written together so the three columns stay
                        ' consistent.
                        row("EstatusCancelacion".ToUpper) = e.Response.IntValue
                        row("MENSAJE") = e.Response.StrValue
                        row("ESTATUS") = CLS_CancelacionCFDI.GetEstatusCancelacion(e.Response.IntValue)
                    End If
                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información",
                                        MessageBoxButtons.OK,
                                        MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            MessageBox.Show($"callback_GralCallBack: {ex.Message}",
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the grid and opens the result, but only when the grid and its DataSource both exist.
    ''' The bEnableEvents guard keeps it from overlapping other actions.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If Not Me.bEnableEvents Then
            Return
        End If

        Me.bEnableEvents = False

        Me.Cursor = Cursors.WaitCursor
        Try
            If Me.FacturasGridControl IsNot Nothing Then
                If Me.FacturasGridControl.DataSource IsNot Nothing Then
                    CLS_Excel.ExportAndOpenExcelFile(Me.FacturasGridControl)
                End If

            End If
        Catch ex As Exception
            MessageBox.Show($"ExportarExcelBarButtonItem_ItemClick: {ex.Message}", "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Warning)
        Finally
            Me.Cursor = Cursors.Default
            Me.bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Saves the grid layout under the form name and TipoPendiente. Any error is swallowed so
    ''' closing the form is never blocked.
    ''' </summary>
    Private Sub CancelacionMonitorForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim BAL As New CLS_xtraGridControl
            BAL.SaveDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Pending project/UUID pairs are processed once the form is visible.
    ''' </summary>
    Private Sub CancelacionMonitorForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Me.ProjectandUUIDs.Count > 0 Then
            ' The data source name is compared after ToUpper, so any casing of AuditaNET matches.
            ' Each pair is sent with its key as project and its value as UUID.
            If Me.CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                For Each ProjectUUID As KeyValuePair(Of String, String) In ProjectandUUIDs
                    EnviarUUIDAuditaNEt(ProjectUUID.Key, ProjectUUID.Value)
                Next
            End If

            ' The pairs are cleared whatever the data source is, then ContAuto is set to 1 and the
            ' table is refreshed.
            Me.ProjectandUUIDs.Clear()
            Me.ContAuto = 1
            ActualizarTabla()
        End If

    End Sub
    ''' <summary>
    ''' Each time the hidden browser finishes loading a page, the process moves on by one step.
    ''' Login navigates to the cancellation query page, ConsultaCancelacion reads the pending
    ''' cancellations and logs out, and Logout saves them. Because Navigate returns before the page
    ''' loads, the step is set after the call and the next completed page runs the new case.
    ''' </summary>
    Sub SATWebBrowser_DocumentCompleted2(ByVal sender As System.Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles SatBrowserHide.DocumentCompleted
        Try

            ' Completion events without a loaded document are ignored.
            If Me.SatBrowserHide.Document Is Nothing Then
                Exit Sub
            End If
            ' Landing on one of the two authentication pages at any step other than Logout means
            ' the session was lost. The exception sends control to the Catch below.
            If Me.SatBrowserHide.Url.ToString().Contains("https://cfdiau.sat.gob.mx/nidp/lofc.jsp") Or Me.SatBrowserHide.Url.ToString().Contains("https://cfdiau.sat.gob.mx/nidp/wsfed/ep?id=SATUPCFDiCon") Then
                If CLS_SATProcess.CurrentStep <> CLS_SATProcess.SATStep.Logout Then
                    Throw New Exception("La sesión con el SAT expiró, el SAT no respondió.")
                End If

            End If
            Select Case CLS_SATProcess.CurrentStep
                Case CLS_SATProcess.SATStep.Login
                    ' The consultation page is opened only when the current link is the portal's
                    ' main page.
                    If CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        Me.SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaCancelacion.aspx")
                        CLS_SATProcess.CurrentStep = CLS_SATProcess.SATStep.ConsultaCancelacion
                        If Not Me.splash.IsSplashFormVisible Then
                            Me.splash.ShowWaitForm()

                        End If
                        LOG("consulta las cancelaciones pendientes")
                    End If
                Case CLS_SATProcess.SATStep.ConsultaCancelacion

                    Dim SATProcessClass As New CancelaNETWinForms.Classes.CLS_SATProcess
                    LOG("antes de obtener las cancelaciones pendientes")
                    ' The pending cancellations are kept in dtCancelacionesPendientes until the
                    ' Logout step saves them.
                    Me.dtCancelacionesPendientes = SATProcessClass.GetCancelacionesPendientes(Me.SatBrowserHide, Me.SATProgress)
                    Me.SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/logout.aspx?salir=y")
                    LOG("DESPUES de obtener las cancelaciones pendientes")
                    CLS_SATProcess.CurrentStep = CLS_SATProcess.SATStep.Logout

                Case CLS_SATProcess.SATStep.Logout
                    Dim CancelacionesPendientesBAL As New CLS_ComprobantesACancelar_BAL
                    LOG("antes de actualizar la informacion")
                    ' After the data is saved, the form closes itself in automatic mode or when
                    ' IsWsc is set. Otherwise it stays open.
                    CancelacionesPendientesBAL.ActualizaCancelacionesPendientes(Me.dtCancelacionesPendientes)
                    LOG("despues de actualizar la informacion")
                    If Me.ProcessAuto Then
                        Me.Close()
                    Else
                        If Me.IsWsc Then
                            LOG("antes de cerrar")
                            Me.Close()
                        End If
                    End If
                    If Me.splash.IsSplashFormVisible Then
                        Me.splash.CloseWaitForm()
                    End If
            End Select

        Catch ex As Exception
            ' In automatic mode the error is logged through BitProcessAutomatic and the form
            ' closes. Interactively the step becomes Error, which matches no case, so later page
            ' loads do nothing.
            If Me.ProcessAuto Then
                Me.BitProcessAutomatic("Ocurrio un error:  SATWebBrowser_DocumentCompleted2:" & ex.Message)
                Me.Close()
            Else
                CLS_SATProcess.CurrentStep = CLS_SATProcess.SATStep.[Error]
                MessageBox.Show(($"SATWebBrowser_DocumentCompleted2: {ex.Message}"), "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
            End If

        Finally
            ' The shared splash is closed after every completion event if it is visible.
            If Me.splash.IsSplashFormVisible Then
                Me.splash.CloseWaitForm()
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Shows the live CFDI status of exactly one selected comprobante, using the same selection and
    ''' RFC rules as the reject action. Nothing is changed.
    ''' </summary>
    Private Sub StatusBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles StatusBarButtonItem.ItemClick
        If Not Me.bEnableEvents Then
            Return
        End If
        Me.bEnableEvents = False
        Try
            Dim listIndexGrid As New List(Of Integer)
            Dim rowHandles() As Integer = Me.FacturasGridView.GetSelectedRows()
            Dim com As Integer
            For Each handle As Integer In rowHandles
                If Not Me.FacturasGridView.IsGroupRow(handle) Then
                    listIndexGrid.Add(handle)
                End If
            Next

            If listIndexGrid.Count <= 0 Then
                If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Return
            Else
                If listIndexGrid.Count > 1 Then
                    If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo un comprobante.", "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                    Return
                End If
            End If

            com = listIndexGrid.Item(0)

            ' The column name is chosen first and then upper-cased, which gives the same RFCEMISOR
            ' or RFCRECEPTOR as the reject action.
            Dim rfcSelected As String = CStr(Me.FacturasGridView.GetRowCellValue(com, If(TipoPendiente = 0, "RFCEmisor", "RFCReceptor").ToUpper))

            ChangeConfig99ConnectionByRFC(rfcSelected)

            Dim BAL As New CLS_FacturasCancelacion_BAL
            Dim dataDB As CLS_FacturasCancelacion_Info
            dataDB = BAL.GetEntityObject(Me.FacturasGridView.GetRowCellValue(listIndexGrid.Item(0), "NUM_DOC".ToUpper))
            If dataDB Is Nothing Then
                MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
                Return
            Else
                ' The status query needs issuer RFC, receptor RFC and UUID. If any of them is
                ' blank, the method stops before querying.
                If String.IsNullOrWhiteSpace(dataDB.RFCEmisor) OrElse
                    String.IsNullOrWhiteSpace(dataDB.RFCReceptor) OrElse
                    String.IsNullOrWhiteSpace(dataDB.UUID) Then

                    MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                    Return
                End If
            End If

            ' The local wait form is owned by the parent form. Using disposes it even when
            ' GetCfdiStatus throws and the error goes to the Catch.
            Using splash As DevExpress.XtraSplashScreen.SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me.ParentForm, GetType(WaitForm1), False, False)
                splash.ShowWaitForm()
                splash.SetWaitFormCaption("Espere un momento...")
                splash.SetWaitFormDescription("Consultando estatus de comprobante")
                Dim statusInfo = CLS_ComprobanteBAL.GetCfdiStatus(dataDB.RFCEmisor,
                                                             dataDB.RFCReceptor,
                                                             dataDB.Total,
                                                             dataDB.UUID)

                ' The splash is closed before any message box so the result is not covered.
                splash.CloseWaitForm()

                If statusInfo Is Nothing Then
                    MessageBox.Show("No fue posible obtener un estatus.", "Información",
                                    MessageBoxButtons.OK,
                                    MessageBoxIcon.Information)
                    Return
                End If

                With statusInfo
                    ' The format starts at {1}. {0} only separates the lines, so the fields appear
                    ' without the heading used when a rejection is refused.
                    MessageBox.Show(
                       String.Format("RfcEmisor: {1}{0}RfcReceptor: {2}{0}Total: {3}{0}UUID: {4}{0}CodigoEstatus: {5}{0}Estado: {6}{0}EsCancelable: {7}{0}EstatusCancelacion: {8}",
                                     vbCrLf,
                                     .RfcEmisor,
                                     .RfcReceptor,
                                     .Total,
                                     .UUID,
                                     .CodigoEstatus,
                                     .Estado,
                                     .EsCancelable,
                                     .EstatusCancelacion),
                       "Estatus CFDI",
                       MessageBoxButtons.OK,
                       MessageBoxIcon.Information)

                End With
            End Using
        Catch ex As Exception
            MessageBox.Show($"StatusBarButtonItem_ItemClick: {ex.Message}", "Información",
                           MessageBoxButtons.OK,
                           MessageBoxIcon.Warning)
        Finally
            ' Only bEnableEvents is restored here, since this action does not change the cursor or
            ' the status message.
            Me.bEnableEvents = True
        End Try
    End Sub
End Class
