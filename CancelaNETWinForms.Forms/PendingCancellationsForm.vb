' Lists invoice cancellations that are still waiting for an answer: those awaiting a client's
' response, or those this company must answer to a provider, as chosen by TipoPendiente. The user
' can query their status with the SAT, view the PDF, XML or acknowledgement, ask a web service
' whether one can be cancelled, and accept or reject them. LoadXMLConfig builds the list of
' projects. Every database step first points CONFIG at one project through
' ChangeConfig99Connection or ChangeConfig99ConnectionByRFC. LoadPendientes merges each project's
' rows into a header table, related to a details table, and binds it to the grid;
' LoadedUUIDsDictionary then pins which UUIDs later reloads re-read. Multi-row answers run
' RespuestaMultiple on a worker thread, which reports through string-tagged Callback events that
' callback_GralCallBack applies to the splash and grid rows, while bEnableEvents keeps handlers
' from running at the same time.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports DevExpress.XtraGrid.Views.Base
Imports LORVAVEX.MINETRA.Satelites.Facturak.Entity
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports CFDLib.MOD_Funciones
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.PROCNASA.Controls

Public Class PendingCancellationsForm

#Region "Propiedades..."

    ''' <summary>
    ''' Keyed by the company's own RFC for each project, which is the issuer RFC for client
    ''' cancellations and the receiver RFC for provider ones, and holding the UUIDs the grid has
    ''' shown. Load fills it from the first result, and the SAT query adds each consulted UUID
    ''' without duplicates. While it has any entry, LoadPendientes re-reads only these UUIDs instead
    ''' of running the classification query, so the grid stays pinned to this set for the life of
    ''' the form.
    ''' </summary>
    Dim LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))
    ''' <summary>
    ''' Captured once from CONFIG.ProjectCode when the form is created, before any connection switch
    ''' writes a new project code. LoadXMLConfig therefore always names the configuration file after
    ''' the starting project.
    ''' </summary>
    Dim ProjectId As String = CONFIG.ProjectCode
    ''' <summary>
    ''' Set by LoadXMLConfig during Load. Every per-project loop and every RFC-based connection
    ''' switch reads its ProjectsConfig list, so the handlers depend on Load having run first.
    ''' </summary>
    Dim CancelacionConfigInfo As CLS_CancelacionConfig_Info
    ''' <summary>
    ''' Created in Load and wired to callback_GralCallBack. RespuestaMultiple fires its progress,
    ''' row and finish events through it, and the multi-row accept and reject handlers hand their
    ''' worker thread to its RunMethod.
    ''' </summary>
    Dim Callback As CLS_BackgroundCallBack
    ''' <summary>
    ''' Progress splash driven only by the SHOWLOADING, PROGRESS and HIDELOADING steps in
    ''' callback_GralCallBack; the button handlers use their own SplashScreenManager instead.
    ''' </summary>
    Dim LoadingSplash As CTRL_LoadingSplash
    ''' <summary>
    ''' Set by the caller before the form loads. Load reads it to choose the caption, grouping and
    ''' visible ribbon groups, and the handlers read it to pick the RFC column (RFCEmisor for client
    ''' cancellations, RFCReceptor otherwise) and the document module.
    ''' </summary>
    Public Property TipoPendiente() As CLS_FacturasCancelacion_Info.eTipoCancelacion


#End Region

#Region "Métodos..."

    ''' <summary>
    ''' Prepares the form in a fixed order. The callback and splash must exist before any background
    ''' response arrives, LoadXMLConfig must run before the caption and the project loops, and
    ''' LoadPendientes runs after the grid grouping is set. Any exception skips the remaining steps
    ''' and shows the message, and Finally still restores the cursor and bEnableEvents.
    ''' </summary>
    Private Sub PendingCancellationsForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' bEnableEvents acts as a reentrancy gate shared by the handlers. Each handler runs only
        ' while it is true, clears it while working and sets it back in Finally, so a click that
        ' arrives mid-operation is ignored.
        If Me.bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Try
                FormNameBarStaticItem.Caption = Me.Name

                'Inicializar Callback
                Callback = New CLS_BackgroundCallBack
                AddHandler Callback.GralCallBack, AddressOf callback_GralCallBack
                LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.ProgressBar, DevExpress.Utils.HorzAlignment.Center)

                LoadXMLConfig()

                ' Caption suffix: a single configured project appends its RFC in brackets, and two
                ' or more projects append "[MULTIEMPRESA]" instead.
                If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
                    If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Me.Text &= String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig.Item(0).RFC)
                    ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 0 Then
                        Me.Text &= "[MULTIEMPRESA]"
                    End If
                End If

                'Configurar Tipo de consulta
                Select Case Me.TipoPendiente
                    ' Client cancellations group the grid by issuer RFC. Provider cancellations
                    ' group by receiver RFC and also hide the general ribbon group and the
                    ' acknowledgement-XML button. Any other value leaves the designer defaults.
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes
                        Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        Me.RFCEmisorGridColumn.GroupIndex = 0
                        Me.RFCEmisorGridColumn.Group()
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesAProveedores
                        Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        Me.RFCReceptorGridColumn.GroupIndex = 0
                        Me.RFCReceptorGridColumn.Group()
                        Me.GeneralRibbonPageGroup.Visible = False
                        Me.VerAcuseXmlBarButtonItem.Visibility = DevExpress.XtraBars.BarItemVisibility.Never
                End Select

                ' The response group is shown for every type except client cancellations, so
                ' accept, reject and the cancelability check are offered for provider
                ' cancellations and for any other value.
                Me.RespuestaRibbonPageGroup.Visible = (Me.TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes)

                ' Provider cancellations are auto-completed for each project before the first
                ' load. Each project's connection is switched first, and a fresh
                ' CLS_CancelacionCFDI receives its interfaces from InstanceCancelacionCFDI before
                ' the call. The loop leaves the connection on the last project.
                For Each ProjectConfig In Me.CancelacionConfigInfo.ProjectsConfig
                    Me.ChangeConfig99Connection(ProjectConfig.ProjectId)
                    If Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesAProveedores Then
                        'Si son cancelaciones proveedor, completar los datos desde la información ya existente en Ebook
                        Dim CancelacionBAL As New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(CancelacionBAL)
                        CancelacionBAL.AutoCompletarInformacionComprobantes()
                    End If
                Next

                'Cargar las cancelaciones pendientes
                Me.FacturasGridControl.DataSource = LoadPendientes(True)

                ' Seeds LoadedUUIDsDictionary from the first result. Each row with a usable UUID
                ' is added under its own-company RFC column; for example, two rows with RFC R1 and
                ' one with R2 give {R1: [u1, u2], R2: [u3]}. Later reloads then read exactly these
                ' UUIDs.
                If Me.FacturasGridControl.DataSource IsNot Nothing Then
                    Dim dt = TryCast(Me.FacturasGridControl.DataSource, DataTable)
                    If dt IsNot Nothing Then
                        For Each r As DataRow In dt.Rows
                            Dim RFC As String = r.Item(If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, "RFCEmisor", "RFCReceptor")).ToString
                            Dim record As String = r.Item("UUID").ToString
                            ' IsNullOrWhiteSpace receives the cell Object through late-bound
                            ' conversion, and converting DBNull to String throws. The DBNull test
                            ' must therefore come first with AndAlso. Rows with a null or blank
                            ' UUID are never pinned.
                            If Not IsDBNull(r.Item("UUID")) AndAlso Not String.IsNullOrWhiteSpace(r.Item("UUID")) Then
                                If Me.LoadedUUIDsDictionary.ContainsKey(RFC) Then
                                    Me.LoadedUUIDsDictionary(RFC).Add(record)
                                Else
                                    Me.LoadedUUIDsDictionary.Add(RFC, New List(Of String) From {record})
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("PendingCancellationsForm_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Queries the SAT for updated answers. For client cancellations only the selected rows are
    ''' sent, grouped by issuer RFC; for provider cancellations every project is queried and no
    ''' selection is needed. Each project's LastConsultedUUIDs are then merged into
    ''' LoadedUUIDsDictionary, and the grid is reloaded so newly returned cancellations appear next
    ''' to the pinned ones.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick

        If Me.bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            ' Created with the form as owner but not shown yet. Every early exit and the Finally
            ' block close it only when IsSplashFormVisible is true, so the close works whether or
            ' not ShowWaitForm was reached.
            Dim SpLoading = New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                'Obtener los comprobantes pendientes de confirmar
                Dim UUIDList As New Dictionary(Of String, List(Of String))

                If Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes Then
                    'Validar las Consulta de los del SAT mediante RFC emisor
                    Dim cp = TryCast(Me.FacturasGridControl.DataSource, DataTable)

                    ' A missing table or an empty table ends the client query before the
                    ' confirmation. Exit Sub inside Try still runs Finally, which restores the
                    ' cursor and bEnableEvents.
                    If cp Is Nothing OrElse cp.Rows.Count <= 0 Then
                        If SpLoading.IsSplashFormVisible Then
                            SpLoading.CloseWaitForm()
                        End If
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' GetSelectedRows can include group rows, which are not cancellations. Only
                    ' data rows are kept for reading cell values.
                    Dim SelectedLines As New List(Of Integer)
                    For Each Field In Me.FacturasGridView.GetSelectedRows
                        If Not Me.FacturasGridView.IsGroupRow(Field) Then
                            SelectedLines.Add(Field)
                        End If
                    Next

                    If SelectedLines.Count <= 0 Then
                        If SpLoading.IsSplashFormVisible Then
                            SpLoading.CloseWaitForm()
                        End If
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' Every selected row must have EstatusCancelacion equal to 6. The first row
                    ' that does not shows its series and folio and aborts the whole query, so a
                    ' mixed selection sends nothing. Valid UUIDs are grouped by RFCEmisor; for
                    ' example, (R1,u1), (R1,u2) and (R2,u3) give {R1: [u1, u2], R2: [u3]}, matched
                    ' below against each project's RFC.
                    For Each linea In SelectedLines
                        Dim Estatus As Integer = Me.FacturasGridView.GetRowCellValue(linea, "EstatusCancelacion")
                        Dim Serie As String = Me.FacturasGridView.GetRowCellValue(linea, "FolioSerie")
                        Dim Folio As String = Me.FacturasGridView.GetRowCellValue(linea, "FolioNumber")
                        Dim RFCEmisor As String = Me.FacturasGridView.GetRowCellValue(linea, "RFCEmisor")

                        If Estatus <> 6 Then
                            MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", Serie, Folio), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If

                        Dim uuid As String = Me.FacturasGridView.GetRowCellValue(linea, "UUID").ToString
                        If UUIDList.ContainsKey(RFCEmisor) Then
                            UUIDList(RFCEmisor).Add(uuid)
                        Else
                            UUIDList.Add(RFCEmisor, New List(Of String) From {uuid})
                        End If
                    Next
                End If

                ' The confirmation comes after validation and before the splash is shown. Any
                ' answer other than Yes exits with nothing sent.
                If MessageBox.Show(String.Format("¿Consultar las cancelaciones pendientes en el SAT?{0}Advertencia!, este proceso puede consumir Folios.", vbNewLine), "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If

                SpLoading.ShowWaitForm()
                SpLoading.SetWaitFormCaption("Espere un momento...")
                SpLoading.SetWaitFormDescription("Consultando en el SAT.")
                Me.SetProgramMessage("Consultando...")

                ' The same AllUUIDList instance is passed to every project's query call and is not
                ' read again in this handler.
                Dim AllUUIDList As New List(Of String)
                For Each ProjectConfig In Me.CancelacionConfigInfo.ProjectsConfig

                    ' Each project is queried under its own connection, and
                    ' InstanceCancelacionCFDI is applied before any CLS_CancelacionCFDI call.
                    Me.ChangeConfig99Connection(ProjectConfig.ProjectId)

                    Dim CancelacionBAL As New CLS_CancelacionCFDI
                    InstanceCancelacionCFDI(CancelacionBAL)
                    Select Case Me.TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes
                            ' A configured project RFC with no selected row is skipped.
                            If UUIDList.ContainsKey(ProjectConfig.RFC) Then
                                CancelacionBAL.ConsultarRespuestasPendientesDeClientes(0, AllUUIDList, UUIDList(ProjectConfig.RFC), True, Nothing)
                            End If
                        ' Provider cancellations are queried per project without any selection,
                        ' then auto-completed from existing data in the same way as in Load.
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesAProveedores
                            CancelacionBAL.ConsultarRespuestasPendientesAProveedores(AllUUIDList, True)
                            CancelacionBAL.AutoCompletarInformacionComprobantes()
                    End Select

                    ' Results are recorded under the project RFC, the same key Load used. A UUID
                    ' already present is not added again, so repeated queries do not duplicate
                    ' grid rows.
                    If CancelacionBAL.LastConsultedUUIDs IsNot Nothing AndAlso CancelacionBAL.LastConsultedUUIDs.Count > 0 Then
                        For Each uuid In CancelacionBAL.LastConsultedUUIDs
                            If Me.LoadedUUIDsDictionary.ContainsKey(ProjectConfig.RFC) Then
                                If Not Me.LoadedUUIDsDictionary(ProjectConfig.RFC).Contains(uuid) Then
                                    Me.LoadedUUIDsDictionary(ProjectConfig.RFC).Add(uuid)
                                End If
                            Else
                                Me.LoadedUUIDsDictionary.Add(ProjectConfig.RFC, New List(Of String) From {uuid})
                            End If
                        Next
                    End If
                Next

                ' LoadedUUIDsDictionary normally has entries by now, so LoadPendientes re-reads
                ' those UUIDs. The OnlyInProcess value chosen here (True for providers, False for
                ' clients) only matters when nothing was pinned or returned.
                Me.FacturasGridControl.DataSource = LoadPendientes(If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesAProveedores, True, False))

                Me.FacturasGridView.BestFitColumns()

                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If

                MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the printable format of exactly one selected data row. The connection is switched to
    ''' the project that owns the row's own-company RFC before general configuration is read, so the
    ''' project id in the module map comes from that project. Client cancellations and provider ones
    ''' pass different module values to VerFormato.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick

        If Me.bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Dim SpLoading = New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                Me.SetProgramMessage("Intentando visualizar la factura...")

                'Comprobar comprobantes seleccionados
                Dim lines As New List(Of Integer)

                For Each l In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(l) Then
                        lines.Add(l)
                    End If
                Next

                ' Zero data rows, or more than one, are rejected before the splash appears,
                ' because the viewer works on a single document.
                If lines.Count <= 0 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lines.Count > 1 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                SpLoading.ShowWaitForm()
                SpLoading.SetWaitFormCaption("Espere un momento...")
                SpLoading.SetWaitFormDescription("Cargando Formato...")

                Dim linea As Integer = lines.Item(0)

                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(linea, "UUID")
                Dim ComprobanteBookId As String = Me.FacturasGridView.GetRowCellValue(linea, "ComprobanteBookId")
                ' An RFC with no configured project makes ChangeConfig99ConnectionByRFC throw, and
                ' the Catch shows that message prefixed with the handler name.
                Dim RFC As String = Me.FacturasGridView.GetRowCellValue(linea, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, "RFCEmisor", "RFCReceptor"))
                ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion
                Dim ProjectsIds As New Dictionary(Of eCFDModules, Integer)
                ProjectsIds.Add(eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject)

                ' The splash is closed before VerFormato runs, so the wait form does not stay up
                ' over whatever it opens.
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If

                VerFormato(ProjectsIds, UUID, ComprobanteBookId, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, eCFDModules.Facturak, eCFDModules.Reporting), True)
            Catch ex As Exception
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerPDFBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses the same single-row checks, project switch and module choice as the PDF viewer, but
    ''' shows the splash first. The XML text from GetXml is displayed in a modal xFEC750010 built
    ''' around a CLS_ComprobanteInfo whose only set field is CFDXML.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick

        If Me.bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Dim SpLoading = New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                SpLoading.ShowWaitForm()
                SpLoading.SetWaitFormCaption("Espere un momento...")
                SpLoading.SetWaitFormDescription("Cargando Xml del comprobante...")
                Me.SetProgramMessage("Cargando Xml...")

                'Comprobar que los datasource no esten vacios
                Dim lines As New List(Of Integer)

                For Each l In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(l) Then
                        lines.Add(l)
                    End If
                Next

                If lines.Count <= 0 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lines.Count > 1 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim linea As Integer = lines.Item(0)
                Dim RFC As String = Me.FacturasGridView.GetRowCellValue(linea, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, "RFCEmisor", "RFCReceptor"))
                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(linea, "UUID")
                Dim ComprobanteBookId As Integer = Me.FacturasGridView.GetRowCellValue(linea, "ComprobanteBookId")

                Me.ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                Dim XmlContent As String = GetXml(New Dictionary(Of eCFDModules, Integer) From {
                    {eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject}
                }, UUID, ComprobanteBookId, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, eCFDModules.Facturak, eCFDModules.Reporting), True)

                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If

                ' ShowDialog keeps this handler, and so bEnableEvents, blocked until the viewer
                ' closes.
                Dim frm As New xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = XmlContent})
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()
            Catch ex As Exception
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the cancellation acknowledgement XML for one selected row through GetAcuseCancelado.
    ''' It follows the same selection checks, project switch and module choice as the XML viewer.
    ''' Load hides this button for provider cancellations.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick

        If Me.bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Dim SpLoading = New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                SpLoading.ShowWaitForm()
                SpLoading.SetWaitFormCaption("Espere un momento...")
                SpLoading.SetWaitFormDescription("Cargando Acuse Xml...")
                Me.SetProgramMessage("Cargando Acuse Xml")

                Dim lines As New List(Of Integer)

                For Each l In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(l) Then
                        lines.Add(l)
                    End If
                Next

                If lines.Count <= 0 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lines.Count > 1 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim linea As Integer = lines.Item(0)
                Dim RFC As String = Me.FacturasGridView.GetRowCellValue(linea, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, "RFCEmisor", "RFCReceptor"))
                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(linea, "UUID")
                Dim ComprobanteBookId As Integer = Me.FacturasGridView.GetRowCellValue(linea, "ComprobanteBookId")

                Me.ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                Dim XmlContent As String = GetAcuseCancelado(New Dictionary(Of eCFDModules, Integer) From {
                    {eCFDModules.Guardata, GeneralConfigInfo.IdGuardataProject}
                }, UUID, ComprobanteBookId, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, eCFDModules.Facturak, eCFDModules.Reporting), True)

                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If

                Dim frm As New xFEC750010(New CLS_ComprobanteInfo With {.CFDXML = XmlContent})
                frm.StartPosition = FormStartPosition.CenterParent
                frm.ShowDialog()
            Catch ex As Exception
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("VerAcuseXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)

        If Me.bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Dim SpLoading = New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                Me.SetProgramMessage("Aceptación cancelación")

                Dim lines As New List(Of Integer)

                For Each l In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(l) Then
                        lines.Add(l)
                    End If
                Next

                If lines.Count <= 0 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lines.Count > 1 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim linea As Integer = lines.Item(0)
                Dim RFC As String = Me.FacturasGridView.GetRowCellValue(linea, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, "RFCEmisor", "RFCReceptor"))
                Me.ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(linea, "UUID").ToString
                Dim Serie As String = Me.FacturasGridView.GetRowCellValue(linea, "FolioSerie").ToString
                Dim Folio As String = Me.FacturasGridView.GetRowCellValue(linea, "FolioNumber").ToString

                Dim Observaciones As String = String.Empty
                Dim MaestraObservacionesBAL As New CLS_gMaestraObservaciones_BAL
                Dim EntityObservaciones As CLS_gMaestraObservaciones_Info = MaestraObservacionesBAL.GetEntityObjectByUUID(UUID, Nothing)
                If EntityObservaciones IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(EntityObservaciones.Observaciones1) Then
                    'Se toman las observaciones del comprobante
                    Observaciones = EntityObservaciones.Observaciones1
                End If

                Dim WebServiceConfig As CLS_WebServiceConfig_Info = New CLS_WebServiceConfig_BAL().GetEntityObject("WellarioWebServiceConfig")

                If WebServiceConfig Is Nothing OrElse String.IsNullOrWhiteSpace(WebServiceConfig.URL) Then
                    MessageBox.Show(String.Format("No es posible aceptar la cancelación del comprobante{2}[Serie: {0}] [Folio: {1}]. No se ha configurado el enlace al WebService. Se requiere conexión a este servicio para poder verificar si los comprobantes son cancelables.", Serie, Folio, vbNewLine), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim COPPELWS As New CLS_WELLARIO_BAL With {.WebServiceUrl = WebServiceConfig.URL, .xmlns = WebServiceConfig.XMLNS}

                Dim result = COPPELWS.ComprobarFacturasaCancelar("P", UUID, RFC, Observaciones)
                If result.estado = 0 Then
                    'Actualizar Estatus
                    'Obtener el comprobante
                    Dim ComprobanteBAL As New CLS_ComprobanteBAL
                    Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL
                    Dim Cancelacion As New CLS_FacturasCancelacion_Info
                    Cancelacion = CancelacionBAL.GetCancelacionInfo(UUID)
                    'Comprobar que no sea un comprobante recibido, para ello, es NULO
                    If Cancelacion Is Nothing Then
                        If SpLoading.IsSplashFormVisible Then
                            SpLoading.CloseWaitForm()
                        End If
                        MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    If Cancelacion.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionPendiente Then
                        If SpLoading.IsSplashFormVisible Then
                            SpLoading.CloseWaitForm()
                        End If
                        MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}] ya ha sido respondido o no se encuentra en proceso de cancelación.", Cancelacion.FolioSerie, Cancelacion.FolioNumber, Cancelacion.RFCEmisor), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    'No mostrar cancelaciones en las cual no se tenga vinculado un comprobante
                    If String.IsNullOrWhiteSpace(Cancelacion.RFCEmisor) Then
                        If SpLoading.IsSplashFormVisible Then
                            SpLoading.CloseWaitForm()
                        End If
                        MessageBox.Show(String.Format("El comprobante [UUID: {0}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", Cancelacion.UUID), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If

                    Dim EmailEmisor = Me.FacturasGridView.GetRowCellValue(linea, "EmailEmisor").ToString
                    Dim QuestionMssg = String.Format("¿ACEPTAR la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?", Cancelacion.FolioSerie, Cancelacion.FolioNumber, Cancelacion.RFCEmisor)
                    Dim Frm As New xCNC120010 With {.Email = EmailEmisor, .QuestionMssg = QuestionMssg}

                    If Frm.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                        SpLoading.ShowWaitForm()
                        SpLoading.SetWaitFormCaption("Espere un momento...")
                        SpLoading.SetWaitFormDescription("Enviando respuesta...")

                        Dim CancelacionCFDIBAL As New CLS_CancelacionCFDI

                        InstanceCancelacionCFDI(CancelacionCFDIBAL)

                        'Aceptar la cancelación
                        CancelacionCFDIBAL.AceptarCancelacion(Cancelacion.UUID, "")
                        Dim ErrorNotification As String = Nothing

                        Try
                            'Notificar al proveedor que el Cliente Acepto su cancelación
                            Cancelacion.EmailEmisor = Frm.Email
                            CancelacionCFDIBAL.NotificarRespuestaAProveedor(Cancelacion, False, Frm.Comments)
                        Catch ex As Exception
                            ErrorNotification &= ex.Message
                        End Try

                        'Cargar las cancelaciones pendientes
                        Me.FacturasGridControl.DataSource = LoadPendientes()

                        If SpLoading.IsSplashFormVisible Then
                            SpLoading.CloseWaitForm()
                        End If

                        If String.IsNullOrWhiteSpace(ErrorNotification) Then
                            MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Else
                            MessageBox.Show(String.Format("Proceso finalizado, sin embargo ocurrieron algunos errores: {0}", ErrorNotification), StringLimit(String.Format("Información: {0}", result.mensaje), 50, "..."), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        End If
                    End If
                Else
                    MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] no es cancelable, por lo que no es posible ACEPTAR la cancelación. Presione RECHAZAR para evitar que el comprobante se cancele por Plazo Vencido.", Serie, Folio), StringLimit(String.Format("Información: {0}", result.mensaje), 50, "..."), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Accepts one or many selected cancellations in the background. The selection builds two
    ''' lists: data-row handles, which decide the kind of confirmation, and distinct non-blank
    ''' UUIDs, which RespuestaMultiple processes. One row opens xCNC120010 prefilled with the
    ''' supplier email and keeps the edited email and comments; several rows ask a single Yes/No
    ''' question. Only a Yes starts RespuestaMultiple, using the grid's current DataTable.
    ''' </summary>
    Private Sub AceptarCancelacionMultipleBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick

        If Me.bEnableEvents Then
            ' Becomes True once the worker has been handed off, so Finally leaves bEnableEvents
            ' false. The HIDELOADING step that RespuestaMultiple fires in its own Finally
            ' re-enables events through callback_GralCallBack.
            Dim bOpenExternalWaiting As Boolean = False
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Try
                Dim UUIDList As New List(Of String)
                Dim lines As New List(Of Integer)

                For Each l In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(l) Then
                        lines.Add(l)
                        Dim UUID As String = Me.FacturasGridView.GetRowCellValue(l, "UUID").ToString
                        ' Duplicate and blank UUIDs are kept out of UUIDList. For example,
                        ' selecting rows with UUIDs u1, u1 and blank gives a one-item list, while
                        ' lines still counts three and the multi-row question is asked.
                        If Not String.IsNullOrWhiteSpace(UUID) AndAlso Not UUIDList.Contains(UUID) Then
                            UUIDList.Add(UUID)
                        End If
                    End If
                Next

                Dim Result As DialogResult = DialogResult.None

                Dim CorreoProveedor As String = String.Empty
                Dim Motivo = String.Empty

                If lines.Count <= 0 Then
                    MessageBox.Show("No ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf lines.Count = 1 Then
                    'Abrir el ventanal donde se captura el Email
                    Dim Row As DataRowView = Me.FacturasGridView.GetRow(lines.Item(0))
                    Dim EmailEmisor As String = Row.Item("EmailEmisor").ToString
                    Dim RFCEmisor As String = Row.Item("RFCEmisor").ToString
                    Dim RFCReceptor As String = Row.Item("RFCReceptor").ToString
                    Dim Serie As String = Row.Item("FolioSerie").ToString
                    Dim Folio As String = Row.Item("FolioNumber").ToString
                    Dim Uuid As String = Row.Item("UUID").ToString

                    ' A blank RFCEmisor leaves Result at None, so nothing runs and Finally
                    ' re-enables events.
                    If String.IsNullOrWhiteSpace(RFCEmisor) Then
                        MessageBox.Show("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        Using FrmConfirmarCancelacion = New xCNC120010

                            With FrmConfirmarCancelacion
                                ' LoadSupplierEmail switches the connection to the receiver RFC's
                                ' project and returns Nothing on any failure, so the dialog may
                                ' open with an empty email.
                                .Email = Me.LoadSupplierEmail(RFCEmisor, RFCReceptor)
                                .QuestionMssg = String.Format("¿ACEPTA la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?", Serie, Folio, RFCEmisor)
                                Result = FrmConfirmarCancelacion.ShowDialog()
                                ' Email and Comments are read inside the Using block, before the
                                ' dialog is disposed. They are passed on as CorreoProveedor and
                                ' Motivo, which RespuestaMultiple uses only when exactly one row
                                ' is processed.
                                CorreoProveedor = .Email
                                Motivo = .Comments
                            End With

                        End Using
                    End If
                Else
                    Result = MessageBox.Show(String.Format("Ha seleccionado más de un comprobante. Una vez aceptado, todos los comprobantes seleccionados serán verificados y cancelados.{0}¿ACEPTA la cancelación de todos los comprobantes seleccionados?", vbNewLine), "ACEPTAR CANCELACIÓN", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                End If

                If Result = DialogResult.Yes Then
                    'Pedir una confirmación del usuario
                    'Ejecutar en Background la Aceptación de Cancelación
                    Dim CancelacionesPendientes As DataTable = TryCast(Me.FacturasGridControl.DataSource, DataTable)
                    ' The lambda captures the UUID list, the bound DataTable and the dialog
                    ' values. The worker selects its rows from that same table, so updates made
                    ' through the callback show in the grid.
                    Callback.RunMethod(New Threading.Thread(Sub()
                                                                RespuestaMultiple(UUIDList, CancelacionesPendientes, True, CorreoProveedor, Motivo)
                                                            End Sub))

                    bOpenExternalWaiting = True
                End If

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Cursor = Cursors.Default
                If Not bOpenExternalWaiting Then
                    'Evitar que se active si es invocado el Evento desde la ventana de aceptar cancelación multiple
                    bEnableEvents = True
                End If
            End Try

        End If
    End Sub

    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)

        If Me.bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Dim SpLoading = New SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                Me.SetProgramMessage("Rechazo cancelación")

                Dim lines As New List(Of Integer)

                For Each l In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(l) Then
                        lines.Add(l)
                    End If
                Next

                If lines.Count <= 0 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lines.Count > 1 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim linea As Integer = lines.Item(0)
                Dim RFC As String = Me.FacturasGridView.GetRowCellValue(linea, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, "RFCEmisor", "RFCReceptor"))
                ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                'Comprobar antes de rechazar la cancelación
                Dim ComprobanteBAL As New CLS_ComprobanteBAL
                Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL
                Dim Cancelacion As New CLS_FacturasCancelacion_Info
                Cancelacion = CancelacionBAL.GetCancelacionInfo(Me.FacturasGridView.GetRowCellValue(lines.Item(0), "UUID").ToString)
                'Comprobar que no sea un comprobante recibido, para ello, es NULO
                If Cancelacion Is Nothing Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If Cancelacion.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionPendiente Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}] ya ha sido respondido o no se encuentra en proceso de cancelación.", Cancelacion.FolioSerie, Cancelacion.FolioNumber, Cancelacion.RFCEmisor), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                'No mostrar cancelaciones en las cual no se tenga vinculado un comprobante
                If String.IsNullOrWhiteSpace(Cancelacion.RFCEmisor) Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show(String.Format("El comprobante [UUID: {0}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", Cancelacion.UUID), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim EmailEmisor = Me.FacturasGridView.GetRowCellValue(linea, "EmailEmisor").ToString
                Dim QuestionMssg = String.Format("¿RECHAZAR la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?", Cancelacion.FolioSerie, Cancelacion.FolioNumber, Cancelacion.RFCEmisor)
                Dim Frm As New xCNC120010 With {.Email = EmailEmisor, .QuestionMssg = QuestionMssg}

                If Frm.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                    SpLoading.ShowWaitForm()
                    SpLoading.SetWaitFormCaption("Espere un momento...")
                    SpLoading.SetWaitFormDescription("Enviando respuesta...")

                    Dim CancelacionCFDIBAL As New CLS_CancelacionCFDI

                    InstanceCancelacionCFDI(CancelacionCFDIBAL)

                    'Rechazar la cancelación
                    CancelacionCFDIBAL.RechazarCancelacion(Cancelacion.UUID, "")
                    Dim ErrorNotification As String = Nothing

                    Try
                        'Notificar al proveedor que el Cliente rechazó su cancelación
                        Cancelacion.EmailEmisor = Frm.Email
                        CancelacionCFDIBAL.NotificarRespuestaAProveedor(Cancelacion, True, Frm.Comments)
                    Catch ex As Exception
                        ErrorNotification &= ex.Message
                    End Try

                    'Cargar las cancelaciones pendientes
                    Me.FacturasGridControl.DataSource = LoadPendientes()

                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If

                    If String.IsNullOrWhiteSpace(ErrorNotification) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(String.Format("Proceso finalizado, sin embargo ocurrieron algunos errores: {0}", ErrorNotification), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            Catch ex As Exception
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                Me.SetProgramMessage(String.Empty)
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the multi-row accept handler with AceptarCancelacion set to False. It uses the same
    ''' UUID collection, the single-row dialog with supplier email and comments, the multi-row
    ''' Yes/No question, the background hand-off and the deferred re-enabling of events. In
    ''' RespuestaMultiple, rejection skips the web-service cancelability check that acceptance
    ''' requires.
    ''' </summary>
    Private Sub RechazarCancelacionMultipleBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick

        If Me.bEnableEvents Then
            Dim bOpenExternalWaiting As Boolean = False
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Try
                Dim UUIDList As New List(Of String)
                Dim lines As New List(Of Integer)

                For Each l In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(l) Then
                        lines.Add(l)
                        Dim UUID As String = Me.FacturasGridView.GetRowCellValue(l, "UUID").ToString
                        If Not String.IsNullOrWhiteSpace(UUID) AndAlso Not UUIDList.Contains(UUID) Then
                            UUIDList.Add(UUID)
                        End If
                    End If
                Next

                Dim Result As DialogResult = DialogResult.None

                Dim CorreoProveedor As String = String.Empty
                Dim Motivo = String.Empty

                If lines.Count <= 0 Then
                    MessageBox.Show("No ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf lines.Count = 1 Then
                    'Abrir el ventanal donde se captura el Email
                    Dim Row As DataRowView = Me.FacturasGridView.GetRow(lines.Item(0))
                    Dim EmailEmisor As String = Row.Item("EmailEmisor").ToString
                    Dim RFCEmisor As String = Row.Item("RFCEmisor").ToString
                    Dim RFCReceptor As String = Row.Item("RFCReceptor").ToString
                    Dim Serie As String = Row.Item("FolioSerie").ToString
                    Dim Folio As String = Row.Item("FolioNumber").ToString
                    Dim Uuid As String = Row.Item("UUID").ToString

                    If String.IsNullOrWhiteSpace(RFCEmisor) Then
                        MessageBox.Show("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        Using FrmConfirmarCancelacion = New xCNC120010

                            With FrmConfirmarCancelacion
                                .Email = Me.LoadSupplierEmail(RFCEmisor, RFCReceptor)
                                .QuestionMssg = String.Format("¿RECHAZA la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?", Serie, Folio, RFCEmisor)
                                Result = FrmConfirmarCancelacion.ShowDialog()
                                CorreoProveedor = .Email
                                Motivo = .Comments
                            End With

                        End Using
                    End If
                Else
                    Result = MessageBox.Show(String.Format("Ha seleccionado más de un comprobante. Una vez aceptado, todos los comprobantes seleccionados serán verificados y NO se cancelarán.{0}¿RECHAZA la cancelación de todos los comprobantes seleccionados?", vbNewLine), "RECHAZAR CANCELACIÓN", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                End If

                If Result = DialogResult.Yes Then
                    'Pedir una confirmación del usuario
                    'Ejecutar en Background el Rechazo de Cancelación
                    Dim CancelacionesPendientes As DataTable = TryCast(Me.FacturasGridControl.DataSource, DataTable)
                    Callback.RunMethod(New Threading.Thread(Sub()
                                                                RespuestaMultiple(UUIDList, CancelacionesPendientes, False, CorreoProveedor, Motivo)
                                                            End Sub))
                    bOpenExternalWaiting = True
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Cursor = Cursors.Default
                If Not bOpenExternalWaiting Then
                    'Evitar que se active si es invocado el Evento desde la ventana de aceptar cancelación multiple
                    bEnableEvents = True
                End If
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Colors rows as they are drawn. A blank RFCEmisor gives a salmon gradient, and a pending
    ''' cancellation requested 24 hours or more ago gives a yellow gradient that replaces it.
    ''' Example: with FechaSolicitud yesterday at 09:00 and the time now 10:00, 25 hours have
    ''' passed, so the row turns yellow and, if its Mensaje is blank, receives the over-24-hours
    ''' text.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles FacturasGridView.RowStyle

        ' Any failure while reading or converting cell values, such as a null date, is swallowed,
        ' so drawing continues with the default appearance.
        Try
            Dim RFCEmisor As String = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor").ToString
            If String.IsNullOrWhiteSpace(RFCEmisor) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If

            Dim Status As Integer = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion")
            If Status = CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionPendiente Then
                Dim FechaSolicitud As Date = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitud")
                Dim TimeSpan As New TimeSpan(24, 0, 0)

                If Now.Subtract(FechaSolicitud) >= TimeSpan Then
                    e.Appearance.BackColor = Color.Yellow
                    e.Appearance.BackColor2 = Color.LightYellow
                    Dim Mensaje As String = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "Mensaje").ToString
                    If String.IsNullOrWhiteSpace(Mensaje) Then
                        ' Writing Mensaje from the style event changes the bound row itself. The
                        ' text stays once set, and the blank check keeps it from being written
                        ' again on each repaint.
                        Me.FacturasGridView.SetRowCellValue(e.RowHandle, "Mensaje", "Ya pasaron más de 24 horas sin responder.")
                    End If
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Toggles the grid's find panel on each click.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick

        If Me.FacturasGridView.IsFindPanelVisible Then
            Me.FacturasGridView.HideFindPanel()
        Else
            Me.FacturasGridView.ShowFindPanel()
        End If

    End Sub

    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            'Desde que se selecciona una sula ves sola una fila
            If e.Action = ComponentModel.CollectionChangeAction.Add Then
                For Each f In Me.FacturasGridView.GetSelectedRows
                    If f <> e.ControllerRow Then
                        Me.FacturasGridView.UnselectRow(f)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the external web service whether one selected row can be cancelled and only reports the
    ''' answer; nothing is written. The request sends the fixed code "P", the UUID, the own-company
    ''' RFC picked by TipoPendiente and any observations stored for that UUID. An estado of 0 is
    ''' reported as cancelable, 1 as not cancelable, and anything else as unexpected, with
    ''' "estado-mensaje" as the title.
    ''' </summary>
    Private Sub CancelCheckBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles CancelCheckBarButtonItem.ItemClick
        'Comprobar directamente con el WebService si el comprobante es Cancelable
        If Me.bEnableEvents Then
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            ' Unlike the other handlers, this splash manager is created with its third argument
            ' False and is disposed in Finally.
            Dim SpLoading = New SplashScreenManager(Me, GetType(WaitForm1), False, False)

            Try
                Me.SetProgramMessage("Verificando si es cancelable.")

                SpLoading.ShowWaitForm()
                SpLoading.SetWaitFormCaption("Espere un momento")
                SpLoading.SetWaitFormDescription("Consultando en WebService...")

                Dim lines As New List(Of Integer)

                For Each l In Me.FacturasGridView.GetSelectedRows()
                    If Not Me.FacturasGridView.IsGroupRow(l) Then
                        lines.Add(l)
                    End If
                Next

                If lines.Count <= 0 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("No ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If lines.Count > 1 Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show("Debe seleccionar solo un comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim linea As Integer = lines.Item(0)
                Dim RFC As String = Me.FacturasGridView.GetRowCellValue(linea, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CancelacionesDeClientes, "RFCEmisor", "RFCReceptor"))
                ChangeConfig99ConnectionByRFC(RFC)

                Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(linea, "UUID").ToString
                Dim Serie As String = Me.FacturasGridView.GetRowCellValue(linea, "FolioSerie").ToString
                Dim Folio As String = Me.FacturasGridView.GetRowCellValue(linea, "FolioNumber").ToString

                ' Observations default to empty and are replaced only by a non-blank
                ' Observaciones1 stored for this UUID.
                Dim Observaciones As String = String.Empty
                Dim MaestraObservacionesBAL As New CLS_gMaestraObservaciones_BAL
                Dim EntityObservaciones As CLS_gMaestraObservaciones_Info = MaestraObservacionesBAL.GetEntityObjectByUUID(UUID, Nothing)
                If EntityObservaciones IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(EntityObservaciones.Observaciones1) Then
                    'Se toman las observaciones del comprobante
                    Observaciones = EntityObservaciones.Observaciones1
                End If

                ' The service address comes only from this configuration entry, so a missing entry
                ' or a blank URL ends the check with a message.
                Dim WebServiceConfig As CLS_WebServiceConfig_Info = New CLS_WebServiceConfig_BAL().GetEntityObject("WellarioWebServiceConfig")

                If WebServiceConfig Is Nothing OrElse String.IsNullOrWhiteSpace(WebServiceConfig.URL) Then
                    If SpLoading.IsSplashFormVisible Then
                        SpLoading.CloseWaitForm()
                    End If
                    MessageBox.Show(String.Format("No fue posible verificar si el comprobante [Serie: {0}] [Folio: {1}] es cancelable. No se ha configurado el enlace al WebService. Se requiere conexión a este servicio para poder verificar si los comprobantes son cancelables.", Serie, Folio), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim COPPELWS As New CLS_WELLARIO_BAL With {.WebServiceUrl = WebServiceConfig.URL, .xmlns = WebServiceConfig.XMLNS}

                Dim result = COPPELWS.ComprobarFacturasaCancelar("P", UUID, RFC, Observaciones)

                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If

                If result.estado = 0 Then
                    MessageBox.Show(String.Format("SI es posible cancelar el comprobante [Folio: {0}] [Serie: {1}].", Folio, Serie), String.Format("{0}-{1}", result.estado, result.mensaje), MessageBoxButtons.OK, MessageBoxIcon.Information)
                ElseIf result.estado = 1 Then
                    MessageBox.Show(String.Format("NO es posible cancelar el comprobante [Folio: {0}] [Serie: {1}].", Folio, Serie), String.Format("{0}-{1}", result.estado, result.mensaje), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show(String.Format("Respuesta inesperada del WebService, Estado: {0} Mensaje: {1}.", result.estado, result.mensaje), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If


            Catch ex As Exception
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                MessageBox.Show(String.Format("CancelCheckBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SpLoading.IsSplashFormVisible Then
                    SpLoading.CloseWaitForm()
                End If
                SpLoading.Dispose()
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Dispatches the string-tagged steps raised by RespuestaMultiple. SHOWLOADING and HIDELOADING
    ''' bracket the work: the first resets progress and disables events, and the second hides the
    ''' splash and re-enables them. SETROWMESSAGE and UPDATEROW change the DataRow passed in Obj, so
    ''' the bound grid shows per-row results, and an Obj that is not a DataRow is ignored. Unknown
    ''' steps do nothing.
    ''' </summary>
    Private Sub callback_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case "CANCEL"
                    MessageBox.Show("Proceso cancelado por el usuario.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case "SHOWLOADING"
                    Me.bEnableEvents = False
                    LoadingSplash.SetProgressValue(0)
                    LoadingSplash.Show("Espere un momento", "procesando...")
                Case "HIDELOADING"
                    Me.LoadingSplash.Hide()
                    Me.bEnableEvents = True
                Case "PROGRESS"
                    Me.LoadingSplash.SetCaption(e.Response.MssgGral)
                    Me.LoadingSplash.SetDescription(e.Response.MssgDet)
                    Me.LoadingSplash.SetProgressValue(e.Response.IntValue)

                Case "SETROWMESSAGE"
                    Dim Row As DataRow = TryCast(e.Response.Obj, DataRow)
                    If Row Is Nothing Then Exit Sub
                    Row.Item("Mensaje") = e.Response.StrValue

                Case "UPDATEROW"
                    Dim Row As DataRow = TryCast(e.Response.Obj, DataRow)
                    If Row Is Nothing Then Exit Sub
                    Row.Item("EstatusCancelacion") = e.Response.IntValue
                    Row.Item("Mensaje") = e.Response.StrValue
                    ' Estatus is recomputed from the new numeric status with the same
                    ' GetEstatusCancelacion mapping LoadPendientes uses, keeping the text column
                    ' in step with EstatusCancelacion.
                    Row.Item("Estatus") = CLS_CancelacionCFDI.GetEstatusCancelacion(e.Response.IntValue)

                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the grid source by querying each configured project in turn and merging the results
    ''' into one header table. What is read per project depends on LoadedUUIDsDictionary: when it is
    ''' empty, the pending list filtered by the user's classifications; otherwise only that
    ''' project's pinned UUIDs. Rows receive the derived Estatus, Mensaje and CFDIEnProduccion
    ''' values, and the matching detail rows are merged into a second, related table. Any failure is
    ''' rethrown with the method name as a prefix.
    ''' </summary>
    Public Function LoadPendientes(Optional OnlyInProcess As Boolean = False) As DataTable

        Try
            Dim DS As New DataSet
            Dim dt As New DataTable
            Dim dtd As New DataTable

            'Cargar las cancelaciones pendientes
            For Each ProjectConfig In Me.CancelacionConfigInfo.ProjectsConfig
                ' The switch happens before CancelacionBAL is created, as in every project loop in
                ' this form.
                Me.ChangeConfig99Connection(ProjectConfig.ProjectId)

                Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL

                Dim dt0 As DataTable

                ' The user's classifications decide the scope. Any entry whose Clave or
                ' Clasificacion is "DEFAULT" loads every pending cancellation and shows the
                ' general ribbon group; otherwise the collected codes filter the query. Example:
                ' classifications A and B give the filter [A, B], while A, DEFAULT, B stops at
                ' DEFAULT and loads everything. With no classifications, bSetClasification stays
                ' True and the query gets an empty code list.
                If Me.LoadedUUIDsDictionary Is Nothing OrElse Me.LoadedUUIDsDictionary.Count <= 0 Then
                    'Si no hay referencia de Facturas consumidas, Cargar las pendientes
                    'Validar que se cargue desde uno a varios usuarios o de todos los usuarios
                    Dim ClasificacionesUsuarios As List(Of CLS_ClasificacionUsuario_Info) = New CLS_ClasificacionUsuario_BAL().GetUserClassifications(gUsuario.Iniciales)
                    Dim CodigoClasificaciones As New List(Of String)
                    Dim bSetClasification As Boolean = True
                    If ClasificacionesUsuarios IsNot Nothing AndAlso ClasificacionesUsuarios.Count > 0 Then
                        For Each ClasificacionUsuario As CLS_ClasificacionUsuario_Info In ClasificacionesUsuarios
                            CodigoClasificaciones.Add(ClasificacionUsuario.Clasificacion)
                            If ClasificacionUsuario.Clave = "DEFAULT" OrElse ClasificacionUsuario.Clasificacion = "DEFAULT" Then
                                'Si encuenmtra default, quiere decir que tubo acceso privado, cargar todos los resultados, sin clasificacion especifica
                                bSetClasification = False
                                Exit For
                            End If
                        Next
                    End If

                    If bSetClasification Then
                        dt0 = CancelacionBAL.GetCancelacionesPendientesPorClasificacion(Me.TipoPendiente, CodigoClasificaciones, OnlyInProcess)
                    Else
                        ' Load calls this after hiding this group for provider cancellations, so a
                        ' DEFAULT classification makes the group visible again.
                        Me.GeneralRibbonPageGroup.Visible = True
                        dt0 = CancelacionBAL.GetCancelacionesPendientes(Me.TipoPendiente, OnlyInProcess)
                    End If

                Else
                    ' The pinned UUIDs are looked up by this project's RFC.
                    dt0 = CancelacionBAL.GetCancelaciones(Me.LoadedUUIDsDictionary(ProjectConfig.RFC))
                End If

                If dt0 IsNot Nothing Then
                    ' The three derived columns are added only when the query did not return them.
                    ' Later writes to Estatus, Mensaje and CFDIEnProduccion, including those from
                    ' callback_GralCallBack, therefore always find a column.
                    If Not dt0.Columns.Contains("Estatus") Then dt0.Columns.Add("Estatus", GetType(String))
                    If Not dt0.Columns.Contains("Mensaje") Then dt0.Columns.Add("Mensaje", GetType(String))
                    If Not dt0.Columns.Contains("CFDIEnProduccion") Then dt0.Columns.Add("CFDIEnProduccion", GetType(Boolean))

                    ' NUM_DOC values are collected without duplicates into an Integer list through
                    ' implicit conversion, and they later select this project's detail rows.
                    Dim UUIDFacturas As New List(Of Integer)
                    Dim GeneralConfigInfo As CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                    ' Outside production, the production column is shown and the grid is grouped
                    ' by it. The flag is also stored on every row, so rows from projects with
                    ' different settings can be told apart.
                    If Not GeneralConfigInfo.CFDIEnProduccion Then
                        Me.EnProduccionGridColumn.Visible = True
                        Me.EnProduccionGridColumn.Group()
                        Me.EnProduccionGridColumn.GroupIndex = 0
                    End If

                    For Each r As DataRow In dt0.Rows
                        If Not IsDBNull(r.Item("NUM_DOC")) Then
                            If Not UUIDFacturas.Contains(r.Item("NUM_DOC")) Then
                                UUIDFacturas.Add(r.Item("NUM_DOC"))
                            End If
                        End If
                        ' Each row gets its status text from GetEstatusCancelacion. Rows without
                        ' an issuer RFC get the same not-found text that RespuestaMultiple throws
                        ' for them.
                        Dim Estatus As String = CLS_CancelacionCFDI.GetEstatusCancelacion(r.Item("EstatusCancelacion"))
                        r.Item("Estatus") = Estatus
                        If String.IsNullOrWhiteSpace(r.Item("RFCEmisor").ToString) Then
                            r.Item("Mensaje") = "El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet)."
                        End If
                        r.Item("CFDIEnProduccion") = GeneralConfigInfo.CFDIEnProduccion
                    Next

                    ' DataTable.Merge adds missing columns by default, so the first project's
                    ' table sets the schema of dt and later projects add any extra columns.
                    dt.Merge(dt0)
                    Dim dtd0 = CancelacionBAL.GetCancelacionesDetails(UUIDFacturas)
                    If dtd0 IsNot Nothing Then
                        dtd.Merge(dtd0)
                    End If
                End If
            Next

            ' Both tables go into one DataSet so the "FoliosConsumidos" relation can link header
            ' UUID to detail UUID_. With createConstraints False no foreign key is enforced, so
            ' detail rows without a matching header do not fail. The relation is skipped when
            ' either column is absent, for example when no project returned detail rows.
            dt.TableName = "Header"
            dtd.TableName = "Details"

            DS.Tables.Add(dt)
            DS.Tables.Add(dtd)

            If dt.Columns.Contains("UUID") AndAlso dtd.Columns.Contains("UUID_") Then
                Dim FoliosConsumidosDataRelation As New DataRelation("FoliosConsumidos", dt.Columns("UUID"), dtd.Columns("UUID_"), False)
                DS.Relations.Add(FoliosConsumidosDataRelation)
            End If

            ' The returned header table still belongs to DS, so a grid bound to it can reach the
            ' related detail rows through the relation.
            Return DS.Tables("Header")
        Catch ex As Exception
            Throw New Exception(String.Format("LoadPendientes: {0}", ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Builds the project list for the form. A default holding the company RFC and the current
    ''' project code is created and then passed through LoadOrSaveFromFile for the file named after
    ''' ProjectId. It throws when no company information exists, and Load shows that as a warning.
    ''' </summary>
    Public Sub LoadXMLConfig()
        Dim Compania = New CLS_CompaniaBAL().GetCompaniaInfo()
        If Compania Is Nothing Then Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")

        CancelacionConfigInfo = New CLS_CancelacionConfig_Info
        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = Compania.Rfc, .ProjectId = CONFIG.ProjectCode})

        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile(String.Format("CancelacionConfig_{0}.xml", ProjectId))
        ' With at most one project, the entry is always replaced by the company's own RFC and the
        ' current project code. For example, a file listing one project with a different RFC still
        ' ends with the company RFC.
        If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            'En caso de no ser MultiEmpresa, sobre escribir el RFC con el configurado en el sistema
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = Compania.Rfc, .ProjectId = CONFIG.ProjectCode})
        End If

        ' With two or more projects, Attemps in GeneralConfig is forced to 0, whatever value the
        ' file held.
        If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            'En caso de ser multiempresa, automaticamente se desactivan los intentos
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If

    End Sub

    ''' <summary>
    ''' Points the shared configuration at a project. It reads the project record locally, falls
    ''' back to the license service, and then writes the name, license data, id and three connection
    ''' strings into cfg99, taken from CONFIG. It returns False for an id of zero or less, for an
    ''' unknown project, or for any exception, which it swallows. The callers in this form ignore
    ''' the result, so after a failed switch the previous connection stays in use.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Try
            If ProjectId > 0 Then
                Dim ServiceProxy As New CLS_LicenseServiceProxy
                ServiceProxy.LicenseServiceActive()

                Dim returnString As String = String.Empty
                Dim this As CLS_ProjectInfo = New CLS_Project().GetProjectFromSys(ProjectId)

                ' A project not found in the local record is requested from the license service.
                ' An Id of zero or less on the result counts as not found.
                If this Is Nothing Then this = ServiceProxy.GetProject(ProjectId)

                If this IsNot Nothing AndAlso this.Id > 0 Then
                    Dim cfg99 As CLS_Config99 = CONFIG
                    cfg99.ProjectName = this.ConfigurationName
                    cfg99.LicenseSerial = this.LicenseSerial
                    cfg99.LicenseObjectId = this.LicenseObjectId
                    cfg99.ProjectCode = this.Id

                    ' The three strings are built from separate server, user, password and
                    ' database sets and then copied to the CONN_STRING_ properties: SIST takes the
                    ' Estuder string, PASS the password string and BOOK the system string.
                    cfg99.SystemConnectionString = SqlHelper.BuildSQLConnectionString(this.EbookServer, this.EbookUser, this.EbookPassword, this.EbookDatabase)
                    cfg99.EstuderConnectionString = SqlHelper.BuildSQLConnectionString(this.EstuderServer, this.EstuderUser, this.EstuderPassword, this.EstuderDatabase)
                    cfg99.PassConnectionString = SqlHelper.BuildSQLConnectionString(this.PasswordServer, this.PasswordUser, this.PasswordPassword, this.PasswordDatabase)

                    cfg99.CONN_STRING_SIST = cfg99.EstuderConnectionString
                    cfg99.CONN_STRING_PASS = cfg99.PassConnectionString
                    cfg99.CONN_STRING_BOOK = cfg99.SystemConnectionString
                    Return True
                End If
            End If
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Maps an RFC to its configured project and switches to it. Find returns Nothing when no
    ''' project matches, and that throws. With several projects the message points at the
    ''' configuration XML; with one, it says the document does not belong to the configured company.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim ProjectConfig As CancelacionConfigProjectsConfig = Me.CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        If ProjectConfig IsNot Nothing Then
            'Si encuentra el RFC, cambiar la conexión
            Me.ChangeConfig99Connection(ProjectConfig.ProjectId)
        ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            'Validar el Proyecto del Comprobante
            Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
        Else
            Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
        End If
    End Sub

    ''' <summary>
    ''' Gives a CLS_CancelacionCFDI new CLS_Invoices and CLS_Interface2Guardata instances. Every use
    ''' of that class in this form calls this right after creating it and before any other call on
    ''' it.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim InvoicesIntf As New CLS_Invoices
        Dim ConfigIntf As New CLS_Interface2Guardata
        CancelacionBAL.InvoiceFunctions = InvoicesIntf
        CancelacionBAL.Interface2Guardata = ConfigIntf
    End Sub

    Private Function GetProjectId(RFC As String) As Integer
        Return Me.CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC).ProjectId
    End Function

    ''' <summary>
    ''' Runs on a worker thread, answers each selected cancellation, and reports only through
    ''' Callback events. Rows are taken from the grid's table by UUID and sorted by RFCReceptor, so
    ''' a project switch happens once per run of equal RFCs. Each row is checked, answered, re-read,
    ''' notified if its status became accepted or rejected, and then updated in the grid; the answer
    ''' is sent for real only when CFDIEnProduccion is set. A failure on one row only sets that
    ''' row's message, and HIDELOADING is always fired at the end.
    ''' </summary>
    Private Sub RespuestaMultiple(UUIDList As List(Of String), CancelacionesPendientes As DataTable, AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

            ' Builds the filter list; for example, u1 and u2 become 'u1','u2', giving the Select
            ' expression UUID in ('u1','u2').
            Dim UUIDs As String = String.Empty
            For Each uuid In UUIDList
                If Not String.IsNullOrWhiteSpace(uuid) Then
                    If Not String.IsNullOrWhiteSpace(UUIDs) Then UUIDs &= ","
                    UUIDs &= String.Format("'{0}'", uuid)
                End If
            Next

            Dim Rows() As DataRow = CancelacionesPendientes.Select(String.Format("UUID in ({0})", UUIDs), "RFCReceptor")

            ' LastConfigRFC and the business objects below are replaced together only when the
            ' receiver RFC changes, so consecutive rows of one project share them.
            Dim LastConfigRFC As String = String.Empty
            Dim ProjectRFC As String = String.Empty
            Dim GeneralConfigInfo As CLS_GeneralConfigInfo = Nothing
            Dim CancelacionBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim SupplierBAL As CLS_SupplierBAL = Nothing
            Dim InvoiceComprobanteBAL As CLS_CancelacionCFDI = Nothing
            Dim MaestraObservacionesBAL As CLS_gMaestraObservaciones_BAL = Nothing
            Dim WebServiceConfig As CLS_WebServiceConfig_Info = Nothing
            Dim COPPELWS As CLS_WELLARIO_BAL = Nothing
            Dim dictEmailProveedores As New Dictionary(Of String, String)

            Dim bSaveClientEmail As Boolean = True

            ' Acceptance needs the web-service configuration before any row is touched. Without
            ' it, the run ends with a FINISHED message, and Finally still fires HIDELOADING.
            ' Rejection never creates the web-service client, so it stays Nothing.
            If AceptarCancelacion Then
                If bSaveClientEmail Then
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = "Cargando configuración del WebService..."})

                    WebServiceConfig = New CLS_WebServiceConfig_BAL().GetEntityObject("WellarioWebServiceConfig")

                    If WebServiceConfig Is Nothing OrElse String.IsNullOrWhiteSpace(WebServiceConfig.URL) Then
                        Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = "No es posible aceptar la cancelación. No ha configurado el enlace al WebService. Se requiere conexión a este servicio para poder verificar si los comprobantes son cancelables."})
                        Exit Sub
                    End If

                    COPPELWS = New CLS_WELLARIO_BAL With {.WebServiceUrl = WebServiceConfig.URL, .xmlns = WebServiceConfig.XMLNS}
                End If
            End If

            Dim LinesCounter As Integer = 0

            For I As Integer = 0 To Rows.Length - 1

                Try
                    ' Progress is the share of rows started. For example, three rows give
                    ' CInt(33.3) = 33, then CInt(66.7) = 67, then 100. Math.Max keeps the divisor
                    ' at 1 or more.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Procesando {0} de {1}", I + 1, Rows.Count), .IntValue = CInt(100 * (I + 1) / Math.Max(1, Rows.Length))})

                    ProjectRFC = Rows(I).Item("RFCReceptor").ToString

                    ' LastConfigRFC starts empty, so the first row switches project unless its
                    ' RFCReceptor is also empty. In that case CancelacionBAL is still Nothing, and
                    ' the row fails with the message of that error. LastConfigRFC is set only after
                    ' a successful switch, so a failed one is tried again on the next row.
                    If ProjectRFC <> LastConfigRFC Then
                        'Cargar la configuración
                        'Para ello, obtenemos el proyecto a trabajar
                        Me.ChangeConfig99ConnectionByRFC(ProjectRFC)
                        Dim ComprobanteBAL As New CLS_ComprobanteBAL
                        CancelacionBAL = New CLS_FacturasCancelacion_BAL
                        SupplierBAL = New CLS_SupplierBAL
                        'Instanciar la clase para llamar métodos desde el Servicio para la aceptación de cancelación
                        InvoiceComprobanteBAL = New CLS_CancelacionCFDI()
                        Me.InstanceCancelacionCFDI(InvoiceComprobanteBAL)
                        MaestraObservacionesBAL = New CLS_gMaestraObservaciones_BAL
                        'Cargar configuración general para validar la generación de archivos
                        GeneralConfigInfo = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                        LastConfigRFC = ProjectRFC
                    End If

                    ' The cancellation is re-read from the current project instead of trusting the
                    ' grid. It throws for a missing record, a status other than pending, or no
                    ' issuer RFC, and the per-row Catch turns each case into that row's message.
                    Dim Cancelacion = CancelacionBAL.GetCancelacionInfo(Rows(I).Item("UUID").ToString)
                    If Cancelacion Is Nothing Then Throw New Exception("No se encontró el comprobante.")
                    If Cancelacion.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionPendiente Then Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    If String.IsNullOrWhiteSpace(Cancelacion.RFCEmisor) Then Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")

                    Dim ComentariosCancelacion As String = String.Empty

                    ' Acceptance first asks the web service. Any estado other than 0 stops this
                    ' row, while estado 0 records "estado - mensaje" as the row's comment.
                    If AceptarCancelacion Then
                        'Comprobar si la factura es cancelable
                        If COPPELWS IsNot Nothing Then
                            Dim Observaciones As String = String.Empty
                            Dim EntityObservaciones As CLS_gMaestraObservaciones_Info = MaestraObservacionesBAL.GetEntityObjectByUUID(Cancelacion.UUID, Nothing)
                            If EntityObservaciones IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(EntityObservaciones.Observaciones1) Then
                                'Se toman las observaciones del comprobante
                                Observaciones = EntityObservaciones.Observaciones1
                            End If

                            Dim resultWS = COPPELWS.ComprobarFacturasaCancelar("P", Cancelacion.UUID, Cancelacion.RFCEmisor, Observaciones)
                            If resultWS.estado <> 0 Then Throw New Exception(String.Format("No es posible ACEPTAR la cancelación, el comprobante no es cancelable (Estado: {0} Mensaje: {1}).", resultWS.estado, resultWS.mensaje))

                            'Comentario de cancelacion (Registro de Observaciones)
                            ComentariosCancelacion = String.Format("{0} - {1}", resultWS.estado, resultWS.mensaje)
                        End If

                        ' Only a project with CFDIEnProduccion sends the acceptance or rejection.
                        ' Otherwise the row just gets a test-complete note, and this run sends
                        ' nothing for it.
                        If GeneralConfigInfo IsNot Nothing AndAlso GeneralConfigInfo.CFDIEnProduccion Then
                            InvoiceComprobanteBAL.AceptarCancelacion(Cancelacion.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(ComentariosCancelacion) Then ComentariosCancelacion &= ", "
                            ComentariosCancelacion &= String.Format("Prueba de Aceptación Completa.")
                        End If
                    Else
                        If GeneralConfigInfo IsNot Nothing AndAlso GeneralConfigInfo.CFDIEnProduccion Then
                            InvoiceComprobanteBAL.RechazarCancelacion(Cancelacion.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(ComentariosCancelacion) Then ComentariosCancelacion &= ", "
                            ComentariosCancelacion &= String.Format("Prueba de Rechazo Completa.")
                        End If
                    End If
                    ' LinesCounter counts rows that passed every check and reached this point,
                    ' test rows included. It feeds the final "Respondidos x de y" text.
                    LinesCounter += 1
                    ' The status is read again after responding, and a notification is sent only
                    ' when the status is now accepted or rejected.
                    Cancelacion = CancelacionBAL.GetCancelacionInfo(Cancelacion.UUID)

                    If Cancelacion.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionRechazada OrElse Cancelacion.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionAceptada Then
                        Try
                            ' The recipient is chosen in this order: the dialog email when exactly
                            ' one row is processed, then an email cached for the issuer RFC, then
                            ' a supplier lookup whose non-blank email is cached for later rows of
                            ' the same issuer. Lookup failures are ignored, so the row is still
                            ' updated.
                            If Rows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                Cancelacion.EmailEmisor = CorreoProveedor
                            ElseIf dictEmailProveedores.ContainsKey(Cancelacion.RFCEmisor) Then
                                Cancelacion.EmailEmisor = dictEmailProveedores.Item(Cancelacion.RFCEmisor)
                            Else
                                'Cargar el email del proveedor por RFC, para ello, cargar la configuracion del proyecto, si este RFC solo es usado en un proyecto
                                'de lo contrario consumira más peticiones al proveedor, pero garantizamos el correo enviado a la clase general del RFC.

                                Dim SupplierInfo = SupplierBAL.GetEntityObjectByRfc(Cancelacion.RFCEmisor)
                                If SupplierInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(SupplierInfo.Email) Then
                                    dictEmailProveedores.Add(Cancelacion.RFCEmisor, SupplierInfo.Email)
                                    Cancelacion.EmailEmisor = dictEmailProveedores.Item(Cancelacion.RFCEmisor)
                                End If
                            End If
                        Catch
                            'Si no encuentra el email del proveedor, no importa seguir actualizando los datos, lanzar mensaje de información antes de actualizar
                        End Try

                        Try
                            ' The configured admin email is appended after a semicolon. For
                            ' example, supplier s@x plus admin a@y gives s@x;a@y, and with no
                            ' supplier email the result is just a@y.
                            If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                If Not String.IsNullOrWhiteSpace(Cancelacion.EmailEmisor) Then Cancelacion.EmailEmisor &= ";"
                                Cancelacion.EmailEmisor &= CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch
                            'Si no encuentra el email del proveedor, no importa seguir actualizando los datos, lanzar mensaje de información antes de actualizar
                        End Try

                        Try
                            'Notificar al proveedor la respuesta a su cancelación
                            Cancelacion.EmailEmisor = Cancelacion.EmailEmisor
                            Dim MotivoNotificacion As String
                            ' The dialog comments become the notification reason only for a single
                            ' processed row; otherwise a fixed accepted or rejected text is sent.
                            ' A failed notification is appended to the row's comments and does not
                            ' fail the row.
                            If Rows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                MotivoNotificacion = Motivo
                            Else
                                MotivoNotificacion = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")
                            End If

                            InvoiceComprobanteBAL.NotificarRespuestaAProveedor(Cancelacion, Not AceptarCancelacion, MotivoNotificacion)
                        Catch ex As Exception
                            If Not String.IsNullOrWhiteSpace(ComentariosCancelacion) Then ComentariosCancelacion &= ", "
                            ComentariosCancelacion &= String.Format("No fue posible notificar al proveedor: {0}", ex.Message)
                        End Try

                    End If

                    ' UPDATEROW carries the row, the comments and the re-read status, and
                    ' callback_GralCallBack writes them, plus the derived status text, into the
                    ' grid row.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .Obj = Rows(I), .StrValue = ComentariosCancelacion, .IntValue = Cancelacion.EstatusCancelacion})

                Catch ex As Exception
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETROWMESSAGE", .Obj = Rows(I), .StrValue = ex.Message})
                End Try
            Next

            ' A final 100% progress with the counts stays on screen for half a second before
            ' FINISHED shows the summary message.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Proceso finalizado", .MssgDet = String.Format("Respondidos {0} de {1}", LinesCounter, Rows.Count), .IntValue = 100})
            Threading.Thread.Sleep(500)

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = String.Format("Proceso finalizado.{0}Respondidos {1} de {2}", vbNewLine, LinesCounter, Rows.Count)})

        Catch ex As Exception
            ' Errors outside the per-row handling, such as a bad filter expression or a
            ' configuration failure, end the whole run with an ERROR message.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("RespuestaMultiple: {0}", ex.Message)})
        Finally
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Switches the connection to the project of RfcReceptor, looks up the supplier by RFCEmisor,
    ''' and returns its email when that email is not blank. Any failure, including an RFC with no
    ''' configured project, returns Nothing. The connection switch is not undone afterwards.
    ''' </summary>
    Private Function LoadSupplierEmail(ByVal RFCEmisor As String, ByVal RfcReceptor As String) As String
        Try
            ChangeConfig99ConnectionByRFC(RfcReceptor)
            Dim SupplierBAL As New CLS_SupplierBAL
            Dim SupplierInfo As CLS_SupplierInfo = SupplierBAL.GetEntityObjectByRfc(RFCEmisor)
            If SupplierInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(SupplierInfo.Email) Then
                Return SupplierInfo.Email
            End If
        Catch
        End Try
        Return Nothing
    End Function

#End Region

End Class
