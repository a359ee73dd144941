Namespace EntityObjects

    ''' <summary>A PAC account: which PAC and the user and password it gave.</summary>
    Public Class CLS_ConfiguracionPacInfo
        Public Property Id As Integer
        Public Property PAC As String = String.Empty
        Public Property Usuario As String = String.Empty
        Public Property Password As String = String.Empty
    End Class

End Namespace
