' Supports the form that lists pending CFDI cancellation requests and answers them. It trims
' duplicate rows from the loaded tables and keeps an upper-cased map of receiver RFC to loaded
' UUIDs. It also loads the per-project cancellation XML configuration and switches the global
' CONFIG connections to the project that matches a receiver RFC. It then sends accept or reject
' responses row by row, reporting to the UI only through Callback events. LoadXMLConfig must run
' before any RFC-based lookup, because those read CancelacionConfigInfo.ProjectsConfig. Any switch
' rewrites CONFIG for everything that builds business objects afterwards.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Popup
Imports System.Threading
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.MOD_General
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.PROCNASA.GLOBAL
Imports DevExpress.XtraEditors
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer

Partial Public Class CancelacionCfdiForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Shows or hides the accept and reject ribbon buttons together, so the form never offers only
    ''' one of the two responses.
    ''' </summary>
    Private Sub ShowButtonsForResponse(show As Boolean)
        AceptarCancelacionBarButtonItem.Visibility = If(show, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
        RechazarCancelacionBarButtonItem.Visibility = If(show, DevExpress.XtraBars.BarItemVisibility.Always, DevExpress.XtraBars.BarItemVisibility.Never)
    End Sub

#Region "inizialized"
    ''' <summary>
    ''' Runs only when the global production flag is set; otherwise the table is returned untouched.
    ''' Any failure is rethrown with the method name prefixed to its message.
    ''' </summary>
    Public Sub DeleteTestUuids(ByRef table As DataTable)
        Try
            If Not gGeneralConfig.CFDIEnProduccion Then Exit Sub
            Dim uuid_1 As String = "8B282DA9-BEDC-4BAF-A8EE-16F8C7225D12"
            Dim uuid_2 As String = "4CC43373-BC4A-4F5C-97D9-31934EBE63C0"

            Dim where As String = $"UUID = '{uuid_1}' OR UUID = '{uuid_2}'"
            ' Select returns a separate array of rows, so removing each row from the table inside
            ' this loop does not disturb the enumeration.
            For Each row In table.Select(where)
                table.Rows.Remove(row)
            Next
        Catch ex As Exception
            Throw New Exception($"DeleteTestUuids:{ex.Message}")
        End Try

    End Sub
    ''' <summary>
    ''' Keeps one row per UUID. Every row whose status is 6 (cancelado) is kept, and any other row
    ''' whose UUID also appears with status 6 is removed. Among the remaining rows, only the one
    ''' with the highest NUM_DOC is kept. Example: UUID A has rows NUM_DOC 10 and 12, both in status
    ''' 1, so row 10 is dropped. If A also had a status-6 row, both 10 and 12 would go. Duplicate
    ''' status-6 rows are not filtered.
    ''' </summary>
    Public Sub DeleteDuplicateInfo(ByRef table As DataTable)
        Try
            Dim cancelado As Integer = 6
            Dim new_where As String = $"ESTATUSCANCELACION = '{cancelado}'"
            Dim rows() As DataRow = table.Select(new_where)
            Dim cancellations_requests As New List(Of String)
            For Each row In rows
                cancellations_requests.Add(row("UUID").ToString)
            Next
            new_where = $"ESTATUSCANCELACION <> '{cancelado}'"
            Dim new_sort As String = "UUID, NUM_DOC DESC"
            ' Sorting by UUID and then by NUM_DOC descending puts the highest document number
            ' first in each UUID group, so the first row seen is the one kept.
            Dim rows_left() As DataRow = table.Select(new_where, new_sort)
            Dim uuids_added As New List(Of String)
            For Each row In rows_left
                Dim uuid As String = row("UUID").ToString
                ' List.Contains compares ordinally, so UUIDs that differ only in letter case count
                ' as different.
                If cancellations_requests.Contains(uuid) OrElse uuids_added.Contains(uuid) Then
                    table.Rows.Remove(row)
                Else
                    uuids_added.Add(uuid)
                End If
            Next
        Catch ex As Exception
            Throw New Exception($"DeleteDuplicateInfo:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Convenience overload that loads every pending request rather than only those in process.
    ''' </summary>
    Public Function LoadPendientes() As Task
        Return LoadPendientes(False)
    End Function
    ''' <summary>
    ''' Runs the grid load on a thread-pool thread and returns its Task, so callers can await the
    ''' load without blocking the UI thread.
    ''' </summary>
    Public Function LoadPendientes(OnlyInProcess As Boolean) As Task
        Return Task.Run(Sub()
                            CreateAndLoadInProcessGrid(OnlyInProcess)
                        End Sub)
    End Function

    ''' <summary>
    ''' Adds a hidden grid column for each table column the view does not already have, so the data
    ''' binds without changing the visible layout. Columns already present are left as they are,
    ''' which makes repeated calls harmless.
    ''' </summary>
    Private Sub CreateNewColumns(cancellations_requests_table As DataTable)
        For Each new_column As DataColumn In cancellations_requests_table.Columns
            If FacturasGridView.Columns.ColumnByFieldName(new_column.ColumnName) Is Nothing Then
                Dim grid_column As New DevExpress.XtraGrid.Columns.GridColumn() With {
                    .FieldName = new_column.ColumnName,
                    .Caption = new_column.Caption,
                    .Visible = False
                }
                FacturasGridView.Columns.Add(grid_column)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Merges UUIDs into LoadedUuids without clearing it, and upper-cases both key and values the
    ''' same way SetLoadedUuids does. A Nothing list is ignored, but a Nothing rfc throws at
    ''' ToUpper.
    ''' </summary>
    Private Sub AddToLoadedUuids(rfc As String, new_cancellations_requests As List(Of String))
        If new_cancellations_requests Is Nothing Then Return
        rfc = rfc.ToUpper
        For Each new_cancellation_request In new_cancellations_requests
            Dim uuid As String = new_cancellation_request.ToUpper
            If LoadedUuids.ContainsKey(rfc) Then
                If Not LoadedUuids(rfc).Contains(uuid) Then LoadedUuids(rfc).Add(uuid)
            Else
                LoadedUuids.Add(rfc, New List(Of String) From {uuid})
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds LoadedUuids from scratch: the map is emptied first, so an empty or Nothing table
    ''' leaves no loaded UUIDs at all.
    ''' </summary>
    Private Sub SetLoadedUuids(cancellations_requests As DataTable)
        LoadedUuids.Clear()
        If cancellations_requests Is Nothing OrElse cancellations_requests.Rows.Count <= 0 Then Exit Sub
        For Each row As DataRow In cancellations_requests.Rows
            ' Both RFC and UUID are upper-cased so that lookups stay case-insensitive. A blank RFC
            ' still becomes a key, stored as an empty string.
            Dim rfc As String = row("RFCReceptor".ToUpper()).ToString.ToUpper
            Dim uuid As String = row("UUID".ToUpper).ToString.ToUpper
            ' Rows with a blank UUID are skipped, so they never appear under any RFC.
            If String.IsNullOrWhiteSpace(uuid) Then Continue For
            If LoadedUuids.ContainsKey(rfc) Then
                If Not LoadedUuids(rfc).Contains(uuid) Then LoadedUuids(rfc).Add(uuid)
            Else
                LoadedUuids.Add(rfc, New List(Of String) From {uuid})
            End If
        Next
    End Sub

#End Region
    ''' <summary>
    ''' Builds the cancellation configuration for the current project. A default holding the company
    ''' RFC and the current project code is created first, then handed to LoadOrSaveFromFile, whose
    ''' result replaces it. Throws before touching any file when no company is configured.
    ''' </summary>
    Public Sub LoadXMLConfig()
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info
        Dim company As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo()
        If company Is Nothing Then Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")


        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {
                                                    .RFC = company.Rfc,
                                                    .ProjectId = CONFIG.ProjectCode})

        ' The file name includes the project code, so each project keeps its own configuration
        ' XML.
        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile($"CancelacionConfig_{CONFIG.ProjectCode}.xml")
        ' A blank DataSource is defaulted to "SAT", but only when the file produced a
        ' GeneralConfig section.
        If CancelacionConfigInfo.GeneralConfig IsNot Nothing AndAlso String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.DataSource) Then
            CancelacionConfigInfo.GeneralConfig.DataSource = "SAT"
        End If

        ' With zero or one project entries, the list is reset to the current company and project,
        ' so a single-project file always follows the active company RFC. Only a file listing
        ' several projects keeps its own entries.
        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {
                                                        .RFC = company.Rfc,
                                                        .ProjectId = CONFIG.ProjectCode})
        ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            ' With several projects configured, the attempt count in the general section is forced
            ' to zero.
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If
    End Sub
    ''' <summary>
    ''' Points the global CONFIG at another project. The project is looked up in the system first,
    ''' with the license service as a fallback. All of its server, user and password values are
    ''' copied, and the three SQL connection strings are built from them. Returns True only when a
    ''' project with Id &gt; 0 was found. A non-positive id, a missing project or any exception
    ''' gives False; exceptions are swallowed.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Try

            If ProjectId > 0 Then

                Dim ls As New CLS_LicenseServiceProxy
                ls.LicenseServiceActive()
                Dim obj_project As CLS_ProjectInfo = New CLS_Project().GetProjectFromSys(ProjectId)
                ' Fallback lookup through the license service, used only when the system has no
                ' record of the project.
                If obj_project Is Nothing Then obj_project = ls.GetProject(ProjectId)
                If obj_project IsNot Nothing AndAlso obj_project.Id > 0 Then

                    With CONFIG

                        .DbEstuder = obj_project.EstuderDatabase
                        .DbPass = obj_project.PasswordDatabase
                        .DbSystem = obj_project.EbookDatabase
                        .ProjectName = obj_project.ConfigurationName
                        .Server = obj_project.EbookServer
                        .ServerEstuder = obj_project.EstuderServer
                        .ServerPassword = obj_project.PasswordServer
                        .Username = obj_project.EbookUser
                        .UsernameEstuder = obj_project.EstuderUser
                        .UsernamePassword = obj_project.PasswordUser
                        .Password = obj_project.EbookPassword
                        .PasswordEstuder = obj_project.EstuderPassword
                        .PasswordPassword = obj_project.PasswordPassword
                        .LicenseCode = obj_project.IdSerial.ToString()
                        .ProjectCode = obj_project.Id
                        .LicenseObjectId = obj_project.LicenseObjectId
                        .LicenseSerial = obj_project.LicenseSerial
                        .SystemConnectionString = SqlHelper.BuildSQLConnectionString(obj_project.EbookServer, obj_project.EbookUser, obj_project.EbookPassword, obj_project.EbookDatabase)
                        .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(obj_project.EstuderServer, obj_project.EstuderUser, obj_project.EstuderPassword, obj_project.EstuderDatabase)
                        .PassConnectionString = SqlHelper.BuildSQLConnectionString(obj_project.PasswordServer, obj_project.PasswordUser, obj_project.PasswordPassword, obj_project.PasswordDatabase)
                        ' The legacy connection names are aliased to the new strings: SIST takes
                        ' the Estuder connection, PASS the password connection, and BOOK the
                        ' system (eBook) connection.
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
    ''' Finds the configured project whose RFC matches without regard to case, and switches CONFIG
    ''' to it, returning the switch result. An unmatched RFC throws instead of returning False. The
    ''' message depends on whether several projects are configured or only the company's own entry
    ''' is.
    ''' </summary>
    Private Function ChangeConfig99ConnectionByRFC(RFC As String) As Boolean

        Dim r As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(X) String.Compare(X.RFC, RFC, True) = 0)

        If r IsNot Nothing Then
            Return ChangeConfig99Connection(r.ProjectId)
        Else
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception($"No se encuentra el proyecto configurado con el RFC: {RFC}, revisar el XML de configuración del monitor.")
            Else
                Throw New Exception($"El comprobante con el RFCReceptor: {RFC} no corresponde a la compañia configurada.")

            End If
        End If

    End Function
    ''' <summary>
    ''' Supplies a new CLS_CancelacionCFDI with the invoice and Guardata helper objects it needs. It
    ''' must run after each construction and before the object is used, as RespuestaMultiple does
    ''' after every project switch.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim InvoiceFunctions As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Invoices
        Dim Interface2Guardata As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Interface2Guardata
        CancelacionBAL.InvoiceFunctions = InvoiceFunctions
        CancelacionBAL.Interface2Guardata = Interface2Guardata


    End Sub

    ''' <summary>
    ''' Returns the ProjectId configured for the RFC, matched without regard to case. An RFC with no
    ''' entry makes Find return Nothing, so the property access throws a NullReferenceException.
    ''' </summary>
    Private Function GetProjectId(RFC As String) As Integer

        Dim r As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(X) String.Compare(X.RFC, RFC, True) = 0)
        Return r.ProjectId

    End Function

    ''' <summary>
    ''' Records the consult date on a background thread. Any failure is swallowed, so callers
    ''' awaiting the Task never see an error.
    ''' </summary>
    Private Function SaveLastConsultDate() As Task
        Return Task.Run(Sub()
                            Try
                                Dim bal As New CLS_CancellationRequests_BAL
                                bal.SaveDateOfLastConsult()
                            Catch
                            End Try
                        End Sub)
    End Function

    ''' <summary>
    ''' Reads the last consult date in the background and stores the whole hours since then in
    ''' elapsed_hours_without_consult. It then updates the label through Invoke, because this runs
    ''' off the UI thread. If the read fails, the field and label are left unchanged and the
    ''' returned date is the default Date.MinValue.
    ''' </summary>
    Private Function GetLastConsultDate() As Task(Of Date)

        Return Task.Run(Function()
                            Dim last_date As DateTime
                            Try
                                Dim bal As New CLS_CancellationRequests_BAL
                                last_date = bal.GetLastConsultDate()
                                Dim time_without_consult As TimeSpan = Now - last_date
                                ' Hours are floored: a consult 30.5 hours ago gives 30. When no
                                ' date is stored, the span from Date.MinValue is very large, which
                                ' still fits an Int32 and turns the label red unless the limit is
                                ' higher.
                                elapsed_hours_without_consult = Convert.ToInt32(Math.Floor(time_without_consult.TotalHours))
                                ' Date.MinValue means no consult has been recorded, so the label
                                ' shows no date but is still coloured from the computed hours.
                                If last_date > Date.MinValue Then
                                    LabelControlConsulta.Invoke(New Action(Sub()
                                                                               LabelControlConsulta.Text = $"Última Consulta: {last_date}"
                                                                               LabelControlConsulta.Appearance.ForeColor = If(LongTimeSinceLastConsult(), Color.Red, Color.Black)
                                                                           End Sub))

                                Else
                                    LabelControlConsulta.Invoke(New Action(Sub()
                                                                               LabelControlConsulta.Text = $"Última Consulta: "
                                                                               LabelControlConsulta.Appearance.ForeColor = If(LongTimeSinceLastConsult(), Color.Red, Color.Black)
                                                                           End Sub))
                                End If

                            Catch
                            End Try
                            Return last_date
                        End Function)
    End Function

    ''' <summary>
    ''' Compares the hours stored by the last GetLastConsultDate call with
    ''' max_hours_without_consult. The result is only as current as that call.
    ''' </summary>
    Private Function LongTimeSinceLastConsult() As Boolean
        Return elapsed_hours_without_consult >= max_hours_without_consult
    End Function

    ''' <summary>
    ''' Answers the given cancellation requests one row at a time, accepting or rejecting them all.
    ''' Progress, per-row results and the outcome go to the UI only through Callback events:
    ''' SHOWLOADING, PROGRESS, UPDATEROW, SETROWMESSAGE, FINISHED, ERROR and HIDELOADING.
    ''' CorreoProveedor and Motivo are used only when exactly one row is selected. A failure on one
    ''' row is reported on that row and does not stop the others.
    ''' </summary>
    Private Sub RespuestaMultiple(UUIDList As List(Of String), CancelacionesPendientes As DataTable, AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)

        Dim ListOfUUIDToSend As String = String.Empty

        Try

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"
                       })

            For Each UUID As String In UUIDList
                If (Not String.IsNullOrWhiteSpace(UUID)) Then
                    ' Builds a quoted, comma-separated list for an IN filter, skipping blank
                    ' UUIDs. For example, A and B become 'A','B'.
                    If (Not String.IsNullOrWhiteSpace(ListOfUUIDToSend)) Then ListOfUUIDToSend &= ","
                    ListOfUUIDToSend &= $"'{UUID}'"
                End If
            Next

            ' Sorting by receiver RFC keeps each RFC's rows together, so the project connection is
            ' switched once per RFC group instead of once per row.
            Dim SelectedRows As DataRow() = CancelacionesPendientes.Select($"UUID in ({ListOfUUIDToSend})", "RFCReceptor".ToUpper)


            Dim TempLastRFCReceptor As String = String.Empty
            Dim LastRFCReceptor As String = String.Empty

            Dim CancelacionFacturasBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim SupplierBAL As CLS_SupplierBAL = Nothing
            Dim ComprobanteBAL As CLS_ComprobanteBAL = Nothing
            Dim CancelacionBAL As CLS_CancelacionCFDI = Nothing
            Dim gMaestraObservacionesBAL As CLS_gMaestraObservaciones_BAL = Nothing
            Dim GeneralConfigBAL As CLS_GeneralConfigBAL = Nothing
            Dim GeneralConfig As CLS_GeneralConfigInfo = Nothing

            Dim SupplierDic As New Dictionary(Of String, String)
            Dim RespuestasEnviadas As Integer = 0

            ' The business objects declared above are Nothing until the first row triggers a
            ' switch. If that switch throws, every later row of the same RFC retries it and
            ' reports its own error.
            For index As Integer = 0 To SelectedRows.Length - 1
                Dim CancelacionPendiente As DataRow = SelectedRows(index)

                Try

                    ' The percentage uses index + 1, so three rows report one third, two thirds
                    ' and then 100. Math.Max guards against division by zero.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                       .StepCustom = "PROGRESS",
                                       .MssgGral = "Espere un momento",
                                       .MssgDet = $"Procesando {index + 1} de {SelectedRows.Count}",
                                       .IntValue = (100 * (index + 1)) / Math.Max(1, SelectedRows.Length)
                                       })

                    TempLastRFCReceptor = CancelacionPendiente("RFCReceptor".ToUpper).ToString

                    ' ChangeConfig99Connection rewrites the global CONFIG, so the business objects
                    ' below are recreated after every switch to be built while CONFIG points to
                    ' the new project. The RFC is recorded only after a successful switch, so a
                    ' failed one is tried again on the next row of that RFC.
                    If (TempLastRFCReceptor <> LastRFCReceptor) Then

                        ChangeConfig99ConnectionByRFC(TempLastRFCReceptor)

                        ComprobanteBAL = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL
                        CancelacionFacturasBAL = New CLS_FacturasCancelacion_BAL
                        SupplierBAL = New CLS_SupplierBAL
                        CancelacionBAL = New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(CancelacionBAL)
                        gMaestraObservacionesBAL = New CLS_gMaestraObservaciones_BAL
                        GeneralConfigBAL = New CLS_GeneralConfigBAL
                        GeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion()
                        LastRFCReceptor = TempLastRFCReceptor

                    End If

                    ' The record is loaded by NUM_DOC from the project now in CONFIG. The checks
                    ' that follow throw, which skips straight to SETROWMESSAGE for this row.
                    Dim CancelacionFactura As CLS_FacturasCancelacion_Info = CancelacionFacturasBAL.GetEntityObject(CancelacionPendiente("NUM_DOC".ToUpper))

                    If (CancelacionFactura Is Nothing) Then Throw New Exception("No se encontró el comprobante.")
                    If CancelacionFactura.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    If String.IsNullOrWhiteSpace(CancelacionFactura.RFCEmisor) Then Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")

                    Dim MensajeErrorRespuesta As String = String.Empty
                    ' The production flag is read from the switched project's own configuration.
                    ' Outside production, no call is made and only a test message is recorded, yet
                    ' the row still counts as answered.
                    If AceptarCancelacion Then
                        'Si es "Aceptacion"
                        If GeneralConfig IsNot Nothing AndAlso GeneralConfig.CFDIEnProduccion Then
                            CancelacionBAL.AceptarCancelacion(CancelacionFactura.UUID, "")
                        Else
                            If (Not String.IsNullOrWhiteSpace(MensajeErrorRespuesta)) Then MensajeErrorRespuesta &= ", "
                            MensajeErrorRespuesta &= $"Prueba de Aceptación Completa."
                        End If
                    Else
                        'Si es "Rechazada"

                        If GeneralConfig IsNot Nothing AndAlso GeneralConfig.CFDIEnProduccion Then

                            CancelacionBAL.RechazarCancelacion(CancelacionFactura.UUID, "")
                        Else
                            If (Not String.IsNullOrWhiteSpace(MensajeErrorRespuesta)) Then MensajeErrorRespuesta &= ", "
                            MensajeErrorRespuesta &= $"Prueba de Rechazo Completa."
                        End If
                    End If
                    RespuestasEnviadas += 1
                    ' Reloaded by Id so the status reflects what the accept or reject call stored,
                    ' rather than the copy read before it.
                    CancelacionFactura = CancelacionFacturasBAL.GetEntityObject(CancelacionFactura.Id)

                    ' The supplier is notified only when the reloaded status is Cancelado or
                    ' Rechazado.
                    If CancelacionFactura.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado OrElse CancelacionFactura.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Rechazado Then

                        Try
                            ' The email comes from the caller's address for a single row, or else
                            ' from SupplierDic, or else from a supplier lookup. Only non-blank
                            ' emails are cached, so a supplier without one is looked up again on
                            ' each row. SupplierDic is not cleared on project switches, so an
                            ' email found under one receiver's project is reused for the others.
                            If SelectedRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                CancelacionFactura.EmailEmisor = CorreoProveedor
                            ElseIf SupplierDic.ContainsKey(CancelacionFactura.RFCEmisor) Then
                                CancelacionFactura.EmailEmisor = SupplierDic(CancelacionFactura.RFCEmisor)
                            Else
                                Dim supplier As CLS_SupplierInfo = SupplierBAL.GetEntityObjectByRfc(CancelacionFactura.RFCEmisor)
                                If supplier IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(supplier.Email) Then
                                    SupplierDic.Add(CancelacionFactura.RFCEmisor, supplier.Email)
                                    CancelacionFactura.EmailEmisor = SupplierDic(CancelacionFactura.RFCEmisor)
                                End If
                            End If
                        Catch no_supplier As Exception
                            'Si hay un error en el correo del proveedor, continuar y notificar al correo del administrador.
                        End Try

                        Try
                            ' The admin address is appended after a semicolon, so the notification
                            ' goes to both the supplier and the admin. With no supplier email, it
                            ' goes to the admin alone.
                            If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                If Not String.IsNullOrWhiteSpace(CancelacionFactura.EmailEmisor) Then CancelacionFactura.EmailEmisor &= ";"
                                CancelacionFactura.EmailEmisor &= CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If

                        Catch
                        End Try

                        Try
                            Dim CopyTo As String = CancelacionFactura.EmailEmisor

                            CancelacionFactura.EmailEmisor = CopyTo

                            Dim Message As String
                            ' A caller-supplied reason is used only for a single-row response;
                            ' otherwise a fixed accepted or rejected text is sent.
                            If SelectedRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                Message = Motivo
                            Else
                                If AceptarCancelacion Then
                                    Message = "CANCELACIÓN ACEPTADA"
                                Else
                                    Message = "CANCELACIÓN RECHAZADA"
                                End If
                            End If

                            ' The second argument is True for a rejection, since it is the
                            ' negation of AceptarCancelacion.
                            CancelacionBAL.NotificarRespuestaAProveedor(CancelacionFactura, Not AceptarCancelacion, Message)
                        Catch excep As Exception
                            ' A notification failure is only appended to the row message, so the
                            ' row is still reported through UPDATEROW with its new status.
                            If Not String.IsNullOrWhiteSpace(MensajeErrorRespuesta) Then MensajeErrorRespuesta &= ", "
                            MensajeErrorRespuesta &= $"No fue posible notificar al proveedor: {excep.Message}"
                        End Try

                    End If

                    ' Sends the row, any accumulated message and the reloaded status so the UI can
                    ' refresh that grid row.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                       .StepCustom = "UPDATEROW",
                                       .Obj = CancelacionPendiente,
                                       .StrValue = MensajeErrorRespuesta,
                                       .IntValue = CancelacionFactura.EstatusCancelacion
                                       })

                Catch ex As Exception

                    ' Any failure on this row is shown as the row's message, and the loop moves on
                    ' to the next row.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                       .StepCustom = "SETROWMESSAGE",
                                       .Obj = CancelacionPendiente,
                                       .StrValue = ex.Message
                                       })

                End Try

            Next

            ' RespuestasEnviadas counts rows whose accept or reject step completed, including
            ' test-mode rows, out of all matched rows.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                               .StepCustom = "PROGRESS",
                               .MssgGral = "Proceso finalizado",
                               .MssgDet = $"Respondidos {RespuestasEnviadas} de {SelectedRows.Count}",
                               .IntValue = 100
                               })

            ' The half-second pause keeps the final progress message visible before FINISHED is
            ' raised.
            Thread.Sleep(500)

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                               .StepCustom = "FINISHED",
                               .StrValue = $"Proceso finalizado.{vbCrLf}Respondidos {RespuestasEnviadas} de {SelectedRows.Count}"
                               })

        Catch ex As Exception

            ' Reached only for failures outside the per-row handling, such as building the filter
            ' or selecting rows.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                               .StepCustom = "ERROR",
                               .StrValue = $"RespuestaMultiple: {ex.Message}"
                               })


        Finally

            ' Always raised, after success or ERROR alike, so the loading indicator shown at the
            ' start is hidden again.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                               .StepCustom = "HIDELOADING"
                               })

        End Try

    End Sub
    ''' <summary>
    ''' Switches CONFIG to the receiver's project before looking up the supplier. Only an exception
    ''' from the switch yields Nothing; a False result still runs the lookup against whatever CONFIG
    ''' currently points to.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String, RfcReceptor As String) As String

        Try
            ChangeConfig99ConnectionByRFC(RfcReceptor)
            Return LoadSupplierEmail(RFCEmisor)
        Catch

        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' Looks up the supplier by RFC in the project CONFIG currently points to. Errors are
    ''' swallowed.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String) As String

        Try
            Dim bal As New CLS_SupplierBAL
            Dim supplier As CLS_SupplierInfo = bal.GetEntityObjectByRfc(RFCEmisor)
            If supplier IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(supplier.Email) Then
                Return supplier.Email
            End If
        Catch
        End Try

        ' An empty string means no supplier, no email, or a failed lookup. This is unlike the
        ' two-argument overload, which returns Nothing when the switch throws.
        Return String.Empty

    End Function
#Region "Automatic"

    ''' <summary>
    ''' Writes a log line only in automatic mode, into a LOGSAT folder under the application
    ''' directory, with one file per day.
    ''' </summary>
    Public Sub BitProcessAutomatic(text As String)
        If ProcessAuto Then

            Dim dPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOGSAT")
            ' The file is named from today's date, for example 2024-03-05.TXT, so entries roll
            ' over to a new file each day.
            Dim fName As String = String.Format("{0}\{1}.TXT", dPath, Date.Now.Date.ToString("yyyy-MM-dd"))

            If Not Directory.Exists(dPath) Then Directory.CreateDirectory(dPath)
            ' A new file gets its first entry with no leading line break, and later entries are
            ' prefixed with CRLF. Each entry is the current time's string form followed directly
            ' by the text.
            If Not File.Exists(fName) Then
                Using sw As StreamWriter = File.CreateText(fName)
                    sw.WriteLine(Now & text)
                End Using
            Else
                File.AppendAllText(fName, vbCrLf & Now & text)
            End If
        End If
    End Sub


#End Region

    ''' <summary>
    ''' Returns the UUID of the single selected data row. Group rows are ignored, and the method
    ''' throws when no data row or more than one is selected.
    ''' </summary>
    Private Function GetSelectedUUIDRow() As String
        Dim selected_rows As Integer() = FacturasGridView.GetSelectedRows
        Dim selected_UUIDs As New List(Of Integer)
        For Each row In selected_rows
            ' Group rows in a grouped grid have no UUID, so they are left out of the count.
            If FacturasGridView.IsGroupRow(row) Then Continue For
            selected_UUIDs.Add(row)
        Next
        If selected_rows Is Nothing OrElse selected_UUIDs.Count <= 0 Then Throw New Exception("No ha seleccionado algún comprobante.")
        If selected_UUIDs.Count > 1 Then Throw New Exception("Debe seleccionar solo un comprobante.")
        ' The cell value is read from the UUID column of the single remaining row handle and
        ' returned as the UUID string.
        Return FacturasGridView.GetRowCellValue(selected_UUIDs.First, "UUID".ToUpper)
    End Function


End Class
