' Shows pending invoice cancellations in one of two modes, those waiting on customers' answers or
' those waiting on the user's answer to suppliers, and queries the SAT about them for every
' configured project. Loading reads the cancellation configuration, switches the data connection
' to each project in turn, fills the grid and indexes the loaded UUIDs by RFC in
' LoadedUUIDsDictionary. The consult button validates the selected rows in customers mode and asks
' for confirmation unless the run is unattended. It then queries each project and merges the
' consulted UUIDs into that same dictionary. Finally it starts an external process for each
' project that still has documents without a cancellation request date. Both handlers block
' re-entry through bEnableEvents and restore it in Finally, and in unattended mode (ProcessAuto)
' messages go to BitProcessAutomatic instead of message boxes and the form closes itself.
Imports DevExpress.XtraEditors
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Comunication
Imports LORVAVEX.PROCNASA.Exceptions
Imports System.Collections.Generic
Imports System.IO
Imports System.Data
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.PROCNASA.Controls

Partial Public Class PendingCancellationsForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    Friend WithEvents ConsultarPendientesBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents VerAcuseXmlBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents RespuestaRibbonPageGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup
    Friend WithEvents LabelControlConsulta As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FacturasGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents FacturasGridView As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents RFCEmisorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents RFCReceptorGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents FechaSolicitudCancelacionGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Friend WithEvents StatusBarButtonItem As DevExpress.XtraBars.BarButtonItem
    Friend WithEvents FechaAltaGridColumn As DevExpress.XtraGrid.Columns.GridColumn
    Public WithEvents SatBrowserHide As System.Windows.Forms.WebBrowser

    ''' <summary>
    ''' UUIDs grouped by RFC: the issuer RFC in customers mode and the receiver RFC otherwise when
    ''' the form loads, and the configured project RFC when consultation results are merged. For
    ''' example, rows (A, u1), (A, u2) and (B, u3) give {A: [u1, u2], B: [u3]}.
    ''' </summary>
    Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
    Private Callback As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    Private LoadingSplash As CTRL_LoadingSplash
    Public exitprocess As Boolean = False
    Private CancelacionBAL As New CLS_CancelacionCFDI
    Private path As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogWSC")
    Dim BitProcessAuto As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOGSAT")
    ''' <summary>
    ''' The consult handler builds its own local SplashScreenManager with the same settings, so this
    ''' field is not the one that handler shows or closes.
    ''' </summary>
    Dim splash As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
    Public generarlog As Boolean = True
    ''' <summary>
    ''' Read once from the global configuration when the form is created; the per-project loops
    ''' track the current project in the Project property instead.
    ''' </summary>
    Private ProjectId As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode

#Region "Properties"

    ''' <summary>
    ''' Selects the mode: it decides the grid caption and grouping, which query runs in the consult
    ''' handler and which RFC keys LoadedUUIDsDictionary on load.
    ''' </summary>
    Public Property TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion
    Public Property EnviarUUID As String
    Public Property ContAuto As Integer
    Public Property ProjectandUUIDs As New Dictionary(Of String, String)
    Public Property Project As String
    Public Property isWSC As Boolean
    ''' <summary>
    ''' When True the form runs unattended: every outcome goes to BitProcessAutomatic instead of a
    ''' message box, no confirmation is asked, and the form closes after finishing or failing.
    ''' </summary>
    Public Property ProcessAuto As Boolean
    ''' <summary>
    ''' Checked once in Load's Finally to trigger the consult button as soon as loading ends, then
    ''' reset so it fires only once.
    ''' </summary>
    Public Property ExecuteClic As Boolean

#End Region

    Public Sub New()
        InitializeComponent()
        ' Grid column and summary field names are upper-cased so they match the upper-case names
        ' this form uses for lookups, such as "UUID".ToUpper. Without this step, cell reads by
        ' field name would not find their columns.
        For Each oColumn As GridColumn In FacturasGridView.Columns
            oColumn.FieldName = oColumn.FieldName.ToUpper.Trim
            For Each oSummary As GridColumnSummaryItem In oColumn.Summary
                oSummary.FieldName = oSummary.FieldName.ToUpper.Trim
            Next
        Next
        ' The preview field is upper-cased for the same reason, so that the preview row binds to
        ' the same upper-cased names.
        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper
    End Sub

    Private Sub PendingCancellationsForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' bEnableEvents acts as a re-entry guard: it is cleared while loading runs and set again
        ' in Finally, including after an exception.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            EnviarUUID = String.Empty
            ContAuto = 0
            Try

                FormNameBarStaticItem.Caption = Me.Name

                LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.BarButtonLoader, DevExpress.Utils.HorzAlignment.Center)

                Callback = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack

                ' CancelacionConfigInfo is read right after this call. The title suffix is skipped
                ' when it is Nothing, but the project loop below dereferences it, so a missing
                ' configuration ends in the Catch.
                LoadXMLConfig()

                If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
                    ' One project appends its RFC to the title, for example "Pendientes" becomes
                    ' "Pendientes[RFC1]". More than one project appends the fixed multi-company
                    ' tag, and zero projects leave the title unchanged.
                    If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Text &= String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig.Item(0).RFC)
                    ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        Text &= "[MULTIEMPRESA]"
                    End If
                End If


                ' Customers mode groups by issuer RFC. Suppliers mode groups by receiver RFC and
                ' also hides the XML acknowledgement button. Any other value keeps the designer
                ' layout.
                Select Case TipoPendiente
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisClientes
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        RFCEmisorGridColumn.GroupIndex = 0
                        RFCEmisorGridColumn.Group()
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisProveedores
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        RFCReceptorGridColumn.GroupIndex = 0
                        RFCReceptorGridColumn.Group()
                        VerAcuseXmlBarButtonItem.Visibility = BarItemVisibility.Never
                End Select

                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
                ' The answer group is shown for every mode except customers mode, since only the
                ' supplier-side list is answered by the user.
                RespuestaRibbonPageGroup.Visible = TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisClientes

                ' The WSC path only logs in and never fills the grid, so LoadedUUIDsDictionary
                ' stays empty in that mode.
                If isWSC Then
                    LOG("se loguea en el SAT")
                    LoginSat()
                Else
                    ' The connection is switched to each project before any work, so the
                    ' completion step runs against that project's data. In suppliers mode an empty
                    ' DataSource setting completes data through the business object, and otherwise
                    ' through this form's method with that data source.
                    For Each item As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                        ChangeConfig99Connection(item.ProjectId)
                        Project = item.ProjectId
                        If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisProveedores Then
                            Dim oCancelacionBAL As New CLS_CancelacionCFDI
                            InstanceCancelacionCFDI(oCancelacionBAL)
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                oCancelacionBAL.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If

                        End If
                    Next

                    ' The grid is filled once, after every project has been visited. The table it
                    ' returns is then scanned to seed LoadedUUIDsDictionary.
                    FacturasGridControl.DataSource = LoadPendientes(True)

                    If FacturasGridControl.DataSource IsNot Nothing Then
                        Dim tabla As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                        If (Not tabla Is Nothing) Then
                            For Each row As DataRow In tabla.Rows
                                Dim key As String = If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisClientes, row("RFCEmisor".ToUpper).ToString, row("RFCReceptor".ToUpper).ToString)
                                Dim value As String = row("UUID".ToUpper).ToString
                                ' Rows with a DBNull or blank UUID are skipped. Duplicates are not
                                ' checked here, so two rows with the same RFC and UUID add it
                                ' twice.
                                If Not IsDBNull(row("UUID".ToUpper)) AndAlso Not String.IsNullOrWhiteSpace(CStr(row("UUID".ToUpper))) Then
                                    If LoadedUUIDsDictionary.ContainsKey(key) Then
                                        LoadedUUIDsDictionary.Item(key).Add(value)
                                    Else
                                        LoadedUUIDsDictionary.Add(key, New List(Of String) From {value})
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If


                ' A failure while restoring the saved grid layout is swallowed, so the form still
                ' opens with the designer layout.
                Try
                    Dim gridControl As New Common.Classes.CLS_xtraGridControl
                    gridControl.RestoreDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
                Catch
                End Try

            Catch ex As Exception
                ' Unattended runs log the error and close. For WSC, Close is called and the
                ' message box is still shown afterwards.
                If ProcessAuto Then
                    BitProcessAutomatic(ex.Message)
                    Close()
                Else
                    If isWSC Then
                        Close()
                    End If
                    MessageBox.Show(String.Format("PendingCancellationsForm_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True

                ' The click is raised only after bEnableEvents is set again, so a handler that
                ' checks that flag does not skip it.
                If ExecuteClic Then
                    ExecuteClic = False
                    ConsultarPendientesBarButtonItem.PerformClick()
                End If

            End Try
        End If
    End Sub
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If bEnableEvents Then
            ' The same re-entry guard as Load. Every Return and Exit Sub inside the Try still
            ' passes through Finally, which sets it back.
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            ContAuto = 0
            EnviarUUID = String.Empty

            Dim splash As SplashScreenManager = New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                Dim projectandfacs As New Dictionary(Of String, List(Of String))
                ' Only customers mode reads the grid selection. Suppliers mode skips this block
                ' and queries every pending item of each project.
                If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisClientes Then
                    Dim datos As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                    If datos Is Nothing OrElse datos.Rows.Count <= 0 Then
                        If splash.IsSplashFormVisible Then
                            splash.CloseWaitForm()
                        End If
                        If ProcessAuto Then
                            BitProcessAutomatic("No hay cancelaciones pendientes.")
                        Else
                            MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Return
                    End If
                    Dim selectedRows As New List(Of Integer)
                    ' Group rows have negative handles and are excluded, so selecting only a group
                    ' header counts as no selection.
                    For Each row As Integer In FacturasGridView.GetSelectedRows

                        If Not FacturasGridView.IsGroupRow(row) Then
                            selectedRows.Add(row)
                        End If

                    Next


                    If selectedRows.Count <= 0 Then
                        If splash.IsSplashFormVisible Then
                            splash.CloseWaitForm()
                        End If
                        If ProcessAuto Then
                            BitProcessAutomatic("No ha seleccionado ninguna factura.")
                        Else
                            MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Return
                    End If

                    For Each rowindex As Integer In selectedRows
                        Dim estatus As CLS_FacturasCancelacion_Info.eEstatusCancelacion = CInt(FacturasGridView.GetRowCellValue(rowindex, "EstatusCancelacion".ToUpper))
                        Dim serie As String = CStr(FacturasGridView.GetRowCellValue(rowindex, "FolioSerie".ToUpper))
                        Dim folio As String = CStr(FacturasGridView.GetRowCellValue(rowindex, "FolioNumber".ToUpper))
                        Dim rfc As String = CStr(FacturasGridView.GetRowCellValue(rowindex, "RFCEmisor".ToUpper))
                        ' A single selected row that is not in cancellation aborts the whole run
                        ' before any query. Only that row's series and folio are reported.
                        If estatus <> CLS_FacturasCancelacion_Info.eEstatusCancelacion.EnCancelacion Then
                            If ProcessAuto Then
                                BitProcessAutomatic(String.Format("El comprobante [Serie: {0}] [Folio: {1}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", serie, folio))
                            Else
                                MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", serie, folio), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                            Return
                        End If

                        Dim uuid As String = FacturasGridView.GetRowCellValue(rowindex, "UUID".ToUpper).ToString
                        ' Selected UUIDs are grouped by issuer RFC so they can be matched to a
                        ' configured project later. For example, rows (A, u1), (B, u2) and (A, u3)
                        ' give {A: [u1, u3], B: [u2]}.
                        If projectandfacs.ContainsKey(rfc) Then
                            projectandfacs(rfc).Add(uuid)
                        Else
                            projectandfacs.Add(rfc, New List(Of String) From {uuid})
                        End If
                    Next
                End If

                If Not ProcessAuto Then
                    ' Answering No leaves through Exit Sub. Finally still runs, so pending entries
                    ' in ProjectandUUIDs are still processed and the table is refreshed.
                    If MessageBox.Show(String.Format("¿Consultar las cancelaciones pendientes en el SAT?{0}Advertencia!, este proceso puede consumir Folios.", ControlChars.NewLine), "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                        Exit Sub
                    End If
                End If


                splash.ShowWaitForm()
                splash.SetWaitFormCaption("Espere un momento...")
                splash.SetWaitFormDescription("Consultando en el SAT.")

                MyBase.SetProgramMessage("Consultando...")
                ' One list is shared by every project's query call, so each call receives what
                ' earlier projects in the loop already put in it.
                Dim arrayUUIDConsulted As New List(Of String)
                LOG("Consulta al PAC")
                For Each item As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ' Each project has its own Try, so a failure is reported for that project and
                    ' the loop moves on to the next one.
                    Try

                        ChangeConfig99Connection(item.ProjectId)
                        Project = item.ProjectId
                        LOG(item.ProjectId.ToString)
                        Dim cancelacion As New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(cancelacion)

                        Select Case TipoPendiente
                            Case CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisClientes
                                ' The UUIDs come from the rows selected for this configured RFC.
                                ' A configured RFC with no selected row is skipped.
                                If projectandfacs.ContainsKey(item.RFC) Then
                                    cancelacion.ConsultarRespuestasPendientesDeClientes(0, arrayUUIDConsulted, projectandfacs(item.RFC), True, Nothing)
                                End If
                            Case CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisProveedores
                                ' Suppliers mode queries all pending answers of the current
                                ' project and then completes document data, choosing the same way
                                ' as on load depending on whether DataSource is empty.
                                cancelacion.ConsultarRespuestasPendientesAProveedores(arrayUUIDConsulted, True)

                                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                    cancelacion.AutoCompletarInformacionComprobantes()
                                Else
                                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                                End If
                        End Select


                        ' The UUIDs this query consulted are merged under the project's RFC, and
                        ' duplicates are skipped. For example, {A: [u1]} plus consulted [u1, u2]
                        ' gives {A: [u1, u2]}.
                        If cancelacion.LastConsultedUUIDs IsNot Nothing Then
                            For Each uuid As String In cancelacion.LastConsultedUUIDs
                                If LoadedUUIDsDictionary.ContainsKey(item.RFC) Then
                                    If Not LoadedUUIDsDictionary.Item(item.RFC).Contains(uuid) Then
                                        LoadedUUIDsDictionary.Item(item.RFC).Add(uuid)
                                    End If
                                Else
                                    LoadedUUIDsDictionary.Add(item.RFC, New List(Of String) From {uuid})
                                End If
                            Next
                        End If

                    Catch ex As Exception
                        If ProcessAuto Then
                            BitProcessAutomatic(String.Format("Ocurrio un conflicto al consultar con el PAC. ProjectId:{0}  RFC: {1}  Error: {2}", item.ProjectId, item.RFC, ex.Message))
                        Else
                            MessageBox.Show(String.Format("Ocurrio un conflicto al consultar con el PAC. ProjectId:{0}  RFC: {1}  Error: {2}", item.ProjectId, item.RFC, ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If

                    End Try
                Next

                ' The argument is True only in suppliers mode. The refresh that follows the
                ' external processes always passes True.
                FacturasGridControl.DataSource = LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.DeMisProveedores)

                FacturasGridView.BestFitColumns()
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If

                ' This second pass runs per project after the SAT queries. It starts the external
                ' process only when the business object reports documents that still lack a
                ' cancellation request date, and otherwise it just logs.
                For Each item As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(item.ProjectId)
                    Project = item.ProjectId
                    Try
                        Dim ComprobantesACancelarNeBal As New CLS_ComprobantesACancelar_BAL
                        If ComprobantesACancelarNeBal.ComprobantesACancelarSinFechaDeSolicitudDeCancelacion Then
                            LOG(String.Format("Iniciando Proceso de consulta. ProjectId:{0}  RFC: {1}", item.ProjectId, item.RFC))
                            Using cancelProcess As New Process()
                            cancelProcess.StartInfo.FileName = "CancelaNET.exe"
                            ' Argument order is login, the fixed mode token, 1, project id, then 1
                            ' when unattended or 0 when interactive. The child process receives
                            ' the current user's password in its environment, off the command line.
                            cancelProcess.StartInfo.UseShellExecute = False
                            cancelProcess.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password
                            cancelProcess.StartInfo.Arguments = String.Format("{0} PCAMWSCM 1 {1} {2} ", LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login, item.ProjectId, If(ProcessAuto, 1, 0))
                            cancelProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            cancelProcess.Start()
                            BitProcessAutomatic(String.Format("Iniciando Proceso de consulta. ProjectId:{0}  RFC: {1}", item.ProjectId, item.RFC))
                            ' WaitForExit blocks the UI thread until the child ends. Because of
                            ' that the projects run one after another, and data completion starts
                            ' only after the child has finished.
                            cancelProcess.WaitForExit()
                            End Using
                            ' After the external process, completion always goes through this
                            ' form's method with the configured data source. The query loop above
                            ' chose between two methods instead.
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        Else
                            LOG(String.Format("Las fechas de Solicitud de Cancelacion del ProjectId{0} RFC{1} ", item.ProjectId, item.RFC))
                        End If
                    Catch ex As Exception
                        LOG(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}", item.ProjectId, item.RFC))
                        If ProcessAuto Then
                            BitProcessAutomatic(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}  Error: {2}", item.ProjectId, item.RFC, ex.Message))
                            ' Close is called for an unattended failure but the loop does not stop
                            ' there, so the remaining projects are still processed.
                            Close()
                        Else
                            MessageBox.Show(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}  Error: {2}", item.ProjectId, item.RFC, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End Try
                Next

                ' The grid is reloaded after the external processes so it shows what they changed.
                FacturasGridControl.DataSource = LoadPendientes(True)

                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                If ProcessAuto Then
                    BitProcessAutomatic("Consulta SAT realizada correctamente.")
                    Close()
                Else
                    MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If

                If ProcessAuto Then
                    BitProcessAutomatic("Ocurrio un error:  " & ex.Message)
                    Close()
                Else
                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Finally

                ' Entries are forwarded one by one only when the data source setting, upper-cased,
                ' equals the fixed name tested below. The dictionary is cleared in either case and
                ' ContAuto becomes 1, while it stays 0 when there was nothing to forward.
                If ProjectandUUIDs.Count > 0 Then
                    If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                        For Each item As KeyValuePair(Of String, String) In ProjectandUUIDs
                            EnviarUUIDAuditaNEt(item.Key, item.Value)
                        Next
                    End If

                    ProjectandUUIDs.Clear()
                    ContAuto = 1
                End If
                ' This runs on every exit path, including errors, early returns and a declined
                ' confirmation.
                ActualizarTabla()

                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MyBase.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
End Class
