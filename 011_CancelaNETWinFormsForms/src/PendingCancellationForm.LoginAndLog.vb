' Keeps the pending-cancellation grid and its RFC-to-UUID lookup current, signs in to the SAT
' portal, writes daily text logs, and opens a documentation window for the chosen invoice.
' ActualizarTabla refreshes the grid data and rebuilds LoadedUUIDsDictionary from the bound
' DataTable. LoginSat shows a login dialog up to three times. After a valid login it starts a
' hidden browser at the portal home, with the shared CLS_SATProcess step and link already set. LOG
' and BitProcessAutomatic append timestamped lines to one file per day. The documentation handler
' reads the UUID of the first selected row and shows it in a modal form.
Imports System.IO
Imports System.Threading
Imports CancelaNETWinForms.Forms.SATProcess
Imports AuditaNET.Classes
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask

Partial Public Class PendingCancellationForm
  Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Attributes"

#End Region

#Region "Local Variables"

  ''' <summary>
  ''' Folder that LOG writes into; each day gets its own file named yyyy-MM-dd.TXT.
  ''' </summary>
  Dim path As String

  ''' <summary>
  ''' Folder used by BitProcessAutomatic, with the same one-file-per-day naming as LOG.
  ''' </summary>
  Dim BitProcessAuto As String

#End Region

  Public WithEvents SatBrowserHide As WebBrowser

  ''' <summary>
  ''' The layout-restore step and any failure below end in the Finally block, which re-enables
  ''' events and resets the cursor, so the form is never left locked.
  ''' </summary>
  Private Function ActualizarTabla()

    Try

      Me.LabelControlConsulta.Text = "Última consulta: " + GetLastVerify()
      'Si se requiere reconocer CFDI autocompletados
      If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.RECIBIDOS Then
        ' For RECIBIDOS only, comprobante data is auto-completed: through CLS when no DataSource
        ' is configured, otherwise through this form's overload with that DataSource.
        Dim CLS As CLS_CancelacionCFDI = New CLS_CancelacionCFDI()

        InstanceCancelacionCFDI(CLS)
        If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
          CLS.AutoCompletarInformacionComprobantes()
        Else
          AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
        End If
      End If

      ' The dictionary is emptied before reloading, so UUIDs from an earlier refresh never carry
      ' over.
      LoadedUUIDsDictionary.Clear()

      Callback.RunMethod(New Thread(Sub() LoadPendientes(True)))
      'Iterar las filas para obtener y cargar al diccionario
      If FacturasGridControl.DataSource IsNot Nothing Then
        Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
        If dt IsNot Nothing Then
          For Each row As DataRow In dt.Rows
            ' Keys by issuer RFC for CANCELA_CFDI and by receiver RFC otherwise; column names are
            ' upper-cased to match the table. Example: two rows with the same RFC and UUIDs A and
            ' B give one key whose list is [A, B].
            Dim RFCEmisorRow As String = row(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.CANCELA_CFDI, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())).ToString()
            Dim UUIDCancel As String = row("UUID".ToUpper()).ToString()

            ' Rows with a DBNull or blank UUID are skipped, so every stored list holds only
            ' non-empty UUIDs.
            If Not IsDBNull(row("UUID".ToUpper())) AndAlso
                  Not String.IsNullOrWhiteSpace(row("UUID".ToUpper())) Then
              If LoadedUUIDsDictionary.ContainsKey(RFCEmisorRow) Then
                LoadedUUIDsDictionary(RFCEmisorRow).Add(UUIDCancel)
              Else
                LoadedUUIDsDictionary.Add(RFCEmisorRow,
                                            New List(Of String) From {
                                                  UUIDCancel
                                              })
              End If
            End If
          Next
        End If
      End If

      ' A failure while restoring the saved grid layout is ignored, so it never triggers the load
      ' warning below.
      Try


        Dim GridControlHelper As New CLS_xtraGridControl()

        GridControlHelper.RestoreDevexpressLayout(Me.Name, CInt(TipoPendiente), Me.FacturasGridView)
      Catch ex As Exception
      End Try

    Catch ex As Exception
      MessageBox.Show(String.Format("xCNP180000_Load: {0}", ex.Message),
                      "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    Finally
      Me.Cursor = Cursors.Default
      Me.bEnableEvents = True
    End Try

  End Function

  Public Sub LoginSat()
    Try
      Dim numIntent As Integer = 0

      Dim denyAccess As Boolean = True
      ' The wait form is closed only after a successful login and only if it is visible.
      Dim sm As DevExpress.XtraSplashScreen.SplashScreenManager = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
      While denyAccess
        numIntent = numIntent + 1
        Dim isValid As Boolean = True
        ' Each attempt creates a new 5x5 login dialog and passes it the attempt number. An attempt
        ' is valid only if there is no error message, the dialog has a browser, and that browser's
        ' URL is exactly the portal root, trailing slash included.
        Using frm As SatLoginForm = New SatLoginForm()
        frm.Size = New Size(5, 5)
        frm.AttemptLogin = numIntent
        frm.ShowDialog()

        If Not String.IsNullOrEmpty(frm.ErrorMessage) Then
          isValid = False
        ElseIf frm.WebBrowserSAT Is Nothing Then
          isValid = False
        ElseIf frm.WebBrowserSAT IsNot Nothing Then
          If frm.WebBrowserSAT.Url Is Nothing OrElse Not frm.WebBrowserSAT.Url.ToString() = "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
            isValid = False
          End If
        ElseIf frm.WebBrowserSAT IsNot Nothing AndAlso frm.WebBrowserSAT.Document IsNot Nothing AndAlso
              frm.WebBrowserSAT.Document.GetElementById("ctl00_MainContent_UpnlBusqueda") Is Nothing Then
          isValid = False
        End If


        ' The limit applies only on the third failed attempt: automatic mode logs the error,
        ' closes the form and leaves, while manual mode throws.
        If Not isValid And numIntent = 3 Then
          If ProcessAuto Then
            LOG($"No se pudo iniciar sesión en SAT: {frm.ErrorMessage}")
            Me.Close()
            Exit Sub
          Else
            Throw New Exception($"No se pudo iniciar sesión en SAT: {frm.ErrorMessage}")
          End If
        End If

        If isValid Then
          denyAccess = False
        End If
        End Using
      End While

      CheckForIllegalCrossThreadCalls = False

      SatBrowserHide = New WebBrowser()
      SatBrowserHide.ScriptErrorsSuppressed = True
      ' The shared step and link are set before Navigate, so they already describe the requested
      ' page when navigation starts.
      CLS_SATProcess.CurrentStep = CLS_SATProcess.SATStep.Busqueda
      CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/"

      SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/")

      If sm.IsSplashFormVisible Then
        sm.CloseWaitForm()
      End If


    Catch ex As Exception

      ' In automatic mode the error is logged and the form closed, as after a third failed attempt; it is not rethrown.
      If ProcessAuto Then
        LOG($"Error loginSat(): {ex.Message}")
        Me.Close()
      Else
        Throw New Exception($"No se pudo iniciar sesión en SAT: {ex.Message}")
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Writes only in automatic mode. Creates the folder and the day's file when needed. The first
  ''' line has no leading newline and later lines get one. The timestamp from Now is joined to the
  ''' text with no separator.
  ''' </summary>
  Public Sub BitProcessAutomatic(text As String)
    If ProcessAuto Then
      Dim filepath As String = String.Format("{0}\{1}.TXT", BitProcessAuto, Date.Now.Date.ToString("yyyy-MM-dd"))
      If Directory.Exists(BitProcessAuto) = False Then
        Directory.CreateDirectory(BitProcessAuto)
      End If
      If System.IO.File.Exists(filepath) = False Then
        Using sw As StreamWriter = System.IO.File.CreateText(filepath)
          sw.WriteLine(Now() & text)
        End Using
      Else
        System.IO.File.AppendAllText(filepath, vbNewLine & Now() & text)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Same file scheme as BitProcessAutomatic, but it writes in every mode, into path.
  ''' </summary>
  Public Sub LOG(text As String)

    Dim filepath As String = String.Format("{0}\{1}.TXT", path, Date.Now.Date.ToString("yyyy-MM-dd"))
    If System.IO.Directory.Exists(path) = False Then
      System.IO.Directory.CreateDirectory(path)
    End If
    If System.IO.File.Exists(filepath) = False Then
      Using sw As StreamWriter = System.IO.File.CreateText(filepath)
        sw.WriteLine(Now() & text)
      End Using
    Else
      System.IO.File.AppendAllText(filepath, vbNewLine & Now() & text)
    End If
  End Sub

#Region "Documentation Proof"

  Private Sub DocumentationSupportBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
    ' When bEnableEvents is false the click is ignored, so a second click during handling does
    ' nothing. Events are re-enabled in Finally.
    If Me.bEnableEvents Then
      Try
        Me.bEnableEvents = False
        Me.Cursor = Cursors.WaitCursor

        Dim selectedUuid As String = GetSelectedUUIDRow()

        'Make a new form for showing documentation
        ShowDocumentationForm(selectedUuid)
      Catch ex As Exception
        MessageBox.Show(String.Format("DocumentationSupportBarButtonItem_ItemClick: {0}", ex.Message),
                        "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
      Finally
        Me.bEnableEvents = True
        Me.Cursor = Cursors.Default
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Only the first selected row is used, and group rows are rejected. Each method wraps errors
  ''' with its own name, so an empty selection is shown as
  ''' "DocumentationSupportBarButtonItem_ItemClick: GetSelectedUUIDRow: Favor de seleccionar un
  ''' comprobante".
  ''' </summary>
  Private Function GetSelectedUUIDRow() As String
    Try
      Dim selectedRows As Integer() = FacturasGridView.GetSelectedRows()
      If selectedRows Is Nothing OrElse selectedRows.Length < 1 Then
        Throw New Exception("Favor de seleccionar un comprobante")
      End If

      If FacturasGridView.IsGroupRow(selectedRows.First()) Then
        Throw New Exception("Favor de seleccionar un comprobante")
      End If

      Return FacturasGridView.GetRowCellValue(selectedRows.First(), "UUID".ToUpper())
    Catch ex As Exception
      Throw New Exception(String.Format("GetSelectedUUIDRow: {0}", ex.Message))
    End Try
  End Function

  Private Sub ShowDocumentationForm(uuid As String)
    Try
      ' The form is modal and disposed by Using once it closes. Errors are rethrown with this
      ' method's name added in front.
      Using frmDocumentationProof As New DocumentationSupportForm()
        frmDocumentationProof.UUID = uuid 'same selected UUID
        frmDocumentationProof.ShowDialog()
      End Using
    Catch ex As Exception
      Throw New Exception(String.Format("ShowDocumentationForm: {0}", ex.Message))
    End Try
  End Sub

#End Region

End Class
