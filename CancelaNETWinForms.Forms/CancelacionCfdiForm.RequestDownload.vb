' Runs the cancellation-request screen. When shown, it loads configuration off the UI thread,
' groups the grid by receiver RFC, loads pending rows and starts a refresh timer, and it may then
' start a query. A query installs the scraper and then handles each configured project in turn: it
' switches the connection, fetches requests through the business layer and records their UUIDs. A
' failure in one project is reported without stopping the others. Helpers that run under Task.Run
' reach the UI through Invoke. ProcessAuto decides whether results go to BitProcessAutomatic
' followed by closing the form, or to message boxes.
Imports DevExpress.XtraBars.Ribbon
Imports LORVAVEX.MINETRA.WinForms
Imports DevExpress.LookAndFeel
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports DevExpress.XtraBars
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer

Partial Public Class CancelacionCfdiForm
  Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "DECLARATIONS"
#End Region

#Region "EVENTS"
  Private Sub ShowDocumentationForm(ByVal uuid As String)
    Try '**************************************************************************************************************
      ' The Using block disposes the modal form once ShowDialog returns.
      Using managerForm As New xCNP150010
        managerForm.UUID = uuid
        managerForm.ShowDialog()
      End Using
    Catch ex As Exception '--------------------------------------------------------------------------------------------
      ' Rethrows with the method name as a prefix, so only the message survives and the original
      ' stack trace is lost.
      Throw New Exception(String.Format("ShowDocumentationForm: {0}", ex.Message))
    End Try '----------------------------------------------------------------------------------------------------------
  End Sub
  Private Sub TimerRefresh()
    Try '**************************************************************************************************************

      RefreshTimer = New Timer
      RefreshTimer.Interval = WaitTime
      RefreshTimer.Enabled = True

      ' The handler is attached to a new Timer on each call, so callers should guard on
      ' RefreshTimer being Nothing, as the Shown handler does.
      AddHandler RefreshTimer.Tick, AddressOf TimerTick

      ' Runs one tick right away, so the first refresh does not wait a full WaitTime interval.
      TimerTick(RefreshTimer, Nothing)

    Catch ex As Exception '--------------------------------------------------------------------------------------------
      Throw New Exception(String.Format("TimerRefresh:{0}", ex.Message))
    End Try '----------------------------------------------------------------------------------------------------------
  End Sub
#End Region

#Region "FUNCTIONS"
  ''' <summary>
  ''' Returns True when any project failed. For example, with three projects and the second one
  ''' failing, the first and third still record their UUIDs and the result is True.
  ''' </summary>
  Private Function GetCancellationRequestsMulticompany() As Boolean
    Dim hasErrors As Boolean = False
    Try
      For Each project As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
        Try
          ' Builds a counter label such as "2 de 3: RFC" from IndexOf plus one and the list count.
          Dim text As String = String.Format("{0} de {1}: {2}", CancelacionConfigInfo.ProjectsConfig.IndexOf(project) + 1, CancelacionConfigInfo.ProjectsConfig.Count, project.RFC.ToUpper)
          Progress(text, "Cambiando conexión...")
          ' The connection must be switched before GetCancellationRequests runs, because the
          ' business layer queries whichever project connection is current.
          ChangeConfig99Connection(project.ProjectId)
          Progress(text, "Iniciando consulta...")
          Dim dt As List(Of CLS_FacturasCancelacion_Info) = GetCancellationRequests()
          Dim uuids As List(Of String) = dt.Select(Function(x) x.UUID).ToList
          AddToLoadedUuids(project.RFC, uuids)
        Catch ex As Exception
          ' The failure is caught per project, so the loop moves on to the next project instead of
          ' aborting the whole run.
          hasErrors = True
          Dim message As String = String.Format("Ocurrió un conflicto al consultar las solicitudes de cancelación.{0}Id de proyecto: {1}{0}RFC: {2}{0}Error: {3}", Environment.NewLine, project.ProjectId, project.RFC, ex.Message)
          If ProcessAuto Then
            BitProcessAutomatic(message)
          Else
            ' This runs on a Task.Run thread, so it goes through ShowMessageBox, which marshals
            ' the call with Invoke.
            ShowMessageBox(message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
          End If
        End Try
      Next project
    Catch
      ' Failures outside the per-project handler, such as a null ProjectsConfig, are only reported
      ' through the return value.
      hasErrors = True
    End Try
    Return hasErrors
  End Function
  Private Function GetCancellationRequests() As List(Of CLS_FacturasCancelacion_Info)

    Dim bl As New CLS_CancellationRequests_BAL
    bl.Callback = Callback

    ' The list is fetched before the XML import and auto-complete steps below, so the returned
    ' rows do not reflect changes those steps make.
    Dim dt As List(Of CLS_FacturasCancelacion_Info) = bl.GetCancellationRequests
    Dim dataSource As String = Nothing
    If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.GeneralConfig IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.DataSource) Then
      ' The value is trimmed and upper-cased only for the comparisons. If the configuration or its
      ' DataSource is missing, dataSource stays Nothing and both later steps are skipped.
      dataSource = CancelacionConfigInfo.GeneralConfig.DataSource.Trim.ToUpper()
    End If

    If dataSource = "SAT" Then
      bl.DownloadAndImportXmls()
    End If

    If Not String.IsNullOrWhiteSpace(dataSource) Then
      ' Passes the raw, untrimmed DataSource. Reading it here is safe because a non-blank
      ' dataSource implies that both configuration objects exist.
      bl.AutoCompleteCancellationsRequests(CancelacionConfigInfo.GeneralConfig.DataSource)
    End If

    Return dt

  End Function
  Private Function InstallScraper() As Boolean
    Try
      Dim bl As New CLS_Downloader_BAL
      Dim message As String = bl.InstallPhpScraper()
      If Not String.IsNullOrWhiteSpace(message) Then
        If message.ToLower.Contains("redist.exe") Then
          Invoke(Sub()

                 End Sub)
        End If
      End If
      ' Success means only that no exception was thrown; the returned message is not treated as a
      ' failure.
      Return True
    Catch ex As Exception
      Dim message As String = String.Format("Hubo un conflicto al instalar el scraper: {0}", ex.Message)
      If ProcessAuto Then
        BitProcessAutomatic(message)
        ' MeClose uses Invoke because this method runs under Task.Run.
        MeClose()
      Else
        ShowMessageBox(message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End If
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Moves forward until the counter reaches 3, adding the current counter value in days on each
  ''' pass. Only weekdays advance the counter, and the time of day is kept. For a Monday request:
  ''' plus 1 gives Tuesday (counter 2), plus 2 gives Thursday (counter 3), so it returns Thursday.
  ''' For a Friday request: Saturday, Sunday, Monday (counter 2), then plus 2 gives Wednesday.
  ''' </summary>
  Private Function GetEstimatedExpirationDate(ByVal request_date As Date) As Date
    Dim expirationDate As Date = request_date
    Dim businessDays As Integer = 1
    While businessDays < 3
      expirationDate = expirationDate.AddDays(businessDays)
      If expirationDate.DayOfWeek <> DayOfWeek.Saturday AndAlso expirationDate.DayOfWeek <> DayOfWeek.Sunday Then
        businessDays += 1
      End If
    End While
    Return expirationDate
  End Function
#End Region

#Region "CONTROL METHODS"
  Private Sub Progress(ByVal description As String)
    Progress("Espere un momento.", description)
  End Sub
  Private Sub Progress(ByVal caption As String, ByVal description As String)
    ' With no Callback set, progress updates are silently dropped.
    If Callback IsNot Nothing Then
      Callback.FireEvent(New CLS_BackgroundResponseInfo() With {
        .StepCustom = "PROGRESS",
        .MssgGral = caption,
        .MssgDet = description
        })
    End If
  End Sub
  Private Sub EnableButtons(ByVal enabled As Boolean)
    Try
      For Each page As RibbonPage In Ribbon.Pages
        For Each group As RibbonPageGroup In page.Groups
          ' Enables or disables whole ribbon groups rather than individual items; any exception is
          ' swallowed.
          group.Enabled = enabled
        Next
      Next
    Catch

    End Try
  End Sub
  Private Sub ShowMessageBox(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon)
    Try
      ' Invoke blocks the calling background thread until the box is closed. If the handle is
      ' gone, the failure is ignored.
      Invoke(Sub() MessageBox.Show(text, caption, buttons, icon))
    Catch

    End Try
  End Sub
  Private Sub MeClose()
    Invoke(Sub() Close())
  End Sub
  Private Function ChangeConfig99ConnectionByRFCAsync(ByVal rfc As String) As Task(Of Boolean)
    ' Wraps the synchronous call so the UI thread can await it.
    Return Task.Run(Function() ChangeConfig99ConnectionByRFC(rfc))
  End Function
#End Region

#Region "EVENTS"
  Private Async Sub CancelacionCfdiForm_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    Dim loadClosed As Boolean = False
    Try

      ImageSplash.Show("Espere un momento", "Cargado configuración...")

      ' Loads configuration on a worker thread; every step below depends on CancelacionConfigInfo
      ' being filled in.
      Await Task.Run(AddressOf LoadXMLConfig)

      If CancelacionConfigInfo IsNot Nothing AndAlso CancelacionConfigInfo.ProjectsConfig IsNot Nothing Then
        If CancelacionConfigInfo.ProjectsConfig.Count = 1 Then
          ' One project appends its RFC to the title, several append "[MULTIEMPRESA]", and none
          ' leaves the title unchanged.
          Text = Text & String.Format("[{0}]", CancelacionConfigInfo.ProjectsConfig(0).RFC)
        ElseIf CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
          Text = Text & "[MULTIEMPRESA]"
        End If
      End If

      ' Grouping by receiver RFC creates group rows, which ObtenerSolicitudesSeleccionadas must
      ' later filter out.
      RFCReceptorGridColumn.GroupIndex = 0
      RFCReceptorGridColumn.Group()
      VerAcuseXmlBarButtonItem.Visibility = BarItemVisibility.Never

      Await GetLastConsultDate()

      ShowButtonsForResponse(True)


      ImageSplash.SetDescription("Cargando solicitudes de cancelación...")
      Await LoadPendientes(True)
      ' Starts the timer only once, so running the load again does not attach a second Tick
      ' handler.
      If RefreshTimer Is Nothing Then
        TimerRefresh()
      End If

      Try
        Dim _myGridControl As New LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_xtraGridControl
        ' A missing or invalid saved layout is ignored so that the form still opens.
        _myGridControl.RestoreDevexpressLayout(Name, "1", FacturasGridView)
      Catch
      End Try

      FacturasGridView.ExpandAllGroups()
      FacturasGridControl.Refresh()
      FacturasGridView.BestFitColumns()
    Catch ex As Exception
      ImageSplash.Hide()
      If ProcessAuto Then
        BitProcessAutomatic(ex.Message)
        ' Marks the form as closed so the Finally block does not start a query on it.
        loadClosed = True
        Close()
      Else
        MessageBox.Show(String.Format("xCNP180014_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End If
    Finally
      ImageSplash.Hide()
      ' This runs from Finally, so the query is also triggered after the load fails, unless the form was closed.
      If Not loadClosed AndAlso (ProcessAuto OrElse LongTimeSinceLastConsult()) Then
        ConsultarPendientesBarButtonItem.PerformClick()
      End If
      EnableButtons(True)
    End Try
  End Sub
  Private Async Sub ConsultarPendientesBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ConsultarPendientesBarButtonItem.ItemClick
    ' bEnableEvents is a reentrancy guard: clicks are ignored until the Finally block sets it back
    ' to True.
    If Not bEnableEvents Then Exit Sub
    bEnableEvents = False
    EnableButtons(False)
    Try
      ImageSplash.Show("Espere un momento", "Cargado configuración...")

      Dim bl As New CLS_GeneralConfigBAL
      If gGeneralConfig Is Nothing Then
        ' The general configuration is loaded once and then reused on later clicks.
        gGeneralConfig = bl.LoadGeneralConfiguracion()
      End If

      If Not ProcessAuto Then
        ImageSplash.Hide()
        Dim msg As String = ""
        If show_message_time_without_consult AndAlso LongTimeSinceLastConsult() Then
          msg = String.Format("Han pasado {0} horas sin realizar una consulta.", elapsed_hours_without_consult) & vbNewLine
        End If

        ' Cleared so the elapsed-hours notice appears in at most one confirmation prompt from this
        ' handler.
        show_message_time_without_consult = False
        If MessageBox.Show(msg & "¿Consultar las solicitudes de cancelación?", "Consulta SAT", MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
          ' Exit Try still runs Finally, which restores the splash, the buttons and the event
          ' flag.
          Exit Try
        End If

      End If

      ImageSplash.Show()
      ImageSplash.SetDescription("Descargando scraper...")
      Dim tskInstallScraper As Task(Of Boolean) = Task.Run(AddressOf InstallScraper)
      Await tskInstallScraper
      ' When installation fails, InstallScraper has already reported it, so the query is skipped
      ' here without a further message.
      If tskInstallScraper.Result Then
        ImageSplash.SetDescription("Consultando en el SAT...")
        SetProgramMessage("Consultando...")
        Dim tskGetCancellationRequestsMutlicompany As Task(Of Boolean)
        tskGetCancellationRequestsMutlicompany = Task.Run(AddressOf GetCancellationRequestsMulticompany)
        ' Awaiting keeps the UI responsive while each project is queried on a worker thread.
        Await tskGetCancellationRequestsMutlicompany
        ImageSplash.SetCaption("Finalizando consulta")

        ImageSplash.SetDescription("Actualizando tabla...")
        Await LoadPendientes(True)
        FacturasGridView.BestFitColumns()
        Await GetLastConsultDate()
        ' Runs one tick manually so the refresh happens now rather than at the next interval.
        TimerTick(RefreshTimer, Nothing)
        ImageSplash.Hide()
        Dim msg As String = "Consulta finalizada correctamente."
        ' A True result means at least one project failed.
        If tskGetCancellationRequestsMutlicompany.Result Then
          msg = "Consulta finalizada con errores."
        End If
        If ProcessAuto Then
          BitProcessAutomatic(msg)
          Close()
        Else
          MessageBox.Show(msg, "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

      End If
    Catch ex As Exception
      ImageSplash.Hide()
      Dim message As String = String.Format("Ocurrió un error: {0}", ex.Message)
      If ProcessAuto Then
        BitProcessAutomatic(message)
        Close()
      Else
        MessageBox.Show(message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
      End If
    Finally
      ImageSplash.Hide()
      SetProgramMessage(String.Empty)
      bEnableEvents = True
      EnableButtons(True)
    End Try
  End Sub
#End Region

#Region "Aceptar Solicitudes/Cancelar comprobantes"
  Private Sub ObtenerSolicitudesSeleccionadas(AceptarSolicitud As Boolean)
    Try '**************************************************************************************************************
      Dim arrOfRowsSelected() As Integer
      Dim rowsSelected As New List(Of Integer)


      arrOfRowsSelected = FacturasGridView.GetSelectedRows()
      For i As Integer = 0 To arrOfRowsSelected.Length - 1
        Dim rowHandle As Integer = arrOfRowsSelected(i)
        ' Group rows have their own handles in the selection and carry no UUID, so they are
        ' skipped.
        If Not FacturasGridView.IsGroupRow(rowHandle) Then
          rowsSelected.Add(rowHandle)
        End If
      Next i

      If rowsSelected.Count <= 0 Then
        MessageBox.Show("No se ha seleccionado ningún comprobante.", "Información",
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return
      End If

      Dim uuids As New List(Of String)
      For Each rowHandle As Integer In rowsSelected
        ' The display text is converted implicitly to Double. Non-numeric text throws, and the
        ' Catch below rethrows it with the method prefix.
        Dim status As Double = FacturasGridView.GetRowCellDisplayText(rowHandle, "EstatusCancelacion".ToUpper)
        ' Only rows whose status equals 6 are passed on; if none match, the method ends without
        ' showing anything.
        If status = 6 Then
          uuids.Add(FacturasGridView.GetRowCellDisplayText(rowHandle, "UUID"))
        End If
      Next rowHandle

      If uuids IsNot Nothing AndAlso uuids.Count > 0 Then

        ' Hands the collected UUIDs and the accept flag to the response form, which is shown
        ' modally.
        Dim solicitudForm = New CancelacionResponseForm With {.UUIDs = uuids, .AceptarSolicitudes = AceptarSolicitud}
        solicitudForm.ShowDialog()
      End If

    Catch ex As Exception '--------------------------------------------------------------------------------------------
      Throw New Exception(String.Format("ObtenerSolicitudesSeleccionadas: {0}", ex.Message))
    End Try '----------------------------------------------------------------------------------------------------------
  End Sub
#End Region


End Class
