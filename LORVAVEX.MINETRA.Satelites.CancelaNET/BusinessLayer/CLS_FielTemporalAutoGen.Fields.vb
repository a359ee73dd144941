Namespace BusinessLayer

    ''' <summary>The FIEL values CLS_FielTemporal.CreateNew stores (the base CLS_BaseBAL has none).</summary>
    Partial Public Class CLS_FielTemporalAutoGen
        Public Property RFC As String
        Public Property RutaCertificado As String
        Public Property RutaKey As String
        Public Property ClavePrivada As String
        Public Property ContrasenaSAT As String
    End Class

End Namespace
