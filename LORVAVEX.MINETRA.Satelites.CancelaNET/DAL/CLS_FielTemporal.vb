Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.SecurityAuditing.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Namespace DAL

    ''' <summary>
    ''' Rows of the book Aud_FielTemporal (the temporary FIEL: RFC, certificate and key paths,
    ''' private-key password, expiry in ValidoHasta). Its header table is named after the book.
    ''' The entity's NoSerie, DesActivaAuto, ContrasenaSAT, AppName and Configuration have no
    ''' column in that book and are not stored.
    ''' </summary>
    Public Class CLS_FielTemporal

        ''' <summary>
        ''' Serves both as the book name passed to InsertinBook and as the table name written
        ''' straight into every SQL statement below, so the book and its table must share this name.
        ''' </summary>
        Public Const BookName As String = "Aud_FielTemporal"

        ''' <summary>
        ''' Every insert, delete and read in this class goes through this connection string, so it
        ''' has to be set before any of them is called.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>Inserts the FIEL and returns its Num_Doc.</summary>
        Public Function CreateNew(Info As CLS_FielTemporalInfo) As Integer
            ' Only these four values and the optional expiry are written; the entity's other
            ' properties have no column and are dropped here.
            Dim fields As New List(Of CLS_FieldValues) From {
                New CLS_FieldValues(CLS_FielTemporalInfo.FieldNames.RFC, Info.RFC),
                New CLS_FieldValues(CLS_FielTemporalInfo.FieldNames.RutaCertificado, Info.RutaCertificado),
                New CLS_FieldValues(CLS_FielTemporalInfo.FieldNames.RutaKey, Info.RutaKey),
                New CLS_FieldValues(CLS_FielTemporalInfo.FieldNames.ClavePrivada, Info.ClavePrivada)}
            ' A FechaVencimiento left at Date.MinValue means no expiry, so ValidoHasta is not sent
            ' at all; Read turns a null or missing ValidoHasta back into Date.MinValue, so the
            ' value round-trips.
            If Info.FechaVencimiento > Date.MinValue Then fields.Add(New CLS_FieldValues("ValidoHasta", Info.FechaVencimiento))
            ' The new Num_Doc is also written back into Info.Id, so the caller's object carries
            ' its key after the insert.
            Info.Id = CoreFoundation.eBOOK.DataLayer.Functions.InsertinBook(BookName, fields, Nothing, ConnectionString)
            Return Info.Id
        End Function

        Public Function Create(Info As CLS_FielTemporalInfo) As Boolean
            ' Success means InsertinBook returned a key above zero.
            Return CreateNew(Info) > 0
        End Function

        Public Function CreateBulk(Infos As List(Of CLS_FielTemporalInfo)) As Boolean
            ' All stops at the first FIEL that fails; the ones already inserted stay stored and
            ' the rest are not tried.
            Return Infos.All(AddressOf Create)
        End Function

        Public Function Delete(Info As CLS_FielTemporalInfo) As Boolean
            ' The existence check runs before the DELETE, so the result says whether a row was
            ' there to remove; the DELETE is sent either way.
            Dim existed = RetrieveId(Info.Id) IsNot Nothing
            Facturak.DataLayer.Sql.Execute(ConnectionString, Nothing, $"DELETE FROM {BookName} WHERE Num_Doc = @id", "@id", Info.Id)
            Return existed
        End Function

        Public Function DeleteBulk(Infos As List(Of CLS_FielTemporalInfo)) As Boolean
            Return Infos.All(AddressOf Delete)
        End Function

        ''' <summary>Every stored FIEL, ordered by the given column (Num_Doc when none).</summary>
        Public Function RetrieveBulk(OrderField As String) As List(Of CLS_FielTemporalInfo)
            ' Closing brackets are doubled so the name stays inside the bracket quoting of the
            ' ORDER BY; for example, a]b becomes [a]]b].
            Dim order = If(String.IsNullOrWhiteSpace(OrderField), CLS_FielTemporalInfo.FieldNames.Id, OrderField).Replace("]", "]]")
            ' Only rows with a Num_Doc above zero are returned.
            Return Read($"SELECT * FROM {BookName} WHERE Num_Doc > 0 ORDER BY [{order}]")
        End Function

        Public Function RetrieveId(Id As Integer) As CLS_FielTemporalInfo
            ' FirstOrDefault gives Nothing when no row has that Num_Doc.
            Return Read($"SELECT * FROM {BookName} WHERE Num_Doc = @id", "@id", Id).FirstOrDefault()
        End Function

        ''' <summary>The row whose identity key (CVE_ENC) is the one given.</summary>
        Public Function RetrieveIdentity(Id As Integer) As CLS_FielTemporalInfo
            Return Read($"SELECT * FROM {BookName} WHERE CVE_ENC = @id", "@id", Id).FirstOrDefault()
        End Function

        ''' <summary>
        ''' The rows matching the given values, joined by AND or OR; IsEqual IsFalse negates each
        ''' comparison and IsLike IsTrue compares with LIKE. Only the values the book has a column
        ''' for (Id, RFC, RutaCertificado, RutaKey, ClavePrivada) filter.
        ''' </summary>
        Public Function RetrieveByAttributes(IsEqual As enum_BooleanOperators, IsLike As enum_BooleanOperators, ConcatCondition As enum_ConcatenateConditions,
                                             Id As CLS_DBBaseInfo.Field(Of Integer), Description As CLS_DBBaseInfo.Field(Of String), SecurityToken As CLS_DBBaseInfo.Field(Of String),
                                             RFC As CLS_DBBaseInfo.Field(Of String), Curp As CLS_DBBaseInfo.Field(Of String), RegContribuyente As CLS_DBBaseInfo.Field(Of String),
                                             RazonSocial As CLS_DBBaseInfo.Field(Of String), RespSocio As CLS_DBBaseInfo.Field(Of String), NoSerie As CLS_DBBaseInfo.Field(Of String),
                                             FechaDesActiva As CLS_DBBaseInfo.Field(Of Date), DesActivaAuto As CLS_DBBaseInfo.Field(Of Boolean), FielVigente As CLS_DBBaseInfo.Field(Of Boolean),
                                             TipoFiel As CLS_DBBaseInfo.Field(Of String), RutaCertificado As CLS_DBBaseInfo.Field(Of String), RutaKey As CLS_DBBaseInfo.Field(Of String),
                                             ClavePrivada As CLS_DBBaseInfo.Field(Of String), ContrasenaSAT As CLS_DBBaseInfo.Field(Of String), eKey As CLS_DBBaseInfo.Field(Of String),
                                             eCertificate As CLS_DBBaseInfo.Field(Of String)) As List(Of CLS_FielTemporalInfo)
            Dim filters As New List(Of String)
            Dim args As New List(Of Object)
            ' Each call adds one condition and a name/value pair of arguments, so the parameter
            ' number is taken from args.Count before the pair is added. For example, with RFC and
            ' RutaKey given, IsLike IsTrue and IsEqual IsFalse, the conditions become NOT ([RFC]
            ' LIKE @p0) and NOT ([RutaKey] LIKE @p2).
            Dim compare = Sub(column As String, value As Object)
                              Dim op = If(IsLike = enum_BooleanOperators.IsTrue, "LIKE", "=")
                              Dim test = $"[{column}] {op} @p{args.Count}"
                              filters.Add(If(IsEqual = enum_BooleanOperators.IsFalse, $"NOT ({test})", test))
                              args.AddRange({$"@p{args.Count}", value})
                          End Sub
            ' Arguments given as Nothing add no condition. The remaining parameters have no column
            ' in the book and are ignored.
            If Id IsNot Nothing Then compare(CLS_FielTemporalInfo.FieldNames.Id, Id.Value)
            If RFC IsNot Nothing Then compare(CLS_FielTemporalInfo.FieldNames.RFC, RFC.Value)
            If RutaCertificado IsNot Nothing Then compare(CLS_FielTemporalInfo.FieldNames.RutaCertificado, RutaCertificado.Value)
            If RutaKey IsNot Nothing Then compare(CLS_FielTemporalInfo.FieldNames.RutaKey, RutaKey.Value)
            If ClavePrivada IsNot Nothing Then compare(CLS_FielTemporalInfo.FieldNames.ClavePrivada, ClavePrivada.Value)
            Dim joiner = If(ConcatCondition = enum_ConcatenateConditions.OrCondition, " OR ", " AND ")
            ' The joined conditions are wrapped in parentheses before being ANDed to Num_Doc > 0,
            ' so an OR cannot slip past that guard. With no conditions, every row with a positive
            ' Num_Doc is returned.
            Dim where = If(filters.Count = 0, String.Empty, $" AND ({String.Join(joiner, filters)})")
            Return Read($"SELECT * FROM {BookName} WHERE Num_Doc > 0{where}", args.ToArray())
        End Function

        Private Function Read(sql As String, ParamArray args As Object()) As List(Of CLS_FielTemporalInfo)
            ' Id is converted with CInt and so must be a non-null integer. The text columns and
            ' ValidoHasta tolerate being absent or null, which lets SELECT * results with fewer
            ' columns still map.
            Return Facturak.DataLayer.Sql.Table(ConnectionString, sql, args).Rows.Cast(Of DataRow)().Select(Function(row) New CLS_FielTemporalInfo With {
                .Id = CInt(row(CLS_FielTemporalInfo.FieldNames.Id)),
                .RFC = Text(row, CLS_FielTemporalInfo.FieldNames.RFC),
                .RutaCertificado = Text(row, CLS_FielTemporalInfo.FieldNames.RutaCertificado),
                .RutaKey = Text(row, CLS_FielTemporalInfo.FieldNames.RutaKey),
                .ClavePrivada = Text(row, CLS_FielTemporalInfo.FieldNames.ClavePrivada),
                .FechaVencimiento = If(row.Table.Columns.Contains("ValidoHasta") AndAlso Not IsDBNull(row("ValidoHasta")), CDate(row("ValidoHasta")), Date.MinValue)}).ToList()
        End Function

        ''' <summary>
        ''' Gives an empty string rather than Nothing when the column is missing or holds DBNull.
        ''' </summary>
        Private Shared Function Text(row As DataRow, column As String) As String
            Return If(row.Table.Columns.Contains(column) AndAlso Not IsDBNull(row(column)), CStr(row(column)), String.Empty)
        End Function

    End Class

End Namespace
