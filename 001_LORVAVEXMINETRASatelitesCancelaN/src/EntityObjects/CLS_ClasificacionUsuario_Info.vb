' Holds one user classification, with its key and text and the users assigned to it as DetailsInfo
' rows. FieldName maps each property to its column name, with Id mapping to NUM_DOC.
Namespace EntityObjects
Public Class CLS_ClasificacionUsuario_Info
    Public Property Id As Integer
    Public Property Clave As String
    Public Property Clasificacion As String
    Public Property Usuarios As List(Of DetailsInfo)

    Public Class DetailsInfo
        Public Property Id As Integer
        Public Property Usuario_ As String
    End Class
    Public Class FieldName
        Public Const Id As String = "NUM_DOC"
        Public Const Clave As String = "Clave"
        Public Const Clasificacion As String = "Clasificacion"
        Public Class Details
            Public Const Id As String = "idDet"
            Public Const Usuario_ As String = "Usuario_"
        End Class
    End Class
End Class
End Namespace
