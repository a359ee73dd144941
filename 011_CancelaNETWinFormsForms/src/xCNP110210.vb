' Lists pending CFDI cancellation requests in a DevExpress grid, either those waiting on a
' client's answer (POR_RESPONDER) or those the company must answer to suppliers
' (POR_RESPONDER_A_PROVEEDOR), across every project in CancelacionConfigInfo.ProjectsConfig.
' Almost every operation loops over those projects and first calls ChangeConfig99Connection, which
' rewrites the global connection strings, so business-layer objects are created only after each
' switch. LoadedUUIDsDictionary holds UUIDs per RFC; once it has entries, LoadPendientes reloads
' only those UUIDs rather than every pending request. The shared bEnableEvents flag blocks
' re-entry while a handler runs, and each Finally or Catch block sets it back. The SAT query can
' launch an external executable per project, then automatically rejects old requests and, in
' automatic mode, emails a summary and closes the form.
Option Explicit On
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms

Public Class xCNP110210

    ''' <summary>
    ''' Maps an RFC (issuer in POR_RESPONDER mode, receiver otherwise) to the UUIDs already shown
    ''' for it. It is filled from the grid at load and extended after each SAT query, and the shown
    ''' code never clears it. Example: {"AAA": [u1, u2]} makes LoadPendientes ask the AAA project
    ''' for just u1 and u2 and skip projects whose RFC has no key.
    ''' </summary>
    Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Captured when the form instance is built, before any ChangeConfig99Connection call changes
    ''' GLOBAL.CONFIG.ProjectCode, so the config file name stays tied to the starting project.
    ''' </summary>
    Private ProjectId As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode

    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
    Private Callback As CLS_BackgroundCallBack
    Private LoadingSplash As CTRL_LoadingSplash
    ''' <summary>
    ''' Folder for the daily text files written by LOG, under the application's base directory.
    ''' </summary>
    Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogWSC")
    Private Comprobantes As DataTable
#Region "Properties"
    ''' <summary>
    ''' Chooses which requests are loaded, which RFC column the grid groups by and which RFC column
    ''' selects the project connection in the row-level actions.
    ''' </summary>
    Public Property TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion
    ''' <summary>
    ''' When True, Load clicks the SAT query button by itself, the confirmation prompt is skipped,
    ''' errors are emailed instead of shown, and the form closes when the query ends.
    ''' </summary>
    Public Property IsAutomatic As Boolean = False
    ''' <summary>
    ''' When True, LoadXMLConfig empties the default project list before loading the config file.
    ''' </summary>
    Public Property CurrentProject As Boolean = False
#End Region


#Region "Event"

    ''' <summary>
    ''' Loads the config, sets the caption and grouping for the mode, shows the latest verification
    ''' time across projects, fills missing issuer data in supplier mode, binds the grid and seeds
    ''' LoadedUUIDsDictionary from it. The handler name does not match the class name, but the
    ''' Handles clause is what wires it.
    ''' </summary>
    Private Sub xCNP110010_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Re-entry guard shared by every handler. It is cleared while the work runs and set back
        ' in Finally.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                FormNameBarStaticItem.Caption = Me.Name
                LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.GRID, DevExpress.Utils.HorzAlignment.Center)
                Callback = New CLS_BackgroundCallBack
                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack

                ' Must run before anything that reads CancelacionConfigInfo. If the company has no
                ' configuration it throws, and the Catch below shows the message.
                LoadXMLConfig()

                If Not CancelacionConfigInfo Is Nothing AndAlso Not CancelacionConfigInfo.ProjectsConfig Is Nothing Then

                    ' One project puts its RFC in the window title; two or more put a
                    ' multi-company tag.
                    If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Me.Text &= String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig(0).RFC)
                    ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        Me.Text &= "[MULTIEMPRESA]"
                    End If

                End If

                ' Groups the grid by the counterpart RFC: issuer for client answers, receiver for
                ' supplier answers.
                Select Case TipoPendiente
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        RFCEmisorGridColumn.GroupIndex = 0
                        RFCEmisorGridColumn.Group()
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER_A_PROVEEDOR
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        RFCReceptorGridColumn.GroupIndex = 0
                        RFCReceptorGridColumn.Group()
                End Select
                Dim LastVerify As String
                ' Starts from a date earlier than any real value, so the first non-Nothing result
                ' from a project replaces it.
                Dim LastVerifyGenerall = "1/01/01 00:00 AM"

                ' Switches to each project in turn and keeps the latest verification time.
                ' Example: if one project returns an earlier time and another a later one, the
                ' later one is shown. If every project returns Nothing, the label keeps the
                ' starting value.
                For Each projects In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(projects.ProjectId)
                    LastVerify = GetLastVerify()
                    If Not IsNothing(LastVerify) Then
                        ' Both sides are parsed with CDate, so the text returned by GetLastVerify
                        ' must be a date the current culture can read.
                        If CDate(LastVerifyGenerall) < CDate(LastVerify) Then
                            LastVerifyGenerall = CDate(LastVerify)
                        End If
                    End If
                Next


                LabelControlConsulta.Text = "Última consulta: " & LastVerifyGenerall
                ' The accept and reject buttons apply only to requests the company must answer, so
                ' the group is hidden when waiting on clients.
                RespuestaRibbonPageGroup.Visible = (TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER)

                ' Supplier mode only: before binding, each project fills in issuer and receiver
                ' data for requests that have no issuer yet.
                For Each projects In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(projects.ProjectId)
                    If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER_A_PROVEEDOR Then
                        Dim CancelacionesBAL = New CLS_CancelacionCFDI
                        ' Attaches the invoice and Guardata helper objects that
                        ' CLS_CancelacionCFDI uses. Every instance in this form goes through this
                        ' call right after it is created.
                        InstanceCancelacionCFDI(CancelacionesBAL)
                        ' An empty DataSource leaves the fill-in to the business object. Otherwise
                        ' the form's own AutoCompletarInformacionComprobantes picks the lookup
                        ' source by that name.
                        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            CancelacionesBAL.AutoCompletarInformacionComprobantes()
                        Else
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If
                    End If

                Next


                ' The dictionary is still empty at this point, so LoadPendientes asks every
                ' project for all in-process requests of the current type.
                FacturasGridControl.DataSource = LoadPendientes(True)

                If Not FacturasGridControl.DataSource Is Nothing Then
                    Dim datatable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                    If Not datatable Is Nothing Then
                        ' Records each loaded UUID under its counterpart RFC. Later reloads then
                        ' return only these rows plus UUIDs added by the SAT query. Blank or null
                        ' UUIDs are skipped.
                        For Each row As DataRow In datatable.Rows
                            Dim RFC As String = row(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, "RFCEmisor", "RFCReceptor")).ToString()
                            Dim UUID As String = row("UUID").ToString()
                            If Not IsDBNull(row("UUID")) AndAlso Not String.IsNullOrWhiteSpace(row("UUID")) Then
                                If LoadedUUIDsDictionary.ContainsKey(RFC) Then
                                    LoadedUUIDsDictionary(RFC).Add(UUID)
                                Else
                                    LoadedUUIDsDictionary.Add(RFC, New List(Of String) From {UUID})
                                End If
                            End If
                        Next
                    End If
                End If

                Dim objInfo As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo()
                ProyectLabelControl.Text = objInfo.RazonSocial

                ' Events are turned back on before PerformClick because the query handler checks
                ' bEnableEvents and would otherwise do nothing. Finally sets the flag again
                ' afterward.
                If (IsAutomatic) Then
                    bEnableEvents = True
                    Me.ConsultarPendientesBarButtonItem.PerformClick()
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("xCNP110010_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Queries SAT per project for pending answers and merges the returned UUIDs into
    ''' LoadedUUIDsDictionary. It then runs the external process and auto-rejection per project,
    ''' reloads the grid, and in automatic mode emails a summary. In client mode only the selected
    ''' rows' issuers are queried.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            ' Created before the Try so every exit path, including the early Exit Sub calls, can
            ' close the wait form in Finally.
            Dim WSCSplashScreen = New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Dim BAL As New CLS_CancelacionCFDI
            Try
                ' Groups the selected UUIDs by issuer RFC. The project loop below uses it to pick
                ' which projects to query and which UUIDs to send.
                Dim DictionaryMails As New Dictionary(Of String, List(Of String))
                If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER Then
                    Dim datatable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                    ' With nothing loaded there is nothing to query. Exit Sub still runs Finally,
                    ' which resets the state, refreshes the label and, in automatic mode, closes
                    ' the form.
                    If datatable Is Nothing OrElse datatable.Rows.Count <= 0 Then
                        If WSCSplashScreen.IsSplashFormVisible Then
                            WSCSplashScreen.CloseWaitForm()
                        End If
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    Dim SelectedList = New List(Of Integer)
                    ' Group rows have handles but are not data rows, so they are left out of the
                    ' selection.
                    For Each selectedRow As Integer In FacturasGridView.GetSelectedRows()
                        If Not FacturasGridView.IsGroupRow(selectedRow) Then
                            SelectedList.Add(selectedRow)
                        End If
                    Next
                    If SelectedList.Count <= 0 Then
                        If WSCSplashScreen.IsSplashFormVisible Then
                            WSCSplashScreen.CloseWaitForm()
                        End If
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    ' One selected row that is not EnProceso stops the whole query before anything
                    ' is sent. No partial query is made.
                    For Each i In SelectedList ' per select rows
                        Dim EstatusCancelacion As Int32 = FacturasGridView.GetRowCellValue(i, "EstatusCancelacion")
                        Dim UUID As String = FacturasGridView.GetRowCellValue(i, "UUID").ToString()
                        If EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then
                            MessageBox.Show(String.Format("El comprobante [{0}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", UUID), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        Dim RFCEmisor As String = FacturasGridView.GetRowCellValue(i, "RFCEmisor")

                        If DictionaryMails.ContainsKey(RFCEmisor) Then
                            DictionaryMails(RFCEmisor).Add(UUID)
                        Else
                            DictionaryMails.Add(RFCEmisor, New List(Of String) From {UUID})
                        End If

                    Next
                End If

                ' Defaults to Yes so automatic mode skips the prompt. Only the manual path can
                ' cancel here.
                Dim Result As DialogResult = DialogResult.Yes
                If Not IsAutomatic Then
                    Result = MessageBox.Show(String.Format("¿Consultar las cancelaciones pendientes en el SAT?{0}Advertencia!, este proceso puede consumir Folios.", vbNewLine), "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                End If
                If Result <> DialogResult.Yes Then Exit Sub
                WSCSplashScreen.ShowWaitForm()
                WSCSplashScreen.SetWaitFormCaption("Espere un momento...")
                WSCSplashScreen.SetWaitFormDescription("Consultando en el SAT.")
                SetProgramMessage("Consultando...")
                Dim CancelacionBAL As New CLS_Cancelacion_BAL

                ' One list is passed to every project's query call, so it builds up across
                ' projects.
                Dim ApilationAcuses As New List(Of String)

                ' For all RFC in Companynet RFC (Like Multiempresa)
                For Each projects In CancelacionConfigInfo.ProjectsConfig
                    ' Must come before the business objects below are created, since they use the
                    ' connection that is active when they run.
                    ChangeConfig99Connection(projects.ProjectId)
                    Dim CancelacionCfdiBAL = New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionCfdiBAL)

                    'Send request cancelation.

                    SetProgramMessage(String.Format("Obteniendo solicitudes de cancelación"))

                    Select Case TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER
                            ' DictionaryMails has keys only for RFCEmisor values of selected rows.
                            ' A project whose RFC has no selected row is not consulted.
                            If DictionaryMails.ContainsKey(projects.RFC) Then
                                CancelacionCfdiBAL.ConsultarRespuestasPendientesDeClientes(0, ApilationAcuses, DictionaryMails(projects.RFC), True, Nothing)
                            End If
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER_A_PROVEEDOR
                            ' After the supplier query, issuer data is filled in for new requests
                            ' that arrived without one, by the same DataSource rule used at load.
                            CancelacionCfdiBAL.ConsultarRespuestasPendientesAProveedores(ApilationAcuses, True)
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                CancelacionCfdiBAL.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If
                    End Select

                    SetProgramMessage(String.Format("Obteniendo información de solicitud"))

                    ' Overwritten on every pass, so after the loop it holds the last project's
                    ' list.
                    CancelacionBAL.LastConsultedUUIDs = CancelacionCfdiBAL.LastConsultedUUIDs

                    If Not CancelacionCfdiBAL.LastConsultedUUIDs Is Nothing Then
                        ' Adds only UUIDs not already listed for this project's RFC. The reload
                        ' below then shows the earlier rows plus the newly queried ones.
                        For Each UUID In CancelacionCfdiBAL.LastConsultedUUIDs
                            If LoadedUUIDsDictionary.ContainsKey(projects.RFC) Then
                                If Not LoadedUUIDsDictionary(projects.RFC).Contains(UUID) Then
                                    LoadedUUIDsDictionary(projects.RFC).Add(UUID)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(projects.RFC, New List(Of String) From {UUID})
                            End If
                        Next
                    End If

                Next

                SetProgramMessage(String.Format("Cargando información"))
                ' Only supplier mode limits the reload to in-process requests. Client mode reloads
                ' the dictionary's UUIDs whatever their status.
                FacturasGridControl.DataSource = LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER_A_PROVEEDOR)
                FacturasGridView.BestFitColumns()

                SetProgramMessage(String.Format("Buscando solicitudes para rechazo automático"))
                ' For each project, if some requests still lack a request date, runs the external
                ' executable and waits for it, then fills in issuer data. Otherwise it only logs.
                For Each projects In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(projects.ProjectId)
                    Try
                        Dim CancelacionesACancelarBAL = New CLS_ComprobantesACancelar_BAL
                        If (CancelacionesACancelarBAL.ComprobantesACancelarSinFechaDeSolicitudDeCancelacion()) = True Then
                            Using process As New System.Diagnostics.Process()
                            process.StartInfo.FileName = "CancelaNET.exe"
                            ' The login is quoted because it may hold spaces or quotes; the
                            ' password goes in the environment, off the command line. ProjectId is
                            ' numeric and goes in bare. The last argument is 1 in automatic mode
                            ' and 0 otherwise.
                            process.StartInfo.UseShellExecute = False
                            process.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password
                            ' QuoteArgument wraps the login. For ProjectId 12 in manual mode the
                            ' command line ends in "1 12 0 ".
                            process.StartInfo.Arguments = String.Format("{0} PCAMWSCM 1 {1} {2} ", QuoteArgument(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login), projects.ProjectId, If(IsAutomatic = True, 1, 0))
                            process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            process.Start()
                            ' Blocks the UI thread until the child process exits. Only then does
                            ' the fill-in after the Using block run.
                            process.WaitForExit()
                            End Using
                            ' Unlike the calls above, this one always uses the form's own fill-in.
                            ' An empty DataSource string matches no Case there, so no rows are
                            ' saved.
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        Else
                            LOG(String.Format("Las fechas de Solicitud de Cancelacion del ProjectId{0} RFC{1} ", projects.ProjectId, projects.RFC))
                        End If
                    Catch ex As Exception
                        LOG(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}", projects.ProjectId, projects.RFC))
                        If (IsAutomatic = True) Then
                            Me.Close()
                        Else
                            MessageBox.Show(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}  Error: {2}", projects.ProjectId, projects.RFC, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End Try
                Next
                ' Auto-rejection reads the grid's DataSource, so the in-process list must be bound
                ' first.
                FacturasGridControl.DataSource = LoadPendientes(True)
                RechazarSolicitudAutomatico()
                ' Automatic runs send the reloaded list to the administrators, and also to the
                ' AdminEmail address when one is configured.
                If IsAutomatic Then
                    SetProgramMessage(String.Format("Enviando correo al administrador"))
                    Dim reportCancelaciones = New DataTable
                    reportCancelaciones = LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER_A_PROVEEDOR)
                    CancelacionBAL.NotificarResumenCancelacionAdministrador(reportCancelaciones)
                    If Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                        CancelacionBAL.NotificarResumenCancelacionResponsables(CancelacionConfigInfo.GeneralConfig.AdminEmail, reportCancelaciones)
                    End If
                Else
                    MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                If (IsAutomatic = True) Then

                    Dim Cancel As New CLS_Cancelacion_BAL
                    Cancel.NotificarErrorAdministradores(ex.Message)
                    If Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                        Cancel.NotificarErrorResponsables(CancelacionConfigInfo.GeneralConfig.AdminEmail)
                    End If
                Else
                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Finally
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If

                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
                ' No connection switch happens here, so this reads through whichever project
                ' ChangeConfig99Connection set last.
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
                ' Also runs after the early exits above, so an automatic run always ends by
                ' closing the form.
                If (IsAutomatic = True) Then
                    Me.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Quotes one command-line argument by the usual Windows parsing rules. Backslashes before a
    ''' quote are doubled and the quote is escaped; trailing backslashes are doubled so they don't
    ''' escape the closing quote. Examples: a"b becomes "a\"b"; ab\ becomes "ab\\"; Nothing becomes
    ''' "".
    ''' </summary>
    Private Shared Function QuoteArgument(ByVal value As String) As String
        If value Is Nothing Then value = String.Empty
        Dim escaped As String = System.Text.RegularExpressions.Regex.Replace(value, "(\\*)""", "$1$1\""")
        escaped = System.Text.RegularExpressions.Regex.Replace(escaped, "(\\+)$", "$1$1")
        Return """" & escaped & """"
    End Function

    ''' <summary>
    ''' Appends a line to a file named after today's date in yyyy-MM-dd form under path, creating
    ''' the folder and file as needed. The timestamp is joined to the text with no separator.
    ''' </summary>
    Public Sub LOG(text As String)
        Dim filepath As String = String.Format("{0}\{1}.TXT", path, Date.Now.Date.ToString("yyyy-MM-dd"))
        If Not System.IO.Directory.Exists(path) Then
            System.IO.Directory.CreateDirectory(path)
        End If
        ' A new file gets its first line with no leading newline. Later writes put the newline
        ' before the text, so no file ends with a blank line.
        If Not IO.File.Exists(filepath) Then
            Using sw As IO.StreamWriter = IO.File.CreateText(filepath)
                sw.WriteLine(Now & text)
            End Using
        Else
            IO.File.AppendAllText(filepath, vbNewLine & Now & text)
        End If
    End Sub

    ''' <summary>
    ''' Shows the printable format of exactly one selected invoice. The wait form appears only after
    ''' the selection checks, so the early exits just show a message.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim WSCSplashScreen As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Try
                SetProgramMessage("Intentando visualizar la factura...")
                Dim SelectedList = New List(Of Integer)
                For Each selectedRow As Integer In FacturasGridView.GetSelectedRows()
                    If Not FacturasGridView.IsGroupRow(selectedRow) Then
                        SelectedList.Add(selectedRow)
                    End If
                Next
                If SelectedList.Count <= 0 Then
                    If WSCSplashScreen.IsSplashFormVisible Then
                        WSCSplashScreen.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf SelectedList.Count > 1 Then
                    If WSCSplashScreen.IsSplashFormVisible Then
                        WSCSplashScreen.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                WSCSplashScreen.ShowWaitForm()
                WSCSplashScreen.SetWaitFormCaption("Espere un momento...")
                WSCSplashScreen.SetWaitFormDescription("Cargando Formato...")

                Dim RowHandleSelected As Integer = SelectedList(0)
                Dim UUID As String = FacturasGridView.GetRowCellValue(RowHandleSelected, "UUID")
                Dim ComprobanteBookId As String = FacturasGridView.GetRowCellValue(RowHandleSelected, "ComprobanteBookId")

                Dim RFC As String = FacturasGridView.GetRowCellValue(RowHandleSelected, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, "RFCEmisor", "RFCReceptor"))

                ' Switches to the project that owns the row's counterpart RFC, so the general
                ' config loaded next is that project's. An RFC that is not configured throws, and
                ' the Catch reports it.
                ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()

                Dim ProjectCode As Dictionary(Of MOD_Funciones.eCFDModules, Integer) = New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                ' The lookup dictionary always holds the Guardata project id. The module argument
                ' passed to VerFormato is what changes with TipoPendiente.
                ProjectCode.Add(MOD_Funciones.eCFDModules.Guardata, GeneralConfig.IdGuardataProject)

                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If

                ' Client-mode rows are read through the Guardata module and supplier-mode rows
                ' through Auditanet. CInt needs ComprobanteBookId to hold a number.
                VerFormato(ProjectCode, UUID, CInt(ComprobanteBookId), If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Auditanet), True)

            Catch ex As Exception
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerPDFBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                SetProgramMessage(String.Empty)
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same selection and project-switch steps as the PDF handler, but it loads the CFDI XML and
    ''' shows it in a modal viewer. The wait form is shown first, so each early exit closes it
    ''' before its message.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim WSCSplashScreen As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Try
                WSCSplashScreen.ShowWaitForm()
                WSCSplashScreen.SetWaitFormCaption("Espere un momento...")
                WSCSplashScreen.SetWaitFormDescription("Cargando Xml del comprobante...")
                SetProgramMessage("Cargando Xml...")
                Dim SelectedList = New List(Of Integer)
                For Each selectedRow As Integer In FacturasGridView.GetSelectedRows()
                    If Not FacturasGridView.IsGroupRow(selectedRow) Then
                        SelectedList.Add(selectedRow)
                    End If
                Next
                If SelectedList.Count <= 0 Then
                    If WSCSplashScreen.IsSplashFormVisible Then
                        WSCSplashScreen.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf SelectedList.Count > 1 Then
                    If WSCSplashScreen.IsSplashFormVisible Then
                        WSCSplashScreen.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                Dim RowHandleSelected As Integer = SelectedList(0)
                Dim RFC As String = FacturasGridView.GetRowCellValue(RowHandleSelected, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, "RFCEmisor", "RFCReceptor"))
                Dim UUID As String = FacturasGridView.GetRowCellValue(RowHandleSelected, "UUID")
                Dim ComprobanteBookId As Integer = FacturasGridView.GetRowCellValue(RowHandleSelected, "ComprobanteBookId")
                ChangeConfig99ConnectionByRFC(RFC)
                Dim GeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()

                ' Builds the lookup dictionary inline with the selected project's Guardata id and
                ' picks the module by TipoPendiente, as the PDF handler does.
                Dim xml As String = GetXml(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, GeneralConfig.IdGuardataProject}}, UUID, ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Auditanet), True)
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                ' The viewer takes a ComprobanteInfo, so the XML is wrapped in one with only
                ' CFDXML set.
                Dim Form As Form = New CfdXmlViewForm(New CLS_ComprobanteInfo With {.CFDXML = xml})
                Form.StartPosition = FormStartPosition.CenterParent
                Form.ShowDialog()

            Catch ex As Exception
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the XML handler, but it fetches the cancellation acknowledgment through
    ''' GetAcuseCancelado.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim WSCSplashScreen As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Try
                WSCSplashScreen.ShowWaitForm()
                WSCSplashScreen.SetWaitFormCaption("Espere un momento...")
                WSCSplashScreen.SetWaitFormDescription("Cargando Acuse Xml...")
                SetProgramMessage("Cargando Acuse Xml")
                Dim SelectedList = New List(Of Integer)
                For Each selectedRow As Integer In FacturasGridView.GetSelectedRows()
                    If Not FacturasGridView.IsGroupRow(selectedRow) Then
                        SelectedList.Add(selectedRow)
                    End If
                Next
                If SelectedList.Count <= 0 Then
                    If WSCSplashScreen.IsSplashFormVisible Then
                        WSCSplashScreen.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf SelectedList.Count > 1 Then
                    If WSCSplashScreen.IsSplashFormVisible Then
                        WSCSplashScreen.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                Dim RowHandleSelected As Integer = SelectedList(0)
                Dim RFC As String = FacturasGridView.GetRowCellValue(RowHandleSelected, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, "RFCEmisor", "RFCReceptor"))
                Dim UUID As String = FacturasGridView.GetRowCellValue(RowHandleSelected, "UUID")
                Dim ComprobanteBookId As Integer = FacturasGridView.GetRowCellValue(RowHandleSelected, "ComprobanteBookId")
                ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()

                Dim xml As String = GetAcuseCancelado(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, GeneralConfig.IdGuardataProject}}, UUID, ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Auditanet), True)
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                Dim Form As Form = New CfdXmlViewForm(New CLS_ComprobanteInfo With {.CFDXML = xml})
                Form.StartPosition = FormStartPosition.CenterParent
                Form.ShowDialog()

            Catch ex As Exception
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerAcuseXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                If WSCSplashScreen.IsSplashFormVisible Then
                    WSCSplashScreen.CloseWaitForm()
                End If
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Accept and reject share ObtenerSolicitudesSeleccionadas and differ only in the flag. The
    ''' Catch re-enables events so one failure does not lock the form.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        Try
            If bEnableEvents Then
                bEnableEvents = False
                ObtenerSolicitudesSeleccionadas(True)
                bEnableEvents = True
            End If

        Catch ex As Exception
            bEnableEvents = True
            MessageBox.Show(String.Format("AceptarCancelacionBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub RechazarCancelacionBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        Try
            If bEnableEvents Then
                bEnableEvents = False
                ObtenerSolicitudesSeleccionadas(False)
                bEnableEvents = True
            End If

        Catch ex As Exception
            bEnableEvents = True
            MessageBox.Show(String.Format("RechazarCancelacionBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Colors rows as they paint. Salmon marks rows with no issuer. For in-process rows the 72-hour
    ''' limit counts from the request date: past it the row turns red, otherwise it turns yellow
    ''' after 24 hours. Example: a request made 30 hours ago leaves 42 hours, so it is yellow with
    ''' "about 42 hours" in its message.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try
            If String.IsNullOrWhiteSpace(Convert.ToString(FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper()))) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
            If CType(FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper()), Int32) = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then ' EnProceso =6
                Dim FechaInicio As Date = Convert.ToDateTime(FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitudCancelacion".ToUpper()))
                Dim Transcurrido As TimeSpan = Now.Subtract(FechaInicio)
                Dim horasFin As Date = FechaInicio.AddHours(72)
                Dim horasrestantes As Integer = CType(horasFin.Subtract(Now).TotalHours, Integer)
                If horasFin.Subtract(Now).TotalHours <= 0 Then
                    e.Appearance.BackColor = Color.Red
                    e.Appearance.BackColor2 = Color.Red
                    ' Writes to the bound data during painting, but only when Mensaje is blank. So
                    ' the message is set on the first paint and not refreshed until the grid is
                    ' reloaded.
                    If String.IsNullOrWhiteSpace(CType(FacturasGridView.GetRowCellValue(e.RowHandle, "Mensaje"), Object).ToString()) Then FacturasGridView.SetRowCellValue(e.RowHandle, "Mensaje", "Ya pasarón mas de 72 horas sin responder")
                ElseIf horasFin.Subtract(Now).TotalHours > 0 Then
                    If Transcurrido >= New TimeSpan(24, 0, 0) Then ' 1 day
                        e.Appearance.BackColor = Color.Yellow
                        e.Appearance.BackColor2 = Color.LightYellow
                    End If
                    ' CInt rounds the remaining hours to the nearest whole number, with halves
                    ' going to the even number.
                    If String.IsNullOrWhiteSpace(CType(FacturasGridView.GetRowCellValue(e.RowHandle, "Mensaje"), Object).ToString()) Then FacturasGridView.SetRowCellValue(e.RowHandle, "Mensaje", String.Format("Falta aproximadamente {0} horas para cancelación por plazo vencido", CInt(horasFin.Subtract(Now).TotalHours)))
                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BuscarBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If FacturasGridView.IsFindPanelVisible Then
            FacturasGridView.HideFindPanel()
        Else
            FacturasGridView.ShowFindPanel()
        End If
    End Sub

    ''' <summary>
    ''' Keeps at most one row selected. When a row is added, every other selected row is unselected.
    ''' Example: rows 2 and 5 are selected and the user adds 7; 2 and 5 are unselected.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            If (e.Action = System.ComponentModel.CollectionChangeAction.Add) Then
                Dim rowHandles() As Integer = FacturasGridView.GetSelectedRows()

                For Each rowHandle As Integer In rowHandles

                    If (rowHandle <> e.ControllerRow) Then
                        FacturasGridView.UnselectRow(rowHandle)
                    End If
                Next rowHandle
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Turns progress messages from RespuestaMultiple into UI changes, chosen by StepCustom.
    ''' SHOWLOADING and HIDELOADING turn bEnableEvents off and back on around the batch. The row
    ''' steps write into the bound DataRow, so the grid shows the change.
    ''' </summary>
    Private Sub callback_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case "CANCEL"
                    MessageBox.Show("Proceso cancelado por el usuario.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case "SHOWLOADING"
                    bEnableEvents = False
                    LoadingSplash.SetProgressValue(0)
                    LoadingSplash.Show("Espere un momento", "procesando...")
                Case "HIDELOADING"
                    LoadingSplash.Hide()
                    bEnableEvents = True
                Case "PROGRESS"

                    LoadingSplash.SetCaption(e.Response.MssgGral)
                    LoadingSplash.SetDescription(e.Response.MssgDet)
                    LoadingSplash.SetProgressValue(e.Response.IntValue)
                Case "SETROWMESSAGE"
                    Dim row As DataRow = TryCast(e.Response.Obj, DataRow)
                    If Not row Is Nothing Then
                        row("Mensaje") = e.Response.StrValue
                    End If
                Case "UPDATEROW"
                    Dim row As DataRow = TryCast(e.Response.Obj, DataRow)
                    If Not row Is Nothing Then
                        row("EstatusCancelacion") = e.Response.IntValue
                        row("Mensaje") = e.Response.StrValue
                        ' Keeps the display column in step with the numeric status by the same
                        ' mapping LoadPendientes uses.
                        row("Estatus") = CLS_CancelacionCFDI.GetEstatusCancelacion(e.Response.IntValue)
                    End If
                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Exports only when the grid has a data source.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                If Not FacturasGridControl Is Nothing AndAlso Not FacturasGridControl.DataSource Is Nothing Then
                    LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(FacturasGridControl)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("ExportarExcelBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Merges every project's pending requests into one header table. It attaches their detail rows
    ''' through a DataSet relation and returns the header table, which stays in that DataSet so the
    ''' grid can show master and detail. Any failure is rethrown with the method name as a prefix.
    ''' </summary>
    Public Function LoadPendientes(Optional ByVal OnlyInProcess As Boolean = False) As DataTable
        Dim ds As DataSet
        Dim dt, Details As DataTable
        Try

            ds = New DataSet
            dt = New DataTable
            Details = New DataTable
            For Each projects In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(projects.ProjectId)
                Dim BAL = New CLS_FacturasCancelacion_BAL
                Dim dtCancels As DataTable = Nothing
                ' With an empty dictionary each project returns all requests of the current type,
                ' limited to in-process ones when OnlyInProcess is True. With entries, only
                ' projects whose RFC has UUIDs contribute, and OnlyInProcess has no effect.
                If LoadedUUIDsDictionary Is Nothing OrElse LoadedUUIDsDictionary.Count <= 0 Then
                    dtCancels = BAL.GetCancelacionesPendientes(TipoPendiente, OnlyInProcess)
                ElseIf LoadedUUIDsDictionary.ContainsKey(projects.RFC) AndAlso Not LoadedUUIDsDictionary(projects.RFC) Is Nothing AndAlso LoadedUUIDsDictionary(projects.RFC).Count > 0 Then
                    dtCancels = BAL.GetCancelaciones(LoadedUUIDsDictionary(projects.RFC))
                End If

                If Not dtCancels Is Nothing Then
                    ' Adds the display-only columns when the query lacks them, so the assignments
                    ' in the row loop below do not fail.
                    If Not dtCancels.Columns.Contains("Estatus") Then dtCancels.Columns.Add("Estatus", GetType(String))
                    If Not dtCancels.Columns.Contains("Mensaje") Then dtCancels.Columns.Add("Mensaje", GetType(String))
                    If Not dtCancels.Columns.Contains("CFDIEnProduccion") Then dtCancels.Columns.Add("CFDIEnProduccion", GetType(Boolean))
                    Dim ListNODOCS As New List(Of Int32)

                    ' Read per project after the connection switch. Any project not in production
                    ' shows the column and groups the grid by it first.
                    Dim CFDIEnProduccion As Boolean = (New CLS_GeneralConfigBAL).LoadGeneralConfiguracion().CFDIEnProduccion
                    If Not CFDIEnProduccion Then
                        EnProduccionGridColumn.Visible = True
                        EnProduccionGridColumn.Group()
                        EnProduccionGridColumn.GroupIndex = 0
                    End If

                    For Each itemrow As DataRow In dtCancels.Rows
                        ' Collects each non-null NUM_DOC once, so the detail query gets a distinct
                        ' list.
                        If Not IsDBNull(itemrow("NUM_DOC")) AndAlso Not ListNODOCS.Contains(CType(itemrow("NUM_DOC"), Int32)) Then
                            ListNODOCS.Add(CType(itemrow("NUM_DOC"), Int32))
                        End If
                        Dim Estatus As String = CLS_CancelacionCFDI.GetEstatusCancelacion(CType(itemrow("EstatusCancelacion"), Int32))
                        itemrow("Estatus") = Estatus
                        ' A request whose issuer is unknown gets this message. The same blank
                        ' issuer turns the row salmon in RowStyle and makes RespuestaMultiple
                        ' refuse it.
                        If String.IsNullOrWhiteSpace(itemrow("RFCEmisor").ToString()) Then
                            itemrow("Mensaje") = "^ El comprobante no se encuentra en el sistema."
                        End If
                        itemrow("CFDIEnProduccion") = CFDIEnProduccion

                    Next
                    ' The first merge copies the schema into the empty table, and later projects
                    ' add rows to it.
                    dt.Merge(dtCancels)
                    Dim DtPartidas As DataTable = BAL.GetCancelacionesDetails(ListNODOCS)
                    If Not DtPartidas Is Nothing Then
                        Details.Merge(DtPartidas)
                    End If
                End If

            Next

            dt.TableName = "Header"
            Details.TableName = "Details"
            ds.Tables.Add(dt)
            ds.Tables.Add(Details)
            If dt.Columns.Contains("UUID") AndAlso Details.Columns.Contains("UUID_") Then
                ' The last argument False creates no constraints, so detail rows whose UUID_ has
                ' no header are still allowed.
                Dim Rel As New DataRelation("FoliosConsumidos", dt.Columns("UUID"), Details.Columns("UUID_"), False)
                ds.Relations.Add(Rel)
            End If


            Return ds.Tables("Header")
        Catch ex As Exception
            Throw New Exception(String.Format("LoadPendientes: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Builds a default config with the company RFC and current project code and passes it to
    ''' LoadOrSaveFromFile. The result replaces the config. A result with one project or none is
    ''' reset to the company's project alone. Example: a file listing three projects is kept and
    ''' gets Attemps 0; a file listing one is replaced by the company's entry.
    ''' </summary>
    Public Sub LoadXMLConfig()
        Dim objInfo As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo()
        If (objInfo Is Nothing) Then
            Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        End If
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info
        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = objInfo.Rfc, .ProjectId = LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode})
        If CurrentProject Then CancelacionConfigInfo.ProjectsConfig.Clear()
        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile(String.Format("CancelacionConfig_{0}.xml", ProjectId))
        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = objInfo.Rfc, .ProjectId = LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode})
        End If
        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If
    End Sub

    ''' <summary>
    ''' Makes the given project current. It checks the license service, looks the project up locally
    ''' and then through the license service, and on success overwrites GLOBAL.CONFIG's identity and
    ''' the three connection strings. A ProjectId of zero or less changes nothing.
    ''' </summary>
    Public Function ChangeConfig99Connection(ByVal ProjectId As Integer) As Boolean
        Try

            If ProjectId > 0 Then
                Dim Lic = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
                Lic.LicenseServiceActive()

                Dim projectInfo As LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(ProjectId)
                If projectInfo Is Nothing Then
                    projectInfo = Lic.GetProject(ProjectId)
                End If

                Dim ProjectName = String.Empty
                If projectInfo IsNot Nothing AndAlso projectInfo.Id > 0 Then
                    With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                        .ProjectName = projectInfo.ConfigurationName
                        .LicenseSerial = projectInfo.LicenseSerial
                        .LicenseObjectId = projectInfo.LicenseObjectId
                        .ProjectCode = projectInfo.Id

                        .SystemConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.EbookServer, projectInfo.EbookUser, projectInfo.EbookPassword, projectInfo.EbookDatabase)
                        .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.EstuderServer, projectInfo.EstuderUser, projectInfo.EstuderPassword, projectInfo.EstuderDatabase)
                        .PassConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.PasswordServer, projectInfo.PasswordUser, projectInfo.PasswordPassword, projectInfo.PasswordDatabase)

                        ' Sets the older field names to the same three strings, so code that reads
                        ' either set of names gets the new project.
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString

                    End With

                    Return True
                End If

            End If
        Catch ex As Exception
            Throw New Exception(String.Format("ChangeConfig99Connection: {0}", ex.Message))
        End Try
        ' A failure while switching is rethrown. A project that is not found only returns False,
        ' leaving GLOBAL.CONFIG on the previous project. No caller here checks the result, so later
        ' queries in the loop then run against whichever project was active before.
        Return False
    End Function

    ''' <summary>
    ''' Switches to the first configured project whose RFC matches exactly. With no match it always
    ''' throws, and the message depends on whether several projects are configured or only the
    ''' company's.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(ByVal RFC As String)
        Dim CancelacionProjectsConfig As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        If CancelacionProjectsConfig IsNot Nothing Then
            ChangeConfig99Connection(CancelacionProjectsConfig.ProjectId)
            Return
        End If
        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
        End If
        Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
    End Sub

    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim InvoiceFunctions = New CLS_Invoices
        Dim Interface2Guardata = New CLS_Interface2Guardata
        CancelacionBAL.InvoiceFunctions = InvoiceFunctions
        CancelacionBAL.Interface2Guardata = Interface2Guardata
    End Sub

    ''' <summary>
    ''' Throws if no project has the RFC, since Find then returns Nothing.
    ''' </summary>
    Private Function GetProjectId(ByVal RFC As String) As Integer
        Return CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC).ProjectId
    End Function

    ''' <summary>
    ''' For each awaiting request that has no issuer, looks up the CFDI by UUID in the source named
    ''' by DataSource (any letter case) and saves the copied issuer, receiver, folio, date and
    ''' total. An unknown or empty name saves nothing. Failures are rethrown with the method name as
    ''' a prefix.
    ''' </summary>
    Public Sub AutoCompletarInformacionComprobantes(ByVal DataSource As String)

        Try
            Dim BAL As New CLS_FacturasCancelacion_BAL
            Dim Cancelaciones As List(Of CLS_FacturasCancelacion_Info) = BAL.GetCancelacionesPorResponderSinEmisor()
            If Not Cancelaciones Is Nothing AndAlso Cancelaciones.Count > 0 Then
                Dim RCBAL As New CLS_ReceivedComprobanteBAL
                Dim S2 = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.IdGuardataProject)
                Dim gMaestraBAL = New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL With {.ConnectionString = S2}
                Dim gbBook As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                ' Runs before ConnectionString is changed to S2, so this check uses gbBook's
                ' default connection. The two gMaestra checks below use S2.
                Dim GuardataBookCount As Boolean = gbBook.ChkifBookExists("eFact_ReceivedCFD")
                gbBook.ConnectionString = S2
                Dim AuditabookCount As Boolean = gbBook.ChkifBookExists("gMaestra")
                Dim ValidaBook As Boolean = gbBook.ChkifBookExists("gMaestra")

                For Each comprobante In Cancelaciones
                    Select Case DataSource.ToUpper()
                        ' Gated on the gMaestra check. No local comprobante exists for this
                        ' source, so all four ids are set to zero.
                        Case "AUDITANET"
                            If Not ValidaBook Then Continue For
                            Dim cmpA = New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL().GetEntityObjectByUUID(comprobante.UUID, S2)
                            If Not cmpA Is Nothing Then
                                comprobante.TipoComprobante = cmpA.TipoComprobante.ToString().Substring(0, 1).ToUpper()
                                comprobante.FechaEmision = cmpA.FechaFacturacion
                                comprobante.RFCEmisor = cmpA.RFCEmisor
                                comprobante.RFCReceptor = cmpA.RFCReceptor
                                comprobante.FolioNumber = cmpA.Folio
                                comprobante.FolioSerie = cmpA.Serie
                                comprobante.Total = cmpA.Total
                                comprobante.ComprobanteId = 0
                                comprobante.ComprobanteBookId = 0
                                comprobante.OperacionId = 0
                                comprobante.OperacionBookId = 0
                                comprobante.EmisorRazonSocial = cmpA.RazonSocialEmisor
                                comprobante.ReceptorRazonSocial = cmpA.RazonSocialReceptor
                                BAL.Save(comprobante)
                            End If
                        ' Also gated on the gMaestra check, and it also zeroes the ids. The record
                        ' comes from gMaestraBAL on S2.
                        Case "GUARDATA"
                            If Not AuditabookCount Then Continue For
                            Dim cmpG As LORVAVEX.MINETRA.Satelites.Facturak.Entity.CLS_gMaestraInfo = gMaestraBAL.GetEntityObjectsByUUID(comprobante.UUID, S2)
                            If Not cmpG Is Nothing Then
                                comprobante.TipoComprobante = cmpG.TipoComprobante.ToString().Substring(0, 1).ToUpper()
                                comprobante.FechaEmision = cmpG.FechaFacturacion
                                comprobante.RFCEmisor = cmpG.RFCEmisor
                                comprobante.RFCReceptor = cmpG.RFCReceptor
                                comprobante.FolioNumber = cmpG.Folio
                                comprobante.FolioSerie = cmpG.Serie
                                comprobante.Total = cmpG.Total
                                comprobante.ComprobanteId = 0
                                comprobante.ComprobanteBookId = 0
                                comprobante.OperacionId = 0
                                comprobante.OperacionBookId = 0
                                comprobante.EmisorRazonSocial = cmpG.RazonSocialEmisor
                                comprobante.ReceptorRazonSocial = cmpG.RazonSocialReceptor
                                BAL.Save(comprobante)
                            End If
                        ' Gated on the eFact_ReceivedCFD check. This branch alone copies the real
                        ' comprobante and operation ids.
                        Case "VALIDANET"
                            If GuardataBookCount Then
                                Dim cmp As CLS_ComprobanteInfo = RCBAL.GetComprobante(comprobante.UUID)
                                If Not cmp Is Nothing Then
                                    With comprobante
                                        .TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(cmp.OperationType), TypeCFD).ToString().Substring(0, 1)
                                        .FechaEmision = cmp.InvoiceDate
                                        .RFCEmisor = cmp.EmisorRFC
                                        .RFCReceptor = cmp.ReceptorRfc
                                        .FolioNumber = cmp.FolioNumber
                                        .FolioSerie = cmp.FolioSeries
                                        .Total = cmp.Total
                                        .ComprobanteId = cmp.Id
                                        .ComprobanteBookId = cmp.ComprobanteBookId
                                        .OperacionId = cmp.OperationId
                                        .OperacionBookId = cmp.OperationBookId
                                        .EmisorRazonSocial = cmp.EmisorName
                                        .ReceptorRazonSocial = cmp.ReceptorName
                                    End With
                                    BAL.Save(comprobante)
                                End If
                            End If
                    End Select
                Next
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("AutoCompletarInformacionComprobantes: {0}", ex.Message))
        End Try

    End Sub

    Private Sub FacturasGridControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FacturasGridControl.Click

    End Sub

    ''' <summary>
    ''' Reads through whichever project connection is active, so callers switch projects first when
    ''' they need a given one.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Return New CLS_FacturasCancelacion_BAL().GetLastVerify()
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Answers the given UUIDs one row at a time and reports each result through Callback, which
    ''' updates the rows and progress. A row that fails gets its own message and the loop goes on.
    ''' FINISHED reports how many rows were answered, and HIDELOADING always fires at the end.
    ''' </summary>
    Private Sub RespuestaMultiple(ByVal UUIDList As List(Of String), ByVal CancelacionesPendientes As DataTable, ByVal AceptarCancelacion As Boolean,
                                  Optional ByVal CorreoProveedor As String = Nothing, Optional ByVal Motivo As String = Nothing)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})
            Dim UUIDs As String = String.Empty
            ' Builds a quoted list for the DataTable filter, skipping blank entries. Example: [u1,
            ' "", u2] gives 'u1','u2'.
            For Each uuid In UUIDList
                If Not String.IsNullOrWhiteSpace(uuid) Then
                    If Not String.IsNullOrWhiteSpace(UUIDs) Then UUIDs &= ","
                    UUIDs &= String.Format("'{0}'", uuid)
                End If
            Next
            ' Sorting by RFCReceptor keeps each receiver's rows together, so the project switch
            ' below happens once per receiver. Example: receivers A, A, B give two switches.
            Dim SelectedRows As DataRow() = CancelacionesPendientes.Select(String.Format("UUID in ({0})", UUIDs), "RFCReceptor")
            Dim PreviusRFCReceptor As String = String.Empty
            Dim CurrentRFCReceptor As String = String.Empty
            Dim BALComprobante As CLS_ComprobanteBAL = Nothing
            Dim BALCancelaciones As CLS_FacturasCancelacion_BAL = Nothing
            Dim BALSupplier As CLS_SupplierBAL = Nothing


            Dim BALCancelacionesCFDI As CLS_CancelacionCFDI = Nothing
            Dim BALObservaciones As LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraObservaciones_BAL = Nothing

            Dim Pro9Dictionary As New Dictionary(Of String, String)
            Dim GeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = Nothing
            Dim contador As Integer = 0
            For i As Integer = 0 To SelectedRows.Length - 1
                Dim row As DataRow = SelectedRows(i)
                Try
                    ' The percentage counts rows done so far. Example: the second of four rows
                    ' gives 50. Math.Max avoids dividing by zero.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Procesando {0} de {1}", i + 1, SelectedRows.Count), .IntValue = (100 * (i + 1)) / (Math.Max(1, SelectedRows.Length))})
                    CurrentRFCReceptor = row("RFCReceptor").ToString()


                    ' The business objects are rebuilt only after the switch, because they use the
                    ' connection that is active at that time.
                    If Not CurrentRFCReceptor = PreviusRFCReceptor Then
                        ChangeConfig99ConnectionByRFC(CurrentRFCReceptor)
                        BALComprobante = New CLS_ComprobanteBAL
                        BALCancelaciones = New CLS_FacturasCancelacion_BAL
                        BALSupplier = New CLS_SupplierBAL
                        BALCancelacionesCFDI = New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(BALCancelacionesCFDI)
                        BALObservaciones = New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraObservaciones_BAL
                        GeneralConfig = (New CLS_GeneralConfigBAL).LoadGeneralConfiguracion()
                        PreviusRFCReceptor = CurrentRFCReceptor
                    End If


                    ' Each check below throws, and the per-row Catch turns that into a message on
                    ' the row.
                    Dim CancelacionInfo As CLS_FacturasCancelacion_Info = BALCancelaciones.GetCancelacionInfo(row("UUID").ToString)

                    If CancelacionInfo Is Nothing Then
                        Throw New Exception("No se encontró el comprobante.")
                    End If
                    If Not CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then
                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    End If
                    If String.IsNullOrWhiteSpace(CancelacionInfo.RFCEmisor) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")
                    End If

                    Dim msgError As String = String.Empty
                    If AceptarCancelacion Then

                        ' When the project is not in production, nothing is sent and the row only
                        ' gets a test message. The counter still counts it as answered.
                        If GeneralConfig IsNot Nothing AndAlso GeneralConfig.CFDIEnProduccion Then
                            BALCancelacionesCFDI.AceptarCancelacion(CancelacionInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(msgError) Then msgError &= ", "
                            msgError &= String.Format("Prueba de Aceptación Completa.")
                        End If
                    Else

                        If GeneralConfig IsNot Nothing AndAlso GeneralConfig.CFDIEnProduccion Then
                            BALCancelacionesCFDI.RechazarCancelacion(CancelacionInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(msgError) Then msgError &= ", "
                            msgError &= String.Format("Prueba de Rechazo Completa.")
                        End If
                    End If
                    contador += 1
                    CancelacionInfo = BALCancelaciones.GetCancelacionInfo(CancelacionInfo.UUID)
                    ' The status is read again after the answer. A supplier is notified only when
                    ' the request is now accepted or rejected.
                    If CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Aceptada OrElse CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Rechazado Then

                        Try
                            ' The supplier email comes from CorreoProveedor for a one-row batch,
                            ' then from the per-batch cache by issuer RFC, then from the supplier
                            ' record, which is cached once found.
                            If SelectedRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                CancelacionInfo.EmailEmisor = CorreoProveedor
                            ElseIf Pro9Dictionary.ContainsKey(CancelacionInfo.RFCEmisor) Then
                                CancelacionInfo.EmailEmisor = Pro9Dictionary(CancelacionInfo.RFCEmisor)
                            Else
                                Dim SUPP As CLS_SupplierInfo = BALSupplier.GetEntityObjectByRfc(CancelacionInfo.RFCEmisor)
                                If Not SUPP Is Nothing AndAlso Not String.IsNullOrWhiteSpace(SUPP.Email) Then
                                    Pro9Dictionary.Add(CancelacionInfo.RFCEmisor, SUPP.Email)
                                    CancelacionInfo.EmailEmisor = Pro9Dictionary(CancelacionInfo.RFCEmisor)
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                        Try
                            If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                ' Adds the admin address after a semicolon, or uses it alone when
                                ' no supplier address was found.
                                If Not String.IsNullOrWhiteSpace(CancelacionInfo.EmailEmisor) Then CancelacionInfo.EmailEmisor &= ";"
                                CancelacionInfo.EmailEmisor &= CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch ex As Exception

                        End Try

                        Try
                            CancelacionInfo.EmailEmisor = CancelacionInfo.EmailEmisor
                            Dim motivoCancel As String
                            ' A custom Motivo is used only for a one-row batch. Larger batches use
                            ' the fixed accepted or rejected text.
                            If SelectedRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                motivoCancel = Motivo
                            Else
                                motivoCancel = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")

                            End If
                            BALCancelacionesCFDI.NotificarRespuestaAProveedor(CancelacionInfo, Not AceptarCancelacion, motivoCancel)
                        Catch ex As Exception
                            If String.IsNullOrWhiteSpace(msgError) Then msgError &= ", "
                            msgError = String.Format("No fue posible notificar al proveedor: {0}", ex.Message)
                        End Try
                    End If

                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .Obj = row, .StrValue = msgError, .IntValue = CancelacionInfo.EstatusCancelacion})
                Catch ex As Exception
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETROWMESSAGE", .Obj = row, .StrValue = ex.Message})
                End Try
            Next
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Proceso finalizado", .MssgDet = String.Format("Respondidos {0} de {1}", contador, SelectedRows.Count), .IntValue = 100})
            ' Pauses half a second between the final progress update and FINISHED.
            Threading.Thread.Sleep(500)
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = String.Format("Proceso finalizado.{0}Respondidos {1} de {2}", vbNewLine, contador, SelectedRows.Count)})
        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("RespuestaMultiple: {0}", ex.Message)})
        Finally
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the receiver's project before the lookup. A failed switch returns Nothing, while
    ''' the one-argument overload returns an empty string when nothing is found.
    ''' </summary>
    Private Function LoadSupplierEmail(ByVal RFCEmisor As String, ByVal RfcReceptor As String) As String
        Try
            ChangeConfig99ConnectionByRFC(RfcReceptor)
            Return LoadSupplierEmail(RFCEmisor)
        Catch : End Try
        Return Nothing
    End Function

    Private Function LoadSupplierEmail(ByVal RFCEmisor As String) As String
        Try
            Dim SuppBAL = New CLS_SupplierBAL
            Dim rfc As CLS_SupplierInfo = SuppBAL.GetEntityObjectByRfc(RFCEmisor)
            If Not rfc Is Nothing AndAlso Not String.IsNullOrWhiteSpace(rfc.Email) Then
                Return rfc.Email
            End If
        Catch : End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Accepts in-process requests whose age in hours is at least RejectAfterHours and at most 72,
    ''' and records each accepted UUID under its RFC in the caller's dictionary. Example: with
    ''' RejectAfterHours 48, a request 50 hours old is accepted and one 80 hours old is skipped. It
    ''' reloads with no status filter and shows errors instead of rethrowing.
    ''' </summary>
    Private Sub AceptarSolicitudAutomatico(ByVal Mensajes As Dictionary(Of String, List(Of String)))


        Dim WSCSplashScreen = New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            ' A limit of zero or less turns the feature off. Exit Sub still runs Finally.
            If CancelacionConfigInfo.GeneralConfig.RejectAfterHours <= 0 Then Exit Sub
            WSCSplashScreen.ShowWaitForm()
            WSCSplashScreen.SetWaitFormCaption("Espere un momento...")
            WSCSplashScreen.SetWaitFormDescription("Verificando solicitudes")
            Dim datatable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
            If Not datatable Is Nothing AndAlso datatable.Rows.Count > 0 Then
                For i As Integer = 0 To datatable.Rows.Count - 1
                    If Not FacturasGridView.IsGroupRow(i) Then
                        If (datatable.Rows(i)("FechaEmision") IsNot DBNull.Value) Then
                            Dim FechaEmision As Date = Date.Parse(datatable.Rows(i)("FechaSolicitud"))
                            ' DateDiff by hour counts hour boundaries crossed, not whole elapsed
                            ' hours.
                            If DateDiff(DateInterval.Hour, FechaEmision, Date.Now) >= CancelacionConfigInfo.GeneralConfig.RejectAfterHours AndAlso DateDiff(DateInterval.Hour, FechaEmision, Date.Now) <= 72 Then
                                Dim RFC As String = datatable.Rows(i)(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, "RFCEmisor", "RFCReceptor"))
                                ChangeConfig99ConnectionByRFC(RFC)
                                Dim GeneralConfig = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()
                                Dim ComprobantesBAL = New CLS_ComprobanteBAL

                                Dim CancelacionInfo As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(datatable.Rows(i)("UUID").ToString)
                                ' The status is read again from the database, so a request
                                ' answered since the grid loaded is left alone.
                                If Not CancelacionInfo Is Nothing AndAlso CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then
                                    WSCSplashScreen.SetWaitFormCaption("Solicitudes Aceptadas")
                                    WSCSplashScreen.SetWaitFormDescription("Enviando respuesta...")
                                    CancelacionInfo.MotivoCancelacion = "Cancelación Automática por Plazo de vencido"
                                    Dim CancelacionesBAL = New CLS_CancelacionCFDI
                                    InstanceCancelacionCFDI(CancelacionesBAL)
                                    CancelacionesBAL.AceptarCancelacion(CancelacionInfo.UUID, CancelacionInfo.MotivoCancelacion)
                                    If Mensajes.ContainsKey(RFC) Then
                                        Mensajes(RFC).Add(CancelacionInfo.UUID)
                                    Else
                                        Dim ls = New List(Of String)
                                        ls.Add(CancelacionInfo.UUID)
                                        Mensajes.Add(RFC, ls)
                                    End If
                                    Dim MensajeError As String = Nothing
                                    Try

                                        If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                            CancelacionInfo.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                                        End If
                                        ' A failed notification is only stored in MensajeError.
                                        ' The acceptance already sent still stands.
                                        CancelacionesBAL.NotificarRespuestaAProveedor(CancelacionInfo, False, CancelacionInfo.MotivoCancelacion)


                                    Catch ex As Exception
                                        MensajeError &= ex.Message
                                    End Try


                                End If
                            End If
                        End If
                    End If
                Next
                FacturasGridControl.DataSource = LoadPendientes()

            End If


        Catch ex As Exception
            MessageBox.Show(String.Format("AceptarSolicitudAutomatico: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If WSCSplashScreen.IsSplashFormVisible Then
                WSCSplashScreen.CloseWaitForm()
            End If
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Rejects in-process requests whose CFDI was issued before a cutoff that is RejectPrevious
    ''' years or months back, once RejectAfterHours have passed since the request. It reloads with
    ''' no status filter, logs failed notifications and rethrows other errors for the caller's
    ''' handler.
    ''' </summary>
    Private Sub RechazarSolicitudAutomatico()
        Dim WSCSplashScreen = New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try

            WSCSplashScreen.ShowWaitForm()
            WSCSplashScreen.SetWaitFormCaption("Espere un momento...")
            WSCSplashScreen.SetWaitFormDescription("Verificando solicitudes")
            Dim datatable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
            If Not datatable Is Nothing AndAlso datatable.Rows.Count > 0 Then
                For i As Integer = 0 To datatable.Rows.Count - 1
                    If Not FacturasGridView.IsGroupRow(i) Then
                        If (datatable.Rows(i)("FechaEmision") IsNot DBNull.Value) AndAlso (datatable.Rows(i)("FechaSolicitudCancelacion") IsNot DBNull.Value) Then
                            ' Both dates are parsed from the column values as text. Rows without
                            ' a FechaSolicitudCancelacion are skipped.
                            Dim FechaEmision As Date = Date.Parse(datatable.Rows(i)("FechaEmision"))
                            Dim FechaSolicitud As Date = Date.Parse(datatable.Rows(i)("FechaSolicitudCancelacion"))
                            Dim Date1 As Date = Date.Now

                            ' Only the exact text "Años" counts in years. Any other value, empty
                            ' included, counts in months. Example: RejectPrevious 2 in months sets
                            ' the cutoff two months back, so a CFDI issued three months ago
                            ' qualifies.
                            If CancelacionConfigInfo.GeneralConfig.TypeRejectPrevious = "Años" Then
                                Date1 = Date1.AddYears(-CancelacionConfigInfo.GeneralConfig.RejectPrevious)
                            Else
                                Date1 = Date1.AddMonths(-CancelacionConfigInfo.GeneralConfig.RejectPrevious)
                            End If
                            If FechaEmision < Date1 Then
                                ' When RejectAfterHours is zero or less, any request dated in the
                                ' past meets this condition.
                                If (DateAndTime.Now - FechaSolicitud).TotalHours >= CancelacionConfigInfo.GeneralConfig.RejectAfterHours Then
                                    Dim RFC As String = datatable.Rows(i)(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.POR_RESPONDER, "RFCEmisor", "RFCReceptor"))
                                    ChangeConfig99ConnectionByRFC(RFC)
                                    Dim GeneralConfig = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()
                                    Dim ComprobantesBAL = New CLS_ComprobanteBAL

                                    Dim CancelacionInfo As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(datatable.Rows(i)("UUID").ToString)
                                    If Not CancelacionInfo Is Nothing AndAlso CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then
                                        WSCSplashScreen.SetWaitFormCaption("Solicitudes Rechazadas")
                                        WSCSplashScreen.SetWaitFormDescription("Enviando respuesta...")
                                        CancelacionInfo.MotivoCancelacion = "Cancelación RECHAZADA Automáticamente por meses anteriores"
                                        Dim CancelacionesBAL = New CLS_CancelacionCFDI
                                        Dim cancel = New CLS_Cancelacion_BAL
                                        InstanceCancelacionCFDI(CancelacionesBAL)
                                        ' The rejection is sent before the notification, so a
                                        ' failed email is only logged and does not undo it.
                                        CancelacionesBAL.RechazarCancelacion(CancelacionInfo.UUID, CancelacionInfo.MotivoCancelacion)
                                        Dim MensajeError As String = Nothing
                                        Try
                                            ' The timestamp is set on the object passed to the
                                            ' notification template, not on a saved record.
                                            CancelacionInfo.FechaCancelacion = DateTime.Now
                                            If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                                CancelacionInfo.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                                            End If
                                            cancel.NotificarRespuestaAProveedorPlantilla(CancelacionInfo, True, CancelacionInfo.MotivoCancelacion)


                                        Catch ex As Exception
                                            MensajeError &= ex.Message
                                            LOG(String.Format("No fue posible notificar al proveedor. UUID: {0} Error: {1}", CancelacionInfo.UUID, MensajeError))
                                        End Try

                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
                FacturasGridControl.DataSource = LoadPendientes()

            End If


        Catch ex As Exception
            Throw New Exception("Error al rechazar solicitud de cancelacion: " & ex.Message)
        Finally
            If WSCSplashScreen.IsSplashFormVisible Then
                WSCSplashScreen.CloseWaitForm()
            End If
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Collects the selected rows whose status is in process and opens PendingRequestsForm modally
    ''' to accept or reject them. After the dialog closes it reloads the in-process list. If no
    ''' selected row qualifies, nothing happens and no message appears.
    ''' </summary>
    Private Sub ObtenerSolicitudesSeleccionadas(ByVal AceptarSolicitud As Boolean)

        Try
            Dim SelectedList = New List(Of Integer)
            For Each selectedRow As Integer In FacturasGridView.GetSelectedRows()
                If Not FacturasGridView.IsGroupRow(selectedRow) Then
                    SelectedList.Add(selectedRow)
                End If
            Next
            If SelectedList.Count <= 0 Then
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim list As List(Of String) = New List(Of String)

            For Each i As Integer In SelectedList
                ' The status cell's display text must convert to a number. Text that does not
                ' convert throws, and the wrapper below reports it to the button handler.
                If CType(FacturasGridView.GetRowCellDisplayText(i, "EstatusCancelacion".ToUpper()), Double) = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then
                    list.Add(Convert.ToString(FacturasGridView.GetRowCellDisplayText(i, "UUID")))
                End If
            Next

            If list IsNot Nothing AndAlso list.Count > 0 Then
                Dim frm = New PendingRequestsForm With {.UUIDs = list, .AceptarSolicitudes = AceptarSolicitud}
                frm.ShowDialog()
                FacturasGridControl.DataSource = LoadPendientes(True)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("ObtenerSolicitudesSeleccioandas: {0}", ex.Message))
        End Try

    End Sub

#End Region

End Class
