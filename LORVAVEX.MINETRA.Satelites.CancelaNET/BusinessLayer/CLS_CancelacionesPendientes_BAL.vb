' Finds pending invoice cancellation requests across one or more configured projects, refreshes
' them and reports them. StartProcess loads the XML configuration and switches the global database
' settings to each project in turn. For received requests it first fills in missing voucher data
' from the configured data source. It then loads the pending rows and indexes their UUIDs by RFC
' in LoadedUUIDsDictionary; ConsultarPendientes uses that index to query each project for
' responses, merges new UUIDs back into it and reloads the table, and CreateExcel writes the newly
' consulted rows to a file. The index, the grid table, EnviarUUID, ContAuto and ProjectandUUIDs
' are instance state shared by these steps, so LoadXMLConfig must run before anything that reads
' CancelacionConfigInfo.
Imports System.IO
Imports System.Reflection
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports System.Text

Namespace BusinessLayer
    ''' <summary>
    ''' One instance holds the state of one run. TipoPendiente decides whether rows are keyed by
    ''' issuer or receiver RFC, and whether the auto-completion steps run at all.
    ''' </summary>
    Public Class CLS_CancelacionesPendientes_BAL

#Region "Variables"

        ''' <summary>
        ''' Maps an RFC to the UUIDs of the pending rows loaded for it. For example, two rows with
        ''' receiver RFC "AAA" and UUIDs u1 and u2 give {"AAA": [u1, u2]}. While this map is
        ''' non-empty and ExistNewDataCanc is False, LoadPendientes loads only these UUIDs per
        ''' project instead of every pending row.
        ''' </summary>
        Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
        ''' <summary>
        ''' Captured once when the instance is built. ChangeConfig99Connection later overwrites the
        ''' global ProjectCode, but this field keeps the starting value, so the configuration file
        ''' name never changes during a run.
        ''' </summary>
        Private ProjectId As String = [GLOBAL].CONFIG.ProjectCode
        ''' <summary>
        ''' Set only by LoadXMLConfig. Almost every other method reads its ProjectsConfig list or
        ''' GeneralConfig.DataSource, and fails while it is still Nothing.
        ''' </summary>
        Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
        ''' <summary>
        ''' Holds the Header table from the latest LoadPendientes call. Several steps replace it,
        ''' and the last assignment before StartProcess reads it is what gets reported and exported.
        ''' </summary>
        Private FacturasGridControl As New DataTable
        Private FullPath As String = ""
        ''' <summary>
        ''' Created in StartProcess before ConsultarPendientes runs, because ConsultarPendientes
        ''' adds its per-project totals to it.
        ''' </summary>
        Private Resultado As Resultados
        ''' <summary>
        ''' Assigned the same list object as Resultado.TotalNuevosPendientes, so by the time
        ''' CreateExcel runs it holds the new UUIDs of every project.
        ''' </summary>
        Private LastConsultedUUIDs As List(Of String)
        ''' <summary>
        ''' UUIDs of rows that still miss data, collected by GetUUIDLoanded. ConsultarPendientes
        ''' sets it to Nothing after a download, and GetUUIDLoanded recreates it the next time it
        ''' finds an incomplete row.
        ''' </summary>
        Private listOfRecordsWithEmptyFields As New List(Of String)
        ''' <summary>
        ''' Copied from CLS_Execute.ExistNewData after a download. While it is True, LoadPendientes
        ''' ignores the UUID index and loads every pending row.
        ''' </summary>
        Private ExistNewDataCanc As Boolean = False

#End Region

#Region "Properties"

        ''' <summary>
        ''' Enviadas keys the index by RFCEmisor and uses the index when querying. Any other value
        ''' keys by RFCReceptor and runs the auto-completion steps.
        ''' </summary>
        Public Property TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas
        ''' <summary>
        ''' Comma-separated UUIDs of cancellations for which no voucher was found in the data
        ''' source, for example "u1" and then "u1,u2". AutoCompletarInformacionComprobantes builds
        ''' it and moves it into ProjectandUUIDs.
        ''' </summary>
        Public Property EnviarUUID As String
        ''' <summary>
        ''' Works as a flag. While it is 0, AutoCompletarInformacionComprobantes may queue unmatched
        ''' UUIDs; after the queue has been flushed it is set to 1, so later auto-completion passes
        ''' in the same phase do not queue again.
        ''' </summary>
        Public Property ContAuto As Integer
        ''' <summary>
        ''' Maps a project id to its comma-separated unmatched UUIDs. Adding the same project twice
        ''' before the map is cleared throws, and AutoCompletarInformacionComprobantes rethrows that
        ''' error with its own name as prefix.
        ''' </summary>
        Public Property ProjectandUUIDs As New Dictionary(Of String, String)
        ''' <summary>
        ''' The project of the current loop iteration. AutoCompletarInformacionComprobantes uses it
        ''' as the key when it queues UUIDs.
        ''' </summary>
        Public Property Project As String
        ''' <summary>
        ''' Assigned only at the end of StartProcess, so it keeps its previous value when any step
        ''' throws.
        ''' </summary>
        Public Property ResultadosCancelacionesPendientes As CLS_CancelacionesPendientes_BAL.Resultados

#End Region

#Region "Métodos"

        ''' <summary>
        ''' Runs the whole cycle: configure, auto-complete per project, load and index the pending
        ''' rows, flush queued UUIDs, query for responses, then export and publish the result.
        ''' </summary>
        Public Sub StartProcess()
            ' Resetting ContAuto to 0 lets the auto-completion below queue unmatched UUIDs for
            ' each project.
            EnviarUUID = String.Empty
            ContAuto = 0
            Try
                'Cargamos Config
                LoadXMLConfig()
                'Consultar Respuestas Pendientes
                For Each ProjectsConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ' Rewrites the connection settings in [GLOBAL].CONFIG for this project. Its
                    ' False result on failure is ignored, so the previous settings stay in effect
                    ' for this iteration.
                    ChangeConfig99Connection(ProjectsConfig.ProjectId)
                    Project = ProjectsConfig.ProjectId
                    If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas Then
                        Dim CancelacionBAL As New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(CancelacionBAL)
                        ' An empty DataSource hands auto-completion to CLS_CancelacionCFDI; any
                        ' other value uses this class's lookup by data source.
                        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            CancelacionBAL.AutoCompletarInformacionComprobantes()
                        Else
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If
                    End If
                Next

                'Cargamos las cancelaciones pendientes
                FacturasGridControl = LoadPendientes(True)
                'Recorremos las filas del datatable
                If FacturasGridControl IsNot Nothing Then
                    With FacturasGridControl
                        For Each Row As DataRow In .Rows
                            Dim FieldRFCName As String = If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviadas, "RFCEmisor", "RFCReceptor")
                            ' Column names are looked up in upper case. A null RFC becomes an
                            ' empty-string key, and UUIDs are appended here without a duplicate
                            ' check.
                            Dim RFC As String = Row(FieldRFCName.ToUpper).ToString()
                            Dim UUID As String = Row("UUID".ToUpper).ToString()
                            'Agregamos los UUIDs tomados por Cliente
                            If Not IsDBNull(Row("UUID".ToUpper)) AndAlso Not String.IsNullOrWhiteSpace(CStr(Row("UUID".ToUpper))) Then
                                If LoadedUUIDsDictionary.ContainsKey(RFC) Then
                                    LoadedUUIDsDictionary(RFC).Add(UUID)
                                Else
                                    LoadedUUIDsDictionary.Add(RFC, New List(Of String) From {UUID})
                                End If
                            End If
                        Next
                    End With
                End If

                ' Holds UUIDs the auto-completion could not match. For the external data source
                ' they are passed to the external process one project at a time, then the queue is
                ' cleared and the table is rebuilt.
                If ProjectandUUIDs.Count > 0 Then
                    If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper().Equals("AUDITANET") Then
                        For Each Item As KeyValuePair(Of String, String) In ProjectandUUIDs
                            EnviarUUIDAuditaNEt(Item.Key, Item.Value)
                        Next
                    End If
                    ProjectandUUIDs.Clear()
                    ' Setting ContAuto to 1 keeps the auto-completion inside ActualizarTabla from
                    ' queueing the same UUIDs again.
                    ContAuto = 1
                    ActualizarTabla()
                End If

                ' Must exist before ConsultarPendientes, which adds its totals and UUIDs to it.
                Resultado = New Resultados
                'Consultamos WebServices
                ConsultarPendientes()
                'Llenamos la propiedad ResultDetails, para que se visualice en el Grid
                Resultado.ResultDetails = FacturasGridControl
                'Guardamos el resultado en un Archivo
                CreateExcel(FacturasGridControl)
                'Llenamos la variable Global de  Resultado, para que se tome en la Forma Principal
                ResultadosCancelacionesPendientes = Resultado
            Catch ex As Exception
                Throw New Exception(String.Format("StartProcess: {0}", ex.Message, ex))
            End Try
        End Sub

        ''' <summary>
        ''' Asks each project for responses to its pending cancellations and accumulates totals in
        ''' Resultado. It then reloads the table, and in Finally flushes queued UUIDs, rebuilds the
        ''' index and, when some rows are incomplete, downloads data and reloads once more.
        ''' </summary>
        Private Sub ConsultarPendientes()
            ContAuto = 0
            EnviarUUID = String.Empty
            Try
                ' One list is shared by the queries of all projects.
                Dim NewUUIDs As New List(Of String)
                For Each CancelacionConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(CancelacionConfig.ProjectId)
                    Project = CancelacionConfig.ProjectId
                    Dim CancelacionBAL As New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionBAL)
                    Select Case TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviadas
                            'Nuevo Esquema Permite Mas de un Rfc
                            ' Asks for the requests StartProcess indexed under this issuer RFC; a
                            ' project with none indexed is skipped.
                            If LoadedUUIDsDictionary.ContainsKey(CancelacionConfig.RFC) Then CancelacionBAL.ConsultarRespuestasPendientesDeClientes(0, NewUUIDs, LoadedUUIDsDictionary(CancelacionConfig.RFC), True, Nothing)
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas
                            ' Received requests are queried without the index, and auto-completion
                            ' then fills in data for any rows just added.
                            CancelacionBAL.ConsultarRespuestasPendientesAProveedores(NewUUIDs, True)
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                CancelacionBAL.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If

                    End Select

                    ' Both totals add up over the projects, and CreateExcel gets the UUIDs of all
                    ' of them.
                    If Resultado.TotalNuevosPendientes Is Nothing Then Resultado.TotalNuevosPendientes = New List(Of String)
                    Resultado.TotalNuevosPendientes.AddRange(CancelacionBAL.LastConsultedUUIDs)
                    ' TotalPendientes counts TotalLastConsultedUUIDs, a list separate from the one
                    ' added to TotalNuevosPendientes. With 3 in the first project and 2 in the
                    ' second, the total is 5.
                    Resultado.TotalPendientes += CancelacionBAL.TotalLastConsultedUUIDs.Count
                    LastConsultedUUIDs = Resultado.TotalNuevosPendientes

                    'Agregamos los UUIDs tomados por Cliente
                    If CancelacionBAL.LastConsultedUUIDs IsNot Nothing Then
                        ' New UUIDs are filed under the configured RFC of the project, not under
                        ' the RFC read from each row, and duplicates are skipped.
                        For Each UUID As String In CancelacionBAL.LastConsultedUUIDs
                            If LoadedUUIDsDictionary.ContainsKey(CancelacionConfig.RFC) Then
                                If Not LoadedUUIDsDictionary(CancelacionConfig.RFC).Contains(UUID) Then
                                    LoadedUUIDsDictionary(CancelacionConfig.RFC).Add(UUID)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(CancelacionConfig.RFC, New List(Of String) From {UUID})
                            End If
                        Next
                    End If

                Next

                ' The in-process-only filter is applied for received requests only; sent requests
                ' load every pending row.
                FacturasGridControl = LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas)

            Catch ex As Exception
                Throw New Exception(ex.Message, ex)
            Finally
                ' Finally runs even when the loop throws. Unlike StartProcess, it calls
                ' ActualizarTabla whether or not anything was queued.
                If ProjectandUUIDs.Count > 0 Then
                    If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper().Equals("AUDITANET") Then
                        For Each Item In ProjectandUUIDs
                            EnviarUUIDAuditaNEt(Item.Key, Item.Value)
                        Next
                    End If
                    ProjectandUUIDs.Clear()
                    ContAuto = 1
                End If
                ' ActualizarTabla clears the index and reloads the table with OnlyInProcess set to
                ' True, so it replaces the table loaded just above.
                ActualizarTabla()
                GetUUIDLoanded(FacturasGridControl)
                ' Incomplete rows trigger a download and import, and then a final reload. If the
                ' import reported new data, ExistNewDataCanc makes that reload a full one.
                If listOfRecordsWithEmptyFields IsNot Nothing AndAlso listOfRecordsWithEmptyFields.Count > 0 Then
                    DownLoadANDImportData()
                    listOfRecordsWithEmptyFields = Nothing
                    FacturasGridControl = LoadPendientes(True)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' For each project it chooses a query, makes sure the status, message and production
        ''' columns exist, fills them, and merges the rows into one Header table. It then loads the
        ''' detail rows for the collected NUM_DOC values into Details and links both tables in a
        ''' DataSet.
        ''' </summary>
        Public Function LoadPendientes(Optional ByVal OnlyInProcess As Boolean = False) As DataTable
            Try

                Dim DS As New DataSet
                Dim DTHeaders As New DataTable
                Dim DTDetails As New DataTable

                For Each CancelacionConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(CancelacionConfig.ProjectId)
                    Dim FacturaCancelacionBAL As New CLS_FacturasCancelacion_BAL
                    Dim dt As DataTable = Nothing
                    'Verificamos si el MismoRFC viene diferentes DataSource, para solamente cargar las que nos corresponden
                    If ExistNewDataCanc OrElse LoadedUUIDsDictionary Is Nothing OrElse LoadedUUIDsDictionary.Count <= 0 Then
                        dt = FacturaCancelacionBAL.GetCancelacionesPendientes(TipoPendiente, OnlyInProcess)
                    ElseIf LoadedUUIDsDictionary.ContainsKey(CancelacionConfig.RFC) AndAlso _
                                        LoadedUUIDsDictionary(CancelacionConfig.RFC) IsNot Nothing AndAlso _
                                        LoadedUUIDsDictionary(CancelacionConfig.RFC).Count > 0 Then
                        dt = FacturaCancelacionBAL.GetCancelaciones(LoadedUUIDsDictionary(CancelacionConfig.RFC))
                    End If

                    If dt IsNot Nothing Then
                        ' Adding the columns only when missing keeps the schema the same for every
                        ' project before Merge.
                        If Not dt.Columns.Contains("ESTATUS") Then dt.Columns.Add("ESTATUS", GetType(String))
                        If Not dt.Columns.Contains("MENSAJE") Then dt.Columns.Add("MENSAJE", GetType(String))
                        If Not dt.Columns.Contains("CFDIENPRODUCCION") Then dt.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))

                        ' Holds distinct NUM_DOC values, skipping nulls, for the detail query.
                        Dim ListOfIds As New List(Of Integer)
                        Dim ColOrdUUID = dt.Columns("UUID").Ordinal
                        ' Loaded once per project after the connection switch, so CFDIENPRODUCCION
                        ' reflects that project's configuration.
                        Dim Config = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                        For Each dr As DataRow In dt.Rows
                            If Not IsDBNull(dr("NUM_DOC".ToUpper)) Then
                                If Not ListOfIds.Contains(dr("NUM_DOC".ToUpper)) Then
                                    ListOfIds.Add(dr("NUM_DOC".ToUpper))
                                End If
                            End If

                            Dim Estatus As String = CLS_CancelacionCFDI.GetEstatusCancelacion(dr("EstatusCancelacion".ToUpper))
                            dr("ESTATUS") = Estatus

                            ' A missing issuer RFC marks the cancellation as having no matching
                            ' voucher in the system.
                            If String.IsNullOrWhiteSpace(dr("RFCEmisor".ToUpper).ToString()) Then
                                dr("MENSAJE") = "^ El comprobante no se encuentra en el sistema."
                            End If

                            dr("CFDIENPRODUCCION") = Config.CFDIEnProduccion

                        Next
                        ' Merge appends the rows and adds any columns this project has that
                        ' earlier ones lacked.
                        DTHeaders.Merge(dt)

                        Dim Details As DataTable = FacturaCancelacionBAL.GetCancelacionesDetails(ListOfIds)
                        If Details IsNot Nothing Then DTDetails.Merge(Details)
                    End If

                Next

                DTHeaders.TableName = "Header"
                DTDetails.TableName = "Details"

                DS.Tables.Add(DTHeaders)
                DS.Tables.Add(DTDetails)

                If DTHeaders.Columns.Contains("UUID") AndAlso DTDetails.Columns.Contains("UUID_") Then
                    ' The last argument False creates no unique constraint on Header.UUID, so the
                    ' same UUID from two projects can coexist.
                    Dim Rel As DataRelation = New DataRelation("FoliosConsumidos", DTHeaders.Columns("UUID"), DTDetails.Columns("UUID_"), False)
                    DS.Relations.Add(Rel)
                End If

                'Filtramos lo que solo necesitamos mostrar
                Return DS.Tables("Header")
            Catch ex As System.Exception
                Throw New Exception($"LoadPendientes: {ex.Message}")
            End Try

        End Function

#Region "Procesadores para actualizar la tabla"

        ''' <summary>
        ''' Builds a default entry with the company RFC and the current project code, then loads the
        ''' file named after the project id, or saves it when absent. Throws when no company is
        ''' configured.
        ''' </summary>
        Public Sub LoadXMLConfig()
            CancelacionConfigInfo = New CLS_CancelacionConfig_Info
            Dim GeneralConfig = New CLS_CompaniaBAL().GetCompaniaInfo()

            If GeneralConfig Is Nothing Then
                Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
            End If
            CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = GeneralConfig.Rfc, .ProjectId = [GLOBAL].CONFIG.ProjectCode})
            'Cargamos Config
            CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile($"CancelacionConfig_{ProjectId}.xml")

            ' With one entry or none, the file's content is replaced by the default entry, so that
            ' project always runs with the current company RFC and project code.
            If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
                CancelacionConfigInfo.ProjectsConfig.Clear()
                CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = GeneralConfig.Rfc, .ProjectId = [GLOBAL].CONFIG.ProjectCode})
            End If

            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                ' Attemps is forced to 0 only when more than one project is configured.
                CancelacionConfigInfo.GeneralConfig.Attemps = 0
            End If
        End Sub

        ''' <summary>
        ''' Looks up the project first in the local system and then through the license service.
        ''' Returns True only when a project with an Id above 0 is found and the global settings
        ''' have been rewritten; any exception is swallowed and gives False, as does an Id of 0 or
        ''' less.
        ''' </summary>
        Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
            Try
                If ProjectId > 0 Then
                    'Si el proyecto no viene por CHK_NET obtenemos el del Sys
                    Dim LicenseServiceProxy As New Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
                    LicenseServiceProxy.LicenseServiceActive()

                    Dim ProjectInfo As CLS_ProjectInfo = New Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(ProjectId)
                    If ProjectInfo Is Nothing Then ProjectInfo = LicenseServiceProxy.GetProject(ProjectId)

                    If ProjectInfo IsNot Nothing AndAlso ProjectInfo.Id > 0 Then
                        ' Every database setting in [GLOBAL].CONFIG is replaced. The three
                        ' connection strings are built from the server, user, password and
                        ' database of each store.
                        With [GLOBAL].CONFIG
                            .DbSystem = ProjectInfo.EbookDatabase
                            .DbEstuder = ProjectInfo.EstuderDatabase
                            .DbPass = ProjectInfo.PasswordDatabase
                            .ProjectName = ProjectInfo.ConfigurationName
                            .LicenseSerial = ProjectInfo.LicenseSerial
                            .LicenseObjectId = ProjectInfo.LicenseObjectId
                            .ProjectCode = ProjectInfo.Id
                            .SystemConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)
                            .EstuderConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.EstuderServer, ProjectInfo.EstuderUser, ProjectInfo.EstuderPassword, ProjectInfo.EstuderDatabase)
                            .PassConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.PasswordServer, ProjectInfo.PasswordUser, ProjectInfo.PasswordPassword, ProjectInfo.PasswordDatabase)
                            ' The legacy names point at the strings just built: SIST at the second
                            ' store, PASS at the third and BOOK at the first.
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

        Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)

        End Sub

        ''' <summary>
        ''' Fills issuer, receiver, folio, total and type data into cancellations that are awaiting
        ''' a response, have no issuer RFC and are in process, by looking up each UUID in the store
        ''' named by DataSource. UUIDs with no match are collected in EnviarUUID.
        ''' </summary>
        Public Sub AutoCompletarInformacionComprobantes(DataSource As String)
            Try
                Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL()
                Dim dt As DataTable = Nothing

                ' This table is used only for its row count in the final condition.
                dt = CancelacionBAL.GetCancelacionesPendientes(TipoPendiente, True)

                Dim CancelacionInfoList As List(Of CLS_FacturasCancelacion_Info)
                CancelacionInfoList = CancelacionBAL.GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso

                ' Returns early without touching EnviarUUID or the queue.
                If CancelacionInfoList Is Nothing OrElse CancelacionInfoList.Count <= 0 Then Exit Sub

                Dim ReceivedBAL As New CLS_ReceivedComprobanteBAL()
                ' The connection string of the project configured in MOD_General, used by both
                ' master-table lookups.
                Dim ConnectionString As String = Facturak.MOD_Funciones.GetProjectConnectionString(MOD_General.gGeneralConfig.IdGuardataProject)

                Dim gMaetraBAL As New CLS_gMaestraBAL()
                gMaetraBAL.ConnectionString = ConnectionString

                ' Checked once, before the loop, on the default connection. The two checks below
                ' use the configured project's connection string.
                Dim bookExists = New CLS_Book().ChkifBookExists("eFact_ReceivedCFD")

                Dim gBook = New CLS_Book With {.ConnectionString = ConnectionString}
                Dim gMaestraExists As Boolean = gBook.ChkifBookExists("gMaestra")
                Dim gMaestraSATExists As Boolean = gBook.ChkifBookExists("gMaestraSAT")
                For Each Cancelacion As CLS_FacturasCancelacion_Info In CancelacionInfoList

                    ' A DataSource matching none of the cases leaves the cancellation unchanged
                    ' and never queues its UUID.
                    Select Case DataSource.ToUpper()
                        Case "AUDITANET", "SAT"
                            If gMaestraSATExists Then
                                'Modifico la implementación para acceder a los comprobantes en gMaestra
                                Dim gMaestraBALSAT As New CLS_gMaestraSAT_BAL
                                Dim FieldNames As New CLS_gMaestraSATFieldNames
                                Dim gMaestraSAT = gMaestraBALSAT.GetEntityObjectsByUUID(Cancelacion.UUID, FieldNames)
                                If gMaestraSAT IsNot Nothing Then
                                    ' Keeps only the upper-cased first letter of the type. An
                                    ' empty type string makes Substring throw, and the Catch then
                                    ' ends the whole pass.
                                    Cancelacion.TipoComprobante = gMaestraSAT.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    Cancelacion.FechaEmision = gMaestraSAT.FechaFacturacion
                                    Cancelacion.RFCEmisor = gMaestraSAT.RFCEmisor
                                    Cancelacion.RFCReceptor = gMaestraSAT.RFCReceptor
                                    Cancelacion.FolioNumber = gMaestraSAT.Folio
                                    Cancelacion.FolioSerie = gMaestraSAT.Serie
                                    Cancelacion.Total = gMaestraSAT.Total
                                    ' These sources supply no ids, so all four are zeroed; the
                                    ' third branch copies real ids from the voucher.
                                    Cancelacion.ComprobanteId = 0
                                    Cancelacion.ComprobanteBookId = 0
                                    Cancelacion.OperacionId = 0
                                    Cancelacion.OperacionBookId = 0
                                    Cancelacion.EmisorRazonSocial = gMaestraSAT.RazonSocialEmisor
                                    Cancelacion.ReceptorRazonSocial = gMaestraSAT.RazonSocialReceptor

                                    CancelacionBAL.Save(Cancelacion)
                                Else
                                    ' Unmatched UUIDs are joined with commas, for example "u1" and
                                    ' then "u1,u2".
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = Cancelacion.UUID.ToString()
                                    Else
                                        EnviarUUID &= "," & Cancelacion.UUID.ToString()
                                    End If
                                End If
                            End If
                        Case "GUARDATA"
                            If gMaestraExists Then
                                Dim gMaestra = gMaetraBAL.GetEntityObjectsByUUID(Cancelacion.UUID, ConnectionString)
                                If gMaestra IsNot Nothing Then
                                    Cancelacion.TipoComprobante = gMaestra.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    Cancelacion.FechaEmision = gMaestra.FechaFacturacion
                                    Cancelacion.RFCEmisor = gMaestra.RFCEmisor
                                    Cancelacion.RFCReceptor = gMaestra.RFCReceptor
                                    Cancelacion.FolioNumber = gMaestra.Folio
                                    Cancelacion.FolioSerie = gMaestra.Serie
                                    Cancelacion.Total = gMaestra.Total
                                    Cancelacion.ComprobanteId = 0
                                    Cancelacion.ComprobanteBookId = 0
                                    Cancelacion.OperacionId = 0
                                    Cancelacion.OperacionBookId = 0
                                    Cancelacion.EmisorRazonSocial = gMaestra.RazonSocialEmisor
                                    Cancelacion.ReceptorRazonSocial = gMaestra.RazonSocialReceptor

                                    CancelacionBAL.Save(Cancelacion)
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = Cancelacion.UUID.ToString()
                                    Else
                                        EnviarUUID &= "," & Cancelacion.UUID.ToString()
                                    End If
                                End If
                            End If
                        Case "VALIDANET"
                            'Modificamos para que obtenga la informacion del comprobante directamente consultando al proyecto
                            'actualmente seleccionado.
                            'Opcionalmente podriamos obtener la informacion desde Procnasa
                            If bookExists Then

                                Dim comprobante = ReceivedBAL.GetComprobante(Cancelacion.UUID)
                                If comprobante IsNot Nothing Then
                                    With Cancelacion
                                        ' The operation type is mapped to a TypeCFD member, and
                                        ' the first letter of its name is kept. This branch does
                                        ' not upper-case it.
                                        .TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(comprobante.OperationType), TypeCFD).ToString.Substring(0, 1)
                                        .FechaEmision = comprobante.InvoiceDate
                                        .RFCEmisor = comprobante.EmisorRFC
                                        .RFCReceptor = comprobante.ReceptorRfc
                                        .FolioNumber = comprobante.FolioNumber
                                        .FolioSerie = comprobante.FolioSeries
                                        .Total = CDbl(comprobante.Total)
                                        .ComprobanteId = comprobante.Id
                                        .ComprobanteBookId = comprobante.ComprobanteBookId
                                        .OperacionId = comprobante.OperationId
                                        .OperacionBookId = comprobante.OperationBookId
                                        .EmisorRazonSocial = comprobante.EmisorName
                                        .ReceptorRazonSocial = comprobante.ReceptorName
                                        CancelacionBAL.Save(Cancelacion)
                                    End With
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = Cancelacion.UUID.ToString()
                                    Else
                                        EnviarUUID &= "," & Cancelacion.UUID.ToString()
                                    End If
                                End If
                            Else
                                'No existe la informacion en el proyecto de procnasa
                            End If


                    End Select
                Next

                'si tengo un evento genremoe uno para enviar por UUID
                If Not String.IsNullOrEmpty(EnviarUUID) And ContAuto = 0 And dt.Rows.Count > 0 Then
                    ProjectandUUIDs.Add(Project, EnviarUUID)
                    EnviarUUID = String.Empty
                End If
            Catch ex As Exception
                Throw New Exception($"AutoCompletarInformacionComprobantes: {ex.Message}")
            End Try

        End Sub

        ''' <summary>
        ''' Starts the executable in the application base directory, hidden, and blocks until it
        ''' exits. Its arguments are the current user's login and password, a fixed token, the
        ''' project id and the UUID list, each quoted. Every exception is swallowed, so a launch
        ''' failure leaves the queue to be cleared anyway.
        ''' </summary>
        Private Sub EnviarUUIDAuditaNEt(ProjectID As String, UUIDS As String)
            Try
                If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                    Dim strArgument As String
                    strArgument = String.Format("{0} {1} {2} {3} {4}", QuoteArgument([GLOBAL].gUsuario.Login),
                                                                           QuoteArgument([GLOBAL].gUsuario.Password), "ANED", QuoteArgument(ProjectID), QuoteArgument(UUIDS))

                    ' Clearing EnviarUUID here drops any list built since the queue was filled.
                    EnviarUUID = String.Empty
                    Dim process As System.Diagnostics.Process
                    process = New System.Diagnostics.Process
                    process.StartInfo.FileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AuditaNET.exe")
                    process.StartInfo.Arguments = strArgument
                    ' The working directory is the current directory, while the executable path
                    ' comes from the base directory. The two can differ.
                    process.StartInfo.WorkingDirectory = System.Environment.CurrentDirectory
                    process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    process.Start()
                    process.WaitForExit()
                End If


            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Quotes one argument by the Windows command-line convention. Backslashes are doubled
        ''' before a quote and at the end, and embedded quotes are escaped. For example, a\"b
        ''' becomes "a\\\"b", C:\dir\ becomes "C:\dir\\", and Nothing becomes "".
        ''' </summary>
        Private Shared Function QuoteArgument(value As String) As String
            Dim builder As New StringBuilder("""")
            Dim backslashes As Integer = 0
            For Each c As Char In If(value, String.Empty)
                If c = "\"c Then
                    backslashes += 1
                ElseIf c = """"c Then
                    ' The 2n+1 backslashes turn the n pending backslashes into literal ones and
                    ' escape the quote that follows.
                    builder.Append("\"c, backslashes * 2 + 1)
                    builder.Append(c)
                    backslashes = 0
                Else
                    builder.Append("\"c, backslashes)
                    builder.Append(c)
                    backslashes = 0
                End If
            Next
            ' Doubling the trailing backslashes keeps the closing quote from being escaped.
            builder.Append("\"c, backslashes * 2)
            builder.Append(""""c)
            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Runs auto-completion for received requests, then clears the index before reloading.
        ''' Because the index is empty, LoadPendientes does a full in-process load, and the index is
        ''' rebuilt from that load.
        ''' </summary>
        Private Sub ActualizarTabla()
            Try
                If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas Then
                    Dim CancelacionBAL As New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionBAL)
                    If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                        CancelacionBAL.AutoCompletarInformacionComprobantes()
                    Else
                        AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                    End If
                End If
                LoadedUUIDsDictionary.Clear()
                FacturasGridControl = LoadPendientes(True)
                'Recorremos las filas del datatable
                If FacturasGridControl IsNot Nothing Then
                    With FacturasGridControl
                        For Each Row As DataRow In .Rows
                            Dim FieldRFCName As String = If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviadas, "RFCEmisor", "RFCReceptor")
                            Dim RFC As String = Row(FieldRFCName.ToUpper).ToString()
                            Dim UUID As String = Row("UUID".ToUpper).ToString()
                            'Agregamos los UUIDs tomados por Cliente
                            If Not IsDBNull(Row("UUID".ToUpper)) AndAlso Not String.IsNullOrWhiteSpace(CStr(Row("UUID".ToUpper))) Then
                                If LoadedUUIDsDictionary.ContainsKey(RFC) Then
                                    LoadedUUIDsDictionary(RFC).Add(UUID)
                                Else
                                    LoadedUUIDsDictionary.Add(RFC, New List(Of String) From {UUID})
                                End If
                            End If
                        Next
                    End With
                End If
            Catch ex As Exception
                Throw New Exception($"ActualizarTabla: {ex.Message}", ex)
            End Try
        End Sub

#End Region

#Region "Utilerias"

        ''' <summary>
        ''' Copies from dtResult the rows whose UUID is in LastConsultedUUIDs, keeping the first
        ''' match per UUID. It writes them to an .xls file named with a 14-digit timestamp to the
        ''' second, in a folder beside the calling assembly, and does nothing when there are no new
        ''' UUIDs.
        ''' </summary>
        Private Sub CreateExcel(ByRef dtResult As DataTable)
            Try
                If LastConsultedUUIDs IsNot Nothing AndAlso LastConsultedUUIDs.Count > 0 Then
                    ' Clone copies only the schema, so NewDt starts empty.
                    Dim NewDt = dtResult.Clone
                    For Each uuid As String In LastConsultedUUIDs
                        Dim [Select] As DataRow() = dtResult.Select(String.Format("UUID = '{0}'", uuid))
                        If [Select].Count > 0 Then
                            NewDt.ImportRow([Select](0))
                        End If
                    Next

                    ' This method is private and only StartProcess calls it, so the calling
                    ' assembly is this class's own assembly.
                    Dim ExcelRepor As String = Path.Combine(Path.GetDirectoryName(Assembly.GetCallingAssembly().Location), "ResultFile", "CancelaNetArchivos")
                    If Not Directory.Exists(ExcelRepor) Then
                        Directory.CreateDirectory(ExcelRepor)
                    End If

                    Dim FileName As String = String.Format("CancelacionesPendientes{0}.xls", DateTime.Now.ToString("yyyyMMddHHmmss"))

                    FullPath = Path.Combine(ExcelRepor, FileName)
                    ' PathExcel is set even when no rows match and no file is written.
                    Resultado.PathExcel = FullPath
                    If NewDt IsNot Nothing AndAlso NewDt.Rows.Count > 0 Then
                        Call CLS_Excel.saveExcelFile(NewDt, FullPath)
                    End If

                End If
            Catch ex As System.Exception
                Throw New Exception($"CreateExcel: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Walks the rows, records the UUIDs of incomplete rows without duplicates, and merges
        ''' every non-empty UUID into the index under the row's RFC, also without duplicates.
        ''' </summary>
        Public Sub GetUUIDLoanded(dtFacturas As DataTable)
            Try
                If dtFacturas IsNot Nothing AndAlso dtFacturas.Rows.Count > 0 Then
                    For Each row As DataRow In dtFacturas.Rows
                        Dim FieldRFCName As String = If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviadas, "RFCEmisor", "RFCReceptor")
                        Dim RFC As String = row(FieldRFCName.ToUpper).ToString()
                        Dim UUID As String = row("UUID".ToUpper).ToString()
                        If TheRecordHasFieldsToFill(row) Then
                            If listOfRecordsWithEmptyFields Is Nothing Then
                                listOfRecordsWithEmptyFields = New List(Of String) From {UUID}
                            ElseIf Not listOfRecordsWithEmptyFields.Contains(UUID) Then
                                listOfRecordsWithEmptyFields.Add(UUID)
                            End If
                        End If
                        'Agregamos los UUIDs tomados por Cliente
                        If Not IsDBNull(row("UUID".ToUpper)) AndAlso Not String.IsNullOrWhiteSpace(CStr(row("UUID".ToUpper))) Then
                            If LoadedUUIDsDictionary.ContainsKey(RFC) Then
                                If Not LoadedUUIDsDictionary(RFC).Contains(UUID) Then
                                    LoadedUUIDsDictionary(RFC).Add(UUID)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(RFC, New List(Of String) From {UUID})
                            End If
                        End If
                    Next
                End If
            Catch ex As System.Exception
                Throw New Exception($"GetUUIDLoanded: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Returns True at the first missing field among the UUID, both RFCs, both company names,
        ''' the two dates and the total. Text fields must hold non-blank text; the dates and the
        ''' total only need to be non-null.
        ''' </summary>
        Public Function TheRecordHasFieldsToFill(row As DataRow) As Boolean

            If IsDBNull(row("UUID".ToUpper)) OrElse String.IsNullOrWhiteSpace(CStr(row("UUID".ToUpper))) Then
                Return True
            ElseIf IsDBNull(row("RFCEmisor")) OrElse String.IsNullOrWhiteSpace(row("RFCEmisor").ToString) Then
                Return True
            ElseIf IsDBNull(row("EmisorRazonSocial")) OrElse String.IsNullOrWhiteSpace(row("EmisorRazonSocial").ToString) Then
                Return True
            ElseIf IsDBNull(row("RFCReceptor")) OrElse String.IsNullOrWhiteSpace(row("RFCReceptor").ToString) Then
                Return True
            ElseIf IsDBNull(row("ReceptorRazonSocial")) OrElse String.IsNullOrWhiteSpace(row("ReceptorRazonSocial").ToString) Then
                Return True
            ElseIf IsDBNull(row("FechaEmision")) Then
                Return True
            ElseIf IsDBNull(row("FechaSolicitudCancelacion")) Then
                Return True
            ElseIf IsDBNull(row("Total")) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' For the tax-authority source it downloads the listed UUIDs first. It then always runs
        ''' the cancellation consultation and copies ExistNewData into ExistNewDataCanc, so the next
        ''' LoadPendientes does a full load when new data arrived.
        ''' </summary>
        Private Sub DownLoadANDImportData()
            Try
                Dim ExecuteBAL As New CLS_Execute()
                If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper().Equals("SAT") Then
                    Dim parameters As New List(Of String)
                    Dim builder As New StringBuilder
                    If listOfRecordsWithEmptyFields IsNot Nothing AndAlso listOfRecordsWithEmptyFields.Count > 0 Then
                        For Each UUI As String In listOfRecordsWithEmptyFields
                            'Creamos la lista de UUID para pasar como parametro
                            builder = If(builder.Length > 0, builder.AppendFormat(String.Format(",{0}", UUI)), builder.Append(UUI))
                        Next

                        ' The List(Of String) receives the integer as the text "1", followed by
                        ' the joined UUIDs.
                        parameters.Add(1)
                        parameters.Add(builder.ToString())
                        ExecuteBAL.RunProcess(AddressOf ExecuteBAL.SyncDownloadUUID, parameters)

                    End If
                End If

                ExecuteBAL.RunProcess(AddressOf ExecuteBAL.SyncConsultationCancellation, Nothing)
                ExistNewDataCanc = ExecuteBAL.ExistNewData
            Catch ex As System.Exception
                Throw New Exception($"DownLoadANDImportData:{ex.Message}")
            End Try
        End Sub

#End Region

#End Region

        ''' <summary>
        ''' Collects what StartProcess reports: the pending count summed over projects, every new
        ''' UUID, the path of the export file, and the final Header table shown in the grid.
        ''' </summary>
        Public Class Resultados
            Public Property TotalPendientes As Integer
            Public Property TotalNuevosPendientes As List(Of String)
            Public Property PathExcel As String
            Public Property ResultDetails As DataTable
        End Class

    End Class

End Namespace
