''' <summary>
''' An issued or received CFDI as the invoice books keep it: where it lives (book and document),
''' who issued and received it, and how far its cancellation went.
''' </summary>
Partial Public Class CLS_ComprobanteInfo

    ''' <summary>What SAT says about cancelling the CFDI (its EsCancelable text).</summary>
    Public Enum eEsCancelable As Integer
        No_Cancelable = 0
        Cancelable_sin_aceptaci_n = 1
        Cancelable_con_aceptaci_n = 2
        SinAceptacionDelReceptor = Cancelable_sin_aceptaci_n
        SÍ = Cancelable_sin_aceptaci_n
        SÍ_ACEPTACIÓN_CANCELACIÓN = Cancelable_con_aceptaci_n
    End Enum

    Public Property Id As Integer
    Public Property ComprobanteBookId As Integer
    Public Property OperationBookId As Integer
    Public Property OperationId As Integer
    Public Property OperationType As Integer
    Public Property UUID As String = String.Empty
    Public Property Version As String = String.Empty
    Public Property FolioSeries As String = String.Empty
    Public Property FolioNumber As String = String.Empty
    Public Property InvoiceDate As Date
    Public Property EmisorRFC As String = String.Empty
    Public Property EmisorName As String = String.Empty
    Public Property ReceptorRfc As String = String.Empty
    Public Property ReceptorName As String = String.Empty
    Public Property Total As Double
    Public Property CFDXML As String = String.Empty
    Public Property PDFFile As String = String.Empty
    Public Property IsInGuardata As Boolean
    Public Property EstatusCancelacion As eEstatusCancelacion
    Public Property FolioCancelacion As String = "0"
    ''' <summary>The PAC (CLS_GeneralConfigInfo.ePSECFDI value) that cancelled the CFDI.</summary>
    Public Property PSECFDICAN As Integer

    ''' <summary>True once the cancellation finished at SAT, with or without acceptance.</summary>
    Public ReadOnly Property IsCancelled As Boolean
        Get
            Return BusinessLayer.CLS_CancelacionCFDI.IsCancelled(EstatusCancelacion)
        End Get
    End Property

End Class
