/*
 * Contract for a download request: which PHP script it needs, where PHP, scripts, output and
 * credentials live, and GetParameters to build its command line.
 */
namespace SATDownloaderCore.Classes.Requests
{
    public interface IRequestInfo
    {
        Enumerators.eDownloadRequestType DownloadRequestType { get; }

        string PhpScriptName { get; }

        string PhpPath { get; set; }

        string ScriptsPath { get; set; }

        string OutputPath { get; set; }

        Enumerators.eLoginType LoginType { get; set; }

        string FielPath { get; set; }

        string Rfc { get; set; }

        string Password { get; set; }

        string GetParameters();
    }
}
