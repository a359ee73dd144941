/*
 * Holds one certificate record in memory: serial number, validity window, active flag, data text,
 * file paths, passwords, and the certificate and key material as byte arrays. The nested FieldName
 * class keeps string constants for column or field names. Most constants equal their property
 * name, but Id maps to "num_doc" and ResultKeyFile to "KeyConfigFile". The constructor gives every
 * string field a non-null default, while the three byte arrays start null.
 */
using System;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects
{
    public class CLS_CertificadoInfo
    {
        public class FieldName
        {
            public const string Id = "num_doc";
            public const string SerialNumber = "SerialNumber";
            public const string ValidFrom = "ValidFrom";
            public const string ValidTo = "ValidTo";
            public const string Active = "Active";
            public const string Data = "Data";
            public const string ResultKeyFile = "KeyConfigFile";
            public const string PfxFile = "PfxFile";
            public const string PfxPassword = "PfxPassword";
            public const string Password = "Password";
            public const string KeyFileBytes = "KeyFileBytes";
            public const string CetificateFileBytes = "CetificateFileBytes";
            public const string PrivateKeyLength = "PrivateKeyLength";
        }

        private int m_ID;
        public int Id { 
            get { return m_ID; }
            set { m_ID = value; }
        }

        private string m_SerialNumber;
        public string SerialNumber { 
            get { return m_SerialNumber; }
            set { m_SerialNumber = value; }
        }

        /// <summary>
        /// Starts at DateTime.MinValue when not assigned, and ValidTo does the same.
        /// </summary>
        private DateTime m_ValidFrom;
        public DateTime ValidFrom { 
            get { return m_ValidFrom; }
            set { m_ValidFrom = value; }
        }

        private DateTime m_ValidTo;
        public DateTime ValidTo { 
            get { return m_ValidTo; }
            set { m_ValidTo = value; }
        }

        /// <summary>
        /// Defaults to true, so a new record counts as active unless a caller clears it.
        /// </summary>
        private bool m_Active;
        public bool Active { 
            get { return m_Active; }
            set { m_Active = value; }
        }

        private string m_Data;
        public string Data { 
            get { return m_Data; }
            set { m_Data = value; }
        }

        private string m_KeyFile;
        public string KeyFile
        {
            get { return m_KeyFile; }
            set { m_KeyFile = value; }
        }

        private string m_CetificateFile;
        public string CetificateFile
        {
            get { return m_CetificateFile; }
            set { m_CetificateFile = value; }
        }

        private string m_Password;
        public string Password
        {
            get { return m_Password; }
            set { m_Password = value; }
        }

        private string m_ResultFile;
        public string ResultKeyFile
        {
            get { return m_ResultFile; }
            set { m_ResultFile = value; }
        }

        private byte[] m_PfxFile;
        public byte[] PfxFile
        {
            get { return m_PfxFile; }
            set { m_PfxFile = value; }
        }

        private string m_PfxPassword;
        public string PfxPassword
        {
            get { return m_PfxPassword; }
            set { m_PfxPassword = value; }
        }

        private byte[] m_KeyFileBytes;
        public byte[] KeyFileBytes
        {
            get { return m_KeyFileBytes; }
            set { m_KeyFileBytes = value; }
        }

        private byte[] m_CetificateFileBytes;
        public byte[] CetificateFileBytes
        {
            get { return m_CetificateFileBytes; }
            set { m_CetificateFileBytes = value; }
        }

        /// <summary>
        /// Starts at 1024 through the constructor; it is the only member kept as an auto-property.
        /// </summary>
        public int PrivateKeyLength { get; set; }

        public CLS_CertificadoInfo()
        {
            m_ID = 0;
            // Strings start empty rather than null, so Length or comparison calls on a new
            // instance do not throw.
            m_SerialNumber = "";
            m_ValidFrom = default(DateTime);
            m_ValidTo = default(DateTime);
            m_Active = true;
            m_Data = "";
            m_KeyFile = "";
            m_CetificateFile = "";
            m_Password = "";
            // Built from the process's current directory when the object is constructed, not when
            // the property is read. If that directory is <dir>, the value is <dir>\keyconf.fkey,
            // and a later change of directory does not update it.
            m_ResultFile = String.Format(@"{0}\keyconf.fkey", System.Environment.CurrentDirectory);
            // PfxFile, KeyFileBytes and CetificateFileBytes all stay null, so readers must check
            // for null before using their Length.
            m_PfxFile = null;
            m_PfxPassword = "";
            this.PrivateKeyLength = 1024;          
        }
    }
}
