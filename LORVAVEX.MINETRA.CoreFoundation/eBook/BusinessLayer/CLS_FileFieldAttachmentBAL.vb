Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Files attached to a field of a book document, kept in dbFilesUploaded under
    ''' (Cve_Bloq = book id, Seccion 'E' header / 'D' detail, Enc_Det = document key, Campo = field).
    ''' </summary>
    Public Class CLS_FileFieldAttachmentBAL

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Private Const KeyFilter As String = " WHERE Cve_Bloq = @bloq AND Seccion = @sec AND Enc_Det = @doc AND Campo = @campo"

        ''' <summary>Stores the file (replacing the one the field had) and returns the bytes stored.</summary>
        Public Function UploadFile(BookId As Integer, Section As String, DocumentId As Integer, FieldName As String,
                                   UserInitials As String, FilePath As String) As Integer
            Dim data = IO.File.ReadAllBytes(FilePath)
            Dim cs = Db.SystemCs(ConnectionString)
            Dim key As Object() = {"@bloq", BookId, "@sec", Section, "@doc", DocumentId, "@campo", FieldName}
            Db.NonQuery(cs, "DELETE FROM dbFilesUploaded" & KeyFilter, key)
            Db.NonQuery(cs, "INSERT INTO dbFilesUploaded (Cve_Bloq, Seccion, Enc_Det, Campo, FileName, FileData, Usuario, FHA_ALTA) " &
                            "VALUES (@bloq, @sec, @doc, @campo, @name, @data, @usr, @now)",
                        key.Concat({"@name", IO.Path.GetFileName(FilePath), "@data", data, "@usr", If(UserInitials, String.Empty), "@now", Now}).ToArray())
            Return data.Length
        End Function

        ''' <summary>Name of the attached file, or an empty string when the field has none.</summary>
        Public Function GetFileName(BookId As Integer, Section As String, DocumentId As Integer, FieldName As String) As String
            Return Db.ToStr(Db.Scalar(Db.SystemCs(ConnectionString), "SELECT FileName FROM dbFilesUploaded" & KeyFilter,
                                      "@bloq", BookId, "@sec", Section, "@doc", DocumentId, "@campo", FieldName))
        End Function

        ''' <summary>Content of the attached file, or Nothing when the field has none.</summary>
        Public Function GetFileData(BookId As Integer, Section As String, DocumentId As Integer, FieldName As String) As Byte()
            Return TryCast(Db.Scalar(Db.SystemCs(ConnectionString), "SELECT FileData FROM dbFilesUploaded" & KeyFilter,
                                     "@bloq", BookId, "@sec", Section, "@doc", DocumentId, "@campo", FieldName), Byte())
        End Function

    End Class

    ''' <summary>
    ''' Files attached to a row of a configuration table (dashboards' Crystal reports and Excel
    ''' formats, PDFs), kept in dbFileAttach (Id, TableName, RecordId, FileName, FileData).
    ''' </summary>
    Public Class CLS_FileAttach

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>The file attached to the row RecordId of TableName; an empty info (Id 0) when none.</summary>
        Public Function GetFileAttach(TableName As String, RecordId As Integer, WithData As Boolean) As EntityObjects.CLS_FileAttachInfo
            Return Read("WHERE TableName = @t AND RecordId = @r", WithData, "@t", TableName, "@r", RecordId)
        End Function

        ''' <summary>The attachment with this Id; an empty info (Id 0) when none.</summary>
        Public Function GetFileAttach(Id As Integer, WithData As Boolean) As EntityObjects.CLS_FileAttachInfo
            Return Read("WHERE Id = @id", WithData, "@id", Id)
        End Function

        ''' <summary>Writes the file into the folder (reading its data if the info lacks it); returns the full path.</summary>
        Public Function DownloadFileData(Info As EntityObjects.CLS_FileAttachInfo, FolderPath As String) As String
            If Info.FileData Is Nothing AndAlso Info.Id > 0 Then Info = GetFileAttach(Info.Id, True)
            If Not IO.Directory.Exists(FolderPath) Then IO.Directory.CreateDirectory(FolderPath)
            Dim fullPath = IO.Path.Combine(FolderPath, Info.FileName)
            IO.File.WriteAllBytes(fullPath, If(Info.FileData, New Byte() {}))
            Return fullPath
        End Function

        ''' <summary>Attaches the file to the row RecordId of TableName, in place of the one it had.</summary>
        Public Sub Save(TableName As String, RecordId As Integer, FileName As String, FileData As Byte(), UserInitials As String)
            Dim cs = Db.SystemCs(ConnectionString)
            Db.NonQuery(cs, "DELETE FROM dbFileAttach WHERE TableName = @t AND RecordId = @r", "@t", TableName, "@r", RecordId)
            Db.NonQuery(cs, "INSERT INTO dbFileAttach (TableName, RecordId, FileName, FileData, Usuario) VALUES (@t, @r, @n, @d, @u)",
                        "@t", TableName, "@r", RecordId, "@n", FileName, "@d", FileData, "@u", If(UserInitials, String.Empty))
        End Sub

        Private Function Read(where As String, withData As Boolean, ParamArray args As Object()) As EntityObjects.CLS_FileAttachInfo
            Dim rows = Db.Table(Db.SystemCs(ConnectionString),
                                "SELECT Id, TableName, RecordId, FileName" & If(withData, ", FileData", "") & " FROM dbFileAttach " & where, args)
            Dim info As New EntityObjects.CLS_FileAttachInfo()
            If rows.Rows.Count = 0 Then Return info
            Dim row = rows.Rows(0)
            info.Id = Db.ToInt(row("Id"))
            info.TableName = Db.ToStr(row("TableName"))
            info.RecordId = Db.ToInt(row("RecordId"))
            info.FileName = Db.ToStr(row("FileName"))
            If withData AndAlso Not IsDBNull(row("FileData")) Then info.FileData = CType(row("FileData"), Byte())
            Return info
        End Function

    End Class

End Namespace
