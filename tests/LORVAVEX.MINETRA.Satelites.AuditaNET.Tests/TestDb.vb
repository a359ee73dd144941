Imports System.Data.SqlClient
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.PROCNASA
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One fresh catalog on the SQL Server stand-in (CANCELANET_SQL_PORT / _USER / _PASSWORD) with
''' the eBook base tables of sql/eBook.sql, made the project's connection (GLOBAL.CONFIG) for
''' every test of this assembly.
''' </summary>
Public Module TestDb

    ''' <summary>
    ''' This stays Nothing until ConnectionString is first read. After that it holds the base
    ''' catalog for the rest of the run.
    ''' </summary>
    Private m_ConnectionString As String

    Public ReadOnly Property ConnectionString As String
        Get
            ' The schema script runs before the string is cached. If the script throws, the cache
            ' stays Nothing, and the next read tries again with a new random catalog name.
            If m_ConnectionString Is Nothing Then
                Dim builder As New SqlConnectionStringBuilder With {
                    .DataSource = "127.0.0.1," & Environment.GetEnvironmentVariable("CANCELANET_SQL_PORT"),
                    .InitialCatalog = "AuditaTests" & Guid.NewGuid().ToString("N").Substring(0, 8),
                    .UserID = Environment.GetEnvironmentVariable("CANCELANET_SQL_USER"),
                    .Password = Environment.GetEnvironmentVariable("CANCELANET_SQL_PASSWORD")}
                Dim cs As String = builder.ConnectionString
                Execute(File.ReadAllText(Path.Combine(RepositoryRoot(), "sql", "eBook.sql")), cs)
                m_ConnectionString = cs
            End If
            ' These assignments run on every read, not only the first. Reading ConnectionString
            ' therefore points the global config and user back at the base catalog after
            ' ShippedCatalog or another property has redirected them.
            [GLOBAL].CONFIG.SystemConnectionString = m_ConnectionString
            [GLOBAL].CONFIG.CONN_STRING_BOOK = m_ConnectionString
            [GLOBAL].gUsuario = New Classes.CLS_USUARIO With {.Login = "PRUEBAS"}
            Return m_ConnectionString
        End Get
    End Property

    Private m_EstuderConnectionString As String

    ''' <summary>A fresh Estuder catalog (sql/Estuder.sql) made GLOBAL.CONFIG's Estuder connection.</summary>
    Public ReadOnly Property EstuderConnectionString As String
        Get
            If m_EstuderConnectionString Is Nothing Then
                ' This starts from ConnectionString, so it also resets the global config to the
                ' base catalog first. It keeps the same server and credentials and changes only
                ' the catalog name.
                Dim builder As New SqlConnectionStringBuilder(ConnectionString)
                builder.InitialCatalog = "AuditaEstuder" & Guid.NewGuid().ToString("N").Substring(0, 8)
                Execute(File.ReadAllText(Path.Combine(RepositoryRoot(), "sql", "Estuder.sql")), builder.ConnectionString)
                m_EstuderConnectionString = builder.ConnectionString
            End If
            ' This also runs on every read, so the Estuder connection is restored each time the
            ' property is used.
            [GLOBAL].CONFIG.EstuderConnectionString = m_EstuderConnectionString
            [GLOBAL].CONFIG.CONN_STRING_SIST = m_EstuderConnectionString
            Return m_EstuderConnectionString
        End Get
    End Property

    ''' <summary>A fresh catalog made only from the given scripts of sql/, made GLOBAL.CONFIG's System connection.</summary>
    Public Function ShippedCatalog(ParamArray scripts As String()) As String
        ' Nothing is cached here, so every call makes a new catalog. The base catalog is no longer
        ' the system connection until ConnectionString is read again.
        Dim builder As New SqlConnectionStringBuilder(ConnectionString)
        builder.InitialCatalog = "AuditaShipped" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Scripts run in the order given, each on its own connection. With no scripts, only the
        ' name is made and the global config is still redirected.
        For Each script In scripts
            Execute(File.ReadAllText(Path.Combine(RepositoryRoot(), "sql", script)), builder.ConnectionString)
        Next
        [GLOBAL].CONFIG.SystemConnectionString = builder.ConnectionString
        [GLOBAL].CONFIG.CONN_STRING_BOOK = builder.ConnectionString
        Return builder.ConnectionString
    End Function

    Private Function RepositoryRoot() As String
        ' This climbs from the test binaries' folder to the first ancestor that holds a "sql"
        ' folder. If no ancestor has one, dir ends as Nothing and FullName throws.
        Dim dir As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        While dir IsNot Nothing AndAlso Not Directory.Exists(Path.Combine(dir.FullName, "sql"))
            dir = dir.Parent
        End While
        Return dir.FullName
    End Function

    ''' <summary>Runs a script, batch by batch (batches end at a line "GO").</summary>
    Public Sub Execute(script As String, Optional cs As String = Nothing)
        ' When cs is Nothing, reading ConnectionString can first create the base catalog. All
        ' batches share one open connection, so session settings carry from one batch to the next.
        Using conn As New SqlConnection(If(cs, ConnectionString))
            conn.Open()
            ' Multiline lets ^ and $ match at each line, so only a line holding nothing but GO
            ' (any case, with surrounding blanks) splits the script. Empty pieces, such as the one
            ' after a trailing GO, are skipped.
            For Each batch In Text.RegularExpressions.Regex.Split(script, "^\s*GO\s*$", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
                If batch.Trim() <> "" Then
                    Using cmd As New SqlCommand(batch, conn)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Next
        End Using
    End Sub

    ''' <summary>Creates (or completes) a book's tables the way the table check does.</summary>
    Public Sub CreateBook(book As CLS_BookStructure)
        ' This read is done only for its side effect. It makes sure the base catalog exists and
        ' that the global config points at it before CLS_Book uses it.
        Dim unused = ConnectionString
        Call New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Book().CreateBook(book)
    End Sub

End Module
