/*
 * Holds the paths and credentials shared by every download request and builds the leading
 * arguments of the PHP command line. Subclasses override DownloadRequestType and PhpScriptName,
 * call GetParameters here to validate and get those arguments, then append their own. A plain
 * RequestInfo has an empty script name, so its GetParameters always throws.
 */
using System;
using System.IO;
using System.Text;

namespace SATDownloaderCore.Classes.Requests
{
    public class RequestInfo : IRequestInfo
    {
        public virtual Enumerators.eDownloadRequestType DownloadRequestType => default(Enumerators.eDownloadRequestType);

        public virtual string PhpScriptName => string.Empty;

        public string PhpPath { get; set; }

        public string ScriptsPath { get; set; }

        public string OutputPath { get; set; }

        public Enumerators.eLoginType LoginType { get; set; }

        public string FielPath { get; set; }

        public string Rfc { get; set; }

        public string Password { get; set; }

        public virtual string GetParameters()
        {
            if (string.IsNullOrWhiteSpace(PhpPath))
            {
                throw new Exception("No se recibió la ruta donde se encuentra instalado PHP.");
            }
            if (string.IsNullOrWhiteSpace(ScriptsPath))
            {
                throw new Exception("No se recibió la ruta donde se encuentra el script PHP que se va a ejecutar.");
            }
            if (string.IsNullOrWhiteSpace(PhpScriptName))
            {
                throw new Exception("No se recibió el nombre del archivo php que se va a ejecutar.");
            }

            string scriptPath = Path.Combine(ScriptsPath, PhpScriptName);
            // The script file must exist under ScriptsPath; php.exe is checked only later, after
            // the output path.
            if (!File.Exists(scriptPath))
            {
                throw new Exception("No se encontró el archivo \"" + scriptPath + "\".");
            }

            if (string.IsNullOrWhiteSpace(OutputPath))
            {
                throw new Exception("Se requiere definir la ruta donde almacenar los archivos descargados.");
            }

            if (!File.Exists(Path.Combine(PhpPath, "php.exe")))
            {
                throw new Exception("No se encontró el archivo php.exe");
            }

            // Only FIEL login needs FIEL.cer and FIEL.key in FielPath; any other login type needs
            // Rfc instead.
            if (LoginType == Enumerators.eLoginType.FIEL)
            {
                if (string.IsNullOrWhiteSpace(FielPath))
                {
                    throw new Exception("Se requiere definir la ruta donde se recuperaran los archivos de la FIEL.");
                }
                if (!File.Exists(Path.Combine(FielPath, "FIEL.cer")))
                {
                    throw new Exception("No se encontró el archivo FIEL.cer");
                }
                if (!File.Exists(Path.Combine(FielPath, "FIEL.key")))
                {
                    throw new Exception("No se encontró el archivo FIEL.key");
                }
            }
            else
            {
                if (string.IsNullOrWhiteSpace(Rfc))
                {
                    throw new Exception("Se requiere el RFC de la empresa.");
                }
            }

            // A password is required for every login type, and the message names the login type.
            if (string.IsNullOrWhiteSpace(Password))
            {
                throw new Exception(String.Format($"No se recibió la contraseña de la {LoginType.ToString()}."));
            }

            #region Parameters
            StringBuilder parameters = new StringBuilder();
            parameters.AppendFormat("\"{0}\" ", Path.Combine(PhpPath, "php.exe"));
            parameters.AppendFormat("\"{0}\" ", scriptPath);
            parameters.AppendFormat("\"{0}\" ", RemoveQuotes(OutputPath));
            // The login type is sent as its lower-case enum name, and the next argument is the
            // FIEL folder or the RFC to match it.
            parameters.AppendFormat("\"{0}\" ", LoginType.ToString().ToLower());
            parameters.AppendFormat("\"{0}\" ", RemoveQuotes(LoginType == Enumerators.eLoginType.FIEL ? FielPath : Rfc));
            parameters.AppendFormat("\"{0}\" ", RemoveQuotes(Password));
            // Each argument ends with a space, so subclasses can append directly without adding a
            // separator.
            return parameters.ToString();
            #endregion
        }

        private static string RemoveQuotes(string value)
        {
            return value?.Replace("\"", string.Empty);
        }

        public static string GetParamCfdiOrigin(Enumerators.eCfdiOrigin CfdiOrigin)
        {
            // ISSUED gives E, RECEIVED gives R, and ISSUED_RECEIVED or any other value gives ER.
            switch (CfdiOrigin)
            {
                case Enumerators.eCfdiOrigin.ISSUED:
                    return "E";
                case Enumerators.eCfdiOrigin.RECEIVED:
                    return "R";
                case Enumerators.eCfdiOrigin.ISSUED_RECEIVED:
                default:
                    return "ER";
            }
        }
    }
}
