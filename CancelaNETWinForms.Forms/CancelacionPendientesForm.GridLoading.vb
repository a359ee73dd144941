' Loads pending CFDI cancellations for each configured project into a DevExpress grid and keeps
' the form in step with background work. LoadPendientes does the data work and reports each step
' through Callback.FireEvent with a StepCustom text. callback_GralCallBack switches on that text
' to show the splash, report progress, add columns, bind the grid and update single rows.
' bEnableEvents is the shared guard: SHOWLOADING clears it, HIDELOADING sets it again, and the
' ribbon handlers return early while it is False. The hidden browser's DocumentCompleted handler
' moves a shared step value through login, reading pending cancellations, logout and saving.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports System.Xml
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eKon
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports System.Threading
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common.Framework

Partial Public Class CancelacionPendientesForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Declarations"
#End Region


    ''' <summary>
    ''' Dispatches background responses by their StepCustom text, and any text not listed is
    ''' ignored. An exception in any branch is caught here and shown as a warning, so it does not
    ''' reach the code that fired the event.
    ''' </summary>
    Private Sub callback_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case "CANCEL"
                    MessageBox.Show("Proceso cancelado por el usuario.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case "SHOWLOADING"
                    ' Events stay disabled while the splash is up, so the ribbon handlers return
                    ' early until HIDELOADING sets the flag again. LoadPendientes fires
                    ' HIDELOADING in its Finally.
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
                    ' The row arrives in Obj. If Obj is missing or is not a DataRow, the message
                    ' update is skipped without notice.
                    Dim Pending As DataRow = TryCast(e.Response.Obj, DataRow)
                    If Pending Is Nothing Then
                        Exit Select
                    Else
                        Pending("MENSAJE") = e.Response.StrValue
                    End If

                Case "UPDATEROW"
                    Dim Pending As DataRow = TryCast(e.Response.Obj, DataRow)
                    If Pending Is Nothing Then
                        Exit Select
                    Else
                        ' The status column is read by its upper-cased name ESTATUSCANCELACION.
                        ' The numeric status is stored, and its text form is worked out from the
                        ' same IntValue so the two columns agree.
                        Pending("EstatusCancelacion".ToUpper) = e.Response.IntValue
                        Pending("MENSAJE") = e.Response.StrValue
                        Pending("ESTATUS") = CLS_CancelacionCFDI.GetEstatusCancelacion(e.Response.IntValue)
                    End If
                Case "SHOWFORM"
                    ' Binds the Header table built by LoadPendientes and replaces any earlier data
                    ' source. Expanding all groups matters once SHOWCOLUMN has grouped by the
                    ' production column.
                    Me.FacturasGridControl.DataSource = TryCast(e.Response.Obj, DataTable)
                    Me.FacturasGridView.ExpandAllGroups()
                    Me.FacturasGridControl.Refresh()
                    ' When isLoadEvent is set, LoadPendientes is started again on a new thread
                    ' through Callback.RunMethod.
                    If Me.isLoadEvent Then
                        Me.Callback.RunMethod(New Thread(AddressOf Me.LoadPendientes))
                    End If
                    ' The prompt appears only in interactive mode and only when
                    ' listOfRecordsWithEmptyFields has entries. In automatic mode it is skipped.
                    If Me.listOfRecordsWithEmptyFields.Count > 0 AndAlso Not Me.ProcessAuto Then
                        If MessageBox.Show("Existen registros por llenar sus campos. ¿Desea autocompletar los datos de los comprobantes?", "Información", MessageBoxButtons.OKCancel, MessageBoxIcon.Information) = Windows.Forms.DialogResult.OK Then
                            Dim p As New System.Diagnostics.Process
                            p.StartInfo.FileName = "CancelaNET.exe"
                            ' Inner double quotes become \" so the login stays one quoted
                            ' argument. For example, a"b is passed as "a\"b". A null login is
                            ' sent as an empty string. The password goes in the environment.
                            p.StartInfo.UseShellExecute = False
                            p.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = gUsuario.Password
                            ' The arguments are the quoted login, a fixed token, 1, the project
                            ' code and 1. For login ab and project P1 this gives "ab" PCAMWSCM 1
                            ' P1 1, with a trailing space.
                            p.StartInfo.Arguments = String.Format("""{0}"" PCAMWSCM 1 {1} {2} ", If(gUsuario.Login, "").Replace("""", "\"""), CONFIG.ProjectCode, 1)
                            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            p.Start()
                            ' WaitForExit blocks this handler until the child process ends. The
                            ' grid is then reloaded with OnlyInProcess True, and LoadPendientes
                            ' runs here on the calling thread rather than on a new one.
                            p.WaitForExit()
                            Me.LoadPendientes(True)
                        End If
                    End If

                Case "ADDCOLUMN"
                    ' Columns built in LoadPendientes are added here, so that changes to the
                    ' grid's column set happen inside this handler.
                    Dim _Column As DevExpress.XtraGrid.Columns.GridColumn = TryCast(e.Response.Obj, DevExpress.XtraGrid.Columns.GridColumn)
                    Me.FacturasGridView.Columns.Add(_Column)
                Case "SHOWCOLUMN"
                    ' Fired when the general config's CFDIEnProduccion flag is off. The column is
                    ' shown and made group level 0, so rows split first by that value.
                    Me.EnProduccionGridColumn.Visible = True
                    Me.EnProduccionGridColumn.Group()
                    Me.EnProduccionGridColumn.GroupIndex = 0
                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ExportarExcelBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        ' Re-entry guard shared with the loading splash. A click during a load, or while another
        ' guarded handler runs, is ignored.
        If Not Me.bEnableEvents Then Exit Sub
        Me.bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor

        Try
            ' Exports only when a data source is bound, so nothing happens before the first
            ' SHOWFORM.
            If Not Me.FacturasGridControl Is Nothing AndAlso Not Me.FacturasGridControl.DataSource Is Nothing Then
                CLS_Excel.ExportAndOpenExcelFile(Me.FacturasGridControl)
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ExportarExcelBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' The Finally restores the cursor and the guard even when the export throws, so the
            ' ribbon is not left disabled.
            Me.Cursor = Cursors.Default
            Me.bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Saves the grid layout keyed by form name and TipoPendiente, so each pending type keeps its
    ''' own layout. Any exception is swallowed, so a failed save does not stop the form from
    ''' closing.
    ''' </summary>
    Private Sub CancelacionPendientesForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim cls As New CLS_xtraGridControl
            cls.SaveDevexpressLayout(Me.Name, Me.TipoPendiente, Me.FacturasGridView)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub CancelacionPendientesForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Acts only when ProjectandUUIDs has entries. Each project key and its UUID value are sent
        ' when the upper-cased DataSource matches the tested name. The map is then cleared so a
        ' later Shown does not send them again, ContAuto is set to 1 and the table is refreshed.
        If Me.ProjectandUUIDs.Count > 0 Then

            'Enviar datos Auditanet----------------------------------

            If Me.CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                For Each UUIDs In Me.ProjectandUUIDs
                    EnviarUUIDAuditaNEt(UUIDs.Key, UUIDs.Value)
                Next
            End If
            Me.ProjectandUUIDs.Clear()
            Me.ContAuto = 1
            Me.ActualizarTabla()
        End If
    End Sub

    ''' <summary>
    ''' Runs after each page load in the hidden browser and moves CLS_SATProcess.CurrentStep from
    ''' Ninguno to LoginCompleted to TerminarProceso. Each step navigates to the page that the next
    ''' load will handle.
    ''' </summary>
    Private Sub SATWebBrowser_DocumentCompleted2(sender As Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles SatBrowserHide.DocumentCompleted
        Try
            If Me.SatBrowserHide.Document Is Nothing Then Exit Sub


            ' Landing back on either login page before TerminarProceso means the session was lost.
            ' The exception goes to the Catch, which in interactive mode sets the step to Error.
            If (Me.SatBrowserHide.Url.ToString.Contains("https://cfdiau.sat.gob.mx/nidp/lofc.jsp") Or Me.SatBrowserHide.Url.ToString.Contains("https://cfdiau.sat.gob.mx/nidp/wsfed/ep?id=SATUPCFDiCon")) _
                       AndAlso (Not AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.TerminarProceso) Then
                Throw New Exception("La sesión con el SAT expiró, el SAT no respondió.")
            End If

            Select Case AuditaNET.Classes.CLS_SATProcess.CurrentStep
                Case AuditaNET.Classes.CLS_SATProcess.SATStep.Ninguno
                    ' Once login lands on the portal home page, the browser goes to the
                    ' cancellation query page, and the next load takes the LoginCompleted branch.
                    If AuditaNET.Classes.CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        Me.SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaCancelacion.aspx")
                        AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.LoginCompleted
                        If splash.IsSplashFormVisible = False Then
                            Me.splash.ShowWaitForm()
                        End If
                        LOG("consulta las cancelaciones pendientes")
                    End If

                Case AuditaNET.Classes.CLS_SATProcess.SATStep.LoginCompleted
                    Dim SP As New CancelaNETWinForms.Classes.CLS_SATProcess()
                    LOG("antes de obtener las cancelaciones pendientes")
                    ' Pending cancellations are read from the loaded page into a field. They are
                    ' saved only on the next load, after logout, so they must outlive this call.
                    Me.dtCancelacionesPendientes = SP.GetCancelacionesPendientes(Me.SatBrowserHide, Me.SATProgress)
                    Me.SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/logout.aspx?salir=y")
                    LOG("DESPUES de obtener las cancelaciones pendientes")
                    AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.TerminarProceso


                Case AuditaNET.Classes.CLS_SATProcess.SATStep.TerminarProceso
                    Dim bal As New LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer.CLS_ComprobantesACancelar_BAL
                    LOG("antes de actualizar la informacion")
                    ' Saving runs once the logout page has loaded. After that the form closes in
                    ' automatic mode or when isWSC is set, and otherwise it stays open.
                    bal.ActualizaCancelacionesPendientes(Me.dtCancelacionesPendientes)
                    LOG("despues de actualizar la informacion")
                    If Me.ProcessAuto Then
                        Me.Close()
                    Else
                        If Me.isWSC Then
                            LOG("antes de cerrar")
                            Me.Close()
                        End If

                    End If

                    If splash.IsSplashFormVisible Then
                        Me.splash.CloseWaitForm()
                    End If
            End Select

        Catch ex As Exception
            ' In automatic mode the error is recorded through BitProcessAutomatic and the form
            ' closes without a dialog. In interactive mode the step becomes Error, which matches
            ' no Select case, so later loads stop advancing.
            If Me.ProcessAuto Then
                Me.BitProcessAutomatic("Ocurrio un error:  SATWebBrowser_DocumentCompleted2:" + ex.Message)
                Me.Close()
            Else
                AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.Error

                MessageBox.Show(String.Format("SATWebBrowser_DocumentCompleted2: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)

            End If

        Finally
            ' The Finally hides the wait form on every path, including the early Exit Sub when
            ' Document is Nothing.
            If splash.IsSplashFormVisible Then
                Me.splash.CloseWaitForm()
            End If

        End Try

    End Sub

    Private Sub StatusBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles StatusBarButtonItem.ItemClick
        If Not Me.bEnableEvents Then Exit Sub
        Me.bEnableEvents = False

        Try
            Dim selected As New List(Of Integer)
            ' Group rows can be among the selected rows, so they are dropped before checking that
            ' exactly one data row is selected.
            For Each selectedRow As Integer In Me.FacturasGridView.GetSelectedRows
                If Not Me.FacturasGridView.IsGroupRow(selectedRow) Then selected.Add(selectedRow)
            Next
            If selected.Count <= 0 Then
                If Me.splash.IsSplashFormVisible Then
                    Me.splash.CloseWaitForm()
                End If
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            If selected.Count > 1 Then
                If Me.splash.IsSplashFormVisible Then
                    Me.splash.CloseWaitForm()
                End If
                MessageBox.Show("Debe seleccionar solo un comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim rowHandle As Integer = selected(0)
            ' The RFC column depends on the pending type: RFCEMISOR for Inicio and RFCRECEPTOR
            ' otherwise. The connection is switched to that RFC before the document is loaded.
            Dim rfc As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Inicio, "RFCEmisor", "RFCReceptor").ToUpper))

            Me.ChangeConfig99ConnectionByRFC(rfc)
            Dim BAL As New CLS_FacturasCancelacion_BAL()
            ' The row's NUM_DOC is the key for loading the saved document. A Nothing result means
            ' the document is not stored.
            Dim cfdi As CLS_FacturasCancelacion_Info = DirectCast(BAL.GetEntityObject(Me.FacturasGridView.GetRowCellValue(rowHandle, CStr("NUM_DOC").ToUpper())), CLS_FacturasCancelacion_Info)

            If cfdi Is Nothing Then
                MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            ' Only the two RFCs and the UUID are checked for blanks before the status query runs.
            If String.IsNullOrWhiteSpace(cfdi.RFCEmisor) OrElse String.IsNullOrWhiteSpace(cfdi.RFCReceptor) OrElse String.IsNullOrWhiteSpace(cfdi.UUID) Then
                MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            ' The Using block owns a separate wait form, so it is disposed even if the status
            ' query throws.
            Using waitForm As New DevExpress.XtraSplashScreen.SplashScreenManager(Me.ParentForm, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), False, False)
                waitForm.ShowWaitForm()

                waitForm.SetWaitFormCaption("Espere un momento...")
                waitForm.SetWaitFormDescription("Consultando estatus de comprobante")

                ' The status query runs on the UI thread while the wait form is shown.
                Dim resp As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(cfdi.RFCEmisor, cfdi.RFCReceptor, cfdi.Total, cfdi.UUID)

                waitForm.CloseWaitForm()

                If resp Is Nothing Then
                    MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    With resp
                        ' Placeholder {0} is the line break, so each field appears on its own
                        ' line.
                        MessageBox.Show(String.Format("RfcEmisor: {1}{0}RfcReceptor: {2}{0}Total: {3}{0}UUID: {4}{0}CodigoEstatus: {5}{0}Estado: {6}{0}EsCancelable: {7}{0}EstatusCancelacion: {8}", vbNewLine, .RfcEmisor, .RfcReceptor, .Total, .UUID, .CodigoEstatus, .Estado, .EsCancelable, .EstatusCancelacion), "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End With
                End If
            End Using
        Catch ex As Exception
            MessageBox.Show(String.Format("StatusBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' The guard is restored on every exit, including the early Returns inside the Try.
            Me.bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Builds one Header table across all configured projects, plus a Details table for their
    ''' NUM_DOC values, and reports every step through Callback. With no loaded UUIDs it requests
    ''' all pending items of TipoPendiente, narrowed by OnlyInProcess. Otherwise it queries only
    ''' projects whose RFC has a non-empty UUID list and skips the rest.
    ''' </summary>
    Public Sub LoadPendientes(ByVal Optional OnlyInProcess As Boolean = False)
        Try
            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})
            Dim ds = New DataSet
            Dim Header = New DataTable
            Dim Details = New DataTable

            For Each CancelacionConfig As CancelacionConfigProjectsConfig In Me.CancelacionConfigInfo.ProjectsConfig
                ' The connection is switched before the business object is created, so each query
                ' reads that project's data.
                Me.ChangeConfig99Connection(CancelacionConfig.ProjectId)
                Dim BAL As New CLS_FacturasCancelacion_BAL
                Dim dt As DataTable = Nothing
                If Me.LoadedUUIDsDictionary Is Nothing OrElse Me.LoadedUUIDsDictionary.Count <= 0 Then
                    dt = BAL.GetCancelacionesPendientes(Me.TipoPendiente, OnlyInProcess)
                Else
                    If Me.LoadedUUIDsDictionary.ContainsKey(CancelacionConfig.RFC) AndAlso Me.LoadedUUIDsDictionary(CancelacionConfig.RFC) IsNot Nothing AndAlso Me.LoadedUUIDsDictionary(CancelacionConfig.RFC).Count > 0 Then
                        dt = BAL.GetCancelaciones(Me.LoadedUUIDsDictionary(CancelacionConfig.RFC))
                    End If
                End If
                If dt IsNot Nothing Then
                    ' ESTATUS, MENSAJE and CFDIENPRODUCCION are added when missing, so that
                    ' SETROWMESSAGE, UPDATEROW and the loop below can write them.
                    If Not dt.Columns.Contains("ESTATUS") Then
                        dt.Columns.Add("ESTATUS", GetType(String))
                    End If

                    If Not dt.Columns.Contains("MENSAJE") Then
                        dt.Columns.Add("MENSAJE", GetType(String))
                    End If
                    If Not dt.Columns.Contains("CFDIENPRODUCCION") Then
                        dt.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))
                    End If

                    Dim NumDocs As New List(Of Integer)
                    Dim ord As Integer = dt.Columns("UUID").Ordinal
                    Dim Posicion As String = ord.ToString
                    Dim confg As CLS_GeneralConfigInfo = (New CLS_GeneralConfigBAL).LoadGeneralConfiguracion()

                    ' The general config is loaded after the connection switch, so the production
                    ' flag is read for each project. When the flag is off, the grouping column is
                    ' shown.
                    If Not confg.CFDIEnProduccion Then
                        Me.Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWCOLUMN"})
                    End If
                    Dim contador As Integer = 0
                    For Each Pending As DataRow In dt.Rows
                        ' The percentage is the row number over the row count times 100, and
                        ' Math.Max keeps an empty table from dividing by zero. For row 3 of 8 it
                        ' is CInt(300 / 8) = CInt(37.5) = 38, because CInt rounds halves to even.
                        Me.Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Procesando {0} de {1}", contador + 1, dt.Rows.Count), .IntValue = CInt((100 * (contador + 1)) / Math.Max(1, dt.Rows.Count))})
                        ' Each non-null NUM_DOC is collected once, to fetch the details
                        ' afterwards.
                        If Not IsDBNull(Pending("NUM_DOC".ToUpper)) AndAlso NumDocs.Contains(Pending("NUM_DOC".ToUpper)) = False Then
                            NumDocs.Add(Pending("NUM_DOC".ToUpper))
                        End If
                        ' A DBNull status makes CInt throw. That ends the whole load in the Catch,
                        ' which reports ERROR.
                        Dim estatus As String = CLS_CancelacionCFDI.GetEstatusCancelacion(CInt(Pending("EstatusCancelacion".ToUpper)))
                        Pending("ESTATUS") = estatus
                        Pending("CFDIENPRODUCCION") = confg.CFDIEnProduccion
                        contador += 1
                    Next
                    Me.Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = String.Format("Finalizado con {0}", CancelacionConfig.RFC), .MssgDet = String.Format("Recupeados {0} de {1}", contador, dt.Rows.Count), .IntValue = 100})

                    ' Merge adds this project's rows, and any columns not yet present, into
                    ' Header.
                    Header.Merge(dt)
                    Dim dtDet As DataTable = BAL.GetCancelacionesDetails(NumDocs)
                    If dtDet IsNot Nothing Then Details.Merge(dtDet)

                End If
            Next
            Header.TableName = "Header"
            Details.TableName = "Details"
            ds.Tables.Add(Header)
            ds.Tables.Add(Details)
            ' Any Header column the grid lacks is created hidden and added through ADDCOLUMN
            ' before SHOWFORM binds the table.
            For Each col As DataColumn In ds.Tables("Header").Columns
                If Me.FacturasGridView.Columns.ColumnByFieldName(col.ColumnName) Is Nothing Then
                    Dim c As New DevExpress.XtraGrid.Columns.GridColumn
                    c.FieldName = col.ColumnName
                    c.Caption = col.Caption
                    c.Visible = False
                    Me.Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ADDCOLUMN", .Obj = c})
                End If
            Next

            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWFORM", .Obj = ds.Tables("Header")})
            ' After binding, a status text without SIN or CON is reduced to one label. Tests run
            ' in the order RECHA, ACEPTA, PROCESO, so a text containing RECHA becomes Rechazado
            ' even if it also contains PROCESO.
            For Each rowdataB As DataRow In ds.Tables("Header").Rows
                Dim ESTATUS As String = rowdataB("ESTATUS").ToString
                If ESTATUS.ToUpper.Contains("SIN") = False AndAlso ESTATUS.ToUpper.Contains("CON") = False Then
                    If ESTATUS.ToUpper.Contains("RECHA") Then rowdataB("ESTATUS") = "Rechazado" Else If ESTATUS.ToUpper.Contains("ACEPTA") Then rowdataB("ESTATUS") = "Aceptado" Else If ESTATUS.ToUpper.Contains("PROCESO") Then rowdataB("ESTATUS") = "En proceso"
                End If
            Next

        Catch ex As Exception
            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("LoadPendientes: {0}", ex.Message)})
        Finally
            ' HIDELOADING always follows, so events are enabled again and the splash closes even
            ' after an error.
            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Sets up a default one-project list from the company RFC and the current project code. It
    ''' then calls LoadOrSaveFromFile with a file name per ProjectId and replaces
    ''' CancelacionConfigInfo with the result.
    ''' </summary>
    Public Sub LoadXMLConfig()

        Me.CancelacionConfigInfo = New CLS_CancelacionConfig_Info

        Dim Compania As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo
        ' The company's RFC seeds the default project, so a missing company record stops the
        ' setup.
        If Compania Is Nothing Then Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")

        Me.CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        Me.CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = Compania.Rfc, .ProjectId = CONFIG.ProjectCode})
        Me.CancelacionConfigInfo = Me.CancelacionConfigInfo.LoadOrSaveFromFile(String.Format("CancelacionConfig_{0}.xml", Me.ProjectId))
        ' When the file yields one project or none, the list is reset to the company default. For
        ' example, a file listing three projects keeps all three and sets Attemps to 0.
        If Me.CancelacionConfigInfo.ProjectsConfig.Count() <= 1 Then
            Me.CancelacionConfigInfo.ProjectsConfig.Clear()
            Me.CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = Compania.Rfc, .ProjectId = CONFIG.ProjectCode})
        End If
        If Me.CancelacionConfigInfo.ProjectsConfig.Count() > 1 Then Me.CancelacionConfigInfo.GeneralConfig.Attemps = 0

    End Sub
End Class
