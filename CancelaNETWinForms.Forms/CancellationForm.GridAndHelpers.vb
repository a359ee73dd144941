' Handles the cancellation form's ribbon actions, grid cell behaviour and the small helper classes
' used when work runs off the UI thread. Ribbon clicks either show the format of one selected
' voucher through the configured data source or show a glossary of cancellation statuses. Grid
' events draw empty cancellation dates as blank, give status tooltips, show a hand cursor over
' check-edit cells that hold a value, and turn text into check states. The Shown event loads
' configuration on a background task. The nested helper classes carry data into a delegate that is
' sent back to the form with Invoke, so grid binding and lookup setup run on the UI thread.
' Several paths switch the connection by RFC and rely on setting it back to ProjectCode
' afterwards.
Imports System.IO
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.Core.eFacturas.BusinessLayer
Imports LORVAVEX.MINETRA.Core.eFacturas.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak

Partial Public Class CancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Shows the format of exactly one selected voucher. bEnableEvents blocks a second click while
    ''' one is running. Finally always resets it along with the cursor, buttons, status message and
    ''' wait form, including on the early Exit Sub paths, because Exit Sub inside Try still runs
    ''' Finally.
    ''' </summary>
    Private Sub PDFBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles PDFBarButtonItem.ItemClick

        If bEnableEvents = True Then

            bEnableEvents = False
            Me.Cursor = Cursors.WaitCursor

            Dim splashManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)

            Try

                EnableButtons(False)
                MyBase.SetProgramMessage("Intentando visualizar la factura...")

                Dim Seleccionado As New List(Of Integer)

                ' With grouping, GetSelectedRows can return group row handles, and these are
                ' skipped so only data rows count. For example, selecting one group header and one
                ' invoice leaves a count of 1 and the format is shown.
                For Each Fila As Integer In ComprobantesGridView.GetSelectedRows

                    If Not ComprobantesGridView.IsGroupRow(Fila) Then
                        Seleccionado.Add(Fila)
                    End If

                Next

                If Seleccionado.Count <= 0 Then
                    If splashManager.IsSplashFormVisible Then
                        splashManager.CloseWaitForm()
                    End If

                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If

                If Seleccionado.Count > 1 Then

                    If splashManager.IsSplashFormVisible Then
                        splashManager.CloseWaitForm()
                    End If

                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub

                End If

                splashManager.ShowWaitForm()
                splashManager.SetWaitFormCaption("Espere un momento...")
                splashManager.SetWaitFormDescription("Cargando Formato...")

                ' After the two count checks, exactly one data row handle remains.
                Dim row = Seleccionado(0)

                Dim UUID As String = ComprobantesGridView.GetRowCellValue(row, "UUID")

                Dim ComprobanteBookId As String = ComprobantesGridView.GetRowCellValue(row, "ComprobanteBookId")

                ' When TipoComprobante is 0 the issuer RFC is read; any other value reads the
                ' receiver RFC. That RFC picks the connection that ChangeConfig99ConnectionByRFC
                ' switches to before the configuration is loaded.
                Dim RFC As String = ComprobantesGridView.GetRowCellValue(row, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor"))

                ChangeConfig99ConnectionByRFC(RFC)

                ' The general configuration is read after the connection switch, so it comes from
                ' that RFC's data. Its Guardata project id is the only module entry passed to
                ' VerFormato.
                Dim ConfigSAT_BAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak.CLS_GeneralConfigBAL()
                Dim ConfigSATInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = ConfigSAT_BAL.LoadGeneralConfiguracion()

                Dim Modules As New Generic.Dictionary(Of MOD_Funciones.eCFDModules, Integer)
                Modules.Add(MOD_Funciones.eCFDModules.Guardata, ConfigSATInfo.IdGuardataProject)

                If splashManager.IsSplashFormVisible Then
                    splashManager.CloseWaitForm()
                End If

                ' DataSource picks the module and is compared in upper case, so "AuditaNet",
                ' "AUDITANET" and "SAT" all map to AuditaNet. A non-empty value that matches no
                ' Case shows nothing and gives no message.
                Dim ConfigSource As String = CancelacionConfigInfo.GeneralConfig.DataSource

                If Not String.IsNullOrWhiteSpace(ConfigSource) Then
                    Select Case ConfigSource.ToUpper()
                        Case "AUDITANET", "SAT"
                            CancelaNET.MOD_Funciones.VerFormato(Modules, UUID, ComprobanteBookId, MOD_Funciones.eCFDModules.AuditaNet, True)
                        Case "GUARDATA"
                            CancelaNET.MOD_Funciones.VerFormato(Modules, UUID, ComprobanteBookId, MOD_Funciones.eCFDModules.Guardata, True)
                        Case "VALIDANET"
                            CancelaNET.MOD_Funciones.VerFormato(Modules, UUID, ComprobanteBookId, MOD_Funciones.eCFDModules.ValidaNet, True)
                        Case "FACTURAK"
                            CancelaNET.MOD_Funciones.VerFormato(Modules, UUID, ComprobanteBookId, MOD_Funciones.eCFDModules.Facturak, True)
                    End Select
                Else
                    MessageBox.Show("No se ha configurado el origen de datos, por tal motivo no es posible visualizar el PDF.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

                ' Sets the connection back to the form's project. The Catch repeats this, so an
                ' exception after the switch does not leave the form on the RFC's connection.
                ChangeConfig99Connection(ProjectCode)

                ComprobantesGridView.ClearSelection()

            Catch ex As Exception
                MessageBox.Show($"PDFBarButtonItem_ItemClick: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ChangeConfig99Connection(ProjectCode)
            Finally
                bEnableEvents = True
                Me.Cursor = Cursors.Default

                EnableButtons(True)
                MyBase.SetProgramMessage(String.Empty)

                If splashManager.IsSplashFormVisible Then
                    splashManager.CloseWaitForm()
                End If
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Gives a tooltip only for cells of the cancellation status column. The cell value is read as
    ''' an Integer and compared with eStatusCancelacion members; a value with no matching Case gets
    ''' an empty text. The tooltip key joins the hit-test kind and the row handle, so moving to
    ''' another row gives a new key and new text, while staying on the same cell keeps the current
    ''' tooltip. Errors are shown in a message box.
    ''' </summary>
    Private Sub ConceptoToolTipController_GetActiveObjectInfo(ByVal sender As Object, ByVal e As DevExpress.Utils.ToolTipControllerGetActiveObjectInfoEventArgs) Handles ConceptoToolTipController.GetActiveObjectInfo
        Try
            ' With no rows there is nothing to hit-test, so no tooltip is given.
            If ComprobantesGridView.RowCount = 0 Then Exit Sub

            Dim info As ToolTipControlInfo = Nothing
            Dim view As GridView = TryCast(ComprobantesGridControl.GetViewAt(e.ControlMousePosition), GridView)
            If view Is Nothing Then Exit Sub
            Dim hi As GridHitInfo = view.CalcHitInfo(e.ControlMousePosition)

            If hi.InRowCell AndAlso hi.Column.Name.Equals("EstatusCancelacionGridColumn") Then
                Dim idEstatusCancelacion As Integer = view.GetRowCellValue(hi.RowHandle, hi.Column)
                Dim detalleEstatusCancelacion As String = String.Empty

                Dim hitInfo As GridHitInfo = view.CalcHitInfo(e.ControlMousePosition)

                ' These texts match the glossary wording in GlosarioBarButtonItem_ItemClick, so a
                ' change to one needs the same change in the other.
                Select Case idEstatusCancelacion
                    Case eStatusCancelacion.CANCELADO_SIN_ACEPTACION

                        detalleEstatusCancelacion = "Significa cuando el CFDI se cancelo sin necesidad de la autorización del receptor, este tendrá el estado de <<Cancelado>> y un estatus de cancelación de <<Cancelado sin aceptación>>."

                    Case eStatusCancelacion.CANCELADO_CON_ACEPTACION

                        detalleEstatusCancelacion = "Significa que se Acepta la cancelación. Se cancela el CFDI y se genera acuse."

                    Case eStatusCancelacion.ACEPTACION_CANCELACION

                        detalleEstatusCancelacion = "Significa que se Acepta la cancelación. Se cancela el CFDI y se genera acuse. El usuario hizo clic en el botón aceptar cancelación."

                    Case eStatusCancelacion.PLAZO_VENCIDO

                        detalleEstatusCancelacion = "Si el RECEPTOR no atiende la solicitud: se cancela cambiando el estatus a <<Cancelado Plazo Vencido>> (Aceptación ficta)."

                    Case eStatusCancelacion.SOLICITUD_RECHAZADA

                        detalleEstatusCancelacion = "Significa que el receptor rechaza la cancelación, no se cancela el CFDI y el estatus cambia a <<Solicitud Rechazada>>."

                    Case eStatusCancelacion.RECHAZO_CANCELACION

                        detalleEstatusCancelacion = "Significa que el receptor rechaza la cancelación, no se cancela el CFDI y el estatus cambia a <<Solicitud Rechazada>>. El usuario hizo clic sobre el botón rechazar cancelación."

                End Select

                If hitInfo.InRowCell Then
                    Dim o = hitInfo.HitTest.ToString & hitInfo.RowHandle.ToString
                    info = New DevExpress.Utils.ToolTipControlInfo(o, detalleEstatusCancelacion)
                End If

                If info IsNot Nothing Then
                    e.Info = info
                End If

            End If
        Catch ex As Exception
            MessageBox.Show($"ConceptoToolTipController_GetActiveObjectInfo: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the glossary as one paragraph per cancellation status, joined by blank lines, and
    ''' shows it in one message box. Unlike the other handlers, a failure is rethrown with the
    ''' method name added in front instead of being shown.
    ''' </summary>
    Private Sub GlosarioBarButtonItem_ItemClick(sender As Object, e As ItemClickEventArgs) Handles GlosarioBarButtonItem.ItemClick
        Try

            Dim mensajeGlosario As String = $"CANCELADOS: {Environment.NewLine}"

            mensajeGlosario = $"{mensajeGlosario}{Environment.NewLine}"

            mensajeGlosario = $"{mensajeGlosario}- CANCELADO SIN ACEPTACIÓN: Significa cuando el CFDI se cancelo sin necesidad de la autorización del receptor, este tendrá el estado de <<Cancelado>> y un estatus de cancelación de <<Cancelado sin aceptación>>.{Environment.NewLine}{Environment.NewLine}"

            mensajeGlosario = $"{mensajeGlosario}- CANCELADO CON ACEPTACIÓN: Significa que se Acepta la cancelación. Se cancela el CFDI y se genera acuse. {Environment.NewLine}{Environment.NewLine}"

            mensajeGlosario = $"{mensajeGlosario}- ACEPTACIÓN CANCELACIÓN: Significa que se Acepta la cancelación. Se cancela el CFDI y se genera acuse. El usuario hizo clic en el botón aceptar cancelación. {Environment.NewLine}{Environment.NewLine}"

            mensajeGlosario = $"{mensajeGlosario}- PLAZO VENCIDO: Si el RECEPTOR no atiende la solicitud: se cancela cambiando el estatus a <<Cancelado Plazo Vencido>> (Aceptación ficta). {Environment.NewLine}{Environment.NewLine}"

            mensajeGlosario = $"{mensajeGlosario}- SOLICITUD RECHAZADA: Significa que el receptor rechaza la cancelación, no se cancela el CFDI y el estatus cambia a <<Solicitud Rechazada>>. {Environment.NewLine}{Environment.NewLine}"

            mensajeGlosario = $"{mensajeGlosario}- RECHAZO CANCELACIÓN: Significa que el receptor rechaza la cancelación, no se cancela el CFDI y el estatus cambia a <<Solicitud Rechazada>>. El usuario hizo clic sobre el botón rechazar cancelación. {Environment.NewLine}"

            MessageBox.Show(mensajeGlosario, "Glosario de términos", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            Throw New Exception($"GlosarioBarButtonItem_ItemClick: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when all of these hold: a cancellation record exists for the UUID, its
    ''' AcuseCancelacionFinal field is not blank, the BAL resolves that field to a non-blank path,
    ''' and the file exists. The file is then opened with the shell's default program. If any check
    ''' fails it returns False, and exceptions are rethrown with "OpenFile:" added in front.
    ''' </summary>
    Private Function OpenFile(UUID As String) As Boolean
        Try
            Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL
            Dim CancelacionInfo As CLS_FacturasCancelacion_Info = CancelacionBAL.GetCancelacionInfo(UUID)

            If CancelacionInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionInfo.AcuseCancelacionFinal) Then
                Dim AcuseCancelacionFullPath As String = CancelacionBAL.GetFile(CancelacionInfo.Id, "AcuseCancelacionFinal")

                If Not String.IsNullOrWhiteSpace(AcuseCancelacionFullPath) Then
                    If File.Exists(AcuseCancelacionFullPath) Then
                        System.Diagnostics.Process.Start(AcuseCancelacionFullPath)
                        Return True
                    End If
                End If
            End If

            Return False
        Catch ex As Exception
            Throw New Exception($"OpenFile: {ex.Message}")
        End Try
    End Function

    Private Sub ComprobantesGridView_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles ComprobantesGridView.CustomDrawCell

        If e.Column.Name = FechaCancelacionGridColumn.Name Then

            ' A date at or below Date.MinValue means there is no cancellation date, and clearing
            ' CellValue makes the cell draw blank. A Nothing value converts to Date.MinValue
            ' through Convert.ToDateTime, so it is blanked too.
            If Convert.ToDateTime(e.CellValue) <= Date.MinValue Then
                e.CellValue = Nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows a hand cursor only over cells edited by RepositoryItemCheckEdit1 whose value is not
    ''' blank, and the default cursor everywhere else. Any exception is swallowed, so a failed hit
    ''' test leaves the cursor as it was.
    ''' </summary>
    Private Sub ComprobantesGridView_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles ComprobantesGridView.MouseMove
        Try
            Dim view As GridView = TryCast(sender, GridView)
            Dim grid As DevExpress.XtraGrid.GridControl = TryCast(view.GridControl, DevExpress.XtraGrid.GridControl)

            Dim hitInfo As GridHitInfo = view.CalcHitInfo(e.Location)

            If Not hitInfo.InRowCell OrElse hitInfo.Column Is Nothing Then
                grid.Cursor = Cursors.Default
                Exit Sub
            End If

            Dim RepositoryItemCheckEdit As RepositoryItem = Me.RepositoryItemCheckEdit1

            ' ColumnEdit is compared with the form's own repository item, so other check editors
            ' do not get the hand cursor.
            If hitInfo.Column.ColumnEdit IsNot Nothing AndAlso hitInfo.Column.ColumnEdit.Equals(RepositoryItemCheckEdit) Then

                Dim Value As Object = view.GetRowCellValue(hitInfo.RowInfo.RowHandle, hitInfo.Column)

                If Value Is Nothing OrElse String.IsNullOrWhiteSpace(Value.ToString) Then
                    grid.Cursor = Cursors.Default
                Else
                    grid.Cursor = Cursors.Hand
                End If

            Else
                grid.Cursor = Cursors.Default
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The check editor is bound to text values: a string that is not blank shows as checked, and a
    ''' blank one as unchecked. A Nothing value, or a plain Object instance, leaves Handled false,
    ''' so the editor's default value mapping applies.
    ''' </summary>
    Private Sub RepositoryItemCheckEdit1_QueryCheckStateByValue(sender As Object, e As QueryCheckStateByValueEventArgs) Handles RepositoryItemCheckEdit1.QueryCheckStateByValue
        Try
            If e.Value Is Nothing OrElse e.Value.[GetType]() Is GetType(Object) Then
                Exit Sub
            End If

            ' e.Value is passed as a String through late-bound conversion. If a value cannot
            ' convert, the exception goes to the empty Catch and the event stays unhandled.
            If Not String.IsNullOrWhiteSpace(e.Value) Then
                e.CheckState = CheckState.Checked
            Else
                e.CheckState = CheckState.Unchecked
            End If

            e.Handled = True
        Catch
        End Try
    End Sub

    Private Sub TipoFechaComboBoxEdit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TipoFechaComboBoxEdit.SelectedIndexChanged
        ' Maps the combo index to the data column used by the date filter: 0 is the request date,
        ' 1 the issue date and 2 the cancellation date. Any other index, such as -1 with no
        ' selection, keeps the earlier column.
        Select Case TipoFechaComboBoxEdit.SelectedIndex
            Case 0
                filterDateColumn = "FechaSolicitudCancelacion"
            Case 1
                filterDateColumn = "FechaEmision"
            Case 2
                filterDateColumn = "FechaCancelacion"
        End Select
    End Sub

    ''' <summary>
    ''' Runs on the task started in the Shown handler. The XML config and the motives table load off
    ''' the UI thread. Only the lookup setup is sent to the UI thread with Invoke, which waits until
    ''' ConfigureMotives has finished.
    ''' </summary>
    Private Sub LoadConfiguration()
        Dim configurer As New MotiveConfigurer()
        configurer.Owner = Me
        LoadXMLConfig()
        configurer.MotiveTable = GetMotivosCancelacionTable()
        Me.Invoke(New Action(AddressOf configurer.ConfigureMotives))
    End Sub

    ''' <summary>
    ''' CargarDatos runs on the calling thread, and only the DataSource assignment runs on the UI
    ''' thread through GridBinder. A failure in either step shows a message and does not propagate.
    ''' </summary>
    Private Sub BindGridData()
        Try
            Dim binder As New GridBinder()
            binder.Owner = Me
            binder.Comprobantes = CargarDatos()
            ComprobantesGridControl.Invoke(New Action(AddressOf binder.BindGrid))
        Catch ex As Exception
            ShowMessageBox($"Ocurrió el siguiente conflicto al tratar de cargar los datos: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub HideSplash()
        splash.Hide()
    End Sub

    ''' <summary>
    ''' Uses the same load-then-bind steps as BindGridData, through GridBindingContext, and returns
    ''' False when loading or binding throws, after showing the message.
    ''' </summary>
    Private Function TryReloadData() As Boolean
        Dim result As Boolean = True
        Dim context As GridBindingContext = Nothing
        Try
            context = New GridBindingContext(context)
            context._owner = Me
            context.Vouchers = CargarDatos()
            ComprobantesGridControl.Invoke(New Action(AddressOf context.BindGrid))
        Catch ex As Exception
            result = False
            ShowMessageBox($"Ocurrió el siguiente conflicto al recargar los datos: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Uses the same steps as TryReloadData, through GridBindingContext2, which takes the form
    ''' through Form and the data through Invoices.
    ''' </summary>
    Private Function TryRefreshData() As Boolean
        Dim result As Boolean = True
        Dim context As GridBindingContext2 = Nothing
        Try
            context = New GridBindingContext2(context)
            context.Form = Me
            context.Invoices = CargarDatos()
            ComprobantesGridControl.Invoke(New Action(AddressOf context.BindGrid))
        Catch ex As Exception
            result = False
            ShowMessageBox($"Ocurrió el siguiente conflicto al recargar los datos: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Holds an RFC for use as a predicate. MatchesRfc uses VB string equality, so a Nothing RFC
    ''' matches an empty one.
    ''' </summary>
    Friend NotInheritable Class RfcFilter
        Public Rfc As String

        Friend Function MatchesRfc(x As CancelacionConfigProjectsConfig) As Boolean
            Return x.RFC = Rfc
        End Function
    End Class

    ''' <summary>
    ''' Carries the RFC, request id and attachment name into a worker delegate that saves a
    ''' cancellation voucher to disk and opens it.
    ''' </summary>
    Friend NotInheritable Class VoucherDownloadContext
        Public Rfc As String
        Public RequestId As Integer
        Public AttachmentName As String
        Public Owner As CancellationForm

        Friend Sub OpenVoucherFile()
            Try
                ' A blank RFC or a RequestId of 0 or less does nothing. The connection is switched
                ' before the lookup so the request is read from that RFC's data.
                If Not String.IsNullOrWhiteSpace(Rfc) AndAlso RequestId > 0 Then
                    Owner.ChangeConfig99ConnectionByRFC(Rfc)

                    Dim CveEnc As Integer = New CLS_CancellationRequests_DAL().GetCveEnc(RequestId)

                    ' A CveEnc of 0 or less means no record was found, so nothing is written or
                    ' opened.
                    If CveEnc > 0 Then
                        Dim AttachmentBAL As New CLS_FileFieldAttachmentBAL()
                        Dim BookId As Integer = New CLS_Book().GetId("eFactCancelacion")
                        ' The bytes and the file name come from the same book, the same "E"
                        ' argument, the same record and the same attachment name, so the saved
                        ' name matches the saved content.
                        Dim FileData As Byte() = AttachmentBAL.GetFileData(BookId, "E", CveEnc, AttachmentName)
                        Dim FileName As String = AttachmentBAL.GetFileName(BookId, "E", CveEnc, AttachmentName)
                        Dim FolderPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CancelaNetTemp", "Vouchers", Rfc.ToUpper())

                        If Not Directory.Exists(FolderPath) Then
                            Directory.CreateDirectory(FolderPath)
                        End If

                        Dim FullPath As String = Path.Combine(FolderPath, FileName)
                        File.WriteAllBytes(FullPath, FileData)
                        Process.Start(FullPath)
                        ' Blocks the current thread for two seconds after the viewer process
                        ' starts.
                        Threading.Thread.Sleep(2000)
                    End If
                End If
            Catch ex As Exception
                ' The error is sent to the form's thread because ShowVoucherError hides the
                ' splash, which belongs to the UI.
                Dim voucherErr As New VoucherError()
                voucherErr.Context = Me
                voucherErr.Error = ex
                Owner.Invoke(New Action(AddressOf voucherErr.ShowVoucherError))
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' Shows the failure of a voucher download. It must run on the UI thread, and it hides the
    ''' splash before the message box so the box is not covered.
    ''' </summary>
    Friend NotInheritable Class VoucherError
        Public [Error] As Exception
        Public Context As VoucherDownloadContext

        Friend Sub ShowVoucherError()
            Context.Owner.splash.Hide()
            MessageBox.Show($"No fue posible abrir el acuse debido al siguiente conflicto: {[Error].Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Sub
    End Class

    ''' <summary>
    ''' Packs the four MessageBox.Show arguments so a worker thread can show a message through
    ''' Invoke.
    ''' </summary>
    Friend NotInheritable Class MessageBoxArgs
        Public Text As String
        Public Caption As String
        Public Buttons As MessageBoxButtons
        Public Icon As MessageBoxIcon

        Friend Sub ShowMessage()
            MessageBox.Show(Text, Caption, Buttons, Icon)
        End Sub
    End Class

    Friend NotInheritable Class ProgressArgs
        Public Caption As String
        Public Description As String
        Public Owner As CancellationForm

        ''' <summary>
        ''' Sets the caption and then the description on the owning form's splash. It touches UI
        ''' objects, so it is meant to be called through Invoke.
        ''' </summary>
        Friend Sub UpdateSplash()
            Owner.splash.SetCaption(Caption)
            Owner.splash.SetDescription(Description)
        End Sub
    End Class

    Friend NotInheritable Class ConfigByRfcContext
        Public Rfc As String
        Public Owner As CancellationForm

        ''' <summary>
        ''' Switches the owner's connection to Rfc. A failure is shown through ShowMessageBox and
        ''' returned as False instead of being thrown, so callers can stop quietly.
        ''' </summary>
        Friend Function TryChangeConnection() As Boolean
            Dim result As Boolean
            Try
                Owner.ChangeConfig99ConnectionByRFC(Rfc)
                result = True
            Catch ex As Exception
                Owner.ShowMessageBox(ex.Message, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                result = False
            End Try
            Return result
        End Function
    End Class

    Friend NotInheritable Class InstallPrompt
        Public Message As String
        Public Downloader As CLS_Downloader_BAL

        Friend Sub PromptInstall()
            ' Adds the install question after the message on a new line. InstallRedist runs only
            ' when the user answers Yes.
            If MessageBox.Show(Message & Environment.NewLine & "¿Instalar ahora?", "Información", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                Downloader.InstallRedist()
            End If
        End Sub
    End Class

    Friend NotInheritable Class MotiveConfigurer
        Public MotiveTable As DataTable
        Public Owner As CancellationForm

        ''' <summary>
        ''' Passes the motives table loaded on the worker to the form's lookup setup. This runs
        ''' through Invoke from LoadConfiguration.
        ''' </summary>
        Friend Sub ConfigureMotives()
            Owner.ConfigureMotiveLookUpEdit(MotiveTable)
        End Sub
    End Class

    ''' <summary>
    ''' Disables the buttons and shows the splash, then awaits LoadConfiguration on the thread pool.
    ''' After the Await the code continues on the UI thread, where receiver mode (TipoComprobante 1)
    ''' hides columns. Finally re-enables the buttons and hides the splash on both paths. The Catch
    ''' hides the splash first so it does not cover the error message.
    ''' </summary>
    Private Async Sub xCNR100010_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            EnableButtons(False)
            splash.Show("Espere un momento.", "Cargando configuración")

            Await Task.Run(AddressOf LoadConfiguration)

            If TipoComprobante = 1 Then
                HideColumns()
            End If
        Catch ex As Exception
            splash.Hide()
            MessageBox.Show($"xCNR100010_Shown: {ex.Message}", "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            EnableButtons(True)
            splash.Hide()
        End Try
    End Sub

    Friend NotInheritable Class GridBinder
        Public Comprobantes As List(Of CLS_Facturas_Cancelacion_Info)
        Public Owner As CancellationForm

        Friend Sub BindGrid()
            ' Assigning DataSource replaces all the grid's data. It is a UI operation, so it is
            ' called through Invoke from BindGridData.
            Owner.ComprobantesGridControl.DataSource = Comprobantes
        End Sub
    End Class

End Class
