' Loads cancellation requests from every configured project by repointing the shared CONFIG
' connections to each project in turn. Blank statuses are refreshed and saved on the way, and the
' starting project is restored afterwards. The project list comes from the company record, merged
' with a per-project XML file by LoadXMLConfig, which must run before CargarDatos. PDF download,
' scraper install and RFC-based switching run on thread-pool tasks, and they reach the form only
' through Invoke wrappers around MessageBox and the splash. The ribbon handlers and the background
' callback share the bEnableEvents flag, so only one action runs at a time.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Contabilidad
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.WinForms.Common
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports LORVAVEX.PROCNASA.[GLOBAL]
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.Common.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.Controls
Imports LORVAVEX.PROCNASA.DataAccess

Partial Public Class CancellationForm
    Inherits LORVAVEX.MINETRA.WinForms.eBookGeneralRibbonForm

    ''' <summary>
    ''' Wraps TipoComprobante, which selects the voucher side everywhere in this class: 0 means
    ''' clients and any other value means suppliers (see CancellationForm_Load).
    ''' </summary>
    Public Property _TipoComprobante As Integer
        Get
            Return TipoComprobante
        End Get
        Set(ByVal value As Integer)
            TipoComprobante = value
        End Set
    End Property


#Region "Metodos y Funciones"

    ''' <summary>
    ''' Returns rows from all projects, concatenated in the order of ProjectsConfig. With an empty
    ''' project list it returns an empty list without touching the connection. Any failure is
    ''' rethrown with only its message, prefixed by "CargarDatos : ", so the original exception type
    ''' and stack are not carried.
    ''' </summary>
    Private Function CargarDatos() As List(Of CLS_Facturas_Cancelacion_Info)

        Dim olst As New List(Of CLS_Facturas_Cancelacion_Info)
        Try
            Dim FechaI = Convert.ToDateTime(FechaInicialDateTimePicker.Value)
            Dim FechaF = Convert.ToDateTime(FechaFinalDateTimePicker.Value)

            If CancelacionConfigInfo.ProjectsConfig.Count > 0 Then

                ' Records the active project so the Finally block can switch back to it after the
                ' loop has repointed CONFIG.
                Me.ProjectCode = CONFIG.ProjectCode

                Try
                For Each ProjectConfig In CancelacionConfigInfo.ProjectsConfig

                    ' A failed switch is tolerated only when the entry is the project already
                    ' active. Its connections are then still valid, so the loop keeps going
                    ' instead of throwing.
                    If (Not ChangeConfig99Connection(ProjectConfig.ProjectId)) AndAlso CStr(ProjectConfig.ProjectId) <> CONFIG.ProjectCode Then
                        Throw New Exception(String.Format("No fue posible cambiar la conexión al proyecto: {0}", ProjectConfig.ProjectId))
                    End If

                    Dim bal As New CLS_FacturasCancelacion_BAL
                    Dim olst_solicitud As New List(Of CLS_Facturas_Cancelacion_Info)
                    ' The query runs against whichever project CONFIG now points to, filtered by
                    ' the picker dates, the voucher side and filterDateColumn.
                    olst_solicitud = bal.GetCancellationRequestsByRangeDate(FechaI, FechaF, TipoComprobante, filterDateColumn)
                    If (olst_solicitud IsNot Nothing AndAlso olst_solicitud.Count > 0) Then
                        For Each dt As CLS_Facturas_Cancelacion_Info In olst_solicitud
                            ' A status is looked up only when emitter RFC, receiver RFC, total and
                            ' UUID are all present and Estatus is still blank. Rows that already
                            ' have a status skip the lookup on later loads.
                            If (Not String.IsNullOrWhiteSpace(dt.RFCEmisor) AndAlso
                            Not String.IsNullOrWhiteSpace(dt.RFCReceptor) AndAlso
                            Not String.IsNullOrWhiteSpace(dt.Total) AndAlso
                            Not String.IsNullOrWhiteSpace(dt.UUID) AndAlso
                            String.IsNullOrWhiteSpace(dt.Estatus)) Then
                                Dim estado = CLS_ComprobanteBAL.GetCfdiStatus(dt.RFCEmisor, dt.RFCReceptor, dt.Total, dt.UUID)
                                ' The state is stored upper-cased and written back at once, so the
                                ' next load sees a non-blank Estatus and does not ask again.
                                dt.Estatus = estado.Estado.ToUpper
                                bal.UpdateEstatusCancelacion(dt)
                            End If
                            ' Every row is returned, including those that lacked the fields needed
                            ' for a status lookup.
                            olst.Add(dt)
                        Next
                    End If

                Next

                Finally
                ' Runs even when a project fails, so CONFIG never stays pointed at the last
                ' project visited. The result of this restore is not checked.
                ChangeConfig99Connection(Me.ProjectCode)
                End Try

            End If

        Catch ex As Exception
            Throw New Exception(String.Format("CargarDatos : {0}", ex.Message))
        End Try
        Return olst
    End Function


    ''' <summary>
    ''' Points the shared CONFIG at another project and returns True only when project data with Id
    ''' &gt; 0 was found. An id of 0 or less returns False and changes nothing. Any exception is
    ''' swallowed and also yields False, possibly after some CONFIG fields were already overwritten.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean

        Try
            If (ProjectId > 0) Then

                Dim licenseProxy As New CLS_LicenseServiceProxy
                licenseProxy.LicenseServiceActive()

                ' The local project record is tried first, and the license service is asked only
                ' when it returns Nothing.
                Dim projectInfo = New CLS_Project().GetProjectFromSys(ProjectId)

                If (projectInfo Is Nothing) Then
                    projectInfo = licenseProxy.GetProject(ProjectId)
                End If

                Dim errorMessage As String = String.Empty

                If (Not projectInfo Is Nothing AndAlso projectInfo.Id > 0) Then

                    ' CONFIG is changed in place, so every later database call in the application
                    ' uses the new project until it is switched again.
                    With CONFIG

                        .DbSystem = projectInfo.EbookDatabase
                        .DbEstuder = projectInfo.EstuderDatabase
                        .DbPass = projectInfo.PasswordDatabase
                        .ProjectName = projectInfo.ConfigurationName
                        .LicenseSerial = projectInfo.LicenseSerial
                        .LicenseObjectId = projectInfo.LicenseObjectId
                        .ProjectCode = projectInfo.Id
                        .SystemConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.EbookServer, projectInfo.EbookUser, projectInfo.EbookPassword, projectInfo.EbookDatabase)
                        .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.EstuderServer, projectInfo.EstuderUser, projectInfo.EstuderPassword, projectInfo.EstuderDatabase)
                        .PassConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.PasswordServer, projectInfo.PasswordUser, projectInfo.PasswordPassword, projectInfo.PasswordDatabase)

                    End With

                    ' The older connection names map crosswise: CONN_STRING_SIST takes the Estuder
                    ' connection, not the System one, and CONN_STRING_BOOK takes the System
                    ' (eBook) connection.
                    CONFIG.CONN_STRING_SIST = CONFIG.EstuderConnectionString
                    CONFIG.CONN_STRING_PASS = CONFIG.PassConnectionString
                    CONFIG.CONN_STRING_BOOK = CONFIG.SystemConnectionString

                    Return True

                End If

            End If
        Catch
        End Try

        Return False

    End Function


    ''' <summary>
    ''' Switches to the project whose RFC matches exactly, including case. The Boolean from
    ''' ChangeConfig99Connection is ignored, so a failed switch goes unnoticed here. With no match,
    ''' the message depends on mode: in multi-project mode it points to the XML file, and in
    ''' single-company mode it says the RFC is not the configured company's.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim cnf As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(ProjectsConfig) ProjectsConfig.RFC = RFC)
        If cnf IsNot Nothing Then
            ChangeConfig99Connection(cnf.ProjectId)
        Else
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
            Else
                Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds CancelacionConfigInfo, which every other method reads. It throws when no company is
    ''' configured. The default entry (company RFC, current project) is handed to LoadOrSaveFromFile
    ''' under a per-project name, so project 7 uses CancelacionConfig_7.xml.
    ''' </summary>
    Public Sub LoadXMLConfig()
        Dim compbal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL
        Dim oCompania = compbal.GetCompaniaInfo
        If (oCompania Is Nothing) Then Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        CancelacionConfigInfo = New CLS_CancelacionConfig_Info
        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)

        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With
                                                                  {.RFC = oCompania.Rfc,
                                         .ProjectId = CONFIG.ProjectCode})

        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile(String.Format("CancelacionConfig_{0}.xml", CONFIG.ProjectCode))

        ' With zero or one entry, the list is reset to the current company and project. A
        ' single-entry file naming another RFC or project has no effect.
        If (CancelacionConfigInfo.ProjectsConfig.Count <= 1) Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With
                                                                          {.RFC = oCompania.Rfc,
                                         .ProjectId = CONFIG.ProjectCode})
        End If

        ' Attemps is set to 0 only in multi-project mode.
        If (CancelacionConfigInfo.ProjectsConfig.Count > 1) Then CancelacionConfigInfo.GeneralConfig.Attemps = 0

    End Sub

    ''' <summary>
    ''' The lookup built below expects this table to contain Clave and Descripcion columns.
    ''' </summary>
    Private Function GetMotivosCancelacionTable() As DataTable
        Dim ops As New CLS_CFDIMotivoCancelacionBAL()
        Dim dt As DataTable = ops.GetSimpleHelpTable()
        Return dt
    End Function

    Private Sub ConfigureMotiveLookUpEdit(ByVal dt As DataTable)
        Try
            ' The grid cell stores Clave and shows Descripcion, so a cause code such as "02" shows
            ' its description text.
            With MotivoCancelacionRepositoryItemLookUpEdit
                .ValueMember = "Clave"
                .DisplayMember = "Descripcion"
                .DataSource = dt
            End With
        Catch ex As Exception
            Throw New Exception(String.Format("ConfigureMotiveLookUpEdit : {0}", ex.Message))
        End Try
    End Sub


    ''' <summary>
    ''' The error prefix reads "ViewColumns", not the method name, when searching logs.
    ''' </summary>
    Private Sub HideColumns()
        Try
            MotivoSATGridColumn.Visible = False
            FolioSustitucionGridColumn.Visible = False
        Catch ex As Exception
            Throw New Exception(String.Format("ViewColumns : {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Toggles every ribbon group plus the date pickers and search button together. Errors are
    ''' ignored, so a half-toggled state is possible.
    ''' </summary>
    Private Sub EnableButtons(ByVal enabled As Boolean)
        Try
            For Each rPage As DevExpress.XtraBars.Ribbon.RibbonPage In Ribbon.Pages
                For Each rPageGroup As DevExpress.XtraBars.Ribbon.RibbonPageGroup In rPage.Groups
                    rPageGroup.Enabled = enabled
                Next
            Next
            FechaInicialDateTimePicker.Enabled = enabled
            FechaFinalDateTimePicker.Enabled = enabled
            SearchSimpleButton.Enabled = enabled
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool task, so all UI work goes through Progress and ShowMessageBox. The BAL
    ''' builds the SQL text, and it is executed on the eBook connection as a single byte array.
    ''' </summary>
    Public Function DownloadAndOpenVoucher(rfc As String, id As Integer, voucher_fieldname As String) As Task
        Return Task.Run(
            Sub()
                Try
                    ' The file is written to the current working directory by id, e.g. id 42
                    ' becomes "42.pdf", overwriting any earlier download.
                    Dim voucher_name = $"{id}.pdf"
                    Progress("FORM_PDF", "Revisando la existencia del comprobante")
                    Dim _bal As New CLS_FacturasCancelacion_BAL
                    Dim query As String = _bal.GetCancellationRequestPDFPath(id, voucher_fieldname, TipoComprobante)
                    Dim bytes = SqlHelper.ExecuteScalar(Of Byte())(CONFIG.CONN_STRING_BOOK, System.Data.CommandType.Text, query)
                    ' Payloads of 1000 bytes or fewer, or no result, are treated as missing and
                    ' the method ends silently without opening anything.
                    If (bytes IsNot Nothing AndAlso bytes.Length > 1000) Then
                        ' Download and open pdf file
                        Dim bytesToStr = System.Text.Encoding.Unicode.GetString(bytes)
                        Thread.Sleep(1000)
                        System.IO.File.WriteAllBytes(voucher_name, bytes)
                        Progress("FORM_PDF", "Abriendo Comprobante Impreso")
                        ' On .NET Framework this opens the file with the program associated with
                        ' .pdf.
                        Process.Start(voucher_name)
                        Progress("FORM_PDF", "Proceso finalizado")
                        Thread.Sleep(1000)
                    End If
                Catch ex As Exception
                    ShowMessageBox(ex.Message, "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End Try
            End Sub)
    End Function

#End Region

#Region "Throws"
    ''' <summary>
    ''' Invoke blocks the calling background thread until the user closes the message box.
    ''' </summary>
    Private Sub ShowMessageBox(text As String, caption As String, buttons As MessageBoxButtons, icon As MessageBoxIcon)
        Invoke(New Action(
               Sub()
                   MessageBox.Show(text:=text, caption:=caption, buttons:=buttons, icon:=icon)
               End Sub))
    End Sub

    ''' <summary>
    ''' Uses a generic "please wait" caption and changes only the description.
    ''' </summary>
    Private Sub Progress(description As String)
        Progress("Espere un momento.", description)
    End Sub

    Private Sub Progress(caption As String, description As String)

        ' Synchronous marshal to the splash's thread. Calling it before the splash exists (set in
        ' Load) would fail.
        splash.Invoke(New Action(
               Sub()
                   splash.SetCaption(caption)
                   splash.SetDescription(description)
               End Sub))
    End Sub

    ''' <summary>
    ''' True is the only value returned. A failed lookup faults the task with the exception from
    ''' ChangeConfig99ConnectionByRFC instead.
    ''' </summary>
    Private Function ChangeConfig99ConnectionByRFCAsync(rfc As String) As Task(Of Boolean)

        Return Task.Run(Function()
                            Me.ChangeConfig99ConnectionByRFC(rfc)
                            Return True
                        End Function)

    End Function

    ''' <summary>
    ''' Resolves True when the install call returns normally. On failure it shows the message and
    ''' resolves False rather than faulting.
    ''' </summary>
    Private Function InstallScraper() As Task(Of Boolean)

        Return Task.Run(Function()
                            Try
                                Dim bl As New CLS_Downloader_BAL
                                Dim msg = bl.InstallPhpScraper()
                                ' The check is case-insensitive. A message mentioning redist.exe
                                ' opens the help on the UI thread.
                                If (Not String.IsNullOrWhiteSpace(msg) AndAlso msg.ToLower.Contains("redist.exe")) Then
                                    Invoke(New Action(AddressOf bl.OpenRedistHelp))
                                End If
                                Return True
                            Catch ex As Exception
                                Dim msg = $"Hubo un conflicto al instalar el scraper: {ex.Message}"
                                ShowMessageBox(msg, "Información", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                Return False
                            End Try
                        End Function)

    End Function

#End Region

    ''' <summary>
    ''' Sets up shared state used by the rest of the class: the splash that Progress needs, the
    ''' callback handler, a default window of the last 30 days, and the date-filter options.
    ''' </summary>
    Private Sub CancellationForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Try
            FormNameBarStaticItem.Caption = Name
            Text += If(TipoComprobante = 0, " [Clientes]", " [Proveedores]")

            splash = New CTRL_LoadingSplash(Me, CTRL_LoadingSplash.eLoadingType.Progress, DevExpress.Utils.HorzAlignment.Default)
            Callback = New CLS_BackgroundCallBack
            AddHandler Callback.GralCallBack, AddressOf Callback_GralCallBack

            FechaInicialDateTimePicker.Value = Now.AddDays(-30)
            FechaFinalDateTimePicker.Value = Now

            ' The order of these items defines the index used for the date filter; index 0 is the
            ' cancellation request date.
            Me.TipoFechaComboBoxEdit.Properties.Items.AddRange(New Object() {"Fecha Solicitud de Cancelación",
                                                                             "Fecha Emisión",
                                                                             "Fecha Cancelación"})

            ' tipo de filtro de fecha
            Me.TipoFechaComboBoxEdit.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show(String.Format("CancellationForm_Load: {0}", ex.Message), "Informacion",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    ''' <summary>
    ''' SHOWLOADING clears bEnableEvents and HIDELOADING sets it again, so ribbon handlers are
    ''' ignored while a background job is running. PROGRESS changes the caption only when a
    ''' non-blank one is sent. Other step names are ignored.
    ''' </summary>
    Private Sub Callback_GralCallBack(sender As Object, e As CLS_BackgroundResponse)
        Try
            Select Case e.Response.StepCustom
                Case "SHOWLOADING"
                    bEnableEvents = False
                    splash.Show("Espere un momento", "procesando...")
                Case "HIDELOADING"
                    splash.Hide()
                    bEnableEvents = True
                Case "PROGRESS"
                    If (Not String.IsNullOrWhiteSpace(e.Response.MssgGral)) Then splash.SetCaption(e.Response.MssgGral)
                    splash.SetDescription(e.Response.MssgDet)
            End Select
        Catch ex As Exception
            MessageBox.Show(String.Format("Callback_GralCallBack: {0}", ex.Message), "Información",
             MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' The layout is keyed by form name and voucher side, so client and supplier views keep
    ''' separate column layouts. Errors are ignored so closing never fails.
    ''' </summary>
    Private Sub CancellationForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim GridControlClass As New CLS_xtraGridControl
            GridControlClass.SaveDevexpressLayout(Name, TipoComprobante, ComprobantesGridView)
        Catch
        End Try
    End Sub

    Private Sub FindBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles FindBarButtonItem.ItemClick
        ' bEnableEvents guards against re-entry while a background step or another handler is
        ' running. Once past this check, the Finally block always sets it back to True.
        If (Not bEnableEvents) Then Exit Sub
        Try
            bEnableEvents = False
            Cursor = Cursors.WaitCursor
            ' Acts as a toggle: each click flips the grid's find panel.
            If ComprobantesGridView.IsFindPanelVisible Then
                ComprobantesGridView.HideFindPanel()
            Else
                ComprobantesGridView.ShowFindPanel()
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("FindBarButtonItem_ItemClick: {0}", ex.Message), "Informacion",
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same bEnableEvents guard as the find button. Controls are disabled while exporting,
    ''' and the Finally block always re-enables both the flag and the controls.
    ''' </summary>
    Private Sub ExcelBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExcelBarButtonItem.ItemClick
        If bEnableEvents Then
            bEnableEvents = False
            Try

                EnableButtons(False)
                If (ComprobantesGridControl IsNot Nothing) Then LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(ComprobantesGridControl)

            Catch ex As Exception
                MessageBox.Show(String.Format("ExcelBarButtonItem_ItemClick: {0}", ex.Message), "Informacion",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            Finally
                bEnableEvents = True
                EnableButtons(True)
            End Try
        End If
    End Sub

End Class
