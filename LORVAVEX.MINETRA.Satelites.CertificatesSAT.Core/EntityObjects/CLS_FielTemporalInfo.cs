/*
 * Carries one record made of two paths (RutaCertificado and RutaKey), ClavePrivada, RFC, a
 * validity window and the Notificar flag; FieldNames lists matching name strings, with Id mapped
 * to "Num_Doc".
 */
using System;

namespace LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects
{
    public class CLS_FielTemporalInfo
    {
        public class FieldNames
        {
            public const String Id = "Num_Doc";
            public const String RutaCertificado = "RutaCertificado";
            public const String RutaKey = "RutaKey";
            public const String RFC = "RFC";
            public const String ClavePrivada = "ClavePrivada";
            public const String ValidoDe = "ValidoDe";
            public const String ValidoHasta = "ValidoHasta";
            public const String Notificar = "Notificar";
        }

        public int Id { get; set; }
        public String RutaCertificado { get; set; }
        public String RutaKey { get; set; }
        public String ClavePrivada { get; set; }
        public String RFC { get; set; }
        public DateTime ValidoDe { get; set; }
        public DateTime ValidoHasta { get; set; }
        public Boolean Notificar { get; set; }

        /// <summary>
        /// Sets nothing, so the strings start null, both dates start at DateTime.MinValue and
        /// Notificar starts false.
        /// </summary>
        public CLS_FielTemporalInfo()
        {
        }
    }
}
