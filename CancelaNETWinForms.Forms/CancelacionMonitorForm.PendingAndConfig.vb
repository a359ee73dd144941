' Builds the list of pending invoice cancellations shown in the monitor grid, and controls which
' project database the data calls use. LoadXMLConfig builds the project list in
' CancelacionConfigInfo, which LoadPendientes and the RFC lookups then read. LoadPendientes
' switches the process-wide connection with ChangeConfig99Connection before it queries each
' project, and merges every project's headers and details into one DataSet. Because each switch
' changes global settings, the project switched to last stays active for all later calls.
' AutoCompletarInformacionComprobantes fills in issuer data from a chosen source and gathers
' unresolved UUIDs in the shared EnviarUUID text.
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraPrinting
Imports LORVAVEX.MINETRA.Core
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones
Imports LORVAVEX.MINETRA.Satelites.Facturak.MOD_General
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.ObjectMapper
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.Xml.Serialization
Partial Public Class CancelacionMonitorForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm


#Region "Configuraciones"

#End Region

#Region "Leer archivo de datos extraidos"

    ''' <summary>
    ''' Returns the merged header table for all configured projects. With OnlyInProcess True, only
    ''' in-process cancellations are requested when no UUID filter is loaded. Any failure is
    ''' rethrown as a new exception whose message is prefixed with the method name.
    ''' </summary>
    Public Function LoadPendientes(Optional OnlyInProcess As Boolean = False) As DataTable

        Try

            ' UUIDsDT collects every project's header rows and DetailDT their detail rows. Both
            ' are later placed in UUIDsDS so that a relation can link them.
            Dim UUIDsDS As New DataSet
            Dim UUIDsDT, DetailDT As New DataTable

            'Extraer el listado de facturas a cancelar de la base de guardata.
            For Each _projectConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig

                '=> Change the Config99 Connection
                ChangeConfig99Connection(_projectConfig.ProjectId)
                ' The business object is created after the connection switch. That way, each
                ' project's queries run while that project's connection is the active global one.
                Dim CancelacionesBAL As New CLS_FacturasCancelacion_BAL

                'Aqui carga las facturas que tiene por responder
                Dim pendientes As DataTable = Nothing
                ' With no UUID filter loaded, all pending cancellations of TipoPendiente are
                ' fetched. With a filter, only the UUIDs listed under this project's RFC are
                ' fetched. A project whose RFC is not a key, or whose list is empty, leaves
                ' pendientes as Nothing and adds no rows.
                If LoadedUUIDsDictionary Is Nothing OrElse LoadedUUIDsDictionary.Count <= 0 Then
                    pendientes = CancelacionesBAL.GetCancelacionesPendientes(TipoPendiente, OnlyInProcess)
                ElseIf LoadedUUIDsDictionary.ContainsKey(_projectConfig.RFC) Then
                    If LoadedUUIDsDictionary(_projectConfig.RFC) IsNot Nothing AndAlso LoadedUUIDsDictionary(_projectConfig.RFC).Count > 0 Then
                        pendientes = CancelacionesBAL.GetCancelaciones(LoadedUUIDsDictionary(_projectConfig.RFC))
                    End If
                End If

                If pendientes IsNot Nothing Then

                    ' These three columns are computed below rather than read from the database.
                    ' They are added only when missing, so a query that already returns them is
                    ' not given a duplicate column.
                    If Not pendientes.Columns.Contains("ESTATUS") Then pendientes.Columns.Add("ESTATUS", GetType(String))
                    If Not pendientes.Columns.Contains("MENSAJE") Then pendientes.Columns.Add("MENSAJE", GetType(String))
                    If Not pendientes.Columns.Contains("CFDIENPRODUCCION") Then pendientes.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))
                    Dim listNumDocs As List(Of Integer) = New List(Of Integer)
                    ' This line throws if the result has no UUID column, and the catch block turns
                    ' that into a LoadPendientes error.
                    Dim columnindex As Integer = pendientes.Columns("UUID").Ordinal

                    columnindex.ToString()

                    ' The general configuration is read after the connection switch, so each
                    ' project's CFDIEnProduccion flag applies to its own rows.
                    Dim generalConfig As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                    ' When a project is not in production, the EnProduccion column is shown and
                    ' the grid is grouped by it first. This keeps test documents apart from
                    ' production ones. Nothing in this method hides the column again.
                    If Not generalConfig.CFDIEnProduccion Then
                        Me.EnProduccionGridColumn.Visible = True
                        Me.EnProduccionGridColumn.Group()
                        Me.EnProduccionGridColumn.GroupIndex = 0
                    End If


                    ' One pass per row collects distinct document numbers for the detail query,
                    ' translates the status code, and stamps the production flag.
                    For Each _dataRow As DataRow In pendientes.Rows

                        If Not IsDBNull(_dataRow("NUM_DOC".ToUpper())) Then
                            ' The Contains check keeps listNumDocs free of duplicates. For
                            ' example, three header rows with NUM_DOC 7, 7 and 9 give [7, 9], so
                            ' each document's details are requested once.
                            If Not listNumDocs.Contains(_dataRow("NUM_DOC".ToUpper())) Then
                                listNumDocs.Add(CType(_dataRow("NUM_DOC".ToUpper()), Integer))
                            End If
                        End If

                        ' The raw ESTATUSCANCELACION value is turned into display text here. That
                        ' text is shortened further by the normalisation loop near the end of the
                        ' method.
                        Dim estatus As String = CLS_CancelacionCFDI.GetEstatusCancelacion(_dataRow("EstatusCancelacion".ToUpper()))
                        _dataRow("ESTATUS") = estatus

                        ' A blank RFCEmisor marks a UUID that has no matching comprobante record.
                        ' AutoCompletarInformacionComprobantes looks for exactly these rows and
                        ' tries to fill them in.
                        If String.IsNullOrWhiteSpace(_dataRow("RFCEmisor".ToUpper).ToString()) Then
                            _dataRow("MENSAJE") = "^ El comprobante no se encuentra en el sistema."
                        End If

                        _dataRow("CFDIENPRODUCCION") = generalConfig.CFDIEnProduccion
                    Next

                    'Agregamos los uudi al datatable de salida
                    UUIDsDT.Merge(pendientes)

                    'cargar el detalle de las facturas.
                    Dim details As DataTable = CancelacionesBAL.GetCancelacionesDetails(listNumDocs)
                    ' A project can have headers without details. In that case only the header
                    ' rows are merged.
                    If details IsNot Nothing Then
                        DetailDT.Merge(details)
                    End If

                End If

            Next

            '//arreglar columnas
            UUIDsDT.TableName = "Header"
            ' The table names Header and Details are the keys used below to look the tables up in
            ' UUIDsDS.
            DetailDT.TableName = "Details"

            UUIDsDS.Tables.Add(UUIDsDT)
            UUIDsDS.Tables.Add(DetailDT)

            ' Both key columns exist only after at least one project has merged rows that contain
            ' them. With no results the tables stay empty and no relation is made.
            If UUIDsDT.Columns.Contains("UUID") AndAlso DetailDT.Columns.Contains("UUID_") Then
                ' The last argument, False, means no constraints are created. Detail rows whose
                ' UUID_ has no header, or duplicate header UUIDs, therefore do not make
                ' Relations.Add fail.
                Dim relation As DataRelation = New DataRelation("FoliosConsumidos", UUIDsDT.Columns("UUID"), DetailDT.Columns("UUID_"), False)
                UUIDsDS.Relations.Add(relation)
            End If

            'Crear Columnas que no esten en la grilla
            For Each _column As DataColumn In UUIDsDS.Tables("Header").Columns

                ' Any header field the grid does not yet know gets a hidden column. Each field in
                ' the data then has a matching grid column that can be shown later.
                If FacturasGridView.Columns.ColumnByFieldName(_column.ColumnName) Is Nothing Then
                    Dim gridColumn As New DevExpress.XtraGrid.Columns.GridColumn
                    gridColumn.FieldName = _column.ColumnName
                    gridColumn.Caption = _column.Caption
                    gridColumn.Visible = False
                    FacturasGridView.Columns.Add(gridColumn)
                End If

            Next

            ' Status texts are normalised to three short labels. A text containing SIN or CON is
            ' left as it is.
            For Each estatusrow As DataRow In UUIDsDS.Tables("Header").Rows

                Dim txt As String = estatusrow("ESTATUS").ToString()

                ' Tests run in order RECHA, then ACEPTA, then PROCESO, and the first match wins.
                ' For example, RECHAZADA becomes Rechazado and EN PROCESO becomes En proceso. Text
                ' that contains SIN is kept unchanged even if it also contains ACEPTA.
                If Not txt.ToUpper().Contains("SIN") AndAlso Not txt.ToUpper().Contains("CON") Then

                    If txt.ToUpper().Contains("RECHA") Then

                        estatusrow("ESTATUS") = "Rechazado"

                    ElseIf txt.ToUpper().Contains("ACEPTA") Then

                        estatusrow("ESTATUS") = "Aceptado"

                    ElseIf txt.ToUpper().Contains("PROCESO") Then

                        estatusrow("ESTATUS") = "En proceso"

                    End If

                End If

            Next

            ' The returned table still belongs to UUIDsDS, so its rows can reach their detail rows
            ' through the FoliosConsumidos relation.
            Return UUIDsDS.Tables("Header")

        Catch ex As Exception
            Throw New Exception($"LoadPendientes: {ex.Message}")
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds CancelacionConfigInfo from the company RFC and the current global project code,
    ''' combined with the per-project XML file.
    ''' </summary>
    Public Sub LoadXMLConfig()
        ' The configuration is replaced before the company check. If the company is missing, the
        ' form is left holding an empty configuration.
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info

        Dim company As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo()
        If company Is Nothing Then
            Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        End If

        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        ' The default entry pairs the company RFC with the project code that is active at that
        ' moment. It is what the file call starts from.
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {.RFC = company.Rfc, .ProjectId = LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode})
        ' The file name uses the form's ProjectId. The object returned by the file call replaces
        ' the default built above.
        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile($"CancelacionConfig_{ProjectId}.xml")

        '//Corregir configuracion si esta descontrolada
        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then

            ' A file with zero or one project is always reset to the single default entry. Only a
            ' file with two or more projects keeps its own list.
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {.RFC = company.Rfc, .ProjectId = LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode})

        End If

        ' After the reset above, the count is either 1, or greater than 1 because the file held
        ' several projects. Only the multi-project case sets Attemps to zero.
        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If

    End Sub

    ''' <summary>
    ''' Switches the process-wide LORVAVEX.PROCNASA.GLOBAL.CONFIG to one project, so every later data
    ''' call uses that project until the next switch. A ProjectId of 0 or less, a project found
    ''' neither locally nor through the license service, or any exception returns False and leaves
    ''' the previous connection in place.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean

        Try

            If ProjectId > 0 Then

                Dim licenseService As New CLS_LicenseServiceProxy
                licenseService.LicenseServiceActive()

                ' The project is first looked up in the local project table, and the license
                ' service is asked only when the local lookup finds nothing.
                Dim projectLicense As CLS_ProjectInfo = (New CLS_Project).GetProjectFromSys(ProjectId)
                If projectLicense Is Nothing Then
                    'IMPORTAR PROYECTOS
                    projectLicense = licenseService.GetProject(ProjectId)
                End If

                Dim cadena_conexion_global As String = String.Empty

                If projectLicense IsNot Nothing Then
                    ' A returned project with Id 0 or less is treated as not found, and the method
                    ' falls through to return False.
                    If projectLicense.Id > 0 Then

                        With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                            .DbEstuder = projectLicense.EstuderDatabase
                            .DbPass = projectLicense.PasswordDatabase
                            .DbSystem = projectLicense.EbookDatabase
                            .Password = projectLicense.PasswordPassword
                            .ProjectName = projectLicense.ConfigurationName
                            .Server = projectLicense.PasswordServer
                            .Username = projectLicense.PasswordUser

                            .LicenseCode = projectLicense.IdSerial.ToString
                            .ProjectCode = projectLicense.Id
                            .LicenseObjectId = projectLicense.LicenseObjectId
                            .LicenseSerial = projectLicense.LicenseSerial

                            ' Each connection string is built from its own server, user, password
                            ' and database. The three databases can therefore sit on different
                            ' servers.
                            .SystemConnectionString = SqlHelper.BuildSQLConnectionString(projectLicense.EbookServer, projectLicense.EbookUser, projectLicense.EbookPassword, projectLicense.EbookDatabase)
                            .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(projectLicense.EstuderServer, projectLicense.EstuderUser, projectLicense.EstuderPassword, projectLicense.EstuderDatabase)
                            .PassConnectionString = SqlHelper.BuildSQLConnectionString(projectLicense.PasswordServer, projectLicense.PasswordUser, projectLicense.PasswordPassword, projectLicense.PasswordDatabase)

                            ' The CONN_STRING aliases map as follows: SIST takes the Estuder
                            ' string, PASS takes the Password string and BOOK takes the eBook
                            ' system string. Code that reads either the old or the new names sees
                            ' the same project.
                            .CONN_STRING_SIST = .EstuderConnectionString
                            .CONN_STRING_PASS = .PassConnectionString
                            .CONN_STRING_BOOK = .SystemConnectionString

                        End With

                        Return True

                    End If
                End If
            End If

        Catch
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Switches the active project to the one configured for an RFC. Find takes the first entry
    ''' with that RFC, so with duplicates the earlier entry wins. The Boolean from
    ''' ChangeConfig99Connection is not checked here.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)

        Dim _projectConfig As CancelacionConfigProjectsConfig =
            CancelacionConfigInfo.ProjectsConfig.Find(Function(x)
                                                          Return x.RFC = RFC
                                                      End Function)

        If _projectConfig IsNot Nothing Then
            '=> Change the Config99 Connection
            ChangeConfig99Connection(_projectConfig.ProjectId)
        Else
            ' The message depends on the setup. A multi-project configuration points to the
            ' monitor XML, while a single-company setup reports that the RFC does not belong to
            ' that company.
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception($"No se encuentra el proyecto configurado con el RFC: {RFC}, revisar el XML de configuración del monitor.")
            Else
                Throw New Exception($"El comprobante con el RFCReceptor: {RFC} no corresponde a la compañia configurada.")
            End If
        End If

    End Sub


    ''' <summary>
    ''' Attaches new invoice and Guardata interface helpers to the given cancellation object. The
    ''' caller must pass an existing instance, because only its properties are set.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)

        Dim FacturasInvoice As New CLS_Invoices()
        Dim FacturasInterface As New CLS_Interface2Guardata()

        CancelacionBAL.InvoiceFunctions = FacturasInvoice
        CancelacionBAL.Interface2Guardata = FacturasInterface

    End Sub

    ''' <summary>
    ''' The RFC must appear in the project list. Otherwise Find returns Nothing and reading
    ''' ProjectId throws.
    ''' </summary>
    Private Function GetProjectId(RFC As String) As Integer
        Return CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC).ProjectId
    End Function

    ''' <summary>
    ''' Fills in issuer, receiver, folio and total for pending cancellations that have no RFCEmisor.
    ''' DataSource picks the lookup: AUDITANET, GUARDATA or VALIDANET, compared without regard to
    ''' case. Any other value leaves every row unchanged. The method runs against whatever project
    ''' connection is active when it is called.
    ''' </summary>
    Public Sub AutoCompletarInformacionComprobantes(DataSource As String)
        Try


            LOG("Auto Acompleta Informacion de comprobantes")

            Dim CancelacionesBAL As New CLS_FacturasCancelacion_BAL
            Dim cancelacionesDT As DataTable = Nothing
            ' This result is only used for its row count in the final check, which decides whether
            ' unresolved UUIDs are handed on.
            cancelacionesDT = CancelacionesBAL.GetCancelacionesPendientes(TipoPendiente, True)

            Dim listFacturasNoEncontradas As List(Of CLS_FacturasCancelacion_Info) = CancelacionesBAL.GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso()

            If listFacturasNoEncontradas IsNot Nothing AndAlso listFacturasNoEncontradas.Count > 0 Then
                ''////////////Buscar las facturas con rfcemisor = null en las existencias de eFacturas y guardata

                Dim ReceivedComproBAL As New CLS_ReceivedComprobanteBAL

                ' The Guardata project's connection string comes from the general configuration.
                ' Both gMaestra lookups below use it.
                Dim GuardataConnectionString As String = GetProjectConnectionString(MOD_General.gGeneralConfig.IdGuardataProject)
                Dim gMaestraBAL As New CLS_gMaestraBAL With {.ConnectionString = GuardataConnectionString}
                Dim booksbal As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                ' HasInvoices is checked before the connection string is assigned, so it uses the
                ' book object's initial connection. The gMaestra checks after the assignment use
                ' the Guardata connection.
                Dim HasInvoices As Boolean = booksbal.ChkifBookExists("eFact_ReceivedCFD")
                booksbal.ConnectionString = GuardataConnectionString
                Dim hasgmaestra As Boolean = booksbal.ChkifBookExists("gMaestra")
                Dim hasgmaestraSat As Boolean = booksbal.ChkifBookExists("gMaestra")
                For Each facturaPendiente As CLS_FacturasCancelacion_Info In listFacturasNoEncontradas

                    Select Case DataSource.ToUpper
                        Case "AUDITANET"
                            If hasgmaestraSat Then
                                Dim gmaestraInfo As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = Nothing
                                Dim guardataBookSAT As New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                                Dim filedNames As New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.CLS_gMaestraSATFieldNames()

                                gmaestraInfo = CType(guardataBookSAT, LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer.CLS_gMaestraBAL).GetEntityObjectsByUUID(facturaPendiente.UUID, CType(New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.CLS_gMaestraSATFieldNames(), LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo.FieldNames))
                                If gmaestraInfo IsNot Nothing Then
                                    ' gMaestra records have no eBook comprobante or operation, so
                                    ' those four ids are saved as zero. TipoComprobante keeps only
                                    ' the first letter, in upper case.
                                    facturaPendiente.TipoComprobante = gmaestraInfo.TipoComprobante.ToString.Substring(0, 1).ToUpper()
                                    facturaPendiente.FechaEmision = gmaestraInfo.FechaFacturacion
                                    facturaPendiente.RFCEmisor = gmaestraInfo.RFCEmisor
                                    facturaPendiente.RFCReceptor = gmaestraInfo.RFCReceptor
                                    facturaPendiente.FolioNumber = gmaestraInfo.Folio
                                    facturaPendiente.FolioSerie = gmaestraInfo.Serie
                                    facturaPendiente.Total = gmaestraInfo.Total
                                    facturaPendiente.ComprobanteId = 0
                                    facturaPendiente.ComprobanteBookId = 0

                                    facturaPendiente.OperacionId = 0
                                    facturaPendiente.OperacionBookId = 0
                                    facturaPendiente.EmisorRazonSocial = gmaestraInfo.RazonSocialEmisor
                                    facturaPendiente.ReceptorRazonSocial = gmaestraInfo.RazonSocialReceptor

                                    ' Each completed row is saved at once, so rows resolved before
                                    ' a later failure stay saved.
                                    Dim affectedRows As Integer = CancelacionesBAL.Save(facturaPendiente)

                                Else
                                    ' UUIDs not found are built into a comma-separated list in the
                                    ' shared EnviarUUID field. For example, UUIDs A and then B
                                    ' give "A,B".
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = facturaPendiente.UUID.ToString
                                    Else
                                        EnviarUUID &= "," & facturaPendiente.UUID.ToString
                                    End If
                                End If
                            End If


                        Case "GUARDATA"
                            If hasgmaestra Then
                                Dim gmaestraInfo As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = gMaestraBAL.GetEntityObjectsByUUID(facturaPendiente.UUID, GuardataConnectionString)
                                If gmaestraInfo IsNot Nothing Then
                                    facturaPendiente.TipoComprobante = gmaestraInfo.TipoComprobante.ToString.Substring(0, 1).ToUpper()
                                    facturaPendiente.FechaEmision = gmaestraInfo.FechaFacturacion
                                    facturaPendiente.RFCEmisor = gmaestraInfo.RFCEmisor
                                    facturaPendiente.RFCReceptor = gmaestraInfo.RFCReceptor
                                    facturaPendiente.FolioNumber = gmaestraInfo.Folio
                                    facturaPendiente.FolioSerie = gmaestraInfo.Serie
                                    facturaPendiente.Total = gmaestraInfo.Total
                                    facturaPendiente.ComprobanteId = 0
                                    facturaPendiente.ComprobanteBookId = 0

                                    facturaPendiente.OperacionId = 0
                                    facturaPendiente.OperacionBookId = 0
                                    facturaPendiente.EmisorRazonSocial = gmaestraInfo.RazonSocialEmisor
                                    facturaPendiente.ReceptorRazonSocial = gmaestraInfo.RazonSocialReceptor

                                    Dim affectedRows As Integer = CancelacionesBAL.Save(facturaPendiente)

                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = facturaPendiente.UUID.ToString
                                    Else
                                        EnviarUUID &= "," & facturaPendiente.UUID.ToString
                                    End If
                                End If
                            End If


                        Case "VALIDANET"
                            If HasInvoices Then
                                Dim CFDInfo As CLS_ComprobanteInfo = ReceivedComproBAL.GetComprobante(facturaPendiente.UUID)
                                If CFDInfo IsNot Nothing Then
                                    ' The operation type is converted to a TypeCFD value, and the
                                    ' first letter of that value's name becomes TipoComprobante.
                                    facturaPendiente.TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(CFDInfo.OperationType), TypeCFD).ToString().Substring(0, 1)
                                    facturaPendiente.FechaEmision = CFDInfo.InvoiceDate
                                    facturaPendiente.RFCEmisor = CStr(CFDInfo.EmisorRFC)
                                    facturaPendiente.RFCReceptor = CFDInfo.ReceptorRfc
                                    facturaPendiente.FolioNumber = CFDInfo.FolioNumber
                                    facturaPendiente.FolioSerie = CFDInfo.FolioSeries
                                    facturaPendiente.Total = CFDInfo.Total
                                    ' Unlike the gMaestra sources, an eBook comprobante supplies
                                    ' its real comprobante and operation ids, so those are stored.
                                    facturaPendiente.ComprobanteId = CFDInfo.Id
                                    facturaPendiente.ComprobanteBookId = CFDInfo.ComprobanteBookId

                                    facturaPendiente.OperacionId = CFDInfo.OperationId
                                    facturaPendiente.OperacionBookId = CFDInfo.OperationBookId
                                    facturaPendiente.EmisorRazonSocial = CStr(CFDInfo.EmisorName)
                                    facturaPendiente.ReceptorRazonSocial = CFDInfo.ReceptorName

                                    Dim affectedRows As Integer = CancelacionesBAL.Save(facturaPendiente)

                                Else

                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = facturaPendiente.UUID.ToString
                                    Else
                                        EnviarUUID &= "," & facturaPendiente.UUID.ToString
                                    End If
                                End If
                            End If

                    End Select


                Next
                ' The list is handed to ProjectandUUIDs under the current Project only when it is
                ' non-empty, ContAuto is zero and pending cancellations exist. The field is then
                ' cleared. If any condition fails, EnviarUUID keeps its text and later calls keep
                ' appending to it.
                If Not String.IsNullOrEmpty(EnviarUUID) And ContAuto = 0 And cancelacionesDT.Rows.Count > 0 Then
                    ' Project becomes a key in ProjectandUUIDs, so a second hand-off for the same
                    ' Project in one collection throws. The catch block reports that as an
                    ' AutoCompletarInformacionComprobantes error.
                    ProjectandUUIDs.Add(Project, EnviarUUID)
                    EnviarUUID = String.Empty
                End If
            End If

        Catch ex As Exception
            Throw New Exception($"AutoCompletarInformacionComprobantes: {ex.Message}")
        End Try


    End Sub

    ''' <summary>
    ''' Returns the last-verification value from the cancellation business layer and prefixes any
    ''' error message with the method name.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Return New CLS_FacturasCancelacion_BAL().GetLastVerify()
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" + ex.Message)
        End Try
    End Function


#End Region

End Class
