Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace Business

    ''' <summary>SAT's catalogue of cancellation reasons (c_MotivoCancelacion, 01-04) in the book MotivoCancelacion (the catalog 005 CLS_Cancelacion_CHK reloads with SaveCatalog("MotivoCancelacion", GetData())).</summary>
    Public Class CLS_CFDIMotivoCancelacionBAL

        ''' <summary>
        ''' Book name used three ways: passed to BookTemplates.Build, resolved to its header table
        ''' by GetHeaderTableName, and given to InsertinBook when the catalogue is seeded.
        ''' </summary>
        Public Const BookName As String = "MotivoCancelacion"

        ''' <summary>
        ''' Starts as the system connection; set it before calling GetSimpleHelpTable so both the
        ''' table lookup and the seeding use the same database.
        ''' </summary>
        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Motivos de cancelación del SAT", "1.0.0.0", "Clave:CLAVE:2", "Descripcion:TEXTO:250")
        End Function

        ''' <summary>The four reasons SAT accepts.</summary>
        Public Function GetData() As DataTable
            ' Built anew on every call, so callers can change the returned table without affecting
            ' later calls.
            Dim dt As New DataTable("MotivoCancelacion")
            dt.Columns.Add("Clave", GetType(String))
            dt.Columns.Add("Descripcion", GetType(String))
            ' Keys are the two-character texts "01" to "04"; the cancellation dialog requires a
            ' replacing UUID only for "01".
            dt.Rows.Add("01", "Comprobante emitido con errores con relación")
            dt.Rows.Add("02", "Comprobante emitido con errores sin relación")
            dt.Rows.Add("03", "No se llevó a cabo la operación")
            dt.Rows.Add("04", "Operación nominativa relacionada en una factura global")
            Return dt
        End Function

        ''' <summary>Clave and Descripcion of the book's reasons; the book gets the four reasons when it has none.</summary>
        Public Function GetSimpleHelpTable() As DataTable
            Dim table As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' An empty table name means the book has not been created yet, so the in-memory
            ' catalogue is returned and nothing is written.
            If String.IsNullOrEmpty(table) Then Return GetData()
            Dim sql As String = String.Format("SELECT Clave, Descripcion FROM [{0}] WHERE NUM_DOC > 0 ORDER BY Clave", table)
            Dim dt As DataTable = DataLayer.Sql.Table(ConnectionString, sql)
            ' Any stored rows are returned as they are, even if there are fewer than four; the
            ' seeding below runs only when the table exists but is empty.
            If dt.Rows.Count > 0 Then Return dt
            ' Inserts each of the four reasons once.
            For Each row As DataRow In GetData().Rows
                Functions.InsertinBook(BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Clave", row("Clave")), New CLS_FieldValues("Descripcion", row("Descripcion"))}, Nothing, ConnectionString)
            Next
            ' Queries again so the result holds what the database now stores, with NUM_DOC > 0 and
            ' in Clave order.
            Return DataLayer.Sql.Table(ConnectionString, sql)
        End Function

    End Class

    ''' <summary>The notes kept for a CFDI of Guardata's master (book gMaestraObservaciones).</summary>
    Public Class CLS_gMaestraObservaciones_BAL

        Public Const BookName As String = "gMaestraObservaciones"

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' The UUID is the key field; Observaciones1 holds the free text.
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Observaciones de comprobantes", "1.0.0.0", "UUID:CLAVE:40", "Observaciones1:MEMO")
        End Function

        ''' <summary>The notes of the UUID, or Nothing (also when the book does not exist).</summary>
        Public Function GetEntityObjectByUUID(UUID As String, Transaction As CLS_SqlCommandWithTransaction) As CLS_gMaestraObservaciones_Info
            Dim table As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' A missing book gives the same result as an unknown UUID: Nothing, not an error.
            If String.IsNullOrEmpty(table) Then Return Nothing
            ' Runs inside the caller's transaction; a Nothing UUID is sent as an empty string, so
            ' it can only match rows whose UUID is empty.
            Dim dt As DataTable = DataLayer.Sql.Table(ConnectionString, Transaction, String.Format("SELECT NUM_DOC, UUID, Observaciones1 FROM [{0}] WHERE NUM_DOC > 0 AND UUID = @UUID", table), "@UUID", If(UUID, String.Empty))
            If dt.Rows.Count = 0 Then Return Nothing
            ' Only the first matching row is read; the UUID comes from the argument, and DBNull
            ' notes become an empty string.
            Return New CLS_gMaestraObservaciones_Info With {.Id = CInt(dt.Rows(0)("NUM_DOC")), .UUID = UUID,
                                                            .Observaciones1 = If(IsDBNull(dt.Rows(0)("Observaciones1")), String.Empty, CStr(dt.Rows(0)("Observaciones1")))}
        End Function

    End Class

End Namespace
