' Handles the form's cancellation work for received CFDI cancellation requests: it fills in
' missing invoice data for pending requests from one of three sources, answers selected requests
' in bulk, looks up supplier email addresses, and polls the status of requests still awaiting the
' client's answer. The auto-complete step writes into the shared fields EnviarUUID and
' ProjectandUUIDs, and UUIDs it cannot resolve stay queued there. RespuestaMultiple runs in the
' background and reports every step through Callback events (SHOWLOADING, PROGRESS, UPDATEROW,
' SETROWMESSAGE, FINISHED, ERROR, HIDELOADING). Its business objects must be built only after
' ChangeConfig99ConnectionByRFC has selected the receiver's connection.
' ConsultarRespuestasPendientesDeClientes keeps the UUIDs it checked in m_LastConsultedUUIDs.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.Satelites
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.WinForms
Imports LORVAVEX.PROCNASA.BackgroundTask

Partial Public Class CancelacionFacturasForm

    Inherits eBookGeneralRibbonForm

#Region " Cancelacion "

    ''' <summary>
    ''' Takes the pending requests that still lack an issuer RFC and looks each one up by UUID in
    ''' the source chosen by DataSource. The match ignores case, so "guardata" selects the GUARDATA
    ''' branch, and a value that matches no case leaves every record untouched. A found record has
    ''' its invoice fields copied in and is saved at once. A record that is not found has its UUID
    ''' appended to EnviarUUID.
    ''' </summary>
    Public Sub AutoCompletarInformacionComprobantes(DataSource As String)
        Try
            LOG($"Auto Acompleta Informacion de comprobantes")

            Dim fcBAL = New CLS_FacturasCancelacion_BAL
            Dim TablaFC As DataTable = Nothing
            ' This table is used only for its row count in the final queueing condition.
            TablaFC = fcBAL.GetCancelacionesPendientes(TipoPendiente, True)
            Dim fc As List(Of CLS_FacturasCancelacion_Info)
            fc = fcBAL.GetCancelacionesPorResponderSinRFCEmisorConEstatusEnProceso()
            ' A null or empty list skips all work, so EnviarUUID and ProjectandUUIDs are left as
            ' they were.
            If fc IsNot Nothing AndAlso Not fc.Count = 0 Then
                Dim r_bal = New CLS_ReceivedComprobanteBAL()
                'Guardata
                Dim gConnectionString As String = GetProjectConnectionString(MOD_General.gGeneralConfig.IdGuardataProject)
                Dim gBAL = New Business.CLS_gMaestraBAL With {.ConnectionString = gConnectionString}
                'Generic
                Dim bk_bal = New CLS_Book
                ' This check runs before ConnectionString is reassigned below. It therefore tests
                ' the book object's initial connection, while the next two checks run against the
                ' project connection.
                Dim ExisteEFactCFDIRecibido As Boolean = bk_bal.ChkifBookExists("eFact_ReceivedCFD")

                bk_bal.ConnectionString = gConnectionString
                Dim existeGuardata As Boolean = bk_bal.ChkifBookExists("gMaestra")
                Dim existeAuditanet As Boolean = bk_bal.ChkifBookExists("gMaestra")

                For Each fcInfo In fc
                    Select Case DataSource.ToUpper
                        Case "AUDITANET"
                            If existeAuditanet Then
                                Dim gmBAL = New LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL()
                                Dim Fields As New CLS_gMaestraSATFieldNames
                                ' The cast makes the call use the GetEntityObjectsByUUID signature
                                ' declared on the maestra BAL type. A fresh field-name object is
                                ' passed to it.
                                Dim gMaestraInfo = DirectCast(gmBAL, Guardata.Core.BusinessLayer.CLS_gMaestraBAL).GetEntityObjectsByUUID(fcInfo.UUID, New CLS_gMaestraSATFieldNames)
                                If gMaestraInfo Is Nothing Then
                                    ' EnviarUUID is a comma-separated list. For example, after
                                    ' unresolved UUIDs A and then B it holds "A,B".
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = fcInfo.UUID.ToString
                                    Else
                                        EnviarUUID += "," & fcInfo.UUID.ToString
                                    End If
                                Else
                                    With fcInfo
                                        ' Keeps only the first letter of the type name,
                                        ' uppercased, so a value of "Ingreso" becomes "I". An
                                        ' empty type name makes Substring throw, which ends the
                                        ' whole loop through the outer Catch.
                                        .TipoComprobante = gMaestraInfo.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                        .FechaEmision = gMaestraInfo.FechaFacturacion
                                        .RFCEmisor = gMaestraInfo.RFCEmisor
                                        .RFCReceptor = gMaestraInfo.RFCReceptor
                                        .FolioNumber = gMaestraInfo.Folio
                                        .FolioSerie = gMaestraInfo.Serie
                                        .Total = gMaestraInfo.Total
                                        ' Both maestra branches reset the comprobante and
                                        ' operation ids to 0. Only the received-CFDI branch below
                                        ' fills them with real ids.
                                        .ComprobanteId = 0
                                        .ComprobanteBookId = 0
                                        .OperacionId = 0
                                        .OperacionBookId = 0
                                    End With

                                    fcInfo.EmisorRazonSocial = gMaestraInfo.RazonSocialEmisor
                                    fcInfo.ReceptorRazonSocial = gMaestraInfo.RazonSocialReceptor
                                    ' Each record is saved as soon as it is filled, so records
                                    ' completed before a later failure stay saved.
                                    fcBAL.Save(fcInfo)
                                End If
                            End If
                        Case "GUARDATA"
                            If existeGuardata Then
                                ' Same copy-and-save logic as the branch above, but the lookup
                                ' goes through gBAL with the project connection string passed
                                ' explicitly.
                                Dim gMaestraInfo = gBAL.GetEntityObjectsByUUID(fcInfo.UUID, gConnectionString)
                                If gMaestraInfo Is Nothing Then
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = fcInfo.UUID.ToString
                                    Else
                                        EnviarUUID += "," & fcInfo.UUID.ToString
                                    End If
                                Else
                                    With fcInfo
                                        .TipoComprobante = gMaestraInfo.TipoComprobante.ToString.Substring(0, 1).ToUpper
                                        .FechaEmision = gMaestraInfo.FechaFacturacion
                                        .RFCEmisor = gMaestraInfo.RFCEmisor
                                        .RFCReceptor = gMaestraInfo.RFCReceptor
                                        .FolioNumber = gMaestraInfo.Folio
                                        .FolioSerie = gMaestraInfo.Serie
                                        .Total = gMaestraInfo.Total
                                        .ComprobanteId = 0
                                        .ComprobanteBookId = 0
                                        .OperacionId = 0
                                        .OperacionBookId = 0
                                    End With

                                    fcInfo.EmisorRazonSocial = gMaestraInfo.RazonSocialEmisor
                                    fcInfo.ReceptorRazonSocial = gMaestraInfo.RazonSocialReceptor
                                    fcBAL.Save(fcInfo)
                                End If
                            End If

                        Case "VALIDANET"
                            If ExisteEFactCFDIRecibido Then
                                ' Looks the UUID up among the received comprobantes. Unlike the
                                ' other branches, the not-found case is handled in the Else.
                                Dim cfdiRecibido = r_bal.GetComprobante(fcInfo.UUID)
                                If cfdiRecibido IsNot Nothing Then
                                    With fcInfo
                                        ' Maps the operation type to a CFD type, then takes the
                                        ' first letter of that enum's name without uppercasing it.
                                        .TipoComprobante = CType(New CLS_ComprobanteBAL().GetCFDTypeByOperType(cfdiRecibido.OperationType), TypeCFD).ToString.Substring(0, 1)
                                        .FechaEmision = cfdiRecibido.InvoiceDate
                                        .RFCEmisor = cfdiRecibido.EmisorRFC
                                        .RFCReceptor = cfdiRecibido.ReceptorRfc
                                        .FolioNumber = cfdiRecibido.FolioNumber
                                        .FolioSerie = cfdiRecibido.FolioSeries
                                        .Total = cfdiRecibido.Total
                                        .ComprobanteId = cfdiRecibido.Id
                                        .ComprobanteBookId = cfdiRecibido.ComprobanteBookId
                                        .OperacionId = cfdiRecibido.OperationId
                                        .OperacionBookId = cfdiRecibido.OperationBookId
                                    End With

                                    fcInfo.EmisorRazonSocial = cfdiRecibido.EmisorName
                                    fcInfo.ReceptorRazonSocial = cfdiRecibido.ReceptorName

                                    fcBAL.Save(fcInfo)
                                Else
                                    If String.IsNullOrEmpty(EnviarUUID) Then
                                        EnviarUUID = fcInfo.UUID.ToString
                                    Else
                                        EnviarUUID += "," & fcInfo.UUID.ToString
                                    End If
                                End If
                            End If
                    End Select
                Next
                ' The UUIDs are queued under Project only when some are unresolved, ContAuto is 0
                ' and the pending table has rows. When that condition fails, EnviarUUID keeps its
                ' contents, and the next call appends to them.
                If Not String.IsNullOrEmpty(EnviarUUID) And ContAuto = 0 And TablaFC.Rows.Count > 0 Then
                    ProjectandUUIDs.Add(Project, EnviarUUID)
                    EnviarUUID = String.Empty
                End If
            End If
        Catch ex As Exception
            ' Rethrown with the method name prefixed to the message. Only the message text is
            ' carried over.
            Throw New Exception($"AutoCompletarInformacionComprobantes: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Thin wrapper that returns the BAL's last-verify value and prefixes any error message with
    ''' the method name.
    ''' </summary>
    Private Function GetLastVerify() As String
        Try
            Dim fcBAL = New CLS_FacturasCancelacion_BAL
            Return fcBAL.GetLastVerify()
        Catch ex As Exception
            Throw New Exception("GetLastVerify:" & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Answers every selected request in the pending table by accepting or rejecting it, then
    ''' notifies the issuer. Each row is reported to the UI through Callback. CorreoProveedor and
    ''' Motivo take effect only when exactly one row is selected. A failure in one row is reported
    ''' on that row, and processing moves on to the next.
    ''' </summary>
    Private Sub RespuestaMultiple(UUIDList As List(Of String), CancelacionesPendientes As DataTable, AceptarCancelacion As Boolean, Optional CorreoProveedor As String = Nothing, Optional Motivo As String = Nothing)
        Try
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

            ' Builds a quoted list for the DataTable IN filter, skipping blank entries. For
            ' example, {"a", "", "b"} gives "'a','b'".
            Dim listUUIDs As String = String.Empty
            For Each uuid In UUIDList
                If Not String.IsNullOrWhiteSpace(uuid) Then
                    If Not String.IsNullOrWhiteSpace(listUUIDs) Then
                        listUUIDs += ","
                    End If

                    listUUIDs += $"'{uuid}'"
                End If
            Next

            ' Sorting by RFCReceptor places rows for the same receiver next to each other. This
            ' lets the per-receiver setup below run once per group instead of once per row.
            Dim FacturasCancelar = CancelacionesPendientes.Select($"UUID in ({listUUIDs})", "RFCReceptor".ToUpper)

            Dim rfcReceptor = String.Empty
            Dim lastRfcReceptor = String.Empty

            Dim cGeneralConfig As CLS_GeneralConfigInfo = Nothing

            Dim fcBAL As CLS_FacturasCancelacion_BAL = Nothing
            Dim supplierBAL As CLS_SupplierBAL = Nothing
            Dim cancelacionBAL As CLS_CancelacionCFDI = Nothing
            Dim mensaje As String
            Dim dicSupplierMails As Dictionary(Of String, String) = New Dictionary(Of String, String)
            Dim contRespondidas As Integer = 0

            For index As Integer = 0 To FacturasCancelar.Length - 1
                Dim factura As DataRow = FacturasCancelar(index)
                Try
                    ' The percentage is 100*(index+1)/count, converted to Integer. For 3 rows this
                    ' gives 33, 67 and 100, because 66.67 rounds up.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Espere un momento", .MssgDet = $"Procesando {index + 1} de {FacturasCancelar.Count}", .IntValue = (100 * (index + 1)) / Math.Max(1, FacturasCancelar.Length)})

                    'Se agrupan por RFCReceptor
                    rfcReceptor = factura("RFCReceptor".ToUpper).ToString
                    ' When the receiver changes, the config connection is switched to that RFC
                    ' first. The business objects are created after the switch, so each receiver
                    ' group gets its own set.
                    If Not rfcReceptor = lastRfcReceptor Then
                        ChangeConfig99ConnectionByRFC(rfcReceptor)

                        Dim comprobanteBAL As New CLS_ComprobanteBAL
                        fcBAL = New CLS_FacturasCancelacion_BAL
                        supplierBAL = New CLS_SupplierBAL
                        cancelacionBAL = New CLS_CancelacionCFDI
                        InstanceCancelacionCFDI(cancelacionBAL)

                        Dim observacionesBAL = New Business.CLS_gMaestraObservaciones_BAL

                        Dim genCfg = New CLS_GeneralConfigBAL
                        cGeneralConfig = genCfg.LoadGeneralConfiguracion()

                        ' Updated only once the setup succeeds, so the next row with the same
                        ' receiver skips the setup.
                        lastRfcReceptor = rfcReceptor
                    End If

                    ' The NUM_DOC column holds the key used to load the cancellation record.
                    Dim facturaInfo As CLS_FacturasCancelacion_Info = fcBAL.GetEntityObject(factura("NUM_DOC".ToUpper))

                    If facturaInfo Is Nothing Then
                        Throw New Exception($"No se encontró el comprobante.")
                    End If

                    ' Only requests still awaiting the client's answer can be answered. Any other
                    ' status throws, and the row receives that message through SETROWMESSAGE.
                    If Not facturaInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EsperaRespuestaCliente Then
                        Throw New Exception($"El comprobante ya ha sido respondido o no se encuentra en proceso de cancelación.")
                    End If

                    ' An empty issuer RFC means AutoCompletarInformacionComprobantes never found
                    ' this invoice in any source.
                    If String.IsNullOrWhiteSpace(facturaInfo.RFCEmisor) Then
                        Throw New Exception("El comprobante no se encuentra en el sistema. Importe el comprobante correspondiente en uno de los sistemas e intente nuevamente (Guardata, AuditaNet, ValidaNet).")
                    End If

                    'Se Procesa la Respuesta a Cancelar
                    mensaje = String.Empty
                    ' The service is called only when the general config says CFDI runs in
                    ' production. Otherwise no call is made and the row only gets a test message.
                    ' In that case the reloaded status normally stays "awaiting response", so the
                    ' notification block is skipped.
                    If AceptarCancelacion Then
                        If cGeneralConfig IsNot Nothing AndAlso cGeneralConfig.CFDIEnProduccion Then
                            cancelacionBAL.AceptarCancelacion(facturaInfo.UUID, "")
                        Else
                            'Este proceso solo se utiliza para pruebas
                            If Not String.IsNullOrWhiteSpace(mensaje) Then mensaje += ", "
                            mensaje += $"Prueba de Aceptación Completa."
                        End If
                    Else
                        If cGeneralConfig IsNot Nothing AndAlso cGeneralConfig.CFDIEnProduccion Then
                            cancelacionBAL.RechazarCancelacion(facturaInfo.UUID, "")
                        Else
                            'Este proceso solo se utiliza para pruebas
                            If Not String.IsNullOrWhiteSpace(mensaje) Then mensaje += ", "
                            mensaje += $"Prueba de Rechazo Completa."
                        End If
                    End If

                    ' Counts every row that got this far without throwing, including rows handled
                    ' in test mode.
                    contRespondidas = contRespondidas + 1

                    ' Reloaded by Id so the status check below sees whatever the accept or reject
                    ' call stored.
                    facturaInfo = fcBAL.GetEntityObject(facturaInfo.Id)

                    If facturaInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionAceptada OrElse facturaInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionRechazada Then
                        Try
                            ' With several rows, email addresses come from a per-issuer cache
                            ' filled from the supplier table. Suppliers without an email are not
                            ' cached, so they are looked up again for each of their rows. Lookup
                            ' errors are swallowed so that a missing address does not block the
                            ' notification.
                            If FacturasCancelar.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(CorreoProveedor) Then
                                facturaInfo.EmailEmisor = CorreoProveedor
                            Else
                                If dicSupplierMails.ContainsKey(facturaInfo.RFCEmisor) Then
                                    facturaInfo.EmailEmisor = dicSupplierMails(facturaInfo.RFCEmisor)
                                Else
                                    Dim supplierInfo = supplierBAL.GetEntityObjectByRfc(facturaInfo.RFCEmisor)
                                    If supplierInfo IsNot Nothing Then
                                        If Not String.IsNullOrWhiteSpace(supplierInfo.Email) Then
                                            dicSupplierMails.Add(facturaInfo.RFCEmisor, supplierInfo.Email)
                                            facturaInfo.EmailEmisor = dicSupplierMails(facturaInfo.RFCEmisor)
                                        End If
                                    End If
                                End If
                            End If
                        Catch
                        End Try

                        'Adding Admin Email
                        Try
                            ' The admin address is appended with a ";" separator, giving
                            ' "supplier;admin". When the supplier address is empty, the admin
                            ' address is used alone.
                            If CancelacionConfigInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(CancelacionConfigInfo.GeneralConfig.AdminEmail) Then
                                If Not String.IsNullOrWhiteSpace(facturaInfo.EmailEmisor) Then
                                    facturaInfo.EmailEmisor += ";"
                                End If

                                facturaInfo.EmailEmisor += CancelacionConfigInfo.GeneralConfig.AdminEmail
                            End If
                        Catch
                        End Try

                        'Notificar al Emisor

                        Try
                            facturaInfo.EmailEmisor = facturaInfo.EmailEmisor


                            Dim MensajeRespuesta As String

                            ' A custom Motivo replaces the default text only when exactly one row
                            ' is being answered.
                            If FacturasCancelar.Count = 1 AndAlso Not String.IsNullOrWhiteSpace(Motivo) Then
                                MensajeRespuesta = Motivo
                            Else
                                If AceptarCancelacion Then
                                    MensajeRespuesta = "CANCELACIÓN ACEPTADA"
                                Else
                                    MensajeRespuesta = "CANCELACIÓN RECHAZADA"
                                End If
                            End If

                            ' The second argument is True for a rejection.
                            cancelacionBAL.NotificarRespuestaAProveedor(facturaInfo, Not AceptarCancelacion, MensajeRespuesta)
                        Catch ex As Exception
                            ' A notification failure does not fail the row. It is appended to the
                            ' row's message, and the row is still sent as UPDATEROW.
                            If Not String.IsNullOrWhiteSpace(mensaje) Then mensaje += ", "
                            mensaje += String.Format("No fue posible notificar al proveedor: {0}", ex.Message)
                        End Try
                    End If

                    ' The UI receives the DataRow, the accumulated message and the reloaded status
                    ' as an integer.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "UPDATEROW", .Obj = factura, .StrValue = mensaje, .IntValue = facturaInfo.EstatusCancelacion})
                Catch ex As Exception
                    ' Any exception raised while handling this row becomes that row's message, and
                    ' the loop continues with the next row.
                    Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SETROWMESSAGE", .Obj = factura, .StrValue = ex.Message})
                End Try
            Next

            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Proceso finalizado", .MssgDet = $"Respondidos {contRespondidas} de {FacturasCancelar.Count}", .IntValue = 100})
            ' Leaves a short gap between the final 100% progress event and the FINISHED event.
            Threading.Thread.Sleep(500)
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED", .StrValue = $"Proceso finalizado.{vbNewLine}Respondidos {contRespondidas} de {FacturasCancelar.Count}"})

        Catch ex As Exception
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .StrValue = $"RespuestaMultiple: {ex.Message}"})
        Finally
            ' HIDELOADING is sent on every exit path, including after an ERROR event.
            Callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Switches the config connection to the receiver's RFC, then delegates to the single-argument
    ''' overload. It returns Nothing only when that step throws. The inner overload swallows its own
    ''' errors and returns String.Empty.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String, RfcReceptor As String) As String
        Try
            ChangeConfig99ConnectionByRFC(RfcReceptor)
            Return LoadSupplierEmail(RFCEmisor)
        Catch
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the supplier's email for the issuer RFC. It returns String.Empty when the supplier
    ''' is missing, has a blank email, or the lookup throws.
    ''' </summary>
    Private Function LoadSupplierEmail(RFCEmisor As String) As String
        Try
            Dim supplierInfo = New CLS_SupplierBAL().GetEntityObjectByRfc(RFCEmisor)
            If supplierInfo IsNot Nothing Then
                If Not String.IsNullOrWhiteSpace(supplierInfo.Email) Then
                    Return supplierInfo.Email
                End If
            End If
        Catch
        End Try

        Return String.Empty
    End Function

    ''' <summary>
    ''' Checks the cancellation status of received requests still awaiting the client's answer and
    ''' records the outcome. Every step adds a timestamped line to Mensajes. The result is False if
    ''' any step failed. With ThrowExceptions set, the first failure is rethrown instead. When UUIDs
    ''' is given, only those requests are checked; otherwise the selection depends on Horas.
    ''' </summary>
    Public Function ConsultarRespuestasPendientesDeClientes(Horas As Integer, ByRef Mensajes As List(Of String), Optional UUIDs As List(Of String) = Nothing, Optional ThrowExceptions As Boolean = False) As Boolean
        Dim result As Boolean = True
        ' Mensajes is ByRef, so a caller that passes Nothing gets back the list created here.
        If Mensajes Is Nothing Then
            Mensajes = New List(Of String)
        End If
        Try
            ' Cleared first, so it is Nothing unless pending requests are found below.
            m_LastConsultedUUIDs = Nothing

            ' Both the certificate active at the current time and the general configuration are
            ' required. Without either, no request is checked.
            m_CertificadoInfo = m_CertificateBAL.GetCertificadoActivo(Now)
            If m_CertificadoInfo Is Nothing Then
                Throw New Exception("No se fue posible cargar el Certificado.")
            End If

            gGeneralConfig = m_GeneralConfigBAL.LoadGeneralConfiguracion()
            If gGeneralConfig Is Nothing Then
                Throw New Exception("No se fue posible cargar la configuración general.")
            End If

            'Recuperar las cancelaciones que están pendientes con respuesta de clientes
            Dim cancelacionesPendientes As List(Of CLS_FacturasCancelacion_Info) = Nothing
            If UUIDs Is Nothing OrElse UUIDs.Count = 0 Then
                cancelacionesPendientes = m_CancelacionBAL.GetEntityObjects(CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibida, CLS_ComprobanteInfo.eEstatusCancelacion.EsperaRespuestaCliente, Horas)
            Else
                cancelacionesPendientes = m_CancelacionBAL.GetCancelacionesInfo(UUIDs, CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibida, CLS_ComprobanteInfo.eEstatusCancelacion.EsperaRespuestaCliente)
            End If

            If cancelacionesPendientes IsNot Nothing AndAlso Not cancelacionesPendientes.Count = 0 Then
                ' Timestamps use the format HH:mm:ss:fff, for example "14:05:09:123".
                Mensajes.Add($"{Now.ToString("HH:mm:ss:fff")} - Cancelaciones pendientes por respuesta de clientes: {cancelacionesPendientes.Count}")

                m_LastConsultedUUIDs = New List(Of String)

                For Each cancelacionInfo In cancelacionesPendientes
                    Dim Estatus As Boolean = False
                    Dim Acuse As String = String.Empty
                    Dim comprobante As CLS_ComprobanteInfo = Nothing

                    Mensajes.Add($"{Now.ToString("HH:mm:ss:fff")} - Procesando comprobante. {cancelacionInfo.FolioSerie}{cancelacionInfo.FolioNumber}: {cancelacionInfo.UUID}")
                    m_LastConsultedUUIDs.Add(cancelacionInfo.UUID)

                    Try
                        comprobante = New CLS_ComprobanteInfo With {
                            .EmisorRFC = cancelacionInfo.RFCEmisor,
                            .ReceptorRfc = cancelacionInfo.RFCReceptor,
                            .UUID = cancelacionInfo.UUID,
                            .FolioSeries = cancelacionInfo.FolioSerie,
                            .FolioNumber = cancelacionInfo.FolioNumber,
                            .EmisorName = cancelacionInfo.EmisorRazonSocial,
                            .ReceptorName = cancelacionInfo.ReceptorRazonSocial,
                            .Total = cancelacionInfo.Total
                        }


                        ' Acuse starts empty. It is copied into the maestra record below only if
                        ' it is non-empty after this call.
                        cancelacionInfo.EstatusCancelacion = ObtenerEstatusDeCancelacion(comprobante, cancelacionInfo, Acuse)

                        Estatus = CLS_CancelacionCFDI.IsCancelled(cancelacionInfo.EstatusCancelacion)
                        Mensajes.Add($"{Now.ToString("HH:mm:ss:fff")} - Estatus de cancelación: {CLS_CancelacionCFDI.GetEstatusCancelacion(cancelacionInfo.EstatusCancelacion)}")
                    Catch ex As Exception
                        Mensajes.Add($"{Now.ToString("HH:mm:ss:fff")} - {ex.Message}")
                        result = False

                        If ThrowExceptions Then
                            Throw New Exception(ex.Message)
                        End If
                    End Try

                    ' Estatus remains False when the status lookup failed, so the record stays
                    ' VIGENTE and is not updated.
                    Try
                        cancelacionInfo.Estatus = "VIGENTE"
                        If Estatus Then
                            cancelacionInfo.FechaCancelacion = Now
                            cancelacionInfo.Estatus = "CANCELADO"

                            ' A status update is stored only for cancelled requests whose status
                            ' is not Ninguna.
                            If Not cancelacionInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Ninguna Then
                                m_CancelacionBAL.UpdateEstatusCancelacion(cancelacionInfo)
                            End If
                        End If

                        Dim g_BAL = New CLS_gMaestraSAT_BAL()
                        Dim gMaestraInfo = g_BAL.GetCFDIByUUID(cancelacionInfo.UUID)

                        If gMaestraInfo IsNot Nothing Then
                            If Not String.IsNullOrEmpty(Acuse) Then gMaestraInfo.AcuseCancelado = Acuse
                            ' The maestra record is marked cancelled only for a non-negative
                            ' status other than SolicitudRechazada, EsperaRespuestaCliente or
                            ' CancelacionRechazada. The acuse assigned above is persisted only
                            ' through this Save.
                            If cancelacionInfo.EstatusCancelacion >= 0 And cancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.SolicitudRechazada And cancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.EsperaRespuestaCliente And cancelacionInfo.EstatusCancelacion <> CLS_ComprobanteInfo.eEstatusCancelacion.CancelacionRechazada Then
                                gMaestraInfo.Cancelado = True
                                g_BAL.Save(gMaestraInfo)
                            End If

                        End If
                    Catch ex As Exception
                        ' Errors while updating records are logged but leave the result as True.
                        Mensajes.Add($"{Now.ToString("HH:mm:ss:fff")} - {ex.Message}")
                    End Try

                Next
            Else
                Mensajes.Add($"{Now.ToString("HH:mm:ss:fff")} - Cancelaciones pendientes por respuesta de clientes: 0")
            End If
        Catch ex As Exception
            Mensajes.Add($"{Now.ToString("HH:mm:ss:fff")} - ConsultarRespuestasPendientesDeClientes: {ex.Message}")
            result = False

            If ThrowExceptions Then
                Throw New Exception(ex.Message)
            End If
        End Try

        ' True unless a status lookup or a setup step failed.
        Return result
    End Function


#End Region

End Class
