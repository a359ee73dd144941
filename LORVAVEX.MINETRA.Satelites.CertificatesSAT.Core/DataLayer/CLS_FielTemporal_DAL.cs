/*
 * Persists the temporary FIEL record in the book named Aud_FielTemporal and validates a
 * certificate/key/password triple. Reads query the book by name through SqlHelper against
 * CONFIG.SystemConnectionString and map rows to CLS_FielTemporalInfo. Writes build a list of
 * CLS_FieldValues and pass it to Functions.InsertinBook or UpdateinBook with the ConnectionString
 * property, but only after CLS_MAESTRA resolves a header table for the book. Certificate
 * processing goes through FirebirdCryptography.ExtractAndEncryptPrivateKeyEx, and its numeric
 * State becomes either a filled CLS_CertificadoInfo or an exception with a Spanish message.
 */
using Cryptography.Components;
using Cryptography.Entities;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects;
using LORVAVEX.PROCNASA.BusinessLayer;
using LORVAVEX.PROCNASA.DataAccess;
using static LORVAVEX.PROCNASA.GLOBAL;
using System;
using System.Collections.Generic;
using System.Data;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer
{
    public class CLS_FielTemporal_DAL
    {
        #region Constructores

        public CLS_FielTemporal_DAL()
        {
            // Left null when the global connection string is empty. Insert and Update then pass
            // that value on, while GetFIEL and GetData read CONFIG.SystemConnectionString directly
            // on each call.
            if (!string.IsNullOrEmpty(CONFIG.SystemConnectionString))
            {
                ConnectionString = CONFIG.SystemConnectionString;
            }
        }

        #endregion

        #region Campos

        /// <summary>
        /// Shared by every query and write here, and passed to CLS_MAESTRA to look up the book's
        /// header table.
        /// </summary>
        public const string BookName = "Aud_FielTemporal";

        #endregion

        #region Propiedades
        public string ConnectionString { get; set; }

        #endregion

        #region Campos

        /// <summary>
        /// Overwritten by each Insert and Update with the resolved header table name; it only
        /// decides whether the write runs.
        /// </summary>
        private string TableName = string.Empty;

        #endregion

        public CLS_FielTemporalInfo GetFIEL()
        {
            // With the arguments filled in, the query reads: select top 1 * from Aud_FielTemporal
            // where Num_Doc > 0 order by Num_Doc desc; so the row with the highest positive
            // Num_Doc is treated as the current record.
            DataTable result = SqlHelper.ExecuteDatatable(string.Format("select top 1 * from {1} where {0} > 0 order by {0} desc;", "Num_Doc", BookName), CONFIG.SystemConnectionString);
            if (result != null && result.Rows.Count > 0)
            {
                return GetFIELInfo(result.Rows[0]);
            }
            return null;
        }

        private CLS_FielTemporalInfo GetFIELInfo(DataRow row)
        {
            if (row != null)
            {
                CLS_FielTemporalInfo result = new CLS_FielTemporalInfo();
                // Num_Doc becomes the Id that the business layer tests for being positive and
                // later passes to Update.
                result.Id = Convert.ToInt32(row["Num_Doc"]);
                result.RutaCertificado = row["RutaCertificado"].ToString();
                result.RutaKey = row["RutaKey"].ToString();
                result.ClavePrivada = (row["ClavePrivada"].ToString());
                result.RFC = row["RFC"].ToString();
                // A DBNull date column turns into an empty string through ToString, so the
                // property keeps its default value instead of reaching Convert.ToDateTime.
                if (!string.IsNullOrEmpty(row["ValidoDe"].ToString()))
                    {
                    result.ValidoDe = Convert.ToDateTime(row["ValidoDe"].ToString());
                }
                if (!string.IsNullOrEmpty(row["ValidoHasta"].ToString()))
                {
                    result.ValidoHasta = Convert.ToDateTime(row["ValidoHasta"].ToString());
                }
                return result;
            }
            else
            {
                throw new ArgumentNullException("El Valor del registro especificado está vacio.");
            }

        }

        public int Insert(CLS_FielTemporalInfo FielInfo)
        {
            try
            {
                if (FielInfo != null)
                {
                    List<CLS_FieldValues> CampoValores = new List<CLS_FieldValues>();


                    CampoValores.Add(new CLS_FieldValues("RutaCertificado", FielInfo.RutaCertificado));
                    CampoValores.Add(new CLS_FieldValues("RutaKey", FielInfo.RutaKey));
                    CampoValores.Add(new CLS_FieldValues("RFC", FielInfo.RFC));
                    // The private key text is stored as a Memo field, while the other text fields
                    // use the CLS_FieldValues default type.
                    CampoValores.Add(new CLS_FieldValues("ClavePrivada", FielInfo.ClavePrivada, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Memo));
                   
                    // Both dates are passed as the text of DateTime.ToString, tagged with
                    // FieldType.Numeric.
                    CampoValores.Add(new CLS_FieldValues("ValidoDe", FielInfo.ValidoDe.ToString(), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numeric));
                    CampoValores.Add(new CLS_FieldValues("ValidoHasta", FielInfo.ValidoHasta.ToString(), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numeric));

                    //ESTABLECE LA CONEXION AL DIRECTORIO
                    var _M = new CLS_MAESTRA() { ConnectionString = ConnectionString };
                    // When no header table is registered for the book, the insert is skipped and
                    // the method falls through to return 0.
                    TableName = _M.GetHeaderTableName(BookName);
                    if (!string.IsNullOrEmpty(TableName))
                    {
                        // The returned int goes back through CLS_FielTemporal_BAL.Save to its
                        // caller.
                        return Functions.InsertinBook(BookName, CampoValores, null, ConnectionString);
                    }

                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
            return 0;
        }

        public int Update(CLS_FielTemporalInfo FielInfo)
        {
            try
            {
                if (FielInfo != null)
                {
                    List<CLS_FieldValues> CampoValores = new List<CLS_FieldValues>();


                    CampoValores.Add(new CLS_FieldValues("RutaCertificado", FielInfo.RutaCertificado));
                    CampoValores.Add(new CLS_FieldValues("RutaKey", FielInfo.RutaKey));
                    CampoValores.Add(new CLS_FieldValues("RFC", FielInfo.RFC));
                    CampoValores.Add(new CLS_FieldValues("ClavePrivada", FielInfo.ClavePrivada, LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Memo));

                    CampoValores.Add(new CLS_FieldValues("ValidoDe", FielInfo.ValidoDe.ToString(), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numeric));
                    CampoValores.Add(new CLS_FieldValues("ValidoHasta", FielInfo.ValidoHasta.ToString(), LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums.FieldType.Numeric));

                    //ESTABLECE LA CONEXION AL DIRECTORIO
                    var _M = new CLS_MAESTRA() { ConnectionString = ConnectionString };
                    // Same gate as Insert: an unresolved header table means nothing is updated and
                    // 0 is returned.
                    TableName = _M.GetHeaderTableName(BookName);
                    if (!string.IsNullOrEmpty(TableName))
                    {
                        // FielInfo.Id, the Num_Doc read by GetFIEL, selects which book entry is
                        // overwritten with the field list above.
                        return Functions.UpdateinBook(BookName, CampoValores, null, FielInfo.Id, ConnectionString);
                    }

                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
            return 0;
        }

        public DataTable GetData()
        {
            try
            {
                // Returns only the columns FHA_ALTA, RFC, VALIDODE, VALIDOHASTA and NOTIFICAR,
                // newest Num_Doc first; as in GetFIEL, rows with Num_Doc 0 or below are excluded.
                return SqlHelper.ExecuteDatatable(string.Format("select FHA_ALTA, RFC,VALIDODE,VALIDOHASTA,NOTIFICAR from {1} where {0} > 0 order by {0} desc;", "Num_Doc", BookName), CONFIG.SystemConnectionString);

            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        public CLS_CertificadoInfo ProcessCertificatePrivateFile(CLS_CertificadoInfo CertificadoInfo)
        {
            try
            {
                FirebirdCryptography FiebirdCrypt = new FirebirdCryptography();
                CertificateInfo iInfo = new CertificateInfo();
                CLS_CertificadoInfo objCertificadoInfo = new CLS_CertificadoInfo();
                var keyfile = string.Empty;
                var certfile = string.Empty;
                var pass = string.Empty;
                DateTime? hoy = DateTime.Today;
                keyfile = CertificadoInfo.KeyFile;
                certfile = CertificadoInfo.CetificateFile;
                pass = CertificadoInfo.Password;
                // The inputs are checked in the order key, certificate, password, so the first
                // blank one decides the message; a null value fails on Trim instead and is
                // rewrapped by the catch below.
                if (CertificadoInfo.KeyFile.Trim() == string.Empty)
                {
                    throw new Exception("Debe especificar archivo de llave publica (.key)");
                }
                if (CertificadoInfo.CetificateFile.Trim() == string.Empty)
                {
                    throw new Exception("Debe especificar archivo de certificado (.cer)");
                }
                if (CertificadoInfo.Password.Trim() == string.Empty)
                {
                    throw new Exception("Debe especificar contraseña del archivo");
                }
                // Today's date is passed along with the file paths and the password; the returned
                // CertificateInfo carries a State code plus the extracted certificate data.
                iInfo = FiebirdCrypt.ExtractAndEncryptPrivateKeyEx(keyfile, pass, certfile,hoy);
                // State 0 is the success code. Only then is the result filled, including the raw
                // bytes of both files read from the trimmed paths and the password reused as
                // PfxPassword.
                if (iInfo != null && iInfo.State == 0)
                {
                    objCertificadoInfo.SerialNumber = iInfo.SerialNumber;
                    objCertificadoInfo.ValidFrom = iInfo.ValidFrom;
                    objCertificadoInfo.ValidTo = iInfo.ValidTo;
                    objCertificadoInfo.Data = iInfo.Data;
                    objCertificadoInfo.Active = iInfo.Active;
                    objCertificadoInfo.ResultKeyFile = iInfo.ResultKeyFile;
                    objCertificadoInfo.PfxFile = iInfo.PfxFile;
                    objCertificadoInfo.PfxPassword = pass;
                    objCertificadoInfo.KeyFile = CertificadoInfo.KeyFile;
                    objCertificadoInfo.CetificateFile = CertificadoInfo.CetificateFile;
                    objCertificadoInfo.Password = CertificadoInfo.Password;
                    objCertificadoInfo.CetificateFileBytes = CLS_FileAccess.GetFileAsByteArray(CertificadoInfo.CetificateFile.Trim());
                    objCertificadoInfo.KeyFileBytes = CLS_FileAccess.GetFileAsByteArray(CertificadoInfo.KeyFile.Trim());
                    objCertificadoInfo.PrivateKeyLength = iInfo.PrivateKeyLength;
                }
                // States 1 to 8 each raise an exception naming the step that failed, for example 1
                // for a wrong password and 4 when the public and private keys do not correspond; 0
                // and any other value fall through.
                switch (iInfo.State)
                {
                    case 1:
                        throw new System.Exception("Contraseña incorrecta");
                    case 2:
                        throw new System.Exception("Problema al generar archivo codigo TXT");
                    case 3:
                        throw new System.Exception("Problema al acceder archivo codigo TXT");
                    case 4:
                        throw new System.Exception("Llave Publica y Privada no corresponden.");
                    case 5:
                        throw new System.Exception("Problema al generar archivo codigo CONFIG");
                    case 6:
                        throw new System.Exception("Problemas al generar el archivo PEM del certificado.");
                    case 7:
                        throw new System.Exception("Problemas al generar el archivo PFX del certificado.");
                    case 8:
                        throw new System.Exception("Problemas al leer el archivo PFX del certificado.");
                    default:
                        break;
                }
                // For a State outside 0 to 8, this object comes back with none of its fields set.
                return objCertificadoInfo;
            }
            catch (Exception Ex)
            {
                // Every failure, including the validation messages above, reaches the caller as a
                // plain Exception that keeps only the message.
                throw new System.Exception(Ex.Message);
            }
        }


        
        
    }
}
