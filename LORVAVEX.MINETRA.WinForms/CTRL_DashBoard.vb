Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

''' <summary>
''' Shows a dashboard (CLS_DashBoard) in a grid: its initial presentation, reloaded after its
''' workspace is refreshed or its company and period are changed, rows of zeros hidden unless the
''' dashboard allows them. A tool bar and an options menu hold the same commands; the Show*
''' properties choose which parts are visible.
''' </summary>
Public Class CTRL_DashBoard
    Inherits UserControl

    ''' <summary>
    ''' The child controls are public so a hosting form can reach them. WithEvents lets the Handles
    ''' clauses at the end bind the tool bar buttons.
    ''' </summary>
    Public WithEvents dgvDashBoard As DataGridView
    ''' <summary>
    ''' The link column is bound by name to a data column "Anexo". ShowPresentation hides it
    ''' whenever the shown table lacks that column.
    ''' </summary>
    Public WithEvents Anexxe As DataGridViewLinkColumn
    Public WithEvents pnlDashBoardInfo As Panel
    Public WithEvents lblDashBoardInfo As Label
    Public WithEvents lblDrillDownInfo As Label
    Public WithEvents tlbDashBoard As ToolStrip
    Public WithEvents tsbBackHome As ToolStripButton
    Public WithEvents tsbNavigateBack As ToolStripButton
    Public WithEvents tsbRefresh As ToolStripButton
    Public WithEvents tsbModifyTables As ToolStripButton
    Public WithEvents tsbFormattedExcel As ToolStripButton
    Public WithEvents mnuOptions As MenuStrip

    Public bContinua As Boolean = True
    Public Property StabarInfo As StatusStrip

    Private m_DashBoard As CLS_DashBoard
    Private m_DashBoardId As Integer
    ''' <summary>
    ''' The pages shown, most recent on top. The top is always the grid's data source, and Count is
    ''' the level shown as "Nivel n". PopulatePrincipalDashBoard empties it so the initial
    ''' presentation is level 1.
    ''' </summary>
    Private ReadOnly Presentations As New Stack(Of DataTable)

    Public Sub New()
        MyBase.New()
        Me.dgvDashBoard = New DataGridView With {.Name = "dgvDashBoard", .Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .RowHeadersVisible = False}
        Me.Anexxe = New DataGridViewLinkColumn With {.Name = "Anexo", .DataPropertyName = "Anexo", .HeaderText = "Anexo"}
        Me.pnlDashBoardInfo = New Panel With {.Name = "pnlDashBoardInfo", .Dock = DockStyle.Top, .Height = 40}
        Me.lblDashBoardInfo = New Label With {.Name = "lblDashBoardInfo", .Dock = DockStyle.Fill}
        Me.lblDrillDownInfo = New Label With {.Name = "lblDrillDownInfo", .Dock = DockStyle.Bottom, .Height = 18}
        Me.tlbDashBoard = New ToolStrip With {.Name = "tlbDashBoard", .Dock = DockStyle.Top}
        Me.tsbBackHome = New ToolStripButton("Inicio")
        Me.tsbNavigateBack = New ToolStripButton("Regresar")
        Me.tsbRefresh = New ToolStripButton("Actualizar")
        Me.tsbModifyTables = New ToolStripButton("Modificar tablas")
        Me.tsbFormattedExcel = New ToolStripButton("Excel con formato")
        Me.mnuOptions = New MenuStrip With {.Name = "mnuOptions", .Dock = DockStyle.Top}
        ' Layout is suspended while children are added. ResumeLayout(False) at the end does not
        ' force an immediate layout.
        Me.SuspendLayout()
        Me.tlbDashBoard.Items.AddRange(New ToolStripItem() {Me.tsbBackHome, Me.tsbNavigateBack, Me.tsbRefresh, Me.tsbModifyTables, Me.tsbFormattedExcel})
        Dim mnuDashBoard As New ToolStripMenuItem("Opciones")
        ' The options menu offers only Inicio, Regresar and Actualizar, calling the same methods
        ' as those buttons. The table change and the Excel command exist only on the tool bar.
        mnuDashBoard.DropDownItems.Add("Inicio", Nothing, Sub() ReloadPrincipalDashBoard())
        mnuDashBoard.DropDownItems.Add("Regresar", Nothing, Sub() NavigateBack())
        mnuDashBoard.DropDownItems.Add("Actualizar", Nothing, Sub() RefreshWorkSpace())
        Me.mnuOptions.Items.Add(mnuDashBoard)
        Me.pnlDashBoardInfo.Controls.Add(Me.lblDashBoardInfo)
        Me.dgvDashBoard.Columns.Add(Me.Anexxe)
        ' Link clicks go to an overridable empty method, so a derived control handles them by
        ' overriding it instead of adding its own handler.
        AddHandler Me.dgvDashBoard.CellContentClick, AddressOf dgvDashBoard_CellContentClick
        ' Docking runs from the last control added to the first. The menu takes the top edge
        ' first, then the tool bar, then the info panel; the drill label takes the bottom, and the
        ' grid, added first, fills what remains.
        Me.Controls.Add(Me.dgvDashBoard)
        Me.Controls.Add(Me.lblDrillDownInfo)
        Me.Controls.Add(Me.pnlDashBoardInfo)
        Me.Controls.Add(Me.tlbDashBoard)
        Me.Controls.Add(Me.mnuOptions)
        Me.ResumeLayout(False)
    End Sub

    Public Property DashBoard As CLS_DashBoard
        Get
            Return Me.m_DashBoard
        End Get
        Set(value As CLS_DashBoard)
            ' Keeps m_DashBoardId in step with the object and shows its name. Setting Nothing
            ' leaves the old id and label text. Nothing is loaded here; PopulatePrincipalDashBoard
            ' does that.
            Me.m_DashBoard = value
            If value IsNot Nothing Then
                Me.m_DashBoardId = value.Id
                Me.lblDashBoardInfo.Text = value.Name
            End If
        End Set
    End Property

    ''' <summary>Setting an id other than the current dashboard's loads that dashboard.</summary>
    Public Property DashBoardId As Integer
        Get
            Return Me.m_DashBoardId
        End Get
        Set(value As Integer)
            Me.m_DashBoardId = value
            ' A new dashboard is built only for a positive id that differs from the current one.
            ' Example: with dashboard 5 loaded, setting 0 stores 0 but keeps dashboard 5, so
            ' DashBoardId and DashBoard.Id differ until another dashboard is set.
            If value > 0 AndAlso (Me.m_DashBoard Is Nothing OrElse Me.m_DashBoard.Id <> value) Then
                Me.DashBoard = New CLS_DashBoard(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' These properties read the child's Visible, which WinForms reports as False while the control
    ''' itself is not shown. Reading one before the control is displayed can return False even after
    ''' setting True.
    ''' </summary>
    Public Property ShowToolbar As Boolean
        Get
            Return Me.tlbDashBoard.Visible
        End Get
        Set(value As Boolean)
            Me.tlbDashBoard.Visible = value
        End Set
    End Property

    Public Property ShowOptionsMenuStrip As Boolean
        Get
            Return Me.mnuOptions.Visible
        End Get
        Set(value As Boolean)
            Me.mnuOptions.Visible = value
        End Set
    End Property

    Public Property ShowDashBoardInfoPanel As Boolean
        Get
            Return Me.pnlDashBoardInfo.Visible
        End Get
        Set(value As Boolean)
            Me.pnlDashBoardInfo.Visible = value
        End Set
    End Property

    Public Property ShowDrillDownInfoLabel As Boolean
        Get
            Return Me.lblDrillDownInfo.Visible
        End Get
        Set(value As Boolean)
            Me.lblDrillDownInfo.Visible = value
        End Set
    End Property

    Public Property ShowBackHomeButton As Boolean
        Get
            Return Me.tsbBackHome.Visible
        End Get
        Set(value As Boolean)
            Me.tsbBackHome.Visible = value
        End Set
    End Property

    Public Property ShowNavigateBackButton As Boolean
        Get
            Return Me.tsbNavigateBack.Visible
        End Get
        Set(value As Boolean)
            Me.tsbNavigateBack.Visible = value
        End Set
    End Property

    Public Property ShowRefreshButton As Boolean
        Get
            Return Me.tsbRefresh.Visible
        End Get
        Set(value As Boolean)
            Me.tsbRefresh.Visible = value
        End Set
    End Property

    Public Property ShowModifyTablesButton As Boolean
        Get
            Return Me.tsbModifyTables.Visible
        End Get
        Set(value As Boolean)
            Me.tsbModifyTables.Visible = value
        End Set
    End Property

    Public Property ShowFormattedExcelButton As Boolean
        Get
            Return Me.tsbFormattedExcel.Visible
        End Get
        Set(value As Boolean)
            Me.tsbFormattedExcel.Visible = value
        End Set
    End Property

    ''' <summary>Shows the dashboard's initial presentation as its first page.</summary>
    Public Sub PopulatePrincipalDashBoard()
        ' Throws when DashBoard is Nothing. ReloadPrincipalDashBoard and the other commands check
        ' that first.
        Me.Presentations.Clear()
        ShowPresentation(Me.DashBoard.GetInitialPresentation())
    End Sub

    Public Sub ReloadPrincipalDashBoard()
        If Me.DashBoard IsNot Nothing Then PopulatePrincipalDashBoard()
    End Sub

    ''' <summary>Goes back to the page shown before the current one, if any.</summary>
    Public Sub NavigateBack()
        ' With one page or none there is nothing behind the current one. From level 3, Pop leaves
        ' two pages, Peek rebinds page 2, and the label reads "Nivel 2".
        If Me.Presentations.Count < 2 Then Return
        Me.Presentations.Pop()
        Me.dgvDashBoard.DataSource = Me.Presentations.Peek()
        Me.lblDrillDownInfo.Text = String.Format("Nivel {0}", Me.Presentations.Count)
    End Sub

    Private Sub ShowPresentation(ByVal Presentation As DataTable)
        ' The push comes before binding, so the level label counts the page being shown.
        Me.Presentations.Push(Presentation)
        Me.dgvDashBoard.DataSource = Presentation
        Me.Anexxe.Visible = Presentation IsNot Nothing AndAlso Presentation.Columns.Contains("Anexo")
        Me.lblDrillDownInfo.Text = String.Format("Nivel {0}", Me.Presentations.Count)
    End Sub

    ''' <summary>Reloads the workspace's session (company, period) and the dashboard.</summary>
    Public Sub RefreshWorkSpace()
        If Me.DashBoard Is Nothing Then Return
        ' The workspace is refreshed first, so the initial presentation is built from the
        ' refreshed company and period.
        eBook.WorkSpace.Refresh(Me.DashBoard.WorkSpace)
        PopulatePrincipalDashBoard()
    End Sub

    ''' <summary>
    ''' Points the dashboard's tables at another company and period and reloads it; the workspace's
    ''' session (branch, year, month) stays as the change dialog stored it.
    ''' </summary>
    Public Sub ModifyTables(ByVal Company As String, ByVal Period As String)
        If Me.DashBoard Is Nothing Then Return
        ' The tables are changed before RefreshWorkSpace reloads, so the reloaded presentation
        ' reads the new company and period. The tool bar passes empty strings for both.
        Me.DashBoard.ModifyTables(Company, Period)
        RefreshWorkSpace()
    End Sub

    ''' <summary>
    ''' Unless the dashboard allows zeros, hides the rows whose accumulator columns all hold 0.
    ''' </summary>
    Public Sub ApplyShowZerosConfiguration()
        If Me.DashBoard Is Nothing OrElse Me.DashBoard.AllowZeros Then Return
        ' Only the accumulator's column names matter here. Such columns missing from the shown
        ' table are skipped.
        Dim Columns As DataColumnCollection = Me.DashBoard.Acumulator.Columns
        ' Binding is suspended while rows are hidden, because a bound grid refuses to hide its
        ' current row while the CurrencyManager is active.
        Dim Manager = CType(Me.BindingContext(Me.dgvDashBoard.DataSource), CurrencyManager)
        Manager.SuspendBinding()
        For Each GridRow As DataGridViewRow In Me.dgvDashBoard.Rows
            Dim View = TryCast(GridRow.DataBoundItem, DataRowView)
            If View Is Nothing Then Continue For
            Dim HasData As Boolean = False
            For Each Column As DataColumn In Columns
                If View.Row.Table.Columns.Contains(Column.ColumnName) Then
                    Dim Value As Object = View.Row(Column.ColumnName)
                    ' A null counts as data, so the row stays. Values 0 and 0.00 both convert to
                    ' 0, so a row holding only those is hidden. A row with none of the accumulator
                    ' columns also ends with HasData False and is hidden.
                    If IsDBNull(Value) OrElse Convert.ToDecimal(Value) <> 0 Then HasData = True : Exit For
                End If
            Next
            GridRow.Visible = HasData
        Next
        Manager.ResumeBinding()
    End Sub

    ''' <summary>Opens the dashboard's formatted spreadsheet.</summary>
    Public Sub ShowFormattedExcelFile()
        ' Throws instead of opening nothing, so the caller must catch this when the dashboard has
        ' no spreadsheet path.
        If Me.DashBoard Is Nothing OrElse String.IsNullOrEmpty(Me.DashBoard.FormattedXlsFullPath) Then
            Throw New Exception("El tablero no tiene un archivo de Excel con formato.")
        End If
        LORVAVEX.PROCNASA.BusinessLayer.CLS_Excel.OpenExcelFile(Me.DashBoard.FormattedXlsFullPath)
    End Sub

    ''' <summary>
    ''' Saves what the grid shows into the user's table TMPCRYSTAL_&lt;initials&gt; of the system
    ''' database, which the dashboard's Crystal report reads.
    ''' </summary>
    Public Sub saveTempTableCrystal(ByVal Grid As DataGridView)
        ' Only visible columns are taken, in display order, so the table's column order matches
        ' what the user sees.
        Dim Columns = Grid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
        Dim Usuario = LORVAVEX.PROCNASA.GLOBAL.gUsuario
        Dim Initials As String = If(Usuario IsNot Nothing AndAlso Not String.IsNullOrEmpty(Usuario.Iniciales), Usuario.Iniciales, Environment.UserName)
        ' Only the letters and digits of the uppercased initials are kept, e.g. "j.p-r" gives
        ' TMPCRYSTAL_JPR. Without initials the Windows user name is used.
        Dim TableName As String = "TMPCRYSTAL_" & New String(Initials.ToUpper().Where(Function(c) Char.IsLetterOrDigit(c)).ToArray())
        ' The index prefix keeps names distinct when stripping makes them equal. "Total $" at
        ' position 0 becomes [C0_Total], and a second "Total" at position 3 becomes [C3_Total].
        Dim ColumnNames = Columns.Select(Function(c, i) String.Format("[C{0}_{1}]", i, New String(c.Name.Where(Function(ch) Char.IsLetterOrDigit(ch)).ToArray()))).ToList()
        Using Conn As New SqlConnection(LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString)
            Conn.Open()
            ' Each call replaces the table, so a later save under the same initials overwrites the
            ' earlier one.
            Using Cmd As New SqlCommand(String.Format("DROP TABLE IF EXISTS {0}", TableName), Conn)
                Cmd.ExecuteNonQuery()
                ' Every column is NVARCHAR(4000), because values are stored as the grid's
                ' formatted text.
                Cmd.CommandText = String.Format("CREATE TABLE {0} (Renglon INT, {1})", TableName, String.Join(", ", ColumnNames.Select(Function(n) n & " NVARCHAR(4000)")))
                Cmd.ExecuteNonQuery()
            End Using
            Dim RowNumber As Integer = 0
            For Each Row As DataGridViewRow In Grid.Rows
                ' Rows hidden by ApplyShowZerosConfiguration are skipped. Renglon numbers only the
                ' saved rows, 1, 2, 3, with no gaps.
                If Row.IsNewRow OrElse Not Row.Visible Then Continue For
                RowNumber += 1
                ' One parameterised INSERT per row. @p0..@pn line up with ColumnNames by position,
                ' and each value is the cell's formatted text, so numbers are saved as displayed.
                Using Cmd As New SqlCommand(String.Format("INSERT INTO {0} (Renglon, {1}) VALUES (@Renglon, {2})", TableName, String.Join(", ", ColumnNames), String.Join(", ", ColumnNames.Select(Function(n, i) "@p" & i))), Conn)
                    Cmd.Parameters.AddWithValue("@Renglon", RowNumber)
                    For i As Integer = 0 To Columns.Count - 1
                        Cmd.Parameters.AddWithValue("@p" & i, Convert.ToString(Row.Cells(Columns(i).Index).FormattedValue))
                    Next
                    Cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Empty here. Override it to act on clicks in the Anexo link column.
    ''' </summary>
    Protected Overridable Sub dgvDashBoard_CellContentClick(sender As Object, e As DataGridViewCellEventArgs)
    End Sub

    Private Sub tsbBackHome_Click(sender As Object, e As EventArgs) Handles tsbBackHome.Click
        ReloadPrincipalDashBoard()
    End Sub

    Private Sub tsbNavigateBack_Click(sender As Object, e As EventArgs) Handles tsbNavigateBack.Click
        NavigateBack()
    End Sub

    Private Sub tsbRefresh_Click(sender As Object, e As EventArgs) Handles tsbRefresh.Click
        RefreshWorkSpace()
    End Sub

    Private Sub tsbModifyTables_Click(sender As Object, e As EventArgs) Handles tsbModifyTables.Click
        ' Passes empty company and period, so the tables are changed with blank values and then
        ' reloaded.
        ModifyTables(String.Empty, String.Empty)
    End Sub

    Private Sub tsbFormattedExcel_Click(sender As Object, e As EventArgs) Handles tsbFormattedExcel.Click
        ShowFormattedExcelFile()
    End Sub
End Class
