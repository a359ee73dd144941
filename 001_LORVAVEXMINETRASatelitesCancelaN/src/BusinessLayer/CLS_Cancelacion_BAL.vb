' Answers invoice cancellation requests and sends the e-mail notices around them.
' ReponderSolicitudesCancelacion groups DataTable rows by supplier RFC. It switches the global
' CONFIG connection per client RFC through LoadXMLConfig and ChangeConfigConnectionFromRFC,
' answers each row with ResponderSolicitud and mails a summary per supplier. ReponderSolicitudes
' accepts a list of request objects one by one. Every notice method reads the SMTP settings, keeps
' the valid addresses from a semicolon list, loads a named template, fills its bracketed markers
' and sends through CLS_Email. The HTML builders produce the [TABLA] content, and progress is
' reported to a CLS_BackgroundCallBack.
Imports System.Xml.Serialization
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.CHK_NET.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Conexion.BussinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports System.Text
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA
Imports System.Threading

Namespace BusinessLayer
''' <summary>
''' An instance holds only the UUID list in LastConsultedUUIDs; settings and templates are read
''' fresh on each call. The CONFIG object used here is not part of the instance, so a connection
''' change made by ChangeConfig99Connection is seen by every instance at once.
''' </summary>
Public Class CLS_Cancelacion_BAL

	''' <summary>
	''' Backing store for LastConsultedUUIDs. It stays Nothing until a caller sets it, which the
	''' summary methods read as an automatic send.
	''' </summary>
	Private LastConsultUUIDs_ As List(Of String)

	''' <summary>
	''' Set by callers before a summary notice. The two summary methods join it with ", " into the
	''' [LEGEND] text, so {"A","B"} gives "...del UUID: A, B". They fall back to the automatic-send
	''' sentence when it is Nothing or empty.
	''' </summary>
	Property LastConsultedUUIDs() As List(Of String)
		Get
			Return LastConsultUUIDs_
		End Get
		Set(value As List(Of String))
			LastConsultUUIDs_ = value
		End Set
	End Property

	''' <summary>
	''' Mails the administrators listed in the configuration about a certificate or key problem. It
	''' returns False without sending when codError is null or empty. Every other failure, including
	''' the checks below, becomes one exception whose text carries only the inner message.
	''' </summary>
	Public Function NotificarErrorAdministradores(codError As String) As Boolean
		Try
			If (String.IsNullOrEmpty(codError)) Then Return False

			' A fresh configuration object is read on every call; no SMTP settings are cached in
			' this class.
			Dim config As CLS_EstuderConfigurationInfo = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_CONFIG99().GetConfig
			If (config Is Nothing) Then Throw New Exception("No hay configuración disponible para realizar el envio del correo.")

			' Server, a positive port and a login are needed in both branches. A password is
			' required only when LicenseSerial differs from the literal compared here, so that
			' case may send with an empty password.
			If (CONFIG.LicenseSerial = "XXX-XXX-XXX-XXX-XXX") Then
				'Checar si es versión de evaluación
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin)) Then
					' The cleared password lives only on this local object, which is dropped when
					' the exception below leaves the method.
					config.SmtpPass = String.Empty
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			Else
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse
					String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse
					String.IsNullOrWhiteSpace(config.SmtpPass)) Then
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			End If

			Dim emailAdministrador As List(Of String) = New List(Of String)
			Dim emailnotificar As String

			' RemoveEmptyEntries drops empty pieces, so "a@x;;b@x;" yields two entries. A Nothing
			' AdministratorEmail raises NullReferenceException, which the Catch rewraps.
			Dim administradoresCorreo() As String = config.AdministratorEmail.Split(New [String]() {";"}, StringSplitOptions.RemoveEmptyEntries)

			For Each emailnotificar In administradoresCorreo
				' Invalid or blank pieces are skipped silently. Duplicates are kept, so an address
				' listed twice is passed twice.
				If (Not String.IsNullOrWhiteSpace(emailnotificar) AndAlso CLS_Email.IsValidEmailAddress(emailnotificar) = True) Then
					emailAdministrador.Add(emailnotificar)
				End If
			Next

			' With no usable address the method fails instead of returning False.
			If (emailAdministrador.Count <= 0) Then
				Throw New Exception("No hay correos validos a los cuales enviar la notificación.")
			End If

			' The template is loaded for its sender, display name and existence check; its subject
			' and body are replaced right after.
			Dim emailTemplate As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(EmailTemplateNames.ConsultaCancelacionFacturas)
			If (emailTemplate Is Nothing) Then Throw New Exception(String.Format("No esta definida la plantilla '{0}', favor de ir a definir Plantillas de mensajes en Configuración de NetBook", EmailTemplateNames.ConsultaCancelacionFacturas))

			emailTemplate.Subject = "Error - Se produjo una configuracion incorrecta"
			' This fixed body contains none of the bracketed markers, so the Replace calls that
			' follow leave it unchanged.
			emailTemplate.Body = "El sistema de cancelación detecto una configuración incorrecta o inexistente del certificado fiscal y/o de la clave privada. Por favor, contacte al proveedor."

			Dim compania As CLS_CompaniaBAL = New CLS_CompaniaBAL
			Dim vstr_Emisor As String = "[EMISOR]"
			emailTemplate.Body = emailTemplate.Body.Replace("[EMISOR]", compania.GetCompaniaInfo.RazonSocial)
			emailTemplate.Body = emailTemplate.Body.Replace("[FECHA]", FormatDateTime(Date.Now, DateFormat.LongDate))
			emailTemplate.Body = emailTemplate.Body.Replace("[RAZONSOCIAL]", vstr_Emisor)
			emailTemplate.Body = emailTemplate.Body.Replace("[HORA]", Date.Now.ToLongTimeString)
			emailTemplate.Body = emailTemplate.Body.Replace("[TITLE]", "Error - Se produjo una configuracion incorrecta")
			emailTemplate.Body = emailTemplate.Body.Replace("[MESSAGE]", codError)

			' A template body that ends up empty makes the method return False without sending.
			' The fixed body set above is never empty, so here the send always happens.
			If (Not String.IsNullOrEmpty(emailTemplate.Body)) Then
				' All recipients go in one message. The literal flags and the Nothing argument are
				' the same in every send made by this class.
				CLS_Email.SendEmailMessage(config.smtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, emailAdministrador, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
				Return True
			Else
				Return False
			End If

		Catch ex As Exception
			' The original exception is not kept as InnerException; only its Message survives
			' inside the new text.
			Throw New Exception(String.Format("No se pudo enviar el correo, Detalle: '{0}'", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Same fixed certificate notice as NotificarErrorAdministradores, but the recipients come from
	''' the caller's semicolon list in emailCancelanet and no [MESSAGE] text is inserted. A Nothing
	''' list raises NullReferenceException, rewrapped by the Catch.
	''' </summary>
	Public Function NotificarErrorResponsables(emailCancelanet As String) As Boolean
		Try

			Dim config As CLS_EstuderConfigurationInfo = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_CONFIG99().GetConfig
			If (config Is Nothing) Then Throw New Exception("No hay configuración disponible para realizar el envio del correo.")

			If (CONFIG.LicenseSerial = "XXX-XXX-XXX-XXX-XXX") Then
				'Checar si es versión de evaluación
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin)) Then
					config.SmtpPass = String.Empty
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			Else
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse
					String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse
					String.IsNullOrWhiteSpace(config.SmtpPass)) Then
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			End If

			Dim mailArray As List(Of String) = New List(Of String)
			Dim email As String
			Dim a As String() = emailCancelanet.Split(New [String]() {";"}, StringSplitOptions.RemoveEmptyEntries)
			For Each email In a
				If (Not String.IsNullOrWhiteSpace(email) AndAlso CLS_Email.IsValidEmailAddress(email) = True) Then
					mailArray.Add(email)
				End If
			Next

			If (mailArray.Count <= 0) Then
				Throw New Exception("No hay correos validos a los cuales enviar la notificación.")
			End If

			Dim emailTemplate As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(EmailTemplateNames.ConsultaCancelacionFacturas)
			If (emailTemplate Is Nothing) Then Throw New Exception(String.Format("No esta definida la plantilla '{0}', favor de ir a definir Plantillas de mensajes en Configuración de NetBook", EmailTemplateNames.ConsultaCancelacionFacturas))

			emailTemplate.Subject = "Error - Se produjo una configuracion incorrecta"
			emailTemplate.Body = "El sistema de cancelación detecto una configuración incorrecta o inexistente del certificado fiscal y/o de la clave privada. Por favor, contacte al proveedor."

			Dim compania As CLS_CompaniaBAL = New CLS_CompaniaBAL
			' [RAZONSOCIAL] would receive this fixed label, but the fixed body above has no marker
			' for it to replace.
			Dim vstr_Emisor As String = "Razon Social Proveedor"
			emailTemplate.Body = emailTemplate.Body.Replace("[EMISOR]", compania.GetCompaniaInfo.RazonSocial)
			emailTemplate.Body = emailTemplate.Body.Replace("[FECHA]", FormatDateTime(Date.Now, DateFormat.LongDate))
			emailTemplate.Body = emailTemplate.Body.Replace("[RAZONSOCIAL]", vstr_Emisor)
			emailTemplate.Body = emailTemplate.Body.Replace("[HORA]", Date.Now.ToLongTimeString)
			emailTemplate.Body = emailTemplate.Body.Replace("[TITLE]", "Error - Se produjo una configuracion incorrecta")

			If (Not String.IsNullOrEmpty(emailTemplate.Body)) Then
				CLS_Email.SendEmailMessage(config.smtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, mailArray, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
				Return True
			Else
				Return False
			End If

		Catch ex As Exception
			Throw New Exception(String.Format("No se pudo enviar el correo, Detalle: '{0}'", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Sends the summary of consulted requests to the addresses in CancelacionInfo, which here is a
	''' semicolon-separated string rather than a request object. It keeps the template's own
	''' subject, fills the body markers, and renders the dt rows through GetPlantilla as [TABLA].
	''' </summary>
	Public Function NotificarResumenCancelacionResponsables(CancelacionInfo As String, dt As DataTable) As Boolean
		Try
			Dim config As CLS_EstuderConfigurationInfo = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_CONFIG99().GetConfig
			If (config Is Nothing) Then Throw New Exception("No hay configuración disponible para realizar el envio del correo.")

			If (CONFIG.LicenseSerial = "XXX-XXX-XXX-XXX-XXX") Then
				'Checar si es versión de evaluación
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin)) Then
					config.SmtpPass = String.Empty
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			Else
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse
					String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse
					String.IsNullOrWhiteSpace(config.SmtpPass)) Then
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			End If

			Dim destinatarios As New List(Of String)
			Dim Email_Adm As String
			' Pieces are not trimmed, so "a@x; b@x" yields "a@x" and " b@x". The second is kept
			' with its leading space for IsValidEmailAddress to judge.
			Dim Email_Adm_A() As String = CancelacionInfo.Split(New [String]() {";"}, StringSplitOptions.RemoveEmptyEntries)
			For Each Email_Adm In Email_Adm_A
				If (Not String.IsNullOrWhiteSpace(Email_Adm) AndAlso CLS_Email.IsValidEmailAddress(Email_Adm) = True) Then
					destinatarios.Add(Email_Adm)
				End If
			Next

			If (destinatarios.Count <= 0) Then
				Throw New Exception("No hay correos validos a los cuales enviar la notificación.")
			End If

			Dim Email As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(EmailTemplateNames.ConsultaCancelacionFacturas)
			If (Email Is Nothing) Then Throw New Exception(String.Format("No esta definida la plantilla '{0}', favor de ir a definir Plantillas de mensajes en Configuración de NetBook", EmailTemplateNames.ConsultaCancelacionFacturas))

			Dim compania As CLS_CompaniaBAL = New CLS_CompaniaBAL
			Dim vstr_Mensage As String = String.Empty
			Dim vstr_Emisor As String = "Razon Social Proveedor"


			' The legend depends on state a caller left in LastConsultedUUIDs, so the UUIDs must
			' be set on this same instance before the call.
			If Not (LastConsultedUUIDs Is Nothing) AndAlso LastConsultedUUIDs.Count > 0 Then
				vstr_Mensage = String.Format("Este correo se esta enviado por solicitud del UUID: {0}", String.Join(", ", LastConsultedUUIDs))
			Else
				vstr_Mensage = "Este correo se esta enviado debido a un envio automático programado por el sistema"
			End If

			' [EMISOR] is replaced before [RAZONSOCIAL], so [RAZONSOCIAL] ends up as the fixed
			' label "Razon Social Proveedor". The company name appears only where the template has
			' [EMISOR].
			Email.Body = Email.Body.Replace("[EMISOR]", compania.GetCompaniaInfo.RazonSocial)
			Email.Body = Email.Body.Replace("[FECHA]", FormatDateTime(Date.Now, DateFormat.LongDate))
			Email.Body = Email.Body.Replace("[RAZONSOCIAL]", vstr_Emisor)
			Email.Body = Email.Body.Replace("[HORA]", Date.Now.ToLongTimeString)
			Email.Body = Email.Body.Replace("[LEGEND]", vstr_Mensage)
			' GetPlantilla runs last. A bad date, amount or status in dt makes it throw, and no
			' mail is sent; the error is wrapped twice, first by GetPlantilla and then by this
			' method.
			Email.Body = Email.Body.Replace("[TABLA]", GetPlantilla(dt))

			' If the stored template body is empty, the Replace calls leave it empty and the
			' method returns False with nothing sent.
			If (Not String.IsNullOrEmpty(Email.Body)) Then
				CLS_Email.SendEmailMessage(config.smtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, Email.EmailSender, Email.DisplayName, destinatarios, Email.Subject, Email.Body, False, True, Nothing, config.SmtpSSL)
				Return True
			Else
				Return False
			End If

		Catch ex As Exception
			Throw New Exception(String.Format("No se pudo enviar el correo, Detalle: '{0}'", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Same summary as the responsables variant, but sent to the configured AdministratorEmail
	''' list. The marker order is arranged so that [RAZONSOCIAL] also shows the company name.
	''' </summary>
	Public Function NotificarResumenCancelacionAdministrador(dt As DataTable) As Boolean
		Try
			Dim config As CLS_EstuderConfigurationInfo = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_CONFIG99().GetConfig
			If (config Is Nothing) Then Throw New Exception("No hay configuración disponible para realizar el envio del correo.")

			If (CONFIG.LicenseSerial = "XXX-XXX-XXX-XXX-XXX") Then
				'Checar si es versión de evaluación
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin)) Then
					config.SmtpPass = String.Empty
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			Else
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse
					String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse
					String.IsNullOrWhiteSpace(config.SmtpPass)) Then
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			End If

			Dim destinatarios As New List(Of String)
			Dim Email_Adm As String
			Dim Email_Adm_A() As String = config.AdministratorEmail.Split(New [String]() {";"}, StringSplitOptions.RemoveEmptyEntries)
			For Each Email_Adm In Email_Adm_A
				If (Not String.IsNullOrWhiteSpace(Email_Adm) AndAlso CLS_Email.IsValidEmailAddress(Email_Adm) = True) Then
					destinatarios.Add(Email_Adm)
				End If
			Next

			If (destinatarios.Count <= 0) Then
				Throw New Exception("No hay correos validos a los cuales enviar la notificación.")
			End If

			Dim Email As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(EmailTemplateNames.ConsultaCancelacionFacturas)
			If (Email Is Nothing) Then Throw New Exception(String.Format("No esta definida la plantilla '{0}', favor de ir a definir Plantillas de mensajes en Configuración de NetBook", EmailTemplateNames.ConsultaCancelacionFacturas))

			Dim compania As CLS_CompaniaBAL = New CLS_CompaniaBAL
			Dim vstr_Mensage As String = String.Empty
			Dim vstr_Emisor As String = "[EMISOR]"


			If Not (LastConsultedUUIDs Is Nothing) AndAlso LastConsultedUUIDs.Count > 0 Then
				vstr_Mensage = String.Format("Este correo se esta enviado por solicitud del UUID: {0}", String.Join(", ", LastConsultedUUIDs))
			Else
				vstr_Mensage = "Este correo se esta enviado debido a un envio automático programado por el sistema"
			End If

			' [RAZONSOCIAL] becomes "[EMISOR]" first, so the next line turns it into the
			' company name.
			Email.Body = Email.Body.Replace("[RAZONSOCIAL]", vstr_Emisor)
			Email.Body = Email.Body.Replace("[EMISOR]", compania.GetCompaniaInfo.RazonSocial)
			Email.Body = Email.Body.Replace("[FECHA]", FormatDateTime(Date.Now, DateFormat.LongDate))
			Email.Body = Email.Body.Replace("[HORA]", Date.Now.ToLongTimeString)
			Email.Body = Email.Body.Replace("[LEGEND]", vstr_Mensage)
			Email.Body = Email.Body.Replace("[TABLA]", GetPlantilla(dt))

			If (Not String.IsNullOrEmpty(Email.Body)) Then
				CLS_Email.SendEmailMessage(config.smtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, Email.EmailSender, Email.DisplayName, destinatarios, Email.Subject, Email.Body, False, True, Nothing, config.SmtpSSL)
				Return True
			Else
				Return False
			End If

		Catch ex As Exception
			Throw New Exception(String.Format("No se pudo enviar el correo, Detalle: '{0}'", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Tells the supplier addresses in CancelacionInfo.EmailEmisor that a cancellation was accepted
	''' or declined. It chooses the template by IsDecline and fills invoice markers from the
	''' request. There is no empty-body check, so it sends and returns True whenever no exception
	''' occurs.
	''' </summary>
	Public Function NotificarRespuestaAProveedor(CancelacionInfo As CLS_FacturasCancelacion_Info, IsDecline As Boolean, Comments As String) As Boolean
		Try
			' Checked before the configuration is read, so a missing request fails at once with
			' its own message inside the wrapped exception.
			If (CancelacionInfo Is Nothing) Then Throw New Exception("No se puede enviar el mensaje al proveedor porque no hay información de la factura a cancelar")

			Dim config As CLS_EstuderConfigurationInfo = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_CONFIG99().GetConfig
			If (config Is Nothing) Then Throw New Exception("No hay configuración disponible para realizar el envio del correo.")

			If (CONFIG.LicenseSerial = "XXX-XXX-XXX-XXX-XXX") Then
				'Checar si es versión de evaluación
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin)) Then
					config.SmtpPass = String.Empty
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			Else
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse
					String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse
					String.IsNullOrWhiteSpace(config.SmtpPass)) Then
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			End If

			Dim mailArray As New List(Of String)
			Dim mail As String
			' Several supplier addresses in one field are all notified. A Nothing EmailEmisor
			' raises NullReferenceException, which is rewrapped.
			Dim a As String() = CancelacionInfo.EmailEmisor.Split(New [String]() {";"}, StringSplitOptions.RemoveEmptyEntries)
			For Each mail In a
				If (Not String.IsNullOrWhiteSpace(mail) AndAlso CLS_Email.IsValidEmailAddress(mail) = True) Then
					mailArray.Add(mail)
				End If
			Next

			If (mailArray.Count <= 0) Then
				Throw New Exception("No hay correos validos a los cuales enviar la notificación.")
			End If

			' IsDecline True picks RechazarCancelacionDeProveedor and False picks
			' AceptarCancelacionDeProveedor; the same choice is repeated for the error text.
			Dim emailTemplate As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(If(IsDecline = True, EmailTemplateNames.RechazarCancelacionDeProveedor, EmailTemplateNames.AceptarCancelacionDeProveedor))
			If (emailTemplate Is Nothing) Then Throw New Exception(String.Format("No esta definida la plantilla '{0}', favor de ir a definir Plantillas de mensajes en Configuración de NetBook", If(IsDecline = True, EmailTemplateNames.RechazarCancelacionDeProveedor, EmailTemplateNames.AceptarCancelacionDeProveedor)))

			emailTemplate.Body = emailTemplate.Body.Replace("[UUID]", CancelacionInfo.UUID)

			emailTemplate.Body = emailTemplate.Body.Replace("[RFCEMISOR]", CancelacionInfo.RFCEmisor)
			emailTemplate.Body = emailTemplate.Body.Replace("[RFCRECEPTOR]", CancelacionInfo.RFCReceptor)
			emailTemplate.Body = emailTemplate.Body.Replace("[FECHAEMISON]", CancelacionInfo.FechaEmision)
			' C2 formats with the current culture's currency symbol and two decimals, so 1234.5
			' gives "$1,234.50" under a culture that uses $ and comma grouping.
			emailTemplate.Body = emailTemplate.Body.Replace("[TOTAL]", CancelacionInfo.Total.ToString("C2"))
			emailTemplate.Body = emailTemplate.Body.Replace("[FECHACANCELACION]", CancelacionInfo.FechaCancelacion)
			' String.Replace removes the marker when the new value is Nothing, so a missing
			' comment leaves no [COMENTARIOS] text behind.
			emailTemplate.Body = emailTemplate.Body.Replace("[COMENTARIOS]", Comments)

			' Only the subject's [RFCRECEPTOR] marker is filled; any other marker in the subject
			' stays as written.
			emailTemplate.Subject = emailTemplate.Subject.Replace("[RFCRECEPTOR]", CancelacionInfo.RFCReceptor)

			CLS_Email.SendEmailMessage(config.smtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, mailArray, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
			Return True
		Catch ex As Exception
			Throw New Exception(String.Format("No se pudo enviar el correo, Detalle: '{0}'", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Variant of the supplier notice that loads the designed templates and puts a one-row HTML
	''' table for the request into [TABLA] instead of separate invoice markers. ResponderSolicitud
	''' calls it with IsDecline False.
	''' </summary>
	Public Function NotificarRespuestaAProveedorPlantilla(CancelacionInfo As CLS_FacturasCancelacion_Info, IsDecline As Boolean, Comments As String) As Boolean
		Try
			Dim EmisorRazonSocial As String = "Proveedor"
			If (CancelacionInfo Is Nothing) Then Throw New Exception("No se puede enviar el mensaje al proveedor porque no hay información de la factura a cancelar")

			Dim config As CLS_EstuderConfigurationInfo = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_CONFIG99().GetConfig
			If (config Is Nothing) Then Throw New Exception("No hay configuración disponible para realizar el envio del correo.")

			If (CONFIG.LicenseSerial = "XXX-XXX-XXX-XXX-XXX") Then
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin)) Then
					config.SmtpPass = String.Empty
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			Else
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse
					String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse
					String.IsNullOrWhiteSpace(config.SmtpPass)) Then
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			End If

			Dim mailArray As New List(Of String)
			Dim mail As String
			Dim a As String() = CancelacionInfo.EmailEmisor.Split(New [String]() {";"}, StringSplitOptions.RemoveEmptyEntries)
			For Each mail In a
				If (Not String.IsNullOrWhiteSpace(mail) AndAlso CLS_Email.IsValidEmailAddress(mail) = True) Then
					mailArray.Add(mail)
				End If
			Next

			If (mailArray.Count <= 0) Then
				Throw New Exception("No hay correos validos a los cuales enviar la notificación.")
			End If

			' These literal names are the same text as PlantillaDeCorreoConDiseñoRechazo and
			' PlantillaDeCorreoConDiseñoAceptacion.
			Dim emailTemplate As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(If(IsDecline = True, "PlantillaDeRechazoDeCancelaciones", "PlantillaDeAceptacionDeCancelaciones"))
			If (emailTemplate Is Nothing) Then Throw New Exception(String.Format("No esta definida la plantilla '{0}', favor de ir a definir Plantillas de mensajes en Configuración de NetBook", If(IsDecline = True, EmailTemplateNames.RechazarCancelacionDeProveedor, EmailTemplateNames.AceptarCancelacionDeProveedor)))

			Dim compania As CLS_CompaniaBAL = New CLS_CompaniaBAL
			emailTemplate.Body = emailTemplate.Body.Replace("[EMISOR]", compania.GetCompaniaInfo.RazonSocial)
			emailTemplate.Body = emailTemplate.Body.Replace("[FECHA]", FormatDateTime(Date.Now, DateFormat.LongDate))
			' [RAZONSOCIAL] becomes the fixed word "Proveedor", while [EMISOR] took the company
			' name on the line above.
			emailTemplate.Body = emailTemplate.Body.Replace("[RAZONSOCIAL]", EmisorRazonSocial)
			emailTemplate.Body = emailTemplate.Body.Replace("[HORA]", Date.Now.ToLongTimeString)
			' GetPlantillaCancelacion throws on an unparsable FechaEmision or a Nothing UUID or
			' ReceptorRazonSocial, which aborts the send.
			emailTemplate.Body = emailTemplate.Body.Replace("[TABLA]", GetPlantillaCancelacion(CancelacionInfo))
			emailTemplate.Body = emailTemplate.Body.Replace("[COMENTARIOS]", Comments)

			CLS_Email.SendEmailMessage(config.smtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, emailTemplate.EmailSender, emailTemplate.DisplayName, mailArray, emailTemplate.Subject, emailTemplate.Body, False, True, Nothing, config.SmtpSSL)
			Return True
		Catch ex As Exception
			Throw New Exception(String.Format("No se pudo enviar el correo, Detalle: '{0}'", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Sends one message covering several answered requests. The table holds one entry per request,
	''' and the recipients are the union of every request's EmailEmisor addresses without repeats.
	''' Aceptar True picks the designed acceptance template, otherwise the rejection one.
	''' [COMENTARIOS] is cleared because each request's reason goes into the table.
	''' </summary>
	Public Function NotificarRespuestaMultipleAProveedorPlantilla(CancelacionesInfo As List(Of CLS_FacturasCancelacion_Info), Aceptar As Boolean) As Boolean
		Try
			Dim EmisorRazonSocial As String = "Proveedor"
			' An empty list is treated like a missing one and fails before any setting is read.
			If (CancelacionesInfo Is Nothing OrElse CancelacionesInfo.Count <= 0) Then Throw New Exception("No se puede enviar el mensaje al proveedor porque no hay información de la factura a cancelar")

			Dim config As CLS_EstuderConfigurationInfo = New LORVAVEX.MINETRA.CoreFoundation.Estuder.DataLayer.CLS_CONFIG99().GetConfig
			If (config Is Nothing) Then Throw New Exception("No hay configuración disponible para realizar el envio del correo.")

			If (CONFIG.LicenseSerial = "XXX-XXX-XXX-XXX-XXX") Then
				'Checar si es versión de evaluación
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse String.IsNullOrWhiteSpace(config.SmtpLogin)) Then
					config.SmtpPass = String.Empty
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			Else
				If (String.IsNullOrWhiteSpace(config.SmtpServer) OrElse config.SmtpPort <= 0 OrElse
					String.IsNullOrWhiteSpace(config.SmtpLogin) OrElse
					String.IsNullOrWhiteSpace(config.SmtpPass)) Then
					Throw New Exception("No hay configuración disponible para realizar el envio del correo.")
				End If
			End If

			' Aceptar False picks the rejection design, the opposite sense of IsDecline in the
			' single-request methods.
			Dim EmailTemplate As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(If(Aceptar = False, "PlantillaDeRechazoDeCancelaciones", "PlantillaDeAceptacionDeCancelaciones"))
			If (EmailTemplate Is Nothing) Then Throw New Exception(String.Format("No esta definida la plantilla '{0}', favor de ir a definir Plantillas de mensajes en Configuración de NetBook", If(Aceptar = False, EmailTemplateNames.RechazarCancelacionDeProveedor, EmailTemplateNames.AceptarCancelacionDeProveedor)))

			Dim compania As CLS_CompaniaBAL = New CLS_CompaniaBAL
			' The table is built before the recipient loop, so a request with bad data fails the
			' whole send before any address is collected.
			Dim strTabla As String = GetPlantillaCancelacion(CancelacionesInfo)

			Dim mailArray As New List(Of String)

			For Each CancelacionInfo As CLS_FacturasCancelacion_Info In CancelacionesInfo
				' A request whose EmailEmisor is Nothing raises NullReferenceException here and
				' stops the whole notice.
				Dim a As String() = CancelacionInfo.EmailEmisor.Split(New [String]() {";"}, StringSplitOptions.RemoveEmptyEntries)
				For Each mail As String In a
					' Exists blocks an address already added from another request. Requests with
					' "a@x;b@x" and "b@x" give a@x and b@x once each.
					If (Not String.IsNullOrWhiteSpace(mail) AndAlso CLS_Email.IsValidEmailAddress(mail) = True AndAlso mailArray.Exists(Function(value) value = mail) = False) Then
						mailArray.Add(mail)
					End If
				Next
				' These replacements sit inside the loop, but only the first pass finds the
				' markers. Later passes change nothing, so the result is the same as doing them
				' once.
				EmailTemplate.Body = EmailTemplate.Body.Replace("[EMISOR]", compania.GetCompaniaInfo.RazonSocial)
				EmailTemplate.Body = EmailTemplate.Body.Replace("[FECHA]", FormatDateTime(Date.Now, DateFormat.LongDate))
				EmailTemplate.Body = EmailTemplate.Body.Replace("[RAZONSOCIAL]", EmisorRazonSocial)
			Next

			EmailTemplate.Body = EmailTemplate.Body.Replace("[HORA]", Date.Now.ToLongTimeString)
			EmailTemplate.Body = EmailTemplate.Body.Replace("[TABLA]", strTabla)
			EmailTemplate.Body = EmailTemplate.Body.Replace("[COMENTARIOS]", "")

			CLS_Email.SendEmailMessage(config.smtpServer, config.SmtpPort, config.SmtpLogin, config.SmtpPass, EmailTemplate.EmailSender, EmailTemplate.DisplayName, mailArray, EmailTemplate.Subject, EmailTemplate.Body, False, True, Nothing, config.SmtpSSL)
			Return True
		Catch ex As Exception
			Throw New Exception(String.Format("No se pudo enviar el correo, Detalle: '{0}'", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Devuelve una tabla con la información de las solicitudes de cancelación
	''' </summary>
	''' <param name="dt"></param>
	''' <returns></returns>
	Public Function GetPlantilla(dt As DataTable) As String
		' Expects the columns created by ConfiguracionTablaComprobantes. A missing column raises
		' ArgumentException, which is caught below and rethrown with the generic HTML-template
		' message.
		Try
			Dim html As New StringBuilder
			Dim fechaSolicitud As String
			Dim fecha As Date = Nothing

			' The style rules are scoped by the tg1 class, which only this table carries in this
			' output.
			html.AppendLine("<div style = ''><style>")
			html.AppendLine(".tg1{margin-left:3.4rex; margin-top:3.4rex;border-collapse:collapse;border-spacing:0;}")
			html.AppendLine(".tg1 td{border-color:black;border-style:solid;border-width:1px;font-family:Garamond, Times, serif;font-size:13px;overflow:hidden;padding:5px 2px;word-break:normal;}")
			html.AppendLine(".tg1 th{border-color:black;border-style:solid;border-width:1px;font-family:Garamond, Times, serif;font-size:13px;font-weight:bold;overflow:hidden;padding:5px 2px;word-break:normal;}")
			html.AppendLine(".tg1 .tg-yw4l{border-color:inherit;text-align:left;vertical-align:top}")
			html.AppendLine("</style><table class='tg1'>")
			html.AppendLine("<tr><th align = left colspan = 1 >RFC Proveedor</th><th align = left colspan = 1 >Razón Social Proveedor</th><th align = left colspan = 1 >Folio Fiscal</th>")
			html.AppendLine("<th align = left colspan = 1 >Monto Factura</th><th align = left colspan = 1 >Fecha Factura</th><th align = left colspan = 1 >Estatus Factura</th>")
			html.AppendLine("</tr>")


			' Rows are written in dt order, with no sorting and no HTML escaping; cell text goes
			' into the markup as it is.
			For Each linea As DataRow In dt.Rows

				' A blank date gives an empty cell. Otherwise CDate parses with the current
				' culture and ToShortDateString formats the same way, so unparsable text throws
				' and ends the whole table.
				If (String.IsNullOrWhiteSpace(linea("Fecha Factura").ToString())) Then
					fechaSolicitud = String.Empty
				Else
					fecha = CDate(linea("Fecha Factura").ToString)
					fechaSolicitud = fecha.ToShortDateString.ToString
				End If

				html.AppendLine("<tr>")
				' CDbl on an empty or DBNull amount throws, because the columns hold text. For
				' example, "1500" becomes 1500 and prints as the culture's currency with two
				' decimals.
				Dim monto As Double = CDbl(linea("Monto Factura"))
				html.AppendLine(String.Format("<td align = left colspan = 1> {0} </td>", linea("RFC Proveedor").ToString))
				html.AppendLine(String.Format("<td align = left colspan = 1> {0} </td>", linea("Razon Social Emisor").ToString))
				html.AppendLine(String.Format("<td align = left colspan = 1> {0} </td>", linea("UUID").ToString))
				html.AppendLine(String.Format("<td align = right colspan = 1> {0} </td>", monto.ToString("C2")))
				html.AppendLine(String.Format("<td align = left colspan = 1> {0} </td>", fechaSolicitud))
				' Enum.Parse with ignoreCase True accepts a member name in any case or a number,
				' so "enproceso" maps to EnProceso and then to "En Proceso". An unknown name
				' throws. A number with no named member parses and prints as an empty cell.
				html.AppendLine(String.Format("<td align = left colspan = 1> {0} </td>", GetEstatusCancelacion(DirectCast([Enum].Parse(GetType(CLS_ComprobanteInfo.eEstatusCancelacion), linea("Estatus de Cancelacion").ToString(), True), CLS_ComprobanteInfo.eEstatusCancelacion))))
				html.AppendLine("</tr>")

			Next
			html.AppendLine("</table>")
			html.AppendLine("</div>")

			Return html.ToString

		Catch ex As Exception
			Throw New Exception(String.Format("Ocurrió un error al tratar de generar la plantilla HTML para los comprobantes. {0}", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Maps each cancellation status to its Spanish label for the tables. Any value not listed
	''' yields an empty string rather than an error. It is Shared, so no instance is needed.
	''' </summary>
	Public Shared Function GetEstatusCancelacion(EstatusCancelacion As CLS_ComprobanteInfo.eEstatusCancelacion) As String
		Select Case EstatusCancelacion
			Case CLS_ComprobanteInfo.eEstatusCancelacion.Ninguno
				Return "Ninguno"
			Case CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado
				Return "Cancelado"
			Case CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoSinAceptacion
				Return "Cancelado sin Aceptacion"
			Case CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoConAceptacion
				Return "Cancelado con Aceptacion"
			Case CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion
				Return "Aceptacion Cancelado"
			Case CLS_ComprobanteInfo.eEstatusCancelacion.PlazoVencido
				Return "Plazo Vencido"
			Case CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso
				Return "En Proceso"
			Case CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudRechazada
				Return "Solicitud Rechazada"
			Case CLS_ComprobanteInfo.eEstatusCancelacion.RechazoCancelacion
				Return "Rechazo Cancelado"
			Case Else
				Return String.Empty
		End Select
	End Function

	''' <summary>
	''' Renders one request as a six-column table. The "Fecha de Solicitud" column shows today's
	''' short date, not the stored FechaSolicitud.
	''' </summary>
	Public Function GetPlantillaCancelacion(CancelacionInfo As CLS_FacturasCancelacion_Info) As String
		Try
			Dim strFechaSolicitud As String
			' OrElse stops before CDate on a blank value. A value equal to Date.MinValue also
			' gives an empty cell, and any other unparsable text throws.
			If (String.IsNullOrWhiteSpace(CancelacionInfo.FechaEmision) OrElse Date.MinValue = CDate(CancelacionInfo.FechaEmision)) Then
				strFechaSolicitud = String.Empty
			Else
				strFechaSolicitud = CDate(CancelacionInfo.FechaEmision).ToShortDateString.ToString
			End If
			Dim html As New StringBuilder("<div style = ''><style>")

			html.AppendLine()
			html.AppendLine(".tg3{margin-left:3.4rex; margin-top:3.4rex;border-collapse:collapse;border-spacing:0;}")
			html.AppendLine(".tg3 td{border-color:black;border-style:solid;border-width:1px;font-family:Garamond, Times, serif;font-size:13px;overflow:hidden;padding:5px 2px;word-break:normal;}")
			html.AppendLine(".tg3 th{border-color:black;border-style:solid;border-width:1px;font-family:Garamond, Times, serif;font-size:13px;font-weight:normal;overflow:hidden;padding:5px 2px;word-break:normal;}")
			html.AppendLine(".tg3 .tg-yw4l{border-color:inherit;text-align:left;vertical-align:top}")
			html.AppendLine("</style><table class='tg3'>")
			html.AppendLine("<tr><th align = left colspan = 1 >Folio Fiscal</th><th align = left colspan = 1 >Cliente Origen</th><th align = left colspan = 1 >Razón Social</th>")
			html.AppendLine("<th align = left colspan = 1 >Fecha de Emisión</th><th align = left colspan = 1 >Monto</th><th align = left colspan = 1 >Fecha de Solicitud</th>")
			html.AppendLine("</tr>")
			html.AppendLine("<tr>")

			html.AppendLine(String.Format("<td align = left colspan = 1>{0} </td>", CancelacionInfo.UUID.ToString))
			html.AppendLine(String.Format("<td align = left colspan = 1>{0} </td>", CancelacionInfo.RFCReceptor))
			html.AppendLine(String.Format("<td align = left colspan = 1>{0} </td>", CancelacionInfo.ReceptorRazonSocial.ToString))
			html.AppendLine(String.Format("<td align = left colspan = 1>{0}</td>", strFechaSolicitud))
			html.AppendLine(String.Format("<td align = right colspan = 1> {0}</td>", CancelacionInfo.Total.ToString("C2")))
			html.AppendLine(String.Format("<td align = left colspan = 1>{0}</td>", Date.Now.ToShortDateString.ToString))
			html.AppendLine("</tr>")

			html.AppendLine("</table>")
			html.AppendLine("</div>")

			Return html.ToString
		Catch ex As Exception
			Throw New Exception(String.Format("Ocurrió un error al tratar de generar la plantilla HTML para los comprobantes. {0}", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Renders several requests in one table with seven headers. Each request takes a six-cell data
	''' row, then a Comentarios header row, then a full-width row holding MotivoCancelacion.
	''' </summary>
	Public Function GetPlantillaCancelacion(CancelacionesInfo As List(Of CLS_FacturasCancelacion_Info)) As String
		Try
			Dim strFechaSolicitud As String
			Dim html As New StringBuilder("<div style = ''>")

			html.AppendLine()
			html.AppendLine(".tg3{margin-left:3.4rex; margin-top:3.4rex;border-collapse:collapse;border-spacing:0;}")
			html.AppendLine(".tg3 td{border-color:black;border-style:solid;border-width:1px;font-family:Garamond, Times, serif;font-size:13px;overflow:hidden;padding:5px 2px;word-break:normal;}")
			html.AppendLine(".tg3 th{border-color:black;border-style:solid;border-width:1px;font-family:Garamond, Times, serif;font-size:13px;font-weight:normal;overflow:hidden;padding:5px 2px;word-break:normal;}")
			html.AppendLine(".tg3 .tg-yw4l{border-color:inherit;text-align:left;vertical-align:top}")
			html.AppendLine("</style><table class='tg3'>")
			html.AppendLine("<tr><th align = left colspan = 1 >Folio Fiscal</th><th align = left colspan = 1 >Cliente Origen</th><th align = left colspan = 1 >Razón Social</th>")
			html.AppendLine("<th align = left colspan = 1 >Fecha de Emisión</th><th align = left colspan = 1 >Monto</th><th align = left colspan = 1 >Fecha de Solicitud</th><th align = left colspan = 1 >Comentarios</th>")
			html.AppendLine("</tr>")

			For Each cancelacionInfo As CLS_FacturasCancelacion_Info In CancelacionesInfo

				' Same date rule as the single-request table: blank or Date.MinValue gives an
				' empty cell, and unparsable text throws.
				If (String.IsNullOrWhiteSpace(cancelacionInfo.FechaEmision) OrElse Date.MinValue = CDate(cancelacionInfo.FechaEmision)) Then
					strFechaSolicitud = String.Empty
				Else
					strFechaSolicitud = CDate(cancelacionInfo.FechaEmision).ToShortDateString.ToString
				End If

				html.AppendLine("<tr>")
				html.AppendLine(String.Format("<td align = left colspan = 1>{0} </td>", cancelacionInfo.UUID.ToString))
				html.AppendLine(String.Format("<td align = left colspan = 1>{0} </td>", cancelacionInfo.RFCReceptor))
				html.AppendLine(String.Format("<td align = left colspan = 1>{0} </td>", cancelacionInfo.ReceptorRazonSocial.ToString))
				html.AppendLine(String.Format("<td align = left colspan = 1>{0}</td>", strFechaSolicitud))
				html.AppendLine(String.Format("<td align = right colspan = 1> {0}</td>", cancelacionInfo.Total.ToString("C2")))
				' Every row gets the same current date in long format, so this column reflects
				' when the mail is built.
				html.AppendLine(String.Format("<td align = left colspan = 1>{0}</td>", Date.Now.ToLongDateString.ToString))
				html.AppendLine("</tr>")
				html.AppendLine("<tr><th align = left colspan = 7>Comentarios</th></tr>")
				html.AppendLine(String.Format("<tr><td align = left colspan = 7>{0}</td>", cancelacionInfo.MotivoCancelacion))
				html.AppendLine("</tr>")
			Next

			html.AppendLine("</table>")
			html.AppendLine("</div>")

			Return html.ToString
		Catch ex As Exception
			Throw New Exception(String.Format("Ocurrió un error al tratar de generar la plantilla HTML para los comprobantes. {0}", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Devuelve una tabla que nos servira para mostrar las etq resultantes de la consulta de cfdis por rfc
	''' </summary>
	''' <returns></returns>
	Public Function ConfiguracionTablaComprobantes() As DataTable
		' Columns.Add with only a name creates String columns, so every value is stored as text
		' and readers convert it. GetPlantilla uses CDate and CDbl, ReponderSolicitudesCancelacion
		' uses implicit conversion and Enum.Parse, and the grouping uses Field(Of String). These
		' names are the keys those methods read, so renaming one means renaming it there too.
		Try
			Dim TablaCFDI As New DataTable

			TablaCFDI.Columns.Add("ID")
			TablaCFDI.Columns.Add("RFC Proveedor")
			TablaCFDI.Columns.Add("RFC Cliente")
			TablaCFDI.Columns.Add("UUID")
			TablaCFDI.Columns.Add("Fecha de Solicitud")
			TablaCFDI.Columns.Add("Razon Social Emisor")
			TablaCFDI.Columns.Add("Razon Social Receptor")
			TablaCFDI.Columns.Add("Fecha Factura")
			TablaCFDI.Columns.Add("Monto Factura")
			TablaCFDI.Columns.Add("Estatus de Cancelacion")
			TablaCFDI.Columns.Add("Email Emisor")
			TablaCFDI.Columns.Add("TIPO")
			TablaCFDI.Columns.Add("Motivo")
			TablaCFDI.Columns.Add("Folio Interno")

			Return TablaCFDI

		Catch ex As Exception
			Throw New Exception(String.Format("Ocurrió un error al tratar de crear las columnas a la tabla para consultar cfdis. {0}", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Looks up each UUID's request through CLS_FacturasCancelacion_BAL, in input order. Nothing or
	''' an empty list gives Nothing rather than an empty list. UUIDs with no request or with Id
	''' &lt;= 0 are left out, so the result can be shorter than the input.
	''' </summary>
	Public Function GetSolicitudes(UUIDs As List(Of String)) As List(Of CLS_FacturasCancelacion_Info)
		Try
			If (UUIDs Is Nothing OrElse UUIDs.Count <= 0) Then
				Return Nothing
			Else
				Dim solicitudes As List(Of CLS_FacturasCancelacion_Info) = New List(Of CLS_FacturasCancelacion_Info)
				Dim BAL As New CLS_FacturasCancelacion_BAL
				Dim solicitud As CLS_FacturasCancelacion_Info

				For Each UUID As String In UUIDs
					solicitud = BAL.GetCancelacionInfo(UUID)
					If Not (solicitud Is Nothing) AndAlso solicitud.Id > 0 Then
						solicitudes.Add(solicitud)
					End If
				Next
				Return solicitudes
			End If

		Catch ex As Exception
			Throw New Exception(String.Format("Ocurrió un error al obtener las solicitudes. {0}", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Answers every row of dt with the same accept or reject choice, supplier by supplier. Events
	''' run INICIO and NOTICE; each row then gets NOTICEs and two SEARCHCFDI updates, or one
	''' SEARCHCFDI error; then FIN or ERR, and RESUMEN last. A failure inside a row is reported and
	''' skipped. A failure outside a row, such as loading the XML config, ends the run with ERR.
	''' </summary>
	Public Sub ReponderSolicitudesCancelacion(ByRef CallBack As CLS_BackgroundCallBack, ByRef dt As DataTable, AceptacionSolicitudes As Boolean)
		Dim CancelacionIN As CLS_FacturasCancelacion_Info
		Dim dtnewrow As DataRow
		Try
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.INICIO})
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.NOTICE, .MssgGral = "El proceso de respuesta a solicitudes de cancelación se inicio.", .MssgDet = "Aceptar solicitudes de cancelación"})

			Dim ind As Integer = 0
			Dim emisor As String
			Dim emisorAnterior As String = String.Empty
			Dim LCancelaLista As List(Of CLS_FacturasCancelacion_Info)
			Dim cbal As CLS_Cancelacion_BAL
			Dim dtarray() As DataRow
			Dim Config As CLS_CancelacionConfig_Info

			' Loaded once for the run and reused for every RFC lookup below.
			Config = LoadXMLConfig()

			' Grouping by supplier RFC lets one summary mail go to each supplier. Field(Of String)
			' needs String columns, which ConfiguracionTablaComprobantes provides.
			Dim groupEmisor = dt.AsEnumerable().GroupBy(Function(row) row.Field(Of String)("RFC Proveedor"))

			ind = 0

			For Each itemGroup In groupEmisor
				LCancelaLista = New List(Of CLS_FacturasCancelacion_Info)
				cbal = New CLS_Cancelacion_BAL
				' The group's rows are fetched again with a filter expression. Doubling single
				' quotes keeps an RFC containing a quote valid inside the expression, and a null
				' key becomes an empty string.
				dtarray = dt.Select(String.Format("[{0}]='{1}'", "RFC Proveedor", If(itemGroup.Key, String.Empty).Replace("'", "''")))

				For i = 0 To dtarray.Length - 1
					dtnewrow = dtarray(i)
					Try

						' The connection switches only when the client RFC changes. emisorAnterior
						' persists across groups, so a new group with the same client RFC keeps
						' the current connection and cbal.
						emisor = Convert.ToString(dtnewrow("RFC Cliente"))
						If emisor <> emisorAnterior Then
							' This rewrites the global CONFIG. If it throws, the row is reported
							' as failed and the next row tries again, because emisorAnterior was
							' not updated.
							ChangeConfigConnectionFromRFC(emisor, Config)
							' cbal is renewed after the switch and is the instance that sends the
							' group summary below.
							cbal = New CLS_Cancelacion_BAL
							emisorAnterior = emisor
						End If

						' copiar datos para crear un objeto CLS_FacturasCancelacion_Info
						CancelacionIN = New CLS_FacturasCancelacion_Info
						' The assignments rely on implicit conversion from the row's text values;
						' a blank ID or amount throws here and the row is skipped.
						CancelacionIN.Id = dtnewrow("ID")
						CancelacionIN.RFCEmisor = dtnewrow("RFC Proveedor")
						CancelacionIN.RFCReceptor = dtnewrow("RFC Cliente")
						CancelacionIN.UUID = dtnewrow("UUID")
						CancelacionIN.FechaSolicitud = dtnewrow("Fecha de Solicitud")
						CancelacionIN.EmisorRazonSocial = dtnewrow("Razon Social Emisor")
						CancelacionIN.ReceptorRazonSocial = dtnewrow("Razon Social Receptor")
						CancelacionIN.FechaEmision = dtnewrow("Fecha Factura")
						CancelacionIN.Total = dtnewrow("Monto Factura")
						' This Enum.Parse call is case-sensitive, unlike the one in GetPlantilla,
						' so the status text must match a member name or a number exactly.
						CancelacionIN.EstatusCancelacion = [Enum].Parse(GetType(CLS_ComprobanteInfo.eEstatusCancelacion), dtnewrow("Estatus de Cancelacion"))
						CancelacionIN.EmailEmisor = dtnewrow("Email Emisor")
						CancelacionIN.MotivoCancelacion = Convert.ToString(dtnewrow("Motivo"))

						CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.NOTICE, .MssgGral = "Procesando solicitud: ", .MssgDet = CancelacionIN.UUID})
						' EnviarNotificacion is False, so no per-request mail goes out. An empty
						' returned message counts as success and puts the request on the group's
						' summary list.
						Dim Mensaje As String = ResponderSolicitud(CallBack, CancelacionIN, AceptacionSolicitudes, CLS_FacturasCancelacion_Info.eTipoCancelacion.ReceptorAProveedor, dtnewrow("TIPO"), False)
						If (String.IsNullOrWhiteSpace(Mensaje)) Then
							LCancelaLista.Add(CancelacionIN)
						End If

						' The supplier's stored addresses are refreshed for every row, whether or
						' not the answer succeeded. Failures there are reported through the
						' callback and do not stop the row.
						ActualizarEmailsProveedor(CallBack, CancelacionIN.RFCEmisor, dtnewrow("Email Emisor"))

						' ind is the running row position across all groups, so the listener can
						' match each update to its row. Both SEARCHCFDI events carry it; the
						' second holds the returned message in MssgGral when there is one.
						CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.SEARCHCFDI, .MssgGral = ConfigSatelite.CancelaCFDI.eStep.SEARCHCFDI.GetDescription, .MssgDet = CancelacionIN.UUID, .StrValue = [Enum].GetName(GetType(CLS_ComprobanteInfo.eEstatusCancelacion), CancelacionIN.EstatusCancelacion), .IntValue = ind})
						CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.SEARCHCFDI, .MssgGral = IIf(String.IsNullOrWhiteSpace(Mensaje), ConfigSatelite.CancelaCFDI.eStep.SEARCHCFDI.GetDescription, Mensaje), .MssgDet = CancelacionIN.UUID, .StrValue = [Enum].GetName(GetType(CLS_ComprobanteInfo.eEstatusCancelacion), CancelacionIN.EstatusCancelacion), .IntValue = ind})

					Catch ex As Exception
						CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.SEARCHCFDI, .MssgGral = String.Format("Ocurrió un inconveniente al enviar la solicitud '{0}'", ex.Message), .MssgDet = If([Enum].IsDefined(GetType(CLS_ComprobanteInfo.eEstatusCancelacion), Convert.ToString(dtnewrow("Estatus de Cancelacion"))), True, False), .IntValue = ind})
					Finally
						' Incrementing in Finally keeps ind aligned with the row count even when a
						' row fails.
						ind += 1
					End Try
				Next

				' This notice fires even when the group has nothing to summarise. A failure of the
				' summary mail is not caught per group, so it ends the run and later groups are
				' left unanswered.
				CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.NOTICE, .MssgGral = "Enviando resumen de proceso por correo", .MssgDet = String.Empty})
				' The summary is sent only when at least one row in the group was answered.
				If (LCancelaLista.Count > 0) Then cbal.NotificarRespuestaMultipleAProveedorPlantilla(LCancelaLista, AceptacionSolicitudes)
				LCancelaLista = New List(Of CLS_FacturasCancelacion_Info)
			Next

			' FIN is raised only when every group finished without an uncaught exception.
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.FIN, .MssgGral = "El proceso de respuesta a solicitudes de cancelación fue finalizado correctamente"})
		Catch ex As Exception
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.ERR, .MssgError = String.Format("Se ha generado un error al responder las solicitudes de cancelación '{0}'", ex.Message)})
		Finally
			' RESUMEN is raised after FIN or ERR on every path.
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.RESUMEN})
		End Try
	End Sub

	''' <summary>
	''' Answers one request. It returns an empty string on success, or a message saying why the
	''' request was skipped or why the notice failed. A missing request or Id &lt;= 0 returns
	''' Nothing, which callers treat like success. In production mode the answer goes to the fiscal
	''' service through CLS_CancelacionCFDI; otherwise the request is marked locally and saved. The
	''' EmailEmisor parameter is appended to the recipient list used for the optional notice.
	''' </summary>
	Private Function ResponderSolicitud(ByVal CallBack As CLS_BackgroundCallBack, ByVal CancelacionIN As CLS_FacturasCancelacion_Info, ByVal Aceptar As Boolean, ByVal Tipo As CLS_FacturasCancelacion_Info.eTipoCancelacion, ByVal EmailEmisor As String, ByVal EnviarNotificacion As Boolean) As String
		Try

			Dim config As CLS_CancelacionConfig_Info = LoadXMLConfig()
			Dim mensaje As String = Nothing

			' Checked before anything else runs, so no service call or save happens for such a
			' request.
			If (CancelacionIN Is Nothing OrElse CancelacionIN.Id <= 0) Then
				Return Nothing
			End If

			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.NOTICE, .MssgGral = "Procesando solicitud: ", .MssgDet = CancelacionIN.UUID})

			Dim config_general As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak.CLS_GeneralConfigInfo
			Dim bal_comprobante As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_ComprobanteBAL
			Dim BAL_CancelacionCFDI As LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
			Dim BAL_Cancelacion As New CLS_FacturasCancelacion_BAL
			' ASIGNAR LOS BAL
			Dim BAL_Supplier As New CLS_SupplierBAL

			BAL_CancelacionCFDI = New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_CancelacionCFDI
			Dim BAL_Bandeja As New CLS_Cancelacion_BAL
			Dim BAL_Configuracion As New LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer.CLS_GeneralConfigBAL
			Dim ConfigENT As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak.CLS_GeneralConfigInfo

			Dim RFC As String
			If (Tipo <> CLS_FacturasCancelacion_Info.eTipoCancelacion.ProveedorAReceptor) Then
				RFC = CancelacionIN.RFCReceptor
			Else
				RFC = CancelacionIN.RFCEmisor
			End If

			' The general configuration decides between the production service and the local save.
			' When it is Nothing, neither runs, yet the notice below is still attempted.
			ConfigENT = BAL_Configuracion.LoadGeneralConfiguracion

			' Only a request still EnProceso is answered. The guards run in this order and the
			' first one that fails gives the returned message; an already answered request, for
			' example, returns the "ya fue atendida" text with its folio and supplier RFC.
			If (CancelacionIN Is Nothing) Then
				Return "No se recupero informacion de la factura"
			ElseIf (CancelacionIN.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso) Then
				Return String.Format("La solicitud de cancelación ya fue atendida. Folio: {0}-{1}, RFC: {2}", CancelacionIN.FolioSerie, CancelacionIN.FolioNumber, CancelacionIN.RFCEmisor)
			ElseIf (String.IsNullOrWhiteSpace(CancelacionIN.RFCEmisor)) Then
				Return String.Format("El certificado para el comprobante con UUID '{0}' no se encuentra.", CancelacionIN.UUID)
			ElseIf (String.IsNullOrWhiteSpace(CancelacionIN.MotivoCancelacion)) Then
				Return "El motivo carece de argumento"
			End If

			' For ProveedorAReceptor the client's address is used, and for any other type the
			' supplier's. The extra addresses follow after "; ", so "a@x" plus "b@y" gives "a@x;
			' b@y", and a blank first part leaves only the extra addresses.
			Dim EmailEnvio As String = If(Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.ProveedorAReceptor, CancelacionIN.EmailReceptor, CancelacionIN.EmailEmisor)

			If (String.IsNullOrWhiteSpace(EmailEnvio) = False) Then
				EmailEnvio += (String.Format("; {0}", EmailEmisor))
			Else
				EmailEnvio = EmailEmisor
			End If

			If (ConfigENT IsNot Nothing) Then
				' In production the service call receives the UUID and the reason; the local
				' fields such as FechaCancelacion are not set on this path.
				If (ConfigENT.CFDIEnProduccion = True) Then
					If (Aceptar = True) Then
						BAL_CancelacionCFDI.AceptarCancelacion(CancelacionIN.UUID, CancelacionIN.MotivoCancelacion)
					Else
						BAL_CancelacionCFDI.RechazarCancelacion(CancelacionIN.UUID, CancelacionIN.MotivoCancelacion)
					End If
				Else
					' Outside production the answer is simulated. The request is stamped with the
					' current time, the logged-in user and the type. It is marked Aceptada or
					' Rechazada and AceptacionCancelacion or RechazoCancelacion, then saved
					' through CLS_FacturasCancelacion_BAL.
					CancelacionIN.FechaCancelacion = Date.Now
					CancelacionIN.UsuarioEstatus = gUsuario.Login
					CancelacionIN.Tipo = Tipo
					CancelacionIN.Estatus = IIf(Aceptar = True, CLS_MotivoCancelacion.eEstatus.Aceptada, CLS_MotivoCancelacion.eEstatus.Rechazada)
					CancelacionIN.EstatusCancelacion = IIf(Aceptar = True, CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion, CLS_ComprobanteInfo.eEstatusCancelacion.RechazoCancelacion)

					BAL_Cancelacion.Save(CancelacionIN)
				End If
			End If

			Try
				' EmailEmisor is overwritten on the request object itself. The caller's object,
				' later used for ReponderSolicitudesCancelacion's summary mail, therefore carries
				' the merged list.
				CancelacionIN.EmailEmisor = EmailEnvio
				' The admin address is appended with a bare ";", giving for example "a@x;
				' b@y;admin@z".
				If Not (config Is Nothing) AndAlso Not String.IsNullOrEmpty(config.GeneralConfig.AdminEmail) Then CancelacionIN.EmailEmisor &= ";" & config.GeneralConfig.AdminEmail

				' The notice is sent with IsDecline False, which selects the acceptance design. A
				' notice error does not undo the answer already given; it becomes the returned
				' message, so the caller counts the request as failed even though the service or
				' save step ran.
				If (EnviarNotificacion) Then BAL_Bandeja.NotificarRespuestaAProveedorPlantilla(CancelacionIN, False, CancelacionIN.MotivoCancelacion)
			Catch ex As Exception
				mensaje += ex.Message
			End Try

			' IIf turns a blank message into an empty string. mensaje starts as Nothing, and
			' appending to it works because VB string concatenation treats Nothing as empty.
			Return IIf(String.IsNullOrWhiteSpace(mensaje), String.Empty, mensaje)

		Catch ex As Exception
			' Any other failure is reported as ERR, and the Boolean False is returned as the text
			' "False". Callers see a non-empty message and treat the request as failed.
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.ERR, .MssgError = ex.Message})
			Return False
		End Try

	End Function

	''' <summary>
	''' Keeps the supplier record's addresses in line with the addresses seen on a request. Nothing
	''' is saved when the incoming list is blank, the supplier is not found, it has no stored
	''' address, or both lists match once semicolons are removed ("a@x;" against "a@x"). Errors are
	''' reported as ERR through the callback and never rethrown.
	''' </summary>
	Private Sub ActualizarEmailsProveedor(ByVal CallBack As CLS_BackgroundCallBack, ByVal EmisorRFC As String, ByVal EmailEmisor As String)
		Try
			Dim SupplierBAL As New CLS_SupplierBAL
			Dim SupplierENT As CLS_SupplierInfo
			Dim Cad As New Dictionary(Of String, String)
			Dim emailsCadena As String

			' The lookup happens before the blank check, so a blank incoming list still costs one
			' query.
			SupplierENT = SupplierBAL.GetEntityObjectByRfc(EmisorRFC)

			If String.IsNullOrWhiteSpace(EmailEmisor) Then
				Exit Sub
			End If

			If (SupplierENT Is Nothing) OrElse (String.IsNullOrWhiteSpace(SupplierENT.Email)) OrElse (SupplierENT.Email.Replace(";", String.Empty) = EmailEmisor.Replace(";", String.Empty)) Then
				Exit Sub
			Else
				' Both lists are split on comma, semicolon and space. A stored address is kept
				' only when it also appears in the incoming list, and each incoming address is
				' added once, so the saved value holds the incoming addresses. Example: stored
				' "a@x;b@x" and incoming "b@x;c@x" give "b@x;c@x". Presence is tested against
				' the whole addresses already added, and empty pieces are dropped by the split.
				Dim emailsOriginales() As String = SupplierENT.Email.Split(New Char() {","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
				Dim emailsNuevosArray() As String = EmailEmisor.Split(New Char() {","c, ";"c, " "c}, StringSplitOptions.RemoveEmptyEntries)
				emailsCadena = String.Empty
				For Each strOriginal As String In emailsOriginales
					For Each strNuevo As String In emailsNuevosArray
						'Agregando Correos
						If (strOriginal = strNuevo AndAlso Array.IndexOf(emailsCadena.Split(";"c), strOriginal) < 0) Then
							If (Not String.IsNullOrWhiteSpace(emailsCadena)) Then
								emailsCadena &= ";"
							End If
							emailsCadena &= strOriginal
						ElseIf (strOriginal <> strNuevo AndAlso Array.IndexOf(emailsCadena.Split(";"c), strNuevo) < 0) Then
							If (Not String.IsNullOrWhiteSpace(emailsCadena)) Then
								emailsCadena &= ";"
							End If
							emailsCadena &= strNuevo
						End If
					Next
				Next
				' The merged text replaces the stored value and is saved only on this branch.
				SupplierENT.Email = emailsCadena
				SupplierBAL.Save(SupplierENT)
			End If
		Catch ex As Exception
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.ERR, .MssgError = ex.Message})
		End Try
	End Sub

	''' <summary>
	''' Decides from the configured limits whether a request should be declined automatically, and
	''' writes the reason into the request passed ByRef. TypeRejectPrevious "Year" compares years.
	''' Any other value compares month numbers alone, so months of different years are compared as
	''' if they were in one year.
	''' </summary>
	Private Function ValidarPlazoRechazo(ByRef Cancelacion As CLS_FacturasCancelacion_Info, ByVal config As CLS_CancelacionConfig_Info) As Boolean
		Try
			Dim Y1 As Integer
			Dim Y2 As Integer

			' FechaEmision and FechaSolicitud are converted to Date implicitly. Text that cannot
			' be read as a date throws, and the Catch rethrows it with a fixed message.
			Dim DateEmision As Date = Cancelacion.FechaEmision
			Dim DateSolicitud As Date = Cancelacion.FechaSolicitud

			If (config.GeneralConfig.TypeRejectPrevious = "Year") Then
				Y1 = DateEmision.Year()
				Y2 = Date.Now.Year
			Else
				Y1 = DateEmision.Month()
				Y2 = Date.Now.Month
			End If

			' In year mode with RejectPrevious 1, an invoice from an earlier year gives Y2 - 1 >=
			' Y1, sets the overdue reason and returns True. In month mode, emission month 3 and
			' current month 5 give 4 >= 3, which is also True.
			If ((Y2 - config.GeneralConfig.RejectPrevious) >= Y1) Then
				Cancelacion.MotivoCancelacion = ConfigSatelite.CancelaCFDI.eMotivoCancelacion.DeclinadaConTiempoSobrepasado
				Return True
			Else
				' This branch is reached only when Y1 > Y2 - RejectPrevious, so the inner year
				' test always holds here. The hour window then needs between RejectAfterHours and
				' 72 hours since the request; with RejectAfterHours 24 it matches at 30 hours but
				' not at 80. True is returned whether or not the window matched; False comes only
				' when RejectAfterHours is zero or less.
				If (config.GeneralConfig.RejectAfterHours > 0) Then
					If (Y1 > (Y2 - config.GeneralConfig.RejectPrevious)) Then
						If ((DateDiff(DateInterval.Hour, DateSolicitud, Date.Now) >= config.GeneralConfig.RejectAfterHours) AndAlso (DateDiff(DateInterval.Hour, DateSolicitud, Date.Now) <= 72)) Then
							Cancelacion.MotivoCancelacion = ConfigSatelite.CancelaCFDI.eMotivoCancelacion.LimiteDeHorasAlcanzado
						End If
					End If
					Return True
				Else
					Return False
				End If
			End If
		Catch ex As Exception
			Throw New Exception(String.Format("Ocurrió un error al crear el archivo XML de aceptacion. Error '{0}'", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Accepts every given request, filling a blank reason with motivo and adding email as extra
	''' recipients. As an Async Sub, callers cannot await it or catch its exceptions; completion is
	''' signalled only by the FIN or ERR event.
	''' </summary>
	Public Async Sub ReponderSolicitudes(CallBack As CLS_BackgroundCallBack, solicitudes As List(Of CLS_FacturasCancelacion_Info), motivo As String, email As String)
		Try
			Dim con As Stopwatch = Stopwatch.StartNew
			Dim tasks As List(Of Task(Of CLS_FacturasCancelacion_Info)) = New List(Of Task(Of CLS_FacturasCancelacion_Info))
			Dim existenErrores As Boolean = False
			For Each cancelacion As CLS_FacturasCancelacion_Info In solicitudes
				Try
					' Fired once per request before its answer starts; the detail text is fixed.
					CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.NOTICE, .MssgGral = "Respondiendo a solicitudes de cancelación", .MssgDet = "3, 5 segundos"})
					If String.IsNullOrWhiteSpace(cancelacion.MotivoCancelacion) Then cancelacion.MotivoCancelacion = motivo
					' The answer runs inside this call, since ResponderSolicitudAsync completes
					' synchronously, so requests are answered one after another rather than in
					' parallel.
					Dim t1 As Task(Of CLS_FacturasCancelacion_Info) = ResponderSolicitudAsync(CallBack, cancelacion, True, CLS_FacturasCancelacion_Info.eTipoCancelacion.ReceptorAProveedor, email)
					tasks.Add(t1)
				Catch ex As Exception
					Console.WriteLine(ex.Message)
				End Try
			Next

			' All tasks are already complete, so WhenAll returns their results at once, in list
			' order.
			Dim results = Await Task.WhenAll(tasks)

			For Each rest In results
				' A Nothing result marks a request whose answer returned a message. It changes
				' only the FIN wording, not the flow.
				If rest Is Nothing Then
					existenErrores = True
					Continue For
				End If
				' The matching request is found by UUID, but only a bare SEARCHCFDI event is
				' fired, with no UUID or status in it.
				Dim Solicitud = solicitudes.Find(Function(valor) valor.UUID = rest.UUID)
				If Solicitud IsNot Nothing Then
					Dim compareCancelacion = rest
					CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.SEARCHCFDI})
				End If
			Next

			con.Stop()
			' Elapsed.Seconds is the seconds component (0 to 59), not the total, so a run of 75
			' seconds prints 15.
			Console.WriteLine(con.Elapsed.Seconds)

			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.FIN, .MssgGral = If(existenErrores, "El proceso de respuesta a solicitudes de cancelación fue finalizado", "El proceso de respuesta a solicitudes de cancelación fue finalizado correctamente")})
		Catch ex As Exception
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.ERR, .MssgError = String.Format("Se ha generado un error al responder las solicitudes de cancelación '{0}'", ex.Message)})
		End Try
	End Sub

	''' <summary>
	''' The motivo parameter carries the address list given to ReponderSolicitudes and goes into
	''' ResponderSolicitud's extra-address slot, with the notice switched on. On success the request
	''' object itself is returned, so the caller can match it by UUID.
	''' </summary>
	Private Async Function ResponderSolicitudAsync(CallBack As CLS_BackgroundCallBack, cancelacion As CLS_FacturasCancelacion_Info, blnAceptacion As Boolean, tipoCancelacion As CLS_FacturasCancelacion_Info.eTipoCancelacion, motivo As String) As Task(Of CLS_FacturasCancelacion_Info)
		' There is no Await in this function, so it runs synchronously on the caller's thread and
		' returns a task that is already complete, or Nothing when the answer returned an error message.
		Dim mensaje As String = ResponderSolicitud(CallBack, cancelacion, blnAceptacion, tipoCancelacion, motivo, True)
		If Not String.IsNullOrWhiteSpace(mensaje) Then
			CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = ConfigSatelite.CancelaCFDI.eStep.ERR, .MssgError = String.Format("{0}: {1}", cancelacion.UUID, mensaje)})
			Return Nothing
		End If
		Return cancelacion
	End Function

#Region "Métodos habilitados para el autoconfig"

	''' <summary>
	''' Points the global CONFIG at another project. With ProjectId &gt; 0 it looks the project up
	''' in the local system store and falls back to the license service. On a hit with Id &gt; 0 it
	''' rewrites the name, license data, code and the three connection strings, and returns True.
	''' ProjectId zero or less, no project, or any exception gives False, and exceptions are
	''' swallowed without a message.
	''' </summary>
	Public Function ChangeConfig99Connection(ProjectId As Integer) As Boolean
		Try
			If (ProjectId > 0) Then
				Dim seviceProxy As New CLS_LicenseServiceProxy
				seviceProxy.LicenseServiceActive()
				Dim Project As CLS_ProjectInfo = New CLS_Project().GetProjectFromSys(ProjectId)
				If (Project Is Nothing) Then
					Project = seviceProxy.GetProject(ProjectId)
				End If

				If (Project IsNot Nothing AndAlso Project.Id > 0) Then
					With CONFIG
						.ProjectName = Project.ConfigurationName
						.LicenseSerial = Project.LicenseSerial
						.LicenseObjectId = Project.LicenseObjectId
						.ProjectCode = Project.Id
						.SystemConnectionString = SqlHelper.BuildSQLConnectionString(Project.EbookServer, Project.EbookUser, Project.EbookPassword, Project.EbookDatabase)
						.EstuderConnectionString = SqlHelper.BuildSQLConnectionString(Project.EstuderServer, Project.EstuderUser, Project.EstuderPassword, Project.EstuderDatabase)
						.PassConnectionString = SqlHelper.BuildSQLConnectionString(Project.PasswordServer, Project.PasswordUser, Project.PasswordPassword, Project.PasswordDatabase)
						' The CONN_STRING_* fields are copied from the fresh values, so both names
						' point at the same databases. An exception part-way through this With
						' block leaves the fields set so far changed, and the method returns
						' False.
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
	''' Builds the cancellation settings for the current project. It requires the company record,
	''' hands LoadOrSaveFromFile a default with one project entry (company RFC and current
	''' ProjectCode), and normalises the project list.
	''' </summary>
	Public Function LoadXMLConfig() As CLS_CancelacionConfig_Info
		Try

			Dim Company As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo
			' Without a company record nothing is loaded, and the error is thrown wrapped in the
			' configuration-load message.
			If (Company Is Nothing) Then Throw New Exception("El sistema no esta configurado. No hay ningún proveedor definido.")

			Dim entFromText As CLS_CancelacionConfig_Info = New CLS_CancelacionConfig_Info()
			entFromText.ProjectsConfig = New List(Of CancelacionConfigProjectsConfig)
			entFromText.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = Company.Rfc, .ProjectId = CONFIG.ProjectCode})
			' The file name is keyed by the project code, so ProjectCode 7 uses
			' Cancelacion_Config_7.xml and each project keeps its own settings.
			entFromText = entFromText.LoadOrSaveFromFile(String.Format("Cancelacion_Config_{0}.xml", CONFIG.ProjectCode))

			' A list with zero or one entry is reset to the single default, so a lone entry for
			' another RFC or project in the file is replaced by the company's own.
			If (entFromText.ProjectsConfig.Count <= 1) Then
				entFromText.ProjectsConfig.Clear()
				entFromText.ProjectsConfig.Add(New CancelacionConfigProjectsConfig With {.RFC = Company.Rfc, .ProjectId = CONFIG.ProjectCode})
			End If

			' With several projects configured, Attemps is forced to 0 on every load, whatever the
			' file says.
			If (entFromText.ProjectsConfig.Count > 1) Then
				entFromText.GeneralConfig.Attemps = 0
			End If

			Return entFromText
		Catch ex As Exception
			Throw New Exception(String.Format("Ocurrió un error al cargar la configuración del servicio. {0}", ex.Message))
		End Try
	End Function

	''' <summary>
	''' Finds the project entry whose RFC equals the client RFC exactly and switches the connection
	''' to it. If the switch fails but the entry names the current project, processing carries on
	''' with the current connection.
	''' </summary>
	Private Sub ChangeConfigConnectionFromRFC(RFC As String, Config As CLS_CancelacionConfig_Info)
		Dim pconfig As CancelacionConfigProjectsConfig = Config.ProjectsConfig.Find(Function(p) p.RFC = RFC)
		If Not (pconfig Is Nothing) Then
			' A project other than the current one that cannot be loaded raises an error, so no
			' request is answered against the previous project.
			If Not ChangeConfig99Connection(pconfig.ProjectId) AndAlso pconfig.ProjectId <> CONFIG.ProjectCode Then
				Throw New Exception(String.Format("No se pudo cargar el proyecto configurado para el rfc '{0}'.", RFC))
			End If
		Else
			' With several projects, the RFC is reported as unregistered; with one or none, the
			' message says no project is set up for it. Because LoadXMLConfig keeps a single entry
			' with the company RFC when the file has one or none, only that RFC can pass in that
			' case.
			If (Config.ProjectsConfig.Count > 1) Then
				Throw New Exception(String.Format("El rfc '{0}' no se encuentra registrado para el envió automático de CFDIs.", RFC))
			Else
				Throw New Exception(String.Format("No hay proyectos configurados para realizar el envió automático del rfc '{0}'.", RFC))
			End If
		End If
	End Sub

#End Region
#Region "Definiciones recomendadas"
	''' <summary>
	''' Template names used as lookup keys for CLS_EmailTemplate.GetEmailTemplate.
	''' PlantillaDeCorreoConDisenAceptacion and PlantillaDeCorreoConDiseñoAceptacion hold the same
	''' text. The designed-template methods pass these values as string literals rather than through
	''' the constants.
	''' </summary>
	Public Structure EmailTemplateNames
		Public Const PlantillaDeCorreoConDisenoConsulta As String = "PlantillaDeConsultaDeCancelaciones"
		Public Const PlantillaDeCorreoConDisenAceptacion As String = "PlantillaDeAceptacionDeCancelaciones"


		Public Const SolicitudCancelacionFacturas As String = "SolicitudCancelacionFacturas"
		Public Const ConsultaCancelacionFacturas As String = "ConsultaCancelacionFacturas"
		Public Const AceptarCancelacionDeProveedor As String = "AceptarCancelacionDeProveedor"
		Public Const RechazarCancelacionDeProveedor As String = "RechazarCancelacionDeProveedor"
		Public Const PlantillaDeCorreoConDiseñoAceptacion As String = "PlantillaDeAceptacionDeCancelaciones"
		Public Const PlantillaDeCorreoConDiseñoRechazo As String = "PlantillaDeRechazoDeCancelaciones"
	End Structure

#End Region

End Class
End Namespace
