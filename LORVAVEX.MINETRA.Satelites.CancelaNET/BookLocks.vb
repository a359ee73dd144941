Imports LORVAVEX.PROCNASA.DataAccess

''' <summary>Row locks taken inside a caller's transaction.</summary>
Friend Module BookLocks

    ''' <summary>
    ''' Locks the document Id of the book (its header row, and its detail rows when the book has a
    ''' detail table) by updating NUM_DOC to itself inside the transaction, so concurrent
    ''' cancellations wait for the commit instead of taking the same folio. Returns the rows locked.
    ''' </summary>
    Public Function LockBookByUpdate(BookName As String, Id As Integer, transaction As CLS_SqlCommandWithTransaction) As Integer
        Try
            Dim maestra As New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA
            Dim query As String = String.Empty
            For Each table In {maestra.GetHeaderTableName(BookName), maestra.GetDetailTableName(BookName)}
                If Not String.IsNullOrWhiteSpace(table) Then query &= $"UPDATE [{table}] SET NUM_DOC = NUM_DOC WHERE NUM_DOC = @id; "
            Next
            Return If(query.Length = 0, 0, Facturak.DataLayer.Sql.Execute(Nothing, transaction, query, "@id", Id))
        Catch ex As Exception
            Throw New Exception($"LockBookByUpdate: {ex.Message}")
        End Try
    End Function

End Module
