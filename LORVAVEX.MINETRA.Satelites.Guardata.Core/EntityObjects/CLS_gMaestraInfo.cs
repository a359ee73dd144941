/*
 * Holds one CFDI row of the master book as a mutable entity. Its nested FieldNames class gives,
 * through virtual getters, the column name for each stored field. Entity properties and column
 * names do not always match: FieldNames gives NUM_DOC for ID, TipoCambio for TipoDeCambio and Anio
 * for the year, while the entity spells its properties uuid and Año. Some properties have no
 * FieldNames entry at all. String properties start as empty strings rather than null, and unset
 * dates hold DateTime.MinValue.
 */
using System;

namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
{
    /// <summary>
    /// One CFDI of the master book (gMaestra for Guardata; gMaestraSAT for AuditaNET, whose
    /// columns carry the suffix "SAT").
    /// </summary>
    public class CLS_gMaestraInfo
    {
        /// <summary>
        /// Column names of the master book. Each name is virtual so a book with other column
        /// names (AuditaNET's gMaestraSAT) answers its own; queries are built from an instance.
        /// </summary>
        public class FieldNames
        {
            /// <summary>
            /// The key column is NUM_DOC, not ID; a subclass that overrides this getter changes
            /// only the name returned, never the entity's ID property.
            /// </summary>
            public virtual string ID { get { return "NUM_DOC"; } }
            public virtual string UUID { get { return "UUID"; } }
            public virtual string Serie { get { return "Serie"; } }
            public virtual string Folio { get { return "Folio"; } }
            public virtual string RFCEmisor { get { return "RFCEmisor"; } }
            public virtual string RazonSocialEmisor { get { return "RazonSocialEmisor"; } }
            public virtual string RFCReceptor { get { return "RFCReceptor"; } }
            public virtual string RazonSocialReceptor { get { return "RazonSocialReceptor"; } }
            public virtual string Origen { get { return "Origen"; } }
            public virtual string TipoComprobante { get { return "TipoComprobante"; } }
            public virtual string FechaFacturacion { get { return "FechaFacturacion"; } }
            public virtual string FechaTimbrado { get { return "FechaTimbrado"; } }
            public virtual string FechaCancelacion { get { return "FechaCancelacion"; } }
            public virtual string FormaDePago { get { return "FormaDePago"; } }
            public virtual string MetodoDePago { get { return "MetodoDePago"; } }
            public virtual string Moneda { get { return "Moneda"; } }
            /// <summary>
            /// Unlike the other entries, the column name returned here, TipoCambio, differs from
            /// the entry name TipoDeCambio.
            /// </summary>
            public virtual string TipoDeCambio { get { return "TipoCambio"; } }
            public virtual string Subtotal { get { return "Subtotal"; } }
            public virtual string Descuento { get { return "Descuento"; } }
            public virtual string Iva { get { return "Iva"; } }
            public virtual string Total { get { return "Total"; } }
            /// <summary>
            /// The column is Anio, but the entity has no Anio property; its int property is spelled
            /// Año.
            /// </summary>
            public virtual string Anio { get { return "Anio"; } }
            public virtual string Mes { get { return "Mes"; } }
            public virtual string Version { get { return "Version"; } }
            public virtual string Cancelado { get { return "Cancelado"; } }
            public virtual string XML { get { return "XML"; } }
            public virtual string AcuseCancelado { get { return "AcuseCancelado"; } }
            public virtual string AgrupacionId { get { return "AgrupacionId"; } }
            public virtual string IdPDF { get { return "IdPDF"; } }
            public virtual string ISHImporte { get { return "ISHImporte"; } }
            public virtual string ISHPorcentaje { get { return "ISHPorcentaje"; } }
            public virtual string IsValid { get { return "IsValid"; } }
        }

        public int ID { get; set; }
        /// <summary>
        /// Spelled uuid, while FieldNames offers UUID; the two differ in case.
        /// </summary>
        public string uuid { get; set; } = "";
        public string Serie { get; set; } = "";
        public string Folio { get; set; } = "";
        public string RFCEmisor { get; set; } = "";
        public string RazonSocialEmisor { get; set; } = "";
        public string RFCReceptor { get; set; } = "";
        public string RazonSocialReceptor { get; set; } = "";
        public string Origen { get; set; } = "";
        public string TipoComprobante { get; set; } = "";
        /// <summary>
        /// These dates are non-nullable, so an unset one is DateTime.MinValue; FechaCancelacion
        /// keeps that value unless it is assigned.
        /// </summary>
        public DateTime FechaFacturacion { get; set; }
        public DateTime FechaTimbrado { get; set; }
        public DateTime FechaCancelacion { get; set; }
        public string FormaDePago { get; set; } = "";
        public string MetodoDePago { get; set; } = "";
        public string Moneda { get; set; } = "";
        public double TipoDeCambio { get; set; }
        public double Subtotal { get; set; }
        public double Descuento { get; set; }
        public double Iva { get; set; }
        public double Total { get; set; }
        public int Año { get; set; }
        public string Mes { get; set; } = "";
        /// <summary>
        /// FechaPago, ClaveNomina, TipoNomina and PeriodicidadPago have no entry in FieldNames, so
        /// FieldNames gives no column name for them.
        /// </summary>
        public DateTime FechaPago { get; set; }
        public string ClaveNomina { get; set; } = "";
        public string TipoNomina { get; set; } = "";
        public string PeriodicidadPago { get; set; } = "";
        /// <summary>CFDI version as stored ("3.3", "4.0").</summary>
        public string VersionCFDI { get; set; } = "";
        /// <summary>The same CFDI version, under the name the cancellation code reads.</summary>
        public string Version { get { return VersionCFDI; } set { VersionCFDI = value; } }
        public int AgrupacionId { get; set; }
        /// <summary>
        /// Cancelado is a plain flag, separate from FechaCancelacion and AcuseCancelado, and
        /// nothing in this class keeps the three in step.
        /// </summary>
        public bool Cancelado { get; set; }
        public int IdPDF { get; set; }
        public double ISHImporte { get; set; }
        public double ISHPorcentaje { get; set; }
        public bool IsValid { get; set; }
        public string XML { get; set; } = "";
        /// <summary>
        /// Like XML, this is an empty string when unset rather than null.
        /// </summary>
        public string AcuseCancelado { get; set; } = "";
    }
}
