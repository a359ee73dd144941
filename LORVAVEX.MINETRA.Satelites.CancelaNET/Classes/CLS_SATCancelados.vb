' Signs in to the tax portal with the configured e-signature inside a hidden WebBrowser, then
' searches the issued or received invoice query page for canceled invoices and stores their
' cancellation receipts. Searches run either by date window or by a list of UUIDs. Control moves
' through page loads: each step sets CurrentStep, then calls Navigate or runs a script. When the
' page finishes loading, SATWebBrowser_DocumentCompleted dispatches on CurrentStep to the next
' step method. Date searches split their window whenever the portal shows its record-limit panel.
' Every results page goes through DownloadInvoicesFiles, which saves records and PDFs through the
' cancellation business layer. StartProcess must be called first: it loads the e-signature files
' and starts the chain.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.Classes.CLS_SatWebBase
Imports LORVAVEX.PROCNASA
Imports LORVAVEX.PROCNASA.BusinessLayer

Namespace Classes
''' <summary>
''' Builds on CLS_SatWebBase, which supplies HideWebBrowser, the waits, progress reporting,
''' ProcessFinished/ProcessError and the e-signature login used below.
''' </summary>
Public Class CLS_SATCancelados
    Inherits CLS_SatWebBase

    ''' <summary>
    ''' PerformPage acts only on the first two values. A UUID search is chosen by filling UUIDS, not
    ''' by GetUUIDIssued, and GetUUIDIssued matches no case there.
    ''' </summary>
    Public Enum Process
        CanceledInvoicesIssued
        CanceledInvoicesReceived
        GetUUIDIssued
        ''' <summary>
        ''' The Spanish names are aliases that share the numeric values of the English ones, so a
        ''' Select Case on either name matches the same branch.
        ''' </summary>
        DescargarAcusesEmitidos = CanceledInvoicesIssued : DescargarAcusesRecibidos = CanceledInvoicesReceived : ConsultarUUID = GetUUIDIssued
        Emitidos = CanceledInvoicesIssued : Recibidos = CanceledInvoicesReceived
    End Enum

    ''' <summary>
    ''' Values 0 to 6 follow declaration order and Logout is fixed at 10. Only CurrentStep holds
    ''' these, and DocumentCompleted dispatches on it.
    ''' </summary>
    Public Enum Steps
        GoToInitialPage
        GoToLoginPage
        Login
        OnGetCanceledInvoicesIssued
        OnGetCanceledInvoicesReceived
        OnGetUUIDIssued
        OnGetUUIDReceived
        Logout = 10
    End Enum

    ''' <summary>
    ''' These are used both as Navigate targets and as substrings that DocumentCompleted looks for
    ''' in a loaded page's URL to decide whether that page belongs to the current step.
    ''' </summary>
    Public Structure Links
        Const MaingPage = "https://www.sat.gob.mx/empresas/iniciar-sesion"
        Const InitialPageBase = "https://cfdiau.sat.gob.mx/nidp/wsfed/ep?id=SATUPCFDiCon"
        Const LoginPageBase = "https://cfdiau.sat.gob.mx/nidp/app/login?id=SATx509Custom"
        Const PortalCFDIBase = "https://portalcfdi.facturaelectronica.sat.gob.mx/"
        Const FacturasEmitidasPage = "https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaEmisor.aspx"
        Const FacturasRecibidasPage = "https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaReceptor.aspx"
        Const LogoutPage = "https://portalcfdi.facturaelectronica.sat.gob.mx/logout.aspx?salir=y"
    End Structure

    ''' <summary>
    ''' These are element ids looked up on the portal's pages. The issued page takes a start and an
    ''' end date, each with its own time selects. The received page takes one year/month/day and a
    ''' start and end time within that day.
    ''' </summary>
    Public Structure Controls
        Public Structure InitialPage
            Const FIELButton = "buttonFiel"
        End Structure

        Public Structure MainPage
            Const FacturasList = "menu-1462228482469"
        End Structure

        Public Structure FacturasEmitidas
            Const UUIDRadioInput = "ctl00_MainContent_RdoFolioFiscal"
            Const UUIDTextInput = "ctl00_MainContent_TxtUUID"
            Const FechaEmisionRadioInput = "ctl00_MainContent_RdoFechas"
            Const ContentErrorsDiv = "ctl00_MainContent_PnlErrores"
            Const EstatusComprobanteSelect = "ctl00_MainContent_DdlEstadoComprobante"
            Const BuscarButton = "ctl00_MainContent_BtnBusqueda"
            Const LimitLabel = "ctl00_MainContent_PnlLimiteRegistros"
            Const SinResultados = "ctl00_MainContent_PnlNoResultados"
            Const ResultadosCFDITable = "ctl00_MainContent_tblResult"

            Public Structure FechaInicial
                Const FechaInput = "ctl00_MainContent_CldFechaInicial2_Calendario_text"
                Const HoraSelect = "ctl00_MainContent_CldFechaInicial2_DdlHora"
                Const MinutoSelect = "ctl00_MainContent_CldFechaInicial2_DdlMinuto"
                Const SegundoSelect = "ctl00_MainContent_CldFechaInicial2_DdlSegundo"
            End Structure

            Public Structure FechaFinal
                Const FechaInput = "ctl00_MainContent_CldFechaFinal2_Calendario_text"
                Const HoraSelect = "ctl00_MainContent_CldFechaFinal2_DdlHora"
                Const MinutoSelect = "ctl00_MainContent_CldFechaFinal2_DdlMinuto"
                Const SegundoSelect = "ctl00_MainContent_CldFechaFinal2_DdlSegundo"
            End Structure
        End Structure

        ''' <summary>
        ''' UUIDRadioInput, UUIDTextInput, BuscarButton, ResultadosCFDITable and LimitLabel hold the
        ''' same id strings as in FacturasEmitidas. That is why the received-page code can look them
        ''' up through either structure.
        ''' </summary>
        Public Structure FacturasRecibidas
            Const UUIDRadioInput = "ctl00_MainContent_RdoFolioFiscal"
            Const UUIDTextInput = "ctl00_MainContent_TxtUUID"
            Const FechaEmisionRadioInput = "ctl00_MainContent_RdoFechas"
            Const AnioSelect = "DdlAnio"
            Const MesSelect = "ctl00_MainContent_CldFecha_DdlMes"
            Const DiaSelect = "ctl00_MainContent_CldFecha_DdlDia"
            Const EstatusComprobanteSelect = "ctl00_MainContent_DdlEstadoComprobante"
            Const BuscarButton = "ctl00_MainContent_BtnBusqueda"
            Const ResultadosCFDITable = "ctl00_MainContent_tblResult"
            Const LimitLabel = "ctl00_MainContent_PnlLimiteRegistros"

            Public Structure HoraInicial
                Const HoraSelect = "ctl00_MainContent_CldFecha_DdlHora"
                Const MinutoSelect = "ctl00_MainContent_CldFecha_DdlMinuto"
                Const SegundoSelect = "ctl00_MainContent_CldFecha_DdlSegundo"
            End Structure

            Public Structure HoraFinal
                Const HoraSelect = "ctl00_MainContent_CldFecha_DdlHoraFin"
                Const MinutoSelect = "ctl00_MainContent_CldFecha_DdlMinutoFin"
                Const SegundoSelect = "ctl00_MainContent_CldFecha_DdlSegundoFin"
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' This is set before every navigation or script that loads a page, so the next
    ''' DocumentCompleted knows which handler the new page is for.
    ''' </summary>
    Private CurrentStep As Steps
    ''' <summary>
    ''' This holds the boundary dates of the issued search, in order. Items 0 and 1 are always the
    ''' window being searched, and the search ends when one boundary is left.
    ''' </summary>
    Private DateList As List(Of Date)
    ''' <summary>
    ''' Each tuple is a day plus a start and end offset in seconds within it, from 0 to 86399
    ''' (00:00:00 to 23:59:59), for the received search.
    ''' </summary>
    Private DateTupleList As List(Of Tuple(Of Date, Integer, Integer))
    ''' <summary>
    ''' Every StartProcess call increments this, including the restarts made from the search catch
    ''' blocks. The fourth call throws.
    ''' </summary>
    Private LoginAttempt As Integer = 0
    Public Property InitialDate As Date
    Public Property EndDate As Date
    ''' <summary>
    ''' When this has items, PerformPage chooses the UUID search. The UUID methods remove items as
    ''' they go, so the list passed in ends up empty.
    ''' </summary>
    Public Property UUIDS As List(Of String)
    ''' <summary>
    ''' When blank, DownloadInvoicesFiles sets it to a Temp folder under the current directory.
    ''' </summary>
    Public Property DownloadPath As String
    Public Property CurrentProcess As Process
    Public Property InitialYear As Integer
    Public Property EndYear As Integer
    ''' <summary>
    ''' CreateTableFiles recreates this empty at the start of each date search, which drops any rows
    ''' from a previous search.
    ''' </summary>
    Public dtFiles As DataTable
    ''' <summary>
    ''' When False, each PDF is deleted once its bytes are stored in the database.
    ''' </summary>
    Public Property IsKeepFiles As Boolean

    ''' <summary>
    ''' Every record that DownloadInvoicesFiles saves with a positive Id is appended here.
    ''' </summary>
    Public Property AcusesDescargados As List(Of CLS_FacturasCancelacion_Info) = New List(Of CLS_FacturasCancelacion_Info)

    Public Sub New()

    End Sub

    Public Sub New(webBrowser As WebBrowser)
        MyBase.New(webBrowser)
    End Sub

    ''' <summary>
    ''' One column per field of a canceled invoice row. The dates are typed Date, Total is Decimal
    ''' and Descargado is Boolean.
    ''' </summary>
    Private Sub CreateTableFiles()
        dtFiles = New DataTable
        dtFiles.Columns.Add("Folio", GetType(String))
        dtFiles.Columns.Add("RFCEmisor", GetType(String))
        dtFiles.Columns.Add("RazonSocialEmisor", GetType(String))
        dtFiles.Columns.Add("RFCReceptor", GetType(String))
        dtFiles.Columns.Add("RazonSocialReceptor", GetType(String))
        dtFiles.Columns.Add("FechaEmision", GetType(Date))
        dtFiles.Columns.Add("FechaCertificacion", GetType(Date))
        dtFiles.Columns.Add("Pac", GetType(String))
        dtFiles.Columns.Add("Total", GetType(Decimal))
        dtFiles.Columns.Add("TipoComprobante", GetType(String))
        dtFiles.Columns.Add("EstatusCancelacion", GetType(String))
        dtFiles.Columns.Add("EstatusCFDI", GetType(String))
        dtFiles.Columns.Add("EstatusProcesoCancelacion", GetType(String))
        dtFiles.Columns.Add("FechaCancelacion", GetType(Date))
        dtFiles.Columns.Add("Descargado", GetType(Boolean))
    End Sub

    ''' <summary>
    ''' Loads the e-signature settings through the business layer on ConnectionString and writes the
    ''' certificate and key files through DownloadCerKey. It throws if either step fails. It then
    ''' navigates to the main page, and every later step runs from DocumentCompleted.
    ''' </summary>
    Public Overrides Sub StartProcess()
        Try
            FielConfig = New CLS_FielTemporal_BAL(ConnectionString).GetFielInfo()
            If FielConfig IsNot Nothing Then
                If Not DownloadCerKey(FielConfig) Then
                    Throw New Exception("No se pudo obtener archivos de la fiel")
                End If
            Else
                Throw New Exception("No se tiene configurado la fiel")
            End If
            ProgressChanged("Redirigiendo a página principal", "")
            ' This is cleared so the IsFinished check after the timed wait reflects only this run.
            CLS_WebBrowser.IsFinished = False
            CurrentStep = Steps.GoToInitialPage
            HideWebBrowser.Navigate(Links.MaingPage)
            ' The counter is checked after Navigate has been issued, so the fourth call starts a
            ' navigation and then throws.
            LoginAttempt += 1
            If LoginAttempt > 3 Then
                Throw New Exception("Se alcanzó el límite de intentos de inicio de sesión")
            End If
            ' When WaitForFinish is set, the call blocks until the page-driven chain ends. With a
            ' positive TimeOut the wait is bounded, and a run that has not finished is reported
            ' through ProcessError. Any ErrorMessage recorded during the chain is then rethrown to
            ' the caller.
            If WaitForFinish Then
                If TimeOut > 0 Then
                    WaitToComplete(TimeOut)
                    If (Not CLS_WebBrowser.IsFinished) Then
                        ProcessError("Tiempo de espera finalizado.")
                    End If
                Else
                    WaitToComplete()
                End If
                If Not String.IsNullOrEmpty(Me.ErrorMessage) Then
                    Throw New Exception(Me.ErrorMessage)
                End If
            End If
        Catch ex As Exception
            ' Each method prefixes its own name to the message, so nested failures read as a path
            ' such as "StartProcess: PerformPage: …".
            Throw New Exception($"StartProcess: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the main page has loaded, and again when the federation redirect page appears.
    ''' Loading the portal base either leads to the login page or, with a live session, to the
    ''' portal itself, which DocumentCompleted routes straight to PerformPage.
    ''' </summary>
    Private Sub GoToInitialPage()
        Try
            CurrentStep = Steps.GoToLoginPage
            HideWebBrowser.Navigate(Links.PortalCFDIBase)
        Catch ex As Exception
            Throw New Exception($"GoToInitialPage: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' The e-signature button marks the login choice page. Without it the process is finished and
    ''' no search is run.
    ''' </summary>
    Private Sub GoToLoginPage()
        Try
            Dim LoginButton As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.InitialPage.FIELButton)
            If LoginButton IsNot Nothing Then
                ProgressChanged("Redirigiendo a inicio de sesión", "")
                CurrentStep = Steps.Login
                ' The jQuery call is wrapped in a named function in the page head so that
                ' InvokeScript can call it. CurrentStep was set to Login just before, so the
                ' credential page it opens is handled by PerformLoginByFiel.
                AppendScript("goToLoginPage", "$(location).attr('href', '/nidp/app/login?id=SATx509Custom&sid=0&option=credential&sid=0')")
                HideWebBrowser.Document.InvokeScript("goToLoginPage")
            Else
                ProcessFinished()
            End If
        Catch ex As Exception
            Throw New Exception($"GoToLoginPage: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' EFirmaLogin from the base class runs first, then PerformPage navigates to the query page. If
    ''' the sign-in did not take, the search methods find no date radio on the loaded page and go
    ''' straight to logout.
    ''' </summary>
    Private Sub PerformLoginByFiel()
        Try
            ProgressChanged("Iniciando por eFirma.", "")
            EFirmaLogin()
            PerformPage()
        Catch ex As Exception
            Throw New Exception($"PerformLoginByFiel: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Picks the query page and step from CurrentProcess and from whether UUIDS has items. Both
    ''' issued branches load the same page, and only the step differs, which is what selects the
    ''' handler in DocumentCompleted.
    ''' </summary>
    Private Sub PerformPage()
        Try
            Select Case CurrentProcess
                Case Process.CanceledInvoicesIssued
                    If UUIDS IsNot Nothing AndAlso UUIDS.Count > 0 Then
                        ProgressChanged("Redirigiendo a UUID", "")
                        CurrentStep = Steps.OnGetUUIDIssued
                        HideWebBrowser.Navigate(Links.FacturasEmitidasPage)
                    Else
                        ProgressChanged("Redirigiendo a Emitidos", "")
                        CurrentStep = Steps.OnGetCanceledInvoicesIssued
                        HideWebBrowser.Navigate(Links.FacturasEmitidasPage)
                    End If
                Case Process.CanceledInvoicesReceived
                    If UUIDS IsNot Nothing AndAlso UUIDS.Count > 0 Then
                        ProgressChanged("Redirigiendo a UUID", "")
                        CurrentStep = Steps.OnGetUUIDReceived
                        HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
                    Else
                        ProgressChanged("Redirigiendo a Recibidos", "")
                        CurrentStep = Steps.OnGetCanceledInvoicesReceived
                        HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
                    End If
            End Select
        Catch ex As Exception
            Throw New Exception($"PerformPage: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Searches issued cancellations window by window. DateList starts as [InitialDate, EndDate]. A
    ''' window longer than 365 days, or one that hits the record limit, is halved by inserting its
    ''' midpoint. A window that completes is downloaded and its first boundary removed. Example:
    ''' 2022-01-01 to 2023-07-01 is 546 days, so 2022-10-01 is inserted, then both 273-day windows
    ''' are searched in turn. Adjacent windows share their boundary instant.
    ''' </summary>
    Private Sub PeformGetCanceledInvoicesIssued()
        Try
            CreateTableFiles()
            Dim RdoFechas As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaEmisionRadioInput)
            ' A missing date radio means the page is not the signed-in query form, so the run goes
            ' to logout and ends.
            If RdoFechas Is Nothing Then
                CurrentStep = Steps.Logout
                HideWebBrowser.Navigate(Links.LogoutPage)
                Return
            End If
            RdoFechas.InvokeMember("Click")
            ' This gives the page time to react to the radio click before the date fields are
            ' filled.
            Wait(3)
            ' The defined function empties the result rows, so rows from the previous window are
            ' not read again after the next search.
            AppendScript("clearTable", "$('#ctl00_MainContent_tblResult tbody tr').each(function(){this.parentNode.removeChild(this);});")
            DateList = New List(Of Date) From {
                InitialDate,
                EndDate
            }
            Do
                ProgressChanged("Obtieniendo acuses", "Verificando rango de fecha")
                ' Only the final boundary is left, so every window has been handled.
                If DateList.Count = 1 Then
                    Exit Do
                End If
                Dim FechaInicial As Date = DateList(0)
                Dim FechaFinal As Date = DateList(1)
                ' Windows longer than 365 days are split before any search is submitted.
                If FechaFinal.Subtract(FechaInicial).TotalDays > 365 Then
                    AddRangeDate()
                Else
                    ' The date goes in as dd/MM/yyyy text. The null-conditional skips it if the
                    ' input is absent.
                    HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.FechaInput)?.SetAttribute("value", FechaInicial.ToString("dd/MM/yyyy"))
                    ' The nested checks select the option whose text equals the two-digit hour,
                    ' for example 9 becomes "09". When no option matches, the select keeps its
                    ' current value. The minute and second selects below follow the same pattern.
                    Dim HoraInicialElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.HoraSelect)
                    If HoraInicialElement Is Nothing Then
                    Else
                        Dim HoraInicialChildren = HoraInicialElement.Children
                        If HoraInicialChildren Is Nothing Then
                        Else
                            Dim HoraInicialItems = HoraInicialChildren.Cast(Of HtmlElement)()
                            If HoraInicialItems Is Nothing Then
                            Else
                                Dim HoraInicialList = HoraInicialItems.ToList()
                                If HoraInicialList Is Nothing Then
                                Else
                                    Dim HoraInicialOption = HoraInicialList.Find(Function(o) o.OuterText.Trim() = FechaInicial.Hour.ToString("D2"))
                                    If HoraInicialOption Is Nothing Then
                                    Else
                                        HoraInicialOption.SetAttribute("selected", "true")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Dim MinutoInicialElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.MinutoSelect)
                    If MinutoInicialElement Is Nothing Then
                    Else
                        Dim MinutoInicialChildren = MinutoInicialElement.Children
                        If MinutoInicialChildren Is Nothing Then
                        Else
                            Dim MinutoInicialItems = MinutoInicialChildren.Cast(Of HtmlElement)()
                            If MinutoInicialItems Is Nothing Then
                            Else
                                Dim MinutoInicialList = MinutoInicialItems.ToList()
                                If MinutoInicialList Is Nothing Then
                                Else
                                    Dim MinutoInicialOption = MinutoInicialList.Find(Function(o) o.OuterText.Trim() = FechaInicial.Minute.ToString("D2"))
                                    If MinutoInicialOption Is Nothing Then
                                    Else
                                        MinutoInicialOption.SetAttribute("selected", "true")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Dim SegundoInicialElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.SegundoSelect)
                    If SegundoInicialElement Is Nothing Then
                    Else
                        Dim SegundoInicialChildren = SegundoInicialElement.Children
                        If SegundoInicialChildren Is Nothing Then
                        Else
                            Dim SegundoInicialItems = SegundoInicialChildren.Cast(Of HtmlElement)()
                            If SegundoInicialItems Is Nothing Then
                            Else
                                Dim SegundoInicialList = SegundoInicialItems.ToList()
                                If SegundoInicialList Is Nothing Then
                                Else
                                    Dim SegundoInicialOption = SegundoInicialList.Find(Function(o) o.OuterText.Trim() = FechaInicial.Second.ToString("D2"))
                                    If SegundoInicialOption Is Nothing Then
                                    Else
                                        SegundoInicialOption.SetAttribute("selected", "true")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The end boundary is filled in the same way, with the same dd/MM/yyyy text
                    ' and two-digit time matching.
                    HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.FechaInput)?.SetAttribute("value", FechaFinal.ToString("dd/MM/yyyy"))
                    Dim HoraFinalElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.HoraSelect)
                    If HoraFinalElement Is Nothing Then
                    Else
                        Dim HoraFinalChildren = HoraFinalElement.Children
                        If HoraFinalChildren Is Nothing Then
                        Else
                            Dim HoraFinalItems = HoraFinalChildren.Cast(Of HtmlElement)()
                            If HoraFinalItems Is Nothing Then
                            Else
                                Dim HoraFinalList = HoraFinalItems.ToList()
                                If HoraFinalList Is Nothing Then
                                Else
                                    Dim HoraFinalOption = HoraFinalList.Find(Function(o) o.OuterText.Trim() = FechaFinal.Hour.ToString("D2"))
                                    If HoraFinalOption Is Nothing Then
                                    Else
                                        HoraFinalOption.SetAttribute("selected", "true")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Dim MinutoFinalElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.MinutoSelect)
                    If MinutoFinalElement Is Nothing Then
                    Else
                        Dim MinutoFinalChildren = MinutoFinalElement.Children
                        If MinutoFinalChildren Is Nothing Then
                        Else
                            Dim MinutoFinalItems = MinutoFinalChildren.Cast(Of HtmlElement)()
                            If MinutoFinalItems Is Nothing Then
                            Else
                                Dim MinutoFinalList = MinutoFinalItems.ToList()
                                If MinutoFinalList Is Nothing Then
                                Else
                                    Dim MinutoFinalOption = MinutoFinalList.Find(Function(o) o.OuterText.Trim() = FechaFinal.Minute.ToString("D2"))
                                    If MinutoFinalOption Is Nothing Then
                                    Else
                                        MinutoFinalOption.SetAttribute("selected", "true")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    Dim SegundoFinalElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.SegundoSelect)
                    If SegundoFinalElement Is Nothing Then
                    Else
                        Dim SegundoFinalChildren = SegundoFinalElement.Children
                        If SegundoFinalChildren Is Nothing Then
                        Else
                            Dim SegundoFinalItems = SegundoFinalChildren.Cast(Of HtmlElement)()
                            If SegundoFinalItems Is Nothing Then
                            Else
                                Dim SegundoFinalList = SegundoFinalItems.ToList()
                                If SegundoFinalList Is Nothing Then
                                Else
                                    Dim SegundoFinalOption = SegundoFinalList.Find(Function(o) o.OuterText.Trim() = FechaFinal.Second.ToString("D2"))
                                    If SegundoFinalOption Is Nothing Then
                                    Else
                                        SegundoFinalOption.SetAttribute("selected", "true")
                                    End If
                                End If
                            End If
                        End If
                    End If
                    ' The status filter is chosen by position, the option at index 1, not by its
                    ' text.
                    HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.EstatusComprobanteSelect)?.Children?.Item(1)?.SetAttribute("selected", "true")
                    ' Old rows are cleared just before the search, so the table read afterwards
                    ' holds only this window's results.
                    HideWebBrowser.Document.InvokeScript("clearTable")
                    Wait(1)
                    HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.BuscarButton)?.InvokeMember("Click")
                    ' The tbody is read right after the click, and WaitForLoad is given a limit of
                    ' 20 to let the results appear. The fixed two-second wait that follows lets
                    ' the limit panel render.
                    Dim Tbody As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    WaitForLoad(Tbody, 20)
                    Wait(2)
                    ' Any text in the limit panel means the portal capped the results. Nothing is
                    ' downloaded; the window is halved and the loop retries its first half.
                    ' Example: 2023-01-01 to 2023-03-01 (59 days) gets 2023-01-30 12:00 inserted.
                    Dim Limit As String = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.LimitLabel)?.InnerText?.Trim()
                    If Not String.IsNullOrEmpty(Limit) Then
                        ProgressChanged("Obtieniendo acuses", "Cambiando rango de fecha")
                        AddRangeDate()
                    Else
                        DownloadInvoicesFiles()
                        ' Removing the first boundary makes the old window end the start of the
                        ' next one.
                        DateList.RemoveAt(0)
                    End If
                End If
            Loop
            ' The logout page load reaches DocumentCompleted with the Logout step, which calls
            ' ProcessFinished.
            CurrentStep = Steps.Logout
            HideWebBrowser.Navigate(Links.LogoutPage)
        Catch ex As Exception
            ' If the browser has left the query page, for example because the session dropped, the
            ' whole run restarts through StartProcess, and that counts toward the login limit.
            ' DateList is rebuilt on restart. Already-saved UUIDs are skipped later because their
            ' final receipt is on record. Otherwise the error is rethrown.
            If Not HideWebBrowser.Url.AbsoluteUri = CStr(IIf(CurrentStep = Steps.OnGetCanceledInvoicesIssued, Links.FacturasEmitidasPage, Links.FacturasRecibidasPage)) Then
                StartProcess()
            Else
                Throw New Exception($"PeformGetCanceledInvoicesIssued: {ex.Message}")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Searches received cancellations one day at a time. GetDateRange gives one tuple per day
    ''' covering the whole day, and each day is set through the year, month and day selects plus
    ''' start and end times. A day that hits the limit is split into two second ranges by
    ''' AddTupleRangeDate. Completed tuples are downloaded and removed until the list is empty.
    ''' </summary>
    Private Sub PerformGetCanceledInvoicesReceived()
        Try
            CreateTableFiles()
            Dim RdoFechas As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.FechaEmisionRadioInput)
            If RdoFechas Is Nothing Then
                CurrentStep = Steps.Logout
                HideWebBrowser.Navigate(Links.LogoutPage)
                Return
            End If
            RdoFechas.InvokeMember("Click")
            Wait(3)
            GetDateRange()
            AppendScript("clearTable", "$('#ctl00_MainContent_tblResult tbody tr').each(function(){this.parentNode.removeChild(this);});")
            Do
                ProgressChanged("Obtieniendo acuses", "Verificando rango de fecha")
                ' The list is empty once every day and split range has been searched, or when
                ' InitialDate is not before EndDate.
                If DateTupleList.Count = 0 Then
                    Exit Do
                End If
                Dim FechaTmp As Date = DateTupleList(0).Item1
                Dim AnioElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.AnioSelect)
                If AnioElement Is Nothing Then
                Else
                    Dim AnioChildren = AnioElement.Children
                    If AnioChildren Is Nothing Then
                    Else
                        Dim AnioItems = AnioChildren.Cast(Of HtmlElement)()
                        If AnioItems Is Nothing Then
                        Else
                            Dim AnioList = AnioItems.ToList()
                            If AnioList Is Nothing Then
                            Else
                                ' The year option is matched as a plain number and the month as
                                ' two digits, for example May becomes "05".
                                Dim AnioOption = AnioList.Find(Function(o) o.OuterText.Trim() = FechaTmp.Year.ToString())
                                If AnioOption Is Nothing Then
                                Else
                                    AnioOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                Dim MesElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.MesSelect)
                If MesElement Is Nothing Then
                Else
                    Dim MesChildren = MesElement.Children
                    If MesChildren Is Nothing Then
                    Else
                        Dim MesItems = MesChildren.Cast(Of HtmlElement)()
                        If MesItems Is Nothing Then
                        Else
                            Dim MesList = MesItems.ToList()
                            If MesList Is Nothing Then
                            Else
                                Dim MesOption = MesList.Find(Function(o) o.OuterText.Trim() = FechaTmp.Month.ToString("D2"))
                                If MesOption Is Nothing Then
                                Else
                                    MesOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                ' This fires the day select's change handler and waits. The element is then looked
                ' up again, so the search uses the options present after the page has reacted to
                ' the new year and month.
                HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.DiaSelect)?.RaiseEvent("onchange")
                Wait(2)
                Dim DiaElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.DiaSelect)
                If DiaElement Is Nothing Then
                Else
                    Dim DiaChildren = DiaElement.Children
                    If DiaChildren Is Nothing Then
                    Else
                        Dim DiaItems = DiaChildren.Cast(Of HtmlElement)()
                        If DiaItems Is Nothing Then
                        Else
                            Dim DiaList = DiaItems.ToList()
                            If DiaList Is Nothing Then
                            Else
                                ' Day options are matched on InnerHtml rather than OuterText,
                                ' again as two digits.
                                Dim DiaOption = DiaList.Find(Function(o) o.InnerHtml.Trim() = FechaTmp.Day.ToString("D2"))
                                If DiaOption Is Nothing Then
                                Else
                                    DiaOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                ' The start time is the day plus the tuple's start offset. For (2023-05-10, 0,
                ' 43199) it is 00:00:00 and the end is 11:59:59. Item1 keeps any time of day that
                ' InitialDate carried, and the seconds are added on top of it.
                Dim FechaHoraInicial As Date = FechaTmp.AddSeconds(DateTupleList(0).Item2)
                Dim HoraInicialElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.HoraSelect)
                If HoraInicialElement Is Nothing Then
                Else
                    Dim HoraInicialChildren = HoraInicialElement.Children
                    If HoraInicialChildren Is Nothing Then
                    Else
                        Dim HoraInicialItems = HoraInicialChildren.Cast(Of HtmlElement)()
                        If HoraInicialItems Is Nothing Then
                        Else
                            Dim HoraInicialList = HoraInicialItems.ToList()
                            If HoraInicialList Is Nothing Then
                            Else
                                Dim HoraInicialOption = HoraInicialList.Find(Function(o) o.OuterText.Trim() = FechaHoraInicial.Hour.ToString("D2"))
                                If HoraInicialOption Is Nothing Then
                                Else
                                    HoraInicialOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                Dim MinutoInicialElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.MinutoSelect)
                If MinutoInicialElement Is Nothing Then
                Else
                    Dim MinutoInicialChildren = MinutoInicialElement.Children
                    If MinutoInicialChildren Is Nothing Then
                    Else
                        Dim MinutoInicialItems = MinutoInicialChildren.Cast(Of HtmlElement)()
                        If MinutoInicialItems Is Nothing Then
                        Else
                            Dim MinutoInicialList = MinutoInicialItems.ToList()
                            If MinutoInicialList Is Nothing Then
                            Else
                                Dim MinutoInicialOption = MinutoInicialList.Find(Function(o) o.OuterText.Trim() = FechaHoraInicial.Minute.ToString("D2"))
                                If MinutoInicialOption Is Nothing Then
                                Else
                                    MinutoInicialOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                Dim SegundoInicialElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.SegundoSelect)
                If SegundoInicialElement Is Nothing Then
                Else
                    Dim SegundoInicialChildren = SegundoInicialElement.Children
                    If SegundoInicialChildren Is Nothing Then
                    Else
                        Dim SegundoInicialItems = SegundoInicialChildren.Cast(Of HtmlElement)()
                        If SegundoInicialItems Is Nothing Then
                        Else
                            Dim SegundoInicialList = SegundoInicialItems.ToList()
                            If SegundoInicialList Is Nothing Then
                            Else
                                Dim SegundoInicialOption = SegundoInicialList.Find(Function(o) o.OuterText.Trim() = FechaHoraInicial.Second.ToString("D2"))
                                If SegundoInicialOption Is Nothing Then
                                Else
                                    SegundoInicialOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                ' The end time comes from Item3 the same way. Only its hour, minute and second are
                ' used, because the day was already set above.
                Dim FechaHoraFinal As Date = FechaTmp.AddSeconds(DateTupleList(0).Item3)
                Dim HoraFinalElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.HoraSelect)
                If HoraFinalElement Is Nothing Then
                Else
                    Dim HoraFinalChildren = HoraFinalElement.Children
                    If HoraFinalChildren Is Nothing Then
                    Else
                        Dim HoraFinalItems = HoraFinalChildren.Cast(Of HtmlElement)()
                        If HoraFinalItems Is Nothing Then
                        Else
                            Dim HoraFinalList = HoraFinalItems.ToList()
                            If HoraFinalList Is Nothing Then
                            Else
                                Dim HoraFinalOption = HoraFinalList.Find(Function(o) o.OuterText.Trim() = FechaHoraFinal.Hour.ToString("D2"))
                                If HoraFinalOption Is Nothing Then
                                Else
                                    HoraFinalOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                Dim MinutoFinalElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.MinutoSelect)
                If MinutoFinalElement Is Nothing Then
                Else
                    Dim MinutoFinalChildren = MinutoFinalElement.Children
                    If MinutoFinalChildren Is Nothing Then
                    Else
                        Dim MinutoFinalItems = MinutoFinalChildren.Cast(Of HtmlElement)()
                        If MinutoFinalItems Is Nothing Then
                        Else
                            Dim MinutoFinalList = MinutoFinalItems.ToList()
                            If MinutoFinalList Is Nothing Then
                            Else
                                Dim MinutoFinalOption = MinutoFinalList.Find(Function(o) o.OuterText.Trim() = FechaHoraFinal.Minute.ToString("D2"))
                                If MinutoFinalOption Is Nothing Then
                                Else
                                    MinutoFinalOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                Dim SegundoFinalElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.SegundoSelect)
                If SegundoFinalElement Is Nothing Then
                Else
                    Dim SegundoFinalChildren = SegundoFinalElement.Children
                    If SegundoFinalChildren Is Nothing Then
                    Else
                        Dim SegundoFinalItems = SegundoFinalChildren.Cast(Of HtmlElement)()
                        If SegundoFinalItems Is Nothing Then
                        Else
                            Dim SegundoFinalList = SegundoFinalItems.ToList()
                            If SegundoFinalList Is Nothing Then
                            Else
                                Dim SegundoFinalOption = SegundoFinalList.Find(Function(o) o.OuterText.Trim() = FechaHoraFinal.Second.ToString("D2"))
                                If SegundoFinalOption Is Nothing Then
                                Else
                                    SegundoFinalOption.SetAttribute("selected", "true")
                                End If
                            End If
                        End If
                    End If
                End If
                ' As on the issued page, the status filter is chosen by its position in the list.
                HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.EstatusComprobanteSelect)?.Children?.Item(1)?.SetAttribute("selected", "true")
                HideWebBrowser.Document.InvokeScript("clearTable")
                Wait(1)
                ' Unlike the issued search, there is no null-conditional here, so a missing button
                ' throws and lands in the catch below.
                HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.BuscarButton).InvokeMember("Click")
                Dim Tbody As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                WaitForLoad(Tbody, 10)
                Wait(2)
                ' This reads the FacturasEmitidas id, which holds the same string as
                ' FacturasRecibidas.LimitLabel.
                Dim Limite As String = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.LimitLabel)?.InnerText?.Trim()
                If Not String.IsNullOrEmpty(Limite) Then
                    ProgressChanged("Obtieniendo acuses", "Cambiando rango de fecha")
                    ' A capped day is halved by seconds and the first half is retried. Example:
                    ' (d, 0, 86399) becomes (d, 0, 43200) and (d, 43200, 86399).
                    AddTupleRangeDate()
                Else
                    DownloadInvoicesFiles()
                    DateTupleList.RemoveAt(0)
                End If
            Loop
            CurrentStep = Steps.Logout
            HideWebBrowser.Navigate(Links.LogoutPage)
        Catch ex As Exception
            ' The same restart rule as the issued search. The IIf compares against the received
            ' page for every step except OnGetCanceledInvoicesIssued.
            If Not HideWebBrowser.Url.AbsoluteUri = CStr(IIf(CurrentStep = Steps.OnGetCanceledInvoicesIssued, Links.FacturasEmitidasPage, Links.FacturasRecibidasPage)) Then
                StartProcess()
            Else
                Throw New Exception($"PerformGetCanceledInvoicesReceived: {ex.Message}")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the midpoint of the current window at index 1, so the next pass searches only the
    ''' first half. Repeated calls keep halving until the window fits. An odd number of seconds
    ''' leaves a fractional half, which AddSeconds accepts.
    ''' </summary>
    Private Sub AddRangeDate()
        Try
            Dim FechaInicial As Date = DateList(0)
            Dim FechaFinal As Date = DateList(1)
            Dim Difference As TimeSpan = FechaFinal.Subtract(FechaInicial)
            Dim Mid As Date = FechaInicial.AddSeconds(Difference.TotalSeconds / 2)
            DateList.Insert(1, Mid)
        Catch ex As Exception
            Throw New Exception($"AddRangeDate: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the first tuple with its first half and inserts the second half right after it, so
    ''' the remaining tuples keep their order. CInt rounds halves to even: 86399/2 = 43199.5 becomes
    ''' 43200, and (86399-43200)/2 = 21599.5 becomes 21600, giving (d, 43200, 64800) and (d, 64800,
    ''' 86399). The shared boundary second belongs to both halves.
    ''' </summary>
    Private Sub AddTupleRangeDate()
        Try
            Dim TupleActual As Tuple(Of Date, Integer, Integer) = DateTupleList(0)
            Dim Fecha As Date = TupleActual.Item1
            If TupleActual.Item2 = 0 Then
                Dim Mid As Integer = CInt(TupleActual.Item3 / 2)
                Dim Ultimo As Integer = TupleActual.Item3
                DateTupleList(0) = Tuple.Create(Fecha, 0, Mid)
                DateTupleList.Insert(1, Tuple.Create(Fecha, Mid, Ultimo))
            Else
                Dim Mid As Integer = CInt((TupleActual.Item3 - TupleActual.Item2) / 2)
                Dim Primero As Integer = TupleActual.Item2
                Dim Ultimo As Integer = TupleActual.Item3
                DateTupleList(0) = Tuple.Create(Fecha, Primero, Primero + Mid)
                DateTupleList.Insert(1, Tuple.Create(Fecha, Primero + Mid, Ultimo))
            End If
        Catch ex As Exception
            Throw New Exception($"AddTupleRangeDate: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Adds one full-day tuple per day while the running date is before EndDate. Example:
    ''' InitialDate 2023-05-01 and EndDate 2023-05-03, both at midnight, give tuples for May 1 and
    ''' May 2 only.
    ''' </summary>
    Private Sub GetDateRange()
        Try
            Dim FechaTmp As Date = InitialDate
            DateTupleList = New List(Of Tuple(Of Date, Integer, Integer))
            Do While FechaTmp < EndDate
                DateTupleList.Add(Tuple.Create(FechaTmp, 0, 86399))
                FechaTmp = FechaTmp.AddDays(1)
            Loop
        Catch ex As Exception
            Throw New Exception($"GetDateRange: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Processes whatever rows the results table holds right now. For each UUID it downloads the
    ''' final-status and request receipts, creates or updates the cancellation record, saves it, and
    ''' attaches the PDFs. Both the date searches and the UUID searches call it after a search has
    ''' loaded.
    ''' </summary>
    Private Sub DownloadInvoicesFiles()
        Try
            If AcusesDescargados Is Nothing Then
                AcusesDescargados = New List(Of CLS_FacturasCancelacion_Info)
            End If
            ' The list is not cleared here, so after a run it holds the rows saved by every
            ' results page and UUID searched.
            Dim Tbody As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
            ' An absent or empty table means the search found nothing, so nothing is saved.
            If Tbody Is Nothing OrElse Tbody.Children.Count <= 0 Then
                Return
            End If
            If String.IsNullOrWhiteSpace(DownloadPath) Then
                DownloadPath = $"{Environment.CurrentDirectory}\\Temp"
            End If
            ' Saved in the project this run was created for, as the FIEL was read.
            Dim CancelacionBAL As New CLS_FacturasCancelacion_BAL() With {.ConnectionString = ConnectionString}
            ' The motive table is loaded once per call and used to turn the portal's motive text
            ' into its key.
            Dim CancellationMotives As DataTable = New CLS_CFDIMotivoCancelacionBAL().GetSimpleHelpTable()
            For i = 0 To Tbody.Children.Count - 1
                ' A row whose first cell reads "Acciones" is the header row inside tbody and is
                ' skipped. The UUID is read from the second cell.
                If Tbody.Children(i)?.Children(0)?.InnerText?.Trim() <> "Acciones" Then
                    Dim UUID As String = Tbody.Children(i)?.Children(1)?.InnerText?.Trim()
                    Dim Cancelacion As CLS_FacturasCancelacion_Info = CancelacionBAL.GetCancelacionInfo(UUID)
                    ' A UUID whose final receipt is already on record is skipped entirely, so
                    ' repeated or restarted runs do not fetch it again.
                    If Cancelacion IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(Cancelacion.AcuseCancelacionFinal) Then
                        Continue For
                    End If
                    ProgressChanged("Obtieniendo acuses", $"Descargando acuses de {UUID}")
                    ' PDF names are keyed by UUID, and a file already on disk is not downloaded
                    ' again.
                    Dim AcuseEstatusFinalFilePath As String = $"{DownloadPath}\\AcuseEstatusFinal_{UUID}.pdf"
                    If Not File.Exists(AcuseEstatusFinalFilePath) Then
                        ' The receipt links sit deep inside a nested table in the first cell.
                        ' Child 1 holds the final-status link and child 2 the request link.
                        Dim AcuseEstatusFinalLink As String = Tbody.Children(i)?.Children(0)?.Children(0)?.Children(0)?.Children(0)?.Children(0)?.Children(1)?.InnerHtml?.Trim()
                        If Not String.IsNullOrEmpty(AcuseEstatusFinalLink) AndAlso Not AcuseEstatusFinalLink = "&nbsp;" Then
                            AcuseEstatusFinalLink = Tbody.Children(i)?.Children(0)?.Children(0)?.Children(0)?.Children(0)?.Children(0)?.Children(1)?.Children(0)?.OuterHtml?.Trim()
                            ' The regex takes the first single-quoted token with no spaces from
                            ' the link's markup, and that token is appended to the portal base
                            ' URL. A cell holding only "&nbsp;" has no receipt, so nothing is
                            ' downloaded for it.
                            Dim AcuseEstatusFinalLinkParsed As String = $"{Links.PortalCFDIBase}{Regex.Match(AcuseEstatusFinalLink, "'([^' ]+)'").Groups(1).Value}"
                            DownloadFile(AcuseEstatusFinalFilePath, AcuseEstatusFinalLinkParsed)
                        End If
                    End If
                    ' The request receipt follows the same steps as the final-status one: check
                    ' the file, read the cell, skip "&nbsp;", extract the token and download.
                    Dim AcuseCancelacion As String = $"{DownloadPath}\\AcuseSolicitudCancelacion_{UUID}.pdf"
                    If Not File.Exists(AcuseCancelacion) Then
                        Dim AcuseSolicitudCancelacionlink As String = Tbody.Children(i)?.Children(0)?.Children(0)?.Children(0)?.Children(0)?.Children(0)?.Children(2)?.InnerHtml.Trim()
                        If Not String.IsNullOrEmpty(AcuseSolicitudCancelacionlink) AndAlso Not AcuseSolicitudCancelacionlink = "&nbsp;" Then
                            AcuseSolicitudCancelacionlink = Tbody.Children(i)?.Children(0)?.Children(0)?.Children(0)?.Children(0)?.Children(0)?.Children(2)?.Children(0)?.OuterHtml?.Trim()
                            Dim AcuseSolicitudCancelacionlinkParsed As String = $"{Links.PortalCFDIBase}{Regex.Match(AcuseSolicitudCancelacionlink, "'([^' ]+)'").Groups(1).Value}"
                            DownloadFile(AcuseCancelacion, AcuseSolicitudCancelacionlinkParsed)
                        End If
                    End If
                    ' A new record is built from the row's cells by position: 2 emitter, 4 and 5
                    ' receiver, 6 issue date, 10 type, 13 motive text, 14 cancellation date.
                    ' Columns 15 and 16 are read only when the row is long enough.
                    If Cancelacion Is Nothing Then
                        ' Tipo follows the page the row came from, so UUIDs that fall through from
                        ' the issued search to the received page are recorded as Recibidas.
                        Cancelacion = New CLS_FacturasCancelacion_Info With {
                            .Tipo = IIf(CurrentStep = Steps.OnGetCanceledInvoicesIssued OrElse CurrentStep = Steps.OnGetUUIDIssued, CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitidas, CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibidas),
                            .UUID = UUID,
                            .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado,
                            .RFCReceptor = Tbody.Children(i)?.Children(4)?.InnerText,
                            .RFCEmisor = Tbody.Children(i)?.Children(2)?.InnerText,
                            .FechaEmision = Convert.ToDateTime(Tbody.Children(i)?.Children(6)?.InnerText),
                            .FechaCancelacion = Convert.ToDateTime(Tbody.Children(i)?.Children(14)?.InnerText),
                            .Estatus = "Cancelado",
                            .EmisorRazonSocial = Tbody.Children(i)?.Children(2)?.InnerText,
                            .ReceptorRazonSocial = Tbody.Children(i)?.Children(5)?.InnerText,
                            .TipoComprobante = Tbody.Children(i)?.Children(10)?.InnerText,
                            .UsuarioEstatus = [GLOBAL].gUsuario.Iniciales,
                            .MotivoCancelacion = Tbody.Children(i)?.Children(13)?.InnerText
                        }
                        If Tbody.Children(i)?.Children.Count > 15 Then
                            Cancelacion.MotivoSAT = GetMotiveKeyFromDescription(Tbody.Children(i)?.Children(15)?.InnerText, CancellationMotives)
                        End If
                        If Tbody.Children(i)?.Children.Count > 16 Then
                            Cancelacion.FolioSustitucion = Tbody.Children(i)?.Children(16)?.InnerText
                        End If
                        ' The dollar sign is stripped and Convert.ToDecimal parses the rest with
                        ' the current culture. For example "$1,234.50" gives 1234.50 where the
                        ' comma is the group separator.
                        Cancelacion.Total = Convert.ToDecimal(Tbody.Children(i)?.Children(9)?.InnerText?.Replace("$", ""))
                    Else
                        ' For a record that already exists, only a blank SAT motive or
                        ' substitution folio is filled in, and the other stored fields are kept.
                        If String.IsNullOrEmpty(Cancelacion.MotivoSAT) Then
                            If Tbody.Children(i)?.Children.Count > 15 Then
                                Cancelacion.MotivoSAT = GetMotiveKeyFromDescription(Tbody.Children(i)?.Children(15)?.InnerText, CancellationMotives)
                            End If
                        End If
                        If String.IsNullOrEmpty(Cancelacion.FolioSustitucion) Then
                            If Tbody.Children(i)?.Children.Count > 16 Then
                                Cancelacion.FolioSustitucion = Tbody.Children(i)?.Children(16)?.InnerText
                            End If
                        End If
                    End If
                    ' A name is stored only for a file that is on disk now. Because DownloadFile
                    ' writes nothing for short responses, that field stays empty and a later run
                    ' tries the UUID again.
                    Cancelacion.AcuseCancelacionSolicitud = IIf(File.Exists(AcuseCancelacion), $"AcuseSolicitudCancelacion_{UUID}.pdf", String.Empty)
                    Cancelacion.AcuseCancelacionFinal = IIf(File.Exists(AcuseEstatusFinalFilePath), $"AcuseEstatusFinal_{UUID}.pdf", String.Empty)
                    ' An Id of 0 marks a new record, and Save returns the new key. An existing
                    ' record is saved in place.
                    If Cancelacion.Id = 0 Then
                        Cancelacion.Id = CancelacionBAL.Save(Cancelacion)
                    Else
                        CancelacionBAL.Save(Cancelacion)
                    End If
                    ' Only a record with a positive Id is added to AcusesDescargados and gets its
                    ' files attached.
                    If Cancelacion.Id > 0 Then
                        AcusesDescargados.Add(Cancelacion)
                        If File.Exists(AcuseCancelacion) Then
                            ' The PDF bytes go into the database under the named field. The disk
                            ' copy is then deleted, or kept when IsKeepFiles is set.
                            CancelacionBAL.SaveFile(Cancelacion.Id, $"AcuseSolicitudCancelacion_{UUID}.pdf", "AcuseCancelacionSolicitud", File.ReadAllBytes(AcuseCancelacion))
                            If Not IsKeepFiles Then
                                File.Delete(AcuseCancelacion)
                            Else
                                ' With IsKeepFiles, the request receipt is passed to
                                ' CLS_FileAccess.MoveToDirectory with DownloadPath, while the
                                ' final receipt is simply left where it is.
                                CLS_FileAccess.MoveToDirectory(AcuseCancelacion, DownloadPath)
                            End If
                        End If
                        If File.Exists(AcuseEstatusFinalFilePath) Then
                            CancelacionBAL.SaveFile(Cancelacion.Id, $"AcuseEstatusFinal_{UUID}.pdf", "AcuseCancelacionFinal", File.ReadAllBytes(AcuseEstatusFinalFilePath))
                            If Not IsKeepFiles Then
                                File.Delete(AcuseEstatusFinalFilePath)
                            End If
                        End If
                    End If


                End If
            Next
        Catch ex As Exception
            Throw New Exception($"DownloadInvoicesFiles: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Wraps scriptCode in a JavaScript function named scriptName and appends it to the head, so
    ''' that Document.InvokeScript can call it by name. Each call adds a new script element, and the
    ''' most recent definition of a name is the one that runs.
    ''' </summary>
    Private Sub AppendScript(scriptName As String, scriptCode As String)
        Try
            Dim oHead As HtmlElement = HideWebBrowser.Document.GetElementsByTagName("head")(0)
            Dim OScript As HtmlElement = HideWebBrowser.Document.CreateElement("script")
            ' HtmlElement has no setter for script text, so the text is set through the MSHTML
            ' script element interface.
            CType(OScript.DomElement, mshtml.IHTMLScriptElement).text =
                "function " & scriptName & "() { " & scriptCode & " }"
            oHead.AppendChild(OScript)
        Catch ex As Exception
            Throw New Exception($"CreateScript: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the browser's cookies for the current page into the request, so the download runs in
    ''' the signed-in session. A response of 5000 bytes or fewer is not written, so File.Exists
    ''' stays false for it.
    ''' </summary>
    Private Sub DownloadFile(fileName As String, url As String)
        Try
            Using WClient As New WebClient
                WClient.Headers.Add(HttpRequestHeader.Cookie, CLS_WebUtils.GetCookie(HideWebBrowser.Document.Url.ToString))
                Dim FileData As Byte() = WClient.DownloadData(url)
                If FileData IsNot Nothing AndAlso FileData.Length > 5000 Then
                    CLS_FileAccess.WriteFile(fileName, FileData)
                End If
            End Using
        Catch ex As Exception
            Throw New Exception($"DownloadFile: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Every page load passes through here. Loads that are incomplete, or whose path differs from
    ''' the browser's current URL, are ignored; frames raise their own events. Per-step URL checks
    ''' then drop pages that do not belong to the current step before dispatching. Errors go to
    ''' ProcessError rather than out of the event.
    ''' </summary>
    Protected Overrides Sub SATWebBrowser_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        Try
            If HideWebBrowser.Document Is Nothing Then
                Return
            End If
            If HideWebBrowser.ReadyState <> WebBrowserReadyState.Complete OrElse Not e.Url.AbsolutePath = TryCast(sender, WebBrowser).Url.AbsolutePath Then
                Return
            End If
            ' While waiting for the main page, loads of any other address are ignored.
            If CurrentStep = Steps.GoToInitialPage And Not e.Url.AbsoluteUri.Contains(Links.MaingPage) Then
                Return
            End If
            ' The federation page seen while heading to the login step means the portal bounced
            ' back, so the portal base is requested again.
            If CurrentStep = Steps.GoToLoginPage And e.Url.AbsoluteUri.Contains("https://cfdiau.sat.gob.mx/nidp/wsfed_portalCFDI.jsp") Then
                GoToInitialPage()
                Return
            End If
            ' Reaching the portal base while the login step is expected means a session is already
            ' active, so login is skipped and the search page is opened.
            If CurrentStep = Steps.GoToLoginPage And e.Url.AbsoluteUri.Contains(Links.PortalCFDIBase) Then
                PerformPage()
                Return
            End If
            If CurrentStep = Steps.Login And Not e.Url.AbsoluteUri.Contains(Links.LoginPageBase) Then
                Return
            End If
            ' The two date-search steps run only on their own query page. The UUID steps have no
            ' URL check here.
            If CurrentStep = Steps.OnGetCanceledInvoicesIssued And Not e.Url.AbsoluteUri.Contains(Links.FacturasEmitidasPage) Then
                Return
            End If
            If CurrentStep = Steps.OnGetCanceledInvoicesReceived And Not e.Url.AbsoluteUri.Contains(Links.FacturasRecibidasPage) Then
                Return
            End If
            Select Case CurrentStep
                Case Steps.GoToInitialPage
                    GoToInitialPage()
                Case Steps.GoToLoginPage
                    GoToLoginPage()
                Case Steps.Login
                    PerformLoginByFiel()
                Case Steps.OnGetCanceledInvoicesIssued
                    PeformGetCanceledInvoicesIssued()
                Case Steps.OnGetCanceledInvoicesReceived
                    PerformGetCanceledInvoicesReceived()
                Case Steps.OnGetUUIDIssued
                    PerformGetCanceledUUIDIssued()
                Case Steps.OnGetUUIDReceived
                    PerformGetCanceledUUIDReceived()
                ' The logout page has loaded, so the run is marked finished.
                Case Steps.Logout
                    ProgressChanged("Cerrando sesión", "")
                    ProcessFinished()
            End Select
        Catch ex As Exception
            ProcessError($"SATWebBrowser_DocumentCompleted: {ex.Message}")
        End Try
    End Sub


    ''' <summary>
    ''' Searches each UUID on the issued page. A result table with exactly two rows, the header plus
    ''' one match, is downloaded. Any other count puts the UUID in a pending list, and pending UUIDs
    ''' then become UUIDS and are searched on the received page. Empty entries are dropped.
    ''' </summary>
    Private Sub PerformGetCanceledUUIDIssued()
        Try
            Dim UUIDPending As New List(Of String)
            Do
                If UUIDS.Count = 0 Then
                    Exit Do
                End If
                Dim UUID As String = UUIDS(0)
                If String.IsNullOrEmpty(UUID) Then
                    UUIDS.RemoveAt(0)
                    Continue Do
                End If
                ProgressChanged("Obtieniendo acuses", $"Verificando UUID: {UUID}")
                ' WaitForLoad is given the UUID radio's id and a limit of 30 before the form is
                ' used.
                WaitForLoad(Controls.FacturasEmitidas.UUIDRadioInput, 30)
                HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.UUIDRadioInput)?.InvokeMember("Click")
                HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.UUIDTextInput)?.SetAttribute("value", UUID)
                HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.BuscarButton)?.InvokeMember("Click")
                Wait(5)
                Dim Tbody As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                Wait(3)
                ' If the table was not found after the first waits, it is looked up once more
                ' before WaitForLoad.
                If Tbody Is Nothing Then
                    Tbody = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                End If
                WaitForLoad(Tbody, 20)
                ' Two rows means the header plus one match, and DownloadInvoicesFiles skips the
                ' header.
                If Tbody.Children.Count = 2 Then
                    DownloadInvoicesFiles()
                    UUIDS.RemoveAt(0)
                Else
                    UUIDS.RemoveAt(0)
                    UUIDPending.Add(UUID)
                End If
            Loop
            If UUIDPending IsNot Nothing AndAlso UUIDPending.Count > 0 Then
                ' From here UUIDS refers to the pending list. The caller's original list has
                ' already been emptied by the RemoveAt calls.
                UUIDS = UUIDPending
                CurrentStep = Steps.OnGetUUIDReceived
                HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
            Else
                CurrentStep = Steps.Logout
                HideWebBrowser.Navigate(Links.LogoutPage)
            End If
        Catch ex As Exception
            Throw New Exception($"PerformGetCanceledUUIDIssued: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same per-UUID search on the received page. The FacturasEmitidas ids used here hold
    ''' the same strings as the received page's controls. A UUID without a two-row result is simply
    ''' dropped.
    ''' </summary>
    Private Sub PerformGetCanceledUUIDReceived()
        Try
            Do
                If UUIDS.Count = 0 Then
                    Exit Do
                End If
                Dim UUID As String = UUIDS(0)
                If String.IsNullOrEmpty(UUID) Then
                    UUIDS.RemoveAt(0)
                    Continue Do
                End If
                ProgressChanged("Obtieniendo acuses", UUID)
                WaitForLoad(Controls.FacturasEmitidas.UUIDRadioInput, 30)
                HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.UUIDRadioInput)?.InvokeMember("Click")
                HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.UUIDTextInput)?.SetAttribute("value", UUID)
                HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.BuscarButton)?.InvokeMember("Click")
                Wait(5)
                Dim Tbody As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                Wait(3)
                If Tbody Is Nothing Then
                    Tbody = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                End If
                WaitForLoad(Tbody, 20)
                If Tbody.Children.Count = 2 Then
                    DownloadInvoicesFiles()
                End If
                UUIDS.RemoveAt(0)
                ' After the last UUID is removed, the logout navigation starts, and the next loop
                ' check exits on the empty list.
                If UUIDS.Count = 0 Then
                    CurrentStep = Steps.Logout
                    HideWebBrowser.Navigate(Links.LogoutPage)
                End If
            Loop
        Catch ex As Exception
            Throw New Exception($"PerformGetCanceledUUIDReceived: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Clave of the first motive whose Descripcion matches the text after trimming and
    ''' upper-casing both. For example "abc " matches "ABC". It returns an empty string when the
    ''' text is blank, the table is missing or empty, or no row matches.
    ''' </summary>
    Private Function GetMotiveKeyFromDescription(Description As String, CancellationMotives As DataTable) As String
        Dim Motive As String = String.Empty
        Try
            If (Not String.IsNullOrWhiteSpace(Description) AndAlso CancellationMotives IsNot Nothing) _
                AndAlso CancellationMotives.Rows.Count > 0 Then
                For i As Integer = 0 To CancellationMotives.Rows.Count - 1
                    If CancellationMotives.Rows(i)("Descripcion").ToString.ToUpper.Trim = Description.ToUpper.Trim Then
                        Motive = CancellationMotives.Rows(i)("Clave")
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            Throw New Exception($"GetMotiveKeyFromDescription: {ex.Message}")
        End Try
        Return Motive
    End Function
End Class
End Namespace
