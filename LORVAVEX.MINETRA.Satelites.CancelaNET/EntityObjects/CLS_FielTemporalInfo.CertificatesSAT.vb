Imports StoredFiel = LORVAVEX.MINETRA.Satelites.CertificatesSAT.Core.EntityObjects.CLS_FielTemporalInfo

Namespace EntityObjects

    ''' <summary>
    ''' The temporary FIEL as the SAT portal classes use it, taken from the one CertificatesSAT stores
    ''' (book Aud_FielTemporal), which CLS_FielTemporal_BAL.GetFielInfo returns; ValidoHasta is the
    ''' expiry.
    ''' </summary>
    Partial Public Class CLS_FielTemporalInfo

        Public Shared Widening Operator CType(value As StoredFiel) As CLS_FielTemporalInfo
            If value Is Nothing Then Return Nothing
            Return New CLS_FielTemporalInfo With {.Id = value.Id, .RFC = value.RFC, .RutaCertificado = value.RutaCertificado,
                .RutaKey = value.RutaKey, .ClavePrivada = value.ClavePrivada, .FechaVencimiento = value.ValidoHasta}
        End Operator

    End Class

End Namespace
