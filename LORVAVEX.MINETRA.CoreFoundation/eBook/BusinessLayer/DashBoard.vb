Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' A dashboard of table dbEfConf20 (id, cvebloq20 = book holding its lines, estatus, nombre20,
    ''' forrep20 = 'D' DAP / 'R' report) shown as a grid: its lines are the documents of that book.
    ''' Its work space is the report tied to the same book in dbConf_Reportes (tablero = cvebloq20).
    ''' </summary>
    Public Class CLS_DashBoard

        Public Enum eMenuType
            DAP = 0
            Reporte = 1
        End Enum

        Public Enum eStatus
            Alta = 0
            Baja = 1
        End Enum

        Public Property Id As Integer
        Public Property Name As String = String.Empty
        Public Property MenuType As eMenuType
        Public Property Status As eStatus
        ''' <summary>Book (CVE_BLOQ) whose documents are the dashboard's lines.</summary>
        Public Property BookId As Integer
        Public Property WorkSpaceId As Integer
        Public Property WorkSpace As CLS_WorkSpace
        Public Property ColumnsConfiguration As DataTable
        ''' <summary>Whether lines whose numeric columns are all zero are shown.</summary>
        Public Property AllowZeros As Boolean
        ''' <summary>Title shown instead of the name when not blank (prompt20).</summary>
        Public Property Prompt As String = String.Empty
        ''' <summary>Whether the ERP maximum-detail view is offered (maxdeterp20).</summary>
        Public Property maximoDetalleElnoroERP As Boolean
        ''' <summary>Report breaking a line down into ERP accounts, 0 none (idreperp20).</summary>
        Public Property idReportElnoroERP As Integer
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Public Sub New()
        End Sub

        Public Sub New(DashBoardId As Integer)
            Dim rows = Db.Table(Db.SystemCs(ConnectionString), "SELECT id, cvebloq20, estatus, nombre20, forrep20, prompt20, maxdeterp20, idreperp20 FROM dbEfConf20 WHERE id = @id", "@id", DashBoardId)
            If rows.Rows.Count = 0 Then Throw New Exception(String.Format("No existe el tablero {0}.", DashBoardId))
            Load(rows.Rows(0))
        End Sub

        Private Sub Load(r As DataRow)
            Id = Db.ToInt(r("id"))
            Name = Db.ToStr(r("nombre20")).Trim()
            BookId = Db.ToInt(r("cvebloq20"))
            Status = If(Db.ToStr(r("estatus")).Trim() = "A", eStatus.Alta, eStatus.Baja)
            MenuType = If(Db.ToStr(r("forrep20")).Trim() = "R", eMenuType.Reporte, eMenuType.DAP)
            Prompt = Db.ToStr(r("prompt20"))
            maximoDetalleElnoroERP = Db.ToInt(r("maxdeterp20")) <> 0
            idReportElnoroERP = Db.ToInt(r("idreperp20"))
            WorkSpaceId = Db.ToInt(Db.Scalar(Db.SystemCs(ConnectionString), "SELECT MIN(id) FROM dbConf_Reportes WHERE tablero = @t AND estatus = 'A'", "@t", BookId))
            WorkSpace = New CLS_WorkSpace(WorkSpaceId) With {.ConnectionString = ConnectionString}
        End Sub

        ''' <summary>Header table of the dashboard's book.</summary>
        Public ReadOnly Property ConfigurationTable As String
            Get
                Dim book = New eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}.GetBook(BookId)
                Return If(book Is Nothing, String.Empty, book.HeaderTableName)
            End Get
        End Property

        ''' <summary>The dashboard's lines in the book's own columns, without the columns every book has.</summary>
        Public Function GetInitialPresentation() As DataTable
            If String.IsNullOrEmpty(ConfigurationTable) Then Return New DataTable()
            Dim lines = Db.Table(Db.SystemCs(ConnectionString), "SELECT * FROM " & Db.Q(ConfigurationTable) & " WHERE NUM_DOC > 0 ORDER BY NUM_DOC")
            For Each column In eBOOK.BusinessLayer.CLS_Book.HeaderColumns
                If lines.Columns.Contains(column) Then lines.Columns.Remove(column)
            Next
            Return lines
        End Function

        ''' <summary>
        ''' Points the dashboard at the book named like its own with the company key and period that
        ''' end the name put in their place ("1R   SUCA11" with SUCB and 11 gives "1R   SUCB11"), and
        ''' stores it as the book of the dashboard and of its work space's report; it stays on its
        ''' book when there is no such book.
        ''' </summary>
        Public Sub ModifyTables(Company As String, Period As String)
            Dim suffix = (Company & Period).Trim()
            If suffix = "" Then Return
            Dim books = New eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}
            Dim current = books.GetBook(BookId)
            If current Is Nothing Then Return
            Dim bookName = current.Name.Trim()
            For length = bookName.Length - 1 To 1 Step -1
                Dim book = books.GetBook(bookName.Substring(0, length) & suffix)
                If book Is Nothing Then Continue For
                BookId = book.Id
                Db.NonQuery(Db.SystemCs(ConnectionString), "UPDATE dbEfConf20 SET cvebloq20 = @b WHERE id = @id", "@b", BookId, "@id", Id)
                Db.NonQuery(Db.SystemCs(ConnectionString), "UPDATE dbConf_Reportes SET tablero = @b WHERE id = @ws", "@b", BookId, "@ws", WorkSpaceId)
                Return
            Next
        End Sub

        ''' <summary>The numeric columns of the lines (the ones added up), as an empty table.</summary>
        Public ReadOnly Property Acumulator As DataTable
            Get
                Dim result = GetInitialPresentation().Clone()
                For Each col In result.Columns.Cast(Of DataColumn)().ToList()
                    If Not {GetType(Double), GetType(Decimal), GetType(Single), GetType(Integer), GetType(Long), GetType(Short)}.Contains(col.DataType) OrElse
                       {"CVE_BLOQ", "NUM_DOC", "CVE_ENC", "NUMDOCPADRE", "BLQPADRE", "CONT_ENC", "ACTUALIZADO"}.Contains(col.ColumnName.ToUpperInvariant()) Then
                        result.Columns.Remove(col)
                    End If
                Next
                Return result
            End Get
        End Property

        ''' <summary>Name of the Crystal report attached to the dashboard (EFCONF20_CR), empty when none.</summary>
        Public ReadOnly Property CrystalReport As String
            Get
                Return New CLS_FileAttach With {.ConnectionString = ConnectionString}.GetFileAttach("EFCONF20_CR", Id, False).FileName
            End Get
        End Property

        ''' <summary>The dashboard's formatted Excel file (EFCONF20) written to the temp folder; empty when none.</summary>
        Public ReadOnly Property FormattedXlsFullPath As String
            Get
                Dim attach = New CLS_FileAttach With {.ConnectionString = ConnectionString}
                Dim info = attach.GetFileAttach("EFCONF20", Id, True)
                If info.Id <= 0 Then Return String.Empty
                Return attach.DownloadFileData(info, IO.Path.GetTempPath())
            End Get
        End Property

        ''' <summary>Dashboards with the example's name (when set), menu type and status.</summary>
        Public Shared Function FindBy(Example As CLS_DashBoard) As List(Of CLS_DashBoard)
            Dim sql = "SELECT id, cvebloq20, estatus, nombre20, forrep20, prompt20, maxdeterp20, idreperp20 FROM dbEfConf20 WHERE estatus " & If(Example.Status = eStatus.Alta, "=", "<>") & " 'A' AND forrep20 " &
                      If(Example.MenuType = eMenuType.Reporte, "=", "<>") & " 'R'"
            Dim args As New List(Of Object)
            If Not String.IsNullOrEmpty(Example.Name) Then sql &= " AND nombre20 = @n" : args.AddRange({"@n", Example.Name})
            Dim result As New List(Of CLS_DashBoard)
            For Each r As DataRow In Db.Table(Db.SystemCs(Example.ConnectionString), sql & " ORDER BY id", args.ToArray()).Rows
                Dim board As New CLS_DashBoard With {.ConnectionString = Example.ConnectionString}
                board.Load(r)
                result.Add(board)
            Next
            Return result
        End Function

        ''' <summary>Writes the table to &lt;temp&gt;\&lt;name&gt;.xls and opens it.</summary>
        Public Shared Sub ExportDashBoardPresentation2Excel(Table As DataTable, Name As String)
            Dim path = IO.Path.Combine(IO.Path.GetTempPath(), String.Join("_", Name.Split(IO.Path.GetInvalidFileNameChars())) & ".xls")
            If PROCNASA.BusinessLayer.CLS_Excel.Save2ExcelFile(Table, path) <> 0 Then Throw New Exception("No se pudo escribir el archivo " & path)
            PROCNASA.BusinessLayer.CLS_Excel.OpenExcelFile(path)
        End Sub

    End Class

    ''' <summary>The work space of a report: the session values each user keeps for it.</summary>
    Public Class CLS_WorkSpace

        Public Property Id As Integer
        Public Property ReportId As Integer
        Public Property SessionWorkSpaceInfo As CLS_SessionWorkSpace
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Public Sub New()
        End Sub

        Public Sub New(WorkSpaceId As Integer)
            Id = WorkSpaceId
            ReportId = WorkSpaceId
        End Sub

        ''' <summary>The signed-in user's session values for the report (new, unsaved, when none), kept as SessionWorkSpaceInfo; Nothing without report.</summary>
        Public Function GetSessionWorkSpaceInfo() As CLS_SessionWorkSpace
            If ReportId <= 0 Then Return Nothing
            Dim user = PROCNASA.GLOBAL.gUsuario
            Dim initials = If(user Is Nothing OrElse user.Iniciales Is Nothing, String.Empty, user.Iniciales.Trim().ToUpperInvariant())
            Dim session As New CLS_SessionWorkSpace With {.ReportId = ReportId, .UserInitials = initials, .ConnectionString = ConnectionString}
            Dim rows = Db.Table(Db.SystemCs(ConnectionString), "SELECT id, aditional_info1, aditional_info2, aditional_info3 FROM dbSessWorkSpace WHERE wsreport_id = @r AND user_ini = @u",
                                "@r", ReportId, "@u", initials)
            If rows.Rows.Count > 0 Then
                session.Id = Db.ToInt(rows.Rows(0)("id"))
                session.AditionalInfo1 = Db.ToStr(rows.Rows(0)("aditional_info1"))
                session.AditionalInfo2 = Db.ToStr(rows.Rows(0)("aditional_info2"))
                session.AditionalInfo3 = Db.ToStr(rows.Rows(0)("aditional_info3"))
            End If
            If SessionWorkSpaceInfo IsNot Nothing Then session.ActualPrompts = SessionWorkSpaceInfo.ActualPrompts
            SessionWorkSpaceInfo = session
            Return session
        End Function

    End Class

    ''' <summary>A user's session values for a report (table dbSessWorkSpace).</summary>
    Public Class CLS_SessionWorkSpace

        Public Property Id As Integer
        Public Property ReportId As Integer
        Public Property UserInitials As String = String.Empty
        Public Property AditionalInfo1 As String = String.Empty
        Public Property AditionalInfo2 As String = String.Empty
        Public Property AditionalInfo3 As String = String.Empty
        ''' <summary>Description of the prompts in use, for display; not stored.</summary>
        Public Property ActualPrompts As String = String.Empty
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Stores the values under (report, user), replacing what that user had.</summary>
        Public Sub Save()
            Dim cs = Db.SystemCs(ConnectionString)
            Dim user = If(UserInitials, String.Empty).Trim().ToUpperInvariant()
            Dim args As Object() = {"@r", ReportId, "@u", user, "@a1", AditionalInfo1, "@a2", AditionalInfo2, "@a3", AditionalInfo3}
            If Db.NonQuery(cs, "UPDATE dbSessWorkSpace SET aditional_info1 = @a1, aditional_info2 = @a2, aditional_info3 = @a3 WHERE wsreport_id = @r AND user_ini = @u", args) = 0 Then
                Db.NonQuery(cs, "INSERT INTO dbSessWorkSpace (wsreport_id, user_ini, aditional_info1, aditional_info2, aditional_info3) VALUES (@r, @u, @a1, @a2, @a3)", args)
            End If
        End Sub

    End Class

End Namespace

Namespace eBook

    ''' <summary>The variables of a DalneRa session, identified by its id.</summary>
    Public Class CLS_SESS_VARS
        Public Property SessionId As String

        Public Sub New(SessionId As String)
            Me.SessionId = SessionId
        End Sub
    End Class

End Namespace

Namespace eBOOK

    Public Class CLS_eBOOK
        ''' <summary>Direction of a pending cancellation: received from suppliers or sent by the company.</summary>
        Public Enum eTipoCancelacion
            Recibidas = 0
            Enviadas = 1
        End Enum
    End Class

End Namespace
