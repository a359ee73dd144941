' Points the shared global database configuration at the project tied to a receptor RFC, then
' fills in, answers and notifies pending CFDI cancellations under that project.
' AutoCompletarInformacionComprobantes completes stored cancellation records with comprobante data
' from one chosen source. UUIDs it cannot find are gathered in EnviarUUID, and EnviarUUIDAuditaNEt
' hands them to an external tool. RespuestaMultiple accepts or rejects a batch of rows from a
' background task, switching the connection whenever the receptor RFC changes. It reports each
' step through Callback events, from SHOWLOADING through PROGRESS and row updates to FINISHED or
' ERROR, and always ends with HIDELOADING.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity

Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects

Partial Public Class CancelacionPendientesForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Variables"

#End Region

    ''' <summary>
    ''' Returns True only when a project with Id &gt; 0 is found and copied into
    ''' LORVAVEX.PROCNASA.GLOBAL.CONFIG. A ProjectId of 0 or below returns False without touching
    ''' the configuration. Any exception, from the license service or from a lookup, is swallowed
    ''' and also gives False. A failure part way through the With block leaves the fields assigned
    ''' before it already changed.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Try
            If ProjectId > 0 Then
                Dim BAL As New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
                ' The result of this call is not inspected; only an exception from it stops the
                ' switch, through the empty Catch.
                BAL.LicenseServiceActive()


                ' The project is read first from the local system store. The license service proxy
                ' is asked only when that returns Nothing.
                Dim Project = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(ProjectId)
                If (Project Is Nothing) Then
                    Project = BAL.GetProject(ProjectId)
                End If
                Dim Project_name As String = String.Empty

                If (Not Project Is Nothing AndAlso Project.Id > 0) Then
                    With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                        .DbEstuder = Project.EstuderDatabase
                        .DbPass = Project.PasswordDatabase
                        .DbSystem = Project.EbookDatabase

                        .ProjectName = Project.ConfigurationName

                        .Server = Project.EbookServer
                        .ServerEstuder = Project.EstuderServer
                        .ServerPassword = Project.PasswordServer

                        .Username = Project.EbookUser
                        .UsernameEstuder = Project.EstuderUser
                        .UsernamePassword = Project.PasswordUser

                        .Password = Project.EbookPassword
                        .PasswordEstuder = Project.EstuderPassword
                        .PasswordPassword = Project.PasswordPassword

                        ' LicenseCode takes the serial as text while ProjectCode takes the numeric
                        ' Id. ChangeConfig99ConnectionByRFC later compares ProjectCode against
                        ' CStr of a project id.
                        .LicenseCode = Project.IdSerial.ToString
                        .ProjectCode = Project.Id

                        .LicenseObjectId = Project.LicenseObjectId
                        .LicenseSerial = Project.LicenseSerial

                        ' Three connection strings are built from the project's ebook, Estuder and
                        ' password server, user, password and database values, one set each.
                        .SystemConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(Project.EbookServer, Project.EbookUser, Project.EbookPassword, Project.EbookDatabase)
                        .EstuderConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(Project.EstuderServer, Project.EstuderUser, Project.EstuderPassword, Project.EstuderDatabase)
                        .PassConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(Project.PasswordServer, Project.PasswordUser, Project.PasswordPassword, Project.PasswordDatabase)

                        ' The legacy names do not follow the pattern of the new ones.
                        ' CONN_STRING_SIST receives the Estuder string, and CONN_STRING_BOOK
                        ' receives the ebook (System) string.
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString
                    End With

                    Return True

                End If
            End If
        Catch
        End Try
        Return False

    End Function
    ''' <summary>
    ''' Finds the configured project whose RFC equals the given one and switches the global
    ''' connection to it. Every failure is raised as an exception with a Spanish message that
    ''' callers show per row.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim cp = CancelacionConfigInfo.ProjectsConfig.Find(Function(p) p.RFC = RFC)
        If (Not cp Is Nothing) Then
            ' A failed switch is tolerated when CONFIG already points at the target project. For
            ' example, with ProjectId 5 and ProjectCode already "5", a False result from
            ' ChangeConfig99Connection raises nothing.
            If Not ChangeConfig99Connection(cp.ProjectId) AndAlso CStr(cp.ProjectId) <> LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode Then
                Throw New Exception($"No fue posible cambiar la conexión al proyecto configurado con el RFC: {RFC}.")
            End If
        Else
            ' With more than one configured project, an unmatched RFC is reported as missing from
            ' the monitor XML. With one or zero entries, it is reported as a receptor that does
            ' not belong to the configured company.
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception($"No se encuentra el proyecto configurado con el RFC: {RFC}, revisar el XML de configuración del monitor.")
            Else
                Throw New Exception($"El comprobante con el RFCReceptor: {RFC} no corresponde a la compañia configurada.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Gives a cancellation service object its invoice and Guardata helpers. Only properties of the
    ''' passed object are set; the reference itself is not replaced.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim Invoices As New CLS_Invoices
        Dim ineterface2Neurona As New CLS_Interface2Guardata
        CancelacionBAL.InvoiceFunctions = Invoices
        CancelacionBAL.Interface2Guardata = ineterface2Neurona
    End Sub
    ''' <summary>
    ''' When no configured entry matches the RFC, Find returns Nothing and reading ProjectId throws
    ''' a NullReferenceException.
    ''' </summary>
    Private Function GetProjectId(RFC As String) As Integer
        Return CancelacionConfigInfo.ProjectsConfig.Find(Function(p) p.RFC = RFC).ProjectId
    End Function

    ''' <summary>
    ''' For each record in the list, looks up the comprobante by UUID in the source named by
    ''' DataSource, compared case-insensitively. Matching records have issuer, receptor, folio,
    ''' total and names copied in and are saved. Any other DataSource value leaves every record
    ''' untouched. Any exception is rethrown with the method name in front; only its message is
    ''' kept, not the original exception.
    ''' </summary>
    Public Sub AutoCompletarInformacionComprobantes(ByVal DataSource As String)
        Try
            LOG("Auto Acompleta Informacion de comprobantes")
            Dim BAL As New CLS_FacturasCancelacion_BAL
            Dim Pendientes As DataTable


            ' Pendientes is used only in the final condition, where it must hold at least one row
            ' before the collected UUIDs are queued.
            Pendientes = BAL.GetCancelacionesPendientes(TipoPendiente, True)


            '@SECTION_BUG PARCHE PARA SINCRONIZAR LOS NOMBRES DE EMISOR Y RECEPTOR
            Dim CancelacionesPorRespo = BAL.GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso
            If (Not CancelacionesPorRespo Is Nothing AndAlso CancelacionesPorRespo.Count > 0) Then
                Dim BAL_CONS = New CLS_ReceivedComprobanteBAL
                ' The Guardata project's connection string feeds both the gMaestra BAL and the
                ' later book-existence checks.
                Dim ConnString = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.IdGuardataProject)
                Dim BOOK_MAESTRA As New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL With {.ConnectionString = ConnString}
                Dim BOOK_BAL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                ' This check runs before ConnectionString is assigned, so it uses CLS_Book's own
                ' default connection. The two checks after the assignment use the Guardata project
                ' connection.
                Dim BookReceived As Boolean = BOOK_BAL.ChkifBookExists("eFact_ReceivedCFD")
                BOOK_BAL.ConnectionString = ConnString
                Dim BookGuardata As Boolean = BOOK_BAL.ChkifBookExists("gMaestra")
                ' The AuditaNET branch is gated on the same book name, checked on the same
                ' connection, as the Guardata branch.
                Dim BookAudita As Boolean = BOOK_BAL.ChkifBookExists("gMaestra")

                For Each ITM In CancelacionesPorRespo
                    Select Case DataSource.ToUpper
                        Case "AUDITANET"
                            If (BookAudita) Then


                                ' A new SAT-flavoured gMaestra BAL is built for every record, and
                                ' the lookup is made by UUID with SAT field names.
                                Dim C_BAL As New CLS_gMaestraSAT_BAL
                                Dim SATFieldNames As New CLS_gMaestraSATFieldNames
                                Dim G_COMP As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = C_BAL.GetEntityObjectsByUUID(ITM.UUID, New CLS_gMaestraSATFieldNames)


                                If Not G_COMP Is Nothing Then
                                    ' Only the first character of the type text is kept, in upper
                                    ' case. For example, a value whose text is "ingreso" is stored
                                    ' as "I". An empty text would make Substring throw.
                                    ITM.TipoComprobante = G_COMP.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    ITM.FechaEmision = G_COMP.FechaFacturacion
                                    ITM.RFCEmisor = G_COMP.RFCEmisor
                                    ITM.RFCReceptor = G_COMP.RFCReceptor
                                    ITM.FolioNumber = G_COMP.Folio
                                    ITM.FolioSerie = G_COMP.Serie
                                    ITM.Total = G_COMP.Total
                                    ' Guardata data carries no ValidaNet book identifiers, so all
                                    ' four ids are reset to 0. Only the VALIDANET branch fills
                                    ' them.
                                    ITM.ComprobanteId = 0
                                    ITM.ComprobanteBookId = 0
                                    ITM.OperacionId = 0
                                    ITM.OperacionBookId = 0
                                    ITM.EmisorRazonSocial = G_COMP.RazonSocialEmisor
                                    ITM.ReceptorRazonSocial = G_COMP.RazonSocialReceptor
                                    BAL.Save(ITM)
                                Else
                                    ' Unfound UUIDs are appended comma-separated: the first gives
                                    ' "A", and a second gives "A,B". EnviarUUIDAuditaNEt later
                                    ' passes this list as a single argument.
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = ITM.UUID.ToString
                                    Else
                                        EnviarUUID &= "," & ITM.UUID.ToString
                                    End If
                                End If
                            End If

                        Case "GUARDATA"
                            If (BookGuardata) Then
                                ' The Guardata lookup passes the connection string again, in
                                ' addition to the one already set on BOOK_MAESTRA.
                                Dim G_COMP As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = BOOK_MAESTRA.GetEntityObjectsByUUID(ITM.UUID, ConnString)

                                If (Not G_COMP Is Nothing) Then

                                    ITM.TipoComprobante = G_COMP.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    ITM.FechaEmision = G_COMP.FechaFacturacion
                                    ITM.RFCEmisor = G_COMP.RFCEmisor
                                    ITM.RFCReceptor = G_COMP.RFCReceptor
                                    ITM.FolioNumber = G_COMP.Folio
                                    ITM.FolioSerie = G_COMP.Serie
                                    ITM.Total = G_COMP.Total

                                    ITM.ComprobanteId = 0
                                    ITM.ComprobanteBookId = 0
                                    ITM.OperacionId = 0
                                    ITM.OperacionBookId = 0
                                    ITM.EmisorRazonSocial = G_COMP.RazonSocialEmisor
                                    ITM.ReceptorRazonSocial = G_COMP.RazonSocialReceptor
                                    BAL.Save(ITM)
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = ITM.UUID.ToString
                                    Else
                                        EnviarUUID &= "," & ITM.UUID.ToString
                                    End If
                                End If
                            End If

                        Case "VALIDANET"
                            If (BookReceived) Then
                                Dim Comprobante As LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo = BAL_CONS.GetComprobante(ITM.UUID)
                                If (Not Comprobante Is Nothing) Then

                                    With ITM
                                        ' The comprobante type is derived from the operation type
                                        ' through CLS_ComprobanteBAL. Unlike the other two
                                        ' branches, its first letter is not upper-cased.
                                        .TipoComprobante = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL().GetCFDTypeByOperType(Comprobante.OperationType).ToString.Substring(0, 1)
                                        .FechaEmision = Comprobante.InvoiceDate
                                        .RFCEmisor = Comprobante.EmisorRFC
                                        .RFCReceptor = Comprobante.ReceptorRfc
                                        .FolioNumber = Comprobante.FolioNumber
                                        .FolioSerie = Comprobante.FolioSeries
                                        .Total = Comprobante.Total
                                        .ComprobanteId = Comprobante.Id
                                        .ComprobanteBookId = Comprobante.ComprobanteBookId
                                        .OperacionId = Comprobante.OperationId
                                        .OperacionBookId = Comprobante.OperationBookId
                                        .EmisorRazonSocial = Comprobante.EmisorName
                                        .ReceptorRazonSocial = Comprobante.ReceptorName
                                        BAL.Save(ITM)
                                    End With
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = ITM.UUID.ToString
                                    Else
                                        EnviarUUID &= "," & ITM.UUID.ToString
                                    End If
                                End If
                            End If
                    End Select

                Next
                ' The collected list is queued under Project only when ContAuto is 0 and pending
                ' rows exist. Clearing EnviarUUID afterwards stops the same UUIDs from being
                ' queued twice. With And, all three operands are always evaluated.
                If Not String.IsNullOrEmpty(EnviarUUID) And ContAuto = 0 And Pendientes.Rows.Count > 0 Then
                    ProjectandUUIDs.Add(Project, EnviarUUID)
                    EnviarUUID = String.Empty
                End If
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("AutoCompletarInformacionComprobantes: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Returns the last-verify value from the cancellation BAL. A failure is rethrown with the
    ''' method name prefixed to its message.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Dim DBAO As New CLS_FacturasCancelacion_BAL

            Return DBAO.GetLastVerify
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accepts or rejects every pending row whose UUID is in UUIDList, working through Callback
    ''' events from a background task. A failure in one row is reported on that row, and the loop
    ''' carries on. When exactly one row is processed, CorreoProveedor and Motivo replace the
    ''' looked-up supplier email and the default log text.
    ''' </summary>
    Private Sub RespuestaMultiple(
                                    ByVal UUIDList As List(Of String),
                                    ByVal CancelacionesPendientes As DataTable,
                                    ByVal AceptarCancelacion As Boolean,
                                    Optional ByVal CorreoProveedor As String = Nothing,
                                    Optional ByVal Motivo As String = Nothing)
        Try

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})
            Dim SearchRFC As String = String.Empty
            ' Builds a quoted IN list for DataTable.Select and skips blank entries. For example,
            ' "a", "" and "b" give 'a','b'.
            For Each ItUUID In UUIDList
                If Not String.IsNullOrWhiteSpace(ItUUID) Then
                    If Not String.IsNullOrWhiteSpace(SearchRFC) Then
                        SearchRFC &= ","
                    End If
                    SearchRFC &= String.Format("'{0}'", ItUUID)
                End If
            Next

            ' Sorting by the RFCRECEPTOR column groups the rows by receptor. The connection then
            ' switches once per group instead of once per row.
            Dim Sel As DataRow() = CancelacionesPendientes.Select(String.Format("UUID in ({0})", SearchRFC), "RFCReceptor".ToUpper)
            Dim Rfc As String = String.Empty
            Dim LastRfc As String = String.Empty
            Dim GeneralConfig As CLS_GeneralConfigInfo = Nothing
            Dim CancelacionBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim SupplierBAL As CLS_SupplierBAL = Nothing
            Dim BAL As CLS_CancelacionCFDI = Nothing
            Dim ComprobanteBAL = Nothing
            Dim MaestraBAL = Nothing

            Dim CachedEmails As New Dictionary(Of String, String)
            Dim CountRespondidos As Integer = 0



            For Index As Integer = 0 To Sel.Length - 1
                Dim ITM As DataRow = Sel(Index)
                Try

                    ' The percentage is computed before conversion to IntValue's type. With 3
                    ' rows, this gives 33.3, 66.7 and 100 for the three rows.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                        .StepCustom = "PROGRESS",
                        .MssgGral = "Espere un momento",
                        .MssgDet = $"Procesando {Index + 1} de {Sel.Count}",
                        .IntValue = (100 * (Index + 1)) / Math.Max(1, Sel.Length)
                    })

                    Rfc = ITM("RFCReceptor".ToUpper).ToString

                    ' Every business object is created again only after the global connection has
                    ' switched. Each receptor's rows are therefore handled by objects created
                    ' under that project's configuration. The per-project general config is
                    ' reloaded here as well.
                    If Rfc <> LastRfc Then
                        Call ChangeConfig99ConnectionByRFC(Rfc)

                        ComprobanteBAL = New CLS_ComprobanteBAL
                        CancelacionBAL = New CLS_FacturasCancelacion_BAL
                        SupplierBAL = New CLS_SupplierBAL
                        BAL = New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(BAL)
                        MaestraBAL = New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraObservaciones_BAL
                        GeneralConfig = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion
                        LastRfc = Rfc
                    End If

                    '@Section: Validaciones
                    Dim CancelacionPendiente As CLS_FacturasCancelacion_Info = CancelacionBAL.GetEntityObject(ITM("NUM_DOC".ToUpper))
                    If (CancelacionPendiente Is Nothing) Then
                        Throw New Exception("No se encontró el comprobante.")
                    ElseIf (CancelacionPendiente.EstatusCancelacion <> LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.Proceso_Cancelacion) Then
                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    ElseIf (String.IsNullOrWhiteSpace(CancelacionPendiente.RFCEmisor)) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")
                    End If


                    '@Section: Proceso (Aceptar o Rechazar Cancelacion)
                    Dim MessageResult As String = String.Empty
                    If (AceptarCancelacion) Then

                        ' The real accept call is made only when the general config says CFDI is
                        ' in production. Otherwise, only a test message is recorded and the stored
                        ' status is left as it is.
                        If (Not GeneralConfig Is Nothing AndAlso GeneralConfig.CFDIEnProduccion) Then
                            BAL.AceptarCancelacion(CancelacionPendiente.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(MessageResult) Then MessageResult &= ", "
                            MessageResult &= String.Format("Prueba de Aceptación Completa.")
                        End If

                    Else

                        If (Not GeneralConfig Is Nothing AndAlso GeneralConfig.CFDIEnProduccion) Then
                            BAL.RechazarCancelacion(CancelacionPendiente.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(MessageResult) Then MessageResult &= ", "
                            MessageResult &= String.Format("Prueba de Rechazo Completa.")
                        End If

                    End If

                    '@Section: Notificar email al Proveedor
                    CountRespondidos += 1
                    ' The record is read again so that the status set by the accept or reject call
                    ' decides whether the supplier is notified. In test mode the status is
                    ' unchanged, so no notification is sent.
                    CancelacionPendiente = CancelacionBAL.GetEntityObject(CancelacionPendiente.Id)
                    If (CancelacionPendiente.EstatusCancelacion = LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.Rechazada) _
                        OrElse
                        (CancelacionPendiente.EstatusCancelacion = LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.Aceptada_Cancelada) Then
                        Try
                            ' Email lookups are cached by issuer RFC for the whole run. Several
                            ' rows from one supplier therefore query CLS_SupplierBAL only once. A
                            ' supplier without an email is not cached, so it is looked up again on
                            ' its next row. Lookup errors leave EmailEmisor as loaded.
                            If Sel.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                CancelacionPendiente.EmailEmisor = CorreoProveedor
                            Else
                                If CachedEmails.ContainsKey(CancelacionPendiente.RFCEmisor) Then
                                    CancelacionPendiente.EmailEmisor = CachedEmails.Item(CancelacionPendiente.RFCEmisor)
                                Else 'Buscar email del Proveedor
                                    Dim Proveedor As CLS_SupplierInfo = SupplierBAL.GetEntityObjectByRfc(CancelacionPendiente.RFCEmisor)
                                    If Not Proveedor Is Nothing AndAlso Not String.IsNullOrWhiteSpace(Proveedor.Email) Then
                                        CachedEmails.Add(CancelacionPendiente.RFCEmisor, Proveedor.Email)
                                        CancelacionPendiente.EmailEmisor = CachedEmails.Item(CancelacionPendiente.RFCEmisor)
                                    End If
                                End If
                            End If
                        Catch

                        End Try

                        Try
                            ' The administrator address is appended after a semicolon. A supplier
                            ' address S becomes "S;A", and an empty one becomes just A.
                            If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then 'Copiar email al Administrador
                                If Not String.IsNullOrWhiteSpace(CancelacionPendiente.EmailEmisor) Then CancelacionPendiente.EmailEmisor &= ";"
                                CancelacionPendiente.EmailEmisor &= CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch
                        End Try

                        Try
                            CancelacionPendiente.EmailEmisor = CancelacionPendiente.EmailEmisor

                            Dim MessageCustomLog_RowValue As String
                            ' The caller's Motivo is used only for a single-row run. Batches log a
                            ' fixed accepted or rejected text.
                            If (Sel.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo)) Then
                                MessageCustomLog_RowValue = Motivo
                            Else
                                MessageCustomLog_RowValue = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")
                            End If

                            ' The second argument is True when rejecting. If notification fails,
                            ' MessageResult is replaced with the notification error, but the row
                            ' still receives UPDATEROW.
                            BAL.NotificarRespuestaAProveedor(CancelacionPendiente, Not AceptarCancelacion,
                                                             MessageCustomLog_RowValue)
                        Catch ex As Exception
                            If (String.IsNullOrWhiteSpace(MessageResult)) Then MessageResult &= ", "
                            MessageResult = String.Format("No fue posible notificar al proveedor: {0}", ex.Message)
                        End Try
                    End If

                    ' The row is updated with the status read back from storage, passed as an
                    ' integer, and with any accumulated message.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                        .StepCustom = "UPDATEROW",
                        .Obj = ITM,
                        .StrValue = MessageResult,
                        .IntValue = CancelacionPendiente.EstatusCancelacion
                    })

                Catch ex As Exception
                    ' Errors inside one row, including a failed connection switch, mark only that
                    ' row. Later rows are still processed.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                  .StepCustom = "SETROWMESSAGE",
                  .Obj = ITM,
                  .StrValue = ex.Message
              })
                End Try
            Next


            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
               .StepCustom = "PROGRESS",
               .MssgGral = "Proceso finalizado",
               .MssgDet = $"Respondidos {CountRespondidos} de {Sel.Count}",
               .IntValue = 100
           })
            ' Holds the final progress state on the worker thread for half a second before
            ' FINISHED is sent.
            Threading.Thread.Sleep(500)



            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
               .StepCustom = "FINISHED",
               .StrValue = $"Proceso finalizado.{vbNewLine}Respondidos {CountRespondidos} de {Sel.Count}"
           })

        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
             .StepCustom = "ERROR",
             .StrValue = $"RespuestaMultiple: {ex.Message}"
         })

        Finally
            ' Runs in every outcome, so the loading indicator opened by SHOWLOADING is always
            ' closed.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
             .StepCustom = "HIDELOADING"
         })
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the receptor's project first, then looks up the supplier. Any failure, including
    ''' an unknown RFC, returns Nothing, while the one-argument overload returns an empty string
    ''' when no email exists.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String, RfcReceptor As String) As String
        Try
            Call ChangeConfig99ConnectionByRFC(RfcReceptor)
            Return LoadSupplierEmail(RFCEmisor)
        Catch
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Uses whichever project the global configuration currently points at. Returns an empty string
    ''' when the supplier is missing, has no email, or the lookup throws.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String) As String
        Try
            Dim SBAL As New CLS_SupplierBAL
            Dim Proveedor As CLS_SupplierInfo = SBAL.GetEntityObjectByRfc(RFCEmisor)

            If Not Proveedor Is Nothing AndAlso Not String.IsNullOrWhiteSpace(Proveedor.Email) Then
                Return Proveedor.Email
            End If
        Catch
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Runs only when the configured data source is AuditaNET, and sends the UUID list for the
    ''' given project to AuditaNET.exe. If anything throws, EnviarUUID is not cleared, so the same
    ''' UUIDs remain for the next attempt. The error is logged in automatic mode and shown in a
    ''' message box otherwise.
    ''' </summary>
    Private Function EnviarUUIDAuditaNEt(ProjectID As String, UUIDS As String)
        Try
            ' This comparison ignores case, like the ToUpper match in
            ' AutoCompletarInformacionComprobantes.
            If (CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET") Then
                ' A new splash is created on every call and reused by the error handler to hide
                ' itself.
                SplashDownloadUUID = New CTRL_LoadingSplash(Me)
                SplashDownloadUUID.Show("Espere un momento", "Procesando...")
                SplashDownloadUUID.Show("Espere un momento", "Descargando Comprobantes.....")
                ' Arguments are joined with single spaces; login and password are quoted, so a
                ' value containing a space stays one argument. The UUID list has no spaces and
                ' stays one argument.
                Dim Argument = String.Format("""{0}"" ""{1}"" {2} {3} {4}", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login, LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password, "ANED", ProjectID, UUIDS)
                ' The tool is started from the application's startup folder with a hidden window.
                ' If the executable is missing, Start throws, and the Catch hides the splash.
                Using Proc1 As New Process With {.StartInfo = New ProcessStartInfo With {.FileName = String.Format("{0}\{1}", Application.StartupPath, "AuditaNET.exe"), .Arguments = Argument, .WindowStyle = ProcessWindowStyle.Hidden}}
                    Proc1.Start()
                    ' This blocks the calling thread until the external tool exits.
                    Proc1.WaitForExit()
                End Using
                ' The pending list is cleared only after the tool has run.
                EnviarUUID = String.Empty
                ' The completion text is shown and then hidden at once, with nothing in between.
                SplashDownloadUUID.Show("Espere un momento", "Descarga Finalizada....")
                SplashDownloadUUID.Hide()
            End If
        Catch ex As Exception
            If Not SplashDownloadUUID Is Nothing Then SplashDownloadUUID.Hide()
            If ProcessAuto Then
                LOG(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message))
            Else
                MessageBox.Show(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try

    End Function
End Class
