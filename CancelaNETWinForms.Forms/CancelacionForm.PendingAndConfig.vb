' Loads, checks and refreshes pending CFDI cancellations for one or more configured projects, each
' identified by an RFC and a project id. A hidden browser moves through the SAT portal as a state
' machine kept in a shared step value: after login it opens the cancellation query page, reads the
' pending items, logs out and then stores them. LoadPendientes switches the global database
' settings to each project in turn, gathers header and detail tables, cleans them and reports
' progress and results to the form through callback events. LoadXMLConfig must run first, because
' the RFC-to-project list it builds drives both the connection switching and the single-invoice
' status check.
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports System.Threading

Partial Public Class CancelacionForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "CONSULTAR CANCELACIONES PENDIENTES"

    ''' <summary>
    ''' Each DocumentCompleted of the hidden browser advances one step of the shared CurrentStep
    ''' state machine. LoginOK opens the cancellation query page, ConsultandoCancelacionesPendientes
    ''' reads it and starts the logout, and Descargando stores what was read. The new step is set
    ''' right after Navigate, so the next page load raises this handler again and finds the updated
    ''' step.
    ''' </summary>
    Private Sub SATWebBrowser_DocumentCompleted2(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs) Handles SatBrowserHide.DocumentCompleted
        Try
            If SatBrowserHide.Document Is Nothing Then
                Exit Sub
            End If

            ' Landing on either login page means the session was lost. The Descargando step is let
            ' through, since it follows the logout navigation.
            If SatBrowserHide.Url.ToString().Contains("https://cfdiau.sat.gob.mx/nidp/lofc.jsp") Or
                SatBrowserHide.Url.ToString().Contains("https://cfdiau.sat.gob.mx/nidp/wsfed/ep?id=SATUPCFDiCon") Then
                If AuditaNET.Classes.CLS_SATProcess.CurrentStep <> AuditaNET.Classes.CLS_SATProcess.SATStep.Descargando Then
                    Throw New Exception("La sesión con el SAT expiró, el SAT no respondió.")
                End If
            End If

            Select Case AuditaNET.Classes.CLS_SATProcess.CurrentStep
                Case AuditaNET.Classes.CLS_SATProcess.SATStep.LoginOK
                    ' Only the portal's root link starts the query; any other CurrentLink leaves
                    ' the step at LoginOK and nothing happens.
                    If AuditaNET.Classes.CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaCancelacion.aspx")
                        AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.ConsultandoCancelacionesPendientes
                        If Not splash.IsSplashFormVisible Then
                            splash.ShowWaitForm()
                        End If
                        LOG("consulta las cancelaciones pendientes")
                    End If
                Case AuditaNET.Classes.CLS_SATProcess.SATStep.ConsultandoCancelacionesPendientes
                    Dim SatProcess = New CancelaNETWinForms.Classes.CLS_SATProcess
                    LOG("antes de obtener las cancelaciones pendientes")
                    ' The result is kept in a form field so that the Descargando pass, which runs
                    ' after the logout page loads, can save it.
                    dtCancelacionesPendientes = SatProcess.GetCancelacionesPendientes(SatBrowserHide, SATProgress)
                    ' Logout is requested before the step changes; its page load is what triggers
                    ' the save branch.
                    SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/logout.aspx?salir=y")
                    LOG("DESPUES de obtener las cancelaciones pendientes")
                    AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.Descargando

                Case AuditaNET.Classes.CLS_SATProcess.SATStep.Descargando
                    Dim CancelacionesBal = New CLS_ComprobantesACancelar_BAL
                    LOG("antes de actualizar la informacion")
                    ' Saves the rows read in the previous step. dtCancelacionesPendientes is only
                    ' filled in the ConsultandoCancelacionesPendientes pass.
                    CancelacionesBal.ActualizaCancelacionesPendientes(dtCancelacionesPendientes)
                    LOG("despues de actualizar la informacion")

                    ' Automatic runs and isWSC runs close the form once the data is saved;
                    ' interactive runs leave it open.
                    If ProcessAuto Then
                        Me.Close()
                    ElseIf isWSC Then
                        LOG("antes de cerrar")
                        Me.Close()
                    End If

                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
            End Select
        Catch ex As Exception
            ' In automatic mode the error is logged through BitProcessAutomatic and the form
            ' closes. Otherwise the step becomes MError, which no Case handles, so later page
            ' loads do nothing in this handler.
            If ProcessAuto Then
                BitProcessAutomatic(String.Concat("Ocurrio un error: ", " SATWebBrowser_DocumentCompleted2:" & ex.Message))
                Me.Close()
            Else
                AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.MError
                MessageBox.Show(String.Format("SATWebBrowser_DocumentCompleted2: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Finally
            If splash.IsSplashFormVisible Then
                splash.CloseWaitForm()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the current cancellation status of exactly one selected invoice and saves that status
    ''' on the stored invoice.
    ''' </summary>
    Private Sub StatusBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles StatusBarButtonItem.ItemClick

        ' bEnableEvents guards against re-entry. It is cleared here and restored only in Finally,
        ' so every Exit Sub inside the Try still re-enables events.
        If bEnableEvents = False Then
            Exit Sub
        End If
        bEnableEvents = False

        Try

            Dim SelectedFilas = New List(Of Integer)
            Dim FilaActual As Integer
            Dim RfcReceptor As String
            Dim FacturaInfo As CLS_FacturasCancelacion_Info
            '''''----------Selección de facturas
            For Each i As Integer In FacturasGridView.GetSelectedRows()
                ' In a grouped grid, group rows can be selected but are not invoices, so they are
                ' skipped.
                If Not FacturasGridView.IsGroupRow(i) Then
                    SelectedFilas.Add(i)
                End If
            Next

            If SelectedFilas.Count <= 0 Then
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If SelectedFilas.Count > 1 Then
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show("Debe seleccionar solo un comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            FilaActual = SelectedFilas(0)
            ' For sent cancellations the company's RFC is the issuer column, otherwise the
            ' receiver column; that RFC selects the project whose database holds the invoice.
            RfcReceptor = FacturasGridView.GetRowCellValue(FilaActual, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviadas, "RFCEmisor", "RFCReceptor").ToUpper)
            ' Must run before the BAL lookup because it rewrites the global connection settings.
            ' An RFC with no configured project throws, and the Catch shows that as a message.
            ChangeConfig99ConnectionByRFC(RfcReceptor)

            ' The row's NUM_DOC is the key used to load the stored invoice.
            FacturaInfo = New CLS_FacturasCancelacion_BAL().GetEntityObject(FacturasGridView.GetRowCellValue(FilaActual, "NUM_DOC".ToUpper))
            If FacturaInfo Is Nothing Then
                MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If String.IsNullOrWhiteSpace(FacturaInfo.RFCEmisor) OrElse
                    String.IsNullOrWhiteSpace(FacturaInfo.RFCReceptor) OrElse
                    String.IsNullOrWhiteSpace(FacturaInfo.UUID) Then
                MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Using sp = New SplashScreenManager(Me.ParentForm, GetType(WaitForm1), False, False)
                sp.ShowWaitForm()
                sp.SetWaitFormCaption("Espere un momento...")
                sp.SetWaitFormDescription("Consultando estatus de comprobante")

                ' When this returns Nothing, the stored invoice is left unchanged and only a
                ' message is shown.
                Dim Status As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(FacturaInfo.RFCEmisor, FacturaInfo.RFCReceptor, FacturaInfo.Total, FacturaInfo.UUID)
                Dim Bal = New CLS_FacturasCancelacion_BAL
                If Status IsNot Nothing Then
                    ' The text status is converted to its enum before the invoice is saved.
                    FacturaInfo.EstatusCancelacion = CLS_CancelacionCFDI.GetEnumEstatusCancelacion(Status.EstatusCancelacion)
                    Bal.Save(FacturaInfo)
                End If
                sp.CloseWaitForm()

                If Status Is Nothing Then
                    MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    With Status
                        ' {0} is CR+LF, so each field appears on its own line.
                        MessageBox.Show(
                        String.Format("RfcEmisor: {1}{0}RfcReceptor: {2}{0}Total: {3}{0}UUID: {4}{0}CodigoEstatus: {5}{0}Estado: {6}{0}EsCancelable: {7}{0}EstatusCancelacion: {8}", vbCr & vbLf, .RfcEmisor, .RfcReceptor, .Total, .UUID, .CodigoEstatus, .Estado, .EsCancelable, .EstatusCancelacion),
                        "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End With
                End If

            End Using


        Catch ex As Exception
            MessageBox.Show(String.Format("StatusBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            bEnableEvents = True
        End Try

    End Sub

    ''' <summary>
    ''' Removes rows whose UUID matches either of the two fixed values. This happens only when the
    ''' global CFDIEnProduccion flag is set; otherwise the table is returned untouched. Errors are
    ''' rethrown with the method name as a prefix.
    ''' </summary>
    Public Sub DeleteTestUuids(ByRef table As DataTable)
        Try
            If Not LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion Then
                Exit Sub
            End If

            'UUID DE PRUEBA
            Dim UUID_PRUEBA1 As String = "8B282DA9-BEDC-4BAF-A8EE-16F8C7225D12"
            Dim UUID_PRUEBA2 As String = "4CC43373-BC4A-4F5C-97D9-31934EBE63C0"
            Dim Selector = $"UUID = '{UUID_PRUEBA1}' OR UUID = '{UUID_PRUEBA2}'"
            ' Select returns an array snapshot, so removing rows from the table while looping over
            ' it does not disturb the loop.
            For Each row As DataRow In table.Select(Selector)
                table.Rows.Remove(row)
            Next
        Catch ex As Exception
            Throw New Exception($"DeleteTestUuids:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Among rows whose ESTATUSCANCELACION differs from CONSTAuth, keeps at most one row per UUID.
    ''' It drops any such row whose UUID also appears on a row with the CONSTAuth value, and rows
    ''' with that value stay. Example: UUID A on NUM_DOC 10 and 12, neither with status 6: 12 is
    ''' kept and 10 removed.
    ''' </summary>
    Public Sub DeleteDuplicateInfo(ByRef table As DataTable)
        Try

            '-------------Elimina las cancelaciones ya cargadas
            Dim CONSTAuth As Integer = 6
            ' The number is compared as a quoted string literal in the filter expression.
            Dim Selector = $"ESTATUSCANCELACION = '{CONSTAuth}'"
            Dim FilasARemover = table.Select(Selector)
            Dim UUIDRemovidas As New List(Of String)
            For Each row As DataRow In FilasARemover
                UUIDRemovidas.Add(row("UUID").ToString)
            Next

            '--------------Elimina comprobantes con UUID duplicado y con status diferente
            Selector = $"ESTATUSCANCELACION <> '{CONSTAuth}'"
            Dim Order = "UUID, NUM_DOC DESC"
            ' Sorting by UUID and then NUM_DOC descending makes the first row met for each UUID
            ' the one with the highest NUM_DOC, and that is the row kept.
            Dim DataRows As DataRow() = table.Select(Selector, Order)
            Dim UUIDDuplicatedList As New List(Of String)
            For Each row As DataRow In DataRows
                Dim UUID As String = row("UUID").ToString
                ' A later row is removed either because its UUID was already kept or because it
                ' belongs to the CONSTAuth group collected above.
                If UUIDRemovidas.Contains(UUID) OrElse UUIDDuplicatedList.Contains(UUID) Then
                    table.Rows.Remove(row)
                Else
                    UUIDDuplicatedList.Add(UUID)
                End If
            Next

        Catch ex As Exception
            Throw New Exception($"DeleteDuplicateInfo:{ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Performs the full pending load and talks to the form only through Callback events.
    ''' HIDELOADING fires in Finally, so the loading indicator closes even after an error.
    ''' OnlyInProcess is passed only to the full pending query.
    ''' </summary>
    Public Sub LoadPendientes(Optional OnlyInProcess As Boolean = False)
        Dim Ds As New DataSet()

        Try

            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING"})
            Dim dtHeaderAll = New DataTable()
            Dim dtDetailsAll = New DataTable()

            ' Projects are processed one at a time because each iteration rewrites the global
            ' connection settings before creating its BAL.
            For Each _Project As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig

                ChangeConfig99Connection(_Project.ProjectId)
                Dim BalCancels = New CLS_FacturasCancelacion_BAL
                Dim DtHeader As DataTable = Nothing

                ' The full pending query runs when new data is flagged or no UUIDs have been
                ' loaded. Otherwise only the UUIDs recorded for this project's RFC are fetched,
                ' and a project with no such entry adds nothing.
                If ExistNewDataCanc OrElse LoadedUUIDsDictionary Is Nothing OrElse LoadedUUIDsDictionary.Count <= 0 Then
                    DtHeader = BalCancels.GetCancelacionesPendientes(TipoPendiente, OnlyInProcess)
                Else
                    If LoadedUUIDsDictionary.ContainsKey(_Project.RFC) AndAlso
                            LoadedUUIDsDictionary(_Project.RFC) IsNot Nothing AndAlso
                            LoadedUUIDsDictionary(_Project.RFC).Count > 0 Then

                        DtHeader = BalCancels.GetCancelaciones(LoadedUUIDsDictionary(_Project.RFC))
                    End If
                End If

                If Not DtHeader Is Nothing Then
                    '----------ESTATUS---------
                    If Not DtHeader.Columns.Contains("ESTATUS") Then
                        DtHeader.Columns.Add("ESTATUS", GetType(String))
                    End If

                    '----------MENSAJE---------
                    If Not DtHeader.Columns.Contains("MENSAJE") Then
                        DtHeader.Columns.Add("MENSAJE", GetType(String))
                    End If

                    If Not DtHeader.Columns.Contains("CFDIENPRODUCCION") Then
                        DtHeader.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))
                    End If

                    If Not DtHeader.Columns.Contains("TIEMPORESTANTE") Then
                        DtHeader.Columns.Add("TIEMPORESTANTE", GetType(String))
                    End If

                    'Listado UUIDS, NUM_DOC
                    Dim ListaNUM_DOCS = New List(Of Integer)

                    '-------------ORDINAL DE UUID
                    Dim UUIDIndex As Int32 = DtHeader.Columns("UUID").Ordinal
                    Dim val = UUIDIndex.ToString

                    '-------ELIMINAR UUID DE PRUEBA----------
                    DeleteTestUuids(DtHeader)

                    '-------Eliminar info duplicada----
                    DeleteDuplicateInfo(DtHeader)

                    '----------ESTATUS y CFDIENPRODUCCION---------
                    Dim ConfigInfo = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                    If Not ConfigInfo.CFDIEnProduccion Then
                        Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWCOLUMN"})
                    End If

                    Dim index As Integer = 0
                    For Each row As DataRow In DtHeader.Rows

                        ' The percentage uses a denominator of at least 1. For example, the third
                        ' of four rows gives 100*3/4 = 75.
                        Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento",
                                           .MssgDet = $"Procesando {index + 1} de {DtHeader.Rows.Count}",
                                           .IntValue = 100 * (index + 1) / Math.Max(1, DtHeader.Rows.Count)})

                        ' Distinct, non-null NUM_DOC values are collected for the single details
                        ' query below.
                        If Not IsDBNull(row("NUM_DOC".ToUpper)) AndAlso Not ListaNUM_DOCS.Contains(row("NUM_DOC".ToUpper)) Then
                            ListaNUM_DOCS.Add(row("NUM_DOC".ToUpper))
                        End If

                        ' The stored status code is turned into text for the ESTATUS column.
                        Dim strEstatus As String = CLS_CancelacionCFDI.GetEstatusCancelacion(row("EstatusCancelacion".ToUpper))
                        row("ESTATUS") = strEstatus


                        row("CFDIENPRODUCCION") = ConfigInfo.CFDIEnProduccion
                        index += 1
                    Next

                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS", .MssgGral = $"Finalizado con {_Project.RFC}", .MssgDet = $"Recupeados {index} de {DtHeader.Rows.Count}", .IntValue = 100})

                    '-----------CONCATENAR EN LA TABLA GRAL----------------
                    dtHeaderAll.Merge(DtHeader)

                    ' Details are fetched only for this project's NUM_DOCs while its connection is
                    ' still active, then merged like the headers; a Nothing result is skipped.
                    Dim DtDetail = BalCancels.GetCancelacionesDetails(ListaNUM_DOCS)
                    If Not DtDetail Is Nothing Then
                        dtDetailsAll.Merge(DtDetail)
                    End If

                End If
            Next

            ' These table names are how the DataSet entries are looked up below.
            dtHeaderAll.TableName = "Header"
            dtDetailsAll.TableName = "Details"

            Ds.Tables.Add(dtHeaderAll)
            Ds.Tables.Add(dtDetailsAll)

            ' Each header column with no matching grid column gets a new hidden column. That
            ' column is handed to the form through ADDCOLUMN instead of being added here.
            For Each column As DataColumn In Ds.Tables("Header").Columns
                Dim ColumnGrid = FacturasGridView.Columns.ColumnByFieldName(column.ColumnName)
                If ColumnGrid Is Nothing Then
                    Dim NewColumn As New DevExpress.XtraGrid.Columns.GridColumn()
                    NewColumn.FieldName = column.ColumnName
                    NewColumn.Caption = column.Caption

                    'Ocultar las columnas agregadas
                    NewColumn.Visible = False
                    Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ADDCOLUMN",
                           .Obj = NewColumn})
                End If
            Next

            ' The form receives the header table object itself.
            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWFORM",
                           .Obj = Ds.Tables("Header")})

            '-----Reemplaza palabras cortas del Status


            For Each row As DataRow In Ds.Tables("Header").Rows
                ' Shortens status texts after SHOWFORM, working on the same rows. Texts containing
                ' SIN or CON anywhere are left as they are. Otherwise the first match among RECHA,
                ' ACEPTA and PROCESO replaces the whole text, and any other text stays. Example:
                ' "EN PROCESO" becomes "En proceso".
                Dim strStatus As String = row("ESTATUS").ToString
                If Not strStatus.ToUpper.Contains("SIN") AndAlso Not strStatus.ToUpper.Contains("CON") Then
                    If strStatus.ToUpper.Contains("RECHA") Then
                        row("ESTATUS") = "Rechazado"
                    ElseIf strStatus.ToUpper.Contains("ACEPTA") Then
                        row("ESTATUS") = "Aceptado"
                    ElseIf strStatus.ToUpper.Contains("PROCESO") Then
                        row("ESTATUS") = "En proceso"
                    End If
                End If
            Next

        Catch ex As Exception
            ' Errors are not rethrown; they reach the form as an ERROR event with the method name
            ' as a prefix.
            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR",
                           .StrValue = String.Format("LoadPendientes: {0}", ex.Message)})
        Finally
            Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "HIDELOADING"})
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Builds the RFC-to-project list used by the rest of this file and throws when no company
    ''' information exists.
    ''' </summary>
    Public Sub LoadXMLConfig()
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info()
        Dim CompanyInfo As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo
        If CompanyInfo Is Nothing Then
            Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        End If

        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        ' A default entry with the company RFC and the current ProjectCode is set before
        ' LoadOrSaveFromFile. The file name includes the project code, and the object returned
        ' replaces this instance.
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {.RFC = CompanyInfo.Rfc, .ProjectId = CInt(LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode)})
        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile($"CancelacionConfig_{LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode}.xml")

        ' With one entry or none, the list is reset to exactly the company entry, so a
        ' single-project setup always follows the current company RFC and project code.
        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {.RFC = CompanyInfo.Rfc, .ProjectId = CInt(LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode)})
        End If

        ' When several projects are configured, GeneralConfig.Attemps is forced to 0.
        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If
    End Sub

    ''' <summary>
    ''' Points the global CONFIG at the given project. It returns True only when a project with Id
    ''' &gt; 0 is found. A ProjectId of 0 or less, a missing project, or any exception (caught by
    ''' the empty Catch) returns False.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Try
            If ProjectId > 0 Then

                Dim LicenseProxy = New CLS_LicenseServiceProxy()
                LicenseProxy.LicenseServiceActive()

                Dim ProjectDb = New CLS_Project
                ' The local project table is checked first, and the license service is used only
                ' when that lookup returns Nothing.
                Dim ProjectInfo As CLS_ProjectInfo = ProjectDb.GetProjectFromSys(ProjectId)
                If ProjectInfo Is Nothing Then
                    ProjectInfo = LicenseProxy.GetProject(ProjectId)
                End If

                Dim _CREATE_CONFIG_FILE = String.Empty
                If Not ProjectInfo Is Nothing AndAlso ProjectInfo.Id > 0 Then
                    ' These are process-wide settings, so code that reads CONFIG after this call
                    ' uses this project's servers and credentials.
                    With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                        .DbEstuder = ProjectInfo.EstuderDatabase
                        .DbPass = ProjectInfo.PasswordDatabase
                        .DbSystem = ProjectInfo.EbookDatabase
                        .ProjectName = ProjectInfo.ConfigurationName
                        .Server = ProjectInfo.EbookServer
                        .ServerEstuder = ProjectInfo.EstuderServer
                        .ServerPassword = ProjectInfo.PasswordServer
                        .Username = ProjectInfo.EbookUser
                        .UsernameEstuder = ProjectInfo.EstuderUser
                        .UsernamePassword = ProjectInfo.PasswordUser
                        .Password = ProjectInfo.EbookPassword
                        .PasswordEstuder = ProjectInfo.EstuderPassword
                        .PasswordPassword = ProjectInfo.PasswordPassword
                        .LicenseCode = ProjectInfo.IdSerial.ToString
                        .ProjectCode = ProjectInfo.Id
                        .LicenseObjectId = ProjectInfo.LicenseObjectId
                        .LicenseSerial = ProjectInfo.LicenseSerial
                        .SystemConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)
                        .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.EstuderServer, ProjectInfo.EstuderUser, ProjectInfo.EstuderPassword, ProjectInfo.EstuderDatabase)
                        .PassConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.PasswordServer, ProjectInfo.PasswordUser, ProjectInfo.PasswordPassword, ProjectInfo.PasswordDatabase)
                        ' The legacy names are aliases: CONN_STRING_SIST takes the Estuder string,
                        ' CONN_STRING_PASS the password string and CONN_STRING_BOOK the system
                        ' string.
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

    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        ' The RFC must match exactly. When there is no match, the error text depends on whether
        ' several projects or a single one are configured.
        Dim _ProjectConfig As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        If _ProjectConfig Is Nothing Then
            If (CancelacionConfigInfo.ProjectsConfig.Count > 1) Then
                Throw New Exception($"No se encuentra el proyecto configurado con el RFC: {RFC}, revisar el XML de configuración del monitor.")
            Else
                Throw New Exception($"El comprobante con el RFCReceptor: {RFC} no corresponde a la compañia configurada.")
            End If
        Else
            ChangeConfig99Connection(_ProjectConfig.ProjectId)
        End If
    End Sub

    ''' <summary>
    ''' Attaches new invoice helper objects to the given cancellation BAL.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim InvoiceFunctions As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Invoices
        Dim Interface2Guardata As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Interface2Guardata
        CancelacionBAL.InvoiceFunctions = InvoiceFunctions
        CancelacionBAL.Interface2Guardata = Interface2Guardata
    End Sub

    Private Function GetProjectId(RFC As String) As Integer
        ' Returns the ProjectId of the first configured entry whose RFC matches exactly.
        Dim _ProjectConfig As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        Return _ProjectConfig.ProjectId
    End Function


End Class
