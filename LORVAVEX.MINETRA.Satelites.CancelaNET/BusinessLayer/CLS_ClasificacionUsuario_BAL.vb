Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects

Namespace BusinessLayer

    ''' <summary>
    ''' User classifications (book ClasificacionUsuario: Clave and Clasificacion, with the users'
    ''' initials as detail lines), which decide the pending cancellations a user sees.
    ''' </summary>
    Public Class CLS_ClasificacionUsuario_BAL

        ''' <summary>
        ''' The same name serves two purposes: it defines the book in GetBookStructure, and it finds
        ''' the book's physical tables through CLS_MAESTRA in Header and Detail.
        ''' </summary>
        Public Const BookName As String = "ClasificacionUsuario"
        Public Const TemplateVersion As String = "1.0.0.0"

        ''' <summary>
        ''' The default is read when the instance is created. Setting it before any call redirects
        ''' every query here and the table-name lookups.
        ''' </summary>
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>
        ''' The template defines Clave (mandatory, 50 characters) and Clasificacion (150) in the
        ''' header, and Usuario_ as the only detail field.
        ''' </summary>
        Public Function GetBookStructure(AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Dim bookInfo As New eBook.EntityObjects.CLS_BookInfo With {
                .Name = BookName, .Description = "Clasificación de usuarios", .Status = eBook.EntityObjects.CLS_BookInfo.eStatus.Activo}
            Dim template As New eBook.BusinessLayer.CLS_Template With {.Version = TemplateVersion, .Description = BookName}
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_ClasificacionUsuario_Info.FieldName.Clave, .Description = "Clave", .FieldType = "TEXTO", .Length = 50, .isMandatory = True, .Coord_X = 5, .Coord_Y = 5, .Width = 150})
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_ClasificacionUsuario_Info.FieldName.Clasificacion, .Description = "Clasificación", .FieldType = "TEXTO", .Length = 150, .TabIndex = 4, .Coord_X = 5, .Coord_Y = 26, .Width = 300})
            ' SectionType "D" puts Usuario_ in the detail section, one line per user. With Length
            ' 10, initials longer than 10 characters do not fit.
            template.Fields.Add(New eBook.BusinessLayer.CLS_Template_Fields With {.FieldName = CLS_ClasificacionUsuario_Info.FieldName.Details.Usuario_, .Description = "Usuario", .FieldType = "TEXTO", .Length = 10, .SectionType = "D"c, .Coord_X = 5, .Coord_Y = 5, .Width = 100})
            Return New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookInfo, $"Book {BookName}", template)
        End Function

        ''' <summary>NUM_DOC, Clave and Clasificacion of every classification.</summary>
        Public Function GetSimpleHelpTable() As DataTable
            ' The NUM_DOC > 0 filter leaves out any header row whose document number is 0 or
            ' negative.
            Return Facturak.DataLayer.Sql.Table(ConnectionString, $"SELECT NUM_DOC, Clave, Clasificacion FROM [{Header()}] WHERE NUM_DOC > 0 ORDER BY NUM_DOC")
        End Function

        ''' <summary>The classification with its users; Nothing when there is none with this Id.</summary>
        Public Function GetEntityObject(Id As Integer) As CLS_ClasificacionUsuario_Info
            ' Unlike the help table, this query has no NUM_DOC > 0 filter, so it returns whatever
            ' row has the exact Id given.
            Dim rows = Facturak.DataLayer.Sql.Table(ConnectionString, $"SELECT NUM_DOC, Clave, Clasificacion FROM [{Header()}] WHERE NUM_DOC = @id", "@id", Id)
            If rows.Rows.Count = 0 Then Return Nothing
            Return Load(rows.Rows(0))
        End Function

        ''' <summary>The classifications that list the user (by initials).</summary>
        Public Function GetUserClassifications(UserInitials As String) As List(Of CLS_ClasificacionUsuario_Info)
            ' A Nothing initials value becomes an empty string, so the parameter is never null; it
            ' then matches only detail lines whose Usuario_ is empty. The IN subquery returns a
            ' classification once even when it lists the user twice.
            Dim rows = Facturak.DataLayer.Sql.Table(ConnectionString,
                $"SELECT NUM_DOC, Clave, Clasificacion FROM [{Header()}] WHERE NUM_DOC > 0 AND NUM_DOC IN (SELECT NUM_DOC FROM [{Detail()}] WHERE Usuario_ = @user)",
                "@user", If(UserInitials, String.Empty))
            ' Load runs one more query per row to read that classification's users, so a user in
            ' five classifications costs six queries.
            Return rows.Rows.Cast(Of DataRow)().Select(AddressOf Load).ToList()
        End Function

        ''' <summary>Inserts a new classification (Id 0) or replaces the stored one and its users; returns its Id.</summary>
        Public Function Save(Info As CLS_ClasificacionUsuario_Info) As Integer
            Dim header As New List(Of CLS_FieldValues) From {
                New CLS_FieldValues(CLS_ClasificacionUsuario_Info.FieldName.Clave, Info.Clave),
                New CLS_FieldValues(CLS_ClasificacionUsuario_Info.FieldName.Clasificacion, Info.Clasificacion)}
            ' When Usuarios is Nothing it is treated as an empty list, so the save writes the
            ' header with no user lines.
            Dim details = If(Info.Usuarios, New List(Of CLS_ClasificacionUsuario_Info.DetailsInfo)).Select(
                Function(u) New List(Of CLS_FieldValues) From {New CLS_FieldValues(CLS_ClasificacionUsuario_Info.FieldName.Details.Usuario_, u.Usuario_)}).ToList()
            ' On update, the value returned is whatever UpdateinBook returns, and Info.Id is left
            ' unchanged.
            If Info.Id > 0 Then Return eBOOK.DataLayer.Functions.UpdateinBook(BookName, header, details, Info.Id, ConnectionString)
            ' The new Id is written back into Info. A second Save of the same object therefore
            ' updates the record instead of inserting a duplicate.
            Info.Id = eBOOK.DataLayer.Functions.InsertinBook(BookName, header, details, ConnectionString)
            Return Info.Id
        End Function

        Private Function Load(row As DataRow) As CLS_ClasificacionUsuario_Info
            ' DBNull in Clave or Clasificacion becomes an empty string, so callers never see
            ' DBNull in the entity.
            Dim info As New CLS_ClasificacionUsuario_Info With {
                .Id = CInt(row("NUM_DOC")), .Clave = If(IsDBNull(row("Clave")), String.Empty, CStr(row("Clave"))),
                .Clasificacion = If(IsDBNull(row("Clasificacion")), String.Empty, CStr(row("Clasificacion")))}
            ' Each user line carries its own detail row id (idDet) as well as the initials.
            info.Usuarios = Facturak.DataLayer.Sql.Table(ConnectionString, $"SELECT idDet, Usuario_ FROM [{Detail()}] WHERE NUM_DOC = @id", "@id", info.Id).
                Rows.Cast(Of DataRow)().Select(Function(d) New CLS_ClasificacionUsuario_Info.DetailsInfo With {
                    .Id = CInt(d("idDet")), .Usuario_ = If(IsDBNull(d("Usuario_")), String.Empty, CStr(d("Usuario_")))}).ToList()
            Return info
        End Function

        Private Function Header() As String
            ' A new CLS_MAESTRA resolves the table name on every call, using this instance's
            ' ConnectionString.
            Dim table = New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            ' Only the header table is checked. A missing book stops every query with this message
            ' before any SQL runs.
            If String.IsNullOrWhiteSpace(table) Then Throw New Exception($"El libro {BookName} no existe.")
            Return table
        End Function

        Private Function Detail() As String
            ' Unlike Header, this returns the detail table name without any check.
            Return New eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetDetailTableName(BookName)
        End Function

    End Class

End Namespace
