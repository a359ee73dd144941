#Region "Imports"

Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.Forms
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.GLOBAL

#End Region

Partial Public Class PendingCancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Attributes"

    Friend WithEvents LabelControlConsulta As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FacturasGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents FacturasGridView As DevExpress.XtraGrid.Views.Grid.GridView

    Private LoadedUUIDsDictionary As Dictionary(Of String, List(Of String))

    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info

    Private Callback As CLS_BackgroundCallBack

    Private ProjectId As String

#End Region

#Region "Events"

    ''' <summary>
    ''' Checks the selected pending cancellations with the SAT and refreshes the grid. bEnableEvents
    ''' is cleared here and set again in Finally, so a second click while this runs does nothing.
    ''' Every Return and Exit Sub below still passes through Finally. There are two phases, each
    ''' looping over CancelacionConfigInfo.ProjectsConfig: first a query per project, then an
    ''' external CancelaNET.exe run for projects that still have comprobantes without a cancellation
    ''' request date.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        ' ContAuto is reset at the start and set to 1 in Finally only when ProjectandUUIDs had
        ' entries to process. EnviarUUID is cleared for this run.
        ContAuto = 0
        EnviarUUID = String.Empty

        ' The wait form is created here but not shown until after the selection checks and the
        ' confirmation question. The close calls on the early-return paths are guarded by
        ' IsSplashFormVisible.
        Dim tSplash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            Dim tBAL = New CLS_GeneralConfigBAL()

            ' The general configuration is loaded only once and kept in the global. It must be
            ' present before the confirmation text, which reads gGeneralConfig.CFDIEnProduccion.
            If gGeneralConfig Is Nothing Then
                gGeneralConfig = tBAL.LoadGeneralConfiguracion
            End If

            'Debemos agrupar los UUIds por RFCEMISOR
            Dim tUUIDsByRFCEmisor = New Dictionary(Of String, List(Of String))

            ' Only the CLIENTES mode uses the grid selection. In PROVEEDORES mode
            ' tUUIDsByRFCEmisor stays empty, and the per-project query below works without a UUID
            ' list.
            If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTES Then

                ' TryCast yields Nothing when the grid is not bound to a DataTable. That case is
                ' reported the same way as a table with no rows.
                Dim tDataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                If tDataTable Is Nothing OrElse tDataTable.Rows.Count <= 0 Then
                    If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
                    If ProcessAuto = True Then
                        BitProcessAutomatic("No hay cancelaciones pendientes.")
                    Else
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Return
                End If
                Dim tSelectedRowsIndexes = New List(Of Integer)
                ' GetSelectedRows returns row handles. Group header rows are left out so that only
                ' data rows are counted and read.
                For Each idx In FacturasGridView.GetSelectedRows
                    If Not FacturasGridView.IsGroupRow(idx) Then
                        tSelectedRowsIndexes.Add(idx)
                    End If
                Next
                If tSelectedRowsIndexes.Count <= 0 Then
                    If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
                    If ProcessAuto = True Then
                        BitProcessAutomatic("No ha seleccionado ninguna factura.")
                    Else
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Return
                End If

                ' Every selected row is checked before anything is sent. The first row whose
                ' EstatusCancelacion is not 6 stops the whole run with a message naming its serie
                ' and folio, so no partial query happens.
                For Each tSelectedRowsddd In tSelectedRowsIndexes
                    ' Cell values are read by upper-case field names, so the bound columns must
                    ' use those upper-case names for these lookups to find them.
                    Dim estatusCancelacion As Integer = FacturasGridView.GetRowCellValue(tSelectedRowsddd, "EstatusCancelacion".ToUpper())
                    If estatusCancelacion <> 6 Then
                        Dim serie As String = FacturasGridView.GetRowCellValue(tSelectedRowsddd, "FolioSerie".ToUpper())
                        Dim folio As String = FacturasGridView.GetRowCellValue(tSelectedRowsddd, "FolioNumber".ToUpper())

                        If ProcessAuto = True Then
                            BitProcessAutomatic($"El comprobante [Serie: {serie}] [Folio: {folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.")
                        Else
                            MessageBox.Show($"El comprobante [Serie: {serie}] [Folio: {folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Return
                    End If

                    ' ToString on the UUID cell throws if the cell is empty. That exception is
                    ' handled by the outer Catch, which ends the run.
                    Dim tUUIDAuxLoaded As String = FacturasGridView.GetRowCellValue(tSelectedRowsddd, "UUID".ToUpper()).ToString
                    Dim tRFCEmisor As String = FacturasGridView.GetRowCellValue(tSelectedRowsddd, "RFCEmisor".ToUpper())

                    ' Groups UUIDs by issuer RFC. For example, the rows (A,u1), (B,u2), (A,u3)
                    ' give {A: [u1, u3], B: [u2]}. Duplicate UUIDs are not filtered at this step.
                    If tUUIDsByRFCEmisor.ContainsKey(tRFCEmisor) Then
                        tUUIDsByRFCEmisor(tRFCEmisor).Add(tUUIDAuxLoaded)
                    Else
                        tUUIDsByRFCEmisor.Add(tRFCEmisor, New List(Of String) From {tUUIDAuxLoaded})
                    End If
                Next
            End If

            ' The Yes/No confirmation appears only in interactive mode; automatic runs skip it.
            ' Answering No returns, which still runs Finally and so still calls ActualizarTabla.
            If Not ProcessAuto Then
                ' In production tAux is empty. Otherwise it adds a line warning that the query
                ' runs in test mode.
                Dim tAux = If(gGeneralConfig.CFDIEnProduccion, "", vbCrLf & "la consulta se ejecutará en MODO PRUEBA")
                If MessageBox.Show($"¿Consultar las cancelaciones pendientes en el SAT?{vbCrLf}Advertencia!, este proceso puede consumir Folios. {tAux}", "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Return
            End If

            tSplash.ShowWaitForm()
            tSplash.SetWaitFormCaption("Espere un momento...")
            tSplash.SetWaitFormDescription("Consultando en el SAT.")

            MyBase.SetProgramMessage("Consultando...")

            Dim tLoadedUUIDs = New List(Of String)
            LOG("Consulta al PAC")

            ' First phase. For each configured project, the connection is switched and Project is
            ' set before the cancellation object is created and used. An exception inside one
            ' project is reported, and the loop moves on to the next project.
            For Each tConf In CancelacionConfigInfo.ProjectsConfig
                Try
                    ChangeConfig99Connection(tConf.ProjectId)
                    Project = tConf.ProjectId
                    Dim tProjectId As Integer = tConf.ProjectId
                    LOG(tProjectId.ToString)
                    Dim tCancelacionBAL = New CLS_CancelacionCFDI()
                    InstanceCancelacionCFDI(tCancelacionBAL)
                    Select Case TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTES
                            ' A project is queried only if its RFC appears among the selected
                            ' rows, and it receives only that RFC's UUID list. tLoadedUUIDs is one
                            ' list shared by all projects in the loop.
                            If tUUIDsByRFCEmisor.ContainsKey(tConf.RFC) Then tCancelacionBAL.ConsultarRespuestasPendientesDeClientes(0, tLoadedUUIDs, tUUIDsByRFCEmisor(tConf.RFC), True, Nothing)
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PROVEEDORES
                            ' Provider mode queries the project's pending responses without a UUID
                            ' list. It then fills in comprobante data: through the cancellation
                            ' object when GeneralConfig.DataSource is null or empty, otherwise
                            ' through this form's AutoCompletarInformacionComprobantes with that
                            ' data source.
                            tCancelacionBAL.ConsultarRespuestasPendientesAProveedores(tLoadedUUIDs, True)
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                tCancelacionBAL.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If
                    End Select
                    ' Merges the UUIDs this project just consulted into LoadedUUIDsDictionary
                    ' under the project's RFC, skipping ones already listed. For example, an
                    ' existing [u1] merged with a consulted [u1, u2] becomes [u1, u2]. This
                    ' handler never clears the dictionary, so it grows across runs.
                    If tCancelacionBAL.LastConsultedUUIDs IsNot Nothing Then
                        For Each tUUIDAux In tCancelacionBAL.LastConsultedUUIDs
                            If LoadedUUIDsDictionary.ContainsKey(tConf.RFC) Then
                                If Not LoadedUUIDsDictionary(tConf.RFC).Contains(tUUIDAux) Then
                                    LoadedUUIDsDictionary(tConf.RFC).Add(tUUIDAux)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(tConf.RFC, New List(Of String) From {tUUIDAux})
                            End If
                        Next
                    End If
                Catch ex As Exception
                    ' A failure is shown or logged with the project id and RFC, then the loop
                    ' continues; it does not abort the run.
                    If ProcessAuto = True Then
                        BitProcessAutomatic($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{tConf.ProjectId}  RFC: {tConf.RFC}  Error: {ex.Message}")
                    Else
                        MessageBox.Show($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{tConf.ProjectId}  RFC: {tConf.RFC}  Error: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Try
            Next

            ' Reloads the pending list through Callback on a new thread, passing True only in
            ' provider mode. BestFitColumns and the "last query" label run as soon as RunMethod
            ' returns.
            Callback.RunMethod(New Threading.Thread(Sub() LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PROVEEDORES)))
            FacturasGridView.BestFitColumns()
            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()


            ' The wait form is closed before the second phase, which launches an external process.
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()

            ' Second phase. For each project, the connection and Project are switched again before
            ' the cancellation-date check.
            For Each tConf In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(tConf.ProjectId)
                Project = tConf.ProjectId
                Try

                    Dim tComprobantesBal = New CLS_ComprobantesACancelar_BAL()
                    ' The external process is started only when the business layer reports
                    ' comprobantes without a cancellation request date; otherwise the else branch
                    ' only logs.
                    If tComprobantesBal.ComprobantesACancelarSinFechaDeSolicitudDeCancelacion() = True Then
                        LOG($"Iniciando Proceso de consulta. ProjectId:{tConf.ProjectId}  RFC: {tConf.RFC}")
                        ' Using disposes the Process object once WaitForExit returns or an
                        ' exception leaves the block.
                        Using processConsultaPendientes = New Process()
                        processConsultaPendientes.StartInfo.FileName = "CancelaNET.exe"
                        ' UseShellExecute must be False for the EnvironmentVariables change on the
                        ' next line to apply; with shell execute, Process.Start throws instead.
                        ' The file name is relative, so CancelaNET.exe is resolved from the
                        ' working directory or the path.
                        processConsultaPendientes.StartInfo.UseShellExecute = False
                        ' The user's password reaches the child process through an environment
                        ' variable rather than the argument string.
                        processConsultaPendientes.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = gUsuario.Password
                        ' Arguments are, in order: login, a fixed token, 1, the project id, and 1
                        ' or 0 depending on ProcessAuto, separated by spaces, with a trailing
                        ' space.
                        processConsultaPendientes.StartInfo.Arguments = $"{gUsuario.Login} PCAMWSCM 1 {tConf.ProjectId} {If(ProcessAuto, 1, 0)} "
                        processConsultaPendientes.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                        processConsultaPendientes.Start()
                        ' BitProcessAutomatic is called here in both modes, not only when
                        ' ProcessAuto is set as in the other branches.
                        BitProcessAutomatic($"Iniciando Proceso de consulta. ProjectId:{tConf.ProjectId}  RFC: {tConf.RFC}")
                        ' WaitForExit has no timeout, so the handler blocks the UI thread until
                        ' CancelaNET.exe ends. Only after that is the comprobante data filled in
                        ' again from the configured data source.
                        processConsultaPendientes.WaitForExit()
                        End Using
                        'FIN PROCESS

                        AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                    Else
                        LOG($"Las fechas de Solicitud de Cancelacion del ProjectId{tConf.ProjectId} RFC{tConf.RFC} ")
                    End If

                Catch ex As Exception
                    ' In this phase the error is always logged. In automatic mode it also closes
                    ' the form and exits; interactive mode shows it and continues with the next
                    ' project.
                    Dim strError = $"Ocurrio un conflicto. ProjectId:{tConf.ProjectId}  RFC: {tConf.RFC}"
                    LOG(strError)
                    If (ProcessAuto) Then
                        BitProcessAutomatic($"Ocurrio un conflicto. ProjectId:{tConf.ProjectId}  RFC: {tConf.RFC}  Error: {ex.Message}")
                        ' Exit Sub inside Try still runs Finally, so the AuditaNET send,
                        ' ActualizarTabla and the re-enabling of events happen even after Close.
                        Me.Close()
                        Exit Sub
                    Else
                        MessageBox.Show($"Ocurrio un conflicto. ProjectId:{tConf.ProjectId}  RFC: {tConf.RFC}  Error: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Try
            Next
            ' The second reload always passes True, whatever TipoPendiente is.
            Callback.RunMethod(New Threading.Thread(Sub() LoadPendientes(True)))

            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            ' Automatic mode reports success and closes the form. Interactive mode shows a message
            ' and leaves the form open.
            If (ProcessAuto) Then
                BitProcessAutomatic("Consulta SAT realizada correctamente.")
                Me.Close()
            Else
                MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' Any exception not handled per project ends up here. Automatic mode reports it and
            ' closes the form; interactive mode shows the message text.
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            If ProcessAuto = True Then
                BitProcessAutomatic("Ocurrio un error:  " & ex.Message)
                Me.Close()
            Else
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Finally
            ' ProjectandUUIDs holds project/UUID pairs. They are sent to AuditaNET only when
            ' DataSource equals that name, with the comparison made case-insensitive by ToUpper.
            ' The collection is cleared whenever it has entries, sent or not.
            If ProjectandUUIDs.Count > 0 Then
                If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                    For Each projectUuid As KeyValuePair(Of String, String) In ProjectandUUIDs
                        EnviarUUIDAuditaNEt(projectUuid.Key, projectUuid.Value)
                    Next
                End If
                ProjectandUUIDs.Clear()
                ContAuto = 1
            End If

            ' ActualizarTabla runs on every exit path, including the early returns for an empty
            ' grid, no selection, a rejected status, or No at the confirmation.
            ActualizarTabla()
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)

            Me.Cursor = Cursors.Default
            ' Events are re-enabled last, after the cursor and status message are reset.
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Opens the printable format of exactly one selected comprobante. Zero or several non-group
    ''' rows are rejected before the wait form is shown.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Dim tSplash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            MyBase.SetProgramMessage("Intentando visualizar la factura...")
            Dim tSelectedRows = New List(Of Integer)
            For Each idx In FacturasGridView.GetSelectedRows
                If Not FacturasGridView.IsGroupRow(idx) Then
                    tSelectedRows.Add(idx)
                End If
            Next
            If tSelectedRows.Count <= 0 Then
                If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            ElseIf tSelectedRows.Count > 1 Then
                If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            tSplash.ShowWaitForm()
            tSplash.SetWaitFormCaption("Espere un momento...")
            tSplash.SetWaitFormDescription("Cargando Formato...")


            Dim tSelectedRowIndex = tSelectedRows(0)
            Dim tUUID As String = FacturasGridView.GetRowCellValue(tSelectedRowIndex, "UUID".ToUpper())
            Dim tComprobanteBookId As String = FacturasGridView.GetRowCellValue(tSelectedRowIndex, "ComprobanteBookId".ToUpper())
            ' The RFC column depends on the mode: RFCEmisor for clients, RFCReceptor for
            ' providers. It picks the connection for the row's company.
            Dim tRFCNASA As String = FacturasGridView.GetRowCellValue(tSelectedRowIndex, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTES, "RFCEmisor", "RFCReceptor").ToUpper())
            ChangeConfig99ConnectionByRFC(tRFCNASA)

            Dim tExtraModuleIds = New Dictionary(Of eCFDModules, Integer)
            ' The general configuration is loaded after the RFC-based connection switch.
            ' IdGuardataProject is read from it and passed as the Guardata entry in the
            ' extra-module map.
            Dim tGeneralConfigBAL = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.Facturak.CLS_GeneralConfigBAL()
            Dim tGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = tGeneralConfigBAL.LoadGeneralConfiguracion()
            tExtraModuleIds.Add(eCFDModules.Guardata, tGeneralConfig.IdGuardataProject)

            ' The wait form is closed before VerFormato, which may open its own window.
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            ' The source module is Facturak for client comprobantes and Guardata for provider
            ' ones. CInt throws on a non-numeric ComprobanteBookId, and the Catch below reports
            ' it.
            VerFormato(tExtraModuleIds, tUUID, CInt(tComprobanteBookId), If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTES, eCFDModules.Facturak, eCFDModules.Guardata), True)
        Catch ex As Exception
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            ' The message is prefixed with the handler name so the failing action can be told
            ' apart from the other viewers.
            MessageBox.Show($"VerPDFBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shows the XML of exactly one selected comprobante in a modal viewer. Unlike the PDF handler,
    ''' the wait form appears before the selection is checked and is closed on each rejection.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Dim tSplash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            tSplash.ShowWaitForm()
            tSplash.SetWaitFormCaption("Espere un momento...")
            tSplash.SetWaitFormDescription("Cargando Xml del comprobante...")
            MyBase.SetProgramMessage("Cargando Xml...")
            Dim tSelectedRows = New List(Of Integer)
            For Each idx In FacturasGridView.GetSelectedRows
                If Not FacturasGridView.IsGroupRow(idx) Then
                    tSelectedRows.Add(idx)
                End If
            Next
            If tSelectedRows.Count <= 0 Then
                If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            ElseIf tSelectedRows.Count > 1 Then
                If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim tSelectedRowIndex = tSelectedRows(0)

            ' Same mode-dependent RFC choice as the PDF viewer. The connection is switched before
            ' the configuration is loaded.
            Dim tRFCNASA As String = FacturasGridView.GetRowCellValue(tSelectedRowIndex, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTES, "RFCEmisor", "RFCReceptor").ToUpper())
            Dim tUUID As String = FacturasGridView.GetRowCellValue(tSelectedRowIndex, "UUID".ToUpper())
            ' The cell value is converted to Integer implicitly, so a non-numeric value throws and
            ' is reported by the Catch below.
            Dim tComprobanteBookId As Integer = FacturasGridView.GetRowCellValue(tSelectedRowIndex, "ComprobanteBookId".ToUpper())
            ChangeConfig99ConnectionByRFC(tRFCNASA)

            Dim tGeneralConfigBAL = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.Facturak.CLS_GeneralConfigBAL()
            Dim tGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = tGeneralConfigBAL.LoadGeneralConfiguracion()

            ' The Guardata project id goes in the module map, and the source module follows the
            ' same client/provider rule as the PDF viewer.
            Dim tXml As String = GetXml(New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, tGeneralConfig.IdGuardataProject}}, tUUID, tComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTES, eCFDModules.Facturak, eCFDModules.Guardata), True)

            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()

            ' The XML is wrapped in a CLS_ComprobanteInfo only to feed CfdXmlViewForm. ShowDialog
            ' blocks until the viewer closes, and Finally runs after that.
            Dim f = New eFacturasWinForms.CfdXmlViewForm(New CLS_ComprobanteInfo With {.CFDXML = tXml})
            f.StartPosition = FormStartPosition.CenterParent
            f.ShowDialog()

        Catch ex As Exception
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            MessageBox.Show($"VerXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the XML viewer, except the document loaded is the cancellation acknowledgment
    ''' returned by GetAcuseCancelado rather than the comprobante XML.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Dim tSplash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try

            tSplash.ShowWaitForm()
            tSplash.SetWaitFormCaption("Espere un momento...")
            tSplash.SetWaitFormDescription("Cargando Acuse Xml...")
            MyBase.SetProgramMessage("Cargando Acuse Xml")
            Dim tSelectedRows = New List(Of Integer)
            For Each idx In FacturasGridView.GetSelectedRows
                If Not FacturasGridView.IsGroupRow(idx) Then
                    tSelectedRows.Add(idx)
                End If
            Next
            If tSelectedRows.Count <= 0 Then
                If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            ElseIf tSelectedRows.Count > 1 Then
                If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If
            Dim tSelectedRowIndex = tSelectedRows(0)

            ' The row's RFC selects the company connection. The UUID and ComprobanteBookId
            ' identify the comprobante whose acknowledgment is loaded.
            Dim tRFCNASA As String = FacturasGridView.GetRowCellValue(tSelectedRowIndex, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTES, "RFCEmisor", "RFCReceptor").ToUpper())
            Dim tUUID As String = FacturasGridView.GetRowCellValue(tSelectedRowIndex, "UUID".ToUpper())
            Dim tComprobanteBookId As Integer = FacturasGridView.GetRowCellValue(tSelectedRowIndex, "ComprobanteBookId".ToUpper())
            ChangeConfig99ConnectionByRFC(tRFCNASA)

            Dim tGeneralConfigBAL = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.Facturak.CLS_GeneralConfigBAL()
            Dim tGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = tGeneralConfigBAL.LoadGeneralConfiguracion()

            ' The same module map and client/provider module choice as the other viewers are used
            ' to locate the acknowledgment.
            Dim tXml As String = GetAcuseCancelado(New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, tGeneralConfig.IdGuardataProject}}, tUUID, tComprobanteBookId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CLIENTES, eCFDModules.Facturak, eCFDModules.Guardata), True)

            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()

            ' The acknowledgment XML is shown in the same modal viewer used for the comprobante
            ' XML.
            Dim f = New eFacturasWinForms.CfdXmlViewForm(New CLS_ComprobanteInfo With {.CFDXML = tXml})
            f.StartPosition = FormStartPosition.CenterParent
            f.ShowDialog()

        Catch ex As Exception
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            MessageBox.Show($"VerAcuseXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If tSplash.IsSplashFormVisible Then tSplash.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub


#End Region

End Class
