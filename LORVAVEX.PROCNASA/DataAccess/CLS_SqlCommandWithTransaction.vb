Imports System.Data.SqlClient

Namespace DataAccess

    ''' <summary>
    ''' One connection with one open transaction: the statements run through it are kept by
    ''' CommitTransaction or undone by RollBackTransaction (Dispose without commit undoes them too).
    ''' BAL methods that take part in the caller's transaction receive this object.
    ''' </summary>
    Public Class CLS_SqlCommandWithTransaction
        Implements IDisposable

        Public ReadOnly Property Connection As SqlConnection
        Public ReadOnly Property Transaction As SqlTransaction

        Public Sub New(connectionString As String)
            Connection = New SqlConnection(connectionString)
            Connection.Open()
            Transaction = Connection.BeginTransaction()
        End Sub

        ''' <summary>Returns the number of rows the statement touched.</summary>
        Public Function ExecuteNonQuery(commandText As String) As Integer
            Return Run(commandText, Function(cmd) cmd.ExecuteNonQuery())
        End Function

        Public Function ExecuteScalar(commandText As String) As Object
            Return Run(commandText, Function(cmd) cmd.ExecuteScalar())
        End Function

        Public Function ExecuteDatatable(commandText As String) As DataTable
            Return Run(commandText,
                       Function(cmd)
                           Dim table As New DataTable()
                           Using adapter As New SqlDataAdapter(cmd)
                               adapter.Fill(table)
                           End Using
                           Return table
                       End Function)
        End Function

        Public Sub CommitTransaction()
            Transaction.Commit()
        End Sub

        ''' <summary>Undoes the work; does nothing when the transaction has already ended.</summary>
        Public Sub RollBackTransaction()
            If Transaction.Connection IsNot Nothing Then Transaction.Rollback()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Transaction.Dispose()
            Connection.Dispose()
        End Sub

        Private Function Run(Of TResult)(commandText As String, action As Func(Of SqlCommand, TResult)) As TResult
            Try
                Using cmd As New SqlCommand(commandText, Connection, Transaction)
                    Return action(cmd)
                End Using
            Catch ex As Exception
                Throw New Exception(String.Format("{0}{1}SQL: {2}", ex.Message, Environment.NewLine, commandText), ex)
            End Try
        End Function

    End Class

End Namespace
