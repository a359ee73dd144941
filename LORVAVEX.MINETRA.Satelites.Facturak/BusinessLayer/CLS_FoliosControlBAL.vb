Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    ''' <summary>
    ''' The folio count: the folios bought from the PAC (eFact_FoliosControl) against the folios
    ''' used, one row each in eFact_FoliosConsumidos.
    ''' </summary>
    Public Class CLS_FoliosControlBAL

        Public Const BookName As String = "eFact_FoliosControl"

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Control de folios", "1.0.0.0", "FoliosComprados:NUMERO")
        End Function

        Private Function Table(book As String) As String
            Dim name As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(book)
            If String.IsNullOrEmpty(name) Then Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", book))
            Return "[" & name & "]"
        End Function

        ''' <summary>Creates the control record (no folios bought) when the book has none.</summary>
        Public Sub SetFoliosControl()
            Dim dt As DataTable = DataLayer.Sql.Table(ConnectionString, String.Format("SELECT NUM_DOC FROM {0} WHERE NUM_DOC > 0", Table(BookName)))
            If dt.Rows.Count = 0 Then
                Functions.InsertinBook(BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("FoliosComprados", 0)}, Nothing, ConnectionString)
            End If
        End Sub

        ''' <summary>
        ''' Bought and used folios. Inside a transaction one folio is used first (a row of
        ''' eFact_FoliosConsumidos), so the count includes the operation about to run and a rollback
        ''' gives it back. Nothing when there is no control record.
        ''' </summary>
        Public Function GetFoliosControl(Optional Transaction As CLS_SqlCommandWithTransaction = Nothing) As CLS_FoliosControlInfo
            Dim control As DataTable = DataLayer.Sql.Table(ConnectionString, Transaction, String.Format("SELECT NUM_DOC, FoliosComprados FROM {0} WHERE NUM_DOC > 0 ORDER BY NUM_DOC", Table(BookName)))
            If control.Rows.Count = 0 Then Return Nothing
            Dim consumed As String = Table(CLS_FoliosConsumidos_BAL.BookName)
            If Transaction IsNot Nothing Then
                Dim last As DataTable = DataLayer.Sql.Table(ConnectionString, Transaction, String.Format("SELECT MAX(NUM_DOC) AS Ultimo FROM {0}", consumed))
                Dim numDoc As Integer = If(IsDBNull(last.Rows(0)(0)), 0, CInt(last.Rows(0)(0))) + 1
                DataLayer.Sql.Execute(ConnectionString, Transaction, String.Format("INSERT INTO {0} (NUM_DOC, FHA_ALTA, USUARIO, Fecha) VALUES (@Num, @Fecha, @Usuario, @Fecha)", consumed),
                                      "@Num", numDoc, "@Fecha", Date.Now, "@Usuario", If([GLOBAL].gUsuario Is Nothing, String.Empty, [GLOBAL].gUsuario.Login))
            End If
            Dim count As DataTable = DataLayer.Sql.Table(ConnectionString, Transaction, String.Format("SELECT COUNT(*) AS Total FROM {0} WHERE NUM_DOC > 0", consumed))
            Dim row As DataRow = control.Rows(0)
            Return New CLS_FoliosControlInfo With {.Id = CInt(row("NUM_DOC")),
                .FoliosComprados = If(IsDBNull(row("FoliosComprados")), 0, CDbl(row("FoliosComprados"))),
                .FolioConsumidos = CDbl(count.Rows(0)(0))}
        End Function

    End Class

    ''' <summary>The book of used folios (one row per PAC operation that used a folio).</summary>
    Public Class CLS_FoliosConsumidos_BAL

        Public Const BookName As String = "eFact_FoliosConsumidos"

        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Folios consumidos", "1.0.0.0", "Fecha:FECHA")
        End Function

    End Class

End Namespace
