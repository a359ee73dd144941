' Runs the cancellation monitor screen: it sets up the grid, loads pending CFDI cancellations for
' every configured project, and asks the SAT/PAC for their current status. On load, the form reads
' the XML configuration and chooses one of two modes from TipoPendiente: pending answers from
' customers or pending answers to suppliers. It then either logs in to the SAT (IsWsc) or switches
' the database connection per project and fills the grid. The query button runs a two-pass loop
' per project. The first pass calls the cancellation business layer. The second pass launches the
' external CancelaNET.exe for projects that still lack a request date, and waits for it. The
' bEnableEvents flag guards both handlers against re-entry, and ProcessAuto sends every message to
' BitProcessAutomatic instead of a dialog.
Imports System.IO
Imports LORVAVEX.PROCNASA.Common.JSON
Imports System.Text.RegularExpressions
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Xml.Serialization
Imports AuditaNETCore.BAL

Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer

Imports LORVAVEX.MINETRA.Satelites.Facturak.DataAccessObject
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.CFD.BusinessLayer
Imports eFacturasCore.WinForm
Imports LORVAVEX.MINETRA.Satelites.CFD.EntityObject
Imports CancelaNETCore
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports AuditaNETCore
Imports GuardataCore.OBJ
Imports GuardataCore.BAL

Partial Public Class CancelacionMonitorForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Friends WithEvents"
    ''' <summary>
    ''' UUIDs seen so far, grouped by RFC. Load keys it by issuer or receiver RFC depending on the
    ''' mode and appends without checking for duplicates. The query handler keys it by the project
    ''' RFC and only adds UUIDs not already present.
    ''' </summary>
    Private LoadedUUIDsDictionary As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()
    Public WithEvents SatBrowserHide As WebBrowser
    Public exitprocess As Boolean = False
    Private CancelacionBAL As CLS_CancelacionCFDI = New CLS_CancelacionCFDI()
    ''' <summary>
    ''' Folder named LogWSC under the application base directory.
    ''' </summary>
    Private path As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogWSC")
    ''' <summary>
    ''' Folder named LOGSAT under the application base directory.
    ''' </summary>
    Private BitProcessAuto As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LOGSAT")
    ''' <summary>
    ''' Form-level splash manager. The query handler declares its own local splash with the same
    ''' name, which hides this field inside that method.
    ''' </summary>
    Dim splash As DevExpress.XtraSplashScreen.SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
    Public generarlog As Boolean = True
    ''' <summary>
    ''' Read once from the global configuration when the form is constructed.
    ''' </summary>
    Private ProjectId As String = LORVAVEX.PROCNASA.[GLOBAL].CONFIG.ProjectCode
#End Region

#Region "Properties"
    ''' <summary>
    ''' Selects the monitor mode. It decides the grid caption, grouping column and visible ribbon
    ''' items, and which business-layer query runs.
    ''' </summary>
    Public Property TipoPendiente() As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion
        Get
            Return _TipoPendiente
        End Get
        Set(ByVal value As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion)
            _TipoPendiente = value
        End Set
    End Property
    ''' <summary>
    ''' Reset to an empty string at the start of Load and of every query.
    ''' </summary>
    Public Property EnviarUUID() As String
        Get
            Return _EnviarUUID
        End Get
        Set(ByVal value As String)
            _EnviarUUID = value
        End Set
    End Property
    ''' <summary>
    ''' Reset to 0 at the start of Load and of every query. It becomes 1 in the query's Finally
    ''' block only when ProjectandUUIDs held entries.
    ''' </summary>
    Public Property ContAuto() As Integer
        Get
            Return _ContAuto
        End Get
        Set(ByVal value As Integer)
            _ContAuto = value
        End Set
    End Property
    ''' <summary>
    ''' Key/value pairs passed to EnviarUUIDAuditaNEt at the end of a query and then cleared. It is
    ''' created in the constructor, so it is never Nothing when the query's Finally block reads
    ''' Count.
    ''' </summary>
    Public Property ProjectandUUIDs() As Dictionary(Of String, String)
        Get
            Return _ProjectandUUIDs
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            _ProjectandUUIDs = value
        End Set
    End Property
    ''' <summary>
    ''' Overwritten with the current project id each time a loop switches the database connection.
    ''' After a loop, it holds the last configured project.
    ''' </summary>
    Public Property Project() As String
        Get
            Return _Project
        End Get
        Set(ByVal value As String)
            _Project = value
        End Set
    End Property

    ''' <summary>
    ''' When True, Load logs in to the SAT instead of loading the grid. If Load fails, the form
    ''' closes.
    ''' </summary>
    Public Property IsWsc() As Boolean
        Get
            Return _isWSC
        End Get
        Set(ByVal value As Boolean)
            _isWSC = value
        End Set
    End Property
    ''' <summary>
    ''' Unattended mode. Messages go to BitProcessAutomatic instead of MessageBox, and the form
    ''' closes after a query finishes or fails.
    ''' </summary>
    Public Property ProcessAuto() As Boolean
        Get
            Return _ProcessAuto
        End Get
        Set(ByVal value As Boolean)
            _ProcessAuto = value
        End Set
    End Property
    ''' <summary>
    ''' One-shot flag. When set, the end of Load clicks the query button once and clears the flag.
    ''' </summary>
    Public Property ExecuteClic() As Boolean
        Get
            Return _ExecuteClic
        End Get
        Set(ByVal value As Boolean)
            _ExecuteClic = value
        End Set
    End Property

    ''' <summary>
    ''' Upper-cases every column and summary field name, so the "X".ToUpper lookups used later
    ''' match. For example, a column bound to "RFCEmisor" becomes "RFCEMISOR", which is the name the
    ''' row indexers look up.
    ''' </summary>
    Public Sub New()
        ProjectandUUIDs = New Dictionary(Of String, String)()
        InitializeComponent()
        For Each column As DevExpress.XtraGrid.Columns.GridColumn In FacturasGridView.Columns
            column.FieldName = column.FieldName.ToUpper().Trim()
            For Each summaryItem As DevExpress.XtraGrid.GridColumnSummaryItem In column.Summary
                summaryItem.FieldName = summaryItem.FieldName.ToUpper().Trim()
            Next
        Next
        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper()
    End Sub

    ''' <summary>
    ''' Runs only while bEnableEvents is True, and sets it False for the duration so that events
    ''' raised during setup do not re-enter handlers.
    ''' </summary>
    Private Sub xCNP110111_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Me.EnviarUUID = String.Empty
            Me.ContAuto = 0
            Try
                Me.FormNameBarStaticItem.Caption = Me.Name
                LoadingSplash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me, LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Panel, DevExpress.Utils.HorzAlignment.Center)
                Callback = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack
                ' Must run before CancelacionConfigInfo is read below and in the project loops.
                LoadXMLConfig()

                ' Title suffix by project count: one project adds its RFC in brackets, several add
                ' [MULTIEMPRESA], and zero adds nothing.
                If Not CancelacionConfigInfo Is Nothing AndAlso Not CancelacionConfigInfo.ProjectsConfig Is Nothing Then
                    If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Me.Text &= String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig(0).RFC)
                    ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        Me.Text &= "[MULTIEMPRESA]"
                    End If
                End If


                ' Customer mode groups the grid by issuer RFC. Supplier mode groups by receiver
                ' RFC and hides the acknowledgement XML button.
                Select Case TipoPendiente
                    Case LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Clientes
                        Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        RFCEmisorGridColumn.GroupIndex = 0
                        RFCEmisorGridColumn.Group()
                    Case LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Proveedores
                        Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        RFCReceptorGridColumn.GroupIndex = 0
                        RFCReceptorGridColumn.Group()
                        VerAcuseXmlBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                End Select
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
                ' The response ribbon group is shown in every mode except customer mode.
                RespuestaRibbonPageGroup.Visible = TipoPendiente <> LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Clientes
                If IsWsc Then
                    LOG("se loguea en el SAT")
                    LoginSat()
                Else
                    ' Switches the connection before creating the business object, so that the new
                    ' CLS_CancelacionCFDI works against this project's database. Autocompletion
                    ' runs only in supplier mode. With an empty DataSource it goes through the
                    ' business layer; otherwise it goes through the form's own method with that
                    ' DataSource name.
                    For Each itemProject As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                        ChangeConfig99Connection(itemProject.ProjectId)
                        Project = itemProject.ProjectId
                        If TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Proveedores Then
                            Dim auxCancelacionBAL As CLS_CancelacionCFDI = New CLS_CancelacionCFDI
                            InstanceCancelacionCFDI(auxCancelacionBAL)
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                auxCancelacionBAL.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If
                        End If
                    Next
                    ' The pending list is loaded once, after the connection loop has finished, so
                    ' it runs with the last project's connection active.
                    FacturasGridControl.DataSource = LoadPendientes(True)
                    If Not FacturasGridControl.DataSource Is Nothing Then
                        Dim auxTable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                        If Not auxTable Is Nothing Then
                            For Each auxPendienteRow As DataRow In auxTable.Rows
                                ' The RFC key follows the grouping column: issuer RFC in customer
                                ' mode, receiver RFC otherwise. Rows whose UUID is DBNull or blank
                                ' are not recorded.
                                Dim rfc As String = If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Clientes, auxPendienteRow("RFCEmisor".ToUpper), auxPendienteRow("RFCReceptor".ToUpper)).ToString()
                                Dim uuid As String = auxPendienteRow("UUID".ToUpper).ToString()
                                If Not IsDBNull(auxPendienteRow("UUID".ToUpper)) AndAlso Not String.IsNullOrWhiteSpace(auxPendienteRow("UUID".ToUpper)) Then
                                    If LoadedUUIDsDictionary.ContainsKey(rfc) Then
                                        LoadedUUIDsDictionary(rfc).Add(uuid)
                                    Else
                                        LoadedUUIDsDictionary.Add(rfc, New List(Of String)() From {uuid})
                                    End If
                                End If

                            Next
                        End If
                    End If
                End If

                ' Layout restore errors are swallowed, so a missing or corrupt saved layout does
                ' not abort the load.
                Try
                    Dim xgc As New CLS_xtraGridControl()
                    xgc.RestoreDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
                Catch
                End Try

            Catch ex As Exception
                ' In unattended mode the error is logged and the form closes. In SAT-login mode
                ' the form closes and the warning is still shown.
                If ProcessAuto Then
                    BitProcessAutomatic(ex.Message)
                    Me.Close()
                Else
                    If IsWsc Then
                        Me.Close()
                    End If
                    MessageBox.Show(String.Format("xCNP110111_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Finally
                Me.Cursor = Cursors.Default
                ' Re-enabling events before PerformClick matters, because the query handler checks
                ' bEnableEvents. With the flag still False, the click would do nothing. Clearing
                ' ExecuteClic first keeps the automatic click from repeating.
                bEnableEvents = True
                If ExecuteClic Then
                    ExecuteClic = False
                    ConsultarPendientesBarButtonItem.PerformClick()
                End If
            End Try
        End If
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Queries the SAT/PAC for the pending cancellations, refreshes the grid and, in the Finally
    ''' block, sends the queued UUIDs to AuditaNET. Every Exit Sub or Return inside the Try still
    ''' passes through Finally, which restores the cursor and re-enables events.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Me.ContAuto = 0
            Me.EnviarUUID = String.Empty
            ' This local manager hides the form-level splash field for the rest of the method.
            Dim splash As DevExpress.XtraSplashScreen.SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Try
                Dim UUIDs As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()

                ' Only customer mode works from the grid selection. In supplier mode the UUIDs
                ' dictionary stays empty and the business layer chooses what to query.
                If TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Clientes Then
                    Dim FacturasDataTable As DataTable
                    FacturasDataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                    If FacturasDataTable Is Nothing OrElse FacturasDataTable.Rows.Count <= 0 Then
                        If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                        If ProcessAuto Then
                            BitProcessAutomatic("No hay cancelaciones pendientes.")
                        Else
                            MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Exit Sub
                    End If

                    ' Group rows are dropped, so selecting a group header alone counts as
                    ' selecting nothing.
                    Dim SelectedRows As New List(Of Integer)
                    For Each ItemRow As Integer In Me.FacturasGridView.GetSelectedRows
                        If Not Me.FacturasGridView.IsGroupRow(ItemRow) Then SelectedRows.Add(ItemRow)
                    Next
                    If SelectedRows.Count <= 0 Then
                        If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                        If ProcessAuto Then
                            BitProcessAutomatic("No ha seleccionado ninguna factura.")
                        Else
                            MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Exit Sub
                    End If
                    ' A single selected row whose status is not PreCancelado aborts the whole
                    ' query after its message. Nothing is sent for the other rows.
                    For Each rowIndex As Integer In SelectedRows
                        Dim EstatusCancelacion As Integer = CInt(Me.FacturasGridView.GetRowCellValue(rowIndex, "EstatusCancelacion".ToUpper))
                        Dim FolioSerie As String = CStr(Me.FacturasGridView.GetRowCellValue(rowIndex, "FolioSerie".ToUpper))
                        Dim FolioNumero As String = CStr(Me.FacturasGridView.GetRowCellValue(rowIndex, "FolioNumber".ToUpper))
                        Dim RFCEmisor As String = CStr(Me.FacturasGridView.GetRowCellValue(rowIndex, "RFCEmisor".ToUpper))

                        If EstatusCancelacion <> LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eEstatusCancelacion.PreCancelado Then
                            If ProcessAuto Then
                                BitProcessAutomatic((String.Format("El comprobante [Serie: {0}] [Folio: {1}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", FolioSerie, FolioNumero)))
                            Else
                                MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", FolioSerie, FolioNumero), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                            Exit Sub
                        End If
                        ' UUIDs are grouped by issuer RFC. Later, a project is queried only when
                        ' its configured RFC matches one of these keys.
                        Dim sUUIDs As String = CStr(Me.FacturasGridView.GetRowCellValue(rowIndex, "UUID".ToUpper).ToString())
                        If UUIDs.ContainsKey(RFCEmisor) Then
                            UUIDs(RFCEmisor).Add(sUUIDs)
                        Else
                            UUIDs.Add(RFCEmisor, New List(Of String) From {
                                {sUUIDs}
                            })
                        End If
                    Next
                End If

                ' Confirmation is asked only in interactive mode. Answering No returns, and the
                ' Finally block still runs.
                If Not ProcessAuto Then
                    If MessageBox.Show(String.Format("¿Consultar las cancelaciones pendientes en el SAT?{0}Advertencia!, este proceso puede consumir Folios.", vbNewLine), "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return
                End If

                splash.ShowWaitForm()
                splash.SetWaitFormCaption("Espere un momento...")
                splash.SetWaitFormDescription("Consultando en el SAT.")
                MyBase.SetProgramMessage("Consultando...")

                ' One list shared across every project in this pass and handed to the business
                ' layer.
                Dim LoadedUUIDs As New List(Of String)()

                LOG("Consulta al PAC")
                ' Each project has its own Try, so a failure for one RFC is reported and the loop
                ' moves on to the next project.
                For Each itemProject As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    Try
                        ChangeConfig99Connection(itemProject.ProjectId)
                        Project = itemProject.ProjectId
                        LOG(itemProject.ProjectId.ToString())
                        Dim auxCancelacionBAL As CLS_CancelacionCFDI = New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(auxCancelacionBAL)
                        Select Case TipoPendiente
                            Case LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Clientes
                                If UUIDs.ContainsKey(itemProject.RFC) Then auxCancelacionBAL.ConsultarRespuestasPendientesDeClientes(0, LoadedUUIDs, UUIDs(itemProject.RFC), True, Nothing)
                            Case LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Proveedores
                                ' In supplier mode, autocompletion runs after the query, choosing
                                ' between the business layer and the form method just as Load
                                ' does.
                                auxCancelacionBAL.ConsultarRespuestasPendientesAProveedores(LoadedUUIDs, True)
                                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                    auxCancelacionBAL.AutoCompletarInformacionComprobantes()
                                Else
                                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                                End If
                        End Select
                        ' Consulted UUIDs are merged into the per-RFC dictionary, skipping any
                        ' already present for that RFC.
                        If Not auxCancelacionBAL.LastConsultedUUIDs Is Nothing Then
                            For Each consultedUUID As String In auxCancelacionBAL.LastConsultedUUIDs
                                If LoadedUUIDsDictionary.ContainsKey(itemProject.RFC) Then
                                    If Not LoadedUUIDsDictionary(itemProject.RFC).Contains(consultedUUID) Then LoadedUUIDsDictionary(itemProject.RFC).Add(consultedUUID)
                                Else
                                    LoadedUUIDsDictionary.Add(itemProject.RFC, New List(Of String)() From {consultedUUID})
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        If ProcessAuto Then
                            BitProcessAutomatic(String.Format("Ocurrio un conflicto al consultar con el PAC. ProjectId:{0}  RFC: {1}  Error: {2}", itemProject.ProjectId, itemProject.RFC, ex.Message))
                        Else
                            MessageBox.Show(String.Format("Ocurrio un conflicto al consultar con el PAC. ProjectId:{0}  RFC: {1}  Error: {2}", itemProject.ProjectId, itemProject.RFC, ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End Try

                Next
                ' The argument is True only in supplier mode.
                FacturasGridControl.DataSource = LoadPendientes(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.PorRespuesta_Proveedores)

                FacturasGridView.BestFitColumns()
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
                If splash.IsSplashFormVisible Then splash.CloseWaitForm()

                ' Second pass: for each project that still has vouchers without a cancellation
                ' request date, the external CancelaNET.exe runs for it.
                For Each itemProject As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(itemProject.ProjectId)
                    Project = itemProject.ProjectId
                    Try
                        Dim objCCrlaNETBAL As New CLS_ComprobantesACancelar_BAL()
                        If objCCrlaNETBAL.ComprobantesACancelarSinFechaDeSolicitudDeCancelacion Then


                            LOG(String.Format("Iniciando Proceso de consulta. ProjectId:{0}  RFC: {1}", itemProject.ProjectId, itemProject.RFC))
                            Using p As Process = New Process()
                            ' Caret-escapes cmd.exe metacharacters so cmd passes them through
                            ' literally, for example a&b becomes a^&b. A null login becomes an
                            ' empty argument. The password goes in the environment, which the
                            ' child inherits through cmd, off the command line.
                            Dim loginArgument As String = Regex.Replace(If(LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Login, String.Empty), "([&|<>^()%!""])", "^$1")
                            ' Arguments passed to CancelaNET.exe, in order: login, PCAMWSCM, 1,
                            ' project id, then 1 in unattended mode or 0 otherwise.
                            p.StartInfo.FileName = "cmd.exe"
                            p.StartInfo.UseShellExecute = False
                            p.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = LORVAVEX.PROCNASA.[GLOBAL].gUsuario.Password
                            p.StartInfo.Arguments = $"/C CancelaNET.exe {loginArgument} PCAMWSCM 1 {itemProject.ProjectId} {If(ProcessAuto = True, 1, 0)} "
                            p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            p.Start()


                            ' Logged through BitProcessAutomatic whether or not ProcessAuto is
                            ' set.
                            BitProcessAutomatic(String.Format("Iniciando Proceso de consulta. ProjectId:{0}  RFC: {1}", itemProject.ProjectId, itemProject.RFC))
                            ' Blocks the UI thread until the child exits, so projects are
                            ' processed one at a time.
                            p.WaitForExit()
                            End Using
                            ' This call always goes through the form's method with the configured
                            ' DataSource value.
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)

                        Else
                            LOG(String.Format("Las fechas de Solicitud de Cancelacion del ProjectId{0} RFC{1} ", itemProject.ProjectId, itemProject.RFC))
                        End If

                    Catch ex As Exception
                        LOG(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}", itemProject.ProjectId, itemProject.RFC))
                        ' In unattended mode the error is logged and Close is requested inside the
                        ' loop. In interactive mode a message is shown and the loop continues with
                        ' the next project.
                        If ProcessAuto Then
                            BitProcessAutomatic(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}  Error: {2}", itemProject.ProjectId, itemProject.RFC, ex.Message))
                            Me.Close()
                        Else
                            MessageBox.Show(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}  Error: {2}", itemProject.ProjectId, itemProject.RFC, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End Try
                Next

                ' Final reload after the external processes, so the grid reflects what they wrote.
                FacturasGridControl.DataSource = LoadPendientes(True)
                If splash.IsSplashFormVisible Then splash.CloseWaitForm()

                If ProcessAuto Then
                    'Se cierra el pendiente
                    BitProcessAutomatic("Consulta SAT realizada correctamente.")
                    Me.Close()
                Else
                    MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                If ProcessAuto Then
                    BitProcessAutomatic("Ocurrio un error:  " & ex.Message)
                    Me.Close()
                Else
                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Finally
                ' Entries are sent only when DataSource equals AUDITANET, ignoring case. The
                ' dictionary is cleared and ContAuto set to 1 either way.
                If ProjectandUUIDs.Count > 0 Then
                    If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                        For Each kvp As KeyValuePair(Of String, String) In ProjectandUUIDs
                            EnviarUUIDAuditaNEt(kvp.Key, kvp.Value)
                        Next
                    End If
                    ProjectandUUIDs.Clear()
                    ContAuto = 1
                End If
                ' Runs on every exit path, including early exits and errors, before the status bar
                ' and cursor are reset.
                ActualizarTabla()
                If splash.IsSplashFormVisible Then splash.CloseWaitForm()
                MyBase.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
#End Region

End Class
