' Implements the query and viewer commands of the cancellation form. The query command reads the
' selected grid rows and groups their UUIDs by RFC. For each configured project it then switches
' the connection, asks a CLS_CancelacionCFDI instance for pending answers, and merges the
' consulted UUIDs into LoadedUUIDsDictionary. A second pass per project runs CancelaNET.exe when a
' check on CLS_ComprobantesACancelar_BAL returns True, then reloads the grid. The three viewer
' commands need exactly one non-group row, switch the connection by RFC, and show the PDF, XML or
' cancellation acknowledgement; every handler uses bEnableEvents as a re-entry guard and restores
' it in Finally.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects.CLS_CancelacionConfig_Info
Imports LORVAVEX.MINETRA.Core.EntityObjects.Minetra.CLS_Parameter_Info
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports D = LORVAVEX.MINETRA.DataFoundation

Imports System.Threading
Imports System.Data.SqlClient
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraBars
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.eFacturas
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.GLOBAL
Partial Public Class CancelacionFacturasForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "GLOBAL VARIABLES"
#End Region

#Region "EVENT METHODS"
    ''' <summary>
    ''' Runs the pending-cancellation query in two passes over CancelacionConfigInfo.ProjectsConfig:
    ''' first the PAC consultation, then the external CancelaNET.exe run. Every exit, including the
    ''' early Return and Exit Sub paths below, goes through Finally, so ActualizarTabla, the cursor
    ''' reset and bEnableEvents = True always run. In unattended mode (ProcessAuto) messages go to
    ''' BitProcessAutomatic instead of dialogs, and the form closes itself at the end.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        ' A click that arrives while another handler is still running is ignored; the flag is set
        ' back to True only in Finally.
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' Per-run state is reset here: ContAuto is raised back to 1 in Finally only when
        ' ProjectandUUIDs had entries.
        ContAuto = 0
        EnviarUUID = String.Empty
        ' The manager is created hidden and is only shown further down, so the early exits check
        ' IsSplashFormVisible before closing it.
        Dim Splash As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            Dim GeneralConfigBAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL()
            ' The global configuration is loaded lazily once and then reused; it must exist before
            ' CFDIEnProduccion is read for the confirmation text.
            If LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig Is Nothing Then
                LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig = GeneralConfigBAL.LoadGeneralConfiguracion()
            End If

            'Inicia funcion de seleccionar multiples RFC y envio de UUIDs
            Dim uuidsByRFC As New Dictionary(Of String, List(Of String))


            ' For received documents the grid selection is not read at all; every project is
            ' queried for provider answers.
            If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas Then

                Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                ' An unbound or empty grid ends the run before anything is sent to the PAC.
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then
                    If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
                    If ProcessAuto = True Then
                        BitProcessAutomatic("No hay cancelaciones pendientes.")
                    Else
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Return
                End If

                Dim sels As New List(Of Integer)
                ' Group rows are skipped, so a selection that holds only group headers counts as
                ' empty.
                Dim rowHandles = FacturasGridView.GetSelectedRows()
                For Each rowHandle In rowHandles
                    If FacturasGridView.IsGroupRow(rowHandle) Then Continue For
                    sels.Add(rowHandle)
                Next

                If sels.Count <= 0 Then
                    If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
                    If ProcessAuto = True Then
                        BitProcessAutomatic("No ha seleccionado ninguna factura.")
                    Else
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If

                ' Selection order is kept, so each RFC's UUID list follows the order of the
                ' selected rows.
                For Each sel In sels

                    Dim EstatusCancelacion As Integer = CType(FacturasGridView.GetRowCellValue(sel, "EstatusCancelacion".ToUpper()), Integer)
                    Dim serie As String = FacturasGridView.GetRowCellValue(sel, "FolioSerie".ToUpper())
                    Dim folio As String = FacturasGridView.GetRowCellValue(sel, "FolioNumber".ToUpper())
                    Dim rfcSel As String = FacturasGridView.GetRowCellValue(sel, "RFCEmisor".ToUpper())

                    ' A single row whose EstatusCancelacion is not 6 aborts the whole run, and the
                    ' UUIDs already collected are discarded. Grid columns are looked up by their
                    ' upper-case names.
                    If EstatusCancelacion <> 6 Then
                        If ProcessAuto = True Then
                            BitProcessAutomatic($"El comprobante [Serie: {serie}] [Folio: {folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.")
                        Else
                            MessageBox.Show($"El comprobante [Serie: {serie}] [Folio: {folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Exit Sub
                    End If

                    Dim uuid As String = CType(FacturasGridView.GetRowCellValue(sel, "UUID".ToUpper()), Object).ToString()

                    ' Adds the UUID to the list of an RFC seen before, or starts a new list for an
                    ' RFC seen for the first time.
                    If uuidsByRFC.ContainsKey(rfcSel) Then
                        uuidsByRFC(rfcSel).Add(uuid)
                    Else
                        uuidsByRFC.Add(rfcSel, New List(Of String) From {uuid})
                    End If

                Next
            End If

            If ProcessAuto = False Then
                ' The test-mode warning is appended only when the configuration says CFDI is not
                ' in production; in production the extra text is empty.
                Dim msgModoPrueba As String = If(LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, "", vbCrLf & "la consulta se ejecutará en MODO PRUEBA")
                ' Declining leaves through Finally, which still refreshes the table.
                If MessageBox.Show($"¿Consultar las cancelaciones pendientes en el SAT?{vbCrLf}Advertencia!, este proceso puede consumir Folios. {msgModoPrueba}", "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
            End If

            Splash.ShowWaitForm()
            Splash.SetWaitFormCaption("Espere un momento...")
            Splash.SetWaitFormDescription("Consultando en el SAT.")
            MyBase.SetProgramMessage("Consultando...")

            ' One list is shared by every project's consultation call; this method does not read
            ' it afterwards.
            Dim uuids As New List(Of String)

            LOG("Consulta al PAC")
            ' First pass. The connection and Me.Project are switched before the business object is
            ' created and initialised, so the business object works against the current project.
            For Each ProjectConfig In CancelacionConfigInfo.ProjectsConfig
                Try
                    ' Each project runs inside its own Try, so a failure is reported for that
                    ' project and the loop moves on to the next one.
                    ChangeConfig99Connection(ProjectConfig.ProjectId)
                    Me.Project = ProjectConfig.ProjectId
                    LOG(ProjectConfig.ProjectId.ToString())
                    Dim CancelacionCFDIBAL As New CLS_CancelacionCFDI()
                    InstanceCancelacionCFDI(CancelacionCFDIBAL)

                    Select Case TipoPendiente
                            Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas

                                ' Projects whose RFC had no selected rows are skipped; Continue
                                ' For here jumps to the next project.
                                If Not uuidsByRFC.ContainsKey(ProjectConfig.RFC) Then Continue For
                                ' isFacturak decides whether the business object's overload (which
                                ' takes an extra Nothing argument) or the form's own
                                ' ConsultarRespuestasPendientesDeClientes does the query.
                                If isFacturak Then
                                    CancelacionCFDIBAL.ConsultarRespuestasPendientesDeClientes(0, uuids, uuidsByRFC(ProjectConfig.RFC), True, Nothing)
                                Else
                                    ConsultarRespuestasPendientesDeClientes(0, uuids, uuidsByRFC(ProjectConfig.RFC), True)
                                End If

                            Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas

                                CancelacionCFDIBAL.ConsultarRespuestasPendientesAProveedores(uuids, True)

                                ' With no DataSource configured the business object completes the
                                ' voucher information itself; otherwise the form's overload is
                                ' given the DataSource name.
                                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                    CancelacionCFDIBAL.AutoCompletarInformacionComprobantes()
                                Else
                                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                                End If

                    End Select

                    ' Merges the consulted UUIDs into LoadedUUIDsDictionary under the project's
                    ' RFC without duplicates, e.g. existing {X: [A]} plus consulted [A, B] gives
                    ' {X: [A, B]}.
                    If CancelacionCFDIBAL.LastConsultedUUIDs IsNot Nothing Then
                        For Each IterUUIDs In CancelacionCFDIBAL.LastConsultedUUIDs
                            If LoadedUUIDsDictionary.ContainsKey(ProjectConfig.RFC) Then
                                If Not LoadedUUIDsDictionary.Item(ProjectConfig.RFC).Contains(IterUUIDs) Then
                                    LoadedUUIDsDictionary.Item(ProjectConfig.RFC).Add(IterUUIDs)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(ProjectConfig.RFC, New List(Of String) From {IterUUIDs})
                            End If
                        Next
                    End If
                Catch ex As Exception
                    If ProcessAuto = True Then
                        BitProcessAutomatic($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}  Error: {ex.Message}")
                    Else
                        MessageBox.Show($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}  Error: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Try
            Next
            ' Reloads the pending list, passing True only when received documents are being
            ' queried.
            Callback.RunMethod(New Thread(Sub()
                                              LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas)
                                          End Sub))
            FacturasGridView.BestFitColumns()
            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()

            ' Second pass, run after the wait form has closed. The connection is switched again
            ' for each project before the check, so the check runs against that project.
            For Each ProjectConfig In CancelacionConfigInfo.ProjectsConfig
                ChangeConfig99Connection(ProjectConfig.ProjectId)
                Me.Project = ProjectConfig.ProjectId
                Try
                    Dim cCMBAL As New CLS_ComprobantesACancelar_BAL
                    ' CancelaNET.exe is started only when this check returns True; otherwise the
                    ' run is just logged.
                    Dim DFSCancelacionDentroRango As Boolean = cCMBAL.ComprobantesACancelarSinFechaDeSolicitudDeCancelacion()
                    If DFSCancelacionDentroRango Then
                        LOG($"Iniciando Proceso de consulta. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}")
                        ' Using disposes the process object once the child has exited.
                        Using proceso As New Process()
                        proceso.StartInfo.FileName = "CancelaNET.exe"
                        ' Arguments in order: quoted login, the fixed token PCAMWSCM, 1, the
                        ' ProjectId, and 1 or 0 for unattended mode. The password goes in the
                        ' environment, off the command line.
                        proceso.StartInfo.UseShellExecute = False
                        ' EnvironmentVariables only take effect when UseShellExecute is False, as
                        ' set above; with shell execute, Start throws.
                        proceso.StartInfo.EnvironmentVariables("CANCELANET_PASSWORD") = LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password
                        ' For login user1, project 12 and unattended mode the arguments are
                        ' "user1" PCAMWSCM 1 12 1 followed by a trailing space.
                        proceso.StartInfo.Arguments = $"""{LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login}"" PCAMWSCM 1 {ProjectConfig.ProjectId} {If(ProcessAuto = True, 1, 0)} "
                        proceso.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                        proceso.Start()
                        BitProcessAutomatic($"Iniciando Proceso de consulta. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}")
                        ' This blocks the UI thread until the child exits, so projects are
                        ' processed one after another.
                        proceso.WaitForExit()
                        End Using
                        ' This calls the form's overload directly with the DataSource, without the
                        ' empty-DataSource branch used in the first pass.
                        AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                    Else
                        LOG($"Las fechas de Solicitud de Cancelacion del ProjectId{ProjectConfig.ProjectId} RFC{ProjectConfig.RFC} ")
                    End If

                Catch ex As Exception
                    ' In unattended mode the form is asked to close here, but the loop still goes
                    ' on to the remaining projects.
                    LOG($"Ocurrio un conflicto. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}")
                    If ProcessAuto = True Then
                        BitProcessAutomatic($"Ocurrio un conflicto. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}  Error: {ex.Message}")
                        Close()
                    Else
                        MessageBox.Show($"Ocurrio un conflicto. ProjectId:{ProjectConfig.ProjectId}  RFC: {ProjectConfig.RFC}  Error: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Try
            Next

            ' This second reload always passes True, whatever TipoPendiente is.
            Callback.RunMethod(New Thread(Sub()
                                              LoadPendientes(True)
                                          End Sub))
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            ' In unattended mode a successful run ends by closing the form.
            If ProcessAuto = True Then
                BitProcessAutomatic("Consulta SAT realizada correctamente.")
                Close()
            Else
                MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception

            ' Any error outside the per-project Try blocks ends up here; in unattended mode it
            ' also closes the form.
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            If ProcessAuto = True Then
                BitProcessAutomatic("Ocurrio un error:  " & ex.Message)
                Close()
            Else
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Finally
            ' When ProjectandUUIDs has entries, they are sent on only if DataSource equals
            ' AUDITANET, compared in upper case. The collection is cleared and ContAuto set to 1
            ' either way.
            If Me.ProjectandUUIDs.Count > 0 Then
                If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                    For Each pu In Me.ProjectandUUIDs
                        EnviarUUIDAuditaNEt(pu.Key, pu.Value)
                    Next
                End If

                Me.ProjectandUUIDs.Clear()
                ContAuto = 1
            End If

            ' The table is refreshed on every exit path: success, early validation exit, a
            ' declined confirmation or an exception.
            ActualizarTabla()

            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            Cursor = System.Windows.Forms.Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Opens the printable format of one selected voucher. The wait form is shown only after the
    ''' selection checks pass.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Dim Splash As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            MyBase.SetProgramMessage("Intentando visualizar la factura...")

            Dim selections As New List(Of Integer)
            Dim rowHandles = FacturasGridView.GetSelectedRows()
            For Each rowHandle In rowHandles
                If FacturasGridView.IsGroupRow(rowHandle) Then Continue For
                selections.Add(rowHandle)
            Next

            ' Zero selected rows and more than one selected row are rejected separately; group
            ' rows do not count toward either.
            If selections.Count <= 0 Then
                If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If selections.Count > 1 Then
                If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            Splash.ShowWaitForm()
            Splash.SetWaitFormCaption("Espere un momento...")
            Splash.SetWaitFormDescription("Cargando Formato...")

            Dim selection As Integer = selections(0)

            Dim UUID As String = CType(FacturasGridView.GetRowCellValue(selection, "UUID".ToUpper()), Object)
            Dim ComprobanteId As String = CType(FacturasGridView.GetRowCellValue(selection, "ComprobanteBookId".ToUpper()), Object)
            ' Despite the variable name, for received documents this holds the receptor RFC,
            ' because the column is chosen by TipoPendiente.
            Dim RFCEmisor As String = FacturasGridView.GetRowCellValue(selection, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper()))

            ' The connection is switched by RFC before the general configuration is loaded, so
            ' IdGuardataProject is read through whichever connection this switch sets.
            ChangeConfig99ConnectionByRFC(RFCEmisor)

            Dim ConfigBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL()
            Dim gGeneralConfig As CLS_GeneralConfigInfo = ConfigBAL.LoadGeneralConfiguracion()

            ' Only the Guardata entry is filled, even when the module passed below is eCFD.
            Dim ProjectsConfig As New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
            ProjectsConfig.Add(MOD_Funciones.eCFDModules.Guardata, gGeneralConfig.IdGuardataProject)

            ' The wait form is closed before VerFormato runs, so it does not stay over the viewer.
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            ' ComprobanteId is held as a String here and converted with CInt; a value that is not
            ' numeric ends in the Catch message.
            CancelaNET.MOD_Funciones.VerFormato(ProjectsConfig, UUID, CInt(ComprobanteId), If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.eCFD), True)

        Catch ex As Exception
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            MessageBox.Show($"VerPDFBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            bEnableEvents = True
            Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Loads the XML of one selected voucher and shows it in a modal reader. Unlike the PDF
    ''' handler, the wait form is shown before the selection is validated, so each early exit closes
    ''' it.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Dim Splash As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            Splash.ShowWaitForm()
            Splash.SetWaitFormCaption("Espere un momento...")
            Splash.SetWaitFormDescription("Cargando Xml del comprobante...")
            MyBase.SetProgramMessage("Cargando Xml...")

            Dim selections As New List(Of Integer)
            Dim rowHandles = FacturasGridView.GetSelectedRows()

            For Each rowHandle In rowHandles
                If FacturasGridView.IsGroupRow(rowHandle) Then Continue For
                selections.Add(rowHandle)
            Next

            If selections.Count <= 0 Then
                If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If selections.Count > 1 Then
                If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            ' By this point exactly one non-group row remains.
            Dim selection As Integer = selections(0)

            ' For received documents the receptor RFC column is read, so the connection follows
            ' the RFC on this company's side of the document.
            Dim RFCEmisor As String = FacturasGridView.GetRowCellValue(selection, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper()))
            Dim UUID As String = CType(FacturasGridView.GetRowCellValue(selection, "UUID".ToUpper()), Object)
            Dim ComprobanteId As Integer = CType(FacturasGridView.GetRowCellValue(selection, "ComprobanteBookId".ToUpper()), Object)

            ChangeConfig99ConnectionByRFC(RFCEmisor)

            Dim ConfigBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL()
            Dim gGeneralConfig As CLS_GeneralConfigInfo = ConfigBAL.LoadGeneralConfiguracion()

            Dim ProjectsConfig As New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
            ProjectsConfig.Add(MOD_Funciones.eCFDModules.Guardata, gGeneralConfig.IdGuardataProject)

            ' The module is Guardata for emitted documents and eCFD for received ones, while
            ' ProjectsConfig always carries only the Guardata project id.
            Dim xmlText As String = CancelaNET.MOD_Funciones.GetXml(ProjectsConfig, UUID, ComprobanteId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.eCFD), True)

            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()

            ' The XML text is wrapped in a CLS_ComprobanteInfo through CFDXML and shown modally in
            ' xFEC750010, centred on this form.
            Dim XmlReaderForm As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo() With {.CFDXML = xmlText})
            XmlReaderForm.StartPosition = FormStartPosition.CenterParent
            XmlReaderForm.ShowDialog()

        Catch ex As Exception
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            MessageBox.Show($"VerXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            Cursor = System.Windows.Forms.Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the XML handler, but it fetches the cancellation acknowledgement through
    ''' GetAcuseCancelado instead of the voucher XML.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If Not bEnableEvents Then Return
        bEnableEvents = False
        Cursor = System.Windows.Forms.Cursors.WaitCursor
        Dim Splash As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            Splash.ShowWaitForm()
            Splash.SetWaitFormCaption("Espere un momento...")
            Splash.SetWaitFormDescription("Cargando Acuse Xml...")
            MyBase.SetProgramMessage("Cargando Acuse Xml")

            Dim selections As New List(Of Integer)
            Dim rowHandles = FacturasGridView.GetSelectedRows()

            For Each rowHandle In rowHandles
                If FacturasGridView.IsGroupRow(rowHandle) Then Continue For
                selections.Add(rowHandle)
            Next

            If selections.Count <= 0 Then
                If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            If selections.Count > 1 Then
                If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            Dim selection As Integer = selections(0)

            Dim RFCEmisor As String = FacturasGridView.GetRowCellValue(selection, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper()))
            Dim UUID As String = CType(FacturasGridView.GetRowCellValue(selection, "UUID".ToUpper()), Object)
            ' ComprobanteId is converted from the grid cell to Integer at assignment; a cell that
            ' cannot be converted ends in the Catch message.
            Dim ComprobanteId As Integer = CType(FacturasGridView.GetRowCellValue(selection, "ComprobanteBookId".ToUpper()), Object)

            ChangeConfig99ConnectionByRFC(RFCEmisor)

            Dim ConfigBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL()
            Dim gGeneralConfig As CLS_GeneralConfigInfo = ConfigBAL.LoadGeneralConfiguracion()

            Dim ProjectsConfig As New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
            ProjectsConfig.Add(MOD_Funciones.eCFDModules.Guardata, gGeneralConfig.IdGuardataProject)

            ' The same module choice applies here: Guardata for emitted documents, eCFD for
            ' received ones.
            Dim xmlText As String = CancelaNET.MOD_Funciones.GetAcuseCancelado(ProjectsConfig, UUID, ComprobanteId, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.eCFD), True)

            ' The wait form is closed before the modal reader opens, so it does not stay on top of
            ' the reader.
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()

            Dim XmlReaderForm As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo() With {.CFDXML = xmlText})
            XmlReaderForm.StartPosition = FormStartPosition.CenterParent
            XmlReaderForm.ShowDialog()

        Catch ex As Exception
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            MessageBox.Show($"VerAcuseXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If Splash.IsSplashFormVisible Then Splash.CloseWaitForm()
            MyBase.SetProgramMessage(String.Empty)
            Cursor = System.Windows.Forms.Cursors.Default
            bEnableEvents = True
        End Try
    End Sub
#End Region
End Class
