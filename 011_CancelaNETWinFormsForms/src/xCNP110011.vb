Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports System.ComponentModel
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.GLOBAL
Imports System.IO
Imports LORVAVEX.PROCNASA.Entities
Imports System.Data.SqlClient
Imports System.Runtime
Imports System.Runtime.CompilerServices
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid

''' <summary>
''' Lists pending CFDI cancellation requests for one or more configured companies in a DevExpress
''' grid. TipoPendiente, set before the form loads, chooses between requests waiting for clients to
''' answer and requests the company must answer to its suppliers. Load reads the cancellation
''' configuration, switches the global CONFIG connection to each project in turn, auto-completes
''' invoice data where needed and fills the grid through LoadPendientes, remembering the loaded
''' UUIDs per RFC in LoadedUUIDsDictionary. Ribbon handlers query the SAT, accept or reject one
''' request, show its PDF, XML or acknowledgment, or export to Excel, and each first switches the
''' connection to the project that owns the row's RFC. UUIDs that auto-completion cannot resolve are
''' queued per project in ProjectandUUIDs, passed to an external executable for download, and then
''' ActualizarTabla reloads the grid.
''' </summary>
Public Class xCNP110011
    ''' <summary>
    ''' Maps an RFC to the UUIDs shown for it. While the dictionary is empty, LoadPendientes queries
    ''' every pending request; once it has entries, LoadPendientes queries only the listed UUIDs of
    ''' each project whose RFC is a key. For example, rows (RFC X, u1) and (RFC X, u2) give X -&gt;
    ''' [u1, u2].
    ''' </summary>
    Dim LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Read once when the form is built, before any CambiarConexionProyecto call rewrites
    ''' CONFIG.ProjectCode, so the configuration file name in LoadXMLConfig always uses the project
    ''' the program started in.
    ''' </summary>
    Dim ProjectId As String = CONFIG.ProjectCode

    ''' <summary>
    ''' Set by LoadXMLConfig during Load. Almost every later method reads ProjectsConfig or
    ''' GeneralConfig from it without a null check, so nothing that uses it may run before Load has
    ''' succeeded.
    ''' </summary>
    Dim CancelacionConfigInfo As CLS_CancelacionConfig_Info
    ''' <summary>
    ''' Created in Load and wired to callback_GralCallBack; RespuestaMultiple reports each step
    ''' through it.
    ''' </summary>
    Dim Callback As CLS_BackgroundCallBack
    Dim LoadingSplash As CTRL_LoadingSplash
    ''' <summary>
    ''' Replaced with a new splash on every EnviarUUIDAuditaNEt call, so it only refers to the most
    ''' recent download run.
    ''' </summary>
    Dim SplashDownloadUUID As CTRL_LoadingSplash

    ''' <summary>
    ''' Must be set before the form is shown. It decides the grid grouping, which RFC column
    ''' identifies a row's project, whether the answer buttons and the acknowledgment button appear,
    ''' and the key under which the grid layout is saved and restored.
    ''' </summary>
    Public Property TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion

    ''' <summary>
    ''' Comma-separated list of UUIDs that AutoCompletarInformacionComprobantes could not find in
    ''' the configured data source. For example, misses on u1 and then u2 build "u1,u2". The list
    ''' moves into ProjectandUUIDs and is reset to empty.
    ''' </summary>
    Dim _EnviarUUID As String

    Public Property EnviarUUID() As String
        Get
            Return _EnviarUUID
        End Get
        Set(ByVal value As String)
            _EnviarUUID = value
        End Set
    End Property

    Dim _ContAuto As Integer
    ''' <summary>
    ''' Gate for queuing downloads. AutoCompletarInformacionComprobantes adds to ProjectandUUIDs
    ''' only while the value is 0. Load and the query handler reset it to 0, and it is set to 1 just
    ''' before ActualizarTabla, so the reload after a download does not queue the same UUIDs again.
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
    ''' Project id (as text) mapped to its comma list of unresolved UUIDs. Shown and the Finally
    ''' block of the query handler consume it and clear it. Dictionary.Add throws on a repeated key,
    ''' so the dictionary must be cleared before the same project is queued again.
    ''' </summary>
    Public Property ProjectandUUIDs As New Dictionary(Of String, String)
    ''' <summary>
    ''' Id of the project being processed in the current loop. AutoCompletarInformacionComprobantes
    ''' reads it as the ProjectandUUIDs key, so it must be assigned before that call.
    ''' </summary>
    Public Property Project As String

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        For Each FacturaColumn As GridColumn In FacturasGridView.Columns
            ' Grid field names are made upper case so they match the upper-case column names used
            ' in every GetRowCellValue call and in the DataTables that LoadPendientes returns.
            FacturaColumn.FieldName = FacturaColumn.FieldName.ToUpper.Trim()
            ' Summary items bind to field names on their own, so they are upper-cased as well;
            ' otherwise they would stop matching the renamed columns.
            For Each FacturaColum As DevExpress.XtraGrid.GridColumnSummaryItem In FacturaColumn.Summary
                FacturaColum.FieldName = FacturaColum.FieldName.ToUpper.Trim
            Next
        Next

        ' The preview field is normalised the same way so it still resolves against the upper-case
        ' data columns.
        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper()

    End Sub

    Private Sub xCNP110011_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' bEnableEvents blocks re-entrant handling while a handler is busy. Each handler clears it
        ' on entry and restores it in Finally, so any exit path, including errors, enables events
        ' again.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            ' Clears the queuing state so the auto-completion done during Load can collect a fresh
            ' list of missing UUIDs and queue it for the Shown event.
            EnviarUUID = String.Empty
            ContAuto = 0
            Try
                FormNameBarStaticItem.Caption = Me.Name

                'Funciones para preparar el formulario
                LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Labeled, DevExpress.Utils.HorzAlignment.Center)
                ' The callback object is needed before any background batch runs, so
                ' RespuestaMultiple's steps reach callback_GralCallBack.
                Callback = New CLS_BackgroundCallBack()
                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack

                ' Throws when no company is configured. The outer Catch then shows the message and
                ' the rest of Load is skipped, which leaves the grid empty.
                LoadXMLConfig()
                ' The title shows the single company's RFC, or a multi-company marker when more
                ' than one project is configured.
                If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
                    If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Me.Text += String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig(0).RFC)
                    ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        Me.Text += "[MULTIEMPRESA]"
                    End If
                End If

                ' The grid is grouped by the counterpart RFC: the emitter when clients must answer
                ' and the receiver when answering suppliers. PorResponderProveedores also hides
                ' the acknowledgment viewer.
                Select Case TipoPendiente
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        RFCEmisorGridColumn.GroupIndex = 0
                        RFCEmisorGridColumn.Group()
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderProveedores
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        RFCReceptorGridColumn.GroupIndex = 0
                        RFCReceptorGridColumn.Group()
                        VerAcuseXmlBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                End Select

                ' Shows the date of the last SAT verification returned by the business layer.
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

                ' Accept and reject apply only to requests the company must answer, so the answer
                ' group is hidden in the clients mode.
                RespuestaRibbonPageGroup.Visible = TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes

                ' Each configured project is visited with its own connection. In supplier mode,
                ' auto-completion runs first so rows saved with a found emitter RFC already have
                ' it when the grid loads below.
                For Each item In CancelacionConfigInfo.ProjectsConfig

                    CambiarConexionProyecto(item.ProjectId)
                    Project = item.ProjectId
                    If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderProveedores Then
                        Dim CancelacionCFDIBAL As New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(CancelacionCFDIBAL)

                        ' An empty DataSource setting leaves auto-completion to the business
                        ' layer. Any other value uses this form's lookup, which also queues
                        ' unresolved UUIDs in ProjectandUUIDs for download once the form is shown.
                        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            CancelacionCFDIBAL.AutoCompletarInformacionComprobantes()
                        Else
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If

                    End If

                Next

                ' LoadedUUIDsDictionary is still empty on first load, so every pending in-process
                ' request of all projects is fetched.
                FacturasGridControl.DataSource = LoadPendientes(True)
                Dim dt As DataTable
                If FacturasGridControl.DataSource IsNot Nothing Then
                    dt = TryCast(FacturasGridControl.DataSource, DataTable)
                    If dt IsNot Nothing Then
                        For Each dr As DataRow In dt.Rows
                            ' The dictionary key is the counterpart RFC column that matches the
                            ' mode: RFCEmisor for clients and RFCReceptor for suppliers.
                            Dim RFCProveedor As String = dr(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())).ToString()
                            Dim UUID As String = dr("UUID".ToUpper()).ToString()
                            ' Rows with a null or blank UUID are skipped, so only real UUIDs limit
                            ' later reloads.
                            If Not IsDBNull(dr("UUID".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(CStr(dr("UUID".ToUpper()))) Then
                                If LoadedUUIDsDictionary.ContainsKey(RFCProveedor) Then
                                    LoadedUUIDsDictionary(RFCProveedor).Add(UUID)
                                Else
                                    LoadedUUIDsDictionary.Add(RFCProveedor, New List(Of String) From {UUID})
                                End If
                            End If
                        Next
                    End If
                End If

                'Restaura el Layout de los Grid
                Try
                    ' The saved layout is applied after the data is bound, so columns added by
                    ' LoadPendientes exist when it is restored. Layout errors are ignored so they
                    ' cannot stop the form from loading.
                    Dim GridControl As New CLS_xtraGridControl
                    GridControl.RestoreDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
                Catch
                End Try


            Catch ex As Exception
                MessageBox.Show(String.Format("xCNP110011_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Queries the SAT for answers to pending requests. In clients mode only the selected rows are
    ''' queried; in supplier mode every pending request of every project is queried. The grid is
    ''' then reloaded with the known UUIDs and any newly returned ones.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            ContAuto = 0
            EnviarUUID = String.Empty

            ' The wait form is created but not shown until the user confirms, so the validation
            ' messages below are not covered by it.
            Dim splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                Dim NewPendientesDictionary = New Dictionary(Of String, List(Of String))


                ' In clients mode the query is limited to what the user selected, grouped by
                ' emitter RFC so each project later receives only its own UUIDs.
                If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes Then

                    Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                    If dt Is Nothing OrElse dt.Rows.Count <= 0 Then
                        If splash.IsSplashFormVisible Then
                            splash.CloseWaitForm()
                        End If
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    Dim RowsIndexList = New List(Of Integer)
                    ' GetSelectedRows also returns group-row handles, which carry no cell data, so
                    ' they are filtered out before the rows are read.
                    Dim rowsHandles As Integer() = FacturasGridView.GetSelectedRows()

                    For Each rowHandle In rowsHandles
                        If Not FacturasGridView.IsGroupRow(rowHandle) Then
                            RowsIndexList.Add(rowHandle)
                        End If
                    Next
                    If RowsIndexList.Count <= 0 Then
                        If splash.IsSplashFormVisible Then
                            splash.CloseWaitForm()
                        End If
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' Every selected row must have cancellation status 6. The first row with
                    ' another value shows its series and folio and aborts the whole query; no SAT
                    ' call is made for any row.
                    For Each rowIndex In RowsIndexList
                        Dim EstatusCancelacion = CType(FacturasGridView.GetRowCellValue(rowIndex, "EstatusCancelacion".ToUpper()), Integer)
                        Dim Serie = CType(FacturasGridView.GetRowCellValue(rowIndex, "FolioSerie".ToUpper()), String)
                        Dim Folio = CType(FacturasGridView.GetRowCellValue(rowIndex, "FolioNumber".ToUpper()), String)
                        Dim RFCEmisor = CType(FacturasGridView.GetRowCellValue(rowIndex, "RFCEmisor".ToUpper()), String)
                        If EstatusCancelacion = 6 Then
                            Dim UUID As String = FacturasGridView.GetRowCellValue(rowIndex, "UUID".ToUpper()).ToString
                            If NewPendientesDictionary.ContainsKey(RFCEmisor) Then
                                NewPendientesDictionary(RFCEmisor).Add(UUID)
                            Else
                                NewPendientesDictionary.Add(RFCEmisor, New List(Of String) From {UUID})
                            End If

                        Else
                            MessageBox.Show($"El comprobante [Serie: {Serie}] [Folio: {Folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            ' Exit Sub inside Try still runs Finally, which restores the cursor
                            ' and events and processes any queued downloads.
                            Exit Sub
                        End If
                    Next
                End If

                ' The warning that folios may be consumed requires an explicit Yes. Any other
                ' answer leaves through Finally without querying.
                If MessageBox.Show($"¿Consultar las cancelaciones pendientes en el SAT?{vbNewLine}Advertencia!, este proceso puede consumir Folios.", "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If

                splash.ShowWaitForm()
                splash.SetWaitFormCaption("Espere un momento...")
                splash.SetWaitFormDescription("Consultando en el SAT.")
                Me.SetProgramMessage("Consultando...")

                Dim NewUUIDs As New List(Of String)
                ' Connection and business objects are rebuilt per project because the connection
                ' switch changes global CONFIG, which later BAL instances read.
                For Each item In CancelacionConfigInfo.ProjectsConfig

                    CambiarConexionProyecto(item.ProjectId)
                    Project = item.ProjectId
                    Dim CancelacionBAL As New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionBAL)

                    Select Case TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes
                            ' Only projects whose company RFC appears among the selected emitter
                            ' RFCs are queried, so selections from one company never reach another
                            ' company's connection.
                            If NewPendientesDictionary.ContainsKey(item.RFC) Then
                                CancelacionBAL.ConsultarRespuestasPendientesDeClientes(0, NewUUIDs, NewPendientesDictionary(item.RFC), True, Nothing)
                            End If
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderProveedores
                            ' In supplier mode every pending request of the project is queried,
                            ' then auto-completion runs again so answers that arrived for unknown
                            ' invoices can be filled in.
                            CancelacionBAL.ConsultarRespuestasPendientesAProveedores(NewUUIDs, True)
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                CancelacionBAL.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If
                    End Select

                    ' UUIDs returned by the SAT query are merged into the loaded set under the
                    ' project's company RFC without duplicates. The next LoadPendientes then shows
                    ' the rows already loaded plus the new ones.
                    If CancelacionBAL.LastConsultedUUIDs IsNot Nothing Then
                        For Each NewUUID In CancelacionBAL.LastConsultedUUIDs
                            If LoadedUUIDsDictionary.ContainsKey(item.RFC) Then
                                If Not LoadedUUIDsDictionary(item.RFC).Contains(NewUUID) Then
                                    LoadedUUIDsDictionary(item.RFC).Add(NewUUID)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(item.RFC, New List(Of String) From {NewUUID})
                            End If
                        Next
                    End If
                Next


                ' LoadedUUIDsDictionary normally has entries here, so LoadPendientes fetches by
                ' UUID and the in-process flag only matters when the dictionary is empty.
                FacturasGridControl.DataSource = LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderProveedores)
                FacturasGridView.BestFitColumns()
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                ' Runs after success, error or the user's No: if auto-completion queued unresolved
                ' UUIDs, they are sent for download when the data source is set to that tool, then
                ' the queue is cleared, ContAuto is set to 1 and the grid is rebuilt.
                If ProjectandUUIDs.Count > 0 Then
                    If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                        For Each ProjectandUUID In ProjectandUUIDs
                            EnviarUUIDAuditaNEt(ProjectandUUID.Key, ProjectandUUID.Value)
                        Next
                    End If
                    ProjectandUUIDs.Clear()
                    ContAuto = 1
                    ActualizarTabla()
                End If

                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If

                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the printable format of exactly one selected invoice. Zero or several non-group rows
    ''' show a message and stop.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                Me.SetProgramMessage("Intentando visualizar la factura...")
                Dim RowsIndexList = New List(Of Integer)
                Dim rowsHandles As Integer() = FacturasGridView.GetSelectedRows()
                For Each rowHandle In rowsHandles
                    If Not FacturasGridView.IsGroupRow(rowHandle) Then
                        RowsIndexList.Add(rowHandle)
                    End If
                Next
                If RowsIndexList.Count <= 0 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf RowsIndexList.Count > 1 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                splash.ShowWaitForm()
                splash.SetWaitFormCaption("Espere un momento...")
                splash.SetWaitFormDescription("Cargando Formato...")

                Dim rowIndex As Integer = RowsIndexList(0)

                Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(rowIndex, "UUID".ToUpper()))

                ' The book id is read as text and converted with CInt when the format is
                ' requested.
                Dim BookId As String = CStr(FacturasGridView.GetRowCellValue(rowIndex, "COMPROBANTEBOOKID"))
                Dim RfcProveedor As String = CType(FacturasGridView.GetRowCellValue(rowIndex, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())), String)
                ' The connection is switched to the project that owns the counterpart RFC before
                ' the general configuration is read, so IdGuardataProject comes from that project.
                ' An RFC missing from the configuration throws and is shown by the Catch.
                ChangeConfig99ConnectionByRFC(RfcProveedor)

                Dim GeneralConfigBAL = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim GeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion()

                Dim ProjectsConfig As New Dictionary(Of eCFDModules, Integer)
                ProjectsConfig.Add(eCFDModules.Guardata, GeneralConfig.IdGuardataProject)

                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If

                ' The module depends on the mode: CancelaNET for requests awaiting clients,
                ' eFacturas otherwise. The wait form is closed first so it does not cover the
                ' viewer.
                MOD_Funciones.VerFormato(ProjectsConfig, UUID, CInt(BookId), If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, eCFDModules.CancelaNET, eCFDModules.eFacturas), True)

            Catch ex As Exception
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show($"VerPDFBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Shows the invoice XML of one selected row in a modal viewer. The wait form is shown before
    ''' validation and is closed on every early exit.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                splash.ShowWaitForm()
                splash.SetWaitFormCaption("Espere un momento...")
                splash.SetWaitFormDescription("Cargando Xml del comprobante...")
                Me.SetProgramMessage("Cargando Xml...")
                Dim RowsIndexList = New List(Of Integer)
                Dim rowsHandles As Integer() = FacturasGridView.GetSelectedRows()
                For Each rowHandle In rowsHandles
                    If Not FacturasGridView.IsGroupRow(rowHandle) Then
                        RowsIndexList.Add(rowHandle)
                    End If
                Next
                If RowsIndexList.Count <= 0 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf RowsIndexList.Count > 1 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim rowIndex As Integer = RowsIndexList(0)
                Dim RfcProveedor As String = CType(FacturasGridView.GetRowCellValue(rowIndex, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())), String)
                Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(rowIndex, "UUID".ToUpper()))
                Dim BookId As Integer = CType(FacturasGridView.GetRowCellValue(rowIndex, "COMPROBANTEBOOKID"), Integer)
                ChangeConfig99ConnectionByRFC(RfcProveedor)
                Dim GeneralConfigBAL = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim GeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion()
                Dim ProjectsConfig As New Dictionary(Of eCFDModules, Integer)
                ProjectsConfig.Add(eCFDModules.Guardata, GeneralConfig.IdGuardataProject)

                ' The XML is fetched through the same project map, UUID, book id and mode-based
                ' module as the PDF viewer uses.
                Dim Xml = MOD_Funciones.GetXml(ProjectsConfig, UUID, BookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, eCFDModules.CancelaNET, eCFDModules.eFacturas), True)

                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If

                ' The viewer receives a comprobante object carrying only the XML text.
                Dim VisorFrm As New CfdXmlViewForm(New CLS_ComprobanteInfo With {.CFDXML = Xml})
                VisorFrm.StartPosition = FormStartPosition.CenterParent
                VisorFrm.ShowDialog()

            Catch ex As Exception
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show($"VerXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the cancellation acknowledgment XML for one selected row. The button is hidden in
    ''' supplier mode, so this path is used for requests awaiting clients.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                splash.ShowWaitForm()
                splash.SetWaitFormCaption("Espere un momento...")
                splash.SetWaitFormDescription("Cargando Acuse Xml...")
                Me.SetProgramMessage("Cargando Acuse Xml")
                Dim RowsIndexList = New List(Of Integer)
                Dim rowsHandles As Integer() = FacturasGridView.GetSelectedRows()
                For Each rowHandle In rowsHandles
                    If Not FacturasGridView.IsGroupRow(rowHandle) Then
                        RowsIndexList.Add(rowHandle)
                    End If
                Next
                If RowsIndexList.Count <= 0 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf RowsIndexList.Count > 1 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim rowIndex As Integer = RowsIndexList(0)
                Dim RfcProveedor As String = CType(FacturasGridView.GetRowCellValue(rowIndex, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())), String)
                Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(rowIndex, "UUID".ToUpper()))
                Dim BookId As Integer = CType(FacturasGridView.GetRowCellValue(rowIndex, "COMPROBANTEBOOKID"), Integer)
                ChangeConfig99ConnectionByRFC(RfcProveedor)
                Dim GeneralConfigBAL = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim GeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion()
                Dim ProjectsConfig As New Dictionary(Of eCFDModules, Integer)
                ProjectsConfig.Add(eCFDModules.Guardata, GeneralConfig.IdGuardataProject)

                ' Same lookup as the XML viewer, but it asks for the cancellation acknowledgment
                ' document instead of the invoice.
                Dim Xml = MOD_Funciones.GetAcuseCancelado(ProjectsConfig, UUID, BookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, eCFDModules.CancelaNET, eCFDModules.eFacturas), True)
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If

                Dim VisorFrm As New CfdXmlViewForm(New CLS_ComprobanteInfo With {.CFDXML = Xml})
                VisorFrm.StartPosition = FormStartPosition.CenterParent
                VisorFrm.ShowDialog()

            Catch ex As Exception
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show($"VerAcuseXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Accepts the cancellation of one selected request, then emails the supplier. The request is
    ''' re-read from the database and must still be in process and linked to a known emitter before
    ''' the confirmation dialog appears.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                Me.SetProgramMessage("Aceptación cancelación")
                Dim RowsIndexList = New List(Of Integer)
                Dim rowsHandles As Integer() = FacturasGridView.GetSelectedRows()
                For Each rowHandle In rowsHandles
                    If Not FacturasGridView.IsGroupRow(rowHandle) Then
                        RowsIndexList.Add(rowHandle)
                    End If
                Next
                If RowsIndexList.Count <= 0 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf RowsIndexList.Count > 1 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If


                Dim rowIndex As Integer = RowsIndexList(0)
                Dim RFCProveedor As String = CType(FacturasGridView.GetRowCellValue(rowIndex, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())), String)
                ' Switches to the row's project first, so the cancellation BAL and the SAT call
                ' below use that company's connection.
                ChangeConfig99ConnectionByRFC(RFCProveedor)
                Dim GeneralConfigBAL = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim GeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion()

                Dim ComprobanteBAL = New CLS_ComprobanteBAL
                Dim FacturaCancelacionBAL = New CLS_FacturasCancelacion_BAL
                Dim CancelacionInfo As New CLS_FacturasCancelacion_Info

                ' The current state is read from the database by UUID instead of trusting the
                ' grid, so a request answered elsewhere since the last refresh is caught by the
                ' checks below.
                CancelacionInfo = FacturaCancelacionBAL.GetCancelacionInfo(FacturasGridView.GetRowCellValue(RowsIndexList(0), "UUID".ToUpper).ToString)

                If CancelacionInfo Is Nothing Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf CancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProcesoCancelacion Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show($"El comprobante [Serie: {CancelacionInfo.FolioSerie}] [Folio: {CancelacionInfo.FolioNumber}] [Proveedor: {CancelacionInfo.RFCEmisor}] ya ha sido respondido o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf String.IsNullOrWhiteSpace(CancelacionInfo.RFCEmisor) Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show($"El comprobante [UUID: {CancelacionInfo.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' The wait form is closed before the modal confirmation dialog so it does not hide
                ' it.
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If

                ' The email shown in the grid is preferred; if it is blank, the supplier catalog
                ' of the current project is searched by emitter RFC, which yields an empty string
                ' when nothing is found.
                Dim Email = FacturasGridView.GetRowCellValue(rowIndex, "EmailEmisor".ToUpper()).ToString
                If String.IsNullOrWhiteSpace(Email) Then
                    Email = LoadSupplierEmail(CancelacionInfo.RFCEmisor)
                End If

                Dim Question = $"¿ACEPTAR la cancelación del comprobante [Serie: {CancelacionInfo.FolioSerie}] [Folio: {CancelacionInfo.FolioNumber}] [Proveedor: {CancelacionInfo.RFCEmisor}]?"
                ' The dialog is given the address and the question. Its Yes result, its possibly
                ' edited Email and its Comments are read back below.
                Dim frm As New xCNC120010() With {
                    .Email = Email,
                    .QuestionMssg = Question
                }

                If frm.ShowDialog() = Windows.Forms.DialogResult.Yes Then

                    splash.ShowWaitForm()
                    splash.SetWaitFormCaption("Espere un momento...")
                    splash.SetWaitFormDescription("Enviando respuesta...")

                    CancelacionInfo.MotivoCancelacion = frm.Comments.ToString.Trim

                    Dim CancelacionCFDIBAL = New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionCFDIBAL)
                    ' The SAT answer sits outside the inner Try. If it fails, the outer Catch
                    ' shows the error, no notification is sent and the grid is not reloaded.
                    CancelacionCFDIBAL.AceptarCancelacion(CancelacionInfo.UUID, CancelacionInfo.MotivoCancelacion)

                    Dim ErrorsList As String = Nothing

                    ' Notification errors are collected rather than thrown, because the answer has
                    ' already been sent. The user sees a warning that includes them, and the grid
                    ' is still refreshed.
                    Try
                        CancelacionInfo.EmailEmisor = frm.Email

                        If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            ' The admin address is appended after a semicolon, so one notification
                            ' reaches both: a supplier address followed by ";" and then the admin
                            ' address.
                            CancelacionInfo.EmailEmisor += ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                        End If

                        ' The second argument is False for acceptance; the rejection handler
                        ' passes True, matching Not AceptarCancelacion in RespuestaMultiple.
                        CancelacionCFDIBAL.NotificarRespuestaAProveedor(CancelacionInfo, False, frm.Comments)
                    Catch ex As Exception
                        ErrorsList += ex.Message
                    End Try

                    ' Reloads with the default flag; because LoadedUUIDsDictionary is filled, the
                    ' same UUIDs are fetched again and the answered row shows its new status.
                    FacturasGridControl.DataSource = LoadPendientes()
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    If String.IsNullOrWhiteSpace(ErrorsList) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {ErrorsList}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If


            Catch ex As Exception
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the accept handler: the same single-row checks and re-read, the same email
    ''' resolution and dialog, but it sends a rejection and tells the notification it is one.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                Me.SetProgramMessage("Rechazo cancelación")
                Dim RowsIndexList = New List(Of Integer)
                Dim rowsHandles As Integer() = FacturasGridView.GetSelectedRows()
                For Each rowHandle In rowsHandles
                    If Not FacturasGridView.IsGroupRow(rowHandle) Then
                        RowsIndexList.Add(rowHandle)
                    End If
                Next
                If RowsIndexList.Count <= 0 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf RowsIndexList.Count > 1 Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim rowIndex As Integer = RowsIndexList(0)
                Dim RFCProveedor As String = CType(FacturasGridView.GetRowCellValue(rowIndex, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())), String)
                ChangeConfig99ConnectionByRFC(RFCProveedor)
                Dim GeneralConfigBAL = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim GeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion()


                Dim ComprobanteBAL = New CLS_ComprobanteBAL
                Dim FacturaCancelacionBAL = New CLS_FacturasCancelacion_BAL
                Dim CancelacionInfo As New CLS_FacturasCancelacion_Info

                ' Re-reads the request by UUID so a status changed since the last refresh stops
                ' the rejection before the dialog.
                CancelacionInfo = FacturaCancelacionBAL.GetCancelacionInfo(FacturasGridView.GetRowCellValue(RowsIndexList(0), "UUID".ToUpper).ToString)

                If CancelacionInfo Is Nothing Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf CancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProcesoCancelacion Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show($"El comprobante [Serie: {CancelacionInfo.FolioSerie}] [Folio: {CancelacionInfo.FolioNumber}] [Proveedor: {CancelacionInfo.RFCEmisor}] ya ha sido respondido o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                ElseIf String.IsNullOrWhiteSpace(CancelacionInfo.RFCEmisor) Then
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    MessageBox.Show($"El comprobante [UUID: {CancelacionInfo.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim Email = FacturasGridView.GetRowCellValue(rowIndex, "EmailEmisor".ToUpper()).ToString
                If String.IsNullOrWhiteSpace(Email) Then
                    Email = LoadSupplierEmail(CancelacionInfo.RFCEmisor)
                End If

                Dim Question = $"¿RECHAZAR la cancelación del comprobante [Serie: {CancelacionInfo.FolioSerie}] [Folio: {CancelacionInfo.FolioNumber}] [Proveedor: {CancelacionInfo.RFCEmisor}]?"
                Dim frm As New xCNC120010() With {
                    .Email = Email,
                    .QuestionMssg = Question
                }

                If frm.ShowDialog() = Windows.Forms.DialogResult.Yes Then

                    splash.ShowWaitForm()
                    splash.SetWaitFormCaption("Espere un momento...")
                    splash.SetWaitFormDescription("Enviando respuesta...")

                    CancelacionInfo.MotivoCancelacion = frm.Comments.ToString.Trim

                    Dim CancelacionCFDIBAL = New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionCFDIBAL)
                    ' The rejection reason typed in the dialog is sent as the motive. A failure
                    ' here skips notification and reload and goes to the outer Catch.
                    CancelacionCFDIBAL.RechazarCancelacion(CancelacionInfo.UUID, CancelacionInfo.MotivoCancelacion)

                    Dim ErrorsList As String = Nothing
                    Try
                        CancelacionInfo.EmailEmisor = frm.Email

                        If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            CancelacionInfo.EmailEmisor += ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                        End If

                        ' True marks the notification as a rejection; the dialog comments are
                        ' passed as the message text.
                        CancelacionCFDIBAL.NotificarRespuestaAProveedor(CancelacionInfo, True, frm.Comments)
                    Catch ex As Exception
                        ErrorsList += ex.Message
                    End Try

                    FacturasGridControl.DataSource = LoadPendientes()
                    If splash.IsSplashFormVisible Then
                        splash.CloseWaitForm()
                    End If
                    If String.IsNullOrWhiteSpace(ErrorsList) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {ErrorsList}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If


            Catch ex As Exception
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If splash.IsSplashFormVisible Then
                    splash.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Colours rows while they are painted. Rows without an emitter RFC are salmon. Status-6 rows
    ''' whose request is 24 hours or older turn yellow, which overrides salmon because it is
    ''' assigned later. Any read error, such as on a group row, is ignored.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try
            If String.IsNullOrWhiteSpace(FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper()).ToString()) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If
            Dim EstatusCancelacion = CType(FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper()), Integer)
            If EstatusCancelacion = 6 Then
                Dim FechaSolicitud As Date = CType(FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitud".ToUpper()), Date)
                ' Age of the request is measured against local time. For example, a request made
                ' 25 hours ago gives a TimeSpan of 25:00, at least 24:00, so the row turns yellow.
                Dim TiempoTotal As TimeSpan = Now.Subtract(FechaSolicitud)
                If TiempoTotal >= New TimeSpan(24, 0, 0) Then
                    e.Appearance.BackColor = Color.Yellow
                    e.Appearance.BackColor2 = Color.LightYellow
                    ' The warning text is written only into an empty MENSAJE cell, so it never
                    ' replaces a message set by LoadPendientes or by the batch callback.
                    If String.IsNullOrWhiteSpace(FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString()) Then
                        FacturasGridView.SetRowCellValue(e.RowHandle, "MENSAJE", "Ya pasaron más de 24 horas sin responder.")
                    End If
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the grid's find panel on each click.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If FacturasGridView.IsFindPanelVisible Then
            FacturasGridView.HideFindPanel()
        Else
            FacturasGridView.ShowFindPanel()
        End If
    End Sub

    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            ' When a row is added to the selection, every other selected row is unselected, which
            ' keeps the selection to the row just added.
            If e.Action = System.ComponentModel.CollectionChangeAction.Add Then

                Dim rowsHandles As Integer() = FacturasGridView.GetSelectedRows()
                For Each rowHandle In rowsHandles
                    If rowHandle <> e.ControllerRow Then
                        FacturasGridView.UnselectRow(rowHandle)
                    End If
                Next

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' El BackgroundWorker envía el progreso de la tarea a esta función
    ''' </summary>
    Private Sub callback_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        ' Runs on each step RespuestaMultiple reports. SHOWLOADING disables events until
        ' HIDELOADING, PROGRESS updates the splash text and percentage, SETROWMESSAGE and
        ' UPDATEROW write back into the grid's DataRow, and ERROR, CANCEL and FINISHED show
        ' messages.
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
                    ' Rows travel as the DataRow itself, so the grid bound to the same table shows
                    ' the new message without a reload.
                    Dim dr As DataRow = TryCast(e.Response.Obj, DataRow)
                    If dr IsNot Nothing Then
                        dr("MENSAJE") = e.Response.StrValue
                    End If
                Case "UPDATEROW"
                    Dim dr As DataRow = TryCast(e.Response.Obj, DataRow)
                    If dr IsNot Nothing Then
                        ' Status code, message and status text are updated together so the ESTATUS
                        ' text always matches the numeric column.
                        dr("EstatusCancelacion".ToUpper()) = e.Response.IntValue
                        dr("MENSAJE") = e.Response.StrValue
                        dr("ESTATUS") = CLS_CancelacionCFDI.GetEstatusCancelacion(CType(e.Response.IntValue, CLS_ComprobanteInfo.eEstatusCancelacion))
                    End If
                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Exports the grid as bound, including grouping, and opens the file; nothing happens while no
    ''' data source is set.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                If FacturasGridControl IsNot Nothing AndAlso FacturasGridControl.DataSource IsNot Nothing Then
                    CLS_Excel.ExportAndOpenExcelFile(FacturasGridControl)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("ExportarExcelBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves the grid layout under the form name and TipoPendiente, so each mode restores its own
    ''' layout; save errors are ignored so closing is never blocked.
    ''' </summary>
    Private Sub xCNP110011_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        'Guarda el Layout de los Grid
        Try
            Dim GridControl As New CLS_xtraGridControl
            GridControl.SaveDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs once the form is visible. The auto-completion done during Load may have queued
    ''' unresolved UUIDs, which are downloaded here before the grid is rebuilt with ContAuto set to
    ''' 1.
    ''' </summary>
    Private Sub xCNP110011_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If ProjectandUUIDs.Count > 0 Then
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                For Each ProjectandUUID In ProjectandUUIDs
                    EnviarUUIDAuditaNEt(ProjectandUUID.Key, ProjectandUUID.Value)
                Next
            End If
            ProjectandUUIDs.Clear()
            ContAuto = 1
            ActualizarTabla()
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid's header table from every configured project. With no loaded UUIDs it
    ''' fetches all pending requests of the mode; otherwise only each project's listed UUIDs, and
    ''' projects without an entry add nothing. Detail rows are attached through a relation, and
    ''' unknown columns are added to the grid hidden.
    ''' </summary>
    Public Function LoadPendientes(Optional OnlyInProcess As Boolean = False) As DataTable

        Try

            Dim DataSet = New DataSet
            Dim HeaderDataTable As New DataTable, DetailDataTable As New DataTable


            For Each item In CancelacionConfigInfo.ProjectsConfig

                ' Each BAL created after the switch reads the global connection, so the switch
                ' must come before BAL creation in every iteration.
                CambiarConexionProyecto(item.ProjectId)

                Dim BAL = New CLS_FacturasCancelacion_BAL

                Dim NewDataTable As DataTable = Nothing
                If LoadedUUIDsDictionary Is Nothing OrElse LoadedUUIDsDictionary.Count <= 0 Then
                    NewDataTable = BAL.GetCancelacionesPendientes(TipoPendiente, OnlyInProcess)
                Else
                    If LoadedUUIDsDictionary.ContainsKey(item.RFC) AndAlso LoadedUUIDsDictionary(item.RFC) IsNot Nothing AndAlso LoadedUUIDsDictionary(item.RFC).Count > 0 Then
                        NewDataTable = BAL.GetCancelaciones(LoadedUUIDsDictionary(item.RFC))
                    End If
                End If

                If NewDataTable IsNot Nothing Then
                    ' Display columns are added only if the query did not return them, so the
                    ' later merges across projects keep one schema.
                    If Not NewDataTable.Columns.Contains("ESTATUS") Then NewDataTable.Columns.Add("ESTATUS", GetType(String))
                    If Not NewDataTable.Columns.Contains("MENSAJE") Then NewDataTable.Columns.Add("MENSAJE", GetType(String))
                    If Not NewDataTable.Columns.Contains("CFDIENPRODUCCION") Then NewDataTable.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))

                    Dim DocNumberList As New List(Of Integer)
                    Dim DocNumberIndex = NewDataTable.Columns("UUID").Ordinal
                    Dim strProbe2 = DocNumberIndex.ToString


                    Dim GeneralConfigBal As New CLS_GeneralConfigBAL
                    Dim GeneralConfig = GeneralConfigBal.LoadGeneralConfiguracion()
                    ' If any project is not in production, the production column is shown and used
                    ' for grouping; nothing here hides it again for later projects.
                    If Not GeneralConfig.CFDIEnProduccion Then
                        EnProduccionGridColumn.Visible = True
                        EnProduccionGridColumn.Group()
                        EnProduccionGridColumn.GroupIndex = 0
                    End If

                    For Each dr As DataRow In NewDataTable.Rows
                        ' Collects distinct document numbers for the detail query; NUM_DOC values
                        ' 5, 5 and 7 give [5, 7]. Null values are skipped.
                        If Not IsDBNull(dr("NUM_DOC".ToUpper())) AndAlso Not DocNumberList.Contains(CInt(dr("NUM_DOC".ToUpper()))) Then
                            DocNumberList.Add(CInt(dr("NUM_DOC".ToUpper())))
                        End If
                        ' Turns the numeric status into its display text through the business
                        ' layer's mapping.
                        Dim EstatusCancelacion As String = CLS_CancelacionCFDI.GetEstatusCancelacion(CType(CInt(dr("EstatusCancelacion".ToUpper())), CLS_ComprobanteInfo.eEstatusCancelacion))
                        dr("ESTATUS") = EstatusCancelacion
                        ' A blank emitter RFC marks an invoice not found locally; the
                        ' caret-prefixed note is the message RowStyle keeps when it adds its own
                        ' warning.
                        If String.IsNullOrWhiteSpace(dr("RFCEmisor".ToUpper()).ToString()) Then
                            dr("MENSAJE") = "^ El comprobante no se encuentra en el sistema."
                        End If

                        dr("CFDIENPRODUCCION") = GeneralConfig.CFDIEnProduccion

                    Next

                    ' Merging appends each project's rows; the first merge gives the empty header
                    ' table its schema, so all projects must return compatible columns.
                    HeaderDataTable.Merge(NewDataTable)
                    Dim NewHeaderDetails = BAL.GetCancelacionesDetails(DocNumberList)
                    If NewHeaderDetails IsNot Nothing Then DetailDataTable.Merge(NewHeaderDetails)
                End If

            Next

            HeaderDataTable.TableName = "Header"
            DetailDataTable.TableName = "Details"

            DataSet.Tables.Add(HeaderDataTable)
            DataSet.Tables.Add(DetailDataTable)

            ' The relation is added only when both keys exist. With createConstraints False,
            ' detail rows without a matching header and repeated UUIDs do not raise errors.
            If HeaderDataTable.Columns.Contains("UUID") AndAlso DetailDataTable.Columns.Contains("UUID_") Then
                Dim Relation As DataRelation = New DataRelation("FoliosConsumidos",
                                                           HeaderDataTable.Columns("UUID"),
                                                           DetailDataTable.Columns("UUID_"),
                                                           False)
                DataSet.Relations.Add(Relation)
            End If

            ' Data columns the designer does not know become hidden grid columns, so they exist
            ' for the column chooser and for restored layouts.
            For Each ColumnItem As DataColumn In DataSet.Tables("Header").Columns
                If FacturasGridView.Columns.ColumnByFieldName(ColumnItem.ColumnName) Is Nothing Then
                    Dim NewGridColumnItem As New GridColumn
                    NewGridColumnItem.FieldName = ColumnItem.ColumnName
                    NewGridColumnItem.Caption = ColumnItem.Caption
                    NewGridColumnItem.Visible = False
                    FacturasGridView.Columns.Add(NewGridColumnItem)
                End If
            Next

            Return DataSet.Tables("Header")

        Catch ex As Exception
            ' Callers receive the message prefixed with the method name; the original exception is
            ' not attached.
            Throw New Exception(String.Format("LoadPendientes: {0}", ex.Message))
        End Try

    End Function

    Public Sub LoadXMLConfig()
        ' A default configuration with the company's RFC and the starting project is built first,
        ' so LoadOrSaveFromFile has something to save when no file exists yet.
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info
        Dim CompaniaInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL().GetCompaniaInfo()
        If CompaniaInfo Is Nothing Then
            Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        End If

        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        ' CONFIG.ProjectCode is text and is converted with CInt; the company RFC comes from the
        ' current connection.
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = CompaniaInfo.Rfc, .ProjectId = CInt(CONFIG.ProjectCode)})
        ' Tratar cargar o guardar el archivo de configuración
        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile($"CancelacionConfig_{ProjectId}.xml")

        ' A file with zero or one project is replaced by the default entry, so in single-company
        ' mode the RFC and project always come from the company record, not from the file.
        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = CompaniaInfo.Rfc, .ProjectId = CInt(CONFIG.ProjectCode)})
        End If

        ' With several projects, the attempts setting is forced to 0 whatever the file says.
        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If

    End Sub

    ''' <summary>
    ''' Permite cambiar la cadena de conexión del registro de configuración.
    ''' </summary>
    ''' <param name="ProjectId">Identificador del proyecto en el panel de control</param>
    ''' <returns>False: Si no fue posible cambiar la configuración.
    ''' True: Si la cadena de conexión fue cambiada exitosamente.</returns>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        ' Rewrites global CONFIG so every BAL created afterwards talks to the given project. The
        ' project is looked up in the system database first and then through the license service.
        ' It returns False for ids of 0 or less, for a project that is not found, and for any
        ' exception.
        Try

            If ProjectId > 0 Then
                Dim LicenseProxy = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
                ' The license service is pinged before the lookups; if this call throws, the Catch
                ' returns False.
                LicenseProxy.LicenseServiceActive()    'Hace Ping al servicio.

                Dim ProjectBAL = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project
                Dim ProjectInfo = ProjectBAL.GetProjectFromSys(ProjectId)   'Busca el proyecto en el EbookSystem

                If ProjectInfo Is Nothing Then
                    ProjectInfo = LicenseProxy.GetProject(ProjectId)    'Busca el proyecto en el registro
                End If

                Dim ErrorsList As String = String.Empty

                If ProjectInfo IsNot Nothing AndAlso ProjectInfo.Id > 0 Then
                    With CONFIG
                        .DbSystem = ProjectInfo.EbookDatabase
                        .DbEstuder = ProjectInfo.EstuderDatabase
                        .DbPass = ProjectInfo.PasswordDatabase
                        .ProjectName = ProjectInfo.ConfigurationName

                        .LicenseSerial = ProjectInfo.LicenseSerial
                        .LicenseObjectId = ProjectInfo.LicenseObjectId
                        .ProjectCode = CStr(ProjectInfo.Id)

                        .SystemConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)
                        .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.EstuderServer, ProjectInfo.EstuderUser, ProjectInfo.EstuderPassword, ProjectInfo.EstuderDatabase)
                        .PassConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.PasswordServer, ProjectInfo.PasswordUser, ProjectInfo.PasswordPassword, ProjectInfo.PasswordDatabase)

                        ' The legacy connection keys are set from the strings just built, so code
                        ' reading either set of names sees the same project.
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString
                    End With

                    Return True
                End If
            End If

            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Finds the project whose RFC equals the given one using exact string comparison and switches
    ''' to it. With no match it throws, with a message for the multi-company or the single-company
    ''' case.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim CancelacionConfigFind = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        If CancelacionConfigFind IsNot Nothing Then
            CambiarConexionProyecto(CancelacionConfigFind.ProjectId)
        Else
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception($"No se encuentra el proyecto configurado con el RFC: {RFC}, revisar el XML de configuración del monitor.")
            Else
                Throw New Exception($"El comprobante con el RFCReceptor: {RFC} no corresponde a la compañia configurada.")
            End If
        End If

    End Sub

    Private Sub CambiarConexionProyecto(ProjectId As Integer)
        ' A failed switch is tolerated when the requested project is already current. With
        ' ProjectCode "12", a failed switch to 12 passes, while a failed switch to 15 throws.
        If Not ChangeConfig99Connection(ProjectId) AndAlso CStr(ProjectId) <> CONFIG.ProjectCode Then
            Throw New Exception($"No fue posible cambiar la conexión al proyecto {ProjectId}.")
        End If
    End Sub

    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)

        ' The cancellation BAL needs these invoice and storage helpers before any of its SAT or
        ' notification calls, so every instance goes through here right after creation.
        Dim Invoices As New eFacturasWinForms.CLS_Invoices
        Dim Interface2Guardata As New eFacturasWinForms.CLS_Interface2Guardata

        CancelacionBAL.InvoiceFunctions = Invoices
        CancelacionBAL.Interface2Guardata = Interface2Guardata

    End Sub

    Private Function GetProjectId(RFC As String) As Integer
        ' Returns the project of the first entry with this RFC; callers must pass an RFC that
        ' exists in the configuration.
        Dim CancelacionConfigFind = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        Return CancelacionConfigFind.ProjectId
    End Function

    Public Sub AutoCompletarInformacionComprobantes(DataSource As String)
        ' Fills in requests that lack an emitter RFC by looking their UUID up in the selected data
        ' source and saving the result. Misses are collected in EnviarUUID and, on the first pass,
        ' queued under Project for download. An unrecognised DataSource value changes nothing.
        Try
            Dim CancelacionFacturasBAL = New CLS_FacturasCancelacion_BAL

            ' 1.- Consultar los comprobantes por responder a proveedores, que no tengan RFC Emisor.
            Dim CancelacionesPendientes As DataTable = Nothing

            ' The in-process pending list is read only to check, at the end, that there are
            ' pending rows before anything is queued.
            CancelacionesPendientes = CancelacionFacturasBAL.GetCancelacionesPendientes(TipoPendiente, True)

            Dim CancelacionesPorResponderSinRFCEmisor As List(Of CLS_FacturasCancelacion_Info) = CancelacionFacturasBAL.GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso()
            If CancelacionesPorResponderSinRFCEmisor IsNot Nothing AndAlso CancelacionesPorResponderSinRFCEmisor.Count > 0 Then
                ' 2.- Consultar en Guardata, AuditaNET y ValidaNet la información del comprobante.
                Dim ReceivedCFDIBAL = New CLS_ReceivedComprobanteBAL
                ' The storage project's connection string comes from the global general
                ' configuration and is used by both the gMaestra lookup and the book checks.
                Dim guardataConnStr = MOD_Funciones.GetProjectConnectionString(gGeneralConfig.IdGuardataProject)
                Dim gMaestraBAL = New Business.CLS_gMaestraBAL With {.ConnectionString = guardataConnStr}

                Dim BookSys = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                ' The first check runs before ConnectionString is assigned, so it uses BookSys's
                ' initial connection. The next two run against the storage connection and look up
                ' the same book name, so their flags always have the same value.
                Dim ExistsReceivedCFD = BookSys.ChkifBookExists("eFact_ReceivedCFD")
                BookSys.ConnectionString = guardataConnStr
                Dim existsGmaestra = BookSys.ChkifBookExists("gMaestra")
                Dim ExistsAuditaNetBook = BookSys.ChkifBookExists("gMaestra")

                ' 3.- Actualizar el comprobante en la tabla "FacturasACancelarHeader" con la información obtenida.
                For Each item In CancelacionesPorResponderSinRFCEmisor
                    'En caso de que no se encuentre el comprobante en el sitema y no sea posible auto completar la información, se le notificará al usuario.

                    Select Case DataSource.ToUpper

                        ' Each branch runs only when its book exists. A missing book skips the
                        ' item entirely, so it is neither saved nor queued for download.
                        Case "AUDITANET"

                            If ExistsAuditaNetBook Then
                                Dim AuditaNetGMaestraBal = New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL
                                Dim AuditaNetGMaestraDefaultFields = New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.CLS_gMaestraSATFieldNames
                                Dim gMaestraInfoAffected = AuditaNetGMaestraBal.GetEntityObjectsByUUID(item.UUID, AuditaNetGMaestraDefaultFields)
                                If gMaestraInfoAffected IsNot Nothing Then
                                    ' The type is reduced to its first letter in upper case; a
                                    ' type whose text starts with "Ingreso" is stored as "I".
                                    item.TipoComprobante = gMaestraInfoAffected.TipoComprobante.ToString.Substring(0, 1).ToUpper()
                                    item.FechaEmision = gMaestraInfoAffected.FechaFacturacion
                                    item.RFCEmisor = gMaestraInfoAffected.RFCEmisor
                                    item.RFCReceptor = gMaestraInfoAffected.RFCReceptor
                                    item.FolioNumber = gMaestraInfoAffected.Folio
                                    item.FolioSerie = gMaestraInfoAffected.Serie
                                    item.Total = gMaestraInfoAffected.Total
                                    ' This branch has no invoice or operation ids to link, so they
                                    ' are stored as 0; only the received-invoice branch fills
                                    ' them.
                                    item.ComprobanteId = 0
                                    item.ComprobanteBookId = 0
                                    item.OperacionId = 0
                                    item.OperacionBookId = 0
                                    item.EmisorRazonSocial = gMaestraInfoAffected.RazonSocialEmisor
                                    item.ReceptorRazonSocial = gMaestraInfoAffected.RazonSocialReceptor

                                    ' Saving the found emitter RFC means LoadPendientes no longer
                                    ' marks the row as missing.
                                    CancelacionFacturasBAL.Save(item)
                                Else
                                    ' Unresolved UUIDs are appended with commas: a first miss
                                    ' gives "u1" and a second gives "u1,u2".
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = item.UUID.ToString
                                    Else
                                        EnviarUUID += ("," & item.UUID.ToString)
                                    End If
                                End If
                            End If

                        Case "GUARDATA"

                            If existsGmaestra Then
                                Dim gMaestraInfoAffected = gMaestraBAL.GetEntityObjectsByUUID(item.UUID, guardataConnStr)
                                If gMaestraInfoAffected IsNot Nothing Then
                                    item.TipoComprobante = gMaestraInfoAffected.TipoComprobante.ToString.Substring(0, 1).ToUpper()
                                    item.FechaEmision = gMaestraInfoAffected.FechaFacturacion
                                    item.RFCEmisor = gMaestraInfoAffected.RFCEmisor
                                    item.RFCReceptor = gMaestraInfoAffected.RFCReceptor
                                    item.FolioNumber = gMaestraInfoAffected.Folio
                                    item.FolioSerie = gMaestraInfoAffected.Serie
                                    item.Total = gMaestraInfoAffected.Total
                                    item.ComprobanteId = 0
                                    item.ComprobanteBookId = 0
                                    item.OperacionId = 0
                                    item.OperacionBookId = 0
                                    item.EmisorRazonSocial = gMaestraInfoAffected.RazonSocialEmisor
                                    item.ReceptorRazonSocial = gMaestraInfoAffected.RazonSocialReceptor

                                    CancelacionFacturasBAL.Save(item)
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = item.UUID.ToString
                                    Else
                                        EnviarUUID += ("," & item.UUID.ToString)
                                    End If
                                End If
                            End If

                        Case "VALIDANET"

                            If ExistsReceivedCFD Then
                                Dim InvoiceInfo = ReceivedCFDIBAL.GetComprobante(item.UUID)
                                If InvoiceInfo IsNot Nothing Then
                                    ' The letter comes from the enum name of the CFD type derived
                                    ' from the operation type; unlike the other branches it is not
                                    ' upper-cased.
                                    item.TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(InvoiceInfo.OperationType), TypeCFD).ToString.Substring(0, 1)
                                    item.FechaEmision = InvoiceInfo.InvoiceDate
                                    item.RFCEmisor = CStr(InvoiceInfo.EmisorRFC)
                                    item.RFCReceptor = InvoiceInfo.ReceptorRfc
                                    item.FolioNumber = InvoiceInfo.FolioNumber
                                    item.FolioSerie = InvoiceInfo.FolioSeries
                                    item.Total = CDbl(InvoiceInfo.Total)
                                    item.ComprobanteId = InvoiceInfo.Id
                                    item.ComprobanteBookId = InvoiceInfo.ComprobanteBookId
                                    item.OperacionId = InvoiceInfo.OperationId
                                    item.OperacionBookId = InvoiceInfo.OperationBookId
                                    item.EmisorRazonSocial = CStr(InvoiceInfo.EmisorName)
                                    item.ReceptorRazonSocial = InvoiceInfo.ReceptorName

                                    CancelacionFacturasBAL.Save(item)
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = item.UUID.ToString
                                    Else
                                        EnviarUUID += ("," & item.UUID.ToString)
                                    End If
                                End If
                            End If

                    End Select


                Next

                ' Queues only when something is missing, ContAuto is still 0 and there are pending
                ' rows. Otherwise EnviarUUID keeps its value for the next call.
                If Not String.IsNullOrEmpty(EnviarUUID) And ContAuto = 0 And CancelacionesPendientes.Rows.Count > 0 Then
                    ' Uses Project, which the caller assigns before this call, as the key, then
                    ' resets the list so the next project starts empty.
                    ProjectandUUIDs.Add(Project, EnviarUUID)
                    EnviarUUID = String.Empty
                End If

            End If

        Catch ex As Exception
            Throw New Exception(String.Format("AutoCompletarInformacionComprobantes: {0}", ex.Message))
        End Try


    End Sub

    Private Function GetLastVerify() As String
        ' Any failure is rethrown with the method name prefixed.
        Try
            Return New CLS_FacturasCancelacion_BAL().GetLastVerify()
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Se pueden utilizar los hilos de esta función para llamar a la función RespuestaAProveedor()
    ''' y controlarlos desde Callback.
    ''' Se pasa la notificación Email como parámero.
    ''' Los Fire events pueden enviarse solo si es un thread
    ''' </summary>
    Private Sub RespuestaMultiple(UUIDList As List(Of String), CancelacionesPendientes As DataTable, AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)
        ' Answers many requests in one pass and reports through Callback instead of touching
        ' controls. Rows are validated one by one; a failing row gets SETROWMESSAGE and the batch
        ' continues. When the configuration is not in production, the SAT call is skipped and a
        ' test note is recorded instead.
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

            Dim strUUIDList As String = String.Empty
            ' Blank UUIDs are dropped and the rest are quoted for a DataTable filter: ["a", "",
            ' "b"] gives "'a','b'".
            For Each UUID In UUIDList
                If Not String.IsNullOrWhiteSpace(UUID) Then
                    If Not String.IsNullOrWhiteSpace(strUUIDList) Then strUUIDList += ","
                    strUUIDList += String.Format("'{0}'", UUID)
                End If
            Next

            ' Sorting by receiver RFC groups rows by project, so the connection and BALs below are
            ' rebuilt once per receiver instead of once per row.
            Dim foundRows As DataRow() = CancelacionesPendientes.Select(String.Format("UUID in ({0})", strUUIDList), "RFCReceptor".ToUpper())
            Dim RFCReceptorAcutal As String = String.Empty
            Dim RFCReceptorAnterior As String = String.Empty

            Dim GeneralConfig As CLS_GeneralConfigInfo = Nothing
            Dim FacturasCancelacionBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim ProveedorBAL As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL = Nothing
            Dim CancelacionCFDI As CLS_CancelacionCFDI = Nothing
            Dim EmailProveedorList As New Dictionary(Of String, String)

            Dim Index As Integer = 0
            For idx As Integer = 0 To foundRows.Length - 1
                Dim dr As DataRow = foundRows(idx)
                Try

                    ' Percentage of rows started: with 3 rows, 100*1/3 rounds to 33, then 67, then
                    ' 100. Math.Max keeps the divisor at least 1.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                                                            .StepCustom = "PROGRESS",
                                                                            .MssgGral = "Espere un momento",
                                                                            .MssgDet = $"Procesando {idx + 1} de {foundRows.Count}",
                                                                            .IntValue = CInt(100 * (idx + 1) / Math.Max(1, foundRows.Length))
                                                                           })


                    RFCReceptorAcutal = dr("RFCReceptor".ToUpper()).ToString
                    ' The connection must change before the BALs are created, because they read
                    ' the global connection; the previous RFC is stored only after a successful
                    ' switch.
                    If RFCReceptorAcutal <> RFCReceptorAnterior Then
                        ChangeConfig99ConnectionByRFC(RFCReceptorAcutal)
                        Dim ComprobanteBAL = New CLS_ComprobanteBAL
                        FacturasCancelacionBAL = New CLS_FacturasCancelacion_BAL
                        ProveedorBAL = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL
                        CancelacionCFDI = New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(CancelacionCFDI)
                        Dim Observaciones = New Business.CLS_gMaestraObservaciones_BAL

                        GeneralConfig = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                        RFCReceptorAnterior = RFCReceptorAcutal
                    End If

                    ' Re-read before answering, so a row already answered or never imported throws
                    ' and is reported on that row only.
                    Dim CancelacionInfo As CLS_FacturasCancelacion_Info = FacturasCancelacionBAL.GetCancelacionInfo(dr("UUID".ToUpper()).ToString())
                    If CancelacionInfo Is Nothing Then
                        Throw New Exception("No se encontró el comprobante.")
                    ElseIf CancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProcesoCancelacion Then
                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    ElseIf String.IsNullOrWhiteSpace(CancelacionInfo.RFCEmisor) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")
                    End If

                    Dim ErrorsList As String = String.Empty
                    If AceptarCancelacion Then
                        If GeneralConfig IsNot Nothing AndAlso GeneralConfig.CFDIEnProduccion Then
                            CancelacionCFDI.AceptarCancelacion(CancelacionInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(ErrorsList) Then ErrorsList += ", "
                            ErrorsList += String.Format("Prueba de Aceptación Completa.")
                        End If
                    Else
                        If GeneralConfig IsNot Nothing AndAlso GeneralConfig.CFDIEnProduccion Then
                            CancelacionCFDI.RechazarCancelacion(CancelacionInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(ErrorsList) Then ErrorsList += ", "
                            ErrorsList += String.Format("Prueba de Rechazo Completa.")
                        End If
                    End If

                    ' Counts rows that passed validation and the answer step, including test-mode
                    ' rows that were not sent.
                    Index += 1
                    ' Read again after answering, so the notification and the UPDATEROW step use
                    ' the status the SAT call left.
                    CancelacionInfo = FacturasCancelacionBAL.GetCancelacionInfo(CancelacionInfo.UUID)

                    If CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado_Aceptado OrElse
                        CancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionRechazada Then
                        Try
                            ' A caller-supplied address applies only to a one-row batch. Otherwise
                            ' addresses are looked up per emitter RFC and cached, so each
                            ' supplier's catalog record is read once per batch.
                            If foundRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                CancelacionInfo.EmailEmisor = CorreoProveedor
                            Else
                                If EmailProveedorList.ContainsKey(CancelacionInfo.RFCEmisor) Then
                                    CancelacionInfo.EmailEmisor = EmailProveedorList(CancelacionInfo.RFCEmisor)
                                Else
                                    Dim ProveedorInfo = ProveedorBAL.GetEntityObjectByRfc(CancelacionInfo.RFCEmisor)
                                    If ProveedorInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ProveedorInfo.Email) Then
                                        EmailProveedorList.Add(CancelacionInfo.RFCEmisor, ProveedorInfo.Email)
                                        CancelacionInfo.EmailEmisor = EmailProveedorList(CancelacionInfo.RFCEmisor)
                                    End If
                                End If
                            End If
                        Catch
                        End Try

                        Try
                            If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                ' The admin address is appended with a semicolon only when a
                                ' supplier address exists; otherwise it becomes the only
                                ' recipient.
                                If Not String.IsNullOrWhiteSpace(CancelacionInfo.EmailEmisor) Then CancelacionInfo.EmailEmisor += ";"
                                CancelacionInfo.EmailEmisor += CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch
                        End Try

                        Try
                            CancelacionInfo.EmailEmisor = CancelacionInfo.EmailEmisor
                            Dim Mssg As String
                            ' The caller's motive is used only for a one-row batch; larger batches
                            ' send a fixed accepted or rejected text.
                            If foundRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                Mssg = Motivo
                            Else
                                Mssg = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")
                            End If
                            CancelacionCFDI.NotificarRespuestaAProveedor(CancelacionInfo, Not AceptarCancelacion, Mssg)
                        Catch ex As Exception
                            If Not String.IsNullOrWhiteSpace(ErrorsList) Then ErrorsList += ", "
                            ErrorsList += $"No fue posible notificar al proveedor: {ex.Message}"
                        End Try
                    End If
                    ' Sends the row, its final status and any collected notes back so the handler
                    ' updates the grid row in place.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                                                            .StepCustom = "UPDATEROW",
                                                                            .Obj = dr,
                                                                            .StrValue = ErrorsList,
                                                                            .IntValue = CInt(CancelacionInfo.EstatusCancelacion)
                                                                           })

                Catch ex As Exception
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                                                            .StepCustom = "SETROWMESSAGE",
                                                                            .Obj = dr,
                                                                            .StrValue = ex.Message
                                                                           })
                End Try

            Next

            ' Final progress shows how many rows were answered out of those found, followed by a
            ' short pause before the FINISHED message.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                                                    .StepCustom = "PROGRESS",
                                                                    .MssgGral = $"Proceso finalizado",
                                                                    .MssgDet = $"Respondidos {Index} de {foundRows.Count}",
                                                                    .IntValue = 100
                                                                   })
            Threading.Thread.Sleep(500)

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                                                    .StepCustom = "FINISHED",
                                                                    .StrValue = $"Proceso finalizado.{vbNewLine}Respondidos {Index} de {foundRows.Count}"
                                                                   })


        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {
                                                             .StepCustom = "ERROR",
                                                             .StrValue = $"RespuestaMultiple: {ex.Message}"
                                                               })
        Finally
            ' HIDELOADING is always sent, so events are enabled again even when the batch fails
            ' early.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try


    End Sub


    Private Function LoadSupplierEmail(RFCEmisor As String, RfcReceptor As String) As String
        ' Switches to the receiver's project before searching its supplier catalog. It returns
        ' Nothing only when the switch throws; a failed lookup returns the empty string from the
        ' other overload.
        Try
            ChangeConfig99ConnectionByRFC(RfcReceptor)
            Return LoadSupplierEmail(RFCEmisor)
        Catch
        End Try
        Return Nothing
    End Function

    Private Function LoadSupplierEmail(RFCEmisor As String) As String
        ' Returns the supplier's email when the catalog has a non-blank one, and an empty string
        ' in every other case, errors included.
        Try
            Dim ProveedorBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL
            Dim ProveedorInfo = ProveedorBAL.GetEntityObjectByRfc(RFCEmisor)
            If ProveedorInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ProveedorInfo.Email) Then
                Return ProveedorInfo.Email
            End If
        Catch
        End Try
        Return String.Empty
    End Function

    Private Function EnviarUUIDAuditaNEt(ProjectKey As String, UUIDS As String)
        ' Runs only when the data source setting selects this downloader. It launches the
        ' executable from the application folder with a hidden window and waits for it to exit, so
        ' the form stays blocked for the whole download.
        Try
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                SplashDownloadUUID = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Default, DevExpress.Utils.HorzAlignment.Center)
                SplashDownloadUUID.Show("Espere un momento", "Procesando...")
                SplashDownloadUUID.Show("Espere un momento", "Descargando Comprobantes.....")
                ' Arguments are the user's login and password in quotes, a fixed mode token, the
                ' project key and the comma list of UUIDs, in that order.
                Dim Arguments As String = String.Format("""{0}"" ""{1}"" {2} {3} {4}", gUsuario.Login, gUsuario.Password, "ANED", ProjectKey, UUIDS)
                ' The pending list is cleared before the download, so later auto-completion starts
                ' a new list.
                EnviarUUID = ""
                Using proc As New Process()
                    proc.StartInfo.FileName = Path.Combine(Application.StartupPath, "AuditaNET.exe")
                    proc.StartInfo.Arguments = Arguments
                    proc.StartInfo.WorkingDirectory = System.Environment.CurrentDirectory
                    proc.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    proc.Start()
                    proc.WaitForExit()
                End Using
                SplashDownloadUUID.Show("Espere un momento", "Descarga Finalizada....")
                SplashDownloadUUID.Hide()
            End If
        Catch ex As Exception
            If SplashDownloadUUID IsNot Nothing Then SplashDownloadUUID.Hide()
            MessageBox.Show(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

    Private Function ActualizarTabla()
        ' Rebuilds the grid after a download. The loaded UUID set is cleared so every pending
        ' in-process request is fetched again, including rows completed by the download.
        ' Auto-completion runs on whatever project connection is current, and with ContAuto at 1
        ' it queues nothing.
        Try
            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
            If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderProveedores Then
                Dim CancelacionCFDIBAL As New CLS_CancelacionCFDI
                InstanceCancelacionCFDI(CancelacionCFDIBAL)
                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                    CancelacionCFDIBAL.AutoCompletarInformacionComprobantes()
                Else
                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                End If
            End If
            ' Clearing before LoadPendientes makes it query all pending requests instead of only
            ' the UUIDs loaded earlier.
            LoadedUUIDsDictionary.Clear()
            FacturasGridControl.DataSource = LoadPendientes(True)
            If FacturasGridControl.DataSource IsNot Nothing Then
                Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                If dt IsNot Nothing Then
                    ' The UUID set is rebuilt from the new rows with the same per-mode RFC key as
                    ' Load, so later queries and reloads are limited to them again.
                    For Each dr As DataRow In dt.Rows
                        Dim RFCProveedor As String = dr(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderClientes, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())).ToString()
                        Dim UUID As String = dr("UUID".ToUpper()).ToString()
                        If Not IsDBNull(dr("UUID".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(CStr(dr("UUID".ToUpper()))) Then
                            If LoadedUUIDsDictionary.ContainsKey(RFCProveedor) Then
                                LoadedUUIDsDictionary(RFCProveedor).Add(UUID)
                            Else
                                LoadedUUIDsDictionary.Add(RFCProveedor, New List(Of String) From {UUID})
                            End If
                        End If
                    Next
                End If
            End If

            'Restaura el Layout de los Grid
            Try
                ' The layout is applied again because columns may have been added to the grid
                ' during the reload.
                Dim GridControl As New CLS_xtraGridControl
                GridControl.RestoreDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
            Catch
            End Try

        Catch ex As Exception
            MessageBox.Show(String.Format("xCNP110011_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' Also restores events for callers such as the query handler, which sets bEnableEvents
            ' again in its own Finally.
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Function

End Class
