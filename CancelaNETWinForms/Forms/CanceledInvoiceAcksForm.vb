' Lets the user pick a date range and a folder, has CLS_SATCancelados download cancellation
' acknowledgements into that folder, lists the PDF files found there in a grid, and opens the
' focused file. Each toolbar handler checks the bEnableEvents flag and clears it while running. It
' then validates its input and calls a Download method. That method configures and starts
' CLS_SATCancelados while the wait form is shown, then refreshes the grid through LoadFilesInGrid.
' Helpers wrap errors with their own name as a prefix, and the handlers show the result in a
' message box. The splash field is shared by SetMessageToSplash and CloseSplash.
Imports System.ComponentModel
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSplashScreen
Imports LORVAVEX.MINETRA.WinForms


Namespace Forms
Public Class CanceledInvoiceAcksForm
    '' Administrador que se utiliza para mostrar los mensajes de espera.
    Private splash As SplashScreenManager
    ''' <summary>
    ''' Row type for the grid, whose list comes from GridDataSource. LoadFilesInGrid fills the
    ''' columns named Archivo (full file path) and FolioFiscal (text taken from the file name).
    ''' </summary>
    Public Class FacturaArchivo
        Public Property FolioFiscal As String
        Public Property Archivo As String
    End Class
    ''' <summary>
    ''' Valida el formulario
    ''' </summary>
    Private Function FormIsValid() As Boolean
        Try
            ' The comparison uses the full DateTime values, including time. Equal values pass,
            ' while a finish of 9 May with a start of 10 May throws.
            If FinishDateEdit.DateTime < InitialDateEdit.DateTime Then
                Throw New Exception("Ingrese un rango de fechas válido")
            End If
            If String.IsNullOrEmpty(PathButtonEdit.Text) Then
                Throw New Exception("Debe seleccionar el directorio donde se descargarán los acuses.")
            End If
            Return True
        Catch ex As Exception
            Throw New Exception($"FormIsValid(): {ex.Message}")
        End Try
    End Function
    ''' <summary>
    ''' Descarga los acuses
    ''' </summary>
    Private Sub DownloadAcusesFacturasEmitidas()
        Try
            ' Every backslash in the chosen path is doubled before it is handed over, so C:\Acuses
            ' is passed as C:\\Acuses.
            Dim oCancelados As New CLS_SATCancelados With {
                .DownloadPath = PathButtonEdit.Text.Replace("\", "\\")
            }
            ' Both dates are rebuilt so that only the calendar day counts: the start becomes
            ' 00:00:00 and the end 23:59:59. With the defaults set in Load (today and tomorrow),
            ' the range covers two whole days.
            oCancelados.InitialDate = New Date(year:=InitialDateEdit.DateTime.Year, month:=InitialDateEdit.DateTime.Month, day:=InitialDateEdit.DateTime.Day, hour:=0, minute:=0, second:=0)
            oCancelados.EndDate = New Date(year:=FinishDateEdit.DateTime.Year, month:=FinishDateEdit.DateTime.Month, day:=FinishDateEdit.DateTime.Day, hour:=23, minute:=59, second:=59)
            oCancelados.UUIDS = New List(Of String)
            oCancelados.CurrentProcess = CLS_SATCancelados.Process.DescargarAcusesEmitidos
            SetMessageToSplash(Caption:="Descargando acuses", Description:="Por favor espere")
            ' Start runs before the grid refresh. If it throws, LoadFilesInGrid is skipped and the
            ' calling handler's Finally still closes the wait form.
            oCancelados.Start()
            CloseSplash()
            LoadFilesInGrid()
        Catch ex As Exception
            Throw New Exception($"DownloadAcusesFacturasEmitidas: {ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Descarga los acusess de las facturas recibidas.
    ''' </summary>
    Private Sub DownloadAcusesFacturasRecibidas()
        Try
            ' Same steps as DownloadAcusesFacturasEmitidas; only the process value set on
            ' CurrentProcess differs.
            Dim oCancelados As New CLS_SATCancelados With {
                .DownloadPath = PathButtonEdit.Text.Replace("\", "\\")
            }
            oCancelados.InitialDate = New Date(year:=InitialDateEdit.DateTime.Year, month:=InitialDateEdit.DateTime.Month, day:=InitialDateEdit.DateTime.Day, hour:=0, minute:=0, second:=0)
            oCancelados.EndDate = New Date(year:=FinishDateEdit.DateTime.Year, month:=FinishDateEdit.DateTime.Month, day:=FinishDateEdit.DateTime.Day, hour:=23, minute:=59, second:=59)
            oCancelados.UUIDS = New List(Of String)
            oCancelados.CurrentProcess = CLS_SATCancelados.Process.DescargarAcusesRecibidos
            SetMessageToSplash(Caption:="Descargando acuses", Description:="Por favor espere")
            oCancelados.Start()
            CloseSplash()
            LoadFilesInGrid()
        Catch ex As Exception
            Throw New Exception($"DownloadAcusesFacturasEmitidas: {ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Descarga el acuse de una factura por un UUID en específico.
    ''' </summary>
    ''' <param name="UUID"></param>
    Private Sub DownloadAcuseUUIDEmitida(UUID As String)
        Try
            ' No dates are set here; the request is built from the single UUID in UUIDS. The path
            ' is checked by the calling handler instead of FormIsValid.
            Dim oCancelados As New CLS_SATCancelados With {
                .DownloadPath = PathButtonEdit.Text.Replace("\", "\\")
            }
            oCancelados.UUIDS = New List(Of String) From {UUID}
            oCancelados.CurrentProcess = CLS_SATCancelados.Process.ConsultarUUID
            '' Indica que el acuse SI se descargue
            oCancelados.IsKeepFiles = True
            SetMessageToSplash(Caption:="Descargando acuses", Description:="Por favor espere")
            oCancelados.Start()
            CloseSplash()
            LoadFilesInGrid()
        Catch ex As Exception
            Throw New Exception($"DownloadAcusesFacturasEmitidas: {ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Carga en la grilla de los archivos que estan guardados en el directorio en el que se guardan los acuses de las facturas
    ''' </summary>
    Private Sub LoadFilesInGrid()
        Try
            ' Binding a new empty list first clears the previous rows, so repeated refreshes do
            ' not pile up entries.
            FacturasCanceladasGridControl.DataSource = GridDataSource()
            ' Only .pdf files directly in the folder are listed. A missing folder makes GetFiles
            ' throw, and that error is wrapped below.
            Dim FacturasCanceladas As String() = Directory.GetFiles(PathButtonEdit.Text, "*.pdf", SearchOption.TopDirectoryOnly)
            For Each F As String In FacturasCanceladas
                ' AddNewRow opens the grid's new-item row, and the two SetRowCellValue calls
                ' through NewItemRowHandle fill that row. GridDataSource sets AllowNew so the
                ' bound list accepts such rows.
                FacturasCanceladasGridView.AddNewRow()
                FacturasCanceladasGridView.SetRowCellValue(DevExpress.XtraGrid.GridControl.NewItemRowHandle, FacturasCanceladasGridView.Columns.Item("Archivo"), F)
                ' F is the full path, so the folio is whatever follows the first "_" in its file
                ' name, with ".pdf" removed. For example, "C:\Acuses\Acuse_ABC123.pdf" gives
                ' "ABC123". With no "_", IndexOf returns -1 and the whole file name is kept.
                FacturasCanceladasGridView.SetRowCellValue(DevExpress.XtraGrid.GridControl.NewItemRowHandle, FacturasCanceladasGridView.Columns.Item("FolioFiscal"), Path.GetFileName(F)?.Substring(Path.GetFileName(F).IndexOf("_") + 1)?.Replace(".pdf", ""))
            Next
        Catch ex As Exception
            Throw New Exception($"LoadFilesInGrid: {ex.Message}")
        End Try
    End Sub
#Region "Mensajes de configuración"
    ''' <summary>
    ''' Muestra el mensaje de espera de la forma
    ''' </summary>
    Private Sub SetMessageToSplash(Caption As String, Description As String)
        ' SplashScreenManager is built against this form with WaitForm1 as the wait form.
        If splash Is Nothing Then
            splash = New SplashScreenManager(Me, GetType(WaitForm1), False, False)
        End If
        ' The wait form is shown only when it is not already visible, so a second call just
        ' updates the caption and description.
        If Not splash.IsSplashFormVisible Then
            splash.ShowWaitForm()
        End If
        splash.SetWaitFormCaption(Caption)
        splash.SetWaitFormDescription(Description)
    End Sub
    ''' <summary>
    ''' Cierra el mensaje que esta mostrando en ese momento
    ''' </summary>
    Private Sub CloseSplash()
        ' Can be called more than once. The download methods call it after Start, and each
        ' handler's Finally calls it again, which then finds splash as Nothing and does nothing.
        If splash IsNot Nothing Then
            If splash.IsSplashFormVisible Then
                splash.CloseWaitForm()
            End If
            splash.Dispose()
            splash = Nothing
        End If
    End Sub
#End Region
#Region "Events"
    Private Sub CanceledInvoiceAcksForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' bEnableEvents is cleared while the editors are set, so any event raised by these
        ' assignments does not run the handlers. It is restored in Finally even if setup fails.
        If bEnableEvents Then
            Try
                Cursor = Cursors.WaitCursor
                bEnableEvents = False
                FormNameBarStaticItem.Caption = Name
                InitialDateEdit.DateTime = Date.Now
                ' Default range is today to tomorrow, which passes the date rule in FormIsValid.
                FinishDateEdit.DateTime = Date.Now.AddDays(1)
                '' Carga la grilla
                FacturasCanceladasGridControl.DataSource = GridDataSource()
            Catch ex As Exception
                MessageBox.Show($"xCNP110110_Load: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same guard as the other handlers: skip if another handler is running, block re-entry while
    ''' working, and in Finally restore the cursor and flag and close any wait form left open by an
    ''' exception.
    ''' </summary>
    Private Sub SyncFacturasEmitidasButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles SyncFacturasEmitidasButtonItem.ItemClick
        If bEnableEvents Then
            Try
                Cursor = Cursors.WaitCursor
                bEnableEvents = False
                If FormIsValid() Then
                    DownloadAcusesFacturasEmitidas()
                End If
            Catch ex As Exception
                MessageBox.Show($"SyncFacturasEmitidasButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
                CloseSplash()
            End Try
        End If
    End Sub

    Private Sub SyncFacturasRecibidasButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles SyncFacturasRecibidasButtonItem.ItemClick
        If bEnableEvents Then
            Try
                Cursor = Cursors.WaitCursor
                bEnableEvents = False
                If FormIsValid() Then
                    DownloadAcusesFacturasRecibidas()
                End If
            Catch ex As Exception
                MessageBox.Show($"SyncFacturasRecibidasButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
                CloseSplash()
            End Try
        End If
    End Sub
    Private Sub SyncFacturaRecibidaUUIDButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles SyncFacturaRecibidaUUIDButtonItem.ItemClick
        If bEnableEvents Then
            Try
                Cursor = Cursors.WaitCursor
                bEnableEvents = False
                ' This path only checks the folder; the date range is not used for a single UUID
                ' lookup.
                If String.IsNullOrEmpty(PathButtonEdit.Text) Then
                    Throw New Exception("Debe seleccionar la ruta de guardado.")
                End If
                Dim args = New XtraInputBoxArgs() With {
                    .Caption = "Buscar acuse por UUID",
                    .Prompt = "Ingrese el UUID",
                    .DefaultButtonIndex = 0
                }
                ' Args_Showing gives the input box this form's icon.
                AddHandler args.Showing, AddressOf Args_Showing
                ' ''add your editor to the args
                args.Editor = New TextEdit()
                Dim result = XtraInputBox.Show(args)
                ' Only a Nothing result is rejected; any other value is passed on as text to
                ' DownloadAcuseUUIDEmitida.
                If result Is Nothing Then
                    Throw New Exception("Debe ingresar el UUID")
                End If
                DownloadAcuseUUIDEmitida(result.ToString)
            Catch ex As Exception
                MessageBox.Show($"SyncFacturaRecibidaUUIDButtonItem_ItemClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
                CloseSplash()
            End Try
        End If
    End Sub
    Private Sub PathButtonEdit_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PathButtonEdit.ButtonClick
        If bEnableEvents Then
            Try
                Cursor = Cursors.WaitCursor
                bEnableEvents = False
                Using fdlg As New FolderBrowserDialog()
                    Dim dr = fdlg.ShowDialog()
                    ' The path changes only when the dialog ends with OK; on cancel the previous
                    ' text stays.
                    If dr = DialogResult.OK Then
                        PathButtonEdit.Text = fdlg.SelectedPath
                    End If
                End Using
            Catch ex As Exception
                MessageBox.Show($"PathButtonEdit_ButtonClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub
#End Region

    Private Sub DownloadFileButton_ButtonClick(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles DownloadFileButton.ButtonClick
        If bEnableEvents Then
            Try
                Cursor = Cursors.WaitCursor
                bEnableEvents = False
                '' Obtiene la ruta del archivo seleccionado en la grilla.
                Dim filePath As String = FacturasCanceladasGridView.GetRowCellValue(FacturasCanceladasGridView.FocusedRowHandle, "Archivo").ToString
                If Not String.IsNullOrEmpty(filePath) Then
                    ' The stored full path from the Archivo column is passed to Process.Start to
                    ' open the file.
                    Process.Start(filePath)
                End If
            Catch ex As Exception
                MessageBox.Show($"DownloadFileButton_ButtonClick: {ex.Message}", "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                Cursor = Cursors.Default
                bEnableEvents = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handler attached to XtraInputBoxArgs.Showing just before the input box is shown.
    ''' </summary>
    Private Sub Args_Showing(sender As Object, e As XtraMessageShowingArgs)
        ' Set the icon of the XtraInputBox window
        e.Form.Icon = Icon
    End Sub

    ''' <summary>
    ''' Devuelve la lista de grilla de archivos.
    ''' </summary>
    Public Function GridDataSource() As BindingList(Of CanceledInvoiceAcksForm.FacturaArchivo)
        ' Returns a new empty list on each call. Load and LoadFilesInGrid bind it to clear the
        ' grid, and AllowNew lets the grid add rows to it.
        Dim oBinding As New BindingList(Of CanceledInvoiceAcksForm.FacturaArchivo)
        oBinding.AllowNew = True
        Return oBinding
    End Function
End Class
End Namespace
