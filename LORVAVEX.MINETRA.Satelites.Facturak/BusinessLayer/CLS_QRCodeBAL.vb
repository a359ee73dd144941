Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    ''' <summary>The QR code image printed on each CFDI (book eFact_QRCode; QRCode is binary).</summary>
    Public Class CLS_QRCodeBAL

        Public Const BookName As String = "eFact_QRCode"

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' UUID is a CLAVE field of length 40; QRCode is declared as ARCHIVO, and
            ' AlterTableFieldQRCode retypes that column afterwards.
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Códigos QR de comprobantes", "1.0.0.0",
                                                 "UUID:CLAVE:40", "ComprobanteBookId:NUMERO", "ComprobanteId:NUMERO", "QRCode:ARCHIVO")
        End Function

        ''' <summary>The book's template makes QRCode a text column; the image needs varbinary(max).</summary>
        Public Shared Sub AlterTableFieldQRCode()
            ' This method is shared, so it always uses the system connection string and never an
            ' instance's ConnectionString.
            Dim cs As String = [GLOBAL].CONFIG.SystemConnectionString
            Dim table As String = New CLS_MAESTRA With {.ConnectionString = cs}.GetHeaderTableName(BookName)
            ' There is nothing to alter while the book has no header table.
            If String.IsNullOrEmpty(table) Then Return
            Dim type As DataTable = DataLayer.Sql.Table(cs, "SELECT DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @Table AND COLUMN_NAME = 'QRCode'", "@Table", table)
            ' A column that is already varbinary is left as it is, so repeated calls do nothing.
            If type.Rows.Count > 0 AndAlso String.Equals(CStr(type.Rows(0)(0)), "varbinary", StringComparison.OrdinalIgnoreCase) Then Return
            ' A QRCode column of another type is dropped first, and what it held goes with it;
            ' when no such column exists, only the ADD runs.
            If type.Rows.Count > 0 Then SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE [{0}] DROP COLUMN QRCode", table), cs)
            SqlHelper.ExecuteNonQuery(String.Format("ALTER TABLE [{0}] ADD QRCode varbinary(max) NULL", table), cs)
        End Sub

    End Class

End Namespace
