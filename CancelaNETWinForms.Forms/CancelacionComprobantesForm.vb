' Lets the user load a list of CFDI receipts, either from an Excel sheet or from the business
' layer's pending list, validate each row, and send the selected valid rows to a background
' cancellation thread. The loaded rows are kept in dtDataSource and bound to the grid. A single
' CLS_BackgroundCallBack starts and stops the worker thread. The worker reports back through
' CallbackResponse, which writes status and observations into those same DataRow objects. The
' bEnableEvents flag blocks re-entry while a handler runs. Load must run first, since it wires the
' callback and creates LoadingSplash, which later handlers use.
Imports System.ComponentModel
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.MINETRA.WinForms
Imports DevExpress.Data
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.Forms

Public Class CancelacionComprobantesForm

    ''' <summary>
    ''' Checks an RFC: three or four letters (A-Z, &amp; or Ñ), two digits, a month 01-12, a day
    ''' 01-31, two alphanumerics, then a digit or "A", which is 12 or 13 characters in total. It has
    ''' no anchors, so Regex.IsMatch succeeds when this sequence appears anywhere in the text.
    ''' </summary>
    Private Const RFCPattern As String = "[A-Z&Ñ]{3,4}[0-9]{2}(0[1-9]|1[012])(0[1-9]|[12][0-9]|3[01])[A-Z0-9]{2}[0-9A]"
    ''' <summary>
    ''' Checks a UUID in 8-4-4-4-12 hex groups, in upper or lower case. It is also unanchored, so
    ''' IsMatch only asks whether the pattern occurs somewhere in the value.
    ''' </summary>
    Private Const UUIDPattern As String = "[a-f0-9A-F]{8}-[a-f0-9A-F]{4}-[a-f0-9A-F]{4}-[a-f0-9A-F]{4}-[a-f0-9A-F]{12}"

    ''' <summary>
    ''' Holds the table currently shown in the grid. It is replaced on each load. The worker thread
    ''' receives DataRow references from it, and CallbackResponse later writes results back into
    ''' those rows.
    ''' </summary>
    Private dtDataSource As DataTable
    ''' <summary>
    ''' Lives for the whole form. Its ThreadToRun tells CancelarBarButtonItem whether to start a new
    ''' run or offer to stop the current one.
    ''' </summary>
    Private Callback As New CLS_BackgroundCallBack
    ''' <summary>
    ''' Is created in Load and used by the Excel loader's Finally block and by the callback, so it
    ''' is Nothing until the form has loaded.
    ''' </summary>
    Private LoadingSplash As CTRL_LoadingSplash


#Region "Form Events"

    Private Sub CancelacionComprobantesForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormNameBarStaticItem.Caption = Me.Name
        ' Is subscribed once per Load. Every worker report reaches CallbackResponse through this
        ' handler.
        AddHandler Callback.GralCallBack, AddressOf CallbackResponse
        LoadingSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Wait_Cursor, DevExpress.Utils.HorzAlignment.Default)
    End Sub

#End Region

#Region "Control Events"

    Private Sub CargarExcelBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles CargarExcelBarButtonItem.ItemClick
        ' Acts as a re-entry guard: the flag is cleared for the whole handler and restored in
        ' Finally, so a second click during loading is ignored.
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Dim MainSplash As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), False, False)
        Try
            Dim OpenFile As New OpenFileDialog() With {
            .Filter = "Excel | *.xls;*.xlsx"
        }

            If OpenFile.ShowDialog() = DialogResult.OK Then
                MainSplash.ShowWaitForm()
                MainSplash.SetWaitFormCaption("Espere un momento")
                MainSplash.SetWaitFormDescription("Cargando archivo de Excel...")
                ' Only the first sheet's table is used, and nothing changes when the workbook
                ' returns no tables.
                Dim ds = CLS_Excel.GetExcelDataSet(OpenFile.FileName)
                If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
                    dtDataSource = ds.Tables(0)

                    ' Columns are added only when missing, so values already present in the sheet
                    ' are kept. Cancelado and IsValid are Boolean; the others take the default
                    ' column type. These are the columns that validation and ROWUPDATE write into.
                    If Not dtDataSource.Columns.Contains("Cancelado") Then dtDataSource.Columns.Add("Cancelado", GetType(Boolean))
                    If Not dtDataSource.Columns.Contains("Estatus") Then dtDataSource.Columns.Add("Estatus")
                    If Not dtDataSource.Columns.Contains("EsCancelable") Then dtDataSource.Columns.Add("EsCancelable")
                    If Not dtDataSource.Columns.Contains("EstatusCancelacion") Then dtDataSource.Columns.Add("EstatusCancelacion")
                    If Not dtDataSource.Columns.Contains("Observaciones") Then dtDataSource.Columns.Add("Observaciones")
                    If Not dtDataSource.Columns.Contains("IsValid") Then dtDataSource.Columns.Add("IsValid", GetType(Boolean))
                    If Not dtDataSource.Columns.Contains("FolioSustitucion") Then dtDataSource.Columns.Add("FolioSustitucion")

                    'Validaciones
                    DataGridControl.DataSource = AttachValidationMessagesToTable(dtDataSource)

                    ' The wait form is closed before CheckFields, so it is no longer showing when
                    ' CheckFields displays a message about a missing column.
                    If MainSplash.IsSplashFormVisible Then
                        MainSplash.CloseWaitForm()
                    End If
                    CheckFields()
                End If
            End If
        Catch ex As Exception
            If MainSplash.IsSplashFormVisible Then
                MainSplash.CloseWaitForm()
            End If
            MessageBox.Show(String.Format("CargarExcelBarButtonItem_ItemClick: {0}", ex.Message),
            "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Each close is guarded by IsSplashFormVisible, so the Catch and Finally blocks can
            ' both run without closing the wait form twice.
            LoadingSplash.Hide()
            If MainSplash.IsSplashFormVisible Then
                MainSplash.CloseWaitForm()
            End If
            MainSplash.Dispose()
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    Private Sub CargarPendientesBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles CargarPendientesBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor
        Dim MainSplash As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), False, False)
        Try
            MainSplash.ShowWaitForm()
            MainSplash.SetWaitFormCaption("Espere un momento")
            MainSplash.SetWaitFormDescription("Cargando archivo vigentes...")
            Dim oComprobacionesBAL As New CLS_ComprobantesACancelar_BAL()
            ' Rows from GetVigentes are bound as returned. Unlike the Excel path, no per-row
            ' validation is run here.
            dtDataSource = oComprobacionesBAL.GetVigentes()
            DataGridControl.DataSource = dtDataSource
            ' Its return value is not used here. It only warns about missing columns, and "Carga
            ' completa." is shown afterwards either way.
            CheckFields()
            If MainSplash.IsSplashFormVisible Then
                MainSplash.CloseWaitForm()
            End If

            MessageBox.Show("Carga completa.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            If MainSplash.IsSplashFormVisible Then
                MainSplash.CloseWaitForm()
            End If
            MessageBox.Show(String.Format("CargarVigentesBarButtonItem_ItemClick: {0}", ex.Message),
            "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If MainSplash.IsSplashFormVisible Then
                MainSplash.CloseWaitForm()
            End If
            MainSplash.Dispose()
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Sub

    ''' <summary>
    ''' The same button either starts a cancellation run or, while the worker thread is alive,
    ''' offers to stop it. Its caption and image are switched here and restored by CallbackResponse.
    ''' </summary>
    Private Sub CancelarBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles CancelarBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub
        bEnableEvents = False
        Try

            'Validar el callback y ver si se detiene el thread
            If Not Callback.ThreadToRun Is Nothing AndAlso Callback.ThreadToRun.IsAlive Then
                ' Asks only if no cancel is already pending. IsAlive is checked again after the
                ' dialog because the thread may have ended while the prompt was open.
                If Not Callback.CancellationPending AndAlso MessageBox.Show("¿Detener el proceso de cancelación?", "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
                    If Callback.ThreadToRun.IsAlive Then
                        ' Only requests the stop. Controls and the caption are reset later, when
                        ' the worker reports CANCELLED.
                        Callback.CancelTask()
                        ProgramMessageBarStaticItem.Caption = "La cancelación está en proceso..."
                    Else
                        MessageBox.Show("El proceso ha finalizado o no se encuentra en ejecución.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ProgramMessageBarStaticItem.Caption = String.Empty
                    End If
                End If
                Exit Sub
            End If

            ' Stops before any selection work if the table is missing or lacks a required column.
            If Not CheckFields() Then Exit Sub
            Dim SelectedRowsList As New List(Of Integer)()

            ' Group rows in a grouped grid come back as row handles too, so they are filtered out.
            ' Only the count matters here; the DataRows are gathered again below, after
            ' confirmation.
            For Each introw In DataGridView.GetSelectedRows()
                If Not DataGridView.IsGroupRow(introw) Then
                    SelectedRowsList.Add(introw)
                End If
            Next

            Dim sMensajeConfirmacion As String = String.Empty

            If SelectedRowsList.Count <= 0 Then
                MessageBox.Show("No ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            ElseIf SelectedRowsList.Count = 1 Then
                ' With exactly one row, the confirmation names its Serie and Folio. With several,
                ' it only gives the count.
                sMensajeConfirmacion = String.Format("¿Iniciar proceso de cancelación/consulta del comprobante [Serie: {0}] [Folio: {1}]? Este proceso puede consumir Folios.",
                                                     DataGridView.GetRowCellValue(SelectedRowsList(0), "Serie"),
                                                     DataGridView.GetRowCellValue(SelectedRowsList(0), "Folio"))
            Else
                sMensajeConfirmacion = String.Format("Ha seleccionado {0} comprobantes. ¿Iniciar proceso de cancelación/consulta de todos los comprobantes seleccionados? Este proceso puede consumir Folios.", SelectedRowsList.Count)
            End If

            If MessageBox.Show(sMensajeConfirmacion, "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then

                'Crear Thread con el proceso de cancelación
                Dim SelectedRows As New List(Of DataRow)()
                Dim Motive As String = Nothing
                Dim Uuid As String = Nothing

                For Each introw In DataGridView.GetSelectedRows()
                    If Not DataGridView.IsGroupRow(introw) Then
                        ' Takes the underlying DataRow, not the view row, so the worker and
                        ' ROWUPDATE act on the same object that is bound to the grid.
                        Dim oSelectedRow = CType(DataGridView.GetRow(introw), System.Data.DataRowView)
                        SelectedRows.Add(oSelectedRow.Row)
                    End If
                Next

                ' Motive and Uuid stay Nothing unless some selected row has no MotivoSAT. In that
                ' case they are captured once in the dialog and passed to CancelacionMasiva with
                ' all the rows.
                If HasAnyRowWithoutACancellationMotive(SelectedRows) Then
                    sMensajeConfirmacion = "Uno o mas comprobantes no tiene especificado el motivo de cancelación, ¿Desea capturarlo el motivo que aplicara para todos los comprobantes ahora?, de presionar No se detendrá el proceso actual."
                    If MessageBox.Show(sMensajeConfirmacion, "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Information) <> DialogResult.Yes Then
                        Exit Sub
                    End If
                    Using form = New xFEC830010()
                        ' Anything other than OK, including closing the dialog, aborts the run
                        ' before any control is disabled.
                        If form.ShowDialog() <> DialogResult.OK Then
                            MessageBox.Show("Proceso de cancelación de comprobante cancelado por el usuario", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Exit Sub
                        End If
                        Motive = form.MotivoCancelacion
                        Uuid = form.UUID
                    End Using
                End If

                ' The load buttons are disabled so dtDataSource cannot be replaced while the
                ' worker still writes into rows of the current table. EnableControls in
                ' CallbackResponse turns them back on.
                DisableControls()
                ProgressBarControl1.EditValue = 0
                CancelarBarButtonItem.LargeImageIndex = 1
                CancelarBarButtonItem.Caption = "Detener proceso"
                Dim Business As New CLS_ComprobantesACancelar_BAL()
                ' The lambda captures SelectedRows, Motive and Uuid. The call returns once the
                ' thread is handed over, and Finally then re-enables events while the worker keeps
                ' running.
                Callback.RunMethod(New Threading.Thread(Sub() Business.CancelacionMasiva(SelectedRows, Callback, Motive, Uuid)))

            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("CancelarBarButtonItem_ItemClick: {0}", ex.Message),
            "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            bEnableEvents = True
        End Try
    End Sub

    Private Function HasAnyRowWithoutACancellationMotive(SelectedRowsList As List(Of DataRow)) As Boolean
        ' Returns True as soon as any row has a MotivoSAT that is null or empty. An empty list
        ' gives False.
        Return SelectedRowsList.Any(Function(x) IsDBNull(x.Field(Of String)("MotivoSAT")) OrElse String.IsNullOrEmpty(x.Field(Of String)("MotivoSAT")))
    End Function

#End Region

#Region "Funciones"

    Private Sub DisableControls()
        CargarExcelBarButtonItem.Enabled = False
        CargarPendientesBarButtonItem.Enabled = False
    End Sub

    Private Sub EnableControls()
        CargarExcelBarButtonItem.Enabled = True
        CargarPendientesBarButtonItem.Enabled = True
    End Sub

    ''' <summary>
    ''' Checks the required columns in a fixed order and reports only the first one missing, so a
    ''' table lacking both Serie and UUID shows only the Serie message. MotivoSAT and
    ''' FolioSustitucion are not checked here.
    ''' </summary>
    Private Function CheckFields() As Boolean

        If dtDataSource Is Nothing Then
            MessageBox.Show("No se ha cargado correctamente la información.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf Not dtDataSource.Columns.Contains("FechaEmision") Then
            MessageBox.Show("La columna <FechaEmision> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf Not dtDataSource.Columns.Contains("FechaTimbrado") Then
            MessageBox.Show("La columna <FechaTimbrado> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf Not dtDataSource.Columns.Contains("Serie") Then
            MessageBox.Show("La columna <Serie> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf Not dtDataSource.Columns.Contains("Folio") Then
            MessageBox.Show("La columna <Folio> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf Not dtDataSource.Columns.Contains("RFCEmisor") Then
            MessageBox.Show("La columna <RFCEmisor> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf Not dtDataSource.Columns.Contains("RFCReceptor") Then
            MessageBox.Show("La columna <RFCReceptor> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf Not dtDataSource.Columns.Contains("UUID") Then
            MessageBox.Show("La columna <UUID> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        ElseIf Not dtDataSource.Columns.Contains("Total") Then
            MessageBox.Show("La columna <Total> es requerida.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        Return True
    End Function

#End Region

#Region "Background Support"

    ''' <summary>
    ''' Receives the worker's reports and chooses what to do from the StepCustom text. Unknown steps
    ''' are ignored, and any exception in this handler is shown in a message box rather than thrown.
    ''' </summary>
    Private Sub CallbackResponse(sender As Object, BackgroundResponse As CLS_BackgroundResponse)
        Try
            Select Case BackgroundResponse.Response.StepCustom
                Case "SHOWLOADING"
                    LoadingSplash.Show("Espere un momento", "Procesando...")
                Case "HIDELOADING"
                    LoadingSplash.Hide()
                    ' Re-enables events here as well, so hiding the loading screen also unblocks
                    ' the toolbar handlers.
                    bEnableEvents = True
                ' These three steps end a run. They share the reset of the progress bar, the
                ' button caption and image, and the load controls, then show a message that
                ' depends on which of the three arrived.
                Case "ERROR", "CANCELLED", "FINISHED"
                    ProgressBarControl1.EditValue = 100
                    CancelarBarButtonItem.LargeImageIndex = 0
                    CancelarBarButtonItem.Caption = "Iniciar proceso"
                    ProgramMessageBarStaticItem.Caption = String.Empty
                    EnableControls()
                    Select Case BackgroundResponse.Response.StepCustom
                        Case "ERROR"
                            MessageBox.Show(String.Format("El proceso terminó con error: {0}", BackgroundResponse.Response.MssgError), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Case "CANCELLED"
                            MessageBox.Show("El proceso fue cancelado.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Case "FINISHED"
                            MessageBox.Show("Proceso finalizado correctamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Select
                Case "PROGRESS"
                    ' Progress updates are dropped once a stop has been requested, so the bar does
                    ' not keep moving after the user asks to stop.
                    If Callback.CancellationPending Then Exit Sub
                    If Not String.IsNullOrWhiteSpace(BackgroundResponse.Response.MssgGral) Then
                        LoadingSplash.SetCaption(BackgroundResponse.Response.MssgGral)
                    End If
                    ' Obj holds a zero-based index and IntValue holds the total. For Obj = 4 and
                    ' IntValue = 10, the current item is 5 and the bar shows 5 * 100 / 10 = 50. VB
                    ' "/" is floating division, so 1 of 3 gives 33.33. A total of zero or less
                    ' skips the update.
                    Dim intCurrentIteration As Integer = CInt(BackgroundResponse.Response.Obj) + 1
                    Dim intTotalIterations = BackgroundResponse.Response.IntValue
                    If intTotalIterations > 0 Then
                        ProgressBarControl1.EditValue = (intCurrentIteration * 100) / intTotalIterations
                        ProgramMessageBarStaticItem.Caption = String.Format("Procesando {0} de {1}", intCurrentIteration, intTotalIterations)
                        LoadingSplash.SetDescription(ProgramMessageBarStaticItem.Caption)
                    End If
                Case "ROWUPDATE"
                    ' Expects a dictionary with the keys "ROW" and "ENTITY". A missing key throws
                    ' from the indexer and ends up in the Catch block; a wrong type or a null
                    ' value just skips the update.
                    Dim obj = TryCast(BackgroundResponse.Response.Obj, Dictionary(Of String, Object))
                    If obj Is Nothing Then Exit Select
                    Dim row = TryCast(obj("ROW"), DataRow)
                    Dim oComprobanteInfo = TryCast(obj("ENTITY"), CLS_ComprobantesACancelar_Info)
                    If row Is Nothing OrElse oComprobanteInfo Is Nothing Then Exit Select
                    ' Writes straight into the bound DataRow, so the grid shows the new status
                    ' without rebinding. IsValid and FolioSustitucion are left unchanged.
                    row("Cancelado") = oComprobanteInfo.Cancelado
                    row("Estatus") = oComprobanteInfo.Estatus
                    row("EsCancelable") = oComprobanteInfo.EsCancelable
                    row("EstatusCancelacion") = oComprobanteInfo.EstatusCancelacion
                    row("Observaciones") = oComprobanteInfo.Observaciones
                Case "ROWMESSAGE"
                    Dim row = TryCast(BackgroundResponse.Response.Obj, DataRow)
                    If row Is Nothing Then Exit Select
                    ' StrValue replaces whatever was in Observaciones, including any earlier
                    ' validation message.
                    row("Observaciones") = BackgroundResponse.Response.StrValue
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("CallbackResponse: {0}", ex.Message),
           "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

#Region "Grid"

    Private Sub DataGridView_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DataGridView.SelectionChanged
        Try
            ' Single-row additions check the controller row. Bulk selections check every selected
            ' data row.
            If e.Action = System.ComponentModel.CollectionChangeAction.Add Then
                If Not DataGridView.GetRowCellValue(e.ControllerRow, "IsValid") Then
                    DataGridView.UnselectRow(e.ControllerRow)
                End If
            ElseIf e.Action = System.ComponentModel.CollectionChangeAction.Refresh Then
                ' Refresh covers bulk selection such as select-all. Equals(..., False) unselects
                ' only rows whose IsValid is exactly False, so rows with a null IsValid stay
                ' selected.
                For Each introw In DataGridView.GetSelectedRows()
                    If Not DataGridView.IsGroupRow(introw) AndAlso Equals(DataGridView.GetRowCellValue(introw, "IsValid"), False) Then
                        DataGridView.UnselectRow(introw)
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills IsValid on every row in place and returns the same table. Observaciones is written
    ''' only when a row fails, so earlier text on valid rows is kept. A null or empty table is
    ''' returned unchanged.
    ''' </summary>
    Private Function AttachValidationMessagesToTable(dtDataSource As DataTable) As DataTable
        Try
            If dtDataSource IsNot Nothing AndAlso dtDataSource.Rows.Count > 0 Then
                For Each row As DataRow In dtDataSource.Rows
                    Dim sObservacion = GetValidationObservationsFromRow(row)
                    If String.IsNullOrEmpty(sObservacion) Then
                        'No hay observaciones
                        row("IsValid") = True
                    Else
                        'Si hay observaciones
                        row("IsValid") = False
                        row("Observaciones") = sObservacion
                    End If
                Next
            End If
            Return dtDataSource
        Catch ex As Exception
            ' Rethrows with the method name prefixed. The Excel loader then shows the message as
            ' "CargarExcelBarButtonItem_ItemClick: AttachValidationMessagesToTable: ...".
            Throw New Exception(String.Format("AttachValidationMessagesToTable: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns the first failing rule as a message, or an empty string when every rule passes. The
    ''' rules run in order: required values, then formats, then the motive catalogue, then the
    ''' FolioSustitucion rule.
    ''' </summary>
    Private Function GetValidationObservationsFromRow(row As DataRow) As String
        ' Assigning the function name sets the result for the case where no Return is reached, so
        ' a row that passes every check yields an empty string and counts as valid.
        GetValidationObservationsFromRow = String.Empty
        Try
            ' DBNull.ToString gives an empty string, so null cells count as missing as well as
            ' blank ones.
            If String.IsNullOrEmpty(row.Item("FechaEmision").ToString()) Then
                Return "Se requiere ingresar la fecha emision"
            ElseIf String.IsNullOrEmpty(row.Item("FechaTimbrado").ToString()) Then
                Return "Se requiere ingresar la fecha de timbrado"
            ElseIf String.IsNullOrEmpty(row.Item("RFCEmisor").ToString()) Then
                Return "Se requiere ingresar el RFC Emisor"
            ElseIf String.IsNullOrEmpty(row.Item("RFCReceptor").ToString()) Then
                Return "Se requiere ingresar el RFC Receptor"
            ElseIf String.IsNullOrEmpty(row.Item("UUID").ToString()) Then
                Return "Se requiere ingresar el UUID"
            ElseIf String.IsNullOrEmpty(row.Item("Total").ToString()) Then
                Return "Se requiere ingresar el Total"
            ElseIf String.IsNullOrEmpty(row.Item("MotivoSAT").ToString()) Then
                Return "Se requiere ingresar el Motivo de Cancelación"
            End If

            Dim dAux As Date
            ' Date.TryParse and Double.TryParse below use the current culture, so the accepted
            ' date and number formats depend on the machine's settings.
            If Not Date.TryParse(row.Item("FechaEmision").ToString(), dAux) Then Return "Fecha de emisión no valida."
            If Not Date.TryParse(row.Item("FechaTimbrado").ToString(), dAux) Then Return "Fecha de timbrado no valida."
            If Not System.Text.RegularExpressions.Regex.IsMatch(row.Item("RFCEmisor").ToString(), RFCPattern) Then Return "RFC Emisor no valido"
            If Not System.Text.RegularExpressions.Regex.IsMatch(row.Item("RFCReceptor").ToString(), RFCPattern) Then Return "RFC Receptor no valido"
            If Not System.Text.RegularExpressions.Regex.IsMatch(row.Item("UUID"), UUIDPattern) Then Return "UUID no valido"
            Dim dblAux As Double
            If Not Double.TryParse(row.Item("Total").ToString(), dblAux) Then Return "Total no valido"

            ' Whatever the business layer returns must be one of the four catalogue codes. Any
            ' other value, the empty string included, is echoed back in the message.
            Dim sMotivoCancelacion As String = CLS_ComprobantesACancelar_BAL.TryGetValidCancellationMotive(row.Item("MotivoSAT"))
            If Not {"01", "02", "03", "04"}.Contains(sMotivoCancelacion) Then Return $"Motivo de cancelación {sMotivoCancelacion} no se encuentra en el catalogo, favor de ingresar un valor de 01, 02, 03 o 04 para MotivoSAT"

            ' Motive "01" needs a non-empty FolioSustitucion, and any other motive must leave it
            ' blank. For example, "01" with an empty folio fails, and "02" with folio "X" fails. A
            ' folio made only of spaces passes both checks, because IsNullOrEmpty treats it as
            ' filled and IsNullOrWhiteSpace treats it as blank.
            If sMotivoCancelacion = "01" AndAlso String.IsNullOrEmpty(row.Item("FolioSustitucion").ToString()) Then
                Return "Se requiere ingresar el Folio de Sustitución"
            ElseIf sMotivoCancelacion <> "01" AndAlso Not String.IsNullOrWhiteSpace(row.Item("FolioSustitucion").ToString()) Then
                Return "El folio sustitución solo se requiere cuando la cancelación sea por motivo 01"
            End If

        Catch ex As Exception
            ' Wraps any failure, such as a missing MotivoSAT or FolioSustitucion column, with this
            ' method's name before passing it to AttachValidationMessagesToTable.
            Throw New Exception(String.Format("GetValidationObservationsFromRow: {0}", ex.Message))
        End Try
    End Function

#End Region

End Class
