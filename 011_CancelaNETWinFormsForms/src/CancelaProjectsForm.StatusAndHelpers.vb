' Implements the cancellation-status, login, logging and acknowledgement helpers of the
' cancellation form. ObtenerEstatusDeCancelacion opens one SQL transaction, locks the two folio
' series rows, queries the fiscal status of a UUID, assigns a folio and saves a detail record
' before committing. LoginSat retries a small login dialog up to three times, then points a hidden
' browser at the tax portal. The acknowledgement button opens a stored file or starts a background
' download whose events drive a shared splash manager. LOG and BitProcessAutomatic append
' timestamped lines to one text file per day, each in its own folder.
Imports DevExpress.Utils
Imports DevExpress.Utils.Win
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Threading
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes
Imports LORVAVEX.MINETRA.WinForms

Partial Public Class CancelaProjectsForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Splash shown only while the external executable runs in EnviarUUIDAuditaNEt; it is hidden
    ''' again on both success and error.
    ''' </summary>
    Private SplashDownloadUUID As CTRL_LoadingSplash
    ''' <summary>
    ''' Folder used by LOG for its daily files; LOG creates it when missing.
    ''' </summary>
    Private path As String
    ''' <summary>
    ''' Folder used by BitProcessAutomatic for its daily files, kept apart from the one used by LOG.
    ''' </summary>
    Private BitProcessAuto As String
    ''' <summary>
    ''' Created lazily by SetMessageToSplash and released by CloseSplash, so at most one wait form
    ''' from this field is on screen at a time.
    ''' </summary>
    Private splash As DevExpress.XtraSplashScreen.SplashScreenManager
    Private m_CancelacionBAL As CLS_FacturasCancelacion_BAL
    Private m_ComprobanteBAL As CLS_ComprobanteBAL
    Private m_SerieBAL As CLS_SerieBAL
    ''' <summary>
    ''' UUID whose acknowledgement download is running, set just before the download starts so
    ''' OnFinishedView knows which file to open.
    ''' </summary>
    Private m_AcuseUUID As String

    Public WithEvents SatBrowserHide As System.Windows.Forms.WebBrowser

    ''' <summary>
    ''' Everything written here shares one transaction: the series locks, the folio-control read and
    ''' the save are committed together. AcuseXML is never assigned, so callers get back whatever
    ''' they passed in.
    ''' </summary>
    Public Function ObtenerEstatusDeCancelacion(ComprobanteInfo As LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo, CancelacionInfo As CLS_FacturasCancelacion_Info, ByRef AcuseXML As String) As LORVAVEX.MINETRA.Satelites.CancelaNET.CLS_ComprobanteInfo.eEstatusCancelacion
        Dim Transaction As CLS_SqlCommandWithTransaction = Nothing

        Try

            ' blnEntornoCFDI and pacConfiguration are computed but not read later in this method.
            Dim blnEntornoCFDI As Boolean = True
            If gGeneralConfig IsNot Nothing Then
                blnEntornoCFDI = gGeneralConfig.CFDIEnProduccion
            End If

            Dim pacConfiguration = New CLS_ConfiguracionPacBAL().GetConfiguracionPAC()


            'Iniciamos la transaccion
            Transaction = New CLS_SqlCommandWithTransaction([GLOBAL].CONFIG.SystemConnectionString)

            '========================================================================================================
            'Series
            '========================================================================================================
            Dim CancelacionSerieInfo = m_SerieBAL.GetSeriesBySerieWithTransact("CANC", Transaction)
            ' Both series must exist before any work is done; a missing one ends in the Catch
            ' block, which rolls back and rethrows.
            If CancelacionSerieInfo Is Nothing Then
                Throw New Exception(String.Format("No se encontró la Serie para cancelaciones: {0}", "CANC"))
            End If
            ' Locks the cancellation series row inside the transaction, so a concurrent caller
            ' waits here until this transaction commits or rolls back, and two callers cannot take
            ' the same folio.
            LockBookByUpdate(LORVAVEX.MINETRA.Satelites.Facturak.DataLayer.CLS_SerieDAO.BookName, CancelacionSerieInfo.Id, Transaction)

            Dim ConsultaSerieInfo = m_SerieBAL.GetSeriesBySerieWithTransact("CONS", Transaction)
            If ConsultaSerieInfo Is Nothing Then
                Throw New Exception(String.Format("No se encontró la Serie para consultas de Estatus de cancelación: {0}", "CONS"))
            End If
            LockBookByUpdate(LORVAVEX.MINETRA.Satelites.Facturak.DataLayer.CLS_SerieDAO.BookName, ConsultaSerieInfo.Id, Transaction)

            '========================================================================================================
            'FolioControl
            '========================================================================================================
            Dim BalFolioControl = New CLS_FoliosControlBAL() With {.ConnectionString = [GLOBAL].CONFIG.SystemConnectionString}

            ' In the AddendaGCE mode only, the folio quota is checked before any status query is
            ' spent.
            If gGeneralConfig.CFDVersion = LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.eCFDVersion.AddendaGCE Then
                'Obtenemos informacion del Control de Folios
                Dim Folioscontrol As LORVAVEX.MINETRA.Satelites.Facturak.CLS_FoliosControlInfo = BalFolioControl.GetFoliosControl(Transaction)
                If Folioscontrol Is Nothing OrElse Folioscontrol.FolioConsumidos > Folioscontrol.FoliosComprados Then
                    Throw New Exception("No hay folios disponibles. Favor de verificar.")
                End If
            End If

            'Obtenemos los estatus de cancelacion
            Dim CfdiStatusInfo As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(CancelacionInfo.RFCEmisor, CancelacionInfo.RFCReceptor, CancelacionInfo.Total, CancelacionInfo.UUID)
            ' The business-layer result is copied into the structure that
            ' SetComprobanteEstatusCancelacion expects; if the status query returned Nothing,
            ' CfdiStatus stays Nothing and the update below is skipped.
            Dim CfdiStatus As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo = Nothing
            If CfdiStatusInfo IsNot Nothing Then
                'Pasamos a la estructura
                CfdiStatus = New CFDLib.Bussines.FacturaHandler.CfdiStatusInfo() With {
                    .CodigoEstatus = CfdiStatusInfo.CodigoEstatus,
                    .Estatus = CfdiStatusInfo.Estado,
                    .EsCancelable = CfdiStatusInfo.EsCancelable,
                    .EstatusCancelacion = CfdiStatusInfo.EstatusCancelacion,
                    .RfcEmisor = CfdiStatusInfo.RfcEmisor,
                    .RfcReceptor = CfdiStatusInfo.RfcReceptor,
                    .UUID = CfdiStatusInfo.UUID
                }
            End If

            'Actualizamos el estatus del Documento
            Dim EsCancelable As Boolean = True
            ' EsCancelable starts True, so a missing status never blocks the save; otherwise the
            ' BAL decides cancellability and updates the comprobante whose EstatusCancelacion is
            ' read next.
            If CfdiStatus IsNot Nothing Then
                EsCancelable = m_ComprobanteBAL.SetComprobanteEstatusCancelacion(ComprobanteInfo, CfdiStatus, gGeneralConfig.PSECFDIconsultas)
            End If
            Dim NumberOfDoc As Long
            Dim detail As CLS_FacturasCancelacion_Info.DetailsInfo
            ' Cancelled documents take their folio from the CANC series and everything else from
            ' CONS. Example: FolioCancelacion 0 gives CDbl 0, which is not > 0, so the series'
            ' NextFolio is used and written back; an existing folio such as 15 is kept.
            If CLS_CancelacionCFDI.IsCancelled(ComprobanteInfo.EstatusCancelacion) Then
                CancelacionSerieInfo = m_SerieBAL.GetSerieFolio("CANC", "0", Transaction, False)
                NumberOfDoc = If(CDbl(ComprobanteInfo.FolioCancelacion) > 0, ComprobanteInfo.FolioCancelacion, CancelacionSerieInfo.NextFolio)
                ComprobanteInfo.FolioCancelacion = NumberOfDoc
                [Enum].TryParse(Of LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.ePSECFDI)(CfdiStatus.PAC, ComprobanteInfo.PSECFDICAN)

            Else
                CancelacionSerieInfo = m_SerieBAL.GetSerieFolio("CONS", 0, Transaction, False)
                NumberOfDoc = CancelacionSerieInfo.NextFolio
            End If
            ' The status from the comprobante is copied onto the cancellation record before
            ' saving, so both carry the same value.
            CancelacionInfo.EstatusCancelacion = ComprobanteInfo.EstatusCancelacion
            '========================================================================================================
            'Documentacion Soporte
            '========================================================================================================
            detail = New CLS_FacturasCancelacion_Info.DetailsInfo
            ' Each status query adds one detail line recording when it ran, who ran it, and the
            ' series and folio it used.
            With detail
                .FechaConsulta_ = Now
                .Usuario_ = [GLOBAL].gUsuario.Login
                .UUID_ = CancelacionInfo.UUID
                .FolioSerie_ = CancelacionSerieInfo.Serie
                .FolioNumber_ = NumberOfDoc
                If CfdiStatus IsNot Nothing Then [Enum].TryParse(Of LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.ePSECFDI)(CfdiStatus.PAC, .PSECFDI_)
            End With
            If CancelacionInfo.Details Is Nothing Then
                CancelacionInfo.Details = New List(Of CLS_FacturasCancelacion_Info.DetailsInfo)
            End If
            CancelacionInfo.Details.Add(detail)

            'Guardamos la cancelacion
            m_CancelacionBAL.Save(CancelacionInfo)

            'Comiteamos los cambios realizados
            Transaction.CommitTransaction()

            ' Disposing and clearing Transaction after the commit keeps the Catch block from
            ' rolling back committed work and keeps Finally from disposing it twice.
            Transaction.Dispose()
            Transaction = Nothing

            ' Checked only after the commit, so a non-cancellable result is still saved with its
            ' detail before the exception reaches the caller.
            If Not EsCancelable Then
                Throw New Exception(String.Format("El comprobante Serie: {0} Folio: {1} No es cancelable. Primero cancele los documentos relacionados.", ComprobanteInfo.FolioSeries, ComprobanteInfo.FolioNumber))
            End If
            Return ComprobanteInfo.EstatusCancelacion
        Catch ex As Exception
            If Transaction IsNot Nothing Then
                'Hacemos Roolback de la Transacction.
                Transaction.RollBackTransaction()
            End If
            ' Only the inner message is kept, prefixed with the method name; the original
            ' exception and its stack trace are not passed on.
            Throw New Exception(String.Format("ObtenerEstatusDeCancelacion: {0}", ex.Message))
        Finally
            If Transaction IsNot Nothing Then
                Transaction.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the row count from ExecuteNonQuery when both table names resolve; when either name
    ''' is blank nothing runs and the Integer default 0 comes back.
    ''' </summary>
    Public Function LockBookByUpdate(ByVal BookName As String, ByVal Id As Integer, ByVal transaction As CLS_SqlCommandWithTransaction) As Integer
        Try
            Dim MAESTRA As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            Dim HeaderTableName As String = MAESTRA.GetHeaderTableName(BookName)
            Dim DetailTableName As String = MAESTRA.GetDetailTableName(BookName)

            If Not String.IsNullOrWhiteSpace(HeaderTableName) AndAlso Not String.IsNullOrWhiteSpace(DetailTableName) Then
                ' Setting NUM_DOC to itself changes no data but takes update locks on the matching
                ' header and detail rows inside the caller's transaction. Both statements go as
                ' one batch, separated by a line break.
                Dim QueryLock As String = String.Format("UPDATE {0} SET NUM_DOC = NUM_DOC WHERE NUM_DOC = {1} {2}", HeaderTableName, Id, vbCrLf)
                QueryLock += String.Format("UPDATE {0} SET NUM_DOC = NUM_DOC WHERE NUM_DOC = {1}", DetailTableName, Id)
                Return transaction.ExecuteNonQuery(QueryLock)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("LockBookByUpdate :{0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Runs only when the configured data source is AUDITANET in any letter case; with any other
    ''' source it does nothing. The function declares no return type and returns Nothing.
    ''' </summary>
    Private Function EnviarUUIDAuditaNEt(ProjectID As String, UUIDS As String)
        Try
            If CancelacionConfigInfo.GeneralConfig.DataSource.ToUpper() = "AUDITANET" Then
                SplashDownloadUUID = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.UserDefined, HorzAlignment.Center)
                SplashDownloadUUID.Show("Espere un momento", "Procesando...")
                SplashDownloadUUID.Show("Espere un momento", "Descargando Comprobantes.....")

                ' Argument order is login, password, the fixed code ANED, project ID, then the
                ' UUID list. The first, second and fourth go through QuoteArgument; UUIDS is
                ' appended as given, so its own spaces split it into separate arguments.
                Dim command As String = String.Format("{0} {1} {2} {3} {4}", QuoteArgument(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Login), QuoteArgument(LORVAVEX.PROCNASA.GLOBAL.gUsuario.Password), "ANED", QuoteArgument(ProjectID), UUIDS)
                EnviarUUID = String.Empty
                Dim procStartInfo As New ProcessStartInfo
                ' The executable is looked up in the application's startup folder and started with
                ' a hidden window.
                procStartInfo.FileName = IO.Path.Combine(Application.StartupPath, "AuditaNET.exe")
                procStartInfo.Arguments = command
                procStartInfo.WindowStyle = ProcessWindowStyle.Hidden

                Dim MyProcss As New Process()
                MyProcss.StartInfo = procStartInfo
                MyProcss.Start()
                ' WaitForExit blocks the calling thread, normally the UI thread, until the child
                ' process ends; the exit code is not checked.
                MyProcss.WaitForExit()
                SplashDownloadUUID.Show("Espere un momento", "Descarga Finalizada....")
                SplashDownloadUUID.Hide()
            End If

        Catch ex As Exception
            If SplashDownloadUUID IsNot Nothing Then SplashDownloadUUID.Hide()
            ' In automatic mode errors go to the log file instead of a dialog, so an unattended
            ' run is never stopped by a message box.
            If ProcessAuto Then
                LOG(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message))
            Else
                MessageBox.Show(String.Format("EnviarUUIDAuditaNEt: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Quotes one argument using the usual Windows command-line parsing rules, so the child process
    ''' gets back the exact string. Non-empty values without space, tab, quote, line feed or
    ''' vertical tab come back unchanged; Nothing is treated as empty and becomes two quote
    ''' characters.
    ''' </summary>
    Private Shared Function QuoteArgument(value As String) As String
        If value Is Nothing Then value = String.Empty
        If value.Length > 0 AndAlso value.IndexOfAny(New Char() {" "c, ControlChars.Tab, ControlChars.Quote, ControlChars.Lf, ControlChars.VerticalTab}) < 0 Then
            Return value
        End If
        Dim sb As New System.Text.StringBuilder()
        sb.Append(""""c)
        Dim backslashes As Integer = 0
        ' Backslashes are only counted, because their meaning depends on what follows. Before a
        ' quote, n of them become 2n+1 plus the quote, so x\"y becomes "x\\\"y". Before any other
        ' character they are copied as they are.
        For Each c As Char In value
            If c = "\"c Then
                backslashes += 1
            ElseIf c = """"c Then
                sb.Append("\"c, backslashes * 2 + 1)
                sb.Append(c)
                backslashes = 0
            Else
                sb.Append("\"c, backslashes)
                sb.Append(c)
                backslashes = 0
            End If
        Next
        ' Backslashes at the end are doubled so they do not escape the closing quote. Example:
        ' C:\dir \ becomes "C:\dir \\".
        sb.Append("\"c, backslashes * 2)
        sb.Append(""""c)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Refreshes the grid and rebuilds LoadedUUIDsDictionary from the rows currently bound to
    ''' FacturasGridControl. The Finally block always restores the cursor and turns event handling
    ''' back on, even on error.
    ''' </summary>
    Private Function ActualizarTabla()
        Try

            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()

            ' Only for sent documents, missing comprobante data is completed first: by the
            ' CLS_CancelacionCFDI BAL when no data source is configured, otherwise by this form's
            ' own routine for that source.
            If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviadas Then

                Dim bal As New CLS_CancelacionCFDI
                InstanceCancelacionCFDI(bal)

                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                    bal.AutoCompletarInformacionComprobantes()
                Else
                    Me.AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                End If

            End If

            LoadedUUIDsDictionary.Clear()

            ' LoadPendientes(True) is handed to Callback.RunMethod on a new Thread, while the
            ' dictionary below is filled from whatever DataSource the grid holds at that moment.
            Callback.RunMethod(New Thread(Sub() LoadPendientes(True)))

            If Not FacturasGridControl.DataSource Is Nothing Then
                Dim dt As DataTable = TryCast(FacturasGridControl.DataSource, DataTable)

                If dt IsNot Nothing Then
                    For Each row As DataRow In dt.Rows
                        ' The key is the issuer RFC for sent documents and the receiver RFC
                        ' otherwise; column names are upper-case in the DataTable.
                        Dim RFC As String = row(If(TipoPendiente = LORVAVEX.MINETRA.CoreFoundation.eBOOK.CLS_eBOOK.eTipoCancelacion.Enviadas, "RFCEmisor".ToUpper(), "RFCReceptor".ToUpper())).ToString()
                        Dim UUID As String = row("UUID".ToUpper()).ToString()

                        ' Rows with a null or blank UUID are skipped. Duplicate UUIDs under one
                        ' RFC are added again, since the list does not check for them.
                        If Not IsDBNull(row("UUID".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(CStr(row("UUID".ToUpper()))) Then

                            If LoadedUUIDsDictionary.ContainsKey(RFC) Then
                                LoadedUUIDsDictionary.Item(RFC).Add(UUID)
                            Else
                                LoadedUUIDsDictionary.Add(RFC, New List(Of String) From {UUID})
                            End If
                        End If
                    Next
                End If
            End If

            Try
                Dim gridHelper As New CLS_xtraGridControl()
                ' The saved grid layout is looked up by form name plus the numeric value of
                ' TipoPendiente, so each cancellation type keeps its own layout. Failures are
                ' ignored.
                gridHelper.RestoreDevexpressLayout(Me.Name, CStr(CInt(Me.TipoPendiente)), FacturasGridView)
            Catch ex As Exception
                'No mostramos el problema por el momento, solo evitamos que salga el error
            End Try

        Catch ex As Exception
            MessageBox.Show($"xCNP180011_Load: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Function

    ''' <summary>
    ''' Each pass opens a new login dialog with the attempt number. The attempt counts as valid only
    ''' with no error message, a browser present, and a browser URL exactly equal to the portal
    ''' root.
    ''' </summary>
    Public Sub LoginSat()
        Try
            Dim cont As Integer = 0
            Dim Login As Boolean = True

            Dim objSplash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), True, False)

            While Login = True
                cont += 1
                Dim validacionLogin As Boolean = True
                Using form As New CancelaNETWinForms.Forms.SATProcess.SatLoginForm
                ' At 5x5 pixels the dialog is practically invisible while it runs its browser
                ' login.
                form.Size = New Size(5, 5)
                form.AttemptLogin = cont
                form.ShowDialog()

                If Not String.IsNullOrEmpty(form.ErrorMessage) Then
                    validacionLogin = False
                ElseIf form.WebBrowserSAT Is Nothing Then
                    validacionLogin = False
                ElseIf Not form.WebBrowserSAT Is Nothing Then
                    If form.WebBrowserSAT.Url Is Nothing OrElse Not form.WebBrowserSAT.Url.ToString = "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        validacionLogin = False
                    End If
                ElseIf Not form.WebBrowserSAT Is Nothing AndAlso form.WebBrowserSAT.Document IsNot Nothing AndAlso form.WebBrowserSAT.Document.GetElementById("ctl00_MainContent_UpnlBusqueda") Is Nothing Then
                    validacionLogin = False
                End If
                ' Only the third failed attempt ends the loop with an error, so there are never
                ' more than three dialogs. In automatic mode it logs and closes the form;
                ' otherwise the exception reaches the Catch below.
                If Not (validacionLogin) And cont = 3 Then
                    If ProcessAuto Then
                        LOG(String.Format("No se pudo iniciar sesión en SAT: {0}", form.ErrorMessage))
                        Me.Close()
                        Exit Sub
                    Else
                        Throw New Exception(String.Format("No se pudo iniciar sesión en SAT: {0}", form.ErrorMessage))
                    End If
                End If

                If validacionLogin Then
                    Login = False
                End If
                End Using
            End While

            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

            SatBrowserHide = New WebBrowser()
            SatBrowserHide.ScriptErrorsSuppressed = True
            ' The shared step and link on CLS_SATProcess are set before Navigate is called, so any
            ' code that reads them during the first page load sees the search-pendings step.
            AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.SearchPendings
            AuditaNET.Classes.CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/"
            SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/")

            If objSplash.IsSplashFormVisible Then
                objSplash.CloseWaitForm()
            End If

        Catch ex As Exception
            If ProcessAuto Then
                LOG(String.Format("Error loginSat(): {0}", ex.Message))
                Me.Close()
            Else
                Throw New Exception(String.Format("No se pudo iniciar sesión en SAT: {0}", ex.Message))
            End If


        End Try

    End Sub

    ''' <summary>
    ''' Works only in automatic mode and keeps the same daily-file format as LOG, but writes to the
    ''' BitProcessAuto folder. Example: a run on 2 March produces 2 March's yyyy-MM-dd date followed
    ''' by .TXT inside that folder.
    ''' </summary>
    Public Sub BitProcessAutomatic(text As String)
        If ProcessAuto Then
            Dim LogFile As String = String.Format("{0}\{1}.TXT", BitProcessAuto, Date.Now.Date.ToString("yyyy-MM-dd"))

            If Not IO.Directory.Exists(BitProcessAuto) Then
                'Si no existe genera la carpeta
                IO.Directory.CreateDirectory(BitProcessAuto)
            End If


            If Not IO.File.Exists(LogFile) Then
                'Si no existe genera el archivo TXT
                Using sw As IO.StreamWriter = IO.File.CreateText(LogFile)
                    ' The timestamp is joined directly to the text, with no separator between
                    ' them.
                    sw.WriteLine(Now & text)
                End Using
            Else
                'Si existe, lo abre y lo continua escribiendo las lineas que se agreguen
                IO.File.AppendAllText(LogFile, vbNewLine & Now & text)
            End If

        End If

    End Sub

    Public Sub LOG(ByVal text As String)

        ' One file per calendar day. A new file starts with a WriteLine, and later entries are
        ' appended with a leading line break instead.
        Dim LogFile As String = String.Format("{0}\{1}.TXT", path, Date.Now.Date.ToString("yyyy-MM-dd"))

        If Not IO.Directory.Exists(path) Then
            'Si no existe genera la carpeta
            IO.Directory.CreateDirectory(path)
        End If


        If Not IO.File.Exists(LogFile) Then
            'Si no existe genera el archivo TXT
            Using sw As IO.StreamWriter = IO.File.CreateText(LogFile)
                sw.WriteLine(Now & text)
            End Using
        Else
            'Si existe, lo abre y lo continua escribiendo las lineas que se agreguen
            IO.File.AppendAllText(LogFile, vbNewLine & Now & text)
        End If
    End Sub

    Private Sub DocumentationSupportBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        ' bEnableEvents guards against re-entry: it is cleared while the handler runs and restored
        ' in Finally, so clicks during the work are ignored.
        If Not bEnableEvents Then
            Exit Sub
        End If
        Try
            Me.bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim UUID As String = Me.GetSelectedUUIDRow()
            Me.ShowDocumentationForm(UUID)
        Catch ex As Exception
            MessageBox.Show($"DocumentationSupportBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            Me.bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uses the first selected row handle only. Group rows are refused, because they hold no
    ''' comprobante.
    ''' </summary>
    Private Function GetSelectedUUIDRow() As String
        Try
            Dim RowHandlers As Integer() = Me.FacturasGridView.GetSelectedRows()
            If RowHandlers Is Nothing OrElse RowHandlers.Length < 1 Then
                Throw New Exception($"Favor de seleccionar un comprobante")
            End If
            If Me.FacturasGridView.IsGroupRow(RowHandlers.First()) Then
                Throw New Exception($"Favor de seleccionar un comprobante")
            End If
            Return CStr(Me.FacturasGridView.GetRowCellValue(RowHandlers.First(), "UUID".ToUpper()))
        Catch ex As Exception
            Throw New Exception($"GetSelectedUUIDRow: {ex.Message}")
        End Try
    End Function

    Private Sub ShowDocumentationForm(uuid As String)
        Try
            Using form As New DocumentationSupportForm
                form.UUID = uuid
                form.ShowDialog()
            End Using
        Catch ex As Exception
            Throw New Exception($"ShowDocumentationForm: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Needs exactly one selected row but reads the UUID from the focused row. The stored request
    ''' acknowledgement is tried first, then the stored final acknowledgement, and only then is a
    ''' download started.
    ''' </summary>
    Private Sub AcuseCancelacionPDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs)
        If Not bEnableEvents Then Exit Sub
        Try
            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor
            If FacturasGridView.SelectedRowsCount = 0 Then
                MessageBox.Show("Debe seleccionar un registro", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' Exit Sub inside Try still runs Finally, which turns events back on and resets
                ' the cursor.
                Exit Sub
            ElseIf Me.FacturasGridView.SelectedRowsCount > 1 Then
                MessageBox.Show("Debe seleccionar un solo registro", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If Not OpenFile(CStr(FacturasGridView.GetRowCellValue(FacturasGridView.FocusedRowHandle, "UUID"))) Then

                Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL
                Dim UUID As String = CStr(FacturasGridView.GetRowCellValue(FacturasGridView.FocusedRowHandle, "UUID"))
                Dim CancelacionInfo = CancelacionBAL.GetCancelacionInfo(UUID)
                If CancelacionInfo IsNot Nothing Then
                    If Not String.IsNullOrWhiteSpace(CancelacionInfo.AcuseCancelacionFinal) Then
                        Dim path As String = CancelacionBAL.GetFile(CancelacionInfo.Id, "AcuseCancelacionFinal")
                        If Not String.IsNullOrWhiteSpace(path) AndAlso IO.File.Exists(path) Then
                            Process.Start(path)
                        End If
                    Else
                        Dim SATCancelados As New CLS_SATCancelados
                        SATCancelados.InitialDate = Date.MinValue
                        SATCancelados.EndDate = Date.MinValue
                        SATCancelados.UUIDS = New List(Of String) From {UUID}
                        ' The download mode follows the form's type: issued documents for sent
                        ' cancellations, received ones otherwise.
                        SATCancelados.CurrentProcess = IIf(Me.TipoPendiente = LORVAVEX.MINETRA.CoreFoundation.eBOOK.CLS_eBOOK.eTipoCancelacion.Enviadas, CLS_SATCancelados.Process.Emited, CLS_SATCancelados.Process.Receipt)
                        SATCancelados.DownloadPath = String.Empty
                        SATCancelados.IsKeepFiles = False
                        SATCancelados.WaitForFinish = False

                        ' The handlers close the splash and report the outcome once the download
                        ' ends, because this method returns straight after Start.
                        AddHandler SATCancelados.OnProgressChanged, AddressOf OnProgressChanged
                        AddHandler SATCancelados.OnFinished, AddressOf OnFinishedView
                        AddHandler SATCancelados.OnError, AddressOf OnError

                        m_AcuseUUID = UUID
                        SetMessageToSplash("Descargando acuses", "Por favor espere...")
                        SATCancelados.Start()

                    End If
                End If

            End If


        Catch ex As Exception
            MessageBox.Show($"AcuseCancelacionPDFBarButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a cancellation record exists for the UUID and the path stored for its
    ''' request acknowledgement points to an existing file, which is then opened with the default
    ''' program.
    ''' </summary>
    Private Function OpenFile(UUID As String) As Boolean
        Try
            Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL
            Dim CancelacionInfo = CancelacionBAL.GetCancelacionInfo(UUID)
            If CancelacionInfo IsNot Nothing Then
                Dim path As String = CancelacionBAL.GetFile(CancelacionInfo.Id, "AcuseCancelacionSolicitud")
                If Not String.IsNullOrWhiteSpace(path) AndAlso IO.File.Exists(path) Then
                    Process.Start(path)
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Throw New Exception($"OpenFile: {ex.Message}")
        End Try
    End Function

    ''' <summary>
    ''' Passes each download progress event's caption and description to the shared splash.
    ''' </summary>
    Private Sub OnProgressChanged(ByVal sender As Object, ByVal e As LORVAVEX.MINETRA.Satelites.CancelaNET.Classes.CLS_WebBrowser.ProgressEventArgs)
        SetMessageToSplash(e.Caption, e.Description)
    End Sub
    Private Sub OnError(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The splash is closed before showing the message so it does not stay on screen. The
        ' sender is the error message itself, not the CLS_SATCancelados that raised the event.
        CloseSplash()
        MessageBox.Show($"OnError: {sender}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub OnFinishedView(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            CloseSplash()
            ' The UUID used is the one recorded when the download was started.
            OpenFile(m_AcuseUUID)
            MessageBox.Show("Finalizado Correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show($"OnFinished: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the splash manager on first use, after CloseSplash has cleared it, and shows the
    ''' wait form only if it is not already visible, so repeated calls just update its texts.
    ''' </summary>
    Private Sub SetMessageToSplash(ByVal Caption As String, ByVal Description As String)
        If splash Is Nothing Then splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), False, False)
        If Not splash.IsSplashFormVisible Then
            splash.ShowWaitForm()
        End If
        splash.SetWaitFormCaption(Caption)
        splash.SetWaitFormDescription(Description)
    End Sub
    ''' <summary>
    ''' Disposes the manager and clears the field, so the next SetMessageToSplash builds a fresh
    ''' one.
    ''' </summary>
    Private Sub CloseSplash()
        If splash IsNot Nothing Then
            If splash.IsSplashFormVisible Then
                splash.CloseWaitForm()
            End If
            splash.Dispose()
            splash = Nothing
        End If
    End Sub

    Private Sub RefreshPendingsByType()
        ' LoadPendientes receives True only when the form is showing sent cancellations.
        LoadPendientes(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviadas)
    End Sub

    Private Sub RefreshAllPendings()
        LoadPendientes(True)
    End Sub

End Class
