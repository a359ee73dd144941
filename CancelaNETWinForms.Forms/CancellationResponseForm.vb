' Lists pending cancellation requests in a grid, lets the user add reasons and email addresses,
' then sends every request to the business layer to be accepted or rejected according to
' AceptarSolicitudes. The caller sets the public properties before the form is shown. Load builds
' the callback, splash, business object and empty table. Shown then runs ObtenerSolicitudes in the
' background to fill the table. Background work never touches controls directly: it calls
' Callback.FireEvent, and Callback_GralCallBack switches on StepCustom to update the splash, the
' grid or single rows. The bEnableEvents flag is cleared while a handler or background step runs,
' so repeated clicks are ignored until it is set back to True.
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Public Class CancellationResponseForm

#Region "Declaración de Variables"

    ''' <summary>
    ''' Handed to background code, including ReponderSolicitudesCancelacion; every progress, row
    ''' message and error it raises ends up in Callback_GralCallBack.
    ''' </summary>
    Private Callback As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
    ''' <summary>
    ''' Shown on SHOWLOADING and hidden on ERROR, on FINISHED and in the Catch or Finally blocks of
    ''' the Shown and accept handlers.
    ''' </summary>
    Private LoadingSplash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash

#End Region

#Region "Declaración de propiedades"
    Private Solicitudes As List(Of CLS_FacturasCancelacion_Info)
    Private CancelacionBAL As CLS_Cancelacion_BAL
    ''' <summary>
    ''' True accepts and False rejects; it sets the window title, the default reason text and the
    ''' flag passed to ReponderSolicitudesCancelacion.
    ''' </summary>
    Public Property AceptarSolicitudes As Boolean
    ''' <summary>
    ''' Load replaces whatever the caller assigned with the layout from
    ''' ConfiguracionTablaComprobantes; ObtenerSolicitudes fills it and Aplicar and SETMESSAGE edit
    ''' its rows in place.
    ''' </summary>
    Public Property dtSolicitudes As DataTable
    ''' <summary>
    ''' Must have RFC and UUID columns; the RFC value selects the project connection used to look up
    ''' each UUID.
    ''' </summary>
    Public Property UUIDs As DataTable
    ''' <summary>
    ''' With UniqueSupplier set, only element 0 is used, so the list must hold at least one entry.
    ''' </summary>
    Public Property ProvidersList As List(Of String)
    Public Property UniqueSupplier As Boolean
    ''' <summary>
    ''' ProjectsConfig is searched by RFC in ChangeConfig99ConnectionByRFC.
    ''' </summary>
    Public Property CancelacionConfigInfo As CLS_CancelacionConfig_Info
#End Region


#Region "Eventos del Formulario"

    Private Sub CancellationResponseForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Ponemos lock al for para que no ejecute nuevamente el evento Load 
        If bEnableEvents = True Then
            bEnableEvents = False
            Try
                'SE CARGA EL NOMBRE DEL Forms en la Barra de Estatus
                FormNameBarStaticItem.Caption = Me.Name
                ' For example, AceptarSolicitudes = True gives "ACEPTAR SOLICITUDES DE
                ' CANCELACIÓN".
                Me.Text = If(AceptarSolicitudes = True, "ACEPTAR", "RECHAZAR") + " SOLICITUDES DE CANCELACIÓN"
                'se inicializan los Splash de Carga
                LoadingSplash = New LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash(Me,
                                            LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash.eLoadingType.Progress,
                                            DevExpress.Utils.HorzAlignment.Default)


                'quien hace el backgroundmaneger
                Callback = New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundCallBack
                'cuando se ejecuta el proceso de dotnet call del PROCNASA.Events, pasa por el evento GralCallBack donde se contralan los mensajes que se van reportando
                AddHandler Callback.GralCallBack, AddressOf Callback_GralCallBack
                ' Must exist before Shown starts ObtenerSolicitudes, which adds rows to the table
                ' built here.
                CancelacionBAL = New CLS_Cancelacion_BAL()

                dtSolicitudes = CancelacionBAL.ConfiguracionTablaComprobantes()


                InternalMailLayoutControlItem2.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                ' With one supplier the selector is preselected and hidden, so Aplicar always
                ' targets that RFC.
                If UniqueSupplier Then
                    SuppliersComboBoxEdit.Properties.Items.Add(ProvidersList(0))
                    SuppliersComboBoxEdit.SelectedIndex = 0
                    SupplierLayoutControlItem5.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
                Else
                    SuppliersComboBoxEdit.Properties.Items.Add("TODOS")
                    SuppliersComboBoxEdit.Properties.Items.AddRange(ProvidersList.ToArray)
                End If

            Catch ex As Exception
                MessageBox.Show($"xCNP140011_Load:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                'Finalizando para volver a encender los eventos
                bEnableEvents = True
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Copies the internal email and the reason into grid rows, either for every row or only for
    ''' the selected issuer's rows.
    ''' </summary>
    Private Sub AplicarSimpleButton_Click(sender As Object, e As EventArgs) Handles AplicarSimpleButton.Click
        If bEnableEvents = True Then
            bEnableEvents = False
            Try
                EnableButtons(False)
                If SuppliersComboBoxEdit.SelectedIndex < 0 Then
                    ' Validation throws into the Catch block, which shows the message; the Finally
                    ' block still clears the typed values.
                    Throw New Exception("Seleccione un proveedor")
                End If
                If String.IsNullOrWhiteSpace(MotivoTextBox.Text) Then
                    Throw New Exception("Debe Ingresar un motivo de cancelación")
                End If

                ' For all rows, the supplier email field is ignored and each row keeps its own
                ' EmailEmisor.
                If SuppliersComboBoxEdit.Text = "TODOS" Then
                    For Each row As DataRow In dtSolicitudes.Rows
                        row.Item("CorreoInterno") = EmailTextEdit.Text
                        row.Item("MotivoCancelacion") = MotivoTextBox.Text
                    Next
                Else
                    ' Only rows whose RFCEmisor equals the combo text are changed; choosing an
                    ' issuer with three requests updates those three rows.
                    Dim selectedRows As DataRow() = dtSolicitudes.Select("RFCEmisor = '" + SuppliersComboBoxEdit.Text + "'")
                    For Each row As DataRow In selectedRows
                        row.Item("CorreoInterno") = EmailTextEdit.Text
                        ' A blank supplier email keeps the address found during loading.
                        If Not String.IsNullOrWhiteSpace(CorreosProveedoresTextEdit.Text) Then
                            row.Item("EmailEmisor") = CorreosProveedoresTextEdit.Text
                        End If

                        row.Item("MotivoCancelacion") = MotivoTextBox.Text
                    Next
                End If
            Catch ex As Exception
                MessageBox.Show(String.Format(ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                ' Clearing the selection afterwards in multi-supplier mode means each Aplicar
                ' needs a supplier to be chosen again.
                SolicitudesComprobantesGridView.BestFitColumns()
                ResetControls()
                If Not UniqueSupplier Then
                    SuppliersComboBoxEdit.SelectedIndex = -1
                End If
                bEnableEvents = True
                EnableButtons(True)
            End Try
        End If

    End Sub

    Private Sub CancelarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles CancelarBarButtonItem.ItemClick
        Me.Close()
    End Sub

    Private Sub SolicitudesComprobantesGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles SolicitudesComprobantesGridView.SelectionChanged

    End Sub

    ''' <summary>
    ''' Setting the index to -1 in Aplicar's Finally fires this handler, and the &gt;= 0 check skips
    ''' it.
    ''' </summary>
    Private Sub SuppliersComboBoxEdit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SuppliersComboBoxEdit.SelectedIndexChanged
        If SuppliersComboBoxEdit.SelectedIndex >= 0 Then
            If SuppliersComboBoxEdit.SelectedItem.ToString() = "TODOS" Then
                ResetControls()
                DefaultReasonLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Always
                CorreosProveedoresTextEdit.Enabled = False
            Else
                ResetControls()
            End If
        End If

    End Sub

    ''' <summary>
    ''' ResetControls sets Checked to False, which runs this handler and also clears the reason
    ''' text.
    ''' </summary>
    Private Sub DefaultReasonCheckEdit_CheckedChanged(sender As Object, e As EventArgs) Handles DefaultReasonCheckEdit.CheckedChanged
        Dim defaultReason As String = "Rechazado por Default"
        If AceptarSolicitudes = True Then
            defaultReason = "Aceptado por Default"
        End If
        MotivoTextBox.Text = String.Empty
        If DefaultReasonCheckEdit.Checked Then
            MotivoTextBox.Text = defaultReason

        End If
        MotivoTextBox.Enabled = Not DefaultReasonCheckEdit.Checked
    End Sub
#End Region


#Region "Eventos del Background"

    ''' <summary>
    ''' Unknown StepCustom values fall through the Select Case and do nothing.
    ''' </summary>
    Private Sub Callback_GralCallBack(sender As Object, e As LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponse)

        Try
            'acciones que se tomaran dependiendo de la accion del caller que llegue
            Select Case e.Response.StepCustom

                ' Sets bEnableEvents back to True so the form accepts input again after a failed
                ' background step.
                Case "ERROR"
                    'Manejo de error
                    bEnableEvents = True
                    If LoadingSplash.Visible Then
                        LoadingSplash.Hide()
                    End If
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgError) Then
                        MessageBox.Show(e.Response.MssgError, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    End If
                Case "SHOWLOADING"
                    ' Clearing the flag while the splash is visible makes guarded handlers ignore
                    ' clicks until FINISHED or ERROR.
                    bEnableEvents = False
                    LoadingSplash.Show(e.Response.MssgGral, e.Response.MssgDet)
                Case "REFRESHDATASOURCE"
                    SolicitudesGridControl.RefreshDataSource()
                ' The table is bound only once it is fully loaded, followed by group expansion and
                ' column fitting.
                Case "SETDATASOURCE"
                    SolicitudesGridControl.DataSource = e.Response.Obj
                    SolicitudesGridControl.RefreshDataSource()
                    SolicitudesComprobantesGridView.ExpandAllGroups()
                    SolicitudesComprobantesGridView.BestFitColumns()
                Case "SETMESSAGE"
                    ' MssgDet carries the UUID, MssgGral the message and StrValue the status. Only
                    ' the first matching row is updated, and a UUID with no row is ignored.
                    Dim rowsFiltrados = dtSolicitudes.Select(String.Format("{0} = '{1}' ", "UUID", e.Response.MssgDet))
                    If rowsFiltrados IsNot Nothing AndAlso rowsFiltrados.Length > 0 Then
                        rowsFiltrados(0)("Mensaje") = e.Response.MssgGral
                        rowsFiltrados(0)("EstatusCancelacion") = e.Response.StrValue
                        SolicitudesGridControl.RefreshDataSource()
                    End If
                ' Re-enables events, hides the splash and shows MssgGral only when it is not
                ' blank.
                Case "FINISHED"
                    bEnableEvents = True
                    If LoadingSplash.Visible Then
                        LoadingSplash.Hide()
                    End If
                    SolicitudesGridControl.RefreshDataSource()
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgGral) Then
                        MessageBox.Show(e.Response.MssgGral, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                Case "CLOSE"
                    Me.Close()
            End Select

        Catch ex As Exception
            MessageBox.Show($"callback_GralCallBack: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

#End Region

#Region "Métodos del formulario"

    ''' <summary>
    ''' Failures are sent as an ERROR event instead of faulting the task, so the Await in Shown
    ''' normally completes without an exception.
    ''' </summary>
    Private Function ObtenerSolicitudes() As Task
        Return Task.Run(
            Sub()
                Try
                    Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING", .MssgGral = "Por favor, espere un momento", .MssgDet = "Obteniendo Solicitudes"})

                    Dim viewSolcitudes = New DataView(UUIDs)
                    ' The first argument True keeps distinct RFC values only; five UUID rows
                    ' spread over two RFCs give two loop passes.
                    Dim solictudesPorRFC As DataTable = viewSolcitudes.ToTable(True, "RFC")
                    For Each row As DataRow In solictudesPorRFC.Rows
                        Dim valueOfRFC As String = row("RFC").ToString()
                        Dim rowsUUID As DataRow() = UUIDs.Select($"[RFC] = '{valueOfRFC}'")
                        If rowsUUID.Count > 0 Then
                            ' Switches the connection before any lookup for this RFC. An
                            ' unconfigured RFC throws, which stops the whole load and skips
                            ' SETDATASOURCE.
                            ChangeConfig99ConnectionByRFC(valueOfRFC)
                            ' The cache lasts only for one RFC group and stores only non-blank
                            ' emails, so an issuer with no email is looked up again for each of
                            ' its UUIDs.
                            Dim _Dic_SupplierEmail As New Dictionary(Of String, String)
                            Dim _FacturasCancelacion_BAL As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL()
                            Dim _Supplier_Bal As New CLS_SupplierBAL()
                            Dim _Supplier_Info As CLS_SupplierInfo
                            For Each uuidRow In rowsUUID
                                Dim uuid As String = uuidRow.Item("UUID").ToString()
                                Dim solicitudCancelInfo As New CLS_FacturasCancelacion_Info()

                                'obtener Info de la facura cancelada 
                                solicitudCancelInfo = _FacturasCancelacion_BAL.GetSupplierCancellationRequest(uuid)
                                'buscar Email si  existe en DB ebook_c1_99
                                If solicitudCancelInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(solicitudCancelInfo.RFCEmisor) Then
                                    If _Dic_SupplierEmail.ContainsKey(solicitudCancelInfo.RFCEmisor) Then
                                        solicitudCancelInfo.EmailEmisor = _Dic_SupplierEmail(solicitudCancelInfo.RFCEmisor)
                                    Else
                                        _Supplier_Info = _Supplier_Bal.GetEntityObjectByRfc(solicitudCancelInfo.RFCEmisor)

                                        If _Supplier_Info IsNot Nothing Then
                                            If Not String.IsNullOrWhiteSpace(_Supplier_Info.Email) Then
                                                _Dic_SupplierEmail.Add(solicitudCancelInfo.RFCEmisor, _Supplier_Info.Email)
                                                solicitudCancelInfo.EmailEmisor = _Dic_SupplierEmail(solicitudCancelInfo.RFCEmisor)
                                            End If
                                        End If
                                    End If
                                    ' Rows are added before the table is bound to the grid.
                                    Dim newRow As DataRow = dtSolicitudes.NewRow()
                                    newRow("NUM_DOC") = solicitudCancelInfo.Id
                                    newRow("RFCEmisor") = solicitudCancelInfo.RFCEmisor
                                    newRow("RFCReceptor") = solicitudCancelInfo.RFCReceptor
                                    newRow("UUID") = solicitudCancelInfo.UUID
                                    newRow("FechaSolicitud") = solicitudCancelInfo.FechaSolicitudcancelacion
                                    newRow("EmisorRazonSocial") = solicitudCancelInfo.EmisorRazonSocial
                                    newRow("ReceptorRazonSocial") = solicitudCancelInfo.ReceptorRazonSocial
                                    newRow("FechaEmision") = solicitudCancelInfo.FechaEmision
                                    newRow("Total") = solicitudCancelInfo.Total
                                    newRow("EstatusCancelacion") = solicitudCancelInfo.EstatusCancelacion
                                    newRow("EmailEmisor") = solicitudCancelInfo.EmailEmisor
                                    newRow("MotivoCancelacion") = solicitudCancelInfo.MotivoCancelacion
                                    dtSolicitudes.Rows.Add(newRow)


                                End If
                            Next
                        End If
                    Next

                    ' SETDATASOURCE comes before FINISHED so the grid is bound before the splash
                    ' closes and the form is re-enabled.
                    Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "SETDATASOURCE", .Obj = dtSolicitudes})
                    Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})

                Catch ex As Exception
                    Callback.FireEvent(New LORVAVEX.PROCNASA.BackgroundTask.CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = $"LoadSolicitudes: {ex.Message}"})
                End Try
            End Sub)
    End Function

    ''' <summary>
    ''' Any error is swallowed, so a failure partway through leaves some controls in their previous
    ''' state.
    ''' </summary>
    Private Sub EnableButtons(enabled As Boolean)
        Try
            For Each page As DevExpress.XtraBars.Ribbon.RibbonPage In Me.Ribbon.Pages
                For Each group As DevExpress.XtraBars.Ribbon.RibbonPageGroup In page.Groups
                    group.Enabled = enabled
                Next
            Next

            SuppliersComboBoxEdit.Enabled = enabled
            DefaultReasonCheckEdit.Enabled = enabled
            ' While the default reason is checked, the reason box stays disabled even when enabled
            ' is True.
            MotivoTextBox.Enabled = If(enabled = True AndAlso DefaultReasonCheckEdit.Checked = True, False, enabled)
            CorreosProveedoresTextEdit.Enabled = If(SuppliersComboBoxEdit.SelectedItem IsNot Nothing AndAlso SuppliersComboBoxEdit.SelectedItem.ToString() = "TODOS", False, enabled)
            EmailTextEdit.Enabled = enabled
            AplicarSimpleButton.Enabled = enabled

        Catch
        End Try
    End Sub


    Private Sub ResetControls()
        DefaultReasonCheckEdit.Checked = False
        DefaultReasonLayoutControlItem.Visibility = DevExpress.XtraLayout.Utils.LayoutVisibility.Never
        MotivoTextBox.Enabled = True
        CorreosProveedoresTextEdit.Enabled = True
        MotivoTextBox.Text = String.Empty
        EmailTextEdit.Text = String.Empty
        CorreosProveedoresTextEdit.Text = String.Empty
    End Sub

    ''' <summary>
    ''' The error text depends on the project count. With more than one project, the RFC is missing
    ''' from the configuration. With one or none, the invoice belongs to a different company.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim projectConfigInfo As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        If projectConfigInfo Is Nothing Then
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception($"No se encuentra el proyecto configurado con el RFC: {RFC}, revisar el XML de configuración del monitor.")
            Else
                Throw New Exception($"El comprobante con el RFCReceptor: {RFC} no corresponde a la compañia configurada.")
            End If
        Else
            'CAMBIAMOS LA CONEXION DE C1_99 PARA HACER CONSULTA
            ChangeConfig99Connection(projectConfigInfo.ProjectId)
        End If
    End Sub

#Region "Metodos de validacion"

    ''' <summary>
    ''' Returns True when a row is missing its reason, which is the reverse of what a passing check
    ''' usually means. The isnull treats DBNull and empty text alike, and a reason made only of
    ''' spaces counts as present.
    ''' </summary>
    Private Function VerifyMotives() As Boolean
        Dim rowsFiltrados = dtSolicitudes.Select(String.Format("isnull([{0}],'') = ''", "MotivoCancelacion"))
        If rowsFiltrados IsNot Nothing AndAlso rowsFiltrados.Count > 0 Then
            Return True
        End If
        Return False
    End Function

#End Region

#End Region


    ''' <summary>
    ''' Runs after Load, so Callback, LoadingSplash and dtSolicitudes already exist when loading
    ''' starts.
    ''' </summary>
    Private Async Sub CancellationResponseForm_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            EnableButtons(False)
            Await ObtenerSolicitudes()
        Catch ex As Exception
            LoadingSplash.Hide()
            MessageBox.Show($"xCNP140011_Shown:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            EnableButtons(True)
            LoadingSplash.Hide()
        End Try
    End Sub

    ''' <summary>
    ''' Sends every row to ReponderSolicitudesCancelacion, but only after each row has a reason.
    ''' </summary>
    Private Async Sub AceptarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AceptarBarButtonItem.ItemClick

        If bEnableEvents = True Then
            bEnableEvents = False
            Try
                EnableButtons(False)
                Dim defaultEmail As String = EmailTextEdit.Text
                Dim defaultSupplierReason As String = MotivoTextBox.Text

                If VerifyMotives() = True Then
                    MessageBox.Show("Por favor ingrese el motivo de cancelación de cada una de las solicitudes.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' Exit Sub still runs the Finally block, which restores bEnableEvents and the
                    ' buttons.
                    Exit Sub
                Else
                    ' Each row's CorreoInterno is blanked and DBNull issuer emails become empty
                    ' strings before the table is handed over.
                    For Each row As DataRow In dtSolicitudes.Rows
                        row.Item("CorreoInterno") = String.Empty
                        If Convert.IsDBNull(row.Item("EmailEmisor")) Then
                            row.Item("EmailEmisor") = String.Empty
                        End If
                    Next
                End If

                ' Runs on a worker thread. Progress and per-row results come back through Callback
                ' as SHOWLOADING, SETMESSAGE and FINISHED.
                Await Task.Run(Sub() CancelacionBAL.ReponderSolicitudesCancelacion(Callback, dtSolicitudes, AceptarSolicitudes))

            Catch ex As Exception
                LoadingSplash.Hide()
                MessageBox.Show($"AceptarBarButtonItem_ItemClick:{ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                bEnableEvents = True
                EnableButtons(True)
            End Try

        End If

    End Sub
End Class
