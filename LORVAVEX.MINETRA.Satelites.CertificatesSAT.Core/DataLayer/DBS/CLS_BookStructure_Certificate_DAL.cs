/*
 * Brings the certificate book's header table up to date by adding the KeyConfigFile and PfxFile
 * columns when they are absent. The table name is resolved through CLS_MAESTRA from the book name
 * that CLS_Certificate_DAL defines. The whole check-and-alter script runs as a single batch on
 * ConnectionString.
 */
using System;
using static LORVAVEX.PROCNASA.GLOBAL;
using LORVAVEX.PROCNASA.DataAccess;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer;
using System.Text;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer.DBS
{
    public class CLS_BookStructure_Certificate_DAL
    {
        #region Propiedades

        public string ConnectionString { get; set; }

        #endregion

        #region Constructores

        public CLS_BookStructure_Certificate_DAL()
        {
            // Without a global connection string, the property stays null unless a caller sets it
            // before calling AlterTableCertificateTable.
            if (!string.IsNullOrEmpty(CONFIG.SystemConnectionString))
            {
                ConnectionString = CONFIG.SystemConnectionString;
            }
        }

        #endregion

        #region Métodos

        public void AlterTableCertificateTable()
        {
            try
            {
                string tableCertificate = new CLS_MAESTRA() { ConnectionString = ConnectionString }
                                                 .GetHeaderTableName(BookName: CLS_Certificate_DAL.BookName.ToString());
                StringBuilder sCommand = new StringBuilder();
                // Each ALTER is guarded by an INFORMATION_SCHEMA.COLUMNS lookup, so running the
                // method again leaves existing columns alone instead of failing on a duplicate
                // column name.
                sCommand.AppendLine(string.Format("if (not exists(select top 1 data_type from INFORMATION_SCHEMA.COLUMNS where (table_name='{0}')and(column_name='{1}'))) ", tableCertificate, "KeyConfigFile"));
                sCommand.AppendLine("begin ");
                sCommand.AppendLine(string.Format("     ALTER TABLE {0} ADD {1} image ", tableCertificate, "KeyConfigFile"));//KeyConfigFile Campo de Archivo de llave Encriptado
                sCommand.AppendLine("end");

                // PfxFile gets the same guard, and both columns use the image type to hold binary
                // file content.
                sCommand.AppendLine(string.Format("if (not exists(select top 1 data_type from INFORMATION_SCHEMA.COLUMNS where (table_name='{0}')and(column_name='{1}'))) ", tableCertificate, "PfxFile"));
                sCommand.AppendLine("begin ");
                sCommand.AppendLine(string.Format("     ALTER TABLE {0} ADD {1} image ", tableCertificate, "PfxFile"));//PfxFile Campo de Archivo PFX Certificado
                sCommand.AppendLine("end");

                //EJECUTAR LA INSTRUCCION
                SQLDisconectedSchema.ExecuteNonQuery(sCommand.ToString(), ConnectionString);

            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        #endregion
    }
}
