' Base for automating a SAT web session in a WebBrowser. A subclass implements StartProcess, which
' Start runs, and the DocumentCompleted handler, and fills FielConfig. DownloadCerKey can copy the
' certificate and key attachments from the database to a local Temp folder and repoint FielConfig
' at them. EFirmaLogin then validates those files, signs a token for the login page already loaded
' in HideWebBrowser, injects a script that submits the form, and waits for the result.
Imports System.IO
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports System.Security.Cryptography.X509Certificates
Imports AuditaNET.Classes
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace Classes
Public MustInherit Class CLS_SatWebBase
    Inherits CLS_WebBrowser

    ''' <summary>
    ''' Not created in this class; EFirmaLogin and DownloadCerKey both dereference it, so a subclass
    ''' must assign it before calling either.
    ''' </summary>
    Protected FielConfig As CLS_FielTemporalInfo
    Protected MustOverride Overrides Sub SATWebBrowser_DocumentCompleted(sender As Object, e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs)
    Public MustOverride Sub StartProcess()
    Public Property ConnectionString As String
    Public Property OnlySearch As Boolean
    Public Property TimeOut As Integer

    Public Sub Start()
        StartProcess()
    End Sub

    Public Sub New()
        ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
    End Sub

    Public Sub New(webBrowser As System.Windows.Forms.WebBrowser)
        MyBase.New(webBrowser)
        ConnectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
    End Sub

    ''' <summary>
    ''' Reads the whole file into an array sized from the stream length. A zero-byte file gives an
    ''' empty array, and a length above Integer.MaxValue makes CInt throw.
    ''' </summary>
    Public Shared Function ReadFile(fileName As String) As Byte()
        Dim fileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
        Dim fileLength As Integer = CInt(fileStream.Length)
        Dim bytes As Byte() = New Byte(fileLength - 1) {}
        fileLength = fileStream.Read(bytes, 0, fileLength)
        fileStream.Close()
        Return bytes
    End Function

    Protected Sub EFirmaLogin()
        Try
            If Not System.IO.File.Exists(FielConfig.RutaCertificado) Then
                Throw New Exception(String.Format("No existe el certificado en la ruta: {0}", FielConfig.RutaCertificado))
            End If

            If Not System.IO.File.Exists(FielConfig.RutaKey) Then
                Throw New Exception(String.Format("No existe la clave privada en la ruta: {0}", FielConfig.RutaKey))
            End If

            ' A Nothing password or RFC makes Trim throw here, and the Catch below rewraps that
            ' like any other validation failure.
            If String.IsNullOrEmpty(FielConfig.ClavePrivada.Trim) Then
                Throw New Exception("No se ha especificado la contraseña de clave privada")
            End If

            If String.IsNullOrEmpty(FielConfig.RFC.Trim) Then
                Throw New Exception("No se ha especificado el RFC")
            End If

            ' The extension checks ignore case because of ToUpper, so "firma.Cer" passes and
            ' "firma.pem" fails.
            If Not Path.GetExtension(FielConfig.RutaCertificado).ToString().ToUpper() = ".CER" Then
                Throw New Exception("El certificado no es válido, se requiere un archivo *.cer")
            End If

            If Not Path.GetExtension(FielConfig.RutaKey).ToString().ToUpper() = ".KEY" Then
                Throw New Exception("El certificado no es válido, se requiere un archivo *.key")
            End If

            Dim cert As New X509Certificate2
            Dim certData() As Byte = ReadFile(FielConfig.RutaCertificado)
            cert.Import(certData)
            Dim numSerie As String = cert.SerialNumber
            ' GetSerialNumber returns the serial in little-endian byte order. Those bytes are read
            ' as ASCII characters, and the loop below reverses them by prepending each character,
            ' so "ABC" becomes "CBA".
            Dim serialBytes As Byte() = cert.GetSerialNumber()
            Dim noCertificado = System.Text.Encoding.ASCII.GetString(serialBytes)
            Dim lstrNoSerieDerecha As String = String.Empty
            For Each ch As Char In noCertificado.ToString
                lstrNoSerieDerecha = String.Format("{0}{1}", ch, lstrNoSerieDerecha)
            Next

            ' Requires the login page to be loaded already, because a missing tokenuuid element
            ' throws NullReferenceException here.
            Dim tokenuuid = HideWebBrowser.Document.GetElementById("tokenuuid").GetAttribute("value")
            ' The string to sign has the form token|RFC|reversed serial, and the same text is
            ' embedded in the script as the variable co.
            Dim cadenaOriginal As String = String.Format("{0}|{1}|{2}", tokenuuid, FielConfig.RFC, lstrNoSerieDerecha)
            Dim CLS_Opensslkey As New CLS_Opensslkey()
            Dim Signature = CLS_Opensslkey.SignString(FielConfig.RutaKey, FielConfig.ClavePrivada, cadenaOriginal)

            ' The injected function base64-encodes the signature and builds token as
            ' Base64(Base64(co) + "#" + signature). It then writes token to the token field and
            ' submits certform, relying on a Base64 object supplied by the page.
            Dim FirmaGenerica As String = String.Empty
            FirmaGenerica = FirmaGenerica & "function FirmaGenerica() {"
            FirmaGenerica = FirmaGenerica & String.Format("    var co = ""{0}"";", cadenaOriginal)
            FirmaGenerica = FirmaGenerica & String.Format("    var laFirma = Base64.encode(""{0}"");", Signature)
            FirmaGenerica = FirmaGenerica & String.Format("    var token = Base64.encode(Base64.encode(co) + ""#"" + laFirma);")
            FirmaGenerica = FirmaGenerica & String.Format("    document.getElementById(""token"").value = token;")
            FirmaGenerica = FirmaGenerica & String.Format("    document.getElementById(""certform"").submit();")
            FirmaGenerica = FirmaGenerica & "}"

            Dim head = HideWebBrowser.Document.GetElementsByTagName("head")(0)
            Dim scriptEl = HideWebBrowser.Document.CreateElement("script")
            Dim element As mshtml.IHTMLScriptElement = scriptEl.DomElement
            element.type = "text/javascript"
            element.text = FirmaGenerica
            head.AppendChild(scriptEl)

            ' Round-tripping through the "U" format converts the expiry to universal time; dtSplit
            ' then holds it as two-digit year, month, day, hour, minute and second followed by Z.
            Dim fecha = System.Convert.ToDateTime(cert.GetExpirationDateString)
            Dim fecha2 = System.Convert.ToDateTime(fecha.ToString("U"))
            Dim dtSplit As String = String.Format("{0}Z", fecha2.ToString("yyMMddHHmmss"))
            ' An expired certificate aborts here, before fert is filled and before the script
            ' submits the form.
            If fecha2 < Date.Now Then
                Throw New Exception("No se puede iniciar sesión: E.FIRMA Vencida")
            End If
            HideWebBrowser.Document.GetElementById("fert").SetAttribute("value", dtSplit)

            HideWebBrowser.Document.InvokeScript("FirmaGenerica")

            ' Blocks the calling thread for 5 seconds, then pumps pending messages until the
            ' submitted page has finished loading, for at most one minute.
            Threading.Thread.Sleep(5000)
            Application.DoEvents()
            Dim finishDate As DateTime = DateTime.Now.AddMinutes(1)
            Do While HideWebBrowser.ReadyState <> System.Windows.Forms.WebBrowserReadyState.Complete AndAlso DateTime.Now < finishDate
                Application.DoEvents()
            Loop

            Dim divError As HtmlElement = HideWebBrowser.Document.GetElementById("divError")
            If divError IsNot Nothing AndAlso divError.OuterHtml.Contains("E.FIRMA está revocada") Then
                Throw New Exception("No se puede acceder al aplicativo porque su E.FIRMA está revocada.")
            End If

            Console.WriteLine("Sesión iniciada correctamente")
        Catch ex As Exception
            ' Every failure is rethrown with a Login_eFirmaSAT prefix; only the message is kept,
            ' not the original exception.
            Throw New Exception(String.Format("Login_eFirmaSAT: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fiel only supplies the record Id used to find the attachments; the written paths go into
    ''' FielConfig. Files are written to Temp under the current directory, replacing same-named
    ''' files, and any exception yields False with no details.
    ''' </summary>
    Protected Function DownloadCerKey(Fiel As CLS_FielTemporalInfo) As Boolean
        Try
            Dim RepositoryTemp = System.IO.Path.Combine(Environment.CurrentDirectory, "Temp")
            If Not IO.Directory.Exists(RepositoryTemp) Then
                IO.Directory.CreateDirectory(RepositoryTemp)
            End If

            Dim BookBAL As CoreFoundation.eBOOK.BusinessLayer.CLS_Book = New CoreFoundation.eBOOK.BusinessLayer.CLS_Book With {.ConnectionString = ConnectionString}
            Dim Book As CoreFoundation.eBook.EntityObjects.CLS_BookInfo = New CoreFoundation.eBook.EntityObjects.CLS_BookInfo()
            Book = BookBAL.GetBook("Aud_FielTemporal")
            Dim fileFieldAttachmentBAL As CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL = New CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL With {
                .ConnectionString = ConnectionString
            }

            ' Each attachment is found by the Aud_FielTemporal book Id, "E", the record Id and the
            ' field name.
            Dim fileName = fileFieldAttachmentBAL.GetFileName(Book.Id, "E", Fiel.Id, "RutaCertificado")
            Dim FileData() As Byte = fileFieldAttachmentBAL.GetFileData(Book.Id, "E", Fiel.Id, "RutaCertificado")
            FielConfig.RutaCertificado = IO.Path.Combine(RepositoryTemp, fileName)
            CLS_FileAccess.WriteFile(FielConfig.RutaCertificado, FileData)

            fileName = fileFieldAttachmentBAL.GetFileName(Book.Id, "E", Fiel.Id, "RutaKey")
            FileData = fileFieldAttachmentBAL.GetFileData(Book.Id, "E", Fiel.Id, "RutaKey")
            FielConfig.RutaKey = IO.Path.Combine(RepositoryTemp, fileName)
            CLS_FileAccess.WriteFile(FielConfig.RutaKey, FileData)

            Return True
        Catch
            Return False
        End Try
    End Function

End Class
End Namespace
