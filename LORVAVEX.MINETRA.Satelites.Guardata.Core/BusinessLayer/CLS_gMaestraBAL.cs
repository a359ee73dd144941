using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Text;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.DataLayer;
using LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects;

namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
{
    /// <summary>
    /// Business access to the master CFDI book. Every query goes through gMaestraDAL, so a
    /// subclass (AuditaNET's CLS_gMaestraSAT_BAL) that sets another DAL reads its own book.
    /// </summary>
    public class CLS_gMaestraBAL
    {
        public CLS_gMaestraBAL()
        {
            gMaestraDAL = new CLS_gMaestraDAL();
        }

        public CLS_gMaestraDAL gMaestraDAL { get; set; }

        /// <summary>Connection of the DAL (the project database that holds the book).</summary>
        public string ConnectionString
        {
            get { return gMaestraDAL.ConnectionString; }
            set { gMaestraDAL.ConnectionString = value; }
        }

        public string GetXML(string UUID)
        {
            return gMaestraDAL.GetXML(UUID);
        }

        /// <summary>The stored XML of the UUID, compared without regard to case.</summary>
        public string GetGenericXML(string UUID)
        {
            string xml = gMaestraDAL.GetXML(UUID);
            if (string.IsNullOrWhiteSpace(xml) && !string.IsNullOrEmpty(UUID))
            {
                xml = gMaestraDAL.GetXML(UUID.ToUpperInvariant());
                if (string.IsNullOrWhiteSpace(xml)) xml = gMaestraDAL.GetXML(UUID.ToLowerInvariant());
            }
            return xml;
        }

        public string GetAcuseCancelado(string UUID)
        {
            return gMaestraDAL.GetAcuseCancelado(UUID);
        }

        /// <summary>Looks the UUID up on the given connection; Nothing keeps the DAL's connection.</summary>
        public CLS_gMaestraInfo GetEntityObjectByUUID(string UUID, string ConnectionString)
        {
            if (!string.IsNullOrEmpty(ConnectionString)) gMaestraDAL.ConnectionString = ConnectionString;
            return gMaestraDAL.GetEntityObjectByUUID(UUID, null);
        }

        public CLS_gMaestraInfo GetEntityObjectsByUUID(string UUID)
        {
            return gMaestraDAL.GetEntityObjectByUUID(UUID, null);
        }

        public CLS_gMaestraInfo GetEntityObjectsByUUID(string UUID, string ConnectionString)
        {
            return GetEntityObjectByUUID(UUID, ConnectionString);
        }

        /// <summary>Reads the UUID with the given column names (for example the SAT names).</summary>
        public CLS_gMaestraInfo GetEntityObjectsByUUID(string UUID, CLS_gMaestraInfo.FieldNames Fields)
        {
            return gMaestraDAL.GetEntityObjectByUUID(UUID, Fields);
        }

        /// <summary>
        /// File name (without extension) for a CFDI: the format's tokens [UUID], [Serie], [Folio],
        /// [RFCEmisor], [RFCReceptor], [Fecha] (yyyyMMdd of the invoice date) are replaced by the
        /// CFDI's values; an empty format gives the UUID. Characters a file name can't hold become "_".
        /// </summary>
        public string GetMaestraOutputFileName(CLS_gMaestraInfo Info, string Format)
        {
            string name = string.IsNullOrWhiteSpace(Format) ? "[UUID]" : Format;
            name = name.Replace("[UUID]", Info.uuid ?? "")
                       .Replace("[Serie]", Info.Serie ?? "")
                       .Replace("[Folio]", Info.Folio ?? "")
                       .Replace("[RFCEmisor]", Info.RFCEmisor ?? "")
                       .Replace("[RFCReceptor]", Info.RFCReceptor ?? "")
                       .Replace("[Fecha]", Info.FechaFacturacion.ToString("yyyyMMdd"));
            StringBuilder sb = new StringBuilder();
            foreach (char c in name.Trim())
            {
                sb.Append(Array.IndexOf(Path.GetInvalidFileNameChars(), c) >= 0 ? '_' : c);
            }
            return sb.Length > 0 ? sb.ToString() : (Info.uuid ?? "");
        }

        /// <summary>
        /// The month's CFDIs gathered on this open connection (temporary table #Maestra, with the
        /// payments in #Pagos and credit notes in #NotasCredito) with their balance: Saldo = Total
        /// less what was paid and credited.
        /// </summary>
        public DataTable GetDtTotalesCalculado(SqlConnection conn)
        {
            string sql = "select M.*, " +
                         "M.Total - isnull(P.Pagado, 0) - isnull(N.Acreditado, 0) as Saldo " +
                         "from #Maestra M " +
                         "left join (select UUIDDoctoRel, sum(ImpPagado) as Pagado from #Pagos group by UUIDDoctoRel) P on P.UUIDDoctoRel = M.UUID " +
                         "left join (select UUIDDoctoRelNC, sum(Total) as Acreditado from #NotasCredito group by UUIDDoctoRelNC) N on N.UUIDDoctoRelNC = M.UUID " +
                         "order by M.FechaFacturacion";
            return CLS_gMaestraDAL.ExecuteDatatable(sql, null, null, conn);
        }
    }
}
