Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    ''' <summary>The PAC accounts book (eFact_ConfiguracionPAC): one row per PAC (columns PAC, UsuarioPAC, PasswordPAC).</summary>
    Public Class CLS_ConfiguracionPacBAL

        ''' <summary>
        ''' Book name that CLS_MAESTRA resolves to the physical header table in GetAll, and the book
        ''' DefaultValue inserts into.
        ''' </summary>
        Public Const BookName As String = "eFact_ConfiguracionPAC"

        ''' <summary>
        ''' Set from the system connection string when the object is created. Callers may replace it
        ''' before calling GetAll or GetConfiguracionPAC.
        ''' </summary>
        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Public Shared Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' Declares the PAC, UsuarioPAC and PasswordPAC columns, which GetAll reads back by
            ' these exact names. Renaming one here without changing GetAll breaks the row mapping.
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Configuración del PAC", "1.0.0.0", "PAC:CLAVE:50", "UsuarioPAC:TEXTO:100", "PasswordPAC:TEXTO:100")
        End Function

        ''' <summary>Creates the account row of the configured PAC (no user yet) when the book has none.</summary>
        Public Shared Sub DefaultValue()
            Dim bal As New CLS_ConfiguracionPacBAL
            ' Inserts only when GetAll finds no row with NUM_DOC > 0, so repeated calls do not add
            ' a second account row.
            If bal.GetAll().Count = 0 Then
                ' The PAC column gets the general configuration's PSECFDI as text, the same text
                ' GetConfiguracionPAC compares against. User and password stay empty until someone
                ' fills them in.
                Functions.InsertinBook(BookName, New List(Of CLS_FieldValues) From {
                    New CLS_FieldValues("PAC", MOD_General.gGeneralConfig.PSECFDI.ToString()), New CLS_FieldValues("UsuarioPAC", String.Empty),
                    New CLS_FieldValues("PasswordPAC", String.Empty)}, Nothing, bal.ConnectionString)
            End If
        End Sub

        Public Function GetAll() As List(Of CLS_ConfiguracionPacInfo)
            ' An empty table name means the book is not registered, and GetAll throws rather than
            ' returning an empty list.
            Dim table As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(BookName)
            If String.IsNullOrEmpty(table) Then Throw New Exception(String.Format("No se ha cargado el nombre de la tabla encabezado del book <{0}>", BookName))
            ' Ordering by NUM_DOC makes the first list item the lowest-numbered account, which
            ' GetConfiguracionPAC uses as its fallback. DBNull columns become empty strings.
            Return DataLayer.Sql.Table(ConnectionString, String.Format("SELECT * FROM [{0}] WHERE NUM_DOC > 0 ORDER BY NUM_DOC", table)).Rows.Cast(Of DataRow).Select(
                Function(r) New CLS_ConfiguracionPacInfo With {.Id = CInt(r("NUM_DOC")), .PAC = If(IsDBNull(r("PAC")), String.Empty, CStr(r("PAC"))),
                                                               .Usuario = If(IsDBNull(r("UsuarioPAC")), String.Empty, CStr(r("UsuarioPAC"))),
                                                               .Password = If(IsDBNull(r("PasswordPAC")), String.Empty, CStr(r("PasswordPAC")))}).ToList()
        End Function

        ''' <summary>The account of the given PAC, else of the PAC in the general configuration, else the first one.</summary>
        Public Function GetConfiguracionPAC(Optional PAC As String = Nothing) As CLS_ConfiguracionPacInfo
            Dim all As List(Of CLS_ConfiguracionPacInfo) = GetAll()
            ' An empty or Nothing argument falls back to the PSECFDI of the general configuration,
            ' as text.
            If String.IsNullOrEmpty(PAC) Then PAC = MOD_General.gGeneralConfig.PSECFDI.ToString()
            ' The comparison ignores case. For example, with rows "A" then "B", asking for "b"
            ' returns row B, and asking for "C" returns row A. Nothing is returned only when the
            ' book has no rows.
            Return If(all.FirstOrDefault(Function(c) String.Equals(c.PAC, PAC, StringComparison.OrdinalIgnoreCase)), all.FirstOrDefault())
        End Function

    End Class

    ''' <summary>The credentials CFDLib sends to a PAC.</summary>
    Public Class CLS_PAC_BAL

        Public Shared Function GetPacCredentials(PAC As Object) As CFDLib.PacService.CLS_Credentials_Info
            ' PAC must not be Nothing, because ToString is called on it. A PAC without its own row
            ' still gets the first account through the fallback in GetConfiguracionPAC.
            Dim account As CLS_ConfiguracionPacInfo = New CLS_ConfiguracionPacBAL().GetConfiguracionPAC(PAC.ToString())
            ' This is reached only when the book holds no account row at all.
            If account Is Nothing Then Throw New Exception(String.Format("No se ha configurado la cuenta del PAC <{0}>.", PAC))
            Return New CFDLib.PacService.CLS_Credentials_Info With {.Username = account.Usuario, .Password = account.Password}
        End Function

    End Class

End Namespace
