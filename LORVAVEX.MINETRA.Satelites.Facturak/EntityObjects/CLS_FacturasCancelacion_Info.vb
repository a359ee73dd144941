Namespace EntityObjects

    ''' <summary>
    ''' One cancellation in the eFactCancelacion book: a request this company sent for one of its own
    ''' CFDIs (the client has to answer) or one a supplier sent for a received CFDI (this company has
    ''' to answer), with the history of its status queries in Details.
    ''' </summary>
    Public Class CLS_FacturasCancelacion_Info

        ''' <summary>
        ''' Which side of the cancellation this company is on. 0: it issued the CFDI and waits for
        ''' its client's answer; 1: it received the CFDI and owes its supplier an answer; -1: a direct
        ''' cancellation. The other names are the ones the screens use for the same two lists.
        ''' </summary>
        Public Enum eTipoCancelacion As Integer
            ''' <summary>
            ''' Only these three values exist. Every other member is an alias of one of them.
            ''' Because aliases share a value, Enum.ToString or GetName on a stored value may return
            ''' any of its names, so compare by value, not by name text.
            ''' </summary>
            Cancelacion = -1
            RespuestaPendienteDeCliente = 0
            RespuestaPendienteAProveedor = 1

            ''' <summary>
            ''' Aliases of -1, the direct cancellation.
            ''' </summary>
            eCancelacion = Cancelacion
            CANCELA_CFDI = Cancelacion
            UserCancela = Cancelacion

            ''' <summary>
            ''' Aliases of 0: this company issued the CFDI and waits for its client's answer.
            ''' </summary>
            Clientes = RespuestaPendienteDeCliente
            Cliente = RespuestaPendienteDeCliente
            CancelacionesDeClientes = RespuestaPendienteDeCliente
            CanceladosPorLosClientes = RespuestaPendienteDeCliente
            PorResponderClientes = RespuestaPendienteDeCliente
            eCancelacionesPendientesPorResponderCliente = RespuestaPendienteDeCliente
            POR_RESPONDER = RespuestaPendienteDeCliente
            PorCancelarPorCliente = RespuestaPendienteDeCliente
            DeMisClientes = RespuestaPendienteDeCliente
            PorRespuesta_Clientes = RespuestaPendienteDeCliente
            PorRespuesestaDelCliente = RespuestaPendienteDeCliente
            CancelacionesCFDIPendientesEmitidas = RespuestaPendienteDeCliente
            ProveedorAReceptor = RespuestaPendienteDeCliente
            Emitidas = RespuestaPendienteDeCliente
            Emitida = RespuestaPendienteDeCliente
            Emitido = RespuestaPendienteDeCliente
            Emitidos = RespuestaPendienteDeCliente
            Emisor = RespuestaPendienteDeCliente
            CFDiEmitido = RespuestaPendienteDeCliente
            Enviadas = RespuestaPendienteDeCliente
            Enviada = RespuestaPendienteDeCliente
            Solicitadas = RespuestaPendienteDeCliente
            facturak_Directo = RespuestaPendienteDeCliente
            EntregaLibre = RespuestaPendienteDeCliente
            Consultapendientes = RespuestaPendienteDeCliente
            Inicio = RespuestaPendienteDeCliente

            ''' <summary>
            ''' Aliases of 1: this company received the CFDI and owes the supplier an answer.
            ''' </summary>
            Proveedores = RespuestaPendienteAProveedor
            Proveedor = RespuestaPendienteAProveedor
            CancelacionesAProveedores = RespuestaPendienteAProveedor
            CanceladosAProveedores = RespuestaPendienteAProveedor
            PorResponderProveedores = RespuestaPendienteAProveedor
            eCancelacionesPendientesPorResponderProveedores = RespuestaPendienteAProveedor
            POR_RESPONDER_A_PROVEEDOR = RespuestaPendienteAProveedor
            PorResponderAProveedor = RespuestaPendienteAProveedor
            PorResponderAlProveedor = RespuestaPendienteAProveedor
            DeMisProveedores = RespuestaPendienteAProveedor
            PorRespuesta_Proveedores = RespuestaPendienteAProveedor
            CancelacionesCFDIPendientesParaResponder = RespuestaPendienteAProveedor
            ReceptorAProveedor = RespuestaPendienteAProveedor
            Receptor = RespuestaPendienteAProveedor
            Recibidas = RespuestaPendienteAProveedor
            Recibida = RespuestaPendienteAProveedor
            Recibido = RespuestaPendienteAProveedor
            Recibidos = RespuestaPendienteAProveedor
            eSolicitudCancelar = RespuestaPendienteAProveedor
            facturak_Proveedor = RespuestaPendienteAProveedor
            ''' <summary>
            ''' ValidaNet here is 1, while MOD_Funciones.eCFDModules.ValidaNet is 2. The two enums
            ''' share some names but not numbers, so an integer must not be carried from one to the
            ''' other.
            ''' </summary>
            ValidaNet = RespuestaPendienteAProveedor
            SAT = RespuestaPendienteAProveedor
            CFD = RespuestaPendienteAProveedor
            Pendiente = RespuestaPendienteAProveedor
            PorConfirmar = RespuestaPendienteAProveedor
        End Enum

        ''' <summary>Further names the monitor screens give the in-process state.</summary>
        Public Enum eEstatusCancelacion As Integer
            ''' <summary>
            ''' All four names carry the number of
            ''' CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso. A cast between the two enums
            ''' therefore keeps its meaning, and EstatusCancelacion below can be compared with any
            ''' of these after a cast.
            ''' </summary>
            EnCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso
            enPendienteAuto = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso
            PreCancelado = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso
            EnProcesoDeCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso
        End Enum

        ''' <summary>The text kept in Estatus: the CFDI's state at SAT.</summary>
        Public Enum eEstatusValkye As Integer
            ''' <summary>
            ''' Estatus below is a String, not this enum, so moving between the two goes through the
            ''' names VIGENTE and CANCELADO, not the numbers 0 and 1.
            ''' </summary>
            VIGENTE = 0
            CANCELADO = 1
        End Enum

        ''' <summary>One status query of the request (a detail row of the book).</summary>
        Public Class DetailsInfo
            ''' <summary>
            ''' The detail row's own Id, separate from the parent's Id. The trailing underscores
            ''' keep these names distinct from the parent's FechaConsulta-like fields when both are
            ''' read together.
            ''' </summary>
            Public Property Id As Integer
            Public Property FechaConsulta_ As Date
            Public Property Usuario_ As String
            Public Property FolioNumber_ As String
            Public Property FolioSerie_ As String
            Public Property UUID_ As String
            Public Property PSECFDI_ As Integer
        End Class

        Public Property Id As Integer
        ''' <summary>
        ''' Decides which of the two lists the request belongs to. Any alias above stores as -1, 0
        ''' or 1.
        ''' </summary>
        Public Property Tipo As eTipoCancelacion
        Public Property RFCEmisor As String = String.Empty
        Public Property RFCReceptor As String = String.Empty
        Public Property EmailEmisor As String = String.Empty
        Public Property EmailReceptor As String = String.Empty
        Public Property UUID As String = String.Empty
        Public Property FolioSerie As String = String.Empty
        Public Property FolioNumber As String = String.Empty
        Public Property TipoComprobante As String = String.Empty
        Public Property FechaEmision As Date
        Public Property Total As Double
        ''' <summary>
        ''' These two use CLS_ComprobanteInfo's enums, so the numbers match eStatusCancelacion and
        ''' this class's eEstatusCancelacion after a cast.
        ''' </summary>
        Public Property EstatusCancelacion As CLS_ComprobanteInfo.eEstatusCancelacion
        Public Property EsCancelable As CLS_ComprobanteInfo.eEsCancelable
        ''' <summary>
        ''' The only nullable date here: Nothing until there is a cancellation date. FechaEmision
        ''' and the request dates default to Date.MinValue when never set.
        ''' </summary>
        Public Property FechaCancelacion As Date?
        Public Property FechaSolicitud As Date
        Public Property FechaSolicitudCancelacion As Date
        ''' <summary>
        ''' Two book/document pairs: ComprobanteBookId with ComprobanteId locate the CFDI's row, and
        ''' OperacionBookId with OperacionId locate the operation it came from.
        ''' </summary>
        Public Property ComprobanteBookId As Integer
        Public Property ComprobanteId As Integer
        Public Property OperacionBookId As Integer
        Public Property OperacionId As Integer
        Public Property EmisorRazonSocial As String = String.Empty
        Public Property ReceptorRazonSocial As String = String.Empty
        Public Property MotivoCancelacion As String = String.Empty
        Public Property Estatus As String = String.Empty
        Public Property UsuarioEstatus As String = String.Empty
        Public Property MotivoSAT As String = String.Empty
        Public Property FolioSustitucion As String = String.Empty
        ''' <summary>
        ''' Two separate acuses, one for the request and one for the final outcome. Either can be
        ''' empty while the other is filled.
        ''' </summary>
        Public Property AcuseCancelacionSolicitud As String = String.Empty
        Public Property AcuseCancelacionFinal As String = String.Empty
        Public Property MotivoCancelacionSAT As String = String.Empty
        Public Property UUIDSustitucionSAT As String = String.Empty
        Public Property FolioCancelacionERP As String = String.Empty
        Public Property MotivoCancelacionERP As String = String.Empty
        ''' <summary>
        ''' Has no initializer, so it is Nothing until a list is assigned. Check it before iterating
        ''' or adding.
        ''' </summary>
        Public Property Details As List(Of DetailsInfo)

    End Class

End Namespace
