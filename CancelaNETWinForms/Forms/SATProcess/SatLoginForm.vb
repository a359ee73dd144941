' Logs into the SAT CFDI portal with a stored e.firma (FIEL) by driving an embedded WebBrowser
' without user input, then exposes the logged-in browser through WebBrowserSAT. On load, a
' one-shot timer runs LoadData, which fetches the FIEL record, writes its .cer and .key files to a
' Temp folder and navigates to the portal. Each DocumentCompleted matches the loaded URL to a step
' number and rearms the timer, and the next tick runs that step: click the e.firma button, sign
' the page's token and submit, or finish. Failure paths record ErrorMessage and close the form,
' and closing deletes the written files and the splash.
Imports System.IO
Imports mshtml
Imports System.Security.Cryptography.X509Certificates
Imports LORVAVEX
Imports LORVAVEX.MINETRA
Imports LORVAVEX.MINETRA.WinForms

Namespace Forms.SATProcess
Public Class SatLoginForm

#Region "Atributos"

    ''' <summary>
    ''' Start address passed to Navigate by LoadData.
    ''' </summary>
    Public portalSAT As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/"
    ''' <summary>
    ''' The login URLs below are matched by substring against each loaded URL in DocumentCompleted
    ''' to choose the next step.
    ''' </summary>
    Private PortalSATcontrasena As String = "https://cfdiau.sat.gob.mx/nidp/wsfed/ep?id=SATUPCFDiCon"
    Private PortalSATeFirma As String = "https://cfdiau.sat.gob.mx/nidp/app/login?id=SATx509Custom"
    Private PortalSATsesion As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/"
    Private portalExit As String = "https://cfdiau.sat.gob.mx/nidp/wsfed_portalCFDI.jsp?wa=wsignin1"

    Private CertificatePath As String = String.Empty
    Private KeyPath As String = String.Empty
    Private Password As String = String.Empty
    Private RFC As String = String.Empty
    '
    Private StepNumber As Integer = Nothing
    ''' <summary>
    ''' Step codes used with StepNumber: 99 loads the FIEL, 1 clicks the e.firma button, 2 signs and
    ''' submits, 3 finishes, and -1 marks failure. PreviousStep holds the step before the latest
    ''' recognized page, so the same page loading twice can be detected.
    ''' </summary>
    Private PreviousStep As Integer = -1
    ''' <summary>
    ''' One-shot step runner: sleep_Tick stops it first, so each Start yields a single delayed call.
    ''' </summary>
    Private WithEvents sleep As New Timer
    ''' <summary>
    ''' A tick is treated as a login timeout, and any completed document stops it.
    ''' </summary>
    Private WithEvents WaitTimer As New Timer
    ''' <summary>
    ''' Result of eFirmaLogin. It gates whether an unrecognized page is tolerated after the submit.
    ''' </summary>
    Private Login As Boolean = False
    ''' <summary>
    ''' Set on the first unrecognized page after Login. A second such page then counts as a failure.
    ''' </summary>
    Private SesionPage As Boolean = False
    '
    Dim CompanyInfo As New CoreFoundation.eBook.EntityObjects.DefaultBooks.CLS_CompanyInfo
    Dim generalConfig As New CoreFoundation.eBook.EntityObjects.Facturak.CLS_GeneralConfigInfo

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Each underscore property wraps the public field of the same name, so both routes read and
    ''' write the same state.
    ''' </summary>
    Public Property _WebBrowserSAT() As WebBrowser
        Get
            Return Me.WebBrowserSAT
        End Get
        Set(ByVal value As WebBrowser)
            Me.WebBrowserSAT = value
        End Set
    End Property

    Public Property _ErrorMessage() As String
        Get
            Return Me.ErrorMessage
        End Get
        Set(ByVal value As String)
            Me.ErrorMessage = value
        End Set
    End Property

    Public Property _AttemptLogin() As Integer
        Get
            Return Me.AttemptLogin
        End Get
        Set(ByVal value As Integer)
            Me.AttemptLogin = value
        End Set
    End Property

    Public Property _PastingPath() As Boolean
        Get
            Return Me.PastingPath
        End Get
        Set(ByVal value As Boolean)
            Me.PastingPath = value
        End Set
    End Property

#End Region

#Region "Campos"

    Public WebBrowserSAT As WebBrowser
    Public ErrorMessage As String
    Public AttemptLogin As Integer
    Public PastingPath As Boolean

#End Region

#Region "Eventos"

    ''' <summary>
    ''' Created lazily by messageToSplash and shared by every status update.
    ''' </summary>
    Private splash As DevExpress.XtraSplashScreen.SplashScreenManager

    ''' <summary>
    ''' Schedules step 99 after 100 ms instead of calling LoadData directly, so the FIEL fetch runs
    ''' from the message loop after Load returns.
    ''' </summary>
    Private Sub frmSATBrowser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.messageToSplash("Iniciando sesión...", "")
            StepNumber = 99
            sleep.Interval = 100
            sleep.Start()
        Catch ex As Exception
            ErrorMessage = $"frmSATBrowser_Load: {ex.Message}"
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The step itself runs later in sleep_Tick, after the delay set here: 5 s for the password
    ''' page, 1 s otherwise.
    ''' </summary>
    Private Sub SATwebBrowser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles SATwebBrowser.DocumentCompleted
        Try

            If Not SATwebBrowser.Document Is Nothing Then
                WaitTimer.Stop()

                ' Proceso para iniciar sesión
                If e.Url.ToString.Contains(PortalSATcontrasena) Then
                    ' Iniciar sesión con E.Firma
                    PreviousStep = StepNumber
                    StepNumber = 1
                    sleep.Interval = 5000
                    sleep.Start()
                ElseIf e.Url.ToString.Contains(PortalSATeFirma) Then
                    ' Autentificar con el certificado *.cer y la llave *.key
                    PreviousStep = StepNumber
                    StepNumber = 2
                    sleep.Interval = 1000
                    sleep.Start()
                ElseIf e.Url.ToString.Contains(PortalSATsesion) Then
                    ' Sesión iniciada
                    PreviousStep = StepNumber
                    StepNumber = 3
                    sleep.Interval = 1000
                    sleep.Start()
                Else
                    ' An unrecognized page is accepted once, and only after eFirmaLogin succeeded.
                    ' Any unrecognized page before Login, or a second one after it, throws.
                    ' StepNumber -1 makes a pending tick fall into Case Else.
                    If Not Login Or SesionPage Then
                        StepNumber = -1
                        sleep.Interval = 1000
                        sleep.Start()
                        Throw New Exception("No se ha podido iniciar sesión [!Login || SesionPage]")
                    End If

                    If Login Then
                        SesionPage = True
                    End If
                End If

                ' Catches loops. If the e.firma page loads again after a rejected submit,
                ' PreviousStep and StepNumber are both 2 and the attempt is abandoned. The Else
                ' branch leaves PreviousStep alone, so its check compares the last two recognized
                ' steps.
                If PreviousStep = StepNumber Then
                    StepNumber = -1
                    Throw New Exception("No se ha podido iniciar sesión [PreviousStep == StepNumber]")
                End If

            End If

        Catch ex As Exception
            ' Closing raises FormClosing, which removes the key files and the splash. The prefix
            ' records which handler failed.
            ErrorMessage = $"SATwebBrowser_DocumentCompleted: {ex.Message}"
            Me.messageToSplash("Iniciando sesión...", "No se pudo iniciar sesión")
            Me.Close()
            Me.Close()
        End Try
    End Sub

    Public Sub sleep_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles sleep.Tick
        Try
            sleep.Stop()

            Select Case StepNumber
                Case 1
                    Me.messageToSplash("Iniciando sesión...", "Buscando sesión por e.Firma")
                    ' If the page has no buttonFiel element, GetElementById returns Nothing, the
                    ' call throws, and the catch closes the form.
                    SATwebBrowser.Document.GetElementById("buttonFiel").InvokeMember("Click")
                Case 2
                    Me.messageToSplash("Iniciando sesión...", "Autentificando")
                    ' On success, the submitted form loads a new page, and its DocumentCompleted
                    ' moves to step 3. On failure, eFirmaLogin has already set ErrorMessage.
                    Login = eFirmaLogin(SATwebBrowser, CertificatePath, KeyPath, Password)

                    If Not Login Then
                        Me.Close()
                    End If
                Case 3
                    Me.messageToSplash("Iniciando sesión...", "Sesión iniciada correctamente")
                    ' WebBrowserSAT is assigned only here within this form, so every failure path
                    ' leaves it as it was.
                    WebBrowserSAT = SATwebBrowser
                    Me.Close()
                Case 99
                    Me.messageToSplash("Iniciando sesión...", "Obteniendo datos de la FIEL")
                    LoadData()
                Case Else
                    Me.messageToSplash("Iniciando sesión...", "No se pudo iniciar sesión")
                    Me.Close()
            End Select
        Catch ex As Exception
            CloseSplash()
            ErrorMessage = $"sleep_Tick:  {ex.Message}"
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' When PastingPath is set, two Escape keystrokes are sent to this form before it closes.
    ''' </summary>
    Public Sub WaitTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles WaitTimer.Tick
        If Me.PastingPath = True Then
            Me.Focus()
            SendKeys.Send("{ESC}")
            Me.Focus()
            SendKeys.Send("{ESC}")
        End If
        ErrorMessage = "WaitTimer_Tick: Error al iniciar sesión"
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs on every close, including each error path's Me.Close, so the downloaded certificate and
    ''' key stay on disk only while the form is open.
    ''' </summary>
    Private Sub SatLoginForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        sleep.Stop()
        DeleteCerKey()
        CloseSplash()
    End Sub

#End Region

#Region "Metodos"

    ''' <summary>
    ''' Keeps the FIEL's password and RFC for eFirmaLogin and writes the key files before
    ''' navigating. After this, only DocumentCompleted events advance the login.
    ''' </summary>
    Private Sub LoadData()
        Try
            Dim Fiel As Satelites.AuditaNET.Core.EntityObjects.CLS_FielTemporalInfo = Nothing
            Try

                Dim fielBAL As New Satelites.AuditaNET.Core.BusinessLayer.CLS_FielTemporal_BAL
                Fiel = fielBAL.GetFIELInfo

            Catch ex As Exception
                ' Any data-layer error is replaced by this generic message, so the original
                ' exception text is lost.
                Throw New Exception("No fue posible obtener la FIEL")
            End Try

            If Not Fiel Is Nothing Then
                ' Obtener datos de la FIEL
                Password = Fiel.ClavePrivada
                RFC = Fiel.RFC
                ' Obtener archivos de la FIEL
                If Not DownloadCerKey(Fiel) Then
                    Throw New Exception($"No fue posible obtener los archivos necesarios para el inicio de sesión (.cer, .key)")
                End If
            Else
                Throw New Exception($"No fue posible obtener la FIEL")
            End If

            ' Dirección inicial
            SATwebBrowser.ScriptErrorsSuppressed = True
            SATwebBrowser.Navigate(Me.portalSAT)

        Catch ex As Exception
            CloseSplash()
            ErrorMessage = $"LoadData: {ex.Message}"
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Signs the e.firma page's token with the FIEL key and submits it through an injected script.
    ''' Returns True once the submit is invoked and no revocation notice is shown. On any exception
    ''' it records ErrorMessage and, with no Return in the Catch, yields the default False.
    ''' </summary>
    Private Function eFirmaLogin(ByVal pSATWebBrowser As WebBrowser, ByVal pCertificatePath As String, ByVal pKeyPath As String, ByVal pPassword As String) As Boolean
        Dim SplashScreen As New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), False, False)

        Try

            If Not File.Exists(pCertificatePath) Then
                Throw New Exception($"No existe el cerificado en la ruta: {pCertificatePath}")
            End If

            If Not File.Exists(pKeyPath) Then
                Throw New Exception($"No existe la clave privada en la ruta: {pKeyPath}")
            End If

            If String.IsNullOrEmpty(pPassword.Trim) Then
                Throw New Exception("No se ha especificado la contraseña de clave privada")
            End If

            Dim certExtension As String = Path.GetExtension(pCertificatePath).ToString.ToUpper
            Dim keyExtension As String = Path.GetExtension(pKeyPath).ToString.ToUpper

            ' Extensions are upper-cased and then compared ignoring case, so ".cer" and ".CER"
            ' both pass. A path with no extension gives an empty string and fails.
            If String.IsNullOrWhiteSpace(certExtension) OrElse Not certExtension.Trim.Equals(".CER", StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("El certificado no es válido, se requiere un archivo *.cer")
            End If

            If String.IsNullOrWhiteSpace(keyExtension) OrElse Not keyExtension.Trim.Equals(".KEY", StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("El certificado no es válido, se requiere un archivo *.key")
            End If

            ' Obtener certificado
            Dim certificado = New X509Certificate2()

            Dim ByteArray As Byte() = ReadFile(pCertificatePath)
            certificado.Import(ByteArray)
            Dim NoSerie As String = certificado.SerialNumber

            ' Obtener numero de serie de certificado
            Dim NoCert As String = System.Text.Encoding.ASCII.GetString(certificado.GetSerialNumber)
            Dim NumeroCertificado As String = String.Empty

            For Each c As Char In NoCert.ToString()
                NumeroCertificado = $"{c}{NumeroCertificado}"
            Next

            ' Obtener token y el id de la solicitud del formulario
            Dim tokenuuid = pSATWebBrowser.Document.GetElementById("tokenuuid").GetAttribute("value")

            ' Firmando la cadena ' combinación del RFC, token y número de certificado
            Dim cadenaOriginalTokenFechas As String = $"{tokenuuid}|{RFC}|{NumeroCertificado}"

            ' firma de la cadena ' generación de la cadena en base64
            Dim firmaEF As String = (New AuditaNET.Classes.CLS_Opensslkey).SignString(pKeyPath, pPassword, cadenaOriginalTokenFechas)

            ' lista para javascript
            Dim vb As String = String.Empty
            ' The function relies on a Base64 object from the page's own scripts, since none is
            ' defined here. It builds Base64(Base64(co) + "#" + Base64(signature)), stores it in
            ' the hidden token field and submits certform. The values are placed inside double
            ' quotes, so they must not contain one.
            vb += "function FirmaGenerica() {"
            vb += $"    var co = ""{cadenaOriginalTokenFechas}"";"
            vb += $"    var laFirma = Base64.encode(""{firmaEF}"");"
            vb += $"    var token = Base64.encode(Base64.encode(co) + ""#"" + laFirma);"
            vb += $"    document.getElementById(""token"").value = token;"
            vb += $"    document.getElementById(""certform"").submit();"
            vb += "}"

            ' aceder al html HEAD
            Dim head = pSATWebBrowser.Document.GetElementsByTagName("head")(0)

            ' crear un script
            Dim scriptEl = pSATWebBrowser.Document.CreateElement("script")

            ' hay que establecerle un script text al crearlo
            Dim element = CType(scriptEl.DomElement, IHTMLScriptElement)

            element.type = "text/javascript"
            element.text = vb

            ' Agregar el script al HEAD
            head.AppendChild(scriptEl)

            ' Se almacena la vigencia del certificado. 
            ' Obtener el valor del atributo value del control llamado "fert" que es un campo oculto
            ' Manejado por el servidor del SAT
            Dim fecha As DateTime = Convert.ToDateTime(certificado.GetExpirationDateString())
            ' Parsear a formato UTC
            Dim fertParse As DateTime = Convert.ToDateTime(fecha.ToString("U"))

            ' fert is a two-digit year, month, day, hour, minute and second plus "Z", 13
            ' characters in all.
            Dim fert As String = String.Format("{0}Z", fertParse.ToString("yyMMddHHmmss"))

            ' An expired certificate stops the login here, before anything is submitted.
            If fertParse < DateTime.Now Then
                Throw New Exception("No se puede iniciar sesión: E.FIRMA Vencida")
            End If

            ' agregar la fecha al campo fert
            pSATWebBrowser.Document.GetElementById("fert").SetAttribute("value", fert)

            ' invocar script para autentificar
            pSATWebBrowser.Document.InvokeScript("FirmaGenerica")

            ' Verificar si la eFirma ha sido revocada.
            Dim divError As HtmlElement = pSATWebBrowser.Document.GetElementById("divError")

            ' Only a revocation notice in divError fails at this point. The server's real answer
            ' to the submit arrives later as a DocumentCompleted.
            If divError IsNot Nothing AndAlso divError.OuterHtml.Contains("E.FIRMA está revocada") Then
                Throw New Exception("No se puede acceder al aplicativo porque su E.FIRMA está revocada.")
            End If

            Return True

        Catch ex As Exception
            ErrorMessage = $"Login_eFirmaSAT: {ex.Message}"
        End Try
    End Function

    ''' <summary>
    ''' Sizes the buffer from the file length and fills it with one Read call. CInt throws
    ''' OverflowException for files beyond Int32 range.
    ''' </summary>
    Friend Shared Function ReadFile(fileName As String) As Byte()
        ' Open file for reading
        Dim _FileStream As New FileStream(fileName, FileMode.Open, System.IO.FileAccess.Read)

        ' get total byte length of the file
        Dim _TotalLength As Int32 = CInt(_FileStream.Length)

        ' read entire file into buffer
        Dim _ByteArray As Byte() = New Byte(_TotalLength - 1) {}
        _TotalLength = _FileStream.Read(_ByteArray, 0, _TotalLength)

        ' Close file reader
        _FileStream.Close()

        ' return the file content
        Return _ByteArray

    End Function

    ''' <summary>
    ''' Writes the stored certificate and key into Temp under the current directory, using the
    ''' attachment names from the Aud_FielTemporal book record. Each path is set before its write,
    ''' so DeleteCerKey also removes a partial download. Any exception gives False, which LoadData
    ''' reports with its own message.
    ''' </summary>
    Private Function DownloadCerKey(ByVal Fiel As Satelites.AuditaNET.Core.EntityObjects.CLS_FielTemporalInfo) As Boolean
        Try
            Dim pathDownload As String = Path.Combine(Environment.CurrentDirectory, "Temp")
            If Not Directory.Exists(pathDownload) Then
                Directory.CreateDirectory(pathDownload)
            End If

            ' Obtener el libro asociado al módulo FielTemporal
            Dim bookBAL As New CoreFoundation.eBOOK.BusinessLayer.CLS_Book()
            Dim bookInfo As New CoreFoundation.eBook.EntityObjects.CLS_BookInfo()

            bookInfo = bookBAL.GetBook("Aud_FielTemporal")

            Dim attBAL As New CoreFoundation.eBook.BusinessLayer.CLS_FileFieldAttachmentBAL

            ' CERTIFICADO 
            Dim CerFileName As String = attBAL.GetFileName(bookInfo.Id, "E", Fiel.Id, "RutaCertificado")
            Dim FileData As Byte() = attBAL.GetFileData(bookInfo.Id, "E", Fiel.Id, "RutaCertificado")
            CertificatePath = Path.Combine(pathDownload, CerFileName)
            ' Drop file to disk
            PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(CertificatePath, FileData)


            ' LLAVE PRIVADA
            Dim keyFileName As String = attBAL.GetFileName(bookInfo.Id, "E", Fiel.Id, "RutaKey")
            Dim keyData As Byte() = attBAL.GetFileData(bookInfo.Id, "E", Fiel.Id, "RutaKey")
            KeyPath = Path.Combine(pathDownload, keyFileName)
            ' Drop file to disk
            PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(KeyPath, keyData)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Skips paths never set (empty before DownloadCerKey) and files never written. Because this
    ''' runs during FormClosing, a delete error replaces whatever ErrorMessage the failing step
    ''' recorded.
    ''' </summary>
    Private Sub DeleteCerKey()
        Try
            If Not String.IsNullOrEmpty(CertificatePath) AndAlso File.Exists(CertificatePath) Then
                File.Delete(CertificatePath)
            End If

            If Not String.IsNullOrEmpty(KeyPath) AndAlso File.Exists(KeyPath) Then
                File.Delete(KeyPath)
            End If
        Catch ex As Exception
            ErrorMessage = $"DeleteCerKey: {ex.Message}"
        End Try
    End Sub

    ''' <summary>
    ''' Creates the shared splash on first use and shows it again if hidden, so any step can update
    ''' the text without tracking whether the wait form is open.
    ''' </summary>
    Private Sub messageToSplash(ByVal _caption As String, ByVal _description As String)
        If splash Is Nothing Then
            splash = New DevExpress.XtraSplashScreen.SplashScreenManager(Me, GetType(WaitForm1), False, False)
        End If
        If splash.IsSplashFormVisible = False Then
            splash.ShowWaitForm()
        End If
        splash.SetWaitFormCaption(_caption)
        splash.SetWaitFormDescription(_description)
    End Sub

    ''' <summary>
    ''' May run twice, from an error path and again from FormClosing. The visibility check keeps
    ''' CloseWaitForm from running on a wait form that is no longer shown.
    ''' </summary>
    Private Sub CloseSplash()
        If Not splash Is Nothing Then
            If splash.IsSplashFormVisible Then
                splash.CloseWaitForm()
            End If
            splash.Dispose()
        End If
    End Sub

#End Region

End Class
End Namespace
