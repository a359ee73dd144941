Imports System.Data.SqlClient
Imports System.IO
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.Classes
Imports LORVAVEX.PROCNASA.Clases
Imports LORVAVEX.PROCNASA.DataAccess
Imports Xunit

''' <summary>
''' SqlHelper, CHKConnections, the settings file and the users table, against the SQL Server
''' stand-in found through CANCELANET_SQL_PORT / CANCELANET_SQL_USER / CANCELANET_SQL_PASSWORD.
''' One class, so the tests (which share GLOBAL.CONFIG) run one after another.
''' </summary>
Public Class DataAccessTests

    ''' <summary>
    ''' SQL Server takes "host,port" as its data source form, so the port comes from the environment
    ''' after a comma.
    ''' </summary>
    Private Shared ReadOnly Server As String = "127.0.0.1," & Environment.GetEnvironmentVariable("CANCELANET_SQL_PORT")
    Private Shared ReadOnly User As String = Environment.GetEnvironmentVariable("CANCELANET_SQL_USER")
    Private Shared ReadOnly Pwd As String = Environment.GetEnvironmentVariable("CANCELANET_SQL_PASSWORD")

    ''' <summary>Writes folder\Lorvavex.ini for the stand-in and loads it into GLOBAL.CONFIG.</summary>
    Private Shared Function ReadConfig(Optional extraLines As String() = Nothing) As CLS_Config99
        Dim folder = Path.Combine(Path.GetTempPath(), "procnasa-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim lines As New List(Of String) From {
            "# settings of the test project",
            "Server=" & Server, "Username=" & User, "Password=" & Pwd,
            "DbSystem=ProcnasaSystem", "DbEstuder=ProcnasaEstuder", "DbPass=ProcnasaPassword",
            "ProjectName=Pruebas", "ProjectCode=7", "LicenseSerial=AAAA-BBBB", "LicenseObjectId=42"}
        ' Extra lines come after the defaults; the users test depends on a repeated DbPass taking
        ' effect.
        If extraLines IsNot Nothing Then lines.AddRange(extraLines)
        File.WriteAllLines(Path.Combine(folder, "Lorvavex.ini"), lines)
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex", folder)
        [GLOBAL].CONFIG.Read()
        Return [GLOBAL].CONFIG
    End Function

    Private Shared Function NewTable(cs As String) As String
        ' A letter followed by 12 hex characters gives each test its own valid table name, so runs
        ' do not collide.
        Dim name = "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
        SqlHelper.ExecuteNonQuery($"CREATE TABLE {name} (Id int, Nombre nvarchar(50))", cs)
        Return name
    End Function

    <Fact>
    Public Sub ReadBuildsTheThreeConnectionStringsFromTheSettingsFile()
        ' ServerPassword moves only the password connection to another server; its catalog still
        ' comes from DbPass and its user from Username.
        Dim config = ReadConfig({"ServerPassword=127.0.0.1,1"})

        Dim sys As New SqlConnectionStringBuilder(config.SystemConnectionString)
        Dim est As New SqlConnectionStringBuilder(config.EstuderConnectionString)
        Dim pass As New SqlConnectionStringBuilder(config.PassConnectionString)
        Assert.Equal({Server, "ProcnasaSystem", User, Pwd}, {sys.DataSource, sys.InitialCatalog, sys.UserID, sys.Password})
        Assert.Equal({Server, "ProcnasaEstuder"}, {est.DataSource, est.InitialCatalog})
        Assert.Equal({"127.0.0.1,1", "ProcnasaPassword", User}, {pass.DataSource, pass.InitialCatalog, pass.UserID})
        ' CONN_STRING_SIST must equal the Estuder string and CONN_STRING_BOOK the System string.
        Assert.Equal(config.EstuderConnectionString, config.CONN_STRING_SIST)
        Assert.Equal(config.SystemConnectionString, config.CONN_STRING_BOOK)
        Assert.Equal({"Pruebas", "7", "AAAA-BBBB", "42"}, {config.ProjectName, config.ProjectCode, config.LicenseSerial, config.LicenseObjectId})
    End Sub

    <Fact>
    Public Sub ReadOfAMissingSettingsFileNamesTheFile()
        ' The folder does not exist, so Read must fail, and its message must name the missing
        ' Lorvavex.ini.
        Dim ex = Assert.Throws(Of FileNotFoundException)(Sub() Call New CLS_Config99("Lorvavex", Path.GetTempPath() & Guid.NewGuid().ToString("N")).Read())
        Assert.Contains("Lorvavex.ini", ex.Message)
    End Sub

    <Fact>
    Public Sub StatementRowsComeBackAsDataTableAndNonQueryCountsTouchedRows()
        Dim cs = ReadConfig().SystemConnectionString
        Dim table = NewTable(cs)
        SqlHelper.ExecuteNonQuery($"INSERT INTO {table} (Id, Nombre) VALUES (1, 'uno'), (2, 'dos'), (3, 'tres')", cs)

        ' The WHERE clause matches Ids 2 and 3, so the affected-row count returned is 2.
        Assert.Equal(2, SqlHelper.ExecuteNonQuery($"UPDATE {table} SET Nombre = 'x' WHERE Id >= 2", cs))
        Dim rows = SqlHelper.ExecuteDatatable($"SELECT Id, Nombre FROM {table} ORDER BY Id", cs)
        Assert.Equal({"uno", "x", "x"}, rows.AsEnumerable().Select(Function(r) CStr(r("Nombre"))).ToArray())
        Assert.Equal(3, CInt(SqlHelper.ExecuteScalar($"SELECT COUNT(*) FROM {table}", cs)))
    End Sub

    <Fact>
    Public Sub StoredProcedureWithParametersReturnsItsRows()
        Dim cs = ReadConfig().SystemConnectionString
        Dim table = NewTable(cs)
        SqlHelper.ExecuteNonQuery($"INSERT INTO {table} (Id, Nombre) VALUES (1, 'uno'), (2, 'dos'), (3, 'tres')", cs)
        Dim proc = "SP_" & table
        SqlHelper.ExecuteNonQuery($"CREATE PROCEDURE {proc} @DESDE int, @HASTA int AS SELECT Id, Nombre FROM {table} WHERE Id BETWEEN @DESDE AND @HASTA ORDER BY Id", cs)

        Assert.True(SqlHelper.StoreProcedureExists(proc))
        Assert.False(SqlHelper.StoreProcedureExists(proc & "X"))
        ' Parameter names carry the '@'; the range 2 to 3 gives Ids 2 and 3, in order.
        Dim rows = SqlHelper.GetTableFromStoredProcedure(proc, New Hashtable From {{"@DESDE", 2}, {"@HASTA", 3}}, cs)
        Assert.Equal({2, 3}, rows.AsEnumerable().Select(Function(r) CInt(r("Id"))).ToArray())
    End Sub

    <Fact>
    Public Sub WorkInsideCHKConnectionsIsUndoneByRollBackAndKeptByCommit()
        Dim cs = ReadConfig().SystemConnectionString
        Dim table = NewTable(cs)

        ' Both passes use the same table: the first insert is rolled back, leaving 0 rows; the
        ' second is committed, leaving 1, and each pass sees 1 row before closing.
        For Each commit In {False, True}
            Dim chk As New CLS_CHKConnections()
            chk.StartConnectionsAndTransactions()
            ' While this is set, the SqlHelper calls below run inside chk's transaction, which is
            ' why the count is 1 before closing and 0 after a rollback.
            SqlHelper.CHKConnections = chk
            SqlHelper.ExecuteNonQuery($"INSERT INTO {table} (Id, Nombre) VALUES (1, 'chk')", cs)
            Assert.Equal(1, CInt(SqlHelper.ExecuteScalar($"SELECT COUNT(*) FROM {table}", cs)))
            If commit Then chk.CloseWithCommit() Else chk.CloseWithRollBack()

            ' Closing either way must clear SqlHelper.CHKConnections and chk's connection.
            Assert.Null(SqlHelper.CHKConnections)
            Assert.Null(chk.ConnectionEbook)
            Assert.Equal(If(commit, 1, 0), CInt(SqlHelper.ExecuteScalar($"SELECT COUNT(*) FROM {table}", cs)))
        Next
    End Sub

    <Fact>
    Public Sub VerifyDatabaseConnectionIsFalseForAServerThatIsNotThere()
        Dim config = ReadConfig()
        Assert.True(SqlHelper.VerifyDatabaseConnection(config.SystemConnectionString))
        ' Nothing listens on port 1, and the 2-second connect timeout makes the false result
        ' arrive quickly.
        Assert.False(SqlHelper.VerifyDatabaseConnection(SqlHelper.BuildSQLConnectionString("127.0.0.1,1", User, Pwd, "ProcnasaSystem") & ";Connect Timeout=2"))
    End Sub

    <Fact>
    Public Sub BadStatementRaisesAnErrorThatNamesIt()
        Dim cs = ReadConfig().SystemConnectionString
        Dim sql = "SELECT Nada FROM TablaQueNoExiste_" & Guid.NewGuid().ToString("N")

        Dim ex = Assert.ThrowsAny(Of Exception)(Sub() SqlHelper.ExecuteDatatable(sql, cs))
        ' The error must quote the failing statement.
        Assert.Contains(sql, ex.Message)
    End Sub

    <Fact>
    Public Sub ExistUsuarioChecksLoginAndPasswordAgainstTheUsersTable()
        ' A new Password catalog, built by its schema script as shipped.
        Dim cs = ReadConfig({"DbPass=ProcnasaPassword" & Guid.NewGuid().ToString("N").Substring(0, 8)}).PassConnectionString
        ' Goes four folders up from the test output folder to the repository's sql folder.
        Dim script = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "sql", "Password.sql"))
        SqlHelper.ExecuteNonQuery(script, cs)
        Dim login = "u" & Guid.NewGuid().ToString("N").Substring(0, 10)
        Using connection As New SqlConnection(cs), cmd As New SqlCommand("INSERT INTO dbUsuarios (LOGINPW, PASSPW, INICPW, NOMBREPW) VALUES (@login, 'Secreto1', 'JPR', 'Juan Pérez')", connection)
            cmd.Parameters.AddWithValue("@login", login)
            connection.Open()
            cmd.ExecuteNonQuery()
        End Using

        Assert.True(CLS_USUARIO.ExistUsuario_(login, "Secreto1"))
        ' The password check is case-sensitive.
        Assert.False(CLS_USUARIO.ExistUsuario_(login, "secreto1"))
        Dim user = CLS_USUARIO.GetUsuaurioByLogin_(login)
        Assert.Equal({login, "Secreto1", "JPR"}, {user.Login, user.Password, user.Iniciales})
        ' An unknown login gives Nothing instead of an exception.
        Assert.Null(CLS_USUARIO.GetUsuaurioByLogin_(login & "x"))
    End Sub

End Class
