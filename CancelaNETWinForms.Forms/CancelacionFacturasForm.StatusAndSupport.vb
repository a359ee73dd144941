' Supports the invoice cancellation form: it checks a voucher's cancellation status, logs in to
' the SAT portal, opens or downloads cancellation acknowledgements, and writes daily log files.
' ObtenerEstatusDeCancelacion runs its work inside one SQL transaction. Within it,
' LockBookByUpdate locks the CANC and CONS series rows, the available folios are checked, and the
' queried CFDI status is written to the voucher and recorded as a new detail row. The
' acknowledgement button first tries stored files through OpenFile and falls back to a
' CLS_SATCancelados download. That download's events share the form's splash field through
' SetMessageToSplash and CloseSplash, and m_AcuseUUID carries the UUID to OnFinishedView. Click
' handlers use bEnableEvents to block re-entry while they run.
Imports System.Threading
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class CancelacionFacturasForm
    Inherits eBookGeneralRibbonForm

    ''' <summary>
    ''' Returns the voucher's cancellation status after committing the transaction, and wraps every
    ''' error in a message prefixed with the method name. The order of the work matters: lock the
    ''' series, check folios, query the status, update the voucher, assign a folio, save the detail,
    ''' commit.
    ''' </summary>
    Public Function ObtenerEstatusDeCancelacion(ComprobanteInfo As Facturak.CLS_ComprobanteInfo,
                                                CancelacionInfo As Facturak.EntityObjects.CLS_FacturasCancelacion_Info,
                                                ByRef AcuseXML As String) As Facturak.CLS_ComprobanteInfo.eEstatusCancelacion

        Dim CancelacionSat As Facturak.EntityObjects.CLS_CfdiStatusInfo = Nothing
        Dim cancelacionFac As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo
        ' Transaction stays Nothing until it is opened, so Catch and Finally can tell whether
        ' there is anything to roll back or dispose.
        Dim Transaction As CLS_SqlCommandWithTransaction = Nothing

        Try
            If (gGeneralConfig IsNot Nothing) Then
                Dim Enviroment = gGeneralConfig.CFDIEnProduccion
            End If

            'PASO 1: OBTENER INFORMACION BASICA PARA REALIZAR EL ENVIO
            Dim configuracionPacBAL = New Facturak.BusinessLayer.CLS_ConfiguracionPacBAL
            Dim PacInfo = configuracionPacBAL.GetConfiguracionPAC()

            'PASO 3: OBTENER SERIES PARA CANCELACIONES Y CONSULTAS
            Transaction = New CLS_SqlCommandWithTransaction(CONFIG.SystemConnectionString)

            ' The CANC series must exist before anything else is done. A missing series aborts the
            ' call before any status query is made.
            Dim CancelacionesSerieInfo = m_SerieBAL.GetSeriesBySerieWithTransact("CANC", Transaction)
            If CancelacionesSerieInfo Is Nothing Then
                Throw New Exception($"No se encontró la Serie para cancelaciones: CANC")
            End If
            ' The no-op update locks the CANC series rows for the rest of the transaction.
            ' Concurrent calls therefore wait here instead of taking the same next folio.
            LockBookByUpdate(Facturak.DataLayer.CLS_SerieDAO.BookName, CancelacionesSerieInfo.Id, Transaction)
            Dim ConsultasSerieInfo = m_SerieBAL.GetSeriesBySerieWithTransact("CONS", Transaction)
            If ConsultasSerieInfo Is Nothing Then
                Throw New Exception($"No se encontró la Serie para consultas de Estatus de cancelación: CONS")
            End If
            LockBookByUpdate(Facturak.DataLayer.CLS_SerieDAO.BookName, ConsultasSerieInfo.Id, Transaction)

            'PASO 4: VERIFICAR FOLIOS DISPONIBLES
            Dim FoliosControlBAL As New Facturak.BusinessLayer.CLS_FoliosControlBAL With {.ConnectionString = CONFIG.SystemConnectionString}
            Dim CurrentFoliosControl As Facturak.CLS_FoliosControlInfo

            ' The folio check applies only to CFDi configurations. Equality still passes: with 100
            ' bought and 100 consumed the call continues, but 101 consumed fails, as does a
            ' missing control record.
            If (gGeneralConfig.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.CFDi) Then
                CurrentFoliosControl = FoliosControlBAL.GetFoliosControl(Transaction)
                If CurrentFoliosControl Is Nothing OrElse CurrentFoliosControl.FolioConsumidos > CurrentFoliosControl.FoliosComprados Then
                    Throw New Exception("No hay folios disponibles. Favor de verificar.")
                End If
            End If

            'PASO 5: AGREGAR INFORMACIÓN A CANCELACION
            CancelacionSat = Facturak.BusinessLayer.CLS_ComprobanteBAL.GetCfdiStatus(CancelacionInfo.RFCEmisor,
                                                                        CancelacionInfo.RFCReceptor,
                                                                        CancelacionInfo.Total,
                                                                        CancelacionInfo.UUID)

            'PASO 5.1: OBTENER INFORMACION DE LA CONSULTA A LA INFO PARA FACTURACIÓN
            cancelacionFac = Nothing
            ' If the status query returns Nothing, cancelacionFac stays Nothing. The voucher is
            ' then left unchanged and IsCancele keeps its default of True.
            If (CancelacionSat IsNot Nothing) Then
                cancelacionFac = New CFDLib.Bussines.FacturaHandler.CfdiStatusInfo() With
                    {
                        .CodigoEstatus = CancelacionSat.CodigoEstatus,
                        .Estatus = CancelacionSat.Estado,
                        .EsCancelable = CancelacionSat.EsCancelable,
                        .EstatusCancelacion = CancelacionSat.EstatusCancelacion,
                        .RfcEmisor = CancelacionSat.RfcEmisor,
                        .RfcReceptor = CancelacionSat.RfcReceptor,
                        .UUID = CancelacionSat.UUID
                    }
            End If

            ' la bandera es para saber si se pudo cancelar o no.
            Dim IsCancele As Boolean = True
            If cancelacionFac IsNot Nothing Then
                ' A False result here is not thrown straight away. The check at the end raises it
                ' only after the commit, so the consultation detail and folio are still saved.
                IsCancele = m_ComprobanteBAL.SetComprobanteEstatusCancelacion(ComprobanteInfo, cancelacionFac, gGeneralConfig.PSECFDIconsultas)
            End If

            'PASO 6 REGISTRAR EJECUCION EN COMPROBANTE Y CANCELACIONES
            Dim Folio As Long
            Dim DetailsCancelacion As Facturak.EntityObjects.CLS_FacturasCancelacion_Info.DetailsInfo
            Dim CurrentSerieInfo As Facturak.CLS_SerieInfo

            ' A cancelled voucher takes its folio from the CANC series, and every other result
            ' takes the next CONS folio.
            If (Facturak.BusinessLayer.CLS_CancelacionCFDI.IsCancelled(ComprobanteInfo.EstatusCancelacion)) Then
                CurrentSerieInfo = m_SerieBAL.GetSerieFolio("CANC", "0", Transaction, False)

                ' An existing cancellation folio is reused, so repeated queries do not consume new
                ' numbers. For example, a FolioCancelacion of "57" stays 57, while "0" takes the
                ' series' NextFolio.
                Folio = If(CDbl(ComprobanteInfo.FolioCancelacion) > 0, ComprobanteInfo.FolioCancelacion, CurrentSerieInfo.NextFolio)
                ComprobanteInfo.FolioCancelacion = CStr(Folio)
                ' When there is no PAC value, including when cancelacionFac is Nothing, TryParse
                ' fails and writes the enum's default value back to the property.
                [Enum].TryParse(Of CLS_GeneralConfigInfo.ePSECFDI)(cancelacionFac?.PAC, ComprobanteInfo.PSECFDICAN)
            Else
                CurrentSerieInfo = m_SerieBAL.GetSerieFolio("CONS", 0, Transaction, False)
                Folio = CurrentSerieInfo.NextFolio
            End If

            ' Copies the status that SetComprobanteEstatusCancelacion may have changed onto the
            ' cancellation record before it is saved.
            CancelacionInfo.EstatusCancelacion = ComprobanteInfo.EstatusCancelacion

            DetailsCancelacion = New Facturak.EntityObjects.CLS_FacturasCancelacion_Info.DetailsInfo
            With DetailsCancelacion
                .FechaConsulta_ = Now
                .Usuario_ = gUsuario.Login
                .UUID_ = CancelacionInfo.UUID
                .FolioSerie_ = CurrentSerieInfo.Serie
                .FolioNumber_ = CStr(Folio)
                [Enum].TryParse(Of CLS_GeneralConfigInfo.ePSECFDI)(cancelacionFac?.PAC, .PSECFDI_)
            End With

            ' A record loaded without details gets a new list, so every call appends exactly one
            ' detail entry.
            If (CancelacionInfo.Details Is Nothing) Then
                CancelacionInfo.Details = New List(Of Facturak.EntityObjects.CLS_FacturasCancelacion_Info.DetailsInfo)
            End If

            CancelacionInfo.Details.Add(DetailsCancelacion)
            m_CancelacionBAL.Save(CancelacionInfo)

            ' Committing releases the series locks taken above. The field is then set to Nothing
            ' so that Finally does not dispose it a second time.
            Transaction.CommitTransaction()
            Transaction.Dispose()
            Transaction = Nothing

            ' This runs after the commit, so the caller sees the error even though the
            ' consultation has been recorded.
            If (IsCancele = False) Then
                Throw New Exception($"El comprobante Serie: {ComprobanteInfo.FolioSeries} Folio: {ComprobanteInfo.FolioNumber} No es cancelable. Primero cancele los documentos relacionados.")
            End If

            Return ComprobanteInfo.EstatusCancelacion
        Catch ex As Exception
            ' Rolling back releases the locks and discards any partial changes made in the
            ' transaction before the error is rethrown with this method's prefix.
            If (Transaction IsNot Nothing) Then
                Transaction.RollBackTransaction()
            End If

            Throw New Exception($"ObtenerEstatusDeCancelacion: {ex.Message}")
        Finally
            If (Transaction IsNot Nothing) Then
                Transaction.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Finds the header and detail table names for the book and runs a self-assignment update on
    ''' NUM_DOC = Id in both tables, as one batch inside the caller's transaction. For Id 12 it
    ''' sends two statements ending in "WHERE NUM_DOC = 12". It returns the affected count from
    ''' ExecuteNonQuery, or 0 when either table name is blank and nothing runs.
    ''' </summary>
    Public Function LockBookByUpdate(BookName As String, Id As Integer, transaction As CLS_SqlCommandWithTransaction) As Integer
        Try
            Dim BAL = New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            Dim HeaderTableName = BAL.GetHeaderTableName(BookName)
            Dim DetailTableName = BAL.GetDetailTableName(BookName)

            If (String.IsNullOrWhiteSpace(HeaderTableName) = False AndAlso
                String.IsNullOrWhiteSpace(DetailTableName) = False) Then
                Dim query = String.Format("UPDATE {0} SET NUM_DOC = NUM_DOC WHERE NUM_DOC = {1} {2}", HeaderTableName, Id, vbNewLine)
                query += String.Format("UPDATE {0} SET NUM_DOC = NUM_DOC WHERE NUM_DOC = {1}", DetailTableName, Id)
                Return transaction.ExecuteNonQuery(query)
            End If
        Catch ex As Exception
            Throw New Exception($"LockBookByUpdate :{ex.Message}")
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs only when the configured data source is AUDITANET, compared in upper case. In automatic
    ''' mode errors are written to the log; otherwise they are shown in a message box.
    ''' </summary>
    Private Function EnviarUUIDAuditaNEt(ProjectID As String, UUIDS As String)
        Try
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                SplashDownloadUUID = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Normal, DevExpress.Utils.HorzAlignment.Center)
                SplashDownloadUUID.Show("Espere un momento",
                                    "Procesando...")
                SplashDownloadUUID.Show("Espere un momento",
                                            "Descargando Comprobantes.....")
                ' Arguments are joined with spaces; login and password are quoted, so a value
                ' containing spaces reaches AuditaNET.exe as one argument.
                Dim parameters As String = String.Format("""{0}"" ""{1}"" {2} {3} {4}",
                                                    gUsuario.Login, gUsuario.Password,
                                                    "ANED", ProjectID, UUIDS)
                ' Clears the form's EnviarUUID field before the external run.
                EnviarUUID = String.Empty
                Using myProcess As New Process()
                    ' The executable is looked for next to the application, and its window is
                    ' hidden.
                    myProcess.StartInfo.FileName = IO.Path.Combine(Application.StartupPath, "AuditaNET.exe")
                    myProcess.StartInfo.Arguments = parameters
                    myProcess.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
                    myProcess.Start()
                    ' Blocks the calling thread until AuditaNET.exe exits, so the splash stays on
                    ' screen for the whole download.
                    myProcess.WaitForExit()
                End Using
                SplashDownloadUUID.Show("Espere un momento",
                                                "Descarga Finalizada....")
                SplashDownloadUUID.Hide()
            End If
        Catch ex As Exception
            If SplashDownloadUUID IsNot Nothing Then
                SplashDownloadUUID.Hide()
            End If
            If ProcessAuto Then
                LOG($"EnviarUUIDAuditaNEt: {ex.Message}")
            Else
                MessageBox.Show($"EnviarUUIDAuditaNEt: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Refreshes the pending grid. In Emisor mode it first completes voucher information, either
    ''' through CLS_CancelacionCFDI when no data source is configured or through the form's own
    ''' method with that source. It then reloads the pending items on a new thread and rebuilds
    ''' LoadedUUIDsDictionary from the grid.
    ''' </summary>
    Private Function ActualizarTabla()
        Try
            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

            If (TipoPendiente = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Emisor) Then

                Dim cancelacionBAl = New Facturak.BusinessLayer.CLS_CancelacionCFDI

                InstanceCancelacionCFDI(cancelacionBAl)

                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                    cancelacionBAl.AutoCompletarInformacionComprobantes()
                Else
                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                End If

            End If

            ' The dictionary is rebuilt from scratch on each refresh, so UUIDs from earlier loads
            ' do not carry over.
            LoadedUUIDsDictionary.Clear()
            Callback.RunMethod(New Thread(Sub() LoadPendientes(True)))

            If FacturasGridControl.DataSource IsNot Nothing Then
                Dim dataTable As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)
                If dataTable IsNot Nothing Then
                    For Each row As DataRow In dataTable.Rows
                        ' The key is the counterparty's RFC: RFCEMISOR in Receptor mode,
                        ' RFCRECEPTOR otherwise. Column names are looked up in upper case.
                        Dim rfc As String = row(If(TipoPendiente = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Receptor, "RFCEmisor".ToUpper, "RFCReceptor".ToUpper)).ToString
                        Dim uuid As String = row("UUID".ToUpper).ToString
                        ' Rows with a null or blank UUID are skipped. UUIDs are appended without a
                        ' duplicate check, so a repeated row appears twice in its RFC's list.
                        If Not IsDBNull(row("UUID".ToUpper)) AndAlso Not String.IsNullOrWhiteSpace(row("UUID".ToUpper)) Then
                            If LoadedUUIDsDictionary.ContainsKey(rfc) Then
                                LoadedUUIDsDictionary(rfc).Add(uuid)
                            Else
                                LoadedUUIDsDictionary.Add(rfc, New List(Of String) From {uuid})
                            End If
                        End If
                    Next
                End If
            End If

            ' Layout restore errors are swallowed so that a missing or unreadable saved layout
            ' does not abort the refresh. The layout is keyed by form name and the numeric
            ' TipoPendiente.
            Try
                Dim xtraGridControl = New CLS_xtraGridControl
                xtraGridControl.RestoreDevexpressLayout(Me.Name, CStr(CInt(TipoPendiente)), Me.FacturasGridView)
            Catch
            End Try
        Catch ex As Exception
            MessageBox.Show(String.Format("CancelacionFacturasForm_Load: {0}", ex.Message),
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
        Finally
            ' Runs even on error, so the cursor is reset and events are re-enabled in every case.
            Cursor = Cursors.Default
            bEnableEvents = True
        End Try


    End Function

    ''' <summary>
    ''' Shows the SAT login dialog up to three times. A login counts as correct only when there is
    ''' no error message and the dialog's browser ended on the portal's start address. After the
    ''' third failure, automatic mode logs and closes the form, and interactive mode throws.
    ''' </summary>
    Public Sub LoginSat()
        Try
            Dim AttempLogin As Integer = 0
            Dim State As Boolean = True


            ' This local splash manager is separate from the form's splash field used by
            ' SetMessageToSplash.
            Dim splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)

            While State
                AttempLogin += 1
                Dim IsCorrectLogin As Boolean = True
                Using xf As New CancelaNETWinForms.Forms.SATProcess.SatLoginForm
                xf.Size = New Size(5, 5)
                ' Passes the attempt number to the dialog, which receives 1, 2 or 3.
                xf.AttemptLogin = AttempLogin
                xf.ShowDialog()
                If Not String.IsNullOrEmpty(xf.ErrorMessage) Then
                    IsCorrectLogin = False
                ElseIf xf.WebBrowserSAT Is Nothing Then
                    IsCorrectLogin = False
                ElseIf xf.WebBrowserSAT IsNot Nothing Then
                    If xf.WebBrowserSAT.Url Is Nothing OrElse xf.WebBrowserSAT.Url.ToString <> "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        IsCorrectLogin = False
                    End If
                ElseIf xf.WebBrowserSAT IsNot Nothing AndAlso xf.WebBrowserSAT.Document IsNot Nothing AndAlso xf.WebBrowserSAT.Document.GetElementById("ctl00_MainContent_UpnlBusqueda") Is Nothing Then
                    IsCorrectLogin = False
                End If


                ' On the first and second failures the loop simply repeats. Only the third failure
                ' ends the process.
                If Not IsCorrectLogin And AttempLogin = 3 Then
                    If ProcessAuto Then
                        LOG("No se pudo iniciar sesión en SAT: " & xf.ErrorMessage)
                        Me.Close()
                        Exit Sub
                    Else
                        Throw New Exception("No se pudo iniciar sesión en SAT: " & xf.ErrorMessage)
                    End If
                End If

                If IsCorrectLogin Then
                    State = False
                End If
                End Using

            End While

            ' Cross-thread checks are switched off for the whole application before the hidden
            ' browser is created.
            Control.CheckForIllegalCrossThreadCalls = False
            SatBrowserHide = New WebBrowser
            SatBrowserHide.ScriptErrorsSuppressed = True
            ' The SAT process state is reset to its first step with the portal start address
            ' before the hidden browser navigates there.
            AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.Step1
            AuditaNET.Classes.CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/"
            SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/")
            If splash.IsSplashFormVisible Then
                splash.CloseWaitForm()
            End If

        Catch ex As Exception

            If ProcessAuto Then
                LOG("Error loginSat() " & ex.Message)
                Me.Close()

            Else
                Throw New Exception("No se pudo iniciar sesión en SAT: " & ex.Message)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Writes only in automatic mode, into one file per day under BitProcessAuto, named with the
    ''' date as yyyy-MM-dd. The first entry is written without a leading newline and later entries
    ''' are prefixed with one, so each entry sits on its own line. The timestamp is joined to the
    ''' text with no separator.
    ''' </summary>
    Public Sub BitProcessAutomatic(ByVal text As String)
        If ProcessAuto Then
            Dim filePath As String = $"{BitProcessAuto}\{DateTime.Now.Date.ToString("yyyy-MM-dd")}.TXT"
            If Not IO.Directory.Exists(BitProcessAuto) Then
                IO.Directory.CreateDirectory(BitProcessAuto)
            End If
            If Not IO.File.Exists(filePath) Then
                Using sw As IO.StreamWriter = IO.File.CreateText(filePath)
                    sw.WriteLine(Now() & text)
                End Using
            Else
                IO.File.AppendAllText(filePath, vbNewLine & Now() & text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Works the same way as BitProcessAutomatic, but writes to the folder in path regardless of
    ''' mode. Automatic-mode errors elsewhere in the form end up here.
    ''' </summary>
    Public Sub LOG(ByVal text As String)
        Dim filePath As String = $"{path}\{DateTime.Now.Date.ToString("yyyy-MM-dd")}.TXT"
        If Not IO.Directory.Exists(path) Then
            IO.Directory.CreateDirectory(path)
        End If
        If Not IO.File.Exists(filePath) Then
            Using sw As IO.StreamWriter = IO.File.CreateText(filePath)
                sw.WriteLine(Now() & text)
            End Using
        Else
            IO.File.AppendAllText(filePath, vbNewLine & Now() & text)
        End If
    End Sub

    ''' <summary>
    ''' The bEnableEvents check ignores clicks while another handler is running. Finally re-enables
    ''' events and resets the cursor even after an error.
    ''' </summary>
    Private Sub DocumentationSupportBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles DocumentationSupportBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub

        Try
            bEnableEvents = False
            Cursor = Cursors.WaitCursor

            Dim UUID As String = GetSelectedUUIDRow()

            ShowDocumentationForm(UUID)

        Catch ex As Exception
            MessageBox.Show($"DocumentationSupportBarButtonItem_ItemClick: {ex.Message}",
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uses the first selected row only. It rejects an empty selection or a group row and returns
    ''' that row's UUID cell, converted to String.
    ''' </summary>
    Private Function GetSelectedUUIDRow() As String
        Dim SelectedRows As Integer()

        Try
            SelectedRows = FacturasGridView.GetSelectedRows
            If (SelectedRows Is Nothing OrElse SelectedRows.Length < 1) Then
                Throw New Exception("Favor de seleccionar un comprobante")
            End If

            If (FacturasGridView.IsGroupRow(SelectedRows.First)) Then
                Throw New Exception("Favor de seleccionar un comprobante")
            End If

            Return FacturasGridView.GetRowCellValue(SelectedRows.First, "UUID".ToUpper)
        Catch ex As Exception
            Throw New Exception($"GetSelectedUUIDRow: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Opens the documentation dialog modally for the given UUID and disposes it when it closes.
    ''' </summary>
    Private Sub ShowDocumentationForm(uuid As String)
        Try
            Using xf As New xCNP150010 With {
            .UUID = uuid
            }

                xf.ShowDialog()
            End Using
        Catch ex As Exception
            Throw New Exception($"ShowDocumentationForm: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Set just before a download starts and read by OnFinishedView. Only the most recent UUID is
    ''' kept.
    ''' </summary>
    Private m_AcuseUUID As String

    ''' <summary>
    ''' Requires exactly one selected row and reads the UUID from the focused row. The stored
    ''' request acknowledgement is tried first, then the final acknowledgement file if one is
    ''' recorded; otherwise a SAT download is started. Exit Sub inside Try still runs Finally, so
    ''' events are re-enabled.
    ''' </summary>
    Private Sub AcuseCancelacionPDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AcuseCancelacionPDFBarButtonItem.ItemClick
        If Not bEnableEvents Then Exit Sub
        Try
            If bEnableEvents Then
                bEnableEvents = False
                Cursor = Cursors.WaitCursor
                If FacturasGridView.SelectedRowsCount = 0 Then

                    MessageBox.Show("Debe seleccionar un registro",
                                                "Información",
                                                MessageBoxButtons.OK,
                                                MessageBoxIcon.Information)
                    Exit Sub
                End If

                If FacturasGridView.SelectedRowsCount > 1 Then
                    MessageBox.Show("Debe seleccionar un solo registro",
                                                "Información",
                                                MessageBoxButtons.OK,
                                                MessageBoxIcon.Information)
                    Exit Sub

                End If

                If Not OpenFile(FacturasGridView.GetRowCellValue(FacturasGridView.FocusedRowHandle, "UUID")) Then
                    Dim CancelacionBAL = New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                    Dim UUID As String = FacturasGridView.GetRowCellValue(FacturasGridView.FocusedRowHandle, "UUID")
                    Dim CancelacionInfo = CancelacionBAL.GetCancelacionInfo(UUID)
                    If CancelacionInfo IsNot Nothing Then
                        If Not String.IsNullOrWhiteSpace(CancelacionInfo.AcuseCancelacionFinal) Then
                            Dim files = CancelacionBAL.GetFile(CancelacionInfo.Id, "AcuseCancelacionFinal")
                            If Not String.IsNullOrWhiteSpace(files) AndAlso IO.File.Exists(files) Then
                                Process.Start(files)
                            End If
                        Else
                            ' Both dates are set to the default DateTime value, because the
                            ' download is selected by UUID rather than by date range.
                            Dim SATProcess As New CLS_SATCancelados With {
                                .InitialDate = CDate(Nothing),
                                .EndDate = CDate(Nothing)
                            }
                            SATProcess.UUIDS = New List(Of String) From {UUID}
                            ' In Receptor mode the download targets Emitidos, and in any other
                            ' mode it targets Recibidos.
                            SATProcess.CurrentProcess = CType(IIf(TipoPendiente = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.Receptor, CLS_SATCancelados.Process.Emitidos, CLS_SATCancelados.Process.Recibidos), CLS_SATCancelados.Process)
                            SATProcess.DownloadPath = String.Empty
                            SATProcess.IsKeepFiles = False
                            ' Start returns without waiting, so the result arrives through the
                            ' handlers attached next. This handler's Finally runs while the
                            ' download is still in progress.
                            SATProcess.WaitForFinish = False
                            AddHandler SATProcess.OnProgressChanged, AddressOf OnProgressChanged
                            AddHandler SATProcess.OnFinished, AddressOf OnFinishedView
                            AddHandler SATProcess.OnError, AddressOf OnError
                            m_AcuseUUID = UUID
                            ' The splash is shown before Start so that progress events have a form
                            ' to update.
                            SetMessageToSplash("Descargando acuses", "Por favor espere...")
                            SATProcess.Start()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("AcuseCancelacionPDFBarButtonItem_ItemClick: {0}", ex.Message),
                                   "Información",
                                   MessageBoxButtons.OK,
                                   MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try


    End Sub

    ''' <summary>
    ''' Looks only for the stored cancellation request acknowledgement. It returns True only when a
    ''' path is recorded, the file exists and the file has been opened, and False when there is no
    ''' record or no file.
    ''' </summary>
    Private Function OpenFile(ByVal UUID As String) As Boolean
        Try
            Dim CancelacionBAL = New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
            Dim CancelacionInfo = CancelacionBAL.GetCancelacionInfo(UUID)
            If CancelacionInfo IsNot Nothing Then
                Dim files = CancelacionBAL.GetFile(CancelacionInfo.Id, "AcuseCancelacionSolicitud")
                If Not String.IsNullOrWhiteSpace(files) AndAlso IO.File.Exists(files) Then
                    Process.Start(files)
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Throw New Exception($"OpenFile: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Passes each progress caption and description from the SAT process to the shared splash.
    ''' </summary>
    Private Sub OnProgressChanged(sender As Object, e As CLS_WebBrowser.ProgressEventArgs)
        SetMessageToSplash(e.Caption, e.Description)
    End Sub

    Private Sub OnError(sender As Object, e As EventArgs)
        CloseSplash()
        ' The splash is closed before the SAT process error message is shown. The sender is the
        ' error message itself.
        MessageBox.Show($"OnError: {sender}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Closes the splash and then opens the acknowledgement for the UUID saved at start. Errors are
    ''' shown rather than rethrown, because this runs as an event handler.
    ''' </summary>
    Private Sub OnFinishedView(sender As Object, e As EventArgs)
        Try
            CloseSplash()
            ' The UUID used is the one recorded when the download was started.
            OpenFile(m_AcuseUUID)
            MessageBox.Show("Finalizado Correctamente",
                            "Información",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(String.Format("OnFinished: {0}", ex.Message),
                                                 "Información",
                                                 MessageBoxButtons.OK,
                                                 MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the shared splash on first use and shows it only if it is hidden, so repeated
    ''' progress calls just update the text. It depends on CloseSplash setting the field to Nothing,
    ''' so the next download creates a fresh manager.
    ''' </summary>
    Private Sub SetMessageToSplash(Caption As String, Description As String)

        If (splash Is Nothing) Then
            splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), False, False)
        End If

        If Not splash.IsSplashFormVisible Then
            splash.ShowWaitForm()
        End If

        splash.SetWaitFormCaption(Caption)
        splash.SetWaitFormDescription(Description)
    End Sub

    ''' <summary>
    ''' Closes the wait form if it is visible, then disposes the manager and clears the field.
    ''' Calling it again when nothing is open does nothing.
    ''' </summary>
    Private Sub CloseSplash()

        If (splash IsNot Nothing) Then
            If splash.IsSplashFormVisible Then
                splash.CloseWaitForm()
            End If
            splash.Dispose()
            splash = Nothing
        End If

    End Sub

End Class
