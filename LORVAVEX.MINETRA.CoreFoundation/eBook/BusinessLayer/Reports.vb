Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Questions of reports ('R') and dashboards ('D'), table dbPreguntas (Tipo, IdPadre, Orden,
    ''' FilterName, FilterPrompt, FieldType, CompareOperator, DefaultValue, Obligatorio, SoloLectura, HelpId).
    ''' </summary>
    Friend Module QuestionStore

        ''' <summary>
        ''' Replaces a parent's question set wholesale: it deletes every row for the (kind,
        ''' parentId) pair, then inserts the given questions one by one in enumeration order.
        ''' </summary>
        Public Sub Replace(cs As String, kind As String, parentId As Integer, questions As IEnumerable(Of CLS_ReportQuestionInfo))
            Db.NonQuery(cs, "DELETE FROM dbPreguntas WHERE Tipo = @t AND IdPadre = @p", "@t", kind, "@p", parentId)
            ' The delete has already run, so passing Nothing (or an empty list) leaves the parent
            ' with no questions at all.
            If questions Is Nothing Then Return
            ' Orden follows list position from 0: three questions are stored as 0, 1 and 2,
            ' keeping their order for later reads.
            Dim order As Integer = 0
            For Each question In questions
                ' Obligatorio and SoloLectura are stored as 1/0 integers; the other values are
                ' passed as they are.
                Db.NonQuery(cs, "INSERT INTO dbPreguntas (Tipo, IdPadre, Orden, FilterName, FilterPrompt, FieldType, CompareOperator, DefaultValue, Obligatorio, SoloLectura, HelpId) " &
                                "VALUES (@t, @p, @o, @n, @pr, @ft, @co, @dv, @ob, @so, @h)",
                            "@t", kind, "@p", parentId, "@o", order, "@n", question.FilterName, "@pr", question.FilterPrompt, "@ft", question.FieldType,
                            "@co", question.CompareOperator, "@dv", question.DefaultValue, "@ob", If(question.Obligatorio, 1, 0), "@so", If(question.SoloLectura, 1, 0), "@h", question.HelpId)
                order += 1
            Next
        End Sub

    End Module

    Public Class CLS_ReportBAL

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>
        ''' Every query of this class goes through Db.SystemCs applied to ConnectionString, not
        ''' ConnectionString directly.
        ''' </summary>
        Private ReadOnly Property Cs As String
            Get
                Return Db.SystemCs(ConnectionString)
            End Get
        End Property

        ''' <summary>The report with this name, or Nothing.</summary>
        Public Function GetReport(Name As String) As CLS_ReportInfo
            ' Name must equal nombre exactly; Read keeps only the first row if several match.
            Return Read("WHERE nombre = @v", Name)
        End Function

        ''' <summary>The report with this id, or Nothing.</summary>
        Public Function GetReport(Id As Integer) As CLS_ReportInfo
            Return Read("WHERE id = @v", Id)
        End Function

        ''' <summary>
        ''' Stores the report and its questions and, when it has a query, (re)creates its stored
        ''' procedure with one parameter per question. Returns the report's id.
        ''' </summary>
        Public Function Save(Info As CLS_ReportInfo, Optional Questions As List(Of CLS_ReportQuestionInfo) = Nothing) As Integer
            ' Name/value pairs shared by INSERT and UPDATE; each branch appends "@id" with Concat.
            ' ReportType is stored as its integer value and ActualizarPorChk as 1/0.
            Dim args As Object() = {"@n", Info.Name, "@d", Info.Description, "@t", CInt(Info.ReportType), "@s", Info.SQLStatement,
                                    "@sp", Info.StoredProcedure, "@tab", Info.Tablero, "@chk", If(Info.ActualizarPorChk, 1, 0)}
            If Info.Id <= 0 Then
                ' A new id is the current maximum plus one (ids 1–7 give 8). Estatus is set to 'A'
                ' only here; updates never change it.
                Info.Id = Db.ToInt(Db.Scalar(Cs, "SELECT MAX(id) FROM dbConf_Reportes")) + 1
                Db.NonQuery(Cs, "INSERT INTO dbConf_Reportes (id, nombre, descripcion, tipo, sqlstatement, storedprocedure, tablero, actualizarporchk, estatus) " &
                                "VALUES (@id, @n, @d, @t, @s, @sp, @tab, @chk, 'A')", args.Concat({"@id", Info.Id}).ToArray())
            Else
                Db.NonQuery(Cs, "UPDATE dbConf_Reportes SET nombre = @n, descripcion = @d, tipo = @t, sqlstatement = @s, storedprocedure = @sp, " &
                                "tablero = @tab, actualizarporchk = @chk WHERE id = @id", args.Concat({"@id", Info.Id}).ToArray())
            End If
            ' Runs on every save, so calling Save without questions erases the report's stored
            ' questions.
            Questions_Replace(Info.Id, Questions)
            ' The procedure is rebuilt only when both the query and the procedure name are
            ' non-blank; otherwise an existing procedure is left untouched.
            If Not String.IsNullOrWhiteSpace(Info.SQLStatement) AndAlso Not String.IsNullOrWhiteSpace(Info.StoredProcedure) Then
                ' Parameters come from the same Questions list just stored, so procedure
                ' parameters and stored questions share one order.
                CreateProcedure(Info.StoredProcedure, Questions, Info.SQLStatement)
            End If
            Return Info.Id
        End Function

        ''' <summary>
        ''' Writes the report's Crystal file (its attachment in dbFileAttach under dbConf_Reportes)
        ''' into the folder and returns its path; without attachment, the path of &lt;name&gt;.rpt there.
        ''' </summary>
        Public Function GetRPTFilePath(FolderPath As String, ReportId As Integer) As String
            ' A positive Id on the returned attachment means one exists; its data is written into
            ' FolderPath and the path returned by DownloadFileData is used.
            Dim attach = New CLS_FileAttach With {.ConnectionString = Cs}.GetFileAttach("dbConf_Reportes", ReportId, True)
            If attach.Id > 0 Then Return New CLS_FileAttach With {.ConnectionString = Cs}.DownloadFileData(attach, FolderPath)
            Dim report = GetReport(ReportId)
            ' Without an attachment the path is only built, not checked; an unknown report falls
            ' back to its id, e.g. id 12 gives "12.rpt" in the folder.
            Return IO.Path.Combine(FolderPath, If(report Is Nothing, ReportId.ToString(), report.Name) & ".rpt")
        End Function

        Private Sub Questions_Replace(id As Integer, questions As List(Of CLS_ReportQuestionInfo))
            QuestionStore.Replace(Cs, "R", id, questions)
        End Sub

        Private Sub CreateProcedure(name As String, questions As List(Of CLS_ReportQuestionInfo), body As String)
            ' CREATE PROCEDURE fails when the name already exists, so a routine with that name is
            ' dropped first; ROUTINE_NAME is matched without regard to schema.
            If Db.ToInt(Db.Scalar(Cs, "SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_NAME = @n", "@n", name)) > 0 Then
                Db.NonQuery(Cs, "DROP PROCEDURE " & Db.Q(name))
            End If
            ' Maps each question to a parameter declaration: FECHA becomes datetime, NUMERO
            ' becomes float, anything else nvarchar(max). FilterName is used verbatim, so it must
            ' already be a valid T-SQL parameter name starting with '@'; e.g. "@desde" with FECHA
            ' gives "@desde datetime".
            Dim parameters = If(questions, New List(Of CLS_ReportQuestionInfo)()).Select(
                Function(question) question.FilterName & " " & If(question.FieldType = "FECHA", "datetime", If(question.FieldType = "NUMERO", "float", "nvarchar(max)")))
            ' For questions "@desde" (FECHA) and "@cliente" (TEXTO) the text is "CREATE PROCEDURE
            ' <name> @desde datetime, @cliente nvarchar(max)", then "AS" and the report's SQL on
            ' the following lines. The SQL can use those parameters, and with no questions the
            ' procedure takes none.
            Db.NonQuery(Cs, "CREATE PROCEDURE " & Db.Q(name) & If(parameters.Any(), " " & String.Join(", ", parameters), "") & vbCrLf & "AS" & vbCrLf & body)
        End Sub

        Private Function Read(where As String, value As Object) As CLS_ReportInfo
            Dim rows = Db.Table(Cs, "SELECT id, nombre, descripcion, tipo, sqlstatement, storedprocedure, tablero, actualizarporchk FROM dbConf_Reportes " & where, "@v", value)
            ' No row gives Nothing; with several rows only the first is mapped.
            If rows.Rows.Count = 0 Then Return Nothing
            Dim r = rows.Rows(0)
            ' tipo is cast to eReportType without a range check, and any nonzero actualizarporchk
            ' reads as True.
            Return New CLS_ReportInfo With {.Id = Db.ToInt(r("id")), .Name = Db.ToStr(r("nombre")), .Description = Db.ToStr(r("descripcion")),
                .ReportType = CType(Db.ToInt(r("tipo")), CLS_ReportInfo.eReportType), .SQLStatement = Db.ToStr(r("sqlstatement")),
                .StoredProcedure = Db.ToStr(r("storedprocedure")), .Tablero = Db.ToInt(r("tablero")), .ActualizarPorChk = Db.ToInt(r("actualizarporchk")) <> 0}
        End Function

    End Class

    ''' <summary>Help lists (table dbTabEst) looked up by name.</summary>
    Public Class CLS_HELP

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Helps matching the example's Id and/or Description.</summary>
        Public Function FindBy(Example As CLS_TabEstInfo) As List(Of CLS_TabEstInfo)
            ' "WHERE 1 = 1" lets each optional filter be appended with AND; a Nothing example or
            ' one without criteria returns every help ordered by Id.
            Dim sql = "SELECT Id, Descripcion, SqlStatement, KeyField FROM dbTabEst WHERE 1 = 1"
            Dim args As New List(Of Object)
            ' Id filters only when positive and Description only when non-empty; with both set, a
            ' row must match both.
            If Example IsNot Nothing AndAlso Example.Id > 0 Then sql &= " AND Id = @id" : args.AddRange({"@id", Example.Id})
            If Example IsNot Nothing AndAlso Not String.IsNullOrEmpty(Example.Description) Then sql &= " AND Descripcion = @d" : args.AddRange({"@d", Example.Description})
            Dim result As New List(Of CLS_TabEstInfo)
            ' args alternates parameter name and value, the convention every Db call here uses.
            For Each r As DataRow In Db.Table(Db.SystemCs(ConnectionString), sql & " ORDER BY Id", args.ToArray()).Rows
                result.Add(New CLS_TabEstInfo With {.Id = Db.ToInt(r("Id")), .Description = Db.ToStr(r("Descripcion")),
                                                    .SqlStatement = Db.ToStr(r("SqlStatement")), .KeyField = Db.ToStr(r("KeyField"))})
            Next
            Return result
        End Function

        ''' <summary>Id of the help with this name, 0 when there is none.</summary>
        Public Function GetHelpId(Name As String) As Integer
            ' Descripcion must match exactly; since FindBy orders by Id, the lowest Id wins when
            ' names repeat.
            Dim found = FindBy(New CLS_TabEstInfo With {.Description = Name})
            Return If(found.Count = 0, 0, found(0).Id)
        End Function

        ''' <summary>Stores the help (a new one when its name is not there yet); returns its Id.</summary>
        Public Function Save(Info As CLS_TabEstInfo) As Integer
            Dim cs = Db.SystemCs(ConnectionString)
            ' Without an Id, the name decides: a help already stored under this description is
            ' updated rather than duplicated.
            If Info.Id <= 0 Then Info.Id = GetHelpId(Info.Description)
            If Info.Id > 0 Then
                Db.NonQuery(cs, "UPDATE dbTabEst SET Descripcion = @d, SqlStatement = @s, KeyField = @k WHERE Id = @id",
                            "@d", Info.Description, "@s", Info.SqlStatement, "@k", Info.KeyField, "@id", Info.Id)
            Else
                ' A new Id is the current maximum plus one, as with reports.
                Info.Id = Db.ToInt(Db.Scalar(cs, "SELECT MAX(Id) FROM dbTabEst")) + 1
                Db.NonQuery(cs, "INSERT INTO dbTabEst (Id, Descripcion, SqlStatement, KeyField) VALUES (@id, @d, @s, @k)",
                            "@id", Info.Id, "@d", Info.Description, "@s", Info.SqlStatement, "@k", Info.KeyField)
            End If
            Return Info.Id
        End Function

    End Class

End Namespace

Namespace eBook.BusinessLayer.InternalBooks

    ''' <summary>Dashboards defined by an XML layout, kept in dbEfConf20 with their questions.</summary>
    Public Class CLS_DashboardBAL

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Private ReadOnly Property Cs As String
            Get
                Return Db.SystemCs(ConnectionString)
            End Get
        End Property

        ''' <summary>Id of the dashboard with this name, 0 when there is none.</summary>
        Public Function GetId(Name As String) As Integer
            ' MIN(id) picks the lowest id when several dashboards share the name.
            Return Db.ToInt(Db.Scalar(Cs, "SELECT MIN(id) FROM dbEfConf20 WHERE nombre20 = @n", "@n", Name))
        End Function

        ''' <summary>The dashboard with this id, or Nothing.</summary>
        Public Function GetEntityObject(Id As Integer) As CLS_DashboardInfo
            Dim rows = Db.Table(Cs, "SELECT id, nombre20, descri20, xmlname20, xmlcontent20, tipo20, actchk20 FROM dbEfConf20 WHERE id = @id", "@id", Id)
            If rows.Rows.Count = 0 Then Return Nothing
            Dim r = rows.Rows(0)
            ' tipo20 is cast to eDashboardType without a range check; any nonzero actchk20 reads
            ' as True.
            Return New CLS_DashboardInfo With {.Id = Db.ToInt(r("id")), .Name = Db.ToStr(r("nombre20")), .Description = Db.ToStr(r("descri20")),
                .XMLName = Db.ToStr(r("xmlname20")), .XMLContent = Db.ToStr(r("xmlcontent20")),
                .DashboardType = CType(Db.ToInt(r("tipo20")), CLS_DashboardInfo.eDashboardType), .UpdateByChk = Db.ToInt(r("actchk20")) <> 0}
        End Function

        ''' <summary>Stores the dashboard and its questions; returns its id.</summary>
        Public Function Save(Info As CLS_DashboardInfo, Optional Questions As List(Of CLS_DashboardQuestionInfo) = Nothing) As Integer
            ' Name/value pairs shared by INSERT and UPDATE, with "@id" appended per branch;
            ' UpdateByChk is stored as 1/0.
            Dim args As Object() = {"@n", Info.Name, "@d", Info.Description, "@xn", Info.XMLName, "@xc", Info.XMLContent,
                                    "@t", CInt(Info.DashboardType), "@chk", If(Info.UpdateByChk, 1, 0)}
            If Info.Id <= 0 Then
                ' A new id is the current maximum plus one.
                Info.Id = Db.ToInt(Db.Scalar(Cs, "SELECT MAX(id) FROM dbEfConf20")) + 1
                ' On insert, fixed values fill cvebloq20 (0), estatus ('A'), forrep20 ('D') and
                ' nomrep20 (empty); later updates leave these columns as they are.
                Db.NonQuery(Cs, "INSERT INTO dbEfConf20 (id, cvebloq20, estatus, nombre20, forrep20, nomrep20, descri20, xmlname20, xmlcontent20, tipo20, actchk20) " &
                                "VALUES (@id, 0, 'A', @n, 'D', '', @d, @xn, @xc, @t, @chk)", args.Concat({"@id", Info.Id}).ToArray())
            Else
                Db.NonQuery(Cs, "UPDATE dbEfConf20 SET nombre20 = @n, descri20 = @d, xmlname20 = @xn, xmlcontent20 = @xc, tipo20 = @t, actchk20 = @chk WHERE id = @id",
                            args.Concat({"@id", Info.Id}).ToArray())
            End If
            ' The questions are stored under kind 'D' and replaced wholesale, so omitting them
            ' clears the dashboard's questions.
            QuestionStore.Replace(Cs, "D", Info.Id, Questions)
            Return Info.Id
        End Function

    End Class

    ''' <summary>Dashboard buttons, table dbEfConf20Btn.</summary>
    Public Class CLS_Button

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Private ReadOnly Property Cs As String
            Get
                Return Db.SystemCs(ConnectionString)
            End Get
        End Property

        ''' <summary>Buttons matching the example's dashboard, prompt, program and section; Nothing when none.</summary>
        Public Function FindBy(Example As CLS_ButtonInfo) As List(Of CLS_ButtonInfo)
            ' All four criteria are compared with '=', so each must be set on Example to match;
            ' Example itself must not be Nothing, since its members are read directly.
            Dim rows = Db.Table(Cs, "SELECT * FROM dbEfConf20Btn WHERE IdConfiguracion = @c AND Prompt = @p AND ProgramName = @pn AND ProgramSectionName = @ps ORDER BY Id",
                                "@c", Example.IdConfiguracion, "@p", Example.Prompt, "@pn", Example.ProgramName, "@ps", Example.ProgramSectionName)
            If rows.Rows.Count = 0 Then Return Nothing
            ' Orden is narrowed to Short, the enum columns are cast without range checks, and any
            ' nonzero Enabled reads as True.
            Return rows.Rows.Cast(Of DataRow).Select(Function(r) New CLS_ButtonInfo With {
                .Id = Db.ToInt(r("Id")), .IdConfiguracion = Db.ToInt(r("IdConfiguracion")), .Code = Db.ToStr(r("Code")), .Prompt = Db.ToStr(r("Prompt")),
                .Description = Db.ToStr(r("Description")), .ProcessType = CType(Db.ToInt(r("ProcessType")), CLS_ButtonInfo.eType),
                .ExeFullPath = Db.ToStr(r("ExeFullPath")), .ExeParameters = Db.ToStr(r("ExeParameters")), .Order = CShort(Db.ToInt(r("Orden"))),
                .ProgramName = Db.ToStr(r("ProgramName")), .ProgramSectionName = Db.ToStr(r("ProgramSectionName")), .IconPath = Db.ToStr(r("IconPath")),
                .MinetraOptionType = CType(Db.ToInt(r("MinetraOptionType")), CLS_OptionTypeInfo.eMinetraElement), .Enabled = Db.ToInt(r("Enabled")) <> 0}).ToList()
        End Function

        ''' <summary>Inserts (Id 0) or updates the button; returns its Id.</summary>
        Public Function Save(Info As CLS_ButtonInfo) As Integer
            ' Order is widened to Integer and Enabled stored as 1/0; UPDATE and INSERT share these
            ' pairs and add "@id" per branch.
            Dim args As Object() = {"@c", Info.IdConfiguracion, "@code", Info.Code, "@p", Info.Prompt, "@d", Info.Description, "@pt", CInt(Info.ProcessType),
                                    "@exe", Info.ExeFullPath, "@par", Info.ExeParameters, "@o", CInt(Info.Order), "@pn", Info.ProgramName,
                                    "@ps", Info.ProgramSectionName, "@icon", Info.IconPath, "@mt", CInt(Info.MinetraOptionType), "@en", If(Info.Enabled, 1, 0)}
            If Info.Id <= 0 Then
                ' A new Id is the current maximum plus one.
                Info.Id = Db.ToInt(Db.Scalar(Cs, "SELECT MAX(Id) FROM dbEfConf20Btn")) + 1
                Db.NonQuery(Cs, "INSERT INTO dbEfConf20Btn (Id, IdConfiguracion, Code, Prompt, Description, ProcessType, ExeFullPath, ExeParameters, Orden, " &
                                "ProgramName, ProgramSectionName, IconPath, MinetraOptionType, Enabled) VALUES (@id, @c, @code, @p, @d, @pt, @exe, @par, @o, @pn, @ps, @icon, @mt, @en)",
                            args.Concat({"@id", Info.Id}).ToArray())
            Else
                Db.NonQuery(Cs, "UPDATE dbEfConf20Btn SET IdConfiguracion = @c, Code = @code, Prompt = @p, Description = @d, ProcessType = @pt, ExeFullPath = @exe, " &
                                "ExeParameters = @par, Orden = @o, ProgramName = @pn, ProgramSectionName = @ps, IconPath = @icon, MinetraOptionType = @mt, Enabled = @en WHERE Id = @id",
                            args.Concat({"@id", Info.Id}).ToArray())
            End If
            Return Info.Id
        End Function

        ''' <summary>Stores the icon image file as the button's attachment (dbFileAttach under dbEfConf20Btn).</summary>
        Public Sub UploadIconImageFile(ButtonId As Integer, FilePath As String, UserInitials As String)
            ' A missing file returns silently and stores nothing.
            If Not IO.File.Exists(FilePath) Then Return
            ' Only the file name, without its folder, is stored, together with the whole file read
            ' into memory.
            Call New CLS_FileAttach With {.ConnectionString = Cs}.Save("dbEfConf20Btn", ButtonId, IO.Path.GetFileName(FilePath), IO.File.ReadAllBytes(FilePath), UserInitials)
        End Sub

    End Class

    ''' <summary>Accounting systems, internal book SistemaContable (Clave, Nombre, IdBalanceGeneral, IdBookPolizas).</summary>
    Public Class CLS_AccountingSystemBAL

        Public Const BookName As String = "SistemaContable"
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>The accounting system with this id (NUM_DOC), or Nothing.</summary>
        Public Function GetEntityObjects(Id As Integer) As CLS_AccountingSystemInfo
            ' Matches NUM_DOC = Id through BookDocuments.First, which also requires NUM_DOC > 0,
            ' so an Id of 0 or below never finds a row.
            Dim row = eBOOK.DataLayer.BookDocuments.First(ConnectionString, BookName, "NUM_DOC", Id)
            If row Is Nothing Then Return Nothing
            Return New CLS_AccountingSystemInfo With {.Id = Db.ToInt(row("NUM_DOC")), .Clave = Db.ToStr(row("Clave")).Trim(), .Nombre = Db.ToStr(row("Nombre")).Trim(),
                .IdBalanceGeneral = Db.ToInt(row("IdBalanceGeneral")), .IdBookPolizas = Db.ToInt(row("IdBookPolizas"))}
        End Function

    End Class

End Namespace
