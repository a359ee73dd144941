Namespace eBook.BusinessLayer

    ''' <summary>
    ''' Base of a module's table check (CHK): the module lists its books in GetDefaultBookStruct and
    ''' ExecuteAssemblyBookStructure creates each one (or adds the columns it lacks), noting every
    ''' book in ProgressTable and raising ProgressPercent as it goes.
    ''' </summary>
    Public MustInherit Class CLS_AssemblyStructure

        ''' <summary>One row per book: Libro, Descripcion, Estado.</summary>
        Public ReadOnly Property ProgressTable As DataTable

        Public Event ProgressPercent(percent As Short)

        Public Sub New()
            ProgressTable = New DataTable("Progress")
            ProgressTable.Columns.Add("Libro", GetType(String))
            ProgressTable.Columns.Add("Descripcion", GetType(String))
            ProgressTable.Columns.Add("Estado", GetType(String))
        End Sub

        ''' <summary>Creates or completes every book of the module; returns how many were processed.</summary>
        Public Overridable Function ExecuteAssemblyBookStructure() As Integer
            Dim structures = GetDefaultBookStruct()
            If structures Is Nothing Then Return 0
            Dim book As New eBOOK.BusinessLayer.CLS_Book()
            Dim done As Integer = 0
            For Each item In structures.Where(Function(s) s IsNot Nothing AndAlso s.BookInfo IsNot Nothing)
                Dim row = ProgressTable.Rows.Add(item.BookInfo.Name, item.BookInfo.Description, "Verificando")
                Dim existed = book.ChkifBookExists(item.BookInfo.Name)
                book.CreateBook(item)
                row("Estado") = If(existed, "Verificado", "Creado")
                done += 1
                RaiseEvent ProgressPercent(CShort(done * 100 \ structures.Count))
            Next
            Return done
        End Function

        Public Overridable Function GetDefaultBookStruct() As List(Of CLS_BookStructure)
            Return New List(Of CLS_BookStructure)()
        End Function

        Public Overridable Function GetAssemblyName() As String
            Return String.Empty
        End Function

        Public Overridable Function GetAssemblyDescription() As String
            Return String.Empty
        End Function

        Public Overridable Function GetAssemblyIcon() As Drawing.Image
            Return Nothing
        End Function

        Public Overridable Function GetAssemblyUrl() As String
            Return String.Empty
        End Function

    End Class

End Namespace
