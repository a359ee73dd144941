/*
 * Carries the settings of one download: the StartDate–EndDate range, the Emited and Received
 * flags, OutputFolder, CerFolder, Rfc and Ciec; the strings start as null.
 */
using System;

namespace SATDownloaderCore.Entities
{
    public class DownloadInfo
    {
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public bool Emited { get; set; }
        public bool Received { get; set; }
        public string OutputFolder { get; set; }
        public string CerFolder { get; set; }
        public string Rfc { get; set; }
        public string Ciec { get; set; }
    }
}
