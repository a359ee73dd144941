Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.DataAccess
Imports LORVAVEX.MINETRA.Satelites

Public Class CLS_ComprobanteInfo

    ''' <summary>
    ''' Explicit numbers fix each state's integer value. Ninguno is 0, so an unset status reads
    ''' as Ninguno.
    ''' </summary>
    Public Enum eEstatusCancelacion As Integer
        Ninguno = 0
        Cancelado = 1
        CanceladoSinAceptacion = 2
        CanceladoConAceptacion = 3
        AceptacionCancelacion = 4
        PlazoVencido = 5
        EnProceso = 6
        SolicitudRechazada = 7
        RechazoCancelacion = 8
    End Enum

End Class
