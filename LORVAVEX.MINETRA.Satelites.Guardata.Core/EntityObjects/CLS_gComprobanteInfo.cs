namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
{
    /// <summary>
    /// Header of a stored CFDI (gComprobanteENC; AuditaNET's gComprobanteSATENC), linked to its
    /// master row through IdgMaestra.
    /// </summary>
    public class CLS_gComprobanteInfo
    {
        /// <summary>Column names of the comprobante header book (virtual, see CLS_gMaestraInfo.FieldNames).</summary>
        public class FieldNames
        {
            public virtual string ID { get { return "NUM_DOC"; } }
            public virtual string IdgMaestra { get { return "IdgMaestra"; } }
            public virtual string Subtotal { get { return "Subtotal"; } }
            public virtual string Descuento { get { return "Descuento"; } }
            public virtual string Iva { get { return "Iva"; } }
            public virtual string Total { get { return "Total"; } }
            public virtual string SelloCFD { get { return "SelloCFD"; } }
        }

        public int ID { get; set; }
        public int IdgMaestra { get; set; }
        public double Subtotal { get; set; }
        public double Descuento { get; set; }
        public double Iva { get; set; }
        public double Total { get; set; }
        /// <summary>The issuer's seal (Sello attribute of the CFDI).</summary>
        public string SelloCFD { get; set; } = "";
    }

    /// <summary>Payment complement (pago10/pago20 Pago and its DoctoRelacionado rows).</summary>
    public class CLS_Pago
    {
        /// <summary>Column names of the payments book (virtual, see CLS_gMaestraInfo.FieldNames).</summary>
        public class FieldNames
        {
            public virtual string ID { get { return "NUM_DOC"; } }
            public virtual string IdgMaestra { get { return "IdgMaestra"; } }
            public virtual string FechaPago { get { return "FechaPago"; } }
            public virtual string FormaDePagoP { get { return "FormaDePagoP"; } }
            public virtual string MonedaP { get { return "MonedaP"; } }
            public virtual string Monto { get { return "Monto"; } }
        }
    }

    /// <summary>A document paid by a payment complement (DoctoRelacionado).</summary>
    public class CLS_DoctoRelacionado
    {
        /// <summary>Column names of the related-documents book (virtual, see CLS_gMaestraInfo.FieldNames).</summary>
        public class FieldNames
        {
            public virtual string ID { get { return "NUM_DOC"; } }
            public virtual string IdPago { get { return "IdPago"; } }
            public virtual string IdDocumento { get { return "IdDocumento"; } }
            public virtual string NumParcialidad { get { return "NumParcialidad"; } }
            public virtual string ImpSaldoAnt { get { return "ImpSaldoAnt"; } }
            public virtual string ImpPagado { get { return "ImpPagado"; } }
            public virtual string ImpSaldoInsoluto { get { return "ImpSaldoInsoluto"; } }
        }
    }
}
