/*
 * Holds one metadata row of a cancellation request as settable properties with no logic or checks.
 * Unlike the Guardata entities, its strings start as null, its three dates as DateTime.MinValue
 * and Total as zero until a caller assigns them.
 */
using System;

namespace SATDownloaderCore.Entities
{
    public class MetadataCancellationRequestInfo
    {
        public string UUID { get; set; }
        public string RFCEmisor { get; set; }
        public string NombreEmisor { get; set; }
        public string RFCReceptor { get; set; }
        public string NombreReceptor { get; set; }
        public DateTime FechaEmision { get; set; }
        public DateTime FechaCertificacion { get; set; }
        public DateTime FechaSolicitud { get; set; }
        public string PACCertifico { get; set; }
        public decimal Total { get; set; }
        public string EfectoComprobante { get; set; }
        public string EstatusSolicitud { get; set; }
        public string Motivo { get; set; }
        public string FolioSustitucion { get; set; }
    }
}
