/*
 * Decrypts the password-protected private key, parses the certificate and checks that both hold
 * the same RSA modulus, then fills a CertificateInfo with serial, local validity dates, Base64
 * DER, the active flag and the key's bit length. It then writes the key, re-encrypted under the
 * same password, to a PEM file in the temp folder and packs certificate and key into a PKCS#12.
 * Any failing step stops at once and returns the info with its State code; only a missing file or
 * folder escapes as an exception.
 */
using System;
using System.IO;
using System.Text;
using Cryptography.Entities;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Parameters;
using Org.BouncyCastle.OpenSsl;
using Org.BouncyCastle.Pkcs;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.X509;

namespace Cryptography.Components
{
    /// <summary>
    /// Reads a SAT certificate (.cer, DER) with its encrypted PKCS#8 private key (.key) and
    /// builds what the certificate book stores: serial number, validity, Base64 certificate,
    /// a PFX and a config file with the key re-encrypted under the same password.
    /// </summary>
    public class FirebirdCryptography
    {
        public CertificateInfo ExtractAndEncryptPrivateKeyEx(string keyFile, string password, string certificateFile, DateTime? referenceDate)
        {
            CertificateInfo info = new CertificateInfo();

            AsymmetricKeyParameter privateKey;
            try
            {
                // Any failure here, including a malformed key file, is reported as state 1 (wrong
                // password).
                privateKey = PrivateKeyFactory.DecryptKey(password.ToCharArray(), File.ReadAllBytes(keyFile));
            }
            catch (FileNotFoundException) { throw; }
            catch (DirectoryNotFoundException) { throw; }
            catch (Exception)
            {
                info.State = 1;
                return info;
            }

            X509Certificate certificate;
            try
            {
                certificate = new X509CertificateParser().ReadCertificate(File.ReadAllBytes(certificateFile));
                // A null result is turned into an exception so it also ends in state 6.
                if (certificate == null) throw new InvalidDataException("certificate");
            }
            catch (FileNotFoundException) { throw; }
            catch (DirectoryNotFoundException) { throw; }
            catch (Exception)
            {
                info.State = 6;
                return info;
            }

            RsaKeyParameters publicKey = certificate.GetPublicKey() as RsaKeyParameters;
            RsaKeyParameters rsaPrivate = privateKey as RsaKeyParameters;
            // Only RSA pairs pass; matching moduli are taken as proof that key and certificate
            // belong together.
            if (publicKey == null || rsaPrivate == null || !publicKey.Modulus.Equals(rsaPrivate.Modulus))
            {
                info.State = 4;
                return info;
            }

            // The serial feeds the temp file name and the PFX alias below, so it must be set
            // first; bytes {0x05, 0x41} give "0541".
            info.SerialNumber = SerialNumberText(certificate.SerialNumber.ToByteArrayUnsigned());
            // The certificate's dates are UTC; converting them keeps the Active check consistent
            // with local DateTime.Now.
            info.ValidFrom = certificate.NotBefore.ToLocalTime();
            info.ValidTo = certificate.NotAfter.ToLocalTime();
            info.Data = Convert.ToBase64String(certificate.GetEncoded());
            DateTime when = referenceDate ?? DateTime.Now;
            // Both bounds are inclusive, so the exact start or end instant counts as active.
            info.Active = when >= info.ValidFrom && when <= info.ValidTo;
            info.PrivateKeyLength = rsaPrivate.Modulus.BitLength;

            try
            {
                // A second run for the same serial overwrites the earlier file.
                string resultFile = Path.Combine(Path.GetTempPath(), string.Format("keyconf_{0}.fkey", info.SerialNumber));
                using (StringWriter text = new StringWriter())
                {
                    PemWriter pem = new PemWriter(text);
                    pem.WriteObject(new Pkcs8Generator(privateKey, Pkcs8Generator.PbeSha1_3DES) { Password = password.ToCharArray() });
                    // Without flushing, the StringWriter may not yet hold the whole PEM block.
                    pem.Writer.Flush();
                    File.WriteAllText(resultFile, text.ToString(), Encoding.ASCII);
                }
                info.ResultKeyFile = resultFile;
            }
            catch (Exception)
            {
                info.State = 5;
                return info;
            }

            try
            {
                Pkcs12Store store = new Pkcs12StoreBuilder().Build();
                X509CertificateEntry entry = new X509CertificateEntry(certificate);
                // The chain holds only this certificate, under the serial as alias.
                store.SetKeyEntry(info.SerialNumber, new AsymmetricKeyEntry(privateKey), new[] { entry });
                using (MemoryStream pfx = new MemoryStream())
                {
                    store.Save(pfx, password.ToCharArray(), new SecureRandom());
                    info.PfxFile = pfx.ToArray();
                }
            }
            catch (Exception)
            {
                info.State = 7;
                return info;
            }

            // Reached only when every step above succeeded.
            info.State = 0;
            return info;
        }

        /// <summary>
        /// SAT serial numbers are ASCII digits stored as the serial's bytes (the 20-digit
        /// "NoCertificado"); any other serial is given in hexadecimal.
        /// </summary>
        private static string SerialNumberText(byte[] serial)
        {
            foreach (byte b in serial)
            {
                // One byte outside printable ASCII makes the whole serial uppercase hex without
                // dashes.
                if (b < 0x20 || b > 0x7E) return BitConverter.ToString(serial).Replace("-", "");
            }
            return Encoding.ASCII.GetString(serial);
        }
    }
}
