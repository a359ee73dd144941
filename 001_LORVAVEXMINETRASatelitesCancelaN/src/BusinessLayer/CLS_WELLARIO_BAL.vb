' Calls a SOAP 1.1 web service and turns its reply for checking invoices to cancel into a small
' result object. Invoke checks that WebServiceUrl and the method name are set, wraps the
' parameters in an element named after the method under XmlNamespace, and sends the request
' through SOAP. ComprobarFacturasaCancelar fills the four parameters, calls Invoke, saves the
' request and response text to capture files, and treats any HTTP status other than OK as an
' error. GetComprobarFacturasaCancelarResponse then reads the reply through a DataSet.
' WebServiceUrl must be set before any call. Every failure is rethrown with a text prefix added at
' each level.
Imports LORVAVEX.PROCNASA.BusinessLayer.CLS_WebService
Imports System.IO
Imports System.Net
Imports System.Xml

Namespace BusinessLayer
  Public Class CLS_WELLARIO_BAL

    ''' <summary>
    ''' The constructor assigns this value, so request bodies carry a namespace even if the caller
    ''' never sets XmlNamespace.
    ''' </summary>
    Public Const DefaulXmlns As String = "http://ws.tienda.example"
    Private _WebServiceUrl As String
    Private _xmlns As String

    Public Sub New()
      Me.XmlNamespace = DefaulXmlns
    End Sub

    Public Property WebServiceUrl As String
      Get
        Return Me._WebServiceUrl
      End Get
      Set(value As String)
        Me._WebServiceUrl = value
      End Set
    End Property

    Public Property XmlNamespace As String
      Get
        Return Me._xmlns
      End Get
      Set(value As String)
        Me._xmlns = value
      End Set
    End Property

    ''' <summary>
    ''' Builds the request body itself through CustomSoapRequestString and returns the raw SOAP
    ''' reply unchanged. Status checks and parsing are left to the caller.
    ''' </summary>
    Public Function Invoke(ByVal MethodName As String, ByVal Params As Dictionary(Of String, String), ByVal Encode As Boolean) As SOAP.WsResponseInfo

      Try

        ' Both checks run inside the Try, so their messages also arrive prefixed with
        ' "modWellario.Invoke => ".
        If String.IsNullOrEmpty(Me.WebServiceUrl) Then
          Throw New Exception("El parámetro WebServiceUrl no puede ir vacío.")
        ElseIf String.IsNullOrEmpty(MethodName) Then
          Throw New Exception("El parámetro MethodName no puede ir vacío.")
        End If

        ' Inicializar el objeto 'SOAP'
        Dim oSoap As New SOAP(Me.WebServiceUrl, Me.XmlNamespace, SOAP.eSoapVersion.v1_1)

        ' Inicializar la petición
        Dim oRequest As New SOAP.WsRequestInfo
        With oRequest
          .MethodName = MethodName
          .Params = Params
          .Encode = Encode
          ' The SOAPAction value is the method name inside literal double quotes, e.g.
          ' "ComprobarFacturasaCancelar" with the quotes included.
          .SoapAction = String.Format("""{0}""", .MethodName)
          .CustomSoapRequestString = "<{1} xmlns=""{0}"">{2}</{1}>"
          .CustomSoapRequestString = String.Format(.CustomSoapRequestString, oSoap.Xmlns, .MethodName, SOAP.GetParamsString(.Params, .Encode))
        End With

        ' Invocar el servicio y obtener la respuesta
        Dim Response As SOAP.WsResponseInfo = oSoap.Invoke(oRequest)

        Return Response

      Catch ex As Exception
        ' Only the message is carried into the new exception. The original exception type and
        ' stack trace are not kept.
        Throw New Exception(String.Format("modWellario.Invoke => {0}", ex.Message))
      End Try

    End Function

    ''' <summary>
    ''' Returns Nothing when the reply lacks the expected result table, row or columns. Every error
    ''' is rethrown with nested prefixes, e.g. "No se pudieron comprobar las facturas a cancelar.
    ''' =&gt; modWellario.Invoke =&gt; ...".
    ''' </summary>
    Public Function ComprobarFacturasaCancelar(ByVal origenComprobante As String, ByVal UUID As String, ByVal emisor As String, ByVal departamento As String) As ComprobarFacturasaCancelarResponse
      Try
        ' Inicializar los parámetros del método
        Dim Params As New Dictionary(Of String, String)
        Params.Add("origenComprobante", origenComprobante)
        Params.Add("UUID", UUID)
        Params.Add("emisor", emisor)
        Params.Add("departamento", departamento)

        ' Invocar al método del servicio web y obtener el resultado
        Dim oResponseInfo As SOAP.WsResponseInfo = Invoke("ComprobarFacturasaCancelar", Params, False)
        ' This check must come before SaveRequest and SaveResponse, because both of them read
        ' members of the reply object.
        If oResponseInfo Is Nothing Then
          Throw New Exception("No se pudieron comprobar las facturas a cancelar. (1)")
        End If
        ' The capture files are written before the status check, so failed calls are recorded as
        ' well.
        SaveRequest(oResponseInfo)
        SaveResponse(oResponseInfo)
        If oResponseInfo.StatusCode <> HttpStatusCode.OK Then
          ' A message reported in the exception info is preferred over the generic text built from
          ' the status code.
          If oResponseInfo.ResponseExceptionInfo IsNot Nothing Then
            Throw New Exception(oResponseInfo.ResponseExceptionInfo.Message)
          Else
            Throw New Exception(String.Format("No se pudieron comprobar las facturas a cancelar. HttpStatusCode : {0}.", oResponseInfo.StatusCode))
          End If
        End If

        ' Parsear el resultado XML
        Dim XmlContent As String = oResponseInfo.ResponseString
        Dim oResponse As ComprobarFacturasaCancelarResponse = GetComprobarFacturasaCancelarResponse(XmlContent)
        Return oResponse
      Catch ex As Exception
        Throw New Exception(String.Format("No se pudieron comprobar las facturas a cancelar. => {0}", ex.Message))
      End Try
    End Function

    Public Function GetComprobarFacturasaCancelarResponse(ByVal StringXml As String) As ComprobarFacturasaCancelarResponse
      Try

        ' Nothing, empty or whitespace-only input skips parsing and falls through to Return
        ' Nothing.
        If Not String.IsNullOrWhiteSpace(StringXml) Then
          Using ds = New DataSet
            Using sr = New StringReader(StringXml)
              Dim oSettings As New XmlReaderSettings
              ' With DTDs prohibited and no resolver set, a document that contains a DOCTYPE makes
              ' ReadXml throw instead of being processed.
              oSettings.DtdProcessing = DtdProcessing.Prohibit
              oSettings.XmlResolver = Nothing
              Using xr = XmlReader.Create(sr, oSettings)
                ' ReadXml infers tables from element names. A ComprobarFacturasaCancelarResult
                ' element with estado and mensaje children becomes a table with those two columns.
                ds.ReadXml(xr)
              End Using

              'Obtiene la tabla Resultados
              Dim sTable As String = "ComprobarFacturasaCancelarResult"

              If ds.Tables.Contains(sTable) AndAlso _
                ds.Tables(sTable).Rows.Count > 0 AndAlso _
                ds.Tables(sTable).Columns.Contains("estado") AndAlso _
                ds.Tables(sTable).Columns.Contains("mensaje") Then

                Dim oResponse As New ComprobarFacturasaCancelarResponse
                ' Only the first row is read, and any further rows are ignored. CInt turns text
                ' such as "1" into 1 and throws on non-numeric text. A missing mensaje value
                ' (DBNull) makes CStr throw, and the error is rewrapped below.
                With ds.Tables(sTable).Rows(0)
                  oResponse.estado = CInt(.Item("estado"))
                  oResponse.mensaje = CStr(.Item("mensaje"))
                End With
                Return oResponse

              End If

            End Using
          End Using
        End If

        Return Nothing

      Catch ex As Exception
        Throw New Exception(String.Format("modWellario.GetComprobarFacturasaCancelarResponse => {0}", ex.Message))
      End Try
    End Function

    ''' <summary>
    ''' Writes only when the capture file already exists in the current directory, so creating that
    ''' file turns capture on, and each call overwrites it. The text written is the request, or else
    ''' the exception message, or else the status code name. The empty Catch keeps any file error
    ''' from reaching the caller.
    ''' </summary>
    Private Sub SaveRequest(ByVal oResponseInfo As SOAP.WsResponseInfo)
      Try
        Const FILE_REQUEST As String = "Request_Cancelaciones_Wellario.xml"
        Dim Path As String = IO.Path.Combine(Environment.CurrentDirectory, FILE_REQUEST)
        If File.Exists(Path) Then
          If Not String.IsNullOrWhiteSpace(oResponseInfo.RequestString) Then
            File.WriteAllText(Path, oResponseInfo.RequestString)
          ElseIf oResponseInfo.ResponseExceptionInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(oResponseInfo.ResponseExceptionInfo.Message) Then
            File.WriteAllText(Path, oResponseInfo.ResponseExceptionInfo.Message)
          Else
            File.WriteAllText(Path, oResponseInfo.StatusCode.ToString())
          End If
        End If
      Catch : End Try
    End Sub

    ''' <summary>
    ''' Follows the same rules as SaveRequest, but the response string is written first, using its
    ''' own file.
    ''' </summary>
    Private Sub SaveResponse(ByVal oResponseInfo As SOAP.WsResponseInfo)
      Try
        Const FILE_RESPONSE As String = "Response_Cancelaciones_Wellario.xml"
        Dim Path As String = IO.Path.Combine(Environment.CurrentDirectory, FILE_RESPONSE)
        If File.Exists(Path) Then
          If Not String.IsNullOrWhiteSpace(oResponseInfo.ResponseString) Then
            File.WriteAllText(Path, oResponseInfo.ResponseString)
          ElseIf oResponseInfo.ResponseExceptionInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(oResponseInfo.ResponseExceptionInfo.Message) Then
            File.WriteAllText(Path, oResponseInfo.ResponseExceptionInfo.Message)
          Else
            File.WriteAllText(Path, oResponseInfo.StatusCode.ToString())
          End If
        End If
      Catch : End Try
    End Sub

    ''' <summary>
    ''' Holds the estado and mensaje values taken from the first row of the result table.
    ''' </summary>
    Public Class ComprobarFacturasaCancelarResponse
      Public Property estado As Integer
      Public Property mensaje As String
    End Class

  End Class
End Namespace
