' Holds one web service endpoint with its key, URL and XML namespace. FieldName gives the column
' name for each property, with Id mapping to NUM_DOC.
Namespace EntityObjects
Public Class CLS_WebServiceConfig_Info
    Public Property Id As Integer
    Public Property Clave As String
    Public Property URL As String
    Public Property XMLNS As String

    Public Class FieldName
        Public Const Id As String = "NUM_DOC"
        Public Const Clave As String = "Clave"
        Public Const URL As String = "URL"
        Public Const XMLNS As String = "XMLNS"
    End Class
End Class
End Namespace
