' Drives a ribbon form that works on a grid of invoices pending cancellation: it queries pending
' cancellation answers per configured project and opens the PDF, XML or cancellation-receipt XML
' of one selected row. The consult handler groups the selected UUIDs by issuer RFC and asks for
' confirmation unless ProcessAuto is set. It then runs one CLS_CancelacionCFDI query per entry of
' CancelacionConfigInfo.ProjectsConfig and merges the returned UUIDs into LoadedUUIDsDictionary.
' Finally it reloads the pending list through Callback and, in its Finally block, sends any
' ProjectandUUIDs entries when the data source is AUDITANET. Every handler uses bEnableEvents as a
' re-entry guard, and ProcessAuto sends messages to BitProcessAutomatic instead of a MessageBox.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects

Partial Public Class CancellationConsultForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    Friend WithEvents LabelControlConsulta As DevExpress.XtraEditors.LabelControl
    Friend WithEvents FacturasGridControl As DevExpress.XtraGrid.GridControl
    Friend WithEvents FacturasGridView As DevExpress.XtraGrid.Views.Grid.GridView

    ''' <summary>
    ''' Issuer RFC mapped to the UUIDs returned by consults, with no duplicate UUID under one RFC;
    ''' it is used without a Nothing check, so it must exist before a consult runs, and here it is
    ''' only appended to.
    ''' </summary>
    Private LoadedUUIDsDictionary As Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Must be loaded before a consult: ProjectsConfig gives the projects to visit, and
    ''' GeneralConfig.DataSource picks the completion path for supplier queries and whether the
    ''' collected UUIDs are sent at the end.
    ''' </summary>
    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
    ''' <summary>
    ''' Used to run the reload of the pending list after the project loop.
    ''' </summary>
    Private Callback As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    ''' <summary>
    ''' Reset to False after each consult that reaches the end of the project loop.
    ''' </summary>
    Private ExistNewDataCanc As Boolean

    ''' <summary>
    ''' Queries pending cancellation answers for every configured project and then rebuilds the
    ''' grid; for client-type pending work, only the selected rows are queried, grouped by issuer
    ''' RFC.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        ' Works as a re-entry guard; every Exit Sub below lies inside the Try, so the Finally
        ' block always sets it back to True.
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            ' ContAuto starts each run at 0 and becomes 1 in the Finally block only when
            ' ProjectandUUIDs had entries to process.
            ContAuto = 0
            EnviarUUID = String.Empty

            ' The wait form is created but not shown yet; every close is guarded by
            ' IsSplashFormVisible, so closing before it is shown does nothing.
            Dim fSplasScreenManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Try
                Dim generalConfigBal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL()
                ' The global configuration is loaded once and reused; its CFDIEnProduccion flag is
                ' read below for the confirmation text.
                If LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig Is Nothing Then
                    LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig = generalConfigBal.LoadGeneralConfiguracion()
                End If

                ' Filled only in client mode; in supplier mode it stays empty and the supplier
                ' query ignores it.
                Dim elementos As New Dictionary(Of String, List(Of String))
                If Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes Then
                    Dim dt_source As DataTable = TryCast(Me.FacturasGridControl.DataSource, DataTable)
                    ' An empty or non-DataTable source ends the run here, but the Finally block
                    ' still refreshes the table and restores the cursor.
                    If dt_source Is Nothing OrElse dt_source.Rows.Count <= 0 Then
                        If fSplasScreenManager.IsSplashFormVisible = True Then
                            fSplasScreenManager.CloseWaitForm()
                        End If
                        If ProcessAuto Then
                            BitProcessAutomatic("No hay cancelaciones pendientes.")
                        Else
                            MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Exit Sub
                    End If


                    Dim rowsList As New List(Of Integer)
                    ' Group rows are dropped so only data rows count toward the selection.
                    For Each rowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                        If Not Me.FacturasGridView.IsGroupRow(rowHandle) Then
                            rowsList.Add(rowHandle)
                        End If
                    Next
                    If rowsList.Count <= 0 Then
                        If fSplasScreenManager.IsSplashFormVisible = True Then
                            fSplasScreenManager.CloseWaitForm()
                        End If

                        If ProcessAuto Then
                            BitProcessAutomatic("No ha seleccionado ninguna factura.")
                        Else
                            MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        Exit Sub
                    End If
                    ' One row whose EstatusCancelacion is not 6 aborts the whole run before
                    ' anything is queried; for example, with three rows selected and the second
                    ' failing, its serie and folio are reported and the UUIDs already gathered are
                    ' discarded.
                    For Each rowHandle As Integer In rowsList
                        If CInt(Me.FacturasGridView.GetRowCellValue(rowHandle, "EstatusCancelacion".ToUpper)) <> 6 Then
                            Dim serieComprobante As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "FolioSerie".ToUpper))
                            Dim folioComprobante As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "FolioNumber".ToUpper))
                            If ProcessAuto Then
                                BitProcessAutomatic($"El comprobante [Serie: {serieComprobante}] [Folio: {folioComprobante}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.")
                            Else
                                MessageBox.Show($"El comprobante [Serie: {serieComprobante}] [Folio: {folioComprobante}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                            Exit Sub
                        End If
                        Dim uuid As String = Me.FacturasGridView.GetRowCellValue(rowHandle, "UUID".ToUpper).ToString
                        Dim RFCEmisor As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "RFCEmisor".ToUpper))
                        ' Builds RFC to UUID lists; rows (A,u1), (B,u2), (A,u3) give {A:[u1,u3],
                        ' B:[u2]}.
                        If elementos.ContainsKey(RFCEmisor) Then
                            elementos(RFCEmisor).Add(uuid)
                        Else
                            elementos.Add(RFCEmisor, New List(Of String) From {uuid})
                        End If
                    Next
                End If

                ' Interactive runs need a Yes answer; the extra test-mode line is empty when
                ' CFDIEnProduccion is True.
                If Not ProcessAuto Then
                    Dim PROD As String = If(LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, "", vbNewLine & "la consulta se ejecutará en MODO PRUEBA")
                    Dim resp As DialogResult = MessageBox.Show($"¿Consultar las cancelaciones pendientes en el SAT?{vbNewLine}Advertencia!, este proceso puede consumir Folios. {PROD}", "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    ' Declining still passes through Finally, so the table refresh and flag reset
                    ' happen.
                    If resp <> DialogResult.Yes Then Exit Sub
                End If

                ' The wait form appears only after validation and confirmation, so it never covers
                ' the question dialog.
                fSplasScreenManager.ShowWaitForm()
                fSplasScreenManager.SetWaitFormCaption("Espere un momento...")
                fSplasScreenManager.SetWaitFormDescription("Consultando en el SAT.")

                SetProgramMessage("Consultando...")
                ' One list is shared by every project's query in the loop below.
                Dim lastAutoConsultedUUIDs As New List(Of String)



                LOG("Consulta al PAC")
                ' Each project has its own Try, so a failure for one project is reported and the
                ' remaining projects are still queried.
                For Each configuracion As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    Try
                        ' The connection is switched and Me.Project set before any work for this
                        ' project, so everything after runs against that project.
                        ChangeConfig99Connection(configuracion.ProjectId)
                        Me.Project = CStr(configuracion.ProjectId)
                        LOG(configuracion.ProjectId.ToString)
                        ' In client mode a project is skipped when none of the selected rows
                        ' carries its RFC; with selections only for RFC A, a project configured
                        ' for RFC B does nothing.
                        If Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes AndAlso Not elementos.ContainsKey(configuracion.RFC) Then Continue For
                        Dim CLS_Cancelacion As New CLS_CancelacionCFDI
                        ' The fresh instance goes through InstanceCancelacionCFDI before any query
                        ' is made on it.
                        InstanceCancelacionCFDI(CLS_Cancelacion)
                        Select Case Me.TipoPendiente
                            Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Clientes
                                ' Only this RFC's selected UUIDs are passed.
                                CLS_Cancelacion.ConsultarRespuestasPendientesDeClientes(0, lastAutoConsultedUUIDs, elementos(configuracion.RFC), True, Nothing)

                            Case CLS_FacturasCancelacion_Info.eTipoCancelacion.Proveedores
                                CLS_Cancelacion.ConsultarRespuestasPendientesAProveedores(lastAutoConsultedUUIDs, True)
                                ' With no data source configured, the query object completes the
                                ' documents itself; otherwise the form updates the cancellation
                                ' data first and then completes using the data source name.
                                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                    CLS_Cancelacion.AutoCompletarInformacionComprobantes()
                                Else
                                    UpdateDataCancellation()
                                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                                End If
                        End Select

                        ' Merges this project's consulted UUIDs under its RFC, skipping ones
                        ' already recorded; for example, an existing A:[u1] plus returned [u1,u2]
                        ' gives A:[u1,u2].
                        If CLS_Cancelacion.LastConsultedUUIDs IsNot Nothing Then
                            For Each uuid As String In CLS_Cancelacion.LastConsultedUUIDs
                                If LoadedUUIDsDictionary.ContainsKey(configuracion.RFC) Then
                                    If Not LoadedUUIDsDictionary(configuracion.RFC).Contains(uuid) Then
                                        LoadedUUIDsDictionary(configuracion.RFC).Add(uuid)
                                    End If
                                Else
                                    LoadedUUIDsDictionary.Add(configuracion.RFC, New List(Of String) From {uuid})
                                End If
                            Next
                        End If

                    Catch ex As Exception
                        ' The message names the ProjectId and RFC that failed; the loop then
                        ' continues with the next project.
                        If ProcessAuto Then
                            BitProcessAutomatic($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{configuracion.ProjectId}  RFC: {configuracion.RFC}  Error: {ex.Message}")
                        Else
                            MessageBox.Show($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{configuracion.ProjectId}  RFC: {configuracion.RFC}  Error: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If

                    End Try
                Next

                ' The pending list is reloaded on a new thread through Callback; the argument is
                ' True only when TipoPendiente equals 1.
                Me.Callback.RunMethod(New System.Threading.Thread(Sub()
                                                                      Me.LoadPendientes(If(TipoPendiente = 1, True, False))
                                                                  End Sub))

                Me.FacturasGridView.BestFitColumns()
                ExistNewDataCanc = False
                ' The label shows the time from GetLastVerify after the reload.
                LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

                ' The second close below is harmless, since both are guarded by the visibility
                ' check.
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If

                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If
                ' In automatic mode the form reports success and closes itself.
                If ProcessAuto Then
                    BitProcessAutomatic("Consulta SAT realizada correctamente.")
                    Me.Close()
                Else
                    MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Catch ex As Exception
                ' Reached for errors outside the per-project loop, such as configuration loading
                ' or selection reading; in automatic mode the form also closes.
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If

                If ProcessAuto Then
                    BitProcessAutomatic($"Ocurrio un error: " & " " & ex.Message)
                    Me.Close()
                Else
                    MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If

            Finally
                ' When entries exist, they are sent per project only if the data source equals
                ' AUDITANET in any letter case, and then they are cleared whatever the data
                ' source.
                If ProjectandUUIDs.Count > 0 Then
                    If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                        For Each Projecto In ProjectandUUIDs
                            EnviarUUIDAuditaNEt(Projecto.Key, Projecto.Value)
                        Next


                    End If
                    ProjectandUUIDs.Clear()
                    ContAuto = 1

                End If


                ' Runs on every exit path, including the early exits for empty grids, bad
                ' selections and a declined confirmation.
                Me.ActualizarTabla()
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If

                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Opens the printable format of exactly one selected invoice; zero or several data rows
    ''' produce a message and nothing is loaded.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim fSplasScreenManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Try
                SetProgramMessage("Intentando visualizar la factura...")
                Dim rowsList As New List(Of Integer)
                For Each selRowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(selRowHandle) Then
                        rowsList.Add(selRowHandle)
                    End If
                Next
                If rowsList.Count <= 0 Then
                    If fSplasScreenManager.IsSplashFormVisible = True Then
                        fSplasScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' With two or more data rows selected, no single document can be chosen, so the
                ' handler stops.
                If rowsList.Count > 1 Then
                    If fSplasScreenManager.IsSplashFormVisible = True Then
                        fSplasScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                ' Unlike the XML handlers, this one shows the wait form only after the selection
                ' is validated.
                fSplasScreenManager.ShowWaitForm()
                fSplasScreenManager.SetWaitFormCaption("Espere un momento...")
                fSplasScreenManager.SetWaitFormDescription("Cargando Formato...")

                Dim rowHandle = rowsList.Item(0)
                Dim uuid As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "UUID".ToUpper))
                Dim Comprobante As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "ComprobanteBookId".ToUpper))
                ' TipoPendiente 0 reads the issuer RFC and any other value reads the receiver RFC;
                ' the same test later picks Facturak or CancelaNET as the module.
                Dim Rfc As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, If(TipoPendiente = 0, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
                ' The configuration is loaded after this RFC-based switch, and its
                ' IdGuardataProject is the only entry passed under Guardata.
                ChangeConfig99ConnectionByRFC(Rfc)
                Dim generalconfig = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()

                Dim Dic As New Dictionary(Of eCFDModules, Integer)
                Dic.Add(eCFDModules.Guardata, generalconfig.IdGuardataProject)

                ' The wait form is closed before VerFormato is called, not after it.
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If
                ' ComprobanteBookId is read as a string and converted to Integer only here, so a
                ' non-numeric value raises and is reported by the Catch.
                VerFormato(Dic, uuid, CInt(Comprobante), If(TipoPendiente = 0, eCFDModules.Facturak, eCFDModules.CancelaNET), True)

            Catch ex As Exception
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If
                MessageBox.Show($"VerPDFBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Finally
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If
                ' The selection is cleared after every attempt, whether it succeeded or not, so
                ' the user must select again before the next action.
                If Me.FacturasGridView.GetSelectedRows.Count > 0 Then Me.FacturasGridView.ClearSelection()
                Me.SetProgramMessage(String.Empty)
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the CFDI XML of exactly one selected invoice in a modal viewer.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim fSplasScreenManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Try
                ' The wait form is shown before the selection is checked, so each validation exit
                ' must close it first.
                fSplasScreenManager.ShowWaitForm()
                fSplasScreenManager.SetWaitFormCaption("Espere un momento...")
                fSplasScreenManager.SetWaitFormDescription("Cargando Xml del comprobante...")
                SetProgramMessage("Cargando Xml...")
                Dim rowsList As New List(Of Integer)
                For Each selRowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(selRowHandle) Then
                        rowsList.Add(selRowHandle)
                    End If
                Next
                If rowsList.Count <= 0 Then
                    If fSplasScreenManager.IsSplashFormVisible = True Then
                        fSplasScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If rowsList.Count > 1 Then
                    If fSplasScreenManager.IsSplashFormVisible = True Then
                        fSplasScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim rowHandle = rowsList.Item(0)
                Dim RFC As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, If(TipoPendiente = 0, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
                Dim uuid As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "UUID".ToUpper))
                ' Converting here means a non-numeric book id fails before the connection is
                ' switched.
                Dim Comprobante As Integer = CInt(Me.FacturasGridView.GetRowCellValue(rowHandle, "ComprobanteBookId".ToUpper))

                ' The connection is switched by the row's RFC before the configuration is loaded,
                ' as in the PDF handler.
                ChangeConfig99ConnectionByRFC(RFC)
                Dim generalconfig = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()
                ' The XML text is fetched with the Guardata project id and the module chosen by
                ' TipoPendiente, then wrapped in a CLS_ComprobanteInfo for the viewer.
                Dim C As String = GetXml(New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, generalconfig.IdGuardataProject}}, uuid, Comprobante, If(TipoPendiente = 0, eCFDModules.Facturak, eCFDModules.CancelaNET), True)

                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If

                Dim FormComprobante As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CfdXmlViewForm(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo With {.CFDXML = C})
                FormComprobante.StartPosition = FormStartPosition.CenterParent
                ' The dialog is modal, so the Finally block clears the selection only after the
                ' viewer closes.
                FormComprobante.ShowDialog()


            Catch ex As Exception
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If
                MessageBox.Show($"VerXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            Finally
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If
                If Me.FacturasGridView.GetSelectedRows.Count > 0 Then Me.FacturasGridView.ClearSelection()
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the cancellation receipt XML of exactly one selected invoice, with the same selection
    ''' rules and connection switch as the XML handler.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)
        If bEnableEvents Then
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim fSplasScreenManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
            Try
                fSplasScreenManager.ShowWaitForm()
                fSplasScreenManager.SetWaitFormCaption("Espere un momento...")
                fSplasScreenManager.SetWaitFormDescription("Cargando Acuse Xml...")
                SetProgramMessage("Cargando Acuse Xml")
                Dim rowsList As New List(Of Integer)
                For Each selRowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(selRowHandle) Then
                        rowsList.Add(selRowHandle)
                    End If
                Next

                If rowsList.Count <= 0 Then
                    If fSplasScreenManager.IsSplashFormVisible = True Then
                        fSplasScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If rowsList.Count > 1 Then
                    If fSplasScreenManager.IsSplashFormVisible = True Then
                        fSplasScreenManager.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If


                Dim rowHandle = rowsList.Item(0)
                Dim RFC As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, If(TipoPendiente = 0, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
                Dim uuid As String = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "UUID".ToUpper))
                Dim Comprobante As Integer = CInt(Me.FacturasGridView.GetRowCellValue(rowHandle, "ComprobanteBookId".ToUpper))

                ChangeConfig99ConnectionByRFC(RFC)
                Dim generalconfig = (New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()
                ' GetAcuseCancelado gets the same arguments as GetXml in the XML handler, and its
                ' text goes to the same viewer.
                Dim C As String = GetAcuseCancelado(New Dictionary(Of eCFDModules, Integer) From {{eCFDModules.Guardata, generalconfig.IdGuardataProject}}, uuid, Comprobante, If(TipoPendiente = 0, eCFDModules.Facturak, eCFDModules.CancelaNET), True)

                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If

                Dim FormComprobante As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.CfdXmlViewForm(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo With {.CFDXML = C})
                FormComprobante.StartPosition = FormStartPosition.CenterParent
                ' Any error from fetching or showing the receipt is reported with the handler's
                ' name as prefix.
                FormComprobante.ShowDialog()
            Catch ex As Exception
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If
                MessageBox.Show($"VerAcuseXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                If fSplasScreenManager.IsSplashFormVisible = True Then
                    fSplasScreenManager.CloseWaitForm()
                End If
                If Me.FacturasGridView.GetSelectedRows.Count > 0 Then Me.FacturasGridView.ClearSelection()
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

End Class
