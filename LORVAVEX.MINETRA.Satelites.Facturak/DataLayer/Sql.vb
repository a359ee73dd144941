Imports System.Data.SqlClient

Namespace DataLayer

    ''' <summary>
    ''' Parameterised SQL for the Facturak and CancelaNET data classes: args are name/value pairs ("@UUID", uuid, ...).
    ''' A statement joins the caller's transaction when one is given.
    ''' </summary>
    Public Module Sql

        ''' <summary>
        ''' The connection is chosen in this order: the caller's transaction; then, for the system
        ''' connection string only, the table check's connection and transaction when CHKConnections
        ''' holds one; otherwise a new connection that is opened here and later disposed by Close.
        ''' </summary>
        Private Function Command(cs As String, tran As CLS_SqlCommandWithTransaction, text As String, args As Object()) As SqlCommand
            Dim cmd As SqlCommand
            Dim chk = PROCNASA.DataAccess.SqlHelper.CHKConnections
            If tran IsNot Nothing Then
                cmd = New SqlCommand(text, tran.Connection, tran.Transaction)
            ElseIf chk IsNot Nothing AndAlso chk.ConnectionEbook IsNot Nothing AndAlso cs = PROCNASA.GLOBAL.CONFIG.SystemConnectionString Then
                cmd = New SqlCommand(text, chk.ConnectionEbook, chk.TransactionEbook) ' inside the table check's transaction
            Else
                cmd = New SqlCommand(text, New SqlConnection(cs))
                cmd.Connection.Open()
            End If
            ' Args are read as name/value pairs. With "@A",1,"@B",Nothing the loop runs for i = 0
            ' and 2, and @B is sent as DBNull. With an odd count the trailing name is ignored:
            ' three args give only i = 0.
            For i As Integer = 0 To args.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(args(i)), If(args(i + 1), DBNull.Value))
            Next
            Return cmd
        End Function

        Private Sub Close(cmd As SqlCommand, tran As CLS_SqlCommandWithTransaction)
            ' The connection is disposed only when there is no caller transaction and the command
            ' carries no transaction. A connection reached through someone else's transaction
            ' stays open for its owner.
            If tran Is Nothing AndAlso cmd.Transaction Is Nothing Then cmd.Connection.Dispose()
            cmd.Dispose()
        End Sub

        ''' <summary>
        ''' Close runs in Finally, so the connection rules above hold even when Fill throws.
        ''' </summary>
        Public Function Table(cs As String, tran As CLS_SqlCommandWithTransaction, text As String, ParamArray args As Object()) As DataTable
            Dim cmd As SqlCommand = Command(cs, tran, text, args)
            Try
                Dim dt As New DataTable()
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                End Using
                Return dt
            Finally
                Close(cmd, tran)
            End Try
        End Function

        Public Function Table(cs As String, text As String, ParamArray args As Object()) As DataTable
            ' The ParamArray is passed on as the same array, so the pairs reach Command unchanged.
            Return Table(cs, Nothing, text, args)
        End Function

        Public Function Execute(cs As String, tran As CLS_SqlCommandWithTransaction, text As String, ParamArray args As Object()) As Integer
            Dim cmd As SqlCommand = Command(cs, tran, text, args)
            Try
                ' Returns the count of rows affected.
                Return cmd.ExecuteNonQuery()
            Finally
                Close(cmd, tran)
            End Try
        End Function

        Public Function Scalar(cs As String, text As String, ParamArray args As Object()) As Object
            ' Scalar never joins a caller's transaction, but it can still use the table check's
            ' connection through the second branch of Command.
            Dim cmd As SqlCommand = Command(cs, Nothing, text, args)
            Try
                Return cmd.ExecuteScalar()
            Finally
                Close(cmd, Nothing)
            End Try
        End Function

        ''' <summary>"(@p0, @p1, ...)" for an IN list, with the values appended to args.</summary>
        Public Function InList(values As IEnumerable(Of Object), args As List(Of Object)) As String
            ' Each value adds its name and then the value to args, in the pair format Command
            ' reads. For values {5, 7} the result is "(@in0, @in1)" and args gains "@in0", 5,
            ' "@in1", 7. Numbering restarts at @in0 on each call.
            Dim names As New List(Of String)
            For Each v As Object In values
                Dim name As String = "@in" & names.Count
                names.Add(name)
                args.Add(name)
                args.Add(v)
            Next
            ' An empty list gives "(NULL)", so "x IN (NULL)" is valid SQL and matches no row.
            If names.Count = 0 Then Return "(NULL)"
            Return "(" & String.Join(", ", names) & ")"
        End Function

    End Module

End Namespace
