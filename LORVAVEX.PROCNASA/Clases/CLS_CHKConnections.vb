Imports System.Data.SqlClient

Namespace Clases

    ''' <summary>
    ''' The connections and transactions a table check (CHK) runs in: one per catalog of CONFIG
    ''' (System/eBook, Estuder, Password) that has a connection string. Catalogs with the same
    ''' connection string share one connection and transaction. Its public properties are only the
    ''' connections and transactions, so a caller can tell by reflection that nothing was opened.
    ''' While it is assigned to SqlHelper.CHKConnections, SqlHelper runs on these connections.
    ''' </summary>
    Public Class CLS_CHKConnections

        Public Property ConnectionEbook As SqlConnection
        Public Property TransactionEbook As SqlTransaction
        Public Property ConnectionEstuder As SqlConnection
        Public Property TransactionEstuder As SqlTransaction
        Public Property ConnectionPassword As SqlConnection
        Public Property TransactionPassword As SqlTransaction

        ' Connection string each open connection was made from (SqlConnection.ConnectionString
        ' drops the password once open, so it can't be compared).
        Private ReadOnly m_Opened As New Dictionary(Of String, Tuple(Of SqlConnection, SqlTransaction))(StringComparer.Ordinal)

        Public Sub StartConnectionsAndTransactions()
            Try
                Dim ebook = Open([GLOBAL].CONFIG.SystemConnectionString)
                If ebook IsNot Nothing Then
                    ConnectionEbook = ebook.Item1
                    TransactionEbook = ebook.Item2
                End If
                Dim estuder = Open([GLOBAL].CONFIG.EstuderConnectionString)
                If estuder IsNot Nothing Then
                    ConnectionEstuder = estuder.Item1
                    TransactionEstuder = estuder.Item2
                End If
                Dim pass = Open([GLOBAL].CONFIG.PassConnectionString)
                If pass IsNot Nothing Then
                    ConnectionPassword = pass.Item1
                    TransactionPassword = pass.Item2
                End If
            Catch
                CloseWithRollBack()
                Throw
            End Try
        End Sub

        Public Sub CloseWithCommit()
            Close(True)
        End Sub

        Public Sub CloseWithRollBack()
            Close(False)
        End Sub

        ''' <summary>The open connection (and its transaction) made from this connection string, or Nothing.</summary>
        Friend Function GetConnection(connectionString As String, ByRef transaction As SqlTransaction) As SqlConnection
            Dim item As Tuple(Of SqlConnection, SqlTransaction) = Nothing
            If connectionString Is Nothing OrElse Not m_Opened.TryGetValue(connectionString, item) Then Return Nothing
            transaction = item.Item2
            Return item.Item1
        End Function

        Private Function Open(connectionString As String) As Tuple(Of SqlConnection, SqlTransaction)
            If String.IsNullOrWhiteSpace(connectionString) Then Return Nothing
            Dim item As Tuple(Of SqlConnection, SqlTransaction) = Nothing
            If m_Opened.TryGetValue(connectionString, item) Then Return item
            Dim connection As New SqlConnection(connectionString)
            connection.Open()
            item = Tuple.Create(connection, connection.BeginTransaction())
            m_Opened.Add(connectionString, item)
            Return item
        End Function

        ''' <summary>
        ''' Ends every transaction and closes every connection, then clears the properties and
        ''' SqlHelper.CHKConnections (when it is this object). All are closed even if one fails; the
        ''' first failure is raised afterwards.
        ''' </summary>
        Private Sub Close(commit As Boolean)
            Dim firstError As Exception = Nothing
            For Each item In m_Opened.Values
                Try
                    If commit Then item.Item2.Commit() Else item.Item2.Rollback()
                Catch ex As Exception
                    If firstError Is Nothing Then firstError = ex
                End Try
                item.Item1.Dispose()
            Next
            m_Opened.Clear()
            ConnectionEbook = Nothing
            TransactionEbook = Nothing
            ConnectionEstuder = Nothing
            TransactionEstuder = Nothing
            ConnectionPassword = Nothing
            TransactionPassword = Nothing
            If DataAccess.SqlHelper.CHKConnections Is Me Then DataAccess.SqlHelper.CHKConnections = Nothing
            If firstError IsNot Nothing Then Throw firstError
        End Sub

    End Class

End Namespace
