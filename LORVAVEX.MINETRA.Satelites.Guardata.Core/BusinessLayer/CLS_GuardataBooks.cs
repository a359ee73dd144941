using System;
using System.Collections.Generic;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer;

namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
{
    /// <summary>Header of the stored CFDIs (one per master row, linked by IdgMaestra).</summary>
    public class CLS_gComprobanteBAL
    {
        public virtual string BookName { get { return "gComprobanteENC"; } }

        /// <summary>Ending of every column name ("" here; AuditaNET's books use "SAT").</summary>
        protected virtual string Suffix { get { return ""; } }

        /// <summary>Name of the print format (report) of these CFDIs.</summary>
        public virtual string FormatPrintName { get { return "GetComprobantes"; } }

        public CLS_BookStructure GetBookStructure(string AssemblyName)
        {
            return CLS_BookStructureBuilder.Build(AssemblyName, BookName, "Encabezado de los comprobantes CFDI.", "1.0.0.1",
                "IdgMaestra" + Suffix + "|NUMERO|0", "Version" + Suffix + "|TEXTO|10", "Serie" + Suffix + "|TEXTO|25", "Folio" + Suffix + "|TEXTO|40", "Fecha" + Suffix + "|FECHA|0",
                "FormaDePago" + Suffix + "|TEXTO|50", "MetodoDePago" + Suffix + "|TEXTO|50", "CondicionesDePago" + Suffix + "|TEXTO|250", "Moneda" + Suffix + "|TEXTO|10",
                "TipoCambio" + Suffix + "|NUMERO|0", "Subtotal" + Suffix + "|NUMERO|0", "Descuento" + Suffix + "|NUMERO|0", "Iva" + Suffix + "|NUMERO|0", "Total" + Suffix + "|NUMERO|0",
                "LugarExpedicion" + Suffix + "|TEXTO|10", "NoCertificado" + Suffix + "|TEXTO|20", "SelloCFD" + Suffix + "|MEMO|0", "SelloSAT" + Suffix + "|MEMO|0");
        }

        /// <summary>
        /// Makes sure the print format of these CFDIs is registered: when no report answers
        /// FormatPrintName, one is registered under that name, run by the stored procedure of
        /// the same name with its one question, the master number @Id, and a blank layout
        /// (FormatPrintName.rpt) attached in place of the missing one.
        /// </summary>
        public void GetOrCreateDefaultFormatPrint()
        {
            CLS_ReportBAL reports = new CLS_ReportBAL();
            CLS_ReportInfo report = reports.GetReport(FormatPrintName);
            if (report == null || report.Id <= 0)
            {
                report = new CLS_ReportInfo();
                report.Name = FormatPrintName;
                report.Description = FormatPrintName;
                report.StoredProcedure = FormatPrintName;
                List<CLS_ReportQuestionInfo> questions = new List<CLS_ReportQuestionInfo>();
                questions.Add(new CLS_ReportQuestionInfo { FilterName = "@Id", FilterPrompt = "Id: ", FieldType = "NUMERO", CompareOperator = "Igual a", Obligatorio = true });
                int id = reports.Save(report, questions);
                new CLS_FileAttach().Save("dbConf_Reportes", id, FormatPrintName + ".rpt", new byte[0], "");
            }
        }
    }

    /// <summary>Log of the downloads and imports of CFDIs.</summary>
    public class CLS_BitacoraBAL
    {
        public const string BookName = "gBitacora";

        public CLS_BookStructure GetBookStructure(string AssemblyName)
        {
            return GetBookStructure(AssemblyName, BookName);
        }

        protected static CLS_BookStructure GetBookStructure(string AssemblyName, string Book)
        {
            return CLS_BookStructureBuilder.Build(AssemblyName, Book, "Bitácora de descargas e importaciones.", "1.0.0.1",
                "Proceso|TEXTO|100", "Archivo|TEXTO|500", "UUID|TEXTO|50", "Registros|NUMERO|0",
                "Resultado|TEXTO|250", "Tipo|TEXTO|100", "Observaciones|MEMO|0");
        }

        /// <summary>Adds an entry to the Guardata log; returns the new entry's number.</summary>
        public static int PushBitacora(string Proceso, string Archivo, string UUID, int Registros, string Resultado, string Tipo, string Observaciones)
        {
            return Push(BookName, Proceso, Archivo, UUID, Registros, Resultado, Tipo, Observaciones);
        }

        protected static int Push(string Book, string Proceso, string Archivo, string UUID, int Registros, string Resultado, string Tipo, string Observaciones)
        {
            List<CLS_FieldValues> values = new List<CLS_FieldValues>();
            values.Add(new CLS_FieldValues("Proceso", Proceso ?? ""));
            values.Add(new CLS_FieldValues("Archivo", Archivo ?? ""));
            values.Add(new CLS_FieldValues("UUID", UUID ?? ""));
            values.Add(new CLS_FieldValues("Registros", Registros.ToString(), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numeric));
            values.Add(new CLS_FieldValues("Resultado", Resultado ?? ""));
            values.Add(new CLS_FieldValues("Tipo", Tipo ?? ""));
            values.Add(new CLS_FieldValues("Observaciones", Observaciones ?? "", LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Memo));
            return Functions.InsertinBook(Book, values, null);
        }
    }

    /// <summary>Payroll receipts (complemento de nómina) of the master CFDIs.</summary>
    public class CLS_ReciboBAL
    {
        public virtual string BookName { get { return "gRecibo"; } }

        /// <summary>Ending of every column name ("" here; AuditaNET's books use "SAT").</summary>
        protected virtual string Suffix { get { return ""; } }

        public CLS_BookStructure GetBookStructure(string AssemblyName)
        {
            return CLS_BookStructureBuilder.Build(AssemblyName, BookName, "Recibos de nómina.", "1.0.0.1",
                "IdgMaestra" + Suffix + "|NUMERO|0", "TipoNomina" + Suffix + "|TEXTO|5", "FechaPago" + Suffix + "|FECHA|0", "FechaInicialPago" + Suffix + "|FECHA|0",
                "FechaFinalPago" + Suffix + "|FECHA|0", "NumDiasPagados" + Suffix + "|NUMERO|0", "TotalPercepciones" + Suffix + "|NUMERO|0",
                "TotalDeducciones" + Suffix + "|NUMERO|0", "TotalOtrosPagos" + Suffix + "|NUMERO|0", "NumEmpleado" + Suffix + "|TEXTO|15",
                "Curp" + Suffix + "|TEXTO|18", "NumSeguridadSocial" + Suffix + "|TEXTO|15", "PeriodicidadPago" + Suffix + "|TEXTO|5", "ClaveNomina" + Suffix + "|TEXTO|50");
        }
    }

    /// <summary>Groups into which the master CFDIs are classified (AgrupacionId).</summary>
    public class CLS_AgrupacionesBAL
    {
        public virtual string BookName { get { return "gAgrupaciones"; } }

        /// <summary>Ending of every column name ("" here; AuditaNET's books use "SAT").</summary>
        protected virtual string Suffix { get { return ""; } }

        public CLS_BookStructure GetBookStructure(string AssemblyName)
        {
            return CLS_BookStructureBuilder.Build(AssemblyName, BookName, "Agrupaciones de comprobantes.", "1.0.0.1",
                "Clave" + Suffix + "|TEXTO|20", "Descripcion" + Suffix + "|TEXTO|250");
        }
    }

    /// <summary>Payment complements: the books of payments and of the documents they pay.</summary>
    public class CLS_ComplementosPagosBAL
    {
        public virtual string BookNamePagos { get { return "gPagos"; } }
        public virtual string BookNameDoctoRelacionado { get { return "gDoctoRelacionado"; } }
    }
}
