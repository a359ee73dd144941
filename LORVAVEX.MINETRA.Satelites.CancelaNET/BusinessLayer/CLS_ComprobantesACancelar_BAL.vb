' Business layer for a book of invoices (comprobantes) awaiting cancellation. It describes the
' book's field template, passes reads and saves through to a data-access object, and runs a bulk
' cancellation. For each row, the bulk cancellation checks the motive, queries the invoice's
' current status, and cancels it through the invoicing library when it is cancellable. It saves
' the record and reports each step to a background callback. A second routine merges a table of
' pending cancellations into the "eFactCancelacion" book: it edits rows already there and saves
' new cancellation records for UUIDs that are missing.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.DefaultBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.DefaultBooks
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.EVRERA.Funciones
Imports LORVAVEX.EVRERA.DataAccess
Imports LORVAVEX.EVRERA.BackgroundTask

Namespace BusinessLayer
''' <summary>
''' Every read and save goes through the single data-access object held in
''' m_ComprobantesACancelar_DAL. ConnectionString reads and writes that object's own property, so
''' setting it here changes the connection for all later calls, including those made by
''' CancelarComprobante.
''' </summary>
Public Class CLS_ComprobantesACancelar_BAL
    ''' <summary>
    ''' Copied into the template's Version by GetBookStructure.
    ''' </summary>
    Public Const TemplateVersion As String = "1.0.0.3"
    ''' <summary>
    ''' Used as the book info name, the template description and inside the tagging text built in
    ''' GetBookStructure.
    ''' </summary>
    Public Const BookName As String = "ComprobantesACancelar"

    Protected m_ComprobantesACancelar_DAL As New LORVAVEX.MINETRA.Satelites.CancelaNET.DataLayer.CLS_ComprobantesACancelar_DAL
    Public Property ConnectionString As String
        Get
            Return m_ComprobantesACancelar_DAL.ConnectionString
        End Get
        Set(value As String)
            m_ComprobantesACancelar_DAL.ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Assembles the book definition from three parts: the book info, a tagging string and a
    ''' template whose fields come from GetTemplateFields. Any failure is written to the console and
    ''' rethrown as a new exception whose message is prefixed with "GetBookStructure: ".
    ''' </summary>
    Public Function GetBookStructure(ByVal AssemblyName As String) As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure
        Try
            ' With BookName as declared above, this yields "Book ComprobantesACancelar".
            Dim _BookTagging As String = String.Format("Book {0}", BookName)
            Dim _BookInfo As New LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.CLS_BookInfo
            _BookInfo.Name = BookName
            _BookInfo.Description = "Comprobantes que requieren cancelación"
            _BookInfo.Status = CoreFoundation.eBook.EntityObjects.CLS_BookInfo.eStatus.Activo
            Dim _Template As New CoreFoundation.eBook.BusinessLayer.CLS_Template
            _Template.Version = TemplateVersion
            _Template.Description = BookName
            _Template.Fields = GetTemplateFields()
            Return New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookStructure(AssemblyName, _BookInfo, _BookTagging, _Template)
        Catch ex As Exception
            Dim _Error As String = String.Format("GetBookStructure: {0}", ex.Message)
            Console.WriteLine(_Error)
            Throw New Exception(_Error)
        End Try
    End Function

    ''' <summary>
    ''' Builds the 16 template fields in a fixed order. Every field uses section "E", X coordinate 5
    ''' and width 112. The FieldName values (FechaEmision, UUID, Total, MotivoSAT and so on) match
    ''' the entity properties filled in by CancelacionMasiva and CancelarComprobante.
    ''' </summary>
    Public Shared Function GetTemplateFields() As LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        Dim _Template_Field_Collection As New LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer.CLS_Template_Field_Collection
        ' One variable is reused for all fields. Each block assigns a fresh instance before
        ' setting properties, so a field already added to the collection is never altered by the
        ' next block.
        Dim _Template_Field As LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields

        ' This first field sets no TabIndex, so it keeps the default of the field class; the later
        ' fields step TabIndex by 4.
        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "FechaEmision"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "FECHA"
        _Template_Field.FieldName = "FechaEmision"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 5
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "FechaTimbrado"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "FECHA"
        _Template_Field.TabIndex = 4
        _Template_Field.FieldName = "FechaTimbrado"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 26
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        ' Text fields carry a Length. Here it is 100, while the RFC and status fields below use
        ' 50.
        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Serie"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 100
        _Template_Field.TabIndex = 8
        _Template_Field.FieldName = "Serie"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 47
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Folio"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 100
        _Template_Field.TabIndex = 12
        _Template_Field.FieldName = "Folio"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 68
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "RFCEmisor"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 50
        _Template_Field.TabIndex = 16
        _Template_Field.FieldName = "RFCEmisor"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 89
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "RFCReceptor"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 50
        _Template_Field.TabIndex = 20
        _Template_Field.FieldName = "RFCReceptor"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 110
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        ' The UUID is the key used to look up an existing record in CancelacionMasiva and to match
        ' rows in ActualizaCancelacionesPendientes.
        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "UUID"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "CLAVE"
        _Template_Field.TabIndex = 24
        _Template_Field.FieldName = "UUID"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 131
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Total"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "NUMERO"
        _Template_Field.TabIndex = 28
        ' Only the Total field sets Letter.
        _Template_Field.Letter = "A"
        _Template_Field.FieldName = "Total"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 152
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        ' A yes/no field whose default text is "False", so a new entry starts as not cancelled
        ' until a status response sets Cancelado.
        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Cancelado"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "SINO"
        _Template_Field.TabIndex = 32
        _Template_Field.FieldName = "Cancelado"
        _Template_Field.DefaultValue = "False"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 173
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Estatus"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 50
        _Template_Field.TabIndex = 36
        _Template_Field.FieldName = "Estatus"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 215
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "EsCancelable"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 50
        _Template_Field.TabIndex = 40
        _Template_Field.FieldName = "EsCancelable"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 236
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "EstatusCancelacion"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 50
        _Template_Field.TabIndex = 44
        _Template_Field.FieldName = "EstatusCancelacion"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 257
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        ' Length 5000, the largest of all fields, because this field receives the acknowledgement
        ' XML returned by the cancellation call.
        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Acuse"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 5000
        _Template_Field.TabIndex = 48
        _Template_Field.FieldName = "Acuse"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 194
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        ' Length 500 matches the StringLimit of 500 characters applied to error messages stored in
        ' Observaciones.
        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Observaciones"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 500
        _Template_Field.TabIndex = 52
        _Template_Field.FieldName = "Observaciones"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 278
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        ' Description contains a space but FieldName does not; MotivoSAT is the name the entity
        ' and the data rows use.
        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Motivo SAT"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "CLAVE"
        _Template_Field.Length = 500
        _Template_Field.TabIndex = 56
        _Template_Field.FieldName = "MotivoSAT"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 299
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        _Template_Field = New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_Template_Fields
        _Template_Field.Description = "Folio Sustitucion"
        _Template_Field.SectionType = "E"c
        _Template_Field.FieldType = "TEXTO"
        _Template_Field.Length = 500
        _Template_Field.TabIndex = 56
        _Template_Field.FieldName = "FolioSustitucion"
        _Template_Field.Coord_X = 5
        _Template_Field.Coord_Y = 320
        _Template_Field.Width = 112
        _Template_Field_Collection.Add(_Template_Field)

        Return _Template_Field_Collection
    End Function

    ''' <summary>
    ''' Pass-through lookup by numeric Id; errors are rethrown with the method name as a prefix.
    ''' </summary>
    Public Function GetEntityObject(ByVal Id As Integer) As CLS_ComprobantesACancelar_Info
        Try
            Return m_ComprobantesACancelar_DAL.GetEntityObject(Id)
        Catch ex As Exception
            Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Lookup by UUID. CancelacionMasiva treats a Nothing result as "not stored yet" and starts a
    ''' new entity.
    ''' </summary>
    Public Function GetEntityObject(ByVal UUID As String) As CLS_ComprobantesACancelar_Info
        Try
            Return m_ComprobantesACancelar_DAL.GetEntityObject(UUID)
        Catch ex As Exception
            Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Resolves a UUID to its stored Id through the data-access object.
    ''' </summary>
    Public Function GetId(ByVal UUID As String) As Integer
        Try
            Return m_ComprobantesACancelar_DAL.GetId(UUID)
        Catch ex As Exception
            Throw New Exception(String.Format("GetId: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Returns the data-access table as is; errors are rethrown with a prefixed message.
    ''' </summary>
    Public Function GetVigentes() As DataTable
        Try
            Return m_ComprobantesACancelar_DAL.GetVigentes
        Catch ex As Exception
            Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
        End Try
    End Function
    Public Function GetAcuses() As DataTable
        Try
            Return m_ComprobantesACancelar_DAL.GetAcuses
        Catch ex As Exception
            Throw New Exception(String.Format("GetEntityObject: {0}", ex.Message))
        End Try
    End Function

    ''' <summary>
    ''' Chooses insert or update by Id: an Id of 0 inserts and any other Id updates. The data-access
    ''' result is returned, and CancelarComprobante and ConsultarComprobante write it back into Id.
    ''' A Nothing entity raises an error that surfaces as "Save: " plus the inner message.
    ''' </summary>
    Public Function Save(ByVal EntityObject As CLS_ComprobantesACancelar_Info) As Integer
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

    'Método que realiza las acciones de cancelación masiva de comprobantes
    Public Sub CancelacionMasiva(ComprobantesList As List(Of DataRow), CallBack As CLS_BackgroundCallBack, motive As String, substitutionFolio As String)
        ' Events reach the listener in this order: SHOWLOADING, then one PROGRESS event per row
        ' (preceded by ROWUPDATE or ROWMESSAGE when the row was handled), then a final PROGRESS
        ' and FINISHED. An error outside the per-row handling fires ERROR instead. HIDELOADING is
        ' fired last in every case.
        Try
            ' The configuration, company, certificate and PAC settings below are loaded once for
            ' the whole batch, before the row loop starts.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "SHOWLOADING"})
            'Obteniendo configuraciones generales de PAC
            Dim GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo = New CLS_GeneralConfigBAL().LoadGeneralConfiguracion()
            'Obtenemos datos de la compañia
            Dim CompaniaDefault As CLS_CompaniaInfo = New CLS_CompaniaBAL().GetCompaniaInfo
            ' Takes the certificate active at the moment the batch starts; every row in the batch
            ' is cancelled with it.
            Dim Default_CertificateInfo As CLS_CertificadoInfo = New CLS_CertificadoBAL().GetCertificadoActivo(Now)
            Dim ConfiguracionPACinfo = New CLS_ConfiguracionPacBAL().GetConfiguracionPAC()

            ' The cancellation flag is checked before each row. Returning here fires CANCELLED and
            ' still runs the outer Finally, which fires HIDELOADING, but FINISHED is not fired.
            For i As Integer = 0 To ComprobantesList.Count - 1
                If (CallBack.CancellationPending) Then
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "CANCELLED"})
                    Return
                End If

                Dim Row As DataRow = ComprobantesList(i)

                ' The per-row Try isolates failures: an exception in one row becomes a ROWMESSAGE
                ' event and the loop moves on to the next row.
                Try
                    ' A row marked invalid is skipped. Continue For still leaves through the
                    ' Finally below, so the skipped row also advances the progress.
                    If (Row("IsValid") = False) Then
                        Continue For
                    End If

                    ' Reusing the stored entity keeps its Id, so the saves below update that
                    ' record instead of inserting a second one for the same UUID.
                    Dim ComprobanteACancelarInfo As CLS_ComprobantesACancelar_Info = GetEntityObject(Row("UUID").ToString())
                    If ComprobanteACancelarInfo Is Nothing Then
                        ComprobanteACancelarInfo = New CLS_ComprobantesACancelar_Info
                    End If

                    With ComprobanteACancelarInfo
                        ' CDate parses the row's text; a value that cannot be parsed throws and is
                        ' reported for this row only.
                        .FechaEmision = CDate(Row("FechaEmision").ToString())
                        .FechaTimbrado = CDate(Row("FechaTimbrado").ToString())
                        .Folio = Row("Folio").ToString()
                        .Serie = Row("Serie").ToString()
                        ' A blank issuer RFC in the row falls back to the RFC of the default
                        ' company loaded before the loop.
                        .RFCEmisor = If(String.IsNullOrWhiteSpace(Row("RFCEmisor").ToString()), CompaniaDefault.Rfc, Row("RFCEmisor").ToString())
                        .RFCReceptor = Row("RFCReceptor").ToString()
                        .UUID = Row("UUID").ToString()
                        .Total = CDbl(Row("Total").ToString())
                        .MotivoSAT = Row("MotivoSAT").ToString()
                        .FolioSustitucion = Row("FolioSustitucion").ToString()
                        ' A motive given in the row wins. Only when the row has none are the batch
                        ' motive and the batch substitution folio used, and in that case the row's
                        ' FolioSustitucion is overwritten as well.
                        If String.IsNullOrEmpty(ComprobanteACancelarInfo.MotivoSAT) Then
                            ComprobanteACancelarInfo.MotivoSAT = motive
                            ComprobanteACancelarInfo.FolioSustitucion = substitutionFolio
                        End If

                        ' Normalises the motive text to two digits. For example, "2 - Sin
                        ' relación" becomes "02" and "03 Operación no llevada" becomes "03".
                        ComprobanteACancelarInfo.MotivoSAT = TryGetValidCancellationMotive(ComprobanteACancelarInfo.MotivoSAT)

                        ' Only the four listed motive codes pass. Anything else, including the
                        ' empty result for text without digits, throws before any status query or
                        ' save happens for this row.
                        If Not {"01", "02", "03", "04"}.Contains(ComprobanteACancelarInfo.MotivoSAT) Then
                            Throw New Exception($"Motivo de cancelación {ComprobanteACancelarInfo.MotivoSAT} no se encuentra en el catalogo, favor de ingresar un valor de 01, 02, 03 o 04 en MotivoSAT")
                        End If

                        'Consultar estado actual del comprobante
                        ConsultarComprobante(ComprobanteACancelarInfo)

                        'Si el comprobante se encuentra vigente, realizar la cancelación, sino, omitirlo
                        If RemoveSpecialCharacters(ComprobanteACancelarInfo.Estatus.Trim.ToUpper) = "VIGENTE" Then
                            ' EsCancelable text is mapped to the enum. Only the two cancellable
                            ' values lead to a cancellation; any other value leaves the entity as
                            ' ConsultarComprobante saved it.
                            Select Case CLS_CancelacionCFDI.GetEnumEsCancelable(ComprobanteACancelarInfo.EsCancelable)
                                Case CLS_ComprobanteInfo.eEsCancelable.Cancelable_sin_aceptaci_n, CLS_ComprobanteInfo.eEsCancelable.Cancelable_con_aceptaci_n
                                    ' No new cancellation request is sent while the cancellation
                                    ' status already reads "EN PROCESO" (case-insensitive). A
                                    ' blank status or any other status proceeds to cancellation.
                                    If (String.IsNullOrWhiteSpace(ComprobanteACancelarInfo.EstatusCancelacion) OrElse Not ComprobanteACancelarInfo.EstatusCancelacion.Equals("EN PROCESO", StringComparison.OrdinalIgnoreCase)) Then
                                        'Realizar cancelación (Deja guardado el objeto de cancelación por si hubiera una excepción en el hilo principal)
                                        CancelarComprobante(GeneralConfigInfo, ConfiguracionPACinfo, Default_CertificateInfo, ComprobanteACancelarInfo, ComprobanteACancelarInfo.MotivoSAT, ComprobanteACancelarInfo.FolioSustitucion)
                                    End If
                            End Select
                        End If

                        ' The listener receives both the original grid row and the updated entity,
                        ' so it can copy the new status values back into the row.
                        Dim RowUpdate As New Dictionary(Of String, Object) From {
                            {"ROW", Row},
                            {"ENTITY", ComprobanteACancelarInfo}
                        }
                        CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ROWUPDATE", .Obj = RowUpdate})
                    End With
                Catch ex As Exception
                    ' The row itself travels with the error text so the listener can mark which
                    ' row failed.
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ROWMESSAGE", .Obj = Row, .StrValue = ex.Message})
                Finally
                    ' Obj carries the zero-based index and IntValue the total. For example, with
                    ' 10 rows the last PROGRESS event carries 9 and 10.
                    CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS", .Obj = i, .IntValue = ComprobantesList.Count})
                End Try
            Next

            ' This closing PROGRESS event carries only a general message, with no index.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "PROGRESS", .MssgGral = "Proceso Finalizado"})
            ' Waits 500 ms between the final message and the FINISHED event.
            Threading.Thread.Sleep(500)
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "FINISHED"})
        Catch ex As Exception
            ' Reached for failures outside the per-row Try, such as loading the configuration,
            ' company, certificate or PAC settings. The exception is passed along together with a
            ' prefixed message.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "ERROR", .Obj = ex, .MssgError = String.Format("CancelacionMasiva: {0}", ex.Message)})
        Finally
            ' Runs after FINISHED, after ERROR and after the early return on cancellation alike.
            CallBack.FireEvent(New CLS_BackgroundResponseInfo() With {.StepCustom = "HIDELOADING"})
        End Try
    End Sub

    ''' <summary>
    ''' Extracts a two-digit code from free motive text. The first run of two digits is taken;
    ''' failing that, the first single digit is taken and padded with a leading zero. Examples:
    ''' "Motivo 3" gives "03", "123" gives "12", and "abc" gives an empty string.
    ''' </summary>
    Public Shared Function TryGetValidCancellationMotive(ByVal motive As String) As String
        Dim myNumber As String = System.Text.RegularExpressions.Regex.Match(motive, "\d{2}").Value
        If String.IsNullOrEmpty(myNumber) Then
            myNumber = System.Text.RegularExpressions.Regex.Match(motive, "\d{1}").Value
        End If

        ' Only a single-digit match is padded; a two-digit match and an empty result pass through
        ' unchanged.
        If myNumber.Length = 1 Then
            myNumber = $"0{myNumber}"
        End If

        Return myNumber
    End Function

    ''' <summary>
    ''' Cancels one invoice. The steps are: require production mode, open a transaction, check the
    ''' series and the available folios, then call the library's cancellation and copy its response
    ''' onto the entity. Errors are not rethrown; their message goes into Observaciones. The entity
    ''' is saved in every outcome and its Id refreshed through ByRef.
    ''' </summary>
    Public Sub CancelarComprobante(ByVal GeneralConfigInfo As LORVAVEX.MINETRA.CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo,
                                   ByVal ConfiguracionPACinfo As LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects.CLS_ConfiguracionPacInfo,
                                   ByVal CertificateInfo As LORVAVEX.MINETRA.Satelites.Facturak.CLS_CertificadoInfo,
                                   ByRef ComprobanteACancelarInfo As CLS_ComprobantesACancelar_Info,
                                   ByVal motive As String, ByVal substitutionFolio As String)
        ' Stays Nothing until the transaction exists, so Catch and Finally can tell whether there
        ' is anything to roll back or dispose.
        Dim oTransac As CLS_SqlCommandWithTransaction = Nothing
        Try
            'Validando modo de producción
            If Not GeneralConfigInfo.CFDIEnProduccion Then
                ' Outside production mode nothing is sent. The message ends up in Observaciones
                ' and the entity is still saved by the Finally block.
                Throw New Exception("Sin respuesta de cancelación. (Modo Prueba)")
            End If

            ' Opened on this class's ConnectionString, which is also handed to the series and
            ' folio objects below.
            oTransac = New CLS_SqlCommandWithTransaction(ConnectionString)

            'Validando serie fiscal
            Dim m_SerieFiscal = New CLS_SerieBAL() With {
                .ConnectionString = ConnectionString
            }.GetSerieFolio("CONSREC", 0, oTransac, False)
            ' The series lookup runs inside the same transaction; when it returns nothing, the
            ' cancellation stops before any library call.
            If (m_SerieFiscal Is Nothing) Then
                Throw New Exception($"No se encontró la serie {"CONSREC"}.")
            End If

            'Validando folios disponibles
            Dim m_FoliosControlBAL = New CLS_FoliosControlBAL() With {
                .ConnectionString = ConnectionString
            }
            ' An empty instance by default; folios are counted only for the two CFDI versions
            ' checked below.
            Dim m_FoliosControlInfo = New CLS_FoliosControlInfo()
            If (GeneralConfigInfo.CFDVersion = CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.eCFDVersion.CFDi_v3_3 OrElse
                GeneralConfigInfo.CFDVersion = CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.eCFDVersion.CFDi_v4_0) Then
                m_FoliosControlInfo = m_FoliosControlBAL.GetFoliosControl(oTransac)
                ' Fails when there is no folio record or when consumed folios exceed those
                ' purchased. Equal counts pass: with 100 purchased, 100 consumed is accepted and
                ' 101 is rejected.
                If (m_FoliosControlInfo Is Nothing OrElse m_FoliosControlInfo.FolioConsumidos > m_FoliosControlInfo.FoliosComprados) Then
                    Throw New Exception($"No hay folios disponibles. Favor de verificar.")
                End If
            End If

            With ComprobanteACancelarInfo
                Dim objCFDLib As CFDLib.Bussines.FacturaHandler = New CFDLib.Bussines.FacturaHandler
                Dim objCfdiStatusInfo As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo = Nothing
                ' Credentials are requested for the PROFACT value of the enum, not for a value
                ' read from GeneralConfigInfo.
                Dim Credenciales = Facturak.BusinessLayer.CLS_PAC_BAL.GetPacCredentials(CoreFoundation.eBOOK.EntityObjects.Facturak.CLS_GeneralConfigInfo.ePSECFDI.PROFACT)
                ' The motive and substitution folio come from the parameters; CancelacionMasiva
                ' passes the entity's own normalised values.
                objCfdiStatusInfo = objCFDLib.InvoiceOneCancelaCFDI(GeneralConfigInfo.CFDIEnProduccion, Credenciales.Username, Credenciales.Password, .RFCEmisor, .RFCReceptor, .Total,
                                                                        .UUID, CertificateInfo.PfxFile, CertificateInfo.PfxPassword, motive, substitutionFolio)


                ' Cancelado becomes true only when the returned status, trimmed and upper-cased,
                ' equals "CANCELADO".
                If (objCfdiStatusInfo IsNot Nothing) Then
                    With ComprobanteACancelarInfo
                        .Cancelado = objCfdiStatusInfo.Estatus.Trim().ToUpper = "CANCELADO"
                        .Estatus = objCfdiStatusInfo.Estatus
                        .EsCancelable = objCfdiStatusInfo.EsCancelable
                        .EstatusCancelacion = objCfdiStatusInfo.EstatusCancelacion
                        .Acuse = objCfdiStatusInfo.AcuseXml
                        ' Keeps a readable summary of the four returned status values, including
                        ' the status code, which has no field of its own.
                        .Observaciones = $"Estatus: {objCfdiStatusInfo.Estatus}, EsCancelable: {objCfdiStatusInfo.EsCancelable} EstatusCancelación: {objCfdiStatusInfo.EstatusCancelacion}, CódigoEstatus: {objCfdiStatusInfo.CodigoEstatus}"
                    End With
                Else
                    ' A missing response is treated as a failure; its message is stored in
                    ' Observaciones and the transaction is rolled back.
                    Throw New Exception("Sin respuesta de cancelación.")
                End If
            End With

            ' The reference is cleared after Dispose so the Finally block does not dispose the
            ' transaction a second time.
            oTransac.CommitTransaction()
            oTransac.Dispose()
            oTransac = Nothing
        Catch ex As Exception
            ' Rolls back only when the transaction was actually opened; a failure before that
            ' point, such as test mode, has nothing to roll back.
            If (oTransac IsNot Nothing) Then
                oTransac.RollBackTransaction()
            End If

            ' Truncated to 500 characters with "...", matching the Observaciones length in the
            ' template.
            ComprobanteACancelarInfo.Observaciones = StringLimit(ex.Message, 500, "...")
        Finally
            If (oTransac IsNot Nothing) Then
                oTransac.Dispose()
            End If

            ' Runs on success and on failure. The returned Id is written back, so a first save by
            ' insert turns later saves into updates.
            ComprobanteACancelarInfo.Id = Save(ComprobanteACancelarInfo)
        End Try
    End Sub

    ''' <summary>
    ''' Queries the invoice's current status by issuer RFC, receiver RFC, total and UUID, then
    ''' copies the result onto the entity. Failures are not rethrown: the message goes into
    ''' Observaciones, and the entity is saved in every case with its Id refreshed.
    ''' </summary>
    Public Sub ConsultarComprobante(ByRef ComprobanteAConsultarInfo As CLS_ComprobantesACancelar_Info)
        Try
            With ComprobanteAConsultarInfo
                ' Uses the four identifying values set by CancelacionMasiva before this call.
                Dim CfdiStatusInfo = CLS_ComprobanteBAL.GetCfdiStatus(.RFCEmisor, .RFCReceptor, .Total, .UUID)

                If (CfdiStatusInfo IsNot Nothing) Then
                    .Observaciones = $"Estatus: {CfdiStatusInfo.Estado}, EsCancelable: {CfdiStatusInfo.EsCancelable}, EstatusCancelación: {CfdiStatusInfo.EstatusCancelacion}, CódigoEstatus: {CfdiStatusInfo.CodigoEstatus}"
                    ' Cancelado is true only when the trimmed, upper-cased state equals
                    ' "CANCELADO".
                    .Cancelado = CfdiStatusInfo.Estado.Trim.ToUpper = "CANCELADO"
                    .Estatus = CfdiStatusInfo.Estado
                    .EsCancelable = CfdiStatusInfo.EsCancelable
                    .EstatusCancelacion = CfdiStatusInfo.EstatusCancelacion
                Else
                    ' A missing response is turned into an error, so its message is recorded in
                    ' Observaciones like any other failure.
                    Throw New Exception("No fue posible obtener una respuesta.")
                End If
            End With
        Catch ex As Exception
            ComprobanteAConsultarInfo.Observaciones = StringLimit(ex.Message, 500, "...")
        Finally
            ' Saves even after a failed query, so every processed UUID leaves a stored record with
            ' its last observation.
            ComprobanteAConsultarInfo.Id = Save(ComprobanteAConsultarInfo)
        End Try
    End Sub


    ''' <summary>
    ''' Builds a book dataset with this filter only to test whether any header row matches. It
    ''' returns True when at least one row has no cancellation request date.
    ''' </summary>
    Public Function ComprobantesACancelarSinFechaDeSolicitudDeCancelacion() As Boolean
        If (New CLS_BookDataset("eFactCancelacion", " NUM_DOC>0 and Tipo = 1 and EstatusCancelacion = 6 and fechaSolicitudCancelacion is null ").HeaderTable.Rows.Count > 0) Then Return True Else Return False
    End Function
    ''' <summary>
    ''' Merges pending cancellations into the "eFactCancelacion" book. A UUID found in the book
    ''' updates its row in memory and fills only blank columns. A missing UUID is saved at once as a
    ''' new cancellation record. The edited rows are written by a single Update after the loop.
    ''' </summary>
    Public Sub ActualizaCancelacionesPendientes(dtCanPen As DataTable)
        Try
            Dim CLS_Book As New CLS_Book
            ' Used only when the gMaestraSAT book exists, to fill series, folio and voucher type.
            Dim CLS_gMaestraSAT_BAL = New Satelites.AuditaNET.Core.BusinessLayer.CLS_gMaestraSAT_BAL

            ' Loads every row matching this filter, without the null-date condition used in
            ' ComprobantesACancelarSinFechaDeSolicitudDeCancelacion, so rows that already have a
            ' date are refreshed too.
            Dim BookDsCancelaciones As New LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.CLS_BookDataset("eFactCancelacion",
                                                                                                            " NUM_DOC>0 and Tipo = 1 " &
                                                                                                            " And EstatusCancelacion = 6")
            Dim m_FacturasCancelacion_BAL As New Facturak.BusinessLayer.CLS_FacturasCancelacion_BAL
            ' Formatting and reparsing drops fractional seconds. The same timestamp is shared by
            ' every detail entry created in this run.
            Dim FechaConsulta As DateTime = CDate(Now.ToString("yyyy-MM-dd HH:mm:ss"))

            ' With Nothing or an empty table, no row is touched and Update is not called.
            If dtCanPen IsNot Nothing AndAlso dtCanPen.Rows.Count > 0 Then
                For Each canApen As DataRow In dtCanPen.Rows
                    ' Matches the pending entry's FolioFiscal against the UUID column with a
                    ' filter such as "UUID='value'".
                    Dim row() As DataRow = BookDsCancelaciones.HeaderTable.Select(String.Format("{0}='{1}'", "UUID", canApen("FolioFiscal").ToString))
                    If row IsNot Nothing AndAlso row.Count > 0 Then
                        ' Currency style accepts symbols and group separators, so "$1,234.50"
                        ' becomes 1234.5; a blank value is stored as 0.
                        row(0)("Total") = Double.Parse(If(Not String.IsNullOrWhiteSpace(canApen("Total").ToString), canApen("Total").ToString, "0"), Globalization.NumberStyles.Currency)
                        ' Both date columns receive the same request date, stored as text in
                        ' "yyyy-MM-dd HH:mm:ss" form.
                        row(0)("FechaSolicitudCancelacion") = Convert.ToDateTime(canApen("FechaSolicitudAceptacionoRechazo").ToString).ToString("yyyy-MM-dd HH:mm:ss")
                        row(0)("FechaSolicitud") = Convert.ToDateTime(canApen("FechaSolicitudAceptacionoRechazo").ToString).ToString("yyyy-MM-dd HH:mm:ss")
                        row(0)("MotivoSAT") = canApen("MotivoCancelacion")
                        row(0)("FolioSustitucion") = canApen("FolioSustitucion")

                        ' Existing values are kept; the pending entry fills only columns that are
                        ' blank.
                        If String.IsNullOrWhiteSpace(row(0)("RFCEmisor").ToString) Then row(0)("RFCEmisor") = canApen("RFCEmisor")
                        If String.IsNullOrWhiteSpace(row(0)("EmisorRazonSocial").ToString) Then row(0)("EmisorRazonSocial") = canApen("RazonSocialdelEmisor")
                        If String.IsNullOrWhiteSpace(row(0)("FechaEmision").ToString) Then row(0)("FechaEmision") = CDate(canApen("FechadeEmision").ToString)
                        If String.IsNullOrWhiteSpace(row(0)("RFCReceptor").ToString) Then row(0)("RFCReceptor") = canApen("RFCReceptor")
                        If String.IsNullOrWhiteSpace(row(0)("ReceptorRazonSocial").ToString) Then row(0)("ReceptorRazonSocial") = canApen("RazonSocialdelReceptor")

                        ' The gMaestraSAT enrichment is skipped when that book does not exist.
                        If CLS_Book.ChkifBookExists("gMaestraSAT") Then

                            Dim myGMaestra = CLS_gMaestraSAT_BAL.GetEntityObjectsByUUID(row(0)("UUID").ToString, New Satelites.AuditaNET.Core.EntityObjects.CLS_gMaestraSATFieldNames)
                            If myGMaestra IsNot Nothing Then
                                If String.IsNullOrWhiteSpace(row(0)("FolioNumber").ToString) Then row(0)("FolioNumber") = myGMaestra.Folio
                                If String.IsNullOrWhiteSpace(row(0)("FolioSerie").ToString) Then row(0)("FolioSerie") = myGMaestra.Serie
                                ' Keeps only the upper-cased first character of the type's text;
                                ' for example, "ingreso" is stored as "I".
                                If String.IsNullOrWhiteSpace(row(0)("TipoComprobante").ToString) Then row(0)("TipoComprobante") = CStr(myGMaestra.TipoComprobante.ToString.Substring(0, 1)).ToUpper
                            End If
                        End If
                    Else
                        ' No book row exists for this UUID, so a new cancellation record is built
                        ' and saved immediately, independently of the Update at the end.
                        Dim oCLS_FacturasCancelacion_Info As New Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info
                        With oCLS_FacturasCancelacion_Info
                            .Tipo = Facturak.EntityObjects.CLS_FacturasCancelacion_Info.eTipoCancelacion.CFD
                            .UUID = canApen("FolioFiscal")
                            .FechaSolicitud = Convert.ToDateTime(canApen("FechaSolicitudAceptacionoRechazo").ToString)
                            ' A new object whose emission date is not after 1900-01-01 takes the
                            ' date from the pending entry.
                            If .FechaEmision <= CDate("1900-01-01") Then
                                .FechaEmision = Convert.ToDateTime(canApen("FechadeEmision").ToString)
                            End If
                            .FechaSolicitudcancelacion = Convert.ToDateTime(canApen("FechaSolicitudAceptacionoRechazo").ToString)
                            .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.EnElSAT
                            .RFCEmisor = If(canApen("RFCEmisor") = "", "", canApen("RFCEmisor"))
                            .EmisorRazonSocial = If(canApen("RazonSocialdelEmisor") = "", "", canApen("RazonSocialdelEmisor"))
                            .RFCReceptor = If(canApen("RFCReceptor") = "", "", canApen("RFCReceptor"))
                            .ReceptorRazonSocial = If(canApen("RazonSocialdelReceptor") = "", "", canApen("RazonSocialdelReceptor"))
                            ' Only "$" is stripped before conversion. Unlike the branch above, an
                            ' empty Total is not replaced by 0, so it throws and ends the whole
                            ' method through the outer Catch.
                            .Total = Convert.ToDouble(canApen("Total").ToString.Replace("$", ""))
                            .MotivoSAT = canApen("MotivoCancelacion")
                            ' The substitution folio is copied only when the pending entry has a
                            ' value for it.
                            If Not canApen("FolioSustitucion") Is DBNull.Value Then
                                .FolioSustitucion = canApen("FolioSustitucion")
                            End If

                            ' A single detail entry records the query time, the logged-in user and
                            ' the UUID, with a blank series, folio 0 and PSECFDI -1.
                            Dim oDetailsInfo = New Satelites.Facturak.EntityObjects.CLS_FacturasCancelacion_Info.DetailsInfo
                            With oDetailsInfo
                                .FechaConsulta_ = FechaConsulta
                                .Usuario_ = EVRERA.GLOBAL.gUsuario.Login
                                .UUID_ = oCLS_FacturasCancelacion_Info.UUID
                                .FolioSerie_ = ""
                                .FolioNumber_ = 0
                                .PSECFDI_ = -1

                                ' The list is created on first use so the Add below has a target.
                                If (oCLS_FacturasCancelacion_Info.Details Is Nothing) Then
                                    oCLS_FacturasCancelacion_Info.Details = New List(Of Facturak.EntityObjects.CLS_FacturasCancelacion_Info.DetailsInfo)
                                End If
                                oCLS_FacturasCancelacion_Info.Details.Add(oDetailsInfo)
                            End With

                            ' Saved per entry. If a later entry throws, records already saved stay
                            ' saved, while the book edits made so far are lost because Update is
                            ' never reached.
                            m_FacturasCancelacion_BAL.Save(oCLS_FacturasCancelacion_Info)

                        End With
                    End If

                Next
                ' Writes all in-memory edits to the matched book rows in one call, after the loop.
                BookDsCancelaciones.Update()
            End If
        Catch ex As Exception
            ' The inner message is kept with the method name as a prefix.
            Throw New Exception("ActualizaCancelacionesPendientes: " & ex.Message)
        End Try
    End Sub

End Class
End Namespace
