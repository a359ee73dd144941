/*
 * Works out how many whole days remain before the e-signature record or the active digital seal
 * certificate expires, and e-mails the configured administrators when that count falls below
 * DiasAvisos. SendMailFIEL and SendMailCSD each call the matching Check method, compare its day
 * count with DiasAvisos, and pass the expiry date and count to the matching SendNotification
 * method. That method reads the client configuration, builds the receiver list, picks the
 * still-valid or expired HTML body by the sign of the count, and sends through CLS_Email.
 * E-signature data comes from the fielTemporalDAL field created in the constructor, while seal
 * data comes from a new CLS_Certificate_BAL on each call. DiasAvisos should be set before either
 * SendMail method runs.
 */
using LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer.DataAccess.SQL;
using LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer;
using LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer;
using LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects;
using LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.DataLayer;
using LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects;
using LORVAVEX.PROCNASA.BusinessLayer;
using LORVAVEX.PROCNASA.DataAccess;
using System;
using System.Collections.Generic;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer
{
    /// <summary>
    /// Sends an e-mail to administrators when the e-signature or the digital seal is close to
    /// expiring or has already expired.
    /// </summary>
    public class CLS_MailCertificate_BAL
    {
        #region Campos

        /// <summary>
        /// Created once per instance in the constructor and reused by CheckDaysOfValidityOfTheFIEL
        /// for every lookup.
        /// </summary>
        private CLS_FielTemporal_DAL fielTemporalDAL;
        #endregion
        #region Constructor

        public CLS_MailCertificate_BAL()
        {
            fielTemporalDAL = new CLS_FielTemporal_DAL();
        }
        #endregion
        public bool IsFiel { get; set; }
        public bool IsCSD { get; set; }
        /// <summary>
        /// A mail is sent when the whole number of days left is below this value. Left at 0, it
        /// only fires once the certificate has expired by one full day or more.
        /// </summary>
        public int DiasAvisos { get; set; }
        /// <summary>
        /// When no record exists, the day count is 0, so a mail is still sent whenever DiasAvisos
        /// is above 0.
        /// </summary>
        public bool SendMailFIEL()
        {

            (int, DateTime) tFIELValidation = CheckDaysOfValidityOfTheFIEL();
            // For example, with DiasAvisos 30 and 29.6 days left, the count is 29, and 29 < 30
            // sends a mail. With 30.2 days left, the count is 30 and nothing is sent.
            if (tFIELValidation.Item1 < DiasAvisos)
            {
                SendNotificationByMailAboutTheValidityOfTheFIEL(tFIELValidation.Item2, tFIELValidation.Item1);
            }

            // The result is true whether or not a mail went out; exceptions from the check or the
            // send reach the caller instead.
            return true;
        }

        /// <summary>
        /// The seal counterpart of SendMailFIEL, with the same DiasAvisos test and the same true
        /// result.
        /// </summary>
        public bool SendMailCSD()
        {

            (int, DateTime) tFIELValidation = CheckDaysOfValidityOfTheCSD();
            // For example, DiasAvisos 15 and a seal that expired 2.5 days ago give -2, which is
            // below 15, so the expired-seal mail is sent.
            if (tFIELValidation.Item1 < DiasAvisos)
            {
                SendNotificationByMailAboutTheValidityOfTheCSD(tFIELValidation.Item2, tFIELValidation.Item1);
            }

            return true;
        }

        /// <summary>
        /// Returns the whole days left, truncated toward zero, together with the expiry date. For
        /// example, 2.9 days gives 2 and -0.5 gives 0. With no record, it returns (0, now).
        /// </summary>
        public (int, DateTime) CheckDaysOfValidityOfTheFIEL()
        {
            try
            {
                double DiasDiff = 0;
                DateTime fecha = DateTime.Now;

                CLS_FielTemporalInfo fInfo = fielTemporalDAL.GetFIEL();

                if (fInfo != null)
                {
                    fecha = fInfo.ValidoHasta;
                    // Both the difference and the default date use the clock at the moment of the
                    // call, so two calls on the same day can return different counts once the
                    // fraction crosses a whole number.
                    DiasDiff = (fecha - DateTime.Now).TotalDays;
                }
                return ((int)DiasDiff, fecha);
            }
            catch (Exception ex)
            {
                // The wrapper keeps only the message, prefixed with the method name; the inner
                // exception and stack trace are not kept.
                throw new Exception("CheckDaysOfValidityOfTheFIEL: " + ex.Message);
            }

        }

        /// <summary>
        /// Returns (whole days left, expiry date) for the seal certificate active now, truncated
        /// the same way as the e-signature check. When neither lookup finds a certificate, the
        /// result is (0, now).
        /// </summary>
        public (int, DateTime) CheckDaysOfValidityOfTheCSD()
        {
            try
            {
                double DiasDiff = 0;
                DateTime fecha = DateTime.Now;
                CLS_Certificate_BAL objCertificado = new CLS_Certificate_BAL();
                // This empty object is replaced on the next statement, so only the lookup result
                // is used.
                CLS_CertificadoInfo aCertificadoInfo = new CLS_CertificadoInfo();
                // Falls back to certificate Id 1 when no certificate is active now.
                aCertificadoInfo = objCertificado.GetCertificadoActivo(DateTime.Now);
                if (aCertificadoInfo == null)
				{
                    aCertificadoInfo = objCertificado.GetCertificado(1);
                }

                // This test only matters when GetCertificado(1) also returns null.
                if (aCertificadoInfo != null)
                {
                    fecha = aCertificadoInfo.ValidTo;
                    DiasDiff = (fecha - DateTime.Now).TotalDays;
                }
                return ((int)DiasDiff, fecha);
            }
            catch (Exception ex)
            {
                // As with the e-signature check, only the prefixed message survives the rethrow.
                throw new Exception("CheckDaysOfValidityOfTheCSD: " + ex.Message);
            }
        }

        /// <summary>
        /// Sends one HTML mail to every collected receiver. The configuration is read three times:
        /// cinfo supplies the client name and SMTP settings, and configurationInfo supplies the
        /// login filter and the administrator addresses.
        /// </summary>
        public void SendNotificationByMailAboutTheValidityOfTheFIEL( DateTime expiredDate, int remainingDays)
        {
            CLS_EstuderConfigurationInfo cinfo = new CLS_ClientConfiguration().GetConfig();
            CLS_EstuderConfigurationInfo configurationInfo = new CLS_EstuderConfigurationInfo();

            CLS_ClientConfiguration obj = new CLS_ClientConfiguration();
            configurationInfo = obj.GetConfig();

            // Nothing is sent when the SMTP login is empty or is the default notification address.
            if (configurationInfo.SmtpLogin != "notificaciones@mail.example" && !string.IsNullOrEmpty(configurationInfo.SmtpLogin))
            {
                List<string> receiverEmails = new List<string>();
                // This third read replaces the copy tested above, so the receiver list comes from
                // this read.
                configurationInfo = obj.GetConfig();
                if (!string.IsNullOrEmpty(configurationInfo.AdministratorEmail.ToString()))
                {
                    // Administrator addresses are separated by semicolons. Empty entries, such as
                    // the one left by a trailing ";", are added as they are.
                    string[] EmailsAdmon = configurationInfo.AdministratorEmail.ToString().Split(';');
                    foreach (string Email in EmailsAdmon)
                    {
                        receiverEmails.Add(Email);
                    }
                }
                else
                {
                    // With no administrator address set, the notice goes to the SMTP login itself.
                    receiverEmails.Add(configurationInfo.SmtpLogin.ToString());
                }

                var _cInfo = cinfo;

                string _BodyMail = string.Empty;
                // A zero day count goes to the expired text. For example, -3 gives "han pasado 3
                // días".
                if (remainingDays > 0)
                {
                    // For example, remainingDays 12 produces the text saying the signature expires
                    // on the given date with 12 days left.
                    _BodyMail = ValidEmailBodyFIEL(_cInfo.ClientName, expiredDate, remainingDays);

                }
                else
                {
                    _BodyMail = ExpiredEmailBodyFIEL(_cInfo.ClientName, expiredDate, remainingDays);
                }

                // The sender address is the trimmed SMTP login, and the SMTP settings come from
                // cinfo, which is a separate read of the same configuration.
                CLS_Email.SendEmailMessage(_cInfo.SmtpServer, _cInfo.SmtpPort, _cInfo.SmtpLogin,
                                           _cInfo.SmtpPass, _cInfo.SmtpLogin.Trim(), "AUDITANET", receiverEmails, $"INFOSAT: Revisión de Firma Electrónica -{_cInfo.ClientName}",
                                           _BodyMail, false, true, null, _cInfo.SmtpSSL);


            }
        }
        /// <summary>
        /// Same flow as the e-signature notice. Only the sender display name, the subject and the
        /// body methods differ.
        /// </summary>
        public void SendNotificationByMailAboutTheValidityOfTheCSD(DateTime expiredDate, int remainingDays)
        {
            CLS_EstuderConfigurationInfo cinfo = new CLS_ClientConfiguration().GetConfig();
            CLS_EstuderConfigurationInfo configurationInfo = new CLS_EstuderConfigurationInfo();

            CLS_ClientConfiguration obj = new CLS_ClientConfiguration();
            configurationInfo = obj.GetConfig();

            // Same login filter as the e-signature notice: an empty login or the default
            // notification address sends nothing.
            if (configurationInfo.SmtpLogin != "notificaciones@mail.example" && !string.IsNullOrEmpty(configurationInfo.SmtpLogin))
            {
                List<string> receiverEmails = new List<string>();
                configurationInfo = obj.GetConfig();
                if (!string.IsNullOrEmpty(configurationInfo.AdministratorEmail.ToString()))
                {
                    // For example, "a@x;b@x" gives two receivers.
                    string[] EmailsAdmon = configurationInfo.AdministratorEmail.ToString().Split(';');
                    foreach (string Email in EmailsAdmon)
                    {
                        receiverEmails.Add(Email);
                    }
                }
                else
                {
                    receiverEmails.Add(configurationInfo.SmtpLogin.ToString());
                }

                var _cInfo = cinfo;

                string _BodyMail = string.Empty;
                // A count of exactly 0 takes the expired branch, so that body reports 0 days since
                // expiry.
                if (remainingDays > 0)
                {
                    _BodyMail = ValidEmailBodyCSD(_cInfo.ClientName, expiredDate, remainingDays);

                }
                else
                {
                    _BodyMail = ExpiredEmailBodyCSD(_cInfo.ClientName, expiredDate, remainingDays);
                }

                // The SMTP settings and sender come from cinfo, as in the e-signature send, with
                // "FACTURAK" as the display name and the seal subject.
                CLS_Email.SendEmailMessage(_cInfo.SmtpServer, _cInfo.SmtpPort, _cInfo.SmtpLogin,
                                           _cInfo.SmtpPass, _cInfo.SmtpLogin.Trim(), "FACTURAK", receiverEmails, $"INFOSAT: Revisión de Sellos Digitales -{_cInfo.ClientName}",
                                           _BodyMail, false, true, null, _cInfo.SmtpSSL);


            }
        }

        /// <summary>
        /// Placeholders: {0} is the client name, {1} is the expiry date in DateTime's default
        /// string form for the current culture, and {2} is the day count as given.
        /// </summary>
        public string ValidEmailBodyFIEL(string clientName, DateTime expiredDate, int remainingDays)
        {
            string _BodyMail = string.Format((@"<p>A quien corresponda:</p>  <p>Buen día, La firma electrónica de la empresa <strong><u>{0}</u></strong> expira el dia <u><strong>{1} </strong></u>, por lo que le quedan <u><strong>{2} </strong></u> días, para su renovación </p>  <p>Por lo que es importante que se empiece a gestionar la renovación de este documento, para sus operaciones, así como las descargas que realiza INFOSAT </p> "), clientName, expiredDate, remainingDays);
            return _BodyMail;
        }

        public string ExpiredEmailBodyFIEL(string clientName, DateTime expiredDate, int remainingDays)
        {
            // Math.Abs turns the negative day count into the number of days since expiry.
            string _BodyMail = string.Format((@"<p>A quien corresponda:</p>  <p>Buen día, La firma electrónica de la empresa <strong><u>{0}</u></strong> expiró el dia <u><strong>{1} </strong></u>, por lo que han pasado <u><strong>{2} </strong></u> días, sin realizar la renovación </p>  <p>Por lo que es importante que se empiece a gestionar la renovación de este documento, para sus operaciones, así como las descargas que realiza INFOSAT </p> "), clientName, expiredDate, Math.Abs(remainingDays));
            return _BodyMail;
        }

        /// <summary>
        /// Same layout as ValidEmailBodyFIEL, but it names the digital seal and mentions
        /// cancellation operations instead of downloads.
        /// </summary>
        public string ValidEmailBodyCSD(string clientName, DateTime expiredDate, int remainingDays)
        {
            string _BodyMail = string.Format((@"<p>A quien corresponda:</p>  <p>Buen día, El sello digital de la empresa <strong><u>{0}</u></strong> expira el dia <u><strong>{1} </strong></u>, por lo que le quedan <u><strong>{2} </strong></u> días, para su renovación </p>  <p>Por lo que es importante que se empiece a gestionar la renovación de este documento, para sus operaciones, así como las operaciones de Cancelaciones que se realiza dentro de INFOSAT </p> "), clientName, expiredDate, remainingDays);
            return _BodyMail;
        }
        /// <summary>
        /// For example, -4 is shown as 4 days since the seal expired.
        /// </summary>
        public string ExpiredEmailBodyCSD(string clientName, DateTime expiredDate, int remainingDays)
        {
            string _BodyMail = string.Format((@"<p>A quien corresponda:</p>  <p>Buen día, El sello digital de la empresa <strong><u>{0}</u></strong> expiró el dia <u><strong>{1} </strong></u>, por lo que han pasado <u><strong>{2} </strong></u> días, sin realizar la renovación </p>  <p>Por lo que es importante que se empiece a gestionar la renovación de este documento, para sus operaciones, así como las operaciones de Cancelaciones que se realiza dentro de INFOSAT </p> "), clientName, expiredDate, Math.Abs(remainingDays));
            return _BodyMail;
        }
    }
}
