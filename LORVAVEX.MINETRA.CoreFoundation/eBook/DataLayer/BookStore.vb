Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Reads the book registry: dbCONF_BLOQ (CVE_BLOQ, DES_BLOQ, DESCRIPCION, FOL_ACT, FOL_INI,
    ''' ESTATUS, INTERNO, ULTIMOUSR) joined with dbMAESTRA (CVE_BLOQ, TAB_ENC, TAB_DET).
    ''' </summary>
    Friend Module BookStore

        ''' <summary>
        ''' The LEFT JOIN keeps books that have no dbMAESTRA row, whose TAB_ENC and TAB_DET come
        ''' back empty; the trailing space lets callers append a WHERE clause directly.
        ''' </summary>
        Private Const SelectBooks As String =
            "SELECT b.CVE_BLOQ, b.DES_BLOQ, b.DESCRIPCION, b.FOL_ACT, b.FOL_INI, b.ESTATUS, b.INTERNO, b.ULTIMOUSR, m.TAB_ENC, m.TAB_DET " &
            "FROM dbCONF_BLOQ b LEFT JOIN dbMAESTRA m ON m.CVE_BLOQ = b.CVE_BLOQ "

        Public Function FindByName(connectionString As String, bookName As String) As CLS_BookInfo
            ' An empty or Nothing name returns Nothing without a query; otherwise the trimmed name
            ' must equal DES_BLOQ exactly.
            If String.IsNullOrEmpty(bookName) Then Return Nothing
            Dim rows = Db.Table(Db.SystemCs(connectionString), SelectBooks & "WHERE b.DES_BLOQ = @name", "@name", bookName.Trim())
            ' Only the first matching row is mapped.
            If rows.Rows.Count = 0 Then Return Nothing
            Return ToInfo(rows.Rows(0))
        End Function

        Public Function FindById(connectionString As String, id As Integer) As CLS_BookInfo
            Dim rows = Db.Table(Db.SystemCs(connectionString), SelectBooks & "WHERE b.CVE_BLOQ = @id", "@id", id)
            If rows.Rows.Count = 0 Then Return Nothing
            Return ToInfo(rows.Rows(0))
        End Function

        ''' <summary>Books matching every criterion set on the example (Id, Name, Description, HeaderTableName).</summary>
        Public Function FindBy(connectionString As String, example As CLS_BookInfo) As List(Of CLS_BookInfo)
            ' Starts with "WHERE 1 = 1" so each set criterion appends an AND; with no criteria
            ' every book is returned, ordered by CVE_BLOQ.
            Dim sql As String = SelectBooks & "WHERE 1 = 1"
            Dim args As New List(Of Object)
            If example IsNot Nothing Then
                If example.Id > 0 Then sql &= " AND b.CVE_BLOQ = @id" : args.AddRange({"@id", example.Id})
                ' Name is trimmed before comparison; Description and HeaderTableName are compared
                ' as given.
                If Not String.IsNullOrEmpty(example.Name) Then sql &= " AND b.DES_BLOQ = @name" : args.AddRange({"@name", example.Name.Trim()})
                If Not String.IsNullOrEmpty(example.Description) Then sql &= " AND b.DESCRIPCION = @des" : args.AddRange({"@des", example.Description})
                ' Filtering on m.TAB_ENC excludes books that lack a dbMAESTRA row.
                If Not String.IsNullOrEmpty(example.HeaderTableName) Then sql &= " AND m.TAB_ENC = @tab" : args.AddRange({"@tab", example.HeaderTableName})
            End If
            Dim result As New List(Of CLS_BookInfo)
            For Each row As DataRow In Db.Table(Db.SystemCs(connectionString), sql & " ORDER BY b.CVE_BLOQ", args.ToArray()).Rows
                result.Add(ToInfo(row))
            Next
            Return result
        End Function

        Private Function ToInfo(row As DataRow) As CLS_BookInfo
            ' ESTATUS "C" (after trimming) maps to Cerrado and any other value, including empty,
            ' to abierto; nonzero INTERNO marks an internal book. Name and table names are
            ' trimmed, Description is not.
            Return New CLS_BookInfo With {
                .Id = Db.ToInt(row("CVE_BLOQ")),
                .Name = Db.ToStr(row("DES_BLOQ")).Trim(),
                .Description = Db.ToStr(row("DESCRIPCION")),
                .ActualFolio = Db.ToInt(row("FOL_ACT")),
                .InitialFolio = Db.ToInt(row("FOL_INI")),
                .Status = If(Db.ToStr(row("ESTATUS")).Trim() = "C", CLS_BookInfo.eStatus.Cerrado, CLS_BookInfo.eStatus.abierto),
                .IsInternalBook = Db.ToInt(row("INTERNO")) <> 0,
                .LastUser = Db.ToStr(row("ULTIMOUSR")),
                .HeaderTableName = Db.ToStr(row("TAB_ENC")).Trim(),
                .DetailTableName = Db.ToStr(row("TAB_DET")).Trim()}
        End Function

        ''' <summary>Column names of a table, read from an empty result set.</summary>
        Public Function Columns(connectionString As String, tableName As String) As DataColumnCollection
            ' "WHERE 1 = 0" returns no rows but the table's full column schema. The connection
            ' string is used as given, not passed through Db.SystemCs as in the other members.
            Return Db.Table(connectionString, "SELECT * FROM " & Db.Q(tableName) & " WHERE 1 = 0").Columns
        End Function

    End Module

End Namespace

Namespace eBOOK.DataLayer

    Friend Module BookDocuments

        ''' <summary>Live documents (NUM_DOC &gt; 0) of a book matching an optional condition on one column, newest first.</summary>
        Public Function Read(connectionString As String, bookName As String, Optional column As String = Nothing, Optional value As Object = Nothing) As DataTable
            ' The header table is looked up from the book name; an unknown book gives no table and
            ' returns Nothing, which First treats as no row.
            Dim cs = Db.SystemCs(connectionString)
            Dim table = New CLS_MAESTRA With {.ConnectionString = cs}.GetHeaderTableName(bookName)
            If String.IsNullOrEmpty(table) Then Return Nothing
            ' NUM_DOC > 0 keeps only live documents; rows numbered 0 or below are never returned.
            Dim sql = "SELECT * FROM " & Db.Q(table) & " WHERE NUM_DOC > 0"
            ' With no column there is no extra filter; otherwise the column name is quoted with
            ' Db.Q and the value passed as a parameter.
            If column Is Nothing Then Return Db.Table(cs, sql & " ORDER BY NUM_DOC DESC")
            Return Db.Table(cs, sql & " AND " & Db.Q(column) & " = @v ORDER BY NUM_DOC DESC", "@v", value)
        End Function

        ''' <summary>The newest row of Read, or Nothing.</summary>
        Public Function First(connectionString As String, bookName As String, Optional column As String = Nothing, Optional value As Object = Nothing) As DataRow
            ' Because Read orders by NUM_DOC descending, row 0 is the document with the highest
            ' number.
            Dim rows = Read(connectionString, bookName, column, value)
            If rows Is Nothing OrElse rows.Rows.Count = 0 Then Return Nothing
            Return rows.Rows(0)
        End Function

        ''' <summary>A template field of the header section.</summary>
        Public Function Field(name As String, description As String, type As String, length As Integer, tabIndex As Integer) As eBook.BusinessLayer.CLS_Template_Fields
            ' Every field goes to header section 'E' at x 5, width 200, stacked 21 units apart by
            ' tab index: tabs 0, 1 and 2 land at y 5, 26 and 47.
            Return New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = name, .Description = description, .FieldType = type, .Length = length,
                .SectionType = "E"c, .TabIndex = tabIndex, .Coord_X = 5, .Coord_Y = 5 + tabIndex * 21, .Width = 200}
        End Function

        ''' <summary>The structure of a module's own book from its name, description and fields.</summary>
        Public Function Structure_(assemblyName As String, bookName As String, description As String, version As String,
                                  ParamArray fields As eBook.BusinessLayer.CLS_Template_Fields()) As eBook.BusinessLayer.CLS_BookStructure
            Dim collection As New eBOOK.BusinessLayer.CLS_Template_Field_Collection()
            ' Fields keep the order passed in, which is also their tab order when callers number
            ' them 0, 1, 2.
            collection.AddRange(fields)
            ' The book is created active and internal, with no Id; bookName also becomes the
            ' template's Description, while description labels both the book and the structure.
            Dim info As New CLS_BookInfo With {.Name = bookName, .Description = description, .Status = CLS_BookInfo.eStatus.Activo, .IsInternalBook = True}
            Return New eBook.BusinessLayer.CLS_BookStructure(assemblyName, info, description,
                                                             New eBook.BusinessLayer.CLS_Template With {.Description = bookName, .Version = version, .Fields = collection})
        End Function

    End Module

End Namespace
