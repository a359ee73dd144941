' Lists invoice cancellations that are still waiting for an answer and lets the user query their
' status with the SAT, view the PDF, XML or cancellation acknowledgement, and accept or reject a
' single one. Company projects come from a per-project XML configuration. Before each
' business-layer call the form calls ChangeConfig99Connection, which rewrites the global CONFIG
' connection settings, so every later call depends on which project was switched to last.
' LoadPendientes merges each project's rows into one header table with a detail relation and binds
' it to the grid. LoadedUUIDsDictionary, filled during Load and the SAT query, limits later
' reloads to known UUIDs. TipoPendiente must be set before the form loads, because it selects
' captions, grouping, RFC columns and queries.
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports DevExpress.XtraSplashScreen
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX.MINETRA.Satelites.Facturak

Public Class PendingCancellationsForm2
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Propiedades"

    ''' <summary>
    ''' Maps an RFC to the UUIDs shown for it. Load keys it by the emitter RFC (Clientes) or the
    ''' receiver RFC (Proveedores) read from grid rows. The SAT query adds keys by project RFC.
    ''' While it is empty, LoadPendientes loads every pending cancellation. Once it has entries,
    ''' LoadPendientes loads only the listed UUIDs of each project whose RFC is a key.
    ''' </summary>
    Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Read once when the form is built, before ChangeConfig99Connection can overwrite
    ''' CONFIG.ProjectCode. The configuration file name in LoadXMLConfig therefore always uses the
    ''' project that was active when the form was created.
    ''' </summary>
    Private ProjectId As String = CONFIG.ProjectCode

    ''' <summary>
    ''' Nothing until LoadXMLConfig runs in Load. LoadPendientes, ChangeConfig99ConnectionByRFC and
    ''' every handler loop over its ProjectsConfig, so calling them before a successful Load throws.
    ''' </summary>
    Private CancelacionConfigInfo As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CLS_CancelacionConfig_Info
    ''' <summary>
    ''' Created in Load and wired to callback_GralCallBack. RespuestaMultiple reports progress, row
    ''' updates and the final result only through FireEvent on this object.
    ''' </summary>
    Private Callback As CLS_BackgroundCallBack
    ''' <summary>
    ''' Progress-bar splash driven only by the SHOWLOADING, PROGRESS and HIDELOADING callback steps.
    ''' It is separate from the SplashScreenManager wait forms that the toolbar handlers create.
    ''' </summary>
    Private LoadingSplash As CTRL_LoadingSplash

    'get and set que tipo de proceso se realizará
    Public Property TipoPendiente As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion
#End Region

#Region "Constructores"

    ''' <summary>
    ''' Upper-cases and trims every designer field name, including summary items and the preview
    ''' field. They then match the upper-case keys used throughout, such as "UUID".ToUpper in
    ''' GetRowCellValue and the ColumnByFieldName check in LoadPendientes.
    ''' </summary>
    Public Sub New()
        ' Llamada necesaria para el Diseñador.
        InitializeComponent()

        ' Modificar los campos a mayusculas
        For Each LCol As GridColumn In FacturasGridView.Columns
            LCol.FieldName = LCol.FieldName.ToUpper.Trim
            For Each CustomSummary As GridColumnSummaryItem In LCol.Summary
                CustomSummary.FieldName = CustomSummary.FieldName.ToUpper.Trim
            Next
        Next
        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper
    End Sub

    ''' <summary>
    ''' Load order matters. It reads the configuration, builds the caption and grouping, computes
    ''' the last-query date, auto-completes data for Proveedores, loads in-process rows, seeds
    ''' LoadedUUIDsDictionary from them and finally restores the saved grid layout. Any exception
    ''' stops the remaining steps and only shows a warning, so the form stays open with whatever was
    ''' set so far.
    ''' </summary>
    Private Sub PendingCancellationsForm2_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' bEnableEvents is a reentry flag shared by every handler here. It is cleared while a
        ' handler runs and restored in Finally, so a second click during work is ignored.
        If Not bEnableEvents Then
            Exit Sub
        End If

        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Try
            FormNameBarStaticItem.Caption = Me.Name

            LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.ProgressBar, DevExpress.Utils.HorzAlignment.Center)
            Callback = New CLS_BackgroundCallBack
            AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack

            ' Throws when no company is configured. The outer Catch then shows the message and
            ' none of the steps below run.
            LoadXMLConfig()
            ' One configured project adds its RFC in brackets to the title, and several add
            ' "[MULTIEMPRESA]". After LoadXMLConfig succeeds there is always at least one project,
            ' so the zero case does not occur.
            If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
                If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                    Me.Text = Me.Text & String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig(0).RFC)
                ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                    Me.Text = Me.Text & "[MULTIEMPRESA]"
                End If
            End If

            ' Clientes rows are grouped by the emitter RFC. Proveedores rows are grouped by the
            ' receiver RFC, and the acknowledgement XML button is hidden for them. Any other value
            ' keeps the designer caption and grouping.
            Select Case TipoPendiente
                Case LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes
                    Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                    RFCEmisorGridColumn.GroupIndex = 0
                    RFCEmisorGridColumn.Group()
                Case LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedores
                    Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                    RFCReceptorGridColumn.GroupIndex = 0
                    RFCReceptorGridColumn.Group()
                    Me.VerAcuseXmlBarButtonItem.Visibility = BarItemVisibility.Never
            End Select

            'Obtener la fecha de la última consulta
            Dim LastVerify As String = "1/01/01 00:00 AM"
            ' Keeps the latest last-query date across all projects. The seed string is the lowest
            ' starting point. CDate parses with the current culture, and CStr(CDate(...))
            ' re-formats the winner the same way. If no project returns a value, the label shows
            ' the seed text unchanged.
            For Each ProjectConfigItem As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                ' The Boolean result is ignored. If the switch fails, GetLastVerify reads from the
                ' previously active project's database.
                ChangeConfig99Connection(ProjectConfigItem.ProjectId)
                Dim ProjectLastVerify As String = GetLastVerify()
                ' Only Nothing is skipped. A non-date string would make CDate throw and end Load
                ' in the outer Catch.
                If Not IsNothing(ProjectLastVerify) AndAlso CDate(LastVerify) < CDate(ProjectLastVerify) Then
                    LastVerify = CStr(CDate(ProjectLastVerify))
                End If
            Next
            LabelControlConsulta.Text = "Última consulta: " & LastVerify

            ' The accept/reject ribbon group is shown for every type except Clientes.
            Me.RespuestaRibbonPageGroup.Visible = (TipoPendiente <> LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes)

            ' For Proveedores, each project first fills in missing emitter data for pending
            ' answers. With no DataSource configured it uses the business layer's own routine.
            ' Otherwise it uses AutoCompletarInformacionComprobantes in this form with the
            ' configured source name.
            For Each ProjectConfigItem As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(ProjectConfigItem.ProjectId)
                If TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedores Then
                    Dim CancelacionBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionBAL)
                    If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                        CancelacionBAL.AutoCompletarInformacionComprobantes()
                    Else
                        AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                    End If
                End If
            Next

            ' LoadedUUIDsDictionary is still empty here, so LoadPendientes takes its
            ' load-everything branch, and True limits it to cancellations in process.
            FacturasGridControl.DataSource = LoadPendientes(True)

            ' The DataSource is a DataTable, so the TryCast normally succeeds; any other type
            ' skips the seeding.
            If FacturasGridControl.DataSource IsNot Nothing Then
                'En este punto es probable que se hayan cargado las cancelaciones ya en proceso, las cachamos para solo pasarlas como filto a la hora de la consulta
                Dim PendientesTable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                If PendientesTable IsNot Nothing Then
                    For Each Row As DataRow In PendientesTable.Rows
                        ' The key column depends on the type: RFCEMISOR for Clientes, RFCRECEPTOR
                        ' for Proveedores. A DBNull RFC becomes the key "".
                        Dim RFCEmisor As String = Row(If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)).ToString
                        Dim UUID As String = Row("UUID".ToUpper).ToString
                        ' Rows whose UUID is DBNull or blank are not recorded. A UUID appearing in
                        ' two rows is added twice, because no Contains check is made here.
                        If Not IsDBNull(Row("UUID".ToUpper)) AndAlso Not String.IsNullOrWhiteSpace(CStr(Row("UUID".ToUpper))) Then
                            If LoadedUUIDsDictionary.ContainsKey(RFCEmisor) Then
                                LoadedUUIDsDictionary(RFCEmisor).Add(UUID)
                            Else
                                LoadedUUIDsDictionary.Add(RFCEmisor, New List(Of String) From {UUID})
                            End If
                        End If
                    Next
                End If
            End If

            Try
                Dim DevXtraGridService As New CLS_xtraGridControl
                ' The layout key is the form name plus the numeric TipoPendiente, for example "0"
                ' or "1", so each type keeps its own layout. The same key is used when FormClosing
                ' saves it. Restore failures are ignored.
                DevXtraGridService.RestoreDevexpressLayout(Me.Name, CStr(CInt(TipoPendiente)), FacturasGridView)
            Catch
            End Try

        Catch ex As Exception
            MessageBox.Show($"{NameOf(PendingCancellationsForm2_Load)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

#End Region

#Region "Barra de herramientas"

    ''' <summary>
    ''' Asks the SAT for responses to pending cancellations in every configured project, records the
    ''' UUIDs the business layer reports, reloads the grid and refreshes the last-query label.
    ''' Clientes needs a selection of in-process rows; Proveedores queries everything.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        If Not bEnableEvents Then
            Exit Sub
        End If

        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        ' One wait form per click. Every exit path, including the early Exit Sub lines, reaches
        ' Finally, which closes it if it is visible.
        Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Try
            Dim UUIDsDictionry As New Dictionary(Of String, List(Of String))

            ' Only Clientes builds a per-RFC list of selected UUIDs. For Proveedores the
            ' dictionary stays empty and each project's query runs without it.
            If TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes Then
                Dim PendientesTable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                If PendientesTable Is Nothing OrElse PendientesTable.Rows.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' Holds grid row handles rather than database ids. Group rows are excluded, so a
                ' selection made only of group headers counts as nothing selected.
                Dim SelectedIds As New List(Of Integer)
                Dim RowHandles() As Integer = FacturasGridView.GetSelectedRows()
                For Each RowHandle As Integer In RowHandles

                    If Not FacturasGridView.IsGroupRow(RowHandle) Then
                        SelectedIds.Add(RowHandle)
                    End If
                Next
                If SelectedIds.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                'Validar que no este ya cancelada
                For Each SelectedId As Integer In SelectedIds
                    ' A single selected row that is not enPROCESO_CANCELACION aborts the whole
                    ' query after a message. A DBNull status makes CInt throw into the outer
                    ' Catch.
                    Dim EstatusCancelacion As Integer = CInt(FacturasGridView.GetRowCellValue(SelectedId, "EstatusCancelacion".ToUpper))
                    Dim Serie As String = CStr(FacturasGridView.GetRowCellValue(SelectedId, "FolioSerie".ToUpper))
                    Dim Numero As String = CStr(FacturasGridView.GetRowCellValue(SelectedId, "FolioNumber".ToUpper))
                    Dim RFCEmisor As String = CStr(FacturasGridView.GetRowCellValue(SelectedId, "RFCEmisor".ToUpper))

                    If EstatusCancelacion <> LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.enPROCESO_CANCELACION Then
                        MessageBox.Show($"El comprobante [Serie: {Serie}] [Folio: {Numero}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    Dim UUID As String = FacturasGridView.GetRowCellValue(SelectedId, "UUID".ToUpper).ToString
                    ' Groups the selected UUIDs by the emitter RFC, so the loop below can look
                    ' them up by each project's RFC. Example: two selected rows with emitter X and
                    ' one with emitter Y give {X: [u1, u2], Y: [u3]}.
                    If UUIDsDictionry.ContainsKey(RFCEmisor) Then
                        UUIDsDictionry(RFCEmisor).Add(UUID)
                    Else
                        UUIDsDictionry.Add(RFCEmisor, New List(Of String) From {UUID})
                    End If
                Next
            End If

            ' Declining leaves through Finally before the wait form is ever shown.
            If MessageBox.Show($"¿Consultar las cancelaciones pendientes en el SAT?{vbCrLf}Advertencia!, este proceso puede consumir Folios.", "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Exit Sub
            End If

            SplashScreenManager.ShowWaitForm()
            SplashScreenManager.SetWaitFormCaption("Espere un momento...")
            SplashScreenManager.SetWaitFormDescription("Consultando en el SAT.")
            SetProgramMessage("Consultando...")

            ' A single list is passed to the query of every project.
            Dim LoadedUUIDs As New List(Of String)
            For Each ProjectItem As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                ' Each project's business object is created after the switch, so it works against
                ' that project's connection.
                ChangeConfig99Connection(ProjectItem.ProjectId)
                Dim CancelacionBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
                InstanceCancelacionCFDI(CancelacionBAL)

                Select Case TipoPendiente
                    Case LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes
                        ' A configured project RFC with no selected row is skipped.
                        If UUIDsDictionry.ContainsKey(ProjectItem.RFC) Then
                            ' A project whose RFC has no selected rows is not queried at all.
                            CancelacionBAL.ConsultarRespuestasPendientesDeClientes(0, LoadedUUIDs, UUIDsDictionry(ProjectItem.RFC), True, Nothing)
                        End If
                    Case LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedores
                        ' After the supplier query, missing emitter data is filled in again, so
                        ' newly found answers get their folio and RFC details before the reload.
                        CancelacionBAL.ConsultarRespuestasPendientesAProveedores(LoadedUUIDs, True)
                        'Completar la información del comprobante
                        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            CancelacionBAL.AutoCompletarInformacionComprobantes()
                        Else
                            AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If
                End Select
                ' Merges the UUIDs the business layer just consulted into LoadedUUIDsDictionary
                ' under the project RFC, skipping ones already present. The reload below then
                ' shows these new rows together with the ones seeded at load time.
                If CancelacionBAL.LastConsultedUUIDs IsNot Nothing Then
                    For Each UUID As String In CancelacionBAL.LastConsultedUUIDs
                        If LoadedUUIDsDictionary.ContainsKey(ProjectItem.RFC) Then
                            If Not LoadedUUIDsDictionary(ProjectItem.RFC).Contains(UUID) Then
                                LoadedUUIDsDictionary(ProjectItem.RFC).Add(UUID)
                            End If
                        Else
                            LoadedUUIDsDictionary.Add(ProjectItem.RFC, New List(Of String) From {UUID})
                        End If
                    Next
                End If
            Next

            'Cargar todos los pendientes para refrescar la base de datos que es la fuente principal
            FacturasGridControl.DataSource = LoadPendientes(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedores)
            ' Once the dictionary has entries, LoadPendientes uses its UUID-list branch and
            ' ignores the OnlyInProcess flag passed above. The flag matters only when nothing has
            ' been recorded yet.
            FacturasGridView.BestFitColumns()

            'Obtener la fecha de la última consulta
            Dim LastVerify As String = "1/01/01 00:00 AM"
            ' Same latest-date computation as in Load, repeated because the SAT query can change
            ' each project's last-query value.
            For Each ProjectConfigItem As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(ProjectConfigItem.ProjectId)
                Dim ProjectLastVerify As String = GetLastVerify()
                If Not IsNothing(ProjectLastVerify) AndAlso CDate(LastVerify) < CDate(ProjectLastVerify) Then
                    LastVerify = CStr(CDate(ProjectLastVerify))
                End If
            Next
            LabelControlConsulta.Text = "Última consulta: " & LastVerify

            ' Closed before the success message so the dialog is not covered by the wait form.
            If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()

            MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' Calling CloseWaitForm only when IsSplashFormVisible is true makes the repeated
            ' closes in Catch and Finally harmless.
            If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Opens the printable format of exactly one selected non-group row. Validation runs before the
    ''' wait form is shown, and the wait form is closed before the viewer opens.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SetProgramMessage("Intentando visualizar la factura...")
                'Obtener el ComprobanteInfo
                Dim SelectedIds As New List(Of Integer)
                Dim RowHandles() As Integer = FacturasGridView.GetSelectedRows()
                For Each SelectedRowHandle As Integer In RowHandles
                    If Not FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        SelectedIds.Add(SelectedRowHandle)
                    End If
                Next
                If SelectedIds.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedIds.Count > 1 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                SplashScreenManager.ShowWaitForm()
                SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager.SetWaitFormDescription("Cargando Formato...")

                Dim RowHandle As Integer = SelectedIds.First
                Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, "UUID".ToUpper))
                Dim ComprobanteBookId As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, "ComprobanteBookId".ToUpper))
                ' The RFC that picks the project comes from the emitter column for Clientes and
                ' the receiver column for Proveedores. That matches how projects are keyed in the
                ' configuration for each type.
                Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))

                ' Throws when the RFC matches no configured project. The Catch turns that into a
                ' warning prefixed with the handler name.
                ChangeConfig99ConnectionByRFC(RFC)
                ' Read after the switch, so IdGuardataProject belongs to the selected row's
                ' project.
                Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                Dim execProjects As New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject}}
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                ' The module argument is eFacturas for Clientes and AuditaNet for Proveedores; the
                ' Guardata project id is passed alongside it. The book id column is converted with
                ' CStr and then CInt, so a DBNull or non-numeric value throws into the Catch.
                CancelaNET.MOD_Funciones.VerFormato(execProjects, UUID, CInt(ComprobanteBookId), If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, MOD_Funciones.eCFDModules.eFacturas, MOD_Funciones.eCFDModules.AuditaNet), True)
            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                MessageBox.Show($"{NameOf(VerPDFBarButtonItem_ItemClick)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                SetProgramMessage(String.Empty)
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads the selected comprobante's XML and shows it in a modal viewer. Unlike the PDF handler,
    ''' the wait form is shown first, and each validation failure closes it before its message.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SplashScreenManager.ShowWaitForm()
                SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager.SetWaitFormDescription("Cargando Xml del comprobante...")
                SetProgramMessage("Cargando Xml...")
                'Obtener el ComprobanteInfo
                Dim SelectedIds As New List(Of Integer)
                Dim RowHandles() As Integer = FacturasGridView.GetSelectedRows()
                For Each SelectedRowHandle As Integer In RowHandles
                    If Not FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        SelectedIds.Add(SelectedRowHandle)
                    End If
                Next
                If SelectedIds.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedIds.Count > 1 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim RowHandle As Integer = SelectedIds.First
                Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
                Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, "UUID".ToUpper))
                Dim ComprobanteBookId As Integer = CInt(FacturasGridView.GetRowCellValue(RowHandle, "ComprobanteBookId".ToUpper))

                ChangeConfig99ConnectionByRFC(RFC)
                Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                ' Same module and Guardata project selection as the PDF handler, but the XML text
                ' is returned instead of being displayed.
                Dim documentXml As String = CancelaNET.MOD_Funciones.GetXml(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject}}, UUID, ComprobanteBookId, If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, MOD_Funciones.eCFDModules.eFacturas, MOD_Funciones.eCFDModules.AuditaNet), True)
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()

                ' The viewer receives a CLS_ComprobanteInfo with only CFDXML set and is shown
                ' modally over this form.
                Dim tmfrm As Form = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo() With {.CFDXML = documentXml})
                tmfrm.StartPosition = FormStartPosition.CenterParent
                tmfrm.ShowDialog()

            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                MessageBox.Show($"{NameOf(VerXmlBarButtonItem_ItemClick)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the cancellation acknowledgement XML of one selected row. The button is hidden for
    ''' Proveedores in Load, so in practice this runs for Clientes.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SplashScreenManager.ShowWaitForm()
                SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager.SetWaitFormDescription("Cargando Acuse Xml...")
                SetProgramMessage("Cargando Acuse Xml")
                'Obtener el ComprobanteInfo
                Dim SelectedIds As New List(Of Integer)
                Dim RowHandles() As Integer = FacturasGridView.GetSelectedRows()
                For Each SelectedRowHandle As Integer In RowHandles
                    If Not FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        SelectedIds.Add(SelectedRowHandle)
                    End If
                Next
                If SelectedIds.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedIds.Count > 1 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                Dim RowHandle As Integer = SelectedIds.First
                Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
                Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, "UUID".ToUpper))
                Dim ComprobanteBookId As Integer = CInt(FacturasGridView.GetRowCellValue(RowHandle, "ComprobanteBookId".ToUpper))

                ChangeConfig99ConnectionByRFC(RFC)
                Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                ' Differs from the XML handler only in fetching the acknowledgement through
                ' GetAcuseCancelado.
                Dim documentXml As String = CancelaNET.MOD_Funciones.GetAcuseCancelado(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject}}, UUID, ComprobanteBookId, If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, MOD_Funciones.eCFDModules.eFacturas, MOD_Funciones.eCFDModules.AuditaNet), True)
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()

                Dim tmfrm As Form = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo() With {.CFDXML = documentXml})
                tmfrm.StartPosition = FormStartPosition.CenterParent
                tmfrm.ShowDialog()


            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                MessageBox.Show($"{NameOf(VerAcuseXmlBarButtonItem_ItemClick)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Accepts the cancellation of one selected comprobante. The order is: switch to its project,
    ''' re-read its current state from the database, confirm with the user (who can edit the e-mail
    ''' and comments), send the acceptance, notify the supplier and reload the grid.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SetProgramMessage("Aceptación cancelación")

                'Obtener el ComprobanteInfo
                Dim SelectedIds As New List(Of Integer)
                Dim RowHandles() As Integer = FacturasGridView.GetSelectedRows()
                For Each SelectedRowHandle As Integer In RowHandles
                    If Not FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        SelectedIds.Add(SelectedRowHandle)
                    End If
                Next
                If SelectedIds.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedIds.Count > 1 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim RowHandle As Integer = SelectedIds.First
                ' The configuration must list a project with this RFC, or
                ' ChangeConfig99ConnectionByRFC throws into the outer Catch.
                Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
                ChangeConfig99ConnectionByRFC(RFC)
                Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                Dim ComprobanteBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL
                Dim FacturasCancelacionBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                Dim ComprobanteInfo As New LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info
                ' The record is re-read by UUID from the switched database instead of trusting the
                ' grid, which may show an older state.
                ComprobanteInfo = FacturasCancelacionBAL.GetCancelacionInfo(FacturasGridView.GetRowCellValue(SelectedIds(0), "UUID".ToUpper).ToString)
                If ComprobanteInfo Is Nothing Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' Stops with a message unless the stored status is still enPROCESO_CANCELACION,
                ' for example when the cancellation was already answered from another session or
                ' by RespuestaMultiple.
                If ComprobanteInfo.EstatusCancelacion <> LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.enPROCESO_CANCELACION Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show($"El comprobante [Serie: {ComprobanteInfo.FolioSerie}] [Folio: {ComprobanteInfo.FolioNumber}] [Proveedor: {ComprobanteInfo.RFCEmisor}] ya ha sido respondido o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' A blank emitter RFC means the auto-completion step found no matching
                ' comprobante. The same condition colours the row salmon in
                ' FacturasGridView_RowStyle.
                If String.IsNullOrWhiteSpace(ComprobanteInfo.RFCEmisor) Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show($"El comprobante [UUID: {ComprobanteInfo.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()

                ' A DBNull cell converts to "" here, which sends it to the supplier lookup on the
                ' next line.
                Dim EmailEmisor As String = FacturasGridView.GetRowCellValue(RowHandle, "EmailEmisor".ToUpper).ToString

                ' LoadSupplierEmail reads the supplier catalogue of the project switched to above
                ' and returns "" when nothing is found. The dialog then opens with an empty
                ' address.
                If String.IsNullOrWhiteSpace(EmailEmisor) Then EmailEmisor = LoadSupplierEmail(ComprobanteInfo.RFCEmisor)

                Dim QuestionMssg As String = $"¿ACEPTAR la cancelación del comprobante [Serie: {ComprobanteInfo.FolioSerie}] [Folio: {ComprobanteInfo.FolioNumber}] [Proveedor: {ComprobanteInfo.RFCEmisor}]?"
                ' The dialog shows the question, pre-filled with the address. Its Email and
                ' Comments values are read back after it closes.
                Dim Frm As New xCNC120010 With {
                    .Email = EmailEmisor,
                    .QuestionMssg = QuestionMssg
                }
                ' Any result other than Yes ends the handler without contacting the SAT.
                If Frm.ShowDialog = DialogResult.Yes Then
                    SplashScreenManager.ShowWaitForm()
                    SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                    SplashScreenManager.SetWaitFormDescription("Enviando respuesta...")
                    ComprobanteInfo.MotivoCancelacion = Frm.Comments.ToString.Trim
                    Dim CancelacionBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionBAL)
                    ' If this call throws, the outer Catch shows the error and neither the
                    ' notification nor the reload happens.
                    CancelacionBAL.AceptarCancelacion(ComprobanteInfo.UUID, ComprobanteInfo.MotivoCancelacion)

                    Dim InitMssg As String = Nothing
                    ' Errors from here on only add to InitMssg, because the answer has already
                    ' been sent. The grid is still reloaded, and a warning rather than an error is
                    ' shown.
                    Try
                        ComprobanteInfo.EmailEmisor = Frm.Email
                        If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            ' The configured admin address is appended after a ";" separator, so
                            ' both the supplier and the admin get the notification. An empty
                            ' dialog address leaves a leading ";".
                            ComprobanteInfo.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                        End If

                        ' The False flag marks an acceptance; the reject handler passes True for
                        ' the same call.
                        CancelacionBAL.NotificarRespuestaAProveedor(ComprobanteInfo, False, Frm.Comments)
                    Catch ex As Exception
                        InitMssg &= ex.Message
                    End Try

                    ' With LoadedUUIDsDictionary filled, this reloads the same UUIDs, so the
                    ' answered row stays visible with its new status.
                    FacturasGridControl.DataSource = LoadPendientes(False)
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    If String.IsNullOrWhiteSpace(InitMssg) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {InitMssg}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If

            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the accept handler. It sends RechazarCancelacion and passes True to
    ''' NotificarRespuestaAProveedor; the validation, e-mail lookup, dialog and reload steps are the
    ''' same.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreenManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SetProgramMessage("Rechazo cancelación")

                'Obtener el ComprobanteInfo
                Dim SelectedIds As New List(Of Integer)
                Dim RowHandles() As Integer = FacturasGridView.GetSelectedRows()
                For Each SelectedRowHandle As Integer In RowHandles
                    If Not FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                        SelectedIds.Add(SelectedRowHandle)
                    End If
                Next
                If SelectedIds.Count <= 0 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedIds.Count > 1 Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim RowHandle As Integer = SelectedIds.First
                Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(RowHandle, If(TipoPendiente = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
                ChangeConfig99ConnectionByRFC(RFC)
                Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                Dim ComprobanteBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL
                Dim FacturasCancelacionBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                Dim ComprobanteInfo As New LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info
                ComprobanteInfo = FacturasCancelacionBAL.GetCancelacionInfo(FacturasGridView.GetRowCellValue(SelectedIds(0), "UUID".ToUpper).ToString)
                If ComprobanteInfo Is Nothing Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If ComprobanteInfo.EstatusCancelacion <> LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.enPROCESO_CANCELACION Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show($"El comprobante [Serie: {ComprobanteInfo.FolioSerie}] [Folio: {ComprobanteInfo.FolioNumber}] [Proveedor: {ComprobanteInfo.RFCEmisor}] ya ha sido respondido o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If String.IsNullOrWhiteSpace(ComprobanteInfo.RFCEmisor) Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show($"El comprobante [UUID: {ComprobanteInfo.UUID}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim EmailEmisor As String = FacturasGridView.GetRowCellValue(RowHandle, "EmailEmisor".ToUpper).ToString

                If String.IsNullOrWhiteSpace(EmailEmisor) Then EmailEmisor = LoadSupplierEmail(ComprobanteInfo.RFCEmisor)

                Dim QuestionMssg As String = $"¿RECHAZAR la cancelación del comprobante [Serie: {ComprobanteInfo.FolioSerie}] [Folio: {ComprobanteInfo.FolioNumber}] [Proveedor: {ComprobanteInfo.RFCEmisor}]?"
                Dim Frm As New xCNC120010 With {
                    .Email = EmailEmisor,
                    .QuestionMssg = QuestionMssg
                }

                If Frm.ShowDialog = DialogResult.Yes Then
                    SplashScreenManager.ShowWaitForm()
                    SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                    SplashScreenManager.SetWaitFormDescription("Enviando respuesta...")
                    ComprobanteInfo.MotivoCancelacion = Frm.Comments.ToString.Trim
                    Dim CancelacionBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionBAL)
                    ' As in the accept path, a failure here skips notification and reload and
                    ' reaches the outer Catch.
                    CancelacionBAL.RechazarCancelacion(ComprobanteInfo.UUID, ComprobanteInfo.MotivoCancelacion)

                    Dim InitMssg As String = Nothing

                    Try
                        ComprobanteInfo.EmailEmisor = Frm.Email
                        If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            ComprobanteInfo.EmailEmisor &= ";" & CancelacionConfigInfo.GeneralConfig.AdminEmail
                        End If

                        CancelacionBAL.NotificarRespuestaAProveedor(ComprobanteInfo, True, Frm.Comments)
                    Catch ex As Exception
                        InitMssg &= ex.Message
                    End Try

                    FacturasGridControl.DataSource = LoadPendientes(False)
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    If String.IsNullOrWhiteSpace(InitMssg) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show($"Proceso finalizado, sin embargo ocurrieron algunos errores: {InitMssg}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If

            Catch ex As Exception
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Paints rows with a blank emitter RFC salmon. Rows with status value 6 whose request is at
    ''' least 24 hours old are painted yellow instead, which overrides the salmon. Example:
    ''' requested at 09:00 and painted at 10:00 the next day, 25 hours have passed, so the row is
    ''' yellow.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try

            'Colorear de color Red las facturas de los cuales no tiene RFCEmisor()
            If String.IsNullOrWhiteSpace(FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper).ToString) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If

            'Colorear amarillo las que llevan 24 o más horas pendientes por cancelar
            If CInt(FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper)) = 6 Then

                Dim FechaSolicitud As DateTime = CDate(FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitud".ToUpper))
                If Now.Subtract(FechaSolicitud) >= New TimeSpan(24, 0, 0) Then

                    e.Appearance.BackColor = Color.Yellow
                    e.Appearance.BackColor2 = Color.LightYellow

                    ' The message is written only while MENSAJE is blank, so repainting does not
                    ' overwrite a message already set by the load or the callback.
                    If String.IsNullOrWhiteSpace(FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString) Then
                        FacturasGridView.SetRowCellValue(e.RowHandle, "MENSAJE", "Ya pasaron más de 24 horas sin responder.")
                    End If

                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the grid's find panel on each click.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If FacturasGridView.IsFindPanelVisible Then
            FacturasGridView.HideFindPanel()
        Else
            FacturasGridView.ShowFindPanel()
        End If
    End Sub

    ''' <summary>
    ''' When a row is added to the selection, every other selected row is unselected. While this
    ''' handler runs, a multi-select grid acts as single-select, keeping only e.ControllerRow.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            If e.Action = System.ComponentModel.CollectionChangeAction.Add Then
                Dim RowHandles() As Integer = FacturasGridView.GetSelectedRows()
                For Each RowHandle As Integer In RowHandles
                    If RowHandle <> e.ControllerRow Then
                        FacturasGridView.UnselectRow(RowHandle)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the steps that RespuestaMultiple reports, chosen by the StepCustom string. SHOWLOADING
    ''' clears bEnableEvents and HIDELOADING sets it again, so toolbar clicks are ignored during a
    ''' batch. UPDATEROW and SETROWMESSAGE write into the bound DataRow, so the grid shows each
    ''' result without a reload.
    ''' </summary>
    Private Sub callback_GralCallBack(ByVal sender As System.Object, ByVal e As CLS_BackgroundResponse)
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
                    Dim RowToUpdate As DataRow = TryCast(e.Response.Obj, DataRow)
                    If RowToUpdate IsNot Nothing Then
                        RowToUpdate("MENSAJE") = e.Response.StrValue
                    End If
                Case "UPDATEROW"
                    Dim RowToUpdate As DataRow = TryCast(e.Response.Obj, DataRow)
                    If RowToUpdate IsNot Nothing Then
                        RowToUpdate("EstatusCancelacion".ToUpper) = e.Response.IntValue
                        RowToUpdate("MENSAJE") = e.Response.StrValue
                        ' The ESTATUS text is recomputed from the new numeric status, the same way
                        ' LoadPendientes fills it, so both columns stay consistent.
                        RowToUpdate("ESTATUS") = LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI.GetEstatusCancelacion(CType(e.Response.IntValue, LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion))
                    End If
                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select

        Catch ex As Exception
            MessageBox.Show($"{NameOf(callback_GralCallBack)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the grid through CLS_Excel when a data source is bound and uses the same reentry
    ''' guard as the other toolbar handlers.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                If FacturasGridControl IsNot Nothing AndAlso FacturasGridControl.DataSource IsNot Nothing Then
                    CLS_Excel.ExportAndOpenExcelFile(FacturasGridControl)
                End If
            Catch ex As Exception
                MessageBox.Show($"{NameOf(ExportarExcelBarButtonItem_ItemClick)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Saves the layout under the same name and TipoPendiente key that Load restores. Failures are
    ''' ignored so closing is never blocked.
    ''' </summary>
    Private Sub PendingCancellationsForm2_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim DevXtraGridService As New CLS_xtraGridControl
            DevXtraGridService.SaveDevexpressLayout(Me.Name, CStr(CInt(TipoPendiente)), FacturasGridView)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds one header table from every configured project and attaches a detail table. For each
    ''' project it switches the connection, runs one of two queries, adds the helper columns
    ''' ESTATUS, MENSAJE and CFDIENPRODUCCION if missing, fills them, merges the rows and loads
    ''' details for the distinct NUM_DOC values. Errors come back wrapped with the method name.
    ''' </summary>
    Public Function LoadPendientes(Optional OnlyInProcess As Boolean = False) As DataTable
        Try
            'Cargar los pendientes y la información de la tabla FoliosConsumidos
            Dim DsResult As New DataSet
            Dim PendientesTable As New DataTable
            Dim DetailsTable As New DataTable
            For Each ProjectItem As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(ProjectItem.ProjectId)
                Dim BAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                Dim Table As DataTable = Nothing
                ' Example: with the dictionary {AAA: [u1, u2]} and projects AAA and BBB, AAA loads
                ' GetCancelaciones([u1, u2]) and BBB adds nothing, because Table stays Nothing.
                ' With an empty dictionary both projects run
                ' GetCancelacionesPendientes(TipoPendiente, OnlyInProcess).
                If LoadedUUIDsDictionary Is Nothing OrElse LoadedUUIDsDictionary.Count <= 0 Then
                    Table = BAL.GetCancelacionesPendientes(TipoPendiente, OnlyInProcess)
                ElseIf LoadedUUIDsDictionary.ContainsKey(ProjectItem.RFC) AndAlso LoadedUUIDsDictionary(ProjectItem.RFC) IsNot Nothing AndAlso LoadedUUIDsDictionary(ProjectItem.RFC).Count > 0 Then
                    Table = BAL.GetCancelaciones(LoadedUUIDsDictionary(ProjectItem.RFC))
                End If

                If Table IsNot Nothing Then
                    If Not Table.Columns.Contains("ESTATUS") Then
                        Table.Columns.Add("ESTATUS", GetType(String))
                    End If
                    If Not Table.Columns.Contains("MENSAJE") Then
                        Table.Columns.Add("MENSAJE", GetType(String))
                    End If
                    If Not Table.Columns.Contains("CFDIENPRODUCCION") Then
                        Table.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))
                    End If

                    Dim ListToLoad As New List(Of Integer)
                    ' Read per project after the switch, so each project's rows get that project's
                    ' production flag.
                    Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                    ' If any project is not in production, the production column is shown and the
                    ' grid is grouped by it first. Once set visible, it is not hidden again on
                    ' later loads.
                    If Not GeneralConfigInfo.CFDIEnProduccion Then
                        EnProduccionGridColumn.Visible = True
                        EnProduccionGridColumn.Group()
                        EnProduccionGridColumn.GroupIndex = 0
                    End If

                    For Each Row As DataRow In Table.Rows
                        ' Collects distinct non-null NUM_DOC values. They are the keys passed to
                        ' GetCancelacionesDetails below.
                        If Not IsDBNull(Row("NUM_DOC".ToUpper)) AndAlso Not ListToLoad.Contains(CInt(Row("NUM_DOC".ToUpper))) Then
                            ListToLoad.Add(CInt(Row("NUM_DOC".ToUpper)))
                        End If
                        ' CInt on a DBNull status would throw and abort the whole load through the
                        ' outer Catch.
                        Dim Estatus As String = LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI.GetEstatusCancelacion(CType(CInt(Row("EstatusCancelacion".ToUpper)), LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion))
                        Row("ESTATUS") = Estatus
                        ' Marks rows the auto-completion could not match, with the same blank
                        ' emitter test used for colouring and for the accept/reject checks.
                        If String.IsNullOrWhiteSpace(Row("RFCEmisor".ToUpper).ToString) Then
                            Row("MENSAJE") = "^ El comprobante no se encuentra en el sistema."
                        End If
                        Row("CFDIENPRODUCCION") = GeneralConfigInfo.CFDIEnProduccion
                    Next

                    ' Rows from every project accumulate in one table, and columns that first
                    ' appear in a later project's table are added by Merge.
                    PendientesTable.Merge(Table)

                    'Extracción de los detalles
                    Dim DetailsTableTemp As DataTable = BAL.GetCancelacionesDetails(ListToLoad)
                    If DetailsTableTemp IsNot Nothing Then
                        DetailsTable.Merge(DetailsTableTemp)
                    End If
                End If
            Next

            'Poner los TableNames para poder hacer la relación
            PendientesTable.TableName = "Header"
            DetailsTable.TableName = "Details"

            DsResult.Tables.Add(PendientesTable)
            DsResult.Tables.Add(DetailsTable)

            'Relación de tablas
            If PendientesTable.Columns.Contains("UUID") AndAlso DetailsTable.Columns.Contains("UUID_") Then
                Dim RelationName As String = "FoliosConsumidos"
                ' The last argument False creates no constraints, so detail rows whose UUID_ has
                ' no matching header do not make the relation fail.
                Dim Relation As New DataRelation(RelationName, PendientesTable.Columns("UUID"), DetailsTable.Columns("UUID_"), False)
                DsResult.Relations.Add(Relation)
            End If

            'Agregar las columnas que no se hubieran creado
            For Each Row As DataColumn In DsResult.Tables("Header").Columns
                ' Any header column without a grid column gets a hidden one, so every returned
                ' field exists in the grid.
                If FacturasGridView.Columns.ColumnByFieldName(Row.ColumnName) Is Nothing Then
                    Dim CustomColumn As GridColumn = New GridColumn
                    CustomColumn.FieldName = Row.ColumnName
                    CustomColumn.Caption = Row.Caption
                    CustomColumn.Visible = False
                    FacturasGridView.Columns.Add(CustomColumn)
                End If
            Next
            ' The returned table still belongs to DsResult, which keeps the FoliosConsumidos
            ' relation reachable from the grid's data source.
            Return DsResult.Tables("Header")

        Catch ex As Exception
            Throw New Exception($"{NameOf(LoadPendientes)}: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Builds a default configuration with one project (the company RFC and the current project
    ''' code), then replaces it with what LoadOrSaveFromFile returns for the file
    ''' "CancelacionConfig_&lt;ProjectId&gt;.xml". Throws when no company information exists.
    ''' </summary>
    Public Sub LoadXMLConfig()
        Dim CompaniaInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL().GetCompaniaInfo()
        If CompaniaInfo Is Nothing Then Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        CancelacionConfigInfo = New LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CLS_CancelacionConfig_Info
        CancelacionConfigInfo.ProjectsConfig = New List(Of LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig)
        CancelacionConfigInfo.ProjectsConfig.Add(New LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig With {.RFC = CompaniaInfo.Rfc, .ProjectId = CInt(CONFIG.ProjectCode)})
        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile(String.Format("CancelacionConfig_{0}.xml", ProjectId))

        'Si se definió sólo un proyecto entonces en el archivo se quita, y se deja el de la compañia que se definió en el sistema
        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig With {.RFC = CompaniaInfo.Rfc, .ProjectId = CInt(CONFIG.ProjectCode)})
        End If
        ' With several projects the retry count is set to zero, as the inline note states.
        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0 'Se define en cero reintentos ante un error en multiempresa
        End If
    End Sub

    ''' <summary>
    ''' Método para cambiar la conexión de la DB99
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean

        Try
            ' A non-positive id returns False without touching CONFIG.
            If ProjectId <= 0 Then Return False

            ' The project is looked up in the local system first and requested from the license
            ' service only when not found there.
            Dim LicenseService As New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
            LicenseService.LicenseServiceActive()
            Dim ProjectInfo As LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo = New LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(ProjectId)
            If ProjectInfo Is Nothing Then
                ProjectInfo = LicenseService.GetProject(ProjectId)
            End If

            ' On success the global CONFIG database names, license data, project code and three
            ' connection strings are overwritten. Business objects created afterwards use this
            ' project, which is why callers switch before creating them and why the order of calls
            ' matters.
            If ProjectInfo IsNot Nothing AndAlso ProjectInfo.Id > 0 Then
                'Recuperar la configuración del proyecto, cargar las cadenas de conexión, etc

                CONFIG.DbSystem = ProjectInfo.EbookDatabase
                CONFIG.DbEstuder = ProjectInfo.EstuderDatabase
                CONFIG.DbPass = ProjectInfo.PasswordDatabase
                CONFIG.ProjectName = ProjectInfo.ConfigurationName
                CONFIG.LicenseSerial = ProjectInfo.LicenseSerial 'Se sobreescribe el serial
                CONFIG.LicenseObjectId = ProjectInfo.LicenseObjectId 'Se sobreescribe el objectId de la licencia
                CONFIG.ProjectCode = CStr(ProjectInfo.Id)

                'Código agregado para que pueda conectar correctamente al proyecto que elegimos en el login
                CONFIG.SystemConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)
                CONFIG.EstuderConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.EstuderServer, ProjectInfo.EstuderUser, ProjectInfo.EstuderPassword, ProjectInfo.EstuderDatabase)
                CONFIG.PassConnectionString = LORVAVEX.PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(ProjectInfo.PasswordServer, ProjectInfo.PasswordUser, ProjectInfo.PasswordPassword, ProjectInfo.PasswordDatabase)


                ' The older CONN_STRING names are aliased: SIST gets the Estuder string, PASS the
                ' password string and BOOK the system string.
                CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
                CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
                CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString
                Return True
            End If
        Catch
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Método para cambiar la conexión de la DB99 según el RFC
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        ' Finds the project by exact RFC match. With several projects, a miss reports a
        ' configuration problem; with a single project, it reports that the comprobante does not
        ' belong to the company. The Boolean result of the switch is ignored.
        Dim ProjectItemToChangeDB As LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        If ProjectItemToChangeDB Is Nothing Then
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception($"No se encuentra el proyecto configurado con el RFC: {RFC}, revisar el XML de configuración del monitor.")
            Else
                Throw New Exception($"El comprobante con el RFCReceptor: {RFC} no corresponde a la compañia configurada.")
            End If
        End If

        ChangeConfig99Connection(ProjectItemToChangeDB.ProjectId)
    End Sub

    ''' <summary>
    ''' Gives a new CLS_CancelacionCFDI its invoice and Guardata helper objects. Every place in this
    ''' form that creates one calls this right after creating it.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI)
        Dim InvoicesCFDI As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Invoices
        Dim Interface2Guardata As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CLS_Interface2Guardata

        CancelacionBAL.InvoiceFunctions = InvoicesCFDI
        CancelacionBAL.Interface2Guardata = Interface2Guardata
    End Sub

    ''' <summary>
    ''' Returns the ProjectId of the configured project whose RFC equals the argument exactly.
    ''' </summary>
    Private Function GetProjectId(RFC As String) As Integer
        Dim ProjectItemToChangeDB As Integer = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC).ProjectId
        Return ProjectItemToChangeDB
    End Function

    ''' <summary>
    ''' Fills emitter, receiver, folio, total and company names for cancellations that have no
    ''' emitter yet, taking them from the source named by DataSource: AUDITANET, GUARDATA or
    ''' VALIDANET, compared case-insensitively. Any other value leaves the records untouched. Each
    ''' matched record is saved at once, and errors come back wrapped with the method name.
    ''' </summary>
    Public Sub AutoCompletarInformacionComprobantes(DataSource As String)
        Try
            Dim Bal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
            Dim CancelacionesPorResponder As List(Of LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info) = Bal.GetCancelacionesPorResponderSinEmisor()
            If CancelacionesPorResponder IsNot Nothing AndAlso CancelacionesPorResponder.Count > 0 Then
                Dim ReceivedComprobanteBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ReceivedComprobanteBAL

                ' The connection string comes from the Guardata project id in the module-wide
                ' general configuration, not from the project currently switched to.
                Dim ProjectConnectionString As String = LORVAVEX.MINETRA.Satelites.Facturak.MOD_Funciones.GetProjectConnectionString(LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.IdGuardataProject)
                Dim gMaestraBAL As New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL() With {.ConnectionString = ProjectConnectionString}

                Dim BookBAL As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book

                Dim ExistsGuardataBook As Boolean
                ' Checked before ConnectionString is changed, so the eFact_ReceivedCFD book is
                ' looked for on the default connection. The gMaestra checks below run on the
                ' Guardata project connection.
                Dim ExistseFactBook As Boolean = BookBAL.ChkifBookExists("eFact_ReceivedCFD")

                BookBAL.ConnectionString = ProjectConnectionString

                ExistsGuardataBook = BookBAL.ChkifBookExists("gMaestra")

                Dim ExistsAuditaNETBook As Boolean = BookBAL.ChkifBookExists("gMaestra")


                For Each CancelacionInfo As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info In CancelacionesPorResponder
                    Select Case DataSource.ToUpper
                        Case "AUDITANET"
                            If Not ExistsAuditaNETBook Then Continue For
                            ' AuditaNET and Guardata matches store the first letter of
                            ' TipoComprobante in upper case and set all four comprobante and
                            ' operation ids to 0. ValidaNet, below, copies the real ids.
                            Dim gMaestraInfo As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL().GetEntityObjectsByUUID(CancelacionInfo.UUID, New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.CLS_gMaestraSATFieldNames)
                            If gMaestraInfo IsNot Nothing Then
                                CancelacionInfo.TipoComprobante = gMaestraInfo.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                CancelacionInfo.FechaEmision = gMaestraInfo.FechaFacturacion
                                CancelacionInfo.RFCEmisor = gMaestraInfo.RFCEmisor
                                CancelacionInfo.RFCReceptor = gMaestraInfo.RFCReceptor
                                CancelacionInfo.FolioNumber = gMaestraInfo.Folio
                                CancelacionInfo.FolioSerie = gMaestraInfo.Serie
                                CancelacionInfo.Total = gMaestraInfo.Total
                                CancelacionInfo.ComprobanteId = 0
                                CancelacionInfo.ComprobanteBookId = 0
                                CancelacionInfo.OperacionId = 0
                                CancelacionInfo.OperacionBookId = 0
                                CancelacionInfo.EmisorRazonSocial = gMaestraInfo.RazonSocialEmisor
                                CancelacionInfo.ReceptorRazonSocial = gMaestraInfo.RazonSocialReceptor
                                Bal.Save(CancelacionInfo)
                            End If
                        Case "GUARDATA"
                            If Not ExistsGuardataBook Then Continue For
                            Dim gMaestraInfo As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = gMaestraBAL.GetEntityObjectsByUUID(CancelacionInfo.UUID, ProjectConnectionString)
                            If gMaestraInfo IsNot Nothing Then
                                CancelacionInfo.TipoComprobante = gMaestraInfo.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                CancelacionInfo.FechaEmision = gMaestraInfo.FechaFacturacion
                                CancelacionInfo.RFCEmisor = gMaestraInfo.RFCEmisor
                                CancelacionInfo.RFCReceptor = gMaestraInfo.RFCReceptor
                                CancelacionInfo.FolioNumber = gMaestraInfo.Folio
                                CancelacionInfo.FolioSerie = gMaestraInfo.Serie
                                CancelacionInfo.Total = gMaestraInfo.Total
                                CancelacionInfo.ComprobanteId = 0
                                CancelacionInfo.ComprobanteBookId = 0
                                CancelacionInfo.OperacionId = 0
                                CancelacionInfo.OperacionBookId = 0
                                CancelacionInfo.EmisorRazonSocial = gMaestraInfo.RazonSocialEmisor
                                CancelacionInfo.ReceptorRazonSocial = gMaestraInfo.RazonSocialReceptor
                                Bal.Save(CancelacionInfo)
                            End If
                        Case "VALIDANET"
                            If Not ExistseFactBook Then Continue For
                            Dim ComprobanteInfo As LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo = ReceivedComprobanteBAL.GetComprobante(CancelacionInfo.UUID)
                            If ComprobanteInfo IsNot Nothing Then
                                ' The CFD type is derived from the operation type, and the first
                                ' character of its enum name is stored.
                                CancelacionInfo.TipoComprobante = CType(New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL().GetCFDTypeByOperType(ComprobanteInfo.OperationType), LORVAVEX.MINETRA.Satelites.Facturak.TypeCFD).ToString.Substring(0, 1)
                                CancelacionInfo.FechaEmision = ComprobanteInfo.InvoiceDate
                                CancelacionInfo.RFCEmisor = CStr(ComprobanteInfo.EmisorRFC)
                                CancelacionInfo.RFCReceptor = ComprobanteInfo.ReceptorRfc
                                CancelacionInfo.FolioNumber = ComprobanteInfo.FolioNumber
                                CancelacionInfo.FolioSerie = ComprobanteInfo.FolioSeries
                                CancelacionInfo.Total = CDbl(ComprobanteInfo.Total)
                                CancelacionInfo.ComprobanteId = ComprobanteInfo.Id
                                CancelacionInfo.ComprobanteBookId = ComprobanteInfo.ComprobanteBookId
                                CancelacionInfo.OperacionId = ComprobanteInfo.OperationId
                                CancelacionInfo.OperacionBookId = ComprobanteInfo.OperationBookId
                                CancelacionInfo.EmisorRazonSocial = CStr(ComprobanteInfo.EmisorName)
                                CancelacionInfo.ReceptorRazonSocial = ComprobanteInfo.ReceptorName
                                Bal.Save(CancelacionInfo)
                            End If
                    End Select
                Next

            End If
        Catch ex As Exception
            Throw New Exception($"{NameOf(AutoCompletarInformacionComprobantes)}: {ex.Message}")
        End Try
    End Sub

    Private Sub FacturasGridControl_Click(sender As Object, e As EventArgs) Handles FacturasGridControl.Click

    End Sub

#End Region

    ''' <summary>
    ''' Reads the last-query value from whichever project is currently switched to, which is why
    ''' both callers switch first.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Dim FacturasCancelacionBAL = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
            Return FacturasCancelacionBAL.GetLastVerify()
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Answers several cancellations in one pass and reports only through Callback events. Rows are
    ''' sorted by receiver RFC so the connection and business objects change once per RFC. A failure
    ''' on one row becomes a SETROWMESSAGE and the loop continues. With a single row, the given
    ''' e-mail and reason are used; otherwise generic ones are used.
    ''' </summary>
    Private Sub RespuestaMultiple(UUIDList As List(Of String), CancelacionesPendientes As DataTable, AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})
            Dim cUUIDs As String = String.Empty
            For Each s As String In UUIDList
                If Not String.IsNullOrWhiteSpace(s) Then
                    If Not String.IsNullOrWhiteSpace(cUUIDs) Then
                        cUUIDs &= ","
                    End If
                    ' Builds a quoted, comma-separated list for the IN filter and skips blank
                    ' UUIDs. Example: [u1, "", u2] gives 'u1','u2'.
                    cUUIDs &= $"'{s}'"
                End If
            Next
            Dim SortedRows As DataRow() = CancelacionesPendientes.Select($"UUID in ({cUUIDs})", "RFCReceptor".ToUpper)
            Dim CurrentRFCEmisor As String = String.Empty
            Dim LastRFCEmisor As String = String.Empty
            Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = Nothing
            Dim FacturasCancelacionBAL As LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL = Nothing
            Dim SupplierBAL As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL = Nothing
            Dim CancelacionBAL As LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI = Nothing
            Dim RFCCorreo As New Dictionary(Of String, String)

            Dim Responded As Integer = 0
            For RowIndex As Integer = 0 To SortedRows.Length - 1
                Dim ComprobanteRow As DataRow = SortedRows(RowIndex)
                Try
                    ' Progress is rounded per row. With three rows it reports 33, 67 and 100;
                    ' Math.Max keeps the divisor at least 1.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = $"Procesando {RowIndex + 1} de {SortedRows.Count}", .IntValue = CInt(100 * (RowIndex + 1) / Math.Max(1, SortedRows.Length))})

                    CurrentRFCEmisor = ComprobanteRow("RFCReceptor".ToUpper).ToString
                    ' The business objects are recreated only when the receiver changes, after the
                    ' switch, so they work against that RFC's project.
                    If CurrentRFCEmisor <> LastRFCEmisor Then
                        ChangeConfig99ConnectionByRFC(CurrentRFCEmisor)
                        Dim ComprobanteBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL
                        FacturasCancelacionBAL = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
                        SupplierBAL = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL
                        CancelacionBAL = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI()
                        InstanceCancelacionCFDI(CancelacionBAL)
                        Dim GMaestraObservacionesBAL As New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraObservaciones_BAL()
                        GeneralConfigInfo = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                        LastRFCEmisor = CurrentRFCEmisor
                    End If

                    'Obtener si existe o no la factura
                    Dim ComprobanteInfo As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info = FacturasCancelacionBAL.GetCancelacionInfo(ComprobanteRow("UUID".ToUpper).ToString)
                    If ComprobanteInfo Is Nothing Then
                        Throw New Exception("No se encontró el comprobante.")
                    End If

                    If ComprobanteInfo.EstatusCancelacion <> LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.enPROCESO_CANCELACION Then
                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    End If

                    If String.IsNullOrWhiteSpace(ComprobanteInfo.RFCEmisor) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")
                    End If

                    Dim CancelacionWs As String = String.Empty
                    If AceptarCancelacion Then

                        ' Outside production nothing is sent to the SAT. The row gets a test
                        ' message and still counts as responded.
                        If GeneralConfigInfo IsNot Nothing AndAlso GeneralConfigInfo.CFDIEnProduccion Then
                            CancelacionBAL.AceptarCancelacion(ComprobanteInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(CancelacionWs) Then CancelacionWs &= ", "
                            CancelacionWs &= "Prueba de Aceptación Completa."
                        End If
                    Else
                        If GeneralConfigInfo IsNot Nothing AndAlso GeneralConfigInfo.CFDIEnProduccion Then
                            CancelacionBAL.RechazarCancelacion(ComprobanteInfo.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(CancelacionWs) Then CancelacionWs &= ", "
                            CancelacionWs &= "Prueba de Rechazo Completa."
                        End If
                    End If
                    Responded += 1

                    ' Re-read after answering. The supplier is notified only if the stored status
                    ' has become enCANCELADO or enSERECHAZOCANCELACION.
                    ComprobanteInfo = FacturasCancelacionBAL.GetCancelacionInfo(ComprobanteInfo.UUID)
                    If ComprobanteInfo.EstatusCancelacion = LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.enCANCELADO OrElse ComprobanteInfo.EstatusCancelacion = LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.enSERECHAZOCANCELACION Then
                        'Buscar el correo del proveedor y notificarle vía correo electrónico
                        Try
                            If SortedRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                'si solo es un registro y la persona ya colocó el correo, entonces se colocará el correo proporcionado
                                ComprobanteInfo.EmailEmisor = CorreoProveedor
                            Else
                                'Vamos a consultar si no exite en el Dictionary el RFCEmisor
                                If RFCCorreo.ContainsKey(ComprobanteInfo.RFCEmisor) Then
                                    ' The cache only holds suppliers that have an e-mail, so a
                                    ' supplier without one is looked up again for each of its
                                    ' rows.
                                    ComprobanteInfo.EmailEmisor = RFCCorreo(ComprobanteInfo.RFCEmisor)
                                Else
                                    Dim SupplierInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo = SupplierBAL.GetEntityObjectByRfc(ComprobanteInfo.RFCEmisor)
                                    If SupplierInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(SupplierInfo.Email) Then
                                        RFCCorreo.Add(ComprobanteInfo.RFCEmisor, SupplierInfo.Email)
                                        ComprobanteInfo.EmailEmisor = RFCCorreo(ComprobanteInfo.RFCEmisor)
                                    End If
                                End If
                            End If
                        Catch
                            'No hacer nada
                        End Try
                        Try
                            ' The admin address is appended after ";" when the supplier address is
                            ' not blank; otherwise it is used alone.
                            If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                If Not String.IsNullOrWhiteSpace(ComprobanteInfo.EmailEmisor) Then ComprobanteInfo.EmailEmisor &= ";"
                                ComprobanteInfo.EmailEmisor &= CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch
                            'No hacer nada
                        End Try
                        'Enviar correo electrónico al proveedor
                        Try
                            Dim Motive As String
                            If SortedRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                Motive = Motivo
                            Else
                                Motive = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")
                            End If
                            CancelacionBAL.NotificarRespuestaAProveedor(ComprobanteInfo, Not AceptarCancelacion, Motive)
                        Catch ex As Exception
                            ' A notification failure replaces CancelacionWs with the error text,
                            ' which UPDATEROW then writes into the row's MENSAJE cell.
                            If String.IsNullOrWhiteSpace(CancelacionWs) Then CancelacionWs &= ", "
                            CancelacionWs = $"No fue posible notificar al proveedor: {ex.Message}"
                        End Try
                    End If
                    ' Sends the row and its current numeric status so callback_GralCallBack can
                    ' refresh the status, its text and the message in place.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .Obj = ComprobanteRow, .StrValue = CancelacionWs, .IntValue = CInt(ComprobanteInfo.EstatusCancelacion)})
                Catch ex As Exception
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETROWMESSAGE", .Obj = ComprobanteRow, .StrValue = ex.Message})
                End Try
            Next

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Proceso finalizado", .MssgDet = $"Respondidos {Responded} de {SortedRows.Count}", .IntValue = 100})
            ' Keeps the final 100% progress on screen for half a second before FINISHED shows its
            ' dialog.
            System.Threading.Thread.Sleep(500)
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = $"Proceso finalizado.{vbCrLf}Respondidos {Responded} de {SortedRows.Count}"})

        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = $"{NameOf(RespuestaMultiple)}: {ex.Message}"})
        Finally
            ' Always sent, so the splash closes and bEnableEvents is set again even after an
            ' error.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the receiver's project and then looks up the supplier there. If the switch fails
    ''' it returns Nothing, while the one-argument overload returns "".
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
    ''' Reads the supplier catalogue of the current connection. Returns "" when the supplier is
    ''' missing, has a blank e-mail or the lookup throws.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String) As String
        Try
            Dim Bal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_SupplierBAL
            Dim SupplierInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_SupplierInfo = Bal.GetEntityObjectByRfc(RFCEmisor)
            If SupplierInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(SupplierInfo.Email) Then
                Return SupplierInfo.Email
            End If
        Catch
        End Try
        Return String.Empty
    End Function

#Region "Documentos asociados"

    ''' <summary>
    ''' Opens the documentation dialog for the selected row's UUID, using the same reentry guard and
    ''' cursor handling as the other toolbar buttons.
    ''' </summary>
    Private Sub DocumentationSupportBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles DocumentationSupportBarButtonItem.ItemClick
        If bEnableEvents Then
            Try
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                Dim UUID As String = GetSelectedUUIDRow()

                ShowDocumentationForm(UUID)
            Catch ex As Exception
                MessageBox.Show($"{NameOf(DocumentationSupportBarButtonItem_ItemClick)}: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses only the first selected handle and rejects it if it is a group row. Errors are wrapped
    ''' twice, once here and once by the caller, so the message reads
    ''' "DocumentationSupportBarButtonItem_ItemClick: GetSelectedUUIDRow: Favor de seleccionar un
    ''' comprobante".
    ''' </summary>
    Private Function GetSelectedUUIDRow() As String
        Try
            Dim RowHandles() As Integer = FacturasGridView.GetSelectedRows()
            If RowHandles Is Nothing OrElse RowHandles.Length < 1 Then Throw New Exception("Favor de seleccionar un comprobante")
            If FacturasGridView.IsGroupRow(RowHandles.First) Then Throw New Exception("Favor de seleccionar un comprobante")
            Return CStr(FacturasGridView.GetRowCellValue(RowHandles.First, "UUID".ToUpper))
        Catch ex As Exception
            Throw New Exception($"{NameOf(GetSelectedUUIDRow)}: {ex.Message}")
        End Try
    End Function

    Private Sub ShowDocumentationForm(uuid As String)
        Try
            ' Using disposes the dialog once its modal session ends.
            Using documentationForm As New xCNP150010
                documentationForm.UUID = uuid
                documentationForm.ShowDialog()
            End Using
        Catch ex As Exception
            Throw New Exception($"{NameOf(ShowDocumentationForm)}: {ex.Message}")
        End Try
    End Sub

#End Region

End Class
