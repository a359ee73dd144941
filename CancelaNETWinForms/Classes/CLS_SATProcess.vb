' Reads a results page already loaded in a WinForms WebBrowser and turns its result table into a
' DataTable of string columns. GetCancelacionesPendientes first polls the page while pumping the
' message loop. Polling stops when a no-results panel or a results panel shows, when the poll
' count runs out, or when a shared timer started by StartWait expires. Only the results-panel exit
' leads to reading the table. The timer, its handler and the timeout flag are shared by every
' instance, and StartWait must run before EndWait. LOG writes each progress step to a per-day text
' file while generarlog is True.
Imports System.Windows.Forms

Namespace Classes
Public Class CLS_SATProcess
    ''' <summary>
    ''' When False, LOG returns at once and nothing is written.
    ''' </summary>
    Public generarlog As Boolean = True
    ''' <summary>
    ''' The log folder sits under the application base directory, and LOG creates it on first use.
    ''' </summary>
    Private path As String = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "LogWSC")
    'Busca las cancelaciones pendientes en la bandeja de salida.
    Public Function GetCancelacionesPendientes(SATWebBrowser As WebBrowser, SATProgress As AuditaNET.Controls.ctrlProgress) As DataTable
        ' Any exception inside, including a missing page element, is caught at the end and
        ' rethrown as a new exception. Its message is the method name followed by the original
        ' message.
        Try
            LOG("crea el datatable")
            Dim dataTable As DataTable = New DataTable()
            ' Every column is typed as String, so Total and the dates keep the page text as shown
            ' and are not parsed.
            dataTable.Columns.Add(New DataColumn("FolioFiscal", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("RFCEmisor", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("RazonSocialdelEmisor", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("RFCReceptor", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("RazonSocialdelReceptor", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("FechadeEmision", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("FechadeCertificacion", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("FechaSolicitudAceptacionoRechazo", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("PACqueCertifico", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("Total", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("EfectodelComprobante", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("EstatusdeSolicitud", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("MotivoCancelacion", Type.[GetType]("System.String")))
            dataTable.Columns.Add(New DataColumn("FolioSustitucion", Type.[GetType]("System.String")))
            LOG("despues de crear el datatable")

            Dim containerResults As HtmlElement
            Dim noResultsShow As HtmlElement
            Dim SatDataProcessScreenProgress As Boolean
            Dim objAudict As New AuditaNET.Classes.CLS_SATProcess()
            Dim count As Integer = 0
            Dim tbibodys As HtmlElementCollection
            Dim rows As HtmlElementCollection
            Dim cells As HtmlElementCollection
            Dim n As Integer

            ' Blocks the calling thread for one second before StartWait runs, so that second does
            ' not count toward the timeout.
            System.Threading.Thread.Sleep(1000)
            StartWait()
            ' Polls until one of four exits: the no-results panel shows, the results panel shows,
            ' count passes 100000, or the wait timer expires. The count only advances when
            ' PnlNoResultados exists and neither panel matches its style.
            While True
                ' The WinForms timer ticks only through the message loop, so without DoEvents here
                ' WaitTimer_Tick could never set TimeOutExpired, and the loop could end only by
                ' the panels or the count.
                Application.DoEvents()
                If TimeOutExpired Then
                    SatDataProcessScreenProgress = True
                    Exit While
                End If
                LOG("despues de obtener el elemento PnlResultados")
                LOG("despues de validar si no es vacio CtrlProgress")
                noResultsShow = SATWebBrowser.Document.GetElementById("ctl00_MainContent_PnlNoResultados")
                LOG("despues de obtener el elemento PnlNoResultados")
                If noResultsShow IsNot Nothing Then
                    LOG("despues de validar si no es vacio noResultsShow")
                    ' Styles are compared as exact strings, so the panel counts as shown only when
                    ' its inline style text matches exactly, spacing and order included.
                    If noResultsShow IsNot Nothing And String.Equals(noResultsShow.Style, "text-align: center; display: inline;") Then
                        'noresult 
                        LOG("despues de validar si no es vacio noResultsShow y si tiene el estilo")
                        SatDataProcessScreenProgress = True
                        noResultsShow = Nothing
                        Exit While
                    Else
                        containerResults = SATWebBrowser.Document.GetElementById("ctl00_MainContent_PnlResultados")
                        ' This is the only exit that leaves SatDataProcessScreenProgress at its
                        ' default False, which is what lets the table be read below.
                        If containerResults IsNot Nothing AndAlso String.Equals(containerResults.Style, "display: inline;") Then
                            containerResults = Nothing
                            'overDate
                            Exit While
                        Else
                            LOG("en el else")
                            If count > 100000 Then
                                noResultsShow = Nothing
                                SatDataProcessScreenProgress = True
                                Exit While

                            Else count += 1
                            End If

                        End If
                    End If
                End If
                ' Cleared on each pass so the next pass looks the element up again in the current
                ' document.
                noResultsShow = Nothing

            End While

            ' After a timeout the tick handler has already stopped the timer, so stopping it again
            ' here has no further effect.
            EndWait()
            LOG("despues del while")
            With SATWebBrowser
                ' True after the no-results, count or timeout exits, and then the empty table with
                ' its columns is returned.
                If Not SatDataProcessScreenProgress Then
                    'get web Table
                    tbibodys = .Document.GetElementById("ctl00_MainContent_tblResult").Children
                    LOG("obtiene el contenido de la tabla y lo recorre para llenar el datatable")
                    If tbibodys IsNot Nothing AndAlso tbibodys.Count > 0 Then
                        Dim itemsCfdisCount = 0
                        For Each tableBody As HtmlElement In tbibodys
                            rows = tableBody.GetElementsByTagName("tr")
                            Dim dr As DataRow
                            ' n is reset for each child element, so the first tr of every child is
                            ' skipped, not only the first tr of the whole table.
                            n = 0
                            For Each row As HtmlElement In rows

                                If n = 0 Then
                                    n += 1
                                    Continue For
                                Else
                                    itemsCfdisCount += 1
                                End If
                                cells = row.GetElementsByTagName("td")
                                ' Only rows with exactly 17 cells are copied, so the checks on 14
                                ' and 15 below always pass here. Cells 0–2 are not read.
                                If Not cells Is Nothing And cells.Count = 17 Then
                                    dr = dataTable.NewRow()
                                    ' Cells map onto the columns in order: cell 3 goes to
                                    ' FolioFiscal, cell 4 to RFCEmisor, and so on up to cell 16
                                    ' for FolioSustitucion. A cell whose InnerText is Nothing
                                    ' gives an empty string.
                                    dr("FolioFiscal") = If(cells(3).InnerText Is Nothing, "", cells(3).InnerText.ToString())
                                    dr("RFCEmisor") = If(cells(4).InnerText Is Nothing, "", cells(4).InnerText.ToString())
                                    dr("RazonSocialdelEmisor") = If(cells(5).InnerText Is Nothing, "", cells(5).InnerText.ToString())
                                    dr("RFCReceptor") = If(cells(6).InnerText Is Nothing, "", cells(6).InnerText.ToString())
                                    dr("RazonSocialdelReceptor") = If(cells(7).InnerText Is Nothing, "", cells(7).InnerText.ToString())
                                    dr("FechadeEmision") = If(cells(8).InnerText Is Nothing, "", cells(8).InnerText.ToString())
                                    dr("FechadeCertificacion") = If(cells(9).InnerText Is Nothing, "", cells(9).InnerText.ToString())
                                    dr("FechaSolicitudAceptacionoRechazo") = If(cells(10).InnerText Is Nothing, "", cells(10).InnerText.ToString())
                                    dr("PACqueCertifico") = If(cells(11).InnerText Is Nothing, "", cells(11).InnerText.ToString())
                                    dr("Total") = If(cells(12).InnerText Is Nothing, "", cells(12).InnerText.ToString())
                                    dr("EfectodelComprobante") = If(cells(13).InnerText Is Nothing, "", cells(13).InnerText.ToString())
                                    dr("EstatusdeSolicitud") = If(cells(14).InnerText Is Nothing, "", cells(14).InnerText.ToString())
                                    If cells.Count > 14 Then
                                        dr("MotivoCancelacion") = If(cells(15).InnerText Is Nothing, "", cells(15).InnerText.ToString())
                                    End If
                                    If cells.Count > 15 Then
                                        dr("FolioSustitucion") = If(cells(16).InnerText Is Nothing, "", cells(16).InnerText.ToString())
                                    End If
                                    dataTable.Rows.Add(dr)
                                End If
                            Next
                        Next
                    End If
                    LOG("despues de llenar el datatable")
                End If

            End With

            Return dataTable

        Catch generatedExceptionName As Exception
            Throw New Exception("GetCancelacionesPendientes: " & generatedExceptionName.Message)
        End Try
    End Function
    Public Sub LOG(text As String)
        If Not generarlog Then Return
        ' There is one file per calendar day, named by the date in year-month-day form with a TXT
        ' extension, so all calls on the same day share one file.
        Dim filePath As String = String.Format("{0}\{1}.TXT", path, System.DateTime.Now.Date.ToString("yyyy-MM-dd"))
        If Not System.IO.Directory.Exists(path) Then System.IO.Directory.CreateDirectory(path)
        If Not System.IO.File.Exists(filePath) Then
            ' A new file gets its first entry with no leading line break, and later entries are
            ' prefixed with CRLF, so each entry sits on its own line.
            Using sw As System.IO.StreamWriter = System.IO.File.CreateText(filePath)
                ' The timestamp from Now is joined directly to the text with no separator, in the
                ' format of the current culture.
                sw.WriteLine(Now & text)
            End Using
        Else
            System.IO.File.AppendAllText(filePath, vbCrLf & (Now & text))
        End If
    End Sub
    ''' <summary>
    ''' One timer serves all instances, and each StartWait restarts it with a new interval.
    ''' </summary>
    Private Shared WaitTimer As Timer

    ''' <summary>
    ''' Set by WaitTimer_Tick and read by the polling loop, and it is the only link between the two.
    ''' </summary>
    Private Shared Property TimeOutExpired() As Boolean

    ''' <summary>
    ''' Read at each StartWait: True gives a 60000 ms (one minute) timeout, and False gives 180000
    ''' ms (three minutes).
    ''' </summary>
    Public Shared Property IsSelectingByDate() As Boolean

    ''' <summary>
    ''' Stops the timer first so it fires only once per StartWait, then flags the timeout for the
    ''' loop.
    ''' </summary>
    Private Shared Sub WaitTimer_Tick(sender As Object, e As EventArgs)
        EndWait()

        TimeOutExpired = True
    End Sub

    Private Shared Sub StartWait()
        ' The timer and its handler are created only once and reused by later calls, so the
        ' handler is never attached twice.
        If WaitTimer Is Nothing Then
            WaitTimer = New Timer()
            AddHandler WaitTimer.Tick, AddressOf WaitTimer_Tick
        End If
        WaitTimer.Interval = If(IsSelectingByDate, 60000, 180000)
        WaitTimer.Start()
        ' Resetting after Start still works because a tick can run only when the message loop is
        ' pumped, which happens later in the caller's loop.
        TimeOutExpired = False
    End Sub
    Private Shared Sub EndWait()
        ' Requires StartWait to have run at least once, since WaitTimer is Nothing until then.
        WaitTimer.[Stop]()
    End Sub

End Class
End Namespace
