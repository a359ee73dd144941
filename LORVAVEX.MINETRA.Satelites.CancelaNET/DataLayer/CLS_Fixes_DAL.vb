' Holds one-off corrections run against the eBook and Estuder databases: widening an email
' template column, deleting menu options with their dependent rows, and turning cancellation
' request document types into one-letter codes. Each method sends its SQL through
' SqlHelper.ExecuteNonQuery and rethrows failures with its own name in the message.
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports System.Text

Namespace DataLayer
Public Class CLS_Fixes_DAL
    Private Property _EbookConnectionString As String = CONFIG.CONN_STRING_BOOK

    Public Sub AlterEmailTemplateBody()
        Try
            Dim strSqlStm As New StringBuilder
            ' SQL Server reports -1 as the length of an nvarchar(max) column, so only a
            ' still-bounded column is altered and the statement can run repeatedly.
            strSqlStm.AppendLine("If exists(select * from information_schema.columns where table_name = 'EmailTemplate_Sist' and column_name = 'Body' and character_maximum_length > 0)")
            strSqlStm.AppendLine("alter table [EmailTemplate_Sist] alter column [Body] nvarchar(max);")
            SqlHelper.ExecuteNonQuery(strSqlStm.ToString, _EbookConnectionString)
        Catch ex As Exception
            Dim strMsg = String.Format("CLS_Fixes_DAL.AlterEmailTemplateBody: {0}", ex.Message)
            Console.WriteLine(strMsg)
            Throw New Exception(strMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the menu rows matching every populated field of MenuInfo, together with their file
    ''' and ribbon rows, returning the row count ExecuteNonQuery reports for the batch.
    ''' </summary>
    Public Function RemoveMenuOptionByEntityObject(MenuInfo As CLS_MenuInfo) As Integer
        Dim rslt As Integer
        Try
            Dim filters = String.Empty
            ' Only positive Ids and non-empty strings become filters; single quotes are doubled so
            ' each value stays inside its SQL literal.
            If MenuInfo.Id > 0 Then filters &= $"AND ID = {MenuInfo.Id} "
            If MenuInfo.ParentId > 0 Then filters &= $"And IDPADRE00 = {MenuInfo.ParentId} "
            If Not String.IsNullOrEmpty(MenuInfo.Code) Then filters &= $"And CLAVES00 = '{MenuInfo.Code.Replace("'", "''")}' "
            If Not String.IsNullOrEmpty(MenuInfo.OptionName) Then filters &= $"And OPCION00 = '{MenuInfo.OptionName.Replace("'", "''")}' "
            If Not String.IsNullOrEmpty(MenuInfo.Description) Then filters &= $"And DESCRI00 = '{MenuInfo.Description.Replace("'", "''")}' "
            If Not String.IsNullOrEmpty(MenuInfo.ProgramCode) Then filters &= $"And PROGRAMCODE00 = '{MenuInfo.ProgramCode.Replace("'", "''")}' "
            If Not String.IsNullOrEmpty(MenuInfo.UniqueName) Then filters &= $"And UNIQUENAME00 = '{MenuInfo.UniqueName.Replace("'", "''")}' "

            ' With no filter the method returns 0 without touching the database, which keeps an
            ' empty MenuInfo from matching every row.
            If String.IsNullOrEmpty(filters) Then
                rslt = 0
                Exit Function
            End If

            Dim strSql As New StringBuilder
            ' The base condition ID > 0 lets each filter start with AND; matching Ids are
            ' collected first so file and ribbon rows are deleted before the menu rows they point
            ' to.
            strSql.AppendLine($"SELECT ID INTO #ITEMS FROM DBNIVMEN00 WHERE ID > 0 {filters} ")
            strSql.AppendLine("DELETE FF FROM DBDBFILE01 FF RIGHT JOIN #ITEMS II ON II.ID = FF.IDPADRE01 ")
            strSql.AppendLine("DELETE RB FROM DBRIBBONCONFIGURATION RB RIGHT JOIN #ITEMS II ON II.ID = RB.MENUOPTIONID ")
            strSql.AppendLine("DELETE MEN FROM DBNIVMEN00 MEN RIGHT JOIN #ITEMS II ON II.ID = MEN.ID ")
            strSql.AppendLine("DROP TABLE #ITEMS ")

            rslt = SqlHelper.ExecuteNonQuery(strSql.ToString, CONFIG.EstuderConnectionString)
        Catch ex As Exception
            Throw New Exception($"RemoveMenuOptionByEntityObject: {ex.Message}")
        End Try
        Return rslt
    End Function

    Public Sub FixCancellationRequests()
        Try
            Dim tname = New CLS_CancellationRequests_DAL().HeaderTableName
            ' Long document type names become one-letter codes; rows already holding a code match
            ' no WHERE clause, so rerunning changes nothing.
            SqlHelper.ExecuteNonQuery(
                $"
                UPDATE {tname} SET TipoComprobante = 'I' WHERE TipoComprobante = 'Ingreso';
                UPDATE {tname} SET TipoComprobante = 'E' WHERE TipoComprobante = 'Egreso';
                UPDATE {tname} SET TipoComprobante = 'T' WHERE TipoComprobante = 'Traslado';
                UPDATE {tname} SET TipoComprobante = 'N' WHERE TipoComprobante = 'Nómina';
                UPDATE {tname} SET TipoComprobante = 'P' WHERE TipoComprobante = 'Pago';",
                _EbookConnectionString)
        Catch ex As Exception
            Throw New Exception($"FixCancellationRequests: {ex.Message}")
        End Try
    End Sub
End Class
End Namespace
