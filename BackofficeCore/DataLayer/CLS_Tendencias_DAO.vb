' Loads every row of the Tendencias book's header table, ordered by NUM_DOC, into a DataTable. The
' header table name is looked up from BookName on each call, and any failure, including a missing
' table name, is printed to the console and raised again as a new Exception with the prefixed
' message.
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK
Imports LORVAVEX.PROCNASA

Namespace DataLayer
Public Class CLS_Tendencias_DAO
    Public Const BookName As String = "Tendencias"
    Public Shared Function GetSimpleHelpTable() As DataTable
        Dim SqlData As DataTable = Nothing
        Try
            Dim SqlCmd As String = ""
            Dim HeaderTableName As String = eBOOK.DataLayer.Functions.GetHeaderTableName(CLS_Tendencias_DAO.BookName)
            If Not String.IsNullOrEmpty(HeaderTableName) Then
                ' No condition is applied, so rows numbered 0 or below come back too.
                SqlCmd = String.Format("select * from {0} order by {1};", HeaderTableName, "NUM_DOC")
                SqlData = Common.DataLayer.DataAccess.SQL.SQLDisconectedSchema.ExecuteDatatable(SqlCmd, [GLOBAL].CONFIG.SystemConnectionString)
            Else
                Throw New Exception(String.Format("No encontré la tabla de encabezado del book {0}", CLS_Tendencias_DAO.BookName))
            End If
        Catch ex As Exception
            Dim Msg As String = String.Format("BackOfficeCore.Classes.DataLayer.CLS_Tendencias_DAO.GetSimpleHelpTable: {0}", ex.Message)
            Console.WriteLine(Msg)
            Throw New Exception(Msg)
        End Try
        Return SqlData
    End Function
End Class
End Namespace
