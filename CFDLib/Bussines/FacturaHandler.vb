Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Net
Imports System.Text

Namespace Bussines

    ''' <summary>
    ''' Calls the cancellation and status services of the PACs (InvoiceOne, Edicom, ComercioDigital).
    ''' Each call is an HTTP POST of form fields to {PacServiceUrl}/{PAC}/{operation}
    ''' (PacTestServiceUrl when the CFDI is not in production); the PAC answers with a Response
    ''' element holding either the status fields or an Error.
    ''' </summary>
    Public Class FacturaHandler

        ''' <summary>What a PAC answers about a CFDI after a cancel, answer or status call.</summary>
        Public Class CfdiStatusInfo
            ''' <summary>
            ''' UUID, RfcEmisor and RfcReceptor are copied from the caller's arguments, never read
            ''' from the PAC's answer, except in ConsultaPendientes, where UUID and RfcEmisor come
            ''' from each Solicitud element.
            ''' </summary>
            Public Property UUID As String
            Public Property RfcEmisor As String
            Public Property RfcReceptor As String
            ''' <summary>
            ''' ToStatus fills these from the Response child of the same name; CStr of a missing
            ''' XElement gives Nothing, so an omitted field stays Nothing, not an empty text.
            ''' </summary>
            Public Property CodigoEstatus As String
            Public Property Estatus As String
            Public Property EsCancelable As String
            Public Property EstatusCancelacion As String
            Public Property AcuseXml As String
            ''' <summary>
            ''' In ToStatus this is the call's local time when the answer has no Fecha.
            ''' Date.TryParse overwrites its target even on failure, so an unreadable Fecha gives
            ''' Date.MinValue.
            ''' </summary>
            Public Property Fecha As Date
            ''' <summary>
            ''' ConsultaPendientes sets this from its PAC argument; the other calls take it from the
            ''' answer.
            ''' </summary>
            Public Property PAC As String
        End Class

        ''' <summary>A service address from the application settings, else from the environment.</summary>
        Public Shared Function GetServiceUrl(key As String) As String
            ' Application settings win over the environment, and a whitespace-only value counts as
            ' missing in both.
            Dim value As String = ConfigurationManager.AppSettings(key)
            If String.IsNullOrWhiteSpace(value) Then value = Environment.GetEnvironmentVariable(key)
            If String.IsNullOrWhiteSpace(value) Then Throw New Exception(String.Format("No se ha configurado la dirección del servicio <{0}>.", key))
            ' Trailing slashes are cut so Post never builds a double slash; "base/" and "base"
            ' both give "base/Edicom/status".
            Return value.TrimEnd("/"c)
        End Function

        ''' <summary>
        ''' Every call to a PAC goes through here. The URL base depends on produccion, so test and
        ''' production requests can never share a service address.
        ''' </summary>
        Private Function Post(pac As String, operation As String, produccion As Boolean, fields As NameValueCollection) As XElement
            ' For example, pac "Edicom", operation "status" and produccion False give the
            ' PacTestServiceUrl value followed by "/Edicom/status".
            Dim url As String = String.Format("{0}/{1}/{2}", GetServiceUrl(If(produccion, "PacServiceUrl", "PacTestServiceUrl")), pac, operation)
            ' This writes into the caller's collection, so the fields passed in come back changed.
            fields("produccion") = If(produccion, "1", "0")
            Using client As New WebClient()
                client.Encoding = Encoding.UTF8
                ' UploadValues sends the fields form-encoded; network and HTTP errors surface as
                ' exceptions that the public wrappers rethrow with their prefix.
                Dim answer As String = Encoding.UTF8.GetString(client.UploadValues(url, "POST", fields))
                ' An answer that is not well-formed XML throws here.
                Dim response As XElement = XElement.Parse(answer)
                ' An Error child fails the whole call even if status fields are also present; its
                ' text becomes the exception message.
                If response.Element("Error") IsNot Nothing Then Throw New Exception(response.Element("Error").Value)
                Return response
            End Using
        End Function

        Private Function ToStatus(response As XElement, uuid As String, rfcEmisor As String, rfcReceptor As String) As CfdiStatusInfo
            Dim fecha As Date = Date.Now
            If response.Element("Fecha") IsNot Nothing Then Date.TryParse(response.Element("Fecha").Value, fecha)
            Return New CfdiStatusInfo With {
                .UUID = uuid, .RfcEmisor = rfcEmisor, .RfcReceptor = rfcReceptor,
                .Estatus = CStr(response.Element("Estatus")),
                .CodigoEstatus = CStr(response.Element("CodigoEstatus")),
                .EsCancelable = CStr(response.Element("EsCancelable")),
                .EstatusCancelacion = CStr(response.Element("EstatusCancelacion")),
                .AcuseXml = CStr(response.Element("AcuseXml")),
                .PAC = CStr(response.Element("PAC")),
                .Fecha = fecha}
        End Function

        ''' <summary>
        ''' A new collection each call, so the fields added by one request never carry over into
        ''' another.
        ''' </summary>
        Private Shared Function Credentials(usuario As String, password As String) As NameValueCollection
            Return New NameValueCollection From {{"usuario", usuario}, {"password", password}}
        End Function

        ''' <summary>
        ''' fields already holds the credentials and any PAC-specific fields; assigning by key
        ''' replaces a value of the same name rather than adding a second one.
        ''' </summary>
        Private Function Cancela(pac As String, produccion As Boolean, fields As NameValueCollection, rfcEmisor As String, rfcReceptor As String, total As Double, uuid As String, motivo As String, folioSustitucion As String) As CfdiStatusInfo
            fields("rfcEmisor") = rfcEmisor
            fields("rfcReceptor") = rfcReceptor
            ' Invariant culture keeps the decimal point, so 1234.5 is sent as "1234.5" even where
            ' the current culture writes "1234,5".
            fields("total") = total.ToString(Globalization.CultureInfo.InvariantCulture)
            fields("uuid") = uuid
            fields("motivo") = motivo
            ' A Nothing folio is sent as an empty field, so the key is present in every cancel
            ' request.
            fields("folioSustitucion") = If(folioSustitucion, String.Empty)
            Return ToStatus(Post(pac, "cancel", produccion, fields), uuid, rfcEmisor, rfcReceptor)
        End Function

        ''' <summary>
        ''' Unlike the cancel calls, a status query sends only the credentials and the invoice's
        ''' identifying fields, no certificate.
        ''' </summary>
        Private Function Consulta(pac As String, produccion As Boolean, usuario As String, password As String, rfcEmisor As String, rfcReceptor As String, uuid As String, total As Double) As CfdiStatusInfo
            Dim fields As NameValueCollection = Credentials(usuario, password)
            fields("rfcEmisor") = rfcEmisor
            fields("rfcReceptor") = rfcReceptor
            fields("total") = total.ToString(Globalization.CultureInfo.InvariantCulture)
            fields("uuid") = uuid
            Return ToStatus(Post(pac, "status", produccion, fields), uuid, rfcEmisor, rfcReceptor)
        End Function

        Private Shared Function PfxFields(usuario As String, password As String, pfxFile As Byte(), pfxPassword As String) As NameValueCollection
            Dim fields As NameValueCollection = Credentials(usuario, password)
            ' With no PFX the field is sent empty; otherwise the file's bytes go as Base64 text.
            fields("certificado") = If(pfxFile Is Nothing, String.Empty, Convert.ToBase64String(pfxFile))
            fields("passwordCertificado") = pfxPassword
            Return fields
        End Function

        ''' <summary>
        ''' Each public call catches any exception and throws a new one with its own name before the
        ''' message, so the original type and stack trace are lost.
        ''' </summary>
        Public Function InvoiceOneCancelaCFDI(CFDIEnProduccion As Boolean, Usuario As String, Password As String, RfcEmisor As String, RfcReceptor As String, Total As Double, UUID As String, PfxFile As Byte(), PfxPassword As String, MotivoCancelacion As String, FolioSustitucion As String) As CfdiStatusInfo
            Try
                Return Cancela("InvoiceOne", CFDIEnProduccion, PfxFields(Usuario, Password, PfxFile, PfxPassword), RfcEmisor, RfcReceptor, Total, UUID, MotivoCancelacion, FolioSustitucion)
            Catch ex As Exception
                Throw New Exception("InvoiceOneCancelaCFDI: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Here UUID comes before Total, the reverse of InvoiceOneCancelaCFDI, so positional
        ''' callers must follow each signature.
        ''' </summary>
        Public Function EdicomCancelaCFDI(CFDIEnProduccion As Boolean, Usuario As String, Password As String, RfcEmisor As String, RfcReceptor As String, UUID As String, Total As Double, PfxFile As Byte(), PfxPassword As String, MotivoCancelacion As String, FolioSustitucion As String) As CfdiStatusInfo
            Try
                Return Cancela("Edicom", CFDIEnProduccion, PfxFields(Usuario, Password, PfxFile, PfxPassword), RfcEmisor, RfcReceptor, Total, UUID, MotivoCancelacion, FolioSustitucion)
            Catch ex As Exception
                Throw New Exception("EdicomCancelaCFDI: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' ComercioDigital's call for CFDI 3.3 and later: key and certificate go as Base64 with the
        ''' key's password; From and Bcc receive the PAC's notice. The motive is 02 (errors without
        ''' a relation), the only one this call takes.
        ''' </summary>
        Public Function ComercioDigitalCancelaCFDI33(CFDIEnProduccion As Boolean, Usuario As String, Password As String, ListaCfdi As String, RfcEmisor As String, UUID As String, PasswordKey As String, KeyBase64 As String, CertificadoBase64 As String, EmailFrom As String, EmailBcc As String, RfcReceptor As String, Total As Double, TipoComprobante As String) As CfdiStatusInfo
            Try
                ' ComercioDigital's key, certificate and mail fields go in beside the credentials
                ' before Cancela adds the common cancel fields.
                Dim fields As NameValueCollection = Credentials(Usuario, Password)
                fields("lista") = ListaCfdi
                fields("key") = KeyBase64
                fields("cer") = CertificadoBase64
                fields("passwordKey") = PasswordKey
                fields("from") = EmailFrom
                fields("bcc") = EmailBcc
                fields("tipoComprobante") = TipoComprobante
                Return Cancela("ComercioDigital", CFDIEnProduccion, fields, RfcEmisor, RfcReceptor, Total, UUID, "02", String.Empty)
            Catch ex As Exception
                Throw New Exception("ComercioDigitalCancelaCFDI33: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' UUID comes before the RFCs here, unlike EdicomConsultaCFDI.
        ''' </summary>
        Public Function InvoiceOneConsultaCFDI(CFDIEnProduccion As Boolean, Usuario As String, Password As String, UUID As String, RfcEmisor As String, RfcReceptor As String, Total As Double) As CfdiStatusInfo
            Try
                Return Consulta("InvoiceOne", CFDIEnProduccion, Usuario, Password, RfcEmisor, RfcReceptor, UUID, Total)
            Catch ex As Exception
                Throw New Exception("InvoiceOneConsultaCFDI: " & ex.Message)
            End Try
        End Function

        Public Function EdicomConsultaCFDI(CFDIEnProduccion As Boolean, Usuario As String, Password As String, RfcEmisor As String, RfcReceptor As String, UUID As String, Total As Double) As CfdiStatusInfo
            Try
                Return Consulta("Edicom", CFDIEnProduccion, Usuario, Password, RfcEmisor, RfcReceptor, UUID, Total)
            Catch ex As Exception
                Throw New Exception("EdicomConsultaCFDI: " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' The receiver's answer to a cancellation request: accepted (the CFDI is cancelled) or
        ''' rejected (it stays valid).
        ''' </summary>
        Public Function AceptarRechazarCancelacion(PAC As String, CFDIEnProduccion As Boolean, Usuario As String, Password As String, RfcReceptor As String, UUID As String, Aceptar As Boolean) As CfdiStatusInfo
            ' The PAC is chosen by the caller's PAC argument, which becomes the URL segment after
            ' the base address.
            Try
                Dim fields As NameValueCollection = Credentials(Usuario, Password)
                fields("rfcReceptor") = RfcReceptor
                fields("uuid") = UUID
                fields("respuesta") = If(Aceptar, "Aceptacion", "Rechazo")
                ' The respond request carries no issuer RFC, so the result's RfcEmisor is an empty
                ' text.
                Return ToStatus(Post(PAC, "respond", CFDIEnProduccion, fields), UUID, String.Empty, RfcReceptor)
            Catch ex As Exception
                Throw New Exception("AceptarRechazarCancelacion: " & ex.Message)
            End Try
        End Function

        ''' <summary>The cancellation requests that wait for this receiver's answer.</summary>
        Public Function ConsultaPendientes(PAC As String, CFDIEnProduccion As Boolean, Usuario As String, Password As String, RfcReceptor As String) As List(Of CfdiStatusInfo)
            Try
                Dim fields As NameValueCollection = Credentials(Usuario, Password)
                fields("rfcReceptor") = RfcReceptor
                Dim pendientes As New List(Of CfdiStatusInfo)
                ' Descendants finds Solicitud elements at any depth under Response; an answer with
                ' none gives an empty list, not an error.
                For Each solicitud As XElement In Post(PAC, "pending", CFDIEnProduccion, fields).Descendants("Solicitud")
                    Dim fecha As Date = Date.Now
                    ' This runs for every request, so a missing or unreadable Fecha leaves
                    ' Date.MinValue rather than the current time.
                    Date.TryParse(CStr(solicitud.Element("Fecha")), fecha)
                    ' Only the identifying fields are filled. The status is fixed to "En proceso"
                    ' and the other status properties stay Nothing.
                    pendientes.Add(New CfdiStatusInfo With {.UUID = CStr(solicitud.Element("UUID")), .RfcEmisor = CStr(solicitud.Element("RfcEmisor")),
                                   .RfcReceptor = RfcReceptor, .EstatusCancelacion = "En proceso", .Fecha = fecha, .PAC = PAC})
                Next
                Return pendientes
            Catch ex As Exception
                ' The message keeps only the inner text, so a failure in Post or in parsing cannot
                ' be told apart by type.
                Throw New Exception("ConsultaPendientes: " & ex.Message)
            End Try
        End Function

    End Class

End Namespace
