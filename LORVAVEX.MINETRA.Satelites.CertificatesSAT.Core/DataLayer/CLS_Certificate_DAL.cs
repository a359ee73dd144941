/*
 * Stores and reads issuer certificate records. Insert sends the metadata fields to
 * Functions.InsertinBook, takes the new Id it returns, and then fills the binary columns with
 * separate parameterized UPDATEs against the header table that CLS_MAESTRA resolves from the book
 * name. Reads resolve the same table, pick rows by num_doc, by a date inside the validity range or
 * by serial number, and map each row through GetCertificado(DataRow). The SATsellos queries skip
 * that lookup and return raw DataTables. Every query uses the ConnectionString inherited from the
 * base class, which is copied into each new CLS_MAESTRA before the table-name lookup.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using System.Data;
using System.Globalization;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer;
using LORVAVEX.PROCNASA;

using LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer;
using ModEnums = LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer.ModEnums;
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer;
using LORVAVEX.PROCNASA.DataAccess;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer
{
    /// <summary>
    /// Data access for issuer certificates: the main book stores metadata and file bytes, and the
    /// SATsellos table is queried by taxpayer ID.
    /// </summary>
    public class CLS_Certificate_DAL : CLS_BaseDataObject
    {
        /// <summary>
        /// Book name passed to InsertinBook, UpdateinBook and GetHeaderTableName, so every
        /// certificate read and write goes to the table this name maps to.
        /// </summary>
        private const String m_BookNamePrefix = "eFact_Certificates";
        private const String m_BookNameCertificadosSAT = "SATSellos";
        
        /// <summary>
        /// Typed as Object, so a caller must cast or call ToString to use it as text.
        /// </summary>
        public static Object BookName
        {
            get { return m_BookNamePrefix; }
        }

        public static Object BookNameSatSellos
        {
            get { return m_BookNameCertificadosSAT; }
        }

        /// <summary>
        /// The base constructor has already set ConnectionString from the global configuration when
        /// that holds a non-empty value.
        /// </summary>
        public CLS_Certificate_DAL()
        {
        }

        #region Metodos ABC

        /// <summary>
        /// Inserts the row, then writes each binary column with a separate update keyed by the new
        /// Id; these steps share no transaction, so a failure leaves a partial row.
        /// </summary>
        public int Insert(CLS_CertificadoInfo CertificadoInfo)
        {
            try
            {
                List<CLS_FieldValues> FieldsValues = new List<CLS_FieldValues>();
                // Fields given without a type argument are passed as plain text values, while
                // dates and numbers carry an explicit ModEnums.FieldType.
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.SerialNumber, CertificadoInfo.SerialNumber));
                // DateTime.ToString() with no format uses the current culture, so the text handed
                // to the book layer follows the machine's date settings.
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.ValidFrom, CertificadoInfo.ValidFrom.ToString(), ModEnums.FieldType.Date));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.ValidTo, CertificadoInfo.ValidTo.ToString(), ModEnums.FieldType.Date));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.Data, CertificadoInfo.Data));
                // Active is stored as the numeric text "1" or "0", which GetCertificado turns back
                // into a bool.
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.Active, CertificadoInfo.Active ? "1" : "0", ModEnums.FieldType.Numeric));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.PfxPassword, CertificadoInfo.PfxPassword));
                // Password is written on insert but is not in the Update field list, so Update
                // never changes it.
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.Password, CertificadoInfo.Password));
                // PrivateKeyLength is sent as numeric text, for example 2048 becomes "2048".
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.PrivateKeyLength, CertificadoInfo.PrivateKeyLength.ToString(), ModEnums.FieldType.Numeric));

                // The Id must be set before the file updates below, because they filter on
                // num_doc.
                int iID = Functions.InsertinBook(m_BookNamePrefix, FieldsValues, null);
                // Writing the Id back lets the caller read the new key from the same object it
                // passed in.
                CertificadoInfo.Id = iID;
                
                // Each of these four calls runs its own UPDATE on the same num_doc row. The key
                // file is read from disk, the Pfx bytes are written only when present, and the
                // last two always run because the entity is not null at this point.
                InsertCertificadoFileToDb(CertificadoInfo);  // Insertar Key
                InsertCertificadoPfxFile(CertificadoInfo);   // Insertar Pfx
                InsertOriginalCertificadoFile(CertificadoInfo); // Insertar CER
                InsertOriginalKeyFile(CertificadoInfo); // Insertar KEY

                // The result is the Id from InsertinBook; the row counts from the file updates are
                // discarded.
                return iID;
            }
            catch (Exception ex)
            {
                // Any failure from the insert or from a file update ends up here, after any
                // earlier steps have already been committed.
                throw ex;
            }
        }

        /// <summary>
        /// Updates metadata only; the file columns and Password are left as stored.
        /// </summary>
        public int Update(CLS_CertificadoInfo CertificadoInfo)
        {
            try
            {
                List<CLS_FieldValues> FieldsValues = new List<CLS_FieldValues>();
                // The Id appears both in the field list and as the key argument to UpdateinBook.
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.Id, CertificadoInfo.Id.ToString(), ModEnums.FieldType.Numeric));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.SerialNumber, CertificadoInfo.SerialNumber));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.ValidFrom, CertificadoInfo.ValidFrom.ToString(), ModEnums.FieldType.Date));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.ValidTo, CertificadoInfo.ValidTo.ToString(), ModEnums.FieldType.Date));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.Data, CertificadoInfo.Data));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.Active, CertificadoInfo.Active ? "1" : "0", ModEnums.FieldType.Numeric));
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.PfxPassword, CertificadoInfo.PfxPassword));     
                FieldsValues.Add(new CLS_FieldValues(CLS_CertificadoInfo.FieldName.PrivateKeyLength, CertificadoInfo.PrivateKeyLength.ToString(), ModEnums.FieldType.Numeric));        

                // Returns whatever count UpdateinBook reports for the change.
                int iRet = Functions.UpdateinBook(m_BookNamePrefix, FieldsValues, null, CertificadoInfo.Id);

                return iRet;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Stores the bytes of the file named by ResultKeyFile in the column of the same name. It
        /// returns 0 when the path is blank or no such file exists, and otherwise the UPDATE's row
        /// count. A null ResultKeyFile throws on Trim.
        /// </summary>
        private int InsertCertificadoFileToDb(CLS_CertificadoInfo CertificadoInfo)
        {
            int iRet = 0;
            // The non-short-circuit & still evaluates File.Exists when the path is blank.
            if (CertificadoInfo.ResultKeyFile.Trim() != String.Empty & System.IO.File.Exists(CertificadoInfo.ResultKeyFile))
            {
                // The table name is looked up again on each call, using this object's connection
                // string.
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;

                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);

                // The file is opened read-only and read in one call into a buffer sized from
                // fs.Length.
                System.IO.FileStream fs = new System.IO.FileStream(CertificadoInfo.ResultKeyFile, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                // The buffer has the same length as the file.
                Byte[] bytes = new Byte[fs.Length];
                // The return value of Read is overwritten below by the update's row count.
                iRet = fs.Read(bytes, 0, bytes.Length);
                // The stream is closed before the database write, so the file is released even if
                // the UPDATE fails.
                fs.Close();

                // Actualiza en la bitacora.
                String sQuery = String.Format("update {0} set {1}=@{1} where (num_doc={2})", sTablename, CLS_CertificadoInfo.FieldName.ResultKeyFile, CertificadoInfo.Id.ToString());
                // The parameter name mirrors the placeholder built into the query. For a column C
                // the SQL reads "set C=@C" and the name added here is "@C".
                String[] sParamNames = { "@" + CLS_CertificadoInfo.FieldName.ResultKeyFile };
                object[] oParamValues = { bytes };
                // Goes through the base ExecuteNonQuery, which opens a connection of its own,
                // separate from the one the book insert used.
                iRet = ExecuteNonQuery(sQuery, sParamNames, oParamValues);
            }
            return iRet;
        }

        /// <summary>
        /// Writes the PfxFile bytes only when they are not null. Otherwise it returns 0 and the
        /// column keeps whatever the insert left in it.
        /// </summary>
        private int InsertCertificadoPfxFile(CLS_CertificadoInfo CertificadoInfo)
        {
            int iRet = 0;
            if(CertificadoInfo.PfxFile != null)
            {
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;
                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);

                // Actualiza en la bitacora.
                String sQuery = String.Format("update {0} set {1}=@{1} where (num_doc={2})", sTablename, CLS_CertificadoInfo.FieldName.PfxFile, CertificadoInfo.Id.ToString());
                String[] sParamNames = { String.Format("@{0}", CLS_CertificadoInfo.FieldName.PfxFile) };
                object[] oParamValues = { CertificadoInfo.PfxFile };
                // The byte array is bound as a parameter, so the data never becomes part of the
                // SQL text.
                iRet = ExecuteNonQuery(sQuery, sParamNames, oParamValues);
            }
            return iRet;
        }

        /// <summary>
        /// Runs whenever the entity is not null, so a null CetificateFileBytes is still sent as a
        /// parameter.
        /// </summary>
        private int InsertOriginalCertificadoFile(CLS_CertificadoInfo CertificadoInfo)
        {
            int iRet = 0;
            // Insert has already used the entity before calling this method, so on that path the
            // branch always runs.
            if(CertificadoInfo != null)
            {
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;
                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);

                // Actualiza en la bitacora.
                String sQuery = String.Format("UPDATE {0} SET {1}=@{1} WHERE (num_doc={2})", sTablename, CLS_CertificadoInfo.FieldName.CetificateFileBytes, CertificadoInfo.Id.ToString());
                String[] sParamNames = { String.Format("@{0}", CLS_CertificadoInfo.FieldName.CetificateFileBytes) };
                object[] oParamValues = { CertificadoInfo.CetificateFileBytes };
                // The affected row count, normally 1 for an existing num_doc, is returned to
                // Insert, which ignores it.
                iRet = ExecuteNonQuery(sQuery, sParamNames, oParamValues);
            }
            return iRet;
        }

        /// <summary>
        /// Follows the same pattern as InsertOriginalCertificadoFile for the KeyFileBytes column,
        /// sending the value even when it is null.
        /// </summary>
        private int InsertOriginalKeyFile(CLS_CertificadoInfo CertificadoInfo)
        {
            int iRet = 0;
            if(CertificadoInfo != null)
            {
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;
                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);

                // Actualiza en la bitacora.
                String sQuery = String.Format("UPDATE {0} SET {1}=@{1} WHERE (num_doc={2})", sTablename, CLS_CertificadoInfo.FieldName.KeyFileBytes, CertificadoInfo.Id.ToString());
                String[] sParamNames = { String.Format("@{0}", CLS_CertificadoInfo.FieldName.KeyFileBytes) };
                object[] oParamValues = { CertificadoInfo.KeyFileBytes };
                iRet = ExecuteNonQuery(sQuery, sParamNames, oParamValues);
            }
            return iRet;
        }
        #endregion

        #region Metodos Funcionales
        /// <summary>
        /// Returns the first certificate whose validity strictly contains the date; an invoice
        /// dated exactly on ValidFrom or ValidTo matches nothing, and with overlaps the chosen row
        /// depends on server order.
        /// </summary>
        public CLS_CertificadoInfo GetCertificadoActivo(DateTime InvoiceDate)
        {
            // Stays null when no certificate covers the date.
            CLS_CertificadoInfo Certificado = null;
            try
            {
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;

                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);
                // The date is embedded as ISO 8601 text, which the server reads the same way
                // regardless of its date settings.
                DataTable dtCertificados = SqlHelper.ExecuteDatatable(String.Format("select top 1 * from {0} where (num_doc>0) and ValidFrom < '{1}' and ValidTo > '{1}';", sTablename, InvoiceDate.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)), this.ConnectionString);
                // TOP 1 means that at most one row comes back, so only Rows[0] needs mapping.
                if (dtCertificados != null && dtCertificados.Rows.Count > 0)
                {
                    DataRow dRow = dtCertificados.Rows[0];
                    Certificado = GetCertificado(dRow);
                }
            }
            catch (Exception ex)
            {
                // Only the inner message is carried into the new exception, prefixed with the
                // class and method name.
                throw new Exception(String.Format("CLS_Certificate_DAL.GetCertificadoActivo: {0}", ex.Message));
            }

            return Certificado;
        }

        /// <summary>
        /// Maps a row to the entity; the file and key-length columns are read only when not NULL,
        /// otherwise the constructor defaults remain. Any failure is rethrown with the method name
        /// prefixed.
        /// </summary>
        public CLS_CertificadoInfo GetCertificado(DataRow Row)
        {
            try
            {
                // A null row throws inside the try, so the catch below prefixes it, giving
                // "CLS_Certificate_DAL.GetCertificado: No recibí los parámetros necesarios para
                // ejecutar esta función."
                if (Row != null)
                {
                    CLS_CertificadoInfo Certificado = new CLS_CertificadoInfo();

                    // A NULL in Id, ValidFrom, ValidTo or Active makes these Convert calls throw
                    // InvalidCastException, which the catch then rewraps.
                    Certificado.Id = Convert.ToInt32(Row[CLS_CertificadoInfo.FieldName.Id]);
                    Certificado.SerialNumber = Row[CLS_CertificadoInfo.FieldName.SerialNumber].ToString();
                    Certificado.ValidFrom = Convert.ToDateTime(Row[CLS_CertificadoInfo.FieldName.ValidFrom]);
                    Certificado.ValidTo = Convert.ToDateTime(Row[CLS_CertificadoInfo.FieldName.ValidTo]);
                    // Convert.ToBoolean accepts the numeric 0/1 stored by Insert.
                    Certificado.Active = Convert.ToBoolean(Row[CLS_CertificadoInfo.FieldName.Active]);
                    // ToString on DBNull yields an empty string, so a NULL Data column becomes "".
                    Certificado.Data = Row[CLS_CertificadoInfo.FieldName.Data].ToString();

                    if (!DBNull.Value.Equals(Row[CLS_CertificadoInfo.FieldName.PfxFile]))
                    {
                        // The direct cast expects a binary column; any other stored type throws
                        // and is rewrapped below.
                        Certificado.PfxFile = (byte[])Row[CLS_CertificadoInfo.FieldName.PfxFile];
                    }

                    if (!DBNull.Value.Equals(Row[CLS_CertificadoInfo.FieldName.KeyFileBytes]))
                    {
                        Certificado.KeyFileBytes = (byte[])Row[CLS_CertificadoInfo.FieldName.KeyFileBytes];
                    }

                    if (!DBNull.Value.Equals(Row[CLS_CertificadoInfo.FieldName.CetificateFileBytes]))
                    {
                        Certificado.CetificateFileBytes = (byte[])Row[CLS_CertificadoInfo.FieldName.CetificateFileBytes];
                    }

                    // Passwords are trimmed on load, so stored leading or trailing spaces are
                    // lost.
                    Certificado.Password = Row[CLS_CertificadoInfo.FieldName.Password].ToString().Trim();
                    // A NULL password column also comes back as an empty string, because
                    // DBNull.ToString() is empty.
                    Certificado.PfxPassword = Row[CLS_CertificadoInfo.FieldName.PfxPassword].ToString().Trim();

                    if (!DBNull.Value.Equals(Row[CLS_CertificadoInfo.FieldName.PrivateKeyLength]))
                    {
                        // When the column is NULL, PrivateKeyLength keeps the value set by the
                        // CLS_CertificadoInfo constructor.
                        Certificado.PrivateKeyLength = Convert.ToInt32(Row[CLS_CertificadoInfo.FieldName.PrivateKeyLength]);
                    }

                    return Certificado;
                }
                else
                {
                    throw new Exception("No recibí los parámetros necesarios para ejecutar esta función.");
                }
            }
            catch (Exception ex)
            {
                String sMessage = String.Format("CLS_Certificate_DAL.GetCertificado: {0}", ex.Message);
                // The message is written to the console before the new exception is thrown.
                Console.WriteLine(sMessage);
                throw new Exception(sMessage);
            }
        }

        /// <summary>
        /// Returns null when no row has the given Id.
        /// </summary>
        public CLS_CertificadoInfo GetCertificado(int IdCertificado)
        {
            CLS_CertificadoInfo Certificado = null;
            try
            {
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;

                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);
                // The int Id is formatted straight into the SQL text, for example 7 gives "where
                // (num_doc=7)".
                DataTable dtCertificados = SqlHelper.ExecuteDatatable(String.Format("select * from {0} where (num_doc={1});", sTablename, IdCertificado.ToString()), this.ConnectionString);
                if (dtCertificados != null && dtCertificados.Rows.Count > 0)
                {
                    DataRow dRow = dtCertificados.Rows[0];
                    // Mapping failures come back from GetCertificado(DataRow) already prefixed
                    // with that method's name.
                    Certificado = GetCertificado(dRow);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return Certificado;
        }

        /// <summary>
        /// Returns the first certificate whose SerialNumber equals the trimmed argument, or null
        /// when none matches.
        /// </summary>
        public CLS_CertificadoInfo GetCertificadoBySerial(String SerialNumber)
        {
            CLS_CertificadoInfo Certificado = null;
            try
            {
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;

                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);
                String[] sParamNames = { "@SerialNumber" };
                // The serial is trimmed before matching; a null SerialNumber throws here.
                object[] oParamValues = { SerialNumber.Trim() };
                // Uses the base ExecuteDatatable with a bound @SerialNumber, so it gets that
                // method's 480-second timeout and a connection of its own.
                DataTable dtCertificados = ExecuteDatatable(String.Format("select top 1 * from {0} where (num_doc>0) and (SerialNumber=@SerialNumber);", sTablename), sParamNames, oParamValues);
                if (dtCertificados != null && dtCertificados.Rows.Count > 0)
                {
                    DataRow dRow = dtCertificados.Rows[0];
                    Certificado = GetCertificado(dRow);
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return Certificado;
        }

        /// <summary>
        /// Returns every certificate row with num_doc greater than 0 as a raw DataTable, without
        /// mapping the rows to entities.
        /// </summary>
        public DataTable GetCetificadosTable()
        {
            try
            {
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;

                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);
                String sQuery = String.Format("select * from {0} where (num_doc>0);", sTablename);
                return ExecuteDatatable(sQuery, null, null);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Returns the stored KeyConfigFile bytes, or null when the row is missing or the column
        /// is NULL.
        /// </summary>
        public byte[] GetCertificadoFileFromDb(CLS_CertificadoInfo CertificadoInfo)
        {
            // Stays null when no row has the Id or the column is NULL.
            byte[] Archivo = null;
            try
            {
                CLS_MAESTRA Maestra = new CLS_MAESTRA();
                Maestra.ConnectionString = this.ConnectionString;

                String sTablename = Maestra.GetHeaderTableName(m_BookNamePrefix);
                String sFieldName = CLS_CertificadoInfo.FieldName.ResultKeyFile;
                // Only the ResultKeyFile column is selected, keyed by the entity's Id; a null
                // CertificadoInfo throws here.
                DataTable dt = SqlHelper.ExecuteDatatable(String.Format("select {0} from {1} where (num_doc={2})", CLS_CertificadoInfo.FieldName.ResultKeyFile, sTablename, CertificadoInfo.Id), this.ConnectionString);
                if ((dt.Rows.Count > 0) && (!DBNull.Value.Equals(dt.Rows[0][sFieldName])))
                {
                    // The direct cast expects the column to hold binary data.
                    Archivo = (byte[])dt.Rows[0][sFieldName];

                    if (Archivo != null)
                    {
                        try
                        {
                            // Returns the stored bytes as soon as they are found; the final return
                            // is reached only with Archivo still null.
                            return Archivo;
                        }
                        catch (Exception) 
                        {
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
            return Archivo;
        }

        /// <summary>
        /// A null taxpayer ID is sent as an empty string and so matches only rows whose rfc is
        /// empty.
        /// </summary>
        public DataTable GetCertificatesSATbyRFC(string emisorRFC)
        {
            try
            {
                // This table name is fixed here rather than resolved through the book lookup used
                // for the certificates book.
                String sTablename = "SATsellos";
                // The taxpayer ID is bound through @rfc instead of being concatenated into the
                // query.
                String sQuery = String.Format("SELECT * FROM {0} WHERE rfc=@rfc", sTablename);
                String[] sParamNames = { "@rfc" };
                object[] oParamValues = { emisorRFC ?? String.Empty };
                return ExecuteDatatable(sQuery, sParamNames, oParamValues);
            }
            catch (Exception ex)
            {
                throw new Exception(String.Format("CLS_Certificate_DAL.GetCertificatesSATbyRFC: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Returns every SATsellos row, unfiltered, through the base ExecuteDatatable.
        /// </summary>
        public DataTable GetListadoCertificatesSAT()
        {
            try
            {
                String sTablename = "SATsellos";
                String sQuery = "SELECT * FROM " + sTablename;
                return ExecuteDatatable(sQuery, null, null);
            }
            catch (Exception ex)
            {
                // As in GetCertificatesSATbyRFC, only the inner message is kept, prefixed with the
                // method name.
                throw new Exception(String.Format("CLS_Certificate_DAL.GetListadoCertificatesSAT: {0}", ex.Message));
            }
        }
        #endregion
    }
}
