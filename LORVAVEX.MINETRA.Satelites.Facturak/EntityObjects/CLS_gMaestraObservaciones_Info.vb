Namespace EntityObjects

    ''' <summary>The notes kept for one CFDI.</summary>
    Public Class CLS_gMaestraObservaciones_Info
        Public Property Id As Integer
        Public Property UUID As String = String.Empty
        Public Property Observaciones1 As String = String.Empty
    End Class

End Namespace
