/*
 * Describes a download of CFDI within a date range; it validates the range and appends start, end,
 * origin code and XML flag to the common arguments.
 */
using System;
using System.Linq;
using System.Text;

namespace SATDownloaderCore.Classes.Requests
{
    public class RequestByDateRange : RequestInfo
    {
        public override Enumerators.eDownloadRequestType DownloadRequestType => Enumerators.eDownloadRequestType.DOWNLOAD_BY_DATE_RANGE;

        public override string PhpScriptName => "download_by_date_range.php";

        public DateTime StartDate { get; set; }

        public DateTime EndDate { get; set; }

        public Enumerators.eCfdiOrigin CfdiOrigin { get; set; }

        public bool DownloadXmls { get; set; }

        public override string GetParameters()
        {
            if(StartDate == DateTime.MinValue)
            {
                throw new Exception("No se recibió la fecha inicial.");
            }

            if(EndDate == DateTime.MinValue)
            {
                throw new Exception("No se recibió la fecha final.");
            }

            // Equal start and end fail as well, so the range must span at least one tick.
            if(EndDate <= StartDate)
            {
                throw new Exception("La fecha final no puede ser menor o igual a la fecha inicial.");
            }

            StringBuilder parameters = new StringBuilder();


            parameters.Append(base.GetParameters());
            // Dates use day-month-year with 24-hour time, each quoted because the format contains
            // a space.
            parameters.AppendFormat("\"{0}\" ", StartDate.ToString("dd-MM-yyyy HH:mm:ss"));
            parameters.AppendFormat("\"{0}\" ", EndDate.ToString("dd-MM-yyyy HH:mm:ss"));
            parameters.AppendFormat("\"{0}\" ", GetParamCfdiOrigin(CfdiOrigin));
            parameters.AppendFormat("\"{0}\" ", DownloadXmls ? "1" : "0");
            // Trim removes the space left after the last argument.
            return parameters.ToString().Trim();
        }
    }
}
