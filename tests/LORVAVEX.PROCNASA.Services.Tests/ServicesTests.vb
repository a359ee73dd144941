Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports LORVAVEX.PROCNASA.BackgroundTask
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports Xunit

Public Class ServicesTests

    ' The mail job: a message sent the way the callers send it reaches the loopback SMTP sink
    ' (aiosmtpd with a Maildir handler; port in CANCELANET_SMTP_PORT, folder in CANCELANET_SMTP_DIR).
    <Fact>
    Public Sub SendEmailMessageIsDeliveredToTheSmtpServer()
        Dim port = CInt(Environment.GetEnvironmentVariable("CANCELANET_SMTP_PORT"))
        Dim mailDir = Environment.GetEnvironmentVariable("CANCELANET_SMTP_DIR")
        ' The test stops with a setup message when the port is not positive or the mail folder
        ' does not exist.
        Assert.True(port > 0 AndAlso Directory.Exists(mailDir), "Start the SMTP sink and set CANCELANET_SMTP_PORT and CANCELANET_SMTP_DIR.")
        ' A GUID in the subject lets the test pick out its own message among any others already in
        ' the mail folder.
        Dim subject = "Cancelaciones " & Guid.NewGuid().ToString("N")
        ' The attachment's file name is built from the subject with spaces replaced, so it is
        ' unique too and can be searched for in the delivered text.
        Dim attachment = Path.Combine(Path.GetTempPath(), subject.Replace(" ", "_") & ".txt")
        File.WriteAllText(attachment, "adjunto")

        CLS_Email.SendEmailMessage("127.0.0.1", port, "notificaciones@mail.example", "secreto",
                                   "notificaciones@mail.example", "CancelaNET", New List(Of String) From {"admin@mail.example", "otro@mail.example"},
                                   subject, "<p>Solicitud aceptada</p>", False, True, New List(Of String) From {attachment}, False)

        Dim received As String = Nothing
        ' Delivery is asynchronous, so the Maildir "new" folder is scanned up to 50 times, 100 ms
        ' apart (about 5 seconds), for a file that contains the subject.
        For attempt = 1 To 50
            received = Directory.GetFiles(Path.Combine(mailDir, "new")).Select(Function(f) File.ReadAllText(f)).FirstOrDefault(Function(t) t.Contains(subject))
            If received IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        Assert.NotNull(received)
        ' Both recipients of the list must appear in the delivered message.
        Assert.Contains("admin@mail.example", received)
        Assert.Contains("otro@mail.example", received)
        Assert.Contains("text/html", received)
        ' The HTML body is expected Base64-encoded from its UTF-8 bytes, so the assertion looks
        ' for that encoding and not the raw markup.
        Assert.Contains(Convert.ToBase64String(Encoding.UTF8.GetBytes("<p>Solicitud aceptada</p>")), received)
        Assert.Contains(Path.GetFileName(attachment), received)
    End Sub

    ' Settings keep the SMTP password encrypted and decrypt it before sending.
    <Fact>
    Public Sub EncryptThenDecryptGivesBackTheText()
        ' The ñ and the spaces make the round trip cover non-ASCII text as well as plain
        ' characters.
        Dim password = "Contraseña SMTP #1"
        Dim stored = CLS_Encryption.Encrypt(password)

        ' The stored form must differ from the input, yet both Decrypt and AES256_Decrypt must
        ' recover it.
        Assert.NotEqual(password, stored)
        Assert.Equal(password, CLS_Encryption.Decrypt(stored))
        Assert.Equal(password, CLS_Encryption.AES256_Decrypt(stored))
        ' Empty input to Decrypt is expected to come back empty.
        Assert.Equal(String.Empty, CLS_Encryption.Decrypt(String.Empty))
    End Sub

    ' The customer web service call as CLS_WELLARIO_BAL makes it: a full SOAP 1.1 envelope and
    ' a quoted SOAPAction; the answer comes back with status 200.
    <Fact>
    Public Sub SoapCallReturnsTheServiceAnswer()
        Dim answer = "<?xml version=""1.0""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><ComprobarFacturasaCancelarResponse><estado>1</estado><mensaje>OK</mensaje></ComprobarFacturasaCancelarResponse></soap:Body></soap:Envelope>"
        Dim seenAction As String = Nothing, seenBody As String = Nothing
        ' The loopback server hands over the SOAPAction header and body before it writes its
        ' reply, so both captured values are set by the time Invoke returns.
        Using server = LoopbackServer.Start(200, answer, Sub(action, body)
                                                              seenAction = action
                                                              seenBody = body
                                                          End Sub)
            Dim soap As New CLS_WebService.SOAP(server.Url, "http://ws.cliente.example", CLS_WebService.SOAP.eSoapVersion.Soap11)
            Dim params As New Dictionary(Of String, String) From {{"UUID", "A1B2"}, {"emisor", "AT&T"}}
            ' The SOAPAction value keeps its surrounding quotes, and Encode is on so that the '&'
            ' in "AT&T" gets escaped.
            Dim request As New CLS_WebService.SOAP.WsRequestInfo With {.MethodName = "ComprobarFacturasaCancelar", .Params = params, .Encode = True, .SoapAction = """urn:ComprobarFacturasaCancelar"""}
            ' Builds the full SOAP 1.1 envelope by hand from the service namespace, method name
            ' and GetParamsString, whose output for this parameter set must contain
            ' <emisor>AT&amp;T</emisor>.
            request.CustomSoapRequestString = String.Format("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:wsn=""{0}""><soap:Body><wsn:{1}>{2}</wsn:{1}></soap:Body></soap:Envelope>",
                                                            soap.Xmlns, request.MethodName, CLS_WebService.SOAP.GetParamsString(request.Params, request.Encode))

            Dim response = soap.Invoke(request)

            Assert.Equal(HttpStatusCode.OK, response.StatusCode)
            Assert.Equal(answer, response.ResponseString)
            Assert.Null(response.ResponseExceptionInfo)
            Assert.Equal("""urn:ComprobarFacturasaCancelar""", seenAction)
            ' The custom request string must reach the server unchanged, byte for byte.
            Assert.Equal(request.CustomSoapRequestString, seenBody)
            Assert.Contains("<emisor>AT&amp;T</emisor>", seenBody)
        End Using
    End Sub

    ' A service that answers with a SOAP fault: the status, the fault text and the body are
    ' reported, not thrown; a body-only request is sent inside an envelope.
    <Fact>
    Public Sub FailingSoapCallFillsResponseExceptionInfo()
        ' Returned with status 500, this fault body should be reported through the response and
        ' not raised as an exception.
        Dim fault = "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>UUID no encontrado</faultstring></soap:Fault></soap:Body></soap:Envelope>"
        Dim seenBody As String = Nothing
        Using server = LoopbackServer.Start(500, fault, Sub(action, body) seenBody = body)
            Dim soap As New CLS_WebService.SOAP(server.Url, "http://ws.cliente.example", CLS_WebService.SOAP.eSoapVersion.v1_1)
            Dim request As New CLS_WebService.SOAP.WsRequestInfo With {.MethodName = "ComprobarFacturasaCancelar", .SoapAction = """ComprobarFacturasaCancelar"""}
            ' Only the method element is given, with no envelope; the later assertion expects
            ' Invoke to wrap it in soap:Body before sending.
            request.CustomSoapRequestString = String.Format("<{1} xmlns=""{0}"">{2}</{1}>", soap.Xmlns, request.MethodName, "<UUID>X</UUID>")

            Dim response = soap.Invoke(request)

            Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
            Assert.NotNull(response.ResponseExceptionInfo)
            ' The fault's faultstring text becomes the Message of the exception info.
            Assert.Equal("UUID no encontrado", response.ResponseExceptionInfo.Message)
            Assert.Equal(fault, response.ResponseString)
            Assert.Contains("<soap:Body><ComprobarFacturasaCancelar xmlns=""http://ws.cliente.example""><UUID>X</UUID></ComprobarFacturasaCancelar></soap:Body>", seenBody)
        End Using

        ' Nobody listening: no status, the failure kind is reported.
        Dim closedPort = New TcpListener(IPAddress.Loopback, 0)
        closedPort.Start()
        Dim url = "http://127.0.0.1:" & CType(closedPort.LocalEndpoint, IPEndPoint).Port & "/ws"
        closedPort.Stop()
        ' A request with only a method name is enough, because the call fails before any reply
        ' arrives.
        Dim unreachable = New CLS_WebService.SOAP(url, "urn:x", CLS_WebService.SOAP.eSoapVersion.Soap11).Invoke(New CLS_WebService.SOAP.WsRequestInfo With {.MethodName = "M"})
        ' With no response at all, the status code is expected to be 0 and the failure kind is
        ' reported as ConnectFailure.
        Assert.Equal(0, CInt(unreachable.StatusCode))
        Assert.Equal(WebExceptionStatus.ConnectFailure.ToString(), unreachable.ResponseExceptionInfo.Status)
    End Sub

    ' The pending-cancellations report is written as .xls and an imported book is read back
    ' one table per sheet, the first row naming the columns; empty rows are skipped.
    <Fact>
    Public Sub ExcelBookWrittenFromATableReadsBack()
        Dim table As New DataTable("Pendientes")
        ' Three columns, one of them Decimal; the second row leaves MotivoSAT as DBNull, so an
        ' empty cell is part of the round trip.
        table.Columns.Add("UUID") : table.Columns.Add("TOTAL", GetType(Decimal)) : table.Columns.Add("MotivoSAT")
        table.Rows.Add("A1B2", 1234.5D, "02")
        table.Rows.Add("C3D4", 10D, DBNull.Value)
        Dim file = Path.Combine(Path.GetTempPath(), "CancelacionesPendientes" & Guid.NewGuid().ToString("N") & ".xls")

        ' This overload takes the folder and the name without extension, and returns 0 on success.
        Assert.Equal(0, CLS_Excel.Save2ExcelFile(table, Path.GetDirectoryName(file), Path.GetFileNameWithoutExtension(file)))
        Dim back = CLS_Excel.GetExcelDataSet(file).Tables(0)

        ' The sheet carries the table's name, and reading it back gives the table that name.
        Assert.Equal("Pendientes", back.TableName)
        Assert.Equal({"UUID", "TOTAL", "MotivoSAT"}, back.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal(2, back.Rows.Count)
        Assert.Equal("C3D4", back.Rows(1)("UUID"))
        ' TOTAL is read back as text and parsed with the invariant culture, so 1234.5 compares
        ' exactly.
        Assert.Equal(1234.5D, Decimal.Parse(CStr(back.Rows(0)("TOTAL")), Globalization.CultureInfo.InvariantCulture))
        ' The empty cell written from DBNull reads back as DBNull, not as an empty string.
        Assert.True(IsDBNull(back.Rows(1)("MotivoSAT")))
        ' The target folder would sit under an existing file, so the write cannot happen and the
        ' full-path overload returns -1.
        Assert.Equal(-1, CLS_Excel.Save2ExcelFile(table, Path.Combine(file, "no", "x.xls")))
    End Sub

    ' Background jobs: the job runs on its own thread and every message it fires is handled on
    ' the context of the thread that created the callback; CancelTask is seen by the job.
    <Fact>
    Public Sub BackgroundJobMessagesComeBackOnTheCreatingContext()
        Dim context As New QueueContext()
        Dim previous = SynchronizationContext.Current
        ' The context is installed before the callback is created; handlers are expected to run on
        ' the context of the thread that created the callback.
        SynchronizationContext.SetSynchronizationContext(context)
        Try
            Dim callback As New CLS_BackgroundCallBack()
            Dim handlerThreads As New List(Of Integer)
            Dim steps As New List(Of String)
            AddHandler callback.GralCallBack, Sub(sender, e)
                                                  handlerThreads.Add(Thread.CurrentThread.ManagedThreadId)
                                                  steps.Add(e.Response.StepCustom & ":" & e.Response.IntValue)
                                                  ' Cancelling from the first PROGRESS handler lets
                                                  ' the test check that the job sees CancelTask.
                                                  If e.Response.IntValue = 1 Then callback.CancelTask()
                                              End Sub
            Dim jobThread As Integer
            ' RunMethod receives the thread to run; the test later watches it through ThreadToRun.
            callback.RunMethod(New Thread(Sub()
                                              jobThread = Thread.CurrentThread.ManagedThreadId
                                              For i = 1 To 5
                                                  ' QueueContext overrides only Send, which blocks the
                                                  ' job until the handler has finished; CancelTask
                                                  ' from the i = 1 handler is therefore in effect when
                                                  ' i = 2 is checked, giving exactly "PROGRESS:1" then
                                                  ' "CANCELLED:0".
                                                  If callback.CancellationPending Then
                                                      ' IntValue is left at its default, hence the ":0" in
                                                      ' the expected "CANCELLED:0".
                                                      callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "CANCELLED"})
                                                      Exit For
                                                  End If
                                                  callback.FireEvent(New CLS_BackgroundResponseInfo With {.StepCustom = "PROGRESS", .IntValue = i})
                                              Next
                                          End Sub))
            ' The test thread acts as the message loop and runs queued handlers until the job
            ' thread has ended and nothing is left in the queue.
            context.RunUntil(Function() Not callback.ThreadToRun.IsAlive)

            Assert.Equal({"PROGRESS:1", "CANCELLED:0"}, steps)
            ' Every handler must have run on the test thread, while the job itself ran on a
            ' different thread.
            Assert.All(handlerThreads, Sub(id) Assert.Equal(Thread.CurrentThread.ManagedThreadId, id))
            Assert.NotEqual(Thread.CurrentThread.ManagedThreadId, jobThread)
        Finally
            ' The previous context is put back so that later tests on this thread do not pick up
            ' the queue context.
            SynchronizationContext.SetSynchronizationContext(previous)
        End Try
    End Sub

    ''' <summary>A message-loop context like a window's: work sent to it runs on the loop's thread.</summary>
    Private Class QueueContext
        Inherits SynchronizationContext
        ''' <summary>
        ''' Work handed in from other threads waits here until RunUntil takes it on the loop thread.
        ''' </summary>
        Private ReadOnly _queue As New Concurrent.BlockingCollection(Of Action)

        ''' <summary>
        ''' Queues the callback and blocks the caller until it has run; this must be called from a
        ''' thread other than the one inside RunUntil, which is the only one that empties the queue.
        ''' </summary>
        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            Using done As New ManualResetEventSlim()
                _queue.Add(Sub()
                               ' Setting the event in Finally releases the waiting sender even
                               ' when the callback throws; the exception then surfaces from work()
                               ' on the loop thread.
                               Try
                                   d(state)
                               Finally
                                   done.Set()
                               End Try
                           End Sub)
                done.Wait()
            End Using
        End Sub

        Public Sub RunUntil(finished As Func(Of Boolean))
            Dim work As Action = Nothing
            Do
                ' The 50 ms timeout makes the loop re-check finished() even when nothing arrives.
                If _queue.TryTake(work, 50) Then work()
            Loop Until finished() AndAlso _queue.Count = 0
        End Sub
    End Class

    ''' <summary>A one-request HTTP server on a free loopback port answering with a fixed status and body.</summary>
    Private Class LoopbackServer
        Implements IDisposable
        Private ReadOnly _listener As TcpListener
        Public ReadOnly Url As String

        Private Sub New(listener As TcpListener)
            _listener = listener
            ' Port 0 in Start makes the system pick a free port, which is read back here to build
            ' the URL.
            Url = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "/ws/service"
        End Sub

        ''' <summary>
        ''' Accepts exactly one connection on a background thread, reads the request, reports the
        ''' SOAPAction header and body through seen, then writes the fixed reply.
        ''' </summary>
        Public Shared Function Start(status As Integer, body As String, seen As Action(Of String, String)) As LoopbackServer
            Dim listener As New TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            Dim server As New LoopbackServer(listener)
            Dim worker As New Thread(Sub()
                                         Try
                                             Using client = listener.AcceptTcpClient(), stream = client.GetStream()
                                                 Dim reader As New StreamReader(stream, Encoding.UTF8)
                                                 Dim action As String = Nothing, length = 0
                                                 ' The first line is the request line, skipped
                                                 ' because only headers and body matter.
                                                 Dim line = reader.ReadLine()
                                                 Do
                                                     line = reader.ReadLine()
                                                     ' Headers end at the first blank line, or at end of
                                                     ' stream.
                                                     If line Is Nothing OrElse line = String.Empty Then Exit Do
                                                     Dim colon = line.IndexOf(":"c)
                                                     ' Header names are matched case-insensitively by
                                                     ' lower-casing them; values are trimmed.
                                                     Dim name = line.Substring(0, colon).Trim().ToLowerInvariant()
                                                     If name = "soapaction" Then action = line.Substring(colon + 1).Trim()
                                                     If name = "content-length" Then length = CInt(line.Substring(colon + 1).Trim())
                                                 Loop
                                                 ' With no Content-Length, length stays 0 and the
                                                 ' buffer is empty, so the body is reported as an
                                                 ' empty string.
                                                 Dim buffer(length - 1) As Char
                                                 Dim read = 0
                                                 ' Read may return fewer characters than asked, so it
                                                 ' loops until the declared length is reached or the
                                                 ' stream ends.
                                                 While read < length
                                                     Dim n = reader.Read(buffer, read, length - read)
                                                     If n = 0 Then Exit While
                                                     read += n
                                                 End While
                                                 ' The callback runs before any reply is written, so
                                                 ' the caller's captured values are ready when its
                                                 ' call returns.
                                                 seen(action, New String(buffer, 0, read))
                                                 Dim payload = Encoding.UTF8.GetBytes(body)
                                                 ' The reason phrase is "OK" for 200 and "Internal
                                                 ' Server Error" for any other status; Content-Length
                                                 ' is the UTF-8 byte count of the body.
                                                 Dim head = Encoding.ASCII.GetBytes(String.Format("HTTP/1.1 {0} {1}" & vbCrLf & "Content-Type: text/xml; charset=utf-8" & vbCrLf & "Content-Length: {2}" & vbCrLf & "Connection: close" & vbCrLf & vbCrLf,
                                                                                                 status, If(status = 200, "OK", "Internal Server Error"), payload.Length))
                                                 stream.Write(head, 0, head.Length)
                                                 stream.Write(payload, 0, payload.Length)
                                             End Using
                                         Catch ex As SocketException
                                         Catch ex As ObjectDisposedException
                                         End Try
                                     End Sub)
            ' A background thread cannot keep the test process alive if no client ever connects.
            worker.IsBackground = True
            worker.Start()
            Return server
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stopping the listener frees the port and breaks a pending accept on the worker
            ' thread.
            _listener.Stop()
        End Sub
    End Class

End Class
