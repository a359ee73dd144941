/*
 * Runs an external PHP scraper that saves downloaded files and a pipe-delimited metadata file,
 * then parses that metadata into entity lists. DownloadFiles prepares the output folders, runs the
 * process with up to three attempts and returns its trimmed output. Download and
 * DownloadCancellationRequests pull the metadata file name from that output with
 * Functions.GetMetadataFilename and parse it with the matching reader. DownloadFiel and GetRfc
 * build a new SQLFunctions from the stored config on each call and delegate to Fiel.
 */
using SATDownloaderCore.Classes.Requests;
using SATDownloaderCore.Entities;
using System;
using System.Collections.Generic;
using System.IO;

namespace SATDownloaderCore.Classes
{
    public class Downloader
    {
        private Global GlobalConfig;

        public Downloader(Global global_config)
        {
            GlobalConfig = global_config;
        }

        public string DownloadFiel(string fiel_path)
        {
            // A new helper is created per call; nothing is shared between calls.
            var sqlFunctions = new SQLFunctions();
            sqlFunctions.SetGlobalConfig(GlobalConfig);

            var fiel = new Fiel();
            fiel.SetSQLQuerys(sqlFunctions);

            return fiel.DownloadLocal(fiel_path, false);
        }

        public string GetRfc()
        {
            var sqlFunctions = new SQLFunctions();
            sqlFunctions.SetGlobalConfig(GlobalConfig);

            var fiel = new Fiel();
            fiel.SetSQLQuerys(sqlFunctions);

            return fiel.GetRFC();
        }

        /// <summary>
        /// Expects at least 15 fields per line; unlike CancelledVerification's reader, field 7
        /// holds the certifying PAC, which moves the total to field 8 and the state to field 11.
        /// </summary>
        private List<MetadataInfo> GetMetadataFromFile(string metadataFile)
        {
            // A blank name returns an empty list, while a non-blank name that does not exist
            // throws.
            if (string.IsNullOrWhiteSpace(metadataFile)) { return new List<MetadataInfo>(); }
            if (!File.Exists(metadataFile))
            {
                throw new Exception($"No existe el archivo \"{metadataFile}\".");
            }

            var data = new List<MetadataInfo>();
            foreach (var line in File.ReadAllLines(metadataFile))
            {
                var values = line.Split('|');
                // Dates and the total use the current culture; a blank field 13 becomes
                // DateTime.MinValue, and a line with fewer than 15 fields throws.
                data.Add(new MetadataInfo
                {
                    UUID = values[0],
                    RFCEmisor = values[1],
                    NombreEmisor = values[2],
                    RFCReceptor = values[3],
                    NombreReceptor = values[4],
                    FechaEmision = Convert.ToDateTime(values[5]),
                    FechaCertificacion = Convert.ToDateTime(values[6]),
                    PacCertifico = values[7],
                    Total = Convert.ToDecimal(values[8]?.Replace("$", "")?.Replace(",", "") ?? "0"),
                    EfectoComprobante = values[9],
                    EstatusCancelacion = values[10],
                    EstadoComprobante = values[11],
                    EstatusProcesoCancelacion = values[12],
                    FechaProcesoCancelacion = string.IsNullOrWhiteSpace(values[13]) ? DateTime.MinValue : Convert.ToDateTime(values[13]),
                    RfcACuentaTerceros = values[14]
                });
            }

            return data;
        }

        /// <summary>
        /// Reads lines of at least 14 fields, each trimmed before use; e.g. a total of "$1,200.00"
        /// becomes 1200.00.
        /// </summary>
        public List<MetadataCancellationRequestInfo> GetCancellationRequestsMetadataFromFile(string metadata_fullfilename)
        {
            if (string.IsNullOrWhiteSpace(metadata_fullfilename))
            {
                return new List<MetadataCancellationRequestInfo>();
            }

            if (!File.Exists(metadata_fullfilename))
            {
                throw new Exception($"Archivo {metadata_fullfilename} no existe.");
            }

            var data = new List<MetadataCancellationRequestInfo>();
            foreach (var line in File.ReadAllLines(metadata_fullfilename))
            {
                var values = line.Split('|');
                data.Add(new MetadataCancellationRequestInfo
                {
                    UUID = values[0].Trim(),
                    RFCEmisor = values[1].Trim(),
                    NombreEmisor = values[2].Trim(),
                    RFCReceptor = values[3].Trim(),
                    NombreReceptor = values[4].Trim(),
                    FechaEmision = Convert.ToDateTime(values[5].Trim()),
                    FechaCertificacion = Convert.ToDateTime(values[6].Trim()),
                    FechaSolicitud = Convert.ToDateTime(values[7].Trim()),
                    PACCertifico = values[8].Trim(),
                    Total = Convert.ToDecimal(values[9].Trim()?.Replace("$", "")?.Replace(",", "") ?? "0"),
                    EfectoComprobante = values[10].Trim(),
                    EstatusSolicitud = values[11].Trim(),
                    Motivo = values[12].Trim(),
                    FolioSustitucion = values[13].Trim()
                });
            }

            return data;
        }

        public string DownloadFiles(IRequestInfo request)
        {
            // Checked before any folder is created or process is started.
            if (request == null)
            {
                throw new Exception("No se recibió la solicitud de descarga.");
            }

            var arguments = request.GetParameters();

            // The metadata, xmls and vouchers subfolders are created under OutputPath whether or
            // not they already exist.
            if (!Directory.Exists(request.OutputPath))
            {
                Directory.CreateDirectory(request.OutputPath);
            }
            var metadataPath = Path.Combine(request.OutputPath, "metadata");
            if (!Directory.Exists(metadataPath))
            {
                Directory.CreateDirectory(metadataPath);
            }
            var xmlsPath = Path.Combine(request.OutputPath, "xmls");
            if (!Directory.Exists(xmlsPath))
            {
                Directory.CreateDirectory(xmlsPath);
            }
            var vouchersPath = Path.Combine(request.OutputPath, "vouchers");
            if (!Directory.Exists(vouchersPath))
            {
                Directory.CreateDirectory(vouchersPath);
            }

            var php = new PhpProcess();
            php.SetExecutionPath(request.PhpPath);
            // Counts the attempts left; the process runs at most three times.
            var tentativas = 3;
            var output = "";
            while (tentativas > 0)
            {
                try
                {
                    output = php.RunProcess(arguments, 3);

                    // Output containing "error:" or "isn't correct", in any letter case, is
                    // treated as a failure by throwing, so it shares the retry path with process
                    // errors.
                    if (!string.IsNullOrWhiteSpace(output) && ((output.ToLower().Contains("error:") || output.ToLower().Contains("isn't correct"))))
                    {
                        throw new Exception(output);
                    }
                    output = output?.Trim();
                    break;
                }
                catch
                {
                    tentativas--;
                    // Each failed attempt deletes the cookie file for the lower-cased RFC in
                    // ScriptsPath before trying again.
                    Functions.DeleteFile(Path.Combine(request.ScriptsPath, $"cookie-{request.Rfc.ToLower()}-fiel.json"));
                    if (tentativas <= 0)
                    {
                        throw;
                    }

                    // The wait shrinks as attempts remain: after the first failure 30000/3 = 10000
                    // ms, after the second 30000/2 = 15000 ms; the third failure rethrows.
                    System.Threading.Thread.Sleep((30000 / (tentativas + 1)));
                    continue;
                }
            }

            return output;
        }

        public List<MetadataInfo> Download(IRequestInfo request)
        {
            // Output without a METAFILE marker yields a blank name, which returns an empty list
            // instead of an error.
            var metadataFile = Functions.GetMetadataFilename(DownloadFiles(request));
            if (string.IsNullOrWhiteSpace(metadataFile)) { return new List<MetadataInfo>(); }
            return GetMetadataFromFile(metadataFile);
        }

        public List<MetadataCancellationRequestInfo> DownloadCancellationRequests(RequestCancellationRequests request)
        {
            var metadataFile = Functions.GetMetadataFilename(DownloadFiles(request));
            if (string.IsNullOrWhiteSpace(metadataFile)) { return new List<MetadataCancellationRequestInfo>(); }
            return GetCancellationRequestsMetadataFromFile(metadataFile);
        }
    }
}
