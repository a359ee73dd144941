Imports LORVAVEX.PROCNASA.DataAccess

Namespace Common.DataLayer.DataAccess.SQL

    ''' <summary>Plain SQL text run on a fresh connection; the result set comes back detached.</summary>
    Public Class SQLDisconectedSchema

        Public Shared Function ExecuteDatatable(commandText As String, connectionString As String) As DataTable
            Return SqlHelper.ExecuteDatatable(commandText, connectionString)
        End Function

        Public Shared Function ExecuteNonQuery(commandText As String, connectionString As String) As Integer
            Return SqlHelper.ExecuteNonQuery(commandText, connectionString)
        End Function

    End Class

End Namespace
