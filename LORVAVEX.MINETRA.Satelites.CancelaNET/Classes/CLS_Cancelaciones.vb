Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.DataLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core
Imports LORVAVEX.MINETRA.Satelites.Guardata.Core.EntityObjects
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL

Namespace Classes
    ''' <summary>
    ''' Each instance loads the general configuration, provider credentials, active certificate and
    ''' the error-code table once. Every later call uses those values.
    ''' </summary>
    Public Class CLS_Cancelaciones

#Region "Variables"
        Dim GeneralConfigBAL As New CLS_GeneralConfigBAL With {.ConnectionString = CONFIG.SystemConnectionString}
        Dim GeneralConfigInfo As CLS_GeneralConfigInfo = GeneralConfigBAL.LoadGeneralConfiguracion
        Dim FacturaHandler As New CFDLib.Bussines.FacturaHandler
        Dim PAC_credentials As CFDLib.PacService.CLS_Credentials_Info = CLS_PAC_BAL.GetPacCredentials(GeneralConfigInfo.PSECFDI)

        Dim gMaestraSATBAL As CLS_gMaestraSAT_BAL
        Dim gMaestraSAT_BAL As CLS_gMaestraSAT_BAL

        Dim EstuderConfigurationInfo As CLS_EstuderConfigurationInfo
        Dim SerieBAL As CLS_SerieBAL
        Dim ClientConfiguration As CLS_ClientConfiguration
        Dim ConfiguracionPacBAL As CLS_ConfiguracionPacBAL
        Dim ConfiguracionPacInfo As CLS_ConfiguracionPacInfo
        Dim CertificadoBAL As CLS_CertificadoBAL
        Dim CertificadoInfo As CLS_CertificadoInfo

        Private ReadOnly FileCodigoEstatusCancelaciones As String = "FileCodigoEstatusCancelaciones.xls"
        Public dtCodigoEstatusCancelacionSAT As DataTable
#End Region

#Region "Constructor"
        Public Sub New()
            ClientConfiguration = New CLS_ClientConfiguration
            EstuderConfigurationInfo = ClientConfiguration.GetConfig

            SerieBAL = New CLS_SerieBAL
            ConfiguracionPacBAL = New CLS_ConfiguracionPacBAL
            ConfiguracionPacInfo = ConfiguracionPacBAL.GetConfiguracionPAC
            CertificadoBAL = New CLS_CertificadoBAL
            ' The certificate is chosen once, for the moment the instance is built. A long-lived
            ' instance keeps using it after a renewal.
            CertificadoInfo = CertificadoBAL.GetCertificadoActivo(Date.Now)

            gMaestraSATBAL = New CLS_gMaestraSAT_BAL
            gMaestraSAT_BAL = New CLS_gMaestraSAT_BAL

            'Validamos si existe el archivo de códigos de estatus del SAT
            'Y si no existe lo restauramos
            Dim _FileCodigoEstatusCancelaciones As String = IO.Path.Combine(Environment.CurrentDirectory, "Temp", Me.FileCodigoEstatusCancelaciones)
            ' The code file is restored from the embedded resource only when it is missing. An
            ' existing copy under Temp is never overwritten, so edits to it stay in effect.
            If Not IO.File.Exists(_FileCodigoEstatusCancelaciones) Then
                CLS_FileAccess.WriteFile(_FileCodigoEstatusCancelaciones, My.Resources.CodigoEstatusCancelacionSAT)
            End If

            'Cargamos el archivo de códigos desde Excel
            Dim ds As DataSet = CLS_Excel.GetExcelData(_FileCodigoEstatusCancelaciones)
            ' If the spreadsheet yields no table, dtCodigoEstatusCancelacionSAT stays Nothing and
            ' GetErrorMessagePAC throws on its first use.
            If ds IsNot Nothing AndAlso ds.Tables.Count > 0 Then
                dtCodigoEstatusCancelacionSAT = ds.Tables(0)
            End If
        End Sub
#End Region

#Region "Métodos"
        ''' <summary>Consulta el estatus de cancelación del CFDI ante el SAT.</summary>
        ''' <param name="gMaestraInfo">Objeto que tiene la información del CFDI a consultar.</param>
        ''' <returns></returns>
        Public Function ConsultaEstatusCFDI(ByVal gMaestraInfo As CLS_gMaestraInfo, Optional ByVal PAC As String = Nothing) As CLS_CfdiStatusInfo
            Dim ESTATUS As CLS_CfdiStatusInfo = Nothing
            Try
                'Obtenemos el valor del Enum de la propiedad de la base de datos o el PAC que se esté enviando como parámetro
                Dim ePSECFDI As CLS_GeneralConfigInfo.ePSECFDI = GeneralConfigInfo.PSECFDI

                'Validamos que no venga vacío el parámetro de PAC
                If Not String.IsNullOrWhiteSpace(PAC) Then
                    'Validamos que el PAC esté definido en el Enum
                    If [Enum].IsDefined(GetType(CLS_GeneralConfigInfo.ePSECFDI), PAC) Then
                        ' IsDefined with a string accepts only exact member names, and the match
                        ' is case-sensitive. A numeric string such as "2" is not a name, so it
                        ' takes the direct SAT path.
                        [Enum].TryParse(Of CLS_GeneralConfigInfo.ePSECFDI)(PAC, ePSECFDI)
                    Else
                        'Si el PAC no está definido en el Enum, entonces enviamos la consulta directa a la SAT
                        Return CLS_ComprobanteBAL.GetCfdiStatus(gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.Total, gMaestraInfo.uuid)
                    End If
                End If

                Try
                    'Aquí hace la consulta al PAC que está definido
                    Select Case ePSECFDI
                        Case CLS_GeneralConfigInfo.ePSECFDI.Edicom
                            ' Edicom and InvoiceOne take the UUID and the RFCs in different
                            ' argument positions, so each call keeps its own order.
                            Dim Result As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo = FacturaHandler.EdicomConsultaCFDI(GeneralConfigInfo.CFDIEnProduccion, PAC_credentials.Username, PAC_credentials.Password, gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.uuid, gMaestraInfo.Total)
                            If Result IsNot Nothing Then
                                ESTATUS = New CLS_CfdiStatusInfo With {
                                    .CodigoEstatus = Result.CodigoEstatus,
                                    .EsCancelable = Result.EsCancelable,
                                    .Estado = Result.Estatus,
                                    .EstatusCancelacion = Result.EstatusCancelacion
                                }
                            End If
                        Case CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne
                            Dim Result As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo = FacturaHandler.InvoiceOneConsultaCFDI(GeneralConfigInfo.CFDIEnProduccion, PAC_credentials.Username, PAC_credentials.Password, gMaestraInfo.uuid, gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.Total)
                            If Result IsNot Nothing Then
                                ESTATUS = New CLS_CfdiStatusInfo With {
                                    .CodigoEstatus = Result.CodigoEstatus,
                                    .EsCancelable = Result.EsCancelable,
                                    .Estado = Result.Estatus,
                                    .EstatusCancelacion = Result.EstatusCancelacion
                                }
                            End If

                        Case Else
                            'Si no hay ningún PAC definido o no soporta la consulta de estatus del CFDI, entonces hacemos la Consulta directa al SAT.
                            ESTATUS = CLS_ComprobanteBAL.GetCfdiStatus(gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.Total, gMaestraInfo.uuid)
                    End Select

                Catch ex As Exception
                    'Si la consulta hecha al PAC falla, entonces hacemos la consulta de manera directa al SAT
                    Logs(gMaestraInfo.uuid, $"ConsultaEstatusCFDI: {ex.Message}")
                    ' Any provider failure falls back to the direct SAT query. That result is
                    ' returned without the Nothing check below.
                    Return CLS_ComprobanteBAL.GetCfdiStatus(gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.Total, gMaestraInfo.uuid)
                End Try


                If ESTATUS Is Nothing Then
                    Logs(gMaestraInfo.uuid, "No se logró obtener respuesta del estatus de cancelación en el SAT")
                    Throw New Exception("No se logró obtener respuesta del estatus de cancelación en el SAT")
                End If

                Return ESTATUS

            Catch ex As Exception
                Logs(gMaestraInfo.uuid, $"ConsultaEstatusCFDI: {ex.Message}")
                ' Only the message is carried over; the original exception and its stack are not
                ' kept.
                Throw New Exception($"ConsultaEstatusCFDI: {ex.Message}")
            End Try
        End Function

        ''' <summary>Valida la relación que existe con el UUID principal al que se está buscando relación.
        ''' Cuando se buscan los documentos relacionados a un documento principal se hace una recursividad de relaciones hasta llegar
        ''' al documento principal.
        ''' Por lo que se puede tener una estructura de relación más compleja. Un ejemplo de ello podría ser:
        ''' 1. UUID-A (tipo 04) --> UUID-P
        ''' 2. UUID-B (tipo 04) --> UUID-A --> UUID-P
        ''' 3. UUID-C (tipo 04) --> UUID-B --> UUID-A --> UUID-P</summary>
        ''' <param name="UUID"></param>
        ''' <param name="UUIDSustitucionSAT"></param>
        Public Function ValidarDocumentosRelacionados(ByVal UUID As String, ByVal UUIDSustitucionSAT As String)
            Try
                Dim gMaestraInfoList As New List(Of CLS_gMaestraInfo)
                Dim lstrelations As List(Of CLS_gMaestraInfo) = ObtenerDocumentosRelacionado(UUID)
                For Each item As CLS_gMaestraInfo In lstrelations
                    gMaestraSAT_BAL.GetRelationshipTypeRelatedDocument(item.uuid)
                Next
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>Se encargar de realizar la cancelación de los documentos relacionados a un documento principal.
        ''' En primer lugar hace la búsqueda de los documentos relacionados y en el cual se obtiene la lista de documentos
        ''' que cumpla todos los siguiente puntos:
        ''' 1. Que sea diferente de tipo de relación 04 (Sustitución), porque para estos casos se debe de cancelar a través 
        ''' del documento principal.
        ''' 2. Que el CFDI no esté cancelado.
        ''' 3. Que el estatus de cancelación no esté en proceso.
        ''' Una vez obtenidos los documentos que cumplen con los puntos antes mencionados se procede a realizar las cancelaciones.</summary>
        ''' <param name="UUID"></param>
        ''' <param name="UUIDSustitucionSAT"></param>
        ''' <param name="FolioCancelacionERP"></param>
        ''' <param name="MotivoCancelacionERP"></param>
        Public Function CancelarDocumentosRelacionados(ByVal UUID As String, ByVal UUIDSustitucionSAT As String, ByVal FolioCancelacionERP As String, ByVal MotivoCancelacionERP As String) As Boolean
            Try
                Dim gMaestraInfoList As New List(Of CLS_gMaestraInfo)
                Dim lstrelations As List(Of CLS_gMaestraInfo) = ObtenerDocumentosRelacionado(UUID)
                ' The substitute document is excluded, so it is not cancelled together with the
                ' documents it replaces.
                lstrelations = lstrelations.Where(Function(x) x.uuid <> UUIDSustitucionSAT).ToList

                If lstrelations IsNot Nothing AndAlso lstrelations.Count > 0 Then
                    Logs(UUID, "Cancelación de complementos de pagos y documentos relacionados.")
                    For Each gMaestraInfo As CLS_gMaestraInfo In lstrelations
                        Dim strRelationshipType As String = gMaestraSAT_BAL.GetRelationshipTypeRelatedDocument(gMaestraInfo.uuid)

                        ' Only documents with a non-empty relationship type other than "04" are
                        ' processed. Documents with a blank type are skipped and do not count as
                        ' pending.
                        If Not String.IsNullOrWhiteSpace(strRelationshipType) Then
                            If String.IsNullOrWhiteSpace(strRelationshipType) OrElse strRelationshipType <> "04" Then
                                Dim cfdiStatus As CLS_CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.Total, gMaestraInfo.uuid)

                                ' Documents reported as not cancelable are skipped and do not make
                                ' the method return False.
                                If CLS_CancelacionCFDI.GetEnumEsCancelable(cfdiStatus.EsCancelable) <> CLS_ComprobanteInfo.eEsCancelable.No_Cancelable Then
                                    ' A document already in process counts as pending, and no
                                    ' second request is sent for it.
                                    If cfdiStatus.EstatusCancelacion.ToUpper = "EN PROCESO" Then
                                        gMaestraInfoList.Add(gMaestraInfo)
                                    ElseIf cfdiStatus.Estado.ToUpper <> "CANCELADO" Then

                                        ' Every related document is sent with motive "02" and the
                                        ' main document's substitute UUID. A False result means it
                                        ' is not cancelled yet and counts as pending. An exception
                                        ' ends the loop and is wrapped below.
                                        If Not CancelaCFDI(gMaestraInfo, "02", UUIDSustitucionSAT, FolioCancelacionERP, MotivoCancelacionERP) Then
                                            gMaestraInfoList.Add(gMaestraInfo)
                                        End If

                                    End If
                                End If
                            End If

                        End If

                    Next

                    'Si la lista de Documentos listados en gMaestraInfoList > 0; Entonces no se completó la cancelación de los documentos relacionados
                    Return gMaestraInfoList.Count = 0
                Else
                    'En caso de que no existan dcumentos relacionados entonces retornamos True, con el objetivo de que se continúe con la cancelación
                    'del documento principal.
                    Return True
                End If

            Catch ex As Exception
                Throw New Exception($"CancelarDocumentosRelacionados: {ex.Message}")
            End Try
        End Function

        ''' <summary>Se encarga de realizar la Cancelación del Documento Principal ante el PAC configurado.
        ''' En caso de que se trabaje con la versión 4 de CFD, valida los folios consumidos contra los folios comprados.
        ''' </summary>
        ''' <param name="gMaestraInfo"></param>
        ''' <param name="motivoCancelacionSAT"></param>
        ''' <param name="uuidSustitucionSAT"></param>
        ''' <returns></returns>
        Public Function CancelaCFDI(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal motivoCancelacionSAT As String, ByVal uuidSustitucionSAT As String, ByVal folioCancelacionInterna As String, ByVal MotivoCancelacionInterna As String, Optional ByVal EsNomima As Boolean = False) As Boolean
            Dim Tran As New CLS_SqlCommandWithTransaction(CONFIG.SystemConnectionString)
            Try
                'Validamos que exista un certificado válido de lo contrario arrojamos error.
                If CertificadoInfo Is Nothing Then
                    Throw New Exception("No se encontró un Certificado de Sello Digital Vigente.")
                End If

                Dim From As String = String.Empty
                Dim Bcc As String = String.Empty
                If EstuderConfigurationInfo IsNot Nothing Then
                    From = EstuderConfigurationInfo.SmtpLogin
                End If
                If String.IsNullOrWhiteSpace(From) Then
                    From = "notificaciones@example.com"
                End If
                Bcc = From
                ' Only the first letter of the type is kept, uppercased, so "ingreso" gives "I".
                ' An empty or Nothing TipoComprobante throws here, inside the transaction.
                Dim TipoComprobante As String = gMaestraInfo.TipoComprobante.Substring(0, 1).ToUpper

                'Obtenemos la serie y el folio para cancelaciones
                Dim serieInfoCancelaciones As CLS_SerieInfo = SerieBAL.GetSeriesBySerieWithTransact("CANC", Tran)

                If serieInfoCancelaciones Is Nothing Then
                    Throw New Exception("No se encontró la Serie para cancelaciones: CANC")
                End If

                ' Both series rows are locked inside the same transaction before the provider is
                ' called. Which series supplies the folio is only decided later from the reply,
                ' and concurrent cancellations wait here instead of taking the same folio.
                LockBookByUpdate(CLS_SerieDAO.BookName.ToString, serieInfoCancelaciones.Id, Tran)
                'Obtenemos la serie y el folio para consultas de estatus.
                serieInfoCancelaciones = SerieBAL.GetSeriesBySerieWithTransact("CONS", Tran)

                If serieInfoCancelaciones Is Nothing Then
                    Throw New Exception("No se encontró la Serie para consultas de Estatus de cancelación: CONS")
                End If

                LockBookByUpdate(CLS_SerieDAO.BookName.ToString, serieInfoCancelaciones.Id, Tran)

                'Hacemos la petición para la cancelación al PAC
                Dim cCFDIstatusInfo As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo

                'Validaos el folio si es de duo
                If GeneralConfigInfo.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022 Then
                    Dim objFoliosControlBAL As New CLS_FoliosControlBAL With {.ConnectionString = CONFIG.SystemConnectionString}
                    Dim FoliosControl As CLS_FoliosControlInfo = objFoliosControlBAL.GetFoliosControl(Tran)
                    ' Equal counts still pass; only consumed above purchased is refused. Example:
                    ' 100 purchased and 100 consumed is allowed, but 101 consumed throws. A
                    ' missing control record also throws.
                    If FoliosControl Is Nothing OrElse FoliosControl.FolioConsumidos > FoliosControl.FoliosComprados Then
                        Throw New Exception("No hay folios disponibles. Favor de verificar.")
                    End If
                End If

                'Inicializamos la variable
                cCFDIstatusInfo = Nothing

                'Obtenemos el valor del Enum de la propiedad de la base de datos
                Dim ePSECFDI As CLS_GeneralConfigInfo.ePSECFDI = GeneralConfigInfo.PSECFDI

                'Aquí hace la consulta al PAC que está definido
                Try
                    Select Case ePSECFDI

                        Case CLS_GeneralConfigInfo.ePSECFDI.Edicom,
                             CLS_GeneralConfigInfo.ePSECFDI.ConsultoriaEnSistemas
                            'Para Edicom el parámetro CFDIEnProducción siempre se le debe de mandar en True
                            cCFDIstatusInfo = FacturaHandler.EdicomCancelaCFDI(True, PAC_credentials.Username, PAC_credentials.Password, gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.uuid, gMaestraInfo.Total, CertificadoInfo.PfxFile, CertificadoInfo.PfxPassword, motivoCancelacionSAT, uuidSustitucionSAT)

                        Case CLS_GeneralConfigInfo.ePSECFDI.ComercioDigital
                            ' On version 4, ComercioDigital uses the CFDI33 call with the key and
                            ' certificate sent as Base64 and the ConfiguracionPac credentials, not
                            ' PAC_credentials. The list name is "cfdi" plus the document version,
                            ' for example Version "4.0" gives "cfdi4.0".
                            If GeneralConfigInfo.CFDVersion = CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022 Then
                                Dim cfdiList As String = $"cfdi{gMaestraInfo.Version}"
                                cCFDIstatusInfo = FacturaHandler.ComercioDigitalCancelaCFDI33(GeneralConfigInfo.CFDIEnProduccion, ConfiguracionPacInfo.Usuario, ConfiguracionPacInfo.Password, cfdiList, gMaestraInfo.RFCEmisor, gMaestraInfo.uuid, CertificadoInfo.Password, Convert.ToBase64String(CertificadoInfo.KeyFileBytes), Convert.ToBase64String(CertificadoInfo.CetificateFileBytes), From, Bcc, gMaestraInfo.RFCReceptor, gMaestraInfo.Total, TipoComprobante)
                            Else
                                cCFDIstatusInfo = FacturaHandler.InvoiceOneCancelaCFDI(GeneralConfigInfo.CFDIEnProduccion, ConfiguracionPacInfo.Usuario, ConfiguracionPacInfo.Password, gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.Total, gMaestraInfo.uuid, CertificadoInfo.PfxFile, CertificadoInfo.PfxPassword, motivoCancelacionSAT, uuidSustitucionSAT)
                            End If

                        Case CLS_GeneralConfigInfo.ePSECFDI.Finkok,
                             CLS_GeneralConfigInfo.ePSECFDI.IsIsis,
                             CLS_GeneralConfigInfo.ePSECFDI.QuadrumTI,
                             CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne
                            cCFDIstatusInfo = FacturaHandler.InvoiceOneCancelaCFDI(GeneralConfigInfo.CFDIEnProduccion, PAC_credentials.Username, PAC_credentials.Password, gMaestraInfo.RFCEmisor, gMaestraInfo.RFCReceptor, gMaestraInfo.Total, gMaestraInfo.uuid, CertificadoInfo.PfxFile, CertificadoInfo.PfxPassword, motivoCancelacionSAT, uuidSustitucionSAT)

                    End Select
                Catch ex As Exception
                    ' The doubled prefix is removed before the message is matched against the code
                    ' table. A matched code yields a message starting with "PAC: ", which the
                    ' outer catch then passes through unprefixed.
                    Throw New Exception(GetErrorMessagePAC(ex.Message.Replace("InvoiceOneCancelaCFDI: InvoiceOneCancelaCFDI: ", "")))
                End Try

                If cCFDIstatusInfo Is Nothing Then
                    Throw New Exception($"No se obtuvo respuesta de cancelación del proveedor configurado: {ePSECFDI}")
                End If

                'Guardamos el estatus actual del comprobante
                Dim cfdiStatus As CLS_CfdiStatusInfo = ConsultaEstatusCFDI(gMaestraInfo)

                Logs(gMaestraInfo.uuid, $"UUID: {gMaestraInfo.uuid}, Motivo Cancelación SAT: {motivoCancelacionSAT}, UUID Sustitución SAT: {uuidSustitucionSAT}, Folio de Cancelación Interno: {folioCancelacionInterna}, Motivo de Cancelación Interno: {MotivoCancelacionInterna}, Estatus cancelación: {cfdiStatus.Estado}.")

                If cCFDIstatusInfo IsNot Nothing Then

                    Logs(gMaestraInfo.uuid, $"Proceso Cancelacion:PAC: {cCFDIstatusInfo.PAC} Fecha: {cCFDIstatusInfo.Fecha} Estatus: {cCFDIstatusInfo.Estatus} CodigoEstatus: {cCFDIstatusInfo.CodigoEstatus}: EstatusCancelación: {cCFDIstatusInfo.EstatusCancelacion}, EsCancelable: {cCFDIstatusInfo.EsCancelable} Acuse: {cCFDIstatusInfo.AcuseXml}")

                    ' A failure while saving the acknowledgment is only logged, so it cannot roll
                    ' back a cancellation the provider already accepted.
                    Try
                        If Not String.IsNullOrWhiteSpace(cCFDIstatusInfo.AcuseXml) Then
                            gMaestraInfo.AcuseCancelado = cCFDIstatusInfo.AcuseXml
                            gMaestraSAT_BAL.ActualizarAcuseSolicitudCancelacion(gMaestraInfo)
                        End If

                    Catch ex As Exception
                        Logs(gMaestraInfo.uuid, $"Guardando Acuse: {ex.Message}")
                    End Try

                    cCFDIstatusInfo.CodigoEstatus = cfdiStatus.CodigoEstatus
                    cCFDIstatusInfo.EsCancelable = cfdiStatus.EsCancelable
                    cCFDIstatusInfo.Estatus = cfdiStatus.Estado
                    cCFDIstatusInfo.EstatusCancelacion = cfdiStatus.EstatusCancelacion

                End If

                'Obtenemos el indicador de Es Cancelable, solo para validar si el comprobante
                'es cancelable cuando no se envía como parámetro la solicitud de cancelación
                Dim esCancelable As Boolean = True
                If cfdiStatus IsNot Nothing Then
                    If CLS_CancelacionCFDI.GetEnumEsCancelable(cfdiStatus.EsCancelable) = CLS_ComprobanteInfo.eEsCancelable.No_Cancelable Then
                        esCancelable = False

                        Try
                            ' Passing the enum name forces the InvoiceOne branch of
                            ' ConsultaEstatusCFDI whatever provider is configured. Its status
                            ' replaces the one from the first query before gMaestraInfo is
                            ' updated.
                            Dim cfdiStatusCancellation As CLS_CfdiStatusInfo = ConsultaEstatusCFDI(gMaestraInfo, CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne.ToString)

                            cCFDIstatusInfo.CodigoEstatus = cfdiStatusCancellation.CodigoEstatus
                            cCFDIstatusInfo.EsCancelable = cfdiStatusCancellation.EsCancelable
                            cCFDIstatusInfo.Estatus = cfdiStatusCancellation.Estado
                            cCFDIstatusInfo.EstatusCancelacion = cfdiStatusCancellation.EstatusCancelacion
                            CLS_CancelacionCFDI.GetEnumEsCancelable(cfdiStatusCancellation.EsCancelable)

                        Catch ex As Exception
                            ' The "PAC:" prefix makes the outer catch rethrow this message without
                            ' adding "CancelaCFDI: ".
                            Throw New Exception($"PAC: Consulta de Estatus: {ex.Message.Replace("InvoiceOneConsultaCFDI:", "")}")
                        End Try
                    End If

                    'Actualizamos el objeto gMaestraInfo, con el estatus de cancelación
                    setgMaestraInfoEstatusCancelacion(gMaestraInfo, cCFDIstatusInfo, GeneralConfigInfo.PSECFDI)
                End If


                'Continuamos con el proceso de actualización del estatus de cancelación
                Dim estatusCancelacion As CLS_ComprobanteInfo.eEstatusCancelacion = CLS_CancelacionCFDI.GetEnumEstatusCancelacion(cCFDIstatusInfo.EstatusCancelacion)
                ' Only a status that IsCancelled accepts takes its folio from the "CANC" series.
                ' Any other outcome, such as in process or rejected, is numbered from the "CONS"
                ' series as a status query.
                Dim tipoSerieFolio As String = CStr(IIf(Convert.ToBoolean(CLS_CancelacionCFDI.IsCancelled(estatusCancelacion)), "CANC", "CONS"))
                'Obtenemos el siguiente folio
                serieInfoCancelaciones = SerieBAL.GetSerieFolio(tipoSerieFolio, 0, Tran, False)
                Dim ConsultaCancelacionFolio As Int64 = serieInfoCancelaciones.NextFolio

                'Aquí hacemos el Insert del registro pendiente que fue cancelado
                If Not EsNomima Then
                    RegistrarCancelacionPendiente(gMaestraInfo, estatusCancelacion, GeneralConfigInfo.PSECFDI, From, Bcc, TipoComprobante, cCFDIstatusInfo, serieInfoCancelaciones, ConsultaCancelacionFolio, motivoCancelacionSAT, uuidSustitucionSAT, folioCancelacionInterna, MotivoCancelacionInterna)
                End If
                ' The commit runs before the not-cancelable check below. The pending record and
                ' the consumed folio are therefore kept even when the method then throws. Setting
                ' Tran to Nothing makes the catch skip the rollback and the Finally skip a second
                ' Dispose.
                Tran.CommitTransaction()
                Tran.Dispose()
                Tran = Nothing

                ' This exception is raised after the commit, so nothing is rolled back. The caller
                ' gets the message with the "CancelaCFDI: " prefix, but the cancellation request
                ' and its history entry are already saved.
                If Not esCancelable Then
                    Throw New Exception($"El comprobante Serie: {gMaestraInfo.Serie} Folio: {gMaestraInfo.Folio} No es cancelable.{Environment.NewLine}Primero cancele los documentos relacionados.")
                End If

                ' This returns True only when the status query reports "CANCELADO", compared
                ' without regard to case. An "En proceso" result returns False, which
                ' CancelarDocumentosRelacionados counts as a document still pending.
                Return If(cfdiStatus.Estado.ToUpper = "CANCELADO", True, False)

            Catch ex As Exception
                If Tran IsNot Nothing Then
                    Tran.RollBackTransaction()
                End If

                ' Any message that contains "PAC" is rethrown without the method prefix. This
                ' keeps the text from GetErrorMessagePAC and the "PAC: Consulta de Estatus"
                ' message readable for the end user.
                If ex.Message.Contains("PAC") Then
                    Throw New Exception(ex.Message)
                End If

                Throw New Exception($"CancelaCFDI: {ex.Message}")
            Finally
                If Tran IsNot Nothing Then
                    Tran.Dispose()
                End If
            End Try
        End Function

        ''' <summary>Actualiza la el EstatusCancelacion del Comprobante, el cual se recibe el EstatusCancelacionSAT como parámetro</summary>
        ''' <param name="gMaestraInfo"></param>
        ''' <param name="cfdiStatusInfo"></param>
        Private Function setgMaestraInfoEstatusCancelacion(ByRef gMaestraInfo As CLS_gMaestraInfo, ByVal cfdiStatusInfo As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo, ePSECFDI As CLS_GeneralConfigInfo.ePSECFDI) As Boolean
            'Evaluamos el estatus de Cancelación
            If Not String.IsNullOrEmpty(cfdiStatusInfo.EsCancelable) Then

                ' The text is trimmed, its spaces become underscores and it is uppercased before
                ' RemoveSpecialCharacters, so "No cancelable" becomes "NO_CANCELABLE" before that
                ' call. This is the only path that returns False.
                If RemoveSpecialCharacters(cfdiStatusInfo.EsCancelable.Trim.Replace(" ", "_").ToUpper) = "NO_CANCELABLE" Then
                    gMaestraInfo.Cancelado = False
                    Return False
                End If

                If Not String.IsNullOrEmpty(cfdiStatusInfo.EstatusCancelacion) Then
                    ' Statuses not listed here leave Cancelado and FechaCancelacion unchanged.
                    Select Case RemoveSpecialCharacters(cfdiStatusInfo.EstatusCancelacion.Trim.Replace(" ", "_").ToUpper)

                        Case "CANCELADO"
                            gMaestraInfo.FechaCancelacion = cfdiStatusInfo.Fecha
                            gMaestraInfo.Cancelado = True
                        Case "CANCELADO_SIN_ACEPTACION"
                            gMaestraInfo.FechaCancelacion = cfdiStatusInfo.Fecha
                            gMaestraInfo.Cancelado = True
                        Case "CANCELADO_CON_ACEPTACION"
                            gMaestraInfo.FechaCancelacion = cfdiStatusInfo.Fecha
                            gMaestraInfo.Cancelado = True
                        Case "PLAZO_VENCIDO"
                            gMaestraInfo.FechaCancelacion = cfdiStatusInfo.Fecha
                            gMaestraInfo.Cancelado = True
                        Case "EN_PROCESO"
                            gMaestraInfo.Cancelado = False

                        Case "RECHAZO", "RECHAZADO", "RECHAZO_CANCELACION", "RECHAZO_DE_CANCELACION", "SOLICITUD_RECHAZADA"
                            gMaestraInfo.Cancelado = False
                    End Select

                Else
                    ' Estatus is consulted only when EstatusCancelacion is empty. When
                    ' EsCancelable is empty, gMaestraInfo is left untouched and True is returned.
                    If cfdiStatusInfo.Estatus.ToUpper.Trim = "CANCELADO" Then
                        gMaestraInfo.FechaCancelacion = cfdiStatusInfo.Fecha
                        gMaestraInfo.Cancelado = True
                    ElseIf cfdiStatusInfo.Estatus.ToUpper.Trim = "VIGENTE" Then
                        gMaestraInfo.Cancelado = False
                    End If

                End If
            End If

            Return True
        End Function

        ''' <summary>Hace el registro de la Cancelación hasta que el SAT, le indique que se canceló el CFDI</summary>
        ''' <param name="gMaestraInfo"></param>
        ''' <param name="eEstatusCancelacion"></param>
        Private Sub RegistrarCancelacionPendiente(ByVal gMaestraInfo As CLS_gMaestraInfo, ByVal eEstatusCancelacion As CLS_ComprobanteInfo.eEstatusCancelacion, ByVal ePSECFDI As CLS_GeneralConfigInfo.ePSECFDI, ByVal EmailEmisor As String, ByVal EmailReceptor As String, ByVal TipoComprobante As String, ByVal cfdiStatusInfo As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo, ByVal serieInfo As CLS_SerieInfo, ByVal folio As Long, ByVal motivoCancelacionSAT As String, ByVal UUIDSustitucionSAT As String, ByVal folioCancelacionInterna As String, ByVal motivoCancelacionInterna As String)
            Try

                Dim objBAL As New CLS_FacturasCancelacion_BAL
                'Obtenemos la cancelación sino existe se crear el objeto
                Dim objCancelacionInfo As CLS_Facturas_Cancelacion_Info = objBAL.GetCancelacionInfo(gMaestraInfo.uuid)
                If objCancelacionInfo Is Nothing Then objCancelacionInfo = New CLS_Facturas_Cancelacion_Info

                'Obtenemos el tipo de consulta o resultado del estatus de la cancelación
                If eEstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Rechazo Then
                    ' Only a rejection is stored as waiting for the customer; every other status
                    ' is stored as a cancellation.
                    objCancelacionInfo.Tipo = CLS_Facturas_Cancelacion_Info.eTipoCancelacion.RespuestaPendienteDeCliente
                Else
                    objCancelacionInfo.Tipo = CLS_Facturas_Cancelacion_Info.eTipoCancelacion.Cancelacion
                End If

                objCancelacionInfo.RFCEmisor = gMaestraInfo.RFCEmisor
                objCancelacionInfo.RFCReceptor = gMaestraInfo.RFCReceptor
                objCancelacionInfo.EmisorRazonSocial = gMaestraInfo.RazonSocialEmisor
                objCancelacionInfo.ReceptorRazonSocial = gMaestraInfo.RazonSocialReceptor
                objCancelacionInfo.EmailEmisor = EmailEmisor
                ' The receiver email receives Bcc, which CancelaCFDI sets equal to From.
                objCancelacionInfo.EmailReceptor = EmailReceptor
                objCancelacionInfo.UUID = gMaestraInfo.uuid
                objCancelacionInfo.FolioNumber = gMaestraInfo.Folio
                objCancelacionInfo.FolioSerie = gMaestraInfo.Serie
                objCancelacionInfo.Total = gMaestraInfo.Total
                objCancelacionInfo.TipoComprobante = TipoComprobante
                objCancelacionInfo.FechaEmision = gMaestraInfo.FechaFacturacion

                'Verificamos si ya está cancelado
                If cfdiStatusInfo.Estatus = "Cancelado" Then
                    objCancelacionInfo.FechaCancelacion = cfdiStatusInfo.Fecha
                End If
                objCancelacionInfo.FechaSolicitud = DateTime.Now
                objCancelacionInfo.EstatusCancelacion = eEstatusCancelacion
                ' The book and id links are reset to 0 on every save, including when an existing
                ' record is updated.
                objCancelacionInfo.ComprobanteBookId = 0
                objCancelacionInfo.ComprobanteId = 0
                objCancelacionInfo.OperacionBookId = 0
                objCancelacionInfo.OperacionId = 0
                objCancelacionInfo.MotivoCancelacionSAT = motivoCancelacionSAT
                objCancelacionInfo.UUIDSustitucionSAT = UUIDSustitucionSAT
                objCancelacionInfo.FolioCancelacionERP = folioCancelacionInterna
                objCancelacionInfo.MotivoCancelacionERP = motivoCancelacionInterna

                'Agregamos el detalle del historial de la Solicitud de la Cancelación
                Dim cDetalle As New CLS_Facturas_Cancelacion_Info.DetailsInfo _
                                        With {
                                        .FechaConsulta_ = objCancelacionInfo.FechaSolicitud,
                                        .Usuario_ = gUsuario.Login,
                                        .UUID_ = objCancelacionInfo.UUID,
                                        .FolioSerie_ = serieInfo.Serie,
                                        .FolioNumber_ = folio.ToString,
                                        .PSECFDI_ = Convert.ToInt32(CInt(ePSECFDI))
                                        }

                ' One detail is added per call. It carries the series and folio of CANC or CONS
                ' chosen by CancelaCFDI and the current user's login.
                If objCancelacionInfo.Details Is Nothing Then objCancelacionInfo.Details = New List(Of CLS_Facturas_Cancelacion_Info.DetailsInfo)
                objCancelacionInfo.Details.Add(cDetalle)

                'Guardamos el objeto
                objBAL.Save(objCancelacionInfo)

            Catch ex As Exception
                Throw New Exception($"RegistrarCancelacionPendiente: {ex.Message}")
            End Try
        End Sub

        ''' <summary>Obtiene el o los UUIDs de los documentos relacionados a un documento principal.
        ''' Esto se hace a través de la asociación del UUID del documento principal, con los posibles UUIDs
        ''' que existan en las referencias de los siguientes nodos y/o atributos:
        ''' 1. Complemento de Pago: CfdiRelacionados.CfdiRelacionado.UUID
        ''' 2. Nodo CfdiRelacionados: CfdiRelacionados.CfdiRelacionado.UUID
        ''' 3. Complemento Carta Porte: Atributo IdCFDI de CartaPorte20.Ubicaciones.Ubicacion.Domicilio
        ''' <remarks></remarks> </summary>
        ''' <param name="UUID"></param>
        Public Function ObtenerDocumentosRelacionado(ByVal UUID As String, Optional ByVal PAC As String = Nothing) As List(Of CLS_gMaestraInfo)
            Try
                'Obtenemos el valor del Enum de la propiedad de la base de datos o el PAC que se esté enviando como parámetro
                Dim ePSECFDI As CLS_GeneralConfigInfo.ePSECFDI = GeneralConfigInfo.PSECFDI

                'Validamos que no venga vacío el parámetro de PAC
                If Not String.IsNullOrWhiteSpace(PAC) Then
                    'Validamos que el PAC esté definido en el Enum
                    If [Enum].IsDefined(GetType(CLS_GeneralConfigInfo.ePSECFDI), PAC) Then
                        ' This uses the same exact, case-sensitive name rule as in
                        ' ConsultaEstatusCFDI. Unknown names go straight to the stored XML
                        ' relations.
                        [Enum].TryParse(Of CLS_GeneralConfigInfo.ePSECFDI)(PAC, ePSECFDI)
                    Else
                        'Si el PAC no está definido en el Enum, entonces  la búsqueda de relaciones 
                        'de los documntos la debe de validar con el XML almacenado en su Herramienta.
                        Return gMaestraSAT_BAL.GetRelatedDocumentsFromAUUID(UUID)
                    End If
                End If

                Try
                    'Aquí hace la consulta al PAC que está definido
                    Select Case ePSECFDI
                        ' For these providers the list is always empty, so
                        ' CancelarDocumentosRelacionados returns True without cancelling any
                        ' related document.
                        Case CLS_GeneralConfigInfo.ePSECFDI.Finkok,
                             CLS_GeneralConfigInfo.ePSECFDI.IsIsis,
                             CLS_GeneralConfigInfo.ePSECFDI.QuadrumTI,
                             CLS_GeneralConfigInfo.ePSECFDI.InvoiceOne
                            'Para estos PAC se obtiene el comprobante almacenado en su Herramienta Facturak
                            'y se devuelve una lista vacía de Comprobantes Relacionados.
                            gMaestraSAT_BAL.GetCFDIByUUID(UUID)
                            'Inicializamos la variable
                            Return New List(Of CLS_gMaestraInfo)
                        Case Else
                            'Si el PAC no tiene definido mostrar comprobante relaciones, entonces se hace la consulta a su Herramienta Facturak
                            'Para que se devuelvan los archivos XML y PDF relacionados que se mostrarán a pie de página
                            'de los comprobantes sustituidos o sustituto
                            Return gMaestraSAT_BAL.GetRelatedDocumentsFromAUUID(UUID)
                    End Select

                Catch ex As Exception
                    'Si la consulta hecha al PAC falla, entonces se hace la consulta de los UUID de Los Documentos relacionados
                    'en las líneas del Comprobante
                    Logs(UUID, $"ObtenerDocumentosRelacionado: {ex.Message}")
                    ' On any failure the relations are read from the stored document lines, so the
                    ' caller still gets a list.
                    Return gMaestraSAT_BAL.GetRelatedDocumentsFromAUUID(UUID)
                End Try

            Catch ex As Exception
                Logs(UUID, $"ObtenerDocumentosRelacionado: {ex.Message}")
                Throw New Exception($"ObtenerDocumentosRelacionado: {ex.Message}")
            End Try
        End Function

        ''' <summary>Se encarga de buscar el código de error en el mensaje de error proporcionado por el PAC, 
        ''' para mostrar un mensaje de error equivaler o un mensaje que sea entendible para el usuario final. 
        ''' En lugar de que le salga un mensaje de servidores, o que viene en inglés, etc.</summary>
        ''' <param name="Message"></param>
        ''' <returns></returns>
        Public Function GetErrorMessagePAC(ByVal Message As String) As String
            Try
                ' The first row whose code appears anywhere in the message wins, so row order in
                ' the spreadsheet matters. A short code that is part of a longer one can match
                ' first.
                For Each row As DataRow In dtCodigoEstatusCancelacionSAT.Rows
                    If Message.Contains(Convert.ToString(row("Code"))) Then
                        Return $"PAC: {Convert.ToString(row("Message"))}"
                    End If
                Next

                ' A message with no known code is returned unchanged, without the "PAC: " prefix.
                Return Message

            Catch ex As Exception
                Throw New Exception($"GetErrorMessagePAC: {ex.Message}")
            End Try
        End Function

        Public Shared Sub Logs(ByVal nombreArchivo As String, ByVal descripcion As String)
            Try
                ' One folder per day as Year/Month/Day with no zero padding, so month 3 is "3",
                ' not "03".
                Dim _desktopPath As String = $"{Environment.CurrentDirectory}/{"Logs"}/{DateTime.Now.Year.ToString}/{DateTime.Now.Month.ToString}/{DateTime.Now.Day.ToString}"

                If Not IO.Directory.Exists(_desktopPath) Then
                    IO.Directory.CreateDirectory(_desktopPath)
                End If

                ' The file is named after the first argument, usually the UUID, so each invoice
                ' gets one file per day and entries are appended to it.
                Dim filePath = $"{_desktopPath}/{nombreArchivo}.txt"
                Dim msgLog As String = $"{DateTime.Now:yyyy-MM-dd HH:mm:ss} >>> {descripcion}"

                Using writer As IO.StreamWriter = New IO.StreamWriter(filePath, True)
                    writer.WriteLine(msgLog)
                End Using
            Catch ex As Exception
                ' A logging failure is thrown, so a Logs call inside a catch can replace the
                ' original error with its own.
                Throw New Exception($"Logs: {ex.Message}")
            End Try
        End Sub
#End Region


    End Class

End Namespace
