Namespace EntityObjects

    ''' <summary>SAT's answer about one CFDI (ConsultaCFDIService's Acuse) and the data asked for.</summary>
    Public Class CLS_CfdiStatusInfo
        Public Property RfcEmisor As String = String.Empty
        Public Property RfcReceptor As String = String.Empty
        Public Property Total As Double
        Public Property UUID As String = String.Empty
        Public Property CodigoEstatus As String = String.Empty
        Public Property Estado As String = String.Empty
        Public Property EsCancelable As String = String.Empty
        Public Property EstatusCancelacion As String = String.Empty
    End Class

End Namespace
