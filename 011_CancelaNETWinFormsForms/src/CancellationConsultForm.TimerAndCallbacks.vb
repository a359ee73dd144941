' Drives the cancellation grid of this form: per-day text logging, opening documentation and
' pending-request dialogs for selected rows, a timer that keeps the remaining-time column current,
' and handling of the step codes sent by background tasks. A background response with code
' "SHOWFORM" binds a DataTable to FacturasGridControl. On its first run it starts RefreshTimer,
' whose ticks recompute TIEMPORESTANTE from ValidarDias. It also starts a UUID-loading thread when
' none is alive. State shared across these paths is the bEnableEvents guard, RefreshTimer and
' WaitTime, the two splash objects, and listOfRecordsWithEmptyFields, which decides whether the
' user is offered an auto-complete sync before the pending list reloads.
Imports System.IO
Imports CancelaNETWinForms.CertificatesSATWinForms.Forms
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.AppCode
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.eFacturas.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.eFacturas.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.eFacturas.Enums
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info
Imports LORVAVEX.MINETRA.Satelites.Seguridad.BusinessLayer
Imports DevExpress.XtraBars
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Common
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Seguridad.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.FacturaK
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports DevExpress.XtraSplashScreen
Imports System.Threading

Partial Public Class CancellationConsultForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region " Controls "

    ''' <summary>
    ''' The "SHOWCOLUMN" callback makes this column visible and groups the grid by it as the
    ''' outermost group.
    ''' </summary>
    Friend WithEvents EnProduccionGridColumn As DevExpress.XtraGrid.Columns.GridColumn

    ''' <summary>
    ''' Shown and hidden by the "SHOWLOADING" and "HIDELOADING" steps of both callback handlers,
    ''' which also set its caption, description and progress.
    ''' </summary>
    Private LoadingSplash As LORVAVEX.PROCNASA.Controls.CTRL_LoadingSplash
    ''' <summary>
    ''' Runs the GetUUIDLoanded thread; "SHOWFORM" checks its ThreadToRun so a second load is not
    ''' started while one is still alive.
    ''' </summary>
    Private CallbackLoadedUUID As CLS_BackgroundCallBack
    ''' <summary>
    ''' Folder for LOG; each day gets its own file inside it.
    ''' </summary>
    Private path As String
    Private BitProcessAuto As String
    ''' <summary>
    ''' Wait form shown only around UpdateDataCancellation when the user accepts auto-completion.
    ''' </summary>
    Private splash As DevExpress.XtraSplashScreen.SplashScreenManager
    ''' <summary>
    ''' When this list is non-empty and ProcessAuto is off, "SHOWFORM" asks the user to
    ''' auto-complete; it is set to Nothing once the sync has run.
    ''' </summary>
    Private listOfRecordsWithEmptyFields As List(Of String)

    ''' <summary>
    ''' Writes nothing unless ProcessAuto is true; otherwise it works like LOG but in the
    ''' BitProcessAuto folder, one file per day named from the current date as yyyy-MM-dd.TXT.
    ''' </summary>
    Public Sub BitProcessAutomatic(text As String)
        If ProcessAuto Then
            Dim FileLocation As String = String.Format("{0}\{1}.TXT", BitProcessAuto, DateTime.Now.Date.ToString("yyyy-MM-dd"))
            If Not Directory.Exists(BitProcessAuto) Then
                Directory.CreateDirectory(BitProcessAuto)
            End If

            ' The first entry of the day creates the file; later entries are appended after a
            ' newline. The timestamp from Now is joined straight to the text with no separator.
            If Not File.Exists(FileLocation) Then
                Using sw As StreamWriter = File.CreateText(FileLocation)
                    sw.WriteLine(Now & text)
                End Using
            Else
                File.AppendAllText(FileLocation, vbNewLine & Now & text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unconditional daily log: it creates the folder on demand, then creates the day's file or
    ''' appends to it, just as BitProcessAutomatic does.
    ''' </summary>
    Public Sub LOG(text As String)
        Dim FileLocation As String = String.Format("{0}\{1}.TXT", path, DateTime.Now.Date.ToString("yyyy-MM-dd"))
        If Not Directory.Exists(path) Then
            Directory.CreateDirectory(path)
        End If

        If Not File.Exists(FileLocation) Then
            Using sw As StreamWriter = File.CreateText(FileLocation)
                sw.WriteLine(Now & text)
            End Using
        Else
            File.AppendAllText(FileLocation, vbNewLine & Now & text)
        End If
    End Sub
#End Region

#Region " Events definition "

    Private Sub DocumentationSupportBarButtonItem_ItemClick(ByVal sender As System.Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs)

        ' The bEnableEvents guard drops clicks while another handler or a background step owns the
        ' form; Finally restores the flag and cursor even when no row is selected.
        If bEnableEvents Then
            Try
                bEnableEvents = False
                Cursor = Cursors.WaitCursor

                ' Errors thrown here surface in the box below with both prefixes, e.g.
                ' "DocumentationSupportBarButtonItem_ItemClick: GetSelectedUUIDRow: Favor de
                ' seleccionar un comprobante".
                Dim UUIDSearched As String = GetSelectedUUIDRow()
                ShowDocumentationForm(UUIDSearched)

            Catch ex As Exception
                MessageBox.Show(String.Format("DocumentationSupportBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Cursor = Cursors.Default
            End Try
        End If

    End Sub

#End Region

#Region " Private methods "

    ''' <summary>
    ''' Returns the UUID of the first selected row only. An empty selection or a group row as first
    ''' selection throws, and every error is rethrown with the method name as prefix.
    ''' </summary>
    Private Function GetSelectedUUIDRow() As String

        Dim UUID As String

        Try
            Dim SelectedRows As Integer() = FacturasGridView.GetSelectedRows()

            If (SelectedRows Is Nothing OrElse SelectedRows.Length < 1) OrElse FacturasGridView.IsGroupRow(SelectedRows.First) Then
                Throw New System.Exception("Favor de seleccionar un comprobante")
            End If

            ' Grid columns are addressed by upper-case field names, so the column must be named
            ' exactly "UUID".
            UUID = CType(FacturasGridView.GetRowCellValue(SelectedRows.First, "UUID".ToUpper), String)
        Catch ex As Exception
            Throw New Exception(String.Format("GetSelectedUUIDRow: {0}", ex.Message))
        End Try

        Return UUID

    End Function
    Private Sub ShowDocumentationForm(ByVal uuid As String)

        Try
            ' Opened modally, and the Using block disposes the dialog once the user closes it.
            Using MyDocumentationView As DocumentationSupportForm = New DocumentationSupportForm
                MyDocumentationView.UUID = uuid
                MyDocumentationView.ShowDialog()
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("ShowDocumentationForm: {0}", ex.Message))
        End Try

    End Sub

    ''' <summary>
    ''' Tick interval for RefreshTimer in milliseconds; each tick raises the interval back up to
    ''' this value.
    ''' </summary>
    Private WaitTime As Int32
    Private RefreshTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Called once from "SHOWFORM", when RefreshTimer is still Nothing, so there is a single timer
    ''' for the form's life.
    ''' </summary>
    Private Sub TimerRefresh()
        Try

            RefreshTimer = New System.Windows.Forms.Timer
            RefreshTimer.Interval = WaitTime
            RefreshTimer.Enabled = True

            AddHandler RefreshTimer.Tick, AddressOf TimerTick
            ' Runs one tick at once so TIEMPORESTANTE is filled without waiting a full interval.
            TimerTick(RefreshTimer, Nothing)

        Catch ex As Exception
            Throw New Exception($"TimerRefresh:{ex.Message}")
        End Try
    End Sub
    Private Sub TimerTick(sender As Object, e As EventArgs)
        Try
            ' The interval is only raised, never lowered, so a larger WaitTime takes effect on the
            ' next tick.
            If RefreshTimer.Interval < WaitTime Then
                RefreshTimer.Interval = WaitTime
            End If

            ' Only a DataTable source is refreshed; any other source, a null one or an empty table
            ' leaves the grid untouched.
            Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' BeginDataUpdate and EndDataUpdate batch the row edits into one grid repaint.
                ' Errors in a single row are swallowed, so one bad row does not stop the others.
                FacturasGridView.BeginDataUpdate()
                For Each itemRow As DataRow In dt.Rows
                    Try

                        ' Only rows still pending automatic cancellation with a request date are
                        ' recomputed; other rows keep whatever TIEMPORESTANTE they had.
                        If CInt(itemRow.Item("EstatusCancelacion".ToUpper)) = CLS_FacturasCancelacion_Info.eEstatusCancelacion.enPendienteAuto _
                        AndAlso (Not IsDBNull(itemRow.Item("FechaSolicitudCancelacion".ToUpper))) Then
                            Dim tmpFechaSolicitud As Date = itemRow.Item("FechaSolicitudCancelacion".ToUpper)
                            Dim iTimeSpan2 As TimeSpan = ValidarDias(tmpFechaSolicitud)

                            ' The window is 2880 minutes (48 hours) less the weekday minutes
                            ' elapsed, rounded to whole minutes. Example: 30 minutes elapsed gives
                            ' 2850 minutes, shown as "Dias:1 Horas:23:30"; 1500 elapsed gives
                            ' 1380, shown as "Horas:23:00".
                            Dim Restantes2 As TimeSpan = TimeSpan.FromMinutes(2880 - Convert.ToInt32(Math.Round(iTimeSpan2.TotalMinutes, 2)))

                            ' Zero or negative time left shows "Plazo vencido". The day count
                            ' is the whole number of days, truncated. hh:mm is the hours and minutes left after whole
                            ' days are removed.
                            Dim TiempoRestante As String = If(Restantes2.TotalMinutes <= 0, "Plazo vencido", _
                                If(Restantes2.Days > 0, String.Format("Dias:{0} Horas:{1}", Restantes2.Days, Restantes2.ToString("hh\:mm")), String.Format("Horas:{0}", Restantes2.ToString("hh\:mm"))))

                            ' The bound table needs a TIEMPORESTANTE column; without it each row
                            ' fails inside the swallowed Try.
                            itemRow.Item("TIEMPORESTANTE") = TiempoRestante

                        End If
                    Catch
                    End Try
                Next
                FacturasGridView.EndDataUpdate()
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Counts elapsed time since the request with weekend time taken out. The loop steps one day at
    ''' a time from the request until now. On each Saturday or Sunday step after the request it adds
    ''' 24 hours to NoDays, so every weekend step before now is taken out.
    ''' Example: request Friday 10:00, now Monday 10:00. The Saturday step and the
    ''' Sunday step each add 24, so the result is 72 - 48 = 24 hours.
    ''' </summary>
    Private Function ValidarDias(ByVal tmpFechaSolicitud As Date) As TimeSpan
        Dim NoDays As Int32 = 0
        Dim iniTime As DateTime = DateTime.Now
        Dim tmpDate As DateTime = tmpFechaSolicitud

        ' Each step keeps the request's time of day, and the loop ends at the first step that is
        ' not before now.
        While tmpDate < iniTime
            ' The step at the request itself is never counted. Example: a request on Saturday
            ' 10:00 read on Monday 10:00 counts only the Sunday step, giving 48 - 24 = 24 hours.
            If tmpDate > tmpFechaSolicitud AndAlso (tmpDate.DayOfWeek = DayOfWeek.Saturday OrElse tmpDate.DayOfWeek = DayOfWeek.Sunday) Then
                ' Each weekend step counts as a full day of 24
                ' hours.
                NoDays += 24
            End If
            tmpDate = tmpDate.AddDays(1)
        End While

        ' The request date is turned into a string and back, so its sub-second part is dropped
        ' before subtracting from now less the weekend hours.
        Dim iTimeSpan As TimeSpan = iniTime.AddHours((NoDays * -1)) - Convert.ToDateTime(tmpFechaSolicitud.ToString)
        Return iTimeSpan
    End Function

    ''' <summary>
    ''' Runs SyncConsultationCancellation through CLS_Execute.RunProcess and copies that object's
    ''' ExistNewData into ExistNewDataCanc. Any failure is rethrown with this method's name as
    ''' prefix.
    ''' </summary>
    Private Sub UpdateDataCancellation()
        Try
            Dim e As New CLS_Execute
            e.RunProcess(AddressOf e.SyncConsultationCancellation)
            ExistNewDataCanc = e.ExistNewData
        Catch ex As Exception
            Throw New Exception(String.Format("UpdateDataCancellation:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Handles the step codes sent by the main background task; codes not listed below are ignored.
    ''' Any exception is shown as a warning instead of being rethrown.
    ''' </summary>
    Private Sub callback_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)

        Try
            Select Case e.Response.StepCustom

                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Case "CANCEL"
                    MessageBox.Show("Proceso cancelado por el usuario.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Events stay disabled from "SHOWLOADING" until the matching "HIDELOADING"
                ' re-enables them.
                Case "SHOWLOADING"
                    bEnableEvents = False
                    LoadingSplash.SetProgressValue(0)
                    LoadingSplash.Show("Espere un momento", "procesando...")

                Case "HIDELOADING"
                    LoadingSplash.Hide()
                    bEnableEvents = True

                Case "PROGRESS"
                    LoadingSplash.SetCaption(e.Response.MssgGral)
                    LoadingSplash.SetDescription(e.Response.MssgDet)
                    LoadingSplash.SetProgressValue(e.Response.IntValue)

                ' Response.Obj must be the DataRow itself; anything else is ignored.
                Case "SETROWMESSAGE"
                    Dim messageRow As DataRow = TryCast(e.Response.Obj, DataRow)
                    If messageRow IsNot Nothing Then
                        messageRow.Item("MENSAJE") = e.Response.StrValue
                    End If

                ' Status code, message and status text are written together so the three columns
                ' agree; the text comes from GetEstatusCancelacion for the same code.
                Case "UPDATEROW"
                    Dim updatedRow As DataRow = TryCast(e.Response.Obj, DataRow)
                    If updatedRow IsNot Nothing Then
                        updatedRow.Item("EstatusCancelacion".ToUpper) = e.Response.IntValue
                        updatedRow.Item("MENSAJE") = e.Response.StrValue
                        updatedRow.Item("ESTATUS") = CLS_CancelacionCFDI.GetEstatusCancelacion(CType(e.Response.IntValue, LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion))
                    End If

                ' Binding a new table does not restart the timer, which already reads the current
                ' DataSource on every tick.
                Case "SHOWFORM"
                    FacturasGridControl.DataSource = TryCast(e.Response.Obj, DataTable)
                    If RefreshTimer Is Nothing Then
                        TimerRefresh()
                    End If
                    ' A new UUID-loading thread starts only when none exists or the last one has
                    ' finished.
                    If IsNothing(CallbackLoadedUUID.ThreadToRun) OrElse Not CallbackLoadedUUID.ThreadToRun.IsAlive Then
                        CallbackLoadedUUID.RunMethod(New Threading.Thread(Sub() GetUUIDLoanded(TryCast(e.Response.Obj, DataTable))))
                    End If
                    ' The prompt is skipped in automatic mode and when no records have empty
                    ' fields.
                    If listOfRecordsWithEmptyFields IsNot Nothing AndAlso listOfRecordsWithEmptyFields.Count > 0 AndAlso Not ProcessAuto Then
                        Dim decision As DialogResult = MessageBox.Show("Existen registros por llenar sus campos. ¿Desea autocompletar los datos de los comprobantes?", "Información", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
                        Select Case decision
                            Case DialogResult.OK
                                ' Any open wait form is closed first so only one is shown, and
                                ' Finally closes it even if the sync throws.
                                If splash.IsSplashFormVisible Then
                                    splash.CloseWaitForm()
                                End If
                                splash.ShowWaitForm()
                                splash.SetWaitFormCaption("Espere un momento...")
                                splash.SetWaitFormDescription("Consultando en el SAT.")
                                Try
                                    UpdateDataCancellation()
                                Finally
                                    If splash.IsSplashFormVisible Then
                                        splash.CloseWaitForm()
                                    End If
                                End Try
                                ' If the sync throws, the exception reaches the handler's catch,
                                ' so the list is kept and LoadPendientes is not called. On success
                                ' the list is cleared before the reload so the prompt does not
                                ' come back unless it is filled again.
                                listOfRecordsWithEmptyFields = Nothing
                                LoadPendientes(True)
                        End Select
                    End If
                    FacturasGridView.ExpandAllGroups()
                    FacturasGridControl.Refresh()
                    FacturasGridView.BestFitColumns()

                ' Response.Obj is expected to be a GridColumn ready to be added.
                Case "ADDCOLUMN"
                    FacturasGridView.Columns.Add(TryCast(e.Response.Obj, DevExpress.XtraGrid.Columns.GridColumn))

                Case "SHOWCOLUMN"
                    EnProduccionGridColumn.Visible = True
                    EnProduccionGridColumn.Group()
                    EnProduccionGridColumn.GroupIndex = 0

                Case "FINISHED"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBack: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub
    ''' <summary>
    ''' Handler for the UUID-loading task. It shares LoadingSplash and bEnableEvents with the main
    ''' handler but only reacts to error, loading and progress steps.
    ''' </summary>
    Private Sub callback_GralCallBackLoadedUUID(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)
        Try

            Select Case e.Response.StepCustom
                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Case "SHOWLOADING"
                    bEnableEvents = False
                    LoadingSplash.SetProgressValue(0)
                    LoadingSplash.Show("Espere un momento", "procesando...")

                Case "HIDELOADING"
                    LoadingSplash.Hide()
                    bEnableEvents = True
                Case "PROGRESS"
                    LoadingSplash.SetCaption(e.Response.MssgGral)
                    LoadingSplash.SetDescription(e.Response.MssgDet)
                    LoadingSplash.SetProgressValue(e.Response.IntValue)
            End Select

        Catch ex As Exception
            MessageBox.Show(String.Format("callback_GralCallBackLoadedUUID: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps non-group selected rows, then passes only those still pending automatic cancellation
    ''' to PendingRequestsForm. AceptarSolicitud tells that dialog whether the requests are
    ''' accepted.
    ''' </summary>
    Private Sub ObtenerSolicitudesSeleccionadas(ByVal AceptarSolicitud As Boolean)

        Try
            Dim Seleccionados As New List(Of Integer)()

            Dim rows As Integer() = FacturasGridView.GetSelectedRows()
            For i As Integer = 0 To rows.Length - 1
                Dim rowHandle As Integer = rows(i)
                If Not FacturasGridView.IsGroupRow(rowHandle) Then
                    Seleccionados.Add(rowHandle)
                End If
            Next

            If Seleccionados.Count <= 0 Then
                MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Dim listUUID As New List(Of String)

                For Each itemSelect As Int32 In Seleccionados
                    ' The status is compared through the cell's display text, not its raw value.
                    If FacturasGridView.GetRowCellDisplayText(itemSelect, "EstatusCancelacion".ToUpper) = CLS_FacturasCancelacion_Info.eEstatusCancelacion.enPendienteAuto Then
                        listUUID.Add(Convert.ToString(FacturasGridView.GetRowCellDisplayText(itemSelect, "UUID")))
                    End If
                Next

                ' No dialog opens when none of the selected rows is pending; no message is shown
                ' in that case.
                If listUUID IsNot Nothing AndAlso listUUID.Count > 0 Then
                    Using MyFrmMain As New PendingRequestsForm With {.UUIDs = listUUID, .AceptarSolicitudes = AceptarSolicitud}
                        MyFrmMain.ShowDialog()
                    End Using
                End If
            End If
        Catch ex As Exception
            Throw New Exception($"ObtenerSolicitudesSeleccionadas: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False, doing nothing, when multiple-selection mode is off. In that mode it always
    ''' returns True, even when the single-supplier warning is shown or no row qualifies.
    ''' </summary>
    Private Function VerifyAndGetMultiselectionInvoices(SelectedRows As List(Of Integer), AceptarSolicitud As Boolean) As Boolean
        Try
            If CancelacionConfigInfo.GeneralConfig.MultipleSelectionMode Then
                Dim providersList As New List(Of String)
                ' Builds the distinct, non-empty issuer RFCs of the selected rows.
                For Each itemRowIndex As Int32 In SelectedRows
                    Dim provider As String = FacturasGridView.GetRowCellDisplayText(itemRowIndex, "RFCEmisor".ToUpper)
                    If Not String.IsNullOrEmpty(provider) Then
                        If providersList.Count = 0 Then
                            providersList.Add(provider)
                        Else
                            If Not providersList.Contains(provider) Then
                                providersList.Add(provider)
                            End If
                        End If
                    End If
                Next

                ' With single-supplier selection enabled, rows from two or more issuers stop the
                ' process with a warning.
                If CancelacionConfigInfo.GeneralConfig.UniqueSupplierSelection And providersList.Count > 1 Then
                    MessageBox.Show("Seleccione comprobantes correspondientes a un solo proveedor", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' Each pending row adds its NUM_DOC as Id, its UUID, and the receiver RFC in
                    ' upper case and trimmed.
                    Dim listUUID As New DataTable
                    listUUID.Columns.Add("Id", GetType(Int32))
                    listUUID.Columns.Add("UUID", GetType(String))
                    listUUID.Columns.Add("RFC", GetType(String))

                    For Each itemSelect As Int32 In SelectedRows
                        If FacturasGridView.GetRowCellDisplayText(itemSelect, "EstatusCancelacion".ToUpper) = CLS_FacturasCancelacion_Info.eEstatusCancelacion.enPendienteAuto Then
                            ' NUM_DOC display text must parse as an integer; otherwise the whole
                            ' call fails with this method's prefix.
                            Dim Id As Int32 = Convert.ToInt32(FacturasGridView.GetRowCellDisplayText(itemSelect, "NUM_DOC"))
                            Dim UUID As String = Convert.ToString(FacturasGridView.GetRowCellDisplayText(itemSelect, "UUID"))
                            Dim rfc As String = Convert.ToString(FacturasGridView.GetRowCellDisplayText(itemSelect, "RFCReceptor".ToUpper)).ToUpper.Trim
                            listUUID.Rows.Add(Id, UUID, rfc)
                        End If
                    Next

                    If listUUID IsNot Nothing AndAlso listUUID.Rows.Count > 0 Then
                        Using MyFrmMain As New ProvidersInvoicesForm With {.CancelacionConfigInfo = CancelacionConfigInfo, .UUIDs = listUUID, .AceptarSolicitudes = AceptarSolicitud, .ProvidersList = providersList, .UniqueSupplier = CancelacionConfigInfo.GeneralConfig.UniqueSupplierSelection}
                            MyFrmMain.ShowDialog()
                        End Using
                        ' After the dialog closes, the pending list is reloaded on a background
                        ' thread through Callback.
                        Callback.RunMethod(New Thread(Sub()
                                                          LoadPendientes(False)
                                                      End Sub))
                    End If
                End If
                Return True
            End If
            Return False
        Catch ex As Exception
            Throw New Exception(String.Format("VerifyAndGetMultiselectionInvoices: {0}", ex.Message))
        End Try
    End Function
    ''' <summary>
    ''' Checks each newly selected row and unselects it when its record cannot be loaded or lacks
    ''' RFCEmisor, RFCReceptor or UUID.
    ''' </summary>
    Private Sub FacturasGridView_SelectionChanged_1(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs)
        Try
            ' Remove and Refresh actions are not checked, so only additions to the selection are
            ' validated.
            If e.Action.ToString = "Remove" Or e.Action.ToString = "Refresh" Then
            Else
                If e.ControllerRow >= 0 Then 'Validar que no cuando se haya deseleccionado
                    ' The RFC that selects the connection is the issuer's for issued invoices and
                    ' the receiver's otherwise; the connection is switched before the record is
                    ' loaded by NUM_DOC.
                    Dim RFC As String = CType(FacturasGridView.GetRowCellValue(e.ControllerRow, If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CFDiEmitido, "RFCEmisor", "RFCReceptor").ToUpper), String)
                    ChangeConfig99ConnectionByRFC(RFC)
                    Dim FacturasCancelacion As CLS_FacturasCancelacion_Info = New CLS_FacturasCancelacion_BAL().GetEntityObject(FacturasGridView.GetRowCellValue(e.ControllerRow, "NUM_DOC".ToUpper))
                    If FacturasCancelacion Is Nothing Then
                        MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        FacturasGridView.UnselectRow(e.ControllerRow)
                    Else
                        If String.IsNullOrWhiteSpace(FacturasCancelacion.RFCEmisor) OrElse String.IsNullOrWhiteSpace(FacturasCancelacion.RFCReceptor) OrElse String.IsNullOrWhiteSpace(FacturasCancelacion.UUID) Then
                            MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            FacturasGridView.UnselectRow(e.ControllerRow)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("FacturasGridView_SelectionChanged: {0}", ex.Message))
        End Try
    End Sub
#End Region


End Class
