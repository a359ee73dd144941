' Part of the pending-cancellations form that refreshes the invoice grid, signs in to the SAT
' portal, writes daily text logs and opens the documentation dialog for a selected voucher.
' ActualizarTabla reloads the pending list and rebuilds LoadedUUIDsDictionary from the rows the
' grid holds. LoginSat shows a login dialog up to three times and then points a hidden browser at
' the portal. LOG and BitProcessAutomatic write to the same style of per-day file in two different
' folders. The shared flag bEnableEvents blocks grid and button handlers while a refresh or a
' handler is running, and the Finally blocks set it back.
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.ComprobantesCfdi
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports System.Runtime.InteropServices
Imports System.Threading
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.WinForms.Common.Kernel
Imports System.IO
Imports LORVAVEX.MINETRA.WinForms.ComprobantesCFDI


Partial Public Class CancelacionPendientesForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm
#Region "Variables Privadas"

#End Region

#Region "Métodos Privados"
    Private Function ActualizarTabla()
        Try
            LabelControlConsulta.Text = "Última consulta: " & GetLastVerify()
            ' Voucher details are filled in only for the Cancelacion type. With no configured data
            ' source, the CLS_CancelacionCFDI object does it itself; otherwise the form's own
            ' routine is given that source.
            If TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Cancelacion Then
                Dim CancelacionCFDI = New CLS_CancelacionCFDI()
                InstanceCancelacionCFDI(CancelacionCFDI)
                If String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                    CancelacionCFDI.AutoCompletarInformacionComprobantes()
                Else
                    AutoCompletarInformacionComprobantes(CancelacionConfigInfo.GeneralConfig.DataSource)
                End If

            End If
            ' The dictionary is emptied and rebuilt from whatever DataTable the grid holds at this
            ' point, after LoadPendientes(True) has been handed to Callback.RunMethod on a new
            ' thread.
            LoadedUUIDsDictionary.Clear()
            Callback.RunMethod(New Thread(Sub() LoadPendientes(True)))

            If FacturasGridControl.DataSource IsNot Nothing AndAlso TypeOf (FacturasGridControl.DataSource) Is DataTable Then
                Dim Facturas As DataTable = FacturasGridControl.DataSource
                For Each Factura As DataRow In Facturas.Rows
                    ' Columns are looked up by upper-case names. For Consultapendientes the rows
                    ' are grouped by issuer RFC, and for every other type by receiver RFC.
                    Dim RFCKey = If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Consultapendientes, Factura("RFCEmisor".ToUpper()).ToString(), Factura("RFCReceptor".ToUpper()).ToString())
                    Dim RFCUUIDValue = Factura("UUID".ToUpper()).ToString()
                    ' Rows whose UUID is DBNull or blank are skipped. Two rows with the same RFC
                    ' and UUIDs A and B end up as one key whose list is {A, B}.
                    If Not IsDBNull(Factura("UUID".ToUpper())) AndAlso Not String.IsNullOrWhiteSpace(Factura("UUID".ToUpper())) Then
                        If LoadedUUIDsDictionary.ContainsKey(RFCKey) Then
                            LoadedUUIDsDictionary(RFCKey).Add(RFCUUIDValue)
                        Else
                            LoadedUUIDsDictionary.Add(RFCKey, New List(Of String)({RFCUUIDValue}))
                        End If
                    End If
                Next
            End If

            ' A failure while restoring the saved grid layout is swallowed, so the refresh itself
            ' still counts as successful.
            Try
                Dim Xtra As New LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_xtraGridControl
                Xtra.RestoreDevexpressLayout(Me.Name, TipoPendiente, Me.FacturasGridView)
            Catch
            End Try
        Catch ex As Exception
            MessageBox.Show(String.Format("xCNP180000_Load: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Runs on success and on failure, so the cursor and the event guard are always
            ' restored.
            Me.Cursor = Cursors.Default
            bEnableEvents = True
        End Try
    End Function


#End Region

#Region "Métodos de la interfaz"
    Public Sub LoginSat()
        Try
            Dim AttemptCounter As Integer = 0
            ' The name is inverted: True means "keep trying". The loop ends only when an attempt
            ' succeeds, or when the third attempt fails and the method exits or throws.
            Dim LoggedIn As Boolean = True
            Dim SplashManager As New SplashScreenManager(Me, GetType(WaitForm1), True, False)
            While LoggedIn
                AttemptCounter = AttemptCounter + 1
                Dim IsLoggedIn As Boolean = True
                ' Each attempt uses a fresh dialog that is disposed at the end of the iteration,
                ' and it is told which attempt number it is.
                Using LoginForm As New SATProcess.SatLoginForm
                LoginForm.Size = New Size(5, 5)
                LoginForm.AttemptLogin = AttemptCounter
                LoginForm.ShowDialog()

                ' An attempt fails if the dialog reports an error, exposes no browser, or its
                ' browser is not sitting exactly on the portal's root address.
                If Not String.IsNullOrEmpty(LoginForm.ErrorMessage) Then
                    IsLoggedIn = False
                ElseIf LoginForm.WebBrowserSAT Is Nothing Then
                    IsLoggedIn = False
                ElseIf LoginForm.WebBrowserSAT IsNot Nothing Then
                    If LoginForm.WebBrowserSAT.Url Is Nothing OrElse LoginForm.WebBrowserSAT.Url.ToString() <> "https://portalcfdi.facturaelectronica.sat.gob.mx/" Then
                        IsLoggedIn = False
                    End If
                End If

                ' On the third failure, automatic mode logs the error and closes the form without
                ' throwing. Interactive mode throws, and the outer handler then deals with it.
                If Not IsLoggedIn And AttemptCounter = 3 Then
                    If ProcessAuto Then
                        LOG(String.Format("No se pudo iniciar sesión en SAT: {0}", LoginForm.ErrorMessage))

                        Me.Close()
                        Exit Sub
                    Else
                        Throw New Exception(String.Format("No se pudo iniciar sesión en SAT: {0}", LoginForm.ErrorMessage))
                    End If
                End If

                If IsLoggedIn Then
                    LoggedIn = False
                End If
                End Using
            End While

            ' This is a shared Control setting, so after this line cross-thread access to any
            ' control in the process is no longer checked.
            CheckForIllegalCrossThreadCalls = False
            SatBrowserHide = New WebBrowser()
            SatBrowserHide.ScriptErrorsSuppressed = True
            ' The shared step and link in CLS_SATProcess are set before the hidden browser starts
            ' navigating to the same portal address.
            AuditaNET.Classes.CLS_SATProcess.CurrentStep = AuditaNET.Classes.CLS_SATProcess.SATStep.URLAccess
            AuditaNET.Classes.CLS_SATProcess.CurrentLink = "https://portalcfdi.facturaelectronica.sat.gob.mx/"
            SatBrowserHide.Navigate("https://portalcfdi.facturaelectronica.sat.gob.mx/")
            If SplashManager.IsSplashFormVisible = True Then
                SplashManager.CloseWaitForm()
            End If
        Catch ex As Exception
            ' In automatic mode the error is written to the log and the form closed, so no exception
            ' escapes from an unattended run.
            If ProcessAuto Then
                LOG(String.Format("Error loginSat() {0}", ex.Message))
                Me.Close()
            Else
                Throw New Exception(String.Format("No se pudo iniciar sesión en SAT: {0}", ex.Message))
            End If
        End Try
    End Sub
    Public Sub BitProcessAutomatic(ByVal text As String)
        If ProcessAuto Then
            ' Entries are written only in automatic mode, into one file per day named after the
            ' date under the BitProcessAuto folder. The folder is created if it is missing.
            Dim fichero As String = String.Format("{0}\{1}.TXT", BitProcessAuto, Date.Now.Date.ToString("yyyy-MM-dd"))
            If Not Directory.Exists(BitProcessAuto) Then Directory.CreateDirectory(BitProcessAuto)
            If Not File.Exists(fichero) Then
                Using objWriter As StreamWriter = File.CreateText(fichero)
                    ' The timestamp is joined straight to the text with no separator. The first
                    ' entry ends with WriteLine's line break, and later entries are appended with
                    ' a leading line break.
                    objWriter.WriteLine(Now & text)
                End Using
            Else
                File.AppendAllText(fichero, vbNewLine & Now & text)
            End If
        End If
    End Sub
    Public Sub LOG(ByVal text As String)
        ' Same per-day file format as BitProcessAutomatic, but under path and whatever the mode.
        Dim fichero As String = String.Format("{0}\{1}.TXT", path, Date.Now.Date.ToString("yyyy-MM-dd"))
        If Not Directory.Exists(path) Then Directory.CreateDirectory(path)
        If Not File.Exists(fichero) Then
            Using objWriter As StreamWriter = File.CreateText(fichero)
                objWriter.WriteLine(Now & text)
            End Using
        Else
            File.AppendAllText(fichero, vbNewLine & Now & text)
        End If
    End Sub
#Region "Documentación y Soporte"
    Private Sub DocumentationSupportBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles DocumentationSupportBarButtonItem.ItemClick
        ' While the guard is False, clicks are ignored, so the button cannot re-enter while its
        ' dialog is open.
        If bEnableEvents Then
            Try
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                Dim UUID As String = GetSelectedUUIDRow()
                ShowDocumentationForm(UUID)

            Catch ex As Exception
                ' Error messages build up the prefixes of each method they pass through. With
                ' nothing selected the user sees "DocumentationSupportBarButtonItem_ItemClick:
                ' GetSelectedUUIDRow: Favor de seleccionar un comprobante".
                MessageBox.Show(String.Format("DocumentationSupportBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub
    Private Function GetSelectedUUIDRow() As String
        Try
            Dim SelectedRows() As Integer = FacturasGridView.GetSelectedRows()
            If SelectedRows Is Nothing OrElse SelectedRows.Length < 1 Then
                Throw New Exception("Favor de seleccionar un comprobante")
            End If
            ' Only the first selected row is used. If it is a group header rather than a data row,
            ' it counts as no selection.
            If FacturasGridView.IsGroupRow(SelectedRows.First()) Then
                Throw New Exception("Favor de seleccionar un comprobante")
            End If
            Return FacturasGridView.GetRowCellValue(SelectedRows.First(), "UUID".ToUpper())
        Catch ex As Exception
            Throw New Exception(String.Format("GetSelectedUUIDRow: {0}", ex.Message))
        End Try
    End Function
    Private Sub ShowDocumentationForm(ByVal uuid As String)
        Try
            ' The dialog is modal and is disposed when it closes, whether or not it throws.
            Using DocumentationDialog As New xCNP150010
                DocumentationDialog.UUID = uuid
                DocumentationDialog.ShowDialog()
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("ShowDocumentationForm: {0}", ex.Message))
        End Try
    End Sub

#End Region
#End Region
End Class
