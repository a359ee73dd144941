' Shows a dashboard grid control and drives it for four dashboard kinds, selected by
' DashBoardType. On the first activation it loads the dashboard and copies the session's three
' saved values into the status strip. The first value goes to company lookups, the second is used
' as a year and the third as a month name. If all three are blank, the kind-specific selection
' dialog opens instead. loadDashBoard is the one reload path: it refreshes those values, fills the
' grid through CtrlDashBoard, retitles trend month headers, writes one or two Excel exports with
' three heading rows, and applies the show-zeros setting while a progress bar steps toward 1000.
' Selection dialogs return their result through changeCancel, arg1ChangeCmpny and arg2ChangeCmpny,
' which the click handlers read after the dialog closes; most toolbar handlers also use bContinua
' as a busy flag that is cleared on entry and restored in Finally.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports System.Data
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.WinForms.eBook.Forms

''' <summary>
''' DashBoard, or a positive DashBoardId, must be set before the form is first activated. Otherwise
''' Activated reports the missing id and closes the form.
''' </summary>
Public Class frmSucursales
    Inherits LORVAVEX.MINETRA.WinForms.frm_eBook_Grl2

#Region "constructor"
    Public Sub New()

        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub
#End Region

#Region "Variables Globales"
    ''' <summary>
    ''' The kind decides which selection dialog opens when no session values exist, which toolbar
    ''' buttons and labels show, whether month headers are renamed, and whether the extra
    ''' company-prefixed Excel export is written.
    ''' </summary>
    Enum eDashBoardType
        Sucursales
        Comparativos
        UENS
        Tendencias
    End Enum

    ''' <summary>
    ''' Set by refreshInfoPanel: False when the session has no saved values. loadDashBoard then
    ''' skips every step after refreshInfoPanel, and Activated opens a selection dialog instead of
    ''' keeping the current data.
    ''' </summary>
    Private InfoPanel As Boolean = True
    ''' <summary>
    ''' These three hold the session's trimmed additional values. The first is sent to the company
    ''' lookups, the second is parsed as a year and the third is matched against month names. All
    ''' exports and header names depend on them.
    ''' </summary>
    Private infoPanel1 As String
    Private infoPanel2 As String
    Private infoPanel3 As String
    ''' <summary>
    ''' Filled in refreshInfoPanel from the first session value. It is shown in tslInfo4 and copied
    ''' into the workspace ActualPrompts both there and before the Crystal report opens.
    ''' </summary>
    Private EmpresaDescripcionLarga As String = ""
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Protected, so derived forms can read the id without triggering the setter's side effect.
    ''' </summary>
    Protected m_DashBoardId As Integer

    Public Property DashBoardId() As Integer
        Get
            Return m_DashBoardId
        End Get
        Set(ByVal Value As Integer)
            m_DashBoardId = Value
            ' A dashboard object is built from the id only when none has been assigned and the id
            ' is above zero. If DashBoard is set first, a later id does not replace it; an id of 0
            ' or below leaves DashBoard as Nothing and Activated then closes the form.
            If (Me.DashBoard Is Nothing) AndAlso (m_DashBoardId > 0) Then
                Me.DashBoard = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_DashBoard(m_DashBoardId)
            End If
        End Set
    End Property
    Private m_DashBoard As CLS_DashBoard
    ''' <summary>
    ''' Every read in this form goes through CtrlDashBoard.DashBoard rather than m_DashBoard. The
    ''' setter keeps the two pointing at the same object, so assign through the property and not the
    ''' field.
    ''' </summary>
    Public Property DashBoard() As CLS_DashBoard
        Get
            Return m_DashBoard
        End Get
        Set(ByVal Value As CLS_DashBoard)
            m_DashBoard = Value
            ' This runs on every assignment, including Nothing, so the grid control always matches
            ' the form.
            Me.CtrlDashBoard.DashBoard = m_DashBoard
        End Set
    End Property

    Private m_DashBoardType As eDashBoardType
    Public Property DashBoardType() As eDashBoardType
        Get
            Return m_DashBoardType
        End Get
        Set(ByVal Value As eDashBoardType)
            m_DashBoardType = Value
        End Set
    End Property

    ''' <summary>
    ''' True when this form is opened as an annex. The selection handlers then set changeCmpny, and
    ''' the refresh at the end of Activated is skipped for this form.
    ''' </summary>
    Private m_anexo As Boolean
    Public Property DashBoardAnexo() As Boolean
        Get
            Return m_anexo
        End Get
        Set(ByVal Value As Boolean)
            m_anexo = Value
        End Set
    End Property

    ''' <summary>
    ''' A company value supplied by the caller. When it is set and differs from the saved first
    ''' session value, Activated forces the change dialog for the Sucursales kind, and that dialog
    ''' cannot be cancelled.
    ''' </summary>
    Private m_initialCompanyValue As String
    Public Property initialCompanyValue() As String
        Get
            Return m_initialCompanyValue
        End Get
        Set(ByVal Value As String)
            m_initialCompanyValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed on unchanged only to the frm_SucsGetChangeData dialog.
    ''' </summary>
    Private m_lBloquearAyudaDeEmpresas As Boolean
    Public Property prop_lBloquearAyudaDeEmpresas() As Boolean
        Get
            Return m_lBloquearAyudaDeEmpresas
        End Get
        Set(ByVal value As Boolean)
            m_lBloquearAyudaDeEmpresas = value
        End Set
    End Property

#End Region

#Region "Procedimientos"

    ''' <summary>
    ''' Shared reload path, called from Activated and after each selection dialog. Progress runs 0,
    ''' 100, 400, 600 (trends only), 700, 800 (Sucursales and trends only), 900 and 1000. Any
    ''' exception is reported in a message box and stops the remaining steps.
    ''' </summary>
    Private Sub loadDashBoard()
        Try
            Panel1.Visible = True
            ProgressBar1.Value = 0
            ProgressBar1.Maximum = 1000
            ' Lets the progress panel and label paint before the long synchronous calls that
            ' follow. Each later DoEvents does the same for the new label text.
            Application.DoEvents()

            ' The title uses the dashboard prompt when it has non-blank text, otherwise its name.
            If Me.CtrlDashBoard.DashBoard.Prompt.Trim <> "" Then
                Me.lblTitle.Text = Me.CtrlDashBoard.DashBoard.Prompt.Trim
            Else
                Me.lblTitle.Text = Me.CtrlDashBoard.DashBoard.Name.Trim
            End If

            ' Buttons are only disabled here, when the dashboard has no formatted workbook path,
            ' Crystal report, maximum-detail flag or report id. Nothing in this method enables
            ' them again.
            If String.IsNullOrEmpty(Me.CtrlDashBoard.DashBoard.FormattedXlsFullPath) Then tsbtnExcelFormattedFile.Enabled = False
            If String.IsNullOrEmpty(Me.CtrlDashBoard.DashBoard.CrystalReport) Then tsbtnCrystalReport.Enabled = False

            If Me.CtrlDashBoard.DashBoard.maximoDetalleElnoroERP = False Then tsbtnMaximoDetalleERP.Enabled = False
            If Me.CtrlDashBoard.DashBoard.idReportElnoroERP = 0 Then tsbtnReportDesglosarAnexoCuentasERP.Enabled = False


            ProgressBar1.Value = 100

            lblInfo1.Text = "Obtener información de panel..."
            Application.DoEvents()
            ' Must run before the grid is populated: it fills infoPanel1..3 and sets InfoPanel,
            ' which both the branch below and the Excel exports depend on.
            Me.refreshInfoPanel()

            ' When the session values are blank, everything below is skipped and Panel1 stays
            ' visible. Activated then opens the matching selection dialog.
            If InfoPanel Then
                ProgressBar1.Value = 400

                lblInfo1.Text = "Obteniendo la presentación inicial tablero..."
                Application.DoEvents()
                Me.CtrlDashBoard.PopulatePrincipalDashBoard()

                If Me.DashBoardType = eDashBoardType.Tendencias Then
                    ' Trend dashboards have their month headers renamed unless the id equals
                    ' Functions.idDashBoardNoVarColmnsTendcs_99, whose columns are left as they
                    ' are.
                    If Me.DashBoardId <> Functions.idDashBoardNoVarColmnsTendcs_99 Then
                        ProgressBar1.Value = 600
                        lblInfo1.Text = "Revisando nombres de columnas..."

                        Application.DoEvents()
                        columnsName()
                    End If
                End If

                ProgressBar1.Value = 700
                lblInfo1.Text = "Generando archivo de excel..."

                Application.DoEvents()
                ' The export is built from the grid after it is populated and after headers are
                ' renamed, so the Excel columns take the month titles from columnsName.
                createExcelFile()


                ' Only these two kinds write the second export, whose file name is prefixed with
                ' the internal company key.
                If Me.DashBoardType = eDashBoardType.Sucursales Or Me.DashBoardType = eDashBoardType.Tendencias Then
                    ProgressBar1.Value = 800
                    lblInfo1.Text = "Generando archivo de excel especial..."

                    Application.DoEvents()
                    specialExcelFile()
                End If

                ProgressBar1.Value = 900
                lblInfo1.Text = "Revisando configuración de mostrar ceros..."
                Application.DoEvents()
                ' Runs after both exports, so the show-zeros setting affects only the grid shown,
                ' not the Excel files already written.
                Me.CtrlDashBoard.ApplyShowZerosConfiguration()

                ProgressBar1.Value = 1000
                lblInfo1.Text = "Tablero cargado correctamente."
                Application.DoEvents()

                ' Panel1 is hidden only when this branch finishes without an exception.
                Panel1.Visible = False
            End If

        Catch ex As Exception
            MessageBox.Show("frmSucursales_loadDashBoard: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Public so callers outside the form can reload the status strip. The three labels are cleared
    ''' and made visible before reading, so stale values never stay shown if the read fails.
    ''' </summary>
    Public Sub refreshInfoPanel()
        Try
            Me.tslInfo1.Text = ""
            Me.tslInfo2.Text = ""
            Me.tslInfo3.Text = ""
            Me.tslInfo1.Visible = True
            Me.tslInfo2.Visible = True
            Me.tslInfo3.Visible = True
            ' Repaints the cleared labels before the session lookup, which may take time.
            Me.Refresh()

            ' The session record is fetched again on every call rather than taken from
            ' SessionWorkSpaceInfo. The trimmed values replace infoPanel1..3 each time.
            Dim Infosession As CLS_SessionWorkSpace = Me.CtrlDashBoard.DashBoard.WorkSpace.GetSessionWorkSpaceInfo
            Me.infoPanel1 = Infosession.AditionalInfo1.Trim
            Me.infoPanel2 = Infosession.AditionalInfo2.Trim
            Me.infoPanel3 = Infosession.AditionalInfo3.Trim

            Dim idSess As Integer = Infosession.Id
            Dim report As Integer = Infosession.ReportId

            ' The session counts as new only when all three values are blank. One non-blank value
            ' is enough to show the strip and keep InfoPanel True.
            If Me.infoPanel1.Trim = "" And Me.infoPanel2.Trim = "" And Me.infoPanel3.Trim = "" Then
                MessageBox.Show("Reporte ejecutado por primera vez por el Usuario." + vbCrLf + "     Se capturará la información a Consultar.")
                Me.InfoPanel = False
            Else
                Me.tslInfo1.Text = "  " & Me.infoPanel1
                Me.tslInfo2.Text = "  " & Me.infoPanel2
                Me.tslInfo3.Text = "  " & Me.infoPanel3
                Me.InfoPanel = True

                ' Runs only for a session with values. On the first run EmpresaDescripcionLarga
                ' keeps its previous text, which starts as an empty string.
                EmpresaDescripcionLarga = obtainLargeDescriptionCompany(Me.infoPanel1.Trim())
                Me.tslInfo4.Text = Me.EmpresaDescripcionLarga
                ' The description is also stored as the workspace's current prompts, which the
                ' Crystal report path sets again before it runs.
                Me.CtrlDashBoard.DashBoard.WorkSpace.SessionWorkSpaceInfo.ActualPrompts = Me.EmpresaDescripcionLarga
            End If
        Catch ex As Exception
            MessageBox.Show("frmSucursales_refreshInfoPanel: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the general Excel export of the grid's visible data. Three heading rows built from
    ''' the session values come before the data rows. Any exception ends the export without a
    ''' message, and Finally always restores the cursor.
    ''' </summary>
    Private Sub createExcelFile()

        Try
            Dim dtDashBoard As DataTable = CType(Me.CtrlDashBoard.dgvDashBoard.DataSource, DataTable)
            ' An unbound or empty grid skips the export; Exit Try still runs Finally.
            If dtDashBoard Is Nothing OrElse dtDashBoard.Rows.Count <= 0 Then Exit Try
            Me.Cursor = Cursors.WaitCursor
            Dim dtExcel As New DataTable("DashBoard_" & Me.m_DashBoard.Id)
            Dim dcDashBoary As DataGridViewColumn
            ' Only visible grid columns are exported, leaving out ANEXO_ICON. Each column keeps
            ' the type of the source column with the same name, so every visible column's
            ' DataPropertyName must exist in the bound table or this line throws.
            For Each dcDashBoary In Me.CtrlDashBoard.dgvDashBoard.Columns
                If Not dcDashBoary Is Nothing AndAlso dcDashBoary.Visible AndAlso dcDashBoary.DataPropertyName.Trim.ToUpper <> "ANEXO_ICON" Then
                    dtExcel.Columns.Add(New DataColumn(dcDashBoary.DataPropertyName, dtDashBoard.Columns(dcDashBoary.DataPropertyName).DataType))
                End If
            Next
            ' ImportRow copies values into columns matched by name, so hidden source columns are
            ' dropped. This must happen before the renaming below, while the names still equal the
            ' data property names.
            For Each drRow As DataRow In dtDashBoard.Rows
                dtExcel.ImportRow(drRow)
            Next
            ' The grid column is looked up by its Name, so this relies on each grid column's Name
            ' matching its DataPropertyName. Headers that are blank or just "%" keep the data
            ' name. Two equal headers would raise a duplicate-name error and end the export.
            For Each dcColum As DataColumn In dtExcel.Columns
                If Me.CtrlDashBoard.dgvDashBoard.Columns(dcColum.ColumnName).HeaderText.Trim <> "" AndAlso Me.CtrlDashBoard.dgvDashBoard.Columns(dcColum.ColumnName).HeaderText.Trim <> "%" Then
                    dcColum.ColumnName = Me.CtrlDashBoard.dgvDashBoard.Columns(dcColum.ColumnName).HeaderText
                End If
            Next

            Dim dtExcel2 As DataTable
            ' Clone copies only the schema, so the heading rows can be added before the data rows.
            dtExcel2 = dtExcel.Clone

            '' INICIO DE OBTENCION DE NOMBRE DE SUCURSAL Y CLAVE ABREVIADA
            Dim sNombreEmp As String = ""
            Dim sCveEmp As String = ""

            ' The key is padded or cut to exactly 10 characters: "ABC" becomes "ABC" followed by
            ' seven spaces, and "ABCDEFGHIJKL" becomes "ABCDEFGHIJ". An empty company description
            ' is replaced by NOT_FOUND.
            If (Me.DashBoardType = eDashBoardType.Sucursales Or Me.DashBoardType = eDashBoardType.Tendencias) Then

                sNombreEmp = obtainLargeDescriptionCompany(Me.infoPanel1.Trim)
                If sNombreEmp.Trim = "" Then sNombreEmp = "NOT_FOUND"

                Dim iLen As Integer = Len(infoPanel1.Trim)
                If iLen < 10 Then
                    sCveEmp = infoPanel1 & Space(10 - iLen)
                Else
                    sCveEmp = Mid(infoPanel1.Trim, 1, 10)
                End If
            End If
            ''FIN DE OBTENCION DE NOMBRE DE EMPRESA Y CLAVE ABREVIADA

            Dim m_year As Integer = CInt(Str(Me.infoPanel2.Trim))
            ' The month must be 1 to 12 or DaysInMonth throws and the export is abandoned. For
            ' year 2024 and month 2 NoDias is 29, so the third heading reads "(29)" followed by
            ' the month text.
            Dim m_month As Integer = CInt(numberOfMonth(Me.infoPanel3.Trim))
            Dim NoDias As Integer = DateTime.DaysInMonth(m_year, m_month)

            Dim drDataRow As DataRow
            drDataRow = dtExcel2.NewRow
            ' Heading text is written into column 0, so the first exported column must accept a
            ' string. The first line is replaced by key and description only for the Sucursales
            ' and trend kinds.
            drDataRow(0) = "   INFO1: " & Me.infoPanel1.Trim
            If Me.DashBoardType = eDashBoardType.Sucursales Or Me.DashBoardType = eDashBoardType.Tendencias Then drDataRow(0) = "   INFO1: " & sCveEmp & " / " & sNombreEmp
            dtExcel2.Rows.Add(drDataRow)

            drDataRow = dtExcel2.NewRow
            drDataRow(0) = "   INFO2: " & Me.infoPanel2.Trim
            dtExcel2.Rows.Add(drDataRow)

            drDataRow = dtExcel2.NewRow
            drDataRow(0) = "   INFO3: " & "(" & Str(NoDias).Trim & ") " & Me.infoPanel3.Trim
            dtExcel2.Rows.Add(drDataRow)

            For Each drRow As DataRow In dtExcel.Rows
                dtExcel2.ImportRow(drRow)
            Next
            ' The file name is the dashboard id and name joined by an underscore, for example
            ' "15_Ventas" for id 15.
            CLS_DashBoard.ExportDashBoardPresentation2Excel(dtExcel2, Me.DashBoard.Id & "_" & Me.DashBoard.Name)
        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same export as createExcelFile, with two differences. The first heading always shows the
    ''' padded company key and description, and the file name is prefixed with the internal company
    ''' key.
    ''' </summary>
    Private Sub specialExcelFile()

        'HASTA ESTA PARTE SIEMPRE SE TIENE QUE EJECUTAR, YA QUE TRAE TODAS LAS COLUMNAS
        Try
            Dim dtDashBoard As DataTable = CType(Me.CtrlDashBoard.dgvDashBoard.DataSource, DataTable)
            If dtDashBoard Is Nothing OrElse dtDashBoard.Rows.Count <= 0 Then Exit Try
            Me.Cursor = Cursors.WaitCursor
            Dim dtExcel As New DataTable("DashBoard_" & Me.m_DashBoard.Id)
            Dim dcDashBoary As DataGridViewColumn
            For Each dcDashBoary In Me.CtrlDashBoard.dgvDashBoard.Columns
                If Not dcDashBoary Is Nothing AndAlso dcDashBoary.Visible AndAlso dcDashBoary.DataPropertyName.Trim.ToUpper <> "ANEXO_ICON" Then
                    dtExcel.Columns.Add(New DataColumn(dcDashBoary.DataPropertyName, dtDashBoard.Columns(dcDashBoary.DataPropertyName).DataType))
                End If
            Next
            For Each drRow As DataRow In dtDashBoard.Rows
                dtExcel.ImportRow(drRow)
            Next
            For Each dcColum As DataColumn In dtExcel.Columns
                If Me.CtrlDashBoard.dgvDashBoard.Columns(dcColum.ColumnName).HeaderText.Trim <> "" AndAlso Me.CtrlDashBoard.dgvDashBoard.Columns(dcColum.ColumnName).HeaderText.Trim <> "%" Then
                    dcColum.ColumnName = Me.CtrlDashBoard.dgvDashBoard.Columns(dcColum.ColumnName).HeaderText
                End If
            Next

            Dim dtExcel2 As DataTable
            dtExcel2 = dtExcel.Clone

            '' INICIO DE OBTENCION DE NOMBRE DE SUCURSAL Y CLAVE ABREVIADA
            Dim sNombreEmp As String

            ' Unlike createExcelFile, this lookup runs for whatever kind calls it. loadDashBoard
            ' calls it only for Sucursales and trends.
            sNombreEmp = obtainLargeDescriptionCompany(Me.infoPanel1.Trim)
            If sNombreEmp.Trim = "" Then sNombreEmp = "NOT_FOUND"

            Dim sCveEmp As String
            Dim iLen As Integer = Len(infoPanel1.Trim)
            If iLen < 10 Then
                sCveEmp = infoPanel1 & Space(10 - iLen)
            Else
                sCveEmp = Mid(infoPanel1.Trim, 1, 10)
            End If
            ''FIN DE OBTENCION DE NOMBRE DE EMPRESA Y CLAVE ABREVIADA

            Dim m_year As Integer = CInt(Str(Me.infoPanel2.Trim))
            Dim m_month As Integer = CInt(numberOfMonth(Me.infoPanel3.Trim))
            Dim NoDias As Integer = DateTime.DaysInMonth(m_year, m_month)
            Dim drDataRow As DataRow
            drDataRow = dtExcel2.NewRow
            drDataRow(0) = "   INFO1: " & sCveEmp & " / " & sNombreEmp
            dtExcel2.Rows.Add(drDataRow)

            drDataRow = dtExcel2.NewRow
            drDataRow(0) = "   INFO2: " & Me.infoPanel2.Trim
            dtExcel2.Rows.Add(drDataRow)

            drDataRow = dtExcel2.NewRow
            drDataRow(0) = "   INFO3: " & "(" & Str(NoDias).Trim & ") " & Me.infoPanel3.Trim
            dtExcel2.Rows.Add(drDataRow)

            For Each drRow As DataRow In dtExcel.Rows
                dtExcel2.ImportRow(drRow)
            Next

            Dim nombreExcel As String = ""
            ' A blank internal key gives the prefix NOT_FOUND, so the file is still written, under
            ' a name like "NOT_FOUND_15_Ventas".
            nombreExcel = obtainInternalCveCompany(Me.infoPanel1.Trim)
            If nombreExcel.Trim = "" Then nombreExcel = "NOT_FOUND"

            CLS_DashBoard.ExportDashBoardPresentation2Excel(dtExcel2, nombreExcel.Trim & "_" & Me.DashBoard.Id & "_" & Me.DashBoard.Name)

        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Renames trend headers for up to six month columns, stepping one month back for each. It
    ''' works on the grid columns at indexes 5, 7, 9, 11, 13 and 15 and skips any index the grid
    ''' does not have.
    ''' </summary>
    Private Sub columnsName()
        Dim lTitles As New List(Of String)

        lTitles.Add("Enero")
        lTitles.Add("Febrero")
        lTitles.Add("Marzo")
        lTitles.Add("Abril")
        lTitles.Add("Mayo")
        lTitles.Add("Junio")
        lTitles.Add("Julio")
        lTitles.Add("Agosto")
        lTitles.Add("Septiembre")
        lTitles.Add("Octubre")
        lTitles.Add("Noviembre")
        lTitles.Add("Diciembre")

        ' The two-digit year suffix is characters 3 and 4 of the year text: "2024" gives "24", and
        ' the previous year "2023" gives "23". The year text must be numeric for CDbl.
        Dim actYear As String = Mid(Me.infoPanel2.Trim, 3, 2)
        Dim lastYear As String = Mid(CStr(CDbl(Me.infoPanel2.Trim) - 1), 3, 2)

        Dim numberMonth As Integer
        ' Month matching ignores case and surrounding spaces. An unknown name leaves numberMonth
        ' at 0, so the first header becomes Enero.
        For i As Integer = 0 To lTitles.Count - 1
            If lTitles(i).Trim.ToUpper = Me.infoPanel3.Trim.ToUpper Then
                numberMonth = i
                Exit For
            End If
        Next i

        ' Example for year 2024 and month Febrero: column 5 reads "Febrero '24" and column 7
        ' "Enero '24". Stepping back from January wraps to Diciembre and switches to the previous
        ' year, so column 9 reads "Diciembre '23", then "Noviembre '23", "Octubre '23" and
        ' "Septiembre '23".
        If Me.CtrlDashBoard.dgvDashBoard.Columns.Count > 5 Then
            Dim yAct As String = actYear
            Dim nMonth As Integer = numberMonth
            Me.CtrlDashBoard.dgvDashBoard.Columns(5).HeaderText = lTitles(nMonth) + " '" + yAct
            If nMonth > 0 Then
                nMonth -= 1
            Else
                nMonth = 11
                yAct = lastYear
            End If

            If Me.CtrlDashBoard.dgvDashBoard.Columns.Count > 7 Then Me.CtrlDashBoard.dgvDashBoard.Columns(7).HeaderText = lTitles(nMonth) + " '" + yAct
            If nMonth > 0 Then
                nMonth -= 1
            Else
                nMonth = 11
                yAct = lastYear
            End If

            If Me.CtrlDashBoard.dgvDashBoard.Columns.Count > 9 Then Me.CtrlDashBoard.dgvDashBoard.Columns(9).HeaderText = lTitles(nMonth) + " '" + yAct
            If nMonth > 0 Then
                nMonth -= 1
            Else
                nMonth = 11
                yAct = lastYear
            End If

            If Me.CtrlDashBoard.dgvDashBoard.Columns.Count > 11 Then Me.CtrlDashBoard.dgvDashBoard.Columns(11).HeaderText = lTitles(nMonth) + " '" + yAct
            If nMonth > 0 Then
                nMonth -= 1
            Else
                nMonth = 11
                yAct = lastYear
            End If

            If Me.CtrlDashBoard.dgvDashBoard.Columns.Count > 13 Then Me.CtrlDashBoard.dgvDashBoard.Columns(13).HeaderText = lTitles(nMonth) + " '" + yAct
            If nMonth > 0 Then
                nMonth -= 1
            Else
                nMonth = 11
                yAct = lastYear
            End If

            If Me.CtrlDashBoard.dgvDashBoard.Columns.Count > 15 Then Me.CtrlDashBoard.dgvDashBoard.Columns(15).HeaderText = lTitles(nMonth) + " '" + yAct
        End If
    End Sub

#Region "Eventos"

    ''' <summary>
    ''' bInicio makes the setup run only on the first activation. The changeCmpny check at the end
    ''' runs on every activation.
    ''' </summary>
    Private Sub frmSucursales_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If Me.bInicio Then
            Me.bInicio = False
            If Me.bContinua Then
                Try
                    Me.bContinua = False
                    Me.Cursor = Cursors.WaitCursor
                    Me.tslFormName.Text = Me.Name
                    Me.lblTitle.Text = ""
                    ' Shows the form and pumps messages so the window appears before the long
                    ' load.
                    Me.Show()
                    Application.DoEvents()

                    If Me.DashBoard Is Nothing Then
                        MessageBox.Show("frmSucursales_Activated: '" & "No recibí parametro idTablero" & "'")
                        Me.Close()
                        Exit Sub
                    End If

                    ' Arguments are loaded before the dashboard so the dashboard type and related
                    ' settings are in place when loadDashBoard branches on them.
                    Call loadArguments()
                    loadDashBoard()
                    Me.WindowState = FormWindowState.Maximized

                    ' The session has no saved values, so the kind's selection dialog opens as if
                    ' its toolbar button were pressed. Its handler then reloads the dashboard.
                    If InfoPanel = False Then

                        Select Case DashBoardType
                            Case eDashBoardType.Sucursales
                                tsbtnGetChangeData_Click(tsbtnGetChangeData, New System.EventArgs())
                            Case eDashBoardType.Comparativos
                                tsbtnGetRefreshData_Click(tsbtnGetRefreshData, New System.EventArgs())
                            Case eDashBoardType.UENS
                                tsbtnMakeAdition_Click(tsbtnMakeAdition, New System.EventArgs())
                            Case eDashBoardType.Tendencias
                                tsbtnTendencias_Click(tsbtnTendencias, New System.EventArgs())
                            Case Else
                                MessageBox.Show("frmSucursales_Activated: '" & "Parámetro tipoTablero incorrecto." & "'")
                        End Select

                    Else
                        ' For Sucursales, a caller-supplied company that differs from the saved
                        ' one forces the change dialog. In that dialog Cancel is disabled.
                        If Not String.IsNullOrEmpty(Me.initialCompanyValue) AndAlso Me.DashBoardType = eDashBoardType.Sucursales Then
                            If Me.initialCompanyValue <> Me.infoPanel1.Trim Then
                                tsbtnGetChangeData_Click(tsbtnGetChangeData, New System.EventArgs())
                            End If
                        End If
                    End If

                    ' Runs after the dashboard and any dialog. Each kind shows and enables only
                    ' its own selection button, sets the three strip labels, and hides the buttons
                    ' of the other kinds.
                    Select Case Me.DashBoardType
                        Case eDashBoardType.Sucursales
                            tsbtnGetChangeData.Visible = True
                            tsbtnGetChangeData.Enabled = True
                            ToolStripLabel1.Text = "EMPRESA:"
                            ToolStripLabel2.Text = "AÑO:"
                            ToolStripLabel3.Text = "PERIODO:"
                            tsbtnRefresh.Enabled = False
                            tsbtnGetRefreshData.Enabled = False
                            tsbtnMakeAdition.Enabled = False
                            tsbtnTendencias.Enabled = False
                            tsbtnRefresh.Visible = False
                            tsbtnGetRefreshData.Visible = False
                            tsbtnMakeAdition.Visible = False
                            tsbtnTendencias.Visible = False
                        Case eDashBoardType.Comparativos
                            tsbtnGetRefreshData.Visible = True
                            tsbtnGetRefreshData.Enabled = True
                            ToolStripLabel1.Text = "COMPARATIVO:"
                            ToolStripLabel2.Text = "AÑO:"
                            ToolStripLabel3.Text = "PERIODO:"
                            tsbtnModify.Enabled = False
                            tsbtnGetChangeData.Enabled = False
                            tsbtnMakeAdition.Enabled = False
                            tsbtnTendencias.Enabled = False
                            tsbtnModify.Visible = False
                            tsbtnGetChangeData.Visible = False
                            tsbtnMakeAdition.Visible = False
                            tsbtnTendencias.Visible = False
                        Case eDashBoardType.UENS
                            tsbtnMakeAdition.Visible = True
                            tsbtnMakeAdition.Enabled = True
                            ToolStripLabel1.Text = "Unidad Estratégica de Negocio:"
                            ToolStripLabel2.Text = "AÑO:"
                            ToolStripLabel3.Text = "PERIODO:"
                            tsbtnModify.Enabled = False
                            tsbtnGetChangeData.Enabled = False
                            tsbtnGetRefreshData.Enabled = False
                            tsbtnTendencias.Enabled = False
                            tsbtnModify.Visible = False
                            tsbtnGetChangeData.Visible = False
                            tsbtnGetRefreshData.Visible = False
                            tsbtnTendencias.Visible = False
                        Case eDashBoardType.Tendencias
                            tsbtnTendencias.Visible = True
                            tsbtnTendencias.Enabled = True
                            ToolStripLabel1.Text = "EMPRESA:"
                            ToolStripLabel2.Text = "AÑO:"
                            ToolStripLabel3.Text = "MES INICIAL:"
                            tsbtnModify.Enabled = False
                            tsbtnGetChangeData.Enabled = False
                            tsbtnGetRefreshData.Enabled = False
                            tsbtnMakeAdition.Enabled = False
                            tsbtnModify.Visible = False
                            tsbtnGetChangeData.Visible = False
                            tsbtnGetRefreshData.Visible = False
                            tsbtnMakeAdition.Visible = False
                        Case Else
                            MessageBox.Show("frmSucursales_Activated: '" & "Parámetro tipoTablero incorrecto." & "'")
                    End Select

                    ToolStripSeparator6.Visible = False
                    ToolStripSeparator7.Visible = False
                    ToolStripSeparator8.Visible = False

                Catch ex As Exception
                    MessageBox.Show("frmSucursales_Activated: " & ex.Message)
                Finally
                    Me.Cursor = Cursors.Default
                    Me.bContinua = True
                End Try
            End If
        End If

        ' changeCmpny is set only by the selection handlers of annex forms. Here it refreshes the
        ' status strip only on forms that are not annexes, and the flag is then cleared.
        If changeCmpny = True And Me.DashBoardAnexo = False Then
            Me.refreshInfoPanel()
            changeCmpny = False
        End If
    End Sub

    Private Sub tsbtnHome_Click(sender As Object, e As EventArgs) Handles tsbtnHome.Click
        ' The busy flag is cleared at the start and restored in Finally. A click that arrives
        ' while another guarded action is still running is ignored.
        If Me.bContinua Then
            Try
                Me.bContinua = False
                Me.Cursor = Cursors.WaitCursor
                Me.CtrlDashBoard.ReloadPrincipalDashBoard()
            Catch ex As Exception
                MessageBox.Show("tsbBackHome_Click: " & ex.Message)
            Finally
                Me.Cursor = Cursors.Default
                Me.bContinua = True
            End Try
        End If
    End Sub

    Private Sub tsbtnBack_Click(sender As Object, e As EventArgs) Handles tsbtnBack.Click
        If Me.bContinua Then
            Try
                Me.bContinua = False
                Me.Cursor = Cursors.WaitCursor
                Me.CtrlDashBoard.NavigateBack()
            Catch ex As Exception
                MessageBox.Show("btnValidate_Click: " & ex.Message)
            Finally
                Me.Cursor = Cursors.Default
                Me.bContinua = True
            End Try
        End If
    End Sub

    Private Sub tsbtnRefresh_Click(sender As Object, e As EventArgs) Handles tsbtnRefresh.Click
        If Me.bContinua Then
            Try
                Me.bContinua = False
                Me.Cursor = Cursors.WaitCursor
                Me.CtrlDashBoard.RefreshWorkSpace()
            Catch ex As Exception
                MessageBox.Show("tsbRefresh_Click: " & ex.Message)
            Finally
                Me.Cursor = Cursors.Default
                Me.bContinua = True
            End Try
        End If
    End Sub

    Private Sub tsbtnExcelFormattedFile_Click(sender As Object, e As EventArgs) Handles tsbtnExcelFormattedFile.Click
        If Me.bContinua Then
            Try
                Me.bContinua = False
                Me.Cursor = Cursors.WaitCursor
                ' One dashboard id offers to rebuild a whole workbook set before opening it. Other
                ' dashboards open their formatted workbook directly through the grid control.
                If Me.DashBoardId = Functions.IdDashBoardMenuSucurs_99 Then
                    Dim resp As DialogResult
                    resp = MessageBox.Show("Se mostrará el Cuaderno Completo de EF en Excel, ¿desea reconstruir los archivos?" + vbCrLf +
                                           "Si elige <SI> el proceso tomará algunos minutos, si elige <NO> solo se abrirá el Archivo de Excel",
                                           "Aviso", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If resp = Windows.Forms.DialogResult.Yes Then
                        Dim noAnexxes As Integer = Functions.numberOfAnexxes(Functions.IdDashBoardMenuSucurs_99)

                        Me.Panel1.Visible = True
                        Me.ProgressBar1.Value = 100
                        ' The bar allows 100 per annex plus 200. With 3 annexes the maximum is
                        ' 500, and the value starts at 100.
                        Me.ProgressBar1.Maximum = (noAnexxes + 1) * 100 + 100

                        lblInfo1.Text = "Obtener Cuaderno a Archivos Excel..."
                        Application.DoEvents()

                        ' Runs in the foreground and advances ProgressBar1 itself. Whichever
                        ' answer is chosen, the same workbook is opened afterwards.
                        Functions.GeneraCuadernoEnSilencioso(Functions.IdDashBoardMenuSucurs_99, "S", Me.ProgressBar1)

                        Me.Panel1.Visible = False

                        MessageBox.Show("Proceso terminado. Presione el botón para abrir Excel.")
                        Functions.showExcelFileSpecialPath(Me.DashBoard, "S")
                    Else
                        Functions.showExcelFileSpecialPath(Me.DashBoard, "S")
                    End If
                Else
                    Me.CtrlDashBoard.ShowFormattedExcelFile()
                End If

            Catch ex As Exception
                MessageBox.Show("tsbFormattedExcelFile_Click: " & ex.Message)
            Finally
                Me.Cursor = Cursors.Default
                Me.bContinua = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Exports the grid control's contents directly, without the heading rows or file naming used
    ''' by createExcelFile.
    ''' </summary>
    Private Sub tsbtnExportExcel_Click(sender As Object, e As EventArgs) Handles tsbtnExportExcel.Click
        If Me.bContinua Then
            Try
                Me.bContinua = False
                Me.Cursor = Cursors.WaitCursor
                Me.tspProgress.Visible = True
                LORVAVEX.MINETRA.WinForms.Common.Classes.CLS_Excel.ExportAndOpenExcelFile(Me.CtrlDashBoard.dgvDashBoard)
            Catch ex As Exception
                MessageBox.Show("tsbExportExcel_Click: " & ex.Message)
            Finally
                Me.tspProgress.Visible = False
                Me.Cursor = Cursors.Default
                Me.bContinua = True
            End Try
        End If
    End Sub

    Private Sub tsbtnExit_Click(sender As Object, e As EventArgs) Handles tsbtnExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The dialog is seeded with the saved company, unless the caller supplied a different one. In
    ''' that case Cancel is disabled, so the user must pick a company.
    ''' </summary>
    Private Sub tsbtnGetChangeData_Click(sender As Object, e As EventArgs) Handles tsbtnGetChangeData.Click
        Try
            tsbtnGetChangeData.Enabled = False
            changeCancel = False
            Using frm As New frm_SucsGetChangeData

                frm.initialCompanyValue = Me.infoPanel1.Trim
                frm.WorkSpace = Me.CtrlDashBoard.DashBoard.WorkSpace
                frm.prop_lBloquearAyudaDeEmpresas = prop_lBloquearAyudaDeEmpresas

                If Not String.IsNullOrEmpty(Me.initialCompanyValue) Then
                    frm.initialCompanyValue = Me.initialCompanyValue
                    If Me.initialCompanyValue <> Me.infoPanel1.Trim Then
                        frm.btnCancelar.Enabled = False
                    End If
                End If
                frm.ShowDialog()
            End Using

            ' Reload happens only when the dialog left both values non-blank and changeCancel
            ' still False. The previous dashboard stays otherwise.
            If arg1ChangeCmpny.Trim <> "" And arg2ChangeCmpny.Trim <> "" And changeCancel = False Then
                Me.Panel1.Visible = True
                Me.ProgressBar1.Value = 0
                Me.ProgressBar1.Maximum = 1000
                Me.ProgressBar1.Value = 300
                lblInfo1.Text = "Obtener información de Empresa/Periodo..."
                Application.DoEvents()
                Me.CtrlDashBoard.ModifyTables(arg1ChangeCmpny, arg2ChangeCmpny)
                ' Both values are cleared straight after use, so a later call never reapplies a
                ' stale choice.
                arg1ChangeCmpny = ""
                arg2ChangeCmpny = ""
                loadDashBoard()
            End If

            ' An annex only marks the change. Forms that are not annexes act on changeCmpny in
            ' Activated.
            If Me.DashBoardAnexo = True Then
                changeCmpny = True
            End If

            Panel1.Visible = False
            tsbtnGetChangeData.Enabled = True
        Catch ex As Exception
            MessageBox.Show("tsbtnGetChangeData_Click.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the change dialog, any non-cancelled close reloads, even when arg1ChangeCmpny is
    ''' blank. Only the first value is passed on.
    ''' </summary>
    Private Sub tsbtnGetRefreshData_Click(sender As Object, e As EventArgs) Handles tsbtnGetRefreshData.Click
        Try
            tsbtnGetRefreshData.Enabled = False
            changeCancel = False

            Using frm As New frmMain

                If Me.infoPanel1.Trim <> "" Then
                    frm.initialCompanyValue = Me.infoPanel1.Trim
                Else
                    frm.initialCompanyValue = Me.initialCompanyValue
                End If
                frm.WorkSpace = Me.CtrlDashBoard.DashBoard.WorkSpace
                frm.ShowDialog()
            End Using

            If changeCancel = False Then
                Me.Panel1.Visible = True
                Me.ProgressBar1.Value = 0
                Me.ProgressBar1.Maximum = 1000
                Me.ProgressBar1.Value = 300
                lblInfo1.Text = "Obtener información de Empresa/Periodo..."
                Application.DoEvents()
                ' ModifyTables gets only the first value, with an empty second value.
                Me.CtrlDashBoard.ModifyTables(arg1ChangeCmpny, "")
                arg1ChangeCmpny = ""
                loadDashBoard()
                Panel1.Visible = False
            End If

            If Me.DashBoardAnexo = True Then
                changeCmpny = True
            End If

            tsbtnGetRefreshData.Enabled = True
        Catch ex As Exception
            MessageBox.Show("tsbtnGetRefreshData_Click.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Adds data through frm_UENsMakeAdition. The company is seeded from the saved value, or from
    ''' initialCompanyValue when the saved value is blank.
    ''' </summary>
    Private Sub tsbtnMakeAdition_Click(sender As Object, e As EventArgs) Handles tsbtnMakeAdition.Click
        Try
            tsbtnMakeAdition.Enabled = False
            changeCancel = False

            Using frm As New frm_UENsMakeAdition
                If Me.infoPanel1.Trim <> "" Then
                    frm.initialCompanyValue = Me.infoPanel1.Trim
                Else
                    frm.initialCompanyValue = Me.initialCompanyValue
                End If

                frm.WorkSpace = Me.CtrlDashBoard.DashBoard.WorkSpace
                frm.ShowDialog()
            End Using

            If changeCancel = False Then
                ' The workspace is refreshed before loadDashBoard, so the reload reads the values
                ' the dialog saved.
                LORVAVEX.MINETRA.WinForms.eBook.WorkSpace.Refresh(Me.CtrlDashBoard.DashBoard.WorkSpace)
                loadDashBoard()
            End If

            If Me.DashBoardAnexo = True Then
                changeCmpny = True
            End If

            tsbtnMakeAdition.Enabled = True
        Catch ex As Exception
            MessageBox.Show("tsbtnMakeAdition_Click.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Works like tsbtnMakeAdition_Click, but always seeds the dialog with the saved company, even
    ''' when it is blank.
    ''' </summary>
    Private Sub tsbtnTendencias_Click(sender As Object, e As EventArgs) Handles tsbtnTendencias.Click
        Try
            tsbtnTendencias.Enabled = False
            changeCancel = False

            Using frm As New frm_Tendencias
                frm.initialCompanyValue = Me.infoPanel1.Trim
                frm.WorkSpace = Me.CtrlDashBoard.DashBoard.WorkSpace
                frm.ShowDialog()
            End Using

            If changeCancel = False Then
                LORVAVEX.MINETRA.WinForms.eBook.WorkSpace.Refresh(Me.CtrlDashBoard.DashBoard.WorkSpace)
                loadDashBoard()
            End If

            If Me.DashBoardAnexo = True Then
                changeCmpny = True
            End If

            tsbtnTendencias.Enabled = True
        Catch ex As Exception
            MessageBox.Show("tsbtnTendencias_Click.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' The button is disabled while the modal form is open and enabled again after it is disposed.
    ''' </summary>
    Private Sub btnTaskListSucs_Click(sender As Object, e As EventArgs) Handles btnTaskListSucs.Click
        Try
            btnTaskListSucs.Enabled = False
            Dim frmTareas As New LORVAVEX.MINETRA.WinForms.Welravia.SC240020(7)
            frmTareas.ShowDialog()
            frmTareas.Dispose()

            btnTaskListSucs.Enabled = True
        Catch ex As Exception
            MessageBox.Show("btnTaskListSucs_Click: No fue posible ejecutar la lista de tareas.", "Importante", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub btnTaskListCompara_Click(sender As Object, e As EventArgs) Handles btnTaskListCompara.Click
        Try
            btnTaskListCompara.Enabled = False
            Dim frmTareas As New LORVAVEX.MINETRA.WinForms.Welravia.SC240020(6)
            frmTareas.ShowDialog()
            frmTareas.Dispose()
            Me.lblInfo1.Text = ""
            btnTaskListCompara.Enabled = True
        Catch ex As Exception
            MessageBox.Show("btnTaskListCompara_Click: No fue posible ejecutar la lista de tareas.", "Importante", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Calls ModifyTables twice, first with empty values and then with fixed ones, and then reloads
    ''' the status strip to match.
    ''' </summary>
    Private Sub tsbtnModify_Click(sender As Object, e As EventArgs) Handles tsbtnModify.Click
        If Me.bContinua Then
            Try
                Me.bContinua = False
                Me.Cursor = Cursors.WaitCursor
                Me.CtrlDashBoard.ModifyTables("", "")
                Me.CtrlDashBoard.ModifyTables("G014", "09")
                Me.refreshInfoPanel()
            Catch ex As Exception
                MessageBox.Show("tsbModifyTables_Click: " & ex.Message)
            Finally
                Me.Cursor = Cursors.Default
                Me.bContinua = True
            End Try
        End If
    End Sub

    Private Function obtainInfoPanel()
        Return True
    End Function

    Private Sub btnProgressBar_Click(sender As Object, e As EventArgs) Handles btnProgressBar.Click
        Me.Panel1.Visible = True
        Me.lblInfo1.Text = "Probando............"
        Me.ProgressBar1.Value = 0
        Me.ProgressBar1.Maximum = 50
        For i As Integer = 1 To 50
            Me.ProgressBar1.Value = i
        Next
        Me.lblInfo1.Text = ""
        Me.Panel1.Visible = False
    End Sub

    Private Sub btnProgressBar2_Click(sender As Object, e As EventArgs) Handles btnProgressBar2.Click
        Me.Panel2.Visible = True
    End Sub

    ''' <summary>
    ''' Builds and opens the dashboard's Crystal report. The session info is fetched again and
    ''' ActualPrompts reset first; the grid is then saved to the report's temporary table, which
    ''' must come before the report opens.
    ''' </summary>
    Private Sub tsbtnCrystalReport_Click(sender As Object, e As EventArgs) Handles tsbtnCrystalReport.Click
        Try
            bContinua = False
            Me.Cursor = Cursors.WaitCursor

            Dim varSessionWorkSpace As CLS_SessionWorkSpace = Me.CtrlDashBoard.DashBoard.WorkSpace.GetSessionWorkSpaceInfo
            Me.CtrlDashBoard.DashBoard.WorkSpace.SessionWorkSpaceInfo = varSessionWorkSpace
            Me.CtrlDashBoard.DashBoard.WorkSpace.SessionWorkSpaceInfo.ActualPrompts = Me.EmpresaDescripcionLarga
            Dim grid As DataGridView = Me.CtrlDashBoard.dgvDashBoard
            Me.CtrlDashBoard.saveTempTableCrystal(grid)

            Dim oReportBAL As New CLS_ReportBAL
            ' A blank result means no report file is attached to this dashboard, and nothing
            ' opens.
            Dim RPTTablero_FilePath As String = Me.GetRPTTablero_FilePath(Application.StartupPath, Me.DashBoardId)

            If RPTTablero_FilePath IsNot Nothing AndAlso RPTTablero_FilePath.Trim <> "" Then
                Dim frm As New xEBR110014
                frm.SessionId = 0
                frm.UrlDocumentation = ""
                frm.Text = "Reporte de Tablero"
                frm.Reportinfo = Nothing
                frm.ReportAnswers = Nothing
                frm.RPTFilePath = RPTTablero_FilePath

                ' Inside an MDI parent the report becomes a non-modal child that manages its own
                ' lifetime. Otherwise it runs modally and is disposed here.
                If MyBase.MdiParent IsNot Nothing AndAlso MyBase.MdiParent.IsMdiContainer Then
                    frm.MdiParent = MyBase.MdiParent
                    frm.Show()
                Else
                    frm.ShowDialog()
                    frm.Dispose()
                End If
                frm = Nothing
            End If

        Catch ex As Exception
            MessageBox.Show("EC340010.tsbCrystalReport_Click(" & ex.TargetSite.Name & "): " & ex.Message)
        Finally
            tspProgress.Visible = False
            Me.Cursor = Cursors.Default
            bContinua = True
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the report file attached to the dashboard id into an RPT folder built from Path
    ''' and returns the name reported by the download. It returns an empty string when there is no
    ''' attachment, and throws when Path is blank.
    ''' </summary>
    Public Function GetRPTTablero_FilePath(ByVal Path As String, ByVal DashBoardId As Integer) As String

        Dim RPTTablero_FilePath As String = ""
        Dim RPTTablero_FileName As String = ""

        If Path IsNot Nothing AndAlso Path.Trim <> "" Then
            Dim oFileAttachBAL As New CLS_FileAttach
            oFileAttachBAL.ConnectionString = CONFIG.SystemConnectionString
            ' The attachment is looked up by this fixed key together with the dashboard id.
            Dim RPTTablero_FileAttach As CLS_FileAttachInfo = oFileAttachBAL.GetFileAttach("EFCONF20_CR", DashBoardId, True)
            If Not String.IsNullOrEmpty(RPTTablero_FileAttach.FileName) Then
                RPTTablero_FilePath = LORVAVEX.PROCNASA.Funciones.mod_path_(LORVAVEX.PROCNASA.Funciones.mod_path_(Path) + "RPT")

                RPTTablero_FileName = oFileAttachBAL.DownloadFileData(RPTTablero_FileAttach, RPTTablero_FilePath)
            End If
        Else
            Throw New Exception("EC340020: GetRPTFilePath: No recibí correctamente los parámetros.")
        End If
        Return RPTTablero_FileName
    End Function

    ''' <summary>
    ''' Opens the ERP posting detail for the account in the grid's current row. It builds a one-row
    ''' table from that row and reads the account and department from it, then queries the header
    ''' table of the polizas book for the session's year and month.
    ''' </summary>
    Private Sub tsbtnMaximoDetalleERP_Click(sender As Object, e As EventArgs) Handles tsbtnMaximoDetalleERP.Click

        Dim dgv As DataGridView
        Dim dt As DataTable
        Dim dr As DataGridViewRow
        Dim CuentaContable As String
        Dim DeptoMember As String
        Dim infoAñoPer1 As String
        Dim infoAñoPer2 As String
        Dim infoAñoPer3 As String
        Dim numeroMes As Integer
        Try

            dgv = Me.CtrlDashBoard.dgvDashBoard
            dt = New DataTable
            ' One column per grid column: a bound column keeps its source type, and any other
            ' column becomes a string column named by its data property or, failing that, its grid
            ' name.
            For Each dc As DataGridViewColumn In dgv.Columns
                If dc.DataPropertyName IsNot Nothing AndAlso dc.DataPropertyName.Trim <> "" AndAlso CType(dgv.DataSource, DataTable).Columns.Contains(dc.DataPropertyName) Then
                    dt.Columns.Add(dc.DataPropertyName, CType(dgv.DataSource, DataTable).Columns(dc.DataPropertyName).DataType)
                Else
                    Dim nombreColumna As String = dc.DataPropertyName.ToString.Trim
                    If nombreColumna = "" Then nombreColumna = dc.Name
                    dt.Columns.Add(nombreColumna)
                End If
            Next

            ' When the current row has no bound item, dt stays empty and dt.Rows(0) below throws.
            ' The Catch shows the message.
            dr = dgv.CurrentRow
            If IsNothing(dr.DataBoundItem) = False Then
                dt.ImportRow(CType(dr.DataBoundItem, DataRowView).Row)
            End If

            ' Both CUENTACONTABLE and DEPTOMEMBER must exist among the columns; a missing one
            ' throws before the empty-account check.
            CuentaContable = dt.Rows(0).Item("CUENTACONTABLE").ToString.Trim

            DeptoMember = dt.Rows(0).Item("DEPTOMEMBER").ToString.Trim
            If String.IsNullOrEmpty(CuentaContable) Then
                MessageBox.Show("Renglón posicionado no tiene CuentaContable, favor de verificar.", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            infoAñoPer1 = DashBoard.WorkSpace.SessionWorkSpaceInfo.AditionalInfo1
            infoAñoPer2 = DashBoard.WorkSpace.SessionWorkSpaceInfo.AditionalInfo2
            infoAñoPer3 = DashBoard.WorkSpace.SessionWorkSpaceInfo.AditionalInfo3

            Dim infoDescEmpresa As String = DashBoard.WorkSpace.SessionWorkSpaceInfo.ActualPrompts
            ' AditionalInfo3 is used untrimmed here, so any surrounding spaces make obtenNumeroMes
            ' return 0.
            numeroMes = obtenNumeroMes(infoAñoPer3)
            Dim anioGenComis As Integer = 0

            ' Characters 2 to 4 of the first value select the accounting system, for example
            ' "X123" gives 123. Non-numeric text leaves the key at 0.
            Dim codAnio As String = Mid(infoAñoPer1, 2, 3)
            If IsNumeric(codAnio) Then
                anioGenComis = CInt(codAnio)
            End If


            Dim SystemAccountingbal As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks.CLS_AccountingSystemBAL
            Dim SystemAccountingInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks.CLS_AccountingSystemInfo
            SystemAccountingInfo = SystemAccountingbal.GetEntityObjects(anioGenComis)

            Dim bookBal As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book

            Dim bookInfo As CLS_BookInfo = bookBal.GetBook(SystemAccountingInfo.IdBookPolizas)

            Dim query As String = ""
            Dim cuentaCveDepto As String = ""
            ' The department filter is added only when the row has a department. Single quotes in
            ' the values are doubled before being placed in the SQL text.
            If Not String.IsNullOrEmpty(DeptoMember) Then
                cuentaCveDepto = " AND CveDepartamento='" & DeptoMember.Replace("'", "''") & "'"
            End If

            query = "SELECT " & "" _
               & "AnioProceso,MesProceso,CveCtaContable,DescripCuenta,CveDepartamento,CveCtaERP,NombreERP,SaldoIniERP,SaldoFinERP,MovtosMesERP,NaturalezaERP" _
               & " ,Cargo,Credito,NumReferencia,SerieReferencia"
            query &= " FROM " & bookInfo.HeaderTableName
            query &= " WHERE CveCtaContable='" & CuentaContable.Replace("'", "''") & "' " & cuentaCveDepto

            ' The year comes from the second session value through CInt, so non-numeric text
            ' throws and is reported by the Catch.
            query &= " AND AnioProceso= " & CInt(infoAñoPer2) & " AND MesProceso= " & numeroMes

            query &= " AND num_doc>0"

            dt = SqlHelper.ExecuteDatatable(query, CONFIG.SystemConnectionString)

            Dim frmMaximoDetalleERP As New frmDesgloseCuentasERPcarone
            frmMaximoDetalleERP.prop_dt_ConsultaPolizasCuentaERP_ELNORO = dt
            frmMaximoDetalleERP.ClaveSINFTextBox.Text = SystemAccountingInfo.Clave
            frmMaximoDetalleERP.NombreEmpresaTextBox1.Text = SystemAccountingInfo.Nombre
            frmMaximoDetalleERP.BookPolizasTextBox.Text = bookInfo.Name
            frmMaximoDetalleERP.CveCtaContableTextBox.Text = CuentaContable
            ' The account description comes from the first result row. With no rows the field is
            ' left empty, but the form still opens.
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                frmMaximoDetalleERP.DescipCuentaTextBox.Text = dt.Rows(0).Item("DescripCuenta").ToString
            End If
            frmMaximoDetalleERP.DepartamentoTextBox.Text = DeptoMember
            frmMaximoDetalleERP.DescripDeptoTextBox.Text = ""


            frmMaximoDetalleERP.ShowDialog()
            frmMaximoDetalleERP.Dispose()
        Catch ex As Exception
            MessageBox.Show("tsbtnMaximoDetalleERP_Click:" & ex.Message)
        End Try
    End Sub

    Private Sub tsbtnReportDesglosarAnexoCuentasERP_Click(sender As Object, e As EventArgs) Handles tsbtnReportDesglosarAnexoCuentasERP.Click
        MessageBox.Show("click_DesglosarAnexo")
    End Sub

    ''' <summary>
    ''' Maps an upper-cased Spanish month name to 1 to 12. The match is exact after upper-casing,
    ''' without trimming, and any other text gives 0.
    ''' </summary>
    Private Function obtenNumeroMes(NombreMes As String) As Integer
        Try

            Dim mesNumber As Integer = 0

            Dim m_mes As String = NombreMes.ToUpper

            Select Case m_mes

                Case "ENERO"
                    mesNumber = 1

                Case "FEBRERO"
                    mesNumber = 2

                Case "MARZO"
                    mesNumber = 3

                Case "ABRIL"
                    mesNumber = 4

                Case "MAYO"
                    mesNumber = 5

                Case "JUNIO"
                    mesNumber = 6

                Case "JULIO"
                    mesNumber = 7

                Case "AGOSTO"
                    mesNumber = 8

                Case "SEPTIEMBRE"
                    mesNumber = 9

                Case "OCTUBRE"
                    mesNumber = 10

                Case "NOVIEMBRE"
                    mesNumber = 11

                Case "DICIEMBRE"
                    mesNumber = 12

            End Select

            Return mesNumber

        Catch ex As Exception
            MessageBox.Show("obtenNumeroMes:" & ex.Message)
        End Try
    End Function

#End Region

#End Region

End Class
