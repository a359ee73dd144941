/*
 * Describes a download of cancellation requests; only the XML flag, as a quoted 1 or 0, follows
 * the common arguments.
 */
using System;
using System.Linq;
using System.Text;

namespace SATDownloaderCore.Classes.Requests
{
    public class RequestCancellationRequests : RequestInfo
    {
        public override Enumerators.eDownloadRequestType DownloadRequestType => Enumerators.eDownloadRequestType.DOWNLOAD_CANCELLATION_REQUESTS;

        public override string PhpScriptName => "download_cancellation_requests.php";

        public bool DownloadXmls { get; set; }

        public override string GetParameters()
        {
            StringBuilder parameters = new StringBuilder();

            parameters.Append(base.GetParameters());
            parameters.AppendFormat("\"{0}\" ", DownloadXmls ? "1" : "0");
            return parameters.ToString().Trim();
        }
    }
}
