Namespace DataLayer

    ''' <summary>The series book: one row per series with the next folio it hands out.</summary>
    Public Class CLS_SerieDAO

        ''' <summary>
        ''' Book name that HeaderTable resolves into the physical header table. Every query in this
        ''' class goes through that lookup.
        ''' </summary>
        Public Const BookName As String = "eFact_Series"

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Function HeaderTable() As String
            ' The table name is looked up on every call, so each GetSerie or SetNextFolio costs
            ' one extra lookup. An empty name throws here rather than producing SQL with an empty
            ' table. The name is returned in brackets so it can be placed directly into the query
            ' text.
            Dim name As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(name) Then Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", BookName))
            Return "[" & name & "]"
        End Function

        Public Function GetSerie(Serie As String, Transaction As CLS_SqlCommandWithTransaction) As CLS_SerieInfo
            ' Only rows with NUM_DOC > 0 are considered. If several rows share the series, the
            ' first row the server returns is used.
            Dim dt As DataTable = Sql.Table(ConnectionString, Transaction, String.Format("SELECT * FROM {0} WHERE NUM_DOC > 0 AND Serie = @Serie", HeaderTable()), "@Serie", Serie)
            If dt.Rows.Count = 0 Then Return Nothing
            Dim row As DataRow = dt.Rows(0)
            ' A null Descripcion becomes empty. A null NextFolio becomes 1, so a series with
            ' nothing stored yet hands out folio 1.
            Return New CLS_SerieInfo With {.Id = CInt(row("NUM_DOC")), .BookId = CInt(row("CVE_BLOQ")), .Serie = CStr(row("Serie")),
                                           .Descripcion = If(IsDBNull(row("Descripcion")), String.Empty, CStr(row("Descripcion"))),
                                           .NextFolio = If(IsDBNull(row("NextFolio")), 1L, CLng(row("NextFolio")))}
        End Function

        Public Sub SetNextFolio(Id As Integer, NextFolio As Long, Transaction As CLS_SqlCommandWithTransaction)
            ' The row is updated by Id (NUM_DOC), not by series. Passing the same transaction used
            ' for GetSerie makes the read and this write one unit.
            Sql.Execute(ConnectionString, Transaction, String.Format("UPDATE {0} SET NextFolio = @Folio WHERE NUM_DOC = @Id", HeaderTable()), "@Folio", NextFolio, "@Id", Id)
        End Sub

    End Class

End Namespace
