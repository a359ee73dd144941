// QR codes of Guardata's CFDIs for printed reports (012 CfdiCancellationForm prints them).
using System;
using System.Data.SqlClient;
using System.Globalization;

namespace LORVAVEX.MINETRA.Satelites.Guardata.Core.BusinessLayer
{
    /// <summary>
    /// The QR text of one CFDI (SAT's verification string) kept in table gQRCode under a report id
    /// and the CFDI's master id while a report that prints it renders.
    /// </summary>
    public class CLS_QRCodeBAL
    {
        public string ConnectionString { get; set; } = LORVAVEX.PROCNASA.GLOBAL.CONFIG.SystemConnectionString;

        /// <summary>Builds the QR text and stores it (replacing an earlier one for the same ids); returns the text.</summary>
        public string BuildAndInsertQRCode(int Id, int IdMaestra, double Total, double TipoCambio, string Version, string Sello,
                                           string RfcEmisor, string RfcReceptor, string UUID, int Decimals)
        {
            string sello = Sello ?? string.Empty;
            string text = string.Format(CultureInfo.InvariantCulture, "?id={0}&re={1}&rr={2}&tt={3}&fe={4}",
                UUID, RfcEmisor, RfcReceptor, Math.Round(Total, Math.Max(0, Decimals)).ToString("0.000000", CultureInfo.InvariantCulture),
                sello.Length >= 8 ? sello.Substring(sello.Length - 8) : sello);
            Execute("IF NOT EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'gQRCode') " +
                    "CREATE TABLE gQRCode (Id int NOT NULL, IdMaestra int NOT NULL, Version nvarchar(10) NULL, QRText nvarchar(max) NULL)");
            DeleteQRCode(Id, IdMaestra);
            Execute("INSERT INTO gQRCode (Id, IdMaestra, Version, QRText) VALUES (@id, @idm, @ver, @txt)",
                    "@id", Id, "@idm", IdMaestra, "@ver", Version ?? string.Empty, "@txt", text);
            return text;
        }

        public void DeleteQRCode(int Id, int IdMaestra)
        {
            Execute("IF EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'gQRCode') " +
                    "DELETE FROM gQRCode WHERE Id = @id AND IdMaestra = @idm", "@id", Id, "@idm", IdMaestra);
        }

        private void Execute(string sql, params object[] args)
        {
            using (var connection = new SqlConnection(ConnectionString))
            using (var command = new SqlCommand(sql, connection))
            {
                for (int i = 0; i + 1 < args.Length; i += 2) command.Parameters.AddWithValue((string)args[i], args[i + 1]);
                connection.Open();
                command.ExecuteNonQuery();
            }
        }
    }
}
