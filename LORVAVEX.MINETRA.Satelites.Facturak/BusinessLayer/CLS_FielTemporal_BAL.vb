Namespace BusinessLayer

    ''' <summary>The temporary FIEL (one definition: CertificatesSAT's, under the name the Facturak callers use).</summary>
    Public Class CLS_FielTemporal_BAL
        Inherits LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.BusinessLayer.CLS_FielTemporal_BAL

        Public Sub New()
        End Sub

        Public Sub New(ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

    End Class

End Namespace
