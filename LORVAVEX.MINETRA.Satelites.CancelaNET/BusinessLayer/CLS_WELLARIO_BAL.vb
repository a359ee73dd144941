' Calls a SOAP 1.1 web service through the shared CLS_WebService.SOAP helper and turns its reply
' into a small result object. ComprobarFacturasaCancelar packs its four arguments into a parameter
' dictionary and sends them through Invoke. It then copies the raw request and response to files
' in the current directory when those files exist, checks the HTTP status, and parses the body
' with GetComprobarFacturasaCancelarResponse. WebServiceUrl must be set before any call, and xmlns
' starts at DefaulXmlns. Each failure is rethrown with the method name prefixed to the message, so
' messages nest, e.g. "ComprobarFacturasaCancelar: Invoke: ...".
Imports System.Net
Imports System.IO
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace BusinessLayer

Public Class CLS_WELLARIO_BAL

#Region "PROPIEDADES"

    ''' <summary>
    ''' Namespace bound to the wsn prefix of each request envelope unless xmlns is changed.
    ''' </summary>
    Public Const DefaulXmlns As String = "http://ws.cliente.example"

    Private _WebServiceUrl As String
    Public Property WebServiceUrl() As String
        Get
            Return _WebServiceUrl
        End Get
        Set(value As String)
            _WebServiceUrl = value
        End Set
    End Property

    Private _xmlns As String
    Public Property xmlns() As String
        Get
            Return _xmlns
        End Get
        Set(value As String)
            _xmlns = value
        End Set
    End Property

#End Region

#Region "METODOS PUBLICOS"

    Sub New()
        MyClass.xmlns = DefaulXmlns
    End Sub

    ''' <summary>
    ''' Builds a hand-written SOAP envelope, sends it through the helper and returns the helper's
    ''' response info without checking its status. For MethodName "ComprobarFacturasaCancelar",
    ''' SoapAction becomes urn:ComprobarFacturasaCancelar wrapped in double quotes, and the body
    ''' element is &lt;wsn:ComprobarFacturasaCancelar&gt; holding the helper's rendering of Params.
    ''' </summary>
    Public Function Invoke(MethodName As String, Params As Dictionary(Of String, String), Encode As Boolean) As CLS_WebService.SOAP.WsResponseInfo
        Try
            If (String.IsNullOrEmpty(MyClass.WebServiceUrl)) Then
                Throw New Exception("No se recibió el parámetro correcto <WebServiceUrl>.")
            End If
            If (String.IsNullOrEmpty(MethodName)) Then
                Throw New Exception("No se recibió el parámetro correcto <MethodName>.")
            End If

            Dim SOAP = New CLS_WebService.SOAP(MyClass.WebServiceUrl, MyClass.xmlns, CLS_WebService.SOAP.eSoapVersion.Soap11)
            Dim request = New CLS_WebService.SOAP.WsRequestInfo()
            With request
                .MethodName = MethodName
                .Params = Params
                .Encode = Encode
                .SoapAction = String.Format("""urn:{0}""", .MethodName)
                .CustomSoapRequestString = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:wsn=""{0}""><soap:Body><wsn:{1}>{2}</wsn:{1}></soap:Body></soap:Envelope>"
                ' {1} appears twice so the opening and closing tags match. {2} is filled by
                ' GetParamsString, with Encode passed through to it.
                .CustomSoapRequestString = String.Format(.CustomSoapRequestString, SOAP.Xmlns, .MethodName, CLS_WebService.SOAP.GetParamsString(.Params, .Encode))
            End With
            Return SOAP.Invoke(request)
        Catch ex As Exception
            ' Only the message survives; the original exception is not attached as an inner
            ' exception.
            Throw New Exception(String.Format("Invoke: {0}", ex.Message))
        End Try
    End Function

    Public Function ComprobarFacturasaCancelar(origenComprobante As String, UUID As String, emisor As String, departamento As String) As ComprobarFacturasaCancelarResponse
        Try
            Dim Params = New Dictionary(Of String, String)
            Params.Add("origenComprobante", origenComprobante)
            Params.Add("UUID", UUID)
            Params.Add("emisor", emisor)
            Params.Add("departamento", departamento)

            Dim response = Invoke("ComprobarFacturasaCancelar", Params, False)
            If (response Is Nothing) Then
                Throw New Exception("Error al consumir el WebService, no regresó una respuesta.")
            End If

            ' Both captures run before the status check, so failed calls are recorded too. Their
            ' own errors are swallowed and never stop the call.
            SaveRequest(response)
            SaveResponse(response)

            ' A non-OK status becomes an exception, preferring the helper's exception message over
            ' the bare status code.
            If (response.StatusCode <> HttpStatusCode.OK) Then
                If (response.ResponseExceptionInfo IsNot Nothing) Then
                    Throw New Exception(response.ResponseExceptionInfo.Message)
                Else
                    Throw New Exception(String.Format("Error al consumir el WebService: {0}", response.StatusCode))
                End If
            Else
                ' This can return Nothing when the body lacks the expected element, so callers
                ' must handle a Nothing result.
                Return GetComprobarFacturasaCancelarResponse(response.ResponseString)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("ComprobarFacturasaCancelar: {0}", ex.Message))
        End Try
    End Function

#End Region

#Region "METODOS PRIVADOS"

    ''' <summary>
    ''' Reads the reply into a DataSet, which infers tables from nested elements: the
    ''' ComprobarFacturasaCancelarResponse element becomes a table, and its estado and mensaje
    ''' children become columns. Only the first row is used. Blank input, or a missing table, row or
    ''' column, yields Nothing. A non-numeric or empty estado makes CInt fail, and that failure is
    ''' rethrown with this method's prefix.
    ''' </summary>
    Public Function GetComprobarFacturasaCancelarResponse(StringXml As String) As ComprobarFacturasaCancelarResponse
        Try
            If (Not String.IsNullOrWhiteSpace(StringXml)) Then
                Using ds = New DataSet()
                    Using reader = New StringReader(StringXml)
                        ds.ReadXml(reader)
                    End Using
                    Dim tableName = "ComprobarFacturasaCancelarResponse"
                    If (ds.Tables.Contains(tableName) AndAlso ds.Tables(tableName).Rows.Count > 0 AndAlso ds.Tables(tableName).Columns.Contains("estado") AndAlso ds.Tables(tableName).Columns.Contains("mensaje")) Then
                        Dim obj = New ComprobarFacturasaCancelarResponse()
                        Dim row = ds.Tables(tableName).Rows(0)
                        obj.estado = CInt(row("estado"))
                        obj.mensaje = CStr(row("mensaje"))
                        Return obj
                    End If
                End Using
            End If
            Return Nothing
        Catch ex As Exception
            Throw New Exception(String.Format("GetComprobarFacturasaCancelarResponse: {0}", ex.Message))

        End Try
    End Function

    Private Sub SaveRequest(ResponseInfo As CLS_WebService.SOAP.WsResponseInfo)
        Try
            ' Captures only when WellarioWebServiceRequest.xml already exists in the current
            ' directory, so the file acts as an on-switch and is overwritten on each call. The
            ' content falls back from the request text, to the exception message, to the status
            ' code.
            Dim filePath = IO.Path.Combine(Environment.CurrentDirectory, "WellarioWebServiceRequest.xml")
            If (System.IO.File.Exists(filePath)) Then
                If (Not String.IsNullOrWhiteSpace(ResponseInfo.RequestString)) Then
                    System.IO.File.WriteAllText(filePath, ResponseInfo.RequestString)
                ElseIf (ResponseInfo.ResponseExceptionInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ResponseInfo.ResponseExceptionInfo.Message)) Then
                    System.IO.File.WriteAllText(filePath, ResponseInfo.ResponseExceptionInfo.Message)
                Else
                    System.IO.File.WriteAllText(filePath, ResponseInfo.StatusCode.ToString())
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub SaveResponse(ResponseInfo As CLS_WebService.SOAP.WsResponseInfo)
        Try
            ' Same switch and fallback as SaveRequest, applied to WellarioWebServiceResponse.xml
            ' and the response text.
            Dim filePath = IO.Path.Combine(Environment.CurrentDirectory, "WellarioWebServiceResponse.xml")
            If (System.IO.File.Exists(filePath)) Then
                If (Not String.IsNullOrWhiteSpace(ResponseInfo.ResponseString)) Then
                    System.IO.File.WriteAllText(filePath, ResponseInfo.ResponseString)
                ElseIf (ResponseInfo.ResponseExceptionInfo IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(ResponseInfo.ResponseExceptionInfo.Message)) Then
                    System.IO.File.WriteAllText(filePath, ResponseInfo.ResponseExceptionInfo.Message)
                Else
                    System.IO.File.WriteAllText(filePath, ResponseInfo.StatusCode.ToString())
                End If
            End If
        Catch
        End Try
    End Sub

#End Region

#Region "CLASES"

    ''' <summary>
    ''' Holds the fields copied from the first response row: estado as an integer and mensaje as
    ''' text.
    ''' </summary>
    Public Class ComprobarFacturasaCancelarResponse
        Public Property estado As Integer
        Public Property mensaje As String
    End Class

#End Region

End Class

End Namespace
