' Implements the WinForms screen that lists CFDI invoices for cancellation in a DevExpress grid
' and reacts to its toolbar, selection, styling, timer and close events. Each toolbar handler
' checks and clears bEnableEvents and disables the buttons before working, then restores both in a
' Finally block, so one action cannot start while another runs. Grid lookups always use
' upper-cased column names, which the constructor enforces on the view's columns. Background work
' reports back through the callback wired in Load, which routes each step code to the splash
' screen, message boxes or direct edits of the bound DataRows.
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.Enumerator
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.MINETRA.WinForms.Common.Classes

Partial Public Class CancelacionCfdiForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region " Declaraciones "

    Private LoadedUuids As New Dictionary(Of String, List(Of String))

    'Constructor de los hilos en segundo plano
    Private CancelacionBAL As New CLS_CancelacionCFDI

    Private WaitTime As Integer = 60000

    Private max_hours_without_consult As Integer = 24
    Private show_message_time_without_consult As Boolean = True

#End Region

#Region " Propiedades "

    ''' <summary>
    ''' Reads and writes the _ProcessAuto backing field directly, with no side effects.
    ''' </summary>
    Public Property ProcessAuto As Boolean
        Get
            Return _ProcessAuto
        End Get
        Set(ByVal value As Boolean)
            _ProcessAuto = value
        End Set
    End Property

#End Region

#Region " Contructores "

    ''' <summary>
    ''' Every lookup in this form passes names through ToUpper, so column and summary field names
    ''' are upper-cased and trimmed here to keep the bindings matching; PreviewFieldName is
    ''' upper-cased but not trimmed.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Dim column As DevExpress.XtraGrid.Columns.GridColumn, summary As DevExpress.XtraGrid.GridColumnSummaryItem
        For Each column In FacturasGridView.Columns
            column.FieldName = column.FieldName.ToUpper.Trim
            For Each summary In column.Summary
                summary.FieldName = summary.FieldName.ToUpper.Trim
            Next
        Next
        FacturasGridView.PreviewFieldName = FacturasGridView.PreviewFieldName.ToUpper
    End Sub

#End Region

#Region " Load "

    ''' <summary>
    ''' Creates the splash and the background callback used by the handlers and leaves the toolbar
    ''' disabled when loading ends.
    ''' </summary>
    Private Sub CancelacionCfdiForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.FormNameBarStaticItem.Caption = Me.Name
        Me.ImageSplash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Default, DevExpress.Utils.HorzAlignment.Center)
        Me.Callback = New CLS_BackgroundCallBack()
        ' Without this handler, background progress, row updates and finish messages would never
        ' reach the form.
        AddHandler Me.Callback.GralCallBack, AddressOf callback_GralCallBack
        Me.EnableButtons(False)
    End Sub

#End Region

#Region " Toolbar Buttons "

    ''' <summary>
    ''' Shows the cancellation acknowledgement XML of exactly one selected invoice.
    ''' </summary>
    Private Sub VerAcuseXmlBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles VerAcuseXmlBarButtonItem.ItemClick

        ' Re-entrancy guard shared with the other toolbar handlers.
        If Not Me.bEnableEvents Then Exit Sub
        Me.bEnableEvents = False
        Me.EnableButtons(False)
        Try
            Me.ImageSplash.Show("Espere un momento", "Cargando Acuse Xml...")
            MyBase.SetProgramMessage("Cargando Acuse Xml")
            Dim selectedRows As New List(Of Integer)

            For Each selectedRow As Integer In Me.FacturasGridView.GetSelectedRows()
                ' Group header rows are skipped, so selecting only a group counts as no selection.
                If Me.FacturasGridView.IsGroupRow(selectedRow) Then Continue For
                selectedRows.Add(selectedRow)
            Next

            If selectedRows.Count <= 0 Then
                Me.ImageSplash.Hide()
                MessageBox.Show("No se ha seleccionado ninguna factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Exit Sub inside Try still runs Finally, which hides the splash and re-enables
                ' events and buttons.
                Exit Sub
            End If

            If selectedRows.Count > 1 Then
                Me.ImageSplash.Hide()
                MessageBox.Show("Debe seleccionar solo una factura para visualizar el acuse de cancelación", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            'Obtenemos el registro seleccionado
            Dim rowHandle As Integer = selectedRows(0), rfcReceptor As String, uuid As String, comprobanteId As Integer
            rfcReceptor = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "RFCReceptor".ToUpper))
            uuid = CStr(Me.FacturasGridView.GetRowCellValue(rowHandle, "UUID".ToUpper))
            comprobanteId = CInt(Me.FacturasGridView.GetRowCellValue(rowHandle, "ComprobanteBookId".ToUpper))

            ' Runs before the configuration is loaded and the acknowledgement is fetched, so both
            ' use the connection chosen for this row's RFCReceptor.
            Me.ChangeConfig99ConnectionByRFC(rfcReceptor)

            Dim genBal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL
            Dim configInfo = genBal.LoadGeneralConfiguracion()
            Dim acuse As String = GetAcuseCancelado(New Dictionary(Of eCFDModules, Integer) From {
                                                        {eCFDModules.Guardata, configInfo.IdGuardataProject}
                                                    }, uuid, comprobanteId, eCFDModules.AuditaNet, True)

            Me.ImageSplash.Hide()
            ' The fetched XML is handed to the viewer form as the CFDXML of a new comprobante
            ' object and shown modally.
            Dim archivo As Form = New LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.xFEC750010(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo With {.CFDXML = acuse})
            archivo.StartPosition = FormStartPosition.CenterParent
            archivo.ShowDialog()
        Catch ex As Exception
            Me.ImageSplash.Hide()
            MessageBox.Show(String.Format("VerAcuseXmlBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.ImageSplash.Hide()
            ' The selection is cleared after every attempt, successful or not, so the next view
            ' starts from an empty selection.
            If Me.FacturasGridView.GetSelectedRows.Count > 0 Then
                Me.FacturasGridView.ClearSelection()
            End If
            MyBase.SetProgramMessage(String.Empty)
            Me.bEnableEvents = True
            Me.EnableButtons(True)
        End Try
    End Sub

    ''' <summary>
    ''' Colours each data row: salmon when serie and folio are both blank or there is no request
    ''' date, yellow when a cancellation is still in process 48 hours or more after its request.
    ''' </summary>
    Private Sub FacturasGridView_RowStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowStyleEventArgs) Handles FacturasGridView.RowStyle
        Try
            Dim row As DataRowView = FacturasGridView.GetRow(e.RowHandle)
            If row Is Nothing OrElse FacturasGridView.IsGroupRow(e.RowHandle) Then Exit Sub

            Dim serieFolio As String = row.Row("FolioSerie".ToUpper).ToString()
            Dim folio As String = row.Row("FolioNumber".ToUpper).ToString()
            Dim fechaSolicitud As String = row.Row("FechaSolicitudCancelacion".ToUpper).ToString()

            Dim estatusCancelacion As CLS_ComprobanteInfo.eEstatusCancelacion
            ' When the status is DBNull the variable keeps the enum's default value.
            If Not IsDBNull(row.Row("EstatusCancelacion".ToUpper)) Then
                estatusCancelacion = CType(row.Row("EstatusCancelacion".ToUpper), CLS_ComprobanteInfo.eEstatusCancelacion)
            End If

            If (String.IsNullOrWhiteSpace(serieFolio) AndAlso String.IsNullOrWhiteSpace(folio)) OrElse String.IsNullOrWhiteSpace(fechaSolicitud) Then
                e.Appearance.BackColor = System.Drawing.Color.Salmon
                e.Appearance.BackColor2 = System.Drawing.Color.SeaShell
            End If

            ' Runs after the salmon check, so a row matching both ends up yellow; e.g. a request
            ' at 10:00 on one day turns yellow at 10:00 two days later.
            If estatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso AndAlso Not String.IsNullOrWhiteSpace(fechaSolicitud) Then
                Dim fechaSolicitudCancelacion As Date = Convert.ToDateTime(fechaSolicitud)
                If Now - fechaSolicitudCancelacion >= New TimeSpan(48, 0, 0) Then
                    e.Appearance.BackColor = System.Drawing.Color.Yellow
                    e.Appearance.BackColor2 = System.Drawing.Color.LightYellow
                    ' Only fills MENSAJE when it is empty, so a message written by the background
                    ' process is not overwritten.
                    If String.IsNullOrWhiteSpace(Me.FacturasGridView.GetRowCellValue(e.RowHandle, "MENSAJE").ToString()) Then
                        Me.FacturasGridView.SetRowCellValue(e.RowHandle, "MENSAJE", "Ya pasaron más de 48 horas sin responder.")
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any failure on a row is only written to the console, so painting the grid continues.
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Private Sub BuscarBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BuscarBarButtonItem.ItemClick
        If FacturasGridView.IsFindPanelVisible Then
            FacturasGridView.HideFindPanel()
        Else
            FacturasGridView.ShowFindPanel()
        End If
    End Sub

#End Region

#Region " Desarrollo Grid "

    ''' <summary>
    ''' Validates each newly selected invoice against its stored record and unselects it when the
    ''' record is missing or incomplete.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles FacturasGridView.SelectionChanged
        Try
            ' UnselectRow below raises this event again with Remove, which this check ignores, so
            ' validation does not loop.
            If e.Action = ComponentModel.CollectionChangeAction.Remove Then
                Exit Sub
            End If
            If e.Action = ComponentModel.CollectionChangeAction.Refresh Then
                Exit Sub
            End If
            ' Negative handles, such as group rows, are not validated.
            If e.ControllerRow >= 0 Then
                Dim rfcReceptor = CType(FacturasGridView.GetRowCellValue(e.ControllerRow, "RFCReceptor".ToUpper), String)
                ' Switches the connection before the lookup by NUM_DOC, so the record is searched
                ' for this row's receiver.
                ChangeConfig99ConnectionByRFC(rfcReceptor)
                Dim comp As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetEntityObject(FacturasGridView.GetRowCellValue(e.ControllerRow, "NUM_DOC".ToUpper))
                If comp Is Nothing Then
                    MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    FacturasGridView.UnselectRow(e.ControllerRow)
                    Exit Sub
                End If

                ' Only RFCEmisor, RFCReceptor and UUID are checked here.
                If String.IsNullOrWhiteSpace(comp.RFCEmisor) OrElse
                    String.IsNullOrWhiteSpace(comp.RFCReceptor) OrElse
                    String.IsNullOrWhiteSpace(comp.UUID) Then

                    MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    FacturasGridView.UnselectRow(e.ControllerRow)
                    Exit Sub

                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("FacturasGridView_SelectionChanged: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

#Region " Exportar a Excel "

    ''' <summary>
    ''' Exports the bound grid to Excel and opens the file, doing nothing when the grid has no rows
    ''' or no data source.
    ''' </summary>
    Private Sub ExportarExcelBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExportarExcelBarButtonItem.ItemClick

        If Me.bEnableEvents Then

            Me.bEnableEvents = False
            Me.EnableButtons(False)
            Try
                If Me.FacturasGridView IsNot Nothing AndAlso Me.FacturasGridView.RowCount > 0 AndAlso Me.FacturasGridControl IsNot Nothing AndAlso Me.FacturasGridControl.DataSource IsNot Nothing Then
                    CLS_Excel.ExportAndOpenExcelFile(Me.FacturasGridControl)
                End If

            Catch ex As Exception
                MessageBox.Show(String.Format("ExportarExcelBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                Me.bEnableEvents = True
                Me.EnableButtons(True)
            End Try

        End If

    End Sub

#End Region

#Region " Form Closing "

    ''' <summary>
    ''' Saves the grid layout under the form's Name; any failure is swallowed so the form always
    ''' closes.
    ''' </summary>
    Private Sub CancelacionCfdiForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            Dim layout As New CLS_xtraGridControl
            layout.SaveDevexpressLayout(Me.Name, GridLayoutType.General, Me.FacturasGridView)
        Catch
        End Try

    End Sub

#End Region

#Region " Documents Support "

    ''' <summary>
    ''' Opens the documentation form for the UUID of the selected row, reporting any error in a
    ''' message box.
    ''' </summary>
    Private Sub DocumentationSupportBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles DocumentationSupportBarButtonItem.ItemClick
        If Not Me.bEnableEvents Then Exit Sub

        Me.EnableButtons(False)
        Try
            ' Cleared inside Try so the Finally block always restores it.
            bEnableEvents = False

            Dim uuid As String = GetSelectedUUIDRow()

            ShowDocumentationForm(uuid)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.EnableButtons(True)
        End Try
    End Sub

#End Region

#Region " Auxiliares "

    ''' <summary>
    ''' Refreshes the TIEMPORESTANTE text of every in-process row with a request date, from the time
    ''' left until GetEstimatedExpirationDate of that date.
    ''' </summary>
    Private Sub TimerTick(sender As Object, e As EventArgs)
        'Se actualiza el intervalo 
        Try
            ' Raises the interval to WaitTime if it is lower, so later ticks come at WaitTime or
            ' slower.
            If Me.RefreshTimer.Interval < WaitTime Then
                Me.RefreshTimer.Interval = WaitTime
            End If

            Dim dt = TryCast(FacturasGridControl.DataSource, DataTable)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Batches the row edits so the view redraws once, at EndDataUpdate.
                FacturasGridView.BeginDataUpdate()
                For Each dr As DataRow In dt.Rows
                    ' A row whose status or date cannot be read, e.g. DBNull status failing CInt,
                    ' is skipped without stopping the loop.
                    Try
                        If CInt(dr("EstatusCancelacion".ToUpper)) = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso AndAlso Not IsDBNull(dr("FechaSolicitudCancelacion".ToUpper)) Then
                            Dim fechaSolicitudCancelacion As DateTime = dr("FechaSolicitudCancelacion".ToUpper)
                            Dim timeRemaining As TimeSpan = GetEstimatedExpirationDate(fechaSolicitudCancelacion) - Now
                            Dim time_remaining As String = ""
                            ' Days come from the whole span while hours and minutes are the span's
                            ' components; e.g. 1 day 3 h 5 min gives "1 día, 3 horas, 5 minutos",
                            ' and exactly 2 days gives "2 días".
                            Dim days = Convert.ToInt32(Math.Floor(timeRemaining.TotalDays))
                            Dim hours = Convert.ToInt32(Math.Floor(CDec(timeRemaining.Hours)))
                            Dim minutes = Convert.ToInt32(Math.Floor(CDec(timeRemaining.Minutes)))
                            ' Zero or negative time left shows "Por vencer"; under a minute but
                            ' positive leaves the text empty, since days, hours and minutes are
                            ' all 0.
                            If timeRemaining.TotalMinutes <= 0 Then
                                time_remaining = "Por vencer"
                            Else
                                If days > 0 Then
                                    time_remaining += String.Format("{0} día{1}", days, If(days > 1, "s", ""))
                                End If
                                If hours > 0 Then
                                    If Not String.IsNullOrWhiteSpace(time_remaining) Then
                                        time_remaining += ", "
                                    End If
                                    time_remaining += String.Format("{0} hora{1}", hours, If(hours > 1, "s", ""))
                                End If
                                If minutes > 0 Then
                                    If Not String.IsNullOrWhiteSpace(time_remaining) Then
                                        time_remaining += ", "
                                    End If
                                    time_remaining += String.Format("{0} minuto{1}", minutes, If(minutes > 1, "s", ""))
                                End If
                            End If
                            dr("TIEMPORESTANTE") = time_remaining
                        End If

                    Catch
                    End Try
                Next
                FacturasGridView.EndDataUpdate()
            End If
        Catch
        End Try

    End Sub

#End Region

#Region " Callbacks CallBack "

    ''' <summary>
    ''' Dispatches on StepCustom; unknown step codes are ignored.
    ''' </summary>
    Private Sub callback_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case "CANCEL"
                    MessageBox.Show("Proceso cancelado por el usuario.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Case "SHOWLOADING"
                    ' Blocks the toolbar handlers until HIDELOADING sets the flag back.
                    Me.bEnableEvents = False
                    Me.ImageSplash.Show("Espere un momento", "procesando...")
                Case "HIDELOADING"
                    Me.ImageSplash.Hide()
                    Me.bEnableEvents = True
                Case "PROGRESS"
                    If Not String.IsNullOrWhiteSpace(e.Response.MssgGral) Then
                        Me.ImageSplash.SetCaption(e.Response.MssgGral)
                    End If
                    Me.ImageSplash.SetDescription(e.Response.MssgDet)
                ' Edits the bound DataRow directly, so the grid shows the new message without
                ' reloading.
                Case "SETROWMESSAGE"
                    Dim drow As DataRow = TryCast(e.Response.Obj, DataRow)
                    If drow Is Nothing Then Exit Select
                    drow("MENSAJE") = e.Response.StrValue
                Case "UPDATEROW"
                    Dim drow As DataRow = TryCast(e.Response.Obj, DataRow)
                    ' Exit Sub here has the same effect as Exit Select, since nothing follows the
                    ' Select.
                    If drow Is Nothing Then Exit Sub


                    ' The numeric status and its text from GetEstatusCancelacion are written
                    ' together so ESTATUS and EstatusCancelacion stay in step.
                    drow("EstatusCancelacion".ToUpper) = e.Response.IntValue
                    drow("MENSAJE") = e.Response.StrValue
                    drow("ESTATUS") = CLS_CancelacionCFDI.GetEstatusCancelacion(e.Response.IntValue)
                ' Shows the EnProduccion column and makes it the outermost grouping level.
                Case "SHOWCOLUMN"
                    EnProduccionGridColumn.Visible = True
                    EnProduccionGridColumn.Group()
                    EnProduccionGridColumn.GroupIndex = 0

                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select

        Catch ex As Exception
            ' Errors in handling a step are shown as a warning instead of propagating.
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

#End Region

End Class
