using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects;
using System;
using System.Data;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer
{
    /// <summary>
    /// Wraps CLS_Certificate_DAL for saving, reading and deactivating certificates.
    /// </summary>
    public class CLS_Certificate_BAL
    {
        #region Constructores

        public CLS_Certificate_BAL()
        {
            this.m_CertificadoDAO = new CLS_Certificate_DAL();

        }

        #endregion

        #region Campos Privados

        private CLS_Certificate_DAL m_CertificadoDAO;
        /// <summary>
        /// This is taken once, when the object is created, so a later change of the working
        /// directory is not reflected.
        /// </summary>
        private string m_TempPath = Environment.CurrentDirectory;


        #endregion

        #region Propiedades

        /// <summary>
        /// Most methods below replace m_CertificadoDAO with a new instance, which drops any
        /// ConnectionString that was set through this property.
        /// </summary>
        public string ConnectionString
        {
            get { return m_CertificadoDAO.ConnectionString; }
            set { m_CertificadoDAO.ConnectionString = value; }
        }

        /// <summary>
        /// Obtiene o establece la ruta donde se obtendrán los archivos temporales
        /// NOTA: Si no se establece esta ruta, se obtendrá en el directorio actual
        /// </summary>
        public string TempPath
        {
            get { return m_TempPath; }
            set { m_TempPath = value; }
        }

        #endregion

        #region Funciones

        /// <summary>
        /// Metodo que guarda un certificado en el sistema
        /// </summary>
        /// <param name="CertificadoInfo"></param>
        /// <returns></returns>
        public int Save(CLS_CertificadoInfo CertificadoInfo)
        {
            try
            {
                int nuevoID;
                if (!ExisteCertificado(CertificadoInfo))
                {
                    nuevoID = m_CertificadoDAO.Insert(CertificadoInfo);
                }
                else
                {
                    nuevoID = m_CertificadoDAO.Update(CertificadoInfo);
                }
                return nuevoID;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Metodo para eliminar el certificado desactivado
        /// </summary>
        /// <param name="CertificadoInfo"></param>
        /// <returns></returns>
        public int Delete(CLS_CertificadoInfo CertificadoInfo)
        {
            try
            {
                m_CertificadoDAO = new CLS_Certificate_DAL();
                CertificadoInfo.Id = CertificadoInfo.Id * -1;
                CertificadoInfo.Active = false;
                return m_CertificadoDAO.Update(CertificadoInfo);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Metodo obtiene los datos del certificado que se encuentra activo
        /// </summary>
        /// <returns></returns>
        public CLS_CertificadoInfo GetCertificadoActivo(DateTime InvoiceDate)
        {
            try
            {
                // This is the only method that keeps the current DAL instance and its
                // ConnectionString.
                return m_CertificadoDAO.GetCertificadoActivo(InvoiceDate);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Metodo obtiene los datos del certificado por su identificador
        /// </summary>
        /// <returns></returns>
        public CLS_CertificadoInfo GetCertificado(int IdCertificado)
        {
            try
            {
                m_CertificadoDAO = new CLS_Certificate_DAL();
                return m_CertificadoDAO.GetCertificado(IdCertificado);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Metodo que obtiene el listado de certificados en personalsystem
        /// </summary>
        /// <returns></returns>
        public DataTable GetCertificadosTable()
        {
            try
            {
                m_CertificadoDAO = new CLS_Certificate_DAL();
                return m_CertificadoDAO.GetCetificadosTable();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Metodo que obtiene el listado de certificados SAT
        /// </summary>
        /// <returns></returns>
        public DataTable GetCertificadosSATTable()
        {
            try
            {
                m_CertificadoDAO = new CLS_Certificate_DAL();
                return m_CertificadoDAO.GetListadoCertificatesSAT();
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// metodo valida si existe el certificado por numero de serie
        /// </summary>
        /// <param name="CertificadoInfo"></param>
        /// <returns></returns>
        private Boolean ExisteCertificado(CLS_CertificadoInfo CertificadoInfo)
        {
            try
            {
                m_CertificadoDAO = new CLS_Certificate_DAL();
                CLS_CertificadoInfo cInfo = m_CertificadoDAO.GetCertificadoBySerial(CertificadoInfo.SerialNumber);
                if (cInfo != null)
                {
                    CertificadoInfo.Id = cInfo.Id;
                    return true;
                }
                else
                {
                    CertificadoInfo.Id = 0;
                    return false;
                }

            }
            catch (Exception ex)
            {
                throw ex;
            }
        }



        #endregion

    }
}
