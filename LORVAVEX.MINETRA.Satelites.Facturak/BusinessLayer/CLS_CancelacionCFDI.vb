Imports System.Globalization
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace BusinessLayer

    ''' <summary>
    ''' The answers to cancellation requests: this company's answer to its suppliers' requests
    ''' (accept/reject at the PAC named in the general configuration), the clients' answers to this
    ''' company's requests (read from SAT's status service), the requests waiting at the PAC, and the
    ''' notices sent by mail.
    ''' </summary>
    Public Class CLS_CancelacionCFDI

        ''' <summary>The invoicing screens' functions (set by the callers; kept for them).</summary>
        Public Property InvoiceFunctions As Object
        ''' <summary>The link to Guardata (set by the callers; kept for them).</summary>
        Public Property Interface2Guardata As Object

        ''' <summary>UUIDs whose status changed in the last query.</summary>
        Public Property LastConsultedUUIDs As New List(Of String)
        ''' <summary>Every UUID the last query looked at.</summary>
        Public Property TotalLastConsultedUUIDs As New List(Of String)

        ''' <summary>
        ''' The same string goes to every BAL that the instance methods build (configuration,
        ''' requests, series, folios, company, CFDIs, books), so changing it moves all of them to
        ''' another database.
        ''' </summary>
        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        Private Function Config() As CLS_GeneralConfigInfo
            ' The configuration is read again on every call, so configuration changes made between
            ' operations take effect on the next call.
            Dim info As CLS_GeneralConfigInfo = New CLS_GeneralConfigBAL With {.ConnectionString = ConnectionString}.LoadGeneralConfiguracion()
            If info Is Nothing Then Throw New Exception("No se ha definido la configuración general.")
            ' Side effect: the global MOD_General.gGeneralConfig is overwritten with the
            ' configuration read last.
            MOD_General.gGeneralConfig = info
            Return info
        End Function

        Private Function Cancelaciones() As CLS_FacturasCancelacion_BAL
            ' A fresh BAL on each call; callers that need one object for reading and saving keep
            ' it in a local.
            Return New CLS_FacturasCancelacion_BAL With {.ConnectionString = ConnectionString}
        End Function

        ''' <summary>The PAC service CFDLib calls for the configured PAC.</summary>
        Public Shared Function PacService(PAC As CLS_GeneralConfigInfo.ePSECFDI) As String
            ' Edicom and ConsultoriaEnSistemas share the "Edicom" service; every other value,
            ' including ComercioDigital's neighbours and values with no case, falls to
            ' "InvoiceOne".
            Select Case PAC
                Case CLS_GeneralConfigInfo.ePSECFDI.Edicom, CLS_GeneralConfigInfo.ePSECFDI.ConsultoriaEnSistemas : Return "Edicom"
                Case CLS_GeneralConfigInfo.ePSECFDI.ComercioDigital : Return "ComercioDigital"
                Case Else : Return "InvoiceOne"
            End Select
        End Function

        Private Shared Function Plain(text As String) As String
            ' Null becomes "", then the text is trimmed, lowercased and decomposed, and the accent
            ' marks are dropped. For example, " Cancelable con Aceptación " becomes "cancelable
            ' con aceptacion".
            Dim normalized As String = If(text, String.Empty).Trim().ToLowerInvariant().Normalize(NormalizationForm.FormD)
            Return New String(normalized.Where(Function(c) CharUnicodeInfo.GetUnicodeCategory(c) <> UnicodeCategory.NonSpacingMark).ToArray())
        End Function

#Region "Estatus"

        ''' <summary>SAT's EsCancelable text as the enum.</summary>
        Public Shared Function GetEnumEsCancelable(EsCancelable As String) As CLS_ComprobanteInfo.eEsCancelable
            Dim text As String = Plain(EsCancelable)
            ' Checked first because "cancelable con aceptacion" also starts with "cancelable" and
            ' would otherwise become sin aceptación.
            If text.Contains("con aceptacion") Then Return CLS_ComprobanteInfo.eEsCancelable.Cancelable_con_aceptaci_n
            If text.StartsWith("cancelable") Then Return CLS_ComprobanteInfo.eEsCancelable.Cancelable_sin_aceptaci_n
            ' "No cancelable" does not start with "cancelable", so it ends here, as do empty and
            ' unknown texts.
            Return CLS_ComprobanteInfo.eEsCancelable.No_Cancelable
        End Function

        ''' <summary>SAT's EstatusCancelacion text (or its number) as the enum; empty is Ninguno.</summary>
        Public Shared Function GetEnumEstatusCancelacion(EstatusCancelacion As String) As CLS_ComprobanteInfo.eEstatusCancelacion
            Dim text As String = Plain(EstatusCancelacion)
            Dim number As Integer
            ' Numeric text is cast straight to the enum with no range check, so "7" gives the
            ' value 7.
            If Integer.TryParse(text, number) Then Return CType(number, CLS_ComprobanteInfo.eEstatusCancelacion)
            ' Matching works on the plain text, so "Cancelado sin aceptación" and "CANCELADO SIN
            ' ACEPTACION" give the same result.
            Select Case text
                Case "" : Return CLS_ComprobanteInfo.eEstatusCancelacion.Ninguno
                Case "en proceso" : Return CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso
                Case "cancelado sin aceptacion" : Return CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoSinAceptacion
                Case "cancelado con aceptacion" : Return CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoConAceptacion
                ' Both wordings of an expired term map to PlazoVencido.
                Case "plazo vencido", "cancelado por plazo vencido" : Return CLS_ComprobanteInfo.eEstatusCancelacion.PlazoVencido
                Case "solicitud rechazada" : Return CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudRechazada
                Case "cancelado" : Return CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado
                Case Else : Return CLS_ComprobanteInfo.eEstatusCancelacion.Ninguno
            End Select
        End Function

        ''' <summary>The text shown for a status (its number or the enum).</summary>
        Public Shared Function GetEstatusCancelacion(EstatusCancelacion As Object) As String
            ' Numeric strings such as "3" pass IsNumeric and are converted by CInt; Nothing,
            ' DBNull and non-numeric values give an empty text.
            If EstatusCancelacion Is Nothing OrElse IsDBNull(EstatusCancelacion) OrElse Not IsNumeric(EstatusCancelacion) Then Return String.Empty
            Select Case CType(CInt(EstatusCancelacion), CLS_ComprobanteInfo.eEstatusCancelacion)
                Case CLS_ComprobanteInfo.eEstatusCancelacion.Ninguno : Return "Ninguno"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado : Return "Cancelado"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoSinAceptacion : Return "Cancelado sin aceptación"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoConAceptacion : Return "Cancelado con aceptación"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion : Return "Aceptación de cancelación"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.PlazoVencido : Return "Plazo vencido"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso : Return "En proceso"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudRechazada : Return "Solicitud rechazada"
                Case CLS_ComprobanteInfo.eEstatusCancelacion.RechazoCancelacion : Return "Rechazo de cancelación"
                ' A number without a case is shown as it is; for example, 99 gives "99".
                Case Else : Return CStr(EstatusCancelacion)
            End Select
        End Function

        ''' <summary>True when the status means the CFDI is cancelled at SAT.</summary>
        Public Shared Function IsCancelled(EstatusCancelacion As CLS_ComprobanteInfo.eEstatusCancelacion) As Boolean
            ' AceptacionCancelacion, the status Responder records when this company accepts,
            ' counts as cancelled. RechazoCancelacion, SolicitudRechazada, EnProceso and Ninguno
            ' do not.
            Select Case EstatusCancelacion
                Case CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado, CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoSinAceptacion,
                     CLS_ComprobanteInfo.eEstatusCancelacion.CanceladoConAceptacion, CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion,
                     CLS_ComprobanteInfo.eEstatusCancelacion.PlazoVencido
                    Return True
                Case Else
                    Return False
            End Select
        End Function

#End Region

#Region "Respuesta a proveedores"

        Public Function AceptarCancelacion(UUID As String, Motivo As String) As Boolean
            Return Responder(UUID, Motivo, True)
        End Function

        Public Function RechazarCancelacion(UUID As String, Motivo As String) As Boolean
            Return Responder(UUID, Motivo, False)
        End Function

        ''' <summary>The same answers for the request given by its document number (NUM_DOC).</summary>
        Public Function AceptarCancelacion(Id As Integer, Motivo As String) As Boolean
            ' When no record has that Id, ?. passes Nothing as the UUID instead of throwing here.
            Return Responder(Cancelaciones().GetEntityObject(Id)?.UUID, Motivo, True)
        End Function

        Public Function RechazarCancelacion(Id As Integer, Motivo As String) As Boolean
            Return Responder(Cancelaciones().GetEntityObject(Id)?.UUID, Motivo, False)
        End Function

        ''' <summary>
        ''' Sends the answer to a supplier's pending request to the PAC and records it: a CONSREC
        ''' folio is used, the folio count must not pass the folios bought, and in test mode nothing
        ''' is sent. The request gets its new status and a history line.
        ''' </summary>
        Private Function Responder(UUID As String, Motivo As String, Aceptar As Boolean) As Boolean
            Dim bal As CLS_FacturasCancelacion_BAL = Cancelaciones()
            ' The checks run in order: the record exists, it is a supplier's request, and it is
            ' still EnProceso. All three come before the configuration or the PAC is touched.
            Dim info As CLS_FacturasCancelacion_Info = bal.GetCancelacionInfo(UUID)
            If info Is Nothing Then Throw New Exception(String.Format("No se encontró la solicitud de cancelación del UUID {0}.", UUID))
            If info.Tipo <> CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteAProveedor Then
                Throw New Exception(String.Format("El UUID {0} no es una solicitud de cancelación recibida.", UUID))
            End If
            If info.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso Then
                Throw New Exception(String.Format("La solicitud de cancelación ya fue atendida. Folio: {0}-{1}, RFC: {2}", info.FolioSerie, info.FolioNumber, info.RFCEmisor))
            End If
            Dim general As CLS_GeneralConfigInfo = Config()
            ' This throw sits outside the Try, so it reaches the caller without the
            ' AceptarCancelacion/RechazarCancelacion prefix.
            If Not general.CFDIEnProduccion Then Throw New Exception("Sin respuesta de cancelación. (Modo Prueba)")

            Dim transaction As New CLS_SqlCommandWithTransaction(ConnectionString)
            Try
                ' The CONSREC series is read inside the transaction; its Serie and NextFolio go
                ' into the history line below. VerifySeriesCancelacionRecibidas sets this series
                ' up.
                Dim serie As CLS_SerieInfo = New CLS_SerieBAL With {.ConnectionString = ConnectionString}.GetSerieFolio("CONSREC", 0, transaction)
                If serie Is Nothing Then Throw New Exception(String.Format("No se encontró la serie {0}.", "CONSREC"))
                Dim folios As CLS_FoliosControlInfo = New CLS_FoliosControlBAL With {.ConnectionString = ConnectionString}.GetFoliosControl(transaction)
                ' Equal counts still pass. For example, 100 bought and 100 consumed continues,
                ' while 101 consumed throws; a missing control record also throws.
                If folios Is Nothing OrElse folios.FolioConsumidos > folios.FoliosComprados Then Throw New Exception("No hay folios disponibles. Favor de verificar.")

                Dim credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(general.PSECFDI)
                ' The PAC is called while the transaction is open. If the call throws, the Catch
                ' rolls back and nothing is recorded.
                Dim status As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo = New CFDLib.Bussines.FacturaHandler().AceptarRechazarCancelacion(
                    PacService(general.PSECFDI), general.CFDIEnProduccion, credentials.Username, credentials.Password, info.RFCReceptor, info.UUID, Aceptar)

                transaction.CommitTransaction()
                transaction.Dispose()
                ' Cleared so that if the Save below fails, the Catch does not roll back a
                ' transaction that is already committed.
                transaction = Nothing

                info.EstatusCancelacion = If(Aceptar, CLS_ComprobanteInfo.eEstatusCancelacion.AceptacionCancelacion, CLS_ComprobanteInfo.eEstatusCancelacion.RechazoCancelacion)
                info.Estatus = If(Aceptar, CLS_FacturasCancelacion_Info.eEstatusValkye.CANCELADO, CLS_FacturasCancelacion_Info.eEstatusValkye.VIGENTE).ToString()
                ' Falls back to local time when the PAC returns no status object.
                info.FechaCancelacion = If(status IsNot Nothing, status.Fecha, Date.Now)
                info.UsuarioEstatus = If([GLOBAL].gUsuario Is Nothing, String.Empty, [GLOBAL].gUsuario.Login)
                ' A blank motive keeps the one already stored.
                If Not String.IsNullOrWhiteSpace(Motivo) Then info.MotivoCancelacion = Motivo
                If info.Details Is Nothing Then info.Details = New List(Of CLS_FacturasCancelacion_Info.DetailsInfo)
                ' The history line holds the CONSREC folio as read and the PAC number as an
                ' integer.
                info.Details.Add(New CLS_FacturasCancelacion_Info.DetailsInfo With {.FechaConsulta_ = Date.Now, .Usuario_ = info.UsuarioEstatus,
                                 .FolioSerie_ = serie.Serie, .FolioNumber_ = CStr(serie.NextFolio), .UUID_ = info.UUID, .PSECFDI_ = CInt(general.PSECFDI)})
                ' Saved after the commit, outside the transaction; the PAC answer is already sent
                ' at this point.
                bal.Save(info)
                Return True
            Catch ex As Exception
                If transaction IsNot Nothing Then
                    transaction.RollBackTransaction()
                    transaction.Dispose()
                End If
                ' Every failure inside the Try comes back with the operation name in front of its
                ' message.
                Throw New Exception(String.Format("{0}: {1}", If(Aceptar, "AceptarCancelacion", "RechazarCancelacion"), ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Brings the suppliers' requests waiting at the PAC into the book (as requests to answer)
        ''' and checks at SAT the book's open requests the PAC no longer lists. Returns False in
        ''' test mode, where the PAC is not asked.
        ''' </summary>
        Public Function ConsultarRespuestasPendientesAProveedores(UUIDsRevisados As List(Of String), ForzarConsulta As Boolean) As Boolean
            ' Both lists are reset, so they describe only this call; in test mode they stay empty
            ' and False is returned.
            LastConsultedUUIDs = New List(Of String)
            TotalLastConsultedUUIDs = New List(Of String)
            Dim general As CLS_GeneralConfigInfo = Config()
            If Not general.CFDIEnProduccion Then Return False
            ' The company RFC is both the receiver stored on new requests and the RFC whose
            ' pending requests the PAC is asked for.
            Dim rfc As String = New CLS_CompaniaBAL With {.ConnectionString = ConnectionString}.GetCompaniaInfo()?.Rfc
            If String.IsNullOrWhiteSpace(rfc) Then Throw New Exception("No se ha definido el RFC de la compañía.")
            Dim credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(general.PSECFDI)
            Dim pendientes As List(Of CFDLib.Bussines.FacturaHandler.CfdiStatusInfo) = New CFDLib.Bussines.FacturaHandler().ConsultaPendientes(
                PacService(general.PSECFDI), general.CFDIEnProduccion, credentials.Username, credentials.Password, rfc)
            Dim bal As CLS_FacturasCancelacion_BAL = Cancelaciones()

            For Each pendiente As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo In pendientes
                ' Counted before the skip test, so UUIDs that were already reviewed still appear
                ' in TotalLastConsultedUUIDs.
                TotalLastConsultedUUIDs.Add(pendiente.UUID)
                If UUIDsRevisados IsNot Nothing AndAlso Not ForzarConsulta AndAlso UUIDsRevisados.Contains(pendiente.UUID) Then Continue For
                ' Only UUIDs not yet in the book create a record; existing records are left
                ' untouched here.
                If bal.GetCancelacionInfo(pendiente.UUID) Is Nothing Then
                    ' Issuer, folio and total are not set; AutoCompletarInformacionComprobantes
                    ' fills them later from the received CFDIs.
                    bal.Save(New CLS_FacturasCancelacion_Info With {.Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteAProveedor,
                             .UUID = pendiente.UUID, .RFCReceptor = rfc, .FechaSolicitud = pendiente.Fecha,
                             .FechaSolicitudCancelacion = pendiente.Fecha, .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso,
                             .EsCancelable = CLS_ComprobanteInfo.eEsCancelable.Cancelable_con_aceptaci_n,
                             .Estatus = CLS_FacturasCancelacion_Info.eEstatusValkye.VIGENTE.ToString()})
                    LastConsultedUUIDs.Add(pendiente.UUID)
                End If
                ' Records the UUID in the caller's list, so later calls skip it unless
                ' ForzarConsulta is set.
                If UUIDsRevisados IsNot Nothing AndAlso Not UUIDsRevisados.Contains(pendiente.UUID) Then UUIDsRevisados.Add(pendiente.UUID)
            Next

            ' Upper-cased on both sides, so a UUID stored in lower case still matches the PAC's
            ' list.
            Dim listed As New HashSet(Of String)(pendientes.Select(Function(p) p.UUID.ToUpperInvariant()))
            For Each abierta As CLS_FacturasCancelacion_Info In bal.GetList("Tipo = @Tipo AND EstatusCancelacion = @Estatus",
                    "@Tipo", CInt(CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteAProveedor), "@Estatus", CInt(CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso))
                ' Skips requests the PAC still lists. It also skips those with no issuer RFC or a
                ' total of 0 or less, because ActualizarDesdeSAT sends both to SAT.
                If listed.Contains(abierta.UUID.ToUpperInvariant()) OrElse String.IsNullOrWhiteSpace(abierta.RFCEmisor) OrElse abierta.Total <= 0 Then Continue For
                TotalLastConsultedUUIDs.Add(abierta.UUID)
                ' Counted in LastConsultedUUIDs only when SAT gives a different status.
                If ActualizarDesdeSAT(bal, abierta) Then LastConsultedUUIDs.Add(abierta.UUID)
            Next
            ' True also when nothing is pending or nothing changed.
            Return True
        End Function

#End Region

#Region "Respuestas de clientes"

        ''' <summary>
        ''' Asks SAT about this company's requests still waiting for the client's answer (all, or
        ''' those in UUIDs; with Horas above 0 only the ones requested that many hours ago or more)
        ''' and records the answers. UUIDs already in UUIDsRevisados are skipped unless forced; the
        ''' ones asked are added to it.
        ''' </summary>
        Public Function ConsultarRespuestasPendientesDeClientes(Horas As Integer, UUIDsRevisados As List(Of String), UUIDs As List(Of String), ForzarConsulta As Boolean, Optional CallBack As CLS_BackgroundCallBack = Nothing) As Boolean
            LastConsultedUUIDs = New List(Of String)
            TotalLastConsultedUUIDs = New List(Of String)
            Dim bal As CLS_FacturasCancelacion_BAL = Cancelaciones()
            ' Only this company's requests that are still EnProceso are candidates; answered ones
            ' are never asked again.
            Dim pendientes As List(Of CLS_FacturasCancelacion_Info) = bal.GetList("Tipo = @Tipo AND EstatusCancelacion = @Estatus",
                "@Tipo", CInt(CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteDeCliente), "@Estatus", CInt(CLS_ComprobanteInfo.eEstatusCancelacion.EnProceso))
            For Each pendiente As CLS_FacturasCancelacion_Info In pendientes
                ' A Nothing or empty UUIDs list means no filter.
                If UUIDs IsNot Nothing AndAlso UUIDs.Count > 0 AndAlso Not UUIDs.Contains(pendiente.UUID) Then Continue For
                ' Example with Horas = 24: a request made 5 hours ago is later than now minus 24
                ' hours and is skipped, while one made 30 hours ago is asked.
                If Horas > 0 AndAlso pendiente.FechaSolicitud > Date.Now.AddHours(-Horas) Then Continue For
                ' Unlike the supplier query, skipped UUIDs are not counted in
                ' TotalLastConsultedUUIDs; forced ones are still asked.
                If UUIDsRevisados IsNot Nothing Then
                    If UUIDsRevisados.Contains(pendiente.UUID) AndAlso Not ForzarConsulta Then Continue For
                    If Not UUIDsRevisados.Contains(pendiente.UUID) Then UUIDsRevisados.Add(pendiente.UUID)
                End If
                TotalLastConsultedUUIDs.Add(pendiente.UUID)
                If CallBack IsNot Nothing Then CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.MssgGral = "Consultando estatus en el SAT", .MssgDet = pendiente.UUID})
                If ActualizarDesdeSAT(bal, pendiente) Then LastConsultedUUIDs.Add(pendiente.UUID)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Reads the request's CFDI at SAT, adds a history line and, when the cancellation is no
        ''' longer in process, stores the new status (also in the issued CFDI). True when it changed.
        ''' </summary>
        Private Function ActualizarDesdeSAT(bal As CLS_FacturasCancelacion_BAL, info As CLS_FacturasCancelacion_Info) As Boolean
            ' SAT is asked with the request's own issuer, receiver, total and UUID, so incomplete
            ' records give incomplete queries.
            Dim status As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(info.RFCEmisor, info.RFCReceptor, info.Total, info.UUID)
            Dim nuevo As CLS_ComprobanteInfo.eEstatusCancelacion = GetEnumEstatusCancelacion(status.EstatusCancelacion)
            ' When EstatusCancelacion is empty or unknown but Estado reads "Cancelado", the
            ' request is treated as Cancelado.
            If nuevo = CLS_ComprobanteInfo.eEstatusCancelacion.Ninguno AndAlso Plain(status.Estado) = "cancelado" Then nuevo = CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado
            If info.Details Is Nothing Then info.Details = New List(Of CLS_FacturasCancelacion_Info.DetailsInfo)
            ' A history line is added on every query, changed or not, and the save below always
            ' runs so the line is kept.
            info.Details.Add(New CLS_FacturasCancelacion_Info.DetailsInfo With {.FechaConsulta_ = Date.Now, .UUID_ = info.UUID,
                             .Usuario_ = If([GLOBAL].gUsuario Is Nothing, String.Empty, [GLOBAL].gUsuario.Login), .FolioSerie_ = info.FolioSerie, .FolioNumber_ = info.FolioNumber})
            ' Ninguno never replaces a stored status. For example, a stored EnProceso with SAT
            ' answering "En proceso" is not a change.
            Dim changed As Boolean = nuevo <> CLS_ComprobanteInfo.eEstatusCancelacion.Ninguno AndAlso nuevo <> info.EstatusCancelacion
            If changed Then
                info.EstatusCancelacion = nuevo
                ' SolicitudRechazada, for example, gives VIGENTE and leaves FechaCancelacion as it
                ' was.
                info.Estatus = If(IsCancelled(nuevo), CLS_FacturasCancelacion_Info.eEstatusValkye.CANCELADO, CLS_FacturasCancelacion_Info.eEstatusValkye.VIGENTE).ToString()
                If IsCancelled(nuevo) Then info.FechaCancelacion = Date.Now
                ' The issued CFDI carries the status too when the project invoices with Facturak.
                If info.Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteDeCliente AndAlso MOD_Funciones.GetSatelliteAlert(ConnectionString, "Facturak") Is Nothing Then
                    Dim comprobanteBAL As New CLS_ComprobanteBAL With {.ConnectionString = ConnectionString}
                    Dim comprobante As CLS_ComprobanteInfo = comprobanteBAL.GetComprobanteByUUID(info.UUID)
                    If comprobante IsNot Nothing Then
                        ' SAT's raw texts are passed on, not the enum, together with the CFDI's
                        ' own PSECFDICAN.
                        comprobanteBAL.SetComprobanteEstatusCancelacion(comprobante, New CFDLib.Bussines.FacturaHandler.CfdiStatusInfo With {
                            .Estatus = status.Estado, .EsCancelable = status.EsCancelable, .EstatusCancelacion = status.EstatusCancelacion}, comprobante.PSECFDICAN)
                    End If
                End If
            End If
            bal.Save(info)
            Return changed
        End Function

#End Region

        ''' <summary>
        ''' Fills the requests to answer that lack the CFDI's data (issuer, folio, total...) from the
        ''' received CFDIs book; without that book there is nothing to fill them from.
        ''' </summary>
        Public Sub AutoCompletarInformacionComprobantes()
            ' The received CFDIs are the only source of the missing data, so without that book
            ' nothing is done.
            If Not New CoreFoundation.eBook.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}.ChkifBookExists(DataLayer.CLS_ComprobanteDAL.ReceivedBookName) Then Exit Sub
            Dim bal As CLS_FacturasCancelacion_BAL = Cancelaciones()
            Dim recibidos As New CLS_ReceivedComprobanteBAL With {.ConnectionString = ConnectionString}
            ' Takes supplier requests missing any of issuer RFC, folio number or total, whatever
            ' their status.
            For Each info As CLS_FacturasCancelacion_Info In bal.GetList("Tipo = @Tipo AND (RFCEmisor IS NULL OR RFCEmisor = '' OR FolioNumber IS NULL OR FolioNumber = '' OR Total IS NULL OR Total = 0)",
                                                                         "@Tipo", CInt(CLS_FacturasCancelacion_Info.eTipoCancelacion.RespuestaPendienteAProveedor))
                Dim cfdi As CLS_ComprobanteInfo = recibidos.GetComprobante(info.UUID)
                ' A UUID with no received CFDI stays incomplete and is tried again on the next
                ' call.
                If cfdi Is Nothing Then Continue For
                info.RFCEmisor = cfdi.EmisorRFC
                info.EmisorRazonSocial = cfdi.EmisorName
                info.RFCReceptor = cfdi.ReceptorRfc
                info.ReceptorRazonSocial = cfdi.ReceptorName
                info.FolioSerie = cfdi.FolioSeries
                info.FolioNumber = cfdi.FolioNumber
                info.Total = cfdi.Total
                info.FechaEmision = cfdi.InvoiceDate
                ' Only the first character of the TypeCFD name is stored.
                info.TipoComprobante = CType(recibidos.GetCFDTypeByOperType(cfdi.OperationType), TypeCFD).ToString().Substring(0, 1)
                info.ComprobanteBookId = cfdi.ComprobanteBookId
                info.ComprobanteId = cfdi.Id
                info.OperacionBookId = cfdi.OperationBookId
                info.OperacionId = cfdi.OperationId
                ' Each record is saved on its own, so the ones already saved stay if a later one
                ' fails.
                bal.Save(info)
            Next
        End Sub

#Region "Notificaciones"

        Private Shared Sub Enviar(template As CLS_EmailTemplateInfo, receivers As IEnumerable(Of String))
            Dim smtp = New CLS_ClientConfiguration().GetConfig()
            ' Mail needs an SMTP server in the client configuration; without one, nothing is sent.
            If smtp Is Nothing OrElse String.IsNullOrWhiteSpace(smtp.SmtpServer) Then Throw New Exception("No se ha configurado el servidor de correo.")
            ' Each receiver text may hold several addresses split by ';' or ','. Null entries
            ' become empty, and invalid or repeated addresses are dropped. For example, a text
            ' with two addresses, one of them written twice, gives two recipients.
            Dim list As List(Of String) = receivers.SelectMany(Function(r) If(r, String.Empty).Split(";"c, ","c)).Select(Function(r) r.Trim()).
                Where(Function(r) CLS_Email.IsValidEmailAddress(r)).Distinct().ToList()
            If list.Count = 0 Then Throw New Exception("No hay correos validos a los cuales enviar la notificación.")
            ' The template's sender, or the SMTP login when the template has none.
            Dim sender As String = If(String.IsNullOrWhiteSpace(template.EmailSender), smtp.SmtpLogin, template.EmailSender)
            CLS_Email.SendEmailMessage(smtp.SmtpServer, smtp.SmtpPort, smtp.SmtpLogin, smtp.SmtpPass, sender, template.DisplayName, list,
                                       template.Subject, template.Body, False, True, Nothing, smtp.SmtpSSL)
        End Sub

        Private Shared Function Fill(text As String, info As CLS_FacturasCancelacion_Info, motivo As String) As String
            ' Null text becomes "", and placeholders whose value is Nothing are removed. The total
            ' uses two decimals in the current culture (1234.5 is "1,234.50" under en-US); [FECHA]
            ' and [HORA] are the moment of the call.
            Return If(text, String.Empty).Replace("[UUID]", info.UUID).Replace("[RFCEMISOR]", info.RFCEmisor).Replace("[RFCRECEPTOR]", info.RFCReceptor).
                Replace("[EMISOR]", info.EmisorRazonSocial).Replace("[RECEPTOR]", info.ReceptorRazonSocial).Replace("[SERIE]", info.FolioSerie).
                Replace("[FOLIO]", info.FolioNumber).Replace("[TOTAL]", info.Total.ToString("N2")).Replace("[MOTIVO]", motivo).
                Replace("[FECHA]", FormatDateTime(Date.Now, DateFormat.LongDate)).Replace("[HORA]", Date.Now.ToLongTimeString())
        End Function

        ''' <summary>Tells the supplier (EmailEmisor) the answer given to its request.</summary>
        Public Sub NotificarRespuestaAProveedor(CancelacionInfo As CLS_FacturasCancelacion_Info, Rechazo As Boolean, Motivo As String)
            ' The Rechazo flag decides between the reject template and the accept template.
            Dim template As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(If(Rechazo, CLS_EmailTemplate.RechazarCancelacionDeProveedor, CLS_EmailTemplate.AceptarCancelacionDeProveedor))
            If template Is Nothing Then Throw New Exception("No está definida la plantilla de respuesta a proveedores.")
            template.Subject = Fill(template.Subject, CancelacionInfo, Motivo)
            template.Body = Fill(template.Body, CancelacionInfo, Motivo)
            ' Only the request's EmailEmisor is used; if it is empty or invalid, Enviar throws.
            Enviar(template, {CancelacionInfo.EmailEmisor})
        End Sub

        ''' <summary>Tells the administrator which requests are waiting for an answer. False when there are none.</summary>
        Public Function NotificarAdministrador(UUIDs As List(Of String)) As Boolean
            ' False only for an empty or missing list; otherwise True once sent, and any failure
            ' throws.
            If UUIDs Is Nothing OrElse UUIDs.Count = 0 Then Return False
            Dim smtp = New CLS_ClientConfiguration().GetConfig()
            Dim template As CLS_EmailTemplateInfo = New CLS_EmailTemplate().GetEmailTemplate(CLS_EmailTemplate.ConsultaCancelacionFacturas)
            If template Is Nothing Then Throw New Exception("No está definida la plantilla de consulta de cancelaciones.")
            ' Only the body is filled: the UUIDs joined with <br/> go into [MESSAGE]. The subject
            ' is sent as the template holds it.
            template.Body = template.Body.Replace("[MESSAGE]", String.Join("<br/>", UUIDs)).Replace("[FECHA]", FormatDateTime(Date.Now, DateFormat.LongDate))
            ' Without a client configuration the receiver is empty, and Enviar throws at its own
            ' SMTP check.
            Enviar(template, {If(smtp Is Nothing, String.Empty, smtp.AdministratorEmail)})
            Return True
        End Function

#End Region

#Region "Configuración"

        ''' <summary>The series the cancellation jobs take folios from: CANC, CONS and CONSREC.</summary>
        Public Shared Sub VerifySeriesCancelacionRecibidas()
            ' Shared, so it uses the series BAL's default connection, not an instance's
            ' ConnectionString. CONSREC is the series Responder looks up; CANC and CONS are not
            ' read in this class.
            Dim bal As New CLS_SerieBAL
            bal.VerifySerie("CANC", "Cancelaciones")
            bal.VerifySerie("CONS", "Consultas de estatus de cancelación")
            bal.VerifySerie("CONSREC", "Respuestas a cancelaciones recibidas")
        End Sub

        ''' <summary>The mail templates of the cancellation notices.</summary>
        Public Shared Sub VerifyMailTemplate()
            ' Delegates to the template class for all the cancellation notice templates at once.
            CLS_EmailTemplate.VerifyDefaultTemplates()
        End Sub

#End Region

    End Class

End Namespace
