' Answers invoice cancellation requests and emails the people involved about them.
' ReponderSolicitudesCancelacion and ReponderSolicitudes take the requests from a DataTable or a
' list and call RespuestaCancelacion for each one. RespuestaCancelacion either calls the CFDI
' cancellation service or saves the new status locally, depending on the general configuration.
' Before each receiver's requests, the global CONFIG connection is switched to that receiver's
' project, using the RFC map that LoadXMLConfig reads and ChangeConfig99ConnectionByRFC applies.
' Progress and errors reach the caller only as StepCustom events on a CLS_BackgroundCallBack. The
' Notificar methods share one pattern (load configuration, check SMTP settings, build a recipient
' list, fill a stored template, send), and the GetPlantilla methods render the HTML tables those
' emails embed.
Imports DevExpress.XtraEditors
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.Global
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Text
Imports System.ComponentModel
Imports LORVAVEX.MINETRA.eFacturas.CFDI.Certification.Metadata.Serialization
Imports LORVAVEX.MINETRA.eFacturas.CFDI.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.eFacturas.CFDI.EntityObjects.Complementos.CancelaNET
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer.Reports.SQLQueries
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.Reports
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports System.Threading.Tasks
Imports System.Runtime.CompilerServices

Namespace BusinessLayer
    ''' <summary>
    ''' Besides LastConsultedUUIDs and CurrentDirectory, an instance holds only a data-access object
    ''' that is rebuilt on demand. The background loop creates a new instance after each connection
    ''' switch and uses it for that receiver's answers and for the group email.
    ''' </summary>
    Public Class CLS_Cancelacion_BAL

        ''' <summary>
        ''' Reassigned on every ReturnConsumedFoliosTotal call, so it never carries state from an
        ''' earlier call.
        ''' </summary>
        Private CancelacionDAL As CLS_Cancelacion_DAL

        Public Sub New()
            ' LoadXMLConfig reads and writes its CancelacionConfig XML in this folder. The file
            ' therefore sits beside the application binaries, not in the process working
            ' directory.
            CurrentDirectory = System.AppDomain.CurrentDomain.BaseDirectory
        End Sub


        ''' <summary>
        ''' Read by the two summary notifications, which only test whether it holds at least one
        ''' entry. That test picks the "new requests found" or the "no new requests" sentence;
        ''' Nothing and an empty list give the same result.
        ''' </summary>
        Public Property LastConsultedUUIDs As List(Of String)
        ''' <summary>
        ''' Set to the application base directory by the constructor; change it before calling
        ''' LoadXMLConfig to read or write the XML elsewhere.
        ''' </summary>
        Public Property CurrentDirectory As String

        Public Function NotificarErrorAdministradores(ByVal codError As String) As Boolean
            Try
                ' An empty code returns False before any configuration is loaded, so no email is
                ' attempted.
                If String.IsNullOrEmpty(codError) Then
                    Return False
                End If
                Dim config As CLS_EstuderConfigurationInfo = New CLS_CONFIG99().GetConfig
                If config Is Nothing Then Throw New Exception("No se ha cargado correctamente la configuración del sistema. Verifique su configuración [F5].")

                ' Visual Basic names ignore case, so CONFIG here is the local config just loaded,
                ' not a separate global. For one particular license serial a blank SMTP password
                ' is accepted. For every other serial, the server, a positive port, the login and
                ' the password are all required.
                If CONFIG.LicenseSerial = "XXXX-XXXX-XXXX-0000" Then
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) Then
                        config.SmtpPass = ""
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                Else
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse String.IsNullOrWhiteSpace(config.SmtpPass) Then
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                End If
                Dim destinatario As New List(Of String)

                For Each _Administrators As String In config.AdministratorEmail.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    If Not String.IsNullOrWhiteSpace(_Administrators) AndAlso LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.IsValidEmailAddress(_Administrators) Then
                        destinatario.Add(_Administrators)
                    End If
                Next
                ' Stops with an explicit message instead of handing SendEmailMessage an empty
                ' recipient list.
                If destinatario.Count <= 0 Then
                    Throw New Exception("No se han dado de alta correos de Administrador del sistema ni de CancelaNet.")
                End If

                Dim cls As New CLS_EmailTemplate
                Dim emailTemplate As CLS_EmailTemplateInfo = cls.GetEmailTemplate(EmailTemplateNames.PlantillaDeCorreoConDisenoConsulta)
                If emailTemplate Is Nothing Then
                    Throw New Exception(String.Format("No se encontró la plantilla de correo: {0}", EmailTemplateNames.PlantillaDeCorreoConDisenoConsulta))
                End If
                ' The subject and body are overwritten here. The template lookup above still has
                ' to succeed, because its sender and display name are used.
                emailTemplate.Subject = "INFOSAT: Error en consulta de solicitudes de cancelación."
                ' HTML body with @-prefixed placeholders that are filled below. A doubled quote is
                ' Visual Basic's escape for a quote character inside a string literal.
                emailTemplate.Body = "
                            <FONT face=Arial> 
                            <BR> 
                            <div style='background-color:#2D3E6E; color: white; font-weight: bold; font-size:34px;text-align:center'>@NombreEmpresa </div>
                            <body marginheight=""50"" marginwidth=""100"">
 	                        <br><br><br>
 	                        <p style='text-align:right;font-size:18px;'> @FechaCompleta @HoraCompleta </p>
 	                        <br><br><br>
 	                        <p style='text-align:left;font-size:18px'>Estimado @AdmProv, </p> 	                         
                            <p  style='text-align:left;font-size:18px'>@MSJError</p> 
                            <p  style='text-align:left;font-size:18px'><b>Código de error:</b><br /><i>@MSJCodError</i></p> 	                           
                            </body>"
                Dim _CompaniaBAL As New CLS_CompaniaBAL
                Dim DisplayProveedor = "Administrador"
                ' Each String.Replace is case-sensitive and replaces every occurrence. If
                ' GetCompaniaInfo returns Nothing, reading RazonSocial throws and the Catch
                ' rewraps the error. The date uses the current culture's long date format and the
                ' time its long time format.
                emailTemplate.Body = emailTemplate.Body.Replace("@NombreEmpresa", _CompaniaBAL.GetCompaniaInfo().RazonSocial)
                emailTemplate.Body = emailTemplate.Body.Replace("@FechaCompleta", FormatDateTime(Date.Now, DateFormat.LongDate))
                emailTemplate.Body = emailTemplate.Body.Replace("@AdmProv", DisplayProveedor)
                emailTemplate.Body = emailTemplate.Body.Replace("@HoraCompleta", Date.Now.ToLongTimeString())
                emailTemplate.Body = emailTemplate.Body.Replace("@MSJError", "Ocurrió un error durante la consulta de solicitudes pendientes de cancelación. Contacte a soporte técnico ")
                emailTemplate.Body = emailTemplate.Body.Replace("@MSJCodError", codError)

                If Not String.IsNullOrEmpty(emailTemplate.Body) Then
                    LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.SendEmailMessage(config.SmtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, destinatario, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
                    Return True
                Else

                    Return False
                End If
            Catch ex As Exception
                ' The original exception type and stack trace are lost; callers see only a plain
                ' Exception with the message text.
                Throw New Exception(String.Format("NotificarErrorResponsables: {0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Same flow as NotificarErrorAdministradores, with two differences. Recipients come from
        ''' the emailCancelanet argument instead of the configuration, and the body says the
        ''' cancellation-request process could not run, with no error code. A Nothing argument fails
        ''' at Split, and the Catch rewraps that error.
        ''' </summary>
        Public Function NotificarErrorResponsables(ByVal emailCancelanet As String) As Boolean
            Try
                Dim config As CLS_EstuderConfigurationInfo = New CLS_CONFIG99().GetConfig
                If config Is Nothing Then Throw New Exception("No se ha cargado correctamente la configuración del sistema. Verifique su configuración [F5].")

                If CONFIG.LicenseSerial = "XXXX-XXXX-XXXX-0000" Then
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) Then
                        config.SmtpPass = ""
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                Else
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse String.IsNullOrWhiteSpace(config.SmtpPass) Then
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                End If
                Dim destinatario As New List(Of String)

                For Each _Administrators As String In emailCancelanet.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    If Not String.IsNullOrWhiteSpace(_Administrators) AndAlso LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.IsValidEmailAddress(_Administrators) Then
                        destinatario.Add(_Administrators)
                    End If
                Next
                If destinatario.Count <= 0 Then
                    Throw New Exception("No se han dado de alta correos de Administrador del sistema ni de CancelaNet.")
                End If

                Dim cls As New CLS_EmailTemplate
                Dim emailTemplate As CLS_EmailTemplateInfo = cls.GetEmailTemplate(EmailTemplateNames.PlantillaDeCorreoConDisenoConsulta)
                If emailTemplate Is Nothing Then
                    Throw New Exception(String.Format("No se encontró la plantilla de correo: {0}", EmailTemplateNames.PlantillaDeCorreoConDisenoConsulta))
                End If
                emailTemplate.Subject = "INFOSAT: Revision de las solicitudes de cancelación."
                emailTemplate.Body = "
                            <FONT face=Arial> 
                            <BR> 
                            <div style='background-color:#2D3E6E; color: white; font-weight: bold; font-size:34px;text-align:center'>@NombreEmpresa </div>
                            <body marginheight=""50"" marginwidth=""100"">
 	                        <br><br><br>
 	                        <p style='text-align:right;font-size:18px;'> @FechaCompleta @HoraCompleta </p>
 	                        <br><br><br>
 	                        <p style='text-align:left;font-size:18px'>Estimado @AdmProv, </p> 	                         
                            <p  style='text-align:left;font-size:18px'>@MSJError</p> 	                           
                            </body>"
                Dim _CompaniaBAL As New CLS_CompaniaBAL
                ' @AdmProv is the greeting name; here it addresses the team responsible for
                ' cancellations.
                Dim DisplayProveedor = "Responsables de Cancelaciones"
                emailTemplate.Body = emailTemplate.Body.Replace("@NombreEmpresa", _CompaniaBAL.GetCompaniaInfo().RazonSocial)
                emailTemplate.Body = emailTemplate.Body.Replace("@FechaCompleta", FormatDateTime(Date.Now, DateFormat.LongDate))
                emailTemplate.Body = emailTemplate.Body.Replace("@AdmProv", DisplayProveedor)
                emailTemplate.Body = emailTemplate.Body.Replace("@HoraCompleta", Date.Now.ToLongTimeString())
                emailTemplate.Body = emailTemplate.Body.Replace("@MSJError", "No se pudo llevar a cabo el proceso de solicitudes de cancelación.")

                If Not String.IsNullOrEmpty(emailTemplate.Body) Then
                    LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.SendEmailMessage(config.SmtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, destinatario, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
                    Return True
                Else

                    Return False
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("NotificarErrorResponsables: {0}", ex.Message))
            End Try
        End Function
        Public Function NotificarResumenCancelacionResponsables(ByVal CancelacionInfo As String, ByVal dt As DataTable) As Boolean
            Try
                Dim config As CLS_EstuderConfigurationInfo = New CLS_CONFIG99().GetConfig
                If config Is Nothing Then Throw New Exception("No se ha cargado correctamente la configuración del sistema. Verifique su configuración [F5].")

                If CONFIG.LicenseSerial = "XXXX-XXXX-XXXX-0000" Then
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) Then
                        config.SmtpPass = ""
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                Else
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse String.IsNullOrWhiteSpace(config.SmtpPass) Then
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                End If

                Dim destinatario As New List(Of String)
                For Each _Administrators As String In CancelacionInfo.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    If Not String.IsNullOrWhiteSpace(_Administrators) AndAlso LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.IsValidEmailAddress(_Administrators) Then
                        destinatario.Add(_Administrators)
                    End If
                Next

                If destinatario.Count <= 0 Then Throw New Exception("No se ha configurado correctamente el correo del Administrador del sistema. Verifique su configuración [F5].")

                Dim cls As New CLS_EmailTemplate
                Dim emailTemplate As CLS_EmailTemplateInfo = cls.GetEmailTemplate(EmailTemplateNames.PlantillaDeCorreoConDisenoConsulta)
                If emailTemplate Is Nothing Then Throw New Exception(String.Format("No se encontró la plantilla de correo: {0}", EmailTemplateNames.PlantillaDeCorreoConDisenoConsulta))
                Dim _CompaniaBAL As New CLS_CompaniaBAL
                Dim DisplayProveedor As String
                Dim SolicitudCancelacion As String = String.Empty
                Dim SolicitudRechazo As String = String.Empty
                DisplayProveedor = "Responsables de Cancelaciones"

                If LastConsultedUUIDs IsNot Nothing AndAlso LastConsultedUUIDs.Count > 0 Then
                    SolicitudCancelacion = "Se encontraron nuevas solicitudes de cancelación"
                Else
                    SolicitudCancelacion = "No se encontraron nuevas solicitudes de cancelación."
                End If
                emailTemplate.Body = emailTemplate.Body.Replace("@NombreEmpresa", _CompaniaBAL.GetCompaniaInfo().RazonSocial)
                emailTemplate.Body = emailTemplate.Body.Replace("@FechaCompleta", FormatDateTime(Date.Now, DateFormat.LongDate))
                emailTemplate.Body = emailTemplate.Body.Replace("@AdmProv", DisplayProveedor)
                emailTemplate.Body = emailTemplate.Body.Replace("@HoraCompleta", Date.Now.ToLongTimeString())
                emailTemplate.Body = emailTemplate.Body.Replace("@MSJSolicitudesCancelacion", SolicitudCancelacion)
                ' GetPlantilla reads FechaEmision, Total, RFCEmisor, EmisorRazonSocial, UUID and
                ' EstatusCancelacion from every row of dt. A missing column or an unparseable
                ' status makes it throw, and then no email is sent.
                emailTemplate.Body = emailTemplate.Body.Replace("@Tabla", GetPlantilla(dt))

                If Not String.IsNullOrEmpty(emailTemplate.Body) Then
                    LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.SendEmailMessage(config.SmtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, destinatario, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
                    Return True
                Else

                    Return False
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("NotificarAdministrador: {0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Administrator version of NotificarResumenCancelacionResponsables. The placeholder
        ''' filling and the table are the same, but recipients come from the configured
        ''' AdministratorEmail and the greeting names the administrator.
        ''' </summary>
        Public Function NotificarResumenCancelacionAdministrador(ByVal dt As DataTable) As Boolean
            Try
                Dim config As CLS_EstuderConfigurationInfo = New CLS_CONFIG99().GetConfig
                If config Is Nothing Then Throw New Exception("No se ha cargado correctamente la configuración del sistema. Verifique su configuración [F5].")

                If CONFIG.LicenseSerial = "XXXX-XXXX-XXXX-0000" Then
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) Then
                        config.SmtpPass = ""
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                Else
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse String.IsNullOrWhiteSpace(config.SmtpPass) Then
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                End If
                Dim destinatario As New List(Of String)

                For Each _Administrators As String In config.AdministratorEmail.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    If Not String.IsNullOrWhiteSpace(_Administrators) AndAlso LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.IsValidEmailAddress(_Administrators) Then
                        destinatario.Add(_Administrators)
                    End If
                Next
                If destinatario.Count <= 0 Then
                    Throw New Exception("No se ha configurado correctamente el correo del Administrador del sistema. Verifique su configuración [F5].")
                End If

                Dim cls As New CLS_EmailTemplate
                Dim emailTemplate As CLS_EmailTemplateInfo = cls.GetEmailTemplate(EmailTemplateNames.PlantillaDeCorreoConDisenoConsulta)
                If emailTemplate Is Nothing Then
                    Throw New Exception(String.Format("No se encontró la plantilla de correo: {0}", EmailTemplateNames.PlantillaDeCorreoConDisenoConsulta))
                End If
                Dim _CompaniaBAL As New CLS_CompaniaBAL
                Dim DisplayProveedor As String
                Dim SolicitudCancelacion As String = String.Empty
                Dim SolicitudRechazo As String = String.Empty
                DisplayProveedor = "Administrador"

                If LastConsultedUUIDs IsNot Nothing AndAlso LastConsultedUUIDs.Count > 0 Then
                    SolicitudCancelacion = "Se encontraron nuevas solicitudes de cancelación"
                Else
                    SolicitudCancelacion = "No se encontraron nuevas solicitudes de cancelación."
                End If
                emailTemplate.Body = emailTemplate.Body.Replace("@NombreEmpresa", _CompaniaBAL.GetCompaniaInfo().RazonSocial)
                emailTemplate.Body = emailTemplate.Body.Replace("@FechaCompleta", FormatDateTime(Date.Now, DateFormat.LongDate))
                emailTemplate.Body = emailTemplate.Body.Replace("@AdmProv", DisplayProveedor)
                emailTemplate.Body = emailTemplate.Body.Replace("@HoraCompleta", Date.Now.ToLongTimeString())
                emailTemplate.Body = emailTemplate.Body.Replace("@MSJSolicitudesCancelacion", SolicitudCancelacion)
                emailTemplate.Body = emailTemplate.Body.Replace("@Tabla", GetPlantilla(dt))

                If Not String.IsNullOrEmpty(emailTemplate.Body) Then
                    LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.SendEmailMessage(config.SmtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, destinatario, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
                    Return True
                Else

                    Return False
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("NotificarAdministrador: {0}", ex.Message))
            End Try
        End Function
        Public Function NotificarRespuestaAProveedor(ByVal CancelacionInfo As CLS_FacturasCancelacion_Info, ByVal IsDecline As Boolean, ByVal Comments As String) As Boolean
            Try
                If CancelacionInfo Is Nothing Then
                    Throw New Exception("No se ha recibido el resultado de la ejecución del proceso.")
                End If
                Dim config As CLS_EstuderConfigurationInfo = New CLS_CONFIG99().GetConfig
                If config Is Nothing Then Throw New Exception("No se ha cargado correctamente la configuración del sistema. Verifique su configuración [F5].")

                If CONFIG.LicenseSerial = "XXXX-XXXX-XXXX-0000" Then
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) Then
                        config.SmtpPass = ""
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                Else
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse String.IsNullOrWhiteSpace(config.SmtpPass) Then
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                End If

                Dim destinatario As New List(Of String)
                ' EmailEmisor must not be Nothing; Split would throw, and the Catch rewraps the
                ' error.
                For Each _Proveedor As String In CancelacionInfo.EmailEmisor.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    If Not String.IsNullOrWhiteSpace(_Proveedor) AndAlso LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.IsValidEmailAddress(_Proveedor) Then
                        destinatario.Add(_Proveedor)
                    End If
                Next

                If destinatario.Count <= 0 Then Throw New Exception("No se ha recibido el correo del proveedor.")

                ' IsDecline True selects the plain rejection template and False the acceptance
                ' one. The stored subject and body are kept, and only their placeholders change.
                Dim emailTemplate As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(If(IsDecline, EmailTemplateNames.RechazarCancelacionDeProveedor, EmailTemplateNames.AceptarCancelacionDeProveedor))
                If emailTemplate Is Nothing Then Throw New Exception(String.Format("No se encontró la plantilla de correo: {0}", If(IsDecline, EmailTemplateNames.RechazarCancelacionDeProveedor, EmailTemplateNames.AceptarCancelacionDeProveedor)))
                emailTemplate.Body = emailTemplate.Body.Replace("@UUID", CancelacionInfo.UUID)
                emailTemplate.Body = emailTemplate.Body.Replace("@RFCEMISOR", CancelacionInfo.RFCEmisor)
                emailTemplate.Body = emailTemplate.Body.Replace("@RFCRECEPTOR", CancelacionInfo.RFCReceptor)
                ' CType formats the emission date with the current culture. The "C" format applies
                ' the culture's currency format, so 1234.5 becomes "$1,234.50" under the US
                ' culture.
                emailTemplate.Body = emailTemplate.Body.Replace("@FECHAEMISION", CType(CancelacionInfo.FechaEmision, String))
                emailTemplate.Body = emailTemplate.Body.Replace("@TOTAL", CancelacionInfo.Total.ToString("C"))
                ' FechaCancelacion is nullable, and reading Value when it has none throws
                ' InvalidOperationException. RespuestaCancelacion sets this date only on its
                ' non-production path.
                emailTemplate.Body = emailTemplate.Body.Replace("@FECHACANCELACION", CType(CancelacionInfo.FechaCancelacion.Value, String))
                emailTemplate.Body = emailTemplate.Body.Replace("@COMENTARIOS", Comments)
                ' Only @RFCRECEPTOR is substituted in the subject; any other placeholder there is
                ' sent as written.
                emailTemplate.Subject = emailTemplate.Subject.Replace("@RFCRECEPTOR", CancelacionInfo.RFCReceptor)

                LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.SendEmailMessage(config.SmtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, destinatario, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
                Return True
            Catch ex As Exception
                Throw New Exception(String.Format("NotificarAdministrador: {0}", ex.Message))
            End Try
        End Function
        Public Function NotificarRespuestaAProveedorPlantilla(ByVal CancelacionInfo As CLS_FacturasCancelacion_Info, ByVal IsDecline As Boolean, ByVal Comments As String) As Boolean
            Try
                Dim DisplayProveedor As String = "Proveedor"
                If CancelacionInfo Is Nothing Then
                    Throw New Exception("No se ha recibido el resultado de la ejecución del proceso.")
                End If
                Dim config As CLS_EstuderConfigurationInfo = New CLS_CONFIG99().GetConfig
                If config Is Nothing Then Throw New Exception("No se ha cargado correctamente la configuración del sistema. Verifique su configuración [F5].")

                If CONFIG.LicenseSerial = "XXXX-XXXX-XXXX-0000" Then
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) Then
                        config.SmtpPass = ""
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                Else
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse String.IsNullOrWhiteSpace(config.SmtpPass) Then
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                End If

                Dim destinatario As New List(Of String)
                For Each _Proveedor As String In CancelacionInfo.EmailEmisor.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                    If Not String.IsNullOrWhiteSpace(_Proveedor) AndAlso LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.IsValidEmailAddress(_Proveedor) Then
                        destinatario.Add(_Proveedor)
                    End If
                Next

                If destinatario.Count <= 0 Then Throw New Exception("No se ha recibido el correo del proveedor.")

                Dim emailTemplate As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(If(IsDecline, EmailTemplateNames.PlantillaDeCorreoConDiseñoRechazo, EmailTemplateNames.PlantillaDeCorreoConDiseñoAceptacion))
                If emailTemplate Is Nothing Then Throw New Exception(String.Format("No se encontró la plantilla de correo: {0}", If(IsDecline, EmailTemplateNames.RechazarCancelacionDeProveedor, EmailTemplateNames.AceptarCancelacionDeProveedor)))

                Dim cls As New CLS_CompaniaBAL
                emailTemplate.Body = emailTemplate.Body.Replace("@NombreEmpresa", cls.GetCompaniaInfo().RazonSocial)
                emailTemplate.Body = emailTemplate.Body.Replace("@FechaCompleta", FormatDateTime(Date.Now, DateFormat.LongDate))
                emailTemplate.Body = emailTemplate.Body.Replace("@AdmProv", DisplayProveedor)
                emailTemplate.Body = emailTemplate.Body.Replace("@HoraCompleta", Date.Now.ToLongTimeString())
                ' The table's last column is stamped with today's date, so it shows when the email
                ' was built, not a stored value.
                emailTemplate.Body = emailTemplate.Body.Replace("@Tabla", GetPlantillaCancelacion(CancelacionInfo))
                emailTemplate.Body = emailTemplate.Body.Replace("@TextoComentario", Comments)

                LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.SendEmailMessage(config.SmtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, destinatario, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
                Return True
            Catch ex As Exception
                Throw New Exception(String.Format("NotificarAdministrador: {0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Sends one combined email for a batch of answered requests.
        ''' ReponderSolicitudesCancelacion calls it with all successful requests of one issuer RFC.
        ''' Aceptar True selects the styled acceptance template and False the rejection one. The
        ''' recipient list merges the issuer addresses of every request and drops duplicates by
        ''' exact, case-sensitive text.
        ''' </summary>
        Public Function NotificarRespuestaMultipleAProveedorPlantilla(ByVal CancelacionesInfo As List(Of CLS_FacturasCancelacion_Info), ByVal Aceptar As Boolean) As Boolean
            Try
                Dim DisplayProveedor As String = "Proveedor"
                If CancelacionesInfo Is Nothing OrElse CancelacionesInfo.Count <= 0 Then
                    Throw New Exception("No se ha recibido el resultado de la ejecución del proceso.")
                End If
                Dim config As CLS_EstuderConfigurationInfo = New CLS_CONFIG99().GetConfig
                If config Is Nothing Then Throw New Exception("No se ha cargado correctamente la configuración del sistema. Verifique su configuración [F5].")

                If CONFIG.LicenseSerial = "XXXX-XXXX-XXXX-0000" Then
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) Then
                        config.SmtpPass = ""
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                Else
                    If String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse String.IsNullOrWhiteSpace(config.SmtpPass) Then
                        Throw New Exception("No se ha configurado correctamente el protocolo para el envío de correos (SMTP). Verifique su configuración [F5].")
                    End If
                End If

                Dim emailTemplate As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(If(Not Aceptar, EmailTemplateNames.PlantillaDeCorreoConDiseñoRechazo, EmailTemplateNames.PlantillaDeCorreoConDiseñoAceptacion))
                If emailTemplate Is Nothing Then Throw New Exception(String.Format("No se encontró la plantilla de correo: {0}", If(Not Aceptar, EmailTemplateNames.RechazarCancelacionDeProveedor, EmailTemplateNames.AceptarCancelacionDeProveedor)))
                Dim _CompaniaBAL As New CLS_CompaniaBAL
                ' The table is built once, before the loop, from the whole list, so every
                ' recipient gets every row of the batch, each with its motive.
                Dim Tabla As String = GetPlantillaCancelacion(CancelacionesInfo)

                Dim destinatarios As New List(Of String)
                For Each _Proveedor As CLS_FacturasCancelacion_Info In CancelacionesInfo
                    For Each correo As String In _Proveedor.EmailEmisor.Split(New String() {";"}, StringSplitOptions.RemoveEmptyEntries)
                        If Not String.IsNullOrWhiteSpace(correo) AndAlso LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.IsValidEmailAddress(correo) AndAlso
                        Not destinatarios.Exists(Function(x) x = correo) Then
                            destinatarios.Add(correo)
                        End If
                    Next

                    ' These replacements run on every pass of the loop. After the first pass the
                    ' placeholders are gone, so later passes leave the body unchanged.
                    emailTemplate.Body = emailTemplate.Body.Replace("@NombreEmpresa", _CompaniaBAL.GetCompaniaInfo().RazonSocial)
                    emailTemplate.Body = emailTemplate.Body.Replace("@FechaCompleta", FormatDateTime(Date.Now, DateFormat.LongDate))
                    emailTemplate.Body = emailTemplate.Body.Replace("@AdmProv", DisplayProveedor)

                Next
                emailTemplate.Body = emailTemplate.Body.Replace("@HoraCompleta", Date.Now.ToLongTimeString())
                emailTemplate.Body = emailTemplate.Body.Replace("@Tabla", Tabla)
                emailTemplate.Body = emailTemplate.Body.Replace("@TextoComentario", "Solicitudes Respondidas correctamente")

                LORVAVEX.PROCNASA.BusinessLayer.CLS_Email.SendEmailMessage(config.SmtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, destinatarios, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
                Return True
            Catch ex As Exception
                Throw New Exception(String.Format("NotificarAdministrador: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Renders dt as an HTML table: one header row, then one row per DataRow with issuer RFC,
        ''' issuer name, UUID, amount, emission date and cancellation status.
        ''' ConfiguracionTablaComprobantes defines a schema that has every column read here. Any
        ''' failure is rethrown with the prefix "GetPlantilla:".
        ''' </summary>
        Public Function GetPlantilla(ByVal dt As DataTable) As String
            Try
                Dim PlantillaHTML As New StringBuilder
                Dim Fecha As Date = Nothing
                Dim FechaEmision As String
                Dim TotalMonto As Double
                PlantillaHTML.AppendLine("<center><table width='1582' border='1' style='font-size:18px; font-family:arial ;color: black; text-align:center'>")
                PlantillaHTML.AppendLine("  <tr  bgcolor='#2D3E6E'>")
                PlantillaHTML.AppendLine("    <td width='145' style='color: #fff' ><b >RFC Emisor</b></td>")
                PlantillaHTML.AppendLine("    <td width='187' style='color: #fff' ><b >Razon Social</b></td>")
                PlantillaHTML.AppendLine("    <td width='153' style='color: #fff' ><b >UUID</b></td>")
                PlantillaHTML.AppendLine("    <td width='46' style='color: #fff' ><b >Monto</b></td>")
                PlantillaHTML.AppendLine("    <td width='192' style='color: #fff' ><b >Fecha Timbrado</b></td>")
                PlantillaHTML.AppendLine("    <td width='192' style='color: #fff'><b ><p>Estatus de Cancelacion</b></p></td>")
                PlantillaHTML.AppendLine("  </tr>")

                ' A Nothing dt throws here. An empty table yields only the header row.
                For Each row As DataRow In dt.Rows
                    If String.IsNullOrWhiteSpace(row("FechaEmision").ToString()) Then
                        FechaEmision = ""
                    Else
                        ' Assigning the cell text to a Date relies on implicit conversion with the
                        ' current culture, and text the culture cannot parse throws and aborts the
                        ' whole table. A DBNull cell gives an empty string, which the check above
                        ' already catches.
                        Fecha = row("FechaEmision").ToString()
                        FechaEmision = Fecha.ToShortDateString.ToString
                    End If
                    PlantillaHTML.AppendLine("  <tr>")
                    ' CDbl cannot convert a DBNull, so every row needs an amount. ToString("C")
                    ' then applies the current culture's currency format.
                    TotalMonto = CDbl(row("Total"))
                    PlantillaHTML.AppendLine(String.Format("    <td style='font-size:16px; font-family:arial ' width='145'>{0}</td>", row("RFCEmisor").ToString()))
                    PlantillaHTML.AppendLine(String.Format("    <td style='font-size:16px; font-family:arial ' width='187'>{0}</td>", row("EmisorRazonSocial").ToString()))
                    PlantillaHTML.AppendLine(String.Format("    <td style='font-size:16px; font-family:arial ' width='153'>{0}</td>", row("UUID").ToString()))
                    PlantillaHTML.AppendLine(String.Format("    <td style='font-size:16px; font-family:arial ' width='46'>{0}</td>", TotalMonto.ToString("C")))
                    PlantillaHTML.AppendLine(String.Format("    <td style='font-size:16px; font-family:arial ' width='192'><p>{0}</p></td>", FechaEmision))

                    ' The status text is parsed ignoring case, so "enproceso" and "EnProceso" both
                    ' become EnProceso and print as "En Proceso". Enum.Parse also accepts numeric
                    ' text. An unknown name throws ArgumentException.
                    PlantillaHTML.AppendLine(String.Format("    <td style='font-size:16px; font-family:arial ' width='192'>Comentario: {0}</td>", GetEstatusCancelacion(DirectCast([Enum].Parse(GetType(CLS_ComprobanteInfo.eEstatusCancelacion), row("EstatusCancelacion").ToString(), True), CLS_ComprobanteInfo.eEstatusCancelacion))))
                    PlantillaHTML.AppendLine("  </tr>")
                Next
                PlantillaHTML.AppendLine("</table>")
                PlantillaHTML.AppendLine("</center>")
                Return PlantillaHTML.ToString
            Catch ex As Exception
                Throw New Exception(String.Format("GetPlantilla: {0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Maps each status to the Spanish label used in emails; Ninguno shows as "Vigente". Being
        ''' Shared, it needs no instance. A value outside the listed cases returns an empty string
        ''' instead of throwing.
        ''' </summary>
        Public Shared Function GetEstatusCancelacion(ByVal EstatusCancelacion As CLS_ComprobanteInfo.eEstatusCancelacion) As String

            Select Case EstatusCancelacion
                Case CLS_ComprobanteInfo.eEstatusCancelacion.Ninguno
                    Return "Vigente"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado
                    Return "Cancelado"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoSinAceptacion
                    Return "Cancelado Sin Aceptación"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoConAceptacion
                    Return "Cancelado Con Aceptación"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion
                    Return "Aceptación Cancelación"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.PlazoVencido
                    Return "Plazo Vencido"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso
                    Return "En Proceso"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudRechazada
                    Return "Solicitud Rechazada"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.RechazoCancelacion
                    Return "Rechazo Cancelación"
                Case Else
                    Return String.Empty
            End Select
        End Function
        ''' <summary>
        ''' Builds a one-row table for a single answered request: UUID, receiver RFC, receiver name,
        ''' emission date, amount, and today's short date under "Fecha Rechazo". ReceptorRazonSocial
        ''' must not be Nothing, because ToString on it throws and the error is rethrown with the
        ''' prefix "GetPlantillaCancelacion:".
        ''' </summary>
        Public Function GetPlantillaCancelacion(ByVal CancelacionInfo As CLS_FacturasCancelacion_Info) As String
            Try
                Dim Fecha As String
                ' Date.Compare with Nothing tests for the default date, January 1 of year 1, so an
                ' unset emission date prints as an empty cell. Or evaluates both operands.
                If Date.Compare(Nothing, CancelacionInfo.FechaEmision) = 0 Or String.IsNullOrWhiteSpace(CancelacionInfo.FechaEmision) Then
                    Fecha = String.Empty
                Else
                    Fecha = CancelacionInfo.FechaEmision.ToShortDateString.ToString
                End If
                Dim PlantillaHTML As New StringBuilder
                PlantillaHTML.AppendLine("<center><table width='1582' border='1' style='font-size:18px; font-family:arial ;color: black; text-align:center'>")
                PlantillaHTML.AppendLine("  <tr bgcolor='#2D3E6E'>")
                PlantillaHTML.AppendLine("    <td  width='145'style=""color:white""><b>Folio Fiscal</b></td>")
                PlantillaHTML.AppendLine("    <td  width='187'style=""color:white""><b>RFC Receptor</b></td>")
                PlantillaHTML.AppendLine("    <td  width='153'style=""color:white""><b>Razon Social Receptor</b></td>")
                PlantillaHTML.AppendLine("    <td  width='192'style=""color:white""><b>Fecha Timbrado</b></td>")
                PlantillaHTML.AppendLine("    <td  width='46'style=""color:white""><b>Monto</b></td>")
                PlantillaHTML.AppendLine("    <td  width='192'style=""color:white""><b><p>Fecha Rechazo</b></p></td>")
                PlantillaHTML.AppendLine("  </tr>")
                PlantillaHTML.AppendLine("  <tr>")
                PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='145'>{0}</td>", CancelacionInfo.UUID.ToString()))
                PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='187'>{0}</td>", CancelacionInfo.RFCReceptor))
                PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='153'>{0}</td>", CancelacionInfo.ReceptorRazonSocial.ToString()))
                PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='192'>{0}</td>", Fecha))
                PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='46'>{0}</td>", CancelacionInfo.Total.ToString("C")))
                PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='192'>{0}</td>", Date.Now.ToShortDateString.ToString))
                PlantillaHTML.AppendLine("  </tr>")
                PlantillaHTML.AppendLine("</table>")
                PlantillaHTML.AppendLine("</center>")
                Return PlantillaHTML.ToString
            Catch ex As Exception
                Throw New Exception(String.Format("GetPlantillaCancelacion: {0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Batch version for combined emails. The last header reads "Fecha de Respuesta" and shows
        ''' today's long date. Each request adds a second highlighted row spanning all six columns
        ''' with its MotivoCancelacion. An empty list yields a table with only the header row.
        ''' </summary>
        Public Function GetPlantillaCancelacion(ByVal CancelacionesInfo As List(Of CLS_FacturasCancelacion_Info)) As String
            Try
                Dim PlantillaHTML As New StringBuilder
                PlantillaHTML.AppendLine("<center><table width='1582' border='1' style='font-size:18px; font-family:arial ;color: black; text-align:center'>")
                PlantillaHTML.AppendLine("  <tr bgcolor='#2D3E6E'>")
                PlantillaHTML.AppendLine("    <td  width='145'style=""color:white""><b>Folio Fiscal</b></td>")
                PlantillaHTML.AppendLine("    <td  width='187'style=""color:white""><b>RFC Receptor</b></td>")
                PlantillaHTML.AppendLine("    <td  width='153'style=""color:white""><b>Razon Social Receptor</b></td>")
                PlantillaHTML.AppendLine("    <td  width='192'style=""color:white""><b>Fecha Timbrado</b></td>")
                PlantillaHTML.AppendLine("    <td  width='46'style=""color:white""><b>Monto</b></td>")
                PlantillaHTML.AppendLine("    <td  width='192'style=""color:white""><b><p>Fecha de Respuesta</b></p></td>")
                PlantillaHTML.AppendLine("  </tr>")
                For Each _Cancelacion As CLS_FacturasCancelacion_Info In CancelacionesInfo
                    Dim Fecha As String
                    If Date.Compare(Nothing, _Cancelacion.FechaEmision) = 0 Or String.IsNullOrWhiteSpace(_Cancelacion.FechaEmision) Then
                        Fecha = String.Empty
                    Else
                        Fecha = _Cancelacion.FechaEmision.ToShortDateString.ToString
                    End If

                    PlantillaHTML.AppendLine("  <tr>")
                    PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='145'>{0}</td>", _Cancelacion.UUID.ToString()))
                    PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='187'>{0}</td>", _Cancelacion.RFCReceptor))
                    PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='153'>{0}</td>", _Cancelacion.ReceptorRazonSocial.ToString()))
                    PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='192'>{0}</td>", Fecha))
                    PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='46'>{0}</td>", _Cancelacion.Total.ToString("C")))
                    PlantillaHTML.AppendLine(String.Format("    <td style=' font-size:16px;font-family:arial ' width='192'>{0}</td>", Date.Now.ToLongDateString.ToString))
                    PlantillaHTML.AppendLine("  </tr>")
                    PlantillaHTML.AppendLine("  <tr style='background-color:#FAF0A0;  font-weight: bold; font-size: 18px; border: 1px solid #E8C424 ; border-radius: 0px;text-align:left;' >")
                    PlantillaHTML.AppendLine(String.Format("    <td style='font-size:16px;font-family:arial ' width='145' colspan='6'>Motivo de Cancelación: {0}</td>", _Cancelacion.MotivoCancelacion))
                    PlantillaHTML.AppendLine("  </tr>")
                Next
                PlantillaHTML.AppendLine("</table>")
                PlantillaHTML.AppendLine("</center>")
                Return PlantillaHTML.ToString
            Catch ex As Exception
                Throw New Exception(String.Format("GetPlantillaCancelacion: {0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Creates the empty table shape that ReponderSolicitudesCancelacion reads. NUM_DOC is
        ''' Integer, FechaSolicitud and FechaEmision are Date, and Total is Decimal. Columns.Add
        ''' without a type makes the rest String columns. The methods here never read the Mensaje
        ''' column.
        ''' </summary>
        Public Function ConfiguracionTablaComprobantes() As DataTable
            Try
                Dim Configuracion As New DataTable
                Configuracion.Columns.Add("NUM_DOC", GetType(Integer))
                Configuracion.Columns.Add("RFCEmisor")
                Configuracion.Columns.Add("RFCReceptor")
                Configuracion.Columns.Add("UUID")
                Configuracion.Columns.Add("FechaSolicitud", GetType(Date))
                Configuracion.Columns.Add("EmisorRazonSocial")
                Configuracion.Columns.Add("ReceptorRazonSocial")
                Configuracion.Columns.Add("FechaEmision", GetType(Date))
                Configuracion.Columns.Add("Total", GetType(Decimal))
                Configuracion.Columns.Add("EstatusCancelacion")
                Configuracion.Columns.Add("EmailEmisor")
                Configuracion.Columns.Add("CorreoInterno")
                Configuracion.Columns.Add("MotivoCancelacion")
                Configuracion.Columns.Add("Mensaje")
                Return Configuracion
            Catch ex As Exception
                Throw New Exception(String.Format("ConfiguracionTablaComprobantes: {0}", ex.Message))
            End Try
        End Function
        ''' <summary>
        ''' Looks up the stored cancellation record for each UUID through
        ''' CLS_FacturasCancelacion_BAL. Input order is kept, and UUIDs that return Nothing or an Id
        ''' of zero or less are skipped. A Nothing or empty input returns Nothing, not an empty
        ''' list.
        ''' </summary>
        Public Function GetSolicitudes(ByVal UUIDs As List(Of String)) As List(Of CLS_FacturasCancelacion_Info)
            Try
                If UUIDs IsNot Nothing AndAlso UUIDs.Count > 0 Then
                    Dim _Solicitudes As New List(Of CLS_FacturasCancelacion_Info)
                    Dim FacturasCancelacionBAL As New CLS_FacturasCancelacion_BAL
                    For Each _UUID As String In UUIDs
                        Dim SolicitudInfo As CLS_FacturasCancelacion_Info
                        SolicitudInfo = FacturasCancelacionBAL.GetCancelacionInfo(_UUID)
                        If SolicitudInfo IsNot Nothing AndAlso SolicitudInfo.Id > 0 Then
                            _Solicitudes.Add(SolicitudInfo)
                        End If
                    Next
                    Return _Solicitudes
                End If
                Return Nothing
            Catch ex As Exception
                Throw New Exception(String.Format("GetSolicitudes: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Proyectos [Folios de Cancelación] que quedan libres (los timbres seteados - los consumidos).
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnConsumedFoliosTotal() As Double
            Try
                ' A new data-access object is created on every call, so the count is read fresh
                ' each time. ReponderSolicitudesCancelacion treats the result as the number of
                ' cancellation folios still available and compares it with its row count.
                CancelacionDAL = New CLS_Cancelacion_DAL
                Return CancelacionDAL.ReturnConsumedFoliosTotal_DAL()
            Catch ex As Exception
                Throw New Exception(String.Format("ReturnConsumedFoliosTotal: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Responde en Background las solicitudes de cancelación pendientes.
        ''' </summary>
        ''' <param name="CallBack"></param>
        ''' <remarks></remarks>
        Public Sub ReponderSolicitudesCancelacion(ByRef CallBack As CLS_BackgroundCallBack, ByRef dt As DataTable, ByVal AceptacionSolicitudes As Boolean)
            Try
                ' The callback first receives BEGIN, then SHOWLOADING and SETMESSAGE steps for
                ' each request, then FINISHED or ERROR. The Finally block always sends CLOSE, even
                ' after an early throw such as the folio check. dt must follow the
                ' ConfiguracionTablaComprobantes schema.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "BEGIN"})
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING", .MssgGral = "Por favor, espere un momento...", .MssgDet = "Respondiendo solicitudes"})

                Dim FoliosCancelacionDisponibles As Double = ReturnConsumedFoliosTotal()
                ' Example: 3 folios left and 5 selected rows stops the run before any request is
                ' answered and asks the user to select 3. With 5 or more folios the run proceeds.
                ' Zero or fewer folios stops with the no-folios message.
                If FoliosCancelacionDisponibles <= 0 Then Throw New Exception("No quedan folios disponibles.")
                If FoliosCancelacionDisponibles < dt.Rows.Count Then Throw New Exception(String.Format("Quedan {0} Folios disponibles. Consulte sus folios o seleccione {1} comprobantes para continuar ", FoliosCancelacionDisponibles, FoliosCancelacionDisponibles))

                Dim Proyecto As String = String.Empty

                ' Loaded once for the whole run; it supplies the RFC-to-project map used for every
                ' connection switch below.
                Dim CancelacionConfigInfo As CLS_CancelacionConfig_Info = LoadXMLConfig()

                ' Grouping by issuer RFC lets each supplier get one combined email for all of its
                ' answered requests. row.Field(Of String) throws if RFCEmisor is not a string
                ' column.
                Dim dtgroup = dt.AsEnumerable().GroupBy(Function(row) row.Field(Of String)("RFCEmisor"))

                Dim progressCounter As Integer = 0
                Dim ExistenErrores As Boolean = False
                For Each g As IGrouping(Of String, DataRow) In dtgroup
                    Dim Solicitudes As New List(Of CLS_FacturasCancelacion_Info)
                    ' A new instance is created per group and replaced at each connection switch;
                    ' the last one used sends the group's email.
                    Dim CancelacionBAL As New CLS_Cancelacion_BAL
                    ' Returns the rows whose RFCEmisor equals the group key, the same rows the
                    ' group holds.
                    For Each row As DataRow In dt.Select(String.Format("{0} = '{1}' ", "RFCEmisor", g.Key))
                        Try
                            Dim DataBase As String
                            DataBase = Convert.ToString(row("RFCReceptor"))
                            ' Proyecto remembers which receiver RFC's connection is active and
                            ' keeps its value across groups. The global connection is switched
                            ' only when a row's receiver differs from the previous row's. Example:
                            ' receivers A, A, B switch twice, once for A and once for B.
                            If DataBase <> Proyecto Then
                                ' A receiver RFC missing from the XML map throws. The per-row
                                ' Catch reports it, and the loop moves on to the next row.
                                ChangeConfig99ConnectionByRFC(DataBase, CancelacionConfigInfo)
                                CancelacionBAL = New CLS_Cancelacion_BAL
                                Proyecto = DataBase
                            End If
                            Dim CancelacionInfo As New CLS_FacturasCancelacion_Info
                            ' Each cell is copied into a new request object; any conversion
                            ' failure is caught per row and reported as a failed request.
                            CancelacionInfo.Id = row("NUM_DOC")
                            CancelacionInfo.RFCEmisor = row("RFCEmisor")
                            CancelacionInfo.RFCReceptor = row("RFCReceptor")
                            CancelacionInfo.UUID = row("UUID")
                            CancelacionInfo.FechaSolicitud = row("FechaSolicitud")
                            CancelacionInfo.EmisorRazonSocial = row("EmisorRazonSocial")
                            CancelacionInfo.ReceptorRazonSocial = row("ReceptorRazonSocial")
                            CancelacionInfo.FechaEmision = row("FechaEmision")
                            CancelacionInfo.Total = row("Total")
                            ' The status is parsed ignoring case. RespuestaCancelacion answers
                            ' only requests whose status is EnProceso.
                            CancelacionInfo.EstatusCancelacion = [Enum].Parse(GetType(CLS_ComprobanteInfo.eEstatusCancelacion), row("EstatusCancelacion"), 1)
                            CancelacionInfo.EmailEmisor = row("EmailEmisor")
                            CancelacionInfo.MotivoCancelacion = Convert.ToString(row("MotivoCancelacion"))
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING", .MssgGral = "Respondiendo Solicitud...", .MssgDet = CancelacionInfo.UUID})
                            ' EnviarCorreo is False, so no per-request email goes out; successful
                            ' requests are announced together after the group. The CorreoInterno
                            ' address is passed in and added to the request's recipients.
                            Dim MensajeError As String = CancelacionBAL.RespuestaCancelacion(CallBack, CancelacionInfo, AceptacionSolicitudes, CLS_FacturasCancelacion_Info.eTipoCancelacion.Pendiente, row("CorreoInterno"), False)
                            ' Nothing or an empty message counts as success. By now the request
                            ' object's EmailEmisor has been widened, and the combined email is
                            ' sent to that list.
                            If String.IsNullOrWhiteSpace(MensajeError) Then
                                Solicitudes.Add(CancelacionInfo)
                            Else
                                ExistenErrores = True
                            End If
                            'Modificar Correo de Proveedor
                            ModificarCorreoProveedor(CallBack, CancelacionInfo.RFCEmisor, row("EmailEmisor"))
                            ' IntValue is the row's zero-based position in processing order across
                            ' the whole run. Because rows are grouped, that order can differ from
                            ' dt's order. Example: rows for issuers E1, E2, E1 get positions 0, 2,
                            ' 1.
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SETMESSAGE", .MssgGral = IIf(String.IsNullOrWhiteSpace(MensajeError), "Respuesta enviada correctamente", MensajeError), .MssgDet = CancelacionInfo.UUID, .StrValue = CancelacionInfo.EstatusCancelacion.ToString(), .IntValue = progressCounter})
                        Catch ex As Exception
                            Dim estatuscancelacion As Object = row("EstatusCancelacion")
                            ' Reports the failure with values read straight from the row, because
                            ' CancelacionInfo may be only partly filled.
                            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SETMESSAGE", .MssgGral = String.Format("Ocurrio un error al momento de responder la solicitud: {0}", ex.Message), .MssgDet = row("UUID"), .StrValue = row("EstatusCancelacion"), .IntValue = progressCounter})
                        End Try
                        ' Incremented after both success and failure, so every processed row gets
                        ' its own position.
                        progressCounter += 1
                    Next
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING", .MssgGral = "Por favor, espere un momento", .MssgDet = "Enviando Notificación por correo..."})
                    ' A group where every row failed sends no email. An exception from the
                    ' notification is not caught inside the group: it reaches the outer Catch,
                    ' which fires ERROR, and the remaining groups are not answered.
                    If Solicitudes.Count > 0 Then
                        CancelacionBAL.NotificarRespuestaMultipleAProveedorPlantilla(Solicitudes, AceptacionSolicitudes)
                    End If
                    Solicitudes = New List(Of CLS_FacturasCancelacion_Info)
                Next
                Dim _FinalMessage As String = "Proceso finalizado"
                If Not ExistenErrores Then
                    _FinalMessage = "Proceso finalizado correctamente"
                End If
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .MssgGral = _FinalMessage})
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = String.Format("ReponderSolicitudesCancelacion: {0}", ex.Message)})
            Finally
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "CLOSE"})
            End Try
        End Sub

        ''' <summary>
        ''' Responde una solicitud de manera manual (InfinityNET).
        ''' </summary>
        ''' <param name="CallBack"></param>
        ''' <param name="CancelacionInfo"></param>
        ''' <param name="AceptacionCancelacion"></param>
        ''' <param name="TipoPendiente"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function RespuestaCancelacion(ByVal CallBack As CLS_BackgroundCallBack, ByVal CancelacionInfo As CLS_FacturasCancelacion_Info,
                                            ByVal AceptacionCancelacion As Boolean, ByVal TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion,
                                              ByVal email As String, Optional EnviarCorreo As Boolean = True) As String
            ' Answers one pending request. It validates the request, then either calls the CFDI
            ' cancellation service (production) or saves the new status locally, then emails the
            ' supplier when EnviarCorreo is True. The result is an error message, and an empty one
            ' means success. Validation failures return a message instead of throwing. An
            ' exception before the email step fires an ERROR event and returns False, which
            ' converts to the string "False", so callers count it as an error.
            Try
                ' The XML configuration is read again on every call; here it is used only for the
                ' admin address added to the recipients.
                Dim CancelacionConfigInfo As CLS_CancelacionConfig_Info = LoadXMLConfig()
                Dim CorreoVigente As String = Nothing
                Dim MensajeError As String = String.Empty
                ' A missing request, or one without a positive Id, returns Nothing. Callers test
                ' the result with IsNullOrWhiteSpace, so they count this case as answered.
                If CancelacionInfo Is Nothing OrElse CancelacionInfo.Id <= 0 Then Return Nothing
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING", .MssgGral = "Respondiendo Solicitud...", .MssgDet = CancelacionInfo.UUID})

                Dim ConfiguracionInfo As New CLS_GeneralConfigInfo
                Dim FacturasBAL As New CLS_ComprobanteBAL
                Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL
                Dim Proveedor As New CLS_SupplierBAL
                Dim respondesolicitud As New CLS_CancelacionCFDI
                Dim Cancelacion As New CLS_Cancelacion_BAL
                Dim GeneralConfigBAL As New Facturak.BusinessLayer.CLS_GeneralConfigBAL
                Dim GeneralConfigInfo As New CLS_GeneralConfigInfo

                Dim RFC As String
                If TipoPendiente <> CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida Then
                    RFC = CancelacionInfo.RFCReceptor
                Else
                    RFC = CancelacionInfo.RFCEmisor
                End If
                ' The general configuration decides the mode below. If LoadGeneralConfiguracion
                ' returns Nothing, the request is neither sent to the service nor saved, but the
                ' email step still runs.
                GeneralConfigInfo = GeneralConfigBAL.LoadGeneralConfiguracion
                If CancelacionInfo Is Nothing Then Return "No se encontró el comprobante."
                ' Only EnProceso requests can be answered; any other status returns a message
                ' naming the series, folio and issuer RFC.
                If CancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then Return String.Format("El comprobante [Serie: {0}] [Folio: {1}] [Proveedor: {2}] ya ha sido respondido o no se encuentra en proceso de cancelación.", CancelacionInfo.FolioSerie, CancelacionInfo.FolioNumber, CancelacionInfo.RFCEmisor)

                If String.IsNullOrWhiteSpace(CancelacionInfo.RFCEmisor) Then
                    Return String.Format("El comprobante [UUID: {0}] no se encuentra en el sistema (Guardata, ValidaNet). Favor de reponder desde el portal del SAT o importe el comprobante correspondiente a uno de los sistemas mencionados e intente nuevamente.", CancelacionInfo.UUID)
                End If
                ' A motive is required. ReponderSolicitudes fills a blank motive from its motivo
                ' argument before calling here; ReponderSolicitudesCancelacion takes it from the
                ' MotivoCancelacion column.
                If String.IsNullOrWhiteSpace(CancelacionInfo.MotivoCancelacion) Then
                    Return "Por favor ingrese un motivo de cancelación"
                End If

                Dim EmailProveedor As String = If(TipoPendiente = CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitida, CancelacionInfo.EmailReceptor, CancelacionInfo.EmailEmisor)

                If Not String.IsNullOrWhiteSpace(EmailProveedor) Then
                    EmailProveedor += String.Format(";{0}", email)
                Else
                    EmailProveedor = email
                End If
                If GeneralConfigInfo IsNot Nothing Then
                    ' In production the answer goes to CLS_CancelacionCFDI with the request Id and
                    ' motive, and the statuses change only in memory. Accepting marks the request
                    ' CANCELADO with AceptacionCancelacion; rejecting marks it VIGENTE with
                    ' RechazoCancelacion. An exception from the service skips the email and
                    ' reaches the outer Catch.
                    If GeneralConfigInfo.CFDIEnProduccion Then
                        If AceptacionCancelacion Then
                            respondesolicitud.AceptarCancelacion(CancelacionInfo.Id, CancelacionInfo.MotivoCancelacion)
                        Else
                            respondesolicitud.RechazarCancelacion(CancelacionInfo.Id, CancelacionInfo.MotivoCancelacion)
                        End If
                        CancelacionInfo.Estatus = IIf(AceptacionCancelacion, CLS_FacturasCancelacion_Info.eEstatusValkye.CANCELADO, CLS_FacturasCancelacion_Info.eEstatusValkye.VIGENTE)
                        CancelacionInfo.EstatusCancelacion = IIf(AceptacionCancelacion, CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion, CLS_ComprobanteInfo.eEstatusCancelacion.RechazoCancelacion)
                    Else
                        ' Outside production no service is called. The response date, current user
                        ' login and request type are stamped, and the record is saved through
                        ' CLS_FacturasCancelacion_BAL. FechaCancelacion is set only on this path.
                        CancelacionInfo.FechaCancelacion = Date.Now
                        CancelacionInfo.UsuarioEstatus = gUsuario.Login
                        CancelacionInfo.Tipo = TipoPendiente
                        CancelacionInfo.Estatus = IIf(AceptacionCancelacion, CLS_FacturasCancelacion_Info.eEstatusValkye.CANCELADO, CLS_FacturasCancelacion_Info.eEstatusValkye.VIGENTE)
                        CancelacionInfo.EstatusCancelacion = IIf(AceptacionCancelacion, CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion, CLS_ComprobanteInfo.eEstatusCancelacion.RechazoCancelacion)
                        CancelacionBAL.Save(CancelacionInfo)
                    End If
                End If
                ' Email failures are caught separately and returned as the result. A request
                ' already answered through the service, or already saved, can therefore still be
                ' reported as failed.
                Try
                    CancelacionInfo.EmailEmisor = EmailProveedor
                    If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                        CancelacionInfo.EmailEmisor += ";" + CancelacionConfigInfo.GeneralConfig.AdminEmail
                    End If

                    ' ReponderSolicitudesCancelacion passes False here and sends one batch email
                    ' per issuer instead; RespuestaCancelacion_Task passes True.
                    If EnviarCorreo Then
                        Cancelacion.NotificarRespuestaAProveedorPlantilla(CancelacionInfo, False, CancelacionInfo.MotivoCancelacion)
                    End If
                Catch ex As Exception
                    MensajeError += ex.Message
                End Try
                Return IIf(String.IsNullOrWhiteSpace(MensajeError), String.Empty, MensajeError)
            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
                Return False
            End Try
        End Function

        Private Sub ModificarCorreoProveedor(ByVal CallBack As CLS_BackgroundCallBack, ByVal RFC As String, ByVal Email As String)
            Try
                Dim Proveedor As New CLS_SupplierBAL
                Dim Proveedores As New Dictionary(Of String, String)
                Dim ProveedorInfo As CLS_SupplierInfo = Proveedor.GetEntityObjectByRfc(RFC)
                ' A blank Email leaves the record untouched. So does a supplier that is not found
                ' or has no stored email, since the condition below requires both.
                If String.IsNullOrWhiteSpace(Email) Then Exit Sub
                If Not ProveedorInfo Is Nothing AndAlso
                Not String.IsNullOrWhiteSpace(ProveedorInfo.Email) AndAlso
                ProveedorInfo.Email.Replace(" ", "") <> Email.Replace(" ", "") Then
                    Dim chars As Char() = New Char() {",", ";", " "}
                    Dim sa1 As String() = ProveedorInfo.Email.Split(chars, StringSplitOptions.RemoveEmptyEntries)
                    Dim sa2 As String() = Email.Split(chars, StringSplitOptions.RemoveEmptyEntries)
                    Dim Mensaje As String = String.Empty
                    For Each correo1 As String In sa1
                        For Each correo2 As String In sa2
                            ' Splitting the growing result on ';' is the duplicate check. An empty
                            ' result splits into one empty entry, which no address equals.
                            If correo1 = correo2 AndAlso Not Array.IndexOf(Mensaje.Split(";"c), correo1) >= 0 Then
                                If Not String.IsNullOrWhiteSpace(Mensaje) Then Mensaje += ";"
                                Mensaje += correo1
                            ElseIf correo1 <> correo2 AndAlso Not Array.IndexOf(Mensaje.Split(";"c), correo2) >= 0 Then
                                If Not String.IsNullOrWhiteSpace(Mensaje) Then Mensaje += ";"
                                Mensaje += correo2
                            End If
                        Next
                    Next
                    ProveedorInfo.Email = Mensaje
                    Proveedor.Save(ProveedorInfo)
                End If
            Catch ex As Exception
                ' Errors become ERROR events instead of exceptions, so the response loop continues
                ' with its next step.
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = ex.Message})
            End Try
        End Sub

        ''' <summary>
        ''' Certifica las cancelacioens que llegan en la consulta.
        ''' </summary>
        ''' <param name="CancelacionInfo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ReglasCancelacionAutomatica(ByRef CancelacionInfo As CLS_FacturasCancelacion_Info, ByVal CancelacionConfigInfo As CLS_CancelacionConfig_Info) As Boolean
            Try
                ' Decides whether a request should be rejected automatically. When
                ' TypeRejectPrevious is "Años" the emission year is compared, otherwise the month
                ' number, against today rather than the request date. Example in months with
                ' RejectPrevious 2: emitted in March (3) and checked in May (5) gives 3 <= 3, so
                ' the motive is set and True is returned.
                Dim FechaEmision As Date = CancelacionInfo.FechaEmision
                Dim FechaSolicitud As Date = CancelacionInfo.FechaSolicitud
                Dim MesEmision As Integer
                Dim MesSolicitud As Integer
                If CancelacionConfigInfo.GeneralConfig.TypeRejectPrevious = "Años" Then
                    MesEmision = FechaEmision.Year
                    MesSolicitud = Date.Now.Year
                Else
                    MesEmision = FechaEmision.Month
                    MesSolicitud = Date.Now.Month
                End If
                If MesEmision <= MesSolicitud - CancelacionConfigInfo.GeneralConfig.RejectPrevious Then
                    CancelacionInfo.MotivoCancelacion = "Cancelación RECHAZADA Automáticamente por meses anteriores"
                    Return True
                Else
                    ' Otherwise a positive RejectAfterHours returns True. The "plazo vencido"
                    ' motive is written only when the hours since FechaSolicitud lie between
                    ' RejectAfterHours and 72, both inclusive. Example: with a limit of 24, a
                    ' 30-hour-old request gets the motive, and an 80-hour-old one returns True
                    ' with the motive unchanged. A limit of zero or less returns False.
                    If CancelacionConfigInfo.GeneralConfig.RejectAfterHours > 0 Then
                        If MesEmision > MesSolicitud - CancelacionConfigInfo.GeneralConfig.RejectPrevious AndAlso
                        DateDiff(DateInterval.Hour, FechaSolicitud, Date.Now) >= CancelacionConfigInfo.GeneralConfig.RejectAfterHours AndAlso DateDiff(DateInterval.Hour, FechaSolicitud, Date.Now) <= 72 Then
                            CancelacionInfo.MotivoCancelacion = "Cancelación RECHAZADA Automáticamente por Plazo de vencido"
                        End If
                        Return True
                    Else
                        Return False
                    End If
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("ReglasCancelacionAutomatica: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Points the global CONFIG at another project's databases. The license service is checked
        ''' first. The project is then read from the local system store, falling back to the license
        ''' service. On success the name, serial, license object, code and three connection strings
        ''' are replaced, and the CONN_STRING fields mirror them, so later code that reads CONFIG
        ''' uses the new project. Any other case, including an exception, returns False.
        ''' </summary>
        Public Function ChangeConfig99Connection(ByVal ProjectId As Integer) As Boolean
            Try
                If ProjectId > 0 Then
                    Dim chkNetBAL As New CLS_LicenseServiceProxy
                    chkNetBAL.LicenseServiceActive()
                    Dim ProjectInfo As CLS_ProjectInfo = New CLS_Project().GetProjectFromSys(ProjectId)
                    If ProjectInfo Is Nothing Then ProjectInfo = chkNetBAL.GetProject(ProjectId)
                    Dim Messages As String = String.Empty
                    If ProjectInfo IsNot Nothing AndAlso ProjectInfo.Id > 0 Then
                        With CONFIG
                            .ProjectName = ProjectInfo.ConfigurationName
                            .LicenseSerial = ProjectInfo.LicenseSerial
                            .LicenseObjectId = ProjectInfo.LicenseObjectId
                            .ProjectCode = ProjectInfo.Id
                            ' Each string is composed from that project's server, user, password
                            ' and database. The eBook fields end up both in SystemConnectionString
                            ' and in CONN_STRING_BOOK.
                            .SystemConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.EbookServer, ProjectInfo.EbookUser, ProjectInfo.EbookPassword, ProjectInfo.EbookDatabase)
                            .EstuderConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.EstuderServer, ProjectInfo.EstuderUser, ProjectInfo.EstuderPassword, ProjectInfo.EstuderDatabase)
                            .PassConnectionString = SqlHelper.BuildSQLConnectionString(ProjectInfo.PasswordServer, ProjectInfo.PasswordUser, ProjectInfo.PasswordPassword, ProjectInfo.PasswordDatabase)
                            .CONN_STRING_SIST = .EstuderConnectionString
                            .CONN_STRING_PASS = .PassConnectionString
                            .CONN_STRING_BOOK = .SystemConnectionString
                        End With
                        Return True
                    End If
                End If
            Catch
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Obtiene la información del XML de configuración asignando, verificando o generando uno nuevo en caso de ser necesario.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function LoadXMLConfig() As CLS_CancelacionConfig_Info
            Try
                ' The company RFC and the current CONFIG.ProjectCode form the single-project entry
                ' the object starts from before the file is loaded or saved.
                Dim CompaniaInfo As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo()
                If CompaniaInfo Is Nothing Then
                    Throw New Exception("No se encuentra la configuración de la Empresa, primero debe configurar su RFC")
                End If
                Dim CancelacionConfigInfo As New CLS_CancelacionConfig_Info
                CancelacionConfigInfo.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
                CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() _
                                                         With {
                                                         .RFC = CompaniaInfo.Rfc,
                                                         .ProjectId = CONFIG.ProjectCode
                                                         })
                ' The file name follows the active project code: project 7 uses
                ' CancelacionConfig_7.xml in CurrentDirectory. ChangeConfig99Connection changes
                ' ProjectCode, so after a switch a different file is used.
                CancelacionConfigInfo = CancelacionConfigInfo.LoadOrSaveFromFile(CurrentDirectory, String.Format("CancelacionConfig_{0}.xml", CONFIG.ProjectCode))
                ' A blank DataSource defaults to "SAT" in the returned object.
                If CancelacionConfigInfo.GeneralConfig IsNot Nothing AndAlso String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.DataSource) Then
                    CancelacionConfigInfo.GeneralConfig.DataSource = "SAT"
                End If
                ' With one project entry or none, the list is rebuilt from the current company. A
                ' single-project configuration therefore always maps the company RFC to the
                ' current project, whatever was stored.
                If CancelacionConfigInfo.ProjectsConfig.Count <= 1 Then
                    CancelacionConfigInfo.ProjectsConfig.Clear()
                    CancelacionConfigInfo.ProjectsConfig.Add(New CancelacionConfigProjectsConfig() With {
                                                             .RFC = CompaniaInfo.Rfc,
                                                             .ProjectId = CONFIG.ProjectCode
                                                             })
                End If
                ' With several projects, Attemps is reset to 0 in the returned object on every
                ' load.
                If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                    CancelacionConfigInfo.GeneralConfig.Attemps = 0
                End If
                Return CancelacionConfigInfo
            Catch ex As Exception
                Throw New Exception(String.Format("LoadXMLConfig: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Finds the project whose RFC matches exactly and switches the connection to it. Example:
        ''' a map with RFC A to project 3 and RFC B to project 4 moves CONFIG to project 4 for a row
        ''' whose receiver is B. When nothing matches, a multi-project map reports a missing
        ''' configuration, and a single-project map reports that the receiver does not belong to the
        ''' configured company.
        ''' </summary>
        Private Sub ChangeConfig99ConnectionByRFC(ByVal RFC As String, ByVal CancelacionConfigInfo As CLS_CancelacionConfig_Info)
            Dim ProjectInfo As CancelacionConfigProjectsConfig = CancelacionConfigInfo.ProjectsConfig.Find(Function(x) x.RFC = RFC)
            If ProjectInfo IsNot Nothing Then
                ' ChangeConfig99Connection reports failure only through its return value, so a
                ' failed switch away from the current project is raised here.
                If Not ChangeConfig99Connection(ProjectInfo.ProjectId) AndAlso ProjectInfo.ProjectId <> CONFIG.ProjectCode Then
                    Throw New Exception(String.Format("No se pudo cambiar la conexión al proyecto {0} del RFC: {1}.", ProjectInfo.ProjectId, RFC))
                End If
                Exit Sub
            End If
            If CancelacionConfigInfo.ProjectsConfig.Count > 1 Then
                Throw New Exception(String.Format("No se encuentra el proyecto configurado con el RFC: {0}, revisar el XML de configuración del monitor.", RFC))
            Else
                Throw New Exception(String.Format("El comprobante con el RFCReceptor: {0} no corresponde a la compañia configurada.", RFC))
            End If
        End Sub

#Region "Internal Structures"

        ''' <summary>
        ''' Names of stored email templates passed to GetEmailTemplate.
        ''' PlantillaDeCorreoConDisenAceptacion and PlantillaDeCorreoConDiseñoAceptacion hold the
        ''' same name, so both select the same template.
        ''' </summary>
        Public Structure EmailTemplateNames
            Public Const PlantillaDeCorreoConDisenoConsulta As String = "PlantillaDeConsultaDeCancelaciones"
            Public Const PlantillaDeCorreoConDisenAceptacion As String = "PlantillaDeAceptacionDeCancelaciones"
            Public Const SolicitudCancelacionFacturas As String = "SolicitudCancelacionFacturas"
            Public Const ConsultaCancelacionFacturas As String = "ConsultaCancelacionFacturas"
            Public Const AceptarCancelacionDeProveedor As String = "AceptarCancelacionDeProveedor"
            Public Const RechazarCancelacionDeProveedor As String = "RechazarCancelacionDeProveedor"
            Public Const PlantillaDeCorreoConDiseñoAceptacion = "PlantillaDeAceptacionDeCancelaciones"
            Public Const PlantillaDeCorreoConDiseñoRechazo = "PlantillaDeRechazoDeCancelaciones"
        End Structure
#End Region

        ''' <summary>
        ''' Accepts every request in the list with the given motive and internal address, then
        ''' reports the outcome. As an Async Sub it cannot be awaited, so completion is visible only
        ''' through the FINISHED or ERROR step. Unlike ReponderSolicitudesCancelacion, it makes no
        ''' folio check and fires no BEGIN or CLOSE step.
        ''' </summary>
        Public Async Sub ReponderSolicitudes(CallBack As CLS_BackgroundCallBack, solicitudes As List(Of CLS_FacturasCancelacion_Info), motivo As String, email As String)
            Try
                Dim stopWatch As New Stopwatch()
                stopWatch.Start()
                Dim ExistenErrores As Boolean = False
                Dim ListadoTareas As New List(Of Task(Of CLS_FacturasCancelacion_Info))

                For Each solicitud In solicitudes
                    Try
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING", .MssgGral = "Por favor espere un momento", .MssgDet = "Respondiendo solicitudes..."})
                        ' A request's own motive wins; motivo only fills a blank one, and it is
                        ' written onto the caller's object.
                        If String.IsNullOrWhiteSpace(solicitud.MotivoCancelacion) Then solicitud.MotivoCancelacion = motivo
                        ' True always accepts. The Pendiente type makes RespuestaCancelacion send
                        ' to the issuer's email plus the email argument.
                        Dim tarea As Task(Of CLS_FacturasCancelacion_Info) = RespuestaCancelacion_Task(CallBack, solicitud, True, CLS_FacturasCancelacion_Info.eTipoCancelacion.Pendiente, email)
                        ListadoTareas.Add(tarea)
                    Catch ex As Exception
                        ' An exception inside RespuestaCancelacion_Task is stored in its task
                        ' rather than thrown here. This Catch therefore sees only failures before
                        ' the call, such as one from FireEvent.
                        Console.WriteLine(ex.Message)
                    End Try
                Next
                ' Task.WhenAll returns results in the order the tasks were added, which is the
                ' order of solicitudes minus any request skipped above. A faulted task makes this
                ' Await throw into the outer Catch.
                Dim ListadoRespuestasTareas = Await Task.WhenAll(ListadoTareas)


                For Each respuesta In ListadoRespuestasTareas
                    ' Nothing marks a request whose answer returned an error message;
                    ' RespuestaCancelacion_Task has already reported it as ERROR.
                    If respuesta Is Nothing Then
                        ExistenErrores = True
                        Continue For
                    End If
                    ' The task returns the caller's own object, so the UUID lookup finds it; one
                    ' REFRESHDATASOURCE step is fired per successful request.
                    Dim solicitudActual = solicitudes.Find(Function(x) x.UUID = respuesta.UUID)
                    If solicitudActual IsNot Nothing Then
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "REFRESHDATASOURCE"})
                    End If
                Next


                stopWatch.Stop()

                ' Elapsed.Seconds is only the seconds component, 0 to 59, so a 75-second run
                ' writes 15.
                Console.WriteLine(stopWatch.Elapsed.Seconds)


                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED", .MssgGral = If(ExistenErrores, "Proceso Finalizado", "Proceso Finalizado Correctamente")})

            Catch ex As Exception
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = $"ReponderSolicitud: {ex.Message}"})
            End Try

        End Sub

        Private Async Function RespuestaCancelacion_Task(ByVal CallBack As CLS_BackgroundCallBack, ByVal CancelacionInfo As CLS_FacturasCancelacion_Info,
                                            ByVal AceptacionCancelacion As Boolean, ByVal TipoPendiente As CLS_FacturasCancelacion_Info.eTipoCancelacion,
                                              Optional ByVal email As String = "") As Task(Of CLS_FacturasCancelacion_Info)
            ' Nothing in this Async function is awaited, so it runs synchronously. Each
            ' RespuestaCancelacion call finishes before the next request starts, and the returned
            ' task is already complete. The same request object is returned, carrying the statuses
            ' set during the response, or Nothing when the response returned an error message.
            Dim MensajeError As String = RespuestaCancelacion(CallBack, CancelacionInfo, AceptacionCancelacion, TipoPendiente, email, True)
            ' When RespuestaCancelacion fails through its own exception path, it has already fired
            ' an ERROR event and returned "False". Such a request produces two ERROR events, the
            ' second reading the UUID followed by ": False".
            If Not String.IsNullOrWhiteSpace(MensajeError) Then
                CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .MssgError = String.Format("{0}: {1}", CancelacionInfo.UUID, MensajeError)})
                Return Nothing
            End If
            Return CancelacionInfo
        End Function


    End Class
End Namespace
