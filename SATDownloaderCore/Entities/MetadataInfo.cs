/*
 * Holds one CFDI metadata row as settable properties with no logic or checks. Its strings start as
 * null and Total, a decimal, starts at zero. FechaProcesoCancelacion is a non-nullable DateTime,
 * so it holds DateTime.MinValue whenever no value is assigned.
 */
using System;

namespace SATDownloaderCore.Entities
{
    public class MetadataInfo
    {
        public string UUID { get; set; }
        public string RFCEmisor { get; set; }
        public string NombreEmisor { get; set; }
        public string RFCReceptor { get; set; }
        public string NombreReceptor { get; set; }
        public DateTime FechaEmision { get; set; }
        public DateTime FechaCertificacion { get; set; }
        public string PacCertifico { get; set; }
        public decimal Total { get; set; }
        public string EfectoComprobante { get; set; }
        public string EstatusCancelacion { get; set; }
        public string EstadoComprobante { get; set; }
        public string EstatusProcesoCancelacion { get; set; }
        public DateTime FechaProcesoCancelacion { get; set; }
        public string RfcACuentaTerceros { get; set; }
    }
}
