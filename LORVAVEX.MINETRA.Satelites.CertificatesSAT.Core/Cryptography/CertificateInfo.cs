using System;

namespace Cryptography.Entities
{
    /// <summary>
    /// Result of reading a SAT certificate (.cer) and its private key (.key). State 0 means the
    /// pair was read; 1 wrong password, 4 key and certificate do not match, 5 the key config file
    /// could not be written, 6 the certificate could not be read, 7 the PFX could not be built.
    /// </summary>
    public class CertificateInfo
    {
        public int State { get; set; }
        public string SerialNumber { get; set; } = "";
        public DateTime ValidFrom { get; set; }
        public DateTime ValidTo { get; set; }
        /// <summary>The certificate in Base64 (DER).</summary>
        public string Data { get; set; } = "";
        /// <summary>True when the reference date lies inside the validity dates.</summary>
        public bool Active { get; set; }
        /// <summary>Path of the file holding the private key re-encrypted with the password (PEM).</summary>
        public string ResultKeyFile { get; set; } = "";
        /// <summary>PKCS#12 holding the certificate and the private key, protected by the password.</summary>
        public byte[] PfxFile { get; set; }
        public int PrivateKeyLength { get; set; }
    }
}
