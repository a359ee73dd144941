Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports BackofficeCore.DataLayer
Imports BackofficeCore.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer
Imports FielBAL = LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer.CLS_FielTemporal_BAL
Imports LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer.DBS
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports ServerZeroClientDemo.Classes
Imports Xunit
Imports FieldType = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType

''' <summary>014: the ServerZero client configuration file.</summary>
Public Class ServerZeroClientDemoTests

    <Fact>
    Public Sub SavedClientConfigurationLoadsBackWithTheSameValues()
        ' Saves through the shared helper and then reads back through its counterpart, so the test
        ' covers the whole round trip.
        Funciones.SaveServerZeroClientConfig(New CLS_ServerZeroClient.ConnectionInfo With {.Server = "127.0.0.1", .Port = 9123})

        Dim loaded = Funciones.LoadServerZeroClientConfig()

        Assert.Equal("127.0.0.1", loaded.Server)
        Assert.Equal(9123, loaded.Port)
    End Sub

End Class

''' <summary>009: CSD certificates and the FIEL check.</summary>
Public Class CertificatesSATTests

    <Fact>
    Public Sub SavedCsdIsTheActiveCertificateOnlyInsideItsValidity()
        ' The connection string is also needed below to resolve the certificate book's header
        ' table.
        Dim cs = TestDb.ConnectionString
        Dim structureBAL As New CLS_BookStructure_Cetificate_BAL()
        TestDb.CreateBook(structureBAL.GetCertificateBookStructure("Tests"))
        ' The certificate book is created first and its table is then altered through the BAL, in
        ' that order, before the extra columns are added.
        structureBAL.AlterTableCertificateTable()
        ' The remaining columns the certificate DAL reads and writes (the table check's own
        ' certificate structure has them).
        Dim table = New CLS_MAESTRA() With {.ConnectionString = cs}.GetHeaderTableName("eFact_Certificates")
        TestDb.Execute($"ALTER TABLE {table} ADD Password nvarchar(250), PfxPassword nvarchar(250), KeyFileBytes image, CetificateFileBytes image")
        ' The certificate became valid ten days ago and expires twenty days from today, which the
        ' three lookups below probe.
        Dim files = TestCertificates.MakeCertificate("30001000000500003416", Today.AddDays(-10), Today.AddDays(20), "12345678a")

        ' The .cer and .key files are opened with their password and turned into the record that
        ' is saved next.
        Dim csd = New FielBAL().ProcessCertificatePrivateFile(files.Cer, files.Key, "12345678a")
        ' Save returns the new id, which the active-certificate lookup must match.
        Dim id = New CLS_Certificate_BAL().Save(csd)

        ' Today falls inside the validity window, so this is the certificate expected.
        Dim active = New CLS_Certificate_BAL().GetCertificadoActivo(Today)
        Assert.Equal(id, active.Id)
        Assert.Equal("30001000000500003416", active.SerialNumber)
        ' The stored PFX opened with its stored password must contain the private key, not only
        ' the public certificate.
        Assert.True(New X509Certificate2(active.PfxFile, active.PfxPassword).HasPrivateKey)
        ' 25 days ahead is past the 20-day expiry, so no certificate is active then.
        Assert.Null(New CLS_Certificate_BAL().GetCertificadoActivo(Today.AddDays(25)))
        ' 15 days back is before the start ten days ago, so again none is active.
        Assert.Null(New CLS_Certificate_BAL().GetCertificadoActivo(Today.AddDays(-15)))
    End Sub

    <Fact>
    Public Sub FielCheckRefusesAPrivateKeyWithAWrongPassword()
        Dim files = TestCertificates.MakeCertificate("00001000000700000001", Today.AddDays(-1), Today.AddYears(4), "clave-buena")

        ' Assert.Throws(Of Exception) requires exactly System.Exception, not a subclass. The check
        ' must therefore raise a plain Exception carrying the message below.
        Dim ex = Assert.Throws(Of Exception)(Sub() Call New FielBAL().GetFIELInfoByTempFile(0, files.Cer, files.Key, "clave-mala"))

        Assert.Equal("Contraseña incorrecta", ex.Message)
    End Sub

    <Fact>
    Public Sub FielCheckRefusesAKeyThatIsNotTheCertificates()
        ' The two certificates share a password but have different key pairs, so pairing one's
        ' certificate with the other's key cannot match.
        Dim first = TestCertificates.MakeCertificate("00001000000700000002", Today.AddDays(-1), Today.AddYears(4), "clave")
        Dim second = TestCertificates.MakeCertificate("00001000000700000003", Today.AddDays(-1), Today.AddYears(4), "clave")

        Dim ex = Assert.Throws(Of Exception)(Sub() Call New FielBAL().GetFIELInfoByTempFile(0, first.Cer, second.Key, "clave"))

        Assert.Equal("Llave Publica y Privada no corresponden.", ex.Message)
    End Sub

End Class

''' <summary>009: the FIEL expiry e-mail to the administrators (SMTP sink in CANCELANET_SMTP_PORT / _DIR).</summary>
Public Class CertificateExpiryMailTests

    <Fact>
    Public Sub FielCloseToExpiryIsMailedToEveryAdministratorOnlyInsideTheWarningDays()
        ' The value is discarded; the property is only read before any row or book is written.
        Dim unused = TestDb.ConnectionString
        ' Inserts the mail settings row: the server is the local sink on the test port, and the
        ' two administrator addresses are separated by a semicolon.
        Using conn As New SqlConnection(TestDb.EstuderConnectionString), cmd As New SqlCommand("INSERT INTO dbCONFIG99 (ClientName, SmtpServer, SmtpPort, SmtpLogin, SmtpPass, SmtpSSL, AdministratorEmail) VALUES " &
                "('Empresa de pruebas', '127.0.0.1', @port, 'avisos@empresa.test', '', 0, 'admin1@empresa.test;admin2@empresa.test')", conn)
            ' The sink port comes from the environment. CInt throws if the variable is missing or
            ' not a number.
            cmd.Parameters.AddWithValue("@port", CInt(Environment.GetEnvironmentVariable("CANCELANET_SMTP_PORT")))
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
        TestDb.CreateBook(New CLS_BookStructure_FielTemporal_BAL().GetBookStructure("Tests"))
        ' The FIEL expires five and a half days from now, which sits between the two warning
        ' windows tried below.
        Call New FielBAL().Save(New LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects.CLS_FielTemporalInfo With {
            .RFC = "XAXX010101000", .RutaCertificado = "fiel.cer", .RutaKey = "fiel.key", .ClavePrivada = "clave",
            .ValidoDe = Now.AddYears(-4), .ValidoHasta = Now.AddDays(5).AddHours(12)})
        ' Delivered messages are read from the sink directory's "new" subfolder.
        Dim inbox = IO.Path.Combine(Environment.GetEnvironmentVariable("CANCELANET_SMTP_DIR"), "new")
        ' Mails already present are remembered, so only mail produced by this test is counted.
        Dim before = IO.Directory.GetFiles(inbox)

        ' With a 3-day warning, 5.5 days left is outside the window, so no new file may appear.
        Call New CLS_MailCertificate_BAL With {.DiasAvisos = 3}.SendMailFIEL()
        Assert.Empty(IO.Directory.GetFiles(inbox).Except(before))
        ' With a 30-day warning, the same FIEL falls inside, and one mail is expected.
        Call New CLS_MailCertificate_BAL With {.DiasAvisos = 30}.SendMailFIEL()

        ' Single demands exactly one new message, so both administrators must be on the same mail.
        Dim mail = IO.File.ReadAllText(IO.Directory.GetFiles(inbox).Except(before).Single())
        ' The semicolon-separated list from the settings row must come out as a comma-separated To
        ' header.
        Assert.Contains("To: admin1@empresa.test, admin2@empresa.test", mail)
        ' The body starts after the first blank line (two LFs). It is base64, so line breaks are
        ' stripped before decoding it as UTF-8.
        Dim body = Text.Encoding.UTF8.GetString(Convert.FromBase64String(mail.Substring(mail.IndexOf(vbLf & vbLf)).Replace(vbLf, "").Replace(vbCr, "")))
        ' Five and a half days remaining is expected to show as 5 days.
        Assert.Contains("le quedan <u><strong>5 </strong></u> días", body)
    End Sub

End Class

''' <summary>008 and AuditaNET: the CFDI master books.</summary>
Public Class MaestraTests

    ''' <summary>A customer's CFDI in AuditaNET's gMaestraSAT, or with suffix "" in Guardata's gMaestra.</summary>
    Private Shared Function AddCfdi(uuid As String, rfcReceptor As String, tipo As String, total As Double, fecha As Date, cancelado As Boolean, Optional xml As String = "", Optional suffix As String = "SAT") As Integer
        ' Every field name gets the suffix, so the same helper fills either master book. The total
        ' goes out with InvariantCulture so the decimal separator is always a dot. Cancelado goes
        ' out as "1" or "0".
        Dim values As New List(Of CLS_FieldValues) From {
            New CLS_FieldValues("UUID" & suffix, uuid), New CLS_FieldValues("RFCReceptor" & suffix, rfcReceptor),
            New CLS_FieldValues("RazonSocialReceptor" & suffix, "Cliente " & rfcReceptor), New CLS_FieldValues("Origen" & suffix, "Clientes"),
            New CLS_FieldValues("TipoComprobante" & suffix, tipo), New CLS_FieldValues("Total" & suffix, total.ToString(Globalization.CultureInfo.InvariantCulture), FieldType.Numeric),
            New CLS_FieldValues("Subtotal" & suffix, total.ToString(Globalization.CultureInfo.InvariantCulture), FieldType.Numeric),
            New CLS_FieldValues("FechaFacturacion" & suffix, fecha.ToString("yyyy-MM-dd HH:mm:ss"), FieldType.Date),
            New CLS_FieldValues("Cancelado" & suffix, If(cancelado, "1", "0"), FieldType.Numeric), New CLS_FieldValues("XML" & suffix, xml, FieldType.Memo)}
        ' The book is "gMaestraSAT" with the default suffix and "gMaestra" when the suffix is "".
        ' The document number is returned.
        Return Functions.InsertinBook("gMaestra" & suffix, values, Nothing)
    End Function

    ''' <summary>Runs the EXEC text a top-20 script returns for the dates and gives its rows.</summary>
    Private Shared Function RunTop20(exec As String, cs As String, fechaInicial As Date, fechaFinal As Date) As DataTable
        Dim ranking As New DataTable
        ' The generated text runs as a plain command with the two dates bound as parameters. The
        ' reader's result set is loaded in full before the connection closes.
        Using conn As New SqlConnection(cs), cmd As New SqlCommand(exec, conn)
            cmd.Parameters.AddWithValue("@FechaInicial", fechaInicial)
            cmd.Parameters.AddWithValue("@FechaFinal", fechaFinal)
            conn.Open()
            ranking.Load(cmd.ExecuteReader())
        End Using
        Return ranking
    End Function

    ''' <summary>The ranking's RFCs and net totals, in its order.</summary>
    Private Shared Sub AssertRanking(ranking As DataTable, rfcs As String(), totals As Double())
        ' Both arrays keep the ranking's row order, so the expected arrays must be in rank order
        ' too.
        Assert.Equal(rfcs, ranking.Rows.Cast(Of DataRow).Select(Function(r) r("RFC").ToString()).ToArray())
        Assert.Equal(totals, ranking.Rows.Cast(Of DataRow).Select(Function(r) Convert.ToDouble(r("Total"))).ToArray())
    End Sub

    Private Shared Sub CreateMaestraSAT()
        Dim unused = TestDb.ConnectionString
        TestDb.CreateBook(New CLS_gMaestraSAT_BAL().GetBookStructure("Tests"))
    End Sub

    <Fact>
    Public Sub GetXMLReturnsTheXmlStoredForTheUUID()
        CreateMaestraSAT()
        Dim uuid = Guid.NewGuid().ToString().ToUpper()
        ' Two CFDIs for the same receptor, each with its own XML, so GetXML has to pick by UUID.
        AddCfdi(uuid, "XAXX010101000", "ingreso", 116, Today, False, "<cfdi:Comprobante Total=""116""/>")
        AddCfdi(Guid.NewGuid().ToString().ToUpper(), "XAXX010101000", "ingreso", 50, Today, False, "<cfdi:Comprobante Total=""50""/>")

        Dim bal As CLS_gMaestraBAL = New CLS_gMaestraSAT_BAL()

        Assert.Equal("<cfdi:Comprobante Total=""116""/>", bal.GetXML(uuid))
        ' An unknown UUID yields an empty string rather than Nothing.
        Assert.Equal("", bal.GetXML(Guid.NewGuid().ToString()))
    End Sub

    ''' <summary>
    ''' A catalog made from sql/eBook.sql and sql/Guardata.sql (gMaestra, eClient); with suffix "SAT",
    ''' AuditaNET's master and comprobante books added the way the table check makes them.
    ''' </summary>
    Private Shared Function GuardataCatalog(suffix As String) As String
        ' The catalog is made from the shipped scripts, so eClient and gMaestra come from
        ' Guardata.sql rather than from a structure.
        Dim cs = TestDb.ShippedCatalog("eBook.sql", "Guardata.sql")
        ' With a suffix, the SAT master and comprobante books are added as books. Without one,
        ' only the comprobante book is needed, since gMaestra already exists.
        If suffix <> "" Then
            Call New CLS_Book().CreateBook(New CLS_gMaestraSAT_BAL().GetBookStructure("Tests"))
            Call New CLS_Book().CreateBook(New CLS_gComproanteSAT_BAL().GetBookStructure("Tests"))
        Else
            Call New CLS_Book().CreateBook(New CLS_gComprobanteBAL().GetBookStructure("Tests"))
        End If
        Return cs
    End Function

    <Theory>
    <InlineData("")>
    <InlineData("SAT")>
    Public Sub Top20CustomerProcedureRanksCustomersByNetSalesBetweenTwoDates(suffix As String)
        Dim cs = GuardataCatalog(suffix)
        ' Only these three RFCs are registered customers. DDD, used below, is not registered and
        ' is expected to be left out of the ranking.
        For Each rfc In {"AAA010101AAA", "BBB010101BBB", "CCC010101CCC"}
            Functions.InsertinBook("eClient", New List(Of CLS_FieldValues) From {New CLS_FieldValues("RFC", rfc)}, Nothing)
        Next
        ' Mid-month at 17:30. V-2 falls five days later, V-3 six days later (on the window's last
        ' day), and V-5 two months later.
        Dim day As New Date(2026, 3, 15, 17, 30, 0)
        AddCfdi("V-1", "AAA010101AAA", "ingreso", 1000, day, False, suffix:=suffix)
        AddCfdi("V-2", "BBB010101BBB", "ingreso", 3000, day.AddDays(5), False, suffix:=suffix)
        AddCfdi("V-3", "BBB010101BBB", "egreso", 500, day.AddDays(6), False, suffix:=suffix)
        AddCfdi("V-4", "CCC010101CCC", "ingreso", 5000, day, True, suffix:=suffix)
        AddCfdi("V-5", "AAA010101AAA", "ingreso", 9000, day.AddMonths(2), False, suffix:=suffix)
        AddCfdi("V-6", "DDD010101DDD", "ingreso", 800, day, False, suffix:=suffix)

        Dim fields = If(suffix = "", New CLS_gMaestraInfo.FieldNames(), New CLS_gMaestraSATFieldNames())
        ' 0 is passed for the plain books and 1 for the SAT books, always paired with the matching
        ' field-name set.
        Dim exec = New CLS_gMaestraDAL().GerReporteVentasClientes8020GenericScript(If(suffix = "", 0, 1), fields)
        ' The window opens at noon on the 1st and its end has no time of day. V-3, at 17:30 on the
        ' 21st, is still expected inside.
        Dim ranking = RunTop20(exec, cs, New Date(2026, 3, 1, 12, 0, 0), New Date(2026, 3, 21))

        ' BBB: ingreso 3000 minus egreso 500 = 2500. AAA: 1000, because its 9000 is outside the
        ' window. CCC is cancelled, and DDD is not a customer.
        AssertRanking(ranking, {"BBB010101BBB", "AAA010101AAA"}, {2500.0, 1000.0})
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("SAT")>
    Public Sub Top20SupplierProcedureRanksSuppliersByNetPurchasesOfTheMonth(suffix As String)
        Dim cs = GuardataCatalog(suffix)
        ' Each purchase is a master row plus a comprobante header row. The header is linked back
        ' to the master through the id just returned and holds the subtotal and total.
        Dim add = Sub(rfc As String, tipo As String, tipoCambio As Double, total As Double, cancelado As Boolean)
                      Dim id = Functions.InsertinBook("gMaestra" & suffix, New List(Of CLS_FieldValues) From {
                          New CLS_FieldValues("RFCEmisor" & suffix, rfc), New CLS_FieldValues("RazonSocialEmisor" & suffix, "Proveedor " & rfc),
                          New CLS_FieldValues("Origen" & suffix, "Proveedores"), New CLS_FieldValues("TipoComprobante" & suffix, tipo),
                          New CLS_FieldValues("FechaFacturacion" & suffix, New Date(2026, 5, 20)), New CLS_FieldValues("TipoCambio" & suffix, tipoCambio),
                          New CLS_FieldValues("Cancelado" & suffix, cancelado)}, Nothing)
                      Functions.InsertinBook(If(suffix = "", "gComprobanteENC", "gComprobanteSATENC"), New List(Of CLS_FieldValues) From {
                          New CLS_FieldValues("IdgMaestra" & suffix, id), New CLS_FieldValues("Subtotal" & suffix, total), New CLS_FieldValues("Total" & suffix, total)}, Nothing)
                  End Sub
        ' PPP's total of 50 with exchange rate 20 is expected to count as 50 × 20 = 1000.
        add("PPP010101PPP", "ingreso", 20, 50, False)
        ' An exchange rate of 0 is expected to leave the amount as is: 3000.
        add("QQQ010101QQQ", "ingreso", 0, 3000, False)
        ' The egreso is subtracted: 3000 − 200 = 2800 for QQQ.
        add("QQQ010101QQQ", "egreso", 0, 200, False)
        ' The cancelled 9999 must not reach PPP's total, which stays 1000.
        add("PPP010101PPP", "ingreso", 0, 9999, True)

        Dim exec = New CLS_gMaestraDAL().GerReporteComprasProveedores8020GenericScript(If(suffix = "", 0, 1),
            If(suffix = "", New CLS_gMaestraInfo.FieldNames(), New CLS_gMaestraSATFieldNames()),
            If(suffix = "", New CLS_gComprobanteInfo.FieldNames(), New CLS_gComprobanteSATFieldNames()))
        ' Every purchase is dated the 20th, inside a window covering the whole month.
        Dim ranking = RunTop20(exec, cs, New Date(2026, 5, 1), New Date(2026, 5, 31))

        ' QQQ (2800) ranks ahead of PPP (1000).
        AssertRanking(ranking, {"QQQ010101QQQ", "PPP010101PPP"}, {2800.0, 1000.0})
    End Sub

End Class

''' <summary>AuditaNET: the month view of the cancellation screen and the FIEL signature of the SAT login.</summary>
Public Class AuditaNETTests

    Private Shared Function Add(book As String, ParamArray values As CLS_FieldValues()) As Integer
        Return Functions.InsertinBook(book, values.ToList(), Nothing)
    End Function

    Private Shared Function Num(name As String, value As Double) As CLS_FieldValues
        ' Numbers are formatted with InvariantCulture so the decimal point does not depend on the
        ' machine's culture.
        Return New CLS_FieldValues(name, value.ToString(Globalization.CultureInfo.InvariantCulture), FieldType.Numeric)
    End Function

    <Fact>
    Public Sub MonthViewGathersTheMonthsCfdisWithPaymentsCreditNotesAndBalance()
        Dim unused = TestDb.ConnectionString
        Dim bal As New CLS_gMaestraSAT_BAL()
        Dim pagos As New CLS_ComplementosPagosSATBAL()
        For Each book In {bal.GetBookStructure("Tests"), pagos.GetBookStructure("Tests"), pagos.GetBookStructure2("Tests"),
                          New CLS_UUIDRelacionadoCFDI_BAL().GetBookStructure("Tests"), New CLS_ReciboSAT_BAL().GetBookStructure("Tests")}
            TestDb.CreateBook(book)
        Next
        Dim invoice = "M-" & Guid.NewGuid().ToString("N")
        Dim other = "M-" & Guid.NewGuid().ToString("N")
        Dim fecha = New Date(2025, 3, 10).ToString("yyyy-MM-dd HH:mm:ss")
        ' The invoice belongs to March, the month queried below, with a total of 1000.
        Add("gMaestraSAT", New CLS_FieldValues("UUIDSAT", invoice), New CLS_FieldValues("OrigenSAT", "Clientes"), New CLS_FieldValues("TipoComprobanteSAT", "ingreso"),
            New CLS_FieldValues("MesSAT", "Marzo"), Num("AnioSAT", 2025), Num("TotalSAT", 1000), New CLS_FieldValues("FechaFacturacionSAT", fecha, FieldType.Date))
        ' This second invoice is filed under April, so it must stay out of the March view.
        Add("gMaestraSAT", New CLS_FieldValues("UUIDSAT", other), New CLS_FieldValues("OrigenSAT", "Clientes"), New CLS_FieldValues("TipoComprobanteSAT", "ingreso"),
            New CLS_FieldValues("MesSAT", "Abril"), Num("AnioSAT", 2025), Num("TotalSAT", 70), New CLS_FieldValues("FechaFacturacionSAT", fecha, FieldType.Date))
        Dim pagoCfdi = Add("gMaestraSAT", New CLS_FieldValues("UUIDSAT", "P-" & invoice), New CLS_FieldValues("TipoComprobanteSAT", "pago"),
            New CLS_FieldValues("MesSAT", "Abril"), Num("AnioSAT", 2025), New CLS_FieldValues("FechaFacturacionSAT", fecha, FieldType.Date))
        ' The payment row hangs off the payment CFDI and pays 400.
        Dim pago = Add("gPagosSAT", Num("IdgMaestraSAT", pagoCfdi), Num("MontoSAT", 400), New CLS_FieldValues("FechaPagoSAT", fecha, FieldType.Date))
        ' The related-document row ties the payment to the invoice's UUID: balance 1000 before,
        ' 400 paid, 600 left.
        Add("gDoctoRelacionadoSAT", Num("IdPagoSAT", pago), New CLS_FieldValues("IdDocumentoSAT", invoice), Num("NumParcialidadSAT", 1),
            Num("ImpSaldoAntSAT", 1000), Num("ImpPagadoSAT", 400), Num("ImpSaldoInsolutoSAT", 600))
        Dim nota = Add("gMaestraSAT", New CLS_FieldValues("UUIDSAT", "NC-" & invoice), New CLS_FieldValues("TipoComprobanteSAT", "egreso"),
            New CLS_FieldValues("MesSAT", "Marzo"), Num("AnioSAT", 2025), Num("TotalSAT", 100), New CLS_FieldValues("FechaFacturacionSAT", fecha, FieldType.Date))
        ' The credit note of 100 is linked to the invoice through its UUID.
        Add("gUUIDRelacionadoSAT", Num("IdgMaestraSAT", nota), New CLS_FieldValues("TipoRelacionSAT", "01"), New CLS_FieldValues("UUIDSAT", invoice))

        Dim maestra, pagosDt, notas As DataTable
        ' The calls share one open connection and run in a fixed order. Only the results of
        ' GetPagosCancelaciones, GetNotasCreditoCancelaciones and GetDtTotalesCalculado are kept.
        Using conn As New SqlConnection(TestDb.ConnectionString)
            conn.Open()
            bal.GetDTbyMesAñoCalculado2("Marzo", 2025, False, "Clientes", conn)
            bal.GetComprobantesGuardata("Marzo", 2025, False, "Clientes", New CLS_gMaestraSATFieldNames(), conn)
            bal.GetPagosAuditaNet(conn)
            bal.GetPagosGuardata(conn)
            pagosDt = bal.GetPagosCancelaciones(conn)
            bal.GetNotasCreditoAuditaNet(2025, 3, conn)
            bal.GetNotasCreditoGuardata(2025, 3, conn)
            notas = bal.GetNotasCreditoCancelaciones(conn)
            maestra = bal.GetDtTotalesCalculado(conn)
        End Using

        ' Only the March ingreso shows up. The April invoice, the payment CFDI and the credit note
        ' are not rows of this view.
        Assert.Equal({invoice}, maestra.Rows.Cast(Of DataRow).Select(Function(r) r("UUID").ToString()).ToArray())
        ' 1000 minus the 400 payment minus the 100 credit note leaves 500.
        Assert.Equal(500.0, Convert.ToDouble(maestra.Rows(0)("Saldo")))
        Assert.Equal({invoice}, pagosDt.Rows.Cast(Of DataRow).Select(Function(r) r("UUIDDoctoRel").ToString()).ToArray())
        Assert.Equal({invoice}, notas.Rows.Cast(Of DataRow).Select(Function(r) r("UUIDDoctoRelNC").ToString()).ToArray())
    End Sub

    <Fact>
    Public Sub FielSignatureOfTheLoginStringVerifiesWithTheCertificate()
        Dim files = TestCertificates.MakeCertificate("00001000000700000004", Today.AddDays(-1), Today.AddYears(4), "clave")
        Dim text = "token-uuid|XAXX010101000|00001000000700000004"

        ' The result is base64, as the decoding before verification shows.
        Dim signature = New Global.AuditaNET.Classes.CLS_Opensslkey().SignString(files.Key, "clave", text)

        Dim certificate = New Org.BouncyCastle.X509.X509CertificateParser().ReadCertificate(IO.File.ReadAllBytes(files.Cer))
        Dim verifier = Org.BouncyCastle.Security.SignerUtilities.GetSigner("SHA1withRSA")
        ' Verification uses BouncyCastle with SHA1withRSA and the certificate's public key. It
        ' passes only if SignString signed the UTF-8 bytes of the text that way.
        verifier.Init(False, certificate.GetPublicKey())
        Dim data = System.Text.Encoding.UTF8.GetBytes(text)
        verifier.BlockUpdate(data, 0, data.Length)
        Assert.True(verifier.VerifySignature(Convert.FromBase64String(signature)))
        ' The same key with the wrong password must throw instead of producing a signature.
        Assert.ThrowsAny(Of Exception)(Sub() Call New Global.AuditaNET.Classes.CLS_Opensslkey().SignString(files.Key, "otra", text))
    End Sub

End Class

''' <summary>006: the BackOffice configuration book.</summary>
Public Class BackofficeTests

    <Fact>
    Public Sub GetEntityObjectReturnsTheLastInsertedConfiguration()
        Dim unused = TestDb.ConnectionString
        ' Each field is given as "name|type|length", and the numeric fields carry length 0.
        TestDb.CreateBook(CLS_BookStructureBuilder.Build("Tests", CLS_BackOfficeConfig_DAO.BookName, "Configuración BackOffice", "1.0.0.1",
            "CodNumPlantilla|NUMERO|0", "BkCatMesesFormu|TEXTO|50", "BkCatEmpresas|NUMERO|0", "bkCatUENs|NUMERO|0", "bkTendenciasTem|NUMERO|0",
            "bkCatCompara|NUMERO|0", "idDashbordMenuT|NUMERO|0", "idDashbordMnSuc|NUMERO|0", "ctaestadhabdisp|NUMERO|0",
            "ctaestadhabocup|NUMERO|0", "bktmpVariation|NUMERO|0", "IdDashMnConsej|NUMERO|0"))
        CLS_BackOfficeConfig_DAO.Insert(New CLS_BackOfficeConfigInfo With {.PlantillaComun = 1, .BookFormula = "F-1", .BookEmpresas = 2})
        ' Only the second insert's id is kept; it is the one GetEntityObject must return.
        Dim id = CLS_BackOfficeConfig_DAO.Insert(New CLS_BackOfficeConfigInfo With {.PlantillaComun = 7, .BookFormula = "F-7", .BookEmpresas = 8, .TableroMenuConsejo = 9})

        Dim current = CLS_BackOfficeConfig_DAO.GetEntityObject()

        ' Id and the three numeric values come from the second insert, not the first.
        Assert.Equal({id, 7, 8, 9}, {current.Id, current.PlantillaComun, current.BookEmpresas, current.TableroMenuConsejo})
        Assert.Equal("F-7", current.BookFormula)
    End Sub

    <Fact>
    Public Sub ConfigurationInsertedOnTheShippedSchemaGetsItsOwnDocument()
        TestDb.ShippedCatalog("eBook.sql", "DalneRa.sql")
        ' On the shipped schema, a configuration is already there to load before anything is
        ' inserted.
        Dim config = CLS_BackOfficeConfig_DAO.GetEntityObject()

        config.TableroMenuConsejo = 5
        ' The new document gets id 2, which shows the shipped schema already holds one document.
        config.Id = CLS_BackOfficeConfig_DAO.Insert(config)
        config.TableroMenuConsejo = 6
        ' The update is keyed by the new id, so only the second document changes.
        CLS_BackOfficeConfig_DAO.Update(config)

        Assert.Equal(2, config.Id)
        ' FindBy with an empty filter returns both documents: the shipped one still at 0 and the
        ' new one at 6.
        Assert.Equal({0, 6}, CLS_BackOfficeConfig_DAO.FindBy(New CLS_BackOfficeConfigInfo()).Select(Function(c) c.TableroMenuConsejo).ToArray())
    End Sub

    <Fact>
    Public Sub EmpresasBookOfTheShippedSchemaTakesFindsAndUpdatesACompany()
        TestDb.ShippedCatalog("eBook.sql", "DalneRa.sql")

        Dim id = Functions.InsertinBook(CLS_Empresas_DAO.BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("ClaveHotel", "SUCA"), New CLS_FieldValues("DescripcionHote", "Sucursal A")}, Nothing)
        ' The update sends only the description, and the test expects ClaveHotel to keep its
        ' inserted value.
        Functions.UpdateinBook(CLS_Empresas_DAO.BookName, New List(Of CLS_FieldValues) From {New CLS_FieldValues("DescripcionHote", "Sucursal Centro")}, Nothing, id)

        Dim company = CLS_Empresas_DAO.GetSimpleHelpTable().Rows.Cast(Of DataRow).Single()
        ' CObj(id) makes the expected array an Object array, so it compares element by element
        ' with the row values.
        Assert.Equal({CObj(id), "SUCA", "Sucursal Centro"}, {company("NUM_DOC"), company("ClaveHotel"), company("DescripcionHote")})
        ' The other three shipped books are expected to hold no rows, so the sum of their counts
        ' is 0.
        Assert.Equal(0, CLS_FormulasTempo_DAO.GetSimpleHelpTable().Rows.Count + CLS_TipoDeDatos_DAO.GetSimpleHelpTable().Rows.Count + CLS_Tendencias_DAO.GetSimpleHelpTable().Rows.Count)
    End Sub

End Class
