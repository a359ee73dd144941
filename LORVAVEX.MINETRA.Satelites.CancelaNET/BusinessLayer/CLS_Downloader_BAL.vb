' Wraps a SAT downloader for the configured taxpayer. Each download method builds a fresh
' Downloader from the system connection string and asks it for the RFC. It then lays out paths
' under the application's Downloads and PhpScraper folders, downloads the FIEL files into the
' request's folder, and hands one request object to the downloader. InstallPhpScraper and
' InstallRedist prepare the PhpScraper folder that those request paths point into. No state
' carries between calls except CurrentDirectory, which every path is built from.
Imports System.IO
Imports SATDownloaderCore.Classes
Imports SATDownloaderCore.Entities
Imports SATDownloaderCore.Classes.Requests
Imports SATDownloaderCore.Classes.Enumerators
Imports LORVAVEX.PROCNASA

Namespace BusinessLayer

    Public Class CLS_Downloader_BAL

        Private Const DownloadsFolderName As String = "Downloads"
        Private Const PhpScraperFolderName As String = "PhpScraper"

        ''' <summary>
        ''' Root of every path built here. It defaults to the application base directory and can be
        ''' reassigned before calls; for example, "C:\App\" gives "C:\App\Downloads".
        ''' </summary>
        Public Property CurrentDirectory As String
        Public Sub New()
            CurrentDirectory = AppDomain.CurrentDomain.BaseDirectory
        End Sub
        Public Function GetBaseDownloadPath()
            Return Path.Combine(CurrentDirectory, DownloadsFolderName)
        End Function

        ''' <summary>
        ''' Queries the RFC through a new Downloader on each call. With base "C:\App\" and RFC
        ''' "ABC", the result is "C:\App\Downloads\ABC\vouchers".
        ''' </summary>
        Public Function GetVouchersDownloadPath()
            Dim downloader = New Downloader(New SATDownloaderCore.Classes.Global() With {.EbookConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString})
            Dim rfc As String = downloader.GetRfc()
            Return Path.Combine(CurrentDirectory, DownloadsFolderName, rfc, "vouchers")
        End Function

        Public Function GetRfc() As String
            Dim downloader = New Downloader(New SATDownloaderCore.Classes.Global() With {.EbookConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString})
            Return downloader.GetRfc()
        End Function
        ''' <summary>
        ''' Passes the Downloads folder as the bin directory and the PhpScraper folder as the
        ''' scraper root to ResourceInstaller, then returns its string result unchanged.
        ''' </summary>
        Public Function InstallPhpScraper() As String
            Dim bin_directory As String = Path.Combine(CurrentDirectory, DownloadsFolderName)
            Dim scraper_root_directory As String = Path.Combine(CurrentDirectory, PhpScraperFolderName)
            Return (New ResourceInstaller(bin_directory, scraper_root_directory, False)).InstallPhpScraper()
        End Function

        ''' <summary>
        ''' Launches PhpScraper\redist.exe with the "runas" verb so Windows prompts for elevation,
        ''' and blocks the caller until the installer exits.
        ''' </summary>
        Public Sub InstallRedist()
            Dim redist_path As String = Path.Combine(CurrentDirectory, PhpScraperFolderName, "redist.exe")
            Using redistProcess = New Process
                redistProcess.StartInfo.FileName = redist_path
                redistProcess.StartInfo.Verb = "runas" 'Run as admin
                redistProcess.Start()
                redistProcess.WaitForExit()
            End Using
        End Sub
        ''' <summary>
        ''' Returns the downloader's cancellation-request list, with XML download turned off, for
        ''' the RFC the downloader reports.
        ''' </summary>
        Public Function DownloadCancellationRequests() As List(Of MetadataCancellationRequestInfo)
            Dim downloader = New Downloader(New SATDownloaderCore.Classes.Global() With {.EbookConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString})
            Dim rfc As String = downloader.GetRfc()
            Dim scraper_root_directory As String = Path.Combine(CurrentDirectory, PhpScraperFolderName)
            Dim download_directory As String = Path.Combine(CurrentDirectory, DownloadsFolderName, rfc)
            ' Inside the initializer, .FielPath is read after being assigned, so FielPath must
            ' stay above Password. Whatever DownloadFiel returns for that "fiel" folder becomes
            ' the login password.
            Dim rqi = New RequestCancellationRequests() With {
                .OutputPath = download_directory,
                .FielPath = Path.Combine(download_directory, "fiel"),
                .PhpPath = Path.Combine(scraper_root_directory, "php"),
                .ScriptsPath = Path.Combine(scraper_root_directory, "Scripts"),
                .LoginType = eLoginType.SatApps,
                .Password = downloader.DownloadFiel(.FielPath),
                .Rfc = rfc,
                .DownloadXmls = False
            }
            Return downloader.DownloadCancellationRequests(rqi)
        End Function

        ''' <summary>
        ''' Same request layout as DownloadMetadataByUuid, fixed to vouchers only with XMLs off; the
        ''' UUID list is written out as given.
        ''' </summary>
        Public Function DownloadCancellationVouchers(uuids As List(Of String)) As List(Of MetadataInfo)
            Dim downloader = New Downloader(New SATDownloaderCore.Classes.Global() With {.EbookConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString})
            Dim rfc As String = downloader.GetRfc()
            Dim scraper_root_directory As String = Path.Combine(CurrentDirectory, PhpScraperFolderName)
            Dim download_directory As String = Path.Combine(CurrentDirectory, DownloadsFolderName, rfc)
            Dim rqi = New RequestByUuid() With {
                .OutputPath = download_directory,
                .FielPath = Path.Combine(download_directory, "fiel"),
                .PhpPath = Path.Combine(scraper_root_directory, "php"),
                .ScriptsPath = Path.Combine(scraper_root_directory, "Scripts"),
                .LoginType = eLoginType.SatApps,
                .Password = downloader.DownloadFiel(.FielPath),
                .Rfc = rfc,
                .UuidsPath = Path.Combine(download_directory, "UUIDS.txt"),
                .CfdiOrigin = eCfdiOrigin.Unknown,
                .DownloadXmls = False,
                .DownloadVouchers = True
            }
            ' The downloader receives UUIDs through a file, so the file must be written before
            ' Download. WriteAllText replaces any earlier UUIDS.txt, and {"A","B"} becomes "A", a
            ' newline, then "B".
            File.WriteAllText(rqi.UuidsPath, String.Join(Environment.NewLine, uuids))
            Return downloader.Download(rqi)
        End Function

        ''' <summary>
        ''' A Nothing or empty list returns an empty result before any Downloader is built, RFC
        ''' queried or FIEL downloaded. The two flags go straight into the request.
        ''' </summary>
        Public Function DownloadMetadataByUuid(uuids As List(Of String), download_xmls As Boolean, download_vouchers As Boolean) As List(Of MetadataInfo)
            If uuids Is Nothing OrElse uuids.Count <= 0 Then
                Return New List(Of MetadataInfo)
            End If
            Dim downloader = New Downloader(New SATDownloaderCore.Classes.Global() With {.EbookConnectionString = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString})
            Dim rfc As String = downloader.GetRfc()
            Dim scraper_root_directory As String = Path.Combine(CurrentDirectory, PhpScraperFolderName)
            Dim download_directory As String = Path.Combine(CurrentDirectory, DownloadsFolderName, rfc)
            Dim rqi = New RequestByUuid() With {
                .OutputPath = download_directory,
                .FielPath = Path.Combine(download_directory, "fiel"),
                .PhpPath = Path.Combine(scraper_root_directory, "php"),
                .ScriptsPath = Path.Combine(scraper_root_directory, "Scripts"),
                .LoginType = eLoginType.SatApps,
                .Password = downloader.DownloadFiel(.FielPath),
                .Rfc = rfc,
                .UuidsPath = Path.Combine(download_directory, "UUIDS.txt"),
                .CfdiOrigin = eCfdiOrigin.Unknown,
                .DownloadXmls = download_xmls,
                .DownloadVouchers = download_vouchers
            }
            ' WriteAllText does not create folders, so Downloads\<rfc> has to exist by this point.
            File.WriteAllText(rqi.UuidsPath, String.Join(Environment.NewLine, uuids))
            Return downloader.Download(rqi)
        End Function

    End Class
End Namespace
