using System;
using System.Diagnostics;
using System.IO;
using System.Net;

namespace SATDownloaderCore.Classes
{
    public class ResourceInstaller
    {
        public const string PhpScraperZipName = "PhpScraper.v1.0.1.0.zip";

        public string DownloadPath { get; set; }
        public string InstallationPath { get; set; }
        public bool Overwrite { get; set; }

        public ResourceInstaller() { }

        public ResourceInstaller(string download_path, string installation_path, bool overwrite)
        {
            DownloadPath = download_path;
            InstallationPath = installation_path;
            Overwrite = overwrite;
        }

        #region Principales
        /// <summary>
        ///Se encarga de instalar el php scraper en el equipo 
        /// un valor diferente de vacio es que en necesario instalar el complemento.
        /// </summary>
        /// <returns>vacio la instalación fue sin problema, ademas | un valor diferente de vacio es que en necesario instalar el complemento.</returns>
        public string InstallPhpScraper()
        {
            try
            {
                var result = "";
                var zipsource = Path.Combine(DownloadPath, PhpScraperZipName);
                if (Overwrite)
                {
                    Functions.DeleteFile(zipsource);
                    Functions.DeleteFolder(InstallationPath);
                }

                if (!VerifyPhpScraperResources())
                {
                    var outputFilename = DownloadPhpScraperZip(zipsource);
                    try
                    {
                        Functions.DecompressZip(outputFilename, InstallationPath);
                    }
                    finally
                    {
                        Functions.DeleteFile(outputFilename);
                    }
                    result = VerifyPHPRedistPackage();
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new Exception($"InstallPhpScraper: {ex.Message}", ex);
            }
        }

        /// <summary>
        /// verifica wue existe el complemento instalado en la ruta indicada.
        /// </summary>
        /// <returns>true existe el complemento completo , false el complemento está incompleto.</returns>
        public bool VerifyPhpScraperResources()
        {
            try
            {
                var phpPath = Path.Combine(InstallationPath, "php");
                var scriptPath = Path.Combine(InstallationPath, "scripts");

                var existsPHP = Directory.Exists(phpPath) && File.Exists(Path.Combine(phpPath, "php.exe"));
                var existsScripts = Directory.Exists(scriptPath) && File.Exists(Path.Combine(scriptPath, "download.php"));

                return existsPHP && existsScripts;
            }
            catch (Exception ex)
            {
                throw new Exception($"VerifyPhpScraperResources: {ex.Message}", ex);
            }
        }
        #endregion

        #region Auxiliares 
        /// <summary>
        /// Descarga el complemento en la ruta indicada.
        /// </summary> 
        /// <param name="output_file">La ruta en la cual se gueradará el resultado de la descarga.</param>
        /// <returns>Te devuelve la ruta en la cual se guardó el complemento.</returns>
        public string DownloadPhpScraperZip(string output_file)
        {
            try
            {
                if (!Directory.Exists(DownloadPath))
                {
                    Directory.CreateDirectory(DownloadPath);
                }
                if (!File.Exists(output_file))
                {
                    using (var client = new WebClient())
                    {
                        client.DownloadFile(new Uri("https://downloads.example/Downloads/AuditaNet/Complementos/PhpScraper.v1.0.1.0.zip"), output_file);
                    }
                }

                return output_file;
            }
            catch (Exception ex)
            {
                throw new Exception($"DownloadPhpScraperZip: {ex.Message}", ex);
            }
        }

        /// <summary>
        /// Verifica si el complemento funciona sin problemas, si es necesario instalar el complemento redist.
        /// </summary>
        /// <returns>vacie esta correcto, en caso de no estarlo devuelve un mensaje indicando el problema</returns>
        public string VerifyPHPRedistPackage()
        {
            try
            {
                //Rutas
                var fullphpPath = Path.Combine(InstallationPath, "php");
                var exeFilename = Path.Combine(fullphpPath, "php.exe");
                if (!File.Exists(exeFilename))
                {
                    return $"El archivo {exeFilename} no existe";
                }

                var process = new Process()
                {
                    StartInfo = new ProcessStartInfo()
                    {
                        FileName = "cmd.exe",
                        Arguments = $"/C \"php.exe --version",
                        UseShellExecute = false,
                        RedirectStandardOutput = true,
                        WindowStyle = ProcessWindowStyle.Hidden,
                        WorkingDirectory = fullphpPath,
                        CreateNoWindow = true,
                    }
                };
                process.Start();

                var output = process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                if (!string.IsNullOrWhiteSpace(output) && (output.Contains("PHP Warning:") | output.Contains("PHP Error:")))
                {
                    return "Es necesario instalar el complemento redist.exe para el correcto funcionamiento del complemento.";
                }

                return string.Empty;
            }
            catch (Exception ex)
            {
                throw new Exception($"VerifyPHPRedistPackage: {ex.Message}", ex);
            }
        }

        #endregion
    }
}
