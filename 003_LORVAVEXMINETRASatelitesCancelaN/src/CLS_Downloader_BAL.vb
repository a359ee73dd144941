' Prepares the PHP scraper tools and drives a SATDownloaderCore Downloader to fetch cancellation
' data for the RFC that the downloader reads through the system connection string. Each download
' method builds its own Global and Downloader pair and keeps no state between calls. It then reads
' the RFC, lays out a per-RFC folder under Downloads, and calls DownloadFiel to obtain the
' password. Finally it hands a filled request object to the downloader. The PhpPath and
' ScriptsPath of every request point into the PhpScraper folder that InstallPhpScraper and
' InstallRedist work with.
Imports LORVAVEX.PROCNASA
Imports System.IO

Public Class CLS_Downloader_BAL
	Const DownloadsFolderName As String = "Downloads"
	Const PhpScraperFolderName As String = "PhpScraper"

	''' <summary>
	''' Returns the Downloads root under the application base directory, without the per-RFC
	''' subfolder that the download methods append.
	''' </summary>
	Public Function GetBaseDownloadPath()
		Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DownloadsFolderName)
	End Function

	Public Function GetRfc() As String
		' The Global object carries only the system connection string, and the Downloader built
		' from it is used for this single RFC lookup.
		Dim downloaderGlobal = New SATDownloaderCore.Classes.Global With {.EbookConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
		Dim _downloader = New SATDownloaderCore.Classes.Downloader(downloaderGlobal)
		Return _downloader.GetRfc()
	End Function

	Public Function InstallPhpScraper() As String
		Dim baseDataPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DownloadsFolderName)
		' The scraper installs next to the executable, and the download requests later look for
		' php and Scripts inside this same folder.
		Dim basePhpPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PhpScraperFolderName)
		Dim installer = New SATDownloaderCore.Classes.ResourceInstaller(baseDataPath, basePhpPath, False)
		Return installer.InstallPhpScraper()
	End Function

	Public Sub InstallRedist()
		Dim bin_path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PhpScraperFolderName, "redist.exe")
		' The "runas" verb asks the shell to start redist.exe elevated. WaitForExit then blocks
		' the caller until that installer process ends.
		Dim p = New Process With {
			.StartInfo = New ProcessStartInfo With {
				.FileName = bin_path,
				.Verb = "runas"
			}
		}

		p.Start()
		p.WaitForExit()
	End Sub


	Public Function DownloadCancellationRequests() As List(Of SATDownloaderCore.Entities.MetadataCancellationRequestInfo)
		Dim downloaderGlobal = New SATDownloaderCore.Classes.Global With {.EbookConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
		Dim _downloader = New SATDownloaderCore.Classes.Downloader(downloaderGlobal)
		Dim rfc = _downloader.GetRfc()
		Dim basePhpPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PhpScraperFolderName)
		' For an RFC of "ABC", files go to <base>\Downloads\ABC, and the credentials go to
		' <base>\Downloads\ABC\fiel.
		Dim downloadPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DownloadsFolderName, rfc)
		Dim Options As New SATDownloaderCore.Classes.Requests.RequestCancellationRequests() With {
			.OutputPath = downloadPath,
			.FielPath = Path.Combine(downloadPath, "fiel"),
			.PhpPath = Path.Combine(basePhpPath, "php"),
			.ScriptsPath = Path.Combine(basePhpPath, "Scripts"),
			.LoginType = SATDownloaderCore.Classes.Enumerators.eLoginType.Fiel,
			.Rfc = rfc,
			.DownloadXmls = False
		}

		' The password returned by DownloadFiel for FielPath is assigned before Options reaches
		' the downloader, so the request carries it with the Fiel login type.
		Options.Password = _downloader.DownloadFiel(Options.FielPath)
		Return _downloader.DownloadCancellationRequests(Options)
	End Function

	Public Function DownloadCancellationVouchers() As List(Of SATDownloaderCore.Entities.MetadataInfo)
		Dim downloaderGlobal = New SATDownloaderCore.Classes.Global With {.EbookConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
		Dim _downloader = New SATDownloaderCore.Classes.Downloader(downloaderGlobal)
		Dim rfc = _downloader.GetRfc()
		Dim basePhpPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PhpScraperFolderName)
		Dim downloadPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DownloadsFolderName, rfc)
		' Same layout as the cancellation-requests call, but this is a by-UUID request with the
		' Cancelados origin that asks for vouchers and no XMLs.
		Dim Options As New SATDownloaderCore.Classes.Requests.RequestByUuid() With {
			.OutputPath = downloadPath,
			.FielPath = Path.Combine(downloadPath, "fiel"),
			.PhpPath = Path.Combine(basePhpPath, "php"),
			.ScriptsPath = Path.Combine(basePhpPath, "Scripts"),
			.LoginType = SATDownloaderCore.Classes.Enumerators.eLoginType.Fiel,
			.Rfc = rfc,
			.UuidsPath = Path.Combine(downloadPath, "UUIDS.txt"),
			.CfdiOrigin = SATDownloaderCore.Classes.Enumerators.eCfdiOrigin.Cancelados,
			.DownloadXmls = False,
			.DownloadVouchers = True
		}

		Options.Password = _downloader.DownloadFiel(Options.FielPath)
		Return _downloader.Download(Options)
	End Function

	Public Function DownloadMetadataByUuid(uuids As List(Of String), download_xmls As Boolean, download_vouchers As Boolean) As List(Of SATDownloaderCore.Entities.MetadataInfo)
		' A null or empty list returns an empty result before any database lookup, credential
		' download or file write.
		If uuids Is Nothing OrElse uuids.Count <= 0 Then Return New List(Of SATDownloaderCore.Entities.MetadataInfo)
		Dim downloaderGlobal = New SATDownloaderCore.Classes.Global With {.EbookConnectionString = [GLOBAL].CONFIG.SystemConnectionString}
		Dim _downloader = New SATDownloaderCore.Classes.Downloader(downloaderGlobal)
		Dim rfc = _downloader.GetRfc()
		Dim basePhpPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PhpScraperFolderName)
		Dim downloadPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, DownloadsFolderName, rfc)
		Dim Options As New SATDownloaderCore.Classes.Requests.RequestByUuid() With {
			.OutputPath = downloadPath,
			.FielPath = Path.Combine(downloadPath, "fiel"),
			.PhpPath = Path.Combine(basePhpPath, "php"),
			.ScriptsPath = Path.Combine(basePhpPath, "Scripts"),
			.LoginType = SATDownloaderCore.Classes.Enumerators.eLoginType.Fiel,
			.Rfc = rfc,
			.UuidsPath = Path.Combine(downloadPath, "UUIDS.txt"),
			.CfdiOrigin = SATDownloaderCore.Classes.Enumerators.eCfdiOrigin.Cancelados,
			.DownloadXmls = download_xmls,
			.DownloadVouchers = download_vouchers
		}

		Options.Password = _downloader.DownloadFiel(Options.FielPath)
		' Writes one UUID per line after DownloadFiel and before Download. WriteAllText replaces
		' any earlier UUIDS.txt for this RFC and throws if the RFC folder does not exist.
		IO.File.WriteAllText(Options.UuidsPath, String.Join(Environment.NewLine, uuids))
		Return _downloader.Download(Options)
	End Function
End Class
