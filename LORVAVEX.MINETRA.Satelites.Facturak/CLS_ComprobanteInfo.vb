Imports LORVAVEX.PROCNASA
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.DataAccess
Imports LORVAVEX.MINETRA.Satelites

''' <summary>
''' Wraps the cancellation status enum, so callers refer to it as
''' CLS_ComprobanteInfo.eEstatusCancelacion.
''' </summary>
Public Class CLS_ComprobanteInfo

    ''' <summary>
    ''' Explicit numbers fix each state's integer value. Ninguno is 0, so an unset status reads
    ''' as Ninguno.
    ''' </summary>
    Public Enum eEstatusCancelacion As Integer
        ''' <summary>
        ''' The nine base states take the values 0 through 8, and every later name is an alias of
        ''' one of them, so changing a base number moves all its aliases with it.
        ''' </summary>
        Ninguno = 0
        Cancelado = 1
        CanceladoSinAceptacion = 2
        ''' <summary>
        ''' Names that look alike split here: Aceptada_Cancelada is 3 (this state), while Aceptada
        ''' is 4 (AceptacionCancelacion), so choose aliases by value, not by wording.
        ''' </summary>
        CanceladoConAceptacion = 3
        AceptacionCancelacion = 4
        PlazoVencido = 5
        EnProceso = 6
        SolicitudRechazada = 7
        RechazoCancelacion = 8
        ' Other names the callers use for the same states.
        Ninguna = Ninguno
        ''' <summary>
        ''' Because aliases share values, turning a stored number back into a name may return any
        ''' alias of it, so compare or store the integer.
        ''' </summary>
        enCANCELADO = Cancelado
        Cancelada_Aceptada = CanceladoConAceptacion
        Aceptada_Cancelada = CanceladoConAceptacion
        Cancelado_Aceptado = CanceladoConAceptacion
        CanceladoSATAceptado = CanceladoConAceptacion
        Aceptada = AceptacionCancelacion
        eAceptada = AceptacionCancelacion
        CancelacionAceptada = AceptacionCancelacion
        AceptadaMaxima = AceptacionCancelacion
        ''' <summary>
        ''' The sixteen names from here through EnElSAT all equal 6.
        ''' </summary>
        eEnProcesoCancelacion = EnProceso
        EnProcesoCancelacion = EnProceso
        EnProcesoCancelación = EnProceso
        enPROCESO_CANCELACION = EnProceso
        ProcesoCancelacion = EnProceso
        Proceso_Cancelacion = EnProceso
        CancelacionEnProceso = EnProceso
        CancelacionPendiente = EnProceso
        Pendiente_por_Aprobar = EnProceso
        PendienteRespuestaDeCliente = EnProceso
        EsperaRespuestaCliente = EnProceso
        SolicitadaPorCliente = EnProceso
        Solicitada = EnProceso
        SolicitudEnviadaAlProveedor = EnProceso
        PorCancelar = EnProceso
        EnElSAT = EnProceso
        Rechazada = RechazoCancelacion
        Rechazo = RechazoCancelacion
        eRechazada = RechazoCancelacion
        Rechazado = RechazoCancelacion
        CancelacionRechazada = RechazoCancelacion
        RechazadaMaxima = RechazoCancelacion
        Cancelada_Rechazada = RechazoCancelacion
        CanceladoSATRechazado = RechazoCancelacion
        enSERECHAZOCANCELACION = RechazoCancelacion
        Respuesta_Negativa_Pasada = RechazoCancelacion
    End Enum

End Class
