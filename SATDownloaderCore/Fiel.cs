/*
 * Writes the most recent FIEL record's certificate, key and password from the database into a
 * local folder, and reads that record's RFC and password. Every query picks the Aud_FielTemporal
 * row with the highest NUM_DOC above zero. The certificate and key bytes then come from
 * dbFilesUploaded rows matched by that row's CVE_BLOQ and NUM_DOC. SetSQLQuerys must be called
 * before any download or lookup, and SetProjectId decides whether file names carry a project
 * suffix.
 */
using System;
using System.IO;
using System.Linq;

namespace SATDownloaderCore.Classes
{
    public class Fiel
    {
        private string _projectId { get; set; } = string.Empty;

        /// <summary>
        /// True whenever the project id is not blank; with id 7 the files become FIEL-7.cer,
        /// FIEL-7.key and FIEL-7.pwd instead of FIEL.cer, FIEL.key and FIEL.pwd.
        /// </summary>
        private bool _concatenateProjectId { get; set; }

        private SQLFunctions _sqlFunctions { get; set; }

        private const string _cerFileName = "FIEL.cer";

        private const string _keyFileName = "FIEL.key";

        private const string _passFileName = "FIEL.pwd";

        public void SetProjectId(string projectId)
        {
            _projectId = projectId;
            _concatenateProjectId = !String.IsNullOrWhiteSpace(_projectId);
        }

        public void SetSQLQuerys(SQLFunctions sqlFunctions)
        {
            _sqlFunctions = sqlFunctions;
        }

        /// <summary>
        /// Descarga la Fiel en la ruta especificada
        /// </summary>
        /// <param name="path"></param>
        public string DownloadLocal(string path)
        {
            // The folder is created first because each download deletes and rewrites its file
            // there; the password step runs last and its value is returned.
            VerifyFolder(path);
            DownloadCer(path);
            DownloadKey(path);
            return DownloadPassword(path);
        }

        /// <summary>
        /// Descarga la Fiel en la ruta especificada
        /// </summary>
        /// <param name="path"></param>
        public string DownloadLocal(string path, bool save_password)
        {
            VerifyFolder(path);
            DownloadCer(path);
            DownloadKey(path);
            // The password is returned either way; save_password only decides whether it is also
            // written to disk.
            if(save_password)
            {
                return DownloadPassword(path);
            }
            else
            {
                return GetPassword();
            }
        }

        private void VerifyFolder(string path)
        {
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
        }

        public string GetRFC()
        {
            string query = "SELECT TOP 1 RFC FROM Aud_FielTemporal WHERE NUM_DOC > 0 order by NUM_DOC desc;";
            var rfc = _sqlFunctions.ExecuteScalar(query);
            // A NULL column comes back as DBNull, whose ToString is empty, so both a missing row
            // and a NULL RFC give an empty string.
            if (rfc == null || String.IsNullOrWhiteSpace(rfc.ToString())) { return ""; }
            else
            {
                return rfc.ToString();
            }
        }

        private string GetPassword()
        {
            string query = "SELECT TOP 1 ClavePrivada FROM Aud_FielTemporal WHERE NUM_DOC > 0 order by NUM_DOC desc;";
            var clave = _sqlFunctions.ExecuteScalar(query);
            if(clave == null || String.IsNullOrWhiteSpace(clave.ToString())) { return ""; }
            else
            {
                return clave.ToString();
            }
        }

        private string DownloadPassword(string path)
        {
            string clave = GetPassword();

            // Paths are joined with a backslash, so path should not end in one; folder out with
            // project 7 gives out\FIEL-7.pwd.
            string finalPath = _concatenateProjectId ? path + "\\FIEL-" + _projectId + ".pwd" : path + "\\FIEL.pwd";

            if (File.Exists(finalPath))
            {
                File.Delete(finalPath);
            }

            // An empty password still produces a file, holding an empty string.
            File.WriteAllText(finalPath, clave.ToString());

            return clave;

        }
        private void DownloadCer(string path)
        {
            // The first SELECT only assigns variables and returns no result set, so ExecuteScalar
            // receives FileData from the second one, the RutaCertificado upload of the latest
            // record.
            string query = "DECLARE @num_doc as int; DECLARE @cve_bloq as int; select TOP 1 @cve_bloq = CVE_BLOQ, @num_doc = NUM_DOC from Aud_FielTemporal WHERE NUM_DOC > 0 order by NUM_DOC desc; select FileData from dbFilesUploaded where Cve_Bloq = @cve_bloq and Enc_Det = @num_doc and Campo = 'RutaCertificado'";
            // If no upload row matches, the cast gives null and WriteAllBytes throws; a NULL
            // FileData makes the cast itself throw.
            var data = (byte[])_sqlFunctions.ExecuteScalar(query);

            string finalPath = _concatenateProjectId ? string.Format("{0}\\FIEL-{1}.cer", path, _projectId) : path + "\\FIEL.cer";

            if (File.Exists(finalPath))
            {
                File.Delete(finalPath);
            }

            File.WriteAllBytes(finalPath, data);
        }

        private void DownloadKey(string path)
        {
            // Same lookup as DownloadCer, but for the upload stored under RutaKey.
            string query = "DECLARE @num_doc as int; DECLARE @cve_bloq as int; select TOP 1 @cve_bloq = CVE_BLOQ, @num_doc = NUM_DOC from Aud_FielTemporal WHERE NUM_DOC > 0 order by NUM_DOC desc; select FileData from dbFilesUploaded where Cve_Bloq = @cve_bloq and Enc_Det = @num_doc and Campo = 'RutaKey'";
            var data = (byte[])_sqlFunctions.ExecuteScalar(query);
            string finalPath = _concatenateProjectId ? path + "\\FIEL-" + _projectId + ".key" : path + "\\FIEL.key";

            if (File.Exists(finalPath))
            {
                File.Delete(finalPath);
            }

            File.WriteAllBytes(finalPath, data);
        }
    }
}
