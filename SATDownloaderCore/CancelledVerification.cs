/*
 * Reads a pipe-delimited metadata file named in a process's output, keeps only the rows whose
 * tenth field reads "Cancelado", and records those cancellations in the database. Callers first
 * supply the SQL helper, an optional base directory and the global config through the setters.
 * Each public Verify method then resolves the file path, parses the file with GetCancelledData,
 * and passes the list to one of three update paths. Two paths work on gMaestraSAT, matching rows
 * by NUM_DOC or by UUID and inserting a row when none match, while holding a per-project lock
 * file. The third looks up a metadata table name, then updates or inserts there without that lock.
 */
using SATDownloaderCore.Entities;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;

namespace SATDownloaderCore.Classes
{
    public class CancelledVerification
    {
        /// <summary>
        /// True only when SetExecutionPath received a non-blank path; it decides whether the
        /// extracted file name is joined to _executionPath.
        /// </summary>
        private bool _overWritePath { get; set; }
        private string _executionPath { get; set; } = string.Empty;
        /// <summary>
        /// Set by the list overload of UpdateMetadataStatus and read by GetInvoicegMetadatosUUID,
        /// InsertMetadata and UpdateMetadata, so those must run after that lookup.
        /// </summary>
        private string _metadataTableName = string.Empty;
        private SQLFunctions _sqlFunctions { get; set; }
        private Global _globalConfig { get; set; }
        /// <summary>
        /// Holds the lock file open between LockImportProcess and UnlockImportProcess; only one
        /// handle is tracked per instance.
        /// </summary>
        private FileStream reader;

        public void SetSQLQuerys(SQLFunctions sqlFunctions)
        {
            _sqlFunctions = sqlFunctions;
        }

        /// <summary>
        /// A null, empty or whitespace path leaves _overWritePath false, so the Verify methods use
        /// the extracted file name as given.
        /// </summary>
        public void SetExecutionPath(string executionPath)
        {
            _executionPath = executionPath;
            _overWritePath = !string.IsNullOrWhiteSpace(_executionPath);
        }

        public void SetGlobalConfig(Global globalConfig)
        {
            _globalConfig = globalConfig;
        }

        public void VerifyCancelled(string output)
        {
            // Example: output containing "[METAFILE=meta.txt]" with execution path C:\run gives
            // C:\run\meta.txt; if the extracted name is already rooted, Path.Combine returns it
            // unchanged.
            var metadataFile = _overWritePath ?
                Path.Combine(_executionPath, ExtractMetaFileNameByOutput(output)) :
                ExtractMetaFileNameByOutput(output);

            var data = GetCancelledData(metadataFile);
            UpdateStatus(data);
        }

        public void VerifyCancelledByUUID(string output)
        {
            var metadataFile = _overWritePath ?
                Path.Combine(_executionPath, ExtractMetaFileNameByOutput(output)) :
                ExtractMetaFileNameByOutput(output);

            var data = GetCancelledData(metadataFile);
            UpdateStatusByUUID(data);
        }

        public void VerifyCancelledMetadata(string output)
        {
            var metadataFile = _overWritePath ?
                Path.Combine(_executionPath, ExtractMetaFileNameByOutput(output)) :
                ExtractMetaFileNameByOutput(output);

            var data = GetCancelledData(metadataFile);
            UpdateMetadataStatus(data);
        }

        private string ExtractMetaFileNameByOutput(string output)
        {
            // Captures everything after "[METAFILE=" up to the next "]" or the end of the text;
            // Regex.Match returns a failed match rather than null, so missing markers yield an
            // empty string, which then fails the existence check in GetCancelledData.
            return Regex.Match(output, "\\[METAFILE=([^\\]]*)")?.Groups[1].Value;
        }

        private List<MetadataInfo> GetCancelledData(string metadataFile)
        {
            // A missing file and an empty path both end here with an exception naming the path.
            if (!File.Exists(metadataFile))
            {
                throw new Exception($"Archivo {metadataFile} no existe");
            }

            var cancelledFiles = new List<MetadataInfo>();
            foreach (var line in File.ReadAllLines(metadataFile))
            {
                // Field 9 is read for every line and field 10 only for cancelled ones, so a line
                // with too few fields throws IndexOutOfRangeException and aborts the whole file.
                var values = line.Split('|');
                // Exact, case-sensitive comparison; any other status text skips the line.
                if (values[9] == "Cancelado")
                {
                    // Dates and the total are parsed with the current culture; "$1,234.50" becomes
                    // "1234.50" before conversion; an empty field 10 becomes DateTime.MinValue,
                    // which later steps treat as having no cancellation date.
                    cancelledFiles.Add(new MetadataInfo
                    {
                        UUID = values[0],
                        RFCEmisor = values[1],
                        NombreEmisor = values[2],
                        RFCReceptor = values[3],
                        NombreReceptor = values[4],
                        FechaEmision = Convert.ToDateTime(values[5]),
                        FechaCertificacion = Convert.ToDateTime(values[6]),
                        Total = Convert.ToDecimal(values[7]?.Replace("$", "")?.Replace(",", "") ?? "0"),
                        EfectoComprobante = values[8],
                        EstadoComprobante = values[9],
                        FechaProcesoCancelacion = string.IsNullOrEmpty(values[10]) ? DateTime.MinValue : Convert.ToDateTime(values[10]),
                    });
                }
            }

            return cancelledFiles;
        }

        private void UpdateStatus(List<MetadataInfo> data)
        {
            // The lock path depends only on the temp folder and ProjectId, so processes for the
            // same project on one machine share it; _globalConfig must be set first.
            var externalLockFile = Path.Combine(
                    Path.GetTempPath(),
                    "Minetra",
                    "AuditaNET",
                    "Importaciones",
                    $"ImportLock_{_globalConfig.ProjectId}");

            try
            {
                // Returns only after the lock is taken; LockImportProcess keeps retrying, so this
                // can wait for as long as another holder keeps the file open.
                LockImportProcess(externalLockFile);
                foreach (MetadataInfo metainfo in data)
                {
                    // Each row runs its own statements, so a failure stops the remaining rows
                    // while earlier rows stay written.
                    UpdateStatus(metainfo);
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                // Runs on success and on failure, closing the handle and deleting the lock file.
                UnlockImportProcess(externalLockFile);
            }
        }

        private void UpdateStatusByUUID(List<MetadataInfo> data)
        {
            // Same per-project lock as UpdateStatus, so both gMaestraSAT paths exclude each other
            // across processes.
            var externalLockFile = Path.Combine(
                    Path.GetTempPath(),
                    "Minetra",
                    "AuditaNET",
                    "Importaciones",
                    $"ImportLock_{_globalConfig.ProjectId}");

            try
            {
                LockImportProcess(externalLockFile);
                foreach (MetadataInfo metainfo in data)
                {
                    UpdateStatusByUUID(metainfo);
                }
            }
            catch (Exception)
            {
                throw;
            }
            finally
            {
                UnlockImportProcess(externalLockFile);
            }
        }

        private void UpdateMetadataStatus(List<MetadataInfo> data)
        {
            // Selects TAB_ENC for active blocks whose description starts with gMetadatos, ordered
            // by description; the result is cast to string, so it must be a text value.
            var query = @"SELECT DBM.TAB_ENC FROM dbCONF_BLOQ DBC
                        INNER JOIN dbMAESTRA DBM ON DBC.CVE_BLOQ = DBM.CVE_BLOQ
                        WHERE DBC.ESTATUS = 'A' AND DBC.DES_BLOQ like 'gMetadatos%' 
                        ORDER BY DBC.DES_BLOQ";
            _metadataTableName = (string)_sqlFunctions.ExecuteScalar(query);

            // Unlike the gMaestraSAT paths, no lock file is taken here.
            foreach (MetadataInfo metainfo in data)
            {
                UpdateMetadataStatus(metainfo);
            }
        }

        private void UpdateStatus(MetadataInfo metainfo)
        {
            // When any rows match, every one is updated and no insert happens; only an empty
            // result leads to an insert.
            var ids = GetInvoicegMaestraIds(metainfo);
            if (ids.Count > 0)
            {
                Update(ids, metainfo);
                return;
            }

            Insert(metainfo);
        }

        private void UpdateStatusByUUID(MetadataInfo metainfo)
        {
            // Same update-or-insert choice as UpdateStatus, but the matching UUIDSAT values become
            // the update key.
            var ids = GetInvoicegMaestraUUIDs(metainfo);
            if (ids.Count > 0)
            {
                UpdateByUUID(ids, metainfo);
                return;
            }

            Insert(metainfo);
        }

        private void UpdateMetadataStatus(MetadataInfo metainfo)
        {
            // An empty string from the lookup means no row was found, so a new row is inserted.
            var uuid = GetInvoicegMetadatosUUID(metainfo);
            if (!string.IsNullOrWhiteSpace(uuid))
            {
                UpdateMetadata(uuid, metainfo);
                return;
            }

            InsertMetadata(metainfo);
        }

        private List<int> GetInvoicegMaestraIds(MetadataInfo metainfo)
        {
            // The trailing % makes this a prefix match, so stored UUIDSAT values that begin with
            // the file's UUID also count; NUM_DOC > 0 excludes zero or negative document numbers.
            var sqlQuery = $"select NUM_DOC from gMaestraSAT where NUM_DOC > 0 and UUIDSAT like '{SQLFormatText(metainfo.UUID)}%'";
            var results = _sqlFunctions.ExecuteDataTable(sqlQuery);
            if (results == null || results.Rows.Count == 0)
            {
                return new List<int>();
            }

            // Converts every NUM_DOC to int for the IN list built in Update.
            return results.Rows.OfType<DataRow>().Select(row => Convert.ToInt32(row["NUM_DOC"])).ToList();
        }

        private List<string> GetInvoicegMaestraUUIDs(MetadataInfo metainfo)
        {
            var sqlQuery = $"SELECT UUIDSAT FROM gMaestraSAT WHERE NUM_DOC > 0 AND UUIDSAT LIKE '{SQLFormatText(metainfo.UUID)}%'";
            var results = _sqlFunctions.ExecuteDataTable(sqlQuery);
            if (results == null || results.Rows.Count == 0)
            {
                return new List<string>();
            }

            var uuids = new List<string>();
            foreach (DataRow row in results.Rows)
            {
                // Each value is escaped and wrapped in quotes here, so UpdateByUUID can join the
                // values directly, e.g. 'A','B'.
                var uuid = $"'{SQLFormatText(row["UUIDSAT"].ToString())}'";
                uuids.Add(uuid);
            }
            return uuids;
        }

        private string GetInvoicegMetadatosUUID(MetadataInfo metainfo)
        {
            // Exact match, unlike the prefix match used on gMaestraSAT.
            var sqlQuery = $"SELECT UUID FROM {_metadataTableName} WHERE NUM_DOC > 0 AND UUID ='{SQLFormatText(metainfo.UUID)}'";
            var results = _sqlFunctions.ExecuteDataTable(sqlQuery);
            if (results != null && results.Rows.Count != 0)
            {
                // Only the first matching row is used, returned unescaped; UpdateMetadata escapes
                // it again.
                return results.Rows[0]["UUID"].ToString();
            }

            return string.Empty;
        }

        private void Insert(MetadataInfo metainfo)
        {
            // DateTime.MinValue means the file had no cancellation date; in that case both the
            // column name and its value are left out so the two lists stay aligned.
            var attachCancellationDate = metainfo.FechaProcesoCancelacion != DateTime.MinValue;
            // Reads the current FOL_ACT of the gMaestraSAT block, uses it as NUM_DOC and stores it
            // plus one; e.g. FOL_ACT 57 gives a row with NUM_DOC 57 and leaves FOL_ACT at 58.
            // Total is written with the current culture's number format.
            var sqlQuery = $@"DECLARE @cve_bloq numeric;
							DECLARE @folio numeric;

							select @cve_bloq=CVE_BLOQ, @folio=FOL_ACT from dbCONF_BLOQ where DES_BLOQ ='gMaestraSAT'

							insert into gMaestraSAT(CVE_BLOQ,NUM_DOC,FHA_ALTA,USUARIO,RazonSocialEmisorSAT,
							RazonSocialReceptorSAT,RFCEmisorSAT,RFCReceptorSAT,UUIDSAT,MesSAT,AnioSAT,
							InformacionSAT,FechaFacturacionSAT,FechaTimbradoSAT,{(attachCancellationDate ? "FechaCancelacionSAT," : "")}FechaCambioEstatusSAT,
							CanceladoSAT,TotalSAT)
							values (@cve_bloq, @folio, GETDATE(), 'DEMO','{SQLFormatText(metainfo.NombreEmisor)}',
							'{SQLFormatText(metainfo.NombreReceptor)}','{SQLFormatText(metainfo.RFCEmisor)}','{SQLFormatText(metainfo.RFCReceptor)}','{SQLFormatText(metainfo.UUID)}','{GetMonthName(metainfo.FechaEmision)}', {metainfo.FechaEmision.Year},
							'Cancelado','{metainfo.FechaEmision:yyyy-MM-dd HH:mm:ss}','{metainfo.FechaCertificacion:yyyy-MM-dd HH:mm:ss}',{(attachCancellationDate ? $"'{metainfo.FechaProcesoCancelacion:yyyy-MM-dd HH:mm:ss}'," : "")}GETDATE(),
							1, {metainfo.Total});

							set @folio=@folio+1;
							update dbCONF_BLOQ set FOL_ACT=@folio where CVE_BLOQ=@cve_bloq";

            _sqlFunctions.ExecuteNonQuery(sqlQuery);
        }

        private void InsertMetadata(MetadataInfo metainfo)
        {
            var attachCancellationDate = metainfo.FechaProcesoCancelacion != DateTime.MinValue;
            // Same folio scheme as Insert, but reads the gMetadatosSAT block and writes into the
            // table found by UpdateMetadataStatus.
            var sqlQuery = $@"DECLARE @cve_bloq NUMERIC;
							DECLARE @folio NUMERIC;

							SELECT @cve_bloq = CVE_BLOQ, @folio = FOL_ACT FROM dbCONF_BLOQ WHERE DES_BLOQ = 'gMetadatosSAT'

							INSERT INTO {_metadataTableName} (CVE_BLOQ, NUM_DOC, FHA_ALTA, USUARIO, UUID,
							RFCEmisor, NombreEmisor, RFCReceptor, NombreReceptor, EfectoComprobante, Estatus,
							FechaCertificacionSat, FechaEmision, {(attachCancellationDate ? "FechaCancelacion, " : "")}Monto)
							VALUES (@cve_bloq, @folio, GETDATE(), 'DEMO', '{SQLFormatText(metainfo.UUID)}', '{SQLFormatText(metainfo.RFCEmisor)}', '{SQLFormatText(metainfo.NombreEmisor)}',
							'{SQLFormatText(metainfo.RFCReceptor)}', '{SQLFormatText(metainfo.NombreReceptor)}', '{SQLFormatText(metainfo.EfectoComprobante)}','{SQLFormatText(metainfo.EstadoComprobante)}',
							'{metainfo.FechaCertificacion:yyyy-MM-dd HH:mm:ss}', '{metainfo.FechaEmision:yyyy-MM-dd HH:mm:ss}', 
							{(attachCancellationDate ? $"'{metainfo.FechaProcesoCancelacion:yyyy-MM-dd HH:mm:ss}', " : "")}{metainfo.Total});

							SET @folio = @folio + 1;
							UPDATE dbCONF_BLOQ SET FOL_ACT = @folio WHERE CVE_BLOQ = @cve_bloq";

            _sqlFunctions.ExecuteNonQuery(sqlQuery);
        }

        /// <summary>
        /// Doubles single quotes so values stay inside SQL string literals, e.g. a'b becomes a''b;
        /// a null argument throws NullReferenceException.
        /// </summary>
        private string SQLFormatText(string nombreReceptor)
        {
            return nombreReceptor.Replace("'", "''");
        }

        private string GetMonthName(DateTime fechaEmision)
        {
            // Passing false ignores user overrides of the culture, so the month name is always the
            // stock es-MX one, e.g. month 3 gives "marzo".
            var spanish = new CultureInfo("es-MX", false);
            return spanish.DateTimeFormat.GetMonthName(fechaEmision.Month);
        }

        private void Update(List<int> ids, MetadataInfo metainfo)
        {
            // The ids are joined with commas, e.g. [12, 40] becomes "12,40"; FechaCambioEstatusSAT
            // takes the local clock while FHA_CAMBIO takes the server clock.
            var sqlQuery = "UPDATE gMaestraSAT SET " +
                (metainfo.FechaProcesoCancelacion != DateTime.MinValue ? $"FechaCancelacionSAT='{metainfo.FechaProcesoCancelacion:yyyy-MM-dd HH:mm:ss}', " : "") +
                $"FechaCambioEstatusSAT='{DateTime.Now:yyyy-MM-dd HH:mm:ss}', " +
                $"CanceladoSAT=1, InformacionSAT='Cancelado', EstatusSAT='Cancelado', " +
                $"FHA_CAMBIO=getdate(), ULTIMOUSR='DEMO' WHERE NUM_DOC in ({string.Join(",", ids)})";

            _sqlFunctions.ExecuteNonQuery(sqlQuery);
        }

        private void UpdateByUUID(List<string> uuids, MetadataInfo metainfo)
        {
            // The uuids arrive already quoted and escaped from GetInvoicegMaestraUUIDs.
            var sqlQuery = "UPDATE gMaestraSAT SET " +
                (metainfo.FechaProcesoCancelacion != DateTime.MinValue ? $"FechaCancelacionSAT='{metainfo.FechaProcesoCancelacion:yyyy-MM-dd HH:mm:ss}', " : "") +
                $"FechaCambioEstatusSAT='{DateTime.Now:yyyy-MM-dd HH:mm:ss}', " +
                $"CanceladoSAT=1, InformacionSAT='Cancelado', EstatusSAT='Cancelado', " +
                $"FHA_CAMBIO=getdate(), ULTIMOUSR='DEMO' WHERE UUIDSAT IN ({string.Join(",", uuids)})";

            _sqlFunctions.ExecuteNonQuery(sqlQuery);
        }

        private void UpdateMetadata(string uuid, MetadataInfo metainfo)
        {
            // Sets Estatus to 0 and adds the cancellation date only when one was parsed.
            var sqlQuery = $"UPDATE {_metadataTableName} SET " +
                (metainfo.FechaProcesoCancelacion != DateTime.MinValue ? $"FechaCancelacion='{metainfo.FechaProcesoCancelacion:yyyy-MM-dd HH:mm:ss}', " : "") + "Estatus=0, " +
                $"FHA_CAMBIO=getdate(), ULTIMOUSR='DEMO' WHERE UUID = '{SQLFormatText(uuid)}'";

            _sqlFunctions.ExecuteNonQuery(sqlQuery);
        }

        private void LockImportProcess(string lockFile)
        {
            try
            {
                // A random pause of 0 to 4999 ms before each attempt staggers processes that start
                // together.
                Thread.Sleep(new Random().Next(5000));
                string directoryPath = Path.GetDirectoryName(lockFile);
                if (!Directory.Exists(directoryPath))
                {
                    Directory.CreateDirectory(directoryPath);
                }

                if (!File.Exists(lockFile))
                {
                    File.Create(lockFile).Dispose();
                }

                // Opening with FileShare.Write lets no other process open the file for reading, so
                // a competing lock attempt throws and falls into the retry below.
                reader = File.Open(lockFile, FileMode.Open, FileAccess.Read, FileShare.Write);
            }
            catch (Exception)
            {
                // Every failure waits 10 s and calls itself again with no retry limit, so each
                // failed attempt adds a stack frame.
                Thread.Sleep(10000);
                LockImportProcess(lockFile);
            }
        }

        private void UnlockImportProcess(string lockFile)
        {
            try
            {
                if (File.Exists(lockFile))
                {
                    // The handle is closed before the delete, since the open handle would
                    // otherwise block it.
                    reader?.Dispose();
                    File.Delete(lockFile);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
