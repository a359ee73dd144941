Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Estuder.DataLayer

    ''' <summary>Reads the project's settings row from the Estuder catalog (dbCONFIG99).</summary>
    Public Class CLS_CONFIG99

        ''' <summary>
        ''' The default is read when the object is built. Nothing or an empty string set later still
        ''' falls back to the Estuder catalog through EstuderCs.
        ''' </summary>
        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.EstuderConnectionString

        ''' <summary>The settings, or Nothing when the table holds none.</summary>
        Public Function GetConfig() As CLS_EstuderConfigurationInfo
            ' Rows are ordered by Id and only the first is used, so with several settings rows the
            ' lowest Id wins.
            Dim rows = Db.Table(Db.EstuderCs(ConnectionString),
                                "SELECT ClientName, SmtpServer, SmtpPort, SmtpLogin, SmtpPass, SmtpSSL, AdministratorEmail, LicenseSerial FROM dbCONFIG99 ORDER BY Id")
            If rows.Rows.Count = 0 Then Return Nothing
            Dim row = rows.Rows(0)
            ' Every NULL text column comes back as an empty string. SmtpSSL is stored as a number:
            ' any non-zero value means True, and NULL reads as 0, so False.
            Return New CLS_EstuderConfigurationInfo With {
                .ClientName = Db.ToStr(row("ClientName")),
                .SmtpServer = Db.ToStr(row("SmtpServer")),
                .SmtpPort = Db.ToInt(row("SmtpPort")),
                .SmtpLogin = Db.ToStr(row("SmtpLogin")),
                .SmtpPass = Db.ToStr(row("SmtpPass")),
                .SmtpSSL = Db.ToInt(row("SmtpSSL")) <> 0,
                .AdministratorEmail = Db.ToStr(row("AdministratorEmail")),
                .LicenseSerial = Db.ToStr(row("LicenseSerial"))}
        End Function

    End Class

End Namespace

Namespace Estuder.BusinessLayer

    ''' <summary>The client's configuration (mail server, administrators, client name).</summary>
    Public Class CLS_ClientConfiguration

        Public Property ConnectionString As String = PROCNASA.GLOBAL.CONFIG.EstuderConnectionString

        Public Function GetConfig() As CLS_EstuderConfigurationInfo
            ' A new data object is built for each call and given this object's connection string,
            ' so both classes read the same catalog.
            Return New DataLayer.CLS_CONFIG99 With {.ConnectionString = ConnectionString}.GetConfig()
        End Function

    End Class

End Namespace
