Imports System.IO
Imports System.Net
Imports System.Text

Namespace BusinessLayer

    ''' <summary>Web service clients.</summary>
    Public Class CLS_WebService

        ''' <summary>
        ''' A SOAP 1.1 call over HTTP POST. The request is the caller's own text
        ''' (CustomSoapRequestString: a whole envelope, or only the body element, which is then
        ''' wrapped in an envelope) or, when that is empty, MethodName with its Params under
        ''' Xmlns. The outcome, good or bad, comes back in a WsResponseInfo.
        ''' </summary>
        Public Class SOAP

            ''' <summary>
            ''' v1_1 is an alias with the same value 0 as Soap11, and the envelope built in
            ''' BuildRequestString is the SOAP 1.1 one whatever version is stored.
            ''' </summary>
            Public Enum eSoapVersion
                Soap11 = 0
                v1_1 = Soap11
            End Enum

            ''' <summary>
            ''' MethodName, Params and Encode are read only when CustomSoapRequestString is blank.
            ''' SoapAction goes into the SOAPAction header on every call.
            ''' </summary>
            Public Class WsRequestInfo
                Public Property MethodName As String = String.Empty
                Public Property Params As Dictionary(Of String, String)
                ''' <summary>XML-escape the parameter values.</summary>
                Public Property Encode As Boolean
                Public Property SoapAction As String = String.Empty
                Public Property CustomSoapRequestString As String = String.Empty
            End Class

            Public Class WsExceptionInfo
                ''' <summary>The failure kind (WebExceptionStatus name, e.g. ProtocolError, ConnectFailure).</summary>
                Public Property Status As String = String.Empty
                ''' <summary>The SOAP fault text when the service sent one, else the error message.</summary>
                Public Property Message As String = String.Empty
            End Class

            Public Class WsResponseInfo
                ''' <summary>The HTTP status; 0 when no answer came.</summary>
                Public Property StatusCode As HttpStatusCode
                Public Property RequestString As String = String.Empty
                Public Property ResponseString As String = String.Empty
                ''' <summary>Nothing when the call succeeded.</summary>
                Public Property ResponseExceptionInfo As WsExceptionInfo
            End Class

            ''' <summary>
            ''' Url is the POST target. Xmlns becomes the default namespace of the method element,
            ''' but only when the body is built from MethodName.
            ''' </summary>
            Public Sub New(url As String, xmlns As String, soapVersion As eSoapVersion)
                Me.Url = url
                Me.Xmlns = xmlns
                Me.SoapVersion = soapVersion
            End Sub

            Public Property Url As String
            Public Property Xmlns As String
            Public Property SoapVersion As eSoapVersion

            ''' <summary>One element per parameter, in the dictionary's order: &lt;name&gt;value&lt;/name&gt;.</summary>
            Public Shared Function GetParamsString(params As Dictionary(Of String, String), encode As Boolean) As String
                ' For example, {"id","a<b"} gives <id>a&lt;b</id> with encode and <id>a<b</id>
                ' without. Keys are written unescaped, so they must already be valid element
                ' names, and a Nothing value gives an empty element.
                Dim sb As New StringBuilder()
                If params IsNot Nothing Then
                    For Each param In params
                        Dim value = If(param.Value, String.Empty)
                        If encode Then value = System.Security.SecurityElement.Escape(value)
                        sb.AppendFormat("<{0}>{1}</{0}>", param.Key, value)
                    Next
                End If
                Return sb.ToString()
            End Function

            Public Function Invoke(request As WsRequestInfo) As WsResponseInfo
                Dim result As New WsResponseInfo()
                ' The request string is built before the Try so it is returned even when sending
                ' fails. A Nothing request fails here and is raised to the caller instead of being
                ' reported in the result.
                result.RequestString = BuildRequestString(request)
                Try
                    Dim http = CType(WebRequest.Create(Me.Url), HttpWebRequest)
                    http.Method = "POST"
                    http.ContentType = "text/xml; charset=utf-8"
                    ' SOAP 1.1 requires the header, so an empty action is sent as the quoted empty
                    ' string "".
                    http.Headers.Add("SOAPAction", If(String.IsNullOrEmpty(request.SoapAction), """""", request.SoapAction))
                    Dim data = Encoding.UTF8.GetBytes(result.RequestString)
                    ' ContentLength must count UTF-8 bytes, not characters; "ñ" is one character
                    ' but two bytes.
                    http.ContentLength = data.Length
                    Using stream = http.GetRequestStream()
                        stream.Write(data, 0, data.Length)
                    End Using
                    ' GetResponse throws WebException for error statuses such as 404 or 500, so
                    ' only successful answers get past this call.
                    Using response = CType(http.GetResponse(), HttpWebResponse)
                        result.StatusCode = response.StatusCode
                        result.ResponseString = ReadBody(response)
                    End Using
                Catch ex As WebException
                    Dim message = ex.Message
                    ' A SOAP fault arrives as HTTP 500 with a fault envelope, so the error
                    ' response's body is still read. With no response, as in ConnectFailure or
                    ' Timeout, StatusCode stays 0 and ResponseString stays empty.
                    Dim errorResponse = TryCast(ex.Response, HttpWebResponse)
                    If errorResponse IsNot Nothing Then
                        Using errorResponse
                            result.StatusCode = errorResponse.StatusCode
                            result.ResponseString = ReadBody(errorResponse)
                        End Using
                        ' If GetFaultText finds no faultstring, it returns Nothing and the
                        ' WebException message is kept.
                        message = If(GetFaultText(result.ResponseString), message)
                    End If
                    result.ResponseExceptionInfo = New WsExceptionInfo With {.Status = ex.Status.ToString(), .Message = message}
                Catch ex As Exception
                    result.ResponseExceptionInfo = New WsExceptionInfo With {.Status = WebExceptionStatus.UnknownError.ToString(), .Message = ex.Message}
                End Try
                Return result
            End Function

            Private Function BuildRequestString(request As WsRequestInfo) As String
                Dim body = request.CustomSoapRequestString
                ' A blank custom text falls through to the wrapping below with a body built from
                ' the method and its parameters.
                If String.IsNullOrWhiteSpace(body) Then
                    body = String.Format("<{0} xmlns=""{1}"">{2}</{0}>", request.MethodName, Me.Xmlns, GetParamsString(request.Params, request.Encode))
                ElseIf body.IndexOf("Envelope", StringComparison.OrdinalIgnoreCase) >= 0 Then
                    Return body
                End If
                Return String.Format("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.org/2001/XMLSchema"" xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>{0}</soap:Body></soap:Envelope>", body)
            End Function

            Private Shared Function ReadBody(response As HttpWebResponse) As String
                ' The body is decoded as UTF-8 whatever charset the response declares.
                Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                    Return reader.ReadToEnd()
                End Using
            End Function

            ''' <summary>The faultstring of a fault body; Nothing if none.</summary>
            Private Shared Function GetFaultText(body As String) As String
                If String.IsNullOrWhiteSpace(body) Then Return Nothing
                Try
                    Dim doc = XDocument.Parse(body)
                    ' Matching on the local name finds the fault under any prefix or namespace,
                    ' and the first match in document order is used.
                    Dim fault = doc.Descendants().FirstOrDefault(Function(x) x.Name.LocalName = "faultstring")
                    Return If(fault Is Nothing OrElse String.IsNullOrWhiteSpace(fault.Value), Nothing, fault.Value.Trim())
                Catch
                    ' A body that is not XML, such as an HTML error page, gives Nothing, so Invoke
                    ' keeps the exception's own message.
                    Return Nothing
                End Try
            End Function

        End Class

    End Class

End Namespace
