/*
 * Describes a download by UUID list; the UUID path, origin code and two flags follow the common
 * arguments, with no checks beyond those in RequestInfo.
 */
using System;
using System.Linq;
using System.Text;

namespace SATDownloaderCore.Classes.Requests
{
    public class RequestByUuid : RequestInfo
    {
        public override Enumerators.eDownloadRequestType DownloadRequestType => Enumerators.eDownloadRequestType.DOWNLOAD_BY_UUID;

        public override string PhpScriptName => "download_by_uuid.php";

        public Enumerators.eCfdiOrigin CfdiOrigin { get; set; }

        public string UuidsPath { get; set; }

        public bool DownloadXmls { get; set; }

        public bool DownloadVouchers { get; set; }

        public override string GetParameters()
        {
            StringBuilder parameters = new StringBuilder();

            parameters.Append(base.GetParameters());
            // A null UuidsPath is written as an empty quoted argument.
            parameters.AppendFormat("\"{0}\" ", UuidsPath?.Replace("\"", string.Empty));
            parameters.AppendFormat("\"{0}\" ", GetParamCfdiOrigin(CfdiOrigin));
            parameters.AppendFormat("\"{0}\" ", DownloadXmls ? "1" : "0");
            parameters.AppendFormat("\"{0}\" ", DownloadVouchers ? "1" : "0");
            return parameters.ToString().Trim();
        }
    }
}
