Imports System.Data
Imports System.Data.SqlClient
Imports System.Xml

Imports LORVAVEX
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.AuditaNET
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.eCommerce.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects

Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks



Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak

Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes



''' <summary>
''' Windows form that lists CFDI cancellation requests still waiting for an answer: either those the
''' customers must answer or those the company must answer for its suppliers, as chosen by
''' TipoPendiente before loading. Load reads the per-project configuration, switches the global
''' database connection to each configured project in turn, fills missing document data and binds
''' one merged header/detail table to the grid. Ribbon handlers query the SAT, open the document,
''' XML or receipt, and accept or reject a single request. UUIDs that autocompletion cannot resolve
''' are queued per project and passed to an external AuditaNET.exe download before the grid is
''' refreshed.
''' </summary>
Public Class xCNP110011

#Region "PUBLIC PROPERTYS"
    ''' <summary>
    ''' Selects which set of pending cancellations the form handles. It must be set before the form
    ''' loads, because Load, LoadPendientes, the grid grouping and the RFC column read in every
    ''' handler all branch on it. CanceladosPorLosClientes ties rows to RFCEmisor; any other value
    ''' ties them to RFCReceptor.
    ''' </summary>
    Public Property TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion
    ''' <summary>
    ''' Comma-separated UUIDs that AutoCompletarInformacionComprobantes could not find in the chosen
    ''' source, for example "U1" and then "U1,U2". It is moved into ProjectandUUIDs and cleared only
    ''' when that method's queueing condition holds. Otherwise it keeps growing across calls until
    ''' EnviarUUIDAuditaNEt or a handler resets it.
    ''' </summary>
    Public Property EnviarUUID As String
    ''' <summary>
    ''' Gate for queueing downloads: AutoCompletarInformacionComprobantes adds to ProjectandUUIDs
    ''' only while this is 0. Load and the SAT query reset it to 0. It becomes 1 after a download
    ''' round, so the ActualizarTabla that follows, which runs autocompletion again, cannot queue
    ''' another round.
    ''' </summary>
    Public Property ContAuto As Integer
    ''' <summary>
    ''' Maps a project id to the comma-separated UUIDs to download for that project. Autocompletion
    ''' fills it; Shown and the SAT query's Finally block drain it and then clear it. Dictionary.Add
    ''' throws on a repeated key, so each project can be queued only once per round.
    ''' </summary>
    Public Property ProjectandUUIDs As New Dictionary(Of String, String)
    ''' <summary>
    ''' Id of the project the current per-project loop is processing.
    ''' AutoCompletarInformacionComprobantes uses it as the ProjectandUUIDs key, so Load and the SAT
    ''' query set it before calling that method.
    ''' </summary>
    Public Property Project As String
#End Region

#Region "PRIVATE PROPERTYS"
    ''' <summary>
    ''' Maps an RFC to the UUIDs of the rows currently shown. While it is empty, LoadPendientes
    ''' queries every pending cancellation. Once it has entries, LoadPendientes reloads only these
    ''' UUIDs for each project RFC, which keeps the grid on the same documents after a SAT query.
    ''' ActualizarTabla clears it to go back to the full query.
    ''' </summary>
    Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Captured once when the form is constructed. Later connection switches overwrite the global
    ''' ProjectCode, but this value stays on the starting project and names the configuration file
    ''' that LoadXMLConfig reads.
    ''' </summary>
    Private ProjectId As String = PROCNASA.GLOBAL.CONFIG.ProjectCode
    ''' <summary>
    ''' Per-project and general monitor settings, built by LoadXMLConfig during Load. Nearly every
    ''' method reads ProjectsConfig or GeneralConfig from it and expects it to be set.
    ''' </summary>
    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
    ''' <summary>
    ''' Event channel created in Load. RespuestaMultiple raises step messages through it, and
    ''' callback_GralCallBack turns them into splash, row and message-box updates.
    ''' </summary>
    Private Callback As PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    ''' <summary>
    ''' Progress-bar splash that is shown, advanced and hidden in response to the SHOWLOADING,
    ''' PROGRESS and HIDELOADING callback steps.
    ''' </summary>
    Private LoadingSplash As PROCNASA.Controls.CTRL_LoadingSplash
#End Region

    ''' <summary>
    ''' Marquee splash, created anew on each EnviarUUIDAuditaNEt call, that covers the wait for the
    ''' external download process.
    ''' </summary>
    Private SplashDownloadUUID As PROCNASA.Controls.CTRL_LoadingSplash

    ''' <summary>
    ''' Upper-cases and trims the designer's column, summary-item and preview field names. They then
    ''' match the upper-case names that every cell lookup in this form uses, such as "UUID".ToUpper,
    ''' and the ESTATUS and MENSAJE columns that LoadPendientes adds.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        For Each Coumn As DevExpress.XtraGrid.Columns.GridColumn In FacturasGridView.Columns
            Coumn.FieldName = Coumn.FieldName.ToUpper().Trim()

            For Each Item As DevExpress.XtraGrid.GridColumnSummaryItem In Coumn.Summary
                Item.FieldName = Item.FieldName.ToUpper().Trim()
            Next
        Next

        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper()
    End Sub

    ''' <summary>
    ''' Order matters here. The configuration must be loaded before the title, the project loops and
    ''' LoadPendientes read it. Per-project autocompletion runs before the grid load, so rows
    ''' already carry the filled RFCs. The UUID dictionary is built only after the grid is bound.
    ''' Any exception skips the remaining steps and is shown as a warning; Finally restores the
    ''' cursor and the event flag.
    ''' </summary>
    Private Sub xCNP110011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' bEnableEvents acts as a reentrancy guard shared by the handlers. Each handler runs only
        ' while it is true, sets it to false while working and sets it back in Finally, so a
        ' second click during work is ignored.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            EnviarUUID = String.Empty
            ContAuto = 0

            Try
                FormNameBarStaticItem.Caption = Me.Name

                ' The splash and Callback are created before anything can raise callback steps;
                ' RespuestaMultiple and callback_GralCallBack depend on both being set.
                LoadingSplash = New PROCNASA.Controls.CTRL_LoadingSplash(Me, PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.ProgressBar, DevExpress.Utils.HorzAlignment.Center)
                Callback = New PROCNASA.BackgroundTask.CLS_BackgroundCallBack

                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack

                ' Throws when no company is configured. Control then jumps to the Catch below, so
                ' the grid is never loaded.
                LoadXMLConfig()

                ' Appends the single configured RFC in brackets, or a multi-company marker when
                ' several projects are configured. An empty project list leaves the title
                ' unchanged.
                If Not CancelacionConfigInfo Is Nothing AndAlso
                    Not CancelacionConfigInfo.ProjectsConfig Is Nothing Then
                    If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Me.Text = Me.Text & String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig.Item(0).RFC)
                    ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        Me.Text = Me.Text & "[MULTIEMPRESA]"
                    End If
                End If

                ' Groups the grid by the counterpart RFC: the issuer for customer-side requests
                ' and the receiver for supplier-side ones. The receipt XML button is hidden in the
                ' supplier view. Any other enum value keeps the designer's caption and grouping.
                Select Case TipoPendiente
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        RFCEmisorGridColumn.GroupIndex = 0
                        RFCEmisorGridColumn.Group()
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosAProveedores
                        FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        RFCReceptorGridColumn.GroupIndex = 0
                        RFCReceptorGridColumn.Group()
                        VerAcuseXmlBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                End Select


                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

                ' The response buttons' group is shown for every TipoPendiente except
                ' CanceladosPorLosClientes.
                RespuestaRibbonPageGroup.Visible = TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes

                ' Each pass points the global connection at one project and records its id in
                ' Project, which AutoCompletarInformacionComprobantes uses as the key when it
                ' queues unresolved UUIDs. A failed switch throws and aborts the whole load.
                For Each CancelacionConfigProject As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    CambiarConexionProyecto(CancelacionConfigProject.ProjectId)
                    Project = CancelacionConfigProject.ProjectId
                    If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosAProveedores Then
                        Dim CancelacionCFDI = New CLS_CancelacionCFDI()
                        InstanceCancelacionCFDI(CancelacionCFDI)
                        ' A blank DataSource hands autocompletion to CLS_CancelacionCFDI's own
                        ' routine. Any other value runs this form's version, which searches the
                        ' named source and may queue UUIDs for download.
                        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            CancelacionCFDI.AutoCompletarInformacionComprobantes()
                        Else
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If
                    End If

                Next

                ' LoadedUUIDsDictionary is still empty at this point, so LoadPendientes runs the
                ' full in-process pending query for every project.
                FacturasGridControl.DataSource = LoadPendientes(True)

                If Not FacturasGridControl.DataSource Is Nothing Then
                    Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                    If Not dt Is Nothing Then
                        ' Records each shown UUID under the RFC that identifies its project:
                        ' RFCEmisor in the customer view, RFCReceptor otherwise. For example, two
                        ' rows with RFC R1 and UUIDs U1 and U2 give {R1: [U1, U2]}. Later
                        ' LoadPendientes calls look this up by project RFC. Rows with a null or
                        ' blank UUID are skipped.
                        For Each dr As DataRow In dt.Rows
                            Dim RFCEmisorOrRFCReceptor As String = dr.Item(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)).ToString()
                            Dim UUID As String = dr.Item("UUID".ToUpper).ToString()

                            If Not IsDBNull(dr.Item("UUID".ToUpper)) AndAlso
                                Not String.IsNullOrWhiteSpace(dr.Item("UUID".ToUpper)) Then
                                If LoadedUUIDsDictionary.ContainsKey(RFCEmisorOrRFCReceptor) Then
                                    LoadedUUIDsDictionary(RFCEmisorOrRFCReceptor).Add(UUID)
                                Else
                                    LoadedUUIDsDictionary.Add(RFCEmisorOrRFCReceptor, New List(Of String) From {UUID})
                                End If
                            End If
                        Next
                    End If
                End If

                ' Restoring the saved grid layout is best effort; any failure leaves the designer
                ' layout in place.
                Try
                    Dim eFacturasGridControl = New CLS_xtraGridControl()
                    eFacturasGridControl.RestoreDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
                Catch
                End Try

            Catch ex As Exception
                MessageBox.Show(String.Format("xCNP110011_Load: {0}", ex.Message), "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Asks the SAT for updated statuses and refreshes the grid. In the customer view only the
    ''' selected rows are sent, grouped by issuer RFC. In the supplier view every pending request of
    ''' each project is queried and missing data is filled. Early Returns still pass through
    ''' Finally, which restores the event flag and, when UUIDs were queued, runs the download and a
    ''' full table refresh.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            ContAuto = 0
            EnviarUUID = String.Empty
            ' The splash manager starts hidden. Every exit path checks IsSplashFormVisible before
            ' closing, so it never tries to close a wait form that was not shown.
            Dim SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                Dim UUIDGroupedByRFCEmisor = New Dictionary(Of String, List(Of String))

                If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes Then

                    Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                    ' When the customer view has no table bound or no rows, there is nothing to
                    ' query, so the handler stops before the confirmation prompt.
                    If dt Is Nothing OrElse dt.Rows.Count <= 0 Then
                        If SplashScreenManager.IsSplashFormVisible Then
                            SplashScreenManager.CloseWaitForm()
                        End If
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If

                    Dim SelectedRows = New List(Of Integer)

                    ' Group rows have their own handles in the selection but carry no document
                    ' data, so they are dropped before validation; a selection made only of group
                    ' rows counts as empty.
                    For Each RowHandle In FacturasGridView.GetSelectedRows()
                        If FacturasGridView.IsGroupRow(RowHandle) Then
                            Continue For
                        End If
                        SelectedRows.Add(RowHandle)
                    Next

                    If SelectedRows.Count <= 0 Then

                        If SplashScreenManager.IsSplashFormVisible Then
                            SplashScreenManager.CloseWaitForm()
                        End If

                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Return
                    End If

                    ' Every selected row must still be waiting for the customer. The first row
                    ' that is not stops the whole query before anything is sent. Valid rows are
                    ' grouped by issuer RFC, for example (R1,U1), (R1,U2), (R2,U3) give {R1: [U1,
                    ' U2], R2: [U3]}.
                    For Each RowHandle In SelectedRows
                        Dim EstatusCancelacion = CInt(FacturasGridView.GetRowCellValue(RowHandle, "EstatusCancelacion".ToUpper))
                        Dim FolioSerie As String = FacturasGridView.GetRowCellValue(RowHandle, "FolioSerie".ToUpper)
                        Dim FolioNumber As String = FacturasGridView.GetRowCellValue(RowHandle, "FolioNumber".ToUpper)
                        Dim RFCEmisor As String = FacturasGridView.GetRowCellValue(RowHandle, "RFCEmisor".ToUpper)

                        If EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.PendienteRespuestaDeCliente Then
                            MessageBox.Show(String.Format(
                                          "El comprobante [Serie: {0}] [Folio: {1}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.",
                                          FolioSerie, FolioNumber), "Información",
                                      MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return
                        End If
                        Dim UUID As String = FacturasGridView.GetRowCellValue(RowHandle, "UUID".ToUpper).ToString()

                        If UUIDGroupedByRFCEmisor.ContainsKey(RFCEmisor) Then
                            UUIDGroupedByRFCEmisor(RFCEmisor).Add(UUID)
                        Else
                            UUIDGroupedByRFCEmisor.Add(RFCEmisor, New List(Of String) From {UUID})
                        End If
                    Next
                End If

                ' Declining the prompt returns before any SAT call, and Finally still runs.
                If MessageBox.Show(String.Format("¿Consultar las cancelaciones pendientes en el SAT?{0}Advertencia!, este proceso puede consumir Folios.", vbCrLf),
                                   "Consulta SAT",
                                   MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    Return
                End If

                ' The wait form appears only after the prompt is confirmed, so a declined query
                ' never shows it.
                SplashScreenManager.ShowWaitForm()
                SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager.SetWaitFormDescription("Consultando en el SAT.")
                SetProgramMessage("Consultando...")

                Dim LoadedUUIDs As New List(Of String)

                ' For each project the connection is switched and a new CLS_CancelacionCFDI is
                ' wired with its helpers. In the customer view a project is queried only when its
                ' RFC has selected UUIDs; a project with none is skipped.
                For Each CancelacionConfigProject In CancelacionConfigInfo.ProjectsConfig
                    CambiarConexionProyecto(CancelacionConfigProject.ProjectId)
                    Project = CancelacionConfigProject.ProjectId
                    Dim oCancelacionCFDI As New CLS_CancelacionCFDI

                    InstanceCancelacionCFDI(oCancelacionCFDI)

                    Select Case TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes
                            If UUIDGroupedByRFCEmisor.ContainsKey(CancelacionConfigProject.RFC) Then
                                oCancelacionCFDI.ConsultarRespuestasPendientesDeClientes(0, LoadedUUIDs, UUIDGroupedByRFCEmisor.Item(CancelacionConfigProject.RFC), True, Nothing)
                            End If
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosAProveedores

                            ' Supplier view: queries all pending supplier answers for the project,
                            ' then fills missing document data. That step may queue UUIDs in
                            ' ProjectandUUIDs under this project.
                            oCancelacionCFDI.ConsultarRespuestasPendientesAProveedores(LoadedUUIDs, True)
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                oCancelacionCFDI.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If
                    End Select

                    ' Adds the UUIDs returned by this project's query to LoadedUUIDsDictionary
                    ' under the project's RFC, skipping ones already present. The reload below
                    ' then includes them together with the rows shown before.
                    If Not oCancelacionCFDI.LastConsultedUUIDs Is Nothing Then
                        For Each UUID In oCancelacionCFDI.LastConsultedUUIDs
                            If LoadedUUIDsDictionary.ContainsKey(CancelacionConfigProject.RFC) Then
                                If Not LoadedUUIDsDictionary(CancelacionConfigProject.RFC).Contains(UUID) Then
                                    LoadedUUIDsDictionary(CancelacionConfigProject.RFC).Add(UUID)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(CancelacionConfigProject.RFC, New List(Of String) From {UUID})
                            End If
                        Next
                    End If
                Next

                ' The dictionary now has entries, so LoadPendientes reloads by UUID list for each
                ' project. OnlyInProcess is True only in the supplier view.
                FacturasGridControl.DataSource =
                    LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosAProveedores)
                FacturasGridView.BestFitColumns()

                ' The label is read again after the query, so it shows any newer last-query value
                ' recorded during it.
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If

                MessageBox.Show("Consulta SAT realizada correctamente.", "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información",
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                ' Runs after success, failure and early return alike. When autocompletion queued
                ' UUIDs and the data source is AuditaNET, each project's list is sent to the
                ' external download. The queue is cleared in every case, ContAuto becomes 1 so the
                ' refresh cannot queue again, and ActualizarTabla reloads the full pending list.
                If ProjectandUUIDs.Count > 0 Then
                    If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                        For Each d In ProjectandUUIDs
                            EnviarUUIDAuditaNEt(d.Key, d.Value)
                        Next
                    End If
                    ProjectandUUIDs.Clear()
                    ContAuto = 1
                    ActualizarTabla()
                End If

                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the formatted document for exactly one selected row. It switches to the project that
    ''' owns the row's counterpart RFC, reads that project's Guardata project id and has VerFormato
    ''' render the document.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                Dim UUID As String
                Dim ComprobanteBookId As String
                Dim RFC As String
                Dim GeneralConfig As CLS_GeneralConfigInfo

                SetProgramMessage("Intentando visualizar la factura...")

                Dim SelectedRows = New List(Of Integer)

                For Each SelectedRowHandle In FacturasGridView.GetSelectedRows()
                    If FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        Continue For
                    End If
                    SelectedRows.Add(SelectedRowHandle)
                Next

                ' Exactly one document row must be selected; zero or several rows end with a
                ' message before any connection switch.
                If SelectedRows.Count <= 0 Then

                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If

                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If SelectedRows.Count > 1 Then

                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If

                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                SplashScreenManager.ShowWaitForm()
                SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager.SetWaitFormDescription("Cargando Formato...")

                Dim RowHandle As Integer = SelectedRows.Item(0)
                UUID = FacturasGridView.GetRowCellValue(RowHandle, "UUID".ToUpper)
                ComprobanteBookId = FacturasGridView.GetRowCellValue(RowHandle, "ComprobanteBookId".ToUpper)
                ' RFCEmisor is read in the customer view and RFCReceptor otherwise. The value must
                ' equal a configured project's RFC, or the switch below throws.
                RFC = FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))

                ' The switch comes before the configuration read, so IdGuardataProject belongs to
                ' the row's project. An unmatched RFC throws and is reported by the Catch.
                ChangeConfig99ConnectionByRFC(RFC)

                GeneralConfig = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                Dim CFDModules = New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, GeneralConfig.IdGuardataProject}}

                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If

                ' The source module is Guardata in the customer view and ValidaNet otherwise; the
                ' XML and receipt viewers make the same choice.
                VerFormato(CFDModules, UUID,
                           ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, eCFDModules.Guardata, eCFDModules.ValidaNet), True)

            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerPDFBarButtonItem_ItemClick: {0}", ex.Message), "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                SetProgramMessage(String.Empty)
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same single-row checks and project switch as the document view, except that the wait form is
    ''' shown before the checks. GetXml returns the document XML, which opens in a modal xFEC750010
    ''' viewer through a CLS_ComprobanteInfo that carries only CFDXML.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SplashScreenManager.ShowWaitForm()
                SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager.SetWaitFormDescription("Cargando Xml del comprobante...")
                SetProgramMessage("Cargando Xml...")

                Dim SelectedRows = New List(Of Integer)

                For Each SelectedRowHandle In FacturasGridView.GetSelectedRows()
                    If FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        Continue For
                    End If
                    SelectedRows.Add(SelectedRowHandle)
                Next

                If SelectedRows.Count <= 0 Then

                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If

                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If SelectedRows.Count > 1 Then

                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If

                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                Dim RowHandle As Integer = SelectedRows.Item(0)

                Dim RFC As String = FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                Dim UUID As String = FacturasGridView.GetRowCellValue(RowHandle, "UUID".ToUpper)
                Dim ComprobanteBookId As Integer = FacturasGridView.GetRowCellValue(RowHandle, "ComprobanteBookId".ToUpper)

                ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfig As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                Dim XML As String

                ' The module map supplies the Guardata project id of the row's project, read after
                ' the switch above.
                XML = CancelaNET.MOD_Funciones.GetXml(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, GeneralConfig.IdGuardataProject}}, UUID,
                                           ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.ValidaNet), True)

                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If

                ' The viewer is modal, so the Finally cleanup runs only after the user closes it.
                Dim ChildForm As Form = New xFEC750010(New CLS_ComprobanteInfo() With {.CFDXML = XML})
                ChildForm.StartPosition = FormStartPosition.CenterParent
                ChildForm.ShowDialog()

            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the XML viewer, but GetAcuseCancelado fetches the cancellation receipt instead.
    ''' Load hides this button in the supplier view.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SplashScreenManager.ShowWaitForm()
                SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager.SetWaitFormDescription("Cargando Acuse Xml...")
                SetProgramMessage("Cargando Acuse Xml")

                Dim SelectedRows = New List(Of Integer)

                For Each SelectedRowHandle In FacturasGridView.GetSelectedRows()
                    If FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        Continue For
                    End If
                    SelectedRows.Add(SelectedRowHandle)
                Next

                If SelectedRows.Count <= 0 Then

                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If

                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If SelectedRows.Count > 1 Then

                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If

                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                Dim RowHandle As Integer = SelectedRows.Item(0)

                Dim RFC As String = FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                Dim UUID As String = FacturasGridView.GetRowCellValue(RowHandle, "UUID".ToUpper)
                Dim ComprobanteBookId As Integer = FacturasGridView.GetRowCellValue(RowHandle, "ComprobanteBookId".ToUpper)

                ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfig As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                Dim XML As String

                XML = CancelaNET.MOD_Funciones.GetAcuseCancelado(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, GeneralConfig.IdGuardataProject}}, UUID,
                                           ComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.ValidaNet), True)

                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If


                Dim ChildForm As Form = New xFEC750010(New CLS_ComprobanteInfo() With {.CFDXML = XML})
                ChildForm.StartPosition = FormStartPosition.CenterParent
                ChildForm.ShowDialog()

            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerAcuseXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Accepts one pending cancellation. After switching to the row's project, it reads the request
    ''' again from the database rather than trusting the grid. It refuses unless the request is
    ''' still pending and its issuer is known, then asks for confirmation, email and comments in
    ''' xCNC120010. Only a Yes reply sends the acceptance. A notification failure becomes a warning,
    ''' while the acceptance stands and the grid is reloaded.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                SetProgramMessage("Aceptación cancelación")

                Dim SelectedRows = New List(Of Integer)

                For Each SelectedRowHandle In FacturasGridView.GetSelectedRows()
                    If FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        Continue For
                    End If
                    SelectedRows.Add(SelectedRowHandle)
                Next

                If SelectedRows.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If SelectedRows.Count > 1 Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                Dim RowHandle As Integer = SelectedRows.Item(0)
                Dim RFC As String = FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfig As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                Dim ComprobanteBAL = New CLS_ComprobanteBAL()
                Dim FacturasCancelacionBAL = New CLS_FacturasCancelacion_BAL()
                Dim FacturasCancelacionInfo As New CLS_FacturasCancelacion_Info
                Dim SupplierEmail As String

                ' The lookup by UUID returns Nothing when the request is not in the current
                ' project's data, and the handler then stops with a message.
                FacturasCancelacionInfo = FacturasCancelacionBAL.GetCancelacionInfo(FacturasGridView.GetRowCellValue(SelectedRows.Item(0), "UUID".ToUpper).ToString)

                If FacturasCancelacionInfo Is Nothing Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("No se encontró el comprobante.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                ' Only requests still marked PendienteRespuestaDeCliente can be answered. Any
                ' other status means the request was already answered or is not in a cancellation
                ' process.
                If FacturasCancelacionInfo.EstatusCancelacion <>
                    CLS_ComprobanteInfo.eEstatusCancelacion.PendienteRespuestaDeCliente Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show(String.Format(
                                          "El comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}] ya ha sido respondido o no se encuentra en proceso de cancelación.",
                                          FacturasCancelacionInfo.FolioSerie, FacturasCancelacionInfo.FolioNumber, FacturasCancelacionInfo.RFCEmisor), "Información",
                                      MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                ' A blank issuer RFC means the document was never matched in the local systems, so
                ' there is no supplier to notify. The user is told to answer through the SAT
                ' portal or to import the document first.
                If String.IsNullOrWhiteSpace(FacturasCancelacionInfo.RFCEmisor) Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show(String.Format("El comprobante [UUID: {0}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.",
                                                  FacturasCancelacionInfo.UUID), "Información",
                                      MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If

                ' Email prefilled in the reply form: the grid's issuer email when present,
                ' otherwise the supplier record's email for that RFC, otherwise an empty string.
                SupplierEmail = FacturasGridView.GetRowCellValue(SelectedRows.Item(0), "EmailEmisor".ToUpper).ToString()

                If String.IsNullOrWhiteSpace(SupplierEmail) Then
                    SupplierEmail = LoadSupplierEmail(FacturasCancelacionInfo.RFCEmisor)
                End If
                Dim message As String = String.Format("¿ACEPTAR la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?",
                                          FacturasCancelacionInfo.FolioSerie, FacturasCancelacionInfo.FolioNumber, FacturasCancelacionInfo.RFCEmisor)
                Dim ReplyForm = New xCNC120010 With {.Email = SupplierEmail, .QuestionMssg = message}
                ' Any result other than Yes ends without sending anything, and Finally still
                ' resets the form state.
                If ReplyForm.ShowDialog() = DialogResult.Yes Then
                    SplashScreenManager.ShowWaitForm()
                    SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                    SplashScreenManager.SetWaitFormDescription("Enviando respuesta...")

                    ' The trimmed comments become the reason sent with the acceptance, and they
                    ' are also passed to the supplier notification.
                    FacturasCancelacionInfo.MotivoCancelacion = ReplyForm.Comments.ToString.Trim()
                    Dim oCancelacionCFDI2 As New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(oCancelacionCFDI2)
                    ' Sent outside the inner Try, so a failure here goes to the outer Catch and
                    ' skips both the notification and the reload.
                    oCancelacionCFDI2.AceptarCancelacion(FacturasCancelacionInfo.UUID, FacturasCancelacionInfo.MotivoCancelacion)

                    Dim ErrorResponseMesagge As String = Nothing

                    Try
                        ' Recipients are the email confirmed in the dialog, followed by ";" and
                        ' the admin email when one is configured. The False argument marks an
                        ' acceptance; the reject handler passes True.
                        FacturasCancelacionInfo.EmailEmisor = ReplyForm.Email
                        If Not CancelacionConfigInfo Is Nothing Then
                            If Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                FacturasCancelacionInfo.EmailEmisor += ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        End If
                        oCancelacionCFDI2.NotificarRespuestaAProveedor(FacturasCancelacionInfo, False, ReplyForm.Comments)
                    Catch ex As Exception
                        ' Appending to Nothing yields just the message, so the IsNullOrWhiteSpace
                        ' check below separates a clean run from a failed notification.
                        ErrorResponseMesagge += ex.Message
                    End Try

                    ' OnlyInProcess is False, but because Load filled LoadedUUIDsDictionary,
                    ' LoadPendientes reloads the same UUID lists rather than running the pending
                    ' query.
                    FacturasGridControl.DataSource = LoadPendientes(False)

                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If

                    If String.IsNullOrWhiteSpace(ErrorResponseMesagge) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(String.Format("Proceso finalizado, sin embargo ocurrieron algunos errores: {0}", ErrorResponseMesagge), "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If

            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If

                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the accept handler step for step. It differs only in calling RechazarCancelacion and
    ''' in passing True to NotificarRespuestaAProveedor to mark a rejection. Changes to validation
    ''' or notification belong in both handlers.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                SetProgramMessage("Rechazo cancelación")

                Dim SelectedRows = New List(Of Integer)

                For Each SelectedRowHandle In FacturasGridView.GetSelectedRows()
                    If FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        Continue For
                    End If
                    SelectedRows.Add(SelectedRowHandle)
                Next

                If SelectedRows.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If SelectedRows.Count > 1 Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                Dim RowHandle As Integer = SelectedRows.Item(0)
                Dim RFC As String = FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                ChangeConfig99ConnectionByRFC(RFC)
                Dim GeneralConfig As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                Dim ComprobanteBAL = New CLS_ComprobanteBAL()
                Dim FacturasCancelacionBAL = New CLS_FacturasCancelacion_BAL()
                Dim FacturasCancelacionInfo As New CLS_FacturasCancelacion_Info
                Dim SupplierEmail As String

                FacturasCancelacionInfo = FacturasCancelacionBAL.GetCancelacionInfo(FacturasGridView.GetRowCellValue(SelectedRows.Item(0), "UUID".ToUpper).ToString)

                If FacturasCancelacionInfo Is Nothing Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("No se encontró el comprobante.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If FacturasCancelacionInfo.EstatusCancelacion <>
                    CLS_ComprobanteInfo.eEstatusCancelacion.PendienteRespuestaDeCliente Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show(String.Format(
                                          "El comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}] ya ha sido respondido o no se encuentra en proceso de cancelación.",
                                          FacturasCancelacionInfo.FolioSerie, FacturasCancelacionInfo.FolioNumber, FacturasCancelacionInfo.RFCEmisor), "Información",
                                      MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                If String.IsNullOrWhiteSpace(FacturasCancelacionInfo.RFCEmisor) Then
                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show(String.Format("El comprobante [UUID: {0}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.",
                                                  FacturasCancelacionInfo.UUID), "Información",
                                      MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return
                End If

                SupplierEmail = FacturasGridView.GetRowCellValue(SelectedRows.Item(0), "EmailEmisor".ToUpper).ToString()

                If String.IsNullOrWhiteSpace(SupplierEmail) Then
                    SupplierEmail = LoadSupplierEmail(FacturasCancelacionInfo.RFCEmisor)
                End If
                Dim message As String = String.Format("¿RECHAZAR la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?",
                                          FacturasCancelacionInfo.FolioSerie, FacturasCancelacionInfo.FolioNumber, FacturasCancelacionInfo.RFCEmisor)
                Dim ReplyForm = New xCNC120010 With {.Email = SupplierEmail, .QuestionMssg = message}
                If ReplyForm.ShowDialog() = DialogResult.Yes Then
                    SplashScreenManager.ShowWaitForm()
                    SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                    SplashScreenManager.SetWaitFormDescription("Enviando respuesta...")

                    FacturasCancelacionInfo.MotivoCancelacion = ReplyForm.Comments.ToString.Trim()
                    Dim oCancelacionCFDI2 As New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(oCancelacionCFDI2)
                    oCancelacionCFDI2.RechazarCancelacion(FacturasCancelacionInfo.UUID, FacturasCancelacionInfo.MotivoCancelacion)

                    Dim ErrorResponseMesagge As String = Nothing

                    Try
                        FacturasCancelacionInfo.EmailEmisor = ReplyForm.Email
                        If Not CancelacionConfigInfo Is Nothing Then
                            If Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                FacturasCancelacionInfo.EmailEmisor += ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        End If
                        ' True marks this notification as a rejection.
                        oCancelacionCFDI2.NotificarRespuestaAProveedor(FacturasCancelacionInfo, True, ReplyForm.Comments)
                    Catch ex As Exception
                        ErrorResponseMesagge += ex.Message
                    End Try

                    FacturasGridControl.DataSource = LoadPendientes(False)

                    If SplashScreenManager.IsSplashFormVisible Then
                        SplashScreenManager.CloseWaitForm()
                    End If

                    If String.IsNullOrWhiteSpace(ErrorResponseMesagge) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(String.Format("Proceso finalizado, sin embargo ocurrieron algunos errores: {0}", ErrorResponseMesagge), "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If

            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información",
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then
                    SplashScreenManager.CloseWaitForm()
                End If
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Colors each row by state. Salmon means the issuer RFC is blank, so the document was not
    ''' matched locally. Yellow means a request still pending a customer answer is 24 hours old or
    ''' more: requested at 08:00 and drawn at 09:00 the next day is 25 hours, so it turns yellow.
    ''' Yellow overrides salmon. Any read or conversion error, such as a null date or a group row,
    ''' is ignored and the row keeps its default colors.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try
            Dim RFCEmisor = FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper).ToString

            If String.IsNullOrWhiteSpace(RFCEmisor) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If

            ' The age rule applies only to rows whose numeric status is
            ' PendienteRespuestaDeCliente.
            If CInt(FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper)) = CLS_ComprobanteInfo.eEstatusCancelacion.PendienteRespuestaDeCliente Then
                Dim FechaSolicitud = CDate(FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitud".ToUpper))
                If Now.Subtract(FechaSolicitud) >= New TimeSpan(24, 0, 0) Then
                    e.Appearance.BackColor = Color.Yellow
                    e.Appearance.BackColor2 = Color.LightYellow
                    ' The note is written through the view into the bound row's MENSAJE value, not
                    ' just the display. It is written once, because later redraws find the cell
                    ' already filled.
                    Dim MENSAJE = FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString
                    If String.IsNullOrWhiteSpace(MENSAJE) Then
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

    ''' <summary>
    ''' Keeps a single row selected: when a row is added to the selection, every other selected row
    ''' is unselected. Removals and other actions are left alone.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            If e.Action = System.ComponentModel.CollectionChangeAction.Add Then
                For Each fila In FacturasGridView.GetSelectedRows()
                    If fila <> e.ControllerRow Then
                        FacturasGridView.UnselectRow(fila)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Handles step messages raised through Callback, keyed by StepCustom; unknown steps are
    ''' ignored. SHOWLOADING and HIDELOADING also clear and restore bEnableEvents, which blocks user
    ''' actions while a batch runs. The row steps write straight into the DataRow passed in Obj, so
    ''' the bound grid shows the new values; an Obj that is not a DataRow is ignored.
    ''' </summary>
    Private Sub callback_GralCallBack(sender As Object, e As PROCNASA.BackgroundTask.CLS_BackgroundResponse)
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
                    Dim DataRow As DataRow = TryCast(e.Response.Obj, DataRow)

                    If Not DataRow Is Nothing Then
                        DataRow.Item("MENSAJE") = e.Response.StrValue
                    End If
                Case "UPDATEROW"
                    Dim DataRow As DataRow = TryCast(e.Response.Obj, DataRow)

                    If Not DataRow Is Nothing Then
                        DataRow.Item("EstatusCancelacion".ToUpper) = e.Response.IntValue
                        DataRow.Item("MENSAJE") = e.Response.StrValue
                        ' ESTATUS is recomputed from the new numeric status with the same mapping
                        ' LoadPendientes uses, so the text and code columns agree.
                        DataRow.Item("ESTATUS") = CLS_CancelacionCFDI.GetEstatusCancelacion(e.Response.IntValue)
                    End If
                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Exports what the grid currently holds and opens the file; nothing happens when no data is
    ''' bound.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                If Not FacturasGridControl Is Nothing AndAlso
                    Not FacturasGridControl.DataSource Is Nothing Then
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
    ''' Saves the grid layout under the form name and TipoPendiente, the same key Load and
    ''' ActualizarTabla restore from, so each view mode keeps its own layout. Failures are ignored
    ''' so they cannot block closing.
    ''' </summary>
    Private Sub xCNP110011_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            Dim eFacturasGridControl = New CLS_xtraGridControl()
            eFacturasGridControl.SaveDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs once the form first becomes visible. If Load's autocompletion queued UUIDs, each
    ''' project's list is downloaded, but only when the data source is AuditaNET. The queue is then
    ''' cleared, ContAuto set to 1 and the table reloaded through ActualizarTabla.
    ''' </summary>
    Private Sub xCNP110011_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        If ProjectandUUIDs.Count > 0 Then
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                For Each d In ProjectandUUIDs
                    EnviarUUIDAuditaNEt(d.Key, d.Value)
                Next

            End If

            ProjectandUUIDs.Clear()
            ContAuto = 1
            ActualizarTabla()
        End If
    End Sub

#Region "PRIVATE/PUBLIC FUNCTIONS"

    ''' <summary>
    ''' Builds the grid's data across all configured projects. For each project it switches the
    ''' connection, fetches header rows either through the full pending query or for the UUIDs
    ''' remembered under the project's RFC, adds computed columns and fetches detail rows by
    ''' document number. All projects' rows merge into one DataSet linked by UUID, and the header
    ''' table is returned. When no project returns rows, the result has no columns. Errors are
    ''' rethrown with the method name prefixed.
    ''' </summary>
    Public Function LoadPendientes(Optional ByVal OnlyInProcess As Boolean = False) As DataTable

        Dim LoadedUUIDs As New List(Of String)

        Try

            Dim DataSet As New DataSet
            Dim DtHeaderTotal As New DataTable
            Dim DtDlleTotal As New DataTable

            For Each CancelacionConfigProject In CancelacionConfigInfo.ProjectsConfig
                CambiarConexionProyecto(CancelacionConfigProject.ProjectId)

                Dim FacturasCancelacionBAL = New CLS_FacturasCancelacion_BAL
                Dim DtHeader As DataTable = Nothing

                ' An empty dictionary means a fresh load of all pending requests for
                ' TipoPendiente. Otherwise only a project whose RFC has a non-empty UUID list is
                ' reloaded; a project without one leaves DtHeader as Nothing and is skipped.
                If LoadedUUIDsDictionary Is Nothing OrElse LoadedUUIDsDictionary.Count <= 0 Then
                    DtHeader = FacturasCancelacionBAL.GetCancelacionesPendientes(TipoPendiente, OnlyInProcess)
                ElseIf LoadedUUIDsDictionary.ContainsKey(CancelacionConfigProject.RFC) AndAlso
                    Not LoadedUUIDsDictionary(CancelacionConfigProject.RFC) Is Nothing AndAlso
                    LoadedUUIDsDictionary(CancelacionConfigProject.RFC).Count > 0 Then
                    ' GetCancelaciones receives only this project's list, so the rows come from
                    ' the project whose connection is active.
                    DtHeader = FacturasCancelacionBAL.GetCancelaciones(LoadedUUIDsDictionary(CancelacionConfigProject.RFC))
                End If

                If DtHeader Is Nothing Then
                    Continue For
                End If

                ' Computed columns are added only when the query did not return them, so the merge
                ' below sees the same schema from every project.
                If Not DtHeader.Columns.Contains("ESTATUS") Then
                    DtHeader.Columns.Add("ESTATUS", GetType(String))
                End If

                If Not DtHeader.Columns.Contains("MENSAJE") Then
                    DtHeader.Columns.Add("MENSAJE", GetType(String))
                End If

                If Not DtHeader.Columns.Contains("CFDIENPRODUCCION") Then
                    DtHeader.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))
                End If

                Dim NumDocs As New List(Of Integer)

                Dim NumDocsCol As Integer = DtHeader.Columns("UUID").Ordinal
                Dim ColName As String = NumDocsCol.ToString()

                ' Read after the switch, so the production flag belongs to the project being
                ' processed. When any project is not in production, the production column is shown
                ' and the grid is grouped by it.
                Dim GConfig = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL
                Dim GeneralConfig As CLS_GeneralConfigInfo = GConfig.LoadGeneralConfiguracion()

                If Not GeneralConfig.CFDIEnProduccion Then
                    EnProduccionGridColumn.Visible = True
                    EnProduccionGridColumn.Group()
                    EnProduccionGridColumn.GroupIndex = 0
                End If

                ' For each header row: collect its distinct non-null NUM_DOC values for the detail
                ' query (10, 10, null, 12 gives [10, 12]); translate EstatusCancelacion into
                ' ESTATUS text; mark a missing issuer RFC in MENSAJE; and stamp the project's
                ' production flag.
                For Each row As DataRow In DtHeader.Rows
                    If Not IsDBNull(row.Item("NUM_DOC".ToUpper)) AndAlso
                        Not NumDocs.Contains(CInt(row.Item("NUM_DOC".ToUpper))) Then

                        NumDocs.Add(CInt(row.Item("NUM_DOC".ToUpper)))
                    End If

                    Dim EstatusSAT As String = CLS_CancelacionCFDI.GetEstatusCancelacion(row.Item("EstatusCancelacion".ToUpper))


                    row.Item("ESTATUS") = EstatusSAT


                    If String.IsNullOrWhiteSpace(row.Item("RFCEmisor".ToUpper).ToString()) Then
                        row.Item("MENSAJE") = "^ El comprobante no se encuentra en el sistema."
                    End If

                    row.Item("CFDIENPRODUCCION") = GeneralConfig.CFDIEnProduccion
                Next

                ' Merging into the empty total table copies the first project's schema; later
                ' projects add their rows under the same columns.
                DtHeaderTotal.Merge(DtHeader)

                ' Details are fetched with this project's connection, using the document numbers
                ' collected above. A Nothing result adds no details.
                Dim DtDlle As DataTable = FacturasCancelacionBAL.GetCancelacionesDetails(NumDocs)

                If Not DtDlle Is Nothing Then
                    DtDlleTotal.Merge(DtDlle)
                End If
            Next

            ' The table names are how the returned table is found below; the header table is the
            ' one bound to the grid.
            DtHeaderTotal.TableName = "Header"
            DtDlleTotal.TableName = "Details"
            DataSet.Tables.Add(DtHeaderTotal)
            DataSet.Tables.Add(DtDlleTotal)

            ' The relation links Header.UUID to Details.UUID_ with createConstraints False, so
            ' detail rows need no matching header and repeated header UUIDs are allowed.
            ' DevExpress grids present DataSet relations as detail levels, so each header row can
            ' expand to its related detail rows.
            If DtHeaderTotal.Columns.Contains("UUID") AndAlso
               DtDlleTotal.Columns.Contains("UUID_") Then
                Dim drelation = New DataRelation("FoliosConsumidos", DtHeaderTotal.Columns("UUID"), DtDlleTotal.Columns("UUID_"), False)
                DataSet.Relations.Add(drelation)
            End If

            ' Any header column the designer did not define gets a hidden grid column, so lookups
            ' by field name find it.
            For Each col As DataColumn In DataSet.Tables("Header").Columns
                If (FacturasGridView.Columns.ColumnByFieldName(col.ColumnName) Is Nothing) Then
                    Dim newcolumn As DevExpress.XtraGrid.Columns.GridColumn = New DevExpress.XtraGrid.Columns.GridColumn()
                    newcolumn.FieldName = col.ColumnName
                    newcolumn.Caption = col.Caption
                    newcolumn.Visible = False
                    FacturasGridView.Columns.Add(newcolumn)
                End If
            Next

            LoadPendientes = DataSet.Tables("Header")

        Catch ex As Exception
            Throw New Exception(String.Format("LoadPendientes: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Builds the monitor configuration. It seeds a one-project list with the company RFC and the
    ''' current project code, then replaces the whole object with the result of LoadOrSaveFromFile
    ''' for CancelacionConfig_&lt;ProjectId&gt;.xml. If that result lists one project or none, the
    ''' list is reset to the seeded entry, so single-company setups always use the current company
    ''' and project. With several projects, Attemps is forced to 0.
    ''' </summary>
    Public Sub LoadXMLConfig()
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info
        Dim FindMyCompany = New CLS_CompaniaBAL().GetCompaniaInfo()

        ' Without a company record there is no RFC to seed the configuration, so Load stops here
        ' with an error.
        If FindMyCompany Is Nothing Then
            Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        End If

        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)

        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {.RFC = FindMyCompany.Rfc, .ProjectId = CInt(PROCNASA.GLOBAL.CONFIG.ProjectCode)})

        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile($"CancelacionConfig_{ProjectId}.xml")

        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {.RFC = FindMyCompany.Rfc, .ProjectId = CInt(PROCNASA.GLOBAL.CONFIG.ProjectCode)})
        End If

        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If

    End Sub

    ''' <summary>
    ''' Points the process-wide database settings at the given project. The project is looked up
    ''' locally first and then through the license service. When found with a positive Id, all three
    ''' connection strings and their aliases are rebuilt and True is returned. A non-positive id or
    ''' an unresolved project returns False without touching the settings. Because the settings are
    ''' global, anything that reads PROCNASA.GLOBAL.CONFIG afterwards sees this project until the
    ''' next switch.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Try
            If ProjectId > 0 Then
                Dim LicenseService = New Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
                LicenseService.LicenseServiceActive()
                Dim ProjectInfo As CHK_NET.EntityObjects.CLS_ProjectInfo
                Dim ProjectBAL = New Chk_Net.BusinessLayer.CLS_Project
                ProjectInfo = ProjectBAL.GetProjectFromSys(ProjectId)

                If ProjectInfo Is Nothing Then
                    ' Falls back to the license service when the local project lookup returns
                    ' nothing.
                    ProjectInfo = LicenseService.GetProject(ProjectId)
                End If

                Dim LicenseSerial As String = String.Empty

                If Not ProjectInfo Is Nothing AndAlso
                    ProjectInfo.Id > 0 Then
                    ' Also overwrites the global ProjectCode, which CambiarConexionProyecto
                    ' compares against on later switches.
                    With PROCNASA.GLOBAL.CONFIG
                        .DbSystem = ProjectInfo.EbookDatabase
                        .DbEstuder = ProjectInfo.EstuderDatabase
                        .DbPass = ProjectInfo.PasswordDatabase
                        .ProjectName = ProjectInfo.ConfigurationName
                        .LicenseSerial = ProjectInfo.LicenseSerial
                        .LicenseObjectId = ProjectInfo.LicenseObjectId
                        .ProjectCode = ProjectInfo.Id

                        .SystemConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)
                        .EstuderConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.EstuderServer, ProjectInfo.EstuderUser, ProjectInfo.EstuderPassword, ProjectInfo.EstuderDatabase)
                        .PassConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.PasswordServer, ProjectInfo.PasswordUser, ProjectInfo.PasswordPassword, ProjectInfo.PasswordDatabase)

                        ' The CONN_STRING aliases mirror the strings just built, so both naming
                        ' sets point to the same project.
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString
                    End With

                    Return True
                End If
            End If
        Catch ex As Exception
            'Propaga el error al llamador
            Throw New Exception(String.Format("ChangeConfig99Connection: {0}", ex.Message))
        End Try

        ' Reached for a non-positive id or an unresolved project; the global settings are left
        ' unchanged.
        Return False
    End Function

    ''' <summary>
    ''' Finds the configured project for an RFC and switches to it; the first project with an equal
    ''' RFC wins. No match throws. The message blames the monitor XML when several projects are
    ''' configured and a company mismatch when only one is.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim CancelacionConfigProject = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        If Not CancelacionConfigProject Is Nothing Then
            CambiarConexionProyecto(CancelacionConfigProject.ProjectId)
        Else
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
            Else
                Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
            End If
        End If
    End Sub

    ''' <summary>
    ''' A failed switch counts as an error only when the requested project is not already the
    ''' current one. With ProjectCode "5", a request for 5 that cannot be resolved keeps the
    ''' existing connection, while a request for 6 throws.
    ''' </summary>
    Private Sub CambiarConexionProyecto(ProjectId As Integer)
        If Not ChangeConfig99Connection(ProjectId) AndAlso CStr(ProjectId) <> PROCNASA.GLOBAL.CONFIG.ProjectCode Then
            Throw New Exception(String.Format("No fue posible cambiar la conexión al proyecto {0}.", ProjectId))
        End If
    End Sub

    ''' <summary>
    ''' Wires a CLS_CancelacionCFDI with new invoice and Guardata helper instances. Every
    ''' cancellation object in this form passes through here before its first call.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim InvoiceFunctionsService = New CLS_Invoices()
        Dim Interface2Guardata = New CLS_Interface2Guardata

        CancelacionBAL.InvoiceFunctions = InvoiceFunctionsService
        CancelacionBAL.Interface2Guardata = Interface2Guardata

    End Sub

    ''' <summary>
    ''' The RFC must be present in ProjectsConfig; for an unknown RFC, Find yields Nothing and
    ''' reading ProjectId throws.
    ''' </summary>
    Private Function GetProjectId(RFC As String) As Integer
        Return CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC).ProjectId
    End Function

    ''' <summary>
    ''' Fills issuer, receiver, folio, total and name fields for the records returned by
    ''' GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso, looking each UUID up in the
    ''' source named by DataSource. Matched records are saved back; unmatched UUIDs are collected in
    ''' EnviarUUID and may be queued under Project for download. An unrecognised source name leaves
    ''' every record untouched. The method does not switch projects itself; Load and the SAT query
    ''' switch and set Project before calling it.
    ''' </summary>
    Public Sub AutoCompletarInformacionComprobantes(DataSource As String)
        Try
            Dim FacturasCancelacionBAL = New CLS_FacturasCancelacion_BAL()

            Dim dt As DataTable = Nothing

            ' dt is used only for its row count in the queueing condition at the end.
            dt = FacturasCancelacionBAL.GetCancelacionesPendientes(TipoPendiente, True)

            Dim ComprobantesSinRFCEmisor As List(Of CLS_FacturasCancelacion_Info) = FacturasCancelacionBAL.GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso()

            If Not ComprobantesSinRFCEmisor Is Nothing AndAlso
                ComprobantesSinRFCEmisor.Count > 0 Then
                Dim oEfacturaReceivedCFD = New CLS_ReceivedComprobanteBAL()
                ' Connection string of the Guardata project named in the general config. The
                ' Guardata lookup and the later book checks use it.
                Dim ProjectConnectionString As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.IdGuardataProject)
                Dim oGuardataReceivedCFD = New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL() With {
                    .ConnectionString = ProjectConnectionString
                }
                Dim BookMgr = New CLS_Book()
                ' This check runs before ConnectionString is assigned, so it uses BookMgr's
                ' default connection, while both gMaestra checks run against the project
                ' connection. AUDITANET is gated by AuditaNETBookExists, GUARDATA by
                ' ValidaNETBookExists and VALIDANET by eFacturaBookExists.
                Dim eFacturaBookExists As Boolean = BookMgr.ChkifBookExists("eFact_ReceivedCFD")
                BookMgr.ConnectionString = ProjectConnectionString
                Dim ValidaNETBookExists As Boolean = BookMgr.ChkifBookExists("gMaestra")
                Dim AuditaNETBookExists As Boolean = BookMgr.ChkifBookExists("gMaestra")


                For Each FacturaCancelacionInfo In ComprobantesSinRFCEmisor
                    ' The source name is compared upper-cased, so any letter case selects the same
                    ' branch.
                    Select Case DataSource.ToUpper()
                        Case "AUDITANET"
                            If AuditaNETBookExists Then

                                Dim gMaestraSATBAL = New CLS_gMaestraSAT_BAL()
                                Dim gMaestraSATFieldNames = New CLS_gMaestraSATFieldNames
                                Dim ReceivedCFD = gMaestraSATBAL.GetEntityObjectsByUUID(FacturaCancelacionInfo.UUID,
                                                                              New CLS_gMaestraSATFieldNames())

                                If Not ReceivedCFD Is Nothing Then
                                    ' The type code is the first letter of the source's document
                                    ' type name, upper-cased. Comprobante, book and operation ids
                                    ' are stored as 0 for documents matched here.
                                    FacturaCancelacionInfo.TipoComprobante = ReceivedCFD.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    FacturaCancelacionInfo.FechaEmision = ReceivedCFD.FechaFacturacion
                                    FacturaCancelacionInfo.RFCEmisor = ReceivedCFD.RFCEmisor
                                    FacturaCancelacionInfo.RFCReceptor = ReceivedCFD.RFCReceptor
                                    FacturaCancelacionInfo.FolioNumber = ReceivedCFD.Folio
                                    FacturaCancelacionInfo.FolioSerie = ReceivedCFD.Serie
                                    FacturaCancelacionInfo.Total = ReceivedCFD.Total
                                    FacturaCancelacionInfo.ComprobanteId = 0
                                    FacturaCancelacionInfo.ComprobanteBookId = 0
                                    FacturaCancelacionInfo.OperacionId = 0
                                    FacturaCancelacionInfo.OperacionBookId = 0
                                    FacturaCancelacionInfo.EmisorRazonSocial = ReceivedCFD.RazonSocialEmisor
                                    FacturaCancelacionInfo.ReceptorRazonSocial = ReceivedCFD.RazonSocialReceptor

                                    ' Persists the filled record through the same BAL that listed
                                    ' it.
                                    FacturasCancelacionBAL.Save(FacturaCancelacionInfo)
                                Else
                                    ' Unmatched UUIDs are appended comma-separated, for example
                                    ' "U1" and then "U1,U2".
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = FacturaCancelacionInfo.UUID.ToString
                                    Else
                                        EnviarUUID = EnviarUUID & "," & FacturaCancelacionInfo.UUID.ToString
                                    End If

                                End If
                            End If
                        Case "GUARDATA"
                            If ValidaNETBookExists Then
                                ' The Guardata lookup uses the project connection string built
                                ' above.
                                Dim ReceivedCFD = oGuardataReceivedCFD.GetEntityObjectsByUUID(FacturaCancelacionInfo.UUID, ProjectConnectionString)

                                If Not ReceivedCFD Is Nothing Then
                                    FacturaCancelacionInfo.TipoComprobante = ReceivedCFD.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    FacturaCancelacionInfo.FechaEmision = ReceivedCFD.FechaFacturacion
                                    FacturaCancelacionInfo.RFCEmisor = ReceivedCFD.RFCEmisor
                                    FacturaCancelacionInfo.RFCReceptor = ReceivedCFD.RFCReceptor
                                    FacturaCancelacionInfo.FolioNumber = ReceivedCFD.Folio
                                    FacturaCancelacionInfo.FolioSerie = ReceivedCFD.Serie
                                    FacturaCancelacionInfo.Total = ReceivedCFD.Total
                                    FacturaCancelacionInfo.ComprobanteId = 0
                                    FacturaCancelacionInfo.ComprobanteBookId = 0
                                    FacturaCancelacionInfo.OperacionId = 0
                                    FacturaCancelacionInfo.OperacionBookId = 0
                                    FacturaCancelacionInfo.EmisorRazonSocial = ReceivedCFD.RazonSocialEmisor
                                    FacturaCancelacionInfo.ReceptorRazonSocial = ReceivedCFD.RazonSocialReceptor

                                    FacturasCancelacionBAL.Save(FacturaCancelacionInfo)
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = FacturaCancelacionInfo.UUID.ToString
                                    Else
                                        EnviarUUID = EnviarUUID & "," & FacturaCancelacionInfo.UUID.ToString
                                    End If
                                End If
                            End If
                        Case "VALIDANET"
                            If eFacturaBookExists Then
                                Dim ReceivedCFD = oEfacturaReceivedCFD.GetComprobante(FacturaCancelacionInfo.UUID)

                                If Not ReceivedCFD Is Nothing Then
                                    With FacturaCancelacionInfo
                                        ' Here the type letter comes from converting the source's
                                        ' operation type to a TypeCFD value, and the real
                                        ' comprobante, book and operation ids are copied.
                                        .TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(ReceivedCFD.OperationType), TypeCFD).ToString.Substring(0, 1)
                                        .FechaEmision = ReceivedCFD.InvoiceDate
                                        .RFCEmisor = CStr(ReceivedCFD.EmisorRFC)
                                        .RFCReceptor = ReceivedCFD.ReceptorRfc
                                        .FolioNumber = ReceivedCFD.FolioNumber
                                        .FolioSerie = ReceivedCFD.FolioSeries
                                        .Total = Convert.ToDouble(ReceivedCFD.Total)
                                        .ComprobanteId = ReceivedCFD.Id
                                        .ComprobanteBookId = ReceivedCFD.ComprobanteBookId
                                        .OperacionId = ReceivedCFD.OperationId
                                        .OperacionBookId = ReceivedCFD.OperationBookId
                                        .EmisorRazonSocial = CStr(ReceivedCFD.EmisorName)
                                        .ReceptorRazonSocial = ReceivedCFD.ReceptorName
                                    End With

                                    FacturasCancelacionBAL.Save(FacturaCancelacionInfo)
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = FacturaCancelacionInfo.UUID.ToString
                                    Else
                                        EnviarUUID = EnviarUUID & "," & FacturaCancelacionInfo.UUID.ToString
                                    End If
                                End If
                            End If
                    End Select

                Next

                ' Queues the collected UUIDs under Project only when some were unmatched, ContAuto
                ' is 0 and the pending query returned rows; EnviarUUID is then cleared. Otherwise
                ' EnviarUUID keeps its contents for a later call.
                If Not String.IsNullOrEmpty(EnviarUUID) And ContAuto = 0 And dt.Rows.Count > 0 Then
                    ProjectandUUIDs.Add(Project, EnviarUUID)
                    EnviarUUID = String.Empty
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("AutoCompletarInformacionComprobantes: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text shown after "Última consulta:" as reported by the cancellation BAL; errors
    ''' are rethrown with a prefix.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Dim oCancelacionBAL = New CLS_FacturasCancelacion_BAL
            Return oCancelacionBAL.GetLastVerify()
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Answers several cancellation requests in one pass and reports through Callback instead of
    ''' touching the UI directly. Each row is read again, validated and answered at the SAT only
    ''' when its project is in CFDI production. The supplier is notified once the stored status
    ''' shows a SAT answer. A failing row gets its error in MENSAJE and the loop continues.
    ''' HIDELOADING is raised at the end in every case.
    ''' </summary>
    Private Sub RespuestaMultiple(UUIDList As List(Of String), CancelacionesPendientes As DataTable, AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)
        Try
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING"})
            Dim UUIDs As String = String.Empty

            ' Builds the quoted list for the DataTable filter and skips blank entries: {"U1", "",
            ' "U2"} gives 'U1','U2' and the filter UUID in ('U1','U2').
            For Each UUID As String In UUIDList
                If String.IsNullOrWhiteSpace(UUID) Then
                    Continue For
                End If

                If Not String.IsNullOrWhiteSpace(UUIDs) Then
                    UUIDs += ","
                End If

                UUIDs += String.Format("'{0}'", UUID)
            Next

            ' Select returns the matching rows sorted by RFCRECEPTOR, which keeps each receiver's
            ' rows together for the switch check below.
            Dim DataRows As DataRow() = CancelacionesPendientes.Select(String.Format("UUID in ({0})", UUIDs), "RFCReceptor".ToUpper)
            Dim CurRFCReceptor As String = String.Empty
            Dim LastRFCReceptor As String = String.Empty
            Dim GeneralConfig As CLS_GeneralConfigInfo = Nothing
            Dim ComprobanteBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim Supplier As CLS_SupplierBAL = Nothing
            Dim CancelacionCFDI As CLS_CancelacionCFDI = Nothing
            Dim SupplierEmail As String
            Dim SupplierEmails As New Dictionary(Of String, String)
            Dim ProcessedComprobantes As Integer = 0

            For index As Integer = 0 To DataRows.Length - 1
                Dim DataRow = DataRows(index)
                Try
                    ' Percentage complete after this row: the first of 4 rows gives 100*1/4 = 25,
                    ' and the last gives 100.
                    Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Procesando {0} de {1}", index + 1, DataRows.Count), .IntValue = ((100 * (index + 1)) / Math.Max(1, DataRows.Length))})

                    CurRFCReceptor = DataRow.Item("RFCReceptor".ToUpper).ToString

                    ' Because rows arrive sorted by receiver RFC, each RFC causes one connection
                    ' switch, one new set of BAL and cancellation objects, and one read of the
                    ' project's general configuration. A failed switch throws inside the row Try,
                    ' so only that row is marked, and the next row with the same RFC retries the
                    ' switch.
                    If CurRFCReceptor <> LastRFCReceptor Then
                        ChangeConfig99ConnectionByRFC(CurRFCReceptor)
                        Dim ComprobanteBusiness = New CLS_ComprobanteBAL()
                        ComprobanteBAL = New CLS_FacturasCancelacion_BAL
                        Supplier = New CLS_SupplierBAL
                        CancelacionCFDI = New CLS_CancelacionCFDI()
                        InstanceCancelacionCFDI(CancelacionCFDI)
                        Dim gMaestraObservacionesBAL = New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraObservaciones_BAL()
                        GeneralConfig = (New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL()).LoadGeneralConfiguracion()
                        LastRFCReceptor = CurRFCReceptor
                    End If

                    ' The status is read from the database rather than taken from the grid, so a
                    ' request answered elsewhere since the grid loaded fails the pending check.
                    Dim FacturasCancelacionInfo As CLS_FacturasCancelacion_Info = ComprobanteBAL.GetCancelacionInfo(DataRow.Item("UUID".ToUpper).ToString)

                    If FacturasCancelacionInfo Is Nothing Then
                        Throw New Exception("No se encontró el comprobante.")
                    End If

                    If FacturasCancelacionInfo.EstatusCancelacion <>
                        CLS_ComprobanteInfo.eEstatusCancelacion.PendienteRespuestaDeCliente Then
                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    End If

                    If String.IsNullOrWhiteSpace(FacturasCancelacionInfo.RFCEmisor) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")
                    End If

                    Dim WarningMessage As String = String.Empty

                    ' In a non-production project nothing is sent to the SAT; the row instead gets
                    ' a test-completed note. The reason passed to the SAT is empty in both
                    ' branches.
                    If AceptarCancelacion Then
                        If Not GeneralConfig Is Nothing AndAlso GeneralConfig.CFDIEnProduccion Then
                            CancelacionCFDI.AceptarCancelacion(FacturasCancelacionInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(WarningMessage) Then
                                WarningMessage += ", "
                            End If

                            WarningMessage += String.Format("Prueba de Aceptación Completa.")
                        End If
                    Else
                        If Not GeneralConfig Is Nothing AndAlso GeneralConfig.CFDIEnProduccion Then
                            CancelacionCFDI.RechazarCancelacion(FacturasCancelacionInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(WarningMessage) Then
                                WarningMessage += ", "
                            End If

                            WarningMessage += String.Format("Prueba de Rechazo Completa.")
                        End If
                    End If

                    ' Counted before notification, so a row whose notification fails still counts
                    ' as processed, and a test-marked row counts too.
                    ProcessedComprobantes += 1
                    ' The record is read once more after answering, so the notification and the
                    ' UPDATEROW step use the stored status. Only a SAT accepted or rejected status
                    ' leads to a notification.
                    FacturasCancelacionInfo = ComprobanteBAL.GetCancelacionInfo(FacturasCancelacionInfo.UUID)
                    If FacturasCancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoSATAceptado OrElse
                            FacturasCancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoSATRechazado Then
                        Try
                            ' Recipient priority: the caller's CorreoProveedor when exactly one
                            ' row is processed, then an email already cached for this issuer RFC,
                            ' then the supplier record, whose non-blank email is cached for later
                            ' rows. Lookup errors leave the email as it was.
                            If DataRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                FacturasCancelacionInfo.EmailEmisor = CorreoProveedor
                            ElseIf SupplierEmails.ContainsKey(FacturasCancelacionInfo.RFCEmisor) Then
                                FacturasCancelacionInfo.EmailEmisor = SupplierEmails.Item(FacturasCancelacionInfo.RFCEmisor)
                            Else
                                Dim SupplierInfo = Supplier.GetEntityObjectByRfc(FacturasCancelacionInfo.RFCEmisor)
                                If Not SupplierInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(SupplierInfo.Email) Then
                                    SupplierEmails.Add(FacturasCancelacionInfo.RFCEmisor, SupplierInfo.Email)
                                    FacturasCancelacionInfo.EmailEmisor = SupplierEmails.Item(FacturasCancelacionInfo.RFCEmisor)
                                End If
                            End If
                        Catch
                        End Try
                        Try
                            ' The admin email is appended after a ";" separator, which is added
                            ' only when a supplier address is already present.
                            If Not CancelacionConfigInfo Is Nothing AndAlso
                                Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                If Not String.IsNullOrWhiteSpace(FacturasCancelacionInfo.EmailEmisor) Then
                                    FacturasCancelacionInfo.EmailEmisor += ";"
                                End If
                                FacturasCancelacionInfo.EmailEmisor += CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch
                        End Try

                        Try
                            Dim Motivo2 As String
                            FacturasCancelacionInfo.EmailEmisor = FacturasCancelacionInfo.EmailEmisor
                            ' A custom Motivo is used only for a single-row batch; larger batches
                            ' send the default accepted or rejected text.
                            If DataRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                Motivo2 = Motivo
                            Else
                                Motivo2 = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")
                            End If
                            ' The second argument is True for a rejection, as in the single-row
                            ' handlers.
                            CancelacionCFDI.NotificarRespuestaAProveedor(FacturasCancelacionInfo, Not AceptarCancelacion, Motivo2)
                        Catch ex As Exception
                            If Not String.IsNullOrWhiteSpace(WarningMessage) Then
                                WarningMessage += ", "
                            End If
                            WarningMessage += String.Format("No fue posible notificar al proveedor: {0}", ex.Message)
                        End Try
                    End If

                    ' Sends the final status code and any warnings to the UI, which updates the
                    ' row's status code, ESTATUS text and MENSAJE.
                    Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .Obj = DataRow, .StrValue = WarningMessage, .IntValue = FacturasCancelacionInfo.EstatusCancelacion})
                Catch ex As Exception
                    ' On a per-row failure only MENSAJE is updated, and the loop moves on to the
                    ' next row.
                    Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "SETROWMESSAGE", .Obj = DataRow, .StrValue = ex.Message})
                End Try
            Next

            ' Reports answered rows out of matched rows, for example "Respondidos 3 de 4" when one
            ' row failed validation.
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS", .MssgGral = "Proceso finalizado", .MssgDet = String.Format("Respondidos {0} de {1}", ProcessedComprobantes, DataRows.Count), .IntValue = 100})

            Threading.Thread.Sleep(500)

            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .StrValue = String.Format("Proceso finalizado.{0}Respondidos {1} de {2}", vbCrLf, ProcessedComprobantes, DataRows.Count)})
        Catch ex As Exception
            ' Failures outside the per-row Try, such as building or running the Select filter, are
            ' reported as a single ERROR step.
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .StrValue = String.Format("RespuestaMultiple: {0}", ex.Message)})
        Finally
            ' Raised even after an ERROR, so the splash closes and the callback restores
            ' bEnableEvents.
            Callback.FireEvent(New PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the project of the receiver RFC before looking up the supplier. Any failure,
    ''' including an unknown RFC, returns Nothing instead of throwing, whereas the single-argument
    ''' overload returns an empty string.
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
    ''' Looks up the supplier by issuer RFC and returns its email. A missing supplier, a blank email
    ''' or a lookup error all give String.Empty.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String) As String
        Try
            Dim Supplier As New CLS_SupplierBAL
            Dim SupplierInfo As CLS_SupplierInfo = Supplier.GetEntityObjectByRfc(RFCEmisor)

            If Not SupplierInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(SupplierInfo.Email) Then
                Return SupplierInfo.Email
            End If
        Catch
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Runs AuditaNET.exe hidden to download the given comma-separated UUIDs for one project, and
    ''' blocks until it exits while a marquee splash is shown. It acts only when the configured data
    ''' source is AuditaNET. Errors appear in a message box and are not rethrown, so the caller's
    ''' loop goes on to the next project.
    ''' </summary>
    Private Function EnviarUUIDAuditaNEt(ProjectID As String, UUIDS As String)

        Try
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then


                SplashDownloadUUID = New PROCNASA.Controls.CTRL_LoadingSplash(Me, PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Marquee, DevExpress.Utils.HorzAlignment.Center)

                SplashDownloadUUID.Show("Espere un momento", "Procesando...")

                SplashDownloadUUID.Show("Espere un momento", "Descargando Comprobantes.....")

                Dim ArgumentosDescargaAutoUUID As String
                ' Arguments: the current user's login and password, each quoted, then the fixed
                ' token ANED, the project id and the UUID list. For project 7 and "U1,U2" the line
                ' ends in ANED 7 U1,U2. The UUID list is not quoted, so it must contain no spaces
                ' to stay a single argument.
                ArgumentosDescargaAutoUUID = (String.Format("""{0}"" ""{1}"" {2} {3} {4}",
                                       PROCNASA.GLOBAL.gUsuario.Login,
                                       PROCNASA.GLOBAL.gUsuario.Password, "ANED", CStr(ProjectID),
                                       UUIDS))

                ' Clears EnviarUUID, so UUIDs collected before this download are not carried into
                ' a later round.
                EnviarUUID = String.Empty
                Dim DescargaProcess = New Process()
                ' The executable is expected in the application's startup folder; it runs with the
                ' process's current directory as working directory.
                DescargaProcess.StartInfo.FileName = String.Format("{0}\{1}", Application.StartupPath, "AuditaNET.exe")
                DescargaProcess.StartInfo.Arguments = ArgumentosDescargaAutoUUID
                DescargaProcess.StartInfo.WorkingDirectory = Environment.CurrentDirectory
                DescargaProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden

                DescargaProcess.Start()
                ' WaitForExit blocks the UI thread, so the ActualizarTabla that callers run after
                ' the downloads starts only when every download has finished.
                DescargaProcess.WaitForExit()
                SplashDownloadUUID.Show("Espere un momento", "Descarga Finalizada....")

                SplashDownloadUUID.Hide()

            End If
        Catch ex As Exception
            If Not SplashDownloadUUID Is Nothing Then
                SplashDownloadUUID.Hide()
            End If
            MessageBox.Show(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message), "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the grid from scratch: refreshes the last-query label, reruns autocompletion in the
    ''' supplier view, rebinds the grid, rebuilds the UUID dictionary as Load does and restores the
    ''' saved layout. It does no project switch of its own, so autocompletion here uses whichever
    ''' project the last loop left active. Callers set ContAuto to 1 first, so no new download round
    ''' can be queued. Finally restores the cursor and bEnableEvents.
    ''' </summary>
    Private Function ActualizarTabla()
        Try
            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

            If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosAProveedores Then
                Dim CancelacionCFDI = New CLS_CancelacionCFDI()
                InstanceCancelacionCFDI(CancelacionCFDI)
                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                    CancelacionCFDI.AutoCompletarInformacionComprobantes()
                Else
                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                End If
            End If
            ' Clearing the dictionary sends LoadPendientes back from the UUID-list reload to the
            ' full in-process pending query.
            LoadedUUIDsDictionary.Clear()
            FacturasGridControl.DataSource = LoadPendientes(True)

            If Not FacturasGridControl.DataSource Is Nothing Then
                Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                If Not dt Is Nothing Then
                    ' Same keying as in Load: RFCEmisor in the customer view and RFCReceptor
                    ' otherwise, skipping null or blank UUIDs.
                    For Each dr As DataRow In dt.Rows
                        Dim RFCEmisorOrRFCReceptor As String = dr.Item(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CanceladosPorLosClientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)).ToString()
                        Dim UUID As String = dr.Item("UUID".ToUpper).ToString()

                        If Not IsDBNull(dr.Item("UUID".ToUpper)) AndAlso
                            Not String.IsNullOrWhiteSpace(dr.Item("UUID".ToUpper)) Then
                            If LoadedUUIDsDictionary.ContainsKey(RFCEmisorOrRFCReceptor) Then
                                LoadedUUIDsDictionary(RFCEmisorOrRFCReceptor).Add(UUID)
                            Else
                                LoadedUUIDsDictionary.Add(RFCEmisorOrRFCReceptor, New List(Of String) From {UUID})
                            End If
                        End If
                    Next
                End If
            End If

            Try
                Dim eFacturasGridControl = New CLS_xtraGridControl()
                eFacturasGridControl.RestoreDevexpressLayout(Me.Name, TipoPendiente, FacturasGridView)
            Catch
            End Try

        Catch ex As Exception
            MessageBox.Show(String.Format("xCNP110011_Load: {0}", ex.Message), "Información",
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Function

#End Region

End Class
