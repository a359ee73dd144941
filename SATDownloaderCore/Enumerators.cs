/*
 * Groups the enums for login method, kind of download request, and whether CFDI are issued,
 * received or both.
 */
namespace SATDownloaderCore.Classes
{
    public class Enumerators
    {
        public enum eLoginType
        {
            FIEL,
            CIEC,
            SatApps

        }

        public enum eDownloadRequestType
        {
            DOWNLOAD_BY_DATE_RANGE,
            DOWNLOAD_BY_UUID,
            DOWNLOAD_BY_RFC,
            DOWNLOAD_BY_CANCELLED,
            DOWNLOAD_CANCELLATION_REQUESTS
        }

        /// <summary>
        /// Unknown covers an origin that fits none of the other three values.
        /// </summary>
        public enum eCfdiOrigin
        {
            ISSUED,
            RECEIVED,
            ISSUED_RECEIVED,
            Unknown
        }
    }
}
