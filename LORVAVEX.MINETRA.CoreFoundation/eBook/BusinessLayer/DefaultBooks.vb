Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks

Namespace eBook.EntityObjects.DefaultBooks

    ''' <summary>The company the project belongs to (book eFact_CompanyInfo).</summary>
    Public Class CLS_CompaniaInfo
        ''' <summary>
        ''' Set from the book's NUM_DOC column when read, so it is the document number rather than a
        ''' separate key.
        ''' </summary>
        Public Property Id As Integer
        Public Property Rfc As String = String.Empty
        Public Property RazonSocial As String = String.Empty
    End Class

    ''' <summary>
    ''' Adds no members, so it holds exactly the data of CLS_CompaniaInfo and can be passed anywhere
    ''' that base type is expected.
    ''' </summary>
    Public Class CLS_CompanyInfo
        Inherits CLS_CompaniaInfo
    End Class

    ''' <summary>A supplier (book eFact_Supplier); Email holds its addresses separated by ';'.</summary>
    Public Class CLS_SupplierInfo
        Public Property Id As Integer
        Public Property Rfc As String = String.Empty
        Public Property RazonSocial As String = String.Empty
        Public Property Email As String = String.Empty
    End Class

End Namespace

Namespace eBook.BusinessLayer.DefaultBooks

    Public Class CLS_CompaniaBAL

        Public Const BookName As String = "eFact_CompanyInfo"
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        ''' <summary>
        ''' Rfc is a 13-character CLAVE at tab 0 and RazonSocial is 250 characters at tab 1;
        ''' BookDocuments.Field places them at y 5 and y 26.
        ''' </summary>
        Public Function GetCompanyInfoBookStructure(AssemblyName As String) As CLS_BookStructure
            Return BookDocuments.Structure_(AssemblyName, BookName, "Datos de la empresa", "1.0.0.0",
                                            BookDocuments.Field("Rfc", "RFC", "CLAVE", 13, 0),
                                            BookDocuments.Field("RazonSocial", "Razón social", "TEXTO", 250, 1))
        End Function

        ''' <summary>The company's data (the book's newest document), or Nothing when none was captured.</summary>
        Public Function GetCompaniaInfo() As CLS_CompaniaInfo
            ' First returns the newest live document (highest NUM_DOC), so when several were
            ' captured the latest wins; an unknown header table also gives Nothing here.
            Dim row = BookDocuments.First(ConnectionString, BookName)
            If row Is Nothing Then Return Nothing
            ' Text columns are trimmed so stored spaces do not reach callers that compare or print
            ' the RFC.
            Return New CLS_CompaniaInfo With {.Id = Db.ToInt(row("NUM_DOC")), .Rfc = Db.ToStr(row("Rfc")).Trim(), .RazonSocial = Db.ToStr(row("RazonSocial")).Trim()}
        End Function

    End Class

    Public Class CLS_SupplierBAL

        Public Const BookName As String = "eFact_Supplier"
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.SystemConnectionString

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' Email is the third header field (tab 2, length 1000), placed at y 5 + 2 × 21 = 47.
            Return BookDocuments.Structure_(AssemblyName, BookName, "Proveedores", "1.0.0.0",
                                            BookDocuments.Field("Rfc", "RFC", "CLAVE", 13, 0),
                                            BookDocuments.Field("RazonSocial", "Razón social", "TEXTO", 250, 1),
                                            BookDocuments.Field("Email", "Correos electrónicos", "TEXTO", 1000, 2))
        End Function

        ''' <summary>The supplier with this RFC (ignoring case and surrounding spaces), or Nothing.</summary>
        Public Function GetEntityObjectByRfc(Rfc As String) As CLS_SupplierInfo
            ' A blank or Nothing RFC returns Nothing without querying the book.
            If String.IsNullOrWhiteSpace(Rfc) Then Return Nothing
            ' Save stores the RFC trimmed and uppercased, so normalizing the same way lets "
            ' xaxx010101000 " find the row saved as "XAXX010101000"; if several share it, the
            ' newest is returned.
            Dim row = BookDocuments.First(ConnectionString, BookName, "Rfc", Rfc.Trim().ToUpperInvariant())
            If row Is Nothing Then Return Nothing
            Return New CLS_SupplierInfo With {.Id = Db.ToInt(row("NUM_DOC")), .Rfc = Db.ToStr(row("Rfc")).Trim(),
                                             .RazonSocial = Db.ToStr(row("RazonSocial")).Trim(), .Email = Db.ToStr(row("Email")).Trim()}
        End Function

        ''' <summary>Inserts a new supplier (Id 0) or updates it; returns its Id.</summary>
        Public Function Save(Info As CLS_SupplierInfo) As Integer
            ' A Nothing RFC is saved as an empty string; only the RFC carries a field type
            ' (Unico), while the other two go in as given.
            Dim fields As New List(Of CLS_FieldValues) From {
                New CLS_FieldValues("Rfc", If(Info.Rfc, String.Empty).Trim().ToUpperInvariant(), ModEnums.FieldType.Unico),
                New CLS_FieldValues("RazonSocial", Info.RazonSocial),
                New CLS_FieldValues("Email", Info.Email)}
            ' A positive Id updates that document; 0 or negative inserts a new one.
            If Info.Id > 0 Then
                Functions.UpdateinBook(BookName, fields, Nothing, Info.Id, ConnectionString)
            Else
                ' The new document number is written back into Info, so saving the same object
                ' again becomes an update.
                Info.Id = Functions.InsertinBook(BookName, fields, Nothing, ConnectionString)
            End If
            Return Info.Id
        End Function

    End Class

End Namespace
