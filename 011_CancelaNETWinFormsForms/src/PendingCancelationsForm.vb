' Lists CFDI cancellations that are waiting for an answer, either from customers
' (PorCancelarPorCliente) or from this company to its suppliers (PorResponderAProveedor), across
' one or more configured projects. It lets the user query the SAT, view a comprobante's PDF, XML
' or acknowledgement, and accept or reject a supplier's request. LoadXMLConfig builds the project
' list. Every database access is preceded by ChangeConfig99Connection or
' ChangeConfig99ConnectionByRFC, which rewrite the global PROCNASA CONFIG so that business-layer
' objects created afterwards work on that project. LoadPendientes merges every project's rows into
' one header table with a details relation, and after the first load it reloads by the UUIDs
' remembered in LoadedUUIDsDictionary. Handlers share bEnableEvents as a reentrancy guard, and
' RespuestaMultiple reports through Callback events that callback_GralCallBack applies to the
' overlay and grid rows.
Imports DevExpress.XtraBars
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>
''' The database target of this form lives in the global CONFIG, not in a field. Any code added here
''' must switch connection before creating a business-layer object. It must also not assume which
''' project CONFIG points to after a loop over ProjectsConfig, because each loop leaves it on the
''' last project it visited.
''' </summary>
Public Class PendingCancelationsForm

#Region "Properties"
    ''' <summary>
    ''' Maps a project RFC to the UUIDs already shown for it. The key is RFCEmisor for
    ''' PorCancelarPorCliente and RFCReceptor for PorResponderAProveedor. While the map is empty,
    ''' LoadPendientes queries by pending status; once it has entries, LoadPendientes reloads only
    ''' these UUIDs per project, so answered rows stay listed. Example: rows X/u1, X/u2 and Y/u3
    ''' give {X:[u1,u2], Y:[u3]}.
    ''' </summary>
    Private LoadedUUIDsDictionary As New Dictionary(Of String, List(Of String))

    ''' <summary>
    ''' Read once at construction from CONFIG.ProjectCode, before any connection switch rewrites
    ''' that global. The config file name built in LoadXMLConfig therefore stays tied to the project
    ''' the form was opened under.
    ''' </summary>
    Private ProjectId As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode
    ''' <summary>
    ''' Built by LoadXMLConfig during Load. Most methods read it and its ProjectsConfig without a
    ''' null check, so they assume Load got at least that far.
    ''' </summary>
    Private CancelacionConfigInfo As CLS_CancelacionConfig_Info
    ''' <summary>
    ''' Event source fired by RespuestaMultiple and consumed by callback_GralCallBack; the handler
    ''' is attached in Load.
    ''' </summary>
    Private Callback As CLS_BackgroundCallBack
    ''' <summary>
    ''' Overlay that is driven only through the SHOWLOADING, PROGRESS and HIDELOADING callback
    ''' steps.
    ''' </summary>
    Private LoadingSplash As CTRL_LoadingSplash

    Private _TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion
    ''' <summary>
    ''' The caller must set this before the form loads. Load uses it to pick the caption, the
    ''' grouping, the visible buttons and the query, and the saved grid layout is keyed on it. Most
    ''' handlers also use it to choose between the RFCEmisor and RFCReceptor columns when they look
    ''' up a row's project.
    ''' </summary>
    Public Property TipoPendiente() As CLS_FacturasCancelacion_Info.eTipoCancelacion
        Get
            Return Me._TipoPendiente
        End Get
        Set(ByVal value As CLS_FacturasCancelacion_Info.eTipoCancelacion)
            Me._TipoPendiente = value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Upper-cases every designer column field name, every summary field name and the preview
    ''' field. This makes them match the upper-case names that the form passes to GetRowCellValue,
    ''' to DataRow indexers and to ColumnByFieldName in LoadPendientes.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()

        For Each c As DevExpress.XtraGrid.Columns.GridColumn In Me.FacturasGridView.Columns
            c.FieldName = c.FieldName.ToUpper.Trim
            For Each sm As DevExpress.XtraGrid.GridColumnSummaryItem In c.Summary
                sm.FieldName = sm.FieldName.ToUpper.Trim
            Next
        Next
        Me.FacturasGridView.PreviewFieldName = Me.FacturasGridView.PreviewFieldName.ToUpper
    End Sub

    ''' <summary>
    ''' Runs the whole initial setup once, guarded by bEnableEvents. Any exception ends the
    ''' remaining steps and becomes a warning box. The Finally restores the cursor and the guard, so
    ''' a failed load still leaves a responsive form.
    ''' </summary>
    Private Sub PendingCancelationsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                Me.FormNameBarStaticItem.Caption = Me.Name
                Me.LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Superpuesto, DevExpress.Utils.HorzAlignment.Center)
                Callback = New CLS_BackgroundCallBack
                AddHandler Callback.GralCallBack, AddressOf Me.callback_GralCallBack

                ' Must run first, because every later step iterates
                ' CancelacionConfigInfo.ProjectsConfig.
                Me.LoadXMLConfig()

                ' Caption suffix: one configured project shows its RFC in brackets, more than one
                ' shows [MULTIEMPRESA].
                If Not Me.CancelacionConfigInfo Is Nothing AndAlso
                    Me.CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
                    If Me.CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
                        Me.Text &= String.Format("[{0}]", Me.CancelacionConfigInfo.ProjectsConfig.Item(0).RFC)
                    ElseIf Me.CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        Me.Text &= "[MULTIEMPRESA]"
                    End If
                End If

                ' Groups by the column that holds the project's own RFC for this type. This is the
                ' same column used to key LoadedUUIDsDictionary and to select a connection. Other
                ' TipoPendiente values keep the designer caption and grouping.
                Select Case Me.TipoPendiente
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente
                        Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por respuesta de lo clientes"
                        Me.RFCEmisorGridColumn.GroupIndex = 0
                        Me.RFCEmisorGridColumn.Group()
                    Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderAProveedor
                        Me.FacturasGridView.ViewCaption = "Cancelaciones pendientes por responder a los proveedores"
                        Me.RFCReceptorGridColumn.GroupIndex = 0
                        Me.RFCReceptorGridColumn.Group()
                        ' The acknowledgement viewer is hidden when the form is answering
                        ' suppliers.
                        Me.VerAcuseXmlBarButtonItem.Visibility = BarItemVisibility.Never
                End Select

                ' Finds the latest last-verify time across all projects. It starts from a minimal
                ' date, switches to each project in turn, and keeps the later of the running value
                ' and GetLastVerify's result, skipping Nothing. Both strings go through CType to
                ' Date, so they follow the current culture's date parsing. The label keeps the
                ' starting value if no project returns anything.
                Dim LastVerifyStr As String = "1/01/01 00:00 AM"
                For Each cp As CancelacionConfigProjectsConfig In Me.CancelacionConfigInfo.ProjectsConfig
                    Me.ChangeConfig99Connection(cp.ProjectId)
                    Dim auxStr As String = Me.GetLastVerify
                    If Not IsNothing(auxStr) AndAlso Date.Compare(CType(LastVerifyStr, Date), CType(auxStr, Date)) < 0 Then
                        LastVerifyStr = CStr(CType(auxStr, Date))
                    End If
                Next
                Me.LabelControlConsulta.Text = "Última consulta: " & LastVerifyStr

                ' The accept/reject ribbon group appears for every type except
                ' PorCancelarPorCliente.
                Me.RespuestaRibbonPageGroup.Visible = Me.TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente

                ' Before the first load of supplier requests, fills in missing comprobante data
                ' for each project. With no DataSource configured the business layer does this;
                ' otherwise this form's AutoCompletarInformacionComprobantes searches the named
                ' source.
                For Each cp As CancelacionConfigProjectsConfig In Me.CancelacionConfigInfo.ProjectsConfig
                    Me.ChangeConfig99Connection(cp.ProjectId)
                    If Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderAProveedor Then
                        Dim cBal As New CLS_CancelacionCFDI
                        Me.InstanceCancelacionCFDI(cBal)
                        If String.IsNullOrEmpty(Me.CancelacionConfigInfo.GeneralConfig.DataSource) Then
                            'Corrige los comprobantes que tengan cliente vacio que sean ingresados manualmente
                            cBal.AutoCompletarInformacionComprobantes()
                        Else
                            Me.AutoCompletarInformacionComprobantes(Me.CancelacionConfigInfo.GeneralConfig.DataSource)
                        End If
                    End If
                Next

                ' The first load passes OnlyInProcess True. LoadedUUIDsDictionary is still empty
                ' at this point, so every project is queried by status.
                Me.FacturasGridControl.DataSource = Me.LoadPendientes(True)

                'Para facturas pendientes de recibir un acuse, se cargan los UUIDs ya leidos
                If Not Me.FacturasGridControl.DataSource Is Nothing Then
                    Dim dt As DataTable = TryCast(Me.FacturasGridControl.DataSource, DataTable)
                    If Not dt Is Nothing Then
                        Dim ColumnNameRFC As String = If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)
                        Dim ColumnNameUUID As String = "UUID".ToUpper
                        For Each row As DataRow In dt.Rows
                            Dim strRFC As String = row(ColumnNameRFC).ToString
                            Dim strUUID As String = row(ColumnNameUUID).ToString
                            If Not IsDBNull(row(ColumnNameUUID)) AndAlso Not String.IsNullOrWhiteSpace(row(ColumnNameUUID)) Then
                                If Me.LoadedUUIDsDictionary.ContainsKey(strRFC) Then
                                    Me.LoadedUUIDsDictionary.Item(strRFC).Add(strUUID)
                                Else
                                    Me.LoadedUUIDsDictionary.Add(strRFC, New List(Of String) From {strUUID})
                                End If
                            End If
                        Next
                    End If
                End If

                ' The restore is keyed by form name and TipoPendiente and matches the save in
                ' FormClosing. A missing or unusable layout is silently ignored.
                Try
                    Dim cxtra As New CLS_xtraGridControl
                    cxtra.RestoreDevexpressLayout(Me.Name, Me.TipoPendiente, Me.FacturasGridView)
                Catch
                End Try

            Catch ex As Exception
                MessageBox.Show(String.Format("PendingCancelationsForm_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Queries the SAT for updates on pending cancellations and refreshes the grid. For customer
    ''' requests only the selected rows are queried, grouped by emisor RFC; for supplier requests
    ''' every project is queried in full. Every Exit Sub inside the Try still runs the Finally,
    ''' which closes the splash, clears the status message and restores the guard.
    ''' </summary>
    Private Sub ConsultarPendientesBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreen1 As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                Dim SelectedRFCsDictionary As New Dictionary(Of String, List(Of String))
                'SEGURIDAD, para evitar consumo excesivo de folios
                If Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente Then
                    ' Stops the query when the grid is empty or when only group rows are selected.
                    ' Inside the loop below, the first selected row that is not in
                    ' SolicitadaPorCliente also aborts the whole query before anything is sent.
                    Dim dtPendientesPorCancelar As DataTable = TryCast(Me.FacturasGridControl.DataSource, DataTable)
                    If dtPendientesPorCancelar Is Nothing OrElse dtPendientesPorCancelar.Rows.Count <= 0 Then
                        If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                        MessageBox.Show("No hay cancelaciones pendientes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If
                    
                    Dim SelectedRows As Int32() = Me.FacturasGridView.GetSelectedRows
                    Dim listSelectedRowsHandle As New List(Of Int32)
                    For Each SelectedRowHandle As Integer In SelectedRows
                        If Not Me.FacturasGridView.IsGroupRow(SelectedRowHandle) Then
                            listSelectedRowsHandle.Add(SelectedRowHandle)
                        End If
                    Next
                    If listSelectedRowsHandle.Count <= 0 Then
                        If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                        MessageBox.Show("No ha seleccionado ninguna factura.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                    ' Builds a map from RFCEmisor to UUIDs for the selection. Example: selecting
                    ' two rows of emisor X and one of emisor Y gives {X:[u1,u2], Y:[u3]}. This map
                    ' later limits each project's query to its own UUIDs.
                    For Each SelectedRowHandle As Integer In listSelectedRowsHandle
                        Dim EstatusCancelacion As CLS_ComprobanteInfo.eEstatusCancelacion = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "EstatusCancelacion".ToUpper)
                        Dim FolioSerie As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "FolioSerie".ToUpper)
                        Dim FolioNumber As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "FolioNumber".ToUpper)
                        Dim RFCEmisor As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "RFCEmisor".ToUpper)
                        If EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.SolicitadaPorCliente Then
                            MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] ya se encuentra cancelado o no se encuentra en proceso de cancelación.", FolioSerie, FolioNumber), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                        Dim UUID As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "UUID".ToUpper).ToString
                        If SelectedRFCsDictionary.ContainsKey(RFCEmisor) Then
                            SelectedRFCsDictionary.Item(RFCEmisor).Add(UUID)
                        Else
                            SelectedRFCsDictionary.Add(RFCEmisor, New List(Of String) From {UUID})
                        End If
                    Next
                End If

                ' The confirmation comes only after validation, so an invalid selection never
                ' reaches it. Answering anything but Yes leaves through Finally with nothing
                ' queried.
                If MessageBox.Show(String.Format("¿Consultar las cancelaciones pendientes en el SAT?{0}Advertencia!, este proceso puede consumir Folios.", vbNewLine), "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then Exit Sub

                SplashScreen1.ShowWaitForm()
                SplashScreen1.SetWaitFormCaption("Espere un momento...")
                SplashScreen1.SetWaitFormDescription("Consultando en el SAT.")
                Me.SetProgramMessage("Consultando...")

                Dim newUUIDs As New List(Of String)
                ' For each project: switch the connection, then build a new CLS_CancelacionCFDI
                ' wired by InstanceCancelacionCFDI. Like every business object in this form, it is
                ' created after the switch.
                For Each cp As CancelacionConfigProjectsConfig In Me.CancelacionConfigInfo.ProjectsConfig
                    Me.ChangeConfig99Connection(cp.ProjectId)
                    Dim cBal As New CLS_CancelacionCFDI
                    Me.InstanceCancelacionCFDI(cBal)
                    Select Case Me.TipoPendiente
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente
                            ' A configured project RFC with no selected row is skipped.
                            If SelectedRFCsDictionary.ContainsKey(cp.RFC) Then
                                cBal.ConsultarRespuestasPendientesDeClientes(0, newUUIDs, SelectedRFCsDictionary.Item(cp.RFC), True, Nothing)
                            End If
                        Case CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderAProveedor
                            ' Supplier mode queries every pending answer of the project. It then
                            ' repeats the auto-completion done at load, so newly found requests
                            ' also get emisor data.
                            cBal.ConsultarRespuestasPendientesAProveedores(newUUIDs, True)
                            If String.IsNullOrEmpty(Me.CancelacionConfigInfo.GeneralConfig.DataSource) Then
                                'Corrige los comprobantes que tengan cliente vacio que sean ingresados manualmente
                                cBal.AutoCompletarInformacionComprobantes()
                            Else
                                Me.AutoCompletarInformacionComprobantes(Me.CancelacionConfigInfo.GeneralConfig.DataSource)
                            End If
                    End Select


                    'Agrega los UUIDs leidos para el RFC en el diccionario
                    If cBal.LastConsultedUUIDs IsNot Nothing Then
                        ' Merges the UUIDs reported by this project's query into
                        ' LoadedUUIDsDictionary under the project's RFC, skipping duplicates. This
                        ' makes the reload below include newly found requests alongside the ones
                        ' already shown.
                        For Each LastUUID As String In cBal.LastConsultedUUIDs
                            If Me.LoadedUUIDsDictionary.ContainsKey(cp.RFC) Then
                                If Not Me.LoadedUUIDsDictionary.Item(cp.RFC).Contains(LastUUID) Then
                                    Me.LoadedUUIDsDictionary.Item(cp.RFC).Add(LastUUID)
                                End If
                            Else
                                Me.LoadedUUIDsDictionary.Add(cp.RFC, New List(Of String) From {LastUUID})
                            End If
                        Next
                    End If

                Next

                ' The reload passes OnlyInProcess True only in supplier mode. Because the map
                ' normally has entries by now, LoadPendientes fetches rows by UUID for each
                ' project.
                Me.FacturasGridControl.DataSource = Me.LoadPendientes(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorResponderAProveedor)
                Me.FacturasGridView.BestFitColumns()

                ' Same latest-date scan as in Load. It is repeated because the query may have
                ' moved a project's last-verify time.
                Dim auxStr As String = "1/01/01 00:00 AM"
                For Each cp As CancelacionConfigProjectsConfig In Me.CancelacionConfigInfo.ProjectsConfig
                    Me.ChangeConfig99Connection(cp.ProjectId)
                    Dim lastVerifyStr As String = Me.GetLastVerify
                    If Not IsNothing(lastVerifyStr) AndAlso Date.Compare(CType(auxStr, Date), CType(lastVerifyStr, Date)) < 0 Then
                        auxStr = CStr(CType(lastVerifyStr, Date))
                    End If
                Next

                Me.LabelControlConsulta.Text = "Última consulta: " & auxStr

                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                MessageBox.Show("Consulta SAT realizada correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Catch ex As Exception
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the printable format of exactly one selected comprobante. The row's project RFC
    ''' selects the connection, and that project's general configuration supplies the Guardata
    ''' project id. The module is Guardata for customer rows and ValidaNet for supplier rows.
    ''' </summary>
    Private Sub VerPDFBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles VerPDFBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreen1 As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                Me.SetProgramMessage("Intentando visualizar la factura...")

                Dim SelectedRowsHandle As New List(Of Integer)
                ' Group rows are dropped, so a selected group header counts as no selection. Zero
                ' remaining rows, or more than one, stops with a message.
                For Each CurrentRowHandle As Integer In Me.FacturasGridView.GetSelectedRows
                    If Not Me.FacturasGridView.IsGroupRow(CurrentRowHandle) Then
                        SelectedRowsHandle.Add(CurrentRowHandle)
                    End If
                Next
                If SelectedRowsHandle.Count <= 0 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedRowsHandle.Count > 1 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                SplashScreen1.ShowWaitForm()
                SplashScreen1.SetWaitFormCaption("Espere un momento...")
                SplashScreen1.SetWaitFormDescription("Cargando Formato...")

                Dim SelectedRowHandle As Integer = SelectedRowsHandle.Item(0)
                Dim UUID As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "UUID".ToUpper)
                ' ComprobanteBookId is converted to Integer in the call below. A cell value that
                ' cannot convert raises there and ends in the Catch message.
                Dim ComprobanteBookId As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "ComprobanteBookId".ToUpper)
                Dim RFC As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                ' Throws when the RFC matches no configured project. The message wording depends
                ' on whether the monitor has one project or several.
                Me.ChangeConfig99ConnectionByRFC(RFC)

                Dim bal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim generalConfig As CLS_GeneralConfigInfo = bal.LoadGeneralConfiguracion

                Dim ProjectsDictionary As New Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                ProjectsDictionary.Add(MOD_Funciones.eCFDModules.Guardata, generalConfig.IdGuardataProject)

                ' The wait form is closed before VerFormato, so the viewer is not covered by it.
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Dim GuardataModule As MOD_Funciones.eCFDModules = If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.ValidaNet)
                CancelaNET.MOD_Funciones.VerFormato(ProjectsDictionary, UUID, CType(ComprobanteBookId, Integer), GuardataModule, True)

            Catch ex As Exception
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                MessageBox.Show(String.Format("VerPDFBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Me.bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses the same selection and connection steps as the PDF viewer, but fetches the
    ''' comprobante's XML text and shows it modally in xFEC750010 through a CLS_ComprobanteInfo
    ''' whose CFDXML holds the text. Here the wait form is shown before validation, so each early
    ''' exit closes it first.
    ''' </summary>
    Private Sub VerXmlBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles VerXmlBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreen1 As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SplashScreen1.ShowWaitForm()
                SplashScreen1.SetWaitFormCaption("Espere un momento...")
                SplashScreen1.SetWaitFormDescription("Cargando Xml del comprobante...")

                Me.SetProgramMessage("Cargando Xml...")

                Dim SelectedRowsHandle As New List(Of Integer)
                For Each CurrentRowHandle As Integer In Me.FacturasGridView.GetSelectedRows
                    If Not Me.FacturasGridView.IsGroupRow(CurrentRowHandle) Then
                        SelectedRowsHandle.Add(CurrentRowHandle)
                    End If
                Next
                If SelectedRowsHandle.Count <= 0 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedRowsHandle.Count > 1 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim SelectedRowHandle As Integer = SelectedRowsHandle.Item(0)
                Dim RFC As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                Dim uuid As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "UUID".ToUpper)
                Dim idBook As Integer = CType(Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "ComprobanteBookId".ToUpper), Integer)
                Me.ChangeConfig99ConnectionByRFC(RFC)

                Dim bal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim generalConfig As CLS_GeneralConfigInfo = bal.LoadGeneralConfiguracion

                ' The dictionary maps only the Guardata module to the project's Guardata id. The
                ' module argument chooses where to look: Guardata for customer rows, ValidaNet
                ' otherwise.
                Dim XmlContent As String = CancelaNET.MOD_Funciones.GetXml(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, generalConfig.IdGuardataProject}},
                                                uuid,
                                                idBook,
                                                If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.ValidaNet),
                                                True)

                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Dim XmlViewer As New eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo() With {.CFDXML = XmlContent})
                XmlViewer.StartPosition = FormStartPosition.CenterParent
                XmlViewer.ShowDialog()

            Catch ex As Exception
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                MessageBox.Show(String.Format("VerXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shows the cancellation acknowledgement XML for one selected row. Load hides this button in
    ''' supplier mode, yet the module choice below still handles both types.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreen1 As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                SplashScreen1.ShowWaitForm()
                SplashScreen1.SetWaitFormCaption("Espere un momento...")
                SplashScreen1.SetWaitFormDescription("Cargando Acuse Xml...")
                Me.SetProgramMessage("Cargando Acuse Xml")

                Dim SelectedRowsHandle As New List(Of Integer)
                For Each CurrentRowHandle As Integer In Me.FacturasGridView.GetSelectedRows
                    If Not Me.FacturasGridView.IsGroupRow(CurrentRowHandle) Then
                        SelectedRowsHandle.Add(CurrentRowHandle)
                    End If
                Next
                If SelectedRowsHandle.Count <= 0 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedRowsHandle.Count > 1 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim SelectedRowHandle As Integer = SelectedRowsHandle.Item(0)
                Dim RFCEmisor As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                Dim uuid As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "UUID".ToUpper)
                ' The cell value is converted to Integer implicitly. A value that cannot convert
                ' ends in the Catch.
                Dim idBook As Integer = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "ComprobanteBookId".ToUpper)
                Me.ChangeConfig99ConnectionByRFC(RFCEmisor)
                Dim bal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim generalConfig As CLS_GeneralConfigInfo = bal.LoadGeneralConfiguracion

                Dim AcuseXmlContent As String = CancelaNET.MOD_Funciones.GetAcuseCancelado(New Dictionary(Of MOD_Funciones.eCFDModules, Integer) From {{MOD_Funciones.eCFDModules.Guardata, generalConfig.IdGuardataProject}},
                                                uuid,
                                                idBook,
                                                If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, MOD_Funciones.eCFDModules.Guardata, MOD_Funciones.eCFDModules.ValidaNet),
                                                True)

                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Dim AcuseXmlViewer As New eFacturasWinForms.xFEC750010(New CLS_ComprobanteInfo() With {.CFDXML = AcuseXmlContent})
                AcuseXmlViewer.StartPosition = FormStartPosition.CenterParent
                AcuseXmlViewer.ShowDialog()

            Catch ex As Exception
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                MessageBox.Show(String.Format("VerAcuseXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Accepts one supplier's cancellation request. The status is re-read from the database by UUID
    ''' rather than taken from the grid. The request must still be SolicitadaPorCliente and its
    ''' emisor must be known locally; only then does the dialog collect comments and the e-mail to
    ''' notify.
    ''' </summary>
    Private Sub AceptarCancelacionBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles AceptarCancelacionBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreen1 As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try
                Me.SetProgramMessage("Aceptación cancelación")

                Dim SelectedRowsHandle As New List(Of Integer)
                For Each CurrentRowHandle As Integer In Me.FacturasGridView.GetSelectedRows
                    If Not Me.FacturasGridView.IsGroupRow(CurrentRowHandle) Then
                        SelectedRowsHandle.Add(CurrentRowHandle)
                    End If
                Next
                If SelectedRowsHandle.Count <= 0 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedRowsHandle.Count > 1 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo un comprobante para ACEPTAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim SelectedRowHandle As Integer = SelectedRowsHandle.Item(0)

                Dim RFCEmisor As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                Me.ChangeConfig99ConnectionByRFC(RFCEmisor)
                Dim generalConfigBal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim generalConfig As CLS_GeneralConfigInfo = generalConfigBal.LoadGeneralConfiguracion
                Dim ComprobanteBal As New CLS_ComprobanteBAL
                Dim BALPendiente As New CLS_FacturasCancelacion_BAL
                Dim Pendiente As New CLS_FacturasCancelacion_Info
                ' The lookup by UUID runs after switching to the row's project, so it queries the
                ' database that owns the row.
                Pendiente = BALPendiente.GetCancelacionInfo(Me.FacturasGridView.GetRowCellValue(SelectedRowsHandle.Item(0), "UUID".ToUpper).ToString)
                If Pendiente Is Nothing Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If Pendiente.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.SolicitadaPorCliente Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}] ya ha sido respondido o no se encuentra en proceso de cancelación.", Pendiente.FolioSerie, Pendiente.FolioNumber, Pendiente.RFCEmisor), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                ' A blank RFCEmisor means the comprobante data was never completed (see
                ' AutoCompletarInformacionComprobantes). The user is told to answer through the
                ' SAT portal or to import the comprobante first.
                If String.IsNullOrWhiteSpace(Pendiente.RFCEmisor) Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show(String.Format("El comprobante [UUID: {0}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", Pendiente.UUID), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()

                'Si no viene en el grid, buscarlo en el supplier
                Dim EmailEmisor As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "EmailEmisor".ToUpper).ToString
                ' Falls back to the supplier record of the emisor RFC. LoadSupplierEmail returns
                ' an empty string when no e-mail is found or the lookup fails.
                If String.IsNullOrWhiteSpace(EmailEmisor) Then EmailEmisor = Me.LoadSupplierEmail(Pendiente.RFCEmisor)

                Dim Mssg As String = String.Format("¿ACEPTAR la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?", Pendiente.FolioSerie, Pendiente.FolioNumber, Pendiente.RFCEmisor)
                ' xCNC120010 receives the proposed e-mail and the question text. On Yes, its
                ' Comments and Email properties are read below.
                Dim XtraCancelacionAceptada As New xCNC120010 With {.Email = EmailEmisor, .QuestionMssg = Mssg}

                If XtraCancelacionAceptada.ShowDialog = Windows.Forms.DialogResult.Yes Then
                    SplashScreen1.ShowWaitForm()
                    SplashScreen1.SetWaitFormCaption("Espere un momento...")
                    SplashScreen1.SetWaitFormDescription("Enviando respuesta...")

                    Pendiente.MotivoCancelacion = XtraCancelacionAceptada.Comments.ToString.Trim
                    Dim cBal As New CLS_CancelacionCFDI
                    Me.InstanceCancelacionCFDI(cBal)
                    ' Sends the acceptance with the trimmed comments as the motive. If this
                    ' throws, the outer Catch reports it and no notification is attempted.
                    cBal.AceptarCancelacion(Pendiente.UUID, Pendiente.MotivoCancelacion)

                    Dim NotificationMssg As String = Nothing
                    ' Notification errors are collected rather than raised, because the acceptance
                    ' has already been sent. The recipient string is the dialog e-mail, then a
                    ' semicolon and the admin e-mail when one is configured.
                    Try
                        Pendiente.EmailEmisor = XtraCancelacionAceptada.Email
                        If Not Me.CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(Me.CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            Pendiente.EmailEmisor &= ";" & Me.CancelacionConfigInfo.GeneralConfig.AdminEmail
                        End If
                        cBal.NotificarRespuestaAProveedor(Pendiente, False, XtraCancelacionAceptada.Comments)
                    Catch ex As Exception
                        NotificationMssg &= ex.Message
                    End Try

                    'MONITOR
                    Me.FacturasGridControl.DataSource = Me.LoadPendientes(False)

                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()

                    ' A run with no notification error shows success; otherwise the warning
                    ' includes the collected error text.
                    If String.IsNullOrWhiteSpace(NotificationMssg) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(String.Format("Proceso finalizado, sin embargo ocurrieron algunos errores: {0}", NotificationMssg), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If
            Catch ex As Exception
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the accept handler, with the same lookups, checks and recipient rules. It calls
    ''' RechazarCancelacion instead of AceptarCancelacion.
    ''' </summary>
    Private Sub RechazarCancelacionBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles RechazarCancelacionBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Dim SplashScreen1 As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
            Try
                Me.SetProgramMessage("Rechazo cancelación")

                Dim SelectedRowsHandle As New List(Of Integer)
                For Each CurrentRowHandle As Integer In Me.FacturasGridView.GetSelectedRows
                    If Not Me.FacturasGridView.IsGroupRow(CurrentRowHandle) Then
                        SelectedRowsHandle.Add(CurrentRowHandle)
                    End If
                Next
                If SelectedRowsHandle.Count <= 0 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If SelectedRowsHandle.Count > 1 Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo un comprobante para RECHAZAR la cancelación.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                Dim SelectedRowHandle As Integer = SelectedRowsHandle.Item(0)
                Dim RFCEmisor As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, If(Me.TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorCancelarPorCliente, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper))
                Me.ChangeConfig99ConnectionByRFC(RFCEmisor)
                Dim generalConfigBal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
                Dim generalConfig As CLS_GeneralConfigInfo = generalConfigBal.LoadGeneralConfiguracion
                Dim ComprobanteBal As New CLS_ComprobanteBAL
                Dim BALPendiente As New CLS_FacturasCancelacion_BAL
                Dim Pendiente As New CLS_FacturasCancelacion_Info
                Pendiente = BALPendiente.GetCancelacionInfo(Me.FacturasGridView.GetRowCellValue(SelectedRowsHandle.Item(0), "UUID".ToUpper).ToString)
                If Pendiente Is Nothing Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show("No se encontró el comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
                If Pendiente.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.SolicitadaPorCliente Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show(String.Format("El comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}] ya ha sido respondido o no se encuentra en proceso de cancelación.", Pendiente.FolioSerie, Pendiente.FolioNumber, Pendiente.RFCEmisor), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If String.IsNullOrWhiteSpace(Pendiente.RFCEmisor) Then
                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                    MessageBox.Show(String.Format("El comprobante [UUID: {0}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", Pendiente.UUID), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                'Si no viene en el grid, buscarlo en el supplier
                Dim EmailEmisor As String = Me.FacturasGridView.GetRowCellValue(SelectedRowHandle, "EmailEmisor".ToUpper).ToString
                If String.IsNullOrWhiteSpace(EmailEmisor) Then EmailEmisor = Me.LoadSupplierEmail(Pendiente.RFCEmisor)

                Dim Mssg As String = String.Format("¿RECHAZAR la cancelación del comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}]?", Pendiente.FolioSerie, Pendiente.FolioNumber, Pendiente.RFCEmisor)
                Dim XtraCancelacionAceptada As New xCNC120010 With {.Email = EmailEmisor, .QuestionMssg = Mssg}

                If XtraCancelacionAceptada.ShowDialog = Windows.Forms.DialogResult.Yes Then
                    SplashScreen1.ShowWaitForm()
                    SplashScreen1.SetWaitFormCaption("Espere un momento...")
                    SplashScreen1.SetWaitFormDescription("Enviando respuesta...")

                    Pendiente.MotivoCancelacion = XtraCancelacionAceptada.Comments.ToString.Trim
                    Dim cBal As New CLS_CancelacionCFDI
                    Me.InstanceCancelacionCFDI(cBal)
                    cBal.RechazarCancelacion(Pendiente.UUID, Pendiente.MotivoCancelacion)

                    Dim NotificationMssg As String = Nothing
                    Try
                        Pendiente.EmailEmisor = XtraCancelacionAceptada.Email
                        If Not Me.CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrEmpty(Me.CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                            Pendiente.EmailEmisor &= ";" & Me.CancelacionConfigInfo.GeneralConfig.AdminEmail
                        End If
                        ' The second argument is True here and False in the accept handler, which
                        ' tells the notification which answer was given.
                        cBal.NotificarRespuestaAProveedor(Pendiente, True, XtraCancelacionAceptada.Comments)
                    Catch ex As Exception
                        NotificationMssg &= ex.Message
                    End Try

                    'MONITOR
                    Me.FacturasGridControl.DataSource = Me.LoadPendientes(False)

                    If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()

                    If String.IsNullOrWhiteSpace(NotificationMssg) Then
                        MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(String.Format("Proceso finalizado, sin embargo ocurrieron algunos errores: {0}", NotificationMssg), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End If

            Catch ex As Exception
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                If SplashScreen1.IsSplashFormVisible Then SplashScreen1.CloseWaitForm()
                Me.SetProgramMessage(String.Empty)
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Colours rows: salmon when RFCEmisor is blank, and yellow when a SolicitadaPorCliente request
    ''' is at least 24 hours old. The yellow check runs second, so it wins when both apply. Any
    ''' exception while reading cells is swallowed, so painting continues for the other rows.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try
            Dim RFC = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "RFCEmisor".ToUpper).ToString
            If String.IsNullOrWhiteSpace(RFC) Then
                e.Appearance.BackColor = Color.Salmon
                e.Appearance.BackColor2 = Color.SeaShell
            End If

            Dim EstatusCancelacion As Integer = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "EstatusCancelacion".ToUpper)
            If EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.SolicitadaPorCliente Then
                Dim FechaSolicitud As Date = Me.FacturasGridView.GetRowCellValue(e.RowHandle, "FechaSolicitud".ToUpper)
                ' Example: a request made 30 hours ago gives a difference of 30 h, which is at
                ' least the 24 h threshold, so the row turns yellow; a request made 23 hours ago
                ' keeps its normal colour.
                If Now.Subtract(FechaSolicitud) >= New TimeSpan(24, 0, 0) Then
                    e.Appearance.BackColor = Color.Yellow
                    e.Appearance.BackColor2 = Color.LightYellow
                    If String.IsNullOrWhiteSpace(Me.FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString) Then
                        ' Writes into the row's MENSAJE cell during styling. The blank check keeps
                        ' an existing message, such as a per-row error from a bulk answer, from
                        ' being overwritten.
                        Me.FacturasGridView.SetRowCellValue(e.RowHandle, "MENSAJE", "Ya pasaron más de 24 horas sin responder.")
                    End If
                End If
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the grid's find panel on or off.
    ''' </summary>
    Private Sub BuscarBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If Me.FacturasGridView.IsFindPanelVisible Then
            Me.FacturasGridView.HideFindPanel()
        Else
            Me.FacturasGridView.ShowFindPanel()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the selection to a single row. When a row is added, every other selected row except
    ''' the one that triggered the change is unselected. Errors appear in a plain message box.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            If e.Action = System.ComponentModel.CollectionChangeAction.Add Then
                Dim SelectedRowsHandle As Integer() = Me.FacturasGridView.GetSelectedRows
                For Each iRowHandle As Integer In SelectedRowsHandle
                    If iRowHandle <> e.ControllerRow Then
                        Me.FacturasGridView.UnselectRow(iRowHandle)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Applies background steps on the form. ERROR, CANCEL and FINISHED show messages. SHOWLOADING
    ''' and HIDELOADING bracket the work by clearing and restoring bEnableEvents around the overlay,
    ''' and PROGRESS updates the overlay. SETROWMESSAGE and UPDATEROW write to the DataRow passed in
    ''' Obj. Unknown step names are ignored.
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
                    Me.LoadingSplash.SetProgressValue(0)
                    Me.LoadingSplash.Show("Espere un momento", "procesando...")
                Case "HIDELOADING"
                    Me.LoadingSplash.Hide()
                    Me.bEnableEvents = True
                Case "PROGRESS"
                    Me.LoadingSplash.SetCaption(e.Response.MssgGral)
                    Me.LoadingSplash.SetDescription(e.Response.MssgDet)
                    Me.LoadingSplash.SetProgressValue(e.Response.IntValue)
                Case "SETROWMESSAGE"
                    Dim row = TryCast(e.Response.Obj, DataRow)
                    If Not row Is Nothing Then
                        row.Item("MENSAJE") = e.Response.StrValue
                    End If
                Case "UPDATEROW"
                    Dim row = TryCast(e.Response.Obj, DataRow)
                    If Not row Is Nothing Then
                        ' Sets the numeric status, the message, and the status text derived from
                        ' that same number. This keeps ESTATUS consistent with ESTATUSCANCELACION,
                        ' as LoadPendientes does.
                        row.Item("EstatusCancelacion".ToUpper) = e.Response.IntValue
                        row.Item("MENSAJE") = e.Response.StrValue
                        row.Item("ESTATUS") = CLS_CancelacionCFDI.GetEstatusCancelacion(e.Response.IntValue)
                    End If
                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Exports the grid through CLS_Excel only when it has a data source; otherwise it does
    ''' nothing.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                If Not Me.FacturasGridControl Is Nothing AndAlso Not Me.FacturasGridControl.DataSource Is Nothing Then
                    CLS_Excel.ExportAndOpenExcelFile(Me.FacturasGridControl)
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format("ExportarExcelBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Saves the layout under the form name and TipoPendiente, so each pending type keeps its own
    ''' columns and grouping. Errors are ignored, so closing never fails here.
    ''' </summary>
    Private Sub PendingCancelationsForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim cxtra As New CLS_xtraGridControl
            cxtra.SaveDevexpressLayout(Me.Name, Me.TipoPendiente, Me.FacturasGridView)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds one header table covering all projects, plus a details table related to it by UUID.
    ''' For each project it switches connection and chooses the query: by status when
    ''' LoadedUUIDsDictionary is empty, by remembered UUIDs when that project's RFC has entries, and
    ''' no query otherwise. Errors are rethrown with a LoadPendientes prefix, so callers show a
    ''' single message.
    ''' </summary>
    Public Function LoadPendientes(Optional OnlyInProcess As Boolean = False) As DataTable
        Try
            Dim ds As New DataSet
            Dim CancelacionesPendientesDT As New DataTable
            Dim DetallesCanceladosDT As New DataTable
            For Each config As CancelacionConfigProjectsConfig In Me.CancelacionConfigInfo.ProjectsConfig
                Me.ChangeConfig99Connection(config.ProjectId)
                Dim bal As New CLS_FacturasCancelacion_BAL
                Dim dt As DataTable = Nothing
                ' Once any UUID is remembered, a project whose RFC has no entry contributes no
                ' rows until a SAT query adds UUIDs for it.
                If Me.LoadedUUIDsDictionary Is Nothing OrElse Me.LoadedUUIDsDictionary.Count <= 0 Then
                    dt = bal.GetCancelacionesPendientes(Me.TipoPendiente, OnlyInProcess)
                ElseIf Me.LoadedUUIDsDictionary.ContainsKey(config.RFC) AndAlso
                        Not Me.LoadedUUIDsDictionary.Item(config.RFC) Is Nothing AndAlso
                        Me.LoadedUUIDsDictionary.Item(config.RFC).Count > 0 Then
                    dt = bal.GetCancelaciones(Me.LoadedUUIDsDictionary.Item(config.RFC))
                End If
                If Not dt Is Nothing Then
                    'Agregar columnas de mensaje/estatus
                    If Not dt.Columns.Contains("ESTATUS") Then dt.Columns.Add("ESTATUS", GetType(String))
                    If Not dt.Columns.Contains("MENSAJE") Then dt.Columns.Add("MENSAJE", GetType(String))
                    If Not dt.Columns.Contains("CFDIENPRODUCCION") Then dt.Columns.Add("CFDIENPRODUCCION", GetType(Boolean))

                    Dim listBookIds As New List(Of Integer)
                    Dim cfgBal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL
                    Dim generalConfig As CLS_GeneralConfigInfo = cfgBal.LoadGeneralConfiguracion
                    ' When the project's CFDI is not in production, the production column is shown
                    ' and the grid is grouped by it first. This is decided per project, so a
                    ' single test project is enough to show it.
                    If Not generalConfig.CFDIEnProduccion Then
                        Me.EnProduccionGridColumn.Visible = True
                        Me.EnProduccionGridColumn.Group()
                        Me.EnProduccionGridColumn.GroupIndex = 0
                    End If

                    For Each row As DataRow In dt.Rows
                        ' Collects the distinct, non-null NUM_DOC values; these are the book ids
                        ' passed to GetCancelacionesDetails.
                        If Not IsDBNull(row("NUM_DOC".ToUpper)) AndAlso Not listBookIds.Contains(row("NUM_DOC".ToUpper)) Then
                            listBookIds.Add(row("NUM_DOC".ToUpper))
                        End If
                        Dim EstatusStr As String = CLS_CancelacionCFDI.GetEstatusCancelacion(row("EstatusCancelacion".ToUpper))
                        row("ESTATUS") = EstatusStr
                        ' A blank emisor RFC marks a request whose comprobante was not found;
                        ' RowStyle paints these rows salmon.
                        If String.IsNullOrWhiteSpace(row("RFCEmisor".ToUpper).ToString) Then
                            row("MENSAJE") = "^ El comprobante no se encuentra en el sistema."
                        End If

                        row("CFDIENPRODUCCION") = generalConfig.CFDIEnProduccion
                    Next

                    'Agrega a la lista de facturas pendientes
                    CancelacionesPendientesDT.Merge(dt)

                    'Carga el detalle de las facturas pendientes
                    Dim dtDetails As DataTable = bal.GetCancelacionesDetails(listBookIds)
                    If Not dtDetails Is Nothing Then
                        DetallesCanceladosDT.Merge(dtDetails)
                    End If
                End If
            Next
            ' The accumulator tables start without columns. DataTable.Merge adds the first
            ' project's schema and appends later projects' rows, so the header ends up with the
            ' union of all projects' columns.
            CancelacionesPendientesDT.TableName = "Header"
            DetallesCanceladosDT.TableName = "Details"
            ds.Tables.Add(CancelacionesPendientesDT)
            ds.Tables.Add(DetallesCanceladosDT)
            ' The relation links the header's UUID to the details' UUID_ without constraints, so
            ' detail rows with no header row do not raise. It is added only when both columns
            ' exist, so an empty details table leaves the header without a relation.
            If CancelacionesPendientesDT.Columns.Contains("UUID") AndAlso DetallesCanceladosDT.Columns.Contains("UUID_") Then
                Dim dr As New DataRelation("FoliosConsumidos", CancelacionesPendientesDT.Columns("UUID"), DetallesCanceladosDT.Columns("UUID_"), False)
                ds.Relations.Add(dr)
            End If

            'Agrega la existencia de campos adicionales como columnas dentro del grid
            For Each dc As DataColumn In ds.Tables("Header").Columns
                ' Header columns with no matching grid column get a hidden grid column. This makes
                ' extra fields returned by the query available to the grid without changing the
                ' visible layout.
                If Me.FacturasGridView.Columns.ColumnByFieldName(dc.ColumnName) Is Nothing Then
                    Dim gridc As New DevExpress.XtraGrid.Columns.GridColumn
                    gridc.FieldName = dc.ColumnName
                    gridc.Caption = dc.Caption
                    gridc.Visible = False
                    Me.FacturasGridView.Columns.Add(gridc)
                End If
            Next
            ' Only the header table is returned, but it stays inside ds, so its relation to
            ' Details remains reachable through it.
            Return ds.Tables("Header")
        Catch ex As Exception
            Throw New Exception(String.Format("LoadPendientes: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Requires company information and throws if there is none. It builds a default single-project
    ''' config from the company RFC and the current ProjectCode, then lets LoadOrSaveFromFile
    ''' produce the config from CancelacionConfig_&lt;ProjectId&gt;.xml. A result with zero or one
    ''' project is replaced by that single company project, so a single-company monitor does not use
    ''' the file's own project entry.
    ''' </summary>
    Public Sub LoadXMLConfig()
        Dim companiaBal As New CLS_CompaniaBAL
        Dim CompaniaInfo As CLS_CompaniaInfo = companiaBal.GetCompaniaInfo
        If CompaniaInfo Is Nothing Then Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")

        Me.CancelacionConfigInfo = New CLS_CancelacionConfig_Info
        Me.CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        ' ProjectCode is read live from CONFIG. Load calls this method before any switch, so the
        ' value is still the starting project's code here.
        Me.CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = CompaniaInfo.Rfc, .ProjectId = CType(LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode, Integer)})

        Me.CancelacionConfigInfo = Me.CancelacionConfigInfo.LoadOrSaveFromFile(String.Format("CancelacionConfig_{0}.xml", Me.ProjectId))

        'Existe un monitor en modo sencillo donde se adiciona el proyecto
        If Me.CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
            Me.CancelacionConfigInfo.ProjectsConfig.Clear()
            Me.CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = CompaniaInfo.Rfc, .ProjectId = CType(LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode, Integer)})
        End If

        'El sistema de integra un tipo multi empresa donde no se gestionan los folios por reintentos
        If Me.CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            Me.CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If
    End Sub

    ''' <summary>
    ''' Returns False without touching CONFIG in three cases: ProjectId is 0 or less, the project is
    ''' found neither locally nor remotely, or any exception occurs. In those cases CONFIG keeps
    ''' pointing at the previously selected project. On success it rewrites the connection strings,
    ''' database names, license data and ProjectCode globally, which affects every business object
    ''' created afterwards that reads CONFIG.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Try
            If ProjectId > 0 Then
                Dim LicenseBal As New CLS_LicenseServiceProxy
                LicenseBal.LicenseServiceActive()

                'SERVICIO LOCAL O REMOTO
                Dim ProjectBal As New CLS_Project
                Dim projectInfo As CLS_ProjectInfo = ProjectBal.GetProjectFromSys(ProjectId)

                'SI NO SE ENCUENTRA, PIDELO AL SERVICIO REMOTO 
                If projectInfo Is Nothing Then
                    projectInfo = LicenseBal.GetProject(ProjectId)
                End If

                Dim Msgg As String = String.Empty
                If Not projectInfo Is Nothing AndAlso projectInfo.Id > 0 Then
                    With LORVAVEX.PROCNASA.GLOBAL.CONFIG
                        .DbSystem = projectInfo.EbookDatabase
                        .DbEstuder = projectInfo.EstuderDatabase
                        .DbPass = projectInfo.PasswordDatabase
                        .ProjectName = projectInfo.ConfigurationName
                        .LicenseSerial = projectInfo.LicenseSerial
                        .LicenseObjectId = projectInfo.LicenseObjectId

                        ' After a switch, ProjectCode names the switched project, not the starting
                        ' one; the form's ProjectId field keeps the starting value.
                        .ProjectCode = CStr(projectInfo.Id)

                        .SystemConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.EbookServer, projectInfo.EbookUser, projectInfo.EbookPassword, projectInfo.EbookDatabase)
                        .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.EstuderServer, projectInfo.EstuderUser, projectInfo.EstuderPassword, projectInfo.EstuderDatabase)
                        .PassConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.PasswordServer, projectInfo.PasswordUser, projectInfo.PasswordPassword, projectInfo.PasswordDatabase)
                        ' The CONN_STRING_* aliases are set to the same three connection strings
                        ' built just above.
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString
                    End With
                    Return True
                End If


            End If
        Catch
        End Try
        Return False
    End Function

#Region "Funciones para monitores multi empresa"
    ''' <summary>
    ''' Matches RFC exactly against the configured projects, and the first match wins. No match
    ''' throws: with several projects the message points to the XML config, otherwise it says the
    ''' comprobante does not belong to the configured company.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim sel = Me.CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)

        'Existe un monitor multiempresa
        If Not sel Is Nothing Then
            Me.ChangeConfig99Connection(sel.ProjectId)
        ElseIf Me.CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
            'En caso de que no cumpla con alguna estructura de multiempresa que quede la peticion emitida
            Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
        Else
            Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
        End If
    End Sub

    ''' <summary>
    ''' Must be called on every new CLS_CancelacionCFDI before it is used. It attaches new invoice
    ''' and Guardata interface objects from the WinForms layer.
    ''' </summary>
    Private Sub InstanceCancelacionCFDI(ByRef CancelacionBAL As CLS_CancelacionCFDI)
        Dim _InvoiceFunctions As New eFacturasWinForms.CLS_Invoices
        Dim _Interface2Guardata As New eFacturasWinForms.CLS_Interface2Guardata
        CancelacionBAL.InvoiceFunctions = _InvoiceFunctions
        CancelacionBAL.Interface2Guardata = _Interface2Guardata
    End Sub

    ''' <summary>
    ''' Find returns Nothing for an unconfigured RFC, and reading ProjectId then throws a
    ''' NullReferenceException.
    ''' </summary>
    Private Function GetProjectId(RFC As String) As Integer
        Return Me.CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC).ProjectId
    End Function
#End Region

#Region "Compatibilidad GPads AutoCargables"
    ''' <summary>
    ''' Completes supplier requests still awaiting an answer that have no emisor, using the source
    ''' named in DataSource: AUDITANET, GUARDATA or VALIDANET in any case; any other name leaves
    ''' them untouched. For each comprobante found, type, date, RFCs, folio, total and names are
    ''' copied into the request, which is then saved. Requests that are not found stay as they were,
    ''' and errors are rethrown with the method name.
    ''' </summary>
    Public Sub AutoCompletarInformacionComprobantes(DataSource As String)
        Try
            Dim bal As New CLS_FacturasCancelacion_BAL
            Dim ListFacturasCancelacion As List(Of CLS_FacturasCancelacion_Info) = bal.GetCancelacionesPorResponderSinEmisor()

            If Not ListFacturasCancelacion Is Nothing AndAlso ListFacturasCancelacion.Count > 0 Then
                Dim ComprobanteBal As New CLS_ReceivedComprobanteBAL
                Dim projectConnectionString = MOD_Funciones.GetProjectConnectionString(MOD_General.gGeneralConfig.IdGuardataProject)
                Dim gMaestraBal As New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraBAL With {.ConnectionString = projectConnectionString}
                Dim chkBook As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book
                ' This book check runs on chkBook's default connection. The two gMaestra checks
                ' below run after its ConnectionString has been set to the Guardata project's
                ' connection.
                Dim ExisteFact_ReceivedCFD As Boolean = chkBook.ChkifBookExists("eFact_ReceivedCFD")

                chkBook.ConnectionString = projectConnectionString
                Dim ExisteGuardata As Boolean = chkBook.ChkifBookExists("gMaestra")
                Dim ExisteGuardataAuditaNet As Boolean = chkBook.ChkifBookExists("gMaestra")

                For Each pendiente As CLS_FacturasCancelacion_Info In ListFacturasCancelacion
                    Select Case DataSource.ToUpper
                        Case "AUDITANET"
                            If ExisteGuardataAuditaNet Then
                                'Se buscara el comprobante en el gMaestraSAT
                                Dim Comprobante As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL().GetEntityObjectsByUUID(pendiente.UUID, New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects.CLS_gMaestraSATFieldNames())
                                If Not Comprobante Is Nothing Then
                                    ' The type is reduced to the first letter of its text,
                                    ' upper-cased; for example, text starting with 'e' is stored
                                    ' as 'E'. The book and operation ids are set to 0, unlike the
                                    ' VALIDANET branch, which copies them from the received
                                    ' comprobante.
                                    pendiente.TipoComprobante = Comprobante.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    pendiente.FechaEmision = Comprobante.FechaFacturacion
                                    pendiente.RFCEmisor = Comprobante.RFCEmisor
                                    pendiente.RFCReceptor = Comprobante.RFCReceptor
                                    pendiente.FolioNumber = Comprobante.Folio
                                    pendiente.FolioSerie = Comprobante.Serie
                                    pendiente.Total = Comprobante.Total
                                    pendiente.ComprobanteId = 0
                                    pendiente.ComprobanteBookId = 0
                                    pendiente.OperacionId = 0
                                    pendiente.OperacionBookId = 0
                                    pendiente.EmisorRazonSocial = Comprobante.RazonSocialEmisor
                                    pendiente.ReceptorRazonSocial = Comprobante.RazonSocialReceptor
                                    bal.Save(pendiente)
                                End If
                            End If
                        Case "GUARDATA"
                            If ExisteGuardata Then
                                'Se buscara el comprobante en el gMaestra
                                Dim Comprobante As LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects.CLS_gMaestraInfo = gMaestraBal.GetEntityObjectsByUUID(pendiente.UUID, projectConnectionString)
                                If Not Comprobante Is Nothing Then
                                    pendiente.TipoComprobante = Comprobante.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                    pendiente.FechaEmision = Comprobante.FechaFacturacion
                                    pendiente.RFCEmisor = Comprobante.RFCEmisor
                                    pendiente.RFCReceptor = Comprobante.RFCReceptor
                                    pendiente.FolioNumber = Comprobante.Folio
                                    pendiente.FolioSerie = Comprobante.Serie
                                    pendiente.Total = Comprobante.Total
                                    pendiente.ComprobanteId = 0
                                    pendiente.ComprobanteBookId = 0
                                    pendiente.OperacionId = 0
                                    pendiente.OperacionBookId = 0
                                    pendiente.EmisorRazonSocial = Comprobante.RazonSocialEmisor
                                    pendiente.ReceptorRazonSocial = Comprobante.RazonSocialReceptor
                                    bal.Save(pendiente)
                                End If
                            End If
                        Case "VALIDANET"
                            If ExisteFact_ReceivedCFD Then
                                'Se buscara el comprobante en los comprobantes recibidos
                                Dim Comprobante As CLS_ComprobanteInfo = ComprobanteBal.GetComprobante(pendiente.UUID)
                                If Not Comprobante Is Nothing Then
                                    ' The type comes from the operation type mapped through
                                    ' GetCFDTypeByOperType and cast to TypeCFD. Only the first
                                    ' character of the enum name is kept, without upper-casing.
                                    pendiente.TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(Comprobante.OperationType), TypeCFD).ToString.Substring(0, 1)
                                    pendiente.FechaEmision = Comprobante.InvoiceDate
                                    pendiente.RFCEmisor = Comprobante.EmisorRFC
                                    pendiente.RFCReceptor = Comprobante.ReceptorRfc
                                    pendiente.FolioNumber = Comprobante.FolioNumber
                                    pendiente.FolioSerie = Comprobante.FolioSeries
                                    pendiente.Total = Comprobante.Total
                                    pendiente.ComprobanteId = Comprobante.Id
                                    pendiente.ComprobanteBookId = Comprobante.ComprobanteBookId
                                    pendiente.OperacionId = Comprobante.OperationId
                                    pendiente.OperacionBookId = Comprobante.OperationBookId
                                    pendiente.EmisorRazonSocial = Comprobante.EmisorName
                                    pendiente.ReceptorRazonSocial = Comprobante.ReceptorName
                                    bal.Save(pendiente)
                                End If
                            End If
                    End Select
                Next
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("AutoCompletarInformacionComprobantes: {0}", ex.Message))
        End Try
    End Sub
#End Region

    Private Sub FacturasGridControl_Click(sender As Object, e As EventArgs) Handles FacturasGridControl.Click

    End Sub

    ''' <summary>
    ''' Reads the last-verify value for the current connection. Callers parse the string as a Date
    ''' and skip Nothing; failures are rethrown with a prefix.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Dim cBal As New CLS_FacturasCancelacion_BAL
            Return cBal.GetLastVerify
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accepts or rejects a set of supplier requests in one pass, reporting through Callback events
    ''' rather than touching controls directly. Rows are picked from CancelacionesPendientes by UUID
    ''' and ordered by RFCRECEPTOR, so the connection switches only once per receptor. Per-row
    ''' failures are written to that row and the loop continues. A failure outside the loop fires
    ''' ERROR, and HIDELOADING always fires last.
    ''' </summary>
    Private Sub RespuestaMultiple(UUIDList As List(Of String), CancelacionesPendientes As DataTable, AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)
        Try
            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING"})

            ' Builds the filter list: blank UUIDs are skipped and each UUID is quoted, with
            ' embedded single quotes doubled. Example: A, blank, B gives 'A','B' and the filter
            ' UUID in ('A','B').
            Dim UUIDListStr As String = String.Empty
            For Each uuid As String In UUIDList
                If Not String.IsNullOrWhiteSpace(uuid) Then
                    If Not String.IsNullOrWhiteSpace(UUIDListStr) Then UUIDListStr &= ","
                    UUIDListStr &= String.Format("'{0}'", uuid.Replace("'", "''"))
                End If
            Next

            Dim OrderedRows = CancelacionesPendientes.Select(String.Format("UUID in ({0})", UUIDListStr), "RFCReceptor".ToUpper)

            Dim RFCReceptor As String = String.Empty
            Dim RFCReceptorAntes As String = String.Empty
            Dim generalConfig As CLS_GeneralConfigInfo = Nothing
            Dim BALPendiente As CLS_FacturasCancelacion_BAL = Nothing
            Dim supplierBal As CLS_SupplierBAL = Nothing
            Dim cBal As CLS_CancelacionCFDI = Nothing
            Dim _supplierDic As Dictionary(Of String, String) = New Dictionary(Of String, String)

            Dim iCount As Integer = 0

            For i = 0 To OrderedRows.Length - 1
                Dim row As DataRow = OrderedRows(i)
                Try
                    ' Percentage example for 3 rows: i = 0 gives 100*1/3 = 33.3, which CInt rounds
                    ' to 33; i = 1 gives 66.7, rounded to 67; i = 2 gives 100. Math.Max keeps the
                    ' divisor at least 1.
                    Me.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS",
                        .MssgGral = "Espere un momento",
                        .MssgDet = String.Format("Procesando {0} de {1}", i + 1, OrderedRows.Count),
                        .IntValue = CInt(100 * (i + 1) / (Math.Max(1, OrderedRows.Length)))})

                    RFCReceptor = row("RFCReceptor".ToUpper).ToString

                    'Preparar conexion del proyecto
                    If RFCReceptor <> RFCReceptorAntes Then
                        Me.ChangeConfig99ConnectionByRFC(RFCReceptor)
                        Dim ComprobanteBal As New CLS_ComprobanteBAL
                        BALPendiente = New CLS_FacturasCancelacion_BAL
                        supplierBal = New CLS_SupplierBAL
                        cBal = New CLS_CancelacionCFDI
                        Me.InstanceCancelacionCFDI(cBal)
                        Dim GMaestraObservacionesBal As New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_gMaestraObservaciones_BAL
                        Dim generalConfigBal As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL
                        generalConfig = generalConfigBal.LoadGeneralConfiguracion
                        RFCReceptorAntes = RFCReceptor
                    End If

                    ' Applies the same checks as the single-row handlers, but each failure throws
                    ' so the Catch below records it on the row.
                    Dim Pendiente As CLS_FacturasCancelacion_Info = BALPendiente.GetCancelacionInfo(row("UUID".ToUpper).ToString)
                    If Pendiente Is Nothing Then
                        Throw New Exception("No se encontró el comprobante.")
                    End If

                    If Pendiente.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.SolicitadaPorCliente Then
                        Throw New Exception("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    End If

                    If String.IsNullOrWhiteSpace(Pendiente.RFCEmisor) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")
                    End If

                    Dim NotificationMssg As String = String.Empty
                    'ACEPTAR CANCELACION
                    If AceptarCancelacion Then
                        ' Only a production configuration sends the answer. A missing or test
                        ' configuration records a "Prueba ... Completa" note instead, and the row
                        ' is still counted.
                        If Not generalConfig Is Nothing AndAlso generalConfig.CFDIEnProduccion Then
                            cBal.AceptarCancelacion(Pendiente.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(NotificationMssg) Then NotificationMssg &= ", "
                            NotificationMssg &= String.Format("Prueba de Aceptación Completa.")
                        End If

                        'RECHAZAR  CANCELACION
                    Else
                        If Not generalConfig Is Nothing AndAlso generalConfig.CFDIEnProduccion Then
                            cBal.RechazarCancelacion(Pendiente.UUID, "")
                        Else
                            If Not String.IsNullOrWhiteSpace(NotificationMssg) Then NotificationMssg &= ", "
                            NotificationMssg &= String.Format("Prueba de Rechazo Completa.")
                        End If
                    End If

                    ' Counts each row that reached this point, whether it was answered for real or
                    ' as a test.
                    iCount += 1

                    ' The status is re-read after answering, and the notification happens only
                    ' when it has reached AceptadaMaxima or RechazadaMaxima.
                    Pendiente = BALPendiente.GetCancelacionInfo(Pendiente.UUID)
                    If Pendiente.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.AceptadaMaxima OrElse Pendiente.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.RechazadaMaxima Then
                        'Localiza el correo del proveedor
                        Try
                            ' Recipient choice: an explicit CorreoProveedor applies only to a
                            ' single-row run. Otherwise the e-mail comes from a per-call cache
                            ' keyed by emisor RFC, filled from supplier records. Suppliers with no
                            ' e-mail are not cached and are looked up again for each of their
                            ' rows. Lookup errors are ignored.
                            If OrderedRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                Pendiente.EmailEmisor = CorreoProveedor
                            ElseIf _supplierDic.ContainsKey(Pendiente.RFCEmisor) Then
                                Pendiente.EmailEmisor = _supplierDic.Item(Pendiente.RFCEmisor)
                            Else
                                Dim supplierInfo As CLS_SupplierInfo = supplierBal.GetEntityObjectByRfc(Pendiente.RFCEmisor)
                                If Not supplierInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(supplierInfo.Email) Then
                                    _supplierDic.Add(Pendiente.RFCEmisor, supplierInfo.Email)
                                    Pendiente.EmailEmisor = _supplierDic.Item(Pendiente.RFCEmisor)
                                End If
                            End If
                        Catch
                        End Try

                        'Agrega al proveedor de control interno
                        Try
                            ' The admin e-mail is appended, with a semicolon only when a supplier
                            ' e-mail is already present; errors here are ignored.
                            If Not Me.CancelacionConfigInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(Me.CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                If Not String.IsNullOrWhiteSpace(Pendiente.EmailEmisor) Then Pendiente.EmailEmisor &= ";"
                                Pendiente.EmailEmisor &= Me.CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch
                        End Try

                        'Realiza la notificación de respuesta a proveedores
                        Try
                            Pendiente.EmailEmisor = Pendiente.EmailEmisor
                            ' The comments are the given Motivo for a single-row run, otherwise a
                            ' fixed accepted or rejected text. A notification error is appended to
                            ' the row's message instead of failing the row.
                            Dim notificationComments As String = If(OrderedRows.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo), Motivo, If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA"))
                            cBal.NotificarRespuestaAProveedor(Pendiente, Not AceptarCancelacion, notificationComments)
                        Catch ex2 As Exception
                            If Not String.IsNullOrWhiteSpace(NotificationMssg) Then NotificationMssg &= ", "
                            NotificationMssg &= String.Format("No fue posible notificar al proveedor: {0}", ex2.Message)
                        End Try

                    End If

                    ' UPDATEROW carries the re-read status, so the grid row shows the final state
                    ' and any notes without a reload.
                    Me.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "UPDATEROW", .Obj = row, .StrValue = NotificationMssg, .IntValue = Pendiente.EstatusCancelacion})

                Catch ex2 As Exception
                    Me.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SETROWMESSAGE", .Obj = row, .StrValue = ex2.Message})
                End Try
            Next

            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS",
                    .MssgGral = "Proceso finalizado",
                    .MssgDet = String.Format("Respondidos {0} de {1}", iCount, OrderedRows.Count),
                    .IntValue = 100})

            Threading.Thread.Sleep(500)
            ' The summary reports iCount against the number of matched rows, not the number of
            ' UUIDs passed in, so blank or unmatched UUIDs do not appear in it.
            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .StrValue = String.Format("Proceso finalizado.{0}Respondidos {1} de {2}", vbNewLine, iCount, OrderedRows.Count)})

        Catch ex As Exception
            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .StrValue = String.Format("RespuestaMultiple: {0}", ex.Message)})
        Finally
            Me.Callback.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Switches to the receptor's project and then looks up the emisor's supplier e-mail. Any
    ''' failure, including an unconfigured receptor RFC, returns Nothing, whereas the one-argument
    ''' overload returns an empty string.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String, RfcReceptor As String) As String
        Try
            Me.ChangeConfig99ConnectionByRFC(RfcReceptor)
            Return LoadSupplierEmail(RFCEmisor)
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks up the supplier by RFC on the current connection and returns its e-mail if it is not
    ''' blank. No supplier, a blank e-mail or an exception all return String.Empty.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String) As String
        Try
            Dim supplierBal As New CLS_SupplierBAL
            Dim supplierInfo As CLS_SupplierInfo = supplierBal.GetEntityObjectByRfc(RFCEmisor)
            If Not supplierInfo Is Nothing AndAlso Not String.IsNullOrWhiteSpace(supplierInfo.Email) Then
                Return supplierInfo.Email
            End If
        Catch
        End Try
        Return String.Empty
    End Function
#End Region

#Region "DocumentationSupport"
    ''' <summary>
    ''' Opens the documentation support dialog for the first selected row. Selection errors appear
    ''' as an information box, and the guard and cursor are restored in Finally.
    ''' </summary>
    Private Sub DocumentationSupportBarButtonItem_ItemClick(sender As System.Object, e As ItemClickEventArgs) Handles DocumentationSupportBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Try
                Me.bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                Dim uuid As String = Me.GetSelectedUUIDRow
                Me.ShowDocumentationForm(uuid)

            Catch ex As Exception
                MessageBox.Show(String.Format("DocumentationSupportBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                Me.bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Uses only the first selected handle: no selection or a group row throws, otherwise it
    ''' returns that row's UUID cell. Selecting several rows is not rejected here.
    ''' </summary>
    Private Function GetSelectedUUIDRow() As String
        Try
            'validar que tenga un row seleccionado
            Dim selectedrowsHandler As Integer() = Me.FacturasGridView.GetSelectedRows()
            If selectedrowsHandler Is Nothing OrElse selectedrowsHandler.Length < 1 Then Throw New Exception("Favor de seleccionar un comprobante")
            If Me.FacturasGridView.IsGroupRow(selectedrowsHandler.First) Then Throw New Exception("Favor de seleccionar un comprobante")

            Return Me.FacturasGridView.GetRowCellValue(selectedrowsHandler.First, "UUID".ToUpper)
        Catch ex As Exception
            Throw New Exception(String.Format("GetSelectedUUIDRow: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Shows xCNP150010 modally with the UUID set. The Using block disposes the dialog after it
    ''' closes, and errors are rethrown with this method's name.
    ''' </summary>
    Private Sub ShowDocumentationForm(uuid As String)
        Try
            Using xDocSupport = New xCNP150010
                xDocSupport.UUID = uuid
                xDocSupport.ShowDialog()
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("ShowDocumentationForm: {0}", ex.Message))
        End Try
    End Sub

#End Region

End Class
