''' <summary>The CSD certificate (one definition: CertificatesSAT's, under the name the Facturak callers use).</summary>
Public Class CLS_CertificadoInfo
    Inherits LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects.CLS_CertificadoInfo
End Class
