' Carries one document row listed for cancellation: issue and stamping dates, series and folio,
' the two RFCs, the UUID, the total and the cancellation status fields. FieldName holds the column
' name for each property.
Namespace EntityObjects
Public Class CLS_ComprobantesACancelar_Info
    Public Property Id As Integer
    Public Property FechaEmision As Date
    Public Property FechaTimbrado As Date
    Public Property Serie As String
    Public Property Folio As String
    Public Property RFCEmisor As String
    Public Property RFCReceptor As String
    Public Property UUID As String
    Public Property Total As Double
    Public Property Cancelado As Boolean
    Public Property Estatus As String
    ''' <summary>
    ''' EsCancelable and EstatusCancelacion are plain strings, so whatever text is assigned is kept
    ''' unchanged rather than converted to a Boolean.
    ''' </summary>
    Public Property EsCancelable As String
    Public Property EstatusCancelacion As String
    Public Property Acuse As String
    Public Property Observaciones As String

    Public Class FieldName
        ''' <summary>
        ''' Id maps to NUM_DOC, and every other constant equals its property name.
        ''' </summary>
        Public Const Id As String = "NUM_DOC"
        Public Const FechaEmision As String = "FechaEmision"
        Public Const FechaTimbrado As String = "FechaTimbrado"
        Public Const Serie As String = "Serie"
        Public Const Folio As String = "Folio"
        Public Const RFCEmisor As String = "RFCEmisor"
        Public Const RFCReceptor As String = "RFCReceptor"
        Public Const UUID As String = "UUID"
        Public Const Total As String = "Total"
        Public Const Cancelado As String = "Cancelado"
        Public Const Estatus As String = "Estatus"
        Public Const EsCancelable As String = "EsCancelable"
        Public Const EstatusCancelacion As String = "EstatusCancelacion"
        Public Const Acuse As String = "Acuse"
        Public Const Observaciones As String = "Observaciones"
    End Class
End Class
End Namespace
