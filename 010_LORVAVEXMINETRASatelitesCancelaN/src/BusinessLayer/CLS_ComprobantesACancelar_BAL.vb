' Tracks comprobantes (CFDI) that are to be cancelled. It describes the eBook template for the
' ComprobantesACancelar book, stores entries through the DAL, and runs a bulk cancellation that
' checks each comprobante's status and submits eligible ones to the PAC. CancelacionMasiva drives
' the flow row by row: it calls ConsultarComprobante and then, when allowed, CancelarComprobante.
' Each of those saves the entity in its Finally, so every comprobante that reaches the status
' query is persisted with its outcome in Observaciones. Progress and results reach the caller only
' as CLS_BackgroundCallBack events keyed by StepCustom strings. ActualizaCancelacionesPendientes
' separately merges an external table of pending cancellations into the eFactCancelacion book.
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.CoreFoundation
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects


Namespace BusinessLayer
    ''' <summary>
    ''' Business layer over CLS_ComprobantesACancelar_DAL. Most data methods wrap failures in a
    ''' plain Exception whose message is prefixed with the method name, and the original exception
    ''' is not attached as the inner exception.
    ''' </summary>
    Public Class CLS_ComprobantesACancelar_BAL

        ''' <summary>
        ''' Copied into the template's Version in GetBookStructure.
        ''' </summary>
        Public Const TemplateVersion As String = "1.0.0.3"
        ''' <summary>
        ''' Used as the book's name, as part of its description, and as the template description, so
        ''' all three stay aligned.
        ''' </summary>
        Public Const BookName As String = "ComprobantesACancelar"

        ''' <summary>
        ''' All reads and writes go through this instance. It is created in the constructor, so the
        ''' ConnectionString property never finds it unset.
        ''' </summary>
        Protected m_ComprobantesACancelar_DAL As DataLayer.CLS_ComprobantesACancelar_DAL

        ''' <summary>
        ''' Delegates straight to the DAL. CancelarComprobante also passes this value to its
        ''' transaction and to the serie and folio BALs, so it must be set before any data call or
        ''' cancellation.
        ''' </summary>
        Public Property ConnectionString() As String
            Get
                Return m_ComprobantesACancelar_DAL.ConnectionString
            End Get
            Set(ByVal Value As String)
                m_ComprobantesACancelar_DAL.ConnectionString = Value
            End Set
        End Property

        Public Sub New()
            m_ComprobantesACancelar_DAL = New DataLayer.CLS_ComprobantesACancelar_DAL
        End Sub

        ''' <summary>
        ''' Combines a CLS_BookInfo marked Activo with a template built from GetTemplateFields. On
        ''' failure the message is written to the console and a new Exception is thrown with the
        ''' "GetBookStructure:" prefix, so callers see only the message text.
        ''' </summary>
        Public Function GetBookStructure(ByVal AssemblyName As String) As eBook.BusinessLayer.CLS_BookStructure
            Try
                Dim Description As String = String.Format("Book {0}", BookName)
                Dim bookInfo As New eBook.EntityObjects.CLS_BookInfo
                bookInfo.Name = BookName
                bookInfo.Description = "Comprobantes que requieren cancelación"
                bookInfo.Status = eBook.EntityObjects.CLS_BookInfo.eStatus.Activo

                Dim Template As New eBook.BusinessLayer.CLS_Template
                Template.Version = TemplateVersion
                Template.Description = BookName
                Template.Fields = GetTemplateFields()

                Return New eBook.BusinessLayer.CLS_BookStructure(AssemblyName, bookInfo, Description, Template)
            Catch ex As Exception
                Dim msg As String = String.Format("GetBookStructure: {0}", ex.Message)
                Console.WriteLine(msg)
                Throw New Exception(msg)
            End Try
        End Function

        ''' <summary>
        ''' Builds a new collection on each call, with one entry per column the book stores. Every
        ''' field uses SectionType "E", X 5 and width 112. Y positions step by 21, and TabIndex
        ''' steps by 4 from 4 to 60. FechaEmision sets no TabIndex. FieldName must match the
        ''' property names of CLS_ComprobantesACancelar_Info that the rest of this class fills in.
        ''' </summary>
        Public Shared Function GetTemplateFields() As eBook.BusinessLayer.CLS_Template_Field_Collection
            Dim TemplateFieldList As New eBook.BusinessLayer.CLS_Template_Field_Collection
            Dim eFieldObject As eBook.BusinessLayer.CLS_Template_Fields = Nothing

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "FechaEmision"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "FECHA"
            eFieldObject.FieldName = "FechaEmision"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 5
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "FechaTimbrado"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "FECHA"
            eFieldObject.TabIndex = 4
            eFieldObject.FieldName = "FechaTimbrado"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 26
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Serie"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            eFieldObject.Length = 100
            eFieldObject.TabIndex = 8
            eFieldObject.FieldName = "Serie"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 47
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Folio"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            eFieldObject.Length = 100
            eFieldObject.TabIndex = 12
            eFieldObject.FieldName = "Folio"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 68
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "RFCEmisor"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            eFieldObject.Length = 50
            eFieldObject.TabIndex = 16
            eFieldObject.FieldName = "RFCEmisor"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 89
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "RFCReceptor"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            eFieldObject.Length = 50
            eFieldObject.TabIndex = 20
            eFieldObject.FieldName = "RFCReceptor"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 110
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "UUID"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "CLAVE"
            eFieldObject.TabIndex = 24
            eFieldObject.FieldName = "UUID"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 131
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Total"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "NUMERO"
            eFieldObject.TabIndex = 28
            ' Letter is set only on Total, the only NUMERO field.
            eFieldObject.Letter = "A"
            eFieldObject.FieldName = "Total"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 152
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Cancelado"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "SINO"
            eFieldObject.TabIndex = 32
            eFieldObject.FieldName = "Cancelado"
            ' Stored as the text "False", matching the SINO field type, so new rows start as not
            ' cancelled.
            eFieldObject.DefaultValue = "False"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 173
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Estatus"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            eFieldObject.Length = 50
            eFieldObject.TabIndex = 36
            eFieldObject.FieldName = "Estatus"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 215
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "EsCancelable"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            eFieldObject.Length = 50
            eFieldObject.TabIndex = 40
            eFieldObject.FieldName = "EsCancelable"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 236
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "EstatusCancelacion"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            eFieldObject.Length = 50
            eFieldObject.TabIndex = 44
            eFieldObject.FieldName = "EstatusCancelacion"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 257
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Acuse"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            ' Acuse gets the largest length because CancelarComprobante stores the whole
            ' acknowledgement XML here.
            eFieldObject.Length = 5000
            eFieldObject.TabIndex = 48
            eFieldObject.FieldName = "Acuse"
            eFieldObject.Coord_X = 5
            ' Y 194 places Acuse between Cancelado (173) and Estatus (215) on screen, so its
            ' visual position does not follow its TabIndex order.
            eFieldObject.Coord_Y = 194
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Observaciones"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            ' Limited to 500 characters, which matches the StringLimit(…, 500, "...") applied to
            ' error messages stored in Observaciones.
            eFieldObject.Length = 500
            eFieldObject.TabIndex = 52
            eFieldObject.FieldName = "Observaciones"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 278
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Motivo SAT"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "CLAVE"
            eFieldObject.Length = 500
            eFieldObject.TabIndex = 56
            ' MotivoSAT uses the CLAVE type. CancelacionMasiva only accepts "01" to "04" here
            ' after normalization.
            eFieldObject.FieldName = "MotivoSAT"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 299
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            eFieldObject = New eBook.BusinessLayer.CLS_Template_Fields
            eFieldObject.Description = "Folio Sustitucion"
            eFieldObject.SectionType = "E"
            eFieldObject.FieldType = "TEXTO"
            eFieldObject.Length = 500
            eFieldObject.TabIndex = 60
            eFieldObject.FieldName = "FolioSustitucion"
            eFieldObject.Coord_X = 5
            eFieldObject.Coord_Y = 320
            eFieldObject.Width = 112
            TemplateFieldList.Add(eFieldObject)

            Return TemplateFieldList
        End Function

        ''' <summary>
        ''' Looks up by numeric Id. Any DAL failure is rewrapped with the "GetEntityObject:" prefix.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_ComprobantesACancelar_Info
            Try
                Return m_ComprobantesACancelar_DAL.GetEntityObject(Id)
            Catch ex As Exception
                Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Lookup by UUID. CancelacionMasiva relies on it returning Nothing when no entry exists,
        ''' so that a new entity with Id 0 is created and later inserted.
        ''' </summary>
        Public Function GetEntityObject(ByVal UUID As String) As EntityObjects.CLS_ComprobantesACancelar_Info
            Try
                Return m_ComprobantesACancelar_DAL.GetEntityObject(UUID)
            Catch ex As Exception
                Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Resolves the internal Id for a UUID via the DAL, rewrapping failures with the "GetId:"
        ''' prefix.
        ''' </summary>
        Public Function GetId(ByVal UUID As String) As Integer
            Try
                Return m_ComprobantesACancelar_DAL.GetId(UUID)
            Catch ex As Exception
                Throw New Exception(String.Format("GetId: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns the DAL's table unchanged. Errors are rewrapped with a message prefix.
        ''' </summary>
        Public Function GetVigentes() As DataTable
            Try
                Return m_ComprobantesACancelar_DAL.GetVigentes()
            Catch ex As Exception
                Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Returns the DAL's table unchanged. Errors are rewrapped with a message prefix.
        ''' </summary>
        Public Function GetAcuses() As DataTable
            Try
                Return m_ComprobantesACancelar_DAL.GetAcuses()
            Catch ex As Exception
                Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Id 0 means not yet stored, so the entity is inserted; any other Id updates. A Nothing
        ''' entity raises its own exception, which the Catch below rewraps with "Save:". The Integer
        ''' returned is what ConsultarComprobante and CancelarComprobante write back into Id, so
        ''' later saves of the same object go to Update.
        ''' </summary>
        Public Function Save(ByVal EntityObject As EntityObjects.CLS_ComprobantesACancelar_Info) As Integer
            Try
                If EntityObject IsNot Nothing Then
                    If EntityObject.Id = 0 Then
                        Return m_ComprobantesACancelar_DAL.Insert(EntityObject)
                    Else
                        Return m_ComprobantesACancelar_DAL.Update(EntityObject)
                    End If
                Else
                    Throw New Exception("No recibí el parámetro correcto para guardar los datos.")
                End If
            Catch ex As Exception
                Throw New Exception(String.Format("Save: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Runs on a background worker and never throws: errors go out as events. The order is
        ''' SHOWLOADING, one PROGRESS per row, a final PROGRESS with "Proceso Finalizado", then
        ''' FINISHED, and HIDELOADING always last. A row failure fires ROWMESSAGE for that row and
        ''' the loop continues. A failure outside the loop fires ERROR instead of FINISHED. motive
        ''' and substitutionFolio are used only for rows whose MotivoSAT column is empty.
        ''' </summary>
        Public Sub CancelacionMasiva(ByVal ComprobantesList As List(Of System.Data.DataRow), ByVal CallBack As CLS_BackgroundCallBack, ByVal motive As String, ByVal substitutionFolio As String)
            Try
                CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "SHOWLOADING"})

                ' Configuration, company data, the certificate active at this moment and the PAC
                ' settings are loaded once, before the loop, and shared by every row. A failure
                ' here skips all rows and ends in the ERROR event.
                Dim GeneralConfigInfo As CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = (New Facturak.BusinessLayer.CLS_GeneralConfigBAL).LoadGeneralConfiguracion()
                Dim CompaniaInfo As CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompaniaInfo = (New CoreFoundation.eBook.BusinessLayer.DefaultBooks.CLS_CompaniaBAL).GetCompaniaInfo()
                Dim CertificateInfo As CLS_CertificadoInfo = (New CLS_CertificadoBAL).GetCertificadoActivo(Now)
                Dim ConfiguracionPACinfo As CLS_ConfiguracionPacInfo = (New Facturak.BusinessLayer.CLS_ConfiguracionPacBAL).GetConfiguracionPAC
                For a As Integer = 0 To (ComprobantesList.Count - 1)
                    ' Cancellation is checked before each row. Exit Sub skips the row's PROGRESS
                    ' and the FINISHED event, but the outer Finally still sends HIDELOADING.
                    If CallBack.CancellationPending Then
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CANCELLED"})
                        Exit Sub
                    End If

                    With ComprobantesList.Item(a)
                        Try
                            ' Continue For leaves from inside the Try, so the Finally still fires
                            ' PROGRESS for skipped rows and the progress count reaches the list
                            ' size.
                            If .Item("IsValid") = False Then Continue For

                            'creamos objeto, se obtiene el objeto por Folio Fiscal
                            Dim BusinessInfo As CLS_ComprobantesACancelar_Info = Me.GetEntityObject(.Item("UUID").ToString)

                            ' A UUID not yet stored starts a new entity with Id 0, so the first
                            ' Save inside ConsultarComprobante inserts it.
                            If BusinessInfo Is Nothing Then BusinessInfo = New CLS_ComprobantesACancelar_Info

                            'asignamos info anterior
                            With BusinessInfo
                                ' The row values are converted through their text, so an empty or
                                ' badly formatted FechaEmision, FechaTimbrado or Total makes
                                ' CDate/CDbl throw. That row is then reported through ROWMESSAGE
                                ' and is never saved.
                                .FechaEmision = CDate(ComprobantesList.Item(a).Item("FechaEmision").ToString)
                                .FechaTimbrado = CDate(ComprobantesList.Item(a).Item("FechaTimbrado").ToString)
                                .Folio = ComprobantesList.Item(a).Item("Folio").ToString
                                .Serie = ComprobantesList.Item(a).Item("Serie").ToString
                                ' A blank RFCEmisor in the row falls back to the company's RFC, so
                                ' the status query and the cancellation always send an issuer RFC.
                                .RFCEmisor = If(String.IsNullOrWhiteSpace(ComprobantesList.Item(a).Item("RFCEmisor").ToString()), CompaniaInfo.Rfc, ComprobantesList.Item(a).Item("RFCEmisor").ToString())
                                .RFCReceptor = ComprobantesList.Item(a).Item("RFCReceptor").ToString
                                .UUID = ComprobantesList.Item(a).Item("UUID").ToString
                                .Total = CDbl(ComprobantesList.Item(a).Item("Total").ToString)
                                .MotivoSAT = ComprobantesList.Item(a).Item("MotivoSAT").ToString
                                .FolioSustitucion = ComprobantesList.Item(a).Item("FolioSustitucion").ToString
                                ' The parameters replace both values only when the row has no
                                ' motive. If the row has a motive, its own FolioSustitucion is
                                ' kept, even when that is empty.
                                If String.IsNullOrEmpty(BusinessInfo.MotivoSAT) Then
                                    BusinessInfo.MotivoSAT = motive
                                    BusinessInfo.FolioSustitucion = substitutionFolio
                                End If
                                ' Normalizes free text to a two-digit code. For example, "2 -
                                ' Error" becomes "02" and "03 Operación" stays "03", which is why
                                ' the check below can compare exact strings.
                                BusinessInfo.MotivoSAT = TryGetValidCancellationMotive(BusinessInfo.MotivoSAT)

                                ' Anything outside 01–04, including the empty result when the
                                ' motive has no digits, throws. The row is then reported without
                                ' being queried or saved.
                                Dim ListaMotivosCancelacion As New List(Of String) From {"01", "02", "03", "04"}
                                If Not ListaMotivosCancelacion.Contains(BusinessInfo.MotivoSAT) Then
                                    Throw New Exception($"Motivo de cancelación {BusinessInfo.MotivoSAT} no se encuentra en el catalogo, favor de ingresar un valor de 01, 02, 03 o 04 en MotivoSAT")
                                End If
                            End With

                            'Lanezo llamada para consulta de comprobante
                            ConsultarComprobante(BusinessInfo)

                            ' Only a comprobante whose status, after trimming, upper-casing and
                            ' Funciones.RemoveSpecialCharacters, equals "VIGENTE" can be
                            ' cancelled. Any other status, or a failed query that left Estatus
                            ' untouched, skips cancellation.
                            If Funciones.RemoveSpecialCharacters(BusinessInfo.Estatus.Trim.ToUpper()) = "VIGENTE" Then
                                'Cancelamos comprobante
                                Select Case Facturak.BusinessLayer.CLS_CancelacionCFDI.GetEnumEsCancelable(BusinessInfo.EsCancelable)
                                    ' Only the two SÍ values of EsCancelable lead to a
                                    ' cancellation request. Every other value falls through with
                                    ' no action and no error.
                                    Case CLS_ComprobanteInfo.eEsCancelable.SÍ, CLS_ComprobanteInfo.eEsCancelable.SÍ_ACEPTACIÓN_CANCELACIÓN

                                        ' Skips comprobantes whose EstatusCancelacion is already
                                        ' "EN PROCESO" (compared case-insensitively), so a request
                                        ' already in progress is not submitted again. A blank
                                        ' status counts as not in process.
                                        If String.IsNullOrWhiteSpace(BusinessInfo.EstatusCancelacion) OrElse Not BusinessInfo.EstatusCancelacion.Equals("EN PROCESO", StringComparison.OrdinalIgnoreCase) Then
                                            CancelarComprobante(GeneralConfigInfo, ConfiguracionPACinfo, CertificateInfo, BusinessInfo, BusinessInfo.MotivoSAT, BusinessInfo.FolioSustitucion)
                                        End If
                                End Select
                            End If
                            'Enviamos información a ebook
                            Dim params As New Dictionary(Of String, Object)
                            ' ROWUPDATE carries both the original DataRow and the updated entity,
                            ' under the "ROW" and "ENTITY" keys, so the listener can refresh the
                            ' grid row from the entity.
                            params.Add("ROW", ComprobantesList.Item(a))
                            params.Add("ENTITY", BusinessInfo)
                            Call CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ROWUPDATE", .Obj = params})

                        Catch ex As Exception
                            Call CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ROWMESSAGE", .Obj = ComprobantesList.Item(a), .StrValue = ex.Message})
                        Finally
                            ' Obj carries the zero-based index and IntValue the total. For a list
                            ' of 10, the last event has Obj 9 and IntValue 10.
                            Call CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .Obj = a, .IntValue = ComprobantesList.Count})
                        End Try
                    End With
                Next
                Call CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .MssgGral = "Proceso Finalizado"})
                ' The short pause separates the final PROGRESS event from FINISHED for the
                ' listener.
                Threading.Thread.Sleep(500)
                Call CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "FINISHED"})
            Catch ex As Exception
                Call CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "ERROR", .Obj = ex, .MssgError = String.Format("CancelacionMasiva: {0}", ex.Message)})
            Finally
                Call CallBack.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "HIDELOADING"})
            End Try
        End Sub

        ''' <summary>
        ''' Takes the first run of two digits. If there is none, it takes the first single digit and
        ''' left-pads it with "0". Examples: "123" gives "12", "Motivo 4" gives "04", and text with
        ''' no digit gives "". Regex.Match throws on a Nothing input, so callers pass a string.
        ''' </summary>
        Public Shared Function TryGetValidCancellationMotive(ByVal motive As String) As String
            Dim cancellationMotive As String = System.Text.RegularExpressions.Regex.Match(motive, "\d{2}").Value

            If String.IsNullOrEmpty(cancellationMotive) Then
                cancellationMotive = System.Text.RegularExpressions.Regex.Match(motive, "\d{1}").Value
            End If


            If cancellationMotive.Length = 1 Then
                cancellationMotive = $"0{cancellationMotive}"
            End If

            Return cancellationMotive
        End Function


        ''' <summary>
        ''' Submits one cancellation to the PAC and copies the response onto the entity passed
        ''' ByRef. Errors never leave this method: the message is written to Observaciones, and the
        ''' Finally saves the entity in both the success and failure cases. Only a failure inside
        ''' that final Save propagates to the caller.
        ''' </summary>
        Public Sub CancelarComprobante(ByVal GeneralConfigInfo As CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo, ByVal ConfiguracionPACinfo As CLS_ConfiguracionPacInfo, ByVal CertificateInfo As CLS_CertificadoInfo, ByRef ComprobanteACancelarInfo As CLS_ComprobantesACancelar_Info, ByVal motive As String, ByVal substitutionFolio As String)
            Dim transaction As CLS_SqlCommandWithTransaction = Nothing
            Try
                ' Outside production mode, no request is sent. The exception lands in the Catch,
                ' so the entity is saved with this message as its Observaciones.
                If Not GeneralConfigInfo.CFDIEnProduccion Then Throw New Exception("Sin respuesta de cancelación. (Modo Prueba)")

                transaction = New CLS_SqlCommandWithTransaction(Me.ConnectionString)

                'validamos la serie y folio con el que se va a facturar
                Dim SerieFolioInfo As CLS_SerieInfo = New Facturak.BusinessLayer.CLS_SerieBAL With {.ConnectionString = Me.ConnectionString}.GetSerieFolio("CONSREC", 0, transaction)
                If SerieFolioInfo Is Nothing Then Throw New Exception(String.Format("No se encontró la serie {0}.", "CONSREC"))

                Dim FolioControlBAL As New Facturak.BusinessLayer.CLS_FoliosControlBAL With {.ConnectionString = Me.ConnectionString}
                Dim FolioControlInfo As New CLS_FoliosControlInfo
                ' The folio counter is checked only for CFDI 3.3 and 4.0. It fails only when
                ' consumed exceeds purchased: for 100 purchased, 100 consumed passes and 101
                ' fails. A missing control record also fails.
                If ((GeneralConfigInfo.CFDVersion = CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.eCFDVersion.Cfdi_3_3) OrElse (GeneralConfigInfo.CFDVersion = CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.eCFDVersion.Version_4_0_CFDI_PAC_2022)) Then
                    'lo solicitamos para actualizar el contador de folios utilizados
                    FolioControlInfo = FolioControlBAL.GetFoliosControl(transaction)
                    If FolioControlInfo Is Nothing OrElse FolioControlInfo.FolioConsumidos > FolioControlInfo.FoliosComprados Then
                        Throw New Exception(String.Format("No hay folios disponibles. Favor de verificar.", "CONSREC"))
                    End If
                End If

                With ComprobanteACancelarInfo
                    Dim facturak As New CFDLib.Bussines.FacturaHandler
                    Dim status As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo = Nothing

                    ' Credentials are fetched for the Comercial PSE type regardless of any other
                    ' configuration shown here.
                    Dim LocalPacCredentials As CFDLib.PacService.CLS_Credentials_Info = Satelites.Facturak.BusinessLayer.CLS_PAC_BAL.GetPacCredentials(CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.ePSECFDI.Comercial)
                    ' Sends issuer, receiver, total and UUID with the certificate's PFX and
                    ' password, plus the already-normalized motive and the substitution folio.
                    status = facturak.InvoiceOneCancelaCFDI(GeneralConfigInfo.CFDIEnProduccion, LocalPacCredentials.Username, LocalPacCredentials.Password, .RFCEmisor, .RFCReceptor, .Total, .UUID, CertificateInfo.PfxFile, CertificateInfo.PfxPassword, motive, substitutionFolio)

                    If status IsNot Nothing Then
                        With ComprobanteACancelarInfo
                            ' Cancelado becomes True only when the returned status, trimmed and
                            ' upper-cased, is exactly "CANCELADO". Any other status, such as one
                            ' still being processed, leaves it False.
                            .Cancelado = status.Estatus.Trim.ToUpper = "CANCELADO"
                            .Estatus = status.Estatus
                            .EsCancelable = status.EsCancelable
                            .EstatusCancelacion = status.EstatusCancelacion
                            .Acuse = status.AcuseXml
                            ' Keeps every status field from the response in one readable line,
                            ' because the individual fields are overwritten by later queries.
                            .Observaciones = String.Format("Estatus: {0}, EsCancelable: {1} EstatusCancelación: {2}, CódigoEstatus: {3}", status.Estatus, status.EsCancelable, status.EstatusCancelacion, status.CodigoEstatus)
                        End With
                    Else
                        ' No response is treated as a failure: the transaction is rolled back and
                        ' this text becomes the Observaciones.
                        Throw New Exception("Sin respuesta de cancelación.")
                    End If
                End With

                transaction.CommitTransaction()
                ' Setting the variable to Nothing after Dispose keeps the Catch from rolling back
                ' and the Finally from disposing a second time.
                transaction.Dispose()
                transaction = Nothing
            Catch ex As Exception
                If transaction IsNot Nothing Then transaction.RollBackTransaction()
                ' The message is limited to 500 characters with "...", the length of the
                ' Observaciones template field.
                ComprobanteACancelarInfo.Observaciones = Funciones.StringLimit(ex.Message, 500, "...")
            Finally
                If transaction IsNot Nothing Then transaction.Dispose()
                ' Runs after success or failure, so the result or the error is always persisted.
                ' The returned value replaces Id, so a newly inserted entity gets its Id here.
                ComprobanteACancelarInfo.Id = Me.Save(ComprobanteACancelarInfo)
            End Try
        End Sub

        ''' <summary>
        ''' Refreshes status, EsCancelable and EstatusCancelacion from
        ''' CLS_ComprobanteBAL.GetCfdiStatus before CancelacionMasiva decides whether to cancel.
        ''' Like CancelarComprobante, it records errors in Observaciones instead of throwing, and
        ''' always saves in Finally.
        ''' </summary>
        Public Sub ConsultarComprobante(ByRef ComprobanteAConsultarInfo As CLS_ComprobantesACancelar_Info)
            Try

                With ComprobanteAConsultarInfo
                    Dim status As CLS_CfdiStatusInfo = Facturak.BusinessLayer.CLS_ComprobanteBAL.GetCfdiStatus(.RFCEmisor, .RFCReceptor, .Total, .UUID)

                    If status IsNot Nothing Then
                        .Observaciones = String.Format("Estatus: {0}, EsCancelable: {1}, EstatusCancelación: {2}, CódigoEstatus: {3}", status.Estado, status.EsCancelable, status.EstatusCancelacion, status.CodigoEstatus)
                        ' Cancelado is derived the same way as in CancelarComprobante: True only
                        ' for "CANCELADO" after trim and upper-case.
                        .Cancelado = status.Estado.Trim.ToUpper = "CANCELADO"
                        .Estatus = status.Estado
                        .EsCancelable = status.EsCancelable
                        .EstatusCancelacion = status.EstatusCancelacion
                    Else
                        ' A null status is turned into an exception so that the Catch below
                        ' records the message in the saved entity.
                        Throw New Exception("No fue posible obtener una respuesta.")
                    End If

                End With
            Catch ex As Exception
                ' On failure the previous Estatus and EsCancelable values stay on the entity, so
                ' the caller's VIGENTE check sees what was stored before.
                ComprobanteAConsultarInfo.Observaciones = Funciones.StringLimit(ex.Message, 500, "...")
            Finally
                ' This save gives a new entity its Id, so the save in CancelarComprobante for the
                ' same object becomes an Update rather than a second Insert.
                ComprobanteAConsultarInfo.Id = Me.Save(ComprobanteAConsultarInfo)
            End Try
        End Sub

        ''' <summary>
        ''' True when the eFactCancelacion book has at least one document matching the filter Tipo
        ''' 1, EstatusCancelacion 6 and no fechaSolicitudCancelacion.
        ''' </summary>
        Public Function ComprobantesACancelarSinFechaDeSolicitudDeCancelacion() As Boolean

            Dim _ebd As New eBook.BusinessLayer.CLS_BookDataset("eFactCancelacion", String.Format(" NUM_DOC>0 and Tipo = 1 and EstatusCancelacion = 6 and fechaSolicitudCancelacion is null "))
            If _ebd.HeaderTable.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Runs in two passes over dtCanPen, keyed by its FolioFiscal column. The first pass
        ''' creates book records for UUIDs not yet present under the filter Tipo 1,
        ''' EstatusCancelacion 6. The second pass reloads the book and copies request dates, motive,
        ''' substitution folio and total onto every matching header, filling identity fields only
        ''' where they are blank. Any failure is rethrown with the method name as prefix.
        ''' </summary>
        Public Sub ActualizaCancelacionesPendientes(ByVal dtCanPen As DataTable)
            Try
                Dim eBookDataSet As New eBook.BusinessLayer.CLS_BookDataset("eFactCancelacion", String.Format(" NUM_DOC>0 and Tipo = {0}  And EstatusCancelacion = {1}", 1, 6))
                Dim BAL As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
                Dim getDate As DateTime = Now
                ' Formatting and converting back to DateTime drops the fractional seconds, so
                ' every detail written in this run shares one whole-second timestamp.
                Dim sincroDate As DateTime = getDate.ToString("yyyy-MM-dd HH:mm:ss")
                Dim detailInfo As CLS_FacturasCancelacion_Info.DetailsInfo
                Dim facturasCancelacion As CLS_FacturasCancelacion_Info

                For Each row As DataRow In dtCanPen.Rows
                    ' Only UUIDs missing from the loaded book are created, so running this again
                    ' with the same table does not add duplicates.
                    If eBookDataSet.HeaderTable.Select(String.Format("UUID='{0}'", row.Item("FolioFiscal").ToString())).Count = 0 Then

                        'crea object de  cfdi
                        facturasCancelacion = New CLS_FacturasCancelacion_Info
                        With facturasCancelacion
                            .Tipo = CLS_FacturasCancelacion_Info.eTipoCancelacion.Enviada
                            .UUID = row.Item("FolioFiscal")
                            'verifica si existe la facha de solicitud de cancelación
                            If (.FechaSolicitud <= New DateTime(1900, 1, 1)) Then
                                .FechaSolicitud = Convert.ToDateTime(row.Item("FechaSolicitudAceptacionoRechazo").ToString())
                            End If
                            'verifica si existe la facha de emisión
                            If (.FechaEmision <= New DateTime(1900, 1, 1)) Then
                                .FechaEmision = Convert.ToDateTime(row.Item("FechadeEmision").ToString())
                            End If
                            'verifica si existe la facha de solicitud de cancelación
                            If (.FechaSolicitudcancelacion <= New DateTime(1900, 1, 1)) Then
                                .FechaSolicitudcancelacion = Convert.ToDateTime(row.Item("FechaSolicitudAceptacionoRechazo").ToString())
                            End If
                            'verifica si existe la facha de solicitud de cancelación
                            If (.FechaSolicitud <= New DateTime(1900, 1, 1)) Then
                                .FechaSolicitud = Convert.ToDateTime(row.Item("FechaSolicitudAceptacionoRechazo").ToString())
                            End If
                            .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.PorCancelar
                            .RFCEmisor = If(row.Item("RFCEmisor") = "", "", row.Item("RFCEmisor"))
                            .EmisorRazonSocial = If(row.Item("RazonSocialdelEmisor") = "", "", row.Item("RazonSocialdelEmisor"))
                            .RFCReceptor = If(row.Item("RFCReceptor") = "", "", row.Item("RFCReceptor"))
                            .ReceptorRazonSocial = If(row.Item("RazonSocialdelReceptor") = "", "", row.Item("RazonSocialdelReceptor"))
                            ' The "$" is stripped before conversion, so "$150.00" is stored as
                            ' 150.
                            .Total = Convert.ToDouble(row.Item("Total").ToString.Replace("$", ""))
                            .MotivoSAT = row.Item("MotivoCancelacion")

                            ' FolioSustitucion is copied only when the column is not DBNull, and
                            ' otherwise keeps the object's default.
                            If row.Item("FolioSustitucion") IsNot DBNull.Value Then .FolioSustitucion = row.Item("FolioSustitucion")
                        End With


                        'Crea datailsinfo

                        detailInfo = New CLS_FacturasCancelacion_Info.DetailsInfo
                        With detailInfo
                            .FechaConsulta_ = sincroDate
                            ' Each new record gets one detail entry stamped with the run's
                            ' timestamp and the current user's login. The serie, folio and PSE
                            ' values are left as placeholders.
                            .Usuario_ = gUsuario.Login
                            .UUID_ = facturasCancelacion.UUID
                            .FolioSerie_ = ""
                            .FolioNumber_ = 0
                            .PSECFDI_ = -1
                        End With
                        If facturasCancelacion.Details Is Nothing Then
                            facturasCancelacion.Details = New List(Of CLS_FacturasCancelacion_Info.DetailsInfo)
                        End If
                        facturasCancelacion.Details.Add(detailInfo)
                        BAL.Save(facturasCancelacion)
                    End If
                Next

                ' Reloaded so that records saved in the first pass are included and updated in the
                ' same run.
                eBookDataSet = New eBook.BusinessLayer.CLS_BookDataset("eFactCancelacion", String.Format(" NUM_DOC>0 and Tipo = {0}  And EstatusCancelacion = {1}", 1, 6))
                Dim rowBefore As Integer = 0
                For Each row As DataRow In eBookDataSet.HeaderTable.Rows

                    ' Matches the book's UUID against the table's FolioFiscal. When several rows
                    ' match, only the first one is used.
                    Dim dr() As DataRow = dtCanPen.Select(String.Format("FolioFiscal='{0}'", row("UUID").ToString()))

                    If dr.Count >= 1 Then
                        rowBefore += 1
                        ' A blank Total in the source leaves the stored total unchanged instead of
                        ' failing the conversion.
                        If Not String.IsNullOrWhiteSpace(dr(0).Item("Total").ToString()) Then
                            row("Total") = Convert.ToDouble(dr(0).Item("Total").ToString.Replace("$", ""))
                        End If

                        ' Both request-date columns always take the source's request date, written
                        ' as "yyyy-MM-dd HH:mm:ss" text, even if they already had values.
                        row("FechaSolicitudCancelacion") = Convert.ToDateTime(dr(0).Item("FechaSolicitudAceptacionoRechazo").ToString()).ToString("yyyy-MM-dd HH:mm:ss")
                        row("FechaSolicitud") = Convert.ToDateTime(dr(0).Item("FechaSolicitudAceptacionoRechazo").ToString()).ToString("yyyy-MM-dd HH:mm:ss")
                        row("MotivoSAT") = dr(0).Item("MotivoCancelacion")
                        row("FolioSustitucion") = dr(0).Item("FolioSustitucion")

                        ' Identity fields and the emission date are filled only when blank, so
                        ' values already stored take precedence over the source table.
                        If String.IsNullOrEmpty(row("RFCEmisor").ToString()) Then
                            row("RFCEmisor") = dr(0).Item("RFCEmisor")
                        End If

                        If String.IsNullOrEmpty(row("EmisorRazonSocial").ToString()) Then
                            row("EmisorRazonSocial") = dr(0).Item("RazonSocialdelEmisor")
                        End If

                        If String.IsNullOrEmpty(row("FechaEmision").ToString()) Then
                            row("FechaEmision") = CDate(dr(0).Item("FechadeEmision").ToString())
                        End If

                        If String.IsNullOrEmpty(row("RFCReceptor").ToString()) Then
                            row("RFCReceptor") = dr(0).Item("RFCReceptor")
                        End If

                        If String.IsNullOrEmpty(row("ReceptorRazonSocial").ToString()) Then
                            row("ReceptorRazonSocial") = dr(0).Item("RazonSocialdelReceptor")
                        End If
                    End If
                Next
                ' A single Update writes all the row changes from the second pass. A failure
                ' before this point leaves the records created in the first pass saved but not
                ' enriched.
                eBookDataSet.Update()
            Catch ex As Exception
                Throw New Exception("ActualizaCancelacionesPendientes: " & ex.Message)
            End Try
        End Sub

    End Class
End Namespace
