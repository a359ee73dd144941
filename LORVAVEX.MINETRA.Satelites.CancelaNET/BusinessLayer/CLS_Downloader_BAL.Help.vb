Namespace BusinessLayer

    Partial Public Class CLS_Downloader_BAL

        ''' <summary>Microsoft's page for the Visual C++ redistributable the PHP scraper (redist.exe) installs.</summary>
        Public Const RedistHelpUrl As String = "https://learn.microsoft.com/cpp/windows/latest-supported-vc-redist"

        ''' <summary>Opens the help on the Visual C++ redistributable, for when the scraper's redist.exe is missing.</summary>
        Public Sub OpenRedistHelp()
            Process.Start(RedistHelpUrl)
        End Sub

    End Class

End Namespace
