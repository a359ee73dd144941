Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports LORVAVEX.PROCNASA
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A DalneRa project as the program finds one: fresh System/eBook (sql/eBook.sql + sql/DalneRa.sql)
''' and Password catalogs on the SQL Server stand-in (CANCELANET_SQL_PORT / _USER / _PASSWORD), the
''' settings file Lorvavex.ini in a folder of its own and a logged-in user.
''' </summary>
Public Class Project

    Public Const Plantilla As String = "1"
    Public ReadOnly Folder As String
    Private ReadOnly messages As New List(Of String)

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "dalnera-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Folder)
        Dim suffix As String = Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim ebook = NewCatalog("DrBook" & suffix, "eBook.sql", "DalneRa.sql")
        Dim pass = NewCatalog("DrPass" & suffix, "Password.sql")
        File.WriteAllLines(Path.Combine(Folder, "Lorvavex.ini"), {
            "Server=127.0.0.1," & Environment.GetEnvironmentVariable("CANCELANET_SQL_PORT"),
            "Username=" & Environment.GetEnvironmentVariable("CANCELANET_SQL_USER"),
            "Password=" & Environment.GetEnvironmentVariable("CANCELANET_SQL_PASSWORD"),
            "DbSystem=" & ebook, "DbEstuder=" & ebook, "DbPass=" & pass, "ProjectName=DalneRa", "ProjectCode=1", "LicenseCode=0"})
        [GLOBAL].CONFIG = New CLS_Config99("Lorvavex", Folder)
        [GLOBAL].CONFIG.Read()
        Execute(pass, "INSERT INTO dbUsuarios (LOGINPW, PASSPW, INICPW, NOMBREPW) VALUES ('dalnera', 'clave', 'PRU', 'Usuario de pruebas')")
        [GLOBAL].gUsuario = Classes.CLS_USUARIO.GetUsuaurioByLogin_("dalnera")
    End Sub

    ''' <summary>
    ''' Registers a company's financial book (real R, plan P or history H) for a two-digit year
    ''' under the name DalneRa builds, with rows (cuenta, depto, sal00, ene, feb, mar).
    ''' </summary>
    Public Function AddFinancialBook(tipo As String, empresa As String, anio As String, ParamArray rows As Object()()) As Integer
        Dim name = Plantilla & tipo & "   " & empresa & anio
        Dim table = "LF_" & tipo & empresa & anio
        Dim id = CInt(Scalar("SELECT MAX(CVE_BLOQ) + 1 FROM dbCONF_BLOQ"))
        Execute(Sql, "CREATE TABLE " & table & " (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, " &
                "FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, ACTUALIZADO int NULL, " &
                "NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL, anio nvarchar(30) NULL, tipoinf nvarchar(30) NULL, cuenta nvarchar(30) NULL, " &
                "depto nvarchar(30) NULL, sucursal nvarchar(30) NULL, cuentadepto nvarchar(30) NULL, nombremes nvarchar(20) NULL, " &
                String.Join(", ", "sal00 t00 tmes tacu tmesant ene feb mar abr may jun jul ago sep oct nov dic".Split(" "c).Concat(Enumerable.Range(1, 12).Select(Function(m) "TendMovtosMes" & m.ToString("00"))).Select(Function(c) c & " float NULL")) & ")")
        Execute(Sql, "INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, FOL_ACT, FOL_INI, ESTATUS) VALUES (@p0, @p1, 1, 1, 'A')", id, name)
        Execute(Sql, "INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (@p0, @p1, '')", id, table)
        For Each r In rows
            Execute(Sql, "INSERT INTO " & table & " (CVE_BLOQ, NUM_DOC, anio, tipoinf, cuenta, depto, sucursal, cuentadepto, sal00, ene, feb, mar) " &
                    "VALUES (@p0, 1, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10)", id, anio, tipo, r(0), r(1), empresa, CStr(r(0)) & CStr(r(1)), r(2), r(3), r(4), r(5))
        Next
        Return id
    End Function

    ''' <summary>The formulas of one month (cvemes 01..12) in the month book: t00 = sal00, tmes = the month, tacu = the sum so far.</summary>
    Public Sub AddMonthFormulas(month As Integer)
        Dim names = {"ene", "feb", "mar", "abr", "may", "jun", "jul", "ago", "sep", "oct", "nov", "dic"}
        Dim upper = {"ENERO", "FEBRERO", "MARZO", "ABRIL", "MAYO", "JUNIO", "JULIO", "AGOSTO", "SEPTIEMBRE", "OCTUBRE", "NOVIEMBRE", "DICIEMBRE"}
        Execute(Sql, "INSERT INTO CAT_MESES_FORMULAS (CVE_BLOQ, NUM_DOC, cvemes, nombremes, t00, tmes, tacu, tmesant, tnombremes) VALUES (9002, @p0, @p1, @p2, 't00 = sal00', @p3, @p4, @p5, @p6)",
                month, month.ToString("00"), upper(month - 1), "tmes = " & names(month - 1), "tacu = " & String.Join("+", names.Take(month)),
                "tmesant = " & If(month > 1, names(month - 2), "sal00"), "nombremes = ''" & upper(month - 1) & "''")
    End Sub

    Public ReadOnly Property Sql As String
        Get
            Return [GLOBAL].CONFIG.SystemConnectionString
        End Get
    End Property

    ''' <summary>
    ''' Runs a piece of DalneRa's code on this thread; any message box it opens is closed at once and
    ''' its text collected (Mono's message box keeps it in msgbox_text), so no dialog can block the test. Returns the texts.
    ''' </summary>
    Public Function Run(action As Action) As List(Of String)
        messages.Clear()
        Using timer As New Timer With {.Interval = 200}
            AddHandler timer.Tick, Sub()
                                       For Each f In Application.OpenForms.Cast(Of Form)().ToList()
                                           If f.GetType().Name.Contains("MessageBox") Then
                                               Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                               messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                                               f.Close()
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
            Application.DoEvents()
        End Using
        Return New List(Of String)(messages)
    End Function

    ''' <summary>DalneRa's session module (Functions) is internal to the program: its entry points are reached by name.</summary>
    Public Shared Sub CallFunctions(name As String, ParamArray args As Object())
        Type.GetType("DalneRa.Functions, DalneRa").GetMethod(name, BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, args)
    End Sub

    Public Shared Function Control(Of T As Control)(form As Form, name As String) As T
        Return DirectCast(form.Controls.Find(name, True)(0), T)
    End Function

    Public Function Query(sqlText As String, ParamArray args As Object()) As DataTable
        Using connection As New SqlConnection(Sql), command As New SqlCommand(sqlText, connection)
            AddParameters(command, args)
            connection.Open()
            Dim table As New DataTable()
            table.Load(command.ExecuteReader())
            Return table
        End Using
    End Function

    Public Function Scalar(sqlText As String, ParamArray args As Object()) As Object
        Return Query(sqlText, args).Rows(0)(0)
    End Function

    Public Shared Sub Execute(connectionString As String, sqlText As String, ParamArray args As Object())
        If Not connectionString.Contains("=") Then connectionString = CatalogConnection(connectionString)
        Using connection As New SqlConnection(connectionString), command As New SqlCommand(sqlText, connection)
            AddParameters(command, args)
            connection.Open()
            command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Sub AddParameters(command As SqlCommand, args As Object())
        For i = 0 To args.Length - 1
            command.Parameters.AddWithValue("@p" & i, If(args(i), DBNull.Value))
        Next
    End Sub

    Private Shared Function CatalogConnection(name As String) As String
        Return New SqlConnectionStringBuilder With {
            .DataSource = "127.0.0.1," & Environment.GetEnvironmentVariable("CANCELANET_SQL_PORT"), .InitialCatalog = name,
            .UserID = Environment.GetEnvironmentVariable("CANCELANET_SQL_USER"), .Password = Environment.GetEnvironmentVariable("CANCELANET_SQL_PASSWORD")}.ConnectionString
    End Function

    Private Shared Function NewCatalog(name As String, ParamArray scripts As String()) As String
        For Each script In scripts
            Execute(name, File.ReadAllText(Path.Combine(RepositoryRoot(), "sql", script)))
        Next
        Return name
    End Function

    Private Shared Function RepositoryRoot() As String
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While dir IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(dir.FullName, "sql"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

End Class
