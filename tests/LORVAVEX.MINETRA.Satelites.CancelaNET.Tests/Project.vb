Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.PROCNASA
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A CancelaNET project as the program sets one up: fresh System/eBook, Estuder and Password
''' catalogs on the SQL Server stand-in (CANCELANET_SQL_PORT / _USER / _PASSWORD) with the base
''' tables of sql/*.sql, the settings file Lorvavex.ini (and MinetraCorp.ini) in a folder of its own
''' and a user. The SAT/PAC stand-in (stubs/SatPac) runs on CANCELANET_SATPAC_PORT when set, else on
''' a free port started here.
''' </summary>
Public Class Project
    Implements IDisposable

    ''' <summary>
    ''' Prepare inserts User and Password as the login row in dbUsuarios, and then loads
    ''' [GLOBAL].gUsuario by this same login, so the row must exist before that lookup.
    ''' </summary>
    Public Const User As String = "PRUEBAS"
    Public Const Password As String = "clave-pruebas"
    Public Const Rfc As String = "CNE010101AB1"

    ''' <summary>
    ''' A temp folder such as "cancelanet-3f9a0c1e", made from the first 8 hex digits of a GUID. It
    ''' holds Lorvavex.ini and MinetraCorp.ini, and the service's "satpac" data folder when the
    ''' service is started here; Activate makes it the working directory.
    ''' </summary>
    Public ReadOnly Folder As String
    Public ReadOnly SatPac As String
    ''' <summary>
    ''' Stays Nothing when CANCELANET_SATPAC_PORT names a running service, so Dispose only ever
    ''' kills a process this project started.
    ''' </summary>
    Private ReadOnly satPacProcess As Process

    Public Sub New()
        Me.New(1)
    End Sub

    ''' <summary>A project under its own code (ProjectCode of Lorvavex.ini, its Id in Projects.sys).</summary>
    Friend Sub New(code As Integer)
        Folder = Path.Combine(Path.GetTempPath(), "cancelanet-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Folder)
        ' With no port given, a free port is picked and satpac.py is started with its data under
        ' Folder, so each project gets its own service state.
        Dim port As String = Environment.GetEnvironmentVariable("CANCELANET_SATPAC_PORT")
        If String.IsNullOrEmpty(port) Then
            port = FreePort().ToString()
            satPacProcess = StartStub("SatPac", "satpac.py", $"--port {port} --data ""{Path.Combine(Folder, "satpac")}""")
        End If
        ' SatPac must be set before Prepare, because WaitFor and Activate build their URLs from
        ' it.
        SatPac = "http://127.0.0.1:" & port
        ' The caller never receives a half-built object, so a failure in Prepare kills the started
        ' process here before the exception is rethrown.
        Try
            Prepare(code)
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub Prepare(code As Integer)
        ' Blocks until the service answers on /admin/log, so later calls do not hit a port that is
        ' still closing or opening.
        WaitFor(SatPac & "/admin/log")

        ' One suffix is shared by the three catalogs, e.g. CnBook3f9a0c1e, CnEstuder3f9a0c1e and
        ' CnPass3f9a0c1e, so one project's catalogs match and differ from those of other projects
        ' on the same server.
        Dim suffix As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ebook = NewCatalog("CnBook" & suffix, "eBook.sql")
        Dim estuder = NewCatalog("CnEstuder" & suffix, "Estuder.sql")
        Dim pass = NewCatalog("CnPass" & suffix, "Password.sql")
        Dim server = "127.0.0.1," & Environment.GetEnvironmentVariable("CANCELANET_SQL_PORT")
        File.WriteAllLines(Path.Combine(Folder, "Lorvavex.ini"), {
            "Server=" & server, "Username=" & Environment.GetEnvironmentVariable("CANCELANET_SQL_USER"),
            "Password=" & Environment.GetEnvironmentVariable("CANCELANET_SQL_PASSWORD"),
            "DbSystem=" & ebook, "DbEstuder=" & estuder, "DbPass=" & pass, "ProjectName=Pruebas", "ProjectCode=" & code})
        File.WriteAllLines(Path.Combine(Folder, "MinetraCorp.ini"), {"Server=", "DbMinetraDataBase="})
        ' Must run before the inserts below, because they take their connection strings from the
        ' [GLOBAL].CONFIG that Activate builds from the ini just written.
        Activate()
        ' Execute binds the trailing arguments in order as @p0 and @p1.
        Execute([GLOBAL].CONFIG.PassConnectionString, "INSERT INTO dbUsuarios (LOGINPW, PASSPW, INICPW, NOMBREPW) VALUES (@p0, @p1, 'PRU', 'Usuario de pruebas')", User, Password)
        [GLOBAL].gUsuario = LORVAVEX.PROCNASA.Classes.CLS_USUARIO.GetUsuaurioByLogin_(User)
        ' Mail goes to the loopback SMTP sink (CANCELANET_SMTP_PORT).
        Execute([GLOBAL].CONFIG.EstuderConnectionString, "INSERT INTO dbCONFIG99 (ClientName, SmtpServer, SmtpPort, SmtpLogin, SmtpPass, SmtpSSL, AdministratorEmail, LicenseSerial) " &
                "VALUES ('Pruebas', '127.0.0.1', @p0, 'cancelanet', 'clave', 0, 'admin@correo.example', '')", CInt(Val(Environment.GetEnvironmentVariable("CANCELANET_SMTP_PORT"))))
    End Sub

    ''' <summary>Makes this the current project: settings read as the program reads them, culture, working folder, stand-in addresses.</summary>
    Public Sub Activate()
        ' The program runs with the Mexican culture (dates dd/MM/yyyy).
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-MX")
        ' A new CLS_Config99 replaces whatever project was activated before in this process; Read
        ' must run before any connection string is used.
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex", Folder)
        [GLOBAL].CONFIG.Read()
        [GLOBAL].CONFIG.CLAVE_SISTEMA = "CancelaNET"
        ' Relative paths the program opens resolve inside this project's folder.
        Environment.CurrentDirectory = Folder
        ' The production and test PAC URLs both point at the same /pac endpoint, so the
        ' CFDIEnProduccion setting does not change where calls go.
        Environment.SetEnvironmentVariable("SatCfdiStatusUrl", SatPac & "/ConsultaCFDIService.svc")
        Environment.SetEnvironmentVariable("PacServiceUrl", SatPac & "/pac")
        Environment.SetEnvironmentVariable("PacTestServiceUrl", SatPac & "/pac")
        ' Cleared so that a general configuration held from an earlier project is not reused.
        LORVAVEX.MINETRA.Satelites.Facturak.MOD_General.gGeneralConfig = Nothing
    End Sub

    Public ReadOnly Property Book As String
        Get
            ' Follows whichever project was activated last, not necessarily this instance.
            Return [GLOBAL].CONFIG.SystemConnectionString
        End Get
    End Property

    ''' <summary>The single document of a configuration book, replaced by the values given.</summary>
    Public Sub SetDocument(bookName As String, ParamArray values As Object())
        ' Empties the book's header table, whose name CLS_MAESTRA looks up, so that exactly one
        ' document remains after the insert.
        Execute(Book, "DELETE FROM [" & New CLS_MAESTRA With {.ConnectionString = Book}.GetHeaderTableName(bookName) & "]")
        Dim fields As New List(Of CLS_FieldValues)
        ' values alternates field name and value. With 5 items the loop runs i=0 and i=2, giving
        ' pairs (0,1) and (2,3); the odd last item is ignored.
        For i = 0 To values.Length - 2 Step 2
            fields.Add(New CLS_FieldValues(CStr(values(i)), values(i + 1)))
        Next
        Functions.InsertinBook(bookName, fields, Nothing, Book)
    End Sub

    Public Function Query(sql As String, ParamArray args As Object()) As DataTable
        Using connection As New SqlConnection(Book), command As New SqlCommand(sql, connection)
            For i = 0 To args.Length - 1
                command.Parameters.AddWithValue("@p" & i, args(i))
            Next
            connection.Open()
            Dim table As New DataTable()
            table.Load(command.ExecuteReader())
            Return table
        End Using
    End Function

    ''' <summary>A CFDI the SAT stand-in knows (status Vigente).</summary>
    Public Sub AddCfdi(uuid As String, emisor As String, receptor As String, total As Double, esCancelable As String)
        Using client As New WebClient() With {.Encoding = Encoding.UTF8}
            ' Formatting with the invariant culture writes 1160.5 as "1160.5"; the es-MX culture
            ' set by Activate would write "1160,5" and break the JSON number.
            client.UploadString(SatPac & "/admin/cfdi", String.Format(Globalization.CultureInfo.InvariantCulture,
                "{{""uuid"":""{0}"",""rfcEmisor"":""{1}"",""rfcReceptor"":""{2}"",""total"":{3},""esCancelable"":""{4}""}}", uuid, emisor, receptor, total, esCancelable))
        End Using
    End Sub

    Public Function PacLog() As String
        Using client As New WebClient() With {.Encoding = Encoding.UTF8}
            Return client.DownloadString(SatPac & "/admin/log")
        End Using
    End Function

    ''' <summary>Starts a python3 stand-in of stubs/ and returns its process.</summary>
    Public Shared Function StartStub(folder As String, script As String, args As String) As Process
        Dim scriptPath = Path.Combine(RepositoryRoot(), "stubs", folder, script)
        ' UseShellExecute False starts python3 straight from PATH; the script path is quoted so
        ' folders with spaces still work.
        Return Process.Start(New ProcessStartInfo("python3", $"""{scriptPath}"" {args}") With {.UseShellExecute = False})
    End Function

    Public Shared Function FreePort() As Integer
        ' Port 0 makes the OS pick a free port; the listener is stopped at once so the stub can
        ' bind that port.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Up to 100 tries with 100 ms pauses, about 10 seconds. After the last try it returns without
    ''' error.
    ''' </summary>
    Public Shared Sub WaitFor(url As String)
        For i = 1 To 100
            Try
                Using client As New WebClient()
                    client.DownloadString(url)
                End Using
                Return
            Catch ex As WebException When ex.Response IsNot Nothing
                Return
            Catch ex As WebException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Private Shared Function RepositoryRoot() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test binaries' folder to the first ancestor that has a "sql" folder.
        While dir IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(dir.FullName, "sql"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

    Private Shared Function NewCatalog(name As String, script As String) As String
        Dim cs As New SqlConnectionStringBuilder With {
            .DataSource = "127.0.0.1," & Environment.GetEnvironmentVariable("CANCELANET_SQL_PORT"), .InitialCatalog = name,
            .UserID = Environment.GetEnvironmentVariable("CANCELANET_SQL_USER"), .Password = Environment.GetEnvironmentVariable("CANCELANET_SQL_PASSWORD")}
        ' GO is a batch separator that SqlCommand cannot run. The split is on lines holding only
        ' GO, in any case; Multiline makes ^ and $ match at each line.
        For Each batch In Text.RegularExpressions.Regex.Split(File.ReadAllText(Path.Combine(RepositoryRoot(), "sql", script)), "^\s*GO\s*$",
                                                           Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
            ' Blank pieces, e.g. after a trailing GO, are skipped.
            If batch.Trim() <> "" Then Execute(cs.ConnectionString, batch)
        Next
        Return name
    End Function

    Private Shared Sub Execute(connectionString As String, sql As String, ParamArray args As Object())
        Using connection As New SqlConnection(connectionString), command As New SqlCommand(sql, connection)
            For i = 0 To args.Length - 1
                command.Parameters.AddWithValue("@p" & i, args(i))
            Next
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only a process started by this instance and still running is killed.
        If satPacProcess IsNot Nothing AndAlso Not satPacProcess.HasExited Then satPacProcess.Kill()
    End Sub

End Class
