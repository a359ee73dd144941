/*
 * Builds command lines that run a bundled php.exe with one of several PHP scripts, and runs such a
 * line through cmd.exe while capturing its standard output. When SetExecutionPath receives a
 * non-blank folder, php.exe, the scripts and the working directory resolve against it; otherwise
 * they resolve against the current directory. GetParameters turns a DownloadInfo into quoted
 * arguments for the download or cancellation script, the two GetUUID methods do the same for the
 * UUID script, and RunProcess executes any of these strings. Output folders are created while
 * parameters are built, before any process starts.
 */
using SATDownloaderCore.Entities;
using System;
using System.Diagnostics;
using System.IO;

namespace SATDownloaderCore.Classes
{
    public class PhpProcess
    {
        #region Globals
        private string _executionPath { get; set; } = string.Empty;

        /// <summary>
        /// Set only by SetExecutionPath and false by default, so a fresh instance uses the current
        /// directory.
        /// </summary>
        private bool _overwritePath { get; set; }

        private const string _scriptFileName = @"scripts\download.php";

        private const string _scriptCancellatedFileName = @"scripts\cancellated.php";

        private const string _scriptUUIDFileName = @"scripts\uuid.php";

        private const string _scriptPendingCancellationsFileName = @"scripts\pending_cancellations.php";

        private const string _phpFileName = @"php\php.exe";
        #endregion

        #region Methods
        public void SetExecutionPath(string executionPath)
        {
            _executionPath = executionPath;
            _overwritePath = !String.IsNullOrWhiteSpace(_executionPath);
        }

        public string RunProcess(DownloadInfo downloadInfo, bool isCiecAuth, bool isCancellated, int timeInMinutes = 0)
        {
            string param = GetParameters(downloadInfo, isCiecAuth, isCancellated);

            return RunProcess(param, timeInMinutes);
        }


        public string RunProcess(string parameters, int timeInMinutes = 0)
        {
            Process process = new Process();
            process.StartInfo.FileName = "cmd.exe";
            // cmd /C runs the rest of the line as one command and then exits, so the process ends
            // when the PHP script does.
            process.StartInfo.Arguments = "/C \"" + parameters;
            process.StartInfo.UseShellExecute = false;
            process.StartInfo.RedirectStandardOutput = true;
            process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            process.StartInfo.WorkingDirectory = _overwritePath ? _executionPath : Environment.CurrentDirectory;
            process.StartInfo.CreateNoWindow = true;
            process.Start();
            // Reading starts before waiting so the child cannot block on a full output pipe while
            // this method waits for it to exit.
            var result = process.StandardOutput.ReadToEndAsync(); // Read the output

            if (timeInMinutes > 0)
            {
                // Minutes are converted to milliseconds, so 5 gives 300000; the product must fit
                // in an int, which allows up to 35791 minutes.
                if (!process.WaitForExit(timeInMinutes * 60000))
                {
                    // Kill ends cmd.exe; output is returned only if the read already finished,
                    // otherwise an empty string rather than blocking on the task.
                    process.Kill();
                    return result.IsCompleted ? result.Result : string.Empty;
                }
                return result.Result;
            }

            // With timeInMinutes zero or negative there is no limit, and the call blocks until the
            // script exits.
            process.WaitForExit();
            return result.Result;
        }



        private string GetParameters(DownloadInfo downloadInfo, bool isCiecAuth, bool isCancellated)
        {
            // FileInfo.FullName turns the relative php\php.exe into an absolute path, resolved
            // against the execution path when one is set.
            string phpFileExecuter = _overwritePath ? new FileInfo(Path.Combine(_executionPath, _phpFileName)).FullName : new FileInfo(_phpFileName).FullName;
            // isCancellated picks the cancellation script, otherwise the download script; each is
            // resolved the same way as php.exe.
            string scriptToRun = isCancellated ? _overwritePath ? new FileInfo(Path.Combine(_executionPath, _scriptCancellatedFileName)).FullName : new FileInfo(_scriptCancellatedFileName).FullName : _overwritePath ? new FileInfo(Path.Combine(_executionPath, _scriptFileName)).FullName : new FileInfo(_scriptFileName).FullName;
            // Both dates are sent as day-month-year with a 24-hour time, each quoted because the
            // format contains a space.
            string startDate = downloadInfo.StartDate.ToString("dd-MM-yyyy HH:mm:ss");
            string endDate = downloadInfo.EndDate.ToString("dd-MM-yyyy HH:mm:ss");
            int emitidos = downloadInfo.Emited ? 1 : 0;
            int recibidos = downloadInfo.Received ? 1 : 0;
            string output = downloadInfo.OutputFolder;

            if (String.IsNullOrEmpty(output?.Trim()))
            {
                throw new Exception("Se requiere definir la ruta donde almacenar los archivos.");
            }
            else
            {
                // The output folder is created here if missing, even when a later check in this
                // method throws.
                VerifyFolder(output);
            }

            string cerPath = downloadInfo.CerFolder;
            // The FIEL folder is required even when CIEC authentication is chosen, although it is
            // sent only in the FIEL case.
            if (String.IsNullOrEmpty(cerPath?.Trim()))
            {
                throw new Exception("Se requiere definir la ruta donde se recuperaran los archivos de la FIEL.");
            }

            // Argument order is php.exe, script, start date, end date, emitted flag, received flag
            // and output folder, followed by either RFC and CIEC or the FIEL folder; the flags are
            // unquoted 1 or 0.
            string parameters = "\"" + phpFileExecuter + "\" " + "\"" + scriptToRun + "\" " + "\"" + startDate + "\" " + "\"" + endDate + "\" " + String.Format("{0} {1} ", emitidos, recibidos) + "\"" + RemoveQuotes(output) + "\" ";

            if (isCiecAuth)
            {
                if (String.IsNullOrEmpty(downloadInfo.Rfc) || String.IsNullOrEmpty(downloadInfo.Ciec))
                {
                    throw new Exception("Se requiere tener configurado el RFC y CIEC");
                }

                // Quotes are stripped from every user value so none can close its surrounding
                // quotes early and split into extra arguments.
                parameters = parameters + "\"" + RemoveQuotes(downloadInfo.Rfc) + "\" \"" + RemoveQuotes(downloadInfo.Ciec) + "\"";
            }
            else
            {
                parameters = parameters + "\"" + RemoveQuotes(cerPath) + "\"";
            }

            return parameters;
        }


        /// <summary>
        /// Only builds the argument string for the UUID script with RFC and CIEC credentials;
        /// passing the result to RunProcess executes it, and rfc and ciec are not checked for
        /// blanks here.
        /// </summary>
        public string GetUUIDParametersCIEC(string uuidFile, bool isEmited, string outputPath, string rfc, string ciec)
        {
            string phpFileExecuter = _overwritePath ? new FileInfo(Path.Combine(_executionPath, _phpFileName)).FullName : new FileInfo(_phpFileName).FullName;
            string scriptToRun = _overwritePath ? new FileInfo(Path.Combine(_executionPath, _scriptUUIDFileName)).FullName : new FileInfo(_scriptUUIDFileName).FullName;

            if (String.IsNullOrEmpty(outputPath?.Trim()))
            {
                throw new Exception("Se requiere definir la ruta donde almacenar los archivos.");
            }
            else
            {
                VerifyFolder(outputPath);
            }

            return String.Format("\"{0}\" \"{1}\" \"{2}\" {3} \"{4}\" \"{5}\" \"{6}\"", phpFileExecuter, scriptToRun, RemoveQuotes(uuidFile), isEmited ? 1 : 0, RemoveQuotes(outputPath), RemoveQuotes(rfc), RemoveQuotes(ciec));
        }


        /// <summary>
        /// Same as the CIEC variant, but ends with the FIEL folder, which must not be blank.
        /// </summary>
        public string GetUUIDParameters(string uuidFile, bool isEmited, string outputPath, string cerPath)
        {
            string phpFileExecuter = _overwritePath ? new FileInfo(Path.Combine(_executionPath, _phpFileName)).FullName : new FileInfo(_phpFileName).FullName;
            string scriptToRun = _overwritePath ? new FileInfo(Path.Combine(_executionPath, _scriptUUIDFileName)).FullName : new FileInfo(_scriptUUIDFileName).FullName;

            if (String.IsNullOrEmpty(outputPath?.Trim()))
            {
                throw new Exception("Se requiere definir la ruta donde almacenar los archivos.");
            }
            else
            {
                VerifyFolder(outputPath);
            }

            if (String.IsNullOrEmpty(cerPath?.Trim()))
            {
                throw new Exception("Se requiere definir la ruta donde se recuperaran los archivos de la FIEL.");
            }

            return String.Format("\"{0}\" \"{1}\" \"{2}\" {3} \"{4}\" \"{5}\"", phpFileExecuter, scriptToRun, RemoveQuotes(uuidFile), isEmited ? 1 : 0, RemoveQuotes(outputPath), RemoveQuotes(cerPath));
        }

        private void VerifyFolder(string path)
        {
            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
        }

        private static string RemoveQuotes(string value)
        {
            // A null value stays null, which String.Format and concatenation render as an empty
            // string.
            return value?.Replace("\"", string.Empty);
        }
        #endregion
    }
}
