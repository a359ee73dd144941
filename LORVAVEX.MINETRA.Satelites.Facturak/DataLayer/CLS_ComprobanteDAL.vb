Namespace DataLayer

    ''' <summary>
    ''' An invoice book: issued CFDIs (eFact_CFD) or received ones (eFact_ReceivedCFD). One header
    ''' per CFDI; columns are named after CLS_ComprobanteInfo's properties, plus the cancellation
    ''' acknowledgement (AcuseCancelado) and the delivery flag (Enviado).
    ''' </summary>
    Public Class CLS_ComprobanteDAL

        Public Const IssuedBookName As String = "eFact_CFD"
        Public Const ReceivedBookName As String = "eFact_ReceivedCFD"

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString
        ''' <summary>
        ''' The issued book is the default; setting this to ReceivedBookName makes the same code
        ''' work on received CFDIs.
        ''' </summary>
        Public Property BookName As String = IssuedBookName

        ''' <summary>
        ''' These specs use BookTemplates.Build's Name:TYPE[:Length] form, and the names must stay
        ''' equal to the property names for GetComprobante's mapping by name.
        ''' </summary>
        Public Shared ReadOnly Fields As String() = {"UUID:CLAVE:40", "Version:TEXTO:10", "OperationType:NUMERO", "FolioSeries:TEXTO:25", "FolioNumber:TEXTO:40",
            "InvoiceDate:FECHA", "EmisorRFC:TEXTO:13", "EmisorName:TEXTO:250", "ReceptorRfc:TEXTO:13", "ReceptorName:TEXTO:250", "Total:NUMERO",
            "CFDXML:MEMO", "PDFFile:TEXTO:500", "EstatusCancelacion:NUMERO", "FolioCancelacion:TEXTO:40", "PSECFDICAN:NUMERO",
            "AcuseCancelado:MEMO", "Enviado:SINO", "OperationBookId:NUMERO", "OperationId:NUMERO"}

        Private Function Table() As String
            Dim name As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' Throwing here, instead of returning an empty name, makes every query below fail when
            ' the book's table is unknown.
            If String.IsNullOrEmpty(name) Then Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", BookName))
            Return "[" & name & "]"
        End Function

        Public Function GetRow(UUID As String, Optional Id As Integer = 0) As DataRow
            ' An Id above 0 takes precedence and the UUID is ignored. Otherwise the lookup is by
            ' UUID, with Nothing searched as an empty string. Only the first matching row is
            ' returned.
            Dim dt As DataTable = If(Id > 0,
                Sql.Table(ConnectionString, String.Format("SELECT * FROM {0} WHERE NUM_DOC = @Id", Table()), "@Id", Id),
                Sql.Table(ConnectionString, String.Format("SELECT * FROM {0} WHERE NUM_DOC > 0 AND UUID = @UUID", Table()), "@UUID", If(UUID, String.Empty)))
            Return If(dt.Rows.Count = 0, Nothing, dt.Rows(0))
        End Function

        Public Function GetComprobante(UUID As String, Optional Id As Integer = 0) As CLS_ComprobanteInfo
            Dim row As DataRow = GetRow(UUID, Id)
            If row Is Nothing Then Return Nothing
            ' Id comes from NUM_DOC and ComprobanteBookId from CVE_BLOQ.
            Dim info As New CLS_ComprobanteInfo With {.Id = CInt(row("NUM_DOC")), .ComprobanteBookId = CInt(row("CVE_BLOQ"))}
            For Each prop In GetType(CLS_ComprobanteInfo).GetProperties()
                ' Only writable properties that have a non-null column of the same name are set.
                ' Id is skipped so that NUM_DOC stands, and IsCancelled is passed over because it
                ' is read-only.
                If prop.CanWrite AndAlso prop.Name <> "Id" AndAlso row.Table.Columns.Contains(prop.Name) AndAlso Not IsDBNull(row(prop.Name)) Then
                    Dim type As Type = prop.PropertyType
                    ' Enum columns are read as integers; every other value goes through
                    ' Convert.ChangeType into the property's type.
                    prop.SetValue(info, If(type.IsEnum, [Enum].ToObject(type, CInt(row(prop.Name))), Convert.ChangeType(row(prop.Name), type)), Nothing)
                End If
            Next
            ' Without a recorded operation, the CFDI points at itself. For example, NUM_DOC 12 in
            ' block 3 with OperationId 0 gives OperationBookId 3 and OperationId 12.
            If info.OperationBookId = 0 Then info.OperationBookId = info.ComprobanteBookId
            If info.OperationId = 0 Then info.OperationId = info.Id
            Return info
        End Function

        Public Function GetValue(UUID As String, Column As String) As String
            Dim row As DataRow = GetRow(UUID)
            ' The lookup is by UUID only; a missing row, an unknown column or a null value each
            ' give an empty string.
            If row Is Nothing OrElse Not row.Table.Columns.Contains(Column) OrElse IsDBNull(row(Column)) Then Return String.Empty
            Return CStr(row(Column))
        End Function

        Public Sub SetValues(Id As Integer, values As List(Of CLS_FieldValues))
            ' Only the given fields of document Id in the current BookName are written, and no
            ' detail rows are passed.
            Functions.UpdateinBook(BookName, values, Nothing, Id, ConnectionString)
        End Sub

    End Class

End Namespace
