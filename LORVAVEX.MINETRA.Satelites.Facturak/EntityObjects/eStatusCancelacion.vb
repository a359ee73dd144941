Namespace EntityObjects

    ''' <summary>The cancellation states the request grids explain, with CLS_ComprobanteInfo.eEstatusCancelacion's numbers.</summary>
    Public Enum eStatusCancelacion As Integer
        ''' <summary>
        ''' Each member copies the number of the CLS_ComprobanteInfo.eEstatusCancelacion member of
        ''' the same meaning, so a cast between the two keeps the state. States not listed, such as
        ''' EnProceso, have no name here.
        ''' </summary>
        CANCELADO_SIN_ACEPTACION = CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoSinAceptacion
        CANCELADO_CON_ACEPTACION = CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoConAceptacion
        ACEPTACION_CANCELACION = CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion
        PLAZO_VENCIDO = CLS_ComprobanteInfo.eEstatusCancelacion.PlazoVencido
        SOLICITUD_RECHAZADA = CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudRechazada
        RECHAZO_CANCELACION = CLS_ComprobanteInfo.eEstatusCancelacion.RechazoCancelacion
    End Enum

End Namespace
