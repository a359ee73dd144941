' Runs a Windows Forms monitor that periodically asks, for each configured company, for pending
' invoice-cancellation responses on the client side and the supplier side, logs the results, and
' emails the administrator spreadsheets of the cancellations it finds. Load reads today's log,
' creates the timer and calls Initialize, which loads the configuration and may start automatic
' mode. The Start button toggles the timer, and each tick stops it, recomputes the interval, runs
' Monitorear and restarts it while automatic mode is on. Monitorear decides for each side whether
' a run is due from the daily hours, a retry counter and a timestamp kept in a file, and it
' switches the global connection to each project through ChangeConfig99Connection before querying.
' The toolbar image index records the running or stopped state, and the Processing flags keep the
' controls disabled during a run.
Imports LORVAVEX
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.Satelites

Namespace Forms
Public Class xCNP100010

    ''' <summary>
    ''' Created with one project entry in Initialize and then replaced by what LoadOrSaveFromFile
    ''' returns. The timer, both schedule checks, Monitorear and the configuration dialog all read
    ''' this same instance.
    ''' </summary>
    Private CancelacionConfigInfo As Satelites.CancelaNET.EntityObjects.CLS_CancelacionConfig_Info
    ''' <summary>
    ''' Built once in Initialize with its two collaborators and used only to notify administrators
    ''' at the end of a run. The per-project queries in Monitorear create their own instances
    ''' instead.
    ''' </summary>
    Private CancelacionBAL As Facturak.BusinessLayer.CLS_CancelacionCFDI
    ''' <summary>
    ''' It has a Tick event, so it is the Windows Forms timer and its ticks run on the UI thread. It
    ''' is created in Load before Initialize because Initialize may start it.
    ''' </summary>
    Private ProcessTimer As Timer
    ''' <summary>
    ''' True from the moment either side starts a run in Monitorear until that method's Finally
    ''' block. It decides whether notifications, exports and control restoration happen.
    ''' </summary>
    Private Processing As Boolean = False
    ''' <summary>
    ''' Starts True, so the first Monitorear call skips the scheduled client check unless
    ''' RunAndClose is set. Monitorear's Finally clears it, which lets later ticks consult
    ''' CheckTimeClientResponse.
    ''' </summary>
    Private ProcessingClientResponse As Boolean = True
    ''' <summary>
    ''' Follows the same start-up rule as the client flag, for the supplier side.
    ''' </summary>
    Private ProcessingSupplierResponse As Boolean = True
    ''' <summary>
    ''' File holding the timestamp of the last client run. SaveDateClientResponse writes it and
    ''' LoadDateClientResponse reads it back with CDate. Its time of day decides which daily hours
    ''' have already run.
    ''' </summary>
    Private ClientResponseFileName As String = String.Empty
    ''' <summary>
    ''' Set after each project's query to the negation of that query's result, so after the loop it
    ''' reflects the last project whose query finished. While it is True, CheckTimeClientResponse
    ''' may allow a retry.
    ''' </summary>
    Private RetryClientResponse As Boolean = False
    ''' <summary>
    ''' Counts the retries done since the last run that left no retry pending. It is compared
    ''' against GeneralConfig.Attemps and reset to 0 in Monitorear.
    ''' </summary>
    Private AttempsCounterClientResponse As Integer = 0

    ''' <summary>
    ''' Supplier-side counterparts of the three client fields above, driven by
    ''' CheckTimeSupplierResponse and the supplier half of Monitorear.
    ''' </summary>
    Private SupplierResponseFileName As String = String.Empty
    Private RetrySupplierResponse As Boolean = False
    Private AttempsCounterSupplierResponse As Integer = 0

    ''' <summary>
    ''' Captured when the form is created. ChangeConfig99Connection later rewrites the global
    ''' ProjectCode, but this field keeps the start-up value and names the configuration file.
    ''' </summary>
    Private ProjectId As String = LORVAVEX.PROCNASA.GLOBAL.CONFIG.ProjectCode
    ''' <summary>
    ''' Unattended mode. The form starts minimized, forces automatic processing, runs both sides on
    ''' the first tick regardless of schedule and closes after that tick. Errors close the form
    ''' instead of showing a dialog.
    ''' </summary>
    Public Property RunAndClose As Boolean

    ''' <summary>
    ''' The order matters. The log is shown first so the day's earlier entries come before the
    ''' start-up message. The timer and the date file paths must exist before Initialize, which may
    ''' click Start and load the dates. Any failure closes the form in unattended mode or is shown
    ''' to the user.
    ''' </summary>
    Private Sub xCNP100010_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            If RunAndClose Then
                WindowState = FormWindowState.Minimized
            End If

            LoadLog()
            Log(vbNewLine)
            Log("Aplicación ejecutada.")

            FormNameBarStaticItem.Caption = Me.Name
            Me.Focus()
            ' Double buffering reduces flicker while log lines are added. Monitorear switches it
            ' off during a run and back on in its Finally block.
            ListViewDoubleBuffered(True)
            ProcessTimer = New Timer
            ProcessTimer.Interval = 1000
            ' Each tick goes to ProcessTimer_tick. The first fires about one second after Start,
            ' and later ones use the configured interval.
            AddHandler ProcessTimer.Tick, AddressOf ProcessTimer_tick
            ClientResponseFileName = IO.Path.Combine(Environment.CurrentDirectory, "ClientResponse.date")
            SupplierResponseFileName = IO.Path.Combine(Environment.CurrentDirectory, "SupplierResponse.date")
            ' Failures inside Initialize arrive here wrapped with an "Initialize:" prefix.
            Initialize()

            LogListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
        Catch ex As Exception
            If RunAndClose Then
                Close()
            Else
                MessageBox.Show(String.Format("xCNP100010_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Handles BarButtonItem2, the configuration button. Me.bEnableEvents serves as a re-entry
    ''' guard: it is cleared on entry and restored in Finally. Nothing happens while a run is in
    ''' progress.
    ''' </summary>
    Private Sub ConfigBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles BarButtonItem2.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            If Not Processing Then
                ' Read once before the dialog so the Finally block knows whether to toggle Start
                ' again. That block restores bEnableEvents first, so its click passes the Start
                ' handler's own guard.
                Dim activeAutomatic As Boolean = IsAutomaticEnabled()
                If activeAutomatic Then
                    StartBarButtonItem.PerformClick()
                End If
                Try
                    Dim frm As New CancelaNETWinForms.Forms.CancelacionConfigForm
                    frm.CancelacionConfigInfo = CancelacionConfigInfo
                    ' With more than one project, setting Attemps to 0 switches retries off, as
                    ' Initialize also does. The retry test counter < Attemps then becomes 0 < 0,
                    ' which never passes.
                    If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                        CancelacionConfigInfo.GeneralConfig.Attemps = 0
                    End If
                    ' The dialog receives this form's configuration object rather than a copy made
                    ' here.
                    frm.ShowDialog()
                Catch ex As Exception
                    If RunAndClose Then
                        Close()
                    Else
                        MessageBox.Show(String.Format("ConfigBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                Finally
                    Me.Cursor = Cursors.Default
                    Me.bEnableEvents = True

                    If activeAutomatic Then
                        StartBarButtonItem.PerformClick()
                    End If
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' A large image index of 2 means stopped, and any other value means running.
    ''' IsAutomaticEnabled reads the same index, so the icon is the only record of the state.
    ''' </summary>
    Private Sub StartBarButtonItem_ItemClick(ByVal sender As Object, ByVal e As DevExpress.XtraBars.ItemClickEventArgs) Handles StartBarButtonItem.ItemClick
        If Me.bEnableEvents Then
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            Try
                If StartBarButtonItem.ImageOptions.LargeImageIndex = 2 Then
                    ' The configuration button stays disabled while automatic mode runs, and
                    ' ActivarControles follows the same rule.
                    BarButtonItem2.Enabled = False
                    ' Resetting to one second makes the first tick come quickly. ProcessTimer_tick
                    ' then applies the configured interval.
                    ProcessTimer.Interval = 1000
                    ProcessTimer.Start()
                    StartBarButtonItem.ImageOptions.LargeImageIndex = 3
                    StartBarButtonItem.Caption = "Detener"
                    Log(vbNewLine)
                    Log("Proceso automático INICIADO.")
                Else
                    BarButtonItem2.Enabled = True
                    ProcessTimer.Interval = 1000
                    ProcessTimer.Stop()
                    StartBarButtonItem.ImageOptions.LargeImageIndex = 2
                    StartBarButtonItem.Caption = "Iniciar"
                    Log(vbNewLine)
                    Log("Proceso automático DETENIDO.")
                End If
            Catch ex As Exception
                If RunAndClose Then
                    Close()
                Else
                    MessageBox.Show(String.Format("StartBarButtonItem_ItemClick: {0} ", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            Finally
                Me.Cursor = Cursors.Default
                Me.bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Stopping first keeps the countdown from running during Monitorear. The next tick therefore
    ''' comes a full interval after the run ends, not after it began.
    ''' </summary>
    Private Sub ProcessTimer_tick(sender As Object, e As EventArgs)
        Try
            ProcessTimer.Stop()

            ' The interval is in milliseconds, with a floor of 3000. A TimeInterval of 2 gives
            ' 2000, which is raised to 3000, and a TimeInterval of 10 gives 10000.
            ProcessTimer.Interval = Math.Max(CInt(CancelacionConfigInfo.GeneralConfig.TimeInterval * 1000), 3000)
            If ProcessTimer.Interval < 3000 Then
                ProcessTimer.Interval = 3000
            End If
            Monitorear()
        Catch ex As Exception
            Log(String.Format("ProcessTimer_tick: {0}", ex.Message))
        Finally
            ' The timer restarts only if the Start button still shows the running state, so
            ' stopping automatic mode during a tick ends the cycle.
            If IsAutomaticEnabled() Then
                ProcessTimer.Start()
            End If

            ' In unattended mode each tick is the last. The UI thread is held for two seconds and
            ' then the form closes, and FormClosing asks nothing because RunAndClose is set.
            If RunAndClose Then
                Threading.Thread.Sleep(2000)
                Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Minimizing while automatic mode runs sends the form to the notification area. When automatic
    ''' mode is stopped, minimizing behaves normally.
    ''' </summary>
    Private Sub xFCP100010_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If IsAutomaticEnabled() Then
            HideForm()
        End If
    End Sub

    Private Sub xFCP100010_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            Log(vbNewLine)
            Log("Aplicación cerrada.")
        Catch ex As Exception
            If RunAndClose Then
                Close()
            Else
                MessageBox.Show(String.Format("xFCP100010_FormClosed {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Only an interactive session with automatic mode running is asked to confirm, and any answer
    ''' other than Yes cancels the close.
    ''' </summary>
    Private Sub xFCP100010_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If IsAutomaticEnabled() Then
            If Not RunAndClose Then
                e.Cancel = (System.Windows.Forms.MessageBox.Show("Si cierra la aplicación, ya no seguirá monitoreando las facturas en proceso de cancelación. ¿Cerrar de todos modos?", "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Restores the window from the tray icon. The double-click is ignored in unattended mode.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        If Not RunAndClose Then
            ShowForm()
        End If
    End Sub


#Region "De uso general"

    ''' <summary>
    ''' IIf returns an Object, which is converted to Boolean on return. Only index 2 yields False.
    ''' </summary>
    Private Function IsAutomaticEnabled() As Boolean
        Dim activo As Boolean = IIf(StartBarButtonItem.ImageOptions.LargeImageIndex = 2, False, True)
        Return activo
    End Function

    ''' <summary>
    ''' Reloads today's file, LOG\yyyyMMdd.txt under the current directory, into the list with one
    ''' item per line, so a restart shows the day's history. Any failure is swallowed and leaves the
    ''' list as it was.
    ''' </summary>
    Private Sub LoadLog()
        Try
            Dim logDir As String = IO.Path.Combine(System.Environment.CurrentDirectory, "LOG")
            Dim logFile As String = IO.Path.Combine(logDir, String.Format("{0}.txt", DateAndTime.Now.ToString("yyyyMMdd")))
            If IO.File.Exists(logFile) Then
                Dim lineas() As String = IO.File.ReadAllLines(logFile)
                For Each fila As String In lineas
                    LogListView.Items.Add(fila)
                Next
            End If
            LogListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
            LogListView.EnsureVisible(LogListView.Items.Count - 1)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Writes one entry to both the list and today's file. When today's file does not exist yet, as
    ''' on the first entry after midnight, the list is cleared so it shows only the current day.
    ''' Failures are rethrown with a "Log:" prefix, so callers that log inside a Catch can still
    ''' throw.
    ''' </summary>
    Private Sub Log(str As String, Optional ByVal ShowTime As Boolean = True)
        Try
            Dim logDir As String = IO.Path.Combine(System.Environment.CurrentDirectory, "LOG")
            Dim logFile As String = IO.Path.Combine(logDir, String.Format("{0}.txt", DateAndTime.Now.ToString("yyyyMMdd")))
            If Not IO.Directory.Exists(logDir) Then
                IO.Directory.CreateDirectory(logDir)
            End If
            If Not IO.File.Exists(logFile) Then
                LogListView.Items.Clear()
            End If
            Dim registro As String = String.Empty
            ' An empty string writes a blank line and vbNewLine writes a separator line. Other
            ' text gets a timestamp, as in "14:05:09 : 123 Aplicación ejecutada.", unless ShowTime
            ' is False. Every entry ends with a newline before it is appended.
            Select Case str
                Case String.Empty
                    registro = vbNewLine
                Case vbNewLine
                    registro = String.Format("----------------------------------------------------------------------------------------------------------------------------------------------------------------------{0}", vbNewLine)
                Case Else
                    If ShowTime Then
                        registro = String.Format("{0} {1}{2}", DateAndTime.Now.ToString("HH:mm:ss : fff"), str, vbNewLine)
                    Else
                        registro = String.Format("{0}{1}", str, vbNewLine)
                    End If
            End Select

            LogListView.Items.Add(registro)
            LogListView.EnsureVisible(LogListView.Items.Count - 1)
            IO.File.AppendAllText(logFile, registro)
        Catch ex As Exception
            Throw New Exception(String.Format("Log: {0} ", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Writes each string without a timestamp, and Nothing or an empty list writes nothing.
    ''' Monitorear uses it for the UUID lists the queries fill.
    ''' </summary>
    Private Sub Log(listStr As System.Collections.Generic.List(Of String))
        Try
            If Not listStr Is Nothing AndAlso listStr.Count > 0 Then
                For Each fila In listStr
                    Log(fila, False)
                Next
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' DoubleBuffered is a non-public instance property inherited from Control, so it is set
    ''' through reflection. Any failure is ignored and leaves the list unchanged.
    ''' </summary>
    Private Sub ListViewDoubleBuffered(ByVal Enabled As Boolean)
        Try
            Dim propertyInfo = GetType(System.Windows.Forms.ListView).GetProperty(
                    "DoubleBuffered",
                    System.Reflection.BindingFlags.Instance Or
                    System.Reflection.BindingFlags.NonPublic)
            propertyInfo.SetValue(Me.LogListView, Enabled, Nothing)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Acts only when the form is minimized and the tray icon is not yet shown. Repeated Resize
    ''' events therefore hide the window and show the three-second balloon only once.
    ''' </summary>
    Private Sub HideForm()
        If WindowState = FormWindowState.Minimized AndAlso Not NotifyIcon1.Visible Then
            Me.Hide()
            NotifyIcon1.Visible = True
            If Not RunAndClose Then
                NotifyIcon1.BalloonTipTitle = "Facturak. Cancelaciones pendientes."
                NotifyIcon1.BalloonTipText = "La aplicación seguirá ejecutandose en segundo plano."
                NotifyIcon1.ShowBalloonTip(3000)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reverses HideForm, using the tray icon's visibility as the sign that the window is hidden.
    ''' </summary>
    Private Sub ShowForm()
        If NotifyIcon1.Visible Then
            Me.Show()
            Me.WindowState = FormWindowState.Normal
            NotifyIcon1.Visible = False
        End If
    End Sub

#End Region


#Region "Métodos de la cancelación"

    ''' <summary>
    ''' A run is due when some daily hour has passed today and the last run did not already cover
    ''' it. Take hours 09:00 and 15:00 with the last run today at 10:30: at 16:00, 09:00 is skipped
    ''' and 15:00 returns True, while at 14:00 nothing is due. If the last run was on an earlier
    ''' day, no hour is skipped, so any hour already passed today triggers a run.
    ''' </summary>
    Private Function CheckTimeClientResponse() As Boolean
        Try
            Dim lastCheck As DateTime = LoadDateClientResponse()
            If Not CancelacionConfigInfo.DailyHours Is Nothing AndAlso CancelacionConfigInfo.DailyHours.Count > 0 Then
                For Each hora In CancelacionConfigInfo.DailyHours
                    If DateTime.Compare(DateAndTime.Now.Date, lastCheck.Date) = 0 Then
                        If lastCheck.TimeOfDay >= hora.Hour.TimeOfDay Then
                            Continue For
                        End If
                    End If
                    If DateAndTime.Now.TimeOfDay >= hora.Hour.TimeOfDay Then
                        Return True
                    End If
                Next
            End If

            ' Retry path, for example with Attemps 3, TimeAttemp 10 and a retry pending after a
            ' 10:00 run. A retry is allowed from 10:10, and Monitorear saves each run's time, so
            ' later retries are spaced 10 minutes from the previous run, up to three. The counter
            ' is raised here, before the run.
            If RetryClientResponse AndAlso AttempsCounterClientResponse < CancelacionConfigInfo.GeneralConfig.Attemps Then
                If DateTime.Compare(DateAndTime.Now, lastCheck.AddMinutes(CancelacionConfigInfo.GeneralConfig.TimeAttemp)) >= 0 Then
                    AttempsCounterClientResponse += 1
                    Return True
                End If
            End If

            Return False
        Catch ex As Exception
            Log(String.Format("CheckTimeClientResponse: {0} ", ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the stored timestamp with CDate under the current culture. Without a file, a timestamp
    ''' one day back is written and returned, so every hour already passed today counts as pending.
    ''' Unreadable content returns the same one-day-back value without rewriting the file.
    ''' </summary>
    Private Function LoadDateClientResponse() As DateTime
        Try
            If IO.File.Exists(ClientResponseFileName) Then
                Return CDate(IO.File.ReadAllText(ClientResponseFileName))
            Else
                Return SaveDateClientResponse(DateAndTime.Now.AddDays(-1))
            End If
        Catch ex As Exception
            Log(String.Format("LoadDateClientResponse {0}", ex.Message))
            Return DateAndTime.Now.AddDays(-1)
        End Try
    End Function

    ''' <summary>
    ''' The DateTime is written in its default string form for the current culture, which
    ''' LoadDateClientResponse parses back. A failed write is logged and the value is still
    ''' returned.
    ''' </summary>
    Private Function SaveDateClientResponse(ByVal CheckDate As DateTime) As DateTime
        Try
            IO.File.WriteAllText(ClientResponseFileName, CheckDate)
        Catch ex As Exception
            Log(String.Format("SaveDateClientResponse {0}", ex.Message))
        End Try
        Return CheckDate
    End Function

    ''' <summary>
    ''' Applies the same schedule and retry rules as CheckTimeClientResponse, using the supplier
    ''' timestamp file, retry flag and counter.
    ''' </summary>
    Private Function CheckTimeSupplierResponse() As Boolean
        Try
            Dim lastCheck As DateTime = LoadDateSupplierResponse()
            If Not CancelacionConfigInfo.DailyHours Is Nothing AndAlso CancelacionConfigInfo.DailyHours.Count > 0 Then
                For Each hora In CancelacionConfigInfo.DailyHours
                    If DateTime.Compare(DateAndTime.Now.Date, lastCheck.Date) = 0 Then
                        If lastCheck.TimeOfDay >= hora.Hour.TimeOfDay Then
                            Continue For
                        End If
                    End If
                    If DateAndTime.Now.TimeOfDay >= hora.Hour.TimeOfDay Then
                        Return True
                    End If
                Next
            End If

            If RetrySupplierResponse AndAlso AttempsCounterSupplierResponse < CancelacionConfigInfo.GeneralConfig.Attemps Then
                If DateTime.Compare(DateAndTime.Now, lastCheck.AddMinutes(CancelacionConfigInfo.GeneralConfig.TimeAttemp)) >= 0 Then
                    AttempsCounterSupplierResponse += 1
                    Return True
                End If
            End If

            Return False
        Catch ex As Exception
            Log(String.Format("CheckTimeSupplierResponse: {0} ", ex.Message))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Works like LoadDateClientResponse, for the supplier timestamp file.
    ''' </summary>
    Private Function LoadDateSupplierResponse() As DateTime
        Try
            If IO.File.Exists(SupplierResponseFileName) Then
                Return CDate(IO.File.ReadAllText(SupplierResponseFileName))
            Else
                Return SaveDateSupplierResponse(DateAndTime.Now.AddDays(-1))
            End If
        Catch ex As Exception
            Log(String.Format("LoadDateSupplierResponse {0}", ex.Message))
            Return DateAndTime.Now.AddDays(-1)
        End Try
    End Function

    Private Function SaveDateSupplierResponse(ByVal CheckDate As DateTime) As DateTime
        Try
            IO.File.WriteAllText(SupplierResponseFileName, CheckDate)
        Catch ex As Exception
            Log(String.Format("SaveDateSupplierResponse {0}", ex.Message))
        End Try
        Return CheckDate
    End Function

    ''' <summary>
    ''' Called at the start of a run on either side, so no configuration or start/stop action can
    ''' happen mid-run. Errors are ignored.
    ''' </summary>
    Private Sub DesactivarControles()
        Try
            BarButtonItem2.Enabled = False
            StartBarButtonItem.Enabled = False
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Re-enables Start, but enables the configuration button only when automatic mode is stopped,
    ''' matching the Start handler.
    ''' </summary>
    Private Sub ActivarControles()
        Try
            If Not IsAutomaticEnabled() Then
                BarButtonItem2.Enabled = True
            End If
            StartBarButtonItem.Enabled = True
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Needs a working connection for the company lookup. On any failure the error is rethrown with
    ''' an "Initialize:" prefix to the Load handler.
    ''' </summary>
    Private Sub Initialize()
        Try


            CancelacionBAL = New Facturak.BusinessLayer.CLS_CancelacionCFDI
            CancelacionBAL.Interface2Guardata = New Facturak.eFacturasWinForms.CLS_Interface2Guardata
            CancelacionBAL.InvoiceFunctions = New Facturak.eFacturasWinForms.CLS_Invoices

            Dim Compania As CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL().GetCompaniaInfo
            If Compania Is Nothing Then
                Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
            End If

            ' The default built here has one project entry with the current company RFC and
            ' project code. LoadOrSaveFromFile is called on it and its result replaces it. The
            ' file name uses ProjectId, so project code 5 gives CancelacionConfig_5.xml.
            CancelacionConfigInfo = New Satelites.CancelaNET.EntityObjects.CLS_CancelacionConfig_Info
            CancelacionConfigInfo.ProjectsConfig.Add(New Satelites.CancelaNET.EntityObjects.CancelacionConfigProjectsConfig With {.RFC = Compania.Rfc,
                                                                                                                       .ProjectId = PROCNASA.GLOBAL.CONFIG.ProjectCode})
            CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile(String.Format("CancelacionConfig_{0}.xml", ProjectId))
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                CancelacionConfigInfo.GeneralConfig.Attemps = 0
            End If

            ' Unattended mode forces automatic processing in the loaded object, whatever the file
            ' says, so the click below starts the timer.
            If RunAndClose Then
                CancelacionConfigInfo.GeneralConfig.AutomaticEnabled = True
            End If
            If CancelacionConfigInfo.GeneralConfig.AutomaticEnabled Then
                StartBarButtonItem.PerformClick()
            End If

            ' Calling both loaders creates each missing timestamp file, set one day back.
            ClientResponseFileName = IO.Path.Combine(Environment.CurrentDirectory, "ClientResponse.date")
            SupplierResponseFileName = IO.Path.Combine(Environment.CurrentDirectory, "SupplierResponse.date")
            LoadDateClientResponse()
            LoadDateSupplierResponse()

        Catch ex As Exception
            Throw New Exception(String.Format("Initialize: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Runs the client side and then the supplier side, each only when due or in unattended mode.
    ''' For each project it switches the global connection and queries. It gathers the found UUIDs
    ''' per project and the matching cancellation rows in tblEmisor or tblReceptor, then records the
    ''' run time. If either side ran, it notifies each project's administrators, exports the rows to
    ''' spreadsheets and emails them to the general administrator. The global connection settings
    ''' stay on the last project switched to.
    ''' </summary>
    Private Sub Monitorear()
        Dim msg As String = String.Empty
        ' Keyed by project id. The client side adds each project's list and the supplier side
        ' appends to it, so notifications carry both sides' UUIDs for that project.
        Dim UUIDs As New Dictionary(Of Integer, List(Of String))
        Dim tblEmisor As New DataTable
        Dim tblReceptor As New DataTable

        If CancelacionConfigInfo.GeneralConfig.SearchForClientCancellation Then
            Try
                ' Unattended mode runs regardless of the processing flag and the schedule.
                ' Otherwise CheckTimeClientResponse decides, and it may raise the retry counter.
                If (Not ProcessingClientResponse AndAlso CheckTimeClientResponse()) OrElse RunAndClose Then
                    Processing = True
                    ProcessingClientResponse = True
                    ListViewDoubleBuffered(False)
                    DesactivarControles()
                    SetProgramMessage("Espere. Procesando... (Clientes)")

                    ' msg feeds the tray balloon at the end. The retry text is appended without a
                    ' separator, as in "Consulta realizada, Clientes.Reintento: 1/3".
                    msg += "Consulta realizada, Clientes."
                    Dim reintentos As String = String.Empty
                    If RetryClientResponse AndAlso AttempsCounterClientResponse > 0 Then
                        reintentos = String.Format("Reintento: {0}/{1}", AttempsCounterClientResponse, CancelacionConfigInfo.GeneralConfig.Attemps)
                        msg += reintentos
                    End If
                    Log(vbNewLine)
                    Log(String.Concat("PROCESO EJECUTADO: Consultando respuestas de cancelación de clientes. ", reintentos))

                    For Each Myproject In CancelacionConfigInfo.ProjectsConfig
                        Try
                            ' Repoints the global connection settings to this company's databases,
                            ' so the BAL and CLS_CompaniaBAL calls below act on it. If this
                            ' returns False, the company is skipped and the error is logged.
                            If Not ChangeConfig99Connection(Myproject.ProjectId) Then
                                Throw New Exception("No se pudo cambiar la conexión a la Empresa configurada.")
                            End If
                            Dim Compania As CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL().GetCompaniaInfo
                            If Compania Is Nothing Then
                                Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
                            End If
                            Log(String.Format("Consultando Empresa [{0}]", Compania.Rfc))

                            Dim UUIDsConsultados As New List(Of String)
                            Dim BAL As New Facturak.BusinessLayer.CLS_CancelacionCFDI
                            ' The query fills UUIDsConsultados and also exposes
                            ' LastConsultedUUIDs, which is used to fetch the cancellation rows for
                            ' the spreadsheet.
                            RetryClientResponse = Not BAL.ConsultarRespuestasPendientesDeClientes(CancelacionConfigInfo.GeneralConfig.AfterHour,
                                                                                                  UUIDsConsultados,
                                                                                                  Nothing,
                                                                                                  False,
                                                                                                  Nothing)

                            If BAL.LastConsultedUUIDs IsNot Nothing AndAlso BAL.LastConsultedUUIDs.Count > 0 Then
                                Dim dt As DataTable = (New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL).GetCancelaciones(BAL.LastConsultedUUIDs)
                                If dt IsNot Nothing Then
                                    ' Merging keeps the rows from all projects in one table.
                                    tblEmisor.Merge(dt)
                                End If
                            End If
                            ' Add throws if two configured entries share a project id. The Catch
                            ' below then logs it under that entry's RFC and the loop continues.
                            UUIDs.Add(Myproject.ProjectId, UUIDsConsultados)
                            Log(UUIDsConsultados)
                        Catch ex As Exception
                            Log(String.Format("{0}: {1}", Myproject.RFC, ex.Message))
                        End Try
                    Next
                    ' The counter resets only when no retry is pending, so consecutive failed runs
                    ' keep counting toward Attemps.
                    If Not RetryClientResponse Then
                        AttempsCounterClientResponse = 0
                    End If
                    ' Saved after every run, retries included, so both the daily-hour skip test
                    ' and the retry delay measure from now.
                    SaveDateClientResponse(DateAndTime.Now)
                End If
            Catch ex As Exception
                Log(String.Format("Error al monitorear la respuesta de cancelación de los clientes: {0}", ex.Message))
            End Try
        End If
        If CancelacionConfigInfo.GeneralConfig.SearchForSupplierCancellation Then
            Try
                ' Uses the same gate as the client side, with the supplier flag and schedule.
                If (Not ProcessingSupplierResponse AndAlso CheckTimeSupplierResponse()) OrElse RunAndClose Then
                    Processing = True
                    ProcessingSupplierResponse = True
                    ListViewDoubleBuffered(False)
                    DesactivarControles()
                    SetProgramMessage("Espere. Procesando... (Proveedores)")
                    ' Puts the supplier line below the client line when both sides ran in the same
                    ' tick.
                    If Not String.IsNullOrWhiteSpace(msg) Then
                        msg += vbNewLine
                    End If
                    msg += "Consulta realizada, Proveedores."

                    Dim reintentos As String = String.Empty
                    If RetrySupplierResponse AndAlso AttempsCounterSupplierResponse > 0 Then
                        reintentos = String.Format("Reintento: {0}/{1}", AttempsCounterSupplierResponse, CancelacionConfigInfo.GeneralConfig.Attemps)
                        msg += reintentos
                    End If
                    Log(vbNewLine)
                    Log(String.Concat("PROCESO EJECUTADO: Consultando solicitudes de cancelación de proveedores. ", reintentos))
                    For Each Myproject In CancelacionConfigInfo.ProjectsConfig
                        Try
                            If Not ChangeConfig99Connection(Myproject.ProjectId) Then
                                Throw New Exception("No se pudo cambiar la conexión a la Empresa configurada.")
                            End If
                            Dim Compania As CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo = New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL().GetCompaniaInfo
                            If Compania Is Nothing Then
                                Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
                            End If
                            Log(String.Format("Consultando Empresa [{0}]", Compania.Rfc))

                            Dim UUIDsConsultados As New List(Of String)
                            Dim BAL As New Facturak.BusinessLayer.CLS_CancelacionCFDI
                            RetrySupplierResponse = Not BAL.ConsultarRespuestasPendientesAProveedores(UUIDsConsultados, False)
                            ' Called after every supplier query, whatever its result.
                            BAL.AutoCompletarInformacionComprobantes()

                            If BAL.LastConsultedUUIDs IsNot Nothing AndAlso BAL.LastConsultedUUIDs.Count > 0 Then
                                Dim dt As DataTable = (New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL).GetCancelaciones(BAL.LastConsultedUUIDs)
                                If dt IsNot Nothing Then
                                    tblReceptor.Merge(dt)
                                End If
                            End If

                            ' If the client side already stored a list for this project, the
                            ' supplier UUIDs are appended to it. Otherwise a new entry is added.
                            If UUIDs.ContainsKey(Myproject.ProjectId) Then
                                Dim UUIDsList As List(Of String) = UUIDs(Myproject.ProjectId)
                                If UUIDsList Is Nothing Then
                                    UUIDsList = New List(Of String)
                                End If
                                UUIDsList.AddRange(UUIDsConsultados)
                                UUIDs(Myproject.ProjectId) = UUIDsList
                            Else
                                UUIDs.Add(Myproject.ProjectId, UUIDsConsultados)
                            End If

                            Log(UUIDsConsultados)
                        Catch ex As Exception
                            Log(String.Format("{0}: {1}", Myproject.RFC, ex.Message))
                        End Try
                    Next
                    If Not RetrySupplierResponse Then
                        AttempsCounterSupplierResponse = 0
                    End If
                    ' Stamps the run time as the client side does, in the supplier file.
                    SaveDateSupplierResponse(DateAndTime.Now)
                End If
            Catch ex As Exception
                Log(String.Format("Error al monitorear las cancelaciones por responder a los proveedores: {0}", ex.Message))
            End Try
        End If
        Try
            ' The balloon appears only while the window is hidden in the tray and at least one
            ' side ran.
            If NotifyIcon1.Visible AndAlso Not String.IsNullOrEmpty(msg.Trim) Then
                NotifyIcon1.BalloonTipTitle = "MINETRA - Consulta de cancelaciones."
                NotifyIcon1.BalloonTipText = String.Format("{0}", msg)
                NotifyIcon1.ShowBalloonTip(5000)
            End If

            If Processing Then
                ' Switches to each project before notifying, so the shared CancelacionBAL works
                ' against that company. A project whose query failed before its list was stored
                ' has no key, so the lookup throws and is logged under its RFC.
                For Each Myproject In CancelacionConfigInfo.ProjectsConfig
                    Try
                        ChangeConfig99Connection(Myproject.ProjectId)
                        Log(vbNewLine)
                        If CancelacionBAL.NotificarAdministrador(UUIDs(Myproject.ProjectId)) Then
                            Log(String.Format("Notificación enviada al(a los) administrador(es).[{0}]", Myproject.RFC))
                        End If
                    Catch ex As Exception
                        Log(String.Format("{0}: {1}", Myproject.RFC, ex.Message))
                    End Try
                Next
                Try
                    Dim tmpDir As String = IO.Path.Combine(Environment.CurrentDirectory, "Temp")
                    If Not IO.Directory.Exists(tmpDir) Then
                        IO.Directory.CreateDirectory(tmpDir)
                    End If

                    Dim attachs As New List(Of String)
                    If tblEmisor IsNot Nothing AndAlso tblEmisor.Rows.Count > 0 Then
                        ' eCancelacion holds the readable status derived from EstatusCancelacion
                        ' for each row. The column is added only if missing, since the merged
                        ' table may already carry it.
                        If Not tblEmisor.Columns.Contains("eCancelacion") Then
                            tblEmisor.Columns.Add("eCancelacion")
                        End If
                        For Each fila As DataRow In tblEmisor.Rows()
                            fila("eCancelacion") = Facturak.BusinessLayer.CLS_CancelacionCFDI.GetEstatusCancelacion(fila("EstatusCancelacion"))
                        Next
                        ' The grid is bound to the table, grouped by issuer RFC when that column
                        ' exists, and exported. The same grid is then reused for the supplier
                        ' table below.
                        CfdGridControl.DataSource = tblEmisor
                        Dim col As DevExpress.XtraGrid.Columns.GridColumn = CfdGridView.Columns("RFCEmisor")
                        If Not col Is Nothing Then
                            CfdGridView.Columns(col.FieldName).Group()
                        End If
                        Dim file As String = IO.Path.Combine(tmpDir, "CancelacionesClientes.xls")
                        CfdGridControl.ExportToXls(file)
                        attachs.Add(file)
                    End If

                    If tblReceptor IsNot Nothing AndAlso tblReceptor.Rows.Count > 0 Then
                        If Not tblReceptor.Columns.Contains("eCancelacion") Then
                            tblReceptor.Columns.Add("eCancelacion")
                        End If
                        For Each fila As DataRow In tblReceptor.Rows()
                            fila("eCancelacion") = Facturak.BusinessLayer.CLS_CancelacionCFDI.GetEstatusCancelacion(fila("EstatusCancelacion"))
                        Next
                        CfdGridControl.DataSource = tblReceptor
                        Dim col As DevExpress.XtraGrid.Columns.GridColumn = CfdGridView.Columns("RFCReceptor")
                        If Not col Is Nothing Then
                            CfdGridView.Columns(col.FieldName).Group()
                        End If
                        Dim file As String = IO.Path.Combine(tmpDir, "CancelacionesProveedores.xls")
                        CfdGridControl.ExportToXls(file)
                        attachs.Add(file)
                    End If

                    ' Email is sent only when at least one spreadsheet was produced and email
                    ' settings exist. The configured password is passed through Decrypt before
                    ' use.
                    If attachs IsNot Nothing AndAlso attachs.Count > 0 AndAlso Not CancelacionConfigInfo.EmailConfig Is Nothing Then
                        Dim emailSender As New PROCNASA.EntityObjects.CLS_EmailSenderInfo
                        emailSender.SmtpServer = CancelacionConfigInfo.EmailConfig.Server
                        emailSender.SmtpPort = CancelacionConfigInfo.EmailConfig.Port
                        emailSender.SmtpLogin = CancelacionConfigInfo.EmailConfig.Login
                        emailSender.SmtpPassword = PROCNASA.BusinessLayer.CLS_Encryption.Decrypt(CancelacionConfigInfo.EmailConfig.Password)
                        emailSender.EnableSSL = CancelacionConfigInfo.EmailConfig.EnableSSL
                        emailSender.HighPriority = True
                        emailSender.DisplayName = "Cancelaciones Pendientes"
                        emailSender.Subject = "Cancelaciones Pendientes"
                        emailSender.Body = "Comprobantes que se encuentran en proceso de cancelación. (Ver archivos adjuntos)."
                        emailSender.Sender = emailSender.SmtpLogin
                        emailSender.ReceiverList = New Collections.Specialized.StringCollection
                        emailSender.ReceiverList.Add(CancelacionConfigInfo.GeneralConfig.AdminEmail)

                        If emailSender Is Nothing Then
                            Throw New Exception("No se ha cargado correctamente la configuración para el envío de correo.")
                        ElseIf String.IsNullOrWhiteSpace(emailSender.SmtpServer) OrElse emailSender.SmtpPort <= 0 _
                        OrElse String.IsNullOrWhiteSpace(emailSender.SmtpLogin) OrElse String.IsNullOrWhiteSpace(emailSender.SmtpPassword) Then
                            ' Reached when the server, login or password is blank or the port is
                            ' not positive.
                            Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración.")

                        Else
                            ' Only non-blank, well-formed addresses are kept. Because the list
                            ' holds only AdminEmail, a blank or malformed address leads to the
                            ' exception below.
                            Dim validReceivers As New List(Of String)
                            For Each receiver As String In emailSender.ReceiverList
                                If Not String.IsNullOrWhiteSpace(receiver) AndAlso PROCNASA.BusinessLayer.CLS_Email.IsValidEmailAddress(receiver) Then
                                    validReceivers.Add(receiver)
                                End If
                            Next
                            If validReceivers.Count <= 0 Then
                                Throw New Exception("No se ha configurado correctamente el correo del receptor")
                            Else
                                PROCNASA.BusinessLayer.CLS_Email.SendEmailMessage(emailSender.SmtpServer,
                                                                                  emailSender.SmtpPort,
                                                                                  emailSender.SmtpLogin,
                                                                                  emailSender.SmtpPassword,
                                                                                  emailSender.Sender,
                                                                                  emailSender.DisplayName,
                                                                                  validReceivers,
                                                                                  emailSender.Subject,
                                                                                  emailSender.Body,
                                                                                  False,
                                                                                  True,
                                                                                  attachs,
                                                                                  emailSender.EnableSSL)
                            End If
                        End If
                        ' Sits after the validation chain, so it is reached only when no
                        ' validation exception was thrown.
                        Log(String.Format("Notificación de comprobantes encontrados enviado al administrador general: {0} ",
                                          CancelacionConfigInfo.GeneralConfig.AdminEmail))

                        Try
                            ' Deletion runs only after a send attempt. Any exception above skips
                            ' it through the outer Catch and leaves the files in Temp, and
                            ' deletion errors are ignored.
                            For Each file As String In attachs
                                If Not String.IsNullOrWhiteSpace(file) AndAlso System.IO.File.Exists(file) Then
                                    System.IO.File.Delete(file)
                                End If

                            Next
                        Catch

                        End Try

                    End If
                Catch ex As Exception
                    Log(ex.Message)
                End Try
            End If

        Catch ex As Exception
            Log(ex.Message)
        Finally
            ' Both flags are always cleared, so later ticks can consult the schedules again. The
            ' controls and double buffering are restored only when a run actually happened.
            ProcessingClientResponse = False
            ProcessingSupplierResponse = False
            If Processing Then
                ListViewDoubleBuffered(True)
                ActivarControles()
                SetProgramMessage("")
                Processing = False
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Points the global configuration at the given project. The project is looked up locally first
    ''' and then through the license service. When found with a positive Id, its name, license data,
    ''' project code and the three connection strings, with their CONN_STRING aliases, are
    ''' rewritten. Returns False for an id of zero or less, for a project not found, or on any
    ''' exception.
    ''' </summary>
    Public Function ChangeConfig99Connection(ByVal ProjectId As Integer) As Boolean
        Dim isValid As Boolean = False
        Try
            If ProjectId > 0 Then
                Dim SAT_License As New CoreFoundation.Chk_Net.BusinessLayer.CLS_LicenseServiceProxy
                ' Its result is not used; the call only has to happen before the lookups.
                SAT_License.LicenseServiceActive()
                Dim SATProject As CoreFoundation.CHK_NET.EntityObjects.CLS_ProjectInfo = New CoreFoundation.Chk_Net.BusinessLayer.CLS_Project().GetProjectFromSys(ProjectId)
                If SATProject Is Nothing Then
                    SATProject = SAT_License.GetProject(ProjectId)
                End If

                Dim ErrorMsg As String = String.Empty
                If Not SATProject Is Nothing AndAlso SATProject.Id > 0 Then
                    With PROCNASA.GLOBAL.CONFIG
                        .ProjectName = SATProject.ConfigurationName
                        .LicenseSerial = SATProject.LicenseSerial
                        .LicenseObjectId = SATProject.LicenseObjectId
                        .ProjectCode = SATProject.Id
                        ' Each string is built from the project's own server, user, password and
                        ' database for that store.
                        .SystemConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(SATProject.EbookServer, SATProject.EbookUser, SATProject.EbookPassword, SATProject.EbookDatabase)
                        .EstuderConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(SATProject.EstuderServer, SATProject.EstuderUser, SATProject.EstuderPassword, SATProject.EstuderDatabase)
                        .PassConnectionString = PROCNASA.DataAccess.SqlHelper.BuildSQLConnectionString(SATProject.PasswordServer, SATProject.PasswordUser, SATProject.PasswordPassword, SATProject.PasswordDatabase)
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString
                    End With
                    isValid = True
                End If
            End If
        Catch
        End Try
        Return isValid
    End Function

#End Region

End Class
End Namespace
