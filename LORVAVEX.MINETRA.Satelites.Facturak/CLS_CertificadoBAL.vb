Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports CertificatesCore = LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core

''' <summary>The CSD certificates book (eFact_Certificates) as CertificatesSAT keeps it.</summary>
Public Class CLS_CertificadoBAL

    Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

    ''' <summary>
    ''' Each call makes a fresh CertificatesSAT structure object bound to this instance's
    ''' ConnectionString.
    ''' </summary>
    Private Function Structures() As CertificatesCore.BusinessLayer.DBS.CLS_BookStructure_Cetificate_BAL
        Return New CertificatesCore.BusinessLayer.DBS.CLS_BookStructure_Cetificate_BAL With {.ConnectionString = ConnectionString}
    End Function

    Public Function GetCertificateBookStructure(AssemblyName As String) As CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Return Structures().GetCertificateBookStructure(AssemblyName)
    End Function

    Public Function CheckIfBookExists() As Boolean
        ' Only the book's name is needed here, so the assembly name is left empty.
        Dim book As String = GetCertificateBookStructure(String.Empty).BookInfo.Name
        Return New CLS_Book With {.ConnectionString = ConnectionString}.ChkifBookExists(book)
    End Function

    ''' <summary>Adds the columns the book lacks.</summary>
    Public Sub CheckFields()
        CreateBook()
    End Sub

    Public Sub CreateBook()
        Call New CLS_Book With {.ConnectionString = ConnectionString}.CreateBook(GetCertificateBookStructure(String.Empty))
    End Sub

    Public Sub AlterTableCertificateTable()
        ' CertificatesSAT's own alteration runs first; the loop below then adds four more columns.
        Structures().AlterTableCertificateTable()
        ' CertificatesSAT's DAL also reads and writes the key and certificate files' bytes and passwords.
        Dim table As String = New CoreFoundation.eBOOK.DataLayer.CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName(GetCertificateBookStructure(String.Empty).BookInfo.Name)
        For Each column In {"KeyFileBytes image", "CetificateFileBytes image", "Password nvarchar(250)", "PfxPassword nvarchar(250)"}
            ' Each entry has the form "name type", and the part before the first space is the
            ' column name; for example, "Password nvarchar(250)" gives Password.
            Dim name As String = column.Split(" "c)(0)
            ' Because of IF NOT EXISTS, each ADD runs only for a missing column, so calling this
            ' again changes nothing.
            DataLayer.Sql.Execute(ConnectionString, Nothing, String.Format("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @t AND COLUMN_NAME = @c) ALTER TABLE [{0}] ADD {1}", table, column), "@t", table, "@c", name)
        Next
    End Sub

    ''' <summary>The active certificate valid on the date, or Nothing.</summary>
    Public Function GetCertificadoActivo(Fecha As Date) As CLS_CertificadoInfo
        Dim found As CertificatesCore.EntityObjects.CLS_CertificadoInfo =
            New CertificatesCore.BusinessLayer.CLS_Certificate_BAL With {.ConnectionString = ConnectionString}.GetCertificadoActivo(Fecha)
        ' When no certificate is found, Nothing is passed back as well.
        If found Is Nothing Then Return Nothing
        Dim info As New CLS_CertificadoInfo
        ' Facturak's CLS_CertificadoInfo inherits the CertificatesSAT type, so each readable and
        ' writable property of the base is copied onto a new derived object; read-only properties
        ' are skipped.
        For Each prop In GetType(CertificatesCore.EntityObjects.CLS_CertificadoInfo).GetProperties()
            If prop.CanRead AndAlso prop.CanWrite Then prop.SetValue(info, prop.GetValue(found, Nothing), Nothing)
        Next
        Return info
    End Function

End Class
