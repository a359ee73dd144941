' Lets the user query pending cancellation responses and view a selected invoice's PDF, XML or
' cancellation acknowledgment XML. Every handler starts by checking bEnableEvents and clearing it,
' and its Finally block sets it back, so clicks that arrive while one handler runs are ignored.
' The query handler builds a per-RFC list of UUIDs from the selected grid rows (clients only) and
' switches the connection for each configured project. It then queries each project and merges the
' reported UUIDs into LoadedUUIDsDictionary before reloading the grid. The three viewer handlers
' require exactly one selected data row, switch the connection by that row's RFC, load the general
' config fresh and pass the Guardata project id to a shared MOD_Funciones call. In automatic mode
' the query handler reports through BitProcessAutomatic instead of message boxes and closes the
' form when it finishes.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.Satelites.Facturak

Partial Public Class CancelacionForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Queries pending cancellation answers for every configured project. Clients are filtered by
    ''' the selected rows and must all be in process of cancellation. Suppliers are queried without
    ''' a selection and then have their invoice data completed. Per-project failures are reported
    ''' and skipped, while other failures reach the outer Catch.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        ' Because every Exit Sub below sits inside the Try, the Finally block still runs on those
        ' paths and restores the flag, the cursor and the table.
        If Not bEnableEvents Then
            Exit Sub
        End If
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        ' ContAuto is reset here, and the Finally block sets it to 1 only when ProjectandUUIDs had
        ' entries to process.
        ContAuto = 0
        EnviarUUID = String.Empty
        ' The wait form is created hidden and only shown after confirmation, so each close below
        ' is guarded by IsSplashFormVisible to be harmless on paths where it never appeared.
        Dim SplashForm As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            Dim gobjController As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL
            ' The general config is loaded once into the shared module field and reused on later
            ' clicks; the confirmation text below reads its CFDIEnProduccion flag.
            If LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig Is Nothing Then
                LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig = gobjController.LoadGeneralConfiguracion
            End If
            ' Groups selected UUIDs by issuer RFC. For example, rows (A,u1), (A,u2), (B,u3) give
            ' {A:[u1,u2], B:[u3]}. For suppliers it stays empty.
            Dim ListByRFCEmisor As New Dictionary(Of String, List(Of String))
            If TipoPendiente = eTipoCancelacion.Clientes Then
                Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                ' An unbound or empty grid stops here with a message, before any query or
                ' confirmation.
                If dt Is Nothing OrElse dt.Rows.Count <= 0 Then
                    If SplashForm.IsSplashFormVisible Then
                        SplashForm.CloseWaitForm()
                    End If
                    If ProcessAuto Then
                        BitProcessAutomatic("No hay cancelaciones pendientes.")
                    Else
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
                Dim MySelectedRows As List(Of Integer) = New List(Of Integer)
                ' Group rows in a grouped view also have handles in the selection, so only data
                ' rows are kept.
                For Each RowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(RowHandle) Then
                        MySelectedRows.Add(RowHandle)
                    End If
                Next RowHandle

                If MySelectedRows.Count <= 0 Then
                    If SplashForm.IsSplashFormVisible Then
                        SplashForm.CloseWaitForm()
                    End If
                    If ProcessAuto Then
                        BitProcessAutomatic("No ha seleccionado ninguna factura.")
                    Else
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
                ' Validation is all-or-nothing: the first selected row not in process of
                ' cancellation aborts the whole query, even if earlier rows were already added to
                ' the dictionary. Column names are upper-cased, so the bound table must use
                ' upper-case field names.
                For Each RowHande In MySelectedRows
                    ' CInt on an empty (DBNull) cell throws, which sends control to the outer
                    ' Catch.
                    If CInt(Me.FacturasGridView.GetRowCellValue(RowHande, "EstatusCancelacion".ToUpper)) <> eEstatusCancelacion.EnProcesoDeCancelacion Then
                        Dim Serie = CStr(Me.FacturasGridView.GetRowCellValue(RowHande, "FolioSerie".ToUpper))
                        Dim Folio = CStr(Me.FacturasGridView.GetRowCellValue(RowHande, "FolioNumber".ToUpper))
                        If ProcessAuto Then
                            BitProcessAutomatic($"El comprobante [Serie: {Serie}] [Folio: {Folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.")
                        Else
                            MessageBox.Show($"El comprobante [Serie: {Serie}] [Folio: {Folio}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.",
                                        "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If

                        Exit Sub
                    End If
                    Dim UUID As String = Me.FacturasGridView.GetRowCellValue(RowHande, "UUID".ToUpper).ToString
                    Dim RFCEmisor As String = CStr(Me.FacturasGridView.GetRowCellValue(RowHande, "RFCEmisor".ToUpper))
                    ' The first UUID for an RFC creates its list; later UUIDs with the same RFC
                    ' are appended to it.
                    If ListByRFCEmisor.ContainsKey(RFCEmisor) Then
                        ListByRFCEmisor(RFCEmisor).Add(UUID)
                    Else
                        ListByRFCEmisor.Add(RFCEmisor, New List(Of String) From {UUID})
                    End If
                Next RowHande
            End If

            ' Confirmation is only asked interactively; automatic runs go straight to the query.
            If Not ProcessAuto Then
                ' When CFDIEnProduccion is false, a test-mode notice is appended to the prompt; in
                ' production the suffix is empty.
                Dim Test = If(LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig.CFDIEnProduccion, "", vbCrLf & "la consulta se ejecutará en MODO PRUEBA")
                If MessageBox.Show($"¿Consultar las cancelaciones pendientes en el SAT?{vbCrLf}Advertencia!, este proceso puede consumir Folios. {Test}",
                               "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                    ' Declining leaves without querying, but the Finally block still refreshes the
                    ' table.
                    Exit Sub
                End If
            End If

            SplashForm.ShowWaitForm()
            SplashForm.SetWaitFormCaption("Espere un momento...")
            SplashForm.SetWaitFormDescription("Consultando en el SAT.")
            SetProgramMessage("Consultando...")
            ' The same list instance is passed to every project's query, so entries added by one
            ' project remain visible to the next.
            Dim ListaFacturas As New List(Of String)
            LOG("Consulta al PAC")
            ' Each project has its own Try, so a failure in one project is reported and the loop
            ' moves on to the next.
            For Each SingleProject As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                Try
                    ' The connection is switched before the business object is created and used
                    ' for this project. After the loop, Project keeps the id of the last project.
                    ChangeConfig99Connection(SingleProject.ProjectId)
                    Project = CStr(SingleProject.ProjectId)
                    LOG(SingleProject.ProjectId.ToString)
                    Dim cCancelaBal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(cCancelaBal)
                    Select Case TipoPendiente
                        Case eTipoCancelacion.Clientes
                            ' A project whose RFC has no selected row is skipped. For suppliers
                            ' no selection is built, so the dictionary is empty when read here.
                            If ListByRFCEmisor.ContainsKey(SingleProject.RFC) Then
                                cCancelaBal.ConsultarRespuestasPendientesDeClientes(0, ListaFacturas, ListByRFCEmisor(SingleProject.RFC), True, Nothing)
                            End If
                        ' The supplier query does not use the selection. Afterwards, an empty
                        ' DataSource lets the business object complete invoice information;
                        ' otherwise the form updates cancellation data and completes it from the
                        ' named data source.
                        Case eTipoCancelacion.Proveedores
                            cCancelaBal.ConsultarRespuestasPendientesAProveedores(ListaFacturas, True)
                            If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                cCancelaBal.AutoCompletarInformacionComprobantes()
                            Else
                                UpdateDataCancellation()
                                AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If
                    End Select
                    ' Merges the UUIDs reported by this project's query into LoadedUUIDsDictionary
                    ' under the project RFC, skipping ones already listed. For example, A:[u1]
                    ' plus reported [u1,u2] becomes A:[u1,u2].
                    If cCancelaBal.LastConsultedUUIDs IsNot Nothing Then
                        For Each UUID As String In cCancelaBal.LastConsultedUUIDs
                            If LoadedUUIDsDictionary.ContainsKey(SingleProject.RFC) Then
                                If Not LoadedUUIDsDictionary(SingleProject.RFC).Contains(UUID) Then
                                    LoadedUUIDsDictionary(SingleProject.RFC).Add(UUID)
                                End If
                            Else
                                LoadedUUIDsDictionary.Add(SingleProject.RFC, New List(Of String) From {UUID})
                            End If
                        Next
                    End If
                Catch ex As Exception

                    ' In automatic mode the per-project error is passed to BitProcessAutomatic
                    ' instead of a dialog, and the loop still continues.
                    If ProcessAuto Then
                        BitProcessAutomatic($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{SingleProject.ProjectId}  RFC: {SingleProject.RFC}  Error: {ex.Message}")
                    Else
                        MessageBox.Show($"Ocurrio un conflicto al consultar con el PAC. ProjectId:{SingleProject.ProjectId}  RFC: {SingleProject.RFC}  Error: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End Try
            Next
            ' Reloads pending items through Callback.RunMethod on a new thread; the argument is
            ' True only when suppliers are being shown.
            Callback.RunMethod(New Threading.Thread(Sub() LoadPendientes(TipoPendiente = eTipoCancelacion.Proveedores)))
            FacturasGridView.BestFitColumns()
            ' These run once the loop ends, even if some projects failed, because those errors
            ' were caught inside the loop.
            ExistNewDataCanc = False
            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            ' Automatic runs report success and close the form; the Finally block still runs after
            ' Close.
            If ProcessAuto Then
                BitProcessAutomatic("Consulta SAT realizada correctamente.")
                Me.Close()
            Else
                MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            ' Reached by errors outside the per-project loop, such as config loading or reading
            ' grid cells during validation.
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            If ProcessAuto Then
                BitProcessAutomatic("Ocurrio un error:  " & ex.Message)
                Me.Close()
            Else
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Finally
            ' ProjectandUUIDs pairs are sent through EnviarUUIDAuditaNEt only when the data source
            ' name, compared in upper case, is AUDITANET. The dictionary is cleared whatever the
            ' data source is.
            If ProjectandUUIDs.Count > 0 Then
                If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper = "AUDITANET" Then
                    For Each Project As KeyValuePair(Of String, String) In ProjectandUUIDs
                        EnviarUUIDAuditaNEt(Project.Key, Project.Value)
                    Next
                End If
                ProjectandUUIDs.Clear()
                ContAuto = 1
            End If
            ' The table is refreshed on every exit path, including the empty-grid,
            ' invalid-selection and declined-confirmation exits.
            ActualizarTabla()
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Shows the PDF format of the single selected invoice. The RFC column is the issuer for
    ''' clients and the receiver for suppliers. The module passed to VerFormato is Guardata for
    ''' clients and RecepsoftV2 for suppliers.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If Not bEnableEvents Then
            Exit Sub
        End If
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Dim SplashForm As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            SetProgramMessage("Intentando visualizar la factura...")
            Dim MySelectedRows As List(Of Integer) = New List(Of Integer)
            For Each RowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                If Not Me.FacturasGridView.IsGroupRow(RowHandle) Then
                    MySelectedRows.Add(RowHandle)
                End If
            Next RowHandle
            ' Here the selection is checked before the wait form is shown, so the guarded closes
            ' on these exits have nothing open to close.
            If MySelectedRows.Count <= 0 Then
                If SplashForm.IsSplashFormVisible Then
                    SplashForm.CloseWaitForm()
                End If
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' Exactly one data row is required, because only the first handle is read below.
            If MySelectedRows.Count > 1 Then
                If SplashForm.IsSplashFormVisible Then
                    SplashForm.CloseWaitForm()
                End If
                MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            SplashForm.ShowWaitForm()
            SplashForm.SetWaitFormCaption("Espere un momento...")
            SplashForm.SetWaitFormDescription("Cargando Formato...")

            Dim RowHandleSelected As Integer = MySelectedRows(0)
            Dim guid = CStr(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, "UUID".ToUpper))
            ' ComprobanteBookId is kept as a string here and converted with CInt in the VerFormato
            ' call, so a non-numeric cell throws there and reaches the Catch.
            Dim ComprobanteBookId = CStr(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, "ComprobanteBookId".ToUpper))
            Dim RFC = CStr(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, If(TipoPendiente = eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
            ' The connection is switched by the row's RFC before the general config is loaded, so
            ' the Guardata project id is read after the switch rather than from the cached module
            ' config.
            ChangeConfig99ConnectionByRFC(RFC)
            Dim cGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo
            cGeneralConfig = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
            Dim ProjectId = New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {
                {MOD_Funciones.eCFDModules.Guardata, cGeneralConfig.IdGuardataProject}
            }
            ' The wait form is closed before VerFormato is called.
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            CancelaNET.MOD_Funciones.VerFormato(ProjectId, guid, CInt(ComprobanteBookId), If(TipoPendiente = eTipoCancelacion.Clientes, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.RecepsoftV2), True)
        Catch ex As Exception
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            MessageBox.Show($"VerPDFBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            ' The selection is cleared after every attempt, successful or not, so the next view
            ' needs a fresh selection.
            If Me.FacturasGridView.GetSelectedRows().Count > 0 Then
                ' Clear the selection.
                Me.FacturasGridView.ClearSelection()
            End If
            SetProgramMessage(String.Empty)
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected invoice's XML through GetXml and shows it in a modal viewer. It follows
    ''' the same selection, RFC and module rules as the PDF handler.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If Not bEnableEvents Then
            Exit Sub
        End If
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Dim SplashForm As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            ' Unlike the PDF handler, the wait form is shown before the selection is checked, so
            ' each validation exit closes it first.
            SplashForm.ShowWaitForm()
            SplashForm.SetWaitFormCaption("Espere un momento...")
            SplashForm.SetWaitFormDescription("Cargando Xml del comprobante...")
            SetProgramMessage("Cargando Xml...")

            Dim MySelectedRows As List(Of Integer) = New List(Of Integer)
            For Each RowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                If Not Me.FacturasGridView.IsGroupRow(RowHandle) Then
                    MySelectedRows.Add(RowHandle)
                End If
            Next RowHandle

            If MySelectedRows.Count <= 0 Then
                If SplashForm.IsSplashFormVisible Then
                    SplashForm.CloseWaitForm()
                End If
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If MySelectedRows.Count > 1 Then
                If SplashForm.IsSplashFormVisible Then
                    SplashForm.CloseWaitForm()
                End If
                MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim RowHandleSelected As Integer = MySelectedRows(0)
            Dim RFC = CStr(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, If(TipoPendiente = eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
            Dim guid = CStr(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, "UUID".ToUpper))
            ' ComprobanteBookId is converted immediately, so an empty or non-numeric cell fails
            ' here and reaches the Catch.
            Dim ComprobanteBookId = CInt(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, "ComprobanteBookId".ToUpper))
            ChangeConfig99ConnectionByRFC(RFC)
            Dim cGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo
            cGeneralConfig = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
            Dim Xml = CancelaNET.MOD_Funciones.GetXml(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {
                {MOD_Funciones.eCFDModules.Guardata, cGeneralConfig.IdGuardataProject}
            }, guid, ComprobanteBookId, If(TipoPendiente = eTipoCancelacion.Clientes, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.RecepsoftV2), True)
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If

            ' The viewer receives a CLS_ComprobanteInfo with only CFDXML set. Because ShowDialog
            ' is modal, the Finally block runs after the viewer is closed.
            Dim MyForm As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo With {.CFDXML = Xml})
            MyForm.StartPosition = FormStartPosition.CenterParent
            MyForm.ShowDialog()
        Catch ex As Exception
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            MessageBox.Show($"VerXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            If Me.FacturasGridView.GetSelectedRows().Count > 0 Then
                ' Clear the selection.
                Me.FacturasGridView.ClearSelection()
            End If
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' Loads the cancellation acknowledgment XML through GetAcuseCancelado with the same
    ''' single-row, RFC, connection and module rules as the XML handler.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If Not bEnableEvents Then
            Exit Sub
        End If
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Dim SplashForm As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)
        Try
            SplashForm.ShowWaitForm()
            SplashForm.SetWaitFormCaption("Espere un momento...")
            SplashForm.SetWaitFormDescription("Cargando Acuse Xml...")
            SetProgramMessage("Cargando Acuse Xml")

            Dim MySelectedRows As List(Of Integer) = New List(Of Integer)
            For Each RowHandle As Integer In Me.FacturasGridView.GetSelectedRows()
                If Not Me.FacturasGridView.IsGroupRow(RowHandle) Then
                    MySelectedRows.Add(RowHandle)
                End If
            Next RowHandle

            ' An empty selection closes the already visible wait form and stops with a message.
            If MySelectedRows.Count <= 0 Then
                If SplashForm.IsSplashFormVisible Then
                    SplashForm.CloseWaitForm()
                End If
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' More than one data row is rejected, because only the first handle would be used.
            If MySelectedRows.Count > 1 Then
                If SplashForm.IsSplashFormVisible Then
                    SplashForm.CloseWaitForm()
                End If
                MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Dim RowHandleSelected As Integer = MySelectedRows(0)
            Dim RFC = CStr(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, If(TipoPendiente = eTipoCancelacion.Clientes, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)))
            Dim guid = CStr(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, "UUID".ToUpper))
            Dim ComprobanteBookId = CInt(Me.FacturasGridView.GetRowCellValue(RowHandleSelected, "ComprobanteBookId".ToUpper))
            ' The connection switch comes before the config load, matching the other viewer
            ' handlers.
            ChangeConfig99ConnectionByRFC(RFC)
            Dim cGeneralConfig As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo
            cGeneralConfig = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
            Dim AcuseXml = CancelaNET.MOD_Funciones.GetAcuseCancelado(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {
                {MOD_Funciones.eCFDModules.Guardata, cGeneralConfig.IdGuardataProject}
            }, guid, ComprobanteBookId, If(TipoPendiente = eTipoCancelacion.Clientes, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.RecepsoftV2), True)
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If

            ' The same viewer used for invoice XML displays the acknowledgment by placing it in
            ' CFDXML.
            Dim MyForm As New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo With {.CFDXML = AcuseXml})
            MyForm.StartPosition = FormStartPosition.CenterParent
            MyForm.ShowDialog()
        Catch ex As Exception
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            MessageBox.Show($"VerAcuseXmlBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            If SplashForm.IsSplashFormVisible Then
                SplashForm.CloseWaitForm()
            End If
            ' The selection is cleared after every attempt, success or failure, as in the other
            ' viewer handlers.
            If Me.FacturasGridView.GetSelectedRows().Count > 0 Then
                ' Clear the selection.
                Me.FacturasGridView.ClearSelection()
            End If
            SetProgramMessage(String.Empty)
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub
End Class
