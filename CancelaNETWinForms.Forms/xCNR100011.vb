' Lists the CFDI comprobantes of one year for cancellation follow-up, either issued
' (TipoComprobante 0, titled Clientes) or received (any other value, titled Proveedores), and
' offers per-row actions to view the PDF or XML, check the status and get the cancellation acuses.
' Load reads the company RFC and the per-project configuration, which may name several projects,
' into CancelacionConfigInfo; every later handler depends on it. Searching and every row action
' repoint the shared CONFIG connection settings at the project that owns the data, found by the
' row's RFC through ChangeConfig99ConnectionByRFC, and then switch back to ProjectCode. The shared
' bEnableEvents flag makes a handler do nothing while another guarded handler is running. Acuse
' downloads report through callbacks that share one wait form held in splash.
Imports LORVAVEX.PROCNASA
Imports System.Collections.Generic
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.WinForms.Common.Classes
Imports DevExpress.Utils
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes
Imports DevExpress.XtraSplashScreen
Imports System.IO
Imports System.Threading
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.MINETRA.Satelites.Facturak

Public Class xCNR100011

#Region "Declarations"

    ''' <summary>
    ''' Built by LoadXMLConfig during Load and read by the search and by every row action, so none
    ''' of them may run before Load has filled it. After a normal load its ProjectsConfig holds at
    ''' least one entry.
    ''' </summary>
    Dim CancelacionConfigInfo As CLS_CancelacionConfig_Info
    ''' <summary>
    ''' The project CONFIG pointed at when a search began, and the target of every switch back. It
    ''' is assigned only inside CargarDatos, so before the first search it is 0, and
    ''' ChangeConfig99Connection(0) returns False without touching CONFIG.
    ''' </summary>
    Private ProjectCode As Integer
    ''' <summary>
    ''' Wait form shared by SetMessageToSplash, the download callbacks and CloseSplash. It is
    ''' created lazily and set back to Nothing after disposal, so each download gets a fresh
    ''' manager.
    ''' </summary>
    Dim splash As SplashScreenManager
    ''' <summary>
    ''' Chooses which acuse OpenFile and ShowAcuses use: the request acuse when True, the final
    ''' acuse when False. Each acuse button sets it before doing its work, and OnFinishedView reads
    ''' it again when a download ends.
    ''' </summary>
    Dim isAcuseSolicitud As Boolean = False

    ''' <summary>
    ''' Set by the caller before the form loads. Load builds the title from it, the search groups
    ''' the grid by it, and the row actions pick RFCEmisor (value 0) or RFCReceptor (any other
    ''' value) by it to find the row's project.
    ''' </summary>
    Public Property _TipoComprobante As Integer
        Get
            Return TipoComprobante
        End Get
        Set(ByVal Value As Integer)
            TipoComprobante = Value
        End Set
    End Property
    Dim TipoComprobante As Integer
#End Region

#Region "Functions"

    ''' <summary>
    ''' Returns the comprobantes of every configured project for the whole year typed in
    ''' YearBarEditItem. It stores the status of each row that has none yet, and CONFIG ends up
    ''' pointed back at the project that was active when the search began.
    ''' </summary>
    Private Function CargarDatos() As List(Of CLS_Facturas_Cancelacion_Info)
        Try
            ' Integer.Parse throws on empty or non-numeric text. The Catch below reports that as a
            ' CargarDatos error.
            Dim Year As Integer = Integer.Parse(YearBarEditItem.Text)
            Dim Month As Integer = MonthBarEditItem.SelectedIndex + 1
            ' Together with endDate this covers January 1 through December 31 of the typed year.
            ' For a year Y, DaysInMonth(Y, 12) is 31, so the range ends on December 31 of Y.
            Dim initialDate As Date = New Date(Year, 1, 1)
            Dim endDate As Date = New Date(Year, 12, Date.DaysInMonth(Year, 12))
            Dim listComprobantes As List(Of CLS_Facturas_Cancelacion_Info)

            If (CancelacionConfigInfo.ProjectsConfig.Count > 0) Then
                listComprobantes = New List(Of CLS_Facturas_Cancelacion_Info)
                ' Captures the current project before the loop moves CONFIG away from it, so the
                ' switch after the loop and the one in the Catch can return to it.
                ProjectCode = CInt(CONFIG.ProjectCode)
                ' Projects are visited in configuration order, and their rows are appended in that
                ' same order. The result is a single list that mixes the companies, which the grid
                ' then groups by RFC.
                For Each projectConfig As CancelacionConfigProjectsConfig In CancelacionConfigInfo.ProjectsConfig
                    ' The DAL is created after this switch, one per project, so each query runs
                    ' after CONFIG has moved to that project.
                    ChangeConfig99Connection(projectConfig.ProjectId)
                    Dim BAL As New LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer.CLS_FacturasCancelacion_DAL
                    Dim dt As New List(Of CLS_Facturas_Cancelacion_Info)
                    dt = BAL.GetComprobantesByRangeDate(initialDate, endDate, TipoComprobante)

                    If (dt IsNot Nothing AndAlso dt.Count > 0) Then
                        For Each Item As CLS_Facturas_Cancelacion_Info In dt
                            ' Only rows that have an emisor, a receptor, a total and a UUID, and
                            ' that have no stored Estatus, go to the status service. Once a status
                            ' has been stored, later searches skip that row.
                            If (Not String.IsNullOrWhiteSpace(Item.RFCEmisor) AndAlso Not String.IsNullOrWhiteSpace(Item.RFCReceptor) AndAlso Not String.IsNullOrWhiteSpace(Item.Total) AndAlso Not String.IsNullOrWhiteSpace(Item.UUID) AndAlso String.IsNullOrWhiteSpace(Item.Estatus)) Then
                                Dim statusCFDI As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(Item.RFCEmisor, Item.RFCReceptor, Item.Total, Item.UUID)
                                ' The state is upper-cased before it is stored, so the same state
                                ' always gets the same spelling, for example CANCELADO.
                                Item.Estatus = statusCFDI.Estado.ToUpper
                                ' Writes the status back so the next search does not query this
                                ' row again.
                                BAL.UpdateEstatusCancelacion(Item)
                            End If
                            ' Every row is returned, whether or not it was queried, so rows with
                            ' incomplete data still appear in the grid.
                            listComprobantes.Add(Item)
                        Next
                    End If

                Next

                ChangeConfig99Connection(ProjectCode)
                Return listComprobantes
            Else
                Dim BAL As New LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer.CLS_FacturasCancelacion_DAL
                Dim dt As New List(Of CLS_Facturas_Cancelacion_Info)
                dt = BAL.GetComprobantesByRangeDate(initialDate, endDate, TipoComprobante)
                If (dt IsNot Nothing AndAlso dt.Count > 0) Then
                    For Each Item As CLS_Facturas_Cancelacion_Info In dt
                        If (Not String.IsNullOrWhiteSpace(Item.RFCEmisor) AndAlso Not String.IsNullOrWhiteSpace(Item.RFCReceptor) AndAlso Not String.IsNullOrWhiteSpace(Item.Total) AndAlso Not String.IsNullOrWhiteSpace(Item.UUID) AndAlso String.IsNullOrWhiteSpace(Item.Estatus)) Then
                            Dim statusCFDI As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(Item.RFCEmisor, Item.RFCReceptor, Item.Total, Item.UUID)
                            Item.Estatus = statusCFDI.Estado.ToUpper
                            BAL.UpdateEstatusCancelacion(Item)
                        End If
                    Next
                End If
                Return dt
            End If

        Catch ex As Exception
            ' A failed search also points CONFIG back at the starting project.
            ChangeConfig99Connection(ProjectCode)
            ' The prefix stacks with the caller's own prefix. A parse failure, for example, is
            ' shown as "SearchSimpleButton_Click: CargarDatos: …".
            Throw New Exception(String.Format("CargarDatos: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Rewrites the shared CONFIG settings so they point at the given project's three databases.
    ''' Returns True only when ProjectId is positive and a project with a positive Id is found.
    ''' Returns False for zero or negative ids and for unknown projects, and any exception is
    ''' swallowed and also gives False. In every False case the settings are not rewritten by this
    ''' call.
    ''' </summary>
    Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
        Try
            If (ProjectId > 0) Then
                Dim licenceBAL As New CLS_LicenseServiceProxy
                licenceBAL.LicenseServiceActive()
                Dim projectBAL As New CLS_Project()
                ' The local lookup comes first. The license service is asked only when the project
                ' is not found locally.
                Dim projectInfo As CLS_ProjectInfo = projectBAL.GetProjectFromSys(ProjectId)
                If (projectInfo Is Nothing) Then
                    projectInfo = licenceBAL.GetProject(ProjectId)
                End If

                Dim errMsg As String = String.Empty
                If (projectInfo IsNot Nothing AndAlso projectInfo.Id > 0) Then
                    With CONFIG
                        .DbSystem = projectInfo.EbookDatabase
                        .DbEstuder = projectInfo.EstuderDatabase
                        .DbPass = projectInfo.PasswordDatabase
                        .ProjectName = projectInfo.ConfigurationName
                        .LicenseSerial = projectInfo.LicenseSerial
                        .LicenseObjectId = projectInfo.LicenseObjectId
                        .ProjectCode = CType(projectInfo.Id, String)
                        ' Each connection string is built from the server, user, password and
                        ' database of one of the project's three databases.
                        .SystemConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.EbookServer, projectInfo.EbookUser, projectInfo.EbookPassword, projectInfo.EbookDatabase)
                        .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.EstuderServer, projectInfo.EstuderUser, projectInfo.EstuderPassword, projectInfo.EstuderDatabase)
                        .PassConnectionString = SqlHelper.BuildSQLConnectionString(projectInfo.PasswordServer, projectInfo.PasswordUser, projectInfo.PasswordPassword, projectInfo.PasswordDatabase)
                        ' The legacy names are filled from the new ones. Note that
                        ' CONN_STRING_SIST receives the Estuder string and CONN_STRING_BOOK
                        ' receives the system string, so any code reading the old names depends on
                        ' this mapping.
                        .CONN_STRING_SIST = .EstuderConnectionString
                        .CONN_STRING_PASS = .PassConnectionString
                        .CONN_STRING_BOOK = .SystemConnectionString
                    End With

                    Return True
                End If

            End If
        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' Switches CONFIG to the configured project whose RFC equals the given one. List.Find returns
    ''' the first match, so a duplicate RFC always resolves to the earlier entry. When nothing
    ''' matches, it throws before switching and leaves CONFIG as it was.
    ''' </summary>
    Private Sub ChangeConfig99ConnectionByRFC(RFC As String)
        Dim projectConfig As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
        If (projectConfig IsNot Nothing) Then
            ChangeConfig99Connection(projectConfig.ProjectId)
        Else
            ' The wording of the error depends on the mode. With several projects it points at the
            ' monitor's XML file. With the single default entry it means the row does not belong
            ' to this company.
            If (CancelacionConfigInfo.ProjectsConfig.Count > 1) Then
                Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
            Else
                Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the default configuration, which holds a single entry for the company RFC and the
    ''' current project. It then hands that configuration to LoadOrSaveFromFile under a file name
    ''' tied to the project code; for example, project 7 uses CancelacionConfig_7.xml.
    ''' </summary>
    Public Sub LoadXMLConfig()
        Dim CompaniaBAL As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL()
        Dim CompaniaInfo As LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo

        CompaniaInfo = CompaniaBAL.GetCompaniaInfo()
        ' Without company data there is no RFC for the default entry, so Load stops here and shows
        ' the message.
        If CompaniaInfo Is Nothing Then
            Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
        End If

        CancelacionConfigInfo = New CLS_CancelacionConfig_Info()
        CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
        CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {.RFC = CompaniaInfo.Rfc, .ProjectId = CInt(CONFIG.ProjectCode)})

        CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile(String.Format("CancelacionConfig_{0}.xml", CONFIG.ProjectCode))
        ' A file holding zero or one project is replaced by the default entry. Single-project mode
        ' therefore always follows the current company RFC and project, whatever that one entry in
        ' the file says.
        If (CancelacionConfigInfo.ProjectsConfig.Count <= 1) Then
            CancelacionConfigInfo.ProjectsConfig.Clear()
            CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {.RFC = CompaniaInfo.Rfc, .ProjectId = CInt(CONFIG.ProjectCode)})
        End If

        ' In multi-project mode GeneralConfig.Attemps is forced to 0 after loading.
        If (CancelacionConfigInfo.ProjectsConfig.Count > 1) Then
            CancelacionConfigInfo.GeneralConfig.Attemps = 0
        End If
    End Sub

    ''' <summary>
    ''' The lookup stores each reason's Clave and shows its Descripcion. The table returned by
    ''' GetSimpleHelpTable must therefore contain both columns.
    ''' </summary>
    Private Sub ConfigureMotiveLookUpEdit()
        Try
            MotivoCancelacionRepositoryItemLookUpEdit.ValueMember = "Clave"
            MotivoCancelacionRepositoryItemLookUpEdit.DisplayMember = "Descripcion"

            Dim cFDIMotivoCancelacionBAL As New LORVAVEX.MINETRA.Satelites.Facturak.Business.CLS_CFDIMotivoCancelacionBAL
            MotivoCancelacionRepositoryItemLookUpEdit.DataSource = cFDIMotivoCancelacionBAL.GetSimpleHelpTable()
        Catch ex As Exception
            Throw New Exception(String.Format("ConfigureMotiveLookUpEdit : {0}", ex.Message))
        End Try
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Loads the year's rows into the grid, groups them by company and reapplies the saved layout.
    ''' Errors are shown in a message box, and Finally re-enables events and restores the cursor.
    ''' </summary>
    Private Sub SearchSimpleButton_Click(sender As Object, e As EventArgs) Handles SearchSimpleButton.Click
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                ' Assigning a new data source replaces any earlier result and clears rows from a
                ' previous year.
                ComprobantesGridControl.DataSource = CargarDatos()

                If (ComprobantesGridView Is Nothing AndAlso ComprobantesGridView.RowCount = 0 AndAlso CancelacionConfigInfo.ProjectsConfig.Count = 1) Then
                    Exit Try
                End If

                ' Issued comprobantes are grouped by emisor and received ones by receptor.
                ' GroupIndex 0 makes that column the outermost group. Values other than 0 and 1
                ' add no grouping.
                If (TipoComprobante = 0) Then
                    EmisorGridColumn.Group()
                    EmisorGridColumn.Visible = True
                    EmisorGridColumn.GroupIndex = 0
                ElseIf (TipoComprobante = 1) Then
                    ReceptorGridColumn.Group()
                    ReceptorGridColumn.Visible = True
                    ReceptorGridColumn.GroupIndex = 0
                End If

                Try
                    ' The layout is restored after the grouping has been applied, and any failure
                    ' is ignored. It is keyed by form Name and TipoComprobante, the same key the
                    ' FormClosing handler saves under, so issued and received lists keep separate
                    ' layouts.
                    Dim xtraGridControl As New CLS_xtraGridControl
                    xtraGridControl.RestoreDevexpressLayout(Name, TipoComprobante, Me.ComprobantesGridView)
                Catch
                End Try
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("SearchSimpleButton_Click: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Prepares the form. Load errors are shown in a message box rather than thrown.
    ''' </summary>
    Private Sub xCNR100011_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                ' Runs first because the lookup setup, the search and every row action read
                ' CancelacionConfigInfo. If it throws, the remaining steps are skipped, including
                ' the year, month and title defaults.
                LoadXMLConfig()
                ConfigureMotiveLookUpEdit()
                ' Defaults the year and month pickers to the current year and month.
                YearBarEditItem.EditValue = DateTime.Now.Year
                MonthBarEditItem.SelectedIndex = DateTime.Now.Month - 1
                FormNameBarStaticItem.Caption = Me.Name
                ' Appends [Clientes] when TipoComprobante is 0 and [Proveedores] for any other
                ' value.
                Text = Text + IIf(TipoComprobante = 0, " [Clientes]", " [Proveedores]")
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("xCNR100011_Load: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Saves the grid layout under the key that SearchSimpleButton_Click restores from. Failures
    ''' are swallowed, so saving can never block the form from closing.
    ''' </summary>
    Private Sub xCNR100011_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Dim xtraGridControl As New CLS_xtraGridControl
            xtraGridControl.SaveDevexpressLayout(Name, TipoComprobante, Me.ComprobantesGridView)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the grid's find panel, so the same button shows and hides it.
    ''' </summary>
    Private Sub FindBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles FindBarButtonItem.ItemClick
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                If (ComprobantesGridView.IsFindPanelVisible) Then
                    ComprobantesGridView.HideFindPanel()
                Else
                    ComprobantesGridView.ShowFindPanel()
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("FindBarButtonItem_ItemClick: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub ExcelBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles ExcelBarButtonItem.ItemClick
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                If (ComprobantesGridControl IsNot Nothing) Then
                    ' Exports the whole grid control, with its current grouping and layout, and
                    ' opens the file.
                    CLS_Excel.ExportAndOpenExcelFile(ComprobantesGridControl)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ExcelBarButtonItem_ItemClick: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#Region "Exportar XML/PDF"

    ''' <summary>
    ''' Shows the format of exactly one selected comprobante. It switches CONFIG to the row's
    ''' project, reads that project's general configuration, and calls VerFormato for the module
    ''' named by GeneralConfig.DataSource.
    ''' </summary>
    Private Sub PDFBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles PDFBarButtonItem.ItemClick
        Dim SplashScreenManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                SetProgramMessage("Intentando visualizar la factura...")

                ' Group header rows are left out, so selecting a group header together with one
                ' data row still counts as a single selection.
                Dim listRows As New List(Of Integer)
                For Each rowIndex As Integer In ComprobantesGridView.GetSelectedRows
                    If Not ComprobantesGridView.IsGroupRow(rowIndex) Then
                        listRows.Add(rowIndex)
                    End If
                Next
                ' The selection is refused when it holds zero or several data rows. Exit Try skips
                ' the switch back below, which is not needed because CONFIG has not moved yet;
                ' Finally still resets the flag, cursor and message.
                If (listRows.Count <= 0) Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                ElseIf (listRows.Count > 1) Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                Else
                    SplashScreenManager.ShowWaitForm()
                    SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                    SplashScreenManager.SetWaitFormDescription("Cargando Formato...")

                    Dim RowIndex As Integer = listRows(0)
                    Dim uuid As String = CType(ComprobantesGridView.GetRowCellValue(RowIndex, "UUID"), String)
                    Dim Id As String = CType(ComprobantesGridView.GetRowCellValue(RowIndex, "ComprobanteBookId"), String)
                    ' The RFC on the company side of the list decides which project holds the
                    ' document: RFCEmisor for issued rows, RFCReceptor for received ones.
                    Dim RFC As String = CType(ComprobantesGridView.GetRowCellValue(RowIndex, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")), String)

                    ' If no project has this RFC, the call throws before switching, the Catch
                    ' shows the message, and CONFIG stays where it was.
                    ChangeConfig99ConnectionByRFC(RFC)
                    ' The general configuration is read after the switch, so it belongs to the
                    ' row's project.
                    Dim configGeneralInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                    ' Only the Guardata project id is passed to the viewer, whatever module
                    ' DataSource selects.
                    Dim projectIds As New Dictionary(Of eCFDModules, Integer)
                    projectIds.Add(eCFDModules.Guardata, configGeneralInfo.IdGuardataProject)

                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()

                    Dim dataSource As String = CancelacionConfigInfo.GeneralConfig.DataSource
                    If Not String.IsNullOrWhiteSpace(dataSource) Then
                        ' The match ignores case, for example guardata and GUARDATA. Any value
                        ' other than the four names does nothing and shows no message.
                        Select Case dataSource.ToUpper
                            Case "AUDITANET"
                                VerFormato(projectIds, uuid, Id, MOD_Funciones.eCFDModules.AuditaNet, True)
                            Case "GUARDATA"
                                VerFormato(projectIds, uuid, Id, MOD_Funciones.eCFDModules.Guardata, True)
                            Case "VALIDANET"
                                VerFormato(projectIds, uuid, Id, MOD_Funciones.eCFDModules.ValidaNet, True)
                            Case "FACTURAK"
                                VerFormato(projectIds, uuid, Id, MOD_Funciones.eCFDModules.Facturak, True)
                        End Select
                    Else
                        MessageBox.Show("No se ha configurado el origen de datos, por tal motivo no es posible visualizar el PDF.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

                ' Switches CONFIG back to the starting project and clears the selection, ready for
                ' the next action.
                ChangeConfig99Connection(ProjectCode)
                ComprobantesGridView.ClearSelection()

            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("PDFBarButtonItem_ItemClick: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
            SetProgramMessage(String.Empty)
            ' Closes the wait form if an exception left it open.
            If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
        End Try
    End Sub

    ''' <summary>
    ''' Shows the XML of exactly one selected comprobante in xFEC750010, following the same
    ''' selection, project switch and DataSource rules as the PDF handler. Unlike the PDF handler,
    ''' it shows the wait form before the selection is checked and passes ComprobanteBookId as an
    ''' Integer.
    ''' </summary>
    Private Sub XmlBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles XmlBarButtonItem.ItemClick
        Dim SplashScreenManager As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), True, False)
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor
                SplashScreenManager.ShowWaitForm()
                SplashScreenManager.SetWaitFormCaption("Espere un momento...")
                SplashScreenManager.SetWaitFormDescription("Cargando Xml del comprobante...")
                SetProgramMessage("Cargando Xml...")

                Dim listRows As New List(Of Integer)
                For Each rowIndex As Integer In ComprobantesGridView.GetSelectedRows
                    If Not ComprobantesGridView.IsGroupRow(rowIndex) Then
                        listRows.Add(rowIndex)
                    End If
                Next
                If (listRows.Count <= 0) Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("No se ha seleccionado ninguna factura para visualizar.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                ElseIf (listRows.Count > 1) Then
                    If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
                    MessageBox.Show("Debe seleccionar solo una factura para visualizar", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                Else
                    Dim RowIndex As Integer = listRows(0)
                    Dim RFC As String = CType(ComprobantesGridView.GetRowCellValue(RowIndex, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")), String)
                    Dim uuid As String = CType(ComprobantesGridView.GetRowCellValue(RowIndex, "UUID"), String)
                    ' The CType to Integer throws on a null or non-numeric cell. The Catch reports
                    ' that error, and it stops the action before any project switch.
                    Dim Id As Integer = CType(ComprobantesGridView.GetRowCellValue(RowIndex, "ComprobanteBookId"), Integer)

                    ChangeConfig99ConnectionByRFC(RFC)
                    Dim configGeneralInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL().LoadGeneralConfiguracion()

                    Dim projectIds As New Dictionary(Of eCFDModules, Integer)
                    projectIds.Add(eCFDModules.Guardata, configGeneralInfo.IdGuardataProject)

                    Dim dataSource As String = CancelacionConfigInfo.GeneralConfig.DataSource
                    If Not String.IsNullOrWhiteSpace(dataSource) Then
                        ' If DataSource names none of the four modules, xml stays empty and the
                        ' viewer still opens with an empty document.
                        Dim xml As String = String.Empty

                        Select Case dataSource.ToUpper
                            Case "AUDITANET"
                                xml = GetXml(projectIds, uuid, Id, MOD_Funciones.eCFDModules.AuditaNet, True)
                            Case "GUARDATA"
                                xml = GetXml(projectIds, uuid, Id, MOD_Funciones.eCFDModules.Guardata, True)
                            Case "VALIDANET"
                                xml = GetXml(projectIds, uuid, Id, MOD_Funciones.eCFDModules.ValidaNet, True)
                            Case "FACTURAK"
                                xml = GetXml(projectIds, uuid, Id, MOD_Funciones.eCFDModules.Facturak, True)
                        End Select


                        ' The wait form is closed before the modal viewer opens so it does not
                        ' cover the viewer.
                        If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()

                        ' The viewer receives a comprobante object that carries only the XML text.
                        Dim frm As Form = New xFEC750010(New LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo With {.CFDXML = xml})
                        frm.StartPosition = FormStartPosition.CenterParent
                        frm.ShowDialog()

                    Else
                        MessageBox.Show("No se ha configurado el origen de datos, por tal motivo no es posible visualizar el XML.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If

                ' Switches back to the starting project after the modal viewer has been closed.
                ChangeConfig99Connection(ProjectCode)
                ComprobantesGridView.ClearSelection()

            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("XmlBarButtonItem_ItemClick: {0}", ex.Message), "Informacion", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
            SetProgramMessage(String.Empty)
            If SplashScreenManager.IsSplashFormVisible Then SplashScreenManager.CloseWaitForm()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Supplies the explanation shown when the mouse is over an EstatusCancelacion cell. Its texts
    ''' match the glossary entries for codes 2, 3, 4, 5, 7 and 8.
    ''' </summary>
    Private Sub ConceptoToolTipController_GetActiveObjectInfo(sender As Object, e As ToolTipControllerGetActiveObjectInfoEventArgs) Handles ConceptoToolTipController.GetActiveObjectInfo
        Try
            ' An empty grid never shows a tooltip.
            If (ComprobantesGridView.RowCount = 0) Then
                Exit Sub
            End If

            Dim linkInfo As ToolTipControlInfo = Nothing
            Dim View As DevExpress.XtraGrid.Views.Grid.GridView = ComprobantesGridControl.GetViewAt(e.ControlMousePosition)

            If (View IsNot Nothing) Then
                Dim hitInfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = View.CalcHitInfo(e.ControlMousePosition)
                If (hitInfo.InRowCell AndAlso hitInfo.Column.Name.Equals("EstatusCancelacionGridColumn")) Then
                    ' The cell value is converted to Integer, so a non-numeric value throws and
                    ' the Catch shows a message box.
                    Dim estatus As Integer = CType(View.GetRowCellValue(hitInfo.RowHandle, hitInfo.Column), Integer)
                    Dim Concepto As String = String.Empty
                    Dim hi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = View.CalcHitInfo(e.ControlMousePosition)

                    ' Codes outside 2, 3, 4, 5, 7 and 8 leave Concepto empty, which gives a
                    ' tooltip with no text.
                    Select Case estatus
                        Case 2
                            Concepto = "Significa cuando el CFDI se cancelo sin necesidad de la autorización del receptor, este tendrá el estado de <<Cancelado>> y un estatus de cancelación de <<Cancelado sin aceptación>>."
                        Case 3
                            Concepto = "Significa que se Acepta la cancelación. Se cancela el CFDI y se genera acuse."
                        Case 4
                            Concepto = "Significa que se Acepta la cancelación. Se cancela el CFDI y se genera acuse. El usuario hizo clic en el botón aceptar cancelación."
                        Case 5
                            Concepto = "Si el RECEPTOR no atiende la solicitud: se cancela cambiando el estatus a <<Cancelado Plazo Vencido>> (Aceptación ficta)."
                        Case 7
                            Concepto = "Significa que el receptor rechaza la cancelación, no se cancela el CFDI y el estatus cambia a <<Solicitud Rechazada>>."
                        Case 8
                            Concepto = "Significa que el receptor rechaza la cancelación, no se cancela el CFDI y el estatus cambia a <<Solicitud Rechazada>>. El usuario hizo clic sobre el botón rechazar cancelación."
                    End Select

                    ' A tooltip is produced only for the hit-test values 6 and 15. For any other
                    ' value linkInfo stays Nothing and e.Info is left alone.
                    If (hi.HitTest = 6 Or hi.HitTest = 15) Then
                        ' The key joins the hit test with the row handle. Moving to the same
                        ' column in another row therefore counts as a new object, and the tooltip
                        ' text is refreshed.
                        Dim Key As Object = String.Concat(hi.HitTest.ToString(), hi.RowHandle.ToString())
                        linkInfo = New ToolTipControlInfo(Key, Concepto)
                    End If
                    If (linkInfo IsNot Nothing) Then
                        e.Info = linkInfo
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(String.Format("ConceptoToolTipController_GetActiveObjectInfo: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the glossary text and shows it in one message box. Each {1}{1} ends an entry with a
    ''' blank line, and the entries follow the same order as the tooltip codes 2, 3, 4, 5, 7 and 8.
    ''' </summary>
    Private Sub GlosarioBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles GlosarioBarButtonItem.ItemClick
        Try
            Dim Glosario As String = String.Format("CANCELADOS: {0}", Environment.NewLine)
            Glosario = String.Format("{0}{1}", Glosario, Environment.NewLine)
            Glosario = String.Format("{0}- CANCELADO SIN ACEPTACIÓN: Significa cuando el CFDI se cancelo sin necesidad de la autorización del receptor, este tendrá el estado de <<Cancelado>> y un estatus de cancelación de <<Cancelado sin aceptación>>.{1}{1}", Glosario, Environment.NewLine)
            Glosario = String.Format("{0}- CANCELADO CON ACEPTACIÓN: Significa que se Acepta la cancelación. Se cancela el CFDI y se genera acuse. {1}{1}", Glosario, Environment.NewLine)
            Glosario = String.Format("{0}- ACEPTACIÓN CANCELACIÓN: Significa que se Acepta la cancelación. Se cancela el CFDI y se genera acuse. El usuario hizo clic en el botón aceptar cancelación. {1}{1}", Glosario, Environment.NewLine)
            Glosario = String.Format("{0}- PLAZO VENCIDO: Si el RECEPTOR no atiende la solicitud: se cancela cambiando el estatus a <<Cancelado Plazo Vencido>> (Aceptación ficta). {1}{1}", Glosario, Environment.NewLine)
            Glosario = String.Format("{0}- SOLICITUD RECHAZADA: Significa que el receptor rechaza la cancelación, no se cancela el CFDI y el estatus cambia a <<Solicitud Rechazada>>. {1}{1}", Glosario, Environment.NewLine)
            Glosario = String.Format("{0}- RECHAZO CANCELACIÓN: Significa que el receptor rechaza la cancelación, no se cancela el CFDI y el estatus cambia a <<Solicitud Rechazada>>. El usuario hizo clic sobre el botón rechazar cancelación. {1}", Glosario, Environment.NewLine)

            MessageBox.Show(Glosario, "Glosario de términos", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            Throw New Exception(String.Format("GlosarioBarButtonItem_ItemClick: {0}", ex.Message))
        End Try
    End Sub

#Region "Acuses PDF"

    ''' <summary>
    ''' Opens the final acuse of the focused row. If no final acuse is recorded, it downloads the
    ''' acuse and lets OnFinishedView open it when the download ends.
    ''' </summary>
    Private Sub AcuseCancelacionBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AcuseCancelacionBarButtonItem.ItemClick
        Try
            ' Set before the guard, so OpenFile and OnFinishedView look for the final acuse even
            ' when this click is ignored.
            isAcuseSolicitud = False
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                If (ComprobantesGridView.SelectedRowsCount = 0) Then
                    MessageBox.Show("Debe seleccionar un registro", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                ElseIf (ComprobantesGridView.GetSelectedRows.Length > 1 AndAlso ComprobantesGridView.GetSelectedRows.Length = 2) Then
                    Dim Seleccionados As Integer = 0
                    For Each i As Integer In ComprobantesGridView.GetSelectedRows
                        Seleccionados += IIf(Not ComprobantesGridView.IsGroupRow(i), 1, 0)
                    Next
                    If (Seleccionados > 1) Then
                        MessageBox.Show("Debe seleccionar un solo registro", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Try
                    End If
                End If

                ' Works on the focused row, not on the checked rows counted above.
                ' The row's acuse is looked up in its own project; Finally points CONFIG back.
                ChangeConfig99ConnectionByRFC(CType(ComprobantesGridView.GetRowCellValue(ComprobantesGridView.FocusedRowHandle, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")), String))
                ' When the final acuse is already on disk, OpenFile opens it and nothing else
                ' runs.
                If (Not OpenFile(CType(ComprobantesGridView.GetRowCellValue(ComprobantesGridView.FocusedRowHandle, "UUID"), String), True)) Then

                    Dim BAL As New CLS_FacturasCancelacion_BAL
                    Dim uuid As String = CType(ComprobantesGridView.GetRowCellValue(ComprobantesGridView.FocusedRowHandle, "UUID"), String)
                    Dim CancelacionInfo As CLS_FacturasCancelacion_Info = BAL.GetCancelacionInfo(uuid)

                    If (CancelacionInfo IsNot Nothing) Then
                        ' This branch is reached only when OpenFile opened nothing. A recorded
                        ' acuse whose path is empty or not on disk therefore leaves the click
                        ' without any visible result.
                        If (Not String.IsNullOrWhiteSpace(CancelacionInfo.AcuseCancelacionFinal)) Then
                            Dim filePath As String = BAL.GetFile(CancelacionInfo.Id, "AcuseCancelacionFinal")
                            If (Not String.IsNullOrWhiteSpace(filePath) AndAlso File.Exists(filePath)) Then
                                Process.Start(filePath)
                            End If
                        Else
                            ' No final acuse is recorded, so one is requested for this single
                            ' UUID. The minimum dates apply no date range, the file is not kept,
                            ' and the call does not wait for the end. OnFinishedView, not
                            ' OnFinished, handles completion so that the acuse is opened once it
                            ' is stored.
                            Dim SatCancelados As New CLS_SATCancelados With {.InitialDate = Date.MinValue, .EndDate = Date.MinValue}
                            SatCancelados.UUIDS = New List(Of String) From {uuid}
                            ' Issued lists request the Emitidos process and received lists the
                            ' Recibidos process.
                            SatCancelados.CurrentProcess = IIf(_TipoComprobante = 0, CLS_SATCancelados.Process.Emitidos, CLS_SATCancelados.Process.Recibidos)
                            SatCancelados.DownloadPath = String.Empty
                            SatCancelados.IsKeepFiles = False
                            SatCancelados.WaitForFinish = False

                            AddHandler SatCancelados.OnProgressChanged, AddressOf OnProgressChanged
                            AddHandler SatCancelados.OnFinished, AddressOf OnFinishedView
                            AddHandler SatCancelados.OnError, AddressOf OnError

                            SetMessageToSplash("Descargando acuses", "Por favor espere...")
                            SatCancelados.Start()
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show(String.Format("AcuseCancelacionBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
            ' The switch back runs right after Start. OnFinishedView therefore switches to the
            ' row's project again when the download ends.
            ChangeConfig99Connection(ProjectCode)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the stored acuses of every selected data row into a folder the user picks. It then
    ''' downloads acuses for the rows that still need them into that same folder and keeps the
    ''' files.
    ''' </summary>
    Private Sub SaveAcuseBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles SaveAcuseBarButtonItem.ItemClick
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                ' Any selection passes here, group headers included. Group rows are skipped inside
                ' the loop.
                If (ComprobantesGridView.SelectedRowsCount <= 0) Then
                    MessageBox.Show("Debe seleccionar un registro", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                End If

                Dim dialog As New FolderBrowserDialog
                ' If the folder dialog is cancelled, nothing is moved or downloaded.
                If (dialog.ShowDialog() = DialogResult.OK) Then
                    Dim listUUID As New List(Of String)
                    Dim BAL As New CLS_FacturasCancelacion_BAL
                    ' Nothing as the starting value forces a project switch on the first data row.
                    Dim lastRFC As String = Nothing

                    For Each i As Integer In ComprobantesGridView.GetSelectedRows
                        SetMessageToSplash("Por favor, espere un momento...", "Guardado acuse")
                        If Not ComprobantesGridView.IsGroupRow(i) Then
                            Dim uuid As String = CType(ComprobantesGridView.GetRowCellValue(i, "UUID"), String)
                            ' Each row's acuses are looked up in its own project, switched to only
                            ' when the company changes from the previous row.
                            Dim RFC As String = CType(ComprobantesGridView.GetRowCellValue(i, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")), String)
                            If lastRFC Is Nothing OrElse RFC <> lastRFC Then
                                ChangeConfig99ConnectionByRFC(RFC)
                                ' The BAL's connection string is set explicitly to the row's
                                ' project, so the lookups below read that project's system
                                ' database.
                                BAL.ConnectionString = CONFIG.SystemConnectionString
                                lastRFC = RFC
                            End If
                            Dim Cancelacion As CLS_FacturasCancelacion_Info = BAL.GetCancelacionInfo(uuid)
                            If (Cancelacion IsNot Nothing) Then
                                ' The request acuse and the final acuse are each moved only when
                                ' the record names them.
                                If (Not String.IsNullOrWhiteSpace(Cancelacion.AcuseCancelacionSolicitud)) Then
                                    Dim filePath As String = BAL.GetFile(Cancelacion.Id, "AcuseCancelacionSolicitud")
                                    LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.MoveToDirectory(filePath, dialog.SelectedPath)
                                End If
                                If (Not String.IsNullOrWhiteSpace(Cancelacion.AcuseCancelacionFinal)) Then
                                    Dim filePath As String = BAL.GetFile(Cancelacion.Id, "AcuseCancelacionFinal")
                                    LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.MoveToDirectory(filePath, dialog.SelectedPath)
                                    ' A row skips the download only when its final acuse exists
                                    ' and its Estatus is exactly CANCELADO. Every other row,
                                    ' including one whose acuses were just moved, is added to the
                                    ' download list.
                                    If (Cancelacion.Estatus = "CANCELADO") Then
                                        Continue For
                                    End If
                                End If
                            End If

                            listUUID.Add(uuid)
                        End If
                    Next
                    ' The download below runs under the starting project.
                    ChangeConfig99Connection(ProjectCode)

                    ' listUUID is never Nothing here, so only the count decides. An empty list
                    ' means everything was already in place, and the success message is shown
                    ' right away.
                    If (listUUID IsNot Nothing AndAlso listUUID.Count > 0) Then
                        ' The download goes to the chosen folder and keeps the files there,
                        ' alongside the ones moved above.
                        Dim SatCancelados As New CLS_SATCancelados With {.InitialDate = Date.MinValue, .EndDate = Date.MinValue, .UUIDS = listUUID,
                                   .CurrentProcess = IIf(_TipoComprobante = 0, CLS_SATCancelados.Process.Emitidos, CLS_SATCancelados.Process.Recibidos), .DownloadPath = dialog.SelectedPath, .IsKeepFiles = True}
                        ' This download waits until it finishes, and OnFinished only reports
                        ' success, since nothing needs to be opened afterwards.
                        SatCancelados.WaitForFinish = True
                        AddHandler SatCancelados.OnProgressChanged, AddressOf OnProgressChanged
                        AddHandler SatCancelados.OnFinished, AddressOf OnFinished
                        AddHandler SatCancelados.OnError, AddressOf OnError

                        SetMessageToSplash("Descargando acuses", "Por favor espere...")
                        SatCancelados.Start()
                    Else
                        MessageBox.Show("Finalizado Correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                End If
            End If

        Catch ex As Exception
            ' A failure inside the loop skips the switch back after it.
            ChangeConfig99Connection(ProjectCode)
            MessageBox.Show(String.Format("SaveAcuseBarButtonItem_ItemClick:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
            ' Closes the wait form that the loop and the download opened through
            ' SetMessageToSplash.
            CloseSplash()
        End Try
    End Sub

    ''' <summary>
    ''' Asks ShowAcuses for the request acuse.
    ''' </summary>
    Private Sub AcuseSolicitudBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AcuseSolicitudBarButtonItem.ItemClick
        Try
            isAcuseSolicitud = True
            ShowAcuses()
        Catch ex As Exception
            MessageBox.Show(String.Format("AcuseSolicitudBarButtonItem_ItemClick:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Asks ShowAcuses for the final acuse.
    ''' </summary>
    Private Sub AcuseFinalBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles AcuseFinalBarButtonItem.ItemClick
        Try
            isAcuseSolicitud = False
            ShowAcuses()
        Catch ex As Exception
            MessageBox.Show(String.Format("AcuseFinalBarButtonItem_ItemClick:{0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub
#End Region
#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns True only when the acuse chosen by isAcuseSolicitud (the request acuse when True,
    ''' else the final acuse) is recorded, its path exists on disk and it was handed to the shell
    ''' to open. Any other case returns False, and the callers then fall back to downloading.
    ''' </summary>
    Private Function OpenFile(UUID As String, valid As Boolean) As Boolean
        Try
            Dim BAL As New CLS_FacturasCancelacion_BAL
            Dim CancelacionInfo As CLS_FacturasCancelacion_Info = BAL.GetCancelacionInfo(UUID)

            If (CancelacionInfo IsNot Nothing) Then
                ' The same If() picks both the field that is tested and the file name that is
                ' fetched, so the request acuse and the final acuse never get mixed.
                If (Not String.IsNullOrWhiteSpace(If(isAcuseSolicitud, CancelacionInfo.AcuseCancelacionSolicitud, CancelacionInfo.AcuseCancelacionFinal))) Then
                    Dim filePath As String = BAL.GetFile(CancelacionInfo.Id, If(isAcuseSolicitud, "AcuseCancelacionSolicitud", "AcuseCancelacionFinal"))
                    If (Not String.IsNullOrWhiteSpace(filePath) AndAlso File.Exists(filePath)) Then
                        Process.Start(filePath)
                        Return True
                    End If
                End If
            End If

            Return False
        Catch ex As Exception
            ' The UUID-based lookup error is rethrown with an OpenFile prefix. The callers show it
            ' inside their own message boxes.
            Throw New Exception(String.Format("OpenFile: {0}", ex.Message))
        End Try
    End Function

#Region "Split Methods"

    ''' <summary>
    ''' Passes each download progress step to the shared wait form, creating and showing it on the
    ''' first step.
    ''' </summary>
    Private Sub OnProgressChanged(sender As Object, e As CLS_WebBrowser.ProgressEventArgs)
        SetMessageToSplash(e.Caption, e.Description)
    End Sub

    ''' <summary>
    ''' Closes the wait form first so it does not stay over the form after a download error. The
    ''' sender is the error message itself.
    ''' </summary>
    Private Sub OnError(sender As Object, e As EventArgs)
        CloseSplash()
        MessageBox.Show(String.Format("OnError: {0}", sender), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Completion callback for SaveAcuseBarButtonItem_ItemClick. It closes the wait form before
    ''' showing the message so the message box is not hidden.
    ''' </summary>
    Private Sub OnFinished(sender As Object, e As EventArgs)
        Try
            CloseSplash()
            MessageBox.Show("Finalizado Correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(String.Format("OnFinished: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    ''' <summary>
    ''' Completion callback for single-acuse downloads. It reads the focused row at the moment the
    ''' download ends, so it opens the acuse of whichever row has focus then.
    ''' </summary>
    Private Sub OnFinishedView(sender As Object, e As EventArgs)
        Try
            CloseSplash()
            ' The download saved the acuse in the row's project; Finally points CONFIG back.
            ChangeConfig99ConnectionByRFC(CType(ComprobantesGridView.GetRowCellValue(ComprobantesGridView.FocusedRowHandle, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")), String))
            ' OpenFile looks for the kind of acuse chosen by isAcuseSolicitud when the download
            ' was started. Its result is not checked, so the success message shows even if no file
            ' was opened.
            OpenFile(CType(ComprobantesGridView.GetRowCellValue(ComprobantesGridView.FocusedRowHandle, "UUID"), String), False)
            MessageBox.Show("Finalizado Correctamente", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(String.Format("OnFinished: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            ChangeConfig99Connection(ProjectCode)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the manager only when none exists and shows the form only when it is hidden.
    ''' Repeated calls, such as one per row in the save loop, therefore only change the caption and
    ''' description.
    ''' </summary>
    Private Sub SetMessageToSplash(Caption As String, Description As String)
        If (splash Is Nothing) Then
            splash = New SplashScreenManager(Me, GetType(WaitForm1), False, False)
        End If

        If (Not splash.IsSplashFormVisible) Then
            splash.ShowWaitForm()
        End If

        splash.SetWaitFormCaption(Caption)
        splash.SetWaitFormDescription(Description)
    End Sub

    ''' <summary>
    ''' Does nothing when no manager exists. Otherwise it closes and disposes the manager and clears
    ''' the field, so the next SetMessageToSplash starts from a new one.
    ''' </summary>
    Private Sub CloseSplash()
        If (splash IsNot Nothing) Then
            If (splash.IsSplashFormVisible) Then
                splash.CloseWaitForm()
            End If
            splash.Dispose()
            splash = Nothing
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Opens the acuse chosen by isAcuseSolicitud for the focused row, or downloads it and lets
    ''' OnFinishedView open it. Unlike AcuseCancelacionBarButtonItem_ItemClick, it refuses any
    ''' selection count above one.
    ''' </summary>
    Private Sub ShowAcuses()
        Try
            If (bEnableEvents) Then
                bEnableEvents = False
                Me.Cursor = Cursors.WaitCursor

                If (ComprobantesGridView.SelectedRowsCount = 0) Then
                    MessageBox.Show("Debe seleccionar un registro", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                ElseIf (ComprobantesGridView.SelectedRowsCount > 1) Then
                    MessageBox.Show("Debe seleccionar un solo registro", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                End If

                ' The row's acuse is looked up in its own project; Finally points CONFIG back.
                ChangeConfig99ConnectionByRFC(CType(ComprobantesGridView.GetRowCellValue(ComprobantesGridView.FocusedRowHandle, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")), String))
                ' If the chosen acuse is already on disk, it is opened here and nothing else runs.
                If (Not OpenFile(CType(ComprobantesGridView.GetRowCellValue(ComprobantesGridView.FocusedRowHandle, "UUID"), String), True)) Then

                    Dim BAL As New CLS_FacturasCancelacion_BAL
                    Dim uuid As String = CType(ComprobantesGridView.GetRowCellValue(ComprobantesGridView.FocusedRowHandle, "UUID"), String)
                    Dim CancelacionInfo As CLS_FacturasCancelacion_Info = BAL.GetCancelacionInfo(uuid)

                    If (CancelacionInfo IsNot Nothing) Then
                        ' When the chosen acuse is recorded but its file is missing, nothing is
                        ' opened and nothing is downloaded. When it is not recorded at all, a
                        ' download is started.
                        If (Not String.IsNullOrWhiteSpace(If(isAcuseSolicitud, CancelacionInfo.AcuseCancelacionSolicitud, CancelacionInfo.AcuseCancelacionFinal))) Then
                            Dim filePath As String = BAL.GetFile(CancelacionInfo.Id, If(isAcuseSolicitud, "AcuseCancelacionSolicitud", "AcuseCancelacionFinal"))
                            If (Not String.IsNullOrWhiteSpace(filePath) AndAlso File.Exists(filePath)) Then
                                Process.Start(filePath)
                            End If
                        Else
                            ' Single-UUID download without a date range, files not kept and no
                            ' waiting. OnFinishedView opens the result, and the switch back in
                            ' Finally runs right after Start.
                            Dim SatCancelados As New CLS_SATCancelados With {.InitialDate = Date.MinValue, .EndDate = Date.MinValue}
                            SatCancelados.UUIDS = New List(Of String) From {uuid}
                            SatCancelados.CurrentProcess = IIf(_TipoComprobante = 0, CLS_SATCancelados.Process.Emitidos, CLS_SATCancelados.Process.Recibidos)
                            SatCancelados.DownloadPath = String.Empty
                            SatCancelados.IsKeepFiles = False
                            SatCancelados.WaitForFinish = False
                            AddHandler SatCancelados.OnProgressChanged, AddressOf OnProgressChanged
                            AddHandler SatCancelados.OnFinished, AddressOf OnFinishedView
                            AddHandler SatCancelados.OnError, AddressOf OnError
                            SetMessageToSplash("Descargando acuses", "Por favor espere...")
                            SatCancelados.Start()
                        End If
                    End If

                End If
            End If

        Catch ex As Exception
            ' Errors from this method are labelled with the
            ' AcuseCancelacionBarButtonItem_ItemClick prefix in the message box.
            MessageBox.Show(String.Format("AcuseCancelacionBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Finally
            bEnableEvents = True
            Me.Cursor = Cursors.Default
            ChangeConfig99Connection(ProjectCode)
        End Try
    End Sub

#Region "Check Status"

    ''' <summary>
    ''' Queries the live status of exactly one selected comprobante, stores the result in its record
    ''' and shows the details. The flag check sits outside the Try, so a click that is ignored never
    ''' reaches the Finally.
    ''' </summary>
    Private Sub StatusBarButtonItem_ItemClick(sender As Object, e As DevExpress.XtraBars.ItemClickEventArgs) Handles StatusBarButtonItem.ItemClick
        If (bEnableEvents) Then
            bEnableEvents = False
            Try
                Dim listRows As New List(Of Integer)
                For Each selectedRow As Integer In ComprobantesGridView.GetSelectedRows
                    If Not ComprobantesGridView.IsGroupRow(selectedRow) Then
                        listRows.Add(selectedRow)
                    End If
                Next

                If (listRows.Count <= 0) Then
                    MessageBox.Show("No ha seleccionado un comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                ElseIf (listRows.Count > 1) Then
                    MessageBox.Show("Debe seleccionar solo un comprobante.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                End If

                Dim RowIndex As Integer = listRows(0)
                Dim RFC As String = CType(ComprobantesGridView.GetRowCellValue(RowIndex, If(TipoComprobante = 0, "RFCEmisor", "RFCReceptor")), String)

                ChangeConfig99ConnectionByRFC(RFC)
                Dim cFDIMotivoCancelacionBAL As New CLS_FacturasCancelacion_BAL
                ' The record is looked up by the grid's Id column in the row's project, which the
                ' switch just above made active.
                Dim docEF As CLS_FacturasCancelacion_Info = cFDIMotivoCancelacionBAL.GetEntityObject(ComprobantesGridView.GetRowCellValue(RowIndex, "Id"))
                If (docEF Is Nothing) Then
                    MessageBox.Show("Ocurrió un conflicto al buscar el comprobante, verifique que el comprobante se encuentre guardado en el sistema.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                End If

                If (String.IsNullOrWhiteSpace(docEF.RFCEmisor) OrElse String.IsNullOrWhiteSpace(docEF.RFCReceptor) OrElse String.IsNullOrWhiteSpace(docEF.UUID)) Then
                    MessageBox.Show("Es necesario que el comprobante tenga los siguientes datos: RFCEmisor, RFCReceptor, Total, UUID. Verifique e intente nuevamente.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Try
                End If

                ' The wait form is parented to ParentForm, and Using disposes it even when an
                ' exception leaves the block early.
                Using splashScreenManager As New SplashScreenManager(ParentForm, GetType(LORVAVEX.MINETRA.WinForms.WaitForm1), False, False)
                    splashScreenManager.ShowWaitForm()
                    splashScreenManager.SetWaitFormCaption("Espere un momento...")
                    splashScreenManager.SetWaitFormDescription("Consultando estatus de comprobante")

                    Dim statusInfo As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(docEF.RFCEmisor, docEF.RFCReceptor, docEF.Total, docEF.UUID)

                    ' A missing result is treated as a not-found document, so the record still
                    ' gets a status.
                    If (statusInfo Is Nothing) Then
                        statusInfo = New CLS_CfdiStatusInfo With {.Estado = "NO_ENCONTRADO"}
                    End If

                    ' Null or blank cancellation status becomes String.Empty before it is mapped
                    ' to the enum.
                    If (String.IsNullOrWhiteSpace(statusInfo.EstatusCancelacion)) Then
                        statusInfo.EstatusCancelacion = String.Empty
                    End If

                    docEF.EstatusCancelacion = CLS_CancelacionCFDI.GetEnumEstatusCancelacion(statusInfo.EstatusCancelacion)
                    ' Matches after trimming and upper-casing, so for example " Cancelado " counts
                    ' as cancelled.
                    Dim Cancelado As Boolean = (statusInfo.Estado.Trim.ToUpper = "CANCELADO")
                    ' The record defaults to VIGENTE unless the state is cancelled or not found.
                    docEF.Estatus = "VIGENTE"
                    ' The state is trimmed and upper-cased and its spaces become underscores
                    ' before RemoveSpecialCharacters runs. For example, No Encontrado becomes
                    ' NO_ENCONTRADO before that call.
                    If (RemoveSpecialCharacters(statusInfo.Estado.Trim.ToUpper.Replace(" ", "_")) = "NO_ENCONTRADO") Then
                        docEF.Estatus = "NO_ENCONTRADO"
                    End If

                    If (Cancelado) Then
                        ' A cancelled document gets the current time as its cancellation date and
                        ' its cancellation status text as the motive.
                        docEF.FechaCancelacion = Now
                        docEF.MotivoCancelacion = statusInfo.EstatusCancelacion
                        docEF.Estatus = "CANCELADO"
                        ' For this status the 72-hour note is appended, after ". " when a motive
                        ' already exists. A motive X becomes "X. No se respondió antes de 72hrs".
                        If docEF.EstatusCancelacion = LORVAVEX.MINETRA.Satelites.Facturak.CLS_ComprobanteInfo.eEstatusCancelacion.Respuesta_Negativa_Pasada Then
                            If Not String.IsNullOrWhiteSpace(docEF.MotivoCancelacion) Then
                                docEF.MotivoCancelacion &= ". "
                            End If
                            docEF.MotivoCancelacion &= "No se respondió antes de 72hrs"
                        End If
                    End If

                    ' The record is saved in every case, VIGENTE included. Its stored Estatus then
                    ' makes CargarDatos skip the row on later searches.
                    cFDIMotivoCancelacionBAL.UpdateEstatusCancelacion(docEF)
                    ' The wait form is closed before the details box so it does not stay on top of
                    ' it.
                    splashScreenManager.CloseWaitForm()

                    If (statusInfo Is Nothing) Then
                        MessageBox.Show("No fue posible obtener un estatus.", "Información", MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Try
                    End If

                    With statusInfo
                        ' Argument {0} is the line break, so each of the eight fields appears on
                        ' its own line.
                        MessageBox.Show(String.Format("RfcEmisor: {1}{0}RfcReceptor: {2}{0}Total: {3}{0}UUID: {4}{0}CodigoEstatus: {5}{0}Estado: {6}{0}EsCancelable: {7}{0}EstatusCancelacion: {8}", vbCrLf, .RfcEmisor, .RfcReceptor, .Total, .UUID, .CodigoEstatus, .Estado, .EsCancelable, .EstatusCancelacion), "Estatus CFDI", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End With

                End Using
            Catch ex As Exception
                MessageBox.Show(String.Format("StatusBarButtonItem_ItemClick: {0}", ex.Message), "Información", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Finally
                bEnableEvents = True
                ' Points CONFIG back at the starting project after the row's switch.
                ChangeConfig99Connection(ProjectCode)
            End Try
        End If
    End Sub

#End Region
#End Region

End Class
