Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Registrator
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX
Imports LORVAVEX.MINETRA.Constantes
Imports LORVAVEX.MINETRA.Constantes.Enums
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.SharedBusiness
Imports LORVAVEX.MINETRA.CoreFoundation.SharedEntity
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.ComponentModel
Imports System.IO
Imports System.IO.Stream
Imports System.Threading

Public Class xCNP110210

#Region "Propiedades"

    ''' <summary>
    ''' Maps an RFC to the UUIDs shown for it. In Load the key is the row's RFCEmisor for the client
    ''' list and RFCReceptor otherwise; after a SAT query it is the project's RFC. While the
    ''' dictionary is empty, LoadPendientes asks each project for its pending requests. Once it
    ''' holds anything, each project loads only the UUIDs under its own RFC, and a project whose RFC
    ''' is absent contributes no rows. Example: {R1: [u1, u2]} with projects R1 and R2 reloads u1
    ''' and u2 from R1 and nothing from R2. Entries are only added.
    ''' </summary>
    Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Captured from CONFIG.ProjectCode when the form is constructed, before any
    ''' ChangeConfig99Connection call overwrites CONFIG.ProjectCode. The configuration file name
    ''' that LoadXMLConfig builds from it therefore stays tied to the starting project. Inside
    ''' ChangeConfig99Connection the parameter of the same name hides this field.
    ''' </summary>
    Private ProjectId As String = CONFIG.ProjectCode

    ''' <summary>
    ''' Set by LoadXMLConfig at the start of Load and read by nearly every later step.
    ''' ProjectsConfig drives the per-project loops and the RFC-to-project lookups, and
    ''' GeneralConfig supplies DataSource, AdminEmail, RejectAfterHours and the RejectPrevious
    ''' settings.
    ''' </summary>
    Dim CancelacionConfigInfo As CLS_CancelacionConfig_Info
    ''' <summary>
    ''' Created in Load and wired to callback_GralCallBack there. RespuestaMultiple raises its
    ''' SHOWLOADING, PROGRESS, UPDATEROW, SETROWMESSAGE, FINISHED, ERROR and HIDELOADING steps
    ''' through FireEvent, so one handler updates both the splash and the grid rows.
    ''' </summary>
    Dim Callback As PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    ''' <summary>
    ''' Progress splash owned by the form. callback_GralCallBack resets it to zero and shows it on
    ''' SHOWLOADING, updates its caption, description and value on PROGRESS, and hides it on
    ''' HIDELOADING.
    ''' </summary>
    Private LoadingSplash As PROCNASA.Controls.CTRL_LoadingSplash
    ''' <summary>
    ''' Folder named LogWSC beside the executable. LOG creates it on first use and writes one text
    ''' file per day inside it.
    ''' </summary>
    Private path As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogWSC")
    Private Comprobantes As DataTable

    Private _TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion
    ''' <summary>
    ''' Chooses which pending list the form shows, and must be set before the form loads. Load uses
    ''' it to caption the grid, pick the column to group by, show or hide the answer buttons and
    ''' decide whether to autocomplete data. The other handlers use it to pick the RFC column
    ''' (RFCEmisor for the client list, RFCReceptor otherwise) and the source module for documents.
    ''' </summary>
    Public Property TipoPendiente() As CLS_FacturasCancelacion_Info.eTipoCancelacion
        Get
            Return _TipoPendiente
        End Get
        Set(value As CLS_FacturasCancelacion_Info.eTipoCancelacion)
            _TipoPendiente = value
        End Set
    End Property

    Private _IsAutomatic As Boolean = False
    ''' <summary>
    ''' Unattended mode. Load clicks the query button itself and the query skips its confirmation
    ''' prompt. Errors are emailed instead of shown, a summary is emailed at the end, and the form
    ''' closes when the query finishes.
    ''' </summary>
    Public Property IsAutomatic() As Boolean
        Get
            Return _IsAutomatic
        End Get
        Set(value As Boolean)
            _IsAutomatic = value
        End Set
    End Property

    Private _CurrentProject As Boolean = False
    ''' <summary>
    ''' When True, LoadXMLConfig empties its default single-project list before passing the
    ''' configuration to LoadOrSaveFromFile.
    ''' </summary>
    Public Property CurrentProject() As Boolean
        Get
            Return _CurrentProject
        End Get
        Set(value As Boolean)
            _CurrentProject = value
        End Set
    End Property

#End Region

#Region "Procedimientos Base"

    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    ''' <summary>
    ''' Runs when the form loads, guarded by bEnableEvents so that handlers fired during setup
    ''' return at once. The Finally block restores the cursor and the flag even when a step throws,
    ''' and any exception skips the remaining steps and is shown in a message box. The configuration
    ''' must be loaded before the title, the last-query label and the grid, because each of them
    ''' loops over CancelacionConfigInfo.ProjectsConfig.
    ''' </summary>
    Private Sub xCNP110010_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If bEnableEvents Then

            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Try
                FormNameBarStaticItem.Caption = Me.Name

                LoadingSplash = New PROCNASA.Controls.CTRL_LoadingSplash(Me, PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.eProgressBar, HorzAlignment.Center)

                ' The handler is attached before anything can raise events, since
                ' RespuestaMultiple reports progress and row updates only through this object.
                Callback = New PROCNASA.BackgroundTask.CLS_BackgroundCallBack
                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack

                ' Throws when the company information is missing. The message then appears through
                ' the Catch below and the grid stays empty.
                LoadXMLConfig()

                ' After LoadXMLConfig the list holds at least one entry, so the title gets either
                ' the single project's RFC in brackets or the multi-company tag.
                If Not CancelacionConfigInfo Is Nothing Then
                    If CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
                        If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                            Me.Text &= String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig.Item(0).RFC)
                        ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                            Me.Text &= "[MULTIEMPRESA]"
                        End If
                    End If
                End If

                ' Groups the grid by the counterparty RFC, so each company's rows appear together:
                ' the emitter for requests waiting on clients, the receiver for requests from
                ' suppliers. Any other TipoPendiente value leaves the grid ungrouped with its
                ' designer caption.
                Select Case TipoPendiente
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        RFCEmisorGridColumn.GroupIndex = 0
                        RFCEmisorGridColumn.Group()

                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderProveedores
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        RFCReceptorGridColumn.GroupIndex = 0
                        RFCReceptorGridColumn.Group()
                End Select

                Dim LastVerify As String

                ' Starting value that any real date is later than. Each project's last query date
                ' replaces it when CDate finds it later, so the label ends with the most recent
                ' date across projects. Example: dates on the first and third day of a month from
                ' two projects leave the third-day value. CDate parses with the current culture,
                ' the winning value is stored back as text, and if every project returns Nothing
                ' this starting text is what the label shows.
                Dim maxLastVerify As String = "1/01/01 00:00 AM"
                For Each ProjectConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ' Points CONFIG at this project's databases so that GetLastVerify reads this
                    ' project's data.
                    ChangeConfig99Connection(ProjectConfig.ProjectId)

                    LastVerify = GetLastVerify()

                    If Not IsNothing(LastVerify) Then
                        ' Supongamos que deseas comparar las fechas.
                        If CDate(maxLastVerify) < CDate(LastVerify) Then
                            maxLastVerify = CDate(LastVerify)
                        End If
                    End If
                Next
                LabelControlConsulta.Text = "Última consulta: " & maxLastVerify


                ' The answer group is hidden for the list waiting on clients and shown for any
                ' other type. Accepting or rejecting is therefore offered only on the list whose
                ' requests the user must answer.
                RespuestaRibbonPageGroup.Visible = TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente


                For Each ProjectConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(ProjectConfig.ProjectId)

                    ' For the supplier list, each project fills in requests that still lack
                    ' emitter data before the grid loads. With no DataSource configured the
                    ' CancelacionCFDI method does it; otherwise this form's
                    ' AutoCompletarInformacionComprobantes looks the UUIDs up in the named source.
                    If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderProveedores Then

                        Dim CancelacionBAL As New CLS_CancelacionCFDI

                        ' InstanceCancelacionCFDI attaches the invoice and interface objects that
                        ' the instance needs. Each CLS_CancelacionCFDI this form creates goes
                        ' through it before its first call.
                        InstanceCancelacionCFDI(CancelacionBAL)

                        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            CancelacionBAL.AutoCompletarInformacionComprobantes()
                        Else
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If

                    End If
                Next

                ' The dictionary is still empty here, so LoadPendientes asks each project for its
                ' pending requests with OnlyInProcess set to True.
                Dim pendientes As DataTable = LoadPendientes(True) 'Solo carga los "En Proceso de cancelacion"

                FacturasGridControl.DataSource = pendientes

                If Not IsNothing(FacturasGridControl.DataSource) Then
                    Dim dtFacturass As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                    If dtFacturass IsNot Nothing Then
                        ' Recorremos las filas del DataTable
                        For Each fila As DataRow In dtFacturass.Rows
                            ' Accedemos al valor de una columna específica en la fila actual
                            Dim RFC As String = fila(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, "RFCEmisor", "RFCReceptor")).ToString()
                            Dim UUID As String = fila("UUID").ToString()

                            If Not IsDBNull(fila("UUID")) AndAlso Not String.IsNullOrWhiteSpace(fila("UUID")) Then

                                ' Seeds LoadedUUIDsDictionary from the rows just loaded, keyed by
                                ' the same RFC column the grid groups on; rows with no UUID are
                                ' skipped. From here on, LoadPendientes reloads only these UUIDs,
                                ' plus any a SAT query adds, instead of asking for all pending
                                ' requests. Example: two rows for RFC R1 with u1 and u2 give {R1:
                                ' [u1, u2]}. A UUID that appears twice under one RFC is added
                                ' twice.
                                If LoadedUUIDsDictionary.ContainsKey(RFC) Then
                                    LoadedUUIDsDictionary(RFC).Add(UUID)
                                Else
                                    LoadedUUIDsDictionary.Add(RFC, New List(Of String) From {UUID})
                                End If
                            End If

                        Next
                    End If
                End If

                Dim CompaniaBAL As New CLS_CompaniaBAL

                Dim GeneralCompaniaInfo As CLS_CompaniaInfo = CompaniaBAL.GetCompaniaInfo

                ProyectLabelControl.Text = GeneralCompaniaInfo.RazonSocial

                ' The flag is set back to True first because the query handler returns at once
                ' while bEnableEvents is False. PerformClick runs the whole query synchronously
                ' inside Load, and in automatic mode the query's Finally block closes the form.
                If IsAutomatic Then
                    bEnableEvents = True
                    ConsultarPendientesBarButtonItem.PerformClick()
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
    ''' Queries the SAT for pending requests and refreshes the grid in four stages. First it picks
    ''' the UUIDs to query (client list only). Next it queries each project and records the UUIDs
    ''' returned. Then it runs the per-project external process where needed, followed by the
    ''' automatic rejection. Last it sends notifications (automatic mode) or confirms to the user.
    ''' Early exits and exceptions alike pass through the Finally block, which restores the flag and
    ''' cursor, refreshes the last-query label and, in automatic mode, closes the form.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick

        If bEnableEvents Then

            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim WCF As DevExpress.XtraSplashScreen.SplashScreenManager

            WCF = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

            Dim CFDBAL As New CLS_CancelacionCFDI

            Try
                ''''''''' Selecciona los que se van a consultar  ''''''''''
                Dim SolicitudesPendientesxEmisor As New Dictionary(Of String, List(Of String))

                ' Only the client list needs a selection. Each selected data row must still be in
                ' process, and its UUID is grouped under its RFCEmisor so that each project later
                ' queries just its own rows. The supplier list skips this block and calls its
                ' supplier query for each project without any selection.
                If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente Then

                    Dim CancelacionesPendientes As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                    ' A missing or empty grid table ends the query before the prompt; the Exit Sub
                    ' still passes through the Finally block.
                    If CancelacionesPendientes Is Nothing OrElse CancelacionesPendientes.Rows.Count <= 0 Then
                        If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    Dim lSelectedRowsIndexes As New List(Of Integer)

                    ' GetSelectedRows can return group row handles because the grid is grouped by
                    ' RFC. Those handles carry no cell values, so they are dropped before UUIDs
                    ' are read.
                    For Each idx As Integer In FacturasGridView.GetSelectedRows()
                        If Not FacturasGridView.IsGroupRow(idx) Then
                            lSelectedRowsIndexes.Add(idx)
                        End If
                    Next

                    If lSelectedRowsIndexes.Count <= 0 Then
                        If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If


                    For Each RowIdx In lSelectedRowsIndexes
                        Dim EstatusCancelacion As Integer = CInt(FacturasGridView.GetRowCellValue(RowIdx, "EstatusCancelacion"))
                        Dim UUID As String = FacturasGridView.GetRowCellValue(RowIdx, "UUID").ToString

                        ' One selected row that is not in process aborts the whole query before
                        ' any SAT call, even when the other selected rows are valid.
                        If EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.eEnProcesoCancelacion Then
                            MessageBox.Show(String.Format("El comprobante [{0}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", UUID), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        Else
                            Dim rfcEmisor As String = FacturasGridView.GetRowCellValue(RowIdx, "RFCEmisor")

                            If SolicitudesPendientesxEmisor.ContainsKey(rfcEmisor) Then
                                SolicitudesPendientesxEmisor(rfcEmisor).Add(UUID)
                            Else
                                SolicitudesPendientesxEmisor.Add(rfcEmisor, New List(Of String) From {UUID})
                            End If
                        End If
                    Next
                End If

                Dim drMessage As DialogResult = DialogResult.Yes

                ' In automatic mode no one can answer the prompt, so the answer stays Yes. A No
                ' returns through the Finally block without querying anything.
                If Not IsAutomatic Then
                    drMessage = MessageBox.Show(String.Format("¿Consultar las cancelaciones pendientes en el SAT?{0}Advertencia!, este proceso puede consumir Folios.", ControlChars.NewLine), "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                End If

                If drMessage <> DialogResult.Yes Then Return

                WCF.ShowWaitForm()
                WCF.SetWaitFormCaption("Espere un momento...")
                WCF.SetWaitFormDescription("Consultando en el SAT.")

                SetProgramMessage("Consultando...")

                Dim CancelacionBAL As New CLS_Cancelacion_BAL

                Dim UUIDsConsultados As New List(Of String)

                ' First pass over the projects. It switches the connection, builds a fresh
                ' CancelacionCFDI for that project and runs the query that matches TipoPendiente.
                ' It then merges the UUIDs the query reports into LoadedUUIDsDictionary, so the
                ' reload below includes them.
                For Each ProjectConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(ProjectConfig.ProjectId)

                    Dim CancelacionCFDI As New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionCFDI)

                    SetProgramMessage("Obteniendo solicitudes de cancelación")

                    Select Case TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente

                            ' A project whose RFC has no selected row is not queried, so only
                            ' the emitters of the selected rows are consulted.
                            If SolicitudesPendientesxEmisor.ContainsKey(ProjectConfig.RFC) Then
                                CancelacionCFDI.ConsultarRespuestasPendientesDeClientes(0, UUIDsConsultados, SolicitudesPendientesxEmisor(ProjectConfig.RFC), True, Nothing)
                            End If

                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderProveedores

                            ' The supplier query is followed by the same autocompletion as in
                            ' Load, so newly received requests get emitter and receiver data
                            ' before the grid reloads.
                            CancelacionCFDI.ConsultarRespuestasPendientesAProveedores(UUIDsConsultados, True)

                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                CancelacionCFDI.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If

                    End Select

                    SetProgramMessage("Obteniendo información de solicitud")
                    ' LastConsultedUUIDs is assigned again for each project, so after the loop
                    ' CancelacionBAL holds the last project's list. The merge below keys by the
                    ' project's RFC and skips UUIDs already present. Example: {R1: [u1]} with a
                    ' result of [u1, u2] becomes {R1: [u1, u2]}, and a project with no entry yet
                    ' gets a new list.
                    CancelacionBAL.LastConsultedUUIDs = CancelacionCFDI.LastConsultedUUIDs
                    If Not CancelacionCFDI.LastConsultedUUIDs Is Nothing Then
                        For Each UUID As String In CancelacionCFDI.LastConsultedUUIDs

                            If LoadedUUIDsDictionary.ContainsKey(ProjectConfig.RFC) Then
                                If Not LoadedUUIDsDictionary(ProjectConfig.RFC).Contains(UUID) Then
                                    LoadedUUIDsDictionary(ProjectConfig.RFC).Add(UUID)
                                End If

                            Else
                                LoadedUUIDsDictionary.Add(ProjectConfig.RFC, New List(Of String) From {UUID})
                            End If
                        Next
                    End If

                Next

                SetProgramMessage("Cargando información")

                ' Once the dictionary has entries, LoadPendientes loads by UUID per project and
                ' ignores OnlyInProcess. The argument computed here matters only while the
                ' dictionary is still empty.
                FacturasGridControl.DataSource = LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderProveedores)

                FacturasGridView.BestFitColumns()


                SetProgramMessage("Buscando solicitudes para rechazo automático")

                ' Second pass over the projects. Where CLS_ComprobantesACancelar_BAL reports
                ' requests without a request date, an external executable runs for that project
                ' and the data is autocompleted afterwards; otherwise a log line is written. In
                ' interactive mode, a failure in one project is logged and shown, and the loop
                ' moves on to the next project.
                For Each ProjectConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ChangeConfig99Connection(ProjectConfig.ProjectId)

                    Try

                        Dim ComprobanteACancelarBAL As New CLS_ComprobantesACancelar_BAL
                        If ComprobanteACancelarBAL.ComprobantesACancelarSinFechaDeSolicitudDeCancelacion Then

                            Using myProcess As New Process
                            myProcess.StartInfo.FileName = "CancelaNET.exe"
                            ' The login goes through QuoteArgument so spaces or quotes in it stay
                            ' within one argument; the password goes in the environment, off the
                            ' command line; the last argument is 1 in automatic mode and 0 otherwise.
                            myProcess.StartInfo.UseShellExecute = False
                            myProcess.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = gUsuario.Password
                            myProcess.StartInfo.Arguments = String.Format("{0} PCAMWSCM 1 {1} {2} ", QuoteArgument(gUsuario.Login), ProjectConfig.ProjectId, If(IsAutomatic, 1, 0))
                            myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            myProcess.Start()
                            ' WaitForExit blocks the UI thread until the child process ends, so
                            ' the autocompletion that follows runs after it. The Using block then
                            ' disposes the Process object.
                            myProcess.WaitForExit()
                            End Using
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        Else
                            ' The check returned False for this project, so only a log line is
                            ' written and no process runs.
                            LOG(String.Format("Las fechas de Solicitud de Cancelacion del ProjectId{0} RFC{1} ", ProjectConfig.ProjectId, ProjectConfig.RFC))

                        End If
                    Catch ex As Exception
                        LOG(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}", ProjectConfig.ProjectId, ProjectConfig.RFC))
                        If IsAutomatic Then
                            Me.Close()
                        Else
                            MessageBox.Show(String.Format("Ocurrio un conflicto. ProjectId:{0}  RFC: {1}  Error: {2}", ProjectConfig.ProjectId, ProjectConfig.RFC, ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                    End Try

                Next

                ' Binds the in-process rows before RechazarSolicitudAutomatico, which reads the
                ' rows it judges from FacturasGridControl.DataSource, so this order has to stay.
                FacturasGridControl.DataSource = LoadPendientes(True)
                RechazarSolicitudAutomatico()

                ' The summary table is loaded after the automatic rejections, so it reflects their
                ' results. The mail to the responsible parties goes out only when AdminEmail is
                ' configured.
                If IsAutomatic Then
                    SetProgramMessage("Enviando correo al administrador")
                    Dim DT As New DataTable
                    DT = LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderProveedores)
                    CancelacionBAL.NotificarResumenCancelacionAdministrador(DT)
                    If Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                        CancelacionBAL.NotificarResumenCancelacionResponsables(CancelacionConfigInfo.GeneralConfig.AdminEmail, DT)
                    End If
                Else
                    MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch ex As Exception

                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()

                ' With no user present, the error is emailed to the administrators, and also to
                ' AdminEmail when it is set. In interactive mode it is shown in a message box
                ' instead.
                If IsAutomatic Then


                    Dim Cancelacion_BAL As New CLS_Cancelacion_BAL

                    Cancelacion_BAL.NotificarErrorAdministradores(ex.Message)

                    If Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                        Cancelacion_BAL.NotificarErrorResponsables(CancelacionConfigInfo.GeneralConfig.AdminEmail)
                    End If
                Else
                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Finally
                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
                ' Load shows the latest date across all projects, but this reads GetLastVerify
                ' once, against whichever project the last ChangeConfig99Connection call left in
                ' CONFIG.
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

                ' An automatic run ends here whether the query succeeded, failed or stopped early.
                If IsAutomatic Then
                    Me.Close()
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Appends a line to the day's log file in the log folder, named from the date as yyyy-MM-dd
    ''' plus .TXT, and creates the folder and file when they are missing. The first line of a new
    ''' file has no leading newline and later lines are preceded by one, so the file does not start
    ''' with an empty line. Each line is the current time's default text followed directly by the
    ''' message, with no separator.
    ''' </summary>
    Public Sub LOG(text As String)
        Dim filePath = String.Format("{0}\{1}.TXT", path, DateTime.Now.Date.ToString("yyyy-MM-dd"))

        If Not System.IO.Directory.Exists(path) Then
            System.IO.Directory.CreateDirectory(path)
        End If

        If Not System.IO.File.Exists(filePath) Then
            Using sw As StreamWriter = System.IO.File.CreateText(filePath)
                sw.WriteLine(Now & text)
            End Using
        Else
            System.IO.File.AppendAllText(filePath, vbNewLine & Now & text)
        End If
    End Sub

    ''' <summary>
    ''' Wraps a value in double quotes for a command line and escapes each embedded quote with a
    ''' backslash, so a value with spaces stays a single argument. Example: ab"c becomes "ab\"c",
    ''' and Nothing becomes an empty quoted pair.
    ''' </summary>
    Private Shared Function QuoteArgument(value As String) As String
        Return """" & If(value, String.Empty).Replace("""", "\""") & """"
    End Function

    ''' <summary>
    ''' Shows the formatted invoice for exactly one selected data row; zero or several selected rows
    ''' give a message and leave through the Finally block. The row's counterparty RFC selects the
    ''' project connection, and that project's general configuration supplies the Guardata project
    ''' id. The module passed to VerFormato is Guardata for the client list and Audita otherwise.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If bEnableEvents Then

            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim WCF As DevExpress.XtraSplashScreen.SplashScreenManager

            WCF = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

            Try

                SetProgramMessage("Intentando visualizar la factura...")

                Dim lSelectedRowsIndexes As New List(Of Integer)
                For Each idx As Integer In FacturasGridView.GetSelectedRows()
                    If Not FacturasGridView.IsGroupRow(idx) Then
                        lSelectedRowsIndexes.Add(idx)
                    End If
                Next

                If lSelectedRowsIndexes.Count <= 0 Then
                    If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lSelectedRowsIndexes.Count > 1 Then
                    If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                WCF.ShowWaitForm()
                WCF.SetWaitFormCaption("Espere un momento...")
                WCF.SetWaitFormDescription("Cargando Formato...")

                Dim iRowIdx As Integer = lSelectedRowsIndexes(0)

                Dim UUID As String = FacturasGridView.GetRowCellValue(iRowIdx, "UUID")
                Dim cbid As String = FacturasGridView.GetRowCellValue(iRowIdx, "ComprobanteBookId")
                Dim rfc As String = FacturasGridView.GetRowCellValue(iRowIdx, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, "RFCEmisor", "RFCReceptor"))

                ' Throws when no configured project has this RFC. The Catch below shows the
                ' message, so a row whose company is not configured cannot be viewed.
                ChangeConfig99ConnectionByRFC(rfc)

                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion

                ' The dictionary carries only the Guardata project id, whichever module is passed
                ' as the source.
                Dim projectIds As New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                projectIds.Add(eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject)

                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()

                CancelaNET.MOD_Funciones.VerFormato(projectIds, UUID, cbid, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Audita), True)

                Exit Sub

            Catch ex As Exception

                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                MessageBox.Show(String.Format("VerPDFBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Finally
                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                SetProgramMessage(String.Empty)
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same selection rules and project switch as the PDF viewer, except that the wait form appears
    ''' before the selection checks. The fetched XML is wrapped in a CLS_ComprobanteInfo and shown
    ''' in a modal xFEC750010 dialog. ComprobanteBookId is read as an Integer here, so a cell that
    ''' cannot convert throws and is reported by the Catch.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If bEnableEvents Then

            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim WCF As DevExpress.XtraSplashScreen.SplashScreenManager

            WCF = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

            Try
                WCF.ShowWaitForm()
                WCF.SetWaitFormCaption("Espere un momento...")
                WCF.SetWaitFormDescription("Cargando Xml del comprobante...")

                SetProgramMessage("Cargando Xml...")

                Dim lSelectedRowsIndexes As New List(Of Integer)
                For Each idx As Integer In FacturasGridView.GetSelectedRows()
                    If Not FacturasGridView.IsGroupRow(idx) Then
                        lSelectedRowsIndexes.Add(idx)
                    End If
                Next

                If lSelectedRowsIndexes.Count <= 0 Then
                    If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lSelectedRowsIndexes.Count > 1 Then
                    If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim iRowIdx As Integer = lSelectedRowsIndexes(0)
                Dim rfc As String = FacturasGridView.GetRowCellValue(iRowIdx, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, "RFCEmisor", "RFCReceptor"))
                Dim UUID As String = FacturasGridView.GetRowCellValue(iRowIdx, "UUID")
                Dim cbid As Integer = FacturasGridView.GetRowCellValue(iRowIdx, "ComprobanteBookId")
                ChangeConfig99ConnectionByRFC(rfc)

                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion

                Dim projectIds As New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                projectIds.Add(eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject)

                Dim xml = CancelaNET.MOD_Funciones.GetXml(projectIds, UUID, cbid, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Audita), True)

                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()

                Dim FEC750010 As Form = New xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = xml})
                FEC750010.StartPosition = FormStartPosition.CenterParent
                FEC750010.ShowDialog

                Exit Sub

            Catch ex As Exception

                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                MessageBox.Show(String.Format("VerXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Finally
                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the XML viewer, but GetAcuseCancelado fetches the row's cancellation
    ''' acknowledgment, which is shown in the same dialog.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If bEnableEvents Then

            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim WCF As DevExpress.XtraSplashScreen.SplashScreenManager

            WCF = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

            Try
                WCF.ShowWaitForm()
                WCF.SetWaitFormCaption("Espere un momento...")
                WCF.SetWaitFormDescription("Cargando Acuse Xml...")

                SetProgramMessage("Cargando Acuse Xml")

                Dim lSelectedRowsIndexes As New List(Of Integer)
                For Each idx As Integer In FacturasGridView.GetSelectedRows()
                    If Not FacturasGridView.IsGroupRow(idx) Then
                        lSelectedRowsIndexes.Add(idx)
                    End If
                Next

                If lSelectedRowsIndexes.Count <= 0 Then
                    If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lSelectedRowsIndexes.Count > 1 Then
                    If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If


                Dim iRowIdx As Integer = lSelectedRowsIndexes(0)
                Dim rfc As String = FacturasGridView.GetRowCellValue(iRowIdx, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, "RFCEmisor", "RFCReceptor"))
                Dim UUID As String = FacturasGridView.GetRowCellValue(iRowIdx, "UUID")
                Dim cbid As Integer = FacturasGridView.GetRowCellValue(iRowIdx, "ComprobanteBookId")
                ChangeConfig99ConnectionByRFC(rfc)
                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion

                Dim projectIds As New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                projectIds.Add(eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject)

                Dim AcuseXml = CancelaNET.MOD_Funciones.GetAcuseCancelado(projectIds, UUID, cbid, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.Audita), True)

                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()

                Dim FEC750010 As Form = New xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = AcuseXml})
                FEC750010.StartPosition = FormStartPosition.CenterParent
                FEC750010.ShowDialog

                Exit Sub

            Catch ex As Exception

                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                MessageBox.Show(String.Format("VerAcuseXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Finally
                If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Accept and reject share ObtenerSolicitudesSeleccionadas and differ only in the Boolean
    ''' passed. With no Finally block, the flag is restored both after the call and in the Catch;
    ''' without the reset in the Catch, every later click would be ignored.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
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

    ''' <summary>
    ''' Reject counterpart of the accept handler. It passes False and handles the flag the same way
    ''' on success and on failure.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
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
    ''' Colours each row and fills its Mensaje cell. A blank emitter marks a request whose invoice
    ''' is not in the system. For in-process rows, the 72-hour answer window is measured from
    ''' FechaSolicitudCancelacion. Any exception, such as an empty status cell, is swallowed and
    ''' leaves that row with its default style.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try

            ' Verifica si la celda "RFCEmisor" está vacía.
            Dim qualifiedName As String = Convert.ToString(FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper))
            If String.IsNullOrWhiteSpace(qualifiedName) Then
                ' Cambia el color de fondo para resaltar la excepción.
                e.Appearance.BackColor = System.Drawing.Color.Salmon
                e.Appearance.BackColor2 = System.Drawing.Color.SeaShell
            End If

            If CInt(FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper)) = CLS_ComprobanteInfo.eEstatusCancelacion.eEnProcesoCancelacion Then

                Dim FechaSolicitudCancelacion As DateTime = Convert.ToDateTime(FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitudCancelacion".ToUpper))

                ' Calcular la diferencia entre ahora y la fecha y hora
                Dim diferencia As TimeSpan = Now.Subtract(FechaSolicitudCancelacion)


                ' The deadline is 72 hours after the request. A request made 80 hours ago has a
                ' negative remainder and turns red. One made 30 hours ago has 42 hours left and,
                ' being at least 24 hours old, turns yellow. One made 10 hours ago has 62 hours
                ' left and keeps its colour.
                Dim PlazoCancelacion As DateTime = FechaSolicitudCancelacion.AddHours(72)

                Dim PlazoCancelacionnumber As Integer = PlazoCancelacion.Subtract(Now).TotalHours

                If PlazoCancelacion.Subtract(Now).TotalHours <= 0 Then
                    e.Appearance.BackColor = System.Drawing.Color.Red
                    e.Appearance.BackColor2 = System.Drawing.Color.Red

                    ' Mensaje is written only while it is blank. A message loaded with the data or
                    ' set by a callback is kept, and the hours-remaining text is computed on the
                    ' first paint that finds the cell empty and is not refreshed on later
                    ' repaints.
                    If String.IsNullOrWhiteSpace(FacturasGridView.GetRowCellValue(e.RowHandle, "Mensaje").ToString) Then
                        FacturasGridView.SetRowCellValue(e.RowHandle, "Mensaje", "Ya pasarón mas de 72 horas sin responder")

                    End If

                ElseIf PlazoCancelacion.Subtract(Now).TotalHours > 0 Then

                    If diferencia >= New TimeSpan(24, 0, 0) Then

                        e.Appearance.BackColor = System.Drawing.Color.Yellow
                        e.Appearance.BackColor2 = System.Drawing.Color.LightYellow
                    End If

                    If String.IsNullOrWhiteSpace(FacturasGridView.GetRowCellValue(e.RowHandle, "Mensaje").ToString) Then
                        ' CInt rounds the remaining hours, so 41.6 hours shows as 42.
                        FacturasGridView.SetRowCellValue(e.RowHandle, "Mensaje", $"Falta aproximadamente {CInt(PlazoCancelacion.Subtract(Now).TotalHours)} horas para cancelación por plazo vencido")

                    End If

                End If

            End If


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Toggles the grid's find panel, so the same button opens and closes the search box.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If FacturasGridView.IsFindPanelVisible Then
            FacturasGridView.HideFindPanel()
        Else
            FacturasGridView.ShowFindPanel()
        End If
    End Sub

    ''' <summary>
    ''' Keeps one row selected. When a row is added to the selection, every other selected handle is
    ''' unselected and only e.ControllerRow remains.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            If e.Action = CollectionChangeAction.Add Then
                Dim selectedRows() As Integer = FacturasGridView.GetSelectedRows()
                For Each rowHandle As Integer In selectedRows
                    If rowHandle <> e.ControllerRow Then FacturasGridView.UnselectRow(rowHandle)
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Receives the steps fired through Callback and applies them to the UI. SHOWLOADING clears
    ''' bEnableEvents and HIDELOADING sets it again, so buttons stay inert while a batch runs.
    ''' UPDATEROW writes the new status code, its text from GetEstatusCancelacion and the message
    ''' into the grid's DataRow, while SETROWMESSAGE writes only the message. Steps that carry no
    ''' DataRow are ignored, and unknown step names do nothing.
    ''' </summary>
    Private Sub callback_GralCallBack(sender As Object, e As PROCNASA.BackgroundTask.CLS_BackgroundResponse)
        Try

            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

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
                    Dim Row = TryCast(e.Response.Obj, DataRow)
                    If Row Is Nothing Then Exit Sub
                    Row("Mensaje") = e.Response.StrValue

                Case "UPDATEROW"
                    Dim Row = TryCast(e.Response.Obj, DataRow)
                    If Row Is Nothing Then Exit Sub
                    Row("EstatusCancelacion") = e.Response.IntValue
                    Row("Mensaje") = e.Response.StrValue
                    Row("Estatus") = CLS_CancelacionCFDI.GetEstatusCancelacion(e.Response.IntValue)

                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Select

        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the grid to an Excel file and opens it, but only when the grid has a data source;
    ''' with no source nothing happens.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If bEnableEvents Then

            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Try
                If Not FacturasGridControl Is Nothing AndAlso Not FacturasGridControl.DataSource Is Nothing Then
                    LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(FacturasGridControl)
                End If

                Exit Sub
            Catch ex As Exception
                MessageBox.Show(String.Format("ExportarExcelBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Builds the grid's table by looping over the configured projects. Each project's rows come
    ''' either from its pending requests (while LoadedUUIDsDictionary is empty) or from the UUIDs
    ''' stored under its RFC. The rows gain the Estatus, Mensaje and CFDIEnProduccion columns and
    ''' are merged into one header table. Detail rows for their NUM_DOC values go into a second
    ''' table, and the two are linked by UUID in a DataSet. The header table is returned, and any
    ''' failure is rethrown with the method name as a prefix.
    ''' </summary>
    Public Function LoadPendientes(Optional ByVal OnlyInProcess As Boolean = False) As DataTable

        Try

            Dim DataSet As New DataSet
            Dim dtHeaders As New DataTable
            Dim dtDetails As New DataTable

            For Each ProjectConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(ProjectConfig.ProjectId)

                Dim BAL As New CLS_FacturasCancelacion_BAL


                Dim dtCancelacionesPendientes As DataTable = Nothing

                ' A project whose RFC is not a key, or whose list is empty, yields Nothing here
                ' and is skipped. Once any UUIDs are tracked, an RFC with none tracked shows no
                ' rows.
                If Me.LoadedUUIDsDictionary Is Nothing OrElse Me.LoadedUUIDsDictionary.Count <= 0 Then
                    dtCancelacionesPendientes = BAL.GetCancelacionesPendientes(Me.TipoPendiente, OnlyInProcess)
                ElseIf Me.LoadedUUIDsDictionary.ContainsKey(ProjectConfig.RFC) AndAlso Me.LoadedUUIDsDictionary(ProjectConfig.RFC) IsNot Nothing AndAlso Me.LoadedUUIDsDictionary(ProjectConfig.RFC).Count > 0 Then
                    dtCancelacionesPendientes = BAL.GetCancelaciones(Me.LoadedUUIDsDictionary(ProjectConfig.RFC))
                End If

                If Not dtCancelacionesPendientes Is Nothing Then

                    ' Columns are added only when missing, so the assignments below succeed
                    ' whether or not the query returned them.
                    If Not dtCancelacionesPendientes.Columns.Contains("Estatus") Then
                        dtCancelacionesPendientes.Columns.Add("Estatus", GetType(String))
                    End If

                    If Not dtCancelacionesPendientes.Columns.Contains("Mensaje") Then
                        dtCancelacionesPendientes.Columns.Add("Mensaje", GetType(String))
                    End If
                    If Not dtCancelacionesPendientes.Columns.Contains("CFDIEnProduccion") Then
                        dtCancelacionesPendientes.Columns.Add("CFDIEnProduccion", GetType(Boolean))
                    End If

                    Dim LdocNum As New List(Of Integer)
                    Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion

                    ' A project in test mode makes the in-production column visible and groups the
                    ' grid by it first. Nothing here hides it again, so once any project is in
                    ' test mode the column stays for the life of the form.
                    If GeneralConfigInfo.CFDIEnProduccion = False Then
                        EnProduccionGridColumn.Visible = True
                        EnProduccionGridColumn.Group()
                        EnProduccionGridColumn.GroupIndex = 0
                    End If


                    ' Each NUM_DOC value is collected once for the detail query; rows with a null
                    ' NUM_DOC add nothing.
                    For Each Row As DataRow In dtCancelacionesPendientes.Rows
                        If Not IsDBNull(Row("NUM_DOC")) Then

                            If Not LdocNum.Contains(Row("NUM_DOC")) Then
                                LdocNum.Add(Row("NUM_DOC"))
                            End If
                        End If
                        Dim Estatus As String
                        ' Estatus is the text for the numeric EstatusCancelacion, the same
                        ' conversion callback_GralCallBack applies after an answer.
                        Estatus = CLS_CancelacionCFDI.GetEstatusCancelacion(Row("EstatusCancelacion"))

                        Row("Estatus") = Estatus

                        ' The caret-prefixed message marks requests whose invoice was not found.
                        ' FacturasGridView_RowStyle paints these same rows salmon because their
                        ' RFCEmisor is blank.
                        If String.IsNullOrWhiteSpace(Row("RFCEmisor").ToString()) Then
                            Row("Mensaje") = "^ El comprobante no se encuentra en el sistema."
                        End If

                        Row("CFDIEnProduccion") = GeneralConfigInfo.CFDIEnProduccion
                    Next


                    ' dtHeaders starts with no columns, so the first merge gives it its schema and
                    ' later projects' rows are appended. dtDetails fills the same way.
                    dtHeaders.Merge(dtCancelacionesPendientes)

                    Dim cancelacionDetailDT As DataTable = BAL.GetCancelacionesDetails(LdocNum)

                    If cancelacionDetailDT IsNot Nothing Then
                        dtDetails.Merge(cancelacionDetailDT)
                    End If

                End If

            Next

            dtHeaders.TableName = "Header"
            dtDetails.TableName = "Details"

            DataSet.Tables.Add(dtHeaders)
            DataSet.Tables.Add(dtDetails)

            ' The relation, named FoliosConsumidos, is created without constraints, so detail rows
            ' need no matching header. It is added only when both key columns exist. When no
            ' project returned data, dtHeaders has no columns, no relation is made and an empty
            ' table is returned.
            If dtHeaders.Columns.Contains("UUID") AndAlso dtDetails.Columns.Contains("UUID_") Then
                Dim relation As New DataRelation("FoliosConsumidos", dtHeaders.Columns("UUID"), dtDetails.Columns("UUID_"), False)
                DataSet.Relations.Add(relation)
            End If

            Return DataSet.Tables("Header")

        Catch ex As Exception
            Throw New Exception(String.Format("LoadPendientes: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Builds CancelacionConfigInfo. A default list holding the current company's RFC and
    ''' CONFIG.ProjectCode (emptied when CurrentProject is True) is passed to LoadOrSaveFromFile
    ''' with a file name built from the ProjectId field. A result with one project or none is
    ''' replaced by that single default entry, so only a file listing two or more projects enables
    ''' multi-company mode. Example: a file with three projects keeps all three and forces Attemps
    ''' to 0, while a file with one project is replaced by the current company.
    ''' </summary>
    Public Sub LoadXMLConfig()
        Dim CompaniaBAL As New CLS_CompaniaBAL
        Dim CompaniaInfo As CLS_CompaniaInfo = CompaniaBAL.GetCompaniaInfo

        ' Without company information there is no RFC for the default project, so loading stops
        ' here and Load reports the message.
        If CompaniaInfo Is Nothing Then
            Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        End If
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info
        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = CompaniaInfo.Rfc, .ProjectId = CONFIG.ProjectCode})

        If CurrentProject = True Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
        End If

        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile($"CancelacionConfig_{ProjectId}.xml")

        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = CompaniaInfo.Rfc, .ProjectId = CONFIG.ProjectCode})
        End If

        'Override
        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If
    End Sub

    ''' <summary>
    ''' Makes the given project the active one by rewriting the global CONFIG: name, license data,
    ''' ProjectCode and three connection strings, which are also copied into the CONN_STRING_
    ''' aliases. Every later business call that reads CONFIG uses this project until the next
    ''' switch, which is why the per-project loops call this first. The project is read from the
    ''' local system store, with the license service as fallback. It returns True after switching,
    ''' and False with CONFIG unchanged when the id is zero or negative or no project with a
    ''' positive Id is found. Errors are rethrown with the method name as a prefix.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean

        Try

            If ProjectId > 0 Then
                Dim LicenseProxyService As New Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
                LicenseProxyService.LicenseServiceActive()

                Dim ProjectBAL As New Chk_Net.BusinessLayer.CLS_Project
                Dim ProjectInfo As CLS_ProjectInfo = ProjectBAL.GetProjectFromSys(ProjectId)

                If ProjectInfo Is Nothing Then
                    ProjectInfo = LicenseProxyService.GetProject(ProjectId)
                End If

                Dim projectName As String = String.Empty

                If Not ProjectInfo Is Nothing AndAlso ProjectInfo.Id > 0 Then

                    With CONFIG

                        .ProjectName = ProjectInfo.ConfigurationName
                        .LicenseSerial = ProjectInfo.LicenseSerial
                        .LicenseObjectId = ProjectInfo.LicenseObjectId
                        .ProjectCode = ProjectInfo.Id
                        .SystemConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)

                        .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.EstuderServer, ProjectInfo.EstuderUser, ProjectInfo.EstuderPassword, ProjectInfo.EstuderDatabase)

                        .PassConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.PasswordServer, ProjectInfo.PasswordUser, ProjectInfo.PasswordPassword, ProjectInfo.PasswordDatabase)


                        ' The aliases copy the finished strings: CONN_STRING_SIST takes the
                        ' Estuder connection, and CONN_STRING_BOOK the eBook one built into
                        ' SystemConnectionString.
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

        Return False
    End Function

    ''' <summary>
    ''' Switches to the first configured project whose RFC equals the given one. With no match it
    ''' throws: with several projects, the message points to the configuration XML; with one, it
    ''' says the receiver does not belong to the configured company. In RespuestaMultiple this
    ''' exception becomes the message of the row being answered.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim ProjectConfig As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)

        If ProjectConfig IsNot Nothing Then
            ChangeConfig99Connection(ProjectConfig.ProjectId)
            Exit Sub
        End If

        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
        Else
            Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
        End If
    End Sub

    ''' <summary>
    ''' Gives a CLS_CancelacionCFDI new invoice-functions and Guardata interface objects. Callers
    ''' run it right after creating the instance and before its first call.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim InvoiceDocument As New CLS_Invoices

        Dim Interface2Guardata As New CLS_Interface2Guardata

        CancelacionBAL.InvoiceFunctions = InvoiceDocument
        CancelacionBAL.Interface2Guardata = Interface2Guardata
    End Sub

    Private Function GetProjectId(RFC As String) As Integer
        Return CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC).ProjectId
    End Function

    ''' <summary>
    ''' Fills in requests that lack emitter data from the source named by DataSource, compared
    ''' without regard to case against three values. For each request whose UUID is found there, the
    ''' type letter, date, RFCs, folio, total and names are copied and the request is saved. A
    ''' request that is not found, a source whose table is absent, or a DataSource matching none of
    ''' the three values leaves the request unchanged. Errors are rethrown with the method name as a
    ''' prefix.
    ''' </summary>
    Public Sub AutoCompletarInformacionComprobantes(DataSource As String)
        Try
            Dim CancelacionesBAL As New CLS_FacturasCancelacion_BAL
            Dim Cancelaciones As List(Of CLS_FacturasCancelacion_Info) = CancelacionesBAL.GetCancelacionesPorResponderSinEmisor()

            If Cancelaciones IsNot Nothing AndAlso Cancelaciones.Count > 0 Then

                Dim ReceivedComprobanteBAL As New CLS_ReceivedComprobanteBAL
                ' Holds the connection string returned for the configured Guardata project id. It
                ' serves both as the book checker's connection and as the lookup argument below.
                Dim ProjectId As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.IdGuardataProject)
                Dim gmaestraBAL As New CLS_gMaestraBAL With {.ConnectionString = ProjectId}
                Dim BOOK As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                ' This check runs before BOOK.ConnectionString is set, so it uses the checker's
                ' default connection; the two checks after it use the Guardata project connection.
                Dim ExistsBookEFactReceivedCFD As Boolean = BOOK.ChkifBookExists("eFact_ReceivedCFD")

                BOOK.ConnectionString = ProjectId
                Dim gMaestraGuardataexist As Boolean = BOOK.ChkifBookExists("gMaestra")

                Dim gMaestraAutditaNETexist As Boolean = BOOK.ChkifBookExists("gMaestra")
                For Each CancelacionInfo As CLS_FacturasCancelacion_Info In Cancelaciones
                    Select Case DataSource.ToUpper
                        Case "AUDITANET"
                            If gMaestraAutditaNETexist Then
                                Dim gMaestra = New CLS_gMaestraSAT_BAL().GetEntityObjectByUUID(CancelacionInfo.UUID, ProjectId)

                                If gMaestra IsNot Nothing Then
                                    ' The first two sources keep only the first letter of the
                                    ' type's text, upper-cased, and set the comprobante and
                                    ' operation ids to 0. The third source copies the real ids and
                                    ' book ids.
                                    CancelacionInfo.TipoComprobante = gMaestra.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    CancelacionInfo.FechaEmision = gMaestra.FechaFacturacion
                                    CancelacionInfo.RFCEmisor = gMaestra.RFCEmisor
                                    CancelacionInfo.RFCReceptor = gMaestra.RFCReceptor
                                    CancelacionInfo.FolioNumber = gMaestra.Folio
                                    CancelacionInfo.FolioSerie = gMaestra.Serie
                                    CancelacionInfo.Total = gMaestra.Total
                                    CancelacionInfo.ComprobanteId = 0
                                    CancelacionInfo.ComprobanteBookId = 0
                                    CancelacionInfo.OperacionId = 0
                                    CancelacionInfo.OperacionBookId = 0
                                    CancelacionInfo.EmisorRazonSocial = gMaestra.RazonSocialEmisor
                                    CancelacionInfo.ReceptorRazonSocial = gMaestra.RazonSocialReceptor

                                    CancelacionesBAL.Save(CancelacionInfo)

                                End If
                            End If
                        Case "GUARDATA"
                            If gMaestraGuardataexist Then
                                Dim gMaestra = gmaestraBAL.GetEntityObjectsByUUID(CancelacionInfo.UUID, ProjectId)

                                If gMaestra IsNot Nothing Then
                                    CancelacionInfo.TipoComprobante = gMaestra.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    CancelacionInfo.FechaEmision = gMaestra.FechaFacturacion
                                    CancelacionInfo.RFCEmisor = gMaestra.RFCEmisor
                                    CancelacionInfo.RFCReceptor = gMaestra.RFCReceptor
                                    CancelacionInfo.FolioNumber = gMaestra.Folio
                                    CancelacionInfo.FolioSerie = gMaestra.Serie
                                    CancelacionInfo.Total = gMaestra.Total
                                    CancelacionInfo.ComprobanteId = 0
                                    CancelacionInfo.ComprobanteBookId = 0
                                    CancelacionInfo.OperacionId = 0
                                    CancelacionInfo.OperacionBookId = 0
                                    CancelacionInfo.EmisorRazonSocial = gMaestra.RazonSocialEmisor
                                    CancelacionInfo.ReceptorRazonSocial = gMaestra.RazonSocialReceptor

                                    CancelacionesBAL.Save(CancelacionInfo)

                                End If
                            End If
                        Case "VALIDANET"
                            If ExistsBookEFactReceivedCFD Then
                                ' The third source reads the received comprobante by UUID and maps
                                ' its operation type to a CFD type, keeping the first letter of
                                ' that type's name.
                                Dim ComprobanteInfo As CLS_ComprobanteInfo = ReceivedComprobanteBAL.GetComprobante(CancelacionInfo.UUID)

                                If ComprobanteInfo IsNot Nothing Then
                                    With CancelacionInfo
                                        .TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(ComprobanteInfo.OperationType), TypeCFD).ToString.Substring(0, 1)
                                        .FechaEmision = ComprobanteInfo.InvoiceDate
                                        .RFCEmisor = ComprobanteInfo.EmisorRFC
                                        .RFCReceptor = ComprobanteInfo.ReceptorRfc

                                        .FolioNumber = ComprobanteInfo.FolioNumber
                                        .FolioSerie = ComprobanteInfo.FolioSeries
                                        .Total = ComprobanteInfo.Total

                                        .ComprobanteId = ComprobanteInfo.Id
                                        .ComprobanteBookId = ComprobanteInfo.ComprobanteBookId

                                        .OperacionId = ComprobanteInfo.OperationId
                                        .OperacionBookId = ComprobanteInfo.OperationBookId

                                        .EmisorRazonSocial = ComprobanteInfo.EmisorName
                                        .ReceptorRazonSocial = ComprobanteInfo.ReceptorName
                                    End With
                                    CancelacionesBAL.Save(CancelacionInfo)
                                End If

                            End If

                    End Select
                Next

            End If

        Catch ex As Exception
            Throw New Exception(String.Format("AutoCompletarInformacionComprobantes: {0}", ex.Message))
        End Try
    End Sub

    Private Sub FacturasGridControl_Click(sender As Object, e As EventArgs) Handles FacturasGridControl.Click

    End Sub

    ''' <summary>
    ''' Reads the last query date through CLS_FacturasCancelacion_BAL on the currently active
    ''' connection; Load treats a Nothing result as no date. Failures are rethrown with the method
    ''' name as a prefix.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Dim LastVerify As String
            Dim CancelacionesPendientes_BAL As New CLS_FacturasCancelacion_BAL
            LastVerify = CancelacionesPendientes_BAL.GetLastVerify()
            Return LastVerify

        Catch ex As Exception

            Throw New Exception("GetLastVerify:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Answers a batch of requests and reports each step through Callback. It fires SHOWLOADING
    ''' first and a PROGRESS for each row, with UPDATEROW or SETROWMESSAGE per row. It then fires a
    ''' final PROGRESS and FINISHED, and HIDELOADING from the Finally block in every case. A failing
    ''' row is recorded on that row and the loop continues; only a failure outside the loop produces
    ''' ERROR.
    ''' </summary>
    Private Sub RespuestaMultiple(UUIDList As List(Of String), CancelacionesPendientes As DataTable, AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)
        Try

            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

            Dim strUUIDs As String = String.Empty
            For Each uuid In UUIDList
                If Not String.IsNullOrWhiteSpace(uuid) Then
                    ' Builds the IN list for DataTable.Select, skipping blank UUIDs. Each UUID is
                    ' wrapped in single quotes and separated by commas, so a, blank, b gives
                    ' 'a','b'.
                    If Not String.IsNullOrWhiteSpace(strUUIDs) Then strUUIDs &= ","
                    strUUIDs &= String.Format("'{0}'", uuid)
                End If
            Next

            ' Rows are sorted by RFCReceptor so that rows of the same receiving company come
            ' together. The connection and business objects below are then rebuilt only when the
            ' receiver changes.
            Dim rs() As DataRow = CancelacionesPendientes.Select(String.Format("UUID in ({0})", strUUIDs), "RFCReceptor")
            Dim ProjectId As String = String.Empty
            Dim LastProjectId As String = String.Empty
            Dim GeneralConfigInfo As CLS_GeneralConfigInfo = Nothing
            Dim CancelacionBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim SupplierBal As CLS_SupplierBAL = Nothing
            Dim CancelacionCFDI As CLS_CancelacionCFDI = Nothing
            Dim EmailsDictionary As New Dictionary(Of String, String)


            Dim Coincidencias, Respondidos As Integer
            Coincidencias = 0
            Respondidos = 0

            For i As Integer = 0 To rs.Length - 1
                Dim dataRowCancelacion = rs(i)
                Try

                    ' Percentage of rows started: with four rows the values are 25, 50, 75 and
                    ' 100. Math.Max keeps the divisor at least 1.
                    Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = $"Procesando {i + 1} de {rs.Count}", .IntValue = (100 * (i + 1) / Math.Max(1, rs.Length))})

                    ' ProjectId here holds the receiving RFC. ChangeConfig99ConnectionByRFC maps
                    ' it to a project, and a receiver with no configured project fails each of its
                    ' rows with that method's message.
                    ProjectId = dataRowCancelacion("RFCReceptor").ToString()
                    If ProjectId <> LastProjectId Then
                        ChangeConfig99ConnectionByRFC(ProjectId)

                        Dim ComprobanteBAL As New CLS_ComprobanteBAL
                        CancelacionBAL = New CLS_FacturasCancelacion_BAL
                        SupplierBal = New CLS_SupplierBAL
                        CancelacionCFDI = New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(CancelacionCFDI)
                        Dim gmaestraObservacionesBAL As New CLS_gMaestraObservaciones_BAL

                        GeneralConfigInfo = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion
                        LastProjectId = ProjectId
                    End If


                    ' The record is read again from the database, so the checks below catch a
                    ' request that was answered since the grid loaded. Each check throws, and the
                    ' per-row Catch turns the message into that row's Mensaje.
                    Dim CancelacionInfo As CLS_FacturasCancelacion_Info = CancelacionBAL.GetCancelacionInfo(dataRowCancelacion("UUID").ToString())

                    If CancelacionInfo Is Nothing Then
                        Throw New Exception("No se encontró el comprobante.")
                    End If

                    If CancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.eEnProcesoCancelacion Then
                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    End If

                    If String.IsNullOrWhiteSpace(CancelacionInfo.RFCEmisor) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")
                    End If

                    Dim strMensaje As String = String.Empty

                    If AceptarCancelacion Then

                        ' Only a project whose configuration has CFDIEnProduccion set calls the
                        ' accept or reject service. Otherwise the row's message records a
                        ' completed test and no answer call is made.
                        If GeneralConfigInfo IsNot Nothing AndAlso GeneralConfigInfo.CFDIEnProduccion Then
                            CancelacionCFDI.AceptarCancelacion(CancelacionInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(strMensaje) Then
                                strMensaje &= ", "
                            End If
                            strMensaje &= $"Prueba de Aceptación Completa."
                        End If
                    Else
                        If GeneralConfigInfo IsNot Nothing AndAlso GeneralConfigInfo.CFDIEnProduccion Then

                            CancelacionCFDI.RechazarCancelacion(CancelacionInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(strMensaje) Then
                                strMensaje &= ", "
                            End If
                            strMensaje &= $"Prueba de Rechazo Completa."
                        End If
                    End If

                    ' Counts the rows that reached an answer or a test answer; this count is the
                    ' responded figure in the final progress and FINISHED messages.
                    Coincidencias = Coincidencias + 1
                    ' Reloaded after answering so that the notification reads the updated status.
                    ' The supplier is notified only when the request is now accepted or rejected.
                    CancelacionInfo = CancelacionBAL.GetCancelacionInfo(CancelacionInfo.UUID)

                    If CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.eAceptada OrElse CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.eRechazada Then

                        Try
                            ' The supplier email comes from CorreoProveedor only when a single row
                            ' is answered. Otherwise it is looked up by emitter RFC and cached in
                            ' EmailsDictionary. An emitter with an email is looked up once per
                            ' batch; one without is looked up again for each of its rows. Lookup
                            ' failures leave the email as it was.
                            If rs.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                CancelacionInfo.EmailEmisor = CorreoProveedor
                            Else
                                If EmailsDictionary.ContainsKey(CancelacionInfo.RFCEmisor) Then
                                    CancelacionInfo.EmailEmisor = EmailsDictionary(CancelacionInfo.RFCEmisor)
                                Else
                                    Dim SupplierInfo As CLS_SupplierInfo = SupplierBal.GetEntityObjectByRfc(CancelacionInfo.RFCEmisor)
                                    If Not SupplierInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(SupplierInfo.Email) Then
                                        EmailsDictionary.Add(CancelacionInfo.RFCEmisor, SupplierInfo.Email)
                                        CancelacionInfo.EmailEmisor = EmailsDictionary(CancelacionInfo.RFCEmisor)
                                    End If
                                End If
                            End If

                        Catch

                        End Try

                        Try
                            ' AdminEmail is appended after a semicolon, or used alone when no
                            ' supplier email was found: supplier E and admin A give E;A.
                            If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                If Not String.IsNullOrWhiteSpace(CancelacionInfo.EmailEmisor) Then
                                    CancelacionInfo.EmailEmisor &= ";"
                                End If
                                CancelacionInfo.EmailEmisor &= CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch

                        End Try

                        Try
                            CancelacionInfo.EmailEmisor = CancelacionInfo.EmailEmisor
                            Dim msgToSupplier As String
                            ' A custom reason is used only for a single-row batch; larger batches
                            ' send the fixed accepted or rejected text.
                            If rs.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                msgToSupplier = Motivo
                            Else
                                msgToSupplier = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")
                            End If

                            ' The second argument is True for a rejection. A failed notification
                            ' does not fail the row: its text is added to the row's message and
                            ' the row is still updated.
                            CancelacionCFDI.NotificarRespuestaAProveedor(CancelacionInfo, Not AceptarCancelacion, msgToSupplier)
                        Catch ex As Exception

                            If Not String.IsNullOrWhiteSpace(strMensaje) Then strMensaje &= ", "
                            strMensaje &= "No fue posible notificar al proveedor: " & ex.Message

                        End Try

                    End If

                    ' Sends the row, the accumulated message and the reread status to
                    ' callback_GralCallBack, which writes them into the grid's DataRow.
                    Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .Obj = dataRowCancelacion, .StrValue = strMensaje, .IntValue = CancelacionInfo.EstatusCancelacion})
                Catch ex As Exception
                    Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "SETROWMESSAGE", .Obj = dataRowCancelacion, .StrValue = ex.Message})
                End Try

            Next

            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Proceso finalizado", .MssgDet = $"Respondidos {Coincidencias} de {rs.Count}", .IntValue = 100})
            ' The half-second pause keeps the final progress text visible before the FINISHED
            ' message box appears.
            Thread.Sleep(500)
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = $"Proceso finalizado.{ControlChars.NewLine}Respondidos {Coincidencias} de {rs.Count}"})
        Catch ex As Exception
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = $"RespuestaMultiple: {ex.Message}"})
        Finally
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the receiving company's project and reads the emitter's supplier email there.
    ''' Any failure, including an unknown receiver, returns Nothing.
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
    ''' Looks the emitter up as a supplier on the current connection and returns its email. It
    ''' returns an empty string when no email is stored or the lookup throws.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String) As String
        Try
            Dim SupplierBal As New CLS_SupplierBAL
            Dim SupplierInfo As CLS_SupplierInfo = SupplierBal.GetEntityObjectByRfc(RFCEmisor)

            If Not SupplierInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(SupplierInfo.Email) Then
                Return SupplierInfo.Email
            End If

        Catch

        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Accepts in-process requests whose request time lies between RejectAfterHours and 72 hours
    ''' ago, adds each accepted UUID to Mensajes under the row's RFC, then reloads the grid with
    ''' every status. A RejectAfterHours of zero or less turns it off. Example: with
    ''' RejectAfterHours at 48, a 50-hour-old request is accepted and an 80-hour-old one is not.
    ''' Errors are shown in a message box rather than rethrown.
    ''' </summary>
    Private Sub AceptarSolicitudAutomatico(Mensajes As Dictionary(Of String, List(Of String)))
        Dim WCF As DevExpress.XtraSplashScreen.SplashScreenManager

        WCF = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

        Try

            ' Leaving here still runs the Finally block, even though the wait form was never
            ' shown.
            If CancelacionConfigInfo.GeneralConfig.RejectAfterHours <= 0 Then
                Exit Sub
            End If

            WCF.ShowWaitForm()
            WCF.SetWaitFormCaption("Espere un momento...")
            WCF.SetWaitFormDescription("Verificando solicitudes")

            Dim CancelacionesPendientes As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

            If CancelacionesPendientes IsNot Nothing AndAlso CancelacionesPendientes.Rows.Count > 0 Then
                For i As Integer = 0 To CancelacionesPendientes.Rows.Count - 1
                    If Not FacturasGridView.IsGroupRow(i) AndAlso CancelacionesPendientes.Rows(i)("FechaEmision") IsNot DBNull.Value Then
                        Dim FechaEmision As DateTime = DateTime.Parse(CancelacionesPendientes.Rows(i)("FechaSolicitud"))
                        If DateDiff(DateInterval.Hour, FechaEmision, DateTime.Now) >= CancelacionConfigInfo.GeneralConfig.RejectAfterHours AndAlso DateDiff(DateInterval.Hour, FechaEmision, DateTime.Now) <= 72 Then
                            Dim RFC As String

                            RFC = CancelacionesPendientes.Rows(i)(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, "RFCEmisor", "RFCReceptor"))
                            ChangeConfig99ConnectionByRFC(RFC)

                            Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                            Dim ComprobanteBAL As New CLS_ComprobanteBAL
                            Dim CancelacionInfo As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(CancelacionesPendientes.Rows(i)("UUID").ToString())

                            ' The status is checked in the database again, so requests answered
                            ' since the grid loaded are skipped.
                            If CancelacionInfo IsNot Nothing AndAlso CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.eEnProcesoCancelacion Then

                                WCF.SetWaitFormCaption("Solicitudes Aceptadas")
                                WCF.SetWaitFormDescription("Enviando respuesta...")

                                CancelacionInfo.MotivoCancelacion = "Cancelación Automática por Plazo de vencido"

                                Dim Cfd As New CLS_CancelacionCFDI
                                InstanceCancelacionCFDI(Cfd)
                                Cfd.AceptarCancelacion(CancelacionInfo.UUID, CancelacionInfo.MotivoCancelacion)

                                If Mensajes.ContainsKey(RFC) Then
                                    Mensajes(RFC).Add(CancelacionInfo.UUID)
                                Else
                                    Dim ListUUIDs As New List(Of String)
                                    ListUUIDs.Add(CancelacionInfo.UUID)
                                    Mensajes.Add(RFC, ListUUIDs)
                                End If

                                Dim strMensaje As String = Nothing

                                Try
                                    If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                        ' AdminEmail is appended after a semicolon to whatever
                                        ' EmailEmisor holds. A failed notification is kept in
                                        ' strMensaje and does not stop the loop.
                                        CancelacionInfo.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                                    End If
                                    Cfd.NotificarRespuestaAProveedor(CancelacionInfo, False, CancelacionInfo.MotivoCancelacion)
                                Catch ex As Exception
                                    strMensaje &= ex.Message
                                End Try
                            End If
                        End If
                    End If
                Next

                FacturasGridControl.DataSource = LoadPendientes(False)
            End If

            Exit Sub

        Catch ex As Exception
            MessageBox.Show(String.Format("AceptarSolicitudAutomatico: {0}", ex.Message), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Rejects in-process requests for old invoices. A row qualifies when both conditions hold.
    ''' First, its FechaEmision is earlier than now minus RejectPrevious years (TypeRejectPrevious
    ''' "Años") or months (any other value). Second, its request is at least RejectAfterHours old.
    ''' Example: with RejectPrevious 6 months and RejectAfterHours 48, a request on an invoice
    ''' issued 7 months ago is rejected once it is 48 hours old. Rows with no FechaEmision or no
    ''' FechaSolicitudCancelacion are skipped.
    ''' </summary>
    Private Sub RechazarSolicitudAutomatico()
        Dim WCF As DevExpress.XtraSplashScreen.SplashScreenManager

        WCF = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

        Try

            WCF.ShowWaitForm()
            WCF.SetWaitFormCaption("Espere un momento...")
            WCF.SetWaitFormDescription("Verificando solicitudes")

            Dim CancelacionesPendientes As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

            If CancelacionesPendientes IsNot Nothing AndAlso CancelacionesPendientes.Rows.Count > 0 Then
                For i As Integer = 0 To CancelacionesPendientes.Rows.Count - 1
                    If Not FacturasGridView.IsGroupRow(i) AndAlso CancelacionesPendientes.Rows(i)("FechaEmision") IsNot DBNull.Value AndAlso CancelacionesPendientes.Rows(i)("FechaSolicitudCancelacion") IsNot DBNull.Value Then
                        Dim FechaEmision As DateTime = DateTime.Parse(CancelacionesPendientes.Rows(i)("FechaEmision"))
                        Dim FechaSolicitud As DateTime = DateTime.Parse(CancelacionesPendientes.Rows(i)("FechaSolicitudCancelacion"))
                        ' The cutoff starts at now and moves back. Any TypeRejectPrevious other
                        ' than exactly Años counts months. A RejectPrevious of 0 leaves the cutoff
                        ' at now, so every invoice issued before this moment passes the first
                        ' test. Nothing exits early on RejectAfterHours, so a value of 0 or less
                        ' makes the age test pass at once.
                        Dim LimiteRechazo As DateTime = Now

                        If CancelacionConfigInfo.GeneralConfig.TypeRejectPrevious = "Años" Then
                            LimiteRechazo = LimiteRechazo.AddYears(-CancelacionConfigInfo.GeneralConfig.RejectPrevious)
                        Else
                            LimiteRechazo = LimiteRechazo.AddMonths(-CancelacionConfigInfo.GeneralConfig.RejectPrevious)
                        End If

                        If FechaEmision < LimiteRechazo Then
                            If (Now - FechaSolicitud).TotalHours >= CancelacionConfigInfo.GeneralConfig.RejectAfterHours Then
                                Dim RFC As String

                                RFC = CancelacionesPendientes.Rows(i)(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacionesPendientesPorResponderCliente, "RFCEmisor", "RFCReceptor"))
                                ' The row's counterparty RFC selects the project. An RFC with no
                                ' configured project throws and ends the whole pass through the
                                ' Catch below.
                                ChangeConfig99ConnectionByRFC(RFC)

                                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                                Dim ComprobanteBAL As New CLS_ComprobanteBAL
                                Dim CancelacionInfo As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetCancelacionInfo(CancelacionesPendientes.Rows(i)("UUID").ToString())

                                ' Only requests still in process in the database are rejected, so
                                ' ones answered since the grid loaded are skipped.
                                If CancelacionInfo IsNot Nothing AndAlso CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.eEnProcesoCancelacion Then

                                    WCF.SetWaitFormCaption("Solicitudes Rechazadas")
                                    WCF.SetWaitFormDescription("Enviando respuesta...")

                                    CancelacionInfo.MotivoCancelacion = "Cancelación RECHAZADA Automáticamente por meses anteriores"

                                    Dim Cfd As New CLS_CancelacionCFDI
                                    Dim CancelacionBAL As New CLS_Cancelacion_BAL
                                    InstanceCancelacionCFDI(Cfd)
                                    Cfd.RechazarCancelacion(CancelacionInfo.UUID, CancelacionInfo.MotivoCancelacion)


                                    Dim strMensaje As String = Nothing

                                    Try
                                        ' FechaCancelacion is set on the in-memory record before
                                        ' the notification, and AdminEmail is appended after a
                                        ' semicolon. A failed notification is written to the log
                                        ' instead of stopping the pass.
                                        CancelacionInfo.FechaCancelacion = DateTime.Now
                                        If Not CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                            CancelacionInfo.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                                        End If
                                        CancelacionBAL.NotificarRespuestaAProveedorPlantilla(CancelacionInfo, True, CancelacionInfo.MotivoCancelacion)
                                    Catch ex As Exception
                                        strMensaje &= ex.Message
                                        LOG(String.Format("No fue posible notificar al proveedor. UUID: {0} Error: {1}", CancelacionInfo.UUID, strMensaje))
                                    End Try
                                End If
                            End If
                        End If
                    End If
                Next
                FacturasGridControl.DataSource = LoadPendientes(False)
            End If

            Exit Sub

        Catch ex As Exception
            ' Rethrown with context so that the query handler's Catch reports it: shown to the
            ' user, or emailed in automatic mode.
            Throw New Exception("Error al rechazar solicitud de cancelacion: " & ex.Message)
        Finally
            If WCF.IsSplashFormVisible Then WCF.CloseWaitForm()
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Collects the UUIDs of selected data rows that are still in process, comparing the status
    ''' cell's display text with the in-process value. It opens CancelacionResponseForm modally with
    ''' those UUIDs and the accept or reject flag. Rows in any other status are dropped without a
    ''' message, and if none remain no dialog opens. The grid is reloaded after the dialog closes,
    ''' and failures are rethrown for the button handler to show.
    ''' </summary>
    Private Sub ObtenerSolicitudesSeleccionadas(AceptarSolicitud As Boolean)
        Try

            Dim lSelectedRowsIndexes As New List(Of Integer)
            For Each idx As Integer In FacturasGridView.GetSelectedRows()
                If Not FacturasGridView.IsGroupRow(idx) Then
                    lSelectedRowsIndexes.Add(idx)
                End If
            Next

            If lSelectedRowsIndexes.Count <= 0 Then
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim UUIDs As New List(Of String)

            For Each RowIdx In lSelectedRowsIndexes
                If FacturasGridView.GetRowCellDisplayText(RowIdx, "EstatusCancelacion".ToUpper) = CLS_ComprobanteInfo.eEstatusCancelacion.eEnProcesoCancelacion Then
                    UUIDs.Add(FacturasGridView.GetRowCellDisplayText(RowIdx, "UUID"))
                End If
            Next

            If Not UUIDs Is Nothing AndAlso UUIDs.Count > 0 Then

                Dim AceptarCancelacionForm As New CancelacionResponseForm With {.UUIDs = UUIDs, .AceptarSolicitudes = AceptarSolicitud}
                AceptarCancelacionForm.ShowDialog()
                FacturasGridControl.DataSource = LoadPendientes(True)
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("ObtenerSolicitudesSeleccioandas: {0}", ex.Message))
        End Try
    End Sub

End Class
