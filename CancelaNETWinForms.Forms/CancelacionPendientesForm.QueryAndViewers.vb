Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA

Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports DevExpress.XtraEditors.DXErrorProvider

Imports DevExpress.Data
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraSplashScreen
Partial Public Class CancelacionPendientesForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
#Region "Variables y controles de Search"
#End Region
#Region "BarButtonItem"
    ''' <summary>
    ''' Queries pending CFDI cancellations and opens viewers for the PDF, XML or cancellation
    ''' acknowledgement of one selected invoice. Every handler uses bEnableEvents as a reentry
    ''' guard: it is cleared on entry and set again in Finally. Each handler also uses a wait cursor
    ''' and a DevExpress splash that is closed on every exit path. The query handler groups the
    ''' selected UUIDs by issuer RFC and walks each project config, switching the connection before
    ''' calling CLS_CancelacionCFDI and merging the consulted UUIDs into LoadedUUIDsDictionary; it
    ''' then runs CancelaNET.exe where needed and reloads through LoadPendientes and
    ''' ActualizarTabla. In automatic mode, messages go to BitProcessAutomatic instead of dialogs,
    ''' and the form closes itself.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object, _
                                                    e As DevExpress.XtraBars.ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        ' This check sits before the Try, so a click that arrives while another handler is running
        ' leaves the flag and cursor untouched.
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        ' ContAuto starts each run at 0. The Finally block sets it to 1 only when ProjectandUUIDs
        ' held entries to send.
        ContAuto = 0
        EnviarUUID = String.Empty
        Dim SplashMng As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            Dim GeneralConfigBAL As New CLS_GeneralConfigBAL()
            ' The general configuration is loaded once and cached in gGeneralConfig for later
            ' clicks. Its CFDIEnProduccion flag drives the test-mode warning in the confirmation
            ' below.
            If gGeneralConfig Is Nothing Then gGeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion()
            ' This maps each issuer RFC to the UUIDs selected for it. It is filled only in
            ' eCancelacion mode, so other modes reach the project loop with it empty.
            Dim PendientesARevisr As New Dictionary(Of String, List(Of String))
            If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacion Then
                Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                ' TryCast yields Nothing when the grid is bound to anything other than a
                ' DataTable, so that case is treated like an empty table. The Exit Sub still runs
                ' the Finally block, which refreshes the table.
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then
                    If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
                    If ProcessAuto Then
                        BitProcessAutomatic("No hay cancelaciones pendientes.")
                    Else
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
                ' Group header rows are dropped, so a selection made only of group rows counts as
                ' no selection.
                Dim intRows As New List(Of Integer)
                Dim selectedRows As Integer() = FacturasGridView.GetSelectedRows()
                For Each rowHandle As Integer In selectedRows
                    If Not FacturasGridView.IsGroupRow(rowHandle) Then
                        intRows.Add(rowHandle)
                    End If
                Next
                If (intRows.Count <= 0) Then
                    If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
                    If ProcessAuto Then
                        BitProcessAutomatic("No ha seleccionado ninguna factura.")
                    Else
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
                For Each intRow As Integer In intRows
                    ' Every selected row must have EstatusCancelacion equal to 6. One row with any
                    ' other status aborts the whole query rather than being skipped. For example,
                    ' with selected statuses 6, 6 and 4, the third row's message is shown and
                    ' nothing is sent.
                    If CInt(FacturasGridView.GetRowCellValue(intRow, "EstatusCancelacion".ToUpper())) <> 6 Then
                        Dim Serie As String = CStr(FacturasGridView.GetRowCellValue(intRow, "FolioSerie".ToUpper()))
                        Dim Folio As String = CStr(FacturasGridView.GetRowCellValue(intRow, "FolioNumber".ToUpper()))
                        If ProcessAuto Then
                            BitProcessAutomatic($"El comprobante [Serie: {Serie}] [Folio: {Folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.")
                        Else
                            MessageBox.Show($"El comprobante [Serie: {Serie}] [Folio: {Folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Exit Sub
                    End If
                    Dim UUID As String = FacturasGridView.GetRowCellValue(intRow, "UUID".ToUpper()).ToString()
                    ' The key is the issuer RFC, which is later compared with each
                    ' ProjectConfig.RFC. A row whose RFC matches no project is never queried.
                    Dim RFC As String = CStr(FacturasGridView.GetRowCellValue(intRow, "RFCEmisor".ToUpper()))
                    If PendientesARevisr.ContainsKey(RFC) Then
                        PendientesARevisr(RFC).Add(UUID)
                    Else
                        PendientesARevisr.Add(RFC, New List(Of String) From {UUID})
                    End If
                Next
            End If

            If Not ProcessAuto Then
                ' This is empty in production. Otherwise a second line warns that the query runs
                ' in test mode.
                Dim CFDIEnProduccionStr = If(gGeneralConfig.CFDIEnProduccion, "", ControlChars.NewLine & "la consulta se ejecutará en MODO PRUEBA")
                ' Only interactive runs ask for confirmation. Answering No leaves through Finally,
                ' which still refreshes the table.
                If MessageBox.Show($"¿Consultar las cancelaciones pendientes en el SAT?{ControlChars.NewLine}Advertencia!, este proceso puede consumir Folios. {CFDIEnProduccionStr}", "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub
            End If
            SplashMng.ShowWaitForm()
            SplashMng.SetWaitFormCaption("Espere un momento...")
            SplashMng.SetWaitFormDescription("Consultando en el SAT.")

            MyBase.SetProgramMessage("Consultando...")

            ' One list is passed to every project's call, so whatever those calls add to it
            ' carries over from one project to the next.
            Dim UUIDSRevisados = New List(Of String)

            LOG("Consulta al PAC")
            ' For each project, the connection is switched and Project is set before the
            ' CLS_CancelacionCFDI instance is created and configured.
            For Each ProjectConfig In CancelacionConfigInfo.ProjectsConfig
                Try
                    ChangeConfig99Connection(ProjectConfig.ProjectId)
                    Project = CStr(ProjectConfig.ProjectId)
                    LOG(ProjectConfig.ProjectId.ToString())
                    Dim CancelacionCFDI = New CLS_CancelacionCFDI()
                    InstanceCancelacionCFDI(CancelacionCFDI)
                    Select Case TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacion
                            Dim Emisor As String = ProjectConfig.RFC
                            ' In eCancelacion mode, a project is queried only when its RFC has
                            ' selected UUIDs, and only those UUIDs are passed.
                            If PendientesARevisr.ContainsKey(Emisor) Then CancelacionCFDI.ConsultarRespuestasPendientesDeClientes(0, UUIDSRevisados, PendientesARevisr(Emisor), True, Nothing)
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.eSolicitudCancelar
                            CancelacionCFDI.ConsultarRespuestasPendientesAProveedores(UUIDSRevisados, True)
                            ' An empty DataSource uses the class's own auto-completion. Otherwise
                            ' the form's overload receives the data source name, the same choice
                            ' ActualizarTabla makes.
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                CancelacionCFDI.AutoCompletarInformacionComprobantes()
                            Else
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If
                    End Select
                    ' The consulted UUIDs are merged under the project's RFC. Unlike the load in
                    ' ActualizarTabla, a UUID already in the list is not added again.
                    If Not CancelacionCFDI.LastConsultedUUIDs Is Nothing Then
                        For Each uuid In CancelacionCFDI.LastConsultedUUIDs
                            If LoadedUUIDsDictionary.ContainsKey(ProjectConfig.RFC) Then
                                If Not LoadedUUIDsDictionary(ProjectConfig.RFC).Contains(uuid) Then
                                    LoadedUUIDsDictionary(ProjectConfig.RFC).Add(uuid)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(ProjectConfig.RFC, New List(Of String) From {uuid})
                            End If
                        Next
                    End If

                Catch ex As Exception
                    ' A failure in one project is reported, and the loop goes on with the next
                    ' project.
                    If ProcessAuto Then
                        BitProcessAutomatic($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}  Error: {ex.Message}")
                    Else
                        MessageBox.Show($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}  Error: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Try
            Next
            '' Recarga de informacion sobre DB
            Callback.RunMethod(New Threading.Thread(Sub()
                                                        ' The argument is True only in eSolicitudCancelar
                                                        ' mode. The reload is handed to Callback.RunMethod
                                                        ' on a new thread.
                                                        LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eSolicitudCancelar)
                                                    End Sub))
            ' Column widths are refitted right after the reload is handed off, so that the grid is
            ' sized for the refreshed data.
            FacturasGridView.BestFitColumns()

            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()

            ' In this second pass, the connection switch sits outside the inner Try. A failure
            ' there goes to the outer Catch and ends the whole run, instead of being reported per
            ' project.
            For Each ProjectConfig In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(ProjectConfig.ProjectId)
                Project = CStr(ProjectConfig.ProjectId)
                Try
                    Dim BAL = New CLS_ComprobantesACancelar_BAL
                    ' CancelaNET.exe is launched only for projects where this check returns True.
                    ' Otherwise the project is just logged.
                    If BAL.ComprobantesACancelarSinFechaDeSolicitudDeCancelacion() Then

                        LOG($"Iniciando Proceso de consulta. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}")

                        Using NewProcess As New Process()
                            NewProcess.StartInfo.FileName = "CancelaNET.exe"
                            NewProcess.StartInfo.UseShellExecute = False
                            ' The password travels in an environment variable of the child
                            ' process, so it stays off its argument list.
                            NewProcess.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = gUsuario.Password
                            ' The arguments are the login, a fixed token, 1, the project id and an
                            ' automatic flag. For example, login usr, project 12 in automatic mode
                            ' gives "usr PCAMWSCM 1 12 1 ".
                            NewProcess.StartInfo.Arguments = $"{gUsuario.Login} PCAMWSCM 1 {ProjectConfig.ProjectId} {If(ProcessAuto, 1, 0)} "
                            NewProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                            NewProcess.Start()

                            ' BitProcessAutomatic writes only when ProcessAuto is set, so
                            ' interactive runs keep just the LOG entry above.
                            BitProcessAutomatic($"Iniciando Proceso de consulta. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}")

                            ' This blocks the UI thread until the child exits, so the projects are
                            ' processed one after another.
                            NewProcess.WaitForExit()
                        End Using
                        ' Unlike the first loop, the form's overload is called here with the
                        ' configured data source whether or not it is empty.
                        AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                    Else
                        LOG($"Las fechas de Solicitud de Cancelacion del ProjectId{ProjectConfig.ProjectId} RFC{ProjectConfig.RFC} ")
                    End If

                Catch ex As Exception
                    LOG($"Ocurrio un conflicto. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}")
                    ' In automatic mode, the first failing project closes the form and stops the
                    ' remaining projects. Interactively, the error is shown and the loop
                    ' continues.
                    If ProcessAuto Then
                        BitProcessAutomatic($"Ocurrio un conflicto. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}  Error: {ex.Message}")
                        Close()
                        Exit Sub
                    Else
                        MessageBox.Show($"Ocurrio un conflicto. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}  Error: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Try
            Next

            ' Recarga de informacion sobre DB
            Callback.RunMethod(New Threading.Thread(Sub()
                                                        ' This second reload always passes True, whatever
                                                        ' the pending type.
                                                        LoadPendientes(True)
                                                    End Sub))
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            ' The form closes after a successful automatic run. Exit Sub still runs the Finally
            ' block before the handler returns.
            If ProcessAuto Then
                BitProcessAutomatic("Consulta SAT realizada correctamente.")
                Close()
                Exit Sub
            Else
                MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' The outer handler closes the splash first, so the error dialog is not hidden behind
            ' it.
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            If ProcessAuto Then
                BitProcessAutomatic($"Ocurrio un error:  {ex.Message}")
                Close()
                Exit Sub
            Else
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            ' ProjectandUUIDs is filled outside this handler. Its pairs are sent only when the
            ' data source is AUDITANET, compared in upper case. The dictionary is cleared in
            ' either case.
            If ProjectandUUIDs.Count > 0 Then
                If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                    For Each pair In ProjectandUUIDs
                        EnviarUUIDAuditaNEt(pair.Key, pair.Value)
                    Next
                End If
                ProjectandUUIDs.Clear()
                ContAuto = 1
            End If
            ' This runs on every path through the Try, including early exits, the declined
            ' confirmation and errors. ActualizarTabla itself also restores the cursor and
            ' bEnableEvents.
            ActualizarTabla()
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            ' The status text set at the start of the query is cleared here, whatever the outcome.
            MyBase.SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try

    End Sub

    ''' <summary>
    ''' The PDF viewer accepts exactly one non-group row. Its splash is shown only after the
    ''' selection checks pass, whereas the XML handlers show it first.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, _
                                              e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Dim SplashMng As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

        Try
            ' The status text is set before the selection checks, and the Finally block clears it
            ' again on every exit.
            MyBase.SetProgramMessage("Intentando visualizar la factura...")

            Dim intRows As New List(Of Integer)
            Dim selectedRows As Integer() = FacturasGridView.GetSelectedRows()
            For Each rowHandle As Integer In selectedRows
                If Not FacturasGridView.IsGroupRow(rowHandle) Then
                    intRows.Add(rowHandle)
                End If
            Next
            If (intRows.Count <= 0) Then
                If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' Selecting several rows is refused rather than resolved to the first one, so the
            ' viewer always matches a single row.
            If (intRows.Count > 1) Then
                If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            SplashMng.ShowWaitForm()
            SplashMng.SetWaitFormCaption("Espere un momento...")
            SplashMng.SetWaitFormDescription("Cargando Formato...")

            ' Row handles come from the selection, so this is the only non-group row selected.
            Dim iRow As Integer = intRows(0)
            Dim UUID As String
            Dim ComprobanteBookId As String
            Dim FiltroCampo As String
            UUID = CStr(FacturasGridView.GetRowCellValue(iRow, "UUID".ToUpper))
            ' The id is read as text here and converted with CInt when it is passed to VerFormato.
            ComprobanteBookId = CStr(FacturasGridView.GetRowCellValue(iRow, "ComprobanteBookId".ToUpper))
            ' In eCancelacion mode the issuer RFC picks the connection; every other mode uses the
            ' receiver RFC.
            FiltroCampo = CStr(FacturasGridView.GetRowCellValue(iRow, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacion, "RFCEmisor", "RFCReceptor").ToUpper))

            ' The switch comes before LoadGeneralConfiguracion, so the configuration is read under
            ' the connection chosen for this row.
            ChangeConfig99ConnectionByRFC(FiltroCampo)

            ' This configuration is loaded fresh on each click from a different business layer
            ' than the cached gGeneralConfig used by the query.
            Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
            ' Only the Guardata module is mapped, and it is mapped to the project id read from
            ' this row's configuration.
            Dim GUARDATAIdsByModule As Dictionary(Of eCFDModules, Integer) = New Dictionary(Of eCFDModules, Integer) From {
                {eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject}
            }

            ' The splash is closed before the viewer opens, so it does not sit over it.
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            ' The module is eFacturasCancelacion in eCancelacion mode and
            ' eFacturasSolicitudCancelacion otherwise, chosen through IIf.
            VerFormato(GUARDATAIdsByModule, UUID, CInt(ComprobanteBookId),
                        IIf(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacion,
                            eCFDModules.eFacturasCancelacion, eCFDModules.eFacturasSolicitudCancelacion), True)

        Catch ex As Exception
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            MessageBox.Show($"VerPDFBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' Every Exit Sub inside the Try passes through here, so the guard flag, the status
            ' text and the cursor are restored on each path.
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' The XML viewer shows its splash before validating the selection, so each early exit has to
    ''' close the splash before showing its message.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, _
                                              e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Dim SplashMng As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

        Try
            SplashMng.ShowWaitForm()
            SplashMng.SetWaitFormCaption("Espere un momento...")
            SplashMng.SetWaitFormDescription("Cargando Xml del comprobante...")
            MyBase.SetProgramMessage("Cargando Xml...")

            Dim intRows As New List(Of Integer)
            Dim selectedRows As Integer() = FacturasGridView.GetSelectedRows()
            For Each rowHandle As Integer In selectedRows
                If Not FacturasGridView.IsGroupRow(rowHandle) Then
                    intRows.Add(rowHandle)
                End If
            Next
            If (intRows.Count <= 0) Then
                If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If (intRows.Count > 1) Then
                If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim iRow As Integer = intRows(0)
            Dim FiltroCampo As String
            Dim UUID As String
            Dim ComprobanteBookId As Integer
            FiltroCampo = CStr(FacturasGridView.GetRowCellValue(iRow, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacion, "RFCEmisor", "RFCReceptor").ToUpper))
            UUID = CStr(FacturasGridView.GetRowCellValue(iRow, "UUID".ToUpper))
            ' Here the id is converted with CInt when it is read, so a value that cannot be
            ' converted fails into the Catch before the connection is switched.
            ComprobanteBookId = CInt(FacturasGridView.GetRowCellValue(iRow, "ComprobanteBookId".ToUpper))

            ' As in the PDF viewer, the connection follows the row's issuer or receiver RFC before
            ' the configuration is loaded.
            ChangeConfig99ConnectionByRFC(FiltroCampo)

            Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
            ' GetXml receives the same Guardata mapping and module choice as the PDF viewer and
            ' returns the comprobante XML as text.
            Dim strXml As String = GetXml(New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject}}, UUID, ComprobanteBookId,
                                          IIf(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacion,
                                              eCFDModules.eFacturasCancelacion, eCFDModules.eFacturasSolicitudCancelacion), True)

            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            ' The XML text is wrapped in a CLS_ComprobanteInfo and shown modally with xFEC750010,
            ' centred on this form.
            Dim FormPlugIn = New eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = strXml})
            FormPlugIn.StartPosition = FormStartPosition.CenterParent
            FormPlugIn.ShowDialog()

        Catch ex As Exception
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            MessageBox.Show($"VerXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' The Finally block closes the splash again in case an exit path skipped it.
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try

    End Sub

    ''' <summary>
    ''' The acknowledgement viewer follows the XML viewer step by step. Its messages mention the
    ''' acuse, and it calls GetAcuseCancelado instead of GetXml.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, _
                                                   e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Cursor = Cursors.WaitCursor
        Dim SplashMng As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

        Try
            SplashMng.ShowWaitForm()
            SplashMng.SetWaitFormCaption("Espere un momento...")
            SplashMng.SetWaitFormDescription("Cargando Acuse Xml...")
            MyBase.SetProgramMessage("Cargando Acuse Xml")

            Dim intRows As New List(Of Integer)
            Dim selectedRows As Integer() = FacturasGridView.GetSelectedRows()
            For Each rowHandle As Integer In selectedRows
                If Not FacturasGridView.IsGroupRow(rowHandle) Then
                    intRows.Add(rowHandle)
                End If
            Next
            If (intRows.Count <= 0) Then
                If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If (intRows.Count > 1) Then
                If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            Dim iRow As Integer = intRows(0)
            Dim FiltroCampo As String
            Dim UUID As String
            Dim ComprobanteBookId As Integer
            ' The RFC column chosen here decides which connection serves the acknowledgement, in
            ' the same way as in the other viewers.
            FiltroCampo = CStr(FacturasGridView.GetRowCellValue(iRow, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacion, "RFCEmisor", "RFCReceptor").ToUpper))
            UUID = CStr(FacturasGridView.GetRowCellValue(iRow, "UUID".ToUpper))
            ComprobanteBookId = CInt(FacturasGridView.GetRowCellValue(iRow, "ComprobanteBookId".ToUpper))

            ChangeConfig99ConnectionByRFC(FiltroCampo)

            Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
            ' The same module choice and Guardata mapping are passed. The returned XML is shown
            ' with the same viewer as the comprobante.
            Dim strXml As String = GetAcuseCancelado(New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject}}, UUID, ComprobanteBookId,
                                          IIf(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.eCancelacion,
                                              eCFDModules.eFacturasCancelacion, eCFDModules.eFacturasSolicitudCancelacion), True)

            ' The splash is closed before the modal viewer opens, because the viewer blocks until
            ' the user closes it.
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            Dim FormPlugIn = New eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = strXml})

            FormPlugIn.StartPosition = FormStartPosition.CenterParent
            FormPlugIn.ShowDialog()
        Catch ex As Exception
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            MessageBox.Show($"VerAcuseXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' This repeats the splash check from the Catch, so the splash is closed whether the
            ' handler ended normally, returned early or failed.
            If (SplashMng.IsSplashFormVisible) Then SplashMng.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try

    End Sub

#End Region
End Class
