Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

''' <summary>The operation types (book eFact_TipoOperacion): each one's CFDI type and print report.</summary>
Public Class CLS_TipoComprobanteBAL

    Public Const BookName As String = "eFact_TipoOperacion"

    Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

    Public Function GetTipoOperacionBookStructure() As CLS_BookStructure
        ' Here the assembly name is fixed to "Facturak" rather than passed in. Report is not among
        ' these fields; AlterTableFieldReport adds it.
        Return DataLayer.BookTemplates.Build("Facturak", BookName, "Tipos de operación", "1.0.0.0",
                                             "Clave:NUMERO", "Descripcion:TEXTO:100", "TipoCFD:NUMERO", "ReportType:TEXTO:10")
    End Function

    Private Function Table() As String
        ' The name is looked up on every call and is empty when the book has no header table.
        Return New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
    End Function

    ''' <summary>Adds the Report column (the print report's text) when the book lacks it.</summary>
    Public Sub AlterTableFieldReport()
        Dim name As String = Table()
        If String.IsNullOrEmpty(name) Then Return
        ' INFORMATION_SCHEMA is checked for a Report column on this table first, so the column is
        ' added only once however often this runs.
        If DataLayer.Sql.Table(ConnectionString, "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @Table AND COLUMN_NAME = 'Report'", "@Table", name).Rows.Count = 0 Then
            SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE [{0}] ADD Report nvarchar(max) NULL", name), ConnectionString)
        End If
    End Sub

    ''' <summary>One operation type per CFDI type (ingreso, egreso, traslado, nómina, pago) when the book has none.</summary>
    Public Sub VerifyDefaultCFDTypes()
        Dim name As String = Table()
        If String.IsNullOrEmpty(name) Then Return
        ' Any existing document skips the seeding, even if the existing rows cover only some CFDI
        ' types.
        If DataLayer.Sql.Table(ConnectionString, String.Format("SELECT NUM_DOC FROM [{0}] WHERE NUM_DOC > 0", name)).Rows.Count > 0 Then Return
        For Each tipo As TypeCFD In [Enum].GetValues(GetType(TypeCFD))
            ' Clave and TipoCFD both take the enum's number, and Descripcion takes its name, so
            ' each seeded operation type can be found by its CFDI type's number.
            Functions.InsertinBook(BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Clave", CInt(tipo)), New CLS_FieldValues("Descripcion", tipo.ToString()),
                                                                               New CLS_FieldValues("TipoCFD", CInt(tipo)), New CLS_FieldValues("ReportType", String.Empty)}, Nothing, ConnectionString)
        Next
    End Sub

    ''' <summary>The operation type, or Nothing.</summary>
    Public Function GetTipoComprobante(OperationType As Integer) As CLS_TipoComprobanteInfo
        Dim name As String = Table()
        If String.IsNullOrEmpty(name) Then Return Nothing
        ' The match is on Clave, not NUM_DOC; if Clave is duplicated, the first row returned wins.
        Dim dt As DataTable = DataLayer.Sql.Table(ConnectionString, String.Format("SELECT * FROM [{0}] WHERE NUM_DOC > 0 AND Clave = @Clave", name), "@Clave", OperationType)
        If dt.Rows.Count = 0 Then Return Nothing
        Dim row As DataRow = dt.Rows(0)
        ' An integer column that is missing or null reads as 0.
        Dim number = Function(column As String) If(row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column)), CInt(row(column)), 0)
        ' A TipoCFD of 0 or less falls back to Ingreso; for example, a null TipoCFD reads as 0 and
        ' gives Ingreso. Report is read only when the column exists, so a table not yet altered
        ' gives an empty string.
        Return New CLS_TipoComprobanteInfo With {.Id = CInt(row("NUM_DOC")), .Clave = OperationType,
            .Descripcion = If(IsDBNull(row("Descripcion")), String.Empty, CStr(row("Descripcion"))),
            .TipoCFD = CType(If(number("TipoCFD") > 0, number("TipoCFD"), CInt(TypeCFD.Ingreso)), TypeCFD), .ReportType = If(IsDBNull(row("ReportType")), String.Empty, CStr(row("ReportType"))),
            .Report = If(row.Table.Columns.Contains("Report") AndAlso Not IsDBNull(row("Report")), CStr(row("Report")), String.Empty)}
    End Function

End Class
