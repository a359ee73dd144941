Namespace BusinessLayer

    ''' <summary>Reloads a SAT catalog book from a table (CLS_CatalogoSAT_DAL).</summary>
    Public Class CLS_CatalogoSAT_BAL

        Public Function SaveCatalog(BookName As String, Table As DataTable) As Integer
            Return New DataLayer.CLS_CatalogoSAT_DAL().SaveCatalog(BookName, Table)
        End Function

    End Class

End Namespace
