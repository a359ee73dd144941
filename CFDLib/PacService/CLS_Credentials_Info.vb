Namespace PacService

    ''' <summary>The user and password a PAC gives its client for its web services.</summary>
    Public Class CLS_Credentials_Info
        Public Property Username As String = String.Empty
        Public Property Password As String = String.Empty
    End Class

End Namespace
