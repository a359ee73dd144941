Namespace EntityObjects

    ''' <summary>Application name and configuration the CancelaNET business objects identify themselves with.</summary>
    Public Class CLS_AppCancelaNET
        Public Const AppName As String = "CancelaNET"
        Public Const Configuration As String = "CancelaNET"
    End Class

End Namespace
