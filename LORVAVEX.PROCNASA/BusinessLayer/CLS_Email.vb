Imports System.Net
Imports System.Net.Mail
Imports System.Text.RegularExpressions

Namespace BusinessLayer

    ''' <summary>Mail sent through the SMTP server the callers configure.</summary>
    Public Class CLS_Email

        Private Shared ReadOnly EmailPattern As New Regex(
            "^[A-Za-z0-9._%+'-]+@[A-Za-z0-9-]+(\.[A-Za-z0-9-]+)*\.[A-Za-z]{2,}$", RegexOptions.Compiled)

        ''' <summary>True for one address of the form name@domain.tld (surrounding blanks ignored).</summary>
        Public Shared Function IsValidEmailAddress(emailAddress As String) As Boolean
            ' Nothing, empty or blank input returns False before the regex runs.
            If String.IsNullOrWhiteSpace(emailAddress) Then Return False
            Return EmailPattern.IsMatch(emailAddress.Trim())
        End Function

        ''' <summary>
        ''' Sends one message to every receiver through smtpServer:smtpPort, logging in with
        ''' smtpLogin/smtpPassword when a login is given. attachments holds file paths (may be
        ''' Nothing). Failures are thrown.
        ''' </summary>
        Public Shared Sub SendEmailMessage(smtpServer As String, smtpPort As Integer, smtpLogin As String, smtpPassword As String,
                                           sender As String, displayName As String, receivers As List(Of String),
                                           subject As String, body As String, highPriority As Boolean, isBodyHtml As Boolean,
                                           attachments As List(Of String), enableSSL As Boolean)
            ' Both checks run before any message is built.
            If String.IsNullOrWhiteSpace(smtpServer) Then Throw New ArgumentException("No se recibió el servidor SMTP.")
            If receivers Is Nothing OrElse receivers.Count = 0 Then Throw New ArgumentException("No se recibieron destinatarios.")

            Using message As New MailMessage()
                ' MailAddress throws for a malformed sender address.
                message.From = New MailAddress(sender.Trim(), If(displayName, String.Empty))
                For Each receiver In receivers
                    ' Blank receivers are skipped. If all are blank, the message has no recipient
                    ' and Send throws.
                    If Not String.IsNullOrWhiteSpace(receiver) Then message.To.Add(receiver.Trim())
                Next
                message.Subject = subject
                message.Body = body
                message.IsBodyHtml = isBodyHtml
                ' The body is UTF-8 without a byte order mark.
                message.BodyEncoding = New Text.UTF8Encoding(False)
                message.SubjectEncoding = Text.Encoding.UTF8
                message.Priority = If(highPriority, MailPriority.High, MailPriority.Normal)
                If attachments IsNot Nothing Then
                    For Each filePath In attachments
                        ' Attachment opens the file, so a missing path throws here. Disposing the
                        ' message releases the files.
                        If Not String.IsNullOrWhiteSpace(filePath) Then message.Attachments.Add(New Attachment(filePath))
                    Next
                End If

                Using client As New SmtpClient(smtpServer.Trim(), smtpPort)
                    client.DeliveryMethod = SmtpDeliveryMethod.Network
                    client.EnableSsl = enableSSL
                    ' Credentials are set only when a login is given; otherwise the client keeps
                    ' its defaults.
                    If Not String.IsNullOrWhiteSpace(smtpLogin) Then
                        client.UseDefaultCredentials = False
                        client.Credentials = New NetworkCredential(smtpLogin.Trim(), smtpPassword)
                    End If
                    client.Send(message)
                End Using
            End Using
        End Sub

    End Class

End Namespace
