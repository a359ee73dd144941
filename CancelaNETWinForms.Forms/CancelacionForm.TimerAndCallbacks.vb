' Writes daily log files, keeps the time-left column of the pending cancellation grid current on a
' UI timer, and reacts to the steps that background tasks send. A background load sends "SHOWFORM"
' with its DataTable. The handler binds that table, starts the refresh timer once, starts the UUID
' loading thread when none is running, and may sync the data from SAT and reload. TimerTick
' derives each pending row's remaining time from ValidarDias, which leaves weekend days out of the
' elapsed time. bEnableEvents, RefreshTimer and listOfRecordsWithEmptyFields are state shared with
' the form's other pieces.
Imports System.IO
Imports System.Threading
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer

' CancelacionForm's (Me.Name xCNP180013) logging, grid refresh timer, request-age calculation,
' cancellation data sync, background-task callbacks and multi-selection response check. They
' are taken from 011's CancellationConsultForm, the older copy of this screen (same Me.Name) that
' is not built: its multi-selection dialog ProvidersInvoicesForm is 007's
' CancellationResponseForm, and 005's CLS_Execute.RunProcess takes the argument list (Nothing).
Partial Public Class CancelacionForm

    ''' <summary>
    ''' Logs only in automatic mode, into the folder BitProcessAuto, one file per day named
    ''' yyyy-MM-dd.TXT. Each entry is the current time's text followed directly by the message, with
    ''' no separator.
    ''' </summary>
    Public Sub BitProcessAutomatic(text As String)
        If ProcessAuto Then
            Dim FileLocation As String = String.Format("{0}\{1}.TXT", BitProcessAuto, DateTime.Now.Date.ToString("yyyy-MM-dd"))
            If Not Directory.Exists(BitProcessAuto) Then
                Directory.CreateDirectory(BitProcessAuto)
            End If

            ' The day's first entry creates the file; every later one is appended after a line
            ' break.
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
    ''' Uses the same daily file scheme as BitProcessAutomatic, but in the folder path and whether
    ''' or not the mode is automatic.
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

    Private Sub TimerRefresh()
        Try

            ' A WinForms timer raises Tick on the UI thread, so TimerTick can write to the bound
            ' DataTable directly. The interval is WaitTime in milliseconds.
            RefreshTimer = New System.Windows.Forms.Timer
            RefreshTimer.Interval = WaitTime
            RefreshTimer.Enabled = True

            AddHandler RefreshTimer.Tick, AddressOf TimerTick
            ' The column is filled at once instead of after the first interval.
            TimerTick(RefreshTimer, Nothing)

        Catch ex As Exception
            Throw New Exception($"TimerRefresh:{ex.Message}")
        End Try
    End Sub

    Private Sub TimerTick(sender As Object, e As EventArgs)
        Try
            ' This step only ever raises the interval back to WaitTime; it never lowers it.
            If RefreshTimer.Interval < WaitTime Then
                RefreshTimer.Interval = WaitTime
            End If

            Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                ' Batching the edits between BeginDataUpdate and EndDataUpdate makes the grid
                ' redraw once, after all rows are done.
                FacturasGridView.BeginDataUpdate()
                For Each itemRow As DataRow In dt.Rows
                    ' A row whose values fail to convert is skipped without stopping the others.
                    Try

                        If CInt(itemRow.Item("EstatusCancelacion".ToUpper)) = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eEstatusCancelacion.enPendienteAuto _
                        AndAlso (Not IsDBNull(itemRow.Item("FechaSolicitudCancelacion".ToUpper))) Then
                            Dim tmpFechaSolicitud As Date = itemRow.Item("FechaSolicitudCancelacion".ToUpper)
                            Dim iTimeSpan2 As TimeSpan = ValidarDias(tmpFechaSolicitud)

                            ' The limit is 2880 minutes (48 hours) minus the business-time minutes
                            ' elapsed. For example, 1810 minutes elapsed leaves 1070, shown as
                            ' "Horas:17:50". 500 minutes elapsed leaves 2380, shown as "Dias:1
                            ' Horas:15:40".
                            Dim Restantes2 As TimeSpan = TimeSpan.FromMinutes(2880 - Convert.ToInt32(Math.Round(iTimeSpan2.TotalMinutes, 2)))

                            ' Zero or negative time left shows "Plazo vencido". The day count
                            ' is the whole number of days, truncated. hh:mm is the hours and minutes left after whole
                            ' days are removed.
                            Dim TiempoRestante As String = If(Restantes2.TotalMinutes <= 0, "Plazo vencido", _
                                If(Restantes2.Days > 0, String.Format("Dias:{0} Horas:{1}", Restantes2.Days, Restantes2.ToString("hh\:mm")), String.Format("Horas:{0}", Restantes2.ToString("hh\:mm"))))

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
    ''' Steps one day at a time from the request time while still before now, and subtracts 24 hours
    ''' from now for each step that lands on a Saturday or Sunday. The starting step itself is never
    ''' counted. Example: a request on Friday 10:00 checked on Monday 09:00 steps on Saturday and
    ''' Sunday, so 71 hours minus 48 gives 23 hours.
    ''' </summary>
    Private Function ValidarDias(ByVal tmpFechaSolicitud As Date) As TimeSpan
        Dim NoDays As Int32 = 0
        Dim iniTime As DateTime = DateTime.Now
        Dim tmpDate As DateTime = tmpFechaSolicitud

        While tmpDate < iniTime
            If tmpDate > tmpFechaSolicitud AndAlso (tmpDate.DayOfWeek = DayOfWeek.Saturday OrElse tmpDate.DayOfWeek = DayOfWeek.Sunday) Then
                ' Each weekend step counts as a full day of 24 hours.
                NoDays += 24
            End If
            tmpDate = tmpDate.AddDays(1)
        End While

        ' The request date round-trips through its current-culture text, so only whole seconds
        ' take part in the difference.
        Dim iTimeSpan As TimeSpan = iniTime.AddHours((NoDays * -1)) - Convert.ToDateTime(tmpFechaSolicitud.ToString)
        Return iTimeSpan
    End Function

    ''' <summary>
    ''' Runs SyncConsultationCancellation through RunProcess and keeps its ExistNewData flag in
    ''' ExistNewDataCanc. A failure is rethrown with the method name in front.
    ''' </summary>
    Private Sub UpdateDataCancellation()
        Try
            Dim e As New LORVAVEX.MINETRA.Satelites.CancelaNET.CLS_Execute
            e.RunProcess(AddressOf e.SyncConsultationCancellation, Nothing)
            ExistNewDataCanc = e.ExistNewData
        Catch ex As Exception
            Throw New Exception(String.Format("UpdateDataCancellation:{0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on StepCustom and ignores any step it does not list. An exception in a handler is
    ''' shown as a message, not rethrown.
    ''' </summary>
    Private Sub callback_GralCallBack(ByVal sender As Object, ByVal e As CLS_BackgroundResponse)

        Try
            Select Case e.Response.StepCustom

                Case "ERROR"
                    MessageBox.Show(e.Response.StrValue, "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Case "CANCEL"
                    MessageBox.Show("Proceso cancelado por el usuario.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)

                ' Clearing bEnableEvents makes every handler that checks it do nothing until
                ' HIDELOADING sets it again, so the two steps must come as a pair.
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

                ' Obj must be a DataRow of the bound table; anything else is ignored.
                Case "SETROWMESSAGE"
                    Dim messageRow As DataRow = TryCast(e.Response.Obj, DataRow)
                    If messageRow IsNot Nothing Then
                        messageRow.Item("MENSAJE") = e.Response.StrValue
                    End If

                ' Sets the status code, the message and the status text derived from that code,
                ' keeping the three columns in step.
                Case "UPDATEROW"
                    Dim updatedRow As DataRow = TryCast(e.Response.Obj, DataRow)
                    If updatedRow IsNot Nothing Then
                        updatedRow.Item("EstatusCancelacion".ToUpper) = e.Response.IntValue
                        updatedRow.Item("MENSAJE") = e.Response.StrValue
                        updatedRow.Item("ESTATUS") = CLS_CancelacionCFDI.GetEstatusCancelacion(CType(e.Response.IntValue, LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion))
                    End If

                Case "SHOWFORM"
                    FacturasGridControl.DataSource = TryCast(e.Response.Obj, DataTable)
                    ' The timer is created only on the first load; later loads reuse it.
                    If RefreshTimer Is Nothing Then
                        TimerRefresh()
                    End If
                    ' A new UUID loading thread starts only when none has run yet or the last one
                    ' has ended, so two never overlap.
                    If IsNothing(CallbackLoadedUUID.ThreadToRun) OrElse Not CallbackLoadedUUID.ThreadToRun.IsAlive Then
                        CallbackLoadedUUID.RunMethod(New Threading.Thread(Sub() GetUUIDLoanded(TryCast(e.Response.Obj, DataTable))))
                    End If
                    ' The autocomplete question is asked only in interactive mode and only when
                    ' the load left records with empty fields.
                    If listOfRecordsWithEmptyFields IsNot Nothing AndAlso listOfRecordsWithEmptyFields.Count > 0 AndAlso Not ProcessAuto Then
                        Dim decision As DialogResult = MessageBox.Show("Existen registros por llenar sus campos. ¿Desea autocompletar los datos de los comprobantes?", "Información", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)
                        Select Case decision
                            Case DialogResult.OK
                                ' Any wait form already open is closed before a new one is shown.
                                ' The Finally block closes it even when the sync throws, and the
                                ' error then reaches the outer Catch.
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
                                ' The list is cleared before the reload so the prompt is not
                                ' raised again from it. Choosing Cancel leaves the list as it is,
                                ' so the next SHOWFORM asks again.
                                listOfRecordsWithEmptyFields = Nothing
                                LoadPendientes(True)
                        End Select
                    End If
                    FacturasGridView.ExpandAllGroups()
                    FacturasGridControl.Refresh()
                    FacturasGridView.BestFitColumns()

                Case "ADDCOLUMN"
                    FacturasGridView.Columns.Add(TryCast(e.Response.Obj, DevExpress.XtraGrid.Columns.GridColumn))

                ' Shows the EnProduccion column and makes it the first grouping level.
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
    ''' Handles the UUID loading task's steps, a subset of the main callback's. It shares
    ''' LoadingSplash and bEnableEvents with the main callback.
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
    ''' Returns True whenever multiple-selection mode is on, whether or not the dialog opened, and
    ''' False when the mode is off and nothing was done.
    ''' </summary>
    Private Function VerifyAndGetMultiselectionInvoices(SelectedRows As List(Of Integer), AceptarSolicitud As Boolean) As Boolean
        Try
            If CancelacionConfigInfo.GeneralConfig.MultipleSelectionMode Then
                Dim providersList As New List(Of String)
                ' Collects the distinct, non-empty issuer RFCs of the selected rows.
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

                ' With unique-supplier selection on, rows from two or more issuers are refused and
                ' no dialog opens.
                If CancelacionConfigInfo.GeneralConfig.UniqueSupplierSelection And providersList.Count > 1 Then
                    MessageBox.Show("Seleccione comprobantes correspondientes a un solo proveedor", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    Dim listUUID As New DataTable
                    listUUID.Columns.Add("Id", GetType(Int32))
                    listUUID.Columns.Add("UUID", GetType(String))
                    listUUID.Columns.Add("RFC", GetType(String))

                    For Each itemSelect As Int32 In SelectedRows
                        ' Only rows whose status cell matches the pending-auto value go into the
                        ' table; the others are left out.
                        If FacturasGridView.GetRowCellDisplayText(itemSelect, "EstatusCancelacion".ToUpper) = LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eEstatusCancelacion.enPendienteAuto Then
                            Dim Id As Int32 = Convert.ToInt32(FacturasGridView.GetRowCellDisplayText(itemSelect, "NUM_DOC"))
                            Dim UUID As String = Convert.ToString(FacturasGridView.GetRowCellDisplayText(itemSelect, "UUID"))
                            Dim rfc As String = Convert.ToString(FacturasGridView.GetRowCellDisplayText(itemSelect, "RFCReceptor".ToUpper)).ToUpper.Trim
                            listUUID.Rows.Add(Id, UUID, rfc)
                        End If
                    Next

                    ' The dialog opens only when at least one row qualified. After it closes, the
                    ' pending list reloads on a background thread through Callback.
                    If listUUID IsNot Nothing AndAlso listUUID.Rows.Count > 0 Then
                        Using MyFrmMain As New CancellationResponseForm With {.CancelacionConfigInfo = CancelacionConfigInfo, .UUIDs = listUUID, .AceptarSolicitudes = AceptarSolicitud, .ProvidersList = providersList, .UniqueSupplier = CancelacionConfigInfo.GeneralConfig.UniqueSupplierSelection}
                            MyFrmMain.ShowDialog()
                        End Using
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

End Class
