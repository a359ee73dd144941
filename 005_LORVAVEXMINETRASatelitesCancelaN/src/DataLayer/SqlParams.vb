Imports System.Data.SqlClient

Namespace DataLayer

    ''' <summary>
    ''' Parameterised statements for the CancelaNET layer's own SQL (arguments as name/value
    ''' pairs). Inside the table check the statement joins the check's connection and transaction
    ''' when it works on that database.
    ''' </summary>
    Friend Module SqlParams

        Public Function Table(connectionString As String, sql As String, ParamArray args As Object()) As DataTable
            Dim result As New DataTable()
            Run(connectionString, sql, args, Sub(command)
                                                 Using reader = command.ExecuteReader()
                                                     result.Load(reader)
                                                 End Using
                                             End Sub)
            Return result
        End Function

        Public Function Scalar(connectionString As String, sql As String, ParamArray args As Object()) As Object
            Dim result As Object = Nothing
            Run(connectionString, sql, args, Sub(command) result = command.ExecuteScalar())
            Return result
        End Function

        Private Sub Run(connectionString As String, sql As String, args As Object(), action As Action(Of SqlCommand))
            Dim chk = PROCNASA.DataAccess.SqlHelper.CHKConnections
            Dim inCheck = chk IsNot Nothing AndAlso chk.ConnectionEbook IsNot Nothing AndAlso connectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            Dim connection = If(inCheck, chk.ConnectionEbook, New SqlConnection(connectionString))
            Try
                If Not inCheck Then connection.Open()
                Using command As New SqlCommand(sql, connection, If(inCheck, chk.TransactionEbook, Nothing))
                    For i = 0 To args.Length - 2 Step 2
                        command.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
                    Next
                    action(command)
                End Using
            Finally
                If Not inCheck Then connection.Dispose()
            End Try
        End Sub

    End Module

End Namespace
