' Loads pending CFDI cancellations into the invoices grid, drives a hidden browser through the SAT
' portal to fetch pending cancellations, and switches the shared global database settings between
' the projects listed in the cancellation configuration. LoadXMLConfig must run first, since it
' fills CancelacionConfigInfo, whose project list feeds LoadPendientes and the RFC-based
' connection switching. LoadPendientes reports every visual change through Callback.FireEvent
' steps (SHOWLOADING, PROGRESS, ADDCOLUMN, SHOWFORM, ERROR, HIDELOADING). The toolbar handlers
' share the bEnableEvents flag, and the browser handler advances the static
' CLS_SATProcess.CurrentStep by one stage per completed page.
Imports LORVAVEX
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports AuditaNET.Classes
Imports DevExpress.XtraSplashScreen

Partial Public Class CancelacionFacturasForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Properties"

#End Region

#Region "Metodos"
    ''' <summary>
    ''' bEnableEvents acts as a reentrancy guard shared with the other toolbar handlers: it is
    ''' cleared on entry and restored in Finally, so a click that arrives while it is False does
    ''' nothing.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False

            Me.Cursor = Cursors.WaitCursor

            Try

                ' Export is silently skipped when the grid has no bound data source.
                If FacturasGridControl IsNot Nothing AndAlso FacturasGridControl.DataSource IsNot Nothing Then
                    LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(FacturasGridControl)
                End If

            Catch ex As Exception
                ' Errors are shown as a warning and not rethrown; the cursor and the flag are
                ' still reset in Finally.
                MessageBox.Show(String.Format("ExportarExcelBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub CancelacionFacturasForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Guardamos el Layout
        Try
            ' The layout is keyed by the form name and TipoPendiente, and any failure is swallowed
            ' so that closing the form never fails.
            Dim Layout As New CLS_xtraGridControl
            Layout.SaveDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' On first display, each queued project/UUID pair is forwarded to AuditaNET only when the
    ''' configured data source is AUDITANET (compared upper-cased). The queue is cleared whatever
    ''' the data source is, so the pairs are not sent again, and then the table is refreshed with
    ''' ContAuto set to 1. An empty queue does nothing.
    ''' </summary>
    Private Sub CancelacionFacturasForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        'Enviamos los UUID a AuditaNET por proyecto
        If ProjectandUUIDs.Count > 0 Then

            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                For Each UUID As KeyValuePair(Of String, String) In ProjectandUUIDs
                    EnviarUUIDAuditaNEt(UUID.Key, UUID.Value)
                Next
            End If

            ProjectandUUIDs.Clear()

            ContAuto = 1
            ActualizarTabla()

        End If
    End Sub

    ''' <summary>
    ''' Each DocumentCompleted advances the step kept in CLS_SATProcess.CurrentStep. At Login, once
    ''' the current link is the portal root, it navigates to the cancellation query page and moves
    ''' to RecuperandoPendientes. The next completion reads the pending cancellations, navigates to
    ''' logout and moves to Finish. The logout page's completion then saves the data.
    ''' </summary>
    Private Sub SATWebBrowser_DocumentCompleted2(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles SatBrowserHide.DocumentCompleted
        Try
            ' With no document there is nothing to inspect; the Finally block below still runs on
            ' this Exit Sub.
            If SatBrowserHide.Document Is Nothing Then
                Exit Sub
            Else
                ' Reaching the portal's login or federation pages before Finish is treated as an
                ' expired session. Throwing sends control to the Catch, which closes the form in
                ' automatic mode and otherwise sets the Error step.
                If SatBrowserHide.Url.ToString.Contains("https://cfdiau.sat.gob.mx/nidp/lofc.jsp") Or SatBrowserHide.Url.ToString.Contains("https://cfdiau.sat.gob.mx/nidp/wsfed/ep?id=SATUPCFDiCon") Then
                    If CLS_SATProcess.CurrentStep <> CLS_SATProcess.SATStep.Finish Then
                        Throw New Exception("La sesión con el SAT expiró, el SAT no respondió.")
                    End If
                End If
            End If

            Select Case CLS_SATProcess.CurrentStep
                Case CLS_SATProcess.SATStep.Login
                    ' At Login, completions for any other page do nothing and wait for the next
                    ' DocumentCompleted.
                    If CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaCancelacion.aspx")
                        CLS_SATProcess.CurrentStep = CLS_SATProcess.SATStep.RecuperandoPendientes
                        If Not splash.IsSplashFormVisible Then
                            splash.ShowWaitForm()
                        End If
                        LOG("consulta las cancelaciones pendientes")
                    End If

                Case CLS_SATProcess.SATStep.RecuperandoPendientes
                    Dim SATProcess As New CancelaNETWinForms.Classes.CLS_SATProcess

                    LOG("antes de obtener las cancelaciones pendientes")
                    ' dtCancelacionesPendientes is a form-level field, so the table lasts until
                    ' the Finish step runs on a later DocumentCompleted.
                    dtCancelacionesPendientes = SATProcess.GetCancelacionesPendientes(SatBrowserHide, SATProgress)

                    ' The Finish branch is handled on the completion raised by this logout
                    ' navigation.
                    SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/logout.aspx?salir=y")
                    LOG("DESPUES de obtener las cancelaciones pendientes")
                    CLS_SATProcess.CurrentStep = CLS_SATProcess.SATStep.Finish
                Case CLS_SATProcess.SATStep.Finish
                    Dim CancelacionesPendietesBAL As New LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer.CLS_ComprobantesACancelar_BAL

                    LOG("antes de actualizar la informacion")
                    ' The pending cancellations read from the portal are written through the
                    ' business layer; any failure goes to the Catch.
                    CancelacionesPendietesBAL.ActualizaCancelacionesPendientes(dtCancelacionesPendientes)

                    LOG("despues de actualizar la informacion")
                    ' In interactive mode the form stays open after Finish; only automatic or
                    ' web-service runs close it here.
                    If ProcessAuto Then
                        Me.Close()
                    ElseIf IsWebServiceClient Then
                        LOG("antes de cerrar")
                        Me.Close()
                    End If
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
            End Select
        Catch ex As Exception
            ' Automatic runs log the error through BitProcessAutomatic and close without a dialog.
            ' Interactive runs set the Error step, and since no Case handles Error, later page
            ' loads do not advance the workflow.
            If ProcessAuto Then
                BitProcessAutomatic("Ocurrio un error:  SATWebBrowser_DocumentCompleted2:" + ex.Message)
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                Me.Close()
            Else
                CLS_SATProcess.CurrentStep = CLS_SATProcess.SATStep.Error
                MessageBox.Show(String.Format("SATWebBrowser_DocumentCompleted2: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            ' This also runs on the early Exit Sub and after an exception. The wait form stays
            ' open only while the pending cancellations are being retrieved.
            If splash.IsSplashFormVisible AndAlso CLS_SATProcess.CurrentStep <> CLS_SATProcess.SATStep.RecuperandoPendientes Then
                splash.CloseWaitForm()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Shows the live SAT status of exactly one selected invoice. Group rows are filtered out, so
    ''' selecting a group header does not count as a selection.
    ''' </summary>
    Private Sub StatusBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles StatusBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False

            Try

                Dim lstRows As New Generic.List(Of Integer)

                For Each SelectedHandle As Integer In FacturasGridView.GetSelectedRows
                    If FacturasGridView.IsGroupRow(SelectedHandle) Then Continue For

                    lstRows.Add(SelectedHandle)
                Next

                ' An Exit Sub inside the Try still runs the Finally block, so bEnableEvents is
                ' restored on every early return.
                If lstRows.Count <= 0 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lstRows.Count > 1 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo un comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim RowHandle As Integer = lstRows(0)

                ' The RFC column depends on the pending type: the emitter RFC for emitted
                ' invoices, otherwise the receiver RFC. That RFC picks the project whose
                ' connection becomes active before the invoice is looked up. Field names are
                ' upper-cased to match the grid's column names.
                Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, "RFCEmisor", "RFCReceptor").ToUpper))
                ' Throws when the RFC matches no configured project; the Catch below shows the
                ' message.
                ChangeConfig99ConnectionByRFC(RFC)

                ' The invoice is read by NUM_DOC from the project database that was just switched
                ' in.
                Dim Comprobante As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetEntityObject(FacturasGridView.GetRowCellValue(RowHandle, "NUM_DOC".ToUpper))
                If Comprobante Is Nothing Then
                    MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' The status query is skipped unless the emitter RFC, the receiver RFC and the
                ' UUID are all non-blank.
                If String.IsNullOrWhiteSpace(Comprobante.RFCEmisor) OrElse String.IsNullOrWhiteSpace(Comprobante.RFCReceptor) OrElse String.IsNullOrWhiteSpace(Comprobante.UUID) Then
                    MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' A separate SplashScreenManager is used here and disposed by Using, apart from
                ' the form's splash field.
                Using _SS_ As New SplashScreenManager(Me.ParentForm, GetType(WaitForm1), False, False)
                    _SS_.ShowWaitForm()
                    _SS_.SetWaitFormCaption("Espere un momento...")
                    _SS_.SetWaitFormDescription("Consultando estatus de comprobante")
                    Dim CfdiStatus As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(Comprobante.RFCEmisor, Comprobante.RFCReceptor, Comprobante.Total, Comprobante.UUID)
                    _SS_.CloseWaitForm()

                    If CfdiStatus Is Nothing Then
                        MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        With CfdiStatus
                            ' Placeholder {0} is vbCrLf, so each status field appears on its own
                            ' line of the dialog.
                            MessageBox.Show([String].Format("RfcEmisor: {1}{0}RfcReceptor: {2}{0}Total: {3}{0}UUID: {4}{0}CodigoEstatus: {5}{0}Estado: {6}{0}EsCancelable: {7}{0}EstatusCancelacion: {8}", vbCrLf, .RfcEmisor, .RfcReceptor, .Total, .UUID, .CodigoEstatus, .Estado, .EsCancelable, .EstatusCancelacion), "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End With
                    End If
                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("StatusBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                bEnableEvents = True
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Builds one header table and one detail table across all configured projects. For each
    ''' project it switches the global connection, queries its rows, fills derived columns, merges
    ''' the results, links header and detail rows by UUID, and hands the header table to the form
    ''' through callbacks. Any error is reported as an ERROR step instead of being thrown.
    ''' </summary>
    Public Sub LoadPendientes(Optional ByVal OnlyInProcess As Boolean = False)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})
            Dim ds As New DataSet
            Dim dtHead As New DataTable
            Dim dtDetails As New DataTable
            For Each ProjectShortInfo As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(ProjectShortInfo.ProjectId)
                Dim BAL As New CLS_FacturasCancelacion_BAL
                Dim _dt As DataTable = Nothing

                ' With a non-empty dictionary, a project whose RFC is not a key leaves _dt as
                ' Nothing, so that project adds nothing.
                If LoadedUUIDsDictionary Is Nothing OrElse LoadedUUIDsDictionary.Count <= 0 Then
                    'Si es la primera ves o no tenemos lista de UUIDs, entonces recuperar todas las canceladas
                    _dt = BAL.GetCancelacionesPendientes(TipoPendiente, OnlyInProcess)
                ElseIf LoadedUUIDsDictionary.ContainsKey(ProjectShortInfo.RFC) Then
                    'Si tenemos UIID's solo recuperar las canceladas por la sesión del SAT
                    If LoadedUUIDsDictionary(ProjectShortInfo.RFC) Is Nothing OrElse LoadedUUIDsDictionary(ProjectShortInfo.RFC).Count <= 0 Then Continue For

                    _dt = BAL.GetCancelaciones(LoadedUUIDsDictionary(ProjectShortInfo.RFC))
                End If

                If _dt IsNot Nothing Then
                    ' The derived columns are added only when missing, so the assignments below
                    ' work and Merge carries the columns into dtHead.
                    If Not _dt.Columns.Contains("ESTATUS") Then _dt.Columns.Add("ESTATUS", GetType(String))
                    If Not _dt.Columns.Contains("MENSAJE") Then _dt.Columns.Add("MENSAJE", GetType(String))
                    If Not _dt.Columns.Contains("CFDIENPRODUCCION") Then _dt.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))

                    Dim lstRows As New List(Of Integer)
                    Dim index As Integer = _dt.Columns("UUID").Ordinal
                    index.ToString()

                    ' This is loaded inside the project loop after the connection switch. Whenever
                    ' CFDIEnProduccion is False, SHOWCOLUMN is raised, once for each such project.
                    Dim ConfigData As CLS_GeneralConfigInfo = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion
                    If Not ConfigData.CFDIEnProduccion Then
                        Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWCOLUMN"})
                    End If

                    Dim cont As Integer = 0
                    For Each DR As DataRow In _dt.Rows
                        ' The percentage counts the current row. With 4 rows, the first row
                        ' reports 100*1/4 = 25 and the last reports 100. Max(1, ...) keeps the
                        ' divisor at least 1.
                        Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Procesando {0} de {1}", cont + 1, _dt.Rows.Count), .IntValue = 100 * (cont + 1) / System.Math.Max(1, _dt.Rows.Count)})
                        ' Each non-null NUM_DOC is collected once, with duplicates skipped, to
                        ' drive the details query below.
                        If Not IsDBNull(DR("NUM_DOC".ToUpper)) AndAlso Not lstRows.Contains(DR("NUM_DOC".ToUpper)) Then
                            lstRows.Add(DR("NUM_DOC".ToUpper))
                        End If
                        Dim EstatusCancelacion As String
                        ' The raw cancellation status is translated for display. Rows with a blank
                        ' emitter RFC also get a "not in system" message.
                        EstatusCancelacion = CLS_CancelacionCFDI.GetEstatusCancelacion(DR("EstatusCancelacion".ToUpper))
                        DR("ESTATUS") = EstatusCancelacion
                        If String.IsNullOrWhiteSpace(DR("RFCEmisor".ToUpper).ToString) Then
                            DR("MENSAJE") = "^ El comprobante no se encuentra en el sistema."
                        End If
                        DR("CFDIENPRODUCCION") = ConfigData.CFDIEnProduccion
                        cont += 1
                    Next

                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = String.Format("Finalizado con {0}", ProjectShortInfo.RFC), .MssgDet = String.Format("Recupeados {0} de {1}", cont, _dt.Rows.Count), .IntValue = 100})
                    ' Merge appends this project's rows and adds any columns dtHead lacks, so
                    ' dtHead collects the rows of every project.
                    dtHead.Merge(_dt)

                    'Aqui recuperamos los datos faltantes
                    Dim dtDetailsTmp As DataTable = BAL.GetCancelacionesDetails(lstRows)
                    ' Details are merged only when the query returned a table.
                    If dtDetailsTmp IsNot Nothing Then dtDetails.Merge(dtDetailsTmp)
                End If
            Next
            dtHead.TableName = "Header"
            dtDetails.TableName = "Details"

            ds.Tables.Add(dtHead)
            ds.Tables.Add(dtDetails)

            ' createConstraints is False, so details with no matching header UUID, or repeated
            ' header UUIDs, do not raise constraint errors. The relation is added only when both
            ' key columns exist.
            If dtHead.Columns.Contains("UUID") AndAlso dtDetails.Columns.Contains("UUID_") Then
                Dim rel As New DataRelation("FoliosConsumidos", dtHead.Columns("UUID"), dtDetails.Columns("UUID_"), False)
                ds.Relations.Add(rel)
            End If

            For Each col As DataColumn In ds.Tables("Header").Columns
                ' Data columns the grid does not know are sent as hidden columns through
                ' ADDCOLUMN; existing grid columns keep their layout.
                If FacturasGridView.Columns.ColumnByFieldName(col.ColumnName) Is Nothing Then
                    Dim _Col As New DevExpress.XtraGrid.Columns.GridColumn
                    _Col.FieldName = col.ColumnName
                    _Col.Caption = col.Caption
                    _Col.Visible = False
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ADDCOLUMN", .Obj = _Col})
                End If
            Next

            ' The same DataTable object is handed over here, so the status changes below land in
            ' the table the form already received.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWFORM", .Obj = ds.Tables("Header")})
            For Each Column As DataRow In ds.Tables("Header").Rows
                Dim Estatus As String = Column("ESTATUS").ToString
                ' Statuses containing SIN or CON are kept as they are. For example, "CANCELABLE
                ' SIN ACEPTACIÓN" contains SIN and is left alone, while a value containing RECHA
                ' becomes "Rechazado". RECHA is tested before ACEPTA and PROCESO, and a status
                ' matching none of them is left unchanged.
                If Not Estatus.ToUpper.Contains("SIN") AndAlso Not Estatus.ToUpper.Contains("CON") Then
                    If Estatus.ToUpper.Contains("RECHA") Then
                        Column("ESTATUS") = "Rechazado"
                    ElseIf Estatus.ToUpper.Contains("ACEPTA") Then
                        Column("ESTATUS") = "Aceptado"
                    ElseIf Estatus.ToUpper.Contains("PROCESO") Then
                        Column("ESTATUS") = "En proceso"
                    End If
                End If
            Next
        Catch ex As Exception
            ' The error is only reported through the callback. The Finally block always raises
            ' HIDELOADING, which pairs with the SHOWLOADING at the start.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("LoadPendientes: {0}", ex.Message)})
        Finally
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try

    End Sub


    ''' <summary>
    ''' Builds a default configuration with one project (the company RFC and the current
    ''' ProjectCode) and passes it to LoadOrSaveFromFile, whose result replaces it. With one project
    ''' or fewer, the list is reset to that single company project. With several projects,
    ''' GeneralConfig.Attemps is set to 0. A missing company configuration throws.
    ''' </summary>
    Public Sub LoadXMLConfig()
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info()

        Dim Compania As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo()
        If Compania Is Nothing Then Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")

        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = Compania.Rfc, .ProjectId = PROCNASA.GLOBAL.CONFIG.ProjectCode})
        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile($"CancelacionConfig_{ProjectId}.xml")

        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = Compania.Rfc, .ProjectId = PROCNASA.GLOBAL.CONFIG.ProjectCode})
        End If

        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If
    End Sub

    ''' <summary>
    ''' Overwrites the shared PROCNASA.GLOBAL.CONFIG connection settings for the given project and
    ''' returns True only when a project with Id &gt; 0 was resolved. A ProjectId &lt;= 0 or an
    ''' unresolved project returns False without touching the config. Exceptions are swallowed and
    ''' also return False.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Try
            If ProjectId > 0 Then
                Dim LicenseServiceProxy As New CLS_LicenseServiceProxy
                LicenseServiceProxy.LicenseServiceActive()

                ' Intentamos obtener los datos del proyecto del sys_Projects
                Dim CurrentProject As CLS_ProjectInfo = New CLS_Project().GetProjectFromSys(ProjectId)
                ' Falls back to the license service when the project is not found in the local
                ' system table.
                If CurrentProject Is Nothing Then
                    ' Si No los encontramos intentamos obtenerlos de la base de datos del Licenciamiento
                    CurrentProject = LicenseServiceProxy.GetProject(ProjectId)
                End If

                Dim strConnection As String = String.Empty

                If CurrentProject IsNot Nothing AndAlso CurrentProject.Id > 0 Then
                    With PROCNASA.GLOBAL.CONFIG
                        .DbEstuder = CurrentProject.EstuderDatabase
                        .DbPass = CurrentProject.PasswordDatabase
                        .DbSystem = CurrentProject.EbookDatabase
                        .ProjectName = CurrentProject.ConfigurationName
                        .Server = CurrentProject.EbookServer
                        .ServerEstuder = CurrentProject.EstuderServer
                        .ServerPassword = CurrentProject.PasswordServer
                        .Username = CurrentProject.EbookUser
                        .UsernameEstuder = CurrentProject.EstuderUser
                        .UsernamePassword = CurrentProject.PasswordUser
                        .Password = CurrentProject.EbookPassword
                        .PasswordEstuder = CurrentProject.EstuderPassword
                        .PasswordPassword = CurrentProject.PasswordPassword
                        .LicenseCode = CurrentProject.IdSerial.ToString()
                        .ProjectCode = CurrentProject.Id
                        .LicenseObjectId = CurrentProject.LicenseObjectId
                        .LicenseSerial = CurrentProject.LicenseSerial
                        ' Each of the three connection strings is built from the matching server,
                        ' user, password and database of the resolved project.
                        .SystemConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(CurrentProject.EbookServer, CurrentProject.EbookUser, CurrentProject.EbookPassword, CurrentProject.EbookDatabase)
                        .EstuderConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(CurrentProject.EstuderServer, CurrentProject.EstuderUser, CurrentProject.EstuderPassword, CurrentProject.EstuderDatabase)
                        .PassConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(CurrentProject.PasswordServer, CurrentProject.PasswordUser, CurrentProject.PasswordPassword, CurrentProject.PasswordDatabase)

                        ' The CONN_STRING_* aliases are copied from the fresh strings: SIST gets
                        ' the Estuder string, PASS the password string and BOOK the ebook string.
                        ' Code reading either name therefore sees the switched project.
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
    ''' Activates the project configured for the given RFC. When a matching project cannot be
    ''' resolved, the previously active global connection stays in place.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(ByVal RFC As String)
        Dim ConfigProject As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(prj) prj.RFC = RFC)

        If ConfigProject IsNot Nothing Then
            ChangeConfig99Connection(ConfigProject.ProjectId)
        Else
            ' The message depends on whether several projects are configured or only the single
            ' company project.
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
            Else
                Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Wires new CLS_Invoices and CLS_Interface2Guardata instances into the given cancellation
    ''' object before it is used.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim InvoiceFnc As New CLS_Invoices
        Dim Interface2Guardata As New CLS_Interface2Guardata
        CancelacionBAL.InvoiceFunctions = InvoiceFnc
        CancelacionBAL.Interface2Guardata = Interface2Guardata
    End Sub

    ''' <summary>
    ''' Expects a configured project with this RFC; Find returns Nothing when none exists.
    ''' </summary>
    Private Function GetProjectId(ByVal RFC As String) As Integer
        Return CancelacionConfigInfo.ProjectsConfig.Find(Function(_project) _project.RFC = RFC).ProjectId
    End Function
#End Region
End Class
