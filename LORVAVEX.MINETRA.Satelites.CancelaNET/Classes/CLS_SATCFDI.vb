' Drives a hidden WinForms WebBrowser through the SAT portal's e-signature (FIEL) login, then
' scrapes issued invoices, received invoices or the cancellation-request list, saving each CFDI
' XML to a local folder and updating cancellation records. StartProcess loads the signing
' configuration, prepares the download folder and starts the first navigation, then pumps messages
' while the work happens inside SATWebBrowser_DocumentCompleted. That handler is a state machine
' keyed on CurrentStep: each step method fills or clicks page controls, sets the next step and
' navigates, and the next completed page load calls the matching method. The data flows finish by
' setting the Logout step, whose page load reports completion and deletes leftover certificate and
' key files. Date windows, pending UUIDs and retry counters live in private fields shared across
' these callbacks.
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Windows.Forms
Imports System.Xml
Imports System.Text
Imports LORVAVEX.CERTIFICATESSATCORE.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.GUARDATA.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.AuditaNET.Core.BusinessLayer
Imports System.Linq
Imports DevExpress.XtraEditors
Imports System.Threading
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.BusinessLayer
Imports System.Reflection
Imports mshtml

Namespace Classes

    ''' <summary>
    ''' One instance runs one process at a time: CurrentProcess, the date properties and UUIDS must
    ''' be set before StartProcess, because PerformPage and the step methods read them only later,
    ''' as pages finish loading.
    ''' </summary>
    Public Class CLS_SATCFDI : Inherits CLS_SatWebBase

#Region "Enum"
        ''' <summary>
        ''' Chooses which portal page PerformPage opens after login; ConsultationCancellation also
        ''' stores downloads under the FacturasRecibidas folder (see CreateDirectoryDownload).
        ''' </summary>
        Public Enum Process
            InvoicesIssued
            InvoicesReceived
            ConsultationCancellation
        End Enum

        ''' <summary>
        ''' States of the navigation state machine; SATWebBrowser_DocumentCompleted checks the
        ''' loaded address against the current step and then calls that step's method. Logout is
        ''' pinned to 10 while the rest take 0 to 7; the values are only compared here, never stored
        ''' or computed with.
        ''' </summary>
        Public Enum Steps
            GoToPortalCFDI
            GoToLoginFIEL
            PerfomLogin
            OnGetInvoicesIssued
            OnGetInvoicesReceived
            OnGetUUIDIssued
            OnGetUUIDReceived
            OnConsultationCancellation
            Logout = 10
        End Enum
#End Region
#Region "Structs"

        ''' <summary>
        ''' Pages the flow navigates to or matches in the DocumentCompleted address guards; the
        ''' handler also repeats several of these addresses as inline literals, so a changed address
        ''' has to be updated in both places.
        ''' </summary>
        Public Structure Links
            Public Const MaingPage As String = "https://www.sat.gob.mx/empresas/iniciar-sesion"

            Public Const InitialPageBase As String = "https://cfdiau.sat.gob.mx/nidp/wsfed/ep?id=SATUPCFDiCon"
            Public Const LoginPageBase As String = "https://cfdiau.sat.gob.mx/nidp/app/login?id=SATx509Custom"
            Public Const PortalCFDIBase As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/"

            Public Const FacturasEmitidasPage As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaEmisor.aspx"
            Public Const FacturasRecibidasPage As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaReceptor.aspx"
            Public Const ConsultaCancelacion As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaCancelacion.aspx"

            Public Const LogoutPage As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/logout.aspx?salir=y"

            ''' <summary>
            ''' Local error page of the browser control; when the cancellation step lands on it, the
            ''' run is reported as a portal connection failure.
            ''' </summary>
            Public Const DnsErrorDiagoff As String = "res://ieframe.dll/dnserrordiagoff.htm"
        End Structure

        ''' <summary>
        ''' Element ids looked up with GetElementById on the portal's ASP.NET forms. The issued and
        ''' received pages share many ids, including the results table, so DownloadInvoicesFiles can
        ''' read either page through the FacturasEmitidas table id.
        ''' </summary>
        Public Structure Controls
            Public Structure InitialPage
                Public Const FIELButton As String = "buttonFiel"
            End Structure

            Public Structure MainPage
                Public Const FacturasList As String = "menu-1462228482469"
            End Structure

            Public Structure FacturasEmitidas
                Public Const UUIDRadioInput As String = "ctl00_MainContent_RdoFolioFiscal"
                Public Const UUIDTextInput As String = "ctl00_MainContent_TxtUUID"

                Public Const FechaEmisionRadioInput As String = "ctl00_MainContent_RdoFechas"

                Public Const ContentErrorsDiv As String = "ctl00_MainContent_PnlErrores"

                ''' <summary>
                ''' The issued-invoice search takes a full start and end date, each with separate
                ''' hour, minute and second drop-downs; PeformGetInvoicesIssued fills them from
                ''' DateList.
                ''' </summary>
                Public Structure FechaInicial
                    Public Const FechaInput As String = "ctl00_MainContent_CldFechaInicial2_Calendario_text"
                    Public Const HoraSelect As String = "ctl00_MainContent_CldFechaInicial2_DdlHora"
                    Public Const MinutoSelect As String = "ctl00_MainContent_CldFechaInicial2_DdlMinuto"
                    Public Const SegundoSelect As String = "ctl00_MainContent_CldFechaInicial2_DdlSegundo"
                End Structure

                Public Structure FechaFinal
                    Public Const FechaInput As String = "ctl00_MainContent_CldFechaFinal2_Calendario_text"
                    Public Const HoraSelect As String = "ctl00_MainContent_CldFechaFinal2_DdlHora"
                    Public Const MinutoSelect As String = "ctl00_MainContent_CldFechaFinal2_DdlMinuto"
                    Public Const SegundoSelect As String = "ctl00_MainContent_CldFechaFinal2_DdlSegundo"
                End Structure

                Public Const EstatusComprobanteSelect As String = "ctl00_MainContent_DdlEstadoComprobante"

                Public Const BuscarButton As String = "ctl00_MainContent_BtnBusqueda"

                ''' <summary>
                ''' Any non-empty text in this panel after a search makes the caller split the
                ''' current range and search again instead of downloading.
                ''' </summary>
                Public Const LimitLabel As String = "ctl00_MainContent_PnlLimiteRegistros"

                Public Const SinResultados As String = "ctl00_MainContent_PnlNoResultados"

                Public Const ResultadosCFDITable As String = "ctl00_MainContent_tblResult"
            End Structure

            Public Structure FacturasRecibidas
                Public Const UUIDRadioInput As String = "ctl00_MainContent_RdoFolioFiscal"
                Public Const UUIDTextInput As String = "ctl00_MainContent_TxtUUID"

                Public Const FechaEmisionRadioInput As String = "ctl00_MainContent_RdoFechas"

                ''' <summary>
                ''' The received-invoice search works per day: year, month and day are picked
                ''' separately, and only the time of day is bounded by the HoraInicial and HoraFinal
                ''' drop-downs below.
                ''' </summary>
                Public Const AnioSelect As String = "DdlAnio"
                Public Const MesSelect As String = "ctl00_MainContent_CldFecha_DdlMes"
                Public Const DiaSelect As String = "ctl00_MainContent_CldFecha_DdlDia"

                Public Structure HoraFinal
                    Public Const HoraSelect As String = "ctl00_MainContent_CldFecha_DdlHoraFin"
                    Public Const MinutoSelect As String = "ctl00_MainContent_CldFecha_DdlMinutoFin"
                    Public Const SegundoSelect As String = "ctl00_MainContent_CldFecha_DdlSegundoFin"
                End Structure

                Public Structure HoraInicial
                    Public Const HoraSelect As String = "ctl00_MainContent_CldFecha_DdlHora"
                    Public Const MinutoSelect As String = "ctl00_MainContent_CldFecha_DdlMinuto"
                    Public Const SegundoSelect As String = "ctl00_MainContent_CldFecha_DdlSegundo"
                End Structure

                Public Const EstatusComprobanteSelect As String = "ctl00_MainContent_DdlEstadoComprobante"

                Public Const BuscarButton As String = "ctl00_MainContent_BtnBusqueda"

                Public Const ResultadosCFDITable As String = "ctl00_MainContent_tblResult"

                Public Const LimitLabel As String = "ctl00_MainContent_PnlLimiteRegistros"
            End Structure

            Public Structure ConsultaCancelacion
                Public Const ResultadosCFDITable As String = "ctl00_MainContent_tblResult"
            End Structure

        End Structure

#End Region

        ''' <summary>
        ''' Bounds of the issued-invoice search; for received invoices GetDateRange turns them into
        ''' whole days.
        ''' </summary>
        Public Property InitialDate As Date

        Public Property EndDate As Date

        ''' <summary>
        ''' UUIDs to look up one by one. When it has entries before login, PerformPage switches to
        ''' the UUID steps; the UUID loops consume it from the front, and UpdateDataCancellation
        ''' replaces it with the UUIDs it finds pending.
        ''' </summary>
        Public Property UUIDS As List(Of String)

        ''' <summary>
        ''' Root for saved XML files; CreateDirectoryDownload fills a default when it is blank and
        ''' appends a per-process subfolder.
        ''' </summary>
        Public Property DownloadPath As String

        Public dtFiles As DataTable

        Public Property CurrentProcess As Process

        ''' <summary>
        ''' Unlike the other constructor, this one does not hand a browser to the base class; both
        ''' reset the same login, log and retry state.
        ''' </summary>
        Public Sub New()
            NewData = False
            _finishedLoginProcess = False
            _timeOutLogin = 0
            _logText = New StringBuilder
            _retriesGetCancellations = 0
        End Sub

        Public Sub New(ByVal webBrowser As WebBrowser)
            MyBase.New(webBrowser)
            NewData = False
            _finishedLoginProcess = False
            _timeOutLogin = 0
            _logText = New StringBuilder
            _retriesGetCancellations = 0
        End Sub

        ''' <summary>
        ''' Decides which method runs on the next DocumentCompleted; each step method sets it before
        ''' navigating so the resulting page load is routed onward.
        ''' </summary>
        Private CurrentStep As Steps

        ''' <summary>
        ''' Set to True whenever a UUID lookup flow runs.
        ''' </summary>
        Public Property NewData As Boolean

        ''' <summary>
        ''' Only the value SAT makes the cancellation flow go on to fetch pending UUIDs from the
        ''' received page; any other value logs out.
        ''' </summary>
        Public Property DataSource As String

        ''' <summary>
        ''' Becomes True once any post-login data step is reached; StartProcess reads it after the
        ''' login wait to decide whether login failed.
        ''' </summary>
        Private Property _finishedLoginProcess As Boolean

        ''' <summary>
        ''' Ordered boundaries for issued searches: the pair at indexes 0 and 1 is searched, and the
        ''' first entry is dropped once its range is done, so a single remaining entry means every
        ''' range is finished.
        ''' </summary>
        Private DateList As List(Of Date)
        ''' <summary>
        ''' Received-search windows as (day at midnight, start second, end second) within that day;
        ''' the head entry is searched, split or removed.
        ''' </summary>
        Private DateTupleList As List(Of Tuple(Of DateTime, Integer, Integer))
        ''' <summary>
        ''' Counts StartProcess runs, including restarts from the invoice handlers' catch blocks;
        ''' the fourth run throws.
        ''' </summary>
        Private LoginAttempt As Integer = 0

        ''' <summary>
        ''' Allows one retry pass over UUIDs that did not return a single result; it is only ever
        ''' set to True in this code.
        ''' </summary>
        Private SecondRound As Boolean = False

        ''' <summary>
        ''' Minutes granted to the login part in WaitToCompleteLogin.
        ''' </summary>
        Private Property _timeOutLogin As Integer

        ''' <summary>
        ''' Buffered log lines that SaveLog writes out.
        ''' </summary>
        Private Property _logText As StringBuilder
        ''' <summary>
        ''' Attempts at reading the cancellation table; the Finally block of PerformGetCancellation
        ''' uses it to cap reloads.
        ''' </summary>
        Private Property _retriesGetCancellations As Integer

#Region "Methods"

        ''' <summary>
        ''' Prepares the signing files and folder, starts navigation and, when WaitForFinish is set,
        ''' blocks while the DocumentCompleted state machine runs. Every failure is rethrown with a
        ''' StartProcess prefix, and nested methods add their own, so a final message reads like
        ''' StartProcess: PerformPage: followed by the original text.
        ''' </summary>
        Public Overrides Sub StartProcess()
            Try
                ' FielConfig comes from a fresh lookup on every call; without it, or when the
                ' certificate and key cannot be fetched, no navigation happens.
                FielConfig = New Facturak.BusinessLayer.CLS_FielTemporal_BAL(ConnectionString).GetFielInfo()
                If FielConfig IsNot Nothing Then
                    ' The folder is settled before any page loads, because downloads made during
                    ' the run write into DownloadPath.
                    CreateDirectoryDownload(FielConfig.RFC)
                    If Not DownloadCerKey(FielConfig) Then Throw New Exception("No se pudo obtener archivos de la fiel")
                Else
                    Throw New Exception("No se tiene configurado la fiel")
                End If

                ProgressChanged("Redirigiendo a página principal", "")
                ' Reset before navigating so the waits below stop only on this run's completion.
                CLS_WebBrowser.IsFinished = False
                ' The step is set before Navigate so the first completed page is routed to
                ' GoToPortalCFDI.
                CurrentStep = Steps.GoToPortalCFDI
                HideWebBrowser.Navigate(Links.MaingPage)

                ' Counted after the navigation is issued, so the throw on the fourth call comes
                ' after a page load was already requested; restarts from PeformGetInvoicesIssued
                ' or PerformGetInvoicesReceived count toward the same limit.
                LoginAttempt += 1
                If LoginAttempt > 3 Then Throw New Exception("Se alcanzó el límite de intentos de inicio de sesión")

                _timeOutLogin = 2
                ' Without WaitForFinish this call returns right after starting navigation, and the
                ' state machine then runs from the application's own message loop.
                If WaitForFinish Then
                    If _timeOutLogin > 0 Then
                        ' Pumps messages, so page-load events, and with them the whole login
                        ' sequence, run during this wait on the same thread.
                        WaitToCompleteLogin(_timeOutLogin)
                        'Log
                        AddLog($"_finishedLoginProcess: {_finishedLoginProcess}")
                        SaveLog(_logText.ToString)
                        ' Login counts as failed when no data page was reached in time; if a
                        ' handler already set ErrorMessage, ProcessFinished is called instead of
                        ' reporting a second error.
                        If Not _finishedLoginProcess Then
                            If String.IsNullOrEmpty(ErrorMessage) Then ProcessError("No se pudo iniciar sesión en el portal.") Else ProcessFinished()
                        End If
                    End If
                    ' Then waits for the whole data flow: a positive TimeOut bounds it and an
                    ' unfinished browser after that counts as timed out; otherwise no limit is
                    ' given here.
                    If TimeOut > 0 Then
                        WaitToComplete(TimeOut)
                        If Not CLS_WebBrowser.IsFinished Then
                            ProcessError("Tiempo de espera finalizado.")
                        End If
                    Else
                        WaitToComplete()
                    End If
                    ' Same file name as the earlier SaveLog, so this write replaces that file with
                    ' the fuller log.
                    SaveLog(_logText.ToString, "SATCFDI_WSC")
                    ' Turns any error recorded during the run into an exception for the caller.
                    If Not String.IsNullOrEmpty(ErrorMessage) Then
                        Throw New Exception(ErrorMessage)
                    End If
                End If
            Catch ex As Exception
                Throw New Exception($"StartProcess: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Busy-waits up to the given minutes, calling Application.DoEvents so browser events can
        ''' fire on this thread, and returns early once the finished flag is set. Example: minutes 2
        ''' returns at most two minutes after the call.
        ''' </summary>
        Sub WaitToCompleteLogin(minutes As Integer)
            Dim timeFound As DateTime = DateTime.Now.AddMinutes(minutes)

            While Not CLS_WebBrowser.IsFinished AndAlso DateTime.Now < timeFound
                Application.DoEvents()
            End While
        End Sub

        ''' <summary>
        ''' Restarts the login from the portal root: clears cookies, then navigates. The step is set
        ''' to GoToLoginFIEL first, so the page that loads, or the login screen the portal redirects
        ''' to, is handled by GoToLoginFIEL. The handler also comes back here when a step meets an
        ''' unexpected page.
        ''' </summary>
        Private Sub GoToPortalCFDI()
            Try
                CurrentStep = Steps.GoToLoginFIEL
                ' DeleteCookies is itself a navigation, so the pauses let it run before the real
                ' navigation replaces it.
                DeleteCookies()
                Wait(2)
                HideWebBrowser.Navigate(Links.PortalCFDIBase)
                Wait(2)
            Catch ex As Exception
                Throw New Exception($"GoToPortalCFDI: {ex.Message}")
            End Try
        End Sub

        'Metodo diseñado para redireccionar al logeo por FIEL, se usa en la segunda versión de la autentificación SAT
        Private Sub GoToLoginFIEL()
            ' A missing FIEL button means the expected page did not load, so the flow goes back
            ' through GoToPortalCFDI.
            Try
                Dim buttonFIEL = HideWebBrowser.Document.GetElementById(Controls.InitialPage.FIELButton)
                If buttonFIEL IsNot Nothing Then
                    ProgressChanged("Redirigiendo a inicio de sesión", "")
                    CurrentStep = Steps.PerfomLogin
                    ' Defines a page function that moves location to the certificate login path
                    ' and then calls it through InvokeScript; the script relies on the page's own
                    ' $ function. PerfomLogin is set first so that login page's load reaches
                    ' PerformLoginByFiel.
                    AppendScript("goToLoginPage", $"$(location).attr('href', '/nidp/app/login?id=SATx509Custom&sid=0&option=credential&sid=0')")
                    HideWebBrowser.Document.InvokeScript("goToLoginPage")
                Else
                    GoToPortalCFDI()
                End If
            Catch ex As Exception
                Throw New Exception($"GoToLoginFIEL: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Runs on the certificate login page: clears cookies, signs in with the configured
        ''' e-signature through EFirmaLogin, and then queues the data page at once through
        ''' PerformPage.
        ''' </summary>
        Private Sub PerformLoginByFiel()
            Try
                ProgressChanged($"Iniciando por eFirma.", "")
                DeleteCookies()
                ' The tokenuuid element marks the right login form; without it the flow restarts
                ' from GoToPortalCFDI.
                Dim tokenUuid = HideWebBrowser.Document.GetElementById("tokenuuid")
                If tokenUuid Is Nothing Then
                    GoToPortalCFDI()
                    Exit Sub
                End If
                EFirmaLogin()
                PerformPage()
            Catch ex As Exception
                Throw New Exception($"PerformLoginByFiel: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Picks the data step from CurrentProcess and whether UUIDS has entries. Example:
        ''' InvoicesReceived with three UUIDs goes to OnGetUUIDReceived on the received page, while
        ''' with none it goes to OnGetInvoicesReceived on the same page. ConsultationCancellation
        ''' ignores UUIDS.
        ''' </summary>
        Private Sub PerformPage()
            Try
                If CurrentProcess = Process.InvoicesIssued Then
                    If UUIDS IsNot Nothing AndAlso UUIDS.Count > 0 Then
                        ProgressChanged("Redirigiendo a UUID", "")
                        CurrentStep = Steps.OnGetUUIDIssued
                        HideWebBrowser.Navigate(Links.FacturasEmitidasPage)
                    Else
                        ProgressChanged("Redirigiendo a Emitidos", "")
                        CurrentStep = Steps.OnGetInvoicesIssued
                        HideWebBrowser.Navigate(Links.FacturasEmitidasPage)
                    End If
                ElseIf CurrentProcess = Process.InvoicesReceived Then

                    If UUIDS IsNot Nothing AndAlso UUIDS.Count > 0 Then
                        ProgressChanged("Redirigiendo a UUID", "")
                        CurrentStep = Steps.OnGetUUIDReceived
                        HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
                    Else
                        ProgressChanged("Redirigiendo a Recibidos", "")
                        CurrentStep = Steps.OnGetInvoicesReceived
                        HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
                    End If
                ElseIf CurrentProcess = Process.ConsultationCancellation Then
                    ProgressChanged("Redirigiendo a Consulta de cancelados", "")
                    CurrentStep = Steps.OnConsultationCancellation
                    HideWebBrowser.Navigate(Links.ConsultaCancelacion)
                End If
            Catch ex As Exception
                Throw New Exception($"PerformPage: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Downloads the XML of each qualifying result row on the current page. It walks each child
        ''' of the results table, skips the first row of each as a header, and accepts rows with 22
        ''' to 25 cells; cell 8 holds the UUID, which names the file. Both issued and received pages
        ''' use it, since their result tables share one id.
        ''' </summary>
        Private Sub DownloadInvoicesFiles()
            Try
                ' A missing table makes this lookup raise, and the error is rethrown with this
                ' method's prefix.
                Dim TableItems = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable).Children
                Dim rowItems As HtmlElementCollection
                If TableItems.Count > 0 Then
                    For Each tBody As HtmlElement In TableItems
                        rowItems = tBody.GetElementsByTagName("tr")
                        Dim rowIndex As Integer = 0
                        For Each rowItem As HtmlElement In rowItems
                            If rowIndex = 0 Then
                                rowIndex += 1
                                Continue For
                            End If
                            Dim tdItems = rowItem.GetElementsByTagName("td")
                            If tdItems IsNot Nothing Then
                                ' Rows with any other cell count are ignored.
                                If tdItems.Count = 22 OrElse tdItems.Count = 24 OrElse tdItems.Count = 25 OrElse tdItems.Count = 23 Then
                                    Dim cancelacionBAL As New CLS_FacturasCancelacion_BAL
                                    Dim _UUID As String = tdItems(8).InnerText
                                    Dim cancelacionInfo = cancelacionBAL.GetCancelacionInfo(_UUID)
                                    ' Files already on disk are kept and not fetched again, so
                                    ' reruns over overlapping ranges add only new UUIDs.
                                    Dim fileName = IO.Path.Combine(DownloadPath, $"{_UUID}.xml")
                                    ' Rows without a download button are skipped. The link is cut
                                    ' from the button's HTML, from the first RecuperaCfdi up to
                                    ' the first ',' sequence, and appended to the portal base
                                    ' address; if either marker is missing, Substring raises and
                                    ' the whole page fails.
                                    If tdItems(0).GetElementsByTagName("span")("BtnDescarga") IsNot Nothing Then
                                        Dim startIndex = tdItems(0).GetElementsByTagName("span")("BtnDescarga").OuterHtml.IndexOf("RecuperaCfdi")
                                        Dim endIndex = tdItems(0).GetElementsByTagName("span")("BtnDescarga").OuterHtml.IndexOf("','")
                                        Dim url = "https://portalcfdi.facturaelectronica.sat.gob.mx/" & tdItems(0).GetElementsByTagName("span")("BtnDescarga").OuterHtml.Substring(startIndex, endIndex - startIndex)
                                        If Not File.Exists(fileName) Then
                                            DownloadFile(fileName, url)
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Catch ex As Exception
                Throw New Exception($"DownloadInvoicesFiles: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Adds a global function named scriptName whose body is scriptCode to the page head, so a
        ''' later InvokeScript can run it. Example: AppendScript("clearTable", code) yields function
        ''' clearTable() { code }. The function belongs to the current document, which is why each
        ''' handler defines its scripts again after a page load.
        ''' </summary>
        Private Sub AppendScript(ByVal scriptName As String, ByVal scriptCode As String)
            Try
                Dim head As HtmlElement = HideWebBrowser.Document.GetElementsByTagName("head")(0)
                Dim scriptEl As HtmlElement = HideWebBrowser.Document.CreateElement("script")
                Dim element As IHTMLScriptElement = scriptEl.DomElement

                element.text = "function " + scriptName + "() { " + scriptCode + " }"
                head.AppendChild(scriptEl)
            Catch ex As Exception
                Throw New Exception($"CreateScript: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Fetches url with a WebClient carrying the browser's cookies for the current document, so
        ''' the request shares the logged-in session. Before the bytes are written,
        ''' WithoutSeriesANDFolio stores type, folio and series from the XML; if that raises, no
        ''' file is written.
        ''' </summary>
        Private Sub DownloadFile(ByVal fileName As String, ByVal url As String)
            Try
                Using wb As New WebClient
                    wb.Headers.Add(HttpRequestHeader.Cookie, CLS_WebUtils.GetCookie(HideWebBrowser.Document.Url.ToString()))
                    Dim dataFile As Byte() = wb.DownloadData(url)
                    If dataFile IsNot Nothing Then
                        ' The file name without extension, upper-cased, is the UUID key for the
                        ' record lookup.
                        WithoutSeriesANDFolio(dataFile, Path.GetFileNameWithoutExtension(fileName).ToUpper())
                        CLS_FileAccess.WriteFile(fileName, dataFile)
                    End If
                End Using
            Catch ex As Exception
                Throw New Exception($"DownloadFile: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Splits the first range of DateList at its midpoint and inserts the midpoint at index 1,
        ''' so the next pass searches only the first half. Example: a 600-day range becomes two
        ''' 300-day ranges sharing the middle instant, and that shared instant falls in both
        ''' searches. Needs at least two entries.
        ''' </summary>
        Private Sub AddRangeDate()
            Try
                ' These locals shadow the class properties of the same names.
                Dim InitialDate As Date
                Dim FinalDate As Date
                Dim AverageDate As Date

                InitialDate = DateList(0)
                FinalDate = DateList(1)

                ' Example: a 36-hour span starting at midnight puts the midpoint at 18:00 the same
                ' day.
                Dim TimeSpan = FinalDate.Subtract(InitialDate)
                AverageDate = InitialDate.AddSeconds(TimeSpan.TotalSeconds / 2)

                DateList.Insert(1, AverageDate)
            Catch ex As Exception
                Throw New Exception($"AddRangeDate: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Halves the head window of DateTupleList in seconds, replacing it with the first half and
        ''' inserting the second half after it. Example: (day, 0, 86399) gives (day, 0, 43200) and
        ''' (day, 43200, 86399), because CInt rounds 43199.5 to the even 43200. Splitting (day,
        ''' 43200, 86399) gives 43199 / 2 = 21599.5, rounded to 21600, so (day, 43200, 64800) and
        ''' (day, 64800, 86399). Boundary seconds belong to both halves.
        ''' </summary>
        Private Sub AddTupleRangeDate()
            Try
                Dim dateItem = DateTupleList(0)
                Dim dateDay = dateItem.Item1
                ' A window starting at 0 is split from its end alone; the general branch below
                ' gives the same result for it. Once a window spans one second, as (day, 100,
                ' 101), the split yields (day, 100, 100) and (day, 100, 101), so it no longer
                ' narrows.
                If dateItem.Item2 = 0 Then
                    Dim AverageDate As Integer
                    Dim FinalDate As Integer

                    AverageDate = CInt(dateItem.Item3 / 2)
                    FinalDate = dateItem.Item3

                    DateTupleList(0) = (Tuple.Create(dateDay, 0, AverageDate))
                    DateTupleList.Insert(1, Tuple.Create(dateDay, AverageDate, FinalDate))
                Else
                    Dim FinalDate As Integer
                    Dim InitialDate As Integer
                    Dim AverageDate As Integer

                    InitialDate = dateItem.Item2
                    FinalDate = dateItem.Item3

                    AverageDate = CInt((FinalDate - InitialDate) / 2)
                    DateTupleList(0) = (Tuple.Create(dateDay, InitialDate, InitialDate + AverageDate))
                    DateTupleList.Insert(1, Tuple.Create(dateDay, InitialDate + AverageDate, FinalDate))
                End If
            Catch ex As Exception
                Throw New Exception($"AddTupleRangeDate: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Builds one full-day window (0 to 86399 seconds, which is 23:59:59) per day. A day is
        ''' included only while its start is before EndDate. For example, InitialDate 1 Jan 00:00
        ''' and EndDate 3 Jan 00:00 give 1 Jan and 2 Jan. Item1 is the start of each day (midnight),
        ''' and the seconds are added to it later.
        ''' </summary>
        Private Sub GetDateRange()
            Try
                Dim initDate As Date
                Dim lastDate As Date
                ' The start is cut to midnight but EndDate keeps its time, so a start on day D and
                ' an end at 10:00 on day D+2 give D, D+1 and D+2.
                initDate = InitialDate.Date
                lastDate = EndDate
                DateTupleList = New List(Of Tuple(Of DateTime, Integer, Integer))
                ' An EndDate at or before the start day's midnight leaves the list empty, and the
                ' received search then logs out at once.
                While initDate < lastDate
                    DateTupleList.Add(Tuple.Create(initDate, 0, 86399))
                    initDate = initDate.AddDays(1)
                End While
            Catch ex As Exception
                Throw New Exception($"GetDateRange: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Defaults DownloadPath under the assembly folder, per RFC, or under the current
        ''' directory, then adds FacturasEmitidas or FacturasRecibidas by process. VB does not
        ''' escape backslashes, so each \\ here is two characters; the EndsWith checks use the same
        ''' text, which keeps repeated StartProcess runs from appending the subfolder twice.
        ''' </summary>
        Private Sub CreateDirectoryDownload(Optional RFC As String = "")
            Try
                If String.IsNullOrWhiteSpace(DownloadPath) Then
                    If Not String.IsNullOrWhiteSpace(RFC) Then
                        DownloadPath = $"{Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)}\\CancelaNETemp\\{RFC}"
                    Else
                        DownloadPath = $"{Directory.GetCurrentDirectory}\\CancelaNETemp"
                    End If

                End If
                ' The base folder is created before the subfolder is appended; the second check
                ' creates the subfolder.
                If Not Directory.Exists(DownloadPath) Then Directory.CreateDirectory(DownloadPath)

                If CurrentProcess = Process.InvoicesIssued AndAlso Not DownloadPath.EndsWith("\\FacturasEmitidas") Then
                    DownloadPath = $"{DownloadPath}\\FacturasEmitidas"
                End If

                If (CurrentProcess = Process.InvoicesReceived OrElse CurrentProcess = Process.ConsultationCancellation) AndAlso Not DownloadPath.EndsWith("\\FacturasRecibidas") Then
                    DownloadPath = $"{DownloadPath}\\FacturasRecibidas"
                End If

                If Not Directory.Exists(DownloadPath) Then Directory.CreateDirectory(DownloadPath)
            Catch ex As Exception
                Throw New Exception($"GetDirectorio:{ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Applies the scraped cancellation rows, then collects UUIDs still to fetch. UUIDS is
        ''' replaced only when Dt has rows, so an empty table leaves any earlier list as it was.
        ''' Candidates come from the eFactCancelacion book with the filter shown, upper-cased and
        ''' trimmed, and are kept only when gMaestraSAT has no such comprobante;
        ''' PerformGetCancellation's Finally then uses the list to pick the next page.
        ''' </summary>
        Private Sub UpdateDataCancellation(ByVal Dt As DataTable)
            Try
                If Dt IsNot Nothing AndAlso Dt.Rows.Count > 0 Then
                    Dim ComprobanteBAL As New CLS_ComprobantesACancelar_BAL
                    Dim bookBAL As New CLS_Book
                    Dim gMaestraSatBAL As New CLS_gMaestraSAT_BAL
                    UUIDS = New List(Of String)

                    ComprobanteBAL.ActualizaCancelacionesPendientes(Dt)

                    ' Without the gMaestraSAT book, UUIDS stays empty after the update.
                    If bookBAL.ChkifBookExists("gMaestraSAT") Then
                        Dim dtFactSat = New CLS_BookDataset("eFactCancelacion", $" NUM_DOC>0 and Tipo = {1}  And EstatusCancelacion = {6}").HeaderTable
                        For Each dr As DataRow In dtFactSat.Rows
                            If gMaestraSatBAL.ExistComprobante(dr("UUID").ToString.ToUpper.Trim) = False Then
                                UUIDS.Add(dr("UUID").ToString.ToUpper.Trim)
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                Throw New Exception($"UpdateDataCancellation:{ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Navigates to a javascript: URL that rewrites each cookie visible to the page with an
        ''' expiry in the past, for every domain suffix of the host and every path prefix. Being a
        ''' navigation, a Navigate issued right after it can supersede it, which is why
        ''' GoToPortalCFDI pauses around it.
        ''' </summary>
        Private Sub DeleteCookies()
            HideWebBrowser.Navigate("javascript:void((function(){var a,b,c,e,f;f=0;a=document.cookie.split('; ');for(e=0;e<a.length&&a[e];e++){f++;for(b='.'+location.host;b;b=b.replace(/^(?:%5C.|[^%5C.]+)/,'')){for(c=location.pathname;c;c=c.replace(/.$/,'')){document.cookie=(a[e]+'; domain='+b+'; path='+c+'; expires='+new Date((new Date()).getTime()-1e11).toGMTString());}}}})())")
        End Sub

        ''' <summary>
        ''' Copies comprobante type, Folio and Serie from the downloaded XML onto the cancellation
        ''' record for UUID and saves it. Empty data, a missing record or an Id of 0 or less leave
        ''' the database untouched; XML that fails to parse raises, and the caller then writes no
        ''' file.
        ''' </summary>
        Private Sub WithoutSeriesANDFolio(ByVal fileData As Byte(), Optional UUID As String = "")
            Try
                Dim cancelacionBAL As New CLS_FacturasCancelacion_BAL
                If fileData IsNot Nothing AndAlso fileData.Length > 0 Then
                    Using m As New MemoryStream(fileData)
                        Dim documentXml As New XmlDocument()
                        Dim xmlBALDtp As New CLS_Xml
                        documentXml.Load(m)
                        Dim ComprobanteInfo = cancelacionBAL.GetCancelacionInfo(UUID)
                        If ComprobanteInfo IsNot Nothing AndAlso ComprobanteInfo.Id > 0 AndAlso documentXml IsNot Nothing Then
                            ' Only the first character of TipoDeComprobante is kept, upper-cased;
                            ' an empty attribute makes Substring raise.
                            ComprobanteInfo.TipoComprobante = xmlBALDtp.GetAttributeFromNode(documentXml, "cfdi:Comprobante", "TipoDeComprobante").ToString.Substring(0, 1).ToUpper
                            ComprobanteInfo.FolioNumber = xmlBALDtp.GetAttributeFromNode(documentXml, "cfdi:Comprobante", "Folio")
                            ComprobanteInfo.FolioSerie = xmlBALDtp.GetAttributeFromNode(documentXml, "cfdi:Comprobante", "Serie")

                            cancelacionBAL.Save(ComprobanteInfo)
                        End If
                    End Using
                End If
            Catch ex As Exception
                Throw New Exception($"WithoutSeriesANDFolio:{ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Appends a line stamped day-month-year with milliseconds; any failure is ignored so
        ''' logging does not stop a run.
        ''' </summary>
        Sub AddLog(text As String)
            Try
                Dim timeLog As String = DateTime.Now.ToString("dd-MM-yyyy (HH:mm:ss.fff)")
                _logText.AppendLine($"{timeLog}> {text}")
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Writes the whole log, replacing any earlier file of the same name. The file is written
        ''' only when a LogWSC folder already exists beside the assembly, and errors are ignored.
        ''' </summary>
        Sub SaveLog(logFileText As String, Optional logFileName As String = "SATCFDI_WSC")
            Try
                Dim stringPathLog As String = "LogWSC"
                Dim dirLog As String = Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), stringPathLog)
                logFileName = $"{logFileName}.txt"
                Dim logFilePath As String = Path.Combine(dirLog, logFileName)

                If Directory.Exists(dirLog) Then
                    File.WriteAllText(logFilePath, logFileText)
                End If
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region "Browser Events"

        ''' <summary>
        ''' Routes each finished page to the method for CurrentStep. Pages that do not match the
        ''' step's expected address are ignored, so intermediate redirects do not advance the flow.
        ''' Exceptions from step methods are reported through ProcessError with this handler's name
        ''' prefixed instead of propagating into the browser.
        ''' </summary>
        Protected Overrides Sub SATWebBrowser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
            Try
                If (HideWebBrowser.Document Is Nothing) Then Exit Sub
                AddLog($"CurrentStep: {CurrentStep.ToString}, Url: {e.Url.AbsoluteUri}")

                ' DocumentCompleted also fires for frames; requiring a fully loaded browser and
                ' matching the event's path to the browser's own path keeps only the top-level
                ' page.
                If HideWebBrowser.ReadyState = WebBrowserReadyState.Complete AndAlso e.Url.AbsolutePath = TryCast(sender, WebBrowser).Url.AbsolutePath Then

                    ' GoToPortalCFDI expects the SAT sign-in landing page first; any other page
                    ' during this step is ignored.
                    If CurrentStep = Steps.GoToPortalCFDI And Not e.Url.AbsoluteUri.Contains("https://www.sat.gob.mx/empresas/iniciar-sesion") Then Exit Sub
                    ' If, while waiting for the login choice, the browser is sent to the portal's
                    ' federation page or to the portal itself, the login starts over through
                    ' GoToPortalCFDI.
                    If CurrentStep = Steps.GoToLoginFIEL And e.Url.AbsoluteUri.Contains("https://cfdiau.sat.gob.mx/nidp/wsfed_portalCFDI.jsp") Then
                        GoToPortalCFDI()
                        Exit Sub
                    End If
                    If CurrentStep = Steps.GoToLoginFIEL And e.Url.AbsoluteUri.Contains("https://portalcfdi.facturaelectronica.sat.gob.mx/") Then
                        GoToPortalCFDI()
                        Exit Sub
                    End If

                    ' Login and list steps act only once their own page is loaded; the UUID steps
                    ' have no address guard.
                    If CurrentStep = Steps.PerfomLogin And Not e.Url.AbsoluteUri.Contains("https://cfdiau.sat.gob.mx/nidp/app/login?id=SATx509Custom") Then Exit Sub
                    If CurrentStep = Steps.OnGetInvoicesIssued And Not e.Url.AbsoluteUri.Contains("https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaEmisor.aspx") Then Exit Sub
                    If CurrentStep = Steps.OnGetInvoicesReceived And Not e.Url.AbsoluteUri.Contains("https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaReceptor.aspx") Then Exit Sub

                    ' A failed connection shows the browser's error page; during the cancellation
                    ' step that ends the run with an error before the address check below could
                    ' quietly ignore it.
                    If CurrentStep = Steps.OnConsultationCancellation And HideWebBrowser.Document.Url.ToString().Contains(Links.DnsErrorDiagoff) Then
                        ProcessError("No se pudo establecer conexión, existen problemas con el PortalCFDI")
                        Exit Sub
                    End If

                    If CurrentStep = Steps.OnConsultationCancellation And Not e.Url.AbsoluteUri.Contains("https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaCancelacion.aspx") Then Exit Sub

                    ' Reaching any data step marks login as finished for StartProcess.
                    Select Case CurrentStep
                        Case Steps.GoToPortalCFDI
                            GoToPortalCFDI()
                        Case Steps.GoToLoginFIEL
                            GoToLoginFIEL()
                        Case Steps.PerfomLogin
                            PerformLoginByFiel()
                        Case Steps.OnGetInvoicesIssued
                            _finishedLoginProcess = True
                            PeformGetInvoicesIssued()
                        Case Steps.OnGetInvoicesReceived
                            _finishedLoginProcess = True
                            PerformGetInvoicesReceived()
                        Case Steps.OnGetUUIDIssued
                            _finishedLoginProcess = True
                            PerformGetUUIDIssued()
                        Case Steps.OnGetUUIDReceived
                            _finishedLoginProcess = True
                            PerformGetUUIDReceived()
                        Case Steps.OnConsultationCancellation
                            _finishedLoginProcess = True
                            PerformGetCancellation()
                        ' Logout page loaded: completion is reported first, then the leftover
                        ' certificate and key files are removed.
                        Case Steps.Logout
                            ProgressChanged("Cerrando sesión", "")
                            ProcessFinished()
                            PerformGetLogout()
                    End Select
                End If
            Catch ex As Exception
                ProcessError($"SATWebBrowser_DocumentCompleted: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Searches issued invoices over DateList by full date-time ranges. Ranges over 365 days
        ''' are split without searching; a search that shows the limit panel is split and retried;
        ''' otherwise its rows are downloaded and the range dropped. When one boundary remains, the
        ''' flow logs out.
        ''' </summary>
        Private Sub PeformGetInvoicesIssued()
            Try
                Dim dateTimeButton = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaEmisionRadioInput)
                ' A missing date option means the expected form is absent, so the flow logs out
                ' rather than failing.
                If dateTimeButton Is Nothing Then
                    CurrentStep = Steps.Logout
                    HideWebBrowser.Navigate(Links.LogoutPage)
                    Exit Sub
                End If
                dateTimeButton.InvokeMember("Click")
                Wait(3)

                ' Defined once per page load and called before each search, so the table holds
                ' only the current search's rows when they are read.
                AppendScript("clearTable", "$('#ctl00_MainContent_tblResult tbody tr').each(function(){this.parentNode.removeChild(this);});")

                ' Example: a 600-day range is first split into two 300-day ranges; each is
                ' searched, and any that hits the limit is halved again.
                DateList = New List(Of Date)({InitialDate, EndDate})

                Do
                    Dim InitialDate As Date
                    Dim FinalDate As Date

                    ProgressChanged("Obtieniendo xml", $"Verificando rango de fecha")
                    ' Reached only after every range has been downloaded, since ranges are removed
                    ' only after a download.
                    If DateList.Count = 1 Then
                        Exit Do
                    End If

                    InitialDate = DateList(0)
                    FinalDate = DateList(1)
                    ' Exactly 365 days is searched as it is.
                    If FinalDate.Subtract(InitialDate).TotalDays > 365 Then
                        AddRangeDate()
                    Else
                        ' Dates are typed as dd/MM/yyyy, and each time part is chosen by matching
                        ' an option's text to the two-digit value, so 7 seconds selects 07. A
                        ' missing element or option is skipped silently through the ?. chain.
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.FechaInput)?.SetAttribute("value", InitialDate.ToString("dd/MM/yyyy"))
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.HoraSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = InitialDate.Hour.ToString("D2"))?.SetAttribute("selected", "true")
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.MinutoSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = InitialDate.Minute.ToString("D2"))?.SetAttribute("selected", "true")
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.SegundoSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = InitialDate.Second.ToString("D2"))?.SetAttribute("selected", "true")

                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.FechaInput)?.SetAttribute("value", FinalDate.ToString("dd/MM/yyyy"))
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.HoraSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = FinalDate.Hour.ToString("D2"))?.SetAttribute("selected", "true")
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.MinutoSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = FinalDate.Minute.ToString("D2"))?.SetAttribute("selected", "true")
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.SegundoSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = FinalDate.Second.ToString("D2"))?.SetAttribute("selected", "true")

                        ' The status filter's second option is picked by position, not by text.
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.EstatusComprobanteSelect)?.Children?.Item(1)?.SetAttribute("selected", "true")
                        HideWebBrowser.Document.InvokeScript("clearTable")
                        Wait(1)
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.BuscarButton)?.InvokeMember("Click")
                        Dim tBody = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                        ' Waits up to 20 on the table body, twice the received search's allowance,
                        ' then pauses before reading the limit panel and rows.
                        WaitForLoad(tBody, 20)
                        Wait(2)

                        Dim limit = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.LimitLabel)?.InnerText?.Trim()
                        If Not String.IsNullOrEmpty(limit) Then
                            ProgressChanged("Obtieniendo xml", $"Cambiando rango de fecha")
                            AddRangeDate()
                        Else
                            DownloadInvoicesFiles()
                            DateList.RemoveAt(0)
                        End If
                    End If
                Loop
                CurrentStep = Steps.Logout
                HideWebBrowser.Navigate(Links.LogoutPage)
            Catch ex As Exception
                ' On failure the whole process restarts when the browser has left the expected
                ' page, within StartProcess's attempt cap; if it is still there, the error is
                ' rethrown to the handler. In this flow CurrentStep is OnGetInvoicesIssued, so the
                ' expected page is the issued one.
                Dim url As String = IIf(CurrentStep = Steps.OnGetInvoicesIssued, Links.FacturasEmitidasPage, Links.FacturasRecibidasPage)
                If HideWebBrowser.Url.AbsoluteUri <> url Then
                    StartProcess()
                Else
                    Throw New Exception($"PeformGetInvoicesIssued: {ex.Message}")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Searches received invoices one day at a time over the windows from GetDateRange, halving
        ''' a day's time window whenever the limit panel appears, and downloads each window's rows
        ''' before dropping it.
        ''' </summary>
        Private Sub PerformGetInvoicesReceived()

            Try
                Dim dateTimeButton = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.FechaEmisionRadioInput)
                If dateTimeButton Is Nothing Then
                    CurrentStep = Steps.Logout
                    HideWebBrowser.Navigate(Links.LogoutPage)
                    Exit Sub
                End If
                dateTimeButton.InvokeMember("Click")
                Wait(3)
                GetDateRange()

                AppendScript("clearTable", "$('#ctl00_MainContent_tblResult tbody tr').each(function(){this.parentNode.removeChild(this);});")

                Do
                    Dim InitialDate As Date
                    Dim StartDate As Date
                    Dim FinalDate As Date
                    ProgressChanged("Obtieniendo xml", $"Verificando rango de fecha")
                    ' Empty only once each window has been downloaded, or when GetDateRange
                    ' produced none.
                    If DateTupleList.Count = 0 Then
                        Exit Do
                    End If

                    InitialDate = DateTupleList(0).Item1

                    ' Year and month are picked, then onchange is raised on the day list and,
                    ' after a pause, the day is chosen, so the day is picked after the page has
                    ' reacted to the month. Days are matched on InnerHtml, the other lists on
                    ' OuterText.
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.AnioSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = InitialDate.Year.ToString)?.SetAttribute("selected", "true")
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.MesSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = InitialDate.Month.ToString("D2"))?.SetAttribute("selected", "true")
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.DiaSelect)?.RaiseEvent("onchange")
                    Wait(2)
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.DiaSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.InnerHtml.Trim = InitialDate.Day.ToString("D2"))?.SetAttribute("selected", "true")

                    ' Times are the day's midnight plus the window's seconds. Example: window
                    ' (day, 43200, 86399) selects 12:00:00 to 23:59:59.
                    StartDate = InitialDate.AddSeconds(DateTupleList(0).Item2)
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.HoraSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = StartDate.Hour.ToString("D2"))?.SetAttribute("selected", "true")
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.MinutoSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = StartDate.Minute.ToString("D2"))?.SetAttribute("selected", "true")
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.SegundoSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = StartDate.Second.ToString("D2"))?.SetAttribute("selected", "true")

                    FinalDate = InitialDate.AddSeconds(DateTupleList(0).Item3)
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.HoraSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = FinalDate.Hour.ToString("D2"))?.SetAttribute("selected", "true")
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.MinutoSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = FinalDate.Minute.ToString("D2"))?.SetAttribute("selected", "true")
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.SegundoSelect)?.Children?.Cast(Of HtmlElement)?.ToList()?.Find(Function(i) i.OuterText.Trim = FinalDate.Second.ToString("D2"))?.SetAttribute("selected", "true")

                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.EstatusComprobanteSelect)?.Children?.Item(1)?.SetAttribute("selected", "true")
                    HideWebBrowser.Document.InvokeScript("clearTable")
                    Wait(1)
                    ' Unlike the other lookups this one has no ?., so a missing search button
                    ' raises and lands in the catch below.
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.BuscarButton).InvokeMember("Click")
                    Dim tBody = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    WaitForLoad(tBody, 10)
                    Wait(2)

                    Dim limit = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.LimitLabel)?.InnerText?.Trim()
                    If Not String.IsNullOrEmpty(limit) Then
                        ProgressChanged("Obtieniendo xml", $"Cambiando rango de fecha")
                        AddTupleRangeDate()
                    Else
                        DownloadInvoicesFiles()
                        DateTupleList.RemoveAt(0)
                    End If
                Loop
                CurrentStep = Steps.Logout
                HideWebBrowser.Navigate(Links.LogoutPage)
            Catch ex As Exception
                ' Same restart rule as the issued search; here CurrentStep makes the received page
                ' the expected address.
                Dim url As String = IIf(CurrentStep = Steps.OnGetInvoicesIssued, Links.FacturasEmitidasPage, Links.FacturasRecibidasPage)
                If HideWebBrowser.Url.AbsoluteUri <> url Then
                    StartProcess()
                Else
                    Throw New Exception($"PerformGetInvoicesReceived: {ex.Message}")
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Looks up each UUID in turn on the issued page and downloads it when the result body has
        ''' exactly two children, matching one header row plus one match as DownloadInvoicesFiles
        ''' reads it. Misses are collected; if there are any, the page is reloaded once with only
        ''' those, and the reloaded page runs this method again through the handler. After that
        ''' pass, or with no misses, the flow logs out.
        ''' </summary>
        Private Sub PerformGetUUIDIssued()
            Try
                NewData = True
                Dim uuidS2 As New List(Of String)
                Do
                    If UUIDS.Count = 0 Then
                        Exit Do
                    End If

                    Dim uuid = UUIDS(0)
                    ' Empty entries are dropped without a search.
                    If String.IsNullOrEmpty(uuid) Then
                        UUIDS.RemoveAt(0)
                        Continue Do
                    End If

                    ProgressChanged("Obtieniendo xml", $"Verificando UUID: {uuid}")

                    ' Fields are set and search is clicked on the same page for every UUID; the
                    ' fixed pause comes before the table is read.
                    WaitForLoad(Controls.FacturasEmitidas.UUIDRadioInput, 1)
                    HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.UUIDRadioInput)?.InvokeMember("Click")
                    HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.UUIDTextInput)?.SetAttribute("value", uuid)
                    HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.BuscarButton)?.InvokeMember("Click")

                    Wait(5)
                    Dim tBody = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)

                    WaitForLoad(tBody, 1)
                    ' The body is looked up again when the first lookup found nothing, in case it
                    ' appeared during the wait.
                    If tBody Is Nothing Then
                        tBody = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    End If
                    If tBody IsNot Nothing AndAlso tBody.Children.Count = 2 Then
                        DownloadInvoicesFiles()
                        UUIDS.RemoveAt(0)
                    Else
                        UUIDS.RemoveAt(0)
                        uuidS2.Add(uuid)
                    End If
                Loop
                ' SecondRound is only set to True here, so a run gets one retry pass; UUIDs still
                ' missing after it are left out.
                If uuidS2 IsNot Nothing AndAlso uuidS2.Count > 0 AndAlso Not SecondRound Then
                    SecondRound = True
                    UUIDS = uuidS2
                    CurrentStep = Steps.OnGetUUIDIssued
                    HideWebBrowser.Navigate(Links.FacturasEmitidasPage)
                Else
                    CurrentStep = Steps.Logout
                    HideWebBrowser.Navigate(Links.LogoutPage)
                End If
            Catch ex As Exception
                Throw New Exception($"PerformGetUUIDIssued: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Same flow as PerformGetUUIDIssued, on the received page. It shares the SecondRound flag,
        ''' so a retry pass spent by one flow is not available to the other within the same
        ''' instance.
        ''' </summary>
        Private Sub PerformGetUUIDReceived()
            Try
                NewData = True
                Dim uuids2 As New List(Of String)
                Do
                    If UUIDS.Count = 0 Then
                        Exit Do
                    End If

                    Dim uuid = UUIDS(0)
                    If String.IsNullOrEmpty(uuid) Then
                        UUIDS.RemoveAt(0)
                        Continue Do
                    End If

                    ProgressChanged("Obtieniendo xml", $"{uuid}")

                    WaitForLoad(Controls.FacturasRecibidas.UUIDRadioInput, 1)
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.UUIDRadioInput)?.InvokeMember("Click")
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.UUIDTextInput)?.SetAttribute("value", uuid)
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.BuscarButton)?.InvokeMember("Click")

                    Wait(5)
                    Dim tBody = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)

                    WaitForLoad(tBody, 1)
                    If tBody Is Nothing Then
                        tBody = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    End If
                    If tBody IsNot Nothing AndAlso tBody.Children.Count = 2 Then
                        DownloadInvoicesFiles()
                        UUIDS.RemoveAt(0)
                    Else
                        UUIDS.RemoveAt(0)
                        uuids2.Add(uuid)
                    End If
                Loop
                If uuids2 IsNot Nothing AndAlso uuids2.Count > 0 AndAlso Not SecondRound Then
                    SecondRound = True
                    UUIDS = uuids2
                    CurrentStep = Steps.OnGetUUIDReceived
                    HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
                Else
                    CurrentStep = Steps.Logout
                    HideWebBrowser.Navigate(Links.LogoutPage)
                End If
            Catch ex As Exception
                Throw New Exception($"PerformGetUUIDReceived: {ex.Message}")
            End Try
        End Sub

        ''' <summary>
        ''' Reads the cancellation-request table into a DataTable of string columns and passes it to
        ''' UpdateDataCancellation. The Finally block picks the next page in every case, including
        ''' the early Exit Sub and errors.
        ''' </summary>
        Private Sub PerformGetCancellation()
            Try
                Dim dtCancels As New DataTable

                dtCancels.Columns.Add(New DataColumn("FolioFiscal", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("RFCEmisor", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("RazonSocialdelEmisor", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("RFCReceptor", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("RazonSocialdelReceptor", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("FechadeEmision", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("FechadeCertificacion", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("FechaSolicitudAceptacionoRechazo", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("PACqueCertifico", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("Total", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("EfectodelComprobante", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("EstatusdeSolicitud", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("MotivoCancelacion", Type.GetType("System.String")))
                dtCancels.Columns.Add(New DataColumn("FolioSustitucion", Type.GetType("System.String")))

                Wait(10)
                Dim TableItems = HideWebBrowser.Document.GetElementById(Controls.ConsultaCancelacion.ResultadosCFDITable)
                ' Each visit counts as an attempt, even when the table is missing.
                _retriesGetCancellations += 1
                ' Exit Sub still runs the Finally block, which reloads this page or logs out.
                If TableItems Is Nothing Then
                    Exit Sub
                End If

                Dim TableChildren = TableItems.Children
                Dim rowItems As HtmlElementCollection

                If TableChildren IsNot Nothing AndAlso TableChildren.Count > 0 Then
                    ' A found table pushes the counter past the cap of 3, so when no UUIDs result
                    ' the Finally logs out instead of reloading. Example: without a table, visits
                    ' 1 to 3 reload and visit 4 logs out.
                    _retriesGetCancellations = 4

                    For Each tBody As HtmlElement In TableChildren
                        rowItems = tBody.GetElementsByTagName("tr")
                        Dim rowIndex As Integer = 0
                        For Each rowItem As HtmlElement In rowItems
                            If rowIndex = 0 Then
                                rowIndex += 1
                                Continue For
                            End If
                            Dim tdItems = rowItem.GetElementsByTagName("td")
                            ' Only rows with exactly 17 cells are copied. Cells 3 to 12 map to the
                            ' columns in order, and cells 14 to 16 to status, reason and
                            ' substitute folio; cell 13 is not read, so EfectodelComprobante is
                            ' left unset. FolioFiscal is upper-cased and trimmed like the UUIDs
                            ' compared in UpdateDataCancellation.
                            If tdItems IsNot Nothing AndAlso tdItems.Count = 17 Then
                                Dim dr As DataRow = dtCancels.NewRow()

                                dr("FolioFiscal") = If(tdItems.Item(3).InnerText Is Nothing, "", tdItems.Item(3).InnerText.ToString.ToUpper.Trim)
                                dr("RFCEmisor") = If(tdItems.Item(4).InnerText Is Nothing, "", tdItems.Item(4).InnerText.ToString)
                                dr("RazonSocialdelEmisor") = If(tdItems.Item(5).InnerText Is Nothing, "", tdItems.Item(5).InnerText.ToString)
                                dr("RFCReceptor") = If(tdItems.Item(6).InnerText Is Nothing, "", tdItems.Item(6).InnerText.ToString)
                                dr("RazonSocialdelReceptor") = If(tdItems.Item(7).InnerText Is Nothing, "", tdItems.Item(7).InnerText.ToString)
                                dr("FechadeEmision") = If(tdItems.Item(8).InnerText Is Nothing, "", tdItems.Item(8).InnerText.ToString)
                                dr("FechadeCertificacion") = If(tdItems.Item(9).InnerText Is Nothing, "", tdItems.Item(9).InnerText.ToString)
                                dr("FechaSolicitudAceptacionoRechazo") = If(tdItems.Item(10).InnerText Is Nothing, "", tdItems.Item(10).InnerText.ToString)
                                dr("PACqueCertifico") = If(tdItems.Item(11).InnerText Is Nothing, "", tdItems.Item(11).InnerText.ToString)
                                dr("Total") = If(tdItems.Item(12).InnerText Is Nothing, "", tdItems.Item(12).InnerText.ToString)
                                If tdItems.Count > 13 Then
                                    dr("EstatusdeSolicitud") = If(tdItems.Item(14).InnerText Is Nothing, "", tdItems.Item(14).InnerText.ToString)
                                End If
                                If tdItems.Count > 14 Then
                                    dr("MotivoCancelacion") = If(tdItems.Item(15).InnerText Is Nothing, "", tdItems.Item(15).InnerText.ToString)
                                End If
                                If tdItems.Count > 15 Then
                                    dr("FolioSustitucion") = If(tdItems.Item(16).InnerText Is Nothing, "", tdItems.Item(16).InnerText.ToString)
                                End If
                                dtCancels.Rows.Add(dr)
                            End If


                        Next
                    Next
                    UpdateDataCancellation(dtCancels)
                End If
            Catch ex As Exception
                Throw New Exception($"PerformGetCancellation:{ex.Message}")
            Finally
                AddLog($"DataSource:{DataSource}, UUIDS:{UUIDS?.Count}, _retriesGetCancellations:{_retriesGetCancellations}")
                ' Pending UUIDs lead to the received page's UUID lookup only when DataSource is
                ' SAT; otherwise the session ends.
                If UUIDS IsNot Nothing AndAlso UUIDS.Count > 0 Then
                    If Not String.IsNullOrEmpty(DataSource) AndAlso DataSource = "SAT" Then
                        CurrentStep = Steps.OnGetUUIDReceived
                        HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
                    Else
                        CurrentStep = Steps.Logout
                        HideWebBrowser.Navigate(Links.LogoutPage)
                    End If
                Else
                    ' With no pending UUIDs, the page is reloaded until the attempt counter
                    ' exceeds 3.
                    Dim maxTries As Integer = 3
                    If _retriesGetCancellations > maxTries Then
                        CurrentStep = Steps.Logout
                        HideWebBrowser.Navigate(Links.LogoutPage)
                    Else
                        CurrentStep = Steps.OnConsultationCancellation
                        HideWebBrowser.Navigate(Links.ConsultaCancelacion)
                    End If
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Deletes every .cer and .key file in a Temp folder under the process's current directory;
        ''' a missing folder is not an error.
        ''' </summary>
        Private Sub PerformGetLogout()
            Try
                Dim CurrentFolder As String = System.Environment.CurrentDirectory
                Dim TempFolder = IO.Path.Combine(CurrentFolder, "Temp")
                If IO.Directory.Exists(TempFolder) Then

                    Dim dr As IO.DirectoryInfo = New IO.DirectoryInfo(TempFolder)
                    Dim foundFiles As List(Of FileInfo) = dr.GetFiles("*.cer").Union(dr.GetFiles("*.key")).ToList
                    If foundFiles IsNot Nothing AndAlso foundFiles.Count > 0 Then
                        For Each fi As FileInfo In foundFiles
                            fi.Delete()
                        Next
                    End If

                End If
            Catch ex As Exception
                Throw New Exception($"PerformGetLogout:{ex.Message}")
            End Try
        End Sub


#End Region

    End Class

End Namespace
