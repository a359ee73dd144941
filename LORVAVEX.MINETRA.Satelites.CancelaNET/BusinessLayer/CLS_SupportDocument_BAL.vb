Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' Documents that support a cancellation (book SupportDocument: UUID, Document, Description).
    ''' The file itself is attached to the header field Document.
    ''' </summary>
    Public Class CLS_SupportDocument_BAL

        ''' <summary>
        ''' HeaderTable and BookId both look up the book by this name, so the header table, the
        ''' attachment key and the definition built below all depend on it.
        ''' </summary>
        Public Const BookName As String = "SupportDocument"
        Public Const TemplateVersion As String = "1.0.0.0"

        ''' <summary>
        ''' Read from the global configuration when the instance is created; every query and lookup
        ''' in this class, including the attachment reader, uses this value, so set it before
        ''' calling any method.
        ''' </summary>
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            ' The field names come from CLS_SupportDocument_Info.FieldNames, the same constants
            ' FindBy reads columns by, so the definition and the reader must change together.
            Dim bookInfo As New eBook.EntityObjects.CLS_BookInfo With {
                .Name = BookName, .Description = "Soporte documental de cancelaciones", .Status = eBook.EntityObjects.CLS_BookInfo.eStatus.Activo}
            Dim template As New eBook.BusinessLayer.CLS_Template With {.Version = TemplateVersion, .Description = BookName}
            ' UUID is the only mandatory field; the three fields sit 21 units apart vertically (5,
            ' 26, 47).
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_SupportDocument_Info.FieldNames.UUID, .Description = "UUID", .FieldType = "TEXTO", .Length = 40, .isMandatory = True, .Coord_X = 5, .Coord_Y = 5, .Width = 250})
            ' Document is the file field; Delete and DownloadFile identify the attachment by this
            ' field name.
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_SupportDocument_Info.FieldNames.Document, .Description = "Documento", .FieldType = "ARCHIVO", .Length = 500, .TabIndex = 4, .Coord_X = 5, .Coord_Y = 26, .Width = 400})
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_SupportDocument_Info.FieldNames.Description, .Description = "Descripción", .FieldType = "TEXTO", .Length = 500, .TabIndex = 8, .Coord_X = 5, .Coord_Y = 47, .Width = 400})
            Return New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookInfo, $"Book {BookName}", template)
        End Function

        ''' <summary>The documents of the UUID the example names (all documents when it names none).</summary>
        Public Function FindBy(Example As CLS_SupportDocument_Info) As List(Of CLS_SupportDocument_Info)
            ' Rows whose NUM_DOC is 0 or less are never returned, with or without a UUID filter.
            Dim sql = $"SELECT * FROM {HeaderTable()} WHERE NUM_DOC > 0"
            ' A null example or an empty UUID adds no filter; an example with UUID "abc" adds "AND
            ' UUID = @uuid" bound to "abc".
            If Not String.IsNullOrEmpty(Example?.UUID) Then sql &= $" AND {CLS_SupportDocument_Info.FieldNames.UUID} = @uuid"
            ' @uuid is always passed, as an empty string when the statement has no such
            ' placeholder.
            Dim table = Facturak.DataLayer.Sql.Table(ConnectionString, sql, "@uuid", If(Example?.UUID, String.Empty))
            ' DBNull text becomes an empty string, so the three text properties are never Nothing;
            ' a DBNull Id makes CInt throw.
            Return table.Rows.Cast(Of DataRow)().Select(Function(row) New CLS_SupportDocument_Info With {
                .Id = CInt(row(CLS_SupportDocument_Info.FieldNames.Id)),
                .UUID = If(IsDBNull(row(CLS_SupportDocument_Info.FieldNames.UUID)), String.Empty, CStr(row(CLS_SupportDocument_Info.FieldNames.UUID))),
                .Document = If(IsDBNull(row(CLS_SupportDocument_Info.FieldNames.Document)), String.Empty, CStr(row(CLS_SupportDocument_Info.FieldNames.Document))),
                .Description = If(IsDBNull(row(CLS_SupportDocument_Info.FieldNames.Description)), String.Empty, CStr(row(CLS_SupportDocument_Info.FieldNames.Description)))}).ToList()
        End Function

        ''' <summary>Removes the document and its attached file.</summary>
        Public Function Delete(Id As Integer) As Integer
            ' The attachment row goes first, keyed by book id, section "E", header id and field
            ' name, the same key DownloadFile reads.
            Facturak.DataLayer.Sql.Execute(ConnectionString, Nothing, "DELETE FROM dbFilesUploaded WHERE Cve_Bloq = @bloq AND Seccion = 'E' AND Enc_Det = @id AND Campo = @campo",
                  "@bloq", BookId(), "@id", Id, "@campo", CLS_SupportDocument_Info.FieldNames.Document)
            Facturak.DataLayer.Sql.Execute(ConnectionString, Nothing, $"DELETE FROM {HeaderTable()} WHERE NUM_DOC = @id", "@id", Id)
            ' Returns the Id it was given, not a count of rows, even when nothing was deleted.
            Return Id
        End Function

        ''' <summary>File name of a stored Document value (which may be a full path).</summary>
        Public Function GetFileName(Document As String) As String
            ' Backslashes become slashes before splitting, so "C:\docs\a.pdf" gives "a.pdf";
            ' Nothing gives "".
            Return IO.Path.GetFileName(If(Document, String.Empty).Replace("\"c, "/"c))
        End Function

        ''' <summary>Writes the file attached to the document Id to FilePath.</summary>
        Public Sub DownloadFile(Id As Integer, FilePath As String)
            Dim attachments As New eBook.BusinessLayer.CLS_FileFieldAttachmentBAL With {.ConnectionString = ConnectionString}
            ' Section "E" and the Document field name must match the key Delete removes.
            Dim data = attachments.GetFileData(BookId(), "E", Id, CLS_SupportDocument_Info.FieldNames.Document)
            If data Is Nothing Then Throw New Exception("El documento no tiene archivo adjunto.")
            ' Any existing file at FilePath is overwritten.
            IO.File.WriteAllBytes(FilePath, data)
        End Sub

        Private Function HeaderTable() As String
            ' The table name is looked up on every call, so each FindBy and Delete pays an extra
            ' lookup.
            Dim table = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' A missing book throws here, before any SQL is built or run.
            If String.IsNullOrWhiteSpace(table) Then Throw New Exception($"El libro {BookName} no existe.")
            Return table
        End Function

        Private Function BookId() As Integer
            Return New eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}.GetId(BookName)
        End Function

    End Class

End Namespace
