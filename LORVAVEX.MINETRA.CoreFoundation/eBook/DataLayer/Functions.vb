Imports System.Globalization
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBOOK.DataLayer

    ''' <summary>
    ''' Writes documents into a book. A new document takes the book's current folio (FOL_ACT) as
    ''' NUM_DOC and the folio advances by one. Fields whose column the table does not have are
    ''' skipped; CVE_BLOQ, NUM_DOC and CVE_ENC are set by the book, never by the caller.
    ''' </summary>
    Public Class Functions

        ''' <summary>
        ''' Usable drops these names from caller fields, comparing after Trim and ignoring case, so
        ''' CVE_BLOQ and NUM_DOC come only from the book and the folio, and CVE_ENC is never written
        ''' from caller input.
        ''' </summary>
        Private Shared ReadOnly SystemColumns As String() = {"CVE_BLOQ", "NUM_DOC", "CVE_ENC"}

        ''' <summary>
        ''' A new CLS_MAESTRA uses its default connection string, so this lookup ignores any
        ''' connection passed to the write methods; an unregistered book gives an empty string.
        ''' </summary>
        Public Shared Function GetHeaderTableName(BookName As String) As String
            Return New CLS_MAESTRA().GetHeaderTableName(BookName)
        End Function

        ''' <summary>Inserts a header (and its detail rows, if any) and returns its NUM_DOC.</summary>
        Public Shared Function InsertinBook(BookName As String, HeaderValues As List(Of CLS_FieldValues),
                                            DetailValues As List(Of List(Of CLS_FieldValues)),
                                            Optional ConnectionString As String = Nothing) As Integer
            Dim cs = Db.SystemCs(ConnectionString)
            ' Throws before anything is written if the book is unknown, has an empty TAB_ENC or is
            ' closed.
            Dim book = GetWritableBook(cs, BookName)
            Dim fields = Usable(cs, book.HeaderTableName, HeaderValues)
            ' Uniqueness is checked before the folio is taken, so a duplicate throws without
            ' advancing FOL_ACT; 0 excludes nothing, since the check already requires NUM_DOC > 0.
            CheckUnique(cs, book.HeaderTableName, fields, 0)

            ' One batch increments FOL_ACT and reads back the value before the increment: with
            ' FOL_ACT = 7 the book's row becomes 8 and this document gets NUM_DOC 7.
            Dim numDoc As Integer = Db.ToInt(Db.Scalar(cs,
                "UPDATE dbCONF_BLOQ SET FOL_ACT = FOL_ACT + 1 WHERE CVE_BLOQ = @id; SELECT FOL_ACT - 1 FROM dbCONF_BLOQ WHERE CVE_BLOQ = @id",
                "@id", book.Id))

            ' names and args stay parallel, so the column at index i binds to parameter @pi:
            ' CVE_BLOQ is @p0 and NUM_DOC is @p1.
            Dim names As New List(Of String) From {"CVE_BLOQ", "NUM_DOC"}
            Dim args As New List(Of Object) From {"@p0", book.Id, "@p1", numDoc}
            ' Creation date and user columns are added only when the caller did not give them;
            ' they are appended after Usable, so the header table needs these columns.
            fields.AddRange(Defaults(fields, {"FHA_ALTA", Now, "USUARIO", Db.CurrentUser(), "ULTIMOUSR", Db.CurrentUser()}))
            For Each f In fields
                ' The index is read before the name is appended, so the k-th field (from zero)
                ' gets @p(k+2).
                args.AddRange({"@p" & names.Count, Value(f)})
                names.Add(f.FieldName)
            Next
            ' Placeholders @p0..@p(n-1) are generated from names.Count and match the pairs in
            ' args, so values never enter the SQL text.
            Db.NonQuery(cs, String.Format("INSERT INTO {0} ({1}) VALUES ({2})", Db.Q(book.HeaderTableName),
                                          String.Join(", ", names.Select(AddressOf Db.Q)),
                                          String.Join(", ", Enumerable.Range(0, names.Count).Select(Function(i) "@p" & i))), args.ToArray())

            ' Details are written after the header row and folio increment, so a failure here
            ' leaves both in place.
            WriteDetails(cs, book, numDoc, DetailValues)
            Return numDoc
        End Function

        ''' <summary>
        ''' Updates the document NUM_DOC = Id. Detail rows, when given, replace the document's
        ''' current ones. A negative Id marks the document NUM_DOC = -Id deleted (its NUM_DOC becomes
        ''' Id). Returns Id, or 0 when no such document exists.
        ''' </summary>
        Public Shared Function UpdateinBook(BookName As String, HeaderValues As List(Of CLS_FieldValues),
                                            DetailValues As List(Of List(Of CLS_FieldValues)), Id As Integer,
                                            Optional ConnectionString As String = Nothing) As Integer
            Dim cs = Db.SystemCs(ConnectionString)
            Dim book = GetWritableBook(cs, BookName)
            Dim fields = Usable(cs, book.HeaderTableName, HeaderValues)
            ' Math.Abs makes a deletion call (Id -5) check uniqueness against every live document
            ' except 5, so a document never conflicts with its own value.
            CheckUnique(cs, book.HeaderTableName, fields, Math.Abs(Id))

            Dim sets As New List(Of String)
            ' @doc drops the sign, so the WHERE clause always targets the positive NUM_DOC; @id
            ' keeps it for the deletion write.
            Dim args As New List(Of Object) From {"@id", Id, "@doc", Math.Abs(Id)}
            ' Only the change date and last user are defaulted; the creation date and creating
            ' user stay as stored unless the caller names them.
            fields.AddRange(Defaults(fields, {"FHA_CAMBIO", Now, "ULTIMOUSR", Db.CurrentUser()}))
            For Each f In fields
                sets.Add(Db.Q(f.FieldName) & " = @p" & sets.Count)
                ' sets.Count has just grown by one, so the first field pairs with @p0.
                args.AddRange({"@p" & (sets.Count - 1), Value(f)})
            Next
            ' For Id -5 the row NUM_DOC 5 becomes -5, which drops it from CheckUnique and from
            ' readers filtering NUM_DOC > 0.
            If Id < 0 Then sets.Add("NUM_DOC = @id")
            Dim rows = Db.NonQuery(cs, String.Format("UPDATE {0} SET {1} WHERE NUM_DOC = @doc", Db.Q(book.HeaderTableName), String.Join(", ", sets)), args.ToArray())
            If rows <= 0 Then Return 0

            ' Nothing leaves details as they are, an empty list removes them all, and a book
            ' without a detail table ignores DetailValues here instead of throwing.
            If DetailValues IsNot Nothing AndAlso Not String.IsNullOrEmpty(book.DetailTableName) Then
                ' Rows are deleted and rewritten with the signed Id, so for Id -5 they match and
                ' carry NUM_DOC -5, not 5.
                Db.NonQuery(cs, "DELETE FROM " & Db.Q(book.DetailTableName) & " WHERE NUM_DOC = @id", "@id", Id)
                WriteDetails(cs, book, Id, DetailValues)
            End If
            Return Id
        End Function

        Private Shared Function GetWritableBook(cs As String, bookName As String) As CLS_BookInfo
            Dim book = BookStore.FindByName(cs, bookName)
            If book Is Nothing OrElse String.IsNullOrEmpty(book.HeaderTableName) Then
                Throw New Exception(String.Format("No existe el book '{0}'.", bookName))
            End If
            ' abierto, Activo and Alta share the value 0, so only Cerrado blocks writing.
            If book.Status = CLS_BookInfo.eStatus.Cerrado Then
                Throw New Exception(String.Format("El book '{0}' está cerrado.", bookName))
            End If
            Return book
        End Function

        Private Shared Sub WriteDetails(cs As String, book As CLS_BookInfo, numDoc As Integer, details As List(Of List(Of CLS_FieldValues)))
            ' This return comes before the detail-table check, so header-only books accept Nothing
            ' or an empty list.
            If details Is Nothing OrElse details.Count = 0 Then Return
            If String.IsNullOrEmpty(book.DetailTableName) Then
                Throw New Exception(String.Format("El book '{0}' no tiene detalle.", book.Name))
            End If
            For Each line In details
                ' Each line is filtered on its own; a line with no usable field still inserts a
                ' row holding only NUM_DOC.
                Dim fields = Usable(cs, book.DetailTableName, line)
                Dim names As New List(Of String) From {"NUM_DOC"}
                Dim args As New List(Of Object) From {"@p0", numDoc}
                For Each f In fields
                    args.AddRange({"@p" & names.Count, Value(f)})
                    names.Add(f.FieldName)
                Next
                Db.NonQuery(cs, String.Format("INSERT INTO {0} ({1}) VALUES ({2})", Db.Q(book.DetailTableName),
                                              String.Join(", ", names.Select(AddressOf Db.Q)),
                                              String.Join(", ", Enumerable.Range(0, names.Count).Select(Function(i) "@p" & i))), args.ToArray())
            Next
        End Sub

        ''' <summary>The fields the table has a column for, under the column's own spelling.</summary>
        Private Shared Function Usable(cs As String, tableName As String, values As List(Of CLS_FieldValues)) As List(Of CLS_FieldValues)
            Dim result As New List(Of CLS_FieldValues)
            If values Is Nothing Then Return result
            Dim columns = BookStore.Columns(cs, tableName)
            For Each f In values
                If f Is Nothing OrElse String.IsNullOrEmpty(f.FieldName) Then Continue For
                If SystemColumns.Contains(f.FieldName.Trim(), StringComparer.OrdinalIgnoreCase) Then Continue For
                If Not columns.Contains(f.FieldName.Trim()) Then Continue For
                ' On repeated names, ignoring case, the first occurrence wins.
                If result.Any(Function(r) String.Equals(r.FieldName, f.FieldName.Trim(), StringComparison.OrdinalIgnoreCase)) Then Continue For
                ' Text for a date column is read as a date in the current culture, whatever type the caller flagged.
                Dim isDate = columns(f.FieldName.Trim()).DataType Is GetType(DateTime) AndAlso TypeOf f.Value Is String
                ' The field takes the ColumnName the table reports; text for a date column is
                ' forced to Fecha with HasFieldType set, so Value parses it.
                result.Add(New CLS_FieldValues(columns(f.FieldName.Trim()).ColumnName, f.Value) With {.FieldType = If(isDate, FieldType.Fecha, f.FieldType), .HasFieldType = f.HasFieldType OrElse isDate})
            Next
            Return result
        End Function

        ''' <summary>The book's own columns (name, value pairs) the caller did not give a value for.</summary>
        Private Shared Function Defaults(given As List(Of CLS_FieldValues), pairs As Object()) As List(Of CLS_FieldValues)
            Dim result As New List(Of CLS_FieldValues)
            ' pairs is flat, name then value; if the caller gave ULTIMOUSR, only the other two
            ' defaults come back.
            For i As Integer = 0 To pairs.Length - 1 Step 2
                Dim name = CStr(pairs(i))
                If Not given.Any(Function(f) String.Equals(f.FieldName, name, StringComparison.OrdinalIgnoreCase)) Then result.Add(New CLS_FieldValues(name, pairs(i + 1)))
            Next
            Return result
        End Function

        ''' <summary>A field marked Unico may not repeat the value of another live document.</summary>
        Private Shared Sub CheckUnique(cs As String, tableName As String, fields As List(Of CLS_FieldValues), exceptNumDoc As Integer)
            For Each f In fields.Where(Function(x) x.HasFieldType AndAlso x.FieldType = FieldType.Unico)
                Dim v = Value(f)
                If IsDBNull(v) Then Continue For
                ' Counts live documents holding the same value, skipping the one being updated;
                ' any match throws.
                Dim count = Db.ToInt(Db.Scalar(cs, String.Format("SELECT COUNT(*) FROM {0} WHERE NUM_DOC > 0 AND NUM_DOC <> @doc AND {1} = @v", Db.Q(tableName), Db.Q(f.FieldName)),
                                                "@doc", exceptNumDoc, "@v", v))
                If count > 0 Then Throw New Exception(String.Format("El valor '{0}' del campo {1} ya existe.", v, f.FieldName))
            Next
        End Sub

        ''' <summary>
        ''' The value to store. Text given for a date, number or yes/no field is converted when it
        ''' reads as one in the current culture; anything else is stored as given.
        ''' </summary>
        Private Shared Function Value(f As CLS_FieldValues) As Object
            Dim v = f.Value
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            ' Untyped fields, and values that are not strings such as a Decimal the caller built,
            ' are stored unchanged.
            If Not f.HasFieldType OrElse TypeOf v IsNot String Then Return v
            ' Parsing uses the trimmed text, but a failed parse returns the original untrimmed
            ' string.
            Dim s = CStr(v).Trim()
            Select Case f.FieldType
                Case FieldType.Fecha, FieldType.Date, FieldType.ftDate
                    If s = String.Empty Then Return DBNull.Value
                    Dim d As DateTime
                    If DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return d
                Case FieldType.Numerico, FieldType.Numeric, FieldType.ftInt, FieldType.Decimales
                    If s = String.Empty Then Return DBNull.Value
                    Dim n As Decimal
                    ' NumberStyles.Any accepts separators, currency symbols and a sign, so under
                    ' en-US " $1,234.50 " becomes 1234.50; ftInt also yields Decimal.
                    If Decimal.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, n) Then Return n
                Case FieldType.YesNo
                    Dim b As Boolean
                    ' True or False parse in any case, and 1 and 0 are mapped; blank text is not
                    ' turned into NULL for YesNo.
                    If Boolean.TryParse(s, b) Then Return b
                    If s = "1" OrElse s = "0" Then Return s = "1"
            End Select
            ' Texto, Memo and Unico land here, as does text that did not parse.
            Return v
        End Function

    End Class

End Namespace
