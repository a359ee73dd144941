using System;
using System.IO;
using LORVAVEX.PROCNASA.BusinessLayer;

namespace ServerZeroClientDemo.Classes
{
    public class Funciones
    {
        #region Save

        /// <summary>
        /// Save the client configuration into the local Config folder
        /// </summary>
        /// <param name="ConnectionInfo"></param>
        public static void SaveServerZeroClientConfig(LORVAVEX.PROCNASA.BusinessLayer.CLS_ServerZeroClient.ConnectionInfo ConnectionInfo)
        {
            try
            {
                //Serializa la información de conexión de la base de datos.
                string XmlConfiguration = CLS_Xml.SerializeObjectIntoXml(ConnectionInfo);

                //Obtiene la ruta y el nombre del archivo de configuración de la base de datos
                string pathDoc = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"Config");
                // This must stay the same path the load method reads,
                // BaseDirectory\Config\ClientZeroConfig.xml.
                var strFile = System.IO.Path.Combine(pathDoc, "ClientZeroConfig.xml");

                // Verifica si existe la carpeta de Configuracion
                if (!Directory.Exists(pathDoc)) Directory.CreateDirectory(pathDoc);

                // The folder must exist before this call, or the write fails. Any existing file is
                // overwritten in full.
                File.WriteAllText(strFile, XmlConfiguration);
            }
            catch (Exception ex)
            {
                // Only the message is carried over, so callers get a plain Exception without the
                // inner type or stack trace.
                throw new Exception(string.Format("SaveServerZeroClientConfig: {0}",ex.Message));
            }
        }

        /// <summary>
        /// Loads the Client configuration from the local Config folder
        /// </summary>
        /// <returns></returns>
        public static LORVAVEX.PROCNASA.BusinessLayer.CLS_ServerZeroClient.ConnectionInfo LoadServerZeroClientConfig()
        {
            // Read and parse failures are rethrown as a plain Exception holding only the message.
            try
            {
                //Obtiene la ruta y el nombre del archivo de configuración de la base de datos
                var strFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, @"Config\ClientZeroConfig.xml");
                // Stays null when the file is missing, so callers must handle having no settings.
                LORVAVEX.PROCNASA.BusinessLayer.CLS_ServerZeroClient.ConnectionInfo result = null;
                if (File.Exists(strFile))
                {
                    //Recupera la información del archivo de configuración
                    var strXmlConfig = File.ReadAllText(strFile).Trim();
                    // The "as" cast yields null instead of throwing if the XML deserializes to
                    // another type.
                    result = CLS_Xml.DeserializeXmlIntoObject(strXmlConfig, typeof(LORVAVEX.PROCNASA.BusinessLayer.CLS_ServerZeroClient.ConnectionInfo)) as LORVAVEX.PROCNASA.BusinessLayer.CLS_ServerZeroClient.ConnectionInfo;
                }

                return result;
            }
            catch (Exception ex)
            {
                throw new Exception(string.Format("SaveServerZeroClientConfig: {0}", ex.Message));
            }
        }
        #endregion
    }
}
