Namespace Global.LORVAVEX.MINETRA.Satelites.CertificatesSAT.WinForms.Forms
    ''' <summary>
    ''' FIEL settings screen (CancelaNET option J): shows the temporary FIEL configuration that
    ''' CertificatesSAT keeps (book Aud_FielTemporal). Written for 002's project (H11): no part holds
    ''' CertificatesSAT's WinForms.
    ''' </summary>
    Public Class xCSC100010
        Inherits LORVAVEX.MINETRA.Satelites.Facturak.eFacturasWinForms.BookListForm
        Public Sub New()
            MyBase.New("xCSC100010", "Configuración FIEL", "Aud_FielTemporal")
        End Sub
    End Class
End Namespace
