Imports System.IO
Imports System.Reflection
Imports SATDownloaderCore.Classes
Imports SATDownloaderCore.Classes.Requests
Imports SATDownloaderCore.Entities
Imports Xunit

Public Class DownloaderTests

    Private Shared Function TempFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "satdl-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    <Fact>
    Public Sub MetadataFileRowsComeBackAsMetadataInfo()
        Dim file = Path.Combine(TempFolder(), "metadata.txt")
        ' Pipe-separated rows; the first leaves the cancellation date and third-party RFC empty,
        ' and the totals carry '$' and thousands separators.
        System.IO.File.WriteAllLines(file, {
            "A1B2C3D4-0000-0000-0000-000000000001|AAA010101AAA|Emisor Uno|BBB010101BBB|Receptor Uno|2024-01-15 10:00:00|2024-01-15 10:05:00|PAC010101PAC|$1,234.50|I|Cancelable con aceptación|Vigente|||",
            "A1B2C3D4-0000-0000-0000-000000000002|AAA010101AAA|Emisor Uno|CCC010101CCC|Receptor Dos|2024-02-01 09:00:00|2024-02-01 09:01:00|PAC010101PAC|$10.00|E|Cancelable sin aceptación|Cancelado|Cancelado sin aceptación|2024-02-03 12:00:00|DDD010101DDD"})
        ' Download() reaches this reader after the scraper run; the reader is the part under test.
        Dim reader = GetType(Downloader).GetMethod("GetMetadataFromFile", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim rows = DirectCast(reader.Invoke(New Downloader(New [Global]()), {file}), List(Of MetadataInfo))

        Assert.Equal(2, rows.Count)
        Assert.Equal("BBB010101BBB", rows(0).RFCReceptor)
        ' "$1,234.50" is read as 1234.5.
        Assert.Equal(1234.5D, rows(0).Total)
        ' An empty cancellation date becomes DateTime.MinValue.
        Assert.Equal(DateTime.MinValue, rows(0).FechaProcesoCancelacion)
        Assert.Equal("Cancelado", rows(1).EstadoComprobante)
        Assert.Equal(New DateTime(2024, 2, 3, 12, 0, 0), rows(1).FechaProcesoCancelacion)
        Assert.Equal("DDD010101DDD", rows(1).RfcACuentaTerceros)
    End Sub

    <Fact>
    Public Sub CancellationRequestsFileRowsComeBackTrimmed()
        Dim file = Path.Combine(TempFolder(), "requests.txt")
        ' Spaces around every field are trimmed, and the trailing empty field still counts as a
        ' field.
        System.IO.File.WriteAllLines(file, {
            " UUID-1 | AAA010101AAA | Proveedor | BBB010101BBB | Nosotros | 2024-03-01 | 2024-03-01 | 2024-03-05 | PAC | $2,000.00 | I | En proceso | 02 | "})

        Dim rows = New Downloader(New [Global]()).GetCancellationRequestsMetadataFromFile(file)

        Dim row = Assert.Single(rows)
        Assert.Equal("UUID-1", row.UUID)
        ' FechaSolicitud comes from the third date field.
        Assert.Equal(New DateTime(2024, 3, 5), row.FechaSolicitud)
        Assert.Equal(2000D, row.Total)
        Assert.Equal("02", row.Motivo)
        ' The empty last field gives an empty FolioSustitucion, not Nothing.
        Assert.Equal("", row.FolioSustitucion)
    End Sub

    <Fact>
    Public Sub MissingMetadataFileIsAnError()
        ' A missing file raises a plain Exception whose message says it does not exist.
        Dim ex = Assert.Throws(Of Exception)(Sub() Call New Downloader(New [Global]()).GetCancellationRequestsMetadataFromFile("/no/such/file.txt"))
        Assert.Contains("no existe", ex.Message)
    End Sub

    ''' <summary>
    ''' Creates empty placeholder files in the expected places; GetParameters checks that the files
    ''' exist, not what they contain.
    ''' </summary>
    Private Shared Function ReadyRequest(folder As String) As RequestByUuid
        Directory.CreateDirectory(Path.Combine(folder, "php"))
        Directory.CreateDirectory(Path.Combine(folder, "Scripts"))
        Directory.CreateDirectory(Path.Combine(folder, "fiel"))
        System.IO.File.WriteAllText(Path.Combine(folder, "php", "php.exe"), "")
        System.IO.File.WriteAllText(Path.Combine(folder, "Scripts", "download_by_uuid.php"), "")
        System.IO.File.WriteAllText(Path.Combine(folder, "fiel", "FIEL.cer"), "")
        System.IO.File.WriteAllText(Path.Combine(folder, "fiel", "FIEL.key"), "")
        Return New RequestByUuid() With {
            .PhpPath = Path.Combine(folder, "php"),
            .ScriptsPath = Path.Combine(folder, "Scripts"),
            .OutputPath = Path.Combine(folder, "out"),
            .LoginType = Enumerators.eLoginType.FIEL,
            .FielPath = Path.Combine(folder, "fiel"),
            .Password = "secreto",
            .UuidsPath = Path.Combine(folder, "UUIDS.txt"),
            .CfdiOrigin = Enumerators.eCfdiOrigin.Unknown}
    End Function

    <Fact>
    Public Sub GetParametersRefusesMissingFielFilesOrOutputFolder()
        Dim folder = TempFolder()
        Dim request = ReadyRequest(folder)
        Dim parameters = request.GetParameters()
        ' Arguments are quoted one by one; FIEL login passes "fiel".
        Assert.Contains("""fiel""", parameters)
        Assert.EndsWith("""ER"" ""0"" ""0""", parameters)

        ' Removing the key file makes GetParameters throw a message that names FIEL.key.
        System.IO.File.Delete(Path.Combine(folder, "fiel", "FIEL.key"))
        Assert.Contains("FIEL.key", Assert.Throws(Of Exception)(Sub() request.GetParameters()).Message)

        request = ReadyRequest(TempFolder())
        ' An output path of only whitespace is refused.
        request.OutputPath = " "
        Assert.Contains("almacenar", Assert.Throws(Of Exception)(Sub() request.GetParameters()).Message)
    End Sub

    <Fact>
    Public Sub SatAppsLoginNeedsTheRfcInsteadOfTheFielFiles()
        Dim request = ReadyRequest(TempFolder())
        ' SatApps login drops the FIEL folder and needs an RFC instead; without one the error
        ' names RFC.
        request.LoginType = Enumerators.eLoginType.SatApps
        request.FielPath = Nothing
        Assert.Contains("RFC", Assert.Throws(Of Exception)(Sub() request.GetParameters()).Message)

        request.Rfc = "AAA010101AAA"
        ' Once set, the RFC follows "satapps" directly in the argument string.
        Assert.Contains("""satapps"" ""AAA010101AAA""", request.GetParameters())
    End Sub
End Class
