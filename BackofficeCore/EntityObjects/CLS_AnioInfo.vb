' Defines CLS_AnioInfo, which holds only three column-name constants, NUM_DOC as Id among them.
Namespace EntityObjects
Public Class CLS_AnioInfo
    Public Const Field_Id As String = "NUM_DOC"
    Public Const Field_ClaveAnio As String = "ClaveAnio"
    Public Const Field_DescripcionAnio As String = "DescripcionAnio"
End Class
End Namespace
