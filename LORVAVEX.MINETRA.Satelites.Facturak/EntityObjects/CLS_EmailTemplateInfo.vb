Namespace EntityObjects

    ''' <summary>A mail template: who sends it and its subject and body with [FIELD] placeholders.</summary>
    Public Class CLS_EmailTemplateInfo
        Public Property Id As Integer
        Public Property Nombre As String = String.Empty
        Public Property EmailSender As String = String.Empty
        Public Property DisplayName As String = String.Empty
        Public Property Subject As String = String.Empty
        Public Property Body As String = String.Empty
    End Class

End Namespace
