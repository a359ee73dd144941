Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Common.DataLayer

    ''' <summary>
    ''' Parameterised statements for the book layer. While the table check (CHK) holds its
    ''' connections open (SqlHelper.CHKConnections), a statement for one of the project's three
    ''' catalogs runs on that catalog's connection and inside its transaction, like SqlHelper does.
    ''' </summary>
    Friend Module Db

        ''' <summary>
        ''' Picks the connection a statement runs on. If SqlHelper.CHKConnections is set and the
        ''' string exactly equals one of the three configured catalog strings whose CHK connection
        ''' exists, it returns that connection and its transaction with owned=False. Otherwise it
        ''' opens a new connection with no transaction and sets owned=True.
        ''' </summary>
        Private Function Open(connectionString As String, ByRef transaction As SqlTransaction, ByRef owned As Boolean) As SqlConnection
            Dim chk = SqlHelper.CHKConnections
            If chk IsNot Nothing AndAlso Not String.IsNullOrEmpty(connectionString) Then
                Dim cfg = PROCNASA.GLOBAL.CONFIG
                ' Matching is plain string equality. A string that names the same catalog with
                ' other spacing or key order gets its own connection. If two configured strings
                ' are equal, the System/eBook branch wins because it is tested first.
                If connectionString = cfg.SystemConnectionString AndAlso chk.ConnectionEbook IsNot Nothing Then
                    transaction = chk.TransactionEbook : owned = False : Return chk.ConnectionEbook
                ElseIf connectionString = cfg.EstuderConnectionString AndAlso chk.ConnectionEstuder IsNot Nothing Then
                    transaction = chk.TransactionEstuder : owned = False : Return chk.ConnectionEstuder
                ElseIf connectionString = cfg.PassConnectionString AndAlso chk.ConnectionPassword IsNot Nothing Then
                    transaction = chk.TransactionPassword : owned = False : Return chk.ConnectionPassword
                End If
            End If
            ' Only a connection opened here is owned. Run disposes it; the CHK connections stay
            ' open for their owner.
            Dim connection As New SqlConnection(connectionString)
            connection.Open()
            transaction = Nothing : owned = True
            Return connection
        End Function

        ''' <summary>
        ''' Every public call in the module goes through here. It gets a connection from Open,
        ''' builds the command on it, adds the parameters and hands the command to work. The result
        ''' is returned while the connection is still open.
        ''' </summary>
        Private Function Run(Of T)(connectionString As String, sql As String, parameters As Object(), work As Func(Of SqlCommand, T)) As T
            Dim transaction As SqlTransaction = Nothing
            Dim owned As Boolean
            Dim connection = Open(connectionString, transaction, owned)
            Try
                ' The command is given the CHK transaction. SqlClient refuses a command on a
                ' connection with a pending local transaction unless the command is enlisted in
                ' it.
                Using cmd As New SqlCommand(sql, connection, transaction)
                    If parameters IsNot Nothing Then
                        ' Steps through name/value pairs. {"@id", 5, "@name", "x"} visits i = 0
                        ' and i = 2. An odd-length array reads one past the end and throws
                        ' IndexOutOfRangeException.
                        For i As Integer = 0 To parameters.Length - 1 Step 2
                            Dim value = parameters(i + 1)
                            ' A Nothing value is sent as DBNull.Value so the column receives SQL
                            ' NULL.
                            cmd.Parameters.AddWithValue(CStr(parameters(i)), If(value Is Nothing, DBNull.Value, value))
                        Next
                    End If
                    ' work runs inside the Try, so for Table the DataTable is fully filled before
                    ' an owned connection is disposed.
                    Return work(cmd)
                End Using
            Finally
                ' A shared CHK connection is neither closed nor committed here; its transaction
                ' stays with the check that opened it.
                If owned Then connection.Dispose()
            End Try
        End Function

        ''' <summary>Parameters are given as name, value pairs: "@id", 5, "@name", "x".</summary>
        Public Function Table(connectionString As String, sql As String, ParamArray parameters As Object()) As DataTable
            Return Run(connectionString, sql, parameters,
                       Function(cmd)
                           Dim result As New DataTable()
                           ' Fill leaves an already open connection open, which keeps the shared
                           ' CHK connection usable after the read.
                           Using adapter As New SqlDataAdapter(cmd)
                               adapter.Fill(result)
                           End Using
                           Return result
                       End Function)
        End Function

        Public Function NonQuery(connectionString As String, sql As String, ParamArray parameters As Object()) As Integer
            ' Returns the affected row count reported by SQL Server.
            Return Run(connectionString, sql, parameters, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        Public Function Scalar(connectionString As String, sql As String, ParamArray parameters As Object()) As Object
            ' ExecuteScalar gives Nothing when there is no row and DBNull when the first column is
            ' NULL. Both come out as Nothing, so SELECT MAX(ID) on an empty table yields Nothing,
            ' and ToInt turns that into 0.
            Dim value = Run(connectionString, sql, parameters, Function(cmd) cmd.ExecuteScalar())
            If IsDBNull(value) Then Return Nothing
            Return value
        End Function

        ''' <summary>The project's System/eBook catalog, used when an object got no connection string.</summary>
        Public Function SystemCs(connectionString As String) As String
            ' Nothing and the empty string both fall back to the configured System catalog.
            If String.IsNullOrEmpty(connectionString) Then Return PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Return connectionString
        End Function

        Public Function EstuderCs(connectionString As String) As String
            ' Same fallback for the Estuder catalog. Every Estuder class runs its ConnectionString
            ' through this.
            If String.IsNullOrEmpty(connectionString) Then Return PROCNASA.GLOBAL.CONFIG.EstuderConnectionString
            Return connectionString
        End Function

        ''' <summary>Login of the signed-in user, or an empty string before anyone signed in.</summary>
        Public Function CurrentUser() As String
            Dim user = PROCNASA.GLOBAL.gUsuario
            ' Either a missing user object or a user without a login yields an empty string rather
            ' than Nothing.
            If user Is Nothing OrElse user.Login Is Nothing Then Return String.Empty
            Return user.Login
        End Function

        ''' <summary>A table or column name in brackets, with any closing bracket doubled.</summary>
        Public Function Q(name As String) As String
            ' "a]b" becomes "[a]]b]". A Nothing name throws NullReferenceException.
            Return "[" & name.Replace("]", "]]") & "]"
        End Function

        Public Function ToInt(value As Object) As Integer
            If value Is Nothing OrElse IsDBNull(value) Then Return 0
            ' Nothing and DBNull give 0. Other values go through Convert.ToInt32, which throws on
            ' text that is not a number.
            Return Convert.ToInt32(value)
        End Function

        Public Function ToStr(value As Object) As String
            If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
            ' Nothing and DBNull give an empty string, so mapped entity strings are never Nothing.
            Return value.ToString()
        End Function

    End Module

End Namespace
