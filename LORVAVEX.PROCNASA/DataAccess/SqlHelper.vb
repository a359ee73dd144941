Imports System.Data.SqlClient

Namespace DataAccess

    ''' <summary>
    ''' The single door to SQL Server for the whole suite. Every call opens its own connection from
    ''' the connection string it gets, except while CHKConnections is set: then a call whose
    ''' connection string is one of those CHKConnections opened runs on that connection, inside its
    ''' transaction, so the table check commits or rolls back as one unit.
    ''' A failing statement raises an exception whose message carries the server's message and the
    ''' statement.
    ''' </summary>
    Public Class SqlHelper

        ''' <summary>Open connections and transactions of a table check (CHK); Nothing otherwise.</summary>
        Public Shared Property CHKConnections As Clases.CLS_CHKConnections

        ''' <summary>
        ''' SQL login when a user is given, Windows login otherwise; an empty server gives an empty
        ''' string (no connection configured).
        ''' </summary>
        Public Shared Function BuildSQLConnectionString(server As String, user As String, password As String, database As String) As String
            If String.IsNullOrWhiteSpace(server) Then Return String.Empty
            Dim builder As New SqlConnectionStringBuilder()
            builder.DataSource = server.Trim()
            If Not String.IsNullOrWhiteSpace(database) Then builder.InitialCatalog = database.Trim()
            If String.IsNullOrWhiteSpace(user) Then
                builder.IntegratedSecurity = True
            Else
                builder.UserID = user.Trim()
                builder.Password = If(password, String.Empty)
            End If
            Return builder.ConnectionString
        End Function

        Public Shared Function ExecuteDatatable(commandText As String, connectionString As String) As DataTable
            Return Execute(connectionString, CommandType.Text, commandText, Nothing,
                           Function(cmd)
                               Dim table As New DataTable()
                               Using adapter As New SqlDataAdapter(cmd)
                                   adapter.Fill(table)
                               End Using
                               Return table
                           End Function)
        End Function

        ''' <summary>Returns the number of rows the statement touched.</summary>
        Public Shared Function ExecuteNonQuery(commandText As String, connectionString As String) As Integer
            Return Execute(connectionString, CommandType.Text, commandText, Nothing, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        ''' <summary>First column of the first row, Nothing when there is no row.</summary>
        Public Shared Function ExecuteScalar(commandText As String, connectionString As String) As Object
            Return Execute(connectionString, CommandType.Text, commandText, Nothing, Function(cmd) cmd.ExecuteScalar())
        End Function

        ''' <summary>First column of the first row as T; Nothing (default of T) for no row or NULL.</summary>
        Public Shared Function ExecuteScalar(Of T)(connectionString As String, commandType As CommandType, commandText As String) As T
            Dim value As Object = Execute(connectionString, commandType, commandText, Nothing, Function(cmd) cmd.ExecuteScalar())
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Return CType(value, T)
        End Function

        ''' <summary>Runs a stored procedure; the Hashtable maps parameter names ("@MES") to values.</summary>
        Public Shared Function GetTableFromStoredProcedure(procedureName As String, parameters As Hashtable, connectionString As String) As DataTable
            Return Execute(connectionString, CommandType.StoredProcedure, procedureName, parameters,
                           Function(cmd)
                               Dim table As New DataTable()
                               Using adapter As New SqlDataAdapter(cmd)
                                   adapter.Fill(table)
                               End Using
                               Return table
                           End Function)
        End Function

        ''' <summary>Whether the stored procedure exists in the System (eBook) catalog of CONFIG.</summary>
        Public Shared Function StoreProcedureExists(procedureName As String) As Boolean
            Dim parameters As New Hashtable From {{"@name", procedureName}}
            Dim count As Object = Execute([GLOBAL].CONFIG.SystemConnectionString, CommandType.Text,
                                          "SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_NAME = @name", parameters,
                                          Function(cmd) cmd.ExecuteScalar())
            Return Convert.ToInt32(count) > 0
        End Function

        ''' <summary>True when a connection can be opened with the string; False on any failure.</summary>
        Public Shared Function VerifyDatabaseConnection(connectionString As String) As Boolean
            Try
                Using connection As New SqlConnection(connectionString)
                    connection.Open()
                    Return True
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Shared Function Execute(Of TResult)(connectionString As String, commandType As CommandType, commandText As String,
                                                    parameters As Hashtable, run As Func(Of SqlCommand, TResult)) As TResult
            Try
                Dim transaction As SqlTransaction = Nothing
                Dim chkConnection As SqlConnection = If(CHKConnections Is Nothing, Nothing, CHKConnections.GetConnection(connectionString, transaction))
                If chkConnection IsNot Nothing Then
                    Using cmd As SqlCommand = CreateCommand(chkConnection, transaction, commandType, commandText, parameters)
                        Return run(cmd)
                    End Using
                End If
                Using connection As New SqlConnection(connectionString)
                    connection.Open()
                    Using cmd As SqlCommand = CreateCommand(connection, Nothing, commandType, commandText, parameters)
                        Return run(cmd)
                    End Using
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("{0}{1}SQL: {2}", ex.Message, Environment.NewLine, commandText), ex)
            End Try
        End Function

        Private Shared Function CreateCommand(connection As SqlConnection, transaction As SqlTransaction, commandType As CommandType,
                                              commandText As String, parameters As Hashtable) As SqlCommand
            Dim cmd As New SqlCommand(commandText, connection, transaction)
            cmd.CommandType = commandType
            If parameters IsNot Nothing Then
                For Each entry As DictionaryEntry In parameters
                    cmd.Parameters.AddWithValue(CStr(entry.Key), If(entry.Value, DBNull.Value))
                Next
            End If
            Return cmd
        End Function

    End Class

End Namespace
