Namespace eBOOK.DataLayer

    ''' <summary>Resolves a book's physical tables (dbMAESTRA.TAB_ENC / TAB_DET) from its name.</summary>
    Public Class CLS_MAESTRA

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>Header table of the book, or an empty string when no such book is registered.</summary>
        Public Function GetHeaderTableName(BookName As String) As String
            Dim book = BookStore.FindByName(ConnectionString, BookName)
            Return If(book Is Nothing, String.Empty, book.HeaderTableName)
        End Function

        ''' <summary>Detail table of the book, or an empty string when it has none or does not exist.</summary>
        Public Function GetDetailTableName(BookName As String) As String
            Dim book = BookStore.FindByName(ConnectionString, BookName)
            Return If(book Is Nothing, String.Empty, book.DetailTableName)
        End Function

    End Class

End Namespace
