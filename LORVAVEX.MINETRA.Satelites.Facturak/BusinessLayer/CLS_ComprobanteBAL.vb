Imports System.Globalization
Imports System.Net
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer

Namespace BusinessLayer

    ''' <summary>The issued CFDIs (eFact_CFD) and SAT's status of any CFDI.</summary>
    Partial Public Class CLS_ComprobanteBAL

        ''' <summary>
        ''' Defaults to the system connection string; every data-layer object and helper business
        ''' object this class creates is given this value at the moment it is created.
        ''' </summary>
        Public Property ConnectionString As String = [GLOBAL].CONFIG.SystemConnectionString

        ''' <summary>
        ''' DAL() and GetBookStructure read this, so overriding it moves every default lookup and
        ''' write of the class to another book.
        ''' </summary>
        Protected Overridable ReadOnly Property BookName As String = DataLayer.CLS_ComprobanteDAL.IssuedBookName

        Protected Function DAL() As DataLayer.CLS_ComprobanteDAL
            ' A new data-layer object is built on each call, so a change to ConnectionString after
            ' construction applies to the next call.
            Return New DataLayer.CLS_ComprobanteDAL With {.ConnectionString = ConnectionString, .BookName = BookName}
        End Function

        Public Function GetBookStructure(AssemblyName As String) As CLS_BookStructure
            ' Builds the book definition from the data layer's field list under the book name
            ' chosen by this class or its subclass.
            Return DataLayer.BookTemplates.Build(AssemblyName, BookName, "Comprobantes", "1.0.0.0", DataLayer.CLS_ComprobanteDAL.Fields)
        End Function

        ''' <summary>
        ''' Asks SAT's CFDI status service (address in the setting SatCfdiStatusUrl) about the CFDI
        ''' printed as ?re=issuer&amp;rr=receiver&amp;tt=total&amp;id=UUID. An unknown CFDI comes back with
        ''' Estado "No Encontrado".
        ''' </summary>
        Public Shared Function GetCfdiStatus(RfcEmisor As String, RfcReceptor As String, Total As Double, UUID As String) As CLS_CfdiStatusInfo
            Try
                ' Total is written with six decimals in invariant culture, so 1160.5 becomes
                ' "1160.500000" whatever the thread culture is.
                Dim expresion As String = String.Format("?re={0}&rr={1}&tt={2}&id={3}", RfcEmisor, RfcReceptor, Total.ToString("0.000000", CultureInfo.InvariantCulture), UUID)
                ' The expression is wrapped in CDATA, so the ampersands of the query need no XML
                ' escaping.
                Dim envelope As String = "<?xml version=""1.0"" encoding=""utf-8""?><soapenv:Envelope xmlns:soapenv=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:tem=""http://tempuri.org/"">" &
                    "<soapenv:Header/><soapenv:Body><tem:Consulta><tem:expresionImpresa><![CDATA[" & expresion & "]]></tem:expresionImpresa></tem:Consulta></soapenv:Body></soapenv:Envelope>"
                Dim answer As String
                Using client As New WebClient()
                    client.Encoding = Encoding.UTF8
                    client.Headers.Add("Content-Type", "text/xml; charset=utf-8")
                    client.Headers.Add("SOAPAction", "http://tempuri.org/IConsultaCFDIService/Consulta")
                    ' The endpoint address comes from the setting SatCfdiStatusUrl.
                    answer = client.UploadString(CFDLib.Bussines.FacturaHandler.GetServiceUrl("SatCfdiStatusUrl"), "POST", envelope)
                End Using
                ' Matching by local name finds the result element whatever namespace prefix the
                ' reply uses.
                Dim result As XElement = XDocument.Parse(answer).Descendants().FirstOrDefault(Function(e) e.Name.LocalName = "ConsultaResult")
                If result Is Nothing Then Throw New Exception("El SAT no devolvió el acuse de la consulta.")
                ' A field missing from the reply becomes an empty string, not Nothing.
                Dim value = Function(name As String) If(result.Elements().FirstOrDefault(Function(e) e.Name.LocalName = name)?.Value, String.Empty)
                Return New CLS_CfdiStatusInfo With {.RfcEmisor = RfcEmisor, .RfcReceptor = RfcReceptor, .Total = Total, .UUID = UUID,
                    .CodigoEstatus = value("CodigoEstatus"), .Estado = value("Estado"), .EsCancelable = value("EsCancelable"), .EstatusCancelacion = value("EstatusCancelacion")}
            Catch ex As Exception
                ' Any failure, whether network, XML parsing or a missing result, reaches the
                ' caller as a plain Exception whose message starts with the method name.
                Throw New Exception(String.Format("GetCfdiStatus: {0}", ex.Message))
            End Try
        End Function

        ''' <summary>The CFDI type (TypeCFD) of an operation type, from the operation types book; ingreso when it is unknown.</summary>
        Public Function GetCFDTypeByOperType(OperationType As Integer) As Integer
            Dim tipo As CLS_TipoComprobanteInfo = New CLS_TipoComprobanteBAL With {.ConnectionString = ConnectionString}.GetTipoComprobante(OperationType)
            ' An operation type the types book does not know yields Ingreso.
            Return If(tipo Is Nothing, CInt(TypeCFD.Ingreso), CInt(tipo.TipoCFD))
        End Function

        Public Function GetComprobante(UUID As String) As CLS_ComprobanteInfo
            ' Uses the default book of this class, issued or received.
            Return DAL().GetComprobante(UUID)
        End Function

        Public Function GetComprobanteByUUID(UUID As String) As CLS_ComprobanteInfo
            ' Performs the same lookup as GetComprobante.
            Return DAL().GetComprobante(UUID)
        End Function

        ''' <summary>The CFDI of the UUID in the book BookId (issued or received book).</summary>
        Public Function GetComprobante2(UUID As String, BookId As Integer) As CLS_ComprobanteInfo
            Dim book As String = New CLS_Book With {.ConnectionString = ConnectionString}.GetBook(BookId)?.Name
            ' An unknown BookId returns Nothing instead of falling back to the default book.
            If String.IsNullOrEmpty(book) Then Return Nothing
            Return New DataLayer.CLS_ComprobanteDAL With {.ConnectionString = ConnectionString, .BookName = book}.GetComprobante(UUID)
        End Function

        Public Function GetXml(UUID As String) As String
            Return DAL().GetValue(UUID, "CFDXML")
        End Function

        Public Function GetXmlAcuseCancelado(UUID As String, Optional BookId As Integer = 0) As String
            ' When BookId is 0 or names no book, the value is read from the default book.
            If BookId > 0 Then
                Dim book As String = New CLS_Book With {.ConnectionString = ConnectionString}.GetBook(BookId)?.Name
                If Not String.IsNullOrEmpty(book) Then Return New DataLayer.CLS_ComprobanteDAL With {.ConnectionString = ConnectionString, .BookName = book}.GetValue(UUID, "AcuseCancelado")
            End If
            Return DAL().GetValue(UUID, "AcuseCancelado")
        End Function

        ''' <summary>The XML of the CFDI as the invoice book keeps it.</summary>
        Public Function GetGenericXML(ComprobanteInfo As CLS_ComprobanteInfo) As String
            ' A local DAL is used so that changing its BookName does not affect other calls.
            Dim dal As DataLayer.CLS_ComprobanteDAL = Me.DAL()
            ' A CFDI with no book id, or with an unknown one, is read from the default book.
            If ComprobanteInfo.ComprobanteBookId > 0 Then
                Dim book As String = New CLS_Book With {.ConnectionString = ConnectionString}.GetBook(ComprobanteInfo.ComprobanteBookId)?.Name
                If Not String.IsNullOrEmpty(book) Then dal.BookName = book
            End If
            Return dal.GetValue(ComprobanteInfo.UUID, "CFDXML")
        End Function

        ''' <summary>The XML of the CFDI as Guardata's master book (gMaestra) keeps it.</summary>
        Public Function GetGenericXMLInGuardata(UUID As String) As String
            Dim table As String = New CLS_MAESTRA With {.ConnectionString = ConnectionString}.GetHeaderTableName("gMaestra")
            If String.IsNullOrEmpty(table) Then Return String.Empty
            ' UUID is passed as a parameter and Nothing is sent as an empty string; only rows with
            ' NUM_DOC greater than 0 are considered.
            Dim dt As DataTable = DataLayer.Sql.Table(ConnectionString, String.Format("SELECT XML FROM [{0}] WHERE NUM_DOC > 0 AND UUID = @UUID", table), "@UUID", If(UUID, String.Empty))
            ' No row or a null XML column gives an empty string.
            Return If(dt.Rows.Count = 0 OrElse IsDBNull(dt.Rows(0)(0)), String.Empty, CStr(dt.Rows(0)(0)))
        End Function

        Public Function GetUploadPDFFileName(BookId As Integer, DocumentId As Integer, FieldName As String, ConnectionString As String) As String
            ' The ConnectionString parameter, not the instance property, is passed on.
            Return New CLS_FileFieldAttachmentBAL With {.ConnectionString = ConnectionString}.GetFileName(BookId, "E", DocumentId, FieldName)
        End Function

        Public Function GetFileDataBytes(BookId As Integer, DocumentId As Integer, FieldName As String, ConnectionString As String) As Byte()
            Return New CLS_FileFieldAttachmentBAL With {.ConnectionString = ConnectionString}.GetFileData(BookId, "E", DocumentId, FieldName)
        End Function

        ''' <summary>Marks the CFDI as delivered.</summary>
        Public Sub SetStatusEnvio(ComprobanteInfo As CLS_ComprobanteInfo)
            ' Only the Enviado field of the row with this Id is written.
            DAL().SetValues(ComprobanteInfo.Id, New List(Of CLS_FieldValues) From {New CLS_FieldValues("Enviado", True)})
        End Sub

        ''' <summary>
        ''' Takes the cancellation state SAT or the PAC reported into the CFDI and its book, with the
        ''' PAC that was asked. Returns False when SAT says the CFDI cannot be cancelled.
        ''' </summary>
        Public Function SetComprobanteEstatusCancelacion(ComprobanteInfo As CLS_ComprobanteInfo, CfdiStatus As CFDLib.Bussines.FacturaHandler.CfdiStatusInfo, PAC As Object) As Boolean
            ' With no status there is nothing to record, and the CFDI is treated as cancellable.
            If CfdiStatus Is Nothing Then Return True
            ' Estatus is compared after trimming and ignoring case, so " cancelado " with a
            ' cancellation status that maps to Ninguno is recorded as Cancelado.
            If String.Equals(If(CfdiStatus.Estatus, String.Empty).Trim(), "Cancelado", StringComparison.OrdinalIgnoreCase) AndAlso
               CLS_CancelacionCFDI.GetEnumEstatusCancelacion(CfdiStatus.EstatusCancelacion) = CLS_ComprobanteInfo.eEstatusCancelacion.Ninguno Then
                ComprobanteInfo.EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado
            Else
                ' Any other combination stores the mapped cancellation status as it is.
                ComprobanteInfo.EstatusCancelacion = CLS_CancelacionCFDI.GetEnumEstatusCancelacion(CfdiStatus.EstatusCancelacion)
            End If
            ' Without a PAC, the PSECFDICAN already on the object is kept and then saved.
            If PAC IsNot Nothing Then ComprobanteInfo.PSECFDICAN = CInt(PAC)
            ' A CFDI without a stored Id is updated only in memory.
            If ComprobanteInfo.Id > 0 Then
                ' The acknowledgement XML is stored as an empty string when the status carries
                ' none.
                DAL().SetValues(ComprobanteInfo.Id, New List(Of CLS_FieldValues) From {
                    New CLS_FieldValues("EstatusCancelacion", CInt(ComprobanteInfo.EstatusCancelacion)),
                    New CLS_FieldValues("PSECFDICAN", ComprobanteInfo.PSECFDICAN),
                    New CLS_FieldValues("AcuseCancelado", If(CfdiStatus.AcuseXml, String.Empty))})
            End If
            ' The result depends only on EsCancelable and is returned whether or not anything was
            ' saved; every mapping other than No_Cancelable returns True.
            Return CLS_CancelacionCFDI.GetEnumEsCancelable(CfdiStatus.EsCancelable) <> CLS_ComprobanteInfo.eEsCancelable.No_Cancelable
        End Function

    End Class

    ''' <summary>The received CFDIs (eFact_ReceivedCFD).</summary>
    Public Class CLS_ReceivedComprobanteBAL
        Inherits CLS_ComprobanteBAL

        ''' <summary>
        ''' Because DAL() and GetBookStructure read BookName, every inherited default-book operation
        ''' works on the received book.
        ''' </summary>
        Protected Overrides ReadOnly Property BookName As String = DataLayer.CLS_ComprobanteDAL.ReceivedBookName

    End Class

End Namespace
