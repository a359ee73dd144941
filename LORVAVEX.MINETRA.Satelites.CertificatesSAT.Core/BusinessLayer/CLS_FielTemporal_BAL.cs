/*
 * Wraps CLS_FielTemporal_DAL for the temporary FIEL record. It reads the newest stored record,
 * picks insert or update when saving, lists stored rows, and runs a .cer/.key/password triple
 * through the DAL's certificate processing to learn its validity dates. Each call goes straight to
 * the DAL, and exceptions are rethrown as a new Exception that carries only the original message.
 */
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects;
using System;
using System.Data;
using System.Security.Cryptography.X509Certificates;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer
{
    public class CLS_FielTemporal_BAL
    {
        #region Constructor

        public CLS_FielTemporal_BAL()
        {
            // The DAL takes its connection string from CONFIG.SystemConnectionString in its own
            // constructor, and only when that value is non-empty.
            fielTemporalDAL = new CLS_FielTemporal_DAL();
            BookName = "Aud_FielTemporal";
        }
        #endregion
        #region Propiedades

        private CLS_FielTemporal_DAL fielTemporalDAL;

        public string BookName { get; set; }
        public string ConnectionString { get; set; }
        #endregion

        public CLS_FielTemporalInfo GetFIELInfo()
        {
            try
            {
                CLS_FielTemporalInfo result = fielTemporalDAL.GetFIEL();
                // A record whose Id is 0 or negative counts as missing, so callers get null both
                // when no row exists and when the row has no positive Id.
                if (result != null && result.Id > 0)
                {
                    return result;
                }
                return null;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
        }

        public int Save(CLS_FielTemporalInfo FielInfo)
        {
            try
            {
                if (FielInfo != null)
                {
                    // A positive Id, such as one read through GetFIELInfo, updates the stored
                    // entry; 0 or a negative Id inserts a new one.
                    if (FielInfo.Id > 0)
                    {
                        return fielTemporalDAL.Update(FielInfo);
                    }
                    else
                    {
                        return fielTemporalDAL.Insert(FielInfo);
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }
            // Reached only for a null FielInfo; the DAL methods themselves also return 0 when they
            // write nothing.
            return 0;
        }

        public DataTable GetData()
        {
            return fielTemporalDAL.GetData();
        }

        public CLS_FielTemporalInfo GetFIELInfoByTempFile(int id, string cer, string key, string pass)
        {
            try
            {
                CLS_CertificadoInfo certificadoInfo = new CLS_CertificadoInfo();

                certificadoInfo = ProcessCertificatePrivateFile(cer, key, pass);
                // Only the validity window is copied into the result; the other certificate data
                // produced by processing is not kept here.
                return new CLS_FielTemporalInfo { ValidoDe = certificadoInfo.ValidFrom, ValidoHasta = certificadoInfo.ValidTo };
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message);
            }

        }

        public CLS_CertificadoInfo ProcessCertificatePrivateFile(string cer, string key, string pass)
        {
            CLS_CertificadoInfo certificadoInfo = new CLS_CertificadoInfo();

            certificadoInfo.KeyFile = key;
            certificadoInfo.CetificateFile = cer;
            certificadoInfo.Password = pass;
            var _CertificadoDAO = new CLS_FielTemporal_DAL();
            // Replaces the input object with the one the DAL builds, which carries the serial
            // number, dates, file bytes and generated files when processing succeeds.
            certificadoInfo = _CertificadoDAO.ProcessCertificatePrivateFile(certificadoInfo);
            return certificadoInfo;
        }
    }
}
