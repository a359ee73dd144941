Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBOOK.BusinessLayer

    ''' <summary>Finds books in the registry and creates them from their structure.</summary>
    Public Class CLS_Book

        ''' <summary>Columns every header / detail table has; a template field of the same name uses it.</summary>
        Friend Shared ReadOnly HeaderColumns As String() = {"CVE_ENC", "CVE_BLOQ", "NUM_DOC", "FHA_ALTA", "FHA_CAMBIO", "USUARIO", "ULTIMOUSR", "ACTUALIZADO", "NUMDOCPADRE", "BLQPADRE", "CONT_ENC"}
        ''' <summary>
        ''' Columns every detail table is created with. Template fields with these names, compared
        ''' case-insensitively, are dropped from the detail list so that CREATE TABLE and ALTER
        ''' TABLE never name them a second time.
        ''' </summary>
        Private Shared ReadOnly DetailColumns As String() = {"idDet", "NUM_DOC"}

        ''' <summary>
        ''' Every lookup and CreateBook use this connection string, so set it before the first call
        ''' to work against a different database.
        ''' </summary>
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>The book with this name, or Nothing.</summary>
        Public Function GetBook(BookName As String) As CLS_BookInfo
            Return BookStore.FindByName(ConnectionString, BookName)
        End Function

        ''' <summary>The book with this id (CVE_BLOQ), or Nothing.</summary>
        Public Function GetBook(BookId As Integer) As CLS_BookInfo
            Return BookStore.FindById(ConnectionString, BookId)
        End Function

        Public Function FindBy(BookInfo As CLS_BookInfo) As List(Of CLS_BookInfo)
            Return BookStore.FindBy(ConnectionString, BookInfo)
        End Function

        ''' <summary>
        ''' CLS_AssemblyStructure calls this before CreateBook to tell an existing book
        ''' ("Verificado") from a new one ("Creado").
        ''' </summary>
        Public Function ChkifBookExists(BookName As String) As Boolean
            Return GetBook(BookName) IsNot Nothing
        End Function

        ''' <summary>CVE_BLOQ of the book, 0 when there is no such book.</summary>
        Public Function GetId(BookName As String) As Integer
            Dim book = GetBook(BookName)
            Return If(book Is Nothing, 0, book.Id)
        End Function

        ''' <summary>
        ''' Gives the same result as GetId, including 0 for a missing book.
        ''' </summary>
        Public Function GetBookId(BookName As String) As Integer
            Return GetId(BookName)
        End Function

        ''' <summary>
        ''' Creates the book described by the structure: its header table (and detail table when the
        ''' template has 'D' fields) with one column per field, registered in dbCONF_BLOQ and
        ''' dbMAESTRA. A book that already exists only gets the columns it lacks. Returns CVE_BLOQ.
        ''' </summary>
        Public Function CreateBook(BookStructure As eBook.BusinessLayer.CLS_BookStructure) As Integer
            ' BookStructure and its BookInfo must be set, and BookInfo.Name must not be Nothing,
            ' because the name is looked up and trimmed below.
            Dim info = BookStructure.BookInfo
            ' A missing template or field list counts as no fields, so the book gets only its
            ' fixed columns.
            Dim fields As IEnumerable(Of eBook.BusinessLayer.CLS_Template_Fields) =
                If(BookStructure.Template Is Nothing OrElse BookStructure.Template.Fields Is Nothing,
                   New List(Of eBook.BusinessLayer.CLS_Template_Fields)(), BookStructure.Template.Fields)
            ' Any section other than 'D' or 'd' goes to the header, and names already in
            ' HeaderColumns are dropped. For example, fields NUM_DOC/E, Importe/E and Cantidad/d
            ' leave Importe here and Cantidad in the detail list.
            Dim headerFields = fields.Where(Function(f) Char.ToUpperInvariant(f.SectionType) <> "D"c AndAlso Not HeaderColumns.Contains(f.FieldName, StringComparer.OrdinalIgnoreCase)).ToList()
            ' The detail table is created only when this list is not empty.
            Dim detailFields = fields.Where(Function(f) Char.ToUpperInvariant(f.SectionType) = "D"c AndAlso Not DetailColumns.Contains(f.FieldName, StringComparer.OrdinalIgnoreCase)).ToList()
            Dim cs = Db.SystemCs(ConnectionString)

            Dim existing = GetBook(info.Name)
            ' An existing book only gains missing columns, and its registry rows are left
            ' unchanged. When it has no detail table, its detail fields are ignored and no detail
            ' table is created for it.
            If existing IsNot Nothing Then
                AddMissingColumns(cs, existing.HeaderTableName, headerFields)
                If Not String.IsNullOrEmpty(existing.DetailTableName) Then AddMissingColumns(cs, existing.DetailTableName, detailFields)
                Return existing.Id
            End If

            ' The explicit table name is used when given, otherwise the trimmed book name. For
            ' example, " VENTAS " with no table name gives VENTAS.
            Dim header = If(String.IsNullOrWhiteSpace(info.HeaderTableName), info.Name.Trim(), info.HeaderTableName.Trim())
            ' With detail fields and no explicit name, the detail table is VENTAS_DET. Without
            ' detail fields the name stays empty, and that empty value is stored as TAB_DET.
            Dim detail = If(detailFields.Count = 0, String.Empty,
                            If(String.IsNullOrWhiteSpace(info.DetailTableName), header & "_DET", info.DetailTableName.Trim()))

            Dim sql As New Text.StringBuilder()
            ' These fixed columns match HeaderColumns. CVE_ENC is the identity key that
            ' CLS_BookDataset.Update matches rows on.
            sql.AppendFormat("CREATE TABLE {0} (CVE_ENC int IDENTITY(1,1) NOT NULL PRIMARY KEY, CVE_BLOQ int NULL, NUM_DOC int NULL, " &
                             "FHA_ALTA datetime NULL, FHA_CAMBIO datetime NULL, USUARIO nvarchar(50) NULL, ULTIMOUSR nvarchar(50) NULL, " &
                             "ACTUALIZADO int NULL, NUMDOCPADRE int NULL, BLQPADRE int NULL, CONT_ENC int NULL", Db.Q(header))
            For Each f In headerFields
                sql.AppendFormat(", {0} {1} NULL", Db.Q(f.FieldName), ColumnType(f))
            Next
            sql.Append(")")
            ' Both tables are created before registration, so the book is registered only after
            ' its CREATE TABLE statements have run.
            Db.NonQuery(cs, sql.ToString())
            If detail <> String.Empty Then
                sql.Clear()
                sql.AppendFormat("CREATE TABLE {0} (idDet int IDENTITY(1,1) NOT NULL PRIMARY KEY, NUM_DOC int NULL", Db.Q(detail))
                For Each f In detailFields
                    sql.AppendFormat(", {0} {1} NULL", Db.Q(f.FieldName), ColumnType(f))
                Next
                sql.Append(")")
                Db.NonQuery(cs, sql.ToString())
            End If

            ' The new id is one more than the highest registered CVE_BLOQ, so the highest being 40
            ' gives 41.
            Dim id = Db.ToInt(Db.Scalar(cs, "SELECT MAX(CVE_BLOQ) FROM dbCONF_BLOQ")) + 1
            ' FOL_INI is InitialFolio when it is positive, otherwise 1, and FOL_ACT is the larger
            ' of that value and ActualFolio. InitialFolio 0 with ActualFolio 25 stores 1 and 25,
            ' and InitialFolio 100 with ActualFolio 25 stores 100 and 100.
            Dim folio = If(info.InitialFolio > 0, info.InitialFolio, 1)
            ' Only Cerrado is stored as "C", and every other status as "A". When LastUser is empty
            ' the user falls back to Db.CurrentUser(), and a missing template stores an empty
            ' VERSION.
            Db.NonQuery(cs, "INSERT INTO dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI, ESTATUS, INTERNO, ENSAMBLADO, VERSION, ULTIMOUSR, FHA_ALTA) " &
                            "VALUES (@id, @name, @des, @fol, @ini, @st, @int, @asm, @ver, @usr, @now)",
                        "@id", id, "@name", info.Name.Trim(), "@des", If(info.Description, String.Empty), "@fol", Math.Max(folio, info.ActualFolio),
                        "@ini", folio, "@st", If(info.Status = CLS_BookInfo.eStatus.Cerrado, "C", "A"), "@int", If(info.IsInternalBook, 1, 0),
                        "@asm", If(BookStructure.AssemblyName, String.Empty), "@ver", If(BookStructure.Template Is Nothing, String.Empty, BookStructure.Template.Version),
                        "@usr", If(String.IsNullOrEmpty(info.LastUser), Db.CurrentUser(), info.LastUser), "@now", Now)
            ' dbMAESTRA ties the id to the header and detail table names, which GetBook later
            ' returns as HeaderTableName and DetailTableName.
            Db.NonQuery(cs, "INSERT INTO dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET) VALUES (@id, @enc, @det)", "@id", id, "@enc", header, "@det", detail)
            Return id
        End Function

        ''' <summary>
        ''' Returns at once for an empty table name or no fields. Columns already in the table are
        ''' skipped, so running it again adds nothing, and existing columns are never dropped or
        ''' retyped.
        ''' </summary>
        Private Shared Sub AddMissingColumns(cs As String, table As String, fields As List(Of eBook.BusinessLayer.CLS_Template_Fields))
            If String.IsNullOrEmpty(table) OrElse fields.Count = 0 Then Return
            Dim columns = BookStore.Columns(cs, table)
            For Each f In fields.Where(Function(x) Not columns.Contains(x.FieldName))
                Db.NonQuery(cs, String.Format("ALTER TABLE {0} ADD {1} {2} NULL", Db.Q(table), Db.Q(f.FieldName), ColumnType(f)))
            Next
        End Sub

        ''' <summary>
        ''' FieldType is trimmed and upper-cased, and Nothing counts as an empty string. FECHA,
        ''' NUMERO, SINO and MEMO ignore Length.
        ''' </summary>
        Private Shared Function ColumnType(f As eBook.BusinessLayer.CLS_Template_Fields) As String
            Select Case If(f.FieldType, String.Empty).Trim().ToUpperInvariant()
                Case "FECHA" : Return "datetime"
                Case "NUMERO" : Return "float"
                Case "SINO" : Return "bit"
                Case "MEMO" : Return "nvarchar(max)"
                ' For CLAVE, Length 10 gives nvarchar(10), 5000 is capped to nvarchar(4000), and 0
                ' gives nvarchar(50).
                Case "CLAVE" : Return String.Format("nvarchar({0})", If(f.Length > 0, Math.Min(f.Length, 4000), 50))
                ' Every other type, TEXTO and ARCHIVO included, takes nvarchar(max) above 4000,
                ' nvarchar(Length) when Length is positive, and nvarchar(255) otherwise.
                Case Else
                    If f.Length > 4000 Then Return "nvarchar(max)"
                    Return String.Format("nvarchar({0})", If(f.Length > 0, f.Length, 255))
            End Select
        End Function

    End Class

End Namespace
