' Drives the HideWebBrowser browser through the SAT CFDI portal to collect cancellation receipts
' (acuses) for issued or received invoices and store them through the cancellation business layer.
' StartProcess loads the e-signature files and opens the main page. After that, each
' DocumentCompleted event reads CurrentStep and runs that step's method, and each method sets the
' next step before it navigates, so control moves from the main page to the portal, the login, a
' query page and finally logout. Query pages are searched either by date ranges, which are split
' whenever the portal shows its record-limit panel, or one UUID at a time. Result tables that are
' accepted go to DownloadInvoicesFiles, which fetches the PDFs with the browser's cookie and saves
' the record and its files.
Imports mshtml
Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Windows.Forms
Imports LORVAVEX.MINETRA.Satelites.Facturak
Imports LORVAVEX.MINETRA.Satelites.Facturak.Business
Imports LORVAVEX.MINETRA.Satelites.CancelaNET.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.BusinessLayer
Imports LORVAVEX.PROCNASA.BusinessLayer
Imports LORVAVEX.MINETRA.Satelites.Facturak.EntityObjects
Imports LORVAVEX.PROCNASA

Namespace Classes
Public Class CLS_SATCancelados
    Inherits CLS_SatWebBase

#Region "Objects"
    ''' <summary>
    ''' Absolute addresses of the pages the step methods navigate to. DocumentCompleted also tests
    ''' completed URLs against MaingPage, LoginPageBase, PortalCFDIBase and the two query pages with
    ''' Contains, so changing one of these changes which completions are acted on.
    ''' </summary>
    Public Structure Links
        'Sitio de inicio
        Public Const MaingPage As String = "https://www.sat.gob.mx/empresas/iniciar-sesion"
        'Link base para el inicio de sesión por FIEL
        Public Const InitialPageBase As String = "https://cfdiau.sat.gob.mx/nidp/wsfed/ep?id=SATUPCFDiCon"
        'Link base para el inicio de sesión por FIEL
        Public Const LoginPageBase As String = "https://cfdiau.sat.gob.mx/nidp/app/login?id=SATx509Custom"
        'Link base del portal de CFDI
        Public Const PortalCFDIBase As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/"
        'Link de facturas Emitidas
        Public Const FacturasEmitidasPage As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaEmisor.aspx"
        'Link de facturas Recibidas
        Public Const FacturasRecibidasPage As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/ConsultaReceptor.aspx"
        'link para cerrar sesión
        Public Const LogoutPage As String = "https://portalcfdi.facturaelectronica.sat.gob.mx/logout.aspx?salir=y"
    End Structure

    ''' <summary>
    ''' Element ids looked up with GetElementById on the portal pages. A lookup that finds nothing
    ''' returns Nothing, and most callers then skip the action through ?. instead of failing.
    ''' </summary>
    Public Structure Controls
        'Principal
        Public Structure InitialPage
            'Botón FIEL
            Public Const FIELButton As String = "buttonFiel"
        End Structure

        'Botón Facturas
        Public Structure MainPage
            Public Const FacturasList As String = "menu-1462228482469"
        End Structure

        ''' <summary>
        ''' Ids used on the issued-invoices page. UUIDRadioInput, UUIDTextInput,
        ''' FechaEmisionRadioInput, EstatusComprobanteSelect, BuscarButton, ResultadosCFDITable and
        ''' LimitLabel hold the same text as their FacturasRecibidas counterparts, which is why code
        ''' can read one structure's ids while on the other page.
        ''' </summary>
        Public Structure FacturasEmitidas
            Public Const UUIDRadioInput As String = "ctl00_MainContent_RdoFolioFiscal"
            'TextBox con el UUID de la factura
            Public Const UUIDTextInput As String = "ctl00_MainContent_TxtUUID"
            'Radio button de búsqueda por fechas
            Public Const FechaEmisionRadioInput As String = "ctl00_MainContent_RdoFechas"
            'Panel de errores
            Public Const ContentErrorsDiv As String = "ctl00_MainContent_PnlErrores"
            'Filtro de estatus de pago
            Public Const EstatusComprobanteSelect As String = "ctl00_MainContent_DdlEstadoComprobante"
            Public Const BuscarButton As String = "ctl00_MainContent_BtnBusqueda"
            ''' <summary>
            ''' When this panel has any text after a search, the date range is treated as too large
            ''' and is split in half instead of being downloaded.
            ''' </summary>
            Public Const LimitLabel As String = "ctl00_MainContent_PnlLimiteRegistros"
            Public Const SinResultados As String = "ctl00_MainContent_PnlNoResultados"
            'Tabla de facturas
            Public Const ResultadosCFDITable As String = "ctl00_MainContent_tblResult"

            'Filtro de fecha final
            Public Structure FechaFinal
                ''' <summary>
                ''' Receives the range start or end as text in dd/MM/yyyy form. The three selects
                ''' are matched by their two-digit option text.
                ''' </summary>
                Public Const FechaInput As String = "ctl00_MainContent_CldFechaFinal2_Calendario_text"
                Public Const HoraSelect As String = "ctl00_MainContent_CldFechaFinal2_DdlHora"
                Public Const MinutoSelect As String = "ctl00_MainContent_CldFechaFinal2_DdlMinuto"
                Public Const SegundoSelect As String = "ctl00_MainContent_CldFechaFinal2_DdlSegundo"
            End Structure

            'Filtro de fecha inicial
            Public Structure FechaInicial
                Public Const FechaInput As String = "ctl00_MainContent_CldFechaInicial2_Calendario_text"
                Public Const HoraSelect As String = "ctl00_MainContent_CldFechaInicial2_DdlHora"
                Public Const MinutoSelect As String = "ctl00_MainContent_CldFechaInicial2_DdlMinuto"
                Public Const SegundoSelect As String = "ctl00_MainContent_CldFechaInicial2_DdlSegundo"
            End Structure
        End Structure

        ''' <summary>
        ''' Ids used on the received-invoices page, where a search covers a single day chosen with
        ''' year, month and day selects, plus a start and an end time within that day.
        ''' </summary>
        Public Structure FacturasRecibidas
            Public Const UUIDRadioInput As String = "ctl00_MainContent_RdoFolioFiscal"
            'TextBox con el UUID de la factura
            Public Const UUIDTextInput As String = "ctl00_MainContent_TxtUUID"
            'Radio button de búsqueda por fechas
            Public Const FechaEmisionRadioInput As String = "ctl00_MainContent_RdoFechas"
            'Select del año
            Public Const AnioSelect As String = "DdlAnio"
            'Select del mes
            Public Const MesSelect As String = "ctl00_MainContent_CldFecha_DdlMes"
            'Select del día
            Public Const DiaSelect As String = "ctl00_MainContent_CldFecha_DdlDia"
            'Filtro de estatus de pago
            Public Const EstatusComprobanteSelect As String = "ctl00_MainContent_DdlEstadoComprobante"
            Public Const BuscarButton As String = "ctl00_MainContent_BtnBusqueda"
            'Tabla de facturas
            Public Const ResultadosCFDITable As String = "ctl00_MainContent_tblResult"
            Public Const LimitLabel As String = "ctl00_MainContent_PnlLimiteRegistros"
            'Select de la hora de la fecha inicial
            Public Structure HoraInicial
                ''' <summary>
                ''' Start time within the chosen day. The option text matched is the two-digit hour,
                ''' minute or second of the window's start offset.
                ''' </summary>
                Public Const HoraSelect As String = "ctl00_MainContent_CldFecha_DdlHora"
                Public Const MinutoSelect As String = "ctl00_MainContent_CldFecha_DdlMinuto"
                Public Const SegundoSelect As String = "ctl00_MainContent_CldFecha_DdlSegundo"
            End Structure

            'Select de la hora de la fecha final
            Public Structure HoraFinal
                Public Const HoraSelect As String = "ctl00_MainContent_CldFecha_DdlHoraFin"
                Public Const MinutoSelect As String = "ctl00_MainContent_CldFecha_DdlMinutoFin"
                Public Const SegundoSelect As String = "ctl00_MainContent_CldFecha_DdlSegundoFin"
            End Structure
        End Structure
    End Structure

    ''' <summary>
    ''' Each value names the method SATWebBrowser_DocumentCompleted runs when the next page finishes
    ''' loading. A step method sets the next value before it navigates.
    ''' </summary>
    Public Enum Steps
        GoToInitialPage = 0
        GoToLoginPage = 1
        Login = 2
        OnGetCanceledInvoicesIssued = 3
        OnGetCanceledInvoicesReceived = 4
        OnGetUUIDIssued = 5
        OnGetUUIDReceived = 6
        Logout = 10
    End Enum

    ''' <summary>
    ''' Selects issued or received pages in PerformPage. Whether a run searches by date or by UUID
    ''' is decided there by whether UUIDS is non-empty. GetUUIDIssued has no branch in PerformPage,
    ''' so choosing it leads to no navigation.
    ''' </summary>
    Public Enum Process
        CanceledInvoicesIssued = 0
        CanceledInvoicesReceived = 1
        GetUUIDIssued = 2
    End Enum

    ''' <summary>
    ''' State shared between the event handler and the step methods. It must be set before each
    ''' Navigate, because the next DocumentCompleted dispatches on it.
    ''' </summary>
    Private CurrentStep As Steps
    ''' <summary>
    ''' Ordered range boundaries for the issued search. Each adjacent pair is one range, and the
    ''' head is removed once the first range is downloaded, so a single remaining date means all
    ''' ranges are done.
    ''' </summary>
    Private DateList As List(Of Date)
    ''' <summary>
    ''' Per-day windows for the received search. Each holds the day plus start and end offsets in
    ''' seconds from it, where 0 to 86399 covers the whole day.
    ''' </summary>
    Private DateTupleList As List(Of Tuple(Of Date, Integer, Integer))
    ''' <summary>
    ''' Counts the calls to StartProcess on this instance, including restarts from the error paths
    ''' of the search methods. Nothing resets it after the constructor.
    ''' </summary>
    Private LoginAttempt As Integer
    Public Property InitialDate As Date
    Public Property EndDate As Date
    Public Property UUIDS As List(Of String)
    Public Property DownloadPath As String
    Public Property CurrentProcess As Process
    Public Property InitialYear As Integer
    Public Property EndYear As Integer
    Public dtFiles As DataTable
    Public Property IsKeepFiles As Boolean
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Both constructors set the login attempt counter to zero. This one uses the base class's
    ''' parameterless constructor, and the other passes webBrowser to the base.
    ''' </summary>
    Public Sub New()
        LoginAttempt = 0
    End Sub

    Public Sub New(webBrowser As WebBrowser)
        MyBase.New(webBrowser)
        LoginAttempt = 0
    End Sub
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Recreates dtFiles with an empty schema at the start of each date search, discarding the rows
    ''' of any earlier search.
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
#End Region

#Region "SAT steps"
    ''' <summary>
    ''' Entry point. Loads the e-signature configuration and fetches its files, then opens the main
    ''' page and lets DocumentCompleted take over. The search methods also call it again when an
    ''' error happens away from the expected page, so each restart counts as another login attempt.
    ''' </summary>
    Public Overrides Sub StartProcess()
        Try
            ' Any failure here ends the run before navigation: both a missing configuration and
            ' files that DownloadCerKey cannot obtain throw.
            FielConfig = New CLS_FielTemporal_BAL(ConnectionString).GetFielInfo
            If FielConfig IsNot Nothing Then
                If DownloadCerKey(FielConfig) = False Then Throw New Exception("No se pudo obtener archivos de la fiel")
            Else
                Throw New Exception("No se tiene configurado la fiel")
            End If

            ProgressChanged("Redirigiendo a página principal", String.Empty)
            ' Reset before navigating so that the wait below sees this run's completion and not a
            ' flag left set by an earlier run.
            CLS_WebBrowser.IsFinished = False
            CurrentStep = Steps.GoToInitialPage
            HideWebBrowser.Navigate(Links.MaingPage)
            ' The counter is raised after Navigate has been issued, so the fourth call still
            ' starts navigation before it throws. Calls one to three pass because 1, 2 and 3 are
            ' not greater than 3, and call four throws.
            LoginAttempt += 1
            If LoginAttempt > 3 Then Throw New Exception("Se alcanzó el límite de intentos de inicio de sesión")
            ' With WaitForFinish set, the method calls WaitToComplete, passing TimeOut when it is
            ' positive. If IsFinished is still false after a timed wait, ProcessError records the
            ' timeout, and any ErrorMessage present afterwards is rethrown. Without WaitForFinish,
            ' the method returns right after navigating.
            If WaitForFinish Then
                If TimeOut > 0 Then
                    WaitToComplete(TimeOut)
                    If CLS_WebBrowser.IsFinished = False Then ProcessError("Tiempo de espera finalizado.")
                Else
                    WaitToComplete()
                End If
                If String.IsNullOrEmpty(ErrorMessage) = False Then Throw New Exception(ErrorMessage)
            End If
        Catch ex As Exception
            ' Every method here rewraps exceptions with its own name as a prefix, so a message
            ' raised deep in the flow reads like a call chain, for example 'PerformLoginByFiel:
            ' PerformPage: ...'.
            Throw New Exception(String.Format("StartProcess: {0}", ex.Message))
        End Try
    End Sub

    'Paso 1: Navega a la página principal
    Private Sub GoToInitialPage()
        Try
            ' Reached once the main page has loaded. It moves on to the portal address, and the
            ' next completion is handled as GoToLoginPage.
            CurrentStep = Steps.GoToLoginPage
            HideWebBrowser.Navigate(Links.PortalCFDIBase)
        Catch ex As Exception
            Throw New Exception(String.Format("GoToInitialPage: {0}", ex.Message))
        End Try
    End Sub

    Private Sub GoToLoginPage()
        Try
            ' A FIEL button on the loaded page means a login is needed. Without the button, the
            ' flow is finished here through ProcessFinished.
            Dim btnFiel As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.InitialPage.FIELButton)
            If btnFiel IsNot Nothing Then
                ProgressChanged("Redirigiendo a inicio de sesión", String.Empty)
                CurrentStep = Steps.Login
                ' Defines a page function that sets location.href to the login path with jQuery
                ' and then invokes it, so the navigation runs inside the page under the page's own
                ' host. The Login step then waits for a completion under LoginPageBase.
                AppendScript("goToLoginPage", "$(location).attr('href', '/nidp/app/login?id=SATx509Custom&sid=0&option=credential&sid=0')")
                HideWebBrowser.Document.InvokeScript("goToLoginPage")
            Else
                ProcessFinished()
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("GoToLoginPage: {0}", ex.Message))
        End Try
    End Sub

    'Realiza el login del SAT mediante FIEL
    Private Sub PerformLoginByFiel()
        Try
            ProgressChanged("Iniciando por eFirma.", String.Empty)
            ' EFirmaLogin comes from the base class. PerformPage runs right after it returns,
            ' within the same handler call.
            EFirmaLogin()

            PerformPage()
        Catch ex As Exception
            Throw New Exception(String.Format("PerformLoginByFiel: {0}", ex.Message))
        End Try
    End Sub

    Private Sub PerformPage()
        Try
            ' Chooses the query page and the step that will handle it. A non-empty UUIDS list
            ' selects UUID lookup on the same page; otherwise the date-range search runs.
            Select Case CurrentProcess
                Case Process.CanceledInvoicesIssued
                    If UUIDS IsNot Nothing AndAlso UUIDS.Count > 0 Then
                        ProgressChanged("Redirigiendo a UUID", String.Empty)
                        CurrentStep = Steps.OnGetUUIDIssued
                        HideWebBrowser.Navigate(Links.FacturasEmitidasPage)
                    Else
                        ProgressChanged("Redirigiendo a Emitidos", String.Empty)
                        CurrentStep = Steps.OnGetCanceledInvoicesIssued
                        HideWebBrowser.Navigate(Links.FacturasEmitidasPage)
                    End If
                Case Process.CanceledInvoicesReceived
                    If UUIDS IsNot Nothing AndAlso UUIDS.Count > 0 Then
                        ProgressChanged("Redirigiendo a UUID", String.Empty)
                        CurrentStep = Steps.OnGetUUIDReceived
                        HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
                    Else
                        ProgressChanged("Redirigiendo a Recibidos", String.Empty)
                        CurrentStep = Steps.OnGetCanceledInvoicesReceived
                        HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
                    End If
            End Select
        Catch ex As Exception
            Throw New Exception(String.Format("PerformPage: {0}", ex.Message))
        End Try
    End Sub

#Region "Perform Actions"
    Private Sub PeformGetCanceledInvoicesIssued()
        Try
            ' Each entry into the date search starts with a fresh dtFiles.
            CreateTableFiles()
            'Realiza click sobre el radio button Fechas
            Dim rdoFechas As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaEmisionRadioInput)
            ' If the date radio is not on the page, the search is skipped and the session is
            ' closed.
            If rdoFechas Is Nothing Then
                CurrentStep = Steps.Logout
                HideWebBrowser.Navigate(Links.LogoutPage)
                Exit Sub
            End If
            rdoFechas.InvokeMember("Click")
            ' Gives the page time to react to the radio click before the date fields are written.
            Wait(3)

            'Elimina la tabla anterior
            AppendScript("clearTable", String.Format("$('#{0} tbody tr').each(function(){{this.parentNode.removeChild(this);}});", Controls.FacturasEmitidas.ResultadosCFDITable))

            'Se construye un ciclo mientras no haya verificado todo el rango de fechas posible
            DateList = New List(Of Date) From {InitialDate, EndDate}
            ' Bisection loop. Example: DateList starts as {Jan 1 00:00, Jan 11 00:00}. If the
            ' limit panel shows, the midpoint Jan 6 00:00 is inserted, giving the ranges Jan 1 to
            ' Jan 6 and Jan 6 to Jan 11, and the first range is queried again. Each time a range
            ' downloads, its head is removed, until only Jan 11 remains. Adjacent ranges share
            ' their boundary instant.
            While True
                ProgressChanged("Obtieniendo acuses", "Verificando rango de fecha")
                ' Reached when only the final end date is left. When InitialDate equals EndDate,
                ' the list starts with two entries and a single zero-length range is queried.
                If DateList.Count = 1 Then
                    Exit While
                Else
                    'Se setea el rango de fecha inicial y final
                    Dim fini As Date = DateList(0)
                    ' Ranges over 365 days are split before any search is sent. For example, Jan 1
                    ' 2023 to Jan 1 2025 is 731 days, so a midpoint at Jan 1 2024 12:00 is
                    ' inserted, and the first half, at 365.5 days, is split once more.
                    Dim ffin As Date = DateList(1)
                    'Si el rango de fechas es mayor a 365 días se divide
                    If ffin.Subtract(fini).TotalDays > 365.0 Then
                        'Agrega el rango de fechas al listado
                        AddRangeDate()
                    Else
                        '*********** Proceso valido: inicio ***********'

                        'Coloca la fecha inicial
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.FechaInput)?.SetAttribute("value", fini.ToString("dd/MM/yyyy"))

                        'Obtiene el combo y setea su selección
                        Dim ctrlHoraDesde As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.HoraSelect)
                        ' Each select is set by finding the option whose trimmed text equals the
                        ' two-digit value, for example hour 7 as '07', and marking it selected. A
                        ' missing select or option leaves the page's current choice in place.
                        If ctrlHoraDesde IsNot Nothing Then
                            Dim ctrlHoras As HtmlElementCollection = ctrlHoraDesde.Children
                            If ctrlHoras IsNot Nothing Then
                                Dim horas As IEnumerable(Of HtmlElement) = ctrlHoras.Cast(Of HtmlElement)()
                                If horas IsNot Nothing Then
                                    Dim venc As List(Of HtmlElement) = horas.ToList()
                                    Dim itemHora As HtmlElement = venc?.Find(Function(o As HtmlElement) o.OuterText.Trim() = fini.Hour.ToString("D2"))
                                    itemHora?.SetAttribute("selected", "true")
                                End If
                            End If
                        End If

                        Dim ctrlMinutoDesde As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.MinutoSelect)
                        If ctrlMinutoDesde IsNot Nothing Then
                            Dim ctrlMinutos As HtmlElementCollection = ctrlMinutoDesde.Children
                            If ctrlMinutos IsNot Nothing Then
                                Dim minutos As IEnumerable(Of HtmlElement) = ctrlMinutos.Cast(Of HtmlElement)()
                                If minutos IsNot Nothing Then
                                    Dim venc2 As List(Of HtmlElement) = minutos.ToList()
                                    Dim itemMinuto As HtmlElement = venc2?.Find(Function(o As HtmlElement) o.OuterText.Trim() = fini.Minute.ToString("D2"))
                                    itemMinuto?.SetAttribute("selected", "true")
                                End If
                            End If
                        End If

                        Dim ctrlSegundoDesde As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaInicial.SegundoSelect)
                        If ctrlSegundoDesde IsNot Nothing Then
                            Dim ctrlSegundos As HtmlElementCollection = ctrlSegundoDesde.Children
                            If ctrlSegundos IsNot Nothing Then
                                Dim segundos As IEnumerable(Of HtmlElement) = ctrlSegundos.Cast(Of HtmlElement)()
                                If segundos IsNot Nothing Then
                                    Dim venc3 As List(Of HtmlElement) = segundos.ToList()
                                    Dim itemSegundo As HtmlElement = venc3?.Find(Function(o As HtmlElement) o.OuterText.Trim() = fini.Second.ToString("D2"))
                                    itemSegundo?.SetAttribute("selected", "true")
                                End If
                            End If
                        End If

                        'Coloca la fecha final
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.FechaInput)?.SetAttribute("value", ffin.ToString("dd/MM/yyyy"))

                        'Obtiene el combo y setea su selección
                        Dim ctrlHoraHasta As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.HoraSelect)
                        If ctrlHoraHasta IsNot Nothing Then
                            Dim ctrlHoras2 As HtmlElementCollection = ctrlHoraHasta.Children
                            If ctrlHoras2 IsNot Nothing Then
                                Dim horas2 As IEnumerable(Of HtmlElement) = ctrlHoras2.Cast(Of HtmlElement)()
                                If horas2 IsNot Nothing Then
                                    Dim venc4 As List(Of HtmlElement) = horas2.ToList()
                                    Dim itemHora2 As HtmlElement = venc4?.Find(Function(o As HtmlElement) o.OuterText.Trim() = ffin.Hour.ToString("D2"))
                                    itemHora2?.SetAttribute("selected", "true")
                                End If
                            End If
                        End If

                        Dim ctrlMinutoHasta As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.MinutoSelect)
                        If ctrlMinutoHasta IsNot Nothing Then
                            Dim ctrlMinutos2 As HtmlElementCollection = ctrlMinutoHasta.Children
                            If ctrlMinutos2 IsNot Nothing Then
                                Dim minutos2 As IEnumerable(Of HtmlElement) = ctrlMinutos2.Cast(Of HtmlElement)()
                                If minutos2 IsNot Nothing Then
                                    Dim venc5 As List(Of HtmlElement) = minutos2.ToList()
                                    Dim itemMinuto2 As HtmlElement = venc5?.Find(Function(o As HtmlElement) o.OuterText.Trim() = ffin.Minute.ToString("D2"))
                                    itemMinuto2?.SetAttribute("selected", "true")
                                End If
                            End If
                        End If

                        Dim ctrlSegundoHasta As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.FechaFinal.SegundoSelect)
                        If ctrlSegundoHasta IsNot Nothing Then
                            Dim ctrlSegundos2 As HtmlElementCollection = ctrlSegundoHasta.Children
                            If ctrlSegundos2 IsNot Nothing Then
                                Dim segundos2 As IEnumerable(Of HtmlElement) = ctrlSegundos2.Cast(Of HtmlElement)()
                                If segundos2 IsNot Nothing Then
                                    Dim venc6 As List(Of HtmlElement) = segundos2.ToList()
                                    Dim itemSegundo2 As HtmlElement = venc6?.Find(Function(o As HtmlElement) o.OuterText.Trim() = ffin.Second.ToString("D2"))
                                    itemSegundo2?.SetAttribute("selected", "true")
                                End If
                            End If
                        End If

                        'Selecciona poner todos los comprobantes
                        Dim ntodos As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.EstatusComprobanteSelect)?.Children?.Item(1)
                        ' Chooses the status option at position 1 of the select's children, by
                        ' index and not by its text.
                        ntodos?.SetAttribute("selected", "true")

                        'Limpia la tabla de resultados
                        HideWebBrowser.Document.InvokeScript("clearTable")
                        ' Old rows are removed before Buscar is clicked, so the wait that follows
                        ' watches a table whose rows can only come from this search.
                        Wait(1)
                        'Da click en el botón de Buscar
                        HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.BuscarButton)?.InvokeMember("Click")

                        'Espera al cambio en el table de resultados
                        Dim tblResult As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                        ' WaitForLoad receives the tbody captured before the results arrive, along
                        ' with 20. The fixed wait after it adds margin before the limit panel is
                        ' read.
                        WaitForLoad(tblResult, 20)
                        Wait(2)

                        ' A non-empty limit panel means the range was not fully listed, so the
                        ' range is halved and the loop retries it without downloading. Otherwise
                        ' the rows are downloaded and the range is dropped from the head of
                        ' DateList.
                        If String.IsNullOrEmpty(HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.LimitLabel)?.InnerText?.Trim()) = False Then
                            ProgressChanged("Obtieniendo acuses", "Cambiando rango de fecha")
                            AddRangeDate()
                        Else
                            'Recupera los archivos 
                            DownloadInvoicesFiles()
                            'Elimina el rango de fecha procesado 
                            DateList.RemoveAt(0)
                        End If

                        '*********** Proceso valido: fin ***********'
                    End If
                End If
            End While

            ' All ranges are done. The next completion, on the logout page, finishes the process.
            CurrentStep = Steps.Logout
            HideWebBrowser.Navigate(Links.LogoutPage)
        Catch ex As Exception
            ' On error, a browser that is no longer on the expected query page restarts the whole
            ' login flow through StartProcess, while an error on the expected page is rethrown.
            ' The expected page is the issued page only when CurrentStep is
            ' OnGetCanceledInvoicesIssued.
            If HideWebBrowser.Url.AbsoluteUri <> If(CurrentStep = Steps.OnGetCanceledInvoicesIssued, Links.FacturasEmitidasPage, Links.FacturasRecibidasPage) Then
                StartProcess()
            Else
                Throw New Exception(String.Format("PeformGetCanceledInvoicesIssued: {0}", ex.Message))
            End If
        End Try
    End Sub

    Private Sub PerformGetCanceledInvoicesReceived()
        Try
            CreateTableFiles()
            'Realiza click sobre el radio button Fechas
            Dim rdoFechasTest As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.FechaEmisionRadioInput)
            If rdoFechasTest Is Nothing Then
                CurrentStep = Steps.Logout
                HideWebBrowser.Navigate(Links.LogoutPage)
                Exit Sub
            End If
            rdoFechasTest.InvokeMember("Click")
            Wait(3)

            ' Builds the per-day windows before the loop. The received page searches one day at a
            ' time, so no 365-day split applies here.
            GetDateRange()

            'Elimina la tabla anterior
            AppendScript("clearTable", String.Format("$('#{0} tbody tr').each(function(){{this.parentNode.removeChild(this);}});", Controls.FacturasRecibidas.ResultadosCFDITable))

            'Se construye un ciclo mientras no haya verificado todo el rango de fechas posible
            While True
                ProgressChanged("Obtieniendo acuses", "Verificando rango de fecha")
                ' Unlike the issued loop, which keeps its last end date, this loop empties the
                ' list completely. A list that is empty from the start means no search at all.
                If DateTupleList.Count = 0 Then
                    Exit While
                Else
                    ' The window's day. The year, month and day selects below are all taken from
                    ' it.
                    Dim intFini As Date = DateTupleList(0).Item1 'Primer valor es la fecha
                    'Obtiene el combo y setea su selección año
                    Dim ctrlAnio As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.AnioSelect)
                    If ctrlAnio IsNot Nothing Then
                        Dim ctrlAnios As HtmlElementCollection = ctrlAnio.Children
                        If ctrlAnios IsNot Nothing Then
                            Dim items As IEnumerable(Of HtmlElement) = ctrlAnios.Cast(Of HtmlElement)()
                            If items IsNot Nothing Then
                                Dim ventana As List(Of HtmlElement) = items.ToList()
                                ' Year options are matched on unpadded text such as '2024', while
                                ' month and day use two digits such as '03'.
                                Dim itemAnio As HtmlElement = ventana?.Find(Function(o As HtmlElement) o.OuterText.Trim() = intFini.Year.ToString())
                                itemAnio?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    'Obtiene el combo y setea su selección mes
                    Dim ctrlMes As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.MesSelect)
                    If ctrlMes IsNot Nothing Then
                        Dim ctrlMeses As HtmlElementCollection = ctrlMes.Children
                        If ctrlMeses IsNot Nothing Then
                            Dim meses As IEnumerable(Of HtmlElement) = ctrlMeses.Cast(Of HtmlElement)()
                            If meses IsNot Nothing Then
                                Dim itmes As List(Of HtmlElement) = meses.ToList()
                                Dim itemMes As HtmlElement = itmes?.Find(Function(o As HtmlElement) o.OuterText.Trim() = intFini.Month.ToString("D2"))
                                itemMes?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    'Obtiene el combo y setea su selección día
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.DiaSelect)?.RaiseEvent("onchange")
                    ' The onchange raised on the day select runs first, and this wait lets its
                    ' effects land before the day options are read below.
                    Wait(2)

                    Dim ctrlDia As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.DiaSelect)
                    If ctrlDia IsNot Nothing Then
                        Dim ctrlDias As HtmlElementCollection = ctrlDia.Children
                        If ctrlDias IsNot Nothing Then
                            Dim dias As IEnumerable(Of HtmlElement) = ctrlDias.Cast(Of HtmlElement)()
                            If dias IsNot Nothing Then
                                Dim itot As List(Of HtmlElement) = dias.ToList()
                                ' Day options are compared on InnerHtml rather than OuterText.
                                Dim itemDia As HtmlElement = itot?.Find(Function(o As HtmlElement) o.InnerHtml.Trim() = intFini.Day.ToString("D2"))
                                itemDia?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    'Obtiene el combo y setea su selección hora inicio
                    Dim fini As Date = intFini.AddSeconds(DateTupleList(0).Item2)
                    ' Start and end times are offsets in seconds added to the day. An Item2 of
                    ' 43200 gives 12:00:00, so the hour, minute and second selects receive '12',
                    ' '00' and '00'.
                    Dim ctrlHoraDesde As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.HoraSelect)
                    If ctrlHoraDesde IsNot Nothing Then
                        Dim ctrlHoras As HtmlElementCollection = ctrlHoraDesde.Children
                        If ctrlHoras IsNot Nothing Then
                            Dim horas As IEnumerable(Of HtmlElement) = ctrlHoras.Cast(Of HtmlElement)()
                            If horas IsNot Nothing Then
                                Dim ventana2 As List(Of HtmlElement) = horas.ToList()
                                Dim itemHora As HtmlElement = ventana2?.Find(Function(o As HtmlElement) o.OuterText.Trim() = fini.Hour.ToString("D2"))
                                itemHora?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    'Obtiene el combo y setea su selección minuto inicio
                    Dim ctrlMinutoDesde As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.MinutoSelect)
                    If ctrlMinutoDesde IsNot Nothing Then
                        Dim ctrlMinutos As HtmlElementCollection = ctrlMinutoDesde.Children
                        If ctrlMinutos IsNot Nothing Then
                            Dim minutos As IEnumerable(Of HtmlElement) = ctrlMinutos.Cast(Of HtmlElement)()
                            If minutos IsNot Nothing Then
                                Dim venc As List(Of HtmlElement) = minutos.ToList()
                                Dim itemMinuto As HtmlElement = venc?.Find(Function(o As HtmlElement) o.OuterText.Trim() = fini.Minute.ToString("D2"))
                                itemMinuto?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    'Obtiene el combo y setea su selección segundo inicio
                    Dim ctrlSegundoInicio As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraInicial.SegundoSelect)
                    If ctrlSegundoInicio IsNot Nothing Then
                        Dim ctrlSegundosInicio As HtmlElementCollection = ctrlSegundoInicio.Children
                        If ctrlSegundosInicio IsNot Nothing Then
                            Dim segundosInicio As IEnumerable(Of HtmlElement) = ctrlSegundosInicio.Cast(Of HtmlElement)()
                            If segundosInicio IsNot Nothing Then
                                Dim vencII As List(Of HtmlElement) = segundosInicio.ToList()
                                Dim itemSegundoInicio As HtmlElement = vencII?.Find(Function(o As HtmlElement) o.OuterText.Trim() = fini.Second.ToString("D2"))
                                itemSegundoInicio?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    ' The end offset 86399, the default from GetDateRange, gives 23:59:59.
                    Dim ffin As Date = intFini.AddSeconds(DateTupleList(0).Item3)
                    'Obtiene el combo y setea su selección hora final
                    Dim ctrlHoraHasta As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.HoraSelect)
                    If ctrlHoraHasta IsNot Nothing Then
                        Dim ctrlHoras2 As HtmlElementCollection = ctrlHoraHasta.Children
                        If ctrlHoras2 IsNot Nothing Then
                            Dim items2 As IEnumerable(Of HtmlElement) = ctrlHoras2.Cast(Of HtmlElement)()
                            If items2 IsNot Nothing Then
                                Dim ventana15 As List(Of HtmlElement) = items2.ToList()
                                Dim itemHora2 As HtmlElement = ventana15?.Find(Function(o As HtmlElement) o.OuterText.Trim() = ffin.Hour.ToString("D2"))
                                itemHora2?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    'Obtiene el combo y setea su selección minuto final
                    Dim ctrlMinutoHasta As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.MinutoSelect)
                    If ctrlMinutoHasta IsNot Nothing Then
                        Dim ctrlMinutos2 As HtmlElementCollection = ctrlMinutoHasta.Children
                        If ctrlMinutos2 IsNot Nothing Then
                            Dim minutos2 As IEnumerable(Of HtmlElement) = ctrlMinutos2.Cast(Of HtmlElement)()
                            If minutos2 IsNot Nothing Then
                                Dim ventana20 As List(Of HtmlElement) = minutos2.ToList()
                                Dim itemMinuto2 As HtmlElement = ventana20?.Find(Function(o As HtmlElement) o.OuterText.Trim() = ffin.Minute.ToString("D2"))
                                itemMinuto2?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    'Obtiene el combo y setea su selección segundo final
                    Dim ctrlSegundoHasta As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.HoraFinal.SegundoSelect)
                    If ctrlSegundoHasta IsNot Nothing Then
                        Dim ctrlSegundos2 As HtmlElementCollection = ctrlSegundoHasta.Children
                        If ctrlSegundos2 IsNot Nothing Then
                            Dim segundos2 As IEnumerable(Of HtmlElement) = ctrlSegundos2.Cast(Of HtmlElement)()
                            If segundos2 IsNot Nothing Then
                                Dim ventana25 As List(Of HtmlElement) = segundos2.ToList()
                                Dim itemSegundo2 As HtmlElement = ventana25?.Find(Function(o As HtmlElement) o.OuterText.Trim() = ffin.Second.ToString("D2"))
                                itemSegundo2?.SetAttribute("selected", "true")
                            End If
                        End If
                    End If

                    'Selecciona poner todos los comprobantes
                    Dim todos As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.EstatusComprobanteSelect)?.Children?.Item(1)
                    ' Same positional choice of status option as on the issued page.
                    todos?.SetAttribute("selected", "true")

                    'Limpia la tabla de resultados
                    HideWebBrowser.Document.InvokeScript("clearTable")
                    Wait(1)

                    'Da click en el botón de Buscar
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.BuscarButton).InvokeMember("Click")

                    'Espera al cambio en el table de resultados
                    Dim tblResult As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    ' The received search passes 10 here, where the issued search passes 20.
                    WaitForLoad(tblResult, 10)
                    Wait(2)

                    ' A limit panel splits the current day window in two through
                    ' AddTupleRangeDate, and the search is repeated for the first half. Otherwise
                    ' the window is downloaded and removed.
                    If String.IsNullOrEmpty(HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.LimitLabel)?.InnerText?.Trim()) = False Then
                        ProgressChanged("Obtieniendo acuses", "Cambiando rango de fecha")
                        AddTupleRangeDate()
                    Else
                        'Recupera los archivos
                        DownloadInvoicesFiles()
                        'Elimina el rango de fecha procesado 
                        DateTupleList.RemoveAt(0)
                    End If
                End If
            End While

            CurrentStep = Steps.Logout
            HideWebBrowser.Navigate(Links.LogoutPage)
        Catch ex As Exception
            ' Same recovery rule as the issued search: a restart through StartProcess when the
            ' browser has left the expected page, and a rethrow otherwise.
            If HideWebBrowser.Url.AbsoluteUri <> If(CurrentStep = Steps.OnGetCanceledInvoicesIssued, Links.FacturasEmitidasPage, Links.FacturasRecibidasPage) Then
                StartProcess()
            Else
                Throw New Exception(String.Format("PerformGetCanceledInvoicesReceived: {0}", ex.Message))
            End If
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Inserts the midpoint of the first range as DateList(1), so the next iteration searches the
    ''' first half while the second half stays queued. Example: {Jan 1 00:00, Jan 2 00:00} becomes
    ''' {Jan 1 00:00, Jan 1 12:00, Jan 2 00:00}. Needs at least two entries, which both call sites
    ''' have, because the loop leaves when one remains.
    ''' </summary>
    Private Sub AddRangeDate()
        Try
            Dim finiResult As Date = DateList(0)
            Dim ffinResult As Date = DateList(1)
            Dim fsubnResult As TimeSpan = ffinResult.Subtract(finiResult)
            Dim midleDate As Date = finiResult.AddSeconds(fsubnResult.TotalSeconds / 2)
            DateList.Insert(1, midleDate)
        Catch ex As Exception
            Throw New Exception(String.Format("AddRangeDate: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Halves the first day window in place and inserts the second half right after it, keeping the
    ''' same day. Example: (d, 0, 86399) becomes (d, 0, 43200) and (d, 43200, 86399), since CInt
    ''' rounds 43199.5 to the even 43200. The two halves share their boundary second.
    ''' </summary>
    Private Sub AddTupleRangeDate()
        Try
            Dim resultInitVal As Tuple(Of Date, Integer, Integer) = DateTupleList(0)

            Dim result = resultInitVal.Item1

            If (resultInitVal.Item2 = 0) Then
                Dim initSec = CInt(resultInitVal.Item3 / 2)
                Dim finalSec = resultInitVal.Item3
                DateTupleList(0) = Tuple.Create(Of Date, Integer, Integer)(result, 0, initSec)
                DateTupleList.Insert(1, Tuple.Create(Of Date, Integer, Integer)(result, initSec, finalSec)) 'Agrega el rango medio de acuerdo a las fechas
            Else
                ' General split from a non-zero start. The window (d, 43200, 86399) has a
                ' half-width of CInt(21599.5) = 21600, giving (d, 43200, 64800) and (d, 64800,
                ' 86399).
                Dim initSec = CInt((resultInitVal.Item3 - resultInitVal.Item2) / 2)
                Dim midSec = resultInitVal.Item2
                Dim finalSec = resultInitVal.Item3

                DateTupleList(0) = Tuple.Create(Of Date, Integer, Integer)(result, midSec, midSec + initSec)
                DateTupleList.Insert(1, Tuple.Create(Of Date, Integer, Integer)(result, midSec + initSec, finalSec)) 'Agrega el rango medio de acuerdo a las fechas
            End If

        Catch ex As Exception
            Throw New Exception(String.Format("AddTupleRangeDate: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Fills DateTupleList with one whole-day window per day from InitialDate up to but excluding
    ''' EndDate. An InitialDate of Mar 1 00:00 and an EndDate of Mar 3 00:00 give Mar 1 and Mar 2.
    ''' An EndDate that is not after InitialDate gives an empty list.
    ''' </summary>
    Private Sub GetDateRange()
        Try
            Dim InitDate As Date
            InitDate = Me.InitialDate
            DateTupleList = New List(Of Tuple(Of Date, Integer, Integer))

            While InitDate < EndDate
                ' 86399 seconds is 23:59:59. The offsets are added to InitDate as stored, so a
                ' time part in InitialDate shifts every window by that much.
                DateTupleList.Add(Tuple.Create(InitDate, 0, 86399))
                InitDate = InitDate.AddDays(1)
            End While

        Catch ex As Exception
            Throw New Exception(String.Format("GetDateRange: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Works through the current results table row by row. For each invoice without a stored final
    ''' receipt, it downloads the final-status and request receipts, creates or completes the
    ''' cancellation record and saves it. It then attaches the PDFs and either deletes them or moves
    ''' them to DownloadPath.
    ''' </summary>
    Private Sub DownloadInvoicesFiles()
        Try
            ' The issued-page id is used for both pages, because the received table has the same
            ' id.
            Dim tblResult As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
            ' No table or no rows means there is nothing to do, and no folders are created.
            If tblResult Is Nothing OrElse tblResult.Children.Count <= 0 Then Exit Sub
            ' A blank DownloadPath falls back to the Temp folder under the working directory,
            ' which is the same folder the PDFs are first written to.
            If String.IsNullOrWhiteSpace(DownloadPath) Then DownloadPath = String.Format("{0}\\Temp", Environment.CurrentDirectory)

            Dim savePath As String = String.Format("{0}\\Temp", Environment.CurrentDirectory)
            If Not Directory.Exists(DownloadPath) Then Directory.CreateDirectory(DownloadPath)
            If Not Directory.Exists(savePath) Then Directory.CreateDirectory(savePath)

            ' The motive catalogue is loaded once per call and reused for every row.
            Dim conCancelaciones As New CLS_FacturasCancelacion_BAL()
            'Catálogo de motivos de cancelación
            Dim motivosCancelacion As DataTable = New CLS_CFDIMotivoCancelacionBAL().GetSimpleHelpTable()

            For i = 0 To tblResult.Children.Count - 1
                ' Rows whose first cell reads 'Acciones' are skipped. Every other row supplies the
                ' UUID from cell 1.
                If tblResult.Children.Item(i)?.Children.Item(0)?.InnerText?.Trim() <> "Acciones" Then
                    Dim UUID As String = tblResult.Children.Item(i)?.Children.Item(1)?.InnerText?.Trim()
                    Dim CancelacionInfo As CLS_FacturasCancelacion_Info = conCancelaciones.GetCancelacionInfo(UUID)
                    ' A stored record that already names a final receipt is left untouched. A
                    ' missing record, or one without that name, is processed again.
                    If CancelacionInfo Is Nothing OrElse String.IsNullOrWhiteSpace(CancelacionInfo.AcuseCancelacionFinal) Then
                        ProgressChanged("Obtieniendo acuses", $"Descargando acuses de {UUID}")
                        Dim downloadedFile As String = String.Format("{0}\\AcuseEstatusFinal_{1}.pdf", savePath, UUID)
                        ' A PDF that is already in the Temp folder is not fetched again.
                        If File.Exists(downloadedFile) = False Then
                            ' This follows the nested markup of the actions cell. The second inner
                            ' cell holds the final-status link and the third holds the request
                            ' link, and "&nbsp;" means no link.
                            Dim estatusContent As String = tblResult.Children.Item(i)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(1)?.InnerHtml?.Trim()
                            If String.IsNullOrEmpty(estatusContent) = False AndAlso estatusContent <> "&nbsp;" Then
                                estatusContent = tblResult.Children.Item(i)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(1)?.Children.Item(0)?.OuterHtml?.Trim()
                                ' The link's markup is searched for the first single-quoted token
                                ' without spaces, and that token is appended to the portal base.
                                ' For example, markup holding 'path?id=1' yields the portal base
                                ' followed by path?id=1.
                                Dim Url As String = $"{Links.PortalCFDIBase}{Regex.Match(estatusContent, "'([^' ]+)'").Groups(1).Value}"
                                DownloadFile(downloadedFile, Url)
                            End If
                        End If

                        ' Same extraction for the request receipt, which keeps its own file name
                        ' so that both PDFs can sit in the Temp folder together.
                        Dim downloadedSolicitud As String = String.Format("{0}\\AcuseSolicitudCancelacion_{1}.pdf", savePath, UUID)
                        If File.Exists(downloadedSolicitud) = False Then
                            Dim solicitudContent As String = tblResult.Children.Item(i)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(2)?.InnerHtml.Trim()
                            If String.IsNullOrEmpty(solicitudContent) = False AndAlso solicitudContent <> "&nbsp;" Then
                                solicitudContent = tblResult.Children.Item(i)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(0)?.Children.Item(2)?.Children.Item(0)?.OuterHtml?.Trim()
                                Dim Url As String = $"{Links.PortalCFDIBase}{Regex.Match(solicitudContent, "'([^' ]+)'").Groups(1).Value}"
                                DownloadFile(downloadedSolicitud, Url)
                            End If
                        End If

                        ' New record: the remaining fields are read from fixed cell positions of
                        ' the row (2 to 6, 9, 10, 13 and 14), plus 15 and 16 when the row has that
                        ' many cells.
                        If CancelacionInfo Is Nothing Then
                            'Crea el objeto de cancelación y lo guarda
                            CancelacionInfo = New CLS_FacturasCancelacion_Info()
                            With CancelacionInfo
                                ' Issued or received is taken from the step in effect, so the same
                                ' method serves both pages.
                                .Tipo = If(CurrentStep = Steps.OnGetCanceledInvoicesIssued OrElse CurrentStep = Steps.OnGetUUIDIssued, CLS_FacturasCancelacion_Info.eTipoCancelacion.Emitido, CLS_FacturasCancelacion_Info.eTipoCancelacion.Recibido)
                                .UUID = UUID
                                .EstatusCancelacion = CLS_ComprobanteInfo.eEstatusCancelacion.Cancelado
                                .RFCReceptor = tblResult.Children.Item(i)?.Children.Item(4)?.InnerText
                                .RFCEmisor = tblResult.Children.Item(i)?.Children.Item(2)?.InnerText
                                ' Dates and the total are parsed with the current culture. Text
                                ' that does not parse throws out of the loop, leaving the later
                                ' rows unprocessed.
                                .FechaEmision = Convert.ToDateTime(tblResult.Children.Item(i)?.Children.Item(6)?.InnerText)
                                .FechaCancelacion = Convert.ToDateTime(tblResult.Children.Item(i)?.Children.Item(14)?.InnerText)
                                .Estatus = "Cancelado"
                                .EmisorRazonSocial = tblResult.Children.Item(i)?.Children.Item(3)?.InnerText
                                .ReceptorRazonSocial = tblResult.Children.Item(i)?.Children.Item(5)?.InnerText
                                .TipoComprobante = tblResult.Children.Item(i)?.Children.Item(10)?.InnerText
                                .UsuarioEstatus = [GLOBAL].gUsuario.Iniciales
                                .MotivoCancelacion = tblResult.Children.Item(i)?.Children.Item(13)?.InnerText
                                ' Cells 15 and 16 are read only when present. The motive text is
                                ' turned into a catalogue key by GetMotiveKeyFromDescription.
                                If tblResult.Children.Item(i)?.Children.Count > 15 Then
                                    .MotivoSAT = GetMotiveKeyFromDescription(tblResult.Children.Item(i)?.Children.Item(15)?.InnerText, motivosCancelacion)
                                End If
                                If tblResult.Children.Item(i)?.Children.Count > 16 Then
                                    .FolioSustitucion = tblResult.Children.Item(i)?.Children.Item(16)?.InnerText
                                End If
                                ' The '$' is stripped and the text is parsed as Decimal before
                                ' conversion to Double. In a culture that uses ',' for thousands,
                                ' '$1,234.50' becomes 1234.5.
                                .Total = Convert.ToDouble(Convert.ToDecimal(tblResult.Children.Item(i)?.Children.Item(9)?.InnerText?.Replace("$", "")))
                            End With
                        Else
                            ' Existing record: only the motive key and the substitute folio are
                            ' filled, and only when blank, so stored values are not overwritten
                            ' here.
                            If String.IsNullOrEmpty(CancelacionInfo.MotivoSAT) Then
                                If tblResult.Children.Item(i)?.Children.Count > 15 Then
                                    CancelacionInfo.MotivoSAT = GetMotiveKeyFromDescription(tblResult.Children.Item(i)?.Children.Item(15)?.InnerText, motivosCancelacion)
                                End If
                            End If

                            If String.IsNullOrEmpty(CancelacionInfo.FolioSustitucion) Then
                                If tblResult.Children.Item(i)?.Children.Count > 16 Then
                                    CancelacionInfo.FolioSustitucion = tblResult.Children.Item(i)?.Children.Item(16)?.InnerText
                                End If
                            End If
                        End If

                        'Agrega el renglón
                        CancelacionInfo.AcuseCancelacionSolicitud = If(File.Exists(downloadedSolicitud), $"AcuseSolicitudCancelacion_{UUID}.pdf", String.Empty)
                        ' Receipt names are recorded only for files that exist at this point. A
                        ' failed or skipped final-receipt download leaves that name empty, which
                        ' makes the row qualify again on a later search.
                        CancelacionInfo.AcuseCancelacionFinal = If(File.Exists(downloadedFile), $"AcuseEstatusFinal_{UUID}.pdf", String.Empty)
                        ' Save returns the new id for a new record. Existing records are saved
                        ' without reading the return value.
                        If CancelacionInfo.Id = 0 Then
                            CancelacionInfo.Id = conCancelaciones.Save(CancelacionInfo)
                        Else
                            conCancelaciones.Save(CancelacionInfo)
                        End If

                        ' Files are attached only when the record has a positive id, so a save
                        ' that returns 0 leaves the PDFs in the Temp folder.
                        If CancelacionInfo.Id > 0 Then
                            ' Each PDF is stored under its file name and field name, then either
                            ' deleted or, when IsKeepFiles is set, moved to DownloadPath.
                            If File.Exists(downloadedSolicitud) Then
                                conCancelaciones.SaveFile(CancelacionInfo.Id, $"AcuseSolicitudCancelacion_{UUID}.pdf", "AcuseCancelacionSolicitud", File.ReadAllBytes(downloadedSolicitud))
                                'Guardar archivo en el directorio que corresponda en caso de ser necesario
                                If IsKeepFiles = False Then
                                    File.Delete(downloadedSolicitud)
                                Else
                                    CLS_FileAccess.MoveToDirectory(downloadedSolicitud, DownloadPath)
                                End If
                            End If
                            If File.Exists(downloadedFile) Then
                                conCancelaciones.SaveFile(CancelacionInfo.Id, $"AcuseEstatusFinal_{UUID}.pdf", "AcuseCancelacionFinal", File.ReadAllBytes(downloadedFile))
                                'Guardar archivo en el directorio que corresponda en caso de ser necesario
                                If IsKeepFiles = False Then
                                    File.Delete(downloadedFile)
                                Else
                                    CLS_FileAccess.MoveToDirectory(downloadedFile, DownloadPath)
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Throw New Exception(String.Format("DownloadInvoicesFiles: {0}", ex.Message))
        End Try
    End Sub
#End Region

#Region "Auxiliary Methods"
    ''' <summary>
    ''' Adds a script element to the page head that defines a global function named scriptName,
    ''' whose body is scriptCode, so that Document.InvokeScript(scriptName) can run it later. The
    ''' code passed in uses jQuery's $, so it works only on pages that provide it. Calling again
    ''' with the same name appends another element, and the later definition applies.
    ''' </summary>
    Private Sub AppendScript(scriptName As String, scriptCode As String)
        Try
            Dim head As HtmlElement = HideWebBrowser.Document.GetElementsByTagName("head")(0)
            Dim scriptEl As HtmlElement = HideWebBrowser.Document.CreateElement("script")
            Dim element As IHTMLScriptElement = scriptEl.DomElement
            element.text = "function " & scriptName & "() { " & scriptCode & " }"
            head.AppendChild(scriptEl)
        Catch ex As Exception
            Throw New Exception(String.Format("CreateScript: {0}", ex.Message))
        End Try
    End Sub

    'Descarga un archivo mediante la url 
    Private Sub DownloadFile(fileName As String, url As String)
        Try
            Using client As New WebClient
                ' The Cookie header takes the value that CLS_WebUtils.GetCookie returns for the
                ' current document's address, so the request carries the cookie obtained for the
                ' page the browser is on.
                client.Headers.Add(HttpRequestHeader.Cookie, CLS_WebUtils.GetCookie(HideWebBrowser.Document.Url.ToString()))
                Dim fileBinary As Byte() = client.DownloadData(url)
                ' Responses of 5000 bytes or fewer are not written. The callers then find no file
                ' and record no receipt name.
                If fileBinary IsNot Nothing AndAlso fileBinary.Length > 5000 Then CLS_FileAccess.WriteFile(fileName, fileBinary)
            End Using
        Catch ex As Exception
            Throw New Exception(String.Format("DownloadFile: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Central dispatcher. It runs once per finished page, ignores events that do not belong to the
    ''' current step, and hands the rest to that step's method. Errors from any step are reported
    ''' through ProcessError instead of being thrown from the event.
    ''' </summary>
    Protected Overrides Sub SATWebBrowser_DocumentCompleted(ByVal sender As Object, ByVal e As WebBrowserDocumentCompletedEventArgs)
        Try
            If HideWebBrowser.Document Is Nothing Then Exit Sub
            ' Only a fully loaded browser whose current path matches the event's path is acted on,
            ' which filters out completions raised for inner frames.
            If HideWebBrowser.ReadyState = WebBrowserReadyState.Complete AndAlso e.Url.AbsolutePath = TryCast(sender, WebBrowser).Url.AbsolutePath Then
                ' Guards for steps that wait on a particular address. A completion elsewhere, such
                ' as an intermediate redirect, is ignored and the step stays in place. The UUID
                ' and Logout steps have no guard and act on the first completion.
                If CurrentStep = Steps.GoToInitialPage And (Not e.Url.AbsoluteUri.Contains(Links.MaingPage)) Then
                    Exit Sub
                ElseIf CurrentStep = Steps.GoToLoginPage And e.Url.AbsoluteUri.Contains("https://cfdiau.sat.gob.mx/nidp/wsfed_portalCFDI.jsp") Then
                    GoToInitialPage()
                    Exit Sub
                ElseIf CurrentStep = Steps.GoToLoginPage And e.Url.AbsoluteUri.Contains(Links.PortalCFDIBase) Then
                    PerformPage()
                    Exit Sub
                ElseIf CurrentStep = Steps.Login And (Not e.Url.AbsoluteUri.Contains(Links.LoginPageBase)) Then
                    Exit Sub
                ElseIf CurrentStep = Steps.OnGetCanceledInvoicesIssued And (Not e.Url.AbsoluteUri.Contains(Links.FacturasEmitidasPage)) Then
                    Exit Sub
                ElseIf CurrentStep = Steps.OnGetCanceledInvoicesReceived And (Not e.Url.AbsoluteUri.Contains(Links.FacturasRecibidasPage)) Then
                    Exit Sub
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
                    ' Any completion in the Logout step ends the process. The logout page is the
                    ' last page navigated to.
                    Case Steps.Logout
                        ProgressChanged("Cerrando sesión", String.Empty)
                        ProcessFinished()
                End Select
            End If
        Catch ex As Exception
            ' Any exception from a step ends up here and is passed to ProcessError with this
            ' method's name as a prefix, instead of escaping the browser event.
            ProcessError(String.Format("SATWebBrowser_DocumentCompleted: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Looks up each UUID on the issued page in turn. Matches are downloaded, and unmatched UUIDs
    ''' are gathered. If any unmatched UUIDs remain, they are handed to the received page as the new
    ''' UUIDS list, so one run covers UUIDs from either side.
    ''' </summary>
    Private Sub PerformGetCanceledUUIDIssued()
        Try
            Dim newUUIDs As New List(Of String)
            While True
                If UUIDS.Count = 0 Then Exit While
                Dim actualUUID As String = UUIDS(0)
                ' Empty entries are dropped without a search.
                If String.IsNullOrEmpty(actualUUID) Then
                    UUIDS.RemoveAt(0)
                Else
                    ProgressChanged("Obtieniendo acuses", $"Verificando UUID: {actualUUID}")
                    ' The FacturasRecibidas ids are used on the issued page because they match the
                    ' FacturasEmitidas ids.
                    WaitForLoad(Controls.FacturasRecibidas.UUIDRadioInput, 30)
                    'Realiza click sobre el radio button UUID
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.UUIDRadioInput)?.InvokeMember("Click")
                    'Set UUID value
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.UUIDTextInput)?.SetAttribute("value", actualUUID)
                    'Realiza click en el botón Buscar
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.BuscarButton)?.InvokeMember("Click")
                    ' Fixed waits surround the table read, and a second read is made if the first
                    ' found no tbody, before WaitForLoad runs.
                    Wait(5)
                    Dim tblResult As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    Wait(3)
                    If tblResult Is Nothing Then
                        tblResult = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    End If
                    WaitForLoad(tblResult, 20)

                    ' Exactly two rows count as a match: the 'Acciones' row that
                    ' DownloadInvoicesFiles skips and one invoice. Any other count sends the UUID
                    ' to newUUIDs.
                    If tblResult.Children.Count = 2 Then
                        'Descarga los acuses
                        DownloadInvoicesFiles()
                        'Elimina el UUID ya procesado
                        UUIDS.RemoveAt(0)
                    Else
                        UUIDS.RemoveAt(0)
                        newUUIDs.Add(actualUUID)
                    End If
                End If
            End While

            ' The received method is reached through navigation, so the replaced UUIDS list is the
            ' one it works through.
            If newUUIDs IsNot Nothing AndAlso newUUIDs.Count > 0 Then
                UUIDS = newUUIDs
                CurrentStep = Steps.OnGetUUIDReceived
                HideWebBrowser.Navigate(Links.FacturasRecibidasPage)
            Else
                CurrentStep = Steps.Logout
                HideWebBrowser.Navigate(Links.LogoutPage)
            End If
        Catch ex As Exception
            Throw New Exception(String.Format("PerformGetCanceledUUIDIssued: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Looks up each remaining UUID on the received page and downloads when the table has two rows.
    ''' Every UUID is removed whether it was found or not, and removing the last one navigates to
    ''' logout. An empty entry removed last does not trigger that navigation.
    ''' </summary>
    Private Sub PerformGetCanceledUUIDReceived()
        Try
            While True
                If UUIDS.Count = 0 Then Exit While
                Dim actualUUID As String = UUIDS(0)
                If String.IsNullOrEmpty(actualUUID) Then
                    UUIDS.RemoveAt(0)
                Else
                    ProgressChanged("Obtieniendo acuses", actualUUID)
                    WaitForLoad(Controls.FacturasRecibidas.UUIDRadioInput, 30)
                    'Realiza click sobre el radio button UUID
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.UUIDRadioInput)?.InvokeMember("Click")
                    'Set UUID value
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.UUIDTextInput)?.SetAttribute("value", actualUUID)
                    'Realiza click en el botón Buscar
                    HideWebBrowser.Document.GetElementById(Controls.FacturasRecibidas.BuscarButton)?.InvokeMember("Click")
                    Wait(5)
                    Dim tblResult As HtmlElement = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    Wait(3)
                    If tblResult Is Nothing Then
                        tblResult = HideWebBrowser.Document.GetElementById(Controls.FacturasEmitidas.ResultadosCFDITable)?.GetElementsByTagName("tbody")?.Item(0)
                    End If
                    WaitForLoad(tblResult, 20)

                    If tblResult.Children.Count = 2 Then
                        'Descarga los acuses
                        DownloadInvoicesFiles()
                    End If
                    'Elimina el UUID ya procesado
                    UUIDS.RemoveAt(0)
                    ' The logout navigation happens inside the loop, and the next check of the
                    ' count then leaves the loop.
                    If UUIDS.Count = 0 Then
                        CurrentStep = Steps.Logout
                        HideWebBrowser.Navigate(Links.LogoutPage)
                    End If
                End If
            End While
        Catch ex As Exception
            Throw New Exception(String.Format("PerformGetCanceledUUIDReceived: {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Returns the Clave of the first catalogue row whose Descripcion equals Description after both
    ''' are trimmed and upper-cased, so ' abc ' matches 'ABC'. No match gives an empty string, and a
    ''' null Description throws.
    ''' </summary>
    Private Function GetMotiveKeyFromDescription(Description As String, CancellationMotives As DataTable) As String
        Dim Res As String = String.Empty
        Try
            For x = 0 To CancellationMotives.Rows.Count - 1
                If CancellationMotives.Rows(x)("Descripcion").ToString().ToUpper().Trim = Description.ToUpper().Trim Then
                    ' The cell's object value is converted implicitly to String.
                    Res = CancellationMotives.Rows(x)("Clave")
                    Exit For
                End If

            Next

        Catch ex As Exception
            Throw New Exception(String.Format("GetMotiveKeyFromDescription: {0}", ex.Message))
        End Try
        Return Res

    End Function

#End Region

End Class
End Namespace
