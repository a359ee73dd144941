Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Foundation
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.SatBusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.SatEntityObjects
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls

Imports SAT_PROCESS


Partial Public Class CancelacionMonitorForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

#Region "Properties"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Replies to pending CFDI cancellation requests in bulk, looks up supplier e-mails, runs an
    ''' external downloader for UUIDs, rebuilds the pending grid and its per-RFC UUID index, signs
    ''' in to the SAT portal, and writes daily text logs. RespuestaMultiple talks to the screen only
    ''' through Callback events: SHOWLOADING first, then PROGRESS and per-row UPDATEROW or
    ''' SETROWMESSAGE, then FINISHED or ERROR, and HIDELOADING last. Each change of receptor RFC
    ''' calls ChangeConfig99ConnectionByRFC before any business object is built, so lookups and
    ''' replies go to that receptor's data. The shared ProcessAuto flag decides whether a failure is
    ''' written with LOG or shown in a message box.
    ''' </summary>
    Private Sub RespuestaMultiple(ByVal UUIDList As List(Of String), ByVal CancelacionesPendientes As DataTable, ByVal AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

            ' Joins the non-blank UUIDs into a quoted, comma-separated list, e.g. {"A", " ", "B"}
            ' gives 'A','B', for the IN filter below.
            Dim strUUIDList As String = String.Empty
            For Each UUID In UUIDList
                If String.IsNullOrWhiteSpace(UUID) = False Then
                    If String.IsNullOrWhiteSpace(strUUIDList) = False Then
                        strUUIDList &= ","
                    End If
                    strUUIDList &= String.Format("'{0}'", UUID)
                End If
            Next

            ' Sorting by receptor RFC puts rows of the same receptor next to each other, so the
            ' connection and business objects below are rebuilt once per receptor and not once per
            ' row.
            Dim CancelacionesPendientesValues As DataRow() = CancelacionesPendientes.Select(String.Format("UUID in ({0})", strUUIDList), "RFCReceptor".ToUpper)
            Dim currentRFCReceptor As String = String.Empty
            Dim lastRFCReceptor As String = String.Empty
            Dim GeneralConfigInfo As CLS_GeneralConfigInfo = Nothing
            Dim ComprobanteBAL As CLS_ComprobanteBAL = Nothing
            Dim CancelacionBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim SupplierBAL As CLS_SupplierBAL = Nothing
            Dim CancelacionCFDI As CLS_CancelacionCFDI = Nothing
            Dim gMaestraObservacionesBAL As CLS_gMaestraObservaciones_BAL = Nothing

            ' Caches supplier e-mails by emitter RFC for this run, so each supplier is looked up
            ' at most once while its address is found.
            Dim dSupplierEmail As New Dictionary(Of String, String)

            ' Counts the requests answered without an exception before the reply step; the final
            ' PROGRESS and FINISHED messages report it.
            Dim contador As Integer = 0

            For index As Integer = 0 To CancelacionesPendientesValues.Length - 1
                Dim row As DataRow = CancelacionesPendientesValues(index)

                Try
                    ' The percentage is the number of processed rows over the total, e.g. with 3
                    ' rows about 33, then about 67, then 100. The If guards against dividing by
                    ' zero.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = String.Format("Procesando {0} de {1}", index + 1, CancelacionesPendientesValues.Count), .IntValue = 100 * (index + 1) / (If(CancelacionesPendientesValues.Length > 0, CancelacionesPendientesValues.Length, 1))})

                    currentRFCReceptor = row("RFCReceptor".ToUpper).ToString()
                    If currentRFCReceptor <> lastRFCReceptor Then
                        ' Cleared before switching so that if the connection change or a
                        ' constructor throws, the next row for the same receptor retries the setup
                        ' and does not reuse objects from the previous receptor.
                        lastRFCReceptor = String.Empty
                        ChangeConfig99ConnectionByRFC(currentRFCReceptor)
                        ComprobanteBAL = New CLS_ComprobanteBAL()
                        CancelacionBAL = New CLS_FacturasCancelacion_BAL()
                        SupplierBAL = New CLS_SupplierBAL()
                        CancelacionCFDI = New CLS_CancelacionCFDI()
                        InstanceCancelacionCFDI(CancelacionCFDI)
                        gMaestraObservacionesBAL = New CLS_gMaestraObservaciones_BAL
                        GeneralConfigInfo = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
                        lastRFCReceptor = currentRFCReceptor
                    End If

                    ' The request is fetched again through the NUM_DOC key instead of being
                    ' trusted from the grid row, so its current status is checked below.
                    Dim ComprobanteInfo As CLS_FacturasCancelacion_Info = CancelacionBAL.GetEntityObject(row("NUM_DOC".ToUpper))

                    If ComprobanteInfo Is Nothing Then
                        Throw New Exception(("No se encontró el comprobante."))
                    End If

                    ' Only requests still in process can be answered; any other status fails just
                    ' this row, and the message goes out through SETROWMESSAGE.
                    If ComprobanteInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProcesoCancelación Then
                        Throw New Exception(("El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación."))
                    End If

                    If String.IsNullOrWhiteSpace(ComprobanteInfo.RFCEmisor) Then
                        Throw New Exception(("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet)."))
                    End If

                    Dim StrResponse As String = String.Empty

                    ' In production mode the accept or reject call goes to the cancellation
                    ' service; otherwise nothing is sent and only a test message is kept for the
                    ' row.
                    If AceptarCancelacion = True Then
                        If GeneralConfigInfo IsNot Nothing AndAlso GeneralConfigInfo.CFDIEnProduccion = True Then
                            CancelacionCFDI.AceptarCancelacion(ComprobanteInfo.UUID, "")
                        Else
                            If String.IsNullOrWhiteSpace(StrResponse) = False Then StrResponse &= ", "

                            StrResponse &= String.Format("Prueba de Aceptación Completa.")
                        End If
                    Else
                        If GeneralConfigInfo IsNot Nothing AndAlso GeneralConfigInfo.CFDIEnProduccion = True Then
                            CancelacionCFDI.RechazarCancelacion(ComprobanteInfo.UUID, "")
                        Else
                            If String.IsNullOrWhiteSpace(StrResponse) = False Then StrResponse &= ", "

                            StrResponse &= String.Format("Prueba de Rechazo Completa.")
                        End If
                    End If

                    contador += 1

                    ' Reloaded by Id to read the status the reply left behind; a reply that did
                    ' not move the status to accepted or rejected sends no notice.
                    ComprobanteInfo = CancelacionBAL.GetEntityObject(ComprobanteInfo.Id)

                    If ComprobanteInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Aceptada OrElse ComprobanteInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Rechazada Then
                        Try
                            ' A caller-given supplier address is used only when exactly one
                            ' request is being answered. Otherwise the cached address is used, or
                            ' a new lookup fills the cache. Lookup errors are ignored, and the
                            ' notice may then go only to the admin address.
                            If CancelacionesPendientesValues.Count = 1 AndAlso String.IsNullOrWhiteSpace(CorreoProveedor) = False Then
                                ComprobanteInfo.EmailEmisor = CorreoProveedor
                            ElseIf dSupplierEmail.ContainsKey(ComprobanteInfo.RFCEmisor) = True Then
                                ComprobanteInfo.EmailEmisor = dSupplierEmail(ComprobanteInfo.RFCEmisor)
                            Else
                                Dim SupplierInfo = SupplierBAL.GetEntityObjectByRfc(ComprobanteInfo.RFCEmisor)

                                If SupplierInfo IsNot Nothing AndAlso String.IsNullOrWhiteSpace(SupplierInfo.Email) = False Then
                                    dSupplierEmail.Add(ComprobanteInfo.RFCEmisor, SupplierInfo.Email)
                                    ComprobanteInfo.EmailEmisor = dSupplierEmail(ComprobanteInfo.RFCEmisor)
                                End If
                            End If
                        Catch ex As Exception

                        End Try

                        Try
                            ' Adds the admin address with a semicolon separator, e.g. a supplier
                            ' address followed by ";" and the admin address, or the admin address
                            ' alone when no supplier address was found.
                            If CancelacionConfigInfo IsNot Nothing AndAlso String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) = False Then
                                If String.IsNullOrWhiteSpace(ComprobanteInfo.EmailEmisor) = False Then
                                    ComprobanteInfo.EmailEmisor &= ";"
                                End If
                                ComprobanteInfo.EmailEmisor &= CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch ex As Exception

                        End Try

                        Try
                            ComprobanteInfo.EmailEmisor = ComprobanteInfo.EmailEmisor
                            Dim MotivoRespuesta As String
                            ' A caller-given reason is likewise used only for a single request;
                            ' batches get a fixed accepted or rejected text.
                            If CancelacionesPendientesValues.Count = 1 AndAlso String.IsNullOrWhiteSpace(Motivo) = False Then
                                MotivoRespuesta = Motivo
                            Else
                                MotivoRespuesta = If(AceptarCancelacion, "CANCELACIÓN ACEPTADA", "CANCELACIÓN RECHAZADA")
                            End If
                            ' The second argument is True when the request was rejected. A failed
                            ' notice does not fail the row; its error is appended to the row
                            ' message instead.
                            CancelacionCFDI.NotificarRespuestaAProveedor(ComprobanteInfo, Not AceptarCancelacion, MotivoRespuesta)
                        Catch ex As Exception
                            If String.IsNullOrWhiteSpace(StrResponse) = False Then StrResponse &= ", "

                            StrResponse &= String.Format("No fue posible notificar al proveedor: {0}", ex.Message)
                        End Try
                    End If

                    ' Sends the row, its message and the status as a number, so the screen can
                    ' update that grid row.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .Obj = row, .StrValue = StrResponse, .IntValue = ComprobanteInfo.EstatusCancelacion})
                Catch ex As Exception
                    ' An error in one row is shown on that row only, and the loop goes on with the
                    ' next one.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETROWMESSAGE", .Obj = row, .StrValue = ex.Message})
                End Try
            Next

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Proceso finalizado", .MssgDet = String.Format("Respondidos {0} de {1}", contador, CancelacionesPendientesValues.Count), .IntValue = 100})
            ' The short pause leaves the final 100% progress visible before FINISHED is raised.
            Threading.Thread.Sleep(500)
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = String.Format("Proceso finalizado.{0}Respondidos {1} de {2}", vbNewLine, contador, CancelacionesPendientesValues.Count)})
        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = String.Format("RespuestaMultiple: {0}", ex.Message)})
        Finally
            ' Raised in Finally, so the loading indicator shown at the start is hidden on success
            ' and on error alike.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Switches the connection to the receptor's database first and then reuses the single-argument
    ''' lookup. It returns Nothing when the switch fails, and String.Empty when no supplier or
    ''' address is found.
    ''' </summary>
    Private Function LoadSupplierEmail(ByVal RFCEmisor As String, ByVal RfcReceptor As String) As String
        Try
            ChangeConfig99ConnectionByRFC(RfcReceptor)
            Return LoadSupplierEmail(RFCEmisor)
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Any lookup error and a supplier without an e-mail both give String.Empty, so callers never
    ''' get an exception from here.
    ''' </summary>
    Private Function LoadSupplierEmail(ByVal RFCEmisor As String) As String
        Try
            Dim SupplierInfo = New CLS_SupplierBAL().GetEntityObjectByRfc(RFCEmisor)
            If SupplierInfo IsNot Nothing AndAlso String.IsNullOrWhiteSpace(SupplierInfo.Email) = False Then
                Return SupplierInfo.Email
            End If
        Catch
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Acts only when the configured data source matches AUDITANET regardless of case; for any
    ''' other source it does nothing.
    ''' </summary>
    Private Function EnviarUUIDAuditaNEt(ByVal ProjectID As String, ByVal UUIDS As String)
        Try
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                SplashDownloadUUID = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.WithProgess, DevExpress.Utils.HorzAlignment.Center)
                SplashDownloadUUID.Show("Espere un momento", "Procesando...")
                SplashDownloadUUID.Show("Espere un momento", $"Descargando Comprobantes.....")
                ' Each value is wrapped in double quotes so values with spaces reach the external
                ' program as single arguments; the third argument is a fixed token.
                Dim args As String = $"""{[GLOBAL].gUsuario.Login}"" ""{[GLOBAL].gUsuario.Password}"" {"ANED"} ""{ProjectID}"" ""{UUIDS}"""
                EnviarUUID = String.Empty
                Using proceso As New Process
                proceso.StartInfo.FileName = $"{Application.StartupPath}\{"AuditaNET.exe"}"
                proceso.StartInfo.Arguments = args
                proceso.StartInfo.WindowStyle = ProcessWindowStyle.Hidden


                proceso.Start()
                ' Waits for the external program to exit, so the caller keeps control only after
                ' it has finished.
                proceso.WaitForExit()
                End Using

                SplashDownloadUUID.Show("Espere un momento", $"Descarga Finalizada....")
                SplashDownloadUUID.Hide()


            End If
        Catch ex As Exception
            ' Hides the splash on failure too, so it is not left open over the form.
            If SplashDownloadUUID IsNot Nothing Then SplashDownloadUUID.Hide()
            If ProcessAuto = True Then
                LOG(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message))
            Else
                MessageBox.Show(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reloads the pending grid and rebuilds LoadedUUIDsDictionary. For requests awaiting
    ''' confirmation it first completes the invoice data, through the service object when no data
    ''' source is set and through the form's own routine otherwise.
    ''' </summary>
    Private Function ActualizarTabla()
        Try
            LabelControlConsulta.Text = "Última consulta: " + GetLastVerify()

            If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.PorConfirmar Then
                Dim CancelacionCFDI As New CLS_CancelacionCFDI()
                InstanceCancelacionCFDI(CancelacionCFDI)

                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                    CancelacionCFDI.AutoCompletarInformacionComprobantes()
                Else
                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                End If
            End If
            ' The index is cleared before the reload so it holds only UUIDs of the rows now shown.
            LoadedUUIDsDictionary.Clear()
            FacturasGridControl.DataSource = LoadPendientes(True)

            If FacturasGridControl.DataSource IsNot Nothing Then
                Dim DT As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                If DT IsNot Nothing Then
                    For Each row As DataRow In DT.Rows
                        ' The key is the emitter RFC for requests this company made and the
                        ' receptor RFC for the other views. For example, two rows with receptor X
                        ' and UUIDs U1 and U2 give X → [U1, U2].
                        Dim rfc As String = row(If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Solicitadas, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)).ToString()
                        Dim uuid As String = row("UUID".ToUpper).ToString()

                        ' AndAlso keeps DBNull values from reaching IsNullOrWhiteSpace; null or
                        ' blank UUIDs are left out of the index.
                        If IsDBNull(row("UUID".ToUpper)) = False AndAlso String.IsNullOrWhiteSpace(row("UUID".ToUpper)) = False Then
                            If LoadedUUIDsDictionary.ContainsKey(rfc) = True Then
                                LoadedUUIDsDictionary(rfc).Add(uuid)
                            Else
                                LoadedUUIDsDictionary.Add(rfc, New List(Of String) From {uuid})
                            End If
                        End If
                    Next
                End If
            End If

            Try
                Dim devexpressUtils As New CLS_xtraGridControl
                ' Restores the saved grid layout for this form and view type; a failure to restore
                ' is ignored and leaves the default layout.
                devexpressUtils.RestoreDevexpressLayout(Me.Name, CInt(TipoPendiente), FacturasGridView)
            Catch ex As Exception
            End Try

        Catch ex As Exception
            MessageBox.Show(String.Format("CancelacionMonitorForm_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        Finally
            Cursor = Cursors.Default

            ' Set in Finally so event handling is turned back on even when the reload fails.
            bEnableEvents = True
        End Try
    End Function

    ''' <summary>
    ''' Shows the SAT login dialog up to three times. An attempt counts as successful only with no
    ''' error message, a browser present and its address equal to the portal's root address. After
    ''' success it starts a hidden browser on the portal and records the login step and link in the
    ''' shared SAT process state.
    ''' </summary>
    Public Sub LoginSat()
        Try
            Dim attempLogin As Integer = 0
            Dim flag As Boolean = True

            Dim SplashScreenManagerGral As New SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

            While flag

                attempLogin += 1

                Dim error_free As Boolean = True
                Using loginForm As New SATProcess.SatLoginForm

                loginForm.Size = New System.Drawing.Size(5, 5)
                loginForm.AttemptLogin = attempLogin
                loginForm.ShowDialog()

                If String.IsNullOrEmpty(loginForm.ErrorMessage) = False Then
                    error_free = False
                ElseIf loginForm.WebBrowserSAT Is Nothing Then
                    error_free = False
                ElseIf loginForm.WebBrowserSAT IsNot Nothing Then
                    ' The address is compared as an exact string, so any other page or query
                    ' string counts as a failed login and leads to another attempt.
                    If loginForm.WebBrowserSAT.Url Is Nothing OrElse loginForm.WebBrowserSAT.Url.ToString() <> "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        error_free = False
                    End If
                ElseIf loginForm.WebBrowserSAT IsNot Nothing AndAlso loginForm.WebBrowserSAT.Document IsNot Nothing AndAlso loginForm.WebBrowserSAT.Document.GetElementById("ctl00_MainContent_UpnlBusqueda") Is Nothing Then
                    error_free = False
                End If

                ' After the third failed attempt, automatic mode logs the error, closes the form
                ' and returns. Interactive mode throws, and the outer Catch throws again with the
                ' prefix added a second time.
                If error_free = False And attempLogin = 3 Then

                    If ProcessAuto = True Then
                        LOG(String.Format("No se pudo iniciar sesión en SAT: {0}", loginForm.ErrorMessage))
                        Me.Close()
                        Exit Sub
                    Else
                        Throw New Exception(String.Format("No se pudo iniciar sesión en SAT: {0}", loginForm.ErrorMessage))
                    End If

                End If
                If error_free = True Then
                    flag = False
                End If
                End Using

            End While

            Control.CheckForIllegalCrossThreadCalls = False
            SatBrowserHide = New WebBrowser()
            SatBrowserHide.ScriptErrorsSuppressed = True

            'Call estatus Login 
            AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.Login
            AuditaNET.Classes.CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/"

            SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/")
            ' The wait form is closed only if it is showing, so that call is skipped when it was
            ' never displayed.
            If SplashScreenManagerGral.IsSplashFormVisible Then
                SplashScreenManagerGral.CloseWaitForm()
            End If
        Catch ex As Exception
            ' In automatic mode login errors are only logged with a fixed text, and the caller
            ' cannot tell that the login failed.
            If ProcessAuto = True Then
                LOG("Error loginSat() ")
            Else
                Throw New Exception(String.Format("No se pudo iniciar sesión en SAT: {0}", ex.Message))
            End If
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Writes only in automatic mode, to one file per day named from the current date in
    ''' year-month-day form inside the BitProcessAuto folder, which is created if it does not exist.
    ''' </summary>
    Public Sub BitProcessAutomatic(text As String)
        If ProcessAuto = True Then
            Dim path As String = $"{BitProcessAuto}\{Date.Now.Date.ToString("yyyy-MM-dd")}.TXT"

            If Not Directory.Exists(BitProcessAuto) Then
                Directory.CreateDirectory(BitProcessAuto)
            End If

            ' The first entry of the day creates the file. Later entries are appended with a
            ' leading line break. The timestamp is joined to the text with no separator.
            If Not File.Exists(path) Then
                Using sw As StreamWriter = File.CreateText(path)
                    sw.WriteLine(Now & text)
                End Using
            Else
                File.AppendAllText(path, vbNewLine & Now & text)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes the same way as BitProcessAutomatic but in every mode, into the folder in the form's
    ''' path field. Me.path is needed because the local path variable hides the field.
    ''' </summary>
    Public Sub LOG(text As String)
        Dim path = $"{Me.path}\{Date.Now.Date.ToString("yyyy-MM-dd")}.TXT"

        If Not Directory.Exists(Me.path) Then
            Directory.CreateDirectory(Me.path)
        End If

        If Not File.Exists(path) Then
            Using sw As StreamWriter = File.CreateText(path)
                sw.WriteLine(Now & text)
            End Using
        Else
            File.AppendAllText(path, vbNewLine & Now & text) 'Se agrega al TXT [TEXT]
        End If
    End Sub

#End Region

#Region "Variables"

#End Region

End Class
