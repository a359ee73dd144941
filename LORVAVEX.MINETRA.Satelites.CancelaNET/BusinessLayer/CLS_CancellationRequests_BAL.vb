' Pulls supplier cancellation requests from the SAT and keeps the cancellation records in the
' database in step with them. CLS_Downloader_BAL fetches requests, metadata, XMLs and voucher
' PDFs. CLS_CancellationRequests_DAL reads the records, and CLS_FacturasCancelacion_BAL saves
' them. GetFullCancellationRequests runs the sync first, then the optional XML import and
' autocomplete steps, which read the records the sync saved. The multicompany entry points loop
' over the projects in the XML config, switching the eBook connection and reloading the global
' gGeneralConfig before each project's work. Every step reports through Progress, which raises the
' callback, writes a daily log and sends assembly feedback.
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.SATProcess
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.SATWSProcess
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports SATDownloaderCore.Entities

Namespace BusinessLayer
''' <summary>
''' Instances keep no run state beyond the three properties. Each public method builds its own DAL,
''' BAL and downloader objects, but several methods read the global gGeneralConfig and gUsuario, and
''' the multicompany path overwrites gGeneralConfig.
''' </summary>
Public Class CLS_CancellationRequests_BAL

#Region "Propiedades"
    ''' <summary>
    ''' Optional; when Nothing, progress is not raised as an event but is still logged and sent as
    ''' feedback.
    ''' </summary>
    Public Property Callback As CLS_BackgroundCallBack
    ''' <summary>
    ''' Optional; feedback is skipped while this is Nothing.
    ''' </summary>
    Public Property AssemblyFeedBack As CLS_AssemblyManager.FeedBack
    ''' <summary>
    ''' Base folder for the CancelaNetTemp log folder, and handed to every downloader and
    ''' CLS_Cancelacion_BAL this class creates. It is read at each use, so it can be changed after
    ''' construction.
    ''' </summary>
    Public Property CurrentDirectory As String
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Defaults CurrentDirectory to the application base directory.
    ''' </summary>
    Public Sub New()
        CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
    End Sub
#End Region

#Region "Métodos privados"
    ''' <summary>
    ''' Shortcut for a progress message with no caption.
    ''' </summary>
    Private Sub Progress(ByVal description As String)
        Progress(Nothing, description)
    End Sub
    ''' <summary>
    ''' Raises a PROGRESS event carrying caption and description when a callback is set. It then
    ''' logs and forwards the description whether or not a callback exists.
    ''' </summary>
    Private Sub Progress(caption As String, description As String)

        If Callback IsNot Nothing Then
            Dim _BackgroundCallBackInfo As New CLS_BackgroundResponseInfo
            _BackgroundCallBackInfo.StepCustom = "PROGRESS"
            _BackgroundCallBackInfo.MssgGral = caption
            _BackgroundCallBackInfo.MssgDet = description
            Callback.FireEvent(_BackgroundCallBackInfo)
        End If

        ' Only the description reaches the log file and the feedback channel; the caption goes
        ' only to the callback.
        SendFeedBackToServerZero(description)

    End Sub
    ''' <summary>
    ''' Writes the message to the daily log first, then forwards it to the assembly feedback channel
    ''' if one is set.
    ''' </summary>
    Private Sub SendFeedBackToServerZero(ByVal description As String)
        log(description)
        If AssemblyFeedBack IsNot Nothing Then
            Dim feedbackInfo = New LORVAVEX.PROCNASA.BusinessLayer.CLS_AssemblyManager.FeedBackInfo With {
                    .Description = description
                }
            AssemblyFeedBack.SendFeedBack(feedbackInfo)
        End If
    End Sub
    ''' <summary>
    ''' Appends one line to a per-day file under CurrentDirectory\CancelaNetTemp, creating the
    ''' folder on first use. The bare Catch swallows every I/O error, so logging can never stop the
    ''' process.
    ''' </summary>
    Private Sub log(msg As String)
        Try
            Dim mainDirectory = Path.Combine(CurrentDirectory, "CancelaNetTemp")

            If Not IO.Directory.Exists(mainDirectory) Then
                IO.Directory.CreateDirectory(mainDirectory)
            End If

            ' The yyyyMMdd stamp in the name gives one file per calendar day; later runs on the
            ' same day append to it.
            Dim logFile = Path.Combine(mainDirectory, $"LOG{Now.ToString("yyyyMMdd")}.txt")
            ' Each line carries a 12-hour timestamp with an AM/PM designator, then " -", then the
            ' message.
            Dim text = $"{Now.ToString("yyyy-MM-dd hh:mm:ss tt -")} {msg}{Environment.NewLine}"
            System.IO.File.AppendAllText(logFile, text)
        Catch
        End Try
    End Sub
#End Region

#Region "Obtención de solicitudes de cancelación"
    ''' <summary>
    ''' Runs in two phases. First, each request downloaded from the SAT is upserted by UUID and
    ''' reset to SolicitudEnviadaAlProveedor. Second, all database requests are reloaded and their
    ''' status and data are refreshed from SAT metadata. The returned list holds only the records
    ''' touched in the first phase.
    ''' </summary>
    Public Function GetCancellationRequests() As List(Of CLS_FacturasCancelacion_Info)
        'Sólo descargar aquellas solicitudes que hasta el momento están pendientes de respuesta

        Dim fechaConsulta As Date = Now
        ' Filled only in the first phase, so records updated only from metadata are not returned.
        Dim listresult = New List(Of CLS_FacturasCancelacion_Info)
        ' fechaConsulta is captured once above, so every record and detail saved in this run
        ' shares the same query timestamp.
        Progress("Consultando solicitudes de cancelación en SAT...")
        ' The last-consult date is stored before the download starts, so it is updated even if the
        ' download then throws. Its Boolean result is ignored.
        SaveDateOfLastConsult()
        Dim downloader = New CLS_Downloader_BAL With {.CurrentDirectory = CurrentDirectory}
        Dim results = downloader.DownloadCancellationRequests
        Progress("Cargando solicitudes de la base de datos...")
        'Obtención de solicitudes de base de datos
        Dim db_dal = New CLS_CancellationRequests_DAL
        Dim db_bal = New CLS_FacturasCancelacion_BAL
        ' Loaded before the loop so downloaded requests that already exist are updated instead of
        ' inserted again.
        Dim db_requests = db_dal.GetSuppliersCancellationRequests

        'Iniciamos descargando y guardando todas las solicitudes que envió el SAT
        'Y cambiamos a estatus 6 (solicitud enviada al proveedor)
        If results IsNot Nothing AndAlso results.Count > 0 Then
            For Each request In results
                ' IndexOf scans the list each time to number the message; with duplicate entries
                ' it reports the first position.
                Progress($"Guardando solicitudes {results.IndexOf(request) + 1} de {results.Count}")
                ' This lookup compares UUIDs exactly as stored, unlike the metadata phase, which
                ' uppercases both sides.
                Dim dbInfo = db_requests.Find(Function(x) x.UUID = request.UUID)

                ' No stored record for this UUID, so a new one is built and inserted by Save.
                If dbInfo Is Nothing Then
                    dbInfo = New CLS_FacturasCancelacion_Info
                End If
                ' Both new and existing records get every field overwritten. An existing record
                ' loses any later status and is set back to SolicitudEnviadaAlProveedor /
                ' SinAceptacionDelReceptor.
                With dbInfo
                    .Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.SAT
                    .FechaSolicitud = fechaConsulta
                    .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudEnviadaAlProveedor
                    .EsCancelable = CLS_ComprobanteInfo.eEsCancelable.SinAceptacionDelReceptor
                    .UUID = request.UUID
                    .RFCEmisor = request.RFCEmisor
                    .EmisorRazonSocial = request.NombreEmisor
                    .RFCReceptor = request.RFCReceptor
                    .ReceptorRazonSocial = request.NombreReceptor
                    .FechaSolicitudcancelacion = request.FechaSolicitud
                    .FechaEmision = request.FechaCertificacion
                    .Total = Convert.ToDouble(request.Total)
                    .MotivoSAT = request.Motivo
                    .TipoComprobante = request.EfectoComprobante
                    .FolioSustitucion = request.FolioSustitucion
                    ' Each download adds one detail row recording the query time and user. The
                    ' folio fields get blank or zero placeholders and PSECFDI_ is -1.
                    Dim detail = New CLS_FacturasCancelacion_Info.DetailsInfo
                    detail.FechaConsulta_ = fechaConsulta
                    detail.Usuario_ = gUsuario.Login
                    detail.UUID_ = request.UUID
                    detail.FolioSerie_ = ""
                    detail.FolioNumber_ = 0
                    detail.PSECFDI_ = -1

                    ' A freshly created record has no detail list yet.
                    If .Details Is Nothing Then
                        .Details = New List(Of CLS_FacturasCancelacion_Info.DetailsInfo)
                    End If
                    .Details.Add(detail)
                    ' Saved one at a time, so an exception partway through leaves earlier requests
                    ' stored and escapes to the caller.
                    db_bal.Save(dbInfo)
                    listresult.Add(dbInfo)
                End With
            Next
        End If

        ' Reloading picks up the rows just inserted, so they are included in the metadata lookup
        ' with their stored ids.
        Progress("Cargando solicitudes actualizadas...")
        db_requests = db_dal.GetSuppliersCancellationRequests

        'Descargar metadatos de solicitudes para buscar pendientes de aceptacion

        Dim db_uuids = New List(Of String)

        If db_requests IsNot Nothing AndAlso db_requests.Count > 0 Then
            ' UUIDs are uppercased so Distinct merges case variants; for example, "ab-1" and
            ' "AB-1" become a single "AB-1".
            db_uuids.AddRange(
                db_requests.Select(
                    Function(x) x.UUID.ToUpper
                    )
            )
        End If

        db_uuids = db_uuids.Distinct.ToList

        Progress("Descargando metadatos de las solicitudes...")
        ' Both flags are False here, whereas DownloadAndImportXmls passes True as the first flag
        ' when it wants the XML files stored.
        Dim meta = downloader.DownloadMetadataByUuid(db_uuids, False, False)

        'Actualizar estatus y datos de las solicitudes encontradas en el SAT
        For Each dbInfo In db_requests

            ' Refreshes every stored request, including ones that were not in this run's download.
            Progress($"Actualizando estatus de solicitudes {db_requests.IndexOf(dbInfo) + 1} de {db_requests.Count}...")
            ' Uppercasing both sides makes the match case-insensitive.
            Dim satInfo = meta.Find(Function(x) x.UUID.ToUpper = dbInfo.UUID.ToUpper)

            ' Requests missing from the SAT metadata are left as they are and not saved.
            If satInfo IsNot Nothing Then
                With dbInfo
                    .Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.SAT
                    .FechaSolicitud = fechaConsulta
                    ' Both enums are derived from SAT status strings by the CLS_CancelacionCFDI
                    ' helpers, replacing the values set in the first phase.
                    .EstatusCancelacion = CLS_CancelacionCFDI.GetEnumEstatusCancelacion(satInfo.EstatusProcesoCancelacion)
                    .EsCancelable = CLS_CancelacionCFDI.GetEnumEsCancelable(satInfo.EstatusCancelacion)
                    ' Stored uppercased, so the Select below matches "CANCELADO" whatever casing
                    ' the SAT returned.
                    .Estatus = satInfo.EstadoComprobante.ToUpper
                    .UUID = satInfo.UUID
                    .RFCEmisor = satInfo.RFCEmisor
                    .EmisorRazonSocial = satInfo.NombreEmisor
                    .RFCReceptor = satInfo.RFCReceptor
                    .ReceptorRazonSocial = satInfo.NombreReceptor

                    Select Case .Estatus
                        Case "CANCELADO"
                            ' For a cancelled voucher, the SAT process date becomes the
                            ' cancellation date.
                            .FechaCancelacion = satInfo.FechaProcesoCancelacion
                        Case Else
                            'Si es un registro nuevo agregar la fecha de solicitud
                            If .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudEnviadaAlProveedor Then
                                ' Otherwise, the SAT process date counts as the request date, but
                                ' only while the derived status is still
                                ' SolicitudEnviadaAlProveedor.
                                .FechaSolicitudcancelacion = satInfo.FechaProcesoCancelacion
                            End If

                    End Select
                    .FechaEmision = satInfo.FechaCertificacion
                    .Total = Convert.ToDouble(satInfo.Total)
                    ' Keeps only the first letter, uppercased; for example, "ingreso" becomes "I".
                    .TipoComprobante = satInfo.EfectoComprobante.Substring(0, 1).ToUpper
                End With
                ' Saved only for requests found in the metadata.
                db_bal.Save(dbInfo)
            End If

        Next

        Return listresult
    End Function

    ''' <summary>
    ''' Imports into AuditaNet the vouchers referenced by cancellation requests but missing there.
    ''' The UUIDs already present as &lt;UUID&gt;.xml in the RFC's xmls folder are dropped, the rest
    ''' are downloaded, and then the whole folder is imported. Any failure is rethrown with a
    ''' Spanish prefix and the original exception kept as inner.
    ''' </summary>
    Public Sub DownloadAndImportXmls()
        Try
            Dim downloader = New CLS_Downloader_BAL With {.CurrentDirectory = CurrentDirectory}
            ' The RFC names the per-taxpayer subfolder that both the download and the import use.
            Dim rfc = downloader.GetRfc()
            'Buscar comprobantes faltantes
            Progress("Buscando comprobantes faltantes...")
            Dim dal = New CLS_CancellationRequests_DAL
            Dim uuidsNonExistingInAuditaNet = dal.GetUuidsNonExistingInAuditaNet

            ' Distinct here compares case-sensitively.
            uuidsNonExistingInAuditaNet = uuidsNonExistingInAuditaNet.Distinct.ToList

            'Validar si todavia existen pendientes despues de la primera busqueda
            If uuidsNonExistingInAuditaNet Is Nothing OrElse
                uuidsNonExistingInAuditaNet.Count <= 0 Then

                ' Nothing is missing, so the download and import are skipped entirely.
                Progress("Comprobantes faltantes: 0")
                Return
            Else
                Progress($"Comprobantes faltantes: {uuidsNonExistingInAuditaNet.Count}")
            End If

            'Validación para hacer la descarga de comprobantes faltantes
            Dim mainDirectory As String = Path.Combine(downloader.GetBaseDownloadPath(), rfc, "xmls")

            ' GetFiles throws when the folder does not exist; the outer Catch wraps that like any
            ' other failure.
            Dim xmls = Directory.GetFiles(mainDirectory, "*.xml")
            If xmls IsNot Nothing AndAlso
                xmls.Length > 0 Then
                For Each file In xmls
                    ' The file name without extension, uppercased and trimmed, is taken as the
                    ' UUID; "abc.xml" gives "ABC". It removes an entry only when the list holds
                    ' exactly that uppercase form.
                    Dim uuid = Path.GetFileNameWithoutExtension(file).ToUpper.Trim

                    If uuidsNonExistingInAuditaNet.Contains(uuid) Then
                        uuidsNonExistingInAuditaNet.Remove(uuid)
                    End If
                Next

            End If

            'Búsqueda de los XMLs: Descarga y almacenamiento en las carpetas de ciclo
            Progress("Descargando comprobantes faltantes...")
            ' Runs even when every missing UUID was already on disk, in which case the list passed
            ' is empty.
            downloader.DownloadMetadataByUuid(uuidsNonExistingInAuditaNet, True, False)

            'Solicitud de importación
            Dim _solicitudInfo = New CLS_SolicitudInfo With {
                            .Overwrite = False,
                            .KeepFiles = False,
                            .ImportClients = False,
                            .ImportSuppliers = False,
                            .ImportSuplierProduct = False,
                            .ImportProducts = False,
                            .ImportEmployes = False, 'Si en caso corre el main_system lo deberá colocar true
                            .ImportEmployesProduct = False,
                            .VerReporte = False
                }

            'Llamada al ensamblado para hacer la importación
            Progress("Importando comprobantes faltantes...")
            ' StartImport returns error text; any non-blank result is turned into an exception. It
            ' imports every XML in the folder, including files that were already there before this
            ' run.
            Dim res = (New CLS_ImportarCFDISATv2("")).StartImport(_solicitudInfo, mainDirectory)
            If Not String.IsNullOrWhiteSpace(res) Then
                Throw New Exception(res)
            End If
        Catch ex As Exception
            Throw New Exception($"Sucedió un error al momento de importar los comprobantes: {ex.Message}", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Fills serie, folio, totals and party data on pending cancellation records from the source
    ''' named by DataSource. Element 0 of the result is the number of candidate records; element 1
    ''' is how many were found and saved. For example, 5 candidates with 3 found gives {5, 3}.
    ''' </summary>
    Public Function AutoCompleteCancellationsRequests(DataSource As String) As Integer()
        ' New Integer(1) {} makes two elements, indices 0 and 1, both starting at 0.
        Dim result = New Integer(1) {}

        Try
            ' A blank source returns {0, 0} without touching the database.
            If String.IsNullOrWhiteSpace(DataSource) Then Return result
            Dim db_bal = New CLS_FacturasCancelacion_BAL
            Dim db_cancellations = db_bal.GetCancelacionesPorResponderSinSerieYFolioConEstatusEnProceso
            If db_cancellations IsNot Nothing AndAlso db_cancellations.Count > 0 Then
                ' Counts every candidate, including those a later branch skips or does not find.
                result(0) = db_cancellations.Count
                Dim bal = New CLS_ReceivedComprobanteBAL
                ' The connection comes from gGeneralConfig.IdGuardataProject, so gGeneralConfig
                ' must already be loaded for the current project.
                Dim connectionString = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(gGeneralConfig.IdGuardataProject)
                Dim gMaestraBAL = New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL With {.ConnectionString = connectionString}
                Dim application As New CLS_Book
                Dim changeConnectionVariable As Boolean
                Dim eFact_ReceivedCFD As Boolean
                Dim gmaestra As Boolean
                Dim gmaestraSAT As Boolean

                ' eFact_ReceivedCFD is checked before ConnectionString is assigned, so it uses
                ' CLS_Book's starting connection. The gMaestra and gMaestraSAT checks that follow
                ' use the project connection.
                changeConnectionVariable = application.ChkifBookExists("eFact_ReceivedCFD")
                application.ConnectionString = connectionString
                gmaestra = application.ChkifBookExists("gMaestra")
                gmaestraSAT = application.ChkifBookExists($"gMaestraSAT")

                For Each cancellationInfo In db_cancellations
                    Progress($"Buscando {db_cancellations.IndexOf(cancellationInfo) + 1} de {db_cancellations.Count}")

                    ' AUDITANET and SAT both read gMaestraSAT, GUARDATA reads gMaestra, and
                    ' VALIDANET reads received vouchers. Any other value leaves every record
                    ' untouched, so element 1 stays 0.
                    Select Case DataSource.ToUpper
                        Case "AUDITANET", "SAT"
                            ' Each branch runs only if its book exists, checked once before the
                            ' loop.
                            If gmaestraSAT Then
                                Dim bal_gsat = New CLS_gMaestraSAT_BAL
                                Dim fields = New CLS_gMaestraSATFieldNames()
                                Dim info = bal_gsat.GetEntityObjectsByUUID(cancellationInfo.UUID, fields)
                                If info IsNot Nothing Then
                                    cancellationInfo.TipoComprobante = info.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    cancellationInfo.FechaEmision = info.FechaFacturacion
                                    cancellationInfo.RFCEmisor = info.RFCEmisor
                                    cancellationInfo.RFCReceptor = info.RFCReceptor
                                    cancellationInfo.FolioNumber = info.Folio
                                    cancellationInfo.FolioSerie = info.Serie
                                    cancellationInfo.Total = info.Total
                                    ' This branch and the GUARDATA branch zero the voucher and
                                    ' operation ids; only the VALIDANET branch fills them from its
                                    ' source.
                                    cancellationInfo.ComprobanteId = 0
                                    cancellationInfo.ComprobanteBookId = 0
                                    cancellationInfo.OperacionId = 0
                                    cancellationInfo.OperacionBookId = 0
                                    cancellationInfo.EmisorRazonSocial = info.RazonSocialEmisor
                                    cancellationInfo.ReceptorRazonSocial = info.RazonSocialReceptor
                                    db_bal.Save(cancellationInfo)
                                    ' Counted only after a successful save.
                                    result(1) += 1
                                End If
                            End If

                        Case "GUARDATA"
                            If gmaestra Then
                                ' gMaestraBAL was built with the project connection string, and
                                ' the same string is passed again per lookup.
                                Dim guardataInfo = gMaestraBAL.GetEntityObjectsByUUID(cancellationInfo.UUID, connectionString)
                                If guardataInfo IsNot Nothing Then
                                    cancellationInfo.TipoComprobante = guardataInfo.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    cancellationInfo.FechaEmision = guardataInfo.FechaFacturacion
                                    cancellationInfo.RFCEmisor = guardataInfo.RFCEmisor
                                    cancellationInfo.RFCReceptor = guardataInfo.RFCReceptor
                                    cancellationInfo.FolioNumber = guardataInfo.Folio
                                    cancellationInfo.FolioSerie = guardataInfo.Serie
                                    cancellationInfo.Total = guardataInfo.Total
                                    cancellationInfo.ComprobanteId = 0
                                    cancellationInfo.ComprobanteBookId = 0
                                    cancellationInfo.OperacionId = 0
                                    cancellationInfo.OperacionBookId = 0
                                    cancellationInfo.EmisorRazonSocial = guardataInfo.RazonSocialEmisor
                                    cancellationInfo.ReceptorRazonSocial = guardataInfo.RazonSocialReceptor
                                    db_bal.Save(cancellationInfo)
                                    result(1) += 1
                                End If
                            End If

                        Case "VALIDANET"
                            If changeConnectionVariable Then
                                Dim validanetComprobante = bal.GetComprobante(cancellationInfo.UUID)
                                If validanetComprobante IsNot Nothing Then
                                    With validanetComprobante
                                        ' The operation type is mapped to a TypeCFD, and its first
                                        ' letter is kept as is; the other branches uppercase it.
                                        cancellationInfo.TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(.OperationType), TypeCFD).ToString.Substring(0, 1)
                                        cancellationInfo.FechaEmision = .InvoiceDate
                                        cancellationInfo.RFCEmisor = .EmisorRFC
                                        cancellationInfo.RFCReceptor = .ReceptorRfc
                                        cancellationInfo.FolioNumber = .FolioNumber
                                        cancellationInfo.FolioSerie = .FolioSeries
                                        cancellationInfo.Total = Convert.ToDouble(.Total)
                                        cancellationInfo.ComprobanteId = .Id
                                        cancellationInfo.ComprobanteBookId = .ComprobanteBookId
                                        cancellationInfo.OperacionId = .OperationId
                                        cancellationInfo.OperacionBookId = .OperationBookId
                                        cancellationInfo.EmisorRazonSocial = .EmisorName
                                        cancellationInfo.ReceptorRazonSocial = .ReceptorName
                                    End With
                                    ' Unlike the other branches, this one also stores the source's
                                    ' voucher and operation ids.
                                    db_bal.Save(cancellationInfo)
                                    result(1) += 1
                                End If
                            End If
                        Case Else

                    End Select
                Next
            End If

            Return result
        Catch ex As Exception
            ' Rethrown with the method name as prefix; the original exception is not attached as
            ' inner.
            Throw New Exception($"AutoCompleteCancellationsRequests: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Upserts the CancelaNet / SuppliersCancellationRequests / LastConsult project variable with
    ''' the current time. It returns False instead of throwing on any error.
    ''' </summary>
    Public Function SaveDateOfLastConsult() As Boolean
        Try
            Dim bal = New CLS_ProjectVariableBAL
            ' A missing variable is created with the same three keys used for the lookup.
            Dim info = bal.GetProjectVariable("CancelaNet", "SuppliersCancellationRequests", "LastConsult")

            If info Is Nothing Then
                info = New CLS_ProjectVariableInfo
                info.ProgramName = "CancelaNet"
                info.SectionName = "SuppliersCancellationRequests"
                info.VariableName = "LastConsult"
            End If

            info.FechaValue = Now
            bal.Save(info)
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the time stored by SaveDateOfLastConsult. When the variable is missing or the read
    ''' fails, Nothing yields Date.MinValue, so callers must treat that value as "never consulted".
    ''' </summary>
    Public Function GetLastConsultDate() As Date
        Try
            Dim proj_var = (New CLS_ProjectVariableBAL).GetProjectVariable("CancelaNet", "SuppliersCancellationRequests", "LastConsult")

            If proj_var Is Nothing Then
                Return Nothing
            End If

            Return proj_var.FechaValue
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same run without the automatic rejection step.
    ''' </summary>
    Public Function GetCancellationRequestsMulticompany() As Boolean
        Return GetCancellationRequestsMulticompany(False)
    End Function

    ''' <summary>
    ''' Returns True when any error occurred, not on success. Each project's failure is reported and
    ''' the loop moves on, so one bad project does not stop the rest.
    ''' </summary>
    Public Function GetCancellationRequestsMulticompany(RejectRequets As Boolean) As Boolean
        Dim error_generated = False

        Try
            Progress("", "Iniciando consulta...")
            Dim bal = New CLS_Cancelacion_BAL With {.CurrentDirectory = CurrentDirectory}
            Dim cancellationConfig = bal.LoadXMLConfig()
            Dim data_source As String = ""

            If cancellationConfig IsNot Nothing AndAlso
                cancellationConfig.GeneralConfig IsNot Nothing AndAlso
                Not String.IsNullOrWhiteSpace(cancellationConfig.GeneralConfig.DataSource) Then
                ' Trimmed and uppercased once, so GetFullCancellationRequests and the autocomplete
                ' branches get values such as "SAT" or "GUARDATA".
                data_source = cancellationConfig.GeneralConfig.DataSource.Trim().ToUpper
            End If

            ' If the config failed to load, this line throws and the outer Catch returns True.
            For Each c In cancellationConfig.ProjectsConfig()
                Try
                    ' Caption such as "2 de 5: <RFC>", shown with every message for this project.
                    Dim caption = $"{cancellationConfig.ProjectsConfig.IndexOf(c) + 1} de {cancellationConfig.ProjectsConfig.Count}: {c.RFC.ToUpper}"
                    Progress(caption, $"Cambiando conexión ({c.RFC})...")
                    'Cambiando conexión de eBook
                    bal.ChangeConfig99Connection(c.ProjectId)
                    'Obtenemos configuraciones generales
                    Progress(caption, "Cargando configuración general...")
                    ' Replaces the global configuration for the newly connected project;
                    ' AutoCompleteCancellationsRequests reads its Guardata project id.
                    gGeneralConfig = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion
                    'Obtenemos solicitudes de cancelacion
                    If gGeneralConfig Is Nothing Then
                        Progress(caption, $"No se encontró la configuración general...")
                        ' Without a general configuration, this project is skipped and no error is
                        ' flagged.
                        Continue For
                    End If
                    Dim requests_info = GetFullCancellationRequests(data_source)
                    Dim requests_uuids = requests_info.Select(Function(x) x.UUID).ToList()
                    ' Counts only the requests saved from this run's SAT download.
                    Progress(caption, $"Solicitudes de cancelación procesadas: {requests_info.Count}")

                    ' Rejection runs inside the project loop after the sync, so it sees the
                    ' freshly updated records. Its rethrown errors land in the per-project Catch.
                    If RejectRequets Then
                        Progress("Iniciando proceso de rechazos automáticos...")
                        'Rechazo de solicitudes
                        RejectRequests(cancellationConfig)
                    End If
                Catch ex As Exception
                    ' Flags the run as failed and reports the project id, RFC and message, then
                    ' continues with the next project.
                    error_generated = True
                    Dim descr = $"Ocurrió un conflicto al consultar las solicitudes de cancelación.{Environment.NewLine}Id de proyecto: {c.ProjectId}{Environment.NewLine}RFC: {c.RFC}{Environment.NewLine}Mensaje: {ex.Message}"
                    Progress(descr)
                End Try
            Next
        Catch
            ' Reached only for failures outside the per-project block, such as loading the XML
            ' config.
            error_generated = True
        End Try

        Return error_generated
    End Function

    ''' <summary>
    ''' Syncs requests, then optionally completes them. For "SAT", missing XMLs are imported before
    ''' autocomplete, whose SAT branch reads gMaestraSAT. A blank data_source skips both steps and
    ''' returns just the sync result.
    ''' </summary>
    Public Function GetFullCancellationRequests(data_source As String) As List(Of CLS_FacturasCancelacion_Info)
        Dim result = GetCancellationRequests()
        'Autocompletado
        If Not String.IsNullOrWhiteSpace(data_source) Then
            If data_source = "SAT" Then
                DownloadAndImportXmls()
            End If

            Progress("", "Autocompletando información faltante...")
            Dim autocompleted_result = AutoCompleteCancellationsRequests(data_source)
            ' Reports the two counts from autocomplete, for example "Completados 3 de 5.".
            Progress("", $"Completados {autocompleted_result(1)} de {autocompleted_result(0)}.")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Per project, switches the eBook connection and downloads the missing request and
    ''' cancellation vouchers. It returns True if any project failed. It does not reload
    ''' gGeneralConfig.
    ''' </summary>
    Public Function GetCancellationVouchersMulticompany() As Boolean
        Dim error_generated = False

        Try
            Progress("", "Iniciando consulta...")
            Dim bal = New CLS_Cancelacion_BAL With {.CurrentDirectory = CurrentDirectory}
            Dim cancellationConfig = bal.LoadXMLConfig()
            Dim data_source As String = ""

            If cancellationConfig IsNot Nothing AndAlso
                cancellationConfig.GeneralConfig IsNot Nothing AndAlso
                Not String.IsNullOrWhiteSpace(cancellationConfig.GeneralConfig.DataSource) Then
                data_source = cancellationConfig.GeneralConfig.DataSource.Trim().ToUpper
            End If

            For Each c In cancellationConfig.ProjectsConfig()
                Try
                    Dim caption = $"{cancellationConfig.ProjectsConfig.IndexOf(c) + 1} de {cancellationConfig.ProjectsConfig.Count}: {c.RFC.ToUpper}"
                    Progress(caption, $"Cambiando conexión ({c.RFC})...")
                    'Cambiando conexión de eBook
                    bal.ChangeConfig99Connection(c.ProjectId)
                    'Descarga los acuses que se recuperen
                    Dim result = DownloadCancellationVouchers()

                    'Mensaje de acuses descargados
                    Dim request_vchrs = result.FindAll(Function(x) x.ToLower.Contains("cancel-request"))
                    ' Counts uploaded file names by suffix, lowercased, to tell request vouchers
                    ' from final cancellation vouchers.
                    Dim cancel_vchrs = result.FindAll(Function(x) x.ToLower.Contains("cancel-voucher"))
                    Progress(caption, $"Acuses de solicitud descargados: {request_vchrs.Count}, Acuses de cancelación descargados: {cancel_vchrs.Count}")
                Catch ex As Exception
                    error_generated = True
                    Dim descr = $"Ocurrió un conflicto al consultar las solicitudes de cancelación.{Environment.NewLine}Id de proyecto: {c.ProjectId}{Environment.NewLine}RFC: {c.RFC}{Environment.NewLine}Mensaje: {ex.Message}"
                    Progress(descr)
                End Try
            Next
        Catch
            error_generated = True
        End Try

        Return error_generated
    End Function

    ''' <summary>
    ''' For the given UUIDs, downloads the vouchers and stores their paths and the SAT status on
    ''' each record. It then uploads the PDFs as attachments in the eFactCancelacion book and
    ''' deletes the local copies. It returns the names of the uploaded files, or an empty list for a
    ''' Nothing or empty input.
    ''' </summary>
    Public Function DownloadCancellationVouchers(uuids As List(Of String)) As List(Of String)
        Dim uploaded_files = New List(Of String)
        If uuids Is Nothing OrElse uuids.Count <= 0 Then
            Progress("No hay acuses por descargar.")
            Return uploaded_files
        End If

        ' Duplicates are removed so each UUID is downloaded and processed once.
        uuids = uuids.Distinct.ToList
        Progress("Buscando acuses en el SAT...")
        'Descargar acuses de acuerdo a la lista de uuids
        Dim downloader = New CLS_Downloader_BAL With {.CurrentDirectory = CurrentDirectory}
        ' The returned metadata supplies the voucher status; the PDFs themselves are written to
        ' the folder given by GetVouchersDownloadPath.
        Dim sat_metadata = downloader.DownloadCancellationVouchers(uuids)
        Dim vouchersPath = downloader.GetVouchersDownloadPath()
        Dim vouchersDi = New DirectoryInfo(vouchersPath)
        ' The folder is listed once, after the download, so PDFs left over from earlier runs are
        ' matched as well.
        Dim cancel_vouchers_fi = vouchersDi.GetFiles("*-cancel-voucher.pdf")
        Dim cancel_request_vouchers_fi = vouchersDi.GetFiles("*-cancel-request.pdf")

        Dim book_bal = New CLS_FileFieldAttachmentBAL
        Dim book_id = (New CLS_Book).GetId("eFactCancelacion")
        Dim db_dal = New CLS_CancellationRequests_DAL
        Dim db_bal = New CLS_FacturasCancelacion_BAL
        For Each uuid In uuids
            Dim _uuid = uuid.ToUpper.Trim()

            Try
                ' If no record exists for this UUID, the next line throws, and the Catch reports
                ' it and moves on.
                Dim info = db_bal.GetCancelacionInfo(_uuid)
                ' A file matches when its uppercased name contains the UUID; Array.Find takes the
                ' first match in listing order.
                Dim f_request_vch = Array.Find(cancel_request_vouchers_fi, Function(x) x.Name.ToUpper.Trim.Contains(info.UUID.ToUpper.Trim))
                Dim f_cancel_vch = Array.Find(cancel_vouchers_fi, Function(x) x.Name.ToUpper.Trim.Contains(info.UUID.ToUpper.Trim))
                Dim haveRequestVch = f_request_vch IsNot Nothing
                Dim haveCancelVch = f_cancel_vch IsNot Nothing
                Progress($"Guardando acuses {uuids.IndexOf(uuid) + 1} de {uuids.Count}")
                ' Matched on uppercased, trimmed UUID, same as the loop variable.
                Dim met_info = sat_metadata.Find(Function(x) x.UUID.ToUpper.Trim = _uuid)

                With info
                    If haveRequestVch Then
                        .AcuseCancelacionSolicitud = f_request_vch.FullName
                    End If

                    If haveCancelVch Then
                        .AcuseCancelacionFinal = f_cancel_vch.FullName
                    End If

                    If met_info IsNot Nothing Then
                        .Estatus = met_info.EstadoComprobante.ToUpper
                    End If
                End With
                ' Saved before uploading, so the file paths are stored even if the upload then
                ' fails.
                db_bal.Save(info)

                'Subir archivo a BD
                Dim cve_enc = db_dal.GetCveEnc(info.Id)
                ' Uploads happen only when the record has a positive key. Otherwise the PDFs stay
                ' on disk and are not added to the returned list.
                If cve_enc > 0 Then
                    If haveRequestVch Then
                        ' Stored against the record's key in the AcuseCancelacionSolicitud field,
                        ' tagged with the current user's initials.
                        book_bal.UploadFile(book_id, "E", cve_enc, "AcuseCancelacionSolicitud", gUsuario.Iniciales, f_request_vch.FullName)
                        uploaded_files.Add(f_request_vch.Name)
                        ' Deleted only after the upload returns without throwing; a failed delete
                        ' is ignored.
                        DeleteFile(f_request_vch)
                    End If

                    If haveCancelVch Then
                        book_bal.UploadFile(book_id, "E", cve_enc, "AcuseCancelacionFinal", gUsuario.Iniciales, f_cancel_vch.FullName)
                        uploaded_files.Add(f_cancel_vch.Name)
                        DeleteFile(f_cancel_vch)
                    End If
                End If

            Catch
                ' Any failure for one UUID is reported and the loop continues; files already
                ' uploaded stay in the result.
                Progress($"Error al guardar los acuses del uuid: {_uuid}")
            End Try
        Next
        Return uploaded_files
    End Function

    ''' <summary>
    ''' Same flow as the list overload, but the records come from
    ''' GetSuppliersCancellationRequestsWithoutVouchers and are used directly, with no per-UUID
    ''' lookup. Progress also names which vouchers were found for each UUID.
    ''' </summary>
    Public Function DownloadCancellationVouchers() As List(Of String)
        Dim uploaded_files = New List(Of String)
        Progress("Cargando solicitudes de la base de datos...")
        Dim db_dal = New CLS_CancellationRequests_DAL
        Dim db_bal = New CLS_FacturasCancelacion_BAL
        Dim db_requests = db_dal.GetSuppliersCancellationRequestsWithoutVouchers
        Dim db_uuids = New List(Of String)

        If db_requests IsNot Nothing AndAlso db_requests.Count > 0 Then
            db_uuids.AddRange(db_requests.Select(Function(x) x.UUID.ToUpper))
        End If

        db_uuids = db_uuids.Distinct.ToList

        ' Also covers a Nothing result from the DAL, which leaves db_uuids empty, so the loop
        ' below never sees a null list.
        If db_uuids.Count <= 0 Then
            Progress("No hay acuses por descargar.")
            Return uploaded_files
        End If

        Progress("Buscando acuses de solicitud y cancelación en SAT...")
        'Descargar acuses de acuerdo a la lista de uuids
        Dim downloader = New CLS_Downloader_BAL With {.CurrentDirectory = CurrentDirectory}
        Dim sat_metadata = downloader.DownloadCancellationVouchers(db_uuids)
        Dim vouchersPath = downloader.GetVouchersDownloadPath()
        Dim vouchersDi = New DirectoryInfo(vouchersPath)
        Dim cancel_vouchers_fi = vouchersDi.GetFiles("*-cancel-voucher.pdf")
        Dim cancel_request_vouchers_fi = vouchersDi.GetFiles("*-cancel-request.pdf")

        Dim book_bal = New CLS_FileFieldAttachmentBAL
        Dim book_id = (New CLS_Book).GetId("eFactCancelacion")

        For Each request_info In db_requests
            Dim uuid = request_info.UUID.ToUpper.Trim()

            Try
                ' Matched by the uppercased UUID appearing anywhere in the file name.
                Dim f_request_vch = Array.Find(cancel_request_vouchers_fi, Function(x) x.Name.ToUpper.Trim.Contains(request_info.UUID.ToUpper.Trim))
                Dim f_cancel_vch = Array.Find(cancel_vouchers_fi, Function(x) x.Name.ToUpper.Trim.Contains(request_info.UUID.ToUpper.Trim))
                Dim haveRequestVch = f_request_vch IsNot Nothing
                Dim haveCancelVch = f_cancel_vch IsNot Nothing

                ' Builds a label such as "Acuse de solicitud, Acuse de cancelación" when both
                ' exist, or "Sin acuses" when neither does.
                Dim extra_descrip = ""
                If haveRequestVch Then
                    extra_descrip = "Acuse de solicitud"
                End If

                If haveCancelVch Then
                    If Not String.IsNullOrWhiteSpace(extra_descrip) Then
                        extra_descrip += ", "
                    End If
                    extra_descrip += "Acuse de cancelación"
                End If

                If String.IsNullOrWhiteSpace(extra_descrip) Then
                    extra_descrip = "Sin acuses"
                End If
                Progress($"Guardando acuses {db_requests.IndexOf(request_info) + 1} de {db_requests.Count}... {uuid} ({extra_descrip})")
                ' Records the SAT status comes from the downloaded metadata, matched on
                ' uppercased, trimmed UUID.
                Dim met_info = sat_metadata.Find(Function(x) x.UUID.ToUpper.Trim = uuid)

                With request_info
                    If haveRequestVch Then
                        .AcuseCancelacionSolicitud = f_request_vch.FullName
                    End If

                    If haveCancelVch Then
                        .AcuseCancelacionFinal = f_cancel_vch.FullName
                    End If

                    If met_info IsNot Nothing Then
                        .Estatus = met_info.EstadoComprobante.ToUpper
                    End If
                End With
                ' Saved before the upload, as in the list overload.
                db_bal.Save(request_info)

                'Subir archivo a BD
                Dim cve_enc = db_dal.GetCveEnc(request_info.Id)
                ' Only records with a positive key get their PDFs uploaded and deleted.
                If cve_enc > 0 Then
                    If haveRequestVch Then
                        book_bal.UploadFile(book_id, "E", cve_enc, "AcuseCancelacionSolicitud", gUsuario.Iniciales, f_request_vch.FullName)
                        uploaded_files.Add(f_request_vch.Name)
                        DeleteFile(f_request_vch)
                    End If

                    If haveCancelVch Then
                        book_bal.UploadFile(book_id, "E", cve_enc, "AcuseCancelacionFinal", gUsuario.Iniciales, f_cancel_vch.FullName)
                        uploaded_files.Add(f_cancel_vch.Name)
                        DeleteFile(f_cancel_vch)
                    End If
                End If
            Catch
                ' A failure for one record is reported and processing moves on to the next.
                Progress($"Error al guardar los acuses del uuid: {uuid}")
            End Try
        Next
        Return uploaded_files
    End Function

    ''' <summary>
    ''' Returns False instead of throwing when the file cannot be deleted.
    ''' </summary>
    Public Function DeleteFile(file_info As FileInfo) As Boolean
        Try
            file_info.Delete()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Passes the given number straight to the DAL, which the other callers use with a cancellation
    ''' record's Id.
    ''' </summary>
    Public Function GetCveEnc(num_doc As Integer) As Integer
        Dim db_dal = New CLS_CancellationRequests_DAL
        Return db_dal.GetCveEnc(num_doc)
    End Function

#End Region

#Region "Rechazo de solicitudes"
    ''' <summary>
    ''' Loads the cancellation config from its XML, then runs the rejection with it.
    ''' </summary>
    Public Sub RejectRequests()
        Progress("Cargando configuración general...")
        Dim bal = New CLS_Cancelacion_BAL With {.CurrentDirectory = CurrentDirectory}
        Dim cancelacionConfigInfo = bal.LoadXMLConfig()
        RejectRequests(cancelacionConfigInfo)
    End Sub


    ''' <summary>
    ''' Rejects a pending request when its emission date is before the cutoff, at least
    ''' RejectAfterHours have passed since it was requested, and its status is
    ''' SolicitudEnviadaAlProveedor. Errors on one request are logged and skipped. Any other error
    ''' is logged and rethrown, and the rejected count is reported either way.
    ''' </summary>
    Public Sub RejectRequests(CancelacionConfigInfo As CLS_CancelacionConfig_Info)
        Dim cont = 0

        Try
            'Inicio del proceso
            Dim msg As String = $"Rechazar si la solicitud tiene más de {CancelacionConfigInfo.GeneralConfig.RejectAfterHours} horas"
            If CancelacionConfigInfo.GeneralConfig.RejectPrevious > 0 Then
                msg += $" y la fecha de facturación es mayor a {CancelacionConfigInfo.GeneralConfig.RejectPrevious} {CancelacionConfigInfo.GeneralConfig.TypeRejectPrevious.ToLower}"
            End If
            Progress(msg)
            Progress("Cargando solicitudes de la base de datos...")
            Dim dal = New CLS_CancellationRequests_DAL
            Dim pendingCancelRequests = dal.GetSuppliersCancellationRequests
            If pendingCancelRequests IsNot Nothing Then
                Progress($"Solicitudes de cancelación pendientes: {pendingCancelRequests.Count}")
            Else
                Progress($"Solicitudes de cancelación pendientes: 0")
            End If

            If pendingCancelRequests IsNot Nothing AndAlso pendingCancelRequests.Count > 0 Then

                For Each request In pendingCancelRequests
                    Try
                        ' Hours since the cancellation was requested; for example, a request made
                        ' 50 hours ago passes a RejectAfterHours of 48.
                        Dim _totalHours = (Now - request.FechaSolicitudcancelacion).TotalHours
                        Progress($"Verificando solicitud: UUID = {request.UUID}, Fecha de Emisión = {request.FechaEmision.ToString("yyyy-MM-dd hh:mm:ss tt")}, Fecha de solicitud: {request.FechaSolicitudcancelacion.ToString("yyyy-MM-dd hh:mm:ss tt")}, Tiempo Solicitud Transcurrido: {Math.Round(_totalHours, 1)} horas")


                        ' Records with no emission date, which equals Date.MinValue, are skipped.
                        If request.FechaEmision <> Nothing Then
                            Dim comparable_date = Now()

                            ' Only the exact text "Años" selects years; every other value counts
                            ' months. With RejectPrevious 0 the cutoff is now, so any earlier
                            ' emission date passes.
                            If CancelacionConfigInfo.GeneralConfig.TypeRejectPrevious = "Años" Then
                                comparable_date = comparable_date.AddYears(-CancelacionConfigInfo.GeneralConfig.RejectPrevious)
                            Else
                                comparable_date = comparable_date.AddMonths(-CancelacionConfigInfo.GeneralConfig.RejectPrevious)
                            End If

                            ' For example, with RejectPrevious 2 in months, a voucher issued three
                            ' months ago is before the cutoff and qualifies.
                            If request.FechaEmision < comparable_date Then
                                If _totalHours >= CancelacionConfigInfo.GeneralConfig.RejectAfterHours Then
                                    Dim _cancelacionCFDIExcepcionesBAL = New CLS_ComprobanteBAL()

                                    Dim db_bal = New CLS_FacturasCancelacion_BAL
                                    ' Requests in any other status pass silently without being
                                    ' counted.
                                    If request.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudEnviadaAlProveedor Then
                                        Progress($"Rechazando factura {request.UUID}...")
                                        'RECHAZAR Y ACTUALIZAR A ESTATUS , CAMPO ESTOY A SIN RESPUESTA DEL RECEPTOR / ESTATUS DE CANCELACIÓN A NO CANCELABLE
                                        Dim cancelacion = New CLS_CancelacionCFDI()
                                        'Set automatic message
                                        request.MotivoCancelacion = $"Cancelación RECHAZADA Automáticamente{If(CancelacionConfigInfo.GeneralConfig.RejectPrevious > 0, " por meses anteriores", "")}."
                                        ' The reason is set on the request before this call, so
                                        ' the notification below sends the same text.
                                        cancelacion.RechazarCancelacion(request.Id, request.MotivoCancelacion)
                                        ' Counted right after the rejection call, so a failed
                                        ' email does not lower the count.
                                        cont += 1

                                        'Send notification to provider
                                        Try
                                            Progress("Enviando notificación al administrador...")

                                            If CancelacionConfigInfo IsNot Nothing AndAlso
                                        Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                                ' The admin address is appended to the in-memory
                                                ' request's EmailEmisor with a semicolon separator,
                                                ' so the notification reaches both.
                                                request.EmailEmisor &= $";{CancelacionConfigInfo.GeneralConfig.AdminEmail}"
                                            End If

                                            Dim bal = New CLS_Cancelacion_BAL
                                            ' Mail errors are caught separately, so a failed
                                            ' notification does not turn into a per-request error.
                                            bal.NotificarRespuestaAProveedorPlantilla(request, True, request.MotivoCancelacion)
                                        Catch ex As Exception
                                            Progress($"Ocurrió un error al enviar el correo: {ex.Message}")
                                        End Try
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        ' Reports this request's failure and continues with the next one.
                        Progress($"Error al procesar {request.UUID}: {ex.Message} ")
                    End Try
                Next
            End If
        Catch ex As Exception
            Progress($"Error en rechazo de solicitudes: {ex.Message}")
            ' After logging, the error is passed on to the caller; the multicompany loop catches
            ' it per project.
            Throw ex
        Finally
            ' Runs on success and on failure, so the count is always reported.
            Progress($"Solicitudes rechazadas: {cont}")
        End Try
    End Sub

#End Region

End Class
End Namespace
