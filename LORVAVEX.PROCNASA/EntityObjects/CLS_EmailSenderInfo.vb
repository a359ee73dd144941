Imports System.Collections.Specialized

Namespace EntityObjects

    ''' <summary>SMTP settings and one message, as the mail dialogs and senders fill them.</summary>
    Public Class CLS_EmailSenderInfo
        ''' <summary>
        ''' Text settings start as an empty string rather than Nothing, so callers can read or trim
        ''' them unchecked.
        ''' </summary>
        Public Property SmtpServer As String = String.Empty
        ''' <summary>
        ''' 25 is the plain SMTP port, used when nothing sets another.
        ''' </summary>
        Public Property SmtpPort As Integer = 25
        Public Property SmtpLogin As String = String.Empty
        Public Property SmtpPassword As String = String.Empty
        Public Property EnableSSL As Boolean
        Public Property HighPriority As Boolean
        Public Property Sender As String = String.Empty
        Public Property DisplayName As String = String.Empty
        ''' <summary>
        ''' The collection exists from construction, so receivers can be added at once; an empty
        ''' collection means no receivers.
        ''' </summary>
        Public Property ReceiverList As New StringCollection()
        Public Property Subject As String = String.Empty
        Public Property Body As String = String.Empty
    End Class

End Namespace
